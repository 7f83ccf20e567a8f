' A test unit that checks NSUtils helpers and NSMap by expected-versus-actual calls to the
' inherited assert, which records each outcome for NSTestBase to report. TestAll runs the utility
' checks first and the container checks second. The utility checks create folders and files under
' C:\tmp\NSUtilsTest, with random 0–99 suffixes in their names, and fetch a web page, so they need
' a writable C:\tmp and network access. The nested Sample class is the object written to XML and
' read back, and its Equals override compares field values.
Namespace zenviTor
Public Class NSTest
    Inherits NSTestBase

    Public Overrides Function TestUnitName() As String
        Return "NSTest"
    End Function
    Public Overrides Sub TestAll()
        TestNSUtils()
        TestNSContainer()
    End Sub

    Public Sub TestNSUtils()
        ''正規表現''''''''''''''''''''''''
        assert(True, NSUtils.IsMatchPattern("テストABC123文字列", "^テスト[a-zA-Z0-9]+文字列$"))
        ' Without anchors the pattern may match anywhere inside the text, so the trailing "zzz"
        ' does not stop a match. With ^ and $ in the next line, the leading "aaa" does.
        assert(True, NSUtils.IsMatchPattern("テストABC123文字列zzz", "テストABC123文字列"))
        assert(False, NSUtils.IsMatchPattern("aaaテストABC123文字列zzz", "^テストABC123文字列$"))
        ''正規表現置換
        assert("I am cat.", NSUtils.RegexReplace("I am <b>cat</b>.", "<(" & Chr(34) & "[^" & Chr(34) & "]*" & Chr(34) & "|'[^']*'|[^'" & Chr(34) & ">])*>", ""))
        assert("JOHN SMITH", NSUtils.RegexReplace("147:JOHN SMITH", "^[0-9]+:", ""))
        ' ^ anchors at the start, so "abc147:" has no match and the text comes back unchanged.
        assert("abc147:JOHN SMITH", NSUtils.RegexReplace("abc147:JOHN SMITH", "^[0-9]+:", ""))


        ''文字の取り出し
        '１つの取り出し
        assert("taro", NSUtils.PickoutText("id='1' name='taro' age='10' ;", "name='(.*?)'"))

        ' When nothing matches, PickoutText gives an empty string rather than Nothing.
        assert("", NSUtils.PickoutText("id='1' age='10' ;", "name='(.*?)'"))

        '複数の取り出し用
        assert("taro", NSUtils.PickoutTexts("id='1' name='taro' age='10' ;", "name='(.*?)'")(0))
        assert(0, NSUtils.PickoutText("id='1' age='10' ;", "name='(.*?)'").Count())
        ' The lazy (.*?) stops at the next quote, so each quoted value is a separate match: "1",
        ' "taro" and "10" at indexes 0, 1 and 2.
        assert("1", NSUtils.PickoutTexts("id='1' name='taro' age='10' ;", "'(.*?)'")(0))
        assert("taro", NSUtils.PickoutTexts("id='1' name='taro' age='10' ;", "'(.*?)'")(1))
        assert("10", NSUtils.PickoutTexts("id='1' name='taro' age='10' ;", "'(.*?)'")(2))

        '部分一致用
        assert("1", NSUtils.PickoutGroup("id='1' name='taro' age='10' ;", "id='([0-9]+)' name='([a-z]+)' age='([0-9]+)'").GetString("1"))
        assert("taro", NSUtils.PickoutGroup("id='1' name='taro' age='10' ;", "id='([0-9]+)' name='([a-z]+)' age='([0-9]+)'").GetString("2"))
        assert("10", NSUtils.PickoutGroup("id='1' name='taro' age='10' ;", "id='([0-9]+)' name='([a-z]+)' age='([0-9]+)'").GetString("3"))

        ''よく使うもの
        assert("text.php", NSUtils.PickoutBefore("text.php?param1=abc&param2=def", "?"))
        ' PickoutBefore and PickoutAfter give "" when the marker is absent, not the whole input.
        assert("", NSUtils.PickoutBefore("abc", "?"))
        assert("param1=abc&param2=def", NSUtils.PickoutAfter("text.php?param1=abc&param2=def", "?"))
        assert("", NSUtils.PickoutAfter("abc", "?"))
        ' The expectation shows the markers are literal text. As a regex, "?" would make the "p"
        ' optional and leave "?" at the start of the result.
        assert("param1=abc", NSUtils.PickoutMidWithoutEscape("text.php?param1=abc&param2=def", ".php?", "&"))
        assert("", NSUtils.PickoutMidWithoutEscape("abc", "?", "&"))

        assert(2, NSUtils.Separate("text.php?param1=abc&param2=def", ".php?").Length())
        ' Separate splits on the literal multi-character marker, giving "text" and the rest after
        ' ".php?".
        assert("text", NSUtils.Separate("text.php?param1=abc&param2=def", ".php?")(0))
        assert("param1=abc&param2=def", NSUtils.Separate("text.php?param1=abc&param2=def", ".php?")(1))
        assert(2, NSUtils.Separate("text.php?param1=abc&param2=def", ".php?").Length())

        ''ディレクトリ
        Dim testDir As String = "C:\tmp\NSUtilsTest\sub1\sub2\" & randomObject.Next(100)
        NSUtils.MkDirAll(testDir)
        assert(True, System.IO.Directory.Exists(testDir))
        assert(True, System.IO.Directory.Exists("C:\tmp\NSUtilsTest"))
        assert(True, System.IO.Directory.Exists("C:\tmp\NSUtilsTest\sub1"))
        assert(True, System.IO.Directory.Exists("C:\tmp\NSUtilsTest\sub1\sub2"))

        ''テキストファイル読み書き
        Dim str1 As String = "亜弌♪①髙彅﨑∩∵￢㈱ヰヱヵヶ你〜‐￡‑£～" & randomObject.Next(100)
        Dim file1 As String = "C:\tmp\NSUtilsTest\SampleText" & randomObject.Next(100) & ".txt"
        NSUtils.WriteText(file1, str1, System.Text.Encoding.UTF8)
        assert(str1, NSUtils.ReadText(file1, System.Text.Encoding.UTF8))
        Dim str2 As String = "abcd"
        NSUtils.WriteAddText(file1, str2, System.Text.Encoding.UTF8)
        ' WriteAddText appends, so the file now holds str1 followed by "abcd".
        assert(str1 & str2, NSUtils.ReadText(file1, System.Text.Encoding.UTF8))

        ''プロパティーファイルの読み込み
        Dim p As New System.Text.StringBuilder()
        p.Append("key1=value1" & vbCrLf)
        p.Append("#key2=value2" & vbCrLf)
        p.Append("key2.value2" & vbCrLf)
        p.Append(vbCrLf)
        p.Append("key3=value3=value4" & vbCrLf)
        p.Append("key4=" & vbCrLf)
        ' Expected parse: "#key2" is a comment, and "key2.value2" and the blank line have no '='
        ' and are dropped. Only the first '=' splits, so key3 keeps "value3=value4" and key4 maps
        ' to "". That leaves 3 keys.
        NSUtils.WriteText("C:\tmp\NSUtilsTest\sampleProp.txt", p.ToString(), System.Text.Encoding.UTF8)
        Dim hash As Hashtable = NSUtils.ReadProperties("C:\tmp\NSUtilsTest\sampleProp.txt")
        assert("value1", hash("key1"))
        assert("value3=value4", hash("key3"))
        assert("", hash("key4"))
        assert(3, hash.Count)

        ''順次取得テスト
        Dim sampleFile1 As String = "C:\tmp\NSUtilsTest\" & randomObject.Next(100) & ".txt"
        Dim sampleFile2 As String = "C:\tmp\NSUtilsTest\sub1\" & randomObject.Next(100) & ".txt"
        NSUtils.WriteText(sampleFile1, "testABC", System.Text.Encoding.UTF8)
        NSUtils.WriteText(sampleFile2, "testABC", System.Text.Encoding.UTF8)
        Dim fileInfoList As New List(Of IO.FileInfo)()
        ' GetFileInfoAll appends into the list given. sampleFile2 sits in sub1, so a count of 2
        ' shows that it descends into subfolders. The match also needs FullName to equal the built
        ' path exactly.
        NSUtils.GetFileInfoAll("C:\tmp\NSUtilsTest\", fileInfoList)
        Dim cnt As Integer = 0
        For Each fileInfo As IO.FileInfo In fileInfoList
            If sampleFile1.Equals(fileInfo.FullName) Then
                cnt += 1
            End If
            If sampleFile2.Equals(fileInfo.FullName) Then
                cnt += 1
            End If
        Next
        Assert(2, cnt)

        ''Xmlオブジェクト読み書き
        Dim xml1 As String = "C:\tmp\NSUtilsTest\SampleStrObject" & randomObject.Next(100) & ".xml"
        Dim xml2 As String = "C:\tmp\NSUtilsTest\SampleObject" & randomObject.Next(100) & ".xml"
        Dim strObject1 As String = str1
        Dim obj2 As New Sample()
        obj2.SetDefaultValues(str1)

        NSUtils.WriteObject(xml1, strObject1)
        NSUtils.WriteObject(xml2, obj2)

        Dim readStrObj As String = NSUtils.ReadObject(xml1, GetType(String))
        Dim readobj2 As Sample = NSUtils.ReadObject(xml2, GetType(Sample))
        assert(strObject1, readStrObj)
        ' assert uses Object.Equals, which calls Sample's Equals override, so the read-back copy
        ' passes on equal field values and not on identity.
        assert(obj2, readobj2)


        ''取得
        Dim html As String = NSUtils.HttpGetHtml("http://blog.example", System.Text.Encoding.UTF8, Nothing, 10000)
        assert(True, html.Contains("Second Life,ブログ,Blog,"))
    End Sub

    Public Partial Class Sample

        Public StrValue As String
        Public IntValue As Integer
        Public DateValue As Date
        Public ListValue As List(Of List(Of String))

        Public Sub SetDefaultValues(ByVal str As String)
            StrValue = str
            IntValue = 123
            DateValue = New Date(2012, 7, 5, 11, 55, 1)
            ListValue = New List(Of List(Of String))
            ListValue.Add(New List(Of String)(New String() {"a", str}))
            ListValue.Add(New List(Of String)(New String() {"b"}))
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The type check comes first because the member reads on obj below are late-bound and
            ' need obj to be a Sample.
            If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
                Return False
            End If

            If Not Me.StrValue.Equals(obj.StrValue) Then
                Return False
            End If
            If Not Me.IntValue.Equals(obj.IntValue) Then
                Return False
            End If
            If Not Me.DateValue.Equals(obj.DateValue) Then
                Return False
            End If
            If Me.ListValue.Count() <> obj.ListValue.Count() Then
                Return False
            End If
            ' The nested lists are compared item by item, since List(Of T).Equals only compares
            ' references.
            For i As Integer = 0 To Me.ListValue.Count() - 1
                If Me.ListValue(i).Count() <> obj.ListValue(i).Count() Then
                    Return False
                End If
                For j As Integer = 0 To Me.ListValue(i).Count() - 1
                    If Not Me.ListValue(i)(j).Equals(obj.ListValue(i)(j)) Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' GetHashCode returns IntValue, which equal objects always share, so it agrees with
            ' Equals.
            Return Me.IntValue
        End Function
    End Class

    Private Sub TestNSContainer()
        ''KeyValue''''''''''''''''''''''''
        Dim pair As New NSKeyValue()
        pair.key = "識別子"
        pair.value = "値"
        ' NSKeyValue is expected to print as "[key] value".
        assert("[識別子] 値", pair.ToString())

        ''Map''Map''Map''Map''Map''Map''Map''Map''Map''Map''Map''Map''Map''Map
        Dim map As New NSMap()
        map.Put("key", "a")
        map.Put("1", "1")
        ' The expectations treat 1 and "1" as one key. This Put replaces the earlier "1" entry, so
        ' GetString(1) gives "2" and the key set has 5 entries after 6 puts.
        map.Put(1, 2)
        map.Put("date", New Date(2012, 7, 5, 11, 55, 1, 234))
        map.Put("obj", New Object())
        Dim list1 As New List(Of String)
        list1.Add("abc")
        list1.Add("def")
        list1.Add("ghi")
        map.Put("list", list1)
        Debug(map.ToString())

        '↓取得系
        assert(True, TypeOf (map.GetObject("date")) Is Date)
        ' The expected text uses slashes and drops the 234 ms, so it depends on how GetString
        ' formats a Date.
        assert("2012/07/05 11:55:01", map.GetString("date"))
        ' A value with no richer text form falls back to ToString, here the type name.
        assert("System.Object", map.GetString("obj"))
        assert(2, map.GetInteger(1))
        assert("2", map.GetString(1)) 'Int/Str違いでヒット
        Dim list2 As List(Of String) = map.GetStringList("list")
        assert("def", list2(1))

        '↓在存系
        assert(True, map.ContainsKeySafe("key"))
        ' Lookups are case-sensitive: "Key" does not find "key".
        assert(False, map.ContainsKeySafe("Key"))
        assert(True, map.ContainsKeySafe("1"))
        assert(True, map.ContainsKeySafe(1))
        assert(True, map.ContainsKeySafe("date"))
        assert(True, map.ContainsKeySafe("obj"))
        assert(True, map.ContainsKeySafe("list"))

        '↓KeySet
        Dim keySet As List(Of String) = map.KeySetAsStringList()
        assert(True, keySet.Contains("key"))
        assert(True, keySet.Contains("1"))
        assert(True, keySet.Contains("date"))
        assert(True, keySet.Contains("obj"))
        assert(True, keySet.Contains("list"))
        assert(5, keySet.Count)
        list2.Add("jkl")
        ' The count of 4 expects GetStringList to hand back the stored list itself, so adding to
        ' list2 changes what the map holds.
        assert(4, map.GetStringList("list").Count)

    End Sub

    Private Sub Debug(ByVal str As String)
        ' This only prints to the console. No assert checks it.
        System.Console.WriteLine(str)
    End Sub
End Class
End Namespace
