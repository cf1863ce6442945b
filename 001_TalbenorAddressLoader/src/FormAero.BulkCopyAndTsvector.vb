Imports System.Text
Imports Npgsql
Imports NpgsqlTypes
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports Ionic.Zip
Imports Talbenor.AddressLoader.Enums
Imports System.Data.SqlClient
Imports Talbenor.AddressLoader.Strings


Partial Public Class FormAero
    Inherits Form

#Region "private variables"

#End Region

#Region "controls"

#End Region

#Region "work with databases in general or directly"

    ''' <summary>
    ''' Count the number of records in a table
    ''' </summary>
    Private Function countRecords(ByVal tableName As String) As Integer
        ' The table name is concatenated into the SQL unquoted, so callers pass an already
        ' formatted name.
        Dim sql As String = "SELECT COUNT (*) FROM " & tableName
        Select Case _databaseType
            Case databaseType.Access
                ' If the Access connection cannot be opened the result is 0, the same as for an
                ' empty table.
                If Not openAccessConnection() Then
                    countRecords = 0
                    Exit Function
                End If
                Dim oledbCommand As New OleDbCommand(sql, _oledbConnection)
                oledbCommand.CommandTimeout = 0 'no limit
                Dim odr As OleDbDataReader
                odr = oledbCommand.ExecuteReader
                odr.Read()
                ' The count is converted to Integer, so a count above 2,147,483,647 overflows
                ' here.
                countRecords = odr(0)
                odr.Close()
                oledbCommand.Dispose()
            Case databaseType.Postgis
                If _postgisConnection.State <> ConnectionState.Open Then
                    _postgisConnection.Open()
                End If
                Dim postgisCommand As New NpgsqlCommand(sql, _postgisConnection)
                postgisCommand.CommandTimeout = 0 'no limit
                Dim postgisDr As NpgsqlDataReader = postgisCommand.ExecuteReader()
                postgisDr.Read()
                countRecords = postgisDr(0)
                postgisDr.Close()
                postgisCommand.Dispose()
            Case databaseType.SqlServer, databaseType.SqlServer2005
                If _sqlConnection.State <> ConnectionState.Open Then
                    _sqlConnection.Open()
                End If

                Dim sqlServerCommand As New SqlCommand(sql, _sqlConnection)
                sqlServerCommand.CommandTimeout = 0
                Dim sqlServerDr As SqlDataReader = sqlServerCommand.ExecuteReader
                sqlServerDr.Read()
                countRecords = sqlServerDr(0)
                sqlServerDr.Close()
                sqlServerCommand.Dispose()
            Case databaseType.Oracle
                If _oracleConnection.State <> ConnectionState.Open Then
                    _oracleConnection.Open()
                End If
                Dim oraclecommand As New OracleCommand(sql, _oracleConnection)
                oraclecommand.CommandTimeout = 0 'no limit
                Dim oradr As OracleDataReader
                oradr = oraclecommand.ExecuteReader()
                oradr.Read()
                countRecords = oradr(0)
                oradr.Close()
                oraclecommand.Dispose()
            ' Unsupported database types return 0 after the message.
            Case Else
                MyMsgBox("Database support not implemented in CountRecords()", MsgBoxStyle.Critical, _appName)
        End Select
    End Function

    ''' <summary>
    ''' Truncate all the target tables
    ''' </summary>
    Private Sub truncateTables()
        ' Access is skipped, so its target tables keep their rows even when truncation is chosen.
        If _databaseType <> databaseType.Access Then
            LabelProgress.Text = "Truncating..."
            For Each tbInfo As tableInfo In _addressBaseTables
                Dim tableName As String = dbFormatObjectName(tbInfo.name)
                AddToLog(String.Format("Truncate {0}", tableName))
                ExecuteSql(String.Format("TRUNCATE TABLE {0}", tableName), False, 0)
                _log.Write(String.Format("Truncated {0}", tableName))
            Next
            LabelProgress.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Check whether a particular object exists
    ''' </summary>
    Private Function dbObjectExists(ByVal objectName As String) As Boolean
        dbObjectExists = False
        Select Case _databaseType
            Case databaseType.SqlServer2005, databaseType.SqlServer
                ' OBJECT_ID returns NULL when no object has that name, which yields False. A null
                ' name is sent as "".
                Dim sql As String = "SELECT OBJECT_ID(@objectName)"
                If _sqlConnection.State <> ConnectionState.Open Then
                    _sqlConnection.Open()
                End If
                Dim sqlCommand As New SqlCommand(sql, _sqlConnection)
                sqlCommand.Parameters.AddWithValue("@objectName", If(objectName, ""))
                ' Any error while reading is swallowed and reported as False. For database types
                ' other than SQL Server the result is always False.
                Try
                    Dim sqlDataReader As SqlDataReader = sqlCommand.ExecuteReader()
                    sqlDataReader.Read()
                    If Not IsDBNull(sqlDataReader(0)) Then
                        dbObjectExists = True
                    End If
                    sqlDataReader.Close()
                Catch ex As Exception

                End Try
        End Select
    End Function

#End Region

#Region "wizard page events"

    Private Sub WizardPageSelectSpatialTable_BeforeMoveNext(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPageSelectSpatialTable.Commit
        _targetTableFormat = dbCheckTableFormat(ComboBoxSpatialTables.Text, _addressdata)
        ' The chosen table replaces the name of the first table definition, the one that open data
        ' loads into.
        _addressBaseTables(0).name = dbFormatObjectName(ComboBoxSpatialTables.Text)
        If _gvRunFromCommandLine Then
            ' From the command line the truncate checkbox is taken as given, with no confirmation.
            _truncate = CheckBoxTruncate.Checked
            CheckBoxRecreateIndexes.Checked = _cla.FindMatchSupplied("dropIndexes") > -1
            CheckBoxFullTextIndex.Checked = _cla.FindMatchSupplied("fullTextIndex") > -1
            If _cla.FindMatchSupplied("gazetteerView") > -1 Then
                CheckBoxGazetteerView.Checked = True
                populateFromCla("gazetteerView", TextBoxGazetteerViewName.Text, "")
                TextBoxGazetteerViewName.Text = dbFormatObjectName(TextBoxGazetteerViewName.Text)
            Else
                CheckBoxGazetteerView.Checked = False
            End If
        Else
            My.Settings.Truncate = CheckBoxTruncate.Checked
            My.Settings.Save()
            If CheckBoxTruncate.Checked And CheckBoxTruncate.Visible Then
                If _gvRunFromCommandLine Then
                    _truncate = True
                Else
                    If MyMsgBox(_truncateQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _appName) = MsgBoxResult.No Then
                        _truncate = False
                        ' Declining the truncation question keeps the user on this page.
                        e.Cancel = True
                    Else
                        _truncate = True
                    End If
                End If
            Else
                _truncate = False
            End If
        End If
    End Sub

    Private Sub WizardPagePremiumSchema_BeforeMoveNext(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPagePremiumSchema.Commit
        If CheckBoxTablePrefix.Checked Then
            ' An empty prefix also fails this check.
            If Not Regex.IsMatch(TextBoxTablePrefix.Text, "^[A-Za-z]") Then
                MyMsgBox("Table name prefix must start with a letter", MsgBoxStyle.Exclamation, _appName)
                e.Cancel = True
                Exit Sub
            End If
            If _databaseType = databaseType.Oracle AndAlso TextBoxTablePrefix.Text.Length > 3 Then
                MyMsgBox("Table name prefix can be no longer than 3 characters (Oracle only)", MsgBoxStyle.Exclamation, _appName)
                ' From the command line there is nobody to correct the prefix, so the process
                ' exits with _exitCode instead of cancelling the page.
                If _gvRunFromCommandLine Then
                    Environment.Exit(_exitCode)
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
        _targetTableFormat = dbCheckTableFormat("", _addressdata)
        My.Settings.TruncatePremium = CheckBoxTruncatePremium.Checked
        My.Settings.Save()
        ' No truncation is asked about or done when createIfaceTableNow is set.
        If CheckBoxTruncatePremium.Checked And CheckBoxTruncatePremium.Visible And Not createIfaceTableNow Then
            If _gvRunFromCommandLine Then
                _truncate = True
            Else
                If MyMsgBox(_truncateQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _appName) = MsgBoxResult.No Then
                    _truncate = False
                    e.Cancel = True
                Else
                    _truncate = True
                End If
            End If
        Else
            _truncate = False
        End If
    End Sub

#End Region

#Region "create in-memory tables"
    ''' <summary>
    ''' Makes a datatable to store the records before inserting into the database table
    ''' </summary>
    Private Function makeDatatable(ByVal tbInfo As tableInfo) As DataTable
        Dim datatable As New DataTable

        'add GID if table has geometry
        If tbInfo.x1Column <> "" And _databaseType = databaseType.SqlServer Then
            ' GID is added only for SqlServer, not for SqlServer2005 or any other database type.
            datatable.Columns.Add("GID", GetType(Long))
        End If

        'the address or dpaddress fields are synthesised based on data in other fields. These synthetic address fields need
        'to be added to the datatable (if the datatable is being written to a table). 
        'Add column for address.
        If _addressdata = addressBase.standard Or _addressdata = addressBase.plus Or _addressdata = addressBase.standard_v2 Or _addressdata = addressBase.plus_v2 Then
            datatable.Columns.Add("ADDRESS", GetType(String))
        ElseIf (tbInfo.name.ToUpper.EndsWith("DPADDRESS")) Then
            datatable.Columns.Add("DPADDRESS", GetType(String))
        End If

        'add rest of the fields
        For Each col As columnInfo In tbInfo.columns
            ' Only the first four characters of the data type are used, so "CHARACTER VARYING"
            ' maps like "CHAR". A data type shorter than four characters throws here. OMIT columns
            ' get no DataTable column, matching the skips in addRowToDataTable and bulkCopy.
            Select Case col.dataType.ToUpper.Substring(0, 4)
                Case "BIGI"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(Int64))
                Case "CHAR"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(String))
                Case "DATE"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(DateTime))
                Case "DOUB", "REAL"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(Double))
                Case "INTE"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(Int32))
                Case "SMAL"
                    datatable.Columns.Add(dbFormatObjectName(col.Name), GetType(Int16))
                Case "OMIT"
                    'do nothing
                Case Else
                    MyMsgBox(col.dataType.ToUpper.Substring(0, 4) & " not supported in makeDatatable ", MsgBoxStyle.Critical, _appName)
            End Select
        Next

        'add featurecode column if table should contain feature codes for the data type and addressdata selected
        If tbInfo.hasFeatureCodes = True Then
            datatable.Columns.Add(dbFormatObjectName(tbInfo.databaseFeatureCodeColumn), GetType(Integer))
        End If


        'add geometry column
        If tbInfo.x1Column <> "" Then
            Select Case _databaseType
                ' Access and SqlServer2005 tables get no GEOMETRY column. PostGIS and Oracle show
                ' the message and get none either.
                Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
                    'do nothing
                Case Enums.databaseType.SqlServer
                    datatable.Columns.Add("GEOMETRY", GetType(Microsoft.SqlServer.Types.SqlGeometry))
                Case Else
                    MyMsgBox("Database support not implemented in makeDatatable()", MsgBoxStyle.Critical, _appName)
            End Select
        End If

        'add geochunked column if data is geochunked
        If _geoChunked Then
            ' Filled in addRowToDataTable with _tileName, so every row of the current file carries
            ' the same tile.
            datatable.Columns.Add(_tileColumnName.ToUpper, GetType(String))
        End If

        'set primary key(s)
        If tbInfo.pkColumnNames.Count > 0 Then
            Dim primaryKeyCols(tbInfo.pkColumnNames.Count) As DataColumn
            Dim keyNo As Integer = 0
            For Each col As String In tbInfo.pkColumnNames
                primaryKeyCols(keyNo) = datatable.Columns(dbFormatObjectName(col))
                keyNo = keyNo + 1
            Next
            datatable.PrimaryKey = primaryKeyCols
        End If
        makeDatatable = datatable
    End Function


    ''' <summary>
    '''   Add the row to the datatable
    ''' </summary>
    Private Function addRowToDataTable(ByVal fields() As String) As Boolean
        Dim success As Boolean = True
        Dim newRow As DataRow
        Dim tbInfo As tableInfo = Nothing

        ' For premium data the first field is the record identifier and picks the target table. An
        ' identifier with no table causes the row to be skipped with False.
        If _addressdata = addressBase.premium Or _addressdata = addressBase.premium_v2 Then 'the premium address data has records of different types and therefore lines are component parts of address
            'get the table in which to put the row
            tbInfo = getTableInfo(fields(0))

            If IsNothing(tbInfo) Then
                Return False
            End If

            'check whether database load type supports this command
            If fields(0) <> "29" AndAlso fields(1) <> "I" Then
                ' Any record other than type 29 whose second field is not "I" lands here. For
                ' example, "21,U,..." or "11,D,..." is dropped with this warning and the function
                ' returns False. Type 29 is accepted whatever its second field holds.
                LabelFinishPageInfoIcon.Image = My.Resources.warning
                LabelFinishPageInfoText.Text = "SQL Bulk Copy cannot handle updates or deletes. These are being ignored."
                PanelFinishPageInfo.Visible = True
                Return False
            End If
            newRow = tbInfo.td.NewRow()
        Else ' open address data model is a simple lookup
            tbInfo = _addressBaseTables.Item(0)
            newRow = _addressBaseTables.Item(0).td.NewRow
        End If


        'populate row with values from the text file
        'NOTE this routine requires the fields in the textfile to be in the same format as the columns of the table added to the database
        For i As Integer = 0 To fields.GetUpperBound(0)
            ' Field i is written to column i of the table definition, so the text line must have
            ' no more fields than tbInfo.columns. Blank fields are skipped and their column stays
            ' DBNull.
            If tbInfo.columns.Item(i).dataType.ToUpper <> "OMIT" Then
                If fields(i) <> "" Then
                    'for SQL Server 2005 dates must be no earlier than 1753 to avoid error in SQL Bulk Copy
                    If _databaseType = databaseType.SqlServer2005 And tbInfo.columns.Item(i).isDate Then
                        'for some reason BulkCopy for SQL Server 2005 requires date in form dd/mm/yyyy 
                        If Regex.IsMatch(fields(i), "\d{4}\D\d{2}\D\d{2}") Then
                            Dim dateString As String = fields(i)
                            ' Worked example: "2008-03-15" becomes "15/03/2008". Values that do
                            ' not match the pattern are left as they are.
                            fields(i) = Mid(dateString, 9, 2) & "/" & Mid(dateString, 6, 2) & "/" & Mid(dateString, 1, 4)
                        End If
                        Try
                            ' After the reorder the year starts at index 6. For example,
                            ' "15/03/1700" gives 1700 and is clamped. A value too short or not
                            ' numeric at that position throws and is clamped as well.
                            If CInt(fields(i).Substring(6, 4)) < 1753 Then fields(i) = "1753-01-01" 'earliest allowed date so sets any too early to this date
                        Catch ex As Exception
                            fields(i) = "1753-01-01"
                        End Try

                    End If
                    newRow(dbFormatFieldName(tbInfo.columns.Item(i).Name)) = fields(i)
                End If
            End If
        Next

        'set the vales for address fields
        If _addressdata = addressBase.premium Or _addressdata = addressBase.premium_v2 Then
            If fields(0) = "28" Then
                ' Only record type 28 gets a synthesised DPADDRESS. Other premium records have no
                ' address column filled here.
                newRow("DPADDRESS") = makeUpAddress(fields)
            End If
        Else
            newRow("ADDRESS") = makeUpAddress(fields)
        End If

        'add the geometry
        'xmin, ymin, xmax, ymax are also supplied - may be worth using them to create an envelope
        'sql server 2005 does not have datatypes to set geometery so must do as part of bulk copy
        If _databaseType <> databaseType.SqlServer2005 Then
            'Insert point. If splitting linear objects into component points this is the one time where the FID is a straight table.field (otherwise it is table.field.subfield
            'or alternatively the table is a join table which links records in street, crossing and toid number tables.
            If ((_addressdata = addressBase.standard Or _addressdata = addressBase.standard_v2 Or _addressdata = addressBase.plus Or _addressdata = addressBase.plus_v2) Or ((_addressdata = addressBase.premium Or _addressdata = addressBase.premium_v2) And fields(0) = "21")) AndAlso Not String.IsNullOrWhiteSpace(fields(_addressBaseColumnNo.x_coordinate)) AndAlso tbInfo.x1Column <> "" Then
                ' For standard and plus data every row gets a point. For premium data only record
                ' type 21 does. In both cases the x coordinate must not be blank and the table
                ' must define an x1Column. Example: x "437293.00" and y "115542.00" give "POINT
                ' (437293.00 115542.00)".
                Dim wkt As New StringBuilder
                wkt.Append("POINT (")
                wkt.Append(fields(_addressBaseColumnNo.x_coordinate))
                wkt.Append(" ")
                wkt.Append(fields(_addressBaseColumnNo.y_coordinate))
                wkt.Append(")")
                ' Every geometry built here gets SRID 0.
                Dim chars As New SqlTypes.SqlChars(New SqlTypes.SqlString(wkt.ToString))
                newRow("GEOMETRY") = Microsoft.SqlServer.Types.SqlGeometry.STGeomFromText(chars, 0)
            End If

            If (_addressdata = addressBase.premium Or _addressdata = addressBase.premium_v2) And fields(0) = "11" AndAlso Not String.IsNullOrWhiteSpace(fields(_addressBaseColumnNo.street_start_x_coordinate)) Then
                Dim wkt As New StringBuilder
                ' The coordinates are compared as text, so "100.0" and "100.00" count as
                ' different. A street whose start and end match is stored as a point rather than a
                ' zero-length line.
                If fields(_addressBaseColumnNo.street_start_x_coordinate) = fields(_addressBaseColumnNo.street_end_x_coordinate) And fields(_addressBaseColumnNo.street_start_y_coordinate) = fields(_addressBaseColumnNo.street_end_y_coordinate) Then
                    wkt.Append("POINT (")
                    wkt.Append(fields(_addressBaseColumnNo.street_start_x_coordinate))
                    wkt.Append(" ")
                    wkt.Append(fields(_addressBaseColumnNo.street_start_y_coordinate))
                    wkt.Append(")")
                Else
                    wkt.Append("LINESTRING (")
                    wkt.Append(fields(_addressBaseColumnNo.street_start_x_coordinate))
                    wkt.Append(" ")
                    wkt.Append(fields(_addressBaseColumnNo.street_start_y_coordinate))
                    wkt.Append(", ")
                    wkt.Append(fields(_addressBaseColumnNo.street_end_x_coordinate))
                    wkt.Append(" ")
                    wkt.Append(fields(_addressBaseColumnNo.street_end_y_coordinate))
                    wkt.Append(")")
                End If
                Dim chars As New SqlTypes.SqlChars(New SqlTypes.SqlString(wkt.ToString))
                newRow("GEOMETRY") = Microsoft.SqlServer.Types.SqlGeometry.STGeomFromText(chars, 0)
            End If
        End If

        'add the feature code
        If tbInfo.fcColumnIndex > 0 Then
            ' Index 0 is never used as a feature code source, so a table with fcColumnIndex 0 gets
            ' no feature code.
            newRow("FEATURE_CODE") = getFeatureCode(fields(tbInfo.fcColumnIndex))
        End If

        If _geoChunked Then
            newRow(_tileColumnName.ToUpper) = _tileName
        End If

        'add the row data to the DataTable 
        Try
            ' A row that breaks the DataTable primary key, such as a duplicate key value, is
            ' discarded here and the function still returns True.
            tbInfo.td.Rows.Add(newRow)
        Catch ex As Exception
        End Try

        Return success

    End Function

#End Region

#Region "methods to work with SQL server database"

    Private Sub ComboBoxSqlServerTransactionSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxSqlServerTransactionSize.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Bulk copy the data in the DataTables to the database
    ''' </summary>
    Private Function bulkCopy() As Boolean
        ' Stays True only if every non-empty table copied. One failure sets it to False, but the
        ' remaining tables are still attempted.
        bulkCopy = True
        Dim oldMessage As String = LabelProgress.Text
        LabelProgress.Text = "Bulk copying into database"
        ' DoEvents lets the label repaint before the blocking copy starts.
        Application.DoEvents()
        For Each tbInfo As tableInfo In _addressBaseTables
            If tbInfo.td.Rows.Count > 0 Then 'only load into DB if the datatable has records in it
                ' Uses the SQL Server connection only, so this path serves the SqlServer and
                ' SqlServer2005 targets.
                Dim bcp As New SqlBulkCopy(_sqlConnection)
                bcp.DestinationTableName = tbInfo.name
                bcp.BulkCopyTimeout = 0 'no limit
                Try
                    'add column mappings
                    If _addressBaseTables.Count = 1 Then 'open data. For some reason it says the order of the columns is important. 
                        bcp.ColumnMappings.Add("ADDRESS", "ADDRESS")
                        bcp.ColumnMappings.Add("GEOMETRY", "GEOMETRY")
                        bcp.ColumnMappings.Add("FEATURE_CODE", "FEATURE_CODE")
                    Else 'premium data. 
                        If tbInfo.name.ToUpper.EndsWith("_DPADDRESS") Then
                            bcp.ColumnMappings.Add("DPADDRESS", "DPADDRESS")
                        ElseIf tbInfo.name.ToUpper.EndsWith("_BLPU") Then
                            bcp.ColumnMappings.Add("GEOMETRY", "GEOMETRY")
                        ElseIf tbInfo.name.ToUpper.EndsWith("_CLASSIFICATION") Then
                            bcp.ColumnMappings.Add("FEATURE_CODE", "FEATURE_CODE")
                        ElseIf tbInfo.name.ToUpper.EndsWith("_STREET") Then
                            bcp.ColumnMappings.Add("GEOMETRY", "GEOMETRY")
                        End If
                    End If

                    For Each col As columnInfo In tbInfo.columns
                        If col.dataType.ToUpper <> "OMIT" Then
                            bcp.ColumnMappings.Add(dbFormatFieldName(col.Name), dbFormatFieldName(col.Name))
                        End If
                    Next
                    If _geoChunked Then
                        bcp.ColumnMappings.Add(_tileColumnName.ToUpper, _tileColumnName.ToUpper)
                    End If
                    ' Once any mapping is added, SqlBulkCopy copies only the mapped columns. GID
                    ' and any column not listed above stay in the DataTable and are never sent.
                    bcp.WriteToServer(tbInfo.td)
                Catch ex As Exception
                    _log.Write(ex.Message)
                    LabelFinishPageInfoIcon.Image = My.Resources._error
                    LabelFinishPageInfoText.Text = "Data error caused SQL Bulk Copy to fail."
                    PanelFinishPageInfo.Visible = True
                    bulkCopy = False
                End Try
                bcp.Close()
                ' The rows are cleared even when WriteToServer failed, so a failed batch is
                ' discarded rather than retried and the next batch starts empty.
                tbInfo.td.Rows.Clear()

            End If

        Next
        LabelProgress.Text = oldMessage
        Application.DoEvents()
    End Function

#End Region

#Region "methods to work with PostGIS database"

    'set up tsvector columns to store for lpiaddress and dpaddress
    Private Sub setUpTsvectorColumns()
        'only do if postgis
        If _databaseType = databaseType.Postgis Then
            ' tables and fieldToIndex are parallel lists; entry i of one belongs with entry i of
            ' the other.
            Dim tables As New List(Of String)
            Dim fieldToIndex As New List(Of String)
            'set up list of the tables that need lpiaddress or dpaddress; 
            'the tables whose columns are added by iterating round tableinfo objects are premium only so no point in including a test on addressdata

            'add the lpi info
            If _addressdata = addressBase.standard Or _addressdata = addressBase.standard_v2 Or _addressdata = addressBase.plus Or _addressdata = addressBase.plus_v2 Then
                tables.Add(_addressBaseTables(0).name)
                fieldToIndex.Add("address")
            End If

            For Each tbInfo As tableInfo In _addressBaseTables
                If (_addressdata = addressBase.premium Or _addressdata = addressBase.premium_v2) AndAlso tbInfo.name.ToLower.EndsWith("dpaddress") Then
                    tables.Add(tbInfo.name)
                    fieldToIndex.Add(_dpAddressColumn)
                End If
            Next
            If tables.Count > 0 Then
                Dim oldTableName As String = ""
                Dim fields As List(Of String) = Nothing

                For i As Integer = 0 To tables.Count - 1
                    ' Columns are re-read only when the table name changes, so entries for the
                    ' same table must be adjacent in the list.
                    If tables(i) <> oldTableName Then
                        fields = getTsvectorColumns(tables(i))
                        oldTableName = tables(i)
                    End If
                    Dim field As String = fieldToIndex(i) & "_vector"
                    ' If the vector column already exists, neither the column nor its data is
                    ' touched, so existing vectors are not refreshed on a reload. Example:
                    ' "address" checks for "address_vector".
                    If Not listContains(fields, field) Then 'if the tsvector column for the field (and hence the index too) don't already exist
                        Dim sql As String = String.Format("alter table {0} add column {1} TSVECTOR", tables(i), field)
                        _log.Write(String.Format("Adding {0}.{1}", tables(i), field))
                        ' The new column is filled only when adding it succeeded.
                        If ExecuteSql(sql, True, 0) Then
                            'for the new column add data to it
                            sql = String.Format("update {0} set {1} =to_tsvector({2})", tables(i), field, fieldToIndex(i))
                            If Not ExecuteSql(sql, True, 0) Then
                                _log.Write(_exceptionMessage)
                                AddToLog("Error - see log file")
                            End If

                        Else
                            _log.Write(_exceptionMessage)
                            AddToLog("Error - see log file")
                        End If

                    End If
                Next

            End If
        End If

    End Sub


    Private Function getTsvectorColumnsForCreateInterfaceTable(ByRef sourceTsvFieldList As List(Of String), ByRef targetTsvFieldList As List(Of String)) As String
        Dim resultString As New StringBuilder
        resultString.Append(_lpiAddressColumn)
        resultString.Append("_vector tsvector, ")
        resultString.Append(_dpAddressColumn)
        resultString.Append("_vector tsvector ")
        ' Needs a table defined for record type 28. Only the DP vector gets entries in the source
        ' and target lists; the LPI vector column is declared but gets none. Example: address
        ' columns "a" and "b" give "a_vector tsvector, b_vector tsvector ".
        sourceTsvFieldList.Add(getTableInfo("28").name & ".dpaddress")
        targetTsvFieldList.Add(_dpAddressColumn & "_vector")
        Return resultString.ToString
    End Function

    ''' <summary>
    ''' Given the name of a table, get a list of columns with datatype as tsvector
    ''' </summary>
    ''' <remarks>Called when adding tsvector columns (and indexes); the table name is only table name, not schema. Schema is added in the function before calling.
    ''' </remarks>
    Private Function getTsvectorColumns(ByVal tableName As String) As List(Of String)
        Dim returnList As New List(Of String)
        Dim relName As String = dbFormatObjectName(tableName)
        ' Matches on relname alone, so tsvector columns of a same-named table in any schema are
        ' returned too.
        Dim sql As String = "select attname from pg_attribute join pg_class on pg_attribute.attrelid=pg_class.oid " _
                                          & "join pg_type on pg_attribute.atttypid=pg_type.oid where pg_class.relname=@relname and pg_type.typname='tsvector'"
        If _postgisConnection.State <> ConnectionState.Open Then
            _postgisConnection.Open()
        End If
        Dim cmd As New NpgsqlCommand(sql, _postgisConnection)
        cmd.Parameters.AddWithValue("@relname", If(relName, ""))
        Dim dr As NpgsqlDataReader = cmd.ExecuteReader
        While dr.Read
            returnList.Add(dr(0))
        End While
        dr.Close()
        cmd.Dispose()
        Return returnList
    End Function

    ''' <summary>
    ''' Create tsvector indexes on a table for all tsvector columns for a table
    ''' </summary>
    Private Sub createTsvectorIndexes(ByVal tablename As String)
        If _databaseType = databaseType.Postgis Then
            AddToLog("Adding TSVECTOR indexes")
            Dim fieldList As List(Of String) = getTsvectorColumns(tablename)
            For Each field As String In fieldList
                ' Example: table "t" and column "address_vector" give index
                ' "t_address_vector_gin". Dropping first lets a rerun recreate the index instead
                ' of failing because it already exists.
                Dim index As String = tablename & "_" & field & "_gin"
                Dim sql As String = String.Format("DROP INDEX IF EXISTS {0}", index)
                ExecuteSql(sql, False, 0) 'drop index command - shouldn't throw error if index not there in first place
                sql = String.Format("CREATE INDEX {0} ON {1} using GIN({2})", index, tablename, field)
                If ExecuteSql(sql, False, 0) Then
                    _log.Write(String.Format("{0} index created", index))
                End If
            Next
        End If

    End Sub

#End Region

#Region "remove spurious quotes from source file"
    ''' <summary>
    ''' Remove any spurious quotes from stringempty fields in the source file as they break the multi-line processing
    ''' </summary>
    Private Function removeSpuriousQuotes(ByVal lineNumber As Long, ByVal inputString As String) As String
        Dim resultString As String = inputString
        Dim replaceOccurred As Boolean = False
        ' Matches a word character followed by two double quotes and a comma. For example, ABC"",
        ' becomes ABC", leaving the field closed by a single quote.
        Dim pattern As String = "\w"""","
        Dim matches As MatchCollection = Regex.Matches(resultString, pattern)
        Dim replacement As String
        Dim match As String

        For i As Integer = 0 To matches.Count - 1
            match = matches(i).Value
            replacement = match.Substring(0, 1) & ""","
            ' Replace changes every occurrence of the matched text, so later repeats of the same
            ' match are already gone by their turn and only set the flag again.
            resultString = resultString.Replace(match, replacement) 'remove quote
            replaceOccurred = True
        Next

        If replaceOccurred Then
            _log.Write(String.Format("Removed spurious double quotes from line {0}", lineNumber))
            _log.Write("OLD - " & inputString)
            _log.Write("NEW - " & resultString)
        End If

        Return resultString
    End Function

#End Region


End Class
