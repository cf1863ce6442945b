' Drives a route-itinerary wizard against a desktop taken over from _sisApplication. Each handler
' takes over a desktop, uses it and disposes it before returning. The stops page commit saves the
' option choices as profile strings, snaps the chosen start point and draws it with the grid's
' stops on a tagged overlay. The style page commit saves the route options and calls ProcessRoute,
' which measures each leg between consecutive grid rows through MeasureSegment, adds up the
' totals, and can write a report file and a toll-list total. The candidate start points
' (_clickX/_clickY, _endX/_endY, _lastPickX/_lastPickY) are copied into _selectedX/_selectedY only
' by ApplyRouteToDesktop in this file, and ProcessRoute reads those as the route start.
' _exportActive is set in ValidatePage before ProcessRoute runs, and MeasureSegment and
' ProcessRoute both read it.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library

Partial Public Class FormItinerary
    Inherits Form


#Region "Fields"

#End Region

#Region "Methods"

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Lets the user pick an overlay and stores the picked value in the text box
    ''' and in the profile.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------------
    Private Sub HandlePickStartOverlay(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonFindStartAddress.Click

        '------------------------------------------------------------
        ' Initialise
        '------------------------------------------------------------
        Try
            ' If TakeoverDesktop throws, a warning is shown and _desktop keeps its old value. This
            ' handler resets that value to Nothing after each use, so the check below normally
            ' ends the handler.
            _desktop = _sisApplication.TakeoverDesktop()
        Catch ex As Exception
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        If IsNothing(_desktop) Then
            Return
        End If

        Try
            ' An index of -1 means no overlay matches the text box. In that case the default pick
            ' string is sent. When there is a match, its index is formatted into the alternative
            ' pick string.
            Dim iListIndex As Integer = RoutingHelpers.FindOverlayIndexByName(_desktop, textBoxStartAddress.Text)
            Dim strPick As String = ResourceStrings.GetString(480912876)

            If Not (iListIndex = -1) Then

                strPick = String.Format(ResourceStrings.GetString(480912857), iListIndex)

            End If

            ' ShowUI returns JSON, which is read into PickResponse, and its PickedOverlay is
            ' converted to Int32. If the call, the deserialization or the conversion throws, the
            ' Catch below skips the next two steps, so the text box and the profile stay
            ' unchanged.
            Dim iOverlay As Integer = Convert.ToInt32(JsonConvert.DeserializeObject(Of RoutingHelpers.PickResponse)(_desktop.ShowUI(ResourceStrings.GetString(480912666), strPick)).PickedOverlay)

            ' Get the text from the overlay
            textBoxStartAddress.Text = _desktop.GetStr(5, iOverlay, ResourceStrings.GetString(480912744))

            ' This runs after the text box is updated, so the profile receives the text that was
            ' just read back from the picked overlay.
            _desktop.SetProfileStr(ResourceStrings.GetString(480912757), textBoxStartAddress.Text)

        Catch ex As Exception
        End Try

        ' The Catch above swallows every error, so this release always runs once a desktop was
        ' obtained. Resetting the field lets the next click start from a fresh takeover.
        _desktop.Dispose()
        _desktop = Nothing

    End Sub


#Region "Page Init Event Handlers"

    Private Sub OnPageInit(ByVal sender As Object, ByVal e As WizardPageInitEventArgs) Handles WizardPageStyle.Initialize
    End Sub


#End Region

#Region "PageConfirm Event Handlers"

    ''' <summary>
    ''' Runs when the stops page is committed. Setting e.Cancel to True keeps the wizard on this
    ''' page. That happens when snapping a start point fails, or when any step throws, in which case
    ''' the Catch below shows the default catalog warning.
    ''' </summary>
    Private Sub SaveSettingsPage(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs) Handles WizardPageStops.Commit
        Dim desktop As Desktop = Nothing

        Try

            desktop = _sisApplication.TakeoverDesktop()

            Dim profileStr As String = String.Empty

            ' Each If overwrites profileStr, so when none of the four options is checked the empty
            ' string is saved. Radio buttons in one container exclude each other, so at most one
            ' block applies.
            If radioButtonExcludeAddress.Checked = True Then
                profileStr = ResourceStrings.GetString(480904207)
            End If

            If radioButtonWaypointAddress.Checked = True Then
                profileStr = ResourceStrings.GetString(480904290)
            End If

            If radioButtonExcludeBusinessName.Checked = True Then
                profileStr = ResourceStrings.GetString(480904302)
            End If

            If radioButtonExculdeWaypointNearbyAddress.Checked = True Then
                profileStr = ResourceStrings.GetString(480904314)
            End If

            ' Save the details
            desktop.SetProfileStr(ResourceStrings.GetString(480904225), profileStr)

            ' On/off settings are stored as one of two resource strings: the first is the default
            ' and the second means checked. ValidatePage uses the same pattern and writes this key
            ' again.
            profileStr = ResourceStrings.GetString(480915221)
            If (checkBoxExcludeStartGeocodeToNearestTenUnits.Checked) Then
                profileStr = ResourceStrings.GetString(480915238)
            End If

            desktop.SetProfileStr(ResourceStrings.GetString(480904443), profileStr)

            profileStr = String.Empty

            ' The stop source decides the stops label and whether the reorder buttons show. The
            ' down button is shown but disabled while _listCount is 1 or less; for example, with
            ' _listCount = 1 it is visible and greyed out.
            If (radioButtonWaypointBusinessName.Checked) Then
                profileStr = ResourceStrings.GetString(480904302)
                labelStops.Text = ResourceStrings.GetString(480919511)
            End If

            If (radioButtonWaypointNearbyAddress.Checked) Then
                profileStr = ResourceStrings.GetString(480904627)
                labelStops.Text = String.Format(ResourceStrings.GetString(480905873), OverlayNameTextBox.Text)
                buttonStopsUp.Visible = True
                buttonStopsDown.Visible = True
                buttonStopsDown.Enabled = (_listCount > 1)
            Else
                buttonStopsUp.Visible = False
                buttonStopsDown.Visible = False
            End If

            desktop.SetProfileStr(ResourceStrings.GetString(480904262), profileStr)

            If (OverlayNameTextBox.Text >= String.Empty) Then
                desktop.SetProfileStr(ResourceStrings.GetString(480904638), OverlayNameTextBox.Text)
            Else
                desktop.SetProfileStr(ResourceStrings.GetString(480904638), String.Empty)
            End If

            ' SelectedIndex -1 means nothing is selected, and an empty string is then stored
            ' instead of converting a missing item.
            If (comboWaypointAddresses.SelectedIndex >= 0) Then
                desktop.SetProfileStr(ResourceStrings.GetString(480904687), CStr(comboWaypointAddresses.SelectedItem))
            Else
                desktop.SetProfileStr(ResourceStrings.GetString(480904687), String.Empty)
            End If

            desktop.SetProfileStr(ResourceStrings.GetString(480904669), textBoxStartNearestTenUnits.Text)

            ' The clicked point is snapped with TryFindClosestLocus. On success, the snapped
            ' coordinates replace _clickX/_clickY, the old tagged overlay is removed before the
            ' start row is drawn again so the map does not stack copies, and the label shows the
            ' snapped position. On failure, a warning is shown and the page commit is cancelled.
            If radioButtonExcludeAddress.Checked = True Then

                Dim iStartEasting As Double = 0
                Dim iStartNorthing As Double = 0

                If TryFindClosestLocus(desktop, _clickX, _clickY, iStartEasting, iStartNorthing) = True Then
                    _clickX = iStartEasting
                    _clickY = iStartNorthing
                    RemoveMatchingOverlay(desktop)
                    AddLocationRow(desktop, iStartEasting, iStartNorthing, ResourceStrings.GetString(480905936), String.Empty)
                    labelAddStop.Text = String.Format(ResourceStrings.GetString(480905200), iStartEasting, iStartNorthing)
                Else
                    MessageBox.Show(ResourceStrings.GetString(480905948), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    labelAddStop.Text = ResourceStrings.GetString(480905948)
                    e.Cancel = True
                End If
            End If

            ' Same snapping flow as the block above, but for _endX/_endY and with its own failure
            ' message.
            If radioButtonWaypointAddress.Checked = True Then

                Dim iStartEasting As Double = 0
                Dim iStartNorthing As Double = 0

                If TryFindClosestLocus(desktop, _endX, _endY, iStartEasting, iStartNorthing) = True Then
                    _endX = iStartEasting
                    _endY = iStartNorthing
                    RemoveMatchingOverlay(desktop)
                    AddLocationRow(desktop, iStartEasting, iStartNorthing, ResourceStrings.GetString(480905936), String.Empty)
                    labelAddStop.Text = String.Format(ResourceStrings.GetString(480905200), iStartEasting, iStartNorthing)
                Else
                    MessageBox.Show(ResourceStrings.GetString(480905752), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    labelAddStop.Text = ResourceStrings.GetString(480905752)
                    e.Cancel = True
                End If
            End If

            ' The values in _lastPickX/_lastPickY were already snapped by RefreshMeasurement, so
            ' they are drawn as they are, with no second lookup and no cancel.
            If radioButtonExcludeBusinessName.Checked = True Then

                labelAddStop.Text = String.Format(ResourceStrings.GetString(480905200), _lastPickX, _lastPickY)
                RemoveMatchingOverlay(desktop)
                AddLocationRow(desktop, _lastPickX, _lastPickY, ResourceStrings.GetString(480905936), String.Empty)
            End If


            ' The nearby-address option places no start point here; only the label changes.
            If radioButtonExculdeWaypointNearbyAddress.Checked = True Then
                labelAddStop.Text = ResourceStrings.GetString(480905800)
            End If

            ' This is recomputed after any start row was added above, so the end page's Next
            ' reflects the grid as it stands now.
            WizardPageEnd.AllowNext = HasLocations()

        Catch ex As Exception

            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True

        End Try

        ' The desktop is Nothing here only if TakeoverDesktop itself threw. Otherwise it is
        ' released whether or not the steps above failed.
        If Not IsNothing(desktop) Then
            desktop.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Runs when the wizard is cancelled. It removes the routing overlay and empties the list only when more
    ''' than one list was in use, the same test as in ValidatePage. Errors are ignored so that
    ''' closing is never blocked.
    ''' </summary>
    Private Sub OnFormClosing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WizardControl.Cancelling

        Dim desktop As Desktop = Nothing

        Try

            desktop = _sisApplication.TakeoverDesktop()

            'remove point overlay
            Dim iOverlay As Integer = -1

            ' EnsureRoutingOverlay returns the overlay index through its ByRef argument, and the
            ' overlay is removed only when the call returns True.
            If EnsureRoutingOverlay(desktop, iOverlay) Then
                desktop.RemoveOverlay(iOverlay)
            End If

            If _listCount > 1 Then
                desktop.EmptyList(_listName)
            End If

        Catch
            ' Do nothing
        End Try


        If Not IsNothing(desktop) Then
            desktop.Dispose()
        End If

        ' The handler closes the form itself once cleanup is done, even if the cleanup failed.
        Me.Close()

    End Sub

    ''' <summary>
    ''' The map-click trigger is added on the stops page and removed on the other two. _isDirty records that
    ''' it was added, so RemoveTrigger is only called after AddTrigger.
    ''' </summary>
    Private Sub OnPageSelected(ByVal sender As Object, ByVal e As EventArgs) Handles WizardControl.SelectedPageChanged

        'Determine what to do with the trigger depending on the page
        Select Case WizardControl.SelectedPage.Name

            Case ResourceStrings.GetString(480918506)
                If Me._isDirty = True Then
                    Try
                        ' _isDirty is set only after AddTrigger returns without error. If adding
                        ' failed, it stays False and no removal is attempted here.
                        _sisApplication.RemoveTrigger(ResourceStrings.GetString(480904744), AddressOf OnDesktopClick)
                        Me._isDirty = False
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If

            Case ResourceStrings.GetString(480919191)
                Try
                    ' This runs on every visit to the stops page. _isDirty then records that a
                    ' matching RemoveTrigger is due when leaving.
                    _sisApplication.AddTrigger(ResourceStrings.GetString(480904744), AddressOf OnDesktopClick)
                    Me._isDirty = True
                Catch ex As Exception
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try

            Case ResourceStrings.GetString(480903287)

                If Me._isDirty = True Then
                    Try
                        _sisApplication.RemoveTrigger(ResourceStrings.GetString(480904744), AddressOf OnDesktopClick)
                        Me._isDirty = False
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
        End Select

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the button losing its check and for the one gaining it, so
    ''' this can run twice per switch. It reads only the current state, so the second run gives the
    ''' same result. The address text box follows the waypoint-address option, while the pick button
    ''' and its label follow the business-name option.
    ''' </summary>
    Private Sub OnOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioButtonExcludeAddress.CheckedChanged, radioButtonWaypointAddress.CheckedChanged, radioButtonExcludeBusinessName.CheckedChanged, radioButtonExculdeWaypointNearbyAddress.CheckedChanged

        textBoxWaypointExcludeAddress.Enabled = radioButtonWaypointAddress.Checked
        buttonExcludeAddress.Enabled = radioButtonExcludeBusinessName.Checked
        labelExcludeAddress.Enabled = radioButtonExcludeBusinessName.Checked
        WizardPageStops.AllowNext = ValidateInputs()
    End Sub

    ''' <summary>
    ''' Switching the stop source empties the grid, so stops collected for one source are never
    ''' routed under the other. The combo and the export button are usable only for the
    ''' nearby-address source.
    ''' </summary>
    Private Sub OnSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioButtonWaypointBusinessName.CheckedChanged, radioButtonWaypointNearbyAddress.CheckedChanged

        comboWaypointAddresses.Enabled = radioButtonWaypointNearbyAddress.Checked
        ExportButton.Enabled = radioButtonWaypointNearbyAddress.Checked

        dataGridViewStops.Rows.Clear()

        WizardPageStops.AllowNext = ValidateInputs()

    End Sub

#End Region

    ''' <summary>
    ''' Loop through all overlays to find the overlay tagged with the current
    ''' expression and remove it.
    ''' </summary>
    ''' <param name="desktop">The app desktop.</param>
    Private Sub RemoveMatchingOverlay(ByVal desktop As Desktop)
        ' iOverlay stays -1 unless a tagged overlay is found, and only then is a removal
        ' attempted. A Nothing desktop makes the call a no-op.
        Dim iOverlay As Integer = -1
        If desktop Is Nothing Then
            Exit Sub
        End If
        ' The overlay count minus 1 is the last index; for example, 3 overlays are scanned as 0, 1
        ' and 2. With no overlays the loop runs from 0 to -1 and does nothing.
        Dim iOverlayCount As Integer = desktop.GetInt(4, 0, ResourceStrings.GetString(480913010)) - 1

        For index = 0 To iOverlayCount
            Try
                ' Only the first overlay whose evaluated tag equals _expressionGuid is removed. An
                ' overlay that throws during evaluation is skipped, so the search still goes on.
                If CStr(desktop.Evaluate(5, index, ResourceStrings.GetString(480905357))) = _expressionGuid Then
                    'found the item.
                    iOverlay = index
                    Exit For
                End If
            Catch
            End Try
        Next

        If Not iOverlay = -1 Then
            Try
                'remove the item.
                desktop.RemoveOverlay(iOverlay)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles the page confirm event.
    ''' validates the options, saves them and processes the route.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ValidatePage(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles WizardPageStyle.Commit
        'validate there is input 
        If (Not AvoidTollsCheck.Checked And Not ShortestRouteCheck.Checked) Then
            ' At least one of the two route options must be checked before anything is saved.
            MessageBox.Show(ResourceStrings.GetString(480905817), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Exit Sub
        End If
        ' ProcessRoute creates the report file at the path in DescriptionTextBox whenever
        ' ShortestRouteCheck is checked, so that path must not be blank.
        If (ShortestRouteCheck.Checked And String.IsNullOrWhiteSpace(DescriptionTextBox.Text)) Then
            MessageBox.Show(ResourceStrings.GetString(480906166), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Exit Sub
        End If
        Dim desktop As Desktop = Nothing
        Try
            ' Both checks above run before the takeover, so a page rejected by them never holds a
            ' desktop.
            desktop = _sisApplication.TakeoverDesktop()
        Catch
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Exit Sub
        End Try

        Dim sProfileString As String = ResourceStrings.GetString(480915221)
        If (AvoidTollsCheck.Checked) Then
            sProfileString = ResourceStrings.GetString(480915238)
        End If
        desktop.SetProfileStr(ResourceStrings.GetString(480904456), sProfileString)
        sProfileString = ResourceStrings.GetString(480915221)
        If (ShortestRouteCheck.Checked) Then
            sProfileString = ResourceStrings.GetString(480915238)
        End If
        desktop.SetProfileStr(ResourceStrings.GetString(480904565), sProfileString)
        desktop.SetProfileStr(ResourceStrings.GetString(480904867), DescriptionTextBox.Text)
        sProfileString = ResourceStrings.GetString(480915221)
        If (ReverseOrderCheck.Checked) Then
            sProfileString = ResourceStrings.GetString(480915238)
        End If
        desktop.SetProfileStr(ResourceStrings.GetString(480904847), sProfileString)
        sProfileString = ResourceStrings.GetString(480915221)
        If (OptionAllCheck.Checked) Then
            sProfileString = ResourceStrings.GetString(480915238)
        End If
        desktop.SetProfileStr(ResourceStrings.GetString(480904954), sProfileString)
        sProfileString = ResourceStrings.GetString(480915221)
        If (checkBoxExcludeStartGeocodeToNearestTenUnits.Checked) Then
            sProfileString = ResourceStrings.GetString(480915238)
        End If
        desktop.SetProfileStr(ResourceStrings.GetString(480904443), sProfileString)
        ' _exportActive is True only when both boxes are checked; for example, OptionAllCheck
        ' alone gives False and no direction lines are collected. Because ShortestRouteCheck is
        ' part of the test, the report file exists whenever ProcessRoute reads this flag.
        _exportActive = (OptionAllCheck.Checked) And (ShortestRouteCheck.Checked)
        ' On success the list is emptied and the form closes. On failure, or an error that stops
        ' the run, the desktop is released and the wizard stays on this page.
        Dim bRouted As Boolean = False
        Try
            bRouted = ProcessRoute(desktop)
        Catch ex As Exception
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' A ProcessRoute that threw leaves bRouted False, so the warning shown above is followed
        ' by the cancel path.
        If (bRouted) Then
            If (_listCount > 1) Then
                RoutingHelpers.ClearListSafely(desktop, _listName)
            End If
            If Not IsNothing(desktop) Then
                desktop.Dispose()
            End If
            Me.Close()
        Else
            If Not IsNothing(desktop) Then
                desktop.Dispose()
            End If
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' processes the route between the locations
    ''' </summary>
    ''' <param name="desktop">The app desktop</param>
    ''' <returns>True when every leg of the route was measured</returns>
    Private Function ProcessRoute(ByVal desktop As Desktop) As Boolean

        ' These are running totals, so every report row shows cumulative values. For example, legs
        ' of length 5 and 3 give rows showing 5 and then 8.
        Dim dRouteLength As Double = 0
        Dim dRouteDuration As Double = 0
        Dim dRouteDurationToAdd As Double = 0
        Dim dRouteLengthToAdd As Double = 0

        'Reset the list.
        _logEntries.Clear()

        ' The writer stays Nothing unless ShortestRouteCheck is checked, and WriteReportHeader and
        ' WriteReportRow return early on Nothing. This makes every report write a no-op when no
        ' file is wanted.
        Dim reportFile As StreamWriter = Nothing

        If ShortestRouteCheck.Checked Then
            Try
                reportFile = File.CreateText(DescriptionTextBox.Text)
                WriteReportHeader(reportFile)
            Catch ex As Exception
                MessageBox.Show(ResourceStrings.GetString(480906215) & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' If the file cannot be created, the function returns before touching any overlay,
                ' and ValidatePage then cancels the page.
                Return False
            End Try
        End If

        'Set up parameters.
        Dim bAddToList As Boolean = True
        Dim iOverlay As Integer = -1

        EnsureRoutingOverlay(desktop, iOverlay)

        ' A class-tree filter is created and used to scan the routing overlay. Any items it
        ' matches are deleted before the new legs are measured.
        desktop.CreateClassTreeFilter(ResourceStrings.GetString(480906181), ResourceStrings.GetString(480906202))
        If desktop.ScanOverlay(ResourceStrings.GetString(480906039), iOverlay, ResourceStrings.GetString(480906181), String.Empty) > 0 Then
            desktop.Delete(ResourceStrings.GetString(480906039))
        End If

        'write the start point
        If radioButtonExculdeWaypointNearbyAddress.Checked = False Then

            WriteReportRow(reportFile, 0, ResourceStrings.GetString(480905936), _selectedX, _selectedY, 0, 0)

            ' Grid cells hold the coordinates as text. A non-numeric cell makes Double.Parse
            ' throw, and ValidatePage's Catch reports that.
            Dim dStartEasting As Double = Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903182)).Value))
            Dim dStartNorthing As Double = Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903274)).Value))

            If MeasureSegment(desktop, _selectedX, _selectedY, dStartEasting, dStartNorthing, dRouteDurationToAdd,
                              dRouteLengthToAdd) Then
                dRouteLength = dRouteLength + dRouteLengthToAdd
                dRouteDuration = dRouteDuration + dRouteDurationToAdd
                WriteReportRow(reportFile, 1, CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903208)).Value),
                               dStartEasting, dStartNorthing, dRouteDuration, dRouteLength)
            Else
                ' A failed leg does not stop the run. Later legs are still measured and written,
                ' but the function returns False.
                bAddToList = False
            End If
        Else
            WriteReportRow(reportFile, 1, CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903208)).Value),
                           Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903182)).Value)),
                           Double.Parse(CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903274)).Value)),
                           0, 0)

        End If

        'Find a route between each point
        For iIndex As Integer = 0 To dataGridViewStops.RowCount - 2

            'Get the next point in the itinerary
            Dim dNextStartEasting As Double = Double.Parse(CStr(dataGridViewStops.Rows(iIndex + 1).Cells(ResourceStrings.GetString(480903182)).Value))
            Dim dNextStartNorthing As Double = Double.Parse(CStr(dataGridViewStops.Rows(iIndex + 1).Cells(ResourceStrings.GetString(480903274)).Value))

            ' The loop stops at RowCount - 2 so that each pass pairs row i with row i + 1. For
            ' example, 4 rows give legs 0→1, 1→2 and 2→3, written as rows 2, 3 and 4. A single row
            ' gives no legs.
            If MeasureSegment(desktop,
                              Double.Parse(CStr(dataGridViewStops.Rows(iIndex).Cells(ResourceStrings.GetString(480903182)).Value)),
                              Double.Parse(CStr(dataGridViewStops.Rows(iIndex).Cells(ResourceStrings.GetString(480903274)).Value)),
                              dNextStartEasting, dNextStartNorthing, dRouteDurationToAdd, dRouteLengthToAdd) Then
                dRouteLength = dRouteLength + dRouteLengthToAdd
                dRouteDuration = dRouteDuration + dRouteDurationToAdd

                WriteReportRow(reportFile, iIndex + 2, CStr(dataGridViewStops.Rows(iIndex + 1).Cells(ResourceStrings.GetString(480903208)).Value),
                               dNextStartEasting, dNextStartNorthing, dRouteDuration, dRouteLength)
            Else
                bAddToList = False
            End If
        Next

        ' The reverse option closes the loop from the last grid row back to _selectedX/_selectedY.
        ' Its report row number is RowCount + 1; for example, 4 rows give row 5.
        If ReverseOrderCheck.Checked Then

            Dim iEndPoint As Integer = dataGridViewStops.RowCount - 1
            If MeasureSegment(desktop, Double.Parse(CStr(dataGridViewStops.Rows(iEndPoint).Cells(ResourceStrings.GetString(480903182)).Value)),
                              Double.Parse(CStr(dataGridViewStops.Rows(iEndPoint).Cells(ResourceStrings.GetString(480903274)).Value)),
                              _selectedX, _selectedY, dRouteDurationToAdd, dRouteLengthToAdd) Then
                dRouteLength = dRouteLength + dRouteLengthToAdd
                dRouteDuration = dRouteDuration + dRouteDurationToAdd

                Dim sLocationType As String = ResourceStrings.GetString(480905936)

                ' The closing row is labelled as the start by default. Only when both
                ' nearby-address options are checked does it take row 0's name, because then row 0
                ' was the start.
                If (radioButtonWaypointNearbyAddress.Checked And radioButtonExculdeWaypointNearbyAddress.Checked) Then
                    sLocationType = CStr(dataGridViewStops.Rows(0).Cells(ResourceStrings.GetString(480903208)).Value)
                End If

                WriteReportRow(reportFile, dataGridViewStops.RowCount + 1, sLocationType, _selectedX,
                               _selectedY, dRouteDuration, dRouteLength)
            Else
                bAddToList = False
            End If

        End If

        ' Entries with Index -1 are the separators that MeasureSegment adds before each leg's
        ' directions. They are numbered 1, 2, … in order, and every other entry is written as its
        ' index, a separator string and its label.
        If (_exportActive) Then
            reportFile.WriteLine(String.Empty)
            reportFile.WriteLine(ResourceStrings.GetString(480905995))
            Dim iDistance As Integer = 0
            For Each bendPt As RoutingHelpers.DirectionPoint In _logEntries


                If (bendPt.Index = -1) Then
                    iDistance = iDistance + 1
                    Dim sFieldCount As String = String.Format(ResourceStrings.GetString(480906008), iDistance)
                    reportFile.WriteLine(sFieldCount)
                Else
                    reportFile.WriteLine(CStr(bendPt.Index) & ResourceStrings.GetString(480917591) & bendPt.Label)
                End If
            Next
        End If

        ' Closing flushes the writer, so the report is complete only after this point.
        If Not IsNothing(reportFile) Then
            reportFile.Close()
        End If

        ' With tolls avoided, MeasureSegment kept one list item per leg holding the value
        ' MeasureRoute returned. These values are summed, for example 10 and 4 give 14. The sum is
        ' stored on the item that CreateBoolean produces, the per-leg property is removed, and the
        ' list is emptied.
        If AvoidTollsCheck.Checked Then
            Dim iListSize As Integer = RoutingHelpers.GetListSizeSafely(desktop, ResourceStrings.GetString(480906090))

            Dim dTotalDistance As Double = 0

            For iLoop As Integer = 0 To iListSize - 1

                dTotalDistance = dTotalDistance + desktop.GetListItemFlt(ResourceStrings.GetString(480906090), iLoop, ResourceStrings.GetString(480906110))

            Next

            desktop.CreateBoolean(ResourceStrings.GetString(480906090), 2)

            desktop.SetFlt(0, 0, ResourceStrings.GetString(480906066), dTotalDistance)
            desktop.RemoveProperty(0, 0, ResourceStrings.GetString(480906110))
            desktop.UpdateItem()

            RoutingHelpers.ClearListSafely(desktop, ResourceStrings.GetString(480906090))

        End If

        ' The property is removed from the routing overlay only when every leg was measured.
        If (bAddToList) Then

            desktop.RemoveProperty(5, iOverlay, ResourceStrings.GetString(480905431))

        End If

        Return bAddToList

    End Function


    ''' <summary>
    ''' The header is built from two parts. The first depends on the stop source. The second depends
    ''' on _units, or on _routingEngine, which selects the first unit text whatever _units holds.
    ''' </summary>
    Private Sub WriteReportHeader(ByVal file As StreamWriter)
        If IsNothing(file) Then
            Exit Sub
        End If

        Dim sbExportHeader As StringBuilder = New StringBuilder()

        If radioButtonWaypointBusinessName.Checked Then
            sbExportHeader.Append(ResourceStrings.GetString(480906403))
        Else
            sbExportHeader.Append(ResourceStrings.GetString(480906426))
        End If

        If (_units = ResourceStrings.GetString(480906394)) Or (_routingEngine = ResourceStrings.GetString(480911889)) Then
            sbExportHeader.Append(ResourceStrings.GetString(480906465))
        ElseIf _units = ResourceStrings.GetString(480906491) Then
            sbExportHeader.Append(ResourceStrings.GetString(480906442))
        Else
            sbExportHeader.Append(ResourceStrings.GetString(480906275))
        End If

        file.WriteLine(sbExportHeader.ToString())
    End Sub

    ''' <summary>
    ''' Business-name rows leave out locationType. The distance is always appended by a second
    ''' format string, so both layouts end the same way.
    ''' </summary>
    Private Sub WriteReportRow(ByVal file As StreamWriter, ByVal count As Integer, ByVal locationType As String, ByVal easting As Double,
                               ByVal northing As Double, ByVal duration As Double, ByVal distance As Double)
        If IsNothing(file) Then
            Exit Sub
        End If

        Dim itineraryBuilder As StringBuilder = New StringBuilder()

        If radioButtonWaypointBusinessName.Checked Then
            itineraryBuilder.AppendFormat(ResourceStrings.GetString(480906284), count, easting, northing, duration)
        Else
            itineraryBuilder.AppendFormat(ResourceStrings.GetString(480906257), count, locationType, easting, northing, duration)
        End If

        itineraryBuilder.AppendFormat(ResourceStrings.GetString(480906366), distance)

        file.WriteLine(itineraryBuilder.ToString())

    End Sub

    ''' <summary>
    ''' The ByRef outputs are zeroed first, so a failed call returns 0 for both. The duration is the
    ''' return value of MeasureRoute, and the distance is read afterwards from the current item.
    ''' With tolls avoided the measured item is kept, updated and added to the list; otherwise it is
    ''' deleted. Any exception is shown and gives False.
    ''' </summary>
    Private Function MeasureSegment(ByVal desktop As Desktop, ByVal fromEasting As Double, ByVal fromNorthing As Double,
                                    ByVal toEasting As Double, ByVal toNorthing As Double, ByRef duration As Double,
                                    ByRef distance As Double) As Boolean
        Dim result As Boolean = False
        duration = 0
        distance = 0

        Try
            duration = desktop.MeasureRoute(fromEasting, fromNorthing, 0, toEasting, toNorthing, 0, _expression, ResourceStrings.GetString(480915558), _spatialFilter, -1)
            distance = desktop.GetFlt(0, 0, ResourceStrings.GetString(480906318))

            If AvoidTollsCheck.Checked Then
                desktop.SetFlt(0, 0, ResourceStrings.GetString(480906110), duration)
                desktop.UpdateItem()
                desktop.AddToList(ResourceStrings.GetString(480906090))

                If (_exportActive) Then

                    ' This separator entry, with Index -1, comes before the leg's direction
                    ' entries, which ParseRouteDirections then appends to _logEntries. The last
                    ' argument is True when the profile value equals the same string that is
                    ' passed as its second argument.
                    Dim layerItem As RoutingHelpers.DirectionPoint = New RoutingHelpers.DirectionPoint
                    layerItem.Index = -1
                    layerItem.Label = ResourceStrings.GetString(480906329)

                    _logEntries.Add(layerItem)

                    Dim sText As String = String.Empty
                    RoutingHelpers.ParseRouteDirections(desktop, _logEntries, sText, desktop.GetProfileStr(ResourceStrings.GetString(480906682), ResourceStrings.GetString(480906654)) =
                                                        ResourceStrings.GetString(480906654))

                End If

            Else
                desktop.DeleteItem()
            End If
            result = True
        Catch ex As Exception

            MessageBox.Show(ResourceStrings.GetString(480906727) & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Editing either text box re-runs ValidateInputs, so the stops page's Next follows the typed
    ''' text.
    ''' </summary>
    Private Sub OnInputChanged(ByVal sender As Object, ByVal e As EventArgs) Handles textBoxWaypointExcludeAddress.TextChanged, OverlayNameTextBox.TextChanged

        WizardPageStops.AllowNext = ValidateInputs()

    End Sub

    Private Sub OnPreviewRoute(ByVal sender As Object, ByVal e As EventArgs) Handles buttonAddStop.Click

        ApplyRouteToDesktop()

    End Sub

    ''' <summary>
    ''' Sets the start point from the selected option and draws it
    ''' with the locations of the grid.
    ''' </summary>
    Private Sub ApplyRouteToDesktop()

        ' The start point is chosen from whichever option is checked. With the nearby-address
        ' option none of these branches runs, so _selectedX/_selectedY keep their earlier values
        ' and no start row is drawn below.
        If (radioButtonExcludeAddress.Checked = True) Then
            _selectedX = _clickX
            _selectedY = _clickY
        ElseIf (radioButtonWaypointAddress.Checked = True) Then
            _selectedX = _endX
            _selectedY = _endY
        ElseIf (radioButtonExcludeBusinessName.Checked = True) Then
            _selectedX = _lastPickX
            _selectedY = _lastPickY
        End If

        Dim desktop As Desktop = Nothing

        Try
            ' The tagged overlay is removed before drawing, so repeated previews replace the
            ' drawing rather than stacking copies. Each grid row is then drawn using its name
            ' column.
            desktop = _sisApplication.TakeoverDesktop()

            'Remove any overlays.
            RemoveMatchingOverlay(desktop)

            If (radioButtonExculdeWaypointNearbyAddress.Checked = False) Then
                AddLocationRow(desktop, _selectedX, _selectedY, ResourceStrings.GetString(480905936), String.Empty)
            End If

            For Each row As DataGridViewRow In dataGridViewStops.Rows
                AddLocationRow(desktop, Double.Parse(CStr(row.Cells(ResourceStrings.GetString(480903182)).Value)),
                               Double.Parse(CStr(row.Cells(ResourceStrings.GetString(480903274)).Value)),
                               CStr(row.Cells(ResourceStrings.GetString(480903371)).Value), String.Empty)
            Next

        Catch ex As Exception
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

        'Dispose of the Desktop
        If Not IsNothing(desktop) Then
            desktop.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Reads the current desktop position. Only when GetPosEx returns 3 is that position snapped
    ''' with TryFindClosestLocus; any other result resets the label and the stored pick to 0.
    ''' </summary>
    Private Sub RefreshMeasurement(ByVal sender As Object, ByVal e As EventArgs) Handles buttonExcludeAddress.Click

        Dim desktop As Desktop = Nothing

        Try

            desktop = _sisApplication.TakeoverDesktop()

            Dim dEasting As Double = 0
            Dim dNorthing As Double = 0
            Dim dAngle As Double = 0

            If desktop.GetPosEx(dEasting, dNorthing, dAngle) = 3 Then
                Dim dStartEasting As Double = 0
                Dim dStartNorthing As Double = 0

                If TryFindClosestLocus(desktop, dEasting, dNorthing, dStartEasting, dStartNorthing) Then
                    ' The label shows the raw position, while _lastPickX/_lastPickY keep the
                    ' snapped coordinates that SaveSettingsPage and ApplyRouteToDesktop later
                    ' draw.
                    labelExcludeAddress.Text = String.Format(ResourceStrings.GetString(480905200), dEasting, dNorthing)
                    _lastPickX = dStartEasting
                    _lastPickY = dStartNorthing
                Else
                    MessageBox.Show(ResourceStrings.GetString(480906124), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                labelExcludeAddress.Text = _defaultTitle
                _lastPickX = 0
                _lastPickY = 0
            End If

        Catch ex As Exception
            MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        If Not IsNothing(desktop) Then
            desktop.Dispose()
        End If

        ' Validation runs after the desktop is released, whether or not the pick succeeded.
        WizardPageStops.AllowNext = ValidateInputs()

    End Sub

    Private Sub OnRowsAdded(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs) Handles dataGridViewStops.RowsAdded
        ' Adding or removing grid rows re-evaluates HasLocations, so the end page's Next stays in
        ' step with the grid.
        WizardPageEnd.AllowNext = HasLocations()

    End Sub

    Private Sub OnRowsRemoved(ByVal sender As Object, ByVal e As DataGridViewRowsRemovedEventArgs) Handles dataGridViewStops.RowsRemoved
        WizardPageEnd.AllowNext = HasLocations()
    End Sub


#End Region

End Class
