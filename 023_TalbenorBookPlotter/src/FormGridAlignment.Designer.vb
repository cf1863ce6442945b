<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGridAlignment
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormGridAlignment))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.VerticalStyleCombo = New System.Windows.Forms.ComboBox()
        Me.VerticalLabel = New System.Windows.Forms.Label()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.HorizontalStyleCombo = New System.Windows.Forms.ComboBox()
        Me.HorizontalLabel = New System.Windows.Forms.Label()
        Me.GridImages = New System.Windows.Forms.ImageList(Me.components)
        Me.GridPanel.SuspendLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(197, 129)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.TabStop = False
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(106, 129)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.TabStop = False
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.VerticalStyleCombo)
        Me.GridPanel.Controls.Add(Me.VerticalLabel)
        Me.GridPanel.Controls.Add(Me.PreviewBox)
        Me.GridPanel.Controls.Add(Me.HorizontalStyleCombo)
        Me.GridPanel.Controls.Add(Me.HorizontalLabel)
        Me.GridPanel.Location = New System.Drawing.Point(12, 12)
        Me.GridPanel.Name = "panelGridAlignment"
        Me.GridPanel.Size = New System.Drawing.Size(260, 101)
        Me.GridPanel.TabIndex = 2
        '
        'VerticalStyleCombo
        '
        Me.VerticalStyleCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VerticalStyleCombo.FormattingEnabled = True
        Me.VerticalStyleCombo.Items.AddRange(New Object() {"Top", "Center", "Bottom"})
        Me.VerticalStyleCombo.Location = New System.Drawing.Point(77, 59)
        Me.VerticalStyleCombo.Name = "comboBoxVertical"
        Me.VerticalStyleCombo.Size = New System.Drawing.Size(87, 21)
        Me.VerticalStyleCombo.TabIndex = 4
        '
        'VerticalLabel
        '
        Me.VerticalLabel.AutoSize = True
        Me.VerticalLabel.Location = New System.Drawing.Point(14, 62)
        Me.VerticalLabel.Name = "labelVertical"
        Me.VerticalLabel.Size = New System.Drawing.Size(45, 13)
        Me.VerticalLabel.TabIndex = 3
        Me.VerticalLabel.Text = "Vertical:"
        '
        'PreviewBox
        '
        Me.PreviewBox.Location = New System.Drawing.Point(185, 15)
        Me.PreviewBox.Name = "pictureBoxGridAlignment"
        Me.PreviewBox.Size = New System.Drawing.Size(65, 65)
        Me.PreviewBox.TabIndex = 2
        Me.PreviewBox.TabStop = False
        '
        'HorizontalStyleCombo
        '
        Me.HorizontalStyleCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HorizontalStyleCombo.FormattingEnabled = True
        Me.HorizontalStyleCombo.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.HorizontalStyleCombo.Location = New System.Drawing.Point(77, 15)
        Me.HorizontalStyleCombo.Name = "comboBoxHorizontal"
        Me.HorizontalStyleCombo.Size = New System.Drawing.Size(87, 21)
        Me.HorizontalStyleCombo.TabIndex = 1
        '
        'HorizontalLabel
        '
        Me.HorizontalLabel.AutoSize = True
        Me.HorizontalLabel.Location = New System.Drawing.Point(14, 18)
        Me.HorizontalLabel.Name = "labelHorizontal"
        Me.HorizontalLabel.Size = New System.Drawing.Size(57, 13)
        Me.HorizontalLabel.TabIndex = 0
        Me.HorizontalLabel.Text = "Horizontal:"
        '
        'GridImages
        '
        Me.GridImages.ImageStream = CType(resources.GetObject("imageListGridAlignment.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.GridImages.TransparentColor = System.Drawing.Color.Transparent
        Me.GridImages.Images.SetKeyName(0, "AlignLeftTop")
        Me.GridImages.Images.SetKeyName(1, "AlignCenterTop")
        Me.GridImages.Images.SetKeyName(2, "AlignRightTop")
        Me.GridImages.Images.SetKeyName(3, "AlignLeftMiddle")
        Me.GridImages.Images.SetKeyName(4, "AlignCenterMiddle")
        Me.GridImages.Images.SetKeyName(5, "AlignRightMiddle")
        Me.GridImages.Images.SetKeyName(6, "AlignLeftBottom")
        Me.GridImages.Images.SetKeyName(7, "AlignCenterBottom")
        Me.GridImages.Images.SetKeyName(8, "AlignRightBottom")
        '
        'FormGridAlignment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 164)
        Me.Controls.Add(Me.GridPanel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormGridAlignment"
        Me.Text = "Grid Alignment"
        Me.GridPanel.ResumeLayout(False)
        Me.GridPanel.PerformLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents GridPanel As System.Windows.Forms.Panel
    Friend WithEvents VerticalStyleCombo As System.Windows.Forms.ComboBox
    Friend WithEvents VerticalLabel As System.Windows.Forms.Label
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents HorizontalStyleCombo As System.Windows.Forms.ComboBox
    Friend WithEvents HorizontalLabel As System.Windows.Forms.Label
    Friend WithEvents GridImages As System.Windows.Forms.ImageList
End Class
