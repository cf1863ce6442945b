Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Talbenor.AddressLoader

''' <summary>
''' Makes the loader's form as its constructor does, less the licence check that the constructor
''' holds (the licence client here always refuses), so that the tests begin behind the check. Its
''' Main runs the unattended load in a process of its own, since that run ends its process.
''' </summary>
Friend Module LoaderHost
    Private Const AnyInstance As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    <STAThread>
    Friend Sub Main()
        Application.Run(NewLoaderForm(True))
    End Sub

    ''' <summary>
    ''' In the test process the loader's files are not beside the entry program (xunit's), so the
    ''' feature codes are read only when the loader has a process of its own.
    ''' </summary>
    Friend Function NewLoaderForm(Optional ByVal ownProcess As Boolean = False) As FormAero
        Dim form = CType(FormatterServices.GetUninitializedObject(GetType(FormAero)), FormAero)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(form, Nothing)
        ' The field initialisers of FormAero.StartAndDataFiles.vb, which run in the constructor.
        Dim initial As New Dictionary(Of String, Object) From {
            {"_appName", "Talbenor Address Loader"}, {"_selectedCsvFiles", New List(Of String)}, {"_connectionString", ""},
            {"_exceptionMessage", ""}, {"_colIndexChangeType", -1}, {"_colIndexXcoord", -1}, {"_colIndexYcoord", -1},
            {"_workspaceFolder", ""}, {"_addressBaseTables", New List(Of tableInfo)}, {"_tablesInSchema", New List(Of String)},
            {"_recordMappings", New List(Of recordMapping)}, {"_allowFdb", True}, {"_fileDatabaseName", ""},
            {"_cryptoKey", "<crypto-key>"}, {"_lpiAddressColumn", "lpiaddress"}, {"_dpAddressColumn", "dpaddress"},
            {"_fcHash", New Hashtable(1000)},
            {"_truncateQuestion", "Truncating will remove all existing address data. Are you sure you want to do this?"},
            {"_finishPageTransactionText", "Data error caused transaction rollback - data has been discarded. Run without transactions to load maximum amount of data possible."},
            {"_targetTableDefinitions", New List(Of tableInfo)}, {"_exitCode", 2}}
        For Each pair In initial
            GetType(FormAero).GetField(pair.Key, AnyInstance).SetValue(form, pair.Value)
        Next
        ' The handlers of the form's own events, which the constructor attaches.
        AddHandler form.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), form, "FormAero_Load"), EventHandler)
        AddHandler form.FormClosing, CType([Delegate].CreateDelegate(GetType(FormClosingEventHandler), form, "FormAero_FormClosing"), FormClosingEventHandler)
        Invoke(form, "InitializeComponent")
        ' The rest of the constructor, the licence check left out.
        _log = New Logfile()
        ' In the test process the arguments are xunit's, which the parser would list as not recognised.
        Dim console As IO.TextWriter = System.Console.Out
        If Not ownProcess Then System.Console.SetOut(IO.TextWriter.Null)
        Dim cla As New CommandLineArgumentsParser(_log)
        System.Console.SetOut(console)
        SetField(form, "_cla", cla)
        _gvRunFromCommandLine = cla.ArgumentsSupplied
        If _gvRunFromCommandLine Then
            Dim workFolder As Integer = cla.FindMatchSupplied("workfolder")
            If workFolder > -1 Then _log.LogfileFolder = cla.Arguments(workFolder).SuppliedValue
            form.ShowInTaskbar = False
            form.Visible = False
        End If
        If ownProcess Then Invoke(form, "readFeatureCodeDefinitions")
        Return form
    End Function

    Friend Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(name, AnyInstance).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Friend Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, AnyInstance).GetValue(target)
    End Function

    Friend Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, AnyInstance).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Runs the unattended load with these arguments in a process of its own; returns its exit
    ''' code and what it wrote to the console.
    ''' </summary>
    Friend Function RunUnattended(ByVal exe As String, ParamArray args As String()) As Tuple(Of Integer, String)
        Dim info As New ProcessStartInfo("mono", "--debug " & Quote(exe) & " " & String.Join(" ", args.Select(AddressOf Quote))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(300000) Then p.Kill()
            Return Tuple.Create(p.ExitCode, output & errors.Result)
        End Using
    End Function

    Private _host As String

    ''' <summary>
    ''' This test assembly under an .exe name, which runs the loader behind the licence check: the
    ''' loader skips a first argument ending in ".exe" (its own path) and reports any other.
    ''' </summary>
    Friend ReadOnly Property Host As String
        Get
            If _host Is Nothing Then
                Dim dll As String = GetType(LoaderHost).Assembly.Location
                _host = Path.ChangeExtension(dll, ".exe")
                File.Copy(dll, _host, True)
                File.Copy(dll & ".config", _host & ".config", True)
            End If
            Return _host
        End Get
    End Property

    ''' <summary>The loader as its users start it.</summary>
    Friend ReadOnly Property LoaderExe As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalbenorAddressLoader.exe")
        End Get
    End Property

    Private Function Quote(ByVal arg As String) As String
        Return """" & arg.Replace("""", "\""") & """"
    End Function
End Module
