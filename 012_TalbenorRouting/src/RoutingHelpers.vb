' Supports a routing tool on a GIS desktop object: formatting distances and durations, parsing
' input and engine responses, filling combo boxes from catalogs and overlay schemas, finding the
' nearest route point, labelling route ends and turning a route geometry into step-by-step
' directions. UseGreatCircle, set by InitialiseRoutingPanel, changes how distances, origins, snap
' tolerance and written positions are handled. The attribute-name fields are filled while
' directions are built. ParseRouteDirections either passes stored JSON to
' JsonBlobMakeDirectionsList or reads back the XML that BuildRouteXml builds through
' CalcMakeDirectionsXMLEx and WriteDirectionDirXMLEx. Most desktop calls act on the currently open
' item, so the order of OpenList, Snap2D and reads matters.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

Module RoutingHelpers

    Public DefaultProfileName As String = ResourceStrings.fb(480923723)
    ''' <summary>
    ''' Passed as an integer property to every label that CreateRouteLabel creates; it is the only
    ''' module field that routine reads.
    ''' </summary>
    Private LabelOffset As Integer = -8
    ''' <summary>
    ''' This flag switches ConvertMetresToMapUnits, MeasureDistanceBetween, the origin getters and
    ''' the direction snap tolerance.
    ''' </summary>
    Public UseGreatCircle As Boolean = False
    Public DefaultCatalog As String = ResourceStrings.fb(480924550)
    ''' <summary>
    ''' Read by PlaceTemplateSafely each time a template is placed, so changing it changes which
    ''' template is placed and which name appears in its failure message.
    ''' </summary>
    Public PrintTemplateName As String = ResourceStrings.fb(480924624)
    ''' <summary>
    ''' Read by FormatMeasurement: 0 writes the raw amount with a number format, and any other value
    ''' sends the amount through FormatDuration as minutes.
    ''' </summary>
    Public TimeFormatMode As Integer = 1
    ''' <summary>
    ''' Read by FormatDistanceByMode: 1 selects FormatMetricDistance, 0 selects
    ''' FormatImperialDistance, and any other value formats the raw number without conversion.
    ''' </summary>
    Public DistanceUnitMode As Integer = 1
    Public FallbackLabel As String = String.Empty
    ''' <summary>
    ''' CalcMakeDirectionsXMLEx clears this field and SecondaryAttributeName for two route types and
    ''' takes both from the profile for the others. GetSegmentLocationName fills all three names by
    ''' probing when this one is empty.
    ''' </summary>
    Public PrimaryAttributeName As String = String.Empty
    Public SecondaryAttributeName As String = String.Empty
    ''' <summary>
    ''' In this module it is assigned only by GetSegmentLocationName, so it keeps its value from one
    ''' route to the next. GetSegmentTag returns an empty tag while it is empty.
    ''' </summary>
    Public TertiaryAttributeName As String = String.Empty

    ''' <summary>
    ''' Passes this assembly's file location to GetAssemblyPathPart, so the result is the named
    ''' regex group taken from that path, or an empty string when the pattern does not match.
    ''' </summary>
    Public Function GetExecutingAssemblyPathPart() As String
        Return GetAssemblyPathPart(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' UseGreatCircle is set only after SetUpRoutingTabCtrl returns, so anything that tab setup
    ''' reads from the flag still sees its earlier value. Axes type 1 turns great-circle handling on
    ''' and every other type turns it off. Until this routine runs, the flag keeps its default of
    ''' False.
    ''' </summary>
    Public Sub InitialiseRoutingPanel(ByVal App As Talbenor.SIS.GisLink.Library.Desktop, ByVal CurrentCommand As Talbenor.Routing.RoutingCommand, ByVal RoutingForm As Form)

        'As we pass the object into the dialog by reference we dont neccessarily need to pass the CurrentCommand instance back
        Talbenor.Routing.RoutingExpressions.SetUpRoutingTabCtrl(App, CurrentCommand, RoutingForm)

        ' defaults module property
        UseGreatCircle = App.GetAxesType() = 1

    End Sub

    ''' <summary>
    ''' Returns True when either of two patterns matches anywhere in the text the pattern allows.
    ''' The VB Or evaluates both matches even when the first succeeds. Regex.IsMatch throws
    ''' ArgumentNullException for a Nothing input.
    ''' </summary>
    Public Function IsRoutingCoordinate(ByVal TextToTest As String) As Boolean

        'Default return value
        IsRoutingCoordinate = False

        If Regex.IsMatch(TextToTest, ResourceStrings.fb(480924454)) Or Regex.IsMatch(TextToTest, ResourceStrings.fb(480924439)) Then
            IsRoutingCoordinate = True
        End If

    End Function

    ''' <summary>
    ''' Values of 1000 or more are divided by 1000 and use one format string, and smaller values use
    ''' another unchanged. For example, 1500 is formatted as 1.5 with the first format and 999 is
    ''' formatted as 999 with the second.
    ''' </summary>
    Public Function FormatMetricDistance(rawDist As Double) As String
        'Currently returns in metres

        Dim RetVal As String

        If rawDist >= 1000 Then
            RetVal = Format(rawDist / 1000, ResourceStrings.fb(480924485))
        Else
            RetVal = Format(rawDist, ResourceStrings.fb(480924503))
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' The input is treated as metres: 1.0936 converts to yards and 1760 yards make a mile. For
    ''' example, 100 gives 109.36 yards, or about 0.062 miles, which is below 0.1 and so is written
    ''' in yards. 1000 gives 1093.6 yards, or about 0.621 miles, which is written in miles. The
    ''' switch happens at 176 yards, about 161 metres.
    ''' </summary>
    Public Function FormatImperialDistance(rawDist As Double) As String

        Dim RetVal As String
        Dim DistIn As Double
        Dim DistMiles As Double

        'Convert to yards and then miles
        DistIn = rawDist * 1.0936
        DistMiles = DistIn / 1760

        If DistMiles < 0.1 Then
            'Return in yards if less than .1 mile to improve readability with smaller distances
            RetVal = Format(DistIn, ResourceStrings.fb(480924838))
        Else
            'Return in miles
            RetVal = Format(DistMiles, ResourceStrings.fb(480924848))
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' Zero and negative distances give an empty string before the unit mode is checked, so callers
    ''' can show nothing for a missing distance.
    ''' </summary>
    Public Function FormatDistanceByMode(ByVal rawDistVal As Double) As String

        Dim RetVal As String

        If rawDistVal <= 0 Then
            RetVal = String.Empty
        ElseIf DistanceUnitMode = 1 Then
            RetVal = FormatMetricDistance(rawDistVal)
        ElseIf DistanceUnitMode = 0 Then
            RetVal = FormatImperialDistance(rawDistVal)
        Else
            'unknown or not set distance units
            RetVal = String.Format(ResourceStrings.fb(480924801), rawDistVal)
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' rawTime is in minutes. Only the Hours, Minutes and Seconds components of the span are
    ''' written, so any whole days in it are not part of the output. For example, 90.5 minutes gives
    ''' 1 hour, 30 minutes and 30 seconds: the singular text for the hour and plural formats for
    ''' minutes and seconds. An hour or minute component of zero is left out, but seconds are always
    ''' written.
    ''' </summary>
    Public Function FormatDuration(rawTime As Double) As String

        Dim strOut As New System.Text.StringBuilder
        Dim ts As TimeSpan

        'Convert minutes to a time span
        ts = TimeSpan.FromMinutes(rawTime)

        If ts.Hours > 0 Then
            If ts.Hours = 1 Then
                strOut.Append(ResourceStrings.fb(480924818))
            Else
                strOut.AppendFormat(ResourceStrings.fb(480924829), ts.Hours)
            End If
        End If

        If ts.Minutes > 0 Then
            If ts.Minutes = 1 Then
                strOut.Append(ResourceStrings.fb(480924915))
            Else
                strOut.AppendFormat(ResourceStrings.fb(480924871), ts.Minutes)
            End If
        End If

        'Always return seconds (even if zero)
        If ts.Seconds = 1 Then
            strOut.Append(ResourceStrings.fb(480924894))
        Else
            strOut.AppendFormat(ResourceStrings.fb(480924713), ts.Seconds)
        End If

        FormatDuration = strOut.ToString

    End Function

    ''' <summary>
    ''' A VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
    ''' return an empty string without reaching Regex.Replace.
    ''' </summary>
    Public Function RemoveMatches(inString As String) As String

        Dim resultString As String

        If inString = String.Empty Then
            resultString = String.Empty
        Else
            resultString = Regex.Replace(inString, ResourceStrings.fb(480924735), String.Empty)
        End If

        RemoveMatches = resultString

    End Function

    ''' <summary>
    ''' The loop does not stop at the first match, so with duplicate names the index of the last
    ''' matching entry is returned. When none matches, SetUpLocalNol is called and 0 is returned
    ''' without searching the entries again.
    ''' </summary>
    Public Function FindOrCreateLocalNol(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop) As Integer

        Dim NolIndex As Integer = -1

        For indx As Integer = 0 To appDesktop.GetNumNol - 1
            If appDesktop.GetStr(8, indx, ResourceStrings.fb(480912744)) = Talbenor.Routing.Loader.LocalRoutingNol Then
                NolIndex = indx
            End If
        Next

        'if we don't have the default routing nol, set it up and use the first one
        If NolIndex = -1 Then
            Talbenor.Routing.Loader.SetUpLocalNol(appDesktop)
            NolIndex = 0
        End If

        Return NolIndex

    End Function

    ''' <summary>
    ''' The catalog text is split on a separator string. Blank and whitespace-only pieces are
    ''' skipped, and an optional blank first item is added ahead of them. If DefaultSelTabName
    ''' appears more than once, the last copy is selected. If it is absent, the cleared combo is
    ''' left with no selection.
    ''' </summary>
    Public Sub PopulateComboFromCatalog(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        ByVal DropDown As ComboBox,
                                        ByVal IncludeBlankOpt As Boolean,
                                        ByVal DefaultSelTabName As String)

        Dim TableArray As String()
        Dim ArrLim As Integer

        DropDown.Items.Clear()
        DropDown.Text = String.Empty

        ' GetUpperBound is stored in ArrLim, but the For Each below walks the array directly.
        TableArray = Split(appDesktop.NolCatalog(ResourceStrings.fb(480924685), 0), ResourceStrings.fb(480908307))
        ArrLim = TableArray.GetUpperBound(0)

        If IncludeBlankOpt Then DropDown.Items.Add(ResourceStrings.fb(480928996))

        Dim RowCounter As Integer = -1

        For Each nextRow As String In TableArray
            If Not String.IsNullOrWhiteSpace(nextRow) Then
                DropDown.Items.Add(nextRow)

                If nextRow = DefaultSelTabName Then
                    RowCounter = DropDown.Items.Count - 1
                End If

            End If
        Next

        If RowCounter <> -1 Then
            'The chosen option was there, select it
            DropDown.SelectedIndex = RowCounter
        End If

    End Sub

    ''' <summary>
    ''' Validate the table has a spatial filter attached if specified
    ''' </summary>
    Public Function ValidateSpatialFilter(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                          ByVal DropDown As ComboBox,
                                          ByRef SpatialFilter As String) As Boolean
        ' SelectedIndex must be above 0, so index 0 (the blank option when
        ' PopulateComboFromCatalog adds one) and no selection both return True with an empty
        ' filter. An available filter is returned by name. Otherwise a prompt is shown, and only a
        ' response whose upper-cased text contains the checked string returns False. Any other
        ' response returns True with the filter still empty.
        ValidateSpatialFilter = True
        SpatialFilter = String.Empty
        If DropDown.SelectedIndex > 0 Then
            'get the selected item
            Dim selItem As String = DropDown.SelectedItem.ToString()
            If Talbenor.Routing.RoutingExpressions.SpatialFilterAvailable(appDesktop, selItem) Then
                SpatialFilter = selItem
            ElseIf appDesktop.ShowUI(ResourceStrings.fb(480909577), ResourceStrings.fb(480924702)).ToUpper().Contains(ResourceStrings.fb(480930099)) Then
                ValidateSpatialFilter = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first overlay whose integer property is above zero and whose name
    ''' equals selectedName, or -1 when the name is blank or nothing matches. Each overlay is
    ''' checked inside its own Try, so an exception on one overlay skips it rather than ending the
    ''' search.
    ''' </summary>
    Public Function FindOverlayIndexByName(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        ByVal selectedName As String) As Integer

        FindOverlayIndexByName = -1 'Initialise

        If Not String.IsNullOrWhiteSpace(selectedName) Then
            For DatasetIndex As Integer = 0 To (appDesktop.GetInt(4, 0, ResourceStrings.fb(480913010)) - 1)
                Try
                    If appDesktop.GetInt(5, DatasetIndex, ResourceStrings.fb(480914285)) > 0 AndAlso appDesktop.GetStr(5, DatasetIndex, ResourceStrings.fb(480912744)) = selectedName Then
                        FindOverlayIndexByName = DatasetIndex
                        Exit For
                    End If
                Catch
                End Try
            Next
        End If

    End Function

    ''' <summary>
    ''' The overlay schema is copied into a named schema and loaded, and then each column's string
    ''' property is read. These are the same per-column values that GetSchemaFieldValue returns for
    ''' a matched field. A value is kept only if IsNumericText matches it and, unless
    ''' AllowListColumns is set, it does not end with the checked suffix. A negative overlay just
    ''' clears the combo.
    ''' </summary>
    Public Sub PopulateSchemaFieldCombo(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        ByVal Overlay As Integer,
                                        ByVal DropDown As ComboBox,
                                        ByVal AllowListColumns As Boolean,
                                        ByVal ColName As String)

        If Overlay >= 0 Then
            Dim IPNum As Integer
            Dim CurrentCol As String
            Dim SelIndex As Integer = -1

            appDesktop.GetOverlaySchema(Overlay, ResourceStrings.fb(480925107))
            appDesktop.LoadSchema(ResourceStrings.fb(480925107))

            'Get number of columns
            Dim ColCount As Integer = appDesktop.GetInt(11, 0, ResourceStrings.fb(480907938))

            DropDown.Items.Clear()

            Dim AddColumn As Boolean
            For IPNum = 0 To ColCount - 1
                AddColumn = True
                CurrentCol = appDesktop.GetStr(12, IPNum, ResourceStrings.fb(480907955))

                If Not IsNumericText(CurrentCol) Then AddColumn = False
                ' Not binds tighter than And in VB, so this reads as (Not AllowListColumns) And
                ' EndsWith. The suffix test excludes columns only when list columns are not
                ' allowed.
                If Not AllowListColumns And CurrentCol.EndsWith(ResourceStrings.fb(480914591)) Then AddColumn = False

                If AddColumn Then
                    DropDown.Items.Add(CurrentCol)
                    ' Items.Clear above removes any earlier selection, so if ColName is not among
                    ' the kept columns the combo ends with nothing selected.
                    If CurrentCol = ColName Then SelIndex = DropDown.Items.Count - 1
                End If
            Next

            If SelIndex > -1 Then
                DropDown.SelectedIndex = SelIndex
            End If
        Else
            DropDown.Items.Clear()
        End If

    End Sub

    ''' <summary>
    ''' True when the pattern matches anywhere the pattern allows. PopulateSchemaFieldCombo uses
    ''' this to decide which column values to list. A Nothing input throws.
    ''' </summary>
    Public Function IsNumericText(ByVal TextToTest As String) As Boolean
        Return Regex.IsMatch(TextToTest, ResourceStrings.fb(480925085))
    End Function

    ''' <summary>
    ''' Zero is accepted because the test is &gt;= 0. For example, "0" returns True, and "-1"
    ''' returns False with Value left at -1. Blank text returns False without changing Value.
    ''' Double.TryParse uses the current culture, so the decimal separator follows the user's
    ''' locale, and a failed parse sets Value to 0.
    ''' </summary>
    Public Function TryParsePositiveDouble(ByVal TextToParse As String, ByRef Value As Double) As Boolean

        Dim Result As Boolean

        If String.IsNullOrWhiteSpace(TextToParse) Then
            Result = False
        ElseIf Not Double.TryParse(TextToParse, Value) Then
            Result = False
        Else
            Result = Value >= 0
        End If

        Return Result

    End Function

    ''' <summary>
    ''' With great-circle axes, the latitude used comes from the vertical extent of the current
    ''' display, so the same distance converts differently as the view moves north or south. If
    ''' TrySplitExtent fails, both Y bounds are -1 and the midpoint latitude is -1 degree. Math.Abs
    ''' keeps the result positive. With planar axes, the distance is returned unchanged as map
    ''' units.
    ''' </summary>
    Public Function ConvertMetresToMapUnits(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                            ByVal Distance As Double) As Double

        Dim Result As Double
        Dim CurrentDisplayExtent As String
        Dim MidLatRadians As Double
        Dim CosLat As Double
        Dim MinX As Double
        Dim MinY As Double
        Dim MinZ As Double
        Dim MaxX As Double
        Dim MaxY As Double
        Dim MaxZ As Double

        If UseGreatCircle Then
            CurrentDisplayExtent = AppDesktop.GetDisplayExtent()
            TrySplitExtent(AppDesktop, MinX, MinY, MinZ, MaxX, MaxY, MaxZ, CurrentDisplayExtent)
            MidLatRadians = (MinY + MaxY) / 2 * Math.PI / 180
            ' The distance is divided by 111320 and by the cosine of the display's
            ' middle latitude. For example, 1000 at latitude 60 gives 1000 / 111320 / 0.5 ≈
            ' 0.01797.
            Dim DistDeg As Double = 1 / 111320 * Distance
            CosLat = Math.Cos(MidLatRadians)
            Result = Math.Abs(DistDeg / CosLat)
        Else
            Result = Distance
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The match ignores case. Group(...).ToString gives the group's text, which is empty when the
    ''' pattern or the group does not match, so no exception is raised for an unexpected path.
    ''' </summary>
    Public Function GetAssemblyPathPart(ByVal AssemblyPath As String) As String
        Return Regex.Match(AssemblyPath, ResourceStrings.fb(480925168), RegexOptions.IgnoreCase).Groups(ResourceStrings.fb(480925133)).ToString()
    End Function

    ''' <summary>
    ''' The thread culture is switched to invariant for the call so that extent numbers written with
    ''' a dot parse the same in every locale, and it is put back afterwards. Success means
    ''' SplitExtent returned -1, the integer form of True in VB. The bare Catch takes every
    ''' exception, so the culture reset below always runs. On failure all six outputs are set to -1.
    ''' </summary>
    Public Function TrySplitExtent(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                   ByRef X1 As Double,
                                   ByRef Y1 As Double,
                                   ByRef Z1 As Double,
                                   ByRef X2 As Double,
                                   ByRef Y2 As Double,
                                   ByRef Z2 As Double,
                                   ByVal ExtentText As String) As Boolean

        Dim Result As Boolean = False

        'Use the invariant culture for the split
        Dim defaultCultureInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            Result = AppDesktop.SplitExtent(X1, Y1, Z1, X2, Y2, Z2, ExtentText) = -1

        Catch
            X1 = -1
            Y1 = -1
            Z1 = -1
            X2 = -1
            Y2 = -1
            Z2 = -1
            Result = False
        End Try
        System.Threading.Thread.CurrentThread.CurrentCulture = defaultCultureInfo

        Return Result

    End Function

    ''' <summary>
    ''' Works like TrySplitExtent for a single position: invariant culture during SplitPos, success
    ''' only on -1, and X, Y and Z set to -1 when the call throws. Many callers ignore the Boolean
    ''' and use the outputs directly.
    ''' </summary>
    Public Function TrySplitPosition(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                     ByRef X As Double,
                                     ByRef Y As Double,
                                     ByRef Z As Double,
                                     ByVal PositionText As String) As Boolean

        Dim Result As Boolean = False

        Dim defaultCultureInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            Result = AppDesktop.SplitPos(X, Y, Z, PositionText) = -1

        Catch
            X = -1
            Y = -1
            Z = -1
            Result = False
        End Try
        System.Threading.Thread.CurrentThread.CurrentCulture = defaultCultureInfo

        Return Result

    End Function

    ''' <summary>
    ''' Reads one of two desktop float properties depending on UseGreatCircle, so the result follows
    ''' the axes type that InitialiseRoutingPanel recorded.
    ''' </summary>
    Public Function GetOriginEasting(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop) As Double

        Dim Result As Double

        If UseGreatCircle Then
            Result = AppDesktop.GetFlt(0, 0, ResourceStrings.fb(480913142))
        Else
            Result = AppDesktop.GetFlt(0, 0, ResourceStrings.fb(480913100))
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The northing counterpart of GetOriginEasting, picking its property by the same flag.
    ''' </summary>
    Public Function GetOriginNorthing(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop) As Double

        Dim Result As Double

        If UseGreatCircle Then
            Result = AppDesktop.GetFlt(0, 0, ResourceStrings.fb(480913091))
        Else
            Result = AppDesktop.GetFlt(0, 0, ResourceStrings.fb(480913115))
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The three removals run from the innermost call outward, and each pattern sees the output of
    ''' the one before it. Reordering them can change the result when one pattern's match is created
    ''' or split up by another's removal.
    ''' </summary>
    Public Function StripFormattingTokens(ByVal inString As String) As String
        Return Regex.Replace(Regex.Replace(Regex.Replace(inString, ResourceStrings.fb(480925144), String.Empty), ResourceStrings.fb(480924974), String.Empty), ResourceStrings.fb(480924928), String.Empty)
    End Function

    Public Function FindNearestRoutePoint(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                          ByVal OverlayNumber As Integer,
                                          ByVal CoordX As Double,
                                          ByVal CoordY As Double,
                                          ByRef ClosestX As Double,
                                          ByRef ClosestY As Double,
                                          ByRef ShortestDistance As Double) As Boolean

        '***
        'Find the closest point on the geometry to the coordinate location given
        'Create a search radius and scan all the objects in the radius, if none are found
        'rerun the search with a larger radius up to a reasonable distance
        Dim SearchRadius As Double
        ' The search radius starts at 5 metres in map units and is doubled before each scan, so
        ' the first circle is 10 wide in radius. On planar axes the radii run 10, 20, 40 and so
        ' on. The loop ends after the first pass that finds a point, or after the pass whose
        ' radius goes past the converted 1,000,000; on planar axes that is the 18th pass, at
        ' 1,310,720.
        Dim PtCounter As Integer
        Dim FoundPt As Boolean
        Dim ShortDist As Double
        Dim SearchDistance As Double

        FoundPt = False

        '	Start searching quite close to create the circle and start the scan
        SearchRadius = ConvertMetresToMapUnits(AppDesktop, 5)

        Dim DoCount As Integer
        Dim vx As Double
        Dim vy As Double
        Dim ItemCount As Integer
        Dim ClosestItem As String
        Dim ClosestItemX As Double
        Dim ClosestItemY As Double
        Dim MaxRadius As Double = ConvertMetresToMapUnits(AppDesktop, 1000000)

        DoCount = 1
        vx = 0
        vy = 0
        ' Starting value for the best distance. Any measured distance smaller than this replaces
        ' it and marks a point as found.
        ShortDist = 99999999

        Do
            SearchRadius *= 2

            AppDesktop.CreateCircleLocus(ResourceStrings.fb(480924943), CoordX, CoordY, SearchRadius)
            ' The locus is rebuilt under the same name on every pass, so each scan uses only the
            ' current, larger circle.
            AppDesktop.ChangeLocusTestMode(ResourceStrings.fb(480924943), 2, 2)

            ItemCount = AppDesktop.ScanOverlay(ResourceStrings.fb(480905055), OverlayNumber, ResourceStrings.fb(480925050), ResourceStrings.fb(480924943))

            If ItemCount > 0 Then
                '***
                'If there is more than 1 object in the locus then find the one which returns the closest point
                For PtCounter = 0 To ItemCount - 1
                    ' Opening each scanned item makes it current, so GetClosestPt measures against
                    ' that item's geometry.
                    AppDesktop.OpenList(ResourceStrings.fb(480905055), PtCounter)

                    ' Each item has its own Try, so one item that cannot return a closest point is
                    ' skipped without losing the candidates already compared.
                    Try
                        ClosestItem = AppDesktop.GetClosestPt(CoordX, CoordY, SearchRadius)

                        If Not String.IsNullOrWhiteSpace(ClosestItem) Then
                            ClosestItemX = 0
                            ClosestItemY = 0
                            Dim ClosestZ As Double = 0
                            SearchDistance = 0

                            AppDesktop.SplitPos(ClosestItemX, ClosestItemY, ClosestZ, ClosestItem)

                            'MeasureDistanceBetween uses the great circle method when set
                            SearchDistance = MeasureDistanceBetween(AppDesktop, CoordX, CoordY, ClosestItemX, ClosestItemY)

                            '***
                            'If we have a distance shorter than the one so far then keep it
                            If SearchDistance < ShortDist Then
                                ShortDist = SearchDistance
                                vx = ClosestItemX
                                vy = ClosestItemY
                                FoundPt = True
                            End If
                        End If
                    Catch
                    End Try
                Next

                ' The scan list is emptied after each pass that found items, so the next pass's
                ' ScanOverlay starts from an empty list.
                AppDesktop.EmptyList(ResourceStrings.fb(480905055))

            End If

            DoCount += 1

        Loop While Not (SearchRadius > MaxRadius Or FoundPt)

        '***
        'If we have found a point then return this to be processed
        If FoundPt Then
            ClosestX = vx
            ClosestY = vy
            ShortestDistance = ShortDist
            FindNearestRoutePoint = True
        End If

    End Function

    ''' <summary>
    ''' With great-circle axes, both points are measured at height 0. If that call throws, the
    ''' straight-line formula is used instead. The plain formula gives 5 for (0,0) to (3,4).
    ''' </summary>
    Public Function MeasureDistanceBetween(appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                           stX As Double,
                                           stY As Double,
                                           endX As Double,
                                           endY As Double) As Double

        Dim Result As Double

        If UseGreatCircle Then
            'Calculate distance across the earth, otherwise use a normal linear shortest distance
            Try
                Result = appDesktop.MeasureGreatCircle(stX, stY, 0, endX, endY, 0, ResourceStrings.fb(480925000))

            Catch
                Dim dx As Double = stX - endX
                Dim dy As Double = stY - endY
                Result = Math.Sqrt(dx * dx + dy * dy)

            End Try
        Else
            Dim dx As Double = stX - endX
            Dim dy As Double = stY - endY
            Result = Math.Sqrt(dx * dx + dy * dy)

        End If

        Return Result

    End Function

    ''' <summary>
    ''' Exceptions from EmptyList are caught and ignored, so callers can clear a list that may not
    ''' exist yet.
    ''' </summary>
    Public Sub ClearListSafely(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal ListName As String)
        Try
            appDesktop.EmptyList(ListName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions from Delete are caught and ignored, so the caller carries on even when the item
    ''' is missing.
    ''' </summary>
    Public Sub DeleteSafely(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal ItemName As String)
        Try
            appDesktop.Delete(ItemName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when GetListSize throws, so a list that cannot be read looks the same as an empty
    ''' one.
    ''' </summary>
    Public Function GetListSizeSafely(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal ListName As String) As Integer

        Dim Result As Integer

        Try
            Result = appDesktop.GetListSize(ListName)
        Catch
            Result = 0
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' The flag is written only when the checked string property has the expected value. CInt(Flag)
    ''' gives -1 for True and 0 for False. Any exception is caught and ignored, leaving the setting
    ''' unchanged.
    ''' </summary>
    Public Sub SetDisplayFlag(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal Flag As Boolean)
        Try
            If appDesktop.GetStr(4, 0, ResourceStrings.fb(480905396)) = ResourceStrings.fb(480925023) Then
                appDesktop.SetInt(4, 0, ResourceStrings.fb(480925363), CInt(Flag))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Negative values pass when RejectNegative is False. For example, "-2" returns True with Value
    ''' -2 in that case and False when RejectNegative is True. An empty string or Nothing fails
    ''' TryParse and returns False.
    ''' </summary>
    Public Function TryParseNonNegativeDouble(ByVal TextToParse As String, ByVal RejectNegative As Boolean, ByRef Value As Double) As Boolean

        Dim Result As Boolean

        If Not Double.TryParse(TextToParse, Value) Then
            Result = False
        ElseIf RejectNegative And Value < 0 Then
            Result = False
        Else
            Result = True
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The Integer counterpart of TryParseNonNegativeDouble, with the same RejectNegative rule.
    ''' Text holding a decimal or a value outside the Integer range fails Integer.TryParse.
    ''' </summary>
    Public Function TryParseNonNegativeInt(ByVal TextToParse As String, ByVal RejectNegative As Boolean, ByRef Value As Integer) As Boolean

        Dim Result As Boolean

        If Not Integer.TryParse(TextToParse, Value) Then
            Result = False
        ElseIf RejectNegative And Value < 0 Then
            Result = False
        Else
            Result = True
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The engine type is upper-cased before the Select Case. For the first engine, the format
    ''' fills in the flag text and number, an optional extra part follows, and the closing brace is
    ''' appended last so the extra text lands inside it. The other two engines use only the flag
    ''' text. Any other engine type throws, and a Nothing engine type fails on ToUpper.
    ''' </summary>
    Public Function BuildSegmentLabel(ByVal EngineType As String, ByVal UseFlag As Boolean, ByVal Number As Integer, ByVal Extra As String) As String

        Dim strOut As New System.Text.StringBuilder
        Dim FlagText As String = ResourceStrings.fb(480932246)

        If Not UseFlag Then
            FlagText = ResourceStrings.fb(480932253)
        End If

        Select Case EngineType.ToUpper()
            Case ResourceStrings.fb(480911839)
                strOut.AppendFormat(ResourceStrings.fb(480925315), FlagText, Number)
                If Not String.IsNullOrWhiteSpace(Extra) Then
                    strOut.AppendFormat(ResourceStrings.fb(480932481), Extra)
                End If
                strOut.Append("}"c)

            Case ResourceStrings.fb(480911889), ResourceStrings.fb(480911940)
                strOut.AppendFormat(ResourceStrings.fb(480925224), FlagText)

            Case Else
                Throw New Exception(String.Format(ResourceStrings.fb(480925193), EngineType))

        End Select

        Return strOut.ToString()

    End Function

    ''' <summary>
    ''' For the first engine, a blank profile falls back to a default text. The route, profile,
    ''' start, end, flag text and count are formatted together, one of two fragments is chosen by
    ''' the upper-cased OutputType, and the optional extra part goes before the closing brace. The
    ''' other two engines ignore every argument except OutputType, which picks one of two fixed
    ''' strings. Unknown engines throw.
    ''' </summary>
    Public Function BuildInstructionText(ByVal EngineType As String,
                                         ByVal ProfileName As String,
                                         ByVal RouteText As String,
                                         ByVal UseFlag As Boolean,
                                         ByVal Count As Integer,
                                         ByVal Extra As String,
                                         ByVal StartValue As String,
                                         ByVal EndValue As String,
                                         ByVal OutputType As String) As String

        Dim strOut As New System.Text.StringBuilder

        Select Case EngineType.ToUpper()
            Case ResourceStrings.fb(480911839)
                Dim ProfileText As String = ProfileName
                If String.IsNullOrWhiteSpace(ProfileText) Then
                    ProfileText = ResourceStrings.fb(480932225)
                End If

                Dim FlagText As String = ResourceStrings.fb(480932246)
                If Not UseFlag Then
                    FlagText = ResourceStrings.fb(480932253)
                End If

                strOut.AppendFormat(ResourceStrings.fb(480932329), RouteText, ProfileText, StartValue, EndValue, FlagText, Count)

                If OutputType.ToUpper() = ResourceStrings.fb(480925300) Then
                    strOut.Append(ResourceStrings.fb(480932175))
                Else
                    strOut.Append(ResourceStrings.fb(480932522))
                End If

                If Not String.IsNullOrWhiteSpace(Extra) Then
                    strOut.AppendFormat(ResourceStrings.fb(480932481), Extra)
                End If
                strOut.Append("}"c)

            Case ResourceStrings.fb(480911889), ResourceStrings.fb(480911940)
                If OutputType.ToUpper() = ResourceStrings.fb(480925300) Then
                    strOut.Append(ResourceStrings.fb(480932577))
                Else
                    strOut.Append(ResourceStrings.fb(480932605))
                End If

            Case Else
                Throw New Exception(String.Format(ResourceStrings.fb(480932569), EngineType))

        End Select

        Return strOut.ToString()

    End Function

    ''' <summary>
    ''' The first branch covers items matched by type, a routing coordinate name or one of two name
    ''' prefixes. It writes time and distance, with the distance formatted through
    ''' FormatDistanceByMode. The second branch formats a length in units chosen by a profile
    ''' setting, not by DistanceUnitMode. All other items get a plain number format. Because VB Or
    ''' evaluates every operand, IsRoutingCoordinate and both StartsWith calls run even when the
    ''' type already matched, so a Nothing ItemName throws.
    ''' </summary>
    Public Function FormatMeasurement(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                      ByVal ItemName As String,
                                      ByVal ItemType As String,
                                      ByVal Amount As Double,
                                      ByVal DistanceValue As Double) As String

        Dim RetVal As String

        If ItemType = ResourceStrings.fb(480906394) Or IsRoutingCoordinate(ItemName) Or ItemName.StartsWith(ResourceStrings.fb(480925249)) Or ItemName.StartsWith(ResourceStrings.fb(480925264)) Then
            If TimeFormatMode = 0 Then
                RetVal = String.Format(ResourceStrings.fb(480925607), ResourceStrings.fb(480915860), Amount, FormatDistanceByMode(DistanceValue))
            Else
                RetVal = String.Format(ResourceStrings.fb(480925568), ResourceStrings.fb(480915860), FormatDuration(Amount), FormatDistanceByMode(DistanceValue))
            End If
        ElseIf ItemType = ResourceStrings.fb(480906491) Or ItemName = ResourceStrings.fb(480906318) Then
            If appDesktop.GetProfileStr(ResourceStrings.fb(480906682), ResourceStrings.fb(480906654)) = ResourceStrings.fb(480925584) Then
                RetVal = FormatImperialDistance(Amount)
            Else
                RetVal = FormatMetricDistance(Amount)
            End If
        Else
            RetVal = Format(Amount, ResourceStrings.fb(480925593))
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' A blank response returns False and leaves both outputs unchanged. The first engine's time
    ''' and distance come from named regex groups, and both must be non-blank. Double.Parse then
    ''' throws on text the current culture cannot parse. The second engine's duration is divided by
    ''' 60, so 600 gives 10 minutes, and its distance is used as metres. The third engine's length
    ''' is multiplied by 1000, so 2.5 gives 2500. An empty Routes list raises an exception rather
    ''' than returning False.
    ''' </summary>
    Public Function TryReadRouteSummary(ByVal EngineType As String,
                                        ByVal ResponseText As String,
                                        ByRef DurationMinutes As Double,
                                        ByRef DistanceMetres As Double) As Boolean

        Dim Result As Boolean

        If String.IsNullOrWhiteSpace(ResponseText) Then
            Result = False
        Else
            Select Case EngineType.ToUpper()
                Case ResourceStrings.fb(480911839)
                    Dim TimeText As String = Regex.Match(ResponseText, ResourceStrings.fb(480925669), RegexOptions.IgnoreCase).Groups(ResourceStrings.fb(480931675)).Value
                    Dim DistText As String = Regex.Match(ResponseText, ResourceStrings.fb(480925637), RegexOptions.IgnoreCase).Groups(ResourceStrings.fb(480931977)).Value

                    If String.IsNullOrWhiteSpace(TimeText) Or String.IsNullOrWhiteSpace(DistText) Then
                        Result = False
                    Else
                        DurationMinutes = Double.Parse(TimeText)
                        DistanceMetres = Double.Parse(DistText)
                        Result = True
                    End If

                Case ResourceStrings.fb(480911889)
                    Dim RouteResult As RouteResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of RouteResponse)(ResponseText)
                    DurationMinutes = RouteResult.Routes(0).Duration / 60
                    DistanceMetres = RouteResult.Routes(0).Distance
                    Result = True

                Case ResourceStrings.fb(480911940)
                    Dim TripResult As TripResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of TripResponse)(ResponseText)
                    DurationMinutes = TripResult.trip.summary.time / 60
                    DistanceMetres = TripResult.trip.summary.length * 1000
                    Result = True

                Case Else
                    Throw New Exception(String.Format(ResourceStrings.fb(480925485), EngineType))

            End Select
        End If

        Return Result

    End Function

    ''' <summary>
    ''' The request text starts from a fixed prefix and adds the prompt, or a default prompt when
    ''' Prompt is blank. The default name is included only when FindOverlayIndexByName finds it, and
    ''' Mode only when it is 1, 2 or 3. The closing brace comes last. The UI response is read as
    ''' JSON. Any exception makes the function return False, and PickedIndex may already have been
    ''' set when GetStr fails.
    ''' </summary>
    Public Function TryGetPickedOverlay(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        ByVal Prompt As String,
                                        ByVal DefaultName As String,
                                        ByVal Mode As Integer,
                                        ByRef PickedIndex As Integer,
                                        ByRef PickedName As String) As Boolean

        Dim Result As Boolean = False

        Try
            Dim PromptText As String = ResourceStrings.fb(480925461)
            Dim Request As New System.Text.StringBuilder(ResourceStrings.fb(480925550))

            If Not String.IsNullOrWhiteSpace(Prompt) Then
                PromptText = Prompt
            End If

            Request.AppendFormat(ResourceStrings.fb(480925558), PromptText)

            If FindOverlayIndexByName(appDesktop, DefaultName) <> -1 Then
                Request.AppendFormat(ResourceStrings.fb(480925515), DefaultName)
            End If

            If Mode > 0 And Mode <= 3 Then
                Request.AppendFormat(ResourceStrings.fb(480925532), Mode)
            End If

            Request.Append("}"c)

            Dim Response As PickResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PickResponse)(appDesktop.ShowUI(ResourceStrings.fb(480912666), Request.ToString()))
            PickedIndex = Convert.ToInt32(Response.PickedOverlay)
            PickedName = appDesktop.GetStr(5, PickedIndex, ResourceStrings.fb(480912744))
            Result = True
        Catch
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Comparing squared values avoids a square root, and the boundary counts as inside. For
    ''' example, point (0,0), object (3,4) and radius 5 give 9 + 16 = 25 &lt;= 25, which returns
    ''' True.
    ''' </summary>
    Public Function IsWithinRadius(ByVal SearchPtX As Double,
                                   ByVal SearchPtY As Double,
                                   ByVal ObjX As Double,
                                   ByVal ObjY As Double,
                                   ByVal SearchRadius As Double) As Boolean
        '***
        'Code to quickly determine whether an object falls inside a circle
        'where point (searchpt) is the centre and searchradius is the radius

        '((searchpt.x-x)*(searchpt.x-x))+((searchpt.y-y)*(searchpt.y-y)) <= searchradius*searchradius
        Dim DiffX As Double
        Dim DiffY As Double

        DiffX = Math.Abs(SearchPtX - ObjX)
        DiffY = Math.Abs(SearchPtY - ObjY)

        Dim SqRad As Double

        SqRad = SearchRadius * SearchRadius

        Return (((DiffX * DiffX) + (DiffY * DiffY)) <= SqRad)

    End Function

    ''' <summary>
    ''' Reads the first and last vertices of the open item's geometry. The Z values are read into
    ''' one local and discarded. With a single-point geometry, both outputs hold the same vertex.
    ''' </summary>
    Public Sub GetFirstAndLastPoints(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                     ByRef FirstX As Double,
                                     ByRef FirstY As Double,
                                     ByRef LastX As Double,
                                     ByRef LastY As Double)

        Dim PtZ As Double
        Dim NumPts As Integer = appDesktop.GetGeomNumPt(0)

        TrySplitPosition(appDesktop, FirstX, FirstY, PtZ, appDesktop.GetGeomPt(0, 0))
        TrySplitPosition(appDesktop, LastX, LastY, PtZ, appDesktop.GetGeomPt(0, NumPts - 1))

    End Sub

    ''' <summary>
    ''' The route is added to a list first and reopened from it at the end, after the labels have
    ''' been created, so the route is open again before the list is emptied. The start bearing uses
    ''' vertices 0 and 1 and the end bearing uses the last two, so the geometry needs at least two
    ''' points. Blank texts create no label.
    ''' </summary>
    Public Sub DrawRouteMarkers(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                ByVal StartText As String,
                                ByVal EndText As String)

        appDesktop.AddToList(ResourceStrings.fb(480925872))

        Dim NumPts As Integer = appDesktop.GetGeomNumPt(0)
        Dim StartX As Double
        Dim StartY As Double
        Dim EndX As Double
        Dim EndY As Double
        Dim NextX As Double
        Dim NextY As Double
        Dim StartBearing As Double
        Dim EndBearing As Double
        Dim PtZ As Double

        TrySplitPosition(appDesktop, StartX, StartY, PtZ, appDesktop.GetGeomPt(0, 0))
        TrySplitPosition(appDesktop, NextX, NextY, PtZ, appDesktop.GetGeomPt(0, 1))
        StartBearing = CalculateBearing(StartX, StartY, NextX, NextY)

        TrySplitPosition(appDesktop, NextX, NextY, PtZ, appDesktop.GetGeomPt(0, NumPts - 2))
        TrySplitPosition(appDesktop, EndX, EndY, PtZ, appDesktop.GetGeomPt(0, NumPts - 1))
        EndBearing = CalculateBearing(NextX, NextY, EndX, EndY)

        If Not String.IsNullOrWhiteSpace(StartText) Then
            CreateRouteLabel(appDesktop, StartX, StartY, StartBearing, StartText)
        End If

        If Not String.IsNullOrWhiteSpace(EndText) Then
            CreateRouteLabel(appDesktop, EndX, EndY, EndBearing, EndText)
        End If

        appDesktop.OpenList(ResourceStrings.fb(480925872), 0)
        appDesktop.EmptyList(ResourceStrings.fb(480925872))

    End Sub

    ''' <summary>
    ''' Before the text is created, a float and an index are read from desktop properties, and the
    ''' overlay at that index gets -1 and that float. The SetStr and SetInt calls on item 0 that
    ''' follow CreateText style the new text. The angle then picks two alignment values. For
    ''' example, 45 gives 2 and 0, 200 gives 0 and 8, and 300 gives 2 and 8. The first value is 2
    ''' for angles above 270 or up to 90, and the second is 8 for angles above 180.
    ''' </summary>
    Public Sub CreateRouteLabel(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                ByVal X As Double,
                                ByVal Y As Double,
                                ByVal Angle As Double,
                                ByVal LabelText As String)

        Dim CurrentValue As Double = appDesktop.GetFlt(4, 0, ResourceStrings.fb(480933256))
        Dim CurrentIndex As Integer = appDesktop.GetInt(4, 0, ResourceStrings.fb(480912979))

        appDesktop.SetInt(5, CurrentIndex, ResourceStrings.fb(480925828), -1)
        appDesktop.SetFlt(5, CurrentIndex, ResourceStrings.fb(480925855), CurrentValue)

        appDesktop.CreateText(X, Y, 0, LabelText)
        appDesktop.SetStr(0, 0, ResourceStrings.fb(480913217), ResourceStrings.fb(480925929))
        appDesktop.SetStr(0, 0, ResourceStrings.fb(480925895), ResourceStrings.fb(480925904))
        appDesktop.SetInt(0, 0, ResourceStrings.fb(480925916), -1)
        appDesktop.SetInt(0, 0, ResourceStrings.fb(480925746), LabelOffset)
        appDesktop.SetInt(0, 0, ResourceStrings.fb(480925703), 0)
        appDesktop.SetInt(0, 0, ResourceStrings.fb(480925716), -1)
        appDesktop.SetStr(0, 0, ResourceStrings.fb(480916170), ResourceStrings.fb(480925800))
        appDesktop.SetInt(0, 0, ResourceStrings.fb(480915822), 1)

        If Angle > 270 Then
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480925775), 2)
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480926115), 8)
        ElseIf Angle > 180 Then
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480925775), 0)
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480926115), 8)
        ElseIf Angle > 90 Then
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480925775), 0)
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480926115), 0)
        Else
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480925775), 2)
            appDesktop.SetInt(0, 0, ResourceStrings.fb(480926115), 0)
        End If

        appDesktop.UpdateItem()

    End Sub

    ''' <summary>
    ''' Returns degrees measured anticlockwise from the positive X axis, in the range 0 to below
    ''' 360. From (0,0): (1,1) gives 45, (-1,1) gives -45 + 180 = 135, (-1,-1) gives 45 + 180 = 225,
    ''' and (1,-1) gives -45 + 360 = 315. Identical points fall into the first branch with Y2 not
    ''' greater, so they return 270. Vertical and horizontal lines are handled first to avoid
    ''' dividing by zero.
    ''' </summary>
    Public Function CalculateBearing(ByVal X1 As Double,
                                     ByVal Y1 As Double,
                                     ByVal X2 As Double,
                                     ByVal Y2 As Double) As Double

        Dim Bearing As Double = 0

        If X2 = X1 Then
            If Y2 > Y1 Then
                Bearing = 90
            Else
                Bearing = 270
            End If
        ElseIf Y2 = Y1 Then
            If X2 > X1 Then
                Bearing = 0
            Else
                Bearing = 180
            End If
        ElseIf Y2 > Y1 Then
            If X2 > X1 Then
                Bearing = Math.Atan((Y2 - Y1) / (X2 - X1)) * 180 / Math.PI
            Else
                Bearing = (Math.Atan((Y2 - Y1) / (X2 - X1)) + Math.PI) * 180 / Math.PI
            End If
        ElseIf Y2 < Y1 Then
            If X2 > X1 Then
                Bearing = (Math.Atan((Y2 - Y1) / (X2 - X1)) + 2 * Math.PI) * 180 / Math.PI
            Else
                Bearing = (Math.Atan((Y2 - Y1) / (X2 - X1)) + Math.PI) * 180 / Math.PI
            End If
        End If

        Return Bearing

    End Function

    ''' <summary>
    ''' A negative overlay clears and disables the combo. Otherwise every column's name property is
    ''' listed with no filtering, the list is sorted, and FindStringExact, which ignores case,
    ''' chooses the selection. It returns -1, meaning no selection, when FieldName is absent. CShort
    ''' throws OverflowException for overlay numbers above 32767.
    ''' </summary>
    Public Sub SelectSchemaField(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                 ByVal DropDown As ComboBox,
                                 ByVal Overlay As Integer,
                                 ByVal FieldName As String)

        DropDown.Items.Clear()

        If Overlay < 0 Then
            DropDown.Enabled = False
            Return
        End If

        appDesktop.GetOverlaySchema(CShort(Overlay), ResourceStrings.fb(480907584))
        appDesktop.LoadSchema(ResourceStrings.fb(480907584))

        For IPNum As Integer = 0 To appDesktop.GetInt(11, 0, ResourceStrings.fb(480907938)) - 1
            Dim CurrentCol As String = appDesktop.GetStr(12, IPNum, ResourceStrings.fb(480907907))
            DropDown.Items.Add(CurrentCol)
        Next

        DropDown.Enabled = True
        DropDown.Sorted = True
        DropDown.SelectedIndex = DropDown.FindStringExact(FieldName)

    End Sub

    ''' <summary>
    ''' Finds the first column whose name property equals FieldName and returns that column's other
    ''' string property, the same value PopulateSchemaFieldCombo lists. A negative overlay or a name
    ''' that is not found returns an empty string.
    ''' </summary>
    Public Function GetSchemaFieldValue(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        ByVal Overlay As Integer,
                                        ByVal FieldName As String) As String

        Dim Result As String = String.Empty

        If Overlay >= 0 Then
            appDesktop.GetOverlaySchema(Overlay, ResourceStrings.fb(480907584))
            appDesktop.LoadSchema(ResourceStrings.fb(480907584))

            For IPNum As Integer = 0 To appDesktop.GetInt(11, 0, ResourceStrings.fb(480907938)) - 1
                If appDesktop.GetStr(12, IPNum, ResourceStrings.fb(480907907)) = FieldName Then
                    Result = appDesktop.GetStr(12, IPNum, ResourceStrings.fb(480907955))
                    Exit For
                End If
            Next
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Besides Enabled and ReadOnly, the cell and header colours are switched so the grid looks
    ''' disabled. EnableHeadersVisualStyles must be False for WinForms to apply the custom header
    ''' colours. Setting CurrentCell to Nothing removes the current-cell highlight while the grid is
    ''' disabled.
    ''' </summary>
    Public Sub SetGridEnabled(ByVal Grid As DataGridView, ByVal Enabled As Boolean)

        Grid.Enabled = Enabled

        If Enabled Then
            Grid.DefaultCellStyle.BackColor = SystemColors.Window
            Grid.DefaultCellStyle.ForeColor = SystemColors.ControlText
            Grid.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Window
            Grid.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.ControlText
            Grid.ReadOnly = False
            Grid.EnableHeadersVisualStyles = True
        Else
            Grid.DefaultCellStyle.BackColor = SystemColors.Control
            Grid.DefaultCellStyle.ForeColor = SystemColors.GrayText
            Grid.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
            Grid.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
            Grid.CurrentCell = Nothing
            Grid.ReadOnly = True
            Grid.EnableHeadersVisualStyles = False
        End If

    End Sub

    ''' <summary>
    ''' Function to create XML from each route direction
    ''' </summary>
    ''' <param name="AppDesktop">Passed app desktop object</param>
    ''' <param name="UseKm">Passed boolean flag set when metric/imperial measurement needed</param>
    ''' <returns>A string containing XML text to load into an XMLDocument to parse and extract text directions from</returns>
    Public Function BuildRouteXml(ByVal AppDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                  UseKm As Boolean) As String

        ' The directions are written under one root element, and the writer is flushed before the
        ' StringWriter is read so that no buffered output is lost. No XML declaration is written,
        ' and LoadXml in ParseRouteDirections accepts the fragment as it is.
        Dim TextOutput As New StringWriter
        Dim writer As New XmlTextWriter(TextOutput)

        writer.WriteStartElement(ResourceStrings.fb(480926135))
        CalcMakeDirectionsXMLEx(AppDesktop, writer, UseKm)

        writer.WriteEndElement()

        writer.Flush()
        writer.Close()
        Return TextOutput.ToString()

    End Function

    ''' <summary>
    ''' Get a route and its associated directions
    ''' </summary>
    ''' <param name="appDesktop">Passed app desktop object</param>
    ''' <param name="lstDirections">An empty array list to hold parsed text directions</param>
    ''' <param name="TextDirections">A string used to hold text output of result - allowed because string is passed ByRef</param>
    ''' <param name="KMOption">A boolean flag to indicate whether metric or imperial is required</param>
    Public Sub ParseRouteDirections(appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                    lstDirections As ArrayList,
                                    ByRef TextDirections As String,
                                    KMOption As Boolean)

        ' The check below evaluates an expression built around a stored attribute name. A result
        ' of -1 sends that attribute's JSON text to JsonBlobMakeDirectionsList and skips the XML
        ' build. Any other result, or an exception, leaves the flags at their defaults, so the
        ' directions are built from the route geometry instead. Only one of the two paths runs for
        ' a route.
        Dim xNode As XmlNode
        Dim PosX As String
        Dim PosY As String
        Dim RouteStrOutput As String
        Dim xmlNodeName As String
        Dim StepCounter As Integer

        Dim JsonOK As Boolean = True
        Dim XMLOK As Boolean = False
        Dim XMLResultStr As String = ResourceStrings.fb(480926083)

        'Check to see if the XML hasn't been created by the object table, in which case do it here
        Try
            If CInt(appDesktop.Evaluate(0, 0, String.Format(ResourceStrings.fb(480905009), XMLResultStr))) = -1 Then
                XMLOK = True
                JsonOK = False
            End If
        Catch
        End Try

        If XMLOK Then
            JsonBlobMakeDirectionsList(appDesktop.GetStr(0, 0, XMLResultStr), lstDirections, TextDirections, KMOption)
        End If

        If JsonOK Then
            Dim XMLDirections As New XmlDocument()
            XMLDirections.LoadXml(BuildRouteXml(appDesktop, KMOption))

            'Now loop through summary and turn by turn directions
            Dim xNodeList As XmlNodeList = XMLDirections.SelectNodes(ResourceStrings.fb(480926108))

            PosX = String.Empty
            PosY = String.Empty
            RouteStrOutput = String.Empty
            StepCounter = 0

            ' Loop through values stored within the XML
            For Each xNode In xNodeList
                xmlNodeName = xNode.Name

                Select Case xmlNodeName

                    Case ResourceStrings.fb(480926207)
                        PosX = xNode.InnerText

                    Case ResourceStrings.fb(480926165)
                        PosY = xNode.InnerText

                    Case ResourceStrings.fb(480926003)
                        RouteStrOutput = xNode.InnerText

                    Case ResourceStrings.fb(480931977)
                        TextDirections = xNode.InnerText

                End Select

                If RouteStrOutput <> String.Empty And PosX <> String.Empty And PosY <> String.Empty Then
                    StepCounter += 1
                    Dim NewPoint As New DirectionPoint
                    NewPoint.Index = StepCounter
                    ' CDbl parses with the current culture, the same culture that CStr used in
                    ' WriteStepPosition, so positions survive the round trip inside one session.
                    NewPoint.Latitude = CDbl(PosX)
                    NewPoint.Longitude = CDbl(PosY)
                    NewPoint.Label = RouteStrOutput
                    lstDirections.Add(NewPoint)
                    RouteStrOutput = String.Empty
                    PosX = String.Empty
                    PosY = String.Empty
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' If the JSON cannot be deserialized, a message box shows the error, and the list and
    ''' TextDirections are left as they were. When deserialization succeeds, GetDirections on the
    ''' route object fills both outputs.
    ''' </summary>
    Private Sub JsonBlobMakeDirectionsList(ByVal DirectionsPolyline As String,
                                           lstDirections As ArrayList,
                                           ByRef TextDirections As String,
                                           KMOption As Boolean)

        'The directions are expected as json data
        Dim DirectionsRoute As Talbenor.Routing.OsrmRoute9 = Nothing
        Try
            DirectionsRoute = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Talbenor.Routing.OsrmRoute9)(DirectionsPolyline)

        Catch ex As Exception

            MessageBox.Show(String.Format(ResourceStrings.fb(480925953), ResourceStrings.fb(480916221), ex.Message),
                    Application.ProductName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)

        End Try

        If Not IsNothing(DirectionsRoute) Then
            DirectionsRoute.GetDirections(lstDirections, TextDirections, KMOption)
        End If

    End Sub

    ''' <summary>
    ''' Read through a route and extract each step where the location or segment type changes
    ''' </summary>
    ''' <param name="appDesktop">Passed app desktop object</param>
    ''' <param name="writer">XML Writer object used for writing XML data</param>
    ''' <param name="KMOption">A boolean flag to indicate whether metric or imperial is required</param>
    Private Sub CalcMakeDirectionsXMLEx(appDesktop As Talbenor.SIS.GisLink.Library.Desktop,
                                        writer As XmlTextWriter,
                                        KMOption As Boolean)

        ' The route is copied into a work list, and each vertex after the first is tested with a
        ' circle locus of SnapDist. When the scan finds exactly one item, the segment after the
        ' vertex is identified by snapping to its midpoint, and its location and tag are read. A
        ' change in either closes a RouteSegment holding the cumulative length to that vertex, its
        ' start position and its bearings. The last segment always takes the route's total length.
        ' The first segment's TurnAngle stays -1, which makes WriteDirSegment describe a compass
        ' direction.
        Dim PointIndex As Long
        Dim CurX As Double
        Dim CurY As Double
        Dim CurLocation As String
        Dim CurTag As String
        Dim SnapDist As Double
        Dim NextX As Double
        Dim NextY As Double
        Dim MidX As Double
        Dim MidY As Double
        Dim NumPts As Long
        Dim PrevBearing As Double = -1
        Dim JBreaks As New ArrayList

        SnapDist = 0.1
        ' The 0.1 tolerance is in map units. With great-circle axes, 1.5 is passed through
        ' ConvertMetresToMapUnits instead.
        If UseGreatCircle Then SnapDist = ConvertMetresToMapUnits(appDesktop, 1.5) 'Use 1.5 metres as the tolerance

        Dim StartX As Double
        Dim StartY As Double
        Dim RouteType As String = ResourceStrings.fb(480926063)

        ' If the profile cannot be read, RouteType keeps its default, which is one of the two
        ' types that clear the attribute names.
        Try
            RouteType = appDesktop.GetProfileStr(ResourceStrings.fb(480926073), ResourceStrings.fb(480926063))
        Catch
        End Try

        ' Clearing the primary name makes the next GetSegmentLocationName call probe for attribute
        ' names again. The secondary name is also cleared here, but the tertiary name is not.
        If RouteType = ResourceStrings.fb(480926063) Or RouteType = ResourceStrings.fb(480926378) Then
            PrimaryAttributeName = String.Empty
            SecondaryAttributeName = String.Empty
        Else
            PrimaryAttributeName = appDesktop.GetProfileStr(ResourceStrings.fb(480926384), String.Empty)
            SecondaryAttributeName = appDesktop.GetProfileStr(ResourceStrings.fb(480926367), String.Empty)
        End If

        ' The first filter is passed to each Snap2D call and the second to each junction Scan, so
        ' they must exist before the loop.
        appDesktop.CreateClassTreeFilter(ResourceStrings.fb(480926408), ResourceStrings.fb(480925050))
        appDesktop.CreateClassTreeFilter(ResourceStrings.fb(480926424), ResourceStrings.fb(480926248))

        'Always need to clear the work list
        ClearListSafely(appDesktop, ResourceStrings.fb(480926270))

        'Add a copy of the route to process
        appDesktop.AddToList(ResourceStrings.fb(480926270))
        appDesktop.GetGeomNumPt(0)
        appDesktop.OpenList(ResourceStrings.fb(480926270), 0)

        Dim NextBearing As Double
        Dim CurBearing As Double
        Dim NewLocation As String
        Dim NewTag As String
        Dim PtX As Double
        Dim PtY As Double
        Dim LengthUpto As Double
        ' Read while the route is still the open item. It becomes the cumulative length of the
        ' final segment.
        Dim TotalLength As Double = appDesktop.GetFlt(0, 0, ResourceStrings.fb(480906318))
        Dim BackBearing As Double
        Dim PtZ As Double

        ' The first two vertices give the starting midpoint, used to identify the first segment,
        ' and the opening bearing.
        TrySplitPosition(appDesktop, CurX, CurY, PtZ, appDesktop.GetGeomPt(0, 0))
        TrySplitPosition(appDesktop, NextX, NextY, PtZ, appDesktop.GetGeomPt(0, 1))

        StartX = CurX
        StartY = CurY
        MidX = (CurX + NextX) / 2
        MidY = (CurY + NextY) / 2

        ' Snap2D errors are caught and ignored. The location and tag are then read from whatever
        ' item is current, which may still be the route.
        Try
            appDesktop.Snap2D(MidX, MidY, SnapDist, 0, ResourceStrings.fb(480926222), ResourceStrings.fb(480926408), String.Empty)
        Catch
        End Try

        'Get start compass bearing
        CurBearing = CalculateBearing(CurX, CurY, NextX, NextY)
        CurLocation = GetSegmentLocationName(appDesktop)
        CurTag = GetSegmentTag(appDesktop)

        ' The snap changes the current item, so the route is reopened before its point count and
        ' vertices are read.
        appDesktop.OpenList(ResourceStrings.fb(480926270), 0)
        NumPts = appDesktop.GetGeomNumPt(0)

        Dim PrevX As Double
        Dim PrevY As Double
        Dim LastSegment As RouteSegment

        For PointIndex = 1 To NumPts - 1
            TrySplitPosition(appDesktop, PtX, PtY, PtZ, appDesktop.GetGeomPt(0, CInt(PointIndex)))
            appDesktop.CreateCircleLocus(ResourceStrings.fb(480926230), PtX, PtY, SnapDist)

            ' Only vertices where the scan returns exactly one item are treated as possible
            ' breaks. Vertices with zero or several hits are skipped without reading attributes.
            If appDesktop.Scan(ResourceStrings.fb(480926310), ResourceStrings.fb(480926321), ResourceStrings.fb(480926424), ResourceStrings.fb(480926230)) = 1 Then
                appDesktop.OpenList(ResourceStrings.fb(480926270), 0)

                TrySplitPosition(appDesktop, PrevX, PrevY, PtZ, appDesktop.GetGeomPt(0, CInt(PointIndex - 1)))
                TrySplitPosition(appDesktop, CurX, CurY, PtZ, appDesktop.GetGeomPt(0, CInt(PointIndex)))

                BackBearing = CalculateBearing(CurX, CurY, PrevX, PrevY)
                ' The length along the route up to this vertex, not the length of the segment, so
                ' the values in JBreaks grow from break to break.
                LengthUpto = appDesktop.GetGeomLengthUpto(0, -1, CurX, CurY, PtZ)

                ' At the last vertex there is no following segment, so NextBearing and the
                ' midpoint keep their values from the previous junction and the snap below repeats
                ' that position.
                If PointIndex < NumPts - 1 Then
                    TrySplitPosition(appDesktop, NextX, NextY, PtZ, appDesktop.GetGeomPt(0, CInt(PointIndex + 1)))
                    NextBearing = CalculateBearing(CurX, CurY, NextX, NextY)
                    MidX = (CurX + NextX) / 2
                    MidY = (CurY + NextY) / 2
                End If

                Try
                    appDesktop.Snap2D(MidX, MidY, SnapDist, 0, ResourceStrings.fb(480926222), ResourceStrings.fb(480926408), String.Empty)
                Catch
                End Try

                NewLocation = GetSegmentLocationName(appDesktop)
                NewTag = GetSegmentTag(appDesktop)

                If NewLocation <> CurLocation Or NewTag <> CurTag Then
                    Dim Segment As New RouteSegment
                    ' TurnAngle is the back bearing saved at the previous break, or -1 for the
                    ' first segment. NextTurnAngle is the bearing leaving this segment's start and
                    ' stays 0 when the break is at the last vertex.
                    Segment.TurnAngle = PrevBearing
                    If PointIndex < NumPts - 1 Then
                        Segment.NextTurnAngle = CurBearing
                    End If
                    Segment.Length = LengthUpto
                    Segment.Tag = CurTag
                    Segment.Location = CurLocation
                    Segment.StartEasting = StartX
                    Segment.StartNorthing = StartY
                    JBreaks.Add(Segment)

                    ' From here the next segment starts at this vertex, with the current back and
                    ' forward bearings carried into its RouteSegment.
                    CurLocation = NewLocation
                    CurTag = NewTag
                    PrevBearing = BackBearing
                    CurBearing = NextBearing
                    StartX = PtX
                    StartY = PtY
                End If

                ' Snap2D and Scan change the current item, so the route is reopened before the
                ' next GetGeomPt call.
                appDesktop.OpenList(ResourceStrings.fb(480926270), 0)
            End If
        Next

        LastSegment = New RouteSegment
        LastSegment.TurnAngle = PrevBearing
        LastSegment.NextTurnAngle = NextBearing
        LastSegment.Length = TotalLength
        LastSegment.Tag = CurTag
        LastSegment.Location = CurLocation
        LastSegment.StartEasting = StartX
        LastSegment.StartNorthing = StartY
        JBreaks.Add(LastSegment)

        'Write values out
        WriteDirectionDirXMLEx(JBreaks, writer, KMOption)

        ' Removes the circle locus objects created in the loop, by name, from each matching entry.
        DeleteNolObjects(appDesktop, ResourceStrings.fb(480926230))

    End Sub

    ''' <summary>
    ''' Used to serialise direction text and position of each segment to XML
    ''' </summary>
    ''' <param name="JctBreaks">The route segments</param>
    ''' <param name="writer">XML Writer object used for writing XML data</param>
    ''' <param name="KMOption">A boolean flag to indicate whether metric or imperial is required</param>
    Private Sub WriteDirectionDirXMLEx(ByVal JctBreaks As ArrayList,
                                       writer As XmlTextWriter,
                                       KMOption As Boolean)

        ' Step lengths come from the differences between cumulative lengths. For example, breaks
        ' at 120 and 450 and a total of 800 give steps of 120, 330 and 350. The final summary uses
        ' the last cumulative value, 800.
        Dim CurSegment As RouteSegment
        Dim PrevLength As Double = 0
        Dim PrevTag As String = String.Empty

        writer.WriteStartElement(ResourceStrings.fb(480926329))

        Dim NextBearing As Double
        Dim StepCount As Integer = 0
        Dim SavedBearing As Double

        For Each CurSegment In JctBreaks
            StepCount += 1
            Dim CurTag As String = CurSegment.Tag
            NextBearing = CurSegment.NextTurnAngle

            ' When a run of segments with this first tag begins, that segment's NextTurnAngle is
            ' saved. The first segment after the run, unless its tag is the other checked value,
            ' then uses the saved bearing in place of its own.
            If CurTag = ResourceStrings.fb(480921364) And PrevTag <> ResourceStrings.fb(480921364) Then
                SavedBearing = NextBearing
            End If

            If CurTag <> ResourceStrings.fb(480926291) And PrevTag = ResourceStrings.fb(480921364) Then
                NextBearing = SavedBearing
            End If

            WriteStepPosition(writer, CurSegment.StartEasting, CurSegment.StartNorthing)
            WriteDirSegment(writer, NextBearing, CurSegment.TurnAngle, CurSegment.Location, CurSegment.Tag, CurSegment.Length - PrevLength, KMOption)

            PrevLength = CurSegment.Length
            PrevTag = CurTag
        Next

        writer.WriteStartElement(ResourceStrings.fb(480931977))
        If KMOption Then
            writer.WriteString(ResourceStrings.fb(480926627) + FormatMetricDistance(PrevLength))
        Else
            writer.WriteString(ResourceStrings.fb(480926627) + FormatImperialDistance(PrevLength))
        End If
        writer.WriteEndElement()

        writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Each step writes its X element and then its Y element, the order ParseRouteDirections
    ''' depends on when it pairs them with the step text that follows. CStr formats the numbers with
    ''' the current culture.
    ''' </summary>
    Private Sub WriteStepPosition(writer As XmlTextWriter, ByVal PosX As Double, ByVal PosY As Double)

        writer.WriteStartElement(ResourceStrings.fb(480926207))
        ' On planar axes positions are rounded to whole units before writing. Great-circle
        ' positions are written as they are, as whole degrees would move a point by up to half a
        ' degree.
        writer.WriteString(CStr(If(UseGreatCircle, PosX, Math.Round(PosX, 0))))
        writer.WriteEndElement()

        writer.WriteStartElement(ResourceStrings.fb(480926165))
        writer.WriteString(CStr(If(UseGreatCircle, PosY, Math.Round(PosY, 0))))
        writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Segments with either of the two special tags get fixed text only, with no turn, compass
    ''' direction or location. With no earlier bearing (TurnBearing of 0 or less), the next bearing
    ''' is placed in one of eight 45-degree sectors, and a value on a boundary such as 22.5 goes to
    ''' the earlier branch. NaN fails every test and reaches the final Else. In every case the
    ''' formatted segment length is appended last.
    ''' </summary>
    Private Sub WriteDirSegment(writer As XmlTextWriter,
                                ByVal NextBearing As Double,
                                ByVal TurnBearing As Double,
                                ByVal LocationText As String,
                                ByVal SegmentTag As String,
                                ByVal SegmentLength As Double,
                                ByVal KMOption As Boolean)

        Dim TurnRight As Boolean

        writer.WriteStartElement(ResourceStrings.fb(480926003))

        Dim DirText As String = String.Empty
        Dim AbsDiff As Double
        Dim BearingDiff As Double

        If SegmentTag = ResourceStrings.fb(480921364) Or SegmentTag = ResourceStrings.fb(480921445) Then
            Select Case SegmentTag
                Case ResourceStrings.fb(480921364)
                    DirText = ResourceStrings.fb(480926650)
                Case ResourceStrings.fb(480921445)
                    DirText = ResourceStrings.fb(480926613)
            End Select
        Else
            If TurnBearing <= 0 Then
                'No previous segment, so describe the compass direction
                If NextBearing >= 337.5 Or NextBearing <= 22.5 Then
                    DirText = ResourceStrings.fb(480926710)
                ElseIf NextBearing >= 22.5 And NextBearing <= 67.5 Then
                    DirText = ResourceStrings.fb(480926671)
                ElseIf NextBearing >= 67.5 And NextBearing <= 112.5 Then
                    DirText = ResourceStrings.fb(480926510)
                ElseIf NextBearing >= 112.5 And NextBearing <= 157.5 Then
                    DirText = ResourceStrings.fb(480926468)
                ElseIf NextBearing >= 157.5 And NextBearing <= 202.5 Then
                    DirText = ResourceStrings.fb(480926567)
                ElseIf NextBearing >= 202.5 And NextBearing <= 247.5 Then
                    DirText = ResourceStrings.fb(480926588)
                ElseIf NextBearing >= 247.5 And NextBearing <= 292.5 Then
                    DirText = ResourceStrings.fb(480926559)
                ElseIf NextBearing >= 292.5 And NextBearing <= 337.5 Then
                    DirText = ResourceStrings.fb(480926901)
                Else
                    DirText = ResourceStrings.fb(480926868)
                End If
            Else
                'Work out the direction of the turn from the difference of the bearings
                BearingDiff = TurnBearing - NextBearing
                If BearingDiff < 0 Then
                    If BearingDiff > -180 Then
                        TurnRight = False
                    Else
                        TurnRight = True
                    End If
                ElseIf BearingDiff > 0 Then
                    If BearingDiff < 180 Then
                        TurnRight = True
                    Else
                        TurnRight = False
                    End If
                End If

                AbsDiff = Math.Abs(BearingDiff)
                If AbsDiff < 0 Then
                    AbsDiff += 360
                End If

                ' The bands use the absolute difference. Below 90 or above 270 picks the first
                ' pair of texts. From 90 to below 135, or from 225 to below 270, picks the second
                ' pair. From 135 to below 175, or from 185 to below 225, picks the third pair.
                ' Exactly 270, and 175 to 185, fall to the single text that ignores the side.
                If AbsDiff < 90 Or AbsDiff > 270 Then
                    If TurnRight Then
                        DirText = ResourceStrings.fb(480926952)
                    Else
                        DirText = ResourceStrings.fb(480926917)
                    End If
                ElseIf (AbsDiff >= 90 And AbsDiff < 135) Or (AbsDiff >= 225 And AbsDiff < 270) Then
                    If TurnRight Then
                        DirText = ResourceStrings.fb(480926759)
                    Else
                        DirText = ResourceStrings.fb(480926782)
                    End If
                ElseIf (AbsDiff >= 135 And AbsDiff < 175) Or (AbsDiff >= 185 And AbsDiff < 225) Then
                    If TurnRight Then
                        DirText = ResourceStrings.fb(480926742)
                    Else
                        DirText = ResourceStrings.fb(480926825)
                    End If
                Else
                    DirText = ResourceStrings.fb(480926785)
                End If
            End If

            ' A location name is appended when present. Otherwise one of two fallback texts is
            ' appended, chosen by the segment tag.
            If LocationText <> String.Empty Then
                DirText += LocationText
            ElseIf SegmentTag = ResourceStrings.fb(480927136) Then
                DirText += ResourceStrings.fb(480927155)
            Else
                DirText += ResourceStrings.fb(480927114)
            End If
        End If

        If KMOption Then
            DirText = DirText + ResourceStrings.fb(480927129) + FormatMetricDistance(SegmentLength)
        Else
            DirText = DirText + ResourceStrings.fb(480927129) + FormatImperialDistance(SegmentLength)
        End If

        writer.WriteString(DirText)
        writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Returns an empty tag when TertiaryAttributeName is unset, when the read throws, or when the
    ''' value is neither of the two accepted strings. Only those two values can therefore trigger
    ''' the special-tag handling in the writers.
    ''' </summary>
    Private Function GetSegmentTag(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop) As String

        Dim Result As String = String.Empty

        If TertiaryAttributeName <> String.Empty Then
            Try
                Result = appDesktop.GetStr(0, 0, TertiaryAttributeName)
                If Result <> ResourceStrings.fb(480921364) And Result <> ResourceStrings.fb(480921445) Then
                    Result = String.Empty
                End If
            Catch
                Result = String.Empty
            End Try
        End If

        Return Result

    End Function

    ''' <summary>
    ''' While the primary name is empty, three expressions are evaluated in order, and the first
    ''' that returns -1 sets all three attribute names. Those names then persist for later calls.
    ''' When both values are found, the primary value comes first with the secondary value between
    ''' two strings. A single value is used alone. With neither, a further evaluation picks between
    ''' two fixed texts, and errors give the default text.
    ''' </summary>
    Private Function GetSegmentLocationName(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop) As String

        Dim Result As String
        Dim SecondaryValue As String = String.Empty
        Dim PrimaryValue As String = String.Empty

        Result = String.Empty

        If PrimaryAttributeName = String.Empty Then
            If appDesktop.Evaluate(0, 0, ResourceStrings.fb(480927205)) = -1 Then
                PrimaryAttributeName = ResourceStrings.fb(480927171)
                SecondaryAttributeName = ResourceStrings.fb(480927187)
                TertiaryAttributeName = ResourceStrings.fb(480921122)
            ElseIf appDesktop.Evaluate(0, 0, ResourceStrings.fb(480927027)) = -1 Then
                PrimaryAttributeName = ResourceStrings.fb(480926986)
                SecondaryAttributeName = ResourceStrings.fb(480927187)
                TertiaryAttributeName = ResourceStrings.fb(480921122)
            ElseIf appDesktop.Evaluate(0, 0, ResourceStrings.fb(480926999)) = -1 Then
                PrimaryAttributeName = ResourceStrings.fb(480927090)
                SecondaryAttributeName = ResourceStrings.fb(480927043)
                TertiaryAttributeName = ResourceStrings.fb(480927062)
            End If
        End If

        Try
            If PrimaryAttributeName <> String.Empty Then
                PrimaryValue = appDesktop.GetStr(0, 0, PrimaryAttributeName)
            End If
        Catch
            PrimaryValue = String.Empty
        End Try

        Try
            If SecondaryAttributeName <> String.Empty Then
                SecondaryValue = appDesktop.GetStr(0, 0, SecondaryAttributeName)
            End If
        Catch
            SecondaryValue = String.Empty
        End Try

        If PrimaryValue <> String.Empty And SecondaryValue = String.Empty Then
            Result = PrimaryValue
        ElseIf PrimaryValue <> String.Empty And SecondaryValue <> String.Empty Then
            Result = PrimaryValue + ResourceStrings.fb(480927402) + SecondaryValue + ResourceStrings.fb(480927411)
        ElseIf PrimaryValue = String.Empty And SecondaryValue <> String.Empty Then
            Result = SecondaryValue
        Else
            Try
                If appDesktop.Evaluate(0, 0, ResourceStrings.fb(480927419)) = 0 Then
                    Result = ResourceStrings.fb(480927385)
                ElseIf appDesktop.GetStr(0, 0, ResourceStrings.fb(480927468)) = ResourceStrings.fb(480927136) Then
                    Result = ResourceStrings.fb(480927428)
                Else
                    Result = ResourceStrings.fb(480927385)
                End If
            Catch
                Result = ResourceStrings.fb(480927385)
            End Try
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Each point adds its index, a separator, its label and a terminating string in list order.
    ''' The summary goes last, after its own prefix, even when the list is empty.
    ''' </summary>
    Public Function JoinSegmentsText(ByVal lstDirections As ArrayList, ByVal SummaryText As String) As String

        Dim strOut As New System.Text.StringBuilder
        Dim CurPoint As DirectionPoint

        For Each CurPoint In lstDirections
            strOut.Append(CStr(CurPoint.Index) + ResourceStrings.fb(480908307) + CurPoint.Label + ResourceStrings.fb(480916221))
        Next

        strOut.Append(ResourceStrings.fb(480927455) + SummaryText)

        Return strOut.ToString()

    End Function

    ''' <summary>
    ''' The name compared against comes from a desktop-level property. The object is deleted from
    ''' every entry whose name matches, not just the first. A failed delete on one entry is caught
    ''' and ignored, and the loop moves on.
    ''' </summary>
    Public Sub DeleteNolObjects(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal ObjectName As String)

        Dim NumNol As Integer = appDesktop.GetNumNol()
        Dim NolName As String = appDesktop.GetStr(2, 0, ResourceStrings.fb(480922769))

        For NolItem As Integer = 0 To NumNol - 1
            If appDesktop.GetStr(8, NolItem, ResourceStrings.fb(480912744)) = NolName Then
                Try
                    appDesktop.DeleteNolObject(CShort(NolItem), ResourceStrings.fb(480924685), ObjectName)
                Catch
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Requires exactly one selected item. If its type string matches, it is accepted as it is.
    ''' Otherwise its dataset is scanned with a filter: exactly one hit replaces the selection with
    ''' that item and returns True, while several hits return False. The scan list is emptied
    ''' whenever the scan found anything. No hits return False with the selection unchanged.
    ''' </summary>
    Public Function SelectSingleItemFromSelection(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop) As Boolean

        Dim Result As Boolean = False

        If appDesktop.GetNumSel() = 1 Then
            appDesktop.OpenSel(0)

            If appDesktop.GetStr(0, 0, ResourceStrings.fb(480905396)) = ResourceStrings.fb(480927269) Then
                Result = True
            Else
                Dim DatasetNumber As Integer = appDesktop.GetDataset()
                Dim FoundCount As Integer = appDesktop.ScanDataset(ResourceStrings.fb(480927280), DatasetNumber, ResourceStrings.fb(480927241), String.Empty)

                If FoundCount > 0 Then
                    If FoundCount = 1 Then
                        appDesktop.DeselectAll()
                        appDesktop.OpenList(ResourceStrings.fb(480927280), 0)
                        appDesktop.SelectItem()
                        Result = True
                    End If
                    appDesktop.EmptyList(ResourceStrings.fb(480927280))
                End If
            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Returns False after showing a message that names PrintTemplateName when placement throws. A
    ''' successful placement returns True.
    ''' </summary>
    Public Function PlaceTemplateSafely(ByVal appDesktop As Talbenor.SIS.GisLink.Library.Desktop, ByVal X As Double, ByVal Y As Double) As Boolean

        Dim Result As Boolean = True

        Try
            appDesktop.PlacePrintTemplate(PrintTemplateName, X, Y)
        Catch
            appDesktop.ShowUI(ResourceStrings.fb(480913058), String.Format(ResourceStrings.fb(480927263), ResourceStrings.fb(480915860), PrintTemplateName))
            Result = False
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Filled by Json.NET in TryGetPickedOverlay, which by default matches JSON property names
    ''' regardless of case. PickedOverlay is held as text and converted with Convert.ToInt32.
    ''' </summary>
    Public NotInheritable Class PickResponse
        Public Property NolObject As String
        Public Property PickedOverlay As String
    End Class

    ''' <summary>
    ''' Has no properties, so Json.NET ignores every field of each leg and only the number of legs
    ''' is kept.
    ''' </summary>
    Public NotInheritable Class RouteLeg
    End Class

    ''' <summary>
    ''' Read by TryReadRouteSummary for the third engine type through trip.summary.
    ''' </summary>
    Public NotInheritable Class TripResponse
        Public Property trip As TripInfo
    End Class

    ''' <summary>
    ''' Only the first route is read: Duration is divided by 60 to give minutes and Distance is used
    ''' as metres.
    ''' </summary>
    Public NotInheritable Class RouteInfo
        Public Property Distance As Double
        Public Property Duration As Double
        Public Property legs As List(Of RouteLeg)
    End Class

    ''' <summary>
    ''' time is divided by 60 and length multiplied by 1000 in TryReadRouteSummary. cost is
    ''' deserialized but not read by this module.
    ''' </summary>
    Public NotInheritable Class TripSummary
        Public Property time As Double
        Public Property length As Double
        Public Property cost As Double
    End Class

    Public NotInheritable Class RouteMatrixEntry
        Public Property StartReference As String
        Public Property EndReference As String
        Public Property Cost As String
        Public Property Distance As String
    End Class

    ''' <summary>
    ''' TryReadRouteSummary reads only Routes(0), so an empty list makes it throw.
    ''' </summary>
    Public NotInheritable Class RouteResponse
        Public Property Routes As List(Of RouteInfo)
    End Class

    Public NotInheritable Class TripInfo
        Public Property summary As TripSummary
    End Class

    Public NotInheritable Class MatrixResponse
        Public Property Routes As List(Of RouteMatrixEntry)
    End Class

    ''' <summary>
    ''' Built in ParseRouteDirections: Index is the 1-based step number, Latitude holds the parsed X
    ''' text, Longitude the parsed Y text, and Label the step's direction text. JoinSegmentsText
    ''' uses only Index and Label.
    ''' </summary>
    Public Structure DirectionPoint
        Public Index As Integer
        Public Latitude As Double
        Public Longitude As Double
        Public Label As String
    End Structure

    ''' <summary>
    ''' Length is cumulative from the route start to the break, and WriteDirectionDirXMLEx subtracts
    ''' the previous value to get each step. TurnAngle is -1 for the first segment. StartEasting and
    ''' StartNorthing are the vertex where the segment begins.
    ''' </summary>
    Private Structure RouteSegment
        Public Location As String
        Public TurnAngle As Double
        Public NextTurnAngle As Double
        Public Length As Double
        Public Tag As String
        Public StartEasting As Double
        Public StartNorthing As Double
    End Structure

End Module
