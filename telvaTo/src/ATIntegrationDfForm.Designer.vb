<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ATIntegrationDfForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ATIntegrationDfForm))
        Me.TextBoxDirB = New System.Windows.Forms.TextBox()
        Me.TextBoxDirA = New System.Windows.Forms.TextBox()
        Me.ButtonDF = New System.Windows.Forms.Button()
        Me.TreeViewResult = New System.Windows.Forms.TreeView()
        Me.TabControlCondition = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGVCondition = New System.Windows.Forms.DataGridView()
        Me.ValA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CheckBoxKeywordNoDf = New System.Windows.Forms.CheckBox()
        Me.TextBoxCollectionKeyword = New System.Windows.Forms.TextBox()
        Me.ContextMenuStripTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemCSVDf = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemClip = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControlCondition.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGVCondition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.ContextMenuStripTree.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxDirB
        '
        Me.TextBoxDirB.AllowDrop = True
        Me.TextBoxDirB.Location = New System.Drawing.Point(12, 55)
        Me.TextBoxDirB.Name = "TextBoxDirB"
        Me.TextBoxDirB.Size = New System.Drawing.Size(448, 19)
        Me.TextBoxDirB.TabIndex = 3
        '
        'TextBoxDirA
        '
        Me.TextBoxDirA.AllowDrop = True
        Me.TextBoxDirA.Location = New System.Drawing.Point(12, 30)
        Me.TextBoxDirA.Name = "TextBoxDirA"
        Me.TextBoxDirA.Size = New System.Drawing.Size(448, 19)
        Me.TextBoxDirA.TabIndex = 2
        '
        'ButtonDF
        '
        Me.ButtonDF.Location = New System.Drawing.Point(466, 30)
        Me.ButtonDF.Name = "ButtonDF"
        Me.ButtonDF.Size = New System.Drawing.Size(195, 44)
        Me.ButtonDF.TabIndex = 4
        Me.ButtonDF.Text = "DF"
        Me.ButtonDF.UseVisualStyleBackColor = True
        '
        'TreeViewResult
        '
        Me.TreeViewResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TreeViewResult.ContextMenuStrip = Me.ContextMenuStripTree
        Me.TreeViewResult.Location = New System.Drawing.Point(12, 224)
        Me.TreeViewResult.Name = "TreeViewResult"
        Me.TreeViewResult.Size = New System.Drawing.Size(649, 262)
        Me.TreeViewResult.TabIndex = 7
        '
        'TabControlCondition
        '
        Me.TabControlCondition.Controls.Add(Me.TabPage1)
        Me.TabControlCondition.Controls.Add(Me.TabPage2)
        Me.TabControlCondition.Location = New System.Drawing.Point(12, 80)
        Me.TabControlCondition.Name = "TabControlCondition"
        Me.TabControlCondition.SelectedIndex = 0
        Me.TabControlCondition.Size = New System.Drawing.Size(649, 138)
        Me.TabControlCondition.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGVCondition)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(641, 112)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "差替条件"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DataGVCondition
        '
        Me.DataGVCondition.AllowDrop = True
        Me.DataGVCondition.AllowUserToOrderColumns = True
        Me.DataGVCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGVCondition.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGVCondition.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValA, Me.ValB})
        Me.DataGVCondition.Location = New System.Drawing.Point(6, 6)
        Me.DataGVCondition.Name = "DataGVCondition"
        Me.DataGVCondition.RowTemplate.Height = 21
        Me.DataGVCondition.Size = New System.Drawing.Size(629, 100)
        Me.DataGVCondition.TabIndex = 10
        '
        'ValA
        '
        Me.ValA.HeaderText = "A側文字列"
        Me.ValA.Name = "ValA"
        Me.ValA.Width = 290
        '
        'ValB
        '
        Me.ValB.HeaderText = "B側文字列"
        Me.ValB.Name = "ValB"
        Me.ValB.Width = 290
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CheckBoxKeywordNoDf)
        Me.TabPage2.Controls.Add(Me.TextBoxCollectionKeyword)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(641, 112)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "集計ｷｰﾜｰﾄﾞ"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CheckBoxKeywordNoDf
        '
        Me.CheckBoxKeywordNoDf.AutoSize = True
        Me.CheckBoxKeywordNoDf.Location = New System.Drawing.Point(6, 62)
        Me.CheckBoxKeywordNoDf.Name = "CheckBoxKeywordNoDf"
        Me.CheckBoxKeywordNoDf.Size = New System.Drawing.Size(232, 16)
        Me.CheckBoxKeywordNoDf.TabIndex = 1
        Me.CheckBoxKeywordNoDf.Text = "このキーワードが含まれる場所は差異を許容"
        Me.CheckBoxKeywordNoDf.UseVisualStyleBackColor = True
        '
        'TextBoxCollectionKeyword
        '
        Me.TextBoxCollectionKeyword.Location = New System.Drawing.Point(6, 37)
        Me.TextBoxCollectionKeyword.Name = "TextBoxCollectionKeyword"
        Me.TextBoxCollectionKeyword.Size = New System.Drawing.Size(629, 19)
        Me.TextBoxCollectionKeyword.TabIndex = 0
        '
        'ContextMenuStripTree
        '
        Me.ContextMenuStripTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCSVDf, Me.ToolStripMenuItemClip})
        Me.ContextMenuStripTree.Name = "ContextMenuStripTree"
        Me.ContextMenuStripTree.Size = New System.Drawing.Size(233, 48)
        '
        'ToolStripMenuItemCSVDf
        '
        Me.ToolStripMenuItemCSVDf.Name = "ToolStripMenuItemCSVDf"
        Me.ToolStripMenuItemCSVDf.Size = New System.Drawing.Size(232, 22)
        Me.ToolStripMenuItemCSVDf.Text = "CSV比較"
        '
        'ToolStripMenuItemClip
        '
        Me.ToolStripMenuItemClip.Name = "ToolStripMenuItemClip"
        Me.ToolStripMenuItemClip.Size = New System.Drawing.Size(232, 22)
        Me.ToolStripMenuItemClip.Text = "この文字をｸﾘｯﾌﾟﾎﾞｰﾄﾞにｺﾋﾟｰ"
        '
        'ATIntegrationDfForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(673, 498)
        Me.Controls.Add(Me.TabControlCondition)
        Me.Controls.Add(Me.TreeViewResult)
        Me.Controls.Add(Me.ButtonDF)
        Me.Controls.Add(Me.TextBoxDirB)
        Me.Controls.Add(Me.TextBoxDirA)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ATIntegrationDfForm"
        Me.Text = "統合ファイル比較ツール | telvaTo"
        Me.TabControlCondition.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGVCondition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ContextMenuStripTree.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxDirB As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDirA As System.Windows.Forms.TextBox
    Friend WithEvents ButtonDF As System.Windows.Forms.Button
    Friend WithEvents TreeViewResult As System.Windows.Forms.TreeView
    Friend WithEvents TabControlCondition As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DataGVCondition As System.Windows.Forms.DataGridView
    Friend WithEvents CheckBoxKeywordNoDf As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxCollectionKeyword As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStripTree As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemCSVDf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemClip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ValA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValB As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
