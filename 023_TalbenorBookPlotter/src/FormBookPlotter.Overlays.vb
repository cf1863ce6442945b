' Drives the wizard pages that choose the plot extent, the data overlays and the page-per-item
' overlays, restoring each choice from the desktop profile and writing changes back to it.
' OnFormLoad seeds the extent page from stored values and the display bounds, and
' OnExtentOptionChanged then picks the next page, gates Next and records the choice in gvars and
' the profile. On Initialize, each overlay page refills its list view and rechecks layers whose
' names were stored as a tab-separated string. Those rechecks raise ItemChecked, whose handlers
' rebuild the index lists in gvars. Checking page-per-item layers also rebuilds the schema column
' combo from columns found in every checked layer.
Option Explicit On
Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library

Partial Public Class FormBookPlotter
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Declared WithEvents so that Handles clauses can attach event handlers to these controls.
  ''' </summary>
  Friend WithEvents DpiLabel As System.Windows.Forms.Label
  Friend WithEvents DpiCombo As System.Windows.Forms.ComboBox
  Friend WithEvents BrowseButton2 As System.Windows.Forms.Button
  Friend WithEvents GridFileTextBox As System.Windows.Forms.TextBox
  Friend WithEvents ExtentLabel As System.Windows.Forms.Label
  Friend WithEvents OverlaysButton As System.Windows.Forms.Button
  Friend WithEvents KeyMapTextBox As System.Windows.Forms.TextBox
  Friend WithEvents KeyMapLabel As System.Windows.Forms.Label
  Friend WithEvents AlignButton As System.Windows.Forms.Button
  Friend WithEvents ClearBox As System.Windows.Forms.TextBox
  Friend WithEvents FlagOneCheck As System.Windows.Forms.CheckBox
  Friend WithEvents FlagTwoCheck As System.Windows.Forms.CheckBox
  Friend WithEvents FlagThreeCheck As System.Windows.Forms.CheckBox
  Friend WithEvents MoveUpButton As System.Windows.Forms.Button
  Friend WithEvents ElapsedLabel As System.Windows.Forms.Label
  Friend WithEvents DataLabel As System.Windows.Forms.Label
  Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
  Friend WithEvents OverlayGrid As System.Windows.Forms.DataGridView
  Friend WithEvents GridNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents GridValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents GridHeaderLabel As System.Windows.Forms.Label

  'Initialise worksheet controls
  Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' With nothing selected, the selected-items option is disabled at load; OnExtentOptionChanged
    ' repeats this check when the option is picked later.
    If _gisDesktop.GetNumSel() = 0 Then
      SelectedItemsOption.Enabled = False
    End If
    'Read last used grid file
    Dim gridFileUsed As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127224), String.Empty)
    ' The stored grid file is restored only if it is non-empty and still exists on disk; otherwise
    ' PathBox and gvars.gridFile keep their current values.
    If (Not gridFileUsed = String.Empty) AndAlso System.IO.File.Exists(gridFileUsed) Then
      Me.PathBox.Text = gridFileUsed
      gvars.gridFile = gridFileUsed
    End If
    'Get last extent option
    Dim extentOptionUsed As Integer = CInt(_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127188), 0))
    ' Checking a radio here raises CheckedChanged, so OnExtentOptionChanged runs and sets
    ' NextPage, AllowNext and the profile before the rest of the load continues.
    Select Case extentOptionUsed
      Case ExtentOption.None
        ExtentPage.AllowNext = False
      Case ExtentOption.CurrentViewExtent
        ViewExtentOption.Checked = True
      Case ExtentOption.SelectedItems
        SelectedItemsOption.Checked = True
      Case ExtentOption.UserDefinedGrid
        UserGridOption.Checked = True
      Case ExtentOption.PagePerItem
        PagePerItemOption.Checked = True
      Case Else
        ' Exit Sub leaves everything after this point unset for the unknown value, including the
        ' flags, display bounds, grid alignment and page-per-item display settings.
        MsgBox(ResourceStrings.GetString(-268127177), MsgBoxStyle.Critical, gvars.appTitle)
        Exit Sub
    End Select
    'Get Display Ppi Variable Threshold Option
    If (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127023), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101)) Then
      PpiVariableThresholdCheck.Checked = True
    Else
      PpiVariableThresholdCheck.Checked = False
    End If
    gvars.PpiVariableThreshold = PpiVariableThresholdCheck.Checked
    'Get Use those extents ?
    If (_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127075), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101)) Then
      RestrictUserGridCheck.Checked = True
    Else
      RestrictUserGridCheck.Checked = False
    End If
    gvars.RestrictUserGrid = RestrictUserGridCheck.Checked

    'Store display bounds
    gvars.axesAreSpherical = (_gisDesktop.GetAxesType = 1)
    Dim displayExtentString As String = _gisDesktop.GetDisplayExtent
    ' The display extent string is split into the X and Y bounds held in gvars, with zeros passed
    ' in the remaining positions.
    DesktopExtensions.TrySplitExtent(_gisDesktop, gvars.displayX1, gvars.displayY1, 0, gvars.displayX2, gvars.displayY2, 0, displayExtentString)

    If _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127042), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101) Then
      IndexGridCheck.Checked = True
    Else
      IndexGridCheck.Checked = False
    End If

    If _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127396), ResourceStrings.GetString(-268127094)) = ResourceStrings.GetString(-268127101) Then
      OverlapShadingCheck.Checked = True
    Else
      OverlapShadingCheck.Checked = False
    End If
    LoadGridAlignment()

    gvars.keyMapName = String.Empty
    ' The stored value is upper-cased before matching. Any value that matches neither case falls
    ' back to PpiShowAllOption.
    Dim ppiDisplay As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127362), ResourceStrings.GetString(-268127457)).ToUpper
    Select Case ppiDisplay
      Case ResourceStrings.GetString(-268127446)
        PpiFilterItemOption.Checked = True
      Case ResourceStrings.GetString(-268127432)
        PpiBackgroundOption.Checked = True
      Case Else
        PpiShowAllOption.Checked = True
    End Select
    Dim backgroundColour As Integer
    ' TryParse leaves 0 when parsing fails, and 0 passes the range check. So "abc" sets the box to
    ' 0, while "300" parses but is out of range and leaves the box unchanged.
    Int32.TryParse(_gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127437), ResourceStrings.GetString(-268127251)), backgroundColour)
    If ((backgroundColour >= 0) And (backgroundColour <= 255)) Then
      BackgroundColourBox.Value = backgroundColour
    End If

  End Sub

  'Store current selection
  Private Sub OnExtentOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewExtentOption.CheckedChanged, SelectedItemsOption.CheckedChanged, UserGridOption.CheckedChanged, PagePerItemOption.CheckedChanged
    Dim selOption As Integer = ExtentOption.None
    If ViewExtentOption.Checked = True Then
      selOption = ExtentOption.CurrentViewExtent
      ExtentPage.NextPage = DataLayersPage
    End If
    If SelectedItemsOption.Checked = True Then
      ' The option is honoured only while something is selected. Otherwise it is disabled and
      ' unchecked, which raises CheckedChanged and re-enters this handler.
      If _gisDesktop.GetNumSel() > 0 Then
        selOption = ExtentOption.SelectedItems
        ExtentPage.NextPage = DataLayersPage
      Else
        SelectedItemsOption.Enabled = False
        SelectedItemsOption.Checked = False
      End If
    End If
    If UserGridOption.Checked = True Then
      selOption = ExtentOption.UserDefinedGrid
      ExtentPage.NextPage = DataLayersPage
      BrowseButton.Enabled = True
      RestrictUserGridCheck.Enabled = True
      If PathBox.Text = String.Empty Then ExtentPage.AllowNext = False
    Else
      BrowseButton.Enabled = False
      RestrictUserGridCheck.Enabled = False
    End If
    If PagePerItemOption.Checked = True Then
      selOption = ExtentOption.PagePerItem
      ' Only page-per-item routes to PpiLayersPage; the other options continue to DataLayersPage.
      ExtentPage.NextPage = PpiLayersPage
      GroupBoxBackground.Enabled = True
    Else
      GroupBoxBackground.Enabled = False
    End If
    If selOption = ExtentOption.None Then
      ExtentPage.AllowNext = False
    Else
      ExtentPage.AllowNext = True
    End If
    ' This runs after the general AllowNext rule, so the user-grid option with no chosen grid file
    ' ends with Next disabled, whatever the path box check above set.
    If selOption = ExtentOption.UserDefinedGrid And gvars.gridFile = String.Empty Then ExtentPage.AllowNext = False
    gvars.extentOption = selOption
    ' This is stored as the option number, which OnFormLoad reads back through CInt.
    _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127188), selOption.ToString)
  End Sub

  'Browse grid file
  Private Sub OnBrowseGridFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
    ' The path is cleared before the dialog opens, so cancelling leaves it empty rather than
    ' restoring the previous file.
    PathBox.Text = String.Empty
    Dim gridDialog As New System.Windows.Forms.OpenFileDialog
    gridDialog.Title = ResourceStrings.GetString(-268130576)
    gridDialog.Filter = ResourceStrings.GetString(-268130668)
    gridDialog.FilterIndex = 0
    gridDialog.Multiselect = False
    gridDialog.CheckFileExists = True
    gridDialog.FileName = String.Empty
    If gridDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
      PathBox.Text = gridDialog.FileName
      _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127224), gridDialog.FileName)
      gvars.gridFile = gridDialog.FileName()
      ExtentPage.AllowNext = True
    Else
      PathBox.Text = String.Empty
      _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127224), String.Empty)
      gvars.gridFile = String.Empty
      ExtentPage.AllowNext = False
    End If
  End Sub

#Region "Overlays"
#Region "DataOverlays"

  'Page enter - set overlay
  Private Sub OnDataLayersPageInit(ByVal sender As Object, ByVal wp As WizardPageInitEventArgs) Handles DataLayersPage.Initialize
    ' The list is refilled each time the page is entered, so earlier checks are lost. The saved
    ' names below re-establish them, and each recheck raises ItemChecked, which repopulates
    ' gvars.selectedDataOverlays.
    DesktopExtensions.FillListView(_gisDesktop, SelectedLayerList)
    gvars.selectedDataOverlays.Clear()
    Dim saveDisplays As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127257), ResourceStrings.GetString(-268127356))
    ' Any stored value other than the all-pages value, including an unknown one, selects the
    ' pages-with-data mode.
    If saveDisplays = ResourceStrings.GetString(-268127356) Then
      AllPagesOption.Checked = True
    Else
      PagesWithDataOption.Checked = True
    End If
    Dim saveOverlay As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127329), String.Empty)
    If saveOverlay <> String.Empty Then
      ' Saved names are tab-separated, and each token is compared with every item's text, so every
      ' item sharing a name is checked. For example, "Roads<tab>Parcels" checks both layers if
      ' present; tokens with no matching layer are ignored.
      Dim tokens() As String = saveOverlay.Split(ControlChars.Tab)
      Dim index As Integer
      For index = 0 To tokens.Length - 1 Step 1
        Dim string_to_compare As String = tokens(index)
        For Each itm As ListViewItem In SelectedLayerList.Items
          If itm.Text() = string_to_compare Then
            itm.Checked = True
          End If
        Next
      Next
    End If
    ' All-pages mode allows Next without any checked layer; pages-with-data mode requires at least
    ' one.
    If AllPagesOption.Checked = True Then
      DataLayersPage.AllowNext = True
    Else
      If SelectedLayerList.CheckedItems.Count > 0 Then
        If PagesWithDataOption.Checked = True Then
          DataLayersPage.AllowNext = True
        Else
          DataLayersPage.AllowNext = False
        End If
      Else
        DataLayersPage.AllowNext = False
      End If
    End If

  End Sub

  'Overlay is being clicked
  Private Sub OnDataLayerItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles SelectedLayerList.ItemChecked
    ' The list is rebuilt from scratch on every check change and holds list-view positions, not
    ' layer indices. AllowNext changes here only in pages-with-data mode.
    gvars.selectedDataOverlays.Clear()
    If SelectedLayerList.CheckedItems.Count = 0 Then
      If PagesWithDataOption.Checked = True Then
        DataLayersPage.AllowNext = False
      End If
    Else
      If PagesWithDataOption.Checked = True Then
        DataLayersPage.AllowNext = True
      End If
      For Each index As Integer In SelectedLayerList.CheckedIndices()
        gvars.selectedDataOverlays.Add(index)
      Next
    End If
  End Sub

  'Overlay radiobox state changes
  Private Sub OnOverlayModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PagesWithDataOption.CheckedChanged
    ' Only PagesWithDataOption is wired to this handler, so the else branch runs when that option
    ' becomes unchecked. Both branches persist the mode for the next page entry.
    If PagesWithDataOption.Checked = True Then
      SelectedLayerList.Enabled = True
      ' This depends on gvars.selectedDataOverlays being current, which OnDataLayerItemChecked
      ' keeps up to date.
      If gvars.selectedDataOverlays.Count > 0 Then
        DataLayersPage.AllowNext = True
      Else
        DataLayersPage.AllowNext = False
      End If
      _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127257), ResourceStrings.GetString(-268127308))
    Else
      DataLayersPage.AllowNext = True
      SelectedLayerList.Enabled = False
      _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127257), ResourceStrings.GetString(-268127356))
    End If
  End Sub

#End Region

  Private Sub OnGridAlignmentButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridAlignmentButton.Click
    Dim alignForm As New FormGridAlignment With {.StartPosition = FormStartPosition.CenterParent}
    ' ShowDialog is modal, so the label is refreshed only after the alignment form closes and has
    ' been disposed.
    alignForm.ShowDialog(Me)
    alignForm.Dispose()
    ApplyGridAlignmentLabel()
  End Sub

#Region "PpiLayers"


  Private Sub OnOverlayPageInit(ByVal sender As Object, ByVal wp As WizardPageInitEventArgs) Handles PpiLayersPage.Initialize
    ' As on the data page, rechecking saved names raises OnOverlayItemChecked. That rebuilds
    ' gvars.selectedOverlays and refreshes the schema combo once for each recheck.
    DesktopExtensions.FillListView(_gisDesktop, PpiLayerList)
    gvars.selectedOverlays.Clear()
    Dim saveOverlay As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127680), String.Empty)
    If saveOverlay <> String.Empty Then
      Dim tokens() As String = saveOverlay.Split(ControlChars.Tab)
      Dim index As Integer
      For index = 0 To tokens.Length - 1 Step 1
        Dim string_to_compare As String = tokens(index)
        For Each itm As ListViewItem In PpiLayerList.Items
          If itm.Text() = string_to_compare Then
            itm.Checked = True
          End If
        Next
      Next
    End If
    PpiLayersPage.AllowNext = (PpiLayerList.CheckedItems.Count > 0)

    ItemFilterBox.Text = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127648), String.Empty)

    ' The stored value is upper-cased before matching. Selected-items mode is restored only if
    ' there is a current selection; otherwise layer-items mode is used.
    Dim savePage As String = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127737), ResourceStrings.GetString(-268127709)).ToUpper

    If _gisDesktop.GetNumSel() = 0 Then
      SelectedItemsRadio.Enabled = False
    End If
    If SelectedItemsRadio.Enabled = True And savePage = ResourceStrings.GetString(-268127695) Then
      SelectedItemsRadio.Checked = True
    Else
      LayerItemsRadio.Checked = True
    End If
  End Sub

  Private Sub OnOverlayItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles PpiLayerList.ItemChecked
    gvars.selectedOverlays.Clear()
    If PpiLayerList.CheckedItems.Count = 0 Then
      PpiLayersPage.AllowNext = False
    Else
      PpiLayersPage.AllowNext = True
      For Each index As Integer In PpiLayerList.CheckedIndices()
        gvars.selectedOverlays.Add(index)
      Next
    End If
    ' The schema combo depends on the exact set of checked layers, so it is rebuilt after every
    ' check change.
    RefreshOverlaySchemaList()
  End Sub

  ''' <summary>
  ''' Each checked layer's schema is fetched and loaded, and each qualifying column name is counted.
  ''' Only names counted as often as there are checked layers are offered. With three checked
  ''' layers, a column found in all three is listed, while one found in two is not.
  ''' </summary>
  Private Sub RefreshOverlaySchemaList()
    PpiSchemaColumnCombo.Items.Clear()
    Dim columnName As String
    Dim columnCounts As New Hashtable(100)
    Dim index As Integer
    Dim count As Integer
    Dim savedColumn As String
    Dim found As Boolean
    For Each item As ListViewItem In PpiLayerList.CheckedItems
      Dim overlayName As String = item.Text
      Dim overlayIndex As Integer = DesktopExtensions.FindLayerIndexByName(_gisDesktop, overlayName, False)
      _gisDesktop.GetOverlaySchema(overlayIndex, ResourceStrings.GetString(-268127551))
      _gisDesktop.LoadSchema(ResourceStrings.GetString(-268127551))
      ' The loop runs over the column count reported for the loaded schema and reads each column
      ' name by position.
      For index = 0 To _gisDesktop.GetInt(11, 0, ResourceStrings.GetString(-268127506)) - 1
        columnName = _gisDesktop.GetStr(12, index, ResourceStrings.GetString(-268127489))
        ' AndAlso keeps Last() from running on names that fail MatchesPattern; the final character
        ' must equal one of two resource values.
        If DesktopExtensions.MatchesPattern(columnName) AndAlso (CStr(columnName.Last()) = ResourceStrings.GetString(-268127601) Or CStr(columnName.Last()) = ResourceStrings.GetString(-268127609)) Then
          ' A Hashtable returns Nothing for a missing key, so a column's first sighting adds it
          ' with a count of 1.
          If IsNothing(columnCounts(columnName)) Then
            columnCounts.Add(columnName, 1)
          Else
            count = CInt(columnCounts(columnName))
            count = count + 1
            columnCounts(columnName) = count
          End If
        End If
      Next
    Next
    ' When no column qualifies, the combo stays empty, the saved column keeps its previous
    ' value and PpiSchemaColumn is cleared.
    If columnCounts.Count > 0 Then
      savedColumn = _gisDesktop.GetProfileStr(ResourceStrings.GetString(-268127585), String.Empty)
      found = False
      PpiSchemaColumnCombo.Items.Add(_defaultSchemaText)
      ' Hashtable enumeration order is not insertion order, so the columns after the default entry
      ' may appear in any order.
      For Each entry As DictionaryEntry In columnCounts
        If entry.Value = PpiLayerList.CheckedItems.Count Then
          PpiSchemaColumnCombo.Items.Add(entry.Key)
          If entry.Key = savedColumn Then
            found = True
          End If
        End If
      Next
      ' The saved column is reselected only if it is still offered; otherwise the default entry is
      ' shown.
      If found Then
        PpiSchemaColumnCombo.Text = savedColumn
      Else
        PpiSchemaColumnCombo.Text = _defaultSchemaText
      End If
      ' The profile stores the combo text, which may be the default entry. That entry maps to an
      ' empty PpiSchemaColumn.
      _gisDesktop.SetProfileStr(ResourceStrings.GetString(-268127585), PpiSchemaColumnCombo.Text)
      If PpiSchemaColumnCombo.Text = _defaultSchemaText Then
        gvars.PpiSchemaColumn = String.Empty
      Else
        gvars.PpiSchemaColumn = PpiSchemaColumnCombo.Text
      End If
    Else
      gvars.PpiSchemaColumn = String.Empty
    End If
  End Sub

#End Region
#End Region


End Class
