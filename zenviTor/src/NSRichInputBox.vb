' Shows a small input dialog. The caller sets Message and InputText before showing it, the Load
' handler copies them into the controls, and after it closes the caller reads InputText and
' DoneRegisterButton.
Namespace zenviTor
Public Class NSRichInputBox

    Public Message As String = "入力してください。"
    Public InputText As String = ""
    ''' <summary>
    ''' Stays False when the dialog is closed by Cancel or the window's close box, so InputText
    ''' should only be trusted when this is True.
    ''' </summary>
    Public DoneRegisterButton As Boolean = False

    Private Sub NSRichInputBox_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        LabelMessage.Text = Message
        TextBoxInput.Text = InputText
    End Sub

    Private Sub ButtonReg_Click(sender As System.Object, e As System.EventArgs) Handles ButtonReg.Click
        InputText = TextBoxInput.Text
        DoneRegisterButton = True
        Me.Close()
    End Sub

    Private Sub TextBoxInput_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxInput.KeyDown
        ' Ctrl+A selects the whole input text.
        If e.KeyCode = Keys.A AndAlso e.Control Then
            ' スクリプトを除いて、標準の入力枠には全選択という概念がない。
            Dim tb As TextBox = CType(sender, TextBox)
            tb.SelectAll()
        End If
    End Sub
    Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
