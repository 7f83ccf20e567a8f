''' <summary>
''' Exception holding its text in userMessage instead of the base Exception message.
''' </summary>
Public Class ATScriptException
    Inherits System.Exception

    Friend userMessage As String

    Public Sub New(ByVal p_userMessage As String)
        Me.userMessage = p_userMessage
    End Sub
End Class
