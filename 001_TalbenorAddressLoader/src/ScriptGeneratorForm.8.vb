' Runs the database-side steps of an address load against whichever back end _databaseKind
' selects, and handles several wizard events. Per-table statements, row counts, per-column
' statements after export, and Postgres and MSSQL post-steps are assembled from ResourceStrings
' text and identifiers passed through the form's name formatters. They are then sent through
' TryExecuteSql, which opens the matching connection, runs one non-query and closes it again,
' leaving any failure message in _lastError for callers to log. ExportTables fixes the order: for
' each table a first statement, then ExecuteSetupStatement, then one statement per flagged column,
' and finally RunPostgresPostScripts and ResetIdentityColumns. OnFormLoad fills the option
' controls from saved settings when interactive, or from _settings in command-line mode, and
' CompareExistingTables reports how many planned tables already exist in the target.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Does nothing unless HasSourceTag is set. It builds one statement whose prefix carries an
    ''' identifier derived from the owned table name plus a fixed column text, then adds the table
    ''' and that column in a dialect-specific form. On success the table and column are appended to
    ''' the log and the method returns; otherwise _lastError, filled by TryExecuteSql, goes to the
    ''' error log.
    ''' </summary>
    Private Sub ExecuteTableDdl(ByVal tableName As String)
        If HasSourceTag Then
            ProgressLabel.Text = ResourceStrings.GetString(1018779513)
            Dialogs.Log.Info(String.Format(ResourceStrings.GetString(1018779407), ResourceStrings.GetString(1018772440)))
            ' DoEvents lets the progress label repaint before the blocking database call below.
            Application.DoEvents()
            ' The identifier is built before the dialect switch so every branch shares the same
            ' statement prefix.
            Dim formattedName As String = FormatIdentifier(String.Format(ResourceStrings.GetString(1018779435), FormatOwnedName(tableName), ResourceStrings.GetString(1018772440)))
            Dim sb As New StringBuilder
            sb.AppendFormat(ResourceStrings.GetString(1018779609), formattedName)
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Oracle11Plus, TableTypes.DatabaseKind.MSAccess
                    ' Oracle11Plus and MSAccess put the name-cased column in parentheses directly
                    ' after the name-cased table.
                    sb.Append(ApplyNameCase(tableName))
                    sb.Append("("c)
                    sb.Append(ApplyNameCase(ResourceStrings.GetString(1018772440)))
                    sb.Append(")"c)
                Case TableTypes.DatabaseKind.PostgresSQL
                    sb.Append(FormatQualifiedName(tableName))
                    sb.Append(ResourceStrings.GetString(1018778833))
                    sb.Append("("c)
                    ' Postgres lower-cases the column text instead of passing it through
                    ' ApplyNameCase, and uses the qualified table name.
                    sb.Append(ResourceStrings.GetString(1018772440).ToLower())
                    sb.Append(")"c)
                Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                    sb.Append(FormatQualifiedName(tableName))
                    ' Unlike the other branches, no opening parenthesis is appended here; only the
                    ' closing one is, after the separator text and the name-cased column.
                    sb.Append(ResourceStrings.GetString(1018767359))
                    sb.Append(ApplyNameCase(ResourceStrings.GetString(1018772440)))
                    sb.Append(")"c)
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018779636), MsgBoxStyle.Critical, _appTitle)
            End Select

            Dim query As String = sb.ToString
            ' With showError False a failure opens no dialog; it surfaces only through _lastError,
            ' which is logged below.
            Dim showError As Boolean = False
            Dim affectedRows As Integer = 0
            If TryExecuteSql(query, showError, affectedRows) Then
                AppendLog(String.Format(ResourceStrings.GetString(1018779568), ApplyNameCase(tableName), ApplyNameCase(ResourceStrings.GetString(1018772440))))
                Return
            End If
            Dialogs.Log.Error(_lastError)
        End If
    End Sub

    ''' <summary>
    ''' Runs one setup statement per table, guarded by HasSourceTag. It uses the same derived
    ''' identifier pattern as ExecuteTableDdl, but built from the qualified rather than the owned
    ''' table name. The Access and MSSQL templates also receive the table name (raw for Access,
    ''' name-cased for MSSQL), while Postgres and Oracle receive only the identifier. The result of
    ''' TryExecuteSql is ignored, so a failure leaves nothing behind except _lastError. ExportTables
    ''' calls this once per table.
    ''' </summary>
    Private Sub ExecuteSetupStatement(ByVal tableName As String)
        If HasSourceTag Then
            Dim sb As New StringBuilder
            Dim formattedName As String = FormatIdentifier(String.Format(ResourceStrings.GetString(1018779435), FormatQualifiedName(tableName), ResourceStrings.GetString(1018772440)))
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.MSAccess
                    sb.AppendFormat(ResourceStrings.GetString(1018772868), formattedName, tableName)
                Case TableTypes.DatabaseKind.PostgresSQL, TableTypes.DatabaseKind.Oracle11Plus
                    sb.AppendFormat(ResourceStrings.GetString(1018777681), formattedName)
                Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                    sb.AppendFormat(ResourceStrings.GetString(1018777674), formattedName, ApplyNameCase(tableName))
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018777706), MsgBoxStyle.Critical, _appTitle)
            End Select
            Dim query As String = sb.ToString
            Dim showError As Boolean = False
            Dim affectedRows As Integer = 0
            TryExecuteSql(query, showError, affectedRows)
        End If
    End Sub

    ''' <summary>
    ''' For each table not ending in the excluded suffix, this runs a statement formatted with the
    ''' table name, the fixed column identifier and _schemaName. It reports the count that
    ''' TryExecuteSql hands back through its ByRef argument.
    ''' </summary>
    Private Sub ReportRowCounts()
        Dim table As TableDefinition
        Dim rowCount As Integer
        Dim message As String
        Dim query As String
        If HasSourceTag Then
            For Each table In _tables
                ' The name is lower-cased before the suffix test; CompareExistingTables skips
                ' tables by the same suffix text.
                If Not table.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) Then
                    query = String.Format(ResourceStrings.GetString(1018777632), table.GetName(), FormatIdentifier(ResourceStrings.GetString(1018772440)), _schemaName)
                    ' Reset for each table so that, if execution fails before assigning the ByRef
                    ' value, the previous table's count can't be reported.
                    rowCount = 0
                    ' A failure is shown and logged. Only a positive count is reported, and a
                    ' count of exactly 1 uses the singular message.
                    If Not TryExecuteSql(query, True, rowCount) Then
                        Dialogs.Log.Error(_lastError)
                    ElseIf rowCount > 0 Then
                        message = String.Format(ResourceStrings.GetString(1018777800), rowCount, table.GetName(), _schemaName)
                        If rowCount = 1 Then
                            message = String.Format(ResourceStrings.GetString(1018777751), table.GetName(), _schemaName)
                        End If
                        LogMessage(message, False)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Central executor for a single non-query. It clears _lastError, then dispatches on
    ''' _databaseKind. Access opens through OpenOleDbConnection; the other kinds open the shared
    ''' connection only if it isn't already Open. The query runs with CommandTimeout 0, meaning no
    ''' time limit, and the provider's row count goes to affectedRows. The command is disposed and
    ''' the connection is closed before True is returned. On an exception the message is stored in
    ''' _lastError and shown only when showError is True, and False is returned.
    ''' </summary>
    Private Function TryExecuteSql(ByVal query As String, ByVal showError As Boolean, ByRef affectedRows As Integer) As Boolean
        _lastError = String.Empty
        If String.IsNullOrWhiteSpace(query) Then
            _lastError = ResourceStrings.GetString(1018777791)
            Return True
        End If
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.MSAccess
                Dim cmd As OleDbCommand
                Try
                    If Not OpenOleDbConnection() Then
                        ' A failed open returns False here without this method setting _lastError.
                        Return False
                    End If
                    cmd = New OleDbCommand With {.Connection = _oleDbConnection, .CommandText = query, .CommandTimeout = 0}
                    ' ExecuteNonQuery returns the number of rows affected, or -1 where the
                    ' provider reports none; callers read it through the ByRef argument.
                    affectedRows = cmd.ExecuteNonQuery
                    cmd.Dispose()
                    ' Each call closes its connection after use, so the next call, here or in
                    ' ExportTables, has to reopen it.
                    _oleDbConnection.Close()
                    Return True
                Catch ex As Exception
                    If showError Then Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                    _lastError = ex.Message
                    Return False
                End Try
            Case TableTypes.DatabaseKind.PostgresSQL
                ' Reopened only when not Open, because each earlier successful call closes it.
                If _postgresConnection.State <> ConnectionState.Open Then _postgresConnection.Open()
                Dim cmd As New NpgsqlCommand
                cmd.Connection = _postgresConnection
                cmd.CommandTimeout = 0
                Try
                    cmd.CommandText = query
                    affectedRows = cmd.ExecuteNonQuery()
                    cmd.Dispose()
                    _postgresConnection.Close()
                    Return True
                Catch ex As Exception
                    If showError Then Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                    _lastError = ex.Message
                    Return False
                End Try
            Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                If _sqlConnection.State <> ConnectionState.Open Then _sqlConnection.Open()
                Dim cmd As New SqlCommand
                cmd.Connection = _sqlConnection
                cmd.CommandTimeout = 0
                Try
                    cmd.CommandText = query
                    affectedRows = cmd.ExecuteNonQuery()
                    cmd.Dispose()
                    _sqlConnection.Close()
                    Return True
                Catch ex As Exception
                    If showError Then Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                    _lastError = ex.Message
                    Return False
                End Try
            Case TableTypes.DatabaseKind.Oracle11Plus
                If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()
                Dim cmd As New OracleCommand()
                cmd.Connection = _oracleConnection
                cmd.CommandTimeout = 0
                Try
                    cmd.CommandText = query
                    affectedRows = cmd.ExecuteNonQuery()
                    cmd.Dispose()
                    _oracleConnection.Close()
                    Return True
                Catch ex As Exception
                    If showError Then Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                    _lastError = ex.Message
                    Return False
                End Try
        End Select
        ' Reached only for kinds with no branch above, such as None, because every handled branch
        ' returns on every path through its Try.
        Dialogs.ShowMessage(ResourceStrings.GetString(1018777934), MsgBoxStyle.Critical, _appTitle)
        Return False
    End Function

    ''' <summary>
    ''' Runs after data has been loaded, one table at a time. If a table has a source name, a
    ''' dialect-specific statement is built from the table name and a fixed suffix; Access runs
    ''' nothing at that step. ExecuteSetupStatement runs next, then one statement for each flagged
    ''' column, whose object name is the table name, a separator, the column path and a suffix.
    ''' Exceptions from these statements are caught and dropped, so one failure doesn't stop the
    ''' remaining tables or columns, and only successes are logged. The post-steps follow the loop.
    ''' </summary>
    Private Sub ExportTables()
        ProgressLabel.Text = ResourceStrings.GetString(1018777857)
        Application.DoEvents()
        For Each table As TableDefinition In _tables
            If table.GetSourceName() <> String.Empty Then
                Select Case _databaseKind
                    ' Intentionally empty: Access has no per-table statement at this step.
                    Case TableTypes.DatabaseKind.MSAccess
                    Case TableTypes.DatabaseKind.PostgresSQL
                        ' Postgres prefixes _databaseName2 and a separator, then name-cases the
                        ' owned table name together with the suffix as one string.
                        Dim pgQuery As String = ResourceStrings.GetString(1018777919) & _databaseName2 & ResourceStrings.GetString(1018778658) & ApplyNameCase(FormatOwnedName(table.GetName()) & ResourceStrings.GetString(1018768229))
                        If _postgresConnection.State <> ConnectionState.Open Then _postgresConnection.Open()
                        Dim pgCommand As New NpgsqlCommand
                        pgCommand.Connection = _postgresConnection
                        pgCommand.CommandTimeout = 0
                        Try
                            pgCommand.CommandText = pgQuery
                            pgCommand.ExecuteNonQuery()
                            Dialogs.Log.Info(ResourceStrings.GetString(1018777901) & table.GetName())
                            pgCommand.Dispose()
                        Catch ex As Exception
                        End Try
                        ' Closed after the Try whether the statement succeeded or not, so the
                        ' state check on the next pass reopens it.
                        _postgresConnection.Close()
                    Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                        ' MSSQL name-cases only the suffix, then appends a separator text and the
                        ' qualified table name after the owned name.
                        Dim sqlQuery As String = ResourceStrings.GetString(1018777919) & FormatOwnedName(table.GetName()) & ApplyNameCase(ResourceStrings.GetString(1018768229)) & ResourceStrings.GetString(1018768306) & FormatQualifiedName(table.GetName())
                        If _sqlConnection.State <> ConnectionState.Open Then _sqlConnection.Open()
                        Dim sqlCommand As New SqlCommand
                        sqlCommand.Connection = _sqlConnection
                        sqlCommand.CommandTimeout = 0
                        Try
                            sqlCommand.CommandText = sqlQuery
                            sqlCommand.ExecuteNonQuery()
                            Dialogs.Log.Info(ResourceStrings.GetString(1018777901) & table.GetName())
                            sqlCommand.Dispose()
                        Catch ex As Exception
                        End Try
                        _sqlConnection.Close()
                    Case TableTypes.DatabaseKind.Oracle11Plus
                        ' Oracle uses the bare table name with the suffix, without any owner or
                        ' database prefix.
                        Dim oraQuery As String = ResourceStrings.GetString(1018777919) & ApplyNameCase(table.GetName() & ResourceStrings.GetString(1018768229))
                        If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()
                        Dim oraCommand As New OracleCommand
                        oraCommand.Connection = _oracleConnection
                        oraCommand.CommandTimeout = 0
                        Try
                            oraCommand.CommandText = oraQuery
                            oraCommand.ExecuteNonQuery()
                            Dialogs.Log.Info(ResourceStrings.GetString(1018777901) & table.GetName())
                            oraCommand.Dispose()
                        Catch ex As Exception
                        End Try
                        _oracleConnection.Close()
                    Case Else
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018778061), MsgBoxStyle.Critical, _appTitle)
                End Select
            End If

            ' Runs for every table, including those with an empty source name that skipped the
            ' statement above.
            ExecuteSetupStatement(table.GetName())

            For Each column As ImportOptions In table.Columns
                If column.GetIsFlagged() Then
                    Dim sb As New StringBuilder
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.MSAccess
                            sb.Append(ResourceStrings.GetString(1018777919))
                            ' For a table "addr" and column path "p", the name is
                            ' ApplyNameCase("addr" & separator & "p" & suffix); Oracle composes it
                            ' the same way, and MSSQL uses FormatOwnedName instead.
                            Dim accessIndexName As String = ApplyNameCase(table.GetName() & ResourceStrings.GetString(1018772141) & column.GetPath() & ResourceStrings.GetString(1018778666))
                            sb.Append(accessIndexName)
                            sb.Append(ResourceStrings.GetString(1018768306))
                            sb.Append(table.GetName())
                            ' Access uses a fresh connection built from _connectionString rather
                            ' than the shared _oleDbConnection, and the Finally disposes it even
                            ' when the statement throws.
                            Dim connection As New OleDbConnection
                            Try
                                connection.ConnectionString = _connectionString
                                connection.Open()
                                Dim accessCommand As New OleDbCommand With {.Connection = connection, .CommandText = sb.ToString}
                                accessCommand.ExecuteNonQuery()
                                Dialogs.Log.Info(accessIndexName & ResourceStrings.GetString(1018777989))
                                accessCommand.Dispose()
                                connection.Close()
                            Catch ex As Exception
                            Finally
                                connection.Dispose()
                            End Try
                        Case TableTypes.DatabaseKind.PostgresSQL
                            sb.Append(ResourceStrings.GetString(1018777919))
                            ' Postgres and Oracle statements end with the object name alone; only
                            ' Access and MSSQL append a separator and the table name.
                            Dim pgIndexName As String = _databaseName2 & ResourceStrings.GetString(1018778658) & ApplyNameCase(FormatOwnedName(table.GetName()) & ResourceStrings.GetString(1018772141) & column.GetPath() & ResourceStrings.GetString(1018778666))
                            sb.Append(pgIndexName)
                            If _postgresConnection.State <> ConnectionState.Open Then _postgresConnection.Open()
                            Dim pgCommand As New NpgsqlCommand
                            pgCommand.Connection = _postgresConnection
                            pgCommand.CommandTimeout = 0
                            Try
                                pgCommand.CommandText = sb.ToString
                                pgCommand.ExecuteNonQuery()
                                Dialogs.Log.Info(pgIndexName & ResourceStrings.GetString(1018777989))
                                pgCommand.Dispose()
                            Catch ex As Exception
                            End Try
                            _postgresConnection.Close()
                        Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                            sb.Append(ResourceStrings.GetString(1018777919))
                            ' The whole composed name goes through FormatOwnedName, so the owner
                            ' prefix is applied to the complete string.
                            Dim sqlIndexName As String = FormatOwnedName(table.GetName() & ResourceStrings.GetString(1018772141) & column.GetPath() & ResourceStrings.GetString(1018778666))
                            sb.Append(sqlIndexName)
                            sb.Append(ResourceStrings.GetString(1018768306))
                            sb.Append(FormatQualifiedName(table.GetName()))
                            If _sqlConnection.State <> ConnectionState.Open Then _sqlConnection.Open()
                            Dim sqlCommand As New SqlCommand
                            sqlCommand.Connection = _sqlConnection
                            sqlCommand.CommandTimeout = 0
                            Try
                                sqlCommand.CommandText = sb.ToString
                                sqlCommand.ExecuteNonQuery()
                                Dialogs.Log.Info(sqlIndexName & ResourceStrings.GetString(1018777989))
                                sqlCommand.Dispose()
                            Catch ex As Exception
                            End Try
                            _sqlConnection.Close()
                        Case TableTypes.DatabaseKind.Oracle11Plus
                            sb.Append(ResourceStrings.GetString(1018777919))
                            Dim oraIndexName As String = ApplyNameCase(table.GetName() & ResourceStrings.GetString(1018772141) & column.GetPath() & ResourceStrings.GetString(1018778666))
                            sb.Append(oraIndexName)
                            If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()
                            Dim oraCommand As New OracleCommand
                            oraCommand.Connection = _oracleConnection
                            oraCommand.CommandTimeout = 0
                            Try
                                oraCommand.CommandText = sb.ToString
                                oraCommand.ExecuteNonQuery()
                                Dialogs.Log.Info(oraIndexName & ResourceStrings.GetString(1018777989))
                                oraCommand.Dispose()
                            Catch ex As Exception
                            End Try
                            _oracleConnection.Close()
                        Case Else
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018778061), MsgBoxStyle.Critical, _appTitle)
                    End Select
                End If
            Next
        Next
        ' Both post-steps check _databaseKind themselves, so for other kinds these calls do
        ' nothing. They run only after every table's statements have been sent.
        RunPostgresPostScripts()
        ResetIdentityColumns()
        AppendLog(ResourceStrings.GetString(1018778046))
    End Sub

    ''' <summary>
    ''' Applies to the MSSQL kinds only. For each table, a name built from _databaseName2 and the
    ''' table name is upper-cased and formatted into a lookup query on the shared connection. The
    ''' first column of the first row is read as a string, and if it is non-empty a second statement
    ''' for that table runs silently through TryExecuteSql. Any exception, including the one
    ''' GetString throws on a database NULL, skips just that table.
    ''' </summary>
    Private Sub ResetIdentityColumns()
        Dim reader As SqlDataReader
        Dim tableName As String
        Dim identityName As String
        Dim table As TableDefinition
        Dim query As String
        Dim command As SqlCommand
        If _databaseKind = TableTypes.DatabaseKind.easySQL Or _databaseKind = TableTypes.DatabaseKind.MSSQL Then
            For Each table In _tables
                tableName = String.Format(ResourceStrings.GetString(1018779021), _databaseName2, table.GetName()).ToUpper()
                query = String.Format(ResourceStrings.GetString(1018778192), tableName)
                ' TryExecuteSql closes _sqlConnection after each statement, so it is reopened here
                ' on each pass.
                If _sqlConnection.State <> ConnectionState.Open Then _sqlConnection.Open()
                command = New SqlCommand(query, _sqlConnection)
                identityName = String.Empty
                Try
                    reader = command.ExecuteReader()
                    If reader.HasRows Then
                        reader.Read()
                        identityName = reader.GetString(0)
                    End If
                    ' The reader must be closed before TryExecuteSql reuses the same connection,
                    ' which can hold only one open reader at a time unless multiple active result
                    ' sets are enabled.
                    reader.Close()
                    If identityName <> String.Empty Then
                        Dim reseedQuery As String = String.Format(ResourceStrings.GetString(1018778335), tableName)
                        Dim showError As Boolean = False
                        Dim affectedRows As Integer = 0
                        TryExecuteSql(reseedQuery, showError, affectedRows)
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies to Postgres only. For each table, LoadPgColumns returns column names. For each name,
    ''' the owned table name, a separator, the column and a suffix are composed and formatted into
    ''' the same template ExecuteSetupStatement uses for Postgres and Oracle. Each statement runs
    ''' without a dialog, and only successful ones are logged.
    ''' </summary>
    Private Sub RunPostgresPostScripts()
        Dim table As TableDefinition
        Dim sequenceName As String
        Dim columns As List(Of String)
        Dim column As String
        Dim query As String
        If _databaseKind = TableTypes.DatabaseKind.PostgresSQL Then
            For Each table In _tables
                columns = LoadPgColumns(table.GetName())
                For Each column In columns
                    sequenceName = FormatOwnedName(table.GetName()) & ResourceStrings.GetString(1018772141) & column & ResourceStrings.GetString(1018778798)
                    query = String.Format(ResourceStrings.GetString(1018777681), sequenceName)
                    Dim statement As String = query
                    Dim showError As Boolean = False
                    Dim affectedRows As Integer = 0
                    If TryExecuteSql(statement, showError, affectedRows) Then
                        Dialogs.Log.Info(String.Format(ResourceStrings.GetString(1018778364), sequenceName))
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The current TextBoxOne path is preselected in the dialog only when it contains a marker
    ''' text. On OK the chosen path goes to TextBoxOne and to ConfigStore, and FolderPage allows
    ''' Next unless TextBoxTwo, lower-cased, equals a fixed text. Cancel changes nothing.
    ''' </summary>
    Private Sub OnBrowseFolderClick(ByVal sender As Object, ByVal e As EventArgs)
        FolderBrowser.Description = ResourceStrings.GetString(1018778260)
        FolderBrowser.ShowNewFolderButton = True
        If TextBoxOne.Text.Contains(ResourceStrings.GetString(1018760424)) Then
            FolderBrowser.SelectedPath = TextBoxOne.Text
        End If
        If FolderBrowser.ShowDialog() = DialogResult.OK Then
            TextBoxOne.Text = FolderBrowser.SelectedPath
            ConfigStore.SetValue(ResourceStrings.GetString(1018760228), TextBoxOne.Text)
            If TextBoxTwo.Text.ToLower() <> ResourceStrings.GetString(1018760240) Then
                FolderPage.AllowNext = True
            Else
                FolderPage.AllowNext = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' RadioTwo turns UseAppData on and disables the manual folder box and its button, and the
    ''' settings are saved at once. Next is then allowed when TextBoxTwo isn't the fixed text and
    ''' either UseAppData is on or TextBoxOne holds a path. For example, RadioTwo unchecked with
    ''' TextBoxOne empty blocks Next.
    ''' </summary>
    Private Sub OnUseAppDataCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If RadioTwo.Checked Then
            SettingsAccess.Settings.UseAppData = True
            TextBoxOne.Enabled = False
            ButtonOne.Enabled = False
        Else
            SettingsAccess.Settings.UseAppData = False
            TextBoxOne.Enabled = True
            ButtonOne.Enabled = True
        End If
        SettingsAccess.Settings.Save()
        If TextBoxTwo.Text.ToLower() <> ResourceStrings.GetString(1018760240) Then
            If SettingsAccess.Settings.UseAppData Then
                FolderPage.AllowNext = True
            ElseIf TextBoxOne.Text <> String.Empty Then
                FolderPage.AllowNext = True
            Else
                FolderPage.AllowNext = False
            End If
        Else
            FolderPage.AllowNext = False
        End If
    End Sub

    ''' <summary>
    ''' There are two paths. Interactively, the schema controls are hidden, a connection object must
    ''' exist for the chosen kind, the schema list is filled for Postgres and MSSQL, and the options
    ''' are loaded from SettingsAccess. In command-line mode the options come from _settings
    ''' instead, and an invalid view name stops the program.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
        If Not Dialogs.IsCommandLineMode Then
            MainWizard.CancelButtonText = ResourceStrings.GetString(1018769978)
            SchemaComboBox.Visible = False
            SchemaLabel.Visible = False
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.PostgresSQL
                    ' A connection that was never created sends the wizard back one page and shows
                    ' whatever _lastError holds, which is then cleared.
                    If IsNothing(_postgresConnection) Then
                        MainWizard.PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty
                        Return
                    End If
                    PopulateSchemaList()
                Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                    If IsNothing(_sqlConnection) Then
                        MainWizard.PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty
                        Return
                    End If
                    PopulateSchemaList()
                ' Oracle checks only for the connection and fills no schema list.
                Case TableTypes.DatabaseKind.Oracle11Plus
                    If IsNothing(_oracleConnection) Then
                        MainWizard.PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty
                        Return
                    End If
                ' MSAccess has no case here, so it goes straight on to loading settings without a
                ' connection check.
                Case TableTypes.DatabaseKind.None
                    MainWizard.PreviousPage()
                    Return
            End Select
            PafViewCheckBox.Checked = SettingsAccess.Settings.CreatePremiumViewPAF
            TextBoxTen.Text = ApplyNameCase(SettingsAccess.Settings.PremiumViewNamePAF)
            TextBoxTen.Enabled = PafViewCheckBox.Checked
            CheckBoxSix.Checked = SettingsAccess.Settings.CreatePremiumViewLPI
            TextBoxNine.Text = ApplyNameCase(SettingsAccess.Settings.PremiumViewNameLPI)
            TextBoxNine.Enabled = CheckBoxSix.Checked
            CheckBoxThree.Checked = SettingsAccess.Settings.CreateInterfaceTable
            ButtonThree.Enabled = CheckBoxThree.Checked
            ' _isSaved is True only while the prefix text and its checkbox are being set, and
            ' False again afterwards; anything reading it sees True only during these two
            ' assignments.
            _isSaved = True
            TextBoxEleven.Text = ApplyNameCase(SettingsAccess.Settings.PrefixText)
            CheckBoxSeven.Checked = SettingsAccess.Settings.PrefixPremiumTableNames
            _isSaved = False
            ' AppendCheckBox is checked when the text ConfigStore returns, given a key and a
            ' second text, equals a fixed value.
            AppendCheckBox.Checked = ConfigStore.GetValue(ResourceStrings.GetString(1018778460), ResourceStrings.GetString(1018778491)) = ResourceStrings.GetString(1018778471)
            RefreshTableItems()
            ' The non-short-circuit And still runs Regex.IsMatch when the box is unchecked, but
            ' only a checked box blocks PageFive. A non-empty name that fails the pattern also
            ' shows a warning, while an empty name blocks Next silently.
            If PafViewCheckBox.Checked And Not Regex.IsMatch(TextBoxTen.Text, ResourceStrings.GetString(1018778386)) Then
                If TextBoxTen.Text <> String.Empty Then
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018778398), MsgBoxStyle.Exclamation, _appTitle)
                End If
                PageFive.AllowNext = False
            End If
            If CheckBoxSix.Checked And Not Regex.IsMatch(TextBoxNine.Text, ResourceStrings.GetString(1018778386)) Then
                If TextBoxNine.Text <> String.Empty Then
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018778398), MsgBoxStyle.Exclamation, _appTitle)
                End If
                PageFive.AllowNext = False
            End If
            CheckBoxTwo.Checked = SettingsAccess.Settings.TruncatePremium
            Return
        End If

        ' For strings, VB's "<> Nothing" treats Nothing and an empty string alike, so an empty
        ' Filter counts as absent and leaves the box unchecked.
        If _settings.Filter <> Nothing Then
            PafViewCheckBox.Checked = True
            TextBoxTen.Text = ApplyNameCase(_settings.Filter)
        Else
            PafViewCheckBox.Checked = False
        End If
        If _settings.Format <> Nothing Then
            CheckBoxSix.Checked = True
            TextBoxNine.Text = ApplyNameCase(_settings.Format)
        Else
            CheckBoxSix.Checked = False
        End If
        CheckBoxThree.Checked = CBool(_settings.MaxItems)
        ' The same _isSaved bracket as in the interactive path surrounds the prefix assignments.
        _isSaved = True
        If _settings.Owner <> Nothing Then
            CheckBoxSeven.Checked = True
            TextBoxEleven.Text = ApplyNameCase(_settings.Owner)
        Else
            CheckBoxSeven.Checked = False
        End If
        _isSaved = False
        RefreshTableItems()
        ' In command-line mode, a checked box with a non-empty name that fails the pattern shows a
        ' message, and End then terminates the whole application immediately.
        If (PafViewCheckBox.Checked And Not Regex.IsMatch(TextBoxTen.Text, ResourceStrings.GetString(1018778386))) AndAlso TextBoxTen.Text <> String.Empty Then
            Dialogs.ShowMessage(ResourceStrings.GetString(1018778427), MsgBoxStyle.Exclamation, _appTitle)
            End
        End If
        If (CheckBoxSix.Checked And Not Regex.IsMatch(TextBoxNine.Text, ResourceStrings.GetString(1018778386))) AndAlso TextBoxNine.Text <> String.Empty Then
            Dialogs.ShowMessage(ResourceStrings.GetString(1018778566), MsgBoxStyle.Exclamation, _appTitle)
            End
        End If
        BufferCheckBox.Checked = CBool(_settings.BufferSize)
        CheckBoxFour.Checked = CBool(_settings.Depth)
    End Sub

    ''' <summary>
    ''' Loads the target's existing objects with a kind-specific loader; Access loads none in delete
    ''' mode. It counts planned tables, excluding those ending in the suffix, whose name matches an
    ''' existing one without regard to case. For Postgres and MSSQL the schema must also match
    ''' SchemaComboBox. The result is -1 when every counted table matched, 0 when none did, and 1
    ''' otherwise.
    ''' </summary>
    Private Function CompareExistingTables() As Integer
        Dim result As Integer
        Dim checkSchema As Boolean = False
        Dim matchCount As Integer
        Dim tableCount As Integer
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.MSAccess
                If Not IsDeleteMode Then
                    _currentObjects = LoadOleDbTables()
                Else
                    _currentObjects = New List(Of ExistingTable)
                End If
            Case TableTypes.DatabaseKind.PostgresSQL
                _currentObjects = LoadPostgresObjects(False)
                ' Only the loaders for these two kinds are paired with a schema comparison; Access
                ' and Oracle match on table name alone.
                checkSchema = True
            Case TableTypes.DatabaseKind.easySQL, TableTypes.DatabaseKind.MSSQL
                _currentObjects = ReadTableEntries(False)
                checkSchema = True
            Case TableTypes.DatabaseKind.Oracle11Plus
                _currentObjects = LoadOracleObjects(False)
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018778605), MsgBoxStyle.Critical, _appTitle)
        End Select

        matchCount = 0
        For Each table As TableDefinition In _tables
            For Each existing As ExistingTable In _currentObjects
                If Not table.GetName().EndsWith(ResourceStrings.GetString(1018772309)) AndAlso table.GetName().ToLower() = existing.GetTableName().ToLower() Then
                    ' A schema mismatch moves on to the next existing entry, so the same table
                    ' name found in another schema can still match.
                    If checkSchema AndAlso SchemaComboBox.Text.ToLower() <> existing.GetSchemaName().ToLower() Then
                        Continue For
                    End If
                    matchCount += 1
                    ' Exit For stops after the first match, so a table listed several times is
                    ' counted once.
                    Exit For
                End If
            Next
        Next

        tableCount = _tables.Count
        For Each table As TableDefinition In _tables
            If table.GetName().EndsWith(ResourceStrings.GetString(1018772309)) Then
                tableCount -= 1
            End If
        Next

        ' All-matched is tested first, so when every table carries the suffix both counts are 0
        ' and the result is -1. For example, 4 tables with 1 excluded and 3 matched give -1, while
        ' 2 matched give 1.
        If tableCount = matchCount Then
            result = -1
        ElseIf matchCount = 0 Then
            result = 0
        Else
            result = 1
        End If
        Return result
    End Function

End Class
