<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormUserGrid
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormUserGrid))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.GridSizeGroupBox = New System.Windows.Forms.GroupBox()
        Me.RowCountBox = New System.Windows.Forms.TextBox()
        Me.ColumnCountBox = New System.Windows.Forms.TextBox()
        Me.RowCountLabel = New System.Windows.Forms.Label()
        Me.ColumnCountLabel = New System.Windows.Forms.Label()
        Me.CellSizeGroupBox = New System.Windows.Forms.GroupBox()
        Me.CellHeightBox = New System.Windows.Forms.TextBox()
        Me.CellHeightLabel = New System.Windows.Forms.Label()
        Me.CellWidthBox = New System.Windows.Forms.TextBox()
        Me.CellWidthLabel = New System.Windows.Forms.Label()
        Me.GridRadioButton = New System.Windows.Forms.RadioButton()
        Me.ScaleRadioButton = New System.Windows.Forms.RadioButton()
        Me.TemplateLabel = New System.Windows.Forms.Label()
        Me.TemplateComboBox = New System.Windows.Forms.ComboBox()
        Me.GridSettingsPanel = New System.Windows.Forms.Panel()
        Me.ScaleSettingsPanel = New System.Windows.Forms.Panel()
        Me.OverlayLabel = New System.Windows.Forms.Label()
        Me.OverlayComboBox = New System.Windows.Forms.ComboBox()
        Me.DatasetLabel = New System.Windows.Forms.Label()
        Me.DatasetComboBox = New System.Windows.Forms.ComboBox()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.ModeComboBox = New System.Windows.Forms.ComboBox()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.OverlapLabel = New System.Windows.Forms.Label()
        Me.OverlapComboBox = New System.Windows.Forms.ComboBox()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.ScaleComboBox = New System.Windows.Forms.ComboBox()
        Me.GridSizeGroupBox.SuspendLayout
        Me.CellSizeGroupBox.SuspendLayout
        Me.GridSettingsPanel.SuspendLayout
        Me.ScaleSettingsPanel.SuspendLayout
        Me.SuspendLayout
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(298, 449)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(71, 24)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.TabStop = false
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = true
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(221, 449)
        Me.OkButton.Name = "btnOkay"
        Me.OkButton.Size = New System.Drawing.Size(71, 24)
        Me.OkButton.TabIndex = 1
        Me.OkButton.TabStop = false
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = true
        '
        'GridSizeGroupBox
        '
        Me.GridSizeGroupBox.Controls.Add(Me.RowCountBox)
        Me.GridSizeGroupBox.Controls.Add(Me.ColumnCountBox)
        Me.GridSizeGroupBox.Controls.Add(Me.RowCountLabel)
        Me.GridSizeGroupBox.Controls.Add(Me.ColumnCountLabel)
        Me.GridSizeGroupBox.Location = New System.Drawing.Point(10, 7)
        Me.GridSizeGroupBox.Name = "grpMapSheet"
        Me.GridSizeGroupBox.Size = New System.Drawing.Size(171, 72)
        Me.GridSizeGroupBox.TabIndex = 2
        Me.GridSizeGroupBox.TabStop = false
        Me.GridSizeGroupBox.Text = "Map Sheet Size (mm)"
        '
        'RowCountBox
        '
        Me.RowCountBox.Location = New System.Drawing.Point(95, 43)
        Me.RowCountBox.Name = "txtLength"
        Me.RowCountBox.Size = New System.Drawing.Size(60, 20)
        Me.RowCountBox.TabIndex = 3
        '
        'ColumnCountBox
        '
        Me.ColumnCountBox.Location = New System.Drawing.Point(95, 17)
        Me.ColumnCountBox.Name = "txtWidth"
        Me.ColumnCountBox.Size = New System.Drawing.Size(60, 20)
        Me.ColumnCountBox.TabIndex = 2
        '
        'RowCountLabel
        '
        Me.RowCountLabel.AutoSize = true
        Me.RowCountLabel.Location = New System.Drawing.Point(7, 46)
        Me.RowCountLabel.Name = "lblWidth"
        Me.RowCountLabel.Size = New System.Drawing.Size(67, 13)
        Me.RowCountLabel.TabIndex = 1
        Me.RowCountLabel.Text = "X Dimension"
        '
        'ColumnCountLabel
        '
        Me.ColumnCountLabel.AutoSize = true
        Me.ColumnCountLabel.Location = New System.Drawing.Point(7, 20)
        Me.ColumnCountLabel.Name = "lblLength"
        Me.ColumnCountLabel.Size = New System.Drawing.Size(79, 13)
        Me.ColumnCountLabel.TabIndex = 0
        Me.ColumnCountLabel.Text = "Y Dimension"
        '
        'CellSizeGroupBox
        '
        Me.CellSizeGroupBox.Controls.Add(Me.CellHeightBox)
        Me.CellSizeGroupBox.Controls.Add(Me.CellHeightLabel)
        Me.CellSizeGroupBox.Controls.Add(Me.CellWidthBox)
        Me.CellSizeGroupBox.Controls.Add(Me.CellWidthLabel)
        Me.CellSizeGroupBox.Location = New System.Drawing.Point(10, 85)
        Me.CellSizeGroupBox.Name = "grpMarginBorder"
        Me.CellSizeGroupBox.Size = New System.Drawing.Size(171, 75)
        Me.CellSizeGroupBox.TabIndex = 3
        Me.CellSizeGroupBox.TabStop = false
        Me.CellSizeGroupBox.Text = "Margin Around Map (mm)"
        '
        'CellHeightBox
        '
        Me.CellHeightBox.Location = New System.Drawing.Point(95, 45)
        Me.CellHeightBox.Name = "txtMarginRight"
        Me.CellHeightBox.Size = New System.Drawing.Size(60, 20)
        Me.CellHeightBox.TabIndex = 5
        '
        'CellHeightLabel
        '
        Me.CellHeightLabel.AutoSize = true
        Me.CellHeightLabel.Location = New System.Drawing.Point(6, 48)
        Me.CellHeightLabel.Name = "lblMarginRight"
        Me.CellHeightLabel.Size = New System.Drawing.Size(38, 13)
        Me.CellHeightLabel.TabIndex = 4
        Me.CellHeightLabel.Text = "Right"
        '
        'CellWidthBox
        '
        Me.CellWidthBox.Location = New System.Drawing.Point(95, 19)
        Me.CellWidthBox.Name = "txtMarginLeft"
        Me.CellWidthBox.Size = New System.Drawing.Size(60, 20)
        Me.CellWidthBox.TabIndex = 4
        '
        'CellWidthLabel
        '
        Me.CellWidthLabel.AutoSize = true
        Me.CellWidthLabel.Location = New System.Drawing.Point(6, 22)
        Me.CellWidthLabel.Name = "lblMarginLeft"
        Me.CellWidthLabel.Size = New System.Drawing.Size(35, 13)
        Me.CellWidthLabel.TabIndex = 0
        Me.CellWidthLabel.Text = "Left"
        '
        'GridRadioButton
        '
        Me.GridRadioButton.AutoSize = true
        Me.GridRadioButton.Location = New System.Drawing.Point(26, 22)
        Me.GridRadioButton.Name = "rdoBorder"
        Me.GridRadioButton.Size = New System.Drawing.Size(84, 17)
        Me.GridRadioButton.TabIndex = 4
        Me.GridRadioButton.TabStop = true
        Me.GridRadioButton.Text = "Whole Sheet"
        Me.GridRadioButton.UseVisualStyleBackColor = true
        '
        'ScaleRadioButton
        '
        Me.ScaleRadioButton.AutoSize = true
        Me.ScaleRadioButton.Location = New System.Drawing.Point(26, 216)
        Me.ScaleRadioButton.Name = "rdoMargin"
        Me.ScaleRadioButton.Size = New System.Drawing.Size(82, 17)
        Me.ScaleRadioButton.TabIndex = 5
        Me.ScaleRadioButton.TabStop = true
        Me.ScaleRadioButton.Text = "Margin Only"
        Me.ScaleRadioButton.UseVisualStyleBackColor = true
        '
        'TemplateLabel
        '
        Me.TemplateLabel.AutoSize = true
        Me.TemplateLabel.Location = New System.Drawing.Point(57, 43)
        Me.TemplateLabel.Name = "lblTemplate"
        Me.TemplateLabel.Size = New System.Drawing.Size(51, 13)
        Me.TemplateLabel.TabIndex = 15
        Me.TemplateLabel.Text = "Template"
        '
        'TemplateComboBox
        '
        Me.TemplateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TemplateComboBox.FormattingEnabled = true
        Me.TemplateComboBox.Location = New System.Drawing.Point(114, 40)
        Me.TemplateComboBox.Name = "cmbTemplate"
        Me.TemplateComboBox.Size = New System.Drawing.Size(219, 21)
        Me.TemplateComboBox.TabIndex = 14
        '
        'GridSettingsPanel
        '
        Me.GridSettingsPanel.Controls.Add(Me.CellSizeGroupBox)
        Me.GridSettingsPanel.Controls.Add(Me.GridSizeGroupBox)
        Me.GridSettingsPanel.Location = New System.Drawing.Point(54, 40)
        Me.GridSettingsPanel.Name = "pnlMapSheet"
        Me.GridSettingsPanel.Size = New System.Drawing.Size(293, 170)
        Me.GridSettingsPanel.TabIndex = 18
        '
        'ScaleSettingsPanel
        '
        Me.ScaleSettingsPanel.Controls.Add(Me.OverlayLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.OverlayComboBox)
        Me.ScaleSettingsPanel.Controls.Add(Me.DatasetLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.DatasetComboBox)
        Me.ScaleSettingsPanel.Controls.Add(Me.ModeLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.ModeComboBox)
        Me.ScaleSettingsPanel.Controls.Add(Me.SummaryLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.OverlapLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.OverlapComboBox)
        Me.ScaleSettingsPanel.Controls.Add(Me.ScaleLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.ScaleComboBox)
        Me.ScaleSettingsPanel.Controls.Add(Me.TemplateLabel)
        Me.ScaleSettingsPanel.Controls.Add(Me.TemplateComboBox)
        Me.ScaleSettingsPanel.Location = New System.Drawing.Point(5, 236)
        Me.ScaleSettingsPanel.Name = "pnlBorderTop"
        Me.ScaleSettingsPanel.Size = New System.Drawing.Size(370, 210)
        Me.ScaleSettingsPanel.TabIndex = 19
        '
        'OverlayLabel
        '
        Me.OverlayLabel.AutoSize = true
        Me.OverlayLabel.Location = New System.Drawing.Point(57, 154)
        Me.OverlayLabel.Name = "lblResultGrid"
        Me.OverlayLabel.Size = New System.Drawing.Size(47, 13)
        Me.OverlayLabel.TabIndex = 29
        Me.OverlayLabel.Text = "Result:"
        '
        'OverlayComboBox
        '
        Me.OverlayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OverlayComboBox.FormattingEnabled = true
        Me.OverlayComboBox.Location = New System.Drawing.Point(114, 151)
        Me.OverlayComboBox.Name = "cmbScale"
        Me.OverlayComboBox.Size = New System.Drawing.Size(93, 21)
        Me.OverlayComboBox.TabIndex = 28
        '
        'DatasetLabel
        '
        Me.DatasetLabel.AutoSize = true
        Me.DatasetLabel.Location = New System.Drawing.Point(57, 127)
        Me.DatasetLabel.Name = "lblScale"
        Me.DatasetLabel.Size = New System.Drawing.Size(27, 13)
        Me.DatasetLabel.TabIndex = 27
        Me.DatasetLabel.Text = "Scale"
        '
        'DatasetComboBox
        '
        Me.DatasetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DatasetComboBox.FormattingEnabled = true
        Me.DatasetComboBox.Location = New System.Drawing.Point(114, 124)
        Me.DatasetComboBox.Name = "cmbOverlap"
        Me.DatasetComboBox.Size = New System.Drawing.Size(93, 21)
        Me.DatasetComboBox.TabIndex = 26
        '
        'ModeLabel
        '
        Me.ModeLabel.AutoSize = true
        Me.ModeLabel.Location = New System.Drawing.Point(57, 16)
        Me.ModeLabel.Name = "lblOverlap"
        Me.ModeLabel.Size = New System.Drawing.Size(42, 13)
        Me.ModeLabel.TabIndex = 25
        Me.ModeLabel.Text = "Overlap"
        '
        'ModeComboBox
        '
        Me.ModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModeComboBox.FormattingEnabled = true
        Me.ModeComboBox.Location = New System.Drawing.Point(114, 13)
        Me.ModeComboBox.Name = "lblPlacement"
        Me.ModeComboBox.Size = New System.Drawing.Size(219, 21)
        Me.ModeComboBox.TabIndex = 24
        '
        'SummaryLabel
        '
        Me.SummaryLabel.AutoSize = true
        Me.SummaryLabel.Location = New System.Drawing.Point(111, 182)
        Me.SummaryLabel.Name = "cmbPlacement"
        Me.SummaryLabel.Size = New System.Drawing.Size(40, 13)
        Me.SummaryLabel.TabIndex = 23
        Me.SummaryLabel.Text = "Preset"
        '
        'OverlapLabel
        '
        Me.OverlapLabel.AutoSize = true
        Me.OverlapLabel.Location = New System.Drawing.Point(57, 100)
        Me.OverlapLabel.Name = "lblMap"
        Me.OverlapLabel.Size = New System.Drawing.Size(44, 13)
        Me.OverlapLabel.TabIndex = 21
        Me.OverlapLabel.Text = "Reduce"
        '
        'OverlapComboBox
        '
        Me.OverlapComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OverlapComboBox.FormattingEnabled = true
        Me.OverlapComboBox.Location = New System.Drawing.Point(114, 97)
        Me.OverlapComboBox.Name = "cmbList"
        Me.OverlapComboBox.Size = New System.Drawing.Size(93, 21)
        Me.OverlapComboBox.TabIndex = 20
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = true
        Me.ScaleLabel.Location = New System.Drawing.Point(57, 70)
        Me.ScaleLabel.Name = ResourceStrings.GetString(-268135830)
        Me.ScaleLabel.Size = New System.Drawing.Size(34, 13)
        Me.ScaleLabel.TabIndex = 19
        Me.ScaleLabel.Text = ResourceStrings.GetString(-268131241)
        '
        'ScaleComboBox
        '
        Me.ScaleComboBox.FormattingEnabled = true
        Me.ScaleComboBox.Location = New System.Drawing.Point(114, 67)
        Me.ScaleComboBox.Name = ResourceStrings.GetString(-268125644)
        Me.ScaleComboBox.Size = New System.Drawing.Size(93, 21)
        Me.ScaleComboBox.TabIndex = 18
        '
        'FormUserGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(381, 485)
        Me.Controls.Add(Me.ScaleSettingsPanel)
        Me.Controls.Add(Me.GridSettingsPanel)
        Me.Controls.Add(Me.ScaleRadioButton)
        Me.Controls.Add(Me.GridRadioButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FormUserGrid"
        Me.Text = "User Grid Parameters"
        Me.GridSizeGroupBox.ResumeLayout(false)
        Me.GridSizeGroupBox.PerformLayout
        Me.CellSizeGroupBox.ResumeLayout(false)
        Me.CellSizeGroupBox.PerformLayout
        Me.GridSettingsPanel.ResumeLayout(false)
        Me.ScaleSettingsPanel.ResumeLayout(false)
        Me.ScaleSettingsPanel.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents CancelButton As Button
    Friend WithEvents OkButton As Button
    Friend WithEvents GridSizeGroupBox As GroupBox
    Friend WithEvents RowCountBox As TextBox
    Friend WithEvents ColumnCountBox As TextBox
    Friend WithEvents RowCountLabel As Label
    Friend WithEvents ColumnCountLabel As Label
    Friend WithEvents CellSizeGroupBox As GroupBox
    Friend WithEvents CellHeightBox As TextBox
    Friend WithEvents CellHeightLabel As Label
    Friend WithEvents CellWidthBox As TextBox
    Friend WithEvents CellWidthLabel As Label
    Friend WithEvents GridRadioButton As RadioButton
    Friend WithEvents ScaleRadioButton As RadioButton
    Friend WithEvents TemplateLabel As Label
    Friend WithEvents TemplateComboBox As ComboBox
    Friend WithEvents GridSettingsPanel As Panel
    Friend WithEvents ScaleSettingsPanel As Panel
    Friend WithEvents ScaleLabel As Label
    Friend WithEvents ScaleComboBox As ComboBox
    Friend WithEvents OverlapLabel As Label
    Friend WithEvents OverlapComboBox As ComboBox
    Friend WithEvents SummaryLabel As Label
    Friend WithEvents ModeLabel As Label
    Friend WithEvents ModeComboBox As ComboBox
    Friend WithEvents OverlayLabel As Label
    Friend WithEvents OverlayComboBox As ComboBox
    Friend WithEvents DatasetLabel As Label
    Friend WithEvents DatasetComboBox As ComboBox
End Class
