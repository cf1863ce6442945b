' Prepares and runs one address load: doTheLoad applies any pending table or SQL-column upgrades,
' calls loadData only if they succeeded, then closes the log and ends the process when run from
' the command line. setupTable gets the target ready. It either creates tables from the shared
' _addressBaseTables metadata through makeCreateTableSql, or checks that existing tables agree
' with the load on whether they have a tile column. Newly created spatial tables are entered in
' the database's geometry metadata by registerPostgisTable or registerOracleTable. setupTable
' resets and sets two flags, _tableCreatedInThisRun and _indexesToBeRebuilt, and returns False
' whenever the load should not go ahead. addTableColumnNamesToSb builds qualified, optionally
' aliased select-list entries for premium-view columns.
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Ionic.Zip
Imports Npgsql
Imports NpgsqlTypes
Imports System.Text
Imports Oracle.ManagedDataAccess.Client

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

#Region "Class Variables"

#End Region 'Class variables

    ''' <summary>
    ''' Runs one complete load: pending upgrades first, then the data load. A failed upgrade skips
    ''' loadData, but the log is still closed and a command-line run still exits with whatever
    ''' _exitCode currently holds.
    ''' </summary>
    Private Sub doTheLoad()
        ' Collects the outcome of both upgrade steps; either one failing is enough to block the
        ' data load.
        Dim loadOkay As Boolean = True

        logLoadDetails()

        ' An upgrade is pending when either target format differs from its default (Nothing); with
        ' neither set, the code goes straight to the load.
        If (Not _upgradeTableToFormat = Nothing) Or (Not _upgradeSqlToFormat = Nothing) Then
            ' The finish-page info panel is swapped for the log list so upgrade progress is
            ' visible; DoEvents lets the form repaint before the long-running upgrade starts.
            PanelFinishPageInfo.Visible = False
            ListBoxLog.Visible = True
            Application.DoEvents()

            If Not _upgradeTableToFormat = Nothing Then
                If upgradeDatabaseTable() = True Then
                    ' After a successful table upgrade, the target format is set to the format of
                    ' the data being loaded, so later code treats the table as already matching
                    ' it.
                    _targetTableFormat = _addressdata
                Else
                    loadOkay = False
                End If
            End If

            ' The SQL-column upgrade is attempted even when the table upgrade above failed;
            ' loadOkay simply stays False.
            If Not _upgradeSqlToFormat = Nothing Then
                If upgradeSqlColumns() = False Then
                    loadOkay = False
                End If
            End If
        End If

        If loadOkay = True Then
            ' Passes the zip path, whether every file or only the chosen CSV files are loaded, and
            ' the list of chosen files.
            loadData(TextBoxZipFile.Text, _
                     RadioButtonLoadAll.Checked, _
                     _selectedCsvFiles)
        End If

        ' Reached on every path, including when the load was skipped, so the log is always closed.
        _log.Close()

        ' In command-line mode the process ends here with _exitCode instead of returning control
        ' to the form.
        If _gvRunFromCommandLine = True Then
            Environment.Exit(_exitCode)
        End If

    End Sub

    ''' <summary>
    ''' Appends "table.column" entries for each premium-view column of the named table to sb, each
    ''' optionally followed by an AS alias. Callers can use the same builder across several calls,
    ''' because a leading comma is added whenever sb already holds text. premiumCodeNames is local,
    ''' so alias clashes are resolved only within a single call.
    ''' </summary>
    Private Sub addTableColumnNamesToSb(ByVal tableName As String, _
                                        ByRef sb As StringBuilder, _
                                        ByVal includeAlias As Boolean)

        Dim formattedTableName As String = dbFormatObjectName(tableName)
        ' A builder that already has text means earlier entries exist, so even the first column of
        ' this call needs a leading comma.
        Dim needsComma As Boolean = sb.Length > 0
        Dim premiumCodeNames As New List(Of String)

        For Each tbInfo As tableInfo In _addressBaseTables
            ' The table lookup ignores case. If no entry matches, nothing is appended; if several
            ' match, the columns of each are appended.
            If tbInfo.name.ToUpper = tableName.ToUpper Then

                For Each colInfo As columnInfo In tbInfo.columns

                    ' Columns not flagged for the premium view are skipped without touching the
                    ' comma state.
                    If colInfo.includeInPremiumView = True Then

                        If needsComma Then
                            sb.Append(", ")
                        End If

                        sb.Append(formattedTableName)
                        sb.Append(".")
                        sb.Append(dbFormatFieldName(colInfo.Name))

                        If includeAlias Then
                            sb.Append(" AS ")

                            ' The alias is the already formatted table name, an underscore and the
                            ' raw column name, passed through dbFormatObjectName once more.
                            Dim aliasName As String = dbFormatObjectName(formattedTableName & "_" & colInfo.Name)
                            ' If this formatted alias was already used earlier in the same call,
                            ' the clash is resolved by overwriting its trailing characters with a
                            ' counter, so the alias keeps its length.
                            If IsInStringList(premiumCodeNames, aliasName) Then
                                ' rename duplicate fields
                                Dim cntr As Integer = 1
                                Dim found As Boolean = False

                                While Not found
                                    Dim cntrAsString = CStr(cntr)
                                    ' Example: with "ABC_NAME" taken, counter 1 gives "ABC_NAM" &
                                    ' "1" = "ABC_NAM1". If that is also taken, counter 2 gives
                                    ' "ABC_NAM2". At counter 10 two characters are replaced,
                                    ' giving "ABC_NA10". The loop runs until an unused name turns
                                    ' up.
                                    Dim newAliasName = aliasName.Substring(0, aliasName.Length - cntrAsString.Length) & cntrAsString
                                    If Not IsInStringList(premiumCodeNames, newAliasName) Then
                                        premiumCodeNames.Add(newAliasName)
                                        sb.Append(newAliasName)
                                        found = True
                                    Else
                                        cntr += 1
                                    End If
                                End While

                            Else
                                premiumCodeNames.Add(aliasName)
                                sb.Append(aliasName)
                            End If
                        End If

                        ' Set only after a column is actually emitted, so later columns are
                        ' comma-separated.
                        needsComma = True
                    End If
                Next

            End If
        Next

    End Sub

#Region "Create Table"

    ''' <summary>
    ''' Prepares the target for this load and returns False to stop it. Premium data either creates
    ''' every table whose name does not end in "interface", or checks those tables as they stand.
    ''' Other data creates or checks only _addressBaseTables(0). Creation errors are logged and
    ''' shown in a critical message box.
    ''' </summary>
    Private Function setupTable() As Boolean

        ' Both flags are cleared on every call so values from an earlier run cannot carry over.
        ' _tableCreatedInThisRun becomes True after a create. _indexesToBeRebuilt becomes True
        ' only when indexes are dropped here.
        _tableCreatedInThisRun = False
        _indexesToBeRebuilt = False

        If _addressdata = addressBase.premium Or _
           _addressdata = addressBase.premium_v2 Then
            ' this is a premium load

            If _createPremiumTables = True Then
                ' create the premium tables

                For Each tbInfo As tableInfo In _addressBaseTables
                    ' Tables whose lower-cased name ends in "interface" are never created, and the
                    ' existing-table checks below skip them too.
                    If tbInfo.name.ToLower.EndsWith("interface") = False Then
                        Select Case _databaseType

                            Case databaseType.Access
                                ' The Access database file is created once, before the first
                                ' table. Clearing _fileDatabaseNew stops later tables in this loop
                                ' from creating it again.
                                If _fileDatabaseNew = True Then
                                    If createAccessDatabase() = False Then
                                        Return False
                                    End If

                                    _fileDatabaseNew = False
                                End If

                                If openAccessConnection() = True Then
                                    Try
                                        Dim sql As String = makeCreateTableSql(tbInfo)
                                        ' An empty statement from makeCreateTableSql aborts the
                                        ' whole setup; tables already created in earlier
                                        ' iterations are left in place.
                                        If sql = "" Then
                                            Return False
                                        End If

                                        Dim compileDbCommand As New OleDb.OleDbCommand
                                        With compileDbCommand
                                            .Connection = _oledbConnection
                                            .CommandText = sql
                                        End With
                                        compileDbCommand.ExecuteNonQuery()
                                        compileDbCommand.Dispose()
                                        _tableCreatedInThisRun = True
                                    Catch ex As Exception
                                        ' The OleDb connection is closed only on failure; after a
                                        ' successful create it stays open for the next table.
                                        _oledbConnection.Close()
                                        _log.Write(ex.Message)
                                        MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                                        Return False
                                    End Try
                                Else
                                    Return False
                                End If

                            Case databaseType.Postgis

                                Try
                                    Dim sql As String = makeCreateTableSql(tbInfo)
                                    If sql = "" Then
                                        Return False
                                    End If

                                    ' The connection is opened when needed and closed again after
                                    ' each table, so every iteration reopens it.
                                    If _postgisConnection.State <> ConnectionState.Open Then
                                        _postgisConnection.Open()
                                    End If

                                    Dim cmd As New NpgsqlCommand(sql, _postgisConnection)
                                    Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                                    cmd.Dispose()

                                    ' Only tables with an x1Column get a geometry column from
                                    ' makeCreateTableSql, so only those are entered in
                                    ' geometry_columns; the registration result is not checked.
                                    If Not tbInfo.x1Column = "" Then
                                        registerPostgisTable(tbInfo.name, False)
                                    End If

                                    _postgisConnection.Close()
                                    _tableCreatedInThisRun = True
                                Catch ex As Exception
                                    _log.Write(ex.Message)
                                    MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                                    Return False
                                End Try


                            ' Both SQL Server types share this path, and no separate geometry
                            ' metadata registration is done for either.
                            Case databaseType.SqlServer, databaseType.SqlServer2005

                                Try
                                    Dim sql As String = makeCreateTableSql(tbInfo)
                                    If sql = "" Then
                                        Return False
                                    End If

                                    If _sqlConnection.State <> ConnectionState.Open Then
                                        _sqlConnection.Open()
                                    End If

                                    Dim cmd As New SqlCommand(sql, _sqlConnection)
                                    Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                                    cmd.Dispose()

                                    _sqlConnection.Close()
                                    _tableCreatedInThisRun = True
                                Catch ex As Exception
                                    _log.Write(ex.Message)
                                    MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                                    Return False
                                End Try

                            Case databaseType.Oracle

                                Try
                                    Dim sql As String = makeCreateTableSql(tbInfo)
                                    If sql = "" Then
                                        Return False
                                    End If

                                    If _oracleConnection.State <> ConnectionState.Open Then
                                        _oracleConnection.Open()
                                    End If

                                    Dim cmd As New Oracle.ManagedDataAccess.Client.OracleCommand(sql, _oracleConnection)
                                    Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                                    cmd.Dispose()

                                    ' Spatial tables get a USER_SDO_GEOM_METADATA row through
                                    ' registerOracleTable; as with the other database types, the
                                    ' result is not checked.
                                    If Not tbInfo.x1Column = "" Then
                                        registerOracleTable(tbInfo.name)
                                    End If

                                    _oracleConnection.Close()
                                    _tableCreatedInThisRun = True
                                Catch ex As Exception
                                    _log.Write(ex.Message)
                                    MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                                    Return False
                                End Try

                            ' Any other database type stops setup at the first table it reaches.
                            Case Else
                                MyMsgBox("Database support not implemented in setupTable()", MsgBoxStyle.Critical, _appName)
                                Return False

                        End Select
                    End If
                Next

                ' Set once the loop finishes without returning, whether or not any iteration
                ' created a table.
                _tableCreatedInThisRun = True

            Else
                ' load into previously created premium table

                Dim tableColumnCheckPassed = True

                ' Each non-interface table is checked for a column named _tileColumnName, ignoring
                ' case. The loop stops at the first table without it, so tableColumnCheckPassed
                ' stays True only if every checked table has the tile column.
                For Each tbInfo As tableInfo In _addressBaseTables
                    If tbInfo.name.ToLower.EndsWith("interface") = False Then
                        Dim tilenameColumnEntry As Boolean = False

                        Dim columnList = getListOfTableColumns(tbInfo.name)

                        For Each column As String In columnList
                            If column.ToUpper = _tileColumnName.ToUpper Then
                                tilenameColumnEntry = True
                                Exit For
                            End If
                        Next

                        If tilenameColumnEntry = False Then
                            ' geochunked table loaded with non-geochunked data
                            tableColumnCheckPassed = False
                            Exit For
                        End If
                    End If
                Next

                ' Geochunked data is refused unless every table has the tile column.
                ' Non-geochunked data is refused only when all of them have it.
                If _geoChunked = True And tableColumnCheckPassed = False Then
                    LabelFinishPageInfoText.Text = "Geochunked data cannot be loaded into tables without a tilename column"
                    _log.Write("Geochunked data cannot be loaded into tables without a tilename column")
                    PanelFinishPageInfo.Visible = True
                    Return False
                End If

                If _geoChunked = False And tableColumnCheckPassed = True Then
                    ' loading non-geochunked data into geochunked tables
                    LabelFinishPageInfoText.Text = "Non geochunked data cannot be loaded into geochunked tables"
                    _log.Write("Non geochunked data cannot be loaded into geochunked tables")
                    PanelFinishPageInfo.Visible = True
                    Return False
                End If

                ' Indexes are dropped before loading into existing premium tables;
                ' _indexesToBeRebuilt records that this happened.
                If CheckBoxRecreateIndexesPremium.Checked Then
                    _indexesToBeRebuilt = True
                    DropIndexes()

                    ' we need to re-add the SRID check constraint, otherwise Postgres cannot use the index
                    If _databaseType = databaseType.Postgis Then
                        For Each tbInfo As tableInfo In _addressBaseTables
                            If tbInfo.name.ToLower.EndsWith("interface") = False Then
                                If Not tbInfo.x1Column = "" Then
                                    ' The constraint requires st_srid(geometry) = 27700 and has
                                    ' the fixed name enforce_srid_geometry, which is the same name
                                    ' makeCreateTableSql uses. The table name goes in unformatted,
                                    ' and ExecuteSql's result is not checked.
                                    Dim sql As String = String.Format("ALTER TABLE {0} ADD CONSTRAINT enforce_srid_geometry CHECK (st_srid(geometry) = 27700)", tbInfo.name)
                                    ExecuteSql(sql, False, 0)
                                End If
                            End If
                        Next
                    End If
                End If

            End If

            ' The premium path ends here after either creating the tables or passing the
            ' existing-table checks.
            Return True

        Else

            ' this is a normal AddressBase or AdressBase Plus load

            Dim attemptCreateTable As Boolean = True

            ' first check if that table loaded into already exists

            For Each tableEntry As String In ComboBoxSpatialTables.Items
                ' The chosen table counts as existing when the combo box text matches any listed
                ' item, ignoring case; otherwise _addressBaseTables(0) is created.
                If ComboBoxSpatialTables.Text.ToUpper = tableEntry.ToUpper Then
                    ' table already exists, no need to create it
                    attemptCreateTable = False
                    Exit For
                End If
            Next

            If attemptCreateTable = True Then
                ' need to create the table

                Select Case _databaseType

                    Case databaseType.Access
                        ' Only one table is created on this path, so _fileDatabaseNew is not
                        ' cleared here.
                        If _fileDatabaseNew = True Then
                            If createAccessDatabase() = False Then
                                Return False
                            End If
                        End If

                        If openAccessConnection() = True Then
                            Try
                                Dim sql As String = makeCreateTableSql(_addressBaseTables(0))
                                Dim compileDbCommand As New OleDb.OleDbCommand(sql, _oledbConnection)
                                compileDbCommand.ExecuteNonQuery()
                                compileDbCommand.Dispose()
                                _tableCreatedInThisRun = True
                                Return True
                            Catch ex As Exception
                                _oledbConnection.Close()
                                _log.Write(ex.Message)
                                MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                                Return False
                            End Try
                        Else
                            Return False
                        End If


                    Case databaseType.Postgis

                        Try
                            Dim sql As String = makeCreateTableSql(_addressBaseTables(0))
                            If sql = "" Then
                                Return False
                            End If

                            If _postgisConnection.State <> ConnectionState.Open Then
                                _postgisConnection.Open()
                            End If

                            Dim cmd As New NpgsqlCommand(sql, _postgisConnection)
                            Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                            cmd.Dispose()

                            ' Registration is always attempted here with registerView False, so
                            ' the lookup searches pg_tables; its return value is not checked.
                            registerPostgisTable(_addressBaseTables(0).name, False)

                            _postgisConnection.Close()
                            _tableCreatedInThisRun = True
                            Return True
                        Catch ex As Exception
                            _log.Write(ex.Message)
                            MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                            Return False
                        End Try

                    Case databaseType.SqlServer, databaseType.SqlServer2005

                        Try
                            Dim sql As String = makeCreateTableSql(_addressBaseTables(0))
                            If sql = "" Then
                                Return False
                            End If

                            If _sqlConnection.State <> ConnectionState.Open Then
                                _sqlConnection.Open()
                            End If

                            Dim cmd As New SqlCommand(sql, _sqlConnection)
                            Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                            cmd.Dispose()

                            _sqlConnection.Close()
                            _tableCreatedInThisRun = True
                            Return True
                        Catch ex As Exception
                            _log.Write(ex.Message)
                            MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                            Return False
                        End Try

                    Case databaseType.Oracle

                        Try
                            Dim sql As String = makeCreateTableSql(_addressBaseTables(0))
                            If sql = "" Then
                                Return False
                            End If

                            If _oracleConnection.State <> ConnectionState.Open Then
                                _oracleConnection.Open()
                            End If

                            Dim cmd As New OracleCommand(sql, _oracleConnection)
                            Dim rowsUpdated As Integer = cmd.ExecuteNonQuery()
                            cmd.Dispose()

                            ' Registration happens here without checking x1Column, unlike the
                            ' premium branch.
                            registerOracleTable(_addressBaseTables(0).name)

                            _oracleConnection.Close()
                            _tableCreatedInThisRun = True
                            Return True
                        Catch ex As Exception
                            _log.Write(ex.Message)
                            MyMsgBox("Error creating table: " & ex.Message, MsgBoxStyle.Critical, _appName)
                            Return False
                        End Try

                    Case Else
                        MyMsgBox("Database support not implemented in setupTable()", MsgBoxStyle.Critical, _appName)
                        Return False

                End Select


            Else
                ' table already exists

                Dim tilenameColumnEntry As Boolean = False

                ' The single existing table is checked for the tile column, ignoring case, just as
                ' on the premium path.
                Dim columnList = getListOfTableColumns(_addressBaseTables(0).name)

                For Each column As String In columnList
                    If column.ToUpper = _tileColumnName.ToUpper Then
                        tilenameColumnEntry = True
                        Exit For
                    End If
                Next

                ' The two checks below refuse a mismatch in either direction between geochunked
                ' data and the presence of the tile column.
                If _geoChunked = True And tilenameColumnEntry = False Then
                    ' geochunked table loaded with non-geochunked data
                    LabelFinishPageInfoText.Text = "Geochunked data cannot be loaded into a table without a tilename column"
                    _log.Write("Geochunked data cannot be loaded into a table without a tilename column")
                    PanelFinishPageInfo.Visible = True
                    Return False
                End If

                If _geoChunked = False And tilenameColumnEntry = True Then
                    ' loading non-geochunked data into geochunked table
                    LabelFinishPageInfoText.Text = "Non geochunked data cannot be loaded into a geochunked table"
                    _log.Write("Non geochunked data cannot be loaded into a geochunked table")
                    PanelFinishPageInfo.Visible = True
                    Return False
                End If


                ' This path uses CheckBoxRecreateIndexes, while premium loads use
                ' CheckBoxRecreateIndexesPremium.
                If CheckBoxRecreateIndexes.Checked Then
                    _indexesToBeRebuilt = True
                    DropIndexes()

                    ' we need to re-add the SRID check constraint, otherwise Postgres cannot use the index
                    If _databaseType = databaseType.Postgis Then
                        ' Re-adds the SRID check under the same fixed constraint name used when
                        ' the table is created; the result is not checked.
                        Dim sql As String = String.Format("ALTER TABLE {0} ADD CONSTRAINT enforce_srid_geometry CHECK (st_srid(geometry) = 27700)", _addressBaseTables(0).name)
                        ExecuteSql(sql, False, 0)
                    End If
                End If

                Return True

            End If

        End If

    End Function

    ''' <summary>
    ''' Finds the schema of the table, or of the view when registerView is set, owned by the PostGIS
    ''' login name, then inserts a geometry_columns row for column 'geometry' with 2 dimensions,
    ''' SRID 27700 and type GEOMETRY. Returns False only when no owned table or view is found.
    ''' Otherwise it returns True, even when the insert fails, because that exception is caught and
    ''' ignored.
    ''' </summary>
    Private Function registerPostgisTable(ByVal tableName As String, ByVal registerView As Boolean) As Boolean
        Dim schema As String = ""

        Dim sql As New StringBuilder
        ' The catalog view and owner column are chosen by registerView; both parts of the query
        ' use the same @tablename and @owner parameters.
        If registerView Then
            sql.Append("SELECT schemaname FROM pg_catalog.pg_views WHERE viewname=@tablename")
        Else
            sql.Append("SELECT schemaname FROM pg_catalog.pg_tables WHERE tablename=@tablename")

        End If
        If registerView Then
            sql.Append(" AND viewowner=@owner")
        Else
            sql.Append(" AND tableowner=@owner")

        End If

        If _postgisConnection.State <> ConnectionState.Open Then
            _postgisConnection.Open()
        End If

        Dim cmd As New NpgsqlCommand(sql.ToString, _postgisConnection)
        ' The same dbFormatFieldName result is used for the lookup and for the insert, so both
        ' refer to the same name.
        cmd.Parameters.AddWithValue("@tablename", dbFormatFieldName(tableName))
        cmd.Parameters.AddWithValue("@owner", TextBoxPostgisUsername.Text)
        Dim dr As NpgsqlDataReader = cmd.ExecuteReader()

        ' Only the first row is read; if the owner has that name in several schemas, whichever row
        ' the server returns first decides the schema.
        If dr.HasRows Then
            dr.Read()
            schema = dr.GetString(0)
        End If

        dr.Close()
        dr.Dispose()

        ' With no owned table or view of that name found, nothing is registered.
        If schema = "" Then
            Return False
        End If

        Dim sql2 As New StringBuilder
        sql2.Append("INSERT INTO geometry_columns ( f_table_catalog, f_table_schema, f_table_name, f_geometry_column, coord_dimension, srid, type ) VALUES ( '', ")
        sql2.Append("@schema")
        sql2.Append(", ")
        sql2.Append("@tablename")
        sql2.Append(", 'geometry', 2, 27700, 'GEOMETRY')")

        ' Reuses the same command and open connection; clearing the parameters keeps the lookup's
        ' @owner from carrying over into the insert.
        Try
            cmd.CommandText = sql2.ToString
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@schema", schema)
            cmd.Parameters.AddWithValue("@tablename", dbFormatFieldName(tableName))
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' error inserting
            ' probably because the data already existed and therefore this function is not needed
        End Try

        ' The connection is left open here; the callers in setupTable close it afterwards.
        Return True

    End Function

    ''' <summary>
    ''' Inserts a USER_SDO_GEOM_METADATA row for column GEOMETRY, with X and Y dimension elements
    ''' each spanning 0 to 100000 at tolerance 0.01, and the SRID given in the literal. The
    ''' formatted table name is concatenated into the statement text rather than passed as a
    ''' parameter. Returns whatever ExecuteSql returns.
    ''' </summary>
    Private Function registerOracleTable(ByVal tableName As String) As Boolean
        Dim sql As New StringBuilder
        sql.Append("INSERT INTO USER_SDO_GEOM_METADATA (TABLE_NAME,COLUMN_NAME,DIMINFO,SRID) VALUES ('")
        sql.Append(dbFormatObjectName(tableName))
        sql.Append("', 'GEOMETRY', MDSYS.SDO_DIM_ARRAY(MDSYS.SDO_DIM_ELEMENT('X',0, 100000, 0.01), MDSYS.SDO_DIM_ELEMENT('Y', 0, 100000, 0.01)), 81989)")
        Return ExecuteSql(sql.ToString, False, 0)
    End Function

    ''' <summary>
    ''' Builds one CREATE TABLE statement from tbInfo and the current database type. Columns come in
    ''' this order: an optional gid, an optional address or dpaddress column, each non-OMIT column,
    ''' an optional feature-code integer, an optional tile column and an optional geometry column.
    ''' Then come the key constraints and the PostGIS SRID check. As a side effect it sets
    ''' valueMustBeQuoted on columns whose type needs quoting.
    ''' </summary>
    Private Function makeCreateTableSql(ByVal tbInfo As tableInfo) As String

        Dim includeGeometry As Boolean = False

        ' The gid column, and the gid-based primary key below, are used only for PostGIS and
        ' SqlServer tables that have an x1Column; SqlServer2005 and Access never get them.
        If (Not tbInfo.x1Column = "") And (_databaseType = databaseType.Postgis Or _
                                            _databaseType = databaseType.SqlServer) Then
            includeGeometry = True
        End If

        Dim sql As New StringBuilder
        sql.Append("CREATE TABLE ")
        sql.Append(dbFormatObjectName(tbInfo.name))
        sql.Append(" (")

        ' isFirstColumn decides whether a comma is needed. The sections after the column loop
        ' append ", " unconditionally because a column has been written by then.
        Dim isFirstColumn As Boolean = True

        If includeGeometry Then
            ' The quote flag returned by dbFormatFieldType is not needed for these fixed columns,
            ' so it goes into a throwaway variable.
            Dim dummy As Boolean = False

            If isFirstColumn Then
            Else
                sql.Append(", ")
            End If

            sql.Append(dbFormatObjectName("gid"))
            sql.Append(" ")
            sql.Append(dbFormatFieldType("serial", dummy))

            isFirstColumn = False
        End If

        ' Every non-premium format gets a single address column. Premium tables whose name ends in
        ' "dpaddress" get a dpaddress column instead, and other premium tables get neither.
        If _addressdata = addressBase.standard Or _
          _addressdata = addressBase.standard_v2 Or _
          _addressdata = addressBase.plus Or _
          _addressdata = addressBase.plus_v2 Then

            Dim dummy As Boolean = False

            If isFirstColumn Then
            Else
                sql.Append(", ")
            End If

            sql.Append(dbFormatObjectName("address"))
            sql.Append(" ")
            sql.Append(dbFormatFieldType("character varying(255)", dummy))

            isFirstColumn = False

        ElseIf tbInfo.name.ToLower.EndsWith("dpaddress") Then
            Dim dummy As Boolean = False

            If isFirstColumn Then
            Else
                sql.Append(", ")
            End If

            sql.Append(dbFormatObjectName("dpaddress"))
            sql.Append(" ")
            sql.Append(dbFormatFieldType("character varying(255)", dummy))

            isFirstColumn = False

        End If

        For Each colInfo As columnInfo In tbInfo.columns
            ' Columns typed OMIT are left out of the table entirely.
            If Not colInfo.dataType.ToUpper = "OMIT" Then

                If isFirstColumn Then
                Else
                    sql.Append(", ")
                End If

                sql.Append(dbFormatFieldName(colInfo.Name))
                sql.Append(" ")
                Dim needQuotes As Boolean = False
                sql.Append(dbFormatFieldType(colInfo.dataType, needQuotes))

                If colInfo.canBeNull = False Then
                    sql.Append(" NOT NULL")
                End If

                isFirstColumn = False

                If needQuotes = True Then
                    ' The flag is only ever set to True here and never cleared, so a True from an
                    ' earlier call stays.
                    colInfo.valueMustBeQuoted = True
                Else
                    ' leave it as false
                End If
            End If
        Next

        ' Tables flagged hasFeatureCodes get an extra integer column named by
        ' databaseFeatureCodeColumn.
        If tbInfo.hasFeatureCodes Then
            Dim dummy As Boolean = False
            sql.Append(", ")
            sql.Append(dbFormatFieldName(tbInfo.databaseFeatureCodeColumn))
            sql.Append(" ")
            sql.Append(dbFormatFieldType("integer", dummy))
        End If

        ' Geochunked loads add the tile column as character(6); this is the column setupTable
        ' looks for when checking existing tables.
        If _geoChunked Then
            Dim dummy As Boolean = False
            sql.Append(", ")
            sql.Append(dbFormatFieldName(_tileColumnName))
            sql.Append(" ")
            sql.Append(dbFormatFieldType(" character(6)", dummy))
        End If

        ' The geometry column type depends on the database. Access and SqlServer2005 get no
        ' geometry column even when x1Column is set.
        If Not tbInfo.x1Column = "" Then
            Select Case _databaseType
                Case databaseType.Access
                Case databaseType.SqlServer2005
                Case databaseType.Postgis
                    sql.Append(", geometry geometry")
                Case databaseType.SqlServer
                    sql.Append(", GEOMETRY GEOMETRY")
                Case databaseType.Oracle
                    sql.Append(", GEOMETRY MDSYS.SDO_GEOMETRY")
                Case Else
                    MyMsgBox("Database support not implemented in makeCreateTableSql()", MsgBoxStyle.Critical, _appName)
            End Select
        End If

        Dim pkName As String = dbFormatObjectName(tbInfo.name & "_pkey")
        Dim uniqueName As String = dbFormatObjectName(tbInfo.name & "_unique")

        ' If either default constraint name is already in use, both get the same GUID suffix of 32
        ' hex digits with the hyphens removed. For example, "addr_pkey" becomes "addr_pkey_"
        ' followed by those 32 characters.
        If dbObjectExists(pkName) Or dbObjectExists(uniqueName) Then
            ' one of them exists, so we add a guid to be sure the object name is unique
            Dim guidSuffix As String = Guid.NewGuid.ToString.Replace("-", "")
            pkName = dbFormatObjectName(pkName & "_" & guidSuffix)
            uniqueName = dbFormatObjectName(uniqueName & "_" & guidSuffix)
        End If

        ' Non-premium tables are keyed on uprn. With a geometry column, gid becomes the primary
        ' key and uprn gets a UNIQUE constraint instead.
        If _addressdata = addressBase.standard Or _
                _addressdata = addressBase.plus Or _
                _addressdata = addressBase.standard_v2 Or _
                _addressdata = addressBase.plus_v2 Then
            ' single column PK
            If includeGeometry = True Then
                ' single column integer geometry pk
                sql.Append(", CONSTRAINT ")
                sql.Append(pkName)
                sql.Append(" PRIMARY KEY (")
                sql.Append(dbFormatObjectName("gid"))
                sql.Append(")")

                ' single column UPRN pk
                sql.Append(", CONSTRAINT ")
                sql.Append(uniqueName)
                sql.Append(" UNIQUE (")
                sql.Append(dbFormatObjectName("uprn"))
                sql.Append(")")
            Else
                ' single column uprn pk
                sql.Append(", CONSTRAINT ")
                sql.Append(pkName)
                sql.Append(" PRIMARY KEY (")
                sql.Append(dbFormatObjectName("uprn"))
                sql.Append(")")
            End If

        Else
            ' Premium tables get key constraints only when pkColumnNames is non-empty. The listed
            ' columns are joined with commas, and cntr skips the comma before the first one.
            If tbInfo.pkColumnNames.Count > 0 Then
                If includeGeometry = True Then
                    ' single column integer geometry pk
                    sql.Append(", CONSTRAINT ")
                    sql.Append(pkName)
                    sql.Append(" PRIMARY KEY (")
                    sql.Append(dbFormatObjectName("gid"))
                    sql.Append(")")

                    ' UPRN pk
                    sql.Append(", CONSTRAINT ")
                    sql.Append(uniqueName)
                    sql.Append(" UNIQUE (")
                    Dim cntr As Integer = 0
                    For Each pkColName As String In tbInfo.pkColumnNames
                        cntr += 1
                        If cntr > 1 Then
                            sql.Append(", ")
                        End If
                        sql.Append(dbFormatFieldName(pkColName))
                    Next
                    sql.Append(")")

                Else
                    ' UPRN pk
                    sql.Append(", CONSTRAINT ")
                    sql.Append(pkName)
                    sql.Append(" PRIMARY KEY (")
                    Dim cntr As Integer = 0
                    For Each pkColName As String In tbInfo.pkColumnNames
                        cntr += 1
                        If cntr > 1 Then
                            sql.Append(", ")
                        End If
                        sql.Append(dbFormatFieldName(pkColName))
                    Next
                    sql.Append(")")

                End If
            End If
        End If

        ' In PostreSQL, there's a neat way to add a check constraint at table creation,
        ' which optimizes geometry reading, so we do that:
        If _databaseType = databaseType.Postgis And (Not tbInfo.x1Column = "") Then
            sql.Append(", CONSTRAINT enforce_srid_geometry CHECK (st_srid(geometry) = 27700)")
        End If

        ' Closes the column and constraint list opened after the table name.
        sql.Append(")")

        Return sql.ToString
    End Function

#End Region 'Create Table

End Class
