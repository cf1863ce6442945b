' Builds and runs database-specific SQL for the AddressBase tables: dropping their indexes,
' recreating two views that join record-type tables, and turning each parsed record into an
' INSERT, UPDATE or DELETE statement. A record type reaches its table through getTableInfo, which
' goes from _recordMappings to _addressBaseTables; the table info supplies the columns, key
' columns and the x1Column that marks a geometry table. Names pass through dbFormatObjectName and
' numbers through sqlNumber, while _databaseType picks the branch at each step, so one builder
' serves Postgis, SQL Server, Oracle and Access. The statements also read shared form state
' (_geoChunked, _tileName, _tileColumnName), and the record builder adds to _noOsgbCoordsCounter
' whenever a geometry table's record has no coordinates.
Imports System.Text
Imports System.Data
Imports System.Globalization
Imports Oracle.ManagedDataAccess.Client
Imports Npgsql
Imports System.Data.SqlClient

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    ''' <summary>
    ''' Drops the indexes that were created either during the install file execution or manually.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DropPremiumIndexes()
        'Drop the relevant addressbase indexes
        For Each tableInfo In _addressBaseTables
            ' Each table is handled on its own. The connection is opened if needed and closed
            ' again at the end of the same table, so every table in the loop opens it afresh.
            Select Case _databaseType
                Case Enums.databaseType.Postgis
                    ' The state is checked first because calling Open on a connection that is
                    ' already open throws.
                    If Not _postgisConnection.State = ConnectionState.Open Then
                        _postgisConnection.Open()
                    End If

                    Dim postgisCommand As New NpgsqlCommand
                    postgisCommand.Connection = _postgisConnection
                    ' A CommandTimeout of zero removes the time limit, so a slow drop on a large
                    ' table is not cut short.
                    postgisCommand.CommandTimeout = 0

                    ' A non-empty x1Column marks a table with geometry. Its spatial index name is
                    ' the table name plus "_geometry_sidx", so a table named mytable gives "DROP
                    ' INDEX mytable_geometry_sidx".
                    If Not tableInfo.x1Column = "" Then
                        'Table has geometry so drop the geometry index first
                        Dim sqlDropIndex As String = "DROP INDEX " & tableInfo.name & "_geometry_sidx"
                        ' Each drop has its own Try, so an index that is missing does not stop the
                        ' remaining drops. The log line is written only when the drop succeeds.
                        Try
                            postgisCommand.CommandText = sqlDropIndex
                            postgisCommand.ExecuteNonQuery()
                            'Add to log
                            _log.WriteWithTime(tableInfo.name.ToLower & " dropped")
                        Catch ex As Exception
                            'Doesn't matter that index didn't exist
                        End Try
                    End If

                    'Drop other table indexes
                    For Each column As columnInfo In tableInfo.columns
                        If column.indexed Then
                            ' Column indexes follow the pattern table_column_idx, so an indexed
                            ' uprn column on mytable is dropped as mytable_uprn_idx.
                            Dim sqlDropIndex As String = "DROP INDEX " & tableInfo.name & "_" & column.Name & "_idx"
                            Try
                                postgisCommand.CommandText = sqlDropIndex
                                postgisCommand.ExecuteNonQuery()
                                'Add to log
                                _log.WriteWithTime(tableInfo.name.ToLower & " dropped")
                            Catch ex As Exception
                                'Doesn't matter that index didn't exist
                            End Try
                        End If
                    Next

                    ' One command object serves every drop for the table and is disposed only once
                    ' all of the table's drops have run.
                    postgisCommand.Dispose()
                    postgisCommand = Nothing

                    ' The connection is closed inside the loop, so the next table's iteration
                    ' reopens it.
                    _postgisConnection.Close()
                Case Enums.databaseType.SqlServer2005, Enums.databaseType.SqlServer
                    If Not _sqlConnection.State = ConnectionState.Open Then
                        _sqlConnection.Open()
                    End If

                    Dim sqlCommand As New SqlCommand
                    sqlCommand.Connection = _sqlConnection
                    sqlCommand.CommandTimeout = 0

                    ' SQL Server needs the form "DROP INDEX [index] ON [table]". Because
                    ' dbFormatObjectName upper-cases both parts, mytable gives "DROP INDEX
                    ' [MYTABLE_GEOMETRY_SIDX] ON [MYTABLE]".
                    If Not tableInfo.x1Column = "" Then
                        'Table has geometry so drop the geometry index first
                        Dim sqlDropIndex As String = "DROP INDEX [" & dbFormatObjectName(tableInfo.name) & dbFormatObjectName("_geometry_sidx") & _
                                    "] ON [" & dbFormatObjectName(tableInfo.name) & "]"
                        Try
                            sqlCommand.CommandText = sqlDropIndex
                            sqlCommand.ExecuteNonQuery()
                            'Add to log
                            _log.WriteWithTime(tableInfo.name.ToLower & " dropped")
                        Catch ex As Exception
                            'Doesn't matter that index didn't exist
                        End Try
                    End If

                    'Drop other table indexes
                    For Each column As columnInfo In tableInfo.columns
                        If column.indexed Then
                            ' The column name is formatted together with "_idx", so column uprn on
                            ' mytable becomes [MYTABLE_UPRN_IDX].
                            Dim sqlDropIndex As String = "DROP INDEX [" & dbFormatObjectName(tableInfo.name) & "_" & dbFormatObjectName(column.Name & "_idx") & _
                                        "] ON [" & dbFormatObjectName(tableInfo.name) & "]"
                            Try
                                sqlCommand.CommandText = sqlDropIndex
                                sqlCommand.ExecuteNonQuery()
                                'Add to log
                                _log.WriteWithTime(tableInfo.name.ToLower & " dropped")
                            Catch ex As Exception
                                'Doesn't matter that index didn't exist
                            End Try
                        End If
                    Next

                    sqlCommand.Dispose()
                    sqlCommand = Nothing

                    _sqlConnection.Close()
                ' Any other database type, such as Access or Oracle, drops nothing here and shows
                ' this message once for every table in the list.
                Case Else
                    MyMsgBox("Database support not implemented in DropPremiumIndexes()", MsgBoxStyle.Critical, _appName)
            End Select
        Next

        ' The tsvector indexes are dropped once, after all tables, whatever the database type.
        dropTsvectorIndexes()
    End Sub

    ''' <summary>
    ''' Drops and then recreate the views described in the model
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreatePremiumViews()
        'Create the Premium State (PAF) view
        If CheckBoxCreatePremiumViewPAF.Checked Then
            ' The view name comes from the text box. Empty text comes back from dbFormatObjectName
            ' as "", and that skips the whole view.
            Dim viewName As String = dbFormatObjectName(TextBoxPremiumViewNamePAF.Text)
            If viewName <> "" Then
                'Drop the view
                Dim dropViewSql As String = "DROP VIEW " & viewName
                ' The old view is dropped first so that the CREATE does not clash with a view of
                ' the same name. The drop's outcome is not checked before the create runs.
                ExecuteSql(dropViewSql, False, 0)

                ' Both record types must be mapped, because .name is read straight from
                ' getTableInfo's result. Type 21 gives the street side of the join and type 28 the
                ' dpa side.
                Dim streetTableName As String = dbFormatObjectName(getTableInfo("21").name)
                Dim dpaTableName As String = dbFormatObjectName(getTableInfo("28").name)

                'Create the view
                Dim createViewSql As New System.Text.StringBuilder
                createViewSql.Append("CREATE VIEW ")
                createViewSql.Append(viewName)
                ' The dpaddress column is selected first and qualified with the dpa table name,
                ' ahead of the generated column list.
                createViewSql.Append(" AS SELECT ")
                createViewSql.Append(dpaTableName)
                createViewSql.Append(".")
                createViewSql.Append(dbFormatObjectName("dpaddress"))
                createViewSql.Append(", ")

                ' The column lists are gathered in a separate builder, street columns first and
                ' then dpa columns. The tsvector fields are then appended straight onto the
                ' statement, in the same table order.
                Dim sb As New System.Text.StringBuilder
                addTableColumnNamesToSb(streetTableName, sb, True)
                addTableColumnNamesToSb(dpaTableName, sb, True)
                createViewSql.Append(sb.ToString)

                addTsvectorFieldsToSb(streetTableName, createViewSql)
                addTsvectorFieldsToSb(dpaTableName, createViewSql)

                ' The street table drives a LEFT JOIN on uprn. Every street row appears in the
                ' view, and the dpa columns are null where no dpa row shares its uprn.
                createViewSql.Append(" FROM ")
                createViewSql.Append(streetTableName)
                createViewSql.Append(" LEFT JOIN ")
                createViewSql.Append(dpaTableName)
                createViewSql.Append(" ON ")
                createViewSql.Append(streetTableName)
                createViewSql.Append(".uprn = ")
                createViewSql.Append(dpaTableName)
                createViewSql.Append(".uprn")

                ExecuteSql(createViewSql.ToString, True, 0)
            End If
        End If

        'Create the LPI view
        If CheckBoxCreatePremiumViewLPI.Checked Then
            ' The name is checked the same way as the first view: an empty name skips the drop and
            ' the create.
            Dim viewName As String = dbFormatObjectName(TextBoxPremiumViewNameLPI.Text)
            If viewName <> "" Then
                'Drop the view
                Dim dropViewSql As String = "DROP VIEW " & viewName
                ExecuteSql(dropViewSql, False, 0)

                ' All four record types must be mapped, for the same reason as in the first view.
                Dim streetTableName As String = dbFormatObjectName(getTableInfo("21").name)
                Dim lpiTableName As String = dbFormatObjectName(getTableInfo("24").name)
                Dim usrnTableName As String = dbFormatObjectName(getTableInfo("15").name)
                Dim utrnTableName As String = dbFormatObjectName(getTableInfo("31").name)

                'Create the view
                Dim createViewSql As New System.Text.StringBuilder
                createViewSql.Append("CREATE VIEW ")
                createViewSql.Append(viewName)
                createViewSql.Append(" AS SELECT ")

                ' The columns are listed in the order street, utrn, lpi, usrn, and the tsvector
                ' fields below follow the same order.
                Dim sb As New System.Text.StringBuilder
                addTableColumnNamesToSb(streetTableName, sb, True)
                addTableColumnNamesToSb(utrnTableName, sb, True)
                addTableColumnNamesToSb(lpiTableName, sb, True)
                addTableColumnNamesToSb(usrnTableName, sb, True)
                createViewSql.Append(sb.ToString)

                addTsvectorFieldsToSb(streetTableName, createViewSql)
                addTsvectorFieldsToSb(utrnTableName, createViewSql)
                addTsvectorFieldsToSb(lpiTableName, createViewSql)
                addTsvectorFieldsToSb(usrnTableName, createViewSql)

                createViewSql.Append(" FROM ")
                ' For Access the multi-table join is wrapped in nested brackets, giving "((usrn
                ' INNER JOIN lpi ON ...) LEFT OUTER JOIN street ON ...) LEFT OUTER JOIN utrn ON
                ' ...". Other databases get the same joins without brackets.
                If _databaseType = Enums.databaseType.Access Then
                    createViewSql.Append("((")
                End If
                ' The usrn table is inner-joined to lpi on usrn, so only lpi rows with a matching
                ' usrn row remain. The street and utrn tables are then attached as outer joins on
                ' uprn.
                createViewSql.Append(usrnTableName)
                createViewSql.Append(" INNER JOIN ")
                createViewSql.Append(lpiTableName)
                createViewSql.Append(" ON ")
                createViewSql.Append(usrnTableName)
                createViewSql.Append(".usrn = ")
                createViewSql.Append(lpiTableName)
                createViewSql.Append(".usrn")
                If _databaseType = Enums.databaseType.Access Then
                    createViewSql.Append(")")
                End If
                createViewSql.Append(" LEFT OUTER JOIN ")
                createViewSql.Append(streetTableName)
                createViewSql.Append(" ON ")
                createViewSql.Append(lpiTableName)
                createViewSql.Append(".uprn = ")
                createViewSql.Append(streetTableName)
                createViewSql.Append(".uprn")
                If _databaseType = Enums.databaseType.Access Then
                    createViewSql.Append(")")
                End If
                ' The utrn table is matched against the street table's uprn, not lpi's, so utrn
                ' values appear only where a street row was found.
                createViewSql.Append(" LEFT OUTER JOIN ")
                createViewSql.Append(utrnTableName)
                createViewSql.Append(" ON ")
                createViewSql.Append(utrnTableName)
                createViewSql.Append(".uprn = ")
                createViewSql.Append(streetTableName)
                createViewSql.Append(".uprn")
                ' The create is run with True as its second argument, while the drop above used
                ' False.
                ExecuteSql(createViewSql.ToString, True, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates SQL insert, update or delete statement for the given record
    ''' </summary>
    ''' <param name="fields">Array containing a single record</param>
    ''' <returns>SQL statement</returns>
    ''' <remarks></remarks>
    Private Function makeHandlePremiumRecordSql(ByVal fields() As String) As String
        ' fields(0) holds the record type. An unmapped type or a missing table gives "", so no
        ' statement is produced.
        Dim tableInfo As tableInfo = getTableInfo(fields(0))
        If IsNothing(tableInfo) Then
            Return ""
        End If
        Dim tableName As String = dbFormatObjectName(tableInfo.name)

        Dim sql As New System.Text.StringBuilder

        ' Record type 29 is always inserted; its change type in fields(1) is never read.
        If fields(0) = "29" Then
            'Just carry on processing aerial photo records regardless of the value of CHANGE_TYPE
            Dim columnNames As String = ""
            Dim values As String = ""
            Dim setClause As String = ""
            ' buildFieldAndValueStrings fills columnNames, values and setClause through its
            ' arguments. An empty columnNames means there is nothing to insert, so "" is returned.
            buildFieldAndValueStrings(tableInfo.columns, fields, tableInfo.fcColumnIndex, tableInfo.databaseFeatureCodeColumn, columnNames, values, setClause)
            If columnNames = "" Then
                Return ""
            End If

            'Build insert statement
            sql.Append("INSERT INTO ")
            sql.Append(tableName)
            sql.Append("( ")
            ' When geo-chunked, the tile column leads the column list and the tile name leads the
            ' values, so the two lists stay aligned. Single quotes are doubled, so a tile name A'1
            ' is written as 'A''1'.
            If _geoChunked Then
                sql.AppendFormat("{0}, ", _tileColumnName)
            End If
            sql.Append(columnNames)
            sql.Append(" ) VALUES (")
            If _geoChunked Then
                sql.AppendFormat("'{0}', ", _tileName.Replace("'", "''"))
            End If
            sql.Append(values)
            sql.Append(")")
        Else
            Select Case fields(1)
                Case "I"
                    'Build up the made up address if appropriate
                    Dim madeUpAddress As String = Nothing
                    ' Only record type 28 gets a made-up address. For other types it stays
                    ' Nothing, which VB treats as equal to "", so the dpaddress steps below are
                    ' skipped.
                    If fields(0) = "28" Then
                        madeUpAddress = makeUpAddress(fields)
                    End If

                    Dim columnNames As String = ""
                    Dim values As String = ""
                    Dim setClause As String = ""
                    buildFieldAndValueStrings(tableInfo.columns, fields, tableInfo.fcColumnIndex, tableInfo.databaseFeatureCodeColumn, columnNames, values, setClause)
                    If columnNames = "" Then
                        Return ""
                    End If

                    'Build insert statement
                    sql.Append("INSERT INTO ")
                    sql.Append(tableName)
                    sql.Append("( ")
                    If _geoChunked Then
                        sql.AppendFormat("{0}, ", _tileColumnName)
                    End If
                    ' dpaddress, and for Postgis also dpaddress_vector, go before the model's
                    ' columns. The values block further down must add its values in exactly this
                    ' order.
                    If fields(0) = "28" And madeUpAddress <> "" Then
                        'Add the made up address if appropriate. For a databases other than Postgis this object is handled in the model so is included in the setClause string. Would need to change this
                        'if other custom value fields are added to the model.
                        sql.Append(dbFormatObjectName("dpaddress") & ", ")
                        If _databaseType = Enums.databaseType.Postgis Then
                            sql.Append("dpaddress_vector, ")
                        End If
                    End If
                    sql.Append(columnNames)

                    ' A geometry column is added only when the table has x1Column and the record
                    ' carries coordinates. Access and SqlServer2005 never get one. A record
                    ' without coordinates gets no geometry column and is counted instead.
                    If Not tableInfo.x1Column = "" Then
                        If PremiumStreetBlupHasOsCoord(fields) Then
                            Select Case _databaseType
                                Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
                                    'Do nothing
                                Case Enums.databaseType.Postgis
                                    sql.Append(", geometry ")
                                Case Enums.databaseType.SqlServer
                                    sql.Append(", GEOMETRY ")
                                Case Enums.databaseType.Oracle
                                    sql.Append(", GEOMETRY ")
                                Case Else
                                    MyMsgBox("Database support not implemented in makeHandlePremiumRecordSql()", MsgBoxStyle.Critical, _appName)
                            End Select
                        Else
                            ' Counts the records of geometry tables that are inserted without
                            ' coordinates.
                            _noOsgbCoordsCounter += 1
                        End If
                    End If

                    sql.Append(" ) VALUES (")

                    If _geoChunked Then
                        sql.AppendFormat("'{0}', ", _tileName.Replace("'", "''"))
                    End If
                    If fields(0) = "28" And madeUpAddress <> "" Then
                        'Add the made up address if appropriate. For a databases other than Postgis this object is handled in the model so is included in the setClause string. Would need to change this
                        'if other custom value fields are added to the model.
                        sql.Append("'")
                        ' The address is quoted with its single quotes doubled. For Postgis the
                        ' same escaped text is passed to to_tsvector to fill dpaddress_vector.
                        sql.Append(madeUpAddress.Replace("'", "''"))
                        sql.Append("', ")
                        If _databaseType = Enums.databaseType.Postgis Then
                            sql.Append("to_tsvector('")
                            sql.Append(madeUpAddress.Replace("'", "''"))
                            sql.Append("'), ")
                        End If
                    End If
                    sql.Append(values)
                    ' This tests the same condition as the column list, so the geometry value is
                    ' present exactly when the geometry column was named and the column and value
                    ' counts match.
                    If Not tableInfo.x1Column = "" AndAlso PremiumStreetBlupHasOsCoord(fields) Then
                        Select Case _databaseType
                            Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
                                'Do nothing
                            Case Enums.databaseType.Postgis
                                ' Record type 11 takes its shape from the street start and end
                                ' coordinates. Start (100,200) and end (100,200) give
                                ' ST_SetSRID(ST_MakePoint(100, 200), 27700), while end (150,200)
                                ' gives LINESTRING(100 200,150 200). The fields are compared as
                                ' text, so "100" and "100.0" count as different and produce a
                                ' line.
                                If fields(0) = "11" Then
                                    'LLSG/BLPU/LPI record
                                    If fields(_addressBaseColumnNo.street_start_x_coordinate) = fields(_addressBaseColumnNo.street_end_x_coordinate) And _
                                            fields(_addressBaseColumnNo.street_start_y_coordinate) = fields(_addressBaseColumnNo.street_end_y_coordinate) Then
                                        'Points have the same coordinates so create a point
                                        sql.Append(", ST_SetSRID(ST_MakePoint( ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                        sql.Append(", ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                        sql.Append("), 27700)")
                                    Else
                                        'Points have different coordinates so create a line
                                        sql.Append(", ST_GeomFromText('LINESTRING(")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                        sql.Append(" ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                        sql.Append(",")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)))
                                        sql.Append(" ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate)))
                                        sql.Append(")', 27700)")
                                    End If
                                Else
                                    'Non-LLSG/BLPU/LPI record
                                    sql.Append(", ST_SetSRID(ST_MakePoint( ")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                    sql.Append(", ")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                    sql.Append("), 27700)")
                                End If
                            Case Enums.databaseType.SqlServer
                                ' For SQL Server, record type 11 always goes through
                                ' sqlServerLineClause with all four numbers. The point-or-line
                                ' test done for Postgis and Oracle is not made here.
                                If fields(0) = "11" Then
                                    'LLSG/BLPU/LPI record
                                    sql.Append(", ")
                                    sql.Append(sqlServerLineClause(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)), sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)), _
                                            sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)), sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate))))
                                Else
                                    'Non-LLSG/BLPU/LPI record
                                    sql.Append(", geometry::Point(")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                    sql.Append(", ")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                    sql.Append(", 0 )")
                                End If
                            Case Enums.databaseType.Oracle
                                If fields(0) = "11" Then
                                    'LLSG/BLPU/LPI record
                                    If fields(_addressBaseColumnNo.street_start_x_coordinate) = fields(_addressBaseColumnNo.street_end_x_coordinate) And _
                                            fields(_addressBaseColumnNo.street_start_y_coordinate) = fields(_addressBaseColumnNo.street_end_y_coordinate) Then
                                        'Points have the same coordinates so create a point
                                        sql.Append(", SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                        sql.Append(", ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                        sql.Append("))")
                                    Else
                                        'Points have different coordinates so create a line
                                        sql.Append(", SDO_GEOMETRY ( 2002, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 2, 1 ), SDO_ORDINATE_ARRAY ( ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                        sql.Append(",")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                        sql.Append(",")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)))
                                        sql.Append(",")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate)))
                                        sql.Append("))")
                                    End If
                                Else
                                    'Non-LLSG/BLPU/LPI record
                                    sql.Append(", SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                    sql.Append(", ")
                                    sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                    sql.Append("))")
                                End If
                            Case Else
                                MyMsgBox("Database support not implemented in makeHandlePremiumRecordSql()", MsgBoxStyle.Critical, _appName)
                        End Select
                    End If
                    ' This closing bracket ends the VALUES list in every database branch.
                    sql.Append(")")
                Case "U"
                    ' An update uses only setClause, so one throwaway variable takes both the
                    ' column and the value outputs.
                    Dim dummy As String = ""
                    Dim setClause As String = ""
                    buildFieldAndValueStrings(tableInfo.columns, fields, tableInfo.fcColumnIndex, tableInfo.databaseFeatureCodeColumn, dummy, dummy, setClause)
                    sql.Append("UPDATE ")
                    sql.Append(tableName)
                    sql.Append(" SET ")
                    ' On a geo-chunked load every update also rewrites the tile column with the
                    ' current tile name, placed before the model's assignments.
                    If _geoChunked Then
                        sql.AppendFormat("{0}='{1}', ", _tileColumnName, _tileName.Replace("'", "''"))
                    End If
                    sql.Append(setClause)

                    ' The geometry assignment follows the same rules as the insert, written as
                    ' "geometry=" assignments. A record without coordinates leaves the stored
                    ' geometry unchanged and is counted.
                    If Not tableInfo.x1Column = "" Then
                        If PremiumStreetBlupHasOsCoord(fields) Then
                            Select Case _databaseType
                                Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
                                    'Do nothing
                                Case Enums.databaseType.Postgis
                                    If fields(0) = "11" Then
                                        'LLSG/BLPU/LPI record
                                        If fields(_addressBaseColumnNo.street_start_x_coordinate) = fields(_addressBaseColumnNo.street_end_x_coordinate) And _
                                                fields(_addressBaseColumnNo.street_start_y_coordinate) = fields(_addressBaseColumnNo.street_end_y_coordinate) Then
                                            'Points have the same coordinates so create a point
                                            sql.Append(", geometry=ST_SetSRID(ST_MakePoint( ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                            sql.Append(", ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                            sql.Append("), 27700)")
                                        Else
                                            'Points have different coordinates so create a line
                                            sql.Append(", geometry=ST_GeomFromText('LINESTRING(")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                            sql.Append(" ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                            sql.Append(",")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)))
                                            sql.Append(" ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate)))
                                            sql.Append(")', 27700)")
                                        End If
                                    Else
                                        'Non-LLSG/BLPU/LPI record
                                        sql.Append(", geometry=ST_SetSRID(ST_MakePoint( ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                        sql.Append(", ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                        sql.Append("), 27700)")
                                    End If
                                Case Enums.databaseType.SqlServer
                                    If fields(0) = "11" Then
                                        'LLSG/BLPU/LPI record
                                        sql.Append(", GEOMETRY=")
                                        sql.Append(sqlServerLineClause(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)), sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)), _
                                                sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)), sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate))))
                                    Else
                                        'Non-LLSG/BLPU/LPI record
                                        sql.Append(", GEOMETRY=geometry::Point(")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                        sql.Append(", ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                        sql.Append(", 0 )")
                                    End If
                                Case Enums.databaseType.Oracle
                                    If fields(0) = "11" Then
                                        'LLSG/BLPU/LPI record
                                        If fields(_addressBaseColumnNo.street_start_x_coordinate) = fields(_addressBaseColumnNo.street_end_x_coordinate) And _
                                                fields(_addressBaseColumnNo.street_start_y_coordinate) = fields(_addressBaseColumnNo.street_end_y_coordinate) Then
                                            'Points have the same coordinates so create a point
                                            sql.Append(", GEOMETRY = SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                            sql.Append(", ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                            sql.Append("))")
                                        Else
                                            'Points have different coordinates so create a line
                                            sql.Append(", GEOMETRY = SDO_GEOMETRY ( 2002, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 2, 1 ), SDO_ORDINATE_ARRAY ( ")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_x_coordinate)))
                                            sql.Append(",")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_start_y_coordinate)))
                                            sql.Append(",")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_x_coordinate)))
                                            sql.Append(",")
                                            sql.Append(sqlNumber(fields(_addressBaseColumnNo.street_end_y_coordinate)))
                                            sql.Append("))")
                                        End If
                                    Else
                                        'Non-LLSG/BLPU/LPI record
                                        sql.Append(", GEOMETRY = SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.x_coordinate)))
                                        sql.Append(", ")
                                        sql.Append(sqlNumber(fields(_addressBaseColumnNo.y_coordinate)))
                                        sql.Append("))")
                                    End If
                                Case Else
                                    MyMsgBox("Database support not implemented in makeHandlePremiumRecordSql()", MsgBoxStyle.Critical, _appName)
                            End Select
                        Else
                            _noOsgbCoordsCounter += 1
                        End If
                    End If

                    ' The WHERE clause comes from the table's primary key columns. getFieldIndex
                    ' gives one position that serves both tableInfo.columns and fields, and -1
                    ' skips a key. For keys uprn=123 and a quoted code O'K it gives "uprn=123 AND
                    ' code='O''K'".
                    sql.Append(" WHERE ")
                    Dim i As Integer = 0
                    For Each columnName As String In tableInfo.pkColumnNames
                        Dim index As Integer = getFieldIndex(tableInfo, columnName.ToLower)
                        If index <> -1 Then
                            If i > 0 Then
                                sql.Append(" AND ")
                            End If
                            ' The key column name is written as listed in pkColumnNames, without
                            ' dbFormatObjectName.
                            sql.Append(columnName)
                            sql.Append("=")
                            If tableInfo.columns(index).valueMustBeQuoted Then
                                sql.Append("'")
                                sql.Append(Replace(fields(index), "'", "''"))
                                sql.Append("'")
                            Else
                                sql.Append(sqlNumber(fields(index)))
                            End If
                            i += 1
                        End If
                    Next
                ' A delete matches the row by its primary key values only, built the same way as
                ' the update's WHERE. None of the other fields are read.
                Case "D"
                    sql.Append("DELETE FROM ")
                    sql.Append(tableName)
                    sql.Append(" WHERE ")
                    Dim i As Integer = 0
                    For Each columnName As String In tableInfo.pkColumnNames
                        Dim index As Integer = getFieldIndex(tableInfo, columnName.ToLower)
                        If index <> -1 Then
                            If i > 0 Then
                                sql.Append(" AND ")
                            End If
                            sql.Append(columnName)
                            sql.Append("=")
                            If tableInfo.columns(index).valueMustBeQuoted Then
                                sql.Append("'")
                                sql.Append(Replace(fields(index), "'", "''"))
                                sql.Append("'")
                            Else
                                sql.Append(sqlNumber(fields(index)))
                            End If
                            i += 1
                        End If
                    Next
                ' Unknown change types are reported, and "" tells the caller there is no statement
                ' to run.
                Case Else
                    MyMsgBox("Unrecognised CHANGE_TYPE_CODE: " & fields(_colIndexChangeType), MsgBoxStyle.Critical, _appName)
                    Return ""
            End Select
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Looks up the table in two steps. The first mapping whose recordType matches gives a
    ''' lower-cased table name, then the first table whose name matches it ignoring case is
    ''' returned. For example, type "21" mapped to "Street" finds a table named "STREET". Returns
    ''' Nothing when there is no mapping, when the mapping has an empty name, or when no table
    ''' matches.
    ''' </summary>
    Private Function getTableInfo(ByVal recordType As String) As tableInfo
        Dim tableName As String = ""
        For Each item As recordMapping In _recordMappings
            If item.recordType = recordType Then
                tableName = item.tableName.ToLower
                Exit For
            End If
        Next

        If tableName = "" Then
            Return Nothing
        End If

        For Each tableInfo As tableInfo In _addressBaseTables
            If tableInfo.name.ToLower = tableName Then
                Return tableInfo
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the numeric field value formatted as an SQL number literal
    ''' </summary>
    ''' <param name="value">The numeric field value</param>
    ''' <returns>Invariant culture text of the number</returns>
    ''' <remarks></remarks>
    Private Function sqlNumber(ByVal value As String) As String
        Dim number As Decimal
        ' NumberStyles.Float with the invariant culture accepts a leading sign, a '.' decimal
        ' point, an exponent and surrounding spaces, but no thousands separator. So "1,000" throws
        ' whatever the machine's culture, as do Nothing and "". The FormatException passes up to
        ' the statement builder's caller.
        If value Is Nothing OrElse Not Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
            Throw New FormatException("Invalid numeric value: " & value)
        End If
        ' Decimal keeps the scale but drops leading zeros, so "0450.10" becomes "450.10" and is
        ' always written with a '.' separator.
        Return number.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the correctly formatted version of the object name, based on the type of database being used
    ''' </summary>
    ''' <param name="objectName">The original object name</param>
    ''' <returns>Formatted version of the object name</returns>
    ''' <remarks></remarks>
    Private Function dbFormatObjectName(ByVal objectName As String) As String
        ' An empty name returns "" before any database check, and callers such as
        ' CreatePremiumViews treat "" as no name.
        If objectName = "" Then
            Return ""
        End If

        Select Case _databaseType
            Case Enums.databaseType.Access
                'Database is MSAccess
                Return objectName.ToUpper
            ' Postgis folds unquoted names to lower case, so lower-casing here keeps the name the
            ' same as the server sees it.
            Case Enums.databaseType.Postgis
                'Database is Postgis, not handling colons in lower case, non-quoted object names are folded to lower case
                Return objectName.ToLower
            Case Enums.databaseType.Oracle
                'Database is Oracle
                'Table, view and column names should be of maximum length 30
                If objectName.Length > 30 Then
                    Return Strings.Left(objectName.ToUpper, 30)
                Else
                    Return objectName.ToUpper
                End If
            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                Return objectName.ToUpper
        End Select

        ' Only reached for a database type not covered above. It shows the message and returns "",
        ' the same value as for an empty name.
        MyMsgBox("Database support not implemented in dbFormatObjectName()", MsgBoxStyle.Critical, _appName)
        Return ""
    End Function

    ''' <summary>
    ''' Returns the correctly formatted version of the field name, based on the type of database being used
    ''' </summary>
    ''' <param name="fieldName">The original field name</param>
    ''' <returns>Formatted version of the field name</returns>
    ''' <remarks></remarks>
    Private Function dbFormatFieldName(ByVal fieldName As String) As String
        ' Unlike dbFormatObjectName, an empty name is not handled on its own. Access names are
        ' wrapped in square brackets, and the other databases only change case.
        Select Case _databaseType
            Case Enums.databaseType.Access
                'Database is MSAccess
                Return "[" & fieldName.ToUpper & "]"
            Case Enums.databaseType.Postgis
                'Database is Postgis, not handling colons in lower case
                Return fieldName.ToLower
            Case Enums.databaseType.Oracle
                'Database is Oracle
                'Field names should be of maximum length 30
                If fieldName.Length > 30 Then
                    Return Strings.Left(fieldName.ToUpper, 30)
                Else
                    Return fieldName.ToUpper
                End If
            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                Return fieldName.ToUpper
        End Select

        ' Any other database type gets a message and an empty field name.
        MyMsgBox("Database support not implemented in dbFormatFieldName()", MsgBoxStyle.Critical, _appName)
        Return ""
    End Function

End Class
