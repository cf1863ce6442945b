' Implements the wizard pages that confirm SQL Server and Oracle connections, gate the Next button
' on view, prefix and credential fields, read lists from SQL Server, gather files, and run the
' migration. Both confirm handlers validate a transaction size, save settings and test-open a
' connection. They leave _connectionString, _lastError and the connection fields for later steps
' to use. RefreshTableItems compares definitions with existing tables and sets RunPreparation and
' _applyDirectly, which OnRunClick reads before RunMigration runs. _databaseKind, _licenseTier and
' _tables are shared by the listing, view-script and migration code, so a connection must be
' confirmed before those run.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Imports Oracle.ManagedDataAccess.Client
Imports AeroWizard

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

#Region "Private vars"
    ' Header for messages
    ' The kind of database we are working with
    ' The product type we are working with
    ' The database connection string
    ' The Sql Server database connection
    ' Any error message returned by opening a connection to the database
    ' List of table definitions for the selected product
    ' The Oracle database connection
#End Region

#Region "SQL Server..."

    ''' <summary>
    ''' Page-confirm handler for the SQL Server page. In non-modal mode it validates the transaction
    ''' size, saves the settings and closes any earlier connection. In both modes it then builds a
    ''' connection string and test-opens it. On success the connection is closed again but
    ''' _sqlConnection and _connectionString are kept for the query methods below.
    ''' </summary>
    Private Sub OnSqlServerPageConfirm(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)
        ' Open a connection to the SQL Server database with Windows NT or SQL Server authentication
        If Not Dialogs.IsModal Then
            Dim inputValid As Boolean = True
            Dim transactionSize As Integer = -1
            Dim cipher As DesStringCipher
            Try
                ' CInt accepts "250" as 250 and rounds "12.7" to 13. Text such as "abc" throws and
                ' falls to the keyword checks below, which map one keyword to 0 and the other to
                ' -1.
                transactionSize = CInt(Me.txtTransactionSize.Text)
                ' A parsed negative number such as -5 is rejected, even though -1 can still be
                ' reached through the keyword.
                If transactionSize < 0 Then
                    inputValid = False
                End If
            Catch ex As Exception
                ' The transaction size is not in numeric format, check if it is 'all' or 'Nothing'
                If Me.txtTransactionSize.Text.ToUpper() = ResourceStrings.GetString(1018769696) Then
                    ' As it's equal to 0 we are fine
                    transactionSize = 0
                ElseIf Me.txtTransactionSize.Text.ToUpper() = ResourceStrings.GetString(1018769882) Then
                    ' As it's equal to -1 we are fine
                    transactionSize = -1
                Else
                    ' Anything else MUST STOP the dialog being successfully dismissed.
                    inputValid = False
                End If
            End Try

            ' Settings are written only for a valid size. The bulk-copy flag is copied from the
            ' checkbox only when IsFallbackFile is false, so in that case the saved value stays as
            ' it was.
            If inputValid Then
                ' Quality assured value for transaction size
                Me.PendingCount = transactionSize
                Me.pnlBulkCopyArgs.Visible = False

                SettingsAccess.Settings.SqlServerTransactionSize = CStr(transactionSize)
                If Not IsFallbackFile Then
                    ' Allow changing settings from pre-defined values
                    SettingsAccess.Settings.SqlServerUseBulkCopy = Me.chkSqlServerBulkCopy.Checked
                End If
                SettingsAccess.Settings.Save()
            Else
                ' An invalid size shows the argument panel and cancels the page change. The code
                ' after this still saves the server and credential settings and still tests the
                ' connection.
                Me.pnlBulkCopyArgs.Visible = True
                e.Cancel = True
            End If

            cipher = New DesStringCipher()
            ' Store these SQLServer values in the user settings
            SettingsAccess.Settings.SqlServerDatabase = Me.txtDatabase.Text
            SettingsAccess.Settings.SqlServerServer = Me.cmbSqlServer.Text
            SettingsAccess.Settings.SqlServerUseWindowsSecurity = Me.chkUseWindowsSecurity.Checked

            ' With Windows security chosen, the stored user name and password are not touched
            ' here.
            If Not Me.chkUseWindowsSecurity.Checked Then
                SettingsAccess.Settings.SqlServerUser = Me.txtUserName.Text

                If Me.chkSavePassword.Checked Then
                    ' The password is stored only in the form returned by DesStringCipher.Encrypt
                    ' with _passwordKey. Unchecking the save option clears the stored value.
                    Dim encryptedString As String = cipher.Encrypt(Me.txtPassword.Text, _passwordKey)
                    SettingsAccess.Settings.SqlServerPassword = encryptedString
                    SettingsAccess.Settings.SqlServerSavePassword = True
                Else
                    SettingsAccess.Settings.SqlServerPassword = String.Empty
                    SettingsAccess.Settings.SqlServerSavePassword = False
                End If
            End If
            SettingsAccess.Settings.Save()

            ' Close any pre-existing connections
            If Not IsNothing(Me._sqlConnection) Then
                ' The old connection is closed and disposed before a new one replaces it. Any
                ' error during this is swallowed so it cannot block the new attempt.
                Try
                    If Me._sqlConnection.State = ConnectionState.Open Then
                        Me._sqlConnection.Close()
                    End If
                    Me._sqlConnection.Dispose()
                Catch ex As Exception

                End Try
            End If
        End If

        ' Open SQL Server connection
        Try
            ' Create new DB Connection
            Me._sqlConnection = New SqlConnection()

            ' Connection string
            _connectionString = BuildConnectionString(Me.cmbSqlServer.Text, Me.chkUseWindowsSecurity.Checked, Me.txtUserName.Text, Me.txtPassword.Text) & ResourceStrings.GetString(1018774987) & Me.txtDatabase.Text
            ' The open-and-close below is only a test of the settings. On failure the catch sets
            ' _sqlConnection to Nothing and empties _connectionString, and callers such as
            ' ReadTableEntries depend on that.
            _sqlConnection.ConnectionString = _connectionString
            _sqlConnection.Open()
            ' Success - close connection
            Me._sqlConnection.Close()
            ' In modal mode the success is reported in a message box; in the other mode nothing is
            ' shown.
            If Dialogs.IsModal Then
                Dialogs.ShowMessageBox(String.Format(ResourceStrings.GetString(1018770012), _settings.Password.ToUpper()), MsgBoxStyle.Information, String.Empty)
            End If
        Catch ex As Exception
            ' Failure - set message
            If Dialogs.IsModal Then
                ' In modal mode a failure is shown, and then End terminates the whole process, so
                ' the lines after it in this branch run only in the other mode.
                Dialogs.ShowMessageBox(String.Format(ResourceStrings.GetString(1018770016), ex.Message), MsgBoxStyle.Critical, String.Empty)
                End
            End If
            ' The message is kept in _lastError so later steps can report why the connection
            ' failed.
            Me._lastError = ex.Message
            _sqlConnection = Nothing
            _connectionString = String.Empty
        End Try

        ' This runs after the test whether it succeeded or not, using the application's startup
        ' folder.
        NativeLoader.LoadLibraries(Application.StartupPath)
    End Sub

#End Region

#Region "Premium views..."

    ' PAF Premium table and view working
    Private Sub OnPremiumViewChecked(ByVal sender As Object, ByVal e As EventArgs)
        ' When the option is on, Next on PageFive is allowed only while the name matches the
        ' resource pattern; when it is off, the name box is disabled and Next is allowed.
        If Me.chkPAFview.Checked Then
            Me.TextBoxTen.Enabled = True
            If Regex.IsMatch(Me.TextBoxTen.Text, ResourceStrings.GetString(1018778386)) Then
                Me.PageFive.AllowNext = True
            Else
                Me.PageFive.AllowNext = False
            End If
        Else
            Me.TextBoxTen.Enabled = False
            Me.PageFive.AllowNext = True
        End If

        ' The flag is saved on every change, not only when the page is confirmed.
        SettingsAccess.Settings.CreatePremiumViewPAF = Me.chkPAFview.Checked
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>
    ''' Runs on each text change and re-checks the same pattern. The name is saved even when it does
    ''' not match, while Next stays blocked.
    ''' </summary>
    Private Sub OnPremiumViewNameChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Regex.IsMatch(Me.TextBoxTen.Text, ResourceStrings.GetString(1018778386)) Then
            Me.PageFive.AllowNext = True
        Else
            Me.PageFive.AllowNext = False
        End If

        SettingsAccess.Settings.PremiumViewNamePAF = Me.TextBoxTen.Text
        SettingsAccess.Settings.Save()
    End Sub

#End Region

    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As EventArgs)
        GenerateRelationScripts()
    End Sub

#Region "Database queries..."

    ''' <summary>
    ''' Opens _sqlConnection if needed and runs one of two resource queries chosen by includeViews.
    ''' It builds an ExistingTable from the first two string columns of each row and closes the
    ''' connection at the end. _sqlConnection must hold the connection left by a successful SQL
    ''' Server confirm; after a failed one it is Nothing.
    ''' </summary>
    Private Function ReadTableEntries(ByVal includeViews As Boolean) As List(Of ExistingTable)
        Dim entries As New List(Of ExistingTable)
        If _sqlConnection.State <> ConnectionState.Open Then
            _sqlConnection.Open()
        End If

        Dim sql As String = ResourceStrings.GetString(1018775010)
        If Not includeViews Then
            sql = ResourceStrings.GetString(1018775242)
        End If

        Using command As New SqlCommand(sql, _sqlConnection)
        Try
            Using reader As SqlDataReader = command.ExecuteReader()
            While reader.Read()
                ' GetString throws on a NULL or non-string value. The catch then shows the
                ' message, and the rows read before that point are still returned.
                entries.Add(New ExistingTable(reader.GetString(0), reader.GetString(1)))
            End While
            End Using
        Catch ex As Exception
            Dialogs.ShowMessageBox(ex.Message, MsgBoxStyle.Information, _appTitle)
        End Try
        End Using
        ' The connection is closed even if it was already open before the call.
        _sqlConnection.Close()

        Return entries
    End Function

    ''' <summary>
    ''' Same open, query, read and close pattern as ReadTableEntries, collecting the first column of
    ''' each row. A query error is shown and the names read so far are returned. An error from Open
    ''' is not caught here.
    ''' </summary>
    Private Function ReadDatabaseNames() As List(Of String)
        Dim names As New List(Of String)
        If _sqlConnection.State <> ConnectionState.Open Then
            _sqlConnection.Open()
        End If

        Dim command As New SqlCommand(ResourceStrings.GetString(1018775372), _sqlConnection)
        Try
            Dim reader As SqlDataReader = command.ExecuteReader()
            While reader.Read()
                names.Add(reader.GetString(0))
            End While
        Catch ex As Exception
            Dialogs.ShowMessageBox(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
        End Try
        _sqlConnection.Close()

        Return names
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or an empty string when the query returns no rows
    ''' or fails.
    ''' </summary>
    Private Function ReadFirstValue() As String
        Dim value As String = String.Empty
        If _sqlConnection.State <> ConnectionState.Open Then
            _sqlConnection.Open()
        End If

        Dim command As New SqlCommand(ResourceStrings.GetString(1018775549), _sqlConnection)
        Try
            Dim reader As SqlDataReader = command.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                value = reader.GetString(0)
            End If
        Catch ex As Exception
            Dialogs.ShowMessageBox(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
        End Try
        _sqlConnection.Close()

        Return value
    End Function

#End Region

#Region "SQL events..."

    ''' <summary>
    ''' With SQL Server authentication chosen, Next is enabled only while every field is filled.
    ''' </summary>
    Private Sub OnSqlFieldsChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' With Windows security chosen, this handler leaves AllowNext as it is;
        ' OnSqlAuthenticationChanged sets it in that case.
        If Me.radSqlServerAuthentication.Checked AndAlso (Me.txtUserName.Text <> String.Empty And Me.txtPassword.Text <> String.Empty And Me.cmbSqlServer.Text <> String.Empty And Me.txtDatabase.Text <> String.Empty) Then
            Me.PageEight.AllowNext = True
        ElseIf Me.radSqlServerAuthentication.Checked Then
            Me.PageEight.AllowNext = False
        End If
    End Sub

    ''' <summary>
    ''' AllowNext is reset first and then re-enabled only if the selected mode's fields are filled.
    ''' SQL authentication needs all four fields; Windows security needs only server and database.
    ''' </summary>
    Private Sub OnSqlAuthenticationChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.PageEight.AllowNext = False

        If Me.radSqlServerAuthentication.Checked Then
            Me.txtUserName.TabStop = True
            Me.txtPassword.TabStop = True
            Me.chkSavePassword.TabStop = True
            If Me.txtUserName.Text <> String.Empty And Me.txtPassword.Text <> String.Empty And Me.cmbSqlServer.Text <> String.Empty And Me.txtDatabase.Text <> String.Empty Then
                Me.PageEight.AllowNext = True
            End If
        End If

        If Me.chkUseWindowsSecurity.Checked Then
            ' Credential controls leave the tab order when Windows security is in use, because
            ' they are not needed then.
            Me.txtUserName.TabStop = False
            Me.txtPassword.TabStop = False
            Me.chkSavePassword.TabStop = False
            If Me.cmbSqlServer.Text <> String.Empty And Me.txtDatabase.Text <> String.Empty Then
                Me.PageEight.AllowNext = True
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Produces one of two shapes. When both name and alias pairs are equal, it writes one name and
    ''' alias between resource fragments. For example, ("A","x","A","x") takes the first branch,
    ''' while ("A","x","B","y") yields a prefix, then "A x,B y", then a suffix. And evaluates both
    ''' comparisons.
    ''' </summary>
    Private Function BuildConnectionString(ByVal firstName As String, ByVal firstAlias As String, ByVal secondName As String, ByVal secondAlias As String) As String
        Dim builder As New StringBuilder()
        If firstName = secondName And firstAlias = secondAlias Then
            builder.Append(ResourceStrings.GetString(1018775448))
            builder.Append(firstName)
            builder.Append(ResourceStrings.GetString(1018772153))
            builder.Append(firstAlias)
            builder.Append(ResourceStrings.GetString(1018766002))
        Else
            builder.Append(ResourceStrings.GetString(1018775475))
            builder.Append(firstName)
            builder.Append(" "c)
            builder.Append(firstAlias)
            builder.Append(","c)
            builder.Append(secondName)
            builder.Append(" "c)
            builder.Append(secondAlias)
            builder.Append(ResourceStrings.GetString(1018773599))
        End If
        Return builder.ToString()
    End Function

#Region "File handling..."

    ''' <summary>
    ''' Clears the caller's list and then fills it, so the list acts as an output parameter. It adds
    ''' files matching the resource prefix plus extension in the folder, and also in every nested
    ''' folder when recursive is set. Names ending in the excluded resource suffix are skipped. The
    ''' return value is the final count of the list.
    ''' </summary>
    Private Function CollectFiles(ByVal folder As String, ByVal recursive As Boolean, ByVal extension As String, ByVal files As List(Of String)) As Integer
        files.Clear()
        Dim directory As New DirectoryInfo(folder)

        For Each found As FileInfo In directory.GetFiles(ResourceStrings.GetString(1018773581) & extension)
            ' The file name is upper-cased before the suffix test.
            If Not found.Name.ToUpper().EndsWith(ResourceStrings.GetString(1018773626)) Then
                files.Add(folder & ResourceStrings.GetString(1018760424) & found.Name)
            End If
        Next

        If recursive Then
            Dim subFolder As String
            Dim subFolders As New ArrayList()
            ' All descendant folders are gathered first, depth-first, before any of their files
            ' are read. If the root holds A, A holds B and the root also holds C, the order is A,
            ' B, C.
            AddSubdirectories(folder, subFolders)
            For Each subFolder In subFolders
                Dim subDirectory As New DirectoryInfo(subFolder)
                For Each subFile As FileInfo In subDirectory.GetFiles(ResourceStrings.GetString(1018773581) & extension)
                    If Not subFile.Name.ToUpper().EndsWith(ResourceStrings.GetString(1018773626)) Then
                        files.Add(subFolder & ResourceStrings.GetString(1018760424) & subFile.Name)
                    End If
                Next
            Next
        End If

        Return files.Count
    End Function

    ''' <summary>
    ''' Recurses once per nesting level. Each path is built from the parent path, the resource
    ''' separator and the child name, then added before its own children.
    ''' </summary>
    Private Sub AddSubdirectories(ByVal folder As String, ByRef folders As ArrayList)
        Dim directory As New DirectoryInfo(folder)
        For Each subDirectory As DirectoryInfo In directory.GetDirectories()
            Dim subPath As String = folder & ResourceStrings.GetString(1018760424) & subDirectory.Name
            folders.Add(subPath)
            AddSubdirectories(subPath, folders)
        Next
    End Sub

#End Region

#Region "Oracle events..."

    ''' <summary>
    ''' Page-confirm handler for the Oracle page. It uses the same transaction-size rules as the SQL
    ''' Server page but has no bulk-copy option, and it saves server, user and password. It then
    ''' test-opens an OracleConnection. Only a successful open sets _databaseKind to Oracle.
    ''' </summary>
    Private Sub OnOraclePageConfirm(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)
        If Not Dialogs.IsModal Then
            Dim inputValid As Boolean = True
            Dim transactionSize As Integer = -1
            Dim cipher As DesStringCipher
            Try
                transactionSize = CInt(Me.txtOracleTransactionSize.Text)
                If transactionSize < 0 Then
                    inputValid = False
                End If
            Catch ex As Exception
                ' The transaction size is not in numeric format, check if it is 'all' or 'Nothing'
                If Me.txtOracleTransactionSize.Text.ToUpper() = ResourceStrings.GetString(1018769696) Then
                    transactionSize = 0
                ElseIf Me.txtOracleTransactionSize.Text.ToUpper() = ResourceStrings.GetString(1018769882) Then
                    transactionSize = -1
                Else
                    inputValid = False
                End If
            End Try

            If inputValid Then
                ' PendingCount takes 0 or -1 from the keywords, or the parsed non-negative number.
                Me.PendingCount = transactionSize
                Me.pnlOracleBulkCopyArgs.Visible = False
                SettingsAccess.Settings.OracleTransactionSize = CStr(transactionSize)
                SettingsAccess.Settings.Save()
            Else
                ' An invalid size cancels the page change; the settings and the connection test
                ' below still run.
                Me.pnlOracleBulkCopyArgs.Visible = True
                e.Cancel = True
            End If

            cipher = New DesStringCipher()
            ' Store these Oracle values in the user settings
            SettingsAccess.Settings.OracleServer = Me.txtOracleServer.Text
            SettingsAccess.Settings.OracleUser = Me.txtOracleUser.Text
            ' When the save option is set, the password is stored encrypted with _passwordKey;
            ' otherwise the stored value is cleared.
            If Me.chkOraclePassword.Checked Then
                Dim encryptedString As String = cipher.Encrypt(Me.txtOraclePassword.Text, _passwordKey)
                SettingsAccess.Settings.OraclePassword = encryptedString
                SettingsAccess.Settings.OracleSavePassword = True
            Else
                SettingsAccess.Settings.OraclePassword = String.Empty
                SettingsAccess.Settings.OracleSavePassword = False
            End If
            SettingsAccess.Settings.Save()
        End If

        ' The server text is inserted as typed, while the user and password go through
        ' QuoteConnectionValue before being joined with the resource fragments.
        _connectionString = ResourceStrings.GetString(1018774791) & Me.txtOracleServer.Text & ResourceStrings.GetString(1018769894) & QuoteConnectionValue(Me.txtOracleUser.Text) & ResourceStrings.GetString(1018769814) & QuoteConnectionValue(Me.txtOraclePassword.Text) & ResourceStrings.GetString(1018769844)
        Try
            _oracleConnection = New OracleConnection(_connectionString)
            _oracleConnection.Open()
            _oracleConnection.Close()
            ' _databaseKind changes only after Open succeeds, so a failed test keeps the previous
            ' kind.
            _databaseKind = TableTypes.DatabaseKind.Oracle
            If Dialogs.IsModal Then
                Dialogs.ShowMessageBox(String.Format(ResourceStrings.GetString(1018773608), _settings.Password.ToUpper()), MsgBoxStyle.Information, String.Empty)
            End If
        Catch ex As Exception
            If Dialogs.IsModal Then
                ' In modal mode a failure is shown and End stops the process.
                Dialogs.ShowMessageBox(String.Format(ResourceStrings.GetString(1018773516), ex.Message), MsgBoxStyle.Critical, String.Empty)
                End
            End If
            ' In non-modal mode a failure clears the connection and connection string and keeps
            ' the message in _lastError.
            _lastError = ex.Message
            _oracleConnection = Nothing
            _connectionString = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Next on PageSeven is allowed only when user, server and password are all non-empty.
    ''' </summary>
    Private Sub OnOracleFieldsChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.txtOracleUser.Text <> String.Empty And Me.txtOracleServer.Text <> String.Empty And Me.txtOraclePassword.Text <> String.Empty Then
            Me.PageSeven.AllowNext = True
            Return
        End If
        Me.PageSeven.AllowNext = False
    End Sub

#End Region

#Region "Table name prefix..."

    ''' <summary>
    ''' The prefix is saved on every keystroke, but the table list is rebuilt only while the premium
    ''' prefix option is on.
    ''' </summary>
    Private Sub OnPrefixTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        SettingsAccess.Settings.PrefixText = Me.TextBoxEleven.Text
        SettingsAccess.Settings.Save()
        If SettingsAccess.Settings.PrefixPremiumTableNames Then
            RefreshTableItems()
        End If
    End Sub

    ''' <summary>
    ''' Saves the prefix only while CheckBoxSeven is checked; unchecking does nothing here.
    ''' </summary>
    Private Sub OnPrefixCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.CheckBoxSeven.Checked Then
            SettingsAccess.Settings.PrefixText = Me.TextBoxEleven.Text
            SettingsAccess.Settings.Save()
            If SettingsAccess.Settings.PrefixPremiumTableNames Then
                RefreshTableItems()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the CheckBoxSeven state as the premium-prefix flag and rebuilds the list whatever its
    ''' value.
    ''' </summary>
    Private Sub OnPrefixPremiumChanged(ByVal sender As Object, ByVal e As EventArgs)
        SettingsAccess.Settings.PrefixPremiumTableNames = Me.CheckBoxSeven.Checked
        SettingsAccess.Settings.Save()
        RefreshTableItems()
    End Sub

#End Region

#Region "Table management.."

    ''' <summary>
    ''' Rebuilds ListBoxOne from the definitions for _licenseTier, skipping tables whose lower-cased
    ''' name ends with the resource suffix. Names are cased per database kind: lower for PostgreSQL,
    ''' upper for Oracle and SQLite, and ApplyNameCase for SQL Server. Unless _isSaved is set, it
    ''' then compares with the existing tables and sets RunPreparation and _applyDirectly for
    ''' OnRunClick.
    ''' </summary>
    Private Sub RefreshTableItems()
        Me.ListBoxOne.Items.Clear()

        ' If the definitions fail to load, the list stays empty and the run flags keep their
        ' earlier values.
        If LoadDefinitions(_licenseTier, _tables, _filterItems) Then
            For Each table As TableDefinition In _tables
                If Not table.GetTableName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) Then
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.PostgreSql
                            Me.ListBoxOne.Items.Add(table.GetTableName().ToLower())
                        Case TableTypes.DatabaseKind.Oracle, TableTypes.DatabaseKind.SQLite
                            Me.ListBoxOne.Items.Add(table.GetTableName().ToUpper())
                        Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerExpress
                            Me.ListBoxOne.Items.Add(ApplyNameCase(table.GetTableName()))
                        Case Else
                            ' For any other database kind, the error is shown once for each table
                            ' in the loop.
                            Dialogs.ShowMessageBox(ResourceStrings.GetString(1018773544), MsgBoxStyle.Critical, _appTitle)
                    End Select
                End If
            Next

            If Not _isSaved Then
                ' Only -1, 0 and 1 are handled; any other result leaves labels and flags
                ' unchanged.
                Select Case CompareExistingTables()
                    ' For -1, both run flags are cleared and the extra options are shown.
                    ' CheckBoxTwo is not made visible for SQLite.
                    Case -1
                        Me.lblExistingTables.Text = ResourceStrings.GetString(1018773652)
                        RunPreparation = False
                        _applyDirectly = False
                        Me.CheckBoxFour.Visible = True
                        Me.PageFive.AllowNext = True
                        If _databaseKind <> TableTypes.DatabaseKind.SQLite Then
                            Me.CheckBoxTwo.Visible = True
                        End If

                    ' For 0, the run applies directly without preparation and the extra options
                    ' are hidden.
                    Case 0
                        Me.lblExistingTables.Text = ResourceStrings.GetString(1018773690)
                        RunPreparation = False
                        _applyDirectly = True
                        Me.PageFive.AllowNext = True
                        Me.CheckBoxFour.Visible = False
                        Me.CheckBoxTwo.Visible = False

                    ' For 1, the user is asked whether to continue. In modal mode no question is
                    ' asked and both flags are set, but PageFive.AllowNext is not changed. A No
                    ' answer clears both flags and blocks Next.
                    Case 1
                        Me.lblExistingTables.Text = ResourceStrings.GetString(1018773840)
                        Me.CheckBoxFour.Visible = False
                        Me.CheckBoxTwo.Visible = False
                        Dim message As New StringBuilder(ResourceStrings.GetString(1018773866))
                        message.Append(ResourceStrings.GetString(1018760037))
                        message.Append(ResourceStrings.GetString(1018773792))

                        If Dialogs.IsModal Then
                            RunPreparation = True
                            _applyDirectly = True
                        ElseIf Dialogs.ShowMessageBox(message.ToString(), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, _appTitle) = MsgBoxResult.Yes Then
                            RunPreparation = True
                            _applyDirectly = True
                            Me.PageFive.AllowNext = True
                        Else
                            RunPreparation = False
                            _applyDirectly = False
                            Me.PageFive.AllowNext = False
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The server list is filled only the first time the drop-down opens while it is still empty.
    ''' </summary>
    Private Sub OnDatabaseDropDown2(ByVal sender As Object, ByVal e As EventArgs)
        If Me.cmbSqlServer.Items.Count = 0 Then
            FillServerList(Me.cmbSqlServer)
        End If
    End Sub

#End Region

#Region "Premium LPI view..."

    ''' <summary>
    ''' Same gating as the PAF view option, applied to TextBoxNine and saved as the LPI flag.
    ''' </summary>
    Private Sub OnPremiumLpiChecked(ByVal sender As Object, ByVal e As EventArgs)
        ' LPI table and view working
        If Me.CheckBoxSix.Checked Then
            Me.TextBoxNine.Enabled = True
            If Regex.IsMatch(Me.TextBoxNine.Text, ResourceStrings.GetString(1018778386)) Then
                Me.PageFive.AllowNext = True
            Else
                Me.PageFive.AllowNext = False
            End If
        Else
            Me.TextBoxNine.Enabled = False
            Me.PageFive.AllowNext = True
        End If

        SettingsAccess.Settings.CreatePremiumViewLPI = Me.CheckBoxSix.Checked
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>
    ''' Re-checks the LPI view name on every change and saves it even when it does not match.
    ''' </summary>
    Private Sub OnPremiumNameLpiChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Regex.IsMatch(Me.TextBoxNine.Text, ResourceStrings.GetString(1018778386)) Then
            Me.PageFive.AllowNext = True
        Else
            Me.PageFive.AllowNext = False
        End If

        SettingsAccess.Settings.PremiumViewNameLPI = Me.TextBoxNine.Text
        SettingsAccess.Settings.Save()
    End Sub

#End Region

#Region "Standard and Plus views..."

    ''' <summary>
    ''' Gates Next on PageNine with the same pattern check. The flag is saved to CreateView for the
    ''' standard tiers and to CreatePlusView for the plus tiers. For premium and any other tier
    ''' nothing is saved.
    ''' </summary>
    Private Sub OnViewCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.chkCreateView.Checked Then
            Me.txtViewName.Enabled = True
            If Regex.IsMatch(Me.txtViewName.Text, ResourceStrings.GetString(1018778386)) Then
                Me.PageNine.AllowNext = True
            Else
                Me.PageNine.AllowNext = False
            End If
        Else
            Me.txtViewName.Enabled = False
            Me.PageNine.AllowNext = True
        End If

        Select Case _licenseTier
            Case TableTypes.TableType.standard, TableTypes.TableType.standard_v2
                SettingsAccess.Settings.CreateView = Me.chkCreateView.Checked
                SettingsAccess.Settings.Save()
            Case TableTypes.TableType.plus, TableTypes.TableType.plus_v2
                SettingsAccess.Settings.CreatePlusView = Me.chkCreateView.Checked
                SettingsAccess.Settings.Save()
            Case TableTypes.TableType.premium
        End Select
    End Sub

    ''' <summary>
    ''' The name is saved per tier in the same way as the flag; premium and other tiers save
    ''' nothing.
    ''' </summary>
    Private Sub OnViewNameChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Regex.IsMatch(Me.txtViewName.Text, ResourceStrings.GetString(1018778386)) Then
            Me.PageNine.AllowNext = True
        Else
            Me.PageNine.AllowNext = False
        End If

        Select Case _licenseTier
            Case TableTypes.TableType.standard, TableTypes.TableType.standard_v2
                SettingsAccess.Settings.ViewName = Me.txtViewName.Text
                SettingsAccess.Settings.Save()
            Case TableTypes.TableType.plus, TableTypes.TableType.plus_v2
                SettingsAccess.Settings.PlusViewName = Me.txtViewName.Text
                SettingsAccess.Settings.Save()
            Case TableTypes.TableType.premium
        End Select
    End Sub

    ''' <summary>
    ''' Only runs when the view option is checked and the formatted name is not empty. It drops the
    ''' view first, then builds the create statement. The columns come from AppendTableStatements
    ''' for the first table, plus AppendTableNames, and then the source table is added. _tables must
    ''' hold at least one entry, or _tables(0) throws.
    ''' </summary>
    Private Sub CreateViewScripts()
        If Me.chkCreateView.Checked Then
            Dim viewName As String = FormatQualifiedName(Me.txtViewName.Text)
            If viewName <> String.Empty Then
                Dim dropSql As String = ResourceStrings.GetString(1018780859) & viewName
                Dim sourceTable As String
                Dim createSql, columns As StringBuilder

                ' The drop's Boolean result is not checked, so a missing view does not stop the
                ' create.
                TryExecuteSql(dropSql, False, 0)

                ' The source table is formatted for the FROM part, while AppendTableStatements
                ' below receives the raw table name.
                sourceTable = FormatQualifiedName(_tables(0).GetTableName())
                createSql = New StringBuilder(ResourceStrings.GetString(1018781009))
                createSql.Append(viewName)
                createSql.Append(ResourceStrings.GetString(1018780996))
                columns = New StringBuilder()
                AppendTableStatements(_tables(0).GetTableName(), columns, False)
                createSql.Append(columns.ToString())
                AppendTableNames(sourceTable, createSql)
                createSql.Append(ResourceStrings.GetString(1018781050))
                createSql.Append(sourceTable)

                TryExecuteSql(createSql.ToString(), True, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds columns only for PostgreSQL; other kinds leave the builder unchanged. For table t with
    ''' columns a and b, it appends the resource separator, then t.a, then the separator, then t.b.
    ''' </summary>
    Private Sub AppendTableNames(ByVal tableName As String, ByRef builder As StringBuilder)
        Dim columnNames As List(Of String)
        If _databaseKind = TableTypes.DatabaseKind.PostgreSql Then
            columnNames = LoadPgColumns(tableName)
            For Each columnName As String In columnNames
                builder.Append(ResourceStrings.GetString(1018772153))
                builder.Append(tableName)
                builder.Append("."c)
                builder.Append(columnName)
            Next
        End If
    End Sub

#End Region

#Region "Run..."

    ''' <summary>
    ''' The setting and ButtonThree's enabled state follow the checkbox, and the value is saved at
    ''' once.
    ''' </summary>
    Private Sub OnInterfaceTableChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.CheckBoxThree.Checked Then
            SettingsAccess.Settings.CreateInterfaceTable = True
            Me.ButtonThree.Enabled = True
        Else
            SettingsAccess.Settings.CreateInterfaceTable = False
            Me.ButtonThree.Enabled = False
        End If
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>
    ''' canRun is false when the SQLite target file is missing or when RefreshTableItems set either
    ''' run flag, and that value goes to ProgressDialog. The migration itself starts only if
    ''' ConfirmRun returns True. It then moves to the next page and locks navigation while
    ''' RunMigration runs on the UI thread.
    ''' </summary>
    Private Sub OnRunClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim canRun As Boolean = True
        If _databaseKind = TableTypes.DatabaseKind.SQLite AndAlso Not File.Exists(TargetFilePath) Then
            canRun = False
        End If
        ' Or evaluates both flags; either one set is enough to clear canRun.
        If RunPreparation Or _applyDirectly Then
            canRun = False
        End If

        RefreshState(False)
        Dim progress As New ProgressDialog(canRun) With {.StartPosition = FormStartPosition.CenterParent, .Owner = Me}
        progress.ShowDialog()

        If ConfirmRun() Then
            Me.wizMain.NextPage(Nothing, False)
            SetNavigationEnabled(False)
            Me.pnlProgress.Visible = True
            Me.PageSix.AllowBack = False
            Me.PageSix.AllowNext = False
            ' DoEvents lets the page change and the progress panel paint before the long run
            ' blocks the message loop.
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' A failure is logged and shown, and the run no longer counts as in progress; the
            ' cursor and Back button are still restored. Next stays disabled after the run.
            Try
                RunMigration()
            Catch ex As Exception
                Dialogs.Log.WriteError(ex.Message)
                Dialogs.ShowMessageBox(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                RunState = TableTypes.ExportMode.Completed
            End Try
            System.Windows.Forms.Cursor.Current = Cursors.Default
            RefreshState(False)
            Me.PageSix.AllowBack = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the run state to InProgress, resolves the edition and loads all definitions without a
    ''' filter. For SQL Server it builds each table's schema, then builds and executes the create
    ''' script. Then it applies statements, runs the checks and renames a column. It may build the
    ''' interface table, then runs a second statement pass, the scripts and the PostgreSQL table
    ''' rebuild. The state ends as Completed.
    ''' </summary>
    Private Sub RunMigration()
        LogMessage(ResourceStrings.GetString(1018773993), True)
        Me.PanelTwo.Visible = False
        Me.txtLog.Text = String.Empty
        RunState = TableTypes.ExportMode.InProgress
        ReadSelectedDatabase()
        Dim initialMap As New ColumnMap(_licenseTier)

        ' A RequestedEdition of 0 means no choice was made, so the current tier is used. For
        ' example, 0 with tier plus gives plus, while a requested premium replaces the tier.
        If RequestedEdition = 0 Then
            RequestedEdition = _licenseTier
        End If
        _licenseTier = RequestedEdition

        ' No filter list is passed, unlike in RefreshTableItems. The exception is caught in
        ' OnRunClick, logged and shown.
        If Not LoadDefinitions(_licenseTier, _tables, Nothing) Then
            Throw New Exception(ResourceStrings.GetString(1018773896))
        End If

        Dim schemaName As String
        Dim tableNames As List(Of String)
        Dim index As Integer
        Dim script As String

        ' Schemas are built per table only for the two SQL Server kinds; other kinds keep what
        ' LoadDefinitions returned.
        If _databaseKind = TableTypes.DatabaseKind.SqlServer Or _databaseKind = TableTypes.DatabaseKind.SqlServerExpress Then
            For index = 0 To _tables.Count - 1
                _tables(index).Schema = BuildTableSchema(_tables(index))
            Next
        End If

        _columnMap = New ColumnMap(_licenseTier)
        RunSelectedCommand()
        schemaName = FindSelectedName()
        script = String.Empty
        tableNames = New List(Of String)
        Dim indexNames As New List(Of String)

        ' If BuildCreateScript returns False, nothing is executed and no message is shown; the
        ' state still becomes Completed below.
        If BuildCreateScript(schemaName, script, tableNames, indexNames) Then
            If TryExecuteSql(script, True, 0) Then
                ApplyStatements(schemaName, tableNames)
                RequiresCheck(schemaName)
                RenameColumn(schemaName, ResourceStrings.GetString(1018774130))
                ' The same list is reused for the second ApplyStatements pass. It holds
                ' _databaseName, plus _connectionPrefix when the interface table was built and the
                ' run was not cancelled.
                tableNames.Clear()
                tableNames.Add(_databaseName)

                ' The interface table is built when its setting is on, and also in modal mode
                ' regardless of the setting.
                If SettingsAccess.Settings.InterfaceTableConcatenatedAddresses Or Dialogs.IsModal Then
                    AppendLog(ResourceStrings.GetString(1018774141))
                    Dialogs.Log.WriteInfo(ResourceStrings.GetString(1018774141))
                    Application.DoEvents()
                    BuildInterfaceTable(schemaName)
                    If RunState <> TableTypes.ExportMode.Cancelled Then
                        tableNames.Add(_connectionPrefix)
                    End If
                End If

                ' If RunState is Cancelled at this point, the remaining steps are skipped and a
                ' different message is logged.
                If RunState <> TableTypes.ExportMode.Cancelled Then
                    ApplyStatements(schemaName, tableNames)
                    RunScripts(schemaName)
                    RecreatePgTables(schemaName)
                    LogMessage(ResourceStrings.GetString(1018774021), True)
                Else
                    LogMessage(ResourceStrings.GetString(1018774055), True)
                End If
            Else
                ' A failed create script is reported with _lastError appended to the message.
                Dialogs.ShowMessageBox(ResourceStrings.GetString(1018774256) & _lastError, MsgBoxStyle.Exclamation, _appTitle)
            End If
        End If

        ' The state becomes Completed on every path that reaches here. The edition and the loaded
        ' tables are kept for later pages.
        RunState = TableTypes.ExportMode.Completed
        RequestedEdition = _licenseTier
        SelectedProfiles = _tables
    End Sub

#End Region

End Class
