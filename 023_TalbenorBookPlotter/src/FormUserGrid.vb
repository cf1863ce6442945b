' Builds a book of map pages on the desktop, either as a plain grid of equal rectangles or as
' print-template-sized page shapes placed at a chosen scale. The pages cover the display extent,
' the extent of the selected items, or one page per selected item. Loading the form restores
' stored profile values, and setting the combo boxes raises their handlers in order. The template
' handler measures the page frame in FeatureExtents, and XYcalculation turns frame, scale and
' overlap into page counts, overlap and offsets held in shared fields. OK then either draws the
' grid or places pages from those fields, and NumberPages numbers the pages row by row.
Imports Talbenor.SIS.GisLink.Library

Public Class FormUserGrid

    ''' <summary>
    ''' Comes from the constructor and is disposed when the form closes; PostPrintHandler later
    ''' replaces it with a newly taken-over desktop.
    ''' </summary>
    Private m_desktop As Desktop
    Private app As SisApplication
    ''' <summary>
    ''' Set once in the constructor from the selection count, so later selection changes are not
    ''' seen. It decides whether modes 1 and 2 are offered and whether the named selection list is
    ''' created and later cleared.
    ''' </summary>
    Private itemSelected As Boolean = False
    ''' <summary>
    ''' Last positive scale accepted from ScaleComboBox; multiplies the template frame size into the
    ''' ground size of one page.
    ''' </summary>
    Private scaleNos As Integer
    Private userMapId As Integer
    Private pointLengthX As Integer
    Private pointLengthY As Integer
    Private pointWidthX As Integer
    Private pointWidthY As Integer
    Private gridSizeX As Integer
    Private gridSizeY As Integer
    Private fieldCode As Integer
    Private reproductionId As Integer
    ''' <summary>
    ''' Overlap percentage from OverlapComboBox, or 0 when the non-numeric entry is chosen; feeds
    ''' coefC in XYcalculation.
    ''' </summary>
    Private adjOverlap As Integer = 0
    ''' <summary>
    ''' Ground width of the band shared by neighbouring pages, solved from adjOverlap in
    ''' XYcalculation and subtracted per column and row during placement.
    ''' </summary>
    Private userOverlap As Double
    ''' <summary>
    ''' Ground size of one page (photoWidth × scaleNos); recomputed by every handler that changes
    ''' frame, scale or overlap.
    ''' </summary>
    Private areaMapX As Double
    Private areaMapY As Double
    ''' <summary>
    ''' Frame size of the measured template item, set only by FeatureExtents; stays 0 until a
    ''' template has been measured, which makes areaMapX 0 and the page counts undefined.
    ''' </summary>
    Private photoWidth As Double
    Private photoHeight As Double
    ''' <summary>
    ''' Written by FeatureExtents (display extent), by XYcalculation (corners of the covered extent)
    ''' and by the page layout (raw coverExtent), so their meaning depends on which ran last.
    ''' </summary>
    Private minX As Double
    Private minY As Double
    Private maxX As Double
    Private maxY As Double
    Private extentZ As Double
    ''' <summary>
    ''' Fractional page counts across and down; placement and the summary use their ceilings.
    ''' </summary>
    Private MapsNumX As Double
    Private MapsNumY As Double
    ''' <summary>
    ''' Extra step subtracted per column or row when overlap is off, spreading the leftover page
    ''' area across the gaps; 0 otherwise.
    ''' </summary>
    Private xOffset As Double
    Private yOffset As Double
    Private maxDimStr As String
    Private minDimStr As String
    Private maxDim As String
    Private field1 As String
    Private field2 As String
    ''' <summary>
    ''' Extent string last covered by XYcalculation; the layout splits it again to centre the placed
    ''' block.
    ''' </summary>
    Private coverExtent As String
    Private overlapOff As Boolean = False

    Public Sub New(ByVal sisApp As SisApplication,
                   ByVal sisDesktop As Desktop)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        app = sisApp
        m_desktop = sisDesktop
        ' Saves the current view under a name so XYcalculation can recall it after working in a
        ' scratch overlay.
        DesktopCalls.DefineNolView(m_desktop, ResourceStrings.GetString(-268134969))
        ' A snapshot taken once; the combo lists and list handling below depend on it.
        itemSelected = m_desktop.GetNumSel() > 0

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub FormClosing_Desktop(ByVal sender As System.Object,
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If itemSelected Then
            ' The named list exists only if FormLoad created it from a selection, so it is cleared
            ' only in that case.
            DesktopCalls.ClearList(m_desktop, ResourceStrings.GetString(-268135914))
        End If
        ' After this the desktop object is gone; PostPrintHandler takes over a new one instead of
        ' using it.
        Me.m_desktop.Dispose()
    End Sub

    'Control on what should be displayed when the form is opened.
    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If itemSelected Then
            ' The selection is copied to a named list first because the template handler raised
            ' below runs FeatureExtents, which deselects everything.
            Me.m_desktop.CreateListFromSelection(ResourceStrings.GetString(-268135914))
        End If

        ' Axes type 1 gets a different caption for the cell size group.
        If DesktopCalls.GetAxesType(m_desktop) = 1 Then
            Me.CellSizeGroupBox.Text = ResourceStrings.GetString(-268135877)
        End If

        ' Restores the last saved grid entries; the empty default leaves a box blank when nothing
        ' was stored.
        Me.ColumnCountBox.Text = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268135720), String.Empty)
        Me.RowCountBox.Text = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268135690), String.Empty)
        Me.CellHeightBox.Text = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268135774), String.Empty)
        Me.CellWidthBox.Text = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268136101), String.Empty)

        'Populates and sets both comboboxes to text stored in project properties.
        DesktopExtensions.FillComboBoxFromCatalog(m_desktop, TemplateComboBox)
        Dim activeTemplate As String = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268127565), String.Empty)
        If Not activeTemplate = String.Empty Then
            ' Setting Text raises SelectedIndexChanged, which places and measures the template.
            ' This runs before the scale is set, so the scale handler already has the page size
            ' when it computes areaMapX. Without a stored template, photoWidth stays 0 until the
            ' user picks one.
            If DesktopExtensions.ComboBoxContains(TemplateComboBox, activeTemplate) Then
                TemplateComboBox.Text = activeTemplate
                BookPlotter.gvars.printTemplate = activeTemplate
            End If
        End If

        'Populates and sets both comboboxes to text stored in project properties.
        DesktopExtensions.FillComboBoxWithInts(ScaleComboBox, BookPlotter.gvars.scaleValues)
        ' A stored scale wins; otherwise the desktop's own value is read and floored, so 2500.7
        ' shows as "2500".
        Dim activeScale As String = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268127915), String.Empty)
        If Not activeScale = String.Empty Then
            ' Setting Text raises TextChanged, so SelectedScale stores the scale and recomputes
            ' the summary.
            ScaleComboBox.Text = activeScale
            BookPlotter.gvars.printScale = activeScale
        Else
            Dim textScale As Double = DesktopCalls.ReadDouble(m_desktop, 4, 0, ResourceStrings.GetString(-268136077))
            ScaleComboBox.Text = Math.Floor(textScale).ToString
            BookPlotter.gvars.printScale = ScaleComboBox.Text
        End If
        ' Also assigned here because setting Text to the value it already has raises no
        ' TextChanged, so SelectedScale may not have run.
        scaleNos = CInt(ScaleComboBox.Text)

        DesktopExtensions.FillComboBoxWithInts(OverlapComboBox, BookPlotter.gvars.overlapValues)
        ' The numeric overlap entries are followed by one non-numeric entry, which SelectedOverlap
        ' treats as overlap off.
        OverlapComboBox.Items.Add(ResourceStrings.GetString(-268136168))
        ' When no profile value exists, a default from the resource strings is used; it is applied
        ' only if the list contains it.
        Dim activeOverlap As String = DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268127873), ResourceStrings.GetString(-268130905))
        If Not activeOverlap = String.Empty Then
            If DesktopExtensions.ComboBoxContains(OverlapComboBox, activeOverlap) Then
                OverlapComboBox.Text = activeOverlap
                BookPlotter.gvars.printOverlap = activeOverlap
            End If
        End If

        ' Entry 0 is always offered; entries 1 and 2 exist only with a selection, so SelectedIndex
        ' 1 or 2 implies itemSelected.
        ModeComboBox.Items.Add(ResourceStrings.GetString(-268136169))
        If itemSelected Then
            ModeComboBox.Items.Add(ResourceStrings.GetString(-268135990))
            ModeComboBox.Items.Add(ResourceStrings.GetString(-268135959))
            ' Opening the first list item makes GetDataset refer to that item's dataset.
            m_desktop.OpenList(ResourceStrings.GetString(-268135914), 0)
            ' The overlay id found for that dataset decides which entries PopulateSortedCombo
            ' lists.
            Dim imageFeaturesId As Integer = m_desktop.FindDatasetOverlay(m_desktop.GetDataset(), -1, -1)
            DesktopCalls.PopulateSortedCombo(m_desktop, OverlayComboBox, imageFeaturesId)
            ' DatasetComboBox gets the same entries as OverlayComboBox.
            For Each itmInList As String In OverlayComboBox.Items
                DatasetComboBox.Items.Add(itmInList)
            Next
        End If

        ' Setting SelectedIndex raises SelectedMode, which runs XYcalculation; it comes after
        ' template and scale so the page size is already known.
        If itemSelected Then
            ModeComboBox.SelectedIndex = 1
        Else
            ModeComboBox.SelectedIndex = 0
        End If

        ' The stored choice is upper-cased before comparison; SetWidthAndLength then writes the
        ' choice back to the profile.
        Me.SetWidthAndLength(DesktopCalls.GetProfileString(m_desktop, ResourceStrings.GetString(-268135951), ResourceStrings.GetString(-268136023)).ToUpper = ResourceStrings.GetString(-268136025))

    End Sub

    ''' <summary>
    ''' Setting GridRadioButton.Checked raises CheckedChanged, which calls back here with the same
    ''' value; the second pass sets Checked to what it already is, so the events stop there.
    ''' </summary>
    Private Sub SetWidthAndLength(ByVal useWholeSheet As Boolean)

        If useWholeSheet Then

            Me.GridRadioButton.Checked = True
            GridSettingsPanel.Enabled = True
            ScaleSettingsPanel.Enabled = False
            SummaryLabel.Visible = False

            ' The choice is saved to the profile so the next opening of the form restores it.
            DesktopCalls.SetProfileString(m_desktop, ResourceStrings.GetString(-268135951), ResourceStrings.GetString(-268136023))

        Else

            Me.ScaleRadioButton.Checked = True
            GridSettingsPanel.Enabled = False
            ScaleSettingsPanel.Enabled = True
            SummaryLabel.Visible = True

            DesktopCalls.SetProfileString(m_desktop, ResourceStrings.GetString(-268135951), ResourceStrings.GetString(-268136011))
        End If

    End Sub

    'Check the content of the cell size and count values.  Returns false if not a valid entry.
    Private Function SetUserGrid(ByVal inputBox As TextBox,
                                 ByVal propName As String,
                                 ByVal canBeZeroLength As Boolean) As Boolean

        ' Empty text always clears the stored value; it is a success only when blank is allowed.
        ' Text that fails CDbl or parses to 0 or less returns False and leaves the profile
        ' unchanged.
        If inputBox.Text = String.Empty Then
            DesktopCalls.SetProfileString(m_desktop, propName, String.Empty)
            If canBeZeroLength Then
                Return True
            End If
            Return False
        Else
            Dim parsedValue As Double = 0
            Try
                parsedValue = CDbl(inputBox.Text)
            Catch
                Return False
            End Try
            If parsedValue <= 0 Then
                Return False
            Else
                ' The text is stored exactly as typed, not the parsed number.
                DesktopCalls.SetProfileString(m_desktop, propName, inputBox.Text)
                Return True
            End If
        End If

    End Function

    'Check the content of the cell size and count values.  Returns false if not a valid entry.
    Private Function SetUserInt(ByVal inputBox As TextBox,
                                ByVal propName As String,
                                ByVal canBeZeroLength As Boolean) As Boolean

        If inputBox.Text = String.Empty Then
            DesktopCalls.SetProfileString(m_desktop, propName, String.Empty)
            If canBeZeroLength Then
                Return True
            End If
            Return False
        Else
            ' Same rules as SetUserGrid, but a whole number is checked, so the value must still be
            ' positive after rounding.
            Dim parsedValue As Integer = 0
            Try
                ' CInt rounds the parsed double half to even: "0.6" gives 1 and passes, while
                ' "0.5" and "0.4" give 0 and fail.
                parsedValue = CInt(CDbl(inputBox.Text))
            Catch
                Return False
            End Try
            If parsedValue <= 0 Then
                Return False
            Else
                ' The typed text is stored, so "2.6" is saved even though the count used later is
                ' 3.
                DesktopCalls.SetProfileString(m_desktop, propName, inputBox.Text)
                Return True
            End If
        End If

    End Function

    'Sets the cell height property value, or displays error message if not succesful.
    Private Sub SetCellHeight(ByVal sender As System.Object,
                              ByVal e As System.EventArgs) Handles CellHeightBox.Leave
        ' Blank is allowed while leaving the box; OK demands all four values.
        If Not SetUserGrid(CellHeightBox, ResourceStrings.GetString(-268135774), True) Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268136380), MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End If
    End Sub

    'Sets the cell width property value, or displays error message if not succesful.
    Private Sub SetCellWidth(ByVal sender As System.Object,
                              ByVal e As System.EventArgs) Handles CellWidthBox.Leave
        ' Same as the height check, using the width box and its own message.
        If Not SetUserGrid(CellWidthBox, ResourceStrings.GetString(-268136101), True) Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268136327), MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End If
    End Sub

    'Sets the row count property value, or displays error message if not succesful.
    Private Sub SetRowCount(ByVal sender As System.Object,
                          ByVal e As System.EventArgs) Handles RowCountBox.Leave
        ' Rounded count must be positive; blank passes here but not on OK.
        If Not SetUserInt(RowCountBox, ResourceStrings.GetString(-268135690), True) Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268136393), MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End If
    End Sub

    'Sets the column count property value, or displays error message if not succesful.
    Private Sub SetColumnCount(ByVal sender As System.Object,
                         ByVal e As System.EventArgs) Handles ColumnCountBox.Leave
        ' Same as the row check, for the column count box.
        If Not SetUserInt(ColumnCountBox, ResourceStrings.GetString(-268135720), True) Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268136419), MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End If
    End Sub

    'When clicked on, checks to ensure required values have been set to stop plug-in errors.
    Private Sub OKButtonClicked(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles OkButton.Click
        ' Grid mode draws plain rectangles; the other choice places template pages.
        If Me.GridRadioButton.Checked Then
            ' And, not AndAlso, so all four boxes are validated and saved even when an earlier one
            ' fails.
            If Not (SetUserGrid(CellHeightBox, ResourceStrings.GetString(-268135774), False) And
                SetUserGrid(CellWidthBox, ResourceStrings.GetString(-268136101), False) And
                SetUserInt(ColumnCountBox, ResourceStrings.GetString(-268135720), False) And
                SetUserInt(RowCountBox, ResourceStrings.GetString(-268135690), False)) Then
                DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268136209), MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
                Exit Sub
            End If

            ' CInt rounds half to even, so "2.5" gives 2.
            Dim columnCount As Integer = CInt(ColumnCountBox.Text)
            ' Same rounding as the column count above.
            Dim rowCount As Integer = CInt(RowCountBox.Text)
            Dim cellWidth As Double = CDbl(CellWidthBox.Text)
            Dim cellHeight As Double = CDbl(CellHeightBox.Text)

            'String to be input into the report script.
            Dim gridDefinition As String = ColumnCountBox.Text & ResourceStrings.GetString(-268130228) &
                RowCountBox.Text & ResourceStrings.GetString(-268130228) &
                CellWidthBox.Text & ResourceStrings.GetString(-268130228) &
                CellHeightBox.Text

            ' The rectangles go into a newly created overlay whose id is stored by the helper.
            DesktopExtensions.CreateOverlayAndStoreId(m_desktop, ResourceStrings.GetString(-268130946))

            ' PostPrintHandler removes this trigger once it fires, so it runs once per grid.
            app.AddTrigger(ResourceStrings.GetString(-268129282), New SisTriggerHandler(AddressOf PostPrintHandler))

            DesktopCalls.CreateGroup(m_desktop, String.Empty)

            For column As Integer = 0 To columnCount - 1 Step 1
                For row As Integer = 0 To rowCount - 1 Step 1
                    ' Columns run right from x 0 and rows run down from y 0: width 100, height 50,
                    ' column 2, row 1 gives x 200..300 and y −50..−100.
                    Dim rectXMin As Double = cellWidth * column
                    Dim rectYMax As Double = -(cellHeight * row)
                    DesktopCalls.CreateRectangle(m_desktop,
                                                 rectXMin,
                                                 rectYMax,
                                                 rectXMin + cellWidth,
                                                 rectYMax - cellHeight)

                    ' Each cell gets fixed attributes plus its 1-based row and column and the
                    ' shared grid definition string.
                    DesktopCalls.WriteString(m_desktop, 0, 0,
                                             ResourceStrings.GetString(-268129384),
                                             ResourceStrings.GetString(-268139335))
                    DesktopCalls.WriteString(m_desktop, 0, 0,
                                             ResourceStrings.GetString(-268129348),
                                             ResourceStrings.GetString(-268131014))
                    DesktopCalls.WriteInt(m_desktop, 0, 0,
                                          ResourceStrings.GetString(-268130851),
                                          row + 1)
                    DesktopCalls.WriteInt(m_desktop, 0, 0,
                                          ResourceStrings.GetString(-268130836),
                                          column + 1)
                    DesktopCalls.WriteString(m_desktop, 0, 0,
                                             ResourceStrings.GetString(-268129737),
                                             gridDefinition)
                    DesktopCalls.WriteString(m_desktop, 0, 0,
                                             ResourceStrings.GetString(-268129795),
                                             String.Empty)
                Next
            Next

            ' The form closes only after a successful grid; invalid input leaves it open.
            Me.Close()
        Else
            ' Scale mode places template pages using the fields computed by XYcalculation.
            GridCreatedLayoutButtonClicked()
        End If

    End Sub

    'Creates the user grid and numbers the cells.
    Private Sub GridCreatedLayoutButtonClicked()
        ' Filled by TrySplitExtent later: the extent of the placed pages and of each selected
        ' item.
        Dim listMinX, listMinY, listMaxX, listMaxY, listZ As Double
        Dim itemMinX, itemMinY, itemMaxX, itemMaxY, itemZ As Double
        Try
            Dim rowNo As Double
            Dim columnNo As Double
            Dim xValue As Double
            Dim yValue As Double
            Dim overlayName As String = ResourceStrings.GetString(-268130943)
            ' The new overlay is appended at index "Overlay Count", after all existing overlays.
            Dim overlayCount As Integer = Me.m_desktop.GetInt(4, 0, "Overlay Count")
            Me.m_desktop.CreateInternalOverlay(overlayName, overlayCount)
            ' The new overlay's index is written to a desktop property, which NumberPages also
            ' reads.
            Me.m_desktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), overlayCount)
            ' Sets a float property of value 1.0 on the dataset of the new overlay.
            Me.m_desktop.SetFlt(6,
                                Me.m_desktop.GetInt(5, overlayCount, ResourceStrings.GetString(-268137289)),
                                ResourceStrings.GetString(-268112350),
                                1.0)

            ' Modes 0 and 1 tile a rectangular extent; mode 2 places one page per selected item.
            Select Case Me.ModeComboBox.SelectedIndex
                Case 0, 1

                    Dim pagesLarge As Boolean = True

                    ' Pages are counted with ceilings; more than 10000 asks first, and No places
                    ' nothing but still closes the form.
                    If Math.Ceiling(MapsNumY) * Math.Ceiling(MapsNumX) > 10000 Then
                        Dim response As MsgBoxResult = DesktopExtensions.ShowTopMostMessage(
                                    String.Format(ResourceStrings.GetString(-268112336), (Math.Ceiling(MapsNumY) * Math.Ceiling(MapsNumX))),
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, BookPlotter.gvars.appTitle)
                        If response = MsgBoxResult.No Then
                            pagesLarge = False
                        End If
                    End If

                    If pagesLarge Then

                        ' Centre of the top-left page: half a page right of minX and half a page
                        ' below maxY.
                        Dim newCposX As Double = minX + areaMapX / 2
                        Dim newCposY As Double = maxY - areaMapY / 2

                        ' Empties the page list before it is filled.
                        DesktopCalls.ClearList(Me.m_desktop, ResourceStrings.GetString(-268112150))

                        For rowNo = 0 To (Math.Ceiling(MapsNumY) - 1)
                            For columnNo = 0 To (Math.Ceiling(MapsNumX) - 1)
                                ' Each page is an instance of the shape defined in FeatureExtents,
                                ' created at the origin and then moved by setting its position
                                ' properties.
                                Me.m_desktop.CreatePoint(0, 0, 0,
                                           ResourceStrings.GetString(-268112308), 0, CInt(ScaleComboBox.Text) + 1)
                                ' Each column steps by the page width less overlap and offset:
                                ' areaMapX 1000, userOverlap 50 and xOffset 0 put centres at c,
                                ' c+950, c+1900.
                                xValue = newCposX + areaMapX * columnNo - userOverlap * columnNo - xOffset * columnNo
                                ' Rows step downward the same way, so row 1 sits areaMapY −
                                ' userOverlap − yOffset below row 0.
                                yValue = newCposY - areaMapY * rowNo + userOverlap * rowNo + yOffset * rowNo
                                Me.m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), xValue)
                                Me.m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), yValue)

                                Me.m_desktop.UpdateItem()

                                ' The page is selected and a command is run on it; the writes
                                ' below go to the item reopened from the selection.
                                Me.m_desktop.SelectItem()
                                Me.m_desktop.DoCommand(ResourceStrings.GetString(-268112136))
                                Me.m_desktop.OpenSel(0)

                                'Set report information.
                                Me.m_desktop.SetInt(0, 0, "Scale Factor", CInt(ScaleComboBox.Text))
                                ' Report attributes stored on every page: scale, overlay name,
                                ' template, mode and fixed values.
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268130309), overlayName)
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268130421), TemplateComboBox.Text)
                                Me.m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268130691), ModeComboBox.SelectedIndex)
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268112241))
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268112620))
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268112421), ResourceStrings.GetString(-268112407))
                                Me.m_desktop.UpdateItem()

                                ' Each finished page is collected in the page list, which the
                                ' shift, the mode 1 pruning and NumberPages work on.
                                Me.m_desktop.AddToList(ResourceStrings.GetString(-268112150))
                            Next columnNo
                        Next rowNo

                        ' Extent of all placed pages, compared below with the covered extent.
                        DesktopCalls.TrySplitExtent(Me.m_desktop, listMinX, listMinY, listZ,
                                                                  listMaxX, listMaxY, listZ,
                                                                  Me.m_desktop.GetListExtent(ResourceStrings.GetString(-268112150)))

                        ' This overwrites the minX, minY, maxX and maxY fields with the raw
                        ' coverExtent; they keep these values until XYcalculation runs again.
                        DesktopCalls.TrySplitExtent(Me.m_desktop, minX, minY, listZ,
                                                                  maxX, maxY, listZ,
                                                                  coverExtent)

                        ' Shifts the whole block so that the amount by which pages run past the
                        ' right and bottom of coverExtent is split evenly on both sides.
                        ' Pages spanning 0..1200 over a view of 0..1000 move left by 100, to
                        ' −100..1100.
                        Me.m_desktop.MoveList(ResourceStrings.GetString(-268112150), -(Math.Abs(listMaxX - maxX) / 2),
                                                                    Math.Abs(listMinY - minY) / 2,
                                                                    0, 0, 1)
                        ' Mode 1 builds a locus from a combined shape of the selected items and
                        ' deletes the pages that a scan of the page list with that locus returns.
                        If Me.ModeComboBox.SelectedIndex = 1 Then
                            Me.m_desktop.CreateBoolean(ResourceStrings.GetString(-268135914), 2)
                            Me.m_desktop.CreateLocusFromItem(ResourceStrings.GetString(-268112410), 1, 2)
                            Me.m_desktop.DeleteItem()
                            If (Me.m_desktop.ScanList(ResourceStrings.GetString(-268112398), ResourceStrings.GetString(-268112150), String.Empty,
                                    ResourceStrings.GetString(-268112410)) > 0) Then
                                Me.m_desktop.Delete(ResourceStrings.GetString(-268112398))
                            End If
                        End If
                        ' Page height and width are passed in the order NumberPages declares them.
                        NumberPages(ResourceStrings.GetString(-268112150), areaMapY, areaMapX)
                    End If

                Case 2
                    Dim pagesLarge As Boolean = True

                    ' Mode 2 places one page per selected item, so the warning uses the selection
                    ' list count.
                    If DesktopCalls.GetListCount(Me.m_desktop, ResourceStrings.GetString(-268135914)) > 10000 Then
                        Dim response As MsgBoxResult = DesktopExtensions.ShowTopMostMessage(
                            String.Format(ResourceStrings.GetString(-268112336), DesktopCalls.GetListCount(Me.m_desktop, ResourceStrings.GetString(-268135914))),
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question, BookPlotter.gvars.appTitle)
                        If response = MsgBoxResult.No Then
                            pagesLarge = False
                        End If
                    End If

                    If pagesLarge Then

                        Dim pageNo As Integer = 1

                        DesktopCalls.ClearList(Me.m_desktop, ResourceStrings.GetString(-268112150))

                        ' One entry per selected item when an overlay expression is chosen: key is
                        ' the item index, value the evaluated text.
                        Dim sheetEntries As New List(Of ListEntry)

                        ' Each selected item gets one page, in selection-list order. pageNo
                        ' numbers pages 1, 2, 3… in that order unless the sort below renumbers
                        ' them.
                        For mapNo As Integer = 0 To DesktopCalls.GetListCount(Me.m_desktop, ResourceStrings.GetString(-268135914)) - 1 Step 1
                            Me.m_desktop.OpenList(ResourceStrings.GetString(-268135914), mapNo)
                            ' The expression in OverlayComboBox is evaluated on each item; a
                            ' failure gives empty text, so the item still takes part in the sort.
                            If Not OverlayComboBox.Text = String.Empty Then
                                Dim templateText As String
                                Try
                                    templateText = CStr(Me.m_desktop.Evaluate(0, 0, Me.OverlayComboBox.Text))
                                Catch
                                    templateText = String.Empty
                                End Try
                                sheetEntries.Add(New ListEntry(CStr(mapNo), templateText))
                            End If
                            ' Two size properties of the selected item, used to fit the page scale
                            ' to it.
                            Dim extX As Double = Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863))
                            Dim extY As Double = Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137868))

                            ' A temporary rectangle over the item's extent supplies the position
                            ' used for the page; it is deleted right after.
                            DesktopCalls.TrySplitExtent(m_desktop, itemMinX, itemMinY, itemZ,
                                                                   itemMaxX, itemMaxY, itemZ,
                                                                   m_desktop.GetExtent())

                            Me.m_desktop.CreateRectangle(itemMinX, itemMinY, itemMaxX, itemMaxY)

                            Dim pageX As Double = Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293))
                            Dim pageY As Double = Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298))

                            Me.m_desktop.DeleteItem()


                            ' The page scale grows by the larger of the two size ratios so the
                            ' page covers the item: areaMapX 1000, areaMapY 700 and an item 1500
                            ' by 500 give 1.5 against 0.71, so 1.5.
                            Dim scaleM As Double
                            ' With both sizes 0 the base scale is kept; with only one at 0 the
                            ' other ratio decides.
                            If extX = 0 And extY = 0 Then
                                scaleM = 1
                            Else
                                If ((extX / areaMapX) > (extY / areaMapY)) Then
                                    scaleM = (extX / areaMapX)
                                Else
                                    scaleM = (extY / areaMapY)
                                End If
                            End If

                            ' Items smaller than one page never shrink the scale below the chosen
                            ' one.
                            If scaleM < 1 Then
                                scaleM = 1
                            End If

                            ' The page point's scale is scaleM × chosen scale × a float property
                            ' read from the selected item: 1.5 × 5000 × 1 gives 7500.
                            Me.m_desktop.CreatePoint(0, 0, 0,
                                               ResourceStrings.GetString(-268112308), 0, scaleM * CInt(ScaleComboBox.Text) *
                                         Me.m_desktop.GetListItemFlt(ResourceStrings.GetString(-268135914), mapNo, ResourceStrings.GetString(-268112350)))

                            Me.m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), pageX)
                            Me.m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), pageY)

                            Me.m_desktop.UpdateItem()

                            Me.m_desktop.SelectItem()
                            Me.m_desktop.DoCommand(ResourceStrings.GetString(-268112136))
                            Me.m_desktop.OpenSel(0)

                            ' The page records which selected item it belongs to and its running
                            ' page number.
                            Me.m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268112510), mapNo)
                            Me.m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268130472), pageNo)

                            pageNo += 1

                            ' Recomputed from the same property read as extX, now on the page
                            ' item, rounded to an integer and without the lower limit of 1 used
                            ' above.
                            Me.m_desktop.SetInt(0, 0, "Scale Factor",
                                               CInt(Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863)) /
                                                 areaMapX * CInt(ScaleComboBox.Text)))

                            Dim textScale As Double = Me.m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863))

                            ' Takes the overlay name from the item's property named in
                            ' DatasetComboBox; if that read fails, the new overlay's name is used.
                            Try
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268130309),
                                            Me.m_desktop.GetListItemStr(ResourceStrings.GetString(-268135914), mapNo, DatasetComboBox.Text))
                            Catch
                                Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268130309), overlayName)
                            End Try

                            Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268130421), TemplateComboBox.Text)
                            Me.m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268130691), ModeComboBox.SelectedIndex)
                            Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268112241))
                            Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268112620))
                            Me.m_desktop.SetStr(0, 0, ResourceStrings.GetString(-268112421), ResourceStrings.GetString(-268112407))
                            Me.m_desktop.UpdateItem()

                            Me.m_desktop.AddToList(ResourceStrings.GetString(-268112150))

                            Me.m_desktop.GetListSize(ResourceStrings.GetString(-268112150))

                        Next mapNo

                        ' With an overlay expression, pages are renumbered by sorting the
                        ' evaluated texts as strings, so "10" comes before "9".
                        If OverlayComboBox.Text <> String.Empty Then
                            Dim selectionSet2 = From itm In sheetEntries
                                                Order By itm.Value
                                                Select itm

                            pageNo = 1
                            For Each s In selectionSet2
                                ' The key goes back through a number, and Str prefixes
                                ' non-negative numbers with a space, so key "3" appends " 3" to
                                ' the filter text.
                                Me.m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112481), ResourceStrings.GetString(-268112471) & Str(s.Key))
                                Me.m_desktop.ScanList(ResourceStrings.GetString(-268112456), ResourceStrings.GetString(-268112150), ResourceStrings.GetString(-268112481),
                                            String.Empty)
                                ' The first page the filter finds takes the next number in sorted
                                ' order.
                                Me.m_desktop.OpenList(ResourceStrings.GetString(-268112456), 0)
                                Me.m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268130472), pageNo)
                                pageNo += 1
                            Next
                        End If
                    End If

            End Select

            ' Closes only when placement finished; an exception shows its message and leaves the
            ' form open.
            Me.Close()

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    Private Sub PostPrintHandler(ByVal sender As Object, ByVal e As SisClickArgs)
        ' The form's desktop was disposed when it closed, so a new one is taken over to clear the
        ' selection.
        Me.m_desktop = Me.app.TakeoverDesktop()
        DesktopCalls.DeselectAll(Me.m_desktop)
        Me.m_desktop.Dispose()
        ' Removing itself means the handler runs once for each grid created.
        Me.app.RemoveTrigger(ResourceStrings.GetString(-268129282), New SisTriggerHandler(AddressOf PostPrintHandler))
    End Sub

    'Enable / Disable boxes as necessary on changing selection.
    Private Sub EnableDisableBoxes(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles GridRadioButton.CheckedChanged
        ' Runs on both checking and unchecking, because checking ScaleRadioButton unchecks
        ' GridRadioButton.
        Me.SetWidthAndLength(GridRadioButton.Checked)
    End Sub

    'Stores values in the Template combobox to be used later in the code.
    Private Sub SelectedTemplate(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) Handles TemplateComboBox.SelectedIndexChanged
        ' Empty text is not stored, but the template is still measured and the summary recomputed.
        If TemplateComboBox.Text <> String.Empty Then
            DesktopCalls.SetProfileString(m_desktop, ResourceStrings.GetString(-268127565), TemplateComboBox.Text)
            BookPlotter.gvars.printTemplate = TemplateComboBox.Text
        End If

        ' FeatureExtents sets photoWidth and photoHeight, so the areas must be recomputed after it.
        ' The ground size is the frame size times the scale: 0.2 × 5000 = 1000.
        FeatureExtents()

        areaMapX = (photoWidth * scaleNos)
        areaMapY = (photoHeight * scaleNos)

        SummaryLabel.Text = XYcalculation()
    End Sub

    'Stores values in the Scale combobox to be used later in the code.
    Private Sub SelectedScale(ByVal sender As System.Object,
                              ByVal e As System.EventArgs) Handles ScaleComboBox.TextChanged, ScaleComboBox.SelectedIndexChanged
        ' Handles both TextChanged and SelectedIndexChanged, so picking from the list can run this
        ' twice, and typing recomputes after every keystroke.
        If ScaleComboBox.Text <> String.Empty Then
            Try
                Dim userScaleVerify As Integer = CInt(ScaleComboBox.Text)
                ' Values of 0 or less are thrown into the same catch as text CInt cannot convert;
                ' scaleNos then keeps its last value. "2500.5" rounds half to even to 2500 and is
                ' accepted.
                If userScaleVerify <= 0 Then
                    Throw New ArgumentException
                Else
                    scaleNos = userScaleVerify
                    DesktopCalls.SetProfileString(m_desktop, ResourceStrings.GetString(-268127915), ScaleComboBox.Text)
                    BookPlotter.gvars.printScale = ScaleComboBox.Text
                    ' Uses the frame size already measured; it is not measured again here.
                    areaMapX = (photoWidth * scaleNos)
                    areaMapY = (photoHeight * scaleNos)
                    SummaryLabel.Text = XYcalculation()
                End If
            Catch
                DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268127973), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, BookPlotter.gvars.appTitle)
            End Try
        End If
    End Sub

    'Stores values in the Overlap combobox to be used later in the code.
    Private Sub SelectedOverlap(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles OverlapComboBox.SelectedIndexChanged
        ' The non-numeric entry is never saved, so the profile keeps the last numeric overlap.
        If OverlapComboBox.Text <> String.Empty And OverlapComboBox.Text.ToUpper <> ResourceStrings.GetString(-268136295) Then
            DesktopCalls.SetProfileString(m_desktop, ResourceStrings.GetString(-268127873), OverlapComboBox.Text)
            BookPlotter.gvars.printOverlap = OverlapComboBox.Text
        End If
        overlapOff = OverlapComboBox.Text.ToUpper = ResourceStrings.GetString(-268136295)

        If overlapOff Then
            adjOverlap = 0
        Else
            ' Any other entry must be a whole number for Convert.ToInt32.
            adjOverlap = Convert.ToInt32(OverlapComboBox.Text)
        End If

        ' Areas are recomputed so XYcalculation sees the current frame and scale.
        areaMapX = (photoWidth * scaleNos)
        areaMapY = (photoHeight * scaleNos)

        SummaryLabel.Text = XYcalculation()
    End Sub

    ''' <summary>
    ''' Measures the chosen print template by placing it in a scratch overlay, reading ids and the
    ''' first class-tree item's size, then removing the overlay and restoring the view. Errors only
    ''' show a message, leaving photoWidth and photoHeight at their previous values.
    ''' </summary>
    Private Sub FeatureExtents()
        Try

            ' Saved under a different name from the constructor's view so the view can be restored
            ' at the end.
            m_desktop.DefineNolView(ResourceStrings.GetString(-268136280))

            m_desktop.Compose()

            m_desktop.PlacePrintTemplate(TemplateComboBox.Text, 0, 1)

            ' The template just placed is the last overlay, whose items make up the list scanned
            ' below.
            m_desktop.CreateListFromOverlay(m_desktop.GetInt(4, 0, "Overlay Count") - 1, ResourceStrings.GetString(-268136264))

            DesktopCalls.TrySplitExtent(m_desktop, minX, minY, extentZ,
                                                   maxX, maxY, extentZ,
                                                   m_desktop.GetDisplayExtent())

            ' Display extent sizes × 100, kept as text.
            maxDimStr = CStr(Math.Abs(minX - maxX) * 100)
            minDimStr = CStr(Math.Abs(minY - maxY) * 100)

            maxDim = Str(Math.Abs(minX - maxX) * 100) & ResourceStrings.GetString(-268112056) & Str(Math.Abs(minY - maxY) * 100) & ResourceStrings.GetString(-268112064)

            m_desktop.DeselectAll()

            ' Each id is reset to -1 before its scan, so -1 means no matching item was found this
            ' time.
            Me.userMapId = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268112026))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                userMapId = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.pointLengthX = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268138525))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                pointLengthX = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.pointLengthY = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268138749))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                pointLengthY = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.pointWidthX = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268112099))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                pointWidthX = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.pointWidthY = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268112090))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                pointWidthY = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.gridSizeX = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268111922))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                gridSizeX = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.gridSizeY = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268111913))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                gridSizeY = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
            End If

            Me.fieldCode = -1
            m_desktop.CreatePropertyFilter(ResourceStrings.GetString(-268112039), ResourceStrings.GetString(-268111873))
            m_desktop.ScanList(ResourceStrings.GetString(-268112116), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268112039), String.Empty)
            If m_desktop.GetListSize(ResourceStrings.GetString(-268112116)) > 0 Then
                m_desktop.OpenList(ResourceStrings.GetString(-268112116), 0)
                fieldCode = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
                ' field1 and field2 change only when a matching item is found; otherwise they keep
                ' earlier values.
                field1 = m_desktop.GetStr(0, 0, ResourceStrings.GetString(-268129348))
                field2 = m_desktop.GetStr(0, 0, ResourceStrings.GetString(-268129384))
            End If

            m_desktop.CreateClassTreeFilter(ResourceStrings.GetString(-268132832), ResourceStrings.GetString(-268132666))
            m_desktop.ScanList(ResourceStrings.GetString(-268111995), ResourceStrings.GetString(-268136264), ResourceStrings.GetString(-268132832), String.Empty)

            ' Only the first item found by the class-tree scan sets photoWidth and photoHeight.
            m_desktop.OpenList(ResourceStrings.GetString(-268111995), 0)

            ' Id of the first class-tree item, the one used for the page frame.
            reproductionId = m_desktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))

            m_desktop.SelectItem()

            ' Two commands are run on the selected frame item before its size is read.
            m_desktop.DoCommand(ResourceStrings.GetString(-268111982))
            m_desktop.DoCommand(ResourceStrings.GetString(-268111963))

            ' The frame size, later multiplied by scaleNos to get the ground size of one page.
            photoWidth = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863))
            photoHeight = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137868))

            ' Defines the named shape from that item at its position; every page created later
            ' with CreatePoint uses this name.
            m_desktop.DefineNolShape(ResourceStrings.GetString(-268112308), ResourceStrings.GetString(-268111995),
                                     m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293)),
                                     m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298)),
                                     0, 1)

            ' Removes the template overlay; the shape definition stays.
            m_desktop.RemoveOverlay(m_desktop.GetInt(4, 0, "Overlay Count") - 1)

            m_desktop.RecallNolView(ResourceStrings.GetString(-268136280))

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the summary text and, for modes 0 and 1, sets the covered extent, page counts,
    ''' overlap and offsets that placement uses. On error it shows the message and returns the
    ''' default text, with any fields already changed left as they are.
    ''' </summary>
    Private Function XYcalculation() As String
        Dim msgStr As String = ResourceStrings.GetString(-268112287)

        Try
            Select Case ModeComboBox.SelectedIndex

                Case 0, 1
                    ' Modes 0 and 1 start from the display extent.
                    coverExtent = m_desktop.GetDisplayExtent()
                    Dim extent As String = coverExtent
                    ' Mode 1 covers the selection's extent; the other modes cover the display
                    ' extent. coverExtent holds the same extent as extent.
                    If ModeComboBox.SelectedIndex = 1 And itemSelected Then
                        m_desktop.SelectList(ResourceStrings.GetString(-268135914))
                        extent = m_desktop.GetListExtent(ResourceStrings.GetString(-268135914))
                        coverExtent = extent
                    End If

                    ' A scratch overlay at index 0 is used for measuring, and the view saved by
                    ' the constructor is recalled.
                    m_desktop.CreateInternalOverlay(ResourceStrings.GetString(-268112272), 0)
                    m_desktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), 0)
                    m_desktop.RecallNolView(ResourceStrings.GetString(-268134969))

                    DesktopCalls.TrySplitExtent(m_desktop, minX, minY, extentZ, maxX, maxY, extentZ, extent)

                    ' A rectangle over the extent gives the two area sizes used for the page
                    ' counts.
                    m_desktop.CreateRectangle(minX, minY, maxX, maxY)
                    Dim areaX As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863))
                    Dim areaY As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268137868))

                    ' Corners go through a point so minX and minY are replaced by the point's own
                    ' position properties.
                    m_desktop.CreatePoint(minX, minY, extentZ, String.Empty, 0, 1)
                    minX = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293))
                    minY = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298))

                    m_desktop.CreatePoint(maxX, maxY, extentZ, String.Empty, 0, 1)
                    maxX = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293))
                    maxY = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298))

                    ' Removes the scratch overlay at index 0.
                    m_desktop.RemoveOverlay(0)

                    ' Solves 4u² − 2(W+H)u + W·H·p/100 = 0, whose smaller root u is the band width
                    ' along all four page edges covering p percent of a W by H page. W = H = 1000
                    ' and p = 10 give u ≈ 25.7; p = 0 gives u = 0.
                    Dim coefA As Integer = 4
                    Dim coefB As Double = -(2 * areaMapX + 2 * areaMapY)
                    Dim coefC As Double = areaMapX * areaMapY * adjOverlap / 100
                    userOverlap = (-coefB - Math.Sqrt(coefB ^ 2 - 4 * coefA * coefC)) / (2 * coefA)

                    ' First estimate of page counts, refined next by adding the overlap lost at
                    ' each full-page boundary.
                    MapsNumX = areaX / areaMapX
                    MapsNumY = areaY / areaMapY

                    ' areaX 2500, areaMapX 1000, u 25.7: 2.5 floors to 2, (2500 + 51.4) / 1000 =
                    ' 2.55, shown as 3 pages.
                    MapsNumX = (areaX + Math.Floor(MapsNumX) * userOverlap) / areaMapX
                    MapsNumY = (areaY + Math.Floor(MapsNumY) * userOverlap) / areaMapY

                    xOffset = 0
                    yOffset = 0

                    ' With overlap off, u is 0 and the leftover area is spread over the gaps:
                    ' width 2500 and page 1000 give (3000 − 2500) / 2 = 250, so pages step 750 and
                    ' cover exactly 0..2500.
                    If overlapOff And MapsNumX > 1 Then
                        xOffset = (Math.Ceiling(MapsNumX) * areaMapX - Math.Floor(MapsNumX) * userOverlap - Math.Abs(minX - maxX)) / Math.Floor(MapsNumX)
                    End If
                    If overlapOff And MapsNumY > 1 Then
                        yOffset = (Math.Ceiling(MapsNumY) * areaMapY - Math.Floor(MapsNumY) * userOverlap - Math.Abs(minY - maxY)) / Math.Floor(MapsNumY)
                    End If

                    ' The summary shows whole page counts across and down.
                    msgStr = String.Format(ResourceStrings.GetString(-268112374),
                                       Math.Ceiling(MapsNumX),
                                       Math.Ceiling(MapsNumY))
                    XYcalculation = msgStr

                Case 2

                    ' Mode 2 makes one page per selected item, so only the count is shown.
                    msgStr = String.Format(ResourceStrings.GetString(-268112367), DesktopCalls.GetListCount(m_desktop, ResourceStrings.GetString(-268135914)))

                    XYcalculation = msgStr

                Case Else

                    ' With no mode selected the default text is returned.
                    XYcalculation = msgStr

            End Select

        Catch ex As Exception
            DesktopExtensions.ShowTopMostMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand, BookPlotter.gvars.appTitle)
            XYcalculation = msgStr
        End Try
    End Function

    ''' <summary>
    ''' Numbers the pages in listName row by row from the top and left to right within a row,
    ''' sweeping lines across a merged copy of the pages. Each page a cell piece finds gets the next
    ''' number, so a page found by two cells keeps the later number.
    ''' </summary>
    Private Sub NumberPages(ByVal listName As String,
                            ByVal pageSizeY As Double,
                            ByVal pageSizeX As Double)

        Try
            Dim itemX As Double
            Dim itemY As Double
            Dim minY1 As Double
            Dim maxY1 As Double
            Dim Z1 As Double
            Dim minX1 As Double
            Dim maxX1 As Double
            Dim listItem As Integer

            ' The pages become the only selection and are copied into a second named list.
            m_desktop.DeselectAll()

            m_desktop.SelectList(listName)

            m_desktop.CreateListFromSelection(ResourceStrings.GetString(-268112459))

            ' A scratch overlay is appended at the end and its index stored in the desktop
            ' property that is read again below.
            m_desktop.CreateInternalOverlay(ResourceStrings.GetString(-268112272), m_desktop.GetInt(4, 0, "Overlay Count"))

            m_desktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), m_desktop.GetInt(4, 0, "Overlay Count") - 1)

            DesktopCalls.TrySplitExtent(m_desktop, minX1, minY1, Z1,
                                                   maxX1, maxY1, Z1,
                                                   m_desktop.GetListExtent(ResourceStrings.GetString(-268112459)))

            ' Corners go through temporary points so the sweep limits use the points' position
            ' properties.
            m_desktop.CreatePoint(minX1, minY1, Z1, String.Empty, 0, 1)
            minX1 = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293))
            minY1 = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298))

            m_desktop.DeleteItem()

            m_desktop.CreatePoint(maxX1, maxY1, Z1, String.Empty, 0, 1)
            maxX1 = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112293))
            maxY1 = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112298))
            m_desktop.DeleteItem()

            ' The pages are copied, merged into one shape, the copies deleted, and the merged
            ' shape decomposed into pieces listed from the scratch overlay.
            m_desktop.CopyListItems(ResourceStrings.GetString(-268112459))

            m_desktop.CreateBoolean(ResourceStrings.GetString(-268112459), 2)

            m_desktop.Delete(ResourceStrings.GetString(-268112459))

            m_desktop.CreateListFromOverlay(m_desktop.GetInt(4, 0, ResourceStrings.GetString(-268131066)),
                                            ResourceStrings.GetString(-268112459))

            m_desktop.DecomposeGeometry(ResourceStrings.GetString(-268112459))

            m_desktop.CreateListFromOverlay(m_desktop.GetInt(4, 0, ResourceStrings.GetString(-268131066)),
                                            ResourceStrings.GetString(-268112459))

            listItem = 1

            ' Rows are swept at page-height steps from half a page below the top: extent 0..1200
            ' and page 400 give lines at 1000, 600 and 200.
            itemY = maxY1 - pageSizeY / 2
            While itemY > minY1

                ' For axes type 1 the line ends are read from other coordinate properties of
                ' temporary points; otherwise the line runs straight from minX1 to maxX1.
                If m_desktop.GetAxesType() = 1 Then
                    m_desktop.CreatePoint(0, 0, 0, String.Empty, 0, 1)

                    m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), minX1)
                    m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), itemY)

                    m_desktop.UpdateItem()

                    Dim holderY1 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112832))

                    Dim holderX1 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112803))

                    m_desktop.DeleteItem()

                    m_desktop.CreatePoint(0, 0, 0, String.Empty, 0, 1)

                    m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), maxX1)
                    m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), itemY)

                    m_desktop.UpdateItem()

                    Dim holderY2 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112832))

                    Dim holderX2 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112803))

                    m_desktop.DeleteItem()

                    m_desktop.MoveTo(holderX1, holderY1, 0)
                    m_desktop.LineTo(holderX2, holderY2, 0)
                Else
                    m_desktop.MoveTo(minX1, itemY, 0)
                    m_desktop.LineTo(maxX1, itemY, 0)
                End If

                m_desktop.StoreAsLine()

                ' A locus from the row line finds the pieces it meets; the line itself is deleted.
                m_desktop.CreateLocusFromItem(ResourceStrings.GetString(-268112790), 2, 2)
                m_desktop.DeleteItem()

                If m_desktop.ScanList(ResourceStrings.GetString(-268112774), ResourceStrings.GetString(-268112459), String.Empty, ResourceStrings.GetString(-268112790)) > 0 Then

                    ' Within a row, columns are swept at page-width steps from half a page right
                    ' of the left edge.
                    itemX = minX1 + pageSizeX / 2
                    While itemX < maxX1

                        If m_desktop.GetAxesType() = 1 Then
                            m_desktop.CreatePoint(0, 0, 0, String.Empty, 0, 1)

                            m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), itemX)
                            m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), minY1)

                            m_desktop.UpdateItem()

                            Dim holderY3 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112832))

                            Dim holderX3 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112803))

                            m_desktop.DeleteItem()

                            m_desktop.CreatePoint(0, 0, 0, String.Empty, 0, 1)

                            m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112293), itemX)
                            m_desktop.SetFlt(0, 0, ResourceStrings.GetString(-268112298), maxY1)

                            m_desktop.UpdateItem()

                            Dim holderY4 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112832))

                            Dim holderX4 As Double = m_desktop.GetFlt(0, 0, ResourceStrings.GetString(-268112803))

                            m_desktop.DeleteItem()

                            m_desktop.MoveTo(holderX3, holderY3, 0)
                            m_desktop.LineTo(holderX4, holderY4, 0)
                        Else
                            m_desktop.MoveTo(itemX, minY1, 0)
                            m_desktop.LineTo(itemX, maxY1, 0)
                        End If

                        m_desktop.StoreAsLine()

                        m_desktop.CreateLocusFromItem(ResourceStrings.GetString(-268112790), 2, 2)
                        m_desktop.DeleteItem()

                        ' Pieces on both the row and the column line are cells; each cell's locus
                        ' finds pages in listName, which are numbered in scan order.
                        If m_desktop.ScanList(ResourceStrings.GetString(-268112778), ResourceStrings.GetString(-268112774), String.Empty, ResourceStrings.GetString(-268112790)) > 0 Then
                            For cellNo As Integer = 0 To m_desktop.GetListSize(ResourceStrings.GetString(-268112778)) - 1
                                m_desktop.OpenList(ResourceStrings.GetString(-268112778), cellNo)
                                m_desktop.CreateLocusFromItem(ResourceStrings.GetString(-268112894), 2, 2)
                                If m_desktop.ScanList(ResourceStrings.GetString(-268112878), listName, String.Empty, ResourceStrings.GetString(-268112894)) > 0 Then
                                    For recNo As Integer = 0 To m_desktop.GetListSize(ResourceStrings.GetString(-268112878)) - 1
                                        m_desktop.OpenList(ResourceStrings.GetString(-268112878), recNo)
                                        m_desktop.SetInt(0, 0, ResourceStrings.GetString(-268130472), listItem)
                                        listItem += 1
                                    Next
                                End If
                            Next
                            ' The cell list items are deleted once their pages are numbered.
                            m_desktop.Delete(ResourceStrings.GetString(-268112778))
                        End If

                        itemX += pageSizeX
                    End While
                End If

                itemY -= pageSizeY
            End While

            ' Removes the scratch overlay; any exception above ends numbering without a message,
            ' leaving earlier numbers in place.
            m_desktop.RemoveOverlay(m_desktop.GetInt(4, 0, ResourceStrings.GetString(-268131066)))

        Catch ex As Exception
        End Try
    End Sub

    'Shows the boxes that belong to the selected placement.
    Private Sub SelectedMode(ByVal sender As System.Object,
                             ByVal e As System.EventArgs) Handles ModeComboBox.SelectedIndexChanged
        ' Template and scale are shown for every selected mode; the Case Else branch hides them
        ' when no mode is selected.
        TemplateLabel.Visible = True
        TemplateComboBox.Visible = True
        ScaleLabel.Visible = True
        ScaleComboBox.Visible = True

        Select Case ModeComboBox.SelectedIndex
            Case 0, 1
                OverlapLabel.Visible = True
                OverlapComboBox.Visible = True
                DatasetLabel.Visible = False
                DatasetComboBox.Visible = False
                OverlayLabel.Visible = False
                OverlayComboBox.Visible = False
                ' Overlap applies only to tiling, so it is shown here and the summary recomputed
                ' for this mode.
                SummaryLabel.Text = XYcalculation()
            Case 2
                OverlapLabel.Visible = False
                OverlapComboBox.Visible = False
                DatasetLabel.Visible = True
                DatasetComboBox.Visible = True
                OverlayLabel.Visible = True
                OverlayComboBox.Visible = True
                ' Mode 2 shows the dataset and overlay boxes used for naming and sorting pages.
                SummaryLabel.Text = XYcalculation()
            Case Else
                TemplateLabel.Visible = False
                TemplateComboBox.Visible = False
                ScaleLabel.Visible = False
                ScaleComboBox.Visible = False
                OverlapLabel.Visible = False
                OverlapComboBox.Visible = False
                DatasetLabel.Visible = False
                DatasetComboBox.Visible = False
                OverlayLabel.Visible = False
                OverlayComboBox.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Pairs a selected item's index (as text) with the text its overlay expression gave, so pages
    ''' can be sorted by that text.
    ''' </summary>
    Private NotInheritable Class ListEntry
        Public Key As String
        Public Value As String
        Public Rank As Integer

        Public Sub New(ByVal entryKey As String, ByVal entryValue As String)
            Key = entryKey
            Value = entryValue
        End Sub
    End Class

End Class
