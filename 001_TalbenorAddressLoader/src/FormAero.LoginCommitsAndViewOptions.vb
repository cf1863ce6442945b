' Runs the wizard's database login and schema-option pages. The SQL Server and Oracle commit
' handlers parse the transaction size, save the choices to My.Settings and test a connection,
' leaving the connection string and connection object in form fields for later steps. Checkbox and
' text handlers check view names against a word-character pattern, switch each page's AllowNext
' and save each choice at once. setAddressBasePremiumTableNames fills the Premium schema list and
' sets the drop and create flags that the interface-table button later reads. Smaller helpers list
' tables, build geometry SQL, gather files from folders and create the gazetteer view.
Imports System.Text.RegularExpressions

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Commit handler for the SQL Server page. From the command line it skips checking and saving
    ''' and only tests the connection. Setting e.Cancel stops only the page change: the settings
    ''' below are still saved and the connection is still tested.
    ''' </summary>
    Private Sub WizardPageSqlServerLogin_BeforeMoveNext(sender As Object, e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPageSqlServerLogin.Commit

        If Not _gvRunFromCommandLine Then

            Dim OKayToMoveNext As Boolean = True

            ' -1 is the whole-file value and stays in place when the text parses to a non-negative
            ' number.
            Dim transactionSize As Integer = -1

            Try

                ' CInt throws on text such as "Whole file", which sends control to the Catch,
                ' where the two named choices are matched in any case. For example, "500" gives
                ' 500, "-3" is rejected, "no transactions" gives 0 and "abc" is rejected.
                transactionSize = CInt(ComboBoxSqlServerTransactionSize.Text)
                If transactionSize < 0 Then
                    OKayToMoveNext = False
                End If
            Catch ex As Exception

                If ComboBoxSqlServerTransactionSize.Text.ToUpper = "NO TRANSACTIONS" Then
                    transactionSize = 0
                ElseIf ComboBoxSqlServerTransactionSize.Text.ToUpper = "WHOLE FILE" Then
                    transactionSize = -1
                Else
                    OKayToMoveNext = False
                End If
            End Try

            If OKayToMoveNext Then
                ' _transactionSize now holds 0 for no transactions, -1 for the whole file, or the
                ' positive number as typed.
                _transactionSize = transactionSize
                PanelSqlServerTransactionSize.Visible = False
                ' Stored as text, so the whole-file choice is saved as "-1".
                My.Settings.SqlServerTransactionSize = CType(transactionSize, String)
                ' Bulk copy not supported in non-geo chunked COU mode:
                If Not _nonGeoChunkedCou Then
                    ' Store the Bulk Copy flag:
                    My.Settings.SqlServerUseBulkCopy = CheckBoxBulkCopy.Checked
                End If
                My.Settings.Save()
            Else
                ' The panel shows only while the size is invalid and is hidden again once a valid
                ' value is committed.
                PanelSqlServerTransactionSize.Visible = True
                e.Cancel = True
                ' cancel move to next wizard page
            End If

            Dim enc As Encryption = New Encryption

            My.Settings.SqlServerDatabase = ComboBoxSqlCatalog.Text

            My.Settings.SqlServerServer = ComboBoxSqlServer.Text


            My.Settings.SqlServerUseWindowsSecurity = RadioButtonWindowsAuthentication.Checked

            ' With Windows authentication the stored user name and password are left as they were.
            If Not RadioButtonWindowsAuthentication.Checked Then

                My.Settings.SqlServerUser = TextBoxSqlUsername.Text
                If CheckBoxSqlSavePassword.Checked Then
                    ' The password is kept only in its encrypted Base64 form under _cryptoKey.
                    ' Clearing the save box also wipes any password stored earlier.
                    My.Settings.SqlServerPassword = enc.EncryptToBase64String(TextBoxSqlUserPassword.Text, _cryptoKey)
                    My.Settings.SqlServerSavePassword = True

                Else
                    My.Settings.SqlServerPassword = ""
                    My.Settings.SqlServerSavePassword = False
                End If
            End If

            My.Settings.Save()
            ' close any open sql server database connection
            If Not IsNothing(_sqlConnection) Then
                Try
                    If _sqlConnection.State = ConnectionState.Open Then
                        _sqlConnection.Close()
                    End If
                    _sqlConnection.Dispose()
                Catch ex As Exception

                End Try
            End If

        End If 'end of: if not running from the command line

        'connect to the server and database
        Try
            ' The connection is opened and closed at once only to prove the server, login and
            ' catalog. Later code such as GetListOfSqlServerTables reopens it. "Initial Catalog="
            ' is joined straight after makeSqlServerConnectionString's result, so that result must
            ' end with a separator.
            _sqlConnection = New System.Data.SqlClient.SqlConnection
            _connectionString = makeSqlServerConnectionString(ComboBoxSqlServer.Text, RadioButtonWindowsAuthentication.Checked, TextBoxSqlUsername.Text, TextBoxSqlUserPassword.Text) & "Initial Catalog=" & ComboBoxSqlCatalog.Text
            _sqlConnection.ConnectionString = _connectionString
            _sqlConnection.Open()
            _sqlConnection.Close()
        Catch exception As Exception
            ' In the interactive run the failure is kept in _exceptionMessage and both connection
            ' fields are emptied rather than shown. From the command line the message is shown and
            ' End stops the process.
            If Not _gvRunFromCommandLine Then
                _exceptionMessage = exception.Message
                _sqlConnection = Nothing
                _connectionString = ""
            Else
                MyMsgBox(String.Format("Connection error: {0}", exception.Message), MsgBoxStyle.Exclamation, "")
                End
            End If
        End Try

        ' Loads the native SQL Server spatial-type libraries from the application folder. It runs
        ' whether or not the connection test succeeded.
        SqlServerTypes.Utilities.LoadNativeAssemblies(Application.StartupPath)

    End Sub

    ''' <summary>
    ''' While the box is checked, Next depends on the name matching ^\w+$, meaning one or more
    ''' letters, digits or underscores: "paf_view" passes, while "paf view" or an empty box fails.
    ''' The PAF and LPI handlers both write the same page's AllowNext, so the one that ran last
    ''' decides.
    ''' </summary>
    Private Sub CheckBoxCreatePremiumView_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCreatePremiumViewPAF.CheckedChanged
        If CheckBoxCreatePremiumViewPAF.Checked Then
            TextBoxPremiumViewNamePAF.Enabled = True
            If Regex.IsMatch(TextBoxPremiumViewNamePAF.Text, "^\w+$") Then
                WizardPagePremiumSchema.AllowNext = True
            Else
                WizardPagePremiumSchema.AllowNext = False
            End If
        Else
            TextBoxPremiumViewNamePAF.Enabled = False
            WizardPagePremiumSchema.AllowNext = True
        End If

        My.Settings.CreatePremiumViewPAF = CheckBoxCreatePremiumViewPAF.Checked
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' The name is saved even when it fails the pattern. Only Next is held back.
    ''' </summary>
    Private Sub TextBoxPremiumViewName_Leave(sender As Object, e As EventArgs) Handles TextBoxPremiumViewNamePAF.Leave
        If Regex.IsMatch(TextBoxPremiumViewNamePAF.Text, "^\w+$") Then
            WizardPagePremiumSchema.AllowNext = True
        Else
            WizardPagePremiumSchema.AllowNext = False
        End If
        My.Settings.PremiumViewNamePAF = TextBoxPremiumViewNamePAF.Text
        My.Settings.Save()
    End Sub

    Private Sub ButtonTestViewCreation_Click(sender As Object, e As EventArgs)
        CreatePremiumViews()
    End Sub

    ''' <summary>
    ''' Clears the list, then opens the shared connection if it is not already open. With
    ''' SpatialOnly the query returns one row per geometry column of each base table, so a table
    ''' with two such columns is listed twice. Results come back sorted by name.
    ''' </summary>
    Private Sub GetListOfSqlServerTables(tableList As List(Of String), SpatialOnly As Boolean)

        tableList.Clear()
        If _sqlConnection.State <> ConnectionState.Open Then
            _sqlConnection.Open()
        End If

        Dim listColsSql As String
        listColsSql = "select C.TABLE_NAME from INFORMATION_SCHEMA.COLUMNS C " &
        "JOIN INFORMATION_SCHEMA.TABLES T ON " &
        " C.TABLE_CATALOG=T.TABLE_CATALOG AND C.TABLE_SCHEMA=T.TABLE_SCHEMA " &
        " AND C.TABLE_NAME=T.TABLE_NAME  " &
        " WHERE DATA_TYPE='geometry' AND TABLE_TYPE='BASE TABLE' " &
        "ORDER by C.TABLE_NAME"
        ' Without the spatial filter, every base table is listed once. Views are left out in both
        ' queries.
        If Not SpatialOnly Then
            listColsSql = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES " &
            "WHERE TABLE_TYPE='BASE TABLE' " &
            "ORDER BY TABLE_NAME"
        End If
        Using sqlCommandListTables As New System.Data.SqlClient.SqlCommand(listColsSql, _sqlConnection)

        Try
            Using reader As System.Data.SqlClient.SqlDataReader = sqlCommandListTables.ExecuteReader()
            While reader.Read()
                tableList.Add(reader.GetString(0))
            End While
            End Using
        Catch exception As Exception

            ' A query error is shown in a message box. The list keeps any rows read before the
            ' error.
            MyMsgBox(exception.Message, vbInformation, _appName)
        End Try
        End Using

        ' The connection is closed on every call, even if it was already open when the method
        ' began.
        _sqlConnection.Close()

    End Sub

    ''' <summary>
    ''' Runs on every change to the user name or password. With SQL login chosen, Next is enabled
    ''' only while every required field is filled.
    ''' </summary>
    Private Sub TextBoxSqlLogin_TextChanged(sender As Object, e As EventArgs) Handles TextBoxSqlUsername.TextChanged, TextBoxSqlUserPassword.TextChanged

        ' When Windows authentication is chosen, this handler leaves AllowNext unchanged and the
        ' radio-button handler decides instead.
        If RadioButtonSqlLogin.Checked Then
            If Not TextBoxSqlUsername.Text = "" _
                And Not TextBoxSqlUserPassword.Text = "" _
                And Not ComboBoxSqlServer.Text = "" _
                And Not ComboBoxSqlCatalog.Text = "" Then
                WizardPageSqlServerLogin.AllowNext = True
            Else
                WizardPageSqlServerLogin.AllowNext = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles both radio buttons, so one switch raises it twice. Each run first disables Next and
    ''' enables it again only if the chosen mode's fields are filled. With Windows authentication
    ''' the SQL login fields leave the tab order and only server and catalog are required.
    ''' </summary>
    Private Sub RadioButtonWindowsAuthentication_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonWindowsAuthentication.CheckedChanged, RadioButtonSqlLogin.CheckedChanged
        WizardPageSqlServerLogin.AllowNext = False

        If RadioButtonSqlLogin.Checked Then
            TextBoxSqlUsername.TabStop = True
            TextBoxSqlUserPassword.TabStop = True
            CheckBoxSqlSavePassword.TabStop = True

            If Not TextBoxSqlUsername.Text = "" _
                And Not TextBoxSqlUserPassword.Text = "" _
                And Not ComboBoxSqlServer.Text = "" _
                And Not ComboBoxSqlCatalog.Text = "" Then
                WizardPageSqlServerLogin.AllowNext = True
            End If
        End If

        If RadioButtonWindowsAuthentication.Checked Then


            TextBoxSqlUsername.TabStop = False
            TextBoxSqlUserPassword.TabStop = False
            CheckBoxSqlSavePassword.TabStop = False

            If Not ComboBoxSqlServer.Text = "" _
                And Not ComboBoxSqlCatalog.Text = "" Then
                WizardPageSqlServerLogin.AllowNext = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a SQL Server geometry expression with SRID 0, putting the coordinate text straight
    ''' into the SQL. For example, ("1","2","3","4") gives geometry::STGeomFromText('LINESTRING(1
    ''' 2,3 4)', 0 ), while ("5","6","5","6") gives geometry::Point(5, 6, 0 ). Endpoints are
    ''' compared as strings, so "1" and "1.0" count as different.
    ''' </summary>
    Private Function sqlServerLineClause(x1 As String, y1 As String, x2 As String, y2 As String) As String

        Dim clause As New System.Text.StringBuilder
        If x1 = x2 And y1 = y2 Then
            clause.Append("geometry::Point(")
            clause.Append(x1)
            clause.Append(", ")
            clause.Append(y1)
            clause.Append(", 0 )")

        Else
            clause.Append("geometry::STGeomFromText('LINESTRING(")
            clause.Append(x1)
            clause.Append(" ")
            clause.Append(y1)
            clause.Append(",")
            clause.Append(x2)
            clause.Append(" ")
            clause.Append(y2)
            clause.Append(")', 0 )")
        End If
        Return clause.ToString

    End Function

    ''' <summary>
    ''' Clears the list, then adds matching files from the top folder, followed by files from every
    ''' subfolder in GetSubDirectories order when Recurse is set. It returns the final count. Names
    ''' ending in _header.csv are skipped in any case, whatever the extension. Paths are joined with
    ''' "\", so a folder given with a trailing backslash gives doubled separators.
    ''' </summary>
    Private Function BuildListOfFiles(ByVal DataFolderTopLevel As String, ByVal Recurse As Boolean, ByVal fileExtension As String, ByVal ArrayToReceiveNames As List(Of String)) As Integer

        ' recursively search for files

        ' build array of matching files in this top-level folder, appending the full path to the name
        ArrayToReceiveNames.Clear()
        Dim di As New System.IO.DirectoryInfo(DataFolderTopLevel)
        ' A pattern such as "*.csv" also matches longer extensions that begin with the same three
        ' letters, for example ".csvx", as Windows does for three-letter extensions.
        Dim files As System.IO.FileInfo() = di.GetFiles("*." & fileExtension)
        ' exclude *_header.csv files
        For Each fi As System.IO.FileInfo In files
            If Not fi.Name.ToUpper.EndsWith("_HEADER.CSV") Then
                ArrayToReceiveNames.Add(DataFolderTopLevel & "\" & fi.Name)
            End If
        Next

        ' build array of matching files in sub folders, appending the full path to the name
        If Recurse Then
            Dim DirList As ArrayList = New ArrayList
            GetSubDirectories(DataFolderTopLevel, DirList)
            Dim SubDirs As System.Collections.IEnumerator = DirList.GetEnumerator

            While SubDirs.MoveNext()
                Dim SubDirPath As String = CStr(SubDirs.Current)
                di = New System.IO.DirectoryInfo(SubDirPath)
                files = di.GetFiles("*." & fileExtension)
                For Each fi As System.IO.FileInfo In files
                    If Not fi.Name.ToUpper.EndsWith("_HEADER.CSV") Then
                        ArrayToReceiveNames.Add(SubDirPath & "\" & fi.Name)
                    End If
                Next
            End While
        End If

        Return ArrayToReceiveNames.Count
    End Function

    ''' <summary>
    ''' Depth-first walk that adds each folder before its children, giving for example A\B, A\B\C,
    ''' A\D under A. The top folder itself is not added. An unreadable folder throws, and the
    ''' exception passes up to the caller.
    ''' </summary>
    Private Sub GetSubDirectories(ByVal strDir As String, ByRef DirList As ArrayList)

        ' Purpose: Returns a list of subdirectories to the specified directory.
        Dim di As New System.IO.DirectoryInfo(strDir)
        Dim subDirectories As System.IO.DirectoryInfo() = di.GetDirectories
        Dim subDir As System.IO.DirectoryInfo
        Dim subDirPath As String

        For Each subDir In subDirectories
            subDirPath = strDir & "\" & subDir.Name
            DirList.Add(subDirPath)

            GetSubDirectories(subDirPath, DirList)
        Next

    End Sub
    ''' <summary>
    ''' Oracle version of the SQL Server commit, with the same transaction-size parsing and the same
    ''' e.Cancel behaviour. The password setting is written whatever the authentication choice. The
    ''' connection string is built outside the interactive block, so a command-line run uses
    ''' whatever the text boxes already hold.
    ''' </summary>
    Private Sub WizardPageOracleLogin_BeforeMoveNext(sender As Object, e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPageOracleLogin.Commit

        If Not _gvRunFromCommandLine Then

            Dim OKayToMoveNext As Boolean = True

            Dim transactionSize As Integer = -1

            Try

                transactionSize = CInt(ComboBoxOracleTransactionSize.Text)
                If transactionSize < 0 Then
                    OKayToMoveNext = False
                End If
            Catch ex As Exception

                If ComboBoxOracleTransactionSize.Text.ToUpper = "NO TRANSACTIONS" Then
                    transactionSize = 0
                ElseIf ComboBoxOracleTransactionSize.Text.ToUpper = "WHOLE FILE" Then
                    transactionSize = -1
                Else
                    OKayToMoveNext = False
                End If
            End Try

            If OKayToMoveNext Then
                _transactionSize = transactionSize
                PanelOracleTransactionSize.Visible = False
                My.Settings.OracleTransactionSize = CType(transactionSize, String)
                My.Settings.Save()
            Else
                PanelOracleTransactionSize.Visible = True
                e.Cancel = True
                ' cancel move to next wizard page
            End If

            Dim enc As Encryption = New Encryption

            My.Settings.OracleServer = TextBoxOracleServer.Text
            My.Settings.OracleUser = TextBoxOracleUser.Text

            If CheckBoxOracleSavePassword.Checked Then
                My.Settings.OraclePassword = enc.EncryptToBase64String(TextBoxOraclePassword.Text, _cryptoKey)
                My.Settings.OracleSavePassword = True

            Else
                My.Settings.OraclePassword = ""
                My.Settings.OracleSavePassword = False
            End If
            My.Settings.Save()

        End If

        'connect to the  database
        _connectionString = "Data Source=" & TextBoxOracleServer.Text & ";User Id=" & quoteConnValue(TextBoxOracleUser.Text) & ";Password=" & quoteConnValue(TextBoxOraclePassword.Text) & ";"
        Try
            _oracleConnection = New Oracle.ManagedDataAccess.Client.OracleConnection(_connectionString)
            _oracleConnection.Open()
            _oracleConnection.Close()
            ' _databaseType is set to Oracle only after a successful open. A failed attempt leaves
            ' the previous type in place.
            _databaseType = Enums.databaseType.Oracle
        Catch exception As Exception
            If Not _gvRunFromCommandLine Then
                _exceptionMessage = exception.Message
                _oracleConnection = Nothing
                _connectionString = ""
            Else
                MyMsgBox(String.Format("Connection error: {0}", exception.Message), MsgBoxStyle.Exclamation, "")
                End
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Every field, the password included, is required. Like the SQL Server page, this handler
    ''' also disables Next when a field is cleared.
    ''' </summary>
    Private Sub TextBoxOracle_TextChanged(sender As Object, e As EventArgs) Handles TextBoxOracleUser.TextChanged, TextBoxOraclePassword.TextChanged, TextBoxOracleServer.TextChanged
        If Not TextBoxOracleUser.Text = "" _
            And Not TextBoxOracleServer.Text = "" _
            And Not TextBoxOraclePassword.Text = "" Then
            WizardPageOracleLogin.AllowNext = True
        Else
            WizardPageOracleLogin.AllowNext = False
        End If
    End Sub
    ''' <summary>
    ''' Leaving the box always saves the prefix, but the table list is rebuilt only while prefixing
    ''' is switched on.
    ''' </summary>
    Private Sub TextBoxTablePrefix_Leave(sender As Object, e As EventArgs) Handles TextBoxTablePrefix.Leave
        My.Settings.PrefixText = TextBoxTablePrefix.Text
        My.Settings.Save()
        If My.Settings.PrefixPremiumTableNames Then
            setAddressBasePremiumTableNames()
        End If
    End Sub

    ''' <summary>
    ''' Saves and rebuilds on every keystroke, but only while the prefix box is checked.
    ''' </summary>
    Private Sub TextBoxTablePrefix_TextChanged(sender As Object, e As EventArgs) Handles TextBoxTablePrefix.TextChanged
        If CheckBoxTablePrefix.Checked Then
            My.Settings.PrefixText = TextBoxTablePrefix.Text
            My.Settings.Save()
            If My.Settings.PrefixPremiumTableNames Then
                setAddressBasePremiumTableNames()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list is rebuilt whether prefixing was just switched on or off.
    ''' </summary>
    Private Sub CheckBoxTablePrefix_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxTablePrefix.CheckedChanged

        My.Settings.PrefixPremiumTableNames = CheckBoxTablePrefix.Checked
        My.Settings.Save()

        setAddressBasePremiumTableNames()
    End Sub

    ''' <summary>
    ''' Rebuilds the Premium table list from readColumnsInfoFile. If that returns False, the list
    ''' stays empty and no flags change. Names are shown lower case for PostGIS, upper case for
    ''' Oracle and Access, and through dbFormatObjectName for SQL Server. Interface tables are not
    ''' listed.
    ''' </summary>
    Private Sub setAddressBasePremiumTableNames()

        ' populate a list with the table names

        Dim displayTableName As String


        ListBoxPremiumSchema.Items.Clear()
        If readColumnsInfoFile(_addressdata, _addressBaseTables, _recordMappings) Then

            For Each t As tableInfo In _addressBaseTables
                ' interface tables are handled separately
                If Not t.name.ToLower.EndsWith("interface") Then

                    Select Case _databaseType
                        Case Enums.databaseType.Postgis
                            displayTableName = t.name.ToLower
                            ListBoxPremiumSchema.Items.Add(displayTableName)
                        Case Enums.databaseType.Oracle, Enums.databaseType.Access
                            displayTableName = t.name.ToUpper
                            ListBoxPremiumSchema.Items.Add(displayTableName)
                        Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                            displayTableName = dbFormatObjectName(t.name)
                            ListBoxPremiumSchema.Items.Add(displayTableName)
                        Case Else
                            MyMsgBox("Database support not implemented in setAddressBasePremiumTableNames()", vbCritical, _appName)
                    End Select
                End If

            Next

            ' Do we need to create the new premium tables?
            ' They already exist. Do they match the table names?
            ' This test (allPremiumTablesExist) tests for the presence of a few new premium tables.
            ' If present, then assume all other tables present are those that we want.
            If Not _turnOffCheck Then
                ' Each case sets both _dropPremiumTables and _createPremiumTables, which
                ' ButtonCreatePremiumInterfaceTable_Click later reads. Any result other than 1, 0
                ' or -1 leaves the label and flags unchanged.
                Select Case allPremiumTablesExist()
                    Case 1
                        ' Some of the AddressBase Premium tables are missing.
                        LabelPremiumTablesNewOrExists.Text = "(Drop remaining existing and create new tables)"
                        CheckBoxRecreateIndexesPremium.Visible = False
                        CheckBoxTruncatePremium.Visible = False
                        Dim msg As New System.Text.StringBuilder
                        msg.Append("Some of the AddressBase Premium tables are missing.")
                        msg.Append(vbNewLine)
                        msg.Append("OK to delete existing ones and load this data into a clean schema?")
                        ' A command-line run cannot be asked, so it always drops the remaining
                        ' tables and creates them again.
                        If _gvRunFromCommandLine Then
                            _dropPremiumTables = True
                            _createPremiumTables = True
                        Else

                            Dim response As MsgBoxResult = MyMsgBox(msg.ToString, vbQuestion + vbYesNo + vbCritical, _appName)

                            If response = vbYes Then
                                _dropPremiumTables = True
                                _createPremiumTables = True
                                WizardPagePremiumSchema.AllowNext = True
                            Else
                                ' Do not drop the existing tables and leave ...
                                _dropPremiumTables = False
                                _createPremiumTables = False
                                ' Declining keeps the existing tables and blocks Next on this
                                ' page.
                                WizardPagePremiumSchema.AllowNext = False
                            End If
                        End If
                    Case 0
                        ' None of the AddressBase Premium tables exist. Create all.
                        LabelPremiumTablesNewOrExists.Text = "(Create new tables)"
                        _dropPremiumTables = False
                        _createPremiumTables = True
                        WizardPagePremiumSchema.AllowNext = True
                        CheckBoxRecreateIndexesPremium.Visible = False
                        CheckBoxTruncatePremium.Visible = False
                    Case -1
                        ' All of the AddressBase Premium tables exist. Just select Truncate or recreate.
                        LabelPremiumTablesNewOrExists.Text = "(Append to existing tables)"
                        _dropPremiumTables = False
                        _createPremiumTables = False
                        CheckBoxRecreateIndexesPremium.Visible = True
                        WizardPagePremiumSchema.AllowNext = True
                        If _databaseType = Enums.databaseType.Access Then
                            ' Truncate not possible in Access databases.
                        Else
                            CheckBoxTruncatePremium.Visible = True
                        End If
                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' The server list is filled only on the first drop-down. If filling finds nothing, it is tried
    ''' again on the next drop-down.
    ''' </summary>
    Private Sub ComboBoxSqlServer_DropDown(sender As Object, e As EventArgs) Handles ComboBoxSqlServer.DropDown
        If ComboBoxSqlServer.Items.Count = 0 Then
            PopulateSqlServerCb(ComboBoxSqlServer)
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the PAF view checkbox, writing the same Premium page's AllowNext.
    ''' </summary>
    Private Sub CheckBoxCreatePremiumViewLPI_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCreatePremiumViewLPI.CheckedChanged
        If CheckBoxCreatePremiumViewLPI.Checked Then
            TextBoxPremiumViewNameLPI.Enabled = True
            If Regex.IsMatch(TextBoxPremiumViewNameLPI.Text, "^\w+$") Then
                WizardPagePremiumSchema.AllowNext = True
            Else
                WizardPagePremiumSchema.AllowNext = False
            End If
        Else
            TextBoxPremiumViewNameLPI.Enabled = False
            WizardPagePremiumSchema.AllowNext = True
        End If

        My.Settings.CreatePremiumViewLPI = CheckBoxCreatePremiumViewLPI.Checked
        My.Settings.Save()
    End Sub

    Private Sub TextBoxPremiumViewNameLPI_Leave(sender As Object, e As EventArgs) Handles TextBoxPremiumViewNameLPI.Leave
        If Regex.IsMatch(TextBoxPremiumViewNameLPI.Text, "^\w+$") Then
            WizardPagePremiumSchema.AllowNext = True
        Else
            WizardPagePremiumSchema.AllowNext = False
        End If
        My.Settings.PremiumViewNameLPI = TextBoxPremiumViewNameLPI.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Next on the spatial-table page follows the same ^\w+$ rule. The choice is saved to the
    ''' standard or Plus setting according to _addressdata and is not saved for Premium.
    ''' </summary>
    Private Sub CheckBoxGazetteerView_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxGazetteerView.CheckedChanged

        If CheckBoxGazetteerView.Checked Then
            TextBoxGazetteerViewName.Enabled = True
            If Regex.IsMatch(TextBoxGazetteerViewName.Text, "^\w+$") Then
                WizardPageSelectSpatialTable.AllowNext = True
            Else
                WizardPageSelectSpatialTable.AllowNext = False
            End If
        Else
            TextBoxGazetteerViewName.Enabled = False
            WizardPageSelectSpatialTable.AllowNext = True
        End If

        Select Case _addressdata

            Case Enums.addressBase.standard, Enums.addressBase.standard_v2
                My.Settings.CreateView = CheckBoxGazetteerView.Checked
                My.Settings.Save()
            Case Enums.addressBase.plus, Enums.addressBase.plus_v2
                My.Settings.CreatePlusView = CheckBoxGazetteerView.Checked
                My.Settings.Save()
            Case Enums.addressBase.premium
                ' Not required
        End Select

    End Sub

    ''' <summary>
    ''' Saves the name whether or not it passes the pattern. The setting used depends on whether the
    ''' data is standard or Plus.
    ''' </summary>
    Private Sub TextBoxGazetteerViewName_Leave(sender As Object, e As EventArgs) Handles TextBoxGazetteerViewName.Leave
        If Regex.IsMatch(TextBoxGazetteerViewName.Text, "^\w+$") Then
            WizardPageSelectSpatialTable.AllowNext = True
        Else
            WizardPageSelectSpatialTable.AllowNext = False
        End If

        Select Case _addressdata

            Case Enums.addressBase.standard, Enums.addressBase.standard_v2
                My.Settings.ViewName = TextBoxGazetteerViewName.Text
                My.Settings.Save()
            Case Enums.addressBase.plus, Enums.addressBase.plus_v2

                My.Settings.PlusViewName = TextBoxGazetteerViewName.Text
                My.Settings.Save()
            Case Enums.addressBase.premium
                ' Not required.
        End Select

    End Sub

    ''' <summary>
    ''' Only when the box is checked: the view selects every column of the first table in
    ''' _addressBaseTables, plus its tsvector columns on PostGIS. It yields SQL of the form CREATE
    ''' VIEW v AS SELECT cols, t.c FROM t. If formatting gives an empty view name, nothing is
    ''' dropped or created.
    ''' </summary>
    Private Sub CreateGazeteerView()

        If CheckBoxGazetteerView.Checked Then

            Dim viewName As String = dbFormatObjectName(TextBoxGazetteerViewName.Text)
            If viewName <> "" Then
                ' drop gazetteer if it already exists (ignore error if it does not)
                ExecuteSql("DROP VIEW " & viewName, False, 0)

                ' Create the view
                Dim tableName As String = dbFormatObjectName(_addressBaseTables.Item(0).name)

                Dim sql As New System.Text.StringBuilder
                sql.Append("CREATE VIEW ")
                sql.Append(viewName)
                sql.Append(" AS SELECT ")
                Dim sbTemp As New System.Text.StringBuilder
                addTableColumnNamesToSb(tableName, sbTemp, False)
                sql.Append(sbTemp.ToString)

                addTsvectorFieldsToSb(tableName, sql)

                sql.Append(" FROM ")
                sql.Append(tableName)

                ExecuteSql(sql.ToString, True, 0)

            End If
        End If

    End Sub

    ''' <summary>
    ''' On PostGIS it appends ", table.column" for each tsvector column, so the column list before
    ''' it must not be empty. On other databases sb is left unchanged.
    ''' </summary>
    Private Sub addTsvectorFieldsToSb(ByVal tableName As String, ByRef sb As System.Text.StringBuilder)

        If _databaseType = Enums.databaseType.Postgis Then
            Dim columns As List(Of String) = getTsvectorColumns(tableName)
            For Each column As String In columns
                sb.Append(", ")
                sb.Append(tableName)
                sb.Append(".")
                sb.Append(column)
            Next
        End If


    End Sub

    ''' <summary>
    ''' The options button is enabled only while the box is checked.
    ''' </summary>
    Private Sub CheckBoxCreatePremiumInterfaceTable_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCreatePremiumInterfaceTable.CheckedChanged
        If CheckBoxCreatePremiumInterfaceTable.Checked Then
            My.Settings.CreateInterfaceTable = True
            ButtonCreatePremiumInterfaceTableOptions.Enabled = True
        Else
            My.Settings.CreateInterfaceTable = False
            ButtonCreatePremiumInterfaceTableOptions.Enabled = False
        End If

        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' chooseFileOkay is False when an Access database file does not exist yet, or when Premium
    ''' tables are about to be dropped or created. It is passed to the options form.
    ''' </summary>
    Private Sub ButtonCreatePremiumInterfaceTable_Click(sender As Object, e As EventArgs) Handles ButtonCreatePremiumInterfaceTableOptions.Click
        Dim chooseFileOkay As Boolean = True
        If _databaseType = Enums.databaseType.Access AndAlso Not System.IO.File.Exists(_fileDatabaseName) Then
            chooseFileOkay = False
        End If
        If _dropPremiumTables Or _createPremiumTables Then
            chooseFileOkay = False
        End If

        ' The flag is cleared before the dialog and read after it closes, so only a value set
        ' during this dialog starts creation.
        createIfaceTableNow = False
        Dim optionsForm As New FormInterfaceTableOptions(chooseFileOkay)


        optionsForm.StartPosition = FormStartPosition.CenterParent
        optionsForm.Owner = Me
        optionsForm.ShowDialog()
        If createIfaceTableNow Then
            ' Move to the finish page and show the log while the interface table is created

            Wizard1.NextPage()
            setFinishText(False)
            ListBoxLog.Visible = True

            FinishPage1.AllowBack = False
            FinishPage1.AllowNext = False
            ' DoEvents lets the finish page and log repaint before the long-running work ties up
            ' the UI thread.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Try
                CreatePremiumInterfaceTable()
            Catch ex As Exception
                ' The error is logged and shown, and the run no longer counts as in progress.
                _log.Write(ex.Message)
                MyMsgBox("Error creating interface table" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, _appName)
                _loadStatus = Enums.loadStatus.complete
            End Try


            Cursor.Current = Cursors.Default

            ' Back is allowed again, but Next stays disabled on the finish page.
            createIfaceTableNow = False

            FinishPage1.AllowBack = True

        End If

    End Sub

End Class
