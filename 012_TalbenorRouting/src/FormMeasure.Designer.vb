<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMeasure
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLinkPoints))
        Me.ExpressionTree = New System.Windows.Forms.TreeView()
        Me.OptionTabs = New System.Windows.Forms.TabControl()
        Me.ExpressionTab = New System.Windows.Forms.TabPage()
        Me.OverlayTextBox = New System.Windows.Forms.TextBox()
        Me.PickOverlayButton = New System.Windows.Forms.Button()
        Me.RestrictionLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterCombo = New System.Windows.Forms.ComboBox()
        Me.OsrmTab = New System.Windows.Forms.TabPage()
        Me.OsrmList = New System.Windows.Forms.ListBox()
        Me.ValhallaTab = New System.Windows.Forms.TabPage()
        Me.ValhallaList = New System.Windows.Forms.ListBox()
        Me.InternalOverlayCheck = New System.Windows.Forms.CheckBox()
        Me.TemporaryOverlayCheck = New System.Windows.Forms.CheckBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MeasureButton = New System.Windows.Forms.Button()
        Me.OptionTabs.SuspendLayout()
        Me.ExpressionTab.SuspendLayout()
        Me.OsrmTab.SuspendLayout()
        Me.ValhallaTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExpressionTree
        '
        Me.ExpressionTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExpressionTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.ExpressionTree.HideSelection = False
        Me.ExpressionTree.Location = New System.Drawing.Point(6, 6)
        Me.ExpressionTree.Name = "ExpressionTree"
        Me.ExpressionTree.Size = New System.Drawing.Size(312, 252)
        Me.ExpressionTree.TabIndex = 0
        '
        'OptionTabs
        '
        Me.OptionTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionTabs.Controls.Add(Me.ExpressionTab)
        Me.OptionTabs.Controls.Add(Me.OsrmTab)
        Me.OptionTabs.Controls.Add(Me.ValhallaTab)
        Me.OptionTabs.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.OptionTabs.Location = New System.Drawing.Point(12, 12)
        Me.OptionTabs.Name = "OptionTabs"
        Me.OptionTabs.SelectedIndex = 0
        Me.OptionTabs.Size = New System.Drawing.Size(334, 350)
        Me.OptionTabs.TabIndex = 2
        '
        'ExpressionTab
        '
        Me.ExpressionTab.Controls.Add(Me.OverlayTextBox)
        Me.ExpressionTab.Controls.Add(Me.PickOverlayButton)
        Me.ExpressionTab.Controls.Add(Me.RestrictionLabel)
        Me.ExpressionTab.Controls.Add(Me.SpatialFilterLabel)
        Me.ExpressionTab.Controls.Add(Me.SpatialFilterCombo)
        Me.ExpressionTab.Controls.Add(Me.ExpressionTree)
        Me.ExpressionTab.Location = New System.Drawing.Point(4, 24)
        Me.ExpressionTab.Name = "ExpressionTab"
        Me.ExpressionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ExpressionTab.Size = New System.Drawing.Size(326, 322)
        Me.ExpressionTab.TabIndex = 0
        Me.ExpressionTab.Tag = "SIS"
        Me.ExpressionTab.Text = "Routing"
        Me.ExpressionTab.UseVisualStyleBackColor = True
        '
        'OverlayTextBox
        '
        Me.OverlayTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OverlayTextBox.Location = New System.Drawing.Point(79, 293)
        Me.OverlayTextBox.Name = "OverlayTextBox"
        Me.OverlayTextBox.Size = New System.Drawing.Size(206, 23)
        Me.OverlayTextBox.TabIndex = 50
        '
        'PickOverlayButton
        '
        Me.PickOverlayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PickOverlayButton.Location = New System.Drawing.Point(291, 292)
        Me.PickOverlayButton.Name = "PickOverlayButton"
        Me.PickOverlayButton.Size = New System.Drawing.Size(27, 24)
        Me.PickOverlayButton.TabIndex = 49
        Me.PickOverlayButton.Text = "P"
        Me.PickOverlayButton.UseVisualStyleBackColor = True
        '
        'RestrictionLabel
        '
        Me.RestrictionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RestrictionLabel.AutoSize = True
        Me.RestrictionLabel.Location = New System.Drawing.Point(6, 296)
        Me.RestrictionLabel.Name = "RestrictionLabel"
        Me.RestrictionLabel.Size = New System.Drawing.Size(52, 15)
        Me.RestrictionLabel.TabIndex = 48
        Me.RestrictionLabel.Text = "Restrict:"
        '
        'SpatialFilterLabel
        '
        Me.SpatialFilterLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterLabel.AutoSize = True
        Me.SpatialFilterLabel.Location = New System.Drawing.Point(6, 267)
        Me.SpatialFilterLabel.Name = "SpatialFilterLabel"
        Me.SpatialFilterLabel.Size = New System.Drawing.Size(67, 15)
        Me.SpatialFilterLabel.TabIndex = 2
        Me.SpatialFilterLabel.Text = "Cost Attribute:"
        '
        'SpatialFilterCombo
        '
        Me.SpatialFilterCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SpatialFilterCombo.FormattingEnabled = True
        Me.SpatialFilterCombo.Location = New System.Drawing.Point(79, 264)
        Me.SpatialFilterCombo.Name = "SpatialFilterCombo"
        Me.SpatialFilterCombo.Size = New System.Drawing.Size(206, 23)
        Me.SpatialFilterCombo.TabIndex = 1
        '
        'OsrmTab
        '
        Me.OsrmTab.Controls.Add(Me.OsrmList)
        Me.OsrmTab.Location = New System.Drawing.Point(4, 24)
        Me.OsrmTab.Name = "OsrmTab"
        Me.OsrmTab.Padding = New System.Windows.Forms.Padding(3)
        Me.OsrmTab.Size = New System.Drawing.Size(326, 322)
        Me.OsrmTab.TabIndex = 1
        Me.OsrmTab.Tag = "OSRM"
        Me.OsrmTab.Text = "Point Snap"
        Me.OsrmTab.UseVisualStyleBackColor = True
        '
        'OsrmList
        '
        Me.OsrmList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OsrmList.FormattingEnabled = True
        Me.OsrmList.ItemHeight = 15
        Me.OsrmList.Location = New System.Drawing.Point(6, 11)
        Me.OsrmList.Name = "lbOsrmExpression"
        Me.OsrmList.Size = New System.Drawing.Size(314, 304)
        Me.OsrmList.TabIndex = 0
        '
        'ValhallaTab
        '
        Me.ValhallaTab.Controls.Add(Me.ValhallaList)
        Me.ValhallaTab.Location = New System.Drawing.Point(4, 24)
        Me.ValhallaTab.Name = "ValhallaTab"
        Me.ValhallaTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ValhallaTab.Size = New System.Drawing.Size(326, 322)
        Me.ValhallaTab.TabIndex = 2
        Me.ValhallaTab.Tag = "VALHALLA"
        Me.ValhallaTab.Text = "Link Split"
        Me.ValhallaTab.UseVisualStyleBackColor = True
        '
        'ValhallaList
        '
        Me.ValhallaList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValhallaList.FormattingEnabled = True
        Me.ValhallaList.ItemHeight = 15
        Me.ValhallaList.Location = New System.Drawing.Point(6, 11)
        Me.ValhallaList.Name = "lbValhallaExpression"
        Me.ValhallaList.Size = New System.Drawing.Size(314, 304)
        Me.ValhallaList.TabIndex = 0
        '
        'InternalOverlayCheck
        '
        Me.InternalOverlayCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InternalOverlayCheck.AutoSize = True
        Me.InternalOverlayCheck.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.InternalOverlayCheck.Location = New System.Drawing.Point(16, 401)
        Me.InternalOverlayCheck.Name = "InternalOverlayCheck"
        Me.InternalOverlayCheck.Size = New System.Drawing.Size(138, 19)
        Me.InternalOverlayCheck.TabIndex = 9
        Me.InternalOverlayCheck.Text = "Save as Route Item"
        Me.InternalOverlayCheck.UseVisualStyleBackColor = True
        '
        'TemporaryOverlayCheck
        '
        Me.TemporaryOverlayCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TemporaryOverlayCheck.AutoSize = True
        Me.TemporaryOverlayCheck.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.TemporaryOverlayCheck.Location = New System.Drawing.Point(16, 376)
        Me.TemporaryOverlayCheck.Name = "TemporaryOverlayCheck"
        Me.TemporaryOverlayCheck.Size = New System.Drawing.Size(316, 19)
        Me.TemporaryOverlayCheck.TabIndex = 8
        Me.TemporaryOverlayCheck.Text = "Create Route Map Item for Route Measuring Overlay"
        Me.TemporaryOverlayCheck.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(268, 420)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(78, 24)
        Me.CancelButton.TabIndex = 11
        Me.CancelButton.TabStop = False
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'MeasureButton
        '
        Me.MeasureButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MeasureButton.Location = New System.Drawing.Point(186, 420)
        Me.MeasureButton.Name = "MeasureButton"
        Me.MeasureButton.Size = New System.Drawing.Size(78, 24)
        Me.MeasureButton.TabIndex = 10
        Me.MeasureButton.Text = "Measure"
        Me.MeasureButton.UseVisualStyleBackColor = True
        '
        'FormMeasure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 456)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.MeasureButton)
        Me.Controls.Add(Me.InternalOverlayCheck)
        Me.Controls.Add(Me.TemporaryOverlayCheck)
        Me.Controls.Add(Me.OptionTabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormMeasure"
        Me.Text = "Measure Route Section"
        Me.OptionTabs.ResumeLayout(False)
        Me.ExpressionTab.ResumeLayout(False)
        Me.ExpressionTab.PerformLayout()
        Me.OsrmTab.ResumeLayout(False)
        Me.ValhallaTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ExpressionTree As TreeView
    Friend WithEvents OptionTabs As TabControl
    Friend WithEvents ExpressionTab As TabPage
    Friend WithEvents OsrmTab As TabPage
    Friend WithEvents ValhallaTab As TabPage
    Friend WithEvents InternalOverlayCheck As CheckBox
    Friend WithEvents TemporaryOverlayCheck As CheckBox
    Friend WithEvents CancelButton As Button
    Friend WithEvents MeasureButton As Button
    Friend WithEvents SpatialFilterLabel As Label
    Friend WithEvents SpatialFilterCombo As ComboBox
    Friend WithEvents OsrmList As ListBox
    Friend WithEvents ValhallaList As ListBox
    Friend WithEvents OverlayTextBox As TextBox
    Friend WithEvents PickOverlayButton As Button
    Friend WithEvents RestrictionLabel As Label
End Class
