' Shows a message in a centred form that fades out and closes itself. The shared field holds the
' newest dialog, and its timer drives the fade.
Namespace zenviTor
Public Class NSToastDialog

    Private Shared d As NSToastDialog
    Private token As Integer

    Public Shared Sub ShowTemporary(msg As String)
        d = New NSToastDialog()
        d.StartPosition = FormStartPosition.CenterScreen
        d.Opacity = 1
        d.Label1.Text = msg
        d.token = 20
        d.Show()
        d.Timer1.Enabled = True
        d.Timer1.Interval = 50
    End Sub


    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Twenty ticks of 50 ms each lower opacity from 1 to 0, about one second, before the form
        ' closes.
        If (Me.token > 0) Then
            Opacity = Opacity - 0.05
            Me.token -= 1
        Else
            Me.Timer1.Enabled = False
            Me.Close()
            Me.Dispose()
        End If
    End Sub

End Class
End Namespace
