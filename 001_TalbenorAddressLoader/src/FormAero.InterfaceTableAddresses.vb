Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Imports AeroWizard
Imports System.Linq
Imports Talbenor.AddressLoader.Enums
Imports Ionic.Zip
Imports System.IO
Imports Microsoft.SqlServer.Types
Partial Public Class FormAero
    Inherits System.Windows.Forms.Form


    'the sql statements for DL records are built in a dedicated function
    Private Function populateInterfaceTableAddressFields(ByVal tableName As String) As Boolean
        ' Rows per progress step. The bar has 200 steps, so 1,000,000 rows gives 5000 rows per
        ' step. CInt rounds to the nearest whole number with ties to even, so 250 rows gives 1 row
        ' per step; 100 rows or fewer would give 0, so a step is at least 1 row. Keep the divisor equal
        ' to ProgressBar1.Maximum.
        Dim rowsPerStep As Integer = Math.Max(1, CInt(countRecords(tableName) / 200))


        Dim rowsInStep As Integer = 0
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 200
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        LabelProgress.Text = "Concatenating addresses"
        LabelProgress.Visible = True

        'format the column name for the database (PostGIS folds it to lower case)
        _lpiAddressColumn = dbFormatObjectName(_lpiAddressColumn)
        'toggle the transaction commit based depending on the database used
        Dim batchSize As Integer = 0
        ' The reader is expected to return "pk" and every address field read in the loop below.
        Dim strSQL As String = buildGetInterfaceAddressFieldsSql(tableName)

        'declare generic objects for this routine
        Dim updateConnection As Object = Nothing
        Dim updateCommand As Object = Nothing
        Dim transaction As Object = Nothing
        Dim sourceReader As Object = Nothing
        Dim rowsInBatch As Integer = 0

        Select Case _DatabaseType
            Case Enums.databaseType.Access

                'open the access database
                If openAccessConnection() = False Then Return False

                Try
                    Dim sourceCommand As New OleDb.OleDbCommand(strSQL, _oledbConnection)
                    ' A timeout of 0 makes the command wait without limit, which a select over the
                    ' whole table may need.
                    sourceCommand.CommandTimeout = 0
                    sourceReader = sourceCommand.ExecuteReader
                Catch exOleDb As Exception
                    myMsgBox(exOleDb.Message, MsgBoxStyle.Critical, _appName)
                    Return False
                End Try

                updateConnection = New System.Data.OleDb.OleDbConnection(_connectionString)
                updateConnection.open()
                updateCommand = New System.Data.OleDb.OleDbCommand
                updateCommand.Connection = updateConnection
            Case Enums.databaseType.Postgis

                'get the value that dictates when to commit the transaction
                batchSize = _transactionSize
                ' A negative size means the default of 10000. Zero means no transaction is begun,
                ' so each update stands on its own. Access never sets batchSize, so it always runs
                ' without a transaction.
                If batchSize < 0 Then
                    batchSize = 10000
                End If

                'open the postgis connection
                If _postgisConnection.State <> ConnectionState.Open Then
                    _postgisConnection.Open()
                End If

                Dim cmd As New Npgsql.NpgsqlCommand(strSQL, _postgisConnection)
                cmd.CommandTimeout = 0
                Try
                    sourceReader = cmd.ExecuteReader
                Catch exconvert As Exception
                    myMsgBox(exconvert.Message, MsgBoxStyle.Information, _appName)
                    Return False
                End Try

                'use a separate connection to process update statements. this avoids the 
                'issue where a connection cannot be used for more than one purpose
                updateConnection = New Npgsql.NpgsqlConnection(_connectionString)
                updateConnection.Open()
                If batchSize > 0 Then
                    transaction = updateConnection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                End If
                updateCommand = New Npgsql.NpgsqlCommand
                updateCommand.Connection = updateConnection

            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                'get the value that dictates when to commit the transaction
                batchSize = _transactionSize
                If batchSize < 0 Then
                    batchSize = 10000
                End If

                If _sqlConnection.State <> ConnectionState.Open Then
                    _sqlConnection.Open()
                End If

                'use a separate connection to process update statements. this avoids the 
                'issue where a connection cannot be used for more than one purpose
                updateConnection = New System.Data.SqlClient.SqlConnection(_connectionString)
                updateConnection.open()
                updateCommand = New System.Data.SqlClient.SqlCommand
                ' batchSize cannot be negative here, so <> 0 is the same test as the > 0 used for
                ' the other databases.
                If batchSize <> 0 Then
                    transaction = updateConnection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    ' SqlClient requires a command on a connection with a pending local
                    ' transaction to carry that transaction.
                    updateCommand.transaction = transaction
                End If
                updateCommand.connection = updateConnection


                Dim cmd As New System.Data.SqlClient.SqlCommand(strSQL, _sqlConnection)
                cmd.CommandTimeout = 0
                Try
                    sourceReader = cmd.ExecuteReader
                Catch exSQL As Exception
                    myMsgBox(exSQL.Message, MsgBoxStyle.Information, _appName)
                    ' Closing the update connection also rolls back its transaction.
                    updateConnection.Close()
                    Return False
                End Try
            Case Enums.databaseType.Oracle
                'get the value that dictates when to commit the transaction
                batchSize = _transactionSize
                If batchSize < 0 Then
                    batchSize = 10000
                End If
                If _oracleConnection.State <> ConnectionState.Open Then
                    _oracleConnection.Open()
                End If

                'use a separate connection to process update statements. this avoids the 
                'issue where a connection cannot be used for more than one purpose
                Dim cmd As New Oracle.ManagedDataAccess.Client.OracleCommand(strSQL, _oracleConnection)
                cmd.CommandTimeout = 0
                Try
                    sourceReader = cmd.ExecuteReader
                Catch exora As Exception
                    myMsgBox(exora.Message, MsgBoxStyle.Information, _appName)
                    Return False
                End Try

                updateConnection = New Oracle.ManagedDataAccess.Client.OracleConnection(_connectionString)
                updateConnection.open()
                If batchSize > 0 Then
                    transaction = updateConnection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                End If
                updateCommand = New Oracle.ManagedDataAccess.Client.OracleCommand
                updateCommand.transaction = transaction
                updateCommand.Connection = updateConnection
            Case Else
                myMsgBox("Database support not implemented in populateInterfaceTableAddressFields()", MsgBoxStyle.Critical, _appName)
        End Select

        While sourceReader.Read
            ' Cancelling only leaves the loop. The code after it still commits the open
            ' transaction, so rows already updated are kept.
            If _loadStatus = Enums.loadStatus.cancelled Then Exit While
            ' The select must return the key under the name "pk". It is read here and bound again
            ' for the WHERE clause.
            Dim primaryKey As String = sourceReader.Item("pk").ToString
            Dim addressText As New StringBuilder
            ' The address is built in a fixed order. From PAO start 12, PAO end 14, a street, a
            ' town and a postcode, this gives "12-14 HIGH STREET, SOMETOWN, AB1 2CD". Each text
            ' part is followed by ", " and each number range by a space.
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Organisation)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Organisation))
                addressText.Append(", ")
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Number)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Number).ToString)
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Suffix)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Suffix))
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Number)) = False Or IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Start_Suffix)) = False Then
                If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Number)) = True And IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Suffix)) = True Then
                    addressText.Append(" ")
                Else
                    addressText.Append("-")
                End If
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Number)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Number).ToString)
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Suffix)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Suffix))
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Number)) = False Or IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_End_Suffix)) = False Then
                addressText.Append(" ")
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Text)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Sao_Text))
                addressText.Append(", ")
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Text)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Text))
                addressText.Append(", ")
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Number)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Number).ToString)
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Suffix)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Suffix))
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Number)) = False Or IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_Start_Suffix)) = False Then
                ' After a start number or suffix, a hyphen is added when an end number or suffix
                ' follows, otherwise a space. The secondary part's test above does the same with
                ' the condition inverted.
                If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Number)) = False Or IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Suffix)) = False Then
                    addressText.Append("-")
                Else
                    addressText.Append(" ")
                End If
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Number)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Number).ToString)
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Suffix)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Suffix))
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Number)) = False Or IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Pao_End_Suffix)) = False Then
                addressText.Append(" ")
            End If
            If IsDBNull(sourceReader.Item(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Descriptor))) = False Then
                addressText.Append(sourceReader.Item(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Descriptor)))
                addressText.Append(", ")
            End If
            If IsDBNull(sourceReader.Item(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Locality))) = False Then
                addressText.Append(sourceReader.Item(dbFormatObjectName(_addressBaseColumnNo.if_lpi_Street_Locality)))
                addressText.Append(", ")
            End If
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Street_Town)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Street_Town))
                addressText.Append(", ")
            End If

            'Check the length of the postcode
            Dim postcodeLength As Integer = 0
            ' The postcode is appended last, with no trailing separator. Its length is kept so
            ' truncation can preserve it.
            If IsDBNull(sourceReader.Item(_addressBaseColumnNo.if_lpi_Blpu_Postcode)) = False Then
                addressText.Append(sourceReader.Item(_addressBaseColumnNo.if_lpi_Blpu_Postcode))
                postcodeLength = sourceReader.Item(_addressBaseColumnNo.if_lpi_Blpu_Postcode).ToString.Length
            End If

            ' A row whose address fields are all null is skipped. It counts toward neither the
            ' batch nor the progress step.
            If addressText.Length > 0 Then
                rowsInBatch += 1
                rowsInStep += 1
                Dim updateSql As New StringBuilder
                updateCommand.Parameters.Clear()
                updateSql.Append("UPDATE ")
                updateSql.Append(tableName)
                updateSql.Append(" SET ")
                If addressText.Length > 0 Then
                    Dim strAddress As String = addressText.ToString.Trim

                    ' replace any double gaps with a single.
                    While strAddress.Contains("  ")
                        strAddress = strAddress.Replace("  ", " ")
                    End While

                    ' Keeps the line at 255 characters with the postcode intact at the end. The
                    ' postcode is appended last with no separator, so the final postcodeLength
                    ' characters are the postcode. The first 252 - postcodeLength characters, plus
                    ' "...", plus the postcode make exactly 255; a 7-character postcode keeps 245
                    ' + 3 + 7.
                    If strAddress.Length > 255 Then
                        Dim orgString As String = strAddress
                        If postcodeLength = 0 Then
                            strAddress = truncateWithDots(orgString, 255)
                        Else
                            'Ensure the postcode is at the end of the combined line1 address
                            strAddress = orgString.Substring(0, 252 - postcodeLength) & "..." & orgString.Substring(orgString.Length - postcodeLength, postcodeLength)
                        End If
                    End If

                    updateSql.Append(_lpiAddressColumn)
                    updateSql.Append("=")
                    updateSql.Append(dbParameterMarker("addr"))
                    ' Parameters are added in the order their markers appear in the SQL (addr,
                    ' then pk). Access needs this because its "?" markers are matched by position.
                    addCommandParameter(updateCommand, "addr", strAddress)


                    'if the database is postgis, then update the address vectors
                    If _databaseType = Enums.databaseType.Postgis Then
                        updateSql.Append(", ")
                        updateSql.Append(_lpiAddressColumn)
                        updateSql.Append("_vector = to_tsvector(")
                        ' The same "addr" parameter serves both markers. This clause is built only
                        ' for PostGIS, where parameters are matched by name, so no second
                        ' parameter is added.
                        updateSql.Append(dbParameterMarker("addr"))
                        updateSql.Append(") ")
                    End If
                End If

                'add the pkey clause
                updateSql.Append(" WHERE PK = ")
                updateSql.Append(dbParameterMarker("pk"))
                addCommandParameter(updateCommand, "pk", sourceReader.Item("pk"))

                'update the database
                updateCommand.CommandText = updateSql.ToString
                Try
                    updateCommand.ExecuteNonQuery()
                    'handle the commit event if the transaction size param has been set
                    If batchSize > 0 Then
                        ' Commits every batchSize updates; with 10000, commits happen after rows
                        ' 10000, 20000 and so on. The remainder is committed after the loop. The
                        ' new transaction must be attached to the command again, because SqlClient
                        ' rejects a command that lacks the connection's pending transaction.
                        If rowsInBatch = batchSize Then
                            transaction.Commit()
                            transaction.dispose()
                            transaction = updateConnection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                            updateCommand.transaction = transaction
                            updateCommand.connection = updateConnection
                            rowsInBatch = 0
                        End If
                    End If
                Catch exp As Exception
                    ' Only the current batch is rolled back. Batches committed earlier stay in the
                    ' table.
                    _log.Write(exp.Message)
                    If batchSize > 0 Then
                        transaction.Rollback()
                        transaction.Dispose()
                    End If
                    sourceReader.Close()
                    updateConnection.Close()
                    Select Case _DatabaseType
                        Case Enums.databaseType.Access
                            _oledbConnection.Close()
                        Case Enums.databaseType.Postgis
                            _postgisConnection.Close()
                        Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                            _sqlConnection.Close()
                        Case Enums.databaseType.Oracle
                            _oracleConnection.Close()
                    End Select
                    ProgressBar1.Visible = False
                    LabelProgress.Visible = False
                    Return False
                End Try
                If rowsInStep = rowsPerStep Then
                    ' Rounding in rowsPerStep can produce more than 200 steps (250 rows at 1 per
                    ' step gives 250). Setting Value above Maximum throws, so the value is capped
                    ' instead.
                    If ProgressBar1.Value < ProgressBar1.Maximum Then
                        ProgressBar1.Value += 1
                    End If
                    ProgressBar1.Invalidate()
                    ' This loop runs on the UI thread, so this is where queued events are handled,
                    ' including any that set _loadStatus to cancelled. The check at the top of the
                    ' loop sees the change on the next row.
                    Application.DoEvents()
                    rowsInStep = 0
                End If
            End If
        End While

        'close the stream
        sourceReader.Close()

        'commit the existing transaction    

        Select Case _DatabaseType
            Case Enums.databaseType.Access
                updateConnection.Close()
                _oledbConnection.Close()
            Case Enums.databaseType.Postgis
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If
                updateConnection.Close()
                _postgisConnection.Close()
            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If
                updateConnection.Close()
                _sqlConnection.Close()
            Case Enums.databaseType.Oracle
                If batchSize > 0 Then
                    transaction.Commit()
                    transaction.Dispose()
                End If

                updateConnection.Close()
                _oracleconnection.Close()
            Case Else
                myMsgBox("Database support not implemented in populateInterfaceTableAddressFields()", MsgBoxStyle.Critical, _appName)
        End Select
        ProgressBar1.Visible = False
        LabelProgress.Visible = False
        populateInterfaceTableAddressFields = True
    End Function

    Private Function dbParameterMarker(ByVal name As String) As String
        Select Case _databaseType
            Case Enums.databaseType.Access
                Return "?"
            Case Enums.databaseType.Oracle
                Return ":" & name
            Case Else
                Return "@" & name
        End Select
    End Function

    ''' <summary>
    ''' Oracle parameters are named without the colon used in the SQL, while SqlClient and Npgsql
    ''' take the "@" prefix. For Access the name is not used for matching; only the order counts.
    ''' </summary>
    Private Sub addCommandParameter(ByVal command As System.Data.IDbCommand, ByVal name As String, ByVal value As Object)
        Dim parameter As System.Data.IDbDataParameter = command.CreateParameter()
        If _databaseType = Enums.databaseType.Access OrElse _databaseType = Enums.databaseType.Oracle Then
            parameter.ParameterName = name
        Else
            parameter.ParameterName = "@" & name
        End If
        parameter.Value = value
        command.Parameters.Add(parameter)
    End Sub


    Private Sub setFinishText(ByVal loadingData As Boolean)

        Dim stb As New StringBuilder
        stb.Append("Load the ")
        If My.Settings.LoadWholeArchive = True Then
            stb.Append("entire folder of ")
        Else
            stb.Append("selected files of ")
        End If
        ' Versions 1 and 2 of each product share the same text. Any other value leaves
        ' LabelFinishPageHelp unchanged.
        Select Case _addressdata
            Case addressBase.standard, addressBase.standard_v2
                stb.Append("AddressBase")
                Me.LabelFinishPageHelp.Text = "To load the AddressBase data, click Start."
            Case addressBase.plus, addressBase.plus_v2
                stb.Append("AddressBase Plus")
                Me.LabelFinishPageHelp.Text = "To load the AddressBase Plus data, click Start."
            Case addressBase.premium, addressBase.premium_v2
                stb.Append("AddressBase Premium")
                Me.LabelFinishPageHelp.Text = "To load the AddressBase Premium data, click Start."
        End Select
        stb.Append(" data into ")
        Select Case _DatabaseType
            Case Enums.databaseType.Access
                stb.Append("Access")
            Case Enums.databaseType.Postgis
                stb.Append("PostGIS")
            Case Enums.databaseType.SqlServer
                stb.Append("Microsoft SQL Server Spatial")
            Case Enums.databaseType.Oracle
                stb.Append("Oracle")
            Case Enums.databaseType.SqlServer2005
                stb.Append("Microsoft SQL Server")
            Case Else
                stb.Append("??")
        End Select

        ' Next is enabled only when data is to be loaded. While the interface table is being
        ' created, the user cannot move on.
        If loadingData = True Then
            CType(Me.FinishPage1, Control).Text = "Load the data"
            Me.FinishPage1.AllowNext = True
        Else
            stb.Clear()
            stb.Append("Creating interface table")
            CType(Me.FinishPage1, Control).Text = "Interface table"
            Me.FinishPage1.HelpText = " "
            Me.FinishPage1.AllowNext = False
        End If

    End Sub

End Class
