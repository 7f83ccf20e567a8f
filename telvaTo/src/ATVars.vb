''' <summary>スクリプトのローカル変数。</summary>
Public Class ATVars
    ''' <summary>
    ''' Shared by the whole process; RunLines clears it at the start of each run.
    ''' </summary>
    Private Shared _localVars As New Dictionary(Of String, String)

    Friend Shared Sub PutLocalVars(name As String, value As String)
        _localVars(name) = value
    End Sub

    Friend Shared Sub RemoveLocalVar(name As String)
        _localVars.Remove(name)
    End Sub

    ''' <summary>設定されていない変数は Nothing。</summary>
    Friend Shared Function GetLocalVar(name As String) As String
        Dim value As String = Nothing
        ' TryGetValue leaves value as Nothing when the name is missing.
        _localVars.TryGetValue(name, value)
        Return value
    End Function

    Friend Shared Sub ClearLocalVars()
        _localVars.Clear()
    End Sub
End Class
