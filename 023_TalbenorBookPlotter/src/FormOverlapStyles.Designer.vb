<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOverlapStyles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOverlapStyles))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.PenFolderCombo = New System.Windows.Forms.ComboBox()
        Me.PenLabel = New System.Windows.Forms.Label()
        Me.BrushLabel = New System.Windows.Forms.Label()
        Me.BrushFolderCombo = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(206, 104)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(71, 24)
        Me.OkButton.TabIndex = 3
        Me.OkButton.TabStop = False
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(283, 104)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(71, 24)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.TabStop = False
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'PenFolderCombo
        '
        Me.PenFolderCombo.FormattingEnabled = True
        Me.PenFolderCombo.Location = New System.Drawing.Point(97, 29)
        Me.PenFolderCombo.Name = "peStyles"
        Me.PenFolderCombo.Size = New System.Drawing.Size(257, 21)
        Me.PenFolderCombo.TabIndex = 4
        '
        'PenLabel
        '
        Me.PenLabel.AutoSize = True
        Me.PenLabel.Location = New System.Drawing.Point(12, 32)
        Me.PenLabel.Name = "labelPE"
        Me.PenLabel.Size = New System.Drawing.Size(66, 13)
        Me.PenLabel.TabIndex = 5
        Me.PenLabel.Text = "Pixie styles:"
        '
        'BrushLabel
        '
        Me.BrushLabel.AutoSize = True
        Me.BrushLabel.Location = New System.Drawing.Point(12, 69)
        Me.BrushLabel.Name = "labelPF"
        Me.BrushLabel.Size = New System.Drawing.Size(80, 13)
        Me.BrushLabel.TabIndex = 7
        Me.BrushLabel.Text = "Pixie fill styles:"
        '
        'BrushFolderCombo
        '
        Me.BrushFolderCombo.FormattingEnabled = True
        Me.BrushFolderCombo.Location = New System.Drawing.Point(97, 66)
        Me.BrushFolderCombo.Name = "pfStyles"
        Me.BrushFolderCombo.Size = New System.Drawing.Size(257, 21)
        Me.BrushFolderCombo.TabIndex = 6
        '
        'FormOverlapStyles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(366, 140)
        Me.Controls.Add(Me.BrushLabel)
        Me.Controls.Add(Me.BrushFolderCombo)
        Me.Controls.Add(Me.PenLabel)
        Me.Controls.Add(Me.PenFolderCombo)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormOverlapStyles"
        Me.Text = "Overlap Paths Styles"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents PenFolderCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PenLabel As System.Windows.Forms.Label
    Friend WithEvents BrushLabel As System.Windows.Forms.Label
    Friend WithEvents BrushFolderCombo As System.Windows.Forms.ComboBox
End Class
