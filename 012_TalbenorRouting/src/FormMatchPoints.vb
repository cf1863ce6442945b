' Matches points in a "from" overlay to points in a "to" overlay and draws a route between each
' matched pair, with the dialog remembering its layer and field choices in profile strings. Load,
' the browse buttons and the field boxes resolve the two overlays and decide whether Run is
' enabled. Run opens a cursor on each overlay and builds a RouteCostDatabase with one table per
' side. It copies the cursor rows into those tables through InsertMatchPointRecords, asks the user
' to confirm the match count, then calls CreateRoutes to turn every matched row into a route or a
' straight line. The schema lists and the shared progress form tie these steps together, so the
' order of calls inside RunButton_Click matters.
Imports Talbenor.SIS.GisLink.Library
Imports System.Text
Imports System.Globalization

Public Class FormMatchPoints

    ''' <summary>
    ''' Every map read, map write and profile read or write in the dialog goes through this desktop
    ''' session.
    ''' </summary>
    Dim Sis As Desktop
    ''' <summary>
    ''' Attribute names whose schema fields follow the match field in each column spec that
    ''' ReturnAttributes builds. The same list object is handed to FormLineAttributes, so any change
    ''' that form makes is seen by the next run.
    ''' </summary>
    Dim FromOverlaySchema As ArrayList = New ArrayList
    Dim ToOverlaySchema As ArrayList = New ArrayList
    ''' <summary>
    ''' Schema field names resolved from FromOverlaySchema, in the same order, by
    ''' ReadAttributesForMatchPoints during a run. AddAttributesToCurrentItem reads them back, and
    ''' the last character of each name picks the setter it uses.
    ''' </summary>
    Dim FromPropertiesSchema As ArrayList = New ArrayList
    Dim ToPropertiesSchema As ArrayList = New ArrayList
    ''' <summary>
    ''' -1 means no overlay is resolved; SetOKButtonState keeps Run disabled while either index is
    ''' -1.
    ''' </summary>
    Dim ToOverlayIndex As Integer = -1
    Dim FromOverlayIndex As Integer = -1
    ''' <summary>
    ''' Progress form created in RunButton_Click and reused by InsertMatchPointRecords, so it must
    ''' be assigned before any insert runs.
    ''' </summary>
    Dim MatchProgress As FormProgress


    ''' <summary>
    ''' The form cannot work without a desktop session, so one is required here and every later step
    ''' uses it.
    ''' </summary>
    Public Sub New(Sis As Desktop)
        InitializeComponent()
        Me.Sis = Sis
        RouteCostMessage = String.Empty
    End Sub


    Private Sub FormMatchPoints_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The panel setup for the Match command runs before the profile restore below, so the
        ' restored values land on controls that are already prepared.
        RoutingHelpers.InitialiseRoutingPanel(Sis, RoutingCommand.Match, Me)

        ' SelectionCheck is enabled only when something is selected and the first selected item's
        ' "ID" value equals Desktop.GIS_TYPE_LINE; otherwise it keeps its designer state. The item
        ' is closed again right after the check.
        If Sis.GetNumSel > 0 Then
            Sis.OpenSel(0)
            If Sis.GetStr(0, 0, "ID") = Desktop.GIS_TYPE_LINE Then
                SelectionCheck.Enabled = True
            End If
            Sis.CloseItem()
        End If

        'Load profile information
        Dim CurrentlayerFrom As String = Sis.GetProfileStr("routeMatchLayerFrom", String.Empty)
        ' A remembered layer name that no longer resolves leaves the index at -1 and the text box
        ' untouched, so SetOKButtonState below keeps Run disabled until a layer is picked.
        FromOverlayIndex = RoutingHelpers.FindOverlayIndexByName(Sis, CurrentlayerFrom)
        If FromOverlayIndex <> -1 Then
            FromLayerBox.Text = CurrentlayerFrom
            'Read profile
            RoutingHelpers.SelectSchemaField(Sis, FromFieldBox, FromOverlayIndex, Sis.GetProfileStr("routeMatchAttributeTypeFrom", String.Empty))
        End If

        Dim Currentlayerto As String = Sis.GetProfileStr("routeMatchLayerTo", String.Empty)
        ToOverlayIndex = RoutingHelpers.FindOverlayIndexByName(Sis, Currentlayerto)
        If ToOverlayIndex <> -1 Then
            ToLayerBox.Text = Currentlayerto
            'Read profile
            RoutingHelpers.SelectSchemaField(Sis, ToFieldBox, ToOverlayIndex, Sis.GetProfileStr("routeMatchAttributeTypeTo", String.Empty))
        End If

        ' Called once both sides are restored, because the Run state depends on both indexes and
        ' both field selections.
        SetOKButtonState()
    End Sub

    Private Sub FormMatchPoints_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Giving the tree focus at start lets its selected node be drawn with the default
        ' highlight rather than the blue colour that ExpressionTree_DrawNode uses when the tree is
        ' unfocused.
        ExpressionTree.Focus()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' Closes the dialog without running a match; profile values chosen so far have already
        ' been saved by the change handlers.
        Me.Close()
    End Sub

    Private Sub RunButton_Click(sender As Object, e As EventArgs) Handles RunButton.Click

        ' Both indexes are looked up again from the text boxes, because
        ' SelectionCheck_CheckedChanged can change FromLayerBox.Text without touching
        ' FromOverlayIndex.
        FromOverlayIndex = RoutingHelpers.FindOverlayIndexByName(Sis, FromLayerBox.Text)
        ToOverlayIndex = RoutingHelpers.FindOverlayIndexByName(Sis, ToLayerBox.Text)

        If FromOverlayIndex = -1 Or ToOverlayIndex = -1 Then
            Sis.ShowUI("Error", "Check match layers have been selected correctly.")
            Exit Sub
        End If

        Dim EngineName As String = String.Empty
        Dim CurrentExpressionName As String = String.Empty
        Dim CurrentExpression As String = String.Empty
        Dim CurrentUnits As String = String.Empty
        Dim CurrentNoGoArea As String = String.Empty

        ' The engine name, expression, units and no-go area are returned through ByRef arguments.
        ' A False result means no expression is chosen, and the run stops before any cursor or
        ' database is opened.
        If RoutingExpressions.GetSelectedRoutingExpression(OptionTabs, EngineName, CurrentExpressionName, CurrentExpression, CurrentUnits) = True Then

            If RoutingHelpers.ValidateSpatialFilter(Sis, SpatialFilterBox, CurrentNoGoArea) = False Then
                Exit Sub
            End If

            ' The no-go layer has to resolve only when the expression came from the expression
            ' tab, whose Tag is "SIS".
            If EngineName = "SIS" And RoutingHelpers.FindOverlayIndexByName(Sis, NoGoBox.Text) = -1 Then
                Sis.ShowUI("Error", "The no-go area layer could not be found.")
                Exit Sub
            End If

        Else
            Sis.ShowUI("Error", "No routing expression has been selected.")
            Exit Sub
        End If

        ' Turns the displayed field names into schema field names; a name the overlay does not
        ' have becomes an empty string.
        Dim FromSchemaField As String = ReadOverlaySchema(Sis, FromOverlayIndex, FromFieldBox.Text)
        Dim ToSchemaField As String = ReadOverlaySchema(Sis, ToOverlayIndex, ToFieldBox.Text)

        ' Both buttons stay disabled for the rest of the run, and only the two early database
        ' failure exits enable them again.
        Button_OK.Enabled = False
        RunButton.Enabled = False

        If SelectionCheck.Checked = True And Sis.GetNumSel > 0 Then
            'Create list of objects required (it's ok if the list is empty)
            Sis.CreateListFromSelection(ListMatch)
            'Open the cursor using the list of objects above
            Dim CursorWhere As String = ReturnAttributes(FromOverlayIndex, FromSchemaField, FromOverlaySchema)
            ' The selection list is only needed to open the cursor, so it is emptied straight
            ' afterwards.
            Sis.OpenListCursor(CursorMatchFrom, ListMatch, CursorWhere)
            'Empty the list of objects
            RoutingHelpers.ClearListSafely(Sis, ListMatch)
        Else
            Dim CursorWhere As String = ReturnAttributes(FromOverlayIndex, FromSchemaField, FromOverlaySchema)
            ' Without the selection option, the from cursor covers the whole from overlay, using
            ' the same column spec as the selection path.
            Sis.OpenOverlayCursor(CursorMatchFrom, FromOverlayIndex, CursorWhere, 0)
        End If

        'Open cursor for To items
        Dim CursorWhereTo As String = ReturnAttributes(ToOverlayIndex, ToSchemaField, ToOverlaySchema)
        ' The to side always reads its whole overlay, whatever the selection option says.
        Sis.OpenOverlayCursor(CursorMatchTo, ToOverlayIndex, CursorWhereTo, 0)

        ' Each overlay is counted with an empty filter, and these counts are the denominators for
        ' the progress bar in InsertMatchPointRecords. The scan list is then emptied.
        Dim CountMatchPointFrom As Integer = Sis.ScanOverlay(ListMatchScan, CShort(FromOverlayIndex), String.Empty, String.Empty)
        Dim CountMatchPointTo As Integer = Sis.ScanOverlay(ListMatchScan, CShort(ToOverlayIndex), String.Empty, String.Empty)
        RoutingHelpers.ClearListSafely(Sis, ListMatchScan)

        Dim db As RouteCostDatabase = Nothing
        Try
            ' A failing constructor leaves db as Nothing, and that case is handled together with a
            ' stored LastException just below.
            db = New RouteCostDatabase(dbName)
        Catch
            ' The database could not be made, for example because its old file is still open.
        End Try
        ' Both cursors are closed and both buttons re-enabled on this exit, so the user can fix
        ' the problem and run again.
        If IsNothing(db) OrElse IsNothing(db.LastException) = False Then
            Sis.ShowUI("Error", "Match points could not be created.")
            Sis.CloseCursor(CursorMatchFrom)
            Sis.CloseCursor(CursorMatchTo)
            Button_OK.Enabled = True
            RunButton.Enabled = True
            Exit Sub
        End If

        ' Or evaluates both operands, so the to table is still attempted when the from table
        ' fails. Each table gets the same column spec string that was used to open its cursor.
        If db.CreateMatchPointsFromTable(ReturnAttributes(FromOverlayIndex, FromSchemaField, FromOverlaySchema)) = False Or db.CreateMatchPointsToTable(ReturnAttributes(ToOverlayIndex, ToSchemaField, ToOverlaySchema)) = False Then
            Sis.ShowUI("Error", String.Format("Error creating match point tables: {0}", db.LastException))
            db.CloseDb()
            Sis.CloseCursor(CursorMatchFrom)
            Sis.CloseCursor(CursorMatchTo)
            Button_OK.Enabled = True
            RunButton.Enabled = True
            Exit Sub
        End If


        Dim frmProgress As FormProgress = New FormProgress

        frmProgress.StartPosition = FormStartPosition.CenterScreen

        frmProgress.Show()

        ' Stored in the field so InsertMatchPointRecords writes its messages and progress to this
        ' same form rather than opening its own.
        MatchProgress = frmProgress
        Dim CancelState As Boolean = False

        ' The bar runs from 1 to 100 because the insert and route loops set it to whole
        ' percentages.
        frmProgress.ProgressBar.Minimum = 1
        frmProgress.ProgressBar.Maximum = 100
        frmProgress.ProgressBar.Value = 1
        frmProgress.MessageTextBox.Text = "Reading the match points..."
        Application.DoEvents()

        ' Fills FromPropertiesSchema and ToPropertiesSchema. This has to happen before
        ' CreateRoutes, because AddAttributesToCurrentItem reads those lists to copy attributes
        ' onto each route.
        ReadAttributesForMatchPoints(Sis, FromOverlayIndex, FromOverlaySchema, FromPropertiesSchema)
        ReadAttributesForMatchPoints(Sis, ToOverlayIndex, ToOverlaySchema, ToPropertiesSchema)

        ' MatchFrom and MatchTo select the cursor and target table inside InsertMatchPointRecords.
        ' A cancel during the from pass skips the to pass entirely.
        InsertMatchPointRecords(db, MatchFrom, ReturnAttributes(FromOverlayIndex, FromSchemaField, FromOverlaySchema), CountMatchPointFrom)
        If frmProgress.CancelClicked = True Then
            'cancel state is true
            CancelState = True
        End If

        If CancelState = False Then
            InsertMatchPointRecords(db, MatchTo, ReturnAttributes(ToOverlayIndex, ToSchemaField, ToOverlaySchema), CountMatchPointTo)
        End If

        If frmProgress.CancelClicked = True Then
            'cancel state is true
            CancelState = True
        End If

        ' The cursors and the progress form are closed whether or not the user cancelled.
        Sis.CloseCursor(CursorMatchFrom)
        Sis.CloseCursor(CursorMatchTo)
        frmProgress.Close()

        Dim NumRoutes As Integer

        'Check count of routes and get user confirmation
        If CancelState = False Then
            ' The route count comes from the database after both inserts, not from the overlay
            ' counts, and the same number later scales the route progress bar.
            NumRoutes = db.CountMatchPointRoutes()
            If NumRoutes > 0 Then
                Dim RouteEntities As String = "route"
                ' A count of one shows the word "route" on its own, while any other count carries
                ' the number, so 3 gives "3 routes".
                If NumRoutes <> 1 Then
                    RouteEntities = NumRoutes & " routes"
                End If
                ' The dialog reply is upper-cased and searched for "YES"; any other reply skips
                ' route creation but still saves the profile and closes.
                If Sis.ShowUI("Routes ready to create", String.Format("No. of routes to create is {0}. Would you like to proceed?", RouteEntities)).ToUpper.Contains("YES") Then
                    CreateRoutes(db, EngineName, CurrentExpression, CurrentUnits, CurrentNoGoArea, NumRoutes)
                End If
            Else
                Sis.ShowUI("No Match Points", "There are no match points to match")
            End If
        End If

        ' The database is closed on every path that gets past table creation, including cancel and
        ' a declined prompt.
        db.CloseDb()

        Me.Cursor = Cursors.Default

        'Store profile information
        Sis.SetProfileStr("routeMatchLayerFrom", FromLayerBox.Text)
        ' The layer and field choices are saved even after a cancel, so the next opening restores
        ' them.
        Sis.SetProfileStr("routeMatchAttributeTypeFrom", FromFieldBox.Text)
        Sis.SetProfileStr("routeMatchLayerTo", ToLayerBox.Text)
        Sis.SetProfileStr("routeMatchAttributeTypeTo", ToFieldBox.Text)

        ' The engine and expression name are remembered under their profile keys for the next time
        ' the panel is set up.
        Sis.SetProfileStr(RoutingEngineProfile, EngineName)
        Sis.SetProfileStr(LastMatchProfile, CurrentExpressionName)

        Me.Close()

    End Sub

    Private Sub OptionTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OptionTabs.SelectedIndexChanged
        ' Only the tab tagged "SIS" holds the expression tree, so focus moves to it only for that
        ' tab.
        If OptionTabs.SelectedTab.Tag = "SIS" Then
            ExpressionTree.Focus()
        End If
    End Sub

    Private Sub SpatialFilterBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SpatialFilterBox.SelectedIndexChanged
        Dim SpatialFilter As String = String.Empty
        ' The first entry is stored as an empty spatial filter.
        If SpatialFilterBox.SelectedIndex > 0 Then
            ' Index 0 and no selection (-1) are both stored as an empty filter; any later entry is
            ' stored by its text.
            SpatialFilter = SpatialFilterBox.SelectedItem.ToString
        End If
        Sis.SetProfileStr(SpatialFilterProfile, SpatialFilter)

    End Sub

    Private Sub ExpressionTree_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles ExpressionTree.DrawNode
        ' While the tree is unfocused, its selected node is coloured blue so the selection stays
        ' visible. Both branches still let the control draw the node itself.
        If ((e.State And TreeNodeStates.Selected) <> 0) And ExpressionTree.Focused = False Then
            ' Mono repaints a node on every ForeColor set, so it is set only when it changes.
            If e.Node.ForeColor <> Color.Blue Then e.Node.ForeColor = Color.Blue
            e.DrawDefault = True
        Else
            e.DrawDefault = True
        End If
    End Sub

    Private Sub ExpressionTree_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles ExpressionTree.BeforeSelect
        If IsNothing(ExpressionTree.SelectedNode) = False Then
            ' The old node goes back to black before the new one turns blue, so at most one node
            ' is blue at a time.
            ExpressionTree.SelectedNode.ForeColor = Color.Black
        End If
        e.Node.ForeColor = Color.Blue
    End Sub

    Private Sub NoGoBrowseButton_Click(sender As Object, e As EventArgs) Handles NoGoBrowseButton.Click
        ' The picked layer name is stored in the "routeMatchMatchEx" profile entry;
        ' RunButton_Click checks NoGoBox.Text again before routing.
        Dim TempName As String = String.Empty
        Dim TempType As Integer

        'Launch dialog box, if a feature was chosen
        If RoutingHelpers.TryGetPickedOverlay(Sis, "Create routing MatchEx", NoGoBox.Text, 0, TempType, TempName) = True Then
            'update text box
            NoGoBox.Text = TempName
            'profile
            Sis.SetProfileStr("routeMatchMatchEx", TempName)

        End If

    End Sub

    Private Sub FromLayerBrowseButton_Click(sender As Object, e As EventArgs) Handles FromLayerBrowseButton.Click
        ' The picker writes the chosen index straight into FromOverlayIndex through its ByRef
        ' argument. The field box is then refilled and the remembered field is reselected if this
        ' layer has it.
        Dim StringLayerName As String = String.Empty

        'Launch dialog box, if a feature was chosen
        If RoutingHelpers.TryGetPickedOverlay(Sis, "Return value", FromLayerBox.Text, 2, FromOverlayIndex, StringLayerName) = True Then
            'update text box
            FromLayerBox.Text = StringLayerName
            'profile
            Sis.SetProfileStr("routeMatchLayerFrom", StringLayerName)
            'check current profile
            RoutingHelpers.SelectSchemaField(Sis, FromFieldBox, FromOverlayIndex, Sis.GetProfileStr("routeMatchAttributeTypeFrom", String.Empty))
        End If

        SetOKButtonState()
    End Sub

    ''' <summary>
    ''' Run is enabled only when both overlays resolved and both field boxes have a selection;
    ''' Button_OK is not affected.
    ''' </summary>
    Private Sub SetOKButtonState()
        Dim OKButNew As Boolean = True
        If FromOverlayIndex = -1 Or ToOverlayIndex = -1 _
      Or FromFieldBox.SelectedIndex = -1 Or FromFieldBox.SelectedIndex = -1 _
      Or ToFieldBox.SelectedIndex = -1 Or ToFieldBox.SelectedIndex = -1 Then
            OKButNew = False
        End If
        RunButton.Enabled = OKButNew
    End Sub

    Private Sub ToLayerBrowseButton_Click(sender As Object, e As EventArgs) Handles ToLayerBrowseButton.Click
        Dim StringLayerName As String = String.Empty

        If RoutingHelpers.TryGetPickedOverlay(Sis, "Optional route filter", ToLayerBox.Text, 2, ToOverlayIndex, StringLayerName) = True Then
            'update text box
            ToLayerBox.Text = StringLayerName
            'profile
            Sis.SetProfileStr("routeMatchLayerTo", StringLayerName)
            RoutingHelpers.SelectSchemaField(Sis, ToFieldBox, ToOverlayIndex, Sis.GetProfileStr("routeMatchAttributeTypeTo", String.Empty))
        End If

        SetOKButtonState()
    End Sub

    Private Sub SelectionCheck_CheckedChanged(sender As Object, e As EventArgs) Handles SelectionCheck.CheckedChanged
        ' Checking the option tries to fill the from layer from the current selection and locks
        ' the browse button, so the layer cannot differ from the selected objects.
        If SelectionCheck.Checked = True Then
            Dim SelectionValue As String = String.Empty

            'Create list of selected objects
            Sis.CreateListFromSelection(ListMatch)
            'Interrogate the list details 
            Dim ListDetails As String() = Sis.GetListDetails(ListMatch).Split(New Char() {":"c})
            ' GetListDetails returns colon-separated numbers, and the first is the object count
            ' used in the match below.
            Dim NumObjects As Integer = ListDetails(0)
            Dim TotalVertices As Integer = ListDetails(1) 'not in use
            ' Looks for the first index whose GetInt(5, ...) value is not 14, is at least 2 and
            ' equals the selected object count; for example, three selected objects pick the first
            ' index whose value is 3. If no index matches, FromLayerBox keeps its earlier text.
            For ItemIndex As Integer = 0 To Sis.GetInt(4, 0, "") - 1
                If Sis.GetInt(5, ItemIndex, "") <> 14 AndAlso Sis.GetInt(5, ItemIndex, "") >= 2 AndAlso Sis.GetInt(5, ItemIndex, "") = NumObjects Then
                    FromLayerBrowseButton.Enabled = False
                    SelectionValue = Sis.GetStr(5, ItemIndex, "")
                    FromLayerBox.Text = SelectionValue
                    Exit For
                End If
            Next
            ' The list was only needed for counting and is emptied before leaving.
            Sis.EmptyList(ListMatch)

        Else
            ' Unchecking clears the layer text, so RunButton_Click re-resolves it and reports an
            ' error until a layer is picked again.
            FromLayerBrowseButton.Enabled = True
            FromLayerBox.Text = String.Empty
        End If
        SetOKButtonState()
    End Sub

    ''' <summary>
    ''' With a heading, "wtext" or "text" plus a tab comes first, then one extra tab when the list
    ''' is not empty, then every item followed by a tab. For example, a heading and the list A, B
    ''' give "text", tab, tab, "A", tab, "B", tab.
    ''' </summary>
    Private Function ReturnAttributes(ByVal TypeIndex As Integer, ByVal ArrayList As ArrayList, ByVal WithHeading As Boolean) As String
        Dim sbAttributes As StringBuilder = New StringBuilder
        If WithHeading = True Then
            If RoutingHelpers.UseGreatCircle Then
                sbAttributes.Append("wtext" & vbTab)
            Else
                sbAttributes.Append("text" & vbTab)
            End If
        End If
        ' The extra tab is added only when the heading is present and at least one item follows.
        If WithHeading = True And ArrayList.Count > 0 Then
            sbAttributes.Append(vbTab)
        End If

        For Each item As String In ArrayList
            sbAttributes.Append(item)
            sbAttributes.Append(vbTab)
        Next

        Return sbAttributes.ToString
    End Function

    Private Sub ReadAttributesForMatchPoints(Sis As Desktop, ByVal TypeIndex As Integer, ByVal FromOverlaySchema As ArrayList, ByVal TargetArray As ArrayList)
        ' The target is cleared first, and one entry is added per name in order, including empty
        ' strings for names not found. That keeps positions aligned with the column order
        ' AddAttributesToCurrentItem expects.
        TargetArray.Clear()
        For Each SchemaItem As String In FromOverlaySchema
            TargetArray.Add(ReadOverlaySchema(Sis, TypeIndex, SchemaItem))
        Next
    End Sub

    'Returns the schema field name of the given attribute. If attribute is missing, returns an empty string
    Private Function ReadOverlaySchema(Sis As Desktop, ByVal TypeIndex As Integer, ByVal Attribute As String) As String
        ' Empty is the result when no column matches.
        ReadOverlaySchema = String.Empty
        'Update Sis interface variables
        Sis.GetOverlaySchema(CShort(TypeIndex), "0")
        ' The schema is fetched into slot "0" and loaded again on every call, so each lookup
        ' reflects the overlay's current schema.
        Sis.LoadSchema("0")

        ' Loops over the count from GetInt(11, ...) and returns the ASC_REAL_NAME of the first
        ' entry whose ASC_COL_NAME equals Attribute.
        For index As Integer = 0 To Sis.GetInt(11, 0, String.Empty) - 1
            If Sis.GetStr(12, index, ASC_COL_NAME) = Attribute Then
                ReadOverlaySchema = Sis.GetStr(12, index, ASC_REAL_NAME)
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Row columns 0 to 4 hold the from X, from Y, from ID, to X and to Y read in CreateRoutes, so
    ''' attributes start at column 5. From attributes come first, then to attributes.
    ''' </summary>
    Public Sub AddAttributesToCurrentItem(dt As DataTable, rowNo As Integer)
        Dim HeadersCount As Integer = 5

        For Each header As String In FromPropertiesSchema
            Select Case Strings.Right(header, 1)
                Case "S"
                    Sis.SetStr(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
                Case "I"
                    Sis.SetInt(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
                Case "F"
                    Sis.SetFlt(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
            End Select
            HeadersCount += 1
        Next

        ' The to attributes continue from the column where the from attributes stopped.
        For Each header As String In ToPropertiesSchema
            Select Case Strings.Right(header, 1)
                Case "S"
                    Sis.SetStr(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
                Case "I"
                    Sis.SetInt(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
                Case "F"
                    Sis.SetFlt(0, 0, "SetData " & header, dt.Rows(rowNo).Item(HeadersCount))
            End Select
            HeadersCount += 1
        Next

    End Sub

    ''' <summary>
    ''' Turns every matched row into map items on a new internal overlay. Each row becomes a found
    ''' route with snapping extensions where needed, or a straight line when no routing expression
    ''' is used or when route finding throws. The display is suspended for the whole loop.
    ''' </summary>
    Public Sub CreateRoutes(db As RouteCostDatabase, RoutingEngine As String, RoutingExpression As String, RoutingUnits As String, NoGoArea As String, ByVal NumRoutes As Integer)
        Dim ApplyBarriers As Boolean = MaxLimitCheck.Checked
        Dim Filter As Double = 0

        Try
            ' A value that fails to convert leaves Filter at 0, which the barrier check below
            ' rejects.
            Filter = DistanceBox.Text
        Catch
        End Try

        ' The distance limit applies only when MaxLimitCheck is ticked, and then it must be
        ' positive.
        If ApplyBarriers = True And Filter <= 0 Then
            Sis.ShowUI("Error", "Invalid filter value")
            Exit Sub
        End If

        Dim frmProgress As FormProgress = New FormProgress

        frmProgress.StartPosition = FormStartPosition.CenterScreen

        frmProgress.Show()

        frmProgress.MessageTextBox.Text = "Creating routes... "
        frmProgress.ProgressBar.Minimum = 1
        frmProgress.ProgressBar.Maximum = 100
        frmProgress.ProgressBar.Value = 1

        Application.DoEvents()

        ' The new internal overlay goes at the position returned by GetInt(4, 0, ...), and that
        ' position is then recorded through DESKTOP_SIS_added_items.
        Dim FlattenPosition As Integer = Sis.GetInt(4, 0, "")
        Sis.CreateInternalOverlay(ListFlatten, CShort(FlattenPosition))
        Sis.SetInt(4, 0, DesktopExt.DESKTOP_SIS_added_items, FlattenPosition)

        Dim RouteCount As Integer = 0

        Dim dr As DataTable
        dr = db.GetMatchPointsMatches
        ' Display updates are off during the loop and are turned back on before the redraw at the
        ' end, including after a cancel.
        RoutingHelpers.SetDisplayFlag(Sis, False)
        Dim StorePreviousItem As String = String.Empty
        For i As Integer = 0 To dr.Rows.Count - 1

            ' Each matched row holds the from point, the from match ID and the to point in columns
            ' 0 to 4.
            Dim FromX As Double = dr.Rows(i).Item(0)
            Dim FromY As Double = dr.Rows(i).Item(1)
            Dim ToX As Double = dr.Rows(i).Item(3)
            Dim ToY As Double = dr.Rows(i).Item(4)
            Dim FromMatchPointID As String = dr.Rows(i).Item(2)

            Dim RouteDistance As Double = RoutingHelpers.MeasureDistanceBetween(Sis, FromX, FromY, ToX, ToY)

            Dim Include As Boolean = True

            If ApplyBarriers = True And RouteDistance > Filter Then
                Include = False
            End If

            ' Pairs at a measured distance of 1 or less are never routed. With a limit of 500, a
            ' pair 620 apart is also skipped, and skipped pairs do not count towards the progress.
            If RouteDistance <= 1 Then
                Include = False
            End If

            If Include = True Then

                If RouteCount = 0 Then
                    StorePreviousItem = FromMatchPointID
                End If
                If StorePreviousItem <> FromMatchPointID Then
                    StorePreviousItem = FromMatchPointID
                End If
                RouteCount += 1

                ' When the expression equals Desktop.GIS_TYPE_LINE, no route is searched and a
                ' straight line is drawn instead.
                If RoutingExpression = Desktop.GIS_TYPE_LINE Then
                    CreateLineString(FromX, FromY, ToX, ToY, FromMatchPointID)
                    AddAttributesToCurrentItem(dr, i)

                    Sis.UpdateItem()
                Else
                    Try
                        ' The segment label combines the engine, the no-go layer index and the
                        ' spatial filter. An exception here or in the later steps falls back to a
                        ' straight line.
                        Dim RouteReply As String = Sis.FindRoute(FromX, FromY, 0, ToX, ToY, 0, RoutingExpression, RoutingHelpers.BuildSegmentLabel(RoutingEngine, True, RoutingHelpers.FindOverlayIndexByName(Sis, NoGoBox.Text), NoGoArea))
                        Dim LineStringX As Double
                        Dim LineStringY As Double
                        ' The two summary values become the no-go and distance costs. When the
                        ' summary cannot be read, nothing is stored for this pair.
                        If RoutingHelpers.TryReadRouteSummary(RoutingEngine, RouteReply, LineStringX, LineStringY) = True Then
                            Dim ContinueWithPreviousCode As Boolean = False

                            ' A found route longer than the limit is deleted and gets no
                            ' attributes or extensions.
                            If ApplyBarriers = True AndAlso Sis.GetFlt(0, 0, DistanceId) > Filter Then
                                ContinueWithPreviousCode = True
                                Sis.DeleteItem()
                            End If
                            If ContinueWithPreviousCode = False Then
                                ' The route is labelled with the from match ID, so every item
                                ' drawn for one pair shares that ID.
                                Sis.SetStr(0, 0, RouteId, FromMatchPointID)
                                Sis.SetStr(0, 0, "RoutingEngineName", RoutingHelpers.DefaultProfileName)
                                Sis.SetStr(0, 0, "CostExpression", RoutingHelpers.FormatMeasurement(Sis, RoutingExpression, RoutingUnits, LineStringX, LineStringY).Replace(vbTab, ", "))
                                Sis.SetFlt(0, 0, RouteCostNoGoUnits, LineStringX)
                                Sis.SetFlt(0, 0, RouteCostDistanceUnits, LineStringY)
                                Sis.SetStr(0, 0, RouteType, RouteMatch)

                                AddAttributesToCurrentItem(dr, i)
                                Sis.UpdateItem()

                                Dim MatchPointFromEndX As Double
                                Dim MatchPointFromEndY As Double
                                Dim MatchPointToEndX As Double
                                Dim MatchPointToEndY As Double

                                'Get coordinates of end nodes
                                RoutingHelpers.GetFirstAndLastPoints(Sis, MatchPointFromEndX, MatchPointFromEndY, MatchPointToEndX, MatchPointToEndY)


                                '***** From
                                If RoutingHelpers.IsWithinRadius(MatchPointFromEndX, MatchPointFromEndY, FromX, FromY, RoutingHelpers.ConvertMetresToMapUnits(Sis, 10)) = False Then

                                    ' When the route starts more than 10 metres (in map units)
                                    ' from the from point, a connecting line from the point to the
                                    ' route start is stored as an extension with the same
                                    ' attributes.
                                    Sis.MoveTo(FromX, FromY, 0)
                                    Sis.LineTo(MatchPointFromEndX, MatchPointFromEndY, 0)
                                    Sis.StoreAsLine()
                                    Sis.SetStr(0, 0, "RoutingEngineName", RouteMatchSnapping)
                                    Sis.SetStr(0, 0, RouteId, FromMatchPointID)

                                    Sis.SetStr(0, 0, RouteType, RouteMatchExtension)
                                    AddAttributesToCurrentItem(dr, i)
                                    Sis.UpdateItem()
                                End If

                                '***** To
                                If RoutingHelpers.IsWithinRadius(MatchPointToEndX, MatchPointToEndY, ToX, ToY, RoutingHelpers.ConvertMetresToMapUnits(Sis, 10)) = False Then
                                    Sis.MoveTo(MatchPointToEndX, MatchPointToEndY, 0)
                                    Sis.LineTo(ToX, ToY, 0)
                                    Sis.StoreAsLine()
                                    Sis.SetStr(0, 0, "RoutingEngineName", RouteMatchSnapping)
                                    Sis.SetStr(0, 0, RouteId, FromMatchPointID)

                                    Sis.SetStr(0, 0, RouteType, RouteMatchExtension)
                                    AddAttributesToCurrentItem(dr, i)
                                    Sis.UpdateItem()
                                End If

                            End If

                            ' Lets the cancel button be handled after each found route; a cancel
                            ' here leaves the loop before the progress update.
                            Application.DoEvents()

                            If frmProgress.CancelClicked = True Then
                                Exit For
                            End If
                        End If
                    Catch
                        'lines created by hand when no route can be created
                        CreateLineString(FromX, FromY, ToX, ToY, FromMatchPointID)
                        ' CreateLineString has already stored and updated the line; the attributes
                        ' are then copied onto that same current item.
                        AddAttributesToCurrentItem(dr, i)
                        Sis.UpdateItem()
                    End Try

                End If
                ' Rows are included pairs over the database route count; for example, 7 of 20
                ' gives 35. Converting to Integer rounds the value.
                Dim CountProgress As Integer = (RouteCount / NumRoutes) * 100

                ' The bar only moves forward, and events are pumped only when it changes.
                If CountProgress > frmProgress.ProgressBar.Value Then
                    frmProgress.ProgressBar.Value = CountProgress
                    Application.DoEvents()
                End If

                ' Cancel stops the loop after the current pair; items already created stay on the
                ' map.
                If frmProgress.CancelClicked = True Then
                    Exit For
                End If

            End If

        Next
        frmProgress.Close()
        frmProgress = Nothing
        ' Display is restored before the redraw so the new items appear.
        RoutingHelpers.SetDisplayFlag(Sis, True)
        Sis.Redraw(1)

    End Sub

    'If the route can't be found a simple line string is created instead
    Private Sub CreateLineString(ByVal FromX As Double, ByVal FromY As Double, ByVal ToX As Double, ByVal ToY As Double, ByVal MatchPointID As String)
        ' A two-point line from the from point to the to point, labelled with the default profile
        ' name and the extension route type.
        Sis.MoveTo(FromX, FromY, 0)
        Sis.LineTo(ToX, ToY, 0)
        Sis.StoreAsLine()
        Sis.SetStr(0, 0, "RoutingEngineName", RoutingHelpers.DefaultProfileName)
        Sis.SetStr(0, 0, RouteId, MatchPointID)
        Sis.SetStr(0, 0, RouteType, RouteMatchExtension)
        Try
            ' The line's DistanceId value is copied into the no-no-go cost. A failure there is
            ' ignored, so the line is still saved.
            Sis.SetFlt(0, 0, RouteCostNoNoGo, Sis.GetFlt(0, 0, DistanceId))
        Catch
        End Try
        Sis.UpdateItem()
    End Sub

    Private Sub AttributesButton_Click(sender As Object, e As EventArgs) Handles AttributesButton.Click
        ' The layers are resolved from the text boxes, as in RunButton_Click, so that both forms
        ' see the same overlays.
        Dim CurrentFrom As Integer = RoutingHelpers.FindOverlayIndexByName(Sis, FromLayerBox.Text)
        Dim CurrentTo As Integer = RoutingHelpers.FindOverlayIndexByName(Sis, ToLayerBox.Text)

        If CurrentFrom = -1 Or CurrentTo = -1 Then
            Sis.ShowUI("Error", "Check match layers have been selected correctly.")
            Exit Sub
        End If

        Dim frmLines As FormLineAttributes
        ' The shared schema lists are passed as the same objects, and the form is shown without
        ' blocking this dialog.
        frmLines = New FormLineAttributes(Sis, CurrentFrom, CurrentTo, FromOverlaySchema, ToOverlaySchema)

        frmLines.StartPosition = FormStartPosition.CenterScreen

        frmLines.Show()

    End Sub

    Private Sub FromFieldBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FromFieldBox.SelectedIndexChanged
        ' A cleared box (-1) leaves the remembered field unchanged.
        If FromFieldBox.SelectedIndex <> -1 Then
            Sis.SetProfileStr("routeMatchAttributeTypeFrom", FromFieldBox.SelectedItem.ToString)
            SetOKButtonState()
        End If

    End Sub

    Private Sub ToFieldBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToFieldBox.SelectedIndexChanged
        If ToFieldBox.SelectedIndex <> -1 Then
            Sis.SetProfileStr("routeMatchAttributeTypeTo", ToFieldBox.SelectedItem.ToString)
            SetOKButtonState()
        End If
    End Sub

    ''' <summary>
    ''' Builds "text" or "wtext", then the match field, then the resolved schema name of each
    ''' attribute, all separated by tabs. For example, IdS with Name and Size resolving to NameS and
    ''' SizeI gives "text", IdS, NameS, SizeI. The same string is used for the cursor, the table and
    ''' the type letters.
    ''' </summary>
    Private Function ReturnAttributes(ByVal TypeIndex As Integer, ByVal SchemaField As String, ByVal Attributes As ArrayList) As String
        Dim sbAttributes As StringBuilder = New StringBuilder
        If RoutingHelpers.UseGreatCircle Then
            sbAttributes.Append("wtext" & vbTab & SchemaField)
        Else
            sbAttributes.Append("text" & vbTab & SchemaField)
        End If

        For Each item As String In Attributes
            sbAttributes.Append(vbTab)
            sbAttributes.Append(ReadOverlaySchema(Sis, TypeIndex, item))
        Next

        Return sbAttributes.ToString
    End Function

    ''' <summary>
    ''' Reads every row from one cursor and inserts it into the matching table. Text values are
    ''' quoted and numbers are checked, and a row with a bad number is counted as failed instead of
    ''' being inserted. Progress and cancel use the shared MatchProgress form.
    ''' </summary>
    Private Sub InsertMatchPointRecords(db As RouteCostDatabase, Cursor As String, Attributes As String, ByVal TypeCount As Integer)
        Dim InsertString As String = String.Empty
        Dim FailedCount As Integer = 0
        Dim RowsRead As Integer = 0
        Dim CountProgress As Integer = 0

        Dim Headings As String()
        Dim fieldValues As String()

        Dim frmProgress As FormProgress
        frmProgress = MatchProgress
        ' The upper-cased cursor name decides the cursor and the table; an unknown name shows an
        ' error and inserts nothing.
        Select Case UCase(Cursor)
            Case MatchFrom
                InsertString = CursorMatchFrom
                frmProgress.MessageTextBox.Text = "Writing from attributes..."
            Case MatchTo
                InsertString = CursorMatchTo
                frmProgress.MessageTextBox.Text = "Writing to attributes..."
            Case Else
                Sis.ShowUI("Invalid Cursor", String.Format("Cursor {0} is not recongised", Cursor))
                Exit Sub
        End Select

        frmProgress.ProgressBar.Minimum = 1
        frmProgress.ProgressBar.Maximum = 100
        frmProgress.ProgressBar.Value = 1

        Application.DoEvents()

        ' Each column spec is reduced to its last character. "text" or "wtext" gives "t", which
        ' matches no type below, so that column adds only its separator.
        Headings = Split(Attributes, vbTab)
        For i As Integer = 0 To Headings.GetUpperBound(0)
            Headings(i) = Strings.Right(Headings(i), 1)
        Next

        Dim ContinueLooping As Boolean = True

        ' Do...Loop Until reads the current row before any move, so the cursor is expected to sit
        ' on its first row already.
        Do
            fieldValues = Split(Sis.GetCursorFieldValues(InsertString, vbTab, ASC_COL_NAME), vbTab)
            ' Rows whose first or third value equals ASC_COL_NAME are read and moved past, but
            ' they are neither inserted nor counted.
            If fieldValues(2) <> ASC_COL_NAME And fieldValues(0) <> ASC_COL_NAME Then
                Dim InsertParameter As StringBuilder = New StringBuilder
                Dim AttributeType As String
                Dim ValidRecord As Boolean = True
                For i As Integer = 0 To Headings.GetUpperBound(0)
                    If i > 0 Then
                        InsertParameter.Append(", ")
                    End If
                    AttributeType = Headings(i)
                    Select Case AttributeType
                        Case "S"
                            InsertParameter.Append("'")
                            ' Single quotes are doubled inside the quoted text, so O'Neil becomes
                            ' 'O''Neil'.
                            InsertParameter.Append(fieldValues(i).Replace("'", "''"))
                            InsertParameter.Append("'")
                        Case "I", "F"
                            Dim NumericText As String = String.Empty
                            If TryFormatNumber(fieldValues(i), NumericText) = True Then
                                InsertParameter.Append(NumericText)
                            Else
                                ValidRecord = False
                            End If
                    End Select
                Next

                RowsRead += 1

                ' Progress is rows read over the overlay count from ScanOverlay; for example, 50
                ' of 200 gives 25.
                CountProgress = (RowsRead / TypeCount) * 100
                If CountProgress > frmProgress.ProgressBar.Value Then
                    frmProgress.ProgressBar.Value = CountProgress
                    Application.DoEvents()
                End If

                ' A record with a bad number is counted as failed and never sent to the database.
                If ValidRecord = False Then
                    FailedCount += 1
                ElseIf Cursor.ToUpper() = MatchFrom Then
                    If db.InsertMatchPointsFromRecord(InsertParameter.ToString) = False Then
                        FailedCount += 1
                    End If
                Else
                    If db.InsertMatchPointsToRecord(InsertParameter.ToString) = False Then
                        FailedCount += 1
                    End If
                End If

            End If
            ' The loop stops once MoveCursor returns anything other than 1, or when cancel is
            ' clicked.
            If Sis.MoveCursor(InsertString, 1) <> 1 Then
                ContinueLooping = False
            End If

            If frmProgress.CancelClicked = True Then
                ContinueLooping = False
            End If

        Loop Until ContinueLooping = False

    End Sub

    ''' <summary>
    ''' Returns the number as invariant-culture text for SQL, or False when the value cannot be used
    ''' as a number.
    ''' </summary>
    Private Function TryFormatNumber(ByVal Value As String, ByRef Formatted As String) As Boolean
        Dim LongValue As Long
        ' The integer form is tried first, so "42" stays "42" rather than being written as a
        ' float.
        If Long.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, LongValue) Then
            Formatted = LongValue.ToString(CultureInfo.InvariantCulture)
            Return True
        End If
        Dim DoubleValue As Double
        ' Exponents are accepted, so "1e3" becomes "1000". Thousands separators are not, so "1,5"
        ' fails, and NaN or infinity is rejected. "R" keeps enough digits to read the value back
        ' unchanged.
        If Double.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, DoubleValue) AndAlso Not Double.IsNaN(DoubleValue) AndAlso Not Double.IsInfinity(DoubleValue) Then
            Formatted = DoubleValue.ToString("R", CultureInfo.InvariantCulture)
            Return True
        End If
        Return False
    End Function


End Class
