' Builds the database indexes for the loaded tables: a spatial index on each table that has a
' geometry column, a tile-name index in geochunked mode, and an ordinary index on every column
' flagged as indexed. After that it adds GIN indexes on tsvector columns for PostGIS and, when the
' checkbox is ticked, a full-text catalog and index for SQL Server. The value in _databaseType
' chooses both the SQL wording and which shared connection field runs each statement. ExecuteSql
' opens that connection, runs one non-query with no time limit, closes it again, and reports the
' outcome as a Boolean plus _exceptionMessage. The tile helpers create, drop or clear the rows for
' the current tile name only while _geoChunked is set.
Imports System.Data.OleDb
Imports System.Text
Imports Npgsql
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Oracle.ManagedDataAccess.Client
Imports AeroWizard
Imports Talbenor.Common.IO
Imports Talbenor.Common.Network
Imports Talbenor.Common.Functions
Imports Ionic.Zip

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every table in _addressBaseTables in order. Execution errors are caught per statement,
    ''' logged and shown in a message box, and the loops carry on to the next index. A single failed
    ''' index does not stop the rest.
    ''' </summary>
    Private Sub CreateIndexes()

        For Each addressBaseTable As tableInfo In _addressBaseTables

            ' An empty x1Column means the table gets no spatial index. The tile index and the
            ' column indexes below are still created for it.
            If Not addressBaseTable.x1Column = "" Then '103 doesn't have a geometry column
                Select Case _databaseType

                    ' Both cases are empty on purpose, so Access and SQL Server 2005 skip the
                    ' spatial index silently instead of reaching Case Else.
                    Case databaseType.Access 'no spatial indexes for Access
                    Case databaseType.SqlServer2005 'no spatial indexes for SQL Server 2005

                    Case databaseType.Postgis 'PostGIS

                        Dim gistString As String
                        ' The name and table are left unquoted, so PostgreSQL folds them to lower
                        ' case. For example, table abp_street gives CREATE INDEX
                        ' abp_street_geometry_sidx ON abp_street USING gist(geometry).
                        gistString = "CREATE INDEX " & addressBaseTable.name & "_geometry_sidx ON " & addressBaseTable.name & " USING gist(geometry)"
                        LabelProgress.Text = "Creating spatial index for " & addressBaseTable.name & "..."
                        _log.WriteWithTime("Creating spatial index for " & addressBaseTable.name)
                        ' DoEvents lets the progress label repaint before the blocking CREATE
                        ' INDEX call, which can run for a long time on large tables.
                        Application.DoEvents()

                        'Create the connection 
                        Try
                            ' The shared connection is opened only if it is not already open. It
                            ' is closed again after success, so every statement starts from a
                            ' known state.
                            If Not _postgisConnection.State = ConnectionState.Open Then _postgisConnection.Open()

                            Dim postgisCommand As New NpgsqlCommand
                            postgisCommand.Connection = _postgisConnection 'assign connection to command object
                            ' A CommandTimeout of 0 tells the provider to wait with no limit,
                            ' since building an index on a full table can exceed the default
                            ' timeout.
                            postgisCommand.CommandTimeout = 0

                            postgisCommand.CommandText = gistString
                            postgisCommand.ExecuteNonQuery()
                            AddToLog("Spatial index created for " & dbFormatObjectName(addressBaseTable.name))

                            postgisCommand.Dispose()

                            _postgisConnection.Close()

                        Catch ex As Exception
                            _log.WriteWithTime(ex.Message)
                            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                        End Try

                    Case databaseType.SqlServer 'SQL Server

                        Dim gistString As String
                        ' gistString first holds just the index name: the formatted table name
                        ' followed by the formatted suffix. It is then reused below for the whole
                        ' statement.
                        gistString = dbFormatObjectName(addressBaseTable.name) & dbFormatObjectName("_geometry_sidx")

                        Dim sb As New StringBuilder()
                        sb.Append("CREATE SPATIAL INDEX [")
                        sb.Append(gistString)
                        sb.Append("] ON [")
                        sb.Append(dbFormatObjectName(addressBaseTable.name))
                        sb.Append("] ( [GEOMETRY] )")
                        ' A GEOMETRY_GRID index needs an explicit bounding box. The box here is
                        ' fixed and is the same for every table, and the column indexed is always
                        ' the one named GEOMETRY.
                        sb.Append("USING  GEOMETRY_GRID WITH (BOUNDING_BOX =(0,0,2000000,2000000) )")

                        gistString = sb.ToString()

                        LabelProgress.Text = "Creating spatial index for " & addressBaseTable.name & "..."
                        _log.WriteWithTime("Creating spatial index for " & addressBaseTable.name)
                        Application.DoEvents()

                        'Create the connection 
                        Try
                            If Not _sqlConnection.State = ConnectionState.Open Then _sqlConnection.Open()

                            Dim sqlCommand As New SqlCommand
                            sqlCommand.Connection = _sqlConnection 'assign connection to command object
                            sqlCommand.CommandTimeout = 0

                            sqlCommand.CommandText = gistString
                            sqlCommand.ExecuteNonQuery()
                            AddToLog("Spatial index created for " & dbFormatObjectName(addressBaseTable.name))

                            sqlCommand.Dispose()

                            _sqlConnection.Close()

                        Catch ex As Exception
                            _log.WriteWithTime(ex.Message)
                            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                        End Try

                        'GOOGLE "SQL Server Spatial Tutorial" for help on spatial indexes

                    Case databaseType.Oracle

                        ' The whole index name (table name plus _GEOMETRY_SIDX) goes through
                        ' dbFormatObjectName in one call, so it follows the same naming rules as
                        ' the table itself.
                        Dim createIndex = "CREATE INDEX " & dbFormatObjectName(addressBaseTable.name & "_GEOMETRY_SIDX") & " ON " & dbFormatObjectName(addressBaseTable.name) & "(GEOMETRY) INDEXTYPE IS MDSYS.SPATIAL_INDEX"

                        LabelProgress.Text = "Creating spatial index for " & addressBaseTable.name & "..."
                        _log.WriteWithTime("Creating spatial index for " & addressBaseTable.name)
                        Application.DoEvents()

                        'Create the connection 
                        Try
                            If Not _oracleConnection.State = ConnectionState.Open Then _oracleConnection.Open()

                            Dim oracleCommand As New OracleCommand
                            oracleCommand.Connection = _oracleConnection 'assign connection to command object
                            oracleCommand.CommandTimeout = 0
                            'notes: http://download.oracle.com/docs/cd/B19306_01/server.102/b14200/state.htm#i34924

                            oracleCommand.CommandText = createIndex
                            oracleCommand.ExecuteNonQuery()
                            AddToLog("Spatial index created for " & dbFormatObjectName(addressBaseTable.name))

                            oracleCommand.Dispose()

                            _oracleConnection.Close()

                        Catch ex As Exception
                            _log.WriteWithTime(ex.Message)
                            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                        End Try

                    ' Any other database type shows a critical message once for each table that
                    ' has a geometry column, then moves on to the tile and column indexes.
                    Case Else
                        MyMsgBox("Database support not implemented in CreateIndexes()", MsgBoxStyle.Critical, _appName)
                End Select
            End If

            'create tile index
            createTileIndex(addressBaseTable.name)

            ' The tile index has already been requested for this table at this point, whether or
            ' not the table has geometry. Only columns with indexed set get an ordinary index
            ' here.
            For Each column As columnInfo In addressBaseTable.columns

                'index flagged fields only
                If column.indexed Then
                    'Create the index (if there are any) ............. See the excellent summary @ http://www.oracle-base.com/articles/8i/BitmapIndexes8i.php

                    LabelProgress.Text = "Creating index on " & column.Name.ToLower & "..."
                    ' Column names are lower-cased only for display and logging. The SQL below
                    ' decides its own casing per database type.
                    _log.WriteWithTime("Creating index on " & column.Name.ToLower)
                    Application.DoEvents()

                    ' The statement is built in two stages: a shared CREATE INDEX name ON prefix,
                    ' then a per-database target clause. The index name is table_column_idx passed
                    ' through dbFormatFieldName; for example, table street and column usrn give
                    ' street_usrn_idx before formatting.
                    Dim indexString = New StringBuilder

                    indexString.Append("CREATE INDEX ")

                    Dim indexName As String = addressBaseTable.name & "_" & column.Name & "_idx"

                    indexString.Append(dbFormatFieldName(indexName))

                    indexString.Append(" ON ")

                    Select Case _databaseType

                        ' Access and Oracle share the plain table(column) form, with both names
                        ' formatted as object names.
                        Case databaseType.Access, databaseType.Oracle

                            indexString.Append(dbFormatObjectName(addressBaseTable.name))
                            indexString.Append("(")
                            indexString.Append(dbFormatObjectName(column.Name))
                            indexString.Append(")")

                        ' PostGIS uses the raw table name and the lower-cased column name, both
                        ' unquoted. This matches the lower-case folding PostgreSQL applies.
                        Case databaseType.Postgis

                            indexString.Append(addressBaseTable.name)
                            indexString.Append(" USING btree")
                            indexString.Append("(")
                            indexString.Append(column.Name.ToLower)
                            indexString.Append(")")

                        ' For SQL Server only the table name is wrapped in brackets. The column
                        ' goes through dbFormatObjectName inside the parentheses.
                        Case databaseType.SqlServer, databaseType.SqlServer2005

                            indexString.Append("[")
                            indexString.Append(dbFormatObjectName(addressBaseTable.name)) 'don't use the format fieldname function for SQL Server
                            indexString.Append("] (")
                            indexString.Append(dbFormatObjectName(column.Name))
                            indexString.Append(")")

                        ' Case Else shows a message but does not leave the loop. The second Select
                        ' below then reaches its own Case Else for the same type, so each flagged
                        ' column raises two messages.
                        Case Else
                            MyMsgBox("Database support not implemented in CreateIndexes()", MsgBoxStyle.Critical, _appName)
                    End Select

                    ' The second Select runs the finished statement on the connection that matches
                    ' the database type.
                    Select Case _databaseType

                        Case databaseType.Access

                            ' For Access, creating the command and opening the connection both sit
                            ' inside the Try. An open failure is therefore reported like an
                            ' execution failure.
                            Try
                                Dim oledbCommand As New OleDbCommand

                                ' The OLE DB connection is opened without a state check. This
                                ' relies on it being closed after every earlier statement, on both
                                ' the success and the error path.
                                _oledbConnection.Open()

                                oledbCommand.Connection = _oledbConnection 'assign connection to command object
                                oledbCommand.CommandText = indexString.ToString
                                oledbCommand.ExecuteNonQuery()
                                AddToLog("Index created on " & dbFormatObjectName(addressBaseTable.name) & "(" & dbFormatObjectName(column.Name) & ")")

                                _log.WriteWithTime(indexName & " index created")

                                oledbCommand.Dispose()

                                _oledbConnection.Close()
                            Catch ex As Exception
                                ' The connection is closed on the error path too, so the next
                                ' flagged column's unconditional Open finds it closed.
                                _oledbConnection.Close()
                                _log.WriteWithTime(ex.Message)
                                MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                            End Try

                        Case databaseType.Postgis
                            ' For PostGIS, SQL Server and Oracle, the Open call and the command
                            ' setup come before the Try. An exception from Open is not caught here
                            ' and leaves CreateIndexes.
                            If Not _postgisConnection.State = ConnectionState.Open Then _postgisConnection.Open()

                            Dim postgisCommand As New NpgsqlCommand
                            postgisCommand.Connection = _postgisConnection 'assign connection to command object
                            postgisCommand.CommandTimeout = 0

                            Try
                                postgisCommand.CommandText = indexString.ToString
                                postgisCommand.ExecuteNonQuery()
                                AddToLog("Index created on " & dbFormatObjectName(addressBaseTable.name) & "(" & dbFormatObjectName(column.Name) & ")")

                                _log.WriteWithTime(indexName & " index created")

                                postgisCommand.Dispose()

                                ' The connection is closed only on success. After a failure it
                                ' stays open, and the next statement's state check reuses it
                                ' instead of reopening it.
                                _postgisConnection.Close()
                            Catch ex As Exception
                                _log.WriteWithTime(ex.Message)
                                MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                            End Try

                        Case databaseType.SqlServer, databaseType.SqlServer2005
                            If Not _sqlConnection.State = ConnectionState.Open Then _sqlConnection.Open()

                            Dim sqlCommand As New SqlCommand
                            sqlCommand.Connection = _sqlConnection 'assign connection to command object
                            sqlCommand.CommandTimeout = 0

                            Try
                                sqlCommand.CommandText = indexString.ToString
                                sqlCommand.ExecuteNonQuery()
                                AddToLog("Index created on " & dbFormatObjectName(addressBaseTable.name) & "(" & dbFormatObjectName(column.Name) & ")")

                                _log.WriteWithTime(indexName & " index created")

                                sqlCommand.Dispose()

                                _sqlConnection.Close()
                            Catch ex As Exception
                                _log.WriteWithTime(ex.Message)
                                MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                            End Try

                        Case databaseType.Oracle
                            If Not _oracleConnection.State = ConnectionState.Open Then _oracleConnection.Open()

                            Dim oracleCommand As New OracleCommand
                            oracleCommand.Connection = _oracleConnection 'assign connection to command object
                            oracleCommand.CommandTimeout = 0

                            Try
                                oracleCommand.CommandText = indexString.ToString
                                oracleCommand.ExecuteNonQuery()
                                AddToLog("Index created on " & dbFormatObjectName(addressBaseTable.name) & "(" & dbFormatObjectName(column.Name) & ")")

                                _log.WriteWithTime(indexName & " index created")

                                oracleCommand.Dispose()

                                _oracleConnection.Close()
                            Catch ex As Exception
                                ' An error whose message starts with this Oracle code is logged as
                                ' the column being already uniquely indexed, with no message box.
                                ' Any other Oracle error is logged and shown.
                                If ex.Message.StartsWith("ORA-01408:") Then
                                    _log.WriteWithTime(dbFormatObjectName(addressBaseTable.name) & "(" & dbFormatObjectName(column.Name) & ")" & " already uniquely indexed")
                                Else
                                    _log.WriteWithTime(ex.Message)
                                    MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                                End If
                            End Try

                        Case Else
                            MyMsgBox("Database support not implemented in CreateIndexes()", MsgBoxStyle.Critical, _appName)
                    End Select


                End If
            Next
        Next

        ' GIN indexes run after all tables and columns are done, and only for PostGIS.
        ' getTsvectorColumns supplies the column names per table. For example, table street with
        ' column search_tsv gives CREATE INDEX street_search_tsv_gin ON street using
        ' GIN(search_tsv).
        If _databaseType = databaseType.Postgis Then
            For Each table As tableInfo In _addressBaseTables
                Dim tsvectorColumns = getTsvectorColumns(table.name)
                For Each column In tsvectorColumns
                    Dim gname = table.name & "_" & column & "_gin"
                    Dim tsvectorIndexSql = $"CREATE INDEX {gname} ON {table.name} using GIN({column})"
                    Dim rowsAffected As Integer = 0
                    ' The False argument stops ExecuteSql from showing a message box. A failed GIN
                    ' index is not logged here either; only successes are recorded.
                    If ExecuteSql(tsvectorIndexSql, False, rowsAffected) Then
                        AddToLog($"Index created on {table.name}({column})")
                        _log.WriteWithTime($"{gname} index created")
                    End If
                Next
            Next
        End If

        ' Full-text indexing is attempted only for the SQL Server types and only when the checkbox
        ' is ticked. It always targets the first entry of _addressBaseTables, so an empty table
        ' list makes the (0) lookup fail.
        If _databaseType = databaseType.SqlServer Or _databaseType = databaseType.SqlServer2005 Then
            If CheckBoxFullTextIndex.Checked Then
                'create full text catalog 
                'enable tracking & start full population
                Dim sqlString As String = "CREATE FULLTEXT CATALOG ADDRESSBASE_FULLTEXT AS DEFAULT"

                Dim rowsAffected As Integer = 0 'not used, but passed byref

                ' The catalog is made the default, so the later CREATE FULLTEXT INDEX can omit a
                ' catalog name. If the catalog fails, its message is written to the log and the
                ' index is still attempted.
                If ExecuteSql(sqlString, False, rowsAffected) Then
                    'success
                    addToBothLogs("Full text catalog created", False)
                Else
                    'failed silently
                    _log.Write(_exceptionMessage)
                End If

                'create full text index
                sqlString = String.Format("CREATE FULLTEXT INDEX ON {0} ( {1} ) KEY INDEX {0}_PKEY", dbFormatObjectName(_addressBaseTables(0).name), "ADDRESS")

                rowsAffected = 0 'not used, but passed byref

                ' Each step depends on the one before it. Tracking is set only if the index was
                ' created, and full population starts only if tracking was switched on. The key
                ' index is assumed to be named after the table with a _PKEY suffix.
                If ExecuteSql(sqlString, False, rowsAffected) Then
                    'success
                    addToBothLogs("Full text index created on ADDRESS", False)

                    'set tracking on
                    sqlString = "ALTER FULLTEXT INDEX ON " & dbFormatObjectName(_addressBaseTables(0).name) & " SET " & "CHANGE_TRACKING AUTO"

                    rowsAffected = 0 'not used, but passed byref

                    If ExecuteSql(sqlString, False, rowsAffected) Then
                        'success
                        addToBothLogs("Full text index tracking is on", False)

                        'populate
                        sqlString = "ALTER FULLTEXT INDEX ON " & dbFormatObjectName(_addressBaseTables(0).name) & " START " & "FULL POPULATION"

                        rowsAffected = 0 'not used, but passed byref

                        If ExecuteSql(sqlString, False, rowsAffected) Then
                            'success
                            addToBothLogs("Full text index started population", False)
                        Else
                            'failed silently
                            _log.Write(_exceptionMessage)
                        End If
                    Else
                        'failed silently
                        _log.Write(_exceptionMessage)
                    End If
                Else
                    'failed silently
                    _log.Write(_exceptionMessage)
                End If
            End If
        End If

        ' The progress label is hidden once all index work has finished, whatever the outcome of
        ' the individual statements.
        LabelProgress.Visible = False

    End Sub

    ''' <summary>
    ''' Creates a btree-style index on the tile-name column of one table, but only in geochunked
    ''' mode. The index name matches the one dropTileIndex builds, so the two pair up by name.
    ''' Nothing is logged on failure, because ExecuteSql runs without a message box.
    ''' </summary>
    Private Sub createTileIndex(tableName As String)
        If _geoChunked Then

            LabelProgress.Text = "Creating index for geochunked tile names..."
            _log.WriteWithTime($"Creating index on {_tileColumnName}")
            Application.DoEvents()

            ' For example, table street with _tileColumnName tile gives street_tile_idx, passed
            ' through dbFormatFieldName just as the column indexes are.
            Dim indexName As String = dbFormatFieldName($"{tableName}_{_tileColumnName}_idx")
            Dim indexString = New StringBuilder()
            indexString.AppendFormat("CREATE INDEX {0} ON ", indexName)

            Select Case _databaseType
                Case databaseType.Oracle, databaseType.Access
                    indexString.Append(dbFormatObjectName(tableName))
                    indexString.Append("(")
                    indexString.Append(dbFormatObjectName(_tileColumnName))
                    indexString.Append(")")
                Case databaseType.Postgis
                    indexString.Append(tableName)
                    indexString.Append(" USING btree")
                    indexString.Append("(")
                    ' PostGIS uses the lower-cased, unquoted tile column name, which matches how
                    ' PostgreSQL folds unquoted identifiers.
                    indexString.Append(_tileColumnName.ToLower())
                    indexString.Append(")")
                Case databaseType.SqlServer, databaseType.SqlServer2005
                    indexString.Append("[")
                    indexString.Append(dbFormatObjectName(tableName))
                    indexString.Append("] (")
                    indexString.Append(dbFormatObjectName(_tileColumnName))
                    indexString.Append(")")
                ' After this message the incomplete statement is still handed to ExecuteSql. For
                ' an unknown type, ExecuteSql shows its own message and returns False.
                Case Else
                    MyMsgBox("Database support not implemented in createTileIndex()", MsgBoxStyle.Critical, _appName)
            End Select

            Dim commandString = indexString.ToString()
            Dim rowsaffected As Integer
            ' Success is logged to both the on-screen log and the file log. A False result is
            ' ignored.
            If ExecuteSql(commandString, False, rowsaffected) Then
                AddToLog($"Index created on {dbFormatObjectName(tableName)} ({dbFormatObjectName(_tileColumnName)})")
                _log.WriteWithTime($"{indexName} index created")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Drops the tile-name index that createTileIndex made, building the same dbFormatFieldName'd
    ''' name so the two match. The result of ExecuteSql is discarded, so dropping an index that does
    ''' not exist does nothing visible.
    ''' </summary>
    Private Sub dropTileIndex(tableName As String)
        If _geoChunked Then
            Dim sql = New StringBuilder()
            Dim indexName As String = dbFormatFieldName($"{tableName}_{_tileColumnName}_idx")
            Select Case _databaseType
                Case databaseType.Access
                    ' Access and SQL Server need the table in DROP INDEX ... ON. PostgreSQL and
                    ' Oracle identify the index by name alone.
                    sql.AppendFormat("DROP INDEX {0} ON {1}", indexName, tableName)
                Case databaseType.Postgis, databaseType.Oracle
                    sql.AppendFormat("DROP INDEX {0}", indexName)
                Case databaseType.SqlServer, databaseType.SqlServer2005
                    sql.AppendFormat("DROP INDEX [{0}] ON [{1}]", indexName, dbFormatObjectName(tableName))
                Case Else
                    MyMsgBox("Database support not implemented in dropTileIndex()", MsgBoxStyle.Critical, _appName)
            End Select
            Dim commandString = sql.ToString()
            Dim rowsaffected As Integer
            ExecuteSql(commandString, False, rowsaffected)
        End If
    End Sub

    ''' <summary>
    ''' In geochunked mode, deletes the rows already loaded for the current tile from each table, so
    ''' the tile can be reloaded without duplicates. Tables whose names end in interface, in any
    ''' letter case, are skipped.
    ''' </summary>
    Private Sub deleteRecordsForTile()
        If _geoChunked Then
            'geo-'chunk' mode
            'clearing records for the same tile from the db
            For Each abTable In _addressBaseTables
                If abTable.name.ToLower.EndsWith("interface") Then
                    Continue For
                End If
                ' A Nothing tile name becomes an empty string, and single quotes are doubled to
                ' keep the literal valid. For example, tile AB'12 gives WHERE tile = 'AB''12'. The
                ' table name is used unformatted, while the column goes through dbFormatFieldName.
                Dim sql = String.Format("DELETE FROM {0} WHERE {1} = '{2}'", abTable.name, dbFormatFieldName(_tileColumnName), If(_tileName, "").Replace("'", "''"))
                Dim rowsaffected As Integer = 0
                ' A failed delete returns False, shows its message and is logged, and the loop
                ' goes on to the next table.
                If ExecuteSql(sql, True, rowsaffected) Then
                    ' Nothing is logged when zero rows match. The wording switches between record
                    ' and records, so 1 gives "1 record deleted" and 5 gives "5 records deleted".
                    If rowsaffected > 0 Then
                        Dim strText As String = $"{rowsaffected} records deleted from {abTable.name} for {_tileName}"
                        If rowsaffected = 1 Then
                            strText = $"1 record deleted from {abTable.name} for {_tileName}"
                        End If
                        addToBothLogs(strText, False)
                    End If
                Else
                    _log.WriteWithTime(_exceptionMessage)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs one non-query statement on the connection for the current database type. It returns
    ''' True on success and False on failure, with the error text left in _exceptionMessage. When
    ''' OutputAnyErrorMessage is True, a failure also shows a message box. The ByRef rowsAffected
    ''' receives whatever ExecuteNonQuery reports.
    ''' </summary>
    Private Function ExecuteSql(strSql As String, OutputAnyErrorMessage As Boolean, Optional ByRef rowsAffected As Integer = 0) As Boolean

        Dim bolResult As Boolean

        ' The message is cleared on every call, so a caller reading _exceptionMessage after a
        ' False result sees only this call's error.
        _exceptionMessage = ""

        ' A blank or whitespace-only statement is not sent to the database. It counts as success,
        ' but still leaves a note in _exceptionMessage.
        If String.IsNullOrWhiteSpace(strSql) Then
            _exceptionMessage = "Empty SQL statement passed to ExecuteSql"
            Return True
        End If

        Select Case _databaseType
            Case databaseType.Access
                Try
                    ' Access opening goes through openAccessConnection. If that reports failure,
                    ' ExecuteSql returns False straight away, without a message box and without
                    ' setting _exceptionMessage here.
                    If Not openAccessConnection() Then
                        Return False
                    End If

                    Dim oleDbCommand As New OleDbCommand
                    oleDbCommand.Connection = _oledbConnection 'assign connection to command object
                    oleDbCommand.CommandText = strSql
                    oleDbCommand.CommandTimeout = 0
                    rowsAffected = oleDbCommand.ExecuteNonQuery()

                    oleDbCommand.Dispose()

                    _oledbConnection.Close()

                    bolResult = True
                Catch ex As Exception
                    If OutputAnyErrorMessage Then MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                    _exceptionMessage = ex.Message
                    bolResult = False
                End Try

            Case databaseType.Postgis

                ' The local variable refers to the same shared connection object, so opening and
                ' closing it affects _postgisConnection.
                Dim postgisConnection = _postgisConnection
                ' For PostGIS, SQL Server and Oracle, Open and the command setup sit outside the
                ' Try. An exception from Open reaches the caller instead of turning into a False
                ' result.
                If Not postgisConnection.State = ConnectionState.Open Then postgisConnection.Open()

                Dim postgisCommand As New NpgsqlCommand
                postgisCommand.Connection = postgisConnection 'assign connection to command object
                postgisCommand.CommandTimeout = 0
                Try
                    postgisCommand.CommandText = strSql
                    rowsAffected = postgisCommand.ExecuteNonQuery()

                    postgisCommand.Dispose()

                    ' The connection is closed only after success. On failure it stays open, and
                    ' the next call's state check reuses it.
                    postgisConnection.Close()

                    bolResult = True
                Catch ex As Exception
                    If OutputAnyErrorMessage Then MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                    _exceptionMessage = ex.Message
                    bolResult = False
                End Try

            Case databaseType.SqlServer, databaseType.SqlServer2005
                If Not _sqlConnection.State = ConnectionState.Open Then _sqlConnection.Open()

                Dim sqlCommand As New SqlCommand
                sqlCommand.Connection = _sqlConnection 'assign connection to command object
                sqlCommand.CommandTimeout = 0
                Try
                    sqlCommand.CommandText = strSql
                    rowsAffected = sqlCommand.ExecuteNonQuery()

                    sqlCommand.Dispose()

                    _sqlConnection.Close()

                    bolResult = True
                Catch ex As Exception
                    If OutputAnyErrorMessage Then MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                    _exceptionMessage = ex.Message
                    bolResult = False
                End Try

            Case databaseType.Oracle
                If Not _oracleConnection.State = ConnectionState.Open Then _oracleConnection.Open()

                Dim oracleCommand As New OracleCommand
                oracleCommand.Connection = _oracleConnection 'assign connection to command object
                oracleCommand.CommandTimeout = 0
                Try
                    oracleCommand.CommandText = strSql
                    rowsAffected = oracleCommand.ExecuteNonQuery()

                    oracleCommand.Dispose()

                    _oracleConnection.Close()

                    bolResult = True
                Catch ex As Exception
                    If OutputAnyErrorMessage Then MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
                    _exceptionMessage = ex.Message
                    bolResult = False
                End Try

            ' Any unrecognised database type always shows a critical message, regardless of
            ' OutputAnyErrorMessage, and returns False with _exceptionMessage left empty.
            Case Else
                MyMsgBox("Database support not implemented in ExecuteSql()", MsgBoxStyle.Critical, _appName)

                bolResult = False
        End Select

        Return bolResult

    End Function

End Class
