Partial Class FormAero
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAero))
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Oracle", 1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PostGIS", 0)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Microsoft SQL Server Spatial", 2)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Existing file", 3)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Create new file", 4)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Microsoft SQL Server", 5)
        Me.Wizard1 = New AeroWizard.WizardControl
        Me.WizardPage1 = New AeroWizard.WizardPage
        Me.GroupBoxWorkspace = New System.Windows.Forms.GroupBox
        Me.ButtonBrowseForWorkspace = New System.Windows.Forms.Button
        Me.TextBoxWorkspaceFolder = New System.Windows.Forms.TextBox
        Me.RadioButtonWorkspaceOther = New System.Windows.Forms.RadioButton
        Me.RadioButtonWorkspaceAppData = New System.Windows.Forms.RadioButton
        Me.TextBoxZipFile = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButtonBrowseZip = New System.Windows.Forms.Button
        Me.WizardPage2 = New AeroWizard.WizardPage
        Me.LabelChunkType = New System.Windows.Forms.Label
        Me.LabelAddessType = New System.Windows.Forms.Label
        Me.CheckedListBoxCsvFiles = New System.Windows.Forms.CheckedListBox
        Me.RadioButtonLoadSelected = New System.Windows.Forms.RadioButton
        Me.RadioButtonLoadAll = New System.Windows.Forms.RadioButton
        Me.WizardPageSelectDatabase = New AeroWizard.WizardPage
        Me.GroupBoxDatabaseDescription = New System.Windows.Forms.GroupBox
        Me.TextBoxDatabaseDescription = New System.Windows.Forms.TextBox
        Me.LabelDatabaseDescription = New System.Windows.Forms.Label
        Me.ListViewDatabase = New System.Windows.Forms.ListView
        Me.ImageListDatabases = New System.Windows.Forms.ImageList(Me.components)
        Me.WizardPagePostgisLogin = New AeroWizard.WizardPage
        Me.PanelPostGisTransactionSize = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LabelPostgisHost = New System.Windows.Forms.Label
        Me.LabelPostGisTransactionSize = New System.Windows.Forms.Label
        Me.TextBoxPostgisHost = New System.Windows.Forms.TextBox
        Me.ComboBoxPostGisTransactionSize = New System.Windows.Forms.ComboBox
        Me.TextBoxPostgisPort = New System.Windows.Forms.TextBox
        Me.CheckBoxPostgisSavePassword = New System.Windows.Forms.CheckBox
        Me.LabelPostgisPort = New System.Windows.Forms.Label
        Me.LabelPostgisPassword = New System.Windows.Forms.Label
        Me.TextBoxPostgisDatabase = New System.Windows.Forms.TextBox
        Me.TextBoxPostgisPassword = New System.Windows.Forms.TextBox
        Me.LabelPostgisDatabase = New System.Windows.Forms.Label
        Me.LabelPostgisUsername = New System.Windows.Forms.Label
        Me.TextBoxPostgisUsername = New System.Windows.Forms.TextBox
        Me.WizardPagePremiumSchema = New AeroWizard.WizardPage
        Me.LabelPremiumTablesNewOrExists = New System.Windows.Forms.Label
        Me.CheckBoxTruncatePremium = New System.Windows.Forms.CheckBox
        Me.LabelPremium1 = New System.Windows.Forms.Label
        Me.ButtonCreatePremiumInterfaceTableOptions = New System.Windows.Forms.Button
        Me.ListBoxPremiumSchema = New System.Windows.Forms.ListBox
        Me.CheckBoxCreatePremiumInterfaceTable = New System.Windows.Forms.CheckBox
        Me.CheckBoxRecreateIndexesPremium = New System.Windows.Forms.CheckBox
        Me.TextBoxPremiumViewNameLPI = New System.Windows.Forms.TextBox
        Me.CheckBoxCreatePremiumViewPAF = New System.Windows.Forms.CheckBox
        Me.CheckBoxCreatePremiumViewLPI = New System.Windows.Forms.CheckBox
        Me.TextBoxPremiumViewNamePAF = New System.Windows.Forms.TextBox
        Me.TextBoxTablePrefix = New System.Windows.Forms.TextBox
        Me.CheckBoxTablePrefix = New System.Windows.Forms.CheckBox
        Me.FinishPage1 = New AeroWizard.WizardPage
        Me.LabelFinishPageHelp = New System.Windows.Forms.Label
        Me.PanelFinishPageInfo = New System.Windows.Forms.Panel
        Me.LabelFinishPageInfoText = New System.Windows.Forms.Label
        Me.LabelFinishPageInfoIcon = New System.Windows.Forms.Label
        Me.ListBoxLog = New System.Windows.Forms.ListBox
        Me.LabelProgress = New System.Windows.Forms.Label
        Me.LabelFileNo = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.WizardPageOracleLogin = New AeroWizard.WizardPage
        Me.PanelOracleTransactionSize = New System.Windows.Forms.Panel
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.TextBoxOracleUser = New System.Windows.Forms.TextBox
        Me.LabelOracleTransactionSize = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.ComboBoxOracleTransactionSize = New System.Windows.Forms.ComboBox
        Me.TextBoxOraclePassword = New System.Windows.Forms.TextBox
        Me.CheckBoxOracleSavePassword = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBoxOracleServer = New System.Windows.Forms.TextBox
        Me.WizardPageSqlServerLogin = New AeroWizard.WizardPage
        Me.PanelSqlServerTransactionSize = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.CheckBoxBulkCopy = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.CheckBoxSqlSavePassword = New System.Windows.Forms.CheckBox
        Me.LabelSqlServerTransactionSize = New System.Windows.Forms.Label
        Me.TextBoxSqlUsername = New System.Windows.Forms.TextBox
        Me.ComboBoxSqlServerTransactionSize = New System.Windows.Forms.ComboBox
        Me.TextBoxSqlUserPassword = New System.Windows.Forms.TextBox
        Me.ButtonRefresh = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.ComboBoxSqlServer = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.RadioButtonWindowsAuthentication = New System.Windows.Forms.RadioButton
        Me.ComboBoxSqlCatalog = New System.Windows.Forms.ComboBox
        Me.RadioButtonSqlLogin = New System.Windows.Forms.RadioButton
        Me.WizardPageSelectSpatialTable = New AeroWizard.WizardPage
        Me.CheckBoxFullTextIndex = New System.Windows.Forms.CheckBox
        Me.LabelTableNewOrExists = New System.Windows.Forms.Label
        Me.CheckBoxTruncate = New System.Windows.Forms.CheckBox
        Me.TextBoxGazetteerViewName = New System.Windows.Forms.TextBox
        Me.ComboBoxSpatialTables = New System.Windows.Forms.ComboBox
        Me.CheckBoxGazetteerView = New System.Windows.Forms.CheckBox
        Me.LabelSpatialTable1 = New System.Windows.Forms.Label
        Me.CheckBoxRecreateIndexes = New System.Windows.Forms.CheckBox
        Me.LabelSpatialTable2 = New System.Windows.Forms.Label
        Me.LabelSpatialTable3 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        CType(Me.Wizard1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage1.SuspendLayout()
        Me.GroupBoxWorkspace.SuspendLayout()
        Me.WizardPage2.SuspendLayout()
        Me.WizardPageSelectDatabase.SuspendLayout()
        Me.GroupBoxDatabaseDescription.SuspendLayout()
        Me.WizardPagePostgisLogin.SuspendLayout()
        Me.PanelPostGisTransactionSize.SuspendLayout()
        Me.WizardPagePremiumSchema.SuspendLayout()
        Me.FinishPage1.SuspendLayout()
        Me.PanelFinishPageInfo.SuspendLayout()
        Me.WizardPageOracleLogin.SuspendLayout()
        Me.PanelOracleTransactionSize.SuspendLayout()
        Me.WizardPageSqlServerLogin.SuspendLayout()
        Me.PanelSqlServerTransactionSize.SuspendLayout()
        Me.WizardPageSelectSpatialTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard1
        '
        Me.Wizard1.Location = New System.Drawing.Point(0, 0)
        Me.Wizard1.Name = "Wizard1"
        Me.Wizard1.Pages.Add(Me.WizardPage1)
        Me.Wizard1.Pages.Add(Me.WizardPage2)
        Me.Wizard1.Pages.Add(Me.WizardPageSelectDatabase)
        Me.Wizard1.Pages.Add(Me.WizardPagePostgisLogin)
        Me.Wizard1.Pages.Add(Me.WizardPagePremiumSchema)
        Me.Wizard1.Pages.Add(Me.FinishPage1)
        Me.Wizard1.Pages.Add(Me.WizardPageOracleLogin)
        Me.Wizard1.Pages.Add(Me.WizardPageSqlServerLogin)
        Me.Wizard1.Pages.Add(Me.WizardPageSelectSpatialTable)
        Me.Wizard1.Size = New System.Drawing.Size(463, 452)
        Me.Wizard1.TabIndex = 0
        Me.Wizard1.TitleIcon = CType(resources.GetObject("Wizard1.TitleIcon"), System.Drawing.Icon)
        '
        'WizardPage1
        '
        Me.WizardPage1.Controls.Add(Me.GroupBoxWorkspace)
        Me.WizardPage1.Controls.Add(Me.TextBoxZipFile)
        Me.WizardPage1.Controls.Add(Me.Label1)
        Me.WizardPage1.Controls.Add(Me.ButtonBrowseZip)
        Me.WizardPage1.Name = "WizardPage1"
        Me.WizardPage1.Size = New System.Drawing.Size(416, 299)
        Me.WizardPage1.TabIndex = 0
        Me.WizardPage1.Text = "Select AddressBase data folder"
        '
        'GroupBoxWorkspace
        '
        Me.GroupBoxWorkspace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxWorkspace.Controls.Add(Me.ButtonBrowseForWorkspace)
        Me.GroupBoxWorkspace.Controls.Add(Me.TextBoxWorkspaceFolder)
        Me.GroupBoxWorkspace.Controls.Add(Me.RadioButtonWorkspaceOther)
        Me.GroupBoxWorkspace.Controls.Add(Me.RadioButtonWorkspaceAppData)
        Me.GroupBoxWorkspace.Location = New System.Drawing.Point(3, 133)
        Me.GroupBoxWorkspace.Name = "GroupBoxWorkspace"
        Me.GroupBoxWorkspace.Size = New System.Drawing.Size(397, 125)
        Me.GroupBoxWorkspace.TabIndex = 6
        Me.GroupBoxWorkspace.TabStop = False
        Me.GroupBoxWorkspace.Text = "Workspace Folder (for log file and unzipped data)"
        '
        'ButtonBrowseForWorkspace
        '
        Me.ButtonBrowseForWorkspace.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseForWorkspace.Location = New System.Drawing.Point(335, 92)
        Me.ButtonBrowseForWorkspace.Name = "ButtonBrowseForWorkspace"
        Me.ButtonBrowseForWorkspace.Size = New System.Drawing.Size(56, 25)
        Me.ButtonBrowseForWorkspace.TabIndex = 7
        Me.ButtonBrowseForWorkspace.Text = "Browse"
        Me.ButtonBrowseForWorkspace.UseVisualStyleBackColor = True
        '
        'TextBoxWorkspaceFolder
        '
        Me.TextBoxWorkspaceFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxWorkspaceFolder.Location = New System.Drawing.Point(31, 66)
        Me.TextBoxWorkspaceFolder.Name = "TextBoxWorkspaceFolder"
        Me.TextBoxWorkspaceFolder.ReadOnly = True
        Me.TextBoxWorkspaceFolder.Size = New System.Drawing.Size(359, 23)
        Me.TextBoxWorkspaceFolder.TabIndex = 6
        '
        'RadioButtonWorkspaceOther
        '
        Me.RadioButtonWorkspaceOther.AutoSize = True
        Me.RadioButtonWorkspaceOther.Location = New System.Drawing.Point(8, 43)
        Me.RadioButtonWorkspaceOther.Name = "RadioButtonWorkspaceOther"
        Me.RadioButtonWorkspaceOther.Size = New System.Drawing.Size(121, 19)
        Me.RadioButtonWorkspaceOther.TabIndex = 5
        Me.RadioButtonWorkspaceOther.TabStop = True
        Me.RadioButtonWorkspaceOther.Text = "Select other folder"
        Me.RadioButtonWorkspaceOther.UseVisualStyleBackColor = True
        '
        'RadioButtonWorkspaceAppData
        '
        Me.RadioButtonWorkspaceAppData.AutoSize = True
        Me.RadioButtonWorkspaceAppData.Location = New System.Drawing.Point(8, 20)
        Me.RadioButtonWorkspaceAppData.Name = "RadioButtonWorkspaceAppData"
        Me.RadioButtonWorkspaceAppData.Size = New System.Drawing.Size(186, 19)
        Me.RadioButtonWorkspaceAppData.TabIndex = 4
        Me.RadioButtonWorkspaceAppData.TabStop = True
        Me.RadioButtonWorkspaceAppData.Text = "Use my application data folder"
        Me.RadioButtonWorkspaceAppData.UseVisualStyleBackColor = True
        '
        'TextBoxZipFile
        '
        Me.TextBoxZipFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxZipFile.Location = New System.Drawing.Point(3, 43)
        Me.TextBoxZipFile.Name = "TextBoxZipFile"
        Me.TextBoxZipFile.ReadOnly = True
        Me.TextBoxZipFile.Size = New System.Drawing.Size(390, 23)
        Me.TextBoxZipFile.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(262, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select the folder containing the (zipped) csv files"
        '
        'ButtonBrowseZip
        '
        Me.ButtonBrowseZip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseZip.Location = New System.Drawing.Point(337, 69)
        Me.ButtonBrowseZip.Name = "ButtonBrowseZip"
        Me.ButtonBrowseZip.Size = New System.Drawing.Size(56, 25)
        Me.ButtonBrowseZip.TabIndex = 0
        Me.ButtonBrowseZip.Text = "Browse"
        Me.ButtonBrowseZip.UseVisualStyleBackColor = True
        '
        'WizardPage2
        '
        Me.WizardPage2.Controls.Add(Me.LabelChunkType)
        Me.WizardPage2.Controls.Add(Me.LabelAddessType)
        Me.WizardPage2.Controls.Add(Me.CheckedListBoxCsvFiles)
        Me.WizardPage2.Controls.Add(Me.RadioButtonLoadSelected)
        Me.WizardPage2.Controls.Add(Me.RadioButtonLoadAll)
        Me.WizardPage2.HelpText = ""
        Me.WizardPage2.Name = "WizardPage2"
        Me.WizardPage2.Size = New System.Drawing.Size(416, 299)
        Me.WizardPage2.TabIndex = 1
        Me.WizardPage2.Text = "Select CSV files to load"
        '
        'LabelChunkType
        '
        Me.LabelChunkType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelChunkType.AutoSize = True
        Me.LabelChunkType.Location = New System.Drawing.Point(22, 274)
        Me.LabelChunkType.Name = "LabelChunkType"
        Me.LabelChunkType.Size = New System.Drawing.Size(68, 15)
        Me.LabelChunkType.TabIndex = 9
        Me.LabelChunkType.Text = "Chunk type"
        '
        'LabelAddessType
        '
        Me.LabelAddessType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelAddessType.AutoSize = True
        Me.LabelAddessType.Location = New System.Drawing.Point(22, 253)
        Me.LabelAddessType.Name = "LabelAddessType"
        Me.LabelAddessType.Size = New System.Drawing.Size(98, 15)
        Me.LabelAddessType.TabIndex = 7
        Me.LabelAddessType.Text = "LabelAddessType"
        '
        'CheckedListBoxCsvFiles
        '
        Me.CheckedListBoxCsvFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckedListBoxCsvFiles.CheckOnClick = True
        Me.CheckedListBoxCsvFiles.FormattingEnabled = True
        Me.CheckedListBoxCsvFiles.Location = New System.Drawing.Point(25, 53)
        Me.CheckedListBoxCsvFiles.Name = "CheckedListBoxCsvFiles"
        Me.CheckedListBoxCsvFiles.Size = New System.Drawing.Size(345, 184)
        Me.CheckedListBoxCsvFiles.TabIndex = 6
        '
        'RadioButtonLoadSelected
        '
        Me.RadioButtonLoadSelected.AutoSize = True
        Me.RadioButtonLoadSelected.Location = New System.Drawing.Point(11, 26)
        Me.RadioButtonLoadSelected.Name = "RadioButtonLoadSelected"
        Me.RadioButtonLoadSelected.Size = New System.Drawing.Size(121, 19)
        Me.RadioButtonLoadSelected.TabIndex = 1
        Me.RadioButtonLoadSelected.TabStop = True
        Me.RadioButtonLoadSelected.Text = "Load selected files"
        Me.RadioButtonLoadSelected.UseVisualStyleBackColor = True
        '
        'RadioButtonLoadAll
        '
        Me.RadioButtonLoadAll.AutoSize = True
        Me.RadioButtonLoadAll.Location = New System.Drawing.Point(11, 3)
        Me.RadioButtonLoadAll.Name = "RadioButtonLoadAll"
        Me.RadioButtonLoadAll.Size = New System.Drawing.Size(90, 19)
        Me.RadioButtonLoadAll.TabIndex = 0
        Me.RadioButtonLoadAll.TabStop = True
        Me.RadioButtonLoadAll.Text = "Load all files"
        Me.RadioButtonLoadAll.UseVisualStyleBackColor = True
        '
        'WizardPageSelectDatabase
        '
        Me.WizardPageSelectDatabase.Controls.Add(Me.GroupBoxDatabaseDescription)
        Me.WizardPageSelectDatabase.Controls.Add(Me.ListViewDatabase)
        Me.WizardPageSelectDatabase.Name = "WizardPageSelectDatabase"
        Me.WizardPageSelectDatabase.Size = New System.Drawing.Size(416, 299)
        Me.WizardPageSelectDatabase.TabIndex = 2
        Me.WizardPageSelectDatabase.Text = "Select database"
        '
        'GroupBoxDatabaseDescription
        '
        Me.GroupBoxDatabaseDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDatabaseDescription.Controls.Add(Me.TextBoxDatabaseDescription)
        Me.GroupBoxDatabaseDescription.Controls.Add(Me.LabelDatabaseDescription)
        Me.GroupBoxDatabaseDescription.Location = New System.Drawing.Point(3, 168)
        Me.GroupBoxDatabaseDescription.Name = "GroupBoxDatabaseDescription"
        Me.GroupBoxDatabaseDescription.Size = New System.Drawing.Size(397, 117)
        Me.GroupBoxDatabaseDescription.TabIndex = 2
        Me.GroupBoxDatabaseDescription.TabStop = False
        Me.GroupBoxDatabaseDescription.Text = "Description"
        '
        'TextBoxDatabaseDescription
        '
        Me.TextBoxDatabaseDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxDatabaseDescription.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxDatabaseDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxDatabaseDescription.Location = New System.Drawing.Point(11, 21)
        Me.TextBoxDatabaseDescription.Multiline = True
        Me.TextBoxDatabaseDescription.Name = "TextBoxDatabaseDescription"
        Me.TextBoxDatabaseDescription.ReadOnly = True
        Me.TextBoxDatabaseDescription.Size = New System.Drawing.Size(380, 87)
        Me.TextBoxDatabaseDescription.TabIndex = 1
        '
        'LabelDatabaseDescription
        '
        Me.LabelDatabaseDescription.AutoSize = True
        Me.LabelDatabaseDescription.Location = New System.Drawing.Point(8, 20)
        Me.LabelDatabaseDescription.Name = "LabelDatabaseDescription"
        Me.LabelDatabaseDescription.Size = New System.Drawing.Size(143, 15)
        Me.LabelDatabaseDescription.TabIndex = 0
        Me.LabelDatabaseDescription.Text = "LabelDatabaseDescription"
        Me.LabelDatabaseDescription.Visible = False
        '
        'ListViewDatabase
        '
        Me.ListViewDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ListViewItem1.Tag = "Oracle"
        ListViewItem2.Tag = "PostGIS"
        ListViewItem3.Tag = "SQL Server"
        ListViewItem4.Tag = "ExistingFile"
        ListViewItem5.Tag = "NewFile"
        ListViewItem6.Tag = "SQL Server 2005"
        Me.ListViewDatabase.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6})
        Me.ListViewDatabase.LargeImageList = Me.ImageListDatabases
        Me.ListViewDatabase.Location = New System.Drawing.Point(3, 3)
        Me.ListViewDatabase.Name = "ListViewDatabase"
        Me.ListViewDatabase.Size = New System.Drawing.Size(397, 159)
        Me.ListViewDatabase.TabIndex = 1
        Me.ListViewDatabase.UseCompatibleStateImageBehavior = False
        '
        'ImageListDatabases
        '
        Me.ImageListDatabases.ImageStream = CType(resources.GetObject("ImageListDatabases.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListDatabases.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListDatabases.Images.SetKeyName(0, "POSTGIS.png")
        Me.ImageListDatabases.Images.SetKeyName(1, "ORACLE.png")
        Me.ImageListDatabases.Images.SetKeyName(2, "SQLSERVER.png")
        Me.ImageListDatabases.Images.SetKeyName(3, "EXIST_DB_FILE.png")
        Me.ImageListDatabases.Images.SetKeyName(4, "NEW_DB_FILE.png")
        Me.ImageListDatabases.Images.SetKeyName(5, "SqlServer.bmp")
        '
        'WizardPagePostgisLogin
        '
        Me.WizardPagePostgisLogin.Controls.Add(Me.PanelPostGisTransactionSize)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostgisHost)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostGisTransactionSize)
        Me.WizardPagePostgisLogin.Controls.Add(Me.TextBoxPostgisHost)
        Me.WizardPagePostgisLogin.Controls.Add(Me.ComboBoxPostGisTransactionSize)
        Me.WizardPagePostgisLogin.Controls.Add(Me.TextBoxPostgisPort)
        Me.WizardPagePostgisLogin.Controls.Add(Me.CheckBoxPostgisSavePassword)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostgisPort)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostgisPassword)
        Me.WizardPagePostgisLogin.Controls.Add(Me.TextBoxPostgisDatabase)
        Me.WizardPagePostgisLogin.Controls.Add(Me.TextBoxPostgisPassword)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostgisDatabase)
        Me.WizardPagePostgisLogin.Controls.Add(Me.LabelPostgisUsername)
        Me.WizardPagePostgisLogin.Controls.Add(Me.TextBoxPostgisUsername)
        Me.WizardPagePostgisLogin.Name = "WizardPagePostgisLogin"
        Me.WizardPagePostgisLogin.Size = New System.Drawing.Size(416, 299)
        Me.WizardPagePostgisLogin.TabIndex = 3
        Me.WizardPagePostgisLogin.Text = "Connect to PostGIS"
        '
        'PanelPostGisTransactionSize
        '
        Me.PanelPostGisTransactionSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPostGisTransactionSize.Controls.Add(Me.Label3)
        Me.PanelPostGisTransactionSize.Controls.Add(Me.Label2)
        Me.PanelPostGisTransactionSize.Location = New System.Drawing.Point(235, 216)
        Me.PanelPostGisTransactionSize.Name = "PanelPostGisTransactionSize"
        Me.PanelPostGisTransactionSize.Size = New System.Drawing.Size(178, 80)
        Me.PanelPostGisTransactionSize.TabIndex = 13
        Me.PanelPostGisTransactionSize.Visible = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(41, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(134, 54)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Transaction size not valid"
        '
        'Label2
        '
        Me.Label2.Image = My.Resources.Resources._error
        Me.Label2.Location = New System.Drawing.Point(3, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 32)
        Me.Label2.TabIndex = 0
        '
        'LabelPostgisHost
        '
        Me.LabelPostgisHost.AutoSize = True
        Me.LabelPostgisHost.Location = New System.Drawing.Point(21, 28)
        Me.LabelPostgisHost.Name = "LabelPostgisHost"
        Me.LabelPostgisHost.Size = New System.Drawing.Size(35, 15)
        Me.LabelPostgisHost.TabIndex = 1
        Me.LabelPostgisHost.Text = "Host:"
        '
        'LabelPostGisTransactionSize
        '
        Me.LabelPostGisTransactionSize.AutoSize = True
        Me.LabelPostGisTransactionSize.Location = New System.Drawing.Point(21, 231)
        Me.LabelPostGisTransactionSize.Name = "LabelPostGisTransactionSize"
        Me.LabelPostGisTransactionSize.Size = New System.Drawing.Size(93, 15)
        Me.LabelPostGisTransactionSize.TabIndex = 12
        Me.LabelPostGisTransactionSize.Text = "Transaction size:"
        '
        'TextBoxPostgisHost
        '
        Me.TextBoxPostgisHost.Location = New System.Drawing.Point(121, 25)
        Me.TextBoxPostgisHost.Name = "TextBoxPostgisHost"
        Me.TextBoxPostgisHost.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxPostgisHost.TabIndex = 0
        '
        'ComboBoxPostGisTransactionSize
        '
        Me.ComboBoxPostGisTransactionSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPostGisTransactionSize.FormattingEnabled = True
        Me.ComboBoxPostGisTransactionSize.Items.AddRange(New Object() {"No transactions", "Whole file", "1000", "5000", "10000", "20000", "30000", "40000", "50000"})
        Me.ComboBoxPostGisTransactionSize.Location = New System.Drawing.Point(121, 228)
        Me.ComboBoxPostGisTransactionSize.Name = "ComboBoxPostGisTransactionSize"
        Me.ComboBoxPostGisTransactionSize.Size = New System.Drawing.Size(108, 23)
        Me.ComboBoxPostGisTransactionSize.TabIndex = 11
        '
        'TextBoxPostgisPort
        '
        Me.TextBoxPostgisPort.Location = New System.Drawing.Point(121, 51)
        Me.TextBoxPostgisPort.Name = "TextBoxPostgisPort"
        Me.TextBoxPostgisPort.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxPostgisPort.TabIndex = 2
        '
        'CheckBoxPostgisSavePassword
        '
        Me.CheckBoxPostgisSavePassword.AutoSize = True
        Me.CheckBoxPostgisSavePassword.Location = New System.Drawing.Point(121, 155)
        Me.CheckBoxPostgisSavePassword.Name = "CheckBoxPostgisSavePassword"
        Me.CheckBoxPostgisSavePassword.Size = New System.Drawing.Size(167, 19)
        Me.CheckBoxPostgisSavePassword.TabIndex = 10
        Me.CheckBoxPostgisSavePassword.Text = "Save password (encrypted)"
        Me.CheckBoxPostgisSavePassword.UseVisualStyleBackColor = True
        '
        'LabelPostgisPort
        '
        Me.LabelPostgisPort.AutoSize = True
        Me.LabelPostgisPort.Location = New System.Drawing.Point(21, 54)
        Me.LabelPostgisPort.Name = "LabelPostgisPort"
        Me.LabelPostgisPort.Size = New System.Drawing.Size(77, 15)
        Me.LabelPostgisPort.TabIndex = 3
        Me.LabelPostgisPort.Text = "Port number:"
        '
        'LabelPostgisPassword
        '
        Me.LabelPostgisPassword.AutoSize = True
        Me.LabelPostgisPassword.Location = New System.Drawing.Point(21, 132)
        Me.LabelPostgisPassword.Name = "LabelPostgisPassword"
        Me.LabelPostgisPassword.Size = New System.Drawing.Size(60, 15)
        Me.LabelPostgisPassword.TabIndex = 9
        Me.LabelPostgisPassword.Text = "Password:"
        '
        'TextBoxPostgisDatabase
        '
        Me.TextBoxPostgisDatabase.Location = New System.Drawing.Point(121, 77)
        Me.TextBoxPostgisDatabase.Name = "TextBoxPostgisDatabase"
        Me.TextBoxPostgisDatabase.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxPostgisDatabase.TabIndex = 4
        '
        'TextBoxPostgisPassword
        '
        Me.TextBoxPostgisPassword.Location = New System.Drawing.Point(121, 129)
        Me.TextBoxPostgisPassword.Name = "TextBoxPostgisPassword"
        Me.TextBoxPostgisPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPostgisPassword.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxPostgisPassword.TabIndex = 8
        '
        'LabelPostgisDatabase
        '
        Me.LabelPostgisDatabase.AutoSize = True
        Me.LabelPostgisDatabase.Location = New System.Drawing.Point(21, 80)
        Me.LabelPostgisDatabase.Name = "LabelPostgisDatabase"
        Me.LabelPostgisDatabase.Size = New System.Drawing.Size(58, 15)
        Me.LabelPostgisDatabase.TabIndex = 5
        Me.LabelPostgisDatabase.Text = "Database:"
        '
        'LabelPostgisUsername
        '
        Me.LabelPostgisUsername.AutoSize = True
        Me.LabelPostgisUsername.Location = New System.Drawing.Point(21, 106)
        Me.LabelPostgisUsername.Name = "LabelPostgisUsername"
        Me.LabelPostgisUsername.Size = New System.Drawing.Size(66, 15)
        Me.LabelPostgisUsername.TabIndex = 7
        Me.LabelPostgisUsername.Text = "User name:"
        '
        'TextBoxPostgisUsername
        '
        Me.TextBoxPostgisUsername.Location = New System.Drawing.Point(121, 103)
        Me.TextBoxPostgisUsername.Name = "TextBoxPostgisUsername"
        Me.TextBoxPostgisUsername.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxPostgisUsername.TabIndex = 6
        '
        'WizardPagePremiumSchema
        '
        Me.WizardPagePremiumSchema.Controls.Add(Me.LabelPremiumTablesNewOrExists)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxTruncatePremium)
        Me.WizardPagePremiumSchema.Controls.Add(Me.LabelPremium1)
        Me.WizardPagePremiumSchema.Controls.Add(Me.ButtonCreatePremiumInterfaceTableOptions)
        Me.WizardPagePremiumSchema.Controls.Add(Me.ListBoxPremiumSchema)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxCreatePremiumInterfaceTable)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxRecreateIndexesPremium)
        Me.WizardPagePremiumSchema.Controls.Add(Me.TextBoxPremiumViewNameLPI)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxCreatePremiumViewPAF)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxCreatePremiumViewLPI)
        Me.WizardPagePremiumSchema.Controls.Add(Me.TextBoxPremiumViewNamePAF)
        Me.WizardPagePremiumSchema.Controls.Add(Me.TextBoxTablePrefix)
        Me.WizardPagePremiumSchema.Controls.Add(Me.CheckBoxTablePrefix)
        Me.WizardPagePremiumSchema.Name = "WizardPagePremiumSchema"
        Me.WizardPagePremiumSchema.Size = New System.Drawing.Size(416, 299)
        Me.WizardPagePremiumSchema.TabIndex = 4
        Me.WizardPagePremiumSchema.Text = "AddressBase Premium Schema"
        '
        'LabelPremiumTablesNewOrExists
        '
        Me.LabelPremiumTablesNewOrExists.AutoSize = True
        Me.LabelPremiumTablesNewOrExists.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LabelPremiumTablesNewOrExists.Location = New System.Drawing.Point(32, 175)
        Me.LabelPremiumTablesNewOrExists.Name = "LabelPremiumTablesNewOrExists"
        Me.LabelPremiumTablesNewOrExists.Size = New System.Drawing.Size(109, 15)
        Me.LabelPremiumTablesNewOrExists.TabIndex = 11
        Me.LabelPremiumTablesNewOrExists.Text = "(Tables exist or not)"
        '
        'CheckBoxTruncatePremium
        '
        Me.CheckBoxTruncatePremium.AutoSize = True
        Me.CheckBoxTruncatePremium.Location = New System.Drawing.Point(35, 277)
        Me.CheckBoxTruncatePremium.Name = "CheckBoxTruncatePremium"
        Me.CheckBoxTruncatePremium.Size = New System.Drawing.Size(169, 19)
        Me.CheckBoxTruncatePremium.TabIndex = 10
        Me.CheckBoxTruncatePremium.Text = "Truncate tables before load"
        Me.CheckBoxTruncatePremium.UseVisualStyleBackColor = True
        Me.CheckBoxTruncatePremium.Visible = False
        '
        'LabelPremium1
        '
        Me.LabelPremium1.AutoSize = True
        Me.LabelPremium1.Location = New System.Drawing.Point(12, 0)
        Me.LabelPremium1.Name = "LabelPremium1"
        Me.LabelPremium1.Size = New System.Drawing.Size(291, 15)
        Me.LabelPremium1.TabIndex = 1
        Me.LabelPremium1.Text = "AddressBase data will be loaded into the tables below:"
        '
        'ButtonCreatePremiumInterfaceTableOptions
        '
        Me.ButtonCreatePremiumInterfaceTableOptions.Location = New System.Drawing.Point(343, 192)
        Me.ButtonCreatePremiumInterfaceTableOptions.Name = "ButtonCreatePremiumInterfaceTableOptions"
        Me.ButtonCreatePremiumInterfaceTableOptions.Size = New System.Drawing.Size(63, 28)
        Me.ButtonCreatePremiumInterfaceTableOptions.TabIndex = 9
        Me.ButtonCreatePremiumInterfaceTableOptions.Text = "Options"
        Me.ButtonCreatePremiumInterfaceTableOptions.UseVisualStyleBackColor = True
        '
        'ListBoxPremiumSchema
        '
        Me.ListBoxPremiumSchema.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxPremiumSchema.FormattingEnabled = True
        Me.ListBoxPremiumSchema.ItemHeight = 15
        Me.ListBoxPremiumSchema.Location = New System.Drawing.Point(35, 48)
        Me.ListBoxPremiumSchema.Name = "ListBoxPremiumSchema"
        Me.ListBoxPremiumSchema.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ListBoxPremiumSchema.Size = New System.Drawing.Size(371, 124)
        Me.ListBoxPremiumSchema.Sorted = True
        Me.ListBoxPremiumSchema.TabIndex = 0
        Me.ListBoxPremiumSchema.TabStop = False
        '
        'CheckBoxCreatePremiumInterfaceTable
        '
        Me.CheckBoxCreatePremiumInterfaceTable.AutoSize = True
        Me.CheckBoxCreatePremiumInterfaceTable.Location = New System.Drawing.Point(206, 198)
        Me.CheckBoxCreatePremiumInterfaceTable.Name = "CheckBoxCreatePremiumInterfaceTable"
        Me.CheckBoxCreatePremiumInterfaceTable.Size = New System.Drawing.Size(131, 19)
        Me.CheckBoxCreatePremiumInterfaceTable.TabIndex = 8
        Me.CheckBoxCreatePremiumInterfaceTable.Text = "Build interface table"
        Me.CheckBoxCreatePremiumInterfaceTable.UseVisualStyleBackColor = True
        '
        'CheckBoxRecreateIndexesPremium
        '
        Me.CheckBoxRecreateIndexesPremium.AutoSize = True
        Me.CheckBoxRecreateIndexesPremium.Location = New System.Drawing.Point(35, 198)
        Me.CheckBoxRecreateIndexesPremium.Name = "CheckBoxRecreateIndexesPremium"
        Me.CheckBoxRecreateIndexesPremium.Size = New System.Drawing.Size(157, 19)
        Me.CheckBoxRecreateIndexesPremium.TabIndex = 3
        Me.CheckBoxRecreateIndexesPremium.Text = "Drop and rebuild indexes"
        Me.CheckBoxRecreateIndexesPremium.UseVisualStyleBackColor = True
        Me.CheckBoxRecreateIndexesPremium.Visible = False
        '
        'TextBoxPremiumViewNameLPI
        '
        Me.TextBoxPremiumViewNameLPI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPremiumViewNameLPI.Location = New System.Drawing.Point(206, 250)
        Me.TextBoxPremiumViewNameLPI.Name = "TextBoxPremiumViewNameLPI"
        Me.TextBoxPremiumViewNameLPI.Size = New System.Drawing.Size(200, 23)
        Me.TextBoxPremiumViewNameLPI.TabIndex = 7
        '
        'CheckBoxCreatePremiumViewPAF
        '
        Me.CheckBoxCreatePremiumViewPAF.AutoSize = True
        Me.CheckBoxCreatePremiumViewPAF.Location = New System.Drawing.Point(35, 225)
        Me.CheckBoxCreatePremiumViewPAF.Name = "CheckBoxCreatePremiumViewPAF"
        Me.CheckBoxCreatePremiumViewPAF.Size = New System.Drawing.Size(164, 19)
        Me.CheckBoxCreatePremiumViewPAF.TabIndex = 4
        Me.CheckBoxCreatePremiumViewPAF.Text = "Create PAF gazetteer view:"
        Me.CheckBoxCreatePremiumViewPAF.UseVisualStyleBackColor = True
        '
        'CheckBoxCreatePremiumViewLPI
        '
        Me.CheckBoxCreatePremiumViewLPI.AutoSize = True
        Me.CheckBoxCreatePremiumViewLPI.Location = New System.Drawing.Point(35, 252)
        Me.CheckBoxCreatePremiumViewLPI.Name = "CheckBoxCreatePremiumViewLPI"
        Me.CheckBoxCreatePremiumViewLPI.Size = New System.Drawing.Size(160, 19)
        Me.CheckBoxCreatePremiumViewLPI.TabIndex = 6
        Me.CheckBoxCreatePremiumViewLPI.Text = "Create LPI gazetteer view:"
        Me.CheckBoxCreatePremiumViewLPI.UseVisualStyleBackColor = True
        '
        'TextBoxPremiumViewNamePAF
        '
        Me.TextBoxPremiumViewNamePAF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPremiumViewNamePAF.Location = New System.Drawing.Point(206, 223)
        Me.TextBoxPremiumViewNamePAF.Name = "TextBoxPremiumViewNamePAF"
        Me.TextBoxPremiumViewNamePAF.Size = New System.Drawing.Size(200, 23)
        Me.TextBoxPremiumViewNamePAF.TabIndex = 5
        '
        'TextBoxTablePrefix
        '
        Me.TextBoxTablePrefix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTablePrefix.Location = New System.Drawing.Point(192, 20)
        Me.TextBoxTablePrefix.MaxLength = 50
        Me.TextBoxTablePrefix.Name = "TextBoxTablePrefix"
        Me.TextBoxTablePrefix.Size = New System.Drawing.Size(95, 23)
        Me.TextBoxTablePrefix.TabIndex = 2
        '
        'CheckBoxTablePrefix
        '
        Me.CheckBoxTablePrefix.AutoSize = True
        Me.CheckBoxTablePrefix.Location = New System.Drawing.Point(35, 22)
        Me.CheckBoxTablePrefix.Name = "CheckBoxTablePrefix"
        Me.CheckBoxTablePrefix.Size = New System.Drawing.Size(151, 19)
        Me.CheckBoxTablePrefix.TabIndex = 1
        Me.CheckBoxTablePrefix.Text = "Prefix table names with:"
        Me.CheckBoxTablePrefix.UseVisualStyleBackColor = True
        '
        'FinishPage1
        '
        Me.FinishPage1.Controls.Add(Me.LabelFinishPageHelp)
        Me.FinishPage1.Controls.Add(Me.PanelFinishPageInfo)
        Me.FinishPage1.Controls.Add(Me.ListBoxLog)
        Me.FinishPage1.Controls.Add(Me.LabelProgress)
        Me.FinishPage1.Controls.Add(Me.LabelFileNo)
        Me.FinishPage1.Controls.Add(Me.ProgressBar1)
        Me.FinishPage1.HelpText = ""
        Me.FinishPage1.IsFinishPage = True
        Me.FinishPage1.Name = "FinishPage1"
        Me.FinishPage1.Size = New System.Drawing.Size(416, 299)
        Me.FinishPage1.TabIndex = 5
        Me.FinishPage1.Text = "Load the data"
        '
        'LabelFinishPageHelp
        '
        Me.LabelFinishPageHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelFinishPageHelp.AutoSize = True
        Me.LabelFinishPageHelp.Location = New System.Drawing.Point(5, 279)
        Me.LabelFinishPageHelp.Name = "LabelFinishPageHelp"
        Me.LabelFinishPageHelp.Size = New System.Drawing.Size(218, 15)
        Me.LabelFinishPageHelp.TabIndex = 16
        Me.LabelFinishPageHelp.Text = "To load the AddressBase data, click Start"
        '
        'PanelFinishPageInfo
        '
        Me.PanelFinishPageInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelFinishPageInfo.Controls.Add(Me.LabelFinishPageInfoText)
        Me.PanelFinishPageInfo.Controls.Add(Me.LabelFinishPageInfoIcon)
        Me.PanelFinishPageInfo.Location = New System.Drawing.Point(30, 145)
        Me.PanelFinishPageInfo.Name = "PanelFinishPageInfo"
        Me.PanelFinishPageInfo.Size = New System.Drawing.Size(358, 64)
        Me.PanelFinishPageInfo.TabIndex = 14
        Me.PanelFinishPageInfo.Visible = False
        '
        'LabelFinishPageInfoText
        '
        Me.LabelFinishPageInfoText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFinishPageInfoText.Location = New System.Drawing.Point(41, 6)
        Me.LabelFinishPageInfoText.Name = "LabelFinishPageInfoText"
        Me.LabelFinishPageInfoText.Size = New System.Drawing.Size(314, 48)
        Me.LabelFinishPageInfoText.TabIndex = 1
        Me.LabelFinishPageInfoText.Text = "Data error caused transaction rollback - data has been discarded. Run without tra" & _
            "nsactions to load maximum amount of data possible."
        '
        'LabelFinishPageInfoIcon
        '
        Me.LabelFinishPageInfoIcon.Image = My.Resources.Resources.warning
        Me.LabelFinishPageInfoIcon.Location = New System.Drawing.Point(3, 6)
        Me.LabelFinishPageInfoIcon.Name = "LabelFinishPageInfoIcon"
        Me.LabelFinishPageInfoIcon.Size = New System.Drawing.Size(32, 32)
        Me.LabelFinishPageInfoIcon.TabIndex = 0
        '
        'ListBoxLog
        '
        Me.ListBoxLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxLog.FormattingEnabled = True
        Me.ListBoxLog.ItemHeight = 15
        Me.ListBoxLog.Location = New System.Drawing.Point(30, 1)
        Me.ListBoxLog.Name = "ListBoxLog"
        Me.ListBoxLog.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ListBoxLog.Size = New System.Drawing.Size(358, 139)
        Me.ListBoxLog.TabIndex = 3
        Me.ListBoxLog.Visible = False
        '
        'LabelProgress
        '
        Me.LabelProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelProgress.AutoSize = True
        Me.LabelProgress.Location = New System.Drawing.Point(27, 235)
        Me.LabelProgress.Name = "LabelProgress"
        Me.LabelProgress.Size = New System.Drawing.Size(52, 15)
        Me.LabelProgress.TabIndex = 0
        Me.LabelProgress.Text = "Progress"
        Me.LabelProgress.Visible = False
        '
        'LabelFileNo
        '
        Me.LabelFileNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelFileNo.AutoSize = True
        Me.LabelFileNo.Location = New System.Drawing.Point(27, 212)
        Me.LabelFileNo.Name = "LabelFileNo"
        Me.LabelFileNo.Size = New System.Drawing.Size(60, 15)
        Me.LabelFileNo.TabIndex = 2
        Me.LabelFileNo.Text = "File 1 of N"
        Me.LabelFileNo.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(30, 254)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(358, 18)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Visible = False
        '
        'WizardPageOracleLogin
        '
        Me.WizardPageOracleLogin.Controls.Add(Me.PanelOracleTransactionSize)
        Me.WizardPageOracleLogin.Controls.Add(Me.TextBoxOracleUser)
        Me.WizardPageOracleLogin.Controls.Add(Me.LabelOracleTransactionSize)
        Me.WizardPageOracleLogin.Controls.Add(Me.Label6)
        Me.WizardPageOracleLogin.Controls.Add(Me.ComboBoxOracleTransactionSize)
        Me.WizardPageOracleLogin.Controls.Add(Me.TextBoxOraclePassword)
        Me.WizardPageOracleLogin.Controls.Add(Me.CheckBoxOracleSavePassword)
        Me.WizardPageOracleLogin.Controls.Add(Me.Label7)
        Me.WizardPageOracleLogin.Controls.Add(Me.Label8)
        Me.WizardPageOracleLogin.Controls.Add(Me.TextBoxOracleServer)
        Me.WizardPageOracleLogin.Name = "WizardPageOracleLogin"
        Me.WizardPageOracleLogin.Size = New System.Drawing.Size(416, 299)
        Me.WizardPageOracleLogin.TabIndex = 6
        Me.WizardPageOracleLogin.Text = "Connect to Oracle"
        '
        'PanelOracleTransactionSize
        '
        Me.PanelOracleTransactionSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelOracleTransactionSize.Controls.Add(Me.Label9)
        Me.PanelOracleTransactionSize.Controls.Add(Me.Label10)
        Me.PanelOracleTransactionSize.Location = New System.Drawing.Point(223, 216)
        Me.PanelOracleTransactionSize.Name = "PanelOracleTransactionSize"
        Me.PanelOracleTransactionSize.Size = New System.Drawing.Size(178, 80)
        Me.PanelOracleTransactionSize.TabIndex = 20
        Me.PanelOracleTransactionSize.Visible = False
        '
        'Label9
        '
        Me.Label9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.Location = New System.Drawing.Point(41, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(134, 54)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Transaction size not valid"
        '
        'Label10
        '
        Me.Label10.Image = My.Resources.Resources._error
        Me.Label10.Location = New System.Drawing.Point(3, 7)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(32, 32)
        Me.Label10.TabIndex = 0
        '
        'TextBoxOracleUser
        '
        Me.TextBoxOracleUser.Location = New System.Drawing.Point(108, 21)
        Me.TextBoxOracleUser.Name = "TextBoxOracleUser"
        Me.TextBoxOracleUser.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxOracleUser.TabIndex = 11
        '
        'LabelOracleTransactionSize
        '
        Me.LabelOracleTransactionSize.AutoSize = True
        Me.LabelOracleTransactionSize.Location = New System.Drawing.Point(8, 227)
        Me.LabelOracleTransactionSize.Name = "LabelOracleTransactionSize"
        Me.LabelOracleTransactionSize.Size = New System.Drawing.Size(93, 15)
        Me.LabelOracleTransactionSize.TabIndex = 19
        Me.LabelOracleTransactionSize.Text = "Transaction size:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 15)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "User:"
        '
        'ComboBoxOracleTransactionSize
        '
        Me.ComboBoxOracleTransactionSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOracleTransactionSize.FormattingEnabled = True
        Me.ComboBoxOracleTransactionSize.Items.AddRange(New Object() {"No transactions", "Whole file", "1000", "5000", "10000", "20000", "30000", "40000", "50000"})
        Me.ComboBoxOracleTransactionSize.Location = New System.Drawing.Point(108, 224)
        Me.ComboBoxOracleTransactionSize.Name = "ComboBoxOracleTransactionSize"
        Me.ComboBoxOracleTransactionSize.Size = New System.Drawing.Size(109, 23)
        Me.ComboBoxOracleTransactionSize.TabIndex = 18
        '
        'TextBoxOraclePassword
        '
        Me.TextBoxOraclePassword.Location = New System.Drawing.Point(108, 47)
        Me.TextBoxOraclePassword.Name = "TextBoxOraclePassword"
        Me.TextBoxOraclePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxOraclePassword.Size = New System.Drawing.Size(109, 23)
        Me.TextBoxOraclePassword.TabIndex = 13
        '
        'CheckBoxOracleSavePassword
        '
        Me.CheckBoxOracleSavePassword.AutoSize = True
        Me.CheckBoxOracleSavePassword.Location = New System.Drawing.Point(108, 99)
        Me.CheckBoxOracleSavePassword.Name = "CheckBoxOracleSavePassword"
        Me.CheckBoxOracleSavePassword.Size = New System.Drawing.Size(167, 19)
        Me.CheckBoxOracleSavePassword.TabIndex = 17
        Me.CheckBoxOracleSavePassword.Text = "Save password (encrypted)"
        Me.CheckBoxOracleSavePassword.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 15)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Password:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 76)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(42, 15)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Server:"
        '
        'TextBoxOracleServer
        '
        Me.TextBoxOracleServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOracleServer.Location = New System.Drawing.Point(108, 73)
        Me.TextBoxOracleServer.Name = "TextBoxOracleServer"
        Me.TextBoxOracleServer.Size = New System.Drawing.Size(255, 23)
        Me.TextBoxOracleServer.TabIndex = 15
        '
        'WizardPageSqlServerLogin
        '
        Me.WizardPageSqlServerLogin.Controls.Add(Me.PanelSqlServerTransactionSize)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.CheckBoxBulkCopy)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.Label11)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.CheckBoxSqlSavePassword)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.LabelSqlServerTransactionSize)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.TextBoxSqlUsername)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.ComboBoxSqlServerTransactionSize)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.TextBoxSqlUserPassword)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.ButtonRefresh)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.Label12)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.ComboBoxSqlServer)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.Label13)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.Label14)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.RadioButtonWindowsAuthentication)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.ComboBoxSqlCatalog)
        Me.WizardPageSqlServerLogin.Controls.Add(Me.RadioButtonSqlLogin)
        Me.WizardPageSqlServerLogin.Name = "WizardPageSqlServerLogin"
        Me.WizardPageSqlServerLogin.Size = New System.Drawing.Size(416, 299)
        Me.WizardPageSqlServerLogin.TabIndex = 7
        Me.WizardPageSqlServerLogin.Text = "Connect to SQL Server"
        '
        'PanelSqlServerTransactionSize
        '
        Me.PanelSqlServerTransactionSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSqlServerTransactionSize.Controls.Add(Me.Label15)
        Me.PanelSqlServerTransactionSize.Controls.Add(Me.Label16)
        Me.PanelSqlServerTransactionSize.Location = New System.Drawing.Point(216, 212)
        Me.PanelSqlServerTransactionSize.Name = "PanelSqlServerTransactionSize"
        Me.PanelSqlServerTransactionSize.Size = New System.Drawing.Size(178, 44)
        Me.PanelSqlServerTransactionSize.TabIndex = 124
        Me.PanelSqlServerTransactionSize.Visible = False
        '
        'Label15
        '
        Me.Label15.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.Location = New System.Drawing.Point(41, 15)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(134, 18)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Size not valid"
        '
        'Label16
        '
        Me.Label16.Image = My.Resources.Resources._error
        Me.Label16.Location = New System.Drawing.Point(3, 7)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 32)
        Me.Label16.TabIndex = 0
        '
        'CheckBoxBulkCopy
        '
        Me.CheckBoxBulkCopy.AutoSize = True
        Me.CheckBoxBulkCopy.Location = New System.Drawing.Point(84, 253)
        Me.CheckBoxBulkCopy.Name = "CheckBoxBulkCopy"
        Me.CheckBoxBulkCopy.Size = New System.Drawing.Size(126, 19)
        Me.CheckBoxBulkCopy.TabIndex = 123
        Me.CheckBoxBulkCopy.Text = "Use SQL Bulk Copy"
        Me.CheckBoxBulkCopy.UseVisualStyleBackColor = True
        Me.CheckBoxBulkCopy.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 24)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(42, 15)
        Me.Label11.TabIndex = 111
        Me.Label11.Text = "Server:"
        '
        'CheckBoxSqlSavePassword
        '
        Me.CheckBoxSqlSavePassword.AutoSize = True
        Me.CheckBoxSqlSavePassword.Location = New System.Drawing.Point(108, 147)
        Me.CheckBoxSqlSavePassword.Name = "CheckBoxSqlSavePassword"
        Me.CheckBoxSqlSavePassword.Size = New System.Drawing.Size(167, 19)
        Me.CheckBoxSqlSavePassword.TabIndex = 7
        Me.CheckBoxSqlSavePassword.Text = "Save password (encrypted)"
        Me.CheckBoxSqlSavePassword.UseVisualStyleBackColor = True
        '
        'LabelSqlServerTransactionSize
        '
        Me.LabelSqlServerTransactionSize.AutoSize = True
        Me.LabelSqlServerTransactionSize.Location = New System.Drawing.Point(8, 227)
        Me.LabelSqlServerTransactionSize.Name = "LabelSqlServerTransactionSize"
        Me.LabelSqlServerTransactionSize.Size = New System.Drawing.Size(62, 15)
        Me.LabelSqlServerTransactionSize.TabIndex = 121
        Me.LabelSqlServerTransactionSize.Text = "Batch size:"
        '
        'TextBoxSqlUsername
        '
        Me.TextBoxSqlUsername.Location = New System.Drawing.Point(108, 95)
        Me.TextBoxSqlUsername.Name = "TextBoxSqlUsername"
        Me.TextBoxSqlUsername.Size = New System.Drawing.Size(102, 23)
        Me.TextBoxSqlUsername.TabIndex = 5
        '
        'ComboBoxSqlServerTransactionSize
        '
        Me.ComboBoxSqlServerTransactionSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSqlServerTransactionSize.FormattingEnabled = True
        Me.ComboBoxSqlServerTransactionSize.Items.AddRange(New Object() {"No transactions", "Whole file", "1000", "5000", "10000", "20000", "30000", "40000", "50000"})
        Me.ComboBoxSqlServerTransactionSize.Location = New System.Drawing.Point(84, 224)
        Me.ComboBoxSqlServerTransactionSize.Name = "ComboBoxSqlServerTransactionSize"
        Me.ComboBoxSqlServerTransactionSize.Size = New System.Drawing.Size(108, 23)
        Me.ComboBoxSqlServerTransactionSize.TabIndex = 120
        '
        'TextBoxSqlUserPassword
        '
        Me.TextBoxSqlUserPassword.Location = New System.Drawing.Point(108, 121)
        Me.TextBoxSqlUserPassword.Name = "TextBoxSqlUserPassword"
        Me.TextBoxSqlUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxSqlUserPassword.Size = New System.Drawing.Size(102, 23)
        Me.TextBoxSqlUserPassword.TabIndex = 6
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Location = New System.Drawing.Point(282, 19)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(62, 22)
        Me.ButtonRefresh.TabIndex = 2
        Me.ButtonRefresh.Text = "Refresh"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(28, 98)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(63, 15)
        Me.Label12.TabIndex = 115
        Me.Label12.Text = "Username:"
        '
        'ComboBoxSqlServer
        '
        Me.ComboBoxSqlServer.FormattingEnabled = True
        Me.ComboBoxSqlServer.Location = New System.Drawing.Point(84, 21)
        Me.ComboBoxSqlServer.Name = "ComboBoxSqlServer"
        Me.ComboBoxSqlServer.Size = New System.Drawing.Size(192, 23)
        Me.ComboBoxSqlServer.Sorted = True
        Me.ComboBoxSqlServer.TabIndex = 0
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(28, 124)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 15)
        Me.Label13.TabIndex = 116
        Me.Label13.Text = "Password:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 178)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(58, 15)
        Me.Label14.TabIndex = 119
        Me.Label14.Text = "Database:"
        '
        'RadioButtonWindowsAuthentication
        '
        Me.RadioButtonWindowsAuthentication.AutoSize = True
        Me.RadioButtonWindowsAuthentication.Checked = True
        Me.RadioButtonWindowsAuthentication.Location = New System.Drawing.Point(11, 47)
        Me.RadioButtonWindowsAuthentication.Name = "RadioButtonWindowsAuthentication"
        Me.RadioButtonWindowsAuthentication.Size = New System.Drawing.Size(216, 19)
        Me.RadioButtonWindowsAuthentication.TabIndex = 3
        Me.RadioButtonWindowsAuthentication.TabStop = True
        Me.RadioButtonWindowsAuthentication.Text = "Use Windows NT Integrated security"
        Me.RadioButtonWindowsAuthentication.UseVisualStyleBackColor = True
        '
        'ComboBoxSqlCatalog
        '
        Me.ComboBoxSqlCatalog.FormattingEnabled = True
        Me.ComboBoxSqlCatalog.Location = New System.Drawing.Point(84, 175)
        Me.ComboBoxSqlCatalog.Name = "ComboBoxSqlCatalog"
        Me.ComboBoxSqlCatalog.Size = New System.Drawing.Size(192, 23)
        Me.ComboBoxSqlCatalog.Sorted = True
        Me.ComboBoxSqlCatalog.TabIndex = 8
        '
        'RadioButtonSqlLogin
        '
        Me.RadioButtonSqlLogin.AutoSize = True
        Me.RadioButtonSqlLogin.Location = New System.Drawing.Point(11, 72)
        Me.RadioButtonSqlLogin.Name = "RadioButtonSqlLogin"
        Me.RadioButtonSqlLogin.Size = New System.Drawing.Size(233, 19)
        Me.RadioButtonSqlLogin.TabIndex = 4
        Me.RadioButtonSqlLogin.TabStop = True
        Me.RadioButtonSqlLogin.Text = "Use a specific user name and password:"
        Me.RadioButtonSqlLogin.UseVisualStyleBackColor = True
        '
        'WizardPageSelectSpatialTable
        '
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.CheckBoxFullTextIndex)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.LabelTableNewOrExists)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.CheckBoxTruncate)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.TextBoxGazetteerViewName)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.ComboBoxSpatialTables)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.CheckBoxGazetteerView)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.LabelSpatialTable1)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.CheckBoxRecreateIndexes)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.LabelSpatialTable2)
        Me.WizardPageSelectSpatialTable.Controls.Add(Me.LabelSpatialTable3)
        Me.WizardPageSelectSpatialTable.Name = "WizardPageSelectSpatialTable"
        Me.WizardPageSelectSpatialTable.NextPage = Me.FinishPage1
        Me.WizardPageSelectSpatialTable.Size = New System.Drawing.Size(416, 299)
        Me.WizardPageSelectSpatialTable.TabIndex = 8
        Me.WizardPageSelectSpatialTable.Text = "Select table"
        '
        'CheckBoxFullTextIndex
        '
        Me.CheckBoxFullTextIndex.AutoSize = True
        Me.CheckBoxFullTextIndex.Location = New System.Drawing.Point(31, 194)
        Me.CheckBoxFullTextIndex.Name = "CheckBoxFullTextIndex"
        Me.CheckBoxFullTextIndex.Size = New System.Drawing.Size(133, 19)
        Me.CheckBoxFullTextIndex.TabIndex = 8
        Me.CheckBoxFullTextIndex.Text = "Create full text index"
        Me.CheckBoxFullTextIndex.UseVisualStyleBackColor = True
        Me.CheckBoxFullTextIndex.Visible = False
        '
        'LabelTableNewOrExists
        '
        Me.LabelTableNewOrExists.AutoSize = True
        Me.LabelTableNewOrExists.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LabelTableNewOrExists.Location = New System.Drawing.Point(28, 115)
        Me.LabelTableNewOrExists.Name = "LabelTableNewOrExists"
        Me.LabelTableNewOrExists.Size = New System.Drawing.Size(107, 15)
        Me.LabelTableNewOrExists.TabIndex = 9
        Me.LabelTableNewOrExists.Text = "(table exists or not)"
        Me.LabelTableNewOrExists.Visible = False
        '
        'CheckBoxTruncate
        '
        Me.CheckBoxTruncate.AutoSize = True
        Me.CheckBoxTruncate.Location = New System.Drawing.Point(31, 222)
        Me.CheckBoxTruncate.Name = "CheckBoxTruncate"
        Me.CheckBoxTruncate.Size = New System.Drawing.Size(164, 19)
        Me.CheckBoxTruncate.TabIndex = 9
        Me.CheckBoxTruncate.Text = "Truncate table before load"
        Me.CheckBoxTruncate.UseVisualStyleBackColor = True
        Me.CheckBoxTruncate.Visible = False
        '
        'TextBoxGazetteerViewName
        '
        Me.TextBoxGazetteerViewName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxGazetteerViewName.Location = New System.Drawing.Point(178, 164)
        Me.TextBoxGazetteerViewName.Name = "TextBoxGazetteerViewName"
        Me.TextBoxGazetteerViewName.Size = New System.Drawing.Size(193, 23)
        Me.TextBoxGazetteerViewName.TabIndex = 7
        '
        'ComboBoxSpatialTables
        '
        Me.ComboBoxSpatialTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxSpatialTables.FormattingEnabled = True
        Me.ComboBoxSpatialTables.Location = New System.Drawing.Point(31, 89)
        Me.ComboBoxSpatialTables.Name = "ComboBoxSpatialTables"
        Me.ComboBoxSpatialTables.Size = New System.Drawing.Size(340, 23)
        Me.ComboBoxSpatialTables.TabIndex = 0
        '
        'CheckBoxGazetteerView
        '
        Me.CheckBoxGazetteerView.AutoSize = True
        Me.CheckBoxGazetteerView.Location = New System.Drawing.Point(31, 166)
        Me.CheckBoxGazetteerView.Name = "CheckBoxGazetteerView"
        Me.CheckBoxGazetteerView.Size = New System.Drawing.Size(141, 19)
        Me.CheckBoxGazetteerView.TabIndex = 6
        Me.CheckBoxGazetteerView.Text = "Create gazetteer view:"
        Me.CheckBoxGazetteerView.UseVisualStyleBackColor = True
        '
        'LabelSpatialTable1
        '
        Me.LabelSpatialTable1.AutoSize = True
        Me.LabelSpatialTable1.Location = New System.Drawing.Point(8, 24)
        Me.LabelSpatialTable1.Name = "LabelSpatialTable1"
        Me.LabelSpatialTable1.Size = New System.Drawing.Size(144, 15)
        Me.LabelSpatialTable1.TabIndex = 1
        Me.LabelSpatialTable1.Text = "Select table to add data to"
        '
        'CheckBoxRecreateIndexes
        '
        Me.CheckBoxRecreateIndexes.AutoSize = True
        Me.CheckBoxRecreateIndexes.Location = New System.Drawing.Point(31, 139)
        Me.CheckBoxRecreateIndexes.Name = "CheckBoxRecreateIndexes"
        Me.CheckBoxRecreateIndexes.Size = New System.Drawing.Size(157, 19)
        Me.CheckBoxRecreateIndexes.TabIndex = 4
        Me.CheckBoxRecreateIndexes.Text = "Drop and rebuild indexes"
        Me.CheckBoxRecreateIndexes.UseVisualStyleBackColor = True
        Me.CheckBoxRecreateIndexes.Visible = False
        '
        'LabelSpatialTable2
        '
        Me.LabelSpatialTable2.AutoSize = True
        Me.LabelSpatialTable2.Location = New System.Drawing.Point(8, 42)
        Me.LabelSpatialTable2.Name = "LabelSpatialTable2"
        Me.LabelSpatialTable2.Size = New System.Drawing.Size(23, 15)
        Me.LabelSpatialTable2.TabIndex = 2
        Me.LabelSpatialTable2.Text = "OR"
        '
        'LabelSpatialTable3
        '
        Me.LabelSpatialTable3.AutoSize = True
        Me.LabelSpatialTable3.Location = New System.Drawing.Point(8, 59)
        Me.LabelSpatialTable3.Name = "LabelSpatialTable3"
        Me.LabelSpatialTable3.Size = New System.Drawing.Size(236, 15)
        Me.LabelSpatialTable3.TabIndex = 3
        Me.LabelSpatialTable3.Text = "enter the name of a new table to be created"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FormAero
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 452)
        Me.Controls.Add(Me.Wizard1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormAero"
        Me.Text = "FormAero"
        CType(Me.Wizard1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage1.ResumeLayout(False)
        Me.WizardPage1.PerformLayout()
        Me.GroupBoxWorkspace.ResumeLayout(False)
        Me.GroupBoxWorkspace.PerformLayout()
        Me.WizardPage2.ResumeLayout(False)
        Me.WizardPage2.PerformLayout()
        Me.WizardPageSelectDatabase.ResumeLayout(False)
        Me.GroupBoxDatabaseDescription.ResumeLayout(False)
        Me.GroupBoxDatabaseDescription.PerformLayout()
        Me.WizardPagePostgisLogin.ResumeLayout(False)
        Me.WizardPagePostgisLogin.PerformLayout()
        Me.PanelPostGisTransactionSize.ResumeLayout(False)
        Me.WizardPagePremiumSchema.ResumeLayout(False)
        Me.WizardPagePremiumSchema.PerformLayout()
        Me.FinishPage1.ResumeLayout(False)
        Me.FinishPage1.PerformLayout()
        Me.PanelFinishPageInfo.ResumeLayout(False)
        Me.WizardPageOracleLogin.ResumeLayout(False)
        Me.WizardPageOracleLogin.PerformLayout()
        Me.PanelOracleTransactionSize.ResumeLayout(False)
        Me.WizardPageSqlServerLogin.ResumeLayout(False)
        Me.WizardPageSqlServerLogin.PerformLayout()
        Me.PanelSqlServerTransactionSize.ResumeLayout(False)
        Me.WizardPageSelectSpatialTable.ResumeLayout(False)
        Me.WizardPageSelectSpatialTable.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
