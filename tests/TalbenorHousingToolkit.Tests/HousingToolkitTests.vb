Imports System.IO
Imports Newtonsoft.Json.Linq
Imports SisHost
Imports Talbenor.HousingToolkit
Imports Talbenor.SIS.GisLink.Library

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The toolkit's jobs, run as SIS runs them: the add-in is loaded into the SIS stand-in on map.json
''' (overlay 0 "Properties": three address points at (100, 50) of Type "3"; overlay 1 "Plots": one
''' plot of Type "4" with its centroid at (200, 80)), then its ribbon buttons are clicked.
''' </summary>
Public Class HousingToolkitTests

    Private Shared Function Start() As Host
        ' Loader keeps its desktop in a shared field; a test starts without the last test's.
        Loader.SIS = Nothing
        ' map.json is read from the test output folder, so the file must be copied there with the
        ' build.
        Dim host As New Host(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "map.json"))
        ' Loading through the Loader type runs the add-in's start-up against this host,
        ' registering its controls and triggers.
        host.Load(GetType(Loader))
        Return host
    End Function

    ''' <summary>
    ''' Several ribbon buttons can share one caption, so n selects the nth kind-1 control with that
    ''' text in registration order. The click handler gets a fresh desktop and two Nothing
    ''' arguments.
    ''' </summary>
    Private Shared Sub Click(ByVal host As Host, ByVal text As String, ByVal n As Integer)
        Dim control As HostControl = host.Controls.Where(Function(c) c.Text = text AndAlso c.Kind = 1).ElementAt(n)
        Try
            ' DynamicInvoke wraps anything the handler throws in TargetInvocationException.
            ' Rethrowing the inner exception lets callers assert on the add-in's own exception
            ' type.
            control.OnClick.DynamicInvoke(New SisClickArgs(host.NewDesktop(), Nothing, Nothing))
        Catch e As Reflection.TargetInvocationException
            Throw e.InnerException
        End Try
    End Sub

    Private Shared Function Called(ByVal host As Host, ByVal line As String) As Boolean
        ' This is a prefix match, so arguments after the given text are ignored. For example,
        ' "Execute GisUpdateItem()" matches any call line that begins that way.
        Return host.Calls.Any(Function(c) c.StartsWith(line))
    End Function

    ''' <summary>A loaded schema of (description, formula) columns, as GetInt(11)/GetStr(12) read it.</summary>
    Private Shared Sub Schema(ByVal host As Host, ParamArray columns As String())
        ' Arguments come in (description, formula) pairs, and integer division makes a trailing
        ' odd argument ignored. For example, Schema(host, "Name", "Name$") stores 1 item,
        ' description "Name" and formula "Name$" at index 0.
        host.Document.Properties("11/0/items") = columns.Length \ 2
        For i As Integer = 0 To columns.Length \ 2 - 1
            host.Document.Properties("12/" & i & "/description") = columns(2 * i)
            host.Document.Properties("12/" & i & "/formula") = columns(2 * i + 1)
        Next
    End Sub

    Private Shared Function Distance(ByVal item As Item, ByVal x As Double, ByVal y As Double) As Double
        ' Only the first point's x and y are used, so for point items this is the straight-line
        ' distance from the item to (x, y).
        Return Math.Sqrt((item.Points(0)(0) - x) ^ 2 + (item.Points(0)(1) - y) ^ 2)
    End Function

    <Fact>
    Public Sub LoadBuildsTheRibbonAndRegistersTheCertificate()
        ' The certificate folder sits beside the add-in assembly and must exist before Start,
        ' because load looks for it there. The Finally block deletes it again.
        Dim folder As String = Path.Combine(Path.GetDirectoryName(GetType(Loader).Assembly.Location), "codesign")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "certificate.gsc"), "[]")
        Try
            Dim host As Host = Start()

            ' Ten ribbon buttons, while AutoOutline must also exist as a kind-0 menu item.
            Assert.Equal(10, host.Controls.Where(Function(c) c.Kind = 1).Count())
            Assert.Contains(host.Controls, Function(c) c.Kind = 0 AndAlso c.Text = "SIS|GL|AutoOutline")
            Assert.Single(host.Document.Nols)
            Assert.EndsWith("codesign\certificate.gsc", host.Document.Nols(0).File)
            ' The timestamp variable's value is the digits "1332271" followed directly by the
            ' registered file path.
            Assert.True(Called(host, "Execute GisSetSystemVariable(""xNolTimeStamp"", ""1332271" & host.Document.Nols(0).File & """)"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub AutoOutlineCopiesTheSelectionToANewSchemaOverlay()
        Dim host As Host = Start()
        Dim plot As Item = host.Document.Overlays(1).Items(0)
        host.Document.Selection.Add(plot)

        ' The handler closes any form that opens. An empty Seen list proves that no dialog was
        ' shown when no schema is loaded.
        Using w As New Windows(Sub(f) f.Close())
            host.Click("SIS|GL|AutoOutline")
            Assert.Empty(w.Seen)
        End Using

        ' The hidden strings read back as their ids, so the schema overlay is named by one; the
        ' temporary overlay is gone again. What is selected is the copy of the copy, whose
        ' attributes were reset; the plot keeps its own.
        Assert.Equal({"-2032971820", "Properties", "Plots"}, host.Document.Overlays.Select(Function(o) o.Name))
        ' The selection holds a different item from the plot with the same points. Only the new
        ' item has the reset attribute of 0, and the id-named list ends empty.
        Dim outline As Item = host.Document.Selection.Single()
        Assert.NotSame(plot, outline)
        Assert.Equal(plot.Points, outline.Points)
        Assert.Equal(0, outline.Props("-2032972253"))
        Assert.False(plot.Props.ContainsKey("-2032972253"))
        Assert.Empty(host.Document.Lists("-2032972167"))
    End Sub

    <Fact>
    Public Sub AutoOutlineWithSchemaOpensTheSchemaDialog()
        Dim host As Host = Start()
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))
        Schema(host, "Name", "Name$")
        Dim rows As New List(Of String)

        Using w As New Windows(Sub(f)
                                   Dim dialog = TryCast(f, SchemaDialog)
                                   ' Column 0 of each grid row holds a schema column's
                                   ' description, one row per loaded column.
                                   For Each r As DataGridViewRow In dialog.dataGridView1.Rows
                                       rows.Add(CStr(r.Cells(0).Value))
                                   Next
                                   dialog.btnCancel.PerformClick()
                               End Sub)
            ' Index 1 picks the second ribbon button captioned AutoOutline, which opens the schema
            ' dialog once a schema is loaded.
            Click(host, "SIS|GL|AutoOutline", 1)
        End Using

        Assert.Equal({"Name"}, rows)
        ' Even after Cancel, the schema overlay sits first and the temporary overlay is gone,
        ' leaving three overlays.
        Assert.Equal("-2032971820", host.Document.Overlays(0).Name)
        Assert.Equal(3, host.Document.Overlays.Count)
    End Sub

    <Fact>
    Public Sub NoticesSetTheDefaultSheetScaleFromTheMasterOrLinkedArea()
        Dim host As Host = Start()
        Dim points As Integer = host.Document.Overlays(0).Items.Count

        host.Click("SIS|GL|HT_OUT_Notices")

        ' Area 0 is a master area (xMasterLink -1) and holds its own scale.
        Assert.Equal(1250.0, host.Document.Properties("4/0/xDefaultSheetScale"))
        ' The Notices job registers the annotation toggle and new-area triggers and places one
        ' marker on overlay 0.
        Assert.Contains("SIS|GL|TOG_ANNO", host.Triggers.Keys)
        Assert.Contains("SIS|GL|NEW_AREA", host.Triggers.Keys)
        Assert.Equal(points + 1, host.Document.Overlays(0).Items.Count)

        ' Area 1 is linked and reads its master's scale through xMasterKey; a new area shows the
        ' tools, and the toggle then places the next marker.
        host.Document.Properties("4/0/xDefaultArea") = 1
        ' This switches the default area to the linked area 1 and gives its master a scale of 500.
        ' The new-area event followed by the toggle must then copy 500 into the default sheet
        ' scale.
        host.Document.Properties("6/2/xSheetScale") = 500.0
        host.Fire("SIS|GL|NEW_AREA")
        host.Fire("SIS|GL|TOG_ANNO")
        Assert.Equal(500.0, host.Document.Properties("4/0/xDefaultSheetScale"))

        ' Toggled again while hidden, it removes its triggers.
        host.Fire("SIS|GL|TOG_ANNO")
        ' The second toggle removes every trigger the job registered, not just its own.
        Assert.Empty(host.Triggers)
    End Sub

    <Fact>
    Public Sub DrawBoundaryStylesTheNextSelection()
        Dim host As Host = Start()
        host.Click("SIS|GL|DrawBoundary")
        ' DrawBoundary starts the select-CAD command and waits on three triggers.
        Assert.True(Called(host, "Execute GisDoCommand(""SIS|GL|SEL_CAD"")"))
        Assert.Equal(3, host.Triggers.Count)

        Dim plot As Item = host.Document.Overlays(1).Items(0)
        host.Document.Selection.Add(plot)
        Using w As New Windows(Sub(f) TryCast(f, SchemaDialog).btnCancel.PerformClick())
            ' A new selection opens the schema dialog exactly once. It is cancelled here, yet the
            ' style assertions below still hold.
            host.Fire("NEW_SEL")
            Assert.IsType(Of SchemaDialog)(w.Seen.Single())
        End Using

        ' The selected plot takes the loader's boundary pen and brush, and all three triggers are
        ' then removed.
        Assert.Equal(Loader.BOUNDARY_PEN, plot.Props("Pen"))
        Assert.Equal(Loader.BOUNDARY_BRUSH, plot.Props("Brush"))
        Assert.Empty(host.Triggers)
    End Sub

    <Fact>
    Public Sub DrawBoundaryEndsWhenAPenIsChosen()
        Dim host As Host = Start()
        host.Click("SIS|GL|DrawBoundary")
        ' Choosing a pen ends the tool: its triggers go, and the plot is left without a Pen
        ' property.
        host.Fire("PEN_SEL")
        Assert.Empty(host.Triggers)
        Assert.False(host.Document.Overlays(1).Items(0).Props.ContainsKey("Pen"))
    End Sub

    <Fact>
    Public Sub ShowAttributesListsTheSchemaAndOnlyListedPropertiesAreEditable()
        Dim host As Host = Start()
        Dim plot As Item = host.Document.Overlays(1).Items(0)
        host.Document.Selection.Add(plot)
        ' SchemaEvalColumn holds the Owner formula followed by ".P". Code uses a formula of the
        ' same shape on another property and must stay read-only.
        plot.Props("SchemaEvalColumn") = "{get(0,0,Thisitem.p.Owner$)}.P"
        Schema(host, "Name", "Name$", "Owner", "{get(0,0,Thisitem.p.Owner$)}", "Code", "{get(0,0,Thisitem.p.Code$)}", "Area", "{_area#}")
        Dim rows As New List(Of String)

        Using w As New Windows(Sub(f)
                                   Dim dialog = TryCast(f, SchemaDialog)
                                   For Each r As DataGridViewRow In dialog.dataGridView1.Rows
                                       ' Each row is recorded as "description=ReadOnly", for
                                       ' example "Owner=False".
                                       rows.Add(r.Cells(0).Value & "=" & r.ReadOnly)
                                   Next
                                   dialog.btnOK.PerformClick()
                               End Sub)
            host.Click("SIS|GL|PlotSubAreas")
        End Using

        ' Expected read-only flags in schema order: only Name and Code are locked. A confirmed
        ' dialog then updates the item.
        Assert.Equal({"Name=True", "Owner=False", "Code=True", "Area=False"}, rows)
        Assert.True(Called(host, "Execute GisUpdateItem()"))
    End Sub

    <Fact>
    Public Sub ShowAttributesReportsAValueThatCannotBeWrittenAndKeepsTheDialogOpen()
        Dim host As Host = Start()
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))
        Schema(host, "Name", "{Name}S", "UPRN", "{UPRN}I")
        Dim stayedOpen As Boolean = False

        Using w As New Windows(Sub(f)
                                   Dim dialog = TryCast(f, SchemaDialog)
                                   dialog.dataGridView1.Rows(0).Cells(1).Value = "Rose Cottage"
                                   ' The first value is accepted. The message captured below
                                   ' starts with "UPRN: ", naming the second row as the one that
                                   ' fails.
                                   dialog.dataGridView1.Rows(1).Cells(1).Value = "100023336956"
                                   dialog.btnOK.PerformClick()
                                   ' Visible is read straight after OK. True means a failed write
                                   ' leaves the dialog open, and Cancel then ends the job without
                                   ' an item update.
                                   stayedOpen = dialog.Visible
                                   dialog.btnCancel.PerformClick()
                               End Sub)
            host.Click("SIS|GL|PlotSubAreas")
            Assert.StartsWith("UPRN: ", w.Messages.Single())
        End Using

        Assert.True(stayedOpen)
        Assert.False(Called(host, "Execute GisUpdateItem()"))
    End Sub

    <Fact>
    Public Sub DispersePointsSpreadsTheSelectedPointsOnARing()
        Dim host As Host = Start()
        Dim addresses As Overlay = host.Document.Overlays(0)
        host.Document.Selection.AddRange(addresses.Items)

        Using w As New Windows(Sub(f)
                                   Dim form = TryCast(f, FormDispersePoints)
                                   ' The handler runs for every form shown, so anything other than
                                   ' the dispersal wizard is ignored.
                                   If form Is Nothing Then Return
                                   ' The wizard is walked one page at a time, and "create new"
                                   ' must be chosen before the last step, which produces the
                                   ' dispersed overlay.
                                   form.Wizard.NextPage()
                                   form.CreateNewRadio.Checked = True
                                   form.Wizard.NextPage()
                                   form.Close()
                               End Sub)
            host.Click("SIS|GL|HT_LegalAreas")
            Assert.Empty(w.Messages)
        End Using

        ' Three points fit the first ring (radius 3, room for 5), at 120 degrees to each other,
        ' around the middle of the selection's extent, (100, 50).
        Dim dispersed As Overlay = host.Document.Overlays.Single(Function(o) o.Name = SisHousingToolkitDispersedOverlay)
        Assert.Equal(3, dispersed.Items.Count)
        For Each p As Item In dispersed.Items
            ' The tolerance is 6 decimal places. Every dispersed point lies 3 units from the
            ' selection's centre at (100, 50).
            Assert.Equal(3.0, Distance(p, 100, 50), 6)
        Next
        ' Three points on a ring of radius 3, 120° apart, form chords of 2 × 3 × sin 60° = 3√3 ≈
        ' 5.196.
        Assert.Equal(3.0 * Math.Sqrt(3), Distance(dispersed.Items(0), dispersed.Items(1).Points(0)(0), dispersed.Items(1).Points(0)(1)), 6)
        ' The source points stay, the sampling method is saved to the profile, and overlay 0
        ' remains current.
        Assert.Equal(3, addresses.Items.Count)
        Assert.Equal(SisHousingToolkitSamplingMethodLocusPoints, host.Document.Profile(SisHousingToolkitSamplingMethodEnable))
        Assert.Equal(0, host.Document.CurrentOverlay)
    End Sub

    <Fact>
    Public Sub DisperseAllPointsUsesTheOverlaysPickedAndEachLocusCentroid()
        Dim host As Host = Start()
        ' Picks are answered in order: the selection browse gets overlay 1 (Plots) and the overlay
        ' browse gets overlay 0 (Properties), matching the two profile values asserted below.
        Dim picks As New Queue(Of String)({"1", "0"})
        Dim parameters As New List(Of String)
        Dim allowedBeforePick As Boolean = True
        ' Each GisShowUI$ request records its parameter string and answers with JSON naming the
        ' next queued overlay.
        host.Answers("GisShowUI$") = Function(a)
                                         parameters.Add(CStr(a(1)))
                                         Return "{""PickedOverlay"":""" & picks.Dequeue() & """}"
                                     End Function

        Using w As New Windows(Sub(f)
                                   Dim form = TryCast(f, FormDispersePoints)
                                   If form Is Nothing Then Return
                                   ' Before any pick is made, the selection page must not allow
                                   ' moving on.
                                   allowedBeforePick = form.SelectionPage.AllowNext
                                   form.SelectionBrowseButton.PerformClick()
                                   form.Wizard.NextPage()
                                   form.OverlayBrowseButton.PerformClick()
                                   form.Wizard.NextPage()
                                   form.Wizard.NextPage()
                                   form.CreateNewRadio.Checked = True
                                   form.Wizard.NextPage()
                                   form.Close()
                               End Sub)
            host.Click("SIS|GL|LabelSubArea")
        End Using

        Assert.False(allowedBeforePick)
        ' The first request's JSON parameters name the point schema map and order 2.
        Dim request As JObject = JObject.Parse(parameters(0))
        Assert.Equal("Point schema map", CStr(request("NolObject")))
        Assert.Equal(2, CInt(request("Order")))
        Assert.Equal("Plots", host.Document.Profile(SisHousingToolkitDISPERSEALLPOINTSIN))
        Assert.Equal("Properties", host.Document.Profile(SisHousingToolkitFolder))
        Dim dispersed As Overlay = host.Document.Overlays.Single(Function(o) o.Name = SisHousingToolkitDispersedOverlay)
        Assert.Equal(3, dispersed.Items.Count)
        For Each p As Item In dispersed.Items
            ' All three points sit on a radius-3 ring around the plot's centroid at (200, 80), not
            ' around the address points.
            Assert.Equal(3.0, Distance(p, 200, 80), 6)
        Next
    End Sub

    <Fact>
    Public Sub DisperseOnAGridPutsTheFirstPointOnTheLocusCentroid()
        Dim host As Host = Start()
        host.Answers("GisShowUI$") = Function(a) "{""PickedOverlay"":""0""}"
        ' The grid points' positions, which the stand-in does not keep under these names.
        host.Answers("GisGetFlt#") = Function(a)
                                         Dim name As String = CStr(a(2))
                                         If name = "X" Then Return host.Document.OpenItem.Points(0)(0)
                                         If name = "Y" Then Return host.Document.OpenItem.Points(0)(1)
                                         Return host.Document.GetProperty(CInt(a(0)), CInt(a(1)), name)
                                     End Function
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))

        Using w As New Windows(Sub(f)
                                   Dim form = TryCast(f, FormDispersePoints)
                                   If form Is Nothing Then Return
                                   form.OverlayBrowseButton.PerformClick()
                                   form.Wizard.NextPage()
                                   form.ApplySpacingRadio.Checked = True
                                   ' This sets a spacing of 4 with no declutter distance, so
                                   ' points go to neighbouring grid nodes.
                                   form.GridSpacingBox.Value = 4
                                   form.DeclutterDistanceBox.Value = 0
                                   form.Wizard.NextPage()
                                   form.CreateNewRadio.Checked = True
                                   form.Wizard.NextPage()
                                   form.Close()
                               End Sub)
            host.Click("SIS|GL|HT_LegalAreas")
            Assert.Empty(w.Messages)
        End Using

        ' The 4 m grid runs through the plot's centroid (200, 80): the first point goes there, the
        ' other two to grid points next to it.
        Dim dispersed As Overlay = host.Document.Overlays.Single(Function(o) o.Name = SisHousingToolkitDispersedOverlay)
        Assert.Equal(3, dispersed.Items.Count)
        ' The first point lands exactly on the centroid, and the other two lie one grid step, 4,
        ' away from it.
        Assert.Equal(0.0, Distance(dispersed.Items(0), 200, 80), 6)
        Assert.Equal(4.0, Distance(dispersed.Items(1), 200, 80), 6)
        Assert.Equal(4.0, Distance(dispersed.Items(2), 200, 80), 6)
    End Sub

    <Fact>
    Public Sub DisperseRefusesASelectionOfPointsAndLoci()
        Dim host As Host = Start()
        host.Document.Selection.Add(host.Document.Overlays(0).Items(0))
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))

        Using w As New Windows()
            host.Click("SIS|GL|HT_LegalAreas")
            ' Mixing a point with a plot is refused with a message, and no overlay is added.
            Assert.StartsWith("Selection contains points and circles/areal patches only", w.Messages.Single())
        End Using

        Assert.Equal(2, host.Document.Overlays.Count)
    End Sub

    <Fact>
    Public Sub NeighbourNotificationListsThePropertiesInTheCircleAndExportsThem()
        Dim host As Host = Start()
        ' A unique folder under the temporary path, named with 32 hex digits, keeps runs from
        ' sharing export files.
        Dim output As String = Path.Combine(Path.GetTempPath(), "ht-nnt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(output)
        ' These profile values preset the layer searched and the export folder the dialog uses.
        host.Document.Profile("NNTLastLayerSelected") = "Properties"
        host.Document.Profile("NNTOutputDirectory") = output
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))
        Schema(host, "Name", "Name", "Type", "Type")
        Dim count As String = Nothing

        Using w As New Windows(Sub(f)
                                   Dim dialog = TryCast(f, NeighbourNotificationDialog)
                                   ' Any other form, such as the export notice, is dismissed with
                                   ' its OK button, found by text.
                                   If dialog Is Nothing Then
                                       Windows.Find(Of Button)(f, "OK").PerformClick()
                                       Return
                                   End If
                                   dialog.SearchButton.PerformClick()
                                   count = dialog.StatusLabel.Text
                                   dialog.ExportButton.PerformClick()
                                   dialog.CancelButton.PerformClick()
                               End Sub)
            host.Click("SIS|GL|ArrangeSheets")
            Assert.Equal({"Export files stored in:" & vbNewLine & output}, w.Messages)
        End Using

        ' The status text counts the Properties overlay's three address points inside the
        ' notification circle.
        Assert.Equal("3 Properties in At Least One Circle", count)
        Dim circles As Overlay = host.Document.Overlays.Last()
        ' The circles overlay is added last, its name starts with this OVL_ADD text, and it is
        ' marked as a search host with -1.
        Assert.StartsWith("=OVL_ADD(3~NeighbourNotificationCircles~Metres~60~m~", circles.Name)
        Assert.Equal(-1, circles.Props(OVL_SEARCH_HOST))
        ' The CSV header joins the schema descriptions, and each row quotes every value.
        Assert.Equal({"Name,Type", """No 1"",""3""", """No 2"",""3""", """No 3"",""3"""}, File.ReadAllLines(Path.Combine(output, "List_of_properties_within_notification_zone.csv")))
        ' The JPEG is exported at 1700 × 2200 and the PDF on A3, both into the chosen folder.
        Assert.True(Called(host, "Execute GisExportJpeg(""" & Path.Combine(output, "Map_within_notification_zone.jpg") & """, 1700, 2200)"))
        Assert.True(Called(host, "Execute GisExportPdf(""" & Path.Combine(output, "Map_within_notification_zone.pdf") & """, ""A3"""))
        Directory.Delete(output, True)
    End Sub

    <Fact>
    Public Sub NeighbourNotificationWarnsWhenTheLayerHasNothingInTheCircle()
        Dim host As Host = Start()
        ' Overlay "Empty" holds no items, so the search finds nothing in the circle.
        host.Document.AddOverlay("Empty", 2)
        host.Document.Profile("NNTLastLayerSelected") = "Empty"
        host.Document.Selection.Add(host.Document.Overlays(1).Items(0))
        Dim rows As Integer = -1

        Using w As New Windows(Sub(f)
                                   ' CType expects every form shown to be the dialog, while the
                                   ' warning is captured as a message.
                                   Dim dialog = CType(f, NeighbourNotificationDialog)
                                   dialog.SearchButton.PerformClick()
                                   rows = dialog.ResultsGrid.Rows.Count
                                   dialog.CancelButton.PerformClick()
                               End Sub)
            host.Click("SIS|GL|ArrangeSheets")
            Assert.Equal({"No Circles to Display for selected layer"}, w.Messages)
        End Using

        Assert.Equal(0, rows)
    End Sub

    <Fact>
    Public Sub NeighbourNotificationRemembersAnExportThatWasTurnedOff()
        Dim host As Host = Start()
        Using dialog As New NeighbourNotificationDialog()
            Assert.True(dialog.ExportCsvCheckBox.Checked)
            ' Unchecking writes the choice to the profile, and a new dialog reads it back as
            ' unchecked.
            dialog.ExportCsvCheckBox.Checked = False
        End Using
        Using dialog As New NeighbourNotificationDialog()
            Assert.False(dialog.ExportCsvCheckBox.Checked)
        End Using
        ' The unchecked box is saved under the profile key NNTKeepJpeg as "FALSE".
        Assert.Equal("FALSE", host.Document.Profile("NNTKeepJpeg"))
    End Sub

    <Fact>
    Public Sub PolyCentroidRunsTheCommand()
        Dim host As Host = Start()
        host.Click("SIS|GL|HT_AutoAnalyse")
        Assert.True(Called(host, "Execute GisDoCommand(""SIS|GL|PolyCentroid"")"))
    End Sub

    <Fact>
    Public Sub NewRotatedAreaTurnsTheAxesTowardTheSecondPick()
        Dim host As Host = Start()

        ' A cancelled pick ends the tool and leaves it ready for the next click.
        host.Click("SIS|GL|HT_AutoAnalyse3DVF")
        ' With no pick queued, the pick is cancelled, and the tool removes its triggers so the
        ' next click starts over.
        Assert.Empty(host.Triggers)

        host.Pick(10, 10)
        host.Pick(20, 0)
        host.Click("SIS|GL|HT_AutoAnalyse3DVF")
        ' The axes move to the first pick, (10, 10).
        Assert.True(Called(host, "Execute GisMoveAxes(10, 10, 0)"))
        ' Splitting on both parentheses leaves the call's argument text as element 1.
        Dim angle As String = host.Calls.Single(Function(c) c.StartsWith("Execute GisSetAxesAngle(")).Split("("c, ")"c)(1)
        ' From (10, 10) to (20, 0), dx = 10 and dy = −10, a direction of −45°. As a positive angle
        ' that is 315°, about 5.4978 radians.
        Assert.Equal(315.0 * Math.PI / 180, Double.Parse(angle, Globalization.CultureInfo.InvariantCulture), 6)
        Assert.True(Called(host, "Execute GisDoCommand(""SIS|GL|NEW_AREA"")"))
        Assert.Equal(3, host.Triggers.Count)

        ' The new area gets the key of the area it was drawn for, and the axes go back.
        Dim plot As Item = host.Document.Overlays(1).Items(0)
        host.Document.Selection.Add(plot)
        ' The new-area event copies the value 7 read from this property onto the selected item,
        ' then resets the axes and removes the tool's triggers.
        host.Document.Properties("16/0/xNewArea") = 7
        host.Fire("NEW_AREA")
        Assert.Equal(7, plot.Props("xNewArea"))
        Assert.True(Called(host, "Execute GisSetAxesNormal()"))
        Assert.Empty(host.Triggers)
    End Sub

End Class
