''' <summary>
''' The names and texts the dialogs share: SIS property, list, cursor, overlay and profile names,
''' message texts and patterns. Where SIS has a name for a property, that name is used; the other
''' values only have to be the same wherever they are written and read.
''' </summary>
Module RoutingConstants

#Region "Common"
    ''' <summary>
    ''' The text written for a yes/no choice. PROFILE_YES and PROFILE_NO hold the same values, so a
    ''' setting written with one pair compares equal when read back with the other.
    ''' </summary>
    Public Const gsYes As String = "Yes"
    Public Const gsNo As String = "No"
    Public Const gsErrorTitle As String = "Error"
    ''' <summary>
    ''' vbCrLf is the two characters carriage return and line feed, so messages built with it break
    ''' lines the Windows way.
    ''' </summary>
    Public Const csCrLf As String = vbCrLf
    Public Const csSpace As String = " "
    ''' <summary>The last character of an attribute name gives its type.</summary>
    Public Const gslIntIndicator As String = "&"
    ''' <summary>
    ''' The last character of an attribute name gives its type, and "#" marks a floating-point one.
    ''' For example, "_ox#" and "IsochroneCost#" are read as numbers with decimals, while "&amp;"
    ''' names such as "_status&amp;" are whole numbers.
    ''' </summary>
    Public Const gslFloatIndicator As String = "#"
    Public Const gslStringIndicator As String = "$"
    ''' <summary>
    ''' "@" closes the name of a property, by the same last-character rule as the three type marks
    ''' above it.
    ''' </summary>
    Public Const gslPropertyIndicator As String = "@"
    Public Const gslEmptyString As String = ""
    ''' <summary>Decimal hours as typed in the dialogs: "h:mm", e.g. 1:30.</summary>
    Public Const gsTimeFormatPattern As String = "^\d+:\d{1,2}$"
    ''' <summary>
    ''' This text is also the name of a capture group inside gsFloatPattern, so the time-reading
    ''' code can fetch the group by this constant. Renaming the value here renames the group there
    ''' in step.
    ''' </summary>
    Public Const gslHours As String = "hours"
    Public Const gslMinutes As String = "minutes"
    ''' <summary>
    ''' Traced on "1:30": hours gives "1" and minutes gives "30". "1:5" also matches, with minutes
    ''' "5". "1:300" and "1.5" fail, because the pattern needs digits, one colon and one or two
    ''' digits, with nothing before or after. As written, any minutes from 0 to 99 pass the match
    ''' itself.
    ''' </summary>
    Public Const gsFloatPattern As String = "^(?<" & gslHours & ">\d+):(?<" & gslMinutes & ">\d{1,2})$"
    ''' <summary>SIS document and overlay properties.</summary>
    Public Const gslOverlayCount As String = "_nOverlay&"
    ''' <summary>
    ''' The index of the overlay new items go to. KeyDatDefaultOverlay,
    ''' DesktopExt.DESKTOP_SIS_added_items and OverlaySettingsKey.CurrentOverlay all hold this same
    ''' text.
    ''' </summary>
    Public Const gslDefaultOverlay As String = "_nDefaultOverlay&"
    Public Const gslName As String = "_name$"
    Public Const gslStatus As String = "_status&"
    Public Const gsPen As String = "_pen$"
    Public Const gsBrush As String = "_brush$"
    Public Const gslXCoordinate As String = "_ox#"
    Public Const gslYCoordinate As String = "_oy#"
    Public Const gslLongitude As String = "_lon#"
    Public Const gslLatitude As String = "_lat#"
    Public Const gslAngle As String = "_angle#"
    ''' <summary>The names of the item's attributes, separated by spaces.</summary>
    Public Const gslFieldNames As String = "_fields$"
#End Region

#Region "Isochrones (FormIsochrones)"
    ''' <summary>
    ''' The value is a dialog name rather than a GUID. It is kept as it stands.
    ''' </summary>
    Public Const TabGuid As String = "SisDialogPickOverlay"
    Public Const gsDefaultNoIndex As String = ""
    ''' <summary>
    ''' The default maximum is stored as text, and its profile key ends in "$", the string mark.
    ''' </summary>
    Public Const gsDefaultIsochroneDistance As String = "1000"
    ''' <summary>
    ''' The default step is stored as text too. It pairs with the 1000 maximum above.
    ''' </summary>
    Public Const gsDefaultIsochroneStep As String = "200"
    ''' <summary>
    ''' This is a .NET composite format with up to two optional decimals. For example, 1234.5678
    ''' gives "1234.57", 12.5 gives "12.5" and 1000 gives "1000", with the decimal separator taken
    ''' from the culture used for formatting.
    ''' </summary>
    Public Const gsDistanceFormat As String = "{0:0.##}"
    Public Const gsModeDistance As String = "Distance"
    Public Const gsModeTime As String = "Time"
    Public Const gsModeTimeCost As String = "TimeCost"
    Public Const gsModeProfile As String = "Profile"
    ''' <summary>
    ''' The text of the minimise choice. gdDoNotMinimise is its opposite.
    ''' </summary>
    Public Const gdMINIMISE As String = "Minimise"
    Public Const gdDoNotMinimise As String = "DoNotMinimise"
    ''' <summary>
    ''' The display text shown when no index is chosen.
    ''' </summary>
    Public Const gslNoIndex As String = "<None>"
    Public Const gsIsochronesTitle As String = "Isochrones"
    Public Const gsIsochrones As String = "Isochrones"
    Public Const gsIsochrone As String = "Isochrone"
    Public Const ex2Msg As String = "No route found"
    ' attributes written on the isochrone items
    Public Const gslIsochroneName As String = "IsochroneName$"
    Public Const gslLabelText As String = "IsochroneLabel$"
    Public Const gsIsochronesNumber As String = "IsochroneNumber#"
    Public Const gsIsochronesCost As String = "IsochroneCost#"
    Public Const gsIsochronesDistance As String = "IsochroneDistance#"
    Public Const gsIsochroneValue As String = "IsochroneValue$"
    ''' <summary>
    ''' The attribute holding an isochrone's state. It takes one of the three state texts below.
    ''' </summary>
    Public Const gslIsochroneState As String = "IsochroneState$"
    Public Const gslStateCreated As String = "Created"
    Public Const gslStateMerged As String = "Merged"
    Public Const gslStateCombined As String = "Combined"
    ''' <summary>
    ''' These hold the origin's coordinates on each isochrone item, as floats by their "#" ending.
    ''' </summary>
    Public Const gslXOrigin As String = "OriginX#"
    Public Const gslYOrigin As String = "OriginY#"
    Public Const gslIndex As String = "IsochroneIndex&"
    Public Const gslNextOverlapId As String = "NextOverlapId&"
    Public Const gslOldTheme As String = "OldTheme$"
    Public Const gslInfo As String = "Info$"
    Public Const gslOverlapThematicAttributeValue As String = "ThematicValue$"
    ''' <summary>
    ''' This name ends in "&amp;", an integer, so it is a different property from gsPen "_pen$",
    ''' which is a string.
    ''' </summary>
    Public Const gslPen As String = "_penStyle&"
    ' lists, filters, cursors and overlays
    Public Const gslSelectionList As String = "IsoSelection"
    Public Const gsRouteList As String = "IsoRoute"
    Public Const gsBufferList As String = "IsoBuffer"
    Public Const gslFindIsochrones As String = "IsoFound"
    Public Const gslIsochroneList As String = "IsoClosed"
    Public Const gslMergeList As String = "IsoMerge"
    Public Const gslISmerged1 As String = "IsoMerged1"
    Public Const gslISmerged2 As String = "IsoMerged2"
    Public Const gslValueFilter As String = "IsoValueFilter"
    Public Const gsLayerList As String = "IsoLayer"
    Public Const gsGroupList As String = "IsoGroup"
    Public Const gslSearchList As String = "IsoSearch"
    Public Const gslLoadedTheme As String = "IsoLoaded"
    Public Const gslOverlap As String = "IsoOverlap"
    Public Const gslOverlapTemp As String = "IsoOverlapTemp"
    Public Const gslHaloList As String = "IsoHalo"
    Public Const gslTheme As String = "IsoTheme"
    Public Const gslMergeBoundaries As String = "IsoMergeBoundaries"
    Public Const gslFilterList As String = "IsoFilter"
    Public Const gslCursor As String = "IsoCursor"
    ''' <summary>
    ''' The separator placed between values when a cursor's contents are written as one string.
    ''' </summary>
    Public Const gslCursorSeparator As String = ","
    ''' <summary>
    ''' The token that stands for an empty value in that cursor string.
    ''' </summary>
    Public Const gslCursorNull As String = "<null>"
    Public Const gslLoading As String = "Loading"
    Public Const gslMergeBoundariesCommand As String = "AComMergeBoundaries"
    Public Const gslCleaningIsochro As String = "Cleaning isochrones..."
    ' filters and names of the split overlays
    Public Const gslQuoteFormat As String = """{0}"""
    ''' <summary>
    ''' Built from gsIsochroneValue at compile time. Formatting with 500 gives
    ''' IsochroneValue$="500", a filter on one isochrone value.
    ''' </summary>
    Public Const gslISbasename As String = gsIsochroneValue & "=""{0}"""
    ''' <summary>
    ''' String.Format(gswInFocus, "IsochroneIndex&amp;", 3, "500") gives IsochroneIndex&amp;=3 And
    ''' IsochroneValue$="500". The first two arguments give the field and its value, and the third
    ''' gives the isochrone value.
    ''' </summary>
    Public Const gswInFocus As String = "{0}={1} And " & gsIsochroneValue & "=""{2}"""
    Public Const gswLoad As String = "{0} {1}"
    ''' <summary>
    ''' String.Format(gswValueFilter, "IsochroneIndex&amp;", 2) gives IsochroneIndex&amp;=2.
    ''' </summary>
    Public Const gswValueFilter As String = "{0}={1}"
    Public Const gswValueName As String = "{0}"
    ''' <summary>
    ''' The constant expression True, paired with the name "Other" below for the part of the split
    ''' that takes whatever the other filters leave.
    ''' </summary>
    Public Const gswOtherFilter As String = "True"
    Public Const gswOtherName As String = "Other"
    ''' <summary>
    ''' For example, the value 2 gives "Isochrone 2".
    ''' </summary>
    Public Const gswi As String = "Isochrone {0}"
    ' the theme
    Public Const gwTheme As String = "IsochroneTheme"
    ''' <summary>
    ''' String.Format with 255, 0 and 0 gives "RGB(255,0,0)". The label colour below uses the same
    ''' form.
    ''' </summary>
    Public Const gslImpColor As String = "RGB({0},{1},{2})"
    Public Const gslImpLabelColor As String = "RGB({0},{1},{2})"
    Public Const gslThemeValue As String = "_value$"
    Public Const gslNodeKey As String = "_label$"
    Public Const gslLabeltxt As String = "Theme"
    Public Const gslDBImpdrawlist As String = "number"
    Public Const gslDBImpDrawcost As String = "cost"
    ' the overlap export: Export writes the file that is cleaned and imported again
    Public Const gslTFT As String = "Tft"
    Public Const gslFilename As String = "IsochroneOverlap.tft"
    Public Const gsOverlapTft As String = ""
    ''' <summary>
    ''' For example, 4 gives "Overlay=4".
    ''' </summary>
    Public Const gslExportExtraInfo As String = "Overlay={0}"
    ''' <summary>
    ''' Each prefix constant is followed by its namespace constant: Three with Four, Five with Six,
    ''' Seven with Eight. The XPath expressions below use the gml prefix, and an XPath prefix only
    ''' resolves when bound to its namespace, so each pair must stay together.
    ''' </summary>
    Public Const gslNameSpaceNames_Three As String = "tft"
    Public Const gslNameSpaceNames_Four As String = "urn:talbenor:tft"
    Public Const gslNameSpaceNames_Five As String = "gml"
    Public Const gslNameSpaceNames_Six As String = "http://www.opengis.net/gml"
    Public Const gslNameSpaceNames_Seven As String = "xlink"
    Public Const gslNameSpaceNames_Eight As String = "http://www.w3.org/1999/xlink"
    ''' <summary>
    ''' "//" searches at any depth, so this finds the coordinates of each outer boundary in the
    ''' file.
    ''' </summary>
    Public Const gslISbaseelement As String = "//gml:outerBoundaryIs//gml:coordinates"
    ''' <summary>
    ''' The coordinates of each inner boundary, found at any depth like the outer ones.
    ''' </summary>
    Public Const gslXPathSquareList As String = "//gml:innerBoundaryIs//gml:coordinates"
    ''' <summary>
    ''' This selects the inner boundary elements themselves, not their coordinates.
    ''' </summary>
    Public Const gslISchild As String = "//gml:innerBoundaryIs"
    Public Const gslX As String = "x"
    Public Const gslY As String = "y"
    ''' <summary>
    ''' On "12.5,-3" this gives x "12.5" and y "-3". With Regex.Matches on "1,2 3,4" it finds two
    ''' pairs. No space may stand after the comma, because y must start right there.
    ''' </summary>
    Public Const gsXYpointClass As String = "(?<" & gslX & ">-?[\d.]+),(?<" & gslY & ">-?[\d.]+)"
    ' messages
    Public Const gsErrorMessage As String = "{0} could not be made: {1}"
    Public Const gsBufferErrorMessage As String = "{0}: {1}"
    Public Const gsAttributeErrorMessage As String = "{0}: {1}"
    Public Const gsErrorSettingProperty As String = "Error setting a property"
    Public Const gsErrorNoRoutingPoint As String = "Select a routing expression."
    Public Const gsErrorInvalidIsochroneMaximum As String = "The maximum must be a number of 0 or more."
    Public Const gsErrorInvalidIsochroneIncrements As String = "The step must be a number of 0 or more."
    Public Const gsErrorInvalidBuffer As String = "The buffer must be a number of 0 or more."
    Public Const gsErrorNoPosConstraintFound As String = "Enter one or more isochrone values."
    Public Const gsInvalidPositiveConstraint As String = "Isochrone values must be greater than 0 (a number or h:mm)."
    Public Const gsErrorNoIsochrones As String = "No isochrone could be made for this origin:"
    Public Const gsErrorNoIsochronesPlural As String = "No isochrones could be made for these origins:"
    ''' <summary>
    ''' The leading space lets several of these be appended one after another to the
    ''' gsErrorNoIsochrones text. For example, ("origin", "A") gives a space, origin, then A in
    ''' quotes.
    ''' </summary>
    Public Const gpsQuote As String = " {0} ""{1}"""
    Public Const gsIsochronesListError As String = "{0}"

    ''' <summary>The profile keys of the isochrone dialog.</summary>
    Public NotInheritable Class gdProfileEntry
        ''' <summary>
        ''' Profile keys end in "$", so every value is stored and read as text.
        ''' </summary>
        Public Const RoutingIsochroneValues As String = "RoutingTools::Isochrones::Values$"
        Public Const RoutingIsochroneIntervalDistance As String = "RoutingTools::Isochrones::Maximum$"
        Public Const RoutingIsochroneIntervalDistanceStep As String = "RoutingTools::Isochrones::Step$"
        ''' <summary>
        ''' The key text and the constant name differ. Readers and writers must both use this
        ''' constant.
        ''' </summary>
        Public Const RoutingDisplayAsRnet As String = "RoutingTools::Isochrones::Theme$"
        Public Const RoutingDissolveBoundaries As String = "RoutingTools::Isochrones::Dissolve$"
        Public Const RoutingDissolveAreas As String = "RoutingTools::Isochrones::Merge$"
        Public Const RoutingClosePolygons As String = "RoutingTools::Isochrones::Close$"
        Public Const RoutingCostPointDataset As String = "RoutingTools::Isochrones::CostPointDataset$"
        Public Const RoutingSpatialFilter As String = "RoutingTools::Isochrones::SpatialFilter$"
        Public Const RoutingBuffer As String = "RoutingTools::Isochrones::Buffer$"
        Public Const RoutingObstacle As String = "RoutingTools::Isochrones::Obstacle$"
        Public Const RoutingEngine As String = "RoutingTools::Isochrones::Engine$"
        Public Const RoutingExpressionName As String = "RoutingTools::Isochrones::Expression$"
        Public Const RoutingImpedance As String = "RoutingTools::Isochrones::Attribute$"
        Public Const RoutingMode As String = "RoutingTools::Isochrones::Mode$"
    End Class

    ''' <summary>Engines as GetSelectedRoutingExpression names them.</summary>
    Public NotInheritable Class RoutingExpressionSource
        ''' <summary>
        ''' The engine names compared with what GetSelectedRoutingExpression returns.
        ''' PROFILE_DEFAULT_NETWORK_EXPRESSION holds the same text as Sis.
        ''' </summary>
        Public Const Sis As String = "SIS"
        Public Const Osrm As String = "OSRM"
    End Class
#End Region

#Region "Find nearest (FormFindNearest)"
    Public Const PROFILE_YES As String = "Yes"
    Public Const PROFILE_NO As String = "No"
    Public Const PROFILE_POINT As String = "Point"
    ''' <summary>
    ''' The default number of nearest items, kept as text like the profile value it stands in for.
    ''' </summary>
    Public Const PROFILE_DEFAULT_MULTIPLE_SOLUTION_COUNT As String = "1"
    Public Const PROFILE_DEFAULT_NETWORK_EXPRESSION As String = "SIS"
    Public Const KeyProFindNearestCostOverlayName As String = "RoutingTools::FindNearest::Overlay$"
    Public Const KeyProFindNearestSearchRadius As String = "RoutingTools::FindNearest::Radius$"
    Public Const KeyProFindNearestPickedOverlay As String = "RoutingTools::FindNearest::PickedOverlay$"
    Public Const KeyProFindNearestNetworkOverlay As String = "RoutingTools::FindNearest::NetworkOverlay$"
    Public Const KeyProFindNearestCreatePoint As String = "RoutingTools::FindNearest::KeepResults$"
    Public Const KeyProFindNearestMaxItems As String = "RoutingTools::FindNearest::Count$"
    Public Const KeyProFindNearestSpatialFilter As String = "RoutingTools::FindNearest::SpatialFilter$"
    Public Const KeyProFindNearestTolerance As String = "RoutingTools::FindNearest::Tolerance$"
    Public Const KeyProFindNearestOneWay As String = "RoutingTools::FindNearest::OneWay$"
    Public Const KeyProFindNearestEngine As String = "RoutingTools::FindNearest::Engine$"
    Public Const KeyProFindNearestExpression As String = "RoutingTools::FindNearest::Expression$"
    ''' <summary>
    ''' The same texts as SetPos.Key and SetPos.Key_int further down, so both dialogs write the same
    ''' pick settings.
    ''' </summary>
    Public Const KeyProType As String = "RoutePtSnapType"
    Public Const KeyProSnap As String = "RoutePtNumeric1"
    Public Const P_PICK_OVERLAY_PROMPT As String = "Select the overlay to search"
    ''' <summary>
    ''' These repeat the common SIS property names from the top of the module under this dialog's
    ''' own names.
    ''' </summary>
    Public Const KeyDatName As String = "_name$"
    Public Const KeyDatOverlayCount As String = "_nOverlay&"
    Public Const KeyDatDefaultOverlay As String = "_nDefaultOverlay&"
    Public Const KeyDatOverlayType As String = "_overlayType&"
    Public Const KeyDatStatus As String = "_status&"
    Public Const KeyDatDataset As String = "_nDataset&"
    Public Const KeyColX As String = "_ox#"
    Public Const KeyColY As String = "_oy#"
    Public Const KeyColLongitude As String = "_lon#"
    Public Const KeyColLatitude As String = "_lat#"
    Public Const KeyColIndex As String = "NearestIndex&"
    Public Const KeyColRouteProfile As String = "RoutingEngineName$"
    Public Const KeyColItem As String = "RoutingExpression$"
    ''' <summary>
    ''' The named lists this dialog creates. Their texts must stay distinct from the isochrone
    ''' lists.
    ''' </summary>
    Public Const ListScratch As String = "NearestScratch"
    Public Const ListFindNearestFromView As String = "NearestFrom"
    Public Const ListFindNearestToView As String = "NearestTo"
    Public Const ListFindNearestHighlights As String = "NearestHighlights"
    Public Const ListFindNearestResults As String = "NearestResults"
    Public Const ListFindNearestPoints As String = "NearestPoints"
    Public Const ListTerminalPoint As String = "NearestTerminal"
    ''' <summary>
    ''' The overlay names this dialog looks up or creates, matched by their text.
    ''' </summary>
    Public Const OverlayFindNearestFromView As String = "Find nearest start"
    Public Const OverlayFindNearestResults As String = "Find nearest results"
    Public Const ActionSelectPointInFocus As String = "AComSelectInFocus"
    ''' <summary>The scan expressions for the nearest items: the start reference and the item ids.</summary>
    Public Const ItemIDExpression As String = "{0}"
    Public Const ItemExtraIDExpression As String = ",{0}"
    ''' <summary>
    ''' With ("A", "4,9,12") this gives StartReference$="A" And _id&amp; In (4,9,12). The option
    ''' form below tests one id with "=".
    ''' </summary>
    Public Const ItemIDExpression2 As String = "StartReference$=""{0}"" And _id& In ({1})"
    Public Const ItemIDExpressionOption As String = "StartReference$=""{0}"" And _id&={1}"
    ''' <summary>Ordinal labels of the markers: 1st, 2nd, 3rd, 4th ...</summary>
    Public Const P_OVERLAY_NAME As String = "Nearest"
    ''' <summary>
    ''' The ordinal ending is chosen by picking the constant: 4 with _0 gives "4th nearest", 1 with
    ''' _1 gives "1st nearest", 2 with _2 gives "2nd nearest" and 3 with _3 gives "3rd nearest".
    ''' </summary>
    Public Const P_OVERLAY_NAME_0 As String = "{0}th nearest"
    Public Const P_OVERLAY_NAME_1 As String = "{0}st nearest"
    Public Const P_OVERLAY_NAME_2 As String = "{0}nd nearest"
    Public Const P_OVERLAY_NAME_3 As String = "{0}rd nearest"
    Public Const P_LEVEL_SUFFIX_2 As String = "2"
    Public Const P_LEVEL_SUFFIX_3 As String = "3"
    Public Const P_DATABASE_PICK As String = "PickOverlay"
    ''' <summary>
    ''' Single braces here, so this text must not be passed to String.Format, which would throw a
    ''' FormatException on it.
    ''' </summary>
    Public Const P_EXTRA_INF_SELECT_FIRST As String = "{""Title"":""Select the network overlay""}"
    ''' <summary>
    ''' The doubled braces are literal braces in String.Format. Formatting with 3 gives
    ''' {"Title":"Select the network overlay","Overlay":3}.
    ''' </summary>
    Public Const P_OVERLAY_ID As String = "{{""Title"":""Select the network overlay"",""Overlay"":{0}}}"
    Public Const P_FIND_NEAREST As String = "FindNearest"
    Public Const P_ERROR_SID As String = "Error"
    Public Const P_MESSAGE_SID As String = "Information"
    Public Const P_INFO_TEXT As String = "Nearest: "
    Public Const P_COMMA As String = ","
    Public Const P_EMPTY As String = ""
    ''' <summary>
    ''' For example, ("no network") gives "Unable to find a route: no network".
    ''' </summary>
    Public Const P_EXTRA_INF_ERROR As String = "Unable to find a route: {0}"
    Public Const P_ROUTE_EXPRESSION_BUT As String = "Select a routing expression."
    Public Const P_ROUTE_DB_ERROR As String = "The route cost database could not be made."
    ''' <summary>
    ''' {0} is the number of the result with no item.
    ''' </summary>
    Public Const P_LOCATED_NO_ITEMID As String = "No item was found for result {0}."
    Public Const P_MATRIX_RETURNS_NO_COSTS_BETWEEN_THE_SPECIFIED_STARTS_AND_ENDS As String = "The route matrix returned no costs between the start and the items."
    Public Const P_INVALID_TOLERANCE_VALUE As String = "The tolerance must be a number of 0 or more."
    Public Const P_INVALID_SEARCH_RADIUS_GREATER_THAN_ZERO As String = "The search radius must be greater than 0."
    Public Const P_PLEASE_SPECIFY_A_VALID_SEARCH_RADIUS_GREATER_THAN_0 As String = "Specify a search radius greater than 0."
    ''' <summary>The reply GisRouteMatrix$ gives when routing is not licensed.</summary>
    Public Const FEATURE_NOT_LICENSED As String = "FEATURE_NOT_LICENSED"
    ''' <summary>The name of the route cost database (RouteCostDatabase's SQLite type).</summary>
    Public Const RouteCostDbName As String = "SQLite_DB"
#End Region

#Region "Match points (FormMatchPoints)"
    ''' <summary>The match point database: RouteCostDatabase's type with the match point tables.</summary>
    Public Const dbName As String = ""
    Public Const ListMatch As String = "MatchSelection"
    Public Const ListMatchScan As String = "MatchScan"
    Public Const ListFlatten As String = "Matched routes"
    Public Const CursorMatchFrom As String = "MatchFromCursor"
    Public Const CursorMatchTo As String = "MatchToCursor"
    ''' <summary>Compared with the upper-cased cursor argument.</summary>
    Public Const MatchFrom As String = "FROM"
    Public Const MatchTo As String = "TO"
    ''' <summary>Schema column properties: the display name and the real name.</summary>
    Public Const ASC_COL_NAME As String = "description"
    Public Const ASC_REAL_NAME As String = "formula"
    Public Const RouteId As String = "MatchId$"
    Public Const RouteType As String = "RouteType$"
    Public Const RouteMatch As String = "Route"
    Public Const RouteMatchExtension As String = "Extension"
    Public Const RouteMatchSnapping As String = "Snapping"
    ''' <summary>
    ''' The SIS length property, a float by its "#" ending.
    ''' </summary>
    Public Const DistanceId As String = "_length#"
    Public Const RouteCostNoGoUnits As String = "RouteCost#"
    Public Const RouteCostDistanceUnits As String = "RouteDistance#"
    Public Const RouteCostNoNoGo As String = "StraightDistance#"
    Public Const RoutingEngineProfile As String = "RoutingTools::MatchPoints::Engine$"
    Public Const LastMatchProfile As String = "RoutingTools::MatchPoints::Expression$"
    Public Const SpatialFilterProfile As String = "RoutingTools::MatchPoints::SpatialFilter$"

    ''' <summary>
    ''' New items go to the overlay named by the document's default-overlay property.
    ''' </summary>
    Public NotInheritable Class DesktopExt
        ''' <summary>The overlay new items go to.</summary>
        Public Const DESKTOP_SIS_added_items As String = "_nDefaultOverlay&"
    End Class
#End Region

#Region "Measure (FormMeasure)"
    Public Const RouteMsmtOverlay As String = "Route measurement"
    ''' <summary>
    ''' These equal Boolean.ToString() for True and False, so a saved flag can be written with
    ''' either.
    ''' </summary>
    Public Const SaveRouteOnMapTrue As String = "True"
    Public Const SaveRouteOnMapFalse As String = "False"

    ''' <summary>
    ''' The profile keys of the measure dialog, under their own "Measure" section.
    ''' </summary>
    Public NotInheritable Class ProfileKeys
        Public Const Engine As String = "RoutingTools::Measure::Engine$"
        Public Const ExpressionName As String = "RoutingTools::Measure::Expression$"
        Public Const TemporaryOverlay As String = "RoutingTools::Measure::TemporaryOverlay$"
        Public Const SpatialFilter As String = "RoutingTools::Measure::SpatialFilter$"
    End Class
#End Region

#Region "Route directions (FormRouteDirections)"
    Public NotInheritable Class DesktopWindow
        Public Const [Error] As String = "Error"
        ''' <summary>
        ''' The command name that opens the overlay pick.
        ''' </summary>
        Public Const PickOverlay As String = "OverlayPickCommand"
    End Class

    Public NotInheritable Class Tables
        ''' <summary>
        ''' The same overlay-count property as gslOverlayCount.
        ''' </summary>
        Public Const OverlayCount As String = "_nOverlay&"
    End Class

    ''' <summary>The properties FormMeasure names literally, for the route overlay and its item.</summary>
    Public NotInheritable Class OverlaySettingsKey
        ''' <summary>
        ''' The constant names and their texts differ. The code goes by the text, so any reader and
        ''' writer of a setting must use the same constant.
        ''' </summary>
        Public Const CurrentOverlay As String = "_nDefaultOverlay&"
        Public Const IgnoreOnRead As String = "RoutingMapNo"
        Public Const Tables As String = "RoutingMapDef"
        Public Const SetData As String = "RoutingMapTitleCostType"
        Public Const RouteEstimatedTravelTime As String = "RoutingDistanceAlongPath"
        Public Const RouteEstimatedTravelDistance As String = "RoutingCalibratedDistanceAlongPath"
    End Class

    Public NotInheritable Class RoutingOverlay
        ''' <summary>
        ''' The route directions overlay is looked up by this name.
        ''' </summary>
        Public Const Name As String = "Route directions"

        ''' <summary>The two positions picked for a route, and the pick settings written around them.</summary>
        Public NotInheritable Class SetPos
            ''' <summary>
            ''' These are mutable fields, all 0 on a new instance. text is a Double, not a string.
            ''' </summary>
            Public x, y, text As Double
            ''' <summary>
            ''' The values from the previous pick, kept next to the current ones in x, y and text.
            ''' </summary>
            Public x_last, y_last, text_last As Double
            ''' <summary>
            ''' These ReadOnly fields are set for each instance, and each instance gets its own
            ''' copy. Their values match KeyProType and KeyProSnap.
            ''' </summary>
            Public ReadOnly Key As String = "RoutePtSnapType"
            Public ReadOnly Key_int As String = "RoutePtNumeric1"
            Public ReadOnly Separator As String = ","
            Public ReadOnly Described As String = "Min Cost Point"
        End Class
    End Class
#End Region

End Module

''' <summary>The pictures the itinerary wizard shows: blank placeholders.</summary>
Friend Module IconResources
    ''' <summary>
    ''' Each call makes a new blank 32 by 32 bitmap. The caller owns it and can dispose of it, since
    ''' Bitmap is IDisposable.
    ''' </summary>
    Friend Function Logo() As Image
        Return New Bitmap(32, 32)
    End Function

    Friend Function LogoError() As Image
        Return New Bitmap(32, 32)
    End Function

    ''' <summary>
    ''' Each read of this property builds a new 8 by 8 bitmap. Two reads never give the same object,
    ''' so images cannot be compared by reference.
    ''' </summary>
    Friend ReadOnly Property pin_8 As Image
        Get
            Return New Bitmap(8, 8)
        End Get
    End Property

    ''' <summary>
    ''' Each read returns a new 16 by 16 bitmap, owned by the caller like the others.
    ''' </summary>
    Friend ReadOnly Property BinClosed As Image
        Get
            Return New Bitmap(16, 16)
        End Get
    End Property
End Module
