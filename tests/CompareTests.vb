' xUnit tests for the CSV comparison form, the folder comparison form and the private ATDevSupport
' routines PreImport and Exec, the latter two called through reflection. Each test writes its own
' files under a temporary folder with Put. Grid and Dump turn grids and trees into strings, so
' results are compared as text. The constructor resets the shared ATConfig singleton and Dispose
' deletes its XML file, because the forms carry paths and rules between instances through it.
Imports System.Reflection
Imports telvaTo

Public Class CompareTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly _dir As String = TempDir()

    ''' <summary>The compare forms load and save the shared ATConfig; every test starts from empty values.</summary>
    Public Sub New()
        ' getInstance returns the one cached instance shared by all tests, so its fields are reset
        ' in place.
        Dim c As ATConfig = ATConfig.getInstance()
        c.DfCSVfileA = ""
        c.DfCSVfileB = ""
        c.DfDirA = ""
        c.DfDirB = ""
        c.CollectionKeyword = ""
        c.DefReplaceListValA = New List(Of String)
        c.DefReplaceListValB = New List(Of String)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the file that ATConfig.Save writes beside the executable, using the same path.
        IO.File.Delete(IO.Path.Combine(Application.StartupPath, "ATConfig.xml"))
    End Sub

    Private Function Put(name As String, text As String) As String
        ' name may hold subfolders such as 'A/x.txt'; the parent folder is created first.
        Dim path As String = IO.Path.Combine(_dir, name)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        IO.File.WriteAllText(path, text)
        Return path
    End Function

    ''' <summary>Rows joined by "/", cells by ","; a HotPink cell starts with "*".</summary>
    Private Shared Function Grid(g As DataGridView) As String
        ' The new-row placeholder is skipped, and an empty cell gives ''. Example: cells '1' and a
        ' pink '2' give '1,*2'.
        Return String.Join("/", g.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(
            Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell)().Select(
                Function(c) If(c.Style.BackColor = Drawing.Color.HotPink, "*", "") & CStr(c.Value)))))
    End Function

    ''' <summary>A node's text followed by its children in braces, sorted (the file order of a folder is not fixed).</summary>
    Private Shared Function Dump(n As TreeNode) As String
        ' A leaf is just its text. Children are joined with ';' in ordinal order, as in
        ' 'u{a.txt;b.txt}'.
        If n.Nodes.Count = 0 Then Return n.Text
        Return n.Text & "{" & String.Join(";", n.Nodes.Cast(Of TreeNode)().Select(AddressOf Dump).OrderBy(Function(s) s, StringComparer.Ordinal)) & "}"
    End Function

    Private Shared Function ShowCsv(a As String, b As String) As ATCsvDfForm
        Return Ui(Function()
                      Dim f As New ATCsvDfForm()
                      f.Show()
                      ' SetPath comes after Show, so it replaces any paths the form restores when
                      ' it is shown.
                      f.SetPath(a, b)
                      Return f
                  End Function)
    End Function

    Private Shared Function ShowDf(a As String, b As String) As ATIntegrationDfForm
        Return Ui(Function()
                      Dim f As New ATIntegrationDfForm()
                      f.Show()
                      f.TextBoxDirA.Text = a
                      f.TextBoxDirB.Text = b
                      Return f
                  End Function)
    End Function

    ''' <summary>Clicks DF; returns the result title, then the five reports dumped.</summary>
    Private Shared Function Df(f As ATIntegrationDfForm) As String()
        Return Ui(Function()
                      f.ButtonDF.PerformClick()
                      Dim root As TreeNode = f.TreeViewResult.Nodes(0)
                      ' Index 0 is the summary title and 1 to 5 are the reports; the tests below
                      ' read the content, keyword and equal reports as r(3), r(4) and r(5).
                      Return {root.Text}.Concat(root.Nodes.Cast(Of TreeNode)().Select(AddressOf Dump)).ToArray()
                  End Function)
    End Function

    Private Shared Function PreImport(destRoot As String, id As String, otherRoot As String, herePath As String) As String
        ' PreImport is private and shared, so it is reached through reflection with its four
        ' arguments in order.
        Dim m As MethodInfo = GetType(ATDevSupport).GetMethod("PreImport", BindingFlags.NonPublic Or BindingFlags.Static)
        Return Dump(DirectCast(m.Invoke(Nothing, {destRoot, id, otherRoot, herePath}), TreeNode))
    End Function

    Private Shared Function Changed(otherFile As String) As String
        ' Expected text for a changed file: its last write time and byte length on the other side.
        Return "他環境:" & CStr(IO.File.GetLastWriteTime(otherFile)) & "-" & New IO.FileInfo(otherFile).Length & "[Byte]"
    End Function

    <Fact>
    Public Sub CsvFormShowsBothFilesAndMarksTheirDifferences()
        ' A has an extra row 'x' that B lacks, and the second data cell differs.
        Dim a As String = Put("a.csv", "h1,h2" & vbCrLf & "1,2" & vbCrLf & "x")
        Dim f As ATCsvDfForm = ShowCsv(a, Put("b.csv", "h1,h2" & vbCrLf & "1,3"))
        Try
            ' Differing cells are pink. The missing row shows as $nothing$ in B, and the merged
            ' grid puts the B value after ⇒ on a new line.
            Assert.Equal("h1,h2/1,*2/*x,", Ui(Function() Grid(f.DGVA)))
            Assert.Equal("h1,h2/1,*3/*$nothing$,", Ui(Function() Grid(f.DGVB)))
            Assert.Equal("h1,h2/1,*2" & vbNewLine & "⇒3/*x" & vbNewLine & "⇒$nothing$,", Ui(Function() Grid(f.DGVMerge)))
            ' The window title is the A path.
            Assert.Equal(a, Ui(Function() f.Text))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub CsvFormShowsAnUnreadableFileAsFailedAndKeepsTheDataForAMissingPath()
        Dim a As String = Put("a.csv", "h1,h2" & vbCrLf & "1,2")
        ' The unclosed quote in bad.csv makes its CSV conversion fail.
        Dim f As ATCsvDfForm = ShowCsv(a, Put("bad.csv", """x"))
        Dim cell = Function(g As DataGridView, r As Integer, c As Integer) Ui(Function() CStr(g.Rows(r).Cells(c).Value))
        Try
            Assert.Equal("$CSV変換失敗$", cell(f.DGVB, 0, 0))
            Assert.Equal("h1" & vbNewLine & "⇒$CSV変換失敗$", cell(f.DGVMerge, 0, 0))

            ' Switching to two missing files keeps the grids and title that were loaded before.
            UiDo(Sub() f.SetPath(IO.Path.Combine(_dir, "none1.csv"), IO.Path.Combine(_dir, "none2.csv")))
            Assert.Equal(2, Ui(Function() f.DGVA.ColumnCount))
            Assert.Equal("h1", cell(f.DGVA, 0, 0))
            Assert.Equal("2", cell(f.DGVA, 1, 1))
            Assert.Equal("$CSV変換失敗$", cell(f.DGVB, 0, 0))
            Assert.Equal(a, Ui(Function() f.Text))
        Finally
            UiDo(Sub() f.Close())
        End Try

        ' Without a file the grid shows a placeholder row, on which the dummy row menu does nothing.
        f = ShowCsv(IO.Path.Combine(_dir, "none1.csv"), IO.Path.Combine(_dir, "none2.csv"))
        Try
            UiDo(Sub() f.ButtonSwitchMode.PerformClick())
            ' A real right-button press and release 5 pixels inside cell (0,0) opens the context
            ' menu; the test waits until the menu is visible before using its item.
            WinApiTests.Click(Ui(Function() f.DGVA.PointToScreen(f.DGVA.GetCellDisplayRectangle(0, 0, False).Location + New Drawing.Size(5, 5))),
                              ATCmdRunner.MOUSEEVENTF_RIGHTDOWN, ATCmdRunner.MOUSEEVENTF_RIGHTUP)
            WaitUntil(Function() Ui(Function() f.ContextMenuStripCellEdit.Visible))
            UiDo(Sub()
                     f.DGVA.Rows(0).Selected = True
                     f.ToolStripMenuItemDeleteDummyRows.PerformClick()
                 End Sub)
            ' The placeholder row is still there after the delete.
            Assert.Equal("$No Data$", cell(f.DGVA, 0, 0))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub CsvFormRestoresTheRememberedPathsThatStillExist()
        ' After the first form is closed with both paths set, B is deleted and a new form is shown
        ' without SetPath.
        Dim a As String = Put("a.csv", "h1,h2")
        Dim b As String = Put("b.csv", "h1,h2")
        Dim f As ATCsvDfForm = ShowCsv(a, b)
        UiDo(Sub() f.Close())
        IO.File.Delete(b)
        f = Ui(Function()
                   Dim g As New ATCsvDfForm()
                   g.Show()
                   Return g
               End Function)
        Try
            ' Only the path that still exists is restored and loaded; the missing one leaves an
            ' empty box and a $No Data$ grid.
            Assert.Equal(a, Ui(Function() f.TextBoxCsvA.Text))
            Assert.Equal("", Ui(Function() f.TextBoxCsvB.Text))
            Assert.Equal("h1", Ui(Function() CStr(f.DGVA.Rows(0).Cells(0).Value)))
            Assert.Equal("$No Data$", Ui(Function() CStr(f.DGVB.Rows(0).Cells(0).Value)))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub DfReportsUnmatchedResizedDifferingAndEqualFiles()
        ' Five files per side: one only in A, one only in B, one equal, one of a different size
        ' and two CSV files.
        Put("A/only_a.txt", "x")
        Put("B/only_b.txt", "yy")
        Put("A/same.txt", "abc")
        Put("B/same.txt", "abc")
        Put("A/size.txt", "abc")
        Put("B/size.txt", "abcd")
        Put("A/d.csv", "id,name" & vbCrLf & "1,x")
        Put("B/d.csv", "id,name" & vbCrLf & "1,y" & vbCrLf & "2,z")
        Put("A/eq.csv", "1,2")
        ' eq.csv differs from A only by a trailing CRLF, yet the report below lists it as equal.
        Put("B/eq.csv", "1,2" & vbCrLf)
        Dim f As ATIntegrationDfForm = ShowDf(IO.Path.Combine(_dir, "A"), IO.Path.Combine(_dir, "B"))
        Try
            ' Row 2 of d.csv exists only in B, so each of its columns is reported against $列データなし
            ' on the A side.
            Assert.Equal({
                "A側5個とB側5個の比較結果",
                "【ERROR】比較対象該当なし(2){ﾌｧｲﾙ名[only_a.txt] で比較対象なし{A側のﾊﾞｲﾄ数[1];B側のﾌｧｲﾙがありません。};" &
                    "ﾌｧｲﾙ名[only_b.txt] で比較対象なし{A側のﾌｧｲﾙがありません。;B側のﾊﾞｲﾄ数[2]}}",
                "【ERROR】サイズ不一致(1){ﾌｧｲﾙ名[size.txt] 1バイト異なる{A側：3;B側：4}}",
                "【ERROR】コンテンツ不一致(1){ﾌｧｲﾙ名[d.csv] {行ｲﾝﾃﾞｯｸｽ[1] [1, x]{列ｲﾝﾃﾞｯｸｽ[1](name) で不一致{A側の値[x];B側の値[y]}};" &
                    "行ｲﾝﾃﾞｯｸｽ[2] []{列ｲﾝﾃﾞｯｸｽ[0](id) で不一致{A側の値[$列データなし];B側の値[2]};列ｲﾝﾃﾞｯｸｽ[1](name) で不一致{A側の値[$列データなし];B側の値[z]}}}}",
                "【INFO】キーワード集計(0)",
                "【INFO】サイズ、コンテンツ一致(2){ﾌｧｲﾙ名[eq.csv] ;ﾌｧｲﾙ名[same.txt] }"}, Df(f))

            ' CSV比較 opens each selected file, also after the first one has been remembered.
            For Each name As String In {"d.csv", "eq.csv"}
                ' Each pass selects the file's node inside its report and opens the CSV
                ' comparison. Single also confirms that the form from the previous pass was
                ' closed.
                Dim csv As ATCsvDfForm = Ui(Function()
                                                f.TreeViewResult.SelectedNode = f.TreeViewResult.Nodes(0).Nodes.Cast(Of TreeNode)().
                                                    SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "ﾌｧｲﾙ名[" & name & "] ")
                                                f.ToolStripMenuItemCSVDf.PerformClick()
                                                Return Application.OpenForms.OfType(Of ATCsvDfForm)().Single()
                                            End Function)
                Assert.Equal(IO.Path.Combine(_dir, "B", name), Ui(Function() csv.TextBoxCsvB.Text))
                ' The first grid row of A must equal the first line of the A file, with no cell
                ' marked.
                Assert.Equal(IO.File.ReadAllLines(IO.Path.Combine(_dir, "A", name))(0), Ui(Function() Grid(csv.DGVA).Split("/"c)(0)))
                UiDo(Sub() csv.Close())
            Next
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub DfTalliesTheKeywordAndAcceptsReplacedAndKeywordCells()
        ' k.csv has one row in which k2 differs from x and v differs from w; the keyword k is set
        ' before the first comparison.
        Put("A/k.csv", "k1,k2,v")
        Put("B/k.csv", "k1,x,w")
        Dim f As ATIntegrationDfForm = ShowDf(IO.Path.Combine(_dir, "A"), IO.Path.Combine(_dir, "B"))
        Dim tally As String = "【INFO】キーワード集計(3){A:k1 B:k1{k.csv};A:k2 B:x{k.csv};k}"
        Try
            UiDo(Sub() f.TextBoxCollectionKeyword.Text = "k")
            Dim r As String() = Df(f)
            Assert.Equal("【ERROR】コンテンツ不一致(1){ﾌｧｲﾙ名[k.csv] {行ｲﾝﾃﾞｯｸｽ[0] [k1, k2, v]{" &
                "列ｲﾝﾃﾞｯｸｽ[1](k2) で不一致{A側の値[k2];B側の値[x]};列ｲﾝﾃﾞｯｸｽ[2](v) で不一致{A側の値[v];B側の値[w]}}}}", r(3))
            ' The tally has three entries: the pairs k1/k1 and k2/x, each from k.csv, and the
            ' keyword itself.
            Assert.Equal(tally, r(4))

            UiDo(Sub()
                     ' A rule mapping v to w, together with the keyword option, removes both
                     ' differences. The file moves to the equal report while the tally stays the
                     ' same.
                     f.DataGVCondition.Rows.Add("v", "w")
                     f.CheckBoxKeywordNoDf.Checked = True
                 End Sub)
            r = Df(f)
            Assert.Equal("【ERROR】コンテンツ不一致(0)", r(3))
            Assert.Equal(tally, r(4))
            Assert.Equal("【INFO】サイズ、コンテンツ一致(1){ﾌｧｲﾙ名[k.csv] }", r(5))

            ' A rule with an empty A cell replaces the B value with empty text.
            UiDo(Sub() f.DataGVCondition.Rows.Insert(0, Nothing, "x"))
            Assert.Equal("【INFO】キーワード集計(3){A:k1 B:k1{k.csv};A:k2 B:{k.csv};k}", Df(f)(4))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub DfRemembersItsFoldersAndRulesAcrossANewForm()
        ' Both folders are the test folder, and one rule row is added before the form closes.
        Dim f As ATIntegrationDfForm = ShowDf(_dir, _dir)
        UiDo(Sub() f.DataGVCondition.Rows.Add("v", "w"))
        ' Closing and reopening twice checks that a form which only restored the values passes
        ' them on unchanged.
        For i As Integer = 1 To 2
            UiDo(Sub() f.Close())
            f = Ui(Function()
                       Dim g As New ATIntegrationDfForm()
                       g.Show()
                       Return g
                   End Function)
        Next
        Try
            Assert.Equal(_dir, Ui(Function() f.TextBoxDirA.Text))
            Assert.Equal("v,w", Ui(Function() Grid(f.DataGVCondition)))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub DfOnAMissingFolderShowsAnErrorAndClearsTheResult()
        ' Two new empty folders give a result with zero files on each side.
        Dim f As ATIntegrationDfForm = ShowDf(TempDir(), TempDir())
        Try
            Assert.Equal("A側0個とB側0個の比較結果", Df(f)(0))
            UiDo(Sub()
                     f.TextBoxDirB.Text = IO.Path.Combine(_dir, "none")
                     ' The click is posted with BeginInvoke so that the error dialog it opens does
                     ' not block this UI call; the test then answers the 'エラー' dialog with OK.
                     f.BeginInvoke(Sub() f.ButtonDF.PerformClick())
                 End Sub)
            Answer("エラー", DialogResult.OK)
            ' After the error the result tree is empty.
            Assert.Equal(0, Ui(Function() f.TreeViewResult.Nodes.Count))
        Finally
            UiDo(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub PreImportListsNewAndChangedFilesOfAFolderUnitAndWritesNothing()
        ' Unit u lives under other/u, while here holds the current copies plus only.txt, which
        ' exists only here.
        Dim other As String = IO.Path.Combine(_dir, "other")
        Dim here As String = IO.Path.Combine(_dir, "here")
        Dim newFile As String = Put("other/u/new.txt", "n")
        Dim diff As String = Put("other/u/diff.txt", "d1")
        Dim deep As String = Put("other/u/sub/deep.txt", "p1")
        Put("other/u/same.txt", "s")
        Put("here/same.txt", "s")
        Put("here/diff.txt", "d2")
        Put("here/sub/deep.txt", "p2")
        Put("here/only.txt", "o")
        ' Lists every file with its content, so the test can show that PreImport changes nothing
        ' on disk.
        Dim snapshot = Function() String.Join("|", IO.Directory.GetFiles(_dir, "*", IO.SearchOption.AllDirectories).
                                                     OrderBy(Function(p) p, StringComparer.Ordinal).Select(Function(p) p & "=" & IO.File.ReadAllText(p)))
        Dim before As String = snapshot()
        Dim dest As String = IO.Path.Combine(_dir, "dest")

        ' same.txt is left out as identical and only.txt is not listed. deep.txt in a subfolder is
        ' compared like the rest, and new.txt has no counterpart.
        Assert.Equal("u{deep.txt{" & deep & ";" & Changed(deep) & "};diff.txt{" & diff & ";" & Changed(diff) & "};" &
                     "new.txt{" & newFile & ";新規のファイルです。}}", PreImport(dest, "u", other, here))
        ' The destination folder is never created.
        Assert.False(IO.Directory.Exists(dest))
        Assert.Equal(before, snapshot())
    End Sub

    <Fact>
    Public Sub TimeModeExtractionTakesTheFilesWrittenSinceTheDateWithoutASnapshot()
        Put("here/new.txt", "n")
        ' old.txt is dated two days back, before the cutoff of one day ago that is passed to Exec.
        IO.File.SetLastWriteTime(Put("here/old.txt", "o"), DateTime.Now.AddDays(-2))
        Dim dest As String = IO.Path.Combine(_dir, "dest")
        IO.Directory.CreateDirectory(dest)
        Dim m As MethodInfo = GetType(ATDevSupport).GetMethod("Exec", BindingFlags.NonPublic Or BindingFlags.Static)
        ' Arguments in order: destination root, unit id, a folder under _dir that this test never
        ' creates, the cutoff time, the source folder and True.
        Dim n As TreeNode = DirectCast(m.Invoke(Nothing, {dest, "u", IO.Path.Combine(_dir, "other"), DateTime.Now.AddDays(-1), IO.Path.Combine(_dir, "here"), True}), TreeNode)
        Assert.Equal("u{追加・更新ファイル{new.txt}}", n.Text & "{" & n.Nodes(0).Text & "{" & n.Nodes(0).Nodes(0).Text & "}}")
        ' Only new.txt is copied into dest/u, and a result XML for the unit is written under
        ' ATDevSupport_RESULT.
        Assert.Equal({"new.txt"}, IO.Directory.GetFiles(IO.Path.Combine(dest, "u")).Select(Function(p) IO.Path.GetFileName(p)))
        Assert.True(IO.File.Exists(IO.Path.Combine(dest, "ATDevSupport_RESULT", "u.xml")))
    End Sub

    <Fact>
    Public Sub PreImportComparesASingleFileUnitWithItsPathAndAMissingUnitHasNoFiles()
        Dim other As String = IO.Path.Combine(_dir, "other")
        ' Here the unit f is a single file, not a folder.
        Dim f As String = Put("other/f", "F1")
        Dim dest As String = IO.Path.Combine(_dir, "dest")
        ' Different content lists the file with its other-side details, and equal content gives a
        ' bare 'f'. A unit missing from the other side gives a bare 'm'.
        Assert.Equal("f{f{" & f & ";" & Changed(f) & "}}", PreImport(dest, "f", other, Put("here.txt", "F2")))
        Assert.Equal("f", PreImport(dest, "f", other, Put("equal.txt", "F1")))
        Assert.Equal("m", PreImport(dest, "m", other, Put("m.txt", "M")))
    End Sub
End Class
