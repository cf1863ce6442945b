' Builds in-memory DataTables that mirror the target tables, fills them one input record at a
' time, and bulk-loads them into SQL Server, clearing each table after its copy. BuildTableSchema
' sets the column names and types, AddRowFromValues writes cells under those names, and
' BulkCopyAll maps the same names onto the destination, so the three must agree on naming and on
' which columns they skip. The same class also handles two wizard confirm pages, checks and alters
' PostgreSQL columns, and drops tables. ResolveEdition works out which tier an existing table
' belongs to, using GetTableColumns and CheckTableColumns. _licenseTier, _databaseKind, _tables
' and HasSourceTag steer most branches.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlTypes
Imports AeroWizard
Imports Microsoft.SqlServer.Types

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Builds the column layout that AddRowFromValues fills. Fixed columns chosen by tier and
    ''' database kind come first, then one column per imported field, then the optional sequence,
    ''' geometry and source-tag columns, and finally the primary key.
    ''' </summary>
    Private Function BuildTableSchema(ByVal table As TableDefinition) As DataTable
        Dim schema As New DataTable()
        ' The leading Long column exists only when the table has a geometry column and the target
        ' is SqlServer. Both conditions are evaluated because And does not short-circuit.
        If table.GetGeometryColumn() <> String.Empty And _databaseKind = TableTypes.DatabaseKind.SqlServer Then
            schema.Columns.Add(ResourceStrings.GetString(1018786998), GetType(Long))
        End If
        ' Standard and plus tiers, in both versions, always get this String column. Other tiers
        ' get a String column only for tables whose upper-cased name ends with the resource
        ' string, and that same string is used as the column name.
        If _licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.standard_v2 Or _licenseTier = TableTypes.TableType.plus_v2 Then
            schema.Columns.Add(ResourceStrings.GetString(1018779233), GetType(String))
        ElseIf table.GetName().ToUpper().EndsWith(ResourceStrings.GetString(1018787004)) Then
            schema.Columns.Add(ResourceStrings.GetString(1018787004), GetType(String))
        End If

        For Each column As ImportOptions In table.Columns
            ' The field type comes from the first four characters of the upper-cased GetTableName
            ' value. A value shorter than four characters, such as "abc", makes Substring throw.
            Dim typePrefix As String = column.GetTableName().ToUpper().Substring(0, 4)
            Select Case typePrefix
                Case ResourceStrings.GetString(1018786988)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(Long))
                Case ResourceStrings.GetString(1018787163)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(String))
                Case ResourceStrings.GetString(1018787142)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(DateTime))
                ' Both of these prefixes map to a Double column.
                Case ResourceStrings.GetString(1018787149), ResourceStrings.GetString(1018787192)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(Double))
                Case ResourceStrings.GetString(1018787175)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(Integer))
                Case ResourceStrings.GetString(1018787090)
                    schema.Columns.Add(ApplyNameCase(column.GetPath()), GetType(Short))
                ' Fields with this prefix get no column. AddRowFromValues, BulkCopyAll and
                ' CheckTableColumns test the same value so that they skip these fields as well.
                Case ResourceStrings.GetString(1018767274)
                Case Else
                    ' An unknown prefix adds no column and shows a message. The loop goes on with
                    ' the next field, so the schema is built without that field.
                    Dialogs.ShowMessage(column.GetTableName().ToUpper().Substring(0, 4) & ResourceStrings.GetString(1018787097), MsgBoxStyle.Critical, _appTitle)
            End Select
        Next

        If table.HasSequenceColumn() Then
            schema.Columns.Add(ApplyNameCase(table.GetSequenceColumnName()), GetType(Integer))
        End If

        ' Only SqlServer gets the SqlGeometry column. Access and SqlServer2005 take no action
        ' here, matching AddRowFromValues, which builds geometry only when the kind is not
        ' SqlServer2005.
        If table.GetGeometryColumn() <> String.Empty Then
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Access, TableTypes.DatabaseKind.SqlServer2005
                Case TableTypes.DatabaseKind.SqlServer
                    schema.Columns.Add(ResourceStrings.GetString(1018787104), GetType(SqlGeometry))
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018787283), MsgBoxStyle.Critical, _appTitle)
            End Select
        End If

        If HasSourceTag Then
            schema.Columns.Add(ResourceStrings.GetString(1018772440).ToUpper(), GetType(String))
        End If

        ' Key names go through ApplyNameCase so that they find the columns added above. With a
        ' primary key set, Rows.Add rejects a second row carrying the same key values.
        If table.KeyColumns.Count > 0 Then
            Dim keys(table.KeyColumns.Count - 1) As DataColumn
            Dim index As Integer = 0
            For Each keyName As String In table.KeyColumns
                keys(index) = schema.Columns(ApplyNameCase(keyName))
                index += 1
            Next
            schema.PrimaryKey = keys
        End If

        Return schema
    End Function

    ''' <summary>
    ''' Turns one split input record into a row of the matching table. Premium tiers choose the
    ''' table from the first field, while all other tiers always use _tables(0). The method returns
    ''' False when the record is skipped or cannot be placed in a table.
    ''' </summary>
    Private Function AddRowFromValues(ByVal values As String()) As Boolean
        Dim success As Boolean = True
        Dim table As TableDefinition = Nothing
        Dim row As DataRow

        If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            ' When _isEnabled is set, records whose first field equals this value are skipped
            ' before any table lookup.
            If _isEnabled And values(0) = ResourceStrings.GetString(1018781086) Then
                Return False
            End If
            table = FindTableByName(values(0))
            If IsNothing(table) Then
                Return False
            End If
            ' When the first and second fields both differ from their expected values, the warning
            ' panel is shown and the record is not loaded.
            If values(0) <> ResourceStrings.GetString(1018781063) AndAlso values(1) <> ResourceStrings.GetString(1018760113) Then
                GetLabelFourteen.Image = ImageResources.WarningImage()
                GetLabelThirteen.Text = ResourceStrings.GetString(1018787305)
                GetPanelTwo.Visible = True
                Return False
            End If
            row = table.Data.NewRow()
        Else
            table = _tables(0)
            row = _tables(0).Data.NewRow()
        End If

        ' Field positions must line up with table.Columns: field i is written to column i. The
        ' table therefore needs at least as many column entries as the record has fields.
        For index As Integer = 0 To values.GetUpperBound(0)
            ' Empty fields and skipped-type fields are left unset, so those cells stay DBNull.
            If table.Columns(index).GetTableName().ToUpper() <> ResourceStrings.GetString(1018767274) AndAlso values(index) <> String.Empty Then
                If _databaseKind = TableTypes.DatabaseKind.SqlServer2005 And table.Columns(index).GetIsMatched() Then
                    ' A value matching the pattern is reordered by position. Characters 9-10, then
                    ' 6-7, then 1-4 are joined with the separator, so "AAAAxBBxCC" becomes "CC",
                    ' separator, "BB", separator, "AAAA".
                    If Regex.IsMatch(values(index), ResourceStrings.GetString(1018768580)) Then
                        Dim original As String = values(index)
                        values(index) = Mid(original, 9, 2) & ResourceStrings.GetString(1018768610) & Mid(original, 6, 2) & ResourceStrings.GetString(1018768610) & Mid(original, 1, 4)
                    End If
                    Try
                        ' The characters at zero-based positions 6 to 9 are read as the year. A
                        ' year below 1753, the earliest year SQL Server's datetime accepts, is
                        ' replaced with a fixed value. A value that is too short or not numeric
                        ' lands in the Catch and gets the same fixed value.
                        If CInt(values(index).Substring(6, 4)) < 1753 Then
                            values(index) = ResourceStrings.GetString(1018768618)
                        End If
                    Catch ex As Exception
                        values(index) = ResourceStrings.GetString(1018768618)
                    End Try
                End If
                ' The string is stored under the FormatIdentifier name, and the DataTable converts
                ' it to the type chosen in BuildTableSchema.
                row(FormatIdentifier(table.Columns(index).GetPath())) = values(index)
            End If
        Next

        ' Premium tiers fill the address column only for records whose first field names that one
        ' table. Other tiers fill it for every record.
        If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            If values(0) = ResourceStrings.GetString(1018767915) Then
                row(ResourceStrings.GetString(1018787004)) = FormatAddress(values)
            End If
        Else
            row(ResourceStrings.GetString(1018779233)) = FormatAddress(values)
        End If

        ' Geometry is never built for SqlServer2005, because BuildTableSchema gave that kind no
        ' geometry column.
        If _databaseKind <> TableTypes.DatabaseKind.SqlServer2005 Then
            ' And binds tighter than Or, so only the premium tiers also need the first-field
            ' match; standard and plus tiers skip it. A point is built only when the easting field
            ' is not blank and the table has a geometry column.
            If (_licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.standard_v2 Or _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.plus_v2 Or (_licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2) And values(0) = ResourceStrings.GetString(1018780840)) AndAlso Not String.IsNullOrWhiteSpace(values(_columnMap.GetEastingIndex())) AndAlso table.GetGeometryColumn() <> String.Empty Then
                ' The text is the resource prefix followed by "easting northing)". For easting 100
                ' and northing 200, "100 200)" follows the prefix. STGeomFromText then parses it
                ' with SRID 0.
                Dim pointText As New StringBuilder(ResourceStrings.GetString(1018787416))
                pointText.Append(values(_columnMap.GetEastingIndex()))
                pointText.Append(" "c)
                pointText.Append(values(_columnMap.GetNorthingIndex()))
                pointText.Append(")"c)
                Dim pointChars As New SqlChars(New SqlString(pointText.ToString()))
                row(ResourceStrings.GetString(1018787104)) = SqlGeometry.STGeomFromText(pointChars, 0)
            End If
            If (_licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2) And values(0) = ResourceStrings.GetString(1018768712) AndAlso Not String.IsNullOrWhiteSpace(values(_columnMap.GetStartXIndex())) Then
                Dim lineText As New StringBuilder()
                ' Start and end are compared as strings, so "1.0" and "1" count as different. When
                ' both coordinates match, the point form from above is used. Otherwise a two-point
                ' form is built, with the resource separator between the pairs.
                If values(_columnMap.GetStartXIndex()) = values(_columnMap.GetEndXIndex()) And values(_columnMap.GetStartYIndex()) = values(_columnMap.GetEndYIndex()) Then
                    lineText.Append(ResourceStrings.GetString(1018787416))
                    lineText.Append(values(_columnMap.GetStartXIndex()))
                    lineText.Append(" "c)
                    lineText.Append(values(_columnMap.GetStartYIndex()))
                    lineText.Append(")"c)
                Else
                    lineText.Append(ResourceStrings.GetString(1018787402))
                    lineText.Append(values(_columnMap.GetStartXIndex()))
                    lineText.Append(" "c)
                    lineText.Append(values(_columnMap.GetStartYIndex()))
                    lineText.Append(ResourceStrings.GetString(1018772153))
                    lineText.Append(values(_columnMap.GetEndXIndex()))
                    lineText.Append(" "c)
                    lineText.Append(values(_columnMap.GetEndYIndex()))
                    lineText.Append(")"c)
                End If
                Dim lineChars As New SqlChars(New SqlString(lineText.ToString()))
                row(ResourceStrings.GetString(1018787104)) = SqlGeometry.STGeomFromText(lineChars, 0)
            End If
        End If

        ' A code index of 0 means there is no code field, so only positive indexes fill the code
        ' column through LookupErrorCode.
        If table.GetCodeIndex() > 0 Then
            row(ResourceStrings.GetString(1018787449)) = LookupErrorCode(values(table.GetCodeIndex()))
        End If

        If HasSourceTag Then
            row(ResourceStrings.GetString(1018772440).ToUpper()) = _schemaName
        End If

        ' A row that Rows.Add rejects, for example one repeating a primary key set by
        ' BuildTableSchema, is dropped without any message.
        Try
            table.Data.Rows.Add(row)
        Catch ex As Exception
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Has an empty body, so attaching it to an event accepts the event and does nothing.
    ''' </summary>
    Private Sub HandleNoOp(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

#Region "Import data"

    ''' <summary>
    ''' Copies every non-empty table to _sqlConnection with SqlBulkCopy, using explicit column
    ''' mappings. It returns False if any table failed, but still goes on to the remaining tables.
    ''' Each table's rows are cleared afterwards, so AddRowFromValues can fill the next batch from
    ''' empty.
    ''' </summary>
    Private Function BulkCopyAll() As Boolean
        Dim bulkCopy As SqlClient.SqlBulkCopy
        Dim msg As String
        Dim success As Boolean = True

        Dim tableHld As TableDefinition
        Dim columnHld As ImportOptions
        'set the progress label
        msg = ProgressImp.Text
        ' Saves the current progress text so it can be restored once all tables are copied.
        ' DoEvents lets the label repaint during the long copy.
        ProgressImp.Text = ResourceStrings.GetString(1018787436)
        Application.DoEvents()

        For Each tableHld In _tables

            If tableHld.Data.Rows.Count > 0 Then

                'set the sql bulk copy
                bulkCopy = New SqlClient.SqlBulkCopy(_sqlConnection)
                bulkCopy.DestinationTableName = tableHld.GetName()
                ' A timeout of 0 removes the time limit for the copy.
                bulkCopy.BulkCopyTimeout = 0

                Try

                    ' Once any mapping is added, SqlBulkCopy copies only mapped columns. A
                    ' single-table load maps three fixed columns; otherwise the name suffix
                    ' decides which fixed column is added.
                    If _tables.Count = 1 Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018779233), ResourceStrings.GetString(1018779233))
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787104), ResourceStrings.GetString(1018787104))
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787449), ResourceStrings.GetString(1018787449))
                    ElseIf tableHld.GetName().ToUpper().EndsWith(ResourceStrings.GetString(1018787341)) Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787004), ResourceStrings.GetString(1018787004))
                    ElseIf tableHld.GetName().ToUpper().EndsWith(ResourceStrings.GetString(1018787362)) Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787104), ResourceStrings.GetString(1018787104))
                    ElseIf tableHld.GetName().ToUpper().EndsWith(ResourceStrings.GetString(1018787374)) Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787449), ResourceStrings.GetString(1018787449))
                    ElseIf tableHld.GetName().ToUpper().EndsWith(ResourceStrings.GetString(1018787520)) Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018787104), ResourceStrings.GetString(1018787104))
                    End If

                    For Each columnHld In tableHld.Columns
                        ' Skipped-type fields are left out, matching BuildTableSchema, which never
                        ' created columns for them.
                        If columnHld.GetTableName().ToUpper() <> ResourceStrings.GetString(1018767274) Then
                            bulkCopy.ColumnMappings.Add(FormatIdentifier(columnHld.GetPath()), FormatIdentifier(columnHld.GetPath()))
                        End If
                    Next

                    If HasSourceTag Then
                        bulkCopy.ColumnMappings.Add(ResourceStrings.GetString(1018772440).ToUpper(), ResourceStrings.GetString(1018772440).ToUpper())
                    End If

                    bulkCopy.WriteToServer(tableHld.Data)
                Catch ex As Exception
                    ' failed to bulk copy
                    Dialogs.Log.WriteLine(ex.Message)
                    ' A failure is logged and shown in the error panel, and success becomes False.
                    ' The loop then moves on to the next table.
                    GetLabelFourteen.Image = ImageResources.ErrorImage()
                    GetLabelThirteen.Text = ResourceStrings.GetString(1018787570)
                    GetPanelTwo.Visible = True
                    success = False
                End Try
                ' Close and the row clearing below run whether or not the copy succeeded, so rows
                ' from a failed table are discarded rather than retried.
                bulkCopy.Close()

                'clear datatable
                tableHld.Data.Rows.Clear()

            End If
        Next

        ProgressImp.Text = msg

        Application.DoEvents()

        Return success

    End Function

    ''' <summary>
    ''' Runs when the SQL page is confirmed. It resolves the edition for the chosen table name and
    ''' renames _tables(0) to it. Setting e.Cancel keeps the wizard on this page.
    ''' </summary>
    Private Sub OnConfirmSqlPage(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)

        RequestedEdition = ResolveEdition(comboAttBox.Text, _licenseTier)
        _tables(0).SetName(ApplyNameCase(comboAttBox.Text))
        ' Silent runs take their options from _settings and return before anything is saved or any
        ' question is asked.
        If Dialogs.IsSilent = True Then
            RunPostProcessing = checkedBox.Checked
            If CBool(_settings.Depth) = True Then
                truncCeckbox.Checked = True
            End If
            If CBool(_settings.Priority) = True Then
                UpdateCopyBox.Checked = True
            End If
            ' In VB a string compared with Nothing is also equal to "", so an empty filter counts
            ' as no filter.
            If (_settings.Filter = Nothing) = False Then
                NewVersionCheckBox.Checked = True
                NewValueBox.Text = ApplyNameCase(_settings.Filter)
            Else
                NewVersionCheckBox.Checked = False
            End If
            Exit Sub
        End If
        'save truncate option to the user settings file
        SettingsAccess.Settings.Truncate = checkedBox.Checked
        SettingsAccess.Settings.Save()
        'ask before removing all existing data from the table
        If checkedBox.Checked = True And checkedBox.Visible = True Then

            If Dialogs.IsSilent = True Then
                RunPostProcessing = True
            Else
                If Dialogs.ShowMessage(_confirmMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _appTitle) = MsgBoxResult.No Then
                    RunPostProcessing = False
                    e.Cancel = True
                Else
                    RunPostProcessing = True
                End If
            End If
        Else
            RunPostProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Runs when the premium page is confirmed. When the prefix option is on, it checks the prefix
    ''' against the pattern and, for Oracle, limits it to three characters before resolving the
    ''' edition and asking about removing existing data.
    ''' </summary>
    Private Sub OnConfirmPremiumPage(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)

        If GetCheckBoxSeven.Checked = True Then

            'check table prefix name
            If Regex.IsMatch(GetTextBoxEleven.Text, ResourceStrings.GetString(1018785845)) = False Then
                Dialogs.ShowMessage(ResourceStrings.GetString(1018785829), MsgBoxStyle.Exclamation, _appTitle)
                e.Cancel = True
                Exit Sub
            Else
                If _databaseKind = TableTypes.DatabaseKind.Oracle Then
                    If GetTextBoxEleven.Text.Length > 3 Then
                        'prefix too long
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018786042), MsgBoxStyle.Exclamation, _appTitle)
                        ' A silent run cannot stay on the page, so the process ends with exit code
                        ' 1 instead.
                        If Dialogs.IsSilent = True Then
                            ExitCode = 1
                            Environment.Exit(ExitCode)
                        Else
                            e.Cancel = True
                            Exit Sub
                        End If

                    End If
                End If
            End If

        End If

        ' An empty name is passed because ResolveEdition ignores it for premium tiers and reads
        ' the names from the definitions.
        RequestedEdition = ResolveEdition(String.Empty, _licenseTier)

        'save truncate option to the user settings file
        SettingsAccess.Settings.TruncatePremium = GetCheckBoxTwo.Checked
        SettingsAccess.Settings.Save()
        'ask before removing all existing data from the tables
        If GetCheckBoxTwo.Checked = True And GetCheckBoxTwo.Visible = True And CheckNoProvinces() = False Then

            If Dialogs.IsSilent = True Then
                RunPostProcessing = True
            Else
                If Dialogs.ShowMessage(_confirmMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _appTitle) = MsgBoxResult.No Then
                    RunPostProcessing = False
                    e.Cancel = True
                Else
                    RunPostProcessing = True
                End If
            End If
        Else
            RunPostProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Applies to PostgreSQL only. hyp and Colhld are parallel lists of qualified table names and
    ''' column stems. For each pair whose stem-plus-suffix column is missing, two statements run in
    ''' order; the second runs only if the first succeeded, and a failure at either step is logged.
    ''' </summary>
    Private Sub EnsureSchemaExists()

        Dim i As Integer
        Dim hyp As List(Of String)
        Dim Colhld As List(Of String)

        If _databaseKind = TableTypes.DatabaseKind.PostgreSql Then
            hyp = New List(Of String)
            Colhld = New List(Of String)

            If _licenseTier = TableTypes.TableType.standard Or _licenseTier = TableTypes.TableType.standard_v2 Or _licenseTier = TableTypes.TableType.plus Or _licenseTier = TableTypes.TableType.plus_v2 Then
                hyp.Add(FormatQualifiedName(_tables(0).GetName()))
                Colhld.Add(ResourceStrings.GetString(1018767263))
            End If
            For Each conHld In _tables
                If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
                    If conHld.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018762953)) Then
                        hyp.Add(FormatQualifiedName(conHld.GetName()))
                        Colhld.Add(_databaseName)
                    End If
                End If
            Next

            If hyp.Count > 0 Then
                Dim sLastSch As String = String.Empty
                Dim clists As List(Of String) = Nothing
                ' A table's column list is reloaded only when the table name changes. The cache
                ' helps only while entries for the same table sit next to each other.
                For i = 0 To hyp.Count - 1
                    'check if the table has been changed
                    If Not hyp(i) = sLastSch Then
                        clists = LoadPgColumns(hyp(i))
                        sLastSch = hyp(i)
                    End If
                    Dim colName As String = CStr(Colhld(i) & ResourceStrings.GetString(1018787485))
                    If Dialogs.ListContains(clists, colName) = False Then

                        Dim truncMessage As String = String.Format(ResourceStrings.GetString(1018787471), hyp(i), colName)
                        Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018787673), hyp(i), colName))
                        If TryExecuteSql(truncMessage, True, 0) Then
                            truncMessage = String.Format(ResourceStrings.GetString(1018787698), hyp(i), colName, Colhld(i))
                            If TryExecuteSql(truncMessage, True, 0) = False Then
                                Dialogs.Log.WriteLine(_lastError)
                                AppendLog(ResourceStrings.GetString(1018787609))
                            End If
                        Else
                            Dialogs.Log.WriteLine(_lastError)
                            AppendLog(ResourceStrings.GetString(1018787609))
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry each to the caller's column and value lists and returns the connection
    ''' prefix joined with the database name. The table found by FindTableByName must exist among
    ''' _tables, because GetName is called on the result directly.
    ''' </summary>
    Private Function BuildHeaderScript(ByRef Clmns As List(Of String),
                                       ByRef Vals As List(Of String)) As String

        Dim sqlHld As New StringBuilder()
        sqlHld.Append(_connectionPrefix)
        sqlHld.Append(ResourceStrings.GetString(1018787636))
        sqlHld.Append(_databaseName)
        sqlHld.Append(ResourceStrings.GetString(1018787629))
        Clmns.Add(FindTableByName(ResourceStrings.GetString(1018767915)).GetName() + ResourceStrings.GetString(1018787781))
        Vals.Add(_databaseName + ResourceStrings.GetString(1018787485))
        Return sqlHld.ToString
    End Function

    ''' <summary>
    ''' Returns the first field of every row from the column query. The connection is opened if
    ''' needed and left open for later calls.
    ''' </summary>
    Private Function LoadPgColumns(ByVal Table As String) As List(Of String)
        Dim retn As New List(Of String)
        ' Only the part after the first separator is passed on. If there is no separator, IndexOf
        ' gives -1 and the whole name is used.
        Dim sqlHld As String = String.Format(ResourceStrings.GetString(1018787834), _databaseName2, Table.Substring(Table.IndexOf(ResourceStrings.GetString(1018778658)) + 1))
        If _postgresConnection.State <> ConnectionState.Open Then
            _postgresConnection.Open()
        End If
        Dim pgCmd As New Npgsql.NpgsqlCommand(sqlHld, _postgresConnection)
        Dim pgRdr As Npgsql.NpgsqlDataReader = pgCmd.ExecuteReader(CommandBehavior.Default)
        While pgRdr.Read()
            retn.Add(CStr(pgRdr.Item(0)))
        End While
        pgRdr.Close()
        pgCmd.Dispose()

        Return retn
    End Function

    ''' <summary>
    ''' For each existing column of the table, builds a derived name from the table, separator,
    ''' column and suffix. The first statement's result is ignored, and only a successful second
    ''' statement is logged.
    ''' </summary>
    Private Sub RecreatePgTables(ByVal Table As String)

        If _databaseKind = TableTypes.DatabaseKind.PostgreSql Then
            Dim hyp As List(Of String)
            Dim QueryHolder As String
            AppendLog(ResourceStrings.GetString(1018785912))
            hyp = LoadPgColumns(Table)
            For Each columnName As String In hyp
                Dim hypHld As String = Table + ResourceStrings.GetString(1018772141) + columnName + ResourceStrings.GetString(1018778798)
                QueryHolder = String.Format(ResourceStrings.GetString(1018785818), hypHld)
                TryExecuteSql(QueryHolder, False, 0)
                QueryHolder = String.Format(ResourceStrings.GetString(1018778965), hypHld, Table, columnName)
                If TryExecuteSql(QueryHolder, False, 0) = True Then
                    Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018778886), hypHld))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs one statement per table for every kind except Access. The log line is written whether
    ''' or not the statement succeeded.
    ''' </summary>
    Private Sub DropTables()

        If _databaseKind <> TableTypes.DatabaseKind.Access Then
            ProgressImp.Text = ResourceStrings.GetString(1018785955)
            For Each tableHld As TableDefinition In _tables
                Dim tableName As String = FormatQualifiedName(tableHld.GetName())
                AppendLog(String.Format(ResourceStrings.GetString(1018786135), tableName))
                TryExecuteSql(String.Format(ResourceStrings.GetString(1018786122), tableName), False, 0)
                Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018786147), tableName))
            Next
            ProgressImp.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Each match is replaced by its first character plus the replacement text. String.Replace
    ''' changes every occurrence, so a match text repeated later is handled in a single pass. Both
    ''' the before and after text are logged with the line number whenever anything matched.
    ''' </summary>
    Private Function EscapeIdentifiers(ByVal lineNumber As Long, ByVal text As String) As String
        Dim str As String = text
        Dim chg As Boolean = False
        Dim mc As MatchCollection = Regex.Matches(str, ResourceStrings.GetString(1018786071))
        For gg As Integer = 0 To mc.Count - 1
            Dim hyp As String = mc(gg).Value
            Dim hypSub As String = hyp.Substring(0, 1) + ResourceStrings.GetString(1018786051)
            str = str.Replace(hyp, hypSub)
            chg = True
        Next
        If chg = True Then
            Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018786056), lineNumber))
            Dialogs.Log.WriteLine(ResourceStrings.GetString(1018786271) + text)
            Dialogs.Log.WriteLine(ResourceStrings.GetString(1018786248) + str)
        End If
        Return str
    End Function

    ''' <summary>
    ''' Only the SQL Server kinds run the query; every other kind returns False. The result is True
    ''' when the first value of the first row is not DBNull.
    ''' </summary>
    Private Function TableHasRows(ByVal str As String) As Boolean
        Dim ret As Boolean = False
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServer2005
                If _sqlConnection.State <> ConnectionState.Open Then
                    _sqlConnection.Open()
                End If
                Dim sqlComH As New SqlClient.SqlCommand(String.Format(ResourceStrings.GetString(1018786293), str), _sqlConnection)
                Dim sqlRead As SqlClient.SqlDataReader = Nothing
                Try
                    sqlRead = sqlComH.ExecuteReader
                    ' If the query returns no row, reading sqlRead(0) throws. The empty Catch
                    ' turns that, like any other error, into False.
                    sqlRead.Read()
                    If IsDBNull(sqlRead(0)) = False Then
                        ret = True
                    End If
                    sqlRead.Close()
                Catch ex As Exception
                Finally
                    If sqlRead IsNot Nothing Then sqlRead.Close()
                End Try
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' RunPreparation forces premium_v2. Otherwise each candidate name that matches an existing
    ''' table in schema newNS, compared case-insensitively, is tested against the standard,
    ''' standard_v2, plus and plus_v2 definitions in that order. If none fit, the premium pair is
    ''' tried. The result is None when nothing matches.
    ''' </summary>
    Private Function ResolveEdition(ByVal newAtt As String, ByVal standAtt As TableTypes.TableType) As TableTypes.TableType
        Dim rettype As TableTypes.TableType = TableTypes.TableType.None
        If RunPreparation = True Then 'return premium
            rettype = TableTypes.TableType.premium_v2
        Else
            Dim newNS As String = String.Empty
            Dim cCount As List(Of String) = New List(Of String)
            Dim cdbTables As List(Of ExistingTable)
            If standAtt = TableTypes.TableType.premium Or standAtt = TableTypes.TableType.premium_v2 Then
                newNS = txtGseqName.Text
                Dim incResult As New List(Of TableDefinition)
                If LoadDefinitions(standAtt, incResult, Nothing) = True Then
                    For Each retM In incResult
                        If retM.GetName().ToLower().EndsWith(ResourceStrings.GetString(1018772309)) = False Then
                            cCount.Add(retM.GetName())
                        End If
                    Next
                End If
            Else
                newNS = gwdNameTxt.Text
                cCount.Add(newAtt)
            End If
            cdbTables = New List(Of ExistingTable)
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Access
                    ' An Access file that does not exist yet has no tables, so the list stays
                    ' empty and the result is None.
                    If File.Exists(TargetFilePath) = True Then
                        cdbTables = LoadOleDbTables()
                    End If
                Case TableTypes.DatabaseKind.Oracle
                    cdbTables = LoadOracleObjects(False)
                Case TableTypes.DatabaseKind.PostgreSql
                    cdbTables = LoadPostgresObjects(False)
                Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServer2005
                    cdbTables = ReadTableEntries(False)
            End Select

            If cdbTables.Count > 0 Then
                For Each cDbCount In cCount
                    Dim caseMatch As Boolean = False
                    Dim cDbHelper As String = cDbCount.ToUpper
                    For Each retFC In cdbTables

                        If cDbHelper = retFC.GetName().ToUpper And retFC.GetSchemaName().ToUpper = newNS.ToUpper Then
                            caseMatch = True
                            Exit For
                        End If

                    Next
                    ' A match sets unrecognisedTable first, so a table none of the definitions fit
                    ' still differs from None. Later candidates can overwrite the result, because
                    ' only a premium result stops the loop.
                    If caseMatch = True Then
                        rettype = TableTypes.TableType.unrecognisedTable
                        Dim FGISAtt As List(Of String) = GetTableColumns(newNS, cDbCount)
                        'standard
                        If CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.standard) = True Then
                            rettype = TableTypes.TableType.standard
                            'standard v2
                        ElseIf CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.standard_v2) = True Then
                            rettype = TableTypes.TableType.standard_v2
                            'plus
                        ElseIf CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.plus) = True Then
                            rettype = TableTypes.TableType.plus
                            'plus v2
                        ElseIf CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.plus_v2) = True Then
                            rettype = TableTypes.TableType.plus_v2
                        Else
                            ' a table that matches both premium and premium_v2 is left open
                            Dim isPremium As Boolean = CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.premium)
                            Dim isPremiumv2 As Boolean = CheckTableColumns(cDbHelper, FGISAtt, TableTypes.TableType.premium_v2)
                            ' A table that fits both premium definitions keeps its earlier result,
                            ' and the loop continues. Exactly one match sets that tier and stops.
                            If Not (isPremium And isPremiumv2) Then
                                If isPremium = True Then
                                    rettype = TableTypes.TableType.premium
                                End If
                                If isPremiumv2 = True Then
                                    rettype = TableTypes.TableType.premium_v2
                                End If
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return rettype
    End Function

    ''' <summary>
    ''' Returns True when every non-skipped column of the tier's definitions, after ApplyNameCase,
    ''' appears in attrCol. It throws if the definitions cannot be loaded. A Nothing attrCol also
    ''' returns True without any comparison.
    ''' </summary>
    Private Function CheckTableColumns(ByVal tble As String, ByVal attrCol As List(Of String), ByVal UseSchema As TableTypes.TableType) As Boolean
        Dim ltemCol As List(Of TableDefinition)
        Dim rettype As Boolean = True
        ltemCol = New List(Of TableDefinition)
        If LoadDefinitions(UseSchema, ltemCol, Nothing) = True Then
            If IsNothing(attrCol) = False Then
                For Each caddres In ltemCol
                    Dim checkTable As Boolean = True
                    ' A tier with one definition is checked whatever tble is. With several
                    ' definitions, only the one whose name matches is checked, so a name matching
                    ' none of them leaves the result True.
                    If ltemCol.Count > 1 Then
                        checkTable = tble.ToUpper = caddres.GetName().ToUpper
                    End If
                    If checkTable = True Then
                        For Each ra In caddres.Columns
                            If ra.GetTableName().ToUpper <> ResourceStrings.GetString(1018767274) Then
                                If Dialogs.ListContains(attrCol, ApplyNameCase(ra.GetPath())) = False Then
                                    rettype = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    If rettype = False Then
                        Exit For
                    End If
                Next
            End If
        Else
            Throw New Exception(String.Format(ResourceStrings.GetString(1018786199), UseSchema))
        End If
        Return rettype
    End Function

    ''' <summary>
    ''' Calls the column loader for the current database kind. An unknown kind shows a message and
    ''' returns Nothing, which CheckTableColumns accepts without comparing.
    ''' </summary>
    Private Function GetTableColumns(ByVal schemaName As String, ByVal table As String) As List(Of String)
        Dim cVals As List(Of String) = Nothing
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Access
                cVals = LoadOleDbOwners(table)
            Case TableTypes.DatabaseKind.Oracle
                cVals = LoadOracleTables(table)
            Case TableTypes.DatabaseKind.PostgreSql
                cVals = LoadPostgresColumns(schemaName, table)
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServer2005
                cVals = LoadSqlServerColumns(schemaName, table)
            Case Else
                MessageBox.Show(ResourceStrings.GetString(1018786218), _appTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select
        Return cVals
    End Function

#End Region

End Class
