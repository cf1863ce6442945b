' Provides a tool window for marking up a print template with book plot markers: continuation
' labels, page numbers, page N of N, an index keymap area, per-item property labels and book title
' prompts. A toolbar button picks a tool through SetControlVisibility, which shows the matching
' prompt controls and stores the tool in currentCommand. ButtonOK_Click then takes over the
' desktop, registers createGroup for the AComPlaceGroup::End trigger and builds a group with
' PlaceLabel, PlaceMarker or PlaceIndexKey. AllContinuationMarkers is the exception: it places
' eight texts round the selected map frame at once. When the trigger fires, createGroup writes
' prompt and prefix properties on the selected item, resets the controls and removes the trigger
' again.
Option Strict Off
Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library

Public Class FormTools
    ''' <summary>
    ''' Desktop handle used by every sis* call. It is disposed at the end of each OK action, and
    ''' createGroup takes a fresh one from app.TakeoverDesktop before writing properties.
    ''' </summary>
    Dim sis As Desktop
    ''' <summary>
    ''' Host application object. Triggers are added to and removed from it, and createGroup takes
    ''' its desktop from it.
    ''' </summary>
    Dim app As SisApplication
    ''' <summary>
    ''' Owning bookplotter, whose Takeover is called before any placement in ButtonOK_Click.
    ''' </summary>
    Dim _parent As bookplotter
    ''' <summary>
    ''' Tool chosen on the toolbar. ButtonOK_Click and createGroup both branch on it, and
    ''' TurnOffControls puts it back to None. It must still hold the chosen tool when the placement
    ''' trigger fires, so picking another toolbar button before then changes what createGroup
    ''' writes.
    ''' </summary>
    Dim currentCommand As BookPlotterTool = BookPlotterTool.None

    ''' <summary>
    ''' Tools offered by the toolbar. OverlapStyles and NewMapFrame have no OK action:
    ''' SetControlVisibility hides the controls for them and leaves currentCommand at None.
    ''' </summary>
    Enum BookPlotterTool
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
    ''' Keeps the host application, the desktop handle and the owning bookplotter for the later
    ''' handlers; nothing is placed until a tool is chosen and OK is pressed.
    ''' </summary>
    Sub New(ByVal sisApp As SisApplication, ByVal sisDesktop As Desktop, ByVal myparent As bookplotter)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        app = sisApp
        sis = sisDesktop
        _parent = myparent
    End Sub

    ''' <summary>
    ''' Starts from every control hidden and currentCommand at None. It then shows the instruction
    ''' box, caption, text box and OK button the tool needs and records the tool. The caption
    ''' changes per tool (Prefix, Formula, Prompt). The text typed in TextBoxPrefix is read later by
    ''' ButtonOK_Click, PlaceAllMarkers and createGroup. PlotIndex shows instructions and OK only,
    ''' since its marker takes no text.
    ''' </summary>
    Private Sub SetControlVisibility(ByVal tool As BookPlotterTool)
        TurnOffControls()
        Select Case tool
            Case BookPlotterTool.NorthContinuationMarker
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the North continuation label, e.g. ""Continued on Page"""
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.NorthContinuationMarker
            Case BookPlotterTool.SouthContinuationMarker
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the South continuation label, e.g. ""Continued on Page"""
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.SouthContinuationMarker
            Case BookPlotterTool.EastContinuationMarker
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the East continuation label, e.g. ""Continued on Page"""
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.EastContinuationMarker
            Case BookPlotterTool.WestContinuationMarker
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the West continuation label, e.g. ""Continued on Page"""
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.WestContinuationMarker
            Case BookPlotterTool.AllContinuationMarkers
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the continuation labels, e.g. ""Continued on Page"""
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.AllContinuationMarkers
            Case BookPlotterTool.PageNumber
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the page number"
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.PageNumber
            Case BookPlotterTool.PageNofN
                Me.TextBoxInstructions.Text = "Enter any additional text to prefix the page sequence number"
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prefix:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.PageNofN
            Case BookPlotterTool.PlotIndex
                Me.TextBoxInstructions.Text = "Add a rectangular area to the Print Template as a marker for an automatically generated Index Keymap"
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = False
                Me.LabelPrefix.Visible = False
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.PlotIndex
            ' These tools act directly from their toolbar handlers, so the panel is emptied and
            ' currentCommand stays None.
            Case BookPlotterTool.OverlapStyles, BookPlotterTool.NewMapFrame
                Me.TextBoxInstructions.Text = ""
                Me.TextBoxInstructions.Visible = False
                Me.TextBoxPrefix.Visible = False
                Me.LabelPrefix.Visible = False
                Me.ButtonOK.Visible = False
                currentCommand = BookPlotterTool.None
            Case BookPlotterTool.PagePerItemPropertyMarker
                Me.TextBoxInstructions.Text = "Enter the formula of the property to be printed from the page item"
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Formula:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.PagePerItemPropertyMarker
            Case BookPlotterTool.BookPlotLabel
                Me.TextBoxInstructions.Text = "Enter the Title Bar prompt to be listed at book plot creation"
                Me.TextBoxInstructions.Visible = True
                Me.TextBoxPrefix.Visible = True
                Me.LabelPrefix.Text = "Prompt:"
                Me.LabelPrefix.Visible = True
                Me.ButtonOK.Visible = True
                currentCommand = BookPlotterTool.BookPlotLabel
            ' Reached only for a value with no case above, such as None.
            Case Else
                MsgBox("Unrecognised tool", MsgBoxStyle.Critical, "Error")
        End Select
        ' force a redraw
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Hides every panel control, including ButtonCancel, and clears currentCommand. createGroup
    ''' calls it once a placement completes, so OK stays hidden until a tool is chosen again.
    ''' </summary>
    Private Sub TurnOffControls()
        Me.TextBoxInstructions.Visible = False
        Me.TextBoxPrefix.Visible = False
        Me.LabelPrefix.Visible = False
        Me.ButtonOK.Visible = False
        Me.ButtonCancel.Visible = False
        currentCommand = BookPlotterTool.None
    End Sub

    ''' <summary>
    ''' Builds a one-text group at the origin whose text and Prompt$ both equal prompt, for the
    ''' placement that ButtonOK_Click starts. The alignment code depends on the prompt: North, East
    ''' and West get 14, South gets 6, and anything else, such as the ppi: and book: prompts, gets
    ''' 0. For continuation markers, createGroup later overwrites Prompt$ with the prefixed
    ''' direction.
    ''' </summary>
    Private Sub PlaceLabel(ByRef prompt As String)
        Dim width As Integer
        Dim alignment As Integer
        Dim fulltext As String
        Select Case prompt
            Case "North"
                alignment = 14
            Case "South"
                alignment = 6
            Case "East"
                alignment = 14
            Case "West"
                alignment = 14
            Case Else
                alignment = 0
        End Select
        fulltext = Trim(TextBoxPrefix.Text) & prompt
        ' The group is created before its text, the same order PlaceMarker and PlaceIndexKey use.
        sisCreateGroup(sis, "")
        sisCreateText(sis, 0, 0, 0, prompt)
        SetTextProperties(prompt, 0, alignment, 10)
    End Sub

    ''' <summary>
    ''' Handler for the AComPlaceGroup::End trigger. It takes a new desktop from the application,
    ''' works out the property text from currentCommand and writes it on item 0 of the selection.
    ''' Only the four single-direction tools and the two page tools change anything; for PlotIndex,
    ''' per-item property and book label the item keeps what was set when it was created. It then
    ''' resets the panel, deselects, disposes the desktop and removes its own trigger, so each OK
    ''' press is answered by one call.
    ''' </summary>
    Private Sub createGroup(ByVal sender As Object, ByVal e As SisClickArgs)
        'validate search string
        Dim addition As String = ""
        sis = app.TakeoverDesktop

        ' Direction tools get their direction with a leading space. PageNumber and PageNofN get
        ' the same SheetN or SheetN_of_NN token that PlaceMarker used as their text. Every other
        ' tool leaves addition empty.
        Select Case currentCommand
            Case BookPlotterTool.NorthContinuationMarker
                addition = " North"
            Case BookPlotterTool.SouthContinuationMarker
                addition = " South"
            Case BookPlotterTool.EastContinuationMarker
                addition = " East"
            Case BookPlotterTool.WestContinuationMarker
                addition = " West"
            Case BookPlotterTool.PageNumber
                addition = "SheetN"
            Case BookPlotterTool.PageNofN
                addition = "SheetN_of_NN"
        End Select

        Select Case Me.currentCommand
            Case BookPlotterTool.NorthContinuationMarker,
                 BookPlotterTool.SouthContinuationMarker,
                 BookPlotterTool.EastContinuationMarker,
                 BookPlotterTool.WestContinuationMarker

                ' The direction texts already start with a space, and only the trimmed prefix
                ' goes in front.
                addition = Trim(Me.TextBoxPrefix.Text) & addition
                ' Example: prefix "  Continued on Page " with the North tool gives Prompt$
                ' "Continued on Page North"; an empty prefix gives " North".
                sisOpenSel(sis, 0)
                sisSetStr(sis, 0, 0, "Prompt$", addition)
                sisUpdateItem(sis)

            ' Page tools keep the bare token in Prompt$, store the prefix plus a trailing space in
            ' Prefix$, and set the displayed text to both. With prefix "Page" and PageNofN,
            ' Prefix$ is "Page " and _text$ is "Page SheetN_of_NN"; with an empty prefix both
            ' start with a single space.
            Case BookPlotterTool.PageNumber,
                 BookPlotterTool.PageNofN
                sisOpenSel(sis, 0)
                sisSetStr(sis, 0, 0, "Prompt$", addition)
                sisSetStr(sis, 0, 0, "Prefix$", Trim(Me.TextBoxPrefix.Text) & " ")
                sisSetStr(sis, 0, 0, "_text$", Trim(Me.TextBoxPrefix.Text) & " " & addition)
                sisUpdateItem(sis)
        End Select


        ' The panel and currentCommand are cleared before the desktop is released. The trigger is
        ' removed last, so later group placements no longer call this method.
        Me.TurnOffControls()
        sisDeselectAll(sis)
        sis.Dispose()

        Debug.Print("Removing trigger - AComPlaceGroup::End")
        'Return the next COM command back to SIS with a trigger
        app.RemoveTrigger("AComPlaceGroup::End", AddressOf createGroup)
    End Sub

    ''' <summary>
    ''' Selects the North continuation tool. The other toolbar handlers below follow the same
    ''' pattern, each with its own tool.
    ''' </summary>
    Private Sub ToolStripButtonNorthContinuation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonNorthContinuation.Click

        SetControlVisibility(BookPlotterTool.NorthContinuationMarker)

    End Sub

    ''' <summary>
    ''' Removes the placement trigger when the window closes, so createGroup is not called for a
    ''' closed form. A failure is only written to debug output, letting the close go ahead.
    ''' </summary>
    Private Sub FormTools_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Debug.Print("removing trigger in formClosing event")
        Try
            app.RemoveTrigger("AComPlaceGroup::End", AddressOf createGroup)
        Catch ex As Exception
            Debug.Print(ex.Message & " in FormTools_FormClosing")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the chosen tool. Every case except AllContinuationMarkers registers createGroup on the
    ''' AComPlaceGroup::End trigger before building its group, so the handler is in place by the
    ''' time that command ends. Each tool case disposes the desktop when finished, and createGroup
    ''' takes a new one.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        'Next click by user will be on Map Frame.  Change to takeover instead of just set.
        '   If not, Map Frame clicks may create unnecessary groups/text in image track
        '   Include dispose command after final use of sis (e.g. placeText/sisCreateText) in this file
        _parent.Takeover(sis)
        Select Case Me.currentCommand
            Case BookPlotterTool.NorthContinuationMarker
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                PlaceLabel("North")
                sis.Dispose()
            Case BookPlotterTool.SouthContinuationMarker
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                PlaceLabel("South")
                sis.Dispose()
            Case BookPlotterTool.WestContinuationMarker
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                PlaceLabel("West")
                sis.Dispose()
            Case BookPlotterTool.EastContinuationMarker
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                PlaceLabel("East")
                sis.Dispose()
            ' Needs the map frame as reference: exactly one item must be selected and its _class$
            ' must be Photo. With none, several, or another class, the user is asked to select the
            ' frame and nothing is placed. No trigger is added, as all markers are placed in one
            ' step.
            Case BookPlotterTool.AllContinuationMarkers
                Dim foundPhoto As Boolean = False
                'check selection for photo item as required reference
                If sisGetNumSel(sis) = 1 Then
                    sisOpenSel(sis, 0)
                    If sisGetStr(sis, 0, 0, "_class$") = "Photo" Then foundPhoto = True
                End If
                If foundPhoto Then
                    PlaceAllMarkers()
                Else
                    MsgBox("Please select the Map Frame first", MsgBoxStyle.Information, bookplotter.gvars.appTitle)
                End If
                sis.Dispose()
            Case BookPlotterTool.PageNumber
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                ' Page markers use the bare token as their text; createGroup adds the prefix after
                ' placement.
                PlaceMarker("SheetN")
                sis.Dispose()
            Case BookPlotterTool.PageNofN
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                PlaceMarker("SheetN_of_NN")
                sis.Dispose()
            Case BookPlotterTool.PlotIndex
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                ' The index area carries no text, so createGroup only resets the panel and removes
                ' the trigger after it is placed.
                PlaceIndexKey()
                sis.Dispose()
            Case BookPlotterTool.PagePerItemPropertyMarker
                'PLACE Text in Print Template with instruction to extract specific data next to page number when plotting
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                'Return the next COM command back to SIS with a trigger
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                ' The typed formula follows the ppi: tag untrimmed; for example, Ref$ gives the
                ' text ppi:Ref$.
                PlaceLabel("ppi:" & TextBoxPrefix.Text)
                sis.Dispose()
            Case BookPlotterTool.BookPlotLabel
                'PLACE Text in Print Template with instruction to create a Title Bar for the book
                Debug.Print("Adding trigger - AComPlaceGroup::End")
                app.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)
                ' Same as above with the book: tag, so a typed prompt Title gives book:Title.
                PlaceLabel("book:" & TextBoxPrefix.Text)
                sis.Dispose()
            Case Else
                MsgBox("Unrecognised tool in ButtonOK_Click", MsgBoxStyle.Critical, "Error")
        End Select

    End Sub

    ''' <summary>
    ''' Drops the trigger, so a placement started by OK no longer reaches createGroup when it ends.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Debug.Print("Removing trigger - AComPlaceGroup::End")
        'cancel the app.AddTrigger
        app.RemoveTrigger("AComPlaceGroup::End", AddressOf createGroup)
    End Sub

    Private Sub ToolStripButtonSouthContinuation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonSouthContinuation.Click
        SetControlVisibility(BookPlotterTool.SouthContinuationMarker)
    End Sub

    Private Sub ToolStripButtonWestContinuation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonWestContinuation.Click
        SetControlVisibility(BookPlotterTool.WestContinuationMarker)
    End Sub

    Private Sub ToolStripButtonEastContinuation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonEastContinuation.Click
        SetControlVisibility(BookPlotterTool.EastContinuationMarker)
    End Sub

    ''' <summary>
    ''' Places eight texts on the extent that sisGetExtent returns once ButtonOK_Click has opened
    ''' the selected map frame: four at the edge midpoints and four at the corners. They are
    ''' collected in the Labels list, which is emptied first so it holds only this run's texts.
    ''' </summary>
    Private Sub PlaceAllMarkers()
        Dim markerPrefix As String = Me.TextBoxPrefix.Text.Trim
        ' A non-empty prefix gets a trailing space. An empty one stays empty, so the texts then
        ' begin with the space of the direction text.
        If markerPrefix <> "" Then markerPrefix &= " "

        Dim south, west, minZ, north, east, maxZ As Double
        ' sisSplitExtent fills the bounds in west, south, minZ, east, north, maxZ order; only the
        ' X and Y bounds are used below.
        sisSplitExtent(sis, west, south, minZ, east, north, maxZ, sisGetExtent(sis))

        ' Example: extent west 0, east 100, south 0, north 50 gives centre 50, 25. North then sits
        ' at 50,50, South at 50,0, East at 100,25 and West at 0,25.
        Dim centreX As Double = (west + east) / 2
        Dim centreY As Double = (south + north) / 2

        sisEmptyList(sis, "Labels")
        'Add each of the labels and add them to the Labels list
        sisCreateText(sis, centreX, north, 0, markerPrefix & " North")
        SetTextProperties(markerPrefix & " North", 0, 14, 10)
        ' Each text has its properties set and committed before sisAddToList adds it to Labels.
        sisAddToList(sis, "Labels")

        sisCreateText(sis, centreX, south, 0, markerPrefix & " South")
        SetTextProperties(markerPrefix & " South", 0, 6, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, east, centreY, 0, markerPrefix & " East")
        ' East and West are turned -90 and 90 degrees to run along the side edges; the other six
        ' texts stay at angle 0.
        SetTextProperties(markerPrefix & " East", -90, 14, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, west, centreY, 0, markerPrefix & " West")
        SetTextProperties(markerPrefix & "West", 90, 14, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, west, north, 0, markerPrefix & " NW")
        SetTextProperties(markerPrefix & "NW", 0, 10, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, east, north, 0, markerPrefix & " NE")
        SetTextProperties(markerPrefix & "NE", 0, 8, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, west, south, 0, markerPrefix & " SW")
        SetTextProperties(markerPrefix & "SW", 0, 2, 10)
        sisAddToList(sis, "Labels")

        sisCreateText(sis, east, south, 0, markerPrefix & " SE")
        SetTextProperties(markerPrefix & " SE", 0, 0, 10)
        sisAddToList(sis, "Labels")

    End Sub

    ''' <summary>
    ''' Creates a one-text group at the origin whose text and Prompt$ are the marker token, with
    ''' alignment 0 and 10 points. createGroup later adds the prefix properties.
    ''' </summary>
    Sub PlaceMarker(ByVal MarkerType As String)
        sisCreateGroup(sis, "")
        sisCreateText(sis, 0, 0, 0, MarkerType)
        SetTextProperties(MarkerType, 0, 0, 10)
    End Sub

    ''' <summary>
    ''' Creates a group holding a small square from -0.006 to 0.006 on both axes and flags it with
    ''' PlotIndex&amp; set to -1. The pen, brush and flag are committed with one sisUpdateItem.
    ''' </summary>
    Sub PlaceIndexKey()
        sisCreateGroup(sis, "")
        sisCreateRectangle(sis, -0.006, -0.006, 0.006, 0.006)
        sisSetStr(sis, 0, 0, "_pen$", "P_SOLID_0:0:0_0_0")
        sisSetStr(sis, 0, 0, "_brush$", "B_HO_255:255:255_255:255:0")
        sisSetInt(sis, 0, 0, "PlotIndex&", -1)
        sisUpdateItem(sis)
    End Sub

    Private Sub ToolStripButtonAllContinuationMarkers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonAllContinuationMarkers.Click
        SetControlVisibility(BookPlotterTool.AllContinuationMarkers)
    End Sub

    Private Sub ToolStripButtonPageNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonPageNumber.Click
        SetControlVisibility(BookPlotterTool.PageNumber)
    End Sub

    Private Sub ToolStripButtonPageNofN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonPageNofN.Click
        SetControlVisibility(BookPlotterTool.PageNofN)
    End Sub

    Private Sub ToolStripButtonIndex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonIndex.Click
        SetControlVisibility(BookPlotterTool.PlotIndex)
    End Sub

    Private Sub ToolStripButtonOverlapStyles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonOverlapStyles.Click
        SetControlVisibility(BookPlotterTool.OverlapStyles)
    End Sub

    ''' <summary>
    ''' Hides the panel, then opens FormPhotoItem modally, centred on its owner.
    ''' </summary>
    Private Sub ToolStripButtonMapFrame_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonMapFrame.Click
        SetControlVisibility(BookPlotterTool.NewMapFrame)

        ' choose a new image and either import or replace?
        Dim ipf As New FormPhotoItem(app)
        ipf.StartPosition = FormStartPosition.CenterParent
        Dim result As DialogResult = ipf.ShowDialog()

    End Sub
    ''' <summary>
    ''' Gives the current item the shared label look: Prompt$, the fixed pen and brush strings,
    ''' Arial, the given point height, alignment code and angle in degrees. All of these are
    ''' committed with one sisUpdateItem after the Set calls, as createGroup and PlaceIndexKey also
    ''' do.
    ''' </summary>
    Private Sub SetTextProperties(ByVal prompt As String, ByVal orientation As Double, ByVal alignment As Integer, ByVal pointSize As Integer)
        sisSetStr(sis, 0, 0, "Prompt$", prompt)
        sisSetStr(sis, 0, 0, "_pen$", "P_SOLID_0:0:0_0_0")
        sisSetStr(sis, 0, 0, "_brush$", "B_ST_224:224:224_255:255:255")
        sisSetStr(sis, 0, 0, "_font$", "Arial")
        sisSetInt(sis, 0, 0, "_point_height&", pointSize)
        sisSetInt(sis, 0, 0, "_text_align&", alignment)
        sisSetFlt(sis, 0, 0, "_angleDeg#", orientation)
        sisUpdateItem(sis)
    End Sub

    ''' <summary>
    ''' Selects the per-item property tool, whose text box takes a formula.
    ''' </summary>
    Private Sub ToolStripButtonPpiLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonPpiLabel.Click
        SetControlVisibility(BookPlotterTool.PagePerItemPropertyMarker)
    End Sub

    ''' <summary>
    ''' Selects the book label tool, whose text box takes the title bar prompt.
    ''' </summary>
    Private Sub ToolStripButtonBookLabels_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonBookLabels.Click
        SetControlVisibility(BookPlotterTool.BookPlotLabel)
    End Sub
End Class
