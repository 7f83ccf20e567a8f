' Drives the editor window of the running application through its menu items and checks the title,
' the script text, the saved files and the stored settings after each action. Every step that
' touches controls goes through Ui or UiDo, so it runs on the window's thread. Actions that open a
' modal dialog are posted with BeginInvoke, which leaves the test thread free to answer that
' dialog. Most tests start and end with NewScript, so the shared window holds an empty, unchanged
' script for the next test.
Imports telvaTo

Public Class EditorTests
    ''' <summary>
    ''' Resets the shared window to an empty script. The changed flag is read before clicking
    ''' because New asks to save only when the title ends in the changed marker, and that prompt is
    ''' answered No so nothing is written. The click is posted with BeginInvoke because a modal
    ''' prompt would otherwise block Invoke until it was answered. Waiting for the exact new-script
    ''' title means the caller starts from a settled state.
    ''' </summary>
    Private Shared Sub NewScript()
        Dim changed As Boolean = Ui(Function() Main.Text.EndsWith("(更新)"))
        UiDo(Sub() Main.BeginInvoke(Sub() Main.ToolStripMenuItemNew.PerformClick()))
        If changed Then Answer("AT", DialogResult.No)
        WaitUntil(Function() Ui(Function() Main.Text) = "(新しいスクリプト)")
    End Sub

    <Fact>
    Public Sub StartShowsNewScript()
        ' The title right after start, or after NewScript, is only the new-script marker with no
        ' path and no program name.
        Assert.Equal("(新しいスクリプト)", Ui(Function() Main.Text))
    End Sub

    <Fact>
    Public Sub SaveAsOpenEditAndSaveWriteTheFileAndSetTheTitle()
        NewScript()
        Dim path As String = IO.Path.Combine(TempDir(), "a.txt")
        ' SetScript turns CRLF into LF, yet the file read back holds CRLF, so saving writes lines
        ' with CRLF breaks.
        SetScript("stp 1" & vbCrLf & "stp 2")
        ' With no path chosen yet, the title starts with an empty path before the dash and ends
        ' with the changed marker.
        Assert.Equal(" - telvaTo (更新)", Ui(Function() Main.Text))
        ' Posted because Save As opens a modal file dialog, which AnswerFileDialog has to close
        ' from this thread.
        UiDo(Sub() Main.BeginInvoke(Sub() Main.ToolStripMenuItemSaveAs.PerformClick()))
        AnswerFileDialog("名前を付けて保存", path)
        WaitUntil(Function() Ui(Function() Main.Text) = path & " - telvaTo")
        Assert.Equal("stp 1" & vbCrLf & "stp 2", IO.File.ReadAllText(path))

        SetScript("stp 3")
        Assert.Equal(path & " - telvaTo (更新)", Ui(Function() Main.Text))
        ' Save on a script that already has a path writes straight to it without a dialog, so a
        ' plain click inside UiDo returns only after the file is written and the changed marker is
        ' gone.
        UiDo(Sub() Main.ToolStripMenuItemSave.PerformClick())
        Assert.Equal("stp 3", IO.File.ReadAllText(path))
        Assert.Equal(path & " - telvaTo", Ui(Function() Main.Text))

        NewScript()
        ' After NewScript the editor is empty, so the text appearing after the open proves it came
        ' from the file, and the path box must show where it came from.
        UiDo(Sub() Main.BeginInvoke(Sub() Main.ToolStripMenuItemOpen.PerformClick()))
        AnswerFileDialog("スクリプトを開く", path)
        WaitUntil(Function() Ui(Function() Main.RichTextBoxScript.Text) = "stp 3")
        Assert.Equal(path, Ui(Function() Main.TextBoxScriptPath.Text))
    End Sub

    <Fact>
    Public Sub ClosingStopsRecordingAndAsksToSaveAChangedScript()
        NewScript()
        SetScript("stp 1")
        ' Rec is switched on and the close is posted in the same UI call, so the close request
        ' arrives while recording is active. Cancel at the save prompt keeps the window open, yet
        ' Rec is expected to be unchecked, so closing stops recording before it asks.
        UiDo(Sub()
                 Main.ToolStripMenuItemRec.PerformClick()
                 Main.BeginInvoke(Sub() Main.Close())
             End Sub)
        Answer("AT", DialogResult.Cancel)
        Assert.True(Ui(Function() Main.Visible))
        Assert.False(Ui(Function() Main.ToolStripMenuItemRec.Checked))
        NewScript()
    End Sub

    <Fact>
    Public Sub UndoCommentsAndSelectAll()
        NewScript()
        ' Two SetScript calls make two undo steps, and one Undo goes back to the text of the
        ' first.
        SetScript("stp 1" & vbLf & "stp 2")
        SetScript("stp 1" & vbLf & "stp 2" & vbLf & "stp 3")
        UiDo(Sub() Main.ToolStripMenuItemUndo.PerformClick())
        Assert.Equal("stp 1" & vbLf & "stp 2", Ui(Function() Main.RichTextBoxScript.Text))

        UiDo(Sub()
                 Main.RichTextBoxScript.Select(0, 7)
                 Main.ToolStripMenuItemCommentout.PerformClick()
             End Sub)
        Assert.Equal("'stp 1" & vbLf & "'stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        UiDo(Sub()
                 ' An empty selection at 0 marks only the caret's line, and Commentout adds a
                 ' second quote even when one is already there.
                 Main.RichTextBoxScript.Select(0, 0)
                 Main.ToolStripMenuItemCommentout.PerformClick()
             End Sub)
        Assert.Equal("''stp 1" & vbLf & "'stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        UiDo(Sub()
                 ' The nine characters "''stp 1", the LF and "'" touch both lines. CommentSwitch
                 ' removes one quote from each commented line, and afterwards the selection covers
                 ' the whole first line with its break.
                 Main.RichTextBoxScript.Select(0, 9)
                 Main.ToolStripMenuItemCommentSwitch.PerformClick()
             End Sub)
        Assert.Equal("'stp 1" & vbLf & "stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        Assert.Equal("'stp 1" & vbLf, Ui(Function() Main.RichTextBoxScript.SelectedText))
        UiDo(Sub()
                 ' With the caret at 2 in "'stp 1", the switch strips the quote but the caret
                 ' stays at offset 2 rather than moving back with the text.
                 Main.RichTextBoxScript.Select(2, 0)
                 Main.ToolStripMenuItemCommentSwitch.PerformClick()
             End Sub)
        Assert.Equal("stp 1" & vbLf & "stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        Assert.Equal(2, Ui(Function() Main.RichTextBoxScript.SelectionStart))

        ' A caret at the very end marks the last line, a whole line selected with its break marks
        ' only that line, and an empty script gets one quote.
        UiDo(Sub()
                 Main.RichTextBoxScript.Select(Main.RichTextBoxScript.TextLength, 0)
                 Main.ToolStripMenuItemCommentout.PerformClick()
                 Main.RichTextBoxScript.Select(0, 6)
                 Main.ToolStripMenuItemCommentout.PerformClick()
             End Sub)
        Assert.Equal("'stp 1" & vbLf & "'stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        SetScript("")
        UiDo(Sub() Main.ToolStripMenuItemCommentout.PerformClick())
        Assert.Equal("'", Ui(Function() Main.RichTextBoxScript.Text))

        ' SelectAll must take the whole text, including the trailing break, even when the caret
        ' sits after that break.
        SetScript("stp 1" & vbLf & "stp 2" & vbLf)
        UiDo(Sub() Main.ToolStripMenuItemSelectAll.PerformClick())
        Assert.Equal(Ui(Function() Main.RichTextBoxScript.Text), Ui(Function() Main.RichTextBoxScript.SelectedText))
        UiDo(Sub()
                 Main.RichTextBoxScript.Select(Main.RichTextBoxScript.TextLength, 0)
                 Main.ToolStripMenuItemSelectAll.PerformClick()
             End Sub)
        Assert.Equal("stp 1" & vbLf & "stp 2" & vbLf, Ui(Function() Main.RichTextBoxScript.SelectedText))
        NewScript()
    End Sub

    <Fact>
    Public Sub UndoStopsAtTheBaselineAndNewStopsWhenSavingIsCancelled()
        NewScript()
        SetScript("stp 1")
        ' The second Undo runs past the first change, so it stops at the empty baseline and shows
        ' a toast instead of failing.
        UiDo(Sub() Main.ToolStripMenuItemUndo.PerformClick())
        UiDo(Sub() Main.ToolStripMenuItemUndo.PerformClick())
        Assert.Equal("", Ui(Function() Main.RichTextBoxScript.Text))
        WaitForForm(Function(f) TypeOf f Is zenviTor.NSToastDialog AndAlso f.Controls(0).Text = "これ以上戻せません。")

        SetScript("stp 2")
        ' Yes at the save prompt opens Save As because the script has no path. Cancelling that
        ' dialog must cancel New as well, leaving the text and the changed title in place.
        UiDo(Sub() Main.BeginInvoke(Sub() Main.ToolStripMenuItemNew.PerformClick()))
        Answer("AT", DialogResult.Yes)
        Answer("名前を付けて保存", DialogResult.Cancel)
        Assert.Equal("stp 2", Ui(Function() Main.RichTextBoxScript.Text))
        Assert.Equal(" - telvaTo (更新)", Ui(Function() Main.Text))
        NewScript()
    End Sub

    <Fact>
    Public Sub ShowMsgSetCurrentWindowAndCheckDigitShowTheirText()
        UiDo(Sub()
                 Main.ShowMsg("a")
                 Main.ShowMsg("b", True)
                 Main.SetCurrentWindow("窓")
             End Sub)
        ' The expected "ab" shows that neither call puts a line break between the two texts.
        Assert.Equal("ab", MsgText())
        Assert.Equal("窓", Ui(Function() Main.TextBoxCurrentWindow.Text))

        ' With the prefix "12" the message box is expected to hold 100 non-empty lines, the first
        ' and last of which are 12005 and 12997.
        UiDo(Sub() ATCheckDigit.Execute("12"))
        Dim lines As String() = MsgText().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(100, lines.Length)
        Assert.Equal("12005", lines(0))
        Assert.Equal("12997", lines(99))
    End Sub

    <Fact>
    Public Sub HighlightColoursCommentsCommandsAndIf()
        NewScript()
        SetScript("'c" & vbLf & "stp 1" & vbLf & "#IF x == 1 THEN stp 1")
        ' Offsets in "'c", "stp 1" and "#IF x == 1 THEN stp 1" joined by LF: 0 is the quote, 3 the
        ' command stp, 7 its argument, 9 the # of #IF and 13 the condition's x.
        Dim colour = Function(start As Integer) Ui(Function()
                                                       Main.RichTextBoxScript.Select(start, 1)
                                                       Return Main.RichTextBoxScript.SelectionColor
                                                   End Function)
        Assert.Equal(Drawing.Color.Green, colour(0))
        Assert.Equal(Drawing.Color.Blue, colour(3))
        Assert.Equal(Drawing.Color.Black, colour(7))
        Assert.Equal(Drawing.Color.Blue, colour(9))
        Assert.Equal(Drawing.Color.DarkOrange, colour(13))
        NewScript()
    End Sub

    <Fact>
    Public Sub ConfigValuesSurviveSaveAndANewStart()
        Dim config As ATConfig = ATConfig.getInstance()
        ' The replace list must exist on the settings object even before anything has been saved.
        Assert.NotNull(config.DefReplaceListValA)
        config.DfDirA = "dirA"
        config.DefReplaceListValA = New List(Of String) From {"x"}
        config.DefReplaceListValB = New List(Of String) From {"y"}
        config.Save()
        ' Save writes ATConfig.xml next to the executable, and reading it back through NSUtils
        ' shows the folder and both replace lists persist. The file is deleted afterwards so these
        ' values stay out of later runs.
        Dim path As String = IO.Path.Combine(Application.StartupPath, "ATConfig.xml")
        Dim read As ATConfig = DirectCast(zenviTor.NSUtils.ReadObject(path, GetType(ATConfig)), ATConfig)
        Assert.Equal("dirA", read.DfDirA)
        Assert.Equal({"x"}, read.DefReplaceListValA)
        Assert.Equal({"y"}, read.DefReplaceListValB)
        IO.File.Delete(path)
    End Sub
End Class
