<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ATCsvDfForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ATCsvDfForm))
        Me.TextBoxCsvA = New System.Windows.Forms.TextBox()
        Me.TextBoxCsvB = New System.Windows.Forms.TextBox()
        Me.SplitContainerAB = New System.Windows.Forms.SplitContainer()
        Me.DGVA = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStripCellEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemAddDummyRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDeleteDummyRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.DGVB = New System.Windows.Forms.DataGridView()
        Me.DGVMerge = New System.Windows.Forms.DataGridView()
        Me.ButtonSwitchMode = New System.Windows.Forms.Button()
        CType(Me.SplitContainerAB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerAB.Panel1.SuspendLayout()
        Me.SplitContainerAB.Panel2.SuspendLayout()
        Me.SplitContainerAB.SuspendLayout()
        CType(Me.DGVA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripCellEdit.SuspendLayout()
        CType(Me.DGVB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVMerge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBoxCsvA
        '
        Me.TextBoxCsvA.AllowDrop = True
        Me.TextBoxCsvA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCsvA.Location = New System.Drawing.Point(5, 12)
        Me.TextBoxCsvA.Name = "TextBoxCsvA"
        Me.TextBoxCsvA.Size = New System.Drawing.Size(289, 19)
        Me.TextBoxCsvA.TabIndex = 3
        '
        'TextBoxCsvB
        '
        Me.TextBoxCsvB.AllowDrop = True
        Me.TextBoxCsvB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCsvB.Location = New System.Drawing.Point(5, 37)
        Me.TextBoxCsvB.Name = "TextBoxCsvB"
        Me.TextBoxCsvB.Size = New System.Drawing.Size(289, 19)
        Me.TextBoxCsvB.TabIndex = 4
        '
        'SplitContainerAB
        '
        Me.SplitContainerAB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerAB.Location = New System.Drawing.Point(5, 62)
        Me.SplitContainerAB.Name = "SplitContainerAB"
        '
        'SplitContainerAB.Panel1
        '
        Me.SplitContainerAB.Panel1.Controls.Add(Me.DGVA)
        '
        'SplitContainerAB.Panel2
        '
        Me.SplitContainerAB.Panel2.Controls.Add(Me.DGVB)
        Me.SplitContainerAB.Size = New System.Drawing.Size(333, 188)
        Me.SplitContainerAB.SplitterDistance = 165
        Me.SplitContainerAB.TabIndex = 5
        '
        'DGVA
        '
        Me.DGVA.AllowDrop = True
        Me.DGVA.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVA.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVA.ContextMenuStrip = Me.ContextMenuStripCellEdit
        Me.DGVA.Location = New System.Drawing.Point(3, 3)
        Me.DGVA.Name = "DGVA"
        Me.DGVA.RowTemplate.Height = 21
        Me.DGVA.Size = New System.Drawing.Size(159, 182)
        Me.DGVA.TabIndex = 1
        '
        'ContextMenuStripCellEdit
        '
        Me.ContextMenuStripCellEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAddDummyRows, Me.ToolStripMenuItemDeleteDummyRows})
        Me.ContextMenuStripCellEdit.Name = "ContextMenuStripCellEdit"
        Me.ContextMenuStripCellEdit.Size = New System.Drawing.Size(153, 70)
        '
        'ToolStripMenuItemAddDummyRows
        '
        Me.ToolStripMenuItemAddDummyRows.Name = "ToolStripMenuItemAddDummyRows"
        Me.ToolStripMenuItemAddDummyRows.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemAddDummyRows.Text = "ダミー行挿入"
        '
        'ToolStripMenuItemDeleteDummyRows
        '
        Me.ToolStripMenuItemDeleteDummyRows.Name = "ToolStripMenuItemDeleteDummyRows"
        Me.ToolStripMenuItemDeleteDummyRows.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItemDeleteDummyRows.Text = "ダミー行削除"
        '
        'DGVB
        '
        Me.DGVB.AllowDrop = True
        Me.DGVB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVB.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVB.ContextMenuStrip = Me.ContextMenuStripCellEdit
        Me.DGVB.Location = New System.Drawing.Point(2, 3)
        Me.DGVB.Name = "DGVB"
        Me.DGVB.RowTemplate.Height = 21
        Me.DGVB.Size = New System.Drawing.Size(159, 182)
        Me.DGVB.TabIndex = 2
        '
        'DGVMerge
        '
        Me.DGVMerge.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVMerge.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVMerge.Location = New System.Drawing.Point(57, 12)
        Me.DGVMerge.Name = "DGVMerge"
        Me.DGVMerge.RowTemplate.Height = 21
        Me.DGVMerge.Size = New System.Drawing.Size(179, 44)
        Me.DGVMerge.TabIndex = 0
        Me.DGVMerge.Visible = False
        '
        'ButtonSwitchMode
        '
        Me.ButtonSwitchMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSwitchMode.Location = New System.Drawing.Point(300, 12)
        Me.ButtonSwitchMode.Name = "ButtonSwitchMode"
        Me.ButtonSwitchMode.Size = New System.Drawing.Size(38, 44)
        Me.ButtonSwitchMode.TabIndex = 6
        Me.ButtonSwitchMode.Text = "表示切替"
        Me.ButtonSwitchMode.UseVisualStyleBackColor = True
        '
        'ATCsvDfForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(341, 253)
        Me.Controls.Add(Me.ButtonSwitchMode)
        Me.Controls.Add(Me.DGVMerge)
        Me.Controls.Add(Me.SplitContainerAB)
        Me.Controls.Add(Me.TextBoxCsvB)
        Me.Controls.Add(Me.TextBoxCsvA)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ATCsvDfForm"
        Me.Text = "ATCsvDfForm"
        Me.SplitContainerAB.Panel1.ResumeLayout(False)
        Me.SplitContainerAB.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerAB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerAB.ResumeLayout(False)
        CType(Me.DGVA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripCellEdit.ResumeLayout(False)
        CType(Me.DGVB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVMerge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxCsvA As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxCsvB As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainerAB As System.Windows.Forms.SplitContainer
    Friend WithEvents DGVA As System.Windows.Forms.DataGridView
    Friend WithEvents DGVB As System.Windows.Forms.DataGridView
    Friend WithEvents DGVMerge As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonSwitchMode As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStripCellEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemAddDummyRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDeleteDummyRows As System.Windows.Forms.ToolStripMenuItem
End Class
