''' <summary>
''' dgv
''' </summary>
Public Class FormDfCSVDGVSet
    ''' <summary>
    ''' _dgva shows the main values, _dgvb the sub values and _dgvmerge both together; _dgvs holds
    ''' all three so each structural change reaches every grid and their row and column indexes stay
    ''' aligned.
    ''' </summary>
    Dim _dgva, _dgvb, _dgvmerge As DataGridView
    Dim _dgvs As New List(Of DataGridView)

    ''' <summary>
    ''' ctor
    ''' </summary>
    Public Sub New(ByRef dgva As DataGridView, ByRef dgvb As DataGridView, ByRef dgvmerge As DataGridView)
        _dgva = dgva
        _dgvb = dgvb
        _dgvmerge = dgvmerge

        _dgvs.Add(dgva)
        _dgvs.Add(dgvb)
        _dgvs.Add(dgvmerge)

        '初期化（データは空）
        For Each dgv As DataGridView In _dgvs
            ' Each grid is emptied and given one column named "0", since a DataGridView needs a
            ' column before rows can be added, so ColumnCount starts at 1.
            dgv.Rows.Clear()
            dgv.Columns.Clear()
            dgv.Columns.Add("0", "0")
        Next
    End Sub

    ''' <summary>
    ''' 空行の追加
    ''' </summary>
    Public Sub AddRow()
        For Each dgv As DataGridView In _dgvs
            ' A row goes to all three grids at once, so a rowIndex passed to SetCell is valid in
            ' each of them.
            dgv.Rows.Add()
        Next
    End Sub

    ''' <summary>
    ''' column count
    ''' </summary>
    Public Function ColumnCount() As Integer
        ' Only _dgva is read; this holds as long as columns are added through AddColumn, which
        ' changes all three grids together.
        Return _dgva.ColumnCount
    End Function

    ''' <summary>
    ''' 空COLの追加
    ''' </summary>
    Public Sub AddColumn(ByVal colName As String)
        For Each dgv As DataGridView In _dgvs
            dgv.Columns.Add(colName, colName)
        Next
    End Sub

    ''' <summary>
    ''' 値のセット
    ''' </summary>
    Public Sub SetCell(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal dataMain As String, ByVal dataSub As String)
        ' Nothing becomes a marker string, so Equals below is never called on Nothing, and two
        ' Nothing values count as equal.
        If IsNothing(dataMain) = True Then
            dataMain = "$nothing$"
        End If
        If IsNothing(dataSub) = True Then
            dataSub = "$nothing$"
        End If

        ' rowIndex and colIndex must already exist, so AddRow and AddColumn have to be called
        ' first.
        _dgva.Rows(rowIndex).Cells(colIndex).Value = dataMain
        _dgvb.Rows(rowIndex).Cells(colIndex).Value = dataSub

        '結果を横並び表示
        If dataMain.Equals(dataSub) = True Then
            _dgvmerge.Rows(rowIndex).Cells(colIndex).Value = dataMain
        Else
            ' Differing values, e.g. "1" and "2", show as "1", a new line, then "⇒2" in the merge
            ' grid, and the cell turns HotPink in all three grids; Equals is case-sensitive, and
            ' equal values leave any earlier colour in place.
            _dgvmerge.Rows(rowIndex).Cells(colIndex).Value = dataMain & vbNewLine & "⇒" & dataSub
            _dgva.Rows(rowIndex).Cells(colIndex).Style.BackColor = Color.HotPink
            _dgvb.Rows(rowIndex).Cells(colIndex).Style.BackColor = Color.HotPink
            _dgvmerge.Rows(rowIndex).Cells(colIndex).Style.BackColor = Color.HotPink
        End If
    End Sub

    ''' <summary>
    ''' row headerのセット
    ''' </summary>
    Public Sub SetRowHeader()
        For Each dgv As DataGridView In _dgvs
            For i As Integer = 0 To dgv.Rows.Count - 1
                ' Headers are 0-based row indexes; rows added after this call get no header.
                dgv.Rows(i).HeaderCell.Value = i.ToString()
            Next
            dgv.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Next
    End Sub
End Class
