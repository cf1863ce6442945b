<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLinkPoints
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
        Me.tvItems = New System.Windows.Forms.TreeView()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.TreeTab = New System.Windows.Forms.TabPage()
        Me.NoGoTextBox = New System.Windows.Forms.TextBox()
        Me.NoGoBrowseButton = New System.Windows.Forms.Button()
        Me.NoGoLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterCombo = New System.Windows.Forms.ComboBox()
        Me.OsrmTab = New System.Windows.Forms.TabPage()
        Me.OsrmList = New System.Windows.Forms.ListBox()
        Me.ValhallaTab = New System.Windows.Forms.TabPage()
        Me.ValhallaList = New System.Windows.Forms.ListBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.AttributesButton = New System.Windows.Forms.Button()
        Me.OverlayGroup = New System.Windows.Forms.GroupBox()
        Me.OverlayTextBox = New System.Windows.Forms.TextBox()
        Me.OverlayBrowseButton = New System.Windows.Forms.Button()
        Me.OverlayLabel = New System.Windows.Forms.Label()
        Me.AttributeGroup = New System.Windows.Forms.GroupBox()
        Me.AttributeTextBox = New System.Windows.Forms.TextBox()
        Me.AttributeBrowseButton = New System.Windows.Forms.Button()
        Me.AttributeLabel = New System.Windows.Forms.Label()
        Me.FromSelectionCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainTabs.SuspendLayout()
        Me.TreeTab.SuspendLayout()
        Me.OsrmTab.SuspendLayout()
        Me.ValhallaTab.SuspendLayout()
        Me.OverlayGroup.SuspendLayout()
        Me.AttributeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvItems
        '
        Me.tvItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvItems.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.tvItems.HideSelection = False
        Me.tvItems.Location = New System.Drawing.Point(6, 6)
        Me.tvItems.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tvItems.Name = "tvItems"
        Me.tvItems.Size = New System.Drawing.Size(312, 227)
        Me.tvItems.TabIndex = 0
        '
        'MainTabs
        '
        Me.MainTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainTabs.Controls.Add(Me.TreeTab)
        Me.MainTabs.Controls.Add(Me.OsrmTab)
        Me.MainTabs.Controls.Add(Me.ValhallaTab)
        Me.MainTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.MainTabs.Location = New System.Drawing.Point(12, 12)
        Me.MainTabs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MainTabs.Name = "MainTabs"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(334, 331)
        Me.MainTabs.TabIndex = 2
        '
        'TreeTab
        '
        Me.TreeTab.Controls.Add(Me.NoGoTextBox)
        Me.TreeTab.Controls.Add(Me.NoGoBrowseButton)
        Me.TreeTab.Controls.Add(Me.NoGoLabel)
        Me.TreeTab.Controls.Add(Me.SpatialFilterLabel)
        Me.TreeTab.Controls.Add(Me.SpatialFilterCombo)
        Me.TreeTab.Controls.Add(Me.tvItems)
        Me.TreeTab.Location = New System.Drawing.Point(4, 24)
        Me.TreeTab.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeTab.Name = "TreeTab"
        Me.TreeTab.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeTab.Size = New System.Drawing.Size(326, 303)
        Me.TreeTab.TabIndex = 0
        Me.TreeTab.Tag = "SIS"
        Me.TreeTab.Text = "LinkPoints"
        Me.TreeTab.UseVisualStyleBackColor = True
        '
        'NoGoTextBox
        '
        Me.NoGoTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoGoTextBox.Location = New System.Drawing.Point(79, 269)
        Me.NoGoTextBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NoGoTextBox.Name = "NoGoTextBox"
        Me.NoGoTextBox.Size = New System.Drawing.Size(206, 23)
        Me.NoGoTextBox.TabIndex = 50
        '
        'NoGoBrowseButton
        '
        Me.NoGoBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoGoBrowseButton.Location = New System.Drawing.Point(291, 269)
        Me.NoGoBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NoGoBrowseButton.Name = "NoGoBrowseButton"
        Me.NoGoBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.NoGoBrowseButton.TabIndex = 49
        Me.NoGoBrowseButton.Text = "..."
        Me.NoGoBrowseButton.UseVisualStyleBackColor = True
        '
        'NoGoLabel
        '
        Me.NoGoLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoGoLabel.AutoSize = True
        Me.NoGoLabel.Location = New System.Drawing.Point(6, 273)
        Me.NoGoLabel.Name = "NoGoLabel"
        Me.NoGoLabel.Size = New System.Drawing.Size(52, 15)
        Me.NoGoLabel.TabIndex = 48
        Me.NoGoLabel.Text = "LP Note:"
        '
        'SpatialFilterLabel
        '
        Me.SpatialFilterLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterLabel.AutoSize = True
        Me.SpatialFilterLabel.Location = New System.Drawing.Point(6, 243)
        Me.SpatialFilterLabel.Name = "SpatialFilterLabel"
        Me.SpatialFilterLabel.Size = New System.Drawing.Size(67, 15)
        Me.SpatialFilterLabel.TabIndex = 2
        Me.SpatialFilterLabel.Text = "LP Method:"
        '
        'SpatialFilterCombo
        '
        Me.SpatialFilterCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SpatialFilterCombo.FormattingEnabled = True
        Me.SpatialFilterCombo.Location = New System.Drawing.Point(79, 241)
        Me.SpatialFilterCombo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SpatialFilterCombo.Name = "SpatialFilterCombo"
        Me.SpatialFilterCombo.Size = New System.Drawing.Size(206, 23)
        Me.SpatialFilterCombo.TabIndex = 1
        '
        'OsrmTab
        '
        Me.OsrmTab.Controls.Add(Me.OsrmList)
        Me.OsrmTab.Location = New System.Drawing.Point(4, 24)
        Me.OsrmTab.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OsrmTab.Name = "OsrmTab"
        Me.OsrmTab.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OsrmTab.Size = New System.Drawing.Size(326, 303)
        Me.OsrmTab.TabIndex = 1
        Me.OsrmTab.Tag = "OSRM"
        Me.OsrmTab.Text = "OverlayCursor"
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
        Me.OsrmList.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OsrmList.Name = "lbOsrmExpression"
        Me.OsrmList.Size = New System.Drawing.Size(314, 274)
        Me.OsrmList.TabIndex = 0
        '
        'ValhallaTab
        '
        Me.ValhallaTab.Controls.Add(Me.ValhallaList)
        Me.ValhallaTab.Location = New System.Drawing.Point(4, 24)
        Me.ValhallaTab.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ValhallaTab.Name = "ValhallaTab"
        Me.ValhallaTab.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ValhallaTab.Size = New System.Drawing.Size(326, 303)
        Me.ValhallaTab.TabIndex = 2
        Me.ValhallaTab.Tag = "VALHALLA"
        Me.ValhallaTab.Text = "List"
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
        Me.ValhallaList.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ValhallaList.Name = "lbValhallaExpression"
        Me.ValhallaList.Size = New System.Drawing.Size(314, 274)
        Me.ValhallaList.TabIndex = 0
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(268, 539)
        Me.CancelButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(78, 24)
        Me.CancelButton.TabIndex = 11
        Me.CancelButton.TabStop = False
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Enabled = False
        Me.OkButton.Location = New System.Drawing.Point(186, 539)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(78, 24)
        Me.OkButton.TabIndex = 10
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(43, 502)
        Me.HintLabel.Name = "HintLabel"
        Me.HintLabel.Size = New System.Drawing.Size(158, 13)
        Me.HintLabel.TabIndex = 30
        Me.HintLabel.Text = "Does not delete Line layers or items"
        '
        'AttributesButton
        '
        Me.AttributesButton.Location = New System.Drawing.Point(215, 497)
        Me.AttributesButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributesButton.Name = "AttributesButton"
        Me.AttributesButton.Size = New System.Drawing.Size(86, 22)
        Me.AttributesButton.TabIndex = 29
        Me.AttributesButton.TabStop = False
        Me.AttributesButton.Text = "No Go Areas"
        Me.AttributesButton.UseVisualStyleBackColor = True
        '
        'OverlayGroup
        '
        Me.OverlayGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OverlayGroup.Controls.Add(Me.OverlayTextBox)
        Me.OverlayGroup.Controls.Add(Me.OverlayBrowseButton)
        Me.OverlayGroup.Controls.Add(Me.OverlayLabel)
        Me.OverlayGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayGroup.Location = New System.Drawing.Point(10, 433)
        Me.OverlayGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayGroup.Name = "OverlayGroup"
        Me.OverlayGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayGroup.Size = New System.Drawing.Size(331, 51)
        Me.OverlayGroup.TabIndex = 28
        Me.OverlayGroup.TabStop = False
        Me.OverlayGroup.Text = "Start Item"
        '
        'OverlayTextBox
        '
        Me.OverlayTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OverlayTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayTextBox.Location = New System.Drawing.Point(85, 18)
        Me.OverlayTextBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayTextBox.Name = "OverlayTextBox"
        Me.OverlayTextBox.Size = New System.Drawing.Size(206, 20)
        Me.OverlayTextBox.TabIndex = 53
        '
        'OverlayBrowseButton
        '
        Me.OverlayBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OverlayBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayBrowseButton.Location = New System.Drawing.Point(297, 15)
        Me.OverlayBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayBrowseButton.Name = "OverlayBrowseButton"
        Me.OverlayBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.OverlayBrowseButton.TabIndex = 52
        Me.OverlayBrowseButton.Text = "..."
        Me.OverlayBrowseButton.UseVisualStyleBackColor = True
        '
        'OverlayLabel
        '
        Me.OverlayLabel.AutoSize = True
        Me.OverlayLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayLabel.Location = New System.Drawing.Point(33, 21)
        Me.OverlayLabel.Name = "OverlayLabel"
        Me.OverlayLabel.Size = New System.Drawing.Size(46, 13)
        Me.OverlayLabel.TabIndex = 2
        Me.OverlayLabel.Text = "Item ID:"
        '
        'AttributeGroup
        '
        Me.AttributeGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AttributeGroup.Controls.Add(Me.AttributeTextBox)
        Me.AttributeGroup.Controls.Add(Me.AttributeBrowseButton)
        Me.AttributeGroup.Controls.Add(Me.AttributeLabel)
        Me.AttributeGroup.Controls.Add(Me.FromSelectionCheckBox)
        Me.AttributeGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AttributeGroup.Location = New System.Drawing.Point(12, 351)
        Me.AttributeGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributeGroup.Name = "AttributeGroup"
        Me.AttributeGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributeGroup.Size = New System.Drawing.Size(330, 65)
        Me.AttributeGroup.TabIndex = 27
        Me.AttributeGroup.TabStop = False
        Me.AttributeGroup.Text = "End Item(s)"
        '
        'AttributeTextBox
        '
        Me.AttributeTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AttributeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AttributeTextBox.Location = New System.Drawing.Point(83, 36)
        Me.AttributeTextBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributeTextBox.Name = "AttributeTextBox"
        Me.AttributeTextBox.Size = New System.Drawing.Size(206, 20)
        Me.AttributeTextBox.TabIndex = 51
        '
        'AttributeBrowseButton
        '
        Me.AttributeBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AttributeBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AttributeBrowseButton.Location = New System.Drawing.Point(295, 33)
        Me.AttributeBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributeBrowseButton.Name = "AttributeBrowseButton"
        Me.AttributeBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.AttributeBrowseButton.TabIndex = 50
        Me.AttributeBrowseButton.Text = "..."
        Me.AttributeBrowseButton.UseVisualStyleBackColor = True
        '
        'AttributeLabel
        '
        Me.AttributeLabel.AutoSize = True
        Me.AttributeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AttributeLabel.Location = New System.Drawing.Point(31, 39)
        Me.AttributeLabel.Name = "AttributeLabel"
        Me.AttributeLabel.Size = New System.Drawing.Size(46, 13)
        Me.AttributeLabel.TabIndex = 2
        Me.AttributeLabel.Text = "Item ID:"
        '
        'FromSelectionCheckBox
        '
        Me.FromSelectionCheckBox.AutoSize = True
        Me.FromSelectionCheckBox.Enabled = False
        Me.FromSelectionCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromSelectionCheckBox.Location = New System.Drawing.Point(83, 11)
        Me.FromSelectionCheckBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromSelectionCheckBox.Name = "FromSelectionCheckBox"
        Me.FromSelectionCheckBox.Size = New System.Drawing.Size(117, 17)
        Me.FromSelectionCheckBox.TabIndex = 21
        Me.FromSelectionCheckBox.Text = "Selected Lines"
        Me.FromSelectionCheckBox.UseVisualStyleBackColor = True
        '
        'FormLinkPoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 575)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.AttributesButton)
        Me.Controls.Add(Me.OverlayGroup)
        Me.Controls.Add(Me.AttributeGroup)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.MainTabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FormLinkPoints"
        Me.Text = "Create Routes between Link Points"
        Me.MainTabs.ResumeLayout(False)
        Me.TreeTab.ResumeLayout(False)
        Me.TreeTab.PerformLayout()
        Me.OsrmTab.ResumeLayout(False)
        Me.ValhallaTab.ResumeLayout(False)
        Me.OverlayGroup.ResumeLayout(False)
        Me.OverlayGroup.PerformLayout()
        Me.AttributeGroup.ResumeLayout(False)
        Me.AttributeGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvItems As TreeView
    Friend WithEvents MainTabs As TabControl
    Friend WithEvents TreeTab As TabPage
    Friend WithEvents OsrmTab As TabPage
    Friend WithEvents ValhallaTab As TabPage
    Friend WithEvents CancelButton As Button
    Friend WithEvents OkButton As Button
    Friend WithEvents SpatialFilterLabel As Label
    Friend WithEvents SpatialFilterCombo As ComboBox
    Friend WithEvents OsrmList As ListBox
    Friend WithEvents ValhallaList As ListBox
    Friend WithEvents NoGoTextBox As TextBox
    Friend WithEvents NoGoBrowseButton As Button
    Friend WithEvents NoGoLabel As Label
    Friend WithEvents HintLabel As Label
    Friend WithEvents AttributesButton As Button
    Friend WithEvents OverlayGroup As GroupBox
    Friend WithEvents OverlayTextBox As TextBox
    Friend WithEvents OverlayBrowseButton As Button
    Friend WithEvents OverlayLabel As Label
    Friend WithEvents AttributeGroup As GroupBox
    Friend WithEvents AttributeTextBox As TextBox
    Friend WithEvents AttributeBrowseButton As Button
    Friend WithEvents AttributeLabel As Label
    Friend WithEvents FromSelectionCheckBox As CheckBox
End Class
