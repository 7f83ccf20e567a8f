' Colours script lines in a RichTextBox by selecting ranges and setting SelectionColor, then
' restores the original caret and selection. Execute walks the lines by character offset and
' passes each chosen line to HighlightLine. HighlightLine resets the line to black and then
' colours one of three things: a whole comment line, the keyword of a line matching
' ATCmdRunner.PATTERN_COMMAND, or the parts of an #IF line found by ATScript.ParseIf.
Imports System.Text.RegularExpressions

''' <summary>スクリプト欄の色付け。テキストは変えず、キャレットと選択範囲も元に戻す。</summary>
Friend Class ATScriptHighlight
    Private Shared ReadOnly COLOR_COMMENT As Color = Color.Green
    Private Shared ReadOnly COLOR_COMMAND As Color = Color.Blue
    Private Shared ReadOnly COLOR_VAR As Color = Color.DarkOrange
    Private Shared ReadOnly COLOR_VALUE As Color = Color.Brown

    ''' <summary>all = True なら全行、False ならキャレットのある行だけを色付けする。</summary>
    Friend Shared Sub Execute(richTextBox As RichTextBox, lineSeparator As String, pathTextBox As TextBox, all As Boolean)
        Dim selStart As Integer = richTextBox.SelectionStart
        Dim selLength As Integer = richTextBox.SelectedText.Length
        Dim lineStart As Integer = 0
        For Each line As String In Split(richTextBox.Text, lineSeparator)
            Dim lineEnd As Integer = lineStart + line.Length
            If all OrElse (lineStart <= selStart AndAlso selStart <= lineEnd) Then
                HighlightLine(richTextBox, lineStart, line)
            End If
            lineStart = lineEnd + lineSeparator.Length
        Next
        ' Paint moves the selection, so the saved start and length are put back here.
        richTextBox.Select(selStart, selLength)
    End Sub

    Private Shared Sub HighlightLine(rtb As RichTextBox, lineStart As Integer, line As String)
        ' Painting black first clears colours left on the line from earlier text.
        Paint(rtb, lineStart, line.Length, Color.Black)
        If line.TrimStart().StartsWith("'") Then
            Paint(rtb, lineStart, line.Length, COLOR_COMMENT)
            Return
        End If
        ' A command line gets only group 1 coloured and is not checked for #IF.
        Dim m As Match = Regex.Match(line, ATCmdRunner.PATTERN_COMMAND)
        If m.Success Then
            Paint(rtb, lineStart + m.Groups(1).Index, m.Groups(1).Length, COLOR_COMMAND)
            Return
        End If
        Dim scIf As ATScript_IF = ATScript.ParseIf(line)
        If scIf IsNot Nothing Then
            Paint(rtb, lineStart + scIf.GetIfPrIndex(), scIf.GetIfPrLen(), COLOR_COMMAND)
            Paint(rtb, lineStart + scIf.GetIfVarIndex(), scIf.GetIfVarLen(), COLOR_VAR)
            If scIf.GetIfVarOpIndex() >= 0 Then
                Paint(rtb, lineStart + scIf.GetIfVarOpIndex(), scIf.GetIfVarOpLen(), COLOR_COMMAND)
            End If
            Paint(rtb, lineStart + scIf.GetIfValIndex(), scIf.GetIfValLen(), COLOR_VALUE)
            Paint(rtb, lineStart + scIf.GetThenIndex(), scIf.GetThenLen(), COLOR_COMMAND)
        End If
    End Sub

    Private Shared Sub Paint(rtb As RichTextBox, start As Integer, length As Integer, c As Color)
        rtb.Select(start, length)
        rtb.SelectionColor = c
    End Sub
End Class
