' Builds a book's index grid and key map in the GIS desktop, shades the print overlaps on a sheet,
' tests selected overlays for data, fills label text and writes wizard choices to the profile.
' CreateIndexGrid draws one rectangle per non-skipped centre in BookPlotter.gvars.centres into a
' new overlay, tags each with page and output attributes, adds two label themes, and frames the
' grid in a view. It saves that view under a time-stamped name in gvars.keyMapName, which
' CreateKeymap uses when called with no name. State is shared through BookPlotter.gvars and the
' form fields _isXmlGrid (set when ExtentPage commits, read by BuildPageLabel), _cancelRequested
' and _gisDesktop. Most desktop calls act on a current item or a named list, so code creates or
' opens an item, sets attributes with (0, 0), then calls UpdateItem.
Imports System.Text
Imports System.Text.RegularExpressions
Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library

Partial Public Class FormBookPlotter
    Inherits Form

#Region "Create Index Grid"
    ''' <summary>
    ''' Returns the grid overlay's id. If no session window matches the default name, a warning is
    ''' shown and Next on FinishPage is disabled, but drawing still goes ahead. Because the check is
    ''' repeated at the end, the warning can appear twice in one call.
    ''' </summary>
    Public Function CreateIndexGrid() As Integer

        ' Counts only the centres that are drawn, so page numbers have no gaps. With three centres
        ' where the second is skipped, the first and third become pages 1 and 2.
        Dim iAtlasRef As Integer = 0

        ' IsDocumentOpen with an empty name falls back to _defaultWindowName and may leave a
        ' different window active.
        _plotter.Takeover(_gisDesktop)
        If Not IsDocumentOpen(String.Empty) Then
            _gisDesktop.ShowUI(ResourceStrings.GetString(-268129243), String.Format(ResourceStrings.GetString(-268138233), BuildWarningMessage()))
            FinishPage.AllowNext = False
        End If

        ' Divisor for the grid extent further down. It is 1.0 when GetSheetScale can't read a
        ' scale.
        Dim dToMapUnitsFactor As Double = GetSheetScale(_gisDesktop)
        ' The same id is used later for both label themes, the extent query, the list that feeds
        ' the group, and the final SetInt.
        Dim iAtlasGrid As Integer = DesktopExtensions.CreateOverlayAndStoreId(_gisDesktop, ResourceStrings.GetString(-268139352))
        Dim centre As CentrePoint
        iAtlasRef = 0
        For Each centre In BookPlotter.gvars.centres
            If centre.skip Then
                ' This page is excluded
            Else
                ' Incremented before use, so the first drawn page is 1. The rectangle spans the
                ' centre plus or minus half its size: centre (1000, 500) with size 200 x 100 gives
                ' corners (900, 450) and (1100, 550).
                iAtlasRef = iAtlasRef + 1

                ' Draw the rectangle
                _gisDesktop.CreateRectangle(centre.centreX - centre.xSize / 2, centre.centreY - centre.ySize / 2, _
                                    centre.centreX + centre.xSize / 2, centre.centreY + centre.ySize / 2)
                ' These two calls give every rectangle the same brush and pen values. Later calls
                ' with (0, 0) add more attributes to the same rectangle.
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268131359))
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268139335))

                'Add page number attribute
                If BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid Then
                    ' In user-defined grid mode the page attribute is the centre's matrix number
                    ' rather than the running count. The alternative reference below is still
                    ' looked up by the running count.
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139710), CStr(centre.userMatrix))
                    ' altPageRef is indexed from 1 by page. When the entry is empty, the second
                    ' attribute is not written.
                    Dim sAltPageRef As String = BookPlotter.gvars.altPageRef(iAtlasRef)
                    If sAltPageRef <> String.Empty Then
                        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129795), sAltPageRef)
                    End If
                Else
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139710), CStr(iAtlasRef))
                End If

                ' The folder attributes are written only for output types that are ticked. SWD
                ' also gets a label from BuildPageLabel that uses the folder text as its prefix.
                If SwdCheck.Checked Then
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139695), SwdFolderBox.Text)
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139677), BuildPageLabel(centre, iAtlasRef, SwdFolderBox.Text, _
                                                                                      ResourceStrings.GetString(-268137442)))
                End If
                If PdfCheck.Checked Then
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139649), PdfFolderBox.Text)
                End If

                If JpegCheck.Checked Then
                    _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268139775), JpegFolderBox.Text)
                End If

                ' Stores this rectangle's attributes before the loop creates the next one.
                _gisDesktop.UpdateItem()
            End If
        Next

        ' Add the labels
        _gisDesktop.CreateLabelTheme(ResourceStrings.GetString(-268139710))
        ' Both themes use this same pattern: create a theme on an attribute, then set four values,
        ' store it and insert it. They differ in attribute, stored name and pen, and in the last
        ' two integers, 0/0 here against 24/2 below. Both set 12 for the first integer.
        _gisDesktop.SetStr(13, 0, ResourceStrings.GetString(-268139756), ResourceStrings.GetString(-268139742))
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139576), 12)
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139555), 0)
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139551), 0)
        _gisDesktop.SetStr(13, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268139335))
        _gisDesktop.StoreTheme(ResourceStrings.GetString(-268139742))
        ' Position 0 here and 1 below fix the order of the two themes inside the grid overlay.
        _gisDesktop.InsertOverlayTheme(iAtlasGrid, ResourceStrings.GetString(-268139742), 0)

        ' Add the second label theme
        _gisDesktop.CreateLabelTheme(ResourceStrings.GetString(-268129795))
        _gisDesktop.SetStr(13, 0, ResourceStrings.GetString(-268139756), ResourceStrings.GetString(-268139531))
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139576), 12)
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139555), 24)
        _gisDesktop.SetInt(13, 0, ResourceStrings.GetString(-268139551), 2)
        _gisDesktop.SetStr(13, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268139628))
        _gisDesktop.StoreTheme(ResourceStrings.GetString(-268139531))
        _gisDesktop.InsertOverlayTheme(iAtlasGrid, ResourceStrings.GetString(-268139531), 1)

        ' Zoom to extents
        Dim zoomLeft, zoomRight, zoomTop, zoomBottom, zLow, zHigh As Double
        ' Built from a fixed prefix plus the current time, so each run gets a new view name.
        ' CreateKeymap uses this name when called with no argument.
        BookPlotter.gvars.keyMapName = ResourceStrings.GetString(-268139585) + Format(Now, ResourceStrings.GetString(-268139953))
        ' The grid overlay's extent is fetched as a single string. TrySplitExtent then splits it
        ' into left, bottom, low, right, top and high, in that order.
        Dim extent As String = DesktopExtensions.GetDatasetExtentOrEmpty(_gisDesktop, iAtlasGrid)

        DesktopExtensions.TrySplitExtent(_gisDesktop, zoomLeft, zoomBottom, zLow, zoomRight, zoomTop, zHigh, extent)

        ' Converts the extent with the sheet scale factor. An extent from 0 to 2000 with factor 2
        ' becomes 0 to 1000.
        zoomLeft /= dToMapUnitsFactor
        zoomBottom /= dToMapUnitsFactor
        zoomRight /= dToMapUnitsFactor
        zoomTop /= dToMapUnitsFactor

        ' Adds a 5% margin on every side. With a width of 1000 the border is 50, so the view runs
        ' from -50 to 1050. The z range is passed through unchanged.
        Dim borderWidth As Double = (zoomRight - zoomLeft) * 0.05
        Dim borderHeight As Double = (zoomTop - zoomBottom) * 0.05
        _gisDesktop.SetViewExtent(zoomLeft - borderWidth, zoomBottom - borderHeight, zLow, _
                           zoomRight + borderWidth, zoomTop + borderHeight, zHigh)
        ' Saves the current framed view under the key map name.
        _gisDesktop.DefineNolView(BookPlotter.gvars.keyMapName)

        ' Put the lines in a group so they are not modifiable
        _gisDesktop.CreateListFromOverlay(iAtlasGrid, ResourceStrings.GetString(-268139948))

        ' Groups the items collected from the grid overlay into a list, using -1 as the position
        ' argument. The group is then defined under the same key map name as the view.
        _gisDesktop.CreateGroupFromItems(ResourceStrings.GetString(-268139948), -1, ResourceStrings.GetString(-268139936))
        _gisDesktop.DefineNolItem(BookPlotter.gvars.keyMapName)

        ' Writes 0 to an overlay-level setting of the grid overlay (target 5 with the overlay id),
        ' after all drawing and grouping are done.
        _gisDesktop.SetInt(5, iAtlasGrid, ResourceStrings.GetString(-268137559), 0)

        ' Repeats the session check after all the drawing and window changes above.
        _plotter.Takeover(_gisDesktop)
        If Not IsDocumentOpen(String.Empty) Then
            _gisDesktop.ShowUI(ResourceStrings.GetString(-268129243), String.Format(ResourceStrings.GetString(-268138233), BuildWarningMessage()))
            FinishPage.AllowNext = False
        End If

        ' Return the number of the overlay which holds the index grid
        Return iAtlasGrid
    End Function

#End Region

    ''' <summary>
    ''' The checkbox is stored as one of two fixed strings. SaveOverlapShadingToProfile and
    ''' SaveThirdOptionToProfile use the same pair under their own keys.
    ''' </summary>
    Private Sub SaveIndexGridToProfile(sender As Object, e As EventArgs) Handles IndexGridCheck.CheckedChanged
        If IndexGridCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127042), ResourceStrings.GetString(-268127101))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127042), ResourceStrings.GetString(-268127094))
        End If
    End Sub

    ''' <summary>
    ''' Later rules override earlier ones. First comes the page number. Then the cleaned alternative
    ''' reference for that page, or the current time if cleaning leaves nothing. Last, in grid
    ''' reference mode without an XML grid file, the matrix value or its raw alternative reference
    ''' wins.
    ''' </summary>
    Private Function BuildPageLabel(centre As CentrePoint, pageNumber As Integer, prefix As String, suffix As String) As String
        ' Default label is prefix, separator, page number, suffix. For example, page 3 with an
        ' empty alternative reference gives prefix + separator + "3" + suffix.
        Dim pageLabel As String = prefix & ResourceStrings.GetString(-268139916) & CStr(pageNumber) & suffix
        If BookPlotter.gvars.altPageRef(pageNumber) <> String.Empty Then
            ' Removes every regex match from the alternative reference and trims the rest. Only
            ' this branch cleans the text; the grid branch below uses the raw entry.
            Dim altRef As String = Regex.Replace(BookPlotter.gvars.altPageRef(pageNumber), ResourceStrings.GetString(-268140020), String.Empty).Trim()
            If String.IsNullOrWhiteSpace(altRef) Then
                altRef = Format(Now, ResourceStrings.GetString(-268140013))
            End If
            pageLabel = prefix & ResourceStrings.GetString(-268139916) & altRef & suffix
        End If
        ' _isXmlGrid is set in UpdateExtentOption. The matrix-based label applies only when
        ' that flag is off.
        If BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid And Not _isXmlGrid Then
            ' Here the entry is looked up by the centre's matrix number, not by the page number
            ' passed in, so the two can read different entries.
            If BookPlotter.gvars.altPageRef(centre.userMatrix) = String.Empty Then
                pageLabel = prefix & ResourceStrings.GetString(-268139916) & CStr(centre.userMatrix) & suffix
            Else
                pageLabel = prefix & ResourceStrings.GetString(-268139916) & BookPlotter.gvars.altPageRef(centre.userMatrix) & suffix
            End If
        End If
        Return pageLabel
    End Function

    ''' <summary>
    ''' Stores the overlap shading choice with the same two strings used for the index grid
    ''' checkbox.
    ''' </summary>
    Private Sub SaveOverlapShadingToProfile(sender As Object, e As EventArgs) Handles OverlapShadingCheck.CheckedChanged
        If OverlapShadingCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127396), ResourceStrings.GetString(-268127101))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127396), ResourceStrings.GetString(-268127094))
        End If
    End Sub

    ''' <summary>
    ''' Filters, scans and opens the first match into a named list. It returns False when nothing
    ''' matches or when any call throws. ShadeOverlaps calls it and ignores the result.
    ''' </summary>
    Private Function TryOpenNamedList(ByVal oGD As Desktop) As Boolean
        Try
            oGD.CreatePropertyFilter(ResourceStrings.GetString(-268139975), ResourceStrings.GetString(-268139814))
            ' Scan returns the number of matches, so only a positive count opens the list.
            If oGD.Scan(ResourceStrings.GetString(-268137458), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268139975), "") > 0 Then
                oGD.OpenList(ResourceStrings.GetString(-268137458), 0)
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When no existing key map item is found, only list attributes are set and the method exits.
    ''' Otherwise it copies the old item's pen, brush and extent, deletes it, and creates a new key
    ''' map in the same place and style. An empty argument selects gvars.keyMapName.
    ''' </summary>
    Public Sub CreateKeymap(Optional KeymapName As String = "")
        'updates or creates keymap list
        Dim strNolview As String
        If KeymapName = String.Empty Then
            strNolview = BookPlotter.gvars.keyMapName
        Else
            strNolview = KeymapName
        End If

        _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268139808), ResourceStrings.GetString(-268139895))
        ' A zero count means no key map item matched the first filter. A second filter is then
        ' scanned into the same list name.
        If _gisDesktop.Scan(ResourceStrings.GetString(-268139875), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268139808), String.Empty) = 0 Then
            _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268139808), ResourceStrings.GetString(-268139862))
            _gisDesktop.Scan(ResourceStrings.GetString(-268139875), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268139808), String.Empty)
            ' Both list attributes get the view name. This path creates no key map item.
            _gisDesktop.SetListStr(ResourceStrings.GetString(-268139875), ResourceStrings.GetString(-268139855), strNolview)
            _gisDesktop.SetListStr(ResourceStrings.GetString(-268139875), ResourceStrings.GetString(-268140200), strNolview)
            Exit Sub
        End If

        'if already a keymap then read in options for it
        _gisDesktop.OpenList(ResourceStrings.GetString(-268139875), 0)
        ' Pen and brush are read before Delete so the new key map can reuse them.
        Dim strPen As String = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268129384))
        Dim strBrush As String = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268129348))

        Dim lWest As Double
        Dim lSouth As Double
        Dim lNorth As Double
        Dim lEast As Double
        Dim dBottom As Double
        Dim dTop As Double
        ' lSouth receives the second returned value and lNorth the fifth. CreateKeyMap is given
        ' them in that same position order.
        DesktopExtensions.TrySplitExtent(_gisDesktop, lWest, lSouth, dBottom, lEast, lNorth, dTop, _gisDesktop.GetListExtent(ResourceStrings.GetString(-268139875)))

        ' The old item is deleted only after its style and extent have been copied.
        _gisDesktop.Delete(ResourceStrings.GetString(-268139875))

        ' Takes west, south, east, north in that order. This differs from the order TrySplitExtent
        ' fills its outputs.
        _gisDesktop.CreateKeyMap(lWest, lSouth, lEast, lNorth, ResourceStrings.GetString(-268137458), strNolview, strNolview)
        ' On the new key map this sets one fixed attribute, then the saved pen and brush, and
        ' commits with UpdateItem.
        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268140181), ResourceStrings.GetString(-268131026))
        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), strPen)
        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), strBrush)
        _gisDesktop.UpdateItem()
    End Sub

    ''' <summary>
    ''' SheetNo is a 1-based, row-by-row position in a grid of gvars.matrixWidth columns and
    ''' gvars.matrixHeight rows. printOverlap is a percentage of the sheet extent. Strips are drawn
    ''' on each side that has a neighbour, merged, styled with the profile pen and brush, and added
    ''' to a list.
    ''' </summary>
    Public Sub ShadeOverlaps(ByRef SheetNo As Short)
        'assume overlap in %
        Dim lWest As Double
        Dim lSouth As Double
        Dim lEast As Double
        Dim lNorth As Double
        Dim dBottom As Double
        Dim dTop As Double

        'get the overlap pen and brush
        Dim overlapPen As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268140176), BookPlotter.gvars.styleOverlapDefaultPen)
        ' Pen and brush come from the profile. When those keys are absent, the gvars defaults are
        ' used.
        Dim overlapBrush As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268140257), BookPlotter.gvars.styleOverlapDefaultBrush)

        TryOpenNamedList(_gisDesktop)

        ' Which neighbouring sheets exist
        Dim hasNorth As Boolean = SheetNo - BookPlotter.gvars.matrixWidth > 0
        ' With matrixWidth 3 and matrixHeight 2, sheet 5 gives: north 5-3=2 (true), south 8<=6
        ' (false), east 5 Mod 3=2 (true), west 4 Mod 3=1 (true). Sheet 4 gives west 3 Mod 3=0, so
        ' false.
        Dim hasSouth As Boolean = SheetNo + BookPlotter.gvars.matrixWidth <= BookPlotter.gvars.matrixHeight * BookPlotter.gvars.matrixWidth
        Dim hasEast As Boolean = SheetNo Mod BookPlotter.gvars.matrixWidth > 0
        Dim hasWest As Boolean = (SheetNo - 1) Mod BookPlotter.gvars.matrixWidth > 0

        ' Overlap boundaries
        DesktopExtensions.TrySplitExtent(_gisDesktop, lWest, lSouth, dBottom, lEast, lNorth, dTop, _gisDesktop.GetExtent())

        ' The width and height come from the extent returned by GetExtent, split into west, south,
        ' east and north.
        Dim extentWidth As Double = lEast - lWest ' Width of extent
        Dim extentHeight As Double = lNorth - lSouth ' Height of extent
        Dim stripWidth As Double
        Dim stripHeight As Double

        ' Scale units, so handle overlap
        stripWidth = extentWidth * CDbl(BookPlotter.gvars.printOverlap) / 100
        ' Strip thickness is the percentage of the extent. A 1000-unit width with overlap 10 gives
        ' 100-unit east and west strips.
        stripHeight = extentHeight * CDbl(BookPlotter.gvars.printOverlap) / 100

        'calculate the overlap rectangles
        _gisDesktop.Delete(ResourceStrings.GetString(-268140240))
        ' Each strip lies along one inside edge of the extent and is added to the same temporary
        ' list, which is cleared just above.
        If hasNorth Then
            _gisDesktop.CreateRectangle(lWest, lNorth, lEast, lNorth - stripHeight)
            _gisDesktop.AddToList(ResourceStrings.GetString(-268140082))
        End If
        If hasSouth Then
            _gisDesktop.CreateRectangle(lWest, lSouth, lEast, lSouth + stripHeight)
            _gisDesktop.AddToList(ResourceStrings.GetString(-268140082))
        End If
        If hasEast Then
            _gisDesktop.CreateRectangle(lEast - stripWidth, lSouth, lEast, lNorth)
            _gisDesktop.AddToList(ResourceStrings.GetString(-268140082))
        End If
        If hasWest Then
            _gisDesktop.CreateRectangle(lWest, lSouth, lWest + stripWidth, lNorth)
            _gisDesktop.AddToList(ResourceStrings.GetString(-268140082))
        End If

        'now shade them
        _gisDesktop.CreateBoolean(ResourceStrings.GetString(-268140082), 2)
        ' CreateBoolean with mode 2 merges the listed strips into one item. That item gets type 2
        ' and the profile pen and brush, and is added to the second list.
        _gisDesktop.SetInt(0, 0, ResourceStrings.GetString(-268140070), 2)
        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), overlapPen)
        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), overlapBrush)
        _gisDesktop.UpdateItem()
        _gisDesktop.AddToList(ResourceStrings.GetString(-268140240))

        ' The temporary strip list is deleted once the merged item exists. The two SetStr calls
        ' with target 1 set pen and brush to empty text.
        _gisDesktop.Delete(ResourceStrings.GetString(-268140082))
        _gisDesktop.SetStr(1, 0, ResourceStrings.GetString(-268129384), String.Empty)
        _gisDesktop.SetStr(1, 0, ResourceStrings.GetString(-268129348), String.Empty)
    End Sub

    ''' <summary>
    ''' Joins the checked layer names with tabs. For example, "Roads" and "Rivers" become
    ''' "Roads&lt;TAB&gt;Rivers". No checked items stores an empty string.
    ''' </summary>
    Private Sub SaveCheckedItemsToProfile(ByVal sender As Object, ByVal e As WizardPageConfirmEventArgs) Handles DataLayersPage.Commit
        Dim sbAttributeNames As StringBuilder = New StringBuilder
        For Each lviItem As ListViewItem In SelectedLayerList.CheckedItems
            If sbAttributeNames.Length > 0 Then sbAttributeNames.Append(vbTab)
            sbAttributeNames.Append(lviItem.Text)
        Next
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127329), sbAttributeNames.ToString)
    End Sub

    ''' <summary>
    ''' A rectangle locus with test mode (2, 2) is used for each selected overlay in turn. It
    ''' returns True at the first overlay that has any hit, after emptying the hit list, and skips
    ''' the rest. It returns False when there are no hits or no selected overlays.
    ''' </summary>
    Public Function ScanOverlays(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
        'This routine scans the selected data overlays finding data within the boundary lines
        _gisDesktop.CreateRectLocus(ResourceStrings.GetString(-268140056), x1, y1, x2, y2)
        _gisDesktop.ChangeLocusTestMode(ResourceStrings.GetString(-268140056), 2, 2)
        For Each iOverlay As Integer In BookPlotter.gvars.selectedDataOverlays
            If _gisDesktop.ScanOverlay(ResourceStrings.GetString(-268139447), iOverlay, String.Empty, ResourceStrings.GetString(-268140056)) > 0 Then
                _gisDesktop.EmptyList(ResourceStrings.GetString(-268139447))
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub OnJpegCheckChanged(sender As Object, e As EventArgs) Handles JpegCheck.CheckedChanged
        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    ''' <summary>
    ''' The profile value has the form "horizontal/vertical". When it equals the default text,
    ''' alignment is reset.
    ''' </summary>
    Private Sub LoadGridAlignment()

        Dim userchoices As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268140061), ResourceStrings.GetString(-268140155))
        If userchoices = ResourceStrings.GetString(-268140155) Then
            ResetGridAlignment()
            Return
        End If

        ' Only the first two parts are read. A value with no "/" makes opts(1) throw, and the
        ' Catch resets alignment.
        Dim opts As String() = userchoices.Split(CChar("/"))

        Try
            ' Later tests override earlier ones when one part contains several keywords. When no
            ' keyword matches, the gvars value from before is kept.
            If opts(0).Contains(ResourceStrings.GetString(-268140139)) Then BookPlotter.gvars.horizontalGridAlignment = GridAlign.Left
            If opts(0).Contains(ResourceStrings.GetString(-268140128)) Then BookPlotter.gvars.horizontalGridAlignment = GridAlign.Centre
            If opts(0).Contains(ResourceStrings.GetString(-268140099)) Then BookPlotter.gvars.horizontalGridAlignment = GridAlign.Right
            If opts(1).Contains(ResourceStrings.GetString(-268140471)) Then BookPlotter.gvars.verticalGridAlignment = GridAlign.Top
            If opts(1).Contains(ResourceStrings.GetString(-268140477)) Then BookPlotter.gvars.verticalGridAlignment = GridAlign.Middle
            If opts(1).Contains(ResourceStrings.GetString(-268140464)) Then BookPlotter.gvars.verticalGridAlignment = GridAlign.Bottom

            ApplyGridAlignmentLabel()
        Catch
            ResetGridAlignment()
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the label from the sum of the two enum values. A sum not listed leaves the default
    ''' text. The same text is written back to the profile, so LoadGridAlignment later reads this
    ''' label text.
    ''' </summary>
    Private Sub ApplyGridAlignmentLabel()

        Dim opttext As String = ResourceStrings.GetString(-268140155)
        Select Case BookPlotter.gvars.horizontalGridAlignment + BookPlotter.gvars.verticalGridAlignment

            Case 0 : opttext = ResourceStrings.GetString(-268140155)
            Case 2 : opttext = ResourceStrings.GetString(-268140435)
            Case 3 : opttext = ResourceStrings.GetString(-268140431)
            Case 4 : opttext = ResourceStrings.GetString(-268140540)
            Case 5 : opttext = ResourceStrings.GetString(-268140503)
            Case 6 : opttext = ResourceStrings.GetString(-268140486)
            Case 7 : opttext = ResourceStrings.GetString(-268140352)
            Case 8 : opttext = ResourceStrings.GetString(-268140334)
            Case 10 : opttext = ResourceStrings.GetString(-268140314)

        End Select

        GridAlignmentLabel.Text = opttext
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268140061), opttext)
    End Sub

    ''' <summary>
    ''' Restores Centre and Middle and writes the default text to both the label and the profile.
    ''' </summary>
    Private Sub ResetGridAlignment()
        BookPlotter.gvars.horizontalGridAlignment = GridAlign.Centre
        BookPlotter.gvars.verticalGridAlignment = GridAlign.Middle
        GridAlignmentLabel.Text = ResourceStrings.GetString(-268140155)
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268140061), ResourceStrings.GetString(-268140155))
    End Sub

    ''' <summary>
    ''' Only sets the flag; no work is stopped here.
    ''' </summary>
    Private Sub OnWizardCancelling(sender As Object, e As EventArgs) Handles WizardControl1.Cancelling
        _cancelRequested = True
    End Sub

    ''' <summary>
    ''' replace label tags with their values
    ''' </summary>
    ''' <param name="bookLabels">raw labels</param>
    Private Sub ApplyAttributePairs(ByVal bookLabels As List(Of AttributePair))
        ' For each pair, the tag is a fixed prefix plus the pair name. Matching items are scanned
        ' into a list and opened one by one. The first item whose attribute equals the tag gets
        ' the pair's value, and later items are left alone.
        If bookLabels.Count <> 0 Then
            For Each labelPair As AttributePair In bookLabels
                Dim labelCode As String = ResourceStrings.GetString(-268139226) & labelPair.name
                _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268140405), ResourceStrings.GetString(-268140375))

                Dim numSelectedItems = _gisDesktop.Scan(ResourceStrings.GetString(-268137856), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268140405), String.Empty)

                ' With zero matches the pair is skipped, and EmptyList below is not reached for
                ' it.
                If numSelectedItems <= 0 Then
                    Continue For
                End If

                For i = 0 To numSelectedItems - 1
                    _gisDesktop.OpenList(ResourceStrings.GetString(-268137856), i)

                    If _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268137833)) = labelCode Then
                        _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), labelPair.value)
                        _gisDesktop.UpdateItem()
                        Exit For
                    End If
                Next

                ' clear the selection
                _gisDesktop.EmptyList(ResourceStrings.GetString(-268137856))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when gvars.bookLabels is empty. Otherwise every scanned item gets the
    ''' attribute, even when no grid row matches; in that case it is set to empty text.
    ''' </summary>
    Private Sub UpdateLabelsFromGrid()
        If BookPlotter.gvars.bookLabels.Count <> 0 Then
            _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268137819), ResourceStrings.GetString(-268138159))
            Dim numRec = _gisDesktop.Scan(ResourceStrings.GetString(-268138122), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268137819), String.Empty)
            For i = 0 To numRec - 1
                Dim labelLocation = String.Empty
                _gisDesktop.OpenList(ResourceStrings.GetString(-268138122), i)
                Dim bandLabel = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268137833))
                Dim bandTheme = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268138704))

                ' The first five characters are dropped to get the name to look up. A 9-character
                ' label gives its last 4 characters. Labels of five characters or fewer keep
                ' labelLocation empty.
                If bandLabel.Length > 5 Then
                    Dim labelName As String = bandLabel.Substring(5, bandLabel.Length - 5)

                    For rowIndex = 0 To BookLabelGrid.RowCount - 1
                        ' The cell in column 0 is compared with the name. On the first match, the
                        ' item's theme text is joined with the value in column 1.
                        If BookLabelGrid.Item(0, rowIndex).Value = labelName Then
                            labelLocation = CStr(bandTheme & BookLabelGrid.Item(1, rowIndex).Value)
                            Exit For
                        End If
                    Next
                End If

                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), labelLocation)
                _gisDesktop.UpdateItem()
            Next
            _gisDesktop.EmptyList(ResourceStrings.GetString(-268138122))
        End If

    End Sub

    ''' <summary>
    ''' Overlap text that is not numeric, or that starts with the rejected prefix, is cleared. Next
    ''' is allowed only when template, scale and overlap are all filled in.
    ''' </summary>
    Private Sub ValidateInputFields(sender As Object, e As EventArgs)
        ' IsNumeric is checked first, so only numeric text reaches the prefix check.
        If PrintOverlapCombo.Text <> String.Empty Then
            If Not IsNumeric(PrintOverlapCombo.Text) Then
                PrintOverlapCombo.Text = String.Empty
            ElseIf PrintOverlapCombo.Text.StartsWith(ResourceStrings.GetString(-268140362)) Then
                PrintOverlapCombo.Text = String.Empty
            End If
        End If
        ' All three fields must be non-empty. For example, template and scale filled in but
        ' overlap "abc" clears the overlap and disables Next.
        PlotSettingsPage.AllowNext = PrintTemplateCombo.Text <> String.Empty And PrintScaleCombo.Text <> String.Empty And PrintOverlapCombo.Text <> String.Empty
    End Sub

    ''' <summary>
    ''' Makes a temporary file in AppDataLocal the current one, reads the text of an implicit object
    ''' for the view projection, and returns the number after the second marker. It returns 1.0 when
    ''' the marker occurs fewer than two times. The original file setting is restored afterwards.
    ''' </summary>
    Private Function GetSheetScale(ByVal oGD As Desktop) As Double
        Dim nolFile As String = String.Empty
        Dim nolObject As String
        Dim TempStr As String
        Dim pos1, pos2 As Short
        Dim d As Double = 1.0
        Dim strCurrentNol As String = oGD.GetStr(2, 0, ResourceStrings.GetString(-268132530))
        Try
            nolFile = BookPlotter.AppDataLocal & ResourceStrings.GetString(-268132527)
            oGD.NolCreate(nolFile)
            oGD.NolInsert(nolFile, 0, 0)
            ' When any step throws, nolFile is cleared, so the restore and close below are
            ' skipped.
            oGD.SetStr(2, 0, ResourceStrings.GetString(-268132530), nolFile)
        Catch
            nolFile = String.Empty
        End Try

        oGD.GetViewPrj(ResourceStrings.GetString(-268132508))
        nolObject = oGD.GetImplicitNolObject(ResourceStrings.GetString(-268132494), ResourceStrings.GetString(-268132508))
        ' InStr is 1-based and returns 0 when the marker is absent. Searching again from pos1 + 1
        ' finds the second occurrence.
        pos1 = CShort(InStr(nolObject, ResourceStrings.GetString(-268132595)))
        If pos1 > 0 Then
            pos2 = CShort(InStr(pos1 + 1, nolObject, ResourceStrings.GetString(-268132595)))
            If pos2 > 0 Then
                TempStr = Mid(nolObject, pos2)
                ' Mid keeps the text from the second marker onward. Split takes the part after the
                ' first separator, and Val reads its leading number, giving 0 when there is none.
                d = Val(Split(TempStr, ResourceStrings.GetString(-268130228))(1))
            Else
                d = 1.0
            End If
        Else
            d = 1.0
        End If
        ' Puts back the file name saved at the start and closes the temporary file.
        If nolFile <> String.Empty Then
            oGD.SetStr(2, 0, ResourceStrings.GetString(-268132530), strCurrentNol)
            oGD.NolClose(0, 0)
        End If
        Return d
    End Function

    ''' <summary>
    ''' Changes to JPEG height or width refresh the selection with the same key the JPEG checkbox
    ''' uses.
    ''' </summary>
    Private Sub OnJpegSizeChanged(sender As Object, e As EventArgs) Handles JpegHeightBox.TextChanged, JpegWidthBox.TextChanged
        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    Private Sub OnPdfCheckChanged(sender As Object, e As EventArgs) Handles PdfCheck.CheckedChanged
        UpdateOutputSelection(ResourceStrings.GetString(-268128054))
    End Sub

    Private Sub OnSwdCheckChanged(sender As Object, e As EventArgs) Handles SwdCheck.CheckedChanged
        UpdateOutputSelection(ResourceStrings.GetString(-268127774))
    End Sub

#Region "Checking If Book Plotter is already open"
    ''' <summary>
    ''' Compares one window attribute with the given name, or with _defaultWindowName when the
    ''' argument is empty or whitespace. When the current window doesn't match, each window is
    ''' activated in turn. A matching window stays active; with no match the last one stays active.
    ''' </summary>
    Private Function IsDocumentOpen(p_lsProjectName As String) As Boolean

        ' Use this name if supplied
        Dim sProjectName As String = _defaultWindowName
        If Not String.IsNullOrWhiteSpace(p_lsProjectName) Then
            sProjectName = p_lsProjectName
        End If

        Dim BookPlotterSessionisActive = False

        Try
            ' Any exception is swallowed, and the result found so far is returned, which is False
            ' if the exception came before a match.
            If _gisDesktop.GetStr(4, 0, ResourceStrings.GetString(-268131717)) = sProjectName Then
                BookPlotterSessionisActive = True
            Else
                ' Otherwise, check the other windows
                For iwindow = 0 To _gisDesktop.GetNumWnd() - 1
                    _gisDesktop.ActivateWnd(iwindow)
                    If _gisDesktop.GetStr(4, 0, ResourceStrings.GetString(-268131717)) = sProjectName Then
                        ' Already active
                        BookPlotterSessionisActive = True
                        Exit For
                    End If
                Next
            End If
        Catch
        End Try

        Return BookPlotterSessionisActive

    End Function

    Private Function BuildWarningMessage() As String
        ' Four fixed strings are joined, with the middle one repeated. CreateIndexGrid inserts the
        ' result into a format string.
        Dim res = New StringBuilder(ResourceStrings.GetString(-268132584))
        res.Append(ResourceStrings.GetString(-268130585))
        res.Append(ResourceStrings.GetString(-268130585))
        res.Append(ResourceStrings.GetString(-268132369))
        Return res.ToString
    End Function

#End Region

    Private Sub UpdateExtentOption(sender As Object, e As WizardPageConfirmEventArgs) Handles ExtentPage.Commit
        ' ToUpper is applied to the path only, so the suffix compared against it must be
        ' upper-case to match.
        If UserGridOption.Checked And PathBox.Text.ToUpper.EndsWith(ResourceStrings.GetString(-268138582)) Then
            _isXmlGrid = True
        Else
            _isXmlGrid = False
        End If
        ' The background colour is saved only for the page-per-item extent option.
        If BookPlotter.gvars.extentOption = ExtentOption.PagePerItem Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127437), CStr(BackgroundColourBox.Value))
        End If
    End Sub

    Private Sub SavePpiDisplayOption(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PpiFilterItemOption.CheckedChanged, PpiBackgroundOption.CheckedChanged, PpiShowAllOption.CheckedChanged
        ' When neither option is checked, the default value is stored. All three radio buttons run
        ' this handler.
        Dim ppiDisplay As String = ResourceStrings.GetString(-268127457)
        ' If both options are checked, the background option wins because it is tested last.
        If PpiFilterItemOption.Checked Then
            ppiDisplay = ResourceStrings.GetString(-268127446)
        End If
        If PpiBackgroundOption.Checked Then
            ppiDisplay = ResourceStrings.GetString(-268127432)
        End If
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127362), ppiDisplay)
    End Sub

    Private Sub ToggleDependentControl(sender As Object, e As EventArgs) Handles LayerItemsRadio.CheckedChanged
        ItemFilterGroup.Enabled = LayerItemsRadio.Checked
    End Sub

    ''' <summary>
    ''' Works on items found in overlay 0 whose text matches the pattern. From the first start
    ''' marker it counts open and close markers until they balance, and notes the first argument
    ''' marker along the way. The text between that marker and the balancing close is evaluated. The
    ''' whole bracketed span is replaced with the result.
    ''' </summary>
    Private Sub ReplaceOverlayExpressions(ByVal oGD As Desktop)
        oGD.CreateClassTreeFilter(ResourceStrings.GetString(-268132427), ResourceStrings.GetString(-268132753))
        Dim itemText As String
        Dim position, itemIndex, openCount, closeCount, startIndex, argumentStart As Integer
        Dim expressionPattern As New Regex(ResourceStrings.GetString(-268132751), RegexOptions.IgnoreCase)
        ' When no items match, nothing is scanned or changed.
        Dim itemCount As Integer = oGD.ScanOverlay(ResourceStrings.GetString(-268132848), 0, ResourceStrings.GetString(-268132427), String.Empty)
        If itemCount > 0 Then
            oGD.CreateClassTreeFilter(ResourceStrings.GetString(-268132832), ResourceStrings.GetString(-268132666))
            ' Gives Evaluate a context item: the first entry of this second list is opened before
            ' each evaluation.
            oGD.ScanOverlay(ResourceStrings.GetString(-268132631), 0, ResourceStrings.GetString(-268132832), String.Empty)
            Dim argumentFound As Boolean
            For itemIndex = 0 To itemCount - 1
                oGD.OpenList(ResourceStrings.GetString(-268132848), itemIndex)
                Try
                    itemText = oGD.GetStr(0, 0, ResourceStrings.GetString(-268138546))
                    If expressionPattern.IsMatch(itemText) Then
                        startIndex = itemText.IndexOf(ResourceStrings.GetString(-268132615))
                        ' Starts counting at 1 for the start marker. The scan begins two
                        ' characters after it, because position is increased before the first
                        ' test; with startIndex 4, the first character tested is at 6.
                        position = startIndex + 1
                        openCount = 1
                        closeCount = 0
                        argumentStart = 0
                        argumentFound = False
                        While openCount <> closeCount
                            ' Stops when position reaches the end of the text. The counts are then
                            ' unequal, so the item is left unchanged.
                            If position = itemText.Length Then
                                Exit While
                            End If
                            position = position + 1
                            If itemText.Substring(position, 1) = ResourceStrings.GetString(-268132622) Then
                                closeCount = closeCount + 1
                            ElseIf itemText.Substring(position, 1) = ResourceStrings.GetString(-268132726) Then
                                openCount = openCount + 1
                            ElseIf itemText.Substring(position, 1) = ResourceStrings.GetString(-268132734) AndAlso Not argumentFound Then
                                argumentStart = position
                                argumentFound = True
                            End If
                        End While
                        ' Runs only when the counts balance. At that point position is the index
                        ' of the balancing close marker.
                        If openCount = closeCount Then
                            Dim groupValue As Integer = CInt(expressionPattern.Match(itemText).Groups(ResourceStrings.GetString(-268132710)).Value)
                            oGD.OpenList(ResourceStrings.GetString(-268132631), 0)
                            ' Evaluates the characters strictly between the argument marker and
                            ' the close marker. The length is position - argumentStart - 1.
                            Dim evaluated As String = CStr(oGD.Evaluate(0, 0, itemText.Substring(argumentStart + 1, position - argumentStart - 1)))
                            ' Replace changes every copy of this span in the text, not only the
                            ' first. The item is then reopened by index, because the context list
                            ' was opened just before.
                            Dim replacedText As String = itemText.Replace(itemText.Substring(startIndex, position - startIndex + 1), evaluated)
                            oGD.OpenList(ResourceStrings.GetString(-268132848), itemIndex)
                            oGD.SetStr(0, 0, ResourceStrings.GetString(-268138546), replacedText)
                            oGD.UpdateItem()
                        End If
                    End If
                Catch
                End Try
            Next
            ' Both result lists are emptied once all items have been processed.
            oGD.EmptyList(ResourceStrings.GetString(-268132631))
            oGD.EmptyList(ResourceStrings.GetString(-268132848))
        End If
    End Sub

    ''' <summary>
    ''' Stores the monochrome checkbox with the same two strings used by the other checkbox
    ''' handlers.
    ''' </summary>
    Private Sub SaveThirdOptionToProfile(sender As Object, e As EventArgs)
        If MonochromeCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128234), ResourceStrings.GetString(-268127101))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128234), ResourceStrings.GetString(-268127094))
        End If
    End Sub

    Private Sub OnNoOpClick(sender As Object, e As EventArgs)
    End Sub
End Class
