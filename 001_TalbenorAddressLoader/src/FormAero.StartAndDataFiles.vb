' Drives the first two pages of the loader wizard: it picks the work and data folders, either from
' command-line arguments or from saved settings, then lists the zip and csv files in the data
' folder. It works out the address data format by reading only the first line of the first file
' found. Fields on the form carry state from page to page: the work folder, the detected format
' and column positions, the chunking type and the load status. Closing, cancelling and page moves
' all check that load status. A command-line run exits with the same exit code on any bad folder,
' and it moves through the pages itself with NextPage.
Imports Ionic.Zip
Imports AeroWizard
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    Dim _appName As String = "Talbenor Address Loader"
    ''' <summary>
    ''' Names the user has ticked. IsInStringList compares against it without regard to case when
    ''' the file list is rebuilt, and ButtonBrowseZip_Click clears it whenever the data folder is
    ''' chosen again.
    ''' </summary>
    Dim _selectedCsvFiles As New List(Of String)
    Dim _databaseType As Enums.databaseType = Enums.databaseType.None
    Dim _addressdata As Enums.addressBase = Enums.addressBase.None
    Dim _connectionString As String = ""
    Dim _exceptionMessage As String = ""
    Dim _tableCreatedInThisRun As Boolean = False
    Dim _indexesToBeRebuilt As Boolean = False
    ''' <summary>
    ''' Column positions for change type and coordinates. They stay -1 until populateCheckListBox
    ''' copies them from the column map built for the detected format.
    ''' </summary>
    Dim _colIndexChangeType As Integer = -1
    Dim _colIndexXcoord As Integer = -1
    Dim _colIndexYcoord As Integer = -1
    Dim _workspaceFolder As String = ""
    Dim _addressBaseTables As New List(Of tableInfo)
    Dim _tablesInSchema As New List(Of String)
    Dim _createPremiumTables As Boolean = False
    Dim _dropPremiumTables As Boolean = False
    Dim _recordMappings As New List(Of recordMapping)
    Dim _allowFdb As Boolean = True
    Dim _fileDatabaseName As String = ""
    Dim _fileDatabaseNew As Boolean = False
    Dim _turnOffCheck As Boolean = False
    Dim _cryptoKey As String = "<crypto-key>"
    Dim _lpiAddressColumn As String = "lpiaddress"
    Dim _dpAddressColumn As String = "dpaddress"
    Dim _fcHash As New Hashtable(1000)
    Dim _truncate As Boolean = False
    Dim _truncateQuestion As String = "Truncating will remove all existing address data. Are you sure you want to do this?"
    Dim _finishPageTransactionText As String = "Data error caused transaction rollback - data has been discarded. Run without transactions to load maximum amount of data possible."
    ''' <summary>
    ''' Drives closing and cancelling. While it is inProgress, a close or cancel only marks it
    ''' cancelled, or asks first; in the other states the form closes normally.
    ''' </summary>
    Dim _loadStatus As Enums.loadStatus = Enums.loadStatus.notStarted
    Dim _targetTableFormat As Enums.addressBase = Enums.addressBase.None
    Dim _upgradeTableToFormat As Enums.addressBase = Enums.addressBase.None
    Dim _upgradeSqlToFormat As Enums.addressBase = Enums.addressBase.None
    Dim _targetTableDefinitions As New List(Of tableInfo)
    Dim _noOsgbCoordsCounter As Integer = 0
    Dim _transactionSize As Integer = 0
    ''' <summary>
    ''' Passed to Environment.Exit on every early stop in this file, such as a missing folder or a
    ''' failed licence check.
    ''' </summary>
    Dim _exitCode As Integer = 2
    ''' <summary>
    ''' Set from the first data file's name in populateCheckListBox and assumed to hold for every
    ''' file in the folder.
    ''' </summary>
    Dim _geoChunked As Boolean = False
    Dim _nonGeoChunkedCou As Boolean = False

    ''' <summary>
    ''' The log is created before the argument parser because the parser takes it. Any supplied
    ''' arguments switch the form into a hidden, unattended run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _log = New Logfile()
        _cla = New CommandLineArgumentsParser(_log)
        _gvRunFromCommandLine = _cla.ArgumentsSupplied
        'If the workfolder doesnt exist then error - could be user error when typing the name so need to know
        'data folder is checked later
        If _gvRunFromCommandLine Then
            ' Checked here, before the licence check and before any page shows, so the log can be
            ' pointed at the supplied folder from the start. WizardPage1_Initialize checks the
            ' same argument again.
            Dim argIndex As Integer = _cla.FindMatchSupplied("workfolder")
            If argIndex > -1 Then
                Dim workFolder As String = _cla.Arguments(argIndex).SuppliedValue
                If String.IsNullOrWhiteSpace(workFolder) Or Not Directory.Exists(workFolder) Then
                    MsgBox("-workFolder's nominated folder does not exist", vbExclamation)
                    Environment.Exit(_exitCode)
                End If
                _log.LogfileFolder = workFolder
            End If
            Me.ShowInTaskbar = False
            Me.Visible = False
        End If
        'licence check runs in this instance of program
        If Not LicenceCheck() Then Environment.Exit(_exitCode)
        readFeatureCodeDefinitions()
    End Sub
    Private Sub FormAero_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' If the user confirms, only the status changes and the close goes ahead. The log is
        ' closed only in the branch where no load is running.
        If _loadStatus = Enums.loadStatus.inProgress Then
            If MessageBox.Show("Do you want to terminate this data load", _appName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                _loadStatus = Enums.loadStatus.cancelled
            Else
                e.Cancel = True
            End If
        Else
            _log.Close()
        End If
    End Sub
    Private Sub FormAero_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Wizard1.Title = _appName
        ' The saved position is kept only if it lies inside the primary screen's bounds; otherwise
        ' it moves to (100,100). For example, a saved (-500,200) fails the X test and is reset. A
        ' spot on a second monitor also falls outside these bounds and is reset.
        Dim p As Point = My.Settings.ScreenPosition
        Dim areaRC As Rectangle = Screen.PrimaryScreen.Bounds

        If p.X < areaRC.X Or p.Y < areaRC.Y Or p.X >= areaRC.Right Or p.Y >= areaRC.Bottom Then
            p.X = 100
            p.Y = 100
        End If
        Me.Location = p
        Me.StartPosition = FormStartPosition.Manual
        ' Allows shrinking to three quarters of the design size; an 800x600 form can go down to
        ' 600x450.
        Me.MinimumSize = New Size(CInt(Me.Size.Width * 0.75), CInt(Me.Size.Height * 0.75))

        Me.Wizard1.FinishButtonText = "Start"
    End Sub

    Private Sub WizardControl1_Cancelling(sender As Object, e As CancelEventArgs) Handles Wizard1.Cancelling
        ' The window position is saved only when no load is running. A cancel during a load just
        ' flags cancelled and turns the button into Close, so a second click ends up in this
        ' branch.
        If _loadStatus = Enums.loadStatus.notStarted Or _loadStatus = Enums.loadStatus.complete Or _loadStatus = Enums.loadStatus.cancelled Then
            My.Settings.ScreenPosition = Me.Location
            My.Settings.Save()

            Try
                Me.Close()
            Catch ex As Exception

            End Try
        ElseIf _loadStatus = Enums.loadStatus.inProgress Then
            _loadStatus = Enums.loadStatus.cancelled
            Me.LabelFinishPageHelp.Text = "Cancel was clicked"
            Me.Wizard1.CancelButtonText = "Close"
        End If
    End Sub


    Private Sub WizardControl1_SelectedPageChanged(sender As Object, e As EventArgs) Handles Wizard1.SelectedPageChanged
    End Sub

    Private Sub WizardPage1_Commit(sender As Object, e As WizardPageConfirmEventArgs) Handles WizardPage1.Commit
        ' Reset to Default in WizardPage2's Finally block and on the paths through
        ' populateCheckListBox.
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Private Sub WizardPage1_Initialize(sender As Object, e As WizardPageInitEventArgs) Handles WizardPage1.Initialize
        ' In a command-line run every value comes from the arguments, and the page moves on by
        ' itself. A missing or nonexistent data folder ends the process, whereas a missing work
        ' folder falls back to the application data folder.
        If _gvRunFromCommandLine Then
            Dim suppliedFolder As String = Nothing
            Dim argIndex As Integer = -1
            'workfolder
            argIndex = _cla.FindMatchSupplied("workfolder")
            If argIndex > -1 Then
                suppliedFolder = _cla.Arguments(argIndex).SuppliedValue
                If String.IsNullOrWhiteSpace(suppliedFolder) Or Not Directory.Exists(suppliedFolder) Then
                    MyMsgBox("-workFolder's nominated folder does not exist", vbExclamation, "")
                    Environment.Exit(_exitCode)
                End If
                Me.TextBoxWorkspaceFolder.Text = _cla.Arguments(argIndex).SuppliedValue
                _workspaceFolder = TextBoxWorkspaceFolder.Text
                _log.LogfileFolder = TextBoxWorkspaceFolder.Text
                Me.RadioButtonWorkspaceOther.Checked = True
            Else
                'no workfolder specified - use appdata
                _workspaceFolder = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), Application.ProductName)
                ' CreateDirectory does nothing if the folder already exists, so it only fails on a
                ' real problem such as denied access.
                Try
                    System.IO.Directory.CreateDirectory(_workspaceFolder)
                Catch ex As Exception
                    MyMsgBox("Unable to create work folder: " & ex.Message, vbExclamation, "")
                    Environment.Exit(_exitCode)
                End Try
                Me.RadioButtonWorkspaceAppData.Checked = True
            End If
            'data folder - must be specified
            argIndex = _cla.FindMatchSupplied("datafolder")
            If argIndex > -1 Then
                suppliedFolder = _cla.Arguments(argIndex).SuppliedValue
                If String.IsNullOrWhiteSpace(suppliedFolder) Or Not Directory.Exists(suppliedFolder) Then
                    MyMsgBox("-dataFolder has not been specified or the nominated folder does not exist", vbExclamation, "")
                    Environment.Exit(_exitCode)
                End If
                Me.TextBoxZipFile.Text = suppliedFolder
            Else
                MyMsgBox("-dataFolder has not been specified", vbExclamation, "")
                Environment.Exit(_exitCode)
            End If
            _log.Write("-dataFolder:" & """" & Me.TextBoxZipFile.Text & """")
            Me.Wizard1.NextPage()
        Else
            'dont run a licence check here if gui is to be used - it should have been checked earlier
            Dim allowNextBitsOk As Boolean = False
            Me.TextBoxZipFile.Text = My.Settings.ZipFile
            If Me.TextBoxZipFile.Text.ToLower <> "none selected" Then
                Try
                    If Directory.Exists(Me.TextBoxZipFile.Text) Then allowNextBitsOk = True
                Catch ex As Exception

                End Try
            End If
            If My.Settings.UseAppData Then
                Me.RadioButtonWorkspaceAppData.Checked = True
            Else
                Me.RadioButtonWorkspaceOther.Checked = True
            End If
            Me.ToolTip1.SetToolTip(Me.RadioButtonWorkspaceAppData, Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), Application.ProductName))
            ' A saved work folder that no longer exists is cleared from the settings, so the
            ' textbox starts empty and Next stays disabled.
            If My.Settings.WorkspaceFolder <> "" Then
                If Directory.Exists(My.Settings.WorkspaceFolder) Then
                    Me.TextBoxWorkspaceFolder.Text = My.Settings.WorkspaceFolder
                Else
                    My.Settings.WorkspaceFolder = ""
                    My.Settings.Save()
                End If
            End If
            If Me.RadioButtonWorkspaceOther.Checked And Me.TextBoxWorkspaceFolder.Text = "" Then allowNextBitsOk = False
            Me.WizardPage1.AllowNext = allowNextBitsOk
        End If
    End Sub

    Private Sub ButtonBrowseZip_Click(sender As Object, e As EventArgs) Handles ButtonBrowseZip.Click
        Me.FolderBrowserDialog1.Description = "Select the folder of (zipped) csv files"
        Me.FolderBrowserDialog1.ShowNewFolderButton = True
        ' Only text that looks like a path, with a backslash, is used as the dialog's starting
        ' folder, so the "None selected" placeholder is never passed in.
        If Me.TextBoxZipFile.Text.Contains("\") Then
            Me.FolderBrowserDialog1.SelectedPath = Me.TextBoxZipFile.Text
        End If
        ' Next needs both a data folder and a work folder; the application data option counts as a
        ' work folder. If the dialog is cancelled, the previous state is kept unless the box is
        ' empty or still shows the placeholder.
        If Me.FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Me.TextBoxZipFile.Text = Me.FolderBrowserDialog1.SelectedPath
            If Me.RadioButtonWorkspaceAppData.Checked Then
                Me.WizardPage1.AllowNext = True
            ElseIf Me.TextBoxWorkspaceFolder.Text <> "" Then
                Me.WizardPage1.AllowNext = True
            Else
                Me.WizardPage1.AllowNext = False
            End If
        ElseIf Me.TextBoxZipFile.Text = "None selected" Or Me.TextBoxZipFile.Text = "" Then
            Me.WizardPage1.AllowNext = False
        End If
        ' Saved even when the dialog was cancelled, in which case it saves the unchanged text.
        My.Settings.ZipFile = Me.TextBoxZipFile.Text
        My.Settings.Save()
        'if user has changed the folder/file then clear the selectedcsvfiles list
        _selectedCsvFiles.Clear()
    End Sub

    Private Sub getZipEntries(zipfilename As String)
        Using zip As ZipFile = ZipFile.Read(zipfilename)
            For Each e As ZipEntry In zip
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns False only when the first file cannot be read. An unrecognised format still returns
    ''' True but leaves the format as None, so Next on page 2 stays disabled.
    ''' </summary>
    Private Function populateCheckListBox(dataFolder As String) As Boolean
        CheckedListBoxCsvFiles.Items.Clear()
        WizardPage2.AllowNext = False
        _addressdata = Enums.addressBase.None
        'we now may have several zip files - tile or COU based
        Dim dataFilePaths As New List(Of String)
        ' Zip files are listed ahead of csv files, so when a folder holds both, a zip is the file
        ' whose first line sets the format.
        BuildListOfFiles(dataFolder, False, "zip", dataFilePaths)
        Dim csvFilePaths As New List(Of String)
        BuildListOfFiles(dataFolder, False, "csv", csvFilePaths)
        If csvFilePaths.Count > 0 Then
            For Each fp In csvFilePaths
                dataFilePaths.Add(fp)
            Next
        End If
        Dim filesAdded As Integer = 0
        For Each csvFilepath In dataFilePaths
            Dim csvFileName As String = GetFileNameFromFullPath(csvFilepath)
            'dont assume file names will be consistent in format - so if any were geographically chunked then assume all are
            If filesAdded = 0 Then
                If GetTileNameFromFileName(csvFileName) <> "" Then
                    _geoChunked = True
                    Me.LabelChunkType.Text = "Geographic chunks (Tiles)"
                Else
                    _geoChunked = False
                    'not geo chunked so could be COU
                    If csvFileName.ToUpper.Contains("_COU_") Then
                        Me.LabelChunkType.Text = "Non geographic chunks (COU)"
                        _nonGeoChunkedCou = True
                    Else
                        Me.LabelChunkType.Text = "Non geographic chunks"
                        _nonGeoChunkedCou = False
                    End If
                End If
            End If
            filesAdded += 1
            ' Each item starts ticked if the user had selected that name before, ignoring case.
            CheckedListBoxCsvFiles.Items.Add(csvFileName, IsInStringList(_selectedCsvFiles, csvFileName))
            'get the format of the first file only
            If filesAdded = 1 Then
                Dim firstRecord As String = ""
                If csvFilepath.ToUpper.EndsWith(".ZIP") Then
                    Using zip As ZipFile = ZipFile.Read(csvFilepath)
                        If zip.Entries.Count > 0 Then
                            ' Used only by the fallback below, which extracts the first entry into
                            ' the work folder and reads it from disk.
                            Dim firstRecordFullPath As String = _workspaceFolder & "\" & zip.Entries(0).FileName
                            Try
                                Cursor.Current = Cursors.WaitCursor
                                'attempt to extract only the header and first record
                                Try
                                    ' The first entry is extracted whole into memory, but only its
                                    ' first 4097 bytes are scanned for the header line.
                                    Dim firstEntryStream As New IO.MemoryStream()
                                    zip.Entries(0).Extract(firstEntryStream)
                                    ' A VB array bound is the upper index, so this buffer holds
                                    ' 4097 bytes. The first line must end with a carriage return
                                    ' or line feed within those bytes.
                                    Dim bytesOfTheDocument(4096) As Byte
                                    firstEntryStream.Seek(0, SeekOrigin.Begin)
                                    firstEntryStream.Read(bytesOfTheDocument, 0, bytesOfTheDocument.Length)
                                    firstEntryStream.Close()
                                    firstEntryStream.Dispose()
                                    Dim encoding As New Text.UTF8Encoding
                                    Dim endOfFirstLine As Integer = 0
                                    For i = 0 To bytesOfTheDocument.Length - 1
                                        If Chr(bytesOfTheDocument(i)) = vbCr Or Chr(bytesOfTheDocument(i)) = vbLf Then
                                            endOfFirstLine = i
                                            Exit For
                                        End If
                                    Next
                                    ' Also thrown when the very first byte is CR or LF, because
                                    ' the index is then 0. Either way the fallback reads the line
                                    ' from disk.
                                    If endOfFirstLine = 0 Then Throw New IOException("First line end not found in buffer")
                                    firstRecord = encoding.GetString(bytesOfTheDocument, 0, endOfFirstLine)
                                Catch ex As Exception
                                    ' The entry name is checked before it is extracted to disk, so
                                    ' a name with ".." parts cannot write outside the work folder.
                                    If Not IsEntryInsideFolder(_workspaceFolder, zip.Entries(0).FileName) Then
                                        Throw New IOException("Archive entry path is outside the work folder: " & zip.Entries(0).FileName)
                                    End If
                                    zip.Entries(0).Extract(_workspaceFolder, ExtractExistingFileAction.OverwriteSilently)
                                    Dim infil As StreamReader = File.OpenText(firstRecordFullPath)
                                    firstRecord = infil.ReadLine
                                    infil.Close()
                                    ' The extracted copy is deleted once its first line is read,
                                    ' so the work folder keeps nothing from this probe.
                                    File.Delete(firstRecordFullPath)
                                End Try
                                Cursor.Current = Cursors.Default
                            Catch ex As Exception
                                Cursor.Current = Cursors.Default
                                MyMsgBox("Unable to extract file from archive:" & vbCrLf & ex.Message, vbCritical, _appName)
                                Return False
                            End Try
                        End If
                    End Using
                Else
                    Try
                        Dim infil As StreamReader = File.OpenText(csvFilepath)
                        firstRecord = infil.ReadLine
                        infil.Close()
                    Catch ex As Exception
                        MyMsgBox("Unable to read file:" & vbCrLf & ex.Message, vbCritical, _appName)
                        Return False
                    End Try
                End If
                Dim addressdataRecordParts As String() = ParseFields(firstRecord, ",")
                ' GetUpperBound is the field count minus one. So 25 fields means standard, 27
                ' standard v2, 72 plus and 77 plus v2.
                Select Case addressdataRecordParts.GetUpperBound(0)
                    Case 24 'standard
                        _addressdata = Enums.addressBase.standard
                    Case 26 'standard v2
                        _addressdata = Enums.addressBase.standard_v2
                    Case 71 'plus
                        _addressdata = Enums.addressBase.plus
                    Case 76 'plus v2
                        _addressdata = Enums.addressBase.plus_v2
                    Case Else
                        ' Any other width is treated as premium only when the first field is "10"
                        ' and an eighth field exists. The value 1 there means premium. The value
                        ' 2, or a dotted form that still parses as a number, such as "2.1", means
                        ' premium v2.
                        If addressdataRecordParts(0) = "10" And addressdataRecordParts.GetUpperBound(0) >= 7 Then
                            Dim d As Double = 0.0
                            If Double.TryParse(addressdataRecordParts(7), d) Then
                                If d = 1 Then _addressdata = Enums.addressBase.premium
                                If d = 2 Or Regex.IsMatch(addressdataRecordParts(7), "^2(\.\d+)*$") Then _addressdata = Enums.addressBase.premium_v2
                            End If
                        End If
                End Select
            End If
        Next
        ' Built even when the format is None; the column indexes and the label all come from this
        ' object.
        _addressBaseColumnNo = New addressBaseColumnNo(_addressdata)
        WizardPage2.AllowNext = _addressdata <> Enums.addressBase.None
        Me.LabelAddessType.Text = "Data Model: " & _addressBaseColumnNo.formatName
        _colIndexChangeType = _addressBaseColumnNo.change_type
        _colIndexXcoord = _addressBaseColumnNo.x_coordinate
        _colIndexYcoord = _addressBaseColumnNo.y_coordinate
        Return True
    End Function

    Private Sub WizardPage2_BeforeDisplay(sender As Object, e As EventArgs) Handles WizardPage2.Initialize
        ' A command-line run always loads every file and cannot go back. A failed listing ends the
        ' process.
        If _gvRunFromCommandLine Then
            WizardPage2.AllowBack = False
            Me.RadioButtonLoadAll.Checked = True
            If Not populateCheckListBox(Me.TextBoxZipFile.Text) Then
                MyMsgBox("Unable to get list of data files in " & Me.TextBoxZipFile.Text, vbExclamation, "")
                Environment.Exit(_exitCode)
            End If
            Wizard1.NextPage()
        Else
            Try
                If My.Settings.LoadWholeArchive Then
                    Me.RadioButtonLoadAll.Checked = True
                Else
                    Me.RadioButtonLoadSelected.Checked = True
                End If
                ' The work folder is settled before the files are listed, because a zip whose
                ' header cannot be read in memory is extracted into this folder.
                If Me.RadioButtonWorkspaceAppData.Checked Then
                    _workspaceFolder = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), Application.ProductName)
                    Try
                        System.IO.Directory.CreateDirectory(_workspaceFolder)
                        WizardPage2.AllowNext = True
                    Catch ex As Exception
                        MyMsgBox(ex.Message, vbCritical, _appName)
                        WizardPage2.AllowNext = False
                    End Try
                Else
                    _workspaceFolder = My.Settings.WorkspaceFolder
                    If _workspaceFolder = "" Or Not System.IO.Directory.Exists(_workspaceFolder) Then
                        MyMsgBox("Workspace folder has not been set", vbExclamation, _appName)
                        WizardPage2.AllowNext = False
                    End If
                End If
                _log.LogfileFolder = _workspaceFolder
                ' On a read failure the wizard returns to page 1 so another data folder can be
                ' chosen.
                If Not populateCheckListBox(Me.TextBoxZipFile.Text) Then
                    Wizard1.PreviousPage()
                End If
                ' Checked again after listing, since populateCheckListBox sets AllowNext from the
                ' format alone and would otherwise re-enable Next without a usable work folder.
                If _workspaceFolder = "" Or Not System.IO.Directory.Exists(_workspaceFolder) Then
                    WizardPage2.AllowNext = False
                End If
            Catch ex As Exception
                WizardPage2.AllowNext = False
                MyMsgBox(ex.Message, vbCritical, _appName)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
    Private Sub RadioButtonLoadAll_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonLoadAll.CheckedChanged
        If Me.RadioButtonLoadAll.Checked Then
            ' With Load all chosen the list is disabled, and the choice is saved straight away to
            ' become the default for the next GUI run.
            Me.CheckedListBoxCsvFiles.Enabled = False
        Else
            Me.CheckedListBoxCsvFiles.Enabled = True
        End If
        My.Settings.LoadWholeArchive = Me.RadioButtonLoadAll.Checked
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Returns True when the entry, once resolved against the base folder, stays under it. An empty
    ''' base folder means the current directory.
    ''' </summary>
    Private Function IsEntryInsideFolder(baseFolder As String, entryName As String) As Boolean
        Dim root As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        ' The trailing separator stops a sibling folder passing the prefix test. Without it, a
        ' root of C:\work would accept C:\work2\a.csv.
        If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then root &= Path.DirectorySeparatorChar
        ' Zip names use forward slashes, so they are changed to the local separator first.
        ' GetFullPath then collapses "..": for example "../x.csv" resolves to the parent folder
        ' and fails the test.
        Dim target As String = Path.GetFullPath(Path.Combine(root, entryName.Replace("/"c, Path.DirectorySeparatorChar)))
        Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Compares names without regard to case, so A.CSV matches a.csv. An empty list returns False
    ''' at once.
    ''' </summary>
    Private Function IsInStringList(sl As List(Of String), LookFor As String) As Boolean
        If sl.Count = 0 Then Return False
        Dim u As String = UCase(LookFor)
        For Each l In sl
            If u = UCase(l) Then Return True
        Next
        Return False
    End Function
End Class
