''' <summary>
''' TrySetActiveWindow のリトライ間の待機表示。AutoAbort(ms) で ms ミリ秒後に自分で閉じる。
''' </summary>
Public Class ATWaitForm

    Public Sub AutoAbort(ms As Integer)
        ' Timer.Interval must be at least 1, so zero or negative ms closes after one millisecond.
        TimerAbort.Interval = Math.Max(ms, 1)
        TimerAbort.Enabled = True
    End Sub

    Private Sub TimerAbort_Tick(sender As System.Object, e As System.EventArgs) Handles TimerAbort.Tick
        TimerAbort.Enabled = False
        Me.Close()
    End Sub
End Class
