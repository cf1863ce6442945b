' Plans and runs a multi-page plot built from a list of page centres. LoadPlotSetup places the
' print template in a scratch document to measure it and reads the photo size and the PPI and book
' label lists. It then builds the centres, through BuildCentreGrid for the view or selection
' extent, or passes user grids to LoadGridFile. RunPlot walks BookPlotter.gvars.centres, can drop
' pages with no data, moves the map to each centre, sets scale and sheet labels, and exports SWD,
' PDF or JPEG, optionally merging the PDFs. The centres, print scale and options shared through
' BookPlotter.gvars must be in place before RunPlot runs.
Option Explicit On

Imports Talbenor.SIS.GisLink.Library
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Partial Public Class FormBookPlotter
   Inherits Form

#Region "Instance Variables"
#End Region

#Region "Private Methods"

   ''' <summary>
   ''' Plots one page for each centre not marked skip, in list order. pageNumber counts only plotted
   ''' pages, while rowIndex counts every centre, so the two drift apart once a centre is skipped.
   ''' rowIndex is what LabelAdjacent, ShadeOverlaps and the PDF parameters receive. A cancel
   ''' request or a failed export stops the run after the current centre's cleanup, and the closing
   ''' steps after the loop still run.
   ''' </summary>
   Private Sub RunPlot()

      ' Holds only PDFs that exported without error; these are the inputs to the merge step.
      Dim pdfFiles As New List(Of String)
      ' Stays -1 unless the index grid is created, and it is read again only under the same check
      ' at the end.
      Dim indexOverlay As Integer = -1
      BookLabelGrid().Visible = False
      BookLabelGridLabel().Visible = False

      ' The filter to put back on the PPI overlay after each page-per-item page; empty when
      ' reading it threw.
      Dim savedFilter As String = String.Empty
      ' Overlay count before any page runs. Per-page cleanup removes every overlay at or above
      ' this index, so overlays that existed at the start survive.
      Dim overlayCount As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.GetString(-268129033))

      PlotProgressBar().Visible = True
      ProgressStepLabel().Visible = True

      ' The pre-scan marks centres whose page area holds no data as skip, so they are neither
      ' plotted nor numbered. Page-per-item centres are never scanned.
      If PagesWithDataOption().Checked = True And BookPlotter.gvars.extentOption <> ExtentOption.PagePerItem Then

         Dim minX As Double, minY As Double, maxX As Double, maxY As Double

         PlotProgressBar().Maximum = BookPlotter.gvars.numPagesCalculated()
         PlotProgressBar().Value = 0

         For Each centre As CentrePoint In BookPlotter.gvars.centres

            ProgressStepLabel().Text = ResourceStrings.GetString(-268136523)
            Application.DoEvents()

            ' The page rectangle is the centre plus or minus half the page size; e.g. centre (500,
            ' 300) with size 200 x 100 gives 400,250 to 600,350.
            minX = centre.centreX - (centre.xSize / 2)
            minY = centre.centreY - (centre.ySize / 2)
            maxX = centre.centreX + (centre.xSize / 2)
            maxY = centre.centreY + (centre.ySize / 2)

            If ScanOverlays(minX, minY, maxX, maxY) = False Then centre.skip = True

            ' The guard keeps Value from passing Maximum, which would make the ProgressBar throw.
            If PlotProgressBar().Value < PlotProgressBar().Maximum Then

               PlotProgressBar().Value = PlotProgressBar().Value + 1

            End If

         Next

      End If

      ' Maximum is reset for the plotting phase: one step per calculated page, plus one each for
      ' the index grid and the merge.
      PlotProgressBar().Maximum = BookPlotter.gvars.numPagesCalculated()

      If IndexGridCheck().Checked = True Then

         PlotProgressBar().Maximum = PlotProgressBar().Maximum + 1

      End If

      If PdfMergeCheck().Checked = True Then

         PlotProgressBar().Maximum = PlotProgressBar().Maximum + 1

      End If

      PlotProgressBar().Value = 0


      If IndexGridCheck().Checked = True Then

         ProgressStepLabel().Text = ResourceStrings.GetString(-268136862)
         Application.DoEvents()

         ' The index grid is made before the plot document, and its overlay index is kept so a
         ' property can be set on it once plotting ends.
         indexOverlay = CreateIndexGrid()

         If PlotProgressBar().Value < PlotProgressBar().Maximum Then

            PlotProgressBar().Value = PlotProgressBar().Value + 1

         End If

         Application.DoEvents()

      End If

      ProgressStepLabel().Text = ResourceStrings.GetString(-268136951)
      Application.DoEvents()

      ' Starts the plot document; the projection and template placed next apply to it.
      _gisDesktop.Compose()
      _gisDesktop.SwdNew()
      _gisDesktop.SetViewPrj(ResourceStrings.GetString(-268136941))

      If (BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid) And (_isXmlGrid = False) Then

         'calculate the print scale from the proportions of the photo and the user grid cell
         Dim photoRatio As Double
         Dim cellRatio As Double

         ' Example: photo 200 x 100 (ratio 2) and cell 400 x 300 (ratio 1.33) take the height
         ' branch, giving 300 / 100 = 3, so the scaled photo, 600 x 300, covers the cell on both
         ' axes.
         photoRatio = BookPlotter.gvars.photoWidth / BookPlotter.gvars.photoHeight
         cellRatio = BookPlotter.gvars.userGridCellWidth / BookPlotter.gvars.userGridCellHeight

         If photoRatio > cellRatio Then
            BookPlotter.gvars.printScale = CStr(BookPlotter.gvars.userGridCellHeight / BookPlotter.gvars.photoHeight)
         Else
            BookPlotter.gvars.printScale = CStr(BookPlotter.gvars.userGridCellWidth / BookPlotter.gvars.photoWidth)
         End If

         'adjust the print scale to that the print template will cover the increased cell size determined 
         'by the overwrap or overlap value
         If CInt(BookPlotter.gvars.printOverlap) = 50 Then
            ' An overlap of 50 would make the divisor in the next branch, 100 - 2 x 50, zero, so
            ' this case doubles the scale instead.
            BookPlotter.gvars.printScale = CStr(CDbl(BookPlotter.gvars.printScale) * 2)
         ElseIf CInt(BookPlotter.gvars.printOverlap) <> 0 Then
            ' Example: scale 3 with overlap 10 becomes 3 / 80 x 100 = 3.75; an overlap of 0 leaves
            ' the scale unchanged.
            BookPlotter.gvars.printScale = CStr((CDbl(BookPlotter.gvars.printScale) / (100 - (CInt(BookPlotter.gvars.printOverlap) * 2))) * 100)
         End If

      End If

      ' The other modes place the template once here; page-per-item places it afresh for each page
      ' inside the loop.
      If BookPlotter.gvars.extentOption <> ExtentOption.PagePerItem Then

         _gisDesktop.PlacePrintTemplate(BookPlotter.gvars.printTemplate, 0, CDbl(BookPlotter.gvars.printScale))

      End If


      GetOverlayButton().Visible = True

      Dim pageNumber As Integer = 0
      Dim rowIndex As Integer = 0
      ' Set by cancel or a failed export; the loop exits only after the current centre's cleanup
      ' at PAGE_DONE.
      Dim stopAfterPage As Boolean = False

      For Each centre As CentrePoint In BookPlotter.gvars.centres

         ' Page-per-item rebuilds the plot document for every centre. It closes the current one,
         ' applies this item's filter or background to the source overlays, then opens a new
         ' document and places the template at the global print scale.
         If BookPlotter.gvars.extentOption = ExtentOption.PagePerItem Then
            _gisDesktop.SwdClose(0)
            _plotter.Takeover(_gisDesktop)
            If IsDocumentOpen(String.Empty) = False Then _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), ResourceStrings.GetString(-268136897))
            'capture existing overlay filters on target overlays
            Try
               ' savedFilter takes the same named filter passed to GetOverlayFilter, or empty if
               ' that call threw.
               _gisDesktop.GetOverlayFilter(centre.ppiOverlayNo, ResourceStrings.GetString(-268136729))
               savedFilter = ResourceStrings.GetString(-268136729)
            Catch
               savedFilter = String.Empty
            End Try
            ' With a PPI list named, its first item decides the filter: its evaluated value when
            ' not empty, otherwise its element id. Either is formatted into the same named
            ' property filter.
            If String.IsNullOrWhiteSpace(centre.ppiItemListName) = False Then
               _gisDesktop.OpenList(centre.ppiItemListName, 0)
               Dim ppiValue As String = CStr(_gisDesktop.Evaluate(0, 0, ResourceStrings.GetString(-268136801)))
               If ppiValue = String.Empty Then
                  Dim elementId As Integer
                  elementId = _gisDesktop.GetInt(0, 0, ResourceStrings.GetString(-268137139))
                  _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268137128), String.Format(ResourceStrings.GetString(-268137103), elementId))
               Else
                  _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268137128), String.Format(ResourceStrings.GetString(-268137216), ppiValue))
               End If
            End If

            ' Filter-item mode applies that filter to the PPI overlay itself.
            If PpiFilterItemOption().Checked = True Then

               If centre.ppiItemListName <> String.Empty Then
                  _gisDesktop.SetOverlayFilter(centre.ppiOverlayNo, ResourceStrings.GetString(-268137128))
               End If

            ElseIf PpiBackgroundOption().Checked = True Then

               If centre.ppiItemListName <> String.Empty Then
                  ' Background mode appends a new overlay at an index equal to the current count,
                  ' holding one large filled rectangle. A filtered copy of the PPI overlay goes at
                  ' the next index.
                  Dim newOverlay As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.GetString(-268129033))
                  _gisDesktop.CreateInternalOverlay(ResourceStrings.GetString(-268137195), newOverlay)
                  _gisDesktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), newOverlay)
                  If BookPlotter.gvars.axesAreSpherical = True Then
                     ' Spherical axes cover the whole globe in radians, plus or minus pi by plus
                     ' or minus pi/2. Otherwise the rectangle spans 1,000,000 units each way from
                     ' the centre.
                     _gisDesktop.CreateRectangle(-3.14159265, -1.570796325, 3.14159265, 1.570796325)
                  Else
                     _gisDesktop.CreateRectangle(centre.centreX - 1000000, centre.centreY - 1000000, centre.centreX + 1000000, centre.centreY + 1000000)
                  End If
                  _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268131274))
                  Dim backgroundBrush As String = String.Format(ResourceStrings.GetString(-268137160), BackgroundColourBox().Value)
                  _gisDesktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), backgroundBrush)
                  _gisDesktop.UpdateItem()
                  ' The locus is the page rectangle grown by one unit on each side, and it limits
                  ' the filtered copy to that area.
                  _gisDesktop.CreateRectLocus(ResourceStrings.GetString(-268137054), centre.centreX - (centre.xSize / 2) - 1, centre.centreY - (centre.ySize / 2) - 1, centre.centreX + (centre.xSize / 2) + 1, centre.centreY + (centre.ySize / 2) + 1)
                  'hard code all-over   
                  _gisDesktop.ChangeLocusTestMode(ResourceStrings.GetString(-268137054), 2, 2)
                  _gisDesktop.CreateFilteredOverlay(centre.ppiOverlayNo, newOverlay + 1, String.Empty, ResourceStrings.GetString(-268137054))
                  _gisDesktop.SetOverlayFilter(newOverlay + 1, ResourceStrings.GetString(-268137128))
               End If

            End If

            _gisDesktop.Compose()
            _gisDesktop.SwdNew()
            _gisDesktop.SetViewPrj(ResourceStrings.GetString(-268136941))
            _gisDesktop.PlacePrintTemplate(BookPlotter.gvars.printTemplate, 0, CDbl(BookPlotter.gvars.printScale))

         End If

         ' Runs for every centre, skipped ones included.
         TryOpenNamedList(_gisDesktop)

         If centre.skip = False Then

            pageNumber = pageNumber + 1

            PageProgressLabel().Text = ResourceStrings.GetString(-268137395) & CStr(pageNumber) & ResourceStrings.GetString(-268137383) & CStr(BookPlotter.gvars.numPagesCalculated())

            PageProgressLabel().Visible = True


            ' Cancel is only seen between pages, after DoEvents has let the button click run.
            ' Cancelling here runs the page cleanup and then the closing steps after the loop.
            If _cancelRequested = True Then

               stopAfterPage = True
               GoTo PAGE_DONE

            Else

               Application.DoEvents()

               DesktopExtensions.CentreMapOn(_gisDesktop, centre.centreX, centre.centreY)


               _gisDesktop.UpdateItem()

               Select Case BookPlotter.gvars.extentOption

                  Case ExtentOption.UserDefinedGrid


                     ' A per-centre scale is applied only for XML grid files with a
                     ' positive scale. Otherwise the scale from template placement stands.
                     If (_isXmlGrid = True) AndAlso (centre.scale > 0) Then

                        _gisDesktop.SetFlt(0, 0, ResourceStrings.GetString(-268137388), centre.scale)
                        _gisDesktop.SetFlt(0, 0, ResourceStrings.GetString(-268137369), centre.scale)
                        _gisDesktop.UpdateItem()

                     End If

                     ' User grids label the sheet with the alternative reference indexed by the
                     ' centre's userMatrix.
                     SetSheetNumber(pageNumber, BookPlotter.gvars.numPagesCalculated(), BookPlotter.gvars.altPageRef(centre.userMatrix))

                     If _isXmlGrid = False Then

                        ' LabelAdjacent is not called for XML grids.
                        LabelAdjacent(rowIndex, String.Empty)

                     End If

                     GoTo TIDY_UP

                  Case ExtentOption.PagePerItem

                     ' A computed scale of 0 falls back to the global print scale.
                     Dim pageScale As Double = CalculateScale(centre.xSize, centre.ySize)

                     If pageScale = 0 Then

                        pageScale = CDbl(BookPlotter.gvars.printScale)

                     End If

                     _gisDesktop.SetFlt(0, 0, ResourceStrings.GetString(-268137388), pageScale)

                     ' The second scale property follows the page scale only when the variable
                     ' threshold flag is set.
                     If BookPlotter.gvars.PpiVariableThreshold = True Then
                        _gisDesktop.SetFlt(0, 0, ResourceStrings.GetString(-268137369), pageScale)
                        _gisDesktop.UpdateItem()
                     End If

                     SetSheetNumber(pageNumber, BookPlotter.gvars.numPagesCalculated(), String.Empty)
                     ApplyAttributePairs(centre.ppiAttributes)
                     GoTo TIDY_UP

                  Case ExtentOption.CurrentViewExtent, ExtentOption.SelectedItems

                     SetSheetNumber(pageNumber, BookPlotter.gvars.numPagesCalculated(), String.Empty)
                     LabelAdjacent(rowIndex, String.Empty)

                     GoTo TIDY_UP

               End Select
            End If

' Every plotted page comes through these steps whatever its mode; cancelled pages jump past them.
TIDY_UP:

            ReplaceOverlayExpressions(_gisDesktop)

            UpdateLabelsFromGrid()

            If IndexGridCheck().Checked = True Then

               CreateKeymap(String.Empty)

            End If

            _gisDesktop.OpenList(ResourceStrings.GetString(-268137458), 0)

            ' Shading needs the checkbox, an overlap other than that resource value, and a mode
            ' other than page-per-item.
            If OverlapShadingCheck().Checked = True And BookPlotter.gvars.printOverlap <> ResourceStrings.GetString(-268130905) And BookPlotter.gvars.extentOption <> ExtentOption.PagePerItem Then

               _gisDesktop.OpenList(ResourceStrings.GetString(-268137458), 0)

               ShadeOverlaps(rowIndex)

            End If

            _gisDesktop.OpenList(ResourceStrings.GetString(-268137458), 0)

            If SwdCheck().Checked = True Then

               _gisDesktop.SwdSaveAs(BuildPageLabel(centre, pageNumber, SwdFolderBox().Text, ResourceStrings.GetString(-268137442)))

            End If

            If PdfCheck().Checked = True Then

               Dim pdfFileName As String

               pdfFileName = BuildPageLabel(centre, pageNumber, PdfFolderBox().Text, ResourceStrings.GetString(-268137431))

               ' Options are the template paper size and the chosen DPI, joined by a separator
               ' from resources.
               Dim pdfOptions As String = (BookPlotter.gvars.printTemplatePaperSize & ResourceStrings.GetString(-268137436) & PdfDpiCombo().Text)

               ' The parameter string carries rowIndex, then a closing quote and a comma, then a
               ' colour or monochrome setting and, optionally, a page label setting.
               Dim pdfParameters As New Text.StringBuilder(ResourceStrings.GetString(-268137412))

               pdfParameters.Append(CStr(rowIndex))
               pdfParameters.Append(""""c)
               pdfParameters.Append(","c)
               pdfParameters.Append(ResourceStrings.GetString(-268137280))

               If MonochromeCheck().Checked = True Then

                  pdfParameters.Append(ResourceStrings.GetString(-268137244))

               Else

                  pdfParameters.Append(ResourceStrings.GetString(-268137330))

               End If

               If PdfPageLabelCheck().Checked = True Then

                  pdfParameters.Append(ResourceStrings.GetString(-268137303))

                  _gisDesktop.OpenList(ResourceStrings.GetString(-268137458), 0)
                  ' Label precedence: an alternative reference at pageNumber replaces the default
                  ' page text. For user grids, the centre's userMatrix reference, or else the bare
                  ' userMatrix number, replaces both.
                  Dim pageLabel As String = ResourceStrings.GetString(-268137395) & CStr(pageNumber)

                  If BookPlotter.gvars.altPageRef(pageNumber) <> String.Empty Then

                     pageLabel = BookPlotter.gvars.altPageRef(pageNumber)

                  End If

                  If BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid Then

                     If BookPlotter.gvars.altPageRef(centre.userMatrix) = String.Empty Then

                        pageLabel = CStr(centre.userMatrix)

                     Else

                        pageLabel = BookPlotter.gvars.altPageRef(centre.userMatrix)

                     End If

                  End If

                  Dim datasetId As Integer = _gisDesktop.GetDataset()

                  ' Writes the label into each overlay whose dataset id matches the current
                  ' dataset, scanning the overlay count as it stands now.
                  For objectIndex As Integer = 0 To _gisDesktop.GetInt(4, 0, ResourceStrings.GetString(-268129033)) - 1

                     If _gisDesktop.GetInt(5, objectIndex, ResourceStrings.GetString(-268137289)) = datasetId Then

                        _gisDesktop.SetStr(5, objectIndex, ResourceStrings.GetString(-268129176), pageLabel)

                     End If

                  Next

               End If

               Try

                  _gisDesktop.ExportPdf(pdfFileName, pdfOptions, pdfParameters.ToString)
                  ' Added only after a successful export, so a failed file never reaches the
                  ' merge.
                  pdfFiles.Add(pdfFileName)

               Catch Ex As Exception

                  ' A failed PDF stops further pages; this page's JPEG export and progress step
                  ' are skipped.
                  MsgBox(Ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137640))
                  stopAfterPage = True
                  GoTo PAGE_DONE

               End Try

            End If


            If JpegCheck().Checked = True Then

               Dim jpegFileName As String

               jpegFileName = BuildPageLabel(centre, pageNumber, JpegFolderBox().Text, ResourceStrings.GetString(-268137627))

               Try

                  ' A non-numeric width or height makes CInt throw inside this Try, so it is
                  ' reported like a failed export.
                  _gisDesktop.ExportJpeg(jpegFileName, CInt(JpegWidthBox().Text), CInt(JpegHeightBox().Text))

               Catch Ex As Exception

                  MsgBox(Ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137616))
                  ' As for a failed PDF, the page is tidied up before the remaining pages stop.
                  stopAfterPage = True
                  GoTo PAGE_DONE

               End Try

            End If


            If PlotProgressBar().Value < PlotProgressBar().Maximum Then

               PlotProgressBar().Value = PlotProgressBar().Value + 1

            End If

            Application.DoEvents()

         End If

PAGE_DONE:
         ' Every centre reaches this point, skipped and cancelled ones included, so rowIndex
         ' counts list positions, not plotted pages.
         rowIndex = rowIndex + 1

         ' Per-page cleanup applies only to option 3 with an item display chosen and a PPI list
         ' named. These are the pages that added filters or overlays.
         If BookPlotter.gvars.extentOption = ExtentOption.PagePerItem And (PpiBackgroundOption().Checked = True Or PpiFilterItemOption().Checked = True) Then

            If centre.ppiItemListName <> String.Empty Then

               ' The GUID is written to a document property and later passed to IsDocumentOpen
               ' after the second takeover. That property is removed after the loop.
               Dim sessionId As String = System.Guid.NewGuid.ToString
               _gisDesktop.SetStr(4, 0, ResourceStrings.GetString(-268131717), sessionId)

               _plotter.Takeover(_gisDesktop)

               If IsDocumentOpen(String.Empty) = True Then

                  ' Puts back the filter captured at the start of this page.
                  _gisDesktop.SetOverlayFilter(centre.ppiOverlayNo, savedFilter)

                  Dim currentOverlayCount As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.GetString(-268129033))

                  If currentOverlayCount > overlayCount Then

                     ' Removing at the same index each time works because later overlays shift
                     ' down; e.g. a baseline of 5 and a count of 7 removes index 5 twice.
                     For removeIndex As Integer = 0 To currentOverlayCount - overlayCount - 1

                        _gisDesktop.RemoveOverlay(overlayCount)

                     Next

                  End If

                  _plotter.Takeover(_gisDesktop)

                  If IsDocumentOpen(sessionId) = False Then

                     _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), ResourceStrings.GetString(-268137698))

                  End If

               Else

                  _gisDesktop.ShowUI(ResourceStrings.GetString(-268136913), ResourceStrings.GetString(-268136897))

               End If

            End If

         End If

         If stopAfterPage = True Then Exit For

      Next

      ' Pages are appended in export order. A source file that fails to open is reported and left
      ' out, and the merge goes on.
      If PdfMergeCheck().Checked = True Then

         If pdfFiles.Count > 0 Then

            ProgressStepLabel().Text = ResourceStrings.GetString(-268137507)
            Dim mergedFileName As String = PdfFolderBox().Text & ResourceStrings.GetString(-268137499)
            Dim mergedDocument As New PdfDocument

            For Each pdfFile As String In pdfFiles

               Try
                  Dim sourceDocument As PdfDocument = PdfReader.Open(pdfFile, PdfDocumentOpenMode.Import)

                  For pageIndex As Integer = 0 To sourceDocument.PageCount - 1

                     Dim page As PdfPage = sourceDocument.Pages(pageIndex)
                     mergedDocument.Pages.Add(page)

                  Next

               Catch ex As Exception

                  MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137591))

               End Try

            Next

            ' Single PDFs are deleted only after the merged file saves. An error while saving or
            ' deleting is reported, and any files not yet deleted stay on disk.
            Try

               mergedDocument.Save(mergedFileName)

               For Each pdfFile As String In pdfFiles

                  System.IO.File.Delete(pdfFile)

               Next

            Catch ex As Exception

               MsgBox(ex.Message, MsgBoxStyle.Exclamation, ResourceStrings.GetString(-268137574))

            End Try

            ' Clearing the list means no later step in this run touches the deleted files.
            pdfFiles.Clear()

         End If

         ' The merge step counts toward the progress bar even when there were no files to merge.
         If PlotProgressBar().Value < PlotProgressBar().Maximum Then

            PlotProgressBar().Value = PlotProgressBar().Value + 1

         End If

         Application.DoEvents()

      End If

      ' Closes the plot document before the session property and index grid are finished off.
      _gisDesktop.SwdClose(0)
      _plotter.Takeover(_gisDesktop)

      ' Removes the session property written during page-per-item cleanup.
      If IsDocumentOpen(String.Empty) = True Then _gisDesktop.RemoveProperty(4, 0, ResourceStrings.GetString(-268131717))

      If IndexGridCheck().Checked = True Then

         _gisDesktop.SetInt(5, indexOverlay, ResourceStrings.GetString(-268137559), 3)

      End If

      ' Empties the centres so the next run starts from a fresh list.
      BookPlotter.gvars.clearCentres(_gisDesktop)

   End Sub

   ''' <summary>
   ''' Prepares a run. It resets the label lists, measures the template in a scratch document, reads
   ''' the photo size and the PPI and book labels, and fills the centres according to the extent
   ''' option. It then closes the scratch document and blocks the wizard's Next step if no document
   ''' is open afterwards.
   ''' </summary>
   Private Sub LoadPlotSetup()
      Dim extent As String = String.Empty

      BookPlotter.gvars.ppiProperties.Clear()
      BookPlotter.gvars.bookLabels.Clear()

      ' extent is only used by the BuildCentreGrid call below; modes not listed here leave it
      ' empty.
      Select Case BookPlotter.gvars.extentOption

         Case ExtentOption.CurrentViewExtent

            extent = _gisDesktop.GetDisplayExtent()

         Case ExtentOption.SelectedItems

            ' The selection becomes a temporary list only to read its extent, and the list is
            ' emptied straight after.
            _gisDesktop.CreateListFromSelection(ResourceStrings.GetString(-268137544))
            extent = _gisDesktop.GetListExtent(ResourceStrings.GetString(-268137544))
            _gisDesktop.EmptyList(ResourceStrings.GetString(-268137544))

      End Select


      'this code requries that the photos be oriented so that the matrix is drawn from the top downwards
      _gisDesktop.Compose()
      _gisDesktop.SwdNew()
      _gisDesktop.SetViewPrj(ResourceStrings.GetString(-268136941))

      ' An empty print scale takes a default from resources before CDbl converts it for template
      ' placement.
      If BookPlotter.gvars.printScale = String.Empty Then BookPlotter.gvars.printScale = ResourceStrings.GetString(-268137545)
      _gisDesktop.PlacePrintTemplate(BookPlotter.gvars.printTemplate, 0, CDbl(BookPlotter.gvars.printScale))
      Dim templateDatasetExtent As String = DesktopExtensions.GetDatasetExtentOrEmpty(_gisDesktop, 0)

      ' Without a dataset 0 extent the template can't be measured, so setup stops here.
      If templateDatasetExtent = String.Empty Then
         MsgBox(ResourceStrings.GetString(-268137905), MsgBoxStyle.Critical, BookPlotter.gvars.appTitle)
         Exit Sub
      End If

      Dim minX As Double, minY As Double, minZ As Double
      Dim maxX As Double, maxY As Double, maxZ As Double

      DesktopExtensions.TrySplitExtent(_gisDesktop, minX, minY, minZ, maxX, maxY, maxZ, templateDatasetExtent)
      ' The portrait flag is only ever cleared here, when the template is wider than tall, and
      ' never set to True.
      If (maxX - minX) > (maxY - minY) Then BookPlotter.gvars.printTemplateIsPortrait = False
      TryOpenNamedList(_gisDesktop)

      Dim templateExtent As String = DesktopExtensions.GetPhotoWorldCorners(_gisDesktop)

      ' Photo width and height are read from the item opened by TryOpenNamedList, and RunPlot uses
      ' them to derive the user grid scale.
      BookPlotter.gvars.photoWidth = _gisDesktop.GetFlt(0, 0, ResourceStrings.GetString(-268137863))
      BookPlotter.gvars.photoHeight = _gisDesktop.GetFlt(0, 0, ResourceStrings.GetString(-268137868))

      If (BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid) Then

         ' A multi-grid setup shows a message and loads no grid file.
         If BookPlotter.gvars.IsMultiGrid() Then

            MsgBox(ResourceStrings.GetString(-268137969), MsgBoxStyle.OkOnly, Nothing)

         Else

            LoadGridFile()

         End If

      ElseIf BookPlotter.gvars.extentOption = ExtentOption.PagePerItem Then

         Dim ppiLabel As String
         _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268137921), ResourceStrings.GetString(-268137748))
         ' Scan returns a count, so subtracting one gives the last index; a count of 0 makes the
         ' loop run no times.
         Dim lastPpiItem As Integer = _gisDesktop.Scan(ResourceStrings.GetString(-268137856), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268137921), String.Empty) - 1

         For itemIndex As Integer = 0 To lastPpiItem

            'get the extents for each 
            _gisDesktop.OpenList(ResourceStrings.GetString(-268137856), itemIndex)
            ppiLabel = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268137833))

            ' The first four characters are dropped, e.g. abcdWidth gives Width. Labels of four
            ' characters or fewer add nothing.
            If ppiLabel.Length > 4 Then

               Dim ppiProperty As String = ppiLabel.Substring(4, ppiLabel.Length - 4)
               BookPlotter.gvars.ppiProperties.Add(ppiProperty)

            End If

         Next

         _gisDesktop.EmptyList(ResourceStrings.GetString(-268137856))

      Else
         ' Current-view and selected-items modes tile the extent with cells the size of the
         ' photo's world corners.
         BuildCentreGrid(extent, templateExtent)
      End If

      _gisDesktop.CreatePropertyFilter(ResourceStrings.GetString(-268137819), ResourceStrings.GetString(-268138159))
      Dim lastBookItem As Integer = _gisDesktop.Scan(ResourceStrings.GetString(-268138122), ResourceStrings.GetString(-268137825), ResourceStrings.GetString(-268137819), String.Empty) - 1

      For itemIndex As Integer = 0 To lastBookItem
         _gisDesktop.OpenList(ResourceStrings.GetString(-268138122), itemIndex)
         Dim bookLabel As String = _gisDesktop.GetStr(0, 0, ResourceStrings.GetString(-268137833))

         ' As for PPI labels, but five characters are dropped and shorter labels are ignored.
         If bookLabel.Length > 5 Then

            BookPlotter.gvars.bookLabels.Add(bookLabel.Substring(5, bookLabel.Length - 5))

         End If

      Next

      _gisDesktop.EmptyList(ResourceStrings.GetString(-268138122))

      _gisDesktop.SwdClose(0)
      _plotter.Takeover(_gisDesktop)

      If IsDocumentOpen(String.Empty) = False Then
         _gisDesktop.ShowUI(ResourceStrings.GetString(-268129243), String.Format(ResourceStrings.GetString(-268138233), BuildWarningMessage()))
         FinishPage().AllowNext = False
      End If

      _gisDesktop.Redraw(2)

   End Sub

   ''' <summary>
   ''' Tiles matrixExtent with cells the size of cellExtent, spaced closer by the overlap percentage
   ''' so that neighbours overlap. Rows run down from the grid's maximum Y and columns run right
   ''' from its minimum X. Each cell's centre is appended to BookPlotter.gvars.centres.
   ''' </summary>
   Private Sub BuildCentreGrid(ByVal matrixExtent As String, ByVal cellExtent As String)

      'get the dimensions of the original extent
      BookPlotter.gvars.clearCentres(_gisDesktop)

      BookPlotter.gvars.alternativePageReferences.Clear()

      'iterate through the alternative user matrix to determine the maximum and minimum extents
      Dim gridMinX As Double
      Dim gridMinY As Double
      Dim gridMinZ As Double
      Dim gridMaxX As Double
      Dim gridMaxY As Double
      Dim gridMaxZ As Double

      Dim cellMinX As Double
      Dim cellMinY As Double
      Dim cellMinZ As Double
      Dim cellMaxX As Double
      Dim cellMaxY As Double
      Dim cellMaxZ As Double

      DesktopExtensions.TrySplitExtent(_gisDesktop, cellMinX, cellMinY, cellMinZ, cellMaxX, cellMaxY, cellMaxZ, cellExtent)   'target extent
      DesktopExtensions.TrySplitExtent(_gisDesktop, gridMinX, gridMinY, gridMinZ, gridMaxX, gridMaxY, gridMaxZ, matrixExtent)  'outer matrix


      Dim cellWidth As Double
      Dim cellHeight As Double

      cellWidth = cellMaxX - cellMinX
      cellHeight = cellMaxY - cellMinY

      Dim gridWidth As Double
      Dim gridHeight As Double

      gridWidth = gridMaxX - gridMinX
      gridHeight = gridMaxY - gridMinY


      Dim stepX As Double
      Dim stepY As Double

      'alter the user cell size by the printoverlap variable if it has been set
      stepX = cellWidth - (cellWidth * CDbl(BookPlotter.gvars.printOverlap) / 100)
      stepY = cellHeight - (cellHeight * CDbl(BookPlotter.gvars.printOverlap) / 100)

      ' The column count is the ceiling of width over step; e.g. 1000 / 270 = 3.7 gives 4, while
      ' 1000 / 250 = 4 stays 4.
      BookPlotter.gvars.matrixWidth = IIf((gridWidth / stepX) = Int(gridWidth / stepX), Int(gridWidth / stepX), Int(gridWidth / stepX + 1))
      BookPlotter.gvars.matrixHeight = IIf((gridHeight / stepY) = Int(gridHeight / stepY), Int(gridHeight / stepY), Int(gridHeight / stepY + 1))

      ' The sizes are multiplied as Long so the product can't overflow. Over 32767 cells, a
      ' warning is shown and the method leaves with the centre list empty.
      If CLng(BookPlotter.gvars.matrixWidth) * CLng(BookPlotter.gvars.matrixHeight) > 32767 Then

         Dim message As New System.Text.StringBuilder(ResourceStrings.GetString(-268138192))
         message.Append(ResourceStrings.GetString(-268130585))
         message.Append(CStr(BookPlotter.gvars.matrixWidth))
         message.Append(ResourceStrings.GetString(-268138029))
         message.Append(CStr(BookPlotter.gvars.matrixHeight))
         message.Append(ResourceStrings.GetString(-268130585))
         message.Append(ResourceStrings.GetString(-268138003))

         MsgBox(message.ToString, MsgBoxStyle.Exclamation, BookPlotter.gvars.appTitle)
         Exit Sub

      End If

      'create the additional photo if the overlap value has been set
      Dim totalWidth As Double
      Dim totalHeight As Double

      totalWidth = stepX * BookPlotter.gvars.matrixWidth
      totalHeight = stepY * BookPlotter.gvars.matrixHeight


      Dim offsetX As Double
      Dim offsetY As Double

      ' The tiled area overshoots the grid, and alignment decides where that overshoot goes; an
      ' unmatched value leaves the offset at 0.
      If BookPlotter.gvars.horizontalGridAlignment = GridAlign.Centre Then

         ' Example: 4 steps of 270 cover 1080 against a 1000-wide grid, so centring shifts left by
         ' 40.
         offsetX = (totalWidth - gridWidth) / 2

      ElseIf BookPlotter.gvars.horizontalGridAlignment = GridAlign.Left Then

         offsetX = 0

      ElseIf BookPlotter.gvars.horizontalGridAlignment = GridAlign.Right Then

         ' Right alignment adds one overlap width; with the figures above, 1080 - 1000 + 30 = 110.
         offsetX = totalWidth - gridWidth + (cellWidth * CDbl(BookPlotter.gvars.printOverlap) / 100)

      End If

      If BookPlotter.gvars.verticalGridAlignment = GridAlign.Middle Then

         offsetY = (totalHeight - gridHeight) / 2

      ElseIf BookPlotter.gvars.verticalGridAlignment = GridAlign.Top Then

         offsetY = 0

      ElseIf BookPlotter.gvars.verticalGridAlignment = GridAlign.Bottom Then

         offsetY = totalHeight - gridHeight + (cellHeight * CDbl(BookPlotter.gvars.printOverlap) / 100)

      End If

      For row As Integer = 1 To BookPlotter.gvars.matrixHeight

         For column As Integer = 1 To BookPlotter.gvars.matrixWidth

            ' Example: gridMinX 0, offsetX 40, cellWidth 300 and step 270 put column 1's centre at
            ' 110 and column 2's at 380. Y goes the same way downward from gridMaxY.
            Dim centre As New CentrePoint
            'create a table of centres upon which to create overlays

            centre.centreX = gridMinX - offsetX + ((column - 1) * stepX) + cellWidth / 2
            centre.centreY = gridMaxY + offsetY - ((row - 1) * stepY) - cellHeight / 2
            centre.xSize = cellWidth
            centre.ySize = cellHeight
            centre.skip = False

            ' Centres are appended row by row, left to right, so list order is reading order
            ' across the grid.
            BookPlotter.gvars.centres.Add(centre)

         Next

      Next

   End Sub

#End Region

End Class
