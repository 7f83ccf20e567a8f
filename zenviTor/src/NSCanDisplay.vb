' An interface whose single method hands message text to an implementer for display.
Namespace zenviTor
Public Interface NSCanDisplay
    Sub DisplayMessage(message As String) '表示するテキストをステータスバーに表示する
End Interface
End Namespace
