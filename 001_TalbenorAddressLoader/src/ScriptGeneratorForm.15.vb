' Builds and runs the table scripts for the detected edition and moves stored table options from a
' previous edition to the current one. The form's helpers support that work: logging, the licence
' check, loading the key/number index file, splitting delimited lines, and two nested types.
' ImportTables loads definitions, turns each target of each definition into SQL statements
' according to its mode and the database kind, and runs them through TryExecuteSql, stopping at
' the first failure. UpgradeTables changes the option objects in _tables in place instead of
' running SQL. Both methods rely on form state set elsewhere (_detectedEdition,
' _previousLoadState, _databaseKind, _licenseTier, _tables). ColumnMap turns an edition into
' column positions and a label.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Talbenor.Applications.Licensing

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

#Region "Fields"

#End Region

#Region "Table Scripts"

    ''' <summary>
    ''' Returns True only if the definitions load and every generated statement runs. Each target
    ''' gets its own statement list, which is run before the next target is processed. Nothing here
    ''' undoes statements that already ran when a later one fails.
    ''' </summary>
    Private Function ImportTables() As Boolean
        Dim target As TargetSpec
        Dim tableName As String
        Dim statements As List(Of String)
        Dim success As Boolean = True
        Dim columnOptions As ImportOptions
        Dim builder As StringBuilder
        Dim definition As TableDefinition
        Dim renameOptions As ImportOptions
        Dim definitions As New List(Of TableDefinition)
        ' If the definitions cannot be loaded for the detected edition, nothing is generated and
        ' the method reports failure.
        If LoadDefinitions(_detectedEdition, definitions, Nothing) Then
            Dim mode As String
            Dim renameBuilder As StringBuilder
            Dim dropStatement As String
            Dim skipped As Boolean
            Dim renameDropStatement As String
            Dim statement As String
            ' ColumnMap is built here only for its edition label, which the next log line uses.
            Dim editionMap As New ColumnMap(_detectedEdition)
            LogMessage(String.Format(ResourceStrings.GetString(1018786405), editionMap.GetEditionLabel()), False)
            For Each definition In definitions
                tableName = definition.GetName()
                ' The name typed in TableNameTextBox replaces the definition's own name only when
                ' exactly one definition was loaded. With several definitions, each keeps its
                ' stored name.
                If definitions.Count = 1 Then
                    tableName = ApplyNameCase(TableNameTextBox.Text)
                End If
                ' The qualified form is computed once per definition and shared by every target's
                ' statements below.
                tableName = FormatQualifiedName(tableName)
                For Each target In definition.Targets
                    statements = New List(Of String)
                    mode = target.GetMode()
                    Select Case mode
                        Case ResourceStrings.GetString(1018762326)
                            LogMessage(String.Format(ResourceStrings.GetString(1018786309), tableName, FormatIdentifier(target.GetName())), False)
                            For Each columnOptions In definition.Options
                                ' Options are matched to the target by path, compared without
                                ' regard to case through ToUpper. Only the first match is used,
                                ' because every route out of the match ends in Exit For. When no
                                ' option matches, this target adds no statement.
                                If columnOptions.GetPath().ToUpper() = target.GetName().ToUpper() Then
                                    ' An option whose table name equals this marker string stops
                                    ' the search without adding a statement, so the target is
                                    ' silently left out.
                                    If columnOptions.GetTableName().ToUpper() = ResourceStrings.GetString(1018767274) Then
                                        Exit For
                                    End If
                                    builder = New StringBuilder()
                                    Dim converted As Boolean = False
                                    ' SqlServer and Oracle share one statement template, and
                                    ' PostgreSql, Sqlite and SpatiaLite share another. Any other
                                    ' database kind throws. This method does not catch that
                                    ' exception, so it leaves ImportTables instead of producing a
                                    ' False result.
                                    Select Case _databaseKind
                                        Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.Oracle
                                            builder.AppendFormat(ResourceStrings.GetString(1018786337), tableName, FormatIdentifier(target.GetName()), ConvertSyntax(columnOptions.GetTableName(), converted))
                                            ' A disabled option adds the same extra text in both
                                            ' template branches. Keep the two branches in step
                                            ' when changing one of them.
                                            If Not columnOptions.GetIsEnabled() Then
                                                builder.Append(ResourceStrings.GetString(1018765393))
                                            End If
                                        Case TableTypes.DatabaseKind.PostgreSql, TableTypes.DatabaseKind.Sqlite, TableTypes.DatabaseKind.SpatiaLite
                                            builder.AppendFormat(ResourceStrings.GetString(1018786510), tableName, FormatIdentifier(target.GetName()), ConvertSyntax(columnOptions.GetTableName(), converted))
                                            If Not columnOptions.GetIsEnabled() Then
                                                builder.Append(ResourceStrings.GetString(1018765393))
                                            End If
                                        Case Else
                                            Throw New NotImplementedException(ResourceStrings.GetString(1018786540))
                                    End Select
                                    statements.Add(builder.ToString())
                                    Exit For
                                End If
                            Next
                        Case ResourceStrings.GetString(1018762332)
                            LogMessage(String.Format(ResourceStrings.GetString(1018786471), tableName, FormatIdentifier(target.GetName())), False)
                            ' FormatSourceName may return an empty string. In that case only the
                            ' statement on the next line is run for this target; otherwise the
                            ' extra statement runs first.
                            dropStatement = FormatSourceName(tableName, target.GetName())
                            If dropStatement <> String.Empty Then
                                statements.Add(dropStatement)
                            End If
                            statements.Add(String.Format(ResourceStrings.GetString(1018786625), tableName, FormatIdentifier(target.GetName())))
                        Case ResourceStrings.GetString(1018762313)
                            LogMessage(String.Format(ResourceStrings.GetString(1018786667), tableName, FormatIdentifier(target.GetSuffix())), False)
                            ' This mode depends most on the database kind. Database kinds other
                            ' than the five listed produce no statement and raise no error here,
                            ' unlike the first mode.
                            Select Case _databaseKind
                                Case TableTypes.DatabaseKind.Oracle
                                    skipped = False
                                    ' Oracle handles this mode in several steps. A matching option
                                    ' whose table name is the marker suppresses every statement
                                    ' for this target. Any other matching option adds its
                                    ' option-based statement first, and the sequence below still
                                    ' follows. When no option matches, the sequence runs alone.
                                    For Each renameOptions In definition.Options
                                        If renameOptions.GetPath().ToUpper() = target.GetName().ToUpper() Then
                                            If renameOptions.GetTableName().ToUpper() <> ResourceStrings.GetString(1018767274) Then
                                                renameBuilder = New StringBuilder()
                                                Dim renameConverted As Boolean = False
                                                renameBuilder.AppendFormat(ResourceStrings.GetString(1018786337), tableName, FormatIdentifier(target.GetName()), ConvertSyntax(renameOptions.GetTableName(), renameConverted))
                                                If Not renameOptions.GetIsEnabled() Then
                                                    renameBuilder.Append(ResourceStrings.GetString(1018765393))
                                                End If
                                                statements.Add(renameBuilder.ToString())
                                                Exit For
                                            End If
                                            skipped = True
                                            Exit For
                                        End If
                                    Next
                                    If Not skipped Then
                                        ' The Oracle template takes the name before the suffix.
                                        ' The Sqlite and SqlServer/PostgreSql templates below take
                                        ' the suffix before the name, so the argument order is not
                                        ' interchangeable.
                                        statements.Add(String.Format(ResourceStrings.GetString(1018786565), tableName, FormatIdentifier(target.GetName()), FormatIdentifier(target.GetSuffix())))
                                        ' This is the same optional extra statement as in the
                                        ' second mode, but keyed on the suffix. It is skipped when
                                        ' FormatSourceName returns an empty string.
                                        renameDropStatement = FormatSourceName(tableName, target.GetSuffix())
                                        If renameDropStatement <> String.Empty Then
                                            statements.Add(renameDropStatement)
                                        End If
                                        statements.Add(String.Format(ResourceStrings.GetString(1018786625), tableName, FormatIdentifier(target.GetSuffix())))
                                    End If
                                Case TableTypes.DatabaseKind.Sqlite, TableTypes.DatabaseKind.SpatiaLite
                                    statements.Add(String.Format(ResourceStrings.GetString(1018786596), tableName, FormatIdentifier(target.GetSuffix()), FormatIdentifier(target.GetName())))
                                Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.PostgreSql
                                    statements.Add(String.Format(ResourceStrings.GetString(1018786805), tableName, FormatIdentifier(target.GetSuffix()), FormatIdentifier(target.GetName())))
                            End Select
                        ' An unknown mode is only written to the log. It leaves the statement list
                        ' empty, so the target runs nothing and does not count as a failure.
                        Case Else
                            Dialogs.Logger.Write(String.Format(ResourceStrings.GetString(1018786692), target.GetMode()))
                    End Select

                    ' Each statement is logged before it runs. The first statement that fails
                    ' records _lastError and sets success to False. That flag breaks out of this
                    ' loop, then the target loop, then the definition loop, so no later statements
                    ' are attempted.
                    For Each statement In statements
                        Dialogs.Logger.Write(statement)
                        If Not TryExecuteSql(statement, False, 0) Then
                            success = False
                            Dialogs.Logger.Write(_lastError)
                            Exit For
                        End If
                    Next
                    If Not success Then
                        Exit For
                    End If
                Next
                If Not success Then
                    Exit For
                End If
            Next
        Else
            success = False
        End If
        If success Then
            LogMessage(ResourceStrings.GetString(1018786735), False)
            ' Panel two is hidden only after a fully successful run. After a failure it stays
            ' visible.
            GetPanelTwo().Visible = False
        Else
            LogMessage(ResourceStrings.GetString(1018788932), False)
        End If
        Return success
    End Function

    ''' <summary>
    ''' Moves the in-memory table options in _tables from the previous edition's layout to the
    ''' current one. It checks every target instead of stopping at the first problem, so all missing
    ''' options are logged in a single pass.
    ''' </summary>
    Private Function UpgradeTables() As Boolean
        Dim target As TargetSpec
        Dim index As Integer
        Dim success As Boolean = True
        ' An unrecognised previous table type fails at once. When the previous state is 0, or the
        ' licence tier already equals RequestedEdition, nothing is changed and the method still
        ' reports success.
        If _previousLoadState = TableTypes.TableType.unrecognisedTable Then
            success = False
        ElseIf _previousLoadState <> 0 AndAlso _licenseTier <> RequestedEdition Then
            Dim mode As String
            Dim columnOptions As ImportOptions
            Dim definitions As New List(Of TableDefinition)
            If LoadDefinitions(_previousLoadState, definitions, Nothing) Then
                Dim found, renamed As Boolean
                Dim renameOptions As ImportOptions
                Dim editionMap As New ColumnMap(_previousLoadState)
                LogMessage(String.Format(ResourceStrings.GetString(1018788963), editionMap.GetEditionLabel()), False)
                ' Definitions are read by the same index as _tables, so this relies on the
                ' definitions loading in the same order as _tables and on there being at least as
                ' many definitions as tables.
                For index = 0 To _tables.Count - 1
                    For Each target In definitions(index).Targets
                        mode = target.GetMode()
                        Select Case mode
                            ' This mode needs no change to the stored options during an upgrade.
                            Case ResourceStrings.GetString(1018762326)
                            Case ResourceStrings.GetString(1018762332)
                                found = False
                                ' The option whose path matches the target name is flagged as the
                                ' default table. The message is logged only when the flag changes,
                                ' so running the upgrade again stays quiet.
                                For Each columnOptions In _tables(index).Options
                                    If columnOptions.GetPath().ToUpper() = target.GetName().ToUpper() Then
                                        found = True
                                        If Not columnOptions.IsDefaultTable() Then
                                            LogMessage(String.Format(ResourceStrings.GetString(1018788867), target.GetName()), False)
                                        End If
                                        columnOptions.SetDefaultTable(True)
                                        Exit For
                                    End If
                                Next
                                ' A missing option is logged and marks failure, but the loop
                                ' carries on. Options already changed keep their new state.
                                If Not found Then
                                    LogMessage(String.Format(ResourceStrings.GetString(1018788918), target.GetName(), EditionName(_licenseTier)), False)
                                    success = False
                                End If
                            Case ResourceStrings.GetString(1018762313)
                                renamed = False
                                For Each renameOptions In _tables(index).Options
                                    ' Matching here is on the suffix, which is the old path. The
                                    ' matching option's path is rewritten to the target name.
                                    ' Running this a second time finds no option with the old path
                                    ' and so reports failure.
                                    If renameOptions.GetPath().ToUpper() = target.GetSuffix().ToUpper() Then
                                        renamed = True
                                        LogMessage(String.Format(ResourceStrings.GetString(1018789086), target.GetSuffix(), target.GetName()), False)
                                        renameOptions.SetPath(target.GetName())
                                        Exit For
                                    End If
                                Next
                                If Not renamed Then
                                    LogMessage(String.Format(ResourceStrings.GetString(1018788918), target.GetSuffix(), EditionName(_licenseTier)), False)
                                    success = False
                                End If
                            Case Else
                                Dialogs.Logger.Write(String.Format(ResourceStrings.GetString(1018786692), target.GetMode()))
                        End Select
                    Next
                Next
            Else
                success = False
            End If
        End If
        If success Then
            LogMessage(ResourceStrings.GetString(1018789108), False)
            GetPanelTwo().Visible = False
        Else
            LogMessage(ResourceStrings.GetString(1018789101), False)
        End If
        Return success
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Every message goes both to the form's own log, through AppendLog, and to the shared logger.
    ''' The flag only chooses WriteError over Write; every call in this file passes False.
    ''' </summary>
    Private Sub LogMessage(ByVal message As String, ByVal isError As Boolean)
        AppendLog(message)
        If isError Then
            Dialogs.Logger.WriteError(message)
        Else
            Dialogs.Logger.Write(message)
        End If
    End Sub

    ''' <summary>
    ''' This method is Shared so that the nested ColumnMap can call it without a form instance.
    ''' Values not listed keep the initial text, which is the same as the text used for None.
    ''' </summary>
    Private Shared Function EditionName(ByVal edition As TableTypes.TableType) As String
        Dim name As String = ResourceStrings.GetString(1018789000)
        Select Case edition
            Case TableTypes.TableType.None
                name = ResourceStrings.GetString(1018789000)
            Case TableTypes.TableType.standard
                name = ResourceStrings.GetString(1018776348)
            Case TableTypes.TableType.standard_v2
                name = ResourceStrings.GetString(1018789053)
            Case TableTypes.TableType.plus
                name = ResourceStrings.GetString(1018776515)
            Case TableTypes.TableType.plus_v2
                name = ResourceStrings.GetString(1018789209)
            Case TableTypes.TableType.premium
                name = ResourceStrings.GetString(1018776460)
            Case TableTypes.TableType.premium_v2
                name = ResourceStrings.GetString(1018789246)
            Case TableTypes.TableType.unrecognisedTable
                name = ResourceStrings.GetString(1018789122)
        End Select
        Return name
    End Function

    ''' <summary>
    ''' Column 0 holds the record type. Only two record types are checked: one tests the key column
    ''' and the other tests the alternate key column, with both positions taken from _columnMap. Any
    ''' other record type returns False.
    ''' </summary>
    Private Function IsColumnFilled(ByVal values As String()) As Boolean
        Dim filled As Boolean = False
        If values(0) = ResourceStrings.GetString(1018768712) Then
            filled = Not String.IsNullOrWhiteSpace(values(_columnMap.GetKeyIndex()))
        End If
        If values(0) = ResourceStrings.GetString(1018780840) Then
            filled = Not String.IsNullOrWhiteSpace(values(_columnMap.GetAlternateKeyIndex()))
        End If
        Return filled
    End Function

    ''' <summary>
    ''' Asks for a licence while allowing remote sessions. Only on success does it set _dataFolder,
    ''' so code that uses that folder depends on this check having passed first.
    ''' </summary>
    Private Function CheckLicense() As Boolean
        Dim licence As New Sentinel()
        licence.AllowRemoteSession(True)
        Dim licensed As Boolean
        If licence.Request(ResourceStrings.GetString(1018789179)) Then
            Dim major As Integer = My.Application.Info.Version.Major
            Dim minor As Integer = My.Application.Info.Version.Minor
            ' The folder name includes the application's major and minor version, so each minor
            ' release gets its own data folder under the user's application-data path.
            ' CreateDirectory does nothing when the folder already exists.
            _dataFolder = String.Format(ResourceStrings.GetString(1018789328), Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), major, minor)
            Directory.CreateDirectory(_dataFolder)
            licensed = True
        Else
            ' A failed check is reported in a message box in the interactive form, or as a console
            ' line when running from the command line. Either way the method returns False.
            If Not Dialogs.IsCommandLine Then
                MessageBox.Show(Me, ResourceStrings.GetString(1018789345), _appTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Console.WriteLine(ResourceStrings.GetString(1018789273))
            End If
            licensed = False
        End If
        Return licensed
    End Function

    ''' <summary>
    ''' Rebuilds _cache from a text file in the startup folder, where each line holds a key and a
    ''' number. It is cleared first, so a file that cannot be opened leaves the cache empty.
    ''' </summary>
    Private Sub LoadColumnIndexes()
        _cache.Clear()
        Dim line As String
        Dim parts As String()
        Dim duplicates As New List(Of String)
        Dim reader As StreamReader
        Dim key As String
        Dim message As StringBuilder
        Dim fileName As String = Application.StartupPath & ResourceStrings.GetString(1018789467)
        reader = Nothing
        Dim lineNumber As Long
        Try
            reader = File.OpenText(fileName)
        Catch ex As Exception
            Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
            Return
        End Try
        lineNumber = 0
        line = String.Empty
        Dim value As Integer
        Try
            ' Blank lines and lines starting with the marker string are skipped. VB compares a
            ' Nothing string as equal to an empty one, so the Nothing returned at end of file is
            ' skipped here and then ends the loop.
            Do
                lineNumber += 1
                line = reader.ReadLine()
                If line <> String.Empty AndAlso Not line.StartsWith(ResourceStrings.GetString(1018765833)) Then
                    parts = SplitLine(line, ResourceStrings.GetString(1018760655))
                    ' A line is used only if it splits into at least two fields, the key matches
                    ' the first pattern and the value matches the second. AndAlso guards parts(1)
                    ' before either pattern is tested. Other lines are dropped without notice.
                    If parts.GetUpperBound(0) >= 1 AndAlso (Regex.IsMatch(parts(0), ResourceStrings.GetString(1018778386)) And Regex.IsMatch(parts(1), ResourceStrings.GetString(1018789392))) Then
                        Try
                            key = parts(0)
                            ' If CInt fails, for example on a value too large for Integer, the
                            ' inner Catch ignores that line only and reading continues.
                            value = CInt(parts(1))
                            ' The first value read for a key is kept. Later lines with the same
                            ' key are only collected for the warning below, so a key that appears
                            ' three times is listed twice.
                            If IsNothing(_cache(key)) Then
                                _cache.Add(key, value)
                            Else
                                duplicates.Add(key)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Loop While line IsNot Nothing
        Catch ex As Exception
            ' Any read error stops the load and empties the whole cache, so keys read before the
            ' error are not kept. The reader is still closed below because this Catch does not
            ' return.
            Dialogs.ShowMessage(ResourceStrings.GetString(1018767568) & fileName & ResourceStrings.GetString(1018760037) & ex.Message, MsgBoxStyle.Critical, _appTitle)
            _cache.Clear()
        End Try
        reader.Close()
        Dim duplicate As String
        ' All duplicates are reported together in one message after the file has been read, rather
        ' than once per line.
        If duplicates.Count > 0 Then
            message = New StringBuilder(ResourceStrings.GetString(1018789404))
            For Each duplicate In duplicates
                message.Append(ResourceStrings.GetString(1018760037))
                message.Append(duplicate)
            Next
            Dialogs.ShowMessage(message.ToString(), MsgBoxStyle.Exclamation, _appTitle)
        End If
    End Sub

    ''' <summary>
    ''' Splits a trimmed line on a delimiter pattern. A match that is not the delimiter starts a
    ''' span that runs to a closing token, so delimiters inside that span do not split the field.
    ''' Without any delimiter match, the whole trimmed line comes back as a single field.
    ''' </summary>
    Private Function SplitLine(ByVal line As String, ByVal delimiter As String) As String()
        Dim matchIndex, position As Integer
        Dim matches As MatchCollection
        Dim fields As New List(Of String)
        Dim trimmed As String = Trim(line)
        Dim length, fieldIndex As Integer
        Dim result As String()
        If Not Regex.IsMatch(trimmed, delimiter) Then
            result = New String() {trimmed}
        Else
            length = Len(trimmed)
            ' The match pattern wraps the delimiter in two fixed resource strings, so the matches
            ' include the span tokens as well as the delimiters.
            matches = Regex.Matches(trimmed, ResourceStrings.GetString(1018779871) & delimiter & ResourceStrings.GetString(1018789621))
            position = 0
            matchIndex = 0
            Dim values As String()
            While position <= length And matchIndex < matches.Count
                If matches(matchIndex).Value = delimiter Then
                    ' Mid counts from 1, hence position + 1, and position then moves one character
                    ' past the match, so the delimiter counts as a single character. For example,
                    ' in a 5-character line with delimiter matches at indexes 1 and 3, the fields
                    ' are character 0, then character 2, and position ends at 4.
                    fields.Add(Trim(Mid(trimmed, position + 1, matches(matchIndex).Index - position)))
                    position = matches(matchIndex).Index + 1
                    matchIndex += 1
                Else
                    ' The field inside a span starts at position + 2, which skips the opening
                    ' character, and runs for Index - position - 1 characters. It therefore ends
                    ' just before the closing token, and the text inside is trimmed.
                    matchIndex += 1
                    While matches(matchIndex).Value <> ResourceStrings.GetString(1018789602)
                        matchIndex += 1
                    End While
                    fields.Add(Trim(Mid(trimmed, position + 2, matches(matchIndex).Index - position - 1)))
                    If matchIndex = matches.Count Then
                        position = length + 1
                        Exit While
                    End If
                    ' The match after the closing token is taken to be the delimiter that ends
                    ' this field. When no match is left, position moves past the end, so no tail
                    ' field is added.
                    matchIndex += 1
                    If matchIndex = matches.Count Then
                        position = length + 1
                        Exit While
                    End If
                    position = matches(matchIndex).Index + 1
                    matchIndex += 1
                End If
            End While
            ' This adds the text after the last delimiter. Continuing the 5-character example,
            ' position 4 gives character 4 as the third field. A line ending in a delimiter has
            ' position equal to length, so Mid returns an empty final field.
            If position <= length Then
                fields.Add(Trim(Mid(trimmed, position + 1, length - position)))
            End If
            ReDim values(fields.Count - 1)
            For fieldIndex = 0 To fields.Count - 1
                values(fieldIndex) = fields(fieldIndex)
            Next
            fields.Clear()
            result = values
        End If
        Return result
    End Function

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Refreshes the table items each time the form loads.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As EventArgs)
        RefreshTableItems()
    End Sub

    ''' <summary>
    ''' Every change to the check box is saved to ConfigStore at once, as one of two fixed values
    ''' under the same key.
    ''' </summary>
    Private Sub HandleOptionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If OptionCheckBox.Checked Then
            ConfigStore.SetValue(ResourceStrings.GetString(1018778460), ResourceStrings.GetString(1018778471))
        Else
            ConfigStore.SetValue(ResourceStrings.GetString(1018778460), ResourceStrings.GetString(1018778491))
        End If
    End Sub

#End Region

#Region "Sub Classes"

    Partial Public NotInheritable Class ExistingTable
        Private _primaryText As String
        Private _secondaryText As String

        ''' <summary>
        ''' Both texts start empty, so an instance never holds Nothing unless a setter is given
        ''' Nothing later.
        ''' </summary>
        Public Sub New()
            SetPrimaryText(String.Empty)
            SetSecondaryText(String.Empty)
        End Sub

        ''' <summary>
        ''' This constructor sets only the secondary text, which is the text ToString returns. The
        ''' primary text stays empty.
        ''' </summary>
        Public Sub New(ByVal text As String)
            SetPrimaryText(String.Empty)
            SetSecondaryText(String.Empty)
            SetSecondaryText(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal value As String)
            SetPrimaryText(String.Empty)
            SetSecondaryText(String.Empty)
            SetPrimaryText(text)
            SetSecondaryText(value)
        End Sub

        ''' <summary>
        ''' WinForms list controls show this result for the item when no display member is set.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return GetSecondaryText()
        End Function
    End Class

    ''' <summary>
    ''' The 0-based column positions and header texts for each table type
    ''' </summary>
    Private NotInheritable Class ColumnMap
        ''' <summary>
        ''' An index of -1 means the current edition does not map that column. Each edition below
        ''' assigns only its own subset, and None or an unrecognised type leaves every index at -1.
        ''' </summary>
        Private _columnIndex01 As Integer = -1
        Private _columnIndex02 As Integer = -1
        Private _columnIndex03 As Integer = -1
        Private _columnIndex04 As Integer = -1
        Private _columnIndex05 As Integer = -1
        Private _columnIndex06 As Integer = -1
        Private _columnIndex07 As Integer = -1
        Private _columnIndex08 As Integer = -1
        Private _columnIndex09 As Integer = -1
        Private _columnIndex10 As Integer = -1
        Private _columnIndex11 As Integer = -1
        Private _columnIndex12 As Integer = -1
        Private _columnIndex13 As Integer = -1
        Private _columnIndex14 As Integer = -1
        Private _columnIndex15 As Integer = -1
        Private _columnIndex16 As Integer = -1
        Private _columnIndex17 As Integer = -1
        Private _columnIndex18 As Integer = -1
        Private _columnIndex19 As Integer = -1
        Private _columnIndex20 As Integer = -1
        Private _columnIndex21 As Integer = -1
        Private _columnIndex22 As Integer = -1
        Private _columnIndex23 As Integer = -1
        Private _columnIndex24 As Integer = -1
        Private _columnIndex25 As Integer = -1
        Private _columnIndex26 As Integer = -1
        Private _columnIndex27 As Integer = -1
        Private _columnIndex28 As Integer = -1
        Private _columnIndex29 As Integer = -1
        Private _columnIndex30 As Integer = -1
        Private _columnIndex31 As Integer = -1
        Private _columnIndex32 As Integer = -1
        Private _columnIndex33 As Integer = -1
        Private _columnIndex34 As Integer = -1
        Private _columnIndex35 As Integer = -1
        Private _columnIndex36 As Integer = -1
        ''' <summary>
        ''' The label comes from EditionName, so an unknown edition gets the same default text as
        ''' None.
        ''' </summary>
        Private _editionLabel As String = String.Empty
        ''' <summary>
        ''' Header texts stay empty except for the premium and premium_v2 editions.
        ''' </summary>
        Private _headerText01 As String = String.Empty
        Private _headerText02 As String = String.Empty
        Private _headerText03 As String = String.Empty
        Private _headerText04 As String = String.Empty
        Private _headerText05 As String = String.Empty
        Private _headerText06 As String = String.Empty
        Private _headerText07 As String = String.Empty
        Private _headerText08 As String = String.Empty
        Private _headerText09 As String = String.Empty
        Private _headerText10 As String = String.Empty
        Private _headerText11 As String = String.Empty
        Private _headerText12 As String = String.Empty
        Private _headerText13 As String = String.Empty
        Private _headerText14 As String = String.Empty
        Private _headerText15 As String = String.Empty

        ''' <summary>
        ''' The edition chooses which positions are filled. Editions with the same name and a _v2
        ''' suffix can differ; for example, 14 and 15 are 6 and 7 for standard but 7 and 6 for
        ''' standard_v2.
        ''' </summary>
        Public Sub New(ByVal edition As TableTypes.TableType)
            _editionLabel = EditionName(edition)
            Select Case edition
                Case TableTypes.TableType.standard
                    _columnIndex01 = 19
                    _columnIndex02 = 16
                    _columnIndex03 = 17
                    _columnIndex22 = 4
                    _columnIndex20 = 3
                    _columnIndex14 = 6
                    _columnIndex15 = 7
                    _columnIndex32 = 8
                    _columnIndex23 = 9
                    _columnIndex24 = 10
                    _columnIndex18 = 11
                    _columnIndex25 = 12
                    _columnIndex26 = 13
                    _columnIndex19 = 14
                Case TableTypes.TableType.standard_v2
                    _columnIndex01 = 22
                    _columnIndex02 = 16
                    _columnIndex03 = 17
                    _columnIndex22 = 4
                    _columnIndex20 = 3
                    _columnIndex14 = 7
                    _columnIndex15 = 6
                    _columnIndex32 = 8
                    _columnIndex23 = 9
                    _columnIndex24 = 10
                    _columnIndex18 = 11
                    _columnIndex25 = 12
                    _columnIndex26 = 13
                    _columnIndex19 = 14
                    ' Columns 30 and 31 are mapped for standard_v2 and plus_v2 but not for their
                    ' first versions.
                    _columnIndex30 = 18
                    _columnIndex31 = 19
                Case TableTypes.TableType.plus
                    _columnIndex01 = 2
                    _columnIndex02 = 7
                    _columnIndex03 = 8
                    _columnIndex04 = 21
                    _columnIndex05 = 22
                    _columnIndex06 = 23
                    _columnIndex07 = 24
                    _columnIndex08 = 25
                    _columnIndex09 = 27
                    _columnIndex10 = 28
                    _columnIndex11 = 29
                    _columnIndex12 = 30
                    _columnIndex13 = 31
                    _columnIndex14 = 19
                    _columnIndex15 = 20
                    _columnIndex16 = 46
                    _columnIndex17 = 57
                    _columnIndex18 = 59
                    _columnIndex19 = 60
                    _columnIndex20 = 15
                    _columnIndex21 = 16
                    _columnIndex22 = 17
                    _columnIndex23 = 48
                    _columnIndex24 = 49
                    _columnIndex25 = 52
                    _columnIndex26 = 53
                    _columnIndex27 = 54
                    _columnIndex28 = 61
                    _columnIndex29 = 58
                Case TableTypes.TableType.plus_v2
                    _columnIndex01 = 2
                    _columnIndex02 = 7
                    _columnIndex03 = 8
                    _columnIndex04 = 24
                    _columnIndex05 = 25
                    _columnIndex06 = 26
                    _columnIndex07 = 27
                    _columnIndex08 = 28
                    _columnIndex09 = 30
                    _columnIndex10 = 31
                    _columnIndex11 = 32
                    _columnIndex12 = 33
                    _columnIndex13 = 34
                    _columnIndex14 = 22
                    _columnIndex15 = 21
                    _columnIndex32 = 23
                    _columnIndex16 = 49
                    _columnIndex17 = 60
                    _columnIndex18 = 62
                    _columnIndex19 = 64
                    _columnIndex20 = 17
                    _columnIndex21 = 18
                    _columnIndex22 = 19
                    _columnIndex23 = 51
                    _columnIndex24 = 52
                    _columnIndex25 = 55
                    _columnIndex26 = 56
                    _columnIndex27 = 57
                    _columnIndex28 = 65
                    _columnIndex29 = 61
                    _columnIndex30 = 9
                    _columnIndex31 = 10
                Case TableTypes.TableType.premium
                    _columnIndex01 = 1
                    _columnIndex02 = 8
                    _columnIndex03 = 9
                    _columnIndex20 = 6
                    _columnIndex22 = 7
                    ' In premium, several fields share a position: 02 and 15 are both 8, 03 and 14
                    ' are both 9, and 33 and 34 repeat the 15 and 16 used by 18 and 19. The same
                    ' source column therefore feeds more than one field.
                    _columnIndex15 = 8
                    _columnIndex14 = 9
                    _columnIndex32 = 10
                    _columnIndex23 = 11
                    _columnIndex24 = 12
                    _columnIndex25 = 13
                    _columnIndex26 = 14
                    _columnIndex18 = 15
                    _columnIndex19 = 16
                    _columnIndex33 = 15
                    _columnIndex34 = 16
                    _columnIndex35 = 17
                    _columnIndex36 = 18
                    _headerText01 = ResourceStrings.GetString(1018762277)
                    _headerText02 = ResourceStrings.GetString(1018762446)
                    _headerText03 = ResourceStrings.GetString(1018762469)
                    _headerText04 = ResourceStrings.GetString(1018762368)
                    _headerText05 = ResourceStrings.GetString(1018762425)
                    _headerText06 = ResourceStrings.GetString(1018762582)
                    _headerText07 = ResourceStrings.GetString(1018762565)
                    _headerText08 = ResourceStrings.GetString(1018762592)
                    _headerText09 = ResourceStrings.GetString(1018762527)
                    _headerText10 = ResourceStrings.GetString(1018762548)
                    _headerText11 = ResourceStrings.GetString(1018762541)
                    _headerText12 = ResourceStrings.GetString(1018762688)
                    _headerText13 = ResourceStrings.GetString(1018762735)
                    _headerText14 = ResourceStrings.GetString(1018762673)
                    _headerText15 = ResourceStrings.GetString(1018762839)
                Case TableTypes.TableType.premium_v2
                    _columnIndex01 = 1
                    _columnIndex02 = 8
                    _columnIndex03 = 9
                    _columnIndex20 = 5
                    _columnIndex22 = 6
                    _columnIndex15 = 7
                    _columnIndex14 = 8
                    _columnIndex32 = 9
                    _columnIndex23 = 10
                    _columnIndex24 = 11
                    _columnIndex25 = 12
                    _columnIndex26 = 13
                    _columnIndex18 = 14
                    _columnIndex19 = 15
                    _columnIndex33 = 15
                    _columnIndex34 = 16
                    _columnIndex35 = 19
                    _columnIndex36 = 20
                    _headerText01 = ResourceStrings.GetString(1018762277)
                    _headerText02 = ResourceStrings.GetString(1018762446)
                    _headerText03 = ResourceStrings.GetString(1018762469)
                    _headerText04 = ResourceStrings.GetString(1018762368)
                    _headerText05 = ResourceStrings.GetString(1018762425)
                    _headerText06 = ResourceStrings.GetString(1018762582)
                    _headerText07 = ResourceStrings.GetString(1018762565)
                    _headerText08 = ResourceStrings.GetString(1018762592)
                    _headerText09 = ResourceStrings.GetString(1018762527)
                    _headerText10 = ResourceStrings.GetString(1018762548)
                    _headerText11 = ResourceStrings.GetString(1018762541)
                    _headerText12 = ResourceStrings.GetString(1018762688)
                    ' Header 13 is the only header that uses a different string from premium. The
                    ' other fourteen headers match.
                    _headerText13 = ResourceStrings.GetString(1018762867)
                    _headerText14 = ResourceStrings.GetString(1018762673)
                    _headerText15 = ResourceStrings.GetString(1018762839)
            End Select
        End Sub
    End Class

#End Region

End Class
