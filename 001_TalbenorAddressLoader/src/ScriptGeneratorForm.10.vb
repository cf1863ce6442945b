' Converts SQL text for the selected database kind, handles the wizard pages where the user picks
' or creates a target file or enters Oracle and SQL Server connection details, and opens and tests
' those connections. The form fields _databaseKind, _connectionString, TargetFilePath,
' _sqlConnection and _oleDbConnection tie these methods together. OnFileWizardNext must run first
' for file targets, because it sets _databaseKind and _connectionString, which ConvertSyntax,
' TestComConnection and OpenOleDbConnection then read. For SQL Server, ValidateServerConnection
' has to open _sqlConnection before FillDatabaseList can query it. When Dialogs.bManagedCode is
' set, the page handlers fill fields from _settings and move the wizard on without waiting for the
' user.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports AeroWizard
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits Form

#Region " Variables "

#End Region

    ''' <summary>
    ''' Strings passed to the database need to be transformed for the selected database kind
    ''' </summary>
    ''' <param name="sString">The string to be transformed</param>
    ''' <param name="bConActive">Set to True when the conditional replacement was applied</param>
    ''' <returns></returns>
    Private Function ConvertSyntax(ByVal sString As String, ByRef bConActive As Boolean) As String

        ' Reset first, so callers see False unless the Access branch finds its conditional text.
        ' Every other branch leaves the flag False.
        bConActive = False

        ' _databaseKind is set by OnFileWizardNext for file targets, so the rewrite rules depend
        ' on which file type the user picked.
        Select Case _databaseKind

            Case TableTypes.DatabaseKind.SqlServer

                ' SQL Server receives the statement unchanged, keeping the caller's casing.
                Return sString

            Case TableTypes.DatabaseKind.Access

                Dim sTemp As String
                ' String.Replace is case-sensitive, so the text is lowercased first; each search
                ' string then matches however the caller cased the statement.
                sTemp = sString.ToLower
                ' Two different search strings are mapped to the same replacement text for this
                ' database kind.
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018779964), ResourceStrings.GetString(1018780116))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780099), ResourceStrings.GetString(1018780116))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780147), ResourceStrings.GetString(1018780138))

                ' InStr with a binary compare returns a 1-based position, so a result above 0
                ' means found. The test is there only to raise bConActive, because Replace alone
                ' does nothing when the text is absent.
                If (InStr(sTemp, ResourceStrings.GetString(1018780055), CompareMethod.Binary) > 0) Then
                    sTemp = sTemp.Replace(ResourceStrings.GetString(1018780055), ResourceStrings.GetString(1018780032))
                    bConActive = True
                End If

                ' Access output is returned entirely in upper case, whatever case the replacement
                ' strings used.
                Return sTemp.ToUpper

            ' PostGis gets every PostgreSql rewrite, plus the extra one applied further down.
            Case TableTypes.DatabaseKind.PostgreSql, TableTypes.DatabaseKind.PostGis

                Dim sTemp As String
                sTemp = sString.ToLower
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018779964), ResourceStrings.GetString(1018780083))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780099), ResourceStrings.GetString(1018780083))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780147), ResourceStrings.GetString(1018780066))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018767250), ResourceStrings.GetString(1018780078))

                If (_databaseKind = TableTypes.DatabaseKind.PostGis) Then
                    sTemp = sTemp.Replace(ResourceStrings.GetString(1018780236), ResourceStrings.GetString(1018780283))
                End If

                ' Lowercased again so that any upper-case characters in the replacement strings
                ' are folded too.
                Return sTemp.ToLower

            Case TableTypes.DatabaseKind.Oracle

                Dim sTemp As String
                sTemp = sString.ToLower
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018779964), ResourceStrings.GetString(1018780266))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780099), ResourceStrings.GetString(1018780266))

                ' The size adjustment runs only when the text, after the two replacements above,
                ' begins with that same replacement string.
                If sTemp.StartsWith(ResourceStrings.GetString(1018780266)) Then
                    Dim m As Match
                    Dim iDocVal As Integer
                    Dim iZeros As Integer = 2
                    ' The regex pattern and the name of the group read below both come from the
                    ' resource table.
                    m = Regex.Match(sTemp, ResourceStrings.GetString(1018780181))
                    If (m.Groups(ResourceStrings.GetString(1018780215)).Success) Then
                        iDocVal = CInt(m.Groups(ResourceStrings.GetString(1018780215)).ToString)
                        ' Only values from 9 to 3999 are raised by iZeros. For example, a captured
                        ' 50 becomes 52, while 8 or 4000 stay as they are. String.Replace swaps
                        ' every occurrence of the captured digits in the statement.
                        If (iDocVal > 8) And (iDocVal < 4000) Then
                            sTemp = sTemp.Replace(m.Groups(ResourceStrings.GetString(1018780215)).ToString, CStr(iDocVal + iZeros))
                        End If
                    End If
                End If

                ' These replacements run after the size adjustment, so they cannot change what the
                ' regex matched.
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780147), ResourceStrings.GetString(1018780195))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780055), ResourceStrings.GetString(1018780374))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018765377), ResourceStrings.GetString(1018780357))
                sTemp = sTemp.Replace(ResourceStrings.GetString(1018780408), ResourceStrings.GetString(1018780395))

                ' Oracle output is returned in upper case, like Access.
                Return sTemp.ToUpper

            ' With no kind selected, the statement passes through unchanged.
            Case TableTypes.DatabaseKind.None

                Return sString

            ' Any kind not listed above, Sqlite included, shows an error and returns an empty
            ' string instead of a statement.
            Case Else
                Dialogs.ShowMessage(ResourceStrings.GetString(1018780313), MsgBoxStyle.Critical, _appTitle)
                Return String.Empty

        End Select

    End Function

    'Return the position of the named column in the table definition
    Private Function IndexOfItem(ByVal _structGazetteerFile As TableDefinition, ByVal sColumnName As String) As Integer

        ' Returns the zero-based position of the first column whose path matches, ignoring case,
        ' or -1 when none matches. For example, columns a, b, c and the name "B" give 1.
        Dim iCount As Integer = 0

        For Each column As ImportOptions In _structGazetteerFile.Columns

            ' Both sides are lowercased, so "Street" and "STREET" count as the same column.
            If column.GetPath().ToLower = sColumnName.ToLower Then
                Return iCount
            End If

            iCount += 1

        Next

        Return -1

    End Function


    ''' <summary>
    ''' Runs when the file page is confirmed. It acts only while no database kind is chosen yet, so
    ''' once an extension has set _databaseKind, later confirmations skip the dialogs.
    ''' </summary>
    Private Sub OnFileWizardNext(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs)

        ' The counter is cleared on every confirmation, even when no dialog is shown.
        PendingCount = 0

        'Is no database kind currently selected and is there an item selected in the listview
        If ((_databaseKind = TableTypes.DatabaseKind.None) AndAlso (GetListViewOne.SelectedItems.Count > 0)) Then

            ' The Tag of the selected item decides the mode: one tag value opens a Save dialog to
            ' create a new file, the other opens an existing file.
            If GetListViewOne.SelectedItems(0).Tag = ResourceStrings.GetString(1018762142) Then

                SaveFileDialog.Title = ResourceStrings.GetString(1018780507)
                SaveFileDialog.OverwritePrompt = True

                ' _skipPage chooses which file-type filter both dialogs offer.
                If (_skipPage) Then
                    SaveFileDialog.Filter = ResourceStrings.GetString(1018780513)
                Else
                    SaveFileDialog.Filter = ResourceStrings.GetString(1018780456)
                End If

                SaveFileDialog.FilterIndex = 0

                SaveFileDialog.OverwritePrompt = True

                Dim dlgRes As DialogResult = SaveFileDialog.ShowDialog()

                If dlgRes = DialogResult.OK Then

                    TargetFilePath = SaveFileDialog.FileName
                    ' IsDeleteMode marks that a new file is being created, as opposed to opening
                    ' an existing one.
                    IsDeleteMode = True

                    Try
                        ' The user has already confirmed overwriting through OverwritePrompt, so
                        ' an existing file is removed here, before anything is written.
                        If (System.IO.File.Exists(TargetFilePath)) Then
                            System.IO.File.Delete(TargetFilePath)
                        End If
                        ' The file extension alone sets the kind. A name matching neither
                        ' extension leaves _databaseKind as None and _connectionString empty.
                        If TargetFilePath.ToLower.EndsWith(ResourceStrings.GetString(1018761057)) Then
                            _databaseKind = TableTypes.DatabaseKind.Access
                        End If

                        If TargetFilePath.ToLower.EndsWith(ResourceStrings.GetString(1018780656)) Then

                            _databaseKind = TableTypes.DatabaseKind.Sqlite
                        End If

                    Catch ex As Exception

                        ' A failed delete skips the kind assignments, clears the path and mode,
                        ' and returns, so the page stays in its unselected state.
                        Dialogs.ShowMessage(ResourceStrings.GetString(1018780671) & ex.Message, MsgBoxStyle.Exclamation, _appTitle)
                        TargetFilePath = String.Empty
                        IsDeleteMode = False
                        Return

                    End Try

                    ' Only Access gets a connection string, made from a resource prefix plus the
                    ' file path. Sqlite keeps an empty one.
                    If _databaseKind = TableTypes.DatabaseKind.Access Then
                        _connectionString = ResourceStrings.GetString(1018760978) & TargetFilePath

                    Else
                        _connectionString = String.Empty

                    End If

                Else
                    ' Cancelling the dialog clears the path, the mode and the connection string,
                    ' so the next confirmation starts over.
                    TargetFilePath = String.Empty
                    IsDeleteMode = False
                    _connectionString = String.Empty

                End If

            ElseIf GetListViewOne.SelectedItems(0).Tag = ResourceStrings.GetString(1018762219) Then
                ' Opening an existing file is never delete mode.
                IsDeleteMode = False

                ' Cleared so that a name chosen earlier is not preselected in the dialog.
                OpenFileDialog.FileName = String.Empty

                OpenFileDialog.Title = ResourceStrings.GetString(1018780571)

                OpenFileDialog.CheckFileExists = True

                If (_skipPage) Then
                    OpenFileDialog.Filter = ResourceStrings.GetString(1018780513)
                Else
                    OpenFileDialog.Filter = ResourceStrings.GetString(1018780456)
                End If

                OpenFileDialog.FilterIndex = 0

                Dim dlgRes As DialogResult = OpenFileDialog.ShowDialog

                If dlgRes = DialogResult.OK Then
                    TargetFilePath = OpenFileDialog.FileName

                    ' As with a new file, the extension picks the kind. For Access the connection
                    ' string is built right away from the chosen path.
                    If TargetFilePath.ToLower.EndsWith(ResourceStrings.GetString(1018761057)) Then
                        _databaseKind = TableTypes.DatabaseKind.Access
                        _connectionString = ResourceStrings.GetString(1018760978) & TargetFilePath
                    End If

                    If TargetFilePath.ToLower.EndsWith(ResourceStrings.GetString(1018780656)) Then
                        _databaseKind = TableTypes.DatabaseKind.Sqlite
                        _connectionString = String.Empty
                    End If

                Else
                    ' Cancelling leaves _databaseKind as None, so the dialog appears again on the
                    ' next confirmation.
                    TargetFilePath = String.Empty
                    _connectionString = String.Empty

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Test whether the user can connect to Access Database file
    ''' </summary>
    ''' <returns></returns>
    Private Function TestComConnection() As Boolean

        ' Tries to open _connectionString and, if that fails, retries once after swapping one
        ' resource substring for another. The rewritten string stays in _connectionString whether
        ' or not the retry works.
        Dim oConnection As New DataLinkObject
        Dim bCanConnect As Boolean
        bCanConnect = False

        Try
            oConnection.Open(_connectionString)
            bCanConnect = True

        Catch ex As Exception

            'Try the alternative connection string prefix
            _connectionString = _connectionString.Replace(ResourceStrings.GetString(1018772809), ResourceStrings.GetString(1018772840))
            Try
                oConnection.Open(_connectionString)
                bCanConnect = True

            Catch exc As Exception
                bCanConnect = False
                Dialogs.ShowMessage(ResourceStrings.GetString(1018774601) & exc.Message, MsgBoxStyle.Critical, _appTitle)

            End Try

        End Try

        ' Only the local reference is released here. Nothing in this method closes the opened
        ' connection.
        oConnection = Nothing
        Return bCanConnect

    End Function

    ''' <summary>
    ''' Test whether the user can connect to Access Database file (OleDb version)
    ''' </summary>
    ''' <returns></returns>
    Private Function OpenOleDbConnection() As Boolean

        ' The OleDb connection is created once and takes the connection string in effect at that
        ' moment. Later calls reuse it and change its string only on the fallback path below.
        If IsNothing(_oleDbConnection) Then
            _oleDbConnection = New OleDbConnection
            _oleDbConnection.ConnectionString = _connectionString
        End If

        Try
            ' A connection that is already open counts as success and is not reopened.
            If _oleDbConnection.State <> ConnectionState.Open Then
                _oleDbConnection.Open()
            End If

            Return True

        Catch ex As Exception
            Try
                ' Uses the same prefix substitution as TestComConnection. The rewritten string is
                ' stored both in the field and on the connection, so later opens use it directly.
                _connectionString = _connectionString.Replace(ResourceStrings.GetString(1018772809), ResourceStrings.GetString(1018772840))
                _oleDbConnection.ConnectionString = _connectionString
                _oleDbConnection.Open()
                Return True

            Catch exc As Exception
                Dialogs.ShowMessage(ResourceStrings.GetString(1018772746) & exc.Message, MsgBoxStyle.Critical, _appTitle)
                Return False

            End Try

        End Try

    End Function

    ''' <summary>
    ''' Look up the code stored for the longest matching start of the key
    ''' </summary>
    ''' <returns></returns>
    Private Function LookupErrorCode(ByVal sKey As String) As Integer

        ' 7003 is returned when no prefix of the key is found in _cache, including when the key is
        ' empty and the loop never runs.
        Dim iCode As Integer = 7003

        ' Tries the longest prefix first and shortens it by one character each pass. For key
        ' "ABCD" it checks "ABCD", "ABC", "AB", then "A", so the most specific cached entry wins.
        For iLength As Integer = sKey.Length To 1 Step -1
            If Not IsNothing(_cache(sKey.Substring(0, iLength))) Then
                iCode = CInt(_cache(sKey.Substring(0, iLength)))
                Exit For
            End If
        Next

        Return iCode

    End Function

    Private Sub OnEmptyEvent(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Fills the Oracle page. With Dialogs.bManagedCode set, the values come from _settings and the
    ''' wizard moves on without waiting; otherwise they come from the saved settings and the user
    ''' must fill any missing field.
    ''' </summary>
    Private Sub OnOraclePageShowing(ByVal sender As Object, ByVal e As EventArgs)

        If Dialogs.bManagedCode Then

            ' Back is disabled because this path moves the wizard forward on its own.
            GetPageSeven.AllowBack = False

            ePWPOracleServer.Text = _settings.Password
            ePWPOracleUser.Text = _settings.Encoding
            ePWPOraclePassword.Text = _settings.Threads
            eOraTransactionSize.Text = _settings.Profile

            ' Premium tiers jump to page five, all others to page nine.
            If (_licenseTier = TableTypes.TableType.premium) Or (_licenseTier = TableTypes.TableType.premium_v2) Then
                MainWizardControl.NextPage(GetPageFive, False)
            Else
                MainWizardControl.NextPage(GetPageNine, False)
            End If

            ' A second advance is requested with no explicit target page, carrying the wizard on
            ' from the page it just reached.
            MainWizardControl.NextPage(Nothing, False)

        Else
            Dim oCipher As New DesStringCipher

            ' The stored password is decrypted with _passwordKey before being shown.
            Dim sPassword As String = oCipher.Decrypt(SettingsAccess.Settings.OraclePassword, _passwordKey)

            ePWPOraclePassword.Text = sPassword
            ePWPOracleServer.Text = SettingsAccess.Settings.OracleServer
            ePWPOracleUser.Text = SettingsAccess.Settings.OracleUser

            cbSavePassword.Checked = SettingsAccess.Settings.OracleSavePassword

            ' Filled only when empty, so a value already in the box survives revisits. Two stored
            ' values are mapped to display values, and anything else is copied as it is.
            If eOraTransactionSize.Text = String.Empty Then
                If SettingsAccess.Settings.OracleTransactionSize = ResourceStrings.GetString(1018769666) Then
                    eOraTransactionSize.Text = ResourceStrings.GetString(1018769675)
                ElseIf SettingsAccess.Settings.OracleTransactionSize = ResourceStrings.GetString(1018769720) Then
                    eOraTransactionSize.Text = ResourceStrings.GetString(1018764796)
                Else
                    eOraTransactionSize.Text = SettingsAccess.Settings.OracleTransactionSize
                End If
            End If

            ' Next is allowed only when server, user and password all hold text.
            If ePWPOraclePassword.Text <> String.Empty And ePWPOracleServer.Text <> String.Empty And ePWPOracleUser.Text <> String.Empty Then
                GetPageSeven.AllowNext = True
            Else
                GetPageSeven.AllowNext = False
            End If

            ' Here NextPage is only set, not followed, so the user still presses Next.
            If _licenseTier = TableTypes.TableType.premium Or _licenseTier = TableTypes.TableType.premium_v2 Or _licenseTier = TableTypes.TableType.premium_v2 Then
                GetPageSeven.NextPage = GetPageFive
            Else
                GetPageSeven.NextPage = GetPageNine
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the SQL Server page, either from _settings with an automatic advance, or from saved
    ''' settings with Next gated on the required fields.
    ''' </summary>
    Private Sub OnSqlServerPageShowing(sender As Object, e As EventArgs)

        If Dialogs.bManagedCode Then

            GetPageEight.AllowBack = False

            tbSqlServer.Text = _settings.Password

            ' A true value selects Windows authentication. Otherwise SQL authentication is used,
            ' with user and password taken from _settings.
            If CBool(_settings.Retries) Then
                cbWindowsAuthentication.Checked = True
            Else
                rbSqlAuthentication.Checked = True
                tbSqlUser.Text = _settings.Encoding
                tbSqlPassword.Text = _settings.Threads
            End If

            tbDatabase.Text = _settings.Timeout
            eSqlTransactionSize.Text = _settings.Profile

            If CBool(_settings.Delay) Then
                cbFlushDB.Checked = True
            End If

            ' Premium tiers jump straight to page five. Other tiers only get page nine set as the
            ' next page, and the advance at the end of this branch then moves there.
            If (_licenseTier = TableTypes.TableType.premium) Or (_licenseTier = TableTypes.TableType.premium_v2) Then
                MainWizardControl.NextPage(GetPageFive, False)
            Else
                GetPageEight.NextPage = GetPageNine
            End If

            MainWizardControl.NextPage(Nothing, False)

        Else

            ' Next starts disabled and is enabled below only when the fields that the chosen
            ' authentication needs are filled.
            GetPageEight.AllowNext = False

            If eSqlTransactionSize.Text = String.Empty Then
                If SettingsAccess.Settings.SqlServerTransactionSize = ResourceStrings.GetString(1018769666) Then
                    eSqlTransactionSize.Text = ResourceStrings.GetString(1018769675)
                ElseIf SettingsAccess.Settings.SqlServerTransactionSize = ResourceStrings.GetString(1018769720) Then
                    eSqlTransactionSize.Text = ResourceStrings.GetString(1018764796)
                Else
                    eSqlTransactionSize.Text = SettingsAccess.Settings.SqlServerTransactionSize
                End If
            End If


            ' In interactive mode the flush option always starts unchecked.
            cbFlushDB.Checked = False

            tbSqlServer.Text = SettingsAccess.Settings.SqlServerServer
            tbDatabase.Text = SettingsAccess.Settings.SqlServerDatabase
            tbSqlUser.Text = SettingsAccess.Settings.SqlServerUser

            ' The stored password is decrypted only when saving is enabled and a value was
            ' actually stored.
            If SettingsAccess.Settings.SqlServerSavePassword And SettingsAccess.Settings.SqlServerPassword <> String.Empty Then
                Dim oCipher As New DesStringCipher
                Dim sPassword As String = oCipher.Decrypt(SettingsAccess.Settings.SqlServerPassword, _passwordKey)
                tbSqlPassword.Text = sPassword
            End If

            If SettingsAccess.Settings.SqlServerSavePassword = True Then
                cbSqlSavePassword.Checked = True
            End If

            cbWindowsAuthentication.Checked = SettingsAccess.Settings.SqlServerUseWindowsSecurity

            ' Windows security needs only a server and a database, while SQL authentication also
            ' needs a user and a password. These are the same rules UpdateNextButtonState applies
            ' when the fields change.
            If SettingsAccess.Settings.SqlServerUseWindowsSecurity = True Then
                cbWindowsAuthentication.Checked = True

                If tbSqlServer.Text <> String.Empty And tbDatabase.Text <> String.Empty Then
                    GetPageEight.AllowNext = True
                End If

            Else
                rbSqlAuthentication.Checked = True

                If tbSqlUser.Text <> String.Empty And tbSqlPassword.Text <> String.Empty And tbSqlServer.Text <> String.Empty And tbDatabase.Text <> String.Empty Then
                    GetPageEight.AllowNext = True
                End If

            End If

            If (_licenseTier = TableTypes.TableType.premium) Or (_licenseTier = TableTypes.TableType.premium_v2) Then
                GetPageEight.NextPage = GetPageFive
            Else
                GetPageEight.NextPage = GetPageNine
            End If

            ' Servers are listed only when none was filled in, because the enumeration runs under
            ' a wait cursor.
            If tbSqlServer.Text = String.Empty Then
                FillServerList(tbSqlServer)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Populate the server combobox on the wizard form
    ''' </summary>
    ''' <param name="cb"></param>
    Private Sub FillServerList(ByVal cb As ComboBox)

        ' Lists the SQL Server data sources found on the network into the combo box. Enumeration
        ' errors are dropped, so the list may simply stay empty.
        Dim sItem As String
        Dim dTable As New DataTable

        cb.Items.Clear()
        cb.Text = String.Empty

        Try

            Cursor.Current = Cursors.WaitCursor

            'Get a list of the data sources
            dTable = Sql.SqlDataSourceEnumerator.Instance.GetDataSources

            For Each dRow As DataRow In dTable.Rows

                ' A row whose instance column is empty, or contains a given substring, is listed
                ' by server name alone. Other rows are listed as the server name, a separator and
                ' the instance name.
                If dRow.Item(ResourceStrings.GetString(1018774550)).ToString = String.Empty Or InStr(dRow.Item(ResourceStrings.GetString(1018774550)).ToString, ResourceStrings.GetString(1018774533), CompareMethod.Binary) > 0 Then
                    cb.Items.Add(dRow.Item(ResourceStrings.GetString(1018774577)))
                Else
                    cb.Items.Add(dRow.Item(ResourceStrings.GetString(1018774577)).ToString + ResourceStrings.GetString(1018760424) + dRow.Item(ResourceStrings.GetString(1018774550)).ToString)
                End If

            Next

        Catch ex As Exception

        Finally

            'Attempt to set the combobox to the last server
            If SettingsAccess.Settings.SqlServerServer <> String.Empty Then
                ' Runs in Finally, so the last used server is preselected even after a failed
                ' enumeration, provided it appears in the list.
                For Each sItem In cb.Items
                    If sItem = SettingsAccess.Settings.SqlServerServer Then
                        cb.Text = sItem
                        Exit For
                    End If
                Next
            End If

            Cursor.Current = Cursors.Default
            If dTable IsNot Nothing Then
                dTable.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Populate the database combobox on the wizard form
    ''' </summary>
    ''' <param name="cbInstance"></param>
    Private Sub FillDatabaseList(ByVal cbInstance As ComboBox)

        ' Requires _sqlConnection to be open, which OnDatabaseDropDown ensures by calling
        ' ValidateServerConnection first.
        cbInstance.Items.Clear()
        cbInstance.Text = String.Empty

        Try

            Using comm As New SqlCommand(ResourceStrings.GetString(1018774566), _sqlConnection)
            Using datReader As SqlDataReader = comm.ExecuteReader
            Dim rowString As String

            While datReader.Read

                rowString = datReader.GetString(0)

                ' The first column of each result row is a database name. Four names, compared in
                ' lower case, are left out of the list.
                If (rowString.ToLower <> ResourceStrings.GetString(1018774726)) And _
                        rowString.ToLower <> ResourceStrings.GetString(1018774771) And _
                            rowString.ToLower <> ResourceStrings.GetString(1018774783) And _
                                rowString.ToLower <> ResourceStrings.GetString(1018774762) Then
                    cbInstance.Items.Add(rowString)
                End If

            End While
            End Using
            End Using

        Catch

            ' If the query fails, the list is rebuilt from the connection's schema collection
            ' instead. Any error there is dropped too, leaving the list empty.
            Try
                'Fall back to listing all the available databases

                cbInstance.Items.Clear()

                Dim i As Integer

                Dim tbDatabases As DataTable

                tbDatabases = _sqlConnection.GetSchema(ResourceStrings.GetString(1018774679))


                For i = 0 To tbDatabases.Rows.Count - 1

                    ' Only rows whose value in this column is greater than 4 are listed.
                    If tbDatabases.Rows(i)(ResourceStrings.GetString(1018774663)) > 4 Then

                        Dim rowString As String

                        rowString = tbDatabases.Rows(i)(ResourceStrings.GetString(1018774706)).ToString
                        cbInstance.Items.Add(rowString)

                    End If
                Next

            Catch

            End Try

        End Try

        ' Runs after both paths and preselects the saved database only if it is in the list.
        ' Otherwise the text stays empty.
        Dim sItem As String

        For Each sItem In cbInstance.Items
            If sItem = SettingsAccess.Settings.SqlServerDatabase Then
                cbInstance.Text = sItem
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fill the database list when a connection to the selected server can be opened
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnDatabaseDropDown(ByVal sender As Object, ByVal e As EventArgs)

        ' The connection is rebuilt from the current server and credentials each time the list
        ' drops down. On failure the list is cleared, so names from a previous server do not
        ' linger.
        Cursor.Current = Cursors.WaitCursor

        If ValidateServerConnection() Then
            FillDatabaseList(tbDatabase)
        Else
            tbDatabase.Items.Clear()
            tbDatabase.Text = String.Empty
        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Reapplies the Next button rules whenever an input changes. When neither authentication
    ''' option is checked, AllowNext is left as it was.
    ''' </summary>
    Private Sub UpdateNextButtonState(ByVal sender As Object, ByVal e As EventArgs)

        If rbSqlAuthentication.Checked Then
            If tbSqlUser.Text <> String.Empty And tbSqlPassword.Text <> String.Empty And tbSqlServer.Text <> String.Empty And tbDatabase.Text <> String.Empty Then
                GetPageEight.AllowNext = True
            Else
                GetPageEight.AllowNext = False
            End If
        End If

        If cbWindowsAuthentication.Checked Then
            If tbSqlServer.Text <> String.Empty And tbDatabase.Text <> String.Empty Then
                GetPageEight.AllowNext = True
            Else
                GetPageEight.AllowNext = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the entered server and credentials, then opens _sqlConnection with a fresh connection
    ''' string. Returns True only when the connection ends up open.
    ''' </summary>
    Private Function ValidateServerConnection() As Boolean

        Dim bRetValue As Boolean
        bRetValue = False

        If tbSqlServer.Text = String.Empty Then
            Dialogs.ShowMessage(ResourceStrings.GetString(1018774694), MsgBoxStyle.Exclamation, _appTitle)
            Return False
        End If

        If rbSqlAuthentication.Checked Then
            If tbSqlUser.Text = String.Empty Or tbSqlPassword.Text = String.Empty Then
                Dialogs.ShowMessage(ResourceStrings.GetString(1018774877), MsgBoxStyle.Exclamation, _appTitle)
                Return False
            End If
        End If

        If IsNothing(_sqlConnection) Then
            _sqlConnection = New SqlConnection
        Else
            ' SqlConnection does not accept a new ConnectionString while open, so an open
            ' connection is closed first.
            If _sqlConnection.State = ConnectionState.Open Then
                _sqlConnection.Close()
            End If
        End If

        ' The string holds only the server and credentials. The database is chosen afterwards from
        ' the list that this connection fills.
        _connectionString = BuildConnectionString(tbSqlServer.Text, cbWindowsAuthentication.Checked, tbSqlUser.Text, tbSqlPassword.Text)
        _sqlConnection.ConnectionString = _connectionString

        Try
            Cursor.Current = Cursors.WaitCursor
            _sqlConnection.Open()

        Catch ex As Exception
            Dialogs.ShowMessage(ResourceStrings.GetString(1018774885), MsgBoxStyle.Exclamation, _appTitle)
            ' On failure the connection string is cleared, while the message tells the user the
            ' server could not be reached.
            _connectionString = String.Empty

        Finally
            Cursor.Current = Cursors.Default

        End Try

        If _sqlConnection.State = ConnectionState.Open Then
            bRetValue = True
        End If

        Return bRetValue

    End Function

    'Prep the connection needed for the SQL server
    Private Function BuildConnectionString(ByVal sServer As String, ByVal bIsWindowsAuth As Boolean, ByVal sUser As String, ByVal sPassword As String) As String

        ' Windows authentication uses a resource prefix, the server name and a fixed suffix. SQL
        ' authentication appends user and password entries, each passed through
        ' QuoteConnectionValue, and ends with a semicolon. The server text is never quoted.
        If bIsWindowsAuth Then
            BuildConnectionString = ResourceStrings.GetString(1018774791) & sServer & ResourceStrings.GetString(1018774842)

        Else
            Dim strBuildString As New StringBuilder
            strBuildString.Append(ResourceStrings.GetString(1018774791) & sServer)
            strBuildString.Append(ResourceStrings.GetString(1018775003) & QuoteConnectionValue(sUser))
            strBuildString.Append(ResourceStrings.GetString(1018769814) & QuoteConnectionValue(sPassword))
            strBuildString.Append(";"c)

            BuildConnectionString = strBuildString.ToString
        End If

    End Function

    ''' <summary>
    ''' A value that holds a separator or a quote, or starts or ends with a space, is put in double
    ''' quotes, with inner double quotes doubled. Any other value is returned as it is.
    ''' </summary>
    Private Function QuoteConnectionValue(ByVal sValue As String) As String
        ' For example, sa is returned unchanged, a;b becomes "a;b", and say "x" becomes "say
        ' ""x""". A value with a leading or trailing space is also quoted, so the spaces are kept.
        If sValue.IndexOfAny(New Char() {";"c, """"c, "'"c}) < 0 AndAlso sValue = sValue.Trim() Then Return sValue
        Return """" & sValue.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Enumerates servers again on every drop-down. FillServerList clears the current text and
    ''' restores only the saved server.
    ''' </summary>
    Private Sub OnServerDropDown(sender As Object, e As EventArgs)
        FillServerList(Me.tbSqlServer)
    End Sub

End Class
