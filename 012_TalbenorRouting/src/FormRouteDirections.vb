Imports Talbenor.SIS.GisLink.Library
Imports Newtonsoft.Json

''' <summary>
''' This form enables the user to find a route and display it to the user
''' </summary>
''' <remarks></remarks>
Public Class FormRouteDirections
  Private sisDesktop As Desktop
  ' Constructors
  ' ============
  Public Sub New(ByVal Sis As Desktop)
    'This call is required by the
    'Windows Form Designer
    InitializeComponent()

    sisDesktop = Sis
    'Normally, we would just set this in the sub that shows the form
    'because of the form load event is triggered first. 
    'But this sometimes causes the SetProfile function to throw an error.
    Loader.ShowDirections = False
  End Sub
  ' TreeView Code
  ' =============
  Private Sub FormRouteDirections_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Call RoutingHelpers.InitialiseRoutingPanel(sisDesktop, RoutingCommand.RouteDirections, Me)
  End Sub 'FormRouteDirections_Load
  Private Sub FormRouteDirections_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    ExpressionTree.Focus()
  End Sub 'FormRouteDirections_Shown
  Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
    Close()
  End Sub 'CloseButton_Click
  Private Sub RouteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RouteButton.Click
    Dim strEngine As String = String.Empty
    Dim strExpressionName As String = String.Empty
    Dim strUnits As String = String.Empty
    Dim strExpression As String = String.Empty
    Dim strSpatialFilter As String = String.Empty
    If RoutingExpressions.GetSelectedRoutingExpression(MainTabs, strEngine, strExpressionName, strExpression, strUnits) Then
      If Not RoutingHelpers.ValidateSpatialFilter(sisDesktop, SpatialFilterCombo, strSpatialFilter) Then
        Exit Sub
      End If
      ' In route mode a start point is required.
      If strEngine = "SIS" And RoutingHelpers.FindOverlayIndexByName(sisDesktop, OverlayNameBox.Text) = -1 Then
        ' strEngine is compared with the same "SIS" text used as the ExpressionTab tag.
        sisDesktop.ShowUI(DesktopWindow.Error, "Start point not set!")
        Exit Sub
      End If
    Else
      sisDesktop.ShowUI(DesktopWindow.Error, "Select Routing Mode from properties list")
      Exit Sub
    End If
    ' The dialog is hidden so the user can click the map for both positions.
    Visible = False
    Dim pos As New RoutingOverlay.SetPos
    Dim intResult As Integer
    sisDesktop.SetStr(2, 0, pos.Key, "Set Present Position")
    sisDesktop.SetInt(2, 0, pos.Key_int, 0)
    ' GetPosEx is polled until it returns 3, which accepts the point. A return of 0 cancels: the
    ' pending position keys are cleared and the dialog closes without creating an overlay or
    ' saving the profile. Any other value asks again.
    Do
      intResult = sisDesktop.GetPosEx(pos.x, pos.y, pos.text)
      If intResult = 3 Then Exit Do
      If intResult = 0 Then
        sisDesktop.SetStr(2, 0, pos.Key, String.Empty)
        sisDesktop.SetInt(2, 0, pos.Key_int, 0)
        Close()
        Exit Sub
      End If
    Loop
    sisDesktop.SetStr(2, 0, pos.Key, pos.x & pos.Separator & pos.y & pos.Separator & pos.text)
    sisDesktop.SetInt(2, 0, pos.Key_int, 1)
    sisDesktop.SetStr(2, 0, pos.Key, pos.Described)
    Do
      intResult = sisDesktop.GetPosEx(pos.x_last, pos.y_last, pos.text_last)
      If intResult = 3 Then Exit Do
      If intResult = 0 Then
        sisDesktop.SetStr(2, 0, pos.Key, String.Empty)
        sisDesktop.SetInt(2, 0, pos.Key_int, 0)
        Close()
        Exit Sub
      End If
    Loop
    ' Both position keys are cleared after the end point is taken, so no pick prompt stays
    ' pending.
    sisDesktop.SetStr(2, 0, pos.Key, String.Empty)
    sisDesktop.SetInt(2, 0, pos.Key_int, 0)
    Cursor = Cursors.WaitCursor
    ' CShort throws OverflowException for values outside -32768 to 32767. This happens before the
    ' Try block, so such a value is not caught here.
    Dim routeOverlay As Short = CShort(sisDesktop.GetInt(4, 0, Tables.OverlayCount))
    ' The overlay is created before the Try block so that both the "No route found" path and the
    ' exception path can remove it through routeOverlay.
    sisDesktop.CreateInternalOverlay(RoutingOverlay.Name, routeOverlay)
    sisDesktop.SetInt(4, 0, OverlaySettingsKey.CurrentOverlay, routeOverlay)
    sisDesktop.SetInt(5, routeOverlay, OverlaySettingsKey.IgnoreOnRead, 0)
    sisDesktop.SetStr(5, routeOverlay, OverlaySettingsKey.Tables, RoutingHelpers.DefaultProfileName)
    Try
      ' Call the geometry processor to plot the route path.
      Dim routeReply As String = sisDesktop.FindRoute(pos.x, pos.y, pos.text, pos.x_last, pos.y_last, pos.text_last, strExpression, RoutingHelpers.BuildSegmentLabel(strEngine, True, RoutingHelpers.FindOverlayIndexByName(sisDesktop, OverlayNameBox.Text), strSpatialFilter))
      ' If there is no error then we have data to use for visualising the route.
      Dim travelTime As Double
      Dim travelDistance As Double
      If RoutingHelpers.TryReadRouteSummary(strEngine, routeReply, travelTime, travelDistance) Then
        ' travelTime has been bound to the ByRef variable
        Loader.RouteCostMessage = RoutingHelpers.FormatMeasurement(sisDesktop, strExpression, strUnits, travelTime, travelDistance)
        sisDesktop.SetStr(0, 0, OverlaySettingsKey.Tables, RoutingHelpers.DefaultProfileName)
        ' We set the route directions text
        sisDesktop.SetStr(0, 0, OverlaySettingsKey.SetData, Loader.RouteCostMessage.Replace(Chr(9), vbCrLf))
        sisDesktop.SetFlt(0, 0, OverlaySettingsKey.RouteEstimatedTravelTime, travelTime)
        sisDesktop.SetFlt(0, 0, OverlaySettingsKey.RouteEstimatedTravelDistance, travelDistance)
        sisDesktop.UpdateItem()
        ' Set the show directions boolean to true
        Loader.ShowDirections = True
        sisDesktop.DeselectAll()
        sisDesktop.SelectItem()
      Else
        Cursor = Cursors.Default
        sisDesktop.ShowUI(DesktopWindow.Error, "No route found")
        sisDesktop.RemoveOverlay(routeOverlay)
      End If
    Catch ex As Exception
      Cursor = Cursors.Default
      sisDesktop.ShowUI(DesktopWindow.Error, String.Format("Error calling geometry processor 6-1-0 using parameters, '{1}'", Chr(9), ex.Message.Replace(Chr(13) & Chr(10), "  ")))
      sisDesktop.RemoveOverlay(routeOverlay)
    End Try
    ' The mode and expression are saved after both success and failure. An early exit on
    ' validation or a cancelled pick skips this.
    Cursor = Cursors.Default
    sisDesktop.SetProfileStr(Loader.ProfileSelectedRoutingMode, strEngine)
    sisDesktop.SetProfileStr(Loader.ProfileLastRouteExpression, strExpressionName)
    Close()
  End Sub 'RouteButton_Click

  ' Sets the focus on the treeview of items
  Private Sub MainTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTabs.SelectedIndexChanged
    If MainTabs.SelectedTab.Tag = "SIS" Then
      ExpressionTree.Focus()
    End If
  End Sub ' MainTabs_SelectedIndexChanged

  Private Sub SpatialFilterCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpatialFilterCombo.SelectedIndexChanged
    Dim sSpatialFilter As String = String.Empty
    ' Index 0 is treated as no expression, so an empty string is saved.
    If SpatialFilterCombo.SelectedIndex > 0 Then
      sSpatialFilter = SpatialFilterCombo.SelectedItem.ToString
    End If
    sisDesktop.SetProfileStr(Loader.ProfileLastRouteExpression, sSpatialFilter)
  End Sub ' SpatialFilterCombo_SelectedIndexChanged

  ''' <summary>
  ''' Overridden drawing procedure to show a selected node in blue for routing icons
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub ExpressionTree_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles ExpressionTree.DrawNode
    ' When the tree is not focused, the selected node is given a blue fore colour. All other
    ' states use default drawing.
    If (e.State And TreeNodeStates.Selected) <> 0 And Not ExpressionTree.Focused Then
      ' A change of colour repaints the node, so it is set only when it differs.
      If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
      e.DrawDefault = True
    Else
      e.DrawDefault = True
    End If
  End Sub

  ''' <summary>
  ''' Overridden drawing procedure to show a selected node before the selection changes
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub ExpressionTree_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ExpressionTree.BeforeSelect
    ' The previous node is reset to black first, so only one node is blue at a time.
    If Not IsNothing(ExpressionTree.SelectedNode) Then ExpressionTree.SelectedNode.ForeColor = Color.Black
    e.Node.ForeColor = Color.Blue
  End Sub

  ''' <summary>
  ''' Lets the user pick the start location of the route
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub PickButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PickButton.Click
    ' Any failure is swallowed and leaves the text box unchanged. This includes an unparseable
    ' response or a non-numeric PickedOverlay.
    Try
      Dim ItemID As Integer = RoutingHelpers.FindOverlayIndexByName(sisDesktop, OverlayNameBox.Text)
      Dim prompt As String = "QUOTE(Select the location of the start of the route.)"
      ' A FindOverlayIndexByName result of -1 means no item matches, so the plain prompt is kept.
      ' Otherwise the existing item is preselected.
      If ItemID <> -1 Then prompt = String.Format("SELECT({0})", ItemID)
      Dim msg As String = sisDesktop.ShowUI(DesktopWindow.PickOverlay, prompt)
      Dim pickedItems As RoutingHelpers.PickResponse = JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(msg)
      Dim TextRow As Integer = Convert.ToInt32(pickedItems.PickedOverlay)
      OverlayNameBox.Text = sisDesktop.GetStr(5, TextRow, "Text")
      ' The start point is saved to the profile straight away, even if OK is never clicked.
      sisDesktop.SetProfileStr(Loader.ProfileStartPoint, OverlayNameBox.Text)
    Catch
    End Try
  End Sub
End Class 'FormRouteDirections
