''' <summary>
''' Computes check digits by the weighted digit-sum method, and Execute lists them for 100 codes in
''' a row. Execute appends 00 to 99 to a prefix. getCheckDigitMod10Bunkatsu fixes the mode to MOD10
''' with two-digit products split, using weights 2 and 1. getCheckDigit reverses the digits, weights
''' and sums them, and reduces the sum to one digit appended to the input. All members are shared
''' and keep no state.
''' </summary>
Public Class ATCheckDigit
    Public Enum E_MOD
        MOD10
        MOD11
    End Enum

    Friend Shared Sub Execute(pre As String)
        Dim sb As New System.Text.StringBuilder

        ' Each line shown is the full value with its check digit; for prefix "12" and i = 5 the
        ' line is "12054".
        For i As Integer = 0 To 99
            Dim val = pre & pad2(i)
            Dim chkdgt = getCheckDigitMod10Bunkatsu(val)
            sb.Append(chkdgt & vbNewLine)
        Next
        ATForm.ShowMsg(sb.ToString)
    End Sub

    ''' <summary>
    ''' Gives two characters for 0 to 99, e.g. 7 gives "07" and 42 gives "42".
    ''' </summary>
    Private Shared Function pad2(i As Integer)
        If i <= 9 Then
            Return "0" & i
        Else
            Return i
        End If
    End Function

    Private Shared Function getCheckDigitMod10Bunkatsu(ByVal value As String, Optional x As Integer = 2, Optional y As Integer = 1) As String
        Return getCheckDigit(E_MOD.MOD10, True, value, x, y)
    End Function

    ''' <summary>
    ''' チェックデジット
    ''' </summary>
    ''' <param name="value">値</param>
    ''' <returns>チェックデジット付の値</returns>
    ''' <remarks>
    ''' http://ja.wikipedia.org/wiki/%E3%83%81%E3%82%A7%E3%83%83%E3%82%AF%E3%83%87%E3%82%B8%E3%83%83%E3%83%88
    ''' </remarks>
    Private Shared Function getCheckDigit(e_MOD As E_MOD, bunkatsu As Boolean, ByVal value As String, x As Integer, y As Integer, Optional weightType As Boolean = False) As String
        Dim original = value
        value = reverse(value)
        Dim chkdgtStr As String
        Dim sum As Integer = 0
        ' After reversal index 0 is the rightmost digit, so weights count from the right. With
        ' x=2, y=1, "1205" gives 5*2=10, 0*1=0, 2*2=4 and 1*1=1.
        For i As Integer = 0 To value.Length - 1
            Dim weight As Integer = 0
            If weightType Then
                weight = i Mod (y - x + 1) + x
            Else
                If (i Mod 2) = 0 Then
                    weight = x
                Else
                    'Mod 2 = 1
                    weight = y
                End If
            End If
            ' Any character that is not a decimal digit makes Integer.Parse throw, so the value
            ' must be digits only.
            Dim num As Integer = Integer.Parse(value.Substring(i, 1))
            Dim mul As Integer = num * weight
            If bunkatsu Then
                If mul <= 9 Then
                    '何もしない
                ElseIf mul <= 99 Then
                    ' A two-digit product is replaced by the sum of its digits, e.g. 10 becomes 1
                    ' and 14 becomes 5.
                    Dim m As Integer = Math.Floor(mul / 10)
                    Dim n = mul Mod 10
                    mul = m + n
                Else
                    Throw New Exception("条件分岐不正(ウエイトとの積が99を超えている)")
                End If
            End If
            sum += mul
        Next

        Dim chkdgt As Integer = -1
        Select Case e_MOD
            Case E_MOD.MOD11
                Dim mod11 As Integer = sum Mod 11
                ' A remainder of 0 or 1 gives 11 or 10, and both become 0; e.g. a sum of 23 leaves
                ' 1 and yields 0.
                chkdgt = 11 - mod11
                Select Case chkdgt
                    Case 10, 11
                        chkdgt = 0
                End Select
            Case E_MOD.MOD10
                Dim mod10 As Integer = sum Mod 10
                ' In the "1205" trace the sum is 1+0+4+1=6, so the digit is 10-6=4; a sum ending
                ' in 0 gives 10, which is mapped to 0.
                chkdgt = 10 - mod10
                If chkdgt = 10 Then chkdgt = 0
            Case Else
                Throw New Exception("条件分岐不正")
        End Select

        chkdgtStr = chkdgt
        If chkdgtStr.Length <> 1 Then
            Throw New Exception("チェックデジットが1ケタでない。")
        End If
        Return original & chkdgtStr
    End Function

    Private Shared Function reverse(str As String) As String
        Dim sb As New System.Text.StringBuilder
        For i As Integer = str.Length - 1 To 0 Step -1
            sb.Append(str.Substring(i, 1))
        Next
        Return sb.ToString
    End Function

End Class
