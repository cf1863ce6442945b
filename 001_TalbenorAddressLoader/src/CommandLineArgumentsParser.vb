''' <summary>
''' Defines the command-line options this program recognises, reads the process arguments against
''' them, and records which were supplied and with what value. The constructor builds and sorts the
''' option list, then parses the arguments. Parsing asks FindMatch for each argument, which accepts
''' any unambiguous prefix. The matched commandOption is then marked Supplied and given its value.
''' Callers then query the same list through Arguments, FindMatchSupplied and ArgumentsSupplied. A
''' -help argument prints the option table and ends the process at once.
''' </summary>
Public Class CommandLineArgumentsParser
    Public Enum OptionValueTypes As Integer
        Folder
        FilePath
        YesNo
        NNN
        Word
        FreeText
        CSV
        None
    End Enum

    ''' <summary>
    ''' Kept sorted by name after defineOptions, so every index returned by FindMatch or loadOption
    ''' refers to this sorted order.
    ''' </summary>
    Dim _options As List(Of commandOption) = Nothing
    Dim _log As Logfile

    ' Runs at the initialise phase when the program starts
    Public Sub New(log As Logfile)
        _log = log
        ' defineOptions must run before parseCla, because parsing looks every argument up in
        ' _options.
        defineOptions()
        parseCla()
    End Sub


    'Scan the command line of the program start for any options and load any found
    Private Sub parseCla()
        ' Ends early when there is no command line at all, leaving every option unsupplied.
        If String.IsNullOrWhiteSpace(Environment.CommandLine) Then Exit Sub
        ' This is a GUI program, but the command line arguments can still be ready from the console
        ' This ensures the command line args are also written to console
        ' (ie when reading those supplied by a bat file)
        ' Attach to the parent Console
        ' That done any command line args can still be ready in the normal manner.
        ' kernel32 exists only on Windows; elsewhere the process already writes to its console.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then AttachConsole(-1)
        Dim responseBuilder As New Text.StringBuilder
        ' Element 0 of this array is normally the program path, which is why the loop below treats
        ' index 0 specially.
        Dim commandLineArgs As String() = Environment.GetCommandLineArgs
        For argIndex As Integer = 0 To commandLineArgs.GetUpperBound(0)
            Dim cla As String = commandLineArgs(argIndex)
            ' And binds tighter than Or, so this skips only argument 0 when it ends in ".exe". A
            ' program name without that ending goes through loadOption like any other argument.
            If argIndex > 0 Or argIndex = 0 And Not cla.ToLower.EndsWith(".exe") Then
                ' This cla is not the program name
                Dim result = loadOption(cla)
                ' Reaching help ends the process straight away, so arguments after it are never
                ' parsed. Unrecognised arguments collected so far are not written.
                If result <> -1 Then
                    If _options(result).Name.ToLower = "-help" Then
                        outputHelp()
                        End
                    End If
                Else
                    ' This cla was not recognised
                    If responseBuilder.Length > 0 Then
                        responseBuilder.Append(vbCrLf)
                    End If
                    responseBuilder.Append(String.Format("Not recognised: {0}", cla))
                End If
            End If
        Next
        ' All unrecognised arguments are reported together, one per line, and parsing still
        ' continues without them.
        If responseBuilder.Length > 0 Then
            writeBoth(responseBuilder.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Sends the message to the log file and to the console attached above, so batch-file users see
    ''' it too.
    ''' </summary>
    Private Sub writeBoth(message As String)
        _log.Write(message)
        Console.WriteLine(message)
    End Sub
    Private Sub outputHelp()
        Console.WriteLine("")
        Console.WriteLine(Application.ProductName & " - " & Application.ProductVersion)
        Console.WriteLine("Command line arguments have the form: -argument or -argument:value")
        Console.WriteLine("For example: -dropIndex or -dataFolder:" & Chr(34) & "C:\data folder" & Chr(34))
        Console.WriteLine("They are case insensitive and can be shortened to the minimum number of distinguishing characters")
        Console.WriteLine("For example: -pA will be recognised as -password")
        Console.WriteLine("The values for -targetDatabase can also be shortened")
        Console.WriteLine("Below are the recognised arguments:")
        For Each cmdOption In _options
            Console.WriteLine(cmdOption.ToString)
        Next
        Console.WriteLine("")
    End Sub
    Private Sub defineOptions()
        _options = New List(Of commandOption)
        _options.Add(New commandOption("help", OptionValueTypes.None, "Displays this help"))
        _options.Add(New commandOption("dataFolder", OptionValueTypes.Folder, "Folder containing CSV data files"))
        _options.Add(New commandOption("workFolder", OptionValueTypes.Folder, "Folder for log file and unzipped data - omit to use AppData"))
        _options.Add(New commandOption("targetDatabase", OptionValueTypes.Word, "One of: 'SQLServer', 'PostGIS', 'Oracle', 'NewFile' or 'ExistingFile'"))
        _options.Add(New commandOption("server", OptionValueTypes.FreeText, "The host/server for SQLServer, PostGIS or Oracle"))
        _options.Add(New commandOption("user", OptionValueTypes.FreeText, "The user name for SQLServer, PostGIS or Oracle"))
        _options.Add(New commandOption("password", OptionValueTypes.FreeText, "The user password for SQLServer, PostGIS or Oracle"))
        _options.Add(New commandOption("database", OptionValueTypes.FreeText, "The database name for SQLServer or PostGIS"))
        _options.Add(New commandOption("port", OptionValueTypes.NNN, "The port number for PostGIS (defaults to 5432 if omitted)"))
        _options.Add(New commandOption("windowsAuthentication", OptionValueTypes.None, "Use Windows Authentication on SQLServer, i.e. instead of -username and -password"))
        _options.Add(New commandOption("bulkCopy", OptionValueTypes.None, "Use bulk copy - SQLServer/Inserts only"))
        _options.Add(New commandOption("filePath", OptionValueTypes.FilePath, "The full file path for NewFile and ExistingFile"))
        _options.Add(New commandOption("table", OptionValueTypes.Word, "The data table into which the addresses will be loaded (AddressBase and AddressBase Plus only)"))
        _options.Add(New commandOption("transactionSize", OptionValueTypes.NNN, "Transaction size, e.g. -trans:10000, -trans:File or -trans:None. Defaults to None if -trans omitted"))
        _options.Add(New commandOption("dropIndexes", OptionValueTypes.None, "Drop indexes before load and rebuild afterwards"))
        _options.Add(New commandOption("truncate", OptionValueTypes.None, "Empty database tables before loading data"))
        _options.Add(New commandOption("interfaceTable", OptionValueTypes.None, "Create an interface table (dropping any extant one) - AddressBase Premium only"))
        _options.Add(New commandOption("gazetteerView", OptionValueTypes.FreeText, "Create a gazetteer view"))
        _options.Add(New commandOption("lpiGazetteerView", OptionValueTypes.FreeText, "Create an LPI gazetteer view (AddressBase Premium only)"))
        _options.Add(New commandOption("fullTextIndex", OptionValueTypes.None, "Create a full text index (SQLServer only, (tsvector indexes are included on PostGIS; full text indexing not supported on Oracle))"))
        _options.Add(New commandOption("prefix", OptionValueTypes.FreeText, "The prefix for AddressBase Premium tables"))
        ' Sorting puts the help listing in alphabetical order and fixes the indices used
        ' elsewhere. The comparison is the culture-aware String.CompareTo on the dash-prefixed
        ' names.
        _options.Sort(AddressOf sortOptions)
    End Sub
    Private Function sortOptions(x As commandOption, y As commandOption) As Integer
        Return x.Name.CompareTo(y.Name)
    End Function
    ''' <summary>
    ''' FindMatch chooses the option. This method then sets Supplied, except for help, and extracts
    ''' any value after the first colon. It returns the matched index, or -1 when the argument is
    ''' unknown or ambiguous.
    ''' </summary>
    Private Function loadOption(cla As String) As Integer
        'Return the option matched, or -1
        Dim result As Integer = -1
        Dim foundIndex As Integer = FindMatch(cla)
        If foundIndex <> -1 Then
            If _options(foundIndex).Name.ToLower <> "-help" Then _options(foundIndex).Supplied = True
            Dim WorkString As String = Nothing
            ' Only the first colon separates name from value, so a drive letter such as C: stays
            ' inside the value.
            Dim colonPosn = cla.IndexOf(":")
            If colonPosn <> -1 Then
                Dim valueLength = cla.Length - colonPosn - 1
                WorkString = cla.Substring(colonPosn + 1, valueLength)
                Dim startAt = 0
                ' One surrounding quote is dropped from each end. For -dataFolder:"C:\data folder"
                ' the colon is at 11 and the raw value has 16 characters. startAt becomes 1 and
                ' the length becomes 14, giving C:\data folder.
                If WorkString.StartsWith(Chr(34)) Then
                    startAt = 1
                    valueLength = valueLength - 1
                End If
                If WorkString.EndsWith(Chr(34)) Then
                    valueLength = valueLength - 1
                End If
                ' An empty value, such as -x: or -x:"", leaves SuppliedValue unchanged while the
                ' option still counts as supplied. A repeated option with a value overwrites the
                ' earlier one.
                If valueLength > 0 Then _options(foundIndex).SuppliedValue = WorkString.Substring(startAt, valueLength)
            End If
            result = foundIndex
        End If
        Return result
    End Function
    ''' <summary>
    ''' Returns the index of the single option whose name starts with the argument's name part,
    ''' compared in lower case. It returns -1 when nothing or more than one option matches. For
    ''' example, -pa matches only -password, while -p matches -password, -port and -prefix and so
    ''' returns -1.
    ''' </summary>
    Public Function FindMatch(cla As String) As Integer
        Dim result As Integer = -1
        Dim wrkString = cla
        ' The dash is added so that a bare name such as "port" matches in the same way as "-port".
        If Not cla.StartsWith("-") Then wrkString = "-" & cla
        Dim delimiterPosn = wrkString.IndexOf(":")
        If delimiterPosn = -1 Then delimiterPosn = wrkString.Length
        Dim arg = wrkString.Substring(0, delimiterPosn).ToLower
        For i = 0 To _options.Count - 1
            If _options(i).Name.ToLower.StartsWith(arg) Then   ' Not case sensitive, accounts for abbreviations
                ' A second match makes the argument ambiguous, so the result is reset to -1 and
                ' the search stops.
                If result > -1 Then
                    result = -1
                    Exit For
                End If
                result = i
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Same as FindMatch, but also returns -1 for a known option that did not appear on the command
    ''' line.
    ''' </summary>
    Public Function FindMatchSupplied(cla As String) As Integer
        Dim result As Integer = FindMatch(cla)
        If result > -1 AndAlso Not _options(result).Supplied Then result = -1
        Return result
    End Function
    ''' <summary>
    ''' Matches input against a comma-separated word list by unambiguous, case-insensitive prefix,
    ''' returning the word's position or -1. Against
    ''' "SQLServer,PostGIS,Oracle,NewFile,ExistingFile", "new" gives 3 and "e" gives 4. Blank input
    ''' gives -1.
    ''' </summary>
    Public Function FindMatchingWord(input As String, CSWords As String) As Integer
        Dim result As Integer = -1
        If Not String.IsNullOrWhiteSpace(input) Then
            ' Each word is trimmed before comparing, so spaces after the commas do not matter.
            Dim wordlist As String() = CSWords.ToLower.Split(","c)
            Dim formInput = input.ToLower()
            For wordIndex As Integer = 0 To wordlist.GetUpperBound(0)
                If wordlist(wordIndex).Trim.StartsWith(formInput) Then
                    If result > -1 Then
                        result = -1
                        Exit For
                    End If
                    result = wordIndex
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' True when at least one option was marked Supplied. Help is never marked, so it does not
    ''' count here.
    ''' </summary>
    Public ReadOnly Property ArgumentsSupplied As Boolean
        Get
            Dim result As Boolean = False
            For index = 0 To _options.Count - 1
                If _options(index).Supplied Then result = True
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Returns the parser's own list, so changes made through it affect later lookups.
    ''' </summary>
    Public ReadOnly Property Arguments As List(Of commandOption)
        Get
            Return _options
        End Get
    End Property
    Public Class commandOption
        Private _name As String = Nothing
        Private _type As OptionValueTypes
        Private _defaultValue As String = Nothing
        Private _description As String = Nothing
        Private _supplied As Boolean = False
        Private _suppliedValue As String = Nothing
        Public Sub New()
        End Sub
        ''' <summary>
        ''' A leading dash is added when missing, so every stored name starts with "-", which the
        ''' matching and the help check rely on.
        ''' </summary>
        Public Sub New(name As String, type As OptionValueTypes, Optional description As String = Nothing)
            If name.StartsWith("-") Then
                _name = name
            Else
                _name = "-" & name
            End If
            _type = type
            If Not String.IsNullOrWhiteSpace(DefaultValue) Then _defaultValue = DefaultValue
            If Not String.IsNullOrWhiteSpace(description) Then _description = description
        End Sub
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Public Property Type As OptionValueTypes
            Get
                Return _type
            End Get
            Set(value As OptionValueTypes)
                _type = value
            End Set
        End Property
        Public Property DefaultValue As String
            Get
                Return _defaultValue
            End Get
            Set(value As String)
                _defaultValue = value
            End Set
        End Property
        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property
        Public Property Supplied As Boolean
            Get
                Return _supplied
            End Get
            Set(value As Boolean)
                _supplied = value
            End Set
        End Property
        Public Property SuppliedValue As String
            Get
                Return _suppliedValue
            End Get
            Set(value As String)
                _suppliedValue = value
            End Set
        End Property
        ''' <summary>
        ''' Builds one help line. Options that take a value get a ":value" suffix, and names shorter
        ''' than 24 characters are padded to 24. For example, "-port:value" (11 characters) gets 13
        ''' spaces, then a space and the description, so descriptions line up from column 25.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim commandLineCommentColumn As Integer = 24
            Dim sb As New Text.StringBuilder(_name)
            If _type <> OptionValueTypes.None Then
                sb.Append(":value")
            End If
            If Not String.IsNullOrWhiteSpace(_description) Then
                If sb.Length < commandLineCommentColumn Then
                    While sb.Length < commandLineCommentColumn
                        sb.Append(" ")
                    End While
                End If
                sb.AppendFormat(" {0}", _description)
            End If
            Return sb.ToString
        End Function
    End Class
End Class
