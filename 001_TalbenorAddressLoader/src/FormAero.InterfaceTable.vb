' Builds one denormalised interface table in the target database by joining several loaded address
' tables, then indexes it and fills extra columns. CreatePremiumInterfaceTable drives the steps in
' order. It re-reads the column info into _addressBaseTables and drops any existing interface
' table. createInterfaceTable then runs the CREATE TABLE and key setup and hands back the
' INSERT...SELECT, which the driver executes. After that come ordinary indexes, registration, a
' spatial index, optional concatenated LPI addresses, cross-reference columns and tsvector
' indexes. SQL text is shaped per _databaseType through the dbFormat* helpers, and the column
' lists from getColumnDetailsForInterfaceTable stay position-aligned across the CREATE, INSERT and
' SELECT parts.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Talbenor.AddressLoader.Enums

Partial Public Class FormAero
    Inherits Form

    ''' <summary>
    ''' Runs the whole build on the form's thread. Application.DoEvents lets UI events run, so
    ''' _loadStatus can turn cancelled mid-way and is re-checked after the address step. Unless the
    ''' column-info read throws, it always ends by setting _loadStatus to complete and saving the
    ''' current format and table definitions, whether the build succeeded, failed or was cancelled.
    ''' </summary>
    Private Sub CreatePremiumInterfaceTable()

        addToBothLogs("Creating interface table", True)
        PanelFinishPageInfo.Visible = False
        LabelFinishPageHelp.Text = ""
        _loadStatus = loadStatus.inProgress

        ' With no target format chosen yet, the current data format is used, so the next
        ' assignment leaves _addressdata unchanged in that case.
        If (_targetTableFormat = addressBase.None) Then _targetTableFormat = _addressdata

        'Re-read the column info for the existing data
        _addressdata = _targetTableFormat
        ' This fills _addressBaseTables, which getTableInfo, getInterfaceTableName and
        ' getInterfaceXrefColumns all read. It must therefore run before any of them, and a
        ' failure here is the only case that throws instead of returning.
        If Not readColumnsInfoFile(_addressdata, _addressBaseTables, Nothing) Then
            Throw New Exception("Unable to read columns info file in CreatePremiumInterfaceTable")
        End If

        ' For both SQL Server types each table definition gets a DataTable built from its column
        ' definitions, stored in its td member.
        If _databaseType = databaseType.SqlServer Or _databaseType = databaseType.SqlServer2005 Then
            For j = 0 To _addressBaseTables.Count - 1
                _addressBaseTables(j).td = makeDatatable(_addressBaseTables(j))
            Next
        End If

        ' Holds the interface column names later read by buildGetInterfaceAddressFieldsSql. It is
        ' built only after _addressdata has been settled above.
        _addressBaseColumnNo = New addressBaseColumnNo(_addressdata)

        'Drop the premium interface table, if it exists
        dropPremiumInterfaceTable()

        'Create the premium interface table and populate it
        Dim interfaceTableName As String = getInterfaceTableName()
        ' createInterfaceTable executes only the CREATE TABLE and key setup and returns the
        ' INSERT...SELECT here by reference. Running the insert afterwards means the identity,
        ' sequence default or trigger already exists, so each inserted row gets a pk value.
        Dim appendSql As String = ""
        Dim fieldsToIndex As New List(Of String)
        Dim tsvectorFields As New List(Of String)
        ' A False result skips the insert, indexing and enrichment; only the final status updates
        ' still run.
        If createInterfaceTable(interfaceTableName, appendSql, fieldsToIndex, tsvectorFields) Then
            If ExecuteSql(appendSql, True, 0) Then
                'Index the standard fields
                addTableIndexes(interfaceTableName, fieldsToIndex)
                ' Registration runs after the data is loaded; its result is not checked.
                registerTable(interfaceTableName)
                'Create spatial index
                addTableSpatialIndex(interfaceTableName, "geometry")

                ' The list is reused for a second index round: the delivery-point address column
                ' always, plus the LPI address column only when it was populated and not
                ' cancelled.
                fieldsToIndex.Clear()
                fieldsToIndex.Add(_dpAddressColumn)

                ' Runs started from the command line always get concatenated LPI addresses,
                ' whatever the saved setting says.
                If My.Settings.InterfaceTableConcatenatedAddresses Or _gvRunFromCommandLine Then
                    'Create the LPI address fields
                    AddToLog("Adding concatenated LPI addresses")
                    _log.WriteWithTime("Adding concatenated LPI addresses")
                    Application.DoEvents()
                    populateInterfaceTableAddressFields(interfaceTableName)
                    ' The status is read again because the population call may end with the load
                    ' cancelled.
                    If _loadStatus <> loadStatus.cancelled Then
                        fieldsToIndex.Add(_lpiAddressColumn)
                    End If
                End If

                ' On cancel, the address-column indexes, cross-reference columns and tsvector
                ' indexes are all skipped.
                If _loadStatus <> loadStatus.cancelled Then
                    addTableIndexes(interfaceTableName, fieldsToIndex)
                    'Populate xref columns
                    populateInterfaceTableXrefColumns(interfaceTableName)
                    createTsvectorIndexes(interfaceTableName)
                    addToBothLogs("Interface table created", True)
                Else
                    addToBothLogs("Interface table creation was cancelled", True)
                End If
            Else
                ' _exceptionMessage holds the error text left by the failed ExecuteSql of the
                ' INSERT.
                MyMsgBox("Error creating interface table" & vbCrLf & _exceptionMessage, MsgBoxStyle.Exclamation, _appName)
            End If
        End If

        _loadStatus = loadStatus.complete
        _targetTableFormat = _addressdata
        _targetTableDefinitions = _addressBaseTables
    End Sub

    ''' <summary>
    ''' Copies CROSS_REFERENCE values from the "23" table into the interface table's cross-reference
    ''' columns, one UPDATE per source value, joined on UPRN and filtered by SOURCE. It runs one
    ''' statement at a time so progress can be logged per source. Only columns whose UPDATE
    ''' succeeded are indexed at the end.
    ''' </summary>
    Private Sub populateInterfaceTableXrefColumns(ByVal interfaceTableName As String)

        Dim xrefCols As List(Of String) = getInterfaceXrefColumns()
        ' With no cross-reference values configured there is nothing to fill and no index round.
        If xrefCols.Count = 0 Then Exit Sub

        Dim xrefTableName As String = dbFormatObjectName(getTableInfo("23").name)

        Dim interfaceFieldNames As New List(Of String)
        Dim interfaceFieldAliases As New List(Of String)
        Dim interfaceFieldTypes As New List(Of String)
        Dim interfaceFieldsToIndex As New List(Of String)
        ' Aliases for table "21" are generated exactly as in createInterfaceTable, so the UPRN
        ' alias found below matches the real column name. The other three lists are filled but not
        ' used here.
        getColumnDetailsForInterfaceTable("21", interfaceFieldNames, interfaceFieldAliases, interfaceFieldTypes, interfaceFieldsToIndex)

        'Find the UPRN column of the interface table
        Dim uprnColumn As String = ""
        ' Takes the first alias ending in "uprn", ignoring case. If none matches, uprnColumn stays
        ' empty.
        For Each colName In interfaceFieldAliases
            If colName.ToLower.EndsWith("uprn") Then
                uprnColumn = colName
                Exit For
            End If
        Next

        'This query is quite involved and can be quite slow, so it is useful to be able to follow what is going on, so we will do them one at a time.

        Dim fieldsToIndex2 As New List(Of String)
        For n As Integer = 0 To xrefCols.Count - 1
            Dim sourceCode As String = xrefCols(n)

            'Determine the UPDATE statement datafields
            Dim xrefColumnTitle As String = sourceCode
            ' Titles starting with a digit get an "X" prefix, the same rule used when the columns
            ' were created at table build, so the names match. For example, source "1ABC" fills
            ' column "X1ABC".
            If Regex.IsMatch(xrefColumnTitle, "^\d.*") Then
                xrefColumnTitle = "X" & xrefColumnTitle
            End If
            ' The source code goes into a quoted SQL literal, so each single quote is doubled: O'B
            ' becomes 'O''B'.
            Dim sourceValue As String = sourceCode.Replace("'", "''")

            'Build the UPDATE statement
            Dim appendSql As String = ""
            ' Each dialect needs its own UPDATE-with-join form: Access uses UPDATE ... INNER JOIN,
            ' PostGIS and SQL Server use UPDATE ... FROM, and Oracle uses a correlated subquery.
            ' The Oracle form assigns every row, giving NULL where no cross-reference matches.
            Select Case _databaseType
                Case databaseType.Access
                    appendSql = String.Format("UPDATE {0} INNER JOIN {1} ON {0}.{2} = {1}.UPRN SET {0}.{3} = {1}.CROSS_REFERENCE WHERE {1}.SOURCE='{4}'", dbFormatObjectName(interfaceTableName), dbFormatObjectName(xrefTableName), dbFormatFieldName(uprnColumn), dbFormatFieldName(xrefColumnTitle), sourceValue)
                Case databaseType.Postgis, databaseType.SqlServer, databaseType.SqlServer2005
                    appendSql = String.Format("UPDATE {0} SET {3} = {1}.CROSS_REFERENCE FROM {1} WHERE {0}.{2} = {1}.UPRN AND {1}.SOURCE='{4}'", dbFormatObjectName(interfaceTableName), dbFormatObjectName(xrefTableName), dbFormatFieldName(uprnColumn), dbFormatFieldName(xrefColumnTitle), sourceValue)
                Case databaseType.Oracle
                    appendSql = String.Format("UPDATE {0} A SET A.{3} = (SELECT CROSS_REFERENCE FROM {1} X WHERE (A.{2} = X.UPRN) AND SOURCE='{4}')", dbFormatObjectName(interfaceTableName), dbFormatObjectName(xrefTableName), dbFormatFieldName(uprnColumn), dbFormatFieldName(xrefColumnTitle), sourceValue)
                Case Else
                    MyMsgBox("Database support not implemented in populateInterfaceTableXrefColumns()", MsgBoxStyle.Critical, _appName)
            End Select

            Cursor.Current = Cursors.WaitCursor
            _log.WriteWithTime("Creating X-ref: " & sourceCode)
            AddToLog("Creating X-ref: " & sourceCode)
            ' A failed source is logged and left unindexed, and the loop carries on with the next
            ' source.
            If ExecuteSql(appendSql, False, 0) Then
                fieldsToIndex2.Add(xrefColumnTitle)
            Else
                _log.WriteWithTime("Error: " & _exceptionMessage)
            End If
            Cursor.Current = Cursors.Default
        Next

        addTableIndexes(interfaceTableName, fieldsToIndex2)
    End Sub

    ''' <summary>
    ''' Drops the current interface table before rebuilding. The result is discarded, so a table
    ''' that does not exist yet does not stop the build. An empty name, meaning no definition ends
    ''' in "interface", skips the drop.
    ''' </summary>
    Private Sub dropPremiumInterfaceTable()

        Dim interfaceTableName As String = getInterfaceTableName()

        If interfaceTableName <> "" Then
            ExecuteSql("DROP TABLE " & dbFormatObjectName(interfaceTableName), False, 0)
        End If
    End Sub

    ''' <summary>
    ''' Builds the CREATE TABLE and INSERT...SELECT from the same parallel column lists, then
    ''' executes the CREATE and sets up primary-key generation for the dialect. The INSERT comes
    ''' back through appendSql unexecuted. fieldsToIndex receives the aliases flagged for indexing,
    ''' and tsvectorFields receives the PostGIS tsvector column names. It returns True only when the
    ''' CREATE and every key-setup step succeed.
    ''' </summary>
    Private Function createInterfaceTable(ByVal interfaceTableName As String, ByRef appendSql As String, ByRef fieldsToIndex As List(Of String), ByRef tsvectorFields As List(Of String)) As Boolean
        Dim returnValue As Boolean

        Dim createInterfaceTableSql As String = ""

        'Get the table names we will be joining
        Dim blpuTableName As String = dbFormatObjectName(getTableInfo("21").name)
        Dim lpiTableName As String = dbFormatObjectName(getTableInfo("24").name)
        Dim streetTableName As String = dbFormatObjectName(getTableInfo("11").name)
        Dim streetDescriptorTableName As String = dbFormatObjectName(getTableInfo("15").name)
        Dim organisationTableName As String = dbFormatObjectName(getTableInfo("31").name)
        Dim crossReferenceTableName As String = dbFormatObjectName(getTableInfo("23").name)
        Dim classificationTableName As String = dbFormatObjectName(getTableInfo("32").name)
        Dim deliveryPointTableName As String = dbFormatObjectName(getTableInfo("28").name)

        ' Cleared so the caller gets only this table's index columns. The
        ' getColumnDetailsForInterfaceTable calls below append to it rather than reset it.
        fieldsToIndex.Clear()

        'Parallel lists defining the generated address columns
        Dim fieldNames As New List(Of String)
        Dim fieldAliases As New List(Of String)
        Dim fieldTypes As New List(Of String)

        '------Column details for the interface table
        getColumnDetailsForInterfaceTable("21", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("24", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("11", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("15", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("31", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("28", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)
        getColumnDetailsForInterfaceTable("32", fieldNames, fieldAliases, fieldTypes, fieldsToIndex)

        '------------------------------------------------------------------------------
        'Start coding the from clause in the INSERT statement

        Dim fromClauseSql As New StringBuilder
        ' The five opening brackets close one by one before each following join, nesting the joins
        ' the way Access SQL requires. BLPU and LPI rows must match through the inner join. Every
        ' other table is left-joined, so a missing street, organisation, delivery point or
        ' classification leaves NULLs, and several matches duplicate the row.
        fromClauseSql.Append(" FROM (((((")
        fromClauseSql.Append(blpuTableName)
        fromClauseSql.Append(" INNER JOIN ")
        fromClauseSql.Append(lpiTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(blpuTableName)
        fromClauseSql.Append(".UPRN = ")
        fromClauseSql.Append(lpiTableName)
        fromClauseSql.Append(".UPRN) LEFT JOIN ")
        fromClauseSql.Append(streetTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(lpiTableName)
        fromClauseSql.Append(".USRN = ")
        fromClauseSql.Append(streetTableName)
        fromClauseSql.Append(".USRN) LEFT JOIN ")
        fromClauseSql.Append(streetDescriptorTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(lpiTableName)
        fromClauseSql.Append(".USRN = ")
        fromClauseSql.Append(streetDescriptorTableName)
        fromClauseSql.Append(".USRN) LEFT JOIN ")
        fromClauseSql.Append(organisationTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(blpuTableName)
        fromClauseSql.Append(".UPRN = ")
        fromClauseSql.Append(organisationTableName)
        fromClauseSql.Append(".UPRN) LEFT JOIN ")
        fromClauseSql.Append(deliveryPointTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(blpuTableName)
        fromClauseSql.Append(".UPRN = ")
        fromClauseSql.Append(deliveryPointTableName)
        fromClauseSql.Append(".UPRN) LEFT JOIN ")
        fromClauseSql.Append(classificationTableName)
        fromClauseSql.Append(" ON ")
        fromClauseSql.Append(blpuTableName)
        fromClauseSql.Append(".UPRN = ")
        fromClauseSql.Append(classificationTableName)
        fromClauseSql.Append(".UPRN")

        '------------------------------------------------------------------------------
        'Start coding the INSERT statement.

        Dim sql As New StringBuilder
        ' Insert column order is: delivery-point address, the generated aliases, feature_code,
        ' geometry (not for Access or SQL Server 2005), then the PostGIS tsvector columns. The
        ' SELECT list below must follow the same order. pk and the LPI address column are left out
        ' because they are filled by the key mechanism and by the later address step.
        sql.Append("INSERT INTO ")
        sql.Append(interfaceTableName)
        sql.Append(" ( ")
        sql.Append(dbFormatObjectName(_dpAddressColumn))

        For c = 0 To fieldNames.Count - 1
            sql.Append(", ")
            sql.Append(fieldAliases(c))
        Next

        sql.Append(", ")
        sql.Append(dbFormatObjectName("feature_code"))

        'Ms Access does not have geometry columns
        If _databaseType <> databaseType.Access And _databaseType <> databaseType.SqlServer2005 Then
            sql.Append(", ")
            sql.Append(dbFormatObjectName("geometry"))
        End If

        Dim tsvectorAddressColumns As String = ""
        Dim tsvectorValues As New List(Of String)
        If _databaseType = databaseType.Postgis Then
            ' Returns the column-definition text for the CREATE statement and fills the value
            ' expressions and column names. Each value is wrapped in to_tsvector in the SELECT.
            tsvectorAddressColumns = getTsvectorColumnsForCreateInterfaceTable(tsvectorValues, tsvectorFields)
            For Each field In tsvectorFields
                sql.Append(", ")
                sql.Append(field)
            Next
        End If

        sql.Append(" ) SELECT ")
        ' The delivery-point address comes from the left-joined delivery point table, so it is
        ' NULL where a BLPU has no delivery point.
        sql.Append(deliveryPointTableName)
        sql.Append(".")
        sql.Append(dbFormatObjectName(_dpAddressColumn))

        For c = 0 To fieldNames.Count - 1
            sql.Append(", ")
            sql.Append(fieldNames(c))
        Next

        sql.Append(", ")
        sql.Append(classificationTableName)
        sql.Append(".")
        sql.Append(dbFormatFieldName("feature_code"))

        'Ms Access does not have geometry columns
        If _databaseType <> databaseType.Access And _databaseType <> databaseType.SqlServer2005 Then
            sql.Append(", ")
            sql.Append(blpuTableName)
            sql.Append(".")
            sql.Append(dbFormatObjectName("geometry"))
        End If

        If _databaseType = databaseType.Postgis Then
            For Each value In tsvectorValues
                sql.Append(", to_tsvector(")
                sql.Append(value)
                sql.Append(")")
            Next
        End If

        sql.Append(fromClauseSql.ToString)

        'Return the INSERT statement
        appendSql = sql.ToString

        '------------------------------------------------------------------------------
        'Start coding the CREATE TABLE statement
        'Interface table

        Dim createSql As New StringBuilder
        createSql.Append("CREATE TABLE ")
        createSql.Append(dbFormatObjectName(interfaceTableName))
        createSql.Append(" (")
        Dim isPk As Boolean = False
        createSql.Append(dbFormatObjectName("pk"))
        createSql.Append(" ")
        ' Key column per dialect: Access uses the helper's identity type, SQL Server uses
        ' identity(1,1), and the other databases use a plain integer that is filled later by a
        ' sequence (PostGIS) or a trigger (Oracle).
        If _databaseType = databaseType.Access Then
            createSql.Append(dbFormatFieldType("identity", isPk))
        ElseIf _databaseType = databaseType.SqlServer Or _databaseType = databaseType.SqlServer2005 Then
            createSql.Append("int identity (1,1) NOT NULL")
        Else
            createSql.Append(dbFormatFieldType("integer", isPk))
        End If

        ' Both address columns are 255-character text. The LPI one stays empty until
        ' populateInterfaceTableAddressFields runs.
        createSql.Append(", ")
        createSql.Append(dbFormatObjectName(_lpiAddressColumn))
        createSql.Append(" ")
        createSql.Append(dbFormatFieldType("character varying(255)", isPk))
        createSql.Append(", ")
        createSql.Append(dbFormatObjectName(_dpAddressColumn))
        createSql.Append(" ")
        createSql.Append(dbFormatFieldType("character varying(255)", isPk))

        For c = 0 To fieldNames.Count - 1
            createSql.Append(", ")
            createSql.Append(fieldAliases(c))
            createSql.Append(" ")
            createSql.Append(fieldTypes(c))
        Next

        createSql.Append(", ")
        createSql.Append(dbFormatObjectName("feature_code"))
        createSql.Append(" ")
        createSql.Append(dbFormatFieldType("integer", isPk))

        'Add the geometry column here
        Select Case _databaseType
            Case databaseType.Postgis
                createSql.Append(", geometry geometry")
            Case databaseType.SqlServer
                createSql.Append(", GEOMETRY GEOMETRY")
            Case databaseType.Oracle
                createSql.Append(", GEOMETRY MDSYS.SDO_GEOMETRY")
            Case databaseType.Access, databaseType.SqlServer2005
                'MS-Access doesn't have a geometry column
            Case Else
                MyMsgBox("Database support not implemented in createInterfaceTable()", MsgBoxStyle.Critical, _appName)
        End Select

        'Add the X-ref columns here
        Dim xrefCols As List(Of String) = getInterfaceXrefColumns()
        ' Each cross-reference column is 50-character text named with the same "X" prefix rule as
        ' populateInterfaceTableXrefColumns, which fills these columns after the insert.
        For x = 0 To xrefCols.Count - 1
            createSql.Append(", ")
            'Determine the INSERT statement datafields
            Dim xrefField As String = xrefCols(x)
            If Regex.IsMatch(xrefField, "^\d.*") Then
                xrefField = "X" & xrefField
            End If
            createSql.Append(dbFormatFieldName(xrefField))
            createSql.Append(" ")
            createSql.Append(dbFormatFieldType("character varying(50)", isPk))
        Next

        'Add the tsvector field
        If _databaseType = databaseType.Postgis AndAlso tsvectorAddressColumns <> "" Then
            createSql.Append(", ")
            createSql.Append(tsvectorAddressColumns)
        End If

        'Add the primary key constraint (directly following the last created column)
        createSql.Append(", CONSTRAINT ")
        createSql.Append(dbFormatObjectName(interfaceTableName & "_pkey"))
        createSql.Append(" PRIMARY KEY (")
        createSql.Append(dbFormatObjectName("pk"))
        createSql.Append(")")

        'Add the geometry/srid constraint
        If _databaseType = databaseType.Postgis Then
            ' On PostGIS, every inserted geometry must carry SRID 27700 or the insert fails.
            createSql.Append(", CONSTRAINT enforce_srid_geometry CHECK (st_srid(geometry) = 27700)")
        End If

        'End the create statement
        createSql.Append(" )")

        'Create the CREATE TABLE string
        createInterfaceTableSql = createSql.ToString

        ' Once the CREATE succeeds, only PostGIS and Oracle need extra key objects. Any failing
        ' step returns False but leaves the new table in place; the next build's drop step removes
        ' it.
        If ExecuteSql(createInterfaceTableSql, True, 0) Then
            'Create the PK sequence for tables where it is not an identity or similar
            Select Case _databaseType
                Case databaseType.Access, databaseType.SqlServer, databaseType.SqlServer2005
                    returnValue = True
                Case databaseType.Postgis
                    Dim sequenceName As String = interfaceTableName & "_seq"
                    Dim dropSql As String = "DROP SEQUENCE " & sequenceName
                    ' The result of dropping an old sequence is not checked, so a first run
                    ' without one carries on.
                    isPk = ExecuteSql(dropSql, False, 0)

                    Dim createSqlPostgis As String = "CREATE SEQUENCE " & sequenceName
                    If ExecuteSql(createSqlPostgis, True, 0) Then
                        ' The table has no rows yet, so this UPDATE changes nothing; the column
                        ' default set next is what numbers the rows later inserted.
                        Dim updateSql As String = "UPDATE " & interfaceTableName & " SET pk = nextval('" & sequenceName & "')"
                        If ExecuteSql(updateSql, True, 0) Then
                            Dim alterSql As String = "ALTER TABLE " & interfaceTableName & " ALTER COLUMN pk SET DEFAULT nextval('" & sequenceName & "')"
                            If ExecuteSql(alterSql, True, 0) Then
                                returnValue = True
                                Return returnValue
                            End If
                        End If
                    End If
                    returnValue = False

                Case databaseType.Oracle
                    Dim sequenceName As String = interfaceTableName & "_SEQ"
                    Dim dropSql As String = "DROP SEQUENCE " & sequenceName
                    isPk = ExecuteSql(dropSql, False, 0)

                    ' The Oracle sequence starts at 1000, so Oracle pk values begin at 1000 rather
                    ' than 1; the trigger draws the next value for each inserted row.
                    Dim createSqlOracle As String = String.Format("CREATE SEQUENCE {0} START WITH 1000 INCREMENT BY 1 NOCACHE NOCYCLE", sequenceName)
                    If ExecuteSql(createSqlOracle, True, 0) Then
                        Dim triggerName As String = interfaceTableName & "_PK_TRIG"
                        Dim triggerSql As String = String.Format("CREATE OR REPLACE TRIGGER {0} BEFORE INSERT ON {1} FOR EACH ROW BEGIN SELECT {2}.NEXTVAL INTO :NEW.PK FROM DUAL; END;", triggerName, interfaceTableName, sequenceName)
                        If ExecuteSql(triggerSql, True, 0) Then
                            returnValue = True
                            Return returnValue
                        End If
                    End If
                    returnValue = False

                Case Else
                    MyMsgBox("Database support not implemented in createInterfaceTable()", MsgBoxStyle.Critical, _appName)
                    returnValue = False
            End Select
        Else
            returnValue = False
        End If
        Return returnValue
    End Function

    'Parallel lists in 1-1 correspondence
    Private Sub getColumnDetailsForInterfaceTable(ByVal recordNo As String, ByRef fieldNames As List(Of String), ByRef fieldAliases As List(Of String), ByRef fieldTypes As List(Of String), ByRef fieldsToIndex As List(Of String))
        Dim tableInfo As tableInfo = getTableInfo(recordNo)
        Dim tableName As String = dbFormatObjectName(tableInfo.name)
        Dim stdTableName As String = dbFormatObjectName(tableInfo.nameWithoutPrefix)
        Dim colAliases As New List(Of String)
        For Each column As columnInfo In tableInfo.columns
            If column.includeInPremiumInterfaceTable And column.dataType.ToUpper <> "OMIT" Then
                fieldNames.Add(tableName & "." & dbFormatFieldName(column.Name))
                fieldTypes.Add(dbFormatFieldType(column.dataType, False))
                Dim aliasCol As String = dbFormatObjectName(stdTableName & "_" & column.Name)
                ' An alias already used in this call has its trailing characters replaced by a
                ' counter, keeping the length. Assuming the formatted name is plain, a second
                ' "lpi_name" becomes "lpi_nam1", a third "lpi_nam2", and the tenth clash
                ' "lpi_na10".
                If IsInStringList(colAliases, aliasCol) Then
                    Dim k As Integer = 1
                    Dim j As Boolean = False
                    While Not j
                        Dim strK As String = CStr(k)
                        Dim newAliasCol As String = aliasCol.Substring(0, aliasCol.Length - strK.Length) & strK
                        If Not IsInStringList(colAliases, newAliasCol) Then
                            colAliases.Add(newAliasCol)
                            fieldAliases.Add(newAliasCol)
                            ' The index flag is applied to the final, de-duplicated alias so the
                            ' index names a real column.
                            If column.indexInPremiumInterfaceTable Then fieldsToIndex.Add(newAliasCol)
                            j = True
                        Else
                            k += 1
                        End If
                    End While
                Else
                    colAliases.Add(aliasCol)
                    fieldAliases.Add(aliasCol)
                    If column.indexInPremiumInterfaceTable Then fieldsToIndex.Add(aliasCol)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the formatted name of the first table definition whose name ends in "interface",
    ''' ignoring case, or "" when there is none.
    ''' </summary>
    Private Function getInterfaceTableName() As String
        Dim res As String = ""

        'Determine the name of the interface table
        For Each tInfo As tableInfo In _addressBaseTables
            If tInfo.name.ToLower.EndsWith("interface") Then
                res = dbFormatObjectName(tInfo.name)
                Exit For
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Reads the cross-reference source values from that same first "interface" definition,
    ''' returning an empty list when none exists.
    ''' </summary>
    Private Function getInterfaceXrefColumns() As List(Of String)
        Dim xrefColumns As New List(Of String)
        'Get the X-ref values of the interface table
        For Each tInfo As tableInfo In _addressBaseTables
            If tInfo.name.ToLower.EndsWith("interface") Then
                For n As Integer = 0 To tInfo.xrefValues.Count - 1
                    xrefColumns.Add(tInfo.xrefValues(n))
                Next
                Exit For
            End If
        Next
        Return xrefColumns
    End Function

    ''' <summary>
    ''' Only PostGIS and Oracle need the new table registered. Every other case, including
    ''' unsupported types after the message, reports success.
    ''' </summary>
    Private Function registerTable(ByVal tableName As String) As Boolean

        Select Case _databaseType
            Case databaseType.None, databaseType.Access, databaseType.SqlServer, databaseType.SqlServer2005
                'Do nothing
                Return True
            Case databaseType.Postgis
                Return registerPostgisTable(tableName, False)
            Case databaseType.Oracle
                Return registerOracleTable(tableName)
            Case Else
                MyMsgBox("Database support not implemented in registerTable()", MsgBoxStyle.Critical, _appName)
                Return True
        End Select
    End Function

    ''' <summary>
    ''' For each field, any index with the same name is dropped first with its result ignored, then
    ''' recreated. A "too many indexes" error stops all remaining fields, while other errors are
    ''' logged and the loop continues. An unsupported database shows a message and returns before
    ''' creating any index.
    ''' </summary>
    Private Sub addTableIndexes(ByVal tableName As String, ByVal fieldsToIndex As List(Of String))
        Dim objectName As String = dbFormatObjectName(tableName)

        For Each fieldName In fieldsToIndex
            Dim indexName As String = tableName & "_" & fieldName & "_idx"
            If _databaseType = databaseType.Oracle Then
                ' Oracle names longer than 30 characters keep the first 3 characters plus the last
                ' 27 in upper case. A 40-character name becomes 3 + 27 = 30 characters, which
                ' keeps the distinguishing field name and "_idx" ending.
                If indexName.Length > 30 Then
                    indexName = indexName.Substring(0, 3) & indexName.Substring(indexName.Length - 27, 27).ToUpper
                Else
                    indexName = dbFormatObjectName(indexName)
                End If
            Else
                indexName = dbFormatObjectName(indexName)
            End If

            ExecuteSql("DROP INDEX " & indexName, False, 0)

            Dim indexSql As New StringBuilder
            indexSql.Append("CREATE INDEX ")
            indexSql.Append(indexName)
            indexSql.Append(" ON ")

            Select Case _databaseType
                Case databaseType.Oracle, databaseType.Access
                    indexSql.Append(objectName)
                    indexSql.Append("(")
                    indexSql.Append(dbFormatObjectName(fieldName))
                    indexSql.Append(")")

                Case databaseType.Postgis
                    indexSql.Append(objectName)
                    indexSql.Append(" USING btree")
                    indexSql.Append("(")
                    indexSql.Append(fieldName)
                    indexSql.Append(")")

                Case databaseType.SqlServer, databaseType.SqlServer2005
                    ' SQL Server wraps the table name in square brackets.
                    indexSql.Append("[")
                    indexSql.Append(objectName)
                    indexSql.Append("] (")
                    indexSql.Append(dbFormatObjectName(fieldName))
                    indexSql.Append(")")
                Case Else
                    MyMsgBox("Database support not implemented in addTableIndexes()", MsgBoxStyle.Critical, _appName)
                    Return
            End Select

            _log.WriteWithTime("Creating index: " & indexName)
            AddToLog("Creating index: " & indexName)
            If Not ExecuteSql(indexSql.ToString, False, 0) Then
                If _exceptionMessage.ToLower.Contains("too many indexes") Then
                    _log.WriteWithTime(String.Format("Maximum number of indexes has been exceeded on {0}", tableName))
                    Return
                Else
                    _log.WriteWithTime("Error: " & _exceptionMessage)
                End If
            End If
        Next

    End Sub

    'Create a spatial index on the geometry column of a table
    Private Sub addTableSpatialIndex(ByVal tableName As String, ByVal geometryColumnName As String)
        ' Builds a dialect-specific spatial index named table_geometry_sidx; Oracle uses
        ' table_SIDX instead, and any existing index of that name is dropped first. Access and SQL
        ' Server 2005 have no geometry column and leave before any logging. The SQL Server form
        ' names the [GEOMETRY] column directly, matching the column createInterfaceTable creates,
        ' and uses a fixed bounding box.
        Dim objectName As String = dbFormatObjectName(tableName)
        Dim fieldName As String = dbFormatObjectName(geometryColumnName)
        Dim indexName As String = objectName & "_" & fieldName & "_" & dbFormatObjectName("sidx")

        Dim sqliSpatialCreateStatement As New StringBuilder

        Select Case _databaseType
            Case databaseType.Postgis
                ExecuteSql("DROP INDEX " & indexName, False, 0)
                sqliSpatialCreateStatement.Append("CREATE INDEX ")
                sqliSpatialCreateStatement.Append(indexName)
                sqliSpatialCreateStatement.Append(" ON ")
                sqliSpatialCreateStatement.Append(objectName)
                sqliSpatialCreateStatement.Append(" USING gist(")
                sqliSpatialCreateStatement.Append(fieldName)
                sqliSpatialCreateStatement.Append(")")

            Case databaseType.SqlServer
                ExecuteSql("DROP INDEX " & indexName, False, 0)
                sqliSpatialCreateStatement.Append("CREATE SPATIAL INDEX [")
                sqliSpatialCreateStatement.Append(indexName)
                sqliSpatialCreateStatement.Append("] ON [")
                sqliSpatialCreateStatement.Append(objectName)
                sqliSpatialCreateStatement.Append("] ( [GEOMETRY] )USING  GEOMETRY_GRID WITH (BOUNDING_BOX =(0,0,2000000,2000000) )")

            Case databaseType.Oracle
                indexName = objectName & "_SIDX"
                ExecuteSql("DROP INDEX " & indexName, False, 0)
                sqliSpatialCreateStatement.Append("CREATE INDEX ")
                sqliSpatialCreateStatement.Append(indexName)
                sqliSpatialCreateStatement.Append(" ON ")
                sqliSpatialCreateStatement.Append(objectName)
                sqliSpatialCreateStatement.Append("(")
                sqliSpatialCreateStatement.Append(fieldName)
                sqliSpatialCreateStatement.Append(") INDEXTYPE IS MDSYS.SPATIAL_INDEX")

            Case databaseType.Access, databaseType.SqlServer2005 'Note MS-Access doesn't have a geometry column
                Exit Sub

            Case Else
                MyMsgBox("Database support not implemented in addTableSpatialIndex()", MsgBoxStyle.Critical, _appName)
        End Select

        _log.WriteWithTime("Creating spatial index for " & objectName)
        AddToLog("Creating spatial index for " & objectName)
        If ExecuteSql(sqliSpatialCreateStatement.ToString, False, 0) Then
            _log.WriteWithTime("Spatial index created")
        Else
            _log.WriteWithTime("Error: " & _exceptionMessage)
        End If
    End Sub

    ''' <summary>
    ''' Builds a SELECT of pk, lpi_lpi_key and the LPI address parts from the interface table. The
    ''' column names are taken from _addressBaseColumnNo, so it must run after
    ''' CreatePremiumInterfaceTable has set that. The order is organisation, SAO numbers, suffixes
    ''' and text, PAO numbers, suffixes and text, then street, locality, town and postcode, which
    ''' any reader of the columns by position depends on.
    ''' </summary>
    Private Function buildGetInterfaceAddressFieldsSql(ByVal tableName As String) As String

        Dim sql As New StringBuilder
        sql.Append("SELECT ")
        sql.Append(dbFormatObjectName("pk"))
        sql.Append(", ")
        sql.Append(dbFormatObjectName("lpi_lpi_key"))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Organisation))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Sao_Start_Number))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Sao_Start_Suffix))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Sao_End_Number))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Sao_End_Suffix))
        sql.Append(", ")

        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Sao_Text))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Pao_Start_Number))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Pao_Start_Suffix))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Pao_End_Number))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Pao_End_Suffix))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Pao_Text))
        sql.Append(", ")

        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Descriptor))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Locality))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Town))
        sql.Append(", ")
        sql.Append(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Blpu_Postcode))
        sql.Append(" FROM ")
        sql.Append(dbFormatFieldName(tableName))

        Return sql.ToString
    End Function

End Class
