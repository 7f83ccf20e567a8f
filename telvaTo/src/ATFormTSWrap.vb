''' <summary>
''' Gives the script runner and the recorder one object for reading ATForm's settings: interval,
''' target window text, auto-retry checkbox and auto mode. It also calls the form's message,
''' selection, timer, UI and script-insertion members. Every member forwards straight to the wrapped
''' form, and the only state kept is that reference.
''' </summary>
Public Class ATFormTSWrap

    Private _aTForm As ATForm

    Public Sub New(ByRef aTForm As ATForm)
        _aTForm = aTForm
    End Sub

    Public Function getForm() As ATForm
        Return _aTForm
    End Function

    ''' <summary>
    ''' CInt rounds the control's Decimal value to a whole number.
    ''' </summary>
    Public Function NumericUpDownIntervalValue() As Integer
        Return CInt(_aTForm.NumericUpDownInterval.Value)
    End Function

    Public Function currentWindowText() As String
        Return _aTForm.TextBoxCurrentWindow.Text
    End Function

    Public Function autoRetry() As Boolean
        Return _aTForm.CheckBoxAutoRetry.Checked
    End Function

    Public Function mode_auto() As Boolean
        Return _aTForm.mode_auto
    End Function

    Public Sub SelectScriptText(lineNo As Integer)
        _aTForm.SelectScriptText(lineNo)
    End Sub

    Public Sub ShowMsg(msg As String, Optional addMode As Boolean = False)
        _aTForm.ShowMsg(msg, addMode)
    End Sub

    Friend Sub SetCurrentWindow(title As String)
        _aTForm.SetCurrentWindow(title)
    End Sub

    Public Sub SetTimerSuiteEnabled(flg As Boolean)
        _aTForm.TimerSuite.Enabled = flg
    End Sub

    Public Sub UIEnableControl()
        _aTForm.CallUIEnableControl()
    End Sub

    Public Sub InsertScript(str As String)
        _aTForm.InsertScript(str)
    End Sub
End Class
