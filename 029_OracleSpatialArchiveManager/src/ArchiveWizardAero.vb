' Runs a step-by-step wizard that sets up archiving of the spatial tables in one Oracle schema.
' The owner page tests the spatial owner's login and saves the encrypted credentials. The commit
' of that page then checks whether the management user can log in, and sends the user either to
' the DBA login page or straight on to the archive user page. The tables page lists the owner's
' spatial tables with their current archive state. The tasks page then runs these steps in order:
' management user, archive user, metadata table, and the per-table changes. The connections
' _oracle (owner), _dbaUser and _archiveManager, together with ManagementUserExists, carry state
' from page to page, so the pages must be passed in order.
Imports AeroWizard

Public Class ArchiveWizardAero

    ''' <summary>
    ''' Used as the wizard title and as the caption of several message boxes.
    ''' </summary>
    Private _appName As String = "Talbenor Oracle Spatial Archive Manager"
    ''' <summary>
    ''' Connection as the management user. WithEvents routes its Log event into the task log. It is
    ''' opened on the tables page when the management user already exists, otherwise on the tasks
    ''' page right after that user is made. Until then it is Nothing.
    ''' </summary>
    Private WithEvents _archiveManager As Oracle = Nothing
    ''' <summary>
    ''' DBA connection opened by the DBA login test. Only CreateManagementUser uses it, and that
    ''' method sets it back to Nothing once every grant has been applied.
    ''' </summary>
    Private _dbaUser As Oracle = Nothing

    ''' <summary>
    ''' Key handed to Encryption for every password saved to or read from My.Settings. If it
    ''' changes, saved passwords no longer decrypt; the Initialize handlers swallow that error and
    ''' leave the field empty.
    ''' </summary>
    Private Const KEY As String = "<ENCRYPTION_KEY>"
    ''' <summary>
    ''' Fixed management login. It is used to probe whether the user exists, to create it, and to
    ''' open _archiveManager.
    ''' </summary>
    Private Const MANAGEMENT_USERNAME As String = "archive_manager"
    Private Const MANAGEMENT_USER_PASSWORD As String = "<MANAGEMENT_USER_PASSWORD>"
    ''' <summary>
    ''' Tablespace defaults passed to CreateTableSpace when the archive user is made. The log line
    ''' reports the size value as MB.
    ''' </summary>
    Private Const DEFAULT_ARCHIVE_DATAFILE_NAME As String = "SPATIAL_ARCHIVE01.DBF"
    Private Const DEFAULT_DATAFILE_SIZE As Integer = 100
    Private Const DEFAULT_AUTOEXTEND_SIZE As Integer = 10
    Private Const DEFAULT_ARCHIVE_TABLESPACE As String = "SPATIAL_ARCHIVE"
    ''' <summary>
    ''' Created in the management user's schema by CreateMetaDataTable. The tables page reads it by
    ''' BASE_TABLE_NAME to decide which tables are already archived.
    ''' </summary>
    Private Const ARCHIVE_METADATA_TABLENAME As String = "ARCHIVE_METADATA"
    ''' <summary>
    ''' Connection as the spatial table owner, created by the owner login test. The tables page uses
    ''' it to list spatial tables, and the archive page uses it to check the archive user's
    ''' password.
    ''' </summary>
    Private WithEvents _oracle As Oracle
    ''' <summary>
    ''' Set when the owner page is committed, and once the management user has been created and
    ''' granted. It decides whether the DBA page is shown and whether the management user is created.
    ''' </summary>
    Private ManagementUserExists As Boolean = False

    ''' <summary>
    ''' The archive user properties read and write the text boxes directly, so settings loaded into
    ''' them show up on the page at once.
    ''' </summary>
    Private Property ArchiveUserName As String
        Get
            Return TextBoxArchiveUserName.Text
        End Get
        Set(value As String)
            TextBoxArchiveUserName.Text = value
        End Set
    End Property

    Private Property ArchiveUserPassword As String
        Get
            Return TextBoxArchiveUserPassword.Text
        End Get
        Set(value As String)
            TextBoxArchiveUserPassword.Text = value
        End Set
    End Property

    Private ReadOnly Property DBAUserName As String
        Get
            Return TextBoxDBAUserName.Text
        End Get
    End Property

    Private ReadOnly Property DBAUserPassword As String
        Get
            Return TextBoxDBAPassword.Text
        End Get
    End Property

    ''' <summary>
    ''' Passed as the base schema to AlterBaseTableColumns and to each ArchiveTable.
    ''' </summary>
    Private ReadOnly Property SpatialTableOwnerUserName As String
        Get
            Return TextBoxOracleSpatialOwnerUserName.Text
        End Get
    End Property

    Private Property SpatialTableOwnerUserPassword As String
        Get
            Return TextBoxOracleSpatialOwnerPassword.Text
        End Get
        Set(value As String)
            TextBoxOracleSpatialOwnerPassword.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the server text box. The owner login test reads it through this property, while later
    ''' pages read TextBoxOracleServer.Text directly.
    ''' </summary>
    Private Property OracleService As String
        Get
            Return TextBoxOracleServer.Text
        End Get
        Set(value As String)
            TextBoxOracleServer.Text = value
        End Set
    End Property


#Region " Initialise "

    ''' <summary>
    ''' If the licence check fails, End stops the whole process before the form is shown.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        If Not LicenceCheck() Then
            End
        End If

    End Sub

    Private Sub ArchiveWizardAero_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        WizardControl1.Title = _appName
    End Sub

#End Region

#Region " Owner Login Section "

    ''' <summary>
    ''' Fills the owner page from saved settings each time it opens. AllowNext starts False, so Next
    ''' needs a successful login test on every visit.
    ''' </summary>
    Private Sub WizardPage2_Owner_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage2_Owner.Initialize
        LabelOracleSpatialOwnerTest.Text = ""
        Dim enc As New Encryption()
        Me.TextBoxOracleServer.Text = My.Settings.OracleService
        Me.TextBoxOracleSpatialOwnerUserName.Text = My.Settings.OracleSpatialOwnerUserName
        If Not String.IsNullOrEmpty(My.Settings.OracleSpatialOwnerPassword) Then
            Try
                ' Decryption failures are caught, so settings encrypted under another key simply
                ' leave the password box empty.
                Me.TextBoxOracleSpatialOwnerPassword.Text = enc.DecryptFromBase64String(My.Settings.OracleSpatialOwnerPassword, KEY)
            Catch ex As Exception
                ' A saved password that does not decrypt is left out, to be typed again.
            End Try
        End If
        enc = Nothing

        ' The test button is enabled only when the user name, password and server are all
        ' non-blank; whitespace-only counts as blank.
        ButtonTestOracleSpatialUserLogin.Enabled = (Not String.IsNullOrWhiteSpace(Me.TextBoxOracleSpatialOwnerUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxOracleSpatialOwnerPassword.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxOracleServer.Text))

        WizardPage2_Owner.AllowNext = False     ' To allow for a login test being performed
    End Sub

    ''' <summary>
    ''' Tries the fixed management login against the server. If it works, the DBA page is skipped
    ''' and Next goes to the archive page; otherwise the DBA page follows. If the probe throws, the
    ''' message is shown and the page is kept.
    ''' </summary>
    Private Sub WizardPage2_Owner_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage2_Owner.Commit
        LabelOracleSpatialOwnerTest.Text = ""
        Try
            ' This result also decides, later on, whether the tables page opens _archiveManager
            ' and whether CreateManagementUser does any work.
            ManagementUserExists = Oracle.UserExists(Me.TextBoxOracleServer.Text, MANAGEMENT_USERNAME, MANAGEMENT_USER_PASSWORD)
            If ManagementUserExists Then
                Me.WizardPage2_Owner.NextPage = Me.WizardPage4_Archive
            Else
                Me.WizardPage2_Owner.NextPage = Me.WizardPage3_User
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any earlier owner connection with a new one. The service, user name and encrypted
    ''' password are written to My.Settings and saved only when the test passes. The label turns
    ''' green or red to match the result. On failure the button is re-enabled so the user can retry.
    ''' </summary>
    Private Sub ButtonSpatialOwnerTest_Click(sender As Object, e As EventArgs) Handles ButtonTestOracleSpatialUserLogin.Click
        Cursor.Current = Cursors.WaitCursor
        ButtonTestOracleSpatialUserLogin.Enabled = False
        Dim oSpatialUsrID As String = Me.TextBoxOracleSpatialOwnerUserName.Text
        Dim oSpatialPwd As String = Me.TextBoxOracleSpatialOwnerPassword.Text
        _oracle = New Oracle(OracleService, oSpatialUsrID, oSpatialPwd)
        Dim ConnectionOK As Boolean = False
        Dim Message As String = ""
        Try
            ' Reading and assigning Connection back to itself forces the connection to be
            ' established before it is tested.
            _oracle.Connection = _oracle.Connection             ' Forces the establishment of a connection
            If _oracle.TestConnection(Message) Then             ' Test if the Oracle connection is accessible
                Dim enc As New Encryption()
                My.Settings.OracleService = OracleService
                My.Settings.OracleSpatialOwnerUserName = oSpatialUsrID
                My.Settings.OracleSpatialOwnerPassword = enc.EncryptToBase64String(oSpatialPwd, KEY)
                My.Settings.Save()
                enc = Nothing
                ConnectionOK = True         ' Signals success to calling sub
            End If
        Catch ex As Exception
            ' TestConnection may already have filled Message before an exception, so the exception
            ' text is only used when Message is still blank.
            If String.IsNullOrWhiteSpace(Message) Then
                Message = "Failed to connect to Oracle: " & vbCrLf & ex.Message
            End If
        End Try

        If ConnectionOK Then
            LabelOracleSpatialOwnerTest.ForeColor = Drawing.Color.Green
            Me.WizardPage2_Owner.AllowNext = True
        Else
            LabelOracleSpatialOwnerTest.ForeColor = Drawing.Color.Red
            Me.WizardPage2_Owner.AllowNext = False
            ButtonTestOracleSpatialUserLogin.Enabled = True
        End If

        LabelOracleSpatialOwnerTest.Text = Message
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Runs on any edit to the three owner fields. For example, clearing the password disables the
    ''' test button.
    ''' </summary>
    Private Sub OwnerCredentialsChanged(sender As Object, e As EventArgs) Handles TextBoxOracleServer.TextChanged, TextBoxOracleSpatialOwnerPassword.TextChanged, TextBoxOracleSpatialOwnerUserName.TextChanged
        ButtonTestOracleSpatialUserLogin.Enabled = (Not String.IsNullOrWhiteSpace(Me.TextBoxOracleSpatialOwnerUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxOracleSpatialOwnerPassword.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxOracleServer.Text))
    End Sub

#End Region

#Region " DBA User Login Details "

    ''' <summary>
    ''' Reached only when the management user could not log in. Next stays disabled until the DBA
    ''' login test passes.
    ''' </summary>
    Private Sub WizardPage3_User_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage3_User.Initialize
        LabelSystemUserLoginMessage.Text = ""
        ButtonTestDBALogin.Enabled = (Not String.IsNullOrWhiteSpace(Me.TextBoxDBAUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxDBAPassword.Text))
        WizardPage3_User.AllowNext = False          ' To allow for a login test being performed
    End Sub

    Private Sub WizardPage3_User_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage3_User.Commit
        LabelSystemUserLoginMessage.Text = ""
    End Sub

    Private Sub DbaCredentialsChanged(sender As Object, e As EventArgs) Handles TextBoxDBAUserName.TextChanged, TextBoxDBAPassword.TextChanged
        ButtonTestDBALogin.Enabled = (Not String.IsNullOrWhiteSpace(Me.TextBoxDBAUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxDBAPassword.Text))
    End Sub

    ''' <summary>
    ''' Opens the DBA connection kept in _dbaUser for CreateManagementUser. The DBA credentials are
    ''' not written to settings. The success and failure handling matches the owner login test.
    ''' </summary>
    Private Sub ButtonTestDBALogin_Click(sender As Object, e As EventArgs) Handles ButtonTestDBALogin.Click
        Cursor.Current = Cursors.WaitCursor
        ButtonTestDBALogin.Enabled = False

        Dim oServer As String = Me.TextBoxOracleServer.Text
        Dim oDBAUsrID As String = Me.TextBoxDBAUserName.Text
        Dim oDBAPwd As String = Me.TextBoxDBAPassword.Text
        Dim ConnectionOK As Boolean = False
        Dim Message As String = ""

        _dbaUser = New Oracle(oServer, oDBAUsrID, oDBAPwd)

        Try
            _dbaUser.Connection = _dbaUser.Connection             ' Forces the establishment of a connection
            If _dbaUser.TestConnection(Message) Then             ' Test if the Oracle connection is accessible
                ConnectionOK = True         ' Signals success to calling sub
            End If
        Catch ex As Exception
            If String.IsNullOrWhiteSpace(Message) Then
                Message = "Failed to connect to Oracle: " & vbCrLf & ex.Message
            End If
        End Try

        If ConnectionOK Then
            LabelSystemUserLoginMessage.ForeColor = Drawing.Color.Green
            WizardPage3_User.AllowNext = True
        Else
            LabelSystemUserLoginMessage.ForeColor = Drawing.Color.Red
            WizardPage3_User.AllowNext = False
            ButtonTestDBALogin.Enabled = True
        End If

        LabelSystemUserLoginMessage.Text = Message
        Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region " Archive User Login Details "

    ''' <summary>
    ''' Swaps the "XXXX" placeholder in the intro text for the owner name. On later visits the
    ''' placeholder is already gone, so the text keeps the name from the first visit.
    ''' </summary>
    Private Sub WizardPage4_Archive_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage4_Archive.Initialize
        LabelArchiveUserIntro.Text = LabelArchiveUserIntro.Text.Replace("XXXX", Me.TextBoxOracleSpatialOwnerUserName.Text)
        ArchiveUserName = My.Settings.ArchiveOwnerUserName
        Dim enc As New Encryption()
        ' A saved password is decrypted only when one exists. One that fails to decrypt leaves the
        ' box empty.
        If Not String.IsNullOrEmpty(My.Settings.ArchiveOwnerPassword) Then
            Try
                ArchiveUserPassword = enc.DecryptFromBase64String(My.Settings.ArchiveOwnerPassword, KEY)
            Catch ex As Exception
                ' A saved password that does not decrypt is left out, to be typed again.
            End Try
        End If
        enc = Nothing

        TextBoxArchiveUserName.Text = ArchiveUserName
        TextBoxArchiveUserPassword.Text = ArchiveUserPassword

        ' This page has no test button. Next only needs both fields to be non-blank, and the real
        ' check happens at commit.
        WizardPage4_Archive.AllowNext = (Not String.IsNullOrWhiteSpace(Me.TextBoxArchiveUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxArchiveUserPassword.Text))
    End Sub

    Private Sub WizardPage4_Archive_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage4_Archive.Commit
        ' The archive user must differ from the owner. The comparison ignores case and surrounding
        ' spaces, so " gis " and "GIS" count as the same user.
        If TextBoxArchiveUserName.Text.ToUpper.Trim = TextBoxOracleSpatialOwnerUserName.Text.ToUpper.Trim Then
            MessageBox.Show("Please select a user which is not the source dataset owner")
            e.Cancel = True
            Exit Sub
        End If

        ' Test the validity of the password
        ' Connection.State will return as closed unless you first open the connection:
        Try
            ' The check runs on the owner connection, which exists because the owner page needs a
            ' passed test before Next. A return of 0 means the credentials were rejected, and the
            ' page stays open.
            If _oracle.CheckUserOk(TextBoxOracleServer.Text, TextBoxArchiveUserName.Text, TextBoxArchiveUserPassword.Text) = 0 Then
                MessageBox.Show("Username/password is invalid", _appName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            e.Cancel = True
            Exit Sub
        End Try

        ' Update settings with the user name and password of the archive user and encrypt the password
        Dim enc As New Encryption()
        ' Settings are updated only after both checks above have passed, and the password is
        ' stored encrypted.
        My.Settings.ArchiveOwnerUserName = Me.ArchiveUserName
        My.Settings.ArchiveOwnerPassword = enc.EncryptToBase64String(Me.ArchiveUserPassword, KEY)
        enc = Nothing
    End Sub

    Private Sub ArchiveUserCredentialsChanged(sender As Object, e As EventArgs) Handles TextBoxArchiveUserName.TextChanged, TextBoxArchiveUserPassword.TextChanged
        WizardPage4_Archive.AllowNext = (Not String.IsNullOrWhiteSpace(Me.TextBoxArchiveUserName.Text) And Not String.IsNullOrWhiteSpace(Me.TextBoxArchiveUserPassword.Text))
    End Sub

#End Region

#Region " Select Source Tables "

    ''' <summary>
    ''' Sets the Finish button text to "Next &gt;" for this page; the tasks page changes it to
    ''' "Commit Changes". Any rows from a previous visit are cleared before the list is rebuilt.
    ''' </summary>
    Private Sub WizardPage5_Tables_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage5_Tables.Initialize
        WizardControl1.CancelButtonText = "Cancel"
        WizardControl1.FinishButtonText = "Next >"
        DataGridViewSpatialTables.Rows.Clear()
        Me.Refresh()

        ' Test the validity of the management login passwords
        ' Connection.State will return as closed unless you first open the connection:
        Dim ConnectionOK As Boolean = False
        Dim Message As String = ""
        ' Only when the management user existed at owner commit is _archiveManager opened here. A
        ' failed login cancels opening the page and shows the message.
        If ManagementUserExists Then
            _archiveManager = New Oracle(Me.TextBoxOracleServer.Text, MANAGEMENT_USERNAME, MANAGEMENT_USER_PASSWORD)
            Try
                _archiveManager.Connection = _archiveManager.Connection             ' Forces the establishment of a connection
                If _archiveManager.TestConnection(Message) Then             ' Test if the Oracle connection is accessible
                    ConnectionOK = True         ' Signals success to calling sub
                End If
            Catch ex As Exception
                If String.IsNullOrWhiteSpace(Message) Then
                    Message = "Failed to connect to Oracle: " & vbCrLf & ex.Message
                End If
            End Try

            If Not ConnectionOK Then
                MessageBox.Show(Message, _appName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
                Exit Sub
            End If
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Get list of all tables which are spatial
        Dim sql As New System.Text.StringBuilder()
        ' Lists the owner's tables that have an entry in the owner's spatial geometry metadata, in
        ' name order.
        sql.Append("select md.table_name from user_sdo_geom_metadata md, user_tables t ")
        sql.Append("where md.table_name = t.table_name ORDER BY md.table_name")
        Dim dt As DataTable = _oracle.ExecuteQueryCommand(sql.ToString())

        ' Get the existing archived tables (having just awoken the archive management user)
        Dim archiveMetadataExists As Boolean
        ' Any failure of this check is treated as if there were no metadata table, so every row
        ' then starts unticked and unarchived.
        Try
            archiveMetadataExists = _archiveManager.TableExists(ARCHIVE_METADATA_TABLENAME)
        Catch ex As Exception
            archiveMetadataExists = False
        End Try

        ' populate the spatial tables datagridview
        Dim row_index As Integer = 0
        For Each dr As DataRow In dt.Rows
            Dim gridrow As New DataGridViewRow()
            Me.DataGridViewSpatialTables.Rows.Add(gridrow)

            Dim userSelected As Boolean = False
            Dim isArchived As Boolean = False
            If archiveMetadataExists Then
                ' Single quotes in the table name are doubled, so O'NEIL becomes 'O''NEIL'. LOWER
                ' on both sides makes the match ignore case.
                Dim sqlselect As String = String.Format("SELECT COUNT(*) FROM {0} WHERE LOWER(BASE_TABLE_NAME) = LOWER('{1}')", ARCHIVE_METADATA_TABLENAME, dr(0).ToString().Replace("'", "''"))
                ' Only a count of exactly "1" marks the table as archived. Both check boxes start
                ' from that value, so a row counts as changed only after the user toggles it.
                userSelected = _archiveManager.ExecuteScalarCommand(sqlselect) = "1"
                isArchived = userSelected
            End If

            ' Cells are set by index here, while the commit and tasks handlers read the same cells
            ' by the names Table_Name, User_Selection and Archived.
            Me.DataGridViewSpatialTables.Rows(row_index).Cells(0).Value = dr(0)
            Me.DataGridViewSpatialTables.Rows(row_index).Cells(1).Value = userSelected
            Me.DataGridViewSpatialTables.Rows(row_index).Cells(2).Value = isArchived

            row_index += 1
        Next

        Me.DataGridViewSpatialTables.ClearSelection()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Counts the rows whose tick differs from their archived state. For each row being
    ''' un-archived, the user must confirm: No puts the tick back and uncounts the row, and Cancel
    ''' stops the loop and keeps the page. For example, three changed rows with one removal answered
    ''' No leave two changes, and the wizard moves on. With zero changes the page is kept and a
    ''' message is shown.
    ''' </summary>
    Private Sub WizardPage5_Tables_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage5_Tables.Commit
        Dim NoOfChanges As Integer = 0
        For Each dataGridRow As DataGridViewRow In Me.DataGridViewSpatialTables.Rows
            If dataGridRow.Cells("User_Selection").Value <> dataGridRow.Cells("Archived").Value Then
                NoOfChanges += 1
            End If

            If dataGridRow.Cells("Archived").Value = True And dataGridRow.Cells("User_Selection").Value = False Then
                Dim result As DialogResult = MessageBox.Show(String.Format("Are you sure you want to remove archiving for table {0}", dataGridRow.Cells("Table_Name").Value), "Remove Archiving", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                If result = Windows.Forms.DialogResult.No Then
                    dataGridRow.Cells("User_Selection").Value = dataGridRow.Cells("Archived").Value
                    NoOfChanges -= 1
                ElseIf result = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                    Exit For
                End If
            End If
        Next
        If NoOfChanges = 0 Then
            MessageBox.Show("There are no archive management changes to make", _appName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

#End Region

#Region " Tasks "

    ''' <summary>
    ''' Hides the log and every pass/fail icon so a fresh run starts blank. DoEvents lets the page
    ''' repaint before the user presses Commit Changes.
    ''' </summary>
    Private Sub WizardPage6_Tasks_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage6_Tasks.Initialize
        WizardControl1.FinishButtonText = "Commit Changes"
        WizardPage6_Tasks.AllowNext = True
        WizardPage6_Tasks.AllowCancel = True
        ListBoxLog.Visible = False
        PictureBoxCreateManagementUserFail.Visible = False
        PictureBoxCreateManagementUserPass.Visible = False
        PictureBoxCreateArchiveUserFail.Visible = False
        PictureBoxCreateArchiveUserPass.Visible = False
        PictureBoxCreateMetadataFail.Visible = False
        PictureBoxCreateMetadataPass.Visible = False
        PictureBoxArchiveSelectedTablesPass.Visible = False
        PictureBoxArchiveSelectedTablesFail.Visible = False
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the tasks in a fixed order, and each task runs only when every earlier one succeeded.
    ''' Next and Cancel are disabled while the tasks run. e.Cancel is always set at the end, so the
    ''' wizard stays on this page to show the log rather than finishing.
    ''' </summary>
    Private Sub WizardPage6_Tasks_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage6_Tasks.Commit

        WizardPage6_Tasks.AllowNext = False
        WizardPage6_Tasks.AllowCancel = False ' operations should not be cancelled once started

        Dim anyTaskFailed As Boolean = False
        ' Initialise
        ListBoxLog.Items.Clear()
        ListBoxLog.Visible = True

        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()

        ' CreateManagementUser does nothing and returns True when the management user already
        ' existed, in which case _archiveManager is already open from the tables page.
        Dim result As Boolean = RunTask(AddressOf CreateManagementUser)
        ' When the management user was created just now, its connection is opened here. On failure
        ' it is reset to Nothing, so a later run tries again.
        If result AndAlso _archiveManager Is Nothing Then
            ' Test the validity of the management login passwords
            ' Connection.State will return as closed unless you first open the connection:
            Dim Message As String = ""
            result = False
            _archiveManager = New Oracle(Me.TextBoxOracleServer.Text, MANAGEMENT_USERNAME, MANAGEMENT_USER_PASSWORD)
            Try
                _archiveManager.Connection = _archiveManager.Connection             ' Forces the establishment of a connection
                If _archiveManager.TestConnection(Message) Then             ' Test if the Oracle connection is accessible
                    result = True
                End If
            Catch ex As Exception
                If String.IsNullOrWhiteSpace(Message) Then
                    Message = "Failed to connect to Oracle: " & vbCrLf & ex.Message
                End If
            End Try

            If Not result Then
                Log(Message)
                _archiveManager = Nothing
            End If
        End If

        If result Then
            PictureBoxCreateManagementUserFail.Visible = False
            PictureBoxCreateManagementUserPass.Visible = True
        Else
            anyTaskFailed = True
            PictureBoxCreateManagementUserFail.Visible = True
            PictureBoxCreateManagementUserPass.Visible = False
        End If
        Me.Refresh()

        ' Each step runs only if every earlier step succeeded. anyTaskFailed becomes True on the
        ' first failure.
        If Not anyTaskFailed Then
            result = RunTask(AddressOf CreateArchiveUser)
            If result Then
                PictureBoxCreateArchiveUserFail.Visible = False
                PictureBoxCreateArchiveUserPass.Visible = True
            Else
                anyTaskFailed = True
                PictureBoxCreateArchiveUserFail.Visible = True
                PictureBoxCreateArchiveUserPass.Visible = False
            End If
        End If
        Me.Refresh()

        If Not anyTaskFailed Then
            result = RunTask(AddressOf CreateMetaDataTable)
            If result Then
                PictureBoxCreateMetadataFail.Visible = False
                PictureBoxCreateMetadataPass.Visible = True
            Else
                anyTaskFailed = True
                PictureBoxCreateMetadataFail.Visible = True
                PictureBoxCreateMetadataPass.Visible = False
            End If
            Me.Refresh()
        End If

        If Not anyTaskFailed Then
            Dim ArchiveTablesSucceeded As Boolean = True
            For Each dataGridRow As DataGridViewRow In Me.DataGridViewSpatialTables.Rows
                ' Rows that are ticked but not archived are activated, and rows that are archived
                ' but unticked are deactivated. A failure is logged and the loop carries on with
                ' the next table.
                If dataGridRow.Cells("User_Selection").Value = True And dataGridRow.Cells("Archived").Value = False Then
                    Log(String.Format("Activating archiving for {0}", dataGridRow.Cells("Table_Name").Value))
                    Try
                        ActivateArchiving(dataGridRow.Cells("Table_Name").Value)
                    Catch ex As Exception
                        Log(String.Format("Activation for table {0} failed", dataGridRow.Cells("Table_Name").Value))
                        Log(ex.Message)
                        ArchiveTablesSucceeded = False
                    End Try
                End If

                If dataGridRow.Cells("User_Selection").Value = False And dataGridRow.Cells("Archived").Value = True Then
                    Log(String.Format("Deactivating archiving for {0}", dataGridRow.Cells("Table_Name").Value))
                    Try
                        DeactivateArchiving(dataGridRow.Cells("Table_Name").Value)
                    Catch ex As Exception
                        Log(String.Format("Deactivating archiving for table {0} failed", dataGridRow.Cells("Table_Name").Value))
                        Log(ex.Message)
                        ArchiveTablesSucceeded = False
                    End Try
                End If
            Next
            ' A failed table only turns this icon red. It does not set anyTaskFailed, so it does
            ' not change the closing log line or the button state.
            If ArchiveTablesSucceeded Then
                PictureBoxArchiveSelectedTablesPass.Visible = True
                PictureBoxArchiveSelectedTablesFail.Visible = False
            Else
                PictureBoxArchiveSelectedTablesPass.Visible = False
                PictureBoxArchiveSelectedTablesFail.Visible = True
            End If
            Me.Refresh()

        End If

        ' After a failure, Next is re-enabled so Commit Changes can be pressed again. Earlier
        ' steps that already succeeded are built to skip or repeat harmlessly on the next run.
        If anyTaskFailed Then
            WizardPage6_Tasks.AllowNext = True
            Log("Archive management operations are unable to complete")
        Else
            ' On success, the Cancel button is relabelled Close; WizardControl1_Cancelling closes
            ' the form.
            WizardControl1.CancelButtonText = "Close"
            Log("Archive management operations completed successfully")
        End If
        WizardPage6_Tasks.AllowCancel = True

        Cursor.Current = Cursors.Default
        e.Cancel = True

    End Sub

#End Region

    ''' <summary>
    ''' Only an Authorised result returns True. Every other result, and any exception, shows a
    ''' message and returns False, which makes the constructor end the process.
    ''' </summary>
    Private Function LicenceCheck() As Boolean
        Dim lic As New Talbenor.Licencing.FeatureLicence("SIS|OracleArchiving", "8.0")

        Try
            Dim response As Talbenor.Licencing.LicCheckResultEnum = Talbenor.Licencing.TalbenorLicChecker.IsLicensed(lic, True)
            Select Case response
                Case Talbenor.Licencing.LicCheckResultEnum.Authorised
                    Return True
                Case Talbenor.Licencing.LicCheckResultEnum.LicenceMissing
                    MsgBox("Licence not found", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.LicenceExpired
                    MsgBox("Licence has expired", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.TrialExpired
                    MsgBox("Trial licence has expired", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.ErrorInLicenceFile
                    ' For a faulty licence file, the detail comes from the licence object's
                    ' ErrorString.
                    MsgBox("Licence check returns" & vbCrLf & lic.ErrorString, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                Case Else
                    MsgBox("Response not recognised: " & response, MsgBoxStyle.Critical, My.Application.Info.Title)
                    Return False
            End Select
        Catch ex As Exception
            MsgBox("Licence check exception:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Application.Info.Title)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The Oracle connections report the steps on the base table's archive columns through their
    ''' Log event; they go to the task log.
    ''' </summary>
    Private Sub Oracle_Log(Message As String) Handles _oracle.Log, _archiveManager.Log
        ' Sends connection-level messages from the owner and management connections to the same
        ' task log as the wizard's own steps.
        Log(Message)
    End Sub

    ''' <summary>
    ''' Runs one step of the tasks page. A step that throws is logged and counts as failed.
    ''' </summary>
    Private Function RunTask(task As Func(Of Boolean)) As Boolean
        ' Each step passed in returns its own success flag. An exception from inside a step, for
        ' example a failed grant that is not wrapped in a Try, is logged here and counts as a
        ' failure.
        Try
            Return task()
        Catch ex As Exception
            Log(ex.Message)
            Return False
        End Try
    End Function

    Public Sub Log(Message As String)
        ' Integer division gives the number of fully visible lines; for example, a height of 130
        ' and an item height of 13 give 10.
        Dim visibleLines As Integer = ListBoxLog.Height \ ListBoxLog.ItemHeight
        ListBoxLog.Items.Add(Message)
        If ListBoxLog.Items.Count > visibleLines Then
            ' Once there are more items than visible lines, the list scrolls so the newest line
            ' sits at the bottom. With 10 visible lines, the 11th item sets TopIndex to 1.
            ListBoxLog.TopIndex = ListBoxLog.Items.Count - visibleLines
        End If
        ' Refresh paints at once, because the tasks run on the UI thread and the form would
        ' otherwise not repaint until they finish.
        ListBoxLog.Refresh()
    End Sub

    ''' <summary>
    ''' If the archive user already exists, creating the tablespace and user is skipped, but the
    ''' three grants below are still applied. A failure creating the tablespace or the user is
    ''' logged and returns False. A failure in a grant throws out to RunTask.
    ''' </summary>
    Public Function CreateArchiveUser() As Boolean
        If _archiveManager.UserExists(ArchiveUserName) Then
            Log(String.Format("Skipped creating user as user {0} already exists", ArchiveUserName))
        Else
            Try
                ' The tablespace is created with the default datafile name and sizes only when it
                ' does not exist yet. An existing tablespace is reused as it is.
                If Not _archiveManager.TableSpaceExists(DEFAULT_ARCHIVE_TABLESPACE) Then
                    _archiveManager.CreateTableSpace(DEFAULT_ARCHIVE_TABLESPACE, DEFAULT_ARCHIVE_DATAFILE_NAME, DEFAULT_DATAFILE_SIZE, DEFAULT_AUTOEXTEND_SIZE)
                    Log(String.Format("Created tablespace {0} using datafile {1}, {2}MB Autoextent {3}", DEFAULT_ARCHIVE_TABLESPACE, DEFAULT_ARCHIVE_DATAFILE_NAME, DEFAULT_DATAFILE_SIZE, DEFAULT_AUTOEXTEND_SIZE))
                Else
                    Log(String.Format("Skipped create tablespace {0}", DEFAULT_ARCHIVE_TABLESPACE))
                End If
            Catch ex As Exception
                Log(String.Format("Error in create archive tablespace {0}", DEFAULT_ARCHIVE_TABLESPACE))
                Log(ex.Message)
                Return False
            End Try

            Try
                ' The new user gets the archive tablespace as default and TEMP as temporary
                ' tablespace.
                _archiveManager.CreateUser(ArchiveUserName, ArchiveUserPassword, DEFAULT_ARCHIVE_TABLESPACE, "TEMP")
                Log(String.Format("Created archive user {0}", ArchiveUserName))
            Catch ex As Exception
                Log(String.Format("Error in create archive user {0}", ArchiveUserName))
                Log(ex.Message)
                Return False
            End Try
        End If

        ' The grants run every time this step runs, so a second run against an existing user
        ' repeats them.
        _archiveManager.GrantPrivileges(ArchiveUserName, "CONNECT")
        Log(String.Format("Granted CONNECT to user {0}", ArchiveUserName))
        _archiveManager.GrantPrivileges(ArchiveUserName, "CREATE ANY TABLE")
        Log(String.Format("Granted CREATE ANY TABLE to user {0}", ArchiveUserName))
        _archiveManager.GrantPrivileges(ArchiveUserName, "CREATE ANY SEQUENCE")
        Log(String.Format("Granted CREATE ANY SEQUENCE to user {0}", ArchiveUserName))

        Return True ' success
    End Function

    ''' <summary>
    ''' Works only while ManagementUserExists is False, using the DBA connection from page three.
    ''' The user may already exist even though its login probe failed; creation is then skipped, but
    ''' every grant is still applied.
    ''' </summary>
    Private Function CreateManagementUser() As Boolean
        If Not ManagementUserExists Then

            If _dbaUser.UserExists(MANAGEMENT_USERNAME) Then
                Log(String.Format("Skipped creating user as user {0} already exists", MANAGEMENT_USERNAME))
            Else
                Try
                    ' The management user gets USERS as default tablespace and TEMP as temporary
                    ' tablespace.
                    _dbaUser.CreateUser(MANAGEMENT_USERNAME, MANAGEMENT_USER_PASSWORD, "USERS", "TEMP")
                    Log(String.Format("Created management user {0}", MANAGEMENT_USERNAME))
                Catch ex As Exception
                    Log(String.Format("Failed to create management user {0}", MANAGEMENT_USERNAME))
                    Log(ex.Message)
                    Return False        ' failure
                End Try
            End If

            ' The grants are applied one at a time in this order. The first one that throws stops
            ' the rest and reaches RunTask, and the flag below stays False, so a rerun starts the
            ' grants again.
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "CONNECT")
            Log(String.Format("Granted CONNECT to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "DBA")
            Log(String.Format("Granted DBA to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "RESOURCE")
            Log(String.Format("Granted RESOURCE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "CREATE ANY TABLE")
            Log(String.Format("Granted CREATE ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "SELECT ANY TABLE")
            Log(String.Format("Granted SELECT ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "CREATE ANY SEQUENCE")
            Log(String.Format("Granted CREATE ANY SEQUENCE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "CREATE ANY TRIGGER")
            Log(String.Format("Granted CREATE ANY TRIGGER to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "CREATE ANY INDEX")
            Log(String.Format("Granted CREATE ANY INDEX to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "INSERT ANY TABLE")
            Log(String.Format("Granted INSERT ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "UPDATE ANY TABLE")
            Log(String.Format("Granted UPDATE ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "DELETE ANY TABLE")
            Log(String.Format("Granted DELETE ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "GRANT ANY OBJECT PRIVILEGE")
            Log(String.Format("Granted ANY OBJECT PRIVILEGE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "GRANT ANY PRIVILEGE")
            Log(String.Format("Granted GRANT ANY PRIVILEGE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "ALTER ANY TABLE")
            Log(String.Format("Granted ALTER ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "DROP ANY TABLE")
            Log(String.Format("Granted DROP ANY TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "DROP ANY TRIGGER")
            Log(String.Format("Granted DROP ANY TRIGGER to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "SELECT ON MDSYS.SDO_GEOM_METADATA_TABLE ")
            Log(String.Format("Granted SELECT ON MDSYS.SDO_GEOM_METADATA_TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "INSERT ON MDSYS.SDO_GEOM_METADATA_TABLE ")
            Log(String.Format("Granted INSERT ON MDSYS.SDO_GEOM_METADATA_TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "UPDATE ON MDSYS.SDO_GEOM_METADATA_TABLE ")
            Log(String.Format("Granted UPDATE ON MDSYS.SDO_GEOM_METADATA_TABLE to user {0}", MANAGEMENT_USERNAME))
            _dbaUser.GrantPrivileges(MANAGEMENT_USERNAME, "DELETE ON MDSYS.SDO_GEOM_METADATA_TABLE ")
            Log(String.Format("Granted DELETE ON MDSYS.SDO_GEOM_METADATA_TABLE to user {0}", MANAGEMENT_USERNAME))
            ' Setting the flag after all grants makes a rerun of the tasks page skip this whole
            ' step.
            _dbaUser = Nothing ' Releasing the login
            ManagementUserExists = True
        End If
        Me.Refresh()
        Return True ' success
    End Function

    Private Function CreateMetaDataTable() As Boolean
        ' An existing metadata table is kept as it is, so a rerun does not fail here.
        If _archiveManager.TableExists(ARCHIVE_METADATA_TABLENAME) Then
            Log(String.Format("Skipped creating table as table {0} already exists", ARCHIVE_METADATA_TABLENAME))
        Else

            Dim sql As New System.Text.StringBuilder()
            sql.Append(String.Format("CREATE TABLE {0} ", ARCHIVE_METADATA_TABLENAME))
            sql.Append("( BASE_SCHEMA VARCHAR2(50), ")
            sql.Append("  BASE_TABLE_NAME VARCHAR2(50), ")
            sql.Append("  ARCHIVE_SCHEMA VARCHAR2(50), ")
            sql.Append("  ARCHIVE_TABLE_NAME VARCHAR2(50), ")
            sql.Append("  ARCHIVE_INDEX_NAME VARCHAR2(50), ")
            sql.Append("  UPDATE_TRIGGER_NAME VARCHAR2(50), ")
            sql.Append("  INSERT_TRIGGER_NAME VARCHAR2(50), ")
            sql.Append("  DELETE_TRIGGER_NAME VARCHAR2(50), ")
            sql.Append("  LAST_UPDATED DATE, ")
            sql.Append("  ARCHIVE_STARTED_DATE DATE, ")
            ' The primary key on schema plus table name lets each base table be registered only
            ' once per schema. All name columns hold at most 50 characters.
            sql.Append("  PRIMARY KEY (BASE_SCHEMA, BASE_TABLE_NAME) VALIDATE)")

            Try
                _archiveManager.ExecuteNonQueryCommand(sql.ToString())
                Log(String.Format("Created Metadata Table {0}", ARCHIVE_METADATA_TABLENAME))
            Catch ex As Exception
                Log(String.Format("Failed to create Metadata Table{0}", ARCHIVE_METADATA_TABLENAME))
                Log(ex.Message)
                Return False        ' failure
            End Try
        End If

        Return True     '   success
    End Function

    Private Sub ActivateArchiving(TableName As String)
        ' Names longer than 21 characters are only logged and skipped. The method returns
        ' normally, so the caller does not count the table as failed.
        If TableName.Length > 21 Then
            Log(String.Format("Name of table {0} is greater than 21 characters, please shorten and run routine again", TableName))
            Exit Sub
        End If

        Log(String.Format("Updating table {0} for archiving", TableName))

        ' The base table's archive columns are altered before any archive object is created for
        ' it.
        _archiveManager.AlterBaseTableColumns(Me.SpatialTableOwnerUserName, TableName, Me.SpatialTableOwnerUserName, MANAGEMENT_USERNAME)

        Log(String.Format("Creating archive objects for {0}", TableName))

        ' The archive objects are built in the archive user's schema through the management
        ' connection.
        Dim T As New ArchiveTable(TableName, Me.SpatialTableOwnerUserName, Me.ArchiveUserName, _archiveManager)

        ' The archive table, metadata row and index are made before the three triggers. An
        ' exception at any step skips the remaining steps and reaches the caller's Catch.
        T.CreateArchiveTable()
        T.UpdateMetaData()
        T.CreateArchiveIndex()
        T.CreateInsertTrigger()
        T.CreateUpdateTrigger()
        T.CreateDeleteTrigger()
    End Sub

    Private Sub DeactivateArchiving(TableName As String)

        ' Uses the same owner, archive user and management connection as activation, so both act
        ' on the same objects.
        Dim T As New ArchiveTable(TableName, Me.SpatialTableOwnerUserName, Me.ArchiveUserName, _archiveManager)

        T.DeactivateArchiving()

    End Sub

    ''' <summary>
    ''' Cancelling the wizard, including the Close button shown after a successful run, closes the
    ''' form.
    ''' </summary>
    Private Sub WizardControl1_Cancelling(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.Cancelling
        Me.Close()
    End Sub

End Class
