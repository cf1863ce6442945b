Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports SisHost
Imports Talbenor.BookPlotter
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' The book plot wizard, behind its product-licence check (which the stand-in refuses, see
''' LoaderTests): the form is made with a desktop as Book Plot makes it after that check, and each
''' page is filled in and passed with the wizard's own Next button.
''' </summary>
Public Class BookPlotTests

    <Fact>
    Public Sub PagePerSelectedItemExportsOnePdfEachAndMergesThem()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Parcels','items':[" &
            "{'type':'point','points':[[100,200]]},{'type':'point','points':[[500,200]]}]}]}"))
        host.Document.Selection.AddRange(host.Document.Overlays(0).Items)
        ' What SIS knows and the stand-in does not: the print templates, the placed template's
        ' extent on paper and each item's extent.
        host.Answers("GisNolCatalog$") = Function(a) "A4 Landscape"
        host.Answers("GisGetDatasetExtent$") = Function(a) "0,0,0,0.28,0.19,0"
        host.Answers("GisGetImplicitNolObject$") = Function(a) ""
        host.Answers("GisGetExtent$") = Function(a)
                                            Dim x As Double = host.Document.OpenItem.Points(0)(0)
                                            Return $"{x - 50},150,0,{x + 50},250,0"
                                        End Function
        ' The overlap values the settings file would list.
        BookPlotter.gvars.overlapValues.Add(10)

        Dim outDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim pageFiles = {1, 2}.Select(Function(n) outDir & Id(-268139916) & n & Id(-268137431)).ToArray()
        ' The stand-in exports nothing, so each page PDF that SIS would write is there beforehand.
        For Each file As String In pageFiles
            Using page As New PdfDocument()
                page.AddPage()
                page.Save(file)
            End Using
        Next

        Using boxes As New MessageBoxes()
            Dim form As New FormBookPlotter(host.NewDesktop(), CType(host.Programs(0), BookPlotter))
            form.Show()
            Application.DoEvents()
            Dim wizard As AeroWizard.WizardControl = Field(Of AeroWizard.WizardControl)(form, "WizardControl1")

            ' Extent: one page per item.
            Field(Of RadioButton)(form, "PagePerItemOption").Checked = True
            PressNext(wizard)
            ' Items: the selected ones, on the checked layer.
            Assert.Same(Field(Of Object)(form, "PpiLayersPage"), wizard.SelectedPage)
            Field(Of ListView)(form, "PpiLayerList").Items(0).Checked = True
            Field(Of RadioButton)(form, "SelectedItemsRadio").Checked = True
            PressNext(wizard)
            ' Template, scale and overlap.
            Field(Of ComboBox)(form, "PrintTemplateCombo").SelectedIndex = 0
            Field(Of ComboBox)(form, "PrintScaleCombo").Text = "1250"
            Field(Of ComboBox)(form, "PrintOverlapCombo").SelectedIndex = 0
            PressNext(wizard)
            ' Output: PDF pages into the folder, merged into one.
            Field(Of TextBox)(form, "PdfFolderBox").Text = outDir
            Field(Of CheckBox)(form, "PdfCheck").Checked = True
            Field(Of CheckBox)(form, "PdfMergeCheck").Checked = True
            PressNext(wizard)
            Assert.Same(Field(Of Object)(form, "FinishPage"), wizard.SelectedPage)
            Assert.Equal("2" & Id(-268138463), Field(Of Label)(form, "PageCountLabel").Text)
            PressNext(wizard)

            Assert.Empty(boxes.Texts)
            Assert.False(form.Visible)
        End Using

        Assert.Equal(pageFiles, host.Calls.Where(Function(c) c.StartsWith("Execute GisExportPdf(")).Select(Function(c) c.Split(""""c)(1)))
        Assert.Equal("1250", host.Document.Profile(Id(-268127915)))
        Using merged As PdfDocument = PdfReader.Open(outDir & Id(-268137499), PdfDocumentOpenMode.Import)
            Assert.Equal(2, merged.PageCount)
        End Using
        Assert.False(pageFiles.Any(Function(f) File.Exists(f)))
    End Sub

    <Fact>
    Public Sub EachPageIsCentredOnItsItem()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Parcels','items':[" &
            "{'type':'point','points':[[100,200]]},{'type':'point','points':[[500,200]]}]}]}"))
        ' The template's map frame, which SIS opens as a photo: here the open item, showing the
        ' world at its paper position plus (1000, 2000).
        host.Answers("GisGetStr$") = Function(a) If(CStr(a(2)) = Desktop.constOVINFO_MODE, Desktop.constOVMODE_STDPHOTO, host.Document.Answer("GisGetStr", a))
        host.Answers("GisGetPhotoWorldPos$") = Function(a) $"{CDbl(a(0)) + 1000},{CDbl(a(1)) + 2000},0"

        Assert.Empty(PlotPagePerItem(host))

        Assert.Equal({"Execute GisSetPhotoWorldCentre(100, 200, 0)", "Execute GisSetPhotoWorldCentre(500, 200, 0)"},
                     host.Calls.Where(Function(c) c.StartsWith("Execute GisSetPhotoWorldCentre(")))
    End Sub

    <Fact>
    Public Sub BackgroundPagesRemoveOnlyTheOverlaysTheyAdded()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Parcels','items':[" &
            "{'type':'point','points':[[100,200]]},{'type':'point','points':[[500,200]]}]}]}"))

        Assert.Empty(PlotPagePerItem(host,
            Sub(form)
                Field(Of RadioButton)(form, "PpiBackgroundOption").Checked = True
                ' What SIS keeps and the stand-in does not: the overlay count under its hidden
                ' name, and the name the wizard gave its map window, which each page's cleanup
                ' looks for.
                Dim window As String = Field(Of String)(form, "_defaultWindowName")
                host.Answers("GisGetInt&") = Function(a) If(CInt(a(0)) = 4 AndAlso CStr(a(2)) = Id(-268129033), host.Document.Overlays.Count, host.Document.Answer("GisGetInt", a))
                host.Answers("GisGetStr$") = Function(a) If(CInt(a(0)) = 4 AndAlso CStr(a(2)) = Id(-268131717), window, host.Document.Answer("GisGetStr", a))
            End Sub))

        ' Each page put one background overlay above Parcels and took it away again.
        Assert.Equal(2, host.Calls.Where(Function(c) c.StartsWith("Execute GisRemoveOverlay(")).Count())
        Assert.Equal({"Parcels"}, host.Document.Overlays.Select(Function(o) o.Name))
    End Sub

    <Fact>
    Public Sub GridAlignmentDialogPreviewsAndKeepsTheChosenAlignment()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Parcels','items':[{'type':'point','points':[[100,200]]}]}]}"))
        host.Document.Selection.AddRange(host.Document.Overlays(0).Items)
        host.Answers("GisNolCatalog$") = Function(a) "A4 Landscape"
        Dim previews As New List(Of Drawing.Image)

        Using boxes As New MessageBoxes(),
              form As New FormBookPlotter(host.NewDesktop(), CType(host.Programs(0), BookPlotter)),
              dialog As New WhenShown(Of FormGridAlignment)(
                Sub(f)
                    Dim preview As PictureBox = Field(Of PictureBox)(f, "PreviewBox")
                    previews.Add(preview.Image)
                    Field(Of ComboBox)(f, "HorizontalStyleCombo").SelectedIndex = 0
                    Field(Of ComboBox)(f, "VerticalStyleCombo").SelectedIndex = 0
                    previews.Add(preview.Image)
                    Field(Of Button)(f, "OkButton").PerformClick()
                End Sub)
            Dim wizard As AeroWizard.WizardControl = ToPlotSettings(form)
            Assert.Same(Field(Of Object)(form, "PlotSettingsPage"), wizard.SelectedPage)
            Field(Of Button)(form, "GridAlignmentButton").PerformClick()
            Assert.True(dialog.Shown)
            ' Left and Top, stored as 2 and 3: the page names that pair.
            Assert.Equal(Id(-268140503), Field(Of Label)(form, "GridAlignmentLabel").Text)
        End Using

        ' The preview shows an image when the dialog opens and after each choice.
        Assert.Equal(2, previews.Count)
        Assert.DoesNotContain(Nothing, previews)
    End Sub

    <Fact>
    Public Sub UserGridPlotSettingsNeedNoScale()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Parcels'}]}"))
        ' A grid file chosen before, which the form takes up again.
        host.Document.Profile(Id(-268127224)) = Path.GetTempFileName()
        host.Answers("GisNolCatalog$") = Function(a) "A4 Landscape"
        BookPlotter.gvars.overlapValues.Add(10)

        Using boxes As New MessageBoxes(),
              form As New FormBookPlotter(host.NewDesktop(), CType(host.Programs(0), BookPlotter))
            form.Show()
            Application.DoEvents()
            Dim wizard As AeroWizard.WizardControl = Field(Of AeroWizard.WizardControl)(form, "WizardControl1")
            ' Extent: the user grid; data layers: all pages.
            Field(Of RadioButton)(form, "UserGridOption").Checked = True
            PressNext(wizard)
            PressNext(wizard)
            ' The scale is hidden and empty; the overlap is picked last.
            Assert.False(Field(Of ComboBox)(form, "PrintScaleCombo").Visible)
            Field(Of ComboBox)(form, "PrintTemplateCombo").SelectedIndex = 0
            Field(Of ComboBox)(form, "PrintOverlapCombo").SelectedIndex = 0
            PressNext(wizard)
            Assert.Same(Field(Of Object)(form, "OutputsPage"), wizard.SelectedPage)
        End Using
    End Sub

    ''' <summary>
    ''' Book Plot as in the first case, one page per selected point of Parcels exported as a PDF
    ''' page, without the merge; beforeFinish sets what a case adds before Finish. Returns the
    ''' texts of the message boxes shown.
    ''' </summary>
    Private Shared Function PlotPagePerItem(host As Host, Optional beforeFinish As Action(Of FormBookPlotter) = Nothing) As List(Of String)
        host.Document.Selection.AddRange(host.Document.Overlays(0).Items)
        host.Answers("GisNolCatalog$") = Function(a) "A4 Landscape"
        host.Answers("GisGetDatasetExtent$") = Function(a) "0,0,0,0.28,0.19,0"
        host.Answers("GisGetImplicitNolObject$") = Function(a) ""
        host.Answers("GisGetExtent$") = Function(a)
                                            Dim x As Double = host.Document.OpenItem.Points(0)(0)
                                            Return $"{x - 50},150,0,{x + 50},250,0"
                                        End Function
        BookPlotter.gvars.overlapValues.Add(10)

        Using boxes As New MessageBoxes(),
              form As New FormBookPlotter(host.NewDesktop(), CType(host.Programs(0), BookPlotter))
            Dim wizard As AeroWizard.WizardControl = ToPlotSettings(form)
            Field(Of ComboBox)(form, "PrintTemplateCombo").SelectedIndex = 0
            Field(Of ComboBox)(form, "PrintScaleCombo").Text = "1250"
            Field(Of ComboBox)(form, "PrintOverlapCombo").SelectedIndex = 0
            PressNext(wizard)
            Field(Of TextBox)(form, "PdfFolderBox").Text = Path.GetTempPath()
            Field(Of CheckBox)(form, "PdfCheck").Checked = True
            PressNext(wizard)
            If beforeFinish IsNot Nothing Then beforeFinish(form)
            PressNext(wizard)
            Assert.False(form.Visible)
            Return boxes.Texts
        End Using
    End Function

    ''' <summary>
    ''' Shows the form and passes its first two pages: one page per item, the selected items of
    ''' the first layer. Returns the wizard, now on the plot settings page.
    ''' </summary>
    Private Shared Function ToPlotSettings(form As FormBookPlotter) As AeroWizard.WizardControl
        form.Show()
        Application.DoEvents()
        Dim wizard As AeroWizard.WizardControl = Field(Of AeroWizard.WizardControl)(form, "WizardControl1")
        Field(Of RadioButton)(form, "PagePerItemOption").Checked = True
        PressNext(wizard)
        Field(Of ListView)(form, "PpiLayerList").Items(0).Checked = True
        Field(Of RadioButton)(form, "SelectedItemsRadio").Checked = True
        PressNext(wizard)
        Return wizard
    End Function
End Class
