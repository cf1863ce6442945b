<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormIsochrones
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormIsochrones))
        Me.ModeComboBox = New System.Windows.Forms.ComboBox()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.DisplayAsRnetCheckBox = New System.Windows.Forms.CheckBox()
        Me.DissolveBoundariesCheckBox = New System.Windows.Forms.CheckBox()
        Me.StepLabel = New System.Windows.Forms.Label()
        Me.StepTextBox = New System.Windows.Forms.TextBox()
        Me.DissolveAreasLabel = New System.Windows.Forms.Label()
        Me.DissolveAreasCheckBox = New System.Windows.Forms.CheckBox()
        Me.SpeedHintLabel = New System.Windows.Forms.Label()
        Me.DistanceHintLabel = New System.Windows.Forms.Label()
        Me.TimeHintLabel = New System.Windows.Forms.Label()
        Me.ImpedanceLabel = New System.Windows.Forms.Label()
        Me.ClosePolygonsLabel = New System.Windows.Forms.Label()
        Me.DistanceLabel = New System.Windows.Forms.Label()
        Me.IntervalsLabel = New System.Windows.Forms.Label()
        Me.ImpedanceComboBox = New System.Windows.Forms.ComboBox()
        Me.ClosePolygonsCheckBox = New System.Windows.Forms.CheckBox()
        Me.DistanceTextBox = New System.Windows.Forms.TextBox()
        Me.IntervalsTextBox = New System.Windows.Forms.TextBox()
        Me.OptionsTabs = New System.Windows.Forms.TabControl()
        Me.SisTab = New System.Windows.Forms.TabPage()
        Me.PickedOverlayTextBox = New System.Windows.Forms.TextBox()
        Me.PickOverlayButton = New System.Windows.Forms.Button()
        Me.OverlayCaptionLabel = New System.Windows.Forms.Label()
        Me.LayersLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterComboBox = New System.Windows.Forms.ComboBox()
        Me.ExpressionTree = New System.Windows.Forms.TreeView()
        Me.NegateCheckBox = New System.Windows.Forms.CheckBox()
        Me.BufferTextBox = New System.Windows.Forms.TextBox()
        Me.ThresholdLabel = New System.Windows.Forms.Label()
        Me.OsrmTab = New System.Windows.Forms.TabPage()
        Me.OsrmListBox = New System.Windows.Forms.ListBox()
        Me.ValhallaTab = New System.Windows.Forms.TabPage()
        Me.ValhallaListBox = New System.Windows.Forms.ListBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.OptionsTabs.SuspendLayout()
        Me.SisTab.SuspendLayout()
        Me.OsrmTab.SuspendLayout()
        Me.ValhallaTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'ModeComboBox
        '
        Me.ModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModeComboBox.FormattingEnabled = True
        Me.ModeComboBox.Items.AddRange(New Object() {Global.Talbenor.Routing.My.Resources.FormIsochrones.txtDistance, Global.Talbenor.Routing.My.Resources.FormIsochrones.txtTime, Global.Talbenor.Routing.My.Resources.FormIsochrones.strTimeIsoCost, Global.Talbenor.Routing.My.Resources.FormIsochrones.strProfileBased})
        Me.ModeComboBox.Location = New System.Drawing.Point(142, 549)
        Me.ModeComboBox.Name = "ModeComboBox"
        Me.ModeComboBox.Size = New System.Drawing.Size(232, 21)
        Me.ModeComboBox.TabIndex = 48
        '
        'ModeLabel
        '
        Me.ModeLabel.AutoSize = True
        Me.ModeLabel.Location = New System.Drawing.Point(14, 552)
        Me.ModeLabel.Name = "ModeLabel"
        Me.ModeLabel.Size = New System.Drawing.Size(94, 13)
        Me.ModeLabel.TabIndex = 56
        Me.ModeLabel.Text = "Isochrone Profile:"
        '
        'DisplayAsRnetCheckBox
        '
        Me.DisplayAsRnetCheckBox.AutoSize = True
        Me.DisplayAsRnetCheckBox.Location = New System.Drawing.Point(142, 577)
        Me.DisplayAsRnetCheckBox.Name = "DisplayAsRnetCheckBox"
        Me.DisplayAsRnetCheckBox.Size = New System.Drawing.Size(116, 17)
        Me.DisplayAsRnetCheckBox.TabIndex = 55
        Me.DisplayAsRnetCheckBox.Text = "Display as RNET"
        Me.DisplayAsRnetCheckBox.UseVisualStyleBackColor = True
        '
        'DissolveBoundariesCheckBox
        '
        Me.DissolveBoundariesCheckBox.AutoSize = True
        Me.DissolveBoundariesCheckBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DissolveBoundariesCheckBox.Location = New System.Drawing.Point(167, 472)
        Me.DissolveBoundariesCheckBox.Name = "DissolveBoundariesCheckBox"
        Me.DissolveBoundariesCheckBox.Size = New System.Drawing.Size(138, 17)
        Me.DissolveBoundariesCheckBox.TabIndex = 54
        Me.DissolveBoundariesCheckBox.Text = "Dissolve Boundaries"
        Me.DissolveBoundariesCheckBox.UseVisualStyleBackColor = True
        '
        'StepLabel
        '
        Me.StepLabel.AutoSize = True
        Me.StepLabel.Location = New System.Drawing.Point(197, 449)
        Me.StepLabel.Name = "StepLabel"
        Me.StepLabel.Size = New System.Drawing.Size(88, 13)
        Me.StepLabel.TabIndex = 53
        Me.StepLabel.Text = "Maximum Retries"
        '
        'StepTextBox
        '
        Me.StepTextBox.Location = New System.Drawing.Point(291, 446)
        Me.StepTextBox.Name = "StepTextBox"
        Me.StepTextBox.Size = New System.Drawing.Size(41, 20)
        Me.StepTextBox.TabIndex = 38
        '
        'DissolveAreasLabel
        '
        Me.DissolveAreasLabel.AutoSize = True
        Me.DissolveAreasLabel.Location = New System.Drawing.Point(14, 472)
        Me.DissolveAreasLabel.Name = "DissolveAreasLabel"
        Me.DissolveAreasLabel.Size = New System.Drawing.Size(73, 13)
        Me.DissolveAreasLabel.TabIndex = 52
        Me.DissolveAreasLabel.Text = "Dissolve Areas"
        '
        'DissolveAreasCheckBox
        '
        Me.DissolveAreasCheckBox.AutoSize = True
        Me.DissolveAreasCheckBox.Location = New System.Drawing.Point(142, 472)
        Me.DissolveAreasCheckBox.Name = "DissolveAreasCheckBox"
        Me.DissolveAreasCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.DissolveAreasCheckBox.TabIndex = 39
        Me.DissolveAreasCheckBox.UseVisualStyleBackColor = True
        '
        'SpeedHintLabel
        '
        Me.SpeedHintLabel.AutoSize = True
        Me.SpeedHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SpeedHintLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.SpeedHintLabel.Location = New System.Drawing.Point(139, 424)
        Me.SpeedHintLabel.Name = "SpeedHintLabel"
        Me.SpeedHintLabel.Size = New System.Drawing.Size(147, 13)
        Me.SpeedHintLabel.TabIndex = 50
        Me.SpeedHintLabel.Text = "(km/h, miles/hr, m/s etc.)"
        '
        'DistanceHintLabel
        '
        Me.DistanceHintLabel.AutoSize = True
        Me.DistanceHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DistanceHintLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.DistanceHintLabel.Location = New System.Drawing.Point(139, 407)
        Me.DistanceHintLabel.Name = "DistanceHintLabel"
        Me.DistanceHintLabel.Size = New System.Drawing.Size(151, 13)
        Me.DistanceHintLabel.TabIndex = 49
        Me.DistanceHintLabel.Text = "(metres, kilometres, miles)"
        '
        'TimeHintLabel
        '
        Me.TimeHintLabel.AutoSize = True
        Me.TimeHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeHintLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.TimeHintLabel.Location = New System.Drawing.Point(139, 391)
        Me.TimeHintLabel.Name = "TimeHintLabel"
        Me.TimeHintLabel.Size = New System.Drawing.Size(141, 13)
        Me.TimeHintLabel.TabIndex = 47
        Me.TimeHintLabel.Text = "(15, 15a, 2b, 15 10, 15:30)"
        '
        'ImpedanceLabel
        '
        Me.ImpedanceLabel.AutoSize = True
        Me.ImpedanceLabel.Location = New System.Drawing.Point(14, 522)
        Me.ImpedanceLabel.Name = "ImpedanceLabel"
        Me.ImpedanceLabel.Size = New System.Drawing.Size(97, 13)
        Me.ImpedanceLabel.TabIndex = 46
        Me.ImpedanceLabel.Text = "Unit Impedance List:"
        '
        'ClosePolygonsLabel
        '
        Me.ClosePolygonsLabel.AutoSize = True
        Me.ClosePolygonsLabel.Location = New System.Drawing.Point(14, 497)
        Me.ClosePolygonsLabel.Name = "ClosePolygonsLabel"
        Me.ClosePolygonsLabel.Size = New System.Drawing.Size(112, 13)
        Me.ClosePolygonsLabel.TabIndex = 44
        Me.ClosePolygonsLabel.Text = "Measurement System:"
        '
        'DistanceLabel
        '
        Me.DistanceLabel.AutoSize = True
        Me.DistanceLabel.Location = New System.Drawing.Point(14, 449)
        Me.DistanceLabel.Name = "DistanceLabel"
        Me.DistanceLabel.Size = New System.Drawing.Size(120, 13)
        Me.DistanceLabel.TabIndex = 43
        Me.DistanceLabel.Text = "Maximum Distance (m):"
        '
        'IntervalsLabel
        '
        Me.IntervalsLabel.AutoSize = True
        Me.IntervalsLabel.Location = New System.Drawing.Point(14, 371)
        Me.IntervalsLabel.Name = "IntervalsLabel"
        Me.IntervalsLabel.Size = New System.Drawing.Size(69, 13)
        Me.IntervalsLabel.TabIndex = 41
        Me.IntervalsLabel.Text = "Maximum Cost:"
        '
        'ImpedanceComboBox
        '
        Me.ImpedanceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ImpedanceComboBox.FormattingEnabled = True
        Me.ImpedanceComboBox.Location = New System.Drawing.Point(142, 519)
        Me.ImpedanceComboBox.Name = "ImpedanceComboBox"
        Me.ImpedanceComboBox.Size = New System.Drawing.Size(232, 21)
        Me.ImpedanceComboBox.TabIndex = 42
        '
        'ClosePolygonsCheckBox
        '
        Me.ClosePolygonsCheckBox.AutoSize = True
        Me.ClosePolygonsCheckBox.Location = New System.Drawing.Point(142, 497)
        Me.ClosePolygonsCheckBox.Name = "ClosePolygonsCheckBox"
        Me.ClosePolygonsCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ClosePolygonsCheckBox.TabIndex = 40
        Me.ClosePolygonsCheckBox.UseVisualStyleBackColor = True
        '
        'DistanceTextBox
        '
        Me.DistanceTextBox.Location = New System.Drawing.Point(142, 446)
        Me.DistanceTextBox.Name = "DistanceTextBox"
        Me.DistanceTextBox.Size = New System.Drawing.Size(41, 20)
        Me.DistanceTextBox.TabIndex = 37
        '
        'IntervalsTextBox
        '
        Me.IntervalsTextBox.Location = New System.Drawing.Point(142, 368)
        Me.IntervalsTextBox.Name = "IntervalsTextBox"
        Me.IntervalsTextBox.Size = New System.Drawing.Size(232, 20)
        Me.IntervalsTextBox.TabIndex = 36
        '
        'OptionsTabs
        '
        Me.OptionsTabs.Controls.Add(Me.SisTab)
        Me.OptionsTabs.Controls.Add(Me.OsrmTab)
        Me.OptionsTabs.Controls.Add(Me.ValhallaTab)
        Me.OptionsTabs.Location = New System.Drawing.Point(12, 12)
        Me.OptionsTabs.Name = "OptionsTabs"
        Me.OptionsTabs.SelectedIndex = 0
        Me.OptionsTabs.Size = New System.Drawing.Size(366, 350)
        Me.OptionsTabs.TabIndex = 57
        '
        'SisTab
        '
        Me.SisTab.Controls.Add(Me.PickedOverlayTextBox)
        Me.SisTab.Controls.Add(Me.PickOverlayButton)
        Me.SisTab.Controls.Add(Me.OverlayCaptionLabel)
        Me.SisTab.Controls.Add(Me.LayersLabel)
        Me.SisTab.Controls.Add(Me.SpatialFilterComboBox)
        Me.SisTab.Controls.Add(Me.ExpressionTree)
        Me.SisTab.Controls.Add(Me.NegateCheckBox)
        Me.SisTab.Controls.Add(Me.BufferTextBox)
        Me.SisTab.Controls.Add(Me.ThresholdLabel)
        Me.SisTab.Location = New System.Drawing.Point(4, 22)
        Me.SisTab.Name = "SisTab"
        Me.SisTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SisTab.Size = New System.Drawing.Size(358, 324)
        Me.SisTab.TabIndex = 0
        Me.SisTab.Tag = "SIS"
        Me.SisTab.Text = "Points"
        Me.SisTab.UseVisualStyleBackColor = True
        '
        'PickedOverlayTextBox
        '
        Me.PickedOverlayTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PickedOverlayTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.PickedOverlayTextBox.Location = New System.Drawing.Point(79, 268)
        Me.PickedOverlayTextBox.Name = "cbOverlay"
        Me.PickedOverlayTextBox.Size = New System.Drawing.Size(238, 23)
        Me.PickedOverlayTextBox.TabIndex = 44
        '
        'PickOverlayButton
        '
        Me.PickOverlayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PickOverlayButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.PickOverlayButton.Location = New System.Drawing.Point(323, 267)
        Me.PickOverlayButton.Name = "btnLinkManager"
        Me.PickOverlayButton.Size = New System.Drawing.Size(27, 24)
        Me.PickOverlayButton.TabIndex = 43
        Me.PickOverlayButton.Text = "..."
        Me.PickOverlayButton.UseVisualStyleBackColor = True
        '
        'OverlayCaptionLabel
        '
        Me.OverlayCaptionLabel.AutoSize = True
        Me.OverlayCaptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.OverlayCaptionLabel.Location = New System.Drawing.Point(6, 271)
        Me.OverlayCaptionLabel.Name = "Label5"
        Me.OverlayCaptionLabel.Size = New System.Drawing.Size(52, 15)
        Me.OverlayCaptionLabel.TabIndex = 42
        Me.OverlayCaptionLabel.Text = "Results:"
        '
        'LayersLabel
        '
        Me.LayersLabel.AutoSize = True
        Me.LayersLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.LayersLabel.Location = New System.Drawing.Point(6, 242)
        Me.LayersLabel.Name = "LayersLabel"
        Me.LayersLabel.Size = New System.Drawing.Size(67, 15)
        Me.LayersLabel.TabIndex = 2
        Me.LayersLabel.Text = "Use layers:"
        '
        'SpatialFilterComboBox
        '
        Me.SpatialFilterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SpatialFilterComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.SpatialFilterComboBox.FormattingEnabled = True
        Me.SpatialFilterComboBox.Location = New System.Drawing.Point(79, 239)
        Me.SpatialFilterComboBox.Name = "SpatialFilterComboBox"
        Me.SpatialFilterComboBox.Size = New System.Drawing.Size(237, 23)
        Me.SpatialFilterComboBox.TabIndex = 1
        '
        'ExpressionTree
        '
        Me.ExpressionTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExpressionTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.ExpressionTree.Location = New System.Drawing.Point(6, 6)
        Me.ExpressionTree.Name = "ExpressionTree"
        Me.ExpressionTree.Size = New System.Drawing.Size(344, 227)
        Me.ExpressionTree.TabIndex = 0
        '
        'NegateCheckBox
        '
        Me.NegateCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NegateCheckBox.AutoSize = True
        Me.NegateCheckBox.Location = New System.Drawing.Point(149, 302)
        Me.NegateCheckBox.Name = "NegateCheckBox"
        Me.NegateCheckBox.Size = New System.Drawing.Size(79, 17)
        Me.NegateCheckBox.TabIndex = 1
        Me.NegateCheckBox.Text = "Calculate Obstacles"
        Me.NegateCheckBox.UseVisualStyleBackColor = True
        '
        'BufferTextBox
        '
        Me.BufferTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BufferTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BufferTextBox.Location = New System.Drawing.Point(79, 299)
        Me.BufferTextBox.Name = "BufferTextBox"
        Me.BufferTextBox.Size = New System.Drawing.Size(51, 20)
        Me.BufferTextBox.TabIndex = 40
        '
        'ThresholdLabel
        '
        Me.ThresholdLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ThresholdLabel.AutoSize = True
        Me.ThresholdLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.ThresholdLabel.Location = New System.Drawing.Point(6, 300)
        Me.ThresholdLabel.Name = "ThresholdLabel"
        Me.ThresholdLabel.Size = New System.Drawing.Size(55, 15)
        Me.ThresholdLabel.TabIndex = 38
        Me.ThresholdLabel.Text = "Obstacle"
        '
        'OsrmTab
        '
        Me.OsrmTab.Controls.Add(Me.OsrmListBox)
        Me.OsrmTab.Location = New System.Drawing.Point(4, 22)
        Me.OsrmTab.Name = "OsrmTab"
        Me.OsrmTab.Padding = New System.Windows.Forms.Padding(3)
        Me.OsrmTab.Size = New System.Drawing.Size(358, 324)
        Me.OsrmTab.TabIndex = 1
        Me.OsrmTab.Tag = "OSRM"
        Me.OsrmTab.Text = "Overlays"
        Me.OsrmTab.UseVisualStyleBackColor = True
        '
        'OsrmListBox
        '
        Me.OsrmListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OsrmListBox.FormattingEnabled = True
        Me.OsrmListBox.Location = New System.Drawing.Point(6, 6)
        Me.OsrmListBox.Name = "lbOsrmExpression"
        Me.OsrmListBox.Size = New System.Drawing.Size(314, 303)
        Me.OsrmListBox.TabIndex = 1
        '
        'ValhallaTab
        '
        Me.ValhallaTab.Controls.Add(Me.ValhallaListBox)
        Me.ValhallaTab.Location = New System.Drawing.Point(4, 22)
        Me.ValhallaTab.Name = "ValhallaTab"
        Me.ValhallaTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ValhallaTab.Size = New System.Drawing.Size(358, 324)
        Me.ValhallaTab.TabIndex = 2
        Me.ValhallaTab.Tag = "VALHALLA"
        Me.ValhallaTab.Text = "Properties"
        Me.ValhallaTab.UseVisualStyleBackColor = True
        '
        'ValhallaListBox
        '
        Me.ValhallaListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValhallaListBox.FormattingEnabled = True
        Me.ValhallaListBox.Location = New System.Drawing.Point(6, 6)
        Me.ValhallaListBox.Name = "lbValhallaExpression"
        Me.ValhallaListBox.Size = New System.Drawing.Size(314, 303)
        Me.ValhallaListBox.TabIndex = 1
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(296, 605)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(78, 24)
        Me.CancelButton.TabIndex = 59
        Me.CancelButton.TabStop = False
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(214, 605)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(78, 24)
        Me.OkButton.TabIndex = 58
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'FormIsochrones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 641)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.OptionsTabs)
        Me.Controls.Add(Me.ModeComboBox)
        Me.Controls.Add(Me.ModeLabel)
        Me.Controls.Add(Me.DisplayAsRnetCheckBox)
        Me.Controls.Add(Me.DissolveBoundariesCheckBox)
        Me.Controls.Add(Me.StepLabel)
        Me.Controls.Add(Me.StepTextBox)
        Me.Controls.Add(Me.DissolveAreasLabel)
        Me.Controls.Add(Me.DissolveAreasCheckBox)
        Me.Controls.Add(Me.SpeedHintLabel)
        Me.Controls.Add(Me.DistanceHintLabel)
        Me.Controls.Add(Me.TimeHintLabel)
        Me.Controls.Add(Me.ImpedanceLabel)
        Me.Controls.Add(Me.ClosePolygonsLabel)
        Me.Controls.Add(Me.DistanceLabel)
        Me.Controls.Add(Me.IntervalsLabel)
        Me.Controls.Add(Me.ImpedanceComboBox)
        Me.Controls.Add(Me.ClosePolygonsCheckBox)
        Me.Controls.Add(Me.DistanceTextBox)
        Me.Controls.Add(Me.IntervalsTextBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormIsochrones"
        Me.Text = "Isochrones Dialog"
        Me.OptionsTabs.ResumeLayout(False)
        Me.SisTab.ResumeLayout(False)
        Me.SisTab.PerformLayout()
        Me.OsrmTab.ResumeLayout(False)
        Me.ValhallaTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ModeLabel As System.Windows.Forms.Label
    Friend WithEvents DisplayAsRnetCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DissolveBoundariesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StepLabel As System.Windows.Forms.Label
    Friend WithEvents StepTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DissolveAreasLabel As System.Windows.Forms.Label
    Friend WithEvents DissolveAreasCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SpeedHintLabel As System.Windows.Forms.Label
    Friend WithEvents DistanceHintLabel As System.Windows.Forms.Label
    Friend WithEvents TimeHintLabel As System.Windows.Forms.Label
    Friend WithEvents ImpedanceLabel As System.Windows.Forms.Label
    Friend WithEvents ClosePolygonsLabel As System.Windows.Forms.Label
    Friend WithEvents DistanceLabel As System.Windows.Forms.Label
    Friend WithEvents IntervalsLabel As System.Windows.Forms.Label
    Friend WithEvents ImpedanceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ClosePolygonsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DistanceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntervalsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionsTabs As System.Windows.Forms.TabControl
    Friend WithEvents SisTab As System.Windows.Forms.TabPage
    Friend WithEvents PickedOverlayTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PickOverlayButton As System.Windows.Forms.Button
    Friend WithEvents OverlayCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents LayersLabel As System.Windows.Forms.Label
    Friend WithEvents SpatialFilterComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ExpressionTree As System.Windows.Forms.TreeView
    Friend WithEvents NegateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents BufferTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ThresholdLabel As System.Windows.Forms.Label
    Friend WithEvents OsrmTab As System.Windows.Forms.TabPage
    Friend WithEvents OsrmListBox As System.Windows.Forms.ListBox
    Friend WithEvents ValhallaTab As System.Windows.Forms.TabPage
    Friend WithEvents ValhallaListBox As System.Windows.Forms.ListBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
