' Shows two CSV files, A and B, for comparison, either in two grids side by side or in one merged
' grid; the mode field tracks which view is shown, and a button toggles it. Paths come from the
' constructor, from files dropped on the path boxes or grids, or from the paths ATConfig
' remembers, and are saved back there when the form closes. Each path change rebuilds the matching
' FormDfCSVData from the file text, then ResetView refills the grids, so a reset of A or B must
' run before ResetView. A context menu on grid A or B adds or removes dummy rows over the selected
' range and redraws.
Imports System.Windows.Forms
Imports zenviTor.NSCSV

Public Class ATCsvDfForm
    ''' <summary>CSVa</summary> 
    Private _aCSV As FormDfCSVData = Nothing
    ''' <summary>CSVb</summary> 
    Private _bCSV As FormDfCSVData = Nothing
    ''' <summary>モード(0:AB併記　1:A-B差分)</summary> 
    Private mode As Integer = 0


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New(filePathA As String, filePathB As String)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Load keeps these paths; the remembered ones fill only empty boxes.
        SetPath(filePathA, filePathB)

    End Sub

    ''' <summary>ロードイベント</summary> 
    Private Sub ATCsvDfForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Both remembered paths are read up front; they may be empty or point to files that have
        ' since been removed.
        Dim filePathA As String = ATConfig.getInstance.DfCSVfileA
        Dim filePathB As String = ATConfig.getInstance.DfCSVfileB

        ' Remembered paths are restored only into an empty box and only if the file is still there.
        If (Me.TextBoxCsvA.Text = "" AndAlso System.IO.File.Exists(filePathA)) Then
            Me.TextBoxCsvA.Text = filePathA
        End If
        If (Me.TextBoxCsvB.Text = "" AndAlso System.IO.File.Exists(filePathB)) Then
            Me.TextBoxCsvB.Text = filePathB
        End If

        ' Parses both boxes, then fills the grids; on first load a box without an existing file
        ' leaves its field Nothing, which ResetView replaces with "$No Data$" data.
        Call Me.ResetCsvAFromText()
        Call Me.ResetCsvBFromText()
        Call Me.ResetView()
        ' mode starts at 0, so the form opens in the merged view: the split pair is hidden,
        ' DGVMerge takes its place and mode becomes 1.
        If (Me.mode = 0) Then
            Call Me.SwitchControl(Me.SplitContainerAB, Me.DGVMerge)
            Me.mode = 1
        End If
    End Sub

    ''' <summary>終了確認イベント</summary> 
    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Box texts are stored as they stand, even empty or pointing nowhere, because Load checks
        ' them again with File.Exists.
        ATConfig.getInstance.DfCSVfileA = Me.TextBoxCsvA.Text
        ATConfig.getInstance.DfCSVfileB = Me.TextBoxCsvB.Text
        ATConfig.getInstance.Save()
    End Sub


#Region "DragDropDGV"

    ''' <summary>DGVドラッグイベント</summary> 
    Private Sub DGVA_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DGVA.DragEnter
        ' Dropping a file on a grid is handled exactly like dropping it on the matching path box.
        Call Me.TextBoxCsvA_DragEnter(sender, e)
    End Sub

    ''' <summary>DGVドラッグドロップイベント</summary> 
    Private Sub DGVA_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DGVA.DragDrop
        Call Me.TextBoxCsvA_DragDrop(sender, e)
    End Sub

    ''' <summary>DGVドラッグイベント</summary> 
    Private Sub DGVB_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DGVB.DragEnter
        Call Me.TextBoxCsvB_DragEnter(sender, e)
    End Sub
    ''' <summary>DGVドラッグドロップイベント</summary> 
    Private Sub DGVB_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DGVB.DragDrop
        Call Me.TextBoxCsvB_DragDrop(sender, e)
    End Sub
#End Region


#Region "DragDropFileToText"

    ''' <summary>DirAドラッグイベント</summary> 
    Private Sub TextBoxCsvA_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBoxCsvA.DragEnter
        'コピーできる場合はカーソルを変更する
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Only file drops are accepted; other data leaves the effect at None, so no DragDrop
            ' follows.
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>ドラッグドロップイベント</summary> 
    Private Sub TextBoxCsvA_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBoxCsvA.DragDrop

        ' Only the first of several dropped files is used. The path goes through the text box so
        ' that closing the form later remembers it.
        Me.TextBoxCsvA.Text = e.Data.GetData(DataFormats.FileDrop)(0)

        Call Me.ResetCsvAFromText()
        Call Me.ResetView()
    End Sub

    ''' <summary>DirBドラッグイベント</summary> 
    Private Sub TextBoxCsvB_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBoxCsvB.DragEnter
        'コピーできる場合はカーソルを変更する
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub


    ''' <summary>ドラッグドロップイベント</summary> 
    Private Sub TextBoxCsvB_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBoxCsvB.DragDrop
        ' Same as for A: the first dropped file only, then reparse B and redraw.
        Me.TextBoxCsvB.Text = e.Data.GetData(DataFormats.FileDrop)(0)

        Call Me.ResetCsvBFromText()
        Call Me.ResetView()
    End Sub
#End Region


    ''' <summary>ファイルパス設定</summary> 
    Public Sub SetPath(filePathA As String, filePathB As String)
        ' Setting the text alone reloads nothing; the reset calls do, and ResetView must come last
        ' because it reads the fields they fill.
        Me.TextBoxCsvA.Text = filePathA
        Me.TextBoxCsvB.Text = filePathB
        Call Me.ResetCsvAFromText()
        Call Me.ResetCsvBFromText()
        Call Me.ResetView()
    End Sub


    ''' <summary>CSVオブジェクトをText設定から再作成</summary> 
    Private Sub ResetCsvAFromText()
        ' When the path names no existing file the method leaves at once, so the previously loaded
        ' A data and the window title stay as they were.
        If Not (System.IO.File.Exists(Me.TextBoxCsvA.Text)) Then
            Return

        End If

        If Not (String.IsNullOrWhiteSpace(Me.TextBoxCsvA.Text)) Then
            ' The window title shows path A.
            Me.Text = Me.TextBoxCsvA.Text
        End If
        Me._aCSV = Nothing


        If System.IO.File.Exists(Me.TextBoxCsvA.Text) Then
            ' Files are always read as UTF-8.
            Dim str As String = zenviTor.NSUtils.ReadText(Me.TextBoxCsvA.Text, System.Text.Encoding.GetEncoding("UTF-8"))

            ' A format failure is replaced by data built from a marker text, so the grid still
            ' shows something and the exception does not reach the caller.
            Try
                Me._aCSV = New FormDfCSVData(str)
            Catch ex As IllegalFormatException
                Me._aCSV = New FormDfCSVData("$CSV変換失敗$")
            End Try

        Else
            Me._aCSV = New FormDfCSVData("$File Not Found:" & Me.TextBoxCsvA.Text & "$")
        End If

    End Sub

    ''' <summary>CSVオブジェクトをText設定から再作成</summary> 
    Private Sub ResetCsvBFromText()
        ' Same steps as for A, except that the window title is not touched.
        If Not (System.IO.File.Exists(Me.TextBoxCsvB.Text)) Then
            Return

        End If
        Me._bCSV = Nothing

        If System.IO.File.Exists(Me.TextBoxCsvB.Text) Then
            Dim str As String = zenviTor.NSUtils.ReadText(Me.TextBoxCsvB.Text, System.Text.Encoding.GetEncoding("UTF-8"))

            Try
                Me._bCSV = New FormDfCSVData(str)
            Catch ex As IllegalFormatException
                Me._bCSV = New FormDfCSVData("$CSV変換失敗$")
            End Try
        Else
            Me._bCSV = New FormDfCSVData("$File Not Found:" & Me.TextBoxCsvA.Text & "$")
        End If
    End Sub


    Private Sub ButtonSwitchMode_Click(sender As Object, e As System.EventArgs) Handles ButtonSwitchMode.Click
        ' Toggles between the side-by-side pair (mode 0) and the merged grid (mode 1).
        If (Me.mode = 0) Then
            Call Me.SwitchControl(Me.SplitContainerAB, Me.DGVMerge)
            Me.mode = 1

        Else
            Call Me.SwitchControl(Me.DGVMerge, Me.SplitContainerAB)
            Me.mode = 0

        End If


    End Sub


    ''' <summary>
    ''' Gives the control being shown the hidden one's position and size before swapping visibility,
    ''' so both views use the same area; for example, a split pair at (0,40) sized 800×500 puts the
    ''' merged grid there at 800×500.
    ''' </summary>
    Private Sub SwitchControl(ByRef ctrlFrom As Control, ByRef ctrlTo As Control)
        ctrlTo.Left = ctrlFrom.Left
        ctrlTo.Top = ctrlFrom.Top
        ctrlTo.Width = ctrlFrom.Width
        ctrlTo.Height = ctrlFrom.Height

        ctrlFrom.Visible = False
        ctrlTo.Visible = True
    End Sub


    ''' <summary>ビュー再整理</summary> 
    Private Sub ResetView()
        Dim csvA As FormDfCSVData = Me._aCSV
        Dim csvB As FormDfCSVData = Me._bCSV
        ' Each SetCell call below receives both values of one cell; how the three grids show them
        ' is left to FormDfCSVDGVSet.
        Dim dgvSet As New FormDfCSVDGVSet(Me.DGVA, Me.DGVB, Me.DGVMerge)

        ' Missing data is replaced by placeholder data so the loops below never read through
        ' Nothing.
        If (IsNothing(csvA)) Then
            csvA = New FormDfCSVData("$No Data$")
        End If
        If (IsNothing(csvB)) Then
            csvB = New FormDfCSVData("$No Data$")
        End If

        ' Rows run to the longer file: A with 3 rows and B with 5 gives rowMax 4, and rows 3 and 4
        ' get an empty list for A, so each of those A cells is Nothing.
        Dim rowMax As Integer = Math.Max(csvA.GetRowCount, csvB.GetRowCount) - 1
        For row As Integer = 0 To rowMax
            dgvSet.AddRow()
            Dim la As New List(Of String)
            If (csvA.GetRowCount() > row) Then
                la = csvA.GetRow(row)

            End If

            Dim lb As New List(Of String)
            If (csvB.GetRowCount() > row) Then
                lb = csvB.GetRow(row)

            End If
            ' Columns likewise run to the wider of the two rows, and a column named by its index
            ' is added the first time a row needs it, so the column count only grows.
            Dim colMax As Integer = Math.Max(la.Count, lb.Count) - 1
            For col As Integer = 0 To colMax
                If (dgvSet.ColumnCount <= col) Then
                    dgvSet.AddColumn(col.ToString)
                End If

                Dim vala As String = Nothing
                If (la.Count > col) Then
                    vala = la(col)
                End If

                Dim valb As String = Nothing
                If (lb.Count > col) Then
                    valb = lb(col)
                End If

                dgvSet.SetCell(row, col, vala, valb)

            Next

        Next

        ' Row headers are set once, after all rows exist.
        dgvSet.SetRowHeader()

    End Sub

    ''' <summary>単体ビューへのデータ取込</summary> 
    Private Shared Sub viewCsv(ByRef csv As FormDfCSVData, ByRef dgv As DataGridView)
        ' Fills a single grid: each CSV row becomes a grid row with its values written left to
        ' right, and columns named 0, 1, 2 and so on are added as longer rows appear.
        dgv.Rows.Clear()
        dgv.Columns.Add("0", "0")

        ' Because the parameter is ByRef, the caller's variable also ends up holding the
        ' placeholder.
        If (IsNothing(csv)) Then
            csv = New FormDfCSVData("$No Data$")
        End If

        'データセット
        For rowIdx As Integer = 0 To csv.GetRowCount - 1
            Dim li As List(Of String) = csv.GetRow(rowIdx)
            dgv.Rows.Add()

            Dim colIdx As Integer = 0
            For Each val As String In li
                If dgv.Columns.Count <= colIdx Then
                    Dim colName As String = colIdx.ToString
                    dgv.Columns.Add(colName, colName)
                End If
                dgv.Rows(rowIdx).Cells(colIdx).Value = val
                colIdx += 1
            Next

        Next

        'ヘッダー設定
        For rowIdx As Integer = 0 To dgv.Rows.Count - 1
            ' Headers show the zero-based row index, and the header column is then widened to fit
            ' the longest one.
            dgv.Rows(rowIdx).HeaderCell.Value = rowIdx.ToString
        Next

        dgv.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

    End Sub

    ''' <summary>差分統合ビューへのデータ取込</summary> 
    Private Shared Sub viewCsvMerge(ByRef csvMain As FormDfCSVData, ByRef csvSub As FormDfCSVData, ByRef dgv As DataGridView)
        ' Fills one grid from two files, showing the main value in each cell and marking the cells
        ' where the other file differs.
        dgv.Rows.Clear()
        dgv.Columns.Add("0", "0")

        If (IsNothing(csvMain)) Then
            csvMain = New FormDfCSVData("$No Data$")
        End If
        If (IsNothing(csvSub)) Then
            csvSub = New FormDfCSVData("$No Data$")
        End If

        ' As in ResetView, rows and columns run to the longer and wider of the two files, and the
        ' side that runs out yields Nothing.
        Dim rowMax As Integer = Math.Max(csvMain.GetRowCount, csvSub.GetRowCount) - 1
        For row As Integer = 0 To rowMax
            dgv.Rows.Add()
            Dim l_main As New List(Of String)
            If (csvMain.GetRowCount > row) Then
                l_main = csvMain.GetRow(row)
            End If
            Dim l_sub As New List(Of String)
            If (csvSub.GetRowCount > row) Then
                l_sub = csvSub.GetRow(row)
            End If

            Dim colMax As Integer = Math.Max(l_main.Count, l_sub.Count) - 1
            For col As Integer = 0 To colMax
                If (dgv.Columns.Count <= col) Then
                    Dim colName As String = col.ToString
                    dgv.Columns.Add(colName, colName)
                End If

                Dim valMain As String = Nothing
                If (l_main.Count > col) Then
                    valMain = l_main(col)
                End If

                Dim valSub As String = Nothing
                If (l_sub.Count > col) Then
                    valSub = l_sub(col)
                End If

                ' A cell missing from the main file shows "$no data$", turns hot pink and adds the
                ' other file's value after an arrow on a new line.
                If (IsNothing(valMain)) Then
                    dgv.Rows(row).Cells(col).Value = "$no data$"
                    dgv.Rows(row).Cells(col).Style.BackColor = Color.HotPink
                    dgv.Rows(row).Cells(col).Value &= vbCrLf & "⇒" & valSub

                Else
                    dgv.Rows(row).Cells(col).Value = valMain
                    ' For example, main "10" and sub "12" give a pink cell reading 10, a new line,
                    ' then ⇒12. A main value with no sub value counts as different, since
                    ' Equals(Nothing) is false, and gets a bare arrow.
                    If Not (valMain.Equals(valSub)) Then
                        dgv.Rows(row).Cells(col).Style.BackColor = Color.HotPink
                        dgv.Rows(row).Cells(col).Value &= vbCrLf & "⇒" & valSub

                    End If

                End If
            Next

        Next

        'ヘッダー設定
        For rowIdx As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(rowIdx).HeaderCell.Value = rowIdx.ToString
        Next

        dgv.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
    End Sub

    ''' <summary>ダミー行挿入イベント</summary> 
    Private Sub ToolStripMenuItemAddDummyRows_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItemAddDummyRows.Click
        ' SourceControl is the grid the context menu was opened on.
        Dim dgv As DataGridView = Me.ContextMenuStripCellEdit.SourceControl
        Dim rowFirst As Integer = -1
        Dim rowEnd As Integer = -1
        ' Only the lowest and highest selected indexes are kept, so selecting rows 2 and 5 acts on
        ' rows 2, 3, 4 and 5, including the unselected rows between them.
        For Each r As DataGridViewRow In dgv.SelectedRows
            If rowFirst = -1 Then
                rowFirst = r.Index

            Else
                rowFirst = Math.Min(rowFirst, r.Index)

            End If

            If rowEnd = -1 Then
                rowEnd = r.Index

            Else
                rowEnd = Math.Max(rowEnd, r.Index)

            End If

        Next

        ' Nothing happens unless at least one row is selected.
        If rowFirst >= 0 Then
            If zenviTor.NSUtils.MsgConfirm(rowFirst & "～" & rowEnd & "に行を追加しますか？") Then
                Dim csv As FormDfCSVData

                ' Only grids A and B can be edited this way; opening the menu on any other control
                ' ends in an exception.
                If dgv Is Me.DGVA Then
                    csv = Me._aCSV

                ElseIf dgv Is Me.DGVB Then
                    csv = Me._bCSV

                Else
                    Throw New Exception

                End If

                ' Indexes are passed in ascending order from rowFirst to rowEnd, one call per row.
                ' Without a loaded file csv is Nothing and no row is added.
                For i As Integer = rowFirst To rowEnd
                    csv?.AddDummyRow(i)

                Next
            End If

            ' The grids are redrawn even when the confirmation is declined.
            Me.ResetView()

        End If

    End Sub

    ''' <summary>ダミー行削除イベント</summary> 
    Private Sub ToolStripMenuItemDeleteDummyRows_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItemDeleteDummyRows.Click
        Dim dgv As DataGridView = Me.ContextMenuStripCellEdit.SourceControl
        Dim rowFirst As Integer = -1
        Dim rowEnd As Integer = -1
        For Each r As DataGridViewRow In dgv.SelectedRows
            If rowFirst = -1 Then
                rowFirst = r.Index

            Else
                rowFirst = Math.Min(rowFirst, r.Index)

            End If

            If rowEnd = -1 Then
                rowEnd = r.Index

            Else
                rowEnd = Math.Max(rowEnd, r.Index)

            End If

        Next

        ' Same range rule as for adding, but no confirmation is asked.
        If rowFirst >= 0 Then
            Dim csv As FormDfCSVData

            If dgv Is Me.DGVA Then
                csv = Me._aCSV

            ElseIf dgv Is Me.DGVB Then
                csv = Me._bCSV

            Else
                Throw New Exception

            End If

            For i As Integer = rowFirst To rowEnd
                ' Rows are visited in ascending order, and a file that is not loaded is skipped
                ' through the null-conditional call.
                csv?.DelDummyRow(i)

            Next
            ' Redraw so the grids show the changed data.
            Me.ResetView()

        End If
    End Sub

    Private Sub ContextMenuStripCellEdit_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripCellEdit.Opening
    End Sub

    Private Sub TextBoxCsvA_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxCsvA.TextChanged

    End Sub

End Class
