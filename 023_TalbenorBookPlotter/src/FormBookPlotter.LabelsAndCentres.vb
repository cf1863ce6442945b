' Fills the neighbouring-sheet labels on a plotted page, parses coordinate pairs, saves wizard
' choices to the desktop profile and builds the list of page centres. LabelAdjacent finds the
' eight neighbours of a sheet from gvars.matrixWidth and matrixHeight, can remap them through
' gvars.centres and gvars.altPageRef, and then rewrites the matching text items found by a
' filtered scan. SaveCheckedOverlayList and ApplyPropertyFilter write the layer list, mode and
' filter to the profile, and BuildCentreGrid reads them back later, so the layers page must commit
' before the centres are built. BuildCentreGrid clears gvars.centres and the alternative page
' references, then calls AddCentrePoint once for each item. AddCentrePoint adds a CentrePoint and,
' if a page-reference column is set, a pageReference. CalculateScale works out a page scale from
' the drawing size, the photo size and the print overlap.
Imports System.Text.RegularExpressions
Imports AeroWizard
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

Partial Public Class FormBookPlotter
    Inherits Form

#Region "LabelOverlays/LabelAdjacent"

    ''' <summary>
    ''' Works out the label text for each of the eight neighbours of SheetNo, then scans the text
    ''' items and replaces each direction marker with that text, or blanks the item when the
    ''' neighbour does not exist.
    ''' </summary>
    Public Sub LabelAdjacent(ByVal SheetNo As Int16, Optional ByVal UserGridFile As String = "")
        Dim i As Integer
        Dim north As Int16 = 0
        Dim south As Int16 = 0
        Dim east As Int16 = 0
        Dim west As Int16 = 0
        Dim northEast As Int16 = 0
        Dim northWest As Int16 = 0
        Dim southEast As Int16 = 0
        Dim southWest As Int16 = 0
        Dim northText As String = String.Empty
        Dim southText As String = String.Empty
        Dim eastText As String = String.Empty
        Dim westText As String = String.Empty
        Dim northEastText As String = String.Empty
        Dim northWestText As String = String.Empty
        Dim southEastText As String = String.Empty
        Dim southWestText As String = String.Empty
        Dim newtext As String = String.Empty
        Dim newtext2 As String = String.Empty

        ' Sheets are 1-based and numbered row by row, so a step north or south moves by matrixWidth
        ' and a step east or west moves by 1. 0 means no neighbour and gives an empty label text.
        ' IIf evaluates both branches and returns Object, which is converted to Int16 on assignment.
        ' Example with matrixWidth 3 and matrixHeight 4 (12 sheets): sheet 5 gets north 2, south 8,
        ' east 6 and west 4. Sheet 6 has no east because 6 Mod 3 = 0, and sheet 4 has no west
        ' because 3 Mod 3 = 0.
        north = IIf((SheetNo - gvars.matrixWidth) > 0, (SheetNo - gvars.matrixWidth), 0)
        ' The south bound is the last sheet, matrixHeight * matrixWidth.
        south = IIf(SheetNo + gvars.matrixWidth <= (gvars.matrixHeight * gvars.matrixWidth), SheetNo + gvars.matrixWidth, 0)
        ' With matrixWidth 1, every Mod gives 0, so no sheet has an east or west neighbour or any
        ' diagonal.
        east = IIf(SheetNo Mod gvars.matrixWidth > 0, SheetNo + 1, 0)
        west = IIf((SheetNo - 1) Mod gvars.matrixWidth > 0, SheetNo - 1, 0)

        ' Diagonals combine the east or west test with the north or south test, so a sheet on an
        ' edge gets 0 for the diagonals on that edge. Sheet 5 in the 3 by 4 grid gets north-east 3,
        ' north-west 1, south-east 9 and south-west 7.
        northEast = IIf(SheetNo Mod gvars.matrixWidth > 0, IIf(SheetNo - gvars.matrixWidth > 0, SheetNo - gvars.matrixWidth + 1, 0), 0)
        northWest = IIf((SheetNo - 1) Mod gvars.matrixWidth > 0, IIf((SheetNo - gvars.matrixWidth) > 0, SheetNo - gvars.matrixWidth - 1, 0), 0)

        southEast = IIf(SheetNo Mod gvars.matrixWidth > 0, IIf(SheetNo + gvars.matrixWidth <= (gvars.matrixHeight * gvars.matrixWidth), SheetNo + gvars.matrixWidth + 1, 0), 0)
        ' South-west needs the sheet to be off both the first column and the last row. With
        ' matrixWidth 3 and matrixHeight 4, sheet 10 gets 0 because 10 + 3 = 13 is greater than
        ' 12.
        southWest = IIf((SheetNo - 1) Mod gvars.matrixWidth > 0, IIf(SheetNo + gvars.matrixWidth <= (gvars.matrixHeight * gvars.matrixWidth), SheetNo + gvars.matrixWidth - 1, 0), 0)

        'if we are doing a grid-relative plot
        '=========================
        If gvars.extentOption = ExtentOption.UserDefinedGrid AndAlso Not gvars.IsMultiGrid() Then
            ' In a single user-defined grid, each positional number becomes the userMatrix of the
            ' centre at that index. A missing neighbour (0) therefore reads gvars.centres(0), so
            ' gvars.centres must have an entry at every index from 0 to the largest neighbour
            ' number.
            north = gvars.centres(north).userMatrix
            south = gvars.centres(south).userMatrix
            east = gvars.centres(east).userMatrix
            west = gvars.centres(west).userMatrix

            northEast = gvars.centres(northEast).userMatrix
            northWest = gvars.centres(northWest).userMatrix

            southEast = gvars.centres(southEast).userMatrix
            southWest = gvars.centres(southWest).userMatrix

        End If

        '=========================

        If gvars.extentOption = ExtentOption.UserDefinedGrid Then 'ALternate Page Ref
            'north
            northText = gvars.altPageRef(north)

            ' The alternative page reference, indexed by the neighbour number, takes priority.
            ' Only when it is empty does the label fall back to the number itself, or to empty
            ' when that number is 0. The same pattern repeats for the other seven directions.
            If northText = String.Empty Then
                northText = IIf(north > 0, CStr(north), String.Empty)
            End If

            'south
            southText = gvars.altPageRef(south)
            If southText = String.Empty Then
                southText = IIf(south > 0, CStr(south), String.Empty)
            End If

            'east
            eastText = gvars.altPageRef(east)
            If eastText = String.Empty Then
                eastText = IIf(east > 0, CStr(east), String.Empty)
            End If

            'west
            westText = gvars.altPageRef(west)
            If westText = String.Empty Then
                westText = IIf(west > 0, CStr(west), String.Empty)
            End If

            'north-east
            northEastText = gvars.altPageRef(northEast)
            If northEastText = String.Empty Then
                northEastText = IIf(northEast > 0, CStr(northEast), String.Empty)
            End If

            'north-west
            northWestText = gvars.altPageRef(northWest)
            If northWestText = String.Empty Then
                northWestText = IIf(northWest > 0, CStr(northWest), String.Empty)
            End If

            'south-east
            southEastText = gvars.altPageRef(southEast)
            If southEastText = String.Empty Then
                southEastText = IIf(southEast > 0, CStr(southEast), String.Empty)
            End If

            'south-west
            southWestText = gvars.altPageRef(southWest)
            If southWestText = String.Empty Then
                southWestText = IIf(southWest > 0, CStr(southWest), String.Empty)
            End If
        Else
            ' Without a user-defined grid, the label is just the sheet number, and a missing
            ' neighbour (0) gives an empty label.
            northText = IIf(north > 0, CStr(north), String.Empty)
            southText = IIf(south > 0, CStr(south), String.Empty)
            eastText = IIf(east > 0, CStr(east), String.Empty)
            westText = IIf(west > 0, CStr(west), String.Empty)
            northEastText = IIf(northEast > 0, CStr(northEast), String.Empty)
            northWestText = IIf(northWest > 0, CStr(northWest), String.Empty)
            southEastText = IIf(southEast > 0, CStr(southEast), String.Empty)
            southWestText = IIf(southWest > 0, CStr(southWest), String.Empty)

        End If

        ' A named property filter is created first so that Scan can use it by name. The loop then
        ' runs once for each item the scan returned, and not at all when the count is 0.
        _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268138859), ResourceStrings.GetString(-268138832))
        For i = 0 To _gisDesktop.Scan(ResourceStrings.GetString(-268139176), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268138859), String.Empty) - 1

            ' Opening item i makes it the current item, so the GetStr and SetStr calls with (0, 0,
            ' ...) below act on it.
            _gisDesktop.OpenList(ResourceStrings.GetString(-268139176), i)

            ' The text is read from one property key, and the results below are written to a
            ' different key.
            newtext = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268137833))


            'replace the text entries
            If InStr(newtext, ResourceStrings.GetString(-268139180)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139180), northText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(northText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139168)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139168), southText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(southText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139140)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139140), eastText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(eastText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139145)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139145), westText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(westText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139262)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139262), northWestText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(northWestText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139237)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139237), northEastText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(northEastText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139244)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139244), southWestText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(southWestText <> String.Empty, newtext2, String.Empty))

            ElseIf InStr(newtext, ResourceStrings.GetString(-268139219)) > 0 Then
                newtext2 = Replace$(newtext, ResourceStrings.GetString(-268139219), southEastText)
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), IIf(southEastText <> String.Empty, newtext2, String.Empty))

                'this has been assigned, clear it.
            ElseIf newtext.StartsWith(ResourceStrings.GetString(-268139226)) Then
                _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), String.Empty)
            End If

            ' UpdateItem commits the current item on every pass, including items that matched no
            ' marker and were left unchanged.
            _gisDesktop.UpdateItem()

        Next
    End Sub

    ''' <summary>
    ''' Matches s against a pattern held in resources and reads two named groups. It returns False
    ''' with both outputs at 0 when either group is empty, which also covers a failed match. CDbl
    ''' converts using the current culture. If the first conversion succeeds and the second throws,
    ''' firstValue keeps its parsed value even though the function returns False.
    ''' </summary>
    Private Function ParseCoordinatePair(ByVal s As String, ByRef firstValue As Double, ByRef secondValue As Double) As Boolean
        firstValue = 0
        secondValue = 0

        Dim myMatch As Match = Regex.Match(s, ResourceStrings.GetString(-268139215))
        Dim firstnum As String = myMatch.Groups(ResourceStrings.GetString(-268139010)).ToString()
        Dim secondnum As String = myMatch.Groups(ResourceStrings.GetString(-268139126)).ToString()

        If firstnum = String.Empty Or secondnum = String.Empty Then
            Return False
        End If

        Try
            firstValue = CDbl(firstnum)
            secondValue = CDbl(secondnum)
            Return True
        Catch
            Return False
        End Try

    End Function

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Saves the checkbox state to the profile as one of two resource values and mirrors it into
    ''' gvars.RestrictUserGrid, so the saved setting and the in-memory setting stay the same.
    ''' </summary>
    Private Sub RestrictUserGridCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RestrictUserGridCheck.CheckedChanged
        If RestrictUserGridCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127075), ResourceStrings.GetString(-268127101))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127075), ResourceStrings.GetString(-268127094))
        End If
        gvars.RestrictUserGrid = RestrictUserGridCheck.Checked
    End Sub

    ''' <summary>
    ''' Runs when the layers page is committed. It saves the checked layer names, applies the filter
    ''' and saves the chosen mode. The result of ApplyPropertyFilter is not checked here, so a
    ''' filter that fails evaluation does not stop the page from committing.
    ''' </summary>
    Private Sub SaveCheckedOverlayList(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles PpiLayersPage.Commit
        'Move the lines to the result
        Dim sb As New StringBuilder

        For Each lvi As ListViewItem In PpiLayerList.CheckedItems
            ' A tab goes only between names: checked layers A and B are saved as "A", tab, "B".
            ' With nothing checked, an empty string is saved, which BuildCentreGrid treats as
            ' having no saved layers.
            If sb.Length > 0 Then sb.Append(vbTab)
            sb.Append(lvi.Text)
        Next

        'Save Values to profile
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127680), sb.ToString())
        ApplyPropertyFilter()
        ' Any state other than SelectedItemsRadio checked is saved as the second value.
        If SelectedItemsRadio.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127737), ResourceStrings.GetString(-268127695))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127737), ResourceStrings.GetString(-268139129))
        End If

    End Sub
    ''' <summary>
    ''' Tells the user when ApplyPropertyFilter reports that the expression failed to evaluate.
    ''' </summary>
    Private Sub ApplyFilterButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        If ApplyPropertyFilter() = False Then
            MsgBox(ResourceStrings.GetString(-268139115), vbOKOnly + vbExclamation, gvars.appTitle)
        End If
    End Sub

    ''' <summary>
    ''' Checks the filter expression against the first checked layer and stores it in the profile.
    ''' </summary>
    Private Function ApplyPropertyFilter() As Boolean
        ' An empty filter box clears the saved filter and returns True. Otherwise the first
        ' checked layer whose name resolves to an index is used as the test layer.
        If ItemFilterBox.Text <> String.Empty Then
            Dim layerNo As Integer = -1

            For Each lvi As ListViewItem In PpiLayerList.CheckedItems
                layerNo = DesktopExtensions.FindLayerIndexByName(_gisDesktop, lvi.Text, False)
                If layerNo <> -1 Then
                    Exit For
                End If
            Next

            ' When no checked layer resolves, or the layer has no items, nothing is evaluated or
            ' saved, yet the function still returns True.
            If layerNo <> -1 Then
                _gisDesktop.CreateListFromOverlay(layerNo, ResourceStrings.GetString(-268139447))
                If _gisDesktop.GetListSize(ResourceStrings.GetString(-268139447)) > 0 Then
                    _gisDesktop.OpenList(ResourceStrings.GetString(-268139447), 0)
                    Try
                        ' Evaluating the expression on the first item acts as a test. If it
                        ' throws, the function returns False before the filter is created or
                        ' written to the profile.
                        _gisDesktop.Evaluate(0, 0, ItemFilterBox.Text)
                        _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268139451), ItemFilterBox.Text)
                        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127648), ItemFilterBox.Text)
                    Catch
                        Return False
                    End Try
                    _gisDesktop.EmptyList(ResourceStrings.GetString(-268139447))
                End If
            End If
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127648), String.Empty)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the page centres from the checked layers or from the current selection.
    ''' </summary>
    Private Function BuildCentreGrid() As Boolean
        'clear everything
        gvars.clearCentres(_gisDesktop)
        gvars.alternativePageReferences.Clear()
        ' The sheet scale is read once, and every extent in AddCentrePoint is divided by it.
        Dim scale As Double = GetSheetScale(_gisDesktop)
        Dim itemFilter As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127648), String.Empty)

        Dim filterName As String = String.Empty

        'If there is an item filter, create it
        If itemFilter <> String.Empty Then
            ' The filter is recreated from the saved profile value, so a filter saved in an
            ' earlier session is still applied.
            _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268139451), itemFilter)
            ' An empty filter name means the scans below run unfiltered.
            filterName = ResourceStrings.GetString(-268139451)
        End If


        Dim tilePageRef As Integer = 0
        Dim i As Integer
        ' Layer mode takes one centre for every item on the layers saved by
        ' SaveCheckedOverlayList. Selection mode takes one centre for every selected item.
        If LayerItemsRadio.Checked Then  'Variable Mode


            'Get the saved layers
            Dim savedLayers As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127680), String.Empty)

            If savedLayers <> String.Empty Then
                ' The saved names are split on the same tab separator that SaveCheckedOverlayList
                ' used.
                For Each s As String In savedLayers.Split(ControlChars.Tab)
                    Dim layerNo As Integer = DesktopExtensions.FindLayerIndexByName(_gisDesktop, s, False)
                    ' ScanOverlay fills the temporary list with this layer's items that pass the
                    ' filter and returns how many there are.
                    Dim itemCount As Integer = _gisDesktop.ScanOverlay(ResourceStrings.GetString(-268139447), layerNo, filterName, String.Empty)
                    ' More than 1000 items triggers a prompt. If the upper-cased response contains
                    ' the resource value, the build stops with False, and any centres already
                    ' added stay in gvars.centres.
                    If itemCount > 1000 Then
                        Dim result As String = _gisDesktop.ShowUI(ResourceStrings.GetString(-268139418), String.Format(ResourceStrings.GetString(-268139511), s, itemCount))
                        If result.ToUpper().Contains(ResourceStrings.GetString(-268139281)) Then
                            Return False
                        End If
                    End If
                    ' tilePageRef goes up before each centre, so page references start at 1 and
                    ' carry on across layers. With 3 items on the first layer and 2 on the second,
                    ' the references are 1 to 5.
                    For i = 0 To _gisDesktop.GetListSize(ResourceStrings.GetString(-268139447)) - 1
                        tilePageRef += 1
                        _gisDesktop.OpenList(ResourceStrings.GetString(-268139447), i)
                        AddCentrePoint(scale, layerNo, tilePageRef)
                    Next
                    ' The temporary list is emptied so the next layer's scan starts from an empty
                    ' list.
                    _gisDesktop.EmptyList(ResourceStrings.GetString(-268139447))
                Next
            Else
                ' With no saved layers, only the label is updated, and the function still returns
                ' True with no centres built.
                PageCountLabel.Text = ResourceStrings.GetString(-268139272)
            End If


        ElseIf SelectedItemsRadio.Checked Then  'Regular Mode
            ' Each selected item's dataset number is turned into a layer index, so selection-mode
            ' centres also record which layer they came from.
            For i = 0 To _gisDesktop.GetNumSelEx() - 1
                tilePageRef += 1
                _gisDesktop.OpenSel(i)
                Dim datasetNo As Integer = _gisDesktop.GetDataset()
                Dim LayerNo As Integer = DesktopExtensions.FindLayerIndexById(_gisDesktop, datasetNo, True)
                AddCentrePoint(scale, LayerNo, tilePageRef)
            Next
        Else
            Return False  'Neither Option has been choosen, Fail.

        End If

        Return True
    End Function

    'Create a centre for the current item
    Private Sub AddCentrePoint(ByVal scale As Double, ByVal overlayNo As Integer, ByRef tilePageRef As Integer)
        Dim x1, y1, x2, y2, z1, z2 As Double
        ' The current item's extent is split into its two corners and converted to page units by
        ' dividing by scale. For example, x from 100 to 300 at scale 2 becomes 50 to 150, which
        ' gives centreX 100 and xSize 100.
        DesktopExtensions.TrySplitExtent(_gisDesktop, x1, y1, z1, x2, y2, z2, _gisDesktop.GetExtent())
        x1 /= scale
        y1 /= scale
        x2 /= scale
        y2 /= scale
        Dim ppic As New CentrePoint
        ppic.centreX = (x1 + x2) / 2  'calculate the midpoints
        ppic.centreY = (y1 + y2) / 2
        ppic.xSize = x2 - x1
        ppic.ySize = y2 - y1

        ppic.ppiOverlayNo = overlayNo

        Dim PPiProperty As String
        Dim apPpi As AttributePair
        Dim aInt As AttributePair
        Dim aFlt As AttributePair
        Dim gmpProperty As AttributePair
        Dim aTemp As AttributePair
        Dim tempValue As String
        If gvars.ppiProperties.Count > 0 Then

            ' For a name that matches the pattern, its last character picks the getter. A "%"
            ' stores nothing, and a suffix not listed here also stores nothing. A name that does
            ' not match the pattern is treated as an expression: it is evaluated on the item, and
            ' the result is stored under that name.
            For Each PPiProperty In gvars.ppiProperties
                If DesktopExtensions.MatchesPattern(PPiProperty) Then
                    Select Case PPiProperty.Last
                        Case "%"
                            'Point of Interest Only
                        Case "$"
                            'String Value
                            apPpi = New AttributePair
                            apPpi.name = PPiProperty
                            apPpi.value = _gisDesktop.GetStr(0, 0, PPiProperty)
                            ppic.ppiAttributes.Add(apPpi)
                        Case "&"
                            'Integer Value
                            aInt = New AttributePair
                            aInt.name = PPiProperty
                            aInt.value = _gisDesktop.GetInt(0, 0, PPiProperty)
                            ppic.ppiAttributes.Add(aInt)
                        Case "#"
                            'Float Value
                            aFlt = New AttributePair
                            aFlt.name = PPiProperty
                            aFlt.value = _gisDesktop.GetFlt(0, 0, PPiProperty)
                            ppic.ppiAttributes.Add(aFlt)
                        Case "@"
                            'GMP Property
                            gmpProperty = New AttributePair
                            gmpProperty.name = PPiProperty
                            gmpProperty.value = _gisDesktop.GetProperty(0, 0, PPiProperty)
                            ppic.ppiAttributes.Add(gmpProperty)


                    End Select

                Else
                    aTemp = New AttributePair
                    aTemp.name = PPiProperty
                    tempValue = _gisDesktop.Evaluate(0, 0, PPiProperty)
                    aTemp.value = tempValue
                    ppic.ppiAttributes.Add(aTemp)

                End If

                'Put values into centresppi
            Next
        End If


        'Add centre to named list
        Dim listName As String = Guid.NewGuid.ToString()

        _gisDesktop.AddToList(listName)
        ppic.ppiItemListName = listName

        gvars.centres.Add(ppic)

        'If Using Page Ref
        If gvars.PpiSchemaColumn <> String.Empty Then

            Dim pageNo As String = String.Empty  'get the value of the schema column
            'Determine type
            Select Case gvars.PpiSchemaColumn.Last
                Case "$"
                    pageNo = _gisDesktop.GetStr(0, 0, gvars.PpiSchemaColumn)
                Case "&"
                    pageNo = _gisDesktop.GetInt(0, 0, gvars.PpiSchemaColumn)
                Case Else

            End Select

            If pageNo <> String.Empty Then
                Dim apPageRef As New pageReference(tilePageRef, pageNo)
                gvars.alternativePageReferences.Add(apPageRef)
            End If
        End If

    End Sub

    'Formula used to determine the page scale from the drawing width and height
    Private Function CalculateScale(ByVal width As Double, ByVal height As Double) As Double
        ' Returns the scale at which the drawing area fits the photo area, adjusted for the print
        ' overlap, or 0 when both sizes are 0.
        Dim drawingWidth As Double = width
        Dim drawingHeight As Double = height
        Dim drawingRatio As Double = 0
        Dim pageScale As Double = 0

        If gvars.axesAreSpherical Then
            ' Spherical axes are converted from degrees to metres: a width of 0.5 becomes 0.5 * 60
            ' * 1852 = 55560.
            drawingWidth = drawingWidth * 60 * 1852 '60 minutes in a degree * 1852 m in a nautical mile
            drawingHeight = drawingHeight * 60 * 1852
        End If

        'basically there can be three different relationships between the drawing and photo sizes the drawing area can have a smaller ratio 
        'than the photocontact area, meaning it is relatively narrower - or vice versa (relatively wider) - or both ratios can be the same, 
        'where one is a scaled-down version of the other
        If drawingHeight = 0 Then 'if the height isn't defined
            If drawingWidth = 0 Then 'nor the width
                pageScale = 0
            Else
                pageScale = drawingWidth / gvars.photoWidth
            End If
        ElseIf drawingWidth = 0 Then 'the width is not defined
            pageScale = drawingHeight / gvars.photoHeight
        Else
            Dim photoRatio As Double = gvars.photoWidth / gvars.photoHeight
            drawingRatio = drawingWidth / drawingHeight
            ' The limiting side sets the scale. With a 4 by 3 photo (ratio about 1.33) and an 800
            ' by 400 drawing (ratio 2), width decides: 800 / 4 = 200. With a 400 by 400 drawing
            ' (ratio 1), height decides: 400 / 3, about 133.3.
            If photoRatio > drawingRatio Then
                pageScale = drawingHeight / gvars.photoHeight
            Else
                pageScale = drawingWidth / gvars.photoWidth
            End If
        End If

        ' The overlap is applied on both sides. At 10, the scale becomes scale / 80 * 100, which
        ' is 1.25 times larger. At 50, the general formula would divide by 0, so that case doubles
        ' the scale instead. Val turns non-numeric text into 0, which leaves the scale unchanged.
        If Val(gvars.printOverlap) = 50 Then
            pageScale *= 2
        ElseIf Val(gvars.printOverlap) <> 0 Then
            pageScale = pageScale / (100 - Val(gvars.printOverlap) * 2) * 100
        End If

        Return pageScale
    End Function

    ''' <summary>
    ''' Saves the threshold checkbox to the profile as one of two resource values and mirrors it
    ''' into gvars.PpiVariableThreshold.
    ''' </summary>
    Private Sub PpiVariableThresholdCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PpiVariableThresholdCheck.CheckedChanged
        If PpiVariableThresholdCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127023), ResourceStrings.GetString(-268127101))
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127023), ResourceStrings.GetString(-268127094))
        End If
        gvars.PpiVariableThreshold = PpiVariableThresholdCheck.Checked
    End Sub

    ''' <summary>
    ''' The combo text is always saved to the profile. When it equals the default text,
    ''' gvars.PpiSchemaColumn is cleared, and AddCentrePoint then adds no alternative page
    ''' references.
    ''' </summary>
    Private Sub PpiSchemaColumnTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PpiSchemaColumnCombo.SelectedIndexChanged

        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127585), PpiSchemaColumnCombo.Text)  'save it to the profile

        If PpiSchemaColumnCombo.Text = _defaultSchemaText Then 'check if value hasn't changed from default and clear
            gvars.PpiSchemaColumn = String.Empty
        Else
            gvars.PpiSchemaColumn = PpiSchemaColumnCombo.Text
        End If


    End Sub
#End Region

End Class
