' Drives a routing settings dialog with three parts: a side list that picks which tagged tab page
' is shown, combo boxes filled from a `RoutingExpressions` store, and a grid built from the text
' of the chosen link expression. Pages that are not shown are parked in `_tabControlSecond`, and
' only the selected one is moved into `TabHost`. The last page index, link expression and matrix
' start-node expression are read from and written to profile strings through `_gisDesktop`. On
' load the page is restored first, then the loaders run, and restoring a combo selection fires its
' change handler.
Imports Talbenor.SIS.GisLink.Library
Imports System.Text.RegularExpressions

Partial Public Class FormSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declaring these controls WithEvents lets Handles clauses bind to their events.
    ''' </summary>
    Friend WithEvents radioThree As RadioButton
    Friend WithEvents radioFour As RadioButton
    Friend WithEvents groupBoxSeven As GroupBox
    Friend WithEvents radioFive As RadioButton
    Friend WithEvents radioSix As RadioButton
    Friend WithEvents checkBoxTwo As CheckBox
    Friend WithEvents buttonSeventeen As Button
    Friend WithEvents labelThirteen As Label
    Friend WithEvents textBoxSix As TextBox
    Friend WithEvents buttonEighteen As Button
    Friend WithEvents labelFourteen As Label
    Friend WithEvents gridThree As DataGridView
    Friend WithEvents comboColumnFour As DataGridViewComboBoxColumn
    Friend WithEvents comboColumnFive As DataGridViewComboBoxColumn
    Friend WithEvents textColumnThree As DataGridViewTextBoxColumn
    Friend WithEvents comboBoxSix As ComboBox
    Friend WithEvents groupBoxEight As GroupBox
    Friend WithEvents buttonNineteen As Button
    Friend WithEvents buttonTwenty As Button
    Friend WithEvents listBoxTwo As ListBox
    Friend WithEvents groupBoxNine As GroupBox
    Friend WithEvents buttonTwentyOne As Button
    Friend WithEvents buttonTwentyTwo As Button
    Friend WithEvents listBoxThree As ListBox
    Friend WithEvents buttonTwentyThree As Button
    Friend WithEvents buttonTwentyFour As Button
    Friend WithEvents buttonTwentyFive As Button
    Friend WithEvents groupBoxTen As GroupBox

    ''' <summary>
    ''' Setting `ItemList.SelectedIndex` here raises `OnItemListSelectedIndexChanged`, so the saved
    ''' page is swapped in before any combo is filled.
    ''' </summary>
    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load

        ' `Convert.ToInt32` throws on a non-numeric profile string. A stored index at or past the
        ' parked page count falls back to 0; for example, a saved "9" with 7 parked pages gives 0.
        Dim nTabIndex As Integer = Convert.ToInt32(_gisDesktop.GetProfileStr("r_FRMSETTING", "0"))
        If nTabIndex >= _tabControlSecond.TabCount Then
            nTabIndex = 0
        End If
        ItemList.SelectedIndex = nTabIndex

        ' `LoadExpressions` and `LoadMatrixSettings` each build a new store, so `_expressionStore`
        ' ends up holding the one created last, by `LoadMatrixSettings`.
        Call LoadExpressions()
        Call LoadExpressionList()
        Call LoadSettings()
        Call LoadLocusNames()
        Call LoadUnitOptions()
        Call LoadMatrixSettings()

    End Sub
    ''' <summary>
    ''' Restoring a link expression during load runs `OnLinkExpressionChanged`, which hides this
    ''' label, so it is made visible again once the form is on screen.
    ''' </summary>
    Private Sub OnFormShown(sender As Object, e As EventArgs) Handles Me.Shown
        LinkNolLabel.Visible = True
    End Sub
    Private Sub OnFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' If no list entry is selected, "-1" is saved; on the next load it passes the upper-bound
        ' check, and the change handler returns early.
        _gisDesktop.SetProfileStr("r_FRMSETTING", ItemList.SelectedIndex.ToString())
    End Sub
    Private Sub OnItemListDrawItem(sender As Object, e As DrawItemEventArgs) Handles ItemList.DrawItem
        ' For a selected item, the Selected flag is cleared with Xor and the args are rebuilt, so
        ' `DrawBackground` paints LightGray instead of the system highlight; the text stays black
        ' in both branches.
        If (e.State And DrawItemState.Selected) <> 0 Then
            e = New DrawItemEventArgs(e.Graphics, e.Font, e.Bounds, e.Index, e.State Xor DrawItemState.Selected, e.ForeColor, Color.LightGray)
            e.DrawBackground()
            e.Graphics.DrawString(ItemList.Items(e.Index).ToString(), e.Font, Brushes.Black, e.Bounds, StringFormat.GenericDefault)
            e.DrawFocusRectangle()
        Else
            e.DrawBackground()
            e.Graphics.DrawString(ItemList.Items(e.Index).ToString(), e.Font, Brushes.Black, e.Bounds, StringFormat.GenericDefault)
        End If
    End Sub
    ''' <summary>
    ''' `SelectedIndex` is -1 while the list has no selection, and then the shown page is left as it
    ''' is.
    ''' </summary>
    Private Sub OnItemListSelectedIndexChanged(sender As Object, e As EventArgs) Handles ItemList.SelectedIndexChanged
        If ItemList.SelectedIndex = -1 Then
            Return
        End If

        ' Every page in `TabHost` goes back to the hidden pool first, so after the swap `TabHost`
        ' holds at most the one page matching the new index.
        For Each tabPg As TabPage In TabHost.TabPages
            _tabControlSecond.TabPages.Add(tabPg)
        Next
        TabHost.TabPages.Clear()
        Dim targetTag As String = Nothing
        ' Each list index from 0 to 6 maps to one page Tag; for example, index 4 selects the page
        ' tagged as the speed group.
        Select Case ItemList.SelectedIndex
            Case 0
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_DURATION$"

            Case 1
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_DISTANCE$"

            Case 2
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_ROAD$"

            Case 3
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_PROMOTION$"

            Case 4
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_SPEED$"

            Case 5
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_ACCESS$"

            Case 6
                targetTag = "$ROUTING_UNIT_SETTING_GROUP_IMPEDANCE$"

            Case Else
                ' Any index above 6 throws, so the list must not offer more entries than this
                ' Select covers.
                Throw New Exception("Invalid group type found.")

        End Select
        ' Returning right after the add shows only the first pooled page whose Tag matches, and it
        ' also stops the loop over the collection that just changed.
        For Each tabPg As TabPage In _tabControlSecond.TabPages
            If tabPg.Tag = targetTag Then
                TabHost.TabPages.Add(tabPg)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists only expressions whose `NodeName` marks them as link settings, and reselects the one
    ''' whose `FullName` was saved under "r_EXPNAME".
    ''' </summary>
    Private Sub LoadExpressions()

        _expressionStore = New RoutingExpressions(_gisDesktop)

        comboBoxLinkExpression.Items.Clear()
        Dim strName As String = _gisDesktop.GetProfileStr("r_EXPNAME", String.Empty)
        Dim ncomboindex As Integer = -1
        For Each prmExpression As RoutingExpression In _expressionStore.Expressions
            If prmExpression.NodeName = "RoutingUnitSettingLink" Then
                comboBoxLinkExpression.Items.Add(prmExpression)

                ' If several expressions share the saved `FullName`, the last one added wins,
                ' because the index is overwritten.
                If strName = prmExpression.FullName Then
                    ncomboindex = comboBoxLinkExpression.Items.Count - 1
                End If

            End If

        Next prmExpression
        ' Setting the index raises `OnLinkExpressionChanged`, which fills the grid; with no match
        ' nothing is selected and the grid stays as it was.
        If ncomboindex <> -1 Then
            comboBoxLinkExpression.SelectedIndex = ncomboindex
        End If

    End Sub

    ''' <summary>
    ''' Does the same for matrix start-node expressions, using its own profile key and
    ''' `CostExpressionCombo`.
    ''' </summary>
    Private Sub LoadMatrixSettings()

        _expressionStore = New RoutingExpressions(_gisDesktop)

        CostExpressionCombo.Items.Clear()
        Dim strName As String = _gisDesktop.GetProfileStr("r_EXPNAME_MATRIX_START_NODES", String.Empty)
        Dim ncomboindex As Integer = -1
        For Each prmExpression As RoutingExpression In _expressionStore.Expressions
            If prmExpression.NodeName = "RoutingUnitSettingMatrixStartNode" Then
                CostExpressionCombo.Items.Add(prmExpression)

                If strName = prmExpression.FullName Then
                    ncomboindex = CostExpressionCombo.Items.Count - 1
                End If

            End If

        Next prmExpression
        If ncomboindex <> -1 Then
            CostExpressionCombo.SelectedIndex = ncomboindex
        End If

    End Sub

    Private Sub OnLinkExpressionChanged(sender As Object, e As EventArgs) Handles comboBoxLinkExpression.SelectedIndexChanged

        ' Rows are cleared first, so rows from the previous expression never mix with the new
        ' ones.
        LinkGrid.Rows.Clear()
        LinkNolLabel.Visible = False

        If comboBoxLinkExpression.SelectedIndex <> -1 Then

            Dim prmExpression As RoutingExpression = DirectCast(comboBoxLinkExpression.SelectedItem, RoutingExpression)

            LinkNameTextBox.Text = prmExpression.ExpressionName
            _initialized = True

            ' `LoadIntoDataGrid` addresses cells by the attribute name parsed from the expression,
            ' so the column Names set in this method decide which column a parsed attribute lands
            ' in.
            LinkGrid.Columns(0).Name = "dgvLinkExpressions_Attribute"
            LinkGrid.Columns(1).Name = "dgvLinkExpressions_Equality"
            ' The tokens are tested in a fixed order: the link-toll token first, then the road
            ' token, then plain "$TOLL$". An expression holding more than one is handled by the
            ' first branch that matches.
            If prmExpression.Expression.Contains("$LINK_TOLL_EXPRESSION$") Then

                LinkGrid.Columns(0).HeaderText = "Toll Type"
                Dim oColumn As DataGridViewComboBoxColumn = DirectCast(LinkGrid.Columns(0), DataGridViewComboBoxColumn)
                oColumn.Items.Clear()
                oColumn.Items.AddRange("Is any type of Toll", "Is not any kind of Time dependent toll.", "Is a Rail based toll", "Is a Rail based toll from A to B.", "Is a Rail based toll from B to A.", "Is a Road based toll", "Is a Road based toll from A to B.", "Is a Road based toll from B to A.")
                LinkGrid.Columns(0).Name = "Toll Type"
                LinkGrid.Columns(1).Name = "Cost Band"

                ' Setting `Checked` raises `OnLinkTollCheckedChanged`, which shows the cost-band
                ' column only while the box is both visible and checked.
                LinkTollCheckBox.Visible = True
                LinkTollCheckBox.Checked = prmExpression.Expression.Contains("$TOLL$")

            ElseIf prmExpression.Expression.Contains("$LINK_ROAD$") Then

                LinkGrid.Columns(0).HeaderText = "Road Feature"
                Dim oColumn As DataGridViewComboBoxColumn = DirectCast(LinkGrid.Columns(0), DataGridViewComboBoxColumn)
                oColumn.Items.Clear()
                ' Like the other column-0 lists, this one contains the fixed toll text that
                ' `LoadIntoDataGrid` writes for a BINARY term, so that cell value is one of the
                ' combo column's items.
                oColumn.Items.AddRange("Is any type of Toll", "Is a closure push through based on time", "Is not any kind of Time dependent toll.", "Is a road closure", "Is a Rail based toll", "Is a road closure to all vehicles", "Is a road closure to vehicles", "Is a time based preferred route", "Is a preferred route", "Is a preferred route for pedestrians", "Is a preferred route for all vehicles", "Is a Road based toll from B to A.")
                LinkGrid.Columns(0).Name = "Road Feature"
                LinkGrid.Columns(1).Name = "Cost Band"
                LinkTollCheckBox.Visible = True
                LinkTollCheckBox.Checked = prmExpression.Expression.Contains("$TOLL$")

            ElseIf prmExpression.Expression.Contains("$TOLL$") Then
                LinkGrid.Columns(0).HeaderText = "Cost Band"
                Dim oColumn As DataGridViewComboBoxColumn = DirectCast(LinkGrid.Columns(0), DataGridViewComboBoxColumn)
                oColumn.Items.Clear()
                oColumn.Items.AddRange("Is a time based road closure", "Is a time based preferred route", "Is time based roadworks", "Is nighttime 45", "Is nighttime 46", "Is nighttime 47", "Is nighttime 48", "Is nighttime 55", "Is nighttime 56", "Is a time based lane closure", "Is a road closure due to weather conditions", "Is a Road based toll from B to A.")
                LinkGrid.Columns(0).Name = "Cost Band"
                LinkGrid.Columns(1).Name = "dgvLinkExpressions_Equality"

                LinkTollCheckBox.Visible = False
                LinkTollCheckBox.Checked = False

            Else
                ' The box is hidden here, but its checked state and the column-0 items from the
                ' previous expression are left unchanged.
                LinkTollCheckBox.Visible = False

            End If

            ' Column 1 gets the same cost-band list whichever branch ran; it differs from the
            ' `$TOLL$` column-0 list only by the last toll entry.
            LinkGrid.Columns(1).HeaderText = "Cost Band"
            Dim oColumn_1 As DataGridViewComboBoxColumn = DirectCast(LinkGrid.Columns(1), DataGridViewComboBoxColumn)
            oColumn_1.Items.Clear()
            oColumn_1.Items.AddRange("Is a time based road closure", "Is a time based preferred route", "Is time based roadworks", "Is nighttime 45", "Is nighttime 46", "Is nighttime 47", "Is nighttime 48", "Is nighttime 55", "Is nighttime 56", "Is a time based lane closure", "Is a road closure due to weather conditions")

            ShowExpressionName(LinkNolLabel, prmExpression)
            LoadIntoDataGrid(LinkGrid, prmExpression.Expression)

            ' Saving the full name lets `LoadExpressions` reselect this expression the next time
            ' the form loads.
            _gisDesktop.SetProfileStr("r_EXPNAME", prmExpression.FullName)

            ' The extra UI is shown only for expressions whose text lacks "1=0".
            If Not prmExpression.Expression.Contains("1=0") Then
                _gisDesktop.ShowUI("hqlpv1", "$ROUTING_INPUTS_ROUTING_FEATURES_TAB$")
            End If

        End If

    End Sub

    Private Sub OnLinkTollCheckedChanged(sender As Object, e As EventArgs) Handles LinkTollCheckBox.CheckedChanged
        LinkGrid.Columns(1).Visible = LinkTollCheckBox.Checked And LinkTollCheckBox.Visible
    End Sub

    ''' <summary>
    ''' Turns each "(attribute equality 'value')" term of an expression into grid rows. Each row
    ''' holds a value captured from the equality part in the attribute's column, the quoted value in
    ''' cell 2 and, when present, a condition in cell 1.
    ''' </summary>
    Private Sub LoadIntoDataGrid(oGrid As DataGridView, oExpression As String)

        _initialized = True

        Dim strExpression As String = RoutingHelpers.RemoveMatches(oExpression)

        ' For a term such as "(Band a')b') 'v')", the attribute is "Band", the lazy equality
        ' stretches to "a')b')" because the only " '" comes before v, and the value is "v".
        Dim oRegEx As New Regex("\((?<attribute>\w+) (?<equality>.*?)( '(?<value>.*?)')\)", RegexOptions.IgnoreCase)
        For Each oMatch As Match In oRegEx.Matches(strExpression)
            Dim nTarget As Integer
            Dim oMatchCollection As MatchCollection

            Dim lstValues As New List(Of String)
            Dim strAttribute As String = oMatch.Groups("attribute").Value
            Dim strEquals As String = oMatch.Groups("equals").Value
            Dim strEquality As String = oMatch.Groups("equality").Value
            Dim strValue As String = oMatch.Groups("value").Value
            Dim strCondition As String = oMatch.Groups("condition").Value
            Dim strConditions As String = oMatch.Groups("conditions").Value
            If strEquals <> String.Empty Then
                lstValues.Add(strEquals)
            ElseIf strEquality <> String.Empty Then
                ' Each lazy capture ends at the next "')", so the equality "a')b')" yields "a" and
                ' "b", which become two rows.
                oMatchCollection = Regex.Matches(strEquality, "(?!\)= ')(?<inner>.*?)(?:'\))")
                For Each oInnerMatch As Match In oMatchCollection
                    Dim strInner As String = oInnerMatch.Groups("inner").Value
                    If strInner <> String.Empty Then
                        lstValues.Add(strInner)
                    End If
                Next oInnerMatch

            End If
            For Each strValueItem As String In lstValues

                If strConditions = String.Empty Then

                    Dim oNewRow As New DataGridViewRow()
                    oGrid.Rows.Add(oNewRow)
                    ' Count - 2 assumes the grid keeps its trailing new-row placeholder below the
                    ' added row. For example, with 3 rows plus the placeholder, Count is 5 after
                    ' the add and the new row is index 3.
                    nTarget = oGrid.Rows.Count - 2
                    oGrid.Rows(nTarget).Cells(strAttribute).Value = strValueItem
                    oGrid.Rows(nTarget).Cells(2).Value = strValue
                    If strCondition <> String.Empty Then
                        oGrid.Rows(nTarget).Cells(1).Value = strCondition
                    End If

                Else

                    Dim oMatchCollection_1 As MatchCollection = Regex.Matches(strConditions, "(?!\)= ')(?<inner>.*?)(?:'\))")
                    For Each oInnerMatch As Match In oMatchCollection_1

                        Dim oNewRow As New DataGridViewRow()
                        oGrid.Rows.Add(oNewRow)
                        nTarget = oGrid.Rows.Count - 2
                        oGrid.Rows(nTarget).Cells(strAttribute).Value = strValueItem
                        oGrid.Rows(nTarget).Cells(2).Value = strValue
                        oGrid.Rows(nTarget).Cells(1).Value = oInnerMatch.Groups("inner").Value

                    Next oInnerMatch

                End If

            Next strValueItem

        Next oMatch

        ' The first BINARY '0' term adds one extra row with the fixed road toll item and its
        ' quoted value, after all parsed rows.
        Dim oMatch1 As Match = Regex.Match(strExpression, "(\(BINARY(?= '0' = '(?<value>.*?)'\)))", RegexOptions.IgnoreCase)
        If oMatch1.Success Then

            Dim oNewRow As New DataGridViewRow()
            oGrid.Rows.Add(oNewRow)
            Dim nTarget As Integer = oGrid.Rows.Count - 2
            oGrid.Rows(nTarget).Cells(0).Value = "Is a Road based toll from B to A."
            oGrid.Rows(nTarget).Cells(2).Value = oMatch1.Groups("value").Value

        End If

        ' The flag is left False when this returns, even though `OnLinkExpressionChanged` set it
        ' True just before calling here.
        _initialized = False

    End Sub

End Class
