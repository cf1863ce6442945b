Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one description string for each row returned by the select text from
    ''' BuildConnectionString. Each description is written back to tableName in its own SQL
    ''' statement, assembled from resource-string fragments, the qualified table name, the
    ''' description and the row's key value. Rows are read over the form's shared provider
    ''' connection, and writes go through a second connection opened from _connectionString,
    ''' optionally grouped into transactions of batchSize rows. Returns False when the select or a
    ''' write fails; otherwise commits the last batch, closes everything and returns True.
    ''' </summary>
    Private Function UpdateAddressDescriptions(ByVal tableName As String) As Boolean

        Dim progressStep As Integer
        Dim description As System.Text.StringBuilder
        ' Declared as Object so that the row loop below can drive OleDb, Npgsql, SqlClient and
        ' Oracle objects through late binding with a single code path; each provider branch of the
        ' Select Case assigns its own concrete types.
        Dim connection As Object
        Dim transaction As Object
        Dim batchSize As Integer
        Dim command As Object
        Dim sql As System.Text.StringBuilder
        Dim descriptionText As String
        Dim serialLength As Integer
        Dim progressCount As Integer
        Dim selectSql As String
        Dim reader As Object
        Dim pendingRows As Integer
        Dim fullText As String
        ' The bar has 200 steps, so one step is taken per progressStep written rows, and CountRows
        ' runs its own count query first. Example: 50,000 rows gives 250 rows per step. For 100
        ' rows, CInt(0.5) rounds to 0, Math.Max raises it to 1, and the bar stops at 100 of 200.
        progressStep = Math.Max(1, CInt(CountRows(tableName) / 200))
        Dim postgresCommand As Npgsql.NpgsqlCommand
        Dim serverCommand As SqlClient.SqlCommand
        Dim oraCommand As Oracle.ManagedDataAccess.Client.OracleCommand

        progressCount = 0

        ' The range 0 to 200 matches the divisor used for progressStep above.
        GetProgressBar().Minimum = 0
        GetProgressBar().Maximum = 200
        GetProgressBar().Value = 0
        GetProgressBar().Visible = True
        GetProgressLabel().Text = ResourceStrings.GetString(1018775839)
        GetProgressLabel().Visible = True

        ' The prefix is passed through ApplyNameCase and stored back on the field, so the
        ' statements built below and any later reader of the field see the converted value.
        Me._connectionPrefix = ApplyNameCase(Me._connectionPrefix)
        ' batchSize stays 0 for Access, so no transaction is opened there and each statement
        ' stands on its own.
        batchSize = 0

        ' The text returned here is executed as the select query below; it is not used to open a
        ' connection.
        selectSql = BuildConnectionString(tableName)
        connection = Nothing
        command = Nothing
        transaction = Nothing
        reader = Nothing
        pendingRows = 0

        Select Case _databaseKind
            Case TableTypes.DatabaseKind.access
                If Not OpenOleDbConnection() Then
                    UpdateAddressDescriptions = False
                    Exit Function
                End If
                Try
                    ' CommandTimeout 0 removes the time limit, which a read over the whole table
                    ' can need.
                    reader = New OleDb.OleDbCommand(selectSql, _oleDbConnection) With {.CommandTimeout = 0}.ExecuteReader
                Catch ex As System.Exception
                    Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Critical, _appTitle)
                    UpdateAddressDescriptions = False
                    Exit Function
                End Try
                ' The writes get their own connection because the shared connection stays occupied
                ' by the open reader for the whole loop.
                connection = New OleDb.OleDbConnection(_connectionString)
                connection.Open()
                command = New OleDb.OleDbCommand With {
                    .Connection = connection
                }
            Case TableTypes.DatabaseKind.postgre
                ' PendingCount sets the rows per commit. A negative value falls back to 10,000,
                ' zero means no transaction, and a positive value is used as is.
                batchSize = Me.PendingCount
                If batchSize < 0 Then
                    batchSize = 10000
                End If
                ' The shared connection may already be open from CountRows, so it is opened only
                ' when it is not.
                If Me._postgresConnection.State <> ConnectionState.Open Then
                    Me._postgresConnection.Open()
                End If
                postgresCommand = New Npgsql.NpgsqlCommand(selectSql, Me._postgresConnection) With {.CommandTimeout = 0}
                Try
                    reader = postgresCommand.ExecuteReader(CommandBehavior.Default)
                Catch ex As System.Exception
                    Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
                    UpdateAddressDescriptions = False
                    Exit Function
                End Try

                connection = New Npgsql.NpgsqlConnection(_connectionString)
                connection.Open()
                If batchSize > 0 Then
                    ' With batchSize 0, transaction stays Nothing and the commit steps later in
                    ' the method are skipped.
                    transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                End If
                command = New Npgsql.NpgsqlCommand With {
                    .Connection = connection
                }
            Case TableTypes.DatabaseKind.mssql, TableTypes.DatabaseKind.pdsmssql
                batchSize = Me.PendingCount
                If batchSize < 0 Then
                    batchSize = 10000
                End If
                If Me._sqlConnection.State <> ConnectionState.Open Then
                    Me._sqlConnection.Open()
                End If

                connection = New SqlClient.SqlConnection(_connectionString)
                connection.Open()
                command = New System.Data.SqlClient.SqlCommand
                ' This branch tests <> 0 where the others test > 0; after the negative fallback
                ' above, both tests mean the same thing.
                If batchSize <> 0 Then
                    transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    command.Transaction = transaction
                End If
                command.Connection = connection
                ' Unlike the other providers, this branch opens the write connection and
                ' transaction before running the select. A failing select therefore rolls back and
                ' closes that connection before returning.
                serverCommand = New SqlClient.SqlCommand(selectSql, Me._sqlConnection) With {.CommandTimeout = 0}
                Try
                    reader = serverCommand.ExecuteReader
                Catch ex As System.Exception
                    Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
                    If transaction IsNot Nothing Then
                        transaction.Rollback()
                    End If
                    connection.Close()
                    Return False
                End Try
            Case TableTypes.DatabaseKind.oracle
                batchSize = Me.PendingCount
                If batchSize < 0 Then
                    batchSize = 10000
                End If
                If Me._oracleConnection.State <> ConnectionState.Open Then
                    Me._oracleConnection.Open()
                End If

                oraCommand = New Oracle.ManagedDataAccess.Client.OracleCommand(selectSql, Me._oracleConnection) With {.CommandTimeout = 0}
                Try
                    reader = oraCommand.ExecuteReader
                Catch ex As System.Exception
                    Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Information, _appTitle)
                    UpdateAddressDescriptions = False
                    Exit Function
                End Try

                connection = New Oracle.ManagedDataAccess.Client.OracleConnection(_connectionString)
                connection.Open()
                If batchSize > 0 Then
                    transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                End If
                ' The command is bound to the transaction when it is created; when batchSize is 0
                ' it is bound to Nothing.
                command = New Oracle.ManagedDataAccess.Client.OracleCommand With {
                    .Transaction = transaction,
                    .Connection = connection
                }
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018775998), MsgBoxStyle.Critical, _appTitle)
        End Select

        ' Each row is turned into a description and written at once. RunState is checked at the
        ' top of every pass, so switching it to infoassist stops the loop early while still
        ' reaching the commit and close steps after it.
        Do While reader.Read
            If RunState = TableTypes.ExportMode.infoassist Then
                Exit Do
            End If

            ' The key is read as text and placed at the very end of the statement built below.
            Dim keyValue As String = reader.Item(ResourceStrings.GetString(1018776858)).ToString()

            ' Parts are appended in a fixed order: organisation, SAON number range, SAON text,
            ' PAON text, PAON number range, street, locality, town, then serial number. Any column
            ' holding DBNull is skipped.
            description = New System.Text.StringBuilder()
            If Not IsDBNull(reader.Item(_columnMap.OrganisationColumn())) Then
                description.Append(reader.Item(_columnMap.OrganisationColumn()))
                description.Append(ResourceStrings.GetString(1018772153))
            End If
            If Not IsDBNull(reader.Item(_columnMap.SaonStartNumberColumn())) Then
                description.Append(reader.Item(_columnMap.SaonStartNumberColumn()).ToString)
            End If
            If Not IsDBNull(reader.Item(_columnMap.SaonStartSuffixColumn())) Then
                description.Append(reader.Item(_columnMap.SaonStartSuffixColumn()))
            End If
            ' After a SAON start part, a space closes the token when both end parts are null;
            ' otherwise a hyphen joins start and end. Example: start 1, suffix A, end 3 gives
            ' "1A-3 ", and start 1 alone gives "1 ".
            If Not IsDBNull(reader.Item(_columnMap.SaonStartNumberColumn())) Or Not IsDBNull(reader.Item(_columnMap.SaonStartSuffixColumn())) Then
                If IsDBNull(reader.Item(_columnMap.SaonEndNumberColumn())) And IsDBNull(reader.Item(_columnMap.SaonEndSuffixColumn())) Then
                    description.Append(" "c)
                Else
                    description.Append("-"c)
                End If
            End If
            If Not IsDBNull(reader.Item(_columnMap.SaonEndNumberColumn())) Then
                description.Append(reader.Item(_columnMap.SaonEndNumberColumn()).ToString)
            End If
            If Not IsDBNull(reader.Item(_columnMap.SaonEndSuffixColumn())) Then
                description.Append(reader.Item(_columnMap.SaonEndSuffixColumn()))
            End If
            ' The space after a SAON end part keeps the range apart from the SAON text that
            ' follows.
            If Not IsDBNull(reader.Item(_columnMap.SaonEndNumberColumn())) Or Not IsDBNull(reader.Item(_columnMap.SaonEndSuffixColumn())) Then
                description.Append(" "c)
            End If
            If Not IsDBNull(reader.Item(_columnMap.SaonTextColumn())) Then
                description.Append(reader.Item(_columnMap.SaonTextColumn()))
                description.Append(ResourceStrings.GetString(1018772153))
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonTextColumn())) Then
                description.Append(reader.Item(_columnMap.PaonTextColumn()))
                description.Append(ResourceStrings.GetString(1018772153))
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonStartNumberColumn())) Then
                description.Append(reader.Item(_columnMap.PaonStartNumberColumn()).ToString)
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonStartSuffixColumn())) Then
                description.Append(reader.Item(_columnMap.PaonStartSuffixColumn()))
            End If
            ' The same range rule is applied to the PAON numbers, with the test written the other
            ' way round: any end part gives a hyphen, none gives a space. Example: start 12, end
            ' 14 gives "12-14 ".
            If Not IsDBNull(reader.Item(_columnMap.PaonStartNumberColumn())) Or Not IsDBNull(reader.Item(_columnMap.PaonStartSuffixColumn())) Then
                If Not IsDBNull(reader.Item(_columnMap.PaonEndNumberColumn())) Or Not IsDBNull(reader.Item(_columnMap.PaonEndSuffixColumn())) Then
                    description.Append("-"c) 'paon start to end
                Else
                    description.Append(" "c)
                End If
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonEndNumberColumn())) Then
                description.Append(reader.Item(_columnMap.PaonEndNumberColumn()).ToString)
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonEndSuffixColumn())) Then
                description.Append(reader.Item(_columnMap.PaonEndSuffixColumn()))
            End If
            If Not IsDBNull(reader.Item(_columnMap.PaonEndNumberColumn())) Or Not IsDBNull(reader.Item(_columnMap.PaonEndSuffixColumn())) Then
                description.Append(" "c)
            End If
            ' The street and locality column names go through ApplyNameCase before lookup, while
            ' the other mapped columns are used exactly as _columnMap returns them.
            If Not IsDBNull(reader.Item(ApplyNameCase(_columnMap.StreetColumn()))) Then
                description.Append(reader.Item(ApplyNameCase(_columnMap.StreetColumn())))
                description.Append(ResourceStrings.GetString(1018772153))
            End If
            If Not IsDBNull(reader.Item(ApplyNameCase(_columnMap.LocalityColumn()))) Then
                description.Append(reader.Item(ApplyNameCase(_columnMap.LocalityColumn())))
                description.Append(ResourceStrings.GetString(1018772153))
            End If

            If Not IsDBNull(reader.Item(_columnMap.TownColumn())) Then
                description.Append(reader.Item(_columnMap.TownColumn()))
                description.Append(ResourceStrings.GetString(1018772153))
            End If

            serialLength = 0
            ' serialLength records the serial number's length so that truncation below can keep it
            ' whole at the end of the text.
            If Not IsDBNull(reader.Item(_columnMap.SerialNumberColumn())) Then
                description.Append(reader.Item(_columnMap.SerialNumberColumn()))
                serialLength = reader.Item(_columnMap.SerialNumberColumn()).ToString.Length
            End If

            ' A row whose parts are all null leaves the builder empty and is skipped. No statement
            ' is sent, and the row counts toward neither the batch nor the progress step.
            If description.Length > 0 Then

                pendingRows += 1

                progressCount += 1

                sql = New System.Text.StringBuilder(ResourceStrings.GetString(1018766088))
                sql.Append(FormatQualifiedName(tableName))
                sql.Append(ResourceStrings.GetString(1018766138))
                ' Always true here, since the enclosing test already required a non-empty builder.
                If description.Length > 0 Then
                    ' Trim removes leading and trailing whitespace left by the part separators
                    ' before the length test.
                    descriptionText = description.ToString.Trim
                    ' Two resource-defined substitutions are applied to the text before it is
                    ' placed between quotes in the statement.
                    descriptionText = descriptionText.Replace(ResourceStrings.GetString(1018765833), ResourceStrings.GetString(1018765873))
                    descriptionText = descriptionText.Replace(ResourceStrings.GetString(1018768819), ResourceStrings.GetString(1018768824))

                    ' Texts over 255 characters are cut. Without a serial number, TruncateText
                    ' shortens the whole text. With one, the first 252 minus serialLength
                    ' characters are kept, a resource-defined marker is added, then the last
                    ' serialLength characters, which hold the serial number because it was
                    ' appended last. Example: serial "12345" keeps characters 0 to 246, then the
                    ' marker, then "12345".
                    If descriptionText.Length > 255 Then
                        fullText = descriptionText
                        If serialLength = 0 Then
                            'Length of desc might exceed the char limit but the serial no won't (follow the desc)
                            descriptionText = TruncateText(fullText, 255)
                        Else
                            'If serial no then preserve it and truncate sooner
                            descriptionText = fullText.Substring(0, 252 - serialLength) & ResourceStrings.GetString(1018768115) & fullText.Substring(fullText.Length - serialLength, serialLength)
                        End If
                    End If
                    ' The assignment is built from _connectionPrefix, a resource fragment and the
                    ' description, and is closed by a single quote.
                    sql.Append(Me._connectionPrefix)
                    sql.Append(ResourceStrings.GetString(1018776174))
                    sql.Append(descriptionText)
                    sql.Append("'"c)
                    ' For PostgreSQL, a second fragment carrying _connectionPrefix and the same
                    ' description text is appended.
                    If _databaseKind = TableTypes.DatabaseKind.postgre Then
                        sql.Append(ResourceStrings.GetString(1018772153))
                        sql.Append(Me._connectionPrefix)
                        sql.Append(ResourceStrings.GetString(1018776087))

                        sql.Append(descriptionText)
                        sql.Append(ResourceStrings.GetString(1018766041))
                    End If
                End If
                ' A resource fragment and the row key finish the statement.
                sql.Append(ResourceStrings.GetString(1018776113))
                sql.Append(keyValue)
                command.CommandText = sql.ToString
                Try
                    command.ExecuteNonQuery()
                    ' pendingRows counts statements since the last commit. When it reaches
                    ' batchSize, the transaction is committed, a new one is started on the same
                    ' connection, and the command is rebound to it. Example: batchSize 10,000
                    ' commits after rows 10,000, 20,000 and so on, and the remainder is committed
                    ' after the loop.
                    If batchSize > 0 Then
                        If pendingRows = batchSize Then
                            transaction.Commit()
                            transaction.Dispose()

                            transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                            command.Transaction = transaction
                            command.Connection = connection
                            pendingRows = 0
                        End If
                    End If
                Catch ex As System.Exception
                    ' The first failed statement is only logged. The open batch is rolled back,
                    ' while batches already committed stay. The reader and both connections are
                    ' then closed, and no further rows are processed.
                    Dialogs.Log.Write(ex.Message)
                    If batchSize > 0 Then
                        transaction.Rollback()
                    End If
                    reader.Close()
                    connection.Close()
                    Select Case _databaseKind
                        Case TableTypes.DatabaseKind.access
                            Me._oleDbConnection.Close()
                        Case TableTypes.DatabaseKind.postgre
                            Me._postgresConnection.Close()
                        Case TableTypes.DatabaseKind.mssql, TableTypes.DatabaseKind.pdsmssql
                            Me._sqlConnection.Close()
                        Case TableTypes.DatabaseKind.oracle
                            Me._oracleConnection.Close()
                    End Select
                    ' The progress controls are hidden here as well, so the form does not keep
                    ' showing a stalled bar after the failure.
                    GetProgressBar().Visible = False
                    GetProgressLabel().Visible = False
                    Return False
                End Try
                ' progressCount counts written rows since the last step. The bar value is capped
                ' at its maximum, and DoEvents lets the form repaint and handle input during the
                ' long loop.
                If progressCount = progressStep Then
                    If GetProgressBar().Value < GetProgressBar().Maximum Then
                        GetProgressBar().Value += 1
                    End If
                    GetProgressBar().Invalidate()
                    System.Windows.Forms.Application.DoEvents()

                    progressCount = 0
                End If
            End If
        Loop

        ' After the loop ends or RunState stops it, the last partial batch is committed, and both
        ' the write connection and the shared reader connection are closed; Access has no
        ' transaction to commit.
        reader.Close()
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.access
                connection.Close()

                Me._oleDbConnection.Close()
            Case TableTypes.DatabaseKind.postgre
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If
                connection.Close()

                Me._postgresConnection.Close()
            Case TableTypes.DatabaseKind.mssql, TableTypes.DatabaseKind.pdsmssql
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If
                connection.Close()

                Me._sqlConnection.Close()
            Case TableTypes.DatabaseKind.oracle
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If
                connection.Close()

                Me._oracleConnection.Close()
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018775998), MsgBoxStyle.Critical, _appTitle)
        End Select

        GetProgressBar().Visible = False
        GetProgressLabel().Visible = False

        Return True
    End Function

    ''' <summary>
    ''' Builds a summary text from a configuration setting, the license tier and the database kind.
    ''' Sets the edition label from the tier, and sets page six's text and Next state from
    ''' connected.
    ''' </summary>
    Private Sub ShowConnectionSummary(ByVal connected As Boolean)

        Dim summary As New System.Text.StringBuilder(ResourceStrings.GetString(1018776415))
        ' The same resource string is passed as the second argument to GetValue and is also the
        ' value the result is compared against.
        If Me.ConfigStore.GetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760778)) = ResourceStrings.GetString(1018760778) Then
            summary.Append(ResourceStrings.GetString(1018776399))
        Else
            summary.Append(ResourceStrings.GetString(1018776423))
        End If

        ' Each tier shares its summary text and edition label with its _v2 counterpart; any other
        ' tier leaves the label unchanged and adds no tier text.
        Select Case _licenseTier
            Case TableTypes.TableType.standard, TableTypes.TableType.standard_v2
                summary.Append(ResourceStrings.GetString(1018776348))
                GetEditionLabel().Text = ResourceStrings.GetString(1018776370)
            Case TableTypes.TableType.plus, TableTypes.TableType.plus_v2
                summary.Append(ResourceStrings.GetString(1018776515))
                GetEditionLabel().Text = ResourceStrings.GetString(1018776570)
            Case TableTypes.TableType.premium, TableTypes.TableType.premium_v2
                summary.Append(ResourceStrings.GetString(1018776460))
                GetEditionLabel().Text = ResourceStrings.GetString(1018776490)

        End Select
        summary.Append(ResourceStrings.GetString(1018786915))
        ' pdsmssql gets its own text here, although elsewhere in this class it shares the mssql
        ' code paths.
        Select Case _databaseKind
            Case TableTypes.DatabaseKind.access
                summary.Append(ResourceStrings.GetString(1018786833))
            Case TableTypes.DatabaseKind.postgre
                summary.Append(ResourceStrings.GetString(1018763214))
            Case TableTypes.DatabaseKind.mssql
                summary.Append(ResourceStrings.GetString(1018763256))
            Case TableTypes.DatabaseKind.oracle
                summary.Append(ResourceStrings.GetString(1018763229))
            Case TableTypes.DatabaseKind.pdsmssql
                summary.Append(ResourceStrings.GetString(1018763173))
            Case Else
                summary.Append(ResourceStrings.GetString(1018786818))
        End Select

        ' When not connected, everything built so far is discarded for a single message, and page
        ' six stops the user moving forward.
        If connected Then
            GetPageSix().Text = ResourceStrings.GetString(1018764081)
            GetPageSix().AllowNext = True
        Else
            summary.Clear()
            summary.Append(ResourceStrings.GetString(1018786827))
            GetPageSix().Text = ResourceStrings.GetString(1018786858)
            GetPageSix().HelpText = ResourceStrings.GetString(1018768824)
            GetPageSix().AllowNext = False
        End If
    End Sub

    ''' <summary>
    ''' Runs a count query built from a resource prefix and the qualified table name, and returns
    ''' the first column of the first row. Opens the provider's shared connection if needed and
    ''' leaves it open, so UpdateAddressDescriptions can run its select on it next. Returns 0 when
    ''' Access cannot be opened or the database kind is not handled.
    ''' </summary>
    Private Function CountRows(ByVal tableName As String) As Integer
        Dim query As String = ResourceStrings.GetString(1018787036) & FormatQualifiedName(tableName)
        Dim count As Integer

        Select Case _databaseKind
            Case TableTypes.DatabaseKind.access
                If Not OpenOleDbConnection() Then
                    Return 0
                End If

                Dim accessCommand As New OleDb.OleDbCommand(query, Me._oleDbConnection) With {.CommandTimeout = 0}
                Dim accessReader As OleDb.OleDbDataReader = accessCommand.ExecuteReader
                With accessReader
                    .Read()
                    ' The value from .Item(0) is converted implicitly to Integer, whichever
                    ' numeric type the provider returns.
                    count = .Item(0)
                    .Close()
                End With
                With accessCommand
                    .Dispose()
                End With
            Case TableTypes.DatabaseKind.postgre
                If Me._postgresConnection.State <> ConnectionState.Open Then
                    Me._postgresConnection.Open()
                End If

                Dim postgresCommand As New Npgsql.NpgsqlCommand(query, Me._postgresConnection) With {.CommandTimeout = 0}
                Dim postgresReader As Npgsql.NpgsqlDataReader = postgresCommand.ExecuteReader(CommandBehavior.Default)
                With postgresReader
                    .Read()
                    count = .Item(0)
                    .Close()
                End With
                With postgresCommand
                    .Dispose()
                End With
            ' pdsmssql shares the SQL Server path here, as it does in UpdateAddressDescriptions.
            Case TableTypes.DatabaseKind.mssql, TableTypes.DatabaseKind.pdsmssql
                If Me._sqlConnection.State <> ConnectionState.Open Then
                    Me._sqlConnection.Open()
                End If

                Dim serverCommand As New SqlClient.SqlCommand(query, _sqlConnection) With {.CommandTimeout = 0}
                Dim serverReader As SqlClient.SqlDataReader = serverCommand.ExecuteReader
                With serverReader
                    .Read()
                    count = .Item(0)
                    .Close()
                End With
                With serverCommand
                    .Dispose()
                End With
            Case TableTypes.DatabaseKind.oracle
                If Me._oracleConnection.State <> ConnectionState.Open Then
                    Me._oracleConnection.Open()
                End If

                Dim oraCommand As New Oracle.ManagedDataAccess.Client.OracleCommand(query, Me._oracleConnection) With {.CommandTimeout = 0}
                Dim oraReader As Oracle.ManagedDataAccess.Client.OracleDataReader = oraCommand.ExecuteReader
                With oraReader
                    .Read()
                    count = .Item(0)
                    .Close()
                End With
                With oraCommand
                    .Dispose()
                End With
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018787065), MsgBoxStyle.Critical, _appTitle)
                Return 0
        End Select
        Return count
    End Function

End Class
