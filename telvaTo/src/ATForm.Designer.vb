<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ATForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStripMain = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItemFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCommentout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCommentSwitch = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRunMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRunSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRec = New System.Windows.Forms.ToolStripMenuItem()
        Me.LabelScriptPath = New System.Windows.Forms.Label()
        Me.TextBoxScriptPath = New System.Windows.Forms.TextBox()
        Me.LabelCurrentWindow = New System.Windows.Forms.Label()
        Me.TextBoxCurrentWindow = New System.Windows.Forms.TextBox()
        Me.LabelInterval = New System.Windows.Forms.Label()
        Me.NumericUpDownInterval = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxAutoRetry = New System.Windows.Forms.CheckBox()
        Me.RichTextBoxScript = New System.Windows.Forms.RichTextBox()
        Me.TextBoxMsg = New System.Windows.Forms.TextBox()
        Me.TimerSuite = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStripMain.SuspendLayout()
        CType(Me.NumericUpDownInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStripMain
        '
        Me.MenuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemFile, Me.ToolStripMenuItemEdit, Me.ToolStripMenuItemRunMenu})
        Me.MenuStripMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripMain.Name = "MenuStripMain"
        Me.MenuStripMain.Size = New System.Drawing.Size(584, 24)
        Me.MenuStripMain.TabIndex = 0
        '
        'ToolStripMenuItemFile
        '
        Me.ToolStripMenuItemFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemNew, Me.ToolStripMenuItemOpen, Me.ToolStripMenuItemSave, Me.ToolStripMenuItemSaveAs})
        Me.ToolStripMenuItemFile.Name = "ToolStripMenuItemFile"
        Me.ToolStripMenuItemFile.Text = "ファイル"
        '
        'ToolStripMenuItemNew
        '
        Me.ToolStripMenuItemNew.Name = "ToolStripMenuItemNew"
        Me.ToolStripMenuItemNew.Text = "新規作成"
        '
        'ToolStripMenuItemOpen
        '
        Me.ToolStripMenuItemOpen.Name = "ToolStripMenuItemOpen"
        Me.ToolStripMenuItemOpen.Text = "開く..."
        '
        'ToolStripMenuItemSave
        '
        Me.ToolStripMenuItemSave.Name = "ToolStripMenuItemSave"
        Me.ToolStripMenuItemSave.Text = "上書き保存"
        '
        'ToolStripMenuItemSaveAs
        '
        Me.ToolStripMenuItemSaveAs.Name = "ToolStripMenuItemSaveAs"
        Me.ToolStripMenuItemSaveAs.Text = "名前を付けて保存..."
        '
        'ToolStripMenuItemEdit
        '
        Me.ToolStripMenuItemEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemUndo, Me.ToolStripMenuItemCommentout, Me.ToolStripMenuItemCommentSwitch, Me.ToolStripMenuItemSelectAll})
        Me.ToolStripMenuItemEdit.Name = "ToolStripMenuItemEdit"
        Me.ToolStripMenuItemEdit.Text = "編集"
        '
        'ToolStripMenuItemUndo
        '
        Me.ToolStripMenuItemUndo.Name = "ToolStripMenuItemUndo"
        Me.ToolStripMenuItemUndo.Text = "元に戻す"
        '
        'ToolStripMenuItemCommentout
        '
        Me.ToolStripMenuItemCommentout.Name = "ToolStripMenuItemCommentout"
        Me.ToolStripMenuItemCommentout.Text = "コメントアウト"
        '
        'ToolStripMenuItemCommentSwitch
        '
        Me.ToolStripMenuItemCommentSwitch.Name = "ToolStripMenuItemCommentSwitch"
        Me.ToolStripMenuItemCommentSwitch.Text = "コメント切替"
        '
        'ToolStripMenuItemSelectAll
        '
        Me.ToolStripMenuItemSelectAll.Name = "ToolStripMenuItemSelectAll"
        Me.ToolStripMenuItemSelectAll.Text = "すべて選択"
        '
        'ToolStripMenuItemRunMenu
        '
        Me.ToolStripMenuItemRunMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemRun, Me.ToolStripMenuItemRunSelected, Me.ToolStripMenuItemRec})
        Me.ToolStripMenuItemRunMenu.Name = "ToolStripMenuItemRunMenu"
        Me.ToolStripMenuItemRunMenu.Text = "実行"
        '
        'ToolStripMenuItemRun
        '
        Me.ToolStripMenuItemRun.Name = "ToolStripMenuItemRun"
        Me.ToolStripMenuItemRun.Text = "実行"
        '
        'ToolStripMenuItemRunSelected
        '
        Me.ToolStripMenuItemRunSelected.Name = "ToolStripMenuItemRunSelected"
        Me.ToolStripMenuItemRunSelected.Text = "選択行を実行"
        '
        'ToolStripMenuItemRec
        '
        Me.ToolStripMenuItemRec.CheckOnClick = True
        Me.ToolStripMenuItemRec.Name = "ToolStripMenuItemRec"
        Me.ToolStripMenuItemRec.Text = "クリックを記録"
        '
        'LabelScriptPath
        '
        Me.LabelScriptPath.AutoSize = True
        Me.LabelScriptPath.Location = New System.Drawing.Point(12, 33)
        Me.LabelScriptPath.Name = "LabelScriptPath"
        Me.LabelScriptPath.Size = New System.Drawing.Size(53, 12)
        Me.LabelScriptPath.TabIndex = 1
        Me.LabelScriptPath.Text = "スクリプト"
        '
        'TextBoxScriptPath
        '
        Me.TextBoxScriptPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxScriptPath.Location = New System.Drawing.Point(80, 30)
        Me.TextBoxScriptPath.Name = "TextBoxScriptPath"
        Me.TextBoxScriptPath.ReadOnly = True
        Me.TextBoxScriptPath.Size = New System.Drawing.Size(492, 19)
        Me.TextBoxScriptPath.TabIndex = 2
        '
        'LabelCurrentWindow
        '
        Me.LabelCurrentWindow.AutoSize = True
        Me.LabelCurrentWindow.Location = New System.Drawing.Point(12, 58)
        Me.LabelCurrentWindow.Name = "LabelCurrentWindow"
        Me.LabelCurrentWindow.Size = New System.Drawing.Size(53, 12)
        Me.LabelCurrentWindow.TabIndex = 3
        Me.LabelCurrentWindow.Text = "ウインドウ"
        '
        'TextBoxCurrentWindow
        '
        Me.TextBoxCurrentWindow.Location = New System.Drawing.Point(80, 55)
        Me.TextBoxCurrentWindow.Name = "TextBoxCurrentWindow"
        Me.TextBoxCurrentWindow.Size = New System.Drawing.Size(220, 19)
        Me.TextBoxCurrentWindow.TabIndex = 4
        '
        'LabelInterval
        '
        Me.LabelInterval.AutoSize = True
        Me.LabelInterval.Location = New System.Drawing.Point(310, 58)
        Me.LabelInterval.Name = "LabelInterval"
        Me.LabelInterval.Size = New System.Drawing.Size(53, 12)
        Me.LabelInterval.TabIndex = 5
        Me.LabelInterval.Text = "間隔(ms)"
        '
        'NumericUpDownInterval
        '
        Me.NumericUpDownInterval.Location = New System.Drawing.Point(370, 55)
        Me.NumericUpDownInterval.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.NumericUpDownInterval.Name = "NumericUpDownInterval"
        Me.NumericUpDownInterval.Size = New System.Drawing.Size(70, 19)
        Me.NumericUpDownInterval.TabIndex = 6
        Me.NumericUpDownInterval.Value = New Decimal(New Integer() {200, 0, 0, 0})
        '
        'CheckBoxAutoRetry
        '
        Me.CheckBoxAutoRetry.AutoSize = True
        Me.CheckBoxAutoRetry.Location = New System.Drawing.Point(455, 57)
        Me.CheckBoxAutoRetry.Name = "CheckBoxAutoRetry"
        Me.CheckBoxAutoRetry.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxAutoRetry.TabIndex = 7
        Me.CheckBoxAutoRetry.Text = "自動リトライ"
        Me.CheckBoxAutoRetry.UseVisualStyleBackColor = True
        '
        'RichTextBoxScript
        '
        Me.RichTextBoxScript.AcceptsTab = True
        Me.RichTextBoxScript.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBoxScript.DetectUrls = False
        Me.RichTextBoxScript.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RichTextBoxScript.Location = New System.Drawing.Point(12, 82)
        Me.RichTextBoxScript.Name = "RichTextBoxScript"
        Me.RichTextBoxScript.Size = New System.Drawing.Size(560, 300)
        Me.RichTextBoxScript.TabIndex = 8
        Me.RichTextBoxScript.Text = ""
        Me.RichTextBoxScript.WordWrap = False
        '
        'TextBoxMsg
        '
        Me.TextBoxMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMsg.Location = New System.Drawing.Point(12, 390)
        Me.TextBoxMsg.Multiline = True
        Me.TextBoxMsg.Name = "TextBoxMsg"
        Me.TextBoxMsg.ReadOnly = True
        Me.TextBoxMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxMsg.Size = New System.Drawing.Size(560, 80)
        Me.TextBoxMsg.TabIndex = 9
        '
        'TimerSuite
        '
        Me.TimerSuite.Interval = 500
        '
        'ATForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 482)
        Me.Controls.Add(Me.TextBoxMsg)
        Me.Controls.Add(Me.RichTextBoxScript)
        Me.Controls.Add(Me.CheckBoxAutoRetry)
        Me.Controls.Add(Me.NumericUpDownInterval)
        Me.Controls.Add(Me.LabelInterval)
        Me.Controls.Add(Me.TextBoxCurrentWindow)
        Me.Controls.Add(Me.LabelCurrentWindow)
        Me.Controls.Add(Me.TextBoxScriptPath)
        Me.Controls.Add(Me.LabelScriptPath)
        Me.Controls.Add(Me.MenuStripMain)
        Me.MainMenuStrip = Me.MenuStripMain
        Me.Name = "ATForm"
        Me.Text = "telvaTo"
        Me.MenuStripMain.ResumeLayout(False)
        Me.MenuStripMain.PerformLayout()
        CType(Me.NumericUpDownInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStripMain As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItemFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCommentout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCommentSwitch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRunMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRunSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelScriptPath As System.Windows.Forms.Label
    Friend WithEvents TextBoxScriptPath As System.Windows.Forms.TextBox
    Friend WithEvents LabelCurrentWindow As System.Windows.Forms.Label
    Friend WithEvents TextBoxCurrentWindow As System.Windows.Forms.TextBox
    Friend WithEvents LabelInterval As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxAutoRetry As System.Windows.Forms.CheckBox
    Friend WithEvents RichTextBoxScript As System.Windows.Forms.RichTextBox
    Friend WithEvents TextBoxMsg As System.Windows.Forms.TextBox
    Friend WithEvents TimerSuite As System.Windows.Forms.Timer
End Class
