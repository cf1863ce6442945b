' Starts the application and prepares its main window. RunApplication passes the default form
' instance to Application.Run, and creating that instance runs the constructor. The constructor
' builds the controls, switches to batch mode when command-line arguments are present, checks the
' licence and ends the process if the check fails. It then attaches a file logger, opens a
' SQLite-backed store and loads column indexes. Fields hold one connection object per provider
' (PostgreSQL, OLE DB, SQL Server, Oracle), selection lists, counters and run flags, all shared by
' the form's methods.
#Region "Imports"

Imports Npgsql
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

#End Region

''' <summary>
'''  The main form class of the AddressLoader application
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class ScriptGeneratorForm
    Inherits System.Windows.Forms.Form

#Region "Controls"

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _listBox2 As System.Windows.Forms.ListBox
    Private _label15 As System.Windows.Forms.Label
    Private _label16 As System.Windows.Forms.Label
    Private _progressBar1 As System.Windows.Forms.ProgressBar
    Private _textBox12 As System.Windows.Forms.TextBox
    Private _label17 As System.Windows.Forms.Label
    Private _label18 As System.Windows.Forms.Label
    Private _comboBox2 As System.Windows.Forms.ComboBox
    Private _textBox13 As System.Windows.Forms.TextBox
    Private _checkBox8 As System.Windows.Forms.CheckBox
    Private _label19 As System.Windows.Forms.Label
    Private _label20 As System.Windows.Forms.Label
    Private _textBox14 As System.Windows.Forms.TextBox
    Private _panel3 As System.Windows.Forms.Panel
    Private _label21 As System.Windows.Forms.Label
    Private _label22 As System.Windows.Forms.Label
    Private _checkBox9 As System.Windows.Forms.CheckBox
    Private _label23 As System.Windows.Forms.Label
    Private _checkBox10 As System.Windows.Forms.CheckBox
    Private _label24 As System.Windows.Forms.Label
    Private _textBox15 As System.Windows.Forms.TextBox
    Private _comboBox3 As System.Windows.Forms.ComboBox
    Private _textBox16 As System.Windows.Forms.TextBox
    Private _button4 As System.Windows.Forms.Button
    Private _label25 As System.Windows.Forms.Label
    Private _comboBox4 As System.Windows.Forms.ComboBox
    Private _label26 As System.Windows.Forms.Label
    Private _label27 As System.Windows.Forms.Label
    Private _radioButton5 As System.Windows.Forms.RadioButton
    Private _comboBox5 As System.Windows.Forms.ComboBox
    Private _radioButton6 As System.Windows.Forms.RadioButton
    Private _checkBox11 As System.Windows.Forms.CheckBox
    Private _textBox17 As System.Windows.Forms.TextBox
    Private _comboBox6 As System.Windows.Forms.ComboBox
    Private _checkBox12 As System.Windows.Forms.CheckBox
    Private _label28 As System.Windows.Forms.Label
    Private _checkBox13 As System.Windows.Forms.CheckBox
    Private _folderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Private _openFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private _saveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Private _label29 As System.Windows.Forms.Label
    Private _label30 As System.Windows.Forms.Label
    Private _label31 As System.Windows.Forms.Label
    Private _checkBox14 As System.Windows.Forms.CheckBox
    Private _panel4 As System.Windows.Forms.Panel
    Private _label32 As System.Windows.Forms.Label
    Private _label33 As System.Windows.Forms.Label
    Private _label34 As System.Windows.Forms.Label
    Private _comboBox7 As System.Windows.Forms.ComboBox
    Private _label35 As System.Windows.Forms.Label
    Private _label36 As System.Windows.Forms.Label
    Private _comboBox8 As System.Windows.Forms.ComboBox
    Private _label37 As System.Windows.Forms.Label
    Private _checkBox15 As System.Windows.Forms.CheckBox

#End Region

#Region "Private Declarations"

    ''' <summary>
    ''' Shared fields belong to the type rather than to a form instance, so every instance of the
    ''' form reads and writes the same two values.
    ''' </summary>
    Private Shared _isShared As Boolean
    Private Shared _dataFolder As String
    ''' <summary>
    ''' In Visual Basic these field initializers run after MyBase.New and before the rest of the
    ''' constructor body, so these resource strings are already loaded when InitializeComponent and
    ''' CheckLicense run.
    ''' </summary>
    Private _appTitle As String = ResourceStrings.GetString(1018762768)
    Private SelectedFileNames As List(Of String) = New List(Of String)
    ''' <summary>
    ''' The literal 0 becomes whichever DatabaseKind member has the underlying value 0.
    ''' </summary>
    Private _databaseKind As TableTypes.DatabaseKind = 0
    Private _licenseTier As TableTypes.TableType = TableTypes.TableType.None
    Private _connectionString As String = String.Empty
    ''' <summary>
    ''' One connection field exists per provider. Only the SQL Server and Oracle fields are set
    ''' explicitly to Nothing, but the PostgreSQL and OLE DB fields also start as Nothing by
    ''' default.
    ''' </summary>
    Private _postgresConnection As NpgsqlConnection
    Private _oleDbConnection As OleDbConnection
    Private _sqlConnection As SqlConnection = Nothing
    Private _lastError As String = String.Empty
    Private HasPendingUpdate As Boolean = False
    Private HasPendingRemoval As Boolean = False
    ''' <summary>
    ''' These three quotas start at -1, a value that cannot be mistaken for any zero or positive
    ''' quota.
    ''' </summary>
    Private PrimaryQuota As Integer = -1
    Private SecondaryQuota As Integer = -1
    Private TertiaryQuota As Integer = -1
    Private ExtractFolder As String = String.Empty
    Private _tables As List(Of TableDefinition) = New List(Of TableDefinition)
    Private _columnNames As List(Of String) = New List(Of String)
    Private _applyDirectly As Boolean = False

    Private RunPreparation As Boolean = False

    Private _filterItems As List(Of NameValuePair) = New List(Of NameValuePair)
    Private _skipPage As Boolean = True
    Private TargetFilePath As String = String.Empty
    Private IsDeleteMode As Boolean = False
    Private _oracleConnection As OracleConnection = Nothing
    Private _isSaved As Boolean = False
    Private _passwordKey As String = ResourceStrings.GetString(1018762765)
    Private _connectionPrefix As String = ResourceStrings.GetString(1018762968)
    Private _databaseName As String = ResourceStrings.GetString(1018762953)
    ''' <summary>
    ''' The 1000 is only the starting capacity. The Hashtable grows past it as entries are added.
    ''' </summary>
    Private _cache As Hashtable = New Hashtable(1000)
    Private RunPostProcessing As Boolean = False

    Private _confirmMessage As String = ResourceStrings.GetString(1018763001)
    Private _logFile As String = ResourceStrings.GetString(1018763095)

    ''' <summary>
    ''' As with _databaseKind, 0 becomes the ExportMode member whose underlying value is 0.
    ''' </summary>
    Private RunState As TableTypes.ExportMode = 0

    Private _columnMap As ColumnMap = Nothing
    Private RequestedEdition As TableTypes.TableType = TableTypes.TableType.None
    Private _detectedEdition As TableTypes.TableType = TableTypes.TableType.None
    Private _previousLoadState As TableTypes.TableType = TableTypes.TableType.None

    Private SelectedProfiles As List(Of TableDefinition) = New List(Of TableDefinition)
    Private _itemCount As Integer = 0
    Private _settings As ArgumentParser = Nothing
    Private PendingCount As Integer = 0
    ''' <summary>
    ''' This field is public and keeps its value of 2 unless it is reassigned. The constructor sets
    ''' it to -1 before ending the process when the licence check fails.
    ''' </summary>
    Public ExitCode As Integer = 2
    Private HasSourceTag As Boolean = False
    Private _schemaName As String = Nothing
    Private IsFallbackFile As Boolean = False
    ''' <summary>
    ''' This list and the one below have no initializer, so they stay Nothing until assigned, unlike
    ''' the lists declared above.
    ''' </summary>
    Private _currentObjects As List(Of ExistingTable)
    Private _selectedNames As List(Of String)
    Private _databaseName2 As String = String.Empty
    Private ConfigStore As SqliteStore = Nothing
    Private _isEnabled As Boolean = False
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The base Form must be constructed before the designer code adds controls to it.
        MyBase.New()

        ' initialise the form and its components
        InitializeComponent()

        ' GetCommandLineArgs puts the program path in element 0. A plain launch therefore gives
        ' Length 1, while "app.exe /x" gives Length 2 and turns on batch mode.
        Dim strArgs() As String = Environment.GetCommandLineArgs()
        If strArgs.Length > 1 Then
            ' Then we're in batch mode only
            Dialogs.IsBatchMode = True
            ' The parser is created only in batch mode, so _settings stays Nothing on an
            ' interactive launch.
            _settings = New ArgumentParser()
            _settings.ParseArguments(strArgs)
        End If

        ' test the project licence
        If CheckLicense() = False Then
            ' Environment.Exit ends the whole process with this code. Nothing after this point
            ' runs, and the form is never shown.
            ExitCode = -1
            Environment.Exit(ExitCode)
        End If

        ' The logger, store and column indexes are set up only after the licence check passes.
        Dialogs.Logger = New FileLogger()

        ConfigStore = New SqliteStore(GetStorePath())

        LoadColumnIndexes()

    End Sub

    ''' <summary>
    ''' Application entry point
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()>
    Public Shared Sub RunApplication()

        ' create and show the form
        Application.Run(My.Forms.ScriptGeneratorForm)

    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            ' Components are released only when disposal is explicit (disposing is True) and the
            ' container exists.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
