' Handles the database-choice and data-loading steps of the wizard. When the database selection
' page initialises, one handler either reads command-line arguments or checks the interactive
' selection. From the arguments it sets `_databaseType`, the file database fields and the
' connection string, then moves the wizard on to the matching login, schema or spatial-table page.
' `loadData` then uses that shared state: `_databaseType` decides the transaction logging and SQL
' Server DataTable preparation, and `_addressdata` decides which tables, views and extra objects
' are built. Table setup, truncation, tsvector columns and views are all prepared before any file
' is read. Indexes and the premium interface table follow only if the load was not cancelled.
Imports System.Data.SqlClient
Imports AeroWizard
Imports System.Windows.Forms
Imports Ionic.Zip

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    Private Sub WizardPage3_AfterDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardPageSelectDatabase.Initialize

        ' Procedure to do work that needs to be done immediately before wizard page 3 is displayed
        ' This is used to insert pages into the Wizard ready for when the user clicks Next or Back
        Dim p As Integer, fmt As Integer
        ' The type is reset on every initialisation, and the interactive path below leaves it as
        ' None.
        _databaseType = Enums.databaseType.None
        If _gvRunFromCommandLine Then
            ' In command-line mode every branch either moves the wizard forward with NextPage or
            ' ends the process, so stepping back is disabled.
            WizardPageSelectDatabase.AllowBack = False
            ' A result of -1 means the argument was not supplied, which sends control to the
            ' message and exit at the end of this block.
            p = _cla.FindMatchSupplied("targetDatabase")
            If p > -1 Then
                ' The result is the position of the supplied value in this word list, so 0 to 4
                ' line up with the cases below, and any other result reaches Case Else.
                fmt = _cla.FindMatchingWord(_cla.Arguments(p).SuppliedValue, "Oracle, PostGIS, SQLServer, ExistingFile, NewFile")
                Select Case fmt
                    Case 0 'Oracle
                        _databaseType = Enums.databaseType.Oracle
                        Wizard1.NextPage(WizardPageOracleLogin, False)
                        Return
                    Case 1 'postgis
                        _databaseType = Enums.databaseType.Postgis
                        Wizard1.NextPage(WizardPagePostgisLogin, False)
                        Return
                    Case 2 'sqlserver
                        _databaseType = Enums.databaseType.SqlServer
                        Wizard1.NextPage(WizardPageSqlServerLogin, False)
                        Return
                    ' Both file options use the Access type, and the new-file choice (fmt 4) is
                    ' recorded separately just below.
                    Case 3, 4 'existing or new file database
                        _databaseType = Enums.databaseType.Access
                        p = _cla.FindMatchSupplied("filePath")
                        If p = -1 Then
                            MyMsgBox("-filePath has not been specified", MsgBoxStyle.Exclamation, "")
                            ' Environment.Exit ends the process with the current `_exitCode`, so
                            ' nothing after it runs.
                            Environment.Exit(_exitCode)
                        End If
                        _fileDatabaseName = _cla.Arguments(p).SuppliedValue
                        If String.IsNullOrWhiteSpace(_fileDatabaseName) Then
                            MyMsgBox("-filePath has not been specified", MsgBoxStyle.Exclamation, "")
                            Environment.Exit(_exitCode)
                        Else
                            _fileDatabaseNew = (fmt = 4)
                            ' The ACE OLEDB connection string is built straight from the supplied
                            ' path, for both new and existing files.
                            _connectionString = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & _fileDatabaseName
                            If _fileDatabaseNew Then
                                ' For a new database, any file already at the path is removed
                                ' first, and a failed delete stops the run.
                                If IO.File.Exists(_fileDatabaseName) Then
                                    Try
                                        IO.File.Delete(_fileDatabaseName)
                                    Catch ex As Exception
                                        MyMsgBox(String.Format("-filePath unable to delete existing file: {0}", ex.Message), MsgBoxStyle.Exclamation, "")
                                        Environment.Exit(_exitCode)
                                    End Try
                                End If
                            Else
                                ' Existing-file mode needs the file to be present already.
                                If Not IO.File.Exists(_fileDatabaseName) Then
                                    MyMsgBox(String.Format("-filePath existing file not found: {0}", _fileDatabaseName), MsgBoxStyle.Exclamation, "")
                                    Environment.Exit(_exitCode)
                                End If
                            End If
                            ' Premium products go to the schema page, while the other products go
                            ' to the spatial table page.
                            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then '-  if premium do the schema page
                                Wizard1.NextPage(WizardPagePremiumSchema, False)
                                Return
                            Else
                                Wizard1.NextPage(WizardPageSelectSpatialTable, False)
                                Return
                            End If
                        End If
                    Case Else
                        MyMsgBox("-targetDatabase value not recognised", MsgBoxStyle.Exclamation, "")
                        Environment.Exit(_exitCode)
                End Select
            Else
                MyMsgBox("-targetDatabase has not been specified", MsgBoxStyle.Exclamation, "")
                Environment.Exit(_exitCode)
            End If
            Return
        End If

        ' Interactively, choosing to load selected files with nothing ticked sends the user back
        ' to pick CSV files.
        If RadioButtonLoadSelected.Checked And CheckedListBoxCsvFiles.CheckedItems.Count = 0 Then
            MyMsgBox("No CSV files have been selected", MsgBoxStyle.Exclamation, _appName)
            Wizard1.PreviousPage()
        Else
            ' Next stays disabled while no database entry is selected in the list.
            If ListViewDatabase.SelectedItems.Count = 0 Then
                ' if there is no connection then prevent the next page button from being enabled
                Me.WizardPageSelectDatabase.AllowNext = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads each file listed in `CheckedListBoxCsvFiles`, or only those in `_selectedCsvFiles`
    ''' when `LoadWholeArchive` is off. It extracts zip archives into the workspace folder, reads
    ''' each file with `readCsvFile`, updates progress and a completion estimate, and stops at the
    ''' first cancellation.
    ''' </summary>
    Private Sub loadData(ByVal dataFolder As String, ByVal limitToSelection As Boolean, ByVal selectedFiles As List(Of String))
        Dim totalfiles As Integer
        Dim filename As String
        Dim fileNo As Integer
        Dim fileStopwatch As Stopwatch
        Dim elapsedMinutes As Double

        If _databaseType = Enums.databaseType.Postgis Or
         _databaseType = Enums.databaseType.Oracle Or
         _databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005 Then

            ' Judging by the log text, -1 means one transaction per whole file, 0 means no
            ' transactions, and a positive value is a row count.
            If _transactionSize = -1 Then _log.Write("Transaction size = whole file")
            If _transactionSize = 0 Then _log.Write("Transaction size = none")
            If _transactionSize > 0 Then _log.Write(String.Format("Transaction size = {0}", _transactionSize))
            If _databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005 Then
                ' Bulk copy is logged as True only when transactions are in use and the checkbox
                ' is ticked.
                _log.Write(String.Format("Bulk copy = {0}", _transactionSize <> 0 And CheckBoxBulkCopy.Checked))
            End If
        End If

        ' A command-line run resets its exit code to 0 once loading starts.
        If _gvRunFromCommandLine Then _exitCode = 0

        'Need to initialise at this point in case it is run from the command line
        _loadStatus = Enums.loadStatus.inProgress

        If Not (_addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2) Then
            ' Non-premium products load into a single table, whose name is taken from the spatial
            ' table combo box.
            _addressBaseTables(0).name = Me.ComboBoxSpatialTables.Text
        End If

        If _databaseType = Enums.databaseType.SqlServer Or _databaseType = Enums.databaseType.SqlServer2005 Then

            ' When no target format has been chosen, the source product's format is used to read
            ' the column definitions.
            If _targetTableFormat = Enums.addressBase.no_file Then
                _targetTableFormat = _addressdata
            End If

            If Not readColumnsInfoFile(_targetTableFormat, _targetTableDefinitions, Nothing) Then
                Throw New Exception("Unable to read columns info file in LoadData")
            End If

            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                For i = 0 To _addressBaseTables.Count - 1
                    ' Each premium table gets a DataTable built from the definition at the same
                    ' index, so the definitions must be at least as many as the tables.
                    _addressBaseTables(i).td = makeDatatable(_targetTableDefinitions(i))
                Next
            Else
                _addressBaseTables(0).td = makeDatatable(_targetTableDefinitions(0))
            End If
        End If

        Me.LabelProgress.Text = "Progress.. "
        Me.LabelProgress.Visible = True
        Me.ListBoxLog.Visible = True
        ' DoEvents lets the labels repaint, because the load runs on the UI thread.
        Application.DoEvents()

        If _dropPremiumTables Then DropPremiumTables()

        ' If table setup fails, the progress display is hidden and the load is marked cancelled
        ' before any file is read.
        If Not setupTable() Then
            LabelProgress.Visible = False
            ListBoxLog.Visible = False
            _loadStatus = Enums.loadStatus.cancelled
            Exit Sub
        End If

        If _truncate Then
            truncateTables()
        End If

        setUpTsvectorColumns()

        Select Case _addressdata
            Case Enums.addressBase.standard, Enums.addressBase.plus, Enums.addressBase.standard_v2, Enums.addressBase.plus_v2
                Call CreateGazeteerView()
            Case Enums.addressBase.premium, Enums.addressBase.premium_v2
                CreatePremiumViews()
        End Select

        ' The total counts every listed file when the whole archive is loaded, otherwise only the
        ' ticked items. It feeds the "File n of m" label and the time estimate.
        totalfiles = Me.CheckedListBoxCsvFiles.Items.Count
        If Not My.Settings.LoadWholeArchive Then
            totalfiles = Me.CheckedListBoxCsvFiles.CheckedItems.Count
        End If

        fileNo = 0
        elapsedMinutes = 0
        For Each filename In Me.CheckedListBoxCsvFiles.Items
            Dim doLoad As Boolean = True
            If Not My.Settings.LoadWholeArchive Then
                ' Files are matched against `_selectedCsvFiles`, not against the list box's
                ' checked items.
                If Not IsInStringList(_selectedCsvFiles, filename) Then
                    doLoad = False
                End If
            End If

            If doLoad Then
                fileNo = fileNo + 1
                Me.LabelFileNo.Text = "File " & fileNo & " of " & totalfiles
                Me.LabelFileNo.Visible = True
                fileStopwatch = New Stopwatch
                fileStopwatch.Start()

                Dim abspath As String = ""
                Dim isZip As Boolean

                ' The file is treated as a zip archive when its last four characters, uppercased,
                ' are ".ZIP".
                isZip = (filename.ToUpper.Substring(filename.Length - 4, 4) = ".ZIP")

                If isZip Then

                    Me.LabelProgress.Text = "Extracting " & filename
                    Application.DoEvents()
                    _log.WriteWithTime("Extracting:" & filename)
                    Try

                        Using zip = ZipFile.Read(dataFolder & "\" & filename) 'Perform the extraction and record filename
                            ' Only the first entry of the archive is extracted, overwriting any
                            ' earlier copy in the workspace folder, and `abspath` then points at
                            ' it.
                            zip.Entries(0).Extract(_workspaceFolder, ExtractExistingFileAction.OverwriteSilently)
                            abspath = (_workspaceFolder & "\" & zip.Entries(0).FileName)
                        End Using

                    Catch ex As Exception
                        MyMsgBox("Unable to extract file from archive:" & vbNewLine & ex.Message, MsgBoxStyle.Critical, _appName)
                        _loadStatus = Enums.loadStatus.cancelled
                        _log.Write("Load aborted: " & ex.Message)
                        AddToLog("Load aborted")
                        ' An extraction failure cancels the load and leaves the loop without
                        ' reading this file.
                        Exit For
                    End Try

                Else
                    abspath = (dataFolder & "\" & filename)
                End If

                Me.LabelProgress.Text = "Loading addresses from " & filename
                Application.DoEvents()

                _log.WriteWithTime("Reading:" & filename)

                If _geoChunked Then
                    ' When the table existed before this run, rows for this tile are deleted
                    ' first, so reloading a tile replaces its data instead of adding to it.
                    _tileName = GetTileNameFromFileName(filename)
                    If Not _tableCreatedInThisRun Then
                        'If the table already existed then delete any data for the current tile prior to importing data
                        'If the table was created in this run, then this is not required.
                        deleteRecordsForTile()
                    End If
                End If

                ' A failed read only marks the load cancelled, so the timing and cleanup below
                ' still run before the loop exits.
                If Not readCsvFile(abspath) Then
                    _loadStatus = Enums.loadStatus.cancelled
                End If


                Me.LabelProgress.Text = ""
                fileStopwatch.Stop()

                If isZip Then

                    Try
                        ' Errors deleting the extracted copy are ignored, so cleanup never stops
                        ' the load.
                        System.IO.File.Delete(abspath)
                    Catch ex As Exception
                        ' do nothing - continue as per usual
                    End Try
                End If

                ' The total elapsed minutes of all files loaded so far, including extraction time.
                elapsedMinutes = elapsedMinutes + fileStopwatch.Elapsed.TotalMinutes

                ' update the estimated completion date time
                If totalfiles > 1 Then
                    Dim minutesRemaining As Double
                    Dim estimatedCompletionTime As DateTime
                    ' The average time per file so far is multiplied by the files left. For
                    ' example, 10 minutes after 2 of 5 files gives (10 / 2) * 3 = 15 minutes.
                    minutesRemaining = (elapsedMinutes / fileNo) * (totalfiles - fileNo)
                    ' OLE Automation dates count in days, so dividing minutes by 1440 turns them
                    ' into a fraction of a day.
                    estimatedCompletionTime = DateTime.FromOADate(Now.ToOADate + (minutesRemaining / 1440))
                    Me.LabelFinishPageHelp.Text = "Estimated completion: " & FormatDateTime(estimatedCompletionTime, DateFormat.LongDate) &
                    " - " & FormatDateTime(estimatedCompletionTime, DateFormat.LongTime)
                    Application.DoEvents()
                End If

            End If

            ' This check runs for skipped files too, so the loop ends as soon as any step has
            ' cancelled.
            If _loadStatus = Enums.loadStatus.cancelled Then Exit For
        Next

        Me.LabelFinishPageHelp.Text = ""
        Application.DoEvents()
        Me.LabelFileNo.Visible = False
        If _loadStatus <> Enums.loadStatus.cancelled Then
            ' Indexes are built only for a table created in this run or one flagged for
            ' rebuilding, and only when the load was not cancelled.
            If _tableCreatedInThisRun Or _indexesToBeRebuilt Then CreateIndexes()
            If (_addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2) AndAlso Me.CheckBoxCreatePremiumInterfaceTable.Checked Then
                CreatePremiumInterfaceTable()
            End If
        End If
        ' The status is set to complete whichever way the loop ended.
        _loadStatus = Enums.loadStatus.complete
        LabelProgress.Visible = False
        Application.DoEvents()
        ' Next on the finish page is disabled once loading has finished.
        Me.FinishPage1.AllowNext = False
    End Sub

End Class
