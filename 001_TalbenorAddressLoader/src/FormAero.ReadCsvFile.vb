' Loads AddressBase CSV data into Access, PostGIS, SQL Server or Oracle, and drives the wizard
' pages that choose the target database and collect PostGIS login details. The database page sets
' _databaseType and the next wizard page, and readCsvFile later switches on that type, so the
' choice must be made before any load. readCsvFile reads one file line by line and checks the
' first line against the expected layout. Each later line becomes either an SQL statement run on
' one reused command, or a row queued for SQL Server bulk copy, and work is committed in batches
' of _transactionSize. Counts and failures go to both the on-screen log and _log, and _exitCode is
' set to 1 on non-duplicate record errors, cancellation, an invalid file or a discarded batch.
Imports Ionic.Zip
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Data.OleDb
Imports Npgsql
Imports System.Data.SqlTypes
Imports AeroWizard

Imports Oracle.ManagedDataAccess.Client

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads one CSV file into the selected database, line by line. Returns False when the file
    ''' cannot be opened, the connection cannot be used, the database type is unsupported, or a
    ''' transaction or bulk copy failed. Per-record errors go to the log and set _exitCode to 1.
    ''' </summary>
    Private Function readCsvFile(csvFileName As String) As Boolean
        ' errorCount counts only failures recognised as duplicate keys, which are kept out of the
        ' log. The three counters below tally successfully executed statements by change type.
        Dim errorCount As Integer = 0
        Dim insertCount As Long = 0
        Dim deleteCount As Long = 0
        Dim updateCount As Long = 0
        ' Reset here so that the count reported after the loop covers only this file.
        _noOsgbCoordsCounter = 0
        ' Counts every executed statement or queued bulk row since the current batch began,
        ' updates and deletes included. The commit test divides this count by _transactionSize.
        Dim insertsSinceLastCommit As Long = 0
        ' Set only for SQL Server when transactions are on and the bulk-copy box is ticked.
        ' Per-line SQL is then replaced by rows queued through addRowToDataTable.
        Dim bulkCopyInsert As Boolean = False
        ' Once set, the function returns False and the end-of-load counts are replaced by a
        ' discarded-batch message.
        Dim transactionError As Boolean = False
        Dim line As String = ""
        Dim objCsvStream As StreamReader = Nothing

        ' A file that cannot be opened ends the load before any connection or the progress bar is
        ' touched.
        Try
            objCsvStream = File.OpenText(csvFileName)
        Catch ex As Exception
            Call MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
            Return False
        End Try
        _exceptionMessage = ""
        ' The bar has 200 steps, and progressDivisor below is the number of records that make up
        ' one step.
        With ProgressBar1
            .Minimum = 0
            .Maximum = 200
            .Value = 0
            .Visible = True
        End With
        Application.DoEvents()
        Dim progressDivisor As Integer = 5000
        Dim fInfo As New FileInfo(csvFileName)
        ' Record size is estimated at 175, 400 or 125 bytes by product, so divisor = file length \
        ' bytes per record \ 200. For example, a 35,000,000-byte standard file gives 35,000,000 \
        ' 175 = 200,000 records, and 200,000 \ 200 = 1,000 records per step. Other product values
        ' keep the default of 5000.
        Select Case _addressdata
            Case Enums.addressBase.standard, Enums.addressBase.standard_v2
                progressDivisor = CInt(fInfo.Length \ 175 \ 200)
            Case Enums.addressBase.plus, Enums.addressBase.plus_v2
                progressDivisor = CInt(fInfo.Length \ 400 \ 200)
            Case Enums.addressBase.premium, Enums.addressBase.premium_v2
                progressDivisor = CInt(fInfo.Length \ 125 \ 200)
        End Select

        Dim progressCounter As Integer = 0
        Dim processedRecordCount As Long = 0
        Dim postgisCommand As NpgsqlCommand = Nothing
        Dim oledbCommand As OleDbCommand = Nothing
        Dim sqlCommand As SqlCommand = Nothing
        Dim oracleCommand As OracleCommand = Nothing
        ' Restarted after every commit or bulk copy, so it times the current batch. This method
        ' never reads it.
        Dim commitWatch As Stopwatch = New Stopwatch
        commitWatch.Start()
        Dim postgisTransaction As NpgsqlTransaction = Nothing
        Dim sqlTransaction As SqlTransaction = Nothing
        Dim oracleTransaction As OracleTransaction = Nothing
        ' Each branch prepares one command object that is reused for every line. The command is
        ' bound to a transaction only when _transactionSize is non-zero; with zero, each statement
        ' stands on its own without an explicit transaction.
        Select Case _databaseType
            Case Enums.databaseType.Access
                If Not openAccessConnection() Then
                    objCsvStream.Close()
                    Return False
                End If
                oledbCommand = New OleDbCommand
                oledbCommand.Connection = Me._oledbConnection
            Case Enums.databaseType.Postgis
                If Me._postgisConnection.State <> ConnectionState.Open Then Me._postgisConnection.Open()
                ' PostGIS batches use Serializable isolation and SQL Server and Oracle use
                ' ReadCommitted. The same levels are used whenever a batch is reopened below.
                If Me._transactionSize <> 0 Then postgisTransaction = Me._postgisConnection.BeginTransaction(Data.IsolationLevel.Serializable)
                postgisCommand = New NpgsqlCommand
                postgisCommand.Connection = Me._postgisConnection
                If Me._transactionSize <> 0 Then postgisCommand.Transaction = postgisTransaction
                postgisCommand.CommandTimeout = 0    'disable the command timeout (just in case)
            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                ' Bulk copy requires a non-zero transaction size, because queued rows are flushed
                ' by bulkCopy every _transactionSize rows and again at the end. In bulk mode no
                ' command or transaction is created here.
                If Me._transactionSize <> 0 And CheckBoxBulkCopy.Checked Then bulkCopyInsert = True
                If Me._sqlConnection.State <> ConnectionState.Open Then Me._sqlConnection.Open()
                If Not bulkCopyInsert Then
                    If Me._transactionSize <> 0 Then sqlTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                    sqlCommand = New SqlClient.SqlCommand
                    If Me._transactionSize <> 0 Then sqlCommand.Transaction = sqlTransaction
                    sqlCommand.Connection = Me._sqlConnection
                    sqlCommand.CommandTimeout = 0    'disable the command timeout (just in case)
                End If
            Case Enums.databaseType.Oracle
                If Me._oracleConnection.State <> ConnectionState.Open Then Me._oracleConnection.Open()
                If Me._transactionSize <> 0 Then oracleTransaction = Me._oracleConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                oracleCommand = New OracleCommand
                ' When transactions are off, oracleTransaction is still Nothing, so the command
                ' runs without one.
                oracleCommand.Transaction = oracleTransaction
                oracleCommand.Connection = Me._oracleConnection
            ' Reached for an unset or unrecognised type, such as None. The stream is closed before
            ' returning.
            Case Else
                Call MyMsgBox("Database support not implemented in readCsvFile()", MsgBoxStyle.Critical, _appName)
                objCsvStream.Close()
                Return False
        End Select

        ' Validity is decided once, from the first non-blank line. firstRecord ensures the layout
        ' check runs only there.
        Dim isValidDataFile As Boolean = True
        Dim firstRecord As Boolean = True

        Do
            ' Incremented on every pass, blank lines included, so it is the one-based line number
            ' quoted in log messages.
            processedRecordCount += 1
            progressCounter += 1
            ' Cancellation is polled before each read. A cancelled load still reaches the closing
            ' commit after the loop, so batches already run are kept, and it is then reported as
            ' cancelled.
            If _loadStatus = Enums.loadStatus.cancelled Then
                Exit Do
            End If
            ' ReadLine returns Nothing at end of file. VB treats Nothing as equal to "", so the
            ' test below skips that pass and Loop Until then ends the loop. A truly blank line is
            ' also skipped, but the loop continues.
            line = objCsvStream.ReadLine()
            If line <> "" Then
                Dim headerRecord As Boolean = False
                line = removeSpuriousQuotes(processedRecordCount, line)
                Dim fields() As String = ParseFields(line, ",")
                If firstRecord Then
                    'maxIndex is zero-based so subtract 1 from the normal max index
                    Dim valuesMaxIndex As Integer = fields.GetUpperBound(0)
                    Select Case _addressdata
                        Case Enums.addressBase.standard
                            If valuesMaxIndex <> 24 Then
                                isValidDataFile = False
                            End If
                        Case Enums.addressBase.plus
                            If valuesMaxIndex <> 71 Then
                                isValidDataFile = False
                            End If
                        Case Enums.addressBase.premium
                            If fields(0) <> "10" Then
                                isValidDataFile = False
                            End If
                        Case Enums.addressBase.standard_v2
                            If valuesMaxIndex <> 26 Then
                                isValidDataFile = False
                            End If
                        Case Enums.addressBase.plus_v2
                            If valuesMaxIndex <> 76 Then
                                isValidDataFile = False
                            End If
                        Case Enums.addressBase.premium_v2
                            If fields(0) <> "10" Then
                                isValidDataFile = False
                            End If
                        Case Else
                            ' Any other product value only shows a warning, and the file is still
                            ' treated as valid.
                            MessageBox.Show("maxIndex not checked", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Select
                    firstRecord = False
                    ' Clearing line makes Loop Until stop after this pass, so nothing more of an
                    ' invalid file is read. The first line itself is not loaded either, because
                    ' isValidDataFile is now False.
                    If Not isValidDataFile Then
                        line = Nothing
                    End If
                    ' A first field of UPRN, in any letter case, marks a column-header line, which
                    ' is skipped. Only the file's first line is tested for this.
                    If fields(0).ToUpper = "UPRN" Then
                        headerRecord = True
                    End If
                End If
                If isValidDataFile And Not headerRecord Then

                    Dim sql As String = ""
                    Dim bulkCopyInsertOK As Boolean = False
                    ' Premium and other products make the same choice: queue a bulk-copy row, or
                    ' build one SQL statement. Non-premium lines always target the first entry of
                    ' _addressBaseTables, with its feature-code column settings.
                    If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                        If (_databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005) And bulkCopyInsert Then
                            bulkCopyInsertOK = addRowToDataTable(fields)
                        Else
                            sql = makeHandlePremiumRecordSql(fields)
                        End If
                    Else
                        If (_databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005) And bulkCopyInsert Then
                            bulkCopyInsertOK = addRowToDataTable(fields)
                        Else
                            sql = makeHandlePointSql(fields, _addressBaseTables(0).name, _addressBaseTables(0).fcColumnIndex, _addressBaseTables(0).databaseFeatureCodeColumn)
                        End If
                    End If
                    ' In bulk mode only a successfully queued row counts, and every such row is
                    ' tallied as an insert whatever its change type.
                    If (_databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005) And bulkCopyInsert Then
                        If bulkCopyInsertOK Then
                            'addRowToDataTable succeeded - record a successful insert
                            insertCount += 1
                            ' With _transactionSize 1000, bulkCopy runs after rows 1000, 2000 and
                            ' so on. A failed bulk copy stops reading at once, and no later rows
                            ' are queued.
                            insertsSinceLastCommit += 1
                            'commit every x records
                            If _transactionSize > 0 AndAlso insertsSinceLastCommit Mod _transactionSize = 0 Then
                                'commit every _transactionSize records else get 'out of memory' errors
                                If Not bulkCopy() Then
                                    transactionError = True
                                    Exit Do
                                End If
                                insertsSinceLastCommit = 0
                                commitWatch.Stop()
                                commitWatch.Reset()
                                commitWatch.Start()
                            End If
                        End If
                    Else
                        ' An empty statement means the builder produced nothing for this line. The
                        ' Else branch below handles that case.
                        If sql <> "" Then

                            ' Stays False when the command throws, so a failed line is neither
                            ' counted nor added to the batch count.
                            Dim statementExecuted As Boolean = False
                            Try
                                Select Case _databaseType
                                    Case Enums.databaseType.Access
                                        oledbCommand.CommandText = sql
                                        oledbCommand.ExecuteNonQuery()
                                        statementExecuted = True
                                    Case Enums.databaseType.Postgis
                                        postgisCommand.CommandText = sql
                                        postgisCommand.ExecuteNonQuery()
                                        statementExecuted = True
                                    Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                                        sqlCommand.CommandText = sql
                                        sqlCommand.ExecuteNonQuery()
                                        statementExecuted = True
                                    Case Enums.databaseType.Oracle
                                        oracleCommand.CommandText = sql
                                        oracleCommand.ExecuteNonQuery()
                                        statementExecuted = True
                                    Case Else
                                        Call MyMsgBox("Database support not implemented in readCsvFile()", MsgBoxStyle.Critical, _appName)
                                        Return False
                                End Select
                            Catch ex As Exception
                                ' Each database recognises a duplicate-key failure by the text of
                                ' its error message; duplicates add to errorCount and are not
                                ' logged. When transactions are on, PostGIS, SQL Server and Oracle
                                ' instead treat any failure, duplicate or not, as ending the
                                ' batch.
                                Dim isDuplicate As Boolean = False
                                Select Case _databaseType
                                    Case Enums.databaseType.Access
                                        ' No transaction is used for Access, so a duplicate is
                                        ' counted and loading continues with the next line.
                                        If ex.Message.StartsWith("The changes you requested to the table were not successful because they would create duplicate values in the index") Then
                                            errorCount += 1
                                            isDuplicate = True
                                        ElseIf ex.Message.Contains("the file may be corrupt") Then
                                            Dim dbErr As New StringBuilder
                                            dbErr.Append("The database has reached its maximum size or is corrupt")
                                            dbErr.Append(vbNewLine)
                                            dbErr.Append(_appName)
                                            dbErr.Append(" will close.")
                                            Call MyMsgBox(dbErr.ToString, MsgBoxStyle.Critical, _appName)
                                            Environment.Exit(_exitCode)
                                        End If
                                    Case Enums.databaseType.Postgis
                                        ' On the first failure the finish-page notice is shown and
                                        ' the error is logged once. The batch since the last
                                        ' commit is rolled back, and a fresh transaction is opened
                                        ' so the closing commit after the loop has one to act on.
                                        ' Reading then stops.
                                        If _transactionSize <> 0 Then
                                            If Not PanelFinishPageInfo.Visible Then
                                                LabelFinishPageInfoText.Text = _finishPageTransactionText
                                                PanelFinishPageInfo.Visible = True
                                                _log.Write(ex.Message & " on line " & processedRecordCount)
                                                Application.DoEvents()
                                            End If
                                            insertsSinceLastCommit = 0
                                            postgisTransaction.Rollback()
                                            postgisTransaction = Me._postgisConnection.BeginTransaction(Data.IsolationLevel.Serializable)
                                            transactionError = True
                                            Exit Do
                                        Else
                                            ' 23505 is the PostgreSQL unique-violation SQLSTATE; Npgsql 4 starts its
                                            ' message with it, older Npgsql with "ERROR: " before it.
                                            If ex.Message.StartsWith("ERROR: 23505:") Or ex.Message.StartsWith("23505:") Then
                                                errorCount += 1
                                                isDuplicate = True
                                            End If
                                        End If
                                    Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                                        If _transactionSize <> 0 Then
                                            If Not PanelFinishPageInfo.Visible Then
                                                LabelFinishPageInfoText.Text = _finishPageTransactionText
                                                PanelFinishPageInfo.Visible = True
                                                _log.Write(ex.Message & " on line " & processedRecordCount)
                                                Application.DoEvents()
                                            End If
                                            insertsSinceLastCommit = 0
                                            sqlTransaction.Rollback()
                                            sqlTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                                            transactionError = True
                                            Exit Do
                                        Else
                                            ' SQL Server duplicate messages begin with the
                                            ' primary-key or unique-key violation text.
                                            If ex.Message.StartsWith("Violation of PRIMARY KEY constraint") Or ex.Message.StartsWith("Violation of UNIQUE KEY constraint") Then
                                                errorCount += 1
                                                isDuplicate = True
                                            End If
                                        End If
                                    Case Enums.databaseType.Oracle
                                        If _transactionSize <> 0 Then
                                            If Not PanelFinishPageInfo.Visible Then
                                                LabelFinishPageInfoText.Text = _finishPageTransactionText
                                                PanelFinishPageInfo.Visible = True
                                                _log.Write(ex.Message & " on line " & processedRecordCount)
                                                Application.DoEvents()
                                            End If
                                            insertsSinceLastCommit = 0
                                            oracleTransaction.Rollback()
                                            oracleTransaction = _oracleConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                                            transactionError = True
                                            Exit Do
                                        Else
                                            ' ORA-00001 is Oracle's unique-constraint violation
                                            ' code.
                                            If ex.Message.StartsWith("ORA-00001:") Then
                                                errorCount += 1
                                                isDuplicate = True
                                            End If
                                        End If
                                End Select
                                ' A non-duplicate failure that did not end the loop is logged with
                                ' its line number and the raw line. It marks the run as failed
                                ' through _exitCode, but loading carries on.
                                If Not isDuplicate Then
                                    _log.Write(ex.Message & " on line " & processedRecordCount)
                                    _log.Write(vbTab & line)
                                    _exitCode = 1
                                End If
                            End Try 'try-catch block
                            If statementExecuted Then
                                ' The change-type column decides which counter grows. Any other
                                ' value is executed but not counted here, although it still counts
                                ' toward the batch.
                                Select Case fields(_colIndexChangeType)
                                    Case "I"
                                        insertCount += 1
                                    Case "U"
                                        updateCount += 1
                                    Case "D"
                                        deleteCount += 1
                                End Select
                                insertsSinceLastCommit += 1
                                'commit every _transactionSize records
                                If _transactionSize > 0 AndAlso insertsSinceLastCommit Mod _transactionSize = 0 Then
                                    Select Case _databaseType
                                        Case Enums.databaseType.Postgis
                                            postgisTransaction.Commit()
                                            postgisTransaction = Me._postgisConnection.BeginTransaction(Data.IsolationLevel.Serializable)
                                            insertsSinceLastCommit = 0
                                        Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                                            ' The SqlCommand is rebound to the new transaction,
                                            ' because SqlClient refuses to run a command whose
                                            ' Transaction does not match the connection's pending
                                            ' one.
                                            sqlTransaction.Commit()
                                            sqlTransaction.Dispose()
                                            sqlTransaction = _sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)
                                            sqlCommand.Transaction = sqlTransaction
                                            sqlCommand.Connection = _sqlConnection
                                            insertsSinceLastCommit = 0
                                        Case Enums.databaseType.Oracle
                                            oracleTransaction.Commit()
                                            oracleTransaction = Me._oracleConnection.BeginTransaction(Data.IsolationLevel.ReadCommitted)
                                            insertsSinceLastCommit = 0
                                        ' Access lands here, so a positive transaction size with
                                        ' Access shows a message and ends the load with False.
                                        Case Else
                                            Call MyMsgBox("Database transaction support not implemented in readCsvFile()", MsgBoxStyle.Critical, _appName)
                                            Return False
                                    End Select
                                    commitWatch.Stop()
                                    commitWatch.Reset()
                                    commitWatch.Start()
                                End If

                            End If
                        Else

                            ' If the line produced no statement and a message is pending, both are
                            ' logged and the message is cleared so it is not repeated against a
                            ' later line. Without a pending message, the line is skipped silently.
                            If _exceptionMessage <> "" Then

                                _log.Write("Error processing line " & processedRecordCount & ": " & _exceptionMessage)
                                _log.Write(line)
                                _exceptionMessage = ""
                            End If
                        End If
                    End If
                    ' Reached only for valid, non-header lines. The bar is capped at its maximum
                    ' of 200 in case the size estimate undercounts records, and the counter
                    ' restarts for the next step.
                    If progressCounter = progressDivisor Then
                        If ProgressBar1.Value < ProgressBar1.Maximum Then ProgressBar1.Value += 1
                        ProgressBar1.Invalidate()
                        Application.DoEvents()
                        progressCounter = 0
                    End If
                End If
            End If
        Loop Until line Is Nothing
        ' Cleanup runs however the loop ended: end of file, cancellation, an invalid first line,
        ' or a batch failure.
        objCsvStream.Close()
        Select Case _databaseType
            Case Enums.databaseType.Access
                oledbCommand.Dispose()
                _oledbConnection.Close()
            Case Enums.databaseType.Postgis
                ' The closing commit saves the last partial batch; after a mid-file failure it
                ' commits the empty transaction opened during rollback. A failed commit is logged
                ' and makes the result False.
                If _transactionSize <> 0 Then
                    Try
                        postgisTransaction.Commit()
                        postgisTransaction.Dispose()
                    Catch ex As Exception
                        _log.Write(ex.Message)
                        transactionError = True
                    End Try
                End If
                postgisCommand.Dispose()
                _postgisConnection.Close()
            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                ' In bulk mode this flushes the rows queued since the last bulkCopy. The
                ' database-type part of the condition always holds inside this case, so
                ' bulkCopyInsert alone decides.
                If (_databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005) And bulkCopyInsert Then
                    If Not bulkCopy() Then
                        transactionError = True
                    End If
                    insertsSinceLastCommit = 0
                    commitWatch.Stop()
                    commitWatch.Reset()
                    commitWatch.Start()
                Else
                    If _transactionSize <> 0 Then
                        Try
                            sqlTransaction.Commit()
                            sqlTransaction.Dispose()
                        Catch ex As Exception
                            _log.Write(ex.Message)
                            transactionError = True
                        End Try
                    End If
                    sqlCommand.Dispose()
                End If
                _sqlConnection.Close()
            Case Enums.databaseType.Oracle
                If _transactionSize <> 0 Then
                    Try
                        oracleTransaction.Commit()
                        oracleTransaction.Dispose()
                    Catch ex As Exception
                        _log.Write(ex.Message)
                        transactionError = True
                    End Try
                End If
                oracleCommand.Dispose()
                _oracleConnection.Close()
            Case Else
                Call MyMsgBox("Database support not implemented in readCsvFile()", MsgBoxStyle.Critical, _appName)
        End Select
        commitWatch.Stop()
        ProgressBar1.Visible = False
        ' The file name is logged first, so that the counts or failure message that follow are
        ' read as belonging to it.
        Call AddToLog(GetFileNameFromFullPath(csvFileName))
        ' Reports take precedence in this order: invalid file, then cancellation, then discarded
        ' batch. Counts are written only for a completed run with no transaction error.
        If isValidDataFile Then
            If _loadStatus = Enums.loadStatus.inProgress Then
                If Not transactionError Then
                    If errorCount = 0 Then
                        ' When errorCount is 0 the sum is just insertCount. Otherwise duplicates
                        ' are shown beside the insert count rather than added to it.
                        Call AddToLog("" & vbTab & "Inserts:" & vbTab & insertCount + errorCount)
                    Else
                        Call AddToLog("" & vbTab & "Inserts:" & vbTab & insertCount & vbTab & "(" & errorCount & " duplicates)")
                    End If
                    Call AddToLog("" & vbTab & "Updates:" & vbTab & updateCount)
                    Call AddToLog("" & vbTab & "Deletes:" & vbTab & deleteCount)
                    If errorCount = 0 Then
                        _log.Write("" & vbTab & "Inserts:" & vbTab & insertCount + errorCount)
                    Else
                        _log.Write("" & vbTab & "Inserts:" & vbTab & insertCount & vbTab & "(" & errorCount & " duplicates)")
                    End If
                    _log.Write("" & vbTab & "Updates:" & vbTab & updateCount)
                    _log.Write("" & vbTab & "Deletes:" & vbTab & deleteCount)
                    If _noOsgbCoordsCounter > 0 Then
                        _log.Write("" & vbTab & _noOsgbCoordsCounter & " inserts/updates have no OSGB co-ordinate")
                    End If
                Else
                    Call addToBothLogs("*** transaction/batch discarded", False)
                    _exitCode = 1
                End If
            Else
                Call addToBothLogs("*** Load was cancelled", False)
                _exitCode = 1
            End If
        Else
            Call addToBothLogs(String.Format("*** not a valid {0} data file ***", _addressBaseColumnNo.formatName), False)
            _exitCode = 1
        End If
        ' Only a transaction or bulk-copy failure returns False here. An invalid file or a
        ' cancelled load still returns True and is signalled only through _exitCode.
        Return Not transactionError
    End Function

    ''' <summary>
    ''' Maps the selected item's Tag to _databaseType and to the page that follows the database
    ''' page. With no selection, Next is blocked and the description is hidden.
    ''' </summary>
    Private Sub ListViewDatabase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewDatabase.SelectedIndexChanged
        ' Reset first, so the two file-based choices and an unknown tag leave _databaseType at
        ' None.
        _databaseType = Enums.databaseType.None
        If ListViewDatabase.SelectedItems.Count = 0 Then
            Me.WizardPageSelectDatabase.AllowNext = False
            Me.LabelDatabaseDescription.Visible = False
            Me.TextBoxDatabaseDescription.Visible = False
        Else
            Select Case ListViewDatabase.SelectedItems(0).Tag
                Case "PostGIS"
                    Me.TextBoxDatabaseDescription.Text = "An editable dataset that stores items in a PostGIS-enabled PostgreSQL database, using the PostGIS spatial schema."
                    Me.WizardPageSelectDatabase.NextPage = Me.WizardPagePostgisLogin
                    _databaseType = Enums.databaseType.Postgis

                Case "ExistingFile"
                    ' Premium data goes to the premium schema page, and other products go to the
                    ' spatial-table page.
                    If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                        _allowFdb = False
                        Me.TextBoxDatabaseDescription.Text = "Connect directly to an existing Microsoft Access database."

                        Me.WizardPageSelectDatabase.NextPage = Me.WizardPagePremiumSchema
                    Else
                        ' The later assignments win, so _allowFdb ends False and the Access-only
                        ' description is what the user sees.
                        _allowFdb = True
                        Me.TextBoxDatabaseDescription.Text = "Connect directly to an existing Microsoft Access database or an existing Talbenor Feature Database file."
                        Me.WizardPageSelectDatabase.NextPage = Me.WizardPageSelectSpatialTable
                        _allowFdb = False

                        Me.TextBoxDatabaseDescription.Text = "Connect directly to an existing Microsoft Access database."
                    End If

                Case "NewFile"
                    If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                        _allowFdb = False
                        Me.TextBoxDatabaseDescription.Text = "Create a new Microsoft Access database."

                        Me.WizardPageSelectDatabase.NextPage = Me.WizardPagePremiumSchema
                    Else
                        _allowFdb = True
                        Me.TextBoxDatabaseDescription.Text = "Create a new Microsoft Access database or Talbenor Feature Database file."
                        Me.WizardPageSelectDatabase.NextPage = Me.WizardPageSelectSpatialTable
                        _allowFdb = False
                        Me.TextBoxDatabaseDescription.Text = "Create a new Microsoft Access database."
                    End If

                Case "Oracle"
                    Me.TextBoxDatabaseDescription.Text = "An editable dataset that stores items in an Oracle 9i, or later, Spatial database, using the Oracle Object-Relational schema."
                    Me.WizardPageSelectDatabase.NextPage = Me.WizardPageOracleLogin
                    _databaseType = Enums.databaseType.Oracle

                Case "SQL Server"
                    Me.TextBoxDatabaseDescription.Text = "An editable dataset that stores items in a Microsoft SQL Server Spatial database, using the planar geometry type."
                    Me.WizardPageSelectDatabase.NextPage = Me.WizardPageSqlServerLogin
                    _databaseType = Enums.databaseType.SqlServer
                    Me.WizardPageSqlServerLogin.Text = "Connect to SQL Server Spatial"

                Case "SQL Server 2005"
                    Me.TextBoxDatabaseDescription.Text = "An editable dataset that stores items in a Microsoft SQL Server database."
                    Me.WizardPageSelectDatabase.NextPage = Me.WizardPageSqlServerLogin
                    _databaseType = Enums.databaseType.SqlServer2005
                    Me.WizardPageSqlServerLogin.Text = "Connect to SQL Server"
                ' An unknown tag shows a message and returns before AllowNext and the description
                ' are updated.
                Case Else
                    Call MyMsgBox("Database tag not recognised: " & ListViewDatabase.SelectedItems(0).Tag, MsgBoxStyle.Critical, _appName)
                    Exit Sub
            End Select
            Me.WizardPageSelectDatabase.AllowNext = True
            Me.LabelDatabaseDescription.Visible = True
            Me.TextBoxDatabaseDescription.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Runs when the PostGIS login page is initialised. From the command line, it fills the fields
    ''' from arguments (5432 is the port default), disables Back, sets the next page by product and
    ''' moves the wizard on without waiting for the user. Interactively, it fills the fields from
    ''' saved settings.
    ''' </summary>
    Private Sub WizardPagePostgisLogin_BeforeDisplay(sender As Object, e As EventArgs) Handles WizardPagePostgisLogin.Initialize
        If _gvRunFromCommandLine Then
            Me.WizardPagePostgisLogin.AllowBack = False
            populateFromCla("server", Me.TextBoxPostgisHost.Text, "")
            populateFromCla("port", Me.TextBoxPostgisPort.Text, "5432")
            populateFromCla("database", Me.TextBoxPostgisDatabase.Text, "")
            populateFromCla("user", Me.TextBoxPostgisUsername.Text, "")
            populateFromCla("password", Me.TextBoxPostgisPassword.Text, "")
            populateTSizeFromCla("transactionSize", Me.ComboBoxPostGisTransactionSize.Text)
            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                Me.Wizard1.NextPage(Me.WizardPagePremiumSchema, False)
            Else
                Me.Wizard1.NextPage(Me.WizardPageSelectSpatialTable, False)
            End If
            Me.Wizard1.NextPage()
        Else
            Dim postgisPass As String
            ' The saved password is held as an encrypted Base64 string and is decrypted with
            ' _cryptoKey before it is placed in the text box.
            Dim enc As New Encryption
            postgisPass = enc.DecryptFromBase64String(My.Settings.PostgisPassword, _cryptoKey)

            Me.TextBoxPostgisDatabase.Text = My.Settings.PostgisDatabase
            Me.TextBoxPostgisHost.Text = My.Settings.PostgisHost
            Me.TextBoxPostgisPassword.Text = postgisPass
            Me.TextBoxPostgisPort.Text = My.Settings.PostgisPort
            Me.TextBoxPostgisUsername.Text = My.Settings.PostgisUsername
            Me.CheckBoxPostgisSavePassword.Checked = My.Settings.PostgisSavePassword
            ' Only an empty combo is filled, so a choice made on an earlier visit to this page
            ' survives. Stored values "-1" and "0" are shown as Whole File and No transactions;
            ' any other value is shown as stored.
            If Me.ComboBoxPostGisTransactionSize.Text = "" Then
                If My.Settings.PostGisTransactionSize = "-1" Then
                    Me.ComboBoxPostGisTransactionSize.Text = "Whole File"
                ElseIf My.Settings.PostGisTransactionSize = "0" Then
                    Me.ComboBoxPostGisTransactionSize.Text = "No transactions"
                Else
                    Me.ComboBoxPostGisTransactionSize.Text = My.Settings.PostGisTransactionSize
                End If
            End If
            'allow next, if all mandatory information is present
            If Me.TextBoxPostgisDatabase.Text <> "" And Me.TextBoxPostgisHost.Text <> "" And Me.TextBoxPostgisPassword.Text <> "" And Me.TextBoxPostgisPort.Text <> "" And Me.TextBoxPostgisUsername.Text <> "" Then
                ' All five connection fields must be non-empty. TextBoxPostgis_TextChanged applies
                ' the same rule again on every edit.
                Me.WizardPagePostgisLogin.AllowNext = True
            Else
                Me.WizardPagePostgisLogin.AllowNext = False
            End If
            ' As on the database page, premium data leads to the schema page and other products to
            ' the spatial-table page.
            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                Me.WizardPagePostgisLogin.NextPage = Me.WizardPagePremiumSchema
            Else
                Me.WizardPagePostgisLogin.NextPage = Me.WizardPageSelectSpatialTable
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the five PostGIS text boxes. It re-evaluates AllowNext on each edit, so
    ''' Next is offered only while none of them is empty. The transaction-size combo plays no part
    ''' in the rule.
    ''' </summary>
    Private Sub TextBoxPostgis_TextChanged(sender As Object, e As EventArgs) Handles TextBoxPostgisHost.TextChanged, TextBoxPostgisPort.TextChanged, TextBoxPostgisDatabase.TextChanged, TextBoxPostgisPassword.TextChanged, TextBoxPostgisUsername.TextChanged

        If Me.TextBoxPostgisDatabase.Text <> "" And Me.TextBoxPostgisHost.Text <> "" And Me.TextBoxPostgisPassword.Text <> "" And Me.TextBoxPostgisPort.Text <> "" And Me.TextBoxPostgisUsername.Text <> "" Then
            Me.WizardPagePostgisLogin.AllowNext = True
        Else
            Me.WizardPagePostgisLogin.AllowNext = False
        End If
    End Sub

End Class
