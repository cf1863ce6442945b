' Removes indexes and tables from the target database, and drives the workspace and Premium-schema
' wizard pages of the form. Every database action branches on _databaseType and reads the same
' _addressBaseTables list. Server engines share the _postgisConnection, _sqlConnection and
' _oracleConnection fields, which are opened on demand and closed after each statement. Access
' instead gets a fresh OleDb connection from _connectionString each time. DropIndexes removes each
' table's spatial, tile and attribute indexes first, then calls the PostGIS tsvector and SQL
' Server full-text helpers. The page-initialise handler fills the controls either from saved
' settings or from command-line arguments, and only then are the table names set.
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports AeroWizard
Imports Ionic.Zip
Imports System.Data.SqlClient
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

    ''' <summary>
    ''' Walks every table in _addressBaseTables and tries to drop its spatial index, its tile index
    ''' and one index per flagged column. Each drop sits in its own Try, so an index that does not
    ''' exist is skipped quietly and the loop goes on. A drop is written to the log only after
    ''' ExecuteNonQuery returns, so the log lists just the indexes that were really removed. Index
    ''' names are built by convention: table "street" with indexed column "usrn" gives
    ''' "street_usrn_idx" before dbFormatObjectName, and its spatial index is
    ''' "street_geometry_sidx".
    ''' </summary>
    Private Sub DropIndexes()

        ' DoEvents lets the progress label repaint before the long run of blocking DROP statements
        ' starts on the UI thread.
        LabelProgress.Text = "Dropping indexes..."
        Application.DoEvents()

        'drop spatial and attribute fields indexes:
        For Each table In _addressBaseTables

            'spatial tile index:
            If table.x1Column <> "" Then
                ' Only tables with a non-empty x1Column reach this spatial-index step; all tables
                ' still go on to the tile and attribute index drops below.
                Select Case _databaseType

                    ' The Access branch is empty, so Access tables have no spatial index dropped
                    ' and move straight on to the tile and attribute steps.
                    Case databaseType.Access

                    ' PostgreSQL's DROP INDEX takes the bare index name with no ON clause, because
                    ' index names are unique per schema rather than per table.
                    Case databaseType.Postgis

                        'drop the spatial index:
                        Dim command As String = "DROP INDEX " & dbFormatObjectName(table.name & "_geometry_sidx")

                        'connect to the geodatabase if not already connected:
                        If _postgisConnection.State <> ConnectionState.Open Then
                            ' The connection is opened only if it is not already open. It is
                            ' closed again after the statement, outside the Try, so it ends up
                            ' closed whether or not the drop worked.
                            _postgisConnection.Open()
                        End If

                        'setup the command:
                        Dim cmd As New NpgsqlCommand
                        cmd.Connection = _postgisConnection
                        cmd.CommandTimeout = 0 'no timeout

                        'run the command:
                        Try
                            cmd.CommandText = command
                            cmd.ExecuteNonQuery()
                            ' This line runs only when ExecuteNonQuery did not throw, so a missing
                            ' index produces no log entry.
                            _log.WriteWithTime("Spatial index dropped on " & table.name)
                            cmd.Dispose()

                        Catch ex As Exception
                            'do nothing as the query may error as the index may not exist
                        End Try

                        'close the connection:
                        _postgisConnection.Close()

                    ' SQL Server needs the owning table in DROP INDEX. For table "t" the text is
                    ' "DROP INDEX [t_geometry_sidx] ON [t]", with both names as dbFormatObjectName
                    ' returns them.
                    Case databaseType.SqlServer, databaseType.SqlServer2005

                        'drop the spatial index:
                        Dim command As String = "DROP INDEX [" & dbFormatObjectName(table.name & "_geometry_sidx") & "] ON [" & dbFormatObjectName(table.name) & "]"

                        'connect to the database if not already connected:
                        If _sqlConnection.State <> ConnectionState.Open Then
                            _sqlConnection.Open()
                        End If

                        'setup the command:
                        Dim cmd As New SqlCommand
                        cmd.Connection = _sqlConnection
                        cmd.CommandTimeout = 0 'no timeout

                        'run the command:
                        Try
                            cmd.CommandText = command
                            cmd.ExecuteNonQuery()
                            _log.WriteWithTime("Spatial index dropped on " & table.name)
                            cmd.Dispose()

                        Catch ex As Exception
                            'do nothing as the query may error as the index may not exist
                        End Try

                        'close the connection:
                        _sqlConnection.Close()

                    ' Oracle uses the same table-less DROP INDEX form as PostGIS, on the shared
                    ' Oracle connection.
                    Case databaseType.Oracle

                        'drop the spatial index:
                        Dim command As String = "DROP INDEX " & dbFormatObjectName(table.name & "_geometry_sidx")

                        'connect to the geodatabase if not already connected:
                        If _oracleConnection.State <> ConnectionState.Open Then
                            _oracleConnection.Open()
                        End If

                        'setup the command:
                        Dim cmd As New OracleCommand
                        cmd.Connection = _oracleConnection
                        cmd.CommandTimeout = 0 'no timeout

                        'run the command:
                        Try
                            cmd.CommandText = command
                            cmd.ExecuteNonQuery()
                            _log.WriteWithTime("Spatial index dropped on " & table.name)
                            cmd.Dispose()

                        Catch ex As Exception
                            'do nothing as the query may error as the index may not exist
                        End Try

                        'close the connection:
                        _oracleConnection.Close()

                    Case Else
                        ' An unsupported type shows this box once for each table with an x1Column,
                        ' and the loop still continues.
                        MyMsgBox("Database support not implemented in DropIndexes()", MsgBoxStyle.Critical, _appName)
                End Select
            End If

            'drop tile attribute index:
            dropTileIndex(table.name)

            'attribute columns indexes:
            For Each column In table.columns
                ' Only columns flagged indexed get a drop attempt. The name is always
                ' table_column_idx, matching the naming used for the spatial index.
                If column.indexed Then
                    ' A fresh StringBuilder per column keeps one column's statement from leaking
                    ' into the next.
                    Dim sb As New StringBuilder
                    Select Case _databaseType

                        Case databaseType.Access
                            ' Access uses "DROP INDEX name ON table" with the raw table name. Its
                            ' Using blocks dispose the connection and command even when the drop
                            ' throws.
                            sb.Append("DROP INDEX ")
                            Dim indexName = dbFormatObjectName(table.name & "_" & column.Name & "_idx")
                            sb.Append(indexName)
                            sb.Append(" ON ")
                            sb.Append(table.name)
                            'run the command:
                            Try
                                Using conn As New OleDb.OleDbConnection
                                    conn.ConnectionString = _connectionString
                                    conn.Open()
                                    Using cmd As New OleDb.OleDbCommand With {
                                        .Connection = conn,
                                        .CommandText = sb.ToString
                                    }
                                        cmd.ExecuteNonQuery()
                                        _log.WriteWithTime(indexName & " index dropped")
                                    End Using
                                End Using
                            Catch ex As Exception
                                'do nothing as the query may error as the index may not exist
                            End Try

                        Case databaseType.Postgis

                            ' The PostGIS attribute drop mirrors the spatial one: the bare index
                            ' name, then open, run and close on the shared connection.
                            sb.Append("DROP INDEX ")
                            Dim indexName = dbFormatObjectName(table.name & "_" & column.Name & "_idx")
                            sb.Append(indexName)

                            'connect to the geodatabase if not already connected:
                            If _postgisConnection.State <> ConnectionState.Open Then _postgisConnection.Open()

                            'setup the command:
                            Dim cmd As New NpgsqlCommand
                            cmd.Connection = _postgisConnection
                            cmd.CommandTimeout = 0 'no timeout

                            'run the command:
                            Try
                                cmd.CommandText = sb.ToString
                                cmd.ExecuteNonQuery()
                                _log.WriteWithTime(indexName & " index dropped")
                                cmd.Dispose()

                            Catch ex As Exception
                                'do nothing as the query may error as the index may not exist
                            End Try

                            'close the connection:
                            _postgisConnection.Close()

                        Case databaseType.SqlServer, databaseType.SqlServer2005
                            ' For SQL Server, column "c" on table "t" gives "DROP INDEX [t_c_idx]
                            ' ON [t]".
                            sb.Append("DROP INDEX [")
                            Dim indexName = dbFormatObjectName(table.name & "_" & column.Name & "_idx")
                            sb.Append(indexName)
                            sb.Append("] ON [")
                            sb.Append(dbFormatObjectName(table.name))
                            sb.Append("]")

                            'connect to the geodatabase if not already connected:
                            If _sqlConnection.State <> ConnectionState.Open Then
                                _sqlConnection.Open()
                            End If

                            'setup the command:
                            Dim cmd As New SqlCommand
                            cmd.Connection = _sqlConnection
                            cmd.CommandTimeout = 0 'no timeout

                            'run the command:
                            Try
                                cmd.CommandText = sb.ToString
                                cmd.ExecuteNonQuery()
                                _log.WriteWithTime(indexName & " index dropped")
                                cmd.Dispose()

                            Catch ex As Exception
                                'do nothing as the query may error as the index may not exist
                            End Try

                            'close the connection:
                            _sqlConnection.Close()

                        Case databaseType.Oracle

                            ' The Oracle attribute drop is the bare index name on the shared
                            ' Oracle connection, closed after each column.
                            sb.Append("DROP INDEX ")
                            Dim indexName = dbFormatObjectName(table.name & "_" & column.Name & "_idx")
                            sb.Append(indexName)

                            'connect to the geodatabase if not already connected:
                            If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()

                            'setup the command:
                            Dim cmd As New OracleCommand
                            cmd.Connection = _oracleConnection
                            cmd.CommandTimeout = 0 'no timeout

                            'run the command:
                            Try
                                cmd.CommandText = sb.ToString
                                cmd.ExecuteNonQuery()
                                _log.WriteWithTime(indexName & " index dropped")
                                cmd.Dispose()

                            Catch ex As Exception
                                'do nothing as the query may error as the index may not exist
                            End Try

                            'close the connection:
                            _oracleConnection.Close()

                        Case Else
                            ' For an unsupported type this box appears once for every indexed
                            ' column, on top of any boxes from the spatial step.
                            MyMsgBox("Database support not implemented in DropIndexes()", MsgBoxStyle.Critical, _appName)
                    End Select
                End If
            Next

        Next

        ' Both helpers check _databaseType themselves, so calling both here is harmless: at most
        ' one of them does any work.
        dropTsvectorIndexes()
        dropSqlServerFullTextIndexes()

        ' The summary line is written even if individual drops failed silently above.
        AddToLog("Indexes dropped")

    End Sub

    ''' <summary>
    ''' For SQL Server only, this looks up whether each table has a full-text index and drops it if
    ''' so. Each table is handled on its own, and any error is swallowed so one table cannot stop
    ''' the rest.
    ''' </summary>
    Private Sub dropSqlServerFullTextIndexes()

        If _databaseType = databaseType.SqlServer Or _databaseType = databaseType.SqlServer2005 Then

            For Each table In _addressBaseTables

                ' The join with sys.filegroups returns the filegroup name of the table's full-text
                ' index. Any row at all means an index exists.
                Dim sql As String = "SELECT name FROM sys.filegroups f, sys.fulltext_indexes i WHERE f.data_space_id = i.data_space_id and i.object_id = object_id(@tableName)"

                If _sqlConnection.State <> ConnectionState.Open Then
                    _sqlConnection.Open()
                End If

                Dim cmd As SqlCommand = New SqlCommand(sql, _sqlConnection)
                ' The table name is passed as a parameter into object_id(), so the lookup resolves
                ' the formatted name on the server side.
                cmd.Parameters.AddWithValue("@tableName", dbFormatObjectName(table.name))
                Dim catalogue As String = ""
                Try
                    Dim rdr = cmd.ExecuteReader()
                    ' Only the first row is read. With no row the variable stays "", and the drop
                    ' below is skipped.
                    If rdr.Read() Then
                        catalogue = rdr.GetString(0)
                    End If
                    ' The reader is closed before the drop statement is issued.
                    rdr.Close()

                    'drop the full text index in that catalogue:
                    If catalogue <> "" Then
                        ' The drop text uses table.name as it stands, e.g. "DROP FULLTEXT INDEX ON
                        ' t".
                        Dim sql2 = String.Format("DROP FULLTEXT INDEX ON {0}", table.name)
                        ExecuteSql(sql2, False, 0)
                    End If

                Catch ex As Exception
                    'do nothing
                End Try

            Next

        End If

    End Sub

    ''' <summary>
    ''' For PostGIS only, drops one GIN index per tsvector column that getTsvectorColumns reports
    ''' for each table. Table "t" with column "c" gives "DROP INDEX t_c_gin". The log entry depends
    ''' on ExecuteSql returning True, so indexes that could not be dropped are not logged.
    ''' </summary>
    Private Sub dropTsvectorIndexes()

        If _databaseType = databaseType.Postgis Then

            For Each table In _addressBaseTables

                Dim columns = getTsvectorColumns(table.name)

                For Each column In columns

                    Dim indexName = String.Format("{0}_{1}_gin", table.name, column)
                    Dim sql = String.Format("DROP INDEX {0}", indexName)
                    If ExecuteSql(sql, False, 0) Then
                        _log.WriteWithTime(String.Format("{0} index dropped", indexName))
                    End If

                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns True when text equals any combobox item regardless of case, by upper-casing both
    ''' sides. Example: "abc" matches item "ABC". Every item is cast to String, and an empty list
    ''' returns False.
    ''' </summary>
    Private Function textInComboboxList(ByVal text As String, ByVal cb As ComboBox) As Boolean

        'see if the text is one of the items in the combobox list:
        Dim s As String = text.ToUpper
        For Each item In cb.Items
            If s = CType(item, String).ToUpper Then Return True
        Next

        Return False 'item not found in list

    End Function

    ''' <summary>
    ''' Lets the user pick the workspace folder, saves it to settings and re-evaluates whether page
    ''' 1 may advance. Cancelling the dialog leaves the text, settings and AllowNext untouched.
    ''' </summary>
    Private Sub ButtonBrowseForWorkspace_Click(sender As Object, e As EventArgs) Handles ButtonBrowseForWorkspace.Click

        FolderBrowserDialog1.Description = "Select the folder for the log file and where data can be unzipped"
        FolderBrowserDialog1.ShowNewFolderButton = True

        ' The current text seeds the dialog only when it contains a backslash, i.e. looks like a
        ' path rather than placeholder text.
        If TextBoxWorkspaceFolder.Text.Contains("\") Then
            FolderBrowserDialog1.SelectedPath = TextBoxWorkspaceFolder.Text
        End If

        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            TextBoxWorkspaceFolder.Text = FolderBrowserDialog1.SelectedPath
            My.Settings.WorkspaceFolder = TextBoxWorkspaceFolder.Text
            My.Settings.Save()
            ' Next is allowed only when a zip file has also been chosen; the placeholder is
            ' compared in lower case.
            If TextBoxZipFile.Text.ToLower <> "none selected" Then
                'if we have a zip file selected then the valid workspace completes the wizard page
                WizardPage1.AllowNext = True
            Else
                WizardPage1.AllowNext = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Persists the choice of the AppData workspace and enables the folder controls only when
    ''' AppData is not used. CheckedChanged fires on both checking and unchecking, so this runs
    ''' whichever way the option changes.
    ''' </summary>
    Private Sub RadioButtonWorkspaceAppData_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonWorkspaceAppData.CheckedChanged

        If RadioButtonWorkspaceAppData.Checked Then
            My.Settings.UseAppData = True
            TextBoxWorkspaceFolder.Enabled = False
            ButtonBrowseForWorkspace.Enabled = False
        Else
            My.Settings.UseAppData = False
            TextBoxWorkspaceFolder.Enabled = True
            ButtonBrowseForWorkspace.Enabled = True
        End If

        My.Settings.Save()

        ' Page 1 may advance only with a zip file chosen, plus either AppData or a non-empty
        ' folder. For example, with a zip chosen, AppData off and an empty folder, Next stays
        ' disabled.
        If TextBoxZipFile.Text.ToLower <> "none selected" Then
            If My.Settings.UseAppData Then
                WizardPage1.AllowNext = True
            Else
                If TextBoxWorkspaceFolder.Text <> "" Then WizardPage1.AllowNext = True Else WizardPage1.AllowNext = False
            End If
        Else
            WizardPage1.AllowNext = False
        End If

    End Sub

    ''' <summary>
    ''' Runs on the page's Initialize event. In interactive mode it first sends the user back a page
    ''' if the connection object for the chosen server type was never created, showing
    ''' _exceptionMessage and then clearing it so it is not shown twice. It then loads the controls
    ''' from saved settings. In command-line mode the same controls are set from the presence of
    ''' named arguments instead.
    ''' </summary>
    Private Sub WizardPagePremiumSchema_AfterDisplay(sender As Object, e As EventArgs) Handles WizardPagePremiumSchema.Initialize

        If Not _gvRunFromCommandLine Then

            'setup form on screen:
            Wizard1.CancelButtonText = "Cancel"

            Select Case _databaseType

                Case databaseType.Postgis
                    If IsNothing(_postgisConnection) Then
                        Wizard1.PreviousPage()
                        MyMsgBox(_exceptionMessage, MsgBoxStyle.Exclamation, _appName)
                        _exceptionMessage = ""
                        Exit Sub
                    End If

                Case databaseType.SqlServer, databaseType.SqlServer2005
                    If IsNothing(_sqlConnection) Then
                        Wizard1.PreviousPage()
                        MyMsgBox(_exceptionMessage, MsgBoxStyle.Exclamation, _appName)
                        _exceptionMessage = ""
                        Exit Sub
                    End If

                Case databaseType.Oracle
                    If IsNothing(_oracleConnection) Then
                        Wizard1.PreviousPage()
                        MyMsgBox(_exceptionMessage, MsgBoxStyle.Exclamation, _appName)
                        _exceptionMessage = ""
                        Exit Sub
                    End If

                ' With no database type chosen the wizard steps back silently. Access has no case
                ' here, so it passes through without a connection check.
                Case databaseType.None
                    Wizard1.PreviousPage()
                    Exit Sub

            End Select

            'OS GeoGazetteer PAF view name:
            CheckBoxCreatePremiumViewPAF.Checked = My.Settings.CreatePremiumViewPAF
            ' Saved view names are passed through dbFormatObjectName before display, so the text
            ' box holds the formatted form that the regex checks below test.
            TextBoxPremiumViewNamePAF.Text = dbFormatObjectName(My.Settings.PremiumViewNamePAF)
            ' Each name box is editable only while its create-view box is ticked.
            TextBoxPremiumViewNamePAF.Enabled = CheckBoxCreatePremiumViewPAF.Checked

            'OS GeoGazetteer LPI view name:
            CheckBoxCreatePremiumViewLPI.Checked = My.Settings.CreatePremiumViewLPI
            TextBoxPremiumViewNameLPI.Text = dbFormatObjectName(My.Settings.PremiumViewNameLPI)
            TextBoxPremiumViewNameLPI.Enabled = CheckBoxCreatePremiumViewLPI.Checked

            'Create Premium interface table:
            CheckBoxCreatePremiumInterfaceTable.Checked = My.Settings.CreateInterfaceTable
            ButtonCreatePremiumInterfaceTableOptions.Enabled = CheckBoxCreatePremiumInterfaceTable.Checked

            'Premium interface table name prefix
            _turnOffCheck = True
            ' _turnOffCheck is True only while the prefix text and its checkbox are assigned, so
            ' code that reads it during their change events sees it set.
            TextBoxTablePrefix.Text = dbFormatObjectName(My.Settings.PrefixText)
            CheckBoxTablePrefix.Checked = My.Settings.PrefixPremiumTableNames
            _turnOffCheck = False

            'set the names of the Premium table names:
            setAddressBasePremiumTableNames()

            ' A view name must be one or more letters, digits or underscores with nothing else;
            ' "my view" fails because of the space. An empty name also fails and blocks Next but
            ' shows no message. Nothing here sets AllowNext back to True.
            If CheckBoxCreatePremiumViewPAF.Checked And Not Regex.IsMatch(TextBoxPremiumViewNamePAF.Text, "^\w+$") Then
                If TextBoxPremiumViewNamePAF.Text <> "" Then MyMsgBox("View name is not valid", MsgBoxStyle.Exclamation, _appName)
                WizardPagePremiumSchema.AllowNext = False
            End If

            If CheckBoxCreatePremiumViewLPI.Checked And Not Regex.IsMatch(TextBoxPremiumViewNameLPI.Text, "^\w+$") Then
                If TextBoxPremiumViewNameLPI.Text <> "" Then MyMsgBox("View name is not valid", MsgBoxStyle.Exclamation, _appName)
                WizardPagePremiumSchema.AllowNext = False
            End If

            'Truncate Premium interface tables:
            CheckBoxTruncatePremium.Checked = My.Settings.TruncatePremium

        Else

            'run from command line:

            If _cla.FindMatchSupplied("gazetteerView") > -1 Then
                ' In command-line mode the mere presence of an argument ticks the matching option.
                ' The name is then read into the text box and formatted like the interactive path.
                CheckBoxCreatePremiumViewPAF.Checked = True
                populateFromCla("gazetteerView", TextBoxPremiumViewNamePAF.Text, "")
                TextBoxPremiumViewNamePAF.Text = dbFormatObjectName(TextBoxPremiumViewNamePAF.Text)
            Else
                CheckBoxCreatePremiumViewPAF.Checked = False
            End If

            If _cla.FindMatchSupplied("lpiGazetteerView") > -1 Then
                CheckBoxCreatePremiumViewLPI.Checked = True
                populateFromCla("lpiGazetteerView", TextBoxPremiumViewNameLPI.Text, "")
                TextBoxPremiumViewNameLPI.Text = dbFormatObjectName(TextBoxPremiumViewNameLPI.Text)
            Else
                CheckBoxCreatePremiumViewLPI.Checked = False
            End If

            If _cla.FindMatchSupplied("interfaceTable") > -1 Then
                CheckBoxCreatePremiumInterfaceTable.Checked = True
            Else
                CheckBoxCreatePremiumInterfaceTable.Checked = False
            End If


            'prefix the Premium add-on interface tables with this text:
            _turnOffCheck = True
            ' The prefix option is on exactly when a "prefix" argument is present; the text is
            ' read and formatted only in that case.
            CheckBoxTablePrefix.Checked = _cla.FindMatchSupplied("prefix") > -1
            If CheckBoxTablePrefix.Checked Then
                populateFromCla("prefix", TextBoxTablePrefix.Text, "")
                TextBoxTablePrefix.Text = dbFormatObjectName(TextBoxTablePrefix.Text)
            End If
            _turnOffCheck = False

            'set the names of the Premium table names:
            setAddressBasePremiumTableNames()

            If CheckBoxCreatePremiumViewPAF.Checked And Not Regex.IsMatch(TextBoxPremiumViewNamePAF.Text, "^\w+$") Then
                ' In command-line mode a non-empty invalid view name shows a message and then ends
                ' the whole process with End. An empty name passes through with no check.
                If TextBoxPremiumViewNamePAF.Text <> "" Then
                    MyMsgBox("PAF gazetteer view name is not valid", MsgBoxStyle.Exclamation, _appName)
                    End
                End If
            End If

            If CheckBoxCreatePremiumViewLPI.Checked And Not Regex.IsMatch(TextBoxPremiumViewNameLPI.Text, "^\w+$") Then
                If TextBoxPremiumViewNameLPI.Text <> "" Then
                    MyMsgBox("LPI gazetteer view name is not valid", MsgBoxStyle.Exclamation, _appName)
                    End
                End If
            End If

            ' Truncation and index dropping are likewise switched on only by the presence of their
            ' arguments.
            If _cla.FindMatchSupplied("truncate") > -1 Then
                CheckBoxTruncatePremium.Checked = True            'truncate Premium tables
            Else
                CheckBoxTruncatePremium.Checked = False
            End If

            If _cla.FindMatchSupplied("dropIndexes") > -1 Then
                CheckBoxRecreateIndexesPremium.Checked = True            'drop indexes
            Else
                CheckBoxRecreateIndexesPremium.Checked = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Refreshes _tablesInSchema for the current engine, then counts how many non-interface tables
    ''' from _addressBaseTables it contains. Names are compared case-insensitively, while the
    ''' "interface" suffix test is case-sensitive. Example: 5 tables, 1 ending in "interface", gives
    ''' tableCount 4; finding 4 returns -1, 0 returns 0 and 2 returns 1. With no non-interface
    ''' tables both counts are 0, and -1 is returned.
    ''' </summary>
    Private Function allPremiumTablesExist() As Integer

        'return values: -1 all tables exist, 1 some tables exist and not all, 0 no tables exist

        Select Case _databaseType
            Case databaseType.Access
                ' For a new Access file the list is not refreshed, so _tablesInSchema keeps
                ' whatever it held before.
                If Not _fileDatabaseNew Then
                    'existing Access database
                    GetListOfAccessTables(_tablesInSchema)
                End If
            Case databaseType.Postgis
                GetListOfPostgisTables(_tablesInSchema, False)
            Case databaseType.SqlServer, databaseType.SqlServer2005
                GetListOfSqlServerTables(_tablesInSchema, False)
            Case databaseType.Oracle
                GetListOfOracleTables(_tablesInSchema, False)
            Case Else
                MyMsgBox("Database support not implemented in allPremiumTablesExist()", MsgBoxStyle.Critical, _appName)
        End Select

        Dim count As Integer = 0 'number of Premium tables in the database
        For Each table In _addressBaseTables
            For Each searchTerm In _tablesInSchema 'tables in the schema
                'add-on interface tables not yet created, interface tables have names not related to the Premium tables:
                If Not table.name.EndsWith("interface") Then
                    If table.name.ToLower = searchTerm.ToLower Then
                        count += 1
                        ' Leaving the inner loop after the first match stops a repeated name in
                        ' _tablesInSchema from counting one table twice.
                        Exit For
                    End If
                End If
            Next
        Next

        'count number of AddressBase Premium tables, but not including std interface tables:
        Dim tableCount = _addressBaseTables.Count
        For Each table In _addressBaseTables
            If table.name.EndsWith("interface") Then
                tableCount = tableCount - 1
            End If
        Next

        If tableCount = count Then
            Return -1 'all tables exist
        Else
            If count = 0 Then
                Return 0 'no tables exist
            Else
                Return 1 'some tables exist
            End If
        End If

    End Function

    ''' <summary>
    ''' Tries to drop every table in _addressBaseTables, including interface tables, and skips any
    ''' that fail or do not exist. Each engine gets its own name handling: Access upper case,
    ''' PostGIS lower case, SQL Server bracketed formatted names and Oracle formatted names.
    ''' </summary>
    Private Sub DropPremiumTables()

        For Each table In _addressBaseTables
            Select Case _databaseType
                Case databaseType.Access
                    Dim command As String = "DROP TABLE " & table.name.ToUpper
                    Try
                        Using conn As New OleDb.OleDbConnection
                            conn.ConnectionString = _connectionString
                            conn.Open()
                            Using cmd As New OleDb.OleDbCommand With {
                                .Connection = conn,
                                .CommandText = command
                            }
                                cmd.ExecuteNonQuery()
                                _log.WriteWithTime(table.name.ToLower & " dropped")
                            End Using
                        End Using
                    Catch ex As Exception
                        'do nothing
                    End Try
                Case databaseType.Postgis
                    ' CASCADE makes PostgreSQL also drop objects that depend on the table, such as
                    ' views built over it, instead of refusing the drop.
                    Dim command As String = "DROP TABLE " & table.name.ToLower & " CASCADE"
                    'connect to the geodatabase if not already connected:
                    If _postgisConnection.State <> ConnectionState.Open Then
                        _postgisConnection.Open()
                    End If

                    'setup the command:
                    Dim cmd As New NpgsqlCommand
                    cmd.Connection = _postgisConnection
                    cmd.CommandTimeout = 0 'no timeout

                    'run the command:
                    Try
                        cmd.CommandText = command
                        cmd.ExecuteNonQuery()
                        _log.WriteWithTime(table.name.ToLower & " dropped")
                    Catch ex As Exception
                        'do nothing
                    End Try
                    ' The command is disposed after the Try on both server branches, so it is
                    ' released whether the drop worked or threw.
                    cmd.Dispose()

                    'close the connection:
                    _postgisConnection.Close()
                Case databaseType.SqlServer, databaseType.SqlServer2005
                    Dim command As String = "DROP TABLE [" & dbFormatObjectName(table.name) & "]"
                    'connect to the geodatabase if not already connected:
                    If _sqlConnection.State <> ConnectionState.Open Then
                        _sqlConnection.Open()
                    End If

                    'setup the command:
                    Dim cmd As New SqlCommand
                    cmd.Connection = _sqlConnection
                    cmd.CommandTimeout = 0 'no timeout

                    'run the command:
                    Try
                        cmd.CommandText = command
                        cmd.ExecuteNonQuery()
                        _log.WriteWithTime(table.name.ToLower & " dropped")
                    Catch ex As Exception
                        'do nothing
                    End Try
                    cmd.Dispose()

                    'close the connection:
                    _sqlConnection.Close()

                Case databaseType.Oracle
                    Dim command As String = "DROP TABLE " & dbFormatObjectName(table.name)
                    ' Oracle goes through ExecuteSql, and the drop is logged only when that call
                    ' returns True.
                    If ExecuteSql(command, False, 0) Then
                        _log.WriteWithTime(dbFormatObjectName(table.name) & " dropped")
                    End If
                Case Else
                    ' An unsupported type shows this box once per table in the list.
                    MyMsgBox("Database support not implemented in DropPremiumTables()", MsgBoxStyle.Critical, _appName)
            End Select

        Next

    End Sub

End Class
