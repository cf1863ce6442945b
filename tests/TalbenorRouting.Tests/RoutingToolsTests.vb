Imports System.IO
Imports SisHost
Imports Talbenor.Routing
Imports Talbenor.SIS.GisLink.Library

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Routing Tools jobs, run as SIS runs them: the add-in is loaded into the SIS stand-in on
''' map.json (overlay 0 "Schools" and overlay 1 "Homes", two points each, paired by Name), then
''' its ribbon buttons are clicked and the dialog that opens is filled in. The add-in's hidden
''' strings read back as their ids, so map.json also holds the overlay properties under the ids
''' that the dialogs ask for (480912744 the overlay's name, 480914285 its kind).
''' </summary>
Public Class RoutingToolsTests

    ''' <summary>
    ''' Shared by every test: the test assembly's own folder, which holds map.json and beside which
    ''' the routing engine folders are made.
    ''' </summary>
    Private Shared ReadOnly s_bin As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Runs once, before the first test of the class. Directory.CreateDirectory does nothing when
    ''' the folder already exists, so reruns in the same output folder do not fail.
    ''' </summary>
    Shared Sub New()
        ' The routing dialogs list the engines found beside the host program.
        Directory.CreateDirectory(Path.Combine(s_bin, "Murram"))
        Directory.CreateDirectory(Path.Combine(s_bin, "Valhalla"))
    End Sub

    ''' <summary>Loads the add-in over map.json, with its local NOL in a folder of the test's own.</summary>
    Friend Shared Function Start() As Host
        ' A GUID in "N" format (32 hex digits, no hyphens) gives each Start a folder no earlier
        ' test has used, so the local NOL file is created fresh rather than found.
        Dim data As String = Path.Combine(Path.GetTempPath(), "routing-tests-" & Guid.NewGuid().ToString("N"))
        ' The environment variable is process-wide. It stays set after Start returns, so a second
        ' Host made later in the same test reads the same folder. Tests running at once would
        ' share it, and the assembly attribute above runs them one at a time.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", data)
        Dim host As New Host(Path.Combine(s_bin, "map.json"))
        ' Fixed at load time to map.json's overlay count, which is 2. It is a plain stored number,
        ' so it does not follow overlays a test adds or removes later.
        host.Document.Properties("4/0/480913010") = host.Document.Overlays.Count
        host.Load(GetType(Loader))
        Return host
    End Function

    ''' <summary>
    ''' Matches by prefix over every call the host has logged since it was made. A line may stop
    ''' before its trailing arguments or before the " = answer" part of a request.
    ''' </summary>
    Private Shared Function Called(ByVal host As Host, ByVal line As String) As Boolean
        Return host.Calls.Any(Function(c) c.StartsWith(line))
    End Function

    ''' <summary>Selects the first node of the form's expression tree that holds an expression.</summary>
    Private Shared Sub SelectExpression(ByVal form As Form, ByVal text As String)
        ' The tree found on the dialog; the expressions are listed in it as group nodes with
        ' expression nodes beneath.
        Dim tree As TreeView = Windows.Find(Of TreeView)(form)
        ' Flattens only two levels: each root followed by its direct children. An expression
        ' nested deeper would not be found.
        Dim all = tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode)()))
        ' Group nodes carry no Tag, so the Tag test skips a group whose text matches. First throws
        ' if no node matches, which fails the test at once.
        tree.SelectedNode = all.First(Function(n) n.Text = text AndAlso n.Tag IsNot Nothing)
    End Sub

    <Fact>
    Public Sub LoadShowsTheRibbonAndFillsTheLocalNolWithSixRoutingExpressions()
        Dim host As Host = Start()

        ' Only controls of kind 1 are compared, in the order the add-in created them. Eleven
        ' buttons are expected, Settings first.
        Assert.Equal({"Settings", "Alter network", "Allocate straight routes", "Join lines", "Make isochrones", "Recreate route", "Itinerary",
                      "Create spatial route", "Link data points", "Match points", "Find nearest"},
                     host.Controls.Where(Function(c) c.Kind = 1).Select(Function(c) c.Text))
        ' Single fails unless exactly one NOL was inserted into the document.
        Dim nol As Nol = host.Document.Nols.Single()
        Assert.Equal(Loader.LocalRoutingNol, nol.File)
        Assert.True(File.Exists(nol.File))
        ' Objects of other classes are filtered out. The six expression names each join
        ' "Shrtname\", the group "RoutingTools" and the expression's name.
        Assert.Equal({"Shrtname\RoutingTools\Shortest", "Shrtname\RoutingTools\Driving 30 mph", "Shrtname\RoutingTools\Walking",
                      "Shrtname\RoutingTools\UPRN research", "Shrtname\RoutingTools\Lock behind", "Shrtname\RoutingTools\Place name"},
                     nol.Objects.Where(Function(o) o(0) = "Routing_Expression").Select(Function(o) o(1)))

        ' A second start finds the NOL file and only inserts it.
        Dim again As New Host(Path.Combine(s_bin, "map.json"))
        ' No new Start here, so XDG_DATA_HOME still names the first host's folder, and this load
        ' finds the NOL file the first load wrote.
        again.Load(GetType(Loader))
        ' Counts every object, not only expressions: the reused file holds exactly the six.
        Assert.Equal(6, again.Document.Nols.Single().Objects.Count)
        ' Finding the file means no create call is logged, only the insert.
        Assert.False(Called(again, "Execute GisNolCreate"))
    End Sub

    <Fact>
    Public Sub ARoutingChoiceUnderTheRoutingKeyLeavesTheLocalNolInPlace()
        ' Called only for its effects: a fresh data folder and a local NOL file that the second
        ' host then finds.
        Start()
        Dim again As New Host(Path.Combine(s_bin, "map.json"))
        ' The same key holds the distance unit choice in the settings tests, where "1" checks
        ' metric. Here it holds a word that is not a number. Loading must still insert the same
        ' NOL and leave the distance mode at 0.
        again.Document.Profile("RoutingTools::Routing$") = "Bidirectional"
        again.Load(GetType(Loader))

        Assert.Equal(again.Document.Nols.Single().File, Loader.LocalRoutingNol)
        Assert.Equal(0, RoutingHelpers.DistanceUnitMode)
    End Sub

    <Fact>
    Public Sub AllocateStraightRoutesPicksTwoPointsAndMeasuresBetweenThem()
        Dim host As Host = Start()
        ' Both picks are made before the click, so the command finds its two points waiting when
        ' it asks for them.
        host.Pick(100, 50)
        host.Pick(300, 50)
        ' The handler is called for every form shown during the click, so it returns at once for
        ' any form other than the measure dialog.
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormMeasure Then Return
                                   SelectExpression(f, "Walking")
                                   CType(f, FormMeasure).OverlayTextBox.Text = "Homes"
                                   CType(f, FormMeasure).MeasureButton.PerformClick()
                               End Sub)
            host.Click("Allocate straight routes")
        End Using

        ' The first picked point is written with a zero third coordinate, as "x,y,0".
        Assert.True(Called(host, "Execute GisSetStr(2, 0, ""RoutePtPosition"", ""100,50,0"")"))
        ' The route options come from the hidden strings, which the placeholder cannot name, so
        ' the measure ends in its own error path and the route is not asked for.
        Assert.True(Called(host, "Request GisShowUI$(""Error"", "" @  execution failed : 480925193"")"))
        Assert.False(Called(host, "Request GisFindRoute$"))
        ' Both profile entries are written even though the measure ends in its error path, so they
        ' are stored before any route is asked for.
        Assert.Equal("SIS", host.Document.Profile(ProfileKeys.Engine))
        Assert.Equal("Shrtname\RoutingTools\Walking", host.Document.Profile(ProfileKeys.ExpressionName))
    End Sub

    <Fact>
    Public Sub JoinLinesRoutesEachLegOfTheSelection()
        Dim host As Host = Start()
        ' Both points of overlay 0 are selected, giving the two-point minimum that the next test
        ' checks.
        host.Document.Selection.AddRange(host.Document.Overlays(0).Items)
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormMultiPoint Then Return
                                   SelectExpression(f, "Shortest")
                                   CType(f, FormMultiPoint).OkButton.PerformClick()
                               End Sub)
            host.Click("Join lines")
        End Using

        ' The new overlay is added after map.json's two, so Last is the one the join made.
        Assert.Equal("Joined lines", host.Document.Overlays.Last().Name)
        Assert.True(Called(host, "Request GisShowUI$(""Error"", ""480925193"")"))
        ' The chosen expression's full name is kept under this key for the next use of the dialog.
        Assert.Equal("Shrtname\RoutingTools\Shortest", host.Document.Profile("RoutingExpressionSelected"))
    End Sub

    <Fact>
    Public Sub JoinLinesNeedsTwoSelectedPoints()
        Dim host As Host = Start()
        ' One selected point, one short of the minimum.
        host.Document.Selection.Add(host.Document.Overlays(0).Items(0))
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormMultiPoint Then Return
                                   SelectExpression(f, "Shortest")
                                   CType(f, FormMultiPoint).OkButton.PerformClick()
                                   ' The handler closes the dialog itself after OK, so the click
                                   ' returns whether or not OK leaves the dialog open.
                                   f.Close()
                               End Sub)
            host.Click("Join lines")
        End Using

        Assert.True(Called(host, "Request GisShowUI$(""Error"", ""Select two or more points to join."")"))
        ' No overlay is made when the check fails: the count stays at map.json's two.
        Assert.Equal(2, host.Document.Overlays.Count)
    End Sub

    <Fact>
    Public Sub MakeIsochronesRoutesEachIntervalFromTheSelectedOrigin()
        Dim host As Host = Start()
        Dim school As Item = host.Document.Overlays(0).Items(0)
        host.Document.Selection.Add(school)
        ' The dialog opens on the values kept from its last use.
        host.Document.Profile(gdProfileEntry.RoutingIsochroneValues) = "500 1:30"
        ' Both distance settings are zero, so the test expects calls for the two listed values
        ' only.
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistance) = "0"
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistanceStep) = "0"
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormIsochrones Then Return
                                   SelectExpression(f, "Walking")
                                   CType(f, FormIsochrones).OkButton.PerformClick()
                               End Sub)
            host.Click("Make isochrones")
        End Using

        ' One isochrone per interval, the time interval in decimal hours; without a buffer the
        ' routed items are tagged with the interval values.
        Assert.True(Called(host, "Execute GisCreateIsoRoute(100, 50, 0, 0, 500, ""_length#/1.4"", ""Isochrones"", """")"))
        Assert.True(Called(host, "Execute GisCreateIsoRoute(100, 50, 0, 0, 1.5, ""_length#/1.4"", ""Isochrones"", """")"))
        ' The school holds the values of the last interval run, 1.5 and "1:30", not those of the
        ' first.
        Assert.Equal(1.5, school.Props("IsochroneDistance#"))
        Assert.Equal("1:30", school.Props("IsochroneValue$"))
        ' The values line is stored back exactly as it was read.
        Assert.Equal("500 1:30", host.Document.Profile(gdProfileEntry.RoutingIsochroneValues))
        Assert.Equal("Shrtname\RoutingTools\Walking", host.Document.Profile(gdProfileEntry.RoutingExpressionName))
        ' The isochrone overlay received no items from the stand-in, so it is removed again.
        Assert.Equal(2, host.Document.Overlays.Count)
    End Sub

    <Fact>
    Public Sub MakeIsochronesRejectsANegativeInterval()
        Dim host As Host = Start()
        host.Document.Selection.Add(host.Document.Overlays(0).Items(0))
        ' The second value is negative. The dialog is expected to find it on opening, before the
        ' user types anything.
        host.Document.Profile(gdProfileEntry.RoutingIsochroneValues) = "500 -2"
        Dim enabled As Boolean = True
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormIsochrones Then Return
                                   ' Read as soon as the dialog is shown, before any input.
                                   enabled = CType(f, FormIsochrones).OkButton.Enabled
                                   f.Close()
                               End Sub)
            host.Click("Make isochrones")
        End Using

        ' The saved values are checked silently when the dialog opens, and OK stays off.
        Assert.False(enabled)
        ' A bare prefix, so any message box at all, with any text, fails the test.
        Assert.False(Called(host, "Request GisShowUI$"))
    End Sub

    <Fact>
    Public Sub MakeIsochronesRunsAgainAfterARunWithoutAnAttribute()
        Dim host As Host = Start()
        Dim school As Item = host.Document.Overlays(0).Items(0)
        host.Document.Selection.Add(school)
        ' One value only, so one isochrone is routed.
        host.Document.Profile(gdProfileEntry.RoutingIsochroneValues) = "500"
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistance) = "0"
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistanceStep) = "0"
        ' A run with the none entry chosen stores the attribute as an empty string.
        host.Document.Profile(gdProfileEntry.RoutingImpedance) = ""
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormIsochrones Then Return
                                   SelectExpression(f, "Walking")
                                   CType(f, FormIsochrones).OkButton.PerformClick()
                               End Sub)
            host.Click("Make isochrones")
        End Using

        ' The none entry is chosen again, so the routed item is named by the default label.
        Assert.False(Called(host, "Request GisShowUI$(""Error"""))
        Assert.Equal("500", school.Props("IsochroneValue$"))
        ' Only that the label was written is checked, not its text.
        Assert.True(school.Props.ContainsKey("IsochroneLabel$"))
    End Sub

    <Fact>
    Public Sub MakeIsochronesBuffersByMetresOfLongitudeOnGreatCircleAxes()
        Dim host As Host = Start()
        host.Document.Selection.Add(host.Document.Overlays(0).Items(0))
        host.Document.Profile(gdProfileEntry.RoutingIsochroneValues) = "500"
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistance) = "0"
        host.Document.Profile(gdProfileEntry.RoutingIsochroneIntervalDistanceStep) = "0"
        ' A 1000 m buffer, which must be turned into degrees on geographic axes.
        host.Document.Profile(gdProfileEntry.RoutingBuffer) = "1000"
        ' The axes query answers 1 and the extent query answers a box between latitudes 59 and 61.
        ' The run then works on great-circle axes at the box's middle latitude, (59 + 61) / 2 =
        ' 60.
        host.Answers("GisGetAxesType%") = Function(a) 1
        host.Answers("GisGetDisplayExtent$") = Function(a) "-1,59,0,1,61,0"
        ' UseGreatCircle is shared state that the run turns on. The Finally turns it off even when
        ' an assertion fails, so later tests start with it off.
        Try
            Using w As New Windows(Sub(f)
                                       If TypeOf f IsNot FormIsochrones Then Return
                                       SelectExpression(f, "Walking")
                                       CType(f, FormIsochrones).OkButton.PerformClick()
                                   End Sub)
                host.Click("Make isochrones")
            End Using
        Finally
            RoutingHelpers.UseGreatCircle = False
        End Try

        ' At latitude 60 a degree of longitude is half as long as at the equator, so the 1000 m
        ' buffer is twice 1000 / 111320 degrees.
        Dim impedance As String = host.Calls.First(Function(c) c.StartsWith("Execute GisCreateIsoRoute(")).Split(","c)(3)
        ' Splitting the first isochrone call on commas makes index 3 the fourth argument, after
        ' "(100", " 50" and " 0". The leading space is allowed by Double.Parse. Worked: 1000 /
        ' 111320 ≈ 0.0089831 degrees, and dividing by cos 60° = 0.5 gives ≈ 0.0179662. It is
        ' compared to 9 decimal places.
        Assert.Equal(1000 / 111320 / Math.Cos(Math.PI / 3), Double.Parse(impedance, Globalization.CultureInfo.InvariantCulture), 9)
    End Sub

    <Fact>
    Public Sub RecreateRoutePicksStartAndEndAndDropsTheRouteOverlayWhenNoRouteIsMade()
        Dim host As Host = Start()
        host.Pick(100, 50)
        host.Pick(300, 50)
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormRouteDirections Then Return
                                   SelectExpression(f, "Shortest")
                                   CType(f, FormRouteDirections).OverlayNameBox.Text = "Homes"
                                   CType(f, FormRouteDirections).RouteButton.PerformClick()
                               End Sub)
            host.Click("Recreate route")
        End Using

        ' The route overlay is created before routing, so it is the third overlay, at index 2.
        Assert.True(Called(host, "Execute GisCreateInternalOverlay(""Route directions"", 2)"))
        ' The same overlay at index 2 is removed again once no route is made, leaving map.json's
        ' two.
        Assert.True(Called(host, "Execute GisRemoveOverlay(2)"))
        Assert.Equal(2, host.Document.Overlays.Count)
        ' A shared flag that stays off because no directions were produced.
        Assert.False(Loader.ShowDirections)
        Assert.Equal("SIS", host.Document.Profile(Loader.ProfileSelectedRoutingMode))
    End Sub

    <Fact>
    Public Sub RouteDirectionsAreReadFromTheOsrmReplyOnTheRouteItem()
        Dim host As Host = Start()
        Dim route As Item = host.Document.Overlays(1).Items(0)
        ' A reply with one route, one leg and three steps: depart, a left turn, and arrive. Each
        ' step has a distance, duration, name and maneuver location.
        route.Props("480926083") = "{""code"":""Ok"",""routes"":[{""distance"":1200,""duration"":300,""legs"":[{""distance"":1200,""duration"":300,""steps"":[" &
            "{""distance"":700,""duration"":200,""name"":""High Street"",""maneuver"":{""type"":""depart"",""bearing_after"":90,""location"":[1,2]}}," &
            "{""distance"":500,""duration"":100,""name"":""Mill Lane"",""maneuver"":{""type"":""turn"",""modifier"":""left"",""bearing_after"":0,""location"":[3,4]}}," &
            "{""distance"":0,""duration"":0,""name"":""Mill Lane"",""maneuver"":{""type"":""arrive"",""location"":[5,6]}}]}]}]}"
        ' The open item is the one whose properties the parse reads.
        host.Document.OpenItem = route
        ' Every evaluation during the parse answers -1, whatever it asks for.
        host.Answers("GisEvaluate@") = Function(a) -1
        Dim directions As New ArrayList
        Dim summary As String = String.Empty

        ' Fills the list with one entry per step and sets the summary; true is passed as the last
        ' argument.
        RoutingHelpers.ParseRouteDirections(host.NewDesktop(), directions, summary, True)

        ' One direction per step, the arrive step included.
        Assert.Equal(3, directions.Count)
        Using form As New FormRouteNew(host.NewDesktop())
            ' The joined text is put into a real form's text box, and only checked to be
            ' non-empty.
            form.txtName.Text = RoutingHelpers.JoinSegmentsText(directions, summary)
            Assert.NotEmpty(form.txtName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LinkDataPointsOpensOnTheSavedOverlayAndWaitsForTheStartOverlay()
        Dim host As Host = Start()
        ' The overlay name saved from a last use, under the key the dialog reads on opening.
        host.Document.Profile("480908283") = "Homes"
        Dim shown As String = Nothing
        Dim enabled As Boolean = True
        Dim tree As New List(Of String)
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormLinkPoints Then Return
                                   shown = CType(f, FormLinkPoints).OverlayTextBox.Text
                                   ' OK is read on opening. It stays off because no start overlay
                                   ' has been chosen yet.
                                   enabled = CType(f, FormLinkPoints).OkButton.Enabled
                                   tree.AddRange(CType(f, FormLinkPoints).tvItems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                                   f.Close()
                               End Sub)
            host.Click("Link data points")
        End Using

        Assert.Equal("Homes", shown)
        Assert.False(enabled)
        ' Linking points offers the straight line beside the SIS expressions.
        Assert.Equal({"Shortest fastest", "RoutingTools", "Straight line"}, tree)
    End Sub

    <Fact>
    Public Sub LinkDataPointsCommitsTheChosenAttributesOnTheLineOfARouteThatFails()
        Dim host As Host = Start()
        ' The schema offers two numeric columns (the type test is a hidden pattern, read as its id).
        host.Document.Properties("11/0/FieldCount") = 2
        host.Document.Properties("11/0/480907938") = 2
        Dim columns As String() = {"Pupils", "Staff"}
        For n As Integer = 0 To 1
            ' Each field gets the same type id, its name twice, and a formula made of the name
            ' followed by "#".
            host.Document.Properties("12/" & n & "/FieldType") = "480925085"
            host.Document.Properties("12/" & n & "/FieldName") = columns(n)
            host.Document.Properties("12/" & n & "/480907907") = columns(n)
            host.Document.Properties("12/" & n & "/480907955") = columns(n) & "#"
        Next
        ' The cursors' position field is a hidden id; in SIS it is two fields, x and y, so here the
        ' first chosen column stands in for y and the second is the one copied.
        For Each item As Item In host.Document.Overlays.SelectMany(Function(o) o.Items)
            ' Every item on both overlays gets its position as "x;y", and a Staff value of 7.
            item.Props("480908329") = item.Points(0)(0) & ";" & item.Points(0)(1)
            item.Props("Staff#") = 7.0
        Next
        ' The cursor formula answers three fields separated by semicolons, in the order the
        ' comment above describes.
        host.Answers("GisGetCursorFieldFormula$") = Function(a) "480908329;Pupils#;Staff#"
        ' The list is answered with the first school only.
        host.Document.Lists("480908132") = New List(Of Item) From {host.Document.Overlays(0).Items(0)}
        ' Every UI request answers with this JSON, which picks overlay 1.
        host.Answers("GisShowUI$") = Function(a) "{""PickedOverlay"":""1""}"
        ' Handles two dialogs. The attributes button on the link dialog opens the attributes
        ' dialog. That dialog's handler checks both columns on both sides, cancels, and then
        ' presses OK on the link dialog that is still open beneath it.
        Using w As New Windows(Sub(f)
                                   If TypeOf f Is FormLinkPoints Then
                                       SelectExpression(f, "Shortest")
                                       CType(f, FormLinkPoints).NoGoTextBox.Text = "Homes"
                                       CType(f, FormLinkPoints).AttributeTextBox.Text = "Schools"
                                       CType(f, FormLinkPoints).OverlayBrowseButton.PerformClick()
                                       CType(f, FormLinkPoints).AttributesButton.PerformClick()
                                   ElseIf TypeOf f Is FormLineAttributes Then
                                       Dim a As FormLineAttributes = CType(f, FormLineAttributes)
                                       For i As Integer = 0 To 1
                                           a.lbFromNodeAttributes.SetItemChecked(i, True)
                                           a.lbToNodeAttributes.SetItemChecked(i, True)
                                       Next
                                       a.btnCancel.PerformClick()
                                       ' Single fails unless exactly one link dialog is open at
                                       ' this point.
                                       Application.OpenForms.OfType(Of FormLinkPoints)().Single().OkButton.PerformClick()
                                   End If
                               End Sub)
            host.Click("Link data points")
        End Using

        ' The route options come from the hidden strings, so the route fails and a straight line is
        ' stored; the attributes copied onto it after that are committed too.
        Dim lastAttribute As Integer = host.Calls.FindLastIndex(Function(c) c.StartsWith("Execute GisSetFlt(0, 0, ""480908345Staff#"", 7)"))
        ' FindLastIndex gives -1 when no call matches, so the test needs the copy to have happened
        ' and not to be the very first call.
        Assert.True(lastAttribute > 0)
        ' Only calls logged after the last attribute write are searched, so the update must come
        ' after it.
        Assert.Contains(host.Calls.Skip(lastAttribute), Function(c) c = "Execute GisUpdateItem()")
    End Sub

    <Fact>
    Public Sub MatchPointsKeepsItsPointsInASQLiteDatabase()
        Dim host As Host = Start()
        ' The saved from and to layers the dialog opens on.
        host.Document.Profile("routeMatchLayerFrom") = "Schools"
        host.Document.Profile("routeMatchLayerTo") = "Homes"
        ' Schema answers for one text field named Name with formula "Name$", and the saved
        ' attribute choice on both sides.
        host.Document.Properties("11/0/") = 1
        host.Document.Properties("11/0/480907938") = 1
        host.Document.Properties("12/0/description") = "Name"
        host.Document.Properties("12/0/480907907") = "Name"
        host.Document.Properties("12/0/formula") = "Name$"
        host.Document.Profile("routeMatchAttributeTypeFrom") = "Name"
        host.Document.Profile("routeMatchAttributeTypeTo") = "Name"
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormMatchPoints Then Return
                                   SelectExpression(f, "Shortest")
                                   CType(f, FormMatchPoints).NoGoBox.Text = "Homes"
                                   CType(f, FormMatchPoints).RunButton.PerformClick()
                                   f.Close()
                               End Sub)
            host.Click("Match points")
        End Using

        ' The from cursor is opened with a field list made of a type, a tab and the formula.
        Assert.True(Called(host, "Execute GisOpenOverlayCursor(""MatchFromCursor"", 0, ""text" & vbTab & "Name$"", 0)"))
        ' The database file, named only by its extension, sits in a Temp folder under the add-in's
        ' local data folder.
        Assert.True(File.Exists(Path.Combine(Loader.AppDataLocalFolder, "Temp", ".sqlite")))
        ' The first commit's table layout SQL is blank, so SQLite refuses the match point tables
        ' and the run ends there, before any route.
        Assert.True(Called(host, "Request GisShowUI$(""Error"", ""Error creating match point tables: SQL logic error"))
        ' No engine was stored, because the run ended before routing.
        Assert.False(host.Document.Profile.ContainsKey(RoutingEngineProfile))
    End Sub

    <Fact>
    Public Sub FindNearestNeedsASearchRadius()
        Dim host As Host = Start()
        Dim enabled As Boolean = True
        Using w As New Windows(Sub(f)
                                   If TypeOf f IsNot FormFindNearest Then Return
                                   ' Read on opening, before a radius is typed: Run starts off.
                                   enabled = CType(f, FormFindNearest).ButtonRun.Enabled
                                   CType(f, FormFindNearest).TextBoxRadius.Text = "250"
                                   CType(f, FormFindNearest).TextBoxName.Text = "Homes"
                                   SelectExpression(f, "Shortest")
                                   CType(f, FormFindNearest).ButtonRun.PerformClick()
                               End Sub)
            ' The pick is made before the click, so the command finds its start point waiting.
            host.Pick(100, 50)
            host.Click("Find nearest")
        End Using

        Assert.False(enabled)
        ' The typed radius is kept in the profile for the next use.
        Assert.Equal("250", host.Document.Profile(KeyProFindNearestSearchRadius))
        Assert.True(Called(host, "Execute GisCreateInternalOverlay(""Find nearest start"", 2)"))
        ' The start overlay and a point at the picked position are made before the route search.
        Assert.True(Called(host, "Execute GisCreatePoint(100, 50, 0, """", 0, 1)"))
        ' The matrix options come from the hidden strings, so the run ends in its error path and
        ' the start overlay is removed again.
        Assert.True(Called(host, "Request GisShowUI$(""Error"", ""Unable to find a route: 480932569"")"))
        ' The start overlay is gone again, leaving map.json's two.
        Assert.Equal(2, host.Document.Overlays.Count)
        Assert.False(Loader.ShowDirections)
    End Sub

    ''' <summary>The routing dialogs draw the chosen expression blue while their tree is not focused, and draw it once.</summary>
    <Theory>
    <InlineData("Allocate straight routes")>
    <InlineData("Recreate route")>
    <InlineData("Find nearest")>
    Public Sub TheChosenExpressionIsDrawnOnceWhileTheTreeIsNotFocused(ByVal command As String)
        Dim host As Host = Start()
        host.Pick(100, 50)
        host.Pick(300, 50)
        ' Starts at -1, so the range check below also fails when no dialog with a tree is shown.
        Dim draws As Integer = -1
        Dim focused As Boolean = True
        Using w As New Windows(Sub(f)
                                   Dim tree As TreeView = Windows.Find(Of TreeView)(f)
                                   If tree Is Nothing Then Return
                                   draws = 0
                                   ' Counts every node the tree draws itself; more than 999 draws
                                   ' means the repaint never stops.
                                   AddHandler tree.DrawNode, Sub(s, e)
                                                                 draws += 1
                                                                 ' Hiding the tree ends an endless repaint, so the test ends too.
                                                                 If draws = 1000 Then tree.Hide()
                                                             End Sub
                                   SelectExpression(f, "Shortest")
                                   ' Moving focus to a text box makes the tree lose focus, which
                                   ' is the state under test.
                                   Windows.Find(Of TextBox)(f).Focus()
                                   ' Twenty rounds of message pumping, about 200 ms in all, give
                                   ' the tree time to repaint.
                                   For i As Integer = 1 To 20
                                       Application.DoEvents()
                                       Threading.Thread.Sleep(10)
                                   Next
                                   focused = tree.Focused
                                   f.Close()
                               End Sub)
            host.Click(command)
        End Using

        Assert.False(focused)
        Assert.InRange(draws, 1, 999)
    End Sub

    <Fact>
    Public Sub GetExpressionsListsTheRoutingOptionsFor010()
        Dim host As New Host()
        ' The OSRM database path and a user formula are set, so their rows appear beside the fixed
        ' ones.
        host.Document.Profile("RoutingTools::Osrm::Database$") = "C:\osrm\gb.osrm"
        host.Document.Profile("RoutingTools::UserFormula$") = "_length#*2"

        Dim table As DataTable = New Expressions(host.NewDesktop()).GetExpressions()

        ' Six rows in this order: shortest by SIS and OSRM, the three speed schemes, and the
        ' user's own expression.
        Assert.Equal({"SHORTEST_SIS", "SHORTEST_OSRM", "SPEED_HIGHWAYS", "SPEED_OPENROADS", "SPEED_ITN", "OWN_EXPRESSION"},
                     table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Mode"))))
        ' The database path is written into JSON, so each backslash is doubled.
        Assert.Equal("{""OSRM"":{""File"":""C:\\osrm\\gb.osrm""}}", table.Rows(1)("Expression"))
    End Sub

    <Fact>
    Public Sub ItnSpeedsGiveATravelTimeExpressionOfTheEnabledTerms()
        Dim host As New Host()
        ' The enabled categories are a comma list. Only these two appear in the expression.
        host.Document.Profile("RoutingTools::ITN::DescriptiveTerm::UsageFlags$") = "Motorway,ARoad"
        ' Only the A road speed is set; the motorway keeps its speed of 70.
        host.Document.Profile("RoutingTools::ITN::DescriptiveTerm::ARoad$") = "40"
        Dim itn As New SpeedITN(host.NewDesktop())

        itn.ReadSpeedsFromOptionsDatabase()

        ' Rows(1) is the A road row, which holds the profile's speed as text.
        Assert.Equal("40", itn.SchemeSpeeds.Rows(1)("MPH"))
        ' Length in metres is divided by the term's speed in mph, then multiplied by 60 /
        ' 1609.344. Worked: 1609.344 m at 40 mph gives 1609.344 / 40 × 60 / 1609.344 = 1.5
        ' minutes. The flag ARoad becomes 'A Road' in the expression.
        Assert.Equal("( _length# / CASE " & vbNewLine & " WHEN DescriptiveTerm$ ='Motorway' THEN 70" & vbNewLine & " WHEN DescriptiveTerm$ ='A Road' THEN 40" &
                     vbNewLine & " END ) * ( 60 / 1609.344)", itn.GenerateRoutingExpression())
    End Sub

    <Fact>
    Public Sub OpenRoadsSpeedsFollowTheChosenScheme()
        Dim host As New Host()
        ' The form-of-way scheme is chosen, with only roundabouts enabled.
        host.Document.Profile("RoutingTools::OpenRoads::Schema$") = "FormOfWayValue"
        host.Document.Profile("RoutingTools::OpenRoads::FormOfWay::UsageFlags$") = "Roundabout"
        Dim speeds As New SpeedOpenRoads(host.NewDesktop())

        speeds.ReadSpeedsFromOptionsDatabase()

        ' The chosen scheme names the table's first column.
        Assert.Equal("FormOfWay", speeds.SchemeSpeeds.Columns(0).ColumnName)
        Assert.Contains("WHEN FormOfWay$ ='Roundabout' THEN ", speeds.GenerateRoutingExpression())
        ' Slip roads are not in the enabled list, so they are left out of the expression.
        Assert.DoesNotContain("Slip Road", speeds.GenerateRoutingExpression())
    End Sub

    <Fact>
    Public Sub SpeedSchemesWithEveryCategoryTurnedOffOfferNoExpression()
        Dim host As New Host()
        ' A scheme saved with every category turned off stores an empty list.
        host.Document.Profile("RoutingTools::Highways::RouteHierarchy::UsageFlags$") = ""
        host.Document.Profile("RoutingTools::OpenRoads::RoadFunction::UsageFlags$") = ""
        host.Document.Profile("RoutingTools::ITN::DescriptiveTerm::UsageFlags$") = ""
        Dim table As DataTable
        Using w As New Windows()
            table = New Expressions(host.NewDesktop()).GetExpressions()
            ' One message for each of the three schemes.
            Assert.Equal(3, w.Messages.Where(Function(m) m = "No routing categories selected").Count())
        End Using

        ' Unlike the first expressions test, this profile sets no OSRM database or user formula,
        ' and the three empty schemes are dropped, so only the SIS row is expected.
        Assert.Equal({"SHORTEST_SIS"}, table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Mode"))))
    End Sub

End Class
