Imports System.IO
Imports System.IO.Compression
Imports Npgsql

''' <summary>
''' Small synthetic AddressBase files, laid out by the loader's own definition files, and the
''' test PostgreSQL that tests/run starts (TALBENOR_TEST_PG).
''' </summary>
Friend Module TestData
    ''' <summary>
    ''' One record of an edition (of one Premium table when table is given), its fields in the
    ''' column order of the definition file; each value is "column=value".
    ''' </summary>
    Friend Function Record(ByVal definition As String, ByVal table As String, ParamArray values As String()) As String
        Dim columns As New List(Of String)
        Dim inTable As Boolean = table Is Nothing
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, definition))
            Dim f As String() = line.Split(","c)
            If f(0) = "table" Then inTable = f(1) = table
            If f(0) = "column" AndAlso inTable Then columns.Add(f(1))
        Next
        Dim fields As String() = Enumerable.Repeat("", columns.Count).ToArray()
        For Each v In values
            Dim name As String = v.Substring(0, v.IndexOf("="c)), value As String = v.Substring(v.IndexOf("="c) + 1)
            If Not columns.Contains(name) Then Throw New ArgumentException(name & " is not a column of " & definition)
            fields(columns.IndexOf(name)) = If(value.Contains(" "), """" & value & """", value)
        Next
        Return String.Join(",", fields)
    End Function

    ''' <summary>A Premium file: header (version in field 7), the records, trailer.</summary>
    Friend Function PremiumLines(ByVal version As String, ParamArray records As String()) As String()
        Return {"10,""TEST"",9999,2020-01-01,0,2020-01-01,00:00:00," & version & ",""F"""}.Concat(records).Concat({"99,""I"",0,0,0,2020-01-01,0,2020-01-01,00:00:00"}).ToArray()
    End Function

    Friend Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "al-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Sub WriteCsv(ByVal folder As String, ByVal name As String, ByVal lines As IEnumerable(Of String))
        File.WriteAllText(Path.Combine(folder, name), String.Join(vbCrLf, lines) & vbCrLf)
    End Sub

    Friend Sub WriteZip(ByVal folder As String, ByVal name As String, ByVal entry As String, ByVal lines As IEnumerable(Of String))
        Using zip As ZipArchive = ZipFile.Open(Path.Combine(folder, name), ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry(entry).Open())
                w.Write(String.Join(vbCrLf, lines) & vbCrLf)
            End Using
        End Using
    End Sub

    ''' <summary>The newest log file the loader wrote in a work folder.</summary>
    Friend Function LastLog(ByVal workFolder As String) As String
        Return File.ReadAllText(New DirectoryInfo(workFolder).GetFiles("Log *.txt").OrderBy(Function(f) f.LastWriteTimeUtc).Last().FullName)
    End Function

    Friend ReadOnly Property TestDatabase As NpgsqlConnectionStringBuilder
        Get
            Dim cs As String = Environment.GetEnvironmentVariable("TALBENOR_TEST_PG")
            If String.IsNullOrEmpty(cs) Then Throw New InvalidOperationException("TALBENOR_TEST_PG is not set: run the tests with tests/run")
            Return New NpgsqlConnectionStringBuilder(cs)
        End Get
    End Property

    ''' <summary>Runs the unattended load of a data folder into the test PostGIS database.</summary>
    Friend Function LoadIntoPostgis(ByVal dataFolder As String, ByVal workFolder As String, ParamArray options As String()) As Tuple(Of Integer, String)
        Dim db = TestDatabase
        Return RunUnattended(Host, {"-dataFolder:" & dataFolder, "-workFolder:" & workFolder, "-targetDatabase:PostGIS", "-server:" & db.Host,
                             "-port:" & db.Port, "-database:" & db.Database, "-user:" & db.Username, "-password:" & db.Password}.Concat(options).ToArray())
    End Function

    ''' <summary>The rows of a query, each as its values.</summary>
    Friend Function Rows(ByVal sql As String) As List(Of Object())
        Dim result As New List(Of Object())
        Using conn As New NpgsqlConnection(TestDatabase.ConnectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(sql, conn), reader = cmd.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    result.Add(values)
                End While
            End Using
        End Using
        Return result
    End Function

    Friend Function Scalar(ByVal sql As String) As Object
        Return Rows(sql)(0)(0)
    End Function
End Module
