' A modal dialog that shows either plain text or a tree of nodes in the same area. The shared Msg
' builds, shows and disposes one in a single call. Otherwise a caller fills an instance through
' DisplayMessage or TreeViewResultNodesAdd, calls TreeViewMode first if it wants tree output, then
' calls ShowDialog and Dispose.
Namespace zenviTor
Public Class NSRichMessageBox
    Implements NSCanDisplay
    Public Shared Sub Test()
        Dim d As New NSRichMessageBox()
        d.TreeViewMode()
        d.ShowDialog()
        ' Dispose is called explicitly because a form shown with ShowDialog is not disposed when
        ' it closes.
        d.Dispose()
    End Sub
    ':↓↓NSCanDisplay Interface↓↓:
#Region "NSCanDisplay Interface"
    Public Sub DisplayMessage(ByVal message As String) Implements NSCanDisplay.DisplayMessage
        Me.TextBoxMessage.Text = message
        ' Update repaints the text box at once, so the text shows even while the UI thread stays
        ' busy.
        Me.TextBoxMessage.Update()
    End Sub
#End Region

    Public Shared Sub Msg(ByVal message As Object, Optional ByVal caption As String = "メッセージ")
        ' ToString runs before the type check, so message must not be Nothing. A List(Of String)
        ' is shown as its items in braces, e.g. {"a","b"} becomes "{a, b}" and an empty list
        ' becomes "{}".
        Dim msgString As String = message.ToString()
        If TypeOf message Is List(Of String) Then
            Dim builder As New Text.StringBuilder()
            Dim first As Boolean = True
            For Each str As String In DirectCast(message, List(Of String))
                If Not first Then
                    builder.Append(", ")
                End If
                first = False
                builder.Append(str)
            Next
            builder.Insert(0, "{")
            builder.Append("}")
            msgString = builder.ToString()
        End If

        Dim dlg As New NSRichMessageBox()
        dlg.Text = caption
        dlg.DisplayMessage(msgString)
        dlg.ShowDialog()
        dlg.Dispose()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub
    Public Sub TreeViewMode()
        ' The tree view takes the text box's exact bounds, and then the two swap visibility.
        Me.TreeViewResult.Size = Me.TextBoxMessage.Size
        Me.TreeViewResult.Location = Me.TextBoxMessage.Location
        Me.TreeViewResult.Visible = True
        Me.TextBoxMessage.Visible = False
    End Sub
    Public Const PARAM_KEY_TITLE As String = "ellenixSL.NSRicheMessageBox.title"

    Public Sub New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub
    Public Sub New(ByVal initParam As NSMap)

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub


    Public Sub SetOption(ByVal key As String, ByVal defaultValue As Boolean)

    End Sub
    Public Function GetResult() As NSMap
        Return Nothing
    End Function

    Public Sub TreeViewResultNodesAdd(ByVal treeNode As TreeNode)
        TreeViewResult.Nodes.Add(treeNode)
    End Sub
End Class
End Namespace
