' This form lets the user choose two overlays, a routing method from the tabs and an optional
' no-go overlay or spatial filter, and then draws one line per pairing between a list cursor and
' the rows of the second overlay. OK first turns the item-ID lists into attribute field lists and
' uses them to build the formulas of two named cursors. It then calls CreateRoutes, which reads
' both cursors and writes the lines into a newly created internal overlay. The four ArrayList
' fields are shared with FormLineAttributes through the Attributes button. Both cursors must be
' open before CreateRoutes runs, and OkButton_Click closes them afterwards.
Imports System.Text

Public Class FormLinkPoints
    ''' <summary>
    ''' Desktop link given to the constructor and used by every handler; all reads and writes of
    ''' overlays, lists, cursors and profile values go through it.
    ''' </summary>
    Private gis As SIS.GisLink.Library.Desktop

    ''' <summary>
    ''' The End lists belong to the overlay named in AttributeTextBox and the Start lists to the one
    ''' in OverlayTextBox; each ID list is passed to FormLineAttributes.
    ''' </summary>
    Private _allItemIDsForEndItem As New ArrayList
    Private _allItemIDsForStartItem As New ArrayList
    ''' <summary>
    ''' Rebuilt from the matching ID list on every OK, one schema lookup per ID, and then used as
    ''' extra cursor fields after the two coordinate fields.
    ''' </summary>
    Private _allNoGoAreaIDsForEndItem As New ArrayList
    Private _allNoGoAreaIDsForStartItem As New ArrayList

    Public Sub New(ByVal Sis As SIS.GisLink.Library.Desktop)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        gis = Sis
        ' Cleared each time the form is built, so no cost message from an earlier routing run
        ' carries over into this one.
        Loader.RouteCostMessage = String.Empty
    End Sub

    Private Sub FormLinkPoints_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        RoutingHelpers.InitialiseRoutingPanel(gis, RoutingCommand.LinkPoiints, Me)

        ' FromSelectionCheckBox stays disabled unless exactly one item is selected and a string
        ' property of that item matches the expected value.
        If gis.GetNumSel = 1 Then
            gis.OpenSel(0)
            If gis.GetStr(0, 0, ResourceStrings.fb(480905396)) = ResourceStrings.fb(480908271) Then
                FromSelectionCheckBox.Enabled = True
            End If
            ' The selected item was opened only to read that property, so it is closed again
            ' before the profile lookup below.
            gis.CloseItem()
        End If

        ' Restores the saved start item name only if it still resolves to a list index.
        ' FindOverlayIndexByName returns -1 otherwise.
        Dim s As String = gis.GetProfileStr(ResourceStrings.fb(480908283), String.Empty)

        Dim intNo As Integer = RoutingHelpers.FindOverlayIndexByName(gis, s)
        If Not intNo = -1 Then
            OverlayTextBox.Text = s
        End If

    End Sub

    Private Sub FormLinkPoints_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.tvItems.Focus()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        ' Both overlay names must resolve to an index before any cursor is opened; -1 from either
        ' one stops the routing with a message.
        Dim intIDIndex1 As Integer = RoutingHelpers.FindOverlayIndexByName(gis, AttributeTextBox.Text)
        Dim intIDIndex2 As Integer = RoutingHelpers.FindOverlayIndexByName(gis, OverlayTextBox.Text)
        If intIDIndex1 = -1 Or intIDIndex2 = -1 Then
            gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480908067))
            Exit Sub
        End If

        Dim routingEngine As String = String.Empty
        Dim routingMethod As String = String.Empty
        Dim routingExpression As String = String.Empty
        Dim routingUnits As String = String.Empty
        Dim noGoArea As String = String.Empty

        ' Fails when no routing expression is selected on the tabs. Otherwise it fills the four
        ' ByRef strings, which are used for routing and, at the end, saved to the profile.
        If RoutingExpressions.GetSelectedRoutingExpression(Me.MainTabs, routingEngine, routingMethod, routingExpression, routingUnits) Then
            If Not RoutingHelpers.ValidateSpatialFilter(gis, SpatialFilterCombo, noGoArea) Then Exit Sub
            ' Only the "SIS" engine needs a no-go overlay that resolves; other engines pass the
            ' filter check and go on.
            If routingEngine = "SIS" And RoutingHelpers.FindOverlayIndexByName(gis, NoGoTextBox.Text) = -1 Then
                gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480905566))
                Exit Sub
            End If
        Else
            gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480913072))
            Exit Sub
        End If

        ' Must run before GetAttributeData below, because it refills the NoGoArea lists whose
        ' entries become cursor fields.
        GetItemIDsForEndItem(gis, intIDIndex1, _allItemIDsForEndItem, _allNoGoAreaIDsForEndItem)
        GetItemIDsForEndItem(gis, intIDIndex2, _allItemIDsForStartItem, _allNoGoAreaIDsForStartItem)
        ' Both buttons stay disabled while routes are being built; CreateRoutes enables them again
        ' when it finishes.
        OkButton.Enabled = False
        CancelButton.Enabled = False

        Dim allCombinationsFieldValue As String = GetAttributeData(intIDIndex1, _allNoGoAreaIDsForEndItem, True)
        ' Only when the check box is enabled and ticked: the named list is emptied and refilled
        ' with the current selection, so the list cursor covers exactly the selected items.
        If FromSelectionCheckBox.Enabled And FromSelectionCheckBox.Checked Then
            RoutingHelpers.ClearListSafely(gis, ResourceStrings.fb(480908132))
            gis.OpenSel(0)
            gis.AddToList(ResourceStrings.fb(480908132))
        End If
        Dim polyLines As Integer = RoutingHelpers.GetListSizeSafely(gis, ResourceStrings.fb(480908132))
        If polyLines > 0 Then
            ' The cursor is opened on the list before the list is cleared. Its formula starts with
            ' the coordinate pair that CreateRoutes reads as X and Y.
            gis.OpenListCursor(ResourceStrings.fb(480908151), ResourceStrings.fb(480908132), allCombinationsFieldValue)
            RoutingHelpers.ClearListSafely(gis, ResourceStrings.fb(480908132))

            allCombinationsFieldValue = GetAttributeData(intIDIndex2, _allNoGoAreaIDsForStartItem, True)
            gis.OpenOverlayCursor(ResourceStrings.fb(480908100), intIDIndex2, allCombinationsFieldValue, 0)

            ' The item count returned by the scan becomes the progress bar maximum; the scan list
            ' is only needed for this count and is emptied right away.
            Dim itemCount As Integer = gis.ScanOverlay(ResourceStrings.fb(480908119), CShort(intIDIndex2), String.Empty, String.Empty)
            RoutingHelpers.ClearListSafely(gis, ResourceStrings.fb(480908119))

            CreateRoutes(routingEngine, routingExpression, routingUnits, noGoArea, itemCount)
            gis.CloseCursor(ResourceStrings.fb(480908151))
            gis.CloseCursor(ResourceStrings.fb(480908100))
            ' Closes both cursors once routing ends, whether it finished, failed or was cancelled,
            ' because CreateRoutes catches its own errors.
            Me.Close()
        Else
            ' An empty list gets a message here, and the buttons are enabled again because
            ' CreateRoutes did not run.
            gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480908450))
            CancelButton.Enabled = True
            OkButton.Enabled = True
        End If

        Me.Cursor = System.Windows.Forms.Cursors.Default

        ' Runs on both branches above, so the chosen engine and method are stored in the profile
        ' even when no routes were made.
        gis.SetProfileStr(ResourceStrings.fb(480914378), routingEngine)
        gis.SetProfileStr(ResourceStrings.fb(480914217), routingMethod)

        Me.Close()

    End Sub

    Private Sub MainTabs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainTabs.SelectedIndexChanged
        If Me.MainTabs.SelectedTab.Tag = "SIS" Then
            tvItems.Focus()
        End If
    End Sub

    Private Sub SpatialFilterCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpatialFilterCombo.SelectedIndexChanged
        Dim strOutput As String = String.Empty
        ' Index 0 is stored as an empty string, so the first entry in the combo counts as no
        ' spatial filter.
        If SpatialFilterCombo.SelectedIndex > 0 Then strOutput = SpatialFilterCombo.SelectedItem.ToString
        gis.SetProfileStr(ResourceStrings.fb(480914367), strOutput)
    End Sub

    Private Sub tvItems_DrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles tvItems.DrawNode
        ' A selected node is kept blue while the tree has no focus, so the selection stays visible
        ' after focus moves elsewhere; both branches leave the drawing to the default renderer.
        If (e.State And System.Windows.Forms.TreeNodeStates.Selected) <> 0 And Not tvItems.Focused = True Then
            ' Mono repaints a node on every ForeColor set, so it is set only when it changes.
            If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
            e.DrawDefault = True
        Else
            e.DrawDefault = True
        End If
    End Sub

    Private Sub tvItems_BeforeSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvItems.BeforeSelect
        ' Together with DrawNode this marks the selection by colour alone: the old node goes back
        ' to black before the new one is painted blue.
        If Not IsNothing(tvItems.SelectedNode) Then tvItems.SelectedNode.ForeColor = Color.Black
        e.Node.ForeColor = Color.Blue
    End Sub

    Private Sub NoGoBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoGoBrowseButton.Click
        Dim strNewValue As String = String.Empty
        Dim intFieldIndex As Integer
        ' The new name is applied and saved to the profile only when a pick is confirmed; a
        ' cancelled pick leaves the text box and profile unchanged.
        If RoutingHelpers.TryGetPickedOverlay(gis, ResourceStrings.fb(480908443), NoGoTextBox.Text, 0, intFieldIndex, strNewValue) Then
            NoGoTextBox.Text = strNewValue
            gis.SetProfileStr(ResourceStrings.fb(480912757), strNewValue)
        End If
    End Sub

    Private Sub AttributeBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttributeBrowseButton.Click

        Dim strNewValue As String = String.Empty
        Dim intFieldIndex As Integer
        If RoutingHelpers.TryGetPickedOverlay(gis, ResourceStrings.fb(480908536), AttributeTextBox.Text, 2, intFieldIndex, strNewValue) Then
            AttributeTextBox.Text = strNewValue
            ' Opened modally with the field index of the picked overlay, so OK is checked again
            ' only after this dialog closes.
            Dim formSelectAttributeItemFromList As New FormSelectItemFromAttributeList(gis, intFieldIndex)
            formSelectAttributeItemFromList.StartPosition = FormStartPosition.CenterScreen
            formSelectAttributeItemFromList.ShowDialog()

            CheckForTextInTextBoxes()
        End If
    End Sub

    ''' <summary>
    ''' OK is enabled only when both overlay names resolve to an index, and every change to either
    ''' text box ends with a call to this method.
    ''' </summary>
    Private Sub CheckForTextInTextBoxes()
        Dim itemValidation As Boolean = True

        If RoutingHelpers.FindOverlayIndexByName(gis, AttributeTextBox.Text) < 0 Then itemValidation = False
        If RoutingHelpers.FindOverlayIndexByName(gis, OverlayTextBox.Text) < 0 Then itemValidation = False

        OkButton.Enabled = itemValidation
    End Sub

    Private Sub OverlayBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverlayBrowseButton.Click
        Dim strNewValue As String = String.Empty
        Dim intFieldIndex As Integer
        If RoutingHelpers.TryGetPickedOverlay(gis, ResourceStrings.fb(480908536), OverlayTextBox.Text, 2, intFieldIndex, strNewValue) Then
            OverlayTextBox.Text = strNewValue
            gis.SetProfileStr(ResourceStrings.fb(480908283), strNewValue)
        End If

        ' Runs even when the pick is cancelled, so the OK state always matches the current text.
        CheckForTextInTextBoxes()
    End Sub

    Private Sub FromSelectionCheckBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles FromSelectionCheckBox.CheckedChanged
        If FromSelectionCheckBox.Checked Then
            Dim itemID As String = String.Empty

            ' A temporary list is built from the selection; GetListDetails returns colon-separated
            ' text whose first part is the overlay number used for matching below.
            gis.CreateListFromSelection(ResourceStrings.fb(480912797))

            Dim strinput() As String = gis.GetListDetails(ResourceStrings.fb(480912797)).Split(New Char() {CChar(":")})
            Dim OverlayNumber As Integer = CInt(strinput(0))
            Dim intNoofItems As Integer = CInt(strinput(1))

            ' Goes through every overlay and takes the first one that passes the two property
            ' checks and whose number equals the selection's overlay; its string becomes the
            ' attribute overlay name and browsing is locked.
            For i As Integer = 0 To gis.GetInt(4, 0, ResourceStrings.fb(480913010)) - 1
                If Not gis.GetInt(5, i, ResourceStrings.fb(480914192)) = 14 Then
                    If gis.GetInt(5, i, ResourceStrings.fb(480914274)) >= 2 Then
                        If gis.GetInt(5, i, ResourceStrings.fb(480914285)) = OverlayNumber Then
                            AttributeBrowseButton.Enabled = False
                            itemID = gis.GetStr(5, i, ResourceStrings.fb(480912744))
                            AttributeTextBox.Text = itemID
                            Exit For
                        End If
                    End If
                End If
            Next

            ' The temporary list is emptied on the checked path, whether or not a match was found.
            gis.EmptyList(ResourceStrings.fb(480912797))
        Else
            AttributeBrowseButton.Enabled = True
            ' Unticking clears the name, so the check below disables OK until the user picks an
            ' attribute overlay again.
            AttributeTextBox.Text = String.Empty
        End If
        CheckForTextInTextBoxes()
    End Sub

    ''' <summary>
    ''' Builds the field formula for a cursor: a coordinate prefix chosen by UseGreatCircle, then
    ''' each list entry followed by a tab. For example, entries {"a","b"} give prefix, TAB, "a",
    ''' TAB, "b", TAB; an empty list gives the prefix alone with no tab after it.
    ''' </summary>
    Private Function GetAttributeData(ByVal SelectItemFieldNo As Integer, ByVal AttributesList As ArrayList, ByVal Commas As Boolean) As String
        Dim strTabDelimited As New StringBuilder

        If Commas Then
            If RoutingHelpers.UseGreatCircle Then strTabDelimited.Append(ResourceStrings.fb(480908501)) Else strTabDelimited.Append(ResourceStrings.fb(480908329))
        End If

        If Commas And AttributesList.Count > 0 Then strTabDelimited.Append(Chr(9))

        For Each Atr As String In AttributesList
            strTabDelimited.Append(Atr)
            strTabDelimited.Append(Chr(9))
        Next

        Return strTabDelimited.ToString

    End Function

    ''' <summary>
    ''' Clears the target list and adds one schema lookup result per ID, in the same order as the
    ''' IDs; an ID with no match adds an empty string.
    ''' </summary>
    Private Sub GetItemIDsForEndItem(Sis As SIS.GisLink.Library.Desktop, ByVal SchNo As Integer, ByVal _alInternalItemIDs As ArrayList, ByVal _alInternalNoGoArea As ArrayList)
        _alInternalNoGoArea.Clear()
        For Each s As String In _alInternalItemIDs
            _alInternalNoGoArea.Add(GetAttributeData(Sis, SchNo, s))
        Next
    End Sub

    ''' <summary>
    ''' Loads the overlay's schema into a named schema on every call and returns a property of the
    ''' first field whose other property equals SchValue, or an empty string if none does.
    ''' </summary>
    Private Function GetAttributeData(ByVal Sis As SIS.GisLink.Library.Desktop, ByVal SchNo As Integer, ByVal SchValue As String) As String
        GetAttributeData = String.Empty
        Sis.GetOverlaySchema(CShort(SchNo), ResourceStrings.fb(480907584))
        Sis.LoadSchema(ResourceStrings.fb(480907584))
        For i As Integer = 0 To Sis.GetInt(11, 0, ResourceStrings.fb(480907938)) - 1
            If Sis.GetStr(12, i, ResourceStrings.fb(480907907)) = SchValue Then
                Return Sis.GetStr(12, i, ResourceStrings.fb(480907955))
            End If
        Next
    End Function

    ''' <summary>
    ''' Copies the non-coordinate fields of the chosen cursor's current row onto the current item.
    ''' The list cursor is used when ThisIsFromList is true and the overlay cursor otherwise, each
    ''' with its own name prefix so the two sets do not collide.
    ''' </summary>
    Public Sub AddAttributesToCurrentItem(ByVal ThisIsFromList As Boolean)
        Dim i As Integer
        Dim ds As String = ResourceStrings.fb(480908100)

        If ThisIsFromList Then ds = ResourceStrings.fb(480908151)

        ' The first two cursor fields hold the coordinates, so they are skipped; fewer than three
        ' fields means nothing is copied.
        Dim NoOfAttributes As Integer = gis.GetNumCursorFields(ds) - 2

        If NoOfAttributes >= 1 Then

            Dim AppendWith As String = ResourceStrings.fb(480908345)
            If ThisIsFromList Then AppendWith = ResourceStrings.fb(480908295)

            ' The formula is split on ";" and its last character picks the type. For example,
            ' "x;y;name$;len#" gives two attributes: name$ is copied as a string and len# as a
            ' float, each under the prefix plus that formula name.
            Dim att() As String = Split(gis.GetCursorFieldFormula(ds, -1), ";")
            For i = 0 To NoOfAttributes - 1
                ' A failure on one field is swallowed so the remaining fields are still copied; a
                ' formula ending in any other character is skipped.
                Try
                    Dim model As String = Microsoft.VisualBasic.Right(att(i + 2), 1)
                    Select Case model
                        Case "$"
                            Dim strNewValue = gis.GetCursorFieldStr(ds, i + 2)
                            gis.SetStr(0, 0, AppendWith & att(i + 2), strNewValue)

                        Case "#"
                            Dim dblNewValue = gis.GetCursorFieldFlt(ds, i + 2)
                            gis.SetFlt(0, 0, AppendWith & att(i + 2), dblNewValue)

                        Case "%"
                            Dim intNewValue As Integer = gis.GetCursorFieldInt(ds, i + 2)
                            gis.SetInt(0, 0, AppendWith & att(i + 2), intNewValue)

                    End Select
                Catch
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the list cursor's current row once as the start point and pairs it with each row of
    ''' the overlay cursor. For each pair it stores either a routed line or a straight line in a new
    ''' overlay, then reports how many were made.
    ''' </summary>
    Public Sub CreateRoutes(ByVal RoutingEngine As String, ByVal RoutingExpression As String, ByVal RoutingUnits As String, ByVal NoGoArea As String, ByVal ProgBarLen As Integer)
        Dim Point1X As Double
        Dim Point1Y As Double
        Dim Point2X As Double
        Dim Point2Y As Double

        Dim routesCreated As Integer = 0
        Dim errorsAreDetected As Boolean = False

        Dim progressForm As New FormProgress
        progressForm.StartPosition = FormStartPosition.CenterScreen
        progressForm.Show()
        With progressForm.ProgressBar
            .Minimum = 1
            .Maximum = ProgBarLen
            .Value = 1
        End With
        Application.DoEvents()

        ' create a new overlay to store the Routes created
        Dim intOverlayNo As Integer = gis.GetInt(4, 0, ResourceStrings.fb(480913010))
        gis.CreateInternalOverlay(ResourceStrings.fb(480908315), CShort(intOverlayNo))
        gis.SetInt(4, 0, ResourceStrings.fb(480912979), intOverlayNo)

        gis.MoveCursorToBegin(ResourceStrings.fb(480908151))

        ' Display updates stay off during the loop and are turned back on after the Try, so they
        ' come back even when an error ends the loop.
        RoutingHelpers.SetDisplayFlag(gis, False)

        Try
            Dim strLine1() As String = Split(gis.GetCursorFieldValues(ResourceStrings.fb(480908151), ";", ResourceStrings.fb(480917599)), ";")

            ' A value equal to the default passed to GetCursorFieldValues means the list cursor
            ' returned no row, and the user gets a message instead of routes.
            If Not strLine1(0) = ResourceStrings.fb(480917599) Then
                gis.MoveCursorToBegin(ResourceStrings.fb(480908100))
                Dim blnLoop As Boolean = True
                Do
                    If progressForm.CancelClicked Then Exit Do
                    Dim strLine2() = Split(gis.GetCursorFieldValues(ResourceStrings.fb(480908100), ";", ResourceStrings.fb(480917599)), ";")

                    progressForm.MessageTextBox.Text = ResourceStrings.fb(480908403)

                    Application.DoEvents()

                    ' Both points are converted implicitly from the split strings, so a value that
                    ' cannot be read as a number throws into the outer Catch and ends the loop.
                    Point1X = strLine1(0)
                    Point1Y = strLine1(1)

                    If Not strLine2(0) = ResourceStrings.fb(480917599) Then
                        Point2X = strLine2(0)
                        Point2Y = strLine2(1)

                        ' Pairs within 1 metre of each other are skipped without being counted.
                        ' Every other pair is counted before routing, so straight-line fallbacks
                        ' are counted too.
                        If Not RoutingHelpers.IsWithinRadius(Point1X, Point1Y, Point2X, Point2Y, RoutingHelpers.ConvertMetresToMapUnits(gis, 1)) Then

                            routesCreated += 1

                            ' This one expression value draws a straight line with no routing
                            ' call.
                            If RoutingExpression = ResourceStrings.fb(480908357) Then
                                DrawRouteLineAndFillAttributes(Point1X, Point1Y, Point2X, Point2Y)
                                AddAttributesToCurrentItem(True)
                                AddAttributesToCurrentItem(False)
                                gis.UpdateItem()
                            Else
                                Try
                                    Dim s As String = gis.FindRoute(Point1X, Point1Y, 0,
                                                                    Point2X,
                                                                    Point2Y,
                                                                    0, RoutingExpression, RoutingHelpers.BuildSegmentLabel(RoutingEngine, True, RoutingHelpers.FindOverlayIndexByName(gis, NoGoTextBox.Text), NoGoArea))
                                    Dim dblLength As Double
                                    Dim dblDurationOrTraffic As Double

                                    ' If no summary can be read, nothing is stored for the pair,
                                    ' even though it was already counted.
                                    If RoutingHelpers.TryReadRouteSummary(RoutingEngine, s, dblLength, dblDurationOrTraffic) Then
                                        gis.SetStr(0, 0, ResourceStrings.fb(480913217), RoutingHelpers.DefaultProfileName)
                                        gis.SetStr(0, 0, ResourceStrings.fb(480908372), RoutingHelpers.FormatMeasurement(gis, RoutingExpression, RoutingUnits, dblLength, dblDurationOrTraffic).Replace(ResourceStrings.fb(480915860), ResourceStrings.fb(480908709)))
                                        gis.SetFlt(0, 0, ResourceStrings.fb(480908722), dblLength)
                                        gis.SetFlt(0, 0, ResourceStrings.fb(480908734), dblDurationOrTraffic)
                                        gis.SetStr(0, 0, ResourceStrings.fb(480908686), ResourceStrings.fb(480908699))
                                        AddAttributesToCurrentItem(True)
                                        AddAttributesToCurrentItem(False)
                                        gis.UpdateItem()

                                        Dim BeforeX As Double
                                        Dim BeforeY As Double
                                        Dim AfterX As Double
                                        Dim AfterY As Double

                                        RoutingHelpers.GetFirstAndLastPoints(gis, BeforeX, BeforeY, AfterX, AfterY)
                                        ' When the routed line starts more than 10 metres from the
                                        ' requested start, a connector line is stored from the
                                        ' start point to the route's first point; the check after
                                        ' it does the same for the end.
                                        If Not RoutingHelpers.IsWithinRadius(BeforeX, BeforeY, Point1X, Point1Y, RoutingHelpers.ConvertMetresToMapUnits(gis, 10)) Then
                                            gis.MoveTo(Point1X, Point1Y, 0)
                                            gis.LineTo(BeforeX, BeforeY, 0)
                                            gis.StoreAsLine()
                                            gis.SetStr(0, 0, ResourceStrings.fb(480913217), ResourceStrings.fb(480908783))
                                            gis.SetStr(0, 0, ResourceStrings.fb(480908686), ResourceStrings.fb(480908743))
                                            gis.SetFlt(0, 0, ResourceStrings.fb(480908734), gis.GetFlt(0, 0, ResourceStrings.fb(480906318)))
                                            AddAttributesToCurrentItem(True)
                                            AddAttributesToCurrentItem(False)
                                            gis.UpdateItem()
                                        End If
                                        If Not RoutingHelpers.IsWithinRadius(AfterX, AfterY, Point2X, Point2Y, RoutingHelpers.ConvertMetresToMapUnits(gis, 10)) Then
                                            gis.MoveTo(AfterX, AfterY, 0)
                                            gis.LineTo(Point2X, Point2Y, 0)
                                            gis.StoreAsLine()
                                            gis.SetStr(0, 0, ResourceStrings.fb(480913217), ResourceStrings.fb(480908783))
                                            gis.SetStr(0, 0, ResourceStrings.fb(480908686), ResourceStrings.fb(480908743))
                                            gis.SetFlt(0, 0, ResourceStrings.fb(480908734), gis.GetFlt(0, 0, ResourceStrings.fb(480906318)))
                                            AddAttributesToCurrentItem(True)
                                            AddAttributesToCurrentItem(False)
                                            gis.UpdateItem()
                                        End If
                                    End If

                                Catch
                                    errorsAreDetected = True
                                    DrawRouteLineAndFillAttributes(Point1X, Point1Y, Point2X, Point2Y)
                                    AddAttributesToCurrentItem(True)
                                    AddAttributesToCurrentItem(False)
                                    gis.UpdateItem()
                                End Try
                            End If
                            ' The bar is capped at Maximum because the number of routes drawn can
                            ' exceed the scanned item count.
                            If progressForm.ProgressBar.Value < progressForm.ProgressBar.Maximum Then
                                progressForm.ProgressBar.Value = progressForm.ProgressBar.Value + 1
                            End If
                        End If
                    End If
                    ' MoveCursor returns 1 when it moved to another row; any other result ends the
                    ' loop after the last row.
                    blnLoop = gis.MoveCursor(ResourceStrings.fb(480908100), 1) = 1
                    Application.DoEvents()
                Loop While blnLoop
            Else
                gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480908763))
            End If

        Catch
        End Try

        progressForm.Close()
        progressForm = Nothing

        OkButton.Enabled = True
        CancelButton.Enabled = True
        RoutingHelpers.SetDisplayFlag(gis, True)
        gis.Redraw(1)

        Dim sCounter As New StringBuilder
        ' One route uses its own singular message; any other count, zero included, is written as a
        ' number followed by the plural text.
        If routesCreated = 1 Then
            sCounter.Append(ResourceStrings.fb(480908572))
        Else
            sCounter.Append(CStr(routesCreated) & ResourceStrings.fb(480908662))
        End If
        If errorsAreDetected = True Then sCounter.Append(ResourceStrings.fb(480908616))
        gis.ShowUI(ResourceStrings.fb(480908950), String.Format(ResourceStrings.fb(480916279), sCounter.ToString))
    End Sub

    ''' <summary>
    ''' Leaves the stored line as the current item after UpdateItem, so callers can copy cursor
    ''' attributes onto it and update it again.
    ''' </summary>
    Private Sub DrawRouteLineAndFillAttributes(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double)
        gis.MoveTo(X1, Y1, 0)
        gis.LineTo(X2, Y2, 0)
        gis.StoreAsLine()
        gis.SetStr(0, 0, ResourceStrings.fb(480913217), RoutingHelpers.DefaultProfileName)
        gis.SetStr(0, 0, ResourceStrings.fb(480908686), ResourceStrings.fb(480908743))
        gis.SetFlt(0, 0, ResourceStrings.fb(480908734), gis.GetFlt(0, 0, ResourceStrings.fb(480906318)))
        gis.UpdateItem()
    End Sub

    Private Sub AttributesButton_Click(sender As Object, e As EventArgs) Handles AttributesButton.Click

        Dim intIDIndex1 As Integer = RoutingHelpers.FindOverlayIndexByName(gis, AttributeTextBox.Text)
        Dim intIDIndex2 As Integer = RoutingHelpers.FindOverlayIndexByName(gis, OverlayTextBox.Text)

        ' Uses the same overlay checks as OK, because FormLineAttributes needs both indices.
        If intIDIndex1 = -1 Or intIDIndex2 = -1 Then
            gis.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480908067))
            Exit Sub
        End If

        ' The two ID lists are passed as references, so any changes FormLineAttributes makes to
        ' them are used by the next OK through GetItemIDsForEndItem.
        Dim attributesSetsForm As New FormLineAttributes(gis, intIDIndex1, intIDIndex2, _allItemIDsForEndItem, _allItemIDsForStartItem)
        attributesSetsForm.StartPosition = FormStartPosition.CenterScreen
        attributesSetsForm.Show()
    End Sub
End Class
