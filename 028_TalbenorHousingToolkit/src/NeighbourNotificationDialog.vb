' Lets the user buffer the current map selection by a typed distance, collect the items of a
' chosen layer that fall inside that buffer, and review them in a grid. The found items are held
' in the named list LIST_CIRCLES. PopulateTable rebuilds the grid from that list, and each row's
' Tag stores the item's position in the list so the row handlers can reopen the same item.
' Clicking on the map or pressing Delete adds or removes items, after which the grid is rebuilt.
' Export writes the grid to CSV and the map view to image and PDF files. The last layer, distance
' and export choices are read from profile strings in the constructor and written back by the
' change handlers.
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.OverlayField
Imports System.IO
Imports System.Text

Public Class NeighbourNotificationDialog
    ''' <summary>
    ''' searchLayerName is set when the search is built and cleared on teardown. allFieldNames is
    ''' rebuilt by PopulateTable as tab-separated field names, which getData passes to the cursor.
    ''' </summary>
    Dim searchLayerName, allFieldNames As String
    ''' <summary>
    ''' Written by getDistance on every call, so it holds the last parsed value, or 0 when the text
    ''' failed to parse.
    ''' </summary>
    Dim dSearchDistance As Double = 0.0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim iComboIndex As Integer
        Dim iLastSelection As Integer
        Dim sName As String
        ' The stored layer name picks the combo entry. iComboIndex stays -1, meaning no selection,
        ' when no entry matches; if two entries match, the later one wins.
        Dim sLastUsed As String = Talbenor.HousingToolkit.Loader.SIS.GetProfileStr("NNTLastLayerSelected", String.Empty)
        iComboIndex = -1
        ' Entries are added in the same order as the index loop, so a combo index is also the
        ' index passed to GetInt(5, ...) and ScanOverlay in the search handler.
        For iLastSelection = 0 To (Loader.SIS.GetInt(4, 0, GET_ATTRIBUTE_DATA) - 1)
            sName = Loader.SIS.GetStr(5, iLastSelection, GET_NAMES)
            ListComboBox.Items.Add(sName)
            If sName = sLastUsed Then
                iComboIndex = iLastSelection
            End If
        Next iLastSelection
        ListComboBox.SelectedIndex = iComboIndex
        ' Defaults to 60 when no distance has been stored.
        DistanceTextBox.Text = Loader.SIS.GetProfileStr("NNTLastDistance", "60")

        ' Each checkbox reads the profile key that its own CheckedChanged handler writes. The
        ' default is checked, and the comparison ignores case because of ToUpper.
        ExportCsvCheckBox.Checked = Loader.SIS.GetProfileStr("NNTKeepJpeg", "TRUE").ToUpper = "TRUE"
        ExportJpegCheckBox.Checked = Loader.SIS.GetProfileStr("NNTKeepPdf", "TRUE").ToUpper = "TRUE"
        ExportPdfCheckBox.Checked = Loader.SIS.GetProfileStr("NNTKeepExcel", "TRUE").ToUpper = "TRUE"

    End Sub

    'METHOD FOR FETCHING DISTANCE VALUE
    Private Function getDistance() As Double
        ' TryParse sets the field to 0 on failure, so empty or pasted non-numeric text returns 0,
        ' which the caller rejects.
        Double.TryParse(DistanceTextBox.Text, dSearchDistance)
        Return dSearchDistance
    End Function

    ''' <summary>
    ''' Works as a toggle keyed on the button caption: "Delete" tears the previous search down, and
    ''' any other caption builds a new one. Neither branch runs unless the distance is greater than
    ''' 0.
    ''' </summary>
    Private Sub btnFindProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        Try
            If getDistance() > 0 Then
                Dim iCount As Integer
                Dim iLayerCount As Integer
                Dim dSearchDistance As Double
                Dim iAsTest As Integer
                ' Teardown disables the follow-on buttons, removes the temporary overlay, restores
                ' the selection saved at build time, and clears the grid.
                If SearchButton.Text = "Delete" Then
                    SearchButton.Text = "Display circle"
                    AddItemButton.Enabled = False
                    SelectByDrawingButton.Enabled = False
                    ExportButton.Enabled = False
                    StatusLabel.Text = "Count:"
                    'DELETE ALL CIRCLES CURRENTLY IN OVL_LABELS OR SELECTED POINTS FROM PREVIOUS CIRCLE LAYER IF THEY EXIST
                    Try
                        ' The list may not exist yet, so errors here are ignored.
                        Loader.SIS.EmptyList(LIST_CIRCLES)
                    Catch
                    End Try
                    ' Removes the first overlay carrying a non-zero OVL_SEARCH_HOST, which the
                    ' build branch sets to -1 on its temporary overlay. Exit For stops after one
                    ' removal, and overlays whose lookup throws are skipped.
                    For iLayerCount = 0 To (Loader.SIS.GetInt(4, 0, GET_ATTRIBUTE_DATA) - 1)
                        Try
                            iAsTest = Loader.SIS.GetInt(5, iLayerCount, OVL_SEARCH_HOST)
                            If iAsTest <> 0 Then
                                Loader.SIS.RemoveOverlay(iLayerCount)
                                Exit For
                            End If
                        Catch
                        End Try
                    Next iLayerCount

                    Loader.SIS.DeselectAll()
                    ' Puts back the selection that was captured into LIST_ORIGINAL_SELECTION when
                    ' the search was built.
                    Loader.SIS.SelectList(LIST_ORIGINAL_SELECTION)
                    searchLayerName = String.Empty
                    allFieldNames = String.Empty
                    ResultsGrid.Rows.Clear()
                    ResultsGrid.Columns.Clear()
                    Loader.SIS.Redraw(0)
                Else
                    SearchButton.Text = "Delete"
                    AddItemButton.Enabled = True
                    SelectByDrawingButton.Enabled = True
                    ExportButton.Enabled = True

                    'POPULATE VARIABLES
                    'SEARCH/CIRCLE DISTANCE
                    dSearchDistance = Val(DistanceTextBox.Text)

                    'SEARCH/CIRCLE UNITS
                    Dim sSearchUnits As String = "m"
                    ' With feet selected, dSearchDistance is in metres for the buffer while
                    ' sSearchUnits keeps "ft" for the overlay definition.
                    If FeetRadioButton.Checked = True Then
                        ' The typed value is taken as feet and converted to metres for the buffer,
                        ' e.g. 100 becomes 30.48.
                        dSearchDistance = dSearchDistance * 0.3048
                        sSearchUnits = "ft"
                    End If

                    'POPULATE THE LOOKUP LAYER NAME FOR SEARCH LOCUS
                    Dim selectLayerIndex As Integer
                    selectLayerIndex = ListComboBox.SelectedIndex
                    Dim dsIndex As Integer
                    ' The dataset behind the chosen overlay gives the layer name for the filter
                    ' and is later compared with the selected item's dataset.
                    dsIndex = Loader.SIS.GetInt(5, selectLayerIndex, GET_DATASET)
                    searchLayerName = Loader.SIS.GetStr(6, dsIndex, GET_NAMES)

                    'ADD THE SELECTED PROPERTY TO FILTER THE SEARCH OVERLAY
                    Loader.SIS.CreatePropertyFilter(PROPERTY_FILTER_NAME, String.Format("SELECT * FROM {0}", searchLayerName.Replace("\", "_")))

                    'CREATE A TEMPORARY POINT OVERLAY
                    Dim ovIndex As Integer
                    Loader.SIS.GetInt(4, 0, SEARCH_NEW_INDEX)
                    ' The new overlay's index is the current count, so it is added after every
                    ' existing overlay.
                    ovIndex = Loader.SIS.GetInt(4, 0, GET_ATTRIBUTE_DATA)
                    ' The overlay definition receives the raw text from DistanceTextBox, not the
                    ' converted metre value.
                    Loader.SIS.CreateInternalOverlay(String.Format("=OVL_ADD(3~NeighbourNotificationCircles~Metres~{0}~{1}~0~0~0~1~3~1~0~3)", DistanceTextBox.Text, sSearchUnits), ovIndex)
                    ' Flags the temporary overlay so the teardown loop can find it.
                    Loader.SIS.SetInt(5, ovIndex, OVL_SEARCH_HOST, -1)
                    Loader.SIS.SetInt(4, 0, SEARCH_NEW_INDEX, ovIndex)

                    'SORT OUT SEARCH BUFFER
                    'RESET SEARCH BUFFER
                    Loader.SIS.CreateListFromSelection(LIST_SELECTION)
                    ' The same selection is captured twice: LIST_SELECTION is buffered now, and
                    ' LIST_ORIGINAL_SELECTION is reselected on teardown.
                    Loader.SIS.CreateListFromSelection(LIST_ORIGINAL_SELECTION)

                    'SET SEARCH BUFFER TO SELECTED OR CLICKED ITEM
                    Dim bSingleSelect As Boolean = False
                    ' bSingleSelect is True only when exactly one item is selected and it belongs
                    ' to the chosen layer's dataset. That item's row is then highlighted after the
                    ' grid is filled.
                    If Loader.SIS.GetListSize(LIST_SELECTION) = 1 Then
                        Loader.SIS.OpenList(LIST_SELECTION, 0)
                        If Loader.SIS.GetDataset = dsIndex Then bSingleSelect = True
                    End If
                    'CREATE ITEM BUFFER
                    Loader.SIS.CreateBufferFromItems(LIST_SELECTION, dSearchDistance, 0.0)
                    ' This label is the same name passed to DrawList when a single buffer is drawn
                    ' later.
                    Loader.SIS.SetStr(0, 0, Desktop.BUFFER_DEFINITION_LABEL, "neighbour circle")
                    Loader.SIS.SetStr(0, 0, Desktop.LOC_LABEL, "Circle overlapping<cr>")
                    'CREATE LOCUS FROM SEARCH BUFFER
                    Loader.SIS.CreateLocusFromItem(VL_SEARCH_LOOKUP, 2, 2)
                    'CREATE LOOKUP TABLE BASED ON RESULTS
                    Loader.SIS.ScanOverlay(LIST_CIRCLES, ListComboBox.SelectedIndex, String.Empty, VL_SEARCH_LOOKUP)
                    'GET COUNT OF RESULTS
                    Dim iCountOfResults As Integer = 0
                    Try
                        ' A failure reading the list size counts as zero results.
                        iCountOfResults = Loader.SIS.GetListSize(LIST_CIRCLES)
                    Catch
                    End Try
                    Dim blnAllow As Boolean = True

                    ' With zero results the caption stays "Delete", so the next click runs
                    ' teardown.
                    If iCountOfResults = 0 Then
                        blnAllow = False
                        MessageBox.Show("No Circles to Display for selected layer", MyServices2.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    ElseIf iCountOfResults > 1000 Then

                        ' Only counts above 1000 ask for confirmation; 1000 itself proceeds
                        ' silently. Answering No resets the caption, so the next click builds
                        ' again instead of tearing down.
                        If MessageBox.Show(String.Format("Your selection will create {0} notification circles, which may cause a performance reduction or program crash if you don't have a high-power machine.{1} Do you wish to proceed?", iCountOfResults, vbNewLine), MyServices2.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                            blnAllow = False
                            SearchButton.Text = "Display circle"
                        End If
                    End If
                    If blnAllow = True Then
                        ' The grid is filled first, and then the map selection is set to match
                        ' LIST_CIRCLES.
                        PopulateTable(Loader.SIS, ResultsGrid, LIST_CIRCLES, StatusLabel)
                        DeselectAllAndReselectProp()
                        ResultsGrid.ClearSelection()
                        If bSingleSelect Then
                            ' For a single selected item, finds the first row whose item is also
                            ' in LIST_SELECTION. That row is selected and scrolled into view, and
                            ' the buffer is drawn around the item.
                            For iCount = 0 To ResultsGrid.RowCount - 1
                                Dim listindex As Integer
                                listindex = ResultsGrid.Rows(iCount).Tag
                                Loader.SIS.OpenList(LIST_CIRCLES, listindex)
                                If GetListCount(Loader.SIS, LIST_SELECTION) Then
                                    ResultsGrid.ClearSelection()
                                    ResultsGrid.Rows(iCount).Selected = True
                                    ResultsGrid.FirstDisplayedScrollingRowIndex = iCount
                                    Loader.SIS.Redraw(32)
                                    Loader.SIS.DrawList(1, LIST_SELECTION, DRAW_MODE, "neighbour circle", DRAW_FULL, String.Empty)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                ' Reached for 0, empty or non-numeric text, since getDistance returns 0 in those
                ' cases.
                MessageBox.Show("Distance must be a number greater than 0.")
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem displaying your circles: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The caller must already have opened the item with OpenList. The item is copied alone into
    ''' LIST_TEMP and read through a cursor using the tab-separated field names. The '~'-separated
    ''' result becomes one array element per grid cell.
    ''' </summary>
    Private Function getData(ByVal ItemJSON As String) As String()
        Try
            ' Emptying fails when the list does not exist yet, and that failure is ignored.
            Loader.SIS.EmptyList(LIST_TEMP)
        Catch
        End Try
        Loader.SIS.AddToList(LIST_TEMP)
        Dim dataSetCollection As String = ItemJSON

        Loader.SIS.OpenListCursor(CURSOR_TEMP, LIST_TEMP, dataSetCollection)
        Dim stArr As String() = Loader.SIS.GetCursorFieldValues(CURSOR_TEMP, FLD_BOUNDARY_VERTICES, String.Empty).Split("~"c)
        Loader.SIS.CloseCursor(CURSOR_TEMP)
        Return stArr
    End Function

    ''' <summary>
    ''' Disposes the shared Loader.SIS and sets it to Nothing before closing. FormClosing's
    ''' EmptyList then throws, and its own Try swallows the error.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        'clean up and close the dialog
        CType(Loader.SIS, SisProduct).Dispose()
        Loader.SIS = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only digits and control keys such as Backspace get through, so a decimal point or minus sign
    ''' cannot be typed. Pasted text bypasses KeyPress, which is why getDistance and
    ''' txtDistance_Leave still check the value.
    ''' </summary>
    Private Sub txtDistance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DistanceTextBox.KeyPress
        Dim chrEntered As Char
        chrEntered = e.KeyChar
        If Char.IsDigit(chrEntered) = False And Char.IsControl(chrEntered) = False Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Acts on the first selected row only. Its item goes into LIST_DELETE and is combined into
    ''' LIST_CIRCLES with mode 4, the same combination SelectByDrawingButton uses for its hits. The
    ''' grid is rebuilt because row Tags are list positions, and these change when the list changes.
    ''' </summary>
    Private Sub dgvItems_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultsGrid.KeyUp
        If e.KeyCode = Keys.Delete AndAlso ResultsGrid.SelectedRows.Count > 0 Then
            Dim listIndex As Integer = ResultsGrid.SelectedRows(0).Tag
            Loader.SIS.OpenList(LIST_CIRCLES, listIndex)
            Loader.SIS.AddToList(LIST_DELETE)
            Loader.SIS.CombineLists(LIST_CIRCLES, LIST_CIRCLES, LIST_DELETE, 4)
            Loader.SIS.EmptyList(LIST_DELETE)
            PopulateTable(Loader.SIS, ResultsGrid, LIST_CIRCLES, StatusLabel)
        End If
    End Sub

    ''' <summary>
    ''' Puts the row's item alone into LIST_CURSOR, then Redraw(32) and DrawList draw the buffer
    ''' labelled "neighbour circle" around it.
    ''' </summary>
    Private Sub DrawRowItem(ByVal iRow As Object)
        Dim listIndex As Integer = ResultsGrid.Rows(iRow).Tag
        Loader.SIS.OpenList(LIST_CIRCLES, listIndex)
        Try
            Loader.SIS.EmptyList(LIST_CURSOR)
        Catch
        End Try

        Loader.SIS.AddToList(LIST_CURSOR)
        Loader.SIS.Redraw(32)
        Loader.SIS.DrawList(1, LIST_CURSOR, DRAW_MODE, "neighbour circle", DRAW_FULL, String.Empty)
    End Sub

    ''' <summary>
    ''' Also fires while PopulateTable adds rows and when selection is set in code, so the drawn
    ''' buffer follows whichever row becomes current.
    ''' </summary>
    Private Sub dgvItems_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultsGrid.RowEnter
        DrawRowItem(e.RowIndex)
    End Sub

    ''' <summary>
    ''' The form is disabled while waiting for a map click and is always re-enabled at the end. Any
    ''' exception, such as an index of -1 when no row matches, shows the "click on an existing
    ''' property" warning.
    ''' </summary>
    Private Sub btnValidateValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddItemButton.Click
        Me.Enabled = False
        Try
            Do
                Dim dX As Double
                Dim dY As Double
                Dim dZ As Double
                ' Codes 0 and 1 leave without changes, code 3 handles a click, and any other code
                ' repeats the wait.
                Dim iPick As Integer = Loader.SIS.GetPosEx(dX, dY, dZ)
                Select Case iPick
                    Case 0
                        Exit Do
                    Case 1
                        Exit Do
                    Case 3
                        ' Snaps within 0.1 of the click, limited by PROPERTY_FILTER_NAME, which
                        ' the search handler created for the chosen layer.
                        Loader.SIS.Snap2D(dX, dY, 0.1, 0, SNAP_CONTEXT_NAME, PROPERTY_FILTER_NAME, String.Empty)
                        If Loader.SIS.GetInt(0, 0, GET_SNAP_HIT) Then
                            If Not GetListCount(Loader.SIS, LIST_CIRCLES) Then
                                Dim iRowIndex As Integer

                                ' LIST_CURRENT_DATASET holds the snapped item so it can be
                                ' reopened after PopulateTable and the reselect change the open
                                ' item. GetFirstRow needs that item to be open.
                                Loader.SIS.AddToList(LIST_CURRENT_DATASET)
                                Loader.SIS.AddToList(LIST_CIRCLES)
                                PopulateTable(Loader.SIS, ResultsGrid, LIST_CIRCLES, StatusLabel)
                                DeselectAllAndReselectProp()

                                Loader.SIS.OpenList(LIST_CURRENT_DATASET, 0)
                                Loader.SIS.EmptyList(LIST_CURRENT_DATASET)
                                ' Returns -1 when no row holds the item, and Rows(-1) then throws
                                ' into the Catch.
                                iRowIndex = GetFirstRow(Loader.SIS, ResultsGrid, LIST_CIRCLES)

                                ResultsGrid.ClearSelection()
                                ResultsGrid.Rows(iRowIndex).Selected = True
                                DrawRowItem(iRowIndex)
                            Else
                                'item already exists in list, select only the item
                                'locate index of item
                                Dim iRowIndex As Integer = GetFirstRow(Loader.SIS, ResultsGrid, LIST_CIRCLES)
                                ResultsGrid.ClearSelection()
                                ResultsGrid.Rows(iRowIndex).Selected = True

                            End If

                        End If
                        Exit Do
                End Select
            Loop
        Catch
            MessageBox.Show("Please click on an existing property.", "Neighbour Notification Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Despite the handler name, it waits for one map click, snaps to an item, builds a locus from
    ''' it, and scans LIST_CIRCLES for items inside that locus. Any hits are combined into
    ''' LIST_CIRCLES with mode 4 and the grid is rebuilt.
    ''' </summary>
    Private Sub btnDeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectByDrawingButton.Click
        Try
            Me.Enabled = False
            Dim iPick As Integer
            While True
                Dim dX As Double
                Dim dY As Double
                Dim dZ As Double
                iPick = Loader.SIS.GetPosEx(dX, dY, dZ)
                If iPick = 0 Then
                    Exit While
                End If
                If iPick = 1 Then
                    Exit While
                End If
                If iPick = 3 Then
                    Loader.SIS.Snap2D(dX, dY, 0.1, 0, SNAP_CONTEXT_NAME, PROPERTY_FILTER_NAME, String.Empty)

                    If Loader.SIS.GetInt(0, 0, GET_SNAP_HIT) Then
                        Loader.SIS.CreateLocusFromItem(VL_DESELECT, 0, 2)
                        ' LIST_SNAPS_TEMP receives only members of LIST_CIRCLES found in the
                        ' locus, so a click away from listed items changes nothing.
                        Loader.SIS.ScanList(LIST_SNAPS_TEMP, LIST_CIRCLES, String.Empty, VL_DESELECT)
                        If Loader.SIS.GetListSize(LIST_SNAPS_TEMP) > 0 Then
                            Loader.SIS.CombineLists(LIST_CIRCLES, LIST_CIRCLES, LIST_SNAPS_TEMP, 4)
                            Loader.SIS.EmptyList(LIST_SNAPS_TEMP)
                            PopulateTable(Loader.SIS, ResultsGrid, LIST_CIRCLES, StatusLabel)
                        End If
                    End If
                    ' Code 3 ends the wait whether or not the snap hit anything.
                    Exit While
                End If
                ' Keeps the form's message loop running between picks that are not handled.
                Application.DoEvents()
            End While
            DeselectAllAndReselectProp()
        Catch
            MessageBox.Show("Please click on an existing property.", "Neighbour Notification Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Cancelling the folder dialog returns before the view or any file is touched. A chosen folder
    ''' is saved as the next default.
    ''' </summary>
    Private Sub btnFolderSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click

        'OUTPUT DIRECTORY
        Dim sNNTDir As String = Loader.SIS.GetProfileStr("NNTOutputDirectory", String.Empty)
        Dim fb As New FolderBrowserDialog
        fb.Description = "Select a folder to save your output to."
        fb.ShowNewFolderButton = True
        ' Only a stored path containing a directory separator is preselected, so an empty profile
        ' value leaves the dialog's default.
        If sNNTDir.Contains(Path.DirectorySeparatorChar) Then fb.SelectedPath = sNNTDir
        If fb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Loader.SIS.SetProfileStr("NNTOutputDirectory", fb.SelectedPath)
        Else
            Return
        End If


        'SET THE VIEW EXTENT - 0.1 OUTSIDE OF THE CIRCLE OVERLAY OR SELECTION
        'DETERMINE OVERLAY OR SELECTION EXTENT
        Dim minX, minY, minZ, maxX, maxY, maxZ As Double
        ' The extent of the listed items is taken first, and the last overlay's extent is unioned
        ' with it below.
        Loader.SIS.SplitExtent(minX, minY, minZ, maxX, maxY, maxZ, Loader.SIS.GetListExtent(LIST_CIRCLES))

        'DETERMINE CIRCLE TO OVERLAY OR SELECTION EXTENT
        Loader.SIS.CreateListFromOverlay(Loader.SIS.GetInt(4, 0, GET_ATTRIBUTE_DATA) - 1, LIST_OVERLAY)
        Dim minOverX, minOverY, minOverZ, maxOverX, maxOverY, maxOverZ As Double
        Loader.SIS.SplitExtent(minOverX, minOverY, minOverZ, maxOverX, maxOverY, maxOverZ, Loader.SIS.GetListExtent(LIST_OVERLAY))


        'CALCULATE THE NEW VIEW EXTENT
        Dim OverOffux As Double = (IIf(maxOverX > maxX, maxOverX, maxX) - IIf(minX < minOverX, minX, minOverX)) * 0.1
        Dim OverOffy As Double = (IIf(maxOverY > maxY, maxOverY, maxY) - IIf(minY < minOverY, minY, minOverY)) * 0.1

        'SET THE VIEW EXTENT IN SIS
        Loader.SIS.SetViewExtent( _
            IIf(minX < minOverX, minX, minOverX) - OverOffux, _
            IIf(minY < minOverY, minY, minOverY) - OverOffy, _
            0, _
            IIf(maxOverX > maxX, maxOverX, maxX) + OverOffux, _
            IIf(maxOverY > maxY, maxOverY, maxY) + OverOffy, _
            0.0)

        'POPULATE EXPORT FOLDER
        Dim sNewDir As String = fb.SelectedPath
        ' Each enabled export runs in turn into the same folder while the padded view is in
        ' effect.
        If ExportCsvCheckBox.Checked = True Then ExportExcel(sNewDir)
        If ExportJpegCheckBox.Checked = True Then ExportJpeg(sNewDir)
        If ExportPdfCheckBox.Checked = True Then ExportPdf(sNewDir)

        Loader.SIS.DoCommand("=ZMAPEXT")
        MsgBox("Export files stored in:" & vbNewLine & sNewDir, MsgBoxStyle.Information, "Neighbour Notification Tool")

    End Sub

    ''' <summary>
    ''' Makes the map selection match the list shown in the grid.
    ''' </summary>
    Private Sub DeselectAllAndReselectProp()
        Loader.SIS.DeselectAll()
        Loader.SIS.SelectList(LIST_CIRCLES)
    End Sub

    ''' <summary>
    ''' The header joins column titles unquoted, and each cell value is wrapped in double quotes.
    ''' Null cells stay empty, and TrimEnd removes every trailing comma, so a row ending in empty
    ''' cells is shortened; for example, "a" followed by two nulls is written as "a". StreamWriter
    ''' replaces any existing file.
    ''' </summary>
    Private Sub ExportExcel(ByVal sDir As String)
        Dim sLonLat As String = System.IO.Path.Combine(sDir, "List_of_properties_within_notification_zone.csv")
        Dim oWriter As StreamWriter = New StreamWriter(sLonLat)
        Dim headerLine As String
        Dim oHeaderLine As New StringBuilder
        Dim oCell As DataGridViewCell
        For Each c As DataGridViewColumn In ResultsGrid.Columns
            oHeaderLine.Append(c.HeaderText)
            oHeaderLine.Append(","c)
        Next
        headerLine = oHeaderLine.ToString.TrimEnd(","c)
        oWriter.WriteLine(headerLine)
        Dim sLine As New StringBuilder
        For Each r As DataGridViewRow In ResultsGrid.Rows
            For Each oCell In r.Cells
                If IsNothing(oCell.Value) = True Then
                    sLine.Append(","c)
                Else
                    sLine.AppendFormat("{0}{1}{0},", """"c, oCell.Value.ToString)
                End If
            Next
            headerLine = sLine.ToString.TrimEnd(","c)
            oWriter.WriteLine(headerLine)
            sLine.Length = 0
        Next
        oWriter.Close()
    End Sub

    Private Sub ExportJpeg(ByVal sDir As String)
        Dim sMap As String = System.IO.Path.Combine(sDir, "Map_within_notification_zone.jpg")
        Loader.SIS.ExportJpeg(sMap, 1700, 2200)
    End Sub

    Private Sub ExportPdf(ByVal sDir As String)
        Dim sMap As String = System.IO.Path.Combine(sDir, "Map_within_notification_zone.pdf")
        Loader.SIS.ExportPdf(sMap, "A3", String.Empty)
    End Sub

    ''' <summary>
    ''' Errors are ignored because Loader.SIS may already be Nothing after the cancel handler.
    ''' </summary>
    Private Sub NeighbourNotificationDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Loader.SIS.EmptyList(LIST_CIRCLES)
        Catch
        End Try
    End Sub

    Private Sub cmbProperty_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListComboBox.SelectedIndexChanged
        ' Clearing the selection stores an empty value, so the next dialog starts with nothing
        ' matched.
        If ListComboBox.SelectedIndex = -1 Then
            Loader.SIS.SetProfileStr("NNTLastLayerSelected", String.Empty)
        Else
            Loader.SIS.SetProfileStr("NNTLastLayerSelected", ListComboBox.SelectedItem)
        End If
    End Sub

    Private Sub txtDistance_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DistanceTextBox.Leave
        ' IsNumeric guards against pasted text, so only numeric values are stored.
        If IsNumeric(DistanceTextBox.Text) Then
            Loader.SIS.SetProfileStr("NNTLastDistance", DistanceTextBox.Text)
        End If
    End Sub

    ''' <summary>
    ''' Tests the item currently open: it is added alone to LIST_COUNT_TEMP and combined with
    ''' listName in mode 1. The result is True when anything remains, and callers use it as a
    ''' membership test. The temp list is emptied afterwards.
    ''' </summary>
    Private Function GetListCount(ByVal sis As Talbenor.SIS.GisLink.Library.Desktop, ByVal listName As String) As Boolean
        GetListCount = False
        Loader.SIS.AddToList(LIST_COUNT_TEMP)
        Loader.SIS.CombineLists(LIST_COUNT_TEMP, LIST_COUNT_TEMP, listName, 1)
        If Loader.SIS.GetListSize(LIST_COUNT_TEMP) > 0 Then GetListCount = True
        Loader.SIS.EmptyList(LIST_COUNT_TEMP)
    End Function

    ''' <summary>
    ''' Sets the count label, then rebuilds the grid. Columns come from the schema of the first
    ''' item's dataset, and one row is added per list position, with Tag holding that position.
    ''' </summary>
    Private Sub PopulateTable(ByVal sis As Talbenor.SIS.GisLink.Library.Desktop, ByVal dg As DataGridView, ByVal listName As String, ByVal listLabel As Label)

        ' display wait cursor
        Cursor.Current = Cursors.WaitCursor

        'populate table
        Dim iListCount As Integer = 0
        Try
            iListCount = sis.GetListSize(listName)
        Catch
        End Try
        If Not IsNothing(listLabel) Then
            ' One item shows the singular text. Any other count, including 0, shows for example "3
            ' Properties in At Least One Circle".
            If iListCount = 1 Then
                listLabel.Text = "Map Object Count: " & "Property in One Circle"
            Else
                listLabel.Text = iListCount & " Properties in At Least One Circle"
            End If
        End If

        dg.Rows.Clear()

        '----Create Datagridview columns-----
        Dim iColumn, iRow As Integer
        'GET COLUMN WIDTHS
        Dim colWidths As New List(Of Integer)
        ' Widths are saved by position before the columns are cleared, so widths the user set
        ' survive a rebuild with the same schema.
        For iColumn = 0 To dg.ColumnCount - 1
            colWidths.Add(dg.Columns(iColumn).Width)
        Next iColumn

        dg.Columns.Clear()

        If iListCount > 0 Then

            ' open the first list in list variable
            sis.OpenList(listName, 0)

            ' get the schema index
            Dim iSchema = GetSchemaIndex(sis)

            Dim sb As New StringBuilder

            Dim numOfFields, iField As Integer
            Loader.SIS.GetOverlaySchema(iSchema, SCHEMA_TEMP)
            Loader.SIS.LoadSchema(SCHEMA_TEMP)
            ' The field count and names below come from the schema just loaded into SCHEMA_TEMP.
            numOfFields = Loader.SIS.GetInt(11, 0, GET_FIELD_COUNT)

            Dim nameList As New StringBuilder
            Dim sName As String

            For iColumn = 0 To numOfFields - 1
                sName = Loader.SIS.GetStr(12, iColumn, GET_FIELD_SHORT_NAME)
                nameList.Append(sName)
                nameList.Append(","c)
                ' Column headers use short field names, while getData is given the full names
                ' built in the next loop, in the same field order.
                dg.Columns.Add("Tag" & iColumn.ToString, Loader.SIS.GetStr(12, iColumn, GET_FIELD_SHORT_NAME))
                'SET THE COLUMN WIDTH
                If iColumn < colWidths.Count Then
                    dg.Columns(iColumn).Width = colWidths(iColumn)
                End If
            Next iColumn

            nameList.ToString.TrimEnd(","c)

            For iField = 0 To numOfFields - 1
                Dim sFieldName As String = Loader.SIS.GetStr(12, iField, GET_FIELD_NAME)
                sb.Append(sFieldName)
                sb.Append(ControlChars.Tab)
            Next iField
            allFieldNames = sb.ToString()


            ' Every row is assumed to share the first item's schema, because the columns were
            ' built only from that item.
            For iRow = 0 To iListCount - 1
                Loader.SIS.OpenList(listName, iRow)
                Dim stArr As String() = getData(allFieldNames)
                Dim r As New DataGridViewRow
                r.CreateCells(dg, stArr)
                ' Row handlers read this Tag to reopen the row's item in the list.
                r.Tag = iRow
                Try
                    dg.Rows.Add(r)
                Catch ex As Exception
                    ' A row that fails to add is reported and skipped, and the loop continues.
                    MessageBox.Show(ex.Message)
                End Try
            Next iRow

        End If

        'finished, show the hourglass as before.
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns the first overlay index whose dataset equals the open item's dataset, or -1 when
    ''' none does. A lookup that throws is treated as dataset 0.
    ''' </summary>
    Private Function GetSchemaIndex(ByVal sis As Talbenor.SIS.GisLink.Library.Desktop) As Integer
        Dim iSchema As Integer = -1
        Dim iDataset As Integer = sis.GetDataset
        Dim x As Integer

        For x = 0 To (sis.GetInt(4, 0, GET_ATTRIBUTE_DATA) - 1)
            Dim ds As Integer = 0
            Try
                ds = sis.GetInt(5, x, GET_DATASET)
            Catch
            End Try
            If ds = iDataset Then
                iSchema = x
                Exit For
            End If
        Next
        GetSchemaIndex = iSchema
    End Function
    ''' <summary>
    ''' The currently open item is placed in LIST_ROWTEST, and each row's item is reopened and
    ''' tested against it. The loop returns the first matching grid row, or -1. Reopening
    ''' LIST_ROWTEST before emptying it leaves the original item open for the caller.
    ''' </summary>
    Private Function GetFirstRow(ByVal sis As Talbenor.SIS.GisLink.Library.Desktop, ByVal dg As DataGridView, ByVal listName As String) As Integer
        Dim index As Integer = -1
        Dim x, iRow As Integer
        sis.AddToList(LIST_ROWTEST)
        For x = 0 To (dg.RowCount - 1)
            iRow = dg.Rows(x).Tag
            sis.OpenList(listName, iRow)
            If GetListCount(sis, LIST_ROWTEST) Then
                index = x
                Exit For
            End If
        Next
        sis.OpenList(LIST_ROWTEST, 0)
        sis.EmptyList(LIST_ROWTEST)
        Return index
    End Function

    ''' <summary>
    ''' Writes the profile key that the constructor reads for this checkbox. The handler also fires
    ''' when the constructor changes Checked, writing the same value back.
    ''' </summary>
    Private Sub ExportCsvCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCsvCheckBox.CheckedChanged
        Dim sValue As String = "FALSE"
        If ExportCsvCheckBox.Checked Then
            sValue = "TRUE"
        End If
        Loader.SIS.SetProfileStr("NNTKeepJpeg", sValue)
    End Sub

    Private Sub ExportJpegCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportJpegCheckBox.CheckedChanged
        Dim sValue As String = "FALSE"
        If ExportJpegCheckBox.Checked Then
            sValue = "TRUE"
        End If
        Loader.SIS.SetProfileStr("NNTKeepPdf", sValue)
    End Sub

    Private Sub ExportPdfCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportPdfCheckBox.CheckedChanged
        Dim sValue As String = "FALSE"
        If ExportPdfCheckBox.Checked Then
            sValue = "TRUE"
        End If
        Loader.SIS.SetProfileStr("NNTKeepExcel", sValue)
    End Sub

End Class
