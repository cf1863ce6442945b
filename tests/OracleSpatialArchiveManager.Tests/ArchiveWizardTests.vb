Imports System.Drawing
Imports Oracle.ManagedDataAccess.Client
Imports OracleSpatialArchiveManager

''' <summary>
''' The wizard's jobs. No Oracle server can be had here, so each Oracle job runs to its connection
''' and ends in its own error path. One class, so the tests (which share the program's settings and
''' message boxes) run one at a time.
''' </summary>
Public Class ArchiveWizardTests

    Private Const Service As String = "orahost/ORCL"
    Private Const NoServer As String = "ORA-12541: cannot connect to data source 'orahost/ORCL'"

    ''' <summary>Pages 1 and 2: the owner's login typed in and tested, as the user does.</summary>
    Private Shared Function OwnerLoginTested(boxes As MessageBoxes) As ArchiveWizardAero
        Dim w As ArchiveWizardAero = Wizard.Open()
        Wizard.PressNext(w)
        Assert.Same(w.WizardPage2_Owner, w.WizardControl1.SelectedPage)
        w.TextBoxOracleServer.Text = Service
        w.TextBoxOracleSpatialOwnerUserName.Text = "GIS"
        w.TextBoxOracleSpatialOwnerPassword.Text = "owner-pw"
        w.ButtonTestOracleSpatialUserLogin.PerformClick()
        Return w
    End Function

    <Fact> ' Every refusal, and a failing check, stops the start
    Public Sub LicenceRefusalStopsTheStart()
        Dim previous As String = Environment.GetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST")
        Using w As ArchiveWizardAero = Wizard.Open(), boxes As New MessageBoxes()
            Try
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", Nothing)
                Assert.False(CBool(Wizard.Invoke(w, "LicenceCheck")))
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", "localhost")
                Assert.False(CBool(Wizard.Invoke(w, "LicenceCheck")))
            Finally
                Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", previous)
            End Try
            Assert.Equal(2, boxes.Texts.Count)
            Assert.StartsWith("Licence check exception:" & vbCrLf & "No local licence file was found", boxes.Texts(0))
            Assert.Equal("Licence not found", boxes.Texts(1))
        End Using
    End Sub

    <Fact> ' The owner's login test ends in the connection error; nothing is saved
    Public Sub OwnerLoginTestEndsInTheConnectionError()
        Dim saved As String = Global.OracleSpatialArchiveManager.My.MySettings.Default.OracleService
        Using boxes As New MessageBoxes(), w As ArchiveWizardAero = OwnerLoginTested(boxes)
            Assert.StartsWith(NoServer, w.LabelOracleSpatialOwnerTest.Text)
            Assert.Equal(Color.Red, w.LabelOracleSpatialOwnerTest.ForeColor)
            Assert.False(w.WizardPage2_Owner.AllowNext)
            Assert.True(w.ButtonTestOracleSpatialUserLogin.Enabled)
            Assert.Equal(saved, Global.OracleSpatialArchiveManager.My.MySettings.Default.OracleService)
        End Using
    End Sub

    <Fact> ' The login saved after a successful test is read back, its password decrypted
    Public Sub SavedOwnerLoginIsReadBackDecrypted()
        Dim settings = Global.OracleSpatialArchiveManager.My.MySettings.Default
        Dim before() As String = {settings.OracleService, settings.OracleSpatialOwnerUserName, settings.OracleSpatialOwnerPassword}
        Try
            ' As the owner page's Test button saves them once the connection opens.
            Dim key As String = CStr(GetType(ArchiveWizardAero).GetField("KEY", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
            settings.OracleService = Service
            settings.OracleSpatialOwnerUserName = "GIS"
            settings.OracleSpatialOwnerPassword = New Encryption().EncryptToBase64String("owner-pw", key)
            settings.Save()
            settings.Reload()
            Assert.NotEqual("owner-pw", settings.OracleSpatialOwnerPassword)

            Using w As ArchiveWizardAero = Wizard.Open()
                Wizard.PressNext(w)
                Assert.Equal(Service, w.TextBoxOracleServer.Text)
                Assert.Equal("GIS", w.TextBoxOracleSpatialOwnerUserName.Text)
                Assert.Equal("owner-pw", w.TextBoxOracleSpatialOwnerPassword.Text)
                Assert.True(w.ButtonTestOracleSpatialUserLogin.Enabled)
                Assert.False(w.WizardPage2_Owner.AllowNext) ' a new test is needed before Next
            End Using

            ' A password saved under another key is left out; the page opens for it to be typed.
            settings.OracleSpatialOwnerPassword = New Encryption().EncryptToBase64String("owner-pw", "other-key")
            Using w As ArchiveWizardAero = Wizard.Open()
                Wizard.PressNext(w)
                Assert.Same(w.WizardPage2_Owner, w.WizardControl1.SelectedPage)
                Assert.Equal("", w.TextBoxOracleSpatialOwnerPassword.Text)
                Assert.False(w.ButtonTestOracleSpatialUserLogin.Enabled)
            End Using
        Finally
            settings.OracleService = before(0)
            settings.OracleSpatialOwnerUserName = before(1)
            settings.OracleSpatialOwnerPassword = before(2)
            settings.Save()
        End Try
    End Sub

    <Fact> ' Without the management login the owner page leads to the DBA login, which ends in the connection error; so does creating the management user
    Public Sub DbaLoginEndsInTheConnectionError()
        Using boxes As New MessageBoxes(), w As ArchiveWizardAero = OwnerLoginTested(boxes)
            w.WizardControl1.NextPage() ' as after a successful test
            Assert.Same(w.WizardPage3_User, w.WizardControl1.SelectedPage)
            Assert.False(CBool(Wizard.GetField(w, "ManagementUserExists")))

            w.TextBoxDBAUserName.Text = "SYSTEM"
            w.TextBoxDBAPassword.Text = "dba-pw"
            w.ButtonTestDBALogin.PerformClick()
            Assert.StartsWith(NoServer, w.LabelSystemUserLoginMessage.Text)
            Assert.False(w.WizardPage3_User.AllowNext)

            ' The management user is created on the tasks page through the DBA login.
            Dim ex = Assert.Throws(Of OracleException)(Function() Wizard.Invoke(w, "CreateManagementUser"))
            Assert.StartsWith(NoServer, ex.Message)
        End Using
    End Sub

    <Fact> ' The archive user must differ from the owner; its check and its creation end in the connection error
    Public Sub ArchiveUserEndsInTheConnectionError()
        Using boxes As New MessageBoxes(), w As ArchiveWizardAero = OwnerLoginTested(boxes)
            w.WizardControl1.NextPage()
            w.WizardControl1.NextPage()
            Assert.Same(w.WizardPage4_Archive, w.WizardControl1.SelectedPage)
            Assert.Contains("created by user GIS ", w.LabelArchiveUserIntro.Text)

            w.TextBoxArchiveUserName.Text = " gis "
            w.TextBoxArchiveUserPassword.Text = "archive-pw"
            Wizard.PressNext(w)
            Assert.Equal({"Please select a user which is not the source dataset owner"}, boxes.Texts)
            Assert.Same(w.WizardPage4_Archive, w.WizardControl1.SelectedPage)

            w.TextBoxArchiveUserName.Text = "GIS_ARCHIVE"
            Wizard.PressNext(w)
            Assert.StartsWith(NoServer, boxes.Texts.Last())
            Assert.Same(w.WizardPage4_Archive, w.WizardControl1.SelectedPage)

            ' The tablespace and the user are created on the tasks page as the management user.
            Wizard.SetField(w, "_archiveManager", New Oracle(Service, "archive_manager", "pw"))
            Dim ex As Exception = Assert.Throws(Of OracleException)(Function() Wizard.Invoke(w, "CreateArchiveUser"))
            Assert.StartsWith(NoServer, ex.Message)
        End Using
    End Sub

    <Fact> ' Listing the spatial tables ends in the connection error; a failed management login returns to the archive user page
    Public Sub TableListEndsInTheConnectionError()
        Using boxes As New MessageBoxes(), w As ArchiveWizardAero = OwnerLoginTested(boxes)
            w.WizardControl1.NextPage()
            w.WizardControl1.NextPage()
            Dim ex As Exception = Assert.Throws(Of Exception)(Sub() w.WizardControl1.NextPage(w.WizardPage5_Tables, True))
            Assert.StartsWith(NoServer, ex.Message)

            Wizard.SetField(w, "ManagementUserExists", True)
            w.WizardControl1.PreviousPage()
            w.WizardControl1.NextPage(w.WizardPage5_Tables, True)
            Assert.StartsWith(NoServer, boxes.Texts.Single())
            Assert.Same(w.WizardPage4_Archive, w.WizardControl1.SelectedPage)
        End Using
    End Sub

    <Fact> ' A failed step on the tasks page shows its fail icon, and Commit runs it again
    Public Sub TasksCommitShowsTheFailedStepAndRetries()
        Using w As ArchiveWizardAero = Wizard.Open()
            w.TextBoxOracleServer.Text = Service
            w.TextBoxArchiveUserName.Text = "GIS_ARCHIVE"
            Wizard.SetField(w, "_dbaUser", New Oracle(Service, "SYSTEM", "dba-pw"))
            w.WizardControl1.NextPage(w.WizardPage6_Tasks, True)
            Wizard.PressNext(w) ' creating the management user through the DBA login fails
            Assert.True(w.PictureBoxCreateManagementUserFail.Visible)
            Assert.StartsWith(NoServer, CStr(w.ListBoxLog.Items(0)))
            Assert.Equal("Archive management operations are unable to complete", w.ListBoxLog.Items.Cast(Of String).Last())

            ' With the management user in place, its login fails, on each Commit.
            Wizard.SetField(w, "ManagementUserExists", True)
            For Each attempt In {1, 2}
                Wizard.PressNext(w)
                Assert.True(w.PictureBoxCreateManagementUserFail.Visible)
                Assert.False(w.PictureBoxCreateManagementUserPass.Visible)
                Assert.StartsWith(NoServer, CStr(w.ListBoxLog.Items(0)))
            Next
        End Using
    End Sub

    <Fact> ' Switching archiving on logs the failed column steps, then stops at the archive table
    Public Sub ActivatingArchivingEndsInTheConnectionError()
        Using w As ArchiveWizardAero = Wizard.Open()
            w.TextBoxOracleSpatialOwnerUserName.Text = "GIS"
            w.TextBoxArchiveUserName.Text = "GIS_ARCHIVE"
            Wizard.SetField(w, "_archiveManager", New Oracle(Service, "archive_manager", "pw"))
            Wizard.Invoke(w, "ActivateArchiving", "A_TABLE_NAME_OF_22_CHR") ' too long: logged and skipped
            Dim ex = Assert.Throws(Of OracleException)(Function() Wizard.Invoke(w, "ActivateArchiving", "ROADS"))
            Assert.StartsWith(NoServer, ex.Message)
            Dim log = w.ListBoxLog.Items.Cast(Of String).ToList()
            Assert.Equal("Name of table A_TABLE_NAME_OF_22_CHR is greater than 21 characters, please shorten and run routine again", log(0))
            Assert.Equal({"Updating table ROADS for archiving", "Failed to drop columns on table ROADS"}, log.Skip(1).Take(2))
            Assert.Contains("Failed to create columns on table ROADS", log)
            Assert.Contains("Failed to update base table archive values", log)
            Assert.Equal("Creating archive objects for ROADS", log.Last())
        End Using
    End Sub

    <Fact> ' Switching archiving off stops at dropping the first trigger
    Public Sub DeactivatingArchivingEndsInTheConnectionError()
        Using w As ArchiveWizardAero = Wizard.Open()
            Wizard.SetField(w, "_archiveManager", New Oracle(Service, "archive_manager", "pw"))
            w.TextBoxOracleSpatialOwnerUserName.Text = "GIS"
            w.TextBoxArchiveUserName.Text = "GIS_ARCHIVE"
            Dim ex = Assert.Throws(Of OracleException)(Function() Wizard.Invoke(w, "DeactivateArchiving", "ROADS"))
            Assert.StartsWith(NoServer, ex.Message)
        End Using
    End Sub

End Class
