' Runs a wizard that spreads out map points inside the host map application, either by rewriting
' the points' own coordinate fields or by creating label points that copy their fields. On load it
' inspects the current selection, or in whole-overlay mode reads saved overlay paths, to choose a
' DisperseMode and the first page to show. The spacing page loads its settings from profile
' strings and saves them back. The finish page picks a target overlay and runs the dispersal. Loci
' go through DisperseLinesPointsForLocii, which gathers the points inside each locus and places
' them in rings or on a grid, while scattered selections go straight to the ring layout. The
' overlay indices kept in fields are shared across pages, so the finish step depends on the load
' handler and the page handlers having set them first.
Imports Talbenor.SIS.GisLink

Public Class FormDispersePoints

    ''' <summary>
    ''' Host application object passed to the constructor; every map query, list and overlay call in
    ''' the form goes through it.
    ''' </summary>
    Private _sisApp As Library.Desktop
    ''' <summary>
    ''' Chooses the load branch: True reads both overlays from saved profile paths instead of
    ''' inspecting the current selection.
    ''' </summary>
    Private _disperseAllPointsInOverlay As Boolean = False

    ''' <summary>
    ''' Overlay that holds the points to move; -1 means none was found, and OverlayPage only allows
    ''' Next once this is above -1 in the whole-overlay path and after browsing.
    ''' </summary>
    Private _pointOverlayIndex As Integer = -1
    ''' <summary>
    ''' Overlay scanned for locus items in whole-overlay mode; it is set only from the saved path or
    ''' by SelectionBrowseButton, and -1 keeps SelectionPage from moving on.
    ''' </summary>
    Private _locusOverlayIndex As Integer = -1

    ''' <summary>
    ''' Index of the existing overlay found by findDispersedOverlay, used when UseOverlayRadio is
    ''' chosen.
    ''' </summary>
    Private _dispersedOverlayIndex As Integer = -1

    ''' <summary>
    ''' Source of the points FinishWizard works on; the spacing page also reads it to hide the grid
    ''' controls for scattered points.
    ''' </summary>
    Private Enum DisperseMode
        scatterPoints = 0
        locusPoints = 1
        allPointsInOverlay = 2
    End Enum

    ''' <summary>
    ''' 3 matches no member, so if the load handler never sets a mode, FinishWizard reaches its Case
    ''' Else and stops with an error message.
    ''' </summary>
    Private _pointSelectionSource As DisperseMode = CType(3, DisperseMode)

    ''' <summary>
    ''' The flag is only stored here; ConfigureWizard reads it when the form loads, after the
    ''' designer controls exist.
    ''' </summary>
    Public Sub New(ByVal Sis As Library.Desktop, ByVal disperseAllPointsInOverlay As Boolean)

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _sisApp = Sis
        _disperseAllPointsInOverlay = disperseAllPointsInOverlay

    End Sub

    ''' <summary>
    ''' Runs on form load and sets the wizard's route. With a selection it reads each selected
    ''' item's Type and stops at the first mix of points and loci, a second dataset or an unknown
    ''' type. It then warns and closes on a bad mix, or jumps to OverlayPage for loci or SpacingPage
    ''' for points. With the whole-overlay flag it restores both overlay paths from the profile
    ''' instead.
    ''' </summary>
    Private Sub ConfigureWizard(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        If _disperseAllPointsInOverlay = False Then
            Dim numSel As Integer = _sisApp.GetNumSel
            Dim i As Integer
            If numSel > 0 Then
                ' The selection is copied into a named list so each item can be opened by index
                ' with OpenList; the list is emptied again once the scan ends.
                _sisApp.CreateListFromSelection("HousingToolkitSelection")
                Dim pointsFound As Boolean = False
                Dim locusFound As Boolean = False
                Dim str As String
                Dim otherTypeFound As Boolean = False
                Dim pointDataset1 As Integer = -1
                Dim pointDatasetFound1 As Boolean = False
                Dim locusDataset1 As Integer = -1
                Dim locusDatasetFound As Boolean = False

                ' Worked case: three points where the first two share dataset 7 and the third is
                ' in dataset 9 stop at i = 2 with pointDatasetFound1 True, and the form later
                ' closes with a message.
                For i = 0 To numSel - 1

                    _sisApp.OpenList("HousingToolkitSelection", i)
                    str = _sisApp.GetStr(0, 0, "Type")

                    If str = pointType Then
                        pointsFound = True
                        If locusFound = True Then
                            Exit For
                        Else
                            ' Only item 0 fixes the reference dataset. If item 0 is a locus,
                            ' pointDataset1 stays -1, but any later point still ends the scan
                            ' because locusFound is already True.
                            If i = 0 Then
                                pointDataset1 = _sisApp.GetDataset
                            Else
                                If _sisApp.GetDataset = pointDataset1 Then
                                    Continue For
                                Else
                                    pointDatasetFound1 = True
                                    Exit For
                                End If

                            End If
                        End If
                    ElseIf str = arealType Or str = areaType Then
                        locusFound = True

                        If pointsFound = True Then
                            Exit For
                        Else
                            If i = 0 Then
                                locusDataset1 = _sisApp.GetDataset
                            Else
                                If _sisApp.GetDataset = locusDataset1 Then
                                    Continue For
                                Else
                                    locusDatasetFound = True
                                    Exit For
                                End If

                            End If
                        End If
                    Else
                        otherTypeFound = True
                        Exit For
                    End If
                Next
                _sisApp.EmptyList("HousingToolkitSelection")

                ' And binds tighter than Or, so this reads (pointsFound And locusFound) Or
                ' otherTypeFound: a mix of points and loci, or any other type, triggers the
                ' warning.
                If pointsFound And locusFound Or otherTypeFound Then
                    Loader.topMostMsgBox("Selection contains points and circles/areal patches only" & vbNewLine &
                        GPD.MP53654 & ".", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.Close()
                End If

                If locusDatasetFound = True Then
                    Loader.topMostMsgBox("Selection contains polygons (circles) from " &
                        "more than one dataset. Please select points to be " &
                        "moved from one dataset only.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.Close()
                End If

                If locusFound = True Then
                    ' For loci the point overlay comes from the path saved under
                    ' SisHousingToolkitFolder; when that overlay cannot be found, the path box
                    ' keeps its text and _pointOverlayIndex stays -1.
                    str = _sisApp.GetProfileStr(SisHousingToolkitFolder, String.Empty)
                    _pointOverlayIndex = OverlayTools.FindOverlayIndex(_sisApp, str, 2)
                    If _pointOverlayIndex <> -1 Then
                        OverlayPathBox.Text = str
                    End If

                    Wizard.Title = "Disperse points within locus items"
                    ' NextPage moves the wizard straight on to OverlayPage, and AllowBack stops
                    ' the user from returning to the page that was skipped.
                    Wizard.NextPage(OverlayPage, False)
                    OverlayPage.AllowBack = False
                    _pointSelectionSource = DisperseMode.locusPoints
                    If numSel = 1 Then
                        FinishPage.NextPage = Nothing
                    End If

                Else

                    Wizard.Title = "What do you want to do?"

                    ' pointDatasetFound1 is set only when a later point lies in a different
                    ' dataset from the first item.
                    If pointDatasetFound1 = True Then
                        Loader.topMostMsgBox("Selected points must be dataset. Please select points to be " &
                                "disperse from one dataset only.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.Close()
                    Else

                        Dim str2 As String = String.Empty
                        ' The point overlay is the first one whose dataset matches the first
                        ' selected item; str2 stays empty when nothing matches, and the path box
                        ' is then left unchanged.
                        _pointOverlayIndex = findSelectionOverlay(str2)
                        If _pointOverlayIndex <> -1 Then
                            OverlayPathBox.Text = str2
                        End If
                        Wizard.NextPage(SpacingPage, False)
                        SpacingPage.AllowBack = False
                    End If
                    _pointSelectionSource = DisperseMode.scatterPoints

                End If

            Else
                Loader.topMostMsgBox("Please select at least 1 point or locus (e.g. circle or polygon).",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
            End If
        Else
            ' Whole-overlay mode reads both overlay paths from the profile. SelectionPage and
            ' OverlayPage allow Next only when their overlay was found, and the browse buttons
            ' update these flags later.
            Dim str2 As String = _sisApp.GetProfileStr(SisHousingToolkitDISPERSEALLPOINTSIN, String.Empty)
            _locusOverlayIndex = OverlayTools.FindOverlayIndex(_sisApp, str2, 2)
            If _locusOverlayIndex <> -1 Then
                SelectionPathBox.Text = str2
            End If
            str2 = _sisApp.GetProfileStr(SisHousingToolkitFolder, String.Empty)
            _pointOverlayIndex = OverlayTools.FindOverlayIndex(_sisApp, str2, 2)
            If _pointOverlayIndex <> -1 Then
                OverlayPathBox.Text = str2
            End If

            Wizard.Title = "Disperse all points in Overlay"
            SelectionPage.AllowNext = _locusOverlayIndex > -1
            OverlayPage.AllowNext = _pointOverlayIndex > -1
            _pointSelectionSource = DisperseMode.allPointsInOverlay

        End If

        ' Each info panel shows only for an overlay whose type matches one of the names tested in
        ' hasListedDatasetType.
        OverlayPanel.Visible = hasListedDatasetType(_pointOverlayIndex)
        SelectionPanel.Visible = hasListedDatasetType(_locusOverlayIndex)

    End Sub

    ''' <summary>
    ''' Returns the index of the first overlay whose dataset matches the first selected item and
    ''' puts its layer name in overlayName. Overlays that throw on lookup are skipped. With no match
    ''' the result is -1 and overlayName keeps its value.
    ''' </summary>
    Private Function findSelectionOverlay(ByRef overlayName As String) As Integer
        Dim result As Integer = -1

        ' OpenSel(0) makes the first selected item current so GetDataset reads its dataset; the
        ' other selected items are not checked here.
        _sisApp.OpenSel(0)
        Dim datasetId As Integer = _sisApp.GetDataset

        ' The loop bound is the overlay count, the same value findDispersedOverlay stores as
        ' overlayCount.
        For i As Integer = 0 To _sisApp.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES) - 1
            Try
                If _sisApp.GetInt(5, i, Library.Desktop.constMPINFO_DATASET) = datasetId Then
                    overlayName = _sisApp.GetStr(5, i, Library.Desktop.constMPINFO_TEVES)
                    result = i
                    Exit For
                End If
            Catch

            End Try

        Next

        Return result

    End Function

    ''' <summary>
    ''' On a successful pick the chosen path is shown and saved under SisHousingToolkitFolder, the
    ''' key ConfigureWizard reads in the locus path, so the next run starts from it. The panel and
    ''' the Next button are then recomputed from _pointOverlayIndex whether or not a pick was made.
    ''' </summary>
    Private Sub OverlayBrowseButton_Click(sender As Object, e As EventArgs) Handles OverlayBrowseButton.Click

        Dim profileString As String = String.Empty
        If OverlayTools.TryPickOverlay(_sisApp, "Point schema map", OverlayPathBox.Text, 2, _pointOverlayIndex, profileString) = True Then
            OverlayPathBox.Text = profileString
            _sisApp.SetProfileStr(SisHousingToolkitFolder, profileString)
        End If

        OverlayPanel.Visible = hasListedDatasetType(_pointOverlayIndex)

        OverlayPage.AllowNext = _pointOverlayIndex > -1

    End Sub

    ''' <summary>
    ''' Does the same as OverlayBrowseButton_Click for the locus overlay; the path goes under the
    ''' SisHousingToolkitDISPERSEALLPOINTSIN key, which whole-overlay mode reads on load.
    ''' </summary>
    Private Sub SelectionBrowseButton_Click(sender As Object, e As EventArgs) Handles SelectionBrowseButton.Click
        Dim profileString As String = String.Empty
        If OverlayTools.TryPickOverlay(_sisApp, "Point schema map", SelectionPathBox.Text, 2, _locusOverlayIndex, profileString) = True Then
            SelectionPathBox.Text = profileString
            _sisApp.SetProfileStr(SisHousingToolkitDISPERSEALLPOINTSIN, profileString)
        End If

        SelectionPanel.Visible = hasListedDatasetType(_locusOverlayIndex)

        SelectionPage.AllowNext = _locusOverlayIndex > -1

    End Sub

    ''' <summary>
    ''' Looks up the overlay's dataset and tests its Type, upper-cased, for any of the listed
    ''' substrings anywhere in the text. A negative index returns False without any query, and any
    ''' exception during the lookup also gives False, so the caller just hides the panel.
    ''' </summary>
    Private Function hasListedDatasetType(ByVal overlayIndex As Integer) As Boolean
        Dim result As Boolean = False
        If overlayIndex >= 0 Then
            Try
                Dim datasetIndex As Integer = _sisApp.GetInt(5, overlayIndex, Library.Desktop.constMPINFO_DATASET)
                Dim datasetType As String = _sisApp.GetStr(6, datasetIndex, "Type").ToUpper
                If datasetType.Contains("NG") Or
                    datasetType.Contains("EABNG") Or
                    datasetType.Contains("SEASKETCHES") Or
                    datasetType.Contains("FLAT") Then
                    result = True
                End If

            Catch
            End Try
        End If

        Return result

    End Function

    ''' <summary>
    ''' Runs when SpacingPage opens. The grid radio is preselected only when the saved method is the
    ''' grid pattern and the points come from loci or a whole overlay. Scattered selections always
    ''' start on KeepSpacingRadio, and their grid controls are hidden because FinishWizard sends
    ''' them only to the ring layout.
    ''' </summary>
    Private Sub SetUpWizard(ByVal sender As Object, ByVal e As AeroWizard.WizardPageInitEventArgs) Handles SpacingPage.Initialize
        ' The default SisHousingToolkitSamplingMethodLocusPoints means a missing profile entry
        ' selects KeepSpacingRadio.
        If _sisApp.GetProfileStr(SisHousingToolkitSamplingMethodEnable, SisHousingToolkitSamplingMethodLocusPoints) <> SisHousingToolkitSamplingMethodGridPattern Then
            KeepSpacingRadio.Checked = True
        Else

            If _pointSelectionSource = DisperseMode.scatterPoints Then

                KeepSpacingRadio.Checked = True
            Else
                ApplySpacingRadio.Checked = True

            End If
        End If
        Dim visible1 As Boolean = False
        If _pointSelectionSource <> DisperseMode.scatterPoints Then visible1 = True
        SpacingRangeLabel.Visible = visible1
        ApplySpacingRadio.Visible = visible1
        KeepSpacingRadio.Visible = visible1
        GridSpacingBox.Visible = visible1
        SpacingStepLabel.Visible = visible1
        SpacingMinimumLabel.Visible = visible1
        SpacingUnitLabelY.Visible = visible1
        SpacingUnitLabelX.Visible = visible1
        DeclutterDistanceBox.Visible = visible1

        ' Each box is loaded from its profile key, with defaults of 3, 3 and 0.4. A blank or
        ' whitespace-only stored value leaves the box at its designer value, and a stored value
        ' CDbl cannot parse makes this handler throw.
        Dim str As String = _sisApp.GetProfileStr(hrSamplingMethodLocusDistance, "3")
        If Not String.IsNullOrWhiteSpace(str) Then RingSpacingBox.Value = CDbl(str)

        str = _sisApp.GetProfileStr(hrSamplingMethodGridSpacing, "3")
        If Not String.IsNullOrWhiteSpace(str) Then GridSpacingBox.Value = CDbl(str)

        str = _sisApp.GetProfileStr(hrSamplingMethodDeclutterDistance, "0.4")
        If Not String.IsNullOrWhiteSpace(str) Then DeclutterDistanceBox.Value = CDbl(str)

        ' The checkbox is on only when the stored flag equals SisHousingToolkitYES; a missing
        ' entry falls back to SisHousingToolkitNO.
        SpacingOptionCheck.Checked = (_sisApp.GetProfileStr(hrSamplingMethodLocusThresholdSizeEnable, SisHousingToolkitNO) = SisHousingToolkitYES)

    End Sub

    ''' <summary>
    ''' Runs when SpacingPage is committed. It saves the radio choice, the three spacing values and
    ''' the threshold checkbox to the profile, which the next SetUpWizard reads back. It then
    ''' reapplies the same visibility and reloads the boxes from the values just saved, so they show
    ''' what CStr and then CDbl make of them.
    ''' </summary>
    Private Sub StoreSamplingMethod(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles SpacingPage.Commit

        ' Only two methods are stored: the grid pattern when ApplySpacingRadio is checked, and
        ' locus points otherwise.
        Dim samplingmethod As String = SisHousingToolkitSamplingMethodLocusPoints
        If ApplySpacingRadio.Checked = True Then
            samplingmethod = SisHousingToolkitSamplingMethodGridPattern
        End If
        _sisApp.SetProfileStr(SisHousingToolkitSamplingMethodEnable, samplingmethod)
        _sisApp.SetProfileStr(hrSamplingMethodLocusDistance, CStr(RingSpacingBox.Value))
        _sisApp.SetProfileStr(hrSamplingMethodGridSpacing, CStr(GridSpacingBox.Value))
        _sisApp.SetProfileStr(hrSamplingMethodDeclutterDistance, CStr(DeclutterDistanceBox.Value))

        samplingmethod = SisHousingToolkitNO
        If SpacingOptionCheck.Checked Then
            samplingmethod = SisHousingToolkitYES
        End If
        _sisApp.SetProfileStr(hrSamplingMethodLocusThresholdSizeEnable, samplingmethod)

        Dim visible1 As Boolean = False
        If _pointSelectionSource <> DisperseMode.scatterPoints Then visible1 = True
        SpacingRangeLabel.Visible = visible1
        ApplySpacingRadio.Visible = visible1
        KeepSpacingRadio.Visible = visible1
        GridSpacingBox.Visible = visible1
        SpacingStepLabel.Visible = visible1
        SpacingMinimumLabel.Visible = visible1
        SpacingUnitLabelY.Visible = visible1
        SpacingUnitLabelX.Visible = visible1
        DeclutterDistanceBox.Visible = visible1

        Dim str As String = _sisApp.GetProfileStr(hrSamplingMethodLocusDistance, "3")
        If Not String.IsNullOrWhiteSpace(str) Then RingSpacingBox.Value = CDbl(str)

        str = _sisApp.GetProfileStr(hrSamplingMethodGridSpacing, "3")
        If Not String.IsNullOrWhiteSpace(str) Then GridSpacingBox.Value = CDbl(str)

        str = _sisApp.GetProfileStr(hrSamplingMethodDeclutterDistance, "0.4")
        If Not String.IsNullOrWhiteSpace(str) Then DeclutterDistanceBox.Value = CDbl(str)

        SpacingOptionCheck.Checked = (_sisApp.GetProfileStr(hrSamplingMethodLocusThresholdSizeEnable, SisHousingToolkitNO) = SisHousingToolkitYES)

    End Sub

    ''' <summary>
    ''' Runs when FinishPage opens. UseOverlayRadio is enabled only when an earlier dispersed
    ''' overlay exists; if none exists and it was checked, the choice moves to CreateNewRadio so a
    ''' disabled option is not left selected. The X and Y combos are filled from the point overlay,
    ''' and the names last saved under the sample layer and sample feature keys are passed along.
    ''' </summary>
    Private Sub PopulateComboBoxes(ByVal sender As Object, ByVal e As AeroWizard.WizardPageInitEventArgs) Handles FinishPage.Initialize

        _dispersedOverlayIndex = findDispersedOverlay()
        If _dispersedOverlayIndex > -1 Then
            UseOverlayRadio.Enabled = True
            UseOverlayRadio.Checked = True
        Else
            UseOverlayRadio.Enabled = False
            If UseOverlayRadio.Checked Then CreateNewRadio.Checked = True
        End If

        OverlayTools.FillOverlayCombo(_sisApp, XFieldBox, _pointOverlayIndex, _sisApp.GetProfileStr(SisHousingToolkitSampleLayerEnable, String.Empty))
        OverlayTools.FillOverlayCombo(_sisApp, YFieldBox, _pointOverlayIndex, _sisApp.GetProfileStr(SisHousingToolkitSampleFeatureEnable, String.Empty))

    End Sub

    ''' <summary>
    ''' Searches from the last overlay down, so the highest matching index wins. Returns -1 when no
    ''' overlay has type 3 and the SisHousingToolkitDispersedOverlay name.
    ''' </summary>
    Private Function findDispersedOverlay() As Integer
        Dim result As Integer = -1
        Dim overlayCount As Integer = _sisApp.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES)
        For i As Integer = overlayCount - 1 To 0 Step -1
            Dim name As String = _sisApp.GetStr(5, i, Library.Desktop.constMPINFO_TEVES)
            ' Overlays named connectionListOverlay or polygonListOverlay are passed over before
            ' the type and name tests.
            If name <> connectionListOverlay And name <> polygonListOverlay AndAlso
                (_sisApp.GetInt(5, i, "type") = 3 And name = SisHousingToolkitDispersedOverlay) Then
                result = i
                Exit For
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Runs on FinishPage commit. Setting e.Cancel keeps the wizard on this page when the layer
    ''' option lacks an X or Y field, because writing coordinates back needs both. Otherwise it
    ''' picks the target overlay, sets its type and makes it current, runs the dispersal for the
    ''' mode, and restores the overlay that was current before.
    ''' </summary>
    Private Sub FinishWizard(ByVal sender As Object, ByVal e As AeroWizard.WizardPageConfirmEventArgs) Handles FinishPage.Commit
        If UseLayerRadio.Checked AndAlso (XFieldBox.SelectedIndex = -1 Or YFieldBox.SelectedIndex = -1) Then
            Loader.topMostMsgBox("Cannot populate a schema item.  Not enough information provided by user.",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If

        ' The current overlay is saved here so the final SetInt can restore it after the target
        ' overlay has been made current for the work.
        Dim currentActiveOverlayIndex As Integer = _sisApp.GetInt(4, 0, Library.Desktop.constOVSET_CURRENT)

        Dim targetOverlayIndex As Integer = -1
        Dim updateSourceItems As Boolean = False
        ' There are three targets: a new internal overlay, the dispersed overlay found when the
        ' page opened, or the point overlay itself. Only the last one rewrites the source items
        ' instead of creating new points.
        If CreateNewRadio.Checked = True Then
            ' The new overlay is created at the overlay count, the same bound
            ' findDispersedOverlay loops up to, and takes the schema of the target overlay.
            targetOverlayIndex = _sisApp.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES)
            _sisApp.CreateInternalOverlay(SisHousingToolkitDispersedOverlay, targetOverlayIndex)
            _sisApp.SetFlt(5, targetOverlayIndex, "alpha", -0.5)
            ' The schema is read from the point overlay first and then applied to the new overlay,
            ' so these two calls must stay in this order.
            _sisApp.GetOverlaySchema(_pointOverlayIndex, "Title")
            _sisApp.SetOverlaySchema(targetOverlayIndex, "Title")
        ElseIf UseOverlayRadio.Checked = True Then
            targetOverlayIndex = _dispersedOverlayIndex

        Else
            targetOverlayIndex = _pointOverlayIndex
            updateSourceItems = True

        End If
        ' Any failure while setting the target's type or making it current shows a message and
        ' ends the handler before any dispersal.
        Try
            _sisApp.SetInt(5, targetOverlayIndex, "type", 3)
            _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, targetOverlayIndex)
        Catch ex As Exception
            Loader.topMostMsgBox("Unable to disperse all points in overlay", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Return
        End Try

        ' HousingToolkitFilter is used later by ScanOverlay in DisperseLinesPointsForLocii to
        ' choose which items are gathered for each locus.
        _sisApp.CreateClassTreeFilter("HousingToolkitFilter", "Type= ='3'")

        Select Case _pointSelectionSource
            Case DisperseMode.locusPoints
                ' Locus mode: the selected loci are copied to MapLocus, each is processed in turn,
                ' and the list is emptied afterwards.
                _sisApp.CreateListFromSelection(MapLocus)
                DisperseLinesPointsForLocii(MapLocus, updateSourceItems)
                _sisApp.EmptyList(MapLocus)

                If ApplySpacingRadio.Checked Then
                    _sisApp.Redraw(1)
                End If

            Case DisperseMode.scatterPoints
                ' Scatter mode keeps only the selected items from the point overlay's dataset, so
                ' selected items from other datasets stay where they are.
                Dim selectionSource As Integer = _sisApp.GetInt(5, _pointOverlayIndex, Library.Desktop.constMPINFO_DATASET)
                For i As Integer = 0 To _sisApp.GetNumSelEx - 1
                    _sisApp.OpenSel(i)
                    If _sisApp.GetDataset = selectionSource Then
                        _sisApp.AddToList(MapScatterPoints)
                    End If
                Next
                Dim xMin As Double
                Dim yMin As Double
                Dim zMin As Double
                Dim xMax As Double
                Dim yMax As Double
                Dim zMax As Double

                Loader.sisSplitExtent(_sisApp, xMin, yMin, zMin, xMax, yMax, zMax, _sisApp.GetListExtent(MapScatterPoints))

                ' The ring centre is the middle of the gathered items' extent: x from 10 to 30 and
                ' y from 4 to 8 give a centre of (20, 6).
                Dim xCentroid As Double = (xMin + xMax) / 2
                Dim yCentroid As Double = (yMin + yMax) / 2

                DisperseLinesPointsForPoints(MapScatterPoints, updateSourceItems, xCentroid, yCentroid)
                _sisApp.EmptyList(MapScatterPoints)

            Case DisperseMode.allPointsInOverlay

                ' Whole-overlay mode scans the locus overlay with locusFilter into MapLocus; when
                ' the scan returns nothing, no dispersal runs and the list is not emptied.
                _sisApp.CreateClassTreeFilter(locusFilter, locusFilterExpression)
                If _sisApp.ScanOverlay(MapLocus, _locusOverlayIndex, locusFilter, String.Empty) > 0 Then

                    DisperseLinesPointsForLocii(MapLocus, updateSourceItems)
                    _sisApp.EmptyList(MapLocus)
                    If ApplySpacingRadio.Checked Then
                        _sisApp.Redraw(1)
                    End If
                End If

            Case Else
                'A case should always match the select
                'If not then there is an error.

                Loader.topMostMsgBox("Unknown Process" & vbNewLine &
                                "This indicates a logic flaw in the code." & vbNewLine &
                                "The designer of the code should be alerted.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return

        End Select

        ' Every mode except the unknown-mode return reaches this line, which restores the overlay
        ' that was current at the start.
        _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, currentActiveOverlayIndex)

    End Sub

    ''' <summary>
    ''' Processes each item of sisList as a locus. It opens the item, reads its origin, builds a
    ''' locus from it, gathers matching items of the point overlay into MapScatterPoints and spreads
    ''' them in rings or on a grid. A top-most progress form is updated through
    ''' Application.DoEvents, which also lets clicks on its cancel button be seen. An empty list
    ''' runs no passes and just closes the progress form.
    ''' </summary>
    Private Sub DisperseLinesPointsForLocii(ByVal sisList As String, ByVal updateSourceItems As Boolean)

        Dim progress As FormProgress
        Dim itemId As Integer
        Dim numSel As Integer = _sisApp.GetListSize(sisList)
        progress = New FormProgress()
        progress.GetProgressBar.Value = 1
        progress.TopMost = True
        progress.StartPosition = FormStartPosition.CenterParent
        progress.Show()

        For itemId = 0 To numSel - 1
            progress.GetStatusTextBox.Text = String.Format("Processing locus item {0} of {1}", itemId + 1, numSel)
            Application.DoEvents()
            ' On cancel, answering Yes stops the whole run; any other answer clears the flag and
            ' carries on with this item.
            If progress.CancelClicked Then
                If Loader.topMostMsgBox(helper.PROCESSCANCELLEDPLEASEREPORTTHIS & vbNewLine & vbNewLine &
                                   helper.WOULDYOULIKETOCONTINUEANYWEWILLSTILLTRYTOPLACEADDRESSES,
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes Then
                    progress.Close()
                    Exit Sub
                End If
                progress.CancelClicked = False
            End If

            _sisApp.OpenList(sisList, itemId)

            Dim originX As Double = 0
            Dim originY As Double = 0

            ' The origin comes from the locusOriginX and locusOriginY fields when they can be
            ' read, and otherwise from the item's X and Y; each coordinate falls back on its own.
            Try
                originX = _sisApp.GetFlt(0, 0, locusOriginX)
            Catch
                originX = _sisApp.GetFlt(0, 0, "X")
            End Try

            Try
                originY = _sisApp.GetFlt(0, 0, locusOriginY)
            Catch
                originY = _sisApp.GetFlt(0, 0, "Y")
            End Try

            ' The locus built here is the spatial argument of the scan below, which uses it
            ' together with HousingToolkitFilter to gather point-overlay items into
            ' MapScatterPoints.
            _sisApp.CreateLocusFromItem("HousingToolkitLocus", 2, 2)

            If _sisApp.ScanOverlay(MapScatterPoints, _pointOverlayIndex, "HousingToolkitFilter", "HousingToolkitLocus") > 0 Then

                If KeepSpacingRadio.Checked Then
                    DisperseLinesPointsForPoints(MapScatterPoints, updateSourceItems, originX, originY)
                Else
                    Dim gridResult As Integer = DisperseOnGrid(MapScatterPoints, updateSourceItems, originX, originY)

                    ' DisperseOnGrid returns -1 when the boundary leaves no room and -2 when too
                    ' few grid points fit or building the grid fails. With several loci the user
                    ' can choose to go on. With one locus the OK box returns OK, which is not Yes,
                    ' so the loop ends.
                    If gridResult <> 0 Then
                        Dim errmsg As String = Nothing
                        If gridResult = -1 Then
                            errmsg = "Not enough space to disperse locus points"
                        End If
                        If gridResult = -2 Then
                            errmsg = "Not enough grid points within boundary"
                        End If
                        Dim returnValue As DialogResult = DialogResult.None
                        If numSel > 1 Then
                            returnValue = CType(Loader.topMostMsgBox(errmsg & ". Do you wish to continue the operation", MessageBoxButtons.YesNo, MessageBoxIcon.Question), DialogResult)
                        Else
                            returnValue = CType(Loader.topMostMsgBox(errmsg & ".", MessageBoxButtons.OK, MessageBoxIcon.Exclamation), DialogResult)
                        End If
                        If returnValue <> DialogResult.Yes Then
                            Exit For
                        End If
                    End If
                End If
                _sisApp.EmptyList(MapScatterPoints)

            End If

            ' Percent done after this item: with 3 loci the bar goes to 33, 67 and 100. The value
            ' is only ever raised and never set above 100.
            Dim intCurrent As Integer = CInt((itemId + 1) / numSel * 100)

            If intCurrent > progress.GetProgressBar.Value And intCurrent <= 100 Then
                progress.GetProgressBar.Value = intCurrent
                Application.DoEvents()
            End If

        Next
        progress.Close()
    End Sub

    ''' <summary>
    ''' Places the items of sisList on concentric rings around the origin, filling each ring before
    ''' starting the next. cntr walks the source list in order across all rings, so the first items
    ''' in the list land on the innermost ring.
    ''' </summary>
    Private Sub DisperseLinesPointsForPoints(ByVal sisList As String, ByVal updateSourceItems As Boolean, ByVal originX As Double, ByVal originY As Double)

        Const labelType As String = "Map Label Point"

        Dim ringSpacing As Double = Double.Parse(RingSpacingBox.Value)

        Dim numSel As Integer = _sisApp.GetListSize(sisList)

        Dim ring As Integer = 1
        Dim cntr As Integer = 0

        ' RingSpacingBox has a minimum of 1 and no decimal places, so each ring holds at least
        ' one item and numSel falls on every pass until the loop ends.
        Do While numSel > 0
            Dim angle As Double = 0

            Dim radius As Double = ringSpacing * ring
            ' Ring n has radius ringSpacing * n and holds CInt((CInt(ringSpacing) * n) ^ 1.5)
            ' items. With a spacing of 3 the rings hold 5, 15 and 27 items at radii 3, 6 and 9, so
            ' 12 items fill the first ring and put 7 on the second.
            Dim j As Integer = CInt(Math.Pow(CInt(ringSpacing) * ring, 1.5))
            ring += 1

            ' Worked case with a spacing of 3 and 6 items: ring 1 takes 5 and leaves 1, and ring 2
            ' takes that last item. Because a ring holding a single item uses the origin, that
            ' item goes to the centre and not onto radius 6.
            Dim setNumberOfItemsToDisperseTo As Integer = IIf(numSel > j, j, numSel)
            numSel = numSel - setNumberOfItemsToDisperseTo

            ' Items on a ring are evenly spaced, starting at angle 0 in the positive X direction,
            ' so 5 items sit 72 degrees apart.
            Dim angleStep As Double = 2 * Math.PI / setNumberOfItemsToDisperseTo
            For i As Integer = 0 To setNumberOfItemsToDisperseTo - 1
                Try
                    Dim x2 As Double
                    Dim y2 As Double
                    If setNumberOfItemsToDisperseTo = 1 And i = 0 Then
                        x2 = originX
                        y2 = originY
                    Else
                        x2 = originX + radius * Math.Cos(angle)
                        y2 = originY + radius * Math.Sin(angle)

                    End If
                    ' With updateSourceItems the source item is moved by writing the new coordinates
                    ' into the fields chosen in XFieldBox and YFieldBox. Otherwise a new label
                    ' point is created and the source item's fields are copied onto it.
                    If updateSourceItems = True Then
                        _sisApp.OpenList(sisList, cntr)
                        SetFieldValue(CStr(XFieldBox.SelectedItem), x2)
                        SetFieldValue(CStr(YFieldBox.SelectedItem), y2)
                        _sisApp.UpdateItem()
                    Else
                        ' The new point becomes current and is put in dispersedPoints so
                        ' CopyItemFields can open it at index 0; the list is then emptied so the
                        ' next point is again at index 0.
                        _sisApp.CreatePoint(x2, y2, 0.0, labelType, 0.0, 1.0)
                        _sisApp.AddToList(dispersedPoints)
                        CopyItemFields(sisList, cntr, dispersedPoints, 0)

                        _sisApp.EmptyList(dispersedPoints)
                    End If
                    angle += angleStep
                    cntr += 1

                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Copies each field named in the source item's Fields string onto the target item. The last
    ''' character of each name selects the typed getter and setter. The source is reopened before
    ''' each read because opening the target makes the target current. Names with an unrecognised
    ''' type character are reported and skipped, and an empty Fields string copies nothing and skips
    ''' UpdateItem.
    ''' </summary>
    Private Sub CopyItemFields(ByVal sourceList As String, ByVal sourceIndex As Integer, ByVal targetList As String, ByVal targetIndex As Integer)

        _sisApp.OpenList(sourceList, sourceIndex)

        Dim fields As String = _sisApp.GetStr(0, 0, "Fields")
        If fields <> String.Empty Then
            ' Splitting on single spaces can give empty chunks where spaces repeat; these chunks
            ' are skipped.
            For Each chunk As String In fields.Split(" "c)
                If chunk <> String.Empty Then
                    Dim type As String = chunk.Last 'Get the last character in the string to use as a reference to the datatype
                    _sisApp.OpenList(sourceList, sourceIndex)

                    Select Case type
                        Case Library.UserData.FIELD_TYPE_STRING
                            'String
                            Dim value As String = _sisApp.GetStr(0, 0, chunk)
                            _sisApp.OpenList(targetList, targetIndex)
                            _sisApp.SetStr(0, 0, chunk, value)
                            Continue For
                        Case Library.UserData.FIELD_TYPE_INTEGER
                            'Int32
                            Dim value As Integer = _sisApp.GetInt(0, 0, chunk)
                            _sisApp.OpenList(targetList, targetIndex)
                            _sisApp.SetInt(0, 0, chunk, value)
                            Continue For
                        Case Library.UserData.FIELD_TYPE_FLOAT
                            'Double
                            Dim value As Double = _sisApp.GetFlt(0, 0, chunk)
                            _sisApp.OpenList(targetList, targetIndex)
                            _sisApp.SetFlt(0, 0, chunk, value)
                            Continue For
                        Case Library.UserData.FIELD_TYPE_OBJECT
                            'properties
                            Dim value As Object = _sisApp.GetProperty(0, 0, chunk)
                            _sisApp.OpenList(targetList, targetIndex)
                            _sisApp.SetProperty(0, 0, chunk, value)
                            Continue For
                        Case Else
                            MsgBox("Field : " & type, MsgBoxStyle.Critical, My.Application.Info.Title)

                    End Select
                End If
            Next

            ' UpdateItem applies to the item opened last, which is the target after any copied
            ' field.
            _sisApp.UpdateItem()
        End If
    End Sub

    ''' <summary>
    ''' Writes value into the named field of the item that is currently open, so the caller must
    ''' open the item first. The last character of the name picks the setter: a string field gets
    ''' CStr(value), an integer field gets CInt(value), which rounds half to even (12.5 becomes 12),
    ''' and a float field gets the value unchanged. An empty field name makes Substring throw.
    ''' </summary>
    Private Sub SetFieldValue(ByVal field As String, ByVal value As Double)
        Dim type As String = field.Substring(field.Length - 1, 1)
        Select Case type
            Case Library.UserData.FIELD_TYPE_STRING
                _sisApp.SetStr(0, 0, field, CStr(value))
            Case Library.UserData.FIELD_TYPE_INTEGER
                _sisApp.SetInt(0, 0, field, CInt(value))
            Case Library.UserData.FIELD_TYPE_FLOAT
                _sisApp.SetFlt(0, 0, field, value)
            Case Library.UserData.FIELD_TYPE_OBJECT
                _sisApp.SetProperty(0, 0, field, value)
            Case Else
                MsgBox("Field : " & field, MsgBoxStyle.Critical, My.Application.Info.Title)

        End Select
    End Sub

    ''' <summary>
    ''' One candidate grid position: distance from the locus origin orders the candidates, and
    ''' contained records whether the point passed the boundary scan.
    ''' </summary>
    Public Structure gridPoint
        Public x As Double
        Public y As Double
        Public distance As Double
        Public contained As Boolean

    End Structure

    ''' <summary>
    ''' Places the items of sisList on grid points near the origin, using points inside the boundary
    ''' locus first. It returns 0 on success, -1 when the boundary check fails or throws, and -2
    ''' when too few grid points are made without the threshold option or when building the grid
    ''' fails. A single item goes straight to the origin and an empty list does nothing; every
    ''' return first sets locusOverlayList back to -1.
    ''' </summary>
    Private Function DisperseOnGrid(ByVal sisList As String, ByVal updateSourceItems As Boolean, ByVal originX As Double, ByVal originY As Double) As Integer
        Const labelType As String = "Map Label Point"

        Dim xMin As Double
        Dim yMin As Double
        Dim zMin As Double
        Dim xMax As Double
        Dim yMax As Double
        Dim zMax As Double

        ' GridSpacingBox gives the starting spacing, and DeclutterDistanceBox gives the grain
        ' passed to pointsInArea.
        Dim gridSpacing As Double = Double.Parse(GridSpacingBox.Value)
        Dim grainMaximum As Double = Double.Parse(DeclutterDistanceBox.Value)

        Dim gridOverlayIndex As Integer = -1

        Dim numSel As Integer = _sisApp.GetListSize(sisList)

        Dim pass As Boolean = True

        Dim currentActiveOverlayIndex As Integer = _sisApp.GetInt(4, 0, Library.Desktop.constOVSET_CURRENT)

        Dim insidePoints As New List(Of gridPoint)
        Dim outsidePoints As New List(Of gridPoint)

        If numSel > 1 Then

            Try
                _sisApp.SetInt(4, 0, locusOverlayList, 0)

                ' The current item is put in a temporary list only to read its extent, which
                ' bounds the grid; the list is emptied right after the boundary check.
                _sisApp.AddToList("HousingToolkitExtent")

                Loader.sisSplitExtent(_sisApp, xMin, yMin, zMin, xMax, yMax, zMax, _sisApp.GetListExtent("HousingToolkitExtent"))

                ' On success pointsInArea also builds boundaryLocus, which ScanList uses below to
                ' split the grid points into inside and outside.
                pass = pointsInArea(boundaryLocus, grainMaximum, 7, 2)
                _sisApp.EmptyList("HousingToolkitExtent")

                If Not pass Then
                    _sisApp.SetInt(4, 0, locusOverlayList, -1)

                    Return -1
                End If
            Catch ex As Exception
                Loader.topMostMsgBox("Unable to filter data accurately" & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)

                _sisApp.SetInt(4, 0, locusOverlayList, -1)

                Return -1
            End Try

            Dim spacingScale As Double = 1
            Dim lastSpacingScale As Double = 1
            Dim keepGoing As Boolean = True

            Dim gridColumns As Integer
            Dim gridRows As Integer

            Do While keepGoing

                insidePoints.Clear()
                outsidePoints.Clear()

                ' gridSpacing keeps the value from the previous pass, so each pass scales it by
                ' the product of every spacingScale so far. Take a spacing of 3 and 20 items with 5
                ' grid points inside on the first pass: spacingScale becomes sqrt(5/20) = 0.5 and the
                ' next spacing is 1.5. If 15 are then inside, spacingScale becomes 0.5 * sqrt(15/20)
                ' ≈ 0.433 and the spacing drops to about 0.65.
                gridSpacing *= spacingScale
                ' Worked sizing: a 12 by 9 extent at a spacing of 3 gives 4 columns and 3 rows.
                ' For 20 items the loop grows this to 5 by 4, and the odd column count is then
                ' raised to 6.
                gridColumns = CInt((xMax - xMin) / gridSpacing)

                gridRows = CInt((yMax - yMin) / gridSpacing)

                'Compare grid point values with number of items
                Do While (gridColumns * gridRows) < numSel
                    gridColumns += 1
                    gridRows += 1
                Loop

                If (gridColumns Mod 2) <> 0 Then gridColumns += 1
                If (gridRows Mod 2) <> 0 Then gridRows += 1

                ' The offsets align the grid with the origin so grid lines fall on originX plus
                ' whole multiples of the spacing. With originX 10, xMin 5 and a spacing of 3,
                ' Int(-5/3) is -2, deltaX is 1 and px is 4, which is 10 - 2·3. Because Int rounds
                ' down, px never exceeds xMin.
                Dim deltaX As Double = (xMin - originX) - Int((xMin - originX) / gridSpacing) * gridSpacing
                Dim deltaY As Double = (yMin - originY) - Int((yMin - originY) / gridSpacing) * gridSpacing

                Dim px As Double = xMin - deltaX
                Dim py As Double = yMin - deltaY

                Try
                    ' The temporary grid overlay is created at the overlay count and made current
                    ' so CreatePoint puts the grid points there. Finally removes it and restores
                    ' the previous current overlay, including after the Return below.
                    gridOverlayIndex = _sisApp.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES)

                    _sisApp.CreateInternalOverlay(pointsCaptureOverlay, gridOverlayIndex)

                    _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, gridOverlayIndex)

                    Dim xOnNextLine As Double = px
                    Dim yPointOnNextLine As Double = py

                    Dim k As Integer = 0
                    ' Points are laid column by column from (px, py) in steps of gridSpacing while
                    ' the running x and y values stay below xMax and yMax, so the grid covers the
                    ' extent plus the alignment offset.
                    Do While xOnNextLine < xMax
                        Dim l As Integer = 0
                        Do While yPointOnNextLine < yMax
                            _sisApp.CreatePoint(px + k * gridSpacing, py + l * gridSpacing, 0.0, String.Empty, 0.0, 1.0)
                            l += 1
                            yPointOnNextLine += gridSpacing
                        Loop
                        k += 1
                        yPointOnNextLine = py
                        xOnNextLine += gridSpacing
                    Loop

                    _sisApp.CreateListFromOverlay(gridOverlayIndex, pointsCaptureList)

                    ' Without the threshold option, fewer grid points than items ends the method
                    ' with -2; with it, the loop below shrinks the spacing instead.
                    If _sisApp.GetListSize(pointsCaptureList) < numSel AndAlso Not SpacingOptionCheck.Checked Then
                        _sisApp.SetInt(4, 0, locusOverlayList, -1)
                        Return -2
                    End If

                    ' ScanList collects the grid points that pass the boundaryLocus test into
                    ' revisedPointList; the combined sortedPointList is then read as the outside
                    ' points and recorded with contained False.
                    _sisApp.ScanList(revisedPointList, pointsCaptureList, String.Empty, boundaryLocus)

                    _sisApp.CombineLists(sortedPointList, pointsCaptureList, revisedPointList, 4)

                    For h As Integer = 0 To _sisApp.GetListSize(revisedPointList) - 1

                        Dim dispersedPoint As New gridPoint

                        _sisApp.OpenList(revisedPointList, h)

                        dispersedPoint.x = _sisApp.GetFlt(0, 0, "X")
                        dispersedPoint.y = _sisApp.GetFlt(0, 0, "Y")
                        dispersedPoint.distance = Distance(originX, originY, dispersedPoint.x, dispersedPoint.y)
                        dispersedPoint.contained = True
                        insidePoints.Add(dispersedPoint)

                    Next

                    For h As Integer = 0 To _sisApp.GetListSize(sortedPointList) - 1

                        Dim dispersedPoint As New gridPoint

                        _sisApp.OpenList(sortedPointList, h)

                        dispersedPoint.x = _sisApp.GetFlt(0, 0, "X")
                        dispersedPoint.y = _sisApp.GetFlt(0, 0, "Y")
                        dispersedPoint.distance = Distance(originX, originY, dispersedPoint.x, dispersedPoint.y)
                        dispersedPoint.contained = False
                        outsidePoints.Add(dispersedPoint)

                    Next

                    _sisApp.EmptyList(pointsCaptureList)

                    ' A failure while emptying these two lists is ignored; ScanList and
                    ' CombineLists fill both again on the next pass.
                    Try

                        _sisApp.EmptyList(sortedPointList)
                        _sisApp.EmptyList(revisedPointList)

                    Catch

                    End Try

                Catch ex As Exception
                    Loader.topMostMsgBox("Issue arose while dispersing locus points." & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    pass = False
                Finally
                    If gridOverlayIndex <> -1 Then
                        _sisApp.RemoveOverlay(gridOverlayIndex)
                    End If

                    If currentActiveOverlayIndex <> -1 Then
                        _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, currentActiveOverlayIndex)
                    End If

                End Try

                If Not pass Then
                    _sisApp.SetInt(4, 0, locusOverlayList, -1)
                    Return -2
                End If

                ' With the threshold option the grid is rebuilt until enough points fall inside.
                ' Without it one pass is used, and placement moves on to outside points once the
                ' inside ones run out.
                If SpacingOptionCheck.Checked Then

                    If insidePoints.Count >= numSel Then
                        keepGoing = False
                    Else

                        Dim difference As Double = 0.0

                        ' With no inside points there is no ratio to scale by, so the spacing
                        ' shrinks by a fixed 10 percent: on the first pass a spacing of 3 becomes
                        ' 2.7.
                        If insidePoints.Count = 0 Then

                            spacingScale *= 0.9

                            lastSpacingScale = spacingScale

                        Else

                            difference = Math.Sqrt(insidePoints.Count / numSel)

                            spacingScale *= difference

                            ' If the scale barely changed since the last pass, the ratio is close
                            ' to 1, so an extra 10 percent cut keeps the spacing falling and the
                            ' loop moving.
                            If Math.Abs(lastSpacingScale - spacingScale) < 0.00001 Then
                                spacingScale *= 0.9
                            End If

                            lastSpacingScale = spacingScale

                        End If

                    End If

                Else
                    keepGoing = False

                End If
            Loop
            ' Sorting by distance makes the placement loop use the grid points nearest the origin
            ' first.
            insidePoints.Sort(AddressOf sortGridPoints)
            outsidePoints.Sort(AddressOf sortGridPoints)

        End If

        Dim count As Integer = 0
        Dim insideUsed As Integer = 0
        Dim outsideUsed As Integer = 0
        ' count walks sisList in order, so the first item gets the nearest inside point; once
        ' insidePoints is used up, items take outside points in order of distance.
        For m As Integer = 0 To numSel - 1

            Dim x2 As Double
            Dim y2 As Double

            If numSel = 1 Then
                x2 = originX
                y2 = originY
            Else
                If insideUsed >= insidePoints.Count Then
                    x2 = outsidePoints.Item(outsideUsed).x
                    y2 = outsidePoints.Item(outsideUsed).y

                    outsideUsed += 1

                Else
                    x2 = insidePoints.Item(insideUsed).x
                    y2 = insidePoints.Item(insideUsed).y

                    insideUsed += 1

                End If
            End If

            If updateSourceItems = True Then

                _sisApp.OpenList(sisList, count)
                SetFieldValue(CStr(XFieldBox.SelectedItem), x2)
                SetFieldValue(CStr(YFieldBox.SelectedItem), y2)
                _sisApp.UpdateItem()
            Else

                _sisApp.CreatePoint(x2, y2, 0.0, labelType, 0.0, 1.0)
                _sisApp.AddToList(dispersedPoints)
                CopyItemFields(sisList, count, dispersedPoints, 0)

                _sisApp.EmptyList(dispersedPoints)

            End If

            count += 1

        Next
        _sisApp.SetInt(4, 0, locusOverlayList, -1)

        Return 0

    End Function

    ''' <summary>
    ''' Plain Euclidean distance; swapping the two points gives the same result. DisperseOnGrid uses
    ''' it only to order grid points.
    ''' </summary>
    Private Function Distance(ByVal x2 As Double, ByVal y2 As Double, ByVal x1 As Double, ByVal y1 As Double) As Double

        Dim xD As Double = x2 - x1
        Dim yD As Double = y2 - y1
        Return Math.Sqrt(xD * xD + yD * yD)

    End Function

    ''' <summary>
    ''' Comparison for List.Sort that gives ascending distance; points at equal distance can come
    ''' out in any order because List.Sort is not stable.
    ''' </summary>
    Public Function sortGridPoints(ByVal a As gridPoint, ByVal b As gridPoint) As Integer

        Return a.distance.CompareTo(b.distance)

    End Function

    ''' <summary>
    ''' Builds the locus named by locus and returns False when the boundary leaves no room for the
    ''' grain. The temporary overlay made here is removed on every path.
    ''' </summary>
    Private Function pointsInArea(ByVal locus As String, ByVal grain As Double, ByVal geomTest As Integer, ByVal geomMode As Integer) As Boolean

        Dim returnValue As Boolean = True

        ' A grain below 0.01 either way needs no clearance test: the locus is just built, and
        ' False is returned only if that throws.
        If Math.Abs(grain) < 0.01 Then

            Try
                _sisApp.CreateLocusFromItem(locus, geomTest, geomMode)

            Catch
                returnValue = False

            End Try
            Return returnValue
        End If

        ' The current overlay is saved, then a temporary overlay is created at the overlay count
        ' and made current so the copies and buffers made below land in it.
        Dim currentActiveOverlayIndex As Integer = _sisApp.GetInt(4, 0, Library.Desktop.constOVSET_CURRENT)

        Dim captureThresholdLayerIndex As Integer = _sisApp.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES)

        _sisApp.CreateInternalOverlay(captureThresholdLayer, captureThresholdLayerIndex)
        _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, captureThresholdLayerIndex)

        ' The current item goes into both HousingToolkitCapture and HousingToolkitThreshold;
        ' Threshold feeds the scaled copy and the buffer, while Capture is combined with the
        ' buffer before CreateBoolean.
        _sisApp.AddToList("HousingToolkitCapture")

        _sisApp.AddToList("HousingToolkitThreshold")

        Try
            ' lm is read once before the geometry steps and once after them; the boundary passes
            ' only when the second reading is smaller.
            Dim locusThreshold As Double = _sisApp.GetFlt(0, 0, "lm")
            _sisApp.CopyListItems("HousingToolkitThreshold")
            _sisApp.OpenList("HousingToolkitThreshold", 0)
            _sisApp.DeselectAll()
            _sisApp.SelectItem()
            _sisApp.DoCommand("gggeo_scale(0,0,0.99999,0.99999)")
            _sisApp.CreateListFromSelection(bufferList)

            ' The second buffer argument is a tenth of the grain once the grain exceeds 1, and 0.1
            ' otherwise: a grain of 4 gives 0.4, and the default grain of 0.4 gives 0.1.
            Dim bufferThreshold As Double = 0.1
            If grain > 1 Then
                bufferThreshold = grain / 10
            End If

            _sisApp.CreateBufferFromItems(bufferList, grain, bufferThreshold)
            _sisApp.AddToList(processList)
            _sisApp.CombineLists(processList, "HousingToolkitCapture", processList, 2)

            _sisApp.CreateBoolean(processList, 4)

            _sisApp.EmptyList(bufferList)
            _sisApp.EmptyList(processList)
            _sisApp.EmptyList("HousingToolkitThreshold")

            ' locusThresholdAfter starts equal to the earlier value, so if the second read fails the
            ' comparison below fails too.
            Dim locusThresholdAfter As Double = locusThreshold

            Try
                locusThresholdAfter = _sisApp.GetFlt(0, 0, "lm")

            Catch
                returnValue = False

            End Try

            If locusThresholdAfter < locusThreshold Then

                _sisApp.CreateLocusFromItem(locus, geomTest, geomMode)
            Else
                returnValue = False
            End If

        Catch ex As Exception
            returnValue = False
            Loader.topMostMsgBox("Disconnectivity setting function  error. " & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If currentActiveOverlayIndex <> -1 Then
                _sisApp.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, currentActiveOverlayIndex)
            End If
            ' The Capture list is opened and emptied even when the work failed, so it does not
            ' carry items into the next call.
            _sisApp.RemoveOverlay(captureThresholdLayerIndex)

            _sisApp.OpenList("HousingToolkitCapture", 0)
            _sisApp.EmptyList("HousingToolkitCapture")
        End Try

        Return returnValue

    End Function

End Class
