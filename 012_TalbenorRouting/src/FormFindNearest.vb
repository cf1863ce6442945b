' A dialog that finds the nearest items of a chosen cost overlay to one start location by running
' a route matrix through the host desktop, then marks the ranked results as points on a results
' overlay. Load restores the saved choices from the profile and keeps the Run button tied to the
' search radius being a positive number. Run saves the inputs and takes the start from the single
' selected item or from a digitised point. It then builds the from and to lists on temporary
' overlays, calls RouteMatrix and stores every returned route in a temporary RouteCostDatabase. It
' ranks the results there, draws numbered markers, and removes or keeps the overlays it created.
Imports System.ComponentModel
Imports System.Text
Imports Talbenor.SIS.GisLink.Library
Imports Newtonsoft.Json

''' <summary>
''' A single form that reads and writes all of its map, list and profile state through the host
''' desktop object passed to the constructor.
''' </summary>
Public Class FormFindNearest
    ''' <summary>
    ''' Host desktop that every overlay, list, selection and profile call in this form goes through.
    ''' </summary>
    Dim _sis As Desktop

    ''' <summary>
    ''' Holds the last tolerance value parsed when the tolerance box loses focus; RouteMatrix
    ''' receives the box text instead.
    ''' </summary>
    Private tolerance As Double

    Public Sub New(ByVal Sis As Desktop)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _sis = Sis

        ' Resets the shared route cost message, which only a successful run sets again.
        Loader.RouteCostMessage = String.Empty

    End Sub

    Private Sub FormFindNearest_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The shared helper sets up the routing panel for the FindNearest command before this form
        ' restores its own fields.
        Call RoutingHelpers.InitialiseRoutingPanel(_sis, RoutingCommand.FindNearest, Me)

        Dim str As String = _sis.GetProfileStr(KeyProFindNearestCostOverlayName, String.Empty)
        ' The saved overlay name is restored only if an overlay of that name still exists; -1
        ' means the lookup found none.
        If Not RoutingHelpers.FindOverlayIndexByName(_sis, str) = -1 Then
            TextBoxName.Text = str
        End If

        TextBoxRadius.Text = _sis.GetProfileStr(KeyProFindNearestSearchRadius, String.Empty)

        ' Using the selection is possible only when exactly one item is selected, because Run
        ' reads the start from item 0 of the selection.
        If _sis.GetNumSel() = 1 Then

            CheckBoxUseSelection.Enabled = True

        End If

        CheckBoxKeepResults.Checked = _sis.GetProfileStr(KeyProFindNearestCreatePoint, PROFILE_NO) = PROFILE_YES

        ' The saved count is read back as text and converted; SaveParameters writes it with
        ' Decimal.ToString.
        NumericUpDownCount.Value = Convert.ToInt32(_sis.GetProfileStr(KeyProFindNearestMaxItems, PROFILE_DEFAULT_MULTIPLE_SOLUTION_COUNT))

        ' Sets the initial Run state from the restored radius without showing any warning.
        ButtonRun.Enabled = IsSearchRadiusValid(False)

    End Sub

    Private Sub FormFindNearest_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        TreeViewExpressions.Focus()

    End Sub

    Private Sub FormFindNearest_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' Runs on every close, both after Run and after Cancel, so the scratch list is emptied and
        ' the display flag is set back in either case.
        Call RoutingHelpers.ClearListSafely(_sis, ListScratch)
        Call RoutingHelpers.SetDisplayFlag(_sis, True)

    End Sub

    Private Sub TreeViewExpressions_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeViewExpressions.DrawNode

        'Support for the multi-select colouring of TreeNodes.
        If (e.State And TreeNodeStates.Selected) <> 0 And Not TreeViewExpressions.Focused Then
            ' While the tree lacks focus, the selected node is kept blue to show it is still
            ' selected. A change of colour repaints the node, so it is set only when it differs.
            If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
            e.DrawDefault = True
        Else
            ' Both branches let the default renderer draw the node; only the fore colour chosen
            ' above differs.
            e.DrawDefault = True
        End If

    End Sub

    Private Sub TreeViewExpressions_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeViewExpressions.BeforeSelect

        ' The previously selected node goes back to black before the new one turns blue, so this
        ' handler leaves only one blue node.
        If Not IsNothing(TreeViewExpressions.SelectedNode) Then

            'Remove the 'other' high light colouring.
            TreeViewExpressions.SelectedNode.ForeColor = Color.Black
        End If

        'Support for the multi-select colouring of TreeNodes.
        e.Node.ForeColor = Color.Blue

    End Sub

    Private Sub ButtonBrowseNetworkOverlay_Click(sender As Object, e As EventArgs) Handles ButtonBrowseNetworkOverlay.Click

        Try
            Dim overlayID As Integer = RoutingHelpers.FindOverlayIndexByName(_sis, TextBoxNetworkOverlay.Text)

            ' When the typed name matches no overlay, the picker gets the select-first option
            ' instead of a starting overlay id.
            Dim extraInfos As String = P_EXTRA_INF_SELECT_FIRST
            If overlayID <> -1 Then
                extraInfos = String.Format(P_OVERLAY_ID, overlayID)
            End If

            ' The picker's reply is JSON; a cancel or a reply that cannot be parsed throws, and
            ' the Catch leaves the box and the profile unchanged.
            Dim result As RoutingHelpers.PickResponse = JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(_sis.ShowUI(P_DATABASE_PICK, extraInfos))

            Dim objId As Integer = Convert.ToInt32(result.PickedOverlay)

            ' Shows the picked overlay's name and saves it, so the box always holds a name that
            ' the later lookup by name can resolve.
            TextBoxNetworkOverlay.Text = _sis.GetStr(5, objId, KeyDatName)

            _sis.SetProfileStr(KeyProFindNearestNetworkOverlay, TextBoxNetworkOverlay.Text)

        Catch error_variable As Exception
            Return
        End Try

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        Me.Close()

    End Sub

    Private Sub ButtonRun_Click(sender As Object, e As EventArgs) Handles ButtonRun.Click

        Dim engine As String = String.Empty
        Dim expressionName As String = String.Empty

        Dim expression As String = String.Empty

        Dim units As String = String.Empty

        Dim spatialFilter As String = String.Empty

        ' This fills engine, expressionName, expression and units by reference. The spatial filter is
        ' validated only for the default network expression.
        If RoutingExpressions.GetSelectedRoutingExpression(TabsMain, engine, expressionName, expression, units) Then
            'Route a single chosen expression.
            If engine = PROFILE_DEFAULT_NETWORK_EXPRESSION AndAlso Not RoutingHelpers.ValidateSpatialFilter(_sis, ComboBoxSpatialFilter, spatialFilter) Then
                Return
            End If
        Else

            'Routing expression selection required.
            _sis.ShowUI(P_ERROR_SID, P_ROUTE_EXPRESSION_BUT)
            Return
        End If

        ' The radius is checked again with warnings shown, because a change of selection or a pick
        ' does not update the Run button.
        If IsSearchRadiusValid(True) = True Then

            Call SaveParameters(engine, expressionName)

            ' The form is hidden before the point prompt and is closed once the run finishes.
            Me.Visible = False

            Dim x As Double = 0
            Dim y As Double = 0
            Dim z As Double = 0

            If CheckBoxUseSelection.Checked Then
                _sis.OpenSel(0)
                ' With great-circle routing the selected item's longitude and latitude are read;
                ' otherwise its X and Y columns are read.
                If RoutingHelpers.UseGreatCircle Then
                    x = _sis.GetFlt(0, 0, KeyColLongitude)
                    y = _sis.GetFlt(0, 0, KeyColLatitude)
                Else
                    x = _sis.GetFlt(0, 0, KeyColX)
                    y = _sis.GetFlt(0, 0, KeyColY)
                End If
            Else

                'Prompt for a start point.
                _sis.SetStr(2, 0, KeyProType, PROFILE_POINT)
                ' Snapping is turned off while the user digitises the start point.
                _sis.SetInt(2, 0, KeyProSnap, 0)

                While True
                    ' A result of 3 leaves the loop with x, y and z filled; 0 clears the prompt
                    ' settings and abandons the run; any other result prompts again.
                    Select Case _sis.GetPosEx(x, y, z)

                        Case 3

                            Exit While

                        Case 0

                            _sis.SetStr(2, 0, KeyProType, String.Empty)
                            _sis.SetInt(2, 0, KeyProSnap, 0)
                            Return

                    End Select
                End While

            End If

            'Create a view on the temp overlay to locate objects to find nearest matrix from.
            Dim createOverlayID As Integer = _sis.GetInt(4, 0, KeyDatOverlayCount)

            ' The overlay count read before creation is the index passed here, and the same index
            ' is later removed as the temporary overlay.
            _sis.CreateInternalOverlay(OverlayFindNearestFromView, createOverlayID)

            ' The new overlay is made the default so the start point created below is placed on
            ' it.
            _sis.SetInt(4, 0, KeyDatDefaultOverlay, createOverlayID)

            If CheckBoxUseSelection.Checked Then

                'Use the selected item's position.
                _sis.OpenSel(0)

                ' With a selection, the origin helpers give the start coordinates while the
                ' selection is open.
                _sis.CreatePoint(RoutingHelpers.GetOriginEasting(_sis), RoutingHelpers.GetOriginNorthing(_sis), 0.0, String.Empty, 0.0, 1.0)

            Else

                'User digitised a point to find from.
                _sis.CreatePoint(x, y, z, String.Empty, 0.0, 1.0)

            End If

            'Commit the temporary overlay.
            _sis.UpdateItem()

            'Create a list on the pending overlay.
            _sis.AddToList(ListFindNearestFromView)

            ' Every item of the named cost overlay becomes a destination in the to list.
            Dim targetOverlayID As Integer = RoutingHelpers.FindOverlayIndexByName(_sis, TextBoxName.Text)
            _sis.CreateListFromOverlay(targetOverlayID, ListFindNearestToView)

            'Make a 'view only' overlay view.
            Dim createOverlayView As Integer = _sis.GetInt(4, 0, KeyDatOverlayCount)
            ' A second internal overlay is made in the same way to receive the results named by
            ' OverlayFindNearestResults.
            _sis.CreateInternalOverlay(OverlayFindNearestResults, createOverlayView)
            _sis.SetInt(4, 0, KeyDatDefaultOverlay, createOverlayView)

            Dim json As String = String.Empty
            Dim routeDB As RouteCostDatabase = Nothing
            Dim outputOverlayRemoved As Boolean = False

            Try
                'Perform the Matrix function.
                json = _sis.RouteMatrix(ListFindNearestFromView,
                                        ListFindNearestToView,
                                        expression,
                                        RoutingHelpers.BuildInstructionText(engine,
                                                                            TextBoxRadius.Text,
                                                                            TextBoxTolerance.Text,
                                                                            CheckBoxOneWay.Checked,
                                                                            RoutingHelpers.FindOverlayIndexByName(_sis, TextBoxNetworkOverlay.Text),
                                                                            spatialFilter, P_FIND_NEAREST, P_FIND_NEAREST,
                                                                            OverlayFindNearestResults))

                ' An empty reply or the not-licensed marker is treated as no costs, so the results
                ' overlay is removed in the Else branch.
                If (Not String.IsNullOrWhiteSpace(json)) And (Not json = FEATURE_NOT_LICENSED) Then

                    ' Results are staged in a temporary database; a construction error is
                    ' reported, but processing still goes on.
                    routeDB = New RouteCostDatabase(RouteCostDbName)

                    'Report any thrown exceptions.
                    If Not IsNothing(routeDB.LastException) Then Call _sis.ShowUI(P_ERROR_SID, P_ROUTE_DB_ERROR)

                    'Route and assign costs to locations.
                    routeDB.TransactionStart()

                    Dim deserialized As RoutingHelpers.MatrixResponse = JsonConvert.DeserializeObject(Of RoutingHelpers.MatrixResponse)(json)

                    ' Every matrix route is stored as one start, end, cost and distance record
                    ' inside a single transaction, which is committed after the loop.
                    For Each route As RoutingHelpers.RouteMatrixEntry In deserialized.Routes

                        '
                        'Insert "Start"/"End" and total Cost & Distance data into a temporary database
                        '
                        routeDB.InsertRouteCostRecord(route.StartReference, route.EndReference, CDbl(route.Cost), CDbl(route.Distance))
                    Next

                    routeDB.TransactionCommit()

                    '
                    ' Read the nearest Node ID and its route cost details.
                    Dim DT As DataTable = routeDB.GetFindNearestResults(Convert.ToInt32(NumericUpDownCount.Value))

                    ' Builds one filter from all ranked rows, so a single scan of the results
                    ' overlay finds every ranked item.
                    Dim targetValue As String = CreateNumericExpression(DT)

                    'Remove selection and save current highlighted list.
                    _sis.ScanOverlay(ListFindNearestHighlights, createOverlayView, String.Empty, String.Empty)

                    ' The first, unfiltered scan fills the highlight list from the results
                    ' overlay; this filtered scan counts the ranked items found.
                    Dim itemsFound As Integer = _sis.ScanOverlay(ListFindNearestResults, createOverlayView, targetValue, String.Empty)

                    'Add items to the current highlight list.
                    _sis.CombineLists(ListFindNearestHighlights, ListFindNearestHighlights, ListFindNearestResults, 4)

                    ' The highlight list is only needed for the combine step above and is deleted
                    ' straight away.
                    RoutingHelpers.DeleteSafely(_sis, ListFindNearestHighlights)

                    If itemsFound = 1 Then

                        'All nodes snapped to one line (junction).
                        _sis.OpenList(ListFindNearestResults, 0)
                        ' With a single hit only that item joins the points list and gets the
                        ' route profile, the expression and the first marker.
                        _sis.AddToList(ListFindNearestPoints)
                        _sis.SetStr(0, 0, KeyColRouteProfile, RoutingHelpers.DefaultProfileName)
                        _sis.SetStr(0, 0, KeyColItem, expression)
                        RoutingHelpers.DrawRouteMarkers(_sis, ActionSelectPointInFocus, P_OVERLAY_NAME)

                    ElseIf itemsFound > 1 Then

                        'Nodes each have their own point location.
                        For i = 0 To DT.Rows.Count - 1

                            ' Each ranked row is looked up on its own by its start and end
                            ' reference, so the rows are marked in rank order.
                            Dim found As Integer = _sis.ScanOverlay(ListTerminalPoint, createOverlayView, GetNumericExpression(DT, i), String.Empty)

                            If found = 1 Then
                                _sis.OpenList(ListTerminalPoint, 0)
                                ' Only the first ranked point joins the points list, so keeping
                                ' the results later selects just the nearest one.
                                If i = 0 Then
                                    _sis.AddToList(ListFindNearestPoints)
                                End If
                                ' Ranks are stored starting at 1, so row 0 gets index 1, row 1
                                ' gets index 2 and so on.
                                _sis.SetInt(0, 0, KeyColIndex, i + 1)
                                _sis.SetStr(0, 0, KeyColRouteProfile, RoutingHelpers.DefaultProfileName)
                                _sis.SetStr(0, 0, KeyColItem, expression)
                                ' Rank 1 gets the focus selection command and the plain overlay
                                ' name; the other ranks get no selection command and a description
                                ' built from their rank.
                                RoutingHelpers.DrawRouteMarkers(_sis, GetPointSelectionCommand(i + 1), GetPointDescriptionCommand(i + 1))
                                ' The terminal list is emptied each time, so the next row's scan
                                ' starts with an empty list.
                                _sis.EmptyList(ListTerminalPoint)
                            Else
                                ' The message is formatted with the zero-based row number i.
                                _sis.ShowUI(P_MESSAGE_SID, String.Format(P_LOCATED_NO_ITEMID, i))
                            End If
                        Next
                    End If

                    'Clear the results list.
                    RoutingHelpers.ClearListSafely(_sis, ListFindNearestResults)

                    'Display the calculated routing costs.
                    Loader.RouteCostMessage = P_INFO_TEXT & RoutingHelpers.FormatMeasurement(_sis, expression, units, CDbl(DT.Rows(0)(2)), CDbl(DT.Rows(0)(3)))

                    'Enable the route directions display.
                    Loader.ShowDirections = True

                    ' On success the temporary database is deleted once the message is built; on
                    ' failure the Catch deletes it if it was created.
                    routeDB.Delete()

                Else

                    'The nearest matrix returned no data.
                    _sis.ShowUI(P_ERROR_SID, P_MATRIX_RETURNS_NO_COSTS_BETWEEN_THE_SPECIFIED_STARTS_AND_ENDS)

                    'Remove the output overlay.
                    _sis.RemoveOverlay(createOverlayView)
                    ' Marks the results overlay as already removed so that the not-kept branch
                    ' below does not remove an overlay again.
                    outputOverlayRemoved = True

                End If

            Catch ex As Exception

                'Unable to find route
                _sis.ShowUI(P_ERROR_SID, String.Format(P_EXTRA_INF_ERROR, ex.Message.Replace(P_COMMA, P_EMPTY)))

                If Not IsNothing(routeDB) Then routeDB.Delete()

            End Try

            ' The from and to lists are emptied whether the matrix succeeded or failed.
            _sis.EmptyList(ListFindNearestFromView)
            _sis.EmptyList(ListFindNearestToView)

            ' Remove temp overlay.
            _sis.RemoveOverlay(createOverlayID)

            ' Keeping results leaves the results overlay in place and selects the first ranked
            ' point, if one was recorded.
            If CheckBoxKeepResults.Checked = True Then

                If RoutingHelpers.GetListSizeSafely(_sis, ListFindNearestPoints) > 0 Then

                    'Select the points created on the network.
                    _sis.DeselectAll()
                    _sis.OpenList(ListFindNearestPoints, 0)
                    _sis.SelectItem()
                    _sis.EmptyList(ListFindNearestPoints)
                End If
            Else

                ' Remove output overlay.
                If Not outputOverlayRemoved Then _sis.RemoveOverlay(createOverlayView - 1)
                ' Without kept results the directions display is turned off again, even after a
                ' successful run set it on.
                Loader.ShowDirections = False

            End If

            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Rank 1 always gets P_OVERLAY_NAME; any other rank is matched on the end of its decimal text
    ''' against the suffix constants in order, and the first match wins. A rank that matches no
    ''' suffix uses P_OVERLAY_NAME_0.
    ''' </summary>
    Private Function GetPointDescriptionCommand(ByVal level As Integer) As String

        Select Case level
            Case 1 : Return P_OVERLAY_NAME
            Case Else :
                If level.ToString().EndsWith(PROFILE_DEFAULT_MULTIPLE_SOLUTION_COUNT) Then

                    Return String.Format(P_OVERLAY_NAME_1, level)

                ElseIf level.ToString().EndsWith(P_LEVEL_SUFFIX_2) Then

                    Return String.Format(P_OVERLAY_NAME_2, level)

                ElseIf level.ToString().EndsWith(P_LEVEL_SUFFIX_3) Then

                    Return String.Format(P_OVERLAY_NAME_3, level)

                Else

                    Return String.Format(P_OVERLAY_NAME_0, level)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Only rank 1 gets a selection command; every other rank gets an empty string.
    ''' </summary>
    Private Function GetPointSelectionCommand(ByVal level As Integer) As String

        Select Case level
            Case 1 : Return ActionSelectPointInFocus
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Joins every row's end reference into one item filter, using only the first row's start
    ''' reference. For example, rows (A, 10), (A, 20) and (A, 30) format 10 with ItemIDExpression,
    ''' then 20 and 30 with ItemExtraIDExpression, and the joined text is wrapped with start A. An
    ''' empty table gives an empty start and an empty list.
    ''' </summary>
    Private Function CreateNumericExpression(ByVal DT As DataTable) As String

        Dim startReference As String = String.Empty

        'Use a string builder to create the expression.
        Dim seb As New StringBuilder()

        For i = 0 To DT.Rows.Count - 1
            If i = 0 Then
                startReference = CStr(DT.Rows(i)(0))
                seb.AppendFormat(ItemIDExpression, DT.Rows(i)(1))
            Else
                seb.AppendFormat(ItemExtraIDExpression, DT.Rows(i)(1))
            End If
        Next
        Return String.Format(ItemIDExpression2, startReference, seb.ToString())

    End Function

    ''' <summary>
    ''' Builds the filter for one row from its start and end references; index must be below the
    ''' table's row count.
    ''' </summary>
    Private Function GetNumericExpression(ByVal DT As DataTable, ByVal index As Integer) As String

        Return String.Format(ItemIDExpressionOption, DT.Rows(index)(0), DT.Rows(index)(1))

    End Function

    Private Sub TextBoxTolerance_Leave(sender As Object, e As EventArgs) Handles TextBoxTolerance.Leave

        ' The parsed value goes to tolerance and is saved to the profile only when
        ' parsing succeeds. On failure the error is shown, but the text stays as typed.
        If RoutingHelpers.TryParseNonNegativeDouble(TextBoxTolerance.Text, True, tolerance) Then
            'Save the user selected tolerance value into the profile.
            _sis.SetProfileStr(KeyProFindNearestTolerance, TextBoxTolerance.Text)
            Return
        End If

        _sis.ShowUI(P_ERROR_SID, P_INVALID_TOLERANCE_VALUE)

    End Sub

    ''' <summary>
    ''' Returns whether the radius text is a number greater than zero, and shows a message only when
    ''' warning is True. For example, "" or spaces gives False with the specify message, while
    ''' "abc", "0" and "-2" give False with the invalid message. "5.5" gives True. Parsing follows
    ''' the current culture.
    ''' </summary>
    Private Function IsSearchRadiusValid(ByVal warning As Boolean) As Boolean

        Dim returnValue As Boolean = True

        'Ensure we have text.
        If String.IsNullOrWhiteSpace(TextBoxRadius.Text) Then

            If warning Then
                _sis.ShowUI(P_ERROR_SID, P_PLEASE_SPECIFY_A_VALID_SEARCH_RADIUS_GREATER_THAN_0)
            End If

            ' Blank text fails here, and the check below is skipped for it, so at most one message
            ' is shown.
            returnValue = False

        End If

        'Check the user has entered a valid value.
        If Not String.IsNullOrWhiteSpace(TextBoxRadius.Text) Then

            Dim isValid As Boolean = True

            Dim checkDouble As Double
            If Double.TryParse(TextBoxRadius.Text, checkDouble) Then
                'value is numeric.
                If checkDouble <= 0.0 Then isValid = False

            Else
                isValid = False
            End If

            If Not isValid Then
                If warning Then
                    _sis.ShowUI(P_ERROR_SID, P_INVALID_SEARCH_RADIUS_GREATER_THAN_ZERO)
                End If
                returnValue = False
            End If
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Writes every run input to the profile before the run starts; Load reads back the cost
    ''' overlay name, radius, keep-results flag and item count.
    ''' </summary>
    Private Sub SaveParameters(ByVal engine As String, ByVal expressionName As String)

        Dim spatialFilter As String = String.Empty

        ' The first entry, or no selection at all, is saved as an empty filter.
        If ComboBoxSpatialFilter.SelectedIndex > 0 Then

            spatialFilter = ComboBoxSpatialFilter.SelectedItem.ToString()
        End If

        _sis.SetProfileStr(KeyProFindNearestSpatialFilter, spatialFilter)

        ' The tolerance text is saved as typed, even if the leave check rejected it.
        _sis.SetProfileStr(KeyProFindNearestTolerance, TextBoxTolerance.Text)

        If CheckBoxOneWay.Checked = True Then
            _sis.SetProfileStr(KeyProFindNearestOneWay, PROFILE_YES)
        Else
            _sis.SetProfileStr(KeyProFindNearestOneWay, PROFILE_NO)
        End If

        _sis.SetProfileStr(KeyProFindNearestEngine, engine)
        _sis.SetProfileStr(KeyProFindNearestExpression, expressionName)

        'Save the current overlay and search radius to the profile.
        _sis.SetProfileStr(KeyProFindNearestCostOverlayName, TextBoxName.Text)
        _sis.SetProfileStr(KeyProFindNearestSearchRadius, TextBoxRadius.Text)

        If CheckBoxKeepResults.Checked = True Then
            _sis.SetProfileStr(KeyProFindNearestCreatePoint, PROFILE_YES)
        Else
            _sis.SetProfileStr(KeyProFindNearestCreatePoint, PROFILE_NO)
        End If
        ' Saved as decimal text, which Load converts back with Convert.ToInt32.
        _sis.SetProfileStr(KeyProFindNearestMaxItems, NumericUpDownCount.Value.ToString())
    End Sub

    ''' <summary>
    ''' When checked, the first entry of the scratch list is split on ':' into overlay id and
    ''' item id. The first overlay whose type is not 14, whose KeyDatStatus is at least 2 and
    ''' whose KeyDatDataset equals that overlay id is used as the output overlay, and manual
    ''' picking is disabled. If no overlay matches, the name box is left as it was.
    ''' </summary>
    Private Sub CheckBoxUseSelection_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUseSelection.CheckedChanged

        If CheckBoxUseSelection.Checked Then

            Dim strPartNo As String = String.Empty

            _sis.CreateListFromSelection(ListScratch)

            'Get List 0 select information.
            Dim items() As String = _sis.GetListDetails(ListScratch).Split(":"c)

            Dim overlayId As Integer = CInt(items(0))
            Dim itemId As Integer = CInt(items(1))

            Dim count As Integer = _sis.GetInt(4, 0, KeyDatOverlayCount)

            For i = 0 To count - 1

                If _sis.GetInt(5, i, KeyDatOverlayType) <> 14 AndAlso _sis.GetInt(5, i, KeyDatStatus) >= 2 _
                        AndAlso _sis.GetInt(5, i, KeyDatDataset) = overlayId Then

                    ButtonPick.Enabled = False

                    strPartNo = _sis.GetStr(5, i, KeyDatName)
                    TextBoxName.Text = strPartNo

                    Exit For
                End If
            Next

            _sis.EmptyList(ListScratch)

        Else
            ButtonPick.Enabled = True
            TextBoxName.Text = String.Empty
        End If

        IsSearchRadiusValid(False)

    End Sub

    ''' <summary>
    ''' Returns False in every case.
    ''' </summary>
    Private Function EnableResultsBasedOnNumberOfItems() As Boolean
        Return False
    End Function

    Private Sub ButtonPick_Click(sender As Object, e As EventArgs) Handles ButtonPick.Click

        Dim createOverlayID As Integer = -1
        Dim overlayName As String = String.Empty

        ' On a successful pick the overlay name is shown and saved under its own picked-overlay
        ' key; a cancelled pick leaves the box unchanged.
        If RoutingHelpers.TryGetPickedOverlay(_sis, P_PICK_OVERLAY_PROMPT, TextBoxName.Text, 2, createOverlayID, overlayName) Then

            TextBoxName.Text = overlayName
            _sis.SetProfileStr(KeyProFindNearestPickedOverlay, overlayName)

        End If

        IsSearchRadiusValid(False)

    End Sub

    Private Sub TextBoxRadius_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRadius.TextChanged

        ' Run is enabled or disabled on every change of the radius text, without warnings.
        ButtonRun.Enabled = IsSearchRadiusValid(False)

    End Sub
End Class
