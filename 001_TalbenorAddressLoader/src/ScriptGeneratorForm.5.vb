' Drives the final page of the loader wizard: it compares the requested table edition with the
' licensed tier, runs any needed import or upgrade, and then creates or checks the target tables
' in PostgreSQL, Oracle, Access or SQL Server. ShowVersionStatus and SaveLocationAndReset both
' funnel into RunUpgrade, which reads the chosen database and premium option before ImportTables,
' UpgradeTables and CollectFiles run. ApplyScripts builds table DDL through BuildCreateStatement
' and, on PostgreSQL and Oracle, follows it with RecordVersion or TableExists. The fields
' _detectedEdition, _previousLoadState, _databaseName2 and _isEnabled carry state between these
' steps. In unattended mode several paths end the process through Environment.Exit.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

#Region " Member Variables "

#End Region

    ''' <summary>
    ''' Page-entry handler that resets the status area, works out which edition transition is
    ''' needed, and for unattended runs starts RunUpgrade at once.
    ''' </summary>
    Private Sub ShowVersionStatus(ByVal sender As Object, ByVal e As EventArgs)
        RefreshControls(True)
        GetLabelFourteen().Image = ImageResources.GetOkImage()
        GetLabelThirteen().Text = _logFile
        GetPanelTwo().Visible = False
        ' Both markers are reset on every entry so that an earlier visit cannot leave a stale
        ' import or upgrade request. RunUpgrade treats any non-zero marker as work to do.
        _detectedEdition = TableTypes.TableType.None
        _previousLoadState = TableTypes.TableType.None

        ' Nothing is checked when no edition is requested or it already matches the licence, and
        ' both markers stay cleared.
        If RequestedEdition <> 0 AndAlso RequestedEdition <> _licenseTier Then
            Dim canUpgrade As Boolean = False
            ' Only moves between the base and v2 form of the same tier are accepted. Any other
            ' pair, for example standard against premium, leaves canUpgrade False.
            If RequestedEdition = TableTypes.TableType.unrecognisedTable Then
                canUpgrade = False
            ElseIf _licenseTier = TableTypes.TableType.standard And RequestedEdition = TableTypes.TableType.standard_v2 Then
                canUpgrade = True
                _previousLoadState = TableTypes.TableType.standard_v2
            ElseIf _licenseTier = TableTypes.TableType.standard_v2 And RequestedEdition = TableTypes.TableType.standard Then
                canUpgrade = True
                _detectedEdition = TableTypes.TableType.standard_v2
            ElseIf _licenseTier = TableTypes.TableType.plus And RequestedEdition = TableTypes.TableType.plus_v2 Then
                canUpgrade = True
                _previousLoadState = TableTypes.TableType.plus_v2
            ElseIf _licenseTier = TableTypes.TableType.plus_v2 And RequestedEdition = TableTypes.TableType.plus Then
                canUpgrade = True
                _detectedEdition = TableTypes.TableType.plus_v2
            ElseIf _licenseTier = TableTypes.TableType.premium And RequestedEdition = TableTypes.TableType.premium_v2 Then
                canUpgrade = True
                _previousLoadState = TableTypes.TableType.premium_v2
            ElseIf _licenseTier = TableTypes.TableType.premium_v2 And RequestedEdition = TableTypes.TableType.premium Then
                canUpgrade = True
                _detectedEdition = TableTypes.TableType.premium_v2
            End If

            ' The mismatch message is shown and Next is disabled, so an interactive user cannot
            ' continue past this page.
            If Not canUpgrade Then
                GetLabelThirteen().Text = ResourceStrings.GetString(1018771644)
                GetPanelTwo().Visible = True
                GetPageSix().AllowNext = False
                ' An unattended run cannot continue against tables of an incompatible edition.
                If Dialogs.IsUnattended Then
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018771644), MsgBoxStyle.Exclamation, String.Empty)
                    ExitCode = 1
                    Environment.Exit(ExitCode)
                End If
            ElseIf _detectedEdition <> 0 Then
                Dim message As New StringBuilder()
                message.AppendFormat(ResourceStrings.GetString(1018771790), EditionName(_licenseTier), EditionName(RequestedEdition), ResourceStrings.GetString(1018760037))
                GetLabelThirteen().Text = message.ToString()
                GetLabelFourteen().Image = ImageResources.GetWarningImage()
                GetPanelTwo().Visible = True
            ElseIf _previousLoadState <> 0 Then
                Dim message As New StringBuilder()
                message.AppendFormat(ResourceStrings.GetString(1018771754), EditionName(_licenseTier), EditionName(RequestedEdition), ResourceStrings.GetString(1018760037))
                GetLabelThirteen().Text = message.ToString()
                GetLabelFourteen().Image = ImageResources.GetWarningImage()
                GetPanelTwo().Visible = True
            End If
        End If

        ' Unattended runs go straight through and end the application
        If Dialogs.IsUnattended Then
            ' Navigation is locked before the run so the unattended path cannot be interrupted.
            ' The End statement after RunUpgrade stops the application if RunUpgrade returns
            ' without having exited already.
            GetPageSix().AllowCancel = False
            GetPageSix().AllowBack = False
            GetPageSix().AllowNext = False
            RunUpgrade()
            End
        End If
    End Sub

    ''' <summary>
    ''' Handler for the user-started run: it locks Back and Next, performs the whole run, then
    ''' stores the window position in the settings and updates the status text and the cancel button
    ''' caption.
    ''' </summary>
    Private Sub SaveLocationAndReset(ByVal sender As Object, ByVal e As EventArgs)
        GetStatusLabel().Text = String.Empty
        GetPageSix().AllowBack = False
        GetPageSix().AllowNext = False
        ' RunUpgrade uses the markers set by ShowVersionStatus, so this handler depends on that
        ' method having run for the current page visit.
        RunUpgrade()
        SettingsAccess.Settings.ScreenPosition = Location
        SettingsAccess.Settings.Save()
        GetStatusLabel().Text = ResourceStrings.GetString(1018771869)
        GetWizard().CancelButtonText = ResourceStrings.GetString(1018757965)
    End Sub

    ''' <summary>
    ''' Fills _databaseName2 only for PostgreSQL and both SQL Server kinds. For Oracle and Access it
    ''' stays empty.
    ''' </summary>
    Private Sub ReadSelectedDatabase()
        _databaseName2 = String.Empty
        If _databaseKind = TableTypes.DatabaseKind.PostgreSQL Or _databaseKind = TableTypes.DatabaseKind.SQLServer Or _databaseKind = TableTypes.DatabaseKind.SQLServer_v2 Then
            If Dialogs.IsUnattended Then
                ' In VB a string compared with Nothing also matches an empty string, so an empty
                ' Comment setting falls through to the default name.
                If _settings.Comment <> Nothing Then
                    _databaseName2 = _settings.Comment
                Else
                    ' The defaults differ by kind: PostgreSQL takes a fixed resource value, while
                    ' SQL Server uses ReadFirstValue. The chosen name is then shown in an
                    ' information message.
                    If _databaseKind = TableTypes.DatabaseKind.PostgreSQL Then
                        _databaseName2 = ResourceStrings.GetString(1018771900)
                    ElseIf _databaseKind = TableTypes.DatabaseKind.SQLServer Or _databaseKind = TableTypes.DatabaseKind.SQLServer_v2 Then
                        _databaseName2 = ReadFirstValue()
                    End If
                    Dialogs.ShowMessage(String.Format(ResourceStrings.GetString(1018771881), _databaseName2), MsgBoxStyle.Information, String.Empty)
                End If
                ' An unattended run cannot ask for a name, so a blank result ends the process with
                ' exit code 1.
                If String.IsNullOrWhiteSpace(_databaseName2) Then
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018771998), MsgBoxStyle.Exclamation, String.Empty)
                    ExitCode = 1
                    Environment.Exit(ExitCode)
                End If
            Else
                ' Interactive runs read the name from one of two text boxes. Premium tiers use
                ' their own box.
                If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
                    _databaseName2 = GetPremiumDatabaseBox().Text
                Else
                    _databaseName2 = GetDatabaseBox().Text
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets _isEnabled only for premium tiers. It comes from the Tag setting when unattended and
    ''' from the check box otherwise, and is logged when on.
    ''' </summary>
    Private Sub ReadPremiumOption()
        _isEnabled = False
        If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            If Dialogs.IsUnattended Then
                If CBool(_settings.Tag) Then
                    _isEnabled = True
                End If
            Else
                _isEnabled = GetTempModeCheckBox().Checked
            End If
            If _isEnabled Then
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018772026))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Performs the edition import or upgrade and then collects files. CollectFiles runs only when
    ''' every step attempted so far succeeded.
    ''' </summary>
    Private Sub RunUpgrade()
        Dim succeeded As Boolean = True
        ' These three calls must come first, because the import and upgrade steps rely on
        ' _databaseName2 and _isEnabled being set.
        ReadSelectedDatabase()
        ReadPremiumOption()
        WriteSummary()

        If _detectedEdition <> 0 Or _previousLoadState <> 0 Then
            GetPanelTwo().Visible = False
            GetProgressPanel().Visible = True
            ' DoEvents lets the progress panel paint before the long, blocking import or upgrade
            ' work starts on the UI thread.
            Application.DoEvents()
            If _detectedEdition <> 0 Then
                ' After a successful import, RequestedEdition is set to the licensed tier, so a
                ' later visit to ShowVersionStatus sees no mismatch.
                If ImportTables() Then
                    RequestedEdition = _licenseTier
                Else
                    succeeded = False
                End If
            End If
            ' AndAlso means UpgradeTables runs only when an upgrade was marked.
            If _previousLoadState <> 0 AndAlso Not UpgradeTables() Then
                succeeded = False
            End If
        End If

        If succeeded Then
            CollectFiles(GetTextBoxTwo().Text, GetRadioFour().Checked, SelectedFileNames)
        End If

        ' The log is closed on every path, including failures, before any unattended exit.
        Dialogs.Log.Close()
        ' An unattended run exits with code 0 only when no earlier step set ExitCode. Otherwise
        ' control returns to the caller.
        If Dialogs.IsUnattended AndAlso ExitCode = 0 Then
            Dialogs.ShowMessage(ResourceStrings.GetString(1018772193), MsgBoxStyle.Information, String.Empty)
            ExitCode = 0
            Environment.Exit(ExitCode)
        End If
    End Sub

    ''' <summary>
    ''' Appends a list of qualified column references for the secondary-flagged columns of the named
    ''' table, optionally each followed by an alias. Aliases are made unique only within this single
    ''' call.
    ''' </summary>
    Private Sub AppendTableStatements(ByVal tableName As String, ByRef builder As StringBuilder, ByVal withAliases As Boolean)
        Dim aliasName As String
        Dim usedAliases As List(Of String)
        Dim column As ImportOptions
        Dim suffix As Integer
        Dim candidate As String
        Dim casedName As String = ApplyNameCase(tableName)
        ' An existing builder is continued with a separator. An empty builder gets no leading
        ' separator.
        Dim needsSeparator As Boolean = builder.Length > 0
        usedAliases = New List(Of String)()

        For Each table As TableDefinition In _tables
            ' Table names are matched case-insensitively. If several definitions share the name,
            ' the columns of each one are appended.
            If table.GetName().ToUpper() = tableName.ToUpper() Then
                For Each column In table.Columns
                    If column.GetIsSecondaryFlagged() Then
                        If needsSeparator Then
                            builder.Append(ResourceStrings.GetString(1018772153))
                        End If
                        builder.Append(casedName)
                        builder.Append("."c)
                        builder.Append(FormatIdentifier(column.GetPath()))
                        If withAliases Then
                            builder.Append(ResourceStrings.GetString(1018772134))
                            aliasName = ApplyNameCase(casedName & ResourceStrings.GetString(1018772141) & column.GetPath())
                            ' If the alias is taken, its last characters are overwritten by a
                            ' counter of the same width. For example, a taken alias ending in ABC
                            ' tries AB1, then AB2, and so on. From 10 onward two characters are
                            ' replaced, for example A10.
                            If ContainsIgnoreCase(usedAliases, aliasName) Then
                                ' Replace the end of the alias with a counter until it is unique
                                suffix = 1
                                Dim done As Boolean = False
                                While Not done
                                    Dim suffixText As String = CStr(suffix)
                                    candidate = aliasName.Substring(0, aliasName.Length - suffixText.Length) & suffixText
                                    If Not ContainsIgnoreCase(usedAliases, candidate) Then
                                        usedAliases.Add(candidate)
                                        builder.Append(candidate)
                                        done = True
                                    Else
                                        suffix += 1
                                    End If
                                End While
                            Else
                                ' Every alias that is emitted is recorded, so later columns are
                                ' tested against all earlier ones.
                                usedAliases.Add(aliasName)
                                builder.Append(aliasName)
                            End If
                        End If
                        needsSeparator = True
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates or validates the target tables and sets HasPendingUpdate or HasPendingRemoval for
    ''' later steps. It returns False on the first error, after showing a message.
    ''' </summary>
    Private Function ApplyScripts() As Boolean
        ' Both flags start False, so a failure partway through leaves only the flags that were set
        ' before it.
        HasPendingUpdate = False
        HasPendingRemoval = False

        ' Premium tiers work on every table in _tables. The other tiers, in the later branches,
        ' use only _tables(0), so _tables must be non-empty there.
        If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            If _applyDirectly Then
                For Each table As TableDefinition In _tables
                    ' Tables whose lowercase name ends with this resource suffix are skipped for
                    ' creation and also for the tag check below.
                    If Not table.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) Then
                        Select Case _databaseKind
                            Case TableTypes.DatabaseKind.PostgreSQL
                                Try
                                    Dim sql As String = BuildCreateStatement(table)
                                    ' An empty statement from BuildCreateStatement stops the whole
                                    ' run. Tables created before this point remain in the
                                    ' database.
                                    If sql = String.Empty Then
                                        Return False
                                    End If
                                    ' Each connection is opened only if needed and closed after
                                    ' each table, so every table starts from a closed connection.
                                    If _postgresConnection.State <> ConnectionState.Open Then
                                        _postgresConnection.Open()
                                    End If
                                    Dim command As New NpgsqlCommand(sql, _postgresConnection)
                                    command.ExecuteNonQuery()
                                    command.Dispose()
                                    ' A version row is recorded only for tables with a source
                                    ' name. RecordVersion runs on the still-open connection,
                                    ' before Close.
                                    If table.GetSourceName() <> String.Empty Then
                                        RecordVersion(table.GetName(), False)
                                    End If
                                    _postgresConnection.Close()
                                    HasPendingUpdate = True
                                Catch ex As Exception
                                    Dialogs.Log.WriteLine(ex.Message)
                                    Dialogs.ShowMessage(ResourceStrings.GetString(1018772326) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                                    Return False
                                End Try

                            Case TableTypes.DatabaseKind.Oracle
                                Try
                                    Dim sql As String = BuildCreateStatement(table)
                                    If sql = String.Empty Then
                                        Return False
                                    End If
                                    If _oracleConnection.State <> ConnectionState.Open Then
                                        _oracleConnection.Open()
                                    End If
                                    Dim command As New OracleCommand(sql, _oracleConnection)
                                    command.ExecuteNonQuery()
                                    command.Dispose()
                                    ' On Oracle the follow-up statement is built and run by
                                    ' TableExists, and its result is not checked.
                                    If table.GetSourceName() <> String.Empty Then
                                        TableExists(table.GetName())
                                    End If
                                    _oracleConnection.Close()
                                    HasPendingUpdate = True
                                Catch ex As Exception
                                    Dialogs.Log.WriteLine(ex.Message)
                                    Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                                    Return False
                                End Try

                            Case TableTypes.DatabaseKind.Access
                                ' The COM connection test happens once. Clearing IsDeleteMode
                                ' stops it from repeating for the remaining tables.
                                If IsDeleteMode Then
                                    If Not TestComConnection() Then
                                        Return False
                                    End If
                                    IsDeleteMode = False
                                End If
                                ' The OLE DB connection is left open after a successful table and
                                ' is closed only on an exception.
                                If OpenOleDbConnection() Then
                                    Try
                                        Dim sql As String = BuildCreateStatement(table)
                                        If sql = String.Empty Then
                                            Return False
                                        End If
                                        Dim command As New OleDbCommand()
                                        command.Connection = _oleDbConnection
                                        command.CommandText = sql
                                        command.ExecuteNonQuery()
                                        command.Dispose()
                                        HasPendingUpdate = True
                                    Catch ex As Exception
                                        _oleDbConnection.Close()
                                        Dialogs.Log.WriteLine(ex.Message)
                                        Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                                        Return False
                                    End Try
                                Else
                                    Return False
                                End If

                            Case TableTypes.DatabaseKind.SQLServer, TableTypes.DatabaseKind.SQLServer_v2
                                Try
                                    Dim sql As String = BuildCreateStatement(table)
                                    If sql = String.Empty Then
                                        Return False
                                    End If
                                    ' On SQL Server no version row or follow-up statement runs
                                    ' after the table is created.
                                    If _sqlConnection.State <> ConnectionState.Open Then
                                        _sqlConnection.Open()
                                    End If
                                    Dim command As New SqlCommand(sql, _sqlConnection)
                                    command.ExecuteNonQuery()
                                    command.Dispose()
                                    _sqlConnection.Close()
                                    HasPendingUpdate = True
                                Catch ex As Exception
                                    Dialogs.Log.WriteLine(ex.Message)
                                    Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                                    Return False
                                End Try

                            ' An unsupported database kind stops the loop at the first table that
                            ' is not skipped.
                            Case Else
                                Dialogs.ShowMessage(ResourceStrings.GetString(1018772225), MsgBoxStyle.Critical, _appTitle)
                                Return False
                        End Select
                    End If
                Next
                ' This is set even when every table was skipped, so later steps treat the
                ' direct-apply path as an update.
                HasPendingUpdate = True
            Else
                ' Check whether every table already carries the source tag column
                Dim allTagged As Boolean = True
                For Each table As TableDefinition In _tables
                    If Not table.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) Then
                        Dim found As Boolean = False
                        ' Columns are read from the database named in the premium box, and the tag
                        ' column name is compared case-insensitively.
                        Dim columns As List(Of String) = GetTableColumns(GetPremiumDatabaseBox().Text, table.GetName())
                        For Each columnName As String In columns
                            If columnName.ToUpper() = ResourceStrings.GetString(1018772440).ToUpper() Then
                                found = True
                                Exit For
                            End If
                        Next
                        If Not found Then
                            allTagged = False
                            Exit For
                        End If
                    End If
                Next

                ' The tag setting must match the existing tables. Tag on while some table lacks
                ' the column, or tag off while every table has it, both stop the run with a shown
                ' and logged message.
                If HasSourceTag And Not allTagged Then
                    GetLabelThirteen().Text = ResourceStrings.GetString(1018772427)
                    Dialogs.Log.WriteLine(ResourceStrings.GetString(1018772427))
                    GetPanelTwo().Visible = True
                    Return False
                End If
                If Not HasSourceTag And allTagged Then
                    GetLabelThirteen().Text = ResourceStrings.GetString(1018772404)
                    Dialogs.Log.WriteLine(ResourceStrings.GetString(1018772404))
                    GetPanelTwo().Visible = True
                    Return False
                End If

                ' When removal is chosen, ExportTables runs first. On PostgreSQL the formatted
                ' statement then runs once for each tagged-source table, and the TryExecuteSql
                ' results are ignored.
                If GetCheckBoxFour().Checked Then
                    HasPendingRemoval = True
                    ExportTables()
                    If _databaseKind = TableTypes.DatabaseKind.PostgreSQL Then
                        For Each table As TableDefinition In _tables
                            If Not table.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) AndAlso table.GetSourceName() <> String.Empty Then
                                Dim sql As String = String.Format(ResourceStrings.GetString(1018766458), FormatQualifiedName(table.GetName()))
                                TryExecuteSql(sql, False, 0)
                            End If
                        Next
                    End If
                End If
            End If
            ' Reached after the direct apply and after a passing validation alike.
            Return True

        ElseIf Not ObjectExists(_databaseName2, _tables(0).GetName()) Then
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.PostgreSQL
                    Try
                        Dim sql As String = BuildCreateStatement(_tables(0))
                        If sql = String.Empty Then
                            Return False
                        End If
                        If _postgresConnection.State <> ConnectionState.Open Then
                            _postgresConnection.Open()
                        End If
                        Dim command As New NpgsqlCommand(sql, _postgresConnection)
                        command.ExecuteNonQuery()
                        command.Dispose()
                        ' PostgreSQL always records a version here, unlike the premium loop, which
                        ' first checks for a source name.
                        RecordVersion(_tables(0).GetName(), False)
                        _postgresConnection.Close()
                        HasPendingUpdate = True
                        Return True
                    Catch ex As Exception
                        Dialogs.Log.WriteLine(ex.Message)
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018766551) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                        Return False
                    End Try

                Case TableTypes.DatabaseKind.Oracle
                    Try
                        Dim sql As String = BuildCreateStatement(_tables(0))
                        If sql = String.Empty Then
                            Return False
                        End If
                        If _oracleConnection.State <> ConnectionState.Open Then
                            _oracleConnection.Open()
                        End If
                        Dim command As New OracleCommand(sql, _oracleConnection)
                        command.ExecuteNonQuery()
                        command.Dispose()
                        TableExists(_tables(0).GetName())
                        _oracleConnection.Close()
                        HasPendingUpdate = True
                        Return True
                    Catch ex As Exception
                        Dialogs.Log.WriteLine(ex.Message)
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                        Return False
                    End Try

                ' Unlike the premium loop, the COM test here does not clear IsDeleteMode, so it
                ' repeats on later calls.
                Case TableTypes.DatabaseKind.Access
                    If IsDeleteMode AndAlso Not TestComConnection() Then
                        Return False
                    End If
                    If OpenOleDbConnection() Then
                        Try
                            Dim sql As String = BuildCreateStatement(_tables(0))
                            Dim command As New OleDbCommand(sql, _oleDbConnection)
                            command.ExecuteNonQuery()
                            command.Dispose()
                            HasPendingUpdate = True
                            Return True
                        Catch ex As Exception
                            _oleDbConnection.Close()
                            Dialogs.Log.WriteLine(ex.Message)
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                            Return False
                        End Try
                    End If
                    Return False

                Case TableTypes.DatabaseKind.SQLServer, TableTypes.DatabaseKind.SQLServer_v2
                    Try
                        Dim sql As String = BuildCreateStatement(_tables(0))
                        If sql = String.Empty Then
                            Return False
                        End If
                        If _sqlConnection.State <> ConnectionState.Open Then
                            _sqlConnection.Open()
                        End If
                        Dim command As New SqlCommand(sql, _sqlConnection)
                        command.ExecuteNonQuery()
                        command.Dispose()
                        _sqlConnection.Close()
                        HasPendingUpdate = True
                        Return True
                    Catch ex As Exception
                        Dialogs.Log.WriteLine(ex.Message)
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018772293) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                        Return False
                    End Try

                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018772225), MsgBoxStyle.Critical, _appTitle)
                    Return False
            End Select

        Else
            ' This check reads columns from the database box, not from _databaseName2.
            Dim columns As List(Of String) = GetTableColumns(GetDatabaseBox().Text, _tables(0).GetName())
            Dim found As Boolean = False
            For Each columnName As String In columns
                If columnName.ToUpper() = ResourceStrings.GetString(1018772440).ToUpper() Then
                    found = True
                    Exit For
                End If
            Next

            ' The same two-way tag consistency rule as the premium path applies here, but with
            ' critical message boxes instead of the status panel.
            If HasSourceTag And Not found Then
                Dialogs.ShowMessage(ResourceStrings.GetString(1018766582), MsgBoxStyle.Critical, _appTitle)
                Return False
            ElseIf Not HasSourceTag And found Then
                Dialogs.ShowMessage(ResourceStrings.GetString(1018766496), MsgBoxStyle.Critical, _appTitle)
                Return False
            Else
                ' The removal option uses a different check box than the premium path.
                If GetRemovalCheckBox().Checked Then
                    HasPendingRemoval = True
                    ExportTables()
                    ' On PostgreSQL this statement follows the removal, as on the premium path,
                    ' and its result is not checked.
                    If _databaseKind = TableTypes.DatabaseKind.PostgreSQL Then
                        Dim sql As String = String.Format(ResourceStrings.GetString(1018766458), FormatQualifiedName(_tables(0).GetName()))
                        TryExecuteSql(sql, False, 0)
                    End If
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up a value for the table using the text in text box eight as a filter. When a value is
    ''' found, it runs a second statement built from that value and the table name, and returns
    ''' whether a value was found.
    ''' </summary>
    Private Function RecordVersion(ByVal tableName As String, ByVal isUpdate As Boolean) As Boolean
        Dim query As StringBuilder
        Dim reader As NpgsqlDataReader
        Dim statement As StringBuilder
        Dim value As String = String.Empty

        query = New StringBuilder()
        ' isUpdate picks one of two resource query fragments around the table identifier. The
        ' calls shown here all pass False.
        If isUpdate Then
            query.Append(ResourceStrings.GetString(1018766695))
        Else
            query.Append(ResourceStrings.GetString(1018766629))
        End If
        query.Append(FormatIdentifier(tableName))
        If isUpdate Then
            query.Append(ResourceStrings.GetString(1018766825))
        Else
            query.Append(ResourceStrings.GetString(1018766721))
        End If
        ' The text is embedded as a quoted SQL literal, so single quotes are doubled: O'Brien
        ' becomes O''Brien before the closing quote is appended.
        query.Append(GetTextBoxEight().Text.Replace("'", "''"))
        query.Append("'"c)

        ' The connection is left open when the method returns. Callers close it themselves.
        If _postgresConnection.State <> ConnectionState.Open Then
            _postgresConnection.Open()
        End If
        Dim command As New NpgsqlCommand(query.ToString(), _postgresConnection)
        reader = command.ExecuteReader(CommandBehavior.Default)
        ' Only the first column of the first row is read, as a string. With no rows, value stays
        ' empty and the method returns False.
        If reader.HasRows Then
            reader.Read()
            value = reader.GetString(0)
        End If
        ' The reader must be closed before the same command and connection are reused, because
        ' Npgsql allows only one open reader per connection.
        reader.Close()
        reader.Dispose()

        If value = String.Empty Then
            Return False
        Else
            ' The second statement reuses the first command object with new text.
            statement = New StringBuilder(ResourceStrings.GetString(1018766782))
            statement.Append(value)
            statement.Append(ResourceStrings.GetString(1018767058))
            statement.Append(FormatIdentifier(tableName))
            statement.Append(ResourceStrings.GetString(1018767065))
            Try
                command.CommandText = statement.ToString()
                command.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a statement from resource text around the table name after ApplyNameCase and runs it
    ''' through TryExecuteSql without ignoring errors. It returns whether that execution succeeded.
    ''' </summary>
    Private Function TableExists(ByVal tableName As String) As Boolean
        Dim builder As New StringBuilder(ResourceStrings.GetString(1018767076))
        builder.Append(ApplyNameCase(tableName))
        builder.Append(ResourceStrings.GetString(1018767197))
        Dim sql As String = builder.ToString()
        Dim ignoreErrors As Boolean = False
        Dim affected As Integer = 0
        Return TryExecuteSql(sql, ignoreErrors, affected)
    End Function

    ''' <summary>
    ''' Builds the table DDL text. It starts with optional version and key columns, then the
    ''' declared columns, optional id and source-tag columns, a per-database fragment, and
    ''' constraints. An empty result makes ApplyScripts stop.
    ''' </summary>
    Private Function BuildCreateStatement(ByVal table As TableDefinition) As String
        Dim builder As StringBuilder
        Dim isFirst As Boolean
        Dim primaryKeyName, uniqueKeyName As String
        Dim column As ImportOptions
        Dim withVersion As Boolean = False

        ' The version column and its constraints are added only for PostgreSQL and the first SQL
        ' Server kind, and only when the table has a source name.
        If table.GetSourceName() <> String.Empty And (_databaseKind = TableTypes.DatabaseKind.PostgreSQL Or _databaseKind = TableTypes.DatabaseKind.SQLServer) Then
            withVersion = True
        End If

        builder = New StringBuilder(ResourceStrings.GetString(1018767307))
        builder.Append(FormatQualifiedName(table.GetName()))
        builder.Append(ResourceStrings.GetString(1018767359))
        ' isFirst controls the separator between column definitions, so the first definition is
        ' never preceded by one.
        isFirst = True

        Dim keyCount, uniqueCount As Integer
        Dim suffix As String
        Dim converted As Boolean
        Dim keyColumn, uniqueColumn As String

        If withVersion Then
            Dim versionConverted As Boolean = False
            If Not isFirst Then
                builder.Append(ResourceStrings.GetString(1018772153))
            End If
            builder.Append(ApplyNameCase(ResourceStrings.GetString(1018767332)))
            builder.Append(" "c)
            builder.Append(ConvertSyntax(ResourceStrings.GetString(1018767250), versionConverted))
            isFirst = False
        End If

        ' Standard and plus tiers always get a fixed leading column. For premium tiers, a table
        ' whose name ends with the resource suffix gets a column named after that suffix.
        If _licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.standard_v2 Or _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.plus_v2 Then
            Dim keyConverted As Boolean = False
            If Not isFirst Then
                builder.Append(ResourceStrings.GetString(1018772153))
            End If
            builder.Append(ApplyNameCase(ResourceStrings.GetString(1018767263)))
            builder.Append(" "c)
            builder.Append(ConvertSyntax(ResourceStrings.GetString(1018767241), keyConverted))
            isFirst = False
        ElseIf table.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018762953)) Then
            Dim keyConverted As Boolean = False
            If Not isFirst Then
                builder.Append(ResourceStrings.GetString(1018772153))
            End If
            builder.Append(ApplyNameCase(ResourceStrings.GetString(1018762953)))
            builder.Append(" "c)
            builder.Append(ConvertSyntax(ResourceStrings.GetString(1018767241), keyConverted))
            isFirst = False
        End If

        ' Columns whose type text equals this resource value are left out of the definition.
        For Each column In table.Columns
            If column.GetTableName().ToUpper() <> ResourceStrings.GetString(1018767274) Then
                If Not isFirst Then
                    builder.Append(ResourceStrings.GetString(1018772153))
                End If
                builder.Append(FormatIdentifier(column.GetPath()))
                builder.Append(" "c)
                converted = False
                ' ConvertSyntax reports through its ByRef flag whether it changed the type. Only
                ' then is the column marked recognised, which changes the shared column object.
                builder.Append(ConvertSyntax(column.GetTableName(), converted))
                If Not column.GetIsEnabled() Then
                    builder.Append(ResourceStrings.GetString(1018765393))
                End If
                isFirst = False
                If converted Then
                    column.SetIsRecognised(True)
                End If
            End If
        Next

        ' The id and tag columns are always preceded by a separator, so they rely on at least one
        ' definition having been written before them.
        If table.HasIdColumn() Then
            Dim idConverted As Boolean = False
            builder.Append(ResourceStrings.GetString(1018772153))
            builder.Append(FormatIdentifier(table.GetIdColumnName()))
            builder.Append(" "c)
            builder.Append(ConvertSyntax(ResourceStrings.GetString(1018765377), idConverted))
        End If

        If HasSourceTag Then
            Dim tagConverted As Boolean = False
            builder.Append(ResourceStrings.GetString(1018772153))
            builder.Append(FormatIdentifier(ResourceStrings.GetString(1018772440)))
            builder.Append(" "c)
            builder.Append(ConvertSyntax(ResourceStrings.GetString(1018765427), tagConverted))
        End If

        ' Access and SQL Server v2 add nothing here. An unknown kind shows a message, but the
        ' statement is still returned.
        If table.GetSourceName() <> String.Empty Then
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Access
                Case TableTypes.DatabaseKind.SQLServer_v2
                Case TableTypes.DatabaseKind.PostgreSQL
                    builder.Append(ResourceStrings.GetString(1018765415))
                Case TableTypes.DatabaseKind.SQLServer
                    builder.Append(ResourceStrings.GetString(1018765341))
                Case TableTypes.DatabaseKind.Oracle
                    builder.Append(ResourceStrings.GetString(1018765371))
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018765535), MsgBoxStyle.Critical, _appTitle)
            End Select
        End If

        ' Make the constraint names unique when they are already taken
        primaryKeyName = FormatOwnedName(table.GetName() & ResourceStrings.GetString(1018765470))
        ' If either constraint name is already taken, both names get the same GUID-based suffix,
        ' so the pair stays matched and clear of the taken names.
        uniqueKeyName = FormatOwnedName(table.GetName() & ResourceStrings.GetString(1018765450))
        If TableHasRows(primaryKeyName) Or TableHasRows(uniqueKeyName) Then
            suffix = Guid.NewGuid().ToString().Replace(ResourceStrings.GetString(1018765492), String.Empty)
            primaryKeyName = ApplyNameCase(primaryKeyName & ResourceStrings.GetString(1018772141) & suffix)
            uniqueKeyName = ApplyNameCase(uniqueKeyName & ResourceStrings.GetString(1018772141) & suffix)
        End If

        ' Lower tiers key on a fixed column, or on the version column with a unique constraint on
        ' that fixed column. Premium tables key on their KeyColumns list and get no constraint
        ' when that list is empty.
        If _licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.standard_v2 Or _licenseTier = TableTypes.TableType.plus_v2 Then
            If withVersion Then
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(primaryKeyName)
                builder.Append(ResourceStrings.GetString(1018765648))
                builder.Append(ApplyNameCase(ResourceStrings.GetString(1018767332)))
                builder.Append(")"c)
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(uniqueKeyName)
                builder.Append(ResourceStrings.GetString(1018765637))
                builder.Append(ApplyNameCase(ResourceStrings.GetString(1018765685)))
                builder.Append(")"c)
            Else
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(primaryKeyName)
                builder.Append(ResourceStrings.GetString(1018765648))
                builder.Append(ApplyNameCase(ResourceStrings.GetString(1018765685)))
                builder.Append(")"c)
            End If
        ElseIf table.KeyColumns.Count > 0 Then
            If withVersion Then
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(primaryKeyName)
                builder.Append(ResourceStrings.GetString(1018765648))
                builder.Append(ApplyNameCase(ResourceStrings.GetString(1018767332)))
                builder.Append(")"c)
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(uniqueKeyName)
                builder.Append(ResourceStrings.GetString(1018765637))
                keyCount = 0
                ' Key columns are joined with the separator. For example, keys A and B give A,
                ' separator, B inside the parentheses.
                For Each keyColumn In table.KeyColumns
                    keyCount += 1
                    If keyCount > 1 Then
                        builder.Append(ResourceStrings.GetString(1018772153))
                    End If
                    builder.Append(FormatIdentifier(keyColumn))
                Next
                builder.Append(")"c)
            Else
                builder.Append(ResourceStrings.GetString(1018765500))
                builder.Append(primaryKeyName)
                builder.Append(ResourceStrings.GetString(1018765648))
                uniqueCount = 0
                For Each uniqueColumn In table.KeyColumns
                    uniqueCount += 1
                    If uniqueCount > 1 Then
                        builder.Append(ResourceStrings.GetString(1018772153))
                    End If
                    builder.Append(FormatIdentifier(uniqueColumn))
                Next
                builder.Append(")"c)
            End If
        End If

        ' PostgreSQL tables with a source name get one more fragment before the closing
        ' parenthesis.
        If _databaseKind = TableTypes.DatabaseKind.PostgreSQL And table.GetSourceName() <> String.Empty Then
            builder.Append(ResourceStrings.GetString(1018765664))
        End If
        builder.Append(")"c)
        Return builder.ToString()
    End Function

End Class
