Partial Class FormSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSettings))
        Me.MainSplit = New System.Windows.Forms.SplitContainer()
        Me.ItemList = New System.Windows.Forms.ListBox()
        Me.TabHost = New System.Windows.Forms.TabControl()
        Me.DurationTab = New System.Windows.Forms.TabPage()
        Me.LinkSaveButton = New System.Windows.Forms.Button()
        Me.DurationCloseButton = New System.Windows.Forms.Button()
        Me.LinkNameLabel = New System.Windows.Forms.Label()
        Me.LinkNameTextBox = New System.Windows.Forms.TextBox()
        Me.LinkViewButton = New System.Windows.Forms.Button()
        Me.LinkNolLabel = New System.Windows.Forms.Label()
        Me.LinkTollCheckBox = New System.Windows.Forms.CheckBox()
        Me.LinkGrid = New System.Windows.Forms.DataGridView()
        Me.LinkAttributeColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.LinkEqualityColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.LinkValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.comboBoxLinkExpression = New System.Windows.Forms.ComboBox()
        Me.DistanceTab = New System.Windows.Forms.TabPage()
        Me.checkBoxDistanceToll = New System.Windows.Forms.CheckBox()
        Me.buttonAccessAttr = New System.Windows.Forms.Button()
        Me.textBoxAccAttr = New System.Windows.Forms.Label()
        Me.textDistanceName = New System.Windows.Forms.TextBox()
        Me.buttonTrafficWidthAttr = New System.Windows.Forms.Button()
        Me.labelDistanceNol = New System.Windows.Forms.Label()
        Me.dataGridDistance = New System.Windows.Forms.DataGridView()
        Me.NameColumnName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.AttrNameColumnName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.FromLocationColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.comboBoxDistanceExpression = New System.Windows.Forms.ComboBox()
        Me.DistanceCloseButton = New System.Windows.Forms.Button()
        Me.RoadTab = New System.Windows.Forms.TabPage()
        Me.CostSaveButton = New System.Windows.Forms.Button()
        Me.CostNameLabel = New System.Windows.Forms.Label()
        Me.CostNameTextBox = New System.Windows.Forms.TextBox()
        Me.buttonCostView = New System.Windows.Forms.Button()
        Me.comboBoxSpecialCostType = New System.Windows.Forms.ComboBox()
        Me.labelSpecialCosts = New System.Windows.Forms.Label()
        Me.CostLimitTextBox = New System.Windows.Forms.TextBox()
        Me.CostLimitLabel = New System.Windows.Forms.Label()
        Me.CostGridGroup = New System.Windows.Forms.GroupBox()
        Me.CostGrid = New System.Windows.Forms.DataGridView()
        Me.CostValueColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.CostColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CostLinesGroup = New System.Windows.Forms.GroupBox()
        Me.GridModeRadio = New System.Windows.Forms.RadioButton()
        Me.SimpleModeRadio = New System.Windows.Forms.RadioButton()
        Me.comboBoxCostLinesAttribute = New System.Windows.Forms.ComboBox()
        Me.CostLinesAttributeLabel = New System.Windows.Forms.Label()
        Me.textBoxCostLines = New System.Windows.Forms.TextBox()
        Me.CostLinesPickButton = New System.Windows.Forms.Button()
        Me.CostLinesLabel = New System.Windows.Forms.Label()
        Me.CostNolLabel = New System.Windows.Forms.Label()
        Me.CostExpressionCombo = New System.Windows.Forms.ComboBox()
        Me.RoadCloseButton = New System.Windows.Forms.Button()
        Me.PromotionTab = New System.Windows.Forms.TabPage()
        Me.groupBoxLocusImport = New System.Windows.Forms.GroupBox()
        Me.LocusListLabel = New System.Windows.Forms.Label()
        Me.LocusImportLabel = New System.Windows.Forms.Label()
        Me.LocusImportButton = New System.Windows.Forms.Button()
        Me.comboBoxLocus = New System.Windows.Forms.ComboBox()
        Me.groupBoxLocusExport = New System.Windows.Forms.GroupBox()
        Me.LocusExportLabel = New System.Windows.Forms.Label()
        Me.LocusNameLabel = New System.Windows.Forms.Label()
        Me.LocusNameTextBox = New System.Windows.Forms.TextBox()
        Me.LocusExportButton = New System.Windows.Forms.Button()
        Me.PromotionCloseButton = New System.Windows.Forms.Button()
        Me.SpeedTab = New System.Windows.Forms.TabPage()
        Me.groupBoxRoadNetwork = New System.Windows.Forms.GroupBox()
        Me.buttonRoadngApply = New System.Windows.Forms.Button()
        Me.ProfileNameGroup = New System.Windows.Forms.GroupBox()
        Me.ProfileNameResetButton = New System.Windows.Forms.Button()
        Me.buttonProfileNameBrowse = New System.Windows.Forms.Button()
        Me.groupBoxDistanceUnits = New System.Windows.Forms.GroupBox()
        Me.radioButtonImperial = New System.Windows.Forms.RadioButton()
        Me.radioButtonMetric = New System.Windows.Forms.RadioButton()
        Me.groupBoxTimeFormat = New System.Windows.Forms.GroupBox()
        Me.radioButtonMinutes = New System.Windows.Forms.RadioButton()
        Me.radioButtonDuration = New System.Windows.Forms.RadioButton()
        Me.SpeedCloseButton = New System.Windows.Forms.Button()
        Me.AccessTab = New System.Windows.Forms.TabPage()
        Me.AccessCloseButton = New System.Windows.Forms.Button()
        Me.ImpedanceTab = New System.Windows.Forms.TabPage()
        Me.groupBoxAttributeRemove = New System.Windows.Forms.GroupBox()
        Me.buttonAttributeRemove = New System.Windows.Forms.Button()
        Me.buttonAttributeClear = New System.Windows.Forms.Button()
        Me.buttonAttributeSelect = New System.Windows.Forms.Button()
        Me.listBoxAttributes = New System.Windows.Forms.ListBox()
        Me.groupBoxCostsAttributeRemove = New System.Windows.Forms.GroupBox()
        Me.buttonCostAttrFromAppliedList = New System.Windows.Forms.Button()
        Me.buttonCostAttrFromList = New System.Windows.Forms.Button()
        Me.buttonCostAttrSelect = New System.Windows.Forms.Button()
        Me.listBoxCostAttributes = New System.Windows.Forms.ListBox()
        Me.ImpedanceCloseButton = New System.Windows.Forms.Button()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.MainSplit.SuspendLayout()
        Me.TabHost.SuspendLayout()
        Me.DurationTab.SuspendLayout()
        CType(Me.LinkGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DistanceTab.SuspendLayout()
        CType(Me.dataGridDistance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RoadTab.SuspendLayout()
        Me.CostGridGroup.SuspendLayout()
        CType(Me.CostGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CostLinesGroup.SuspendLayout()
        Me.PromotionTab.SuspendLayout()
        Me.groupBoxLocusImport.SuspendLayout()
        Me.groupBoxLocusExport.SuspendLayout()
        Me.SpeedTab.SuspendLayout()
        Me.groupBoxRoadNetwork.SuspendLayout()
        Me.ProfileNameGroup.SuspendLayout()
        Me.groupBoxDistanceUnits.SuspendLayout()
        Me.groupBoxTimeFormat.SuspendLayout()
        Me.AccessTab.SuspendLayout()
        Me.ImpedanceTab.SuspendLayout()
        Me.groupBoxAttributeRemove.SuspendLayout()
        Me.groupBoxCostsAttributeRemove.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplit
        '
        Me.MainSplit.BackColor = System.Drawing.SystemColors.Window
        Me.MainSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplit.Location = New System.Drawing.Point(0, 0)
        Me.MainSplit.Margin = New System.Windows.Forms.Padding(4)
        Me.MainSplit.Name = "splitBases"
        '
        'MainSplit.Panel1
        '
        Me.MainSplit.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.MainSplit.Panel1.Controls.Add(Me.ItemList)
        '
        'MainSplit.Panel2
        '
        Me.MainSplit.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.MainSplit.Panel2.Controls.Add(Me.TabHost)
        Me.MainSplit.Size = New System.Drawing.Size(687, 480)
        Me.MainSplit.SplitterDistance = 172
        Me.MainSplit.TabIndex = 0
        '
        'ItemList
        '
        Me.ItemList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ItemList.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ItemList.FormattingEnabled = True
        Me.ItemList.ItemHeight = 20
        Me.ItemList.Items.AddRange(New Object() {"Networks", "Intersections", "Illustration", "Add a starting or finishing location", "Attribute Settings", "Manage Networks", "Selected Networks..."})
        Me.ItemList.Location = New System.Drawing.Point(3, 23)
        Me.ItemList.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemList.Name = "ListBases"
        Me.ItemList.Size = New System.Drawing.Size(166, 440)
        Me.ItemList.TabIndex = 0
        '
        'TabHost
        '
        Me.TabHost.Controls.Add(Me.DurationTab)
        Me.TabHost.Controls.Add(Me.DistanceTab)
        Me.TabHost.Controls.Add(Me.RoadTab)
        Me.TabHost.Controls.Add(Me.PromotionTab)
        Me.TabHost.Controls.Add(Me.SpeedTab)
        Me.TabHost.Controls.Add(Me.AccessTab)
        Me.TabHost.Controls.Add(Me.ImpedanceTab)
        Me.TabHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabHost.Location = New System.Drawing.Point(0, 0)
        Me.TabHost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabHost.Name = "TabsBase"
        Me.TabHost.SelectedIndex = 0
        Me.TabHost.Size = New System.Drawing.Size(511, 480)
        Me.TabHost.TabIndex = 0
        '
        'DurationTab
        '
        Me.DurationTab.Controls.Add(Me.LinkSaveButton)
        Me.DurationTab.Controls.Add(Me.DurationCloseButton)
        Me.DurationTab.Controls.Add(Me.LinkNameLabel)
        Me.DurationTab.Controls.Add(Me.LinkNameTextBox)
        Me.DurationTab.Controls.Add(Me.LinkViewButton)
        Me.DurationTab.Controls.Add(Me.LinkNolLabel)
        Me.DurationTab.Controls.Add(Me.LinkTollCheckBox)
        Me.DurationTab.Controls.Add(Me.LinkGrid)
        Me.DurationTab.Controls.Add(Me.comboBoxLinkExpression)
        Me.DurationTab.Location = New System.Drawing.Point(4, 24)
        Me.DurationTab.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DurationTab.Name = "TabPageNetworks"
        Me.DurationTab.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DurationTab.Size = New System.Drawing.Size(503, 452)
        Me.DurationTab.TabIndex = 0
        Me.DurationTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_DURATION$"
        Me.DurationTab.Text = "Networks"
        Me.DurationTab.UseVisualStyleBackColor = True
        '
        'LinkSaveButton
        '
        Me.LinkSaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkSaveButton.Location = New System.Drawing.Point(341, 418)
        Me.LinkSaveButton.Name = "buttonOsiDownloadGo"
        Me.LinkSaveButton.Size = New System.Drawing.Size(75, 23)
        Me.LinkSaveButton.TabIndex = 8
        Me.LinkSaveButton.TabStop = False
        Me.LinkSaveButton.Text = "Go"
        Me.LinkSaveButton.UseVisualStyleBackColor = True
        '
        'DurationCloseButton
        '
        Me.DurationCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DurationCloseButton.Location = New System.Drawing.Point(420, 418)
        Me.DurationCloseButton.Name = "buttonUpdateFromIntdb"
        Me.DurationCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.DurationCloseButton.TabIndex = 7
        Me.DurationCloseButton.Text = "Update"
        Me.DurationCloseButton.UseVisualStyleBackColor = True
        '
        'LinkNameLabel
        '
        Me.LinkNameLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkNameLabel.AutoSize = True
        Me.LinkNameLabel.Location = New System.Drawing.Point(6, 422)
        Me.LinkNameLabel.Name = "checkBoxOsiUse"
        Me.LinkNameLabel.Size = New System.Drawing.Size(45, 15)
        Me.LinkNameLabel.TabIndex = 6
        Me.LinkNameLabel.Text = "Browse"
        '
        'LinkNameTextBox
        '
        Me.LinkNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkNameTextBox.Location = New System.Drawing.Point(57, 418)
        Me.LinkNameTextBox.Name = "textBoxOsiDownload"
        Me.LinkNameTextBox.Size = New System.Drawing.Size(197, 23)
        Me.LinkNameTextBox.TabIndex = 5
        '
        'LinkViewButton
        '
        Me.LinkViewButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkViewButton.Location = New System.Drawing.Point(260, 418)
        Me.LinkViewButton.Name = "buttonOsiAttributeBrowse"
        Me.LinkViewButton.Size = New System.Drawing.Size(75, 23)
        Me.LinkViewButton.TabIndex = 4
        Me.LinkViewButton.Text = "Browse"
        Me.LinkViewButton.UseVisualStyleBackColor = True
        '
        'LinkNolLabel
        '
        Me.LinkNolLabel.AutoSize = True
        Me.LinkNolLabel.ForeColor = System.Drawing.Color.Blue
        Me.LinkNolLabel.Location = New System.Drawing.Point(324, 8)
        Me.LinkNolLabel.Name = "checkBoxOsiDownload"
        Me.LinkNolLabel.Size = New System.Drawing.Size(39, 15)
        Me.LinkNolLabel.TabIndex = 3
        Me.LinkNolLabel.Text = "Import"
        Me.LinkNolLabel.Visible = False
        '
        'LinkTollCheckBox
        '
        Me.LinkTollCheckBox.AutoSize = True
        Me.LinkTollCheckBox.Location = New System.Drawing.Point(6, 34)
        Me.LinkTollCheckBox.Name = "checkBoxOsiAttribute"
        Me.LinkTollCheckBox.Size = New System.Drawing.Size(166, 19)
        Me.LinkTollCheckBox.TabIndex = 2
        Me.LinkTollCheckBox.Text = "OSISC Road Attributes file"
        Me.LinkTollCheckBox.UseVisualStyleBackColor = True
        Me.LinkTollCheckBox.Visible = False
        '
        'LinkGrid
        '
        Me.LinkGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.LinkGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LinkAttributeColumn, Me.LinkEqualityColumn, Me.LinkValueColumn})
        Me.LinkGrid.Location = New System.Drawing.Point(6, 59)
        Me.LinkGrid.MultiSelect = False
        Me.LinkGrid.Name = "dataGridTurnMovement"
        Me.LinkGrid.Size = New System.Drawing.Size(489, 353)
        Me.LinkGrid.TabIndex = 1
        '
        'LinkAttributeColumn
        '
        Me.LinkAttributeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.LinkAttributeColumn.HeaderText = "Network"
        Me.LinkAttributeColumn.MinimumWidth = 100
        Me.LinkAttributeColumn.Name = "ToColumn"
        Me.LinkAttributeColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'LinkEqualityColumn
        '
        Me.LinkEqualityColumn.HeaderText = "Attribute"
        Me.LinkEqualityColumn.Name = "FromColumn"
        Me.LinkEqualityColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.LinkEqualityColumn.Visible = False
        '
        'LinkValueColumn
        '
        Me.LinkValueColumn.HeaderText = "Value"
        Me.LinkValueColumn.Name = "WeightingColumn"
        Me.LinkValueColumn.Width = 50
        '
        'comboBoxLinkExpression
        '
        Me.comboBoxLinkExpression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxLinkExpression.FormattingEnabled = True
        Me.comboBoxLinkExpression.Location = New System.Drawing.Point(6, 5)
        Me.comboBoxLinkExpression.Name = "comboBoxLinkExpression"
        Me.comboBoxLinkExpression.Size = New System.Drawing.Size(303, 23)
        Me.comboBoxLinkExpression.TabIndex = 0
        '
        'DistanceTab
        '
        Me.DistanceTab.Controls.Add(Me.checkBoxDistanceToll)
        Me.DistanceTab.Controls.Add(Me.buttonAccessAttr)
        Me.DistanceTab.Controls.Add(Me.textBoxAccAttr)
        Me.DistanceTab.Controls.Add(Me.textDistanceName)
        Me.DistanceTab.Controls.Add(Me.buttonTrafficWidthAttr)
        Me.DistanceTab.Controls.Add(Me.labelDistanceNol)
        Me.DistanceTab.Controls.Add(Me.dataGridDistance)
        Me.DistanceTab.Controls.Add(Me.comboBoxDistanceExpression)
        Me.DistanceTab.Controls.Add(Me.DistanceCloseButton)
        Me.DistanceTab.Location = New System.Drawing.Point(4, 22)
        Me.DistanceTab.Name = "TabPageAttributes"
        Me.DistanceTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DistanceTab.Size = New System.Drawing.Size(503, 454)
        Me.DistanceTab.TabIndex = 2
        Me.DistanceTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_DISTANCE$"
        Me.DistanceTab.Text = "Attributes"
        Me.DistanceTab.UseVisualStyleBackColor = True
        '
        'checkBoxDistanceToll
        '
        Me.checkBoxDistanceToll.AutoSize = True
        Me.checkBoxDistanceToll.Location = New System.Drawing.Point(6, 34)
        Me.checkBoxDistanceToll.Name = "checkBoxDistanceToll"
        Me.checkBoxDistanceToll.Size = New System.Drawing.Size(166, 19)
        Me.checkBoxDistanceToll.TabIndex = 16
        Me.checkBoxDistanceToll.Text = "OSISC Road Attributes file"
        Me.checkBoxDistanceToll.UseVisualStyleBackColor = True
        Me.checkBoxDistanceToll.Visible = False
        '
        'buttonAccessAttr
        '
        Me.buttonAccessAttr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAccessAttr.Location = New System.Drawing.Point(342, 418)
        Me.buttonAccessAttr.Name = "buttonAccessAttr"
        Me.buttonAccessAttr.Size = New System.Drawing.Size(75, 23)
        Me.buttonAccessAttr.TabIndex = 15
        Me.buttonAccessAttr.TabStop = False
        Me.buttonAccessAttr.Text = "Go"
        Me.buttonAccessAttr.UseVisualStyleBackColor = True
        '
        'textBoxAccAttr
        '
        Me.textBoxAccAttr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.textBoxAccAttr.AutoSize = True
        Me.textBoxAccAttr.Location = New System.Drawing.Point(7, 422)
        Me.textBoxAccAttr.Name = "textBoxAccAttr"
        Me.textBoxAccAttr.Size = New System.Drawing.Size(45, 15)
        Me.textBoxAccAttr.TabIndex = 14
        Me.textBoxAccAttr.Text = "Browse"
        '
        'textDistanceName
        '
        Me.textDistanceName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textDistanceName.Location = New System.Drawing.Point(58, 418)
        Me.textDistanceName.Name = "textDistanceName"
        Me.textDistanceName.Size = New System.Drawing.Size(197, 23)
        Me.textDistanceName.TabIndex = 13
        '
        'buttonTrafficWidthAttr
        '
        Me.buttonTrafficWidthAttr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonTrafficWidthAttr.Location = New System.Drawing.Point(261, 418)
        Me.buttonTrafficWidthAttr.Name = "buttonTrafficWidthAttr"
        Me.buttonTrafficWidthAttr.Size = New System.Drawing.Size(75, 23)
        Me.buttonTrafficWidthAttr.TabIndex = 12
        Me.buttonTrafficWidthAttr.Text = "Browse"
        Me.buttonTrafficWidthAttr.UseVisualStyleBackColor = True
        '
        'labelDistanceNol
        '
        Me.labelDistanceNol.AutoSize = True
        Me.labelDistanceNol.ForeColor = System.Drawing.Color.Blue
        Me.labelDistanceNol.Location = New System.Drawing.Point(324, 8)
        Me.labelDistanceNol.Name = "labelDistanceNol"
        Me.labelDistanceNol.Size = New System.Drawing.Size(39, 15)
        Me.labelDistanceNol.TabIndex = 11
        Me.labelDistanceNol.Text = "Import"
        Me.labelDistanceNol.Visible = False
        '
        'dataGridDistance
        '
        Me.dataGridDistance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGridDistance.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridDistance.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumnName, Me.AttrNameColumnName, Me.FromLocationColumnName})
        Me.dataGridDistance.Location = New System.Drawing.Point(6, 59)
        Me.dataGridDistance.MultiSelect = False
        Me.dataGridDistance.Name = "dataGridDistance"
        Me.dataGridDistance.Size = New System.Drawing.Size(489, 353)
        Me.dataGridDistance.TabIndex = 10
        '
        'NameColumnName
        '
        Me.NameColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.NameColumnName.HeaderText = "Network"
        Me.NameColumnName.MinimumWidth = 100
        Me.NameColumnName.Name = "NameColumnName"
        Me.NameColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'AttrNameColumnName
        '
        Me.AttrNameColumnName.HeaderText = "Attribute"
        Me.AttrNameColumnName.Name = "AttrNameColumnName"
        Me.AttrNameColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.AttrNameColumnName.Visible = False
        '
        'FromLocationColumnName
        '
        Me.FromLocationColumnName.HeaderText = "Value"
        Me.FromLocationColumnName.Name = "FromLocationColumnName"
        Me.FromLocationColumnName.Width = 50
        '
        'comboBoxDistanceExpression
        '
        Me.comboBoxDistanceExpression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxDistanceExpression.FormattingEnabled = True
        Me.comboBoxDistanceExpression.Location = New System.Drawing.Point(6, 5)
        Me.comboBoxDistanceExpression.Name = "comboBoxDistanceExpression"
        Me.comboBoxDistanceExpression.Size = New System.Drawing.Size(303, 23)
        Me.comboBoxDistanceExpression.TabIndex = 0
        '
        'DistanceCloseButton
        '
        Me.DistanceCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DistanceCloseButton.Location = New System.Drawing.Point(420, 418)
        Me.DistanceCloseButton.Name = "buttonSpeedExpressionAttr"
        Me.DistanceCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.DistanceCloseButton.TabIndex = 8
        Me.DistanceCloseButton.Text = "Update"
        Me.DistanceCloseButton.UseVisualStyleBackColor = True
        '
        'RoadTab
        '
        Me.RoadTab.Controls.Add(Me.CostSaveButton)
        Me.RoadTab.Controls.Add(Me.CostNameLabel)
        Me.RoadTab.Controls.Add(Me.CostNameTextBox)
        Me.RoadTab.Controls.Add(Me.buttonCostView)
        Me.RoadTab.Controls.Add(Me.comboBoxSpecialCostType)
        Me.RoadTab.Controls.Add(Me.labelSpecialCosts)
        Me.RoadTab.Controls.Add(Me.CostLimitTextBox)
        Me.RoadTab.Controls.Add(Me.CostLimitLabel)
        Me.RoadTab.Controls.Add(Me.CostGridGroup)
        Me.RoadTab.Controls.Add(Me.CostLinesGroup)
        Me.RoadTab.Controls.Add(Me.CostNolLabel)
        Me.RoadTab.Controls.Add(Me.CostExpressionCombo)
        Me.RoadTab.Controls.Add(Me.RoadCloseButton)
        Me.RoadTab.Location = New System.Drawing.Point(4, 22)
        Me.RoadTab.Name = "TabPageCosts"
        Me.RoadTab.Size = New System.Drawing.Size(503, 454)
        Me.RoadTab.TabIndex = 4
        Me.RoadTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_ROAD$"
        Me.RoadTab.Text = "Costs"
        Me.RoadTab.UseVisualStyleBackColor = True
        '
        'CostSaveButton
        '
        Me.CostSaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostSaveButton.Location = New System.Drawing.Point(340, 414)
        Me.CostSaveButton.Name = "buttonTurnCosts"
        Me.CostSaveButton.Size = New System.Drawing.Size(75, 23)
        Me.CostSaveButton.TabIndex = 70
        Me.CostSaveButton.TabStop = False
        Me.CostSaveButton.Text = "Go"
        Me.CostSaveButton.UseVisualStyleBackColor = True
        '
        'CostNameLabel
        '
        Me.CostNameLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CostNameLabel.AutoSize = True
        Me.CostNameLabel.Location = New System.Drawing.Point(5, 418)
        Me.CostNameLabel.Name = "labelSpecialCostsSyntax"
        Me.CostNameLabel.Size = New System.Drawing.Size(45, 15)
        Me.CostNameLabel.TabIndex = 69
        Me.CostNameLabel.Text = "Browse"
        '
        'CostNameTextBox
        '
        Me.CostNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostNameTextBox.Location = New System.Drawing.Point(56, 414)
        Me.CostNameTextBox.Name = "textCosts"
        Me.CostNameTextBox.Size = New System.Drawing.Size(197, 23)
        Me.CostNameTextBox.TabIndex = 68
        '
        'buttonCostView
        '
        Me.buttonCostView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCostView.Location = New System.Drawing.Point(259, 414)
        Me.buttonCostView.Name = "buttonCostView"
        Me.buttonCostView.Size = New System.Drawing.Size(75, 23)
        Me.buttonCostView.TabIndex = 67
        Me.buttonCostView.Text = "Browse"
        Me.buttonCostView.UseVisualStyleBackColor = True
        '
        'comboBoxSpecialCostType
        '
        Me.comboBoxSpecialCostType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comboBoxSpecialCostType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxSpecialCostType.FormattingEnabled = True
        Me.comboBoxSpecialCostType.Items.AddRange(New Object() {"Factor", "Value"})
        Me.comboBoxSpecialCostType.Location = New System.Drawing.Point(263, 375)
        Me.comboBoxSpecialCostType.Name = "comboBoxSpecialCostType"
        Me.comboBoxSpecialCostType.Size = New System.Drawing.Size(71, 23)
        Me.comboBoxSpecialCostType.TabIndex = 66
        '
        'labelSpecialCosts
        '
        Me.labelSpecialCosts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelSpecialCosts.AutoSize = True
        Me.labelSpecialCosts.Location = New System.Drawing.Point(185, 378)
        Me.labelSpecialCosts.Name = "labelSpecialCosts"
        Me.labelSpecialCosts.Size = New System.Drawing.Size(68, 15)
        Me.labelSpecialCosts.TabIndex = 65
        Me.labelSpecialCosts.Text = "Special Cost"
        '
        'CostLimitTextBox
        '
        Me.CostLimitTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CostLimitTextBox.Location = New System.Drawing.Point(98, 375)
        Me.CostLimitTextBox.Name = "CostLimitTextBox"
        Me.CostLimitTextBox.Size = New System.Drawing.Size(71, 23)
        Me.CostLimitTextBox.TabIndex = 64
        '
        'CostLimitLabel
        '
        Me.CostLimitLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CostLimitLabel.AutoSize = True
        Me.CostLimitLabel.Location = New System.Drawing.Point(13, 378)
        Me.CostLimitLabel.Name = "CostLimitLabel"
        Me.CostLimitLabel.Size = New System.Drawing.Size(79, 15)
        Me.CostLimitLabel.TabIndex = 63
        Me.CostLimitLabel.Text = "Default Cost"
        '
        'CostGridGroup
        '
        Me.CostGridGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostGridGroup.Controls.Add(Me.CostGrid)
        Me.CostGridGroup.Location = New System.Drawing.Point(6, 131)
        Me.CostGridGroup.Name = "dataGridCosts"
        Me.CostGridGroup.Size = New System.Drawing.Size(489, 238)
        Me.CostGridGroup.TabIndex = 62
        Me.CostGridGroup.TabStop = False
        Me.CostGridGroup.Text = "Specialist Costs"
        '
        'CostGrid
        '
        Me.CostGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CostGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CostValueColumn, Me.CostColumn})
        Me.CostGrid.Location = New System.Drawing.Point(9, 22)
        Me.CostGrid.MultiSelect = False
        Me.CostGrid.Name = "FromLocationCosts"
        Me.CostGrid.Size = New System.Drawing.Size(474, 210)
        Me.CostGrid.TabIndex = 0
        '
        'CostValueColumn
        '
        Me.CostValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CostValueColumn.HeaderText = "Restriction"
        Me.CostValueColumn.Name = "SpecialCostsColumnCosts"
        Me.CostValueColumn.Sorted = True
        Me.CostValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'CostColumn
        '
        Me.CostColumn.HeaderText = "Cost"
        Me.CostColumn.Name = "costsColumnCosts"
        Me.CostColumn.Width = 80
        '
        'CostLinesGroup
        '
        Me.CostLinesGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CostLinesGroup.Controls.Add(Me.GridModeRadio)
        Me.CostLinesGroup.Controls.Add(Me.SimpleModeRadio)
        Me.CostLinesGroup.Controls.Add(Me.comboBoxCostLinesAttribute)
        Me.CostLinesGroup.Controls.Add(Me.CostLinesAttributeLabel)
        Me.CostLinesGroup.Controls.Add(Me.textBoxCostLines)
        Me.CostLinesGroup.Controls.Add(Me.CostLinesPickButton)
        Me.CostLinesGroup.Controls.Add(Me.CostLinesLabel)
        Me.CostLinesGroup.Location = New System.Drawing.Point(6, 34)
        Me.CostLinesGroup.Name = "ComboBoxMethodSelect"
        Me.CostLinesGroup.Size = New System.Drawing.Size(489, 91)
        Me.CostLinesGroup.TabIndex = 61
        Me.CostLinesGroup.TabStop = False
        Me.CostLinesGroup.Text = "Cost Lines Method"
        '
        'GridModeRadio
        '
        Me.GridModeRadio.AutoSize = True
        Me.GridModeRadio.Location = New System.Drawing.Point(369, 58)
        Me.GridModeRadio.Name = "buttonNetworkClear"
        Me.GridModeRadio.Size = New System.Drawing.Size(88, 19)
        Me.GridModeRadio.TabIndex = 60
        Me.GridModeRadio.TabStop = True
        Me.GridModeRadio.Text = "Clear Choices"
        Me.GridModeRadio.UseVisualStyleBackColor = True
        '
        'SimpleModeRadio
        '
        Me.SimpleModeRadio.AutoSize = True
        Me.SimpleModeRadio.Location = New System.Drawing.Point(289, 58)
        Me.SimpleModeRadio.Name = "labelLocationPointCap"
        Me.SimpleModeRadio.Size = New System.Drawing.Size(67, 19)
        Me.SimpleModeRadio.TabIndex = 59
        Me.SimpleModeRadio.TabStop = True
        Me.SimpleModeRadio.Text = "Location8"
        Me.SimpleModeRadio.UseVisualStyleBackColor = True
        '
        'comboBoxCostLinesAttribute
        '
        Me.comboBoxCostLinesAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxCostLinesAttribute.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboBoxCostLinesAttribute.FormattingEnabled = True
        Me.comboBoxCostLinesAttribute.Location = New System.Drawing.Point(68, 57)
        Me.comboBoxCostLinesAttribute.Name = "comboBoxCostLinesAttribute"
        Me.comboBoxCostLinesAttribute.Size = New System.Drawing.Size(206, 23)
        Me.comboBoxCostLinesAttribute.TabIndex = 58
        '
        'CostLinesAttributeLabel
        '
        Me.CostLinesAttributeLabel.AutoSize = True
        Me.CostLinesAttributeLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CostLinesAttributeLabel.Location = New System.Drawing.Point(6, 60)
        Me.CostLinesAttributeLabel.Name = "CostLinesAttributeLabel"
        Me.CostLinesAttributeLabel.Size = New System.Drawing.Size(57, 15)
        Me.CostLinesAttributeLabel.TabIndex = 57
        Me.CostLinesAttributeLabel.Text = "Attribute"
        '
        'textBoxCostLines
        '
        Me.textBoxCostLines.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textBoxCostLines.Location = New System.Drawing.Point(68, 21)
        Me.textBoxCostLines.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.textBoxCostLines.Name = "textBoxCostLines"
        Me.textBoxCostLines.Size = New System.Drawing.Size(206, 23)
        Me.textBoxCostLines.TabIndex = 56
        '
        'CostLinesPickButton
        '
        Me.CostLinesPickButton.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CostLinesPickButton.Location = New System.Drawing.Point(280, 19)
        Me.CostLinesPickButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CostLinesPickButton.Name = "CostLinesPickButton"
        Me.CostLinesPickButton.Size = New System.Drawing.Size(27, 24)
        Me.CostLinesPickButton.TabIndex = 55
        Me.CostLinesPickButton.Text = "..."
        Me.CostLinesPickButton.UseVisualStyleBackColor = True
        '
        'CostLinesLabel
        '
        Me.CostLinesLabel.AutoSize = True
        Me.CostLinesLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CostLinesLabel.Location = New System.Drawing.Point(6, 24)
        Me.CostLinesLabel.Name = "CostLinesLabel"
        Me.CostLinesLabel.Size = New System.Drawing.Size(50, 15)
        Me.CostLinesLabel.TabIndex = 54
        Me.CostLinesLabel.Text = "Lines"
        '
        'CostNolLabel
        '
        Me.CostNolLabel.AutoSize = True
        Me.CostNolLabel.ForeColor = System.Drawing.Color.Blue
        Me.CostNolLabel.Location = New System.Drawing.Point(324, 8)
        Me.CostNolLabel.Name = "CostNolLabel"
        Me.CostNolLabel.Size = New System.Drawing.Size(39, 15)
        Me.CostNolLabel.TabIndex = 60
        Me.CostNolLabel.Text = "Import"
        Me.CostNolLabel.Visible = False
        '
        'CostExpressionCombo
        '
        Me.CostExpressionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CostExpressionCombo.FormattingEnabled = True
        Me.CostExpressionCombo.Location = New System.Drawing.Point(6, 5)
        Me.CostExpressionCombo.Name = "CostExpressionCombo"
        Me.CostExpressionCombo.Size = New System.Drawing.Size(303, 23)
        Me.CostExpressionCombo.TabIndex = 0
        '
        'RoadCloseButton
        '
        Me.RoadCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoadCloseButton.Location = New System.Drawing.Point(420, 414)
        Me.RoadCloseButton.Name = "buttonToleranceApply"
        Me.RoadCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.RoadCloseButton.TabIndex = 8
        Me.RoadCloseButton.Text = "Update"
        Me.RoadCloseButton.UseVisualStyleBackColor = True
        '
        'PromotionTab
        '
        Me.PromotionTab.Controls.Add(Me.groupBoxLocusImport)
        Me.PromotionTab.Controls.Add(Me.groupBoxLocusExport)
        Me.PromotionTab.Controls.Add(Me.PromotionCloseButton)
        Me.PromotionTab.Location = New System.Drawing.Point(4, 22)
        Me.PromotionTab.Name = "TabPageIntersections"
        Me.PromotionTab.Size = New System.Drawing.Size(503, 454)
        Me.PromotionTab.TabIndex = 5
        Me.PromotionTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_PROMOTION$"
        Me.PromotionTab.Text = "Add a starting or finishing location"
        Me.PromotionTab.UseVisualStyleBackColor = True
        '
        'groupBoxLocusImport
        '
        Me.groupBoxLocusImport.Controls.Add(Me.LocusListLabel)
        Me.groupBoxLocusImport.Controls.Add(Me.LocusImportLabel)
        Me.groupBoxLocusImport.Controls.Add(Me.LocusImportButton)
        Me.groupBoxLocusImport.Controls.Add(Me.comboBoxLocus)
        Me.groupBoxLocusImport.Location = New System.Drawing.Point(5, 103)
        Me.groupBoxLocusImport.Name = "groupBoxLocusImport"
        Me.groupBoxLocusImport.Size = New System.Drawing.Size(491, 75)
        Me.groupBoxLocusImport.TabIndex = 11
        Me.groupBoxLocusImport.TabStop = False
        Me.groupBoxLocusImport.Text = "Tolerance Method / Specify Networks with automatic Tolerance Calculations"
        '
        'LocusListLabel
        '
        Me.LocusListLabel.AutoSize = True
        Me.LocusListLabel.Location = New System.Drawing.Point(7, 44)
        Me.LocusListLabel.Name = "checkBoxIntersectingNetworks"
        Me.LocusListLabel.Size = New System.Drawing.Size(124, 15)
        Me.LocusListLabel.TabIndex = 6
        Me.LocusListLabel.Text = "Intersecting Networks"
        '
        'LocusImportLabel
        '
        Me.LocusImportLabel.AutoSize = True
        Me.LocusImportLabel.Location = New System.Drawing.Point(7, 19)
        Me.LocusImportLabel.Name = "radioButtonSimpleLocate"
        Me.LocusImportLabel.Size = New System.Drawing.Size(312, 15)
        Me.LocusImportLabel.TabIndex = 10
        Me.LocusImportLabel.Text = "Simple Locate - Use nearest line on all open locations"
        '
        'LocusImportButton
        '
        Me.LocusImportButton.Location = New System.Drawing.Point(381, 40)
        Me.LocusImportButton.Name = "buttonRemoveNetwork"
        Me.LocusImportButton.Size = New System.Drawing.Size(93, 23)
        Me.LocusImportButton.TabIndex = 6
        Me.LocusImportButton.TabStop = False
        Me.LocusImportButton.Text = "Remove"
        Me.LocusImportButton.UseVisualStyleBackColor = True
        '
        'comboBoxLocus
        '
        Me.comboBoxLocus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxLocus.FormattingEnabled = True
        Me.comboBoxLocus.Location = New System.Drawing.Point(135, 40)
        Me.comboBoxLocus.Name = "comboBoxLocus"
        Me.comboBoxLocus.Size = New System.Drawing.Size(240, 23)
        Me.comboBoxLocus.Sorted = True
        Me.comboBoxLocus.TabIndex = 6
        Me.comboBoxLocus.TabStop = False
        '
        'groupBoxLocusExport
        '
        Me.groupBoxLocusExport.Controls.Add(Me.LocusExportLabel)
        Me.groupBoxLocusExport.Controls.Add(Me.LocusNameLabel)
        Me.groupBoxLocusExport.Controls.Add(Me.LocusNameTextBox)
        Me.groupBoxLocusExport.Controls.Add(Me.LocusExportButton)
        Me.groupBoxLocusExport.Location = New System.Drawing.Point(5, 13)
        Me.groupBoxLocusExport.Name = "groupBoxLocusExport"
        Me.groupBoxLocusExport.Size = New System.Drawing.Size(492, 75)
        Me.groupBoxLocusExport.TabIndex = 10
        Me.groupBoxLocusExport.TabStop = False
        Me.groupBoxLocusExport.Text = "Construct Intersection Nodes"
        '
        'LocusExportLabel
        '
        Me.LocusExportLabel.AutoSize = True
        Me.LocusExportLabel.Location = New System.Drawing.Point(7, 19)
        Me.LocusExportLabel.Name = "labelIntersectingNetworks"
        Me.LocusExportLabel.Size = New System.Drawing.Size(272, 15)
        Me.LocusExportLabel.TabIndex = 9
        Me.LocusExportLabel.Text = "Networks included in Calculating Intersection Nodes"
        '
        'LocusNameLabel
        '
        Me.LocusNameLabel.AutoSize = True
        Me.LocusNameLabel.Location = New System.Drawing.Point(7, 42)
        Me.LocusNameLabel.Name = "dataGridIntersectionsNetworks"
        Me.LocusNameLabel.Size = New System.Drawing.Size(95, 15)
        Me.LocusNameLabel.TabIndex = 8
        Me.LocusNameLabel.Text = "Outer Networks"
        '
        'LocusNameTextBox
        '
        Me.LocusNameTextBox.Location = New System.Drawing.Point(135, 42)
        Me.LocusNameTextBox.Name = "IncludedNetworks"
        Me.LocusNameTextBox.Size = New System.Drawing.Size(239, 23)
        Me.LocusNameTextBox.TabIndex = 7
        Me.LocusNameTextBox.TabStop = False
        '
        'LocusExportButton
        '
        Me.LocusExportButton.Location = New System.Drawing.Point(381, 41)
        Me.LocusExportButton.Name = "IncludedNetworksPath"
        Me.LocusExportButton.Size = New System.Drawing.Size(93, 23)
        Me.LocusExportButton.TabIndex = 6
        Me.LocusExportButton.TabStop = False
        Me.LocusExportButton.Text = "Select"
        Me.LocusExportButton.UseVisualStyleBackColor = True
        '
        'PromotionCloseButton
        '
        Me.PromotionCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PromotionCloseButton.Location = New System.Drawing.Point(420, 418)
        Me.PromotionCloseButton.Name = "buttonToleranceClusterApply"
        Me.PromotionCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.PromotionCloseButton.TabIndex = 8
        Me.PromotionCloseButton.Text = "Update"
        Me.PromotionCloseButton.UseVisualStyleBackColor = True
        '
        'SpeedTab
        '
        Me.SpeedTab.Controls.Add(Me.groupBoxRoadNetwork)
        Me.SpeedTab.Controls.Add(Me.ProfileNameGroup)
        Me.SpeedTab.Controls.Add(Me.groupBoxDistanceUnits)
        Me.SpeedTab.Controls.Add(Me.groupBoxTimeFormat)
        Me.SpeedTab.Controls.Add(Me.SpeedCloseButton)
        Me.SpeedTab.Location = New System.Drawing.Point(4, 24)
        Me.SpeedTab.Name = "TabPageNetworkIllustration"
        Me.SpeedTab.Size = New System.Drawing.Size(503, 452)
        Me.SpeedTab.TabIndex = 6
        Me.SpeedTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_SPEED$"
        Me.SpeedTab.Text = "Attribute Settings"
        Me.SpeedTab.UseVisualStyleBackColor = True
        '
        'groupBoxRoadNetwork
        '
        Me.groupBoxRoadNetwork.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxRoadNetwork.Controls.Add(Me.buttonRoadngApply)
        Me.groupBoxRoadNetwork.Location = New System.Drawing.Point(3, 254)
        Me.groupBoxRoadNetwork.Name = "groupBoxRoadNetwork"
        Me.groupBoxRoadNetwork.Size = New System.Drawing.Size(492, 46)
        Me.groupBoxRoadNetwork.TabIndex = 13
        Me.groupBoxRoadNetwork.TabStop = False
        Me.groupBoxRoadNetwork.Text = "With a Full OSI NMPS licence we can include files from OSI Downloads.  Import file" &
    "s for Geospecfic areas."
        '
        'buttonRoadngApply
        '
        Me.buttonRoadngApply.Location = New System.Drawing.Point(6, 16)
        Me.buttonRoadngApply.Name = "buttonRoadngApply"
        Me.buttonRoadngApply.Size = New System.Drawing.Size(100, 23)
        Me.buttonRoadngApply.TabIndex = 12
        Me.buttonRoadngApply.Text = "Import"
        Me.buttonRoadngApply.UseVisualStyleBackColor = True
        '
        'ProfileNameGroup
        '
        Me.ProfileNameGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfileNameGroup.Controls.Add(Me.ProfileNameResetButton)
        Me.ProfileNameGroup.Controls.Add(Me.buttonProfileNameBrowse)
        Me.ProfileNameGroup.Location = New System.Drawing.Point(3, 173)
        Me.ProfileNameGroup.Name = "groupBoxOutputPath"
        Me.ProfileNameGroup.Size = New System.Drawing.Size(492, 76)
        Me.ProfileNameGroup.TabIndex = 11
        Me.ProfileNameGroup.TabStop = False
        Me.ProfileNameGroup.Text = "Directory Log and Settings will be stored in."
        '
        'ProfileNameResetButton
        '
        Me.ProfileNameResetButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfileNameResetButton.Location = New System.Drawing.Point(6, 47)
        Me.ProfileNameResetButton.Name = "buttonOutputPathClose"
        Me.ProfileNameResetButton.Size = New System.Drawing.Size(100, 23)
        Me.ProfileNameResetButton.TabIndex = 10
        Me.ProfileNameResetButton.Text = "Clear"
        Me.ProfileNameResetButton.UseVisualStyleBackColor = True
        '
        'buttonProfileNameBrowse
        '
        Me.buttonProfileNameBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonProfileNameBrowse.Location = New System.Drawing.Point(6, 19)
        Me.buttonProfileNameBrowse.Name = "buttonProfileNameBrowse"
        Me.buttonProfileNameBrowse.Size = New System.Drawing.Size(100, 23)
        Me.buttonProfileNameBrowse.TabIndex = 9
        Me.buttonProfileNameBrowse.Text = "Browse"
        Me.buttonProfileNameBrowse.UseVisualStyleBackColor = True
        '
        'groupBoxDistanceUnits
        '
        Me.groupBoxDistanceUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxDistanceUnits.Controls.Add(Me.radioButtonImperial)
        Me.groupBoxDistanceUnits.Controls.Add(Me.radioButtonMetric)
        Me.groupBoxDistanceUnits.Location = New System.Drawing.Point(3, 91)
        Me.groupBoxDistanceUnits.Name = "groupBoxDistanceUnits"
        Me.groupBoxDistanceUnits.Size = New System.Drawing.Size(492, 76)
        Me.groupBoxDistanceUnits.TabIndex = 10
        Me.groupBoxDistanceUnits.TabStop = False
        Me.groupBoxDistanceUnits.Text = "Networks Present"
        '
        'radioButtonImperial
        '
        Me.radioButtonImperial.AutoSize = True
        Me.radioButtonImperial.Location = New System.Drawing.Point(6, 47)
        Me.radioButtonImperial.Name = "radioButtonCosts"
        Me.radioButtonImperial.Size = New System.Drawing.Size(53, 19)
        Me.radioButtonImperial.TabIndex = 1
        Me.radioButtonImperial.TabStop = True
        Me.radioButtonImperial.Text = "Cost"
        Me.radioButtonImperial.UseVisualStyleBackColor = True
        '
        'radioButtonMetric
        '
        Me.radioButtonMetric.AutoSize = True
        Me.radioButtonMetric.Location = New System.Drawing.Point(6, 22)
        Me.radioButtonMetric.Name = "radioButtonMetric"
        Me.radioButtonMetric.Size = New System.Drawing.Size(43, 19)
        Me.radioButtonMetric.TabIndex = 0
        Me.radioButtonMetric.TabStop = True
        Me.radioButtonMetric.Text = "Road"
        Me.radioButtonMetric.UseVisualStyleBackColor = True
        '
        'groupBoxTimeFormat
        '
        Me.groupBoxTimeFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxTimeFormat.Controls.Add(Me.radioButtonMinutes)
        Me.groupBoxTimeFormat.Controls.Add(Me.radioButtonDuration)
        Me.groupBoxTimeFormat.Location = New System.Drawing.Point(3, 9)
        Me.groupBoxTimeFormat.Name = "groupBoxTimeFormat"
        Me.groupBoxTimeFormat.Size = New System.Drawing.Size(492, 76)
        Me.groupBoxTimeFormat.TabIndex = 9
        Me.groupBoxTimeFormat.TabStop = False
        Me.groupBoxTimeFormat.Text = "Route Type"
        '
        'radioButtonMinutes
        '
        Me.radioButtonMinutes.AutoSize = True
        Me.radioButtonMinutes.Location = New System.Drawing.Point(6, 47)
        Me.radioButtonMinutes.Name = "radioButtonMinutes"
        Me.radioButtonMinutes.Size = New System.Drawing.Size(114, 19)
        Me.radioButtonMinutes.TabIndex = 1
        Me.radioButtonMinutes.TabStop = True
        Me.radioButtonMinutes.Text = "Fastest Route"
        Me.radioButtonMinutes.UseVisualStyleBackColor = True
        '
        'radioButtonDuration
        '
        Me.radioButtonDuration.AutoSize = True
        Me.radioButtonDuration.Location = New System.Drawing.Point(6, 22)
        Me.radioButtonDuration.Name = "radioButtonDuration"
        Me.radioButtonDuration.Size = New System.Drawing.Size(128, 19)
        Me.radioButtonDuration.TabIndex = 0
        Me.radioButtonDuration.TabStop = True
        Me.radioButtonDuration.Text = "Shortest Route"
        Me.radioButtonDuration.UseVisualStyleBackColor = True
        '
        'SpeedCloseButton
        '
        Me.SpeedCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpeedCloseButton.Location = New System.Drawing.Point(420, 414)
        Me.SpeedCloseButton.Name = "buttonDirectionApply"
        Me.SpeedCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.SpeedCloseButton.TabIndex = 8
        Me.SpeedCloseButton.Text = "Update"
        Me.SpeedCloseButton.UseVisualStyleBackColor = True
        '
        'AccessTab
        '
        Me.AccessTab.Controls.Add(Me.AccessCloseButton)
        Me.AccessTab.Location = New System.Drawing.Point(4, 22)
        Me.AccessTab.Name = "TabPageAddLocationsForRouting"
        Me.AccessTab.Size = New System.Drawing.Size(503, 454)
        Me.AccessTab.TabIndex = 7
        Me.AccessTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_ACCESS$"
        Me.AccessTab.Text = "Manage Networks"
        Me.AccessTab.UseVisualStyleBackColor = True
        '
        'AccessCloseButton
        '
        Me.AccessCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AccessCloseButton.Location = New System.Drawing.Point(420, 418)
        Me.AccessCloseButton.Name = "buttonStartFinishLocationsApply"
        Me.AccessCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.AccessCloseButton.TabIndex = 8
        Me.AccessCloseButton.Text = "Update"
        Me.AccessCloseButton.UseVisualStyleBackColor = True
        '
        'ImpedanceTab
        '
        Me.ImpedanceTab.Controls.Add(Me.groupBoxAttributeRemove)
        Me.ImpedanceTab.Controls.Add(Me.groupBoxCostsAttributeRemove)
        Me.ImpedanceTab.Controls.Add(Me.ImpedanceCloseButton)
        Me.ImpedanceTab.Location = New System.Drawing.Point(4, 22)
        Me.ImpedanceTab.Name = "TabPageAttributeSettings"
        Me.ImpedanceTab.Size = New System.Drawing.Size(503, 454)
        Me.ImpedanceTab.TabIndex = 8
        Me.ImpedanceTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_IMPEDANCE$"
        Me.ImpedanceTab.Text = "Selected Networks..."
        Me.ImpedanceTab.UseVisualStyleBackColor = True
        '
        'groupBoxAttributeRemove
        '
        Me.groupBoxAttributeRemove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxAttributeRemove.Controls.Add(Me.buttonAttributeRemove)
        Me.groupBoxAttributeRemove.Controls.Add(Me.buttonAttributeClear)
        Me.groupBoxAttributeRemove.Controls.Add(Me.buttonAttributeSelect)
        Me.groupBoxAttributeRemove.Controls.Add(Me.listBoxAttributes)
        Me.groupBoxAttributeRemove.Location = New System.Drawing.Point(4, 208)
        Me.groupBoxAttributeRemove.Name = "groupBoxAttributeRemove"
        Me.groupBoxAttributeRemove.Size = New System.Drawing.Size(491, 198)
        Me.groupBoxAttributeRemove.TabIndex = 10
        Me.groupBoxAttributeRemove.TabStop = False
        Me.groupBoxAttributeRemove.Text = "Attribute Removal"
        '
        'buttonAttributeRemove
        '
        Me.buttonAttributeRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAttributeRemove.Enabled = False
        Me.buttonAttributeRemove.Location = New System.Drawing.Point(277, 167)
        Me.buttonAttributeRemove.Name = "buttonAttributeRemove"
        Me.buttonAttributeRemove.Size = New System.Drawing.Size(75, 23)
        Me.buttonAttributeRemove.TabIndex = 72
        Me.buttonAttributeRemove.TabStop = False
        Me.buttonAttributeRemove.Text = "Go"
        Me.buttonAttributeRemove.UseVisualStyleBackColor = True
        '
        'buttonAttributeClear
        '
        Me.buttonAttributeClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAttributeClear.Enabled = False
        Me.buttonAttributeClear.Location = New System.Drawing.Point(359, 167)
        Me.buttonAttributeClear.Name = "buttonAttributeClear"
        Me.buttonAttributeClear.Size = New System.Drawing.Size(60, 25)
        Me.buttonAttributeClear.TabIndex = 2
        Me.buttonAttributeClear.Text = "Clear"
        Me.buttonAttributeClear.UseVisualStyleBackColor = True
        '
        'buttonAttributeSelect
        '
        Me.buttonAttributeSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAttributeSelect.Location = New System.Drawing.Point(425, 167)
        Me.buttonAttributeSelect.Name = "buttonAttributeSelect"
        Me.buttonAttributeSelect.Size = New System.Drawing.Size(60, 25)
        Me.buttonAttributeSelect.TabIndex = 1
        Me.buttonAttributeSelect.Text = "Selects"
        Me.buttonAttributeSelect.UseVisualStyleBackColor = True
        '
        'listBoxAttributes
        '
        Me.listBoxAttributes.FormattingEnabled = True
        Me.listBoxAttributes.ItemHeight = 15
        Me.listBoxAttributes.Location = New System.Drawing.Point(6, 23)
        Me.listBoxAttributes.Name = "listBoxAttributes"
        Me.listBoxAttributes.Size = New System.Drawing.Size(479, 139)
        Me.listBoxAttributes.TabIndex = 0
        '
        'groupBoxCostsAttributeRemove
        '
        Me.groupBoxCostsAttributeRemove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxCostsAttributeRemove.Controls.Add(Me.buttonCostAttrFromAppliedList)
        Me.groupBoxCostsAttributeRemove.Controls.Add(Me.buttonCostAttrFromList)
        Me.groupBoxCostsAttributeRemove.Controls.Add(Me.buttonCostAttrSelect)
        Me.groupBoxCostsAttributeRemove.Controls.Add(Me.listBoxCostAttributes)
        Me.groupBoxCostsAttributeRemove.Location = New System.Drawing.Point(3, 3)
        Me.groupBoxCostsAttributeRemove.Name = "groupBoxCostsAttributeRemove"
        Me.groupBoxCostsAttributeRemove.Size = New System.Drawing.Size(491, 198)
        Me.groupBoxCostsAttributeRemove.TabIndex = 9
        Me.groupBoxCostsAttributeRemove.TabStop = False
        Me.groupBoxCostsAttributeRemove.Text = "Cost Attributes Removal"
        '
        'buttonCostAttrFromAppliedList
        '
        Me.buttonCostAttrFromAppliedList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCostAttrFromAppliedList.Enabled = False
        Me.buttonCostAttrFromAppliedList.Location = New System.Drawing.Point(278, 167)
        Me.buttonCostAttrFromAppliedList.Name = "buttonCostAttrFromAppliedList"
        Me.buttonCostAttrFromAppliedList.Size = New System.Drawing.Size(75, 23)
        Me.buttonCostAttrFromAppliedList.TabIndex = 71
        Me.buttonCostAttrFromAppliedList.TabStop = False
        Me.buttonCostAttrFromAppliedList.Text = "Go"
        Me.buttonCostAttrFromAppliedList.UseVisualStyleBackColor = True
        '
        'buttonCostAttrFromList
        '
        Me.buttonCostAttrFromList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCostAttrFromList.Enabled = False
        Me.buttonCostAttrFromList.Location = New System.Drawing.Point(359, 167)
        Me.buttonCostAttrFromList.Name = "buttonCostAttrFromList"
        Me.buttonCostAttrFromList.Size = New System.Drawing.Size(60, 25)
        Me.buttonCostAttrFromList.TabIndex = 2
        Me.buttonCostAttrFromList.Text = "Clear"
        Me.buttonCostAttrFromList.UseVisualStyleBackColor = True
        '
        'buttonCostAttrSelect
        '
        Me.buttonCostAttrSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCostAttrSelect.Location = New System.Drawing.Point(425, 167)
        Me.buttonCostAttrSelect.Name = "buttonCostAttrSelect"
        Me.buttonCostAttrSelect.Size = New System.Drawing.Size(60, 25)
        Me.buttonCostAttrSelect.TabIndex = 1
        Me.buttonCostAttrSelect.Text = "Selects"
        Me.buttonCostAttrSelect.UseVisualStyleBackColor = True
        '
        'listBoxCostAttributes
        '
        Me.listBoxCostAttributes.FormattingEnabled = True
        Me.listBoxCostAttributes.ItemHeight = 15
        Me.listBoxCostAttributes.Location = New System.Drawing.Point(6, 23)
        Me.listBoxCostAttributes.Name = "listBoxCostAttributes"
        Me.listBoxCostAttributes.Size = New System.Drawing.Size(479, 139)
        Me.listBoxCostAttributes.TabIndex = 0
        '
        'ImpedanceCloseButton
        '
        Me.ImpedanceCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImpedanceCloseButton.Location = New System.Drawing.Point(420, 410)
        Me.ImpedanceCloseButton.Name = "buttonAppliedAttributeRemove"
        Me.ImpedanceCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.ImpedanceCloseButton.TabIndex = 8
        Me.ImpedanceCloseButton.Text = "Update"
        Me.ImpedanceCloseButton.UseVisualStyleBackColor = True
        '
        'FormSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 480)
        Me.Controls.Add(Me.MainSplit)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FormSettings"
        Me.Text = "Routing Setting Form"
        Me.MainSplit.Panel1.ResumeLayout(False)
        Me.MainSplit.Panel2.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        Me.TabHost.ResumeLayout(False)
        Me.DurationTab.ResumeLayout(False)
        Me.DurationTab.PerformLayout()
        CType(Me.LinkGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DistanceTab.ResumeLayout(False)
        Me.DistanceTab.PerformLayout()
        CType(Me.dataGridDistance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RoadTab.ResumeLayout(False)
        Me.RoadTab.PerformLayout()
        Me.CostGridGroup.ResumeLayout(False)
        CType(Me.CostGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CostLinesGroup.ResumeLayout(False)
        Me.CostLinesGroup.PerformLayout()
        Me.PromotionTab.ResumeLayout(False)
        Me.groupBoxLocusImport.ResumeLayout(False)
        Me.groupBoxLocusImport.PerformLayout()
        Me.groupBoxLocusExport.ResumeLayout(False)
        Me.groupBoxLocusExport.PerformLayout()
        Me.SpeedTab.ResumeLayout(False)
        Me.groupBoxRoadNetwork.ResumeLayout(False)
        Me.ProfileNameGroup.ResumeLayout(False)
        Me.groupBoxDistanceUnits.ResumeLayout(False)
        Me.groupBoxDistanceUnits.PerformLayout()
        Me.groupBoxTimeFormat.ResumeLayout(False)
        Me.groupBoxTimeFormat.PerformLayout()
        Me.AccessTab.ResumeLayout(False)
        Me.ImpedanceTab.ResumeLayout(False)
        Me.groupBoxAttributeRemove.ResumeLayout(False)
        Me.groupBoxCostsAttributeRemove.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ItemList As System.Windows.Forms.ListBox
    Friend WithEvents TabHost As System.Windows.Forms.TabControl
    Friend WithEvents DurationTab As System.Windows.Forms.TabPage
    Friend WithEvents LinkSaveButton As System.Windows.Forms.Button
    Friend WithEvents DurationCloseButton As System.Windows.Forms.Button
    Friend WithEvents LinkNameLabel As System.Windows.Forms.Label
    Friend WithEvents LinkNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LinkViewButton As System.Windows.Forms.Button
    Friend WithEvents LinkNolLabel As System.Windows.Forms.Label
    Friend WithEvents LinkTollCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LinkGrid As System.Windows.Forms.DataGridView
    Friend WithEvents LinkAttributeColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents LinkEqualityColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents LinkValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents comboBoxLinkExpression As System.Windows.Forms.ComboBox
    Friend WithEvents DistanceTab As System.Windows.Forms.TabPage
    Friend WithEvents checkBoxDistanceToll As System.Windows.Forms.CheckBox
    Friend WithEvents buttonAccessAttr As System.Windows.Forms.Button
    Friend WithEvents textBoxAccAttr As System.Windows.Forms.Label
    Friend WithEvents textDistanceName As System.Windows.Forms.TextBox
    Friend WithEvents buttonTrafficWidthAttr As System.Windows.Forms.Button
    Friend WithEvents labelDistanceNol As System.Windows.Forms.Label
    Friend WithEvents dataGridDistance As System.Windows.Forms.DataGridView
    Friend WithEvents NameColumnName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents AttrNameColumnName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents FromLocationColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents comboBoxDistanceExpression As System.Windows.Forms.ComboBox
    Friend WithEvents DistanceCloseButton As System.Windows.Forms.Button
    Friend WithEvents RoadTab As System.Windows.Forms.TabPage
    Friend WithEvents CostSaveButton As System.Windows.Forms.Button
    Friend WithEvents CostNameLabel As System.Windows.Forms.Label
    Friend WithEvents CostNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents buttonCostView As System.Windows.Forms.Button
    Friend WithEvents comboBoxSpecialCostType As System.Windows.Forms.ComboBox
    Friend WithEvents labelSpecialCosts As System.Windows.Forms.Label
    Friend WithEvents CostLimitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CostLimitLabel As System.Windows.Forms.Label
    Friend WithEvents CostGridGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CostGrid As System.Windows.Forms.DataGridView
    Friend WithEvents CostValueColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents CostColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CostLinesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GridModeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SimpleModeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents comboBoxCostLinesAttribute As System.Windows.Forms.ComboBox
    Friend WithEvents CostLinesAttributeLabel As System.Windows.Forms.Label
    Friend WithEvents textBoxCostLines As System.Windows.Forms.TextBox
    Friend WithEvents CostLinesPickButton As System.Windows.Forms.Button
    Friend WithEvents CostLinesLabel As System.Windows.Forms.Label
    Friend WithEvents CostNolLabel As System.Windows.Forms.Label
    Friend WithEvents CostExpressionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents RoadCloseButton As System.Windows.Forms.Button
    Friend WithEvents PromotionTab As System.Windows.Forms.TabPage
    Friend WithEvents groupBoxLocusImport As System.Windows.Forms.GroupBox
    Friend WithEvents LocusListLabel As System.Windows.Forms.Label
    Friend WithEvents LocusImportLabel As System.Windows.Forms.Label
    Friend WithEvents LocusImportButton As System.Windows.Forms.Button
    Friend WithEvents comboBoxLocus As System.Windows.Forms.ComboBox
    Friend WithEvents groupBoxLocusExport As System.Windows.Forms.GroupBox
    Friend WithEvents LocusExportLabel As System.Windows.Forms.Label
    Friend WithEvents LocusNameLabel As System.Windows.Forms.Label
    Friend WithEvents LocusNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LocusExportButton As System.Windows.Forms.Button
    Friend WithEvents PromotionCloseButton As System.Windows.Forms.Button
    Friend WithEvents SpeedTab As System.Windows.Forms.TabPage
    Friend WithEvents groupBoxRoadNetwork As System.Windows.Forms.GroupBox
    Friend WithEvents buttonRoadngApply As System.Windows.Forms.Button
    Friend WithEvents ProfileNameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ProfileNameResetButton As System.Windows.Forms.Button
    Friend WithEvents buttonProfileNameBrowse As System.Windows.Forms.Button
    Friend WithEvents groupBoxDistanceUnits As System.Windows.Forms.GroupBox
    Friend WithEvents radioButtonImperial As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonMetric As System.Windows.Forms.RadioButton
    Friend WithEvents groupBoxTimeFormat As System.Windows.Forms.GroupBox
    Friend WithEvents radioButtonMinutes As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonDuration As System.Windows.Forms.RadioButton
    Friend WithEvents SpeedCloseButton As System.Windows.Forms.Button
    Friend WithEvents AccessTab As System.Windows.Forms.TabPage
    Friend WithEvents AccessCloseButton As System.Windows.Forms.Button
    Friend WithEvents ImpedanceTab As System.Windows.Forms.TabPage
    Friend WithEvents groupBoxAttributeRemove As System.Windows.Forms.GroupBox
    Friend WithEvents buttonAttributeRemove As System.Windows.Forms.Button
    Friend WithEvents buttonAttributeClear As System.Windows.Forms.Button
    Friend WithEvents buttonAttributeSelect As System.Windows.Forms.Button
    Friend WithEvents listBoxAttributes As System.Windows.Forms.ListBox
    Friend WithEvents groupBoxCostsAttributeRemove As System.Windows.Forms.GroupBox
    Friend WithEvents buttonCostAttrFromAppliedList As System.Windows.Forms.Button
    Friend WithEvents buttonCostAttrFromList As System.Windows.Forms.Button
    Friend WithEvents buttonCostAttrSelect As System.Windows.Forms.Button
    Friend WithEvents listBoxCostAttributes As System.Windows.Forms.ListBox
    Friend WithEvents ImpedanceCloseButton As System.Windows.Forms.Button

End Class
