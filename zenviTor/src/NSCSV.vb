' Parses CSV text once, at construction, into a list of rows, each a list of field strings, and
' the getters hand out that parsed structure directly. Execute reads one character at a time and
' widens the token to two characters for a doubled quote inside a quoted field or a CR LF pair. It
' then moves the loop index past the extra character. Commas and line breaks split fields and rows
' only while outside quotes, and an unbalanced quote count raises IllegalFormatException.
Imports System.Text

Namespace zenviTor
Public Class NSCSV

    ''' <summary>
    ''' Rows end only at the full CR LF pair; a lone CR or LF is treated as ordinary field text.
    ''' </summary>
    Private Const LINE_SEPARATOR As String = vbNewLine

    Private Const DOUBLEQUOTES As String = """"
    
    Private _csv As List(Of List(Of String))

    Public Sub New(ByVal text As String)
        ' The whole text is parsed here, so malformed input throws from the constructor.
        Me._csv = Execute(text)
    End Sub

    Public Function GetRowCount() As Integer
        Return Me._csv.Count
    End Function
    Public Function GetRows() As List(Of List(Of String))
        Return Me._csv
    End Function
    Public Function GetRow(ByVal index As Integer) As List(Of String)
        Return Me._csv(index)
    End Function


    Private Shared Function Execute(ByVal csvText As String) As List(Of List(Of String))

        ' Strips any leading or trailing CR and LF characters, so blank lines at either end
        ' produce no rows.
        csvText = csvText.Trim(LINE_SEPARATOR.ToCharArray())

        Dim rows As New List(Of List(Of String))
        Dim row As New List(Of String)
        Dim sb As New StringBuilder

        ' csv1文字目から最終文字目までの単位でかんがえていく。
        Dim length As Integer = csvText.Length
        Dim inDoubleQuotes As Boolean = False


        Dim s As String
        Dim s2 As String
        ' 1文字ずつ読んでいく。改行は連続する場合があるので、iをいじる。
        For i As Integer = 0 To length - 1
            s = csvText.Substring(i, 1)
            If i < length - 1 Then
                s2 = csvText.Substring(i, 2)
                ' A doubled quote is an escaped quote only inside a quoted field; outside, each
                ' quote toggles quoting on its own.
                If inDoubleQuotes AndAlso s2.Equals("""""") Then
                    s = s2
                End If
                If s2.Equals(LINE_SEPARATOR) Then s = LINE_SEPARATOR
            End If

            If s.Equals(DOUBLEQUOTES) Then
                If inDoubleQuotes Then
                    inDoubleQuotes = False
                Else
                    inDoubleQuotes = True
                End If
            ElseIf s.Equals("""""") Then
                If inDoubleQuotes Then
                    sb.Append(DOUBLEQUOTES)
                Else
                    ' The token only becomes two quotes while inDoubleQuotes is True, so this
                    ' branch guards a state the loop does not produce.
                    Throw New Exception("不正な分岐")
                End If
            ElseIf s.Equals(",") Then
                If inDoubleQuotes Then
                    sb.Append(",")
                Else
                    row.Add(sb.ToString())
                    sb = New StringBuilder()
                End If
            ElseIf s.Equals(LINE_SEPARATOR) Then
                If inDoubleQuotes Then
                    sb.Append(LINE_SEPARATOR)
                Else
                    row.Add(sb.ToString())
                    sb = New StringBuilder()

                    rows.Add(row)
                    row = New List(Of String)
                End If
            Else
                sb.Append(s)
            End If
            ' Skips the second character of a two-character token. For example, a,"b,""c"""CRLFd
            ' yields the rows [a, b,"c"] and [d].
            i = i + (s.Length - 1)
        Next
        ' Flushes the last row, which has no trailing separator. The text a, gives [a, ""], and
        ' empty text gives zero rows.
        If sb.Length > 0 OrElse row.Count > 0 Then
            row.Add(sb.ToString())
            rows.Add(row)
        End If

        If inDoubleQuotes Then
            Throw New IllegalFormatException("ダブルクォートの数が不正です。")
        End If

        Return rows

    End Function


    Public Class IllegalFormatException
        Inherits Exception
        Public _message As String
        Public Sub New(ByVal message As String)
            MyBase.New(message)
            Me._message = message
        End Sub
    End Class

End Class
End Namespace
