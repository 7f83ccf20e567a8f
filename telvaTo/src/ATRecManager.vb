' Records left mouse clicks into the script. StartRec starts a background thread whose Monitor
' loop polls the button every 20 ms. Each release appends a mus line at the cursor position and a
' 300 ms stp line through ATFormTSWrap. IsRunning reports whether a thread is held, and EndRec
' aborts it.
Imports System.Windows.Forms

Class ATRecManager
    Private _atform As ATFormTSWrap
    Public Sub New(aTForm As ATForm)
        _atform = New ATFormTSWrap(aTForm)
    End Sub

    Private _thread As System.Threading.Thread = Nothing

    Public Function IsRunning() As Boolean
        Return Not IsNothing(_thread)
    End Function

    Public Sub StartRec()
        _thread = New System.Threading.Thread(AddressOf Monitor)
        ' A background thread, so the endless polling does not keep the process alive after exit.
        _thread.IsBackground = True
        _thread.Start()
    End Sub

    Public Sub EndRec()
        _thread.Abort()
        _thread = Nothing
    End Sub

    Private keyDownLButton = False

    Private Sub Monitor()
        While True
            ' GetKeyState is negative while the button is down, so each click is recorded once, on
            ' the first poll after release.
            If GetKeyState(Keys.LButton) < 0 Then
                keyDownLButton = True
            Else
                If keyDownLButton = True Then
                    keyUp(Keys.LButton)
                    keyDownLButton = False
                End If
            End If
            System.Threading.Thread.Sleep(20)
        End While
        zenviTor.NSUtils.MsgInfo("監視終了")
    End Sub

    Private Sub keyUp(keys As Keys)
        If System.Windows.Forms.Keys.LButton = keys Then
            Dim s = Cursor.Position

            Dim m = GetCapture
            _atform.InsertScript("mus {" + CStr(s.X) + ", " + CStr(s.Y) + "} ' ｸﾘｯｸ")
            _atform.InsertScript("stp 300 'ｲﾝﾀｰﾊﾞﾙ0.3秒")
        End If
    End Sub

    Private Declare Function GetKeyState Lib "user32" (ByVal vKey As Keys) As Short
    Private Declare Function GetCapture Lib "user32" () As Integer
End Class
