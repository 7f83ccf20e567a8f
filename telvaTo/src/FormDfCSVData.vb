''' <summary>
''' FormDfCSVが扱うデータを格納する。
''' </summary>
Public Class FormDfCSVData
    ''' <summary>
    ''' CSVの挙動をまねたデータ構造を持つ
    ''' </summary>
    Private data As List(Of List(Of String))

    ''' <summary>
    ''' read
    ''' </summary>
    Public Sub New(ByVal csvText As String)
        ' Rows are kept in the order NSCSV.GetRows returns them.
        data = New List(Of List(Of String))

        '読み込み
        Dim nsc As New zenviTor.NSCSV(csvText)
        Dim tmprow As List(Of String)
        For Each tmprow In nsc.GetRows()
            data.Add(tmprow)
        Next
    End Sub

    ''' <summary>
    ''' rowcount
    ''' </summary>
    Public Function GetRowCount() As Integer
        Return data.Count
    End Function

    ''' <summary>
    ''' getrow
    ''' </summary>
    Public Function GetRow(ByVal rowIndex As Integer) As List(Of String)
        ' The stored list itself is returned, so changes the caller makes to it also change this
        ' data.
        Return data(rowIndex)
    End Function

    ''' <summary>
    ''' row追加
    ''' </summary>
    Public Sub AddDummyRow(ByVal rowIndex As Integer)
        Dim newrow As New List(Of String)
        ' A dummy row is one "$dummy$" cell; inserting it at 2 shifts the old row 2 to 3.
        newrow.Add("$dummy$")
        data.Insert(rowIndex, newrow)
    End Sub

    ''' <summary>
    ''' row削除
    ''' </summary>
    Public Sub DelDummyRow(ByVal rowIndex As Integer)
        ' Only a row that is exactly the one-cell dummy is removed; any other row is left as is,
        ' so the call does nothing.
        If (data(rowIndex).Count = 1) = True AndAlso (data(rowIndex)(0).Equals("$dummy$")) = True Then
            data.RemoveAt(rowIndex)
        End If
    End Sub

End Class
