''' <summary>
''' Stores the settings for plotting a map book as private fields behind plain properties, plus
''' public lists that callers fill and read directly. A few members work values out instead of just
''' storing them. The paper size comes from the print template name plus an orientation marker, the
''' page count from the centre points not flagged to skip, and the multi-grid flag from the first
''' line of the grid file. clearCentres must be given the SIS desktop so it can empty each centre's
''' linked item list before dropping the centres. It then leaves one skipped placeholder, so the
''' page count reads zero.
''' </summary>
Public Class bookPlotterParameters
    '
    ' class to hold the parameters entered into the big
    ' dialog with lots of pages, as a part of my wizard
    '
    ' this class configures the object - these are the only bits which
    ' the user asks for
    Private _extentOption As ExtentOption = Talbenor.BookPlotter.ExtentOption.None
    ''' <summary>
    ''' Never assigned after initialisation, since appTitle has no setter, so it always reads as
    ''' this literal.
    ''' </summary>
    Private _appTitle As String = "Book Plotter"
    Private _gridFile As String = ""
    Private _printTemplate As String = ""
    Private _printScale As String = ""
    Private _printOverlap As String = ""
    Private _matrixWidth As Integer = 0
    Private _matrixHeight As Integer = 0
    Private _horizontalGridAlignment As Integer = 0
    Private _verticalGridAlignment As Integer = 0
    Private _photoWidth As Double = 0.0
    Private _photoHeight As Double = 0.0
    Private _axesAreSpherical As Boolean = False
    Private _userGridCellWidth As Double = 0.0
    Private _userGridCellHeight As Double = 0.0
    Private _PpiSchemaColumn As String = ""
    Private _PpiVariableThreshold As Boolean = False
    Private _restrictUserGrid As Boolean = False
    Private _displayX1 As Double = 0.0
    Private _displayX2 As Double = 0.0
    Private _displayY1 As Double = 0.0
    Private _displayY2 As Double = 0.0
    Private _keyMapName As String = ""
    Private _styleFoldersToIgnorePen As String = ""
    Private _styleFoldersToIgnoreBrush As String = ""
    ''' <summary>
    ''' Holds an empty string for portrait and "*" otherwise; the marker is appended to the paper
    ''' size returned by printTemplatePaperSize, so the default of "" means portrait.
    ''' </summary>
    Private _printTemplateOrientation As String = ""


    Public selectedOverlays As New List(Of Integer) ' indexes of records selected from _overlays
    Public selectedDataOverlays As New List(Of Integer) ' indexes of records selected from _overlaysToBlank

    ''' <summary>
    ''' Apart from centres and alternativePageReferences, none of these public lists is read or
    ''' written by this class; callers fill and consume them directly.
    ''' </summary>
    Public scaleValues As New List(Of Integer)
    Public overlapValues As New List(Of Integer)
    Public pdfDpiValues As New List(Of Integer)
    ''' <summary>
    ''' Each entry stands for one candidate page: numPagesCalculated counts only entries whose skip
    ''' flag is False, and clearCentres empties any SIS list named by an entry's ppiItemListName.
    ''' </summary>
    Public centres As New List(Of CentrePoint)
    Public alternativePageReferences As New List(Of pageReference) '  to hold any overrides of standard references
    '
    '
    Public ppiProperties As New List(Of String)
    Public bookLabels As New List(Of String)
    Public Readonly Property styleOverlapDefaultPen As String
        Get
            Return "P_NULL_0:0:0_0_0"
        End Get
    End Property
    Public Readonly Property styleOverlapDefaultBrush As String
        Get
            Return "B_ST_224:224:224_255:255:255"
        End Get
    End Property

    '
    Public Property extentOption As Integer
        ' integer convertible to extentOption
        Get
            ' The enum field is widened to Integer on the way out, so callers see the underlying
            ' numeric value.
            Return _extentOption
        End Get
        Set(ByVal value As Integer)
            ' The integer is stored as given, with no check that it matches a defined ExtentOption
            ' member.
            _extentOption = value
        End Set
    End Property

    Public ReadOnly Property appTitle As String
        Get
            Return _appTitle
        End Get
    End Property

    Public Property gridFile As String
        Get
            Return _gridFile
        End Get
        Set(ByVal value As String)
            _gridFile = value
        End Set
    End Property

    Public Property printTemplate As String
        Get
            Return _printTemplate
        End Get
        Set(ByVal value As String)
            _printTemplate = value
        End Set
    End Property

    Public Property printScale As String
        Get
            Return _printScale
        End Get
        Set(ByVal value As String)
            _printScale = value
        End Set
    End Property

    Public Property printOverlap As String
        Get
            Return _printOverlap
        End Get
        Set(ByVal value As String)
            _printOverlap = value
        End Set
    End Property

    Public Property matrixWidth As Integer
        Get
            Return _matrixWidth
        End Get
        Set(ByVal value As Integer)
            _matrixWidth = value
        End Set
    End Property

    Public Property matrixHeight As Integer
        Get
            Return _matrixHeight
        End Get
        Set(ByVal value As Integer)
            _matrixHeight = value
        End Set
    End Property

    Public Property horizontalGridAlignment As Integer
        Get
            Return _horizontalGridAlignment
        End Get
        Set(ByVal value As Integer)
            _horizontalGridAlignment = value
        End Set
    End Property

    Public Property verticalGridAlignment As Integer
        Get
            Return _verticalGridAlignment
        End Get
        Set(ByVal value As Integer)
            _verticalGridAlignment = value
        End Set
    End Property

    Public Property photoWidth As Double
        Get
            Return _photoWidth
        End Get
        Set(ByVal value As Double)
            _photoWidth = value
        End Set
    End Property

    Public Property photoHeight As Double
        Get
            Return _photoHeight
        End Get
        Set(ByVal value As Double)
            _photoHeight = value
        End Set
    End Property

    Public Property axesAreSpherical As Boolean
        Get
            Return _axesAreSpherical
        End Get
        Set(ByVal value As Boolean)
            _axesAreSpherical = value
        End Set
    End Property

    Public Property userGridCellWidth As Double
        Get
            Return _userGridCellWidth
        End Get
        Set(ByVal value As Double)
            _userGridCellWidth = value
        End Set
    End Property

    Public Property userGridCellHeight As Double
        Get
            Return _userGridCellHeight
        End Get
        Set(ByVal value As Double)
            _userGridCellHeight = value
        End Set
    End Property

    Public Property PpiSchemaColumn As String
        Get
            Return _PpiSchemaColumn
        End Get
        Set(ByVal value As String)
            _PpiSchemaColumn = value
        End Set
    End Property

    Public Property PpiVariableThreshold As Boolean
        Get
            Return _PpiVariableThreshold
        End Get
        Set(ByVal value As Boolean)
            _PpiVariableThreshold = value
        End Set
    End Property

    Public Property RestrictUserGrid As Boolean
        Get
            Return _restrictUserGrid
        End Get
        Set(ByVal value As Boolean)
            _restrictUserGrid = value
        End Set
    End Property

    Public Property displayX1 As Double
        Get
            Return _displayX1
        End Get
        Set(ByVal value As Double)
            _displayX1 = value
        End Set
    End Property

    Public Property displayX2 As Double
        Get
            Return _displayX2
        End Get
        Set(ByVal value As Double)
            _displayX2 = value
        End Set
    End Property

    Public Property displayY1 As Double
        Get
            Return _displayY1
        End Get
        Set(ByVal value As Double)
            _displayY1 = value
        End Set
    End Property

    Public Property displayY2 As Double
        Get
            Return _displayY2
        End Get
        Set(ByVal value As Double)
            _displayY2 = value
        End Set
    End Property

    Public Property keyMapName As String
        Get
            Return _keyMapName
        End Get
        Set(ByVal value As String)
            _keyMapName = value
        End Set
    End Property

    Public Property styleFoldersToIgnorePen As String
        Get
            Return _styleFoldersToIgnorePen
        End Get
        Set(value As String)
            _styleFoldersToIgnorePen = value
        End Set
    End Property

    Public Property styleFoldersToIgnoreBrush As String
        Get
            Return _styleFoldersToIgnoreBrush
        End Get
        Set(value As String)
            _styleFoldersToIgnoreBrush = value
        End Set
    End Property

    Public Property printTemplateIsPortrait As Boolean
        Get
            ' Portrait only when the marker is empty, so a newly created object reports portrait.
            Return (_printTemplateOrientation = "")
        End Get
        Set(value As Boolean)
            ' True clears the marker, and False sets it to "*", which printTemplatePaperSize then
            ' appends.
            If value Then _printTemplateOrientation = "" Else _printTemplateOrientation = "*"
        End Set
    End Property

    Public ReadOnly Property printTemplatePaperSize As String
        Get
            ' Checks the template name for A4, A3, A5, A2, A1 and A0 in that order, and the first
            ' match wins. For example "Town_A3" in landscape gives "A3*", and a name holding both
            ' "A4" and "A3" gives A4. InStr returns 0 when the text is absent, so an empty or
            ' unmatched template falls through to A4.
            If InStr(_printTemplate, "A4") > 0 Then
                Return "A4" & _printTemplateOrientation
            ElseIf InStr(_printTemplate, "A3") > 0 Then
                Return "A3" & _printTemplateOrientation
            ElseIf InStr(_printTemplate, "A5") > 0 Then
                Return "A5" & _printTemplateOrientation
            ElseIf InStr(_printTemplate, "A2") > 0 Then
                Return "A2" & _printTemplateOrientation
            ElseIf InStr(_printTemplate, "A1") > 0 Then
                Return "A1" & _printTemplateOrientation
            ElseIf InStr(_printTemplate, "A0") > 0 Then
                Return "A0" & _printTemplateOrientation
            Else
                Return "A4" & _printTemplateOrientation
            End If
        End Get
    End Property


    Public Function IsMultiGrid() As Boolean

        ' False is the answer for every failure path: empty path, missing file, unreadable file or
        ' a first line that does not match.
        Dim result As Boolean = False
        If _gridFile = "" Then Return result
        If Not IO.File.Exists(_gridFile) Then Return result

        Dim sr As IO.StreamReader = Nothing

        Try
            sr = IO.File.OpenText(_gridFile)
            ' Only the first line is read, and the rest of the file is never examined to decide
            ' the result.
            Dim line As String = sr.ReadLine

            ' UCase makes the match case-insensitive, so "[output]" also counts, but leading or
            ' trailing spaces on the line stop it matching. An empty file yields no line and so
            ' does not match.
            If UCase(line) = "[OUTPUT]" Then
                result = True
            End If

        Catch ex As Exception
            ' Errors are only written to debug output, and result keeps whatever it held before
            ' the failure.
            Debug.Print(ex.Message)
        End Try

        ' Closing happens after the Try rather than in a Finally. If OpenText threw, sr is still
        ' Nothing and is skipped here.
        If Not IsNothing(sr) Then
            sr.Close()
        End If
        Return result

    End Function

    Public Function numPagesCalculated() As Integer

        ' Walks centres and counts each entry whose skip flag is False. Straight after
        ' clearCentres the only entry is the skipped placeholder, so this returns 0.
        Dim result As Integer = 0
        For Each centrePoint As CentrePoint In centres
            If Not centrePoint.skip Then
                result += 1
            End If
        Next
        Return result

    End Function


    Public Sub clearCentres(sis As Talbenor.SIS.GisLink.Library.Desktop)
        For Each centrePoint As CentrePoint In centres
            ' Entries with an empty list name have no SIS list to empty and are passed over.
            If centrePoint.ppiItemListName <> "" Then
                ' Done before centres.Clear, because after that the list names are no longer
                ' reachable.
                sisLib.sisEmptyList(sis, centrePoint.ppiItemListName)
            End If
        Next
        centres.Clear()
        ' Leaves centres holding exactly one entry marked skip, so centres.Count is 1 while
        ' numPagesCalculated is 0.
        Dim dummy As New CentrePoint
        dummy.skip = True
        centres.Add(dummy)
    End Sub

    Public Function altPageRef(pageNo As Integer) As String
        ' returns the alternative to the usual page reference
        ' if a page is duplicated, it'll have a different label
        ' output as a string representation of an integer, empty string if no alternative
        ' just return the first one - there should not be more
        For Each pageRef As pageReference In alternativePageReferences
            ' Linear scan that returns the first match. With entries (5, "12") and (5, "13"), page
            ' 5 gives "12" and the later entry is never reached. A page with no entry gives "".
            If pageRef.pageNo = pageNo Then
                Return pageRef.pageRef
            End If
        Next
        Return ""
    End Function


End Class
