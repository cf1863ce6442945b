' Adds book-plotting commands to the host application's ribbon and context menu, and does the grid
' save and recall work itself. The constructor builds the buttons and loads custom parameter lists
' from an XML file beside the executable into the shared gvars. It also registers a property
' filter and a list file with the desktop. Most click handlers check that a desktop came with the
' click, then either open a form or read and write items directly. Forms that take Me can call
' Takeover. Saved grids are written as a plain-text grid file or as one escaped block per sheet,
' and OnRecallGridClick rebuilds rectangles from either kind.
Imports Talbenor.SIS.GisLink.Library
Imports System.Windows.Forms
Imports System.IO
Imports System.Text

<GisLinkProgramAttribute("Book Plotter", "{""FeatureName"":""SIS|GL|BookPlotter""}")> _
Public Class BookPlotter
    ''' <summary>
    ''' Set once in the constructor; every TakeoverDesktop call, trigger registration and form that
    ''' needs the application goes through it.
    ''' </summary>
    Private ReadOnly _sisApplication As Talbenor.SIS.GisLink.Library.SisApplication

    ''' <summary>
    ''' Folder under the user's local application data, built by setAppDataLocal from two integers
    ''' read off the desktop. It is shared, so every instance and form sees the last value written.
    ''' </summary>
    Public Shared AppDataLocal As String
    ''' <summary>
    ''' Shared parameter set created in the constructor before setCustomParams fills it. Handlers
    ''' use its appTitle for message captions, so it must exist before any click arrives.
    ''' </summary>
    Public Shared gvars As BookPlotterParameters

    ''' <summary>
    ''' Order matters here: the ribbon controls are built first, gvars is created before
    ''' setCustomParams writes into it, and the desktop work at the end runs last under its own
    ''' takeover.
    ''' </summary>
    Sub New(ByVal SISApplication As Talbenor.SIS.GisLink.Library.SisApplication)
        _sisApplication = SISApplication
        ' Needs _sisApplication set first, since it takes over the desktop to read the values for the
        ' folder name.
        setAppDataLocal()
        Dim ribg As SisRibbonGroup = _sisApplication.RibbonGroup

        ribg.Text() = ResourceStrings.GetString(-268128436)
        ribg.Icon = Resources2.GetIcon1()


        ' The book plot and add-text buttons use large images; the key map, overlap style and grid
        ' buttons use small ones.
        Dim bookPlotButton As New SisRibbonButton(ResourceStrings.GetString(-268128417), AddressOf OnBookPlotClick)
        bookPlotButton.LargeImage = True
        bookPlotButton.AlwaysLargeImage = True
        bookPlotButton.Description = ResourceStrings.GetString(-268128401)
        bookPlotButton.Help = ResourceStrings.GetString(-268128417)
        bookPlotButton.Icon = Resources2.GetIcon1()

        ribg.Controls.Add(bookPlotButton)

        Dim addTextButton As New SisRibbonButton(ResourceStrings.GetString(-268128509), AddressOf OnAddTextClick)
        addTextButton.LargeImage = True
        addTextButton.AlwaysLargeImage = True
        addTextButton.Description = ResourceStrings.GetString(-268128494)
        addTextButton.Help = ResourceStrings.GetString(-268128509)
        addTextButton.Icon = Resources2.GetIcon5()

        ribg.Controls.Add(addTextButton)

        Dim keyMapButton As New SisRibbonButton(ResourceStrings.GetString(-268128268), AddressOf OnKeyMapClick)
        keyMapButton.LargeImage = False
        keyMapButton.Description = ResourceStrings.GetString(-268128382)
        keyMapButton.Help = ResourceStrings.GetString(-268128268)
        keyMapButton.Icon = Resources2.GetIcon6()

        ribg.Controls.Add(keyMapButton)



        Dim overlapStyleButton As New SisRibbonButton(ResourceStrings.GetString(-268128642), AddressOf ShowOverlapStyles)
        overlapStyleButton.LargeImage = False
        overlapStyleButton.Description = ResourceStrings.GetString(-268128766)
        overlapStyleButton.Help = ResourceStrings.GetString(-268128642)
        overlapStyleButton.Icon = Resources2.GetIcon7()

        ribg.Controls.Add(overlapStyleButton)

        ' The grid button and its first sub item both run OnGridClick, so the button and that menu
        ' entry open the same form; save and recall are the other two sub items.
        Dim gridButton As New SisRibbonButton(ResourceStrings.GetString(-268128713), AddressOf OnGridClick)
        gridButton.LargeImage = False
        gridButton.AlwaysLargeImage = False
        gridButton.Description = ResourceStrings.GetString(-268128574)
        gridButton.Help = ResourceStrings.GetString(-268128713)
        gridButton.Icon = Resources2.GetIcon2()

        Dim gridSubButton As New SisRibbonButton(ResourceStrings.GetString(-268128713), AddressOf OnGridClick)
        gridSubButton.LargeImage = False
        gridSubButton.AlwaysLargeImage = False
        gridSubButton.Description = ResourceStrings.GetString(-268128574)
        gridSubButton.Help = ResourceStrings.GetString(-268128713)
        gridSubButton.Icon = Resources2.GetIcon2()

        gridButton.SubItems.Add(gridSubButton)

        Dim saveGridButton As New SisRibbonButton(ResourceStrings.GetString(-268128537), AddressOf OnSaveGridClick)
        saveGridButton.LargeImage = False
        saveGridButton.Description = ResourceStrings.GetString(-268128526)
        saveGridButton.Help = ResourceStrings.GetString(-268128947)
        saveGridButton.Icon = Resources2.GetIcon4()

        gridButton.SubItems.Add(saveGridButton)

        Dim recallGridButton As New SisRibbonButton(ResourceStrings.GetString(-268128931), AddressOf OnRecallGridClick)
        recallGridButton.LargeImage = False
        recallGridButton.Description = ResourceStrings.GetString(-268128918)
        recallGridButton.Help = ResourceStrings.GetString(-268128984)
        recallGridButton.Icon = Resources2.GetIcon3()

        gridButton.SubItems.Add(recallGridButton)

        ribg.Controls.Add(gridButton)

        ' Runs the same handler as the ribbon save button, from the context menu. With
        ' MinSelection and MaxSelection both 1 it is limited to one selected item, and its Filter
        ' is the property filter the constructor creates below.
        Dim saveGridMenuItem As New SisMenuItem(ResourceStrings.GetString(-268128966), AddressOf OnSaveGridClick)
        saveGridMenuItem.Help = ResourceStrings.GetString(-268128966)
        saveGridMenuItem.MinStatus = 3
        saveGridMenuItem.MinSelection = 1
        saveGridMenuItem.MaxSelection = 1
        saveGridMenuItem.Filter = ResourceStrings.GetString(-268128817)
        saveGridMenuItem.Locus = String.Empty
        saveGridMenuItem.Class = ResourceStrings.GetString(-268128793)
        saveGridMenuItem.Image = Resources2.GetBitmap()

        _sisApplication.ContextMenu.MenuItems.Add(saveGridMenuItem)


        ' Created here, after the ribbon is built and before setCustomParams, which clears and
        ' appends to its lists.
        gvars = New BookPlotterParameters()

        ''Read all values from xml file...
        setCustomParams()

        ' A separate takeover is needed because no click desktop exists during construction; the
        ' Finally disposes it whatever happens.
        Dim Sis As Talbenor.SIS.GisLink.Library.Desktop = Nothing
        Try
            Sis = _sisApplication.TakeoverDesktop()

            ' The shared filter is created once here and reused by the context menu item and by
            ' both dataset scans in OnSaveGridClick.
            DesktopCalls.TryCreatePropertyFilter(Sis, ResourceStrings.GetString(-268128817), ResourceStrings.GetString(-268128782))

            ' A file found beside the executable is added at index 0 only when no existing entry
            ' has that exact path, so a second load does not add it twice. The system variable is
            ' set only in that same case.
            Dim filePath As String = String.Concat(DesktopExtensions.GetExecutableDirectory(), ResourceStrings.GetString(-268128839))
            If File.Exists(filePath) = True Then
                Dim hasFilePath As Boolean = False
                For i = 0 To Sis.GetNumNol() - 1
                    If Sis.GetStr(8, i, ResourceStrings.GetString(-268129176)) = filePath Then hasFilePath = True
                Next
                If hasFilePath = False Then
                    Sis.NolInsert(filePath, 0, -1)
                    Sis.SetSystemVariable(ResourceStrings.GetString(-268129179), ResourceStrings.GetString(-268129269) & filePath)
                End If
            End If
        Catch
        Finally
            ' Any error in the block above ends it without a message; the Finally still disposes
            ' the taken-over desktop.
            If Not IsNothing(Sis) Then Sis.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Runs two checks before opening the dialog: a string property must equal an expected value,
    ''' and an integer property must be non-zero. That integer is the same one later used as the
    ''' overlay position. Either failure shows a message and disposes the desktop. Otherwise the
    ''' modal form gets the desktop and Me, and the desktop is disposed only after the form closes.
    ''' </summary>
    Private Sub OnBookPlotClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If e.Desktop.GetStr(4, 0, ResourceStrings.GetString(-268129277)) <> ResourceStrings.GetString(-268129263) Then
            e.Desktop.ShowUI(ResourceStrings.GetString(-268129243), ResourceStrings.GetString(-268129225))
            e.Desktop.Dispose()
            Exit Sub
        End If
        If e.Desktop.GetInt(4, 0, ResourceStrings.GetString(-268129033)) = 0 Then
            e.Desktop.ShowUI(ResourceStrings.GetString(-268129243), ResourceStrings.GetString(-268129128))
            e.Desktop.Dispose()
            Exit Sub
        End If

        Dim plotForm As New FormBookPlotter(e.Desktop, Me)
        plotForm.StartPosition = FormStartPosition.CenterScreen
        plotForm.ShowDialog()
        plotForm.Dispose()
        e.Desktop.Dispose() 'we opened this desktop, so Dispose() it...
    End Sub

    Private Sub help(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        MsgBox(ResourceStrings.GetString(-268129429))
    End Sub
    ''' <summary>
    ''' Opens the grid form modally with both the application and the click's desktop; with no
    ''' desktop, only a message is shown.
    ''' </summary>
    Private Sub OnGridClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox(ResourceStrings.GetString(-268129527), MsgBoxStyle.Information, gvars.appTitle)
            Exit Sub
        End If

        Dim sis As Talbenor.SIS.GisLink.Library.Desktop = e.Desktop
        Dim gridForm As New FormUserGrid(_sisApplication, sis)
        gridForm.StartPosition = FormStartPosition.CenterScreen
        gridForm.ShowDialog()
        gridForm.Dispose()
    End Sub
    ''' <summary>
    ''' Places one small marker item as a new group, writes two string properties and an integer of
    ''' -1 on it, and commits it with UpdateItem. The click's desktop is disposed here, and the
    ''' trigger later works on a freshly taken-over desktop.
    ''' </summary>
    Private Sub OnKeyMapClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox(ResourceStrings.GetString(-268129332), MsgBoxStyle.Information, gvars.appTitle)
            Exit Sub
        End If

        ' The trigger is added before the item is created, and OnKeyMapTrigger removes itself on
        ' its first run, so it fires once per click.
        _sisApplication.AddTrigger(ResourceStrings.GetString(-268129282), AddressOf OnKeyMapTrigger)

        Dim sis As Talbenor.SIS.GisLink.Library.Desktop = e.Desktop
        DesktopCalls.CreateGroup(sis, String.Empty)
        ' Corners at plus and minus 0.006 give a square 0.012 units on a side, centred on 0,0.
        DesktopCalls.CreateRectangle(sis, -0.006, -0.006, 0.006, 0.006)
        DesktopCalls.WriteString(sis, 0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268129388))
        DesktopCalls.WriteString(sis, 0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268129718))
        DesktopCalls.WriteInt(sis, 0, 0, ResourceStrings.GetString(-268129685), -1)
        DesktopCalls.UpdateItem(sis)
        sis.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on the trigger set in OnKeyMapClick. It deselects all items on a new desktop taken from
    ''' the application, then unregisters itself with the same name and delegate, so a later click
    ''' must add it again.
    ''' </summary>
    Private Sub OnKeyMapTrigger(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        Dim Sis As Talbenor.SIS.GisLink.Library.Desktop = _sisApplication.TakeoverDesktop()
        DesktopCalls.DeselectAll(Sis)
        Sis.Dispose()

        _sisApplication.RemoveTrigger(ResourceStrings.GetString(-268129282), AddressOf OnKeyMapTrigger)
    End Sub
    ''' <summary>
    ''' The text form is shown modeless and is not disposed here, so it keeps the click's desktop
    ''' and a reference to Me while it stays open.
    ''' </summary>
    Private Sub OnAddTextClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox(ResourceStrings.GetString(-268129332), MsgBoxStyle.Information, gvars.appTitle)
            Exit Sub
        End If
        Dim textForm As New FormTextAndPageNumbers(_sisApplication, e.Desktop, Me)
        textForm.StartPosition = FormStartPosition.CenterScreen
        textForm.Show()
    End Sub

    Private Sub ShowOverlapStyles(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox(ResourceStrings.GetString(-268129332), MsgBoxStyle.Information, gvars.appTitle)
            Exit Sub
        End If
        Dim stylesForm As New FormOverlapStyles(e.Desktop)
        stylesForm.StartPosition = FormStartPosition.CenterScreen
        stylesForm.ShowDialog()
        stylesForm.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the grid of the one selected item in one of two formats. The selection is opened to
    ''' get its dataset id, and an expression evaluated on that item picks the branch. Zero writes
    ''' the text grid file; any other value writes one block per sheet. Both branches scan the
    ''' dataset into the same named list with the constructor's filter and clear that list before
    ''' leaving.
    ''' </summary>
    Private Sub OnSaveGridClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268129527), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, gvars.appTitle)
            Exit Sub
        End If

        ' The ribbon button has no selection limits, so this check runs before OpenSelection.
        If e.Desktop.GetNumSelEx() = 0 Then
            DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268129668), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
            Exit Sub
        End If

        'Export...
        DesktopCalls.OpenSelection(e.Desktop, 0)
        Dim datasetId As Integer = DesktopCalls.GetDatasetId(e.Desktop)

        If CInt(e.Desktop.Evaluate(0, 0, ResourceStrings.GetString(-268129747))) = 0 Then

            ' This is the same property that OnRecallGridClick writes on every rectangle, so a
            ' recalled grid can be saved again.
            Dim gridDefinition As String = DesktopCalls.ReadString(e.Desktop, 0, 0, ResourceStrings.GetString(-268129737))
            If gridDefinition = String.Empty Then
                DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268129571), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                Exit Sub
            End If


            ' Sheets of the selected item's dataset that pass the shared filter are scanned into a
            ' named list; the count decides whether a grid can be saved.
            Dim sels As Integer = DesktopCalls.ScanDataset(e.Desktop, ResourceStrings.GetString(-268129660), _
                            datasetId, ResourceStrings.GetString(-268128817), _
                            String.Empty)


            ' A grid needs at least two sheets. With one or none a message is shown, and the list
            ' is cleared only if something was scanned into it.
            If sels <= 1 Then
                DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268129648), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                If sels > 0 Then DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))
                Exit Sub
            End If

            Dim dX1, dY1, dZ1, dX2, dY2, dZ2 As Double
            ' The combined extent of all scanned sheets supplies the origin written as the third
            ' header line.
            DesktopCalls.TrySplitExtent(e.Desktop, dX1, dY1, dZ1, dX2, dY2, dZ2, DesktopCalls.GetListExtent(e.Desktop, ResourceStrings.GetString(-268129660)))

            ' gridDefinition must hold at least four comma-separated fields: columns, rows, then the
            ' two values written as the second header line.
            Dim Values() As String = gridDefinition.Split(",")
            Dim nCols As Integer = CInt(Values(0))
            Dim nRows As Integer = CInt(Values(1))
            ' Sized nRows + 1 so rows can be stored at indexes 1 to nRows; index 0 stays unused.
            Dim nCells(nRows) As String

            Dim cellFilter As String = ResourceStrings.GetString(-268129958)
            Dim cellFilterPrefix As String = ResourceStrings.GetString(-268129945)
            Dim rowCells As System.Text.StringBuilder
            Dim cellPageNo As Integer = 0
            Dim pageReferences As List(Of pageReference) = New List(Of pageReference)
            ' Cells are visited row by row, left to right, and each row becomes a string of 0s and
            ' 1s. For example, with three columns and sheets in the first and third cells, that
            ' row is "101".
            For i = 1 To nRows
                rowCells = New System.Text.StringBuilder()
                For j = 1 To nCols
                    ' The filter is rebuilt for each cell from the prefix, the row number, a
                    ' separator and the column number. Row 2, column 3 gives the prefix followed
                    ' by 2, the separator and 3, and ScanList then scans the sheet list through it
                    ' into a second list.
                    DesktopCalls.TryCreatePropertyFilter(e.Desktop, cellFilter, cellFilterPrefix & CStr(i) & ResourceStrings.GetString(-268129929) & CStr(j))
                    Dim nSels As Integer = DesktopCalls.ScanList(e.Desktop, ResourceStrings.GetString(-268130020), _
                        ResourceStrings.GetString(-268129660), cellFilter, String.Empty)

                    ' Each grid cell must hold at most one sheet. A duplicate stops the export
                    ' with no file written, and the scan lists are cleared first.
                    If nSels > 1 Then
                        MsgBox(ResourceStrings.GetString(-268130005), MsgBoxStyle.Exclamation, gvars.appTitle)
                        DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268130020))
                        If sels > 0 Then DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))
                        Exit Sub
                    ElseIf nSels = 1 Then
                        rowCells.Append("1")
                        ' cellPageNo counts occupied cells in row-major order, so the first filled
                        ' cell is 1 and the next filled cell 2, whatever their positions; empty
                        ' cells take no number.
                        cellPageNo += 1
                        ' The page text comes from the single item in the cell list, which is then
                        ' cleared so the next cell starts from an empty list.
                        Dim pgNo As String = DesktopCalls.GetListItemText(e.Desktop, ResourceStrings.GetString(-268130020), 0, ResourceStrings.GetString(-268129795))

                        Dim pR As pageReference = New pageReference(cellPageNo, pgNo)
                        pageReferences.Add(pR)
                        DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268130020))
                    Else
                        rowCells.Append("0")
                    End If
                Next
                nCells(i) = rowCells.ToString
            Next

            ' The dialog appears only after the whole grid has been scanned; cancelling writes
            ' nothing, and the sheet list is still cleared below.
            Dim saveDialog As System.Windows.Forms.SaveFileDialog = New Windows.Forms.SaveFileDialog
            saveDialog.Title = ResourceStrings.GetString(-268129920)
            saveDialog.OverwritePrompt = True
            saveDialog.Filter = ResourceStrings.GetString(-268129875)

            If saveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim TxtWriter As StreamWriter = Nothing
                Try
                    TxtWriter = File.CreateText(saveDialog.FileName)
                    ' File layout: columns and rows, the two further definition values, the
                    ' origin, one 0/1 line per row. When any cell was filled, a marker line
                    ' follows, then one page number and reference per line. OnRecallGridClick
                    ' reads these back in the same order.
                    TxtWriter.WriteLine(Values(0) & ResourceStrings.GetString(-268130228) & Values(1))
                    TxtWriter.WriteLine(Values(2) & ResourceStrings.GetString(-268130228) & Values(3))
                    ' The first X and second Y of the extent are written, and recall treats this
                    ' point as the top-left corner and builds rows downward from it.
                    TxtWriter.WriteLine(CStr(dX1) & ResourceStrings.GetString(-268130228) & CStr(dY2))
                    For i = 1 To nRows
                        TxtWriter.WriteLine(nCells(i))
                    Next

                    If pageReferences.Count > 0 Then
                        TxtWriter.WriteLine(ResourceStrings.GetString(-268130236))
                        Dim pR As pageReference

                        For Each pR In pageReferences
                            TxtWriter.WriteLine(CStr(pR.pageNo) & ResourceStrings.GetString(-268130218) & pR.pageRef)
                        Next
                    End If

                    ' The list is cleared here and again after the Try, so it is gone whether the
                    ' write succeeded, failed or was cancelled.
                    TxtWriter.Close()
                    DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))
                Catch ex As Exception
                    ' A write error is reported with its message and the writer is closed; any
                    ' partly written file is left in place.
                    DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268130194) & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    If Not IsNothing(TxtWriter) Then TxtWriter.Close()
                End Try

            End If
            DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))
        Else

            ' With no sheets scanned, the file still gets its three opening lines and the closing
            ' line, with no blocks between them.
            Dim sheetCount As Integer = DesktopCalls.ScanDataset(e.Desktop, ResourceStrings.GetString(-268129660), datasetId, ResourceStrings.GetString(-268128817), String.Empty)

            Dim saveDialog As System.Windows.Forms.SaveFileDialog = New Windows.Forms.SaveFileDialog
            saveDialog.Title = ResourceStrings.GetString(-268130291)
            saveDialog.OverwritePrompt = True
            saveDialog.Filter = ResourceStrings.GetString(-268130258)

            If saveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim TxtWriter As StreamWriter = Nothing
                Try
                    Dim template As String = String.Empty
                    Dim multipleTemplates As Boolean = False
                    TxtWriter = File.CreateText(saveDialog.FileName)
                    'write the column names
                    TxtWriter.WriteLine(ResourceStrings.GetString(-268130100))
                    TxtWriter.WriteLine(ResourceStrings.GetString(-268130055))
                    TxtWriter.WriteLine(ResourceStrings.GetString(-268130158))

                    ' OpenList makes the i-th scanned item current, so each following read and
                    ' GetExtent applies to that sheet.
                    For i As Integer = 0 To sheetCount - 1
                        e.Desktop.OpenList(ResourceStrings.GetString(-268129660), i)

                        TxtWriter.WriteLine(ResourceStrings.GetString(-268130144))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130115), DesktopCalls.ReadInt(e.Desktop, 0, 0, ResourceStrings.GetString(-268130472))))

                        Dim sheetExtent As String = e.Desktop.GetExtent
                        TxtWriter.WriteLine(ResourceStrings.GetString(-268130473))

                        Dim dX1, dY1, dZ1, dX2, dY2, dZ2 As Double
                        ' Of the six values split from the sheet's extent, only the two X values
                        ' and then the two Y values are written.
                        DesktopCalls.TrySplitExtent(e.Desktop, dX1, dY1, dZ1, dX2, dY2, dZ2, sheetExtent)

                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130458), dX1))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130547), dX2))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130540), dY1))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130501), dY2))

                        'the remaining attributes....
                        TxtWriter.WriteLine(ResourceStrings.GetString(-268130366))
                        ' Title and template pass through SecurityElement.Escape, so characters
                        ' such as < and & are written as XML entities; the integer values are
                        ' written as they are.
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130350), System.Security.SecurityElement.Escape(DesktopCalls.ReadString(e.Desktop, 0, 0, ResourceStrings.GetString(-268130309)))))
                        ' template keeps the first item's value and every block writes that
                        ' value. A different scale on a later item only sets the warning flag.
                        If i = 0 Then
                            template = DesktopCalls.ReadString(e.Desktop, 0, 0, ResourceStrings.GetString(-268130421))
                        Else
                            If (DesktopCalls.ReadString(e.Desktop, 0, 0, ResourceStrings.GetString(-268130421)) <> template) Then multipleTemplates = True
                        End If
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130402), System.Security.SecurityElement.Escape(template)))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130371), DesktopCalls.ReadInt(e.Desktop, 0, 0, ResourceStrings.GetString(-268130746))))
                        TxtWriter.WriteLine(String.Format(ResourceStrings.GetString(-268130730), DesktopCalls.ReadInt(e.Desktop, 0, 0, ResourceStrings.GetString(-268130691))))

                        TxtWriter.WriteLine(ResourceStrings.GetString(-268130804))
                    Next

                    TxtWriter.WriteLine(ResourceStrings.GetString(-268130790))

                    TxtWriter.Close()
                    DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))

                    ' The warning is shown after the file is closed and names the first sheet's
                    ' template, the only one the file records.
                    If multipleTemplates = True Then
                        DesktopExtensions.ShowTopMostMessage(String.Format(ResourceStrings.GetString(-268130775), template, ResourceStrings.GetString(-268130585)), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    End If
                Catch ex As Exception
                    DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268130194) & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvars.appTitle)
                    If Not IsNothing(TxtWriter) Then TxtWriter.Close()
                End Try
            End If
            If sheetCount > 0 Then DesktopCalls.ClearList(e.Desktop, ResourceStrings.GetString(-268129660))
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds grid rectangles on a new internal overlay from a file the user picks. A name ending
    ''' in the grid extension, compared upper-cased, is read as a text grid file. Any other name is
    ''' loaded as XML with one node per page.
    ''' </summary>
    Private Sub OnRecallGridClick(ByVal Sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)
        If IsNothing(e.Desktop) Then
            MsgBox(ResourceStrings.GetString(-268129527), MsgBoxStyle.Information, gvars.appTitle)
            Exit Sub
        End If

        Dim value As String = String.Empty

        Dim gridFileDialog As New OpenFileDialog()
        gridFileDialog.Title = ResourceStrings.GetString(-268130576)
        gridFileDialog.Filter = ResourceStrings.GetString(-268130668)
        gridFileDialog.FilterIndex = 0
        gridFileDialog.Multiselect = False
        gridFileDialog.CheckFileExists = True
        gridFileDialog.FileName = String.Empty

        If gridFileDialog.ShowDialog() = DialogResult.OK Then
            value = gridFileDialog.FileName
        End If

        ' Cancelling the dialog leaves value empty, and the handler does nothing further.
        If Not (String.IsNullOrWhiteSpace(value)) Then
            If (value.ToUpper().EndsWith(ResourceStrings.GetString(-268131008))) Then
                Dim TxtReader As StreamReader = Nothing
                Try
                    ' Opening has its own Try, so a file that can't be opened exits before any
                    ' overlay is created.
                    TxtReader = File.OpenText(value)
                Catch ex As Exception
                    DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268130981) & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                    Exit Sub
                End Try

                Try
                    Dim headerLine1 As String = TxtReader.ReadLine()
                    Dim headerLine2 As String = TxtReader.ReadLine()
                    Dim headerLine3 As String = TxtReader.ReadLine()

                    ' Header values are split on commas. Column and row counts go through CInt,
                    ' and sizes and origin through Double.Parse, so a malformed header throws
                    ' before any overlay exists.
                    Dim arr() As String = headerLine1.Split(",")
                    Dim numColumns As Integer = CInt(arr(0))
                    Dim numRows As Integer = CInt(arr(1))

                    arr = headerLine2.Split(",")
                    Dim boxwidthInM As Double = Double.Parse(arr(0).Trim())
                    Dim boxheightInM As Double = Double.Parse(arr(1).Trim())

                    arr = headerLine3.Split(",")
                    Dim originX As Double = Double.Parse(arr(0).Trim)
                    Dim originY As Double = Double.Parse(arr(1).Trim)

                    ' The 0/1 occupancy lines are skipped and every cell is drawn regardless of
                    ' them; the next ReadLine skips the marker line before the page references.
                    For i As Integer = 1 To numRows
                        TxtReader.ReadLine()
                    Next

                    TxtReader.ReadLine()
                    ' The new overlay goes at the position read from the desktop, and that
                    ' position is then written to a second property.
                    Dim overlayPosition As Integer = e.Desktop.GetInt(4, 0, ResourceStrings.GetString(-268129033))
                    e.Desktop.CreateInternalOverlay(ResourceStrings.GetString(-268130946), overlayPosition)
                    e.Desktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), overlayPosition)

                    Dim r, c As Integer
                    Dim x1, y1 As Double
                    For r = 0 To numRows - 1
                        For c = 0 To numColumns - 1
                            ' Rows run downward from the top-left origin. With origin 1000, 5000
                            ' and boxes 200 by 100, r = 0 and c = 2 give x1 = 1400 and y1 = 4900,
                            ' a rectangle from 1400, 4900 to 1600, 5000.
                            x1 = originX + c * boxwidthInM
                            y1 = originY - (r + 1) * boxheightInM

                            e.Desktop.CreateRectangle(x1, y1, x1 + boxwidthInM, y1 + boxheightInM)

                            e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268131026))
                            e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268131014))
                            ' Row and column are stored 1-based, and the grid definition string
                            ' goes on every rectangle so a later save can read it back.
                            e.Desktop.SetInt(0, 0, ResourceStrings.GetString(-268130851), r + 1)
                            e.Desktop.SetInt(0, 0, ResourceStrings.GetString(-268130836), c + 1)
                            e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129737), String.Format(ResourceStrings.GetString(-268130821), numColumns, numRows, boxwidthInM, boxheightInM))

                            ' Each rectangle takes the next line and uses only the text between
                            ' the first and second "=". Once the file runs out, ReadLine returns
                            ' Nothing, which is read as an empty line, so the remaining
                            ' rectangles get no page reference.
                            arr = If(TxtReader.ReadLine(), String.Empty).Split("=")
                            ' A line with no "=" or only blank text after it leaves the rectangle
                            ' without a page reference.
                            If ((arr.GetUpperBound(0) > 0) AndAlso (Not (String.IsNullOrWhiteSpace(arr(1))))) Then
                                e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129795), arr(1))
                            End If

                            e.Desktop.UpdateItem()
                        Next
                    Next

                Catch ex As Exception
                    DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268130981) & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                Finally
                    ' Close runs in Finally once the file is open, so the reader is released even
                    ' when parsing stops partway; rectangles already created stay in the overlay.
                    TxtReader.Close()
                End Try
            Else
                ' This branch creates its overlay before loading, so the overlay exists even if
                ' the file fails to load.
                Dim overlayPosition As Integer = e.Desktop.GetInt(4, 0, ResourceStrings.GetString(-268129033))
                e.Desktop.CreateInternalOverlay(ResourceStrings.GetString(-268130943), overlayPosition)
                e.Desktop.SetInt(4, 0, ResourceStrings.GetString(-268131066), overlayPosition)

                Dim dom As New System.Xml.XmlDocument()
                Try
                    dom.Load(value)
                    Dim pageNodes As System.Xml.XmlNodeList = dom.DocumentElement.SelectNodes(ResourceStrings.GetString(-268130923))

                    For Each rootNode As System.Xml.XmlNode In pageNodes
                        Dim pageNoNode As System.Xml.XmlNode = Nothing
                        ' The page number starts from a default and is replaced only when its node
                        ' is present. The other seven nodes are required, and a missing one
                        ' throws, which ends the loop and keeps the pages already made.
                        Dim pageNo As String = ResourceStrings.GetString(-268130905)
                        pageNoNode = rootNode.SelectSingleNode(ResourceStrings.GetString(-268130881))
                        If Not (IsNothing(pageNoNode)) Then
                            pageNo = pageNoNode.InnerText
                        End If

                        Dim title As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131252)).InnerText
                        Dim template As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131240)).InnerText
                        Dim scale As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131241)).InnerText
                        Dim mode As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131229)).InnerText

                        Dim llx As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131202)).InnerText
                        Dim urx As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131328)).InnerText
                        Dim lly As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131310)).InnerText
                        Dim ury As String = rootNode.SelectSingleNode(ResourceStrings.GetString(-268131292)).InnerText

                        Dim llxValue, llyValue, urxValue, uryValue As Double

                        ' And, not AndAlso, so all four parses run; a page whose coordinates don't
                        ' all parse is skipped without a message.
                        If (Double.TryParse(llx, llxValue) And Double.TryParse(lly, llyValue) And Double.TryParse(urx, urxValue) And Double.TryParse(ury, uryValue)) Then
                            e.Desktop.CreateRectangle(llxValue, llyValue, urxValue, uryValue)

                            e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129384), ResourceStrings.GetString(-268131026))
                            e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268129348), ResourceStrings.GetString(-268131274))

                            ' Each optional value is written only when non-blank. Page number,
                            ' mode and scale go through CInt, so a non-numeric one throws and
                            ' stops the remaining pages.
                            If (Not String.IsNullOrWhiteSpace(pageNo)) Then
                                e.Desktop.SetInt(0, 0, ResourceStrings.GetString(-268130472), CInt(pageNo))
                            End If

                            If (Not String.IsNullOrWhiteSpace(mode)) Then
                                e.Desktop.SetInt(0, 0, ResourceStrings.GetString(-268130691), CInt(mode))
                            End If

                            If (Not String.IsNullOrWhiteSpace(scale)) Then
                                e.Desktop.SetInt(0, 0, ResourceStrings.GetString(-268130746), CInt(scale))
                            End If

                            If (Not String.IsNullOrWhiteSpace(title)) Then
                                e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268130309), title)
                            End If

                            If (Not String.IsNullOrWhiteSpace(template)) Then
                                e.Desktop.SetStr(0, 0, ResourceStrings.GetString(-268130421), template)
                            End If

                            e.Desktop.UpdateItem()
                        End If
                    Next
                Catch ex As Exception
                    DesktopExtensions.ShowTopMostMessage(ResourceStrings.GetString(-268130981) & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the custom parameter file beside the executable, if present. The scale and overlap
    ''' lists are cleared first so the file's values replace what gvars held; without the file,
    ''' gvars keeps whatever its constructor set.
    ''' </summary>
    Private Sub setCustomParams()
        Dim customParams As String = String.Concat(DesktopExtensions.GetExecutableDirectory(), ResourceStrings.GetString(-268131134))

        If File.Exists(customParams) Then
            gvars.scaleValues.Clear()
            gvars.overlapValues.Clear()

            Dim doc As New System.Xml.XmlDocument()
            Try
                doc.Load(customParams)
                traverseXmlTree(doc, ResourceStrings.GetString(-268131100))
            Catch ex As Exception
                ' A load or parse failure is reported. Lists cleared above stay empty, or stay
                ' partly filled if a CInt failed partway through.
                DesktopExtensions.ShowTopMostMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvars.appTitle)
                Exit Sub
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Walks depth-first from the given node through every descendant. An element is used only when
    ''' its name matches, it has at least two attributes and its first attribute's name matches. The
    ''' first attribute's value then picks the setting and the second holds its value. Scale,
    ''' overlap and DPI entries are appended as integers, so repeated elements add entries. The two
    ''' style-folder strings are overwritten, so the last one in the document wins.
    ''' </summary>
    Private Sub traverseXmlTree(ByVal node As System.Xml.XmlNode, ByVal nodeTofind As String)
        If (node.NodeType = Xml.XmlNodeType.Element) Then

            If (node.Name = ResourceStrings.GetString(-268131074) AndAlso node.Attributes.Count >= 2 AndAlso node.Attributes(0).Name = nodeTofind AndAlso node.Attributes(0).Name = ResourceStrings.GetString(-268131100)) Then

                Dim paramName As String = node.Attributes(0).Value
                Dim paramValue As String = node.Attributes(1).Value

                Select Case paramName

                    Case Is = ResourceStrings.GetString(-268131192)
                        'scale parameter
                        If paramValue <> String.Empty Then
                            ' CInt throws on a non-numeric value, which ends the whole walk and
                            ' lands in the Catch in setCustomParams.
                            gvars.scaleValues.Add(CInt(paramValue))
                        End If
                    Case Is = ResourceStrings.GetString(-268131196)
                        '' overlap
                        If paramValue <> String.Empty Then
                            gvars.overlapValues.Add(CInt(paramValue))
                        End If
                    Case Is = ResourceStrings.GetString(-268131182)
                        '' pdf dpi
                        If paramValue <> String.Empty Then
                            gvars.pdfDpiValues.Add(CInt(paramValue))
                        End If
                    Case Is = ResourceStrings.GetString(-268131153)
                        If paramValue <> String.Empty Then
                            gvars.styleFoldersToIgnoreBrush = paramValue
                        End If
                    Case Is = ResourceStrings.GetString(-268131512)
                        If paramValue <> String.Empty Then
                            gvars.styleFoldersToIgnorePen = paramValue
                        End If
                End Select
            End If
        End If

        ' Children are visited after the node itself, including under a matched element, so nested
        ' parameter elements are read too.
        Dim Child As System.Xml.XmlNode
        Child = node.FirstChild
        While Not (Child Is Nothing)
            traverseXmlTree(Child, nodeTofind)
            Child = Child.NextSibling
        End While
    End Sub

#Region "Public functions"
    ''' <summary>
    ''' Swaps the caller's desktop for a fresh one: the object passed in is disposed and the ByRef
    ''' variable is set to a new takeover, so the caller must not keep other references to the old
    ''' desktop.
    ''' </summary>
    Public Sub Takeover(ByRef Sis As Talbenor.SIS.GisLink.Library.Desktop)
        Sis.Dispose()
        Sis = _sisApplication.TakeoverDesktop()
    End Sub
#End Region

    ''' <summary>
    ''' Makes a new internal overlay at the position read from the desktop and records that position
    ''' in a second property. It then draws one rectangle from the X and Y values split from the
    ''' given extent string.
    ''' </summary>
    Private Sub SisCreateGridRectangle(ByVal Sis As Talbenor.SIS.GisLink.Library.Desktop, _
                                        ByVal overlayname As String, ByVal extent As String)
        Dim overlayPosition As Integer = Sis.GetInt(4, 0, ResourceStrings.GetString(-268129033))
        Sis.CreateInternalOverlay(overlayname, overlayPosition)
        Sis.SetInt(4, 0, ResourceStrings.GetString(-268131066), overlayPosition)


        Dim dX1, dY1, dZ1, dX2, dY2, dZ2 As Double
        Sis.SplitExtent(dX1, dY1, dZ1, dX2, dY2, dZ2, extent)

        Sis.CreateRectangle(dX1, dY1, dX2, dY2)

    End Sub

    ''' <summary>
    ''' Takes over its own desktop, reads two integers and formats them with the local application
    ''' data folder into AppDataLocal. CreateDirectory does nothing when the folder already exists.
    ''' On an error the message is shown, and if it came before the assignment, AppDataLocal keeps
    ''' its previous value, Nothing on first load.
    ''' </summary>
    Private Sub setAppDataLocal()
        Dim sis_tmp As Talbenor.SIS.GisLink.Library.Desktop = Nothing
        Try
            sis_tmp = _sisApplication.TakeoverDesktop()
            Dim histVerDt As Integer = sis_tmp.GetInt(2, 0, ResourceStrings.GetString(-268131489))
            Dim histVerDtb As Integer = sis_tmp.GetInt(2, 0, ResourceStrings.GetString(-268131484))
            AppDataLocal = String.Format(ResourceStrings.GetString(-268131575), Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), histVerDt, histVerDtb)

            ''only if it doesnt exist....
            IO.Directory.CreateDirectory(AppDataLocal)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ResourceStrings.GetString(-268131536), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not IsNothing(sis_tmp) Then sis_tmp.Dispose()
        End Try
    End Sub

End Class
