' Compares the files of two directories chosen on the form and shows the differences in a tree.
' Files are paired by exact name. CSV files are compared cell by cell, with the replacement rules
' from the grid applied to the B side and with cells that contain the keyword tallied. Other files
' are compared by size only. Directories, rules and keyword are loaded from ATConfig when the form
' loads and written back when it closes. The context menu works on nodes that execute has built:
' it copies a node's text or opens ATCsvDfForm for a CSV node.
Option Explicit On
Imports zenviTor
Imports System.IO
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' 統合ファイル(テーブル結合した結果)をdfするためのフォーム
''' </summary>
''' <remarks></remarks>
Public Class ATIntegrationDfForm

    ''' <summary>
    ''' フォームロード
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub ATIntegrationDfForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Saved settings are restored first; a saved directory that no longer exists leaves its
        ' text box unchanged rather than showing a stale path.
        Dim bkupDirA As String = ATConfig.getInstance().DfDirA
        Dim bkupDirB As String = ATConfig.getInstance().DfDirB
        Dim bkupKeywords As String = ATConfig.getInstance().CollectionKeyword

        If System.IO.Directory.Exists(bkupDirA) Then
            TextBoxDirA.Text = bkupDirA
        End If
        If System.IO.Directory.Exists(bkupDirB) Then
            TextBoxDirB.Text = bkupDirB
        End If
        Me.DataGVCondition.Rows.Clear()
        Dim listA As List(Of String) = ATConfig.getInstance().DefReplaceListValA
        Dim listB As List(Of String) = ATConfig.getInstance().DefReplaceListValB
        ' Rows are built by index over listA, so listB must hold at least as many entries;
        ' Form_Closing always saves the two lists with equal lengths.
        For idx As Integer = 0 To listA.Count - 1
            Me.DataGVCondition.Rows.Add(New String() {listA(idx), listB(idx)})
        Next
        Me.TextBoxCollectionKeyword.Text = bkupKeywords
    End Sub

    ''' <summary>
    ''' フォームクロージング
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' Every setting is copied into ATConfig before the single Save call, so one write persists
        ' all of them.
        ATConfig.getInstance().DfDirA = TextBoxDirA.Text
        ATConfig.getInstance().DfDirB = TextBoxDirB.Text
        Dim listB As List(Of String) = New List(Of String)
        Dim listA As List(Of String) = New List(Of String)
        ' Every grid row but the empty new row is saved in order, and the A and B lists stay the
        ' same length.
        For Each data As DataGridViewRow In DataGVCondition.Rows
            If data.IsNewRow Then Continue For
            listA.Add(CStr(data.Cells("ValA").Value))
            listB.Add(CStr(data.Cells("ValB").Value))
        Next
        ATConfig.getInstance().DefReplaceListValA = listA
        ATConfig.getInstance().DefReplaceListValB = listB
        ATConfig.getInstance().CollectionKeyword = Me.TextBoxCollectionKeyword.Text
        ATConfig.getInstance().Save()
    End Sub

    ''' <summary>
    ''' TextBoxDirA_DragEnter
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub TextBoxDirA_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBoxDirA.DragEnter
        ' The Copy effect is granted only for file drops; any other data keeps the default effect,
        ' and the box refuses the drop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' TextBoxDirA_DragDrop
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub TextBoxDirA_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBoxDirA.DragDrop
        ' Only the first dropped path is used, even when several items are dropped; execute checks
        ' later whether it is an existing directory.
        TextBoxDirA.Text = CStr(e.Data.GetData(DataFormats.FileDrop)(0))
        NSToastDialog.ShowTemporary(">> " & TextBoxDirA.Text)
    End Sub

    ''' <summary>
    ''' TextBoxDirB_DragEnter
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub TextBoxDirB_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBoxDirB.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' TextBoxDirB_DragDrop
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub TextBoxDirB_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBoxDirB.DragDrop
        TextBoxDirB.Text = CStr(e.Data.GetData(DataFormats.FileDrop)(0))
        NSToastDialog.ShowTemporary(">> " & TextBoxDirB.Text)
    End Sub

    ''' <summary>
    ''' ButtonDF_Click
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub ButtonDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDF.Click
        ' The run uses the directory text as it stands at click time, so typed or dropped paths
        ' need no separate confirmation.
        Me.execute()
    End Sub

    ''' <summary>
    ''' ContextMenuStripTree_Opening
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub ContextMenuStripTree_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripTree.Opening
        ' With no selected node the menu keeps whatever enabled state it had from the last
        ' opening.
        If IsNothing(Me.TreeViewResult.SelectedNode) Then
            ' 選択なし
            Return
        End If
        Me.ToolStripMenuItemCSVDf.Enabled = True
        Dim nodeText As String = Me.TreeViewResult.SelectedNode.Text
        ' The match is case-insensitive on the extension, so "ﾌｧｲﾙ名[data.Csv] " enables the CSV
        ' comparison as well.
        If nodeText.StartsWith("ﾌｧｲﾙ名[") AndAlso nodeText.ToUpper.IndexOf(".CSV]") <> -1 Then
            ' CSVだったらCSV差異比較を有効に
            Me.ToolStripMenuItemCSVDf.Enabled = True
        Else
            ' 無効に
            Me.ToolStripMenuItemCSVDf.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' クリップボードにコピー
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub ToolStripMenuItemClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemClip.Click
        If IsNothing(Me.TreeViewResult.SelectedNode) Then
            ' 選択なし
            Return
        End If

        ' Copies the node text exactly as displayed, including any prefix and suffix that execute
        ' added.
        Clipboard.SetDataObject(Me.TreeViewResult.SelectedNode.Text)
        zenviTor.NSToastDialog.ShowTemporary("Copy>> " & Me.TreeViewResult.SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' CSV比較
    ''' </summary>
    ''' <param name="sender">-</param>
    ''' <param name="e">-</param>
    ''' <remarks></remarks>
    Private Sub ToolStripMenuItemCSV比較_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemCSVDf.Click
        If IsNothing(Me.TreeViewResult.SelectedNode) Then
            ' 選択なし
            Return
        End If
        Dim treeViewText As String = Me.TreeViewResult.SelectedNode.Text
        ' Assumes the root-node text built in execute: a 6-character prefix "ﾌｧｲﾙ名[", the name,
        ' then "] ". For example, "ﾌｧｲﾙ名[a.csv] " has length 13, and Substring(6, 5) gives
        ' "a.csv".
        Dim fileName As String = treeViewText.Substring(6, treeViewText.Length - 8)
        ' Both paths come from the text boxes as they read now, so editing a directory after a run
        ' points the CSV view at the new directories. The form is shown modelessly.
        Dim csvDf = New ATCsvDfForm(IO.Path.Combine(Me.TextBoxDirA.Text, fileName), IO.Path.Combine(Me.TextBoxDirB.Text, fileName))
        csvDf.Show()
    End Sub

    ''' <summary>
    ''' 比較実行
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub execute()
        ' The old result is cleared before validation, so a failed run leaves an empty tree.
        Me.TreeViewResult.Nodes.Clear()
        Dim adirStr As String = TextBoxDirA.Text
        Dim bdirStr As String = TextBoxDirB.Text

        ' Both directories must exist; if either is missing, nothing is compared.
        If Not Directory.Exists(adirStr) OrElse Not Directory.Exists(bdirStr) Then
            NSUtils.MsgErr("存在しないディレクトリです。")
            Return
        End If

        Dim adir As DirectoryInfo = New DirectoryInfo(adirStr)
        Dim bdir As DirectoryInfo = New DirectoryInfo(bdirStr)
        ' GetFiles lists only the top level, so files in subdirectories are neither paired nor
        ' reported.
        Dim afiles As FileInfo() = adir.GetFiles()
        Dim bfiles As FileInfo() = bdir.GetFiles()
        Dim reportNoMatchError As New TreeNode("【ERROR】比較対象該当なし")
        ' Files that find no partner are written into reportNoMatchError here; only pairs that
        ' share a name reach the loop below.
        Dim pairsAB As List(Of FileInfo()) = CreatePairs(reportNoMatchError, afiles, bfiles)

        ' ツリーノードのレポートを作る
        ' 比較対象が見つからなかったレポート
        ' 比較対象なし(@ノード)
        ' A側ファイル(ndoe(ファイル名)-node(A側有-ファイル名のテキスト))
        ' B側ファイル(ndoe(ファイル名)-node(B側がなかった-の固定テキスト))

        ' サイズが違うファイルのレポート
        ' サイズ不一致(@ノード)
        ' A側ファイル(ndoe(ファイル名)-node(A側のバイト数)-node(B側のバイト数))
        ' B側ファイル(ndoe(ファイル名)-node(A側のバイト数)-node(B側のバイト数))
        Dim reportSizeMissMatchError As New TreeNode("【ERROR】サイズ不一致")

        ' コンテンツが違うファイルのレポート
        ' コンテンツ不一致(@ノード)
        ' A側ファイル(ndoe(ファイル名)-node[１つめのノード(A側**行**列の値-B側**行**列の値)]-node[２つめ以降のノード(A側**行**列の値-B側**行**列の値)]-node・・・)
        ' A側ファイル(ndoe(ファイル名)-node[１つめのノード(A側**行**列の値-B側**行**列の値)]-node[２つめ以降のノード(A側**行**列の値-B側**行**列の値)]-node・・・)
        ' B側ファイル(ndoe(ファイル名)-node[１つめのノード(A側**行**列の値-B側**行**列の値)]-node[２つめ以降のノード(A側**行**列の値-B側**行**列の値)]-node・・・)
        ' B側ファイル(ndoe(ファイル名)-node[１つめのノード(A側**行**列の値-B側**行**列の値)]-node[２つめ以降のノード(A側**行**列の値-B側**行**列の値)]-node・・・)
        Dim reportDfMissMatchError As New TreeNode("【ERROR】コンテンツ不一致")

        ' AB側で違わなかったファイルのレポート
        ' サイズ、コンテンツ一致(@ノード)
        ' A側ファイル(ndoe(ファイル名))
        ' B側ファイル(ndoe(ファイル名))
        Dim reportEqualsButInfo As New TreeNode("【INFO】サイズ、コンテンツ一致")

        ' 集計キーワードのレポート
        ' 集計ｷｰﾜｰﾄﾞ(@ノード)
        ' 集計キーワード(node(ファイル名とA側の値とB側の値の組み)
        Dim reportCollection As New TreeNode("【INFO】キーワード集計")
        Dim keywordMap As New NSMap
        Dim keywordText As String = Nothing
        ' A blank or whitespace-only keyword leaves keywordText as Nothing, which turns off
        ' tallying in DfCSV. Otherwise the keyword itself becomes the first child of the tally
        ' node and is included in its count.
        If String.IsNullOrWhiteSpace(Me.TextBoxCollectionKeyword.Text) = False Then
            keywordText = Me.TextBoxCollectionKeyword.Text
            reportCollection.Nodes.Add(New TreeNode(keywordText))
        End If

        For Each pair As FileInfo() In pairsAB
            Dim aFile As FileInfo = pair(0)
            Dim bFile As FileInfo = pair(1)

            Dim exist = False
            Dim aExtension = ""
            If Not aFile.Extension Is Nothing Then aExtension = aFile.Extension
            Dim rootNode As New TreeNode("ﾌｧｲﾙ名[" & aFile.Name & "] ")
            ' The extension test ignores case, so ".csv" and ".CSV" both take the cell-by-cell
            ' path.
            If ".CSV".Equals(aExtension.ToUpper()) Then
                ' CSVだったら特有の比較を行う
                Dim dfReports As List(Of TreeNode) = DfCSV(reportDfMissMatchError, keywordMap, keywordText, aFile, bFile)
                If dfReports.Count = 0 Then
                    ' 違わなかった
                Else
                    exist = True

                    For Each node As TreeNode In dfReports
                        rootNode.Nodes.Add(node)
                    Next

                    ' ルートノードをもっとも大きいレポートへ追加
                    reportDfMissMatchError.Nodes.Add(rootNode)
                End If
            Else
                ' 通常のバイナリファイル
                Dim size As Integer = CInt(Math.Abs(aFile.Length - bFile.Length))
                ' Non-CSV files are judged by length alone, so two files of equal size but
                ' different content end up in the equal report. The difference is converted with
                ' CInt, which throws once it exceeds Integer.MaxValue bytes. For example, 120 and
                ' 100 bytes give the text "ﾌｧｲﾙ名[x.bin] 20バイト異なる".
                If size <> 0 Then
                    ' サイズが違う
                    exist = True
                    rootNode.Text &= size & "バイト異なる"
                    rootNode.Nodes.Add(New TreeNode("A側：" & aFile.Length))
                    rootNode.Nodes.Add(New TreeNode("B側：" & bFile.Length))

                    ' ルートノードをもっとも大きいレポートへ追加
                    reportSizeMissMatchError.Nodes.Add(rootNode)
                End If
            End If

            ' Each pair lands in exactly one report: CSV mismatch, size mismatch, or equal.
            If exist = False Then
                reportEqualsButInfo.Nodes.Add(rootNode)
            End If

        Next

        ' 集計キーワードを元に集計
        For Each key As Object In keywordMap.KeySet()
            Dim kwNode As New TreeNode(key)
            ' A file name is added once for each matching cell, so the same name can appear
            ' several times under one combination.
            Dim list As List(Of String) = keywordMap.GetStringList(key)
            For Each filename As String In list
                kwNode.Nodes.Add(filename)
            Next
            reportCollection.Nodes.Add(kwNode)
        Next

        ' The counts are appended only after every child has been added. The tally count includes
        ' the keyword node, so a keyword with two combinations shows "(3)".
        reportNoMatchError.Text &= "(" & reportNoMatchError.Nodes.Count & ")"
        reportSizeMissMatchError.Text &= "(" & reportSizeMissMatchError.Nodes.Count & ")"
        reportDfMissMatchError.Text &= "(" & reportDfMissMatchError.Nodes.Count & ")"
        reportCollection.Text &= "(" & reportCollection.Nodes.Count & ")"
        reportEqualsButInfo.Text &= "(" & reportEqualsButInfo.Nodes.Count & ")"

        ' 結果レポート生成
        Dim result As TreeNode = New TreeNode("A側" & afiles.Length & "個とB側" & bfiles.Length & "個の比較結果")
        ' The heading counts every file in each directory, not just the paired ones.
        Me.TreeViewResult.Nodes.Add(result)
        result.Nodes.Add(reportNoMatchError)
        result.Nodes.Add(reportSizeMissMatchError)
        result.Nodes.Add(reportDfMissMatchError)
        result.Nodes.Add(reportCollection)
        result.Nodes.Add(reportEqualsButInfo)

    End Sub

    ''' <summary>
    ''' A側、B側のペアを作る
    ''' </summary>
    ''' <param name="notFoundError">ペアにならなかったFileInfoを詰めるツリーノード</param>
    ''' <param name="aFiles">A側FileInfo</param>
    ''' <param name="bFiles">B側FileInfo</param>
    ''' <returns>ペアにできたFileInfoのリスト</returns>
    ''' <remarks></remarks>
    Private Shared Function CreatePairs(ByRef notFoundError As TreeNode, ByRef aFiles As FileInfo(), ByRef bFiles As FileInfo()) As List(Of FileInfo())
        ' Pairs files whose names are equal under case-sensitive ordinal comparison by checking
        ' every A file against every B file. The remaining files become "no counterpart" nodes,
        ' all unmatched A files first and then all unmatched B files.
        Dim pairsAB As List(Of FileInfo()) = New List(Of FileInfo())
        Dim pairedANames As List(Of String) = New List(Of String)
        Dim pairedBNames As List(Of String) = New List(Of String)

        ' ペアになるA側とB側を調べる
        For Each aFile As FileInfo In aFiles
            For Each bFile As FileInfo In bFiles
                ' String.Equals is case-sensitive, so "A.csv" and "a.csv" do not pair and each is
                ' reported as having no counterpart.
                If Not aFile.Name.Equals(bFile.Name) Then
                    Continue For
                End If
                pairedANames.Add(aFile.Name)
                pairedBNames.Add(bFile.Name)
                Dim pair As FileInfo() = New FileInfo() {aFile, bFile}
                pairsAB.Add(pair)
            Next
        Next

        ' ペアにならないA側をツリーノードへ[ファイル名]で比較対象なしとしてツリーノードへ
        For Each aFile As FileInfo In aFiles
            ' Membership is checked by name, so any A file that was paired at least once is left
            ' out of the report.
            If pairedANames.Contains(aFile.Name) Then
                Continue For
            End If
            Dim unmatchedNode As New TreeNode("ﾌｧｲﾙ名[" & aFile.Name & "] で比較対象なし")
            unmatchedNode.Nodes.Add(New TreeNode("A側のﾊﾞｲﾄ数[" & aFile.Length & "]"))
            unmatchedNode.Nodes.Add(New TreeNode("B側のﾌｧｲﾙがありません。"))
            notFoundError.Nodes.Add(unmatchedNode)
        Next

        ' ペアにならないB側をツリーノードへ[ファイル名]で比較対象なしとしてツリーノードへ
        For Each bFile As FileInfo In bFiles
            ' The B-side nodes list the missing A file first and B's size second, matching the
            ' order used for the A side.
            If pairedBNames.Contains(bFile.Name) Then
                Continue For
            End If
            Dim unmatchedNode As New TreeNode("ﾌｧｲﾙ名[" & bFile.Name & "] で比較対象なし")
            unmatchedNode.Nodes.Add(New TreeNode("A側のﾌｧｲﾙがありません。"))
            unmatchedNode.Nodes.Add(New TreeNode("B側のﾊﾞｲﾄ数[" & bFile.Length & "]"))
            notFoundError.Nodes.Add(unmatchedNode)
        Next

        Return pairsAB
    End Function

    ''' <summary>
    ''' CSVファイルのdfをする
    ''' </summary>
    ''' <param name="reportMissMatchError"></param>
    ''' <param name="keywordMap">キーワードマップ</param>
    ''' <param name="keywordText">対象キーワード</param>
    ''' <param name="afile">A側FileInfo</param>
    ''' <param name="bfile">B側FileInfo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DfCSV(ByRef reportMissMatchError As TreeNode, ByRef keywordMap As NSMap, ByRef keywordText As String, ByRef afile As FileInfo, ByRef bfile As FileInfo) As List(Of TreeNode)
        Dim csvA As NSCSV
        ' Both files are decoded as UTF-8 whatever their actual encoding.
        Dim aText As String = NSUtils.ReadText(afile.FullName, Encoding.GetEncoding("UTF-8"))
        Dim csvB As NSCSV
        Dim bText As String = NSUtils.ReadText(bfile.FullName, Encoding.GetEncoding("UTF-8"))

        Try
            csvA = New NSCSV(aText)
        Catch ex As NSCSV.IllegalFormatException
            ' If parsing fails, a CSV built from the placeholder text "$変換失敗" replaces the file,
            ' so the run continues and the failure appears as cell differences.
            csvA = New NSCSV("$変換失敗")
        End Try

        Try
            csvB = New NSCSV(bText)
        Catch ex As NSCSV.IllegalFormatException
            csvB = New NSCSV("$変換失敗")
        End Try


        ' コメント行に含まれる列ヘッダ表記を取得
        Dim columnHeaders As List(Of String) = Nothing

        ' The first row of A that has two or more cells supplies the column labels. If no such row
        ' exists, the labels stay Nothing and the reports show empty parentheses.
        For Each comment As List(Of String) In csvA.GetRows()
            If comment.Count >= 2 Then
                columnHeaders = comment
                Exit For
            End If
        Next

        Dim reports As List(Of TreeNode) = New List(Of TreeNode)
        ' The loop covers the longer of the two files. If both have zero rows, maxRow is -1, the
        ' loop does not run, and the empty result counts as equal.
        Dim maxRow As Integer = Math.Max(csvA.GetRowCount() - 1, csvB.GetRowCount() - 1)

        ' 各列を比較
        For lineIndex As Integer = 0 To maxRow

            Dim rowA As List(Of String) = New List(Of String)
            ' A row that exists on only one side is compared against an empty row, so each of its
            ' cells meets the "$列データなし" placeholder.
            If lineIndex <= csvA.GetRowCount() - 1 Then
                rowA = csvA.GetRow(lineIndex)
            End If
            Dim rowB As List(Of String) = New List(Of String)
            If lineIndex <= csvB.GetRowCount() - 1 Then
                rowB = csvB.GetRow(lineIndex)
            End If

            ' Columns likewise run to the longer row. If A's row has 3 cells and B's has 2, column
            ' 2 compares A's value with "$列データなし".
            Dim maxColumn As Integer = Math.Max(rowA.Count - 1, rowB.Count - 1)
            Dim columnErrors As List(Of TreeNode) = New List(Of TreeNode)
            For columnIndex As Integer = 0 To maxColumn
                Dim aVal = "$列データなし"
                If columnIndex <= rowA.Count - 1 Then
                    aVal = rowA(columnIndex)
                End If
                Dim bVal = "$列データなし"
                If columnIndex <= rowB.Count - 1 Then
                    bVal = rowB(columnIndex)
                End If

                For Each row As DataGridViewRow In DataGVCondition.Rows
                    ' Replacement rules rewrite only the B value, mapping a ValB spelling to the
                    ' ValA spelling before comparing. Rules run in grid order, so a later rule can
                    ' rewrite the output of an earlier one. A rule whose ValB cell is empty
                    ' (Nothing) never matches; an empty ValA cell gives empty text.
                    If bVal.Equals(row.Cells("ValB").Value) Then
                        bVal = If(CType(row.Cells("ValA").Value, String), "")
                    End If
                Next

                ' キーワードを集計
                Dim containKeyword As Boolean = False
                ' Only the A value is searched for the keyword, using case-sensitive IndexOf. The
                ' map key pairs that A value with the B value after replacement, so identical
                ' combinations from any file share one entry.
                If Not IsNothing(keywordText) AndAlso aVal.IndexOf(keywordText) <> -1 Then
                    containKeyword = True
                    ' The map lives for the whole run, so names from different files accumulate
                    ' under the same combination.
                    If Not keywordMap.ContainsKey("A:" & aVal & " B:" & bVal) Then
                        Dim list As List(Of String) = New List(Of String)
                        list.Add(afile.Name)
                        keywordMap.Put("A:" & aVal & " B:" & bVal, list)
                    Else
                        keywordMap.GetStringList("A:" & aVal & " B:" & bVal).Add(afile.Name)
                    End If
                End If

                ' When the checkbox is set, a cell that contains the keyword is tallied but never
                ' reported as a difference.
                If containKeyword AndAlso CheckBoxKeywordNoDf.Checked Then
                    Continue For
                End If


                ' Values are compared exactly after replacement; any change in case or whitespace
                ' counts as a mismatch.
                If Not aVal.Equals(bVal) Then
                    ' 違っていたら文字列をレポート
                    Dim comment = ""
                    ' A column beyond the label row gets an empty label instead of an error.
                    If Not columnHeaders Is Nothing AndAlso columnHeaders.Count > columnIndex Then
                        comment = columnHeaders(columnIndex)
                    End If
                    Dim report As TreeNode = New TreeNode("列ｲﾝﾃﾞｯｸｽ[" & columnIndex & "](" & comment & ") で不一致")
                    report.Nodes.Add(New TreeNode("A側の値[" & aVal & "]"))
                    report.Nodes.Add(New TreeNode("B側の値[" & bVal & "]"))
                    columnErrors.Add(report)
                End If
            Next

            If columnErrors.Count > 0 Then
                ' The row index is zero-based. The heading shows A's cells, so a row that exists
                ' only in B shows "[]".
                Dim lineError As TreeNode = New TreeNode("行ｲﾝﾃﾞｯｸｽ[" & lineIndex & "] " & ToDebugString(rowA))

                For Each err As TreeNode In columnErrors
                    lineError.Nodes.Add(err)
                Next
                reports.Add(lineError)
            End If


        Next

        ' An empty list means no reportable difference was found; execute then files the pair as
        ' equal.
        Return reports
    End Function

    ''' <summary>
    ''' Joins the cells with ", " inside brackets, so ["x","y"] gives "[x, y]" and an empty list
    ''' gives "[]".
    ''' </summary>
    Private Shared Function ToDebugString(list As List(Of String)) As String
        Dim sb As New StringBuilder()
        Dim first As Boolean = True
        For Each str As String In list
            If Not first Then
                sb.Append(", ")
            End If
            first = False
            sb.Append(str)
        Next
        sb.Insert(0, "[")
        sb.Append("]")
        Return sb.ToString
    End Function

End Class
