<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPhotoItem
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
    Friend WithEvents ButtonOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPhotoItem))
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxBorder = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEqualise = New System.Windows.Forms.CheckBox()
        Me.TextBoxBottom = New System.Windows.Forms.TextBox()
        Me.TextBoxRight = New System.Windows.Forms.TextBox()
        Me.TextBoxLeft = New System.Windows.Forms.TextBox()
        Me.TextBoxTop = New System.Windows.Forms.TextBox()
        Me.RadioButtonLandscape = New System.Windows.Forms.RadioButton()
        Me.RadioButtonPortrait = New System.Windows.Forms.RadioButton()
        Me.ComboBoxMapFrameSize = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.CheckBoxBorder)
        Me.Frame1.Controls.Add(Me.CheckBoxEqualise)
        Me.Frame1.Controls.Add(Me.TextBoxBottom)
        Me.Frame1.Controls.Add(Me.TextBoxRight)
        Me.Frame1.Controls.Add(Me.TextBoxLeft)
        Me.Frame1.Controls.Add(Me.TextBoxTop)
        Me.Frame1.Controls.Add(Me.RadioButtonLandscape)
        Me.Frame1.Controls.Add(Me.RadioButtonPortrait)
        Me.Frame1.Controls.Add(Me.ComboBoxMapFrameSize)
        Me.Frame1.Controls.Add(Me.Label6)
        Me.Frame1.Controls.Add(Me.Label5)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(12, 12)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(265, 224)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        '
        'CheckBoxBorder
        '
        Me.CheckBoxBorder.BackColor = System.Drawing.SystemColors.Control
        Me.CheckBoxBorder.Checked = True
        Me.CheckBoxBorder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxBorder.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckBoxBorder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxBorder.Location = New System.Drawing.Point(16, 192)
        Me.CheckBoxBorder.Name = "CheckBoxBorder"
        Me.CheckBoxBorder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxBorder.Size = New System.Drawing.Size(153, 16)
        Me.CheckBoxBorder.TabIndex = 17
        Me.CheckBoxBorder.Text = "Include Template Border"
        Me.CheckBoxBorder.UseVisualStyleBackColor = False
        '
        'CheckBoxEqualise
        '
        Me.CheckBoxEqualise.BackColor = System.Drawing.SystemColors.Control
        Me.CheckBoxEqualise.Checked = True
        Me.CheckBoxEqualise.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEqualise.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckBoxEqualise.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxEqualise.Location = New System.Drawing.Point(16, 96)
        Me.CheckBoxEqualise.Name = "CheckBoxEqualise"
        Me.CheckBoxEqualise.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxEqualise.Size = New System.Drawing.Size(73, 25)
        Me.CheckBoxEqualise.TabIndex = 16
        Me.CheckBoxEqualise.Text = "Equalise to Top"
        Me.CheckBoxEqualise.UseVisualStyleBackColor = False
        '
        'TextBoxBottom
        '
        Me.TextBoxBottom.AcceptsReturn = True
        Me.TextBoxBottom.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxBottom.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBoxBottom.Enabled = False
        Me.TextBoxBottom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBoxBottom.Location = New System.Drawing.Point(152, 168)
        Me.TextBoxBottom.MaxLength = 0
        Me.TextBoxBottom.Name = "TextBoxBottom"
        Me.TextBoxBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxBottom.Size = New System.Drawing.Size(33, 20)
        Me.TextBoxBottom.TabIndex = 15
        Me.TextBoxBottom.Text = "10"
        '
        'TextBoxRight
        '
        Me.TextBoxRight.AcceptsReturn = True
        Me.TextBoxRight.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxRight.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBoxRight.Enabled = False
        Me.TextBoxRight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBoxRight.Location = New System.Drawing.Point(216, 136)
        Me.TextBoxRight.MaxLength = 0
        Me.TextBoxRight.Name = "TextBoxRight"
        Me.TextBoxRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxRight.Size = New System.Drawing.Size(33, 20)
        Me.TextBoxRight.TabIndex = 14
        Me.TextBoxRight.Text = "10"
        '
        'TextBoxLeft
        '
        Me.TextBoxLeft.AcceptsReturn = True
        Me.TextBoxLeft.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxLeft.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBoxLeft.Enabled = False
        Me.TextBoxLeft.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBoxLeft.Location = New System.Drawing.Point(88, 136)
        Me.TextBoxLeft.MaxLength = 0
        Me.TextBoxLeft.Name = "TextBoxLeft"
        Me.TextBoxLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxLeft.Size = New System.Drawing.Size(33, 20)
        Me.TextBoxLeft.TabIndex = 13
        Me.TextBoxLeft.Text = "10"
        '
        'TextBoxTop
        '
        Me.TextBoxTop.AcceptsReturn = True
        Me.TextBoxTop.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxTop.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBoxTop.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBoxTop.Location = New System.Drawing.Point(152, 112)
        Me.TextBoxTop.MaxLength = 0
        Me.TextBoxTop.Name = "TextBoxTop"
        Me.TextBoxTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxTop.Size = New System.Drawing.Size(33, 20)
        Me.TextBoxTop.TabIndex = 12
        Me.TextBoxTop.Text = "10"
        '
        'RadioButtonLandscape
        '
        Me.RadioButtonLandscape.BackColor = System.Drawing.SystemColors.Control
        Me.RadioButtonLandscape.Checked = True
        Me.RadioButtonLandscape.Cursor = System.Windows.Forms.Cursors.Default
        Me.RadioButtonLandscape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RadioButtonLandscape.Location = New System.Drawing.Point(168, 48)
        Me.RadioButtonLandscape.Name = "RadioButtonLandscape"
        Me.RadioButtonLandscape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RadioButtonLandscape.Size = New System.Drawing.Size(88, 17)
        Me.RadioButtonLandscape.TabIndex = 6
        Me.RadioButtonLandscape.TabStop = True
        Me.RadioButtonLandscape.Text = "Landscape"
        Me.RadioButtonLandscape.UseVisualStyleBackColor = False
        '
        'RadioButtonPortrait
        '
        Me.RadioButtonPortrait.BackColor = System.Drawing.SystemColors.Control
        Me.RadioButtonPortrait.Cursor = System.Windows.Forms.Cursors.Default
        Me.RadioButtonPortrait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RadioButtonPortrait.Location = New System.Drawing.Point(168, 24)
        Me.RadioButtonPortrait.Name = "RadioButtonPortrait"
        Me.RadioButtonPortrait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RadioButtonPortrait.Size = New System.Drawing.Size(73, 17)
        Me.RadioButtonPortrait.TabIndex = 5
        Me.RadioButtonPortrait.TabStop = True
        Me.RadioButtonPortrait.Text = "Portrait"
        Me.RadioButtonPortrait.UseVisualStyleBackColor = False
        '
        'ComboBoxMapFrameSize
        '
        Me.ComboBoxMapFrameSize.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxMapFrameSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxMapFrameSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMapFrameSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxMapFrameSize.Items.AddRange(New Object() {"A5 210 x 148", "A4 297 x 210", "A3 420 x 297", "A2 594 x 420", "A1 840 x 594", "A0 1188 x 840"})
        Me.ComboBoxMapFrameSize.Location = New System.Drawing.Point(16, 40)
        Me.ComboBoxMapFrameSize.Name = "ComboBoxMapFrameSize"
        Me.ComboBoxMapFrameSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxMapFrameSize.Size = New System.Drawing.Size(129, 21)
        Me.ComboBoxMapFrameSize.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(216, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(35, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Right:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(152, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(43, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Bottom:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(160, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Top:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(88, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(25, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Left"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Margins (mm):"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Map Frame Size"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(131, 252)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(71, 24)
        Me.ButtonOK.TabIndex = 5
        Me.ButtonOK.TabStop = False
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(208, 252)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(71, 24)
        Me.ButtonClose.TabIndex = 4
        Me.ButtonClose.TabStop = False
        Me.ButtonClose.Text = "Cancel"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'FormPhotoItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(291, 288)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.Frame1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPhotoItem"
        Me.Text = "Create a New Map Frame"
        Me.TopMost = True
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents CheckBoxBorder As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxEqualise As System.Windows.Forms.CheckBox
    Public WithEvents TextBoxBottom As System.Windows.Forms.TextBox
    Public WithEvents TextBoxRight As System.Windows.Forms.TextBox
    Public WithEvents TextBoxLeft As System.Windows.Forms.TextBox
    Public WithEvents TextBoxTop As System.Windows.Forms.TextBox
    Public WithEvents RadioButtonLandscape As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonPortrait As System.Windows.Forms.RadioButton
    Public WithEvents ComboBoxMapFrameSize As System.Windows.Forms.ComboBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
End Class
