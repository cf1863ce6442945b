' Lets the wizard choose and connect the target database for loading address data: a new or
' existing Access or FDB file, an Oracle login, or a SQL Server login, and it rewrites column type
' names for the chosen database. The commit handler of the file page sets _databaseType,
' _fileDatabaseName and _connectionString, which the Access helpers then use to create the file
' through ADOX and to open the shared OleDb connection. Both helpers fall back from the ACE
' provider to Jet 4.0, and they keep that change in _connectionString. The login pages fill their
' fields either from command-line arguments, after which they move on at once, or from saved
' settings, and they enable Next only when the needed fields are filled. SQL Server catalog names
' are read on demand, after ConnectToSqlServer rebuilds _connectionString and reopens the shared
' _sqlConnection.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports ADOX
Imports System.Data.OleDb

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

#Region "Class Level Variable Declaration"

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Rewrites a type name in lower-case generic form, such as "character varying(50)" or "double
    ''' precision", into the syntax of _databaseType by plain substring replacement.
    ''' typeHasBeenChangedToText is set only when Access gets a bigint turned into text, so the
    ''' caller can tell that the values must then be written as strings. An unsupported database
    ''' type shows an error and returns an empty string.
    ''' </summary>
    Private Function dbFormatFieldType(ByVal fieldType As String, ByRef typeHasBeenChangedToText As Boolean) As String

        ' Cleared first, so that every branch except the Access bigint one reports False.
        typeHasBeenChangedToText = False
        Select Case _databaseType
            Case Enums.databaseType.Postgis
                Return fieldType

            Case Enums.databaseType.Access
                Dim accessFieldType As String
                accessFieldType = fieldType.ToLower
                ' "character varying" has to be replaced before "character", or it would turn into
                ' "TEXT varying". Example: "character varying(50)" gives "TEXT(50)", which the
                ' later "character" replace no longer matches.
                accessFieldType = accessFieldType.Replace("character varying", "TEXT")
                accessFieldType = accessFieldType.Replace("character", "TEXT")
                accessFieldType = accessFieldType.Replace("double precision", "DOUBLE")
                ' A bigint column is stored as TEXT(20) in Access, and the caller is told through
                ' the ByRef flag.
                If InStr(accessFieldType, "bigint") > 0 Then
                    accessFieldType = accessFieldType.Replace("bigint", "TEXT(20)")
                    typeHasBeenChangedToText = True
                End If

                Return accessFieldType.ToUpper

            Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                Dim sqlFieldType As String
                sqlFieldType = fieldType.ToLower
                ' The same ordering rule applies here: "character varying(30)" becomes
                ' "nvarchar(30)", and a plain "character(2)" also becomes "nvarchar(2)".
                sqlFieldType = sqlFieldType.Replace("character varying", "nvarchar")
                sqlFieldType = sqlFieldType.Replace("character", "nvarchar")
                sqlFieldType = sqlFieldType.Replace("double precision", "float")
                ' A serial column becomes an auto-numbering identity column. The result is
                ' lower-cased at the end, so the added "NOT NULL" comes out as "not null".
                sqlFieldType = sqlFieldType.Replace("serial", "int identity (1,1) NOT NULL")
                ' Only the SqlServer2005 type gets its date columns widened to datetime.
                If _databaseType = Enums.databaseType.SqlServer2005 Then sqlFieldType = sqlFieldType.Replace("date", "datetime")
                Return sqlFieldType.ToLower


            Case Enums.databaseType.Oracle
                Dim oracleFieldType As String
                Dim findLength As Integer
                oracleFieldType = fieldType.ToLower

                oracleFieldType = oracleFieldType.Replace("character varying", "VARCHAR2")
                ' The replacement text is upper case while the rest of the string is lower case,
                ' so the StartsWith("VARCHAR2") test below matches only strings that a replace has
                ' just produced.
                oracleFieldType = oracleFieldType.Replace("character", "VARCHAR2")
                If oracleFieldType.StartsWith("VARCHAR2") Then
                    findLength = 2 ' increase the field length by 2 in case two byte characters are found
                    Dim re As String = "\(\s*(?<nchar>\d+)\s*\)"
                    ' Takes the first parenthesised integer as the length. Example: "character
                    ' varying(50)" becomes "VARCHAR2(50)", nchar is 50, and 50 lies between 8 and
                    ' 4000, so the string becomes "VARCHAR2(52)". A length of 8 or less, or of
                    ' 4000 or more, is left as it is.
                    Dim m As Match = Regex.Match(oracleFieldType, re)
                    If m.Success Then
                        Dim nchar As Integer = m.Groups("nchar").ToString
                        If nchar > 8 And nchar < 4000 Then
                            oracleFieldType = oracleFieldType.Replace(m.Groups("nchar").ToString, CType(nchar + findLength, String))
                        End If
                    End If
                End If
                ' The numeric types are mapped to NUMBER with fixed precision. bigint is replaced
                ' before smallint, and "smallint" does not contain "integer", so none of these
                ' replacements overlaps another.
                oracleFieldType = oracleFieldType.Replace("double precision", "NUMBER(20,6)")
                oracleFieldType = oracleFieldType.Replace("bigint", "NUMBER(20,0)")
                oracleFieldType = oracleFieldType.Replace("integer", "NUMBER(10,0)")
                oracleFieldType = oracleFieldType.Replace("smallint", "NUMBER(5,0)")
                Return oracleFieldType.ToUpper

            ' None is passed through unchanged, as is Postgis.
            Case Enums.databaseType.None
                Return fieldType

            Case Else
                MyMsgBox("Database support not implemented in dbFormatFieldType()", MsgBoxStyle.Critical, _appName)
                Return ""

        End Select


    End Function

    ''' <summary>
    ''' Returns the zero-based position of the first column whose name matches fieldName, ignoring
    ''' case, or -1 when no column matches. Example: with columns UPRN, X and Y, asking for "x"
    ''' returns 1.
    ''' </summary>
    Private Function getFieldIndex(ByVal tb As tableInfo, ByVal fieldName As String) As Integer
        Dim ci As Integer = 0
        For Each c As columnInfo In tb.columns
            If c.Name.ToLower = fieldName.ToLower Then Return ci
            ci += 1
        Next
        Return -1

    End Function

#End Region

#Region " Premium File Handling"

#Region " Controls"

#Region " Wizard Page"

    ''' <summary>
    ''' Runs when the file-choice page is committed. It does anything only when no database type has
    ''' been chosen yet and a list item is selected. Depending on the item's Tag, it asks for a new
    ''' or an existing file and sets _databaseType, _fileDatabaseName, _fileDatabaseNew and
    ''' _connectionString from the chosen path.
    ''' </summary>
    Private Sub WizardPageSelectDatabase_BeforeMoveNext(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPageSelectDatabase.Commit

        _transactionSize = 0 ' there is no transaction size for FDB or Microsoft Access. A value of zero will tell the wizard to skip the select transaction size

        If _databaseType <> Enums.databaseType.None Then Exit Sub

        If ListViewDatabase.SelectedItems.Count = 0 Then Exit Sub

        ' Creating a new file. The save dialog has already asked the user before an existing file
        ' is overwritten.
        If ListViewDatabase.SelectedItems(0).Tag = "NewFile" Then
            SaveFileDialog1.Title = "Create an AddressBase database file"
            SaveFileDialog1.OverwritePrompt = True
            ' The FDB format is offered only when _allowFdb is set.
            If _allowFdb Then
                SaveFileDialog1.Filter = "Microsoft Access database|*.accdb|Talbenor Feature Database|*.fdb"
            Else
                SaveFileDialog1.Filter = "Microsoft Access database|*.accdb"
            End If
            SaveFileDialog1.FilterIndex = 0
            SaveFileDialog1.OverwritePrompt = True

            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                _fileDatabaseName = SaveFileDialog1.FileName
                _fileDatabaseNew = True
                ' if this is a fdb file either delete it or complain
                Try
                    ' An existing file is deleted now, so the later create step starts from an
                    ' empty file. The database type is taken from the file extension alone; any
                    ' other extension leaves _databaseType at None.
                    If File.Exists(_fileDatabaseName) Then File.Delete(_fileDatabaseName)
                    If _fileDatabaseName.ToLower.EndsWith(".accdb") Then _databaseType = Enums.databaseType.Access
                    If _fileDatabaseName.ToLower.EndsWith(".fdb") Then _databaseType = Enums.databaseType.FDB
                Catch ex As Exception
                    MyMsgBox("Error deleting file" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, _appName)
                    _fileDatabaseName = ""
                    _fileDatabaseNew = False
                    Exit Sub
                End Try

                ' Only Access gets an OleDb connection string. FDB works without one.
                If _databaseType = Enums.databaseType.Access Then
                    _connectionString = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & _fileDatabaseName
                Else
                    _connectionString = ""
                End If
            Else
                ' Cancelling the dialog clears every value the file choice sets.
                _fileDatabaseName = ""
                _fileDatabaseNew = False
                _connectionString = ""
            End If
            Exit Sub
        End If

        ' Opening an existing file. _fileDatabaseNew is cleared first, so a new-file choice made
        ' earlier does not carry over.
        If ListViewDatabase.SelectedItems(0).Tag = "ExistingFile" Then
            _fileDatabaseNew = False
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Title = "Select AddressBase database file"
            OpenFileDialog1.CheckFileExists = True
            If _allowFdb Then
                OpenFileDialog1.Filter = "Microsoft Access database|*.accdb|Talbenor Feature Database|*.fdb"
            Else
                OpenFileDialog1.Filter = "Microsoft Access database|*.accdb"
            End If
            OpenFileDialog1.FilterIndex = 0
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                _fileDatabaseName = OpenFileDialog1.FileName
                ' The type and connection string are again chosen by extension. An Access file
                ' gets an ACE provider string, and an FDB file gets an empty one.
                If _fileDatabaseName.ToLower.EndsWith(".accdb") Then
                    _databaseType = Enums.databaseType.Access
                    _connectionString = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & _fileDatabaseName
                End If
                If _fileDatabaseName.ToLower.EndsWith(".fdb") Then
                    _databaseType = Enums.databaseType.FDB
                    _connectionString = ""
                    Exit Sub
                End If

            Else
                ' Cancelling clears the name and the connection string. _databaseType stays None.
                _fileDatabaseName = ""
                _connectionString = ""
            End If
        End If

    End Sub
#End Region

#End Region

#Region " OleDb Database handling"

    ''' <summary>
    ''' Creates an empty Access file at the Data Source in _connectionString through the ADOX
    ''' catalog and returns whether it worked. When the ACE provider fails, _connectionString is
    ''' switched to Jet 4.0 for good before the second try, so the later openAccessConnection uses
    ''' the provider that worked. An error message is shown only when both tries fail.
    ''' </summary>
    Private Function createAccessDatabase() As Boolean
        Dim newDatabase As New ADOX.Catalog
        Dim isOK As Boolean = False
        Try
            newDatabase.Create(_connectionString)
            isOK = True
        Catch ex As Exception
            ' JET 4.0 database
            _connectionString = _connectionString.Replace("Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0")
            Try
                newDatabase.Create(_connectionString)
                isOK = True
            Catch ex2 As Exception
                isOK = False
                MyMsgBox("Unable to create Access database" & vbNewLine & ex2.Message, MsgBoxStyle.Critical, _appName)
            End Try
        End Try

        ' Drops the reference to the COM catalog. No connection is held open by this function.
        newDatabase = Nothing

        Return isOK

    End Function

    ''' <summary>
    ''' Opens the shared _oledbConnection, creating it on first use with the current
    ''' _connectionString, and returns True when it is open. The connection string is set only at
    ''' creation time, so a later change to _connectionString reaches the connection only through
    ''' the fallback below.
    ''' </summary>
    Private Overloads Function openAccessConnection() As Boolean
        If IsNothing(_oledbConnection) Then
            _oledbConnection = New OleDbConnection()
            _oledbConnection.ConnectionString = _connectionString
        End If

        Try
            ' A connection that is already open is reused as it is and does not count as a
            ' failure.
            If _oledbConnection.State <> ConnectionState.Open Then _oledbConnection.Open()

            Return True

        Catch ex As Exception
            Try
                ' This is the same ACE to Jet 4.0 fallback that createAccessDatabase uses. The
                ' changed string is stored back in _connectionString and in the connection, and
                ' the open is tried once more.
                _connectionString = _connectionString.Replace("Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0")
                _oledbConnection.ConnectionString = _connectionString
                _oledbConnection.Open()
                Return True
            Catch ex2 As Exception
                MyMsgBox("Unable to open Access database" & vbNewLine & ex2.Message, MsgBoxStyle.Critical, _appName)
                Return False
            End Try


        End Try

    End Function

#End Region

#Region " Generic Database Handling"

    ''' <summary>
    ''' Maps a code to a feature code by looking up its longest prefix in _fcHash. Example: for
    ''' "RD06" it tries "RD06", then "RD0", then "RD", then "R", and it returns the value of the
    ''' first prefix that has an entry. When no prefix is found, or the code is empty so the loop
    ''' does not run, it returns the default 7003.
    ''' </summary>
    Private Function getFeatureCode(ByVal addressBaseCode As String) As Integer
        Dim defaultfc As Integer = 7003
        For i As Integer = addressBaseCode.Length To 1 Step -1
            ' A lookup that gives Nothing counts as no entry for that prefix.
            If Not IsNothing(_fcHash(addressBaseCode.Substring(0, i))) Then
                Return CType(_fcHash(addressBaseCode.Substring(0, i)), Integer)
            End If
        Next i
        Return defaultfc

    End Function

#End Region


#Region "Independent Oracle Connect"

#Region "Wizard Page"


    Private Sub WizardPageOracleLogin_HelpClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardPageOracleLogin.HelpClicked
    End Sub

    ''' <summary>
    ''' Prepares the Oracle login page each time it is initialised. When run from the command line,
    ''' it fills the fields from the named arguments, disables Back and moves past the page at once.
    ''' Otherwise it restores the last values from the settings and enables Next only when the
    ''' server, user and password are all filled in.
    ''' </summary>
    Private Sub WizardPageOracleLogin_AfterDisplay(ByVal sender As Object, ByVal e As EventArgs) Handles WizardPageOracleLogin.Initialize


        If _gvRunFromCommandLine Then

            ' Back is disabled because this page is passed through automatically in command-line
            ' mode.
            WizardPageOracleLogin.AllowBack = False
            populateFromCla("server", TextBoxOracleServer.Text, "")
            populateFromCla("user", TextBoxOracleUser.Text, "")
            populateFromCla("password", TextBoxOraclePassword.Text, "")
            populateTSizeFromCla("transactionSize", ComboBoxOracleTransactionSize.Text)
            ' Premium data goes on to the schema page and other data to the spatial table page.
            ' The target is set before NextPage() moves on.
            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                Wizard1.NextPage(WizardPagePremiumSchema, False)
            Else
                Wizard1.NextPage(WizardPageSelectSpatialTable, False)
            End If
            Wizard1.NextPage()


        Else

            ' get the last used password etc
            Dim enc As New Encryption
            ' The stored password is decrypted with _cryptoKey whatever the save-password setting
            ' is.
            TextBoxOraclePassword.Text = enc.DecryptFromBase64String(My.Settings.OraclePassword, _cryptoKey)


            TextBoxOracleServer.Text = My.Settings.OracleServer
            TextBoxOracleUser.Text = My.Settings.OracleUser
            CheckBoxOracleSavePassword.Checked = My.Settings.OracleSavePassword
            ' The saved transaction size is applied only when the combo box is empty, so a value
            ' chosen on an earlier visit is kept. "-1" is shown as "Whole File", "0" as "No
            ' transactions", and any other value as the number itself.
            If ComboBoxOracleTransactionSize.Text = "" Then
                Dim tSize As String = My.Settings.OracleTransactionSize
                If tSize = "-1" Then
                    ComboBoxOracleTransactionSize.Text = "Whole File"
                ElseIf tSize = "0" Then
                    ComboBoxOracleTransactionSize.Text = "No transactions"
                Else
                    ComboBoxOracleTransactionSize.Text = tSize
                End If
            End If

            ' and set next page
            If TextBoxOraclePassword.Text <> "" And TextBoxOracleServer.Text <> "" And TextBoxOracleUser.Text <> "" Then
                WizardPageOracleLogin.AllowNext = True
            Else
                WizardPageOracleLogin.AllowNext = False
            End If

            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Or _addressdata = Enums.addressBase.premium_v2 Then
                WizardPageOracleLogin.NextPage = WizardPagePremiumSchema
            Else
                WizardPageOracleLogin.NextPage = WizardPageSelectSpatialTable
            End If


        End If


    End Sub


#End Region


#End Region

#Region "Independent SqlServer Connect"


#Region "Wizard Page"
    ''' <summary>
    ''' Prepares the SQL Server login page in the same two ways as the Oracle page. In command-line
    ''' mode the presence of a windowsAuthentication argument selects integrated security; otherwise
    ''' SQL login is used, and only then are the user and password read from the arguments.
    ''' </summary>
    Private Sub WizardPageSqlServerLogin_AfterDisplay(ByVal sender As Object, ByVal e As EventArgs) Handles WizardPageSqlServerLogin.Initialize


        If _gvRunFromCommandLine Then

            WizardPageSqlServerLogin.AllowBack = False
            populateFromCla("server", ComboBoxSqlServer.Text, "")
            ' FindMatchSupplied returns -1 when the argument was not supplied.
            If _cla.FindMatchSupplied("windowsAuthentication") > -1 Then
                RadioButtonWindowsAuthentication.Checked = True
            Else
                RadioButtonSqlLogin.Checked = True
                populateFromCla("user", TextBoxSqlUsername.Text, "")
                populateFromCla("password", TextBoxSqlUserPassword.Text, "")
            End If
            populateFromCla("database", ComboBoxSqlCatalog.Text, "")
            populateTSizeFromCla("transactionSize", ComboBoxSqlServerTransactionSize.Text)
            ' always assume that bulk insert will be used
            CheckBoxBulkCopy.Checked = False

            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                Wizard1.NextPage(WizardPagePremiumSchema, False)
            Else
                Wizard1.NextPage(WizardPageSelectSpatialTable, False)
            End If
            Wizard1.NextPage()

        Else ' not running from command line

            ' Next starts out disabled and is enabled below only when every field the chosen login
            ' mode needs is filled in.
            WizardPageSqlServerLogin.AllowNext = False
            ' get the last used password etc

            If ComboBoxSqlServerTransactionSize.Text = "" Then
                Dim tSize As String = My.Settings.SqlServerTransactionSize
                If tSize = "-1" Then
                    ComboBoxSqlServerTransactionSize.Text = "Whole File"
                ElseIf tSize = "0" Then
                    ComboBoxSqlServerTransactionSize.Text = "No transactions"
                Else
                    ComboBoxSqlServerTransactionSize.Text = tSize
                End If
            End If
            ' always assume that bulk insert will be used
            CheckBoxBulkCopy.Checked = False

            ComboBoxSqlServer.Text = My.Settings.SqlServerServer
            ComboBoxSqlCatalog.Text = My.Settings.SqlServerDatabase
            TextBoxSqlUsername.Text = My.Settings.SqlServerUser
            ' The password is decrypted only when saving it is enabled and a stored value exists.
            If My.Settings.SqlServerSavePassword And My.Settings.SqlServerPassword <> "" Then
                Dim enc As New Encryption
                TextBoxSqlUserPassword.Text = enc.DecryptFromBase64String(My.Settings.SqlServerPassword, _cryptoKey)
            End If
            ' and set check boxes
            If My.Settings.SqlServerSavePassword Then
                CheckBoxSqlSavePassword.Checked = True
            End If
            ' The radio button follows the saved setting. In each branch the other button is
            ' checked explicitly, so exactly one login mode is selected.
            RadioButtonWindowsAuthentication.Checked = My.Settings.SqlServerUseWindowsSecurity
            If My.Settings.SqlServerUseWindowsSecurity Then
                RadioButtonWindowsAuthentication.Checked = True
                If ComboBoxSqlServer.Text <> "" And ComboBoxSqlCatalog.Text <> "" Then WizardPageSqlServerLogin.AllowNext = True
            Else
                RadioButtonSqlLogin.Checked = True
                If TextBoxSqlUsername.Text <> "" And TextBoxSqlUserPassword.Text <> "" And ComboBoxSqlServer.Text <> "" And ComboBoxSqlCatalog.Text <> "" Then WizardPageSqlServerLogin.AllowNext = True
            End If
            ' set the next page
            If _addressdata = Enums.addressBase.premium Or _addressdata = Enums.addressBase.premium_v2 Then
                WizardPageSqlServerLogin.NextPage = WizardPagePremiumSchema
            Else
                WizardPageSqlServerLogin.NextPage = WizardPageSelectSpatialTable
            End If

            ' The network is searched for servers only when no server name was remembered.
            If ComboBoxSqlServer.Text = "" Then PopulateSqlServerCb(ComboBoxSqlServer)


        End If

    End Sub


#End Region

#Region " Populate SqlServer combo box"

    ''' <summary>
    ''' Fills the combo box with the SQL Server instances found on the network. A default instance
    ''' is listed as its bare server name, and a named one as "server\instance". Errors in the
    ''' search are ignored, so a failed search leaves the list empty without any message.
    ''' </summary>
    Private Sub PopulateSqlServerCb(cb As ComboBox)

        Dim servers As DataTable = New DataTable()

        cb.Items.Clear()
        cb.Text = ""

        Try

            ' get all servers
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            servers = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()

            For Each row As DataRow In servers.Rows
                ' An instance name that contains "$VMM$" is also listed under the server name
                ' alone.
                If row("InstanceName").ToString = "" Or InStr(row("InstanceName").ToString, "$VMM$") > 0 Then
                    cb.Items.Add(row("ServerName"))
                Else
                    cb.Items.Add(row("ServerName").ToString + "\" + row("InstanceName").ToString)
                End If
            Next row

        Catch ex As Exception

        Finally
            ' This runs even after a failed search: it reselects the remembered server only when
            ' it appears in the list. The text was cleared above, so otherwise the box stays
            ' empty.
            If My.Settings.SqlServerServer <> "" Then
                For Each thing As String In cb.Items
                    If thing = My.Settings.SqlServerServer Then
                        cb.Text = thing
                        Exit For
                    End If
                Next
            End If
            Windows.Forms.Cursor.Current = Cursors.Default
            ' servers starts out as a new table, so there is always something to dispose here,
            ' even when the search threw.
            If Not servers Is Nothing Then
                servers.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lists the user databases on the server behind the open _sqlConnection, so ConnectToSqlServer
    ''' must succeed first. The system databases master, model, msdb and tempdb are left out. When
    ''' the stored-procedure query fails, the connection's "Databases" schema is used instead, and
    ''' failures there are ignored, which leaves the list empty.
    ''' </summary>
    Private Sub PopulateSqlDatabaseCb(cb As ComboBox)

        cb.Items.Clear()
        cb.Text = ""

        Dim qry As String = "exec sp_catalogs_rowset;2"
        Try
            Dim qryCommand As SqlCommand = New SqlCommand(qry, _sqlConnection)
            Dim catalog As SqlDataReader
            Dim catalogName As String
            catalog = qryCommand.ExecuteReader()
            Try
                While catalog.Read()
                    catalogName = catalog.GetString(0)
                    If catalogName.ToLower <> "master" And catalogName.ToLower <> "model" And catalogName.ToLower <> "msdb" And catalogName.ToLower <> "tempdb" Then
                        cb.Items.Add(catalogName)
                    End If
                End While
            Finally
                ' The reader is closed in a Finally block, so the connection is free again for the
                ' fallback query or for later use.
                catalog.Close()
            End Try
        Catch ex As Exception

            Try
                Dim dbTable As DataTable
                cb.Items.Clear()
                dbTable = _sqlConnection.GetSchema("Databases")
                For i As Integer = 0 To dbTable.Rows.Count - 1
                    ' Database ids 1 to 4 are the SQL Server system databases, so only ids above 4
                    ' are listed.
                    If dbTable.Rows(i)("dbid") > 4 Then
                        Dim catalogName As String
                        catalogName = dbTable.Rows(i)("database_name").ToString
                        cb.Items.Add(catalogName)
                    End If
                Next
            Catch ex2 As Exception
            End Try


        End Try
        ' Selects the remembered database when it is in the list; otherwise the text stays empty.
        For Each thing As String In cb.Items
            If thing = My.Settings.SqlServerDatabase Then
                cb.Text = thing
                Exit For
            End If
        Next

    End Sub


#End Region

#Region "Get sql server setup"
    ''' <summary>
    ''' Reconnects on every drop-down, with the current server and login values, before the database
    ''' list is filled, so the list always matches what is typed at that moment. A failed connection
    ''' leaves the list empty.
    ''' </summary>
    Private Sub ComboBoxSqlCatalog_DropDown(sender As Object, e As EventArgs) Handles ComboBoxSqlCatalog.DropDown

        Cursor.Current = Cursors.WaitCursor
        ' try connecting
        If ConnectToSqlServer() Then
            PopulateSqlDatabaseCb(ComboBoxSqlCatalog)
        Else
            ComboBoxSqlCatalog.Items.Clear()
            ComboBoxSqlCatalog.Text = ""
        End If
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Recomputes Next for the selected login mode. SQL login needs a user name, password, server
    ''' and database; Windows authentication needs only a server and database.
    ''' </summary>
    Private Sub ComboBoxSqlCatalog_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSqlCatalog.SelectedIndexChanged

        If RadioButtonSqlLogin.Checked Then
            If TextBoxSqlUsername.Text <> "" And TextBoxSqlUserPassword.Text <> "" And ComboBoxSqlServer.Text <> "" And ComboBoxSqlCatalog.Text <> "" Then
                WizardPageSqlServerLogin.AllowNext = True
            Else
                WizardPageSqlServerLogin.AllowNext = False
            End If

        End If
        If RadioButtonWindowsAuthentication.Checked Then
            If ComboBoxSqlServer.Text <> "" And ComboBoxSqlCatalog.Text <> "" Then
                WizardPageSqlServerLogin.AllowNext = True
            Else
                WizardPageSqlServerLogin.AllowNext = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Checks the server and login fields, then rebuilds _connectionString and opens the shared
    ''' _sqlConnection with it. The result is True only when the connection ends up open, and a
    ''' failed login clears _connectionString.
    ''' </summary>
    Private Function ConnectToSqlServer() As Boolean

        Dim result As Boolean = False

        If ComboBoxSqlServer.Text = "" Then
            MyMsgBox("Server not specified", MsgBoxStyle.Exclamation, _appName)
            Return False
        End If

        If (RadioButtonSqlLogin.Checked = True AndAlso (TextBoxSqlUsername.Text = "" Or TextBoxSqlUserPassword.Text = "")) Then
            MyMsgBox("User name or password not entered", MsgBoxStyle.Exclamation, _appName)
            Return False
        End If

        If IsNothing(_sqlConnection) Then
            _sqlConnection = New SqlConnection
        Else
            ' An open connection is closed first, because a new connection string cannot be set
            ' while it is open.
            If _sqlConnection.State = ConnectionState.Open Then _sqlConnection.Close()
        End If
        _connectionString = makeSqlServerConnectionString(ComboBoxSqlServer.Text, RadioButtonWindowsAuthentication.Checked, TextBoxSqlUsername.Text, TextBoxSqlUserPassword.Text)
        _sqlConnection.ConnectionString = _connectionString
        Try
            Cursor.Current = Cursors.WaitCursor
            _sqlConnection.Open()
        Catch ex As Exception
            MyMsgBox("SQL Server Login failed", MsgBoxStyle.Exclamation, _appName)
            _connectionString = ""
        Finally
            Cursor.Current = Cursors.Default
        End Try

        ' The result is taken from the connection state, not from the Try block, so a failed open
        ' returns False.
        If _sqlConnection.State = ConnectionState.Open Then result = True

        Return result


    End Function

#End Region

#End Region

#Region "Misc"


    ''' <summary>
    ''' The server name is inserted exactly as typed, and so are the user name and password unless
    ''' quoteConnValue must quote them. Example: server "HOST\SQLEXPRESS" with integrated
    ''' security gives "Data Source=HOST\SQLEXPRESS;Integrated Security=SSPI;".
    ''' </summary>
    Private Function makeSqlServerConnectionString(ByVal serverName As String, ByVal useIntegratedSecurity As Boolean, ByVal userName As String, ByVal password As String) As String
        If useIntegratedSecurity Then
            Return "Data Source=" & serverName & ";Integrated Security=SSPI;"
        Else
            Dim retString As New StringBuilder
            retString.Append("Data Source=" & serverName)
            ' Example with SQL login: server "HOST", user "loader" and password "a;b" give "Data
            ' Source=HOST;User id=loader;Password="a;b";".
            retString.Append(";User id=" & quoteConnValue(userName))
            retString.Append(";Password=" & quoteConnValue(password))
            retString.Append(";")
            Return retString.ToString
        End If
    End Function

    ''' <summary>
    ''' A value that holds a semicolon or a quote, or starts or ends with a space, is put in double
    ''' quotes, so that it stays one value of the connection string; any other value is returned as
    ''' it is.
    ''' </summary>
    Private Function quoteConnValue(ByVal value As String) As String
        ' A single quote also triggers quoting.
        If value.IndexOfAny({";"c, """"c, "'"c}) < 0 AndAlso value = value.Trim() Then Return value
        ' Embedded double quotes are doubled inside the quotes. Example: he"llo becomes "he""llo".
        Return """" & value.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Searches the network again. The box is cleared first and reselects the remembered server
    ''' only when that server is found again.
    ''' </summary>
    Private Sub ButtonRefresh_Click(sender As Object, e As EventArgs) Handles ButtonRefresh.Click

        PopulateSqlServerCb(ComboBoxSqlServer)

    End Sub



#End Region
#End Region


End Class
