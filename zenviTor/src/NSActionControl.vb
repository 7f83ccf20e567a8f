' Runs an action in one call: it stores the input on the action, executes it, and returns whatever
' outVo holds afterwards.
Namespace zenviTor
Public Class NSActionControl
    Public Shared Function ActionInvoker(ByRef action As NSAction, ByRef inVo As NSAction.I_InVo) As NSAction.I_OutVo
        action.inVo = inVo
        action.execute()
        Return action.outVo
    End Function
End Class
End Namespace
