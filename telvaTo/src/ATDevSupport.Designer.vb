<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ATDevSupport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ATDevSupport))
        Me.TreeViewResult = New System.Windows.Forms.TreeView()
        Me.GroupBoxDestRoot = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RadioButtonEnvB = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEnvA = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBoxFilterType = New System.Windows.Forms.GroupBox()
        Me.RadioButtonSelFltOther = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSelFltTime = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumericUpDownBackVal = New System.Windows.Forms.NumericUpDown()
        Me.ButtonExecute = New System.Windows.Forms.Button()
        Me.ComboBoxBackValUnit = New System.Windows.Forms.ComboBox()
        Me.ButtonPreImport = New System.Windows.Forms.Button()
        Me.GroupBoxDestRoot.SuspendLayout()
        Me.GroupBoxFilterType.SuspendLayout()
        CType(Me.NumericUpDownBackVal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TreeViewResult
        '
        Me.TreeViewResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeViewResult.Location = New System.Drawing.Point(12, 175)
        Me.TreeViewResult.Name = "TreeViewResult"
        Me.TreeViewResult.Size = New System.Drawing.Size(458, 75)
        Me.TreeViewResult.TabIndex = 34
        '
        'GroupBoxDestRoot
        '
        Me.GroupBoxDestRoot.Controls.Add(Me.Label6)
        Me.GroupBoxDestRoot.Controls.Add(Me.Label5)
        Me.GroupBoxDestRoot.Controls.Add(Me.RadioButtonEnvB)
        Me.GroupBoxDestRoot.Controls.Add(Me.RadioButtonEnvA)
        Me.GroupBoxDestRoot.Location = New System.Drawing.Point(12, 41)
        Me.GroupBoxDestRoot.Name = "GroupBoxDestRoot"
        Me.GroupBoxDestRoot.Size = New System.Drawing.Size(145, 66)
        Me.GroupBoxDestRoot.TabIndex = 39
        Me.GroupBoxDestRoot.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(50, 44)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 12)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "環境S"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(50, 19)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 12)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "環境H"
        '
        'RadioButtonEnvB
        '
        Me.RadioButtonEnvB.AutoSize = True
        Me.RadioButtonEnvB.Location = New System.Drawing.Point(26, 43)
        Me.RadioButtonEnvB.Name = "RadioButtonEnvB"
        Me.RadioButtonEnvB.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonEnvB.TabIndex = 1
        Me.RadioButtonEnvB.UseVisualStyleBackColor = True
        '
        'RadioButtonEnvA
        '
        Me.RadioButtonEnvA.AutoSize = True
        Me.RadioButtonEnvA.Location = New System.Drawing.Point(26, 18)
        Me.RadioButtonEnvA.Name = "RadioButtonEnvA"
        Me.RadioButtonEnvA.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonEnvA.TabIndex = 0
        Me.RadioButtonEnvA.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "環境選択"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "抽出方法"
        '
        'GroupBoxFilterType
        '
        Me.GroupBoxFilterType.Controls.Add(Me.RadioButtonSelFltOther)
        Me.GroupBoxFilterType.Controls.Add(Me.RadioButtonSelFltTime)
        Me.GroupBoxFilterType.Controls.Add(Me.Label3)
        Me.GroupBoxFilterType.Controls.Add(Me.Label4)
        Me.GroupBoxFilterType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBoxFilterType.Location = New System.Drawing.Point(12, 113)
        Me.GroupBoxFilterType.Name = "GroupBoxFilterType"
        Me.GroupBoxFilterType.Size = New System.Drawing.Size(372, 56)
        Me.GroupBoxFilterType.TabIndex = 41
        Me.GroupBoxFilterType.TabStop = False
        '
        'RadioButtonSelFltOther
        '
        Me.RadioButtonSelFltOther.AutoSize = True
        Me.RadioButtonSelFltOther.Location = New System.Drawing.Point(26, 34)
        Me.RadioButtonSelFltOther.Name = "RadioButtonSelFltOther"
        Me.RadioButtonSelFltOther.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonSelFltOther.TabIndex = 1
        Me.RadioButtonSelFltOther.TabStop = True
        Me.RadioButtonSelFltOther.UseVisualStyleBackColor = True
        '
        'RadioButtonSelFltTime
        '
        Me.RadioButtonSelFltTime.AutoSize = True
        Me.RadioButtonSelFltTime.Location = New System.Drawing.Point(26, 14)
        Me.RadioButtonSelFltTime.Name = "RadioButtonSelFltTime"
        Me.RadioButtonSelFltTime.Size = New System.Drawing.Size(14, 13)
        Me.RadioButtonSelFltTime.TabIndex = 0
        Me.RadioButtonSelFltTime.TabStop = True
        Me.RadioButtonSelFltTime.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(151, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(192, 12)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "以内に更新されたファイルを対象とする。"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(50, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(276, 12)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "もう一方のファイル情報と内容が違うファイルを対象とする。"
        '
        'NumericUpDownBackVal
        '
        Me.NumericUpDownBackVal.Location = New System.Drawing.Point(64, 125)
        Me.NumericUpDownBackVal.Name = "NumericUpDownBackVal"
        Me.NumericUpDownBackVal.Size = New System.Drawing.Size(37, 19)
        Me.NumericUpDownBackVal.TabIndex = 45
        '
        'ButtonExecute
        '
        Me.ButtonExecute.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExecute.Location = New System.Drawing.Point(390, 120)
        Me.ButtonExecute.Name = "ButtonExecute"
        Me.ButtonExecute.Size = New System.Drawing.Size(80, 49)
        Me.ButtonExecute.TabIndex = 46
        Me.ButtonExecute.Text = "抽　出"
        Me.ButtonExecute.UseVisualStyleBackColor = True
        '
        'ComboBoxBackValUnit
        '
        Me.ComboBoxBackValUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxBackValUnit.FormattingEnabled = True
        Me.ComboBoxBackValUnit.Location = New System.Drawing.Point(106, 124)
        Me.ComboBoxBackValUnit.Name = "ComboBoxBackValUnit"
        Me.ComboBoxBackValUnit.Size = New System.Drawing.Size(51, 20)
        Me.ComboBoxBackValUnit.TabIndex = 47
        '
        'ButtonPreImport
        '
        Me.ButtonPreImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPreImport.Location = New System.Drawing.Point(390, 58)
        Me.ButtonPreImport.Name = "ButtonPreImport"
        Me.ButtonPreImport.Size = New System.Drawing.Size(80, 49)
        Me.ButtonPreImport.TabIndex = 48
        Me.ButtonPreImport.Text = "受入確認"
        Me.ButtonPreImport.UseVisualStyleBackColor = True
        '
        'ATDevSupport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 262)
        Me.Controls.Add(Me.ButtonPreImport)
        Me.Controls.Add(Me.ButtonExecute)
        Me.Controls.Add(Me.ComboBoxBackValUnit)
        Me.Controls.Add(Me.NumericUpDownBackVal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBoxFilterType)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TreeViewResult)
        Me.Controls.Add(Me.GroupBoxDestRoot)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ATDevSupport"
        Me.Text = "ATDevSupport"
        Me.GroupBoxDestRoot.ResumeLayout(False)
        Me.GroupBoxDestRoot.PerformLayout()
        Me.GroupBoxFilterType.ResumeLayout(False)
        Me.GroupBoxFilterType.PerformLayout()
        CType(Me.NumericUpDownBackVal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TreeViewResult As System.Windows.Forms.TreeView
    Friend WithEvents GroupBoxDestRoot As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonEnvB As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonEnvA As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxFilterType As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonSelFltOther As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSelFltTime As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownBackVal As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonExecute As System.Windows.Forms.Button
    Friend WithEvents ComboBoxBackValUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ButtonPreImport As System.Windows.Forms.Button
End Class
