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
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.OptionTabs = New System.Windows.Forms.TabControl()
        Me.TabPageExpression = New System.Windows.Forms.TabPage()
        Me.NoGoBox = New System.Windows.Forms.TextBox()
        Me.NoGoBrowseButton = New System.Windows.Forms.Button()
        Me.NoGoLabel = New System.Windows.Forms.Label()
        Me.EngineLabel = New System.Windows.Forms.Label()
        Me.EngineBox = New System.Windows.Forms.ComboBox()
        Me.PointsPage = New System.Windows.Forms.TabPage()
        Me.PointList = New System.Windows.Forms.ListBox()
        Me.AttributesPage = New System.Windows.Forms.TabPage()
        Me.RouteList = New System.Windows.Forms.ListBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.RunButton = New System.Windows.Forms.Button()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.AttributesButton = New System.Windows.Forms.Button()
        Me.OverlayGroup = New System.Windows.Forms.GroupBox()
        Me.ExpressionChoiceBox = New System.Windows.Forms.ComboBox()
        Me.ExpressionChoiceLabel = New System.Windows.Forms.Label()
        Me.OverlayBox = New System.Windows.Forms.TextBox()
        Me.OverlayBrowseButton = New System.Windows.Forms.Button()
        Me.OverlayLabel = New System.Windows.Forms.Label()
        Me.SourceGroup = New System.Windows.Forms.GroupBox()
        Me.DestFieldBox = New System.Windows.Forms.ComboBox()
        Me.DestFieldLabel = New System.Windows.Forms.Label()
        Me.SourceFieldBox = New System.Windows.Forms.TextBox()
        Me.SourceBrowseButton = New System.Windows.Forms.Button()
        Me.SourceFieldLabel = New System.Windows.Forms.Label()
        Me.SelectionCheck = New System.Windows.Forms.CheckBox()
        Me.DistanceLabel = New System.Windows.Forms.Label()
        Me.DistanceBox = New System.Windows.Forms.TextBox()
        Me.MaxLimitCheck = New System.Windows.Forms.CheckBox()
        Me.OptionTabs.SuspendLayout()
        Me.TabPageExpression.SuspendLayout()
        Me.PointsPage.SuspendLayout()
        Me.AttributesPage.SuspendLayout()
        Me.OverlayGroup.SuspendLayout()
        Me.SourceGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(6, 6)
        Me.TreeView1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(312, 227)
        Me.TreeView1.TabIndex = 0
        '
        'OptionTabs
        '
        Me.OptionTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionTabs.Controls.Add(Me.TabPageExpression)
        Me.OptionTabs.Controls.Add(Me.PointsPage)
        Me.OptionTabs.Controls.Add(Me.AttributesPage)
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
        Me.TabPageExpression.Controls.Add(Me.EngineLabel)
        Me.TabPageExpression.Controls.Add(Me.EngineBox)
        Me.TabPageExpression.Controls.Add(Me.TreeView1)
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
        'EngineLabel
        '
        Me.EngineLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EngineLabel.AutoSize = True
        Me.EngineLabel.Location = New System.Drawing.Point(6, 243)
        Me.EngineLabel.Name = "Label_Expression"
        Me.EngineLabel.Size = New System.Drawing.Size(67, 15)
        Me.EngineLabel.TabIndex = 2
        Me.EngineLabel.Text = "Expression"
        '
        'EngineBox
        '
        Me.EngineBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EngineBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EngineBox.FormattingEnabled = True
        Me.EngineBox.Location = New System.Drawing.Point(79, 241)
        Me.EngineBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.EngineBox.Name = "ComboBox_Expression"
        Me.EngineBox.Size = New System.Drawing.Size(206, 23)
        Me.EngineBox.TabIndex = 1
        '
        'PointsPage
        '
        Me.PointsPage.Controls.Add(Me.PointList)
        Me.PointsPage.Location = New System.Drawing.Point(4, 24)
        Me.PointsPage.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PointsPage.Name = "TabPageFromLayer"
        Me.PointsPage.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PointsPage.Size = New System.Drawing.Size(326, 303)
        Me.PointsPage.TabIndex = 1
        Me.PointsPage.Tag = "OSRM"
        Me.PointsPage.Text = "TabLayers"
        Me.PointsPage.UseVisualStyleBackColor = True
        '
        'PointList
        '
        Me.PointList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PointList.FormattingEnabled = True
        Me.PointList.ItemHeight = 15
        Me.PointList.Location = New System.Drawing.Point(6, 11)
        Me.PointList.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PointList.Name = "lbOsrmExpression"
        Me.PointList.Size = New System.Drawing.Size(314, 274)
        Me.PointList.TabIndex = 0
        '
        'AttributesPage
        '
        Me.AttributesPage.Controls.Add(Me.RouteList)
        Me.AttributesPage.Location = New System.Drawing.Point(4, 24)
        Me.AttributesPage.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributesPage.Name = "TabPageToLayer"
        Me.AttributesPage.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AttributesPage.Size = New System.Drawing.Size(326, 303)
        Me.AttributesPage.TabIndex = 2
        Me.AttributesPage.Tag = "VALHALLA"
        Me.AttributesPage.Text = "TabLayers"
        Me.AttributesPage.UseVisualStyleBackColor = True
        '
        'RouteList
        '
        Me.RouteList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RouteList.FormattingEnabled = True
        Me.RouteList.ItemHeight = 15
        Me.RouteList.Location = New System.Drawing.Point(6, 11)
        Me.RouteList.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RouteList.Name = "lbValhallaExpression"
        Me.RouteList.Size = New System.Drawing.Size(314, 274)
        Me.RouteList.TabIndex = 0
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
        'OverlayGroup
        '
        Me.OverlayGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OverlayGroup.Controls.Add(Me.ExpressionChoiceBox)
        Me.OverlayGroup.Controls.Add(Me.ExpressionChoiceLabel)
        Me.OverlayGroup.Controls.Add(Me.OverlayBox)
        Me.OverlayGroup.Controls.Add(Me.OverlayBrowseButton)
        Me.OverlayGroup.Controls.Add(Me.OverlayLabel)
        Me.OverlayGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayGroup.Location = New System.Drawing.Point(11, 458)
        Me.OverlayGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayGroup.Name = "GroupBox_RoutingEngine"
        Me.OverlayGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayGroup.Size = New System.Drawing.Size(331, 76)
        Me.OverlayGroup.TabIndex = 28
        Me.OverlayGroup.TabStop = False
        Me.OverlayGroup.Text = "Routing Engine"
        '
        'ExpressionChoiceBox
        '
        Me.ExpressionChoiceBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ExpressionChoiceBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpressionChoiceBox.FormattingEnabled = True
        Me.ExpressionChoiceBox.Location = New System.Drawing.Point(84, 45)
        Me.ExpressionChoiceBox.Name = "ComboBox_RoutingEngine"
        Me.ExpressionChoiceBox.Size = New System.Drawing.Size(206, 21)
        Me.ExpressionChoiceBox.TabIndex = 55
        '
        'ExpressionChoiceLabel
        '
        Me.ExpressionChoiceLabel.AutoSize = True
        Me.ExpressionChoiceLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpressionChoiceLabel.Location = New System.Drawing.Point(32, 48)
        Me.ExpressionChoiceLabel.Name = "Label_EngineRouting"
        Me.ExpressionChoiceLabel.Size = New System.Drawing.Size(49, 13)
        Me.ExpressionChoiceLabel.TabIndex = 54
        Me.ExpressionChoiceLabel.Text = "Routing:"
        '
        'OverlayBox
        '
        Me.OverlayBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayBox.Location = New System.Drawing.Point(85, 18)
        Me.OverlayBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayBox.Name = "TextBox_Engine"
        Me.OverlayBox.Size = New System.Drawing.Size(206, 20)
        Me.OverlayBox.TabIndex = 53
        '
        'OverlayBrowseButton
        '
        Me.OverlayBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayBrowseButton.Location = New System.Drawing.Point(297, 15)
        Me.OverlayBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayBrowseButton.Name = "Button_EditEngine"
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
        Me.OverlayLabel.Name = "Label_EngineSelection"
        Me.OverlayLabel.Size = New System.Drawing.Size(43, 13)
        Me.OverlayLabel.TabIndex = 2
        Me.OverlayLabel.Text = "Engine:"
        '
        'SourceGroup
        '
        Me.SourceGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SourceGroup.Controls.Add(Me.DestFieldBox)
        Me.SourceGroup.Controls.Add(Me.DestFieldLabel)
        Me.SourceGroup.Controls.Add(Me.SourceFieldBox)
        Me.SourceGroup.Controls.Add(Me.SourceBrowseButton)
        Me.SourceGroup.Controls.Add(Me.SourceFieldLabel)
        Me.SourceGroup.Controls.Add(Me.SelectionCheck)
        Me.SourceGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceGroup.Location = New System.Drawing.Point(12, 351)
        Me.SourceGroup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SourceGroup.Name = "GroupBox_RouteAttributes"
        Me.SourceGroup.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SourceGroup.Size = New System.Drawing.Size(330, 99)
        Me.SourceGroup.TabIndex = 27
        Me.SourceGroup.TabStop = False
        Me.SourceGroup.Text = "Route Attributes"
        '
        'DestFieldBox
        '
        Me.DestFieldBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DestFieldBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestFieldBox.FormattingEnabled = True
        Me.DestFieldBox.Location = New System.Drawing.Point(83, 67)
        Me.DestFieldBox.Name = "ComboBox_RouteUnits"
        Me.DestFieldBox.Size = New System.Drawing.Size(206, 21)
        Me.DestFieldBox.TabIndex = 53
        '
        'DestFieldLabel
        '
        Me.DestFieldLabel.AutoSize = True
        Me.DestFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestFieldLabel.Location = New System.Drawing.Point(31, 70)
        Me.DestFieldLabel.Name = "Label1"
        Me.DestFieldLabel.Size = New System.Drawing.Size(49, 13)
        Me.DestFieldLabel.TabIndex = 52
        Me.DestFieldLabel.Text = "Routing:"
        '
        'SourceFieldBox
        '
        Me.SourceFieldBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceFieldBox.Location = New System.Drawing.Point(83, 36)
        Me.SourceFieldBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SourceFieldBox.Name = "TextBox_FromEntity"
        Me.SourceFieldBox.Size = New System.Drawing.Size(206, 20)
        Me.SourceFieldBox.TabIndex = 51
        '
        'SourceBrowseButton
        '
        Me.SourceBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceBrowseButton.Location = New System.Drawing.Point(295, 33)
        Me.SourceBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SourceBrowseButton.Name = "Button_FromEntity"
        Me.SourceBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.SourceBrowseButton.TabIndex = 50
        Me.SourceBrowseButton.Text = "..."
        Me.SourceBrowseButton.UseVisualStyleBackColor = True
        '
        'SourceFieldLabel
        '
        Me.SourceFieldLabel.AutoSize = True
        Me.SourceFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceFieldLabel.Location = New System.Drawing.Point(31, 39)
        Me.SourceFieldLabel.Name = "Label_FromEntity"
        Me.SourceFieldLabel.Size = New System.Drawing.Size(46, 13)
        Me.SourceFieldLabel.TabIndex = 2
        Me.SourceFieldLabel.Text = "Layer:"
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
        Me.Controls.Add(Me.OverlayGroup)
        Me.Controls.Add(Me.SourceGroup)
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
        Me.PointsPage.ResumeLayout(False)
        Me.AttributesPage.ResumeLayout(False)
        Me.OverlayGroup.ResumeLayout(False)
        Me.OverlayGroup.PerformLayout()
        Me.SourceGroup.ResumeLayout(False)
        Me.SourceGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents OptionTabs As TabControl
    Friend WithEvents TabPageExpression As TabPage
    Friend WithEvents PointsPage As TabPage
    Friend WithEvents AttributesPage As TabPage
    Friend WithEvents Button_OK As Button
    Friend WithEvents RunButton As Button
    Friend WithEvents EngineLabel As Label
    Friend WithEvents EngineBox As ComboBox
    Friend WithEvents PointList As ListBox
    Friend WithEvents RouteList As ListBox
    Friend WithEvents NoGoBox As TextBox
    Friend WithEvents NoGoBrowseButton As Button
    Friend WithEvents NoGoLabel As Label
    Friend WithEvents SummaryLabel As Label
    Friend WithEvents AttributesButton As Button
    Friend WithEvents OverlayGroup As GroupBox
    Friend WithEvents OverlayBox As TextBox
    Friend WithEvents OverlayBrowseButton As Button
    Friend WithEvents OverlayLabel As Label
    Friend WithEvents SourceGroup As GroupBox
    Friend WithEvents SourceFieldBox As TextBox
    Friend WithEvents SourceBrowseButton As Button
    Friend WithEvents SourceFieldLabel As Label
    Friend WithEvents DestFieldLabel As Label
    Friend WithEvents ExpressionChoiceBox As ComboBox
    Friend WithEvents ExpressionChoiceLabel As Label
    Friend WithEvents DestFieldBox As ComboBox
    Friend WithEvents DistanceLabel As Label
    Friend WithEvents DistanceBox As TextBox
    Friend WithEvents MaxLimitCheck As CheckBox
    Friend WithEvents SelectionCheck As CheckBox
End Class
