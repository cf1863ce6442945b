Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client

Partial Public NotInheritable Class ScriptGeneratorForm
   Inherits Form

#Region "Properties"

#End Region

#Region "Import"

   ''' <summary>
   ''' Reads a delimited file line by line and writes each accepted record to the selected database,
   ''' either by executing one generated statement per row or, for SQL Server and Azure SQL in bulk
   ''' mode, by queuing rows for BulkCopyAll. When PendingCount is non-zero, rows are committed in
   ''' batches of that size. Returns False when the file cannot be opened, the database kind is
   ''' unknown, or the import was terminated by a failed batch, bulk copy or final commit.
   ''' </summary>
   Private Function ImportFile(ByVal fileName As String) As Boolean

      ' In command-line mode, a start message goes to the console before any work is done.
      If Dialogs.CommandLineMode Then Console.WriteLine(ResourceStrings.GetString(1018759564))

      Dim rowsSkipped As Integer = 0

      ' verboseAddRecords counts rows of one record type on the statement path, but every queued
      ' row on the bulk path; the next two count two other record types by the value in column
      ' PrimaryQuota.
      Dim verboseAddRecords As Long = 0
      Dim topographyLayerModifiyVerbose As Long = 0
      Dim topographicAreaRecordCreatedCounter As Long = 0

      Dim executeSuccess As Boolean
      Dim recordLine As String()
      Dim columnCount As Integer
      Dim nextTableName As String

      ' PostgreSQL Database command
      Dim pgCommand As NpgsqlCommand

      Dim command As SqlCommand

      Dim oraCommand As OracleCommand

      Dim accessCommand As OleDbCommand

      ' Reset here so that the count reported at the end covers only this file.
      _itemCount = 0

      Dim transactionRecordsToCommit As Long = 0
      Dim startNewExcecutionSqlServer As Boolean = False
      Dim terminateImport As Boolean = False
      Dim record As String = String.Empty

      Dim sbr As StreamReader = Nothing

      Try

         ' If the file cannot be opened, the method shows the error and returns False before
         ' touching the progress bar or any connection.
         sbr = File.OpenText(fileName)

      Catch ex As Exception

         Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Exclamation, _appTitle)

         Return False

      End Try

      _lastError = String.Empty

      ImportProgress.Minimum = 0
      ' The maximum of 200 matches the division by 200 below, so the bar moves one step for each
      ' 1/200 of the estimated line count.
      ImportProgress.Maximum = 200
      ImportProgress.Value = 0
      ImportProgress.Visible = True
      Application.DoEvents()

      ' Lines per progress step, estimated as file size divided by an average line length for the
      ' tier, then by 200. For example, a 35,000,000-byte standard file gives 35,000,000 \ 175 =
      ' 200,000 lines and 200,000 \ 200 = 1,000 lines per step. Tiers not listed keep 5000. Files
      ' shorter than 200 average lines give 0.
      Dim pageTotalCount As Integer = 5000
      Dim fileInf As New FileInfo(fileName)


      Select Case _licenseTier

         Case TableTypes.TableType.standard,
              TableTypes.TableType.standard_v2

            pageTotalCount = CInt(fileInf.Length \ 175 \ 200)

         Case TableTypes.TableType.plus,
              TableTypes.TableType.plus_v2

            pageTotalCount = CInt(fileInf.Length \ 400 \ 200)

         Case TableTypes.TableType.premium,
              TableTypes.TableType.premium_v2

            pageTotalCount = CInt(fileInf.Length \ 125 \ 200)

      End Select


      Dim pagecount As Integer = 0

      Dim rowCount As Long = 0
      pgCommand = Nothing
      accessCommand = Nothing
      command = Nothing
      oraCommand = Nothing

      ' Restarted after every commit or bulk flush, so it times only the current batch.
      Dim IPSTimer As New Stopwatch

      ' Start the Stopwatch
      IPSTimer.Start()
      Dim transaction As NpgsqlTransaction = Nothing
      Dim sqlServerTransaction As SqlTransaction = Nothing
      Dim oraTransaction As OracleTransaction = Nothing

      ' Opens the connection for the chosen kind and prepares one reusable command. A transaction
      ' is begun only when PendingCount is non-zero; with zero, each statement commits on its own.
      Select Case _databaseKind

         Case TableTypes.DatabaseKind.OleDb

            ' Connect to MSACCESS

            If OpenOleDbConnection() = False Then

               ' The reader is closed here because the method returns before reaching the cleanup
               ' after the loop.
               sbr.Close()
               Return False

            End If

            accessCommand = New OleDbCommand

            accessCommand.Connection = _oleDbConnection

         Case TableTypes.DatabaseKind.PostgreSql

            ' Open the connection first time.
            If _postgresConnection.State <> ConnectionState.Open Then
               _postgresConnection.Open()
            End If

            If PendingCount <> 0 Then
               ' Serializable is used for PostgreSQL, while SQL Server and Oracle use
               ' ReadCommitted.
               transaction = _postgresConnection.BeginTransaction(IsolationLevel.Serializable)
            End If

            pgCommand = New NpgsqlCommand

            pgCommand.Connection = _postgresConnection

            If PendingCount <> 0 Then
               pgCommand.Transaction = transaction
            End If

            ' A timeout of 0 lets long statements run without an ADO.NET command timeout.
            pgCommand.CommandTimeout = 0

         Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.AzureSql

            ' Bulk mode needs both a non-zero batch size and the bulk-copy check box. In bulk mode
            ' no SqlCommand or transaction is created, and rows go through AddRowFromValues and
            ' BulkCopyAll instead.
            If PendingCount <> 0 And BulkCopyCheckBox.Checked Then
               startNewExcecutionSqlServer = True
            End If

            ' Open the connection first time.
            If _sqlConnection.State <> ConnectionState.Open Then
               _sqlConnection.Open()
            End If

            If Not startNewExcecutionSqlServer Then

               If PendingCount <> 0 Then
                  sqlServerTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)
               End If

               command = New SqlCommand

               If PendingCount <> 0 Then
                  command.Transaction = sqlServerTransaction
               End If

               command.Connection = _sqlConnection

               command.CommandTimeout = 0

            End If

         Case TableTypes.DatabaseKind.Oracle

            ' Open the connection first time.
            If _oracleConnection.State <> ConnectionState.Open Then
               _oracleConnection.Open()
            End If

            If PendingCount <> 0 Then
               oraTransaction = _oracleConnection.BeginTransaction(IsolationLevel.ReadCommitted)
            End If

            oraCommand = New OracleCommand

            ' Assigned even when PendingCount is 0, in which case the transaction is Nothing and
            ' statements run without one.
            oraCommand.Transaction = oraTransaction

            oraCommand.Connection = _oracleConnection

         Case Else

            ' Unknown database kinds stop here, after the file has been opened but before any row
            ' is read.
            Dialogs.ShowMessage(ResourceStrings.GetString(1018759594), MsgBoxStyle.Critical, _appTitle)

            sbr.Close()
            Return False

      End Select

      ' Set first record to true so that the first record can be checked
      ' for the number of columns.
      Dim accepted As Boolean = True
      Dim newRecordStart As Boolean = True

      ' Read the file until a null line is reached.
      Do

         ' Both counters advance before the read, including for blank lines and for the final read
         ' that returns Nothing. This keeps rowCount equal to the file line number used in error
         ' messages.
         rowCount = rowCount + 1
         pagecount = pagecount + 1

         ' On cancellation the loop ends, but the cleanup below still commits any open transaction
         ' or flushes any queued bulk rows.
         If RunState = TableTypes.ExportMode.Cancelled Then
            Exit Do
         End If

         record = sbr.ReadLine()

         ' At end of file ReadLine returns Nothing, which VB compares as equal to String.Empty.
         ' The block is skipped, and Loop Until then stops. Blank lines are skipped the same way.
         If record <> String.Empty Then

            Dim skipRow As Boolean = False

            record = EscapeIdentifiers(rowCount, record)
            recordLine = SplitLine(record, ResourceStrings.GetString(1018760655))

            ' Only the first non-empty line is validated. GetUpperBound returns the field count
            ' minus one, so a standard file needs 25 fields (upper bound 24) and standard_v2 needs
            ' 27. Premium tiers check the first field's value instead of the count.
            If newRecordStart Then

               columnCount = recordLine.GetUpperBound(0)

               Select Case _licenseTier

                  Case TableTypes.TableType.standard

                     If columnCount <> 24 Then

                        accepted = False

                     End If

                  Case TableTypes.TableType.plus

                     If columnCount <> 71 Then

                        accepted = False

                     End If

                  Case TableTypes.TableType.premium

                     If recordLine(0) <> ResourceStrings.GetString(1018760695) Then

                        accepted = False

                     End If

                  Case TableTypes.TableType.standard_v2

                     If columnCount <> 26 Then

                        accepted = False

                     End If

                  Case TableTypes.TableType.plus_v2

                     If columnCount <> 76 Then

                        accepted = False

                     End If

                  Case TableTypes.TableType.premium_v2

                     If recordLine(0) <> ResourceStrings.GetString(1018760695) Then

                        accepted = False

                     End If

                  Case Else

                     ' An unrecognised tier only shows a warning here. accepted stays True, so
                     ' import continues.
                     MessageBox.Show(ResourceStrings.GetString(1018759778), ResourceStrings.GetString(1018759705), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

               End Select

               newRecordStart = False

               If accepted = False Then

                  ' Setting record to Nothing makes Loop Until end the read after this iteration.
                  ' Because accepted is False, no row is inserted, and the final summary reports
                  ' the column-map summary instead of counts.
                  record = Nothing

               End If

               ' Skip record
               If recordLine(0).ToUpper = ResourceStrings.GetString(1018759685) Then

                  skipRow = True

               End If

            End If

            ' Ensure record has correct number of fields
            ' before submitting to database and checking for errors.
            If accepted And Not skipRow Then

               Dim executeDML As String = String.Empty
               Dim getIdSuccess As Boolean = False

               If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then

                  If (_databaseKind = TableTypes.DatabaseKind.SqlServer Or _databaseKind = TableTypes.DatabaseKind.AzureSql) And startNewExcecutionSqlServer Then
                     getIdSuccess = AddRowFromValues(recordLine)
                  Else
                     executeDML = BuildStatement(recordLine)
                  End If

               ElseIf (_databaseKind = TableTypes.DatabaseKind.SqlServer Or _databaseKind = TableTypes.DatabaseKind.AzureSql) And startNewExcecutionSqlServer Then
                  getIdSuccess = AddRowFromValues(recordLine)

               Else
                  executeDML = BuildStatement(recordLine, _tables(0).TableName(), _tables(0).FieldCount(), _tables(0).SchemaName())

               End If

               If (_databaseKind = TableTypes.DatabaseKind.SqlServer Or _databaseKind = TableTypes.DatabaseKind.AzureSql) And startNewExcecutionSqlServer Then

                  If getIdSuccess Then

                     verboseAddRecords = verboseAddRecords + 1

                     ' Whole file load - insert only.
                     transactionRecordsToCommit = transactionRecordsToCommit + 1

                     ' AndAlso prevents Mod by zero when PendingCount is 0. With PendingCount =
                     ' 1000, the 1000th queued row triggers BulkCopyAll and resets the counter.
                     ' Rows left over are flushed after the loop.
                     If PendingCount > 0 AndAlso
                        CInt(transactionRecordsToCommit Mod PendingCount) = 0 Then

                        ' A failed bulk flush ends the read at once and makes the method return
                        ' False.
                        If BulkCopyAll() = False Then
                           terminateImport = True
                           Exit Do
                        End If

                        transactionRecordsToCommit = 0
                        IPSTimer.Stop()
                        IPSTimer.Reset()
                        IPSTimer.Start()
                     End If
                  End If

               ElseIf executeDML <> String.Empty Then

                  executeSuccess = False
                  Try

                     Select Case _databaseKind

                        Case TableTypes.DatabaseKind.OleDb

                           accessCommand.CommandText = executeDML

                           ' Try running the OleDbCommand
                           accessCommand.ExecuteNonQuery()

                        Case TableTypes.DatabaseKind.PostgreSql

                           pgCommand.CommandText = executeDML
                           pgCommand.ExecuteNonQuery()

                        Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.AzureSql

                           command.CommandText = executeDML
                           command.ExecuteNonQuery()

                        Case TableTypes.DatabaseKind.Oracle

                           oraCommand.CommandText = executeDML
                           oraCommand.ExecuteNonQuery()

                        Case Else

                           Dialogs.ShowMessage(ResourceStrings.GetString(1018759594), MsgBoxStyle.Critical, _appTitle)

                           ' Unreachable for kinds rejected by the connection switch above, since
                           ' those already returned.
                           Return False

                     End Select

                     executeSuccess = True

                  Catch ex As Exception

                     ' contained marks errors that are counted as skipped rows rather than logged
                     ' as failures. Which messages qualify depends on the database kind, matched
                     ' by message prefix.
                     Dim contained As Boolean = False

                     Select Case _databaseKind

                        Case TableTypes.DatabaseKind.OleDb

                           ' For OleDb, one error-message prefix is counted as a skipped row. A
                           ' different message text shows a critical dialog and ends the whole
                           ' process with exit code 1 through Environment.Exit, bypassing the
                           ' cleanup and summary below.
                           If ex.Message.StartsWith(ResourceStrings.GetString(1018759728)) Then

                              rowsSkipped = rowsSkipped + 1

                              contained = True

                           ElseIf ex.Message.Contains(ResourceStrings.GetString(1018759817)) Then

                              Dim messageString As New StringBuilder(ResourceStrings.GetString(1018759851))

                              messageString.Append(ResourceStrings.GetString(1018760037))
                              messageString.Append(_appTitle)
                              messageString.Append(ResourceStrings.GetString(1018759954))

                              Dialogs.ShowMessage(messageString.ToString(), MsgBoxStyle.Critical, _appTitle)

                              ExitCode = 1
                              Environment.Exit(ExitCode)

                           End If

                        Case TableTypes.DatabaseKind.PostgreSql

                           ' With batching on, any statement error discards the whole uncommitted
                           ' batch and ends the import. The log panel is shown once with the log
                           ' file path. A fresh transaction is begun so that the commit after the
                           ' loop has an open transaction to act on. Exit Do leaves the loop
                           ' directly, so the logging below is skipped.
                           If PendingCount <> 0 Then
                              If GetPanelTwo.Visible = False Then
                                 GetLabelThirteen.Text = _logFile

                                 GetPanelTwo.Visible = True
                                 Dialogs.Output.WriteLine(ex.Message & ResourceStrings.GetString(1018759937) & rowCount)
                                 Application.DoEvents()

                              End If
                              transactionRecordsToCommit = 0
                              transaction.Rollback()

                              transaction = _postgresConnection.BeginTransaction(IsolationLevel.Serializable)

                              terminateImport = True
                              Exit Do

                           ElseIf ex.Message.StartsWith(ResourceStrings.GetString(1018759985)) Then

                              rowsSkipped = rowsSkipped + 1

                              contained = True

                           End If

                        Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.AzureSql

                           ' Same batch-abort handling as PostgreSQL. Two message prefixes are
                           ' treated as skipped rows when batching is off.
                           If PendingCount <> 0 Then
                              If GetPanelTwo.Visible = False Then
                                 GetLabelThirteen.Text = _logFile

                                 GetPanelTwo.Visible = True
                                 Dialogs.Output.WriteLine(ex.Message & ResourceStrings.GetString(1018759937) & rowCount)
                                 Application.DoEvents()

                              End If
                              transactionRecordsToCommit = 0
                              sqlServerTransaction.Rollback()

                              sqlServerTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)

                              terminateImport = True
                              Exit Do

                           ElseIf ex.Message.StartsWith(ResourceStrings.GetString(1018759973)) Or ex.Message.StartsWith(ResourceStrings.GetString(1018760179)) Then

                              rowsSkipped = rowsSkipped + 1

                              contained = True

                           End If

                        Case TableTypes.DatabaseKind.Oracle

                           ' Same batch-abort handling as the other kinds, with one tolerated
                           ' message prefix when batching is off.
                           If PendingCount <> 0 Then
                              If GetPanelTwo.Visible = False Then
                                 GetLabelThirteen.Text = _logFile

                                 GetPanelTwo.Visible = True
                                 Dialogs.Output.WriteLine(ex.Message & ResourceStrings.GetString(1018759937) & rowCount)
                                 Application.DoEvents()

                              End If
                              transactionRecordsToCommit = 0
                              oraTransaction.Rollback()

                              oraTransaction = _oracleConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                              terminateImport = True
                              Exit Do

                           ElseIf ex.Message.StartsWith(ResourceStrings.GetString(1018760088)) Then

                              rowsSkipped = rowsSkipped + 1

                              contained = True

                           End If

                     End Select

                     ' Write the failing record into the error log.
                     If contained = False Then

                        Dialogs.Output.WriteLine(ex.Message & ResourceStrings.GetString(1018759937) & rowCount)
                        Dialogs.Output.WriteLine(ResourceStrings.GetString(1018760073) & record)
                        ExitCode = 1

                     End If

                  End Try

                  If executeSuccess Then

                     ' The value in column PrimaryQuota picks which of the three per-type counters
                     ' to increase. Rows of other types are inserted but not counted in any of
                     ' them.
                     nextTableName = recordLine(PrimaryQuota)

                     Select Case nextTableName

                        Case ResourceStrings.GetString(1018760113)

                           verboseAddRecords = verboseAddRecords + 1

                        Case ResourceStrings.GetString(1018760121)

                           topographyLayerModifiyVerbose = topographyLayerModifiyVerbose + 1

                        Case ResourceStrings.GetString(1018760097)

                           topographicAreaRecordCreatedCounter = topographicAreaRecordCreatedCounter + 1

                     End Select

                     ' Whole file load - insert only.
                     transactionRecordsToCommit = transactionRecordsToCommit + 1

                     ' With PendingCount = 500, rows 1 to 500 share one transaction. The 500th
                     ' success commits it, opens a new one and resets the counter. The final
                     ' partial batch is committed after the loop.
                     If PendingCount > 0 AndAlso
                           CInt(transactionRecordsToCommit Mod PendingCount) = 0 Then

                        Select Case _databaseKind

                           Case TableTypes.DatabaseKind.PostgreSql
                              transaction.Commit()

                              transaction = _postgresConnection.BeginTransaction(IsolationLevel.Serializable)

                              transactionRecordsToCommit = 0

                           Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.AzureSql
                              ' SqlClient requires the command's Transaction to match the
                              ' connection's pending local transaction. After committing, the old
                              ' transaction is disposed, and the command is pointed at the new one
                              ' before the next ExecuteNonQuery.
                              sqlServerTransaction.Commit()
                              sqlServerTransaction.Dispose()

                              sqlServerTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)

                              command.Transaction = sqlServerTransaction
                              command.Connection = _sqlConnection

                              transactionRecordsToCommit = 0

                           Case TableTypes.DatabaseKind.Oracle
                              oraTransaction.Commit()

                              oraTransaction = _oracleConnection.BeginTransaction(IsolationLevel.ReadCommitted)

                              transactionRecordsToCommit = 0

                           ' Reached only for OleDb, which runs without a transaction. A non-zero
                           ' batch size with OleDb ends the import with a message and False.
                           Case Else

                              Dialogs.ShowMessage(ResourceStrings.GetString(1018760105), MsgBoxStyle.Critical, _appTitle)

                              Return False
                        End Select

                        ' Stop, Reset and then start the Stopwatch
                        IPSTimer.Stop()
                        IPSTimer.Reset()
                        IPSTimer.Start()

                     End If

                  End If

               Else

                  ' When no statement was built, any message left in _lastError is written with
                  ' the row number and the raw record. It is then cleared so it is not repeated
                  ' against a later row.
                  If _lastError <> String.Empty Then
                     Dialogs.Output.WriteLine(ResourceStrings.GetString(1018770541) & rowCount & ResourceStrings.GetString(1018770446) & _lastError)
                     Dialogs.Output.WriteLine(record)
                     _lastError = String.Empty

                  End If

               End If


               ' Checked only for rows that reached the insert step. The bar value is capped at
               ' its maximum, because the line count is only an estimate.
               If pagecount = pageTotalCount Then

                  If ImportProgress.Value < ImportProgress.Maximum Then

                     ImportProgress.Value = ImportProgress.Value + 1

                  End If

                  ImportProgress.Invalidate()
                  ' DoEvents lets the form repaint the progress bar during a long import on the UI
                  ' thread.
                  Application.DoEvents()
                  pagecount = 0

               End If
            End If
         End If

      Loop Until record Is Nothing        ' Read the file until a null line is reached.

      ' Close the file reader.
      sbr.Close()

      ' Dispose of the SQL command.
      Select Case _databaseKind

         Case TableTypes.DatabaseKind.OleDb

            accessCommand.Dispose()

            ' Close the MSACCESS Database connection.
            _oleDbConnection.Close()

         Case TableTypes.DatabaseKind.PostgreSql

            ' Commits the last partial batch. It also commits the empty transaction begun after a
            ' rollback. A commit failure is logged and makes the method return False.
            If PendingCount <> 0 Then

               Try

                  transaction.Commit()

                  transaction.Dispose()

               Catch commitException As Exception

                  Dialogs.Output.WriteLine(commitException.Message)

                  terminateImport = True

               End Try

            End If

            pgCommand.Dispose()
            ' Close the PostgreSQL Database connection.
            _postgresConnection.Close()

         Case TableTypes.DatabaseKind.SqlServer, TableTypes.DatabaseKind.AzureSql

            ' In bulk mode no command exists, so only the remaining queued rows are flushed. Its
            ' failure also makes the method return False.
            If (_databaseKind = TableTypes.DatabaseKind.SqlServer Or _databaseKind = TableTypes.DatabaseKind.AzureSql) And startNewExcecutionSqlServer Then

               If BulkCopyAll() = False Then

                  terminateImport = True

               End If

               transactionRecordsToCommit = 0
               IPSTimer.Stop()
               IPSTimer.Reset()
               IPSTimer.Start()

            Else

               If PendingCount <> 0 Then

                  Try

                     sqlServerTransaction.Commit()
                     sqlServerTransaction.Dispose()

                  Catch commitException As Exception

                     Dialogs.Output.WriteLine(commitException.Message)

                     terminateImport = True

                  End Try

               End If

               command.Dispose()

            End If

            ' Close the SqlServer Database connection.
            _sqlConnection.Close()

         Case TableTypes.DatabaseKind.Oracle

            If PendingCount <> 0 Then

               Try

                  oraTransaction.Commit()
                  oraTransaction.Dispose()

               Catch commitException As Exception

                  Dialogs.Output.WriteLine(commitException.Message)

                  terminateImport = True

               End Try

            End If

            oraCommand.Dispose()

            ' Close the Oracle Database connection.
            _oracleConnection.Close()


         Case Else

            Dialogs.ShowMessage(ResourceStrings.GetString(1018759594), MsgBoxStyle.Critical, _appTitle)

      End Select

      ' Stop the Stopwatch.
      IPSTimer.Stop()

      ' Hide the ProgressBar when the import is finished.
      ImportProgress.Visible = False

      ' The group extracted from the file name is logged before the counts, including when the
      ' import failed or was cancelled.
      AppendLog(ExtractGroup(fileName))


      ' Write the total number of records to the log file.
      If accepted Then

         If RunState = TableTypes.ExportMode.Import Then

            If terminateImport = False Then

               ' The same counts go to both the log file and Dialogs.Output. The skipped-row
               ' wording is used only when rowsSkipped is non-zero.
               If rowsSkipped = 0 Then

                  AppendLog(ResourceStrings.GetString(1018770487) & CStr(verboseAddRecords + rowsSkipped))

               Else

                  AppendLog(ResourceStrings.GetString(1018770487) & CStr(verboseAddRecords) & ResourceStrings.GetString(1018770468) & CStr(rowsSkipped) & ResourceStrings.GetString(1018770477))

               End If

               AppendLog(ResourceStrings.GetString(1018770624) & CStr(topographyLayerModifiyVerbose))
               AppendLog(ResourceStrings.GetString(1018770673) & CStr(topographicAreaRecordCreatedCounter))

               If rowsSkipped = 0 Then

                  Dialogs.Output.WriteLine(ResourceStrings.GetString(1018770487) & CStr(verboseAddRecords + rowsSkipped))

               Else

                  Dialogs.Output.WriteLine(ResourceStrings.GetString(1018770487) & CStr(verboseAddRecords) & ResourceStrings.GetString(1018770468) & CStr(rowsSkipped) & ResourceStrings.GetString(1018770477))

               End If

               Dialogs.Output.WriteLine(ResourceStrings.GetString(1018770624) & CStr(topographyLayerModifiyVerbose))
               Dialogs.Output.WriteLine(ResourceStrings.GetString(1018770673) & CStr(topographicAreaRecordCreatedCounter))

               ' _itemCount is reported only when positive.
               If _itemCount > 0 Then
                  Dialogs.Output.WriteLine(ResourceStrings.GetString(1018760073) & CStr(_itemCount) & ResourceStrings.GetString(1018770662))
               End If

            Else

               LogMessage(ResourceStrings.GetString(1018770614), False)
               ExitCode = 1

            End If   'terminateImport

         Else

            LogMessage(ResourceStrings.GetString(1018770776), False)
            ExitCode = 1

         End If

      Else

         LogMessage(String.Format(ResourceStrings.GetString(1018770805), _columnMap.Summary()), False)
         ExitCode = 1

      End If

      ' The completion message is shown only in command-line mode and only when no step set
      ' ExitCode to 1.
      If Dialogs.CommandLineMode AndAlso ExitCode = 0 Then

         Dialogs.ShowMessage(ResourceStrings.GetString(1018770717), MsgBoxStyle.Information, String.Empty)

      End If

      ' Cancellation and a rejected first record still return True here; callers see those cases
      ' only through ExitCode and the log.
      Return Not terminateImport

   End Function

#End Region

#Region "Select Import"

   ''' <summary>
   ''' Maps the selected list item's Tag to a database kind and the next wizard page, and fills the
   ''' description text box. _databaseKind is reset to None first, so branches that do not set a
   ''' kind leave it as None.
   ''' </summary>
   Private Sub OnSourceSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

      _databaseKind = TableTypes.DatabaseKind.None

      ' With nothing selected, Next is disabled and the description is hidden. This also happens
      ' while a selection is changing, before the new item is selected.
      If GetListViewOne.SelectedItems.Count = 0 Then
         GetPageThree.AllowNext = False
         GetLabelThree.Visible = False
         GetTextBoxThree.Visible = False

         Return
      End If

      ' Tag is compared to resource strings late-bound as Object, so it must hold a value equal to
      ' one of those strings.
      Dim TodoystemType As Object = GetListViewOne.SelectedItems(0).Tag


      If TodoystemType = ResourceStrings.GetString(1018763214) Then

         GetTextBoxThree.Text = ResourceStrings.GetString(1018770722)

         GetPageThree.NextPage = ConnectionPage

         _databaseKind = TableTypes.DatabaseKind.PostgreSql


      ElseIf TodoystemType = ResourceStrings.GetString(1018762219) Then

         ' Premium tiers continue to page five, and all other tiers to page nine. In both branches
         ' _skipPage ends False and the text box ends with the same text; only NextPage differs.
         If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            _skipPage = False
            GetTextBoxThree.Text = ResourceStrings.GetString(1018770874)
            GetPageThree.NextPage = GetPageFive
         Else
            _skipPage = True
            GetTextBoxThree.Text = ResourceStrings.GetString(1018771067)
            GetPageThree.NextPage = GetPageNine
            _skipPage = False
            GetTextBoxThree.Text = ResourceStrings.GetString(1018770874)
         End If


      ElseIf TodoystemType = ResourceStrings.GetString(1018762142) Then

         If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            _skipPage = False
            GetTextBoxThree.Text = ResourceStrings.GetString(1018771141)
            GetPageThree.NextPage = GetPageFive
         Else
            _skipPage = True
            GetTextBoxThree.Text = ResourceStrings.GetString(1018771095)
            GetPageThree.NextPage = GetPageNine
            _skipPage = False
            GetTextBoxThree.Text = ResourceStrings.GetString(1018771141)
         End If


      ElseIf TodoystemType = ResourceStrings.GetString(1018763229) Then
         ' Oracle
         GetTextBoxThree.Text = ResourceStrings.GetString(1018771270)
         GetPageThree.NextPage = GetPageSeven
         _databaseKind = TableTypes.DatabaseKind.Oracle


      ElseIf TodoystemType = ResourceStrings.GetString(1018762234) Then

         GetTextBoxThree.Text = ResourceStrings.GetString(1018771402)
         ' SQL Server and Azure SQL share page eight. Only its caption and the stored kind differ
         ' between them.
         GetPageThree.NextPage = GetPageEight
         _databaseKind = TableTypes.DatabaseKind.SqlServer
         CType(GetPageEight, Control).Text = ResourceStrings.GetString(1018769474)


      ElseIf TodoystemType = ResourceStrings.GetString(1018762120) Then

         GetTextBoxThree.Text = ResourceStrings.GetString(1018769510)
         GetPageThree.NextPage = GetPageEight
         _databaseKind = TableTypes.DatabaseKind.AzureSql
         CType(GetPageEight, Control).Text = ResourceStrings.GetString(1018758740)


      Else
         ' An unrecognised Tag shows its value in an error and returns without enabling Next,
         ' leaving _databaseKind as None.
         Dialogs.ShowMessage(ResourceStrings.GetString(1018769622) & GetListViewOne.SelectedItems(0).Tag, MsgBoxStyle.Critical, _appTitle)

         Return

      End If

      GetPageThree.AllowNext = True
      GetLabelThree.Visible = True
      GetTextBoxThree.Visible = True

   End Sub

#End Region

#Region "Option Page"

   ''' <summary>
   ''' Fills the connection-page fields when the page is shown. In command-line mode the values come
   ''' from _settings, and the wizard is advanced automatically. Otherwise they are restored from
   ''' ConfigStore, and Next is enabled only when all five required boxes are filled.
   ''' </summary>
   Private Sub OnFieldsPageShown(ByVal sender As Object, ByVal e As EventArgs)

      If Dialogs.CommandLineMode Then

         ' Back is disabled because the wizard moves on by itself. It passes through page five or
         ' nine, depending on tier, and then calls NextPage with Nothing to continue from there.
         ConnectionPage.AllowBack = False

         GetTextBoxFour.Text = _settings.Password
         GetTextBoxFive.Text = _settings.Verbose
         GetTextBoxSix.Text = _settings.Timeout
         GetTextBoxEight.Text = _settings.Encoding
         GetTextBoxSeven.Text = _settings.Threads
         ProfileTextBox.Text = _settings.Profile

         If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
            ImportWizard.NextPage(GetPageFive, False)
         Else
            ImportWizard.NextPage(GetPageNine, False)
         End If

         ImportWizard.NextPage(Nothing, False)

         Return

      End If

      Dim cipher As New DesStringCipher
      ' The stored value is decrypted with DesStringCipher using _passwordKey before it is placed
      ' in a text box.
      Dim password As String = cipher.Decrypt(ConfigStore.GetValue(ResourceStrings.GetString(1018769658), String.Empty), _passwordKey)

      GetTextBoxSix.Text = ConfigStore.GetValue(ResourceStrings.GetString(1018769644), String.Empty)

      GetTextBoxFour.Text = ConfigStore.GetValue(ResourceStrings.GetString(1018769542), String.Empty)

      GetTextBoxSeven.Text = password

      GetTextBoxFive.Text = ConfigStore.GetValue(ResourceStrings.GetString(1018769588), ResourceStrings.GetString(1018769578))

      GetTextBoxEight.Text = ConfigStore.GetValue(ResourceStrings.GetString(1018769745), String.Empty)

      ' The check box is ticked only when the stored value, or its default when unset, equals one
      ' particular resource string.
      GetCheckBoxOne.Checked = (ConfigStore.GetValue(ResourceStrings.GetString(1018769739), ResourceStrings.GetString(1018760729)) = ResourceStrings.GetString(1018760778))

      ' A profile already typed in is kept. Otherwise the stored profile is loaded, and two
      ' specific stored values are replaced by different display values.
      If ProfileTextBox.Text = String.Empty Then

         ' Set default value
         Dim profile As String = ConfigStore.GetValue(ResourceStrings.GetString(1018769761), ResourceStrings.GetString(1018764729))

         If profile = ResourceStrings.GetString(1018769666) Then
            ProfileTextBox.Text = ResourceStrings.GetString(1018769675)
         ElseIf profile = ResourceStrings.GetString(1018769720) Then
            ProfileTextBox.Text = ResourceStrings.GetString(1018764796)
         Else
            ProfileTextBox.Text = profile
         End If

      End If


      ' The five required boxes must all be non-empty to allow Next. OnRequiredFieldsChanged
      ' repeats this exact test, so the two must be changed together.
      If GetTextBoxSix.Text <> String.Empty And GetTextBoxFour.Text <> String.Empty And
       GetTextBoxSeven.Text <> String.Empty And GetTextBoxFive.Text <> String.Empty And
       GetTextBoxEight.Text <> String.Empty Then

         ConnectionPage.AllowNext = True

      Else

         ConnectionPage.AllowNext = False

      End If

      ' Sets the page after the connection page by tier, matching the routing in
      ' OnSourceSelectionChanged.
      If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Then
         ConnectionPage.NextPage = GetPageFive
      Else
         ConnectionPage.NextPage = GetPageNine
      End If

   End Sub

   ''' <summary>
   ''' Re-evaluates the same five-box rule as OnFieldsPageShown whenever a required field changes,
   ''' so Next follows the user's edits.
   ''' </summary>
   Private Sub OnRequiredFieldsChanged(ByVal sender As Object, ByVal e As EventArgs)

      If GetTextBoxSix.Text <> String.Empty And GetTextBoxFour.Text <> String.Empty And
       GetTextBoxSeven.Text <> String.Empty And GetTextBoxFive.Text <> String.Empty And
       GetTextBoxEight.Text <> String.Empty Then

         ConnectionPage.AllowNext = True

      Else

         ConnectionPage.AllowNext = False

      End If

   End Sub

#End Region

End Class
