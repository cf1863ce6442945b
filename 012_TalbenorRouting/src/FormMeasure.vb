' Measures a route between two points picked on the map, using the routing expression, spatial
' filter and turn network chosen in the dialog. On load it sets up the routing panel and turns off
' the temporary overlay option when there is no physical data key or the routing tree level is
' below 3. Measuring validates the inputs, hides the form and collects a start and an end point
' through the Desktop. It then calls FindRoute and stores the formatted measurement in
' Loader.RouteCostMessage. The two overlay checkboxes clear each other, and the checkbox states,
' spatial filter, turn network, engine and expression name are saved as profile strings.
Imports Newtonsoft.Json
Imports Talbenor.SIS.GisLink.Library

Public Class FormMeasure
    ''' <summary>
    ''' Holds the Desktop passed to the constructor; every property read and write, pick, route call
    ''' and message in this form goes through it.
    ''' </summary>
    Private m_Sis As Desktop

    Public Sub New(ByVal Sis As Desktop)

        Me.InitializeComponent()

        'init members etc.
        m_Sis = Sis
        ' Cleared here because it is only set when a route is found, so a cancelled or failed run
        ' leaves no message from an earlier measurement.
        Loader.RouteCostMessage = String.Empty

    End Sub

    Private Sub FormMeasure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        RoutingHelpers.InitialiseRoutingPanel(m_Sis, RoutingCommand.MeasureSection, Me)

        Dim lPhysicalDataKey As Integer = m_Sis.GetInt(4, 0, "PhysicalDataKey")
        ' Stays 0 when the key is -1, so a missing key and a shallow tree fail the same check
        ' below; for example, key 7 with level 2 disables the checkbox.
        Dim lMaxTreeLevel As Integer = 0
        If lPhysicalDataKey <> -1 Then lMaxTreeLevel = m_Sis.GetInt(5, lPhysicalDataKey, "RoutingTreeLevel")

        If lPhysicalDataKey = -1 Or lMaxTreeLevel < 3 Then
            ' Unchecking before disabling raises CheckedChanged, which writes the false state to
            ' the profile.
            If TemporaryOverlayCheck.Checked Then TemporaryOverlayCheck.Checked = False
            TemporaryOverlayCheck.Enabled = False
        End If

    End Sub

    Private Sub FormMeasure_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ExpressionTree.Focus()

    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click

        'close screen
        Me.Close()

    End Sub

    Private Sub MeasureButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MeasureButton.Click

        Dim dRouteMsmt As Double
        Dim dCalibratedMsmt As Double
        Dim iRouteOverlay As Short
        Dim pickResult As Integer

        Dim strEngine As String = String.Empty
        Dim strExpression As String
        Dim strExpressionName As String = String.Empty
        strExpression = String.Empty
        Dim strUnits As String = String.Empty
        Dim strSpatialFilter As String = String.Empty

        'get any helper routine and package
        If RoutingExpressions.GetSelectedRoutingExpression(OptionTabs, strEngine, strExpressionName, strExpression, strUnits) = False Then
            m_Sis.ShowUI("Error", "Invalid routing expression.")
            Exit Sub
        End If

        ' A False result ends the handler here without showing any message.
        If RoutingHelpers.ValidateSpatialFilter(m_Sis, SpatialFilterCombo, strSpatialFilter) = False Then Exit Sub

        ' With the SIS engine, the overlay name in the text box must resolve to an overlay index;
        ' -1 means no match.
        If strEngine = "SIS" And RoutingHelpers.FindOverlayIndexByName(m_Sis, OverlayTextBox.Text) = -1 Then
            m_Sis.ShowUI("Error", "You can only specify a restriction expression for the Routing tree.")
            Exit Sub
        End If

        ' The form stays hidden while the user picks on the map, and every path from here on
        ' closes it.
        Me.Visible = False

        'set the snap type for the initial route point to none
        With m_Sis
            ' The first point is picked with no snapping.
            .SetStr(2, 0, "RoutePtSnapType", "None")
            .SetInt(2, 0, "RoutePtNumeric1", 0)
        End With

        Dim xs, ys, zs As Double
        'acquire the first point
        While True
            pickResult = m_Sis.GetPosEx(xs, ys, zs)
            ' A result of 3 accepts the point, 0 resets the snap settings and abandons the
            ' measurement, and any other value repeats the pick.
            If pickResult = 3 Then Exit While
            If pickResult = 0 Then
                m_Sis.SetStr(2, 0, "RoutePtSnapType", String.Empty)
                m_Sis.SetInt(2, 0, "RoutePtNumeric1", 0)
                Me.Close()
                Exit Sub
            End If
        End While

        'set the snap type for the last route point relative to the first one
        m_Sis.SetStr(2, 0, "RoutePtPosition", CStr(xs) & "," & CStr(ys) & "," & CStr(zs))
        ' The second pick snaps to the minimum cost point relative to the stored first position; a
        ' first pick at 10, 20, 0 is stored as "10,20,0".
        m_Sis.SetInt(2, 0, "RoutePtNumeric1", 1)
        m_Sis.SetStr(2, 0, "RoutePtSnapType", "Min Cost Point")

        Dim xe, ye, ze As Double
        'acquire the last point
        While True
            pickResult = m_Sis.GetPosEx(xe, ye, ze)
            If pickResult = 3 Then Exit While
            If pickResult = 0 Then
                m_Sis.SetStr(2, 0, "RoutePtSnapType", String.Empty)
                m_Sis.SetInt(2, 0, "RoutePtNumeric1", 0)
                Me.Close()
                Exit Sub
            End If
        End While

        ' Once both points are picked, the snap settings go back to empty and 0, the same values
        ' used on the cancel paths.
        m_Sis.SetStr(2, 0, "RoutePtSnapType", String.Empty)
        m_Sis.SetInt(2, 0, "RoutePtNumeric1", 0)

        Cursor = Cursors.WaitCursor
        ' Read before the Try so that the no-route branch and the Catch can remove the overlay.
        iRouteOverlay = CShort(m_Sis.GetInt(4, 0, "RoutingOverlay"))
        If InternalOverlayCheck.Checked Then
            ' The overlay index passed here is then set as the physical data key and given map
            ' number 0 and the default profile name.
            m_Sis.CreateInternalOverlay(RouteMsmtOverlay, iRouteOverlay)
            m_Sis.SetInt(4, 0, "PhysicalDataKey", iRouteOverlay)
            m_Sis.SetInt(5, iRouteOverlay, "RoutingMapNo", 0)
            m_Sis.SetStr(5, iRouteOverlay, "RoutingMapDef", RoutingHelpers.DefaultProfileName)
        End If

        Try
            ' The segment label combines the engine, whether either overlay option is on, the
            ' resolved turn network index and the spatial filter.
            Dim strResult As String = m_Sis.FindRoute(xs, ys, zs, xe, ye, ze, _
                                              strExpression, _
                                              RoutingHelpers.BuildSegmentLabel(strEngine, TemporaryOverlayCheck.Checked Or InternalOverlayCheck.Checked, _
                                                                  RoutingHelpers.FindOverlayIndexByName(m_Sis, OverlayTextBox.Text), strSpatialFilter))

            ' On success this fills both the route and calibrated measurements; False takes the
            ' no-route branch.
            If RoutingHelpers.TryReadRouteSummary(strEngine, strResult, dRouteMsmt, dCalibratedMsmt) Then

                'store measured distance for later dialog display
                Loader.RouteCostMessage = RoutingHelpers.FormatMeasurement(m_Sis, strExpression, strUnits, dRouteMsmt, dCalibratedMsmt)
                ' The map item properties are written only when the route is kept on an overlay,
                ' and UpdateItem runs once after all of them are set.
                If TemporaryOverlayCheck.Checked Or InternalOverlayCheck.Checked Then
                    m_Sis.SetStr(0, 0, "RoutingMapDef", RoutingHelpers.DefaultProfileName)

                    ' The title uses the stored message with every " @ " removed.
                    m_Sis.SetStr(0, 0, "RoutingMapTitleCostType", Loader.RouteCostMessage.Replace(" @ ", String.Empty))

                    'set the measured distances
                    m_Sis.SetFlt(0, 0, "RoutingDistanceAlongPath", dRouteMsmt)
                    m_Sis.SetFlt(0, 0, "RoutingCalibratedDistanceAlongPath", dCalibratedMsmt)

                    m_Sis.UpdateItem()
                End If
            Else
                ' The cursor is restored before the error message so the wait cursor does not stay
                ' up during it.
                Cursor = Cursors.Default
                m_Sis.ShowUI("Error", "No Route Found")

                If InternalOverlayCheck.Checked Then
                    ' Removes the internal overlay when no route was produced.
                    m_Sis.RemoveOverlay(iRouteOverlay)
                End If

            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            m_Sis.ShowUI("Error", String.Format("{0} execution failed : {1}", " @ ", ex.Message.Replace("GISLINKERR:", "")))

            If InternalOverlayCheck.Checked Then
                m_Sis.RemoveOverlay(iRouteOverlay)
            End If

        End Try

        Cursor = Cursors.Default

        ' These run after the Try, so the engine and expression name are saved even when no route
        ' was found or FindRoute threw.
        m_Sis.SetProfileStr(ProfileKeys.Engine, strEngine)
        m_Sis.SetProfileStr(ProfileKeys.ExpressionName, strExpressionName)

        Me.Close()

    End Sub

    Private Sub TemporaryOverlayCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemporaryOverlayCheck.CheckedChanged
        ' The profile records this checkbox state. Checking it clears the internal overlay option,
        ' and the internal handler does the reverse, so at most one of the two stays checked.
        Dim strSaveRouteAsItem As String = SaveRouteOnMapFalse
        If TemporaryOverlayCheck.Checked Then
            strSaveRouteAsItem = SaveRouteOnMapTrue
        End If

        m_Sis.SetProfileStr(ProfileKeys.TemporaryOverlay, strSaveRouteAsItem)

        If TemporaryOverlayCheck.Checked Then
            ' Unchecking the internal option raises its handler, which also writes the false value
            ' under the same key as the next line.
            InternalOverlayCheck.Checked = False
            m_Sis.SetProfileStr("Create Route Map Item on Overlay for Measure Point to Point", SaveRouteOnMapFalse)
        End If
    End Sub

    Private Sub InternalOverlayCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InternalOverlayCheck.CheckedChanged

        If InternalOverlayCheck.Checked = True Then
            m_Sis.SetProfileStr("Create Route Map Item on Overlay for Measure Point to Point", SaveRouteOnMapTrue)
        Else
            m_Sis.SetProfileStr("Create Route Map Item on Overlay for Measure Point to Point", SaveRouteOnMapFalse)
        End If

        If InternalOverlayCheck.Checked Then
            TemporaryOverlayCheck.Checked = False
            m_Sis.GetProfileStr(ProfileKeys.TemporaryOverlay, SaveRouteOnMapFalse)
        End If
    End Sub

    Private Sub OptionTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptionTabs.SelectedIndexChanged
        ' This compares with ExpressionTab's Tag, "SIS".
        If OptionTabs.SelectedTab.Tag = "SIS" Then ExpressionTree.Focus()
    End Sub

    Private Sub SpatialFilterCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SpatialFilterCombo.SelectedIndexChanged
        Dim strSpatialFilter As String = String.Empty

        ' Index 0 means no filter and is saved as an empty string.
        If SpatialFilterCombo.SelectedIndex > 0 Then
            strSpatialFilter = SpatialFilterCombo.SelectedItem.ToString
        End If

        m_Sis.SetProfileStr(ProfileKeys.SpatialFilter, strSpatialFilter)
    End Sub

    Private Sub ExpressionTree_DrawNode(ByVal sender As Object, ByVal e As DrawTreeNodeEventArgs) Handles ExpressionTree.DrawNode

        'draw selected node in blue when focus lost
        If (e.State And TreeNodeStates.Selected) <> 0 And Not ExpressionTree.Focused Then
            ' A change of colour repaints the node, so it is set only when it differs.
            If e.Node.ForeColor <> System.Drawing.Color.Blue Then e.Node.ForeColor = System.Drawing.Color.Blue
            ' Both branches draw with default rendering; the only difference is that a selected
            ' node shown while the tree lacks focus is kept blue.
            e.DrawDefault = True
        Else
            e.DrawDefault = True
        End If

    End Sub

    ''' <summary>
    ''' Works with DrawNode: the previous node goes back to black and the new one turns blue, so the
    ''' selection stays visible after focus leaves the tree.
    ''' </summary>
    Private Sub ExpressionTree_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles ExpressionTree.BeforeSelect

        'reset forecolor of previously selected node
        If Not IsNothing(ExpressionTree.SelectedNode) Then ExpressionTree.SelectedNode.ForeColor = System.Drawing.Color.Black

        'draw selected node in blue
        e.Node.ForeColor = System.Drawing.Color.Blue

    End Sub

    Private Sub PickOverlayButton_Click(sender As Object, e As EventArgs) Handles PickOverlayButton.Click
        ' An exception from the pick, the JSON parse or the lookups ends the handler with no
        ' message; the profile is written only after the text box has been updated.
        Try

            Dim iNetwork As Integer = RoutingHelpers.FindOverlayIndexByName(m_Sis, OverlayTextBox.Text)

            Dim strWhereClause As String = "Routing"
            ' With no matching network the filter is just "Routing"; index 4 gives "Routing Turn
            ' Network = '4' ".
            If iNetwork <> -1 Then strWhereClause = String.Format("Routing Turn Network = '{0}' ", iNetwork)

            ' ShowUI returns JSON, which is parsed into a PickResponse; its PickedOverlay is then
            ' converted to an integer overlay index.
            Dim response As RoutingHelpers.PickResponse = JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(m_Sis.ShowUI("OverlayPickCommand", strWhereClause))

            Dim pickedOverlay As Integer = Convert.ToInt32(response.PickedOverlay)

            ' The text box shows the picked overlay's turn network name, which is also saved to
            ' the profile.
            OverlayTextBox.Text = m_Sis.GetStr(5, pickedOverlay, "RoutingTurnNetwork")
            m_Sis.SetProfileStr("RoutingTurnNetwork", OverlayTextBox.Text)
        Catch

        End Try
    End Sub

End Class
