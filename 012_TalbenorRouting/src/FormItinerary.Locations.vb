Imports System.IO
Imports System.Text.RegularExpressions
Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.RoutingTools.Common

''' <summary>
''' Creates and manages an itinerary.
''' </summary>
Partial Public Class FormItinerary
    Inherits System.Windows.Forms.Form

#Region "Controls"

    Friend WithEvents HeaderLabel As Label
    Friend WithEvents OptionAllCheck As CheckBox
    Friend WithEvents ReverseOrderCheck As CheckBox
    Friend WithEvents CaptionLabel As Label
    Friend WithEvents BrowseButton As Button
    Friend WithEvents DescriptionTextBox As TextBox
    Friend WithEvents ShortestRouteCheck As CheckBox
    Friend WithEvents AvoidTollsCheck As CheckBox
    Friend WithEvents DistanceLabel As Label
    Friend WithEvents TimeBasedCheck As CheckBox
    Friend WithEvents OverlayNameTextBox As TextBox
    Friend WithEvents ExportButton As Button
    Friend WithEvents AutoSaveCheckBox As CheckBox

#End Region

#Region "Fields"

#End Region

#Region " Form Event Handlers "

    ''' <summary>
    ''' Handles the load event when the form is loaded.
    ''' </summary>
    Private Sub OnFormLoad(
        sender As Object,
        e As EventArgs) _
            Handles MyBase.Load

        'show the default text
        labelExcludeAddress.Text = _defaultTitle

        ' The location points and the duplicate flag are reset every time the form loads.
        _locationPoints = New List(Of LocationPoint)
        _hasDuplicates = False

        Try
            'get routing options
            _desktop = _sisApplication.TakeoverDesktop()

            RoutingHelpers.InitialiseRoutingPanel(
                _desktop,
                RoutingCommand.Itinerary,
                Me)

            ' A missing profile entry checks the box, because the fallback and the compared value
            ' are the same resource.
            checkBoxExcludeStartGeocodeToNearestTenUnits.Checked =
                (_desktop.GetProfileStr(
                    ResourceStrings.fb(480904443),
                    ResourceStrings.fb(480915238)) = ResourceStrings.fb(480915238))

            _listCount = _desktop.GetNumSel()

            'the selected item can only be used when exactly one item is selected
            radioButtonExcludeAddress.Enabled = _listCount = 1

            If _listCount = 1 Then

                'get the selected item coordinates
                _desktop.OpenSel(0)
                _clickX = _desktop.GetFlt(0, 0, ResourceStrings.fb(480913100))
                _clickY = _desktop.GetFlt(0, 0, ResourceStrings.fb(480913115))
                ' The item opened by OpenSel must be closed again before other desktop calls are
                ' made.
                _desktop.CloseItem()

            End If

            'load the selected items as list data
            If _listCount > 1 Then

                _desktop.CreateListFromSelection(_listName)

            End If

            'get destination type
            Select Case _desktop.GetProfileStr(
                        ResourceStrings.fb(480904225),
                        String.Empty)

                Case ResourceStrings.fb(480904207)
                    ' A stored choice of the selected item is ignored when the option is disabled,
                    ' which leaves no destination radio button checked.
                    If radioButtonExcludeAddress.Enabled Then

                        radioButtonExcludeAddress.Checked = True

                    End If

                Case ResourceStrings.fb(480904290)

                    radioButtonWaypointAddress.Checked = True

                Case ResourceStrings.fb(480904302)

                    radioButtonExcludeBusinessName.Checked = True

                Case ResourceStrings.fb(480904314)

                    radioButtonExculdeWaypointNearbyAddress.Checked = True

            End Select

            'get the location settings
            Dim itineraryType As String = _desktop.GetProfileStr(
                 ResourceStrings.fb(480904262),
                String.Empty)

            Select Case itineraryType

                Case ResourceStrings.fb(480904302)

                    radioButtonWaypointBusinessName.Checked = True

                Case ResourceStrings.fb(480904627)
                    radioButtonWaypointNearbyAddress.Checked = True

            End Select

            Dim strOverlayName As String = _desktop.GetProfileStr(
                ResourceStrings.fb(480904638),
                String.Empty)

            'set it if the overlay exists
            If RoutingHelpers.FindOverlayIndexByName(_desktop, strOverlayName) <> -1 Then

                'set the overlay name text
                OverlayNameTextBox.Text = strOverlayName

                'fill the name column list of the overlay
                RoutingHelpers.PopulateSchemaFieldCombo(
                    _desktop,
                    RoutingHelpers.FindOverlayIndexByName(
                    _desktop,
                    OverlayNameTextBox.Text),
                    comboWaypointAddresses,
                    False,
                    _desktop.GetProfileStr(
                    ResourceStrings.fb(480904687),
                    String.Empty))

            End If

            'try set the maximum snap distance
            Try
                textBoxStartNearestTenUnits.Text = _desktop.GetProfileStr(
                    ResourceStrings.fb(480904669),
                    ResourceStrings.fb(480915330))
            Catch
                'the stored value cannot be shown, just ignore setting it
            End Try

            AvoidTollsCheck.Checked =
                (_desktop.GetProfileStr(
                 ResourceStrings.fb(480904456),
                ResourceStrings.fb(480915238)) = ResourceStrings.fb(480915238))

            ShortestRouteCheck.Checked =
                (_desktop.GetProfileStr(
                 ResourceStrings.fb(480904565),
                ResourceStrings.fb(480915238)) = ResourceStrings.fb(480915238))

            DescriptionTextBox.Text = _desktop.GetProfileStr(
                ResourceStrings.fb(480904867),
                String.Empty)

            ' Here the fallback is a different resource from the compared value, so the box is
            ' checked only when the resulting text equals the compared value.
            ReverseOrderCheck.Checked =
                (_desktop.GetProfileStr(
                 ResourceStrings.fb(480904847),
                ResourceStrings.fb(480915221)) = ResourceStrings.fb(480915238))

            OptionAllCheck.Checked =
                (_desktop.GetProfileStr(
                 ResourceStrings.fb(480904954),
                ResourceStrings.fb(480915221)) = ResourceStrings.fb(480915238))

            ' The desktop is released here, before the snap distance is parsed. Later handlers get
            ' their own desktop from the click event or take it over again.
            _desktop.Dispose()
            _desktop = Nothing

            ' This value is the snap radius used by TryFindClosestLocus. It comes from the text
            ' box, so if the stored profile value could not be shown above, the text already in
            ' the box is parsed instead.
            _routeLength = Convert.ToDouble(textBoxStartNearestTenUnits.Text)

            'set the focus to on the form
            Focus()

        Catch

            'in case the exception was generated in the try block
            If IsNothing(_desktop) Then

                'display warning message in a message box as there are no sis ui applications available
                MessageBox.Show(
                    RoutingHelpers.DefaultCatalog,
                    Application.ProductName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)

            End If

        End Try

        ' The try block sets _desktop to Nothing after releasing it, so this releases the desktop
        ' only when an exception was thrown between the takeover and that release. Without it the
        ' taken-over desktop would stay held.
        If Not IsNothing(_desktop) Then

            'its possible to get an exception between getting a new desktop object and releasing in the try above
            _desktop.Dispose()
            _desktop = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Handles the shown event when the form is shown.
    ''' </summary>
    Private Sub FocusGrid(
            sender As Object,
            e As EventArgs) _
                Handles Me.Shown

        'set the focus to the list of items
        treeExpressions.Focus()

    End Sub

    ''' <summary>
    ''' Handles the close event when the form is closing.
    ''' </summary>
    Private Sub OnFormClosing(
        sender As Object,
        e As FormClosingEventArgs) _
            Handles Me.FormClosing

        ' The trigger is removed only if it was added. If removal fails, the flag stays set and
        ' the form still closes.
        If _isDirty Then

            Try

                'remove the map click trigger
                _sisApplication.RemoveTrigger(
                    ResourceStrings.fb(480904744),
                    AddressOf OnDesktopClick)

                'set the flag so we know it has been removed
                _isDirty = False

            Catch ex As Exception

                MessageBox.Show(
                    ex.Message,
                    ResourceStrings.fb(480904708),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)

            End Try

        End If

    End Sub

#End Region

#Region "Overlay Event Handlers"


#Region "cell drawing"

    ''' <summary>
    ''' Draws the selected node in blue while the tree view is not focused.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnDrawTreeNode(sender As Object, e As DrawTreeNodeEventArgs) Handles treeExpressions.DrawNode

        'colour the selected node if the tree view is not focused
        If (e.State And TreeNodeStates.Selected) <> 0 And Not treeExpressions.Focused Then

            ' A change of colour repaints the node, so it is set only when it differs.
            If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
            e.DrawDefault = True

        Else

            e.DrawDefault = True

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Handles the behaviour of the user clicking on an item in the Treeview.
    ''' </summary>
    Private Sub OnTreeViewSelecting(sender As Object, e As TreeViewCancelEventArgs) Handles treeExpressions.BeforeSelect

        'clear previous selection
        If IsNothing(treeExpressions.SelectedNode) = False Then

            ' BeforeSelect runs while SelectedNode is still the old node, so its colour is reset
            ' here before the new node is coloured.
            treeExpressions.SelectedNode.ForeColor = Color.Black

        End If

        'new selection
        e.Node.ForeColor = Color.Blue

    End Sub


    ''' <summary>
    ''' Handles the behaviour of the user clicking a location from the map
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnDesktopClick(sender As Object, e As SisTriggerArgs)

        ' An empty position means the click gave no map location, and nothing is added.
        Dim strPosition As String = e.Desktop.GetStr(
            2,
            0,
            ResourceStrings.fb(480904801))

        If Not String.IsNullOrWhiteSpace(strPosition) Then

            'Local variables
            Dim mouseX As Double = 0
            Dim mouseY As Double = 0
            Dim mouseZ As Double = 0

            'get the location from the position
            If RoutingHelpers.TrySplitPosition(e.Desktop, mouseX, mouseY, mouseZ, strPosition) Then

                'this is where we find something nearest to the route network
                Dim snapX As Double = 0
                Dim snapY As Double = 0

                ' With locations from the overlay, the nearest overlay point is snapped to the
                ' network, not the clicked position. Its name is then used for the new row.
                If radioButtonWaypointNearbyAddress.Checked Then

                    'find the nearest location in the location overlay
                    Dim locationX As Double = 0
                    Dim locationY As Double = 0
                    Dim strLocationName As String = String.Empty

                    If TryFindNearestPoint(e.Desktop, mouseX, mouseY, locationX, locationY, strLocationName) Then

                        If TryFindClosestLocus(e.Desktop, locationX, locationY, snapX, snapY) Then

                            AddLocationRow(e.Desktop, snapX, snapY, String.Empty, strLocationName)

                        Else

                            'no network link found for the location
                            e.Desktop.ShowUI(
                                ResourceStrings.fb(480913058),
                                ResourceStrings.fb(480904817))

                        End If

                    Else

                        'no location found
                        e.Desktop.ShowUI(
                            ResourceStrings.fb(480913058),
                            ResourceStrings.fb(480905125))

                    End If

                Else

                    'try and get a network position near the mouse click
                    If TryFindClosestLocus(e.Desktop, mouseX, mouseY, snapX, snapY) Then

                        AddLocationRow(
                            e.Desktop,
                            snapX,
                            snapY,
                            String.Empty,
                            String.Empty)

                    Else

                        'no network link found for the location
                        e.Desktop.ShowUI(
                            ResourceStrings.fb(480913058),
                            ResourceStrings.fb(480904817))

                    End If

                End If

            End If

        End If

        ' The desktop passed with the click is released on every path that reaches here.
        e.Desktop.Dispose()

    End Sub

    ''' <summary>
    ''' Add a location to the map and to a new row of the locations table
    ''' </summary>
    ''' <param name="sisDesktop">The sis desktop object.</param>
    ''' <param name="dX">The easting of the location</param>
    ''' <param name="dY">The northing of the location</param>
    ''' <param name="strLocationName">The name of the location.</param>
    ''' <param name="strDefaultLocationName">The default name of the location.</param>
    Private Sub AddLocationRow(
        sisDesktop As Desktop,
        dX As Double,
        dY As Double,
        strLocationName As String,
        strDefaultLocationName As String)

        Dim iOverlayIndex As Integer = -1

        'create a point at the location in the internal overlay
        If EnsureRoutingOverlay(sisDesktop, iOverlayIndex) Then

            sisDesktop.CreatePoint(
                dX,
                dY,
                0,
                String.Empty,
                0,
                1)

            ' A new table row is added only when no name is given. A supplied name only labels the
            ' point and adds no row.
            If strLocationName = String.Empty Then

                'Display the next location number
                sisDesktop.SetStr(
                    0,
                    0,
                    ResourceStrings.fb(480905118),
                    CStr(dataGridViewStops.RowCount + 1))

                'Add a new row to the table to display the location
                Dim iDataGridViewTableRow As Integer = dataGridViewStops.RowCount

                Dim newRow As DataGridViewRow =
                        New DataGridViewRow
                dataGridViewStops.Rows.Add(newRow)

                'add the serial number of the location and its name to the table
                dataGridViewStops.Rows(iDataGridViewTableRow).Cells(ResourceStrings.fb(480903371)).Value = CStr(iDataGridViewTableRow + 1)

                ' When no default name is given, the name is built from the coordinates.
                If strDefaultLocationName = String.Empty Then

                    dataGridViewStops.Rows(iDataGridViewTableRow).Cells(ResourceStrings.fb(480903208)).Value =
                        String.Format(ResourceStrings.fb(480905200), dX, dY)

                Else

                    dataGridViewStops.Rows(iDataGridViewTableRow).Cells(ResourceStrings.fb(480903208)).Value = strDefaultLocationName

                End If

                dataGridViewStops.Rows(iDataGridViewTableRow).Cells(ResourceStrings.fb(480903182)).Value = String.Format(ResourceStrings.fb(480905163), dX)
                dataGridViewStops.Rows(iDataGridViewTableRow).Cells(ResourceStrings.fb(480903274)).Value = String.Format(ResourceStrings.fb(480905163), dY)

                'Clear the selection
                dataGridViewStops.ClearSelection()

            Else

                'display the supplied value
                sisDesktop.SetStr(
                    0,
                    0,
                    ResourceStrings.fb(480905118),
                    strLocationName)

            End If

            ' The label and point set above take effect only after this update.
            sisDesktop.UpdateItem()

        End If

    End Sub

    ''' <summary>
    ''' Finds the nearest point in the location overlay to the given position.
    ''' </summary>
    ''' <param name="sisDesktop">The sis desktop object.</param>
    ''' <param name="dX"></param>
    ''' <param name="dY"></param>
    ''' <param name="dFoundX"></param>
    ''' <param name="dFoundY"></param>
    ''' <param name="strLocationName">The name of the location.</param>
    ''' <returns></returns>
    Private Function TryFindNearestPoint(
        sisDesktop As Desktop,
        dX As Double,
        dY As Double,
        ByRef dFoundX As Double,
        ByRef dFoundY As Double,
        ByRef strLocationName As String) _
            As Boolean

        Dim bLocationFound As Boolean = False
        Dim iOverlayIndex As Integer

        If BindOverlayToSelection(sisDesktop, iOverlayIndex) Then

            'search within a tenth of the display extent
            Dim strExtent As String = sisDesktop.GetDisplayExtent()
            Dim dRadius As Double = 0
            Dim dMinX, dMinY, dMinZ, dMaxX, dMaxY, dMaxZ As Double

            RoutingHelpers.TrySplitExtent(sisDesktop, dMinX, dMinY, dMinZ, dMaxX, dMaxY, dMaxZ, strExtent)

            ' The search radius is a tenth of the longer side of the display extent. For example,
            ' an extent 5000 wide and 2000 high gives a radius of 500.
            If dMaxX - dMinX > dMaxY - dMinY Then

                dRadius = (dMaxX - dMinX) / 10

            Else

                dRadius = (dMaxY - dMinY) / 10

            End If

            sisDesktop.CreatePropertyFilter(
                ResourceStrings.fb(480905175),
                String.Format(ResourceStrings.fb(480905009), comboWaypointAddresses.SelectedItem))

            sisDesktop.CreateCircleLocus(
                ResourceStrings.fb(480904965),
                dX,
                dY,
                dRadius)

            sisDesktop.ChangeLocusTestMode(
                ResourceStrings.fb(480904965),
                2,
                0)

            Dim iPointCount As Integer = sisDesktop.ScanOverlay(
                ResourceStrings.fb(480905056),
                iOverlayIndex,
                ResourceStrings.fb(480905175),
                ResourceStrings.fb(480904965))

            If iPointCount > 0 Then

                Dim dBestX As Double = 0
                Dim dBestY As Double = 0
                Dim strBestName As String = String.Empty
                ' This starting distance is a cut-off. A point measured at or beyond it is never
                ' picked.
                Dim dNearestDistance As Double = 99999999.0

                'open each point
                For iPointIndex As Integer = 0 To iPointCount - 1

                    sisDesktop.OpenList(
                        ResourceStrings.fb(480905056),
                        iPointIndex)

                    Dim dPointX As Double = sisDesktop.GetFlt(0, 0, ResourceStrings.fb(480913100))
                    Dim dPointY As Double = sisDesktop.GetFlt(0, 0, ResourceStrings.fb(480913115))

                    Dim dDistance As Double = 0
                    dDistance = RoutingHelpers.MeasureDistanceBetween(sisDesktop, dX, dY, dPointX, dPointY)

                    If dDistance < dNearestDistance Then

                        dNearestDistance = dDistance
                        dBestX = dPointX
                        dBestY = dPointY
                        ' The name is evaluated while this point is open, using the field chosen
                        ' in comboWaypointAddresses.
                        strBestName = CStr(sisDesktop.Evaluate(0, 0, CStr(comboWaypointAddresses.SelectedItem)))

                    End If

                Next

                ' The scan list is emptied once all points have been read, so the next search
                ' starts with no leftover items.
                sisDesktop.EmptyList(ResourceStrings.fb(480905056))

                'a point was found
                If dBestX > 0.0 Then

                    dFoundX = dBestX
                    dFoundY = dBestY
                    strLocationName = strBestName

                    bLocationFound = True

                End If

            End If

        End If

        Return bLocationFound

    End Function

    ''' <summary>
    ''' Computes the nearest position on the route network to the given position.
    ''' </summary>
    ''' <param name="sisDesktop">The sis desktop object.</param>
    ''' <param name="dX"></param>
    ''' <param name="dY"></param>
    ''' <param name="dSnapX"></param>
    ''' <param name="dSnapY"></param>
    ''' <returns></returns>
    Private Function TryFindClosestLocus(
        sisDesktop As Desktop,
        dX As Double,
        dY As Double,
        ByRef dSnapX As Double,
        ByRef dSnapY As Double) _
            As Boolean

        Dim bLocationFound As Boolean = False

        If _routingEngine = ResourceStrings.fb(480911839) Then

            'create a locus with a radius that covers the route network
            sisDesktop.CreateCircleLocus(
                ResourceStrings.fb(480905085),
                dX,
                dY,
                _routeLength * 1.1)

            sisDesktop.ChangeLocusTestMode(
                ResourceStrings.fb(480905085),
                2,
                2)

            'find the network links near the position
            Dim iTraceRouteLinkCount As Integer = sisDesktop.Scan(ResourceStrings.fb(480905055),
                                                  ResourceStrings.fb(480905388),
                                                  ResourceStrings.fb(480915558),
                                                  ResourceStrings.fb(480905085))

            If iTraceRouteLinkCount > 0 Then

                Dim dBestX As Double = 0
                Dim dBestY As Double = 0
                Dim dLinkNearestDistance As Double = 99999999.0

                'open each link
                For iLinkIndex As Integer = 0 To iTraceRouteLinkCount - 1

                    sisDesktop.OpenList(
                        ResourceStrings.fb(480905055),
                        iLinkIndex)

                    ' Each link is tried on its own, so an object that cannot be read is skipped
                    ' and the rest of the scan goes on.
                    Try

                        'if it is a point object use its own position
                        If sisDesktop.GetStr(
                            0,
                            0,
                            ResourceStrings.fb(480905396)) = ResourceStrings.fb(480905350) Then

                            Dim dLinkX As Double = sisDesktop.GetFlt(
                                                        0,
                                                        0,
                                                        ResourceStrings.fb(480913100))

                            Dim dLinkY As Double = sisDesktop.GetFlt(
                                                        0,
                                                        0,
                                                        ResourceStrings.fb(480913115))

                            Dim dLinkDistance As Double = 0
                            dLinkDistance = RoutingHelpers.MeasureDistanceBetween(sisDesktop, dX, dY, dLinkX, dLinkY)

                            If dLinkDistance < dLinkNearestDistance Then

                                dLinkNearestDistance = dLinkDistance
                                dBestX = dLinkX
                                dBestY = dLinkY

                            End If

                        Else

                            'get the closest position on the link object
                            Dim strPosition As String =
                                    sisDesktop.GetClosestPt(
                                        dX,
                                        dY,
                                        _routeLength)

                            'make sure a position was found
                            If Not String.IsNullOrWhiteSpace(strPosition) Then
                                'split the position string to get its associated ordinates
                                Dim dPosX As Double = 0
                                Dim dPosY As Double = 0
                                Dim dPosM As Double = 0
                                Dim dDistance As Double = 0

                                sisDesktop.SplitPos(
                                    dPosX,
                                    dPosY,
                                    dPosM,
                                    strPosition)

                                dDistance = RoutingHelpers.MeasureDistanceBetween(sisDesktop, dX,
                                                                             dY,
                                                                             dPosX,
                                                                             dPosY)

                                'get the nearest network link to the position
                                If dDistance < dLinkNearestDistance Then

                                    dLinkNearestDistance = dDistance
                                    dBestX = dPosX
                                    dBestY = dPosY

                                End If

                            End If

                        End If

                    Catch
                        'the object is not part of the route network
                    End Try

                Next

                sisDesktop.EmptyList(ResourceStrings.fb(480905055))

                'a valid link position was found
                If dBestX > 0.0 Then

                    dSnapX = dBestX
                    dSnapY = dBestY

                    bLocationFound = True

                End If

            End If

        Else

            'use the position as it is
            dSnapX = dX
            dSnapY = dY
            bLocationFound = True

        End If

        Return bLocationFound

    End Function

    ''' <summary>
    ''' Makes the overlay named in the overlay text box the default overlay.
    ''' </summary>
    Private Function BindOverlayToSelection(
        sisDesktop As Desktop,
        ByRef iOverlayIndex As Integer) _
            As Boolean

        Dim bFound As Boolean = False

        iOverlayIndex = -1

        If Not IsNothing(sisDesktop) Then

            iOverlayIndex = RoutingHelpers.FindOverlayIndexByName(sisDesktop, OverlayNameTextBox.Text)

            If iOverlayIndex <> -1 Then

                bFound = True

                ' The property is written only when it differs from 3.
                If sisDesktop.GetInt(5, iOverlayIndex, ResourceStrings.fb(480914274)) <> 3 Then

                    sisDesktop.SetInt(5, iOverlayIndex, ResourceStrings.fb(480914274), 3)

                End If

                ' The found overlay is made the default one before TryFindNearestPoint scans it.
                sisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), iOverlayIndex)

            End If

        End If

        Return bFound

    End Function

    ''' <summary>
    ''' Finds or creates the internal overlay holding the locations and makes it the default overlay.
    ''' </summary>
    Private Function EnsureRoutingOverlay(
        sisDesktop As Desktop,
        ByRef iOverlayIndex As Integer) _
            As Boolean

        Dim bFound As Boolean = False

        iOverlayIndex = -1

        If Not IsNothing(sisDesktop) Then

            Dim iOverlayCount As Integer = sisDesktop.GetInt(4, 0, ResourceStrings.fb(480913010))

            'look for the overlay by its GUID
            For iIndex As Integer = 0 To iOverlayCount - 1

                Try

                    ' Overlays are matched by their stored GUID rather than by name. An overlay
                    ' whose GUID cannot be evaluated is skipped by the empty Catch.
                    If CStr(sisDesktop.Evaluate(5, iIndex, ResourceStrings.fb(480905357))) = _expressionGuid Then

                        If sisDesktop.GetInt(5, iIndex, ResourceStrings.fb(480914274)) <> 3 Then

                            sisDesktop.SetInt(5, iIndex, ResourceStrings.fb(480914274), 3)

                        End If

                        sisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), iIndex)

                        iOverlayIndex = iIndex
                        bFound = True
                        Exit For

                    End If

                Catch
                End Try

            Next

            'create the overlay if it was not found
            If iOverlayIndex = -1 Then

                _expressionGuid = Guid.NewGuid().ToString()

                sisDesktop.CreateInternalOverlay(_footerText, iOverlayCount)
                sisDesktop.SetStr(5, iOverlayCount, ResourceStrings.fb(480905431), _expressionGuid)
                sisDesktop.SetFlt(5, iOverlayCount, ResourceStrings.fb(480905252), -0.5)

                ' Each theme is added only if its named object is available, so a theme that is
                ' missing does not stop the overlay from being created.
                If ObjectAvailable(sisDesktop, ResourceStrings.fb(480905219), ResourceStrings.fb(480905228)) Then

                    sisDesktop.InsertOverlayTheme(iOverlayCount, ResourceStrings.fb(480905228), 0)

                End If

                If ObjectAvailable(sisDesktop, ResourceStrings.fb(480905219), ResourceStrings.fb(480905328)) Then

                    sisDesktop.InsertOverlayTheme(iOverlayCount, ResourceStrings.fb(480905328), 0)

                End If

                If ObjectAvailable(sisDesktop, ResourceStrings.fb(480905219), ResourceStrings.fb(480905304)) Then

                    sisDesktop.InsertOverlayTheme(iOverlayCount, ResourceStrings.fb(480905304), 0)

                End If

                If ObjectAvailable(sisDesktop, ResourceStrings.fb(480905219), ResourceStrings.fb(480905660)) Then

                    sisDesktop.InsertOverlayTheme(iOverlayCount, ResourceStrings.fb(480905660), 0)

                End If

                If ObjectAvailable(sisDesktop, ResourceStrings.fb(480905219), ResourceStrings.fb(480905710)) Then

                    sisDesktop.InsertOverlayTheme(iOverlayCount, ResourceStrings.fb(480905710), 0)

                End If

                ' The new overlay becomes the default overlay, so CreatePoint in AddLocationRow
                ' places points in it.
                sisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), iOverlayCount)

                iOverlayIndex = iOverlayCount
                bFound = True

            End If

        End If

        Return bFound

    End Function

    ''' <summary>
    ''' Checks whether a named object is available, loading the named object library if needed.
    ''' </summary>
    Public Function ObjectAvailable(
        sis As Desktop,
        objectType As String,
        objectName As String) _
            As Boolean

        Dim bAvailable As Boolean = False
        Dim strCatalog As String = Nothing

        Try

            ' If the catalog cannot be read, the message is shown and False is returned without
            ' trying to load the library.
            strCatalog = sis.NolCatalog(objectType, 0)

        Catch ex As Exception

            sis.ShowUI(
                ResourceStrings.fb(480913058),
                String.Format(ResourceStrings.fb(480905690), ex.Message.Replace(ResourceStrings.fb(480913850), ResourceStrings.fb(480913794))))

            Return False

        End Try

        ' The catalog is a tab-separated list of names, and names are matched exactly, including
        ' case.
        For Each strName As String In strCatalog.Split(ControlChars.Tab)

            If strName = objectName Then

                bAvailable = True
                Exit For

            End If

        Next

        If Not bAvailable Then

            Dim strNolPath As String = RoutingHelpers.GetExecutingAssemblyPathPart() & ResourceStrings.fb(480905489)

            If File.Exists(strNolPath) Then

                Dim bInsert As Boolean = True

                'check whether the library is already loaded
                For iNolIndex As Integer = 0 To sis.GetNumNol() - 1

                    ' Library paths are compared ignoring case, so the same file is not inserted
                    ' twice.
                    If sis.GetStr(8, iNolIndex, ResourceStrings.fb(480912744)).ToUpper() = strNolPath.ToUpper() Then

                        bInsert = False
                        Exit For

                    End If

                Next

                If bInsert Then

                    Try

                        sis.NolInsert(strNolPath, 0, -1)
                        sis.SetSystemVariable(ResourceStrings.fb(480905596), ResourceStrings.fb(480905558) & strNolPath)

                        ' After the library is inserted, the catalog is read again to confirm the
                        ' object is now available. Any failure during this leaves the result
                        ' False.
                        strCatalog = sis.NolCatalog(objectType, 0)

                        For Each strName As String In strCatalog.Split(ControlChars.Tab)

                            If strName = objectName Then

                                bAvailable = True
                                Exit For

                            End If

                        Next

                    Catch
                    End Try

                End If

            End If

        End If

        Return bAvailable

    End Function


#End Region

#Region " Validation "

    ''' <summary>
    ''' Checks that the options on the form are complete.
    ''' </summary>
    Private Function ValidateInputs() As Boolean

        Dim bValid As Boolean = True

        'a destination type must be chosen
        If Not radioButtonExcludeAddress.Checked And Not radioButtonWaypointAddress.Checked And Not radioButtonExcludeBusinessName.Checked And Not radioButtonExculdeWaypointNearbyAddress.Checked Then

            bValid = False

        End If

        'a location type must be chosen
        If Not radioButtonWaypointBusinessName.Checked And Not radioButtonWaypointNearbyAddress.Checked Then

            bValid = False

        End If

        If radioButtonWaypointNearbyAddress.Checked And (OverlayNameTextBox.Text = String.Empty Or comboWaypointAddresses.SelectedIndex = -1) Then

            bValid = False

        End If

        ' Text still equal to the default title counts as no postcode entered.
        If radioButtonExcludeBusinessName.Checked And labelExcludeAddress.Text = _defaultTitle Then

            bValid = False

        End If

        If radioButtonWaypointAddress.Checked Then

            Dim coordinateMatch As Match = Regex.Match(textBoxWaypointExcludeAddress.Text, _distancePattern, RegexOptions.IgnoreCase)

            ' _endX and _endY are only updated when the coordinates match the pattern. On a failed
            ' match they keep their earlier values.
            If coordinateMatch.Success Then

                _endX = Double.Parse(coordinateMatch.Groups(ResourceStrings.fb(480917362)).Value)
                _endY = Double.Parse(coordinateMatch.Groups(ResourceStrings.fb(480917370)).Value)

            Else

                bValid = False

            End If

        End If

        Return bValid

    End Function

    ''' <summary>
    ''' Checks that enough locations have been added.
    ''' </summary>
    Private Function HasLocations() As Boolean

        Dim bHasLocations As Boolean = False

        If radioButtonExculdeWaypointNearbyAddress.Checked Then

            ' The locations destination needs at least two rows, while the other destination types
            ' need at least one.
            bHasLocations = dataGridViewStops.RowCount > 1

        Else

            bHasLocations = dataGridViewStops.RowCount > 0

        End If

        Return bHasLocations

    End Function

#End Region

#Region " WizardEventHandlers "

    ''' <summary>
    ''' Handles the confirm event when the page is confirmed.
    ''' </summary>
    Private Sub OnWizardConfirm(
            sender As Object,
            e As WizardPageConfirmEventArgs) Handles PageRoute.Commit

        Dim bCancel As Boolean = False

        Try

            _desktop = _sisApplication.TakeoverDesktop()

            If RoutingExpressions.GetSelectedRoutingExpression(
                tabControlStart,
                _routingEngine,
                _expressionName,
                _expression,
                _units) Then

                If RoutingHelpers.ValidateSpatialFilter(
                    _desktop,
                    comboSpatialFilter,
                    _spatialFilter) Then

                    ' Only this expression type needs an existing list. For other types the list
                    ' name is neither checked nor stored.
                    If _routingEngine = ResourceStrings.fb(480911839) Then

                        _activeStep = RoutingHelpers.FindOverlayIndexByName(
                            _desktop,
                            textBoxStartAddress.Text)

                        ' -1 means no list has the name in textBoxStartAddress, so the page is not
                        ' confirmed.
                        If _activeStep = -1 Then

                            _desktop.ShowUI(
                                ResourceStrings.fb(480913058),
                                ResourceStrings.fb(480905566))

                            bCancel = True

                        Else

                            'store the list name in the profile
                            _desktop.SetProfileStr(
                                ResourceStrings.fb(480912757),
                                textBoxStartAddress.Text)

                        End If

                    End If

                Else

                    bCancel = True

                End If

            Else

                _desktop.ShowUI(
                    ResourceStrings.fb(480913058),
                    ResourceStrings.fb(480913072))

                bCancel = True

            End If

        Catch

            ' Any exception while confirming keeps the wizard on this page.
            bCancel = True

        End Try

        If Not IsNothing(_desktop) Then

            _desktop.Dispose()

        End If

        If bCancel Then

            'flags to the UI not to execute the next page
            e.Cancel = True

        End If

    End Sub

#End Region

End Class
