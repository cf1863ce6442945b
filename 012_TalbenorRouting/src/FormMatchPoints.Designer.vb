<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMatchPoints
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMatchPoints))
        Me.ExpressionTree = New System.Windows.Forms.TreeView()
        Me.OptionTabs = New System.Windows.Forms.TabControl()
        Me.TabPageExpression = New System.Windows.Forms.TabPage()
        Me.NoGoBox = New System.Windows.Forms.TextBox()
        Me.NoGoBrowseButton = New System.Windows.Forms.Button()
        Me.NoGoLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterLabel = New System.Windows.Forms.Label()
        Me.SpatialFilterBox = New System.Windows.Forms.ComboBox()
        Me.OsrmPage = New System.Windows.Forms.TabPage()
        Me.OsrmList = New System.Windows.Forms.ListBox()
        Me.ValhallaPage = New System.Windows.Forms.TabPage()
        Me.ValhallaList = New System.Windows.Forms.ListBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.RunButton = New System.Windows.Forms.Button()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.AttributesButton = New System.Windows.Forms.Button()
        Me.ToGroup = New System.Windows.Forms.GroupBox()
        Me.ToFieldBox = New System.Windows.Forms.ComboBox()
        Me.ToFieldLabel = New System.Windows.Forms.Label()
        Me.ToLayerBox = New System.Windows.Forms.TextBox()
        Me.ToLayerBrowseButton = New System.Windows.Forms.Button()
        Me.ToLayerLabel = New System.Windows.Forms.Label()
        Me.FromGroup = New System.Windows.Forms.GroupBox()
        Me.FromFieldBox = New System.Windows.Forms.ComboBox()
        Me.FromFieldLabel = New System.Windows.Forms.Label()
        Me.FromLayerBox = New System.Windows.Forms.TextBox()
        Me.FromLayerBrowseButton = New System.Windows.Forms.Button()
        Me.FromLayerLabel = New System.Windows.Forms.Label()
        Me.SelectionCheck = New System.Windows.Forms.CheckBox()
        Me.DistanceLabel = New System.Windows.Forms.Label()
        Me.DistanceBox = New System.Windows.Forms.TextBox()
        Me.MaxLimitCheck = New System.Windows.Forms.CheckBox()
        Me.OptionTabs.SuspendLayout()
        Me.TabPageExpression.SuspendLayout()
        Me.OsrmPage.SuspendLayout()
        Me.ValhallaPage.SuspendLayout()
        Me.ToGroup.SuspendLayout()
        Me.FromGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExpressionTree
        '
        Me.ExpressionTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExpressionTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.ExpressionTree.HideSelection = False
        Me.ExpressionTree.Location = New System.Drawing.Point(6, 6)
        Me.ExpressionTree.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ExpressionTree.Name = "ExpressionTree"
        Me.ExpressionTree.Size = New System.Drawing.Size(312, 227)
        Me.ExpressionTree.TabIndex = 0
        '
        'OptionTabs
        '
        Me.OptionTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionTabs.Controls.Add(Me.TabPageExpression)
        Me.OptionTabs.Controls.Add(Me.OsrmPage)
        Me.OptionTabs.Controls.Add(Me.ValhallaPage)
        Me.OptionTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.OptionTabs.Location = New System.Drawing.Point(12, 12)
        Me.OptionTabs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OptionTabs.Name = "TabControl1"
        Me.OptionTabs.SelectedIndex = 0
        Me.OptionTabs.Size = New System.Drawing.Size(334, 331)
        Me.OptionTabs.TabIndex = 2
        '
        'TabPageExpression
        '
        Me.TabPageExpression.Controls.Add(Me.NoGoBox)
        Me.TabPageExpression.Controls.Add(Me.NoGoBrowseButton)
        Me.TabPageExpression.Controls.Add(Me.NoGoLabel)
        Me.TabPageExpression.Controls.Add(Me.SpatialFilterLabel)
        Me.TabPageExpression.Controls.Add(Me.SpatialFilterBox)
        Me.TabPageExpression.Controls.Add(Me.ExpressionTree)
        Me.TabPageExpression.Location = New System.Drawing.Point(4, 24)
        Me.TabPageExpression.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPageExpression.Name = "TabPageExpression"
        Me.TabPageExpression.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPageExpression.Size = New System.Drawing.Size(326, 303)
        Me.TabPageExpression.TabIndex = 0
        Me.TabPageExpression.Tag = "SIS"
        Me.TabPageExpression.Text = "TabExpression"
        Me.TabPageExpression.UseVisualStyleBackColor = True
        '
        'NoGoBox
        '
        Me.NoGoBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoGoBox.Location = New System.Drawing.Point(79, 269)
        Me.NoGoBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NoGoBox.Name = "TextBox_Expression"
        Me.NoGoBox.Size = New System.Drawing.Size(206, 23)
        Me.NoGoBox.TabIndex = 50
        '
        'NoGoBrowseButton
        '
        Me.NoGoBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoGoBrowseButton.Location = New System.Drawing.Point(291, 269)
        Me.NoGoBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NoGoBrowseButton.Name = "Button_ExpressionEdit"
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
        Me.NoGoLabel.Name = "Label_ExpressionPrompt"
        Me.NoGoLabel.Size = New System.Drawing.Size(52, 15)
        Me.NoGoLabel.TabIndex = 48
        Me.NoGoLabel.Text = "MatchEx"
        '
        'SpatialFilterLabel
        '
        Me.SpatialFilterLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterLabel.AutoSize = True
        Me.SpatialFilterLabel.Location = New System.Drawing.Point(6, 243)
        Me.SpatialFilterLabel.Name = "Label_Expression"
        Me.SpatialFilterLabel.Size = New System.Drawing.Size(67, 15)
        Me.SpatialFilterLabel.TabIndex = 2
        Me.SpatialFilterLabel.Text = "Expression"
        '
        'SpatialFilterBox
        '
        Me.SpatialFilterBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SpatialFilterBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SpatialFilterBox.FormattingEnabled = True
        Me.SpatialFilterBox.Location = New System.Drawing.Point(79, 241)
        Me.SpatialFilterBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SpatialFilterBox.Name = "ComboBox_Expression"
        Me.SpatialFilterBox.Size = New System.Drawing.Size(206, 23)
        Me.SpatialFilterBox.TabIndex = 1
        '
        'OsrmPage
        '
        Me.OsrmPage.Controls.Add(Me.OsrmList)
        Me.OsrmPage.Location = New System.Drawing.Point(4, 24)
        Me.OsrmPage.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OsrmPage.Name = "TabPageFromLayer"
        Me.OsrmPage.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OsrmPage.Size = New System.Drawing.Size(326, 303)
        Me.OsrmPage.TabIndex = 1
        Me.OsrmPage.Tag = "OSRM"
        Me.OsrmPage.Text = "TabLayers"
        Me.OsrmPage.UseVisualStyleBackColor = True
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
        'ValhallaPage
        '
        Me.ValhallaPage.Controls.Add(Me.ValhallaList)
        Me.ValhallaPage.Location = New System.Drawing.Point(4, 24)
        Me.ValhallaPage.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ValhallaPage.Name = "TabPageToLayer"
        Me.ValhallaPage.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ValhallaPage.Size = New System.Drawing.Size(326, 303)
        Me.ValhallaPage.TabIndex = 2
        Me.ValhallaPage.Tag = "VALHALLA"
        Me.ValhallaPage.Text = "TabLayers"
        Me.ValhallaPage.UseVisualStyleBackColor = True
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
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.Location = New System.Drawing.Point(268, 614)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(78, 24)
        Me.Button_OK.TabIndex = 11
        Me.Button_OK.TabStop = False
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'RunButton
        '
        Me.RunButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RunButton.Enabled = False
        Me.RunButton.Location = New System.Drawing.Point(186, 614)
        Me.RunButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RunButton.Name = "Button_Cancel"
        Me.RunButton.Size = New System.Drawing.Size(78, 24)
        Me.RunButton.TabIndex = 10
        Me.RunButton.Text = "Cancel"
        Me.RunButton.UseVisualStyleBackColor = True
        '
        'SummaryLabel
        '
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.Location = New System.Drawing.Point(44, 548)
        Me.SummaryLabel.Name = "Label_EngineName"
        Me.SummaryLabel.Size = New System.Drawing.Size(158, 13)
        Me.SummaryLabel.TabIndex = 30
        Me.SummaryLabel.Text = "RoutingEngineName Placeholder"
        '
        'AttributesButton
        '
        Me.AttributesButton.Location = New System.Drawing.Point(216, 543)
        Me.AttributesButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributesButton.Name = "Button_Filter"
        Me.AttributesButton.Size = New System.Drawing.Size(86, 22)
        Me.AttributesButton.TabIndex = 29
        Me.AttributesButton.TabStop = False
        Me.AttributesButton.Text = "Filter"
        Me.AttributesButton.UseVisualStyleBackColor = True
        '
        'ToGroup
        '
        Me.ToGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToGroup.Controls.Add(Me.ToFieldBox)
        Me.ToGroup.Controls.Add(Me.ToFieldLabel)
        Me.ToGroup.Controls.Add(Me.ToLayerBox)
        Me.ToGroup.Controls.Add(Me.ToLayerBrowseButton)
        Me.ToGroup.Controls.Add(Me.ToLayerLabel)
        Me.ToGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToGroup.Location = New System.Drawing.Point(11, 458)
        Me.ToGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToGroup.Name = "GroupBox_RoutingEngine"
        Me.ToGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToGroup.Size = New System.Drawing.Size(331, 76)
        Me.ToGroup.TabIndex = 28
        Me.ToGroup.TabStop = False
        Me.ToGroup.Text = "Routing Engine"
        '
        'ToFieldBox
        '
        Me.ToFieldBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToFieldBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToFieldBox.FormattingEnabled = True
        Me.ToFieldBox.Location = New System.Drawing.Point(84, 45)
        Me.ToFieldBox.Name = "ComboBox_RoutingEngine"
        Me.ToFieldBox.Size = New System.Drawing.Size(206, 21)
        Me.ToFieldBox.TabIndex = 55
        '
        'ToFieldLabel
        '
        Me.ToFieldLabel.AutoSize = True
        Me.ToFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToFieldLabel.Location = New System.Drawing.Point(32, 48)
        Me.ToFieldLabel.Name = "Label_EngineRouting"
        Me.ToFieldLabel.Size = New System.Drawing.Size(49, 13)
        Me.ToFieldLabel.TabIndex = 54
        Me.ToFieldLabel.Text = "Routing:"
        '
        'ToLayerBox
        '
        Me.ToLayerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLayerBox.Location = New System.Drawing.Point(85, 18)
        Me.ToLayerBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToLayerBox.Name = "TextBox_Engine"
        Me.ToLayerBox.Size = New System.Drawing.Size(206, 20)
        Me.ToLayerBox.TabIndex = 53
        '
        'ToLayerBrowseButton
        '
        Me.ToLayerBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLayerBrowseButton.Location = New System.Drawing.Point(297, 15)
        Me.ToLayerBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToLayerBrowseButton.Name = "Button_EditEngine"
        Me.ToLayerBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.ToLayerBrowseButton.TabIndex = 52
        Me.ToLayerBrowseButton.Text = "..."
        Me.ToLayerBrowseButton.UseVisualStyleBackColor = True
        '
        'ToLayerLabel
        '
        Me.ToLayerLabel.AutoSize = True
        Me.ToLayerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLayerLabel.Location = New System.Drawing.Point(33, 21)
        Me.ToLayerLabel.Name = "Label_EngineSelection"
        Me.ToLayerLabel.Size = New System.Drawing.Size(43, 13)
        Me.ToLayerLabel.TabIndex = 2
        Me.ToLayerLabel.Text = "Engine:"
        '
        'FromGroup
        '
        Me.FromGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromGroup.Controls.Add(Me.FromFieldBox)
        Me.FromGroup.Controls.Add(Me.FromFieldLabel)
        Me.FromGroup.Controls.Add(Me.FromLayerBox)
        Me.FromGroup.Controls.Add(Me.FromLayerBrowseButton)
        Me.FromGroup.Controls.Add(Me.FromLayerLabel)
        Me.FromGroup.Controls.Add(Me.SelectionCheck)
        Me.FromGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromGroup.Location = New System.Drawing.Point(12, 351)
        Me.FromGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromGroup.Name = "GroupBox_RouteAttributes"
        Me.FromGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromGroup.Size = New System.Drawing.Size(330, 99)
        Me.FromGroup.TabIndex = 27
        Me.FromGroup.TabStop = False
        Me.FromGroup.Text = "Route Attributes"
        '
        'FromFieldBox
        '
        Me.FromFieldBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FromFieldBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromFieldBox.FormattingEnabled = True
        Me.FromFieldBox.Location = New System.Drawing.Point(83, 67)
        Me.FromFieldBox.Name = "ComboBox_RouteUnits"
        Me.FromFieldBox.Size = New System.Drawing.Size(206, 21)
        Me.FromFieldBox.TabIndex = 53
        '
        'FromFieldLabel
        '
        Me.FromFieldLabel.AutoSize = True
        Me.FromFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromFieldLabel.Location = New System.Drawing.Point(31, 70)
        Me.FromFieldLabel.Name = "Label1"
        Me.FromFieldLabel.Size = New System.Drawing.Size(49, 13)
        Me.FromFieldLabel.TabIndex = 52
        Me.FromFieldLabel.Text = "Routing:"
        '
        'FromLayerBox
        '
        Me.FromLayerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLayerBox.Location = New System.Drawing.Point(83, 36)
        Me.FromLayerBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromLayerBox.Name = "TextBox_FromEntity"
        Me.FromLayerBox.Size = New System.Drawing.Size(206, 20)
        Me.FromLayerBox.TabIndex = 51
        '
        'FromLayerBrowseButton
        '
        Me.FromLayerBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLayerBrowseButton.Location = New System.Drawing.Point(295, 33)
        Me.FromLayerBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromLayerBrowseButton.Name = "Button_FromEntity"
        Me.FromLayerBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.FromLayerBrowseButton.TabIndex = 50
        Me.FromLayerBrowseButton.Text = "..."
        Me.FromLayerBrowseButton.UseVisualStyleBackColor = True
        '
        'FromLayerLabel
        '
        Me.FromLayerLabel.AutoSize = True
        Me.FromLayerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLayerLabel.Location = New System.Drawing.Point(31, 39)
        Me.FromLayerLabel.Name = "Label_FromEntity"
        Me.FromLayerLabel.Size = New System.Drawing.Size(46, 13)
        Me.FromLayerLabel.TabIndex = 2
        Me.FromLayerLabel.Text = "Layer:"
        '
        'SelectionCheck
        '
        Me.SelectionCheck.AutoSize = True
        Me.SelectionCheck.Enabled = False
        Me.SelectionCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionCheck.Location = New System.Drawing.Point(83, 11)
        Me.SelectionCheck.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SelectionCheck.Name = "CheckBox_UseSelection"
        Me.SelectionCheck.Size = New System.Drawing.Size(122, 17)
        Me.SelectionCheck.TabIndex = 21
        Me.SelectionCheck.Text = "Only use selection"
        Me.SelectionCheck.UseVisualStyleBackColor = True
        '
        'DistanceLabel
        '
        Me.DistanceLabel.AutoSize = True
        Me.DistanceLabel.Location = New System.Drawing.Point(189, 578)
        Me.DistanceLabel.Name = "Label6"
        Me.DistanceLabel.Size = New System.Drawing.Size(38, 13)
        Me.DistanceLabel.TabIndex = 33
        Me.DistanceLabel.Text = "meters"
        '
        'DistanceBox
        '
        Me.DistanceBox.Location = New System.Drawing.Point(138, 575)
        Me.DistanceBox.Name = "TextBox_Filter"
        Me.DistanceBox.Size = New System.Drawing.Size(46, 20)
        Me.DistanceBox.TabIndex = 32
        '
        'MaxLimitCheck
        '
        Me.MaxLimitCheck.AutoSize = True
        Me.MaxLimitCheck.Location = New System.Drawing.Point(16, 577)
        Me.MaxLimitCheck.Name = "CheckBox_MatchPointOnly"
        Me.MaxLimitCheck.Size = New System.Drawing.Size(118, 17)
        Me.MaxLimitCheck.TabIndex = 31
        Me.MaxLimitCheck.Text = "Within match point"
        Me.MaxLimitCheck.UseVisualStyleBackColor = True
        '
        'FormMatchPoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 650)
        Me.Controls.Add(Me.DistanceLabel)
        Me.Controls.Add(Me.DistanceBox)
        Me.Controls.Add(Me.MaxLimitCheck)
        Me.Controls.Add(Me.SummaryLabel)
        Me.Controls.Add(Me.AttributesButton)
        Me.Controls.Add(Me.ToGroup)
        Me.Controls.Add(Me.FromGroup)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.RunButton)
        Me.Controls.Add(Me.OptionTabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FormMatchPoints"
        Me.Text = "Create Match Points"
        Me.OptionTabs.ResumeLayout(False)
        Me.TabPageExpression.ResumeLayout(False)
        Me.TabPageExpression.PerformLayout()
        Me.OsrmPage.ResumeLayout(False)
        Me.ValhallaPage.ResumeLayout(False)
        Me.ToGroup.ResumeLayout(False)
        Me.ToGroup.PerformLayout()
        Me.FromGroup.ResumeLayout(False)
        Me.FromGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ExpressionTree As TreeView
    Friend WithEvents OptionTabs As TabControl
    Friend WithEvents TabPageExpression As TabPage
    Friend WithEvents OsrmPage As TabPage
    Friend WithEvents ValhallaPage As TabPage
    Friend WithEvents Button_OK As Button
    Friend WithEvents RunButton As Button
    Friend WithEvents SpatialFilterLabel As Label
    Friend WithEvents SpatialFilterBox As ComboBox
    Friend WithEvents OsrmList As ListBox
    Friend WithEvents ValhallaList As ListBox
    Friend WithEvents NoGoBox As TextBox
    Friend WithEvents NoGoBrowseButton As Button
    Friend WithEvents NoGoLabel As Label
    Friend WithEvents SummaryLabel As Label
    Friend WithEvents AttributesButton As Button
    Friend WithEvents ToGroup As GroupBox
    Friend WithEvents ToLayerBox As TextBox
    Friend WithEvents ToLayerBrowseButton As Button
    Friend WithEvents ToLayerLabel As Label
    Friend WithEvents FromGroup As GroupBox
    Friend WithEvents FromLayerBox As TextBox
    Friend WithEvents FromLayerBrowseButton As Button
    Friend WithEvents FromLayerLabel As Label
    Friend WithEvents FromFieldLabel As Label
    Friend WithEvents ToFieldBox As ComboBox
    Friend WithEvents ToFieldLabel As Label
    Friend WithEvents FromFieldBox As ComboBox
    Friend WithEvents DistanceLabel As Label
    Friend WithEvents DistanceBox As TextBox
    Friend WithEvents MaxLimitCheck As CheckBox
    Friend WithEvents SelectionCheck As CheckBox
End Class
