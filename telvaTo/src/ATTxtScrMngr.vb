''' <summary>ATスクリプト編集</summary>
Public Class ATTxtScrMngr
    ''' <summary>
    ''' Line break inside the rich text box; GetScriptText and GetScriptTextSel hand out CRLF
    ''' instead, and SetScriptText and SetScriptTextInsert turn CRLF back into this.
    ''' </summary>
    Private Const LINE_SEPARATOR_RICH As String = vbLf

    Private _atForm As ATForm

    ''' <summary>
    ''' Bounded undo history whose last entry stands for the current text, so undoing drops that
    ''' entry and restores the one before it.
    ''' </summary>
    Public Class EditorMementoCaretaker
        Private _memento As New List(Of EditorMemento)

        ''' <summary>
        ''' Starts the history over with one entry at caret 0; PopMemento then returns Nothing until
        ''' an edit is pushed, so undo cannot reach a previously opened script.
        ''' </summary>
        Public Sub init(text As String)
            _memento.Clear()
            _memento.Add(New EditorMemento(text, 0))
        End Sub

        Public Sub Push(text As String, selectedIndex As Integer)
            _memento.Add(New EditorMemento(text, selectedIndex))
            ' Keeps at most 10 entries: the 11th push drops the oldest, leaving at most nine undo
            ' steps.
            If 10 < _memento.Count Then
                _memento.RemoveAt(0)
            End If
        End Sub

        Public Function lastText() As String
            If 0 < _memento.Count Then
                Return _memento(_memento.Count - 1)._text
            Else
                Return Nothing
            End If
        End Function

        Public Function PopMemento() As EditorMemento
            ' Needs two entries because the last one is the current state. With [A, B, C] it
            ' removes C and returns B, which stays last, so the next call returns A.
            If 1 < _memento.Count Then
                Dim r As EditorMemento = _memento(_memento.Count - 2)
                _memento.RemoveAt(_memento.Count - 1)
                Return r
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Set by Undo, then read and cleared by the next ChangeScriptText call.
        ''' </summary>
        Friend Undoing As Boolean
    End Class

    Private _caretaker As New EditorMementoCaretaker

    Public Class EditorMemento
        Public Sub New(text As String, selectedIndex As Integer)
            _text = text
            _selectedIndex = selectedIndex
        End Sub

        Friend _text As String
        Friend _selectedIndex As Integer
    End Class

    Private _RichTextBoxScript As System.Windows.Forms.RichTextBox
    Private _TextBoxScriptPath As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Editor text, in CRLF form, at the last open or save; compared with GetScriptText to tell
    ''' whether the script has unsaved changes.
    ''' </summary>
    Private _lastOpenScript As String

    Friend Sub New(ByRef p_aTForm As ATForm)
        _atForm = p_aTForm

        _RichTextBoxScript = p_aTForm.RichTextBoxScript
        _TextBoxScriptPath = p_aTForm.TextBoxScriptPath
    End Sub

    Private Sub updateTitle(title As String)
        _atForm.SetText(title)
    End Sub

    ''' <summary>[当クラスのインターフェース]現在のテキストボックススクリプトパス取得</summary>
    Private Function GetTextBoxScriptPathText() As String
        Return _atForm.TextBoxScriptPath.Text
    End Function

    ''' <summary>[当クラスのインターフェース]テキストボックススクリプトパスを設定</summary>
    ''' <remarks>同一ディレクトリ上のスクリプトならば相対パスを設定する</remarks>
    Private Sub SetTextBoxScriptPathText(param As String)
        ' A path inside the startup directory is shown relative to it: with startup C:\app,
        ' C:\app\scripts\a.txt becomes scripts\a.txt. Adding the separator before StartsWith
        ' leaves a sibling such as C:\app2\a.txt as given, and Length + 1 skips that separator.
        If Not String.IsNullOrWhiteSpace(param) Then
            Dim path As String = param
            Dim param_fullpath = New System.IO.FileInfo(param).FullName
            Dim app_fullpath = New System.IO.DirectoryInfo(Application.StartupPath).FullName
            If param_fullpath.StartsWith(app_fullpath & IO.Path.DirectorySeparatorChar) Then
                path = param_fullpath.Substring(app_fullpath.Length + 1)
            End If
            _TextBoxScriptPath.Text = path
        Else
            _TextBoxScriptPath.Text = param
        End If
    End Sub

    ''' <summary>[当クラスのインターフェース]現在のスクリプトテキスト取得</summary>
    Friend Function GetScriptText() As String
        Dim raw As String = Replace(_RichTextBoxScript.Text, LINE_SEPARATOR_RICH, vbCrLf)
        ' Strings.Replace returns Nothing for an empty text; callers call Equals on the result, so
        ' an empty string is returned instead.
        If (IsNothing(raw)) Then raw = ""
        Return raw
    End Function

    ''' <summary>[当クラスのインターフェース]現在のスクリプトテキスト設定</summary>
    Private Sub SetScriptText(text As String)
        _RichTextBoxScript.Text = Replace(text, vbCrLf, LINE_SEPARATOR_RICH)
        _RichTextBoxScript.Update()
        ATScriptHighlight.Execute(_RichTextBoxScript, LINE_SEPARATOR_RICH, _TextBoxScriptPath, True)
    End Sub

    ''' <summary>[当クラスのインターフェース]挿入</summary>
    Friend Sub SetScriptTextInsert(insertText As String)
        Dim indexInsert As Integer
        Dim updatedText As String

        insertText = Replace(insertText, vbCrLf, LINE_SEPARATOR_RICH)
        ' The appended LF makes the inserted text end its own line; it goes in at the caret
        ' without replacing any selected text.
        insertText &= vbLf

        indexInsert = _RichTextBoxScript.SelectionStart
        updatedText = _RichTextBoxScript.Text.Insert(indexInsert, insertText)
        _RichTextBoxScript.Text = updatedText
        ' Puts the caret right after the insert: with "ab", caret 1 and "x", the text becomes "ax"
        ' LF "b" and the caret 3.
        _RichTextBoxScript.Select(indexInsert + insertText.Length, 0)
    End Sub

    ''' <summary>[当クラスのインターフェース]スクリプトテキスト選択範囲文字列取得</summary>
    Friend Function GetScriptTextSel() As String
        Return Replace(_RichTextBoxScript.SelectedText, LINE_SEPARATOR_RICH, vbCrLf)
    End Function

    ''' <summary>[当クラスのインターフェース]スクリプトテキスト選択範囲インデックス値</summary>
    Friend Function GetScriptTextSelIdx() As Integer()
        Dim r As Integer() = {0, 0}
        Dim headIdx As Integer = _RichTextBoxScript.SelectionStart
        ' A bare caret selects its own line.
        Dim tailIdx As Integer = headIdx
        ' SelectedText.Length, as Mono's SelectionLength counts each line break twice.
        If 0 < _RichTextBoxScript.SelectedText.Length Then
            tailIdx = headIdx + _RichTextBoxScript.SelectedText.Length - 1
        End If
        Dim line As Integer = 0
        Dim acc As Integer = 0
        For Each l As String In Split(_RichTextBoxScript.Text, LINE_SEPARATOR_RICH)
            ' A line break belongs to the line it ends.
            Dim ends As Integer = acc + l.Length
            If acc <= headIdx AndAlso headIdx <= ends Then
                r(0) = line
            End If
            If Not (IsNothing(tailIdx)) AndAlso acc <= tailIdx AndAlso tailIdx <= ends Then
                r(1) = line
            End If
            line += 1
            acc += l.Length + LINE_SEPARATOR_RICH.Length
        Next
        Return r
    End Function

    ''' <summary>[当クラスのインターフェース]すべて選択</summary>
    Friend Sub SelectAll()
        ' Select(0, TextLength), as Mono's SelectAll selects nothing when the caret is at the end
        ' of a text that ends with a line break.
        _RichTextBoxScript.Select(0, _RichTextBoxScript.TextLength)
    End Sub

    ''' <summary>[当クラスのインターフェース]特定のスクリプト行選択</summary>
    Friend Sub SelectScriptText(p_lineNo As Integer)
        ' Walks the lines from ATUtils.SplitScript, adding each length plus one LF to get rich-box
        ' offsets, and selects line p_lineNo without its break; a number past the last line
        ' selects nothing.
        Dim line As Integer = 0
        Dim acc As Integer = 0
        For Each l As String In ATUtils.SplitScript(GetScriptText())
            If line.Equals(p_lineNo) Then
                _RichTextBoxScript.Focus()
                _RichTextBoxScript.Select(acc, l.Length)
                _RichTextBoxScript.ScrollToCaret()
            End If
            line += 1
            acc += l.Length + LINE_SEPARATOR_RICH.Length
        Next
    End Sub

    ''' <summary>
    ''' Whether the title already carries the (更新) marker; only ChangeScriptText sets it, while
    ''' ResetLastScript and OpenNewScript clear it.
    ''' </summary>
    Private _doesChangeScript As Boolean = False

    Private Sub ResetLastScript()
        ' Runs after a file is opened or written: the editor text becomes the unchanged baseline,
        ' the title drops its marker and the editor is reloaded from the file named in the path
        ' box.
        _lastOpenScript = GetScriptText()
        _doesChangeScript = False
        updateTitle(GetTextBoxScriptPathText() & " - telvaTo")
        'テキストボックスのパスで更新されるのでAfterOpenScriptは書込スクリプトの内容でなく読込スクリプトの内容
        SetScriptText(zenviTor.NSUtils.ReadText(GetTextBoxScriptPathText(), System.Text.Encoding.UTF8))
    End Sub

    ''' <summary> [当クラスのインターフェース] 現在のスクリプトの保存 </summary>
    Friend Function SaveCurrentScript(Optional ByVal noConfirm = False) As Boolean
        ' True lets the caller go on (saved, discarded or nothing to save) and False means the
        ' user cancelled; an unchanged text needs no prompt.
        If (GetScriptText.Equals(_lastOpenScript)) Then
            Return True
        End If

        Dim scriptName As String
        ' Names the script in the prompt by what PickoutAfter returns after the backslash, falling
        ' back to the whole path when that is blank and to "ファイル" when there is no path.
        If (String.IsNullOrWhiteSpace(GetTextBoxScriptPathText())) Then
            scriptName = "ファイル"
        Else
            Dim raw As String = zenviTor.NSUtils.PickoutAfter(GetTextBoxScriptPathText(), "\")
            If (String.IsNullOrWhiteSpace(raw)) Then
                scriptName = GetTextBoxScriptPathText()
            Else
                scriptName = raw
            End If
        End If

        Dim dialogResult As DialogResult
        If (noConfirm) Then
            dialogResult = System.Windows.Forms.DialogResult.Yes
        Else
            dialogResult = MessageBox.Show(scriptName & "は更新されています。保存しますか？", "AT", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

        If DialogResult.Cancel = dialogResult Then
            Return False
        ElseIf DialogResult.No = dialogResult Then
            Return True
        ElseIf DialogResult.Yes = dialogResult Then
            Return SaveCurrentScriptWithoutConfirm()
        End If

        ' Reached only if the result is none of the three handled values.
        Throw New System.Exception("想定外の条件分岐")
    End Function

    ''' <summary>現在のスクリプトの保存</summary>
    Friend Function SaveCurrentScriptWithoutConfirm() As Boolean
        ' An existing file is overwritten in UTF-8; with no path or a missing file the Save As
        ' dialog is shown instead.
        If IO.File.Exists(GetTextBoxScriptPathText) Then
            zenviTor.NSUtils.WriteText(GetTextBoxScriptPathText, GetScriptText, System.Text.Encoding.UTF8)
            ResetLastScript()
            Return True
        End If

        Return SaveCurrentScriptNewFileName()
    End Function

    ''' <summary>新しいファイル名をつけての現在のスクリプトの保存</summary>
    Friend Function SaveCurrentScriptNewFileName() As Boolean
        Dim currentSaveFileName As String

        Dim saveFileDialog As New SaveFileDialog
        ' Suggests a copy beside the current file: C:\s\a.txt gives a.txtのコピー.txt in C:\s. A path
        ' with no backslash gives index -1, so the whole path becomes the name and no start folder
        ' is set.
        If IO.File.Exists(GetTextBoxScriptPathText()) Then
            Dim lastSepIdx As Integer = GetTextBoxScriptPathText().LastIndexOf("\")
            saveFileDialog.FileName = GetTextBoxScriptPathText().Substring(lastSepIdx + 1) & "のコピー.txt"
            If lastSepIdx >= 0 Then
                saveFileDialog.InitialDirectory = GetTextBoxScriptPathText().Substring(0, lastSepIdx)
            End If
        Else
            saveFileDialog.FileName = "新しいスクリプト.txt"
            saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        End If
        saveFileDialog.Filter =
            "テキストファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*"
        saveFileDialog.FilterIndex = 1
        saveFileDialog.Title = "名前を付けて保存"

        Dim dialogResult As DialogResult = saveFileDialog.ShowDialog()

        If DialogResult.OK = dialogResult Then
            currentSaveFileName = saveFileDialog.FileName
            ' The path is stored first so ResetLastScript reloads from the new file and the title
            ' shows its name.
            SetTextBoxScriptPathText(currentSaveFileName)
            zenviTor.NSUtils.WriteText(currentSaveFileName, GetScriptText(), System.Text.Encoding.UTF8)
            ResetLastScript()
            Return True
        ElseIf DialogResult.Cancel = dialogResult Then
            Return False
        End If

        zenviTor.NSUtils.MsgErr("ファイルの保存に失敗しました。")
        Return False
    End Function

    ''' <summary>新しいスクリプトを開く</summary>
    Friend Sub OpenNewScript(Optional defaultScript As String = "")
        SetTextBoxScriptPathText("")
        SetScriptText(defaultScript)
        updateTitle("(新しいスクリプト)")
        ' The default text becomes the baseline, so the new script starts unchanged.
        _lastOpenScript = defaultScript
        _doesChangeScript = False
        _caretaker.init(defaultScript)
    End Sub

    Friend Sub OpenScript(ByVal scriptPath)
        If IO.File.Exists(scriptPath) = False Then
            Throw New System.Exception("スクリプト[" & scriptPath & "]を読取れません。")
        End If

        ' The path is set first because the text is read back through the path box, which may now
        ' hold a path relative to the startup directory.
        SetTextBoxScriptPathText(scriptPath)
        Dim text = zenviTor.NSUtils.ReadText(GetTextBoxScriptPathText, System.Text.Encoding.UTF8)
        SetScriptText(text)
        ResetLastScript()
        ' The history is reset after loading, so undo stops at the file's contents.
        _caretaker.init(text)
    End Sub

    ''' <summary>
    ''' Line count minus one, from UBound, and the text last highlighted; ChangeScriptText uses them
    ''' to skip unchanged text and to spot edits that add or remove lines.
    ''' </summary>
    Dim lastUBoundOfSplitScript As Integer
    Dim lastProceedText As String

    Friend Sub ChangeScriptText()
        If Not (_doesChangeScript) Then
            ' The marker is set once per change; editing the text back to the baseline does not
            ' clear it.
            If Not (GetScriptText.Equals(_lastOpenScript)) Then
                _doesChangeScript = True
                updateTitle(GetTextBoxScriptPathText() & " - telvaTo (更新)")
            End If
        End If

        Dim thisText = GetScriptText()
        If (thisText.Equals(lastProceedText)) Then
            Exit Sub
        End If
        ' thisText has CRLF breaks, but each contains an LF, so "a" CRLF "b" still gives UBound 1.
        Dim currentUBoundOfSplitScript As Integer = UBound(Split(thisText, LINE_SEPARATOR_RICH))
        '挿入や削除を行った時に再highlight
        Dim ChangeLines As Boolean = Not currentUBoundOfSplitScript.Equals(lastUBoundOfSplitScript)
        ATScriptHighlight.Execute(_RichTextBoxScript, LINE_SEPARATOR_RICH, _TextBoxScriptPath, ChangeLines)
        lastProceedText = thisText
        lastUBoundOfSplitScript = currentUBoundOfSplitScript

        ' The change caused by Undo is not pushed, since PopMemento already left that text as the
        ' last entry.
        If _caretaker.Undoing Then
            _caretaker.Undoing = False
        Else
            ' Only a text differing from the last entry is pushed, with the caret position to
            ' restore on undo.
            If Not GetScriptText.Equals(_caretaker.lastText()) Then
                'changeスクリプトテキスト内容で更新された
                _caretaker.Push(GetScriptText, _atForm.RichTextBoxScript.SelectionStart)
            End If
        End If
    End Sub

    '選択範囲をコメントアウト
    Friend Sub SelectedCommentout(switchMode As Boolean)
        ' Prefixes a quote to every line touched by the selection or caret; with switchMode, lines
        ' already starting with a quote lose it instead. A first pass maps character offsets to
        ' line indexes, a second rebuilds the text, and selLen moves by one per changed line.
        Dim str As String = _RichTextBoxScript.Text
        Dim selStart As Integer = _RichTextBoxScript.SelectionStart
        Dim selTotalLen As Integer = _RichTextBoxScript.SelectedText.Length
        Dim selEnd As Integer = selStart + selTotalLen
        Dim selectedLineIdxList As New List(Of Integer)
        Dim lineIdx As Integer = 0

        'ライン一覧
        'コメントアウト対象ライン一覧
        ' Runs one past the last character, so a caret at the very end marks the last line.
        For idx As Integer = 0 To str.Length
            Dim c As String = Mid(str, idx + 1, 1)

            '選択範囲中とは
            '1.カーソル位置を含む場合
            '2.選択範囲を含む場合
            ' 選択                                                   | 選択内カーソル  |     '          | #          | Enter
            ' [l...t][i]ghlighter parses [l...t][i]ghlighted script. | [l...t]highli[g | hter parses, l | ...t]highli[ | [i]ghlight | ed script.
            Dim isInSelection As Boolean
            ' selEnd is exclusive, but a bare caret still marks its own line. The list stays
            ' ascending with no duplicates.
            If (idx = selStart OrElse (idx > selStart AndAlso idx < selEnd)) Then
                isInSelection = True
            Else
                isInSelection = False
            End If
            If (isInSelection) Then
                If (selectedLineIdxList.Count = 0) Then
                    selectedLineIdxList.Add(lineIdx)
                Else
                    Dim latestLineIdx = selectedLineIdxList(selectedLineIdxList.Count - 1)
                    If Not (latestLineIdx).Equals(lineIdx) Then
                        selectedLineIdxList.Add(lineIdx)
                    End If
                End If
            End If

            ' Counting after the check puts each LF on the line it ends, matching the parts that
            ' Split produces below.
            If c.Equals(vbLf) Then
                lineIdx += 1
            End If
        Next

        Dim splitStr As String()
        splitStr = str.Split(New Char() {vbLf})
        Dim selLen As Integer = selTotalLen
        Dim builder = New System.Text.StringBuilder
        For idx As Integer = 0 To splitStr.Count - 1
            Dim ln As String
            ' Each part is rejoined with LF; the last part gets none, so a trailing LF stays as it
            ' was.
            If (idx = splitStr.Count - 1) Then
                ln = ""
            Else
                ln = vbLf
            End If

            ' Example: "a" LF "'b" fully selected with switchMode gives "'a" LF "b", and selLen
            ' stays 4 after +1 and -1.
            If selectedLineIdxList.Contains(idx) Then
                'コメントLINEがスイッチ対象ならコメント削除
                If switchMode AndAlso splitStr(idx).StartsWith("'") Then
                    builder.Append(splitStr(idx).Substring(1) & ln)
                    selLen -= 1
                Else
                    builder.Append("'" & splitStr(idx) & ln)
                    selLen += 1
                End If
            Else
                '対象外ならそのまま
                builder.Append(splitStr(idx) & ln)
            End If
        Next
        _RichTextBoxScript.Text = builder.ToString
        ' Removing more quotes than were selected leaves the caret where it was.
        _RichTextBoxScript.Select(selStart, Math.Max(selLen, 0))
    End Sub

    Public Sub Undo()
        ' PopMemento gives Nothing while at most one entry remains, so there is nothing earlier to
        ' restore.
        Dim memento As EditorMemento = _caretaker.PopMemento()
        If IsNothing(memento) Then
            zenviTor.NSToastDialog.ShowTemporary("これ以上戻せません。")
        Else
            ' Set only when text is restored, so the next real edit is still recorded.
            _caretaker.Undoing = True
            SetScriptText(memento._text)
            _atForm.RichTextBoxScript.Select(memento._selectedIndex, 0)
        End If
    End Sub
End Class
