Imports System.IO
Imports AeroWizard
Imports Talbenor.AddressLoader

''' <summary>Each target's login page builds its connection string and connects, or ends in its own error path.</summary>
Public Class TargetTests
    ''' <summary>
    ''' Fills in the PostGIS login page and runs its BeforeMoveNext handler. The page must not be
    ''' cancelled. The form must keep the connection string, with its parts in the order Server,
    ''' Port, User Id, Password, Database. It must also record the PostGIS target and a transaction
    ''' size of -1 for "Whole File".
    ''' </summary>
    <Fact>
    Public Sub PostgisLoginBuildsTheConnectionAndConnects()
        Dim db = TestDatabase
        Using form As FormAero = NewLoaderForm()
            form.TextBoxPostgisHost.Text = db.Host
            form.TextBoxPostgisPort.Text = db.Port.ToString()
            form.TextBoxPostgisDatabase.Text = db.Database
            form.TextBoxPostgisUsername.Text = db.Username
            form.TextBoxPostgisPassword.Text = db.Password
            form.ComboBoxPostGisTransactionSize.Text = "Whole File"
            form.CheckBoxPostgisSavePassword.Checked = True
            Dim e As New WizardPageConfirmEventArgs()
            Invoke(form, "WizardPagePostgisLogin_BeforeMoveNext", form.WizardPagePostgisLogin, e)
            Assert.False(e.Cancel)
            Assert.Equal(String.Format("Server={0};Port={1};User Id={2};Password={3};Database={4};", db.Host, db.Port, db.Username, db.Password, db.Database),
                         GetField(form, "_connectionString"))
            Assert.Equal(Enums.databaseType.Postgis, CType(GetField(form, "_databaseType"), Enums.databaseType))
            Assert.Equal(-1, GetField(form, "_transactionSize"))
            ' The saved password is kept encrypted.
            Assert.NotEqual(db.Password, Talbenor.AddressLoader.My.MySettings.Default.PostgisPassword)
            ' Decrypting the saved setting with the loader's key gives back the password that was
            ' typed in.
            Assert.Equal(db.Password, New Encryption().DecryptFromBase64String(Talbenor.AddressLoader.My.MySettings.Default.PostgisPassword, "<crypto-key>"))
        End Using
    End Sub

    ''' <summary>
    ''' Nothing answers at "dbhost:1521/ORCL". The Oracle handler keeps the ORA-12541 text, leaves
    ''' no Oracle connection and leaves the connection string empty.
    ''' </summary>
    <Fact>
    Public Sub OracleAndSqlServerLoginsEndInTheirConnectionErrors()
        Using form As FormAero = NewLoaderForm()
            form.TextBoxOracleServer.Text = "dbhost:1521/ORCL"
            form.TextBoxOracleUser.Text = "scott"
            form.TextBoxOraclePassword.Text = "tiger"
            form.ComboBoxOracleTransactionSize.Text = "1000"
            Invoke(form, "WizardPageOracleLogin_BeforeMoveNext", form.WizardPageOracleLogin, New WizardPageConfirmEventArgs())
            Assert.Contains("ORA-12541: cannot connect to data source 'dbhost:1521/ORCL'", CStr(GetField(form, "_exceptionMessage")))
            Assert.Null(GetField(form, "_oracleConnection"))
            Assert.Equal("", GetField(form, "_connectionString"))

            ' With integrated security, the user name and password are left out of the SQL Server
            ' connection string. With a SQL login they appear as "User id" and "Password".
            Assert.Equal("Data Source=HOST\SQLEXPRESS;Integrated Security=SSPI;", Invoke(form, "makeSqlServerConnectionString", "HOST\SQLEXPRESS", True, "sa", "pw"))
            Assert.Equal("Data Source=HOST;User id=sa;Password=pw;", Invoke(form, "makeSqlServerConnectionString", "HOST", False, "sa", "pw"))
            ' A semicolon in a password stays in the password.
            Assert.Equal("p;w", New System.Data.SqlClient.SqlConnectionStringBuilder(CStr(Invoke(form, "makeSqlServerConnectionString", "HOST", False, "sa", "p;w"))).Password)
            ' A SQL login to port 1 on the local address cannot connect. An error message is kept,
            ' no connection is held, and the target stays None.
            form.ComboBoxSqlServer.Text = "127.0.0.1,1"
            form.ComboBoxSqlCatalog.Text = "addresses"
            form.RadioButtonSqlLogin.Checked = True
            form.TextBoxSqlUsername.Text = "sa"
            form.TextBoxSqlUserPassword.Text = "pw"
            form.ComboBoxSqlServerTransactionSize.Text = "No transactions"
            Invoke(form, "WizardPageSqlServerLogin_BeforeMoveNext", form.WizardPageSqlServerLogin, New WizardPageConfirmEventArgs())
            Assert.NotEqual("", GetField(form, "_exceptionMessage"))
            Assert.Null(GetField(form, "_sqlConnection"))
            Assert.Equal(Enums.databaseType.None, CType(GetField(form, "_databaseType"), Enums.databaseType))
        End Using
    End Sub

    ''' <summary>
    ''' The saved PostGIS password is set to a value that cannot be decrypted. Showing the page must
    ''' leave the password box empty and Next disabled. Finally puts the setting back, so later
    ''' tests see it unchanged.
    ''' </summary>
    <Fact>
    Public Sub ASavedPasswordThatCannotBeDecryptedLeavesThePostgisLoginPageWithoutOne()
        Dim saved As String = Talbenor.AddressLoader.My.MySettings.Default.PostgisPassword
        Try
            Talbenor.AddressLoader.My.MySettings.Default.PostgisPassword = "AAAA"
            Using form As FormAero = NewLoaderForm()
                Invoke(form, "WizardPagePostgisLogin_BeforeDisplay", form.WizardPagePostgisLogin, EventArgs.Empty)
                Assert.Equal("", form.TextBoxPostgisPassword.Text)
                Assert.False(form.WizardPagePostgisLogin.AllowNext)
            End Using
        Finally
            Talbenor.AddressLoader.My.MySettings.Default.PostgisPassword = saved
        End Try
    End Sub

    ''' <summary>
    ''' "-targetDatabase:New" is a shortened "NewFile" and is given an .accdb path. The run reports
    ''' that it cannot create the Access database. The log still shows the ACE OLEDB connection
    ''' string built from that path, and no file is left behind.
    ''' </summary>
    <Fact>
    Public Sub NewAccessFileGetsItsConnectionStringAndEndsWithoutAnAccessProvider()
        Dim data As String = NewFolder(), work As String = NewFolder()
        Dim accdb As String = Path.Combine(NewFolder(), "addresses.accdb")
        WriteCsv(data, "AB_COU_1.csv", {Record("AddressBaseColumns.csv", Nothing, "uprn=100000000001", "change_type=I")})
        Dim run = RunUnattended(Host, "-dataFolder:" & data, "-workFolder:" & work, "-targetDatabase:New", "-filePath:" & accdb, "-table:ab3")
        Assert.Contains("Unable to create Access database", run.Item2)
        Assert.Contains("Connection details: " & vbTab & "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & accdb, LastLog(work))
        Assert.False(File.Exists(accdb))
    End Sub
End Class
