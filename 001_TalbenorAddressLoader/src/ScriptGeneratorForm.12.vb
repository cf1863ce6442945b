' Generates and runs database-specific SQL for the form, choosing the text and the number of
' statements for each dialect from _databaseKind. RunScripts runs one statement per selected
' column and passes the columns that succeeded to ApplyStatements, which runs a drop and then a
' create for each one. BuildCreateScript gathers column lists from seven tables through
' CollectColumnDefinitions, uses them to build a two-part statement returned through viewSql, and
' executes a second statement built from the same lists. For Ingres and Oracle it then runs more
' statements that name a sequence. Failures are reported through Dialogs.StatusWindow using the
' _lastError text that is read after a failed TryExecuteSql call.
Option Explicit On
Option Strict Off

Imports System.Text.RegularExpressions
Imports System.Text

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Does nothing when no columns are selected, so ApplyStatements is not called in that case.
    ''' Otherwise each selected column gets its own statement and its own status and log line, and
    ''' one failed column does not stop the ones after it.
    ''' </summary>
    Private Sub RunScripts(sourceName As String)
        Dim selectedColumns As List(Of String) = GetSelectedColumns()
        If selectedColumns.Count <= 0 Then Return

        ' Only the table's name is kept. The Postgres and Oracle templates receive it through
        ' ApplyNameCase, while the Ingres, MSSQL and SQLite template receives it through
        ' FormatQualifiedName.
        Dim buildingTable As String = ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018781086)).GetName())

        Dim qualifiedFields As New List(Of String)
        Dim fieldNames As New List(Of String)
        Dim fieldTypes As New List(Of String)
        Dim flaggedColumns As New List(Of String)
        ' Only fieldNames is used below, to find the key field. The other three lists are filled
        ' because CollectColumnDefinitions always appends to all of them.
        CollectColumnDefinitions(ResourceStrings.GetString(1018780840), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)

        ' The first field whose lowercased name ends with the resource suffix becomes the key. If
        ' no field matches, keyField stays empty and is passed to FormatIdentifier unchanged.
        Dim keyField As String = String.Empty
        For Each fieldName In fieldNames
            If fieldName.ToLower.EndsWith(ResourceStrings.GetString(1018765685)) Then
                keyField = fieldName
                Exit For
            End If
        Next

        Dim addedColumns As List(Of String) = New List(Of String)()
        For index As Integer = 0 To selectedColumns.Count - 1
            Dim originalName As String = selectedColumns(index)
            Dim columnName As String = originalName

            ' A column name that matches the pattern gets a prefix. The prefixed name goes into
            ' the SQL and into addedColumns, while the unprefixed name is used for the message,
            ' the log and the fifth format argument. BuildCreateScript applies the same rule, so
            ' the names produced in both places match.
            If Regex.IsMatch(columnName, ResourceStrings.GetString(1018774171)) Then
                columnName = ResourceStrings.GetString(1018774151) & columnName
            End If

            Dim sql As String = String.Empty

            ' Each dialect has its own template with five placeholders in the same order: source
            ' table, building table, key field, column identifier and original column name.
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Postgres
                    sql = String.Format(ResourceStrings.GetString(1018774159), _
                        ApplyNameCase(sourceName), _
                        ApplyNameCase(buildingTable), _
                        FormatIdentifier(keyField), _
                        FormatIdentifier(columnName), _
                        originalName _
                    )
                Case TableTypes.DatabaseKind.Ingres, TableTypes.DatabaseKind.MSSQL, TableTypes.DatabaseKind.SQLite
                    sql = String.Format(ResourceStrings.GetString(1018774302), _
                        FormatQualifiedName(sourceName), _
                        FormatQualifiedName(buildingTable), _
                        FormatIdentifier(keyField), _
                        FormatIdentifier(columnName), _
                        originalName _
                    )
                Case TableTypes.DatabaseKind.Oracle
                    sql = String.Format(ResourceStrings.GetString(1018774496), _
                        ApplyNameCase(sourceName), _
                        ApplyNameCase(buildingTable), _
                        FormatIdentifier(keyField), _
                        FormatIdentifier(columnName), _
                        originalName _
                    )
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018776655), MsgBoxStyle.Critical, _appTitle)
            End Select

            ' The wait cursor is set before each column's statement and reset after it, so the
            ' cursor returns to default between columns.
            Cursor.Current = Cursors.WaitCursor
            Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018776633) & originalName)
            AppendLog(ResourceStrings.GetString(1018776633) & originalName)

            ' After a failure, _lastError is read to report the cause. Only columns whose
            ' statement succeeded are recorded, and they are recorded in their prefixed form.
            If Not (TryExecuteSql(sql, False, 0)) Then
                Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018776784) & _lastError)
            Else
                addedColumns.Add(columnName)
            End If
            Cursor.Current = Cursors.Default
        Next

        ' ApplyStatements receives only the columns whose statement succeeded. If every column
        ' failed, it gets an empty list and runs nothing.
        ApplyStatements(sourceName, addedColumns)

    End Sub

    ''' <summary>
    ''' Runs a fixed resource statement against the table that FindSelectedName picks. If no table
    ''' matches, the name is empty and nothing runs. The result of TryExecuteSql is not checked.
    ''' </summary>
    Private Sub RunSelectedCommand()
        Dim selectedName As String = FindSelectedName()
        If (selectedName <> String.Empty) Then
            Dim sql As String = ResourceStrings.GetString(1018780755) & FormatQualifiedName(selectedName)
            TryExecuteSql(sql, False, 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the main statement succeeds and, for Ingres and Oracle, every required
    ''' follow-up statement succeeds too. viewSql is assigned before anything executes, so the
    ''' caller receives it even when the result is False. flaggedColumns is cleared and refilled.
    ''' headerColumns is filled only on the Ingres path, through BuildHeaderScript.
    ''' </summary>
    Private Function BuildCreateScript(sourceName As String, ByRef viewSql As String, ByRef flaggedColumns As List(Of String), ByRef headerColumns As List(Of String)) As Boolean
        Dim createSql As String = String.Empty

        Dim mainTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780840)).GetName())
        Dim secondTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780976)).GetName())
        Dim thirdTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018768712)).GetName())
        Dim fourthTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780985)).GetName())
        Dim fifthTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780966)).GetName())
        FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018781086)).GetName())
        Dim seventhTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018776770)).GetName())
        Dim sixthTable As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018767915)).GetName())

        ' CollectColumnDefinitions only appends, so clearing here means the caller's list holds
        ' only the columns gathered by this call.
        flaggedColumns.Clear()

        Dim qualifiedFields As List(Of String) = New List(Of String)()
        Dim fieldNames As List(Of String) = New List(Of String)()

        Dim fieldTypes As List(Of String) = New List(Of String)()
        Dim headerTypes As List(Of String) = New List(Of String)()

        Dim headerScript As String = String.Empty

        ' The seven tables are collected in the order main, second, third, fourth, fifth, sixth,
        ' seventh. Each marked option adds one entry to qualifiedFields, fieldNames and
        ' fieldTypes, so a given index refers to the same column in all three lists.
        CollectColumnDefinitions(ResourceStrings.GetString(1018780840), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018780976), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018768712), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018780985), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018780966), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018767915), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)
        CollectColumnDefinitions(ResourceStrings.GetString(1018776770), qualifiedFields, fieldNames, fieldTypes, flaggedColumns)

        ' qualifiedFields, fieldNames and fieldTypes grow together, so one bound serves the loops
        ' over each of them. If there are no marked columns, lastIndex is -1 and those loops are
        ' skipped.
        Dim lastIndex As Integer = qualifiedFields.Count - 1

        ' Builds the trailing clause that links the tables through resource fragments. The second,
        ' fifth, sixth and seventh tables are each tied to the main table, and the third and
        ' fourth tables are tied to the second table.
        Dim joinBuilder As New StringBuilder(ResourceStrings.GetString(1018776779))
        joinBuilder.Append(mainTable)
        joinBuilder.Append(ResourceStrings.GetString(1018781140))
        joinBuilder.Append(secondTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(mainTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776825))
        joinBuilder.Append(secondTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776808))
        joinBuilder.Append(thirdTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(secondTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776704))
        joinBuilder.Append(thirdTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776755))
        joinBuilder.Append(fourthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(secondTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776704))
        joinBuilder.Append(fourthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776755))
        joinBuilder.Append(fifthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(mainTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776825))
        joinBuilder.Append(fifthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776808))
        joinBuilder.Append(sixthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(mainTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776825))
        joinBuilder.Append(sixthTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776808))
        joinBuilder.Append(seventhTable)
        joinBuilder.Append(ResourceStrings.GetString(1018768306))
        joinBuilder.Append(mainTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776825))
        joinBuilder.Append(seventhTable)
        joinBuilder.Append(ResourceStrings.GetString(1018776747))

        ' Builds two parallel lists. The first holds target names: the database name, every
        ' fieldName, a fixed name, an optional extra name and, for Ingres, the header columns.
        ' After a fixed fragment, the second list holds the matching source expressions in the
        ' same order. Both lists must have the same length and order.
        Dim viewBuilder As New StringBuilder(ResourceStrings.GetString(1018765615))
        viewBuilder.Append(FormatQualifiedName(sourceName))
        viewBuilder.Append(ResourceStrings.GetString(1018776919))
        viewBuilder.Append(ApplyNameCase(_databaseName))

        For t As Integer = 0 To lastIndex
            viewBuilder.Append(ResourceStrings.GetString(1018772153))
            viewBuilder.Append(fieldNames(t))
        Next

        viewBuilder.Append(ResourceStrings.GetString(1018772153))
        viewBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018776925)))

        ' The extra name is left out for Postgres and SQLite. The same condition appears again in
        ' the expression list so the two lists stay aligned.
        If (_databaseKind <> TableTypes.DatabaseKind.Postgres) And (_databaseKind <> TableTypes.DatabaseKind.SQLite) Then
            viewBuilder.Append(ResourceStrings.GetString(1018772153))
            viewBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018774130)))
        End If

        ' headerTypes starts empty and is read only after BuildHeaderScript has been given it.
        ' headerScript is kept for the second statement as well.
        If _databaseKind = TableTypes.DatabaseKind.Ingres Then
            headerScript = BuildHeaderScript(headerTypes, headerColumns)

            For Each headerColumn In headerColumns
                viewBuilder.Append(ResourceStrings.GetString(1018772153))
                viewBuilder.Append(headerColumn)
            Next
        End If

        viewBuilder.Append(ResourceStrings.GetString(1018776944))
        ' The database-name expression is qualified by the sixth table, matching the position of
        ' _databaseName at the start of the first list.
        viewBuilder.Append(sixthTable)
        viewBuilder.Append("."c)

        viewBuilder.Append(ApplyNameCase(_databaseName))

        ' qualifiedFields is walked in the same index order as fieldNames above, so each source
        ' expression lines up with its target name.
        For t As Integer = 0 To lastIndex
            viewBuilder.Append(ResourceStrings.GetString(1018772153))
            viewBuilder.Append(qualifiedFields(t))
        Next

        viewBuilder.Append(ResourceStrings.GetString(1018772153))
        viewBuilder.Append(seventhTable)
        viewBuilder.Append("."c)
        viewBuilder.Append(FormatIdentifier(ResourceStrings.GetString(1018776925)))

        If (_databaseKind <> TableTypes.DatabaseKind.Postgres) And (_databaseKind <> TableTypes.DatabaseKind.SQLite) Then
            viewBuilder.Append(ResourceStrings.GetString(1018772153))
            viewBuilder.Append(mainTable)
            viewBuilder.Append("."c)
            viewBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018774130)))
        End If

        ' Each Ingres header type is wrapped in a resource fragment and a closing parenthesis,
        ' pairing by position with the header columns added earlier.
        If _databaseKind = TableTypes.DatabaseKind.Ingres Then
            For Each headerType In headerTypes
                viewBuilder.Append(ResourceStrings.GetString(1018776929))
                viewBuilder.Append(headerType)
                viewBuilder.Append(")"c)
            Next
        End If

        ' The table-linking clause comes last, after all the expressions.
        viewBuilder.Append(joinBuilder.ToString())

        viewSql = viewBuilder.ToString()

        ' Column definitions in order: a fixed first column, the connection prefix and database
        ' name, each fieldName with its fieldType, a second fixed column, a dialect-specific
        ' fragment, each selected column, the Ingres header script, then a closing clause over the
        ' first fixed column.
        Dim createBuilder As New StringBuilder(ResourceStrings.GetString(1018767307))
        createBuilder.Append(FormatQualifiedName(sourceName))
        createBuilder.Append(ResourceStrings.GetString(1018767359))

        Dim converted As Boolean = False

        createBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018776858)))
        createBuilder.Append(" "c)

        ' The first column's type depends on the dialect. Postgres converts one resource type,
        ' MSSQL and SQLite take a resource text unconverted, and Ingres and Oracle convert the
        ' same type used for the second fixed column.
        If _databaseKind = TableTypes.DatabaseKind.Postgres Then
            createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018776835), converted))
        ElseIf _databaseKind = TableTypes.DatabaseKind.MSSQL Or _databaseKind = TableTypes.DatabaseKind.SQLite Then
            createBuilder.Append(ResourceStrings.GetString(1018780078))
        Else
            createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018765377), converted))
        End If

        createBuilder.Append(ResourceStrings.GetString(1018772153))
        createBuilder.Append(ApplyNameCase(_connectionPrefix))
        createBuilder.Append(" "c)
        createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018767241), converted))
        createBuilder.Append(ResourceStrings.GetString(1018772153))
        createBuilder.Append(ApplyNameCase(_databaseName))
        createBuilder.Append(" "c)
        createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018767241), converted))

        For z As Integer = 0 To lastIndex
            createBuilder.Append(ResourceStrings.GetString(1018772153))
            createBuilder.Append(fieldNames(z))
            createBuilder.Append(" "c)
            createBuilder.Append(fieldTypes(z))
        Next

        createBuilder.Append(ResourceStrings.GetString(1018772153))
        createBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018776925)))
        createBuilder.Append(" "c)
        createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018765377), converted))

        ' Postgres and SQLite add nothing at this point. Any kind not listed shows an error
        ' message, but the statement is still built and run.
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Ingres
                createBuilder.Append(ResourceStrings.GetString(1018765415))
            Case TableTypes.DatabaseKind.MSSQL
                createBuilder.Append(ResourceStrings.GetString(1018765341))
            Case TableTypes.DatabaseKind.Oracle
                createBuilder.Append(ResourceStrings.GetString(1018765371))
            Case TableTypes.DatabaseKind.Postgres
            Case TableTypes.DatabaseKind.SQLite
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018776882), MsgBoxStyle.Critical, _appTitle)
        End Select

        ' Selected columns are read again and prefixed under the same rule as in RunScripts. Each
        ' one gets the same converted type.
        Dim selectedColumns As List(Of String) = GetSelectedColumns()

        For l As Integer = 0 To selectedColumns.Count - 1
            createBuilder.Append(ResourceStrings.GetString(1018772153))
            Dim columnName As String = selectedColumns(l)
            If Regex.IsMatch(columnName, ResourceStrings.GetString(1018774171)) Then
                columnName = ResourceStrings.GetString(1018774151) & columnName
            End If
            createBuilder.Append(FormatIdentifier(columnName))
            createBuilder.Append(" "c)
            createBuilder.Append(ConvertSyntax(ResourceStrings.GetString(1018777075), converted))
        Next

        ' Appended only for Ingres, and only when BuildHeaderScript returned non-empty text.
        If _databaseKind = TableTypes.DatabaseKind.Ingres AndAlso headerScript <> String.Empty Then
            createBuilder.Append(ResourceStrings.GetString(1018772153))
            createBuilder.Append(headerScript)
        End If

        createBuilder.Append(ResourceStrings.GetString(1018765500))
        ' The closing clause names an object made from sourceName plus a resource suffix, passed
        ' through FormatOwnedName, and refers to the first fixed column.
        createBuilder.Append(FormatOwnedName(sourceName & ResourceStrings.GetString(1018765470)))
        createBuilder.Append(ResourceStrings.GetString(1018765648))
        createBuilder.Append(ApplyNameCase(ResourceStrings.GetString(1018776858)))
        createBuilder.Append(")"c)

        If _databaseKind = TableTypes.DatabaseKind.Ingres Then
            createBuilder.Append(ResourceStrings.GetString(1018765664))
        End If

        createBuilder.Append(ResourceStrings.GetString(1018777071))

        createSql = createBuilder.ToString()

        ' If this statement fails, the method returns False without running any of the dialect
        ' follow-ups. Postgres, MSSQL and SQLite need nothing more after it succeeds.
        If TryExecuteSql(createSql, True, 0) Then
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Postgres, TableTypes.DatabaseKind.MSSQL, TableTypes.DatabaseKind.SQLite
                    Return True
                Case TableTypes.DatabaseKind.Ingres

                    ' The Ingres sequence name is the qualified source name plus a suffix. The
                    ' drop is tried first and its result is not used to decide anything, so a
                    ' missing sequence does not stop the steps. The create statement and the two
                    ' statements that tie the source table to the sequence must then each succeed
                    ' in turn. Any failure returns False, and the statements that already
                    ' succeeded stay in effect.
                    Dim sequenceName As String = FormatQualifiedName(sourceName) & ResourceStrings.GetString(1018776980)

                    Dim dropSql As String = ResourceStrings.GetString(1018776963) & sequenceName
                    converted = TryExecuteSql(dropSql, False, 0)

                    Dim sequenceSql As String = ResourceStrings.GetString(1018777012) & sequenceName

                    If TryExecuteSql(sequenceSql, True, 0) Then

                        Dim firstSql As String = ResourceStrings.GetString(1018766088) & FormatQualifiedName(sourceName) & ResourceStrings.GetString(1018777007) & sequenceName & ResourceStrings.GetString(1018777157)
                        If TryExecuteSql(firstSql, True, 0) Then

                            Dim secondSql As String = ResourceStrings.GetString(1018777202) & FormatQualifiedName(sourceName) & ResourceStrings.GetString(1018777185) & sequenceName & ResourceStrings.GetString(1018777157)
                            If TryExecuteSql(secondSql, True, 0) Then
                                Return True
                            End If
                        End If
                    End If
                    Return False
                Case TableTypes.DatabaseKind.Oracle
                    ' Unlike Ingres, the Oracle sequence and trigger names are built from the raw
                    ' sourceName without FormatQualifiedName. The drop result is again not used to
                    ' decide anything. The sequence statement and then the trigger statement must
                    ' both succeed for the method to return True.
                    Dim oracleSequence As String = sourceName & ResourceStrings.GetString(1018777138)

                    Dim dropSql As String = ResourceStrings.GetString(1018776963) & oracleSequence
                    converted = TryExecuteSql(dropSql, False, 0)

                    Dim sequenceSql As String = String.Format(ResourceStrings.GetString(1018777145), oracleSequence)

                    If TryExecuteSql(sequenceSql, True, 0) Then
                        Dim triggerName As String = sourceName & ResourceStrings.GetString(1018777318)
                        Dim triggerSql As String = String.Format(ResourceStrings.GetString(1018777233), triggerName, sourceName, oracleSequence)
                        If TryExecuteSql(triggerSql, True, 0) Then
                            Return True
                        End If
                    End If
                    Return False
                ' Any kind not handled above, MySQL included, reaches this branch after the main
                ' statement has already run, and the method returns False.
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018776882), MsgBoxStyle.Critical, _appTitle)
                    Return False
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Appends one entry per marked option to qualifiedFields, fieldTypes and fieldNames, and also
    ''' to flaggedColumns when the option is acknowledged. Nothing is cleared, so callers can build
    ''' up lists across several tables. usedNames is local, so duplicate names are resolved only
    ''' within one table.
    ''' </summary>
    Private Sub CollectColumnDefinitions(tableKey As String, ByRef qualifiedFields As List(Of String), ByRef fieldNames As List(Of String), ByRef fieldTypes As List(Of String), ByRef flaggedColumns As List(Of String))

        Dim table As TableDefinition = FindTableByName(tableKey)
        Dim tableName As String = ApplyNameCase(table.GetName())
        Dim prefix As String = ApplyNameCase(table.GetPrefix())

        Dim usedNames As New List(Of String)
        For Each options As ImportOptions In table.Options
            ' The value from GetTableName does two jobs: it filters options against a resource
            ' value after upper-casing, and after ConvertSyntax it becomes the column's type.
            If options.GetIsMarked() And (options.GetTableName().ToUpper <> ResourceStrings.GetString(1018767274)) Then

                qualifiedFields.Add(tableName & ResourceStrings.GetString(1018778658) & FormatIdentifier(options.GetPath()))

                fieldTypes.Add(ConvertSyntax(options.GetTableName(), False))

                ' The alias is the table prefix, a separator and the option path, case-adjusted.
                ' qualifiedFields keeps the unaltered path, so only this alias changes when names
                ' collide.
                Dim candidate As String = ApplyNameCase(prefix & ResourceStrings.GetString(1018772141) & options.GetPath())

                ' Collisions are checked without regard to case. A clashing name keeps its length,
                ' and its last characters are replaced by a counter. For example, if "P_CODE" is
                ' taken, it tries "P_COD1", then "P_COD2", and so on. At counter 10 two characters
                ' are replaced, giving "P_CO10".
                If ContainsIgnoreCase(usedNames, candidate) Then
                    Dim counter As Integer = 1
                    Dim found As Boolean = False
                    While found = False
                        Dim suffix As String = CStr(counter)
                        Dim numberedName As String = candidate.Substring(0, candidate.Length - suffix.Length) & suffix
                        If Not (ContainsIgnoreCase(usedNames, numberedName)) Then
                            usedNames.Add(numberedName)
                            fieldNames.Add(numberedName)
                            ' flaggedColumns records the final numbered name, so it matches the
                            ' entry added to fieldNames.
                            If options.GetIsAcknowledged() Then
                                flaggedColumns.Add(numberedName)
                            End If
                            found = True
                        Else
                            counter = counter + 1
                        End If
                    End While
                Else
                    usedNames.Add(candidate)
                    fieldNames.Add(candidate)
                    If options.GetIsAcknowledged() Then
                        flaggedColumns.Add(candidate)
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Picks the first table in _tables whose lowercased name ends with the resource suffix, and
    ''' returns the empty string when none matches. GetSelectedColumns uses the same test, so both
    ''' refer to the same table.
    ''' </summary>
    Private Function FindSelectedName() As String
        Dim selectedName As String = String.Empty
        For Each table As TableDefinition In _tables
            If table.GetName().ToLower.EndsWith(ResourceStrings.GetString(1018772309)) Then
                selectedName = ApplyNameCase(table.GetName())
                Exit For
            End If
        Next
        Return selectedName
    End Function

    ''' <summary>
    ''' Copies the column names of the table that FindSelectedName matches into a new list, so
    ''' changing the returned list does not alter table.Columns. Returns an empty list when no table
    ''' matches.
    ''' </summary>
    Private Function GetSelectedColumns() As List(Of String)
        Dim columns As New List(Of String)
        For Each table As TableDefinition In _tables
            If table.GetName().ToLower.EndsWith(ResourceStrings.GetString(1018772309)) Then
                For x As Integer = 0 To table.Columns.Count - 1
                    columns.Add(table.Columns(x))
                Next
                Exit For
            End If
        Next
        Return columns
    End Function

    ''' <summary>
    ''' MySQL, Postgres, MSSQL and SQLite always return True. Ingres uses the result of
    ''' RecordVersion, and Oracle uses whether TableExists. Any other kind shows an error message
    ''' and then also returns True.
    ''' </summary>
    Private Function RequiresCheck(tableName As String) As Boolean
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.MySQL, TableTypes.DatabaseKind.Postgres, TableTypes.DatabaseKind.MSSQL, TableTypes.DatabaseKind.SQLite
                Return True
            Case TableTypes.DatabaseKind.Ingres
                Return RecordVersion(tableName, False)
            Case TableTypes.DatabaseKind.Oracle
                Return TableExists(tableName)
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018777453), MsgBoxStyle.Critical, _appTitle)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' For each column, builds an object name from the raw tableName, a separator, the column and a
    ''' suffix. It tries a drop, then runs a dialect-specific statement over the table and that
    ''' column.
    ''' </summary>
    Private Sub ApplyStatements(tableName As String, columns As List(Of String))

        Dim quotedTable As String = ApplyNameCase(tableName)

        For Each column In columns

            Dim fieldName As String = tableName & ResourceStrings.GetString(1018772141) & column & ResourceStrings.GetString(1018778666)

            If (_databaseKind = TableTypes.DatabaseKind.Oracle) Then
                ' Oracle names longer than 30 characters are cut to exactly 30: the first 3
                ' characters plus the last 27 upper-cased. For example, a 40-character name keeps
                ' characters 0 to 2 and 13 to 39. Shorter Oracle names are only case-adjusted.
                If fieldName.Length > 30 Then
                    fieldName = fieldName.Substring(0, 3) & fieldName.Substring(fieldName.Length - 27, 27).ToUpper
                Else
                    fieldName = ApplyNameCase(fieldName)
                End If
            Else
                fieldName = ApplyNameCase(fieldName)
            End If

            ' The drop result is ignored, so a name that does not exist yet does not block the
            ' statement that follows.
            Dim dropSql As String = ResourceStrings.GetString(1018777919) & fieldName

            TryExecuteSql(dropSql, False, 0)

            Dim sql As New StringBuilder(ResourceStrings.GetString(1018768121))
            sql.Append(fieldName)
            sql.Append(ResourceStrings.GetString(1018768306))

            ' Ingres passes the column without ApplyNameCase, while the other dialects case-adjust
            ' it. An unhandled kind shows an error and leaves the method, skipping the remaining
            ' columns.
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.Oracle, TableTypes.DatabaseKind.Postgres
                    sql.Append(quotedTable)
                    sql.Append("("c)
                    sql.Append(ApplyNameCase(column))
                    sql.Append(")"c)
                Case TableTypes.DatabaseKind.Ingres
                    sql.Append(quotedTable)
                    sql.Append(ResourceStrings.GetString(1018778833))
                    sql.Append("("c)
                    sql.Append(column)
                    sql.Append(")"c)
                Case TableTypes.DatabaseKind.MSSQL, TableTypes.DatabaseKind.SQLite
                    sql.Append("["c)
                    sql.Append(quotedTable)
                    sql.Append(ResourceStrings.GetString(1018777387))
                    sql.Append(ApplyNameCase(column))
                    sql.Append(")"c)
                Case Else
                    Dialogs.ShowMessage(ResourceStrings.GetString(1018777553), MsgBoxStyle.Critical, _appTitle)
                    Return
            End Select

            Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018777581) & fieldName)
            AppendLog(ResourceStrings.GetString(1018777581) & fieldName)

            ' If the lowercased error text contains the resource marker, the method reports it
            ' against the table and stops processing further columns. Other errors are reported
            ' and the loop moves on to the next column.
            If Not TryExecuteSql(sql.ToString(), False, 0) Then
                If _lastError.ToLower.Contains(ResourceStrings.GetString(1018777476)) Then
                    Dialogs.StatusWindow.AddMessage(String.Format(ResourceStrings.GetString(1018777535), tableName))
                    Return
                End If
                Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018776784) & _lastError)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds one statement for the table and column whose shape depends on the dialect. Ingres and
    ''' MSSQL first drop a name made from FormatOwnedName of the table, the column and a fixed
    ''' suffix. MSSQL's statement names only that name and the table, not the column. Oracle uses a
    ''' shorter name made of the table plus a suffix. Postgres and SQLite return at once, with no
    ''' status message.
    ''' </summary>
    Private Sub RenameColumn(tableName As String, columnName As String)

        Dim quotedTable As String = ApplyNameCase(tableName)
        Dim quotedColumn As String = ApplyNameCase(columnName)

        Dim fieldName As String = FormatOwnedName(quotedTable) & ResourceStrings.GetString(1018772141) & quotedColumn & ResourceStrings.GetString(1018772141) & ApplyNameCase(ResourceStrings.GetString(1018775668))
        Dim sql As New StringBuilder

        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Ingres
                Dim dropSql As String = ResourceStrings.GetString(1018777919) & fieldName
                TryExecuteSql(dropSql, False, 0)

                sql.Append(ResourceStrings.GetString(1018768121))
                sql.Append(fieldName)
                sql.Append(ResourceStrings.GetString(1018768306))
                sql.Append(quotedTable)
                sql.Append(ResourceStrings.GetString(1018775651))
                sql.Append(quotedColumn)
                sql.Append(")"c)
            Case TableTypes.DatabaseKind.MSSQL
                Dim dropSql As String = ResourceStrings.GetString(1018777919) & fieldName
                TryExecuteSql(dropSql, False, 0)

                sql.Append(ResourceStrings.GetString(1018768158))
                sql.Append(fieldName)
                sql.Append(ResourceStrings.GetString(1018780879))
                sql.Append(quotedTable)
                sql.Append(ResourceStrings.GetString(1018775574))
            Case TableTypes.DatabaseKind.Oracle
                fieldName = quotedTable & ResourceStrings.GetString(1018775753)

                Dim dropSql As String = ResourceStrings.GetString(1018777919) & fieldName
                TryExecuteSql(dropSql, False, 0)

                sql.Append(ResourceStrings.GetString(1018768121))
                sql.Append(fieldName)
                sql.Append(ResourceStrings.GetString(1018768306))
                sql.Append(quotedTable)
                sql.Append("("c)
                sql.Append(quotedColumn)
                sql.Append(ResourceStrings.GetString(1018775797))
            Case TableTypes.DatabaseKind.Postgres, TableTypes.DatabaseKind.SQLite
                Return
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018775682), MsgBoxStyle.Critical, _appTitle)
        End Select

        Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018768038) & quotedTable)
        AppendLog(ResourceStrings.GetString(1018768038) & quotedTable)

        Dim statement As String = sql.ToString()

        ' On success a fixed confirmation is shown. On failure the resource prefix is shown
        ' together with _lastError.
        If TryExecuteSql(statement, False, 0) Then
            Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018775875))
            Return
        End If
        Dialogs.StatusWindow.AddMessage(ResourceStrings.GetString(1018776784) & _lastError)

    End Sub

    ''' <summary>
    ''' Only builds and returns text; nothing is executed. It lists two fixed names and then the
    ''' fifteen address columns from _columnMap in order 1 to 15. Each item is case-adjusted and
    ''' separated by the same resource fragment used between list items elsewhere, and the text ends
    ''' with a fragment and the qualified source name.
    ''' </summary>
    Private Function BuildConnectionString(sourceName As String) As String
        Dim sql As New StringBuilder(ResourceStrings.GetString(1018775935))

        sql.Append(ApplyNameCase(ResourceStrings.GetString(1018776858)))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(ResourceStrings.GetString(1018775913)))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn1()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn2()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn3()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn4()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn5()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn6()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn7()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn8()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn9()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn10()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn11()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn12()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn13()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn14()))
        sql.Append(ResourceStrings.GetString(1018772153))
        sql.Append(ApplyNameCase(_columnMap.GetAddressColumn15()))
        sql.Append(ResourceStrings.GetString(1018781050))
        sql.Append(FormatQualifiedName(sourceName))

        Return sql.ToString()

    End Function

End Class
