Namespace zenviTor
Public Interface NSCanDislay
    Sub DisplayMessage(message As String) '表示するテキストをステータスバーに表示する
End Interface
End Namespace
