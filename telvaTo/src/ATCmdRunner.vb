' Runs one line of the test script. RunCommand splits the line into a command word and a
' parameter, passes the parameter through ATUtils, then dispatches on the lowercased command:
' waiting, messages, window focus, clipboard checks, typing, mouse clicks, folder operations, IME
' switching or starting a program. Commands that send input to another window first call
' TrySetActiveWindow, which reads the target title from the wrapped form and retries with growing
' waits. RunMus converts screen points with CalcPos and hands four MOEVENTS to
' ATWinAPIUtils.SendMouseInput. Failures are reported by throwing, and the ATFormTSWrap supplies
' mode, target and retry settings.
Imports System.Windows.Forms

Public Class ATCmdRunner

    ''' <summary>
    ''' A command word must be followed by one whitespace character. So "wt" alone does not match
    ''' and makes RunCommand throw, while "wt " yields an empty parameter. Group 1 is the command
    ''' and group 2 the rest of the line.
    ''' </summary>
    Friend Const PATTERN_COMMAND As String = "^\s*(fcs|fo|typ|ty|stp|wt|msg|ms|vdt|vd|vdc|mkdir|ime|app|mus|rpl|cpy)\s(.*)$"

    Friend Shared Sub RunCommand(scriptCommand As String, ByRef formOnlyDG As ATFormTSWrap)
        Dim cmd, param As String
        If zenviTor.NSUtils.IsMatchPattern(scriptCommand, "^\s*(@SUITE)\s*$") Then
            Dim dic = zenviTor.NSUtils.PickoutGroup(scriptCommand, "^\s*(@SUITE)\s*$")
            cmd = dic.GetString("1")
            param = ""
        ElseIf zenviTor.NSUtils.IsMatchPattern(scriptCommand, PATTERN_COMMAND) Then
            Dim dic = zenviTor.NSUtils.PickoutGroup(scriptCommand, PATTERN_COMMAND)
            cmd = dic.GetString("1")
            param = dic.GetString("2")
        Else
            ' A line matching neither form throws an exception with no message.
            Throw New Exception()
        End If
        param = ATUtils.RemoveDoubleQuotation(param)
        param = ATUtils.ReplaceVar(param)

        ' The parameter is in milliseconds and blocks the calling thread; CInt rounds, so "1.5"
        ' sleeps 2 ms.
        If "stp".Equals(cmd.ToLower) OrElse "wt".Equals(cmd.ToLower) Then
            If Not IsNumeric(param) Then
                Throw New Exception("wtコマンドの引数が数値になっていません。")
            End If
            System.Threading.Thread.Sleep(CInt(param))
        ElseIf "msg".Equals(cmd.ToLower) OrElse "ms".Equals(cmd.ToLower) Then
            ' In auto mode the text is only reported, so an unattended run does not stop here.
            ' Otherwise Cancel in the dialog aborts the script.
            If formOnlyDG.mode_auto Then
                ATUtils.MsgInfoTop("[MSGコマンドによる出力]" + param)
            Else
                Dim msg = New ATDialogMsg()
                msg.RichTextBoxMsg.Text = param
                msg.StartPosition = FormStartPosition.CenterScreen
                Dim dr = msg.ShowDialog
                msg.Dispose()
                If dr = Windows.Forms.DialogResult.Cancel Then
                    Throw New ATScriptException("ユーザの選択により中断")
                End If
            End If
        ElseIf "fcs".Equals(cmd.ToLower) OrElse "fo".Equals(cmd.ToLower) Then
            formOnlyDG.SetCurrentWindow(param)
            ' A title ending in "*" is activated at once, so the wildcard is resolved and the
            ' stored title replaced by the matching one.
            If param.EndsWith("*") Then
                TrySetActiveWindow(formOnlyDG)
            End If
        ElseIf "vdt".Equals(cmd.ToLower) OrElse "vd".Equals(cmd.ToLower) Then
            TrySetActiveWindow(formOnlyDG)
            ' The clipboard is emptied first, so a failed copy compares an empty string rather
            ' than text left by an earlier command.
            System.Windows.Forms.Clipboard.SetDataObject("")
            ' Ctrl+Home then Ctrl+Shift+End selects everything in the focused control, and Ctrl+C
            ' copies it.
            System.Windows.Forms.SendKeys.SendWait("^({HOME})")
            System.Windows.Forms.SendKeys.SendWait("+(^({END}))")
            System.Windows.Forms.SendKeys.SendWait("^(c)")
            ' Under Mono, SendWait returns before a window of another thread has copied.
            System.Threading.Thread.Sleep(100)
            Dim valActual As String = CStr(System.Windows.Forms.Clipboard.GetData(System.Windows.Forms.DataFormats.StringFormat))
            ' The parameter is a regular expression tested against the copied text.
            If zenviTor.NSUtils.IsMatchPattern(valActual, param) Then
                '存在した場合は何もしない
            Else
                Throw New Exception("想定値と実際の値が異なります。想定(正規表現) = [" + param + "] " + vbNewLine + _
                                    "取得した実際値 = [" + valActual + "] ")
            End If
        ElseIf "vdc".Equals(cmd.ToLower) Then
            TrySetActiveWindow(formOnlyDG)

            Dim myWin As New ATWinAPIUtils
            If Not myWin.IsFound(param) Then
                Dim msg = "コントロール[" + param + "]が見つかりません。"
                Throw New Exception(msg)
            End If
        ElseIf "typ".Equals(cmd.ToLower) OrElse "ty".Equals(cmd.ToLower) Then
            TrySetActiveWindow(formOnlyDG)

            Dim sb As New System.Text.StringBuilder(param)
            Dim outStr As New System.Text.StringBuilder
            Dim keyspace As String = "{space}"
            Dim spacechar = " "
            ' Only "{space}", in any letter case, is rewritten, to a literal space: "ab{SPACE}c"
            ' becomes "ab c". Every other character reaches SendKeys unchanged, so +, ^, %, ~,
            ' parentheses and braces keep their SendKeys meaning.
            While sb.Length > 0
                If sb.ToString.ToLower.StartsWith(keyspace) Then
                    outStr.Append(spacechar)
                    sb.Remove(0, keyspace.Length)
                Else
                    outStr.Append(sb.ToString.Substring(0, 1))
                    sb.Remove(0, 1)
                End If
            End While

            '通常の入力
            SendKeys.SendWait(outStr.ToString)
            System.Threading.Thread.Sleep(100)
        ElseIf "mus".Equals(cmd.ToLower) Then
            RunMus(param)
            System.Threading.Thread.Sleep(100)
        ElseIf "mkdir".Equals(cmd.ToLower) Then
            zenviTor.NSUtils.MkDirAll(param)
        ElseIf "rpl".Equals(cmd.ToLower) Then
            ' The parameter has the form source>destination. rpl empties the destination before
            ' copying, whereas cpy copies over what is there. AllDialogs shows CopyDirectory's
            ' progress and error dialogs, and DoNothing makes a user cancel return without an
            ' exception.
            Dim ary = param.Split(">"c)
            Dim p1 As String = ary(0)
            Dim p2 As String = ary(1)
            If ATUtils.MsgConfirmTop(p1 + "を" + p2 + "に上書きします。") Then
                zenviTor.NSUtils.ClearDirAll(p2)
                My.Computer.FileSystem.CopyDirectory(p1, p2, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
            End If
        ElseIf "cpy".Equals(cmd.ToLower) Then
            Dim ary = param.Split(">"c)
            Dim p1 As String = ary(0)
            Dim p2 As String = ary(1)
            If ATUtils.MsgConfirmTop(p1 + "を" + p2 + "に上書きします。") Then
                My.Computer.FileSystem.CopyDirectory(p1, p2, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
            End If
        ElseIf "ime".Equals(cmd.ToLower) Then
            TrySetActiveWindow(formOnlyDG)
            ' Compared ignoring case; anything but on or off throws.
            If "on".Equals(param.ToLower) Then
                ATWinAPIUtils.Switch(formOnlyDG.currentWindowText, True)
            ElseIf "off".Equals(param.ToLower) Then
                ATWinAPIUtils.Switch(formOnlyDG.currentWindowText, False)
            Else
                Throw New Exception("コマンド引数不正：IMコマンドの引数は[on]か[off]で指定してください。")
            End If
        ElseIf "app".Equals(cmd.ToLower) Then
            ' Only an existing file path passes; a folder path fails this check.
            If Not IO.File.Exists(param) Then
                Throw New Exception(param + " が存在しないため起動できません。")
            End If
            System.Diagnostics.Process.Start(param)
        Else
            Throw New Exception("未知のコマンド[" + cmd + "/" + param + "]")
        End If
    End Sub

    ''' <summary>
    ''' Brings the window named by the form's current target to the front, calling itself again
    ''' after each failed attempt. token counts the attempts left and totalWaitTime the waiting so
    ''' far; callers pass only the form.
    ''' </summary>
    Friend Shared Sub TrySetActiveWindow(ByRef formOnlyDG As ATFormTSWrap, Optional waitTime As Integer = 1000, Optional totalWaitTime As Integer = 0, Optional token As Integer = 10)
        Dim titleText = formOnlyDG.currentWindowText

        If titleText.Length = 0 Then
            Throw New Exception("ターゲットが指定されていません。")
        End If
        ' With the default token of 10 there are ten attempts, and the eleventh call throws with
        ' the summed wait.
        If token > 0 Then
            token -= 1
        Else
            Throw New Exception(totalWaitTime / 1000 & "秒待機しましたが、[" & titleText & "]を発見できませんでした。")
        End If

        Dim isActive As Boolean = ATWinAPIUtils.SetActiveWindow(titleText)
        ' A title ending in "*" is first tried exactly, star included, then searched by the text
        ' before the star. On success the found title becomes the form's target, so later calls
        ' match it exactly.
        If Not isActive AndAlso titleText.EndsWith("*") Then
            Dim partialTitleText = titleText.Substring(0, titleText.Length - 1)
            If String.IsNullOrWhiteSpace(partialTitleText) Then
                'ウインドウ名が何もない場合は、ユースケース1を認めない
                Throw New Exception("ウインドウ名不正：" + titleText)
            End If
            Dim actual As String = ATWinAPIUtils.SetActiveWindowSearch(partialTitleText)
            If Not IsNothing(actual) Then
                formOnlyDG.SetCurrentWindow(actual)
                isActive = True
            End If
        End If

        If Not isActive Then
            Dim retryflg As Boolean
            If formOnlyDG.autoRetry Then
                '自動リトライ
                retryflg = True
            Else
                retryflg = ATUtils.MsgConfirmTop("[" + titleText + "]が見つかりません。リトライしますか？(「自動リトライ」をチェックしてください。)")
            End If
            If retryflg Then
                formOnlyDG.ShowMsg("【" & titleText & "】を待機中" & _
                                   waitTime & "ﾐﾘ秒間待機します。(現在まで合計：" & totalWaitTime / 1000 & "秒待機)" & vbNewLine & _
                                   "あと" & token & "回 リトライします。")

                Dim w As New ATWaitForm
                w.TopMost = True : w.StartPosition = FormStartPosition.CenterParent
                w.AutoAbort(waitTime)
                w.ShowDialog()
                w.Dispose()

                ' The next wait equals the total so far, capped at 10 seconds. The waits run 1, 1,
                ' 2, 4, 8 and then 10 seconds, so after ten failed attempts the reported total is
                ' 66 seconds.
                totalWaitTime += waitTime
                waitTime = totalWaitTime
                If waitTime > 10000 Then
                    waitTime = 10000
                End If
                TrySetActiveWindow(formOnlyDG, waitTime, totalWaitTime, token)
            Else
                Throw New Exception("[" + titleText + "]をアクティブ化できませんでした。")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fields are laid out in declaration order for SendMouseInput. The flag values below are those
    ''' of the Win32 MOUSEEVENTF constants.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Friend Structure MOEVENTS
        Dim mx As Integer
        Dim my As Integer

        Dim mFlags As Integer
    End Structure
    Friend Const MOUSEEVENTF_MOVE As Integer = &H1
    Friend Const MOUSEEVENTF_ABSOLUTE As Integer = &H8000
    Friend Const MOUSEEVENTF_XDOWN As Integer = &H100
    Friend Const MOUSEEVENTF_XUP As Integer = &H200
    Friend Const MOUSEEVENTF_WHEEL As Integer = &H80
    Friend Const MOUSEEVENTF_LEFTUP As Integer = &H4
    Friend Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
    Friend Const MOUSEEVENTF_MIDDLEDOWN As Integer = &H20
    Friend Const MOUSEEVENTF_MIDDLEUP As Integer = &H40
    Friend Const MOUSEEVENTF_RIGHTDOWN As Integer = &H8
    Friend Const MOUSEEVENTF_RIGHTUP As Integer = &H10

    Private Shared Sub RunMus(param As String)
        Dim inputOK As Boolean
        Dim dstPos As Point
        Dim ss_x, ss_y As String

        ' Only non-negative integers in braces are accepted, e.g. "{100, 200}"; anything else
        ' throws ATScriptException.
        If zenviTor.NSUtils.IsMatchPattern(param, "\s*{\s*([0-9]+)\s*,\s*([0-9]+)\s*}\s*") Then
            Dim posDic = zenviTor.NSUtils.PickoutGroup(param, "\s*{\s*([0-9]+)\s*,\s*([0-9]+)\s*}\s*")
            ss_x = posDic.GetString("1")
            ss_y = posDic.GetString("2")
            If IsNumeric(ss_x) AndAlso IsNumeric(ss_y) Then
                inputOK = True
                dstPos.X = CInt(Val(ss_x))
                dstPos.Y = CInt(Val(ss_y))
            Else
                inputOK = False
            End If
        Else
            inputOK = False
        End If
        If Not inputOK Then
            '{Num,Num} でなければOUT
            Throw New ATScriptException("座標に変換できません。：" + param)
        End If

        Dim srcPos As Point = CalcPos(Cursor.Position)
        dstPos = CalcPos(dstPos)

        ' The cursor moves to the target, the left button goes down and up, and the cursor returns
        ' to its starting point.
        Dim meup(4 - 1) As MOEVENTS
        With meup(0)
            .mx = dstPos.X
            .my = dstPos.Y
            .mFlags = MOUSEEVENTF_MOVE Or MOUSEEVENTF_ABSOLUTE
        End With
        With meup(1) '左クリック
            .mFlags = MOUSEEVENTF_LEFTDOWN
        End With
        With meup(2)
            .mFlags = MOUSEEVENTF_LEFTUP
        End With
        With meup(3)
            .mx = srcPos.X
            .my = srcPos.Y
            .mFlags = MOUSEEVENTF_MOVE Or MOUSEEVENTF_ABSOLUTE
        End With

        ATWinAPIUtils.SendMouseInput(meup)
    End Sub

    ''' <summary>
    ''' Scales a pixel position on the primary screen to the 0 to 65535 range used with
    ''' MOUSEEVENTF_ABSOLUTE. On a 1920-pixel-wide screen x=960 gives 960*34.1328125=32767.5, which
    ''' rounds to 32768.
    ''' </summary>
    Private Shared Function CalcPos(pos As Point) As Point
        Dim sw As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim sh As Integer = Screen.PrimaryScreen.Bounds.Height
        Return New Point(pos.X * (65535 / sw), pos.Y * (65535 / sh))
    End Function
End Class
