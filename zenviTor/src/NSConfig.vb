' Keeps one shared settings object, loaded lazily from a fixed XML file path through
' NSUtils.ReadObject. If reading yields Nothing, a fresh default instance is used instead. Save
' writes the current instance back to the same path, and the private constructor makes getInstance
' the only way to obtain it.
Imports System.Xml.Serialization

Namespace zenviTor
Public Class NSConfig
    Private Const FILE_PATH As String = "C:\tmp\Config.xml"
    Public StrValue As String = ""
    Public IntValue As Integer
    Public DateValue As Date
    Public ObjectValue As Object = New Object()
    Public tableValue As New List(Of List(Of String))
    Private Shared _instance As NSConfig = Nothing

    Public Shared Function getInstance() As NSConfig
        If _instance Is Nothing Then
            _instance = NSUtils.ReadObject(FILE_PATH, GetType(NSConfig))
            If _instance Is Nothing Then
                _instance = New NSConfig()
            End If
        End If
        Return _instance
    End Function

    Private Sub New()
    End Sub

    Public Sub Save()
        NSUtils.WriteObject(FILE_PATH, Me)
    End Sub

End Class
End Namespace
