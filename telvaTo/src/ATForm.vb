' Drives the main window: it edits a script through ATTxtScrMngr, records clicks through
' ATRecManager and runs script lines on a background thread. A run splits the editor text into
' lines, locks the edit and run menus, and walks the lines in RunLines. RunLine handles #REPEAT,
' #IF and #inc itself and passes every other line to ATCmdRunner. The worker thread reaches the
' form through ATFormTSWrap and the Friend methods below, which call themselves again on the UI
' thread. A script whose first line is @SUITE runs its listed files one after another, chained by
' TimerSuite and the end of each successful run.
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' メインウインドウ。スクリプトの編集・実行、クリックの記録を行う。
''' </summary>
Public Class ATForm
    ''' <summary>@SUITE 実行中は True</summary>
    Friend mode_auto As Boolean = False

    Private _txtScrMngr As ATTxtScrMngr
    Private _recManager As ATRecManager
    ''' <summary>
    ''' Paths still to run in the current suite; TimerSuite_Tick takes them from the front, one per
    ''' tick.
    ''' </summary>
    Private _suiteScripts As New List(Of String)

    Private Sub ATForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The managers are created on load and given the form; the editor then starts with a new
        ' empty script.
        _txtScrMngr = New ATTxtScrMngr(Me)
        _recManager = New ATRecManager(Me)
        _txtScrMngr.OpenNewScript()
    End Sub

    Private Sub ATForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' An active recording is ended and its menu check cleared before the save check runs.
        If _recManager.IsRunning() Then
            _recManager.EndRec()
            ToolStripMenuItemRec.Checked = False
        End If
        ' When SaveCurrentScript returns False the close is cancelled and the window stays open.
        If Not _txtScrMngr.SaveCurrentScript() Then
            e.Cancel = True
        End If
    End Sub

    Private Sub RichTextBoxScript_TextChanged(sender As Object, e As EventArgs) Handles RichTextBoxScript.TextChanged
        ' The manager is Nothing until Load has run, so text changes before that are ignored.
        If _txtScrMngr IsNot Nothing Then
            _txtScrMngr.ChangeScriptText()
        End If
    End Sub

#Region "他スレッドからも呼ばれる操作"
    ''' <summary>UIスレッド以外から呼ばれたら action をUIスレッドで実行して True を返す。</summary>
    Private Function OnUIThread(action As Action) As Boolean
        ' Invoke blocks the calling thread until the UI thread has run the action. The action
        ' calls the same method again, which then passes this check and does the work.
        If InvokeRequired Then
            Invoke(action)
            Return True
        End If
        Return False
    End Function

    Friend Sub SetText(title As String)
        If OnUIThread(Sub() SetText(title)) Then Return
        Me.Text = title
    End Sub

    Friend Sub ShowMsg(msg As String, Optional addMode As Boolean = False)
        If OnUIThread(Sub() ShowMsg(msg, addMode)) Then Return
        If addMode Then
            TextBoxMsg.AppendText(msg)
        Else
            TextBoxMsg.Text = msg
        End If
    End Sub

    Friend Sub SetCurrentWindow(title As String)
        If OnUIThread(Sub() SetCurrentWindow(title)) Then Return
        TextBoxCurrentWindow.Text = title
    End Sub

    Friend Sub SelectScriptText(lineNo As Integer)
        If OnUIThread(Sub() SelectScriptText(lineNo)) Then Return
        _txtScrMngr.SelectScriptText(lineNo)
    End Sub

    Friend Sub InsertScript(str As String)
        If OnUIThread(Sub() InsertScript(str)) Then Return
        _txtScrMngr.SetScriptTextInsert(str)
    End Sub

    Friend Sub CallUIEnableControl()
        ' RunLines calls this through the wrapper at the end of a run, unlocking the menus and the
        ' editor.
        If OnUIThread(AddressOf CallUIEnableControl) Then Return
        SetRunning(False)
    End Sub
#End Region

    ''' <summary>実行中は編集と実行の操作を止める。</summary>
    Private Sub SetRunning(running As Boolean)
        ' CallUIEnableControl undoes this when the worker finishes.
        ToolStripMenuItemFile.Enabled = Not running
        ToolStripMenuItemEdit.Enabled = Not running
        ToolStripMenuItemRun.Enabled = Not running
        ToolStripMenuItemRunSelected.Enabled = Not running
        RichTextBoxScript.ReadOnly = running
    End Sub

#Region "メニュー"
    Private Sub ToolStripMenuItemNew_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemNew.Click
        ' The editor is replaced only when SaveCurrentScript returns True; otherwise everything
        ' stays as it is.
        If _txtScrMngr.SaveCurrentScript() Then
            _txtScrMngr.OpenNewScript()
        End If
    End Sub

    Private Sub ToolStripMenuItemOpen_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOpen.Click
        If Not _txtScrMngr.SaveCurrentScript() Then
            Return
        End If
        Dim d As New OpenFileDialog()
        d.Filter = "テキストファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*"
        d.Title = "スクリプトを開く"
        If d.ShowDialog() = DialogResult.OK Then
            _txtScrMngr.OpenScript(d.FileName)
        End If
    End Sub

    Private Sub ToolStripMenuItemSave_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSave.Click
        _txtScrMngr.SaveCurrentScriptWithoutConfirm()
    End Sub

    Private Sub ToolStripMenuItemSaveAs_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSaveAs.Click
        _txtScrMngr.SaveCurrentScriptNewFileName()
    End Sub

    Private Sub ToolStripMenuItemUndo_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemUndo.Click
        _txtScrMngr.Undo()
    End Sub

    Private Sub ToolStripMenuItemCommentout_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCommentout.Click
        _txtScrMngr.SelectedCommentout(False)
    End Sub

    Private Sub ToolStripMenuItemCommentSwitch_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCommentSwitch.Click
        _txtScrMngr.SelectedCommentout(True)
    End Sub

    Private Sub ToolStripMenuItemSelectAll_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSelectAll.Click
        _txtScrMngr.SelectAll()
    End Sub

    Private Sub ToolStripMenuItemRun_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRun.Click
        ' Split returns at least one element, so lines(0) exists. A first line reading @SUITE, in
        ' any case and with its comment and spaces removed, switches to suite mode.
        Dim lines As String() = ATUtils.SplitScript(_txtScrMngr.GetScriptText())
        If "@SUITE".Equals(RemoveComment(lines(0)).Trim().ToUpper()) Then
            StartSuite(lines)
        Else
            RunScript(lines, 0, lines.Length - 1)
        End If
    End Sub

    Private Sub ToolStripMenuItemRunSelected_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRunSelected.Click
        ' sel holds the first and last line indexes of the selection. The whole text is still
        ' split so that indexes, selection and error line numbers match the editor.
        Dim sel As Integer() = _txtScrMngr.GetScriptTextSelIdx()
        RunScript(ATUtils.SplitScript(_txtScrMngr.GetScriptText()), sel(0), sel(1))
    End Sub

    Private Sub ToolStripMenuItemRec_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemRec.Click
        ' The check mark is read back from IsRunning after the toggle.
        If _recManager.IsRunning() Then
            _recManager.EndRec()
        Else
            _recManager.StartRec()
        End If
        ToolStripMenuItemRec.Checked = _recManager.IsRunning()
    End Sub
#End Region

#Region "スクリプト実行"
    ''' <summary>@SUITE: 1行目以外の各行がスクリプトファイルのパス。TimerSuite が1本ずつ開いて実行する。</summary>
    Private Sub StartSuite(lines As String())
        _suiteScripts.Clear()
        For i As Integer = 1 To lines.Length - 1
            Dim path As String = RemoveComment(lines(i)).Trim()
            If path.Length > 0 Then
                _suiteScripts.Add(path)
            End If
        Next
        ' mode_auto tells RunLines to re-arm the timer after a successful run; the first tick
        ' starts the first script.
        mode_auto = True
        TimerSuite.Enabled = True
    End Sub

    Private Sub TimerSuite_Tick(sender As Object, e As EventArgs) Handles TimerSuite.Tick
        ' The timer stays off while a script runs. RunLines switches it back on only after a
        ' success, so scripts never overlap and a failure stops the suite.
        TimerSuite.Enabled = False
        If _suiteScripts.Count = 0 Then
            mode_auto = False
            ShowMsg("スイートの実行が終了しました。")
            Return
        End If
        ' Each path is removed before it is opened, so a failing file is not retried. An open
        ' error ends the suite and shows its message.
        Dim path As String = _suiteScripts(0)
        _suiteScripts.RemoveAt(0)
        Try
            _txtScrMngr.OpenScript(path)
        Catch ex As Exception
            mode_auto = False
            ShowMsg(ex.Message)
            Return
        End Try
        Dim lines As String() = ATUtils.SplitScript(_txtScrMngr.GetScriptText())
        RunScript(lines, 0, lines.Length - 1)
    End Sub

    ''' <summary>firstLine から lastLine までをバックグラウンドのSTAスレッドで実行する。</summary>
    Private Sub RunScript(lines As String(), firstLine As Integer, lastLine As Integer)
        ' Editing and running stay locked until the worker calls UIEnableControl.
        SetRunning(True)
        ' The thread captures the line array built at click time, so it does not see later editor
        ' changes.
        Dim t As New Thread(Sub() RunLines(lines, firstLine, lastLine))
        t.SetApartmentState(ApartmentState.STA)
        ' As a background thread it does not keep the process alive after the main window closes.
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub RunLines(lines As String(), firstLine As Integer, lastLine As Integer)
        ' Each run gets fresh loop and #IF managers and an empty variable table, so no state
        ' carries over between runs or suite scripts.
        Dim wrap As New ATFormTSWrap(Me)
        Dim loopMngr As New ATScriptCstMngr()
        Dim ifMngr As New ATScriptCstMngr()
        Dim succeeded As Boolean = False
        ATVars.ClearLocalVars()
        Dim idx As Integer = firstLine
        Try
            While idx <= lastLine
                Dim line As String = RemoveComment(lines(idx))
                ' Blank and comment-only lines get no selection and no delay; the form's interval
                ' applies only after executed lines.
                If line.Trim().Length > 0 Then
                    wrap.SelectScriptText(idx)
                    idx = RunLine(line, idx, wrap, loopMngr, ifMngr)
                    Thread.Sleep(wrap.NumericUpDownIntervalValue())
                End If
                idx += 1
            End While
            ' succeeded becomes True only when the loop reached lastLine without an exception.
            succeeded = True
            wrap.ShowMsg("実行が終了しました。")
        Catch ex As Exception
            Dim message As String = ex.Message
            ' A script error supplies its own user message; any other exception shows its Message.
            If TypeOf ex Is ATScriptException Then
                message = DirectCast(ex, ATScriptException).userMessage
            End If
            ' idx still points at the failing line because the assignment from RunLine did not
            ' happen; adding 1 turns it into a 1-based line number.
            wrap.ShowMsg((idx + 1) & "行目 [" & lines(idx) & "] でエラー：" & message)
        End Try
        ' In suite mode, a success re-arms TimerSuite through Invoke so that the timer is enabled
        ' on the UI thread. A failure leaves the timer off and ends the suite.
        If mode_auto Then
            If succeeded Then
                Invoke(Sub() wrap.SetTimerSuiteEnabled(True))
            Else
                mode_auto = False
            End If
        End If
        ' Reached after both success and a caught error, so the menus are unlocked again.
        wrap.UIEnableControl()
    End Sub

    ''' <summary>1行を実行し、次に実行する行の1つ前のインデックスを返す。</summary>
    Private Function RunLine(line As String, idx As Integer, wrap As ATFormTSWrap, loopMngr As ATScriptCstMngr, ifMngr As ATScriptCstMngr) As Integer
        ' Group 1 is the loop variable and group 2 the comma list; an empty list gives no items.
        ' $variables$ are replaced before the split, so '#REPEAT f IN $v$,c' with v = 'a,b' gives
        ' a, b and c.
        Dim m As Match = Regex.Match(line, "^\s*#REPEAT\s+(\S+)\s+IN\s*(.*?)\s*$", RegexOptions.IgnoreCase)
        If m.Success Then
            ' The #REPEAT line is reached again after #ENDREPEAT sends control back, and it then
            ' advances the running loop instead of starting a new one. Any other #REPEAT while a
            ' loop runs is a nesting error.
            If loopMngr.startLineIndex = idx Then
                loopMngr.NextLoop(idx)
            ElseIf loopMngr.IsRunningLoop() Then
                Throw New Exception("#REPEATの中で#REPEATは使えません。")
            Else
                Dim items As New List(Of String)
                If m.Groups(2).Value.Length > 0 Then
                    items.AddRange(ATUtils.ReplaceVar(m.Groups(2).Value).Split(","c))
                End If
                loopMngr.StartLoop(idx, m.Groups(1).Value, items)
            End If
            Return idx
        End If
        ' In skip mode, #ENDREPEAT finishes the loop and execution continues after it; otherwise
        ' control returns to the #REPEAT line.
        If Regex.IsMatch(line, "^\s*#ENDREPEAT\s*$", RegexOptions.IgnoreCase) Then
            If Not loopMngr.IsRunningLoop() Then
                Throw New Exception("#ENDREPEATに対応する#REPEATがありません。")
            End If
            If loopMngr.modeOfSkip Then
                loopMngr.FinishLoop()
                Return idx
            End If
            Return loopMngr.startLineIndex - 1
        End If
        ' In loop skip mode every line up to #ENDREPEAT is passed over, #IF and #ENDIF included.
        If loopMngr.modeOfSkip Then
            Return idx
        End If
        ' #ENDIF is checked before the #IF skip test so that a skipped block can still close.
        If Regex.IsMatch(line, "^\s*#ENDIF\s*$", RegexOptions.IgnoreCase) Then
            If Not ifMngr.IsRunningIf() Then
                Throw New Exception("#ENDIFに対応する#IFがありません。")
            End If
            ifMngr.FinishIf()
            Return idx
        End If
        ' An #IF block may not hold another, whether its condition was true or false.
        Dim scIf As ATScript_IF = ATScript.ParseIf(line)
        If scIf IsNot Nothing AndAlso scIf.patternIfHead AndAlso ifMngr.IsRunningIf() Then
            Throw New Exception("#IFの中で#IFは使えません。")
        End If
        ' Inside a block whose condition was false, every line except #ENDIF and a nested #IF head
        ' is skipped here.
        If ifMngr.modeOfSkip Then
            Return idx
        End If

        If scIf IsNot Nothing Then
            ' $variables$ are replaced on the value side, while the variable side is looked up by
            ' name. An unset variable is Nothing and equals nothing, so '=' gives False and '!='
            ' gives True. Example with x = '1': '#IF x = 1 THEN' compares '1' with '1', which is
            ' True.
            Dim condition As Boolean = ATUtils.ReplaceVar(scIf.GetIfVal()).Equals(ATVars.GetLocalVar(scIf.GetIfVar()))
            If "!=".Equals(scIf.GetIfVarOp()) Then
                condition = Not condition
            End If
            ' A head line opens a block with its condition. A one-line form runs the text after
            ' THEN as its own line, at the same index, and only when the condition holds.
            If scIf.patternIfHead Then
                ifMngr.StartIf(idx, condition)
            ElseIf condition Then
                Return RunLine(scIf.GetIfSc(), idx, wrap, loopMngr, ifMngr)
            End If
            Return idx
        End If

        m = Regex.Match(line, "^\s*#inc\s+(\S+)\s*$", RegexOptions.IgnoreCase)
        If m.Success Then
            ' An unset variable counts as 0, so the first #inc sets it to '1'. A non-numeric value
            ' makes CInt throw, which is reported as an error on this line.
            Dim value As String = ATVars.GetLocalVar(m.Groups(1).Value)
            If value Is Nothing Then value = "0"
            ATVars.PutLocalVars(m.Groups(1).Value, CStr(CInt(value) + 1))
            Return idx
        End If

        ' Every line that is not a control statement goes to ATCmdRunner together with the
        ' thread-safe wrapper.
        ATCmdRunner.RunCommand(line, wrap)
        Return idx
    End Function

    ''' <summary>ダブルクォートの外の ' から後ろ(行末コメント)を取り除く。</summary>
    Private Shared Function RemoveComment(line As String) As String
        ' Each double quote toggles inQuote, so a ' inside a quoted argument is kept: Type "it's"
        ' ' note becomes Type "it's". A line with no ' outside quotes comes back unchanged.
        Dim inQuote As Boolean = False
        For i As Integer = 0 To line.Length - 1
            If line(i) = """"c Then
                inQuote = Not inQuote
            ElseIf line(i) = "'"c AndAlso Not inQuote Then
                Return line.Substring(0, i).TrimEnd()
            End If
        Next
        Return line
    End Function
#End Region

End Class
