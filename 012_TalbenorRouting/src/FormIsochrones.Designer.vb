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
        Me.SaveStateCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReverseCheckBox = New System.Windows.Forms.CheckBox()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.SpeedTextBox = New System.Windows.Forms.TextBox()
        Me.LimitLabel = New System.Windows.Forms.Label()
        Me.SpeedLimitCheckBox = New System.Windows.Forms.CheckBox()
        Me.SpeedHintLabel = New System.Windows.Forms.Label()
        Me.DistanceHintLabel = New System.Windows.Forms.Label()
        Me.TimeHintLabel = New System.Windows.Forms.Label()
        Me.StartLabel = New System.Windows.Forms.Label()
        Me.UnitsLabel = New System.Windows.Forms.Label()
        Me.OptionsLabel = New System.Windows.Forms.Label()
        Me.OverlayLabel = New System.Windows.Forms.Label()
        Me.OverlayComboBox = New System.Windows.Forms.ComboBox()
        Me.MergeCheckBox = New System.Windows.Forms.CheckBox()
        Me.DistanceTextBox = New System.Windows.Forms.TextBox()
        Me.OriginsTextBox = New System.Windows.Forms.TextBox()
        Me.OptionsTabs = New System.Windows.Forms.TabControl()
        Me.OverlayTab = New System.Windows.Forms.TabPage()
        Me.PickedOverlayTextBox = New System.Windows.Forms.TextBox()
        Me.PickOverlayButton = New System.Windows.Forms.Button()
        Me.OverlayCaptionLabel = New System.Windows.Forms.Label()
        Me.LayersLabel = New System.Windows.Forms.Label()
        Me.OverlayTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.ThemeTree = New System.Windows.Forms.TreeView()
        Me.NegateCheckBox = New System.Windows.Forms.CheckBox()
        Me.BufferTextBox = New System.Windows.Forms.TextBox()
        Me.ThresholdLabel = New System.Windows.Forms.Label()
        Me.ListTab = New System.Windows.Forms.TabPage()
        Me.RouteListBox = New System.Windows.Forms.ListBox()
        Me.FilterTab = New System.Windows.Forms.TabPage()
        Me.FilterListBox = New System.Windows.Forms.ListBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.OptionsTabs.SuspendLayout()
        Me.OverlayTab.SuspendLayout()
        Me.ListTab.SuspendLayout()
        Me.FilterTab.SuspendLayout()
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
        'SaveStateCheckBox
        '
        Me.SaveStateCheckBox.AutoSize = True
        Me.SaveStateCheckBox.Location = New System.Drawing.Point(142, 577)
        Me.SaveStateCheckBox.Name = "SaveStateCheckBox"
        Me.SaveStateCheckBox.Size = New System.Drawing.Size(116, 17)
        Me.SaveStateCheckBox.TabIndex = 55
        Me.SaveStateCheckBox.Text = "Display as RNET"
        Me.SaveStateCheckBox.UseVisualStyleBackColor = True
        '
        'ReverseCheckBox
        '
        Me.ReverseCheckBox.AutoSize = True
        Me.ReverseCheckBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ReverseCheckBox.Location = New System.Drawing.Point(167, 472)
        Me.ReverseCheckBox.Name = "ReverseCheckBox"
        Me.ReverseCheckBox.Size = New System.Drawing.Size(138, 17)
        Me.ReverseCheckBox.TabIndex = 54
        Me.ReverseCheckBox.Text = "Dissolve Boundaries"
        Me.ReverseCheckBox.UseVisualStyleBackColor = True
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(197, 449)
        Me.HintLabel.Name = "HintLabel"
        Me.HintLabel.Size = New System.Drawing.Size(88, 13)
        Me.HintLabel.TabIndex = 53
        Me.HintLabel.Text = "Maximum Retries"
        '
        'SpeedTextBox
        '
        Me.SpeedTextBox.Location = New System.Drawing.Point(291, 446)
        Me.SpeedTextBox.Name = "SpeedTextBox"
        Me.SpeedTextBox.Size = New System.Drawing.Size(41, 20)
        Me.SpeedTextBox.TabIndex = 38
        '
        'LimitLabel
        '
        Me.LimitLabel.AutoSize = True
        Me.LimitLabel.Location = New System.Drawing.Point(14, 472)
        Me.LimitLabel.Name = "LimitLabel"
        Me.LimitLabel.Size = New System.Drawing.Size(73, 13)
        Me.LimitLabel.TabIndex = 52
        Me.LimitLabel.Text = "Dissolve Areas"
        '
        'SpeedLimitCheckBox
        '
        Me.SpeedLimitCheckBox.AutoSize = True
        Me.SpeedLimitCheckBox.Location = New System.Drawing.Point(142, 472)
        Me.SpeedLimitCheckBox.Name = "SpeedLimitCheckBox"
        Me.SpeedLimitCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.SpeedLimitCheckBox.TabIndex = 39
        Me.SpeedLimitCheckBox.UseVisualStyleBackColor = True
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
        'StartLabel
        '
        Me.StartLabel.AutoSize = True
        Me.StartLabel.Location = New System.Drawing.Point(14, 522)
        Me.StartLabel.Name = "StartLabel"
        Me.StartLabel.Size = New System.Drawing.Size(97, 13)
        Me.StartLabel.TabIndex = 46
        Me.StartLabel.Text = "Unit Impedance List:"
        '
        'UnitsLabel
        '
        Me.UnitsLabel.AutoSize = True
        Me.UnitsLabel.Location = New System.Drawing.Point(14, 497)
        Me.UnitsLabel.Name = "UnitsLabel"
        Me.UnitsLabel.Size = New System.Drawing.Size(112, 13)
        Me.UnitsLabel.TabIndex = 44
        Me.UnitsLabel.Text = "Measurement System:"
        '
        'OptionsLabel
        '
        Me.OptionsLabel.AutoSize = True
        Me.OptionsLabel.Location = New System.Drawing.Point(14, 449)
        Me.OptionsLabel.Name = "OptionsLabel"
        Me.OptionsLabel.Size = New System.Drawing.Size(120, 13)
        Me.OptionsLabel.TabIndex = 43
        Me.OptionsLabel.Text = "Maximum Distance (m):"
        '
        'OverlayLabel
        '
        Me.OverlayLabel.AutoSize = True
        Me.OverlayLabel.Location = New System.Drawing.Point(14, 371)
        Me.OverlayLabel.Name = "OverlayLabel"
        Me.OverlayLabel.Size = New System.Drawing.Size(69, 13)
        Me.OverlayLabel.TabIndex = 41
        Me.OverlayLabel.Text = "Maximum Cost:"
        '
        'OverlayComboBox
        '
        Me.OverlayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OverlayComboBox.FormattingEnabled = True
        Me.OverlayComboBox.Location = New System.Drawing.Point(142, 519)
        Me.OverlayComboBox.Name = "OverlayComboBox"
        Me.OverlayComboBox.Size = New System.Drawing.Size(232, 21)
        Me.OverlayComboBox.TabIndex = 42
        '
        'MergeCheckBox
        '
        Me.MergeCheckBox.AutoSize = True
        Me.MergeCheckBox.Location = New System.Drawing.Point(142, 497)
        Me.MergeCheckBox.Name = "MergeCheckBox"
        Me.MergeCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MergeCheckBox.TabIndex = 40
        Me.MergeCheckBox.UseVisualStyleBackColor = True
        '
        'DistanceTextBox
        '
        Me.DistanceTextBox.Location = New System.Drawing.Point(142, 446)
        Me.DistanceTextBox.Name = "DistanceTextBox"
        Me.DistanceTextBox.Size = New System.Drawing.Size(41, 20)
        Me.DistanceTextBox.TabIndex = 37
        '
        'OriginsTextBox
        '
        Me.OriginsTextBox.Location = New System.Drawing.Point(142, 368)
        Me.OriginsTextBox.Name = "OriginsTextBox"
        Me.OriginsTextBox.Size = New System.Drawing.Size(232, 20)
        Me.OriginsTextBox.TabIndex = 36
        '
        'OptionsTabs
        '
        Me.OptionsTabs.Controls.Add(Me.OverlayTab)
        Me.OptionsTabs.Controls.Add(Me.ListTab)
        Me.OptionsTabs.Controls.Add(Me.FilterTab)
        Me.OptionsTabs.Location = New System.Drawing.Point(12, 12)
        Me.OptionsTabs.Name = "OptionsTabs"
        Me.OptionsTabs.SelectedIndex = 0
        Me.OptionsTabs.Size = New System.Drawing.Size(366, 350)
        Me.OptionsTabs.TabIndex = 57
        '
        'OverlayTab
        '
        Me.OverlayTab.Controls.Add(Me.PickedOverlayTextBox)
        Me.OverlayTab.Controls.Add(Me.PickOverlayButton)
        Me.OverlayTab.Controls.Add(Me.OverlayCaptionLabel)
        Me.OverlayTab.Controls.Add(Me.LayersLabel)
        Me.OverlayTab.Controls.Add(Me.OverlayTypeComboBox)
        Me.OverlayTab.Controls.Add(Me.ThemeTree)
        Me.OverlayTab.Controls.Add(Me.NegateCheckBox)
        Me.OverlayTab.Controls.Add(Me.BufferTextBox)
        Me.OverlayTab.Controls.Add(Me.ThresholdLabel)
        Me.OverlayTab.Location = New System.Drawing.Point(4, 22)
        Me.OverlayTab.Name = "OverlayTab"
        Me.OverlayTab.Padding = New System.Windows.Forms.Padding(3)
        Me.OverlayTab.Size = New System.Drawing.Size(358, 324)
        Me.OverlayTab.TabIndex = 0
        Me.OverlayTab.Tag = "SIS"
        Me.OverlayTab.Text = "Points"
        Me.OverlayTab.UseVisualStyleBackColor = True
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
        'OverlayTypeComboBox
        '
        Me.OverlayTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OverlayTypeComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.OverlayTypeComboBox.FormattingEnabled = True
        Me.OverlayTypeComboBox.Location = New System.Drawing.Point(79, 239)
        Me.OverlayTypeComboBox.Name = "OverlayTypeComboBox"
        Me.OverlayTypeComboBox.Size = New System.Drawing.Size(237, 23)
        Me.OverlayTypeComboBox.TabIndex = 1
        '
        'ThemeTree
        '
        Me.ThemeTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThemeTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.ThemeTree.Location = New System.Drawing.Point(6, 6)
        Me.ThemeTree.Name = "ThemeTree"
        Me.ThemeTree.Size = New System.Drawing.Size(344, 227)
        Me.ThemeTree.TabIndex = 0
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
        'ListTab
        '
        Me.ListTab.Controls.Add(Me.RouteListBox)
        Me.ListTab.Location = New System.Drawing.Point(4, 22)
        Me.ListTab.Name = "ListTab"
        Me.ListTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ListTab.Size = New System.Drawing.Size(358, 324)
        Me.ListTab.TabIndex = 1
        Me.ListTab.Tag = "OSRM"
        Me.ListTab.Text = "Overlays"
        Me.ListTab.UseVisualStyleBackColor = True
        '
        'RouteListBox
        '
        Me.RouteListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RouteListBox.FormattingEnabled = True
        Me.RouteListBox.Location = New System.Drawing.Point(6, 6)
        Me.RouteListBox.Name = "lbOsrmExpression"
        Me.RouteListBox.Size = New System.Drawing.Size(314, 303)
        Me.RouteListBox.TabIndex = 1
        '
        'FilterTab
        '
        Me.FilterTab.Controls.Add(Me.FilterListBox)
        Me.FilterTab.Location = New System.Drawing.Point(4, 22)
        Me.FilterTab.Name = "FilterTab"
        Me.FilterTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FilterTab.Size = New System.Drawing.Size(358, 324)
        Me.FilterTab.TabIndex = 2
        Me.FilterTab.Tag = "VALHALLA"
        Me.FilterTab.Text = "Properties"
        Me.FilterTab.UseVisualStyleBackColor = True
        '
        'FilterListBox
        '
        Me.FilterListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilterListBox.FormattingEnabled = True
        Me.FilterListBox.Location = New System.Drawing.Point(6, 6)
        Me.FilterListBox.Name = "lbValhallaExpression"
        Me.FilterListBox.Size = New System.Drawing.Size(314, 303)
        Me.FilterListBox.TabIndex = 1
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
        Me.Controls.Add(Me.SaveStateCheckBox)
        Me.Controls.Add(Me.ReverseCheckBox)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.SpeedTextBox)
        Me.Controls.Add(Me.LimitLabel)
        Me.Controls.Add(Me.SpeedLimitCheckBox)
        Me.Controls.Add(Me.SpeedHintLabel)
        Me.Controls.Add(Me.DistanceHintLabel)
        Me.Controls.Add(Me.TimeHintLabel)
        Me.Controls.Add(Me.StartLabel)
        Me.Controls.Add(Me.UnitsLabel)
        Me.Controls.Add(Me.OptionsLabel)
        Me.Controls.Add(Me.OverlayLabel)
        Me.Controls.Add(Me.OverlayComboBox)
        Me.Controls.Add(Me.MergeCheckBox)
        Me.Controls.Add(Me.DistanceTextBox)
        Me.Controls.Add(Me.OriginsTextBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormIsochrones"
        Me.Text = "Isochrones Dialog"
        Me.OptionsTabs.ResumeLayout(False)
        Me.OverlayTab.ResumeLayout(False)
        Me.OverlayTab.PerformLayout()
        Me.ListTab.ResumeLayout(False)
        Me.FilterTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ModeLabel As System.Windows.Forms.Label
    Friend WithEvents SaveStateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReverseCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents SpeedTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LimitLabel As System.Windows.Forms.Label
    Friend WithEvents SpeedLimitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SpeedHintLabel As System.Windows.Forms.Label
    Friend WithEvents DistanceHintLabel As System.Windows.Forms.Label
    Friend WithEvents TimeHintLabel As System.Windows.Forms.Label
    Friend WithEvents StartLabel As System.Windows.Forms.Label
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MergeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DistanceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OriginsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionsTabs As System.Windows.Forms.TabControl
    Friend WithEvents OverlayTab As System.Windows.Forms.TabPage
    Friend WithEvents PickedOverlayTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PickOverlayButton As System.Windows.Forms.Button
    Friend WithEvents OverlayCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents LayersLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ThemeTree As System.Windows.Forms.TreeView
    Friend WithEvents NegateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents BufferTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ThresholdLabel As System.Windows.Forms.Label
    Friend WithEvents ListTab As System.Windows.Forms.TabPage
    Friend WithEvents RouteListBox As System.Windows.Forms.ListBox
    Friend WithEvents FilterTab As System.Windows.Forms.TabPage
    Friend WithEvents FilterListBox As System.Windows.Forms.ListBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
