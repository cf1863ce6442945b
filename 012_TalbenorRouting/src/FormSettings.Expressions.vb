' Handles the settings form's expression, locus and unit controls: it builds routing cost
' expressions from the form, stores them as RoutingExpression objects in the local nol at
' Loader.LocalRoutingNol, and reads saved expressions back into the controls with regular
' expressions. Cost expressions come from the field and optional limit in simple mode, or from
' CostGrid rows in grid mode. Each choice is written to a _gisDesktop profile entry when it
' changes, and LoadSettings and LoadExpressionList read those entries back under the same keys.
' _selectedIndex holds the overlay index that RebuildColumnItems and BuildExpression depend on.
' Setting radio buttons or combo indexes from code raises their change handlers, so loading code
' also writes profile entries.
Imports Talbenor.SIS.GisLink.Library
Imports System.IO
Imports System.Text
Imports Talbenor.RoutingTools.Common
Imports System.Text.RegularExpressions

Partial Public Class FormSettings
    Inherits Form

#Region "Form Events"

    ''' <summary>
    ''' Updates the expression already selected in comboBoxLinkExpression instead of creating a new
    ''' one, then stores its FullName and reloads the list. IsValidName shows its own message when
    ''' the name is rejected, so nothing more is shown here in that case.
    ''' </summary>
    Private Sub OnSaveClick(sender As Object, e As EventArgs) Handles LinkSaveButton.Click
        If IsValidName(LinkNameTextBox) Then
            ' Save writes into Loader.LocalRoutingNol, so the file is set up first if it does not
            ' exist yet.
            If Not File.Exists(Loader.LocalRoutingNol) Then
                Loader.SetUpLocalNol(_gisDesktop)
            End If
            ' With nothing selected, SelectedItem is Nothing and the cast yields Nothing, which
            ' leads to the message below.
            Dim expression As RoutingExpression = CType(comboBoxLinkExpression.SelectedItem, RoutingExpression)
            If expression IsNot Nothing Then
                ' The stored expression text comes only from LinkGrid's rows. Rows missing a value
                ' or a cost add no term.
                expression.Expression = BuildExpressionFromGrid(LinkGrid)
                expression.ExpressionName = LinkNameTextBox.Text
                expression.Units = ResourceStrings.fb(480906394)
                expression.Save(_gisDesktop, Loader.LocalRoutingNol)
                _gisDesktop.SetProfileStr(ResourceStrings.fb(480920654), expression.FullName)
                ' Returning here keeps the no-selection message from showing after a successful
                ' save.
                LoadExpressions()
                Return
            End If
            ' Reached only when no expression is picked in comboBoxLinkExpression.
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922354))
        End If
    End Sub

    ''' <summary>
    ''' The label text is decided in three steps. It starts as the nol path. For the local nol it
    ''' becomes a fixed text. Finally, unless the text begins with the ResourceStrings.fb(480906812)
    ''' text, it is replaced by Common.GetFileNameFirstPartFromFullPath of the path. So for the
    ''' local nol the fixed text survives only when it begins with that prefix.
    ''' </summary>
    Private Sub ShowExpressionName(label As Label, expression As RoutingExpression)
        label.Text = expression.Nol
        If expression.Nol = Loader.LocalRoutingNol Then
            label.Text = ResourceStrings.fb(480922155)
        End If
        If Not label.Text.StartsWith(ResourceStrings.fb(480906812)) Then
            label.Text = Common.GetFileNameFirstPartFromFullPath(expression.Nol)
        End If
        label.Visible = True
        ' DoEvents processes pending window messages so the label repaints before the caller goes
        ' on to fill the grid.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops DataGridView from showing its default
    ''' error dialog for LinkGrid.
    ''' </summary>
    Private Sub OnGridDataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles LinkGrid.DataError
    End Sub

    ''' <summary>
    ''' One handler serves seven close buttons, one for each settings area.
    ''' </summary>
    Private Sub OnCloseClick(sender As Object, e As EventArgs) Handles DurationCloseButton.Click, DistanceCloseButton.Click, RoadCloseButton.Click, PromotionCloseButton.Click, SpeedCloseButton.Click, AccessCloseButton.Click, ImpedanceCloseButton.Click
        Close()
    End Sub

#End Region

    Private Sub LoadLocusNames()
        ' OnExportClick makes the same call after a locus is saved, so the list reflects the new
        ' entry.
        RoutingHelpers.PopulateComboFromCatalog(_gisDesktop, comboBoxLocus, False, String.Empty)
    End Sub

    ''' <summary>
    ''' Restores the cost-line settings from profile entries that OnPickCostLinesClick,
    ''' OnSelectedItemChanged and OnModeChecked write. LoadMatrixSettings runs last.
    ''' </summary>
    Private Sub LoadSettings()
        Dim overlayName As String = _gisDesktop.GetProfileStr(ResourceStrings.fb(480922165), String.Empty)
        ' A stored overlay name that is no longer found gives -1. In that case textBoxCostLines
        ' and the attribute combo stay as they are, and RebuildColumnItems and BuildExpression
        ' will find no usable overlay.
        _selectedIndex = RoutingHelpers.FindOverlayIndexByName(_gisDesktop, overlayName)
        If _selectedIndex > -1 Then
            textBoxCostLines.Text = overlayName
            RoutingHelpers.SelectSchemaField(_gisDesktop, comboBoxCostLinesAttribute, _selectedIndex, _gisDesktop.GetProfileStr(ResourceStrings.fb(480922220), String.Empty))
        End If
        ' The default equals the compared value, so a missing profile entry selects
        ' SimpleModeRadio.
        If _gisDesktop.GetProfileStr(ResourceStrings.fb(480922540), ResourceStrings.fb(480935395)) = ResourceStrings.fb(480935395) Then
            ' When the state changes, setting Checked raises OnModeChecked, which writes the mode
            ' back and enables or disables the cost grid.
            SimpleModeRadio.Checked = True
        Else
            GridModeRadio.Checked = True
        End If
        CostLimitTextBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.fb(480922607), String.Empty)
        ' The stored text must be an integer that is a valid comboBoxSpecialCostType index; otherwise
        ' Convert.ToInt32 or SelectedIndex throws.
        comboBoxSpecialCostType.SelectedIndex = Convert.ToInt32(_gisDesktop.GetProfileStr(ResourceStrings.fb(480922411), ResourceStrings.fb(480912789)))
        LoadMatrixSettings()
    End Sub

    Private Sub OnExportClick(sender As Object, e As EventArgs) Handles LocusExportButton.Click
        ' An empty locus name is rejected before any overlay or list is created, so nothing needs
        ' cleaning up.
        If LocusNameTextBox.Text = String.Empty Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922474))
            Return
        End If
        ' previousOverlay keeps the current value of this setting so the final step can restore it
        ' whether or not the export succeeded.
        Dim previousOverlay As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.fb(480912979))
        _gisDesktop.CreateListFromSelection(ResourceStrings.fb(480922792))
        Dim overlay As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.fb(480913010))
        _gisDesktop.CreateInternalOverlay(ResourceStrings.fb(480922812), overlay)
        ' The new internal overlay is made current before CreateLocusFromItem runs.
        _gisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), overlay)
        Try
            _gisDesktop.CreateBoolean(ResourceStrings.fb(480922792), 2)
            ' previousNol keeps the current nol string, because it is pointed at the local nol
            ' only while the locus is created and saved.
            Dim previousNol As String = _gisDesktop.GetStr(2, 0, ResourceStrings.fb(480922769))
            Try
                Dim nolIndex As Integer = RoutingHelpers.FindOrCreateLocalNol(_gisDesktop)
                ' From here until the restore, the nol string names Loader.LocalRoutingNol, so
                ' CreateLocusFromItem and NolSave work against the local nol.
                _gisDesktop.SetStr(2, 0, ResourceStrings.fb(480922769), Loader.LocalRoutingNol)
                _gisDesktop.CreateLocusFromItem(LocusNameTextBox.Text, 4, 2)
                _gisDesktop.NolSave(nolIndex)
                _gisDesktop.SetStr(2, 0, ResourceStrings.fb(480922769), previousNol)
                RoutingHelpers.PopulateComboFromCatalog(_gisDesktop, comboBoxLocus, False, String.Empty)
                _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922852))
            Catch ex As Exception
                ' After a failure the nol string is restored before the message, just as on the
                ' success path.
                _gisDesktop.SetStr(2, 0, ResourceStrings.fb(480922769), previousNol)
                _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922674))
            End Try
        Catch ex As Exception
            ' The outer handler covers failures in CreateBoolean or GetStr, which happen before
            ' the nol string is changed, so there is nothing to restore here.
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922674))
        End Try
        ' Both Try blocks catch every Exception, so this cleanup runs after both success and
        ' failure. It removes the temporary overlay, empties the list and puts back
        ' previousOverlay.
        _gisDesktop.RemoveOverlay(CShort(overlay))
        _gisDesktop.EmptyList(ResourceStrings.fb(480922792))
        _gisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), previousOverlay)
    End Sub

    Private Sub OnImportClick(sender As Object, e As EventArgs) Handles LocusImportButton.Click
        ' With nothing selected, CStr gives Nothing, and the VB = operator treats Nothing as equal
        ' to String.Empty, so the message below is shown.
        Dim locusName As String = CStr(comboBoxLocus.SelectedItem)
        If locusName = String.Empty Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922737))
            Return
        End If
        Dim overlay As Integer = _gisDesktop.GetInt(4, 0, ResourceStrings.fb(480913010))
        ' The import creates its own internal overlay and makes it current before
        ' CreateItemFromLocus runs. The setting is not restored afterwards.
        _gisDesktop.CreateInternalOverlay(ResourceStrings.fb(480923062), CShort(overlay))
        _gisDesktop.SetInt(4, 0, ResourceStrings.fb(480912979), overlay)
        _gisDesktop.CreateItemFromLocus(locusName)
    End Sub

    ''' <summary>
    ''' Shows a message and returns False either for blank or whitespace-only text or for text
    ''' containing the ResourceStrings.fb(480923080) text. For example, "   " fails the first check.
    ''' Callers do nothing more when the result is False.
    ''' </summary>
    Private Function IsValidName(textBox As TextBox) As Boolean
        Dim valid As Boolean
        If String.IsNullOrWhiteSpace(textBox.Text) Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480923020))
            valid = False
        ElseIf textBox.Text.IndexOf(ResourceStrings.fb(480923080)) <> -1 Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480923088))
            valid = False
        Else
            valid = True
        End If
        Return valid
    End Function

    Private Sub OnViewExpressionClick(sender As Object, e As EventArgs) Handles LinkViewButton.Click
        ' A selection is required, but the dialog shows text built from LinkGrid's current rows
        ' rather than from the selected expression's stored text.
        If comboBoxLinkExpression.SelectedIndex = -1 Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480922978))
            Return
        End If
        Dim expressionText As String = BuildExpressionFromGrid(LinkGrid)
        ' An empty grid builds an empty string, and then no dialog and no message appear.
        If expressionText <> String.Empty Then
            Dim dialog As New FormExpression(expressionText) With {.StartPosition = FormStartPosition.CenterParent, .TopMost = True}
            dialog.ShowDialog()
        End If
    End Sub

    Private Sub OnPickCostLinesClick(sender As Object, e As EventArgs) Handles CostLinesPickButton.Click
        Dim overlayName As String = String.Empty
        ' overlayName receives the picked overlay's name. The text box and profile entry are
        ' updated only when the helper returns True.
        If RoutingHelpers.TryGetPickedOverlay(_gisDesktop, ResourceStrings.fb(480908443), textBoxCostLines.Text, 0, _selectedIndex, overlayName) Then
            textBoxCostLines.Text = overlayName
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480922165), overlayName)
            ' After a new overlay is picked, the attribute combo is reselected from the stored
            ' attribute name, which also refills the grid's first-column items through
            ' OnSelectedItemChanged.
            RoutingHelpers.SelectSchemaField(_gisDesktop, comboBoxCostLinesAttribute, _selectedIndex, _gisDesktop.GetProfileStr(ResourceStrings.fb(480922220), String.Empty))
        End If
    End Sub

    Private Sub OnSelectedItemChanged(sender As Object, e As EventArgs) Handles comboBoxCostLinesAttribute.SelectedIndexChanged
        ' Index -1 also happens when LoadExpression finds no exact attribute match. The stored
        ' attribute is then cleared, and the column items are left as they are.
        If comboBoxCostLinesAttribute.SelectedIndex = -1 Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480922220), String.Empty)
            Return
        End If
        _gisDesktop.SetProfileStr(ResourceStrings.fb(480922220), CStr(comboBoxCostLinesAttribute.SelectedItem))
        RebuildColumnItems()
    End Sub

    ''' <summary>
    ''' SimpleModeRadio is the simple mode, with the grid and its group disabled. The other mode
    ''' re-enables them and reloads the column items.
    ''' </summary>
    Private Sub OnModeChecked(sender As Object, e As EventArgs) Handles GridModeRadio.CheckedChanged, SimpleModeRadio.CheckedChanged
        ' Simple mode only needs the field and limit, so the grid is disabled and its column items
        ' are not rebuilt.
        If SimpleModeRadio.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480922540), ResourceStrings.fb(480935395))
            CostGridGroup.Enabled = False
            RoutingHelpers.SetGridEnabled(CostGrid, False)
            Return
        End If
        _gisDesktop.SetProfileStr(ResourceStrings.fb(480922540), ResourceStrings.fb(480922968))
        CostGridGroup.Enabled = True
        RoutingHelpers.SetGridEnabled(CostGrid, True)
        ' Grid mode refreshes column 0's choices because the grid may have been disabled while the
        ' overlay or attribute changed.
        RebuildColumnItems()
    End Sub

    ''' <summary>
    ''' Fills CostGrid's first column with values taken from the _gisDesktop.Execute result for the
    ''' chosen attribute and overlay. It does nothing unless an overlay index is known, an attribute
    ''' is selected and grid mode is on.
    ''' </summary>
    Private Sub RebuildColumnItems()
        Dim result As String
        Dim column As DataGridViewComboBoxColumn
        Dim matches As MatchCollection
        If Not (_selectedIndex = -1) And Not (comboBoxCostLinesAttribute.SelectedIndex = -1) And GridModeRadio.Checked Then
            result = _gisDesktop.Execute(String.Format(ResourceStrings.fb(480923300), comboBoxCostLinesAttribute.SelectedItem.ToString(), textBoxCostLines.Text))
            ' A blank result leaves the column's name, header and items untouched.
            If Not String.IsNullOrWhiteSpace(result) Then
                CostGrid.Columns(0).HeaderText = comboBoxCostLinesAttribute.SelectedItem.ToString()
                ' Column 0 is renamed to the attribute before it is looked up by that name on the
                ' next line, so the lookup always finds it. BuildExpression later reads the header
                ' as the field name for each row.
                CostGrid.Columns(0).Name = comboBoxCostLinesAttribute.SelectedItem.ToString()
                column = CType(CostGrid.Columns(comboBoxCostLinesAttribute.SelectedItem.ToString()), DataGridViewComboBoxColumn)
                column.Items.Clear()
                ' The pattern is formatted with the attribute name. Each match adds its named
                ' group's value, and repeated values are added again.
                matches = Regex.Matches(result, String.Format(ResourceStrings.fb(480923365), comboBoxCostLinesAttribute.SelectedItem.ToString()))
                For Each found As Match In matches
                    column.Items.Add(found.Groups(ResourceStrings.fb(480923329)).Value)
                Next
            End If
        End If
    End Sub

    Private Sub OnEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles CostGrid.EditingControlShowing
    End Sub

    Private Sub OnCellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles CostGrid.CellValidating
        ' Only the first column is checked. A typed value that is missing from the combo items is
        ' added to them, because a combo cell value outside its column's Items is rejected as a
        ' data error.
        If e.ColumnIndex = 0 Then
            Dim column As DataGridViewComboBoxColumn = CType(CostGrid.Columns(0), DataGridViewComboBoxColumn)
            If column.Items.Contains(e.FormattedValue) Then
                CostGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = e.FormattedValue
                Return
            End If
            column.Items.Add(e.FormattedValue)
            CostGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = e.FormattedValue
        End If
    End Sub

    ''' <summary>
    ''' As with LinkGrid, handling DataError keeps DataGridView's default error dialog from showing
    ''' for CostGrid.
    ''' </summary>
    Private Sub OnGridDataErrorHandled(sender As Object, e As DataGridViewDataErrorEventArgs) Handles CostGrid.DataError
    End Sub

    ''' <summary>
    ''' Always saves a new RoutingExpression built by BuildExpression, unlike OnSaveClick, which
    ''' overwrites the selected one. The FullName is stored in the profile entry that
    ''' OnSavedExpressionSelected also writes.
    ''' </summary>
    Private Sub OnAddExpressionClick(sender As Object, e As EventArgs) Handles CostSaveButton.Click
        If IsValidName(CostNameTextBox) Then
            If Not File.Exists(Loader.LocalRoutingNol) Then
                Loader.SetUpLocalNol(_gisDesktop)
            End If
            Dim expressionText As String = BuildExpression()
            ' An empty result means BuildExpression has already shown a message, so nothing is
            ' saved.
            If expressionText <> String.Empty Then
                Dim expression As New RoutingExpression()
                expression.Expression = expressionText
                expression.NodeName = ResourceStrings.fb(480920873)
                expression.ExpressionName = CostNameTextBox.Text
                expression.Units = ResourceStrings.fb(480906394)
                expression.Save(_gisDesktop, Loader.LocalRoutingNol)
                _gisDesktop.SetProfileStr(ResourceStrings.fb(480921071), expression.FullName)
                LoadMatrixSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the routing cost expression from the form. Simple mode (SimpleModeRadio) uses the
    ''' field and limit; the other mode uses the CostGrid rows. After showing a message, it
    ''' returns an empty string when the limit or field is invalid, and callers treat empty as
    ''' nothing to save or show.
    ''' </summary>
    Private Function BuildExpression() As String
        Dim builder As StringBuilder
        Dim rowIndex As Integer
        Dim limit As Double
        Dim result As String = String.Empty
        ' -1 is the no-limit value. It stays -1 when CostLimitTextBox is blank, and any value that
        ' passes the checks below is greater than 0.
        limit = -1
        Dim fieldName As String
        If CostLimitTextBox.Text <> String.Empty Then
            Dim valid As Boolean = True
            ' Non-numbers, zero and negatives are all rejected. For example, "abc", "0" and "-5"
            ' show the message and return "", while "12.5" sets limit to 12.5.
            If Not Double.TryParse(CostLimitTextBox.Text, limit) Then
                valid = False
            ElseIf limit <= 0 Then
                valid = False
            End If
            If Not valid Then
                _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480923341))
                Return result
            End If
        End If
        ' The field value comes from the overlay at _selectedIndex and the selected attribute. An
        ' unknown overlay or no attribute is expected to give an empty string, which stops the
        ' build.
        fieldName = RoutingHelpers.GetSchemaFieldValue(_gisDesktop, _selectedIndex, CStr(comboBoxCostLinesAttribute.SelectedItem))
        If fieldName = String.Empty Then
            _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480923151))
            Return result
        End If
        builder = New StringBuilder()
        If SimpleModeRadio.Checked Then
            builder.Append(ResourceStrings.fb(480923218))
            ' limit < 0 happens only for the -1 no-limit value, which picks the format without a
            ' limit argument.
            If limit < 0 Then
                builder.AppendFormat(ResourceStrings.fb(480923559), fieldName)
            Else
                builder.AppendFormat(ResourceStrings.fb(480923568), fieldName, limit)
            End If
            ' The ending depends only on whether comboBoxSpecialCostType index is 1. Every other
            ' index, including -1, gets the other ending.
            If comboBoxSpecialCostType.SelectedIndex = 1 Then
                builder.Append(ResourceStrings.fb(480923546))
            Else
                builder.Append(ResourceStrings.fb(480923634))
            End If
            result = builder.ToString()
        Else
            builder.AppendFormat(ResourceStrings.fb(480923590), ResourceStrings.fb(480916221), ResourceStrings.fb(480908307))
            ' The loop stops before the last row, the same trailing slot that
            ' FillGridFromExpression leaves after the rows it adds. Rows missing either cell add
            ' no term.
            For rowIndex = 0 To CostGrid.Rows.Count - 2
                If Not IsNothing(CostGrid.Rows(rowIndex).Cells(0).Value) And Not IsNothing(CostGrid.Rows(rowIndex).Cells(1).Value) Then
                    ' Each term uses column 0's header, which RebuildColumnItems sets to the
                    ' attribute name, together with the row's value and cost cells.
                    builder.AppendFormat(ResourceStrings.fb(480923430), ResourceStrings.fb(480916221), ResourceStrings.fb(480908307), CostGrid.Columns(0).HeaderText, CostGrid.Rows(rowIndex).Cells(0).Value, CostGrid.Rows(rowIndex).Cells(1).Value)
                End If
            Next
            ' Because valid limits are above 0, this is True exactly when a limit was entered.
            If limit > -1 Then
                builder.AppendFormat(ResourceStrings.fb(480923406), ResourceStrings.fb(480916221), ResourceStrings.fb(480908307), limit)
            End If
            builder.AppendFormat(ResourceStrings.fb(480923494), ResourceStrings.fb(480916221), ResourceStrings.fb(480908307))
            If comboBoxSpecialCostType.SelectedIndex = 1 Then
                builder.Append(ResourceStrings.fb(480923546))
            Else
                builder.Append(ResourceStrings.fb(480923634))
            End If
            ' The grid branch returns directly. The simple branch falls through with result set.
            Return builder.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' The grid's rows as the terms that LoadIntoDataGrid reads back: one "(attribute value') 'cost')"
    ''' term per row holding both a value and a cost, under column 0's name.
    ''' </summary>
    Private Function BuildExpressionFromGrid(grid As DataGridView) As String
        Dim terms As New List(Of String)
        For Each row As DataGridViewRow In grid.Rows
            ' This reads the cost from cell 2, not cell 1, and the new-entry row is skipped
            ' explicitly.
            If Not row.IsNewRow AndAlso Not IsNothing(row.Cells(0).Value) AndAlso Not IsNothing(row.Cells(2).Value) Then
                terms.Add(String.Format("({0} {1}') '{2}')", grid.Columns(0).Name, row.Cells(0).Value, row.Cells(2).Value))
            End If
        Next
        ' For example, with column 0 named Class, rows ("A", 5) and ("B", 7) give "(Class A') '5')
        ' (Class B') '7')". A grid with no complete rows gives "".
        Return String.Join(" ", terms)
    End Function

    Private Sub OnViewBuiltExpressionClick(sender As Object, e As EventArgs) Handles buttonCostView.Click
        Dim expressionText As String = BuildExpression()
        ' BuildExpression has already shown any validation message, so an empty result just skips
        ' the dialog.
        If expressionText <> String.Empty Then
            Dim dialog As New FormExpression(expressionText) With {.StartPosition = FormStartPosition.CenterParent, .TopMost = True}
            dialog.ShowDialog()
        End If
    End Sub

    Private Sub OnSavedExpressionSelected(sender As Object, e As EventArgs) Handles CostExpressionCombo.SelectedIndexChanged
        ' The grid is cleared first so rows from the newly selected expression are not added after
        ' the previous one's rows.
        CostGrid.Rows.Clear()
        CostNolLabel.Visible = False
        If CostExpressionCombo.SelectedIndex <> -1 Then
            Dim expression As RoutingExpression = CType(CostExpressionCombo.SelectedItem, RoutingExpression)
            If Not IsNothing(expression) Then
                LoadExpression(expression)
            End If
            ShowExpressionName(CostNolLabel, expression)
            ' The selected FullName goes into the same profile entry that OnAddExpressionClick
            ' writes after a save.
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480921071), expression.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Returns False without touching the mode, limit or grid when no leading value is found. Only
    ''' the name text box changes in that case.
    ''' </summary>
    Private Function LoadExpression(expression As RoutingExpression) As Boolean
        CostNameTextBox.Text = expression.ExpressionName
        Dim loaded As Boolean
        Dim leadingValue As String = ExtractLeadingValue(expression.Expression)
        If leadingValue = String.Empty Then
            loaded = False
        Else
            ' The captured value ends in one extra character, which is dropped before the exact
            ' lookup. If nothing matches, the index becomes -1, and OnSelectedItemChanged clears
            ' the stored attribute.
            comboBoxCostLinesAttribute.SelectedIndex = comboBoxCostLinesAttribute.FindStringExact(leadingValue.Substring(0, leadingValue.Length - 1))
            If Regex.IsMatch(expression.Expression, ResourceStrings.fb(480923508), RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
                ' The attribute is selected before the mode is set because OnModeChecked's
                ' RebuildColumnItems runs only when an attribute is selected and grid mode is on.
                GridModeRadio.Checked = True
                ' An empty result leaves CostLimitTextBox blank, which BuildExpression reads back as
                ' no limit.
                CostLimitTextBox.Text = ExtractValue(expression.Expression, False)
                FillGridFromExpression(CostGrid, expression.Expression)
            Else
                SimpleModeRadio.Checked = True
                ' Simple mode reads the limit with the pattern that ExtractValue uses when its
                ' simple argument is True.
                CostLimitTextBox.Text = ExtractValue(expression.Expression, True)
            End If
            ' Index 1 mirrors BuildExpression, which appends a different ending when
            ' comboBoxSpecialCostType index is 1.
            If Regex.IsMatch(expression.Expression, ResourceStrings.fb(480923464), RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
                comboBoxSpecialCostType.SelectedIndex = 1
            Else
                comboBoxSpecialCostType.SelectedIndex = 0
            End If
            loaded = True
        End If
        Return loaded
    End Function

    ''' <summary>
    ''' Returns the named group from the first match, or "" when the pattern does not match.
    ''' LoadExpression treats "" as an expression it cannot load.
    ''' </summary>
    Private Function ExtractLeadingValue(text As String) As String
        Dim value As String
        Dim found As Match = Regex.Match(text, ResourceStrings.fb(480923809), RegexOptions.Singleline)
        If found.Success Then
            value = found.Groups(ResourceStrings.fb(480923778)).Value
        Else
            value = String.Empty
        End If
        Return value
    End Function

    ''' <summary>
    ''' The simple flag only switches the pattern. Both patterns are read through the same named
    ''' group, which FillGridFromExpression also uses for the cost cell.
    ''' </summary>
    Private Function ExtractValue(text As String, simple As Boolean) As String
        Dim value As String
        Dim pattern As String = ResourceStrings.fb(480923784)
        If simple Then
            pattern = ResourceStrings.fb(480923891)
        End If
        Dim found As Match = Regex.Match(text, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If found.Success Then
            value = found.Groups(ResourceStrings.fb(480923856)).Value
        Else
            value = String.Empty
        End If
        Return value
    End Function

    ''' <summary>
    ''' Adds one row for each match, with the value in cell 0 and the cost in cell 1. It returns
    ''' False and leaves the grid as it was when nothing matches.
    ''' </summary>
    Private Function FillGridFromExpression(grid As DataGridView, expressionText As String) As Boolean
        Dim filled As Boolean
        Dim matches As MatchCollection = Regex.Matches(expressionText, ResourceStrings.fb(480923870), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If matches.Count = 0 Then
            filled = False
        Else
            For Each found As Match In matches
                Dim row As New DataGridViewRow()
                grid.Rows.Add(row)
                ' Count - 2 points at the row just added only while a trailing new-entry row stays
                ' after the added rows.
                Dim rowIndex As Integer = grid.Rows.Count - 2
                grid.Rows(rowIndex).Cells(0).Value = found.Groups(ResourceStrings.fb(480923667)).Value
                grid.Rows(rowIndex).Cells(1).Value = found.Groups(ResourceStrings.fb(480923856)).Value
            Next
            filled = True
        End If
        Return filled
    End Function

    ''' <summary>
    ''' The prompt starts from the current RoutingHelpers.DefaultProfileName. If it throws, the
    ''' exception is swallowed and both the profile entry and DefaultProfileName keep their previous
    ''' values.
    ''' </summary>
    Private Sub OnBrowsePrefixClick(sender As Object, e As EventArgs) Handles buttonProfileNameBrowse.Click
        Try
            Dim profileName As String = _gisDesktop.ShowUI(ResourceStrings.fb(480923679), RoutingHelpers.DefaultProfileName)
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480923753), profileName)
            RoutingHelpers.DefaultProfileName = profileName
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnResetPrefixClick(sender As Object, e As EventArgs) Handles ProfileNameResetButton.Click
        ' The reset writes the same fixed value to the profile entry and to
        ' RoutingHelpers.DefaultProfileName, so the two stay in step.
        _gisDesktop.SetProfileStr(ResourceStrings.fb(480923753), ResourceStrings.fb(480923723))
        RoutingHelpers.DefaultProfileName = ResourceStrings.fb(480923723)
    End Sub

    Private Sub LoadUnitOptions()
        ' 1 selects radioButtonDuration, and every other value selects radioButtonMinutes. Setting
        ' Checked raises OnTimeFormatChanged, which writes the mode back to the profile.
        If RoutingHelpers.TimeFormatMode = 1 Then
            radioButtonDuration.Checked = True
        Else
            radioButtonMinutes.Checked = True
        End If
        ' 0 selects radioButtonImperial; every other value selects radioButtonMetric.
        If RoutingHelpers.DistanceUnitMode = 0 Then
            radioButtonImperial.Checked = True
            Return
        End If
        radioButtonMetric.Checked = True
    End Sub

    ''' <summary>
    ''' Both radios raise this handler. It reads only the current Checked states and stores "1" or
    ''' "0" in the profile, matching the value given to TimeFormatMode.
    ''' </summary>
    Private Sub OnTimeFormatChanged(sender As Object, e As EventArgs) Handles radioButtonDuration.CheckedChanged, radioButtonMinutes.CheckedChanged
        If radioButtonDuration.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480924068), (1).ToString())
            RoutingHelpers.TimeFormatMode = 1
            Return
        End If
        If radioButtonMinutes.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480924068), (0).ToString())
            RoutingHelpers.TimeFormatMode = 0
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern as OnTimeFormatChanged: "1" for metric and "0" for imperial,
    ''' both in the profile and in RoutingHelpers.DistanceUnitMode.
    ''' </summary>
    Private Sub OnDistanceUnitChanged(sender As Object, e As EventArgs) Handles radioButtonMetric.CheckedChanged, radioButtonImperial.CheckedChanged
        If radioButtonMetric.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480906682), (1).ToString())
            RoutingHelpers.DistanceUnitMode = 1
            Return
        End If
        If radioButtonImperial.Checked Then
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480906682), (0).ToString())
            RoutingHelpers.DistanceUnitMode = 0
        End If
    End Sub

    Private Sub LoadExpressionList()
        ' A new RoutingExpressions store is created on each call, so the list shows whatever the
        ' expressions hold at that moment.
        _expressionStore = New RoutingExpressions(_gisDesktop)
        comboBoxDistanceExpression.Items.Clear()
        Dim selectedName As String = _gisDesktop.GetProfileStr(ResourceStrings.fb(480924036), String.Empty)
        Dim selected As Integer = -1
        For Each expression As RoutingExpression In _expressionStore.Expressions
            ' Only expressions whose NodeName equals the ResourceStrings.fb(480924157) text are
            ' listed. Others are skipped.
            If expression.NodeName = ResourceStrings.fb(480924157) Then
                comboBoxDistanceExpression.Items.Add(expression)
                If selectedName = expression.FullName Then
                    ' If several listed expressions share the stored FullName, the last one wins
                    ' because selected is overwritten on each match.
                    selected = comboBoxDistanceExpression.Items.Count - 1
                End If
            End If
        Next
        If selected <> -1 Then
            ' Setting SelectedIndex raises OnExpressionChanged, which loads the grid. With no
            ' match the combo stays at -1 after Clear, and nothing is loaded.
            comboBoxDistanceExpression.SelectedIndex = selected
        End If
    End Sub

    Private Sub OnExpressionChanged(sender As Object, e As EventArgs) Handles comboBoxDistanceExpression.SelectedIndexChanged
        dataGridDistance.Rows.Clear()
        LinkNolLabel.Visible = False
        If comboBoxDistanceExpression.SelectedIndex <> -1 Then
            Dim expression As RoutingExpression = CType(comboBoxDistanceExpression.SelectedItem, RoutingExpression)
            textDistanceName.Text = expression.ExpressionName
            _initialized = True
            dataGridDistance.Columns(0).Name = ResourceStrings.fb(480920835)
            dataGridDistance.Columns(1).Name = ResourceStrings.fb(480920846)
            ' The column setup is chosen by the first of three marker texts found in the
            ' expression, checked in this order. If none is found, the default column names set
            ' just above stay, and column 0's header and items are left as they were.
            If expression.Expression.Contains(ResourceStrings.fb(480920853)) Then
                dataGridDistance.Columns(0).HeaderText = ResourceStrings.fb(480920947)
                Dim firstColumn As DataGridViewComboBoxColumn = CType(dataGridDistance.Columns(0), DataGridViewComboBoxColumn)
                firstColumn.Items.Clear()
                firstColumn.Items.AddRange(New Object() {ResourceStrings.fb(480920904), ResourceStrings.fb(480920923), ResourceStrings.fb(480921252), ResourceStrings.fb(480921265), ResourceStrings.fb(480921229), ResourceStrings.fb(480921312), ResourceStrings.fb(480921333), ResourceStrings.fb(480921287)})
                dataGridDistance.Columns(0).Name = ResourceStrings.fb(480920947)
                dataGridDistance.Columns(1).Name = ResourceStrings.fb(480921298)
                checkBoxDistanceToll.Visible = True
                ' The toll box is ticked when the expression also contains the text that selects
                ' the third branch below.
                checkBoxDistanceToll.Checked = expression.Expression.Contains(ResourceStrings.fb(480921122))
            ElseIf expression.Expression.Contains(ResourceStrings.fb(480924122)) Then
                dataGridDistance.Columns(0).HeaderText = ResourceStrings.fb(480923950)
                Dim firstColumn As DataGridViewComboBoxColumn = CType(dataGridDistance.Columns(0), DataGridViewComboBoxColumn)
                firstColumn.Items.Clear()
                firstColumn.Items.AddRange(New Object() {ResourceStrings.fb(480920904), ResourceStrings.fb(480920923), ResourceStrings.fb(480921252), ResourceStrings.fb(480921156), ResourceStrings.fb(480921173), ResourceStrings.fb(480921514), ResourceStrings.fb(480921474), ResourceStrings.fb(480921569), ResourceStrings.fb(480921287)})
                dataGridDistance.Columns(0).Name = ResourceStrings.fb(480923950)
                dataGridDistance.Columns(1).Name = ResourceStrings.fb(480921298)
                checkBoxDistanceToll.Visible = True
                checkBoxDistanceToll.Checked = expression.Expression.Contains(ResourceStrings.fb(480921122))
            ElseIf expression.Expression.Contains(ResourceStrings.fb(480921122)) Then
                dataGridDistance.Columns(0).HeaderText = ResourceStrings.fb(480921298)
                Dim firstColumn As DataGridViewComboBoxColumn = CType(dataGridDistance.Columns(0), DataGridViewComboBoxColumn)
                firstColumn.Items.Clear()
                firstColumn.Items.AddRange(New Object() {ResourceStrings.fb(480921380), ResourceStrings.fb(480921407), ResourceStrings.fb(480921364), ResourceStrings.fb(480921445), ResourceStrings.fb(480921829), ResourceStrings.fb(480921849), ResourceStrings.fb(480923965), ResourceStrings.fb(480921287)})
                dataGridDistance.Columns(0).Name = ResourceStrings.fb(480921298)
                dataGridDistance.Columns(1).Name = ResourceStrings.fb(480920846)
                ' This branch is reached only when that text is present but neither earlier marker
                ' is, and here the toll box is hidden and cleared.
                checkBoxDistanceToll.Visible = False
                checkBoxDistanceToll.Checked = False
            Else
                checkBoxDistanceToll.Visible = False
            End If
            dataGridDistance.Columns(1).HeaderText = ResourceStrings.fb(480921298)
            ' Both lists are refilled before LoadIntoDataGrid runs, since a combo cell's value
            ' has to be among its column's Items.
            Dim valueColumn As DataGridViewComboBoxColumn = CType(dataGridDistance.Columns(1), DataGridViewComboBoxColumn)
            valueColumn.Items.Clear()
            valueColumn.Items.AddRange(New Object() {ResourceStrings.fb(480921380), ResourceStrings.fb(480921407), ResourceStrings.fb(480921364), ResourceStrings.fb(480921445), ResourceStrings.fb(480921829), ResourceStrings.fb(480921849), ResourceStrings.fb(480923965)})
            ShowExpressionName(labelDistanceNol, expression)
            ' LoadIntoDataGrid runs after the column names are set, since the names depend on the
            ' branch taken above.
            LoadIntoDataGrid(dataGridDistance, expression.Expression)
            _gisDesktop.SetProfileStr(ResourceStrings.fb(480924036), expression.FullName)
            ' After loading, a message is shown when the expression lacks the
            ' ResourceStrings.fb(480906318) text. The grid and the profile entry are still
            ' updated.
            If Not expression.Expression.Contains(ResourceStrings.fb(480906318)) Then
                _gisDesktop.ShowUI(ResourceStrings.fb(480913058), ResourceStrings.fb(480921818))
            End If
        End If
    End Sub

End Class
