' Defines the abstract base for actions: a caller assigns inVo, calls execute, and then reads
' outVo. inVo and outVo are typed by empty marker interfaces. Each instance also collects info,
' warning and error messages in three separate lists that start empty.
Namespace zenviTor
Partial Public MustInherit Class NSAction

    Public inVo As I_InVo
    Public outVo As I_OutVo

    ' 入力値・出力値の型 (メンバは各アクションが定める)
    Public Interface I_InVo
    End Interface
    Public Interface I_OutVo
    End Interface

    Public MustOverride Function getActionDesc() As String
    Public MustOverride Sub execute()

    Protected Sub New()
    End Sub

    '
    ' 通常メッセージ
    '
    Dim info_message As New List(Of String)()
    Public Sub AddInfoMessage(ByVal msg As String)
        info_message.Add(msg)
    End Sub
    ''' <summary>
    ''' Returns the live list rather than a copy, so anything a caller adds or removes shows up in
    ''' later calls; the warning and error getters behave the same way.
    ''' </summary>
    Public Function GetInfoMessages() As List(Of String)
        Return info_message
    End Function

    '
    ' 警告メッセージ
    '
    Dim warn_messages As New List(Of String)()
    Public Sub AddWarnMessage(ByVal msg As String)
        warn_messages.Add(msg)
    End Sub
    Public Function GetWarnMessages() As List(Of String)
        Return warn_messages
    End Function

    '
    ' エラーメッセージ
    '
    Dim error_messages As New List(Of String)()
    Public Sub AddErrorMessage(ByVal msg As String)
        error_messages.Add(msg)
    End Sub
    Public Function GetErrorMessages() As List(Of String)
        Return error_messages
    End Function


End Class
End Namespace
