Partial Class FormSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSettings))
        Me.ControlSlot = New System.Windows.Forms.SplitContainer()
        Me.ItemList = New System.Windows.Forms.ListBox()
        Me.TabHost = New System.Windows.Forms.TabControl()
        Me.FirstTab = New System.Windows.Forms.TabPage()
        Me.ButtonSlot11 = New System.Windows.Forms.Button()
        Me.ButtonSlot2 = New System.Windows.Forms.Button()
        Me.LabelSlot2 = New System.Windows.Forms.Label()
        Me.TextSlot = New System.Windows.Forms.TextBox()
        Me.ButtonSlot = New System.Windows.Forms.Button()
        Me.LabelSlot = New System.Windows.Forms.Label()
        Me.CheckSlot = New System.Windows.Forms.CheckBox()
        Me.GridSlot = New System.Windows.Forms.DataGridView()
        Me.ComboColumnSlot = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ComboColumnSlot2 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TextColumnSlot = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.comboBoxAttrName = New System.Windows.Forms.ComboBox()
        Me.SecondSlot = New System.Windows.Forms.TabPage()
        Me.checkBoxOsmDownloadMethod = New System.Windows.Forms.CheckBox()
        Me.buttonAccessAttr = New System.Windows.Forms.Button()
        Me.textBoxAccAttr = New System.Windows.Forms.Label()
        Me.textAttrName = New System.Windows.Forms.TextBox()
        Me.buttonTrafficWidthAttr = New System.Windows.Forms.Button()
        Me.labelQueryAttrSpec = New System.Windows.Forms.Label()
        Me.dataGridName = New System.Windows.Forms.DataGridView()
        Me.NameColumnName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.AttrNameColumnName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.FromLocationColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.comboBoxSearch = New System.Windows.Forms.ComboBox()
        Me.ButtonSlot3 = New System.Windows.Forms.Button()
        Me.ThirdSlot = New System.Windows.Forms.TabPage()
        Me.ButtonSlot13 = New System.Windows.Forms.Button()
        Me.LabelSlot10 = New System.Windows.Forms.Label()
        Me.TextSlot4 = New System.Windows.Forms.TextBox()
        Me.buttonLinestoCost = New System.Windows.Forms.Button()
        Me.comboBoxSpecialCostType = New System.Windows.Forms.ComboBox()
        Me.labelSpecialCosts = New System.Windows.Forms.Label()
        Me.TextSlot5 = New System.Windows.Forms.TextBox()
        Me.LabelSlot12 = New System.Windows.Forms.Label()
        Me.GroupSlot3 = New System.Windows.Forms.GroupBox()
        Me.GridSlot2 = New System.Windows.Forms.DataGridView()
        Me.ComboColumnSlot3 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TextColumnSlot2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupSlot4 = New System.Windows.Forms.GroupBox()
        Me.RadioSlot = New System.Windows.Forms.RadioButton()
        Me.RadioSlot2 = New System.Windows.Forms.RadioButton()
        Me.comboBoxCostLinesAttribute = New System.Windows.Forms.ComboBox()
        Me.LabelSlot7 = New System.Windows.Forms.Label()
        Me.textBoxCostLines = New System.Windows.Forms.TextBox()
        Me.ButtonSlot12 = New System.Windows.Forms.Button()
        Me.LabelSlot8 = New System.Windows.Forms.Label()
        Me.LabelSlot9 = New System.Windows.Forms.Label()
        Me.ComboSlot4 = New System.Windows.Forms.ComboBox()
        Me.ButtonSlot4 = New System.Windows.Forms.Button()
        Me.FourthSlot = New System.Windows.Forms.TabPage()
        Me.groupBoxTollerance = New System.Windows.Forms.GroupBox()
        Me.LabelSlot3 = New System.Windows.Forms.Label()
        Me.LabelSlot4 = New System.Windows.Forms.Label()
        Me.ButtonSlot9 = New System.Windows.Forms.Button()
        Me.comboBoxDefaultNetwork = New System.Windows.Forms.ComboBox()
        Me.GroupBoxNetworks = New System.Windows.Forms.GroupBox()
        Me.LabelSlot5 = New System.Windows.Forms.Label()
        Me.LabelSlot6 = New System.Windows.Forms.Label()
        Me.TextSlot2 = New System.Windows.Forms.TextBox()
        Me.ButtonSlot10 = New System.Windows.Forms.Button()
        Me.ButtonSlot5 = New System.Windows.Forms.Button()
        Me.FifthSlot = New System.Windows.Forms.TabPage()
        Me.groupBoxRoadNetwork = New System.Windows.Forms.GroupBox()
        Me.buttonRoadngApply = New System.Windows.Forms.Button()
        Me.GroupSlot5 = New System.Windows.Forms.GroupBox()
        Me.ButtonSlot15 = New System.Windows.Forms.Button()
        Me.buttonBrowseOutputPath = New System.Windows.Forms.Button()
        Me.groupRadioButtonsAttributeSettings = New System.Windows.Forms.GroupBox()
        Me.RadioSlot3 = New System.Windows.Forms.RadioButton()
        Me.radioButtonRoads = New System.Windows.Forms.RadioButton()
        Me.groupBoxRouteType = New System.Windows.Forms.GroupBox()
        Me.radioButtonFastestRoute = New System.Windows.Forms.RadioButton()
        Me.radioButtonShortestRoute = New System.Windows.Forms.RadioButton()
        Me.ButtonSlot6 = New System.Windows.Forms.Button()
        Me.SixthSlot = New System.Windows.Forms.TabPage()
        Me.ButtonSlot7 = New System.Windows.Forms.Button()
        Me.SeventhSlot = New System.Windows.Forms.TabPage()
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
        Me.ButtonSlot8 = New System.Windows.Forms.Button()
        CType(Me.ControlSlot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControlSlot.Panel1.SuspendLayout()
        Me.ControlSlot.Panel2.SuspendLayout()
        Me.ControlSlot.SuspendLayout()
        Me.TabHost.SuspendLayout()
        Me.FirstTab.SuspendLayout()
        CType(Me.GridSlot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SecondSlot.SuspendLayout()
        CType(Me.dataGridName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ThirdSlot.SuspendLayout()
        Me.GroupSlot3.SuspendLayout()
        CType(Me.GridSlot2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSlot4.SuspendLayout()
        Me.FourthSlot.SuspendLayout()
        Me.groupBoxTollerance.SuspendLayout()
        Me.GroupBoxNetworks.SuspendLayout()
        Me.FifthSlot.SuspendLayout()
        Me.groupBoxRoadNetwork.SuspendLayout()
        Me.GroupSlot5.SuspendLayout()
        Me.groupRadioButtonsAttributeSettings.SuspendLayout()
        Me.groupBoxRouteType.SuspendLayout()
        Me.SixthSlot.SuspendLayout()
        Me.SeventhSlot.SuspendLayout()
        Me.groupBoxAttributeRemove.SuspendLayout()
        Me.groupBoxCostsAttributeRemove.SuspendLayout()
        Me.SuspendLayout()
        '
        'ControlSlot
        '
        Me.ControlSlot.BackColor = System.Drawing.SystemColors.Window
        Me.ControlSlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlSlot.Location = New System.Drawing.Point(0, 0)
        Me.ControlSlot.Margin = New System.Windows.Forms.Padding(4)
        Me.ControlSlot.Name = "splitBases"
        '
        'ControlSlot.Panel1
        '
        Me.ControlSlot.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.ControlSlot.Panel1.Controls.Add(Me.ItemList)
        '
        'ControlSlot.Panel2
        '
        Me.ControlSlot.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.ControlSlot.Panel2.Controls.Add(Me.TabHost)
        Me.ControlSlot.Size = New System.Drawing.Size(687, 480)
        Me.ControlSlot.SplitterDistance = 172
        Me.ControlSlot.TabIndex = 0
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
        Me.TabHost.Controls.Add(Me.FirstTab)
        Me.TabHost.Controls.Add(Me.SecondSlot)
        Me.TabHost.Controls.Add(Me.ThirdSlot)
        Me.TabHost.Controls.Add(Me.FourthSlot)
        Me.TabHost.Controls.Add(Me.FifthSlot)
        Me.TabHost.Controls.Add(Me.SixthSlot)
        Me.TabHost.Controls.Add(Me.SeventhSlot)
        Me.TabHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabHost.Location = New System.Drawing.Point(0, 0)
        Me.TabHost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabHost.Name = "TabsBase"
        Me.TabHost.SelectedIndex = 0
        Me.TabHost.Size = New System.Drawing.Size(511, 480)
        Me.TabHost.TabIndex = 0
        '
        'FirstTab
        '
        Me.FirstTab.Controls.Add(Me.ButtonSlot11)
        Me.FirstTab.Controls.Add(Me.ButtonSlot2)
        Me.FirstTab.Controls.Add(Me.LabelSlot2)
        Me.FirstTab.Controls.Add(Me.TextSlot)
        Me.FirstTab.Controls.Add(Me.ButtonSlot)
        Me.FirstTab.Controls.Add(Me.LabelSlot)
        Me.FirstTab.Controls.Add(Me.CheckSlot)
        Me.FirstTab.Controls.Add(Me.GridSlot)
        Me.FirstTab.Controls.Add(Me.comboBoxAttrName)
        Me.FirstTab.Location = New System.Drawing.Point(4, 24)
        Me.FirstTab.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FirstTab.Name = "TabPageNetworks"
        Me.FirstTab.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FirstTab.Size = New System.Drawing.Size(503, 452)
        Me.FirstTab.TabIndex = 0
        Me.FirstTab.Tag = "$ROUTING_UNIT_SETTING_GROUP_DURATION$"
        Me.FirstTab.Text = "Networks"
        Me.FirstTab.UseVisualStyleBackColor = True
        '
        'ButtonSlot11
        '
        Me.ButtonSlot11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot11.Location = New System.Drawing.Point(341, 418)
        Me.ButtonSlot11.Name = "buttonOsiDownloadGo"
        Me.ButtonSlot11.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot11.TabIndex = 8
        Me.ButtonSlot11.TabStop = False
        Me.ButtonSlot11.Text = "Go"
        Me.ButtonSlot11.UseVisualStyleBackColor = True
        '
        'ButtonSlot2
        '
        Me.ButtonSlot2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot2.Location = New System.Drawing.Point(420, 418)
        Me.ButtonSlot2.Name = "buttonUpdateFromIntdb"
        Me.ButtonSlot2.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot2.TabIndex = 7
        Me.ButtonSlot2.Text = "Update"
        Me.ButtonSlot2.UseVisualStyleBackColor = True
        '
        'LabelSlot2
        '
        Me.LabelSlot2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelSlot2.AutoSize = True
        Me.LabelSlot2.Location = New System.Drawing.Point(6, 422)
        Me.LabelSlot2.Name = "checkBoxOsiUse"
        Me.LabelSlot2.Size = New System.Drawing.Size(45, 15)
        Me.LabelSlot2.TabIndex = 6
        Me.LabelSlot2.Text = "Browse"
        '
        'TextSlot
        '
        Me.TextSlot.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextSlot.Location = New System.Drawing.Point(57, 418)
        Me.TextSlot.Name = "textBoxOsiDownload"
        Me.TextSlot.Size = New System.Drawing.Size(197, 23)
        Me.TextSlot.TabIndex = 5
        '
        'ButtonSlot
        '
        Me.ButtonSlot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot.Location = New System.Drawing.Point(260, 418)
        Me.ButtonSlot.Name = "buttonOsiAttributeBrowse"
        Me.ButtonSlot.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot.TabIndex = 4
        Me.ButtonSlot.Text = "Browse"
        Me.ButtonSlot.UseVisualStyleBackColor = True
        '
        'LabelSlot
        '
        Me.LabelSlot.AutoSize = True
        Me.LabelSlot.ForeColor = System.Drawing.Color.Blue
        Me.LabelSlot.Location = New System.Drawing.Point(324, 8)
        Me.LabelSlot.Name = "checkBoxOsiDownload"
        Me.LabelSlot.Size = New System.Drawing.Size(39, 15)
        Me.LabelSlot.TabIndex = 3
        Me.LabelSlot.Text = "Import"
        Me.LabelSlot.Visible = False
        '
        'CheckSlot
        '
        Me.CheckSlot.AutoSize = True
        Me.CheckSlot.Location = New System.Drawing.Point(6, 34)
        Me.CheckSlot.Name = "checkBoxOsiAttribute"
        Me.CheckSlot.Size = New System.Drawing.Size(166, 19)
        Me.CheckSlot.TabIndex = 2
        Me.CheckSlot.Text = "OSISC Road Attributes file"
        Me.CheckSlot.UseVisualStyleBackColor = True
        Me.CheckSlot.Visible = False
        '
        'GridSlot
        '
        Me.GridSlot.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridSlot.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridSlot.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ComboColumnSlot, Me.ComboColumnSlot2, Me.TextColumnSlot})
        Me.GridSlot.Location = New System.Drawing.Point(6, 59)
        Me.GridSlot.MultiSelect = False
        Me.GridSlot.Name = "dataGridTurnMovement"
        Me.GridSlot.Size = New System.Drawing.Size(489, 353)
        Me.GridSlot.TabIndex = 1
        '
        'ComboColumnSlot
        '
        Me.ComboColumnSlot.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ComboColumnSlot.HeaderText = "Network"
        Me.ComboColumnSlot.MinimumWidth = 100
        Me.ComboColumnSlot.Name = "ToColumn"
        Me.ComboColumnSlot.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'ComboColumnSlot2
        '
        Me.ComboColumnSlot2.HeaderText = "Attribute"
        Me.ComboColumnSlot2.Name = "FromColumn"
        Me.ComboColumnSlot2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboColumnSlot2.Visible = False
        '
        'TextColumnSlot
        '
        Me.TextColumnSlot.HeaderText = "Value"
        Me.TextColumnSlot.Name = "WeightingColumn"
        Me.TextColumnSlot.Width = 50
        '
        'comboBoxAttrName
        '
        Me.comboBoxAttrName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxAttrName.FormattingEnabled = True
        Me.comboBoxAttrName.Location = New System.Drawing.Point(6, 5)
        Me.comboBoxAttrName.Name = "comboBoxAttrName"
        Me.comboBoxAttrName.Size = New System.Drawing.Size(303, 23)
        Me.comboBoxAttrName.TabIndex = 0
        '
        'SecondSlot
        '
        Me.SecondSlot.Controls.Add(Me.checkBoxOsmDownloadMethod)
        Me.SecondSlot.Controls.Add(Me.buttonAccessAttr)
        Me.SecondSlot.Controls.Add(Me.textBoxAccAttr)
        Me.SecondSlot.Controls.Add(Me.textAttrName)
        Me.SecondSlot.Controls.Add(Me.buttonTrafficWidthAttr)
        Me.SecondSlot.Controls.Add(Me.labelQueryAttrSpec)
        Me.SecondSlot.Controls.Add(Me.dataGridName)
        Me.SecondSlot.Controls.Add(Me.comboBoxSearch)
        Me.SecondSlot.Controls.Add(Me.ButtonSlot3)
        Me.SecondSlot.Location = New System.Drawing.Point(4, 22)
        Me.SecondSlot.Name = "TabPageAttributes"
        Me.SecondSlot.Padding = New System.Windows.Forms.Padding(3)
        Me.SecondSlot.Size = New System.Drawing.Size(503, 454)
        Me.SecondSlot.TabIndex = 2
        Me.SecondSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_DISTANCE$"
        Me.SecondSlot.Text = "Attributes"
        Me.SecondSlot.UseVisualStyleBackColor = True
        '
        'checkBoxOsmDownloadMethod
        '
        Me.checkBoxOsmDownloadMethod.AutoSize = True
        Me.checkBoxOsmDownloadMethod.Location = New System.Drawing.Point(6, 34)
        Me.checkBoxOsmDownloadMethod.Name = "checkBoxOsmDownloadMethod"
        Me.checkBoxOsmDownloadMethod.Size = New System.Drawing.Size(166, 19)
        Me.checkBoxOsmDownloadMethod.TabIndex = 16
        Me.checkBoxOsmDownloadMethod.Text = "OSISC Road Attributes file"
        Me.checkBoxOsmDownloadMethod.UseVisualStyleBackColor = True
        Me.checkBoxOsmDownloadMethod.Visible = False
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
        'textAttrName
        '
        Me.textAttrName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textAttrName.Location = New System.Drawing.Point(58, 418)
        Me.textAttrName.Name = "textAttrName"
        Me.textAttrName.Size = New System.Drawing.Size(197, 23)
        Me.textAttrName.TabIndex = 13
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
        'labelQueryAttrSpec
        '
        Me.labelQueryAttrSpec.AutoSize = True
        Me.labelQueryAttrSpec.ForeColor = System.Drawing.Color.Blue
        Me.labelQueryAttrSpec.Location = New System.Drawing.Point(324, 8)
        Me.labelQueryAttrSpec.Name = "labelQueryAttrSpec"
        Me.labelQueryAttrSpec.Size = New System.Drawing.Size(39, 15)
        Me.labelQueryAttrSpec.TabIndex = 11
        Me.labelQueryAttrSpec.Text = "Import"
        Me.labelQueryAttrSpec.Visible = False
        '
        'dataGridName
        '
        Me.dataGridName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGridName.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridName.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumnName, Me.AttrNameColumnName, Me.FromLocationColumnName})
        Me.dataGridName.Location = New System.Drawing.Point(6, 59)
        Me.dataGridName.MultiSelect = False
        Me.dataGridName.Name = "dataGridName"
        Me.dataGridName.Size = New System.Drawing.Size(489, 353)
        Me.dataGridName.TabIndex = 10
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
        'comboBoxSearch
        '
        Me.comboBoxSearch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxSearch.FormattingEnabled = True
        Me.comboBoxSearch.Location = New System.Drawing.Point(6, 5)
        Me.comboBoxSearch.Name = "comboBoxSearch"
        Me.comboBoxSearch.Size = New System.Drawing.Size(303, 23)
        Me.comboBoxSearch.TabIndex = 0
        '
        'ButtonSlot3
        '
        Me.ButtonSlot3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot3.Location = New System.Drawing.Point(420, 418)
        Me.ButtonSlot3.Name = "buttonSpeedExpressionAttr"
        Me.ButtonSlot3.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot3.TabIndex = 8
        Me.ButtonSlot3.Text = "Update"
        Me.ButtonSlot3.UseVisualStyleBackColor = True
        '
        'ThirdSlot
        '
        Me.ThirdSlot.Controls.Add(Me.ButtonSlot13)
        Me.ThirdSlot.Controls.Add(Me.LabelSlot10)
        Me.ThirdSlot.Controls.Add(Me.TextSlot4)
        Me.ThirdSlot.Controls.Add(Me.buttonLinestoCost)
        Me.ThirdSlot.Controls.Add(Me.comboBoxSpecialCostType)
        Me.ThirdSlot.Controls.Add(Me.labelSpecialCosts)
        Me.ThirdSlot.Controls.Add(Me.TextSlot5)
        Me.ThirdSlot.Controls.Add(Me.LabelSlot12)
        Me.ThirdSlot.Controls.Add(Me.GroupSlot3)
        Me.ThirdSlot.Controls.Add(Me.GroupSlot4)
        Me.ThirdSlot.Controls.Add(Me.LabelSlot9)
        Me.ThirdSlot.Controls.Add(Me.ComboSlot4)
        Me.ThirdSlot.Controls.Add(Me.ButtonSlot4)
        Me.ThirdSlot.Location = New System.Drawing.Point(4, 22)
        Me.ThirdSlot.Name = "TabPageCosts"
        Me.ThirdSlot.Size = New System.Drawing.Size(503, 454)
        Me.ThirdSlot.TabIndex = 4
        Me.ThirdSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_ROAD$"
        Me.ThirdSlot.Text = "Costs"
        Me.ThirdSlot.UseVisualStyleBackColor = True
        '
        'ButtonSlot13
        '
        Me.ButtonSlot13.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot13.Location = New System.Drawing.Point(340, 414)
        Me.ButtonSlot13.Name = "buttonTurnCosts"
        Me.ButtonSlot13.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot13.TabIndex = 70
        Me.ButtonSlot13.TabStop = False
        Me.ButtonSlot13.Text = "Go"
        Me.ButtonSlot13.UseVisualStyleBackColor = True
        '
        'LabelSlot10
        '
        Me.LabelSlot10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelSlot10.AutoSize = True
        Me.LabelSlot10.Location = New System.Drawing.Point(5, 418)
        Me.LabelSlot10.Name = "labelSpecialCostsSyntax"
        Me.LabelSlot10.Size = New System.Drawing.Size(45, 15)
        Me.LabelSlot10.TabIndex = 69
        Me.LabelSlot10.Text = "Browse"
        '
        'TextSlot4
        '
        Me.TextSlot4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextSlot4.Location = New System.Drawing.Point(56, 414)
        Me.TextSlot4.Name = "textCosts"
        Me.TextSlot4.Size = New System.Drawing.Size(197, 23)
        Me.TextSlot4.TabIndex = 68
        '
        'buttonLinestoCost
        '
        Me.buttonLinestoCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonLinestoCost.Location = New System.Drawing.Point(259, 414)
        Me.buttonLinestoCost.Name = "buttonLinestoCost"
        Me.buttonLinestoCost.Size = New System.Drawing.Size(75, 23)
        Me.buttonLinestoCost.TabIndex = 67
        Me.buttonLinestoCost.Text = "Browse"
        Me.buttonLinestoCost.UseVisualStyleBackColor = True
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
        'TextSlot5
        '
        Me.TextSlot5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextSlot5.Location = New System.Drawing.Point(98, 375)
        Me.TextSlot5.Name = "TextSlot5"
        Me.TextSlot5.Size = New System.Drawing.Size(71, 23)
        Me.TextSlot5.TabIndex = 64
        '
        'LabelSlot12
        '
        Me.LabelSlot12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelSlot12.AutoSize = True
        Me.LabelSlot12.Location = New System.Drawing.Point(13, 378)
        Me.LabelSlot12.Name = "LabelSlot12"
        Me.LabelSlot12.Size = New System.Drawing.Size(79, 15)
        Me.LabelSlot12.TabIndex = 63
        Me.LabelSlot12.Text = "Default Cost"
        '
        'GroupSlot3
        '
        Me.GroupSlot3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupSlot3.Controls.Add(Me.GridSlot2)
        Me.GroupSlot3.Location = New System.Drawing.Point(6, 131)
        Me.GroupSlot3.Name = "dataGridCosts"
        Me.GroupSlot3.Size = New System.Drawing.Size(489, 238)
        Me.GroupSlot3.TabIndex = 62
        Me.GroupSlot3.TabStop = False
        Me.GroupSlot3.Text = "Specialist Costs"
        '
        'GridSlot2
        '
        Me.GridSlot2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridSlot2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridSlot2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ComboColumnSlot3, Me.TextColumnSlot2})
        Me.GridSlot2.Location = New System.Drawing.Point(9, 22)
        Me.GridSlot2.MultiSelect = False
        Me.GridSlot2.Name = "FromLocationCosts"
        Me.GridSlot2.Size = New System.Drawing.Size(474, 210)
        Me.GridSlot2.TabIndex = 0
        '
        'ComboColumnSlot3
        '
        Me.ComboColumnSlot3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ComboColumnSlot3.HeaderText = "Restriction"
        Me.ComboColumnSlot3.Name = "SpecialCostsColumnCosts"
        Me.ComboColumnSlot3.Sorted = True
        Me.ComboColumnSlot3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'TextColumnSlot2
        '
        Me.TextColumnSlot2.HeaderText = "Cost"
        Me.TextColumnSlot2.Name = "costsColumnCosts"
        Me.TextColumnSlot2.Width = 80
        '
        'GroupSlot4
        '
        Me.GroupSlot4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupSlot4.Controls.Add(Me.RadioSlot)
        Me.GroupSlot4.Controls.Add(Me.RadioSlot2)
        Me.GroupSlot4.Controls.Add(Me.comboBoxCostLinesAttribute)
        Me.GroupSlot4.Controls.Add(Me.LabelSlot7)
        Me.GroupSlot4.Controls.Add(Me.textBoxCostLines)
        Me.GroupSlot4.Controls.Add(Me.ButtonSlot12)
        Me.GroupSlot4.Controls.Add(Me.LabelSlot8)
        Me.GroupSlot4.Location = New System.Drawing.Point(6, 34)
        Me.GroupSlot4.Name = "ComboBoxMethodSelect"
        Me.GroupSlot4.Size = New System.Drawing.Size(489, 91)
        Me.GroupSlot4.TabIndex = 61
        Me.GroupSlot4.TabStop = False
        Me.GroupSlot4.Text = "Cost Lines Method"
        '
        'RadioSlot
        '
        Me.RadioSlot.AutoSize = True
        Me.RadioSlot.Location = New System.Drawing.Point(369, 58)
        Me.RadioSlot.Name = "buttonNetworkClear"
        Me.RadioSlot.Size = New System.Drawing.Size(88, 19)
        Me.RadioSlot.TabIndex = 60
        Me.RadioSlot.TabStop = True
        Me.RadioSlot.Text = "Clear Choices"
        Me.RadioSlot.UseVisualStyleBackColor = True
        '
        'RadioSlot2
        '
        Me.RadioSlot2.AutoSize = True
        Me.RadioSlot2.Location = New System.Drawing.Point(289, 58)
        Me.RadioSlot2.Name = "labelLocationPointCap"
        Me.RadioSlot2.Size = New System.Drawing.Size(67, 19)
        Me.RadioSlot2.TabIndex = 59
        Me.RadioSlot2.TabStop = True
        Me.RadioSlot2.Text = "Location8"
        Me.RadioSlot2.UseVisualStyleBackColor = True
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
        'LabelSlot7
        '
        Me.LabelSlot7.AutoSize = True
        Me.LabelSlot7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSlot7.Location = New System.Drawing.Point(6, 60)
        Me.LabelSlot7.Name = "LabelSlot7"
        Me.LabelSlot7.Size = New System.Drawing.Size(57, 15)
        Me.LabelSlot7.TabIndex = 57
        Me.LabelSlot7.Text = "Attribute"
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
        'ButtonSlot12
        '
        Me.ButtonSlot12.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSlot12.Location = New System.Drawing.Point(280, 19)
        Me.ButtonSlot12.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ButtonSlot12.Name = "ButtonSlot12"
        Me.ButtonSlot12.Size = New System.Drawing.Size(27, 24)
        Me.ButtonSlot12.TabIndex = 55
        Me.ButtonSlot12.Text = "..."
        Me.ButtonSlot12.UseVisualStyleBackColor = True
        '
        'LabelSlot8
        '
        Me.LabelSlot8.AutoSize = True
        Me.LabelSlot8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSlot8.Location = New System.Drawing.Point(6, 24)
        Me.LabelSlot8.Name = "LabelSlot8"
        Me.LabelSlot8.Size = New System.Drawing.Size(50, 15)
        Me.LabelSlot8.TabIndex = 54
        Me.LabelSlot8.Text = "Lines"
        '
        'LabelSlot9
        '
        Me.LabelSlot9.AutoSize = True
        Me.LabelSlot9.ForeColor = System.Drawing.Color.Blue
        Me.LabelSlot9.Location = New System.Drawing.Point(324, 8)
        Me.LabelSlot9.Name = "LabelSlot9"
        Me.LabelSlot9.Size = New System.Drawing.Size(39, 15)
        Me.LabelSlot9.TabIndex = 60
        Me.LabelSlot9.Text = "Import"
        Me.LabelSlot9.Visible = False
        '
        'ComboSlot4
        '
        Me.ComboSlot4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSlot4.FormattingEnabled = True
        Me.ComboSlot4.Location = New System.Drawing.Point(6, 5)
        Me.ComboSlot4.Name = "ComboSlot4"
        Me.ComboSlot4.Size = New System.Drawing.Size(303, 23)
        Me.ComboSlot4.TabIndex = 0
        '
        'ButtonSlot4
        '
        Me.ButtonSlot4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot4.Location = New System.Drawing.Point(420, 414)
        Me.ButtonSlot4.Name = "buttonToleranceApply"
        Me.ButtonSlot4.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot4.TabIndex = 8
        Me.ButtonSlot4.Text = "Update"
        Me.ButtonSlot4.UseVisualStyleBackColor = True
        '
        'FourthSlot
        '
        Me.FourthSlot.Controls.Add(Me.groupBoxTollerance)
        Me.FourthSlot.Controls.Add(Me.GroupBoxNetworks)
        Me.FourthSlot.Controls.Add(Me.ButtonSlot5)
        Me.FourthSlot.Location = New System.Drawing.Point(4, 22)
        Me.FourthSlot.Name = "TabPageIntersections"
        Me.FourthSlot.Size = New System.Drawing.Size(503, 454)
        Me.FourthSlot.TabIndex = 5
        Me.FourthSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_PROMOTION$"
        Me.FourthSlot.Text = "Add a starting or finishing location"
        Me.FourthSlot.UseVisualStyleBackColor = True
        '
        'groupBoxTollerance
        '
        Me.groupBoxTollerance.Controls.Add(Me.LabelSlot3)
        Me.groupBoxTollerance.Controls.Add(Me.LabelSlot4)
        Me.groupBoxTollerance.Controls.Add(Me.ButtonSlot9)
        Me.groupBoxTollerance.Controls.Add(Me.comboBoxDefaultNetwork)
        Me.groupBoxTollerance.Location = New System.Drawing.Point(5, 103)
        Me.groupBoxTollerance.Name = "groupBoxTollerance"
        Me.groupBoxTollerance.Size = New System.Drawing.Size(491, 75)
        Me.groupBoxTollerance.TabIndex = 11
        Me.groupBoxTollerance.TabStop = False
        Me.groupBoxTollerance.Text = "Tolerance Method / Specify Networks with automatic Tolerance Calculations"
        '
        'LabelSlot3
        '
        Me.LabelSlot3.AutoSize = True
        Me.LabelSlot3.Location = New System.Drawing.Point(7, 44)
        Me.LabelSlot3.Name = "checkBoxIntersectingNetworks"
        Me.LabelSlot3.Size = New System.Drawing.Size(124, 15)
        Me.LabelSlot3.TabIndex = 6
        Me.LabelSlot3.Text = "Intersecting Networks"
        '
        'LabelSlot4
        '
        Me.LabelSlot4.AutoSize = True
        Me.LabelSlot4.Location = New System.Drawing.Point(7, 19)
        Me.LabelSlot4.Name = "radioButtonSimpleLocate"
        Me.LabelSlot4.Size = New System.Drawing.Size(312, 15)
        Me.LabelSlot4.TabIndex = 10
        Me.LabelSlot4.Text = "Simple Locate - Use nearest line on all open locations"
        '
        'ButtonSlot9
        '
        Me.ButtonSlot9.Location = New System.Drawing.Point(381, 40)
        Me.ButtonSlot9.Name = "buttonRemoveNetwork"
        Me.ButtonSlot9.Size = New System.Drawing.Size(93, 23)
        Me.ButtonSlot9.TabIndex = 6
        Me.ButtonSlot9.TabStop = False
        Me.ButtonSlot9.Text = "Remove"
        Me.ButtonSlot9.UseVisualStyleBackColor = True
        '
        'comboBoxDefaultNetwork
        '
        Me.comboBoxDefaultNetwork.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxDefaultNetwork.FormattingEnabled = True
        Me.comboBoxDefaultNetwork.Location = New System.Drawing.Point(135, 40)
        Me.comboBoxDefaultNetwork.Name = "comboBoxDefaultNetwork"
        Me.comboBoxDefaultNetwork.Size = New System.Drawing.Size(240, 23)
        Me.comboBoxDefaultNetwork.Sorted = True
        Me.comboBoxDefaultNetwork.TabIndex = 6
        Me.comboBoxDefaultNetwork.TabStop = False
        '
        'GroupBoxNetworks
        '
        Me.GroupBoxNetworks.Controls.Add(Me.LabelSlot5)
        Me.GroupBoxNetworks.Controls.Add(Me.LabelSlot6)
        Me.GroupBoxNetworks.Controls.Add(Me.TextSlot2)
        Me.GroupBoxNetworks.Controls.Add(Me.ButtonSlot10)
        Me.GroupBoxNetworks.Location = New System.Drawing.Point(5, 13)
        Me.GroupBoxNetworks.Name = "GroupBoxNetworks"
        Me.GroupBoxNetworks.Size = New System.Drawing.Size(492, 75)
        Me.GroupBoxNetworks.TabIndex = 10
        Me.GroupBoxNetworks.TabStop = False
        Me.GroupBoxNetworks.Text = "Construct Intersection Nodes"
        '
        'LabelSlot5
        '
        Me.LabelSlot5.AutoSize = True
        Me.LabelSlot5.Location = New System.Drawing.Point(7, 19)
        Me.LabelSlot5.Name = "labelIntersectingNetworks"
        Me.LabelSlot5.Size = New System.Drawing.Size(272, 15)
        Me.LabelSlot5.TabIndex = 9
        Me.LabelSlot5.Text = "Networks included in Calculating Intersection Nodes"
        '
        'LabelSlot6
        '
        Me.LabelSlot6.AutoSize = True
        Me.LabelSlot6.Location = New System.Drawing.Point(7, 42)
        Me.LabelSlot6.Name = "dataGridIntersectionsNetworks"
        Me.LabelSlot6.Size = New System.Drawing.Size(95, 15)
        Me.LabelSlot6.TabIndex = 8
        Me.LabelSlot6.Text = "Outer Networks"
        '
        'TextSlot2
        '
        Me.TextSlot2.Location = New System.Drawing.Point(135, 42)
        Me.TextSlot2.Name = "IncludedNetworks"
        Me.TextSlot2.Size = New System.Drawing.Size(239, 23)
        Me.TextSlot2.TabIndex = 7
        Me.TextSlot2.TabStop = False
        '
        'ButtonSlot10
        '
        Me.ButtonSlot10.Location = New System.Drawing.Point(381, 41)
        Me.ButtonSlot10.Name = "IncludedNetworksPath"
        Me.ButtonSlot10.Size = New System.Drawing.Size(93, 23)
        Me.ButtonSlot10.TabIndex = 6
        Me.ButtonSlot10.TabStop = False
        Me.ButtonSlot10.Text = "Select"
        Me.ButtonSlot10.UseVisualStyleBackColor = True
        '
        'ButtonSlot5
        '
        Me.ButtonSlot5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot5.Location = New System.Drawing.Point(420, 418)
        Me.ButtonSlot5.Name = "buttonToleranceClusterApply"
        Me.ButtonSlot5.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot5.TabIndex = 8
        Me.ButtonSlot5.Text = "Update"
        Me.ButtonSlot5.UseVisualStyleBackColor = True
        '
        'FifthSlot
        '
        Me.FifthSlot.Controls.Add(Me.groupBoxRoadNetwork)
        Me.FifthSlot.Controls.Add(Me.GroupSlot5)
        Me.FifthSlot.Controls.Add(Me.groupRadioButtonsAttributeSettings)
        Me.FifthSlot.Controls.Add(Me.groupBoxRouteType)
        Me.FifthSlot.Controls.Add(Me.ButtonSlot6)
        Me.FifthSlot.Location = New System.Drawing.Point(4, 24)
        Me.FifthSlot.Name = "TabPageNetworkIllustration"
        Me.FifthSlot.Size = New System.Drawing.Size(503, 452)
        Me.FifthSlot.TabIndex = 6
        Me.FifthSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_SPEED$"
        Me.FifthSlot.Text = "Attribute Settings"
        Me.FifthSlot.UseVisualStyleBackColor = True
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
        'GroupSlot5
        '
        Me.GroupSlot5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupSlot5.Controls.Add(Me.ButtonSlot15)
        Me.GroupSlot5.Controls.Add(Me.buttonBrowseOutputPath)
        Me.GroupSlot5.Location = New System.Drawing.Point(3, 173)
        Me.GroupSlot5.Name = "groupBoxOutputPath"
        Me.GroupSlot5.Size = New System.Drawing.Size(492, 76)
        Me.GroupSlot5.TabIndex = 11
        Me.GroupSlot5.TabStop = False
        Me.GroupSlot5.Text = "Directory Log and Settings will be stored in."
        '
        'ButtonSlot15
        '
        Me.ButtonSlot15.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot15.Location = New System.Drawing.Point(6, 47)
        Me.ButtonSlot15.Name = "buttonOutputPathClose"
        Me.ButtonSlot15.Size = New System.Drawing.Size(100, 23)
        Me.ButtonSlot15.TabIndex = 10
        Me.ButtonSlot15.Text = "Clear"
        Me.ButtonSlot15.UseVisualStyleBackColor = True
        '
        'buttonBrowseOutputPath
        '
        Me.buttonBrowseOutputPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonBrowseOutputPath.Location = New System.Drawing.Point(6, 19)
        Me.buttonBrowseOutputPath.Name = "buttonBrowseOutputPath"
        Me.buttonBrowseOutputPath.Size = New System.Drawing.Size(100, 23)
        Me.buttonBrowseOutputPath.TabIndex = 9
        Me.buttonBrowseOutputPath.Text = "Browse"
        Me.buttonBrowseOutputPath.UseVisualStyleBackColor = True
        '
        'groupRadioButtonsAttributeSettings
        '
        Me.groupRadioButtonsAttributeSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupRadioButtonsAttributeSettings.Controls.Add(Me.RadioSlot3)
        Me.groupRadioButtonsAttributeSettings.Controls.Add(Me.radioButtonRoads)
        Me.groupRadioButtonsAttributeSettings.Location = New System.Drawing.Point(3, 91)
        Me.groupRadioButtonsAttributeSettings.Name = "groupRadioButtonsAttributeSettings"
        Me.groupRadioButtonsAttributeSettings.Size = New System.Drawing.Size(492, 76)
        Me.groupRadioButtonsAttributeSettings.TabIndex = 10
        Me.groupRadioButtonsAttributeSettings.TabStop = False
        Me.groupRadioButtonsAttributeSettings.Text = "Networks Present"
        '
        'RadioSlot3
        '
        Me.RadioSlot3.AutoSize = True
        Me.RadioSlot3.Location = New System.Drawing.Point(6, 47)
        Me.RadioSlot3.Name = "radioButtonCosts"
        Me.RadioSlot3.Size = New System.Drawing.Size(53, 19)
        Me.RadioSlot3.TabIndex = 1
        Me.RadioSlot3.TabStop = True
        Me.RadioSlot3.Text = "Cost"
        Me.RadioSlot3.UseVisualStyleBackColor = True
        '
        'radioButtonRoads
        '
        Me.radioButtonRoads.AutoSize = True
        Me.radioButtonRoads.Location = New System.Drawing.Point(6, 22)
        Me.radioButtonRoads.Name = "radioButtonRoads"
        Me.radioButtonRoads.Size = New System.Drawing.Size(43, 19)
        Me.radioButtonRoads.TabIndex = 0
        Me.radioButtonRoads.TabStop = True
        Me.radioButtonRoads.Text = "Road"
        Me.radioButtonRoads.UseVisualStyleBackColor = True
        '
        'groupBoxRouteType
        '
        Me.groupBoxRouteType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxRouteType.Controls.Add(Me.radioButtonFastestRoute)
        Me.groupBoxRouteType.Controls.Add(Me.radioButtonShortestRoute)
        Me.groupBoxRouteType.Location = New System.Drawing.Point(3, 9)
        Me.groupBoxRouteType.Name = "groupBoxRouteType"
        Me.groupBoxRouteType.Size = New System.Drawing.Size(492, 76)
        Me.groupBoxRouteType.TabIndex = 9
        Me.groupBoxRouteType.TabStop = False
        Me.groupBoxRouteType.Text = "Route Type"
        '
        'radioButtonFastestRoute
        '
        Me.radioButtonFastestRoute.AutoSize = True
        Me.radioButtonFastestRoute.Location = New System.Drawing.Point(6, 47)
        Me.radioButtonFastestRoute.Name = "radioButtonFastestRoute"
        Me.radioButtonFastestRoute.Size = New System.Drawing.Size(114, 19)
        Me.radioButtonFastestRoute.TabIndex = 1
        Me.radioButtonFastestRoute.TabStop = True
        Me.radioButtonFastestRoute.Text = "Fastest Route"
        Me.radioButtonFastestRoute.UseVisualStyleBackColor = True
        '
        'radioButtonShortestRoute
        '
        Me.radioButtonShortestRoute.AutoSize = True
        Me.radioButtonShortestRoute.Location = New System.Drawing.Point(6, 22)
        Me.radioButtonShortestRoute.Name = "radioButtonShortestRoute"
        Me.radioButtonShortestRoute.Size = New System.Drawing.Size(128, 19)
        Me.radioButtonShortestRoute.TabIndex = 0
        Me.radioButtonShortestRoute.TabStop = True
        Me.radioButtonShortestRoute.Text = "Shortest Route"
        Me.radioButtonShortestRoute.UseVisualStyleBackColor = True
        '
        'ButtonSlot6
        '
        Me.ButtonSlot6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot6.Location = New System.Drawing.Point(420, 414)
        Me.ButtonSlot6.Name = "buttonDirectionApply"
        Me.ButtonSlot6.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot6.TabIndex = 8
        Me.ButtonSlot6.Text = "Update"
        Me.ButtonSlot6.UseVisualStyleBackColor = True
        '
        'SixthSlot
        '
        Me.SixthSlot.Controls.Add(Me.ButtonSlot7)
        Me.SixthSlot.Location = New System.Drawing.Point(4, 22)
        Me.SixthSlot.Name = "TabPageAddLocationsForRouting"
        Me.SixthSlot.Size = New System.Drawing.Size(503, 454)
        Me.SixthSlot.TabIndex = 7
        Me.SixthSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_ACCESS$"
        Me.SixthSlot.Text = "Manage Networks"
        Me.SixthSlot.UseVisualStyleBackColor = True
        '
        'ButtonSlot7
        '
        Me.ButtonSlot7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot7.Location = New System.Drawing.Point(420, 418)
        Me.ButtonSlot7.Name = "buttonStartFinishLocationsApply"
        Me.ButtonSlot7.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot7.TabIndex = 8
        Me.ButtonSlot7.Text = "Update"
        Me.ButtonSlot7.UseVisualStyleBackColor = True
        '
        'SeventhSlot
        '
        Me.SeventhSlot.Controls.Add(Me.groupBoxAttributeRemove)
        Me.SeventhSlot.Controls.Add(Me.groupBoxCostsAttributeRemove)
        Me.SeventhSlot.Controls.Add(Me.ButtonSlot8)
        Me.SeventhSlot.Location = New System.Drawing.Point(4, 22)
        Me.SeventhSlot.Name = "TabPageAttributeSettings"
        Me.SeventhSlot.Size = New System.Drawing.Size(503, 454)
        Me.SeventhSlot.TabIndex = 8
        Me.SeventhSlot.Tag = "$ROUTING_UNIT_SETTING_GROUP_IMPEDANCE$"
        Me.SeventhSlot.Text = "Selected Networks..."
        Me.SeventhSlot.UseVisualStyleBackColor = True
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
        'ButtonSlot8
        '
        Me.ButtonSlot8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSlot8.Location = New System.Drawing.Point(420, 410)
        Me.ButtonSlot8.Name = "buttonAppliedAttributeRemove"
        Me.ButtonSlot8.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSlot8.TabIndex = 8
        Me.ButtonSlot8.Text = "Update"
        Me.ButtonSlot8.UseVisualStyleBackColor = True
        '
        'FormSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 480)
        Me.Controls.Add(Me.ControlSlot)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FormSettings"
        Me.Text = "Routing Setting Form"
        Me.ControlSlot.Panel1.ResumeLayout(False)
        Me.ControlSlot.Panel2.ResumeLayout(False)
        CType(Me.ControlSlot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControlSlot.ResumeLayout(False)
        Me.TabHost.ResumeLayout(False)
        Me.FirstTab.ResumeLayout(False)
        Me.FirstTab.PerformLayout()
        CType(Me.GridSlot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SecondSlot.ResumeLayout(False)
        Me.SecondSlot.PerformLayout()
        CType(Me.dataGridName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ThirdSlot.ResumeLayout(False)
        Me.ThirdSlot.PerformLayout()
        Me.GroupSlot3.ResumeLayout(False)
        CType(Me.GridSlot2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSlot4.ResumeLayout(False)
        Me.GroupSlot4.PerformLayout()
        Me.FourthSlot.ResumeLayout(False)
        Me.groupBoxTollerance.ResumeLayout(False)
        Me.groupBoxTollerance.PerformLayout()
        Me.GroupBoxNetworks.ResumeLayout(False)
        Me.GroupBoxNetworks.PerformLayout()
        Me.FifthSlot.ResumeLayout(False)
        Me.groupBoxRoadNetwork.ResumeLayout(False)
        Me.GroupSlot5.ResumeLayout(False)
        Me.groupRadioButtonsAttributeSettings.ResumeLayout(False)
        Me.groupRadioButtonsAttributeSettings.PerformLayout()
        Me.groupBoxRouteType.ResumeLayout(False)
        Me.groupBoxRouteType.PerformLayout()
        Me.SixthSlot.ResumeLayout(False)
        Me.SeventhSlot.ResumeLayout(False)
        Me.groupBoxAttributeRemove.ResumeLayout(False)
        Me.groupBoxCostsAttributeRemove.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ControlSlot As System.Windows.Forms.SplitContainer
    Friend WithEvents ItemList As System.Windows.Forms.ListBox
    Friend WithEvents TabHost As System.Windows.Forms.TabControl
    Friend WithEvents FirstTab As System.Windows.Forms.TabPage
    Friend WithEvents ButtonSlot11 As System.Windows.Forms.Button
    Friend WithEvents ButtonSlot2 As System.Windows.Forms.Button
    Friend WithEvents LabelSlot2 As System.Windows.Forms.Label
    Friend WithEvents TextSlot As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSlot As System.Windows.Forms.Button
    Friend WithEvents LabelSlot As System.Windows.Forms.Label
    Friend WithEvents CheckSlot As System.Windows.Forms.CheckBox
    Friend WithEvents GridSlot As System.Windows.Forms.DataGridView
    Friend WithEvents ComboColumnSlot As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ComboColumnSlot2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents TextColumnSlot As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents comboBoxAttrName As System.Windows.Forms.ComboBox
    Friend WithEvents SecondSlot As System.Windows.Forms.TabPage
    Friend WithEvents checkBoxOsmDownloadMethod As System.Windows.Forms.CheckBox
    Friend WithEvents buttonAccessAttr As System.Windows.Forms.Button
    Friend WithEvents textBoxAccAttr As System.Windows.Forms.Label
    Friend WithEvents textAttrName As System.Windows.Forms.TextBox
    Friend WithEvents buttonTrafficWidthAttr As System.Windows.Forms.Button
    Friend WithEvents labelQueryAttrSpec As System.Windows.Forms.Label
    Friend WithEvents dataGridName As System.Windows.Forms.DataGridView
    Friend WithEvents NameColumnName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents AttrNameColumnName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents FromLocationColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents comboBoxSearch As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonSlot3 As System.Windows.Forms.Button
    Friend WithEvents ThirdSlot As System.Windows.Forms.TabPage
    Friend WithEvents ButtonSlot13 As System.Windows.Forms.Button
    Friend WithEvents LabelSlot10 As System.Windows.Forms.Label
    Friend WithEvents TextSlot4 As System.Windows.Forms.TextBox
    Friend WithEvents buttonLinestoCost As System.Windows.Forms.Button
    Friend WithEvents comboBoxSpecialCostType As System.Windows.Forms.ComboBox
    Friend WithEvents labelSpecialCosts As System.Windows.Forms.Label
    Friend WithEvents TextSlot5 As System.Windows.Forms.TextBox
    Friend WithEvents LabelSlot12 As System.Windows.Forms.Label
    Friend WithEvents GroupSlot3 As System.Windows.Forms.GroupBox
    Friend WithEvents GridSlot2 As System.Windows.Forms.DataGridView
    Friend WithEvents ComboColumnSlot3 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents TextColumnSlot2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupSlot4 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioSlot As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSlot2 As System.Windows.Forms.RadioButton
    Friend WithEvents comboBoxCostLinesAttribute As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSlot7 As System.Windows.Forms.Label
    Friend WithEvents textBoxCostLines As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSlot12 As System.Windows.Forms.Button
    Friend WithEvents LabelSlot8 As System.Windows.Forms.Label
    Friend WithEvents LabelSlot9 As System.Windows.Forms.Label
    Friend WithEvents ComboSlot4 As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonSlot4 As System.Windows.Forms.Button
    Friend WithEvents FourthSlot As System.Windows.Forms.TabPage
    Friend WithEvents groupBoxTollerance As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSlot3 As System.Windows.Forms.Label
    Friend WithEvents LabelSlot4 As System.Windows.Forms.Label
    Friend WithEvents ButtonSlot9 As System.Windows.Forms.Button
    Friend WithEvents comboBoxDefaultNetwork As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBoxNetworks As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSlot5 As System.Windows.Forms.Label
    Friend WithEvents LabelSlot6 As System.Windows.Forms.Label
    Friend WithEvents TextSlot2 As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSlot10 As System.Windows.Forms.Button
    Friend WithEvents ButtonSlot5 As System.Windows.Forms.Button
    Friend WithEvents FifthSlot As System.Windows.Forms.TabPage
    Friend WithEvents groupBoxRoadNetwork As System.Windows.Forms.GroupBox
    Friend WithEvents buttonRoadngApply As System.Windows.Forms.Button
    Friend WithEvents GroupSlot5 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSlot15 As System.Windows.Forms.Button
    Friend WithEvents buttonBrowseOutputPath As System.Windows.Forms.Button
    Friend WithEvents groupRadioButtonsAttributeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents RadioSlot3 As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonRoads As System.Windows.Forms.RadioButton
    Friend WithEvents groupBoxRouteType As System.Windows.Forms.GroupBox
    Friend WithEvents radioButtonFastestRoute As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonShortestRoute As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonSlot6 As System.Windows.Forms.Button
    Friend WithEvents SixthSlot As System.Windows.Forms.TabPage
    Friend WithEvents ButtonSlot7 As System.Windows.Forms.Button
    Friend WithEvents SeventhSlot As System.Windows.Forms.TabPage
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
    Friend WithEvents ButtonSlot8 As System.Windows.Forms.Button

End Class
