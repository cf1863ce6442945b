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
        Me.ExpressionLabel = New System.Windows.Forms.Label()
        Me.ExpressionCombo = New System.Windows.Forms.ComboBox()
        Me.LeftListTab = New System.Windows.Forms.TabPage()
        Me.LeftList = New System.Windows.Forms.ListBox()
        Me.RightListTab = New System.Windows.Forms.TabPage()
        Me.RightList = New System.Windows.Forms.ListBox()
        Me.InternalOverlayCheck = New System.Windows.Forms.CheckBox()
        Me.TemporaryOverlayCheck = New System.Windows.Forms.CheckBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MeasureButton = New System.Windows.Forms.Button()
        Me.OptionTabs.SuspendLayout()
        Me.ExpressionTab.SuspendLayout()
        Me.LeftListTab.SuspendLayout()
        Me.RightListTab.SuspendLayout()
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
        Me.OptionTabs.Controls.Add(Me.LeftListTab)
        Me.OptionTabs.Controls.Add(Me.RightListTab)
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
        Me.ExpressionTab.Controls.Add(Me.ExpressionLabel)
        Me.ExpressionTab.Controls.Add(Me.ExpressionCombo)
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
        'ExpressionLabel
        '
        Me.ExpressionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionLabel.AutoSize = True
        Me.ExpressionLabel.Location = New System.Drawing.Point(6, 267)
        Me.ExpressionLabel.Name = "ExpressionLabel"
        Me.ExpressionLabel.Size = New System.Drawing.Size(67, 15)
        Me.ExpressionLabel.TabIndex = 2
        Me.ExpressionLabel.Text = "Cost Attribute:"
        '
        'ExpressionCombo
        '
        Me.ExpressionCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ExpressionCombo.FormattingEnabled = True
        Me.ExpressionCombo.Location = New System.Drawing.Point(79, 264)
        Me.ExpressionCombo.Name = "ExpressionCombo"
        Me.ExpressionCombo.Size = New System.Drawing.Size(206, 23)
        Me.ExpressionCombo.TabIndex = 1
        '
        'LeftListTab
        '
        Me.LeftListTab.Controls.Add(Me.LeftList)
        Me.LeftListTab.Location = New System.Drawing.Point(4, 24)
        Me.LeftListTab.Name = "LeftListTab"
        Me.LeftListTab.Padding = New System.Windows.Forms.Padding(3)
        Me.LeftListTab.Size = New System.Drawing.Size(326, 322)
        Me.LeftListTab.TabIndex = 1
        Me.LeftListTab.Tag = "OSRM"
        Me.LeftListTab.Text = "Point Snap"
        Me.LeftListTab.UseVisualStyleBackColor = True
        '
        'LeftList
        '
        Me.LeftList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LeftList.FormattingEnabled = True
        Me.LeftList.ItemHeight = 15
        Me.LeftList.Location = New System.Drawing.Point(6, 11)
        Me.LeftList.Name = "lbOsrmExpression"
        Me.LeftList.Size = New System.Drawing.Size(314, 304)
        Me.LeftList.TabIndex = 0
        '
        'RightListTab
        '
        Me.RightListTab.Controls.Add(Me.RightList)
        Me.RightListTab.Location = New System.Drawing.Point(4, 24)
        Me.RightListTab.Name = "RightListTab"
        Me.RightListTab.Padding = New System.Windows.Forms.Padding(3)
        Me.RightListTab.Size = New System.Drawing.Size(326, 322)
        Me.RightListTab.TabIndex = 2
        Me.RightListTab.Tag = "VALHALLA"
        Me.RightListTab.Text = "Link Split"
        Me.RightListTab.UseVisualStyleBackColor = True
        '
        'RightList
        '
        Me.RightList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RightList.FormattingEnabled = True
        Me.RightList.ItemHeight = 15
        Me.RightList.Location = New System.Drawing.Point(6, 11)
        Me.RightList.Name = "lbValhallaExpression"
        Me.RightList.Size = New System.Drawing.Size(314, 304)
        Me.RightList.TabIndex = 0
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
        Me.LeftListTab.ResumeLayout(False)
        Me.RightListTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ExpressionTree As TreeView
    Friend WithEvents OptionTabs As TabControl
    Friend WithEvents ExpressionTab As TabPage
    Friend WithEvents LeftListTab As TabPage
    Friend WithEvents RightListTab As TabPage
    Friend WithEvents InternalOverlayCheck As CheckBox
    Friend WithEvents TemporaryOverlayCheck As CheckBox
    Friend WithEvents CancelButton As Button
    Friend WithEvents MeasureButton As Button
    Friend WithEvents ExpressionLabel As Label
    Friend WithEvents ExpressionCombo As ComboBox
    Friend WithEvents LeftList As ListBox
    Friend WithEvents RightList As ListBox
    Friend WithEvents OverlayTextBox As TextBox
    Friend WithEvents PickOverlayButton As Button
    Friend WithEvents RestrictionLabel As Label
End Class
