Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports Npgsql

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Runs one statement per table in _tables, built from a resource prefix and the table name, on
    ''' the connection type that matches _databaseKind. An empty _tables does nothing and shows no
    ''' message. A statement that fails is skipped silently, apart from the Oracle path, which
    ''' depends on what TryExecuteSql reports. A log line is written only after a statement
    ''' succeeds, because WriteToLog sits after ExecuteNonQuery inside the Try.
    ''' </summary>
    Private Sub ExecuteTableScripts()
        ' Tables are handled one at a time and each gets its own connection cycle, so a failure on
        ' one table does not stop the ones after it.
        For Each tbl As TableDefinition In _tables

            Select Case _databaseKind

                Case TableTypes.DatabaseKind.Access

                    ' Access takes the upper-cased bare table name without FormatQualifiedName, so
                    ' no bracketing or database prefix is added here.
                    Dim sAccessSQL As String = ResourceStrings.GetString(1018780755) & tbl.GetName().ToUpper
                    Try
                        ' Access opens a fresh OleDbConnection from _connectionString for every
                        ' table, and the Using blocks dispose it even when the statement throws.
                        ' Because Open is inside the Try, a bad connection string is also
                        ' swallowed here.
                        Using accessConnection As New OleDbConnection
                            accessConnection.ConnectionString = _connectionString
                            accessConnection.Open()
                            Using accessCmd As New OleDbCommand With {.Connection = accessConnection, .CommandText = sAccessSQL}
                                accessCmd.ExecuteNonQuery()
                                Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                            End Using
                        End Using
                    Catch ex As Exception
                    End Try

                ' PostGis and SQL Server share long-lived connection fields rather than creating
                ' one per table. Open sits outside the Try, so a connection that cannot open
                ' throws out of this method instead of being swallowed.
                Case TableTypes.DatabaseKind.PostGis

                    ' The name is lower-cased before FormatQualifiedName, which under PostGis
                    ' lower-cases its whole result again. A blank table name would make
                    ' FormatQualifiedName return empty, leaving only the two resource fragments.
                    Dim sPGSQL As String = ResourceStrings.GetString(1018780755) & FormatQualifiedName(tbl.GetName().ToLower) & ResourceStrings.GetString(1018780784)
                    If _postgresConnection.State <> ConnectionState.Open Then
                        _postgresConnection.Open()
                    End If
                    Dim pgCmd As New NpgsqlCommand
                    pgCmd.Connection = _postgresConnection
                    ' A CommandTimeout of 0 lets the statement run with no time limit, so a long
                    ' operation on a large table is not cut off.
                    pgCmd.CommandTimeout = 0
                    Try
                        pgCmd.CommandText = sPGSQL
                        pgCmd.ExecuteNonQuery()
                        Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                    Catch ex As Exception
                    End Try
                    pgCmd.Dispose()
                    ' The shared connection is closed after every table and reopened by the State
                    ' check on the next pass. The dispose and close run outside the Try, so they
                    ' also happen after a failed statement.
                    _postgresConnection.Close()

                Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy

                    ' SQL Server uses a different prefix resource from the other kinds and
                    ' ApplyNameCase instead of FormatQualifiedName. The name is therefore
                    ' upper-cased but gets no database prefix, and it is closed by the same suffix
                    ' resource that FormatIdentifier uses to close Access identifiers.
                    Dim sSqlServerSQL As String = ResourceStrings.GetString(1018780771) & ApplyNameCase(tbl.GetName()) & ResourceStrings.GetString(1018780694)
                    If _sqlConnection.State <> ConnectionState.Open Then
                        _sqlConnection.Open()
                    End If
                    Dim sqlCmd As New SqlCommand
                    sqlCmd.Connection = _sqlConnection
                    sqlCmd.CommandTimeout = 0
                    Try
                        sqlCmd.CommandText = sSqlServerSQL
                        sqlCmd.ExecuteNonQuery()
                        Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                    Catch ex As Exception
                    End Try
                    sqlCmd.Dispose()
                    _sqlConnection.Close()

                Case TableTypes.DatabaseKind.Oracle

                    ' Oracle goes through TryExecuteSql rather than a local command. ApplyNameCase
                    ' upper-cases the name and cuts it to 30 characters, so the table being
                    ' addressed matches a name created through the same truncation.
                    Dim sOracleSQL As String = ResourceStrings.GetString(1018780755) & ApplyNameCase(tbl.GetName())
                    Dim affectedRows As Integer = 0
                    ' The False argument and the affectedRows variable are passed as TryExecuteSql
                    ' expects. Only its Boolean result decides whether the success line is logged,
                    ' and the log uses the truncated Oracle name rather than the lower-cased one
                    ' the other kinds log.
                    If TryExecuteSql(sOracleSQL, False, affectedRows) Then
                        Dialogs.Log.WriteToLog(ApplyNameCase(tbl.GetName()) & ResourceStrings.GetString(1018780737))
                    End If

                Case Else
                    ' An unrecognised _databaseKind shows the critical message once for every
                    ' table in _tables, not once per call.
                    Dialogs.ShowMessageBox(ResourceStrings.GetString(1018780702), MsgBoxStyle.Critical, _appTitle)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' For every table, runs one table-level statement when the table has a primary key, then one
    ''' statement for each flagged column. Only PostGis and the two SQL Server kinds are handled.
    ''' Access and Oracle fall to Case Else and get a message box per table. RunPostgresPostScripts
    ''' runs once at the end whatever the kind.
    ''' </summary>
    Private Sub ExecuteColumnScripts()
        For Each tbl As TableDefinition In _tables
            Select Case _databaseKind
                Case TableTypes.DatabaseKind.PostGis
                    ' As in ExecuteTableScripts, the shared connection is opened on demand per
                    ' table and closed at the end of the table's pass. A failure to open is not
                    ' caught.
                    If _postgresConnection.State <> ConnectionState.Open Then
                        _postgresConnection.Open()
                    End If
                    ' A single command object is reused for the table statement and all of its
                    ' column statements; only CommandText changes between runs.
                    Dim pgCmd As New NpgsqlCommand
                    pgCmd.Connection = _postgresConnection
                    pgCmd.CommandTimeout = 0
                    ' Tables without a primary key skip the table-level statement but still get
                    ' their flagged-column statements below.
                    If tbl.GetPrimaryKey() <> String.Empty Then
                        ' Under PostGis the 1018768229 resource is appended as stored, while the
                        ' SQL Server branch passes the same resource through ApplyNameCase. The
                        ' whole qualified name is lower-cased by FormatQualifiedName even though
                        ' the raw name is passed here.
                        Dim pgSQL As String = ResourceStrings.GetString(1018777919) & FormatQualifiedName(tbl.GetName()) & ResourceStrings.GetString(1018768229)
                        Try
                            pgCmd.CommandText = pgSQL
                            pgCmd.ExecuteNonQuery()
                            Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                        Catch e As Exception
                            ' PostGis failures are logged with the provider's message and the loop
                            ' continues, so one bad column does not block the others.
                            Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ": " & e.Message)
                        End Try
                    End If
                    For Each col As ImportOptions In tbl.Columns
                        If col.GetIsFlagged() Then
                            ' Each flagged column gets its own statement: the qualified table
                            ' name, a fragment, the column's GetPath value and a closing fragment.
                            ' The column path is inserted without any name-case conversion.
                            Dim pgColumnSQL As String = ResourceStrings.GetString(1018777919) & FormatQualifiedName(tbl.GetName()) & ResourceStrings.GetString(1018772141) & col.GetPath() & ResourceStrings.GetString(1018778666)
                            Try
                                pgCmd.CommandText = pgColumnSQL
                                pgCmd.ExecuteNonQuery()
                                Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                            Catch e As Exception
                                Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ": " & e.Message)
                            End Try
                        End If
                    Next
                    pgCmd.Dispose()
                    _postgresConnection.Close()

                Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy

                    ' This is the SQL Server counterpart of the PostGis branch. Its table-level
                    ' failures are swallowed without a log line, while column-level failures are
                    ' logged with the exception message.
                    If _sqlConnection.State <> ConnectionState.Open Then
                        _sqlConnection.Open()
                    End If
                    Dim command2 As New SqlCommand
                    command2.Connection = _sqlConnection
                    command2.CommandTimeout = 0
                    If tbl.GetPrimaryKey() <> String.Empty Then
                        ' Both table-name occurrences and the 1018768229 fragment go through
                        ' ApplyNameCase, so under SQL Server they are all upper-cased, and the
                        ' name carries no database prefix.
                        Dim sSQLtable As String = ResourceStrings.GetString(1018780888) & ApplyNameCase(tbl.GetName()) & ApplyNameCase(ResourceStrings.GetString(1018768229)) & ResourceStrings.GetString(1018780879) & ApplyNameCase(tbl.GetName()) & ResourceStrings.GetString(1018780694)
                        Try
                            command2.CommandText = sSQLtable
                            command2.ExecuteNonQuery()
                            Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                        Catch ex As Exception
                        End Try
                    End If
                    For Each col As ImportOptions In tbl.Columns
                        If col.GetIsFlagged() Then
                            ' ApplyNameCase is applied to the column path joined with its suffix
                            ' resource, so that suffix text is upper-cased along with the path.
                            Dim sSQLcolumn As String = ResourceStrings.GetString(1018780888) & ApplyNameCase(tbl.GetName()) & ResourceStrings.GetString(1018772141) & ApplyNameCase(col.GetPath() & ResourceStrings.GetString(1018778666)) & ResourceStrings.GetString(1018780879) & ApplyNameCase(tbl.GetName()) & ResourceStrings.GetString(1018780694)
                            Try
                                command2.CommandText = sSQLcolumn
                                command2.ExecuteNonQuery()
                                Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ResourceStrings.GetString(1018780737))
                            Catch ex As Exception
                                Dialogs.Log.WriteToLog(tbl.GetName().ToLower & ": " & ex.Message)
                            End Try
                        End If
                    Next
                    command2.Dispose()
                    _sqlConnection.Close()
                Case Else
                    ' Access, Oracle and unknown kinds reach this message once per table, because
                    ' the Select runs inside the table loop.
                    Dialogs.ShowMessageBox(ResourceStrings.GetString(1018780920), MsgBoxStyle.Critical, _appTitle)
            End Select
        Next
        ' This runs after the loop for every database kind, including those that only produced the
        ' message box above.
        RunPostgresPostScripts()
    End Sub

    ''' <summary>
    ''' Builds up to two database views whose names the user types, each from a fixed set of tables
    ''' that FindTableByName locates through _filterItems. Each view first has a statement run
    ''' through TryExecuteSql, with its result ignored, and then the assembled definition. Every
    ''' FindTableByName call must find its table, because GetName is called directly on the result
    ''' and Nothing would throw.
    ''' </summary>
    Private Sub GenerateRelationScripts()
        Dim rowCount As Integer
        ' The first view is built only when checkbox five is ticked, and it takes its name from
        ' text box ten.
        If GetCheckBoxFive().Checked Then
            Dim viewName As String = FormatQualifiedName(GetTextBoxTen().Text)
            ' The raw text is tested for blankness as well as the formatted name.
            ' FormatQualifiedName returns empty for a blank name only under PostGis and Oracle, so
            ' the raw test covers the other kinds.
            If Not String.IsNullOrWhiteSpace(GetTextBoxTen().Text) AndAlso viewName <> String.Empty Then
                Dim dropSQL As String = ResourceStrings.GetString(1018780859) & viewName
                rowCount = 0
                ' The result of this first statement is discarded, so a failure here does not stop
                ' the definition below from being attempted.
                TryExecuteSql(dropSQL, False, rowCount)
                Dim sFirst As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780840)).GetName())
                Dim sParent As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018767915)).GetName())
                ' The definition is assembled in a fixed order: prefix, view name, a fragment, the
                ' parent table's link column, then the column lists of both tables, the table-name
                ' list, and the join fragments.
                Dim sbldView As New StringBuilder(ResourceStrings.GetString(1018781009))
                sbldView.Append(viewName)
                sbldView.Append(ResourceStrings.GetString(1018780996))
                sbldView.Append(sParent)
                ' The parent's link column is written as qualified table name, a dot, then the
                ' column name after ApplyNameCase. It therefore follows the same case rule as the
                ' other names.
                sbldView.Append("."c)
                sbldView.Append(ApplyNameCase(ResourceStrings.GetString(1018762953)))
                sbldView.Append(ResourceStrings.GetString(1018772153))
                ' The column lists of both tables go into a separate builder first and are
                ' appended in one piece, so the AppendTableNames output that follows lands after
                ' every column.
                Dim sbldColumns As New StringBuilder
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780840)).GetName()), sbldColumns, True)
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018767915)).GetName()), sbldColumns, True)
                sbldView.Append(sbldColumns.ToString)
                ' AppendTableNames writes straight into the view builder, in the same table order
                ' as the column lists above.
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780840)).GetName()), sbldView)
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018767915)).GetName()), sbldView)
                ' The join part alternates sFirst and sParent across the resource fragments, so
                ' the two names must stay in this order for the fragments to pair up.
                sbldView.Append(ResourceStrings.GetString(1018781050))
                sbldView.Append(sFirst)
                sbldView.Append(ResourceStrings.GetString(1018781031))
                sbldView.Append(sParent)
                sbldView.Append(ResourceStrings.GetString(1018768306))
                sbldView.Append(sFirst)
                sbldView.Append(ResourceStrings.GetString(1018780949))
                sbldView.Append(sParent)
                sbldView.Append(ResourceStrings.GetString(1018780932))
                Dim viewSQL As String = sbldView.ToString
                rowCount = 0
                ' True is passed here, whereas the preceding statement passed False, so
                ' TryExecuteSql handles the two calls differently according to that flag.
                TryExecuteSql(viewSQL, True, rowCount)
            End If
        End If
        ' The second view depends on checkbox six and text box nine, and it joins four tables
        ' instead of two.
        If GetCheckBoxSix().Checked Then
            Dim fullViewName As String = FormatQualifiedName(GetTextBoxNine().Text)
            ' Only the formatted name is tested here. Under PostGis and Oracle a blank text box
            ' formats to empty and skips this view.
            If fullViewName <> String.Empty Then
                Dim dropSQL As String = ResourceStrings.GetString(1018780859) & fullViewName
                rowCount = 0
                TryExecuteSql(dropSQL, False, rowCount)
                ' The four names are fetched by different filter keys. sFourth comes from resource
                ' 1018780966, which is second in the column-list order below, so the variable
                ' numbering does not match the column order.
                Dim sFirst As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780840)).GetName())
                Dim sSecond As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780976)).GetName())
                Dim sThird As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780985)).GetName())
                Dim sFourth As String = FormatQualifiedName(FindTableByName(ResourceStrings.GetString(1018780966)).GetName())
                Dim sbldFull As New StringBuilder(ResourceStrings.GetString(1018781009))
                sbldFull.Append(fullViewName)
                sbldFull.Append(ResourceStrings.GetString(1018780996))
                ' The column lists and table-name lists both follow the order first, 1018780966,
                ' 1018780976, 1018780985. The two lists must keep the same order.
                Dim sbldColumns As New StringBuilder
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780840)).GetName()), sbldColumns, True)
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780966)).GetName()), sbldColumns, True)
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780976)).GetName()), sbldColumns, True)
                AppendTableStatements(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780985)).GetName()), sbldColumns, True)
                sbldFull.Append(sbldColumns.ToString)
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780840)).GetName()), sbldFull)
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780966)).GetName()), sbldFull)
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780976)).GetName()), sbldFull)
                AppendTableNames(ApplyNameCase(FindTableByName(ResourceStrings.GetString(1018780985)).GetName()), sbldFull)
                sbldFull.Append(ResourceStrings.GetString(1018781050))
                ' Only Access gets this extra leading fragment. It is matched by the ")"
                ' characters appended after the first and second join pieces, and all three must
                ' be kept together.
                If _databaseKind = TableTypes.DatabaseKind.Access Then
                    sbldFull.Append(ResourceStrings.GetString(1018780975))
                End If
                sbldFull.Append(sThird)
                sbldFull.Append(ResourceStrings.GetString(1018781140))
                sbldFull.Append(sSecond)
                sbldFull.Append(ResourceStrings.GetString(1018768306))
                sbldFull.Append(sThird)
                sbldFull.Append(ResourceStrings.GetString(1018781131))
                sbldFull.Append(sSecond)
                sbldFull.Append(ResourceStrings.GetString(1018781178))
                ' This closes the first Access grouping after the sThird/sSecond join.
                If _databaseKind = TableTypes.DatabaseKind.Access Then
                    sbldFull.Append(")"c)
                End If
                sbldFull.Append(ResourceStrings.GetString(1018781158))
                sbldFull.Append(sFirst)
                sbldFull.Append(ResourceStrings.GetString(1018768306))
                sbldFull.Append(sSecond)
                sbldFull.Append(ResourceStrings.GetString(1018780949))
                sbldFull.Append(sFirst)
                sbldFull.Append(ResourceStrings.GetString(1018780932))
                ' This closes the second Access grouping after the sFirst/sSecond join. The last
                ' join piece, with sFourth and sFirst, is left without one.
                If _databaseKind = TableTypes.DatabaseKind.Access Then
                    sbldFull.Append(")"c)
                End If
                sbldFull.Append(ResourceStrings.GetString(1018781158))
                sbldFull.Append(sFourth)
                sbldFull.Append(ResourceStrings.GetString(1018768306))
                sbldFull.Append(sFourth)
                sbldFull.Append(ResourceStrings.GetString(1018780949))
                sbldFull.Append(sFirst)
                sbldFull.Append(ResourceStrings.GetString(1018780932))
                Dim fullViewSQL As String = sbldFull.ToString
                rowCount = 0
                ' As with the first view, the definition runs with True while the earlier
                ' statement ran with False, and rowCount is reset before each call.
                TryExecuteSql(fullViewSQL, True, rowCount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns one split input record into a single SQL statement for the table that the record's
    ''' type maps to, or returns an empty string when the record should be skipped. sItems(0) is the
    ''' record type. Except for type 1018781063, sItems(1) selects one of three statement shapes.
    ''' Column positions in sItems line up with the table's Columns, so the same index reads a
    ''' column's metadata and its value.
    ''' </summary>
    Private Function BuildStatement(ByVal sItems() As String) As String
        ' And evaluates both operands, so sItems(0) is read even when _isEnabled is False. Records
        ' of this one type are dropped only while _isEnabled is set.
        If _isEnabled And sItems(0) = ResourceStrings.GetString(1018781086) Then
            BuildStatement = String.Empty
        Else
            ' A record type with no mapping in _filterItems, or whose mapped table is missing from
            ' _tables, yields an empty statement rather than an error.
            Dim oAddProduct As TableDefinition = FindTableByName(sItems(0))
            If IsNothing(oAddProduct) Then
                BuildStatement = String.Empty
            Else

                Dim sAddProduct As String = FormatQualifiedName(oAddProduct.GetName())
                Dim sSBLD As New StringBuilder
                ' Type 1018781063 always takes this single shape and never reads sItems(1).
                If sItems(0) = ResourceStrings.GetString(1018781063) Then

                    Dim sbuf As String = String.Empty
                    Dim sOF As String = String.Empty
                    Dim sFIELD As String = String.Empty

                    ' sbuf, sOF and sFIELD are checked and appended after this call, so they carry
                    ' the clauses BuildColumnClauses derives from the columns, the record values
                    ' and the id and link-id positions.
                    BuildColumnClauses(oAddProduct.Columns, sItems, oAddProduct.GetIdPosition(), oAddProduct.GetLinkIdPosition(), sbuf, sOF, sFIELD)

                    ' With no column text there is nothing to write, so the record is skipped by
                    ' returning empty.
                    If sbuf = String.Empty Then
                        BuildStatement = String.Empty
                        Exit Function
                    End If

                    sSBLD.Append(ResourceStrings.GetString(1018765615))
                    sSBLD.Append(sAddProduct)
                    sSBLD.Append(ResourceStrings.GetString(1018765762))

                    ' The source-tag fragment before sbuf and the one before sOF are controlled by
                    ' the same HasSourceTag flag. They must stay paired so that both parts gain an
                    ' entry together.
                    If HasSourceTag Then
                        sSBLD.AppendFormat(ResourceStrings.GetString(1018781068), ResourceStrings.GetString(1018772440))
                    End If
                    sSBLD.Append(sbuf)
                    sSBLD.Append(ResourceStrings.GetString(1018765923))

                    If HasSourceTag Then
                        sSBLD.AppendFormat(ResourceStrings.GetString(1018781112), _schemaName)
                    End If
                    sSBLD.Append(sOF)
                    sSBLD.Append(")"c)
                Else
                    ' sItems(1) is compared against three resource values. Any other value reaches
                    ' the final Else, which shows a message and returns empty.
                    Dim sPart As String = sItems(1)

                    If sPart = ResourceStrings.GetString(1018760113) Then

                        ' linkValue stays Nothing for every type except 1018767915. In a VB string
                        ' comparison Nothing equals String.Empty, so the linkValue <> String.Empty
                        ' checks below are False for other types, and Replace is never called on
                        ' Nothing.
                        Dim linkValue As String = Nothing
                        If sItems(0) = ResourceStrings.GetString(1018767915) Then
                            linkValue = FormatAddress(sItems)
                        End If
                        Dim sbuf As String = String.Empty
                        Dim sOF As String = String.Empty
                        Dim sFIELD As String = String.Empty

                        ' This repeats the column-clause build of the fixed shape, and an empty
                        ' sbuf again skips the record.
                        BuildColumnClauses(oAddProduct.Columns, sItems, oAddProduct.GetIdPosition(), oAddProduct.GetLinkIdPosition(), sbuf, sOF, sFIELD)

                        If sbuf = String.Empty Then
                            BuildStatement = String.Empty
                            Exit Function
                        End If

                        sSBLD.Append(ResourceStrings.GetString(1018765615))
                        sSBLD.Append(sAddProduct)
                        sSBLD.Append(ResourceStrings.GetString(1018765762))

                        If HasSourceTag Then
                            sSBLD.AppendFormat(ResourceStrings.GetString(1018781068), ResourceStrings.GetString(1018772440))
                        End If

                        ' The link column (with an extra PostGis fragment) is added to the first
                        ' part only when the matching link value is added at the same point of the
                        ' second part below, under the same condition.
                        If sItems(0) = ResourceStrings.GetString(1018767915) And linkValue <> String.Empty Then
                            sSBLD.Append(ApplyNameCase(ResourceStrings.GetString(1018762953)) & ResourceStrings.GetString(1018772153))
                            If _databaseKind = TableTypes.DatabaseKind.PostGis Then
                                sSBLD.Append(ResourceStrings.GetString(1018781098))
                            End If
                        End If

                        sSBLD.Append(sbuf)

                        ' A geometry fragment is added here only when the table has a primary key
                        ' and IsColumnFilled accepts the record. The block at the next
                        ' IsColumnFilled test uses the same condition, so the two parts gain
                        ' geometry together or not at all.
                        If oAddProduct.GetPrimaryKey() <> String.Empty Then
                            If IsColumnFilled(sItems) Then
                                Select Case _databaseKind
                                    ' Access and SQL Server Legacy deliberately add nothing, and
                                    ' they add nothing in the matching value block either, so
                                    ' their statements carry no geometry.
                                    Case TableTypes.DatabaseKind.Access, TableTypes.DatabaseKind.SqlServerLegacy
                                    Case TableTypes.DatabaseKind.PostGis
                                        sSBLD.Append(ResourceStrings.GetString(1018765724))
                                    Case TableTypes.DatabaseKind.SqlServer
                                        sSBLD.Append(ResourceStrings.GetString(1018765746))
                                    Case TableTypes.DatabaseKind.Oracle
                                        sSBLD.Append(ResourceStrings.GetString(1018765746))
                                    Case Else
                                        Dialogs.ShowMessageBox(ResourceStrings.GetString(1018781251), MsgBoxStyle.Critical, _appTitle)
                                End Select
                            Else
                                ' This counts records whose table has a primary key but whose
                                ' record fails IsColumnFilled. Such records still produce a
                                ' statement, only without the geometry part.
                                _itemCount += 1
                            End If
                        End If

                        sSBLD.Append(ResourceStrings.GetString(1018765923))

                        If HasSourceTag Then
                            sSBLD.AppendFormat(ResourceStrings.GetString(1018781112), _schemaName)
                        End If

                        ' The link value is written quoted, passed through the same Replace pair
                        ' used for every quoted value in this method. PostGis writes it a second
                        ' time, inside its extra fragments, to match the extra column fragment
                        ' added earlier.
                        If sItems(0) = ResourceStrings.GetString(1018767915) And linkValue <> String.Empty Then
                            sSBLD.Append("'"c)
                            sSBLD.Append(linkValue.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                            sSBLD.Append(ResourceStrings.GetString(1018781194))
                            If _databaseKind = TableTypes.DatabaseKind.PostGis Then
                                sSBLD.Append(ResourceStrings.GetString(1018781232))
                                sSBLD.Append(linkValue.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                                sSBLD.Append(ResourceStrings.GetString(1018781220))
                            End If
                        End If

                        sSBLD.Append(sOF)

                        ' This repeats the condition of the first geometry block so the value part
                        ' mirrors the column part exactly.
                        If oAddProduct.GetPrimaryKey() <> String.Empty AndAlso IsColumnFilled(sItems) Then
                            Select Case _databaseKind
                                Case TableTypes.DatabaseKind.Access, TableTypes.DatabaseKind.SqlServerLegacy
                                Case TableTypes.DatabaseKind.PostGis
                                    If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                        ' The coordinates are compared as text, so "5" and "5.0"
                                        ' count as different. For start (5,7) and end (5,7) the
                                        ' single-point form with 5 and 7 is used. For end (5,8),
                                        ' PostGis writes "5 7,5 8", with a space inside each point
                                        ' and a comma between points.
                                        If sItems(_columnMap.GetStartXIndex()) = sItems(_columnMap.GetEndXIndex()) And sItems(_columnMap.GetStartYIndex()) = sItems(_columnMap.GetEndYIndex()) Then
                                            sSBLD.Append(ResourceStrings.GetString(1018766023))
                                            sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018772153))
                                            sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766053))
                                        Else
                                            sSBLD.Append(ResourceStrings.GetString(1018781395))
                                            sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                            sSBLD.Append(" "c)
                                            sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                            sSBLD.Append(","c)
                                            sSBLD.Append(sItems(_columnMap.GetEndXIndex()))
                                            sSBLD.Append(" "c)
                                            sSBLD.Append(sItems(_columnMap.GetEndYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018781428))
                                        End If
                                    Else
                                        sSBLD.Append(ResourceStrings.GetString(1018766023))
                                        sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018772153))
                                        sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018766053))
                                    End If
                                Case TableTypes.DatabaseKind.SqlServer
                                    ' For record type 1018768712, SQL Server always passes all
                                    ' four coordinates to BuildConnectionString, with no
                                    ' start-equals-end check, unlike PostGis and Oracle.
                                    If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                        sSBLD.Append(ResourceStrings.GetString(1018772153))
                                        sSBLD.Append(BuildConnectionString(sItems(_columnMap.GetStartXIndex()), sItems(_columnMap.GetStartYIndex()), sItems(_columnMap.GetEndXIndex()), sItems(_columnMap.GetEndYIndex())))
                                    Else
                                        sSBLD.Append(ResourceStrings.GetString(1018765973))
                                        sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018772153))
                                        sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018766002))
                                    End If
                                Case TableTypes.DatabaseKind.Oracle
                                    ' Oracle applies the same text equality test as PostGis. Its
                                    ' two-point form joins all four values with commas, so start
                                    ' (5,7) and end (5,8) become "5,7,5,8".
                                    If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                        If sItems(_columnMap.GetStartXIndex()) = sItems(_columnMap.GetEndXIndex()) And sItems(_columnMap.GetStartYIndex()) = sItems(_columnMap.GetEndYIndex()) Then
                                            sSBLD.Append(ResourceStrings.GetString(1018765986))
                                            sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018772153))
                                            sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766083))
                                        Else
                                            sSBLD.Append(ResourceStrings.GetString(1018781413))
                                            sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                            sSBLD.Append(","c)
                                            sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                            sSBLD.Append(","c)
                                            sSBLD.Append(sItems(_columnMap.GetEndXIndex()))
                                            sSBLD.Append(","c)
                                            sSBLD.Append(sItems(_columnMap.GetEndYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766083))
                                        End If
                                    Else
                                        sSBLD.Append(ResourceStrings.GetString(1018765986))
                                        sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018772153))
                                        sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                        sSBLD.Append(ResourceStrings.GetString(1018766083))
                                    End If
                                Case Else
                                    Dialogs.ShowMessageBox(ResourceStrings.GetString(1018781251), MsgBoxStyle.Critical, _appTitle)
                            End Select
                        End If

                        ' This closing parenthesis ends the second part for this shape whether or
                        ' not the link or geometry pieces were added.
                        sSBLD.Append(")"c)

                    ElseIf sPart = ResourceStrings.GetString(1018760121) Then

                        Dim sbuf As String = String.Empty
                        Dim sFIELD As String = String.Empty

                        ' Only sFIELD is used in this shape. sbuf is passed for both of the other
                        ' output positions and is not read afterwards.
                        BuildColumnClauses(oAddProduct.Columns, sItems, oAddProduct.GetIdPosition(), oAddProduct.GetLinkIdPosition(), sbuf, sbuf, sFIELD)

                        sSBLD.Append(ResourceStrings.GetString(1018766088))
                        sSBLD.Append(sAddProduct)
                        sSBLD.Append(ResourceStrings.GetString(1018766138))

                        ' Here the source tag and _schemaName go into one formatted fragment,
                        ' because this shape writes name and value together rather than in two
                        ' separate parts.
                        If HasSourceTag Then
                            sSBLD.AppendFormat(ResourceStrings.GetString(1018781514), ResourceStrings.GetString(1018772440), _schemaName)
                        End If

                        sSBLD.Append(sFIELD)

                        ' The geometry rules match those above (text equality test, four
                        ' coordinates, Access and Legacy add nothing), but they use this shape's
                        ' own prefix resources. A change to one shape's geometry must be repeated
                        ' here.
                        If oAddProduct.GetPrimaryKey() <> String.Empty Then
                            If IsColumnFilled(sItems) Then
                                Select Case _databaseKind
                                    Case TableTypes.DatabaseKind.Access, TableTypes.DatabaseKind.SqlServerLegacy
                                    Case TableTypes.DatabaseKind.PostGis
                                        If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                            If sItems(_columnMap.GetStartXIndex()) = sItems(_columnMap.GetEndXIndex()) And sItems(_columnMap.GetStartYIndex()) = sItems(_columnMap.GetEndYIndex()) Then
                                                sSBLD.Append(ResourceStrings.GetString(1018766282))
                                                sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018772153))
                                                sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018766053))
                                            Else
                                                sSBLD.Append(ResourceStrings.GetString(1018781560))
                                                sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                                sSBLD.Append(" "c)
                                                sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                                sSBLD.Append(","c)
                                                sSBLD.Append(sItems(_columnMap.GetEndXIndex()))
                                                sSBLD.Append(" "c)
                                                sSBLD.Append(sItems(_columnMap.GetEndYIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018781428))
                                            End If
                                        Else
                                            sSBLD.Append(ResourceStrings.GetString(1018766282))
                                            sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018772153))
                                            sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766053))
                                        End If
                                    Case TableTypes.DatabaseKind.SqlServer
                                        If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                            sSBLD.Append(ResourceStrings.GetString(1018781450))
                                            sSBLD.Append(BuildConnectionString(sItems(_columnMap.GetStartXIndex()), sItems(_columnMap.GetStartYIndex()), sItems(_columnMap.GetEndXIndex()), sItems(_columnMap.GetEndYIndex())))
                                        Else
                                            sSBLD.Append(ResourceStrings.GetString(1018766225))
                                            sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018772153))
                                            sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766002))
                                        End If
                                    Case TableTypes.DatabaseKind.Oracle
                                        If sItems(0) = ResourceStrings.GetString(1018768712) Then
                                            If sItems(_columnMap.GetStartXIndex()) = sItems(_columnMap.GetEndXIndex()) And sItems(_columnMap.GetStartYIndex()) = sItems(_columnMap.GetEndYIndex()) Then
                                                sSBLD.Append(ResourceStrings.GetString(1018781496))
                                                sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018772153))
                                                sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018766083))
                                            Else
                                                sSBLD.Append(ResourceStrings.GetString(1018781572))
                                                sSBLD.Append(sItems(_columnMap.GetStartXIndex()))
                                                sSBLD.Append(","c)
                                                sSBLD.Append(sItems(_columnMap.GetStartYIndex()))
                                                sSBLD.Append(","c)
                                                sSBLD.Append(sItems(_columnMap.GetEndXIndex()))
                                                sSBLD.Append(","c)
                                                sSBLD.Append(sItems(_columnMap.GetEndYIndex()))
                                                sSBLD.Append(ResourceStrings.GetString(1018766083))
                                            End If
                                        Else
                                            sSBLD.Append(ResourceStrings.GetString(1018781496))
                                            sSBLD.Append(sItems(_columnMap.GetXIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018772153))
                                            sSBLD.Append(sItems(_columnMap.GetYIndex()))
                                            sSBLD.Append(ResourceStrings.GetString(1018766083))
                                        End If
                                    Case Else
                                        Dialogs.ShowMessageBox(ResourceStrings.GetString(1018781251), MsgBoxStyle.Critical, _appTitle)
                                End Select
                            Else
                                _itemCount += 1
                            End If
                        End If

                        ' After this fragment comes a condition list built from the table's
                        ' Parameters. It is identical to the one in the next shape, so both copies
                        ' have to change together.
                        sSBLD.Append(ResourceStrings.GetString(1018768413))

                        ' iParamPosition counts parameters actually written rather than loop
                        ' passes, so a skipped parameter never causes a leading separator. For
                        ' Parameters {"ID","X"} where X is not found, only "ID=value" is written.
                        Dim iParamPosition As Integer = 0
                        For Each prm As String In oAddProduct.Parameters

                            ' Parameter names are lower-cased before lookup, and -1 means the
                            ' table has no such column, so the parameter is left out.
                            Dim iColPos As Integer = IndexOfItem(oAddProduct, prm.ToLower)

                            If iColPos <> -1 Then

                                If iParamPosition > 0 Then
                                    sSBLD.Append(ResourceStrings.GetString(1018779664))
                                End If

                                sSBLD.Append(prm)
                                sSBLD.Append("="c)

                                ' Recognised columns are written quoted and escaped with the
                                ' shared Replace pair, while other columns go in as raw text from
                                ' the record. An empty raw value therefore leaves nothing after
                                ' the "=".
                                If oAddProduct.Columns(iColPos).GetIsRecognised() Then
                                    sSBLD.Append("'"c)
                                    sSBLD.Append(sItems(iColPos).Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                                    sSBLD.Append("'"c)
                                Else
                                    sSBLD.Append(sItems(iColPos))
                                End If

                                iParamPosition = iParamPosition + 1

                            End If

                        Next

                    ElseIf sPart = ResourceStrings.GetString(1018760097) Then

                        ' This shape writes only the prefix, the qualified table name and the same
                        ' parameter condition list. It needs no column clauses and no geometry.
                        sSBLD.Append(ResourceStrings.GetString(1018768399))
                        sSBLD.Append(sAddProduct)
                        sSBLD.Append(ResourceStrings.GetString(1018768413))

                        Dim iParamPosition As Integer = 0
                        For Each prm As String In oAddProduct.Parameters

                            Dim iColPos As Integer = IndexOfItem(oAddProduct, prm.ToLower)

                            If iColPos <> -1 Then

                                If iParamPosition > 0 Then
                                    sSBLD.Append(ResourceStrings.GetString(1018779664))
                                End If

                                sSBLD.Append(prm)
                                sSBLD.Append("="c)

                                If oAddProduct.Columns(iColPos).GetIsRecognised() Then
                                    sSBLD.Append("'"c)
                                    sSBLD.Append(sItems(iColPos).Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873)))
                                    sSBLD.Append("'"c)
                                Else
                                    sSBLD.Append(sItems(iColPos))
                                End If

                                iParamPosition = iParamPosition + 1

                            End If

                        Next

                    Else
                        ' An unknown operation reports the value at index PrimaryQuota and returns
                        ' empty, so sItems must be long enough for that index.
                        Dialogs.ShowMessageBox(ResourceStrings.GetString(1018768418) & sItems(PrimaryQuota), MsgBoxStyle.Critical, _appTitle)
                        BuildStatement = String.Empty
                        Exit Function
                    End If
                End If

                ' Message boxes shown for an unknown database kind do not stop this return, so a
                ' statement without its geometry fragment is still produced in that case.
                BuildStatement = sSBLD.ToString

            End If

        End If

    End Function

    ''' <summary>
    ''' Resolves a logical name in two steps. The first _filterItems pair whose name matches exactly
    ''' gives a table name, which is compared without case against each table in _tables, and the
    ''' first match is returned. For a pair ("A","Roads") the table named "ROADS" is found. The
    ''' result is Nothing when no pair matches, when the pair's value is empty, or when no table
    ''' matches.
    ''' </summary>
    Private Function FindTableByName(ByVal s As String) As TableDefinition

        Dim sIntegrator As String = String.Empty

        ' Pair names are compared case-sensitively, and only the first matching pair counts, so
        ' duplicate pairs after it are never used.
        For Each im As NameValuePair In _filterItems
            If im.GetName() = s Then
                sIntegrator = im.GetValue().ToLower
                Exit For
            End If
        Next
        If sIntegrator = String.Empty Then
            FindTableByName = Nothing
            Exit Function
        End If
        ' Table names are lower-cased on both sides, so a name that differs only by case from the
        ' mapped value still matches.
        For Each tbl As TableDefinition In _tables
            If tbl.GetName().ToLower = sIntegrator Then
                FindTableByName = tbl
                Exit Function
            End If
        Next
        FindTableByName = Nothing

    End Function

    ''' <summary>
    ''' Changes a bare name to the case each database kind expects, without adding a prefix or
    ''' brackets. Empty input returns empty before the kind check. Because VB compares Nothing equal
    ''' to String.Empty, Nothing also returns empty, and an unknown kind with empty input shows no
    ''' message.
    ''' </summary>
    Private Function ApplyNameCase(ByVal s As String) As String
        If s = String.Empty Then
            Return String.Empty
        End If
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Access
                ApplyNameCase = s.ToUpper
            Case TableTypes.DatabaseKind.PostGis
                ApplyNameCase = s.ToLower
            Case TableTypes.DatabaseKind.Oracle
                ' Oracle names longer than 30 characters are cut to their first 30 after
                ' upper-casing. Two names that share their first 30 characters therefore end up
                ' identical; a 35-character name keeps only characters 1 to 30.
                If s.Length > 30 Then
                    ApplyNameCase = Strings.Left(s.ToUpper, 30)
                Else
                    ApplyNameCase = s.ToUpper
                End If
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy
                ApplyNameCase = s.ToUpper
            Case Else
                Dialogs.ShowMessageBox(ResourceStrings.GetString(1018779676), MsgBoxStyle.Critical, _appTitle)
                ApplyNameCase = String.Empty
                Exit Function
        End Select
    End Function

    ''' <summary>
    ''' Works like ApplyNameCase, but under Access it wraps the upper-cased name in the 1018779871
    ''' and 1018780694 resources. There is no empty-input check, so Nothing reaches ToUpper or
    ''' ToLower directly.
    ''' </summary>
    Private Function FormatIdentifier(ByVal s As String) As String
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Access
                FormatIdentifier = ResourceStrings.GetString(1018779871) & s.ToUpper & ResourceStrings.GetString(1018780694)

            Case TableTypes.DatabaseKind.PostGis

                FormatIdentifier = s.ToLower
            Case TableTypes.DatabaseKind.Oracle
                ' The Oracle 30-character cut is the same as in ApplyNameCase, so identifiers from
                ' both functions agree for the same input.
                If s.Length > 30 Then
                    FormatIdentifier = Strings.Left(s.ToUpper, 30)
                Else
                    FormatIdentifier = s.ToUpper
                End If
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy
                FormatIdentifier = s.ToUpper

            Case Else
                Dialogs.ShowMessageBox(ResourceStrings.GetString(1018779847), MsgBoxStyle.Critical, _appTitle)
                FormatIdentifier = String.Empty
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Produces a table or view name in the form used in statements. Access wraps it the way
    ''' FormatIdentifier does. PostGis and SQL Server fill the 1018779777 format with _databaseName2
    ''' and the name. Oracle uses the bare name with the 30-character cut.
    ''' </summary>
    Private Function FormatQualifiedName(ByVal s As String) As String
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.Access
                FormatQualifiedName = ResourceStrings.GetString(1018779871) & s.ToUpper & ResourceStrings.GetString(1018780694)
            Case TableTypes.DatabaseKind.PostGis
                ' Only PostGis returns empty for a blank name; the callers that test the formatted
                ' result for emptiness rely on this.
                If String.IsNullOrWhiteSpace(s) Then
                    Return String.Empty
                End If
                ' ToLower is applied to the whole formatted string, so _databaseName2 is
                ' lower-cased as well as the table name.
                FormatQualifiedName = String.Format(ResourceStrings.GetString(1018779777), _databaseName2, s).ToLower
            Case TableTypes.DatabaseKind.Oracle
                ' Oracle ignores _databaseName2, so its names stay unqualified.
                If s.Length > 30 Then
                    FormatQualifiedName = Strings.Left(s.ToUpper, 30)
                Else
                    FormatQualifiedName = s.ToUpper
                End If
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy
                ' SQL Server uses the same format as PostGis but upper-cases the whole result,
                ' database name included.
                FormatQualifiedName = String.Format(ResourceStrings.GetString(1018779777), _databaseName2, s).ToUpper
            Case Else
                Dialogs.ShowMessageBox(ResourceStrings.GetString(1018779827), MsgBoxStyle.Critical, _appTitle)
                FormatQualifiedName = String.Empty
                Exit Function
        End Select
    End Function

    ''' <summary>
    ''' Builds a name in the same way as FormatQualifiedName but with the 1018779981 format. Access
    ''' returns the plain upper-cased name with no wrapper, and PostGis has no blank-name check.
    ''' </summary>
    Private Function FormatOwnedName(ByVal s As String) As String
        Select Case _databaseKind

            Case TableTypes.DatabaseKind.Access
                FormatOwnedName = s.ToUpper

            Case TableTypes.DatabaseKind.PostGis
                ' As in FormatQualifiedName, the case change applies to the complete formatted
                ' text, including _databaseName2.
                FormatOwnedName = String.Format(ResourceStrings.GetString(1018779981), _databaseName2, s).ToLower

            Case TableTypes.DatabaseKind.Oracle
                If s.Length > 30 Then
                    FormatOwnedName = Strings.Left(s.ToUpper, 30)
                Else
                    FormatOwnedName = s.ToUpper
                End If
            Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.SqlServerLegacy
                FormatOwnedName = String.Format(ResourceStrings.GetString(1018779981), _databaseName2, s).ToUpper
            Case Else
                Dialogs.ShowMessageBox(ResourceStrings.GetString(1018780031), MsgBoxStyle.Critical, _appTitle)
                FormatOwnedName = String.Empty
                Exit Function
        End Select
    End Function

End Class
