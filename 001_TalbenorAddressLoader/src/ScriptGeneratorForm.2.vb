' Walks the user or an automated run through picking a data folder, working out the product tier
' from the first data file's header, choosing a load route, and loading the chosen files.
' BrowseFolderClicked saves the folder in ConfigStore and clears SelectedFileNames.
' HandleNextClicked sets ExtractFolder and calls ReadPackageInfo, which fills the file list and
' sets HasSourceTag, IsFallbackFile, _licenseTier and _columnMap. RouteToNextPage sets
' _databaseKind and, for some modes, TargetFilePath and _connectionString. CollectFiles then runs
' the load and reads a stored mode value that decides between every listed file and only the
' ticked ones.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Ionic.Zip

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

    ''' <summary>
    ''' Page one may advance after a pick when radio two is checked, or otherwise only when text box
    ''' one is not empty. On cancel the text is left alone, and Next is disabled only when the box
    ''' is empty or holds one particular resource value.
    ''' </summary>
    Private Sub BrowseFolderClicked(
        ByVal sender As Object,
        ByVal e As System.EventArgs
    )
        GetFolderBrowser().Description = ResourceStrings.GetString(1018760414)
        GetFolderBrowser().ShowNewFolderButton = True
        ' The dialog starts at the current text only when it contains the same resource string
        ' that is later used to join folder and file names.
        If GetTextBoxTwo().Text.Contains(ResourceStrings.GetString(1018760424)) Then GetFolderBrowser().SelectedPath = GetTextBoxTwo().Text
        If GetFolderBrowser().ShowDialog() = DialogResult.OK Then
            GetTextBoxTwo().Text = GetFolderBrowser().SelectedPath
            If GetRadioTwo().Checked = True Then
                GetPageOne().AllowNext = True
            Else
                If GetTextBoxOne().Text <> String.Empty Then
                    GetPageOne().AllowNext = True
                Else
                    GetPageOne().AllowNext = False
                End If
            End If
        Else
            'user has hit the cancel button so nothing will have changed.
            'however, if the user has previously selected a valid location then do nothing, else grey-out the next button
            If (GetTextBoxTwo().Text = ResourceStrings.GetString(1018760220) Or GetTextBoxTwo().Text = String.Empty) Then
                GetPageOne().AllowNext = False
            End If
        End If
        ' Saved even after a cancel, so the stored value always matches the text box. The file
        ' names ticked for the old folder stop applying, so the list is cleared.
        ConfigStore.SetValue(ResourceStrings.GetString(1018760210), GetTextBoxTwo().Text)
        'files listed within the file list will change, so clear the file listing array
        SelectedFileNames.Clear()
    End Sub

    ''' <summary>
    ''' Returns False, after showing a message, only when the first file cannot be read. A header
    ''' that is not recognised still returns True but leaves the tier at None, which keeps page
    ''' two's Next disabled at the end.
    ''' </summary>
    Private Function ReadPackageInfo(ByVal folder As String) As Boolean
        'check that the supplied folder is valid, if files are to be sought from there.
        GetFileList().Items.Clear()
        GetPageTwo().AllowNext = False
        ' Resetting here means a folder with no usable first file ends with tier None rather than
        ' keeping the tier of an earlier folder.
        _licenseTier = TableTypes.TableType.None
        Dim files As List(Of String) = New List(Of String)
        CollectFiles(folder, False, ResourceStrings.GetString(1018760336), files)
        Dim extraFiles As New List(Of String)
        CollectFiles(folder, False, ResourceStrings.GetString(1018760350), extraFiles)
        ' Entries from the second pattern go after those from the first, so the single file whose
        ' header is read comes from the first group whenever that group is not empty.
        If extraFiles.Count > 0 Then
            For Each extraFile As String In extraFiles
                files.Add(extraFile)
            Next
        End If
        Dim fileCount As Integer = 0
        For Each filePath As String In files
            Dim fileName As String = ExtractGroup(filePath) 'get rid of path info
            ' The dataset label and flags come from the first file name only. A keyword found by
            ' ExtractUpperKeyword sets HasSourceTag. Otherwise IsFallbackFile depends on whether
            ' the upper-cased name contains a resource string.
            If fileCount = 0 Then
                If ExtractUpperKeyword(fileName) <> String.Empty Then
                    HasSourceTag = True
                    GetDatasetLabel().Text = ResourceStrings.GetString(1018760324)
                Else
                    HasSourceTag = False
                    If fileName.ToUpper.Contains(ResourceStrings.GetString(1018760356)) Then
                        GetDatasetLabel().Text = ResourceStrings.GetString(1018760528)
                        IsFallbackFile = True
                    Else
                        GetDatasetLabel().Text = ResourceStrings.GetString(1018760566)
                        IsFallbackFile = False
                    End If
                End If
            End If
            fileCount += 1
            ' Ticks survive a re-read of the same folder because the name is matched against
            ' SelectedFileNames without regard to case.
            GetFileList().Items.Add(fileName, ContainsIgnoreCase(Me.SelectedFileNames, fileName))
            If fileCount = 1 Then
                'only the first line of the first file is read - this should contain the product level
                Dim headerLine As String = String.Empty
                ' For a zipped first file, only entry 0 is looked at, and only when the archive
                ' has at least one entry.
                If filePath.ToUpper.EndsWith(ResourceStrings.GetString(1018760466)) Then
                    'the first file is zipped - unzip it
                    Using zip As ZipFile = ZipFile.Read(filePath)
                        If zip.Entries.Count > 0 Then
                            'must extract the zipped text file, in order to read it
                            Dim extractedPath As String = Me.ExtractFolder + ResourceStrings.GetString(1018760424) + zip.Entries(0).FileName
                            Try
                                Cursor.Current = Cursors.WaitCursor
                                'this next section of code (up to the Catch) extracts the first file from the zip
                                'without writing the unzipped content to disk
                                Try
                                    ' Copies entry 0 into memory and reads up to 4097 bytes, since
                                    ' New Byte(4096) allocates indices 0 to 4096. It then looks
                                    ' for the first byte whose character equals a resource string
                                    ' and decodes the bytes before it as UTF-8. Example: a match
                                    ' at byte 300 makes bytes 0 to 299 the header line.
                                    Dim stream As MemoryStream = New MemoryStream
                                    zip.Entries(0).Extract(stream)
                                    Dim bytes() As Byte = New Byte(4096) {}

                                    stream.Seek(0, SeekOrigin.Begin)
                                    stream.Read(bytes, 0, bytes.Length)
                                    stream.Close()
                                    stream.Dispose()

                                    Dim utf8 As New System.Text.UTF8Encoding
                                    Dim lineEnd As Integer = 0
                                    For x As Integer = 0 To bytes.Length
                                        If Chr(bytes(x)) = ResourceStrings.GetString(1018760473) Then
                                            lineEnd = x
                                            Exit For
                                        End If
                                    Next
                                    headerLine = utf8.GetString(bytes, 0, lineEnd)
                                Catch
                                    ' Any failure in the in-memory read falls through to this
                                    ' route. Entry 0 is written to ExtractFolder only if its name
                                    ' resolves inside that folder. It is then read for one line
                                    ' and deleted. The IOException is reported by the outer Catch.
                                    If Not IsEntryInsideFolder(Me.ExtractFolder, zip.Entries(0).FileName) Then Throw New IOException(zip.Entries(0).FileName)
                                    zip.Entries(0).Extract(Me.ExtractFolder, ExtractExistingFileAction.OverwriteSilently)
                                    Dim reader As StreamReader = File.OpenText(extractedPath)
                                    headerLine = reader.ReadLine
                                    reader.Close()
                                    File.Delete(extractedPath)
                                End Try

                                ' The wait cursor is reset on the success path here and on the
                                ' failure path below.
                                Cursor.Current = Cursors.Default
                            Catch ex As Exception
                                Cursor.Current = Cursors.Default
                                ' A False return makes HandleNextClicked step back a page, or end
                                ' an automated run with exit code 1.
                                Dialogs.ShowMessage(ResourceStrings.GetString(1018760449) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                                Return False
                            End Try
                        End If
                    End Using
                Else
                    Try
                        Dim reader As StreamReader = File.OpenText(filePath)
                        headerLine = reader.ReadLine
                        reader.Close()
                    Catch ex As Exception
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760658) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                        Return False
                    End Try
                End If

                ' The tier comes from the upper bound of the split fields. An upper bound of 24
                ' means 25 fields and gives standard, 26 gives standard_v2, 71 gives plus, and 76
                ' gives plus_v2. Failing those, a first field equal to a resource string and at
                ' least 8 fields send the check to field 7.
                Dim fields() As String = SplitLine(headerLine, ResourceStrings.GetString(1018760655))
                Dim lastField As Integer = fields.GetUpperBound(0)

                'the attribute count gives the product level
                If lastField = 24 Then
                    _licenseTier = TableTypes.TableType.standard
                ElseIf lastField = 26 Then
                    _licenseTier = TableTypes.TableType.standard_v2
                ElseIf lastField = 71 Then
                    _licenseTier = TableTypes.TableType.plus
                ElseIf lastField = 76 Then
                    _licenseTier = TableTypes.TableType.plus_v2
                ElseIf fields(0) = ResourceStrings.GetString(1018760695) And lastField >= 7 Then
                    Dim version As Double = 0
                    ' Field 7 must parse as a Double before either test runs. Example: "1" gives
                    ' premium and "2" gives premium_v2. Any other number gives premium_v2 only if
                    ' the regex matches it, and otherwise the tier stays None.
                    If Double.TryParse(fields(7), version) Then
                        If version = 1 Then _licenseTier = TableTypes.TableType.premium
                        If version = 2 Or Regex.IsMatch(fields(7), ResourceStrings.GetString(1018760700)) Then _licenseTier = TableTypes.TableType.premium_v2
                    End If
                End If
            End If
        Next
        ' The map is built even for tier None. Its description and three quotas are copied out for
        ' the later pages.
        _columnMap = New ColumnMap(_licenseTier)
        GetPageTwo().AllowNext = (_licenseTier <> TableTypes.TableType.None)
        GetLabelTwo().Text = ResourceStrings.GetString(1018760594) & _columnMap.GetDescription()
        PrimaryQuota = _columnMap.GetPrimaryQuota()
        SecondaryQuota = _columnMap.GetSecondaryQuota()
        TertiaryQuota = _columnMap.GetTertiaryQuota()
        Return True
    End Function

    ''' <summary>
    ''' Automated runs lock the back button, force radio four, and exit with code 1 if the folder
    ''' cannot be read. Interactive runs restore the radio choice and set ExtractFolder. Radio two
    ''' creates a new folder; otherwise the stored folder must exist. The log is then pointed at
    ''' ExtractFolder and the package is read.
    ''' </summary>
    Private Sub HandleNextClicked(
        ByVal sender As Object,
        ByVal e As System.EventArgs
    )
        If Dialogs.IsAutomated = True Then
            'running this page using automated command line - just check the file path specified is valid
            GetPageTwo().AllowBack = False
            GetRadioFour().Checked = True
            ' ReadPackageInfo has to run before NextPage because it sets _licenseTier, which the
            ' later pages branch on.
            If Not ReadPackageInfo(GetTextBoxTwo().Text) Then
                Dialogs.ShowMessage(String.Format(ResourceStrings.GetString(1018760577), GetTextBoxTwo().Text), MsgBoxStyle.Exclamation, String.Empty)
                ExitCode = 1
                Environment.Exit(ExitCode)
            End If
            GetWizard().NextPage(Nothing, False)
        Else
            Try
                ' The stored mode is written by OnModeCheckedChanged. When the key is missing, the
                ' default equals the value tied to radio four, so a first run selects that radio.
                If ConfigStore.GetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760778)) = ResourceStrings.GetString(1018760778) Then
                    GetRadioFour().Checked = True
                Else
                    GetRadioThree().Checked = True
                End If

                Dim folderValid As Boolean = True
                If GetRadioTwo().Checked = True Then
                    'the extract folder must be created
                    ExtractFolder = GetExtractFolderPath()
                    Try
                        Directory.CreateDirectory(Me.ExtractFolder)
                        GetPageTwo().AllowNext = True
                    Catch ex As Exception
                        Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Critical, _appTitle)
                        GetPageTwo().AllowNext = False
                        folderValid = False
                    End Try
                Else
                    ExtractFolder = ConfigStore.GetValue(ResourceStrings.GetString(1018760228), String.Empty)
                    If ExtractFolder = String.Empty Or Not Directory.Exists(ExtractFolder) Then 'must be a valid path
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760817), MsgBoxStyle.Exclamation, _appTitle)
                        GetPageTwo().AllowNext = False
                        folderValid = False
                    End If
                End If

                ' The log folder is set even when the folder check above has failed.
                Dialogs.Log.SetFolder(Me.ExtractFolder)

                'if reading the folder fails, the user goes back to the previous page
                If Not ReadPackageInfo(GetTextBoxTwo().Text) Then GetWizard().PreviousPage()
                ' ReadPackageInfo sets AllowNext from the tier alone, so a folder failure has to
                ' be applied again after that call.
                If Not folderValid Then GetPageTwo().AllowNext = False
            Catch ex As Exception
                Dialogs.ShowMessage(ex.Message, MsgBoxStyle.Critical, _appTitle)
                GetPageTwo().AllowNext = False
            Finally
                ' Resets the cursor on every path, including a wait cursor left over from
                ' ReadPackageInfo.
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Radio four disables the file list because every listed file will be loaded. Each choice is
    ''' stored as one of two resource values under the key that HandleNextClicked and CollectFiles
    ''' read back.
    ''' </summary>
    Private Sub OnModeCheckedChanged(
        ByVal sender As Object,
        ByVal e As System.EventArgs
    )
        If GetRadioFour().Checked Then
            GetFileList().Enabled = False
            ConfigStore.SetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760778))
        Else
            GetFileList().Enabled = True
            ConfigStore.SetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760729))
        End If
    End Sub

    ''' <summary>
    ''' A case-blind linear search using UCase on both sides. An empty list returns False before the
    ''' value is ever upper-cased.
    ''' </summary>
    Private Overloads Function ContainsIgnoreCase(
        ByVal items As List(Of String),
        ByVal value As String
    ) As Boolean
        If items.Count = 0 Then Return False
        Dim upperValue As String = UCase(value) 'force to upper case for comparison
        For Each item As String In items
            If upperValue = UCase(item) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds the full path of the folder, using the current directory when the folder is null or
    ''' empty, adds a trailing separator, and accepts the entry only if its combined full path
    ''' starts with that prefix, ignoring case. Example: base C:\x\ with entry ..\y.txt resolves to
    ''' C:\y.txt and is rejected, while a\b.txt resolves to C:\x\a\b.txt and is accepted. The
    ''' trailing separator keeps a sibling such as C:\xy from matching.
    ''' </summary>
    Private Function IsEntryInsideFolder(
        ByVal folder As String,
        ByVal entryName As String
    ) As Boolean
        Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath &= Path.DirectorySeparatorChar
        Dim targetPath As String
        Try
            ' An entry name that makes GetFullPath throw is treated as outside the folder.
            targetPath = Path.GetFullPath(Path.Combine(basePath, entryName))
        Catch
            Return False
        End Try
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Clears _databaseKind. Automated runs then map the lower-cased _settings.Mode to a database
    ''' kind and jump to its page, exiting with code 1 when the mode is missing or unknown.
    ''' Interactive runs send the user back when radio three is checked and nothing is ticked.
    ''' </summary>
    Private Sub RouteToNextPage(
        ByVal sender As Object,
        ByVal e As System.EventArgs
    )
        Me._databaseKind = TableTypes.DatabaseKind.None 'clear all user selections as field values will need re-setting
        If Dialogs.IsAutomated = True Then
            'running automatically - so execute the page using the values specified in the command line
            GetPageThree().AllowBack = False

            If Me._settings.Mode <> Nothing Then
                Select Case Me._settings.Mode.ToLower
                    Case ResourceStrings.GetString(1018760709)
                        Me._databaseKind = TableTypes.DatabaseKind.Supplemented
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760945), MsgBoxStyle.Information, String.Empty)
                        GetWizard().NextPage(GetPageSeven(), False)

                    Case ResourceStrings.GetString(1018760758)
                        Me._databaseKind = TableTypes.DatabaseKind.CleaningRequired
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760942), MsgBoxStyle.Information, String.Empty)
                        GetWizard().NextPage(GetPageFour(), False)

                    Case ResourceStrings.GetString(1018760736)
                        Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760836), MsgBoxStyle.Information, String.Empty)
                        GetWizard().NextPage(GetPageEight(), False)

                    ' Both mode values share this branch, and the second one also turns on
                    ' IsDeleteMode at 302.
                    Case ResourceStrings.GetString(1018760912), ResourceStrings.GetString(1018760903)
                        Me._databaseKind = TableTypes.DatabaseKind.Duplicate
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760864), MsgBoxStyle.Information, String.Empty)

                        Dim targetPath As String = Me._settings.LogPath
                        If targetPath = Nothing Then
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018761049), MsgBoxStyle.Critical, String.Empty)
                            ExitCode = 1
                            Environment.Exit(ExitCode)
                        End If

                        ' The resource-string suffix is added only when it is not already there,
                        ' so it never appears twice.
                        If Not targetPath.EndsWith(ResourceStrings.GetString(1018761057)) Then targetPath &= ResourceStrings.GetString(1018761057)
                        Me.TargetFilePath = targetPath
                        If Not String.IsNullOrWhiteSpace(Me.TargetFilePath) Then
                            Me.IsDeleteMode = (Me._settings.Mode.ToLower = ResourceStrings.GetString(1018760903))

                            Me._connectionString = ResourceStrings.GetString(1018760978) & Me.TargetFilePath

                            ' Delete mode removes an existing target file first, and a failed
                            ' delete exits with code 1. Otherwise the file must already exist. If
                            ' it does not, Mode is set to the delete-mode value and the wizard
                            ' steps back.
                            If Me.IsDeleteMode Then
                                If File.Exists(Me.TargetFilePath) Then
                                    Try
                                        File.Delete(Me.TargetFilePath)
                                    Catch ex As Exception
                                        Dialogs.ShowMessage(String.Format(String.Format(ResourceStrings.GetString(1018760996), 0), ex.Message), MsgBoxStyle.Critical, String.Empty)
                                        ExitCode = 1
                                        Environment.Exit(ExitCode)
                                    End Try
                                End If
                            Else
                                If Not File.Exists(Me.TargetFilePath) Then
                                    Dialogs.ShowMessage(String.Format(ResourceStrings.GetString(1018761165), targetPath), MsgBoxStyle.Exclamation, String.Empty)
                                    Dialogs.ShowMessage(ResourceStrings.GetString(1018761107), MsgBoxStyle.Information, String.Empty)
                                    Me._settings.Mode = ResourceStrings.GetString(1018760903)
                                    GetWizard().PreviousPage()
                                    Exit Sub
                                End If
                            End If

                            ' Premium tiers continue on page five, and every other tier continues
                            ' on page nine.
                            If Me._licenseTier = TableTypes.TableType.premium Or Me._licenseTier = TableTypes.TableType.premium_v2 Then
                                GetWizard().NextPage(GetPageFive(), False)
                            Else
                                GetWizard().NextPage(GetPageNine(), False)
                            End If
                        Else
                            Dialogs.ShowMessage(ResourceStrings.GetString(1018761049), MsgBoxStyle.Information, String.Empty)
                            ExitCode = 1
                            Environment.Exit(ExitCode)
                        End If

                    Case Else
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018761150), MsgBoxStyle.Critical, String.Empty)
                        ExitCode = 1
                        Environment.Exit(ExitCode)
                End Select
            Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018759242), MsgBoxStyle.Critical, String.Empty)
                ExitCode = 1
                Environment.Exit(ExitCode)
            End If
        Else
            'running interactively
            If GetRadioThree().Checked = True And GetFileList().CheckedItems.Count = 0 Then
                'no file has been selected, so stop the user from moving on
                Dialogs.ShowMessage(ResourceStrings.GetString(1018759189), MsgBoxStyle.Exclamation, _appTitle)
                ' With radio three only ticked files are loaded, so having none ticked would load
                ' nothing.
                GetWizard().PreviousPage()
            Else
                ' With no list view selection Next is disabled. A selection leaves AllowNext as it
                ' was.
                If GetListViewOne().SelectedItems.Count = 0 Then GetPageThree().AllowNext = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole load in order. It logs pending counts for some kinds and prepares definitions
    ''' and schemas for the supplementary v2 kinds. It then runs optional preparation and
    ''' ApplyScripts, whose failure quits, then optional DropTables, the schema and the tier
    ''' scripts. Each file is imported next, followed by updates and migration. RunState ends as
    ''' Concluded.
    ''' </summary>
    Private Sub CollectFiles(
        ByVal folder As String,
        ByVal recurse As Boolean,
        ByVal files As List(Of String)
    )
        If Me._databaseKind = TableTypes.DatabaseKind.CleaningRequired _
        Or Me._databaseKind = TableTypes.DatabaseKind.Supplemented _
        Or Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2 _
        Or Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2Update Then
            ' The values -1, 0 and positive counts each log a different line. Other negative
            ' values log nothing.
            Select Case Me.PendingCount
                Case -1
                    Dialogs.Log.WriteLine(ResourceStrings.GetString(1018759231))
                Case 0
                    Dialogs.Log.WriteLine(ResourceStrings.GetString(1018759363))
                Case Is > 0
                    Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018759421), Me.PendingCount))
            End Select

            If Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2 Or Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2Update Then
                ' Logs True only when the pending count is not zero and the include box is
                ' checked.
                Dialogs.Log.WriteLine(String.Format(ResourceStrings.GetString(1018759326), (Me.PendingCount <> 0) And GetIncludeCheckBox().Checked))
            End If
        End If

        If Dialogs.IsAutomated Then Me.ExitCode = 0

        Me.RunState = TableTypes.ExportMode.AutoLoad

        ' Tiers other than premium take their version from the text box, and it is applied to the
        ' first table only.
        If Me._licenseTier <> TableTypes.TableType.premium And Me._licenseTier <> TableTypes.TableType.premium_v2 Then _tables(0).SetVersion(GetCurrentVersionBox().Text)

        If Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2 Or Me._databaseKind = TableTypes.DatabaseKind.SupplementaryV2Update Then
            ' When no edition was requested, the detected tier is used.
            If Me.RequestedEdition = TableTypes.TableType.None Then Me.RequestedEdition = Me._licenseTier
            If Not LoadDefinitions(Me.RequestedEdition, Me.SelectedProfiles, Nothing) Then Throw New Exception(ResourceStrings.GetString(1018759344))
            If Me._licenseTier = TableTypes.TableType.premium Or Me._licenseTier = TableTypes.TableType.premium_v2 Then
                ' Premium pairs _tables(x) with SelectedProfiles(x), so SelectedProfiles must have
                ' at least as many entries as _tables.
                For x As Integer = 0 To _tables.Count - 1
                    _tables(x).Schema = BuildTableSchema(SelectedProfiles(x))
                Next
            Else
                _tables(0).Schema = BuildTableSchema(SelectedProfiles(0))
            End If
        End If

        GetFileLoadLabel().Text = ResourceStrings.GetString(1018759495)
        GetFileLoadLabel().Visible = True
        GetProgressPanel().Visible = True
        ' Lets the labels and panel paint before the long-running steps begin.
        Application.DoEvents()

        If Me.RunPreparation Then ExecuteTableScripts()

        ' On failure the progress controls are hidden and the method returns with RunState still
        ' Quit, without reaching the Concluded line.
        If Not ApplyScripts() Then
            GetFileLoadLabel().Visible = False
            GetProgressPanel().Visible = False
            Me.RunState = TableTypes.ExportMode.Quit
            Exit Sub
        End If

        If Me.RunPostProcessing Then DropTables()

        EnsureSchemaExists()

        ' Standard and plus tiers get view scripts and premium tiers get relation scripts. Tier
        ' None gets neither.
        Select Case Me._licenseTier
            Case TableTypes.TableType.standard, TableTypes.TableType.plus, TableTypes.TableType.standard_v2, TableTypes.TableType.plus_v2
                CreateViewScripts()

            Case TableTypes.TableType.premium, TableTypes.TableType.premium_v2
                GenerateRelationScripts()

        End Select

        ' Counts every listed file in load-all mode and only the ticked files otherwise. This
        ' total drives the progress text and the finish estimate.
        Dim totalFiles As Integer = GetFileList().Items.Count
        If ConfigStore.GetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760778)) <> ResourceStrings.GetString(1018760778) Then totalFiles = GetFileList().CheckedItems.Count
        Dim loadedFiles As Integer = 0

        'cycle through the loading of each file chosen by the user
        Dim elapsedMinutes As Double = 0
        For Each fileName As String In GetFileList().Items
            Dim loadFile As Boolean = True
            ' In list mode a file loads only if its name is in SelectedFileNames, compared without
            ' regard to case.
            If ConfigStore.GetValue(ResourceStrings.GetString(1018760787), ResourceStrings.GetString(1018760778)) <> ResourceStrings.GetString(1018760778) Then If Not ContainsIgnoreCase(SelectedFileNames, fileName) Then loadFile = False 'do not load an unchecked item
            If loadFile Then
                loadedFiles += 1
                GetProgressLabel().Text = ResourceStrings.GetString(1018759541) & loadedFiles & ResourceStrings.GetString(1018759521) & totalFiles : GetProgressLabel().Visible = True
                Dim watch As Stopwatch = New Stopwatch : watch.Start()
                Dim filePath As String = String.Empty
                ' Zips are detected by comparing the last four characters, upper-cased, with the
                ' same resource string ReadPackageInfo uses.
                Dim isZip As Boolean = (fileName.ToUpper.Substring(fileName.Length - 4, 4) = ResourceStrings.GetString(1018760466)) 'is the chosen file a single file, or zip?
                If isZip Then
                    'first, unzip the file that is stored inside of the chosen zip file
                    GetFileLoadLabel().Text = ResourceStrings.GetString(1018759532) & fileName

                    Application.DoEvents()
                    Dialogs.Log.WriteStatus(ResourceStrings.GetString(1018759426) & fileName)

                    Try
                        ' Only entry 0 is extracted, after the same inside-folder check. filePath
                        ' then points at the extracted copy, which is deleted after the import.
                        Using zip As ZipFile = ZipFile.Read(folder & ResourceStrings.GetString(1018760424) & fileName)
                            If Not IsEntryInsideFolder(ExtractFolder, zip.Entries(0).FileName) Then Throw New IOException(zip.Entries(0).FileName)
                            zip.Entries(0).Extract(ExtractFolder, ExtractExistingFileAction.OverwriteSilently)
                            filePath = Me.ExtractFolder & ResourceStrings.GetString(1018760424) & zip.Entries(0).FileName
                        End Using
                    Catch ex As Exception
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018760449) & ex.Message, MsgBoxStyle.Critical, _appTitle)
                        Me.RunState = TableTypes.ExportMode.Quit
                        Dialogs.Log.WriteLine(ResourceStrings.GetString(1018759472) & ex.Message)
                        AppendLog(ResourceStrings.GetString(1018759461))
                        Exit For
                    End Try
                Else
                    filePath = folder & ResourceStrings.GetString(1018760424) & fileName
                End If

                GetFileLoadLabel().Text = ResourceStrings.GetString(1018759640) & fileName 'load the file
                Application.DoEvents()
                Dialogs.Log.WriteStatus(ResourceStrings.GetString(1018759674) & fileName)

                ' With a source tag, each file sets _schemaName from its own keyword before it is
                ' imported.
                If HasSourceTag Then
                    Me._schemaName = ExtractUpperKeyword(fileName) 'get the table name
                    If Not Me.HasPendingUpdate Then ReportRowCounts()
                End If

                ' A failed import still runs the cleanup and timing below before the loop exits at
                ' the Quit check.
                If Not ImportFile(filePath) Then
                    'an error has occurred, so stop loading
                    Me.RunState = TableTypes.ExportMode.Quit
                End If

                GetFileLoadLabel().Text = String.Empty

                watch.Stop()
                'delete the unzipped file
                If isZip Then
                    Try
                        ' Any error while deleting the extracted copy is ignored, so it cannot
                        ' stop the load.
                        File.Delete(filePath)
                    Catch
                    End Try
                End If

                ' The finish estimate is the average minutes per loaded file times the files left,
                ' added to now as a fraction of a day (1440 minutes). Example: 3 of 5 loaded in 12
                ' minutes is 4 minutes each, so 2 left gives 8 minutes, or 8/1440 of a day.
                elapsedMinutes += watch.Elapsed.TotalMinutes
                If totalFiles > 1 Then
                    Dim remainingMinutes As Double = (elapsedMinutes / loadedFiles) * (totalFiles - loadedFiles)
                    Dim finishTime As Date = Date.FromOADate(Now.ToOADate + (remainingMinutes / 1440))
                    GetTimeLabel().Text = ResourceStrings.GetString(1018759653) & FormatDateTime(finishTime, DateFormat.LongDate) & ResourceStrings.GetString(1018759558) & FormatDateTime(finishTime, DateFormat.LongTime)
                    Application.DoEvents()
                End If
            End If
            If Me.RunState = TableTypes.ExportMode.Quit Then Exit For
        Next

        GetTimeLabel().Text = String.Empty : Application.DoEvents()
        GetProgressLabel().Visible = False

        ' Updates run only when there are pending updates or removals. Migration runs only for
        ' premium tiers with box three checked. Both are skipped after a quit.
        If Me.RunState <> TableTypes.ExportMode.Quit Then
            If Me.HasPendingUpdate Or Me.HasPendingRemoval Then RunDatabaseUpdates()
            If Me._licenseTier = TableTypes.TableType.premium Or Me._licenseTier = TableTypes.TableType.premium_v2 Then
                If GetCheckBoxThree().Checked = True Then RunMigration()
            End If
        End If
        'last update status so that the wizard knows it's ok to quit
        Me.RunState = TableTypes.ExportMode.Concluded
        GetFileLoadLabel().Visible = False
        Application.DoEvents()
        ' Page six cannot move forward once the load has finished.
        GetPageSix().AllowNext = False
    End Sub

End Class
