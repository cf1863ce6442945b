' Wraps a GIS desktop object with helpers for a map plotting form. The helpers parse extent and
' position strings, find layer indexes by name or dataset number, create and select an overlay,
' and fill WinForms lists and combo boxes. The visible view's corners and centre can be read back
' as text in the world coordinates returned by GetPhotoWorldPos. The corner and centre readers
' return an empty string unless the view mode equals the standard photo mode. CentreMapOn builds
' on GetPhotoWorldCentre and TrySplitPosition. Each split call runs under the invariant culture,
' and the thread's own culture is put back afterwards.
Imports System.Text
Imports System.Threading
Imports Talbenor.SIS.GisLink

Module DesktopExtensions

  Function TrySplitExtent(ByVal gis As Library.Desktop, ByRef dbX1 As Double, ByRef dbY1 As Double, ByRef dbZ1 As Double, ByRef dbX2 As Double, ByRef dbY2 As Double, ByRef dbZ2 As Double, ByVal strExtent As String) As Boolean

    Dim bRes As Boolean = False

    'Get the current culture
    Dim currentCulture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
    ' The invariant culture makes SplitExtent read a point as the decimal separator whatever the
    ' user's locale is. The original culture is put back after the Try block, because the Catch
    ' swallows every exception.
    System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    Try
      ' A return of -1 counts as success, and any other value gives False. On that plain failure
      ' the outputs keep whatever SplitExtent wrote; only an exception forces them all to -1.
      bRes = gis.SplitExtent(dbX1, dbY1, dbZ1, dbX2, dbY2, dbZ2, strExtent) = -1
    Catch
      dbX1 = -1
      dbY1 = -1
      dbZ1 = -1
      dbX2 = -1
      dbY2 = -1
      dbZ2 = -1
      bRes = False
    End Try
    'Return the culture back to the original state
    System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture

    'Return result
    Return bRes

  End Function

  Function TrySplitPosition(ByVal gis As Library.Desktop, ByRef dbX As Double, ByRef dbY As Double, ByRef dbZ As Double, ByVal strPos As String) As Boolean

    Dim bRes As Boolean = False

    'Get the current culture
    Dim currentCulture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
    System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    Try
      ' Same rule as in TrySplitExtent: only a return of -1 from SplitPos gives True.
      bRes = gis.SplitPos(dbX, dbY, dbZ, strPos) = -1
    Catch
      dbX = -1
      dbY = -1
      dbZ = -1
      bRes = False
    End Try
    'Return the culture back to the original state
    System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture

    'Return result
    Return bRes

  End Function

  Function FindLayerIndexByName(ByVal gis As Library.Desktop, ByVal strLayerName As String, ByVal bExcludeImage As Boolean) As Integer

    Dim nLayerIndex As Integer = -1

    ' Scans indexes 0 to count-1 and keeps the first name that matches exactly. A later duplicate
    ' name is never returned, and -1 means no match.
    For nIndex As Integer = 0 To gis.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES) - 1
      Dim nDatasetClass As Integer = gis.GetInt(5, nIndex, Library.Desktop.constMPINFO_DATASETCLASS)
      ' With bExcludeImage set, entries whose dataset class is 0 are skipped, so they can never
      ' match.
      If bExcludeImage And nDatasetClass = 0 Then
        Continue For
      End If
      If gis.GetStr(5, nIndex, Library.Desktop.constMPINFO_TEVES) = strLayerName Then
        nLayerIndex = nIndex
        Exit For
      End If
    Next

    Return nLayerIndex

  End Function

  Function GetDatasetExtentOrEmpty(ByVal gis As Library.Desktop, ByVal nIndex As Integer) As String

    Dim strExt As String

    Dim nDataset As Integer = gis.GetInt(5, nIndex, Library.Desktop.constMPINFO_DATASET)

    ' A dataset number of zero or less gives an empty extent instead of a call to
    ' GetDatasetExtent.
    If nDataset > 0 Then
      strExt = gis.GetDatasetExtent(nDataset)
    Else
      strExt = String.Empty
    End If

    Return strExt

  End Function

  Function CreateOverlayAndStoreId(ByVal gis As Library.Desktop, ByVal strOverlayName As String) As Integer
    ' The count read before creation becomes the new overlay's number. For example, with 3 entries
    ' the new overlay gets 3, and it is then made current.
    Dim nOverlay As Integer = gis.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES)
    gis.CreateInternalOverlay(strOverlayName, nOverlay)
    gis.SetInt(4, 0, Library.Desktop.constOVSET_CURRENT, nOverlay)
    Return nOverlay
  End Function

  Public Sub CentreMapOn(ByVal gis As Library.Desktop, ByVal dCenterX As Double, ByVal dCenterY As Double)
    Dim currentX As Double
    Dim currentY As Double
    Dim currentZ As Double

    'Get the current center of the view in world coordinates 
    If Not TrySplitPosition(gis, currentX, currentY, currentZ, GetPhotoWorldCentre(gis)) Then
      Return
    End If
    Dim deltaToCenterX As Double = dCenterX - currentX
    Dim deltaToCenterY As Double = dCenterY - currentY

    ' The delta cancels out, so the new centre equals the target. For example, current X 100 and
    ' target 250 give a delta of 150 and a new X of 250. The current Z is kept.
    Dim newCenterX As Double = currentX + deltaToCenterX
    Dim newCenterY As Double = currentY + deltaToCenterY


    gis.SetPhotoWorldCentre(newCenterX, newCenterY, currentZ)
  End Sub

  Function FindLayerIndexById(ByVal gis As Library.Desktop, ByVal nDatasetNo As Integer, ByVal bExcludeImage As Boolean) As Integer

    For nIndex As Integer = 0 To gis.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES) - 1
      ' An exception while reading one entry is swallowed and the scan moves on to the next index.
      Try

        Dim nDatasetClass As Integer = gis.GetInt(5, nIndex, Library.Desktop.constMPINFO_DATASETCLASS)
        If bExcludeImage And nDatasetClass = 0 Then
          Continue For
        End If

        Dim nDataset As Integer = gis.GetInt(5, nIndex, Library.Desktop.constMPINFO_DATASET)
        If nDataset = nDatasetNo Then
          Return nIndex
        End If
      Catch
      End Try

    Next

    Return -1

  End Function

  Function GetPhotoWorldCorners(ByVal gis As Library.Desktop) As String

    'Is map displayed on screen?
    If gis.GetStr(0, 0, Library.Desktop.constOVINFO_MODE) <> Library.Desktop.constOVMODE_STDPHOTO Then
      Return String.Empty
    End If

    ' Corners are taken from GetExtent, split into two points, and each point is converted through
    ' GetPhotoWorldPos.
    Dim strExtent As String = gis.GetExtent()

    'Is valid extent?
    If strExtent = String.Empty Then
      Return String.Empty
    End If

    Dim dbX1 As Double
    Dim dbY1 As Double
    Dim dbZ1 As Double
    Dim dbX2 As Double
    Dim dbY2 As Double
    Dim dbZ2 As Double

    If Not TrySplitExtent(gis, dbX1, dbY1, dbZ1, dbX2, dbY2, dbZ2, strExtent) Then
      Return String.Empty
    End If

    Dim dbIX1 As Double
    Dim dbIY1 As Double
    Dim dbIX2 As Double
    Dim dbIY2 As Double

    Dim strIPos1 As String = gis.GetPhotoWorldPos(dbX1, dbY1)
    Dim strIPos2 As String = gis.GetPhotoWorldPos(dbX2, dbY2)

    ' These results are not checked. If a split throws, its -1 values go into the returned text.
    TrySplitPosition(gis, dbIX1, dbIY1, dbZ1, strIPos1)
    TrySplitPosition(gis, dbIX2, dbIY2, dbZ2, strIPos2)

    Dim stringBuilder As StringBuilder = New StringBuilder

    ' CStr runs under the restored user culture, so a comma decimal separator is turned into a
    ' point. For example, "1234,5" becomes "1234.5". The output is "x1,y1 x2,y2 EXTENSION".
    stringBuilder.Append(CStr(dbIX1).Replace(",", "."))
    stringBuilder.Append(",")
    stringBuilder.Append(CStr(dbIY1).Replace(",", "."))
    stringBuilder.Append(" ")
    stringBuilder.Append(CStr(dbIX2).Replace(",", "."))
    stringBuilder.Append(",")
    stringBuilder.Append(CStr(dbIY2).Replace(",", "."))
    stringBuilder.Append(" EXTENSION")


    'Return result
    Return stringBuilder.ToString

  End Function

  Function GetPhotoWorldCentre(ByVal gis As Library.Desktop) As String

    'Is map displayed on screen?
    If gis.GetStr(0, 0, Library.Desktop.constOVINFO_MODE) <> Library.Desktop.constOVMODE_STDPHOTO Then
      Return String.Empty
    End If

    Dim strExtent As String = gis.GetExtent()

    Dim dbX1 As Double
    Dim dbY1 As Double
    Dim dbZ1 As Double
    Dim dbX2 As Double
    Dim dbY2 As Double
    Dim dbZ2 As Double

    If Not TrySplitExtent(gis, dbX1, dbY1, dbZ1, dbX2, dbY2, dbZ2, strExtent) Then
      Return String.Empty
    End If

    Dim dbIX1 As Double
    Dim dbIY1 As Double

    ' The centre is the midpoint of the two extent corners. For example, X values 0 and 800 give
    ' 400, which is converted once to world coordinates.
    Dim dbCenterX As Double = (dbX1 + dbX2) / 2
    Dim dbCenterY As Double = (dbY1 + dbY2) / 2

    Dim strIPos1 As String = gis.GetPhotoWorldPos(dbCenterX, dbCenterY)

    TrySplitPosition(gis, dbIX1, dbIY1, dbZ1, strIPos1)

    Dim stringBuilder As StringBuilder = New StringBuilder

    stringBuilder.Append(CStr(dbIX1).Replace(",", "."))
    stringBuilder.Append(",")
    stringBuilder.Append(CStr(dbIY1).Replace(",", "."))
    ' Z is always written as 0, whatever the position split returned.
    stringBuilder.Append(",0")


    'Return result
    Return stringBuilder.ToString

  End Function

  Sub FillListView(ByVal gis As Library.Desktop, ByVal listview As ListView)
    listview.Items.Clear()
    ' Items are added in index order, so list item i corresponds to layer index i.
    For i As Integer = 0 To gis.GetInt(4, 0, Library.Desktop.constOVINFO_TEVES) - 1
      Dim strValue As String = gis.GetStr(5, i, Library.Desktop.constMPINFO_TEVES)

      Dim layerItem As New ListViewItem()
      layerItem.Text = strValue
      listview.Items.Add(layerItem)
    Next

  End Sub

  Sub FillComboBoxFromCatalog(ByVal gis As Library.Desktop, ByVal cbox As ComboBox)
    Dim nolcats As New ArrayList

    ' NolCatalog returns one comma-separated string. Empty pieces, such as those left by a
    ' trailing comma, are dropped before the default ArrayList sort.
    Dim values As String() = Split(gis.NolCatalog("ALL", 0), ",")
    For Each val As String In values
      If Not val = String.Empty Then
        nolcats.Add(val)
      End If
    Next

    nolcats.Sort()

    cbox.Items.Clear()
    For Each cat As String In nolcats
      cbox.Items.Add(cat)
    Next
  End Sub



  Sub FillComboBoxWithInts(ByVal cbox As ComboBox, ByVal integers As List(Of Integer))
    cbox.Items.Clear()
    For Each K As Integer In integers
      cbox.Items.Add(CStr(K))
    Next
  End Sub


  Function MatchesPattern(ByVal input As String) As Boolean
    ' The match is not anchored, so any whole-word non-negative integer anywhere in the text
    ' counts. "abc 3" matches, but "007" and "a5" do not, because no word boundary surrounds their
    ' digits.
    Dim strRegex As String = "\b(?:0|[1-9][0-9]*)\b"

    Dim regex As New System.Text.RegularExpressions.Regex(strRegex)
    Return regex.IsMatch(input)
  End Function

  Function ComboBoxContains(ByVal cbox As ComboBox, ByVal string1 As String) As Boolean
    For Each KK As String In cbox.Items
      ' Items are compared as strings with VB's = operator, so "5" and "05" are different.
      If KK = string1 Then
        Return True
      End If
    Next
    Return False
  End Function

  Public Function GetExecutableDirectory() As String
    ' Gives the folder of the running assembly without a trailing separator.
    Return StripFileName(System.Reflection.Assembly.GetExecutingAssembly.Location)
  End Function

  Function StripFileName(ByVal strInFile As String) As String
    ' The path needs at least one directory separator, otherwise nLast is -1 and Substring throws.
    Dim nLast As Integer = strInFile.LastIndexOf(IO.Path.DirectorySeparatorChar)
    ' The text up to but not including the last separator is returned.
    Return strInFile.Substring(0, nLast)
  End Function

  Public Function ShowTopMostMessage(ByVal strMessage As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal strCaption As String) As MsgBoxResult
    ' The message box is built with the given text, buttons, icon and caption, and its GetResult
    ' value is passed straight back to the caller.
    Dim mst As Talbenor.BookPlotter.TopMostMessageBox = New Talbenor.BookPlotter.TopMostMessageBox(strMessage,
     buttons,
     icon,
     strCaption)
    Return mst.GetResult()
  End Function
End Module
