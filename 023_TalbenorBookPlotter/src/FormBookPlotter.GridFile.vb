' Fills in the book plotter wizard's finish page, saves the PDF options to the desktop profile,
' writes sheet numbers onto template items, and loads a user grid file into gvars.centres.
' LoadGridFile builds one CentrePoint per grid tile, read either from a text character matrix or
' from XML page records, and sets _isXmlGrid to record which format was read. When the finish page
' initializes, RefreshPageInfo calls LoadPlotSetup or BuildCentreGrid and then reads
' gvars.numPagesCalculated to write the page-count text and decide whether Next is enabled. State
' is shared through gvars and the _gisDesktop session.
Imports Talbenor.SIS.GisLink.Library

Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Partial Public Class FormBookPlotter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs each time the finish page initializes. It writes the page-count message for the current
    ''' extent option, then enables Next only if pages were found and a document is open.
    ''' </summary>
    Private Sub RefreshPageInfo(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishPage.Initialize

        ' Check if the basic parameters have been set
        ' this might not have occurred if the user has come over from the previous page using the override check box
        Dim bCanContinue As Boolean = True

        ' bCanContinue turns False only when a zero page count is reported here or when no
        ' document is open below. Options that show only a fixed message leave Next enabled.
        Select Case gvars.extentOption
            Case ExtentOption.CurrentViewExtent, ExtentOption.SelectedItems
                ' Grid is selected
                Call LoadPlotSetup()

                Dim str As New System.Text.StringBuilder

                ' The count is read after LoadPlotSetup has run and is read again for each use
                ' below.
                If gvars.numPagesCalculated() = 0 Then
                    bCanContinue = False
                    str.Append(ResourceStrings.GetString(-268138086))
                Else
                    str.Append(ResourceStrings.GetString(-268138053))

                    ' If there are datalayers selected then make the people aware that the total number of maps curently selected
                    ' only equals 1 - as we have only selected one location within which the maps have already been defined
                    If gvars.selectedDataOverlays.Count > 0 And PagesWithDataOption.Checked Then
                        ' This text is inserted before the number, so the label reads as a
                        ' qualified count rather than a plain total.
                        str.Append(ResourceStrings.GetString(-268138430))
                    End If

                    str.Append(CStr(gvars.numPagesCalculated()))
                    str.Append(ResourceStrings.GetString(-268138401))
                End If

                PageCountLabel.Text = str.ToString()

            Case ExtentOption.PagePerItem
                ' Templates are selected
                Call LoadPlotSetup()

                ' If the centre grid cannot be built, the wizard goes back a page, but this method
                ' still runs to the end and sets the label and AllowNext.
                If BuildCentreGrid() = False Then
                    ' Move the page back
                    Call WizardControl1.PreviousPage()
                End If

                ' Get the number of pages selected from the List
                Select Case gvars.numPagesCalculated()
                    Case 0

                        bCanContinue = False

                        Dim sb As New System.Text.StringBuilder(ResourceStrings.GetString(-268138086))

                        ' When no pages are found, an extra hint is added only if that profile
                        ' entry has a non-empty value.
                        If _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127648), String.Empty) <> String.Empty Then

                            sb.Append(ResourceStrings.GetString(-268138387))

                        End If

                        PageCountLabel.Text = sb.ToString()

                    Case 1
                        ' A single page gets a fixed message with no number in it.
                        PageCountLabel.Text = ResourceStrings.GetString(-268138493)

                    Case Else
                        PageCountLabel.Text = gvars.numPagesCalculated() & ResourceStrings.GetString(-268138463)

                End Select

            Case ExtentOption.UserDefinedGrid
                ' Data Layer is selected

                If gvars.IsMultiGrid() Then
                    ' With several grids only a fixed message is shown, LoadPlotSetup is not
                    ' called, and Next stays allowed unless no document is open.
                    PageCountLabel.Text = ResourceStrings.GetString(-268138289)
                Else
                    Call LoadPlotSetup()

                    Dim str As New System.Text.StringBuilder(ResourceStrings.GetString(-268138351))

                    ' If there are datalayers selected then make the people aware that the total number of maps curently selected
                    ' only equals 1 - as we have only selected one location within which the maps have already been defined
                    If gvars.selectedDataOverlays.Count > 0 And PagesWithDataOption.Checked Then
                        str.Append(ResourceStrings.GetString(-268138430))
                    End If

                    ' Exactly one page uses singular wording. Zero goes through the Else branch,
                    ' so the label shows 0 with the plural suffix and Next is blocked.
                    If gvars.numPagesCalculated() = 1 Then
                        str.Append(ResourceStrings.GetString(-268138317))
                    Else
                        str.Append(CStr(gvars.numPagesCalculated()))
                        str.Append(ResourceStrings.GetString(-268138401))
                        If gvars.numPagesCalculated() = 0 Then
                            bCanContinue = False
                        End If
                    End If

                    PageCountLabel.Text = str.ToString()

                End If

            Case ExtentOption.None

                ' With no extent chosen only the label is set and Next is not blocked here.
                PageCountLabel.Text = ResourceStrings.GetString(-268138687)

        End Select

        ' The open-document check runs after every extent option and overrides whatever the option
        ' decided.
        If IsDocumentOpen(String.Empty) = False Then

            _gisDesktop.ShowUI(ResourceStrings.GetString(-268129243), String.Format(ResourceStrings.GetString(-268138233), BuildWarningMessage()))

            FinishPage.AllowNext = False
            bCanContinue = False

        End If

        If bCanContinue Then
            If gvars.bookLabels.Count > 0 Then

                ' Refresh the grid
                gvars.bookLabels.Sort()
                ' The rows are rebuilt from scratch on every visit, so labels from an earlier
                ' visit are not kept and the rows follow the sorted order.
                BookLabelGrid.Rows.Clear()

                Dim idx As Integer = 0
                For Each r As String In gvars.bookLabels
                    ' Add labels to the datagrid view.
                    Dim aRow As New DataGridViewRow
                    BookLabelGrid.Rows.Add(aRow)
                    ' After Clear, each Add appends at the end, so idx always points at the row
                    ' just added and the label goes into its first column.
                    BookLabelGrid(0, idx).Value = r

                    idx += 1
                Next

                BookLabelGrid.Visible = True
                BookLabelGridLabel.Visible = True
                ' This selects the second column of the first row, so the grid needs at least two
                ' columns and at least one row, which the Count check ensures.
                BookLabelGrid(1, 0).Selected = True

            Else
                BookLabelGrid.Visible = False
                BookLabelGridLabel.Visible = False
            End If

            FinishPage.AllowNext = True
        Else
            FinishPage.AllowNext = False
        End If

    End Sub

    Private Sub SavePdfDpiToProfile(ByVal sender As Object, ByVal e As System.EventArgs) Handles PdfDpiCombo.SelectedIndexChanged
        ' The combo text is stored exactly as it is shown.
        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127814), PdfDpiCombo.Text)
    End Sub

    Private Sub OnPdfPageLabelCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PdfPageLabelCheck.CheckedChanged

        ' The two options are exclusive. Checking this box clears PdfMergeCheck, and the profile
        ' stores one of two fixed values for this option.
        If PdfPageLabelCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128175), ResourceStrings.GetString(-268127101))
            If PdfMergeCheck.Checked Then
                ' Clearing the other box raises OnPdfMergeCheckChanged, which writes the off value
                ' for the merge option. This does not loop, because each handler clears the other
                ' box only when its own box becomes checked.
                PdfMergeCheck.Checked = False
            End If
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128175), ResourceStrings.GetString(-268127094))
        End If

    End Sub

    Private Sub OnPdfMergeCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PdfMergeCheck.CheckedChanged

        ' Mirror of OnPdfPageLabelCheckChanged. Checking this box clears PdfPageLabelCheck.
        If PdfMergeCheck.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128142), ResourceStrings.GetString(-268127101))
            If PdfPageLabelCheck.Checked Then
                ' This raises OnPdfPageLabelCheckChanged, which stores the off value for the page
                ' label option.
                PdfPageLabelCheck.Checked = False
            End If
        Else
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128142), ResourceStrings.GetString(-268127094))
        End If

    End Sub

    ''' <summary>
    ''' Set a text box to show the sheet number against the Template being used to create the current page
    ''' </summary>
    ''' <param name="SheetNo"></param>
    ''' <param name="TotalSheets"></param>
    Public Sub SetSheetNumber(ByVal SheetNo As Int16, ByVal TotalSheets As Int16, Optional UserCellRef As String = "")

        Dim displayString As String = String.Empty

        ' Runs two independent passes, each with its own property filter. If a pass's Scan finds
        ' nothing, that pass changes nothing and the other pass still runs.
        _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268138632), ResourceStrings.GetString(-268138749))

        If _gisDesktop.Scan(ResourceStrings.GetString(-268138720), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268138632), String.Empty) > 0 Then

            _gisDesktop.OpenList(ResourceStrings.GetString(-268138720), 0)

            ' The stored base text is read and then the sheet number, a separator and the total
            ' are appended. For a base text B with SheetNo 3 and TotalSheets 12, the result is B,
            ' then 3, then the separator, then 12.
            displayString = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268138704)) & SheetNo & ResourceStrings.GetString(-268137383) & TotalSheets

            ' The composed text is written to a different field from the one read, so the base
            ' text stays as it was and repeated calls do not pile up numbers.
            _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), displayString)
            _gisDesktop.UpdateItem()
        End If

        _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268138533), ResourceStrings.GetString(-268138525))

        If _gisDesktop.Scan(ResourceStrings.GetString(-268138720), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268138533), String.Empty) > 0 Then

            _gisDesktop.OpenList(ResourceStrings.GetString(-268138720), 0)
            displayString = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268138704))

            ' A non-empty UserCellRef replaces the plain sheet number in the second item's text.
            If UserCellRef <> String.Empty Then
                displayString = displayString & UserCellRef
            Else
                displayString = displayString & SheetNo
            End If

            _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268138546), displayString)
            _gisDesktop.UpdateItem()
        End If

    End Sub

    ''' <summary>
    ''' Computes the centres of the grid tile used for the Indexed Mapping
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadGridFile()

        ' Both collections and the XML flag are reset first, so a missing or unreadable file
        ' leaves no centres from an earlier load. If the file does not exist, nothing is reported.
        _isXmlGrid = False

        ' Clears the centres collection
        gvars.clearCentres(_gisDesktop)
        ' Alternative page references are only filled by the text-matrix branch, so after an XML
        ' load this list stays empty.
        gvars.alternativePageReferences.Clear()

        ' Check if the grid file has been selected
        If System.IO.File.Exists(gvars.gridFile) Then

            ' Declare variables to build the user grid
            Dim nCentre As CentrePoint
            Dim xpn As XPathNodeIterator
            Dim strID As String
            Dim strTitle As String
            Dim strTemplate As String
            Dim strScale As String
            Dim strMode As String
            Dim strxmin As String
            Dim stryMin As String
            Dim strxMax As String
            Dim strYMax As String

            ' The path is upper-cased before the suffix test, so the format is chosen by the
            ' file's extension.
            If gvars.gridFile.ToUpper.EndsWith(ResourceStrings.GetString(-268131008)) Then
                ' Read the file to get the coordinates
                Dim txRead As StreamReader = Nothing

                Try
                    txRead = File.OpenText(gvars.gridFile)

                Catch ex As Exception
                    ' An unopenable file is reported and returns, leaving centres empty.
                    _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), String.Format(ResourceStrings.GetString(-268138992), ex.Message))
                    ' If the file cannot be opened, the error is reported and the method returns,
                    ' leaving centres empty.
                    Return
                End Try


                Dim xmin As Double = 0
                Dim ymin As Double = 0

                Dim line = String.Empty

                Try
                    Dim w, h As Double
                    w = 0
                    h = 0

                    ' The first line holds the matrix width and height in cells. If any of the
                    ' first three lines does not parse, no centres are built and no error is
                    ' shown.
                    line = txRead.ReadLine

                    ' read matrix size
                    If ParseCoordinatePair(line, w, h) Then

                        ' The matrix size is stored before the following lines are checked, so it
                        ' keeps the new values even if later lines fail.
                        gvars.matrixWidth = CInt(w)
                        gvars.matrixHeight = CInt(h)

                        Dim i, j As Integer

                        ' Create the centres
                        line = txRead.ReadLine
                        ' The second line holds the cell width and height, which are read straight
                        ' into gvars and used for every tile below.
                        If ParseCoordinatePair(line, gvars.userGridCellWidth, gvars.userGridCellHeight) Then
                            line = txRead.ReadLine
                            ' Read in grid origin
                            If ParseCoordinatePair(line, w, h) Then

                                ' The third line holds the grid origin, which is the top-left
                                ' corner, because x grows with the column and y falls with each
                                ' row.
                                xmin = w
                                ymin = h

                                ' Numbers only the marked cells, starting at 1 and going in
                                ' reading order. The alternative page trailer is later read with
                                ' this count.
                                Dim lastCentre As Integer = 0

                                ' Each matrix row is one text line, and the cells are added row by
                                ' row, so the tile at column i and row j ends up at index j times
                                ' matrixWidth plus i.
                                For j = 0 To gvars.matrixHeight - 1

                                    line = txRead.ReadLine
                                    For i = 0 To gvars.matrixWidth - 1

                                        nCentre = New CentrePoint

                                        ' Mid counts from 1, hence i + 1. A line shorter than the
                                        ' matrix width returns an empty string for the missing
                                        ' cells, so they are treated as unmarked.
                                        If Mid(line, i + 1, 1) = ResourceStrings.GetString(-268137545) Then

                                            ' Create centre point feature
                                            lastCentre += 1

                                            nCentre.userMatrix = lastCentre

                                            ' Intersection point
                                            nCentre.centreX = xmin + (gvars.userGridCellWidth * i) + (gvars.userGridCellWidth / 2)
                                            ' Example with origin (1000, 5000), cell size 200 by
                                            ' 100, i = 2 and j = 1: centreX = 1000 + 400 + 100 =
                                            ' 1500 and centreY = 5000 - 100 - 50 = 4850, so the
                                            ' tile spans x from 1400 to 1600 and y from 4800 to
                                            ' 4900.
                                            nCentre.centreY = ymin - (gvars.userGridCellHeight * j) - (gvars.userGridCellHeight / 2)

                                            ' Tile side
                                            nCentre.xSize = gvars.userGridCellWidth
                                            nCentre.ySize = gvars.userGridCellHeight


                                            Dim centreXlow As Double = nCentre.centreX - (gvars.userGridCellWidth / 2)
                                            Dim centreYlow As Double = nCentre.centreY - (gvars.userGridCellHeight / 2)

                                            Dim centreXhigh As Double = nCentre.centreX + (gvars.userGridCellWidth / 2)
                                            Dim centreYhigh As Double = nCentre.centreY + (gvars.userGridCellHeight / 2)

                                            If gvars.RestrictUserGrid Then

                                                ' The tile is skipped only if it has no overlap with
                                                ' the displayed extent. A tile that only touches an
                                                ' edge counts as outside, because the tests use <=
                                                ' and >=.
                                                If centreXhigh <= gvars.displayX1 Or _
                                               centreYhigh <= gvars.displayY1 Or _
                                               centreXlow >= gvars.displayX2 Or _
                                               centreYlow >= gvars.displayY2 Then
                                                    ' This centre is outside the the bounds of the displyed map
                                                    nCentre.skip = True
                                                End If
                                            End If

                                        Else

                                            ' Unmarked cells still get a skipped placeholder, so
                                            ' centres holds exactly width times height entries and
                                            ' the index still maps to a column and a row.
                                            nCentre.centreX = 0
                                            nCentre.centreY = 0
                                            nCentre.skip = True
                                        End If


                                        gvars.centres.Add(nCentre)

                                    Next

                                Next

                                ' Read in alternative page numbers if they exist
                                Try
                                    ' The optional trailer is a heading line followed by one line
                                    ' for each marked cell. Running out of lines or a badly formed
                                    ' line stops the loop, and any references already read are
                                    ' kept.
                                    line = txRead.ReadLine() 'Skip the first heading line
                                    For idx As Integer = 0 To lastCentre - 1

                                        line = txRead.ReadLine()
                                        ' Each line is expected to be a number, an equals sign and
                                        ' a reference text, for example "7=A3". A line with no
                                        ' equals sign or a number that does not parse throws, and
                                        ' the empty Catch below absorbs it.
                                        Dim fields() As String = line.Split("="c)
                                        Dim pageRef As pageReference = New pageReference(CInt(fields(0)), fields(1).Trim)

                                        gvars.alternativePageReferences.Add(pageRef)

                                    Next

                                Catch
                                    ' Accept no alternative pages
                                End Try

                            End If
                        End If
                    End If


                Catch ex As Exception
                    ' Any other read error is shown here. Centres added before the error stay in
                    ' the list.
                    MsgBox(ResourceStrings.GetString(-268138614) & ex.Message, MsgBoxStyle.Exclamation, gvars.appTitle)
                End Try


                ' The reader is closed whether or not the block above failed.
                txRead.Close()

            ElseIf gvars.gridFile.ToUpper.EndsWith(ResourceStrings.GetString(-268138582)) Then
                ' Read the file to get the coordinates

                _isXmlGrid = True

                Dim firstTemplate As String = String.Empty
                Dim bMultipleTemplates As Boolean = False
                Dim str As StreamReader = Nothing

                Try

                    str = New StreamReader(gvars.gridFile)

                    Dim readerSettings As New XmlReaderSettings()
                    ' DTDs are refused and no resolver is set, so a file with a DOCTYPE throws and
                    ' is reported by the Catch at the end instead of being loaded.
                    readerSettings.DtdProcessing = DtdProcessing.Prohibit
                    readerSettings.XmlResolver = Nothing

                    Dim xpDoc As XPathDocument = New XPathDocument(XmlReader.Create(str, readerSettings))
                    Dim xpNav As XPathNavigator = xpDoc.CreateNavigator()
                    Dim xPathExprString As XPathExpression = xpNav.Compile(ResourceStrings.GetString(-268130923))
                    ' Records are sorted as numbers on the same node that supplies the page id, so
                    ' centres are added in numeric page order whatever their order in the file.
                    xPathExprString.AddSort(ResourceStrings.GetString(-268130881), XmlSortOrder.Ascending, XmlCaseOrder.None, String.Empty, XmlDataType.Number)
                    xpn = xpNav.Select(xPathExprString)

                    Dim firstRow As Boolean = True
                    While xpn.MoveNext()

                        ' This default id is used when a record has no id node.
                        strID = ResourceStrings.GetString(-268130905)

                        If Information.IsNothing(xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268130881))) = False Then
                            strID = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268130881)).Value
                        End If

                        ' The title, template, scale, mode and bound nodes must all exist. If one
                        ' is missing, SelectSingleNode returns Nothing, reading .Value throws, and
                        ' the Catch below stops the whole load with the centres added so far kept.
                        strTitle = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131252)).Value
                        strTemplate = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131240)).Value
                        strScale = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131241)).Value
                        strMode = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131229)).Value

                        strxmin = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131202)).Value
                        strxMax = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131328)).Value
                        stryMin = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131310)).Value
                        strYMax = xpn.Current.SelectSingleNode(ResourceStrings.GetString(-268131292)).Value

                        If firstRow Then
                            ' Allow user the option to change the Index Grid datalayer filter
                            firstTemplate = strTemplate
                            ' Only the first record's template and scale are written to the
                            ' profile, so that its filter can be offered to the user.
                            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127565), firstTemplate)
                            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127873), ResourceStrings.GetString(-268130905))
                            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127915), strScale)
                            firstRow = False
                        Else
                            ' Check that all Index Grids have the same filter (We should only have one datalabel / page)
                            If firstTemplate <> strTemplate Then
                                ' Differing filters
                                bMultipleTemplates = True
                            End If
                        End If


                        Dim xMin As Double
                        Dim yMin As Double
                        Dim xMax As Double
                        Dim yMax As Double

                        ' Every TryParse runs because And does not short-circuit. If any bound
                        ' fails to parse, the record adds no centre and no message, but it has
                        ' already been counted in the template check.
                        If Double.TryParse(strxmin, xMin) _
                                        And Double.TryParse(stryMin, yMin) _
                                        And Double.TryParse(strxMax, xMax) _
                                        And Double.TryParse(strYMax, yMax) Then

                            nCentre = New CentrePoint
                            ' Intersection point
                            nCentre.centreX = (xMin + xMax) / 2
                            nCentre.centreY = (yMin + yMax) / 2

                            ' Tile size
                            nCentre.xSize = xMax - xMin
                            nCentre.ySize = yMax - yMin
                            nCentre.skip = False

                            ' Set to template if a template is selected
                            If Not String.IsNullOrWhiteSpace(strTemplate) Then
                                nCentre.template = strTemplate
                            End If

                            ' add the scale specified in the XML file if the scale text is a string
                            If Not String.IsNullOrWhiteSpace(strScale) Then

                                Dim newscale As Integer = -1
                                ' A scale text that is not a plain integer, such as "1:1250",
                                ' leaves the centre's scale as it was.
                                If Integer.TryParse(strScale, newscale) Then
                                    nCentre.scale = newscale
                                End If

                            End If

                            ' add the pageNumber if the page number is added as a string
                            If Not String.IsNullOrWhiteSpace(strID) Then

                                Dim newNo As Integer = 0

                                ' A page id that does not parse leaves pageNo as it was.
                                If Integer.TryParse(strID, newNo) Then
                                    nCentre.pageNo = newNo
                                End If

                            End If
                            gvars.centres.Add(nCentre)

                        End If

                    End While

                    str.Close()


                    ' The warning about differing templates comes once, after all records are
                    ' read, and names the first record's template.
                    If bMultipleTemplates Then
                        _gisDesktop.ShowUI(ResourceStrings.GetString(-268129243), String.Format(ResourceStrings.GetString(-268138587), firstTemplate))
                    End If

                Catch ex As Exception
                    _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), String.Format(ResourceStrings.GetString(-268138992), ex.Message))
                Finally
                    If str IsNot Nothing Then
                        ' This runs after both a normal read and a failure, so the reader is
                        ' closed in every case.
                        str.Close()
                    End If
                End Try

            Else
                ' Any other file extension is reported as unsupported, and centres stays empty.
                _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), ResourceStrings.GetString(-268138795))
            End If
        End If
    End Sub
End Class
