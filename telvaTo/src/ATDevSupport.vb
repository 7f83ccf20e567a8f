' Backs up a fixed set of work units (project folders or single files) from one of two machine
' layouts into a new destination root, and records a snapshot of every scanned file for each unit.
' Setup fills the parallel lists m_workUnitIds and m_workUnitPaths, then creates the destination
' root. For each unit, Exec selects files that were either written after a chosen time or differ
' by MD5 hash from the other environment's snapshot XML, copies them, writes this run's snapshot
' and returns a result tree node. Reporting dumps that tree to a text file. PreImport runs the
' comparison in the other direction, from the other environment's copied unit to the local one,
' and only reports.
Imports System.IO
Public Class ATDevSupport
    ''' <summary>
    ''' Parallel to m_workUnitPaths: index i in both lists describes the same unit. Setup fills them
    ''' in matching order, and the button handlers pass both items of one index together.
    ''' </summary>
    Dim m_workUnitIds As List(Of String) = New List(Of String)
    Dim m_workUnitPaths As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Root folder this run writes into. Setup refuses to continue if it already exists, so every
    ''' run needs a new one.
    ''' </summary>
    Dim m_destRoot As String = Nothing
    ''' <summary>
    ''' Root of the other environment's output. Exec reads its ATDevSupport_RESULT\&lt;id&gt;.xml
    ''' snapshots, and PreImport reads its copied units.
    ''' </summary>
    Dim m_otherEnvRoot As String = Nothing

    Const TIME_UNIT_YEAR As String = "年"
    Const TIME_UNIT_MONTH As String = "月"
    Const TIME_UNIT_DAY As String = "日"
    Const TIME_UNIT_HOUR As String = "時間"
    Const TIME_UNIT_MINUTE As String = "分"
    Const TIME_UNIT_SECOND As String = "秒"
    ''' <summary>
    ''' This order is the order shown in ComboBoxBackValUnit. The Load handler selects the day unit
    ''' by matching its text, and ButtonExecute_Click compares the selection against these same
    ''' constants.
    ''' </summary>
    Dim timeUnits As List(Of String) = _
        New List(Of String)(New String() {TIME_UNIT_YEAR, TIME_UNIT_MONTH, TIME_UNIT_DAY, TIME_UNIT_HOUR, TIME_UNIT_MINUTE, TIME_UNIT_SECOND})

    Private Class IllegalOperationException
        Inherits Exception

        Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Pairs each selected file with the reason it was selected. Entries are only added through Add
    ''' or AddAll, which append to both lists together, so GetMsg(i) is the reason for FileList(i).
    ''' </summary>
    Private Class UpdateInfoList
        Dim fromSelectedInfoList As List(Of FileInfo) = New List(Of FileInfo)
        Dim fromSelectedInfoMsgList As List(Of String) = New List(Of String)
        Public ReadOnly Property Count() As Integer
            Get
                If fromSelectedInfoList.Count <> fromSelectedInfoMsgList.Count Then

                    Throw New Exception()
                End If

                Return fromSelectedInfoList.Count
            End Get
        End Property

        Public ReadOnly Property FileList() As List(Of FileInfo)
            Get
                Return fromSelectedInfoList
            End Get
        End Property

        Friend Sub Add(f As FileInfo, msg As String)
            fromSelectedInfoList.Add(f)
            fromSelectedInfoMsgList.Add(msg)
        End Sub

        Public Sub AddAll(fromInfoList As List(Of FileInfo), msg As String)
            For Each f As FileInfo In fromInfoList
                Me.fromSelectedInfoList.Add(f)
                Me.fromSelectedInfoMsgList.Add(msg)
            Next
        End Sub

        ''' <summary>
        ''' Returns the message that was stored together with the file at the same index of
        ''' FileList.
        ''' </summary>
        Public Function GetMsg(idx As Integer)
            Return fromSelectedInfoMsgList(idx)
        End Function
    End Class

    ''' <summary>
    ''' Starts in comparison mode (the non-time filter), with a default time filter of 1 day.
    ''' Environment B is preselected only for one specific login name; every other login starts on
    ''' environment A.
    ''' </summary>
    Private Sub ATDevSupport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RadioButtonEnvA.Checked = True
        RadioButtonSelFltOther.Checked = True

        NumericUpDownBackVal.Value = 1
        Dim selIdx As Integer = 0
        Dim defaultValStr As String = TIME_UNIT_DAY
        Dim idxCnt As Integer = 0
        For Each tu As String In timeUnits
            ComboBoxBackValUnit.Items.Add(tu)
            If tu.Equals(defaultValStr) Then
                selIdx = idxCnt
            End If
            idxCnt += 1
        Next

        ' selIdx ends as the index of the day unit, which is 2 in timeUnits, so the combo starts
        ' at "1 day back".
        ComboBoxBackValUnit.SelectedIndex = selIdx

        If Environment.UserName.Equals("k_ralnotix") Then
            RadioButtonEnvB.Checked = True
        Else
            RadioButtonEnvA.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Time mode sets backDate to now minus the chosen amount. For example, value 3 with the hour
    ''' unit at 10:00 gives 07:00, and only files written after 07:00 are copied. In comparison mode
    ''' backDate keeps its default value, and Exec does not use it to select files.
    ''' </summary>
    Private Sub ButtonExecute_Click(sender As Object, e As EventArgs) Handles ButtonExecute.Click
        Dim IsTypeBackDate As Boolean = RadioButtonSelFltTime.Checked
        Dim backDate As DateTime
        If IsTypeBackDate Then

            Dim backValUnitStr As String = CStr(ComboBoxBackValUnit.SelectedItem)
            backDate = Now()
            Dim backVal As Decimal = NumericUpDownBackVal.Value

            If backValUnitStr.Equals(TIME_UNIT_YEAR) Then

                ' Each branch negates the value, so the date moves back by that many of the
                ' selected unit.
                backDate = backDate.AddYears(backVal * (-1))
            ElseIf backValUnitStr.Equals(TIME_UNIT_MONTH) Then

                backDate = backDate.AddMonths(backVal * (-1))
            ElseIf backValUnitStr.Equals(TIME_UNIT_DAY) Then

                backDate = backDate.AddDays(backVal * (-1))
            ElseIf backValUnitStr.Equals(TIME_UNIT_HOUR) Then

                backDate = backDate.AddHours(backVal * (-1))
            ElseIf backValUnitStr.Equals(TIME_UNIT_MINUTE) Then

                backDate = backDate.AddMinutes(backVal * (-1))
            ElseIf backValUnitStr.Equals(TIME_UNIT_SECOND) Then

                backDate = backDate.AddSeconds(backVal * (-1))
            Else

                ' Reached when the selected text matches none of the six units.
                Throw New Exception()
            End If
        End If

        ' Only IllegalOperationException is caught and shown. Such an error stops the loop at that
        ' unit: units already processed keep their copies and snapshots, and no report file is
        ' written.
        Try

            ' Setup must run first. It fills the unit lists and both roots and creates m_destRoot,
            ' which Exec requires to exist.
            Setup()
            TreeViewResult.Nodes.Clear()

            For idx = 0 To m_workUnitIds.Count - 1

                TreeViewResult.Nodes.Add(Exec(m_destRoot, m_workUnitIds(idx), m_otherEnvRoot, backDate, m_workUnitPaths(idx), IsTypeBackDate))
            Next

            ' Reached only after every unit was processed without an IllegalOperationException.
            Reporting(m_destRoot, TreeViewResult)

        Catch ex As IllegalOperationException
            zenviTor.NSUtils.MsgErr(ex.Message)
        End Try

        ' Shown both after success and after a caught error.
        zenviTor.NSUtils.MsgInfo("終了しました。")
    End Sub

    Private Sub ButtonPreImport_Click(sender As Object, e As EventArgs) Handles ButtonPreImport.Click
        Try
            ' Uses the same Setup, so this also creates a new destination root even though
            ' PreImport writes nothing into it.
            Setup()
            TreeViewResult.Nodes.Clear()

            For idx = 0 To m_workUnitIds.Count - 1
                TreeViewResult.Nodes.Add(PreImport(m_destRoot, m_workUnitIds(idx), m_otherEnvRoot, m_workUnitPaths(idx)))
            Next

        Catch ex As IllegalOperationException
            zenviTor.NSUtils.MsgErr(ex.Message)
        End Try

        zenviTor.NSUtils.MsgInfo("終了しました。")

    End Sub

    ''' <summary>
    ''' Clears both lists on every call so repeated clicks do not append duplicates. The ids name
    ''' each unit's copy folder and snapshot XML; the paths are the sources, added in the same
    ''' order.
    ''' </summary>
    Private Sub Setup()
        m_workUnitIds.Clear()
        m_workUnitPaths.Clear()

        m_workUnitIds.Add("zenviTormons")
        m_workUnitIds.Add("ellenixPA")
        m_workUnitIds.Add("ellenixPAEv")
        m_workUnitIds.Add("telvaTo")
        m_workUnitIds.Add("telvaToEv")
        m_workUnitIds.Add("ellenixFM")
        m_workUnitIds.Add("ellenixFMEv")
        m_workUnitIds.Add("design")
        m_workUnitIds.Add("TextFile1")

        ' Each branch must add exactly nine paths, one per id above, or the index pairs used by
        ' the button handlers go out of step.
        If RadioButtonEnvA.Checked Then

            Me.m_destRoot = "C:\Users\family\Prilerix\PG_SE\00000000 VB.NETバージョン管理\VBバックアップスクリプトWork\ellenixAPPs_H_20140318"
            Me.m_otherEnvRoot = "C:\Users\family\Prilerix\PG_SE\00000000 VB.NETバージョン管理\VBバックアップスクリプトWork\ellenixAPPs_S差分_20140318"
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\zenviTor\ellenixSL")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyApp\ellenixPA\ellenixPA")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyApp\ellenixPA\ApplicationEvents.vb")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\telvaTo\telvaTo")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\telvaTo\ApplicationEvents.vb")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\ellenixFM\ellenixFM")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\ellenixFM\ApplicationEvents.vb")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\00000000 アイコン作成作業\ellenixXX用アイコン")
            m_workUnitPaths.Add("C:\Users\family\Prilerix\PG_SE\visual studio 2010\Projects\MyPro\telvaTo\TextFile1.txt")

        ElseIf RadioButtonEnvB.Checked Then

            Me.m_destRoot = "D:\tools 自作\ソースコードのバックアップWork\ellenixAPPs_S差分_20121117"
            Me.m_otherEnvRoot = "D:\tools 自作\ソースコードのバックアップWork\ellenixAPPs_H差分_20121115"
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\zenviTormons\ellenixSL")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\ellenixPA\ellenixPA")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\ellenixPA\ApplicationEvents.vb")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\telvaTo\telvaTo")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\telvaTo\ApplicationEvents.vb")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\ellenixFM\ellenixFM")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\ellenixFM\ApplicationEvents.vb")
            Me.m_workUnitPaths.Add("D:\アイコン作成\ellenixXX用アイコン")
            Me.m_workUnitPaths.Add("D:\Visual Studio 2010\Projects\MyAp\telvaTo\TextFile1.txt")

        Else

            ' Reached when neither environment option is checked.
            Throw New Exception()
        End If

        ' An existing destination is never reused, so earlier copies and snapshots cannot be mixed
        ' with or overwritten by this run; the folder has to be removed first.
        If (Directory.Exists(m_destRoot)) Then

            Throw New IllegalOperationException("コピー先のルートフォルダがすでに存在します。削除してください。：" & m_destRoot)
        End If

        Directory.CreateDirectory(m_destRoot)
    End Sub

    ''' <summary>
    ''' Processes one unit, whose source is either a folder (scanned recursively) or a single file.
    ''' Time mode selects files written after backDate. Comparison mode selects files that are
    ''' missing from the other snapshot or whose hash differs. In every mode the snapshot XML is
    ''' written and a result node is returned.
    ''' </summary>
    Private Shared Function Exec(destRootPath As String, workUnitId As String, otherEnvRoot As String, backDate As DateTime, workUnitPath As String, IsTypeBackDate As Boolean) As TreeNode

        '対象ルートの確認
        If Not File.Exists(workUnitPath) AndAlso Not Directory.Exists(workUnitPath) Then

            Throw New IllegalOperationException("コピー元のファイルが存在しません。：" & workUnitPath)
        End If

        Dim destRoot As DirectoryInfo = New DirectoryInfo(destRootPath)
        If Not destRoot.Exists Then

            Throw New IllegalOperationException("コピー先のルートフォルダがありません。:" & destRoot.FullName)
        End If

        '比較ファイル抽出

        Dim otherXmlPath As String = IO.Path.Combine(otherEnvRoot, "ATDevSupport_RESULT", workUnitId & ".xml")
        ' Comparison mode requires the other snapshot. Time mode uses the snapshot only when
        ' present, and only to list deletions.
        If Not IsTypeBackDate AndAlso Not File.Exists(otherXmlPath) Then

            Throw New IllegalOperationException("比較対象環境のXMLが読み込めません。：" & otherXmlPath)
        End If

        Dim otherResult As FileConfigXML = Nothing
        If File.Exists(otherXmlPath) Then

            otherResult = ReadFileConfig(otherXmlPath)
        End If
        Dim xml As FileConfigXML = New FileConfigXML()

        Dim updateInfos As UpdateInfoList = New UpdateInfoList
        Dim removeList As List(Of String) = New List(Of String)
        If Directory.Exists(workUnitPath) Then

            Dim cpySrcList As List(Of FileInfo) = New List(Of FileInfo)
            Dim di As DirectoryInfo = New DirectoryInfo(workUnitPath)
            ' Collects every file in every subfolder. Folders themselves are not recorded, so an
            ' empty folder leaves no trace in the copy or in the snapshot.
            For Each f As FileInfo In di.GetFiles("*", SearchOption.AllDirectories)
                cpySrcList.Add(f)
            Next

            If IsTypeBackDate Then

                For Each f As FileInfo In cpySrcList
                    ' The comparison is strictly later, so a file written exactly at backDate is
                    ' skipped.
                    If f.LastWriteTime.CompareTo(backDate) > 0 Then

                        updateInfos.Add(f, CStr(backDate) & "より後に更新")
                    End If
                Next
            Else

                If Not IsNothing(otherResult) Then
                    For Each f As FileInfo In cpySrcList
                        ' Looks the file up by its path relative to the unit folder. For example,
                        ' C:\w\src\a\b.vb with unit path C:\w\src gives the key a\b.vb, which lets
                        ' the two machines use different absolute roots.
                        Dim otherConfig As FileConfigXML.FileConfig = otherResult.GetConfig(GetRName(f, workUnitPath))
                        ' A missing key means the file is new here. Otherwise only content
                        ' decides: equal hashes select nothing whatever the timestamps, and a
                        ' different hash is reported with the other side's time and size.
                        If otherConfig Is Nothing Then

                            updateInfos.Add(f, "新規のファイルです。")
                        ElseIf Not (GetFileHash(f)).Equals(otherConfig.hash) Then

                            updateInfos.Add(f, "他環境:" & CStr(otherConfig.lastWriteTime) & "-" & CStr(otherConfig.length) & "[Byte]")
                        End If
                    Next
                Else

                    updateInfos.AddAll(cpySrcList, "無条件抽出")
                End If
            End If

            ' Files listed in the other snapshot but absent here are reported as deleted; they are
            ' only listed, and nothing is removed.
            If Not IsNothing(otherResult) Then

                For Each fc As FileConfigXML.FileConfig In otherResult.GetAll
                    Dim _rName As String = fc.rName
                    Dim _fullName As String = IO.Path.Combine(workUnitPath, _rName)
                    If Not File.Exists(_fullName) Then

                        removeList.Add(_rName)
                    End If
                Next
            End If

            'Exec実行（コピー先work出力）
            'コピー元のフォルダ・ファイルをコピー

            Dim destWuDi As DirectoryInfo = New DirectoryInfo(IO.Path.Combine(destRoot.FullName, workUnitId))
            ' Checked before copying so that no copy is written over an existing unit folder.
            If destWuDi.Exists Then
                Throw New IllegalOperationException("すでにコピーがあります。確認してください。：" & destWuDi.FullName)
            End If
            For Each f As FileInfo In updateInfos.FileList
                ' Each copy keeps its relative path under destRoot\workUnitId, so the backup
                ' mirrors the layout of the source folder.
                Dim cpyFullName As String = IO.Path.Combine(destWuDi.FullName, GetRName(f, workUnitPath))
                Dim cpyFi As New FileInfo(cpyFullName)
                If Not cpyFi.Directory.Exists Then
                    cpyFi.Directory.Create()
                End If
                f.CopyTo(cpyFullName)
            Next

            ' The snapshot records every scanned file, not only the copied ones, so a later
            ' comparison against this run sees the whole unit.
            For Each f As FileInfo In cpySrcList
                Dim hash As String = GetFileHash(f)
                xml.Add(f.FullName, GetRName(f, workUnitPath), f.LastWriteTime, f.Length, hash)
            Next
        Else

            ' Single-file unit. Selection works as in the folder branch, but there is only one
            ' candidate.
            Dim srcFi As FileInfo = New FileInfo(workUnitPath)
            If IsTypeBackDate Then

                If srcFi.LastWriteTime.CompareTo(backDate) > 0 Then

                    updateInfos.Add(srcFi, CStr(backDate) & "より後に更新")
                End If
            Else

                If Not IsNothing(otherResult) Then

                    ' A single-file unit is keyed by its file name, the same key its snapshot is written with.
                    Dim otherConfig As FileConfigXML.FileConfig = otherResult.GetConfig(srcFi.Name)
                    '比較対象ファイルが存在しない場合新規
                    If otherConfig Is Nothing Then

                        updateInfos.Add(srcFi, "新規のファイルです。")
                    ElseIf Not (GetFileHash(srcFi)).Equals(otherConfig.hash) Then

                        'ハッシュが違う場合アップデート
                        updateInfos.Add(srcFi, "他環境:" & CStr(otherConfig.lastWriteTime) & "-" & CStr(otherConfig.length) & "[Byte]")
                    End If
                Else

                    updateInfos.Add(srcFi, "無条件抽出")
                End If
            End If

            If Not File.Exists(workUnitPath) Then
                removeList.Add(srcFi.Name)
            End If

            If updateInfos.FileList.Count > 0 Then

                ' The file is stored as destRoot\workUnitId itself. For example, TextFile1.txt is
                ' copied as a file named TextFile1, without its extension.
                Dim destPath As String = IO.Path.Combine(destRootPath, workUnitId)
                If File.Exists(destPath) Then

                    Throw New IllegalOperationException("すでにコピーがあります。確認してください。：" & destPath)
                End If

                srcFi.CopyTo(destPath)
            End If

            Dim hash As String = GetFileHash(srcFi)
            ' The snapshot key is the bare file name, which matches the GetConfig lookup above.
            xml.Add(srcFi.FullName, srcFi.Name, srcFi.LastWriteTime, srcFi.Length, hash)
        End If

        ' 今回カタマリを対象とした「ファイル情報及びコピー情報」XMLを出力
        Dim xmlPath As String = IO.Path.Combine(destRootPath, "ATDevSupport_RESULT", workUnitId & ".xml")
        ' The XML goes to destRoot\ATDevSupport_RESULT\<id>.xml, the same relative place Exec
        ' reads from otherEnvRoot. This run's destination root can therefore later serve as the
        ' other machine's otherEnvRoot.
        Dim dirInfo As DirectoryInfo = New FileInfo(xmlPath).Directory
        If Not dirInfo.Exists Then

            dirInfo.Create()
        End If
        zenviTor.NSUtils.WriteObject(xmlPath, xml)

        ' update結果ノード生成
        Dim wuNode As TreeNode = New TreeNode(workUnitId)
        ' Node layout: the unit id at the top, then a deleted-files branch, then an added/updated
        ' branch holding full path, write time, size and reason for each file.
        If removeList.Count > 0 Then
            Dim rfileNode As TreeNode = New TreeNode("削除ファイル")
            For Each f As String In removeList
                Dim rfileChildNode As TreeNode = New TreeNode(f)
                rfileNode.Nodes.Add(rfileChildNode)
            Next
            wuNode.Nodes.Add(rfileNode)
        End If
        If updateInfos.Count > 0 Then
            Dim ufileNode As TreeNode = New TreeNode("追加・更新ファイル")
            Dim _idx As Integer = 0
            ' _idx advances in step with FileList, so GetMsg returns the reason stored with this
            ' file.
            For Each f As FileInfo In updateInfos.FileList
                Dim ufileChildNode As TreeNode = New TreeNode(f.Name)
                ufileChildNode.Nodes.Add(f.FullName)
                ufileChildNode.Nodes.Add(CStr(f.LastWriteTime))
                ufileChildNode.Nodes.Add(CStr(f.Length))
                ufileChildNode.Nodes.Add(updateInfos.GetMsg(_idx))
                ufileNode.Nodes.Add(ufileChildNode)
                _idx += 1
            Next
            wuNode.Nodes.Add(ufileNode)
        End If

        Return wuNode
    End Function

    ''' <summary>
    ''' Reports what taking over the other environment's copy of one unit (otherEnvRoot\workUnitId,
    ''' a folder or a single file) would change here: files that are new here or whose content
    ''' differs. Nothing is written.
    ''' </summary>
    Private Shared Function PreImport(destRootPath As String, workUnitId As String, otherEnvRoot As String, workUnitPath As String) As TreeNode
        Dim wuNode As TreeNode = New TreeNode(workUnitId)
        ' Looks for the unit under the other environment's root by its id. If nothing exists
        ' there, the unit node is returned with no children.
        Dim otherPath As String = IO.Path.Combine(otherEnvRoot, workUnitId)
        If Directory.Exists(otherPath) Then
            Dim otherDi As DirectoryInfo = New DirectoryInfo(otherPath)
            For Each f As FileInfo In otherDi.GetFiles("*", SearchOption.AllDirectories)
                ' The local counterpart is found by taking the file's path relative to the other
                ' unit folder and joining it to the local unit path.
                AddPreImportNode(wuNode, f, IO.Path.Combine(workUnitPath, GetRName(f, otherDi.FullName)))
            Next
        ElseIf File.Exists(otherPath) Then
            ' A single-file unit is compared directly with the local unit path.
            AddPreImportNode(wuNode, New FileInfo(otherPath), workUnitPath)
        End If
        Return wuNode
    End Function

    ''' <summary>
    ''' Adds a node only for a file that is missing locally or differs in MD5. Identical files
    ''' return early and leave nothing in the tree.
    ''' </summary>
    Private Shared Sub AddPreImportNode(wuNode As TreeNode, otherFile As FileInfo, herePath As String)
        Dim msg As String
        If Not File.Exists(herePath) Then
            msg = "新規のファイルです。"
        ElseIf Not GetFileHash(otherFile).Equals(GetFileHash(New FileInfo(herePath))) Then
            msg = "他環境:" & CStr(otherFile.LastWriteTime) & "-" & CStr(otherFile.Length) & "[Byte]"
        Else
            Return
        End If
        Dim fileNode As TreeNode = New TreeNode(otherFile.Name)
        fileNode.Nodes.Add(otherFile.FullName)
        fileNode.Nodes.Add(msg)
        wuNode.Nodes.Add(fileNode)
    End Sub

    ''' <summary>
    ''' Snapshot of one unit. Exec fills it and writes it with WriteObject, and ReadFileConfig reads
    ''' it back for the next comparison.
    ''' </summary>
    Public Class FileConfigXML
        Public configs As List(Of FileConfig) = New List(Of FileConfig)

        Public Class FileConfig
            Public fullName As String
            Public rName As String
            Public lastWriteTime As DateTime
            Public length As Long
            Public hash As String
        End Class

        Public Sub Add(fullName As String, rName As String, lastWriteTime As DateTime, length As Long, hash As String)
            Dim fc As FileConfig = New FileConfig()
            fc.fullName = fullName
            fc.rName = rName
            fc.lastWriteTime = lastWriteTime
            fc.length = length
            fc.hash = hash
            configs.Add(fc)
        End Sub

        ''' <summary>
        ''' Linear search by relative name; the first match wins. String.Equals is case-sensitive,
        ''' so a file renamed only in letter case is treated as new.
        ''' </summary>
        Function GetConfig(rName As String) As FileConfig
            For Each conf As FileConfig In configs
                If rName.Equals(conf.rName) Then

                    Return conf
                End If
            Next
            Return Nothing
        End Function

        Public Function GetAll() As List(Of FileConfig)
            Return configs
        End Function
    End Class

    ''' <summary>
    ''' Removes the root plus one separator. For example, C:\w\src\a\b.vb with root C:\w\src (length
    ''' 8) takes the substring from index 9 and gives a\b.vb. The root must not end with a
    ''' separator, or the first character of the relative path is lost.
    ''' </summary>
    Private Shared Function GetRName(fromInfo As FileInfo, fromName As String) As String
        Return fromInfo.FullName.Substring(fromName.Length + 1)
    End Function

    ''' <summary>
    ''' Reads back a snapshot written by Exec, usually on the other machine.
    ''' </summary>
    Private Shared Function ReadFileConfig(otherXmlPath As String) As FileConfigXML

        If Not File.Exists(otherXmlPath) Then

            Throw New Exception("比較対象のファイル情報が取得できません。：" & otherXmlPath)
        End If

        Return zenviTor.NSUtils.ReadObject(otherXmlPath, GetType(FileConfigXML))
    End Function

    ''' <summary>
    ''' Starts the report file fresh with the current time, then appends each top-level unit node
    ''' without indent, followed by its descendants, indented.
    ''' </summary>
    Private Shared Sub Reporting(outDir As String, ByRef resultTreeView As TreeView)
        Dim outPath As String = IO.Path.Combine(outDir, "ATDevSupport_RESULT.txt")
        zenviTor.NSUtils.WriteText(outPath, Now.ToString() & vbCrLf, System.Text.Encoding.UTF8)

        For Each node As TreeNode In resultTreeView.Nodes
            zenviTor.NSUtils.WriteAddText(outPath, node.Text & vbCrLf, System.Text.Encoding.UTF8)
            '子ノード以降
            For Each childNode As TreeNode In node.Nodes
                Reporting(outPath, childNode, 1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recursive. Indent n writes n+1 full-width spaces because the loop runs from 0 to indent, so
    ''' a unit's direct children get two spaces and their children three.
    ''' </summary>
    Private Shared Sub Reporting(outPath As String, ByRef node As TreeNode, indent As Integer)

        Dim _prefix As System.Text.StringBuilder = New System.Text.StringBuilder()
        For i As Integer = 0 To indent
            _prefix.Append("　")
        Next

        zenviTor.NSUtils.WriteAddText(outPath, _prefix.ToString & node.Text & vbCrLf, System.Text.Encoding.UTF8)
        For Each childNode As Object In node.Nodes

            Reporting(outPath, childNode, indent + 1)
        Next
    End Sub

    ''' <summary>
    ''' Returns the MD5 of the file content as lowercase hex, 32 characters for the 16 bytes.
    ''' Snapshots from both machines must use this same format for the hash comparison in Exec to match.
    ''' </summary>
    Private Shared Function GetFileHash(f As FileInfo) As String
        Dim bs As Byte() = Nothing
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' FileShare.Read lets other readers keep the file open while it is hashed, and the
            ' Finally block closes the stream whether or not hashing succeeds.
            fs = New System.IO.FileStream(f.FullName, System.IO.FileMode.Open,
                                           System.IO.FileAccess.Read,
                                           System.IO.FileShare.Read)
            'ハッシュ値を計算する
            Dim hashAlgorithm As System.Security.Cryptography.MD5 = New System.Security.Cryptography.MD5CryptoServiceProvider()
            bs = hashAlgorithm.ComputeHash(fs)
        Catch ex As Exception
            Throw ex
        Finally
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try

        'byte型配列を16進数の文字列に変換する
        Dim result As System.Text.StringBuilder = New System.Text.StringBuilder()
        ' Each byte becomes two lowercase hex digits; for example, the byte 10 becomes 0a.
        For Each b As Byte In bs
            result.Append(b.ToString("x2"))
        Next
        Return result.ToString()
    End Function

End Class
