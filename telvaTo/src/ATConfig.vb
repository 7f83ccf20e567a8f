''' <summary>比較画面のパスと置換ルールを実行をまたいで覚える。プログラムと同じフォルダのXMLに保存する。</summary>
Public Class ATConfig
    ''' <summary>
    ''' Built once from the program's folder, so loading and saving use the same file whatever the
    ''' current directory is.
    ''' </summary>
    Private Shared ReadOnly FILE_PATH As String = IO.Path.Combine(Application.StartupPath, "ATConfig.xml")
    Public DfCSVfileA As String = ""
    Public DfCSVfileB As String = ""
    Public DfDirA As String = ""
    Public DfDirB As String = ""
    Public CollectionKeyword As String = ""
    Public DefReplaceListValA As New List(Of String)
    Public DefReplaceListValB As New List(Of String)
    ''' <summary>
    ''' Cached after the first getInstance call, so every caller shares one object and Save writes
    ''' their combined edits.
    ''' </summary>
    Private Shared _instance As ATConfig = Nothing

    Public Shared Function getInstance() As ATConfig
        If _instance Is Nothing Then
            _instance = zenviTor.NSUtils.ReadObject(FILE_PATH, GetType(ATConfig))
            ' A Nothing result from ReadObject falls back to a new instance with the empty
            ' defaults above.
            If _instance Is Nothing Then
                _instance = New ATConfig()
            End If
        End If
        Return _instance
    End Function

    Private Sub New()
    End Sub

    Public Sub Save()
        zenviTor.NSUtils.WriteObject(FILE_PATH, Me)
    End Sub
End Class
