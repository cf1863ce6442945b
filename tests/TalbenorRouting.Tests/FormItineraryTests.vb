Imports System.IO
Imports SisHost
Imports Talbenor.Routing

''' <summary>
''' The Itinerary wizard, run as SIS runs it: the add-in is loaded into the SIS stand-in and
''' its Itinerary button shows the wizard beside the map; each test walks the wizard's pages. The
''' hidden strings read back as their ids: the map-click trigger is "480904744", the route overlay's
''' themes are NOL objects of class "480905219", and the stops grid's columns are named by id.
''' The stand-in evaluates nothing, so each test answers the two evaluations the wizard needs as
''' SIS would: the number of overlays, an overlay's GUID property, and an item's name.
''' </summary>
Public Class FormItineraryTests

    Private Const MapClick As String = "480904744"
    Private Shared ReadOnly Themes As String() = {"480905228", "480905328", "480905304", "480905660", "480905710"}

    ''' <summary>The add-in on an empty document, or on one of three schools; the route engines' folders beside the host.</summary>
    Private Shared Function Start(Optional ByVal schools As Boolean = False) As Host
        Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Murram"))
        Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Valhalla"))
        Dim map As String = Nothing
        If schools Then
            map = Path.GetTempFileName()
            File.WriteAllText(map, "{ ""overlays"": [ { ""name"": ""Schools"", ""props"": { ""480914285"": 1, ""480912744"": ""Schools"" }, ""items"": [" &
                "{ ""type"": ""point"", ""points"": [[100, 50]], ""props"": { ""Name"": ""North"" } }," &
                "{ ""type"": ""point"", ""points"": [[300, 50]], ""props"": { ""Name"": ""South"" } }," &
                "{ ""type"": ""point"", ""points"": [[200, 90]], ""props"": { ""Name"": ""East"" } } ] } ] }")
        End If
        Dim host As New Host(map)
        host.Load(GetType(Loader))
        host.Document.Nols.Add(New Nol With {.File = "themes.nol", .Objects = Themes.Select(Function(t) New String() {"480905219", t, "{}"}).ToList()})
        host.Answers("GisGetInt&") = Function(a) If(CInt(a(0)) = 4 AndAlso CStr(a(2)) = "480913010", host.Document.Overlays.Count, host.Document.Answer("GisGetInt", a))
        host.Answers("GisEvaluate@") = Function(a) Evaluate(host, a)
        Return host
    End Function

    ''' <summary>The open item's name, or an overlay's GUID property; an overlay without one fails, as in SIS.</summary>
    Private Shared Function Evaluate(ByVal host As Host, ByVal a As Object()) As Object
        If CInt(a(0)) = 0 Then Return host.Document.OpenItem.Props("Name")
        Dim guid As Object = host.Document.GetProperty(5, CInt(a(1)), "480905431")
        If guid Is Nothing Then Throw New InvalidOperationException("No such property")
        Return guid
    End Function

    ''' <summary>Opens the wizard and walks it to the stops page, starting from a point picked on the map.</summary>
    Private Shared Function OpenAtStops(ByVal host As Host) As FormItinerary
        host.Click("Itinerary")
        Dim form As FormItinerary = Application.OpenForms.OfType(Of FormItinerary)().Last()
        ' Start: the fastest route of the SIS engine.
        form.treeExpressions.SelectedNode = form.treeExpressions.Nodes(0)
        form.WizardControl.NextPage()
        ' Stops picked by hand, from a start picked on the map.
        form.radioButtonWaypointBusinessName.Checked = True
        form.radioButtonExcludeBusinessName.Checked = True
        host.Pick(100, 50)
        form.buttonExcludeAddress.PerformClick()
        form.WizardControl.NextPage()
        Return form
    End Function

    ''' <summary>
    ''' Opens the wizard on the three selected schools and walks it to the stops page, the stops
    ''' coming from the selection by the schools' names and the first of them the start.
    ''' </summary>
    Private Shared Function OpenAtListStops(ByVal host As Host) As FormItinerary
        host.Document.Selection.AddRange(host.Document.Overlays(0).Items)
        host.Click("Itinerary")
        Dim form As FormItinerary = Application.OpenForms.OfType(Of FormItinerary)().Last()
        form.treeExpressions.SelectedNode = form.treeExpressions.Nodes(0)
        form.WizardControl.NextPage()
        form.radioButtonWaypointNearbyAddress.Checked = True
        form.radioButtonExculdeWaypointNearbyAddress.Checked = True
        form.OverlayNameTextBox.Text = "Schools"
        form.comboWaypointAddresses.Items.Add("Name")
        form.comboWaypointAddresses.SelectedIndex = 0
        form.WizardControl.NextPage()
        form.buttonStopsDown.PerformClick()
        Return form
    End Function

    Private Shared Sub ClickMap(ByVal host As Host, ByVal x As Double, ByVal y As Double)
        host.Document.Properties("2/0/480904801") = x & "," & y & ",0"
        host.Fire(MapClick)
    End Sub

    Private Shared Function Calls(ByVal host As Host, ByVal command As String) As List(Of String)
        Return host.Calls.Where(Function(c) c.StartsWith(command)).ToList()
    End Function

    <Fact>
    Public Sub TheChosenExpressionIsDrawnOnceWhileTheTreeIsNotFocused()
        Dim host As Host = Start()
        host.Click("Itinerary")
        Dim form As FormItinerary = Application.OpenForms.OfType(Of FormItinerary)().Last()
        Try
            Dim draws As Integer = 0
            AddHandler form.treeExpressions.DrawNode, Sub(s, e)
                                                           draws += 1
                                                           ' Hiding the tree ends an endless repaint, so the test ends too.
                                                           If draws = 1000 Then form.treeExpressions.Hide()
                                                       End Sub
            form.treeExpressions.SelectedNode = form.treeExpressions.Nodes(0)
            form.comboSpatialFilter.Focus()
            For i As Integer = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next

            Assert.False(form.treeExpressions.Focused)
            Assert.InRange(draws, 1, 999)
            Assert.Equal(Color.Blue, form.treeExpressions.Nodes(0).ForeColor)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MapClicksOnTheStopsPageAddStopsToTheRouteOverlay()
        Dim host As Host = Start()
        Dim form As FormItinerary = OpenAtStops(host)
        Try
            Assert.Same(form.WizardPageEnd, form.WizardControl.SelectedPage)
            Assert.True(host.Triggers.ContainsKey(MapClick))

            ClickMap(host, 150, 80)
            ClickMap(host, 200, 90)

            ' One route overlay with its five themes: the start marker, then a point per click.
            Dim overlay As Overlay = Assert.Single(host.Document.Overlays)
            Assert.Equal(Themes.Select(Function(t) "Execute GisInsertOverlayTheme(0, """ & t & """, 0)"), Calls(host, "Execute GisInsertOverlayTheme"))
            Assert.Equal({"100,50", "150,80", "200,90"}, overlay.Items.Select(Function(i) i.Points(0)(0) & "," & i.Points(0)(1)))
            Assert.Equal({"1", "2"}, form.dataGridViewStops.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("480903371").Value)))
            Assert.True(form.WizardPageEnd.AllowNext)

            ' Leaving the stops page ends the map clicks.
            form.WizardControl.NextPage()
            Assert.False(host.Triggers.ContainsKey(MapClick))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FinishingMeasuresEachLegAndWritesTheReport()
        Dim host As Host = Start()
        Dim form As FormItinerary = OpenAtStops(host)
        Dim report As String = Path.GetTempFileName()
        Try
            ClickMap(host, 150, 80)
            ClickMap(host, 200, 90)
            form.WizardControl.NextPage()
            form.ShortestRouteCheck.Checked = True
            form.DescriptionTextBox.Text = report
            host.Answers("GisMeasureRoute#") = Function(a) 12.5

            form.WizardControl.NextPage()

            ' A leg from the picked start to the first stop, then one from stop to stop; each leg
            ' is measured with the chosen expression.
            Dim legs As List(Of String) = Calls(host, "Request GisMeasureRoute#")
            Assert.Equal(2, legs.Count)
            Assert.StartsWith("Request GisMeasureRoute#(100, 50, 0, ", legs(0))
            Assert.All(legs, Sub(l) Assert.Contains(""", fastest = True, outputShortestPath = 0, reverseDirection = False""", l))
            ' The report: a header, the start, then a row per stop.
            Assert.Equal(4, File.ReadAllLines(report).Length)
            Assert.Equal("480915238", host.Document.Profile("480904565"))
            Assert.True(form.IsDisposed)
        Finally
            form.Close()
            File.Delete(report)
        End Try
    End Sub

    <Fact>
    Public Sub FinishingThatStopsOnAnErrorShowsItReleasesTheMapAndKeepsThePage()
        Dim host As Host = Start()
        Dim form As FormItinerary = OpenAtStops(host)
        Try
            Using w As New Windows()
                ClickMap(host, 150, 80)
                ClickMap(host, 200, 90)
                form.WizardControl.NextPage()
                form.AvoidTollsCheck.Checked = True
                form.ShortestRouteCheck.Checked = False
                ' A stop whose easting does not read as a number.
                form.dataGridViewStops.Rows(0).Cells("480903182").Value = "east"
                Dim first As Integer = host.Calls.Count

                form.WizardControl.NextPage()

                Dim calls As List(Of String) = host.Calls.Skip(first).ToList()
                Assert.Single(calls, Function(c) c.StartsWith("Takeover"))
                Assert.Single(calls, Function(c) c.StartsWith("Release"))
                Assert.Equal({"480924550"}, w.Messages)
                Assert.Same(form.WizardPageStyle, form.WizardControl.SelectedPage)
            End Using
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StopsComeFromTheSelectedItemsOfTheChosenOverlay()
        Dim host As Host = Start(schools:=True)
        Dim form As FormItinerary = OpenAtListStops(host)
        Try
            Assert.True(form.buttonStopsDown.Visible AndAlso form.buttonStopsDown.Enabled)
            Assert.Equal({"North", "South", "East"}, form.dataGridViewStops.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("480903208").Value)))
            Assert.Equal({"1", "2", "3"}, form.dataGridViewStops.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("480903371").Value)))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheStopOrderSearchRoutesFromEveryStopThroughMultiRoute()
        Dim host As Host = Start(schools:=True)
        Dim form As FormItinerary = OpenAtListStops(host)
        Try
            form.WizardControl.NextPage()
            host.Answers("GisMultiRoute$") = Function(a) "480906812"
            Dim overlays As Integer = host.Document.Overlays.Count

            form.buttonEditInstructionStyle.PerformClick()

            ' Every stop starts one multi-stop search over all three; the temporary overlays go again.
            Dim searches As List(Of String) = Calls(host, "Request GisMultiRoute$")
            Assert.Equal(3, searches.Count)
            For i As Integer = 0 To 2
                Assert.StartsWith("Request GisMultiRoute$(""480906797"", " & i & ", 3, ", searches(i))
            Next
            Assert.Equal(overlays, host.Document.Overlays.Count)
            Assert.Equal("SIS", host.Document.Profile("480914378"))
            Assert.Equal("Shortest fastest", host.Document.Profile("480914217"))
            ' Three stops after a fixed start can be visited in two orders.
            Assert.Equal("480907135", form.LabelLogo.Text)
            Assert.True(form.LabelItineraryHeaderValue.Visible)
            Assert.False(form.buttonEditItineraryFooter.Visible)
        Finally
            form.Close()
        End Try
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AFailedRouteStopsTheSearchAndKeepsTheSettings(legByLeg As Boolean)
        Dim host As Host = Start(schools:=True)
        Dim form As FormItinerary = OpenAtListStops(host)
        Try
            form.WizardControl.NextPage()
            Dim legs As Integer = 0
            If legByLeg Then
                ' The engine that measures leg by leg is named by a hidden string, read here as its id.
                GetType(FormItinerary).GetField("_routingEngine", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(form, "480911889")
                ' The second leg cannot be routed.
                host.Answers("GisMeasureRoute#") = Function(a)
                                                       legs += 1
                                                       If legs = 2 Then Throw New InvalidOperationException("No route")
                                                       Return 10.0
                                                   End Function
            Else
                host.Answers("GisMultiRoute$") = Function(a) "no route"
            End If

            form.buttonEditInstructionStyle.PerformClick()

            If legByLeg Then
                Assert.Equal(2, legs)
            Else
                Assert.Single(Calls(host, "Request GisMultiRoute$"))
            End If
            Assert.Equal("480906843", form.LabelLocatorStyle.Text)
            Assert.False(host.Document.Profile.ContainsKey("480914378"))
            Assert.False(form.LabelItineraryHeaderValue.Visible)
        Finally
            form.Close()
        End Try
    End Sub

End Class
