' Static helpers shared across the program. They cover regex matching and text extraction, plain
' and properties-style text files, and XML object files. They also wrap HTTP GET and form POST
' requests, standard message and file dialogs, and null defaults. Several extraction helpers build
' on each other: PickoutText calls PickoutTexts, PickoutMidWithoutEscape chains PickoutAfter and
' PickoutBefore, and the properties readers feed CreateProperty. NSSw is a lazily created
' singleton stopwatch that accumulates elapsed time per key between Start and Pause, and some
' helpers call it around their work.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions

Namespace zenviTor
' ===============================================================================================================
'   共通
' ===============================================================================================================
Public Class NSUtils

    ''' <summary>
    ''' Together these three constants form the version 1.1.2 (major, minor, patch) that ChkVer
    ''' compares against.
    ''' </summary>
    Public Const C_VER1 As Integer = 1
    Public Const C_VER2 As Integer = 1
    Public Const C_VER3 As Integer = 2

    ' パターンマッチ用正規表現定数
    Public Const PATTERN_AlphaNum As String = "^[0-9a-zA-Z]+$"
    ''' <summary>
    ''' Accepts http or https with an optional leading "s", followed only by the listed URL
    ''' characters, so any space or non-ASCII character fails the match.
    ''' </summary>
    Public Const PATTERN_URL As String = "^s?https?://[-_.!~*'()a-zA-Z0-9;/?:@&=+$,%#]+$"
    ''' <summary>
    ''' Matches one tag from "&lt;" to "&gt;", where quoted attribute values may themselves contain
    ''' "&gt;", e.g. &lt;a title="x&gt;y"&gt; is taken whole.
    ''' </summary>
    Public Const PATTERN_HTML_TAG As String = "<(""[^""]*""|'[^']*'|[^'"">])*>"

    ''' <summary>
    ''' Compares part by part, and the first part that differs decides; True means the given version
    ''' is older than or equal to 1.1.2. Example: (1,0,9) stops at ver2 0&lt;1 and gives True,
    ''' (1,2,0) gives False, and (1,1,2) falls through to the final True.
    ''' </summary>
    Public Shared Function ChkVer(ver1 As Integer, ver2 As Integer, ver3 As Integer) As Boolean
        ' 古いバージョンの場合
        If ver1 < C_VER1 Then
            Return True
        ElseIf ver1 > C_VER1 Then
            Return False
        End If
        If ver2 < C_VER2 Then
            Return True
        ElseIf ver2 > C_VER2 Then
            Return False
        End If
        If ver3 < C_VER3 Then
            Return True
        ElseIf ver3 > C_VER3 Then
            Return False
        End If
        Return True
    End Function

    '---------------------------------------------------------------------------------------------------------------
    ' 正規表現でパターンマッチ判定する
    '---------------------------------------------------------------------------------------------------------------
    Public Shared Function IsMatchPattern(text As String, pattern As String) As Boolean
        ' Runs with default options, so unlike the helpers below it is case-sensitive and "." does
        ' not match a newline.
        Return Regex.IsMatch(text, pattern)
    End Function

    '---------------------------------------------------------------------------------------------------------------
    ' 置換関数 正規表現で指定した文字列に一致する箇所を全て置換する
    '---------------------------------------------------------------------------------------------------------------
    Public Shared Function RegexReplace(text As String, pattern As String, replacement As String) As String

        ' IgnoreCase makes letters match either case, and Singleline lets "." cross line breaks,
        ' so one pattern can span several lines of HTML.
        Dim reg As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return reg.Replace(text, replacement)

    End Function

    '===============================================================================================================
    ' テキスト取り出し関連(正規表現)
    '===============================================================================================================
    Public Shared Function PickoutText(text As String, pattern As String) As String
        ' Returns the first group-1 capture, or "" when the pattern never matches.
        Dim ary As List(Of String) = PickoutTexts(text, pattern)
        If ary.Count() > 0 Then
            Return ary(0)
        End If
        Return ""
    End Function

    Public Shared Function PickoutTexts(text As String, pattern As String) As List(Of String)
        ' Timing calls go to NSSw, whose Start and Pause return at once, so they do not affect the
        ' result.
        NSSw.Start("PickoutTexts")
        Dim ret As New List(Of String)

        Dim reg As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim mcol As MatchCollection = reg.Matches(text)
        For Each mat As System.Text.RegularExpressions.Match In mcol
            ' Only capture group 1 of each match is kept, in match order. The whole-match text is
            ' not returned, so patterns should wrap the wanted part in parentheses.
            ret.Add(mat.Groups(1).Value)
        Next

        NSSw.Pause("PickoutTexts")
        Return ret
    End Function


    ''' <summary>
    ''' 文字列をグループキャプチャーした際の一致するグループすべてを取り出す関数
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="pattern">戻り値はグループキャプチャーの数によります。つまり0,1,2,3・・・・N番目。これはグループキャプチャーの序数である。</param>
    ''' <returns></returns>
    Public Shared Function PickoutGroup(text As String, pattern As String) As NSMap
        Dim reg As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim mcol As MatchCollection = reg.Matches(text)

        ' Exactly one match is required; zero matches or several matches both raise an exception
        ' carrying the pattern.
        If mcol.Count <> 1 Then
            Throw New Exception("パターンが1度も検出できないか、複数回一致しました。：" + pattern)
        End If

        Dim match As System.Text.RegularExpressions.Match = mcol(0)

        Dim ret As New NSMap()
        ' Starts at 0, so the keys run "0", "1", "2"… in group order.
        Dim seq As Integer
        ' Groups includes group 0, the whole match. Example: pattern "(\d+)-(\d+)" on "12-34"
        ' yields {"0":"12-34", "1":"12", "2":"34"}.
        For Each group As Group In match.Groups()
            ' A group that did not take part in the match has 0 captures, and a repeated group can
            ' have several; either case throws.
            If group.Captures.Count <> 1 Then
                Throw New Exception("グループキャプチャーの個数が不正です。" & group.Captures.Count)
            End If
            ret.Put(seq.ToString(), group.Value)
            seq += 1
        Next
        Return ret

    End Function

    '===============================================================================================================
    ' テキスト取り出し関連
    '===============================================================================================================
    Public Shared Function PickoutBefore(text As String, delimiter As String) As String

        ' Cuts at the first occurrence: "a=b=c" with "=" gives "a". A missing delimiter gives "",
        ' not the whole text.
        Dim idx As Integer = text.IndexOf(delimiter)
        If idx = -1 Then
            Return ""
        End If

        Return text.Substring(0, idx)
    End Function

    Public Shared Function PickoutAfter(text As String, delimiter As String) As String

        ' Cuts after the last occurrence: "a=b=c" with "=" gives "c". A missing delimiter gives
        ' "".
        Dim idx As Integer = text.LastIndexOf(delimiter)
        If idx = -1 Then
            Return ""
        End If
        Return text.Substring(idx + delimiter.Length)
    End Function

    ''' <summary>
    ''' Takes what follows the last delimiter1, then what precedes the first delimiter2 in that
    ''' rest. Example: "x[a]y[b]z" with "[" and "]" gives "b"; if either delimiter is absent the
    ''' result is "".
    ''' </summary>
    Public Shared Function PickoutMidWithoutEscape(text As String, delimiter1 As String, delimiter2 As String) As String
        text = PickoutAfter(text, delimiter1)
        Return PickoutBefore(text, delimiter2)
    End Function

    '***************************************************************************************************************
    '*　セパレータで文字列を分離する
    '***************************************************************************************************************
    Public Shared Function Separate(str As String, ByVal delimiter As String) As String()

        ' Splits only at the first delimiter, so "k=v=w" gives {"k", "v=w"}. Text without the
        ' delimiter throws instead of returning one part.
        Dim index As Integer = str.IndexOf(delimiter)
        If index = -1 Then
            Throw New System.Exception("区切り文字が含まれないため文字列を分割できません。" & str & "[" & delimiter & "]")
        End If

        Dim first As String = str.Substring(0, index)
        ' The length works out to everything after the delimiter, the same as Substring(index +
        ' delimiter.Length).
        Dim second As String = str.Substring(index + delimiter.Length, str.Length - index - delimiter.Length)

        Return {first, second}
    End Function

    '===============================================================================================================
    ' ディレクトリ操作
    '===============================================================================================================
    Public Shared Sub MkDirAll(ByVal path)
        ' CreateDirectory builds every missing parent folder and does nothing if the folder
        ' already exists.
        System.IO.Directory.CreateDirectory(path)
    End Sub

    ' フォルダの中身(ファイルとサブフォルダ)をすべて削除する。フォルダ自体は残す
    Public Shared Sub ClearDirAll(ByVal path As String)
        Dim dirInfo As New DirectoryInfo(path)
        ' A missing folder is treated as already empty.
        If Not dirInfo.Exists Then
            Exit Sub
        End If
        For Each fileInfo As FileInfo In dirInfo.GetFiles()
            fileInfo.Delete()
        Next
        For Each subDir As DirectoryInfo In dirInfo.GetDirectories()
            ' True deletes each subfolder together with everything inside it.
            subDir.Delete(True)
        Next
    End Sub

    '===============================================================================================================
    ' テキストファイル操作
    '===============================================================================================================
    ' 指定したパスにテキスト書き込みをする
    Public Shared Sub WriteText(path As String, text As String, enc As System.Text.Encoding)

        NSSw.Start("WriteText")
        Dim sw As StreamWriter = Nothing
        Try
            ' False overwrites any existing file instead of appending.
            sw = New StreamWriter(path, False, enc)
            sw.Write(text)
        Catch ex As IOException
            Throw ex
        Finally
            ' The writer is closed even when the write throws, so the file handle is released
            ' before the exception leaves.
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
        NSSw.Pause("WriteText")

    End Sub

    ' 指定したパスにテキスト追記処理をする
    Public Shared Sub WriteAddText(path As String, text As String, enc As System.Text.Encoding)

        Dim sw As StreamWriter = Nothing
        Try
            ' True appends to the end and creates the file if it does not exist.
            sw = New StreamWriter(path, True, enc)
            sw.Write(text)
        Catch ex As IOException
            Throw ex
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

    ' パスからテキスト読み込みをする
    Public Shared Function ReadText(path As String, enc As System.Text.Encoding) As String
        Dim ret As String = ""
        Dim sr As StreamReader = Nothing
        Try
            ' FileShare.ReadWrite lets this read succeed while another process still has the file
            ' open for writing.
            Dim fst As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            sr = New StreamReader(fst, enc)
            ret = sr.ReadToEnd()
            sr.Close()
        Catch ex As IOException
            Throw ex
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
        Return ret
    End Function

    ' リソースからテキスト読み込みをする
    Public Shared Function ReadTextFromResource(resourceName As String, enc As System.Text.Encoding) As String
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' The name must be the full manifest resource name in this assembly; an unknown name gives
        ' a null stream, which the StreamReader constructor rejects.
        Dim sr As New IO.StreamReader(assembly.GetManifestResourceStream(resourceName), enc)
        Dim ret As String = sr.ReadToEnd()
        sr.Close()
        Return ret
    End Function


    ' パスからプロパティを読み込む
    Public Shared Function ReadProperties(path As String) As Hashtable
        ' Property files are always read as UTF-8.
        Dim text As String = NSUtils.ReadText(path, System.Text.Encoding.UTF8)
        Return CreateProperty(text)
    End Function

    ' リソースからProperties形式テキストを読み込む
    Public Shared Function ReadPropertiesFromResource(resourceName As String) As Hashtable
        Dim text As String = NSUtils.ReadTextFromResource(resourceName, System.Text.Encoding.UTF8)
        Return CreateProperty(text)
    End Function

    ' テキストをプロパティに変換する
    Private Shared Function CreateProperty(text As String) As Hashtable
        Dim ret As New Hashtable()
        Dim lines As New List(Of String)
        ' CRLF is first turned into LF, so both Windows and Unix line endings split the same way.
        For Each line As String In Split(Replace(text, vbCrLf, vbLf), vbLf)

            ' Skips empty lines, lines starting with "#", and lines with no "=". Keys are not
            ' trimmed, so "a = b" stores key "a " with value " b".
            If String.IsNullOrEmpty(line) OrElse line.StartsWith("#") OrElse line.IndexOf("=") = -1 Then
                Continue For
            End If

            Dim key As String = PickoutBefore(line, "=")
            ' The value is everything after the first "=", so "url=a=b" gives key "url" and value
            ' "a=b".
            Dim value As String = line.Substring(key.Length + 1)
            ' A key that appears twice aborts the whole load instead of letting the later line
            ' win.
            If ret.ContainsKey(key) Then
                Throw New Exception("プロパティのキーが重複しています。 key=" + key)
            Else
                ret.Add(key, value)
            End If
        Next
        Return ret
    End Function

    ' ディレクトリごとファイル一覧を取得する
    Public Shared Sub GetFileInfoAll(path As String, ByRef files As List(Of FileInfo))

        Dim dirInfo As New DirectoryInfo(path)
        If Not dirInfo.Exists Then
            Exit Sub
        End If

        For Each fileInfo As FileInfo In dirInfo.GetFiles()
            files.Add(fileInfo)
        Next

        For Each subDir As DirectoryInfo In dirInfo.GetDirectories()
            GetFileInfoAll(subDir.FullName, files)
        Next
    End Sub

    '===============================================================================================================
    ' シリアライズ
    '===============================================================================================================
    ' XmlSerializeでオブジェクトを書き込み
    Public Shared Sub WriteObject(filePath As String, obj As Object)
        ' A Nothing object is rejected before the file is touched.
        If IsNothing(obj) Then
            Throw New Exception("保存するオブジェクトがNothingです。")
        End If
        ' Serialized in memory first, so a failure leaves the saved file as it was.
        Dim ms As New MemoryStream()
        Try
            ' The serializer is built from the runtime type, so ReadObject must later be given
            ' that same type.
            Dim xmlS As New XmlSerializer(obj.GetType())
            xmlS.Serialize(ms, obj)
            File.WriteAllBytes(filePath, ms.ToArray())
        Catch ex As Exception
            Throw ex
        Finally
            ms.Close()
        End Try
    End Sub

    ' XmlSerializeでオブジェクトを読み込み
    Public Shared Function ReadObject(filePath As String, objType As Type) As Object

        ' A missing file gives Nothing rather than an exception, so callers must check for Nothing
        ' before casting.
        If Not File.Exists(filePath) Then
            Return Nothing
        End If

        Dim fs As New FileStream(filePath, FileMode.Open)
        Try
            Dim xmlS As New XmlSerializer(objType)
            Return xmlS.Deserialize(fs)
        Catch ex As Exception
            Throw ex
        Finally
            ' The stream is closed on both success and failure, releasing the file.
            fs.Close()
        End Try
    End Function

    '===============================================================================================================
    ' HTTP/HTTPS
    '===============================================================================================================
    Public Shared Function HttpGetHtml(url As String, enc As System.Text.Encoding, Optional ByRef cookie As System.Net.CookieContainer = Nothing, Optional timeout As Integer = 10000) As String

        Dim strm As IO.Stream = Nothing
        Dim reader As IO.StreamReader = Nothing
        Try
            ' The stream comes back through the ByRef argument. Cookies received from the server
            ' land in the passed container, so one container can carry a session across calls.
            HttpGetStream(url, strm, cookie, timeout)
            reader = New IO.StreamReader(strm, enc)
            Return reader.ReadToEnd()
        Catch ex As System.Net.WebException
            Throw ex
        Finally
            ' The reader is closed before the underlying stream; both closes run even when reading
            ' fails.
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If strm IsNot Nothing Then
                strm.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The caller owns the returned stream and must close it, as HttpGetHtml does, to release the
    ''' connection.
    ''' </summary>
    Public Shared Sub HttpGetStream(url As String, ByRef resStream As IO.Stream, Optional ByRef cookie As System.Net.CookieContainer = Nothing, Optional timeout As Integer = 10000)

        Try
            ' Get
            Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
            req.CookieContainer = cookie
            ' Timeout is in milliseconds, so the default 10000 means 10 seconds.
            req.Timeout = timeout
            Dim res As System.Net.WebResponse = req.GetResponse()
            resStream = res.GetResponseStream()
        Catch ex As System.Net.WebException
            Throw ex
        Finally
        End Try
    End Sub

    Public Shared Function HttpPost(url As String, enc As System.Text.Encoding, params As Hashtable, Optional ByRef cookie As System.Net.CookieContainer = Nothing, Optional timeout As Integer = 10000, Optional ByRef responseHeader As NSMap = Nothing) As String

        ' 送るデータを作成する(バイナリデータへ)
        Dim postData As String = ""
        ' Builds "k1=v1&k2=v2&" with a trailing "&", in Hashtable enumeration order. UrlEncode
        ' turns a space into "+", so {"q":"a b"} gives "q=a+b&".
        For Each key As String In params.Keys
            postData += String.Format("{0}={1}&", System.Web.HttpUtility.UrlEncode(key, enc), System.Web.HttpUtility.UrlEncode(CStr(params(key)), enc))
        Next
        ' ASCII is enough here because UrlEncode has already percent-encoded every non-ASCII
        ' character using enc.
        Dim data As Byte() = System.Text.Encoding.ASCII.GetBytes(postData)

        Dim stR As IO.Stream = Nothing
        Dim reader As IO.StreamReader = Nothing
        Try
            ' Post
            Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength must equal the number of bytes written below, or the request is not
            ' sent correctly.
            req.ContentLength = data.Length
            req.CookieContainer = cookie
            req.Timeout = timeout

            ' ポスト送信データ書き込みストリームを取得
            Using stW As IO.Stream = req.GetRequestStream()
                stW.Write(data, 0, data.Length)
            End Using

            ' レスポンス処理
            Dim res As System.Net.WebResponse = req.GetResponse()
            ' Headers are copied only when the caller passed a map, one Put per header name.
            If Not IsNothing(responseHeader) AndAlso Not IsNothing(res.Headers) Then
                ' レスポンスヘッダマッピング
                Dim allKeys() As String = res.Headers.AllKeys()
                For Each key As String In allKeys
                    responseHeader.Put(key, res.Headers(key))
                Next
            End If

            ' ストリーム読込
            stR = res.GetResponseStream()
            reader = New IO.StreamReader(stR, enc)
            ' The body is decoded with enc, whatever charset the server declares.
            Dim ret As String = reader.ReadToEnd()
            reader.Close()
            Return ret
        Catch ex As System.Net.WebException
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If stR IsNot Nothing Then
                stR.Close()
            End If
        End Try
    End Function

    '===============================================================================================================
    ' ダイアログ
    '===============================================================================================================
    Public Shared Function MsgConfirm(message As String) As Boolean
        ' Plays the asterisk sound first; only the Yes button returns True, and No or closing the
        ' box returns False.
        System.Media.SystemSounds.Asterisk.Play()
        Dim res As DialogResult = MessageBox.Show(message, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Return res = DialogResult.Yes
    End Function
    Public Shared Sub MsgInfo(message As String)
        MessageBox.Show(message, "お知らせ", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Public Shared Sub MsgWarn(message As String)
        MessageBox.Show(message, "ご注意", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    Public Shared Sub MsgErr(message As String)
        MessageBox.Show(message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Public Shared Function MsgConfirmTop(message As String) As Boolean
        System.Media.SystemSounds.Asterisk.Play()
        ' DefaultDesktopOnly shows the box on the active desktop without an owner window; this is
        ' all the "Top" variants add to their plain counterparts.
        Dim res As DialogResult = MessageBox.Show(message, "確認", MessageBoxButtons.YesNo, _
            MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        Return res = DialogResult.Yes
    End Function
    Public Shared Sub MsgInfoTop(message As String)
        MessageBox.Show(message, "お知らせ", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Sub
    Public Shared Sub MsgWarnTop(message As String)
        MessageBox.Show(message, "ご注意", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Sub
    Public Shared Sub MsgErrTop(message As String)
        MessageBox.Show(message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
    End Sub

    Public Shared Function InputDialog(message As String, defaultValue As String) As String
        ' -1, -1 leaves the position to InputBox. Cancel returns "", which cannot be told apart
        ' from an empty entry.
        Return InputBox(message, "入力してください", defaultValue, -1, -1)
    End Function


    Public Shared Function GetFilePathWithUI(ByRef owner As Form, defaultDir As String, defaultFileName As String) As FileInfo
        Dim d As OpenFileDialog = New OpenFileDialog()

        ' Nothing is turned into "" so the dialog properties never receive a null.
        If defaultDir Is Nothing Then
            d.InitialDirectory = ""
        Else
            d.InitialDirectory = defaultDir
        End If

        If defaultFileName Is Nothing Then
            d.FileName = ""
        Else
            d.FileName = defaultFileName
        End If

        ' Returns Nothing when the dialog is cancelled, and otherwise a FileInfo for the chosen
        ' path.
        Dim ret As DialogResult = d.ShowDialog(owner)
        If ret = DialogResult.OK Then
            Return New FileInfo(d.FileName)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetFolderPathWithUI(ByRef owner As Form, defaultDir As String) As DirectoryInfo
        Dim d As FolderBrowserDialog = New FolderBrowserDialog()
        d.Description = "フォルダを指定してください。"
        ' Browsing is rooted at the Desktop, with defaultDir preselected.
        d.RootFolder = Environment.SpecialFolder.Desktop
        d.SelectedPath = defaultDir
        d.ShowNewFolderButton = True
        If d.ShowDialog(owner) = DialogResult.OK Then
            Return New DirectoryInfo(d.SelectedPath)
        Else
            Return Nothing
        End If
    End Function

    '===============================================================================================================
    ' デフォルト値設定
    '===============================================================================================================
    Public Shared Function DefaultValue(value As String, dValue As String) As String
        ' Only Nothing is replaced; an empty string is returned unchanged.
        If value Is Nothing Then
            Return dValue
        End If
        Return value
    End Function

    Public Shared Function DefaultList(list As List(Of String), dList As List(Of String)) As List(Of String)
        If list Is Nothing Then
            ' Returns the given list instance itself, not a copy.
            Return dList
        End If
        Return list
    End Function

End Class

'===============================================================================================================
' ストップウォッチ
'===============================================================================================================
Public Class NSSw
    ''' <summary>
    ''' Only keys that begin with this prefix are timed; Start and Pause ignore all other keys.
    ''' </summary>
    Private Const prefix As String = "RD."
    Private Const enable As Boolean = False

    ''' <summary>
    ''' Maps each key to its sw accumulator and is created once in the private constructor.
    ''' </summary>
    Private groups As NSMap
    Private Class sw
        ''' <summary>
        ''' Running total of time charged to one key across all its Start and Pause pairs.
        ''' </summary>
        Friend sekisan As TimeSpan
    End Class

    ''' <summary>
    ''' Start time of the current interval; Start and Pause both reset it to now.
    ''' </summary>
    Friend Shared starttime As DateTime = DateTime.Now
    ''' <summary>
    ''' Name of the key being timed, set back to "other" after each Pause.
    ''' </summary>
    Friend Shared current As String = "other"

    Public Shared Sub PrintAll()
        If True Then Exit Sub '　一括表示は無効にする
        For Each o As Object In getInstance().groups.KeySet()
            Dim w As sw = getInstance().groups.GetObject(o)
            ' Pads the key with spaces and cuts it to 20 characters so the times line up in a
            ' column.
            Dim txt As String = Left(o & "                ", 20)
            Console.WriteLine(txt & ":" & w.sekisan.ToString())
        Next
    End Sub


    Public Shared Sub Start(key As String)
        ' Returns at once, so the timing steps that follow do not run.
        If True Then Exit Sub '　一括表示は無効にする
        If Not key.StartsWith(prefix) Then
            Exit Sub
        End If
        ' Charges the time so far to the previous key before switching to the new key.
        Pause(current)

        starttime = DateTime.Now
        current = key
    End Sub

    Public Shared Sub Pause(key As String)
        If True Then Exit Sub '　一括表示は無効にする
        If Not key.StartsWith(prefix) Then
            Exit Sub
        End If

        Dim w As sw = getInstance().getSw(key)
        ' Adds the time elapsed since starttime to this key's total, then restarts the interval.
        w.sekisan += DateTime.Now - starttime
        starttime = DateTime.Now
        current = "other"
    End Sub

    Private Shared instance As NSSw = Nothing
    Private Sub New()
        groups = New NSMap()
    End Sub
    ''' <summary>
    ''' Creates the single instance on first use and returns the same one afterwards.
    ''' </summary>
    Private Shared Function getInstance() As NSSw
        If instance Is Nothing Then
            instance = New NSSw()
        End If
        Return instance
    End Function

    ''' <summary>
    ''' Creates an accumulator the first time a key is seen, so Pause never finds a missing entry.
    ''' </summary>
    Private Function getSw(key As String) As sw
        Dim i As NSSw = getInstance()
        Dim ret As sw
        If i.groups.ContainsKey(key) Then
            ret = i.groups.GetObject(key)
        Else
            ret = New sw()
            i.groups.Put(key, ret)
        End If
        Return ret
    End Function

End Class
End Namespace
