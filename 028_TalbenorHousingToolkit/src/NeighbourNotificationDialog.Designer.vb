<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NeighbourNotificationDialog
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SelectByDrawingButton = New System.Windows.Forms.Button()
        Me.AddItemButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.ExportPdfCheckBox = New System.Windows.Forms.CheckBox()
        Me.ResultsGrid = New System.Windows.Forms.DataGridView()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.SearchOptionsGroup = New System.Windows.Forms.GroupBox()
        Me.MetresRadioButton = New System.Windows.Forms.RadioButton()
        Me.FeetRadioButton = New System.Windows.Forms.RadioButton()
        Me.DistanceTextBox = New System.Windows.Forms.TextBox()
        Me.DistanceLabel = New System.Windows.Forms.Label()
        Me.ListLabel = New System.Windows.Forms.Label()
        Me.ListComboBox = New System.Windows.Forms.ComboBox()
        Me.ExportOptionsGroup = New System.Windows.Forms.GroupBox()
        Me.ExportJpegCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExportCsvCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SearchOptionsGroup.SuspendLayout()
        Me.ExportOptionsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SelectByDrawingButton
        '
        Me.SelectByDrawingButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SelectByDrawingButton.Enabled = False
        Me.SelectByDrawingButton.Location = New System.Drawing.Point(190, 398)
        Me.SelectByDrawingButton.Name = "btnDeselectAll"
        Me.SelectByDrawingButton.Size = New System.Drawing.Size(85, 25)
        Me.SelectByDrawingButton.TabIndex = 16
        Me.SelectByDrawingButton.Text = "De-Select All"
        Me.SelectByDrawingButton.UseVisualStyleBackColor = True
        '
        'AddItemButton
        '
        Me.AddItemButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AddItemButton.Enabled = False
        Me.AddItemButton.Location = New System.Drawing.Point(99, 398)
        Me.AddItemButton.Name = "btnSelectDelete"
        Me.AddItemButton.Size = New System.Drawing.Size(85, 25)
        Me.AddItemButton.TabIndex = 15
        Me.AddItemButton.Text = "Delete"
        Me.AddItemButton.UseVisualStyleBackColor = True
        '
        'ExportButton
        '
        Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExportButton.Enabled = False
        Me.ExportButton.Location = New System.Drawing.Point(281, 398)
        Me.ExportButton.Name = "btnSelectAdd"
        Me.ExportButton.Size = New System.Drawing.Size(85, 25)
        Me.ExportButton.TabIndex = 14
        Me.ExportButton.Text = "Add Item"
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'ExportPdfCheckBox
        '
        Me.ExportPdfCheckBox.AutoSize = True
        Me.ExportPdfCheckBox.Location = New System.Drawing.Point(5, 102)
        Me.ExportPdfCheckBox.Name = "ckbExcel"
        Me.ExportPdfCheckBox.Size = New System.Drawing.Size(79, 17)
        Me.ExportPdfCheckBox.TabIndex = 3
        Me.ExportPdfCheckBox.Text = "Export .CSV"
        Me.ExportPdfCheckBox.UseVisualStyleBackColor = True
        '
        'ResultsGrid
        '
        Me.ResultsGrid.AllowUserToAddRows = False
        Me.ResultsGrid.AllowUserToDeleteRows = False
        Me.ResultsGrid.AllowUserToOrderColumns = True
        Me.ResultsGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightCyan
        Me.ResultsGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ResultsGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ResultsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultsGrid.Location = New System.Drawing.Point(12, 167)
        Me.ResultsGrid.MultiSelect = False
        Me.ResultsGrid.Name = "dgvItems"
        Me.ResultsGrid.ReadOnly = True
        Me.ResultsGrid.RowHeadersVisible = False
        Me.ResultsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsGrid.Size = New System.Drawing.Size(445, 222)
        Me.ResultsGrid.TabIndex = 13
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(372, 398)
        Me.CancelButton.Name = "btnOk"
        Me.CancelButton.Size = New System.Drawing.Size(85, 25)
        Me.CancelButton.TabIndex = 12
        Me.CancelButton.Text = "OK"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'SearchButton
        '
        Me.SearchButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SearchButton.Location = New System.Drawing.Point(10, 398)
        Me.SearchButton.Name = "btnCancel"
        Me.SearchButton.Size = New System.Drawing.Size(85, 25)
        Me.SearchButton.TabIndex = 11
        Me.SearchButton.Text = "Display circle"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'SearchOptionsGroup
        '
        Me.SearchOptionsGroup.Controls.Add(Me.MetresRadioButton)
        Me.SearchOptionsGroup.Controls.Add(Me.FeetRadioButton)
        Me.SearchOptionsGroup.Controls.Add(Me.DistanceTextBox)
        Me.SearchOptionsGroup.Controls.Add(Me.DistanceLabel)
        Me.SearchOptionsGroup.Controls.Add(Me.ListLabel)
        Me.SearchOptionsGroup.Controls.Add(Me.ListComboBox)
        Me.SearchOptionsGroup.Location = New System.Drawing.Point(12, 12)
        Me.SearchOptionsGroup.Name = "grpFind"
        Me.SearchOptionsGroup.Size = New System.Drawing.Size(212, 136)
        Me.SearchOptionsGroup.TabIndex = 9
        Me.SearchOptionsGroup.TabStop = False
        Me.SearchOptionsGroup.Text = "Display circle"
        '
        'MetresRadioButton
        '
        Me.MetresRadioButton.AutoSize = True
        Me.MetresRadioButton.Checked = True
        Me.MetresRadioButton.Location = New System.Drawing.Point(128, 80)
        Me.MetresRadioButton.Name = "rbnKilometres"
        Me.MetresRadioButton.Size = New System.Drawing.Size(57, 17)
        Me.MetresRadioButton.TabIndex = 5
        Me.MetresRadioButton.TabStop = True
        Me.MetresRadioButton.Text = "metres"
        Me.MetresRadioButton.UseVisualStyleBackColor = True
        '
        'FeetRadioButton
        '
        Me.FeetRadioButton.AutoSize = True
        Me.FeetRadioButton.Location = New System.Drawing.Point(128, 104)
        Me.FeetRadioButton.Name = "rbnFeet"
        Me.FeetRadioButton.Size = New System.Drawing.Size(46, 17)
        Me.FeetRadioButton.TabIndex = 4
        Me.FeetRadioButton.Text = "feet"
        Me.FeetRadioButton.UseVisualStyleBackColor = True
        '
        'DistanceTextBox
        '
        Me.DistanceTextBox.Location = New System.Drawing.Point(25, 94)
        Me.DistanceTextBox.Name = "txtDistance"
        Me.DistanceTextBox.Size = New System.Drawing.Size(81, 20)
        Me.DistanceTextBox.TabIndex = 3
        '
        'DistanceLabel
        '
        Me.DistanceLabel.AutoSize = True
        Me.DistanceLabel.Location = New System.Drawing.Point(24, 78)
        Me.DistanceLabel.Name = "lblFrom"
        Me.DistanceLabel.Size = New System.Drawing.Size(80, 13)
        Me.DistanceLabel.TabIndex = 2
        Me.DistanceLabel.Text = "Max distance of"
        '
        'ListLabel
        '
        Me.ListLabel.AutoSize = True
        Me.ListLabel.Location = New System.Drawing.Point(22, 18)
        Me.ListLabel.Name = "lblLayer"
        Me.ListLabel.Size = New System.Drawing.Size(92, 13)
        Me.ListLabel.TabIndex = 1
        Me.ListLabel.Text = "Select layer to find"
        '
        'ListComboBox
        '
        Me.ListComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListComboBox.FormattingEnabled = True
        Me.ListComboBox.Location = New System.Drawing.Point(25, 36)
        Me.ListComboBox.Name = "cmbProperty"
        Me.ListComboBox.Size = New System.Drawing.Size(170, 21)
        Me.ListComboBox.TabIndex = 0
        '
        'ExportOptionsGroup
        '
        Me.ExportOptionsGroup.Controls.Add(Me.ExportPdfCheckBox)
        Me.ExportOptionsGroup.Controls.Add(Me.ExportJpegCheckBox)
        Me.ExportOptionsGroup.Controls.Add(Me.ExportCsvCheckBox)
        Me.ExportOptionsGroup.Location = New System.Drawing.Point(230, 12)
        Me.ExportOptionsGroup.Name = "grpOutput"
        Me.ExportOptionsGroup.Size = New System.Drawing.Size(93, 136)
        Me.ExportOptionsGroup.TabIndex = 10
        Me.ExportOptionsGroup.TabStop = False
        Me.ExportOptionsGroup.Text = "Outputs"
        '
        'ExportJpegCheckBox
        '
        Me.ExportJpegCheckBox.AutoSize = True
        Me.ExportJpegCheckBox.Location = New System.Drawing.Point(6, 63)
        Me.ExportJpegCheckBox.Name = "ckbPdf"
        Me.ExportJpegCheckBox.Size = New System.Drawing.Size(78, 17)
        Me.ExportJpegCheckBox.TabIndex = 2
        Me.ExportJpegCheckBox.Text = "Export .PDF"
        Me.ExportJpegCheckBox.UseVisualStyleBackColor = True
        '
        'ExportCsvCheckBox
        '
        Me.ExportCsvCheckBox.AutoSize = True
        Me.ExportCsvCheckBox.Location = New System.Drawing.Point(8, 24)
        Me.ExportCsvCheckBox.Name = "ckbJpeg"
        Me.ExportCsvCheckBox.Size = New System.Drawing.Size(47, 17)
        Me.ExportCsvCheckBox.TabIndex = 1
        Me.ExportCsvCheckBox.Text = "JPEG"
        Me.ExportCsvCheckBox.UseVisualStyleBackColor = True
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 150)
        Me.StatusLabel.Name = "lblCount"
        Me.StatusLabel.Size = New System.Drawing.Size(40, 13)
        Me.StatusLabel.TabIndex = 18
        Me.StatusLabel.Text = "Count:"
        '
        'NeighbourNotificationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 435)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SelectByDrawingButton)
        Me.Controls.Add(Me.AddItemButton)
        Me.Controls.Add(Me.ExportButton)
        Me.Controls.Add(Me.ResultsGrid)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SearchButton)
        Me.Controls.Add(Me.SearchOptionsGroup)
        Me.Controls.Add(Me.ExportOptionsGroup)
        Me.MinimumSize = New System.Drawing.Size(485, 451)
        Me.Name = "NeighbourNotificationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Neighbour Notification Tool"
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SearchOptionsGroup.ResumeLayout(False)
        Me.SearchOptionsGroup.PerformLayout()
        Me.ExportOptionsGroup.ResumeLayout(False)
        Me.ExportOptionsGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SelectByDrawingButton As System.Windows.Forms.Button
    Friend WithEvents AddItemButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents ExportPdfCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ResultsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents SearchOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MetresRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FeetRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DistanceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DistanceLabel As System.Windows.Forms.Label
    Friend WithEvents ListLabel As System.Windows.Forms.Label
    Friend WithEvents ListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ExportOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ExportJpegCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExportCsvCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
End Class
