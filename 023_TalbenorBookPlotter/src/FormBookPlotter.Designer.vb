Imports AeroWizard

Partial Public Class FormBookPlotter
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormBookPlotter))
        Me.WizardControl1 = New AeroWizard.WizardControl()
        Me.ExtentPage = New AeroWizard.WizardPage()
        Me.GroupBoxBackground = New System.Windows.Forms.GroupBox()
        Me.BackgroundColourLabel = New System.Windows.Forms.Label()
        Me.BackgroundColourBox = New System.Windows.Forms.NumericUpDown()
        Me.PpiBackgroundOption = New System.Windows.Forms.RadioButton()
        Me.PpiFilterItemOption = New System.Windows.Forms.RadioButton()
        Me.PpiShowAllOption = New System.Windows.Forms.RadioButton()
        Me.PpiVariableThresholdCheck = New System.Windows.Forms.CheckBox()
        Me.RestrictUserGridCheck = New System.Windows.Forms.CheckBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.PathBox = New System.Windows.Forms.TextBox()
        Me.PagePerItemOption = New System.Windows.Forms.RadioButton()
        Me.UserGridOption = New System.Windows.Forms.RadioButton()
        Me.SelectedItemsOption = New System.Windows.Forms.RadioButton()
        Me.ViewExtentOption = New System.Windows.Forms.RadioButton()
        Me.PpiLayersPage = New AeroWizard.WizardPage()
        Me.LayerItemsRadio = New System.Windows.Forms.RadioButton()
        Me.SelectedItemsRadio = New System.Windows.Forms.RadioButton()
        Me.ItemFilterGroup = New System.Windows.Forms.GroupBox()
        Me.ItemFilterBox = New System.Windows.Forms.TextBox()
        Me.PpiSchemaColumnGroup = New System.Windows.Forms.GroupBox()
        Me.PpiSchemaColumnCombo = New System.Windows.Forms.ComboBox()
        Me.PpiLayerList = New System.Windows.Forms.ListView()
        Me.LayerNameColumn = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.DataLayersPage = New AeroWizard.WizardPage()
        Me.LayerLabel = New System.Windows.Forms.Label()
        Me.PagesWithDataOption = New System.Windows.Forms.RadioButton()
        Me.AllPagesOption = New System.Windows.Forms.RadioButton()
        Me.SelectedLayerList = New System.Windows.Forms.ListView()
        Me.SelectedNameColumn = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.PlotSettingsPage = New AeroWizard.WizardPage()
        Me.SelectedLabel = New System.Windows.Forms.Label()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.IndexGridCheck = New System.Windows.Forms.CheckBox()
        Me.OverlapShadingCheck = New System.Windows.Forms.CheckBox()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.PrintScaleCombo = New System.Windows.Forms.ComboBox()
        Me.OverlapLabel = New System.Windows.Forms.Label()
        Me.PrintOverlapCombo = New System.Windows.Forms.ComboBox()
        Me.TemplateLabel = New System.Windows.Forms.Label()
        Me.PrintTemplateCombo = New System.Windows.Forms.ComboBox()
        Me.GridAlignmentLabel = New System.Windows.Forms.Label()
        Me.GridAlignmentButton = New System.Windows.Forms.Button()
        Me.OutputsPage = New AeroWizard.WizardPage()
        Me.MonochromeCheck = New System.Windows.Forms.CheckBox()
        Me.JpegHeightLabel = New System.Windows.Forms.Label()
        Me.JpegWidthLabel = New System.Windows.Forms.Label()
        Me.JpegHeightBox = New System.Windows.Forms.TextBox()
        Me.JpegWidthBox = New System.Windows.Forms.TextBox()
        Me.PdfPageLabelCheck = New System.Windows.Forms.CheckBox()
        Me.PdfMergeCheck = New System.Windows.Forms.CheckBox()
        Me.PdfDpiLabel = New System.Windows.Forms.Label()
        Me.PdfDpiCombo = New System.Windows.Forms.ComboBox()
        Me.JpegFolderLabel = New System.Windows.Forms.Label()
        Me.JpegBrowseButton = New System.Windows.Forms.Button()
        Me.JpegFolderBox = New System.Windows.Forms.TextBox()
        Me.PdfFolderLabel = New System.Windows.Forms.Label()
        Me.PdfBrowseButton = New System.Windows.Forms.Button()
        Me.PdfFolderBox = New System.Windows.Forms.TextBox()
        Me.SwdFolderLabel = New System.Windows.Forms.Label()
        Me.SwdBrowseButton = New System.Windows.Forms.Button()
        Me.SwdFolderBox = New System.Windows.Forms.TextBox()
        Me.JpegCheck = New System.Windows.Forms.CheckBox()
        Me.PdfCheck = New System.Windows.Forms.CheckBox()
        Me.SwdCheck = New System.Windows.Forms.CheckBox()
        Me.FinishPage = New AeroWizard.WizardPage()
        Me.GetOverlayButton = New System.Windows.Forms.Button()
        Me.PageProgressLabel = New System.Windows.Forms.Label()
        Me.ProgressStepLabel = New System.Windows.Forms.Label()
        Me.PlotProgressBar = New System.Windows.Forms.ProgressBar()
        Me.BookLabelGrid = New System.Windows.Forms.DataGridView()
        Me.BookLabelNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BookLabelValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PageCountLabel = New System.Windows.Forms.Label()
        Me.BookLabelGridLabel = New System.Windows.Forms.Label()
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ExtentPage.SuspendLayout()
        Me.GroupBoxBackground.SuspendLayout()
        CType(Me.BackgroundColourBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PpiLayersPage.SuspendLayout()
        Me.ItemFilterGroup.SuspendLayout()
        Me.PpiSchemaColumnGroup.SuspendLayout()
        Me.DataLayersPage.SuspendLayout()
        Me.PlotSettingsPage.SuspendLayout()
        Me.OutputsPage.SuspendLayout()
        Me.FinishPage.SuspendLayout()
        CType(Me.BookLabelGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'WizardControl1
        Me.WizardControl1.Location = New System.Drawing.Point(0, 0)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.Add(Me.ExtentPage)
        Me.WizardControl1.Pages.Add(Me.PpiLayersPage)
        Me.WizardControl1.Pages.Add(Me.DataLayersPage)
        Me.WizardControl1.Pages.Add(Me.PlotSettingsPage)
        Me.WizardControl1.Pages.Add(Me.OutputsPage)
        Me.WizardControl1.Pages.Add(Me.FinishPage)
        Me.WizardControl1.Size = New System.Drawing.Size(444, 491)
        Me.WizardControl1.TabIndex = 0
        Me.WizardControl1.Title = "Wizard Title"
        Me.WizardControl1.TitleIcon = CType(resources.GetObject("WizardControl1.TitleIcon"),System.Drawing.Icon)
        'ExtentPage
        Me.ExtentPage.Controls.Add(Me.GroupBoxBackground)
        Me.ExtentPage.Controls.Add(Me.PpiVariableThresholdCheck)
        Me.ExtentPage.Controls.Add(Me.RestrictUserGridCheck)
        Me.ExtentPage.Controls.Add(Me.BrowseButton)
        Me.ExtentPage.Controls.Add(Me.PathBox)
        Me.ExtentPage.Controls.Add(Me.PagePerItemOption)
        Me.ExtentPage.Controls.Add(Me.UserGridOption)
        Me.ExtentPage.Controls.Add(Me.SelectedItemsOption)
        Me.ExtentPage.Controls.Add(Me.ViewExtentOption)
        Me.ExtentPage.Name = "WizardPageSelectData"
        Me.ExtentPage.Size = New System.Drawing.Size(397, 337)
        Me.ExtentPage.TabIndex = 0
        Me.ExtentPage.Text = "Print Settings"
        'GroupBoxBackground
        Me.GroupBoxBackground.Controls.Add(Me.BackgroundColourLabel)
        Me.GroupBoxBackground.Controls.Add(Me.BackgroundColourBox)
        Me.GroupBoxBackground.Controls.Add(Me.PpiBackgroundOption)
        Me.GroupBoxBackground.Controls.Add(Me.PpiFilterItemOption)
        Me.GroupBoxBackground.Controls.Add(Me.PpiShowAllOption)
        Me.GroupBoxBackground.Location = New System.Drawing.Point(25, 206)
        Me.GroupBoxBackground.Name = "GroupBoxBackground"
        Me.GroupBoxBackground.Size = New System.Drawing.Size(268, 95)
        Me.GroupBoxBackground.TabIndex = 17
        Me.GroupBoxBackground.TabStop = False
        Me.GroupBoxBackground.Text = "Background"
        'BackgroundColourLabel
        Me.BackgroundColourLabel.AutoSize = True
        Me.BackgroundColourLabel.Location = New System.Drawing.Point(94, 67)
        Me.BackgroundColourLabel.Name = "PlotLabel"
        Me.BackgroundColourLabel.Size = New System.Drawing.Size(62, 15)
        Me.BackgroundColourLabel.TabIndex = 4
        Me.BackgroundColourLabel.Text = "(0-255): "
        'BackgroundColourBox
        Me.BackgroundColourBox.Location = New System.Drawing.Point(160, 65)
        Me.BackgroundColourBox.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.BackgroundColourBox.Name = "CopiesBox"
        Me.BackgroundColourBox.Size = New System.Drawing.Size(43, 23)
        Me.BackgroundColourBox.TabIndex = 3
        'PpiBackgroundOption
        Me.PpiBackgroundOption.AutoSize = True
        Me.PpiBackgroundOption.Location = New System.Drawing.Point(6, 65)
        Me.PpiBackgroundOption.Name = "PortraitOption"
        Me.PpiBackgroundOption.Size = New System.Drawing.Size(84, 19)
        Me.PpiBackgroundOption.TabIndex = 2
        Me.PpiBackgroundOption.TabStop = True
        Me.PpiBackgroundOption.Text = "Color Key: "
        Me.PpiBackgroundOption.UseVisualStyleBackColor = True
        'PpiFilterItemOption
        Me.PpiFilterItemOption.AutoSize = True
        Me.PpiFilterItemOption.Location = New System.Drawing.Point(6, 42)
        Me.PpiFilterItemOption.Name = "LandscapeOption"
        Me.PpiFilterItemOption.Size = New System.Drawing.Size(137, 19)
        Me.PpiFilterItemOption.TabIndex = 1
        Me.PpiFilterItemOption.TabStop = True
        Me.PpiFilterItemOption.Text = "Transparent Image"
        Me.PpiFilterItemOption.UseVisualStyleBackColor = True
        'PpiShowAllOption
        Me.PpiShowAllOption.AutoSize = True
        Me.PpiShowAllOption.Location = New System.Drawing.Point(6, 19)
        Me.PpiShowAllOption.Name = "SizeOption"
        Me.PpiShowAllOption.Size = New System.Drawing.Size(94, 19)
        Me.PpiShowAllOption.TabIndex = 0
        Me.PpiShowAllOption.TabStop = True
        Me.PpiShowAllOption.Text = "Print Fronted"
        Me.PpiShowAllOption.UseVisualStyleBackColor = True
        'PpiVariableThresholdCheck
        Me.PpiVariableThresholdCheck.AutoSize = True
        Me.PpiVariableThresholdCheck.Location = New System.Drawing.Point(25, 183)
        Me.PpiVariableThresholdCheck.Name = "ColourCheck"
        Me.PpiVariableThresholdCheck.Size = New System.Drawing.Size(152, 19)
        Me.PpiVariableThresholdCheck.TabIndex = 16
        Me.PpiVariableThresholdCheck.Text = "Print with Background"
        Me.PpiVariableThresholdCheck.UseVisualStyleBackColor = True
        'RestrictUserGridCheck
        Me.RestrictUserGridCheck.AutoSize = True
        Me.RestrictUserGridCheck.Location = New System.Drawing.Point(25, 124)
        Me.RestrictUserGridCheck.Name = "FrameCheck"
        Me.RestrictUserGridCheck.Size = New System.Drawing.Size(200, 19)
        Me.RestrictUserGridCheck.TabIndex = 15
        Me.RestrictUserGridCheck.Text = "Print Entire Layout (Rasters Only)"
        Me.RestrictUserGridCheck.UseVisualStyleBackColor = True
        'BrowseButton
        Me.BrowseButton.Location = New System.Drawing.Point(296, 97)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.Size = New System.Drawing.Size(30, 25)
        Me.BrowseButton.TabIndex = 14
        Me.BrowseButton.Text = "..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        'PathBox
        Me.PathBox.Location = New System.Drawing.Point(25, 98)
        Me.PathBox.Name = "PathBox"
        Me.PathBox.ReadOnly = True
        Me.PathBox.Size = New System.Drawing.Size(265, 23)
        Me.PathBox.TabIndex = 13
        'PagePerItemOption
        Me.PagePerItemOption.AutoSize = True
        Me.PagePerItemOption.Location = New System.Drawing.Point(3, 160)
        Me.PagePerItemOption.Name = "A4Option"
        Me.PagePerItemOption.Size = New System.Drawing.Size(98, 19)
        Me.PagePerItemOption.TabIndex = 12
        Me.PagePerItemOption.TabStop = True
        Me.PagePerItemOption.Text = "Select Printer"
        Me.PagePerItemOption.UseVisualStyleBackColor = True
        'UserGridOption
        Me.UserGridOption.AutoSize = True
        Me.UserGridOption.Location = New System.Drawing.Point(3, 75)
        Me.UserGridOption.Name = "A3Option"
        Me.UserGridOption.Size = New System.Drawing.Size(118, 19)
        Me.UserGridOption.TabIndex = 11
        Me.UserGridOption.TabStop = True
        Me.UserGridOption.Text = "Printer File (PRN)"
        Me.UserGridOption.UseVisualStyleBackColor = True
        'SelectedItemsOption
        Me.SelectedItemsOption.AutoSize = True
        Me.SelectedItemsOption.Location = New System.Drawing.Point(3, 39)
        Me.SelectedItemsOption.Name = "A2Option"
        Me.SelectedItemsOption.Size = New System.Drawing.Size(159, 19)
        Me.SelectedItemsOption.TabIndex = 10
        Me.SelectedItemsOption.TabStop = True
        Me.SelectedItemsOption.Text = "Printing to PDF Format"
        Me.SelectedItemsOption.UseVisualStyleBackColor = True
        'ViewExtentOption
        Me.ViewExtentOption.AutoSize = True
        Me.ViewExtentOption.Location = New System.Drawing.Point(3, 3)
        Me.ViewExtentOption.Name = "RadioButtonPrintAsWMF"
        Me.ViewExtentOption.Size = New System.Drawing.Size(143, 19)
        Me.ViewExtentOption.TabIndex = 9
        Me.ViewExtentOption.TabStop = True
        Me.ViewExtentOption.Text = "Print as WMF Format"
        Me.ViewExtentOption.UseVisualStyleBackColor = True
        'PpiLayersPage
        Me.PpiLayersPage.Controls.Add(Me.LayerItemsRadio)
        Me.PpiLayersPage.Controls.Add(Me.SelectedItemsRadio)
        Me.PpiLayersPage.Controls.Add(Me.ItemFilterGroup)
        Me.PpiLayersPage.Controls.Add(Me.PpiSchemaColumnGroup)
        Me.PpiLayersPage.Controls.Add(Me.PpiLayerList)
        Me.PpiLayersPage.Name = "PrintPage"
        Me.PpiLayersPage.NextPage = Me.PlotSettingsPage
        Me.PpiLayersPage.Size = New System.Drawing.Size(397, 337)
        Me.PpiLayersPage.TabIndex = 1
        Me.PpiLayersPage.Text = "Select Layouts"
        'LayerItemsRadio
        Me.LayerItemsRadio.AutoSize = True
        Me.LayerItemsRadio.Location = New System.Drawing.Point(22, 29)
        Me.LayerItemsRadio.Name = "PaperRadio"
        Me.LayerItemsRadio.Size = New System.Drawing.Size(305, 19)
        Me.LayerItemsRadio.TabIndex = 13
        Me.LayerItemsRadio.TabStop = True
        Me.LayerItemsRadio.Text = "Iterate All Layouts in Group on the Publisher's Layout"
        Me.LayerItemsRadio.UseVisualStyleBackColor = True
        'SelectedItemsRadio
        Me.SelectedItemsRadio.AutoSize = True
        Me.SelectedItemsRadio.Location = New System.Drawing.Point(22, 5)
        Me.SelectedItemsRadio.Name = "ScaleRadio"
        Me.SelectedItemsRadio.Size = New System.Drawing.Size(190, 19)
        Me.SelectedItemsRadio.TabIndex = 12
        Me.SelectedItemsRadio.TabStop = True
        Me.SelectedItemsRadio.Text = "Select Layout(s) From List"
        Me.SelectedItemsRadio.UseVisualStyleBackColor = True
        'ItemFilterGroup
        Me.ItemFilterGroup.Controls.Add(Me.ItemFilterBox)
        Me.ItemFilterGroup.Location = New System.Drawing.Point(5, 223)
        Me.ItemFilterGroup.Name = "OptionsGroup"
        Me.ItemFilterGroup.Size = New System.Drawing.Size(363, 48)
        Me.ItemFilterGroup.TabIndex = 11
        Me.ItemFilterGroup.TabStop = False
        Me.ItemFilterGroup.Text = "Connector Filter"
        'ItemFilterBox
        Me.ItemFilterBox.Location = New System.Drawing.Point(28, 19)
        Me.ItemFilterBox.Name = "ScaleBox"
        Me.ItemFilterBox.Size = New System.Drawing.Size(315, 23)
        Me.ItemFilterBox.TabIndex = 0
        'PpiSchemaColumnGroup
        Me.PpiSchemaColumnGroup.Controls.Add(Me.PpiSchemaColumnCombo)
        Me.PpiSchemaColumnGroup.Location = New System.Drawing.Point(5, 274)
        Me.PpiSchemaColumnGroup.Name = "MarginGroup"
        Me.PpiSchemaColumnGroup.Size = New System.Drawing.Size(363, 48)
        Me.PpiSchemaColumnGroup.TabIndex = 10
        Me.PpiSchemaColumnGroup.TabStop = False
        Me.PpiSchemaColumnGroup.Text = "Layout filter"
        'PpiSchemaColumnCombo
        Me.PpiSchemaColumnCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PpiSchemaColumnCombo.FormattingEnabled = True
        Me.PpiSchemaColumnCombo.Location = New System.Drawing.Point(28, 19)
        Me.PpiSchemaColumnCombo.Name = "PrinterCombo"
        Me.PpiSchemaColumnCombo.Size = New System.Drawing.Size(315, 23)
        Me.PpiSchemaColumnCombo.Sorted = True
        Me.PpiSchemaColumnCombo.TabIndex = 4
        'PpiLayerList
        Me.PpiLayerList.CheckBoxes = True
        Me.PpiLayerList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.LayerNameColumn})
        Me.PpiLayerList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.PpiLayerList.HideSelection = False
        Me.PpiLayerList.Location = New System.Drawing.Point(33, 52)
        Me.PpiLayerList.Name = "ListViewLayouts"
        Me.PpiLayerList.Size = New System.Drawing.Size(335, 165)
        Me.PpiLayerList.TabIndex = 9
        Me.PpiLayerList.UseCompatibleStateImageBehavior = False
        Me.PpiLayerList.View = System.Windows.Forms.View.Details
        'LayerNameColumn
        Me.LayerNameColumn.Width = 300
        'DataLayersPage
        Me.DataLayersPage.Controls.Add(Me.LayerLabel)
        Me.DataLayersPage.Controls.Add(Me.PagesWithDataOption)
        Me.DataLayersPage.Controls.Add(Me.AllPagesOption)
        Me.DataLayersPage.Controls.Add(Me.SelectedLayerList)
        Me.DataLayersPage.HelpText = ""
        Me.DataLayersPage.Name = "PreviewPage"
        Me.DataLayersPage.Size = New System.Drawing.Size(397, 337)
        Me.DataLayersPage.TabIndex = 2
        Me.DataLayersPage.Text = "Select Pages"
        'LayerLabel
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(25, 5)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.Size = New System.Drawing.Size(315, 30)
        Me.LayerLabel.TabIndex = 6
        Me.LayerLabel.Text = "A feature may represent one sheet or be subdivided by premade graticules. Use the" &
    " options below to select the appropriate method, then choose which pages to print" &
    "."
        'PagesWithDataOption
        Me.PagesWithDataOption.AutoSize = True
        Me.PagesWithDataOption.Location = New System.Drawing.Point(5, 84)
        Me.PagesWithDataOption.Name = "RadioButtonByRanges"
        Me.PagesWithDataOption.Size = New System.Drawing.Size(387, 19)
        Me.PagesWithDataOption.TabIndex = 5
        Me.PagesWithDataOption.TabStop = True
        Me.PagesWithDataOption.Text = "Feature represents a sheet and we need to generate any pages needed"
        Me.PagesWithDataOption.UseVisualStyleBackColor = True
        'AllPagesOption
        Me.AllPagesOption.AutoSize = True
        Me.AllPagesOption.Location = New System.Drawing.Point(5, 52)
        Me.AllPagesOption.Name = "VisibleLayersOption"
        Me.AllPagesOption.Size = New System.Drawing.Size(268, 19)
        Me.AllPagesOption.TabIndex = 4
        Me.AllPagesOption.TabStop = True
        Me.AllPagesOption.Text = "Feature will generate one page at a time"
        Me.AllPagesOption.UseVisualStyleBackColor = True
        'SelectedLayerList
        Me.SelectedLayerList.CheckBoxes = True
        Me.SelectedLayerList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SelectedNameColumn})
        Me.SelectedLayerList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.SelectedLayerList.HideSelection = False
        Me.SelectedLayerList.Location = New System.Drawing.Point(28, 113)
        Me.SelectedLayerList.Name = "SelectedLayerList"
        Me.SelectedLayerList.Size = New System.Drawing.Size(315, 161)
        Me.SelectedLayerList.TabIndex = 3
        Me.SelectedLayerList.UseCompatibleStateImageBehavior = False
        Me.SelectedLayerList.View = System.Windows.Forms.View.Details
        'SelectedNameColumn
        Me.SelectedNameColumn.Width = 300
        'PlotSettingsPage
        Me.PlotSettingsPage.Controls.Add(Me.SelectedLabel)
        Me.PlotSettingsPage.Controls.Add(Me.HeaderLabel)
        Me.PlotSettingsPage.Controls.Add(Me.FooterLabel)
        Me.PlotSettingsPage.Controls.Add(Me.TitleLabel)
        Me.PlotSettingsPage.Controls.Add(Me.IndexGridCheck)
        Me.PlotSettingsPage.Controls.Add(Me.OverlapShadingCheck)
        Me.PlotSettingsPage.Controls.Add(Me.ScaleLabel)
        Me.PlotSettingsPage.Controls.Add(Me.PrintScaleCombo)
        Me.PlotSettingsPage.Controls.Add(Me.OverlapLabel)
        Me.PlotSettingsPage.Controls.Add(Me.PrintOverlapCombo)
        Me.PlotSettingsPage.Controls.Add(Me.TemplateLabel)
        Me.PlotSettingsPage.Controls.Add(Me.PrintTemplateCombo)
        Me.PlotSettingsPage.Controls.Add(Me.GridAlignmentLabel)
        Me.PlotSettingsPage.Controls.Add(Me.GridAlignmentButton)
        Me.PlotSettingsPage.Name = "SetupPage"
        Me.PlotSettingsPage.Size = New System.Drawing.Size(397, 337)
        Me.PlotSettingsPage.TabIndex = 3
        Me.PlotSettingsPage.Text = "Publish"
        'SelectedLabel
        Me.SelectedLabel.AutoSize = True
        Me.SelectedLabel.Location = New System.Drawing.Point(97, 125)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Size = New System.Drawing.Size(268, 15)
        Me.SelectedLabel.TabIndex = 37
        Me.SelectedLabel.Text = ""
        Me.SelectedLabel.Visible = False
        'HeaderLabel
        Me.HeaderLabel.AutoSize = True
        Me.HeaderLabel.Location = New System.Drawing.Point(97, 46)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(183, 15)
        Me.HeaderLabel.TabIndex = 36
        Me.HeaderLabel.Text = ""
        Me.HeaderLabel.Visible = False
        'FooterLabel
        Me.FooterLabel.AutoSize = True
        Me.FooterLabel.Location = New System.Drawing.Point(199, 85)
        Me.FooterLabel.Name = "FooterLabel"
        Me.FooterLabel.Size = New System.Drawing.Size(121, 15)
        Me.FooterLabel.TabIndex = 35
        Me.FooterLabel.Text = ""
        Me.FooterLabel.Visible = False
        'TitleLabel
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(97, 85)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(195, 15)
        Me.TitleLabel.TabIndex = 34
        Me.TitleLabel.Text = ""
        Me.TitleLabel.Visible = False
        'IndexGridCheck
        Me.IndexGridCheck.AutoSize = True
        Me.IndexGridCheck.Location = New System.Drawing.Point(100, 211)
        Me.IndexGridCheck.Name = "ShowTitleCheck"
        Me.IndexGridCheck.Size = New System.Drawing.Size(104, 19)
        Me.IndexGridCheck.TabIndex = 33
        Me.IndexGridCheck.Text = "Output for Web"
        Me.IndexGridCheck.UseVisualStyleBackColor = True
        'OverlapShadingCheck
        Me.OverlapShadingCheck.AutoSize = True
        Me.OverlapShadingCheck.Location = New System.Drawing.Point(100, 164)
        Me.OverlapShadingCheck.Name = "ShowLegendCheck"
        Me.OverlapShadingCheck.Size = New System.Drawing.Size(107, 19)
        Me.OverlapShadingCheck.TabIndex = 32
        Me.OverlapShadingCheck.Text = "Create World file"
        Me.OverlapShadingCheck.UseVisualStyleBackColor = True
        'ScaleLabel
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(10, 85)
        Me.ScaleLabel.Name = "LegendLabel"
        Me.ScaleLabel.Size = New System.Drawing.Size(34, 15)
        Me.ScaleLabel.TabIndex = 31
        Me.ScaleLabel.Text = "Print"
        'PrintScaleCombo
        Me.PrintScaleCombo.FormattingEnabled = True
        Me.PrintScaleCombo.Location = New System.Drawing.Point(100, 82)
        Me.PrintScaleCombo.Name = "PaperSizeCombo"
        Me.PrintScaleCombo.Size = New System.Drawing.Size(93, 23)
        Me.PrintScaleCombo.TabIndex = 30
        'OverlapLabel
        Me.OverlapLabel.AutoSize = True
        Me.OverlapLabel.Location = New System.Drawing.Point(10, 125)
        Me.OverlapLabel.Name = "PaperSizeLabel"
        Me.OverlapLabel.Size = New System.Drawing.Size(61, 15)
        Me.OverlapLabel.TabIndex = 29
        Me.OverlapLabel.Text = "Format as"
        'PrintOverlapCombo
        Me.PrintOverlapCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrintOverlapCombo.FormattingEnabled = True
        Me.PrintOverlapCombo.Location = New System.Drawing.Point(100, 122)
        Me.PrintOverlapCombo.Name = "OrientationCombo"
        Me.PrintOverlapCombo.Size = New System.Drawing.Size(93, 23)
        Me.PrintOverlapCombo.TabIndex = 28
        'TemplateLabel
        Me.TemplateLabel.AutoSize = True
        Me.TemplateLabel.Location = New System.Drawing.Point(10, 46)
        Me.TemplateLabel.Name = "ScaleLabel"
        Me.TemplateLabel.Size = New System.Drawing.Size(83, 15)
        Me.TemplateLabel.TabIndex = 27
        Me.TemplateLabel.Text = "Output Folder:"
        'PrintTemplateCombo
        Me.PrintTemplateCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrintTemplateCombo.FormattingEnabled = True
        Me.PrintTemplateCombo.Location = New System.Drawing.Point(100, 43)
        Me.PrintTemplateCombo.Name = "QualityCombo"
        Me.PrintTemplateCombo.Size = New System.Drawing.Size(280, 23)
        Me.PrintTemplateCombo.TabIndex = 26
        'GridAlignmentLabel
        Me.GridAlignmentLabel.AutoSize = True
        Me.GridAlignmentLabel.Location = New System.Drawing.Point(213, 265)
        Me.GridAlignmentLabel.Name = "QualityLabel"
        Me.GridAlignmentLabel.Size = New System.Drawing.Size(131, 15)
        Me.GridAlignmentLabel.TabIndex = 25
        Me.GridAlignmentLabel.Text = "Prevent Other Workspaces"
        'GridAlignmentButton
        Me.GridAlignmentButton.Location = New System.Drawing.Point(100, 260)
        Me.GridAlignmentButton.Name = "PreviewButton"
        Me.GridAlignmentButton.Size = New System.Drawing.Size(107, 23)
        Me.GridAlignmentButton.TabIndex = 24
        Me.GridAlignmentButton.Text = "Export Raster"
        Me.GridAlignmentButton.UseVisualStyleBackColor = True
        'OutputsPage
        Me.OutputsPage.Controls.Add(Me.MonochromeCheck)
        Me.OutputsPage.Controls.Add(Me.JpegHeightLabel)
        Me.OutputsPage.Controls.Add(Me.JpegWidthLabel)
        Me.OutputsPage.Controls.Add(Me.JpegHeightBox)
        Me.OutputsPage.Controls.Add(Me.JpegWidthBox)
        Me.OutputsPage.Controls.Add(Me.PdfPageLabelCheck)
        Me.OutputsPage.Controls.Add(Me.PdfMergeCheck)
        Me.OutputsPage.Controls.Add(Me.PdfDpiLabel)
        Me.OutputsPage.Controls.Add(Me.PdfDpiCombo)
        Me.OutputsPage.Controls.Add(Me.JpegFolderLabel)
        Me.OutputsPage.Controls.Add(Me.JpegBrowseButton)
        Me.OutputsPage.Controls.Add(Me.JpegFolderBox)
        Me.OutputsPage.Controls.Add(Me.PdfFolderLabel)
        Me.OutputsPage.Controls.Add(Me.PdfBrowseButton)
        Me.OutputsPage.Controls.Add(Me.PdfFolderBox)
        Me.OutputsPage.Controls.Add(Me.SwdFolderLabel)
        Me.OutputsPage.Controls.Add(Me.SwdBrowseButton)
        Me.OutputsPage.Controls.Add(Me.SwdFolderBox)
        Me.OutputsPage.Controls.Add(Me.JpegCheck)
        Me.OutputsPage.Controls.Add(Me.PdfCheck)
        Me.OutputsPage.Controls.Add(Me.SwdCheck)
        Me.OutputsPage.Name = "ReviewPage"
        Me.OutputsPage.Size = New System.Drawing.Size(397, 337)
        Me.OutputsPage.TabIndex = 4
        Me.OutputsPage.Text = "Select Scale and Margins"
        'MonochromeCheck
        Me.MonochromeCheck.AutoSize = True
        Me.MonochromeCheck.Location = New System.Drawing.Point(88, 195)
        Me.MonochromeCheck.Name = "MonochromeCheck"
        Me.MonochromeCheck.Size = New System.Drawing.Size(95, 19)
        Me.MonochromeCheck.TabIndex = 44
        Me.MonochromeCheck.Text = "Manual Specify "
        Me.MonochromeCheck.UseVisualStyleBackColor = True
        Me.MonochromeCheck.Visible = False
        'JpegHeightLabel
        Me.JpegHeightLabel.AutoSize = True
        Me.JpegHeightLabel.Location = New System.Drawing.Point(85, 310)
        Me.JpegHeightLabel.Name = "NoteLabel"
        Me.JpegHeightLabel.Size = New System.Drawing.Size(89, 15)
        Me.JpegHeightLabel.TabIndex = 43
        Me.JpegHeightLabel.Text = "Manual Height:"
        Me.JpegHeightLabel.Visible = False
        'JpegWidthLabel
        Me.JpegWidthLabel.AutoSize = True
        Me.JpegWidthLabel.Location = New System.Drawing.Point(85, 282)
        Me.JpegWidthLabel.Name = "CaptionLabel"
        Me.JpegWidthLabel.Size = New System.Drawing.Size(85, 15)
        Me.JpegWidthLabel.TabIndex = 42
        Me.JpegWidthLabel.Text = "Manual Width:"
        Me.JpegWidthLabel.Visible = False
        'JpegHeightBox
        Me.JpegHeightBox.Location = New System.Drawing.Point(179, 307)
        Me.JpegHeightBox.Name = "LeftMarginBox"
        Me.JpegHeightBox.Size = New System.Drawing.Size(41, 23)
        Me.JpegHeightBox.TabIndex = 41
        Me.JpegHeightBox.Visible = False
        'JpegWidthBox
        Me.JpegWidthBox.Location = New System.Drawing.Point(179, 279)
        Me.JpegWidthBox.Name = "RightMarginBox"
        Me.JpegWidthBox.Size = New System.Drawing.Size(41, 23)
        Me.JpegWidthBox.TabIndex = 40
        Me.JpegWidthBox.Visible = False
        'PdfPageLabelCheck
        Me.PdfPageLabelCheck.AutoSize = True
        Me.PdfPageLabelCheck.Location = New System.Drawing.Point(88, 172)
        Me.PdfPageLabelCheck.Name = "CentreCheck"
        Me.PdfPageLabelCheck.Size = New System.Drawing.Size(232, 19)
        Me.PdfPageLabelCheck.TabIndex = 39
        Me.PdfPageLabelCheck.Text = "Remove Margins from Output Extent"
        Me.PdfPageLabelCheck.UseVisualStyleBackColor = True
        Me.PdfPageLabelCheck.Visible = False
        'PdfMergeCheck
        Me.PdfMergeCheck.AutoSize = True
        Me.PdfMergeCheck.Location = New System.Drawing.Point(88, 149)
        Me.PdfMergeCheck.Name = "FitToPageCheck"
        Me.PdfMergeCheck.Size = New System.Drawing.Size(180, 19)
        Me.PdfMergeCheck.TabIndex = 38
        Me.PdfMergeCheck.Text = "Override Layout Scale Bar"
        Me.PdfMergeCheck.UseVisualStyleBackColor = True
        Me.PdfMergeCheck.Visible = False
        'PdfDpiLabel
        Me.PdfDpiLabel.AutoSize = True
        Me.PdfDpiLabel.Location = New System.Drawing.Point(43, 125)
        Me.PdfDpiLabel.Name = "GetGridFileLabel"
        Me.PdfDpiLabel.Size = New System.Drawing.Size(28, 15)
        Me.PdfDpiLabel.TabIndex = 37
        Me.PdfDpiLabel.Text = "→"
        Me.PdfDpiLabel.Visible = False
        'PdfDpiCombo
        Me.PdfDpiCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PdfDpiCombo.FormattingEnabled = True
        Me.PdfDpiCombo.Location = New System.Drawing.Point(88, 122)
        Me.PdfDpiCombo.Name = "GetSchemaCombo"
        Me.PdfDpiCombo.Size = New System.Drawing.Size(77, 23)
        Me.PdfDpiCombo.TabIndex = 36
        Me.PdfDpiCombo.Visible = False
        'JpegFolderLabel
        Me.JpegFolderLabel.AutoSize = True
        Me.JpegFolderLabel.Location = New System.Drawing.Point(43, 255)
        Me.JpegFolderLabel.Name = "GetSchemaLabel"
        Me.JpegFolderLabel.Size = New System.Drawing.Size(43, 15)
        Me.JpegFolderLabel.TabIndex = 35
        Me.JpegFolderLabel.Text = "Value"
        Me.JpegFolderLabel.Visible = False
        'JpegBrowseButton
        Me.JpegBrowseButton.Location = New System.Drawing.Point(344, 250)
        Me.JpegBrowseButton.Name = "GetBrowseButton"
        Me.JpegBrowseButton.Size = New System.Drawing.Size(30, 22)
        Me.JpegBrowseButton.TabIndex = 34
        Me.JpegBrowseButton.Text = "..."
        Me.JpegBrowseButton.UseVisualStyleBackColor = True
        Me.JpegBrowseButton.Visible = False
        'JpegFolderBox
        Me.JpegFolderBox.Location = New System.Drawing.Point(88, 252)
        Me.JpegFolderBox.Name = "GetGridFileTextBox"
        Me.JpegFolderBox.ReadOnly = True
        Me.JpegFolderBox.Size = New System.Drawing.Size(250, 23)
        Me.JpegFolderBox.TabIndex = 33
        Me.JpegFolderBox.Visible = False
        'PdfFolderLabel
        Me.PdfFolderLabel.AutoSize = True
        Me.PdfFolderLabel.Location = New System.Drawing.Point(43, 99)
        Me.PdfFolderLabel.Name = "GetExtentLabel"
        Me.PdfFolderLabel.Size = New System.Drawing.Size(43, 15)
        Me.PdfFolderLabel.TabIndex = 32
        Me.PdfFolderLabel.Text = "Value"
        Me.PdfFolderLabel.Visible = False
        'PdfBrowseButton
        Me.PdfBrowseButton.Location = New System.Drawing.Point(344, 94)
        Me.PdfBrowseButton.Name = "GetOverlaysButton"
        Me.PdfBrowseButton.Size = New System.Drawing.Size(30, 22)
        Me.PdfBrowseButton.TabIndex = 31
        Me.PdfBrowseButton.Text = "..."
        Me.PdfBrowseButton.UseVisualStyleBackColor = True
        Me.PdfBrowseButton.Visible = False
        'PdfFolderBox
        Me.PdfFolderBox.Location = New System.Drawing.Point(88, 96)
        Me.PdfFolderBox.Name = "GetKeyMapTextBox"
        Me.PdfFolderBox.ReadOnly = True
        Me.PdfFolderBox.Size = New System.Drawing.Size(250, 23)
        Me.PdfFolderBox.TabIndex = 30
        Me.PdfFolderBox.Visible = False
        'SwdFolderLabel
        Me.SwdFolderLabel.AutoSize = True
        Me.SwdFolderLabel.Location = New System.Drawing.Point(43, 30)
        Me.SwdFolderLabel.Name = "GetKeyMapLabel"
        Me.SwdFolderLabel.Size = New System.Drawing.Size(43, 15)
        Me.SwdFolderLabel.TabIndex = 29
        Me.SwdFolderLabel.Text = "Value"
        Me.SwdFolderLabel.Visible = False
        'SwdBrowseButton
        Me.SwdBrowseButton.Location = New System.Drawing.Point(344, 25)
        Me.SwdBrowseButton.Name = "GetAlignButton"
        Me.SwdBrowseButton.Size = New System.Drawing.Size(30, 22)
        Me.SwdBrowseButton.TabIndex = 28
        Me.SwdBrowseButton.Text = "..."
        Me.SwdBrowseButton.UseVisualStyleBackColor = True
        Me.SwdBrowseButton.Visible = False
        'SwdFolderBox
        Me.SwdFolderBox.Location = New System.Drawing.Point(88, 27)
        Me.SwdFolderBox.Name = "GetPrecisionTextBox"
        Me.SwdFolderBox.ReadOnly = True
        Me.SwdFolderBox.Size = New System.Drawing.Size(250, 23)
        Me.SwdFolderBox.TabIndex = 27
        Me.SwdFolderBox.Visible = False
        'JpegCheck
        Me.JpegCheck.AutoSize = True
        Me.JpegCheck.Location = New System.Drawing.Point(23, 229)
        Me.JpegCheck.Name = "GetSphericalCheck"
        Me.JpegCheck.Size = New System.Drawing.Size(92, 19)
        Me.JpegCheck.TabIndex = 26
        Me.JpegCheck.Text = "Edit Margins"
        Me.JpegCheck.UseVisualStyleBackColor = True
        'PdfCheck
        Me.PdfCheck.AutoSize = True
        Me.PdfCheck.Location = New System.Drawing.Point(23, 73)
        Me.PdfCheck.Name = "GetOverlayAllCheck"
        Me.PdfCheck.Size = New System.Drawing.Size(88, 19)
        Me.PdfCheck.TabIndex = 25
        Me.PdfCheck.Text = ""
        Me.PdfCheck.UseVisualStyleBackColor = True
        'SwdCheck
        Me.SwdCheck.AutoSize = True
        Me.SwdCheck.Location = New System.Drawing.Point(23, 4)
        Me.SwdCheck.Name = "GetOverlaySelectedCheck"
        Me.SwdCheck.Size = New System.Drawing.Size(97, 19)
        Me.SwdCheck.TabIndex = 24
        Me.SwdCheck.Text = ""
        Me.SwdCheck.UseVisualStyleBackColor = True
        'FinishPage
        Me.FinishPage.AllowNext = False
        Me.FinishPage.Controls.Add(Me.GetOverlayButton)
        Me.FinishPage.Controls.Add(Me.PageProgressLabel)
        Me.FinishPage.Controls.Add(Me.ProgressStepLabel)
        Me.FinishPage.Controls.Add(Me.PlotProgressBar)
        Me.FinishPage.Controls.Add(Me.BookLabelGrid)
        Me.FinishPage.Controls.Add(Me.PageCountLabel)
        Me.FinishPage.Controls.Add(Me.BookLabelGridLabel)
        Me.FinishPage.IsFinishPage = True
        Me.FinishPage.Name = "FinishPage"
        Me.FinishPage.Size = New System.Drawing.Size(397, 337)
        Me.FinishPage.TabIndex = 5
        Me.FinishPage.Text = "Complete"
        'GetOverlayButton
        Me.GetOverlayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GetOverlayButton.Location = New System.Drawing.Point(277, 278)
        Me.GetOverlayButton.Name = "GetOverlayButton"
        Me.GetOverlayButton.Size = New System.Drawing.Size(70, 25)
        Me.GetOverlayButton.TabIndex = 1022
        Me.GetOverlayButton.TabStop = False
        Me.GetOverlayButton.Text = "Validate"
        Me.GetOverlayButton.UseVisualStyleBackColor = True
        Me.GetOverlayButton.Visible = False
        'PageProgressLabel
        Me.PageProgressLabel.AutoSize = True
        Me.PageProgressLabel.Location = New System.Drawing.Point(23, 274)
        Me.PageProgressLabel.Name = "GetOverlayLabel"
        Me.PageProgressLabel.Size = New System.Drawing.Size(66, 15)
        Me.PageProgressLabel.TabIndex = 1021
        Me.PageProgressLabel.Text = "Validation:"
        Me.PageProgressLabel.Visible = False
        'ProgressStepLabel
        Me.ProgressStepLabel.AutoSize = True
        Me.ProgressStepLabel.Location = New System.Drawing.Point(23, 232)
        Me.ProgressStepLabel.Name = "GetDataLabel"
        Me.ProgressStepLabel.Size = New System.Drawing.Size(75, 15)
        Me.ProgressStepLabel.TabIndex = 1020
        Me.ProgressStepLabel.Text = "GetDataLabel"
        Me.ProgressStepLabel.Visible = False
        'PlotProgressBar
        Me.PlotProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PlotProgressBar.Location = New System.Drawing.Point(27, 258)
        Me.PlotProgressBar.Name = "GetProgressBar"
        Me.PlotProgressBar.Size = New System.Drawing.Size(320, 13)
        Me.PlotProgressBar.TabIndex = 1019
        Me.PlotProgressBar.Visible = False
        'BookLabelGrid
        Me.BookLabelGrid.AllowUserToAddRows = False
        Me.BookLabelGrid.AllowUserToDeleteRows = False
        Me.BookLabelGrid.AllowUserToResizeRows = False
        Me.BookLabelGrid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.BookLabelGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.BookLabelGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.BookLabelNameColumn, Me.BookLabelValueColumn})
        Me.BookLabelGrid.GridColor = System.Drawing.SystemColors.Control
        Me.BookLabelGrid.Location = New System.Drawing.Point(29, 95)
        Me.BookLabelGrid.MultiSelect = False
        Me.BookLabelGrid.Name = "GetOverlayGrid"
        Me.BookLabelGrid.RowHeadersVisible = False
        Me.BookLabelGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.BookLabelGrid.ShowCellErrors = False
        Me.BookLabelGrid.ShowCellToolTips = False
        Me.BookLabelGrid.ShowEditingIcon = False
        Me.BookLabelGrid.ShowRowErrors = False
        Me.BookLabelGrid.Size = New System.Drawing.Size(335, 205)
        Me.BookLabelGrid.TabIndex = 1017
        Me.BookLabelGrid.Visible = False
        'BookLabelNameColumn
        Me.BookLabelNameColumn.HeaderText = "Status"
        Me.BookLabelNameColumn.Name = "Status"
        Me.BookLabelNameColumn.ReadOnly = True
        'BookLabelValueColumn
        Me.BookLabelValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.BookLabelValueColumn.HeaderText = "Output File"
        Me.BookLabelValueColumn.Name = "SetValueColumn"
        'PageCountLabel
        Me.PageCountLabel.AutoSize = True
        Me.PageCountLabel.Location = New System.Drawing.Point(26, 33)
        Me.PageCountLabel.Name = "GetTitleLabel"
        Me.PageCountLabel.Size = New System.Drawing.Size(168, 15)
        Me.PageCountLabel.TabIndex = 1016
        Me.PageCountLabel.Text = "Click Print to Export the Page(s)"
        'BookLabelGridLabel
        Me.BookLabelGridLabel.AutoSize = True
        Me.BookLabelGridLabel.Location = New System.Drawing.Point(29, 79)
        Me.BookLabelGridLabel.Name = "GetFooterLabel"
        Me.BookLabelGridLabel.Size = New System.Drawing.Size(344, 15)
        Me.BookLabelGridLabel.TabIndex = 1018
        Me.BookLabelGridLabel.Text = "The printing output is logged in the following list of columns:"
        Me.BookLabelGridLabel.Visible = False
        'FormBookPlotter
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(444, 491)
        Me.Controls.Add(Me.WizardControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "FormBookPlotter"
        Me.Text = "FormBookPlotter"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ExtentPage.ResumeLayout(False)
        Me.ExtentPage.PerformLayout()
        Me.GroupBoxBackground.ResumeLayout(False)
        Me.GroupBoxBackground.PerformLayout()
        CType(Me.BackgroundColourBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PpiLayersPage.ResumeLayout(False)
        Me.PpiLayersPage.PerformLayout()
        Me.ItemFilterGroup.ResumeLayout(False)
        Me.ItemFilterGroup.PerformLayout()
        Me.PpiSchemaColumnGroup.ResumeLayout(False)
        Me.DataLayersPage.ResumeLayout(False)
        Me.DataLayersPage.PerformLayout()
        Me.PlotSettingsPage.ResumeLayout(False)
        Me.PlotSettingsPage.PerformLayout()
        Me.OutputsPage.ResumeLayout(False)
        Me.OutputsPage.PerformLayout()
        Me.FinishPage.ResumeLayout(False)
        Me.FinishPage.PerformLayout()
        CType(Me.BookLabelGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
