' A base for test units: a subclass names itself and runs its checks in TestAll, each through
' assert, which records a pass or a failure with a stack trace. ExecuteTest clears the records,
' runs TestAll, counts passes and failures, and shows a summary with every failure trace in
' NSRichMessageBox. randomObject is shared with subclasses for building varied test data.
Namespace zenviTor
Public MustInherit Class NSTestBase
    Public MustOverride Function TestUnitName() As String
    Public MustOverride Sub TestAll()

    Protected randomObject As New Random()
    Private resultList As New List(Of TestResult)
    Public Sub ExecuteTest()
        ' Clearing first keeps a repeated run from counting the results of an earlier one.
        resultList.Clear()
        TestAll()
        Dim passCount As Integer = 0
        Dim failCount As Integer = 0

        Dim traceBuilder As New System.Text.StringBuilder()
        For Each result As TestResult In resultList
            If result.Result Then
                passCount += 1
            Else
                failCount += 1
                ' Only failed results add a trace, so a clean run shows just the two counts and
                ' the divider.
                traceBuilder.Append(result.TraceString & vbCrLf)
            End If
        Next

        Dim resultBuilder As New System.Text.StringBuilder()
        resultBuilder.Append("テスト実施件数：" & (passCount + failCount) & vbCrLf)
        resultBuilder.Append("内、エラー件数：" & failCount & vbCrLf)
        resultBuilder.Append("----------------------------" & vbCrLf)

        resultBuilder.Append(traceBuilder.ToString())

        NSRichMessageBox.Msg(resultBuilder.ToString(), "【" & TestUnitName() & "】のテスト結果")
    End Sub

    Protected Sub assert(ByVal expected As Object, ByVal actual As Object)
        Dim result As New TestResult()
        ' The shared Object.Equals treats two Nothings as equal and otherwise calls expected's own
        ' Equals, so overrides such as Sample's are used.
        If Object.Equals(expected, actual) Then
            result.Result = True
            result.Message = "テスト成功"
        Else
            result.Result = False
            Dim expectedString As String
            If IsNothing(expected) Then
                expectedString = "<Nothing>"
            Else
                expectedString = expected.ToString()
            End If

            Dim actualString As String
            If IsNothing(actual) Then
                actualString = "<Nothing>"
            Else
                actualString = actual.ToString()
            End If
            result.Message = "テスト失敗： expected=[" & expectedString & "] actual=[" & actualString & "]"
            ' Environment.StackTrace is taken inside assert, so the trace includes the test line
            ' that called it.
            result.TraceString = "【" & result.Message & "】" & vbCrLf & System.Environment.StackTrace
        End If
        resultList.Add(result)
    End Sub

    ''' <summary>
    ''' TraceString is set only for failures and is Nothing on a pass.
    ''' </summary>
    Private Class TestResult
        Public Result As Boolean
        Public Message As String
        Public TraceString As String
    End Class
End Class
End Namespace
