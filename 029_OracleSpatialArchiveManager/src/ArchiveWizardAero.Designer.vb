<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArchiveWizardAero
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveWizardAero))
        Me.WizardControl1 = New AeroWizard.WizardControl()
        Me.WizardPage1_Intro = New AeroWizard.WizardPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.WizardPage2_Owner = New AeroWizard.WizardPage()
        Me.LabelOracleSpatialOwnerTest = New System.Windows.Forms.Label()
        Me.ButtonTestOracleSpatialUserLogin = New System.Windows.Forms.Button()
        Me.LabelSpatialOwnerUserName = New System.Windows.Forms.Label()
        Me.TextBoxOracleServer = New System.Windows.Forms.TextBox()
        Me.TextBoxOracleSpatialOwnerPassword = New System.Windows.Forms.TextBox()
        Me.LabelSpatialOwnerServer = New System.Windows.Forms.Label()
        Me.TextBoxOracleSpatialOwnerUserName = New System.Windows.Forms.TextBox()
        Me.LabelSpatialOwnerPassword = New System.Windows.Forms.Label()
        Me.LabelSpatialOwnerIntro = New System.Windows.Forms.Label()
        Me.WizardPage3_User = New AeroWizard.WizardPage()
        Me.LabelSystemUserLoginMessage = New System.Windows.Forms.Label()
        Me.ButtonTestDBALogin = New System.Windows.Forms.Button()
        Me.LabelSystemUserUserName = New System.Windows.Forms.Label()
        Me.TextBoxDBAPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxDBAUserName = New System.Windows.Forms.TextBox()
        Me.LabelSystemUserPassword = New System.Windows.Forms.Label()
        Me.LabelSystemUserIntro = New System.Windows.Forms.Label()
        Me.WizardPage4_Archive = New AeroWizard.WizardPage()
        Me.LabelArchiveUserUserName = New System.Windows.Forms.Label()
        Me.TextBoxArchiveUserPassword = New System.Windows.Forms.TextBox()
        Me.TextBoxArchiveUserName = New System.Windows.Forms.TextBox()
        Me.LabelArchiveUserPassword = New System.Windows.Forms.Label()
        Me.LabelArchiveUserIntro = New System.Windows.Forms.Label()
        Me.WizardPage5_Tables = New AeroWizard.WizardPage()
        Me.DataGridViewSpatialTables = New System.Windows.Forms.DataGridView()
        Me.TABLE_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.User_Selection = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ARCHIVED = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.WizardPage6_Tasks = New AeroWizard.WizardPage()
        Me.ListBoxLog = New System.Windows.Forms.ListBox()
        Me.PictureBoxArchiveSelectedTablesFail = New System.Windows.Forms.PictureBox()
        Me.PictureBoxArchiveSelectedTablesPass = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBoxCreateMetadataFail = New System.Windows.Forms.PictureBox()
        Me.PictureBoxCreateMetadataPass = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBoxCreateManagementUserFail = New System.Windows.Forms.PictureBox()
        Me.PictureBoxCreateManagementUserPass = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PictureBoxCreateArchiveUserFail = New System.Windows.Forms.PictureBox()
        Me.PictureBoxCreateArchiveUserPass = New System.Windows.Forms.PictureBox()
        Me.LabelCreateArchiveUser = New System.Windows.Forms.Label()
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage1_Intro.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.WizardPage2_Owner.SuspendLayout()
        Me.WizardPage3_User.SuspendLayout()
        Me.WizardPage4_Archive.SuspendLayout()
        Me.WizardPage5_Tables.SuspendLayout()
        CType(Me.DataGridViewSpatialTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage6_Tasks.SuspendLayout()
        CType(Me.PictureBoxArchiveSelectedTablesFail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxArchiveSelectedTablesPass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateMetadataFail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateMetadataPass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateManagementUserFail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateManagementUserPass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateArchiveUserFail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxCreateArchiveUserPass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.Location = New System.Drawing.Point(0, 0)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.Add(Me.WizardPage1_Intro)
        Me.WizardControl1.Pages.Add(Me.WizardPage2_Owner)
        Me.WizardControl1.Pages.Add(Me.WizardPage3_User)
        Me.WizardControl1.Pages.Add(Me.WizardPage4_Archive)
        Me.WizardControl1.Pages.Add(Me.WizardPage5_Tables)
        Me.WizardControl1.Pages.Add(Me.WizardPage6_Tasks)
        Me.WizardControl1.Size = New System.Drawing.Size(489, 355)
        Me.WizardControl1.TabIndex = 0
        '
        'WizardPage1_Intro
        '
        Me.WizardPage1_Intro.Controls.Add(Me.TableLayoutPanel1)
        Me.WizardPage1_Intro.Name = "WizardPage1_Intro"
        Me.WizardPage1_Intro.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage1_Intro.TabIndex = 0
        Me.WizardPage1_Intro.Text = "Welcome to the Talbenor Oracle Spatial Archive Manager"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(442, 202)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.MaximumSize = New System.Drawing.Size(450, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(411, 30)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Use this manager to set up and maintain the archiving of your Oracle Spatial data." & _
    ""
        '
        'WizardPage2_Owner
        '
        Me.WizardPage2_Owner.Controls.Add(Me.LabelOracleSpatialOwnerTest)
        Me.WizardPage2_Owner.Controls.Add(Me.ButtonTestOracleSpatialUserLogin)
        Me.WizardPage2_Owner.Controls.Add(Me.LabelSpatialOwnerUserName)
        Me.WizardPage2_Owner.Controls.Add(Me.TextBoxOracleServer)
        Me.WizardPage2_Owner.Controls.Add(Me.TextBoxOracleSpatialOwnerPassword)
        Me.WizardPage2_Owner.Controls.Add(Me.LabelSpatialOwnerServer)
        Me.WizardPage2_Owner.Controls.Add(Me.TextBoxOracleSpatialOwnerUserName)
        Me.WizardPage2_Owner.Controls.Add(Me.LabelSpatialOwnerPassword)
        Me.WizardPage2_Owner.Controls.Add(Me.LabelSpatialOwnerIntro)
        Me.WizardPage2_Owner.Name = "WizardPage2_Owner"
        Me.WizardPage2_Owner.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage2_Owner.TabIndex = 1
        Me.WizardPage2_Owner.Text = "Oracle Spatial Owner Login Details"
        '
        'LabelOracleSpatialOwnerTest
        '
        Me.LabelOracleSpatialOwnerTest.AutoSize = True
        Me.LabelOracleSpatialOwnerTest.Location = New System.Drawing.Point(118, 170)
        Me.LabelOracleSpatialOwnerTest.MaximumSize = New System.Drawing.Size(300, 0)
        Me.LabelOracleSpatialOwnerTest.Name = "LabelOracleSpatialOwnerTest"
        Me.LabelOracleSpatialOwnerTest.Size = New System.Drawing.Size(146, 15)
        Me.LabelOracleSpatialOwnerTest.TabIndex = 22
        Me.LabelOracleSpatialOwnerTest.Text = "Test result will appear here"
        '
        'ButtonTestOracleSpatialUserLogin
        '
        Me.ButtonTestOracleSpatialUserLogin.AutoSize = True
        Me.ButtonTestOracleSpatialUserLogin.Location = New System.Drawing.Point(118, 138)
        Me.ButtonTestOracleSpatialUserLogin.Name = "ButtonTestOracleSpatialUserLogin"
        Me.ButtonTestOracleSpatialUserLogin.Size = New System.Drawing.Size(75, 25)
        Me.ButtonTestOracleSpatialUserLogin.TabIndex = 1
        Me.ButtonTestOracleSpatialUserLogin.Text = "Test"
        Me.ButtonTestOracleSpatialUserLogin.UseVisualStyleBackColor = True
        '
        'LabelSpatialOwnerUserName
        '
        Me.LabelSpatialOwnerUserName.AutoSize = True
        Me.LabelSpatialOwnerUserName.Location = New System.Drawing.Point(32, 54)
        Me.LabelSpatialOwnerUserName.Name = "LabelSpatialOwnerUserName"
        Me.LabelSpatialOwnerUserName.Size = New System.Drawing.Size(65, 15)
        Me.LabelSpatialOwnerUserName.TabIndex = 16
        Me.LabelSpatialOwnerUserName.Text = "User Name"
        '
        'TextBoxOracleServer
        '
        Me.TextBoxOracleServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOracleServer.Location = New System.Drawing.Point(118, 109)
        Me.TextBoxOracleServer.Name = "TextBoxOracleServer"
        Me.TextBoxOracleServer.Size = New System.Drawing.Size(321, 23)
        Me.TextBoxOracleServer.TabIndex = 21
        '
        'TextBoxOracleSpatialOwnerPassword
        '
        Me.TextBoxOracleSpatialOwnerPassword.Location = New System.Drawing.Point(118, 80)
        Me.TextBoxOracleSpatialOwnerPassword.Name = "TextBoxOracleSpatialOwnerPassword"
        Me.TextBoxOracleSpatialOwnerPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxOracleSpatialOwnerPassword.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxOracleSpatialOwnerPassword.TabIndex = 20
        '
        'LabelSpatialOwnerServer
        '
        Me.LabelSpatialOwnerServer.AutoSize = True
        Me.LabelSpatialOwnerServer.Location = New System.Drawing.Point(32, 112)
        Me.LabelSpatialOwnerServer.Name = "LabelSpatialOwnerServer"
        Me.LabelSpatialOwnerServer.Size = New System.Drawing.Size(39, 15)
        Me.LabelSpatialOwnerServer.TabIndex = 18
        Me.LabelSpatialOwnerServer.Text = "Server"
        '
        'TextBoxOracleSpatialOwnerUserName
        '
        Me.TextBoxOracleSpatialOwnerUserName.Location = New System.Drawing.Point(118, 51)
        Me.TextBoxOracleSpatialOwnerUserName.Name = "TextBoxOracleSpatialOwnerUserName"
        Me.TextBoxOracleSpatialOwnerUserName.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxOracleSpatialOwnerUserName.TabIndex = 19
        '
        'LabelSpatialOwnerPassword
        '
        Me.LabelSpatialOwnerPassword.AutoSize = True
        Me.LabelSpatialOwnerPassword.Location = New System.Drawing.Point(32, 83)
        Me.LabelSpatialOwnerPassword.Name = "LabelSpatialOwnerPassword"
        Me.LabelSpatialOwnerPassword.Size = New System.Drawing.Size(57, 15)
        Me.LabelSpatialOwnerPassword.TabIndex = 17
        Me.LabelSpatialOwnerPassword.Text = "Password"
        Me.LabelSpatialOwnerPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSpatialOwnerIntro
        '
        Me.LabelSpatialOwnerIntro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSpatialOwnerIntro.AutoSize = True
        Me.LabelSpatialOwnerIntro.Location = New System.Drawing.Point(3, 0)
        Me.LabelSpatialOwnerIntro.MaximumSize = New System.Drawing.Size(450, 0)
        Me.LabelSpatialOwnerIntro.Name = "LabelSpatialOwnerIntro"
        Me.LabelSpatialOwnerIntro.Size = New System.Drawing.Size(440, 30)
        Me.LabelSpatialOwnerIntro.TabIndex = 15
        Me.LabelSpatialOwnerIntro.Text = "Enter the Oracle username and password for the user who owns the Oracle Spatial d" & _
    "ata."
        '
        'WizardPage3_User
        '
        Me.WizardPage3_User.Controls.Add(Me.LabelSystemUserLoginMessage)
        Me.WizardPage3_User.Controls.Add(Me.ButtonTestDBALogin)
        Me.WizardPage3_User.Controls.Add(Me.LabelSystemUserUserName)
        Me.WizardPage3_User.Controls.Add(Me.TextBoxDBAPassword)
        Me.WizardPage3_User.Controls.Add(Me.TextBoxDBAUserName)
        Me.WizardPage3_User.Controls.Add(Me.LabelSystemUserPassword)
        Me.WizardPage3_User.Controls.Add(Me.LabelSystemUserIntro)
        Me.WizardPage3_User.Name = "WizardPage3_User"
        Me.WizardPage3_User.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage3_User.TabIndex = 2
        Me.WizardPage3_User.Text = "Oracle DBA User Login Details"
        '
        'LabelSystemUserLoginMessage
        '
        Me.LabelSystemUserLoginMessage.AutoSize = True
        Me.LabelSystemUserLoginMessage.Location = New System.Drawing.Point(115, 141)
        Me.LabelSystemUserLoginMessage.MaximumSize = New System.Drawing.Size(300, 0)
        Me.LabelSystemUserLoginMessage.Name = "LabelSystemUserLoginMessage"
        Me.LabelSystemUserLoginMessage.Size = New System.Drawing.Size(146, 15)
        Me.LabelSystemUserLoginMessage.TabIndex = 29
        Me.LabelSystemUserLoginMessage.Text = "Test result will appear here"
        '
        'ButtonTestDBALogin
        '
        Me.ButtonTestDBALogin.AutoSize = True
        Me.ButtonTestDBALogin.Location = New System.Drawing.Point(118, 109)
        Me.ButtonTestDBALogin.Name = "ButtonTestDBALogin"
        Me.ButtonTestDBALogin.Size = New System.Drawing.Size(75, 25)
        Me.ButtonTestDBALogin.TabIndex = 22
        Me.ButtonTestDBALogin.Text = "Test"
        Me.ButtonTestDBALogin.UseVisualStyleBackColor = True
        '
        'LabelSystemUserUserName
        '
        Me.LabelSystemUserUserName.AutoSize = True
        Me.LabelSystemUserUserName.Location = New System.Drawing.Point(32, 54)
        Me.LabelSystemUserUserName.Name = "LabelSystemUserUserName"
        Me.LabelSystemUserUserName.Size = New System.Drawing.Size(65, 15)
        Me.LabelSystemUserUserName.TabIndex = 24
        Me.LabelSystemUserUserName.Text = "User Name"
        '
        'TextBoxDBAPassword
        '
        Me.TextBoxDBAPassword.Location = New System.Drawing.Point(118, 80)
        Me.TextBoxDBAPassword.Name = "TextBoxDBAPassword"
        Me.TextBoxDBAPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxDBAPassword.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxDBAPassword.TabIndex = 28
        '
        'TextBoxDBAUserName
        '
        Me.TextBoxDBAUserName.Location = New System.Drawing.Point(118, 51)
        Me.TextBoxDBAUserName.Name = "TextBoxDBAUserName"
        Me.TextBoxDBAUserName.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxDBAUserName.TabIndex = 27
        '
        'LabelSystemUserPassword
        '
        Me.LabelSystemUserPassword.AutoSize = True
        Me.LabelSystemUserPassword.Location = New System.Drawing.Point(32, 83)
        Me.LabelSystemUserPassword.Name = "LabelSystemUserPassword"
        Me.LabelSystemUserPassword.Size = New System.Drawing.Size(57, 15)
        Me.LabelSystemUserPassword.TabIndex = 25
        Me.LabelSystemUserPassword.Text = "Password"
        Me.LabelSystemUserPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSystemUserIntro
        '
        Me.LabelSystemUserIntro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSystemUserIntro.AutoSize = True
        Me.LabelSystemUserIntro.Location = New System.Drawing.Point(3, 0)
        Me.LabelSystemUserIntro.MaximumSize = New System.Drawing.Size(450, 0)
        Me.LabelSystemUserIntro.Name = "LabelSystemUserIntro"
        Me.LabelSystemUserIntro.Size = New System.Drawing.Size(445, 30)
        Me.LabelSystemUserIntro.TabIndex = 23
        Me.LabelSystemUserIntro.Text = "Enter the Oracle username and password for a system user with privileges to creat" & _
    "e users, create stored procedures, etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'WizardPage4_Archive
        '
        Me.WizardPage4_Archive.Controls.Add(Me.LabelArchiveUserUserName)
        Me.WizardPage4_Archive.Controls.Add(Me.TextBoxArchiveUserPassword)
        Me.WizardPage4_Archive.Controls.Add(Me.TextBoxArchiveUserName)
        Me.WizardPage4_Archive.Controls.Add(Me.LabelArchiveUserPassword)
        Me.WizardPage4_Archive.Controls.Add(Me.LabelArchiveUserIntro)
        Me.WizardPage4_Archive.Name = "WizardPage4_Archive"
        Me.WizardPage4_Archive.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage4_Archive.TabIndex = 3
        Me.WizardPage4_Archive.Text = "Archive User Login Details"
        '
        'LabelArchiveUserUserName
        '
        Me.LabelArchiveUserUserName.AutoSize = True
        Me.LabelArchiveUserUserName.Location = New System.Drawing.Point(32, 54)
        Me.LabelArchiveUserUserName.Name = "LabelArchiveUserUserName"
        Me.LabelArchiveUserUserName.Size = New System.Drawing.Size(65, 15)
        Me.LabelArchiveUserUserName.TabIndex = 30
        Me.LabelArchiveUserUserName.Text = "User Name"
        '
        'TextBoxArchiveUserPassword
        '
        Me.TextBoxArchiveUserPassword.Location = New System.Drawing.Point(118, 80)
        Me.TextBoxArchiveUserPassword.Name = "TextBoxArchiveUserPassword"
        Me.TextBoxArchiveUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxArchiveUserPassword.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxArchiveUserPassword.TabIndex = 33
        '
        'TextBoxArchiveUserName
        '
        Me.TextBoxArchiveUserName.Location = New System.Drawing.Point(118, 51)
        Me.TextBoxArchiveUserName.Name = "TextBoxArchiveUserName"
        Me.TextBoxArchiveUserName.Size = New System.Drawing.Size(160, 23)
        Me.TextBoxArchiveUserName.TabIndex = 32
        '
        'LabelArchiveUserPassword
        '
        Me.LabelArchiveUserPassword.AutoSize = True
        Me.LabelArchiveUserPassword.Location = New System.Drawing.Point(32, 83)
        Me.LabelArchiveUserPassword.Name = "LabelArchiveUserPassword"
        Me.LabelArchiveUserPassword.Size = New System.Drawing.Size(57, 15)
        Me.LabelArchiveUserPassword.TabIndex = 31
        Me.LabelArchiveUserPassword.Text = "Password"
        Me.LabelArchiveUserPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelArchiveUserIntro
        '
        Me.LabelArchiveUserIntro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelArchiveUserIntro.AutoSize = True
        Me.LabelArchiveUserIntro.Location = New System.Drawing.Point(3, 0)
        Me.LabelArchiveUserIntro.MaximumSize = New System.Drawing.Size(450, 0)
        Me.LabelArchiveUserIntro.Name = "LabelArchiveUserIntro"
        Me.LabelArchiveUserIntro.Size = New System.Drawing.Size(425, 30)
        Me.LabelArchiveUserIntro.TabIndex = 29
        Me.LabelArchiveUserIntro.Text = "Enter the Archive User login details.  This user will be used to store the archiv" & _
    "ed data.  This user will be created by user XXXX if it does not already exist." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'WizardPage5_Tables
        '
        Me.WizardPage5_Tables.Controls.Add(Me.DataGridViewSpatialTables)
        Me.WizardPage5_Tables.Controls.Add(Me.Label3)
        Me.WizardPage5_Tables.Controls.Add(Me.Label2)
        Me.WizardPage5_Tables.Name = "WizardPage5_Tables"
        Me.WizardPage5_Tables.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage5_Tables.TabIndex = 4
        Me.WizardPage5_Tables.Text = "Select Oracle Source Table(s)"
        '
        'DataGridViewSpatialTables
        '
        Me.DataGridViewSpatialTables.AllowUserToAddRows = False
        Me.DataGridViewSpatialTables.AllowUserToDeleteRows = False
        Me.DataGridViewSpatialTables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewSpatialTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewSpatialTables.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TABLE_NAME, Me.User_Selection, Me.ARCHIVED})
        Me.DataGridViewSpatialTables.Location = New System.Drawing.Point(6, 22)
        Me.DataGridViewSpatialTables.MultiSelect = False
        Me.DataGridViewSpatialTables.Name = "DataGridViewSpatialTables"
        Me.DataGridViewSpatialTables.RowHeadersVisible = False
        Me.DataGridViewSpatialTables.RowHeadersWidth = 30
        Me.DataGridViewSpatialTables.Size = New System.Drawing.Size(272, 177)
        Me.DataGridViewSpatialTables.TabIndex = 33
        '
        'TABLE_NAME
        '
        Me.TABLE_NAME.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TABLE_NAME.DataPropertyName = "TABLE_NAME"
        Me.TABLE_NAME.HeaderText = "Table"
        Me.TABLE_NAME.MinimumWidth = 100
        Me.TABLE_NAME.Name = "TABLE_NAME"
        Me.TABLE_NAME.ReadOnly = True
        '
        'User_Selection
        '
        Me.User_Selection.DataPropertyName = "USER_SELECTION"
        Me.User_Selection.HeaderText = "Archived"
        Me.User_Selection.MinimumWidth = 60
        Me.User_Selection.Name = "User_Selection"
        Me.User_Selection.Width = 60
        '
        'ARCHIVED
        '
        Me.ARCHIVED.DataPropertyName = "ARCHIVED"
        Me.ARCHIVED.HeaderText = "Archived"
        Me.ARCHIVED.MinimumWidth = 50
        Me.ARCHIVED.Name = "ARCHIVED"
        Me.ARCHIVED.ReadOnly = True
        Me.ARCHIVED.Visible = False
        Me.ARCHIVED.Width = 50
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(284, 22)
        Me.Label3.MaximumSize = New System.Drawing.Size(150, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 165)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.MaximumSize = New System.Drawing.Size(450, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(370, 15)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Select the table(s) to which you wish to add archiving functionality.   "
        '
        'WizardPage6_Tasks
        '
        Me.WizardPage6_Tasks.Controls.Add(Me.ListBoxLog)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxArchiveSelectedTablesFail)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxArchiveSelectedTablesPass)
        Me.WizardPage6_Tasks.Controls.Add(Me.Label7)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateMetadataFail)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateMetadataPass)
        Me.WizardPage6_Tasks.Controls.Add(Me.Label4)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateManagementUserFail)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateManagementUserPass)
        Me.WizardPage6_Tasks.Controls.Add(Me.Label5)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateArchiveUserFail)
        Me.WizardPage6_Tasks.Controls.Add(Me.PictureBoxCreateArchiveUserPass)
        Me.WizardPage6_Tasks.Controls.Add(Me.LabelCreateArchiveUser)
        Me.WizardPage6_Tasks.IsFinishPage = True
        Me.WizardPage6_Tasks.Name = "WizardPage6_Tasks"
        Me.WizardPage6_Tasks.Size = New System.Drawing.Size(442, 202)
        Me.WizardPage6_Tasks.TabIndex = 5
        Me.WizardPage6_Tasks.Text = "Process Tasks:"
        '
        'ListBoxLog
        '
        Me.ListBoxLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxLog.FormattingEnabled = True
        Me.ListBoxLog.ItemHeight = 15
        Me.ListBoxLog.Location = New System.Drawing.Point(3, 105)
        Me.ListBoxLog.Name = "ListBoxLog"
        Me.ListBoxLog.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBoxLog.Size = New System.Drawing.Size(436, 94)
        Me.ListBoxLog.TabIndex = 42
        Me.ListBoxLog.Visible = False
        '
        'PictureBoxArchiveSelectedTablesFail
        '
        Me.PictureBoxArchiveSelectedTablesFail.Image = CType(resources.GetObject("PictureBoxArchiveSelectedTablesFail.Image"), System.Drawing.Image)
        Me.PictureBoxArchiveSelectedTablesFail.Location = New System.Drawing.Point(37, 79)
        Me.PictureBoxArchiveSelectedTablesFail.Name = "PictureBoxArchiveSelectedTablesFail"
        Me.PictureBoxArchiveSelectedTablesFail.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxArchiveSelectedTablesFail.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxArchiveSelectedTablesFail.TabIndex = 38
        Me.PictureBoxArchiveSelectedTablesFail.TabStop = False
        Me.PictureBoxArchiveSelectedTablesFail.Visible = False
        '
        'PictureBoxArchiveSelectedTablesPass
        '
        Me.PictureBoxArchiveSelectedTablesPass.Image = My.Resources.Resources.BlueTick
        Me.PictureBoxArchiveSelectedTablesPass.Location = New System.Drawing.Point(37, 79)
        Me.PictureBoxArchiveSelectedTablesPass.Name = "PictureBoxArchiveSelectedTablesPass"
        Me.PictureBoxArchiveSelectedTablesPass.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxArchiveSelectedTablesPass.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxArchiveSelectedTablesPass.TabIndex = 37
        Me.PictureBoxArchiveSelectedTablesPass.TabStop = False
        Me.PictureBoxArchiveSelectedTablesPass.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(63, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(258, 15)
        Me.Label7.TabIndex = 36
        Me.Label7.Text = "Activate/deactivate archiving on selected tables"
        '
        'PictureBoxCreateMetadataFail
        '
        Me.PictureBoxCreateMetadataFail.Image = CType(resources.GetObject("PictureBoxCreateMetadataFail.Image"), System.Drawing.Image)
        Me.PictureBoxCreateMetadataFail.Location = New System.Drawing.Point(37, 53)
        Me.PictureBoxCreateMetadataFail.Name = "PictureBoxCreateMetadataFail"
        Me.PictureBoxCreateMetadataFail.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateMetadataFail.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateMetadataFail.TabIndex = 35
        Me.PictureBoxCreateMetadataFail.TabStop = False
        Me.PictureBoxCreateMetadataFail.Visible = False
        '
        'PictureBoxCreateMetadataPass
        '
        Me.PictureBoxCreateMetadataPass.Image = My.Resources.Resources.BlueTick
        Me.PictureBoxCreateMetadataPass.Location = New System.Drawing.Point(37, 53)
        Me.PictureBoxCreateMetadataPass.Name = "PictureBoxCreateMetadataPass"
        Me.PictureBoxCreateMetadataPass.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateMetadataPass.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateMetadataPass.TabIndex = 34
        Me.PictureBoxCreateMetadataPass.TabStop = False
        Me.PictureBoxCreateMetadataPass.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(63, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(212, 15)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Create Talbenor archive metadata table"
        '
        'PictureBoxCreateManagementUserFail
        '
        Me.PictureBoxCreateManagementUserFail.Image = CType(resources.GetObject("PictureBoxCreateManagementUserFail.Image"), System.Drawing.Image)
        Me.PictureBoxCreateManagementUserFail.Location = New System.Drawing.Point(37, 1)
        Me.PictureBoxCreateManagementUserFail.Name = "PictureBoxCreateManagementUserFail"
        Me.PictureBoxCreateManagementUserFail.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateManagementUserFail.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateManagementUserFail.TabIndex = 32
        Me.PictureBoxCreateManagementUserFail.TabStop = False
        Me.PictureBoxCreateManagementUserFail.Visible = False
        '
        'PictureBoxCreateManagementUserPass
        '
        Me.PictureBoxCreateManagementUserPass.Image = My.Resources.Resources.BlueTick
        Me.PictureBoxCreateManagementUserPass.Location = New System.Drawing.Point(37, 1)
        Me.PictureBoxCreateManagementUserPass.Name = "PictureBoxCreateManagementUserPass"
        Me.PictureBoxCreateManagementUserPass.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateManagementUserPass.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateManagementUserPass.TabIndex = 31
        Me.PictureBoxCreateManagementUserPass.TabStop = False
        Me.PictureBoxCreateManagementUserPass.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(63, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(140, 15)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Create management user"
        '
        'PictureBoxCreateArchiveUserFail
        '
        Me.PictureBoxCreateArchiveUserFail.Image = CType(resources.GetObject("PictureBoxCreateArchiveUserFail.Image"), System.Drawing.Image)
        Me.PictureBoxCreateArchiveUserFail.Location = New System.Drawing.Point(37, 27)
        Me.PictureBoxCreateArchiveUserFail.Name = "PictureBoxCreateArchiveUserFail"
        Me.PictureBoxCreateArchiveUserFail.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateArchiveUserFail.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateArchiveUserFail.TabIndex = 29
        Me.PictureBoxCreateArchiveUserFail.TabStop = False
        Me.PictureBoxCreateArchiveUserFail.Visible = False
        '
        'PictureBoxCreateArchiveUserPass
        '
        Me.PictureBoxCreateArchiveUserPass.Image = My.Resources.Resources.BlueTick
        Me.PictureBoxCreateArchiveUserPass.Location = New System.Drawing.Point(37, 27)
        Me.PictureBoxCreateArchiveUserPass.Name = "PictureBoxCreateArchiveUserPass"
        Me.PictureBoxCreateArchiveUserPass.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxCreateArchiveUserPass.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxCreateArchiveUserPass.TabIndex = 28
        Me.PictureBoxCreateArchiveUserPass.TabStop = False
        Me.PictureBoxCreateArchiveUserPass.Visible = False
        '
        'LabelCreateArchiveUser
        '
        Me.LabelCreateArchiveUser.AutoSize = True
        Me.LabelCreateArchiveUser.Location = New System.Drawing.Point(63, 31)
        Me.LabelCreateArchiveUser.Name = "LabelCreateArchiveUser"
        Me.LabelCreateArchiveUser.Size = New System.Drawing.Size(107, 15)
        Me.LabelCreateArchiveUser.TabIndex = 27
        Me.LabelCreateArchiveUser.Text = "Create archive user"
        '
        'ArchiveWizardAero
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 355)
        Me.Controls.Add(Me.WizardControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ArchiveWizardAero"
        Me.Text = "ArchiveWizardAero"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage1_Intro.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.WizardPage2_Owner.ResumeLayout(False)
        Me.WizardPage2_Owner.PerformLayout()
        Me.WizardPage3_User.ResumeLayout(False)
        Me.WizardPage3_User.PerformLayout()
        Me.WizardPage4_Archive.ResumeLayout(False)
        Me.WizardPage4_Archive.PerformLayout()
        Me.WizardPage5_Tables.ResumeLayout(False)
        Me.WizardPage5_Tables.PerformLayout()
        CType(Me.DataGridViewSpatialTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage6_Tasks.ResumeLayout(False)
        Me.WizardPage6_Tasks.PerformLayout()
        CType(Me.PictureBoxArchiveSelectedTablesFail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxArchiveSelectedTablesPass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateMetadataFail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateMetadataPass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateManagementUserFail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateManagementUserPass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateArchiveUserFail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxCreateArchiveUserPass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As AeroWizard.WizardControl
    Friend WithEvents WizardPage1_Intro As AeroWizard.WizardPage
    Friend WithEvents WizardPage2_Owner As AeroWizard.WizardPage
    Friend WithEvents WizardPage3_User As AeroWizard.WizardPage
    Friend WithEvents WizardPage4_Archive As AeroWizard.WizardPage
    Friend WithEvents WizardPage5_Tables As AeroWizard.WizardPage
    Friend WithEvents WizardPage6_Tasks As AeroWizard.WizardPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonTestOracleSpatialUserLogin As System.Windows.Forms.Button
    Friend WithEvents LabelSpatialOwnerUserName As System.Windows.Forms.Label
    Friend WithEvents TextBoxOracleServer As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxOracleSpatialOwnerPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelSpatialOwnerServer As System.Windows.Forms.Label
    Friend WithEvents TextBoxOracleSpatialOwnerUserName As System.Windows.Forms.TextBox
    Friend WithEvents LabelSpatialOwnerPassword As System.Windows.Forms.Label
    Friend WithEvents LabelSpatialOwnerIntro As System.Windows.Forms.Label
    Friend WithEvents ButtonTestDBALogin As System.Windows.Forms.Button
    Friend WithEvents LabelSystemUserUserName As System.Windows.Forms.Label
    Friend WithEvents TextBoxDBAPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDBAUserName As System.Windows.Forms.TextBox
    Friend WithEvents LabelSystemUserPassword As System.Windows.Forms.Label
    Friend WithEvents LabelSystemUserIntro As System.Windows.Forms.Label
    Friend WithEvents LabelArchiveUserUserName As System.Windows.Forms.Label
    Friend WithEvents TextBoxArchiveUserPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxArchiveUserName As System.Windows.Forms.TextBox
    Friend WithEvents LabelArchiveUserPassword As System.Windows.Forms.Label
    Friend WithEvents LabelArchiveUserIntro As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LabelOracleSpatialOwnerTest As System.Windows.Forms.Label
    Friend WithEvents LabelSystemUserLoginMessage As System.Windows.Forms.Label
    Friend WithEvents DataGridViewSpatialTables As System.Windows.Forms.DataGridView
    Friend WithEvents PictureBoxArchiveSelectedTablesFail As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxArchiveSelectedTablesPass As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxCreateMetadataFail As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxCreateMetadataPass As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxCreateManagementUserFail As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxCreateManagementUserPass As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxCreateArchiveUserFail As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxCreateArchiveUserPass As System.Windows.Forms.PictureBox
    Friend WithEvents LabelCreateArchiveUser As System.Windows.Forms.Label
    Friend WithEvents ListBoxLog As System.Windows.Forms.ListBox
    Friend WithEvents TABLE_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents User_Selection As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ARCHIVED As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
