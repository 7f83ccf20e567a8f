' Exercises the zenviTor utility library. It covers string and regex helpers, file and directory
' helpers, XML object persistence, HTTP GET and POST against a local HttpListener, the
' configuration singleton, the map, CSV and value-table types, a calendar cursor, the action
' invoker and the dialog classes. File tests build their paths with D, which joins a name onto
' _dir; _dir is taken from TempDir for each test instance. Dialog tests post the dialog to the
' main form with BeginInvoke, find it by caption, and drive its controls through Invoke.
Imports System.Collections
Imports System.Net
Imports System.Threading
Imports zenviTor

Public Class ZenviTorTests
    Private ReadOnly _dir As String = TempDir()

    Private Function D(name As String) As String
        Return IO.Path.Combine(_dir, name)
    End Function

    <Fact>
    Public Sub IsMatchPatternAndRegexReplace()
        Assert.True(NSUtils.IsMatchPattern("abc123", NSUtils.PATTERN_AlphaNum))
        Assert.False(NSUtils.IsMatchPattern("abc-123", NSUtils.PATTERN_AlphaNum))
        ' Matching here is case-sensitive. RegexReplace below replaces both Cat and cat, so it
        ' ignores case, and its dot also matches a line feed.
        Assert.False(NSUtils.IsMatchPattern("ABC", "^abc$"))
        ' The tag pattern removes whole tags, including one whose quoted attribute contains >, and
        ' a closing tag in a different case.
        Assert.Equal("I am cat.", NSUtils.RegexReplace("I am <B class=""x>"">cat</b>.", NSUtils.PATTERN_HTML_TAG, ""))
        Assert.Equal("dog dog", NSUtils.RegexReplace("Cat cat", "cat", "dog"))
        Assert.Equal("[x]", NSUtils.RegexReplace("[a" & vbLf & "b]", "a.b", "x"))
    End Sub

    <Fact>
    Public Sub PickoutTextTextsAndGroup()
        Dim s As String = "id='1' NAME='taro' age='10'"
        ' PickoutText returns group 1 of the first match and ignores case (NAME matches name=). It
        ' returns an empty string when nothing matches.
        Assert.Equal("taro", NSUtils.PickoutText(s, "name='(.*?)'"))
        Assert.Equal("", NSUtils.PickoutText(s, "sex='(.*?)'"))
        ' PickoutTexts collects group 1 of every match in order, and its dot also spans line
        ' feeds.
        Assert.Equal({"1", "taro", "10"}, NSUtils.PickoutTexts(s, "'(.*?)'"))
        Assert.Equal({"a" & vbLf & "b"}, NSUtils.PickoutTexts("<a" & vbLf & "b>", "<(.*)>"))

        ' Groups are keyed by their index as a string, with "0" being the whole match.
        Dim g As NSMap = NSUtils.PickoutGroup(s, "id='(\d+)' name='([a-z]+)'")
        Assert.Equal("id='1' NAME='taro'", g.GetString("0"))
        Assert.Equal("1", g.GetString("1"))
        Assert.Equal("taro", g.GetString("2"))
        ' PickoutGroup throws when nothing matches, when the pattern matches more than once ('1'
        ' and '10'), and when a group captures more than once, as (a)+ does on aa.
        Assert.Throws(Of Exception)(Function() NSUtils.PickoutGroup(s, "sex='(.*?)'"))
        Assert.Throws(Of Exception)(Function() NSUtils.PickoutGroup(s, "'(\d+)'"))
        Assert.Throws(Of Exception)(Function() NSUtils.PickoutGroup("aa", "(a)+"))
    End Sub

    <Fact>
    Public Sub PickoutBeforeAfterMidAndSeparate()
        Dim url As String = "a.php?x=1&y=2?z&w"
        ' PickoutBefore cuts at the first ? and PickoutAfter at the last one. Both return empty
        ' when the separator is absent.
        Assert.Equal("a.php", NSUtils.PickoutBefore(url, "?"))
        Assert.Equal("z&w", NSUtils.PickoutAfter(url, "?"))
        Assert.Equal("", NSUtils.PickoutBefore("abc", "?"))
        Assert.Equal("", NSUtils.PickoutAfter("abc", "?"))
        ' The start marker .php? behaves literally here. With no & after the start marker, the
        ' result is empty.
        Assert.Equal("x=1", NSUtils.PickoutMidWithoutEscape("a.php?x=1&y=2", ".php?", "&"))
        Assert.Equal("", NSUtils.PickoutMidWithoutEscape("a.php?x=1", "?", "&"))

        ' Separate splits only at the first separator and throws when the separator is missing.
        Assert.Equal({"a", "b::c"}, NSUtils.Separate("a::b::c", "::"))
        Assert.Throws(Of Exception)(Function() NSUtils.Separate("abc", "::"))
    End Sub

    <Fact>
    Public Sub MkDirAllAndClearDirAll()
        ' MkDirAll creates the missing parent folders. ClearDirAll removes the files and
        ' subfolders but keeps the folder itself, and does nothing for a missing path.
        NSUtils.MkDirAll(D("x/y/z"))
        Assert.True(IO.Directory.Exists(D("x/y/z")))

        IO.File.WriteAllText(D("x/a.txt"), "a")
        IO.File.WriteAllText(D("x/y/z/b.txt"), "b")
        NSUtils.ClearDirAll(D("x"))
        Assert.True(IO.Directory.Exists(D("x")))
        Assert.Empty(IO.Directory.GetFileSystemEntries(D("x")))
        NSUtils.ClearDirAll(D("none"))
    End Sub

    <Fact>
    Public Sub WriteTextWriteAddTextAndReadTextUseTheEncoding()
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        Dim path As String = D("t.txt")
        ' The long first write must be fully replaced, not left as trailing bytes: three Shift_JIS
        ' kanji at 2 bytes each plus 3 ASCII bytes give 9 bytes.
        NSUtils.WriteText(path, "長い長い文章です", sjis)
        NSUtils.WriteText(path, "日本語", sjis)
        NSUtils.WriteAddText(path, "abc", sjis)
        Assert.Equal(9, IO.File.ReadAllBytes(path).Length)
        Assert.Equal("日本語abc", NSUtils.ReadText(path, sjis))
    End Sub

    <Fact>
    Public Sub GetFileInfoAllListsFilesOfAllSubFolders()
        NSUtils.MkDirAll(D("r/s/t"))
        For Each f As String In {"r/a.txt", "r/s/b.txt", "r/s/t/c.txt"}
            IO.File.WriteAllText(D(f), f)
        Next
        Dim files As New List(Of IO.FileInfo)
        ' GetFileInfoAll appends into the given list recursively and adds nothing for a missing
        ' folder.
        NSUtils.GetFileInfoAll(D("r"), files)
        NSUtils.GetFileInfoAll(D("none"), files)
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, files.Select(Function(f) f.Name).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ReadPropertiesSkipsCommentsAndLinesWithoutEqualsAndRejectsDuplicates()
        Dim path As String = D("p.properties")
        ' Lines are joined with CRLF. The # line, the line without = and the blank lines are
        ' skipped. Only the first = splits a line, so key3 keeps a=b, and key4 maps to an empty
        ' string.
        IO.File.WriteAllText(path, String.Join(vbCrLf, {"key1=value1", "#key2=value2", "key2.value2", "", "key3=a=b", "key4=", ""}))
        Dim h As Hashtable = NSUtils.ReadProperties(path)
        Assert.Equal(3, h.Count)
        Assert.Equal("value1", h("key1"))
        Assert.Equal("a=b", h("key3"))
        Assert.Equal("", h("key4"))

        ' A repeated key makes ReadProperties throw rather than overwrite the first value.
        IO.File.WriteAllText(path, "k=1" & vbCrLf & "k=2")
        Assert.Throws(Of Exception)(Function() NSUtils.ReadProperties(path))
    End Sub

    <Fact>
    Public Sub WriteObjectAndReadObject()
        Dim path As String = D("o.xml")
        ' The 500-character first write checks that the shorter second write replaces the file
        ' entirely rather than leaving the old tail.
        NSUtils.WriteObject(path, New NSKeyValue With {.key = "k", .value = New String("x"c, 500)})
        NSUtils.WriteObject(path, New NSKeyValue With {.key = "鍵", .value = "値"})
        Dim read As NSKeyValue = DirectCast(NSUtils.ReadObject(path, GetType(NSKeyValue)), NSKeyValue)
        Assert.Equal("[鍵] 値", read.ToString())

        ' A missing file reads as Nothing, while writing Nothing throws.
        Assert.Null(NSUtils.ReadObject(D("none.xml"), GetType(NSKeyValue)))
        Assert.Throws(Of Exception)(Sub() NSUtils.WriteObject(path, Nothing))
    End Sub

    <Fact>
    Public Sub ChkVerDefaultValueAndDefaultList()
        ' Expected results are true up to and including 1.1.2 and false above it, comparing major,
        ' then minor, then patch; 1.0.9 passes and 1.2.0 fails.
        Assert.Equal({True, True, True, True, False, False, False},
                     {NSUtils.ChkVer(1, 1, 2), NSUtils.ChkVer(0, 9, 9), NSUtils.ChkVer(1, 0, 9), NSUtils.ChkVer(1, 1, 1),
                      NSUtils.ChkVer(2, 0, 0), NSUtils.ChkVer(1, 2, 0), NSUtils.ChkVer(1, 1, 3)})

        ' DefaultValue substitutes only for Nothing, not for an empty string. DefaultList returns
        ' the very instance passed in.
        Assert.Equal("d", NSUtils.DefaultValue(Nothing, "d"))
        Assert.Equal("", NSUtils.DefaultValue("", "d"))
        Dim dl As New List(Of String), l As New List(Of String)
        Assert.Same(dl, NSUtils.DefaultList(Nothing, dl))
        Assert.Same(l, NSUtils.DefaultList(l, dl))
    End Sub

    ' Answers a GET with a cookie, and a POST with its type, body and cookie and a header.
    Private Shared Sub Serve(server As Object)
        Try
            ' Serves exactly two requests, the GET and then the POST the test sends; another
            ' request would wait in GetContext until the listener closes.
            For i As Integer = 1 To 2
                Dim c As HttpListenerContext = DirectCast(server, HttpListener).GetContext()
                Dim body As String = "<p>こんにちは</p>"
                If c.Request.HttpMethod = "POST" Then
                    ' The POST reply echoes the content type, the raw body and the Cookie header
                    ' joined by |, which the test splits apart.
                    body = c.Request.ContentType & "|" & New IO.StreamReader(c.Request.InputStream).ReadToEnd() & "|" & c.Request.Headers("Cookie")
                    c.Response.AddHeader("X-Zen", "ok")
                Else
                    ' The GET sets sid=abc for path /, and the shared CookieContainer must send it
                    ' back on the POST.
                    c.Response.AppendCookie(New Cookie("sid", "abc", "/"))
                End If
                Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                c.Response.OutputStream.Write(bytes, 0, bytes.Length)
                c.Response.Close()
            Next
        Catch ex As Exception ' the listener was closed
        End Try
    End Sub

    <Fact>
    Public Sub HttpGetHtmlAndHttpPostTalkToAServer()
        ' Binding to port 0 lets the OS choose a free port; it is released before HttpListener
        ' registers a prefix on it.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = "http://127.0.0.1:" & DirectCast(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim server As New HttpListener()
        server.Prefixes.Add(url)
        server.Start()
        ' The server thread is a background thread, so a blocked GetContext cannot keep the
        ' process alive.
        Call New Thread(AddressOf Serve) With {.IsBackground = True}.Start(server)
        Try
            Dim cookies As New CookieContainer()
            Assert.Equal("<p>こんにちは</p>", NSUtils.HttpGetHtml(url & "page", Text.Encoding.UTF8, cookies, 5000))

            Dim header As New NSMap()
            ' The key "c d" and a value holding &, =, a space and a kanji check URL encoding. The
            ' test decodes each pair and sorts ordinally because Hashtable order is not fixed.
            Dim posted As String() = NSUtils.HttpPost(url & "form", Text.Encoding.UTF8, New Hashtable From {{"a", "1"}, {"b", "two"}, {"c d", "x&y=z 値"}}, cookies, 5000, header).Split("|"c)
            Assert.Equal("application/x-www-form-urlencoded", posted(0))
            Assert.Equal({"a=1", "b=two", "c d=x&y=z 値"}, posted(1).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries).
                         Select(Function(x) String.Join("=", x.Split("="c).Select(AddressOf WebUtility.UrlDecode))).OrderBy(Function(x) x, StringComparer.Ordinal))
            Assert.Equal("sid=abc", posted(2))
            ' HttpPost fills the NSMap it is given with the response headers.
            Assert.Equal("ok", header.GetString("X-Zen"))
        Finally
            server.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NSConfigGivesDefaultsWithoutAFileAndSaveWritesTheValues()
        Dim before As String = Environment.CurrentDirectory
        ' The current directory is switched to the temp folder and restored in Finally, so the
        ' change does not leak into other tests.
        Environment.CurrentDirectory = _dir
        Try
            Dim config As NSConfig = NSConfig.getInstance()
            ' With no saved file, getInstance supplies an empty string, zero and an empty table.
            Assert.Equal("", config.StrValue)
            Assert.Equal(0, config.IntValue)
            Assert.Empty(config.tableValue)

            config.StrValue = "文字"
            config.IntValue = 7
            config.tableValue.Add(New List(Of String) From {"a", "b"})
            config.Save()
            ' On Windows, Path.Combine returns a rooted second path unchanged, so this reads
            ' C:\tmp\Config.xml directly.
            Dim read As NSConfig = DirectCast(NSUtils.ReadObject(D("C:\tmp\Config.xml"), GetType(NSConfig)), NSConfig)
            Assert.Equal("文字", read.StrValue)
            Assert.Equal(7, read.IntValue)
            Assert.Equal({"a", "b"}, read.tableValue.Single())
        Finally
            Environment.CurrentDirectory = before
        End Try
    End Sub

    <Fact>
    Public Sub NSMapAndNSKeyValue()
        Dim map As New NSMap()
        ' Put returns the previous value, or Nothing for a new key.
        Assert.Null(map.Put("k", "v1"))
        Assert.Equal("v1", map.Put("k", "v"))
        map.Put("n", 5)
        ' Values are stored as objects and converted on read; a missing key gives Nothing.
        Assert.Equal("5", map.GetString("n"))
        Assert.Equal(5, map.GetInteger("n"))
        Assert.Null(map.GetString("none"))
        Assert.True(map.ContainsKey("k"))
        ' ContainsKeySafe is case-sensitive, so K does not find k.
        Assert.False(map.ContainsKeySafe("K"))
        Assert.Equal({"k", "n"}, map.KeySetAsStringList().OrderBy(Function(x) x))
        Assert.Equal({"[k] v", "[n] 5"}, map.KeyValueSet().Select(Function(kv) kv.ToString()).OrderBy(Function(x) x))
        ' Either order is accepted because the map's key order is not fixed.
        Assert.Contains(map.ToString(), {"{k=v,n=5}", "{n=5,k=v}"})
        map.Put("l", New List(Of String) From {"x"})
        ' For a list value, GetString and KeyValueSet render the value the same way.
        Assert.Equal(map.GetString("l"), map.KeyValueSet().Single(Function(kv) kv.key = "l").value)
    End Sub

    <Fact>
    Public Sub NSCSVReadsQuotedFieldsAndRejectsAnOddNumberOfQuotes()
        ' The input has a trailing empty field, doubled quotes, and a CRLF inside a quoted field,
        ' which together give three rows.
        Dim csv As New NSCSV("a,""b,c""," & vbCrLf & """say """"hi"""""",""x" & vbCrLf & "y""" & vbCrLf & "1,2" & vbCrLf)
        Assert.Equal(3, csv.GetRowCount())
        Assert.Equal({"a", "b,c", ""}, csv.GetRow(0))
        Assert.Equal({"say ""hi""", "x" & vbCrLf & "y"}, csv.GetRow(1))
        Assert.Equal({"1", "2"}, csv.GetRows()(2))

        ' A quote left open to the end of the text throws IllegalFormatException, carrying its
        ' message in _message.
        Dim ex = Assert.Throws(Of NSCSV.IllegalFormatException)(Function() New NSCSV("a,""b" & vbCrLf & "c"))
        Assert.Equal("ダブルクォートの数が不正です。", ex._message)

        ' Execute trims the text of line breaks first (NSCSV.vb line 29).
        Assert.Equal({"a"}, New NSCSV(vbCrLf & "a" & vbCrLf).GetRow(0))
    End Sub

    <Fact>
    Public Sub NSValueTableAddsGetsAndShowsRows()
        Dim vt As New NSValueTable(New List(Of List(Of String)) From {New List(Of String) From {"id", "name"}, New List(Of String) From {"1", "taro"}})
        ' AddRow returns the new row's index. The first list is the header and the second is row
        ' 0, so the added rows are 1, 2 and an empty row 3.
        Assert.Equal(1, vt.AddRow(New List(Of String) From {"2", ""}))
        ' Values keep their type: 3 stays an Integer and Nothing stays Nothing, while
        ' GetValueAsString converts.
        Assert.Equal(2, vt.AddRow(New Object() {3, Nothing}))
        Assert.Equal(3, vt.AddRow())
        vt.SetValue(3, "id", 4)

        Assert.Equal(3, vt.GetValue(2, "id"))
        Assert.Equal("3", vt.GetValueAsString(2, "id"))
        Assert.Equal(New Object() {4, Nothing}, vt.GetValuesAsList(3))
        Assert.Equal({"1", "taro"}, vt.GetValuesAsListString(0))
        Assert.Equal({"id", "name"}, vt.GetValuesAsListStringListWithHeader()(0))

        ' A row whose length differs from the header throws, both in AddRow and in the
        ' constructor.
        Assert.Throws(Of Exception)(Function() vt.AddRow(New Object() {1}))
        Assert.Throws(Of Exception)(Function() New NSValueTable(New List(Of List(Of Object)) From {New List(Of Object) From {"id", "name"}, New List(Of Object) From {1, 2, 3}}))

        ' Each column is padded to its widest cell, counting the No. index and the <empty> and
        ' <Nothing> placeholders; name is 9 wide because of <Nothing>.
        Dim hr As String = "+---+--+---------+"
        Assert.Equal(String.Join(vbCrLf, {hr, "|No.|id|name     |", hr, "|0  |1 |taro     |", "|1  |2 |<empty>  |",
            "|2  |3 |<Nothing>|", "|3  |4 |<Nothing>|", hr, ""}), vt.ToString())
    End Sub

    <Fact>
    Public Sub NSCalendarCursorWalksAcrossTheYearEndUpToTheEnd()
        ' The cursor yields both the start and the end month, rolling from month 12 to month 1 of
        ' the next year.
        Dim cursor As New NSCalendarCursor(2023, 11)
        cursor.SetEnd(2024, 2)
        Dim months As New List(Of String)
        While cursor.moveNext()
            months.Add(cursor.GetIndexY() & "/" & cursor.GetIndexM())
        End While
        Assert.Equal({"2023/11", "2023/12", "2024/1", "2024/2"}, months)

        ' Without SetEnd, a cursor starting at today's month moves once and then stops.
        Dim thisMonth As New NSCalendarCursor(Date.Today.Year, Date.Today.Month)
        Assert.True(thisMonth.moveNext())
        Assert.False(thisMonth.moveNext())
    End Sub

    ''' <summary>
    ''' A minimal action whose execute reads N from inVo and sets outVo to twice that value.
    ''' </summary>
    Private Class Twice
        Inherits NSAction
        Public Class Input
            Implements I_InVo
            Public N As Integer
        End Class
        Public Class Output
            Implements I_OutVo
            Public Result As Integer
        End Class
        Public Overrides Function getActionDesc() As String
            Return "twice"
        End Function
        Public Overrides Sub execute()
            outVo = New Output With {.Result = DirectCast(inVo, Input).N * 2}
        End Sub
    End Class

    <Fact>
    Public Sub ActionInvokerRunsTheActionWithTheInVo()
        Dim action As NSAction = New Twice()
        Dim inVo As NSAction.I_InVo = New Twice.Input With {.N = 21}
        ' ActionInvoker stores the inVo on the action, runs it and returns its outVo, so 21
        ' becomes 42.
        Dim out As NSAction.I_OutVo = NSActionControl.ActionInvoker(action, inVo)
        Assert.Same(inVo, action.inVo)
        Assert.Equal(42, DirectCast(out, Twice.Output).Result)
    End Sub

    Private Shared Function ShownText(Of T As Control)(d As Form) As String
        Dim text As String = Nothing
        ' Polls until the single control of type T can be read through Invoke, then returns its
        ' text.
        WaitUntil(Function()
            Try ' Mono's multiline text box throws from Text for a moment while it wraps long lines.
                text = CStr(d.Invoke(Function() AllControls(d).OfType(Of T)().Single().Text))
            Catch ex As Reflection.TargetInvocationException ' (a NullReferenceException)
            End Try
            Return text IsNot Nothing
        End Function)
        Return text
    End Function

    ''' <summary>
    ''' Clicks the first button with this text on the dialog's thread, then waits until the dialog
    ''' is hidden.
    ''' </summary>
    Private Shared Sub ClickButton(d As Form, text As String)
        d.Invoke(Sub() AllControls(d).OfType(Of Button)().First(Function(b) b.Text = text).PerformClick())
        WaitUntil(Function() Not d.Visible)
    End Sub

    <Fact>
    Public Sub RichMessageBoxShowsTheMessageWithTheCaption()
        ' A list is shown as {a, b}, and a value given without a caption appears under メッセージ.
        UiDo(Sub() Main.BeginInvoke(Sub() NSRichMessageBox.Msg(New List(Of String) From {"a", "b"}, "題名")))
        Dim d As Form = WaitForDialog("題名")
        Assert.Equal("{a, b}", ShownText(Of TextBox)(d))
        ClickButton(d, "OK")

        UiDo(Sub() Main.BeginInvoke(Sub() NSRichMessageBox.Msg(42)))
        Assert.Equal("42", ShownText(Of TextBox)(WaitForDialog("メッセージ")))
        Answer("メッセージ", DialogResult.OK)
    End Sub

    <Fact>
    Public Sub RichInputBoxReturnsTheTypedTextAndCancelDoesNotRegister()
        ' Both buttons are checked: 入力完了 sets DoneRegisterButton and keeps the typed text, while
        ' キャンセル leaves the initial text.
        For Each done As Boolean In {True, False}
            Dim box As NSRichInputBox = Ui(Function() New NSRichInputBox With {.Message = "名前は？", .InputText = "初期"})
            ' ShowDialog is posted so the test thread stays free to find and drive the modal box.
            UiDo(Sub() Main.BeginInvoke(Sub() box.ShowDialog()))
            Dim d As Form = WaitForForm(Function(f) f Is box AndAlso f.Visible)
            Assert.Equal("初期", ShownText(Of TextBox)(d))
            Assert.Equal("名前は？", ShownText(Of Label)(d))
            d.Invoke(Sub() AllControls(d).OfType(Of TextBox)().Single().Text = "太郎")
            ClickButton(d, If(done, "入力完了", "キャンセル"))
            Assert.Equal(done, box.DoneRegisterButton)
            Assert.Equal(If(done, "太郎", "初期"), box.InputText)
        Next
    End Sub

    <Fact>
    Public Sub ToastFadesAndClosesByItself()
        ' The GUID makes the message unique, so only this toast matches among the open forms.
        Dim msg As String = "トースト" & Guid.NewGuid().ToString("N")
        UiDo(Sub() NSToastDialog.ShowTemporary(msg))
        Dim shows As Func(Of Form, Boolean) = Function(f) f.Controls.Cast(Of Control)().Any(Function(c) c.Text = msg)
        Dim toast As Form = WaitForForm(Function(f) f.Visible AndAlso shows(f))
        ' Opacity falling below 0.9 shows the fade has started. The form must then leave OpenForms
        ' on its own within 5 seconds.
        WaitUntil(Function() Ui(Function() toast.Opacity < 0.9), 5000)
        WaitUntil(Function() Ui(Function() Not Application.OpenForms.Cast(Of Form)().Any(shows)), 5000)
    End Sub

    ''' <summary>
    ''' Runs four asserts, two of which fail, so the result dialog must report four run and two
    ''' errors, with Nothing shown as &lt;Nothing&gt;.
    ''' </summary>
    Private Class Mini
        Inherits NSTestBase
        Public Overrides Function TestUnitName() As String
            Return "ミニ"
        End Function
        Public Overrides Sub TestAll()
            assert(1, 1)
            assert("a", "a")
            assert(1, 2)
            assert("x", Nothing)
        End Sub
    End Class

    <Fact>
    Public Sub ExecuteTestShowsPassesAndFailures()
        UiDo(Sub() Main.BeginInvoke(Sub() Call New Mini().ExecuteTest()))
        Dim d As Form = WaitForDialog("【ミニ】のテスト結果")
        Dim text As String = ShownText(Of TextBox)(d)
        Assert.Contains("テスト実施件数：4", text)
        Assert.Contains("内、エラー件数：2", text)
        Assert.Contains("expected=[1] actual=[2]", text)
        Assert.Contains("expected=[x] actual=[<Nothing>]", text)
        ClickButton(d, "OK")
    End Sub
End Class
