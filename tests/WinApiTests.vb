' Drives real Win32 windows from the tests. Two target forms are shown, activated by title,
' searched for a control, switched between IME open and closed, and clicked through synthesized
' absolute mouse input. Click and Center are shared with the recording test, which starts
' recording on the main script editor, clicks a target, checks the inserted script text, then
' stops recording and checks that nothing more is added. The last case runs the built-in self-test
' unit and reads its result dialog.
Imports System.Runtime.InteropServices
Imports telvaTo

Public Class WinApiTests
    ''' <summary>
    ''' These declarations read the IME state directly, without going through the code under test,
    ''' so the Switch assertions check the window's real input context.
    ''' </summary>
    Private Declare Unicode Function FindWindow Lib "user32" Alias "FindWindowW" (<MarshalAs(UnmanagedType.LPWStr)> ByVal c As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal t As String) As IntPtr
    Private Declare Function ImmGetContext Lib "imm32" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Function ImmGetOpenStatus Lib "imm32" (ByVal hIMC As IntPtr) As Boolean

    ''' <summary>
    ''' Takes the form's second control (index 1) and converts its centre to screen coordinates, so
    ''' a click lands on it wherever the form was placed.
    ''' </summary>
    Private Shared Function Center(f As Form) As Drawing.Point
        Return Ui(Function()
                      Dim b As Control = f.Controls(1)
                      Return b.PointToScreen(New Drawing.Point(b.Width \ 2, b.Height \ 2))
                  End Function)
    End Function

    Friend Shared Sub Click(p As Drawing.Point, Optional down As Integer = ATCmdRunner.MOUSEEVENTF_LEFTDOWN, Optional up As Integer = ATCmdRunner.MOUSEEVENTF_LEFTUP)
        Dim ev(2) As ATCmdRunner.MOEVENTS
        ' Absolute coordinates are scaled to 0..65535 across the primary screen. For example, X
        ' 960 on a 1920-wide screen gives 960*65535/1920 = 32767.5, which CInt rounds to 32768.
        ev(0).mx = CInt(p.X * 65535 / Screen.PrimaryScreen.Bounds.Width)
        ev(0).my = CInt(p.Y * 65535 / Screen.PrimaryScreen.Bounds.Height)
        ' The three events are sent in one call: a move to the point, then the down and up flags
        ' passed in, so a caller can supply other buttons.
        ev(0).mFlags = ATCmdRunner.MOUSEEVENTF_MOVE Or ATCmdRunner.MOUSEEVENTF_ABSOLUTE
        ev(1).mFlags = down
        ev(2).mFlags = up
        ATWinAPIUtils.SendMouseInput(ev)
    End Sub

    <Fact>
    Public Sub ActivateFindControlsSwitchImeAndClick()
        Dim clicks As New List(Of String)
        Dim a As Form = RunnerTests.ShowTarget("窓その一")
        Dim b As Form = RunnerTests.ShowTarget("窓その二", clicks)
        Try
            Assert.True(ATWinAPIUtils.SetActiveWindow("窓その一"))
            WaitUntil(Function() Form.ActiveForm Is a)
            ' A partial title does not activate a window. The Search variant returns the matched
            ' title, or Nothing when no window matches.
            Assert.False(ATWinAPIUtils.SetActiveWindow("窓その"))
            Assert.Equal("窓その二", ATWinAPIUtils.SetActiveWindowSearch("窓その二"))
            WaitUntil(Function() Form.ActiveForm Is b)
            Assert.Null(ATWinAPIUtils.SetActiveWindowSearch("無い窓"))

            Assert.True(New ATWinAPIUtils().IsFound("押す"))
            Assert.False(New ATWinAPIUtils().IsFound("押さない"))

            ' The input context is taken once, before switching, so both assertions read the IME
            ' state of the same window.
            Dim himc As IntPtr = ImmGetContext(FindWindow(Nothing, "窓その二"))
            ATWinAPIUtils.Switch("窓その二", True)
            Assert.True(ImmGetOpenStatus(himc))
            ATWinAPIUtils.Switch("窓その二", False)
            Assert.False(ImmGetOpenStatus(himc))

            ' Clicks are recorded in the list given to the second target, so exactly one entry
            ' proves the click reached it.
            Click(Center(b))
            WaitUntil(Function() clicks.Count = 1)
        Finally
            UiDo(Sub()
                     a.Close()
                     b.Close()
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub RecordingInsertsAClickAtTheCaretUntilItStops()
        Dim target As Form = RunnerTests.ShowTarget("記録先の窓")
        Try
            SetScript("stp 1" & vbLf)
            UiDo(Sub()
                     ' Putting the caret at the end makes the recorded lines go after the existing
                     ' script.
                     Main.RichTextBoxScript.Select(Main.RichTextBoxScript.TextLength, 0)
                     Main.ToolStripMenuItemRec.PerformClick()
                 End Sub)
            Assert.True(Ui(Function() Main.ToolStripMenuItemRec.Checked))
            ' The pause comes between starting the recorder and the synthetic click.
            Threading.Thread.Sleep(300)
            Dim p As Drawing.Point = Center(target)
            Click(p)
            ' The expected text is the original line, then a mus line with the clicked screen
            ' point, then a stp 300 interval line.
            Dim expected As String = "stp 1" & vbLf & "mus {" & p.X & ", " & p.Y & "} ' ｸﾘｯｸ" & vbLf & "stp 300 'ｲﾝﾀｰﾊﾞﾙ0.3秒" & vbLf
            WaitUntil(Function() Ui(Function() Main.RichTextBoxScript.Text).Contains("stp 300"))
            Assert.Equal(expected, Ui(Function() Main.RichTextBoxScript.Text))

            ' After recording stops, a second click followed by a half-second wait must leave the
            ' text unchanged.
            UiDo(Sub() Main.ToolStripMenuItemRec.PerformClick())
            Assert.False(Ui(Function() Main.ToolStripMenuItemRec.Checked))
            Click(p)
            Threading.Thread.Sleep(500)
            Assert.Equal(expected, Ui(Function() Main.RichTextBoxScript.Text))
        Finally
            UiDo(Sub() target.Close())
        End Try
    End Sub

    <Fact>
    Public Sub SelfTestsReportNoFailure()
        ' The run is posted with BeginInvoke so the modal result dialog does not block this call;
        ' the test then waits up to 30 seconds for the dialog.
        UiDo(Sub() Main.BeginInvoke(Sub() Call New ATTest().ExecuteTest()))
        Dim d As Form = WaitForDialog("【ATTest】のテスト結果", 30000)
        Dim text As String = DialogText(d)
        Answer("【ATTest】のテスト結果", DialogResult.OK)
        Assert.Contains("テスト実施件数：1", text)
        Assert.Contains("内、エラー件数：0", text)
    End Sub
End Class
