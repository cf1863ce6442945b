<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTools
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTools))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonNorthContinuation = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSouthContinuation = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonWestContinuation = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonEastContinuation = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonAllContinuationMarkers = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonPageNumber = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonPageNofN = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonIndex = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonOverlapStyles = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonMapFrame = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonPpiLabel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonBookLabels = New System.Windows.Forms.ToolStripButton()
        Me.TextBoxInstructions = New System.Windows.Forms.TextBox()
        Me.LabelPrefix = New System.Windows.Forms.Label()
        Me.TextBoxPrefix = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonNorthContinuation, Me.ToolStripButtonSouthContinuation, Me.ToolStripButtonWestContinuation, Me.ToolStripButtonEastContinuation, Me.ToolStripButtonAllContinuationMarkers, Me.ToolStripButtonPageNumber, Me.ToolStripButtonPageNofN, Me.ToolStripButtonIndex, Me.ToolStripButtonOverlapStyles, Me.ToolStripButtonMapFrame, Me.ToolStripButtonPpiLabel, Me.ToolStripButtonBookLabels})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(445, 39)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonNorthContinuation
        '
        Me.ToolStripButtonNorthContinuation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonNorthContinuation.Image = CType(resources.GetObject("ToolStripButtonNorthContinuation.Image"), System.Drawing.Image)
        Me.ToolStripButtonNorthContinuation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonNorthContinuation.Name = "ToolStripButtonNorthContinuation"
        Me.ToolStripButtonNorthContinuation.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonNorthContinuation.Text = "ToolStripButton1"
        Me.ToolStripButtonNorthContinuation.ToolTipText = "North continuation marker"
        '
        'ToolStripButtonSouthContinuation
        '
        Me.ToolStripButtonSouthContinuation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSouthContinuation.Image = CType(resources.GetObject("ToolStripButtonSouthContinuation.Image"), System.Drawing.Image)
        Me.ToolStripButtonSouthContinuation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSouthContinuation.Name = "ToolStripButtonSouthContinuation"
        Me.ToolStripButtonSouthContinuation.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonSouthContinuation.Text = "ToolStripButton2"
        Me.ToolStripButtonSouthContinuation.ToolTipText = "South continuation marker"
        '
        'ToolStripButtonWestContinuation
        '
        Me.ToolStripButtonWestContinuation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonWestContinuation.Image = CType(resources.GetObject("ToolStripButtonWestContinuation.Image"), System.Drawing.Image)
        Me.ToolStripButtonWestContinuation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonWestContinuation.Name = "ToolStripButtonWestContinuation"
        Me.ToolStripButtonWestContinuation.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonWestContinuation.Text = "ToolStripButton3"
        Me.ToolStripButtonWestContinuation.ToolTipText = "West continuation marker"
        '
        'ToolStripButtonEastContinuation
        '
        Me.ToolStripButtonEastContinuation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonEastContinuation.Image = CType(resources.GetObject("ToolStripButtonEastContinuation.Image"), System.Drawing.Image)
        Me.ToolStripButtonEastContinuation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonEastContinuation.Name = "ToolStripButtonEastContinuation"
        Me.ToolStripButtonEastContinuation.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonEastContinuation.Text = "ToolStripButton4"
        Me.ToolStripButtonEastContinuation.ToolTipText = "East continuation marker"
        '
        'ToolStripButtonAllContinuationMarkers
        '
        Me.ToolStripButtonAllContinuationMarkers.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonAllContinuationMarkers.Image = CType(resources.GetObject("ToolStripButtonAllContinuationMarkers.Image"), System.Drawing.Image)
        Me.ToolStripButtonAllContinuationMarkers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonAllContinuationMarkers.Name = "ToolStripButtonAllContinuationMarkers"
        Me.ToolStripButtonAllContinuationMarkers.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonAllContinuationMarkers.Text = "ToolStripButton5"
        Me.ToolStripButtonAllContinuationMarkers.ToolTipText = "All continuation markers"
        '
        'ToolStripButtonPageNumber
        '
        Me.ToolStripButtonPageNumber.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPageNumber.Image = CType(resources.GetObject("ToolStripButtonPageNumber.Image"), System.Drawing.Image)
        Me.ToolStripButtonPageNumber.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonPageNumber.Name = "ToolStripButtonPageNumber"
        Me.ToolStripButtonPageNumber.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonPageNumber.Text = "ToolStripButton6"
        Me.ToolStripButtonPageNumber.ToolTipText = "Page number"
        '
        'ToolStripButtonPageNofN
        '
        Me.ToolStripButtonPageNofN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPageNofN.Image = CType(resources.GetObject("ToolStripButtonPageNofN.Image"), System.Drawing.Image)
        Me.ToolStripButtonPageNofN.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonPageNofN.Name = "ToolStripButtonPageNofN"
        Me.ToolStripButtonPageNofN.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonPageNofN.Text = "ToolStripButton7"
        Me.ToolStripButtonPageNofN.ToolTipText = "Page N of N"
        '
        'ToolStripButtonIndex
        '
        Me.ToolStripButtonIndex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonIndex.Image = CType(resources.GetObject("ToolStripButtonIndex.Image"), System.Drawing.Image)
        Me.ToolStripButtonIndex.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonIndex.Name = "ToolStripButtonIndex"
        Me.ToolStripButtonIndex.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonIndex.Text = "ToolStripButton8"
        Me.ToolStripButtonIndex.ToolTipText = "Plot index"
        '
        'ToolStripButtonOverlapStyles
        '
        Me.ToolStripButtonOverlapStyles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonOverlapStyles.Enabled = False
        Me.ToolStripButtonOverlapStyles.Image = CType(resources.GetObject("ToolStripButtonOverlapStyles.Image"), System.Drawing.Image)
        Me.ToolStripButtonOverlapStyles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonOverlapStyles.Name = "ToolStripButtonOverlapStyles"
        Me.ToolStripButtonOverlapStyles.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonOverlapStyles.Text = "ToolStripButton9"
        Me.ToolStripButtonOverlapStyles.ToolTipText = "Overlap styles"
        '
        'ToolStripButtonMapFrame
        '
        Me.ToolStripButtonMapFrame.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMapFrame.Image = CType(resources.GetObject("ToolStripButtonMapFrame.Image"), System.Drawing.Image)
        Me.ToolStripButtonMapFrame.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonMapFrame.Name = "ToolStripButtonMapFrame"
        Me.ToolStripButtonMapFrame.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonMapFrame.Text = "New map frame"
        '
        'ToolStripButtonPpiLabel
        '
        Me.ToolStripButtonPpiLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPpiLabel.Image = CType(resources.GetObject("ToolStripButtonPpiLabel.Image"), System.Drawing.Image)
        Me.ToolStripButtonPpiLabel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonPpiLabel.Name = "ToolStripButtonPpiLabel"
        Me.ToolStripButtonPpiLabel.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonPpiLabel.Text = "Page-per-item property label"
        '
        'ToolStripButtonBookLabels
        '
        Me.ToolStripButtonBookLabels.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonBookLabels.Image = CType(resources.GetObject("ToolStripButtonBookLabels.Image"), System.Drawing.Image)
        Me.ToolStripButtonBookLabels.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonBookLabels.Name = "ToolStripButtonBookLabels"
        Me.ToolStripButtonBookLabels.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButtonBookLabels.Text = "Create a Title Bar for all sheets in book"
        '
        'TextBoxInstructions
        '
        Me.TextBoxInstructions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxInstructions.Location = New System.Drawing.Point(12, 42)
        Me.TextBoxInstructions.Multiline = True
        Me.TextBoxInstructions.Name = "TextBoxInstructions"
        Me.TextBoxInstructions.ReadOnly = True
        Me.TextBoxInstructions.Size = New System.Drawing.Size(421, 41)
        Me.TextBoxInstructions.TabIndex = 2
        Me.TextBoxInstructions.Text = "Instructions:"
        Me.TextBoxInstructions.Visible = False
        '
        'LabelPrefix
        '
        Me.LabelPrefix.AutoSize = True
        Me.LabelPrefix.Location = New System.Drawing.Point(9, 89)
        Me.LabelPrefix.Name = "LabelPrefix"
        Me.LabelPrefix.Size = New System.Drawing.Size(36, 13)
        Me.LabelPrefix.TabIndex = 0
        Me.LabelPrefix.Text = "Prefix:"
        Me.LabelPrefix.Visible = False
        '
        'TextBoxPrefix
        '
        Me.TextBoxPrefix.Location = New System.Drawing.Point(55, 86)
        Me.TextBoxPrefix.Name = "TextBoxPrefix"
        Me.TextBoxPrefix.Size = New System.Drawing.Size(197, 20)
        Me.TextBoxPrefix.TabIndex = 1
        Me.TextBoxPrefix.Visible = False
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(258, 83)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(52, 24)
        Me.ButtonOK.TabIndex = 4
        Me.ButtonOK.TabStop = False
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        Me.ButtonOK.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(316, 83)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(52, 24)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.TabStop = False
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        Me.ButtonCancel.Visible = False
        '
        'FormTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 124)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TextBoxInstructions)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.TextBoxPrefix)
        Me.Controls.Add(Me.LabelPrefix)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTools"
        Me.Text = "Print Template Tools"
        Me.TopMost = True
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonNorthContinuation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonSouthContinuation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonWestContinuation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonEastContinuation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonAllContinuationMarkers As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonPageNumber As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonPageNofN As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonIndex As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonOverlapStyles As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonMapFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents TextBoxPrefix As System.Windows.Forms.TextBox
    Friend WithEvents LabelPrefix As System.Windows.Forms.Label
    Friend WithEvents TextBoxInstructions As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ToolStripButtonPpiLabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonBookLabels As System.Windows.Forms.ToolStripButton
End Class
