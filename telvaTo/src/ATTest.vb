' Test unit that reads the embedded sample test case as UTF-8 and asserts on whether it is blank,
' then runs the ATWinAPIUtils and ATUtils quote-removal tests.
Imports zenviTor

Public Class ATTest
    Inherits NSTestBase

    Public Overrides Function TestUnitName() As String
        Return "ATTest"
    End Function

    Public Overrides Sub TestAll()
        Dim help As String = ATUtils.ReadTextFromResource("telvaTo.SampleTestCase.txt", System.Text.Encoding.UTF8)
        assert(False, String.IsNullOrWhiteSpace(help))
        ATWinAPIUtils.Test()
        ATUtils.RemoveDoubleQuotationTest()
    End Sub
End Class
