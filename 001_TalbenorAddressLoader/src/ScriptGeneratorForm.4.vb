Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports AeroWizard
Imports Microsoft.VisualBasic.CompilerServices
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Confirm handler for the connection page. In interactive mode it validates the commit rate
    ''' and stores the connection fields in ConfigStore. In both modes it builds a PostgreSQL
    ''' connection string, opens the connection, runs a probe statement and closes it again. On
    ''' success it sets _databaseKind. On failure it keeps the error in _lastError and sets
    ''' _postgresConnection to Nothing, which OnPageShowing later detects and reports.
    ''' </summary>
    Private Sub ConfirmConnection(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)
        Dim iCommitRate As Integer
        Dim bCommitRateValid As Boolean
        Dim oException As Exception

        If Not Dialogs.IsCommandLine Then

            ' Starts out valid with -1. The value becomes invalid only for a negative number or
            ' for text that neither parses nor matches one of the two keywords.
            bCommitRateValid = True
            iCommitRate = -1
            Try
                'Check whether commit rate is valid
                iCommitRate = CInt(GetCommitRateBox().Text)
                ' Numeric text is accepted when zero or positive: "500" gives 500 and "0" gives 0,
                ' while "-5" parses but is rejected.
                If iCommitRate < 0 Then
                    bCommitRateValid = False
                End If
            Catch
                ' CInt failed, so the text is not a number. It is upper-cased and compared with
                ' two resource strings, which map to 0 and -1 respectively.
                If GetCommitRateBox().Text.ToUpper() = ResourceStrings.GetString(1018769696) Then
                    iCommitRate = 0
                ElseIf GetCommitRateBox().Text.ToUpper() = ResourceStrings.GetString(1018769882) Then
                    iCommitRate = -1
                Else
                    'The commit rate has been set to something invalid
                    bCommitRateValid = False
                End If
            End Try

            ' A valid rate goes to PendingCount and is saved as text, for example "-1". The panel
            ' is shown only while the rate is invalid.
            If bCommitRateValid Then
                PendingCount = iCommitRate
                GetPanelOne().Visible = False
                ConfigStore.SetValue(ResourceStrings.GetString(1018769761), CStr(iCommitRate))
                SettingsAccess.Settings.Save()
            Else
                GetPanelOne().Visible = True
                ' Cancelling keeps the wizard on this page. The fields below are still saved and
                ' the connection test still runs.
                e.Cancel = True
            End If

            ' The cipher is needed only for the password branch below, which encrypts with
            ' _passwordKey.
            Dim oCipher As DesStringCipher = New DesStringCipher()
            ConfigStore.SetValue(ResourceStrings.GetString(1018769644), GetTextBoxSix().Text)
            ConfigStore.SetValue(ResourceStrings.GetString(1018769542), GetTextBoxFour().Text)
            ConfigStore.SetValue(ResourceStrings.GetString(1018769588), GetTextBoxFive().Text)
            ConfigStore.SetValue(ResourceStrings.GetString(1018769745), GetTextBoxEight().Text)
            ' When the box is checked, a flag value and the encrypted text of box seven are
            ' stored. Otherwise the flag gets the other value and the stored ciphertext is
            ' blanked.
            If GetCheckBoxOne().Checked Then
                ConfigStore.SetValue(ResourceStrings.GetString(1018769739), ResourceStrings.GetString(1018760778))
                Dim sEncrypted As String = oCipher.Encrypt(GetTextBoxSeven().Text, _passwordKey)
                ConfigStore.SetValue(ResourceStrings.GetString(1018769658), sEncrypted)
            Else
                ConfigStore.SetValue(ResourceStrings.GetString(1018769739), ResourceStrings.GetString(1018760729))
                ConfigStore.SetValue(ResourceStrings.GetString(1018769658), String.Empty)
            End If
        End If

        ' The connection string joins resource fragments with text boxes four, five, eight, seven
        ' and six in that order. Only boxes eight and seven go through QuoteConnectionValue; the
        ' others are inserted as typed.
        _connectionString = ResourceStrings.GetString(1018769867) & GetTextBoxFour().Text & ResourceStrings.GetString(1018769909) & GetTextBoxFive().Text & ResourceStrings.GetString(1018769894) & QuoteConnectionValue(GetTextBoxEight().Text) & ResourceStrings.GetString(1018769814) & QuoteConnectionValue(GetTextBoxSeven().Text) & ResourceStrings.GetString(1018769799) & GetTextBoxSix().Text & ResourceStrings.GetString(1018769844)

        ' An exception from the constructor, Open or the probe lands in the Catch below, so
        ' _databaseKind is set only after all three succeed.
        Try
            'Opening the npgSQL connection
            _postgresConnection = New NpgsqlConnection(_connectionString)
            If _postgresConnection.State <> ConnectionState.Open Then
                _postgresConnection.Open()
            End If

            Dim iRowCount As Integer = 0
            ' The probe statement runs through TryExecuteSql. The connection is closed right
            ' after, and the loaders further down reopen this same object when they need it.
            TryExecuteSql(ResourceStrings.GetString(1018769852), False, iRowCount)

            'Close the PostgreSQL connection
            _postgresConnection.Close()

            ' OnPageShowing branches on this value to choose the PostgreSQL loaders.
            _databaseKind = TableTypes.DatabaseKind.PostgreSql
            If Dialogs.IsCommandLine Then
                ' In command-line mode, success is reported with a formatted message.
                Dialogs.ShowMessage(String.Format(ResourceStrings.GetString(1018770012), _settings.Password.ToUpper()), MsgBoxStyle.Information, String.Empty)
            End If
        Catch oException
            ' In command-line mode, a failure prints the message and ends the process with exit
            ' code 1, so the lines after it run only interactively.
            If Dialogs.IsCommandLine Then
                Dialogs.ShowMessage(String.Format(ResourceStrings.GetString(1018770016), oException.Message), MsgBoxStyle.Critical, String.Empty)
                ExitCode = 1
                Environment.Exit(ExitCode)
            End If

            ' The error text is held until OnPageShowing displays it and clears it.
            _lastError = ResourceStrings.GetString(1018769948) & oException.Message
            _postgresConnection = Nothing  'Makes sure we can't add it to the list
            _connectionString = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the table selection page. Next starts disabled. If _databaseKind is None, or
    ''' LoadDefinitions succeeds, the handler loads the existing objects for the connected database
    ''' kind. It then prefills the table name, the truncate option and the view settings, from the
    ''' command-line settings or from saved settings. In command-line mode it advances on its own.
    ''' </summary>
    Private Sub OnPageShowing(ByVal sender As Object, ByVal e As EventArgs)

        ' Next is enabled again further down only if a table name ends up in the combo box.
        GetPageNine().AllowNext = False
        GetOptionCheckBox().Visible = False
        GetWizard().CancelButtonText = ResourceStrings.GetString(1018769978)

        ' OrElse skips LoadDefinitions for None. If LoadDefinitions returns False for a real kind,
        ' nothing on the page is filled and Next stays disabled.
        If _databaseKind = TableTypes.DatabaseKind.None OrElse LoadDefinitions(_licenseTier, _tables, Nothing) Then

            GetSchemaComboBox().Visible = False
            GetSchemaLabel().Visible = False
            ' Both lists are cleared first, so showing the page again does not duplicate entries.
            GetSchemaComboBox().Items.Clear()
            GetTableComboBox().Items.Clear()
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.OleDb

                    ' In delete mode the OleDb table list stays empty.
                    If Not IsDeleteMode Then
                        _currentObjects = LoadOleDbTables()
                        For Each oTable As ExistingTable In _currentObjects
                            GetTableComboBox().Items.Add(oTable.TableName())
                        Next
                    End If

                Case TableTypes.DatabaseKind.PostgreSql

                    ' A Nothing connection means ConfirmConnection failed. The wizard steps back,
                    ' shows the stored error once and clears it.
                    If IsNothing(_postgresConnection) Then
                        GetWizard().PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty

                        Exit Sub
                    End If

                    GetSchemaComboBox().Visible = True
                    GetSchemaLabel().Visible = True
                    ' Tables only are requested. PopulateLists fills the distinct schemas and
                    ' selects the first one, and OnSchemaSelectionChanged lists the tables of the
                    ' selected schema.
                    _currentObjects = LoadPostgresObjects(True)
                    PopulateLists()
                    ' For PostgreSQL the option is forced on and disabled, so the user cannot
                    ' change it.
                    GetOptionCheckBox().Text = ResourceStrings.GetString(1018769959)
                    GetOptionCheckBox().Enabled = False
                    GetOptionCheckBox().Checked = True
                    GetOptionCheckBox().Visible = True

                ' Both SQL Server kinds share this branch and the same Nothing check as
                ' PostgreSQL.
                Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerExpress

                    If IsNothing(_sqlConnection) Then
                        GetWizard().PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty

                        Exit Sub
                    End If

                    GetSchemaComboBox().Visible = True
                    GetSchemaLabel().Visible = True
                    ' ReadTableEntries gets True only for full SQL Server and False for Express.
                    _currentObjects = ReadTableEntries(_databaseKind = TableTypes.DatabaseKind.SqlServer)
                    PopulateLists()
                    ' Here the option stays enabled and keeps whatever checked state it already
                    ' had.
                    GetOptionCheckBox().Text = ResourceStrings.GetString(1018757453)
                    GetOptionCheckBox().Visible = True

                Case TableTypes.DatabaseKind.Oracle

                    If IsNothing(_oracleConnection) Then
                        GetWizard().PreviousPage()
                        Dialogs.ShowMessage(_lastError, MsgBoxStyle.Exclamation, _appTitle)
                        _lastError = String.Empty

                        Exit Sub
                    End If

                    ' Oracle has no schema box (it was hidden above). Names are added straight
                    ' from LoadOracleObjects without the duplicate check that PopulateLists
                    ' applies.
                    _currentObjects = LoadOracleObjects(True)
                    For Each oTable As ExistingTable In _currentObjects
                        GetTableComboBox().Items.Add(oTable.TableName())
                    Next

                Case TableTypes.DatabaseKind.None

                    ' None means no connection was made. The command line exits with code 1, while
                    ' the interactive wizard returns to the previous page.
                    If Dialogs.IsCommandLine Then
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018770153), MsgBoxStyle.Critical, String.Empty)
                        ExitCode = 1
                        Environment.Exit(ExitCode)
                    Else
                        GetWizard().PreviousPage()
                        Exit Sub
                    End If

            End Select

            ' In command-line mode Back is disabled. The table name comes from
            ' _settings.ConfigPath through ApplyNameCase and is locked. If ConfigPath is missing,
            ' the process exits with code 1.
            If Dialogs.IsCommandLine Then
                GetPageNine().AllowBack = False
                If _settings.ConfigPath IsNot Nothing Then
                    GetTableComboBox().Text = ApplyNameCase(_settings.ConfigPath)
                    GetTableComboBox().Enabled = False
                Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018770263), MsgBoxStyle.Critical, String.Empty)
                    ExitCode = 1
                    Environment.Exit(ExitCode)
                End If
            ElseIf _licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.standard_v2 Then
                GetTableComboBox().Text = ApplyNameCase(ResourceStrings.GetString(1018770296))
            ElseIf _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.plus_v2 Then
                GetTableComboBox().Text = ApplyNameCase(ResourceStrings.GetString(1018770286))
            End If

            ' OleDb never offers truncation.
            If _databaseKind = TableTypes.DatabaseKind.OleDb Then
                GetTruncateCheckBox().Visible = False
                GetTruncateCheckBox().Checked = False
            ElseIf Dialogs.IsCommandLine Then
                ' CBool turns a nonzero _settings.BufferSize into True and zero into False.
                GetTruncateCheckBox().Checked = CBool(_settings.BufferSize)
            Else
                ' Interactively, the truncate box is shown only when the typed name is already one
                ' of the listed tables. Its checked state comes from the saved settings.
                GetTruncateCheckBox().Visible = GetTableComboBox().Items.Contains(GetTableComboBox().Text)
                GetTruncateCheckBox().Checked = SettingsAccess.Settings.Truncate
            End If

            ' Next is enabled for any non-empty name, including a new table name not in the list.
            If GetTableComboBox().Text <> String.Empty Then
                GetPageNine().AllowNext = True
            End If

            ' The view controls are visible by default. The branches below fill them or hide them.
            GetViewNameTextBox().Visible = True
            GetCreateViewCheckBox().Visible = True
            If Dialogs.IsCommandLine Then
                ' In VB, comparing a String with Nothing treats Nothing as "". A Filter that is
                ' either Nothing or empty therefore leaves the view controls untouched.
                If _settings.Filter <> Nothing Then
                    GetViewNameTextBox().Text = ApplyNameCase(_settings.Filter)
                    GetCreateViewCheckBox().Checked = True
                    GetViewNameTextBox().Enabled = False
                End If
            Else

                'Automatically populates the view with the values from the saved settings
                Select Case _licenseTier
                    ' Each tier reads its own saved view name and create flag. The name box is
                    ' editable only while creation is checked.
                    Case TableTypes.TableType.standard, TableTypes.TableType.standard_v2
                        GetViewNameTextBox().Text = ApplyNameCase(SettingsAccess.Settings.ViewName)
                        GetCreateViewCheckBox().Checked = SettingsAccess.Settings.CreateView
                        GetViewNameTextBox().Enabled = GetCreateViewCheckBox().Checked
                    Case TableTypes.TableType.plus, TableTypes.TableType.plus_v2
                        GetViewNameTextBox().Text = ApplyNameCase(SettingsAccess.Settings.PlusViewName)
                        GetCreateViewCheckBox().Checked = SettingsAccess.Settings.CreatePlusView
                        GetViewNameTextBox().Enabled = GetCreateViewCheckBox().Checked
                    ' Tiers without a view setting hide both view controls.
                    Case Else
                        GetViewNameTextBox().Visible = False
                        GetCreateViewCheckBox().Visible = False
                End Select

            End If
            If Dialogs.IsCommandLine Then
                ' In command-line mode the page advances without user input, after all fields are
                ' set.
                GetWizard().NextPage(Nothing, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For PostgreSQL and both SQL Server kinds, fills the schema list with distinct schema names
    ''' and selects the first one, leaving the table list to the schema-change handler. For other
    ''' kinds, fills distinct table names directly. For example, objects (public,a), (public,b) and
    ''' (sales,c) give the schema list public, sales.
    ''' </summary>
    Private Sub PopulateLists()
        Dim bHasSchemas As Boolean = ((_databaseKind = TableTypes.DatabaseKind.PostgreSql) Or (_databaseKind = TableTypes.DatabaseKind.SqlServer) Or (_databaseKind = TableTypes.DatabaseKind.SqlServerExpress))
        GetSchemaComboBox().Items.Clear()
        GetTableComboBox().Items.Clear()

        Dim oObject As ExistingTable

        If bHasSchemas Then
            GetSchemaComboBox().Visible = True
            GetSchemaLabel().Visible = True
            ' Items.Contains keeps each schema once, in the order first seen.
            For Each oObject In _currentObjects
                If Not GetSchemaComboBox().Items.Contains(oObject.SchemaName()) Then
                    GetSchemaComboBox().Items.Add(oObject.SchemaName())
                End If
            Next

            'Chooses the first available source schema
            If GetSchemaComboBox().Items.Count > 0 Then
                ' Selecting index 0 picks the first schema as loaded, not the alphabetically
                ' first.
                GetSchemaComboBox().SelectedIndex = 0
            End If
        Else
            GetSchemaComboBox().Visible = False
            GetSchemaLabel().Visible = False
            ' OleDb and Oracle objects are listed by table name only, with duplicates dropped.
            For Each oTable As ExistingTable In _currentObjects
                If Not GetTableComboBox().Items.Contains(oTable.TableName()) Then
                    GetTableComboBox().Items.Add(oTable.TableName())
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the database combo box. PostgreSQL uses LoadPostgresSchemas, both SQL Server kinds use
    ''' ReadDatabaseNames, and other kinds hide the box and its label. The first name, if any, is
    ''' selected.
    ''' </summary>
    Private Sub PopulateSchemaList()
        Dim bHasSchemas As Boolean = ((_databaseKind = TableTypes.DatabaseKind.PostgreSql) Or (_databaseKind = TableTypes.DatabaseKind.SqlServer) Or (_databaseKind = TableTypes.DatabaseKind.SqlServerExpress))
        GetDatabaseComboBox().Items.Clear()

        Dim oNames As List(Of String)

        If bHasSchemas Then
            GetDatabaseComboBox().Visible = True
            GetDatabaseLabel().Visible = True
            If _databaseKind = TableTypes.DatabaseKind.PostgreSql Then
                oNames = LoadPostgresSchemas()
            Else
                oNames = ReadDatabaseNames()
            End If

            For Each sName As String In oNames
                GetDatabaseComboBox().Items.Add(sName)
            Next

            If GetDatabaseComboBox().Items.Count > 0 Then
                GetDatabaseComboBox().SelectedIndex = 0
            End If
        Else
            GetDatabaseComboBox().Visible = False
            GetDatabaseLabel().Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the table list from _currentObjects for the selected schema, then refreshes the
    ''' existence status. With no selection (index -1) the list stays empty.
    ''' </summary>
    Private Sub OnSchemaSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

        GetTableComboBox().Items.Clear()

        'Lists the tables of the selected schema
        If GetSchemaComboBox().SelectedIndex >= 0 Then
            For Each oObject As ExistingTable In _currentObjects
                If oObject.SchemaName() = GetSchemaComboBox().SelectedItem Then
                    GetTableComboBox().Items.Add(oObject.TableName())
                End If
            Next
        End If

        ValidateObjectName()
    End Sub

    ''' <summary>
    ''' Opens the connection if needed and runs the tables-only query or the wider query. Each row's
    ''' first two columns go to the two-argument ExistingTable constructor. A query error is shown
    ''' as a message and the rows read so far are returned. An error from Open is not caught here.
    ''' </summary>
    Private Function LoadPostgresObjects(ByVal bTablesOnly As Boolean) As List(Of ExistingTable)
        Dim oObjects As New List(Of ExistingTable)

        If _postgresConnection.State <> ConnectionState.Open Then
            _postgresConnection.Open()
        End If

        Dim sQuery As String = ResourceStrings.GetString(1018770176)
        If Not bTablesOnly Then
            sQuery = ResourceStrings.GetString(1018770410)
        End If

        Dim oCommand As New NpgsqlCommand(sQuery, _postgresConnection)
        Try
            Dim oReader As NpgsqlDataReader = oCommand.ExecuteReader()
            While oReader.Read()
                oObjects.Add(New ExistingTable(oReader.GetString(0), oReader.GetString(1)))
            End While
        Catch ex As Exception
            Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
        End Try

        ' The connection is closed after reading whether or not the query failed, which keeps it
        ' closed between calls.
        _postgresConnection.Close()
        Return oObjects
    End Function

    ''' <summary>
    ''' Same pattern as LoadPostgresObjects, but only column 0 of each row is kept as a name.
    ''' </summary>
    Private Function LoadPostgresSchemas() As List(Of String)
        Dim oSchemas As New List(Of String)

        If _postgresConnection.State <> ConnectionState.Open Then
            _postgresConnection.Open()
        End If

        Dim oCommand As New NpgsqlCommand(ResourceStrings.GetString(1018772694), _postgresConnection)
        Try
            Dim oReader As NpgsqlDataReader = oCommand.ExecuteReader()
            While oReader.Read()
                oSchemas.Add(oReader.GetString(0))
            End While
        Catch ex As Exception
            Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
        End Try

        _postgresConnection.Close()
        Return oSchemas
    End Function

    ''' <summary>
    ''' Lists OleDb tables through GetSchema. If Open fails, one resource fragment in
    ''' _connectionString is replaced and Open is tried once more. The rewritten string stays in the
    ''' field, so the later OleDb helpers start from it. If the second attempt fails, a message is
    ''' shown and an empty list is returned.
    ''' </summary>
    Private Function LoadOleDbTables() As List(Of ExistingTable)
        Dim oConnection As OleDbConnection
        Dim i As Integer
        Dim oTables As New List(Of ExistingTable)

        oConnection = New OleDbConnection()
        oConnection.ConnectionString = _connectionString

        Dim oSchema As DataTable
        Dim sRestrictions As String()
        Dim sName As String

        Try
            oConnection.Open()
        Catch
            Try
                _connectionString = _connectionString.Replace(ResourceStrings.GetString(1018772809), ResourceStrings.GetString(1018772840))
                oConnection.ConnectionString = _connectionString
                oConnection.Open()
            Catch ex As Exception
                Dialogs.ShowMessage(ResourceStrings.GetString(1018772746) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                Return oTables
            End Try
        End Try

        ' New String(3) has four slots, indexes 0 to 3. Only the last restriction is set, and
        ' Nothing in the others means no restriction on those.
        sRestrictions = New String(3) {}
        sRestrictions(3) = ResourceStrings.GetString(1018757303)
        oSchema = oConnection.GetSchema(ResourceStrings.GetString(1018772781), sRestrictions)

        For i = 0 To oSchema.Rows.Count - 1
            ' Column index 2 of each row is taken as the name. Names starting with the resource
            ' prefix are skipped, and the rest are upper-cased and stored without a schema.
            sName = oSchema.Rows(i)(2).ToString()
            If Not sName.StartsWith(ResourceStrings.GetString(1018772958)) Then
                oTables.Add(New ExistingTable(sName.ToUpper()))
            End If
        Next

        oConnection.Close()
        oConnection.Dispose()
        Return oTables
    End Function

    ''' <summary>
    ''' Uses the same open-and-retry sequence as LoadOleDbTables. It scans one schema collection for
    ''' the first row whose owner and table columns match the arguments case-insensitively, and
    ''' returns that row's upper-cased value. If there is no match or reading the schema fails (the
    ''' error is swallowed), it returns "".
    ''' </summary>
    Private Function LookupSchemaValue(ByVal sOwner As String, ByVal sTable As String) As String
        Dim oConnection As OleDbConnection
        Dim i As Integer
        Dim oSchema As DataTable
        Dim sValue As String = String.Empty

        oConnection = New OleDbConnection()
        oConnection.ConnectionString = _connectionString

        Try
            oConnection.Open()
        Catch
            Try
                _connectionString = _connectionString.Replace(ResourceStrings.GetString(1018772809), ResourceStrings.GetString(1018772840))
                oConnection.ConnectionString = _connectionString
                oConnection.Open()
            Catch ex As Exception
                Dialogs.ShowMessage(ResourceStrings.GetString(1018772746) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                Return sValue
            End Try
        End Try

        Try
            oSchema = oConnection.GetSchema(ResourceStrings.GetString(1018772934))
            For i = 0 To oSchema.Rows.Count - 1
                If oSchema.Rows(i)(ResourceStrings.GetString(1018772976)).ToString().ToUpper() = sOwner.ToUpper() AndAlso oSchema.Rows(i)(ResourceStrings.GetString(1018772961)).ToString().ToUpper() = sTable.ToUpper() Then
                    sValue = oSchema.Rows(i)(ResourceStrings.GetString(1018772887)).ToString().ToUpper()
                    Exit For
                End If
            Next
        Catch
        End Try

        oConnection.Close()
        oConnection.Dispose()
        Return sValue
    End Function

    ''' <summary>
    ''' Only OleDb produces text: the looked-up value and the owner formatted together. Other kinds,
    ''' or an empty lookup, return "".
    ''' </summary>
    Private Function FormatSourceName(ByVal sOwner As String, ByVal sTable As String) As String
        Dim sResult As String = String.Empty

        Select Case _databaseKind
            Case TableTypes.DatabaseKind.OleDb
                Dim sValue As String = LookupSchemaValue(sOwner, sTable)
                If sValue <> String.Empty Then
                    sResult = String.Format(ResourceStrings.GetString(1018772868), sValue, sOwner)
                End If
        End Select

        Return sResult
    End Function

    ''' <summary>
    ''' Like LoadPostgresObjects, but each row gives a single name for the one-argument
    ''' ExistingTable constructor.
    ''' </summary>
    Private Function LoadOracleObjects(ByVal bTablesOnly As Boolean) As List(Of ExistingTable)
        Dim oObjects As New List(Of ExistingTable)

        If _oracleConnection.State <> ConnectionState.Open Then
            _oracleConnection.Open()
        End If

        Dim sName As String = String.Empty
        Dim sQuery As String = ResourceStrings.GetString(1018772896)
        If Not bTablesOnly Then
            sQuery = ResourceStrings.GetString(1018773025)
        End If

        Dim oReader As OracleDataReader
        Dim oCommand As New OracleCommand(sQuery, _oracleConnection)
        Try
            oReader = oCommand.ExecuteReader()
            While oReader.Read()
                sName = oReader.GetString(0)
                oObjects.Add(New ExistingTable(sName))
            End While
        Catch ex As Exception
            Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
        End Try

        _oracleConnection.Close()
        Return oObjects
    End Function

    ''' <summary>
    ''' After the usual OleDb open and retry, calls a Strings member by late binding on each row's
    ''' owner column. Rows whose result equals the upper-cased sOwner contribute their table column
    ''' to the list. If the connection cannot be opened, an empty list is returned.
    ''' </summary>
    Private Function LoadOleDbOwners(ByVal sOwner As String) As List(Of String)
        Dim oConnection As OleDbConnection
        Dim i As Integer
        Dim oOwners As New List(Of String)

        oConnection = New OleDbConnection()
        oConnection.ConnectionString = _connectionString

        Dim oSchema As DataTable

        Try
            oConnection.Open()
        Catch
            Try
                _connectionString = _connectionString.Replace(ResourceStrings.GetString(1018772809), ResourceStrings.GetString(1018772840))
                oConnection.ConnectionString = _connectionString
                oConnection.Open()
            Catch ex As Exception
                Dialogs.ShowMessage(ResourceStrings.GetString(1018772746) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                Return oOwners
            End Try
        End Try

        oSchema = oConnection.GetSchema(ResourceStrings.GetString(1018773149))
        For i = 0 To oSchema.Rows.Count - 1
            Dim oRow As DataRow = oSchema.Rows(i)
            Dim oArguments As Object() = New Object() {oRow(ResourceStrings.GetString(1018772976))}
            Dim bCopyBack As Boolean() = New Boolean() {True}
            ' The copy-back flag lets a ByRef change to the argument come back in oArguments, and
            ' that value is then written into the row.
            Dim oValue As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), ResourceStrings.GetString(1018773135), oArguments, Nothing, Nothing, bCopyBack)
            If bCopyBack(0) Then
                oRow(ResourceStrings.GetString(1018772976)) = oArguments(0)
            End If

            If oValue = sOwner.ToUpper() Then
                Dim sTable As String = CStr(oSchema.Rows(i)(ResourceStrings.GetString(1018772961)))
                oOwners.Add(sTable)
            End If
        Next

        oConnection.Close()
        oConnection.Dispose()
        Return oOwners
    End Function

    ''' <summary>
    ''' Formats the query with the upper-cased owner box text and the cased table name, and collects
    ''' column 0 of each row. Finally closes both the reader and the connection even when the query
    ''' throws; the exception itself still reaches the caller.
    ''' </summary>
    Private Function LoadOracleTables(ByVal sTableName As String) As List(Of String)
        Dim oTables As New List(Of String)

        If _oracleConnection.State <> ConnectionState.Open Then
            _oracleConnection.Open()
        End If

        Dim sQuery As String = String.Format(ResourceStrings.GetString(1018773337), GetOwnerBox().Text.ToUpper(), ApplyNameCase(sTableName))
        Dim oReader As OracleDataReader = Nothing
        Try
            oReader = New OracleCommand(sQuery, _oracleConnection).ExecuteReader()
            While oReader.Read()
                Dim sName As String = oReader.GetString(0)
                ' The second column is read and discarded.
                oReader.GetString(1)
                oTables.Add(sName)
            End While
        Finally
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
            _oracleConnection.Close()
        End Try
        Return oTables
    End Function

    ''' <summary>
    ''' Returns the upper-cased column names of one table. There is no Try here, so a query error
    ''' goes straight to the caller. The two extra columns are read and discarded.
    ''' </summary>
    Private Function LoadPostgresColumns(ByVal sSchema As String, ByVal sTable As String) As List(Of String)
        Dim oColumns As New List(Of String)
        Dim sQuery As String = String.Format(ResourceStrings.GetString(1018773447), sSchema, ApplyNameCase(sTable))

        If _postgresConnection.State <> ConnectionState.Open Then
            _postgresConnection.Open()
        End If

        Dim oReader As NpgsqlDataReader = New NpgsqlCommand(sQuery, _postgresConnection).ExecuteReader()
        While oReader.Read()
            Dim sColumn As String = oReader.GetString(0).ToUpper()
            oReader.GetString(1).ToLower()
            oReader.GetString(2).ToLower()
            oColumns.Add(sColumn)
        End While

        oReader.Close()
        _postgresConnection.Close()
        Return oColumns
    End Function

    ''' <summary>
    ''' Same as LoadPostgresColumns but for SQL Server. The names are kept as returned, not
    ''' upper-cased.
    ''' </summary>
    Private Function LoadSqlServerColumns(ByVal sSchema As String, ByVal sTable As String) As List(Of String)
        Dim oColumns As New List(Of String)
        Dim sQuery As String = String.Format(ResourceStrings.GetString(1018771521), sSchema, ApplyNameCase(sTable))

        If _sqlConnection.State <> ConnectionState.Open Then
            _sqlConnection.Open()
        End If

        Dim oCommand As New SqlCommand(sQuery, _sqlConnection)
        Dim oReader As SqlDataReader = oCommand.ExecuteReader()
        While oReader.Read()
            Dim sColumn As String = oReader.GetString(0)
            oReader.GetString(1)
            oColumns.Add(sColumn)
        End While

        _sqlConnection.Close()
        Return oColumns
    End Function

    Private Sub OnRefreshRequested(ByVal sender As Object, ByVal e As EventArgs)
        ValidateObjectName()
    End Sub

    ''' <summary>
    ''' Next follows whether the name box is empty; whitespace alone still counts as text. The
    ''' truncate panel and box appear only for an existing object, and OleDb hides the box
    ''' regardless.
    ''' </summary>
    Private Sub OnObjectNameChanged(ByVal sender As Object, ByVal e As EventArgs)

        If GetTableComboBox().Text = String.Empty Then
            GetPageNine().AllowNext = False
        Else
            GetPageNine().AllowNext = True
        End If

        Dim bExists As Boolean = ValidateObjectName()
        GetTruncatePanel().Visible = bExists
        GetTruncateCheckBox().Visible = GetTruncatePanel().Visible
        If _databaseKind = TableTypes.DatabaseKind.OleDb Then
            GetTruncateCheckBox().Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A blank or whitespace name hides the status label and returns False. Otherwise the label
    ''' shows one of two resource texts, depending on whether ObjectExists finds the schema and
    ''' table.
    ''' </summary>
    Private Function ValidateObjectName() As Boolean
        Dim bExists As Boolean = False

        If String.IsNullOrWhiteSpace(GetTableComboBox().Text) Then
            GetTableStatusLabel().Visible = False
        Else
            bExists = ObjectExists(GetSchemaComboBox().Text, GetTableComboBox().Text)
            If bExists Then
                GetTableStatusLabel().Text = ResourceStrings.GetString(1018771686)
            Else
                GetTableStatusLabel().Text = ResourceStrings.GetString(1018771591)
            End If
            GetTableStatusLabel().Visible = True
        End If

        Return bExists
    End Function

    ''' <summary>
    ''' Matches schema and table case-insensitively against _currentObjects. For example,
    ''' ("Public","orders") matches an object loaded as ("PUBLIC","ORDERS"). It returns False when
    ''' nothing has been loaded.
    ''' </summary>
    Private Function ObjectExists(ByVal sSchema As String, ByVal sTable As String) As Boolean
        Dim bFound As Boolean = False

        If IsNothing(_currentObjects) Then
            Return False
        End If

        For Each oObject As ExistingTable In _currentObjects
            If oObject.SchemaName().ToUpper() = sSchema.ToUpper() And oObject.TableName().ToUpper() = sTable.ToUpper() Then
                bFound = True
                Exit For
            End If
        Next

        Return bFound
    End Function

    ''' <summary>
    ''' Rebuilds SelectedFileNames from the checked entries of the file list. Clearing first means
    ''' confirming the page again replaces the selection instead of adding to it.
    ''' </summary>
    Private Sub CollectCheckedItems(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)

        SelectedFileNames.Clear()

        For Each sItem As String In GetFileCheckedList().CheckedItems
            SelectedFileNames.Add(sItem)
        Next
    End Sub

End Class
