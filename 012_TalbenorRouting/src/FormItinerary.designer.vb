Partial Class FormItinerary
	Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormItinerary))
		Me.WizardControl = New AeroWizard.WizardControl()
		Me.PageRoute = New AeroWizard.WizardPage()
		Me.CheckBoxContinueToNextLeg = New System.Windows.Forms.CheckBox()
		Me.tabControlStart = New System.Windows.Forms.TabControl()
		Me.tabPageExpressions = New System.Windows.Forms.TabPage()
		Me.textBoxStartAddress = New System.Windows.Forms.TextBox()
		Me.buttonFindStartAddress = New System.Windows.Forms.Button()
		Me.labelStartAddresses = New System.Windows.Forms.Label()
		Me.labelCandidateStartAddress = New System.Windows.Forms.Label()
		Me.comboSpatialFilter = New System.Windows.Forms.ComboBox()
		Me.treeExpressions = New System.Windows.Forms.TreeView()
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits = New System.Windows.Forms.CheckBox()
		Me.textBoxStartNearestTenUnits = New System.Windows.Forms.TextBox()
		Me.labelStartNearestTenUnits = New System.Windows.Forms.Label()
		Me.tabPageOsrm = New System.Windows.Forms.TabPage()
		Me.listBoxOsrm = New System.Windows.Forms.ListBox()
		Me.tabPageValhalla = New System.Windows.Forms.TabPage()
		Me.listBoxValhalla = New System.Windows.Forms.ListBox()
		Me.WizardPageStops = New AeroWizard.WizardPage()
		Me.CheckBoxContinueToNextStop = New System.Windows.Forms.CheckBox()
		Me.GroupBoxStop = New System.Windows.Forms.GroupBox()
		Me.ExportButton = New System.Windows.Forms.Button()
		Me.OverlayNameTextBox = New System.Windows.Forms.TextBox()
		Me.labelCandidateWaypointAddress = New System.Windows.Forms.Label()
		Me.comboWaypointAddresses = New System.Windows.Forms.ComboBox()
		Me.radioButtonWaypointNearbyAddress = New System.Windows.Forms.RadioButton()
		Me.radioButtonWaypointBusinessName = New System.Windows.Forms.RadioButton()
		Me.GroupBoxWaypointExclude = New System.Windows.Forms.GroupBox()
		Me.buttonExcludeAddress = New System.Windows.Forms.Button()
		Me.radioButtonExcludeAddress = New System.Windows.Forms.RadioButton()
		Me.labelExcludeAddress = New System.Windows.Forms.Label()
		Me.textBoxWaypointExcludeAddress = New System.Windows.Forms.TextBox()
		Me.radioButtonExcludeBusinessName = New System.Windows.Forms.RadioButton()
		Me.radioButtonWaypointAddress = New System.Windows.Forms.RadioButton()
		Me.radioButtonExculdeWaypointNearbyAddress = New System.Windows.Forms.RadioButton()
		Me.WizardPageEnd = New AeroWizard.WizardPage()
		Me.checkBoxTrackTaskByDriver = New System.Windows.Forms.CheckBox()
		Me.buttonStopsUp = New System.Windows.Forms.Button()
		Me.buttonStopsDown = New System.Windows.Forms.Button()
		Me.buttonRemoveStop = New System.Windows.Forms.Button()
		Me.labelAddStop = New System.Windows.Forms.Label()
		Me.labelChangeStopsOrder = New System.Windows.Forms.Label()
		Me.labelStops = New System.Windows.Forms.Label()
		Me.buttonAddStop = New System.Windows.Forms.Label()
		Me.buttonEditStop = New System.Windows.Forms.Button()
		Me.buttonRemove = New System.Windows.Forms.Button()
		Me.buttonNewStop = New System.Windows.Forms.Button()
		Me.dataGridViewStops = New System.Windows.Forms.DataGridView()
		Me.dataGridViewTextBoxColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.dataGridViewTextBoxColumnAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.dataGridViewTextBoxColumnSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.dataGridViewTextBoxColumnWorldLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.WizardPageStyle = New AeroWizard.WizardPage()
		Me.GroupBoxDirectionAndMapStyle = New System.Windows.Forms.GroupBox()
		Me.LabelInstructionStyle = New System.Windows.Forms.Label()
		Me.LabelItineraryFooterValue = New System.Windows.Forms.Label()
		Me.LabelItineraryHeaderValue = New System.Windows.Forms.Label()
		Me.LabelItineraryFooter = New System.Windows.Forms.Label()
		Me.buttonEditInstructionStyle = New System.Windows.Forms.Button()
		Me.LabelItinieraryHeader = New System.Windows.Forms.Label()
		Me.LabelLogo = New System.Windows.Forms.Label()
		Me.buttonEditItineraryFooter = New System.Windows.Forms.Button()
		Me.LabelLocatorStyle = New System.Windows.Forms.Label()
		Me.labelDirectionsLanguage = New System.Windows.Forms.Label()
		Me.HeaderLabel = New System.Windows.Forms.Label()
		Me.OptionAllCheck = New System.Windows.Forms.CheckBox()
		Me.ReverseOrderCheck = New System.Windows.Forms.CheckBox()
		Me.CaptionLabel = New System.Windows.Forms.Label()
		Me.BrowseButton = New System.Windows.Forms.Button()
		Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
		Me.ShortestRouteCheck = New System.Windows.Forms.CheckBox()
		Me.AvoidTollsCheck = New System.Windows.Forms.CheckBox()
		Me.DistanceLabel = New System.Windows.Forms.Label()
		Me.TimeBasedCheck = New System.Windows.Forms.CheckBox()
		CType(Me.WizardControl, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PageRoute.SuspendLayout()
		Me.tabControlStart.SuspendLayout()
		Me.tabPageExpressions.SuspendLayout()
		Me.tabPageOsrm.SuspendLayout()
		Me.tabPageValhalla.SuspendLayout()
		Me.WizardPageStops.SuspendLayout()
		Me.GroupBoxStop.SuspendLayout()
		Me.GroupBoxWaypointExclude.SuspendLayout()
		Me.WizardPageEnd.SuspendLayout()
		CType(Me.dataGridViewStops, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.WizardPageStyle.SuspendLayout()
		Me.GroupBoxDirectionAndMapStyle.SuspendLayout()
		Me.SuspendLayout()
		'
		'WizardControl
		'
		Me.WizardControl.Location = New System.Drawing.Point(0, 0)
		Me.WizardControl.Name = "WizardControl"
		Me.WizardControl.Pages.Add(Me.PageRoute)
		Me.WizardControl.Pages.Add(Me.WizardPageStops)
		Me.WizardControl.Pages.Add(Me.WizardPageEnd)
		Me.WizardControl.Pages.Add(Me.WizardPageStyle)
		Me.WizardControl.Size = New System.Drawing.Size(417, 574)
		Me.WizardControl.TabIndex = 0
		Me.WizardControl.Title = "Create Itinerary"
		Me.WizardControl.TitleIcon = CType(resources.GetObject("WizardControl.TitleIcon"), System.Drawing.Icon)
		'
		'PageRoute
		'
		Me.PageRoute.Controls.Add(Me.CheckBoxContinueToNextLeg)
		Me.PageRoute.Controls.Add(Me.tabControlStart)
		Me.PageRoute.Name = "PageRoute"
		Me.PageRoute.Size = New System.Drawing.Size(370, 420)
		Me.PageRoute.TabIndex = 0
		Me.PageRoute.Text = "Set Itinerary Start"
		'
		'CheckBoxContinueToNextLeg
		'
		Me.CheckBoxContinueToNextLeg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CheckBoxContinueToNextLeg.AutoSize = True
		Me.CheckBoxContinueToNextLeg.Location = New System.Drawing.Point(277, 401)
		Me.CheckBoxContinueToNextLeg.Name = "CheckBoxContinueToNextLeg"
		Me.CheckBoxContinueToNextLeg.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.CheckBoxContinueToNextLeg.Size = New System.Drawing.Size(90, 19)
		Me.CheckBoxContinueToNextLeg.TabIndex = 59
		Me.CheckBoxContinueToNextLeg.Text = "Next Stop"
		Me.CheckBoxContinueToNextLeg.UseVisualStyleBackColor = True
		'
		'tabControlStart
		'
		Me.tabControlStart.Controls.Add(Me.tabPageExpressions)
		Me.tabControlStart.Controls.Add(Me.tabPageOsrm)
		Me.tabControlStart.Controls.Add(Me.tabPageValhalla)
		Me.tabControlStart.Location = New System.Drawing.Point(12, 12)
		Me.tabControlStart.Name = "tabControlStart"
		Me.tabControlStart.SelectedIndex = 0
		Me.tabControlStart.Size = New System.Drawing.Size(355, 350)
		Me.tabControlStart.TabIndex = 58
		'
		'tabPageExpressions
		'
		Me.tabPageExpressions.Controls.Add(Me.textBoxStartAddress)
		Me.tabPageExpressions.Controls.Add(Me.buttonFindStartAddress)
		Me.tabPageExpressions.Controls.Add(Me.labelStartAddresses)
		Me.tabPageExpressions.Controls.Add(Me.labelCandidateStartAddress)
		Me.tabPageExpressions.Controls.Add(Me.comboSpatialFilter)
		Me.tabPageExpressions.Controls.Add(Me.treeExpressions)
		Me.tabPageExpressions.Controls.Add(Me.checkBoxExcludeStartGeocodeToNearestTenUnits)
		Me.tabPageExpressions.Controls.Add(Me.textBoxStartNearestTenUnits)
		Me.tabPageExpressions.Controls.Add(Me.labelStartNearestTenUnits)
		Me.tabPageExpressions.Location = New System.Drawing.Point(4, 24)
		Me.tabPageExpressions.Name = "tabPageExpressions"
		Me.tabPageExpressions.Padding = New System.Windows.Forms.Padding(3)
		Me.tabPageExpressions.Size = New System.Drawing.Size(347, 322)
		Me.tabPageExpressions.TabIndex = 0
		Me.tabPageExpressions.Tag = "SIS"
		Me.tabPageExpressions.Text = "ItineraryStartText"
		Me.tabPageExpressions.UseVisualStyleBackColor = True
		'
		'textBoxStartAddress
		'
		Me.textBoxStartAddress.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.textBoxStartAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.textBoxStartAddress.Location = New System.Drawing.Point(79, 268)
		Me.textBoxStartAddress.Name = "textBoxStartAddress"
		Me.textBoxStartAddress.Size = New System.Drawing.Size(227, 23)
		Me.textBoxStartAddress.TabIndex = 44
		'
		'buttonFindStartAddress
		'
		Me.buttonFindStartAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.buttonFindStartAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.buttonFindStartAddress.Location = New System.Drawing.Point(312, 267)
		Me.buttonFindStartAddress.Name = "buttonFindStartAddress"
		Me.buttonFindStartAddress.Size = New System.Drawing.Size(27, 24)
		Me.buttonFindStartAddress.TabIndex = 43
		Me.buttonFindStartAddress.Text = "2"
		Me.buttonFindStartAddress.UseVisualStyleBackColor = True
		'
		'labelStartAddresses
		'
		Me.labelStartAddresses.AutoSize = True
		Me.labelStartAddresses.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.labelStartAddresses.Location = New System.Drawing.Point(6, 271)
		Me.labelStartAddresses.Name = "labelStartAddresses"
		Me.labelStartAddresses.Size = New System.Drawing.Size(52, 15)
		Me.labelStartAddresses.TabIndex = 42
		Me.labelStartAddresses.Text = "My Place"
		'
		'labelCandidateStartAddress
		'
		Me.labelCandidateStartAddress.AutoSize = True
		Me.labelCandidateStartAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.labelCandidateStartAddress.Location = New System.Drawing.Point(6, 242)
		Me.labelCandidateStartAddress.Name = "labelCandidateStartAddress"
		Me.labelCandidateStartAddress.Size = New System.Drawing.Size(67, 15)
		Me.labelCandidateStartAddress.TabIndex = 2
		Me.labelCandidateStartAddress.Text = "Addresses"
		'
		'comboSpatialFilter
		'
		Me.comboSpatialFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.comboSpatialFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.comboSpatialFilter.FormattingEnabled = True
		Me.comboSpatialFilter.Location = New System.Drawing.Point(79, 239)
		Me.comboSpatialFilter.Name = "comboSpatialFilter"
		Me.comboSpatialFilter.Size = New System.Drawing.Size(227, 23)
		Me.comboSpatialFilter.TabIndex = 1
		'
		'treeExpressions
		'
		Me.treeExpressions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.treeExpressions.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
		Me.treeExpressions.Location = New System.Drawing.Point(6, 6)
		Me.treeExpressions.Name = "treeExpressions"
		Me.treeExpressions.Size = New System.Drawing.Size(333, 225)
		Me.treeExpressions.TabIndex = 0
		'
		'checkBoxExcludeStartGeocodeToNearestTenUnits
		'
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.AutoSize = True
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.Location = New System.Drawing.Point(149, 298)
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.Name = "checkBoxExcludeStartGeocodeToNearestTenUnits"
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.Size = New System.Drawing.Size(82, 19)
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.TabIndex = 1
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.Text = "Exclude to"
		Me.checkBoxExcludeStartGeocodeToNearestTenUnits.UseVisualStyleBackColor = True
		'
		'textBoxStartNearestTenUnits
		'
		Me.textBoxStartNearestTenUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.textBoxStartNearestTenUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.textBoxStartNearestTenUnits.Location = New System.Drawing.Point(79, 297)
		Me.textBoxStartNearestTenUnits.Name = "textBoxStartNearestTenUnits"
		Me.textBoxStartNearestTenUnits.Size = New System.Drawing.Size(51, 20)
		Me.textBoxStartNearestTenUnits.TabIndex = 40
		'
		'labelStartNearestTenUnits
		'
		Me.labelStartNearestTenUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.labelStartNearestTenUnits.AutoSize = True
		Me.labelStartNearestTenUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
		Me.labelStartNearestTenUnits.Location = New System.Drawing.Point(6, 298)
		Me.labelStartNearestTenUnits.Name = "labelStartNearestTenUnits"
		Me.labelStartNearestTenUnits.Size = New System.Drawing.Size(55, 15)
		Me.labelStartNearestTenUnits.TabIndex = 38
		Me.labelStartNearestTenUnits.Text = "Within +/-"
		'
		'tabPageOsrm
		'
		Me.tabPageOsrm.Controls.Add(Me.listBoxOsrm)
		Me.tabPageOsrm.Location = New System.Drawing.Point(4, 24)
		Me.tabPageOsrm.Name = "tabPageOsrm"
		Me.tabPageOsrm.Padding = New System.Windows.Forms.Padding(3)
		Me.tabPageOsrm.Size = New System.Drawing.Size(347, 322)
		Me.tabPageOsrm.TabIndex = 1
		Me.tabPageOsrm.Tag = "OSRM"
		Me.tabPageOsrm.Text = "ItineraryStartSelectNearby"
		Me.tabPageOsrm.UseVisualStyleBackColor = True
		'
		'listBoxOsrm
		'
		Me.listBoxOsrm.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.listBoxOsrm.FormattingEnabled = True
		Me.listBoxOsrm.ItemHeight = 15
		Me.listBoxOsrm.Location = New System.Drawing.Point(6, 6)
		Me.listBoxOsrm.Name = "lbOsrmExpression"
		Me.listBoxOsrm.Size = New System.Drawing.Size(314, 274)
		Me.listBoxOsrm.TabIndex = 1
		'
		'tabPageValhalla
		'
		Me.tabPageValhalla.Controls.Add(Me.listBoxValhalla)
		Me.tabPageValhalla.Location = New System.Drawing.Point(4, 24)
		Me.tabPageValhalla.Name = "tabPageValhalla"
		Me.tabPageValhalla.Padding = New System.Windows.Forms.Padding(3)
		Me.tabPageValhalla.Size = New System.Drawing.Size(347, 322)
		Me.tabPageValhalla.TabIndex = 2
		Me.tabPageValhalla.Tag = "VALHALLA"
		Me.tabPageValhalla.Text = "Select Business Name"
		Me.tabPageValhalla.UseVisualStyleBackColor = True
		'
		'listBoxValhalla
		'
		Me.listBoxValhalla.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.listBoxValhalla.FormattingEnabled = True
		Me.listBoxValhalla.ItemHeight = 15
		Me.listBoxValhalla.Location = New System.Drawing.Point(6, 6)
		Me.listBoxValhalla.Name = "lbValhallaExpression"
		Me.listBoxValhalla.Size = New System.Drawing.Size(314, 289)
		Me.listBoxValhalla.TabIndex = 1
		'
		'WizardPageStops
		'
		Me.WizardPageStops.Controls.Add(Me.CheckBoxContinueToNextStop)
		Me.WizardPageStops.Controls.Add(Me.GroupBoxStop)
		Me.WizardPageStops.Controls.Add(Me.GroupBoxWaypointExclude)
		Me.WizardPageStops.Name = ResourceStrings.fb(480918506)
		Me.WizardPageStops.Size = New System.Drawing.Size(370, 420)
		Me.WizardPageStops.TabIndex = 1
		Me.WizardPageStops.Text = "Set Itinerary Stops"
		'
		'CheckBoxContinueToNextStop
		'
		Me.CheckBoxContinueToNextStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CheckBoxContinueToNextStop.AutoSize = True
		Me.CheckBoxContinueToNextStop.Location = New System.Drawing.Point(277, 397)
		Me.CheckBoxContinueToNextStop.Name = "CheckBoxContinueToNextStop"
		Me.CheckBoxContinueToNextStop.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.CheckBoxContinueToNextStop.Size = New System.Drawing.Size(90, 19)
		Me.CheckBoxContinueToNextStop.TabIndex = 39
		Me.CheckBoxContinueToNextStop.Text = "Next Stop"
		Me.CheckBoxContinueToNextStop.UseVisualStyleBackColor = True
		'
		'GroupBoxStop
		'
		Me.GroupBoxStop.Controls.Add(Me.ExportButton)
		Me.GroupBoxStop.Controls.Add(Me.OverlayNameTextBox)
		Me.GroupBoxStop.Controls.Add(Me.labelCandidateWaypointAddress)
		Me.GroupBoxStop.Controls.Add(Me.comboWaypointAddresses)
		Me.GroupBoxStop.Controls.Add(Me.radioButtonWaypointNearbyAddress)
		Me.GroupBoxStop.Controls.Add(Me.radioButtonWaypointBusinessName)
		Me.GroupBoxStop.Location = New System.Drawing.Point(3, 131)
		Me.GroupBoxStop.Name = "GroupBoxStop"
		Me.GroupBoxStop.Size = New System.Drawing.Size(327, 106)
		Me.GroupBoxStop.TabIndex = 35
		Me.GroupBoxStop.TabStop = False
		Me.GroupBoxStop.Text = "Itinerary Stop"
		'
		'ExportButton
		'
		Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ExportButton.Location = New System.Drawing.Point(294, 45)
		Me.ExportButton.Name = "buttonFindWaypointAddress"
		Me.ExportButton.Size = New System.Drawing.Size(27, 24)
		Me.ExportButton.TabIndex = 6
		Me.ExportButton.Text = "2"
		Me.ExportButton.UseVisualStyleBackColor = True
		'
		'OverlayNameTextBox
		'
		Me.OverlayNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.OverlayNameTextBox.Location = New System.Drawing.Point(164, 47)
		Me.OverlayNameTextBox.Name = "textBoxWaypointAddress"
		Me.OverlayNameTextBox.Size = New System.Drawing.Size(124, 23)
		Me.OverlayNameTextBox.TabIndex = 5
		'
		'labelCandidateWaypointAddress
		'
		Me.labelCandidateWaypointAddress.AutoSize = True
		Me.labelCandidateWaypointAddress.Enabled = False
		Me.labelCandidateWaypointAddress.Location = New System.Drawing.Point(85, 77)
		Me.labelCandidateWaypointAddress.Name = "labelCandidateWaypointAddress"
		Me.labelCandidateWaypointAddress.Size = New System.Drawing.Size(73, 15)
		Me.labelCandidateWaypointAddress.TabIndex = 4
		Me.labelCandidateWaypointAddress.Text = "Address List"
		'
		'comboWaypointAddresses
		'
		Me.comboWaypointAddresses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.comboWaypointAddresses.Enabled = False
		Me.comboWaypointAddresses.FormattingEnabled = True
		Me.comboWaypointAddresses.Location = New System.Drawing.Point(164, 74)
		Me.comboWaypointAddresses.Name = "comboWaypointAddresses"
		Me.comboWaypointAddresses.Size = New System.Drawing.Size(157, 23)
		Me.comboWaypointAddresses.TabIndex = 3
		'
		'radioButtonWaypointNearbyAddress
		'
		Me.radioButtonWaypointNearbyAddress.AutoSize = True
		Me.radioButtonWaypointNearbyAddress.Location = New System.Drawing.Point(21, 48)
		Me.radioButtonWaypointNearbyAddress.Name = "radioButtonWaypointNearbyAddress"
		Me.radioButtonWaypointNearbyAddress.Size = New System.Drawing.Size(136, 19)
		Me.radioButtonWaypointNearbyAddress.TabIndex = 1
		Me.radioButtonWaypointNearbyAddress.TabStop = True
		Me.radioButtonWaypointNearbyAddress.Text = "Address Nearby To"
		Me.radioButtonWaypointNearbyAddress.UseVisualStyleBackColor = True
		'
		'radioButtonWaypointBusinessName
		'
		Me.radioButtonWaypointBusinessName.AutoSize = True
		Me.radioButtonWaypointBusinessName.Location = New System.Drawing.Point(21, 23)
		Me.radioButtonWaypointBusinessName.Name = "radioButtonWaypointBusinessName"
		Me.radioButtonWaypointBusinessName.Size = New System.Drawing.Size(146, 19)
		Me.radioButtonWaypointBusinessName.TabIndex = 0
		Me.radioButtonWaypointBusinessName.TabStop = True
		Me.radioButtonWaypointBusinessName.Text = "Business Name To"
		Me.radioButtonWaypointBusinessName.UseVisualStyleBackColor = True
		'
		'GroupBoxWaypointExclude
		'
		Me.GroupBoxWaypointExclude.Controls.Add(Me.buttonExcludeAddress)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.radioButtonExcludeAddress)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.labelExcludeAddress)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.textBoxWaypointExcludeAddress)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.radioButtonExcludeBusinessName)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.radioButtonWaypointAddress)
		Me.GroupBoxWaypointExclude.Controls.Add(Me.radioButtonExculdeWaypointNearbyAddress)
		Me.GroupBoxWaypointExclude.Location = New System.Drawing.Point(3, 3)
		Me.GroupBoxWaypointExclude.Name = "GroupBoxWaypointExclude"
		Me.GroupBoxWaypointExclude.Size = New System.Drawing.Size(327, 123)
		Me.GroupBoxWaypointExclude.TabIndex = 34
		Me.GroupBoxWaypointExclude.TabStop = False
		Me.GroupBoxWaypointExclude.Text = "Exclude"
		'
		'buttonExcludeAddress
		'
		Me.buttonExcludeAddress.Enabled = False
		Me.buttonExcludeAddress.Image = IconResources.pin_8
		Me.buttonExcludeAddress.Location = New System.Drawing.Point(164, 71)
		Me.buttonExcludeAddress.Name = "buttonExcludeAddress"
		Me.buttonExcludeAddress.Size = New System.Drawing.Size(21, 21)
		Me.buttonExcludeAddress.TabIndex = 6
		Me.buttonExcludeAddress.UseVisualStyleBackColor = True
		'
		'radioButtonExcludeAddress
		'
		Me.radioButtonExcludeAddress.AutoSize = True
		Me.radioButtonExcludeAddress.Location = New System.Drawing.Point(21, 97)
		Me.radioButtonExcludeAddress.Name = "radioButtonExcludeAddress"
		Me.radioButtonExcludeAddress.Size = New System.Drawing.Size(232, 19)
		Me.radioButtonExcludeAddress.TabIndex = 5
		Me.radioButtonExcludeAddress.TabStop = True
		Me.radioButtonExcludeAddress.Text = "Specific Place(not stop in Itinerary)"
		Me.radioButtonExcludeAddress.UseVisualStyleBackColor = True
		'
		'labelExcludeAddress
		'
		Me.labelExcludeAddress.AutoSize = True
		Me.labelExcludeAddress.Enabled = False
		Me.labelExcludeAddress.Location = New System.Drawing.Point(191, 74)
		Me.labelExcludeAddress.Name = "labelExcludeAddress"
		Me.labelExcludeAddress.Size = New System.Drawing.Size(123, 15)
		Me.labelExcludeAddress.TabIndex = 4
		Me.labelExcludeAddress.Text = "Selected from Nearby"
		'
		'textBoxWaypointExcludeAddress
		'
		Me.textBoxWaypointExcludeAddress.Enabled = False
		Me.textBoxWaypointExcludeAddress.Location = New System.Drawing.Point(164, 46)
		Me.textBoxWaypointExcludeAddress.Name = "textBoxWaypointExcludeAddress"
		Me.textBoxWaypointExcludeAddress.Size = New System.Drawing.Size(157, 23)
		Me.textBoxWaypointExcludeAddress.TabIndex = 3
		'
		'radioButtonExcludeBusinessName
		'
		Me.radioButtonExcludeBusinessName.AutoSize = True
		Me.radioButtonExcludeBusinessName.Location = New System.Drawing.Point(21, 72)
		Me.radioButtonExcludeBusinessName.Name = "radioButtonExcludeBusinessName"
		Me.radioButtonExcludeBusinessName.Size = New System.Drawing.Size(95, 19)
		Me.radioButtonExcludeBusinessName.TabIndex = 2
		Me.radioButtonExcludeBusinessName.TabStop = True
		Me.radioButtonExcludeBusinessName.Text = "Business Is"
		Me.radioButtonExcludeBusinessName.UseVisualStyleBackColor = True
		'
		'radioButtonWaypointAddress
		'
		Me.radioButtonWaypointAddress.AutoSize = True
		Me.radioButtonWaypointAddress.Location = New System.Drawing.Point(21, 47)
		Me.radioButtonWaypointAddress.Name = "radioButtonWaypointAddress"
		Me.radioButtonWaypointAddress.Size = New System.Drawing.Size(117, 19)
		Me.radioButtonWaypointAddress.TabIndex = 1
		Me.radioButtonWaypointAddress.TabStop = True
		Me.radioButtonWaypointAddress.Text = "Place Is Nearby"
		Me.radioButtonWaypointAddress.UseVisualStyleBackColor = True
		'
		'radioButtonExculdeWaypointNearbyAddress
		'
		Me.radioButtonExculdeWaypointNearbyAddress.AutoSize = True
		Me.radioButtonExculdeWaypointNearbyAddress.Location = New System.Drawing.Point(21, 22)
		Me.radioButtonExculdeWaypointNearbyAddress.Name = "radioButtonExculdeWaypointNearbyAddress"
		Me.radioButtonExculdeWaypointNearbyAddress.Size = New System.Drawing.Size(117, 19)
		Me.radioButtonExculdeWaypointNearbyAddress.TabIndex = 0
		Me.radioButtonExculdeWaypointNearbyAddress.TabStop = True
		Me.radioButtonExculdeWaypointNearbyAddress.Text = "Address Nearby"
		Me.radioButtonExculdeWaypointNearbyAddress.UseVisualStyleBackColor = True
		'
		'WizardPageEnd
		'
		Me.WizardPageEnd.Controls.Add(Me.checkBoxTrackTaskByDriver)
		Me.WizardPageEnd.Controls.Add(Me.buttonStopsUp)
		Me.WizardPageEnd.Controls.Add(Me.buttonStopsDown)
		Me.WizardPageEnd.Controls.Add(Me.buttonRemoveStop)
		Me.WizardPageEnd.Controls.Add(Me.labelAddStop)
		Me.WizardPageEnd.Controls.Add(Me.labelChangeStopsOrder)
		Me.WizardPageEnd.Controls.Add(Me.labelStops)
		Me.WizardPageEnd.Controls.Add(Me.buttonAddStop)
		Me.WizardPageEnd.Controls.Add(Me.buttonEditStop)
		Me.WizardPageEnd.Controls.Add(Me.buttonRemove)
		Me.WizardPageEnd.Controls.Add(Me.buttonNewStop)
		Me.WizardPageEnd.Controls.Add(Me.dataGridViewStops)
		Me.WizardPageEnd.Name = ResourceStrings.fb(480919191)
		Me.WizardPageEnd.Size = New System.Drawing.Size(370, 420)
		Me.WizardPageEnd.TabIndex = 2
		Me.WizardPageEnd.Text = "Set Itinerary End"
		'
		'checkBoxTrackTaskByDriver
		'
		Me.checkBoxTrackTaskByDriver.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.checkBoxTrackTaskByDriver.AutoSize = True
		Me.checkBoxTrackTaskByDriver.Location = New System.Drawing.Point(277, 397)
		Me.checkBoxTrackTaskByDriver.Name = "checkBoxTrackTaskByDriver"
		Me.checkBoxTrackTaskByDriver.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.checkBoxTrackTaskByDriver.Size = New System.Drawing.Size(90, 19)
		Me.checkBoxTrackTaskByDriver.TabIndex = 38
		Me.checkBoxTrackTaskByDriver.Text = "Next Stop"
		Me.checkBoxTrackTaskByDriver.UseVisualStyleBackColor = True
		'
		'buttonStopsUp
		'
		Me.buttonStopsUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.buttonStopsUp.Location = New System.Drawing.Point(184, 327)
		Me.buttonStopsUp.Name = "buttonStopsUp"
		Me.buttonStopsUp.Size = New System.Drawing.Size(151, 26)
		Me.buttonStopsUp.TabIndex = 21
		Me.buttonStopsUp.Text = "Up"
		Me.buttonStopsUp.UseVisualStyleBackColor = True
		Me.buttonStopsUp.Visible = False
		'
		'buttonStopsDown
		'
		Me.buttonStopsDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.buttonStopsDown.Location = New System.Drawing.Point(184, 295)
		Me.buttonStopsDown.Name = "buttonStopsDown"
		Me.buttonStopsDown.Size = New System.Drawing.Size(151, 26)
		Me.buttonStopsDown.TabIndex = 20
		Me.buttonStopsDown.Text = "Down"
		Me.buttonStopsDown.UseVisualStyleBackColor = True
		Me.buttonStopsDown.Visible = False
		'
		'buttonRemoveStop
		'
		Me.buttonRemoveStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.buttonRemoveStop.Image = IconResources.BinClosed
		Me.buttonRemoveStop.Location = New System.Drawing.Point(341, 295)
		Me.buttonRemoveStop.Name = "buttonRemoveStop"
		Me.buttonRemoveStop.Size = New System.Drawing.Size(26, 26)
		Me.buttonRemoveStop.TabIndex = 19
		Me.buttonRemoveStop.UseVisualStyleBackColor = True
		'
		'labelAddStop
		'
		Me.labelAddStop.AutoSize = True
		Me.labelAddStop.Location = New System.Drawing.Point(43, 2)
		Me.labelAddStop.Name = "labelAddStop"
		Me.labelAddStop.Size = New System.Drawing.Size(52, 15)
		Me.labelAddStop.TabIndex = 18
		Me.labelAddStop.Text = "Add Stop"
		'
		'labelChangeStopsOrder
		'
		Me.labelChangeStopsOrder.AutoSize = True
		Me.labelChangeStopsOrder.Location = New System.Drawing.Point(3, 2)
		Me.labelChangeStopsOrder.Name = "labelChangeStopsOrder"
		Me.labelChangeStopsOrder.Size = New System.Drawing.Size(34, 15)
		Me.labelChangeStopsOrder.TabIndex = 17
		Me.labelChangeStopsOrder.Text = "Order"
		'
		'labelStops
		'
		Me.labelStops.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.labelStops.Location = New System.Drawing.Point(50, 356)
		Me.labelStops.Name = "labelStops"
		Me.labelStops.Size = New System.Drawing.Size(305, 38)
		Me.labelStops.TabIndex = 16
		Me.labelStops.Text = "No stops are assigned yet. Use the menu to add or remove stops on the route."
		Me.labelStops.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'buttonAddStop
		'
		Me.buttonAddStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.buttonAddStop.Location = New System.Drawing.Point(8, 358)
		Me.buttonAddStop.Name = "buttonAddStop"
		Me.buttonAddStop.Size = New System.Drawing.Size(36, 36)
		Me.buttonAddStop.TabIndex = 15
		'
		'buttonEditStop
		'
		Me.buttonEditStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.buttonEditStop.Enabled = False
		Me.buttonEditStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.buttonEditStop.Location = New System.Drawing.Point(61, 294)
		Me.buttonEditStop.Name = "buttonEditStop"
		Me.buttonEditStop.Size = New System.Drawing.Size(23, 23)
		Me.buttonEditStop.TabIndex = 14
		Me.buttonEditStop.Text = "2"
		Me.buttonEditStop.UseVisualStyleBackColor = True
		'
		'buttonRemove
		'
		Me.buttonRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.buttonRemove.Enabled = False
		Me.buttonRemove.Location = New System.Drawing.Point(32, 294)
		Me.buttonRemove.Name = "buttonRemove"
		Me.buttonRemove.Size = New System.Drawing.Size(23, 23)
		Me.buttonRemove.TabIndex = 13
		Me.buttonRemove.Text = "1"
		Me.buttonRemove.UseVisualStyleBackColor = True
		'
		'buttonNewStop
		'
		Me.buttonNewStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.buttonNewStop.Enabled = False
		Me.buttonNewStop.Location = New System.Drawing.Point(3, 294)
		Me.buttonNewStop.Name = ResourceStrings.fb(480903299)
		Me.buttonNewStop.Size = New System.Drawing.Size(23, 23)
		Me.buttonNewStop.TabIndex = 12
		Me.buttonNewStop.Text = ResourceStrings.fb(480903322)
		Me.buttonNewStop.UseVisualStyleBackColor = True
		'
		'dataGridViewStops
		'
		Me.dataGridViewStops.AllowUserToAddRows = False
		Me.dataGridViewStops.AllowUserToDeleteRows = False
		Me.dataGridViewStops.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dataGridViewStops.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dataGridViewStops.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dataGridViewTextBoxColumnName, Me.dataGridViewTextBoxColumnAddress, Me.dataGridViewTextBoxColumnSource, Me.dataGridViewTextBoxColumnWorldLocation})
		Me.dataGridViewStops.Location = New System.Drawing.Point(1, 26)
		Me.dataGridViewStops.MultiSelect = False
		Me.dataGridViewStops.Name = "dataGridViewStops"
		Me.dataGridViewStops.RowHeadersVisible = False
		Me.dataGridViewStops.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dataGridViewStops.Size = New System.Drawing.Size(366, 263)
		Me.dataGridViewStops.TabIndex = 11
		'
		'dataGridViewTextBoxColumnName
		'
		Me.dataGridViewTextBoxColumnName.HeaderText = "Stop Name"
		Me.dataGridViewTextBoxColumnName.Name = ResourceStrings.fb(480903371)
		Me.dataGridViewTextBoxColumnName.ReadOnly = True
		'
		'dataGridViewTextBoxColumnAddress
		'
		Me.dataGridViewTextBoxColumnAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.dataGridViewTextBoxColumnAddress.HeaderText = "Address"
		Me.dataGridViewTextBoxColumnAddress.Name = ResourceStrings.fb(480903208)
		Me.dataGridViewTextBoxColumnAddress.ReadOnly = True
		'
		'dataGridViewTextBoxColumnSource
		'
		Me.dataGridViewTextBoxColumnSource.HeaderText = "Source"
		Me.dataGridViewTextBoxColumnSource.Name = ResourceStrings.fb(480903182)
		Me.dataGridViewTextBoxColumnSource.ReadOnly = True
		Me.dataGridViewTextBoxColumnSource.Visible = False
		'
		'dataGridViewTextBoxColumnWorldLocation
		'
		Me.dataGridViewTextBoxColumnWorldLocation.HeaderText = "WorldLocation"
		Me.dataGridViewTextBoxColumnWorldLocation.Name = ResourceStrings.fb(480903274)
		Me.dataGridViewTextBoxColumnWorldLocation.ReadOnly = True
		Me.dataGridViewTextBoxColumnWorldLocation.Visible = False
		'
		'WizardPageStyle
		'
		Me.WizardPageStyle.Controls.Add(Me.GroupBoxDirectionAndMapStyle)
		Me.WizardPageStyle.Controls.Add(Me.OptionAllCheck)
		Me.WizardPageStyle.Controls.Add(Me.ReverseOrderCheck)
		Me.WizardPageStyle.Controls.Add(Me.CaptionLabel)
		Me.WizardPageStyle.Controls.Add(Me.BrowseButton)
		Me.WizardPageStyle.Controls.Add(Me.DescriptionTextBox)
		Me.WizardPageStyle.Controls.Add(Me.ShortestRouteCheck)
		Me.WizardPageStyle.Controls.Add(Me.AvoidTollsCheck)
		Me.WizardPageStyle.Controls.Add(Me.DistanceLabel)
		Me.WizardPageStyle.Controls.Add(Me.TimeBasedCheck)
		Me.WizardPageStyle.Name = ResourceStrings.fb(480903287)
		Me.WizardPageStyle.Size = New System.Drawing.Size(370, 420)
		Me.WizardPageStyle.TabIndex = 3
		Me.WizardPageStyle.Text = "Set Directions and Map Style"
		'
		'GroupBoxDirectionAndMapStyle
		'
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelInstructionStyle)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelItineraryFooterValue)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelItineraryHeaderValue)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelItineraryFooter)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.buttonEditInstructionStyle)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelItinieraryHeader)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelLogo)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.buttonEditItineraryFooter)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.LabelLocatorStyle)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.labelDirectionsLanguage)
		Me.GroupBoxDirectionAndMapStyle.Controls.Add(Me.HeaderLabel)
		Me.GroupBoxDirectionAndMapStyle.Location = New System.Drawing.Point(0, 59)
		Me.GroupBoxDirectionAndMapStyle.Name = "GroupBoxDirectionAndMapStyle"
		Me.GroupBoxDirectionAndMapStyle.Size = New System.Drawing.Size(367, 136)
		Me.GroupBoxDirectionAndMapStyle.TabIndex = 49
		Me.GroupBoxDirectionAndMapStyle.TabStop = False
		Me.GroupBoxDirectionAndMapStyle.Text = "Itinerary Content"
		'
		'LabelInstructionStyle
		'
		Me.LabelInstructionStyle.Location = New System.Drawing.Point(240, 118)
		Me.LabelInstructionStyle.Name = "LabelInstructionStyle"
		Me.LabelInstructionStyle.Size = New System.Drawing.Size(121, 18)
		Me.LabelInstructionStyle.TabIndex = 18
		Me.LabelInstructionStyle.Text = "Instuction Style"
		Me.LabelInstructionStyle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'LabelItineraryFooterValue
		'
		Me.LabelItineraryFooterValue.AutoSize = True
		Me.LabelItineraryFooterValue.Location = New System.Drawing.Point(145, 111)
		Me.LabelItineraryFooterValue.Name = ResourceStrings.fb(480903669)
		Me.LabelItineraryFooterValue.Size = New System.Drawing.Size(17, 15)
		Me.LabelItineraryFooterValue.TabIndex = 17
		Me.LabelItineraryFooterValue.Text = ResourceStrings.fb(480903637)
		Me.LabelItineraryFooterValue.Visible = False
		'
		'LabelItineraryHeaderValue
		'
		Me.LabelItineraryHeaderValue.AutoSize = True
		Me.LabelItineraryHeaderValue.Location = New System.Drawing.Point(145, 91)
		Me.LabelItineraryHeaderValue.Name = ResourceStrings.fb(480903458)
		Me.LabelItineraryHeaderValue.Size = New System.Drawing.Size(17, 15)
		Me.LabelItineraryHeaderValue.TabIndex = 16
		Me.LabelItineraryHeaderValue.Text = ResourceStrings.fb(480903637)
		Me.LabelItineraryHeaderValue.Visible = False
		'
		'LabelItineraryFooter
		'
		Me.LabelItineraryFooter.AutoSize = True
		Me.LabelItineraryFooter.Location = New System.Drawing.Point(59, 111)
		Me.LabelItineraryFooter.Name = "LabelItineraryFooter"
		Me.LabelItineraryFooter.Size = New System.Drawing.Size(75, 15)
		Me.LabelItineraryFooter.TabIndex = 15
		Me.LabelItineraryFooter.Text = "Itinerary Foot"
		Me.LabelItineraryFooter.Visible = False
		'
		'buttonEditInstructionStyle
		'
		Me.buttonEditInstructionStyle.Location = New System.Drawing.Point(296, 35)
		Me.buttonEditInstructionStyle.Name = "buttonEditInstructionStyle"
		Me.buttonEditInstructionStyle.Size = New System.Drawing.Size(65, 23)
		Me.buttonEditInstructionStyle.TabIndex = 8
		Me.buttonEditInstructionStyle.Text = "Edit Style"
		Me.buttonEditInstructionStyle.UseVisualStyleBackColor = True
		'
		'LabelItinieraryHeader
		'
		Me.LabelItinieraryHeader.AutoSize = True
		Me.LabelItinieraryHeader.Location = New System.Drawing.Point(59, 91)
		Me.LabelItinieraryHeader.Name = "LabelItinieraryHeader"
		Me.LabelItinieraryHeader.Size = New System.Drawing.Size(64, 15)
		Me.LabelItinieraryHeader.TabIndex = 14
		Me.LabelItinieraryHeader.Text = "Header Text"
		Me.LabelItinieraryHeader.Visible = False
		'
		'LabelLogo
		'
		Me.LabelLogo.AutoSize = True
		Me.LabelLogo.Location = New System.Drawing.Point(94, 39)
		Me.LabelLogo.Name = "LabelLogo"
		Me.LabelLogo.Size = New System.Drawing.Size(195, 15)
		Me.LabelLogo.TabIndex = 9
		Me.LabelLogo.Text = "Show General Contact Information"
		'
		'buttonEditItineraryFooter
		'
		Me.buttonEditItineraryFooter.Location = New System.Drawing.Point(298, 92)
		Me.buttonEditItineraryFooter.Name = "buttonEditItineraryFooter"
		Me.buttonEditItineraryFooter.Size = New System.Drawing.Size(65, 23)
		Me.buttonEditItineraryFooter.TabIndex = 13
		Me.buttonEditItineraryFooter.Text = "Edit Footer"
		Me.buttonEditItineraryFooter.UseVisualStyleBackColor = True
		Me.buttonEditItineraryFooter.Visible = False
		'
		'LabelLocatorStyle
		'
		Me.LabelLocatorStyle.Location = New System.Drawing.Point(56, 59)
		Me.LabelLocatorStyle.Name = "LabelLocatorStyle"
		Me.LabelLocatorStyle.Size = New System.Drawing.Size(316, 29)
		Me.LabelLocatorStyle.TabIndex = 10
		Me.LabelLocatorStyle.Text = "Show My Places"
		Me.LabelLocatorStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.LabelLocatorStyle.Visible = False
		'
		'labelDirectionsLanguage
		'
		Me.labelDirectionsLanguage.AutoSize = True
		Me.labelDirectionsLanguage.Location = New System.Drawing.Point(13, 21)
		Me.labelDirectionsLanguage.Name = "labelDirectionsLanguage"
		Me.labelDirectionsLanguage.Size = New System.Drawing.Size(112, 15)
		Me.labelDirectionsLanguage.TabIndex = 12
		Me.labelDirectionsLanguage.Text = "Directions Language"
		'
		'HeaderLabel
		'
		Me.HeaderLabel.Location = New System.Drawing.Point(14, 55)
		Me.HeaderLabel.Name = "LabelEmailItinerary"
		Me.HeaderLabel.Size = New System.Drawing.Size(36, 36)
		Me.HeaderLabel.TabIndex = 11
		Me.HeaderLabel.Visible = False
		'
		'OptionAllCheck
		'
		Me.OptionAllCheck.AutoSize = True
		Me.OptionAllCheck.Enabled = False
		Me.OptionAllCheck.Location = New System.Drawing.Point(27, 322)
		Me.OptionAllCheck.Name = "LabelMaps"
		Me.OptionAllCheck.Size = New System.Drawing.Size(120, 19)
		Me.OptionAllCheck.TabIndex = 48
		Me.OptionAllCheck.Text = "Append Map(s)"
		Me.OptionAllCheck.UseVisualStyleBackColor = True
		'
		'ReverseOrderCheck
		'
		Me.ReverseOrderCheck.AutoSize = True
		Me.ReverseOrderCheck.Location = New System.Drawing.Point(6, 23)
		Me.ReverseOrderCheck.Name = "LabelAColourImage"
		Me.ReverseOrderCheck.Size = New System.Drawing.Size(202, 19)
		Me.ReverseOrderCheck.TabIndex = 47
		Me.ReverseOrderCheck.Text = "Colour Image of Directions Links"
		Me.ReverseOrderCheck.UseVisualStyleBackColor = True
		'
		'CaptionLabel
		'
		Me.CaptionLabel.AutoSize = True
		Me.CaptionLabel.Location = New System.Drawing.Point(3, 0)
		Me.CaptionLabel.Name = "LabelLocatorInfoBox"
		Me.CaptionLabel.Size = New System.Drawing.Size(81, 15)
		Me.CaptionLabel.TabIndex = 46
		Me.CaptionLabel.Text = "Information Box"
		'
		'BrowseButton
		'
		Me.BrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.BrowseButton.Enabled = False
		Me.BrowseButton.Location = New System.Drawing.Point(298, 292)
		Me.BrowseButton.Name = "LabelDirectionContent"
		Me.BrowseButton.Size = New System.Drawing.Size(65, 23)
		Me.BrowseButton.TabIndex = 45
		Me.BrowseButton.Text = "Templates"
		Me.BrowseButton.UseVisualStyleBackColor = True
		'
		'DescriptionTextBox
		'
		Me.DescriptionTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DescriptionTextBox.Enabled = False
		Me.DescriptionTextBox.Location = New System.Drawing.Point(27, 293)
		Me.DescriptionTextBox.Name = "CheckBoxAppendMap"
		Me.DescriptionTextBox.Size = New System.Drawing.Size(262, 23)
		Me.DescriptionTextBox.TabIndex = 44
		'
		'ShortestRouteCheck
		'
		Me.ShortestRouteCheck.AutoSize = True
		Me.ShortestRouteCheck.Location = New System.Drawing.Point(6, 268)
		Me.ShortestRouteCheck.Name = "LabelMapStyle"
		Me.ShortestRouteCheck.Size = New System.Drawing.Size(133, 19)
		Me.ShortestRouteCheck.TabIndex = 43
		Me.ShortestRouteCheck.Text = "Colour Global Map"
		Me.ShortestRouteCheck.UseVisualStyleBackColor = True
		'
		'AvoidTollsCheck
		'
		Me.AvoidTollsCheck.AutoSize = True
		Me.AvoidTollsCheck.Location = New System.Drawing.Point(6, 242)
		Me.AvoidTollsCheck.Name = "buttonPrintAPerTaskInstruction"
		Me.AvoidTollsCheck.Size = New System.Drawing.Size(139, 19)
		Me.AvoidTollsCheck.TabIndex = 42
		Me.AvoidTollsCheck.Text = "Per Stop Directions"
		Me.AvoidTollsCheck.UseVisualStyleBackColor = True
		'
		'DistanceLabel
		'
		Me.DistanceLabel.AutoSize = True
		Me.DistanceLabel.Location = New System.Drawing.Point(3, 213)
		Me.DistanceLabel.Name = "LabelPrintoutType"
		Me.DistanceLabel.Size = New System.Drawing.Size(45, 15)
		Me.DistanceLabel.TabIndex = 41
		Me.DistanceLabel.Text = "Format"
		'
		'TimeBasedCheck
		'
		Me.TimeBasedCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TimeBasedCheck.AutoSize = True
		Me.TimeBasedCheck.Location = New System.Drawing.Point(277, 397)
		Me.TimeBasedCheck.Name = "LabelBusinessName"
		Me.TimeBasedCheck.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Me.TimeBasedCheck.Size = New System.Drawing.Size(90, 19)
		Me.TimeBasedCheck.TabIndex = 39
		Me.TimeBasedCheck.Text = "Next Stop"
		Me.TimeBasedCheck.UseVisualStyleBackColor = True
		'
		'FormItinerary
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(417, 574)
		Me.Controls.Add(Me.WizardControl)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "FormItinerary"
		Me.Text = "Create Itinerary"
		CType(Me.WizardControl, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PageRoute.ResumeLayout(False)
		Me.PageRoute.PerformLayout()
		Me.tabControlStart.ResumeLayout(False)
		Me.tabPageExpressions.ResumeLayout(False)
		Me.tabPageExpressions.PerformLayout()
		Me.tabPageOsrm.ResumeLayout(False)
		Me.tabPageValhalla.ResumeLayout(False)
		Me.WizardPageStops.ResumeLayout(False)
		Me.WizardPageStops.PerformLayout()
		Me.GroupBoxStop.ResumeLayout(False)
		Me.GroupBoxStop.PerformLayout()
		Me.GroupBoxWaypointExclude.ResumeLayout(False)
		Me.GroupBoxWaypointExclude.PerformLayout()
		Me.WizardPageEnd.ResumeLayout(False)
		Me.WizardPageEnd.PerformLayout()
		CType(Me.dataGridViewStops, System.ComponentModel.ISupportInitialize).EndInit()
		Me.WizardPageStyle.ResumeLayout(False)
		Me.WizardPageStyle.PerformLayout()
		Me.GroupBoxDirectionAndMapStyle.ResumeLayout(False)
		Me.GroupBoxDirectionAndMapStyle.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents WizardControl As AeroWizard.WizardControl
	Friend WithEvents PageRoute As AeroWizard.WizardPage
	Friend WithEvents CheckBoxContinueToNextLeg As System.Windows.Forms.CheckBox
	Friend WithEvents tabControlStart As System.Windows.Forms.TabControl
	Friend WithEvents tabPageExpressions As System.Windows.Forms.TabPage
	Friend WithEvents textBoxStartAddress As System.Windows.Forms.TextBox
	Friend WithEvents buttonFindStartAddress As System.Windows.Forms.Button
	Friend WithEvents labelStartAddresses As System.Windows.Forms.Label
	Friend WithEvents labelCandidateStartAddress As System.Windows.Forms.Label
	Friend WithEvents comboSpatialFilter As System.Windows.Forms.ComboBox
	Friend WithEvents treeExpressions As System.Windows.Forms.TreeView
	Friend WithEvents checkBoxExcludeStartGeocodeToNearestTenUnits As System.Windows.Forms.CheckBox
	Friend WithEvents textBoxStartNearestTenUnits As System.Windows.Forms.TextBox
	Friend WithEvents labelStartNearestTenUnits As System.Windows.Forms.Label
	Friend WithEvents tabPageOsrm As System.Windows.Forms.TabPage
	Friend WithEvents listBoxOsrm As System.Windows.Forms.ListBox
	Friend WithEvents tabPageValhalla As System.Windows.Forms.TabPage
	Friend WithEvents listBoxValhalla As System.Windows.Forms.ListBox
	Friend WithEvents WizardPageStops As AeroWizard.WizardPage
	Friend WithEvents CheckBoxContinueToNextStop As System.Windows.Forms.CheckBox
	Friend WithEvents GroupBoxStop As System.Windows.Forms.GroupBox
	Friend WithEvents labelCandidateWaypointAddress As System.Windows.Forms.Label
	Friend WithEvents comboWaypointAddresses As System.Windows.Forms.ComboBox
	Friend WithEvents radioButtonWaypointNearbyAddress As System.Windows.Forms.RadioButton
	Friend WithEvents radioButtonWaypointBusinessName As System.Windows.Forms.RadioButton
	Friend WithEvents GroupBoxWaypointExclude As System.Windows.Forms.GroupBox
	Friend WithEvents buttonExcludeAddress As System.Windows.Forms.Button
	Friend WithEvents radioButtonExcludeAddress As System.Windows.Forms.RadioButton
	Friend WithEvents labelExcludeAddress As System.Windows.Forms.Label
	Friend WithEvents textBoxWaypointExcludeAddress As System.Windows.Forms.TextBox
	Friend WithEvents radioButtonExcludeBusinessName As System.Windows.Forms.RadioButton
	Friend WithEvents radioButtonWaypointAddress As System.Windows.Forms.RadioButton
	Friend WithEvents radioButtonExculdeWaypointNearbyAddress As System.Windows.Forms.RadioButton
	Friend WithEvents WizardPageEnd As AeroWizard.WizardPage
	Friend WithEvents checkBoxTrackTaskByDriver As System.Windows.Forms.CheckBox
	Friend WithEvents buttonStopsUp As System.Windows.Forms.Button
	Friend WithEvents buttonStopsDown As System.Windows.Forms.Button
	Friend WithEvents buttonRemoveStop As System.Windows.Forms.Button
	Friend WithEvents labelAddStop As System.Windows.Forms.Label
	Friend WithEvents labelChangeStopsOrder As System.Windows.Forms.Label
	Friend WithEvents labelStops As System.Windows.Forms.Label
	Friend WithEvents buttonAddStop As System.Windows.Forms.Label
	Friend WithEvents buttonEditStop As System.Windows.Forms.Button
	Friend WithEvents buttonRemove As System.Windows.Forms.Button
	Friend WithEvents buttonNewStop As System.Windows.Forms.Button
	Friend WithEvents dataGridViewStops As System.Windows.Forms.DataGridView
	Friend WithEvents dataGridViewTextBoxColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents dataGridViewTextBoxColumnAddress As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents dataGridViewTextBoxColumnSource As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents dataGridViewTextBoxColumnWorldLocation As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents WizardPageStyle As AeroWizard.WizardPage
	Friend WithEvents GroupBoxDirectionAndMapStyle As System.Windows.Forms.GroupBox
	Friend WithEvents LabelInstructionStyle As System.Windows.Forms.Label
	Friend WithEvents LabelItineraryFooterValue As System.Windows.Forms.Label
	Friend WithEvents LabelItineraryHeaderValue As System.Windows.Forms.Label
	Friend WithEvents LabelItineraryFooter As System.Windows.Forms.Label
	Friend WithEvents buttonEditInstructionStyle As System.Windows.Forms.Button
	Friend WithEvents LabelItinieraryHeader As System.Windows.Forms.Label
	Friend WithEvents LabelLogo As System.Windows.Forms.Label
	Friend WithEvents buttonEditItineraryFooter As System.Windows.Forms.Button
	Friend WithEvents LabelLocatorStyle As System.Windows.Forms.Label
	Friend WithEvents labelDirectionsLanguage As System.Windows.Forms.Label
End Class
