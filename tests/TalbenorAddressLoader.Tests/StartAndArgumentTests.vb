Imports System.IO

' The unattended runs share the loader's settings file and the test database: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The start and its licence check, and the unattended load's arguments.</summary>
Public Class StartAndArgumentTests
    ''' <summary>
    ''' With both folders given and nothing else, the run stops at the licence check. It exits with
    ''' 2 and shows the refusal both in the output and in the newest log of the work folder. The log
    ''' has no "Loading" entry because no load began.
    ''' </summary>
    <Fact>
    Public Sub StartEndsInTheLicenceRefusalAndExitCode2()
        Dim work As String = NewFolder()
        Dim run = RunUnattended(LoaderExe, "-workFolder:" & work, "-dataFolder:" & NewFolder())
        Assert.Equal(2, run.Item1)
        Assert.Contains("Licence", run.Item2)
        Dim log As String = LastLog(work)
        Assert.Contains("Licence", log)
        Assert.DoesNotContain("Loading", log)
    End Sub

    ''' <summary>
    ''' "-help" exits with 0 after printing the argument list, before the licence check, so no
    ''' "Licence" text appears in the output.
    ''' </summary>
    <Fact>
    Public Sub HelpListsTheArgumentsAndEndsBeforeTheLicenceCheck()
        Dim run = RunUnattended(LoaderExe, "-help")
        Assert.Equal(0, run.Item1)
        Assert.Contains("-targetDatabase:value    One of: 'SQLServer', 'PostGIS', 'Oracle', 'NewFile' or 'ExistingFile'", run.Item2)
        Assert.DoesNotContain("Licence", run.Item2)
    End Sub

    ''' <summary>
    ''' Argument names and values are given as prefixes in mixed case: "-tar:post" selects PostGIS,
    ''' "-WORKF:" names the work folder, and the data folder is quoted. "-p:x" fits both "-port" and
    ''' "-password", so it is reported as not recognised. The run still exits with 0.
    ''' </summary>
    <Fact>
    Public Sub ShortenedArgumentsAndValuesAreRecognisedAndAmbiguousOnesReported()
        Dim data As String = NewFolder(), work As String = NewFolder(), db = TestDatabase
        WriteCsv(data, "AB_COU_1.csv", {Record("AddressBaseColumns.csv", Nothing, "uprn=800000000001", "change_type=I", "x_coordinate=292000", "y_coordinate=92000", "postcode=EX1 1AA")})
        Dim run = RunUnattended(Host, "-dataF:""" & data & """", "-WORKF:" & work, "-tar:post", "-serv:" & db.Host, "-po:" & db.Port,
                                "-datab:" & db.Database, "-us:" & db.Username, "-pa:" & db.Password, "-tab:short_args", "-p:x")
        Assert.Equal(0, run.Item1)
        Assert.Contains("Not recognised: -p:x", run.Item2)
        ' The one record reaches the table named by "-tab:" with its postcode, so the shortened
        ' target, connection and table arguments were all applied.
        Assert.Equal(1L, Scalar("SELECT count(*) FROM short_args WHERE postcode = 'EX1 1AA'"))
    End Sub

    ''' <summary>
    ''' Each case puts one bad argument in place of its valid default. The run must end with exit
    ''' code 2 and that argument's own message.
    ''' </summary>
    <Theory>
    <InlineData("-targetDatabase:Foo", "-targetDatabase value not recognised")>
    <InlineData("-transactionSize:lots", "-transactionSize value not recognised")>
    <InlineData("-table:two words", "-table name cannot contain spaces")>
    <InlineData("-dataFolder:/no/such/folder", "-dataFolder has not been specified or the nominated folder does not exist")>
    Public Sub ABadArgumentEndsTheRunWithExitCode2(ByVal badArgument As String, ByVal message As String)
        Dim data As String = NewFolder()
        WriteCsv(data, "AB_COU_1.csv", {Record("AddressBaseColumns.csv", Nothing, "uprn=800000000002", "change_type=I")})
        Dim args As New List(Of String) From {"-dataFolder:" & data, "-workFolder:" & NewFolder(), "-table:bad_args", "-transactionSize:None"}
        ' Removes any default with the same name before the first colon, so the bad value is the
        ' only one given. For "-dataFolder:/no/such/folder" this removes the folder that holds the
        ' CSV.
        args.RemoveAll(Function(a) a.Split(":"c)(0) = badArgument.Split(":"c)(0))
        args.Add(badArgument)
        ' The target is added only when it is not the argument under test, so
        ' "-targetDatabase:Foo" is never joined by a valid one.
        If Not badArgument.StartsWith("-targetDatabase") Then args.Add("-targetDatabase:PostGIS")
        Dim db = TestDatabase
        args.AddRange({"-server:" & db.Host, "-port:" & db.Port, "-database:" & db.Database, "-user:" & db.Username, "-password:" & db.Password})
        Dim run = RunUnattended(Host, args.ToArray())
        Assert.Equal(2, run.Item1)
        Assert.Contains(message, run.Item2)
    End Sub
End Class
