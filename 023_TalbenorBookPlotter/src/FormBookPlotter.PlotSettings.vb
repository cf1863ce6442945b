' Drives two pages of the book-plot wizard: plot settings (print template, scale and overlap) and
' outputs (three output kinds, each with a folder, plus PDF options and JPEG size). Each page's
' Initialize handler reads stored values with GetProfileStr, fills the combos and copies accepted
' values into the shared BookPlotter.gvars. The change and browse handlers write back with
' SetProfileStr and recompute the page's AllowNext. UpdateOutputSelection is the single place
' where the outputs page's visibility and Next state are derived. When the wizard finishes it runs
' RunPlot and then closes the form, and the form's FormClosed handler clears the centres and
' disposes the desktop.
Imports System.IO
Imports Talbenor.SIS.GisLink.Library


Partial Public Class FormBookPlotter
    Inherits Form

#Region " Book Plot Tab "

    ''' <summary>
    ''' AllowNext starts False on every entry to the page and is set True only at the end, once the
    ''' combos required by the current extent option hold text. The stored template is applied only
    ''' when the catalog-filled combo contains it, so a template no longer in the catalog leaves the
    ''' combo empty and Next disabled.
    ''' </summary>
    Private Sub OnPlotSettingsPageInit(ByVal sender As Object, ByVal e As EventArgs) Handles PlotSettingsPage.Initialize
        Me.PlotSettingsPage.AllowNext = False
        DesktopExtensions.FillComboBoxFromCatalog(_gisDesktop, Me.PrintTemplateCombo)
        Dim protemp As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127565), "")
        If protemp <> "" Then
            If DesktopExtensions.ComboBoxContains(Me.PrintTemplateCombo, protemp) Then
                Me.PrintTemplateCombo.Text = protemp
                BookPlotter.gvars.printTemplate = protemp
            End If
        End If

        DesktopExtensions.FillComboBoxWithInts(Me.PrintScaleCombo, BookPlotter.gvars.scaleValues)
        ' Unlike template and overlap, the stored scale is not checked against the list, so any
        ' stored text is put back into the combo.
        Dim proScale As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127915), "")
        If proScale <> "" Then
            ' Assigning Text raises TextChanged, so OnScaleChanged validates the stored scale here
            ' and warns if it is zero, negative or not a number. The next line still copies
            ' proScale into gvars.
            Me.PrintScaleCombo.Text = proScale
            BookPlotter.gvars.printScale = proScale
        End If

        DesktopExtensions.FillComboBoxWithInts(Me.PrintOverlapCombo, BookPlotter.gvars.overlapValues)
        ' If no overlap is stored, the second argument supplies a resource-string default, so this
        ' combo can be filled even on first use.
        Dim proOverlap As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127873), ResourceStrings.GetString(-268130905))
        If proOverlap <> "" Then
            If DesktopExtensions.ComboBoxContains(Me.PrintOverlapCombo, proOverlap) Then
                Me.PrintOverlapCombo.Text = proOverlap
                BookPlotter.gvars.printOverlap = proOverlap
            End If
        End If

        ' A user-defined grid hides the scale, and Next depends only on template and overlap. With
        ' an XML grid the template and overlap combos are hidden as well, and labels are shown in
        ' their place.
        If BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid Then
            Me.PrintScaleCombo.Visible = False
            Me.TitleLabel.Visible = True

            If _isXmlGrid Then
                Me.PrintTemplateCombo.Visible = False
                Me.HeaderLabel.Visible = True

                Me.PrintOverlapCombo.Visible = False

                Me.OverlapLabel.Visible = False
                Me.SelectedLabel.Visible = True
            Else
                Me.PrintTemplateCombo.Visible = True
                Me.HeaderLabel.Visible = False

                Me.PrintOverlapCombo.Visible = True

                Me.OverlapLabel.Visible = True
                Me.SelectedLabel.Visible = False
            End If

            ' The hidden combos' text is still tested here, so with an XML grid Next turns on only
            ' if stored template and overlap values were restored into them above.
            If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" Then
                Me.PlotSettingsPage.AllowNext = True
            End If
        Else
            Me.PrintScaleCombo.Visible = True
            Me.TitleLabel.Visible = False

            Me.PrintTemplateCombo.Visible = True
            Me.HeaderLabel.Visible = False

            Me.PrintOverlapCombo.Visible = True

            Me.OverlapLabel.Visible = True
            Me.SelectedLabel.Visible = False

            If Me.PrintTemplateCombo.Text <> "" And Me.PrintScaleCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" Then
                Me.PlotSettingsPage.AllowNext = True
            End If
        End If

        ' The footer label is shown only for the per-item extent option. Other options leave its
        ' visibility unchanged.
        If BookPlotter.gvars.extentOption = ExtentOption.PagePerItem Then
            FooterLabel.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' An empty selection is ignored rather than saved, and this handler never turns AllowNext off.
    ''' The scale requirement follows the scale combo's visibility: for example, with the scale
    ''' hidden, template "A4" and overlap "10" enable Next even when the scale text is empty.
    ''' </summary>
    Private Sub OnTemplateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintTemplateCombo.SelectedIndexChanged
        If Me.PrintTemplateCombo.Text <> "" Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127565), Me.PrintTemplateCombo.Text)
            BookPlotter.gvars.printTemplate = Me.PrintTemplateCombo.Text

            If Me.PrintScaleCombo.Visible Then
                If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" And Me.PrintScaleCombo.Text <> "" Then
                    Me.PlotSettingsPage.AllowNext = True
                End If
            Else
                If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" Then
                    Me.PlotSettingsPage.AllowNext = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves a non-empty overlap and enables Next on the same terms as the template handler, using
    ''' the extent option rather than scale visibility to waive the scale.
    ''' </summary>
    Private Sub OnOverlapChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintOverlapCombo.SelectedIndexChanged
        If Me.PrintOverlapCombo.Text <> "" Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127873), Me.PrintOverlapCombo.Text)
            BookPlotter.gvars.printOverlap = Me.PrintOverlapCombo.Text

            ' In extent option 2 the scale is hidden and not required.
            If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" And (Me.PrintScaleCombo.Text <> "" Or BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid) Then
                Me.PlotSettingsPage.AllowNext = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' TextChanged fires on every edit, so typing "1500" validates and saves "1", "15", "150" and
    ''' "1500" in turn. Text that CInt cannot convert, such as "1a" or a lone "-", throws a cast
    ''' error. "0" or "-5" throws the explicit ArgumentException. In both cases the catch shows a
    ''' warning and leaves the profile, gvars and AllowNext as they were.
    ''' </summary>
    Private Sub OnScaleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintScaleCombo.TextChanged
        If PrintScaleCombo.Text <> "" Then
            Try
                If CInt(PrintScaleCombo.Text) <= 0 Then Throw New ArgumentException
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127915), Me.PrintScaleCombo.Text)
                BookPlotter.gvars.printScale = Me.PrintScaleCombo.Text
                If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" And Me.PrintScaleCombo.Text <> "" Then
                    Me.PlotSettingsPage.AllowNext = True
                End If
            Catch
                MsgBox(ResourceStrings.GetString(-268127973), MsgBoxStyle.Exclamation, BookPlotter.gvars.appTitle)
            End Try
        Else
            ' Clearing the scale always disables Next, even when the scale is hidden for a
            ' user-defined grid.
            Me.PlotSettingsPage.AllowNext = False
        End If
    End Sub

    ''' <summary>
    ''' The three sections load in order, and each is followed by an UpdateOutputSelection call for
    ''' that section, which saves its folder and tick state back to the profile. The final call runs
    ''' with every control loaded, so it sets the page's AllowNext from the complete picture.
    ''' </summary>
    Private Sub OnOutputsPageInit(ByVal sender As Object, ByVal e As EventArgs) Handles OutputsPage.Initialize
        Me.OutputsPage.AllowNext = False
        DesktopExtensions.FillComboBoxWithInts(Me.PdfDpiCombo, BookPlotter.gvars.pdfDpiValues)
        Me.SwdFolderBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127964), "")
        ' A box is ticked only when its stored entry equals the string that UpdateOutputSelection
        ' writes for a ticked box. A missing entry falls back to the other string, so the box
        ' stays unticked.
        Me.SwdCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        UpdateOutputSelection(ResourceStrings.GetString(-268127774))
        Me.PdfFolderBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127748), "")
        Me.PdfCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        ' The stored DPI, or a resource-string default, is placed in the combo without checking it
        ' against the list.
        Me.PdfDpiCombo.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127814), ResourceStrings.GetString(-268128185))
        Me.PdfPageLabelCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128175), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.PdfMergeCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128142), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.MonochromeCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128234), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))

        UpdateOutputSelection(ResourceStrings.GetString(-268128054))
        Me.JpegFolderBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128060), "")
        Me.JpegCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        ' Height and width are loaded before the JPEG call below, so that call's readiness test
        ' sees them.
        Me.JpegHeightBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128126), "")
        Me.JpegWidthBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128094), "")

        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    ''' <summary>
    ''' section only chooses which section's profile entries are saved. Visibility and folder
    ''' checks are recomputed for all three sections on every call.
    ''' </summary>
    Private Sub UpdateOutputSelection(ByVal section As String)
        ' The flags start False, so an unticked section, an empty folder box or a failed check
        ' counts as not ready. The flags matter only for ticked outputs.
        Dim swdFolderExists As Boolean = False
        Dim pdfFolderExists As Boolean = False
        Dim jpegReady As Boolean = False

        If Me.SwdCheck.Checked Then
            Me.SwdFolderLabel.Visible = True
            Me.SwdFolderBox.Visible = True
            Me.SwdBrowseButton.Visible = True
            If Me.SwdFolderBox.Text <> "" Then
                Try
                    ' Any exception from the existence check is swallowed, which leaves the flag
                    ' False and so blocks Next for that output.
                    If Directory.Exists(Me.SwdFolderBox.Text) Then
                        swdFolderExists = True
                    End If
                Catch
                End Try
            End If
        Else
            Me.SwdFolderLabel.Visible = False
            Me.SwdFolderBox.Visible = False
            Me.SwdBrowseButton.Visible = False
        End If

        If Me.PdfCheck.Checked Then
            Me.PdfFolderLabel.Visible = True
            Me.PdfFolderBox.Visible = True
            Me.PdfBrowseButton.Visible = True
            If Me.PdfFolderBox.Text <> "" Then
                Try
                    If Directory.Exists(Me.PdfFolderBox.Text) Then
                        pdfFolderExists = True
                    End If
                Catch
                End Try
            End If
            ' The PDF-only options (DPI, page labels, merge, monochrome) are shown and hidden
            ' together with the PDF folder controls.
            Me.PdfDpiLabel.Visible = True
            Me.PdfDpiCombo.Visible = True
            Me.PdfPageLabelCheck.Visible = True
            Me.PdfMergeCheck.Visible = True
            Me.MonochromeCheck.Visible = True
        Else
            Me.PdfFolderLabel.Visible = False
            Me.PdfFolderBox.Visible = False
            Me.PdfBrowseButton.Visible = False
            Me.PdfDpiLabel.Visible = False
            Me.PdfDpiCombo.Visible = False
            Me.PdfPageLabelCheck.Visible = False
            Me.PdfMergeCheck.Visible = False
            Me.MonochromeCheck.Visible = False
        End If

        If Me.JpegCheck.Checked Then
            Me.JpegFolderLabel.Visible = True
            Me.JpegFolderBox.Visible = True
            Me.JpegBrowseButton.Visible = True
            Me.JpegHeightLabel.Visible = True
            Me.JpegWidthLabel.Visible = True
            Me.JpegHeightBox.Visible = True
            Me.JpegWidthBox.Visible = True
            If Me.JpegFolderBox.Text <> "" Then
                Try
                    ' Width and height must parse as positive integers. An empty or
                    ' non-numeric value makes CInt throw, so jpegReady stays False. With "10"
                    ' and "0" the test fails and neither value is saved.
                    If Directory.Exists(Me.JpegFolderBox.Text) AndAlso (CInt(Me.JpegHeightBox.Text) > 0 And CInt(Me.JpegWidthBox.Text) > 0) Then
                        jpegReady = True
                        ' Width and height are written to the profile only here, so values that
                        ' fail the test never replace the stored ones.
                        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128126), Me.JpegHeightBox.Text)
                        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128094), Me.JpegWidthBox.Text)
                    End If
                Catch
                End Try
            End If
        Else
            Me.JpegFolderLabel.Visible = False
            Me.JpegFolderBox.Visible = False
            Me.JpegBrowseButton.Visible = False
            Me.JpegHeightLabel.Visible = False
            Me.JpegWidthLabel.Visible = False
            Me.JpegHeightBox.Visible = False
            Me.JpegWidthBox.Visible = False
        End If

        ' The key is upper-cased before it is compared. Callers pass these same resource strings,
        ' so each one matches only if it is already in upper case.
        Select Case section.ToUpper
            Case ResourceStrings.GetString(-268127774)
                ' The folder text is saved even when the box is unticked or the folder does not
                ' exist, so a typed path is kept for the next session.
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127964), Me.SwdFolderBox.Text)
                If Me.SwdCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127094))
                End If
            Case ResourceStrings.GetString(-268128054)
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127748), Me.PdfFolderBox.Text)
                If Me.PdfCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127094))
                End If
            Case ResourceStrings.GetString(-268136639)
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128060), Me.JpegFolderBox.Text)
                If Me.JpegCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127094))
                End If
            Case Else
                ' Exit Sub skips the AllowNext update below, so an unknown key leaves the
                ' outputs page's Next button as it was.
                MsgBox(ResourceStrings.GetString(-268136613) & section, MsgBoxStyle.Critical, BookPlotter.gvars.appTitle)
                Exit Sub
        End Select

        ' Next on the outputs page needs at least one output ticked, and every ticked output
        ' needs an existing folder. The JPEG output also needs a valid width and height.
        Dim bAllow As Boolean = True

        ' Each ticked output is tested on its own. For example, SWD ticked with an existing folder
        ' and PDF ticked with a missing one still gives False.
        If Me.SwdCheck.Checked And Not swdFolderExists Then
            bAllow = False
        End If

        If Me.PdfCheck.Checked And Not pdfFolderExists Then
            bAllow = False
        End If

        If Me.JpegCheck.Checked And Not jpegReady Then
            bAllow = False
        End If

        ' With nothing ticked, every test above passes, so this check is what keeps Next disabled.
        If Not Me.SwdCheck.Checked And Not Me.PdfCheck.Checked And Not Me.JpegCheck.Checked Then
            bAllow = False
        End If

        OutputsPage.AllowNext = bAllow

    End Sub

    ''' <summary>
    ''' The dialog opens at the current folder when the box is not blank. Cancelling leaves the text
    ''' unchanged, but the SWD section is still re-saved and Next is recomputed.
    ''' </summary>
    Private Sub OnSwdBrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles SwdBrowseButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136698)
        fdlg.ShowNewFolderButton = True
        If String.IsNullOrWhiteSpace(SwdFolderBox.Text) = False Then
            fdlg.SelectedPath = SwdFolderBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            SwdFolderBox.Text = fdlg.SelectedPath
        End If

        UpdateOutputSelection(ResourceStrings.GetString(-268127774))
    End Sub

    ''' <summary>
    ''' Same flow as the SWD browse, for the PDF folder and PDF section.
    ''' </summary>
    Private Sub OnPdfBrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles PdfBrowseButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136512)
        fdlg.ShowNewFolderButton = True
        If String.IsNullOrWhiteSpace(PdfFolderBox.Text) = False Then
            fdlg.SelectedPath = PdfFolderBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            PdfFolderBox.Text = fdlg.SelectedPath
        End If

        UpdateOutputSelection(ResourceStrings.GetString(-268128054))
    End Sub

    ''' <summary>
    ''' Same flow again, for the JPEG folder. The JPEG update also re-saves height and width if they
    ''' now pass the readiness test.
    ''' </summary>
    Private Sub OnJpegBrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles JpegBrowseButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136566)
        fdlg.ShowNewFolderButton = True
        If String.IsNullOrWhiteSpace(JpegFolderBox.Text) = False Then
            fdlg.SelectedPath = JpegFolderBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            JpegFolderBox.Text = fdlg.SelectedPath
        End If

        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    ''' <summary>
    ''' Runs however the form closes, including the Close call made when the wizard finishes, so the
    ''' centres are cleared after RunPlot.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FormClosed
        BookPlotter.gvars.clearCentres(_gisDesktop)
        _gisDesktop.Dispose()
    End Sub

    ''' <summary>
    ''' RunPlot completes before the desktop is disposed and the form is closed, so the plot uses
    ''' the settings gathered on the earlier pages.
    ''' </summary>
    Private Sub OnWizardFinished(ByVal sender As Object, ByVal e As EventArgs) Handles WizardControl1.Finished
        RunPlot()
        _gisDesktop.Dispose()
        Me.Close() 'close the wizard
    End Sub

#End Region

End Class
