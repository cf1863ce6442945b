' Windows Forms dialogue that builds isochrone areas around each selected point on the map desktop
' and places them in a new overlay. Load restores the controls from profile strings and lists the
' selection. The Leave handlers and CheckDialogue parse the text boxes into the shared fields
' isochroneValues, maxDistance, distanceStep and bufferDistance, and OkButton_Click reads them
' only after CheckDialogue(True) has refreshed them. For each origin and interval the OK handler
' creates a route and may buffer, dissolve and overlap it through CreateOverlap,
' RemoveGradientShadeFromTftFile and CreateHalo. It tags each result through SetAttributeValue,
' then merges neighbouring intervals and combines equal values. ImportArcsAndSetTheme then colours
' the overlay, SortNetworks splits it through MergeTheme, and the saved default overlay is put
' back before the dialogue closes.
Imports Talbenor.SIS.GisLink.Library
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Newtonsoft.Json

''' <summary>
''' Every map read and write goes through sisDesktop and named desktop lists such as
''' gslSelectionList, which Load fills and Closing clears. The fields below carry parsed dialogue
''' values between the event handlers.
''' </summary>
Public Class FormIsochrones

    Private sisDesktop As Desktop
    ''' <summary>
    ''' Holds the accepted interval strings as typed. ParseIsochrones replaces it on every
    ''' IntervalsTextBox leave and every CheckDialogue call. OkButton_Click walks it once per origin
    ''' and again in the cleaning pass.
    ''' </summary>
    Private isochroneValues As List(Of String)
    ''' <summary>
    ''' maxDistance, distanceStep and bufferDistance hold the values as typed and are converted with
    ''' ConvertMetresToMapUnits only where they are used.
    ''' </summary>
    Private maxDistance As Double
    Private distanceStep As Double
    Private bufferDistance As Double


    Public Sub New(ByVal Sis As Desktop)
        InitializeComponent()

        Me.sisDesktop = Sis

    End Sub

    ''' <summary>
    ''' Restores every control from profile strings, falling back to the given defaults. It then
    ''' builds the selection list and the impedance choices, and enables OK only if the restored
    ''' text already parses.
    ''' </summary>
    Private Sub FormIsochrones_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        RoutingHelpers.InitialiseRoutingPanel(sisDesktop, RoutingCommand.Isochrone, Me)

        'if there are points in the dialogue then keep them
        IntervalsTextBox.Text = sisDesktop.GetProfileStr(gdProfileEntry.RoutingIsochroneValues, String.Empty)

        'restore values
        DistanceTextBox.Text = sisDesktop.GetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistance, gsDefaultIsochroneDistance)
        StepTextBox.Text = sisDesktop.GetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistanceStep, gsDefaultIsochroneStep)
        BufferTextBox.Text = sisDesktop.GetProfileStr(gdProfileEntry.RoutingBuffer, "0")

        'restore booleans
        DisplayAsRnetCheckBox.Checked = If(sisDesktop.GetProfileStr(gdProfileEntry.RoutingDisplayAsRnet, gsYes) = gsYes, True, False)

        'restore the state of the various controls linked to the dissolve options checkbox
        DissolveBoundariesCheckBox.Enabled = If(sisDesktop.GetProfileStr(gdProfileEntry.RoutingDissolveBoundaries, gsNo) = gsYes, True, False)
        DissolveAreasCheckBox.Checked = If(sisDesktop.GetProfileStr(gdProfileEntry.RoutingDissolveAreas, gsNo) = gsYes, True, False)

        ClosePolygonsCheckBox.Checked = If(sisDesktop.GetProfileStr(gdProfileEntry.RoutingClosePolygons, gsNo) = gsYes, True, False)

        'initialise commands
        sisDesktop.CreateListFromSelection(gslSelectionList)

        ' FillImpedanceCombo reads field names from gslSelectionList, so the list must be created
        ' first. RestoreMode then sets the mode index, and CheckDialogue(False) parses the
        ' restored text without messages.
        FillImpedanceCombo(ImpedanceComboBox)
        RestoreMode()
        OkButton.Enabled = CheckDialogue(False)

    End Sub

    ''' <summary>
    ''' Focus goes to the expression tree only once the form is visible, which also decides how
    ''' ExpressionTree_DrawNode colours the selected node.
    ''' </summary>
    Private Sub FormIsochrones_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ExpressionTree.Focus()

    End Sub

    ''' <summary>
    ''' Runs on every close, after OK and after Cancel alike. It releases the selection list built
    ''' in Load and turns back on the display flag that OkButton_Click switches off at the start of
    ''' its work.
    ''' </summary>
    Private Sub FormIsochrones_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        RoutingHelpers.ClearListSafely(sisDesktop, gslSelectionList)
        RoutingHelpers.SetDisplayFlag(sisDesktop, True)

    End Sub

    ''' <summary>
    ''' Both branches leave drawing to the default renderer. The first only makes sure a selected
    ''' node is blue while the tree lacks focus, matching the colour set in
    ''' ExpressionTree_BeforeSelect.
    ''' </summary>
    Private Sub ExpressionTree_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles ExpressionTree.DrawNode

        If ((e.State And TreeNodeStates.Selected) <> 0) And Not ExpressionTree.Focused Then

            ' Mono repaints a node on every ForeColor set, so it is set only when it changes.
            If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
            e.DrawDefault = True

        Else

            e.DrawDefault = True

        End If

    End Sub

    ''' <summary>
    ''' On each selection change the old node goes back to black and the new one turns blue, so at
    ''' most one node is blue.
    ''' </summary>
    Private Sub ExpressionTree_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ExpressionTree.BeforeSelect

        If Not IsNothing(ExpressionTree.SelectedNode) Then

            ExpressionTree.SelectedNode.ForeColor = Color.Black

        End If
        e.Node.ForeColor = Color.Blue

    End Sub

    ''' <summary>
    ''' Opens the desktop's overlay picker and writes the chosen overlay's name into the text box
    ''' and the cost-point profile entry.
    ''' </summary>
    Private Sub PickOverlayButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PickOverlayButton.Click

        Try

            ' FindOverlayIndexByName gives -1 when the typed name matches no overlay. Only a found
            ' index produces the filtered argument below; otherwise gsDefaultNoIndex is passed as
            ' it stands.
            Dim overlayID As Integer = RoutingHelpers.FindOverlayIndexByName(sisDesktop, PickedOverlayTextBox.Text)
            Dim name As String = gsDefaultNoIndex

            If overlayID <> -1 Then
                name = String.Format("onlyShowDatasetType('{0}')", overlayID)
            End If

            ' The picker's reply is JSON parsed into PickResponse, and its PickedOverlay becomes
            ' the overlay number whose name is read back. Any failure here, such as a reply that
            ' does not parse, goes to the empty Catch and leaves the text box and profile
            ' unchanged.
            Dim pickedOverlay As Integer = Convert.ToInt32(JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(sisDesktop.ShowUI(TabGuid, name)).PickedOverlay)

            PickedOverlayTextBox.Text = sisDesktop.GetStr(5, pickedOverlay, gslName)
            sisDesktop.SetProfileStr(gdProfileEntry.RoutingCostPointDataset, Me.PickedOverlayTextBox.Text)

        Catch
            ' do nothing if nothing is picked from the UI

        End Try

    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds the isochrones for every selected origin in a fixed order. It chooses the expression,
    ''' validates the dialogue, saves the profile, creates one route per origin and interval, and
    ''' may buffer and dissolve each one. It then merges neighbouring intervals, combines equal
    ''' values, themes and splits the overlay, and restores the default overlay and selection. An
    ''' origin whose route raises ex2Msg is listed at the end and keeps the dialogue open; any other
    ''' route error returns at once.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click

        Dim engine As String = String.Empty
        Dim expressionName As String = String.Empty
        Dim expression As String = String.Empty
        Dim units As String = String.Empty
        Dim spatialFilter As String = String.Empty

        ' A false result means no routing expression is selected. The spatial filter is validated
        ' only for the Sis engine; for other engines spatialFilter stays empty when it reaches
        ' CreateIsoRoute.
        If RoutingExpressions.GetSelectedRoutingExpression(OptionsTabs, engine, expressionName, expression, units) Then

            If engine = RoutingExpressionSource.Sis AndAlso Not RoutingHelpers.ValidateSpatialFilter(sisDesktop, SpatialFilterComboBox, spatialFilter) Then
                Return
            End If

        Else

            sisDesktop.ShowUI(gsErrorTitle, gsErrorNoRoutingPoint)
            Return

        End If

        ' CheckDialogue(True) re-parses every text box here, so the shared fields match the text
        ' as it is now even if a Leave event never fired. The first failing box shows its message
        ' and nothing is created.
        If CheckDialogue(True) Then

            ' update profile entries using the current values in the dialogue
            UpdateProfileNames(engine, expressionName)

            Dim routes As List(Of String) = New List(Of String)()
            Dim num_sel As Integer = sisDesktop.GetNumSel()
            Dim text As String = CStr(ImpedanceComboBox.SelectedItem)

            Dim close_polys As Boolean = Me.ClosePolygonsCheckBox.Checked
            Dim removeBoundaries As Boolean = Me.DissolveBoundariesCheckBox.Checked
            ' skipBuffer picks the unbuffered branch in the interval loop: a maximum distance
            ' below 0.001, such as 0, keeps each route as it is. buildOverlap chooses
            ' CreateOverlap over the merge-boundaries command when areas are dissolved; a step of
            ' 0.1 or less counts as no step.
            Dim skipBuffer As Boolean = maxDistance < 0.001
            Dim buildOverlap As Boolean = distanceStep > 0.1
            ' The buffer distance, in map units, becomes the impedance passed to CreateIsoRoute.
            ' With NegateCheckBox on and the Sis engine its sign flips, so a buffer that converts
            ' to 20 units is passed as -20.
            Dim impedance As Double = RoutingHelpers.ConvertMetresToMapUnits(sisDesktop, bufferDistance)

            If Me.NegateCheckBox.Checked And engine = RoutingExpressionSource.Sis Then
                impedance = -impedance
            End If

            ' The current default overlay is saved so that both the error return and the normal
            ' end can restore it after new overlays have been made default.
            Dim savedDrawListGroup As Integer = sisDesktop.GetInt(4, 0, gslDefaultOverlay)
            RoutingHelpers.SetDisplayFlag(sisDesktop, False)

            Dim stepCount As Integer = 0

            Dim progress As FormProgress = New FormProgress()
            progress.StartPosition = FormStartPosition.Manual
            ' Centres the progress form on the dialogue. For a dialogue at X 100 and 600 wide and
            ' a progress form 300 wide, X is 100 + 300 - 150 = 250; Y is worked out the same way.
            progress.Location = New Point(CInt(Me.Location.X + Me.Width / 2 - progress.Width / 2), CInt(Me.Location.Y + Me.Height / 2 - progress.Height / 2))
            progress.Show()

            ' One progress step per origin and interval, plus one pass over the intervals for the
            ' cleaning loop when polygons are closed. Three origins and four intervals give 12, or
            ' 16 with ClosePolygonsCheckBox. The bar advances once per buffered interval and once
            ' per interval in the cleaning loop.
            stepCount = num_sel * isochroneValues.Count
            If Me.ClosePolygonsCheckBox.Checked Then
                stepCount = (num_sel + 1) * isochroneValues.Count
            End If

            progress.ProgressBar.Minimum = 0
            progress.ProgressBar.Maximum = stepCount
            progress.ProgressBar.Value = 0
            progress.MessageTextBox.Text = "Finding Isochrones..."

            ' Lets the progress form paint before the long loop starts. The later DoEvents calls
            ' also let its Cancel button set CancelClicked, which each loop checks.
            System.Windows.Forms.Application.DoEvents()

            ' pattern names the attribute that each origin's label is read from and written to.
            ' Choosing a field in the impedance combo replaces the default gslIsochroneName, which
            ' SetAttributeValue and SortNetworks map to gslLabelText.
            Dim pattern As String = gslIsochroneName

            If text <> gslNoIndex Then pattern = text

            RoutingHelpers.ClearListSafely(sisDesktop, gslIsochroneList)

            ' The isochrone overlay is created at the index equal to the current overlay count and
            ' made default, so items created below land in it. index stays fixed for drawing,
            ' theming and sorting.
            Dim index As Short = CShort(sisDesktop.GetInt(4, 0, gslOverlayCount))

            sisDesktop.CreateInternalOverlay(gsIsochronesTitle, index)

            sisDesktop.SetInt(4, 0, gslDefaultOverlay, index)
            Dim i, num_routes As Integer

            ' One pass per selected origin. gslMergeList is cleared first because it collects only
            ' this origin's intervals for the pairwise merge.
            For i = 0 To num_sel - 1

                RoutingHelpers.ClearListSafely(sisDesktop, gslMergeList)

                If progress.CancelClicked Then Exit For

                Dim x0, y0, x, angle As Double

                x0 = 0.0
                y0 = 0.0
                angle = 0.0

                ' With great-circle routing the origin is taken as longitude and latitude and the
                ' angle stays 0. Otherwise projected X and Y are read together with the item's
                ' angle.
                If RoutingHelpers.UseGreatCircle Then

                    x0 = sisDesktop.GetListItemFlt(gslSelectionList, i, gslLongitude)
                    y0 = sisDesktop.GetListItemFlt(gslSelectionList, i, gslLatitude)

                Else

                    x0 = sisDesktop.GetListItemFlt(gslSelectionList, i, gslXCoordinate)
                    y0 = sisDesktop.GetListItemFlt(gslSelectionList, i, gslYCoordinate)
                    angle = sisDesktop.GetListItemFlt(gslSelectionList, i, gslAngle)

                End If

                ' The label value for this origin, read from its pattern attribute. It names the
                ' origin in the failure list and is written to every isochrone of the origin.
                Dim baseTftName As String = GetAttributeValue(pattern, i)

                ' num_routes counts down from the interval count and is written as gslIndex, so
                ' with three intervals the first gets 3, then 2, then 1.
                num_routes = isochroneValues.Count

                RoutingHelpers.ClearListSafely(sisDesktop, gslFindIsochrones)

                ' saveLinks is true only for the first interval of each origin. With closed
                ' polygons and dissolved boundaries, only that first area goes straight to
                ' gslIsochroneList; the others arrive later as merged pairs.
                Dim saveLinks As Boolean = True

                For Each x_str As String In isochroneValues

                    If progress.CancelClicked Then

                        Exit For

                    End If

                    x = 0.0

                    ' An interval matching gsTimeFormatPattern is split by gsFloatPattern into
                    ' hours and minutes and turned into hours, so 1 hour and 30 minutes gives 1 +
                    ' 30/60 = 1.5. Anything else is parsed as a plain number.
                    If Not Regex.IsMatch(x_str, gsTimeFormatPattern) Then

                        x = Double.Parse(x_str)

                    Else

                        Dim match As Match = Regex.Match(x_str, gsFloatPattern)

                        x = CDbl(match.Groups(gslHours).Value) + CDbl(match.Groups(gslMinutes).Value) / 60

                    End If

                    Try

                        sisDesktop.CreateIsoRoute(x0, y0, angle, impedance, x, expression, gsIsochrones, spatialFilter)

                    Catch ex As Exception

                        ' A failure whose message equals ex2Msg abandons only this origin: its
                        ' label is recorded, its remaining intervals are skipped and the next
                        ' origin runs. Any other failure removes the gsBufferList items, restores
                        ' the default overlay, closes the progress form, reports the message on
                        ' one line and leaves the dialogue open.
                        If ex.Message = ex2Msg Then

                            routes.Add(baseTftName)
                            Exit For

                        End If

                        RoutingHelpers.DeleteSafely(sisDesktop, gsBufferList)
                        sisDesktop.SetInt(4, 0, gslDefaultOverlay, savedDrawListGroup)
                        progress.Close()
                        sisDesktop.ShowUI(gsErrorTitle, String.Format(gsErrorMessage, gsIsochrone, ex.Message.Replace(csCrLf, csSpace)))
                        Return

                    End Try

                    ' The attribute written depends on the source. A plain number goes in for
                    ' overlays or when there is no expression name, cost for routing coordinates, and
                    ' distance otherwise. SetAttributeValue reports its own errors, so the loop
                    ' carries on.
                    If skipBuffer Then

                        ' In the unbuffered branch the route item itself receives the attributes,
                        ' is committed by UpdateItem and is added to gslFindIsochrones.
                        ' gsRouteList is only emptied, so the route is kept.
                        SetAttributeValue(pattern, baseTftName)

                        If expressionName = gslEmptyString Or engine = RoutingExpressionSource.Osrm Then

                            SetAttributeValue(gsIsochronesNumber, x_str)

                        ElseIf RoutingHelpers.IsRoutingCoordinate(expression) Then

                            SetAttributeValue(gsIsochronesCost, x_str)

                        Else

                            SetAttributeValue(gsIsochronesDistance, x_str)

                        End If

                        SetAttributeValue(gsIsochroneValue, x_str)
                        SetAttributeValue(gslIsochroneState, gslStateCreated)
                        SetAttributeValue(gslXOrigin, CStr(x0))
                        SetAttributeValue(gslYOrigin, CStr(y0))
                        SetAttributeValue(gslIndex, CStr(num_routes))

                        sisDesktop.UpdateItem()
                        sisDesktop.AddToList(gslFindIsochrones)
                        sisDesktop.EmptyList(gsRouteList)

                    Else

                        ' The route goes into both lists. gsRouteList is buffered and deleted after
                        ' this interval. gsBufferList is deleted after all intervals of the origin.
                        sisDesktop.AddToList(gsRouteList)

                        sisDesktop.AddToList(gsBufferList)
                        Try
                            ' The route list is buffered out to maxDistance in rings of
                            ' distanceStep, both in map units. The attributes that follow go to
                            ' the item current after the buffer call and are committed by
                            ' UpdateItem.
                            sisDesktop.CreateBufferFromItems(gsRouteList, RoutingHelpers.ConvertMetresToMapUnits(sisDesktop, maxDistance), RoutingHelpers.ConvertMetresToMapUnits(sisDesktop, distanceStep))

                            SetAttributeValue(pattern, baseTftName)
                            If expressionName = gslEmptyString Or engine = RoutingExpressionSource.Osrm Then

                                SetAttributeValue(gsIsochronesNumber, x_str)

                            ElseIf RoutingHelpers.IsRoutingCoordinate(expression) Then

                                SetAttributeValue(gsIsochronesCost, x_str)

                            Else

                                SetAttributeValue(gsIsochronesDistance, x_str)

                            End If

                            SetAttributeValue(gsIsochroneValue, x_str)
                            SetAttributeValue(gslIsochroneState, gslStateCreated)
                            SetAttributeValue(gslXOrigin, CStr(x0))
                            SetAttributeValue(gslYOrigin, CStr(y0))
                            SetAttributeValue(gslIndex, CStr(num_routes))

                            sisDesktop.UpdateItem()
                            ' With dissolved areas the current item is selected first. A step of
                            ' 0.1 or less runs the merge-boundaries command on it; a larger step
                            ' builds the overlap outline through CreateOverlap and, when
                            ' boundaries are removed, a halo through CreateHalo.
                            If Me.DissolveAreasCheckBox.Checked Then

                                sisDesktop.SelectItem()
                                If Not buildOverlap Then

                                    sisDesktop.DoCommand(gslMergeBoundariesCommand)

                                Else

                                    CreateOverlap()

                                    If removeBoundaries Then
                                        CreateHalo()
                                    End If

                                End If
                            End If

                            sisDesktop.AddToList(gslFindIsochrones)

                            ' With closed polygons and boundaries kept, every interval goes into
                            ' gslIsochroneList. With boundaries removed, only the first interval
                            ' goes there, and every interval joins gslMergeList in order for the
                            ' pairwise merge after the loop.
                            If close_polys And Not removeBoundaries Then
                                sisDesktop.AddToList(gslIsochroneList)
                            End If

                            If close_polys And removeBoundaries And saveLinks Then
                                sisDesktop.AddToList(gslIsochroneList)
                            End If

                            If removeBoundaries Then
                                sisDesktop.AddToList(gslMergeList)
                            End If

                            progress.ProgressBar.Value = progress.ProgressBar.Value + 1

                            System.Windows.Forms.Application.DoEvents()

                        Catch ex As Exception
                            ' A buffer or attribute step that throws is reported, and the loop
                            ' goes on with the next interval.
                            sisDesktop.ShowUI(gsErrorTitle, String.Format(gsBufferErrorMessage, gsErrorSettingProperty, ex.Message.Replace(csCrLf, csSpace)))

                        End Try
                        ' Unlike EmptyList in the unbuffered branch, Delete removes the route
                        ' itself, whether or not its buffer was built.
                        sisDesktop.Delete(gsRouteList)

                    End If

                    num_routes = num_routes - 1

                    Try

                        ' Redraws the items found so far with the pen and brush of the isochrone
                        ' overlay. A drawing failure is ignored and does not stop the build.
                        sisDesktop.DrawList(0, gslFindIsochrones, sisDesktop.GetStr(5, index, gsPen), sisDesktop.GetStr(5, index, gsBrush), String.Empty, String.Empty)

                    Catch

                    End Try

                    System.Windows.Forms.Application.DoEvents()

                    saveLinks = False

                Next

                ' After all intervals of this origin, the routes collected in gsBufferList are
                ' deleted and the found list is cleared for the next origin.
                RoutingHelpers.DeleteSafely(sisDesktop, gsBufferList)
                RoutingHelpers.ClearListSafely(sisDesktop, gslFindIsochrones)

                If progress.CancelClicked Then

                    Exit For

                End If

                ' Pairwise merge of neighbouring intervals: for each j from 1, items j-1 and j go
                ' into gslISmerged2 and CreateBoolean builds one result, which is marked merged.
                ' Three intervals A, B and C give the pairs A,B and B,C. A pair that throws has
                ' its index j recorded in failedPairs, so its source item survives the deletion
                ' below.
                If removeBoundaries Then

                    Dim failedPairs As List(Of Integer) = New List(Of Integer)()
                    For j As Integer = 1 To sisDesktop.GetListSize(gslMergeList) - 1

                        If progress.CancelClicked Then

                            Exit For

                        End If

                        sisDesktop.OpenList(gslMergeList, j - 1)
                        sisDesktop.AddToList(gslISmerged2)
                        sisDesktop.OpenList(gslMergeList, j)
                        sisDesktop.AddToList(gslISmerged2)

                        Try
                            sisDesktop.CreateBoolean(gslISmerged2, 4)
                            SetAttributeValue(gslIsochroneState, gslStateMerged)
                            sisDesktop.UpdateItem()

                            If close_polys Then

                                sisDesktop.AddToList(gslIsochroneList)

                            End If

                        Catch
                            'keep the source item of this pair
                            failedPairs.Add(j)
                        End Try
                        ' gslISmerged2 is emptied after every pair, successful or not, so each
                        ' boolean sees exactly two items.
                        sisDesktop.EmptyList(gslISmerged2)

                    Next

                    ' Every item except the first and any whose pair failed is then gathered and
                    ' deleted. This leaves the first area, those items and the pair results.
                    For k As Integer = 1 To sisDesktop.GetListSize(gslMergeList) - 1

                        ' With three intervals and pair 2 failed, only item 1 is gathered; items 0
                        ' and 2 stay.
                        If Not failedPairs.Contains(k) Then
                            sisDesktop.OpenList(gslMergeList, k)
                            sisDesktop.AddToList(gslISmerged1)
                        End If

                    Next

                    ' The merge list is emptied before the gathered items are deleted, so the next
                    ' origin starts with a fresh list.
                    sisDesktop.EmptyList(gslMergeList)
                    sisDesktop.Delete(gslISmerged1)

                End If

            Next

            'do a final loop though the layer list to delete any routes with 
            'boundary attributes that DONT match the isochrone text

            If close_polys And Not skipBuffer Then

                ' The cleaning pass runs only when areas were both closed and buffered, and it
                ' advances the progress bar through the extra steps counted at the start.
                progress.MessageTextBox.Text = gslCleaningIsochro

                System.Windows.Forms.Application.DoEvents()

                For j As Integer = 0 To isochroneValues.Count - 1

                    If progress.CancelClicked Then

                        Exit For

                    End If

                    ' For each interval value, the isochrone list is filtered on that value
                    ' formatted into gslISbasename. Two or more matches are combined by
                    ' CreateBoolean into one item; a single match is left as it is.
                    sisDesktop.CreatePropertyFilter(gslValueFilter, String.Format(gslISbasename, isochroneValues.Item(j)))
                    sisDesktop.ScanList(gslSearchList, gslIsochroneList, gslValueFilter, String.Empty)

                    If sisDesktop.GetListSize(gslSearchList) > 1 Then

                        Try

                            sisDesktop.CreateBoolean(gslSearchList, 1)
                            ' For the default pattern the label attribute is removed as
                            ' gslLabelText, the name under which SetAttributeValue wrote
                            ' gslIsochroneName. A chosen field is removed under its own name, and
                            ' the item is then marked combined.
                            If pattern = gslIsochroneName Then
                                sisDesktop.RemoveAtt(gslLabelText)
                            Else
                                sisDesktop.RemoveAtt(pattern)
                            End If
                            SetAttributeValue(gslIsochroneState, gslStateCombined)
                            sisDesktop.UpdateItem()

                        Catch
                            'do nothing right now
                        End Try

                    End If
                    progress.ProgressBar.Value = progress.ProgressBar.Value + 1
                    progress.ProgressBar.Invalidate()
                    System.Windows.Forms.Application.DoEvents()

                Next

                sisDesktop.EmptyList(gslSearchList)

            End If

            If DisplayAsRnetCheckBox.Checked = True Then

                ' Theming uses the interval strings and the same expression choice as the
                ' attribute writes above, so the theme attribute matches the one the areas carry.
                ImportArcsAndSetTheme(index, isochroneValues, expressionName, engine, expression)

            End If

            ' by now all networks have been loaded into the overlay index.  Scan for 
            ' overlay, and if it exists, then obtain subset using pattern.

            If (sisDesktop.ScanOverlay(gslLoadedTheme, index, String.Empty, String.Empty) = 0) Then

                sisDesktop.RemoveOverlay(index)

            Else

                sisDesktop.EmptyList(gslLoadedTheme)

                SortNetworks(index, pattern, isochroneValues)

            End If

            ' The saved default overlay is restored only after SortNetworks, whose MergeTheme
            ' calls make each new overlay default in turn. The original selection is then
            ' reselected from gslSelectionList.
            sisDesktop.SetInt(4, 0, gslDefaultOverlay, savedDrawListGroup)

            sisDesktop.DeselectAll()
            sisDesktop.SelectList(gslSelectionList)


            Me.Cursor = System.Windows.Forms.Cursors.Default
            progress.Close()
            progress = Nothing

            RoutingHelpers.SetDisplayFlag(sisDesktop, True)

            sisDesktop.Redraw(1)

            ' Origins abandoned after an ex2Msg failure are listed, each quoted with gpsQuote,
            ' under a singular or plural heading. The dialogue then stays open; otherwise it
            ' closes.
            If routes.Count > 0 Then

                Dim sb As StringBuilder = New StringBuilder()
                If routes.Count = 1 Then
                    sb.Append(gsErrorNoIsochrones)
                Else
                    sb.Append(gsErrorNoIsochronesPlural)
                End If
                For Each failed As String In routes
                    sb.AppendFormat(gpsQuote, gsIsochrone, failed)
                Next
                sisDesktop.ShowUI(gsErrorTitle, String.Format(gsIsochronesListError, sb.ToString()))

            Else

                'all isochrones have been drawn now close dialog.
                Me.Close()

            End If

        End If

    End Sub


    ''' <summary>
    ''' Maps the stored mode string to a combo index, the inverse of
    ''' ModeComboBox_SelectedIndexChanged. An unknown or missing string falls back to index 0.
    ''' Setting the index raises SelectedIndexChanged whenever the index changes, which writes the
    ''' matching mode back to the profile.
    ''' </summary>
    Private Sub RestoreMode()

        Dim profile As String = sisDesktop.GetProfileStr(gdProfileEntry.RoutingMode, gsModeDistance)
        Select Case profile

            Case gsModeDistance
                ModeComboBox.SelectedIndex = 0

            Case gsModeTime
                ModeComboBox.SelectedIndex = 1

            Case gsModeTimeCost
                ModeComboBox.SelectedIndex = 2

            Case gsModeProfile
                ModeComboBox.SelectedIndex = 3

            Case Else
                ModeComboBox.SelectedIndex = 0

        End Select

    End Sub

    ''' <summary>
    ''' Builds the impedance choices from the field names of every item in gslSelectionList. Names
    ''' are split on single spaces, blanks and duplicates are dropped, and the rest are sorted and
    ''' listed after gslNoIndex. Items with field lists 'b a' and 'c b' give gslNoIndex, a, b, c.
    ''' </summary>
    Private Sub FillImpedanceCombo(ByVal combo As ComboBox)

        combo.Items.Clear()

        Dim impedances As List(Of String) = New List(Of String)()
        Dim listIndex, i As Integer
        Dim temp As String

        Dim fieldNames() As String

        For listIndex = 0 To sisDesktop.GetListSize(gslSelectionList) - 1

            sisDesktop.OpenList(gslSelectionList, listIndex)

            fieldNames = sisDesktop.GetStr(0, 0, gslFieldNames).Split(" "c)

            For i = 0 To fieldNames.Length - 1

                temp = fieldNames(i)

                If Not String.IsNullOrWhiteSpace(temp) AndAlso impedances.Contains(temp) = False Then

                    impedances.Add(temp)

                End If
            Next
        Next

        impedances.Sort()
        combo.Items.Add(gslNoIndex)
        For Each x As String In impedances
            combo.Items.Add(x)
        Next

        ' UpdateProfileNames saves an empty string for the gslNoIndex entry, so an empty profile
        ' value maps back to it here. A saved name that is no longer offered makes FindStringExact
        ' return -1, which leaves nothing selected.
        Dim savedUnit As String = sisDesktop.GetProfileStr(gdProfileEntry.RoutingImpedance, gslNoIndex)
        If String.IsNullOrEmpty(savedUnit) Then savedUnit = gslNoIndex
        combo.SelectedIndex = combo.FindStringExact(savedUnit)

    End Sub

    ''' <summary>
    ''' A valid maximum also resets the step to a fifth of itself, so 1000 gives a step of 200,
    ''' shown with gsDistanceFormat; both values go to the profile. Invalid text only shows a
    ''' message.
    ''' </summary>
    Private Sub DistanceTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles DistanceTextBox.Leave

        If RoutingHelpers.TryParseNonNegativeDouble(DistanceTextBox.Text, True, maxDistance) Then

            distanceStep = maxDistance / 5
            Me.StepTextBox.Text = String.Format(gsDistanceFormat, distanceStep)
            sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistanceStep, distanceStep.ToString())
            sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistance, maxDistance.ToString())

        Else

            sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidIsochroneMaximum)

        End If
    End Sub

    Private Sub StepTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles StepTextBox.Leave

        If RoutingHelpers.TryParseNonNegativeDouble(StepTextBox.Text, True, distanceStep) = True Then

            sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistanceStep, distanceStep.ToString())

        Else

            sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidIsochroneIncrements)

        End If
    End Sub

    ''' <summary>
    ''' Parses the intervals to refresh isochroneValues. An empty result is reported ahead of
    ''' invalid entries, and the text is saved to the profile only when both checks pass.
    ''' </summary>
    Private Sub IntervalsTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles IntervalsTextBox.Leave

        Dim invalid As Boolean

        isochroneValues = ParseIsochrones(IntervalsTextBox.Text, invalid)

        If isochroneValues.Count = 0 Then
            sisDesktop.ShowUI(gsErrorTitle, gsErrorNoPosConstraintFound)
            Exit Sub

        ElseIf invalid Then
            sisDesktop.ShowUI(gsErrorTitle, gsInvalidPositiveConstraint)
            Exit Sub

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneValues, IntervalsTextBox.Text)

    End Sub


    Private Sub BufferTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles BufferTextBox.Leave

        If RoutingHelpers.TryParseNonNegativeDouble(BufferTextBox.Text, True, bufferDistance) Then
            sisDesktop.SetProfileStr(gdProfileEntry.RoutingBuffer, BufferTextBox.Text)
        Else
            sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidBuffer)
        End If
    End Sub

    Private Sub DisplayAsRnetCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles DisplayAsRnetCheckBox.CheckedChanged

        Dim restore As String = gsNo
        If Me.DisplayAsRnetCheckBox.Checked Then
            restore = gsYes
        End If
        sisDesktop.SetProfileStr(gdProfileEntry.RoutingDisplayAsRnet, restore)

    End Sub

    ''' <summary>
    ''' Turning dissolve on clamps the step against the maximum: below 50 the step becomes the
    ''' maximum, and from 50 up it is raised to at least 50. Maximum 30 with step 10 gives 30,
    ''' maximum 500 with step 20 gives 50, and maximum 500 with step 100 stays 100. Only the text
    ''' box and profile change; distanceStep is refreshed when CheckDialogue runs at OK. Turning it
    ''' off disables and clears DissolveBoundariesCheckBox.
    ''' </summary>
    Private Sub DissolveAreasCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DissolveAreasCheckBox.CheckedChanged

        If Me.DissolveAreasCheckBox.Checked Then

            Try
                ' CDbl throws on unreadable text, and the Catch turns that into the
                ' maximum-distance message.
                Dim maximum As Double = CDbl(Me.DistanceTextBox.Text)
                Dim stepDist As Double = CDbl(Me.StepTextBox.Text)

                If maximum < 50 Then
                    stepDist = maximum
                End If

                If (maximum >= 50 And stepDist < 50) Then
                    stepDist = 50
                End If

                Me.StepTextBox.Text = String.Format(gsDistanceFormat, stepDist)
                sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistanceStep, CStr(stepDist))
                sisDesktop.SetProfileStr(gdProfileEntry.RoutingIsochroneIntervalDistance, CStr(maximum))

            Catch

                ' Unreadable text leaves DissolveBoundariesCheckBox as it was.
                sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidIsochroneMaximum)
                Exit Sub

            End Try
            Me.DissolveBoundariesCheckBox.Enabled = True

        Else

            Me.DissolveBoundariesCheckBox.Enabled = False
            Me.DissolveBoundariesCheckBox.Checked = False

        End If

    End Sub

    ''' <summary>
    ''' Checks the boxes in a fixed order and stops at the first failure: intervals empty, intervals
    ''' invalid, maximum, step, then buffer. isochroneValues is replaced on every call, even when
    ''' the result is false. Load calls it with showMessage False only to decide whether OK is
    ''' enabled.
    ''' </summary>
    Private Function CheckDialogue(ByVal showMessage As Boolean) As Boolean
        Dim invalid As Boolean

        isochroneValues = ParseIsochrones(IntervalsTextBox.Text, invalid)

        If isochroneValues.Count = 0 Then
            If showMessage Then
                sisDesktop.ShowUI(gsErrorTitle, gsErrorNoPosConstraintFound)
            End If
            Return False

        ElseIf invalid Then
            If showMessage Then
                sisDesktop.ShowUI(gsErrorTitle, gsInvalidPositiveConstraint)
            End If
            Return False

        ElseIf Not RoutingHelpers.TryParseNonNegativeDouble(DistanceTextBox.Text, True, maxDistance) Then
            If showMessage Then
                sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidIsochroneMaximum)
            End If
            Return False

        ElseIf Not RoutingHelpers.TryParseNonNegativeDouble(StepTextBox.Text, True, distanceStep) Then
            If showMessage Then
                sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidIsochroneIncrements)
            End If
            Return False

        ElseIf Not RoutingHelpers.TryParseNonNegativeDouble(BufferTextBox.Text, True, bufferDistance) Then
            If showMessage Then
                sisDesktop.ShowUI(gsErrorTitle, gsErrorInvalidBuffer)
            End If
            Return False

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the accepted entries as typed, in order, with duplicates kept. invalid is set when any
    ''' entry is zero, negative or unreadable. Those entries are dropped and the rest are still
    ''' returned.
    ''' </summary>
    Private Function ParseIsochrones(ByVal text As String, ByRef invalid As Boolean) As List(Of String)

        Dim intervals As List(Of String) = New List(Of String)()
        Dim constraints() As String
        Dim is_match As Match

        invalid = False

        If String.IsNullOrWhiteSpace(text) Then

            Return intervals

        End If

        ' Entries are split on single spaces, so two spaces in a row yield an empty entry that
        ' fails the number test and is judged by gsFloatPattern.
        constraints = text.Split(" "c)

        For Each i As String In constraints

            Dim val1 As Double = -1
            ' A plain number above zero is kept as the typed string, not as the number; 0 or -3
            ' only sets invalid.
            If Double.TryParse(i, val1) Then

                If val1 > 0 Then

                    intervals.Add(i)

                Else

                    invalid = True

                End If

            Else

                ' Text that is not a plain number is tried as hours and minutes. 0 hours and 45
                ' minutes gives 0.75 and is kept, while a zero total or no match sets invalid.
                is_match = Regex.Match(i, gsFloatPattern)

                If is_match.Success = True Then

                    val1 = CDbl(is_match.Groups(gslHours).Value) + CDbl(is_match.Groups(gslMinutes).Value) / 60

                    If val1 > 0 Then
                        intervals.Add(i)
                    Else
                        invalid = True
                    End If

                Else

                    invalid = True

                End If

            End If
        Next

        Return intervals

    End Function

    ''' <summary>
    ''' The last character of the attribute name picks the typed getter for the origin at index in
    ''' gslSelectionList, with index narrowed to Integer. A name ending in none of the three
    ''' indicators returns an empty string.
    ''' </summary>
    Private Function GetAttributeValue(ByVal value As String, ByVal index As Long) As String

        Dim txt As String = String.Empty

        Dim secimp As String = Strings.Right(value, 1)

        Select Case secimp

            Case gslIntIndicator
                txt = CStr(sisDesktop.GetListItemInt(gslSelectionList, CInt(index), value))

            Case gslFloatIndicator
                txt = CStr(sisDesktop.GetListItemFlt(gslSelectionList, CInt(index), value))

            Case gslStringIndicator
                txt = sisDesktop.GetListItemStr(gslSelectionList, CInt(index), value)

        End Select

        Return txt

    End Function

    ''' <summary>
    ''' Writes to the current item, choosing the setter by the name's last character, and stores
    ''' gslIsochroneName as gslLabelText. A float attribute given a time value is stored in hours,
    ''' so 2 hours 15 minutes gives 2.25, and integers pass through CLng and then CInt. A name with
    ''' no known indicator writes nothing.
    ''' </summary>
    Private Sub SetAttributeValue(ByVal attName As String, ByVal attValue As String)
        If attName = gslIsochroneName Then

            attName = gslLabelText
        End If
        Try

            Dim flag As String = attName.Substring(attName.Length - 1)
            Select Case flag
                Case gslIntIndicator
                    sisDesktop.SetInt(0, 0, attName, CInt(CLng(attValue)))
                Case gslFloatIndicator
                    If Regex.IsMatch(attValue, gsTimeFormatPattern) = False Then

                        sisDesktop.SetFlt(0, 0, attName, CDbl(attValue))
                    Else

                        Dim match As Match = Regex.Match(attValue, gsFloatPattern)

                        sisDesktop.SetFlt(0, 0, attName, CDbl(match.Groups(gslHours).Value) + CDbl(match.Groups(gslMinutes).Value) / 60)

                    End If
                Case gslStringIndicator
                    sisDesktop.SetStr(0, 0, attName, attValue)
                Case gslPropertyIndicator
                    sisDesktop.SetProperty(0, 0, attName, attValue)
            End Select
        Catch ex As Exception
            sisDesktop.ShowUI(gsErrorTitle, String.Format(gsAttributeErrorMessage, gsErrorSettingProperty, ex.Message.Replace(csCrLf, csSpace)))

        End Try
    End Sub


    ''' <summary>
    ''' Builds the overlap outline of the current item. The item is copied into a temporary overlay
    ''' created at the overlay count, exported to a file in the local application data folder, and
    ''' the original is deleted through gsGroupList. The file is then reshaped by
    ''' RemoveGradientShadeFromTftFile and the gsOverlapTft result imported back. The imported items
    ''' lose three attributes and the thematic value and take the source item's interval index.
    ''' </summary>
    Private Sub CreateOverlap()
        Dim index As Integer = sisDesktop.GetInt(4, 0, gslDefaultOverlay)

        Dim folder As String = Loader.AppDataLocalFolder
        ' The interval index is read before the current item is copied and deleted, because the
        ' imported items must carry it.
        Dim intervalIndex As Integer = sisDesktop.GetInt(0, 0, gslIndex)

        sisDesktop.AddToList(gsLayerList)
        sisDesktop.AddToList(gsGroupList)
        ' do overlap sweep on this overlay

        Dim holdIndex As Integer = sisDesktop.GetInt(4, 0, gslOverlayCount)
        sisDesktop.CreateInternalOverlay(gslLoading, holdIndex)
        ' The temporary overlay is made default so CopyListItems puts the copy there rather than
        ' in the isochrone overlay.
        sisDesktop.SetInt(4, 0, gslDefaultOverlay, holdIndex)

        sisDesktop.CopyListItems(gsLayerList)

        ' save as file
        Dim filename As String = folder + gslFilename

        sisDesktop.Export(gslTFT, filename, String.Format(gslExportExtraInfo, holdIndex))

        ' The temporary overlay is removed once exported, and its index is reused for the import
        ' below.
        sisDesktop.RemoveOverlay(holdIndex)

        sisDesktop.Delete(gsGroupList)

        RemoveGradientShadeFromTftFile(filename)

        Try

            sisDesktop.ImportDataset(filename + gsOverlapTft, holdIndex)
            sisDesktop.SetInt(5, holdIndex, gslPen, 3)


            If sisDesktop.ScanOverlay(gslOverlap, holdIndex, String.Empty, String.Empty) > 0 Then
                sisDesktop.RemoveListAtt(gslOverlap, gslNextOverlapId)
                sisDesktop.RemoveListAtt(gslOverlap, gslOldTheme)
                sisDesktop.RemoveListAtt(gslOverlap, gslInfo)

                sisDesktop.SetListStr(gslOverlap, gslOverlapThematicAttributeValue, String.Empty)

                sisDesktop.SetListInt(gslOverlap, gslIndex, intervalIndex)
                ' Switching the default back before CopyListItems makes the imported items land in
                ' the overlay that was default on entry; the first of them is then selected.
                sisDesktop.SetInt(4, 0, gslDefaultOverlay, index)
                sisDesktop.CopyListItems(gslOverlap)
                sisDesktop.OpenList(gslOverlap, 0)
                sisDesktop.SelectItem()
                sisDesktop.EmptyList(gslOverlap)
            End If


            sisDesktop.RemoveOverlay(holdIndex)

        Catch
            'restore the draw-list group and drop the temporary overlay if cant draw arcs
            sisDesktop.SetInt(4, 0, gslDefaultOverlay, index)
            Try
                sisDesktop.RemoveOverlay(holdIndex)
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the exported file in place. If a node from gslXPathSquareList has a larger area
    ''' than the element found by gslISbaseelement, its coordinate text replaces the base text; then
    ''' every node matched by gslISchild is removed. With a base area of 4 and others of 9 and 6,
    ''' the base takes the text of the 9. XmlResolver is set to Nothing so loading resolves no
    ''' external resources.
    ''' </summary>
    Private Sub RemoveGradientShadeFromTftFile(ByVal tftFileName As String)
        Dim cursor As XmlDocument = New XmlDocument()
        cursor.XmlResolver = Nothing
        cursor.Load(tftFileName)

        Dim names As XmlNamespaceManager = New XmlNamespaceManager(cursor.NameTable)

        names.AddNamespace(gslNameSpaceNames_Three, gslNameSpaceNames_Four)
        names.AddNamespace(gslNameSpaceNames_Five, gslNameSpaceNames_Six)
        names.AddNamespace(gslNameSpaceNames_Seven, gslNameSpaceNames_Eight)


        Dim baseElement As XmlNode = cursor.SelectSingleNode(gslISbaseelement, names)
        Dim largestArea As Double = getSumSquare(baseElement.InnerText)
        Dim isBaseLargest As Boolean = True
        Dim largestText As String = String.Empty

        Dim square_list As XmlNodeList = cursor.SelectNodes(gslXPathSquareList, names)

        For Each square As XmlNode In square_list

            Dim square_size As Double = getSumSquare(square.InnerText)

            If square_size > largestArea Then
                isBaseLargest = False
                largestText = square.InnerText
                largestArea = square_size
            End If

        Next

        Dim child_list As XmlNodeList = cursor.SelectNodes(gslISchild, names)

        For Each l As XmlNode In child_list
            l.ParentNode.RemoveChild(l)
        Next


        If isBaseLargest = False Then
            baseElement.InnerText = largestText
        End If
        cursor.Save(tftFileName)

    End Sub

    ''' <summary>
    ''' Collects the x and y groups of every gsXYpointClass match in text order and returns the area
    ''' of that point sequence from getAreaSum.
    ''' </summary>
    Private Function getSumSquare(square_pts As String) As Double

        Dim x_nums As List(Of Double) = New List(Of Double)()
        Dim y_nums As List(Of Double) = New List(Of Double)()
        Dim r = New Regex(gsXYpointClass)

        Dim matches As MatchCollection = r.Matches(square_pts)

        For Each m As Match In matches

            Dim x_ratio As Double = CDbl(m.Groups(gslX).Value)
            Dim y_ratio As Double = CDbl(m.Groups(gslY).Value)

            x_nums.Add(x_ratio)
            y_nums.Add(y_ratio)

        Next

        Return getAreaSum(x_nums, y_nums)

    End Function

    ''' <summary>
    ''' Shoelace sum over consecutive points, with no term from the last point back to the first, so
    ''' a ring gives its true area when its first point is repeated at the end. For (0,0), (2,0),
    ''' (2,2), (0,2), (0,0) the terms are 0, 4, 4, 0, giving |8 × 0.5| = 4. The Do loop runs once
    ''' before testing, so at least two points are needed.
    ''' </summary>
    Private Function getAreaSum(ByVal x_nums As List(Of Double), ByVal y_nums As List(Of Double)) As Double
        Dim sum As Double = 0.0

        Dim num_points As Integer = x_nums.Count

        Dim j As Integer = 0
        Do
            sum = sum + (x_nums(j) * y_nums(j + 1) - x_nums(j + 1) * y_nums(j))
            j = j + 1
        Loop While j < num_points - 1
        Return Math.Abs(sum * 0.5)
    End Function

    ''' <summary>
    ''' Adds a halo to the current item. The item goes into gslOverlapTemp, and its attributes are
    ''' captured in IsochroneInputs before the buffer is made. The buffer has an inner distance of 0
    ''' and the step from StepTextBox in map units, and the item current after buffering joins
    ''' gslHaloList before Apply runs. Afterwards the temporary list's items are deleted and the
    ''' halo list is emptied.
    ''' </summary>
    Private Sub CreateHalo()

        sisDesktop.AddToList(gslOverlapTemp)

        Dim halo As New IsochroneInputs(sisDesktop)
        ' The step is read straight from StepTextBox with CDbl rather than from distanceStep.
        sisDesktop.CreateBufferFromItems(gslOverlapTemp, 0.0, RoutingHelpers.ConvertMetresToMapUnits(sisDesktop, CDbl(StepTextBox.Text)))
        sisDesktop.AddToList(gslHaloList)

        halo.Apply()
        sisDesktop.Delete(gslOverlapTemp)
        sisDesktop.EmptyList(gslHaloList)

    End Sub


    ''' <summary>
    ''' subroutine for loading the individual networks onto the map and
    ''' applying themes
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="items"></param>
    ''' <param name="expressionName"></param>
    ''' <param name="engine"></param>
    ''' <param name="expression"></param>
    ''' <remarks></remarks>
    Private Sub ImportArcsAndSetTheme(index As Integer, ByVal items As List(Of String), ByVal expressionName As String, ByVal engine As String, ByVal expression As String)

        Dim list_size As Integer = items.Count
        If list_size > 0 Then
            Dim i0, i1, i2 As Integer
            Dim inner_name As String = String.Empty
            Dim hlist_size As Integer
            Dim overlay_name As String = String.Empty

            ' The theme attribute follows the same three-way choice as the attribute writes in
            ' OkButton_Click. overlay_name is appended to each node key and stays empty in the
            ' distance case.
            If (expressionName = gslEmptyString Or engine = RoutingExpressionSource.Osrm) Then

                inner_name = gsIsochronesNumber
                overlay_name = gslDBImpdrawlist

            ElseIf (RoutingHelpers.IsRoutingCoordinate(expression)) Then

                inner_name = gsIsochronesCost
                overlay_name = gslDBImpDrawcost

            Else

                inner_name = gsIsochronesDistance

            End If


            If inner_name <> String.Empty Then

                ' The colour ramp keeps i0, i1 and i2 between iterations. The first entry is (190,
                ' 255, 190), the last (255, 0, 0) and the middle of an odd count (255, 255, 95).
                ' The others raise i0 only for indexes 2 to half, lower i1 from half on and lower
                ' i2 linearly from 190 towards 0, capped at 255 or floored at 0.
                i0 = 190
                i1 = 255
                i2 = 190

                sisDesktop.CreateIndividualTheme(inner_name, list_size)

                Dim m1stMatch As Match
                Dim half As Boolean = (list_size Mod 2) = 1
                hlist_size = list_size \ 2
                Dim i As Integer

                For i = 0 To list_size - 1

                    If i = 0 Then

                        i0 = 190
                        i1 = 255
                        i2 = 190

                    ElseIf i = list_size - 1 Then

                        i0 = 255
                        i1 = 0
                        i2 = 0

                    ElseIf half And i = hlist_size Then

                        i0 = 255
                        i1 = 255
                        i2 = 95

                    Else

                        ' Four intervals give half 2. Index 1 keeps i0 190 and i1 255, with i2 =
                        ' 190 - 190/3 ≈ 127. Index 2 gets i0 = 190 + 4 × 65/4 = 255, i1 = 255 -
                        ' 255/4 ≈ 191 and i2 ≈ 63.
                        If i > 1 And i <= hlist_size Then
                            i0 = CInt(190.0 + 2 * i * (65.0 / list_size))
                        End If

                        If i >= hlist_size Then
                            i1 = CInt(255.0 - (i + 1 - hlist_size) * (255.0 / list_size))
                        End If

                        i2 = CInt(190.0 - i * (190.0 / (list_size - 1)))

                        If i0 > 255 Then
                            i0 = 255
                        End If

                        If i1 < 0 Then
                            i1 = 0
                        End If

                        If i2 < 0 Then
                            i2 = 0
                        End If


                    End If

                    ' Entry i gets brush and pen strings formatted from the same three values.
                    sisDesktop.SetStr(14, i, gsBrush, String.Format(gslImpColor, i0, i1, i2))
                    sisDesktop.SetStr(14, i, gsPen, String.Format(gslImpLabelColor, i0, i1, i2))

                    ' Theme values are plain numbers, so a time interval is written in hours: 1
                    ' hour 30 minutes becomes 1.5.
                    If Regex.IsMatch(items(i), gsTimeFormatPattern) = False Then

                        sisDesktop.SetStr(14, i, gslThemeValue, items(i))

                    Else

                        m1stMatch = Regex.Match(items(i), gsFloatPattern)
                        Dim impedance1 As Double = CDbl(m1stMatch.Groups(gslHours).Value) + CDbl(m1stMatch.Groups(gslMinutes).Value) / 60
                        sisDesktop.SetStr(14, i, gslThemeValue, impedance1.ToString())

                    End If

                    ' Trim drops the trailing space when overlay_name is empty, leaving just the
                    ' interval text.
                    sisDesktop.SetStr(14, i, gslNodeKey, (items(i) & " " & overlay_name).Trim())

                Next

                ' The finished theme is stored as gwTheme, inserted at position 0 of the isochrone
                ' overlay and enabled. MergeTheme later reapplies gwTheme to each split overlay.
                sisDesktop.StoreTheme(gwTheme)
                sisDesktop.InsertOverlayTheme(index, gwTheme, 0)
                sisDesktop.EnableOverlayTheme(index, 0, -1)

                sisDesktop.SetInt(5, index, gslStatus, 3)
                sisDesktop.SetStr(5, index, gsPen, gslLabeltxt)
                sisDesktop.SetStr(5, index, gsBrush, gslLabeltxt)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Splits the isochrone overlay by mode, and mode index 0 leaves it whole. Other modes read the
    ''' distinct non-null values of the label attribute over the overlay, sorting them only for a
    ''' string attribute. Matching items are then moved into new overlays through MergeTheme and the
    ''' source overlay is removed. Mode 1 makes one overlay per value and interval, mode 2 one per
    ''' value plus one for the rest, and mode 3 one per interval; intervals run from last to first.
    ''' </summary>
    Private Sub SortNetworks(index As Integer, alternative As String, items As List(Of String))

        Dim dataset_name As String = alternative
        If (alternative = gslIsochroneName) Then
            dataset_name = gslLabelText
        End If

        Dim values As List(Of String)

        If Me.ModeComboBox.SelectedIndex <> 0 Then

            sisDesktop.OpenOverlayCursor(gslCursor, index, dataset_name, -1)
            Dim cursorValues As String = sisDesktop.GetCursorValues(gslCursor, 0, 0, gslCursorSeparator, gslCursorNull)
            sisDesktop.CloseCursor(gslCursor)

            If Not String.IsNullOrWhiteSpace(cursorValues) Then

                values = New List(Of String)()
                ' The cursor text is split on commas, and repeats and gslCursorNull entries are
                ' dropped, so B, A, B gives B, A, or A, B when sorted.
                For Each value As String In cursorValues.Split(","c)
                    If value <> gslCursorNull AndAlso Not values.Contains(value) Then
                        values.Add(value)
                    End If
                Next

                If values.Count > 0 Then

                    If dataset_name.EndsWith(gslStringIndicator) Then
                        values.Sort()
                    End If

                    Select Case Me.ModeComboBox.SelectedIndex

                        Case 1

                            Dim i As Integer
                            ' Two values and three intervals give up to six filters, and each
                            ' MergeTheme makes an overlay only when its filter matches items.
                            ' String values are quoted with gslQuoteFormat before they go into the
                            ' filter.
                            For i = items.Count - 1 To 0 Step -1

                                For Each value As String In values
                                    Dim filterValue As String = value
                                    If dataset_name.EndsWith(gslStringIndicator) Then
                                        filterValue = String.Format(gslQuoteFormat, value)
                                    End If
                                    sisDesktop.CreatePropertyFilter(gslFilterList, String.Format(gswInFocus, dataset_name, filterValue, items(i)))
                                    MergeTheme(index, String.Format(gswLoad, value, items(i)))
                                Next

                            Next

                            sisDesktop.RemoveOverlay(index)

                        Case 2

                            For Each value As String In values
                                Dim filterValue As String = value
                                If dataset_name.EndsWith(gslStringIndicator) Then
                                    filterValue = String.Format(gslQuoteFormat, value)
                                End If
                                sisDesktop.CreatePropertyFilter(gslFilterList, String.Format(gswValueFilter, dataset_name, filterValue))
                                MergeTheme(index, String.Format(gswValueName, value))
                                sisDesktop.SetInt(5, index, gslStatus, 3)
                            Next

                            ' After one overlay per value, gswOtherFilter gathers what is left
                            ' into one more overlay.
                            sisDesktop.CreatePropertyFilter(gslFilterList, gswOtherFilter)
                            MergeTheme(index, gswOtherName)
                            sisDesktop.RemoveOverlay(index)

                        Case 3

                            Dim i As Integer
                            For i = items.Count - 1 To 0 Step -1

                                sisDesktop.CreatePropertyFilter(gslFilterList, String.Format(gslISbasename, items.Item(i)))
                                MergeTheme(index, String.Format(gswi, items.Item(i)))

                            Next

                            sisDesktop.RemoveOverlay(index)

                    End Select

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the items of overlay index that match gslFilterList into a new overlay named name,
    ''' created at the overlay count and made default. The items are combined with themselves
    ''' through CombineLists into gslMergeBoundaries and copied across, and the originals are
    ''' deleted so a later filter cannot pick them up again. With DisplayAsRnetCheckBox on, the new
    ''' overlay also gets gwTheme.
    ''' </summary>
    Private Sub MergeTheme(index As Integer, name As String)
        If sisDesktop.ScanOverlay(gslTheme, index, gslFilterList, String.Empty) > 0 Then

            Dim overlayIndex As Short = CShort(sisDesktop.GetInt(4, 0, gslOverlayCount))
            sisDesktop.CreateInternalOverlay(name, overlayIndex)

            sisDesktop.SetInt(4, 0, gslDefaultOverlay, overlayIndex)

            sisDesktop.CombineLists(gslMergeBoundaries, gslTheme, gslTheme, 1)
            sisDesktop.CopyListItems(gslMergeBoundaries)
            sisDesktop.EmptyList(gslMergeBoundaries)
            sisDesktop.Delete(gslTheme)

            If DisplayAsRnetCheckBox.Checked Then

                sisDesktop.SetStr(5, overlayIndex, gsPen, gslLabeltxt)
                sisDesktop.SetStr(5, overlayIndex, gsBrush, gslLabeltxt)
                sisDesktop.InsertOverlayTheme(overlayIndex, gwTheme, 0)
                sisDesktop.EnableOverlayTheme(overlayIndex, 0, -1)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the dialogue's choices when OK is pressed. Index 0 of either combo is saved as an
    ''' empty string, which for the impedance combo is the gslNoIndex entry, and the buffer is
    ''' stored as typed.
    ''' </summary>
    Private Sub UpdateProfileNames(engine As String, expressionName As String)

        Dim spatialFilter As String = String.Empty

        If (SpatialFilterComboBox.SelectedIndex() > 0) Then

            spatialFilter = SpatialFilterComboBox.SelectedItem.ToString()
        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingSpatialFilter, spatialFilter)

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingBuffer, BufferTextBox.Text)

        If (NegateCheckBox.Checked) Then

            sisDesktop.SetProfileStr(gdProfileEntry.RoutingObstacle, gdMINIMISE)

        Else

            sisDesktop.SetProfileStr(gdProfileEntry.RoutingObstacle, gdDoNotMinimise)

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingEngine, engine)
        sisDesktop.SetProfileStr(gdProfileEntry.RoutingExpressionName, expressionName)

        Dim unitName As String = String.Empty
        If (ImpedanceComboBox.SelectedIndex() > 0) Then

            unitName = ImpedanceComboBox.SelectedItem.ToString()
        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingImpedance, unitName)

        Dim profile_value As String = gsNo
        If DissolveBoundariesCheckBox.Checked Then

            profile_value = gsYes

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingDissolveBoundaries, profile_value)

        profile_value = gsNo
        If DissolveAreasCheckBox.Checked Then

            profile_value = gsYes

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingDissolveAreas, profile_value)

        profile_value = gsNo
        If Me.ClosePolygonsCheckBox.Checked Then

            profile_value = gsYes

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingClosePolygons, profile_value)

        profile_value = gsNo
        If Me.DisplayAsRnetCheckBox.Checked Then

            profile_value = gsYes

        End If

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingDisplayAsRnet, profile_value)

    End Sub

#Region "event"

    ''' <summary>
    ''' Inverse of RestoreMode: indexes 1 to 3 store gsModeTime, gsModeTimeCost and gsModeProfile,
    ''' and anything else, including -1, stores gsModeDistance.
    ''' </summary>
    Private Sub ModeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModeComboBox.SelectedIndexChanged

        Dim mode As String = gsModeDistance
        Select Case Me.ModeComboBox.SelectedIndex
            Case 1
                mode = gsModeTime
            Case 2
                mode = gsModeTimeCost
            Case 3
                mode = gsModeProfile
        End Select

        sisDesktop.SetProfileStr(gdProfileEntry.RoutingMode, mode)

    End Sub

#End Region

    Partial Private NotInheritable Class IsochroneInputs
        ''' <summary>
        ''' Captures the attributes of the item current at construction. attributeNames holds every
        ''' non-empty field name. The four value lists grow together, one entry per name ending in a
        ''' known indicator; each entry holds the real value only in the list for that name's type,
        ''' and 0 or empty elsewhere.
        ''' </summary>
        Private attributeNames As New List(Of String)()
        Private stringValues As New List(Of String)()
        Private floatValues As New List(Of Double)()
        Private intValues As New List(Of Integer)()
        Private propertyValues As New List(Of Object)()
        Private sisDesktop As Desktop

        ''' <summary>
        ''' Field names come from gslFieldNames of the current item, split on single spaces.
        ''' CreateHalo builds this object before its buffer call, so the values are those of the
        ''' item being haloed.
        ''' </summary>
        Public Sub New(ByVal sis As Desktop)
            sisDesktop = sis

            Dim names() As String = sisDesktop.GetStr(0, 0, gslFieldNames).Split(" "c)
            For Each attName As String In names
                If attName <> String.Empty Then
                    attributeNames.Add(attName)
                    Dim flag As String = attName.Substring(attName.Length - 1, 1)
                    Select Case flag
                        Case gslStringIndicator
                            stringValues.Add(sisDesktop.GetStr(0, 0, attName))
                            floatValues.Add(0)
                            intValues.Add(0)
                            propertyValues.Add(0)
                        Case gslFloatIndicator
                            stringValues.Add(String.Empty)
                            floatValues.Add(sisDesktop.GetFlt(0, 0, attName))
                            intValues.Add(0)
                            propertyValues.Add(0)
                        Case gslIntIndicator
                            stringValues.Add(String.Empty)
                            floatValues.Add(0)
                            intValues.Add(sisDesktop.GetInt(0, 0, attName))
                            propertyValues.Add(0)
                        Case gslPropertyIndicator
                            stringValues.Add(String.Empty)
                            floatValues.Add(0)
                            intValues.Add(0)
                            propertyValues.Add(sisDesktop.GetProperty(0, 0, attName))
                    End Select
                End If
            Next
        End Sub
    End Class

End Class
