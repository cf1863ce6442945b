Imports System.IO

Public Class BookPlotterParameters
    '     BookPlotterDialog parameters can be set to default values here.
    '       - note that these will only be used if other values have not already been saved
    '       or if the plotBook lisp command has been run directly
    ' Grid extent default option that will be displayed in the BookPlotterDialog
    Private selectedExtentOption As ExtentOption = CType(-1, ExtentOption)
    Public ReadOnly Property styleOverlapDefaultPen As String
        Get
            Return ResourceStrings.GetString(-268131366)
        End Get
    End Property
    Public ReadOnly Property styleOverlapDefaultBrush As String
        Get
            Return ResourceStrings.GetString(-268131359)
        End Get
    End Property
    '     End of values section

    Public Property extentOption As Integer
        Get
            Return selectedExtentOption
        End Get
        Set(value As Integer)
            ' The integer is cast to ExtentOption without a range check, like the -1 starting
            ' value.
            selectedExtentOption = CType(value, ExtentOption)
        End Set
    End Property
    Public ReadOnly Property appTitle As String = ResourceStrings.GetString(-268128436)
    Public Property gridFile As String = String.Empty
    Public Property printTemplate As String = String.Empty
    Public Property printScale As String = String.Empty
    Public Property printOverlap As String = String.Empty
    Public Property matrixWidth As Integer = 0
    Public Property matrixHeight As Integer = 0
    Public Property horizontalGridAlignment As Integer = 0
    Public Property verticalGridAlignment As Integer = 0

    Public Property photoWidth As Double = 0.0
    Public Property photoHeight As Double = 0.0

    Public Property axesAreSpherical As Boolean = False

    Public Property userGridCellWidth As Double = 0.0
    Public Property userGridCellHeight As Double = 0.0

    Public Property PpiSchemaColumn As String = String.Empty
    Public Property PpiVariableThreshold As Boolean = False

    Public Property RestrictUserGrid As Boolean = False
    Public Property displayX1 As Double = 0.0
    Public Property displayX2 As Double = 0.0
    Public Property displayY1 As Double = 0.0
    Public Property displayY2 As Double = 0.0
    Public Property keyMapName As String = String.Empty
    Public Property styleFoldersToIgnorePen As String = String.Empty
    Public Property styleFoldersToIgnoreBrush As String = String.Empty
    Public Property printTemplateIsPortrait As Boolean
        Get
            ' Portrait is stored as an empty orientation suffix, which printTemplatePaperSize then
            ' appends to the paper size.
            Return printTemplateOrientation = String.Empty
        End Get
        Set(value As Boolean)
            If value = True Then
                printTemplateOrientation = String.Empty
            Else
                printTemplateOrientation = ResourceStrings.GetString(-268131452)
            End If
        End Set
    End Property
    Public ReadOnly Property printTemplatePaperSize As String
        Get
            ' The first token found in the template name wins, so the branch order matters when a
            ' name contains more than one. With no match, the result falls back to the same value
            ' as the first branch, plus the orientation suffix.
            If InStr(printTemplate, ResourceStrings.GetString(-268131428)) > 0 Then
                Return ResourceStrings.GetString(-268131428) + printTemplateOrientation
            ElseIf InStr(printTemplate, ResourceStrings.GetString(-268131435)) > 0 Then
                Return ResourceStrings.GetString(-268131435) + printTemplateOrientation
            ElseIf InStr(printTemplate, ResourceStrings.GetString(-268131410)) > 0 Then
                Return ResourceStrings.GetString(-268131410) + printTemplateOrientation
            ElseIf InStr(printTemplate, ResourceStrings.GetString(-268131417)) > 0 Then
                Return ResourceStrings.GetString(-268131417) + printTemplateOrientation
            ElseIf InStr(printTemplate, ResourceStrings.GetString(-268131408)) > 0 Then
                Return ResourceStrings.GetString(-268131408) + printTemplateOrientation
            ElseIf InStr(printTemplate, ResourceStrings.GetString(-268131767)) > 0 Then
                Return ResourceStrings.GetString(-268131767) + printTemplateOrientation
            Else
                Return ResourceStrings.GetString(-268131428) + printTemplateOrientation
            End If
        End Get
    End Property
    Private printTemplateOrientation As String = String.Empty
    Public selectedOverlays As New List(Of Integer)
    Public selectedDataOverlays As New List(Of Integer)
    Public scaleValues As New List(Of Integer)
    Public overlapValues As New List(Of Integer)
    Public pdfDpiValues As New List(Of Integer)
    Public centres As New List(Of CentrePoint)
    Public alternativePageReferences As New List(Of pageReference)
    Public ppiProperties As New List(Of String)
    Public bookLabels As New List(Of String)

    Public Function IsMultiGrid() As Boolean
        ' Returns False for an empty path, a missing file or any read error. Only the upper-cased
        ' first line is compared.
        IsMultiGrid = False
        If gridFile = String.Empty Then Return IsMultiGrid
        If File.Exists(gridFile) = False Then Return IsMultiGrid

        Dim reader As StreamReader = Nothing
        Dim first_line As String

        Try
            reader = File.OpenText(gridFile)
            first_line = UCase(reader.ReadLine())
            If first_line = ResourceStrings.GetString(-268131774) Then
                IsMultiGrid = True
            End If
        Catch
            ' Just give up if there are any errors
        End Try

        ' Closing happens outside the Try so the reader is closed even after a read error. It
        ' stays Nothing if the file could not be opened.
        If Not IsNothing(reader) Then
            reader.Close()
        End If
    End Function
    Public Function numPagesCalculated() As Integer
        '  Count the number of pages that have not been skipped
        numPagesCalculated = 0
        For Each cPoint As CentrePoint In centres
            ' Skipped centres are left out of the count, which includes the placeholder entry
            ' added by clearCentres.
            If cPoint.skip = False Then
                numPagesCalculated += 1
            End If
        Next

    End Function
    Public Sub clearCentres(sis As Talbenor.SIS.GisLink.Library.Desktop)
        '  Delete ppi item lists associated with the plot centres being cleared

        Dim cPoint As CentrePoint
        ' Item lists must be emptied before centres.Clear(), because their names are held only on
        ' the centre points being removed.
        For Each cPoint In centres
            If cPoint.ppiItemListName <> String.Empty Then
                sis.EmptyList(cPoint.ppiItemListName)
            End If
        Next
        centres.Clear()

        ' Include a dummy entry in the centres list, marked for skipping
        ' This is necessary for correct operation within the PreviewPlotDialog
        cPoint = New CentrePoint
        cPoint.skip = True
        ' After this, centres always holds exactly one entry marked skip, so numPagesCalculated
        ' returns 0 while centres.Count is 1.
        centres.Add(cPoint)
    End Sub
    Public Function altPageRef(pageNo As Integer) As String
        ' If several entries share a page number, the first one in the list is returned.
        For Each pageRef As pageReference In alternativePageReferences
            If pageRef.pageNo = pageNo Then
                Return pageRef.pageRef
            End If
        Next
        ' We do not have an alternative page reference for this page, so just return a null string
        Return String.Empty
    End Function
End Class

Public Class CentrePoint
    Public centreX As Double = 0
    Public centreY As Double = 0
    Public skip As Boolean = False

    'Store matrix number if this centre is within the user grid
    Public userMatrix As Integer = 0
    Public xSize As Double = 0
    Public ySize As Double = 0
    'Count attributes so they can be added back on preview dialog
    Public ppiAttributes As New List(Of AttributePair)
    Public template As String = String.Empty
    Public scale As Integer = -1

    ' This is the essential page reference, as numbered within the book
    Public pageNo As Integer = 0

    ' Store the name of a ppi item list that is associated with this centre.
    ' Only populated if centres are being parsed from a searchBee item listing 
    Public ppiItemListName As String = String.Empty
    ' Store the relevant overlay number for ppi data, if relevant
    Public ppiOverlayNo As Integer = -1

End Class
