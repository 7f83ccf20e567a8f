' Runs scripts in the editor and checks the message each run ends with, together with its effects
' on the file system and on small windows the tests open themselves. RunScript sets the text,
' starts the run and answers one dialog if asked to. It then returns the message box once Run is
' enabled again, so each assertion sees a finished run. Error messages follow the pattern of the
' line number, the line in brackets, then the reason. Each test object gets its own temporary
' folder, and Dirs lists its subfolders in ordinal order so a folder check is a single string
' compare.
Imports System.Threading

Public Class RunnerTests
    ''' <summary>
    ''' Title of the dialog that msg and ms lines open; tests wait for it and answer it.
    ''' </summary>
    Private Const MSG_TITLE As String = "ATスクリプトからのメッセージ"
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets a fresh folder.
    ''' </summary>
    Private ReadOnly _dir As String = TempDir()

    Public Sub New()
        UiDo(Sub()
                 ' A 20 ms step interval keeps runs short. With auto retry off, a missing window
                 ' brings up the 確認 question rather than the 待機中 dialog, and the one test that
                 ' needs auto retry turns it on itself.
                 Main.NumericUpDownInterval.Value = 20
                 Main.CheckBoxAutoRetry.Checked = False
             End Sub)
    End Sub

    ''' <summary>A window of the test's own with a text box and a button 押す that counts its clicks.</summary>
    Friend Shared Function ShowTarget(title As String, Optional clicks As List(Of String) = Nothing) As Form
        Dim target As Form = Ui(Function()
                      Dim f As New Form With {.Text = title, .StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(700, 100)}
                      Dim box As New TextBox With {.Name = "box", .Width = 200}
                      Dim btn As New Button With {.Text = "押す", .Top = 40, .Width = 100, .Height = 40}
                      AddHandler btn.Click, Sub() If clicks IsNot Nothing Then clicks.Add(title)
                      f.Controls.AddRange({box, btn})
                      f.Show()
                      Return f
                  End Function)
        ' fo and typ act on the active window, so the target has to become the active form before
        ' the script runs. Clicks are recorded by title so a test can tell that mus reached the
        ' button.
        WaitUntil(Function() Ui(Function() Form.ActiveForm Is target))
        Return target
    End Function

    ''' <summary>
    ''' Paths in script lines are built from this, so the folders the scripts make stay inside the
    ''' test's folder.
    ''' </summary>
    Private Function D(name As String) As String
        Return IO.Path.Combine(_dir, name)
    End Function

    Private Function Dirs() As String
        Return String.Join(",", IO.Directory.GetDirectories(_dir).Select(Function(x) IO.Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal))
    End Function

    <Fact>
    Public Sub StpWaitsAndMkdirMakesTheFolder()
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        ' stp 500 waits 500 ms, so the stopwatch must read at least that, and mkdir creates the
        ' nested x/y folders in one line.
        Assert.Equal("実行が終了しました。", RunScript("stp 500" & vbCrLf & "mkdir " & D("x/y")))
        Assert.True(sw.ElapsedMilliseconds >= 500)
        Assert.True(IO.Directory.Exists(D("x/y")))
    End Sub

    <Fact>
    Public Sub MsgOkGoesOnAndCancelStops()
        SetScript("msg こんにちは" & vbLf & "mkdir " & D("a"))
        StartRun(Function() Main.ToolStripMenuItemRun)
        ' The dialog's text is read before it is answered, and OK lets the run go on to mkdir a.
        Dim dlg As telvaTo.ATDialogMsg = DirectCast(WaitForDialog(MSG_TITLE), telvaTo.ATDialogMsg)
        Assert.Equal("こんにちは", CStr(dlg.Invoke(Function() dlg.RichTextBoxMsg.Text)))
        Answer(MSG_TITLE, DialogResult.OK)
        Assert.Equal("実行が終了しました。", WaitRunEnd())
        Assert.True(IO.Directory.Exists(D("a")))

        Assert.Equal("1行目 [ms x] でエラー：ユーザの選択により中断", RunScript("ms x" & vbLf & "mkdir " & D("b"), MSG_TITLE, DialogResult.Cancel))
        Assert.False(IO.Directory.Exists(D("b")))
    End Sub

    <Fact>
    Public Sub FoTypVdAndVdcWorkOnAWindowOfTheTest()
        Dim target As Form = ShowTarget("タイプ先の窓")
        Try
            ' fo finds the window by a title ending in *, typ sends keys with {SPACE} typed as a
            ' space, vd checks a pattern anchored by ^ and $, and vdc finds the button by its
            ' text.
            Assert.Equal("実行が終了しました。", RunScript("fo タイプ先の*" & vbCrLf & "typ hello{SPACE}world" & vbCrLf & "vd ^hello world$" & vbCrLf & "vdc 押す"))
            Assert.Equal("タイプ先の窓", Ui(Function() Main.TextBoxCurrentWindow.Text))
            Assert.Equal("hello world", Ui(Function() target.Controls("box").Text))

            Assert.StartsWith("3行目 [vd ^bye$] でエラー：想定値と実際の値が異なります。", RunScript("fo タイプ先の窓" & vbCrLf & "'c" & vbCrLf & "vd ^bye$"))
            Assert.Equal("1行目 [vdc 無い] でエラー：コントロール[無い]が見つかりません。", RunScript("vdc 無い"))
        Finally
            UiDo(Sub() target.Close())
        End Try
    End Sub

    <Fact>
    Public Sub MusClicksAButton()
        Dim clicks As New List(Of String)
        Dim target As Form = ShowTarget("クリック先の窓", clicks)
        Try
            Dim p As Drawing.Point = Ui(Function()
                                            ' The click point is the button's centre in screen
                                            ' coordinates, written in the {x, y} form that mus
                                            ' takes.
                                            Dim b As Control = target.Controls(1)
                                            Return b.PointToScreen(New Drawing.Point(b.Width \ 2, b.Height \ 2))
                                        End Function)
            Assert.Equal("実行が終了しました。", RunScript("fo クリック先の窓" & vbCrLf & "vdc 押す" & vbCrLf & "mus {" & p.X & ", " & p.Y & "}"))
            ' The click arrives through the window's message loop, so the count is awaited rather
            ' than read once.
            WaitUntil(Function() clicks.Count = 1)
            Assert.Equal("1行目 [mus {-1, 2}] でエラー：座標に変換できません。：{-1, 2}", RunScript("mus {-1, 2}"))
        Finally
            UiDo(Sub() target.Close())
        End Try
    End Sub

    <Fact>
    Public Sub CpyKeepsAndRplReplacesTheDestination()
        ' cpy copies the tree into dst and keeps the files already there, while rpl replaces dst
        ' so old.txt is gone. Both first ask a 確認 question, which is answered Yes.
        IO.Directory.CreateDirectory(D("src/sub"))
        IO.File.WriteAllText(D("src/sub/f.txt"), "f")
        IO.Directory.CreateDirectory(D("dst"))
        IO.File.WriteAllText(D("dst/old.txt"), "old")
        Assert.Equal("実行が終了しました。", RunScript("cpy " & D("src") & ">" & D("dst"), "確認", DialogResult.Yes))
        Assert.True(IO.File.Exists(D("dst/sub/f.txt")))
        Assert.True(IO.File.Exists(D("dst/old.txt")))

        Assert.Equal("実行が終了しました。", RunScript("rpl " & D("src") & ">" & D("dst"), "確認", DialogResult.Yes))
        Assert.True(IO.File.Exists(D("dst/sub/f.txt")))
        Assert.False(IO.File.Exists(D("dst/old.txt")))
    End Sub

    <Fact>
    Public Sub ImeAppAndBadArguments()
        Dim target As Form = ShowTarget("IMEの窓")
        Try
            ' ime accepts on or off in either letter case, and any other word is an argument
            ' error.
            Assert.Equal("実行が終了しました。", RunScript("fo IMEの窓" & vbCrLf & "ime ON" & vbCrLf & "ime off"))
            Assert.Equal("2行目 [ime x] でエラー：コマンド引数不正：IMコマンドの引数は[on]か[off]で指定してください。", RunScript("fo IMEの窓" & vbCrLf & "ime x"))
        Finally
            UiDo(Sub() target.Close())
        End Try
        ' The shell script makes a folder, which shows that app started it. chmod makes the script
        ' executable, and the folder is awaited because the process runs apart from the script.
        Dim app As String = D("app.sh")
        IO.File.WriteAllText(app, "#!/bin/sh" & vbLf & "mkdir '" & D("started") & "'" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & app).WaitForExit()
        Assert.Equal("実行が終了しました。", RunScript("app " & app))
        WaitUntil(Function() IO.Directory.Exists(D("started")))
        ' A missing file, a non-number after stp and an unknown command each end the run with an
        ' error of their own.
        Assert.Equal("1行目 [app " & D("none") & "] でエラー：" & D("none") & " が存在しないため起動できません。", RunScript("app " & D("none")))
        Assert.Equal("1行目 [stp x] でエラー：wtコマンドの引数が数値になっていません。", RunScript("stp x"))
        Assert.StartsWith("2行目 [foo bar] でエラー：", RunScript("stp 1" & vbCrLf & "foo bar"))
    End Sub

    <Fact>
    Public Sub MissingWindowAsksToRetryAndAutoRetryWaitsForIt()
        ' With auto retry off, a missing window brings up the 確認 question. No ends the run with
        ' the activation error reported on the vdc line, not on the fo line.
        Assert.Equal("2行目 [vdc 押す] でエラー：[無い窓]をアクティブ化できませんでした。", RunScript("fo 無い窓" & vbLf & "vdc 押す", "確認", DialogResult.No))

        ' With auto retry on, the run shows the 待機中 dialog, goes on once the window appears and
        ' ends normally.
        UiDo(Sub() Main.CheckBoxAutoRetry.Checked = True)
        SetScript("fo 後から開く窓" & vbLf & "vdc 押す")
        StartRun(Function() Main.ToolStripMenuItemRun)
        WaitForDialog("待機中")
        Dim target As Form = ShowTarget("後から開く窓")
        Try
            Assert.Equal("実行が終了しました。", WaitRunEnd())
        Finally
            UiDo(Sub() target.Close())
        End Try
    End Sub

    <Fact>
    Public Sub IfIncRepeatVariablesQuotesAndComments()
        ' Three rounds of #REPEAT with #inc give n = 1, 2, 3, so $v$$n$ yields ra1, rb2 and rc3,
        ' and the body of a #REPEAT with an empty list never runs. #IF accepts both = and ==, can
        ' compare with $n$ and supports !=, while a block #IF with a false condition skips to its
        ' #ENDIF. The quoted path keeps the apostrophe and $u$ as written, and the ' after it
        ' starts a comment.
        Dim script As String = String.Join(vbCrLf, {
            "#REPEAT v IN a,b,c",
            "#inc n",
            "mkdir " & D("r$v$$n$"),
            "#ENDREPEAT",
            "#REPEAT w IN",
            "mkdir " & D("never"),
            "#ENDREPEAT",
            "#IF n=3 THEN mkdir " & D("plain"),
            "#IF n=2 THEN mkdir " & D("never2"),
            "#IF n == $n$ THEN mkdir " & D("eq"),
            "#IF n != 3 THEN mkdir " & D("never3"),
            "#IF v != x THEN mkdir " & D("ne"),
            "#IF n=4 THEN",
            "mkdir " & D("never4"),
            "#ENDIF",
            "#IF n=3 THEN",
            "mkdir """ & D("it's $u$") & """ ' コメント",
            "#ENDIF"})
        Assert.Equal("実行が終了しました。", RunScript(script))
        Assert.Equal("eq,it's $u$,ne,plain,ra1,rb2,rc3", Dirs())
    End Sub

    <Fact>
    Public Sub BlockErrorsStopTheRun()
        ' A nested #REPEAT, an #ENDREPEAT or #ENDIF without an opener, and a second block #IF
        ' before #ENDIF are each reported on the offending line.
        Assert.StartsWith("2行目 [#REPEAT b IN 1] でエラー：", RunScript("#REPEAT a IN 1" & vbCrLf & "#REPEAT b IN 1"))
        Assert.StartsWith("1行目 [#ENDREPEAT] でエラー：", RunScript("#ENDREPEAT"))
        Assert.StartsWith("1行目 [#ENDIF] でエラー：", RunScript("#ENDIF"))
        Assert.StartsWith("3行目 [#IF a=1 THEN] でエラー：", RunScript("#inc a" & vbCrLf & "#IF a=1 THEN" & vbCrLf & "#IF a=1 THEN"))
        ' The nested #IF is rejected even inside a block whose condition is false, and the run
        ' stops there, so the later mkdir never runs.
        Assert.Equal("2行目 [#IF v=1 THEN] でエラー：#IFの中で#IFは使えません。", RunScript(String.Join(vbCrLf, {"#IF v=9 THEN", "#IF v=1 THEN", "#ENDIF", "mkdir " & D("after"), "#ENDIF"})))
        Assert.False(IO.Directory.Exists(D("after")))
    End Sub

    <Fact>
    Public Sub AMissingOrBareTargetIsRejected()
        ' fo with nothing after it leaves no target, so the next line that needs one fails, while
        ' a title of only * is rejected at once.
        Assert.Equal("2行目 [vdc 押す] でエラー：ターゲットが指定されていません。", RunScript("fo " & vbCrLf & "vdc 押す"))
        Assert.Equal("1行目 [fo *] でエラー：ウインドウ名不正：*", RunScript("fo *"))
    End Sub

    <Fact>
    Public Sub RunSelectedLinesRunsOnlyThose()
        SetScript(String.Join(vbLf, {"mkdir " & D("0"), "mkdir " & D("1"), "mkdir " & D("2"), "mkdir " & D("3")}))
        ' Each line "mkdir <dir>" plus its LF is n characters long, so offset k*n is where line
        ' k+1 starts.
        Dim n As Integer = ("mkdir " & D("0")).Length + 1
        Dim runSelected = Function(start As Integer, length As Integer) As String
                              ' The folder is emptied before each run so that Dirs shows only what
                              ' that run made.
                              For Each x As String In IO.Directory.GetDirectories(_dir)
                                  IO.Directory.Delete(x)
                              Next
                              UiDo(Sub() Main.RichTextBoxScript.Select(start, length))
                              StartRun(Function() Main.ToolStripMenuItemRunSelected)
                              Assert.Equal("実行が終了しました。", WaitRunEnd())
                              Return Dirs()
                          End Function
        Assert.Equal("1,2", runSelected(n + 2, n + 1))
        ' Whole lines 2-3, up to the line break that ends line 3, then a bare caret on line 4.
        Assert.Equal("1,2", runSelected(n, 2 * n))
        Assert.Equal("3", runSelected(3 * n + 2, 0))
    End Sub

    <Fact>
    Public Sub SuiteRunsEachScriptAndAFailureClearsModeAuto()
        IO.File.WriteAllText(D("s1.txt"), "mkdir " & D("one"))
        IO.File.WriteAllText(D("s2.txt"), "mkdir " & D("two"))
        IO.File.WriteAllText(D("bad.txt"), "stp x")
        ' @SUITE treats each following line as a script path and skips comment lines. mode_auto is
        ' set as soon as the suite starts and is cleared at the end, and the 30 s limit allows for
        ' several runs.
        SetScript("@SUITE" & vbLf & D("s1.txt") & vbLf & "' コメント" & vbLf & D("s2.txt"))
        StartRun(Function() Main.ToolStripMenuItemRun)
        Assert.True(Ui(Function() Main.mode_auto))
        WaitUntil(Function() MsgText() = "スイートの実行が終了しました。", 30000)
        Assert.False(Ui(Function() Main.mode_auto))
        Assert.Equal("one,two", Dirs())

        SetScript("@SUITE" & vbLf & D("bad.txt") & vbLf & D("s1.txt"))
        StartRun(Function() Main.ToolStripMenuItemRun)
        WaitUntil(Function() MsgText().Contains("でエラー"), 30000)
        ' The pause gives the suite time to move on to s1. With mode_auto off and the title still
        ' naming bad.txt, the suite has stopped at the failing script.
        Thread.Sleep(1000)
        Assert.False(Ui(Function() Main.mode_auto))
        Assert.Equal(D("bad.txt") & " - telvaTo", Ui(Function() Main.Text))
    End Sub
End Class
