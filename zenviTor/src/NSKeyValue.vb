' Holds one key/value string pair, and ToString renders it as "[key] value".
Namespace zenviTor
Public Class NSKeyValue

    Public key As String
    Public value As String

    Public Overrides Function ToString() As String
        Return "[" + key + "] " + value
    End Function

End Class
End Namespace
