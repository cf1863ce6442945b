Imports System.Text
Imports System.Text.RegularExpressions
Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library
Imports Newtonsoft.Json

Partial Public Class FormItinerary
    Inherits Form

#Region "Private member variables"
#End Region

#Region "Move locations"
    Private Sub HandleMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonNewStop.Click
        MoveSelectedRow(-1)
    End Sub

    Private Sub HandleMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonRemove.Click
        MoveSelectedRow(1)
    End Sub

    Private Sub HandleDeleteRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonRemoveStop.Click        'delete the selected row from the location list
        Dim i As Integer

        'no locations are currently selected - exit
        If dataGridViewStops.SelectedRows.Count = 0 Then
            MessageBox.Show(ResourceStrings.GetString(480906691), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'delete the selected row from the location list
        dataGridViewStops.Rows.Remove(dataGridViewStops.SelectedRows(0))

        'renumber the remaining locations in the grid
        For i = 0 To dataGridViewStops.RowCount - 1
            ' Keeps the sequence column numbered 1..n after a row is removed.
            dataGridViewStops.Rows(i).Cells(ResourceStrings.GetString(480903371)).Value = CStr(i + 1)
        Next

        'deselect all locations
        dataGridViewStops.ClearSelection()

        ' Redraws the route so the desktop matches the new grid order.
        ApplyRouteToDesktop()
    End Sub

    Private Sub UpdateMoveButtons(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataGridViewStops.SelectionChanged
        'disable controls depending on selection settings
        buttonNewStop.Enabled = False
        buttonRemove.Enabled = False
        buttonRemoveStop.Enabled = False

        ' Move and delete act on a single selected row only.
        If dataGridViewStops.SelectedRows.Count = 1 Then
            If dataGridViewStops.RowCount > 1 Then
                'enable up and/or down command buttons if location is not already first or last, respectively
                If dataGridViewStops.SelectedCells(0).RowIndex > 0 Then buttonNewStop.Enabled = True
                If dataGridViewStops.SelectedCells(0).RowIndex < dataGridViewStops.RowCount - 1 Then buttonRemove.Enabled = True
            End If
            buttonRemoveStop.Enabled = True
        End If

    End Sub

    Private Sub MoveSelectedRow(ByVal iDirection As Integer)                                   'move the selected location in the grid
        Dim iCurrentRowIndex As Integer             'the index of the currently selected row
        Dim dgvrirowToMove As DataGridViewRow       'the row to be moved

        'no locations are currently selected - exit
        If dataGridViewStops.SelectedRows.Count = 0 Then
            MessageBox.Show(ResourceStrings.GetString(480906691), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'make a copy of the row to be moved
        iCurrentRowIndex = dataGridViewStops.SelectedCells(0).RowIndex
        ' DataGridViewRow.Clone copies the cells but not their values, hence the copy loop below.
        dgvrirowToMove = DirectCast(dataGridViewStops.SelectedRows(0).Clone, DataGridViewRow)
        For i As Integer = 0 To dataGridViewStops.Rows(iCurrentRowIndex).Cells.Count - 1
            dgvrirowToMove.Cells(i).Value = dataGridViewStops.Rows(iCurrentRowIndex).Cells(i).Value
        Next

        'delete original row and insert the copy into the required position
        dataGridViewStops.Rows.Remove(dataGridViewStops.SelectedRows(0))
        ' The index was taken before removal. Inserting at index + direction therefore swaps the
        ' row with its neighbour. The bounds rely on UpdateMoveButtons enabling only valid moves.
        dataGridViewStops.Rows.Insert(iCurrentRowIndex + iDirection, dgvrirowToMove)

        'renumber the locations in the grid accordingly
        For i As Integer = 0 To dataGridViewStops.RowCount - 1
            dataGridViewStops.Rows(i).Cells(ResourceStrings.GetString(480903371)).Value = CStr(i + 1)
        Next

        'select the new row
        dataGridViewStops.Rows(iCurrentRowIndex + iDirection).Selected = True

        ApplyRouteToDesktop()
    End Sub
#End Region

#Region "Itinerary nodes"
    Private Sub HandleImportLocations(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonStopsUp.Click
        Dim Gis As Desktop = Nothing
        Try
            ' The desktop taken over here is disposed at the end even when import fails.
            Gis = _sisApplication.TakeoverDesktop

            Dim ListIndex As Integer = -1

            'download the list of locations for display in the grid
            If BindOverlayToSelection(Gis, ListIndex) Then
                'add location selected
                Dim PointList As New List(Of LocationPoint)
                Dim LocationSearch As New FormLocationList(Gis, ListIndex, CStr(comboWaypointAddresses.SelectedItem), PointList)
                LocationSearch.TopMost = True 'bring dialog to front
                LocationSearch.StartPosition = FormStartPosition.CenterParent 'ensure that new form appears in the center of whichever screen it is shown
                If LocationSearch.ShowDialog = DialogResult.OK Then
                    For Each Point As LocationPoint In PointList
                        AddLocationRow(Gis, Point.locationX, Point.locationY, String.Empty, Point.locationName)
                    Next
                End If
            End If
        Catch
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If Not IsNothing(Gis) Then Gis.Dispose()
    End Sub

    Private Sub ImportFromOpenLists(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonStopsDown.Click
        Dim Gis As Desktop = Nothing
        Dim i As Integer
        Dim Name As String
        Dim TargetDataset As Integer
        Dim Expression As String
        Dim ListIndex As Integer = -1

        Try
            Gis = _sisApplication.TakeoverDesktop

            'download the list of locations for display in the grid
            If BindOverlayToSelection(Gis, ListIndex) Then
                'get the dataset of the current list
                TargetDataset = Gis.GetInt(5, ListIndex, ResourceStrings.GetString(480914285))

                ' The expression used depends on whether the chosen field name ends with the given
                ' suffix.
                If comboWaypointAddresses.SelectedItem.ToString.EndsWith(ResourceStrings.GetString(480914583)) Then
                    Expression = String.Format(ResourceStrings.GetString(480906718), comboWaypointAddresses.SelectedItem)
                Else
                    Expression = String.Format(ResourceStrings.GetString(480906558), comboWaypointAddresses.SelectedItem)
                End If

                'look for locations in the open lists that belong to the same dataset
                For i = 0 To _listCount - 1
                    Try
                        Gis.OpenList(_listName, i)
                        If Gis.GetDataset = TargetDataset Then
                            Name = Gis.Evaluate(0, 0, Expression)
                            ' Items whose expression evaluates to an empty name are not added.
                            If Not Name = String.Empty Then
                                AddLocationRow(Gis, Gis.GetFlt(0, 0, ResourceStrings.GetString(480913100)), Gis.GetFlt(0, 0, ResourceStrings.GetString(480913115)), String.Empty, Name)
                            End If
                        End If
                    Catch
                    End Try
                Next
            End If
        Catch
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If Not IsNothing(Gis) Then Gis.Dispose()
    End Sub

    Private Sub HandleBrowseSaveFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim sfd As SaveFileDialog
        sfd = New SaveFileDialog
        sfd.Title = ResourceStrings.GetString(480906521)
        sfd.OverwritePrompt = True
        sfd.Filter = ResourceStrings.GetString(480906623)
        sfd.FilterIndex = 0
        If sfd.ShowDialog() = DialogResult.OK Then
            DescriptionTextBox.Text = sfd.FileName
        End If
    End Sub

    Private Sub HandleCalculateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonEditInstructionStyle.Click
        CalculateRoutes()
    End Sub

    Private Sub HandleTopMostChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxContinueToNextLeg.CheckedChanged, CheckBoxContinueToNextStop.CheckedChanged, checkBoxTrackTaskByDriver.CheckedChanged, TimeBasedCheck.CheckedChanged
        ' The sender's property is read by name so one handler serves all four menu items. The
        ' four check states are kept in step with each other.
        Dim ItemKey As Object = CallByName(sender, ResourceStrings.GetString(480906575), CallType.Get)
        Select Case ItemKey
            Case ResourceStrings.GetString(480918402)
                Me.TopMost = CheckBoxContinueToNextLeg.Checked 'show window above all other applications (depending upon the checkbox)
                CheckBoxContinueToNextStop.Checked = CheckBoxContinueToNextLeg.Checked
                checkBoxTrackTaskByDriver.Checked = CheckBoxContinueToNextLeg.Checked
                TimeBasedCheck.Checked = CheckBoxContinueToNextLeg.Checked
            Case ResourceStrings.GetString(480918319)
                Me.TopMost = CheckBoxContinueToNextStop.Checked 'show window above all other applications (depending upon the checkbox)
                CheckBoxContinueToNextLeg.Checked = CheckBoxContinueToNextStop.Checked
                checkBoxTrackTaskByDriver.Checked = CheckBoxContinueToNextStop.Checked
                TimeBasedCheck.Checked = CheckBoxContinueToNextStop.Checked
            Case ResourceStrings.GetString(480919257)
                Me.TopMost = checkBoxTrackTaskByDriver.Checked 'show window above all other applications (depending upon the checkbox)
                CheckBoxContinueToNextLeg.Checked = checkBoxTrackTaskByDriver.Checked
                CheckBoxContinueToNextStop.Checked = checkBoxTrackTaskByDriver.Checked
                TimeBasedCheck.Checked = checkBoxTrackTaskByDriver.Checked
            Case ResourceStrings.GetString(480904332)
                Me.TopMost = TimeBasedCheck.Checked 'show window above all other applications (depending upon the checkbox)
                CheckBoxContinueToNextLeg.Checked = TimeBasedCheck.Checked
                CheckBoxContinueToNextStop.Checked = TimeBasedCheck.Checked
                checkBoxTrackTaskByDriver.Checked = TimeBasedCheck.Checked
        End Select
        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

#Region "Locations file"
    Private Sub UpdateOptionControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShortestRouteCheck.CheckedChanged
        ' The output file and option controls are usable only when ShortestRouteCheck is set.
        DescriptionTextBox.Enabled = ShortestRouteCheck.Checked
        BrowseButton.Enabled = ShortestRouteCheck.Checked
        OptionAllCheck.Enabled = ShortestRouteCheck.Checked
    End Sub
#End Region

#Region "Generate routes"
    Private Sub CalculateRoutes()
        Dim Gis As Desktop = Nothing
        Try
            Gis = _sisApplication.TakeoverDesktop
        Catch
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        Dim iSearchList As Integer = -1
        EnsureRoutingOverlay(Gis, iSearchList)
        Gis.CreateClassTreeFilter(ResourceStrings.GetString(480906181), ResourceStrings.GetString(480906202))
        ' Route items from a previous calculation are deleted before new distances are measured.
        If Gis.ScanOverlay(ResourceStrings.GetString(480906039), iSearchList, ResourceStrings.GetString(480906181), String.Empty) > 0 Then Gis.Delete(ResourceStrings.GetString(480906039))

        Dim iView, iResultsView As Integer          'the map view in which to create the list of defined locations, and the temporary results view
        Dim sMs As String                           'string returned from multi stop evaluation
        Dim bOK As Boolean = True                   'whether the inter-location distances were all successfully computed
        ' The matrix is indexed (from, to) in _locationPoints order. The diagonal is left at 0.0
        ' because a location is never measured to itself.
        ReDim _distanceMatrix(_locationPoints.Count - 1, _locationPoints.Count - 1)        'set the dimensions of the inter-location distance array

        If _routingEngine = ResourceStrings.GetString(480911889) Then
            'we are using the locations as the intermediate waypoints in the route

            'set the logo image to be the animation
            HeaderLabel.Image = IconResources.Logo()
            HeaderLabel.Visible = True

            Dim iLocation2, iLocation3 As Integer
            Dim dDistance As Double

            'go through every pair of locations in the list computing routes between them
            For iLocation2 = 0 To _locationPoints.Count - 1
                LabelLocatorStyle.Text = String.Format(ResourceStrings.GetString(480906586), _locationPoints(iLocation2).locationName)
                System.Windows.Forms.Application.DoEvents()
                ' Cancel is polled only once per outer location. The inner row of measurements
                ' always finishes.
                If _cancelRequested Then Exit For
                For iLocation3 = 0 To _locationPoints.Count - 1
                    ' Reset for every pair so a skipped measurement stores 0.0 rather than the
                    ' previous pair's distance.
                    dDistance = 0.0
                    If iLocation2 <> iLocation3 Then
                        Try
                            ' Measured in one direction only, from iLocation2 to iLocation3. So
                            ' (a, b) and (b, a) are separate entries and may differ.
                            dDistance = Gis.MeasureRoute(_locationPoints(iLocation2).locationX, _locationPoints(iLocation2).locationY, 0.0, _locationPoints(iLocation3).locationX, _locationPoints(iLocation3).locationY, 0.0, _expression, String.Empty, String.Empty, 0)
                        Catch
                            'an error occured while attempting to compute the route so abort
                            HeaderLabel.Image = IconResources.LogoError()
                            LabelLocatorStyle.Text = String.Format(ResourceStrings.GetString(480906843), _locationPoints(iLocation2).locationName, ResourceStrings.GetString(480916221))
                            bOK = False
                            Exit For
                        End Try
                    End If
                    'add the inter-location distance to the array
                    _distanceMatrix(iLocation2, iLocation3) = dDistance
                Next
                If Not bOK Then Exit For
            Next

        Else
            'we are using nodes as the intermediate waypoints in the route - we will be using the multi-stop gis.
            'set the current listview when using the multi-stop gis to be the route view
            iView = Gis.GetInt(4, 0, ResourceStrings.GetString(480913010))
            Gis.CreateInternalOverlay(ResourceStrings.GetString(480906880), iView)
            Gis.SetInt(4, 0, ResourceStrings.GetString(480912979), iView)

            Dim iLocation1, iLocation3 As Integer

            'add the selected location set to the current list
            For iLocation3 = 0 To _locationPoints.Count - 1
                Gis.CreatePoint(_locationPoints(iLocation3).locationX, _locationPoints(iLocation3).locationY, 0.0, String.Empty, 0.0, 1.0)
                Gis.SetStr(0, 0, ResourceStrings.GetString(480906897), _locationPoints(iLocation3).locationName)
                ' The location's index is stored on the point so positions in the multi-route
                ' result can be mapped back to matrix indices below.
                Gis.SetInt(0, 0, ResourceStrings.GetString(480906981), iLocation3)
                Gis.UpdateItem()
                Gis.AddToList(ResourceStrings.GetString(480907007))
            Next

            'show the progress controls
            LabelLocatorStyle.Visible = True
            buttonEditItineraryFooter.Visible = True
            _permutationCount = 0

            'set the logo image to be the animation
            HeaderLabel.Image = IconResources.Logo()
            HeaderLabel.Visible = True

            'go through every location in the list in turn. For each location, compute routes to and from every
            'other location in the list, storing the result
            For iLocation1 = 0 To _locationPoints.Count - 1
                LabelLocatorStyle.Text = String.Format(ResourceStrings.GetString(480906586), _locationPoints(iLocation1).locationName)
                System.Windows.Forms.Application.DoEvents()
                If _cancelRequested Then Exit For

                'store the value of the current view
                Dim iFirstView As Integer = Gis.GetInt(4, 0, ResourceStrings.GetString(480912979))

                'set the results view to be an empty overlay - this will ensure that no dependent state is recorded for every location
                iResultsView = Gis.GetInt(4, 0, ResourceStrings.GetString(480913010))
                ' A new empty results overlay per location, removed again below, so no results
                ' carry over between locations.
                Gis.CreateInternalOverlay(ResourceStrings.GetString(480906965), iResultsView)
                Gis.SetInt(4, 0, ResourceStrings.GetString(480912979), iResultsView)

                'compute the routes from the location to every other specified location
                Gis.CombineLists(ResourceStrings.GetString(480906797), ResourceStrings.GetString(480907007), ResourceStrings.GetString(480907007), 1)
                sMs = Gis.MultiRoute(ResourceStrings.GetString(480906797), iLocation1, _locationPoints.Count, 99999999.0, _routeLength, _expression, ResourceStrings.GetString(480915558), _spatialFilter)

                Gis.EmptyList(ResourceStrings.GetString(480906797))

                'delete the results view
                Gis.RemoveOverlay(iResultsView)

                'restore the current list view
                Gis.SetInt(4, 0, ResourceStrings.GetString(480912979), iFirstView)

                ' Checked again only after the results view is removed and the view restored, so a
                ' cancel never leaves the temporary overlay behind.
                If _cancelRequested Then Exit For

                'process the list of legs in the multiroute from this location to every other location
                If sMs.StartsWith(ResourceStrings.GetString(480906812)) Then
                    Dim rx As New Regex(ResourceStrings.GetString(480906756))

                    'use a matchcollection to hold all of the matches
                    Dim mc As MatchCollection = rx.Matches(sMs) 'creates a matchcollection
                    For Each rm As Match In mc 'iterate through the match collection
                        Dim iLocation2Id As String = rm.Groups(ResourceStrings.GetString(480906823)).Value
                        Dim dDist As String = rm.Groups(ResourceStrings.GetString(480906828)).Value

                        'store the distance from one location to the other
                        Gis.OpenList(ResourceStrings.GetString(480907007), CInt(iLocation2Id))
                        Dim iLocation3Id As Integer = Gis.GetInt(0, 0, ResourceStrings.GetString(480906981))
                        _distanceMatrix(iLocation1, iLocation3Id) = Double.Parse(dDist)
                    Next

                Else
                    'there was an error on the route so abort
                    HeaderLabel.Image = IconResources.LogoError()
                    LabelLocatorStyle.Text = String.Format(ResourceStrings.GetString(480906843), _locationPoints(iLocation1).locationName, ResourceStrings.GetString(480916221))
                    System.Windows.Forms.Application.DoEvents()
                    bOK = False
                    Exit For
                End If
            Next

            'empty the current list and delete the overlay that contained it
            Gis.EmptyList(ResourceStrings.GetString(480907007))
            Gis.RemoveOverlay(iView)
        End If

        If bOK Then

            ' Profile settings are saved only after all distances were computed.
            Gis.SetProfileStr(ResourceStrings.GetString(480914378), _routingEngine)
            Gis.SetProfileStr(ResourceStrings.GetString(480914217), _expressionName)

            'now optimise the itinerary to minimise the overall distance

            Dim dOriginalItineraryDistance As Double = 0.0  'the overall itinerary distance when the locations are in their original order
            Dim strOriginalOrder As String                  'Itinerary string for the original order of locations
            Dim sbOriginalOrder As StringBuilder
            Dim i, u As Integer

            'set the initial minimum distance to be the distance when the locations are in ther original order (1 2 3 4 ... etc)
            For i = 0 To _locationPoints.Count - 2
                dOriginalItineraryDistance = dOriginalItineraryDistance + _distanceMatrix(i, i + 1)
            Next
            'if the list of locations should return to the start undertake the additional legs to bring the salesman home
            If ReverseOrderCheck.Checked Then dOriginalItineraryDistance = dOriginalItineraryDistance + _distanceMatrix(_locationPoints.Count - 1, 0)

            LabelItineraryFooterValue.Text = String.Format(ResourceStrings.GetString(480907239), dOriginalItineraryDistance)
            LabelItineraryHeaderValue.Text = String.Format(ResourceStrings.GetString(480907239), dOriginalItineraryDistance)
            LabelItineraryFooter.Visible = True
            LabelItinieraryHeader.Visible = True
            LabelItineraryFooterValue.Visible = True
            LabelItineraryHeaderValue.Visible = True

            'build the original order of the locations after the start location
            sbOriginalOrder = New StringBuilder
            ' The start, index 0, is left out because it is fixed. Four locations give "1 2 3".
            For i = 1 To _locationPoints.Count - 1
                If sbOriginalOrder.Length > 0 Then sbOriginalOrder.Append(" "c)
                sbOriginalOrder.Append(CStr(i))
            Next
            strOriginalOrder = sbOriginalOrder.ToString
            ' The original order seeds the best result. PermuteString replaces it only with a
            ' strictly shorter order.
            _bestDistance = dOriginalItineraryDistance
            _bestOrder = strOriginalOrder
            LabelLocatorStyle.Text = ResourceStrings.GetString(480907254)
            System.Windows.Forms.Application.DoEvents()

            'find the itinerary which minimises the overall distance, interrogating all possible combinations
            If Not _cancelRequested Then
                ' Searches every ordering of the non-start locations. The returned string is not
                ' used, and the result is left in _bestOrder and _bestDistance.
                PermuteString(strOriginalOrder)
                ' The grid and desktop are rebuilt only when a shorter order was found. On a tie
                ' the original order stays.
                If _bestOrder <> strOriginalOrder Then
                    'the original ordering is not the optimal ordering, so reorder the itinerary
                    iSearchList = -1
                    EnsureRoutingOverlay(Gis, iSearchList)
                    ' The old route overlay is turned into a list and deleted before the reordered
                    ' route is drawn.
                    Gis.CreateListFromOverlay(iSearchList, ResourceStrings.GetString(480906039))         'create a list from the route overlay
                    Gis.Delete(ResourceStrings.GetString(480906039))                                    'delete the route overlay

                    dataGridViewStops.Rows.Clear()                                      'clear the itinerary locations table
                    ' Each element is a string index into _locationPoints. It is converted
                    ' implicitly where it is used as a list index.
                    Dim s As String() = _bestOrder.Split(" "c)                          'create an array of locations in the space seperated shortest itinerary string
                    ' With radioButtonExculdeWaypointNearbyAddress the start was a named grid row. Otherwise it is added back
                    ' as an unnamed start row.
                    If radioButtonExculdeWaypointNearbyAddress.Checked Then                                        'add the start location first
                        AddLocationRow(Gis, _locationPoints(0).locationX, _locationPoints(0).locationY, String.Empty, _locationPoints(0).locationName)
                    Else
                        AddLocationRow(Gis, _locationPoints(0).locationX, _locationPoints(0).locationY, ResourceStrings.GetString(480905936), String.Empty)
                    End If
                    For u = 0 To s.GetUpperBound(0)                                     'add all of the intermediate locations
                        AddLocationRow(Gis, _locationPoints(s(u)).locationX, _locationPoints(s(u)).locationY, String.Empty, _locationPoints(s(u)).locationName)
                    Next

                    ' The line starts at the start location, visits the best order, and closes
                    ' back to the start only when a return is required.
                    Gis.MoveTo(_locationPoints(0).locationX, _locationPoints(0).locationY, 0.0)                   'now draw a line on an overlay to represent the itinerary
                    For u = 0 To s.GetUpperBound(0)
                        Gis.LineTo(_locationPoints(s(u)).locationX, _locationPoints(s(u)).locationY, 0.0)
                    Next
                    If ReverseOrderCheck.Checked Then
                        Gis.LineTo(_locationPoints(0).locationX, _locationPoints(0).locationY, 0.0)
                    End If
                    Gis.StoreAsLine()
                    Gis.SetInt(0, 0, ResourceStrings.GetString(480907216), -1)
                    LabelLocatorStyle.Text = ResourceStrings.GetString(480907051)
                Else
                    LabelLocatorStyle.Text = ResourceStrings.GetString(480907023)
                End If
            End If
        End If

        If Not IsNothing(Gis) Then Gis.Dispose()
        ' Reset so the next run is not cancelled at once by a flag left from this one.
        _cancelRequested = False
        buttonEditItineraryFooter.Visible = False
        LabelInstructionStyle.Visible = False
    End Sub

    Private Sub HandleWizardConfirm(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs) Handles WizardPageEnd.Commit
        'determine the start location
        If radioButtonExcludeAddress.Checked Then
            _selectedX = _clickX
            _selectedY = _clickY

        ElseIf radioButtonWaypointAddress.Checked Then
            _selectedX = _endX
            _selectedY = _endY

        ElseIf radioButtonExcludeBusinessName.Checked Then
            _selectedX = _lastPickX
            _selectedY = _lastPickY

        ElseIf radioButtonExculdeWaypointNearbyAddress.Checked Then
            'the first location in the grid is the start location
            _selectedX = Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903182)).Value))
            _selectedY = Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903274)).Value))

        End If

        'clear any previous locations
        _locationPoints.Clear()
        _hasDuplicates = False

        'if the start location is not taken from the grid then add it to the locations list
        If Not radioButtonExculdeWaypointNearbyAddress.Checked Then
            'create a new location object and add the unknown start location to the location list
            Dim lpLocation As New LocationPoint(ResourceStrings.GetString(480905936), _selectedX, _selectedY)
            _locationPoints.Add(lpLocation)
        End If

        Dim i As Integer
        'iterate through and extract the locations from the table
        For i = 0 To dataGridViewStops.RowCount - 1
            Dim lLocation As LocationPoint
            'store the locations in the location objects
            lLocation = New LocationPoint(CStr(dataGridViewStops.Rows(i).Cells(ResourceStrings.GetString(480903208)).Value), _
                                          Double.Parse(CStr(dataGridViewStops.Rows(i).Cells(ResourceStrings.GetString(480903182)).Value)), _
                                          Double.Parse(CStr(dataGridViewStops.Rows(i).Cells(ResourceStrings.GetString(480903274)).Value)))

            'check to see if the location is a duplicate
            If _locationPoints.Contains(lLocation) Then
                _hasDuplicates = True
            Else
                _locationPoints.Add(lLocation)

            End If
        Next

        'clear the route stats information
        LabelItineraryFooter.Visible = False
        LabelItinieraryHeader.Visible = False
        LabelItineraryFooterValue.Visible = False
        LabelItineraryHeaderValue.Visible = False
        buttonEditItineraryFooter.Visible = False
        LabelInstructionStyle.Visible = False

        'Compute the number of possible itinerary combinations

        If _locationPoints.Count > 2 Then

            Dim iNumberOfLocations, u As Integer
            iNumberOfLocations = _locationPoints.Count

            If iNumberOfLocations <= 21 Then

                _nextId = 1
                For u = 1 To iNumberOfLocations - 1 Step 1
                    _nextId = _nextId * u
                Next
                LabelLogo.Text = String.Format(ResourceStrings.GetString(480907135), _nextId)
                labelDirectionsLanguage.Visible = True

            Else

                labelDirectionsLanguage.Visible = False

            End If

        Else

            labelDirectionsLanguage.Visible = False

        End If

        'if there are duplicate locations then show this error message
        If _hasDuplicates Then
            HeaderLabel.Image = IconResources.LogoError()
            LabelLocatorStyle.Text = ResourceStrings.GetString(480907424)
            HeaderLabel.Visible = True
            LabelLocatorStyle.Visible = True
        Else
            HeaderLabel.Image = IconResources.Logo()
            LabelLocatorStyle.Text = ResourceStrings.GetString(480903893)
            HeaderLabel.Visible = False
            LabelLocatorStyle.Visible = False
        End If
    End Sub
#End Region

    'code to work out all possibilities and optimise
    Public Function PermuteString(ByVal Ztring As String, Optional ByVal Base As String = "") As String

        'checks to see whether the itinerary is complete or not and if not the code reiterates. If it is complete, the solution is then compared to those that
        'have already been found, and stored if it is the shortest result.

        Dim sOutput As String
        Dim sZtring() As String
        Dim lI As Long
        Dim dDistance As Double
        Dim sValues() As String

        'check to see if the string is completely permuted

        If InStr(1, Ztring, ResourceStrings.GetString(480917507), CompareMethod.Text) = 0 Then           'the itinerary is complete - just a number present

            If Base = String.Empty Then
                sOutput = Ztring
            Else
                sOutput = Base & ResourceStrings.GetString(480917507) & Ztring
            End If

            dDistance = 0.0                         'this routine works out the distance of an itinerary based on the location order

            sValues = sOutput.Split(" "c)           'split the input string into a String array

            'add the distance from the start location to the first location in the itinerary

            dDistance = _distanceMatrix(0, sValues(0))

            'add the distance between each location in turn

            For l As Integer = 0 To sValues.GetUpperBound(0) - 1

                dDistance = dDistance + _distanceMatrix(sValues(l), sValues(l + 1))

            Next

            'add the return to start distance if we require the route to return to the original start location

            If ReverseOrderCheck.Checked Then

                ' Closing leg from the last visited location back to the start, only when a return
                ' is required.
                dDistance = dDistance + _distanceMatrix(sValues(sValues.GetUpperBound(0)), 0)

            End If

            'check to see if we need update the frontend with the shortest itinerary

            If dDistance < _bestDistance Then

                _bestDistance = dDistance
                _bestOrder = sOutput

                LabelItineraryHeaderValue.Text = String.Format(ResourceStrings.GetString(480907239), _bestDistance)
                System.Windows.Forms.Application.DoEvents()                                 'frequently update display of the shortest distance

            End If

            'increment the number of permutations found
            _permutationCount += 1

            ' The progress text is refreshed only every 1000 orders to limit the cost of DoEvents
            ' inside the search.
            If _permutationCount Mod 1000 = 0 Then

                ' The percentage is count / _nextId * 100. For example, 3000 of 5040 orders shows
                ' about 59.5.
                LabelInstructionStyle.Text = String.Format(ResourceStrings.GetString(480907517), _permutationCount, _permutationCount / _nextId * 100)
                LabelInstructionStyle.Visible = True
                System.Windows.Forms.Application.DoEvents()

            End If

        Else

            'carry on collect to generate an itinerary

            sZtring = Split(Ztring, ResourceStrings.GetString(480917507), -1, CompareMethod.Text)            'Split the itinerary into the elements
            sOutput = String.Empty

            'iterate through the existing itinerary in the form of elements (1 2 3 4) and recusively call the code for it to compile each connection in the itinerary

            If Not _cancelRequested Then
                If Base = String.Empty Then

                    For lI = LBound(sZtring) To UBound(sZtring)
                        ' The return value gathers every completed order, so its length grows with
                        ' the number of orders searched.
                        sOutput = sOutput & PermuteString(ReturnAllBut(sZtring, lI), sZtring(lI))
                    Next

                Else

                    For lI = LBound(sZtring) To UBound(sZtring)
                        sOutput = sOutput & ResourceStrings.GetString(480917507) & PermuteString(ReturnAllBut(sZtring, lI), Base & ResourceStrings.GetString(480917507) & sZtring(lI))
                    Next

                End If
            End If


        End If

        PermuteString = sOutput

    End Function

    ''' <summary>
    ''' Builds the remaining elements for the next recursion level by leaving out the element at
    ''' index But.
    ''' </summary>
    Public Function ReturnAllBut(ByRef Arrai() As String, ByVal But As Long) As String

        'Returns a string in the form of an elements array with one of the entries missed out

        Dim sOutput As String
        Dim lI As Long
        sOutput = String.Empty

        For lI = LBound(Arrai) To UBound(Arrai)

            If lI <> But Then

                sOutput = sOutput & Arrai(lI) & ResourceStrings.GetString(480917507)

            End If
        Next

        ' RTrim removes only trailing spaces.
        sOutput = RTrim(sOutput)

        ReturnAllBut = sOutput

    End Function

    Private Sub HandleCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonEditItineraryFooter.Click
        ' The flag is polled by the calculation and search loops, which see it through their
        ' DoEvents calls.
        _cancelRequested = True
        buttonEditItineraryFooter.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

#Region "Browse for the itinerary list"
    Private Sub HandlePickOverlay(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Dim Gis As Desktop = Nothing
        Try
            Gis = _sisApplication.TakeoverDesktop
            ' Failures while picking, such as a cancelled pick, are ignored. Only a failure to
            ' take over the desktop is reported.
            Try
                Dim Dataset As Integer = RoutingHelpers.FindOverlayIndexByName(Gis, OverlayNameTextBox.Text)
                Dim Expression As String = ResourceStrings.GetString(480907479)

                ' -1 means no list with that name was found, and the default expression is kept.
                If Not Dataset = -1 Then
                    Expression = String.Format(ResourceStrings.GetString(480907269), Dataset)
                End If

                Dim ShowUI As RoutingHelpers.PickResponse = JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(Gis.ShowUI(ResourceStrings.GetString(480912666), Expression))
                Dim OverlayName As Integer = Convert.ToInt32(ShowUI.PickedOverlay)
                OverlayNameTextBox.Text = Gis.GetStr(5, OverlayName, ResourceStrings.GetString(480912744))
                Gis.SetProfileStr(ResourceStrings.GetString(480904638), OverlayNameTextBox.Text)

                RoutingHelpers.PopulateSchemaFieldCombo(Gis, OverlayName, comboWaypointAddresses, False, Gis.GetProfileStr(ResourceStrings.GetString(480904687), String.Empty))
                WizardPageStops.AllowNext = ValidateInputs()
            Catch
            End Try
        Catch
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If Not IsNothing(Gis) Then Gis.Dispose()
    End Sub

    Private Sub UpdateWizardNavigation(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboWaypointAddresses.SelectedIndexChanged
        WizardPageStops.AllowNext = ValidateInputs()
    End Sub
#End Region

End Class
