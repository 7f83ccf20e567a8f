' Helpers for the script runner, built on zenviTor.NSUtils. They split the script text into lines,
' strip surrounding double quotes from an argument, replace $name$ with values from ATVars, and
' read text embedded in this assembly.
Imports System.Text.RegularExpressions

Public Class ATUtils
    Inherits zenviTor.NSUtils

    ''' <summary>スクリプトを行に分ける(CRLF区切り)。</summary>
    Friend Shared Function SplitScript(text As String) As String()
        ' Only CRLF separates lines; a lone LF stays inside a line.
        Return Split(text, vbCrLf)
    End Function

    ''' <summary>ダブルクォートで囲まれた引数のクォートを外す。中の "" は " 1つ。それ以外はそのまま。</summary>
    Friend Shared Function RemoveDoubleQuotation(param As String) As String
        ' Both ends must be quotes and the length at least 2, so a lone " is returned unchanged.
        ' Example: "say ""hi""" becomes say "hi".
        If param.Length >= 2 AndAlso param.StartsWith("""") AndAlso param.EndsWith("""") Then
            Return param.Substring(1, param.Length - 2).Replace("""""", """")
        End If
        Return param
    End Function

    Friend Shared Sub RemoveDoubleQuotationTest()
        ' Each row pairs an input with its expected output; the first mismatch throws with both
        ' values.
        Dim cases As String(,) = {{"abc", "abc"}, {"""a b""", "a b"}, {"""say """"hi""""""", "say ""hi"""},
                                  {"""", """"}, {"""abc", """abc"}, {"a""b""", "a""b"""}, {"""""", ""}}
        For i As Integer = 0 To cases.GetLength(0) - 1
            Dim actual As String = RemoveDoubleQuotation(cases(i, 0))
            If Not cases(i, 1).Equals(actual) Then
                Throw New Exception("RemoveDoubleQuotation[" & cases(i, 0) & "] = [" & actual & "] 想定[" & cases(i, 1) & "]")
            End If
        Next
    End Sub

    ''' <summary>$変数名$ を変数の値に置き換える。設定されていない変数はそのまま。</summary>
    Friend Shared Function ReplaceVar(param As String) As String
        ' The pattern needs at least one character between the dollar signs. Example with x = 5:
        ' 'a$x$b' becomes 'a5b', and an unset '$y$' is kept as it is.
        Return Regex.Replace(param, "\$([^$]+)\$",
                             Function(m As Match) As String
                                 Dim value As String = ATVars.GetLocalVar(m.Groups(1).Value)
                                 If value Is Nothing Then Return m.Value
                                 Return value
                             End Function)
    End Function

    ''' <summary>telvaTo のリソースからテキストを読み込む。</summary>
    Public Shared Shadows Function ReadTextFromResource(resourceName As String, enc As System.Text.Encoding) As String
        ' GetExecutingAssembly is the assembly holding this code, so the resource name must be one
        ' embedded here.
        Dim sr As New IO.StreamReader(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName), enc)
        Dim ret As String = sr.ReadToEnd()
        sr.Close()
        Return ret
    End Function
End Class
