Imports System.Data.OleDb
Imports System.Text
Imports System.Environment
Imports Talbenor.AddressLoader.Enums
Imports Npgsql
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Types
Imports Ionic.Zip
Imports Oracle.ManagedDataAccess.Client

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

#Region "Wizard Page Postgis Login"


    Private Sub WizardPagePostgisLogin_BeforeMoveNext(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPagePostgisLogin.Commit
        ' This event fires when NEXT is selected on the postgis login page
        'The next page checks the contents of the columns_info.txt file, so execute the following before we move to that page
        '   Set the selected database type
        '   Build the connection string and make the connection
        '   Save the values we use in this page, in a location that persists between uses of the loader application

        If _gvRunFromCommandLine Then GoTo ConnectionStringDefinition

        ' get the commit size - 0 means no transactions, -1 or "whole file" means commit at end of file
        Dim commitSize As Boolean = True
        ' Defaults to -1, the "whole file" value, and is overwritten below by whatever the combo
        ' box text resolves to.
        Dim PostGisTransactionSize As Integer = -1
        Try
            ' The implicit string-to-Integer conversion throws on non-numeric text, which sends
            ' the named options into the Catch block. A typed negative number lands here and is
            ' rejected, so -1 can only be reached through the "WHOLE FILE" text.
            PostGisTransactionSize = ComboBoxPostGisTransactionSize.Text
            If PostGisTransactionSize < 0 Then
                commitSize = False
            End If
        Catch ex As Exception
            ' Only these two phrases are accepted as text (upper-cased, so case does not matter):
            ' "NO TRANSACTIONS" maps to 0 and "WHOLE FILE" to -1. Any other text is rejected.
            If ComboBoxPostGisTransactionSize.Text.ToUpper = "NO TRANSACTIONS" Then
                PostGisTransactionSize = 0
            ElseIf ComboBoxPostGisTransactionSize.Text.ToUpper = "WHOLE FILE" Then
                PostGisTransactionSize = -1
            Else
                commitSize = False
            End If
        End Try

        ' An accepted size is kept for the load and persisted. A rejected one shows the panel as a
        ' prompt and cancels the move, but the settings and connection steps below still run.
        If commitSize Then
            _transactionSize = PostGisTransactionSize
            PanelPostGisTransactionSize.Visible = False
            My.Settings.PostGisTransactionSize = PostGisTransactionSize
            My.Settings.Save()
        Else
            PanelPostGisTransactionSize.Visible = True
            e.Cancel = True
        End If

        ' get connection
        Dim enc As New Encryption
        My.Settings.PostgisDatabase = TextBoxPostgisDatabase.Text
        My.Settings.PostgisHost = TextBoxPostgisHost.Text
        My.Settings.PostgisPort = TextBoxPostgisPort.Text
        My.Settings.PostgisUsername = TextBoxPostgisUsername.Text
        ' The password is only persisted encrypted with _cryptoKey. Unticking the box clears any
        ' previously stored password.
        If CheckBoxPostgisSavePassword.Checked Then
            My.Settings.PostgisSavePassword = True
            My.Settings.PostgisPassword = enc.EncryptToBase64String(TextBoxPostgisPassword.Text, _cryptoKey)
        Else
            My.Settings.PostgisSavePassword = False
            My.Settings.PostgisPassword = ""
        End If
        My.Settings.Save()

' In command-line mode the transaction size and settings steps are skipped, so _transactionSize
' and My.Settings keep their existing values.
ConnectionStringDefinition:
        _connectionString = "Server=" & TextBoxPostgisHost.Text & ";" &
                                    "Port=" & TextBoxPostgisPort.Text & ";" &
                                    "User Id=" & quoteConnValue(TextBoxPostgisUsername.Text) & ";" &
                                    "Password=" & quoteConnValue(TextBoxPostgisPassword.Text) & ";" &
                                    "Database=" & TextBoxPostgisDatabase.Text & ";"
        Try
            'Try to make the connection
            _postgisConnection = New NpgsqlConnection(_connectionString)
            ' The connection is opened only to prove the details work and is closed straight away.
            ' Later queries reopen it on demand.
            If _postgisConnection.State <> ConnectionState.Open Then
                _postgisConnection.Open()
            End If
            _postgisConnection.Close()
            ' _databaseType is only set to Postgis after a successful open.
            _databaseType = databaseType.Postgis

        Catch ex As Exception
            ' Unattended runs stop the process here with _exitCode instead of returning to the
            ' page.
            If _gvRunFromCommandLine Then
                MyMsgBox($"Connection error: {ex.Message}", vbExclamation, "")
                Environment.Exit(_exitCode)
            End If
            ' In GUI mode the message is held for the next page. Its Initialize handler sees the
            ' Nothing connection, steps back and shows this text.
            _exceptionMessage = "Connection error:" & vbCrLf & ex.Message
            _postgisConnection = Nothing
            _connectionString = ""

        End Try

    End Sub

#End Region

#Region "Wizard Page SelectSpatialTable"

#Region "Support functions"
    Private Sub WizardPageSelectSpatialTable_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardPageSelectSpatialTable.Initialize
        ' This event fires before this page is displayed during a FORWARD move through the wizard

        'To select the table to load


        ' if the columns_info file is not correct, get out now
        Dim skipThis As Boolean = False

        'Initialise controls to their starting values
        WizardPageSelectSpatialTable.AllowNext = False
        CheckBoxFullTextIndex.Visible = False
        Wizard1.CancelButtonText = "Cancel"

        ' If a database type is chosen and the columns info file does not read, the whole page
        ' setup is skipped and AllowNext stays False, so the user cannot move on.
        If _databaseType <> databaseType.None AndAlso Not readColumnsInfoFile(_addressdata, _addressBaseTables, Nothing) Then skipThis = True

        If Not skipThis Then
            ComboBoxSpatialTables.Items.Clear()

            '****************************************************************
            ' Get the names of the tables that currently exist in the selected
            ' database and populate the dropdown list
            If _databaseType = databaseType.Access Then
                ' Check if the database file already exists (so that a database load to Access is to an existing database)
                '   Get the list of tables that exist in the database
                '   If the file_database_new flag is set, then we are adding to an existing database and the table names are already in the list
                '   If not, we are connecting to an existing database and the table names need to be updated
                If Not _fileDatabaseNew Then
                    ' A newly created Access file has no tables to list. Only an existing file is
                    ' queried.
                    GetListOfAccessTables(_tablesInSchema)
                    For Each myTable As String In _tablesInSchema
                        ComboBoxSpatialTables.Items.Add(myTable)
                    Next
                End If

            ElseIf _databaseType = databaseType.Postgis Then
                'Check we connected to PostGis
                If IsNothing(_postgisConnection) Then
                    Wizard1.PreviousPage()
                    MyMsgBox(_exceptionMessage, vbExclamation, _appName)
                    _exceptionMessage = ""
                    Exit Sub
                End If
                ' Get the list of spatial tables that exist in the database
                '   In "-load" mode we can create new tables, so we can safely load to non-spatial tables
                '   In "-load" mode it might be due to upgrading the table to spatial after first creating them as non-spatial with the -D option
                GetListOfPostgisTables(_tablesInSchema, True)
                For Each myTable As String In _tablesInSchema
                    ComboBoxSpatialTables.Items.Add(myTable)
                Next

                CheckBoxFullTextIndex.Text = "Full text (TSVector) index will be created on the address field"
                CheckBoxFullTextIndex.Enabled = False
                CheckBoxFullTextIndex.Checked = True
                CheckBoxFullTextIndex.Visible = True
                'The option to set the address field to be the primary key is disabled for PostGIS.
                'We want a serial number as the primary key and have decided that "gid" is default choice.

            ElseIf _databaseType = databaseType.SqlServer Or _databaseType = databaseType.SqlServer2005 Then
                'Check we connected to SqlServer
                If IsNothing(_sqlConnection) Then
                    Wizard1.PreviousPage()
                    MyMsgBox(_exceptionMessage, vbExclamation, _appName)
                    _exceptionMessage = ""
                    Exit Sub
                End If
                ' Get the list of spatial tables that already exist in the database
                '   In "-load" mode MS2005 cannot load spatially to non-spatial tables
                '   In "-load" mode it might be due to upgrading the table to spatial after first creating them as non-spatial with the -D option (MS2008)
                GetListOfSqlServerTables(_tablesInSchema, (_databaseType = databaseType.SqlServer)) ' if 2005 then mustbeSpatial is false
                For Each myTable As String In _tablesInSchema
                    ComboBoxSpatialTables.Items.Add(myTable)
                Next
                CheckBoxFullTextIndex.Text = "Create full text index"
                CheckBoxFullTextIndex.Visible = True

            ElseIf _databaseType = databaseType.Oracle Then
                'Check we connected to Oracle
                If IsNothing(_oracleConnection) Then
                    Wizard1.PreviousPage()
                    MyMsgBox(_exceptionMessage, vbExclamation, _appName)
                    _exceptionMessage = ""
                    Exit Sub
                End If
                ' In "-load" mode we can create new tables, so we can safely load to non-spatial tables
                ' In "-load" mode it might be due to upgrading the table to spatial after first creating them as non-spatial with the -D option
                GetListOfOracleTables(_tablesInSchema, True)
                For Each myTable As String In _tablesInSchema
                    ComboBoxSpatialTables.Items.Add(myTable)
                Next

            ElseIf _databaseType = databaseType.None Then
                ' With no database type chosen, an unattended run cannot recover and exits. In GUI
                ' mode the wizard just steps back.
                If _gvRunFromCommandLine Then

                    MyMsgBox("Database type not selected on entering WizardPageSelectSpatialTable", vbExclamation, "")
                    Environment.Exit(_exitCode)
                Else
                    Wizard1.PreviousPage()
                    Exit Sub
                End If
            End If

            '****************************************************************

            If _gvRunFromCommandLine Then
                ' Do not allow the WizardPageSelectSpatialTable to change
                WizardPageSelectSpatialTable.AllowBack = False
                ' Get the target table name, which may have been specified by a command line parameter
                ' In GUI mode the user is instructed to choose from a drop down list when mapping the input file column names
                ' In command line mode the input column names are overwritten automatically
                Dim argIndex As Integer = _cla.FindMatchSupplied("table")
                If argIndex > -1 Then
                    Dim tmpTableName As String = _cla.Arguments(argIndex).SuppliedValue
                    If Not String.IsNullOrWhiteSpace(tmpTableName) Then
                        If tmpTableName.Contains(" ") = False Then
                            ComboBoxSpatialTables.Text = dbFormatObjectName(tmpTableName)
                            ComboBoxSpatialTables.Enabled = False
                        Else
                            MyMsgBox("-table name cannot contain spaces", vbExclamation, "")
                            Environment.Exit(_exitCode)
                        End If
                    Else
                        MyMsgBox("-table name is not valid", vbExclamation, "")
                        Environment.Exit(_exitCode)
                    End If
                Else
                    MyMsgBox("-table has not been specified", vbExclamation, "")
                    Environment.Exit(_exitCode)
                End If
            Else
                ' Default database table name prior to user selection/overwrite from dropdown list
                If _addressdata = addressBase.standard Or _addressdata = addressBase.standard_v2 Then
                    ComboBoxSpatialTables.Text = dbFormatObjectName("ADDRESSBASE")
                ElseIf _addressdata = addressBase.plus Or _addressdata = addressBase.plus_v2 Then
                    ComboBoxSpatialTables.Text = dbFormatObjectName("ADDRESSBASEPLUS")
                End If
            End If

            If _databaseType = databaseType.Access Then
                ' No truncate option available
                CheckBoxTruncate.Visible = False
                CheckBoxTruncate.Checked = False
            Else
                ' Loading to a server
                ' initialise truncate widget state according to CLA or My.Settings
                If _gvRunFromCommandLine Then
                    ' Unattended runs truncate only when -truncate is present. No saved setting is
                    ' used.
                    CheckBoxTruncate.Checked = (_cla.FindMatchSupplied("truncate") > -1)
                Else
                    ' Truncate is only offered when the typed name matches an existing table in
                    ' the list.
                    CheckBoxTruncate.Visible = ComboBoxSpatialTables.Items.Contains(ComboBoxSpatialTables.Text)
                    CheckBoxTruncate.Checked = My.Settings.Truncate
                End If
            End If

            If ComboBoxSpatialTables.Text <> "" Then
                WizardPageSelectSpatialTable.AllowNext = True
            End If


            ' set the option of loading to an in-built view
            ' set the default view name according to My.Settings

            TextBoxGazetteerViewName.Visible = True
            CheckBoxGazetteerView.Visible = True
            If _gvRunFromCommandLine Then
                ' -gazetteerView is optional. If given without a value the run exits, and the view
                ' name box is locked to the supplied name.
                Dim argIndex As Integer = _cla.FindMatchSupplied("gazetteerView")
                If argIndex > -1 Then
                    Dim tmpViewName As String = _cla.Arguments(argIndex).SuppliedValue
                    If Not String.IsNullOrWhiteSpace(tmpViewName) Then
                        TextBoxGazetteerViewName.Text = dbFormatObjectName(tmpViewName)
                        CheckBoxGazetteerView.Checked = True
                        TextBoxGazetteerViewName.Enabled = False
                    Else
                        MyMsgBox("-gazetteerView does not specify the view name", vbExclamation, "")
                        Environment.Exit(_exitCode)
                    End If
                End If

            Else
                Select Case _addressdata
                    Case addressBase.standard, addressBase.standard_v2
                        TextBoxGazetteerViewName.Text = dbFormatObjectName(My.Settings.ViewName)
                        CheckBoxGazetteerView.Checked = My.Settings.CreateView
                        TextBoxGazetteerViewName.Enabled = CheckBoxGazetteerView.Checked
                    Case addressBase.plus, addressBase.plus_v2
                        TextBoxGazetteerViewName.Text = dbFormatObjectName(My.Settings.PlusViewName)
                        CheckBoxGazetteerView.Checked = My.Settings.CreatePlusView
                        TextBoxGazetteerViewName.Enabled = CheckBoxGazetteerView.Checked
                    ' Formats other than standard and plus have no built-in view, so the option is
                    ' hidden.
                    Case Else
                        TextBoxGazetteerViewName.Visible = False
                        CheckBoxGazetteerView.Visible = False
                End Select
            End If

            ' Unattended runs advance without user input once the page is filled.
            If _gvRunFromCommandLine Then Wizard1.NextPage()
        End If

    End Sub

    Private Sub GetListOfPostgisTables(ByVal tableList As List(Of String), ByVal SpatialOnly As Boolean)

        'SpatialOnly is set to FALSE if we are not loading to a spatial table
        'SpatialOnly is set to TRUE if we are loading to a spatial table

        'Return the list of table names in the currently selected spatial schema

        tableList.Clear()
        ' Each list query opens the shared connection if needed and closes it afterwards, so
        ' callers always get it back closed. A query error shows a message and leaves whatever
        ' rows were read in the list.
        If _postgisConnection.State <> ConnectionState.Open Then _postgisConnection.Open()

        ' The !~ regex drops names starting with pg_ or sql_, and relkind 'r' keeps ordinary
        ' tables only. The match against geometry_columns is by bare table name, with no schema.
        Dim sql As String = "SELECT relname FROM pg_class WHERE relname !~ '^(pg_|sql_)' AND relkind = 'r' AND relname IN (SELECT f_table_name FROM geometry_columns) ORDER BY relname"
        If Not SpatialOnly Then sql = "SELECT relname FROM pg_class WHERE relname !~ '^(pg_|sql_)' AND relkind = 'r'  ORDER BY relname"
        Dim postgisCommand As New NpgsqlCommand(sql, _postgisConnection)
        Dim rdr As NpgsqlDataReader
        Try
            rdr = postgisCommand.ExecuteReader

            Do While rdr.Read
                tableList.Add(rdr.GetString(0))
            Loop
        Catch ex As Exception
            MyMsgBox(ex.Message, vbInformation, _appName)
        End Try

        _postgisConnection.Close()

    End Sub

    Private Sub GetListOfAccessTables(ByVal tableList As List(Of String))

        ' Return the list of table names in the currently selected database
        tableList.Clear()
        Dim myConnection As New OleDbConnection()
        myConnection.ConnectionString = _connectionString

        'Open the database and get a list of tables - NOTE: Check also for .accdb. This is for users who run a lower version of MS Access
        Try
            myConnection.Open()
        Catch ex As Exception
            ' Try .mdb if this fails
            Try
                ' If the ACE provider fails, the provider name in _connectionString is rewritten
                ' to Jet and kept. Every later Access call then starts with Jet.
                _connectionString = _connectionString.Replace("Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0")
                myConnection.ConnectionString = _connectionString
                myConnection.Open()
            Catch ex1 As Exception
                MyMsgBox("Unable to open Access database" & vbCrLf & ex1.Message, vbCritical, _appName)
                Exit Sub
            End Try

        End Try

        ' OleDb schema restrictions are positional: catalog, schema, table name, table type. Index
        ' 3 set to "Table" leaves out views and system tables.
        Dim restrictions(3) As String
        restrictions(3) = "Table"
        Dim dt As DataTable
        dt = myConnection.GetSchema("Tables", restrictions)

        For i As Integer = 0 To dt.Rows.Count - 1
            ' Column 2 of the Tables schema row is TABLE_NAME. Names starting with "~" are
            ' skipped, and names are upper-cased so they compare with the upper-cased names used
            ' elsewhere.
            Dim table As String = dt.Rows(i)(2).ToString
            If table.StartsWith("~") Then Continue For
            tableList.Add(table.ToUpper)
        Next
        myConnection.Close()
        myConnection.Dispose()
    End Sub

    ''' <summary>
    ''' Returns "" when the database cannot be opened, when no index covers the column, or when
    ''' reading the Indexes schema throws. The first matching row wins.
    ''' </summary>
    Private Function getColumnIndexNameAccess(ByVal tableName As String, ByVal columnName As String) As String

        'Return the name of the index on the given column of the given table

        Dim myConnection As New OleDbConnection()
        myConnection.ConnectionString = _connectionString

        ' Connect to the database
        Try
            myConnection.Open()
        Catch ex As Exception
            ' Try .mdb if this fails
            Try
                _connectionString = _connectionString.Replace("Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0")
                myConnection.ConnectionString = _connectionString
                myConnection.Open()
            Catch ex1 As Exception
                MyMsgBox("Unable to open Access database" & vbCrLf & ex1.Message, vbCritical, _appName)
                Return ""
            End Try

        End Try

        ' Need to determine if index of same name already exists
        '   Get the index name from the columns.indexes collection
        ' NB, in an MS Access database you cannot have an index of the same name on different tables
        Dim indexName As String = ""
        Try
            Dim indexes = myConnection.GetSchema("Indexes")

            For i As Integer = 0 To indexes.Rows.Count - 1
                If indexes.Rows(i)("TABLE_NAME").ToString.ToUpper = tableName.ToUpper AndAlso indexes.Rows(i)("COLUMN_NAME").ToString.ToUpper = columnName.ToUpper Then
                    indexName = indexes.Rows(i)("INDEX_NAME").ToString.ToUpper
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

        myConnection.Close()
        myConnection.Dispose()

        Return indexName

    End Function

    ''' <summary>
    ''' Only Access produces a statement. Every other database type returns "", and callers treat ""
    ''' as nothing to drop.
    ''' </summary>
    Private Function makeDropIndexSql(ByVal tableName As String, ByVal columnName As String) As String

        ' Can be called
        '   when to make a drop column SQL batch immediately before a re-import 
        '   when a drop column SQL batch is desired, regardless 

        ' need a sql string of the following format to drop an index
        ' DROP INDEX <Table.Index-name>
        ' DROP INDEX [ IF EXISTS ] index_name ON <table name Purely optional parameter. 

        Dim sQlDrop As String = ""

        ' get the name of the sequence or index
        Select Case _databaseType
            Case databaseType.Access
                Dim indexName As String = getColumnIndexNameAccess(tableName, columnName)

                If indexName <> "" Then

                    'DROP INDEX <index_name> ON <table_name>

                    sQlDrop = "DROP INDEX " & indexName & " ON " & tableName

                End If

        End Select

        Return sQlDrop

    End Function

    Private Sub GetListOfOracleTables(ByVal tableList As List(Of String), ByVal SpatialOnly As Boolean)

        'SpatialOnly is set to FALSE if we are not loading to a spatial table
        'SpatialOnly is set to TRUE if we are loading to a spatial table

        ' Return the list of table names in the currently selected spatial schema

        tableList.Clear()
        If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()

        ' Spatial tables are those present in both USER_SDO_GEOM_METADATA and USER_TABLES. The
        ' non-spatial query leaves out names ending in "$".
        Dim sql As String = "SELECT S.TABLE_NAME FROM USER_SDO_GEOM_METADATA S, USER_TABLES R WHERE S.TABLE_NAME=R.TABLE_NAME ORDER BY S.TABLE_NAME ASC"
        If Not SpatialOnly Then sql = "select table_name from user_tables where table_name not like '%$' order by table_name"
        Dim OraCommand As New OracleCommand(sql, _oracleConnection)
        Dim rdr As OracleDataReader

        Try

            rdr = OraCommand.ExecuteReader

            Do While rdr.Read
                tableList.Add(rdr.GetString(0))
            Loop
        Catch ex As Exception
            MyMsgBox(ex.Message, vbInformation, _appName)
        End Try

        ' The reader is not closed before the connection is, so this relies on the connection
        ' close to end it.
        _oracleConnection.Close()

    End Sub

    Private Function GetListOfAccessTableColumns(ByVal tableName As String) As List(Of String)

        ' Return the list of column names in the given Access table
        Dim columnList As New List(Of String)
        Dim myConnection As New OleDbConnection()
        myConnection.ConnectionString = _connectionString
        Dim dt As DataTable

        Try
            myConnection.Open()
        Catch ex As Exception
            ' Try .mdb if this fails
            Try
                _connectionString = _connectionString.Replace("Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0")
                myConnection.ConnectionString = _connectionString
                myConnection.Open()
            Catch ex1 As Exception
                MyMsgBox("Unable to open Access database" & vbCrLf & ex1.Message, vbCritical, _appName)
                Return columnList
            End Try

        End Try

        dt = myConnection.GetSchema("Columns")

        For i As Integer = 0 To dt.Rows.Count - 1
            If UCase(dt.Rows(i)("TABLE_NAME")) = tableName.ToUpper Then
                Dim columnName As String = CStr(dt.Rows(i)("COLUMN_NAME"))
                columnList.Add(columnName)
            End If
        Next
        myConnection.Close()
        myConnection.Dispose()

        Return columnList

    End Function

    Private Function GetListOfOracleTableColumns(ByVal tableName As String) As List(Of String)

        ' Return the list of column names in the given Oracle table
        Dim columnList As New List(Of String)

        If _oracleConnection.State <> ConnectionState.Open Then _oracleConnection.Open()

        ' Columns are looked up for the login user's schema. Owner is upper-cased to match how
        ' Oracle stores unquoted names.
        Dim sql As String = "select column_name, data_type, data_precision, data_scale, char_length from all_tab_columns where  owner=:owner and table_name=:tableName"
        Dim OraCommand As New OracleCommand(sql, _oracleConnection)
        ' The parameters are named, so BindByName must be True. Otherwise ODP.NET binds by
        ' position.
        OraCommand.BindByName = True
        OraCommand.Parameters.Add(New OracleParameter("owner", TextBoxOracleUser.Text.ToUpper))
        OraCommand.Parameters.Add(New OracleParameter("tableName", dbFormatObjectName(tableName)))
        Dim rdr As OracleDataReader = Nothing
        Try
            rdr = OraCommand.ExecuteReader

            Do While rdr.Read
                Dim columnName As String = rdr.GetString(0)
                Dim dataType As String = rdr.GetString(1)
                columnList.Add(columnName)
            Loop
        Finally
            If rdr IsNot Nothing Then rdr.Close()

            _oracleConnection.Close()
        End Try

        Return columnList

    End Function

    Private Function GetListOfPostgisTableColumns(ByVal tableName As String) As List(Of String)

        ' Return the list of column names in the given PostGIS table
        Dim columnList As New List(Of String)

        ' The table is matched by relname alone, in any schema. attnum > 0 leaves out system
        ' columns such as ctid, and column names are upper-cased for comparison.
        Dim sql As String = "SELECT a.attname, t.typname, pg_catalog.format_type(a.atttypid, a.atttypmod)  FROM pg_class c, pg_attribute a, pg_type t WHERE c.relname = @tableName AND a.attnum > 0 AND a.attrelid = c.oid AND a.atttypid = t.oid"

        If _postgisConnection.State <> ConnectionState.Open Then _postgisConnection.Open()

        Dim postgisCommand As New NpgsqlCommand(sql, _postgisConnection)
        postgisCommand.Parameters.AddWithValue("tableName", dbFormatObjectName(tableName))
        Dim rdr As NpgsqlDataReader = postgisCommand.ExecuteReader

        Do While rdr.Read
            Dim columnName As String = rdr.GetString(0).ToUpper
            Dim typeName As String = rdr.GetString(1).ToLower
            Dim formatType As String = rdr.GetString(2).ToLower
            columnList.Add(columnName)
        Loop
        rdr.Close()

        _postgisConnection.Close()

        Return columnList

    End Function

    Private Function GetListOfSqlServerTableColumns(ByVal tableName As String) As List(Of String)

        ' Return the list of column names in the given SQL Server table
        Dim columnList As New List(Of String)

        ' INFORMATION_SCHEMA matches on TABLE_NAME only, so a table of the same name in another
        ' schema also contributes columns.
        Dim sql As String = "SELECT COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@tableName ORDER BY COLUMN_NAME"

        If _sqlConnection.State <> ConnectionState.Open Then _sqlConnection.Open()

        Dim sqlCmd As New SqlCommand(sql, _sqlConnection)
        sqlCmd.Parameters.AddWithValue("@tableName", dbFormatObjectName(tableName))
        Dim rdr As SqlDataReader = sqlCmd.ExecuteReader

        Do While rdr.Read
            Dim columnName As String = rdr.GetString(0)
            Dim dataType As String = rdr.GetString(1)
            columnList.Add(columnName)
        Loop

        _sqlConnection.Close()

        Return columnList

    End Function

#End Region

#Region "Events and base methods"

    Private Sub ComboBoxSpatialTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxSpatialTables.SelectedIndexChanged
        ' This event is triggered when the user selects from the drop down box or if the ComboBox text is set programatically 
        ' Simply clicking in the combo box and then clicking off (or tabbing off) does not  trigger the event.



        ' If the ComboBox that defines the table to load to is set with a value from the list of existing tables, show the "append" label text

        If ComboBoxSpatialTables.SelectedIndex = -1 Then
            LabelTableNewOrExists.Visible = False
            Exit Sub
        End If

        LabelTableNewOrExists.Text = "(Append to existing table)"

        LabelTableNewOrExists.Visible = True

    End Sub

    Private Sub ComboBoxSpatialTables_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxSpatialTables.TextChanged
        ' This event is triggered when the user types in the name of the table to create or if the combobox content is changed programatically.
        '
        ' Set the context appropriately

        If ComboBoxSpatialTables.Text = "" Then
            LabelTableNewOrExists.Visible = False
            WizardPageSelectSpatialTable.AllowNext = False
        Else
            WizardPageSelectSpatialTable.AllowNext = True
            LabelTableNewOrExists.Visible = True
        End If

        ' Re-create indexes and truncate only apply to an existing table. Truncate is then hidden
        ' again for Access, where it is never offered.
        Dim tableExists As Boolean = textInComboboxList(ComboBoxSpatialTables.Text, ComboBoxSpatialTables)
        CheckBoxRecreateIndexes.Visible = tableExists
        CheckBoxTruncate.Visible = CheckBoxRecreateIndexes.Visible

        ' Do not allow truncate for local Access database
        If _databaseType = databaseType.Access Then CheckBoxTruncate.Visible = False

        If tableExists Then
            ' TextBoxGazetteerViewName.Text will be set to default in WizardPageSelectSpatialTable_BeforeDisplay() 
            LabelTableNewOrExists.Text = "(Append to existing table)"

        Else
            LabelTableNewOrExists.Text = "(Create new table)"

        End If

    End Sub

#End Region

#End Region

#Region "Wizard Page Merge-Append-Import files"

    Private Sub WizardPage2_BeforeMoveNext(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPage2.Commit
        ' This events fires when NEXT is selected on the file list page

        ' Capture the files that have been selected to load
        _selectedCsvFiles.Clear()

        For Each selectedCsv As String In CheckedListBoxCsvFiles.CheckedItems
            _selectedCsvFiles.Add(selectedCsv)
        Next

    End Sub

#End Region

#Region "Wizard Page Finish"

#Region "Support functions"

    Private Sub FinishPage1_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishPage1.Initialize

        'This method handles what must be done before reaching this page
        'This page should contain:
        '   The actions to be taken to reach this page
        '   The advice or information on what will take place on exiting this page


        ' What form is the data in?
        ' What form is the table in?
        ' Do the formats look consistent?

        ' If we then load to the table, we may need to
        ' Modify the table
        ' Modify the data
        setFinishText(True)


        LabelFinishPageInfoIcon.Image = My.Resources.warning
        LabelFinishPageInfoText.Text = _finishPageTransactionText
        PanelFinishPageInfo.Visible = False

        ' Both upgrade targets are reset each time the page is shown, so going back and changing
        ' the table or files never carries over an earlier decision. At most one of them is set
        ' below.
        _upgradeTableToFormat = addressBase.None
        _upgradeSqlToFormat = addressBase.None

        ' Test cases...
        ' ->Standard to standard v2
        '   _addressdata=addressBase.standard, _targetTableFormat=addressBase.standard_v2
        ' ->Standard v2 to standard
        '   _addressdata=addressBase.standard_v2, _targetTableFormat=addressBase.standard
        ' ->Plus to plus v2
        '   _addressdata=addressBase.plus, _targetTableFormat=addressBase.plus_v2
        ' ->Plus v2 to plus
        '   _addressdata=addressBase.plus_v2, _targetTableFormat=addressBase.plus
        ' ->Premium to premium v2
        '   _addressdata=addressBase.premium, _targetTableFormat=addressBase.premium_v2
        ' ->Premium v2 to premium
        '   _addressdata=addressBase.premium_v2, _targetTableFormat=addressBase.premium

        ' Reasons to Finish...
        ' standard-standard_v2
        ' standard_v2-standard
        ' plus-plus_v2 -> Upgrade data with sql, don't change table structure
        ' plus_v2-plus -> Upgrade database table without server-side commands
        ' premium-premium_v2  -> Upgrade data with sql, don't change table structure
        ' premium_v2-premium->  -> Upgrade database table without server-side commands

        If _targetTableFormat <> addressBase.None AndAlso _targetTableFormat <> _addressdata Then
            'Data and table formats do not match
            Dim matchingFormats As Boolean = False

            ' A table whose columns fit no known format blocks the load by disabling Next.
            If _targetTableFormat = addressBase.unrecognisedTable Then
                matchingFormats = False

            ElseIf _addressdata = addressBase.standard And _targetTableFormat = addressBase.standard_v2 Then
                matchingFormats = True
                _upgradeSqlToFormat = addressBase.standard_v2    'Alter the data to match the table

            ElseIf _addressdata = addressBase.standard_v2 And _targetTableFormat = addressBase.standard Then
                matchingFormats = True
                _upgradeTableToFormat = addressBase.standard_v2    'Alter the table to match the data

            ElseIf _addressdata = addressBase.plus And _targetTableFormat = addressBase.plus_v2 Then
                matchingFormats = True
                _upgradeSqlToFormat = addressBase.plus_v2    'Alter the data to match the table

            ElseIf _addressdata = addressBase.plus_v2 And _targetTableFormat = addressBase.plus Then
                matchingFormats = True
                _upgradeTableToFormat = addressBase.plus_v2    'Alter the table to match the data

            ElseIf _addressdata = addressBase.premium And _targetTableFormat = addressBase.premium_v2 Then
                matchingFormats = True
                _upgradeSqlToFormat = addressBase.premium_v2    'Alter the data to match the table

            ElseIf _addressdata = addressBase.premium_v2 And _targetTableFormat = addressBase.premium Then
                matchingFormats = True
                _upgradeTableToFormat = addressBase.premium_v2    'Alter the table to match the data

            End If

            If Not matchingFormats Then
                LabelFinishPageInfoText.Text = "Target table not suitable for this data"
                PanelFinishPageInfo.Visible = True
                FinishPage1.AllowNext = False
                ' An unattended run cannot pick another table, so it ends here with _exitCode.
                If _gvRunFromCommandLine Then
                    MyMsgBox(LabelFinishPageInfoText.Text, MsgBoxStyle.Exclamation, _appName)
                    Environment.Exit(_exitCode)
                End If

            Else
                'Data and table are compatible although the formats are different, so some changes must take place
                'The processing will differ depending on the data format, the table format, the processing mode, the database type

                If _upgradeTableToFormat <> addressBase.None Then
                    Dim sb As New StringBuilder
                    ' {2} is the line break, giving one line each for data format, table format
                    ' and the action.
                    sb.AppendFormat("Data format:  {0}{2}Table format: {1}{2}Database table will be modified for this data", definitiveFormatName(_addressdata), definitiveFormatName(_targetTableFormat), vbCrLf)
                    LabelFinishPageInfoText.Text = sb.ToString
                    LabelFinishPageInfoIcon.Image = My.Resources.info
                    PanelFinishPageInfo.Visible = True

                ElseIf _upgradeSqlToFormat <> addressBase.None Then

                    Dim sb As New StringBuilder
                    sb.AppendFormat("Data format:  {0}{2}Table format: {1}{2}Data will be mapped into table structure", definitiveFormatName(_addressdata), definitiveFormatName(_targetTableFormat), vbCrLf)
                    LabelFinishPageInfoText.Text = sb.ToString
                    LabelFinishPageInfoIcon.Image = My.Resources.info
                    PanelFinishPageInfo.Visible = True


                End If
            End If

        End If

        ' Unattended runs load straight away, and End then ends the process. The finish handler
        ' below never runs, so the screen position is not saved.
        If _gvRunFromCommandLine Then
            FinishPage1.AllowCancel = False
            FinishPage1.AllowBack = False
            FinishPage1.AllowNext = False
            doTheLoad()
            End
        End If

    End Sub


#End Region

#Region "Events and base methods"

    ''' <summary>
    ''' The screen position and settings are saved only after doTheLoad returns. Back and Next are
    ''' disabled first so the page cannot be left mid-load.
    ''' </summary>
    Private Sub Wizard1_Finish(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wizard1.Finished

        LabelFinishPageHelp.Text = ""
        FinishPage1.AllowBack = False
        FinishPage1.AllowNext = False

        doTheLoad()

        ' Store the screen position
        My.Settings.ScreenPosition = Me.Location
        My.Settings.Save()

        LabelFinishPageHelp.Text = "The wizard has completed"
        Wizard1.CancelButtonText = "Close"

    End Sub

#End Region

#End Region

End Class
