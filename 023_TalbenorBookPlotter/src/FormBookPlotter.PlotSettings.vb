Imports System.IO
Imports Talbenor.SIS.GisLink.Library


Partial Public Class FormBookPlotter
    Inherits Form

#Region " Book Plot Tab "

    Private Sub OnPlotSettingsPageInit(ByVal sender As Object, ByVal e As EventArgs) Handles PlotSettingsPage.Initialize
        ' Next stays off until every visible required selection has a value.
        Me.PlotSettingsPage.AllowNext = False
        DesktopExtensions.FillComboBoxFromCatalog(_gisDesktop, Me.PrintTemplateCombo)
        Dim protemp As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127565), "")
        If protemp <> "" Then
            ' A saved template is applied only if the catalog still offers it. Otherwise the
            ' combo stays empty and Next stays disabled.
            If DesktopExtensions.ComboBoxContains(Me.PrintTemplateCombo, protemp) Then
                Me.PrintTemplateCombo.Text = protemp
                BookPlotter.gvars.printTemplate = protemp
            End If
        End If

        DesktopExtensions.FillComboBoxWithInts(Me.PrintScaleCombo, BookPlotter.gvars.scaleValues)
        Dim proScale As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127915), "")
        If proScale <> "" Then
            ' Unlike template and overlap, the saved scale is not checked against the list of
            ' offered values.
            Me.PrintScaleCombo.Text = proScale
            BookPlotter.gvars.printScale = proScale
        End If

        DesktopExtensions.FillComboBoxWithInts(Me.PrintOverlapCombo, BookPlotter.gvars.overlapValues)
        ' Overlap has a non-empty default, so this branch runs even with no saved entry. The
        ' default is still applied only if the list contains it.
        Dim proOverlap As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127873), ResourceStrings.GetString(-268130905))
        If proOverlap <> "" Then
            If DesktopExtensions.ComboBoxContains(Me.PrintOverlapCombo, proOverlap) Then
                Me.PrintOverlapCombo.Text = proOverlap
                BookPlotter.gvars.printOverlap = proOverlap
            End If
        End If

        ' In extent option 2 scale is hidden and not required, so Next depends only on
        ' template and overlap.
        If BookPlotter.gvars.extentOption = ExtentOption.UserDefinedGrid Then
            Me.PrintScaleCombo.Visible = False
            Me.TitleLabel.Visible = True

            ' Here template and overlap are shown read-only, but their hidden combos' text
            ' still gates Next below.
            If _hasMatrixSuffix Then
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

        ' Option 3 only adds the footer label. It otherwise follows the branch above that
        ' requires a scale.
        If BookPlotter.gvars.extentOption = ExtentOption.PagePerItem Then
            FooterLabel.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' An empty selection is neither saved nor acted on, and AllowNext keeps its current value.
    ''' </summary>
    Private Sub OnTemplateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintTemplateCombo.SelectedIndexChanged
        If Me.PrintTemplateCombo.Text <> "" Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127565), Me.PrintTemplateCombo.Text)
            BookPlotter.gvars.printTemplate = Me.PrintTemplateCombo.Text

            ' Scale visibility marks the extent mode: when it is hidden, scale is not part of
            ' the requirement.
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

    Private Sub OnOverlapChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintOverlapCombo.SelectedIndexChanged
        If Me.PrintOverlapCombo.Text <> "" Then
            _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127873), Me.PrintOverlapCombo.Text)
            BookPlotter.gvars.printOverlap = Me.PrintOverlapCombo.Text

            If Me.PrintTemplateCombo.Text <> "" And Me.PrintOverlapCombo.Text <> "" And Me.PrintScaleCombo.Text <> "" Then
                Me.PlotSettingsPage.AllowNext = True
            End If
        End If
    End Sub

    Private Sub OnScaleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PrintScaleCombo.TextChanged
        If PrintScaleCombo.Text <> "" Then
            Try
                ' CInt rounds before the test, so "0.4" becomes 0 and is rejected, while
                ' "1500.7" becomes 1501 and passes but is saved as typed. Non-numeric or
                ' out-of-range text throws, and the Catch only warns: nothing is saved and
                ' AllowNext keeps its value.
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
            ' Clearing the scale always disables Next.
            Me.PlotSettingsPage.AllowNext = False
        End If
    End Sub

    Private Sub OnPdfSettingsLoad(ByVal sender As Object, ByVal e As EventArgs) Handles ReviewPage.Initialize
        Me.ReviewPage.AllowNext = False
        DesktopExtensions.FillComboBoxWithInts(Me.GetSchemaCombo, BookPlotter.gvars.pdfDpiValues)
        Me.GetPrecisionTextBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127964), "")
        ' The box is ticked only when the stored text equals the value UpdateOutputSelection
        ' writes for a ticked box. A missing entry falls back to the unticked value.
        Me.GetOverlaySelectedCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        ' This call runs before the other sections are loaded. Only the final call at the end
        ' of this method leaves the visibility and AllowNext state.
        UpdateOutputSelection(ResourceStrings.GetString(-268127774))
        Me.GetKeyMapTextBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127748), "")
        Me.GetOverlayAllCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.GetSchemaCombo.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127814), ResourceStrings.GetString(-268128185))
        Me.CentreCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128175), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.FitToPageCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128142), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.MonochromeCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128234), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))

        UpdateOutputSelection(ResourceStrings.GetString(-268128054))
        Me.GetGridFileTextBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128060), "")
        Me.GetSphericalCheck.Checked = (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101))
        Me.LeftMarginBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128126), "")
        Me.RightMarginBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268128094), "")

        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    ''' <summary>
    ''' sender only chooses which section's profile entries are saved. Visibility and folder
    ''' checks are recomputed for all three sections on every call.
    ''' </summary>
    Private Sub UpdateOutputSelection(ByVal sender As String)
        Dim dirExists As Boolean = False
        Dim dirExists2 As Boolean = False
        Dim dirExists3 As Boolean = False

        If Me.GetOverlaySelectedCheck.Checked Then
            Me.GetKeyMapLabel.Visible = True
            Me.GetPrecisionTextBox.Visible = True
            Me.GetAlignButton.Visible = True
            If Me.GetPrecisionTextBox.Text <> "" Then
                Try
                    ' Any exception from the path check leaves the flag False, so that output
                    ' blocks Next.
                    If Directory.Exists(Me.GetPrecisionTextBox.Text) Then
                        dirExists = True
                    End If
                Catch
                End Try
            End If
        Else
            Me.GetKeyMapLabel.Visible = False
            Me.GetPrecisionTextBox.Visible = False
            Me.GetAlignButton.Visible = False
        End If

        If Me.GetOverlayAllCheck.Checked Then
            Me.GetExtentLabel.Visible = True
            Me.GetKeyMapTextBox.Visible = True
            Me.GetOverlaysButton.Visible = True
            If Me.GetKeyMapTextBox.Text <> "" Then
                Try
                    If Directory.Exists(Me.GetKeyMapTextBox.Text) Then
                        dirExists2 = True
                    End If
                Catch
                End Try
            End If
            Me.GetGridFileLabel.Visible = True
            Me.GetSchemaCombo.Visible = True
            Me.CentreCheck.Visible = True
            Me.FitToPageCheck.Visible = True
            Me.MonochromeCheck.Visible = True
        Else
            Me.GetExtentLabel.Visible = False
            Me.GetKeyMapTextBox.Visible = False
            Me.GetOverlaysButton.Visible = False
            Me.GetGridFileLabel.Visible = False
            Me.GetSchemaCombo.Visible = False
            Me.CentreCheck.Visible = False
            Me.FitToPageCheck.Visible = False
            Me.MonochromeCheck.Visible = False
        End If

        If Me.GetSphericalCheck.Checked Then
            Me.GetSchemaLabel.Visible = True
            Me.GetGridFileTextBox.Visible = True
            Me.GetBrowseButton.Visible = True
            Me.NoteLabel.Visible = True
            Me.CaptionLabel.Visible = True
            Me.LeftMarginBox.Visible = True
            Me.RightMarginBox.Visible = True
            If Me.GetGridFileTextBox.Text <> "" Then
                Try
                    ' Both margins must parse as positive integers. An empty or non-numeric
                    ' margin makes CInt throw, so dirExists3 stays False. With "10" and "0"
                    ' the test fails and neither margin is saved.
                    If Directory.Exists(Me.GetGridFileTextBox.Text) AndAlso (CInt(Me.LeftMarginBox.Text) > 0 And CInt(Me.RightMarginBox.Text) > 0) Then
                        dirExists3 = True
                        ' Margins are written to the profile only here, so values that fail
                        ' the test never replace the stored ones.
                        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128126), Me.LeftMarginBox.Text)
                        _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128094), Me.RightMarginBox.Text)
                    End If
                Catch
                End Try
            End If
        Else
            Me.GetSchemaLabel.Visible = False
            Me.GetGridFileTextBox.Visible = False
            Me.GetBrowseButton.Visible = False
            Me.NoteLabel.Visible = False
            Me.CaptionLabel.Visible = False
            Me.LeftMarginBox.Visible = False
            Me.RightMarginBox.Visible = False
        End If

        ' The key is upper-cased before matching, so a Case only matches if its resource text
        ' is already upper case.
        Select Case sender.ToUpper
            Case ResourceStrings.GetString(-268127774)
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127964), Me.GetPrecisionTextBox.Text)
                If Me.GetOverlaySelectedCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127804), ResourceStrings.GetString(-268127094))
                End If
            Case ResourceStrings.GetString(-268128054)
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127748), Me.GetKeyMapTextBox.Text)
                If Me.GetOverlayAllCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127844), ResourceStrings.GetString(-268127094))
                End If
            Case ResourceStrings.GetString(-268136639)
                _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128060), Me.GetGridFileTextBox.Text)
                If Me.GetSphericalCheck.Checked Then
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127101))
                Else
                    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268128028), ResourceStrings.GetString(-268127094))
                End If
            Case Else
                ' Exit Sub skips the AllowNext update below, so an unknown key leaves the
                ' review page's Next button as it was.
                MsgBox(ResourceStrings.GetString(-268136613) & sender, MsgBoxStyle.Critical, BookPlotter.gvars.appTitle)
                Exit Sub
        End Select

        ' Next on the review page needs at least one output ticked, and every ticked output
        ' needs an existing folder. The third output also needs valid margins.
        Dim bAllow As Boolean = True

        If Me.GetOverlaySelectedCheck.Checked And Not dirExists Then
            bAllow = False
        End If

        If Me.GetOverlayAllCheck.Checked And Not dirExists2 Then
            bAllow = False
        End If

        If Me.GetSphericalCheck.Checked And Not dirExists3 Then
            bAllow = False
        End If

        If Not Me.GetOverlaySelectedCheck.Checked And Not Me.GetOverlayAllCheck.Checked And Not Me.GetSphericalCheck.Checked Then
            bAllow = False
        End If

        ReviewPage.AllowNext = bAllow

    End Sub

    Private Sub OnBrowsePrimaryClick(ByVal sender As Object, ByVal e As EventArgs) Handles GetAlignButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136698)
        fdlg.ShowNewFolderButton = True
        ' Browsing starts at the current folder only when the box holds non-blank text.
        If String.IsNullOrWhiteSpace(GetPrecisionTextBox.Text) = False Then
            fdlg.SelectedPath = GetPrecisionTextBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            GetPrecisionTextBox.Text = fdlg.SelectedPath
        End If

        ' This runs even when the dialog is cancelled, so validation and the profile follow
        ' whatever the box now holds.
        UpdateOutputSelection(ResourceStrings.GetString(-268127774))
    End Sub

    Private Sub OnBrowseSecondaryClick(ByVal sender As Object, ByVal e As EventArgs) Handles GetOverlaysButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136512)
        fdlg.ShowNewFolderButton = True
        If String.IsNullOrWhiteSpace(GetKeyMapTextBox.Text) = False Then
            fdlg.SelectedPath = GetKeyMapTextBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            GetKeyMapTextBox.Text = fdlg.SelectedPath
        End If

        UpdateOutputSelection(ResourceStrings.GetString(-268128054))
    End Sub

    Private Sub OnBrowseTertiaryClick(ByVal sender As Object, ByVal e As EventArgs) Handles GetBrowseButton.Click
        Dim fdlg As New FolderBrowserDialog
        fdlg.Description = ResourceStrings.GetString(-268136566)
        fdlg.ShowNewFolderButton = True
        If String.IsNullOrWhiteSpace(GetGridFileTextBox.Text) = False Then
            fdlg.SelectedPath = GetGridFileTextBox.Text
        End If

        If fdlg.ShowDialog = DialogResult.OK Then
            GetGridFileTextBox.Text = fdlg.SelectedPath
        End If

        UpdateOutputSelection(ResourceStrings.GetString(-268136639))
    End Sub

    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FormClosed
        ' clearCentres takes the desktop, so it must run before Dispose.
        BookPlotter.gvars.clearCentres(_gisDesktop)
        _gisDesktop.Dispose()
    End Sub

    Private Sub OnExitClick(ByVal sender As Object, ByVal e As EventArgs) Handles WizardControl1.Finished
        ' RunPlot returns before the desktop is disposed and the wizard closes.
        RunPlot()
        _gisDesktop.Dispose()
        Me.Close() 'close the wizard
    End Sub

#End Region

End Class
