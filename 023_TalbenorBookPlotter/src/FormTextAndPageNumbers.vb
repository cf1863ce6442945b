' Places map-book labels on the desktop: edge continuation markers, page number and page N of N
' text, book plot labels and per-item markers. Each button handler records the active tool in
' MyBookPlotterTool, hands the desktop to the parent through Takeover, creates a text item styled
' by SetLabelProperties, and usually registers OnToolSelected for the tool-selected event. When
' that event fires, OnToolSelected rereads the matching text box through GetFormStringMapValue,
' rewrites the selected item, deselects it and removes its own trigger. The tool list shows one
' group of tab pages at a time by moving pages between OptionTabs and a hidden TabControl.
Imports Talbenor.SIS.GisLink.Library
Public Class FormTextAndPageNumbers
    ''' <summary>
    ''' Setting index 0 raises SelectedIndexChanged, so the continuation marker tab is showing when
    ''' the form opens; checking the box raises CheckedChanged, which makes the form TopMost.
    ''' </summary>
    Private Sub FormTextAndPageNumbers_Load(sender As Object, e As EventArgs) Handles Me.Load
        ToolList.SelectedIndex = 0
        TopMostCheckBox.Checked = True
    End Sub
    ''' <summary>
    ''' A placement button may have registered OnToolSelected without the event ever firing, so the
    ''' handler is removed on close; any error from the host here is swallowed so closing still goes
    ''' ahead.
    ''' </summary>
    Private Sub FormTextAndPageNumbers_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            SIS.RemoveTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handles one tool-selected event and then unregisters itself, so each button click leads to
    ''' one rewrite at most. The branch depends on MyBookPlotterTool as set by the last button
    ''' clicked. For example, the North tool with NorthBox "12" writes "12 Page North Continuation
    ''' of" to #TEXT. AllContinuationMarkers, PagePerItemPropertyMarker and the tools with no button
    ''' have no case below, so for them the item is only deselected.
    ''' </summary>
    Private Sub OnToolSelected(sender As Object, e As SisClickArgs)

        Dim MarkerText As String = String.Empty

        'Take stock of the text to place into the Markers
        Dim strval As String = GetFormStringMapValue()

        ' The Desktop field is replaced by the object returned here, so every later call in this
        ' handler, and in other methods that use the field, goes to it.
        Desktop = SIS.TakeoverDesktop()

        Select Case MyBookPlotterTool
            Case BookPlotterTool.NorthContinuationMarker
                MarkerText = "North Continuation of"
            Case BookPlotterTool.SouthContinuationMarker
                MarkerText = "South Continuation of"
            Case BookPlotterTool.EastContinuationMarker
                MarkerText = "East Continuation of"
            Case BookPlotterTool.WestContinuationMarker
                MarkerText = "West Continuation of"
            Case BookPlotterTool.PageNumber
                MarkerText = "PageNumber"
            Case BookPlotterTool.PageNofN
                MarkerText = "PageNofN"
        End Select
        ' The second Select builds on the MarkerText chosen by the first, so both must list the
        ' same tools.
        Select Case MyBookPlotterTool
            Case BookPlotterTool.NorthContinuationMarker, BookPlotterTool.SouthContinuationMarker, BookPlotterTool.EastContinuationMarker, BookPlotterTool.WestContinuationMarker
                MarkerText = Trim(strval) & " Page " & MarkerText
                'Place the Text in as a Label
                DesktopCalls.OpenSelection(Desktop, 0)
                DesktopCalls.WriteString(Desktop, 0, 0, "#TEXT", MarkerText)
                DesktopCalls.UpdateItem(Desktop)
            ' For page number tools #TEXT keeps the bare token "PageNumber" or "PageNofN", #FIELD
            ' gets the prefix, and a third property gets the whole string; PageNumberBox "Book A"
            ' gives field "Book A Page " and "Book A Page PageNumber".
            Case BookPlotterTool.PageNumber, BookPlotterTool.PageNofN
                DesktopCalls.OpenSelection(Desktop, 0)
                DesktopCalls.WriteString(Desktop, 0, 0, "#TEXT", MarkerText)
                DesktopCalls.WriteString(Desktop, 0, 0, "#FIELD", Trim(strval) & " Page ")
                DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268138546), Trim(strval) & " Page " & MarkerText)
                DesktopCalls.UpdateItem(Desktop)
            ' Only #FIELD is written, so the text set when the label was created stays as it was.
            Case BookPlotterTool.BookPlotLabel
                DesktopCalls.OpenSelection(Desktop, 0)
                DesktopCalls.WriteString(Desktop, 0, 0, "#FIELD", Trim(strval) & " Page ")
                DesktopCalls.UpdateItem(Desktop)
        End Select

        DesktopCalls.DeselectAll(Desktop)

        ' The desktop is disposed before the trigger is removed; a new button click takes the
        ' desktop over again through the parent.
        CType(Desktop, SisProduct).Dispose()
        SIS.RemoveTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
        'end of OnToolSelected
    End Sub
    ''' <summary>
    ''' Returns the text box matching MyBookPlotterTool. Most boxes are trimmed, but BookLabelBox
    ''' and PerItemBox come back exactly as typed. None, PlotIndex, OverlapStyles and NewMapFrame
    ''' have no case and return an empty string.
    ''' </summary>
    Private Function GetFormStringMapValue() As String

        'Retrive the user inputed text from the Dialogue to put into the label, depending on what Dialogue Tab.
        Dim strval As String = String.Empty

        Select Case MyBookPlotterTool

            Case BookPlotterTool.NorthContinuationMarker
                strval = NorthBox.Text.Trim
            Case BookPlotterTool.SouthContinuationMarker
                strval = SouthBox.Text.Trim
            Case BookPlotterTool.EastContinuationMarker
                strval = EastBox.Text.Trim
            Case BookPlotterTool.WestContinuationMarker
                strval = WestBox.Text.Trim
            Case BookPlotterTool.AllContinuationMarkers
                ' Trimmed here, like the single marker boxes.
                strval = AllMarkersBox.Text.Trim
            Case BookPlotterTool.PageNumber
                strval = PageNumberBox.Text.Trim
            Case BookPlotterTool.PageNofN
                strval = PageNofNBox.Text.Trim
            Case BookPlotterTool.BookPlotLabel
                strval = BookLabelBox.Text
            Case BookPlotterTool.PagePerItemPropertyMarker

                strval = PerItemBox.Text
        End Select

        Return strval

        'end of GetFormStringMapValue
    End Function
    ''' <summary>
    ''' The one-argument overload picks slant and height by comparing the marker text with resource
    ''' strings. These are the same strings the button handlers pass, so the North, East and West
    ''' buttons get slant 14, South gets 6, and the book plot label gets slant 6 with height 14. Any
    ''' other text gets slant 0 and the default height 10. It then creates a group and a text item
    ''' at the origin and passes these values to the four-argument overload.
    ''' </summary>
    Sub SetLabelProperties(ByRef MarkerText As String)

        Dim IdealLabelHeight As Integer = 10
        Dim IdealLabelSlant As Integer

        Select Case MarkerText
            Case ResourceStrings.GetString(-268139180)
                IdealLabelSlant = 14
            Case ResourceStrings.GetString(-268139168)
                IdealLabelSlant = 6
            Case ResourceStrings.GetString(-268139140)
                IdealLabelSlant = 14
            Case ResourceStrings.GetString(-268139145)
                IdealLabelSlant = 14
            Case ResourceStrings.GetString(-268134690)
                IdealLabelSlant = 6
                IdealLabelHeight = 14
            Case Else
                IdealLabelSlant = 0
        End Select
        'Set Label Properties
        DesktopCalls.CreateGroup(Desktop, String.Empty)
        ' The group is created first, and this text item is the one the four-argument overload
        ' writes to.
        DesktopCalls.CreateText(Desktop, 0, 0, 0, MarkerText)
        SetLabelProperties(MarkerText, 0, IdealLabelSlant, IdealLabelHeight)

        'end of SetLabelProperties
    End Sub

    ''' <summary>
    ''' Places eight labels on the current extent: one at each edge midpoint and one at each corner.
    ''' All of them are collected in a named list, which is cleared first so it holds only this
    ''' run's labels. The prefix is added only to non-empty input, so a blank box gives "North
    ''' Continuation of" rather than " Page North Continuation of". For an extent from x 0..100 and
    ''' y 0..50, xMid is 50 and yMid is 25. North goes at (50,50), south at (50,0), east at (100,25)
    ''' with angle -90, and west at (0,25) with angle 90.
    ''' </summary>
    Private Sub PlaceNorthSouthEastWestMarkers()
        Dim strval As String = GetFormStringMapValue()
        If strval <> String.Empty Then
            strval &= " Page "
        End If

        Dim y1 As Double, x1 As Double, y2 As Double, x2 As Double, xMid As Double, yMid As Double, z1 As Double, z2 As Double
        ' TrySplitExtent fills the six coordinates ByRef. Below, x1 and y1 are used for the west
        ' and south sides and x2 and y2 for the east and north sides.
        DesktopCalls.TrySplitExtent(Desktop, x1, y1, z1, x2, y2, z2, DesktopCalls.GetExtent(Desktop))
        xMid = (x1 + x2) / 2
        yMid = (y1 + y2) / 2

        Dim listName As String = ResourceStrings.GetString(-268134685)
        DesktopCalls.ClearList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, xMid, y2, 0, strval & "North Continuation of")
        SetLabelProperties(strval & "North Continuation of", 0, 14, 10)
        ' AddToList is called once for each label, right after its properties are committed by
        ' UpdateItem.
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, xMid, y1, 0, strval & "South Continuation of")
        SetLabelProperties(strval & "South Continuation of", 0, 6, 10)
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, x2, yMid, 0, strval & "East Continuation of")
        SetLabelProperties(strval & "East Continuation of", -90, 14, 10)
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, x1, yMid, 0, strval & "West Continuation of")
        SetLabelProperties(strval & ResourceStrings.GetString(-268139145), 90, 14, 10)
        DesktopCalls.AddToList(Desktop, listName)

        ' The four corner labels all use angle 0 and differ only in text and slant (10, 8, 2 and
        ' 0); their height stays at 10.
        DesktopCalls.CreateText(Desktop, x1, y2, 0, strval & ResourceStrings.GetString(-268134672))
        SetLabelProperties(strval & ResourceStrings.GetString(-268139262), 0, 10, 10)
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, x2, y2, 0, strval & ResourceStrings.GetString(-268134774))
        SetLabelProperties(strval & ResourceStrings.GetString(-268139237), 0, 8, 10)
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, x1, y1, 0, strval & ResourceStrings.GetString(-268134780))
        SetLabelProperties(strval & ResourceStrings.GetString(-268139244), 0, 2, 10)
        DesktopCalls.AddToList(Desktop, listName)

        DesktopCalls.CreateText(Desktop, x2, y1, 0, strval & ResourceStrings.GetString(-268134754))
        SetLabelProperties(strval & ResourceStrings.GetString(-268134754), 0, 0, 10)
        DesktopCalls.AddToList(Desktop, listName)
    End Sub

    ''' <summary>
    ''' MyBookPlotterTool starts at None. The handlers below set North, South, East, West,
    ''' AllContinuationMarkers, PageNumber, PageNofN, PagePerItemPropertyMarker and BookPlotLabel.
    ''' </summary>
    Public Enum BookPlotterTool
        None
        NorthContinuationMarker
        SouthContinuationMarker
        EastContinuationMarker
        WestContinuationMarker
        AllContinuationMarkers
        PageNumber
        PageNofN
        PlotIndex
        OverlapStyles
        NewMapFrame
        PagePerItemPropertyMarker
        BookPlotLabel
    End Enum
    ''' <summary>
    ''' Creates a group and a text item at the origin holding the literal marker token, with angle
    ''' 0, slant 0 and height 10. OnToolSelected later adds the page prefix to this item through
    ''' #FIELD.
    ''' </summary>
    Public Sub PlaceMarker(MarkerType As String)
        DesktopCalls.CreateGroup(Desktop, String.Empty)
        DesktopCalls.CreateText(Desktop, 0, 0, 0, MarkerType)
        SetLabelProperties(MarkerType, 0, 0, 10)
    End Sub

    ''' <summary>
    ''' Creates a square 0.012 units across, centred on the origin, writes two string properties and
    ''' one integer property to it, and commits them with UpdateItem.
    ''' </summary>
    Public Sub PlaceIndexKey()
        DesktopCalls.CreateGroup(Desktop, String.Empty)
        DesktopCalls.CreateRectangle(Desktop, -0.006, -0.006, 0.006, 0.006)
        DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268129384), ".")
        DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268129348), "Arial")
        DesktopCalls.WriteInt(Desktop, 0, 0, ResourceStrings.GetString(-268129685), -1)
        DesktopCalls.UpdateItem(Desktop)
    End Sub

    ''' <summary>
    ''' Writes the text, fixed style strings, height, slant and angle to the current item and
    ''' commits them with UpdateItem. It needs a current item, either just created or opened from
    ''' the selection, or the writes have nothing to go to.
    ''' </summary>
    Private Sub SetLabelProperties(ByVal MarkerText As String, ByVal Angle As Double, ByVal IdealLabelSlant As Integer, ByVal IdealLabelHeight As Integer)

        DesktopCalls.WriteString(Desktop, 0, 0, "#TEXT", MarkerText)
        DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268129384), ".")
        DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268131359))
        DesktopCalls.WriteString(Desktop, 0, 0, ResourceStrings.GetString(-268134744), ResourceStrings.GetString(-268134747))
        DesktopCalls.WriteInt(Desktop, 0, 0, ResourceStrings.GetString(-268139576), IdealLabelHeight)
        DesktopCalls.WriteInt(Desktop, 0, 0, ResourceStrings.GetString(-268134735), IdealLabelSlant)
        DesktopCalls.WriteDouble(Desktop, 0, 0, ResourceStrings.GetString(-268135100), Angle)
        DesktopCalls.UpdateItem(Desktop)

    End Sub
    ''' <summary>
    ''' Draws every item with black text. A selected item is drawn on LightGray instead of the
    ''' system highlight, with a focus rectangle added.
    ''' </summary>
    Private Sub ToolList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles ToolList.DrawItem
        If (e.State And DrawItemState.Selected) <> 0 Then	'	The selected item is not reset when it loses the focus!
            ' Xor clears only the Selected bit, so DrawBackground uses the LightGray passed as the
            ' back colour instead of the highlight colour.
            e = New DrawItemEventArgs(e.Graphics, e.Font, e.Bounds, e.Index, e.State Xor DrawItemState.Selected, e.ForeColor, Color.LightGray)
            e.DrawBackground()
            e.Graphics.DrawString(ToolList.Items(e.Index).ToString(), e.Font, Brushes.Black, e.Bounds, StringFormat.GenericDefault)
            e.DrawFocusRectangle()
        Else
            e.DrawBackground()
            e.Graphics.DrawString(ToolList.Items(e.Index).ToString(), e.Font, Brushes.Black, e.Bounds, StringFormat.GenericDefault)
        End If
    End Sub

    ''' <summary>
    ''' Moves every visible page into HiddenTabs, then moves back the first page whose Tag matches
    ''' the chosen index: 0 is "ContinuationMarkers", 1 is "PageBorderNames" and 2 is "PageNumbers".
    ''' An index of -1 (no selection) changes nothing, and any other index throws.
    ''' </summary>
    Private Sub ToolList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolList.SelectedIndexChanged
        If ToolList.SelectedIndex <> -1 Then

            'Put all TabPages back in, ready to pick the selection
            For Each TabPage As TabPage In OptionTabs.TabPages
                HiddenTabs.TabPages.Add(TabPage)
            Next
            OptionTabs.TabPages.Clear()

            Dim tag As String = Nothing

            Select Case ToolList.SelectedIndex
            'MP tab pages must always be the Index+1 to the List Box item

                Case 0 'MP Continuation Markers = 1. 
                    tag = "ContinuationMarkers" '(TP = 1) MP Continuation Marker
                Case 1 ' PageNumberings
                    tag = "PageBorderNames" '(TP = 2)Page Numberings
                Case 2 ' Markers, incl Page Numbers
                    tag = "PageNumbers"

                Case Else
                    Throw New Exception("ListBox1_SelectedIndexChanged - Bug! - Invalid list Item seen in the selected list box!")
            End Select


            ' Adding a page to OptionTabs takes it out of HiddenTabs, which is the collection
            ' being looped over, so the loop stops right after the first match.
            For Each TabPage As TabPage In HiddenTabs.TabPages
                If TabPage.Tag = tag Then
                    OptionTabs.TabPages.Add(TabPage)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the label twice. The one-argument overload creates a group and a text item from the
    ''' resource string with slant 6 and height 14. The four-argument call then overwrites the same
    ''' item's text with the untrimmed BookLabelBox value, using the same slant and height.
    ''' </summary>
    Private Sub ButtonCreateBookPlotLabel_Click(sender As Object, e As EventArgs) Handles BookLabelButton.Click
        MyBookPlotterTool = BookPlotterTool.BookPlotLabel
        Try
            myparent.Takeover(Desktop)
            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)

            Dim MarkerText As String = ResourceStrings.GetString(-268134690)
            SetLabelProperties(MarkerText)

            SetLabelProperties(GetFormStringMapValue(), 0, 6, 14)

            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub
    ''' <summary>
    ''' The owner whose Takeover is called before any desktop work in each button handler.
    ''' </summary>
    Private myparent As BookPlotter
    Private Desktop As Desktop
    Private SIS As SisApplication
    ''' <summary>
    ''' Shared by the handlers, OnToolSelected and GetFormStringMapValue. Clicking another button
    ''' before the event fires changes both the text box that is read and the branch that is taken.
    ''' </summary>
    Private MyBookPlotterTool As BookPlotterTool = BookPlotterTool.None
    ''' <summary>
    ''' Stores the host objects, switches the list to owner drawing, and moves all designer tab
    ''' pages into HiddenTabs. OptionTabs then stays empty until Load selects index 0.
    ''' </summary>
    Public Sub New(sisApp As SisApplication, sisDesktop As Desktop, myparent As BookPlotter)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SIS = sisApp
        Desktop = sisDesktop
        Me.myparent = myparent
        ToolList.DrawMode = DrawMode.OwnerDrawFixed
        ' ItemHeight is an Integer, so the product is rounded back to an integer; a height of 16
        ' becomes 24.
        ToolList.ItemHeight *= 1.5

        HiddenTabs = New TabControl()
        For Each tabPage As TabPage In OptionTabs.TabPages
            HiddenTabs.TabPages.Add(tabPage)
        Next

    End Sub

    Private HiddenTabs As TabControl = Nothing

    Private Sub TopMostCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles TopMostCheckBox.CheckedChanged
        Me.TopMost = TopMostCheckBox.Checked
        ' DoEvents processes pending messages so the TopMost change takes effect straight away.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates a north marker from the resource string; the one-argument overload gives it slant 14
    ''' and height 10. The desktop is disposed here, and OnToolSelected takes the desktop over again
    ''' when the event fires.
    ''' </summary>
    Private Sub ButtonPlaceNorthMarker_Click(sender As Object, e As EventArgs) Handles NorthMarkerButton.Click
        MyBookPlotterTool = BookPlotterTool.NorthContinuationMarker
        Try
            myparent.Takeover(Desktop)
            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            Dim MarkerText As String = ResourceStrings.GetString(-268139180)
            SetLabelProperties(MarkerText)
            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    Private Sub ButtonPlaceSouthMarker_Click(sender As Object, e As EventArgs) Handles SouthMarkerButton.Click
        MyBookPlotterTool = BookPlotterTool.SouthContinuationMarker

        Try
            myparent.Takeover(Desktop)
            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            Dim MarkerText As String = ResourceStrings.GetString(-268139168)
            SetLabelProperties(MarkerText)
            CType(Desktop, SisProduct).Dispose()
        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    Private Sub ButtonPlaceWestMarker_Click(sender As Object, e As EventArgs) Handles WestMarkerButton.Click
        MyBookPlotterTool = BookPlotterTool.WestContinuationMarker

        Try
            myparent.Takeover(Desktop)

            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            Dim MarkerText As String = ResourceStrings.GetString(-268139145)
            SetLabelProperties(MarkerText)
            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    Private Sub ButtonPlaceEastMarker_Click(sender As Object, e As EventArgs) Handles EastMarkerButton.Click
        MyBookPlotterTool = BookPlotterTool.EastContinuationMarker

        Try
            myparent.Takeover(Desktop)

            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            Dim MarkerText As String = ResourceStrings.GetString(-268139140)

            SetLabelProperties(MarkerText)
            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Registers no trigger and places all eight labels at once. It goes ahead only when exactly
    ''' one item is selected and that item's property reads "Book Plot Sheet". Any other selection
    ''' count or value shows a message and places nothing.
    ''' </summary>
    Private Sub ButtonPlaceAllMarkers_Click(sender As Object, e As EventArgs) Handles AllMarkersButton.Click
        MyBookPlotterTool = BookPlotterTool.AllContinuationMarkers
        Try
            myparent.Takeover(Desktop)

            Dim blnOKtoContinue As Boolean = False

            Dim count = DesktopCalls.GetSelectionCount(Desktop)
            If count = 1 Then
                DesktopCalls.OpenSelection(Desktop, 0)
                If DesktopCalls.ReadString(Desktop, 0, 0, ResourceStrings.GetString(-268129277)) = "Book Plot Sheet" Then
                    blnOKtoContinue = True
                End If
            End If

            If blnOKtoContinue Then
                PlaceNorthSouthEastWestMarkers()
            Else
                MsgBox("Select only 1 BookPlot Sheet (white) and try again.", vbOKOnly + vbInformation, BookPlotter.gvars.appTitle)
            End If

            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Places the literal "PageNumber" token. Its prefix and full text are added when
    ''' OnToolSelected handles the event.
    ''' </summary>
    Private Sub ButtonPageNumber_Click(sender As Object, e As EventArgs) Handles PageNumberButton.Click
        MyBookPlotterTool = BookPlotterTool.PageNumber
        Try
            myparent.Takeover(Desktop)
            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            PlaceMarker("PageNumber")
            CType(Desktop, SisProduct).Dispose()
        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the page number button, but with the "PageNofN" token.
    ''' </summary>
    Private Sub ButtonPageNofN_Click(sender As Object, e As EventArgs) Handles PageNofNButton.Click
        MyBookPlotterTool = BookPlotterTool.PageNofN
        Try
            myparent.Takeover(Desktop)
            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)

            PlaceMarker("PageNofN")
            CType(Desktop, SisProduct).Dispose()
        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    ''' <summary>
    ''' The label text is "BPI=" followed by the trimmed PerItemBox value. OnToolSelected has no
    ''' case for this tool, so the item keeps this text after the event.
    ''' </summary>
    Private Sub ButtonPagePerItem_Click(sender As Object, e As EventArgs) Handles PerItemButton.Click
        MyBookPlotterTool = BookPlotterTool.PagePerItemPropertyMarker
        Try
            myparent.Takeover(Desktop)


            SIS.AddTrigger("SIS_EVENT_TOOL_SELECTED", AddressOf OnToolSelected)
            Dim MarkerText As String = "BPI=" & PerItemBox.Text.Trim
            SetLabelProperties(MarkerText)

            CType(Desktop, SisProduct).Dispose()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage("Commmand terminated abnormally:" & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
        End Try
    End Sub
End Class
