' Turns one split row of an input file into insert, update or delete statement text, choosing
' quoting, date layout and coordinate clauses from the database kind held in _databaseKind.
' BuildStatement picks the statement kind from the row's PrimaryQuota field and gates the row on
' numeric coordinates and a usable key. It then calls BuildColumnClauses, which reads the column
' options of the first entry in _tables and rewrites date fields of the row in place.
' LoadDefinitions fills a table list and an optional pair list from a definition file chosen by
' table type. AppendLog, the two regex helpers and WriteSummary report progress and the active
' settings to the list box and the log.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits System.Windows.Forms.Form

#Region "Class-level private data"

#End Region

#Region "Statements"

    ''' <summary>
    ''' Builds the insert, update or delete statement for one row of the input file.
    ''' </summary>
    Private Function BuildStatement(ByVal fields() As String, ByVal tableName As String, ByVal keyIndex As Integer, ByVal keyColumn As String) As String

        ' Text is collected here and returned only at the end. Every early return gives
        ' String.Empty, which marks the row as producing no statement.
        Dim statement As New StringBuilder()

        ' The row's PrimaryQuota field selects the statement kind. Any value not matched by the
        ' three cases is logged and the row is skipped.
        Select Case fields(PrimaryQuota)

            Case ResourceStrings.GetString(1018760113)

                ' For Oracle, PostgreSQL and Ingres the coordinate fields are later written
                ' without quotes, so a row whose coordinates do not parse as numbers is dropped
                ' here.
                If Not Me.HasNumericCoordinates(fields) Then
                    Return String.Empty
                End If

                ' These three strings are filled ByRef by BuildColumnClauses. An insert uses the
                ' name list and the value list; its assignment list is not used in this branch.
                Dim columnNames As String = String.Empty
                Dim columnValues As String = String.Empty
                Dim insertAssignments As String = String.Empty

                ' The row array is passed by reference to its elements, so date fields rewritten
                ' inside BuildColumnClauses are also seen by FormatAddress below.
                Me.BuildColumnClauses(_tables(0).Columns, fields, keyIndex, keyColumn, columnNames, columnValues, insertAssignments)

                ' An empty name list means no column had a non-empty mapped value, or
                ' FormatIdentifier failed and BuildColumnClauses cleared its outputs.
                If columnNames = String.Empty Then
                    Return String.Empty
                End If

                ' The formatted address is empty when there is nothing to write. In that case
                ' neither the address column nor its value is appended.
                Dim insertAddress As String = Me.FormatAddress(fields)

                statement.Append(ResourceStrings.GetString(1018765615))
                statement.Append(FormatQualifiedName(tableName))
                statement.Append(ResourceStrings.GetString(1018765762))
                statement.Append(columnNames)

                ' The extra column name added here is paired with the value appended after the
                ' value list opens. The two lists must grow in the same order so that names and
                ' values stay aligned.
                If HasSourceTag Then
                    statement.AppendFormat(ResourceStrings.GetString(1018765771), ResourceStrings.GetString(1018772440))
                End If

                ' The address name part is appended once, plus a second part for Oracle. This
                ' mirrors the one or two address values appended after the value list opens.
                If insertAddress <> String.Empty Then
                    statement.Append(ResourceStrings.GetString(1018765815))
                    If _databaseKind = TableTypes.DatabaseKind.Oracle Then
                        statement.Append(ResourceStrings.GetString(1018765796))
                    End If
                End If

                ' A non-blank SecondaryQuota adds a coordinate column name for Oracle, PostgreSQL
                ' and Ingres. SQLite and SQL Server add nothing. Rows without that field are
                ' counted in _itemCount instead.
                If Not String.IsNullOrWhiteSpace(fields(SecondaryQuota)) Then
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.SQLite, TableTypes.DatabaseKind.SqlServer
                        Case TableTypes.DatabaseKind.Oracle
                            statement.Append(ResourceStrings.GetString(1018765724))
                        Case TableTypes.DatabaseKind.PostgreSQL
                            statement.Append(ResourceStrings.GetString(1018765724))
                        Case TableTypes.DatabaseKind.Ingres
                            statement.Append(ResourceStrings.GetString(1018765746))
                        Case Else
                            ' For an unlisted database kind a message is shown, but building
                            ' carries on and the statement is still returned.
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018765728), MsgBoxStyle.Critical, _appTitle)
                    End Select
                Else
                    _itemCount += 1
                End If

                ' Closes the column list and opens the value list. Everything appended after this
                ' must follow the order of the names above.
                statement.Append(ResourceStrings.GetString(1018765923))
                statement.Append(columnValues)

                If HasSourceTag Then
                    statement.AppendFormat(ResourceStrings.GetString(1018765841), _schemaName)
                End If

                If insertAddress <> String.Empty Then
                    statement.Append(ResourceStrings.GetString(1018765827))
                    ' The address text gets the same string replacement that BuildColumnClauses
                    ' and FormatKeyLiteral apply to quoted values.
                    statement.Append(insertAddress.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                    statement.Append(ResourceStrings.GetString(1018765886))
                    If _databaseKind = TableTypes.DatabaseKind.Oracle Then
                        statement.Append(ResourceStrings.GetString(1018765863))
                        statement.Append(insertAddress.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                        statement.Append(ResourceStrings.GetString(1018766041))
                    End If
                End If

                ' The SecondaryQuota and TertiaryQuota values are inserted raw between a per-kind
                ' prefix and suffix, joined by the list separator. HasNumericCoordinates has
                ' already required both to parse, so inputs of 12.5 and -3 give prefix, 12.5,
                ' separator, -3, suffix.
                If Not String.IsNullOrWhiteSpace(fields(SecondaryQuota)) Then
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.SQLite, TableTypes.DatabaseKind.SqlServer
                        Case TableTypes.DatabaseKind.Oracle
                            statement.Append(ResourceStrings.GetString(1018766023))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766053))
                        Case TableTypes.DatabaseKind.PostgreSQL
                            statement.Append(ResourceStrings.GetString(1018765973))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766002))
                        Case TableTypes.DatabaseKind.Ingres
                            statement.Append(ResourceStrings.GetString(1018765986))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766083))
                        Case Else
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018765728), MsgBoxStyle.Critical, _appTitle)
                    End Select
                End If

                ' Closes the value list.
                statement.Append(")"c)

            ' An update also needs a usable key, because the row's first field is written into the
            ' trailing key condition.
            Case ResourceStrings.GetString(1018760121)

                If Not Me.HasNumericCoordinates(fields) OrElse Not Me.IsKeyValueUsable(fields(0)) Then
                    Return String.Empty
                End If

                ' unusedClause receives both the name and value outputs, each overwriting the
                ' other. Only the assignment list matters for an update.
                Dim unusedClause As String = String.Empty
                Dim updateAssignments As String = String.Empty

                Me.BuildColumnClauses(_tables(0).Columns, fields, keyIndex, keyColumn, unusedClause, unusedClause, updateAssignments)

                ' Nothing to assign means there is no statement to emit.
                If updateAssignments = String.Empty Then
                    Return String.Empty
                End If

                Dim updateAddress As String = Me.FormatAddress(fields)

                statement.Append(ResourceStrings.GetString(1018766088))
                statement.Append(FormatQualifiedName(tableName))
                statement.Append(ResourceStrings.GetString(1018766138))
                statement.Append(updateAssignments)

                ' Unlike the insert branch, this one-step format supplies both the tag and
                ' _schemaName to a single assignment.
                If HasSourceTag Then
                    statement.AppendFormat(ResourceStrings.GetString(1018766118), ResourceStrings.GetString(1018772440), _schemaName)
                End If

                ' The address assignment is appended once here. The second Oracle part used by
                ' inserts has no counterpart in updates.
                If updateAddress <> String.Empty Then
                    statement.Append(ResourceStrings.GetString(1018766292))
                    statement.Append(updateAddress.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                    statement.Append(ResourceStrings.GetString(1018765886))
                End If

                ' The coordinate assignment follows the insert pattern, using different per-kind
                ' prefixes but the same suffixes.
                If Not String.IsNullOrWhiteSpace(fields(SecondaryQuota)) Then
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.SQLite, TableTypes.DatabaseKind.SqlServer
                        Case TableTypes.DatabaseKind.Oracle
                            statement.Append(ResourceStrings.GetString(1018766282))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766053))
                        Case TableTypes.DatabaseKind.PostgreSQL
                            statement.Append(ResourceStrings.GetString(1018766225))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766002))
                        Case TableTypes.DatabaseKind.Ingres
                            statement.Append(ResourceStrings.GetString(1018766263))
                            statement.Append(fields(SecondaryQuota))
                            statement.Append(ResourceStrings.GetString(1018772153))
                            statement.Append(fields(TertiaryQuota))
                            statement.Append(ResourceStrings.GetString(1018766083))
                        Case Else
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018765728), MsgBoxStyle.Critical, _appTitle)
                    End Select
                Else
                    _itemCount += 1
                End If

                ' The row is identified by the first column of the first table against the row's
                ' first field. The value is quoted only when that column is marked recognised.
                statement.Append(ResourceStrings.GetString(1018768413))
                statement.Append(_tables(0).Columns(0).GetPath())
                statement.Append("="c)
                If _tables(0).Columns(0).GetIsRecognised() Then
                    statement.Append("'"c)
                End If
                ' FormatKeyLiteral escapes only quoted keys. IsKeyValueUsable has ensured that an
                ' unquoted key parses as a number.
                statement.Append(Me.FormatKeyLiteral(fields(0)))
                If _tables(0).Columns(0).GetIsRecognised() Then
                    statement.Append("'"c)
                End If

            ' A delete needs only the key. Coordinates are not checked and _itemCount is not
            ' changed.
            Case ResourceStrings.GetString(1018760097)

                If Not Me.IsKeyValueUsable(fields(0)) Then
                    Return String.Empty
                End If

                statement.Append(ResourceStrings.GetString(1018768399))
                statement.Append(FormatQualifiedName(tableName))
                statement.Append(ResourceStrings.GetString(1018768413))
                statement.Append(_tables(0).Columns(0).GetPath())
                statement.Append("="c)
                If _tables(0).Columns(0).GetIsRecognised() Then
                    statement.Append("'"c)
                End If
                statement.Append(Me.FormatKeyLiteral(fields(0)))
                If _tables(0).Columns(0).GetIsRecognised() Then
                    statement.Append("'"c)
                End If

            Case Else

                ' The unrecognised operation value is written to the log so skipped rows can be
                ' traced.
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018768418) & fields(PrimaryQuota))
                Return String.Empty

        End Select

        Return statement.ToString()

    End Function

    ''' <summary>
    ''' Parses with invariant culture and NumberStyles.Float. Surrounding spaces, a sign, a decimal
    ''' point and an exponent are accepted, so "1.5e3" and " -2 " pass, while "1,500" fails. A
    ''' Nothing value also returns False.
    ''' </summary>
    Private Function IsNumericLiteral(ByVal value As String) As Boolean
        Dim parsed As Double
        Return Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, parsed)
    End Function

    ''' <summary>
    ''' The coordinates are checked only for the three kinds that write them unquoted, and only when
    ''' SecondaryQuota is non-blank. A blank TertiaryQuota then fails. Every other case passes.
    ''' </summary>
    Private Function HasNumericCoordinates(ByVal fields() As String) As Boolean
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Oracle, TableTypes.DatabaseKind.PostgreSQL, TableTypes.DatabaseKind.Ingres
                If Not String.IsNullOrWhiteSpace(fields(SecondaryQuota)) Then
                    Return Me.IsNumericLiteral(fields(SecondaryQuota)) AndAlso Me.IsNumericLiteral(fields(TertiaryQuota))
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A recognised key column is quoted, so any text is accepted. Otherwise the key must parse as
    ''' a number, since it is written bare.
    ''' </summary>
    Private Function IsKeyValueUsable(ByVal value As String) As Boolean
        Return _tables(0).Columns(0).GetIsRecognised() OrElse Me.IsNumericLiteral(value)
    End Function

    ''' <summary>
    ''' The two replacements applied here are the same ones BuildColumnClauses applies to every
    ''' value. Unquoted keys are returned unchanged.
    ''' </summary>
    Private Function FormatKeyLiteral(ByVal value As String) As String
        If _tables(0).Columns(0).GetIsRecognised() Then
            Return value.Replace(ResourceStrings.GetString(1018768819), ResourceStrings.GetString(1018768824)).Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873))
        End If
        Return value
    End Function

    ''' <summary>
    ''' Builds the column list, the value list and the assignment list for one row of the input file.
    ''' </summary>
    Private Sub BuildColumnClauses(ByVal columns As List(Of ImportOptions), ByVal values() As String, ByVal keyIndex As Integer, ByVal keyColumn As String, ByRef columnList As String, ByRef valueList As String, ByRef assignmentList As String)

        ' Value positions run over the whole row. Positions beyond the number of column options
        ' are skipped by the test below.
        Dim upperBound As Integer = values.GetUpperBound(0)
        Dim index As Integer
        Dim monthName, month As String
        Dim assignments As StringBuilder
        Dim names As New StringBuilder()
        Dim literals As New StringBuilder()
        assignments = New StringBuilder()
        Dim item As StringBuilder
        Dim text, isoDate, ukDate, oracleDate As String
        Dim errorCode As Integer

        For index = 0 To upperBound

            ' A value contributes only when it has a column option, that column's table name does
            ' not match the excluded resource value after upper-casing, and the value is not
            ' empty.
            If index < columns.Count AndAlso columns(index).GetTableName().ToUpper() <> ResourceStrings.GetString(1018767274) AndAlso values(index) <> String.Empty Then

                ' Separators go only between entries, never before the first.
                If assignments.Length > 0 Then
                    assignments.Append(ResourceStrings.GetString(1018772153))
                End If

                ' If FormatIdentifier throws, its message is kept in _lastError and all three
                ' outputs are cleared. The caller then sees empty lists and drops the row rather
                ' than using a partial one.
                Try
                    assignments.Append(FormatIdentifier(columns(index).GetPath()))
                Catch ex As Exception
                    _lastError = ex.Message
                    columnList = String.Empty
                    valueList = String.Empty
                    assignmentList = String.Empty
                    Return
                End Try

                assignments.Append("="c)

                If names.Length > 0 Then
                    names.Append(ResourceStrings.GetString(1018772153))
                End If
                names.Append(FormatIdentifier(columns(index).GetPath()))

                If literals.Length > 0 Then
                    literals.Append(ResourceStrings.GetString(1018772153))
                End If

                item = New StringBuilder()

                ' Recognised columns have their values wrapped in single quotes, both here and at
                ' the closing step below.
                If columns(index).GetIsRecognised() Then
                    item.Append("'"c)
                End If

                ' Matched columns are treated as dates. A value that fits the pattern is first
                ' rebuilt from characters 9–10, 6–7 and 1–4 of a year-month-day layout into day,
                ' month, year order, joined by a separator.
                If columns(index).GetIsMatched() Then

                    If Regex.IsMatch(values(index), ResourceStrings.GetString(1018768580)) Then
                        isoDate = values(index)
                        values(index) = Mid(isoDate, 9, 2) & ResourceStrings.GetString(1018768610) & Mid(isoDate, 6, 2) & ResourceStrings.GetString(1018768610) & Mid(isoDate, 1, 4)
                    End If

                    ' The day-month-year text is then reshaped for the target database. SQLite
                    ' keeps it as is.
                    Select Case _databaseKind

                        Case TableTypes.DatabaseKind.SQLite

                        Case TableTypes.DatabaseKind.PostgreSQL, TableTypes.DatabaseKind.SqlServer

                            ukDate = values(index)
                            ' Characters 7–10, 4–5 and 1–2 put the year first again. This assumes
                            ' two-digit day and month fields and one-character separators.
                            values(index) = Mid(ukDate, 7, 4) & ResourceStrings.GetString(1018765492) & Mid(ukDate, 4, 2) & ResourceStrings.GetString(1018765492) & Mid(ukDate, 1, 2)

                            ' SQL Server years below 1753, and any value whose first four
                            ' characters do not convert to an integer, are replaced with a fixed
                            ' resource value. A year of 1700 is replaced, while 1900 is kept.
                            If _databaseKind = TableTypes.DatabaseKind.SqlServer Then
                                Try
                                    If CInt(values(index).Substring(0, 4)) < 1753 Then
                                        values(index) = ResourceStrings.GetString(1018768618)
                                    End If
                                Catch ex As Exception
                                    values(index) = ResourceStrings.GetString(1018768618)
                                End Try
                            End If

                        Case TableTypes.DatabaseKind.Oracle, TableTypes.DatabaseKind.Ingres

                            ' The month digits at characters 4–5 pick one of twelve month texts. A
                            ' month that matches no case leaves monthName empty, so the result
                            ' becomes day, separator, separator, year.
                            oracleDate = values(index)
                            monthName = String.Empty
                            month = Mid(oracleDate, 4, 2)

                            Select Case month
                                Case ResourceStrings.GetString(1018768539)
                                    monthName = ResourceStrings.GetString(1018768766)
                                Case ResourceStrings.GetString(1018768512)
                                    monthName = ResourceStrings.GetString(1018768740)
                                Case ResourceStrings.GetString(1018768521)
                                    monthName = ResourceStrings.GetString(1018768658)
                                Case ResourceStrings.GetString(1018768566)
                                    monthName = ResourceStrings.GetString(1018768664)
                                Case ResourceStrings.GetString(1018768575)
                                    monthName = ResourceStrings.GetString(1018768646)
                                Case ResourceStrings.GetString(1018768548)
                                    monthName = ResourceStrings.GetString(1018768652)
                                Case ResourceStrings.GetString(1018768557)
                                    monthName = ResourceStrings.GetString(1018768698)
                                Case ResourceStrings.GetString(1018768730)
                                    monthName = ResourceStrings.GetString(1018768672)
                                Case ResourceStrings.GetString(1018768707)
                                    monthName = ResourceStrings.GetString(1018768686)
                                Case ResourceStrings.GetString(1018760695)
                                    monthName = ResourceStrings.GetString(1018768852)
                                Case ResourceStrings.GetString(1018768712)
                                    monthName = ResourceStrings.GetString(1018768834)
                                Case ResourceStrings.GetString(1018768753)
                                    monthName = ResourceStrings.GetString(1018768840)
                            End Select

                            ' The result is built from day characters 1–2, the month text and year
                            ' characters 7–10, joined by the separator.
                            values(index) = Mid(oracleDate, 1, 2) & ResourceStrings.GetString(1018765492) & monthName & ResourceStrings.GetString(1018765492) & Mid(oracleDate, 7, 4)

                        Case Else

                            ' An unknown database kind shows a message, but the value is still
                            ' appended in whatever form it has reached.
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018768886), MsgBoxStyle.Critical, _appTitle)

                    End Select

                End If

                ' Every value, including rebuilt dates, goes through the same two replacements
                ' used by FormatKeyLiteral and the address text.
                text = values(index).Replace(ResourceStrings.GetString(1018768819), ResourceStrings.GetString(1018768824))
                text = text.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873))
                item.Append(text)

                If columns(index).GetIsRecognised() Then
                    item.Append("'"c)
                End If

                ' The same item text goes into both the value list and the assignment list, so
                ' inserts and updates write identical literals.
                literals.Append(item.ToString())
                assignments.Append(item.ToString())

            End If

        Next

        ' A keyIndex of -1 turns off the extra key column. Otherwise the non-empty value at that
        ' position is looked up through LookupErrorCode and appended as a bare number, under
        ' keyColumn, to all three lists.
        If keyIndex <> -1 Then
            Try
                If values(keyIndex) <> String.Empty Then
                    errorCode = LookupErrorCode(values(keyIndex))
                    assignments.Append(ResourceStrings.GetString(1018772153))
                    assignments.Append(FormatIdentifier(keyColumn))
                    assignments.Append("="c)
                    assignments.Append(CStr(errorCode))
                    names.Append(ResourceStrings.GetString(1018772153))
                    names.Append(FormatIdentifier(keyColumn))
                    literals.Append(ResourceStrings.GetString(1018772153))
                    literals.Append(CStr(errorCode))
                End If
            Catch ex As Exception
                Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018768800), ex.Message))
            End Try
        End If

        ' The ByRef outputs are set only here or in the FormatIdentifier failure path above.
        columnList = names.ToString()
        valueList = literals.ToString()
        assignmentList = assignments.ToString()

    End Sub

#End Region

#Region "Definitions"

    ''' <summary>
    ''' Reads the definition file of the given table type into the list of tables and the list of name pairs.
    ''' </summary>
    Private Function LoadDefinitions(ByVal tableType As TableTypes.TableType, ByVal tables As List(Of TableDefinition), ByVal pairs As List(Of NameValuePair)) As Boolean

        Dim fields() As String
        Dim table As TableDefinition
        Dim definitionPath As String
        Dim keyword As String
        Dim prefixTables As Boolean = False
        Dim prefix As String = String.Empty

        ' The caller's table list is always emptied. The pair list may be Nothing, in which case
        ' pair lines are ignored.
        tables.Clear()

        If Not IsNothing(pairs) Then
            pairs.Clear()
        End If

        ' The definition file path is the application startup folder plus a per-type resource
        ' suffix.
        definitionPath = Application.StartupPath

        Dim line As String
        Dim fieldIndex, aliasIndex As Integer
        Dim reader As StreamReader
        Dim options As ImportOptions
        Dim targetName, targetColumn As String
        Dim lineNumber As Long
        Dim option3, option4, option5, tableName, linkKind, pairValue, targetExtra As String

        Select Case tableType
            Case TableTypes.TableType.standard
                definitionPath &= ResourceStrings.GetString(1018768960)
            Case TableTypes.TableType.plus
                definitionPath &= ResourceStrings.GetString(1018768916)
            Case TableTypes.TableType.premium
                definitionPath &= ResourceStrings.GetString(1018768940)
                ' Premium tables are prefixed when a setting is on, premium_v2 when a check box is
                ' ticked. In both cases an empty prefix text box turns prefixing back off.
                If SettingsAccess.Settings.PrefixPremiumTableNames Then
                    prefixTables = True
                    prefix = GetTextBoxEleven().Text
                    If prefix = String.Empty Then
                        prefixTables = False
                    End If
                End If
            Case TableTypes.TableType.standard_v2
                definitionPath &= ResourceStrings.GetString(1018769131)
            Case TableTypes.TableType.plus_v2
                definitionPath &= ResourceStrings.GetString(1018769085)
            Case TableTypes.TableType.premium_v2
                definitionPath &= ResourceStrings.GetString(1018769275)
                If GetCheckBoxSeven().Checked Then
                    prefixTables = True
                    prefix = GetTextBoxEleven().Text
                    If prefix = String.Empty Then
                        prefixTables = False
                    End If
                End If
            Case Else
                ' An unknown table type shows a message and returns False, leaving the lists
                ' empty.
                Dialogs.ShowMessage(ResourceStrings.GetString(1018769204), MsgBoxStyle.Critical, _appTitle)
                Return False
        End Select

        table = Nothing
        line = String.Empty
        reader = Nothing

        Try
            ' If opening fails, a message is shown and False is returned, with the table list
            ' already cleared.
            reader = File.OpenText(definitionPath)
        Catch ex As Exception
            Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)
            Return False
        End Try

        lineNumber = 0L

        Try

            ' Reads until ReadLine returns Nothing. In Visual Basic a Nothing string compares
            ' equal to String.Empty, so that last read fails the test below and is not parsed.
            Do
                lineNumber += 1L
                line = reader.ReadLine()

                ' Blank lines and lines starting with the comment prefix are skipped.
                If line <> String.Empty AndAlso Not line.StartsWith(ResourceStrings.GetString(1018765833)) Then

                    ' Each line is split on a resource separator. The lower-cased first field is
                    ' matched against resource keywords, and unmatched keywords are ignored.
                    fields = SplitLine(line, ResourceStrings.GetString(1018760655))
                    keyword = fields(0).ToLower()

                    Select Case keyword

                        ' Column line. If no table line has come yet, a table with a fixed
                        ' resource name is created, so leading column lines still have a home.
                        ' Fields 1 and 2 are required, fields 3–5 default to empty, and fields 6
                        ' and 7 set flags when their upper-cased text matches a resource value.
                        Case ResourceStrings.GetString(1018769403)

                            If IsNothing(table) Then
                                table = New TableDefinition(ResourceStrings.GetString(1018769324))
                                tables.Add(table)
                            End If

                            Dim lastField As Integer = fields.GetUpperBound(0)

                            option3 = String.Empty
                            If lastField >= 3 Then
                                option3 = fields(3)
                            End If

                            option4 = String.Empty
                            If lastField >= 4 Then
                                option4 = fields(4)
                            End If

                            option5 = String.Empty
                            If lastField >= 5 Then
                                option5 = fields(5)
                            End If

                            options = New ImportOptions(fields(1), fields(2), option3, option4, option5)

                            If lastField >= 6 AndAlso fields(6).ToUpper() = ResourceStrings.GetString(1018767454) Then
                                options.SetIsMarked(True)
                            End If

                            If lastField >= 7 AndAlso fields(7).ToUpper() = ResourceStrings.GetString(1018767454) Then
                                options.SetIsAcknowledged(True)
                            End If

                            Dim converted As Boolean = False
                            ' ConvertSyntax reports through its ByRef flag whether field 2 was
                            ' converted. A converted column is marked recognised, which makes
                            ' BuildStatement quote its values.
                            Me.ConvertSyntax(fields(2), converted)
                            If converted Then
                                options.SetIsRecognised(True)
                            End If

                            table.Columns.Add(options)

                        ' Table line. It becomes the current table for the column, join, target
                        ' and index lines that follow. Its name is lower-cased and prefixed when
                        ' prefixing is on, and non-empty fields from position 2 onward become
                        ' aliases.
                        Case ResourceStrings.GetString(1018769380)

                            tableName = fields(1).ToLower()
                            If prefixTables Then
                                tableName = prefix & fields(1).ToLower()
                            End If

                            table = New TableDefinition(tableName)

                            If prefixTables Then
                                table.SetIsPrefixed(True)
                                table.SetPrefix(prefix)
                            End If

                            For fieldIndex = 2 To fields.GetUpperBound(0)
                                If fields(fieldIndex) <> String.Empty Then
                                    table.Aliases.Add(fields(fieldIndex))
                                End If
                            Next

                            tables.Add(table)

                        ' Join line with one or two table and column pairs, all lower-cased.
                        ' Missing fields or the lack of a current table raise an error, which is
                        ' shown while reading continues.
                        Case ResourceStrings.GetString(1018769296)

                            Try
                                linkKind = fields(1).ToLower()

                                Select Case linkKind
                                    Case ResourceStrings.GetString(1018767428)
                                        table.SetJoinTable(fields(2).ToLower())
                                        table.SetJoinColumn(fields(3).ToLower())
                                    Case ResourceStrings.GetString(1018767472)
                                        table.SetJoinTable(fields(2).ToLower())
                                        table.SetJoinColumn(fields(3).ToLower())
                                        table.SetSecondJoinTable(fields(4).ToLower())
                                        table.SetSecondJoinColumn(fields(5).ToLower())
                                End Select
                            Catch ex As Exception
                                Dialogs.ShowMessage(ResourceStrings.GetString(1018767487) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                            End Try

                        ' Pair line. The value is lower-cased and prefixed the same way as table
                        ' names, so it refers to the prefixed name.
                        Case ResourceStrings.GetString(1018769282)

                            Try
                                If Not IsNothing(pairs) Then
                                    pairValue = fields(2).ToLower()
                                    If prefixTables Then
                                        pairValue = prefix & fields(2).ToLower()
                                    End If
                                    Dim pair As New NameValuePair(fields(1), pairValue)
                                    pairs.Add(pair)
                                End If
                            Catch ex As Exception
                                Dialogs.ShowMessage(ResourceStrings.GetString(1018767370) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                            End Try

                        ' Key line. Both fields must be non-empty. Because And does not
                        ' short-circuit, a line without field 2 throws, and the empty Catch skips
                        ' it silently.
                        Case ResourceStrings.GetString(1018769295)

                            Try
                                If fields(1) <> String.Empty And fields(2) <> String.Empty Then
                                    If IsNothing(table) Then
                                        table = New TableDefinition(ResourceStrings.GetString(1018769324))
                                        tables.Add(table)
                                    End If
                                    table.SetKeyName(fields(1))
                                    table.SetKeyValue(fields(2))
                                End If
                            Catch ex As Exception
                            End Try

                        ' Target line. Name and column must be non-blank, and the extra field is
                        ' optional and stays Nothing when absent. With no current table, the
                        ' exception reaches the outer handler and the whole load fails.
                        Case ResourceStrings.GetString(1018769332)

                            Dim lastTargetField As Integer = fields.GetUpperBound(0)
                            targetName = Nothing
                            targetColumn = Nothing
                            targetExtra = Nothing

                            If lastTargetField >= 1 Then
                                targetName = fields(1)
                            End If

                            If lastTargetField >= 2 Then
                                targetColumn = fields(2)
                            End If

                            If lastTargetField >= 3 Then
                                targetExtra = fields(3)
                            End If

                            If Not String.IsNullOrWhiteSpace(targetName) And Not String.IsNullOrWhiteSpace(targetColumn) Then
                                Dim target As New TargetSpec(targetName, targetColumn, targetExtra)
                                table.Targets.Add(target)
                            End If

                        ' Index line. Every non-empty field after the keyword is added as an index
                        ' column of the current table.
                        Case ResourceStrings.GetString(1018769313)

                            For aliasIndex = 1 To fields.GetUpperBound(0)
                                If fields(aliasIndex) <> String.Empty Then
                                    table.IndexColumns.Add(fields(aliasIndex))
                                End If
                            Next

                    End Select

                End If

            Loop While line IsNot Nothing

            ' Success is reported only after the end of the file is reached.
            reader.Close()
            Return True

        Catch ex As Exception
            ' Any uncaught error shows the path and message, closes the reader and returns False.
            ' Tables added before the error stay in the list.
            Dialogs.ShowMessage(ResourceStrings.GetString(1018767568) & definitionPath & ResourceStrings.GetString(1018760037) & ex.Message, MsgBoxStyle.Critical, _appTitle)
            reader.Close()
            Return False
        End Try

    End Function

#End Region

#Region "Log and summary"

    ''' <summary>
    ''' Appends a message and scrolls so the newest item stays visible. With a height of 130 and an
    ''' item height of 13, ten rows fit, so 25 items give a TopIndex of 15.
    ''' </summary>
    Private Sub AppendLog(ByVal message As String)

        Dim visibleItems As Integer = GetLogListBox().Height \ GetLogListBox().ItemHeight

        GetLogListBox().Items.Add(message)

        If GetLogListBox().Items.Count > visibleItems Then
            GetLogListBox().TopIndex = GetLogListBox().Items.Count - visibleItems
        End If

        ' DoEvents lets the form repaint and handle input while a long run keeps calling this
        ' method.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns the named group from the first case-insensitive match. When nothing matches, the
    ''' group's text is empty.
    ''' </summary>
    Public Function ExtractGroup(ByVal text As String) As String
        Return Regex.Match(text, ResourceStrings.GetString(1018767563), RegexOptions.IgnoreCase).Groups(ResourceStrings.GetString(1018767588)).ToString()
    End Function

    ''' <summary>
    ''' Returns the named group upper-cased, or String.Empty when the pattern does not match.
    ''' </summary>
    Public Function ExtractUpperKeyword(ByVal text As String) As String

        Dim keyword As String = String.Empty
        Dim found As Match = Regex.Match(text, ResourceStrings.GetString(1018767507), RegexOptions.IgnoreCase)

        If found.Success Then
            keyword = found.Groups(ResourceStrings.GetString(1018767548)).Value.ToUpper()
        End If

        Return keyword

    End Function

    ''' <summary>
    ''' Writes a summary of the run settings to the log: column map, second database name, table
    ''' names, database kind and connection string.
    ''' </summary>
    Private Sub WriteSummary()

        Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018767531), _columnMap.Describe()))

        If _databaseName2 <> String.Empty Then
            Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018767682), _databaseName2))
        End If

        Dim tableNames As StringBuilder

        ' Several tables are listed joined by the separator, and a single table uses its own
        ' message. With no tables, nothing is written.
        If _tables.Count > 1 Then
            tableNames = New StringBuilder()
            For Each table As TableDefinition In _tables
                If tableNames.Length > 0 Then
                    tableNames.Append(ResourceStrings.GetString(1018772153))
                End If
                tableNames.Append(table.GetName())
            Next
            Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018767728), tableNames.ToString()))
        ElseIf _tables.Count = 1 Then
            Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018767718), _tables(0).GetName()))
        End If

        Select Case _databaseKind
            Case TableTypes.DatabaseKind.SQLite
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767639))
            Case TableTypes.DatabaseKind.Ingres
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767670))
            Case TableTypes.DatabaseKind.Oracle
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767825))
            Case TableTypes.DatabaseKind.PostgreSQL
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767857))
            Case TableTypes.DatabaseKind.SqlServer
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767775))
            Case Else
                Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767805))
        End Select

        ' The connection string passes through a regex replacement before it is written to the
        ' log.
        Dialogs.Log.WriteLine(ResourceStrings.GetString(1018767961) & Regex.Replace(_connectionString, ResourceStrings.GetString(1018767989), ResourceStrings.GetString(1018767981)))

    End Sub

#End Region

End Class
