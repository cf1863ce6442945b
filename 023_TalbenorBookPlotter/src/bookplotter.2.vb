' Adds map-book tools to the host application's ribbon and desktop context menu, and handles their
' clicks. The constructor builds the buttons and loads settings from an XML config file beside the
' assembly into the shared gvars parameters. It then uses a temporary desktop to register the grid
' property filter and a sample list file. Most handlers first check that the click supplies a
' desktop, then open a form or work on that desktop directly. Grid cells can be saved to a text
' file (fixed row-and-column grid marked by BookPlotConfig$) or to an XML file (flexible grid
' marked by BP_scale&), and recalled from either by rebuilding rectangles on a new overlay.
Option Strict Off
Imports Talbenor.SIS.GisLink.Library
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' The attribute gives the program's display name; the class does all of its setup in the
''' constructor, which receives the host application object that every handler later uses.
''' </summary>
<GisLinkProgram("Book Plotter")> _
Public Class bookplotter

    ' This application is for map book production

    ' Application variables
    Private _sisApplication As SisApplication
    ''' <summary>
    ''' Holds the modal book plot form only while its dialog is open; the click handler disposes it
    ''' when the dialog closes.
    ''' </summary>
    Private formBookPlot As FormBookPlotter
    Private formUserGrid As FormUserGrid
    ''' <summary>
    ''' Tools and text forms are shown modeless, so these fields keep the last instance created;
    ''' nothing in this class disposes them.
    ''' </summary>
    Private formTools As FormTools
    Private _formTextAndPageNumbers As FormTextAndPageNumbers = Nothing
    ''' <summary>
    ''' Shared so that every handler and form reads one set of parameters; it is created in the
    ''' constructor and filled by ReadAppSettings, and its appTitle is the caption of every message
    ''' box here.
    ''' </summary>
    Public Shared gvars As bookPlotterParameters
    ''' <summary>
    ''' Supplies the ribbon descriptions and help by index; this class uses indexes 0, 1, 2, 4, 5, 6
    ''' and 7.
    ''' </summary>
    Private helpText As New uiHelpText

    ''' <summary>
    ''' The order matters: ribbon and menu items are added first, then gvars is created and filled,
    ''' and only then is a desktop taken over for the filter and the sample list.
    ''' </summary>
    Public Sub New(ByVal SISApplication As SisApplication)
        _sisApplication = SISApplication

        ' Add buttons to the Talbenor SIS Ribbon Interface.
        Dim group As SisRibbonGroup = _sisApplication.RibbonGroup
        ' Every button below goes into this one ribbon group.
        group.Text = "Book Plotter"
        group.Icon = My.Resources.BookPlot

        Dim bp As New SisRibbonButton("Book Plot", AddressOf buttonFormBookPlotClick)
        bp.LargeImage = True
        bp.AlwaysLargeImage = True
        bp.Description = helpText.GetHelpDescription(0)
        bp.Help = helpText.GetHelpText(0)
        bp.Icon = My.Resources.BookPlot
        group.Controls.Add(bp)

        Dim bt As New SisRibbonButton("Add Text", AddressOf buttonTextAndPageNumbers)
        bt.LargeImage = True
        bt.AlwaysLargeImage = True
        bt.Description = helpText.GetHelpDescription(4)
        bt.Help = helpText.GetHelpText(4)
        bt.Icon = My.Resources.HeaderFooter
        group.Controls.Add(bt)

        Dim kp As New SisRibbonButton("Key Map", AddressOf buttonFormPlacePlotIndex)
        kp.LargeImage = False
        kp.Description = helpText.GetHelpDescription(5)
        kp.Help = helpText.GetHelpText(5)
        kp.Icon = My.Resources.KeyMap
        group.Controls.Add(kp)

        Dim ols As New SisRibbonButton("Overlap Style", AddressOf buttonOverlapStylesClick)
        ols.LargeImage = False
        ols.Description = helpText.GetHelpDescription(6)
        ols.Help = helpText.GetHelpText(6)
        ols.Icon = My.Resources.Margin
        group.Controls.Add(ols)

        ' The Grid button is a split button: its own click and its first sub-item run the same
        ' grid form handler, and the Save and Recall sub-items are hung beneath it.
        Dim bg As New SisRibbonButton("Grid", AddressOf buttonFormBookGridClick)
        bg.LargeImage = True
        bg.AlwaysLargeImage = True
        bg.Description = helpText.GetHelpDescription(1)
        bg.Help = helpText.GetHelpText(1)
        bg.Icon = My.Resources.Grid

        Dim bg_children As New SisRibbonButton("Grid", AddressOf buttonFormBookGridClick)
        bg_children.LargeImage = False
        bg_children.AlwaysLargeImage = False
        bg_children.Description = helpText.GetHelpDescription(1)
        bg_children.Help = helpText.GetHelpText(1)
        bg_children.Icon = My.Resources.Grid
        bg.SubItems.Add(bg_children)

        Dim sv As New SisRibbonButton("Save", AddressOf SaveUserDefinedGrid)
        sv.LargeImage = False
        sv.Description = helpText.GetHelpDescription(2)
        sv.Help = helpText.GetHelpText(2)
        sv.Icon = My.Resources.Grid_Save
        bg.SubItems.Add(sv)

        Dim rcl As New SisRibbonButton("Recall", AddressOf recallGrid)
        rcl.LargeImage = False
        rcl.Description = helpText.GetHelpDescription(7)
        rcl.Help = helpText.GetHelpText(7)
        rcl.Icon = My.Resources.Grid_Recall
        bg.SubItems.Add(rcl)

        group.Controls.Add(bg)
        ' The debugger and old tools entries are added only when the machine's host name equals
        ' this fixed value, so on any other machine the Grid menu holds just Grid, Save and
        ' Recall.
        If System.Net.Dns.GetHostName = "devmachine.example" Then
            bg.SubItems.Add(New SisRibbonSeparator())
            Dim dbg As New SisRibbonButton("Debugger", AddressOf buttonDebugSetUpClick)
            dbg.LargeImage = False
            bg.SubItems.Add(dbg)

            Dim bpt As New SisRibbonButton("old Tools", AddressOf buttonFormBookToolsClick)
            bpt.LargeImage = False
            bg.SubItems.Add(bpt)
        End If

        ' Add items to ContextMenu of the Desktop
        Dim mm_mnuBookGrid As New SisMenuItem("Save Book Grid", AddressOf SaveUserDefinedGrid)
        ' The menu entry appears only for exactly one selected area item that passes the
        ' BookPlotter.BookGrid filter, which the constructor creates further down.
        With mm_mnuBookGrid
            .Help = "Save Book Grid"
            ' MinStatus is a host application setting; the value is kept exactly as given.
            .MinStatus = 3
            .MinSelection = 1
            .MaxSelection = 1
            .Filter = "BookPlotter.BookGrid"
            .Locus = ""
            .Class = "Area"
            .Image = My.Resources.Grid_SaveBmp
        End With
        Me._sisApplication.ContextMenu.MenuItems.Add(mm_mnuBookGrid)

        ' Add parameters for the BP - read them from the config file
        gvars = New bookPlotterParameters()
        ' Must run after gvars is created, because it clears and fills lists on that object.
        ReadAppSettings()

        Dim mm As Desktop = Nothing
        ' The desktop taken over here serves only the filter and list setup; Finally disposes it
        ' whether or not any step throws.
        Try
            ' Check to see if the BookPlotConfig$ string is set and in a grid derived from the grid class
            mm = _sisApplication.TakeoverDesktop()
            ' Create a property filter for BookPlotter.BookGrid based  on the string "BookPlotConfig$" being set
            sisLib.sisCreatePropertyFilter(mm, "BookPlotter.BookGrid", "Exists(""BookPlotConfig$"") Or Exists(""BP_scale&"")")

            ' Check that configuration is present
            Dim ConfigFile As String = Utils.GetShortcutTargetFolder(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".dll") & "\bookplotterSamples.nol"
            ' When the sample list file sits beside the assembly, it is inserted at position 0
            ' unless an entry with the same _name$ is already in the list, so repeated loads do
            ' not add duplicates.
            If File.Exists(ConfigFile) Then
                ' check that the config file is already in the desktop
                Dim isInNolList As Boolean = False
                For tx_idex As Integer = 0 To mm.GetNumNol - 1
                    ' Compares full paths exactly, so the same file reached by a path that differs
                    ' in spelling or case counts as absent and would be inserted again.
                    If mm.GetStr(8, tx_idex, "_name$") = ConfigFile Then
                        isInNolList = True
                    End If
                Next
                If isInNolList = False Then
                    mm.NolInsert(ConfigFile, 0)
                End If
            End If

        Catch ex As Exception
            ' Setup failures are only written to debug output; the ribbon buttons stay usable, but
            ' the context menu filter or the sample list may be missing.
            System.Diagnostics.Debug.Print(ex.Message)
        Finally
            If Not IsNothing(mm) Then mm.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the book plot form modally on the clicked desktop and passes this object so the form
    ''' can call back, for example through Takeover.
    ''' </summary>
    Private Sub buttonFormBookPlotClick(ByVal sender As Object, ByVal e As SisClickArgs)
        ' A click with no desktop is treated as a missing licence, and the same guard opens every
        ' handler that needs a map.
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        formBookPlot = New FormBookPlotter(e.Desktop, Me)
        formBookPlot.StartPosition = FormStartPosition.CenterScreen
        Try
            ' Any exception raised while the dialog is open is reported.
            formBookPlot.ShowDialog()
        Catch ex As Exception
            ' Exceptions thrown from inside the form while it is open surface here and are shown
            ' in a message box kept above other windows.
            Utils.topMostMsgBox("Book plot failed:" & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
        Finally
            ' Disposing in Finally releases the form even after a failure.
            formBookPlot.Dispose()

        End Try

    End Sub

    Private Sub buttonFormBookMultiGridClick(ByVal sender As Object, ByVal e As SisClickArgs)
        MsgBox("User defined multi grid", MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Opens the user grid form modally and disposes it once it closes; the form gets both the
    ''' application and the clicked desktop.
    ''' </summary>
    Private Sub buttonFormBookGridClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        Dim mm As Desktop = e.Desktop
        formUserGrid = New FormUserGrid(_sisApplication, mm)
        formUserGrid.StartPosition = FormStartPosition.CenterScreen
        formUserGrid.ShowDialog()
        formUserGrid.Dispose()

    End Sub

    Private Sub buttonFormBookToolsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        ' Shown modeless, so this handler returns at once while the form stays open, and the form
        ' keeps using the desktop it was given.
        formTools = New FormTools(_sisApplication, e.Desktop, Me)
        formTools.StartPosition = FormStartPosition.CenterScreen
        formTools.Show()
    End Sub

    ''' <summary>
    ''' Starts a key map by placing a small group holding one square; createGroup runs once, when
    ''' the group placing command ends.
    ''' </summary>
    Private Sub buttonFormPlacePlotIndex(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If

        ' Create a key station symbol at the initial stage of setting up a key map to show the area covered by a group of pages
        _sisApplication.AddTrigger("AComPlaceGroup::End", AddressOf createGroup)

        Dim mm As Desktop = e.Desktop
        ' Create the group to be given the initial square
        sisLib.sisCreateGroup(mm, "")
        ' Square with a good look with today's map scale
        sisLib.sisCreateRectangle(mm, -0.006, -0.006, 0.006, 0.006)
        ' This should be the default pen and brush but to be sure...
        sisLib.sisSetStr(mm, 0, 0, "_pen$", "P_SOLID_0:0:0_0_0")
        sisLib.sisSetStr(mm, 0, 0, "_brush$", "B_HO_255:255:255_255:255:0")
        ' PlotIndex& is set to -1 on the new square.
        sisLib.sisSetInt(mm, 0, 0, "PlotIndex&", -1)
        ' UpdateItem writes the pen, brush and PlotIndex& onto the item before the desktop is
        ' released.
        sisLib.sisUpdateItem(mm)
        mm.Dispose()
    End Sub

    ''' <summary>
    ''' Clears the selection once group placing ends, then removes its own trigger so it runs only
    ''' once for each Key Map click.
    ''' </summary>
    Private Sub createGroup(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Do the deselect
        Dim mm As Desktop = _sisApplication.TakeoverDesktop()
        sisLib.sisDeselectAll(mm)
        mm.Dispose()
        ' Remove this trigger 
        System.Diagnostics.Debug.Print("Removing trigger - AComPlaceGroup::End")
        _sisApplication.RemoveTrigger("AComPlaceGroup::End", AddressOf createGroup)
    End Sub

    Private Sub buttonTextAndPageNumbers(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        ' Shown modeless like the tools form; the field then refers to the newest text form.
        _formTextAndPageNumbers = New FormTextAndPageNumbers(_sisApplication, e.Desktop, Me)
        _formTextAndPageNumbers.StartPosition = FormStartPosition.CenterScreen
        _formTextAndPageNumbers.Show()
    End Sub

    Private Sub buttonOverlapStylesClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        ' Modal and local, so each click builds and disposes its own instance.
        Dim formOverlapStyles As New FormOverlapStyles(e.Desktop)
        formOverlapStyles.StartPosition = FormStartPosition.CenterScreen
        formOverlapStyles.ShowDialog()
        formOverlapStyles.Dispose()

    End Sub

    ''' <summary>
    ''' Writes the grid that holds the first selected item to a file whose format depends on the
    ''' grid style: a text layout for old-style grids and XML for grids that have BP_scale&amp;.
    ''' </summary>
    Private Sub SaveUserDefinedGrid(ByVal sender As Object, ByVal e As SisClickArgs)
        ' get the current grid from a selected cell

        ' Reference:
        '
        ' When setting up a user grid the .GRD file should be read as follows:-
        ' line 1 - row lengths nCol,nRow
        ' line 2 - cell size xCell,yCell
        ' line 3 - origin X0,Y0
        '
        If IsNothing(e.Desktop) Then
            Utils.topMostMsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, gvars.appTitle)
            Exit Sub
        End If
        Dim mm As Desktop = e.Desktop

        ' A selection must exist
        If mm.GetNumSelEx() = 0 Then
            Utils.topMostMsgBox("Please select part of the grid to be saved", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
            Exit Sub
        End If

        ' Open the first selected object
        sisLib.sisOpenSel(mm, 0)
        ' The dataset of the first selected item limits the scans below to that one grid.
        Dim selDataset As Integer = sisLib.sisGetDataset(mm)

        ' Get Book Plotter grid type from dataset
        Dim dsScale As Integer = mm.Evaluate(0, 0, "Exists(""BP_scale&"")")
        If dsScale = 0 Then
            ' old style
            ' Check for the relevant attribute - first get the configuration from the selected object
            Dim config As String = sisLib.sisGetStr(mm, 0, 0, "BookPlotConfig$")
            ' An empty BookPlotConfig$ means the item belongs to neither grid style, so nothing is
            ' saved.
            If config = "" Then
                Utils.topMostMsgBox("Selected item is not part of a User Defined Grid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                Exit Sub
            End If

            ' Create a list of all grid cells in the dataset
            Dim numCells As Integer = sisLib.sisScanDataset(mm, "Cells", selDataset, "BookPlotter.BookGrid", "")
            ' Gathers every filtered item of the dataset into the list Cells; a result of 0 or 1
            ' stops the save, and a single-item list is emptied first.
            If numCells <= 1 Then
                Utils.topMostMsgBox("Insufficient cells to define a Book Plot definition", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                If numCells > 0 Then sisLib.sisEmptyList(mm, "Cells")
                Exit Sub
            End If

            ' Get extent of all cells
            Dim origin_x As Double, origin_y As Double, extra1 As Double, extra2 As Double, extra3 As Double, extra4 As Double
            ' Of the six values the combined extent is split into, the first (left X) and the
            ' fifth (top Y) are the ones written as the origin below.
            sisLib.sisSplitExtent(mm, origin_x, origin_y, extra1, extra2, extra3, extra4, sisLib.sisGetListExtent(mm, "Cells"))

            ' BookPlotConfig$ is read as columns,rows,cell width,cell height; for example
            ' "3,2,200,100" gives three columns and two rows.
            Dim configField As String() = config.Split({","c})
            Dim numCells_x As Integer = CType(configField(0), Integer)
            Dim numCells_y As Integer = CType(configField(1), Integer)
            ' Sized rows+1 because rows are numbered from 1; slot 0 stays unused.
            Dim cell_x As String() = New String(numCells_y) {}
            Dim pageRefs As New List(Of pageReference)
            Dim pageNo As Integer = 0
            ' Builds one mask string for each row, with "1" where exactly one cell matches that
            ' row and column and "0" where none does; for a row with cells only in columns 1 and 3
            ' of three, the string is "101".
            For cellRow As Integer = 1 To numCells_y
                ' iterate the rows
                Dim rowString As New StringBuilder()
                For cellColumn As Integer = 1 To numCells_x
                    ' The filter is rebuilt for each row and column so that the scan of Cells
                    ' picks out only the item with that BookRow& and BookCol&.
                    sisLib.sisCreatePropertyFilter(mm, "BookPlotter.CellFilter", "BookRow&=" & cellRow & " And BookCol&=" & cellColumn)
                    Dim cellCount As Integer = sisLib.sisScanList(mm, "ThisCell", "Cells", "BookPlotter.CellFilter", "")
                    ' Two items in the same row and column make the mask ambiguous, so both lists
                    ' are emptied and the save stops.
                    If cellCount > 1 Then
                        MsgBox("Two or more grid cells hold duplicate information." & vbNewLine & "Please rebuild the grid", MsgBoxStyle.Exclamation, gvars.appTitle)
                        sisLib.sisEmptyList(mm, "ThisCell")
                        If numCells > 0 Then sisLib.sisEmptyList(mm, "Cells")
                        Exit Sub
                    End If
                    If cellCount = 1 Then
                        rowString.Append("1")
                        ' count the pages that have cells
                        pageNo += 1
                        ' Get the pageFilehandle and save in collection
                        Dim pageref As String = sisLib.sisGetListItemStr(mm, "ThisCell", 0, "BookCellRef$")
                        ' add pageReference to list for print reference
                        Dim pRef As New pageReference(pageNo, pageref)
                        pageRefs.Add(pRef)
                        sisLib.sisEmptyList(mm, "ThisCell")
                    Else
                        rowString.Append("0")
                    End If
                Next

                cell_x(cellRow) = rowString.ToString
            Next

            ' Save this as a text file
            Dim saveDialog As New SaveFileDialog
            saveDialog.Title = "Book Plotter User Grid"
            saveDialog.OverwritePrompt = True
            saveDialog.Filter = "Text Files (*.txt)|*.txt"
            ' Cancelling the dialog writes nothing, but Cells is still emptied after the If.
            If saveDialog.ShowDialog() = DialogResult.OK Then
                Dim gridFile As StreamWriter = Nothing
                Try
                    gridFile = File.CreateText(saveDialog.FileName)
                    ' The first two lines copy the column and row counts and the cell size from
                    ' the config, the third writes the origin, and then one mask row follows per
                    ' line.
                    gridFile.WriteLine(configField(0) & "," & configField(1))
                    gridFile.WriteLine(configField(2) & "," & configField(3))
                    ' The top Y is written because recallGrid builds rows downward from this
                    ' value.
                    gridFile.WriteLine(CType(origin_x, String) & "," & CType(extra3, String))
                    For irow As Integer = 1 To numCells_y
                        gridFile.WriteLine(cell_x(irow))
                    Next
                    ' The page list follows the mask under a "[User Grid]" header as lines of the
                    ' form pageNo=BookCellRef$, for example "1=A12".
                    If pageRefs.Count > 0 Then
                        gridFile.WriteLine("[User Grid]")
                        For Each pageRef As pageReference In pageRefs
                            gridFile.WriteLine(CType(pageRef.pageNo, String) & "=" & pageRef.pageRef)
                        Next
                    End If

                    gridFile.Close()

                    ' finally empty the property lists
                    sisLib.sisEmptyList(mm, "Cells")
                Catch ex As Exception
                    Utils.topMostMsgBox("Unable to create file:" & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    ' If the writer was created before the failure, it is closed so the file
                    ' handle is released; the partly written file is left on disk.
                    If Not IsNothing(gridFile) Then gridFile.Close()
                End Try
            End If
            sisLib.sisEmptyList(mm, "Cells")
        Else
            ' new style
            Dim numCells As Integer = sisLib.sisScanDataset(mm, "Cells", selDataset, "BookPlotter.BookGrid", "")
            Dim saveDialog As New SaveFileDialog
            saveDialog.Title = "Book Plotter Flexible Grid"
            saveDialog.OverwritePrompt = True
            saveDialog.Filter = "XML Files (*.xml)|*.xml"
            If saveDialog.ShowDialog() = DialogResult.OK Then
                Dim gridFile As StreamWriter = Nothing
                Try
                    Dim template As String = ""
                    Dim templateChanged As Boolean = False
                    gridFile = File.CreateText(saveDialog.FileName)
                    gridFile.WriteLine("<?xml version=""" & "1.0" & """ encoding=""" & "UTF-8" & """?>")
                    gridFile.WriteLine("<!-- BookPlotter Flexible Grid -->")
                    gridFile.WriteLine("<Cells>")
                    ' Each list item is opened in turn so that the following reads come from that
                    ' cell.
                    For idx As Integer = 0 To numCells - 1
                        mm.OpenList("Cells", idx)
                        gridFile.WriteLine("<Cell>")
                        gridFile.WriteLine(String.Format("<PageNo>{0}</PageNo>", sisLib.sisGetInt(mm, 0, 0, "BP_page&")))
                        ' Cell extent
                        Dim stEx As String = mm.GetExtent()
                        gridFile.WriteLine("<Extent>")
                        Dim minx As Double
                        Dim miny As Double
                        Dim ignoreX As Double
                        Dim ignoreY As Double
                        Dim maxx As Double
                        Dim maxy As Double
                        ' The fourth and fifth split values are the maximum X and Y, and the third
                        ' and sixth are not needed.
                        sisLib.sisSplitExtent(mm, minx, miny, ignoreX, maxx, maxy, ignoreY, stEx)
                        gridFile.WriteLine(String.Format("<MinX>{0}</MinX>", minx))
                        gridFile.WriteLine(String.Format("<MaxX>{0}</MaxX>", maxx))
                        gridFile.WriteLine(String.Format("<MinY>{0}</MinY>", miny))
                        gridFile.WriteLine(String.Format("<MaxY>{0}</MaxY>", maxy))
                        gridFile.WriteLine("</Extent>")
                        ' Title and template are escaped so that characters such as & and < keep
                        ' the file well-formed.
                        gridFile.WriteLine(String.Format("<Title>{0}</Title>", System.Security.SecurityElement.Escape(sisLib.sisGetStr(mm, 0, 0, "BP_title$"))))
                        ' The first cell's template is kept, and every cell is written with it; a
                        ' later cell whose BP_template$ differs only sets templateChanged. With
                        ' templates A then B, both cells are written as A.
                        If idx = 0 Then
                            template = sisLib.sisGetStr(mm, 0, 0, "BP_template$")
                        Else
                            If sisLib.sisGetStr(mm, 0, 0, "BP_template$") <> template Then
                                templateChanged = True
                            End If
                        End If
                        gridFile.WriteLine(String.Format("<Template>{0}</Template>", System.Security.SecurityElement.Escape(template)))
                        gridFile.WriteLine(String.Format("<Scale>{0}</Scale>", sisLib.sisGetInt(mm, 0, 0, "BP_scale&")))
                        gridFile.WriteLine(String.Format("<Mode>{0}</Mode>", sisLib.sisGetInt(mm, 0, 0, "BP_mode&")))
                        gridFile.WriteLine("</Cell>")
                    Next

                    gridFile.WriteLine("</Cells>")

                    gridFile.Close()
                    sisLib.sisEmptyList(mm, "Cells")

                    If templateChanged = True Then
                        ' The warning comes after the file is closed and names the template that
                        ' was written; {1} places a line break before the template name.
                        Talbenor.BookPlotter.Utils.topMostMsgBox(String.Format("Print template must be the same for every page. {1}{0} is being applied", template, vbNewLine), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    End If

                Catch ex As Exception
                    Utils.topMostMsgBox("Unable to create file:" & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    If Not IsNothing(gridFile) Then gridFile.Close()
                End Try
            End If
            ' Cells is emptied here too when the dialog is cancelled or writing fails; with zero
            ' cells no list was filled.
            If numCells > 0 Then sisLib.sisEmptyList(mm, "Cells")

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds a grid from a saved file, choosing the parser by extension: .txt is read as the
    ''' fixed grid and anything else the dialog allows as XML, each on a newly created overlay.
    ''' </summary>
    Private Sub recallGrid(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox("Book Plotter requires a Map Editor or a Map Modeller Licence", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, gvars.appTitle)
            Exit Sub
        End If
        Dim filename As String = ""
        ' open a dialog to select a file
        Dim openDialog As New OpenFileDialog
        openDialog.Title = "Select a Grid Definition File"
        openDialog.Filter = "Grid files (*.txt, *.xml)|*.txt;*.xml"
        openDialog.FilterIndex = 0
        openDialog.Multiselect = False
        openDialog.CheckFileExists = True
        openDialog.FileName = ""
        If openDialog.ShowDialog() = DialogResult.OK Then
            filename = openDialog.FileName
        End If

        ' A cancelled dialog leaves filename empty, and then nothing is done.
        If Not String.IsNullOrWhiteSpace(filename) Then
            ' Get the Book Row and Column and Cell dimensions from the first three lines 
            If filename.ToUpper.EndsWith(".TXT") Then
                ' Old format flat file
                Dim gridFile As StreamReader = Nothing
                ' Opening is guarded on its own so that an unreadable file exits before any
                ' overlay is created.
                Try
                    gridFile = File.OpenText(filename)
                Catch ex As Exception
                    Utils.topMostMsgBox("Error reading grid file:" & vbNewLine & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                    Exit Sub
                End Try
                Try

                    Dim line1 As String = gridFile.ReadLine
                    Dim line2 As String = gridFile.ReadLine
                    Dim line3 As String = gridFile.ReadLine
                    Dim ss As String() = line1.Split({","c})
                    Dim numCols As Integer = CType(ss(0), Integer)
                    Dim numRows As Integer = CType(ss(1), Integer)
                    Dim ssCellSize As String() = line2.Split({","c})
                    ' Double.Parse uses the current culture, so sizes and origins must use the
                    ' same decimal separator as when the file was written.
                    Dim cellSizeX As Double = Double.Parse(ssCellSize(0).Trim())
                    Dim cellSizeY As Double = Double.Parse(ssCellSize(1).Trim())
                    Dim ssCellOrigin As String() = line3.Split({","c})
                    Dim cellOriginX As Double = Double.Parse(ssCellOrigin(0).Trim())
                    Dim cellOriginY As Double = Double.Parse(ssCellOrigin(1).Trim())

                    ' Now read the mask cell rows
                    For iRow As Integer = 1 To numRows
                        gridFile.ReadLine()
                    Next

                    ' Now read the page reference section header
                    Dim pagerefLine As String = gridFile.ReadLine

                    Dim thisOverlay As Integer = e.Desktop.GetInt(4, 0, "_nOverlay&")
                    ' The overlay is inserted at the position read from _nOverlay& and made the
                    ' default overlay, so that the rectangles created next land on it.
                    e.Desktop.CreateInternalOverlay("User defined grid", thisOverlay)
                    e.Desktop.SetInt(4, 0, "_nDefaultOverlay&", thisOverlay)

                    ' For the moment just create a set of rectangles
                    For iRow As Integer = 0 To numRows - 1
                        For iColumn As Integer = 0 To numCols - 1
                            Dim minx As Double = cellOriginX + iColumn * cellSizeX
                            ' Rows run downward from the origin Y. With origin (1000,5000) and
                            ' cells 200x100, row 0 column 2 spans X 1400 to 1600 and Y 4900 to
                            ' 5000.
                            Dim miny As Double = cellOriginY - (iRow + 1) * cellSizeY
                            e.Desktop.CreateRectangle(minx, miny, minx + cellSizeX, miny + cellSizeY)
                            e.Desktop.SetStr(0, 0, "_pen$", "Black")
                            e.Desktop.SetStr(0, 0, "_brush$", "B_ST_192:255:255_255:255:255")
                            ' rebuild items from user grid
                            e.Desktop.SetInt(0, 0, "BookRow&", iRow + 1)
                            e.Desktop.SetInt(0, 0, "BookCol&", iColumn + 1)
                            ' Writes the same BookPlotConfig$ format SaveUserDefinedGrid reads, so
                            ' a recalled grid can be saved again as the old style.
                            e.Desktop.SetStr(0, 0, "BookPlotConfig$", String.Format("{0},{1},{2},{3}", numCols, numRows, cellSizeX, cellSizeY))
                            ' Rebuild pagereference ("BookCellRef$") into cell property
                            Dim pageRefField As String = gridFile.ReadLine
                            Dim pageRefString As String() = If(pageRefField, "").Split({"="c})
                            ' Only text after the first "=" is used, and only when it is not
                            ' blank; a line without "=" leaves BookCellRef$ unset.
                            If pageRefString.GetUpperBound(0) > 0 Then
                                If Not String.IsNullOrWhiteSpace(pageRefString(1)) Then
                                    e.Desktop.SetStr(0, 0, "BookCellRef$", pageRefString(1))
                                End If
                            End If
                            e.Desktop.UpdateItem()
                        Next
                    Next
                Catch ex As Exception
                    ' A parse failure stops the rebuild part-way, leaving the overlay and any
                    ' rectangles already created; Finally still closes the reader.
                    Utils.topMostMsgBox("Error reading grid file:" & vbNewLine & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                    Exit Sub
                Finally
                    gridFile.Close()
                End Try
            Else
                ' Flexible grid held in an xml file
                Dim thisOverlay = e.Desktop.GetInt(4, 0, "_nOverlay&")
                e.Desktop.CreateInternalOverlay("Flexible grid", thisOverlay)
                e.Desktop.SetInt(4, 0, "_nDefaultOverlay&", thisOverlay)

                ' Open xml file, extract physical properties add them back
                Dim xmlDoc As New XmlDocument()
                ' With no resolver, external resources referenced by the file are not fetched
                ' during Load.
                xmlDoc.XmlResolver = Nothing
                Try
                    xmlDoc.Load(filename)
                    ' We want items within Cells elements that were child nodes
                    Dim cells As XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/Cells/Cell")
                    For Each cell As XmlNode In cells
                        Dim idkid As XmlNode = Nothing
                        ' PageNo is optional and defaults to "0"; every other element must exist,
                        ' because a missing one makes InnerText throw and the Catch stops the
                        ' rebuild with earlier cells already drawn.
                        Dim page As String = "0"
                        idkid = cell.SelectSingleNode("PageNo")
                        If Not IsNothing(idkid) Then
                            page = idkid.InnerText
                        End If
                        Dim title As String = cell.SelectSingleNode("Title").InnerText
                        Dim template As String = cell.SelectSingleNode("Template").InnerText
                        Dim scale As String = cell.SelectSingleNode("Scale").InnerText
                        Dim mode As String = cell.SelectSingleNode("Mode").InnerText
                        Dim minx As String = cell.SelectSingleNode("Extent/MinX").InnerText
                        Dim maxx As String = cell.SelectSingleNode("Extent/MaxX").InnerText
                        Dim miny As String = cell.SelectSingleNode("Extent/MinY").InnerText
                        Dim maxy As String = cell.SelectSingleNode("Extent/MaxY").InnerText

                        Dim minxy, minyy, maxxy, maxyy As Double
                        ' And (not AndAlso) attempts all four parses; a cell with any unparsable
                        ' bound is skipped without a message.
                        If Double.TryParse(minx, minxy) And Double.TryParse(miny, minyy) And Double.TryParse(maxx, maxxy) And Double.TryParse(maxy, maxyy) Then
                            ' recreate cells
                            e.Desktop.CreateRectangle(minxy, minyy, maxxy, maxyy)
                            e.Desktop.SetStr(0, 0, "_pen$", "Black")
                            e.Desktop.SetStr(0, 0, "_brush$", "Blank")
                            ' Blank values are not written, so the item simply lacks that
                            ' property; non-numeric page, mode or scale text makes CType throw
                            ' into the Catch.
                            If Not String.IsNullOrWhiteSpace(page) Then
                                ' With PageNo missing, the cell gets BP_page& 0 from the default
                                ' above.
                                e.Desktop.SetInt(0, 0, "BP_page&", CType(page, Integer))
                            End If
                            If Not String.IsNullOrWhiteSpace(mode) Then
                                e.Desktop.SetInt(0, 0, "BP_mode&", CType(mode, Integer))
                            End If
                            If Not String.IsNullOrWhiteSpace(scale) Then
                                ' Writing BP_scale& is what lets SaveUserDefinedGrid and the
                                ' context menu filter treat the rebuilt cells as a flexible grid
                                ' again.
                                e.Desktop.SetInt(0, 0, "BP_scale&", CType(scale, Integer))
                            End If
                            If Not String.IsNullOrWhiteSpace(title) Then
                                e.Desktop.SetStr(0, 0, "BP_title$", title)
                            End If
                            If Not String.IsNullOrWhiteSpace(template) Then
                                e.Desktop.SetStr(0, 0, "BP_template$", template)
                            End If

                            e.Desktop.UpdateItem()
                        End If
                    Next
                Catch ex As Exception
                    Utils.topMostMsgBox("Error reading grid file:" & vbNewLine & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                    Exit Sub
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads bookplotter.config from beside the assembly; without the file, gvars keeps whatever
    ''' its constructor set.
    ''' </summary>
    Private Sub ReadAppSettings()
        ' Check that configuration is present
        Dim ConfigFile As String = Utils.GetShortcutTargetFolder(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".dll") & "\bookplotter.config"

        If File.Exists(ConfigFile) Then
            ' The scale and overlap lists are cleared before reading so the file's values replace
            ' the defaults; the pdf dpi list is only added to.
            gvars.scaleValues.Clear()
            gvars.overlapValues.Clear()
            Dim theXmlDocument As New XmlDocument
            ' Load and parse errors are reported. The scale and overlap lists cleared above then
            ' hold only what was read before the failure.
            Try
                theXmlDocument.Load(ConfigFile)
                IterateXmlNode(theXmlDocument, "key")
            Catch ex As Exception
                Utils.topMostMsgBox("Error reading settings file:" & vbNewLine & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Walks the whole XML tree depth-first, and for each add element whose first attribute is
    ''' named key, stores the second attribute's value in gvars by the key's value.
    ''' </summary>
    Private Sub IterateXmlNode(ByVal xmlNode As System.Xml.XmlNode, ByVal tag As String)
        ' Three children nodes
        If xmlNode.NodeType = XmlNodeType.Element Then
            If xmlNode.Name = "add" Then
                ' has attributes
                If xmlNode.Attributes.Count >= 2 Then
                    If xmlNode.Attributes(0).Name = tag Then
                        If xmlNode.Attributes(0).Name = "key" Then
                            Dim akey = xmlNode.Attributes(0).Value
                            Dim aval = xmlNode.Attributes(1).Value
                            Select Case akey
                                Case "scale"
                                    If aval <> "" Then
                                        ' CInt throws on non-numeric text; the Catch in
                                        ' ReadAppSettings reports it and the walk stops there.
                                        gvars.scaleValues.Add(CInt(aval))
                                    End If
                                Case "overlap"
                                    If aval <> "" Then
                                        gvars.overlapValues.Add(CInt(aval))
                                    End If
                                Case "pdfdpi"
                                    If aval <> "" Then
                                        gvars.pdfDpiValues.Add(CInt(aval))
                                    End If
                                Case "ignoreBrushFolders" 'csv of folders containing brushes to ignore
                                    If aval <> "" Then
                                        ' The string is stored as given, with no splitting.
                                        gvars.styleFoldersToIgnoreBrush = aval
                                    End If
                                Case "ignorePenFolders" 'csv of folders containing pens to ignore
                                    If aval <> "" Then
                                        gvars.styleFoldersToIgnorePen = aval
                                    End If
                            End Select
                        End If
                    End If
                End If
            End If
        End If

        ' Recursion covers every child, so matching add elements are found at any depth and are
        ' read in document order.
        Dim childNode As XmlNode = xmlNode.FirstChild
        While Not childNode Is Nothing
            IterateXmlNode(childNode, tag)
            childNode = childNode.NextSibling
        End While
    End Sub

    ''' <summary>
    ''' Disposes the caller's desktop and replaces it through ByRef with a fresh takeover; callers
    ''' must go on with the updated reference and not keep copies of the old one.
    ''' </summary>
    Public Sub Takeover(ByRef mm As Desktop)
        mm.Dispose()
        mm = _sisApplication.TakeoverDesktop()
    End Sub

    Private Sub buttonDebugSetUpClick(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Offers to attach a debugger, then disposes the click's desktop.
        System.Diagnostics.Debugger.Launch()
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one rectangle for a given extent string on a new overlay made the default overlay.
    ''' </summary>
    Private Sub drawExtentOnNewOverlay(ByVal mm As Desktop, ByVal overlayName As String, ByVal extent As String)
        Dim thisOverlay = mm.GetInt(4, 0, "_nOverlay&")
        mm.CreateInternalOverlay(overlayName, thisOverlay)
        mm.SetInt(4, 0, "_nDefaultOverlay&", thisOverlay)
        Dim minX As Double = 0
        Dim minY As Double = 0
        Dim usedExtent As Double = 0
        Dim maxX As Double = 0
        Dim maxY As Double = 0
        ' The third and sixth split values both go into usedExtent and are ignored; only the X and
        ' Y bounds shape the rectangle.
        mm.SplitExtent(minX, minY, usedExtent, maxX, maxY, usedExtent, extent)
        mm.CreateRectangle(minX, minY, maxX, maxY)

    End Sub

End Class
