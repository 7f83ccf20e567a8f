' Steps month by month from a start year and month to an end year and month, both inclusive, and
' is meant to drive a While moveNext() loop. The end defaults to the current month when the cursor
' is built, and SetEnd can change it before the loop starts.
Namespace zenviTor
Public Class NSCalendarCursor

    Private indexY As Integer
    Private indexM As Integer
    Private endY As Integer
    Private endM As Integer
    Private isFirst As Boolean = True

    Public Sub New(ByVal p_startY As Integer, ByVal p_startM As Integer)
        indexY = p_startY
        indexM = p_startM
        Dim today As Date = Date.Today
        SetEnd(today.Year, today.Month)
    End Sub

    Public Sub SetEnd(ByVal p_endY As Integer, ByVal p_endM As Integer)
        endY = p_endY
        endM = p_endM
    End Sub

    Public Function GetIndexY() As Integer
        Return indexY
    End Function
    Public Function GetIndexM() As Integer
        Return indexM
    End Function

    ''' <summary>
    ''' The first call does not advance, so the start month itself is visited. For example, starting
    ''' at Y/12 with the end at (Y+1)/1 returns true at Y/12, then wraps month 12 to 1 and
    ''' increments the year to return true at (Y+1)/1, then returns false. If the start is after the
    ''' end, the first call already returns false.
    ''' </summary>
    Public Function moveNext() As Boolean

        If Not isFirst Then

            If indexM < 12 Then
                indexM = indexM + 1
            Else
                indexM = 1
                indexY = indexY + 1
            End If

        Else
            ' 初回は移動せず、trueを返却する
            isFirst = False
        End If

        ' 現在indexと終端index比較
        If indexY < endY Then
            Return True
        ElseIf indexY = endY Then
            If indexM <= endM Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

End Class
End Namespace
