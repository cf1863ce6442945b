' Holds road speeds in miles per hour for three alternative ways of categorising highways
' (RoadClassification, RouteHierarchy and FormOfWay), along with one list per scheme of the
' categories that take part, and turns the active scheme into a travel-time CASE expression.
' ReadSpeedsFromOptionsDatabase must run first. It loads the scheme name, every speed and all
' three flag lists from the Desktop's profile keys, then builds the SchemeSpeeds display table;
' the flag lists stay Nothing until then. Callers edit speeds and flags through UpdateSpeed,
' UpdateFlag and the properties, persist them with WriteSpeedsToOptionsDatabase and call
' GenerateRoutingExpression. Named snapshots of the active scheme's selected flags and speeds live
' as one serialised string under a single profile key, which is reread on each save, list, recall
' and delete.
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.Drawing
Imports System.Web.Script.Serialization

''' <summary>
''' One instance owns every speed, flag list and the active scheme name. Other code sees changes
''' made here only through the properties, SchemeSpeeds, the generated expression or what is written
''' back to the profile keys.
''' </summary>
Public Class SpeedHighways

    ''' <summary>
    ''' The Desktop passed to the constructor; every read and write of settings and saved
    ''' configurations goes through its GetProfileStr and SetProfileStr.
    ''' </summary>
    Private _sis As Desktop = Nothing
    ''' <summary>
    ''' Name of the active scheme. Only "RoadClassification", "RouteHierarchy" and "FormOfWay" are
    ''' handled; GetSchemeSpeeds, GenerateRoutingExpression and SaveNamedExpression throw on
    ''' anything else. The value also becomes the first column name of SchemeSpeeds.
    ''' </summary>
    Private _Scheme As String = Nothing

    ''' <summary>
    ''' Speeds are kept as the text read from or written to the profile, not as numbers.
    ''' GenerateRoutingExpression pastes them verbatim after THEN, so each must be numeric text such
    ''' as "70" for the expression to be well formed.
    ''' </summary>
    Private _RouteHierarchy_Motorway As String = Nothing
    Private _RouteHierarchy_ARoadPrimary As String = Nothing
    Private _RouteHierarchy_ARoad As String = Nothing
    Private _RouteHierarchy_BRoad As String = Nothing
    Private _RouteHierarchy_BRoadPrimary As String = Nothing
    Private _RouteHierarchy_MinorRoad As String = Nothing
    Private _RouteHierarchy_LocalRoad As String = Nothing
    Private _RouteHierarchy_LocalAccessRoad As String = Nothing
    Private _RouteHierarchy_RestrictedLocalAccessRoad As String = Nothing
    Private _RouteHierarchy_SecondaryAccessRoad As String = Nothing
    Private _RouteHierarchy_RestrictedSecondaryAccessRoad As String = Nothing
    ''' <summary>
    ''' Camel-case flag keys, such as "ARoadPrimary", for the RouteHierarchy categories included in
    ''' the routing expression and in saved configurations. It is Nothing until
    ''' ReadSpeedsFromOptionsDatabase runs, and every method that reads or changes it needs it set.
    ''' </summary>
    Private _RouteHierarchyFlags As List(Of String) = Nothing

    ''' <summary>
    ''' Road classification speeds, one per category row shown by GetSchemeSpeeds for the
    ''' RoadClassification scheme.
    ''' </summary>
    Private _RoadClassification_Motorway As String = Nothing
    Private _RoadClassification_ARoad As String = Nothing
    Private _RoadClassification_BRoad As String = Nothing
    Private _RoadClassification_ClassifiedUnnumbered As String = Nothing
    Private _RoadClassification_Unclassified As String = Nothing
    Private _RoadClassification_NotClassified As String = Nothing
    Private _RoadClassification_Unknown As String = Nothing
    ''' <summary>
    ''' Same role as _RouteHierarchyFlags for RoadClassification. Its entries must match the
    ''' literals tested in GenerateRoutingExpression and SaveNamedExpression exactly, e.g.
    ''' "NotClassified" rather than the label "Not Classified".
    ''' </summary>
    Private _RoadClassificationFlags As List(Of String) = Nothing

    ''' <summary>
    ''' Form of way speeds. In the generated expression, TrafficIslandLink and EntranceOrExitWay
    ''' each cover more than one FormOfWay$ value.
    ''' </summary>
    Private _FormOfWay_SingleCarriageway As String = Nothing
    Private _FormOfWay_DualCarriageway As String = Nothing
    Private _FormOfWay_Roundabout As String = Nothing
    Private _FormOfWay_SlipRoad As String = Nothing
    Private _FormOfWay_ServiceRoad As String = Nothing
    Private _FormOfWay_EnclosedTrafficArea As String = Nothing
    Private _FormOfWay_TrafficIslandLink As String = Nothing
    Private _FormOfWay_EntranceOrExitWay As String = Nothing
    Private _FormOfWay_Track As String = Nothing
    Private _FormOfWay_GuidedBusway As String = Nothing
    Private _FormOfWay_SharedUseCarriageway As String = Nothing
    ''' <summary>
    ''' Same role as _RouteHierarchyFlags for FormOfWay; its default contents, set in
    ''' ReadFormOfWaySpeedsFromOptionsDatabase, leave out GuidedBusway.
    ''' </summary>
    Private _FormOfWayFlags As List(Of String) = Nothing

    ''' <summary>
    ''' Two-column table of display label and MPH text for the active scheme, rebuilt only by
    ''' GetSchemeSpeeds. Later speed edits, scheme changes or recalled configurations do not appear
    ''' in it until ReadSpeedsFromOptionsDatabase runs again.
    ''' </summary>
    Public SchemeSpeeds As DataTable = Nothing

    ''' <summary>
    ''' Stores only the Desktop and reads no settings, so the scheme, speeds, flag lists and
    ''' SchemeSpeeds all stay Nothing until ReadSpeedsFromOptionsDatabase is called.
    ''' </summary>
    Sub New(Desktop As Desktop)
        _sis = Desktop
    End Sub
    ''' <summary>
    ''' Loads all state from the profile in a fixed order. The scheme comes first because
    ''' GetSchemeSpeeds names its column after it and picks its rows by it. The three speed readers
    ''' run before GetSchemeSpeeds so the table rows carry loaded speeds rather than Nothing. All
    ''' three schemes are loaded even though only one is active, so switching Scheme later finds its
    ''' speeds and flags ready.
    ''' </summary>
    Public Sub ReadSpeedsFromOptionsDatabase()
        ' "RouteHierarchy" is passed as the default scheme. An unrecognised stored name is not
        ' caught here; it makes GetSchemeSpeeds throw at the end of this method, after every speed
        ' and flag list has already been loaded.
        _Scheme = _sis.GetProfileStr("RoutingTools::Highways::Schema$", "RouteHierarchy")
        ReadRoadClassificationSpeedsFromOptionsDatabase()
        ReadRouteHierarchySpeedsFromOptionsDatabase()
        ReadFormOfWaySpeedsFromOptionsDatabase()
        GetSchemeSpeeds()
    End Sub

    ''' <summary>
    ''' Replaces SchemeSpeeds with a new table on each call, so anything still holding the previous
    ''' table keeps the old rows. Rows are added positionally: the first value fills the
    ''' scheme-named label column and the second fills MPH.
    ''' </summary>
    Private Sub GetSchemeSpeeds()
        SchemeSpeeds = New DataTable()

        ' The label column is named after the scheme text itself, e.g. "FormOfWay", so a grid
        ' bound to the table shows the scheme name as that header.
        Dim ColScheme As New DataColumn(_Scheme, GetType(String))
        Dim ColSpeed As New DataColumn("MPH", GetType(String))
        SchemeSpeeds.Columns.Add(ColScheme)
        SchemeSpeeds.Columns.Add(ColSpeed)
        ' Every category of the scheme is listed, whether or not its flag is selected, so the
        ' table shows all editable speeds rather than only those that reach the expression.
        Select Case _Scheme
            Case "RoadClassification"
                SchemeSpeeds.Rows.Add("Motorway", _RoadClassification_Motorway)
                SchemeSpeeds.Rows.Add("A Road", _RoadClassification_ARoad)
                SchemeSpeeds.Rows.Add("B Road", _RoadClassification_BRoad)
                SchemeSpeeds.Rows.Add("Classified Unnumbered", _RoadClassification_ClassifiedUnnumbered)
                SchemeSpeeds.Rows.Add("Unclassified", _RoadClassification_Unclassified)
                SchemeSpeeds.Rows.Add("Not Classified", _RoadClassification_NotClassified)
                SchemeSpeeds.Rows.Add("Unknown", _RoadClassification_Unknown)
            Case "RouteHierarchy"
                ' These labels use the same spaced text as the RouteHierarchy$ values tested in
                ' GenerateRoutingExpression, e.g. "A Road Primary". The flag keys used elsewhere
                ' drop the spaces.
                SchemeSpeeds.Rows.Add("Motorway", _RouteHierarchy_Motorway)
                SchemeSpeeds.Rows.Add("A Road Primary", _RouteHierarchy_ARoadPrimary)
                SchemeSpeeds.Rows.Add("A Road", _RouteHierarchy_ARoad)
                SchemeSpeeds.Rows.Add("B Road Primary", _RouteHierarchy_BRoadPrimary)
                SchemeSpeeds.Rows.Add("B Road", _RouteHierarchy_BRoad)
                SchemeSpeeds.Rows.Add("Minor Road", _RouteHierarchy_MinorRoad)
                SchemeSpeeds.Rows.Add("Local Road", _RouteHierarchy_LocalRoad)
                SchemeSpeeds.Rows.Add("Local Access Road", _RouteHierarchy_LocalAccessRoad)
                SchemeSpeeds.Rows.Add("Restricted Local Access Road", _RouteHierarchy_RestrictedLocalAccessRoad)
                SchemeSpeeds.Rows.Add("Secondary Access Road", _RouteHierarchy_SecondaryAccessRoad)
                SchemeSpeeds.Rows.Add("Restricted Secondary Access Road", _RouteHierarchy_RestrictedSecondaryAccessRoad)
            Case "FormOfWay"
                ' Dual Carriageway is listed ahead of Single Carriageway here, unlike the field
                ' order; only the row order shown to the user depends on this.
                SchemeSpeeds.Rows.Add("Dual Carriageway", _FormOfWay_DualCarriageway)
                SchemeSpeeds.Rows.Add("Single Carriageway", _FormOfWay_SingleCarriageway)
                SchemeSpeeds.Rows.Add("Roundabout", _FormOfWay_Roundabout)
                SchemeSpeeds.Rows.Add("Slip Road", _FormOfWay_SlipRoad)
                SchemeSpeeds.Rows.Add("Service Road", _FormOfWay_ServiceRoad)
                SchemeSpeeds.Rows.Add("Enclosed Traffic Area", _FormOfWay_EnclosedTrafficArea)
                SchemeSpeeds.Rows.Add("Traffic Island Link", _FormOfWay_TrafficIslandLink)
                SchemeSpeeds.Rows.Add("Entrance Or Exit Way", _FormOfWay_EntranceOrExitWay)
                SchemeSpeeds.Rows.Add("Track", _FormOfWay_Track)
                SchemeSpeeds.Rows.Add("Guided Busway", _FormOfWay_GuidedBusway)
                SchemeSpeeds.Rows.Add("Shared Use Carriageway", _FormOfWay_SharedUseCarriageway)
            ' Any other scheme text throws after both columns have been added but before any row,
            ' so SchemeSpeeds is left as an empty two-column table.
            Case Else
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", _Scheme))
        End Select
    End Sub
    ''' <summary>
    ''' Reads the seven RoadClassification speeds and that scheme's flag list. The second argument
    ''' of each GetProfileStr call is the default text, e.g. "70" for Motorway and A Road, "60" for
    ''' B Road and "20" for the three unclassified kinds.
    ''' </summary>
    Private Sub ReadRoadClassificationSpeedsFromOptionsDatabase()
        _RoadClassification_Motorway = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::Motorway$", "70")
        _RoadClassification_ARoad = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::ARoad$", "70")
        _RoadClassification_BRoad = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::BRoad$", "60")
        _RoadClassification_ClassifiedUnnumbered = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::ClassifiedUnnumbered$", "30")
        _RoadClassification_Unclassified = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::Unclassified$", "20")
        _RoadClassification_NotClassified = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::NotClassified$", "20")
        _RoadClassification_Unknown = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::Unknown$", "20")
        ' The default selects all seven categories, so on a fresh profile every RoadClassification
        ' value gets a WHEN line in the expression.
        Dim UsageFlags As String = _sis.GetProfileStr("RoutingTools::Highways::RoadClassification::UsageFlags$", "Motorway,ARoad,BRoad,ClassifiedUnnumbered,Unclassified,NotClassified,Unknown")
        ' Splits on commas without trimming, so a stored "Motorway, ARoad" yields " ARoad", which
        ' no Contains test matches. An empty stored string yields a one-item list holding an empty
        ' entry, so the list is not empty straight after a read. The Select projection passes each
        ' piece through unchanged.
        _RoadClassificationFlags = UsageFlags.Split(","c).Select(Function(val) val).ToList()
    End Sub
    ''' <summary>
    ''' Same pattern for the eleven RouteHierarchy speeds. Defaults run from "70" for Motorway and
    ''' both A Road categories down to "5" for the restricted and secondary access categories.
    ''' </summary>
    Private Sub ReadRouteHierarchySpeedsFromOptionsDatabase()
        _RouteHierarchy_Motorway = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::Motorway$", "70")
        _RouteHierarchy_ARoadPrimary = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::ARoadPrimary$", "70")
        _RouteHierarchy_ARoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::ARoad$", "70")
        _RouteHierarchy_BRoadPrimary = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::BRoadPrimary$", "60")
        _RouteHierarchy_BRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::BRoad$", "60")
        _RouteHierarchy_MinorRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::MinorRoad$", "30")
        _RouteHierarchy_LocalRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::LocalRoad$", "20")
        _RouteHierarchy_LocalAccessRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::LocalAccessRoad$", "20")
        _RouteHierarchy_RestrictedLocalAccessRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::RestrictedLocalAccessRoad$", "5")
        _RouteHierarchy_SecondaryAccessRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::SecondaryAccessRoad$", "5")
        _RouteHierarchy_RestrictedSecondaryAccessRoad = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::RestrictedSecondaryAccessRoad$", "5")
        ' The default selects all eleven RouteHierarchy categories.
        Dim UsageFlags As String = _sis.GetProfileStr("RoutingTools::Highways::RouteHierarchy::UsageFlags$", "Motorway,ARoadPrimary,ARoad,BRoadPrimary,BRoad,MinorRoad,LocalRoad,LocalAccessRoad,RestrictedLocalAccessRoad,SecondaryAccessRoad,RestrictedSecondaryAccessRoad")
        ' Same split rules as the RoadClassification reader: pieces are not trimmed, and an empty
        ' stored value gives one empty entry.
        _RouteHierarchyFlags = UsageFlags.Split(","c).Select(Function(val) val).ToList()
    End Sub

    ''' <summary>
    ''' Reads the eleven FormOfWay speeds. Its default flag list holds ten names and omits
    ''' GuidedBusway, so GuidedBusway gets a WHEN line only after UpdateFlag or a recalled
    ''' configuration adds it.
    ''' </summary>
    Private Sub ReadFormOfWaySpeedsFromOptionsDatabase()
        _FormOfWay_SingleCarriageway = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::SingleCarriageway$", "60")
        _FormOfWay_DualCarriageway = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::DualCarriageway$", "70")
        _FormOfWay_SlipRoad = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::SlipRoad$", "30")
        _FormOfWay_ServiceRoad = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::ServiceRoad$", "20")
        _FormOfWay_Roundabout = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::Roundabout$", "20")
        _FormOfWay_EnclosedTrafficArea = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::EnclosedTrafficArea$", "15")
        _FormOfWay_TrafficIslandLink = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::TrafficIslandLink$", "20")
        _FormOfWay_EntranceOrExitWay = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::EntranceOrExitWay$", "10")
        _FormOfWay_Track = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::Track$", "10")
        _FormOfWay_GuidedBusway = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::GuidedBusway$", "30")
        _FormOfWay_SharedUseCarriageway = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::SharedUseCarriageway$", "5")
        Dim UsageFlags As String = _sis.GetProfileStr("RoutingTools::Highways::FormOfWay::UsageFlags$", "SingleCarriageway,DualCarriageway,Roundabout,SlipRoad,ServiceRoad,EnclosedTrafficArea,TrafficIslandLink,EntranceOrExitWay,Track,SharedUseCarriageway")
        ' Same split rules as the other two readers; a stored list that includes GuidedBusway
        ' keeps it.
        _FormOfWayFlags = UsageFlags.Split(","c).Select(Function(val) val).ToList()
    End Sub
    ''' <summary>
    ''' Writes the scheme, every speed and all three flag lists, not only those of the active
    ''' scheme. The flag lists must already be loaded by ReadSpeedsFromOptionsDatabase, because each
    ''' helper reads Count on its list.
    ''' </summary>
    Public Sub WriteSpeedsToOptionsDatabase()
        ' Also persists a scheme set by RecallSpeedsFromSavedConfig, which assigns _Scheme without
        ' writing it to the profile.
        _sis.SetProfileStr("RoutingTools::Highways::Schema$", _Scheme)
        WriteRoadClassificationSpeedsToOptionsDatabase()
        WriteRouteHierarchySpeedsToOptionsDatabase()
        WriteFormOfWaySpeedsToOptionsDatabase()
    End Sub

    ''' <summary>
    ''' Uses the same keys as ReadRoadClassificationSpeedsFromOptionsDatabase, so each value written
    ''' here is the one that reader fetches next time.
    ''' </summary>
    Private Sub WriteRoadClassificationSpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::Motorway$", _RoadClassification_Motorway)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::ARoad$", _RoadClassification_ARoad)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::BRoad$", _RoadClassification_BRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::ClassifiedUnnumbered$", _RoadClassification_ClassifiedUnnumbered)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::Unclassified$", _RoadClassification_Unclassified)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::NotClassified$", _RoadClassification_NotClassified)
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::Unknown$", _RoadClassification_Unknown)
        ' An empty list is stored as an empty string. The next read turns that into a list with
        ' one empty entry, which GenerateRoutingExpression then rejects through its WHEN check.
        Dim UsageFlags As String = ""
        If _RoadClassificationFlags.Count > 0 Then
            ' Joining with "," mirrors the Split in the reader; e.g. a list of Motorway and ARoad
            ' is stored as "Motorway,ARoad" and read back as the same two entries.
            UsageFlags = String.Join(",", _RoadClassificationFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::Highways::RoadClassification::UsageFlags$", UsageFlags)
    End Sub

    ''' <summary>
    ''' Same pattern as the RoadClassification writer for the eleven RouteHierarchy keys and that
    ''' scheme's flag list.
    ''' </summary>
    Private Sub WriteRouteHierarchySpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::Motorway$", _RouteHierarchy_Motorway)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::ARoadPrimary$", _RouteHierarchy_ARoadPrimary)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::ARoad$", _RouteHierarchy_ARoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::BRoadPrimary$", _RouteHierarchy_BRoadPrimary)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::BRoad$", _RouteHierarchy_BRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::MinorRoad$", _RouteHierarchy_MinorRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::LocalRoad$", _RouteHierarchy_LocalRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::LocalAccessRoad$", _RouteHierarchy_LocalAccessRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::RestrictedLocalAccessRoad$", _RouteHierarchy_RestrictedLocalAccessRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::SecondaryAccessRoad$", _RouteHierarchy_SecondaryAccessRoad)
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::RestrictedSecondaryAccessRoad$", _RouteHierarchy_RestrictedSecondaryAccessRoad)
        Dim UsageFlags As String = ""
        If _RouteHierarchyFlags.Count > 0 Then
            ' Entries are joined in list order, which can differ from the default order after
            ' UpdateFlag appends or a recall replaces the list.
            UsageFlags = String.Join(",", _RouteHierarchyFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::Highways::RouteHierarchy::UsageFlags$", UsageFlags)
    End Sub

    ''' <summary>
    ''' Same pattern for FormOfWay. The flag list is saved as it stands, so a GuidedBusway flag
    ''' added in memory survives the next read.
    ''' </summary>
    Private Sub WriteFormOfWaySpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::SingleCarriageway$", _FormOfWay_SingleCarriageway)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::DualCarriageway$", _FormOfWay_DualCarriageway)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::SlipRoad$", _FormOfWay_SlipRoad)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::ServiceRoad$", _FormOfWay_ServiceRoad)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::Roundabout$", _FormOfWay_Roundabout)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::EnclosedTrafficArea$", _FormOfWay_EnclosedTrafficArea)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::TrafficIslandLink$", _FormOfWay_TrafficIslandLink)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::EntranceOrExitWay$", _FormOfWay_EntranceOrExitWay)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::Track$", _FormOfWay_Track)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::GuidedBusway$", _FormOfWay_GuidedBusway)
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::SharedUseCarriageway$", _FormOfWay_SharedUseCarriageway)
        Dim UsageFlags As String = ""
        If _FormOfWayFlags.Count > 0 Then
            UsageFlags = String.Join(",", _FormOfWayFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::Highways::FormOfWay::UsageFlags$", UsageFlags)
    End Sub
    ''' <summary>
    ''' Setting Scheme writes it to the profile at once, unlike the speed properties, which change
    ''' only memory until WriteSpeedsToOptionsDatabase runs. The value is not checked, and
    ''' SchemeSpeeds is not rebuilt, so the table keeps the previous scheme's rows.
    ''' </summary>
    Public Property Scheme() As String
        Get
            Return _Scheme
        End Get
        Set(ByVal value As String)
            _Scheme = value
            ' An unrecognised value is stored as given and later makes GetSchemeSpeeds or
            ' GenerateRoutingExpression throw.
            _sis.SetProfileStr("RoutingTools::Highways::Schema$", _Scheme)
        End Set
    End Property

    ''' <summary>
    ''' Scans the RoadClassification list with VB string equality and stops at the first match, so
    ''' the result is the same as a membership test. It throws if the list is still Nothing. Keys
    ''' are camel-case flag names such as "ClassifiedUnnumbered", not display labels.
    ''' </summary>
    Public Function RoadClassificationFlagsContains(value As String) As Boolean
        Dim contains As Boolean = False

        For Each Flag As String In _RoadClassificationFlags
            If Flag = value Then
                contains = True
                Exit For
            End If
        Next

        Return contains
    End Function

    ''' <summary>
    ''' Same scan over the RouteHierarchy list; UpdateFlag uses it to avoid adding a flag twice.
    ''' </summary>
    Public Function RouteHierarchyFlagsContains(value As String) As Boolean
        Dim contains As Boolean = False

        For Each Flag As String In _RouteHierarchyFlags
            If Flag = value Then
                contains = True
                Exit For
            End If
        Next

        Return contains
    End Function

    ''' <summary>
    ''' Same scan over the FormOfWay list, with the same need for the list to be loaded first.
    ''' </summary>
    Public Function FormOfWayFlagsContains(value As String) As Boolean
        Dim contains As Boolean = False

        For Each Flag As String In _FormOfWayFlags
            If Flag = value Then
                contains = True
                Exit For
            End If
        Next

        Return contains
    End Function

    ''' <summary>
    ''' Sets one speed in memory only. Scheme and Flag are matched against the camel-case keys used
    ''' by the flag lists. A blank Flag, an unknown scheme or an unknown flag changes nothing and
    ''' raises no error. The Scheme parameter shadows the property, so this can update a scheme
    ''' other than the active one.
    ''' </summary>
    Public Sub UpdateSpeed(Scheme As String, Flag As String, Speed As String)

        ' Speed is stored without checks. Because it is later pasted after THEN, text like "45"
        ' works but "45 mph" does not form a number in the expression.
        If Not String.IsNullOrWhiteSpace(Flag) Then
            Select Case Scheme
                Case "RoadClassification"
                    Select Case Flag
                        Case "Motorway"
                            _RoadClassification_Motorway = Speed
                        Case "ARoad"
                            _RoadClassification_ARoad = Speed
                        Case "BRoad"
                            _RoadClassification_BRoad = Speed
                        Case "ClassifiedUnnumbered"
                            _RoadClassification_ClassifiedUnnumbered = Speed
                        Case "Unclassified"
                            _RoadClassification_Unclassified = Speed
                        Case "NotClassified"
                            _RoadClassification_NotClassified = Speed
                        Case "Unknown"
                            _RoadClassification_Unknown = Speed
                    End Select

                ' Keys here are the RouteHierarchy flag names, e.g. "BRoadPrimary", matching the
                ' entries of _RouteHierarchyFlags rather than the spaced table labels.
                Case "RouteHierarchy"
                    Select Case Flag
                        Case "Motorway"
                            _RouteHierarchy_Motorway = Speed
                        Case "ARoadPrimary"
                            _RouteHierarchy_ARoadPrimary = Speed
                        Case "ARoad"
                            _RouteHierarchy_ARoad = Speed
                        Case "BRoadPrimary"
                            _RouteHierarchy_BRoadPrimary = Speed
                        Case "BRoad"
                            _RouteHierarchy_BRoad = Speed
                        Case "MinorRoad"
                            _RouteHierarchy_MinorRoad = Speed
                        Case "LocalRoad"
                            _RouteHierarchy_LocalRoad = Speed
                        Case "LocalAccessRoad"
                            _RouteHierarchy_LocalAccessRoad = Speed
                        Case "RestrictedLocalAccessRoad"
                            _RouteHierarchy_RestrictedLocalAccessRoad = Speed
                        Case "SecondaryAccessRoad"
                            _RouteHierarchy_SecondaryAccessRoad = Speed
                        Case "RestrictedSecondaryAccessRoad"
                            _RouteHierarchy_RestrictedSecondaryAccessRoad = Speed
                    End Select

                ' FormOfWay keys; a single TrafficIslandLink or EntranceOrExitWay speed feeds
                ' several WHEN values in the generated expression.
                Case "FormOfWay"
                    Select Case Flag
                        Case "SingleCarriageway"
                            _FormOfWay_SingleCarriageway = Speed
                        Case "DualCarriageway"
                            _FormOfWay_DualCarriageway = Speed
                        Case "SlipRoad"
                            _FormOfWay_SlipRoad = Speed
                        Case "Roundabout"
                            _FormOfWay_Roundabout = Speed
                        Case "ServiceRoad"
                            _FormOfWay_ServiceRoad = Speed
                        Case "EnclosedTrafficArea"
                            _FormOfWay_EnclosedTrafficArea = Speed
                        Case "TrafficIslandLink"
                            _FormOfWay_TrafficIslandLink = Speed
                        Case "EntranceOrExitWay"
                            _FormOfWay_EntranceOrExitWay = Speed
                        Case "Track"
                            _FormOfWay_Track = Speed
                        Case "GuidedBusway"
                            _FormOfWay_GuidedBusway = Speed
                        Case "SharedUseCarriageway"
                            _FormOfWay_SharedUseCarriageway = Speed
                    End Select

            End Select
        End If

    End Sub
    ''' <summary>
    ''' Adds or removes a flag in the named scheme's list, which decides whether that category gets
    ''' a WHEN line and is included in saved configurations. Blank flags and unknown schemes are
    ''' ignored, and nothing is written to the profile. Unknown flag names are added as given; they
    ''' count toward flagsCount but produce no WHEN line.
    ''' </summary>
    Public Sub UpdateFlag(Scheme As String, Flag As String, UseInExpression As Boolean)

        If Not String.IsNullOrWhiteSpace(Flag) Then

            Select Case Scheme
                Case "RoadClassification"
                    If UseInExpression Then
                        ' The Contains check keeps additions free of duplicates, e.g. adding
                        ' "ARoad" twice leaves one entry.
                        If Not RoadClassificationFlagsContains(Flag) Then
                            _RoadClassificationFlags.Add(Flag)
                        End If
                    Else
                        ' List.Remove takes out only the first occurrence and does nothing if the
                        ' flag is absent, so a duplicate loaded from the profile needs one call
                        ' per copy.
                        _RoadClassificationFlags.Remove(Flag)
                    End If
                Case "RouteHierarchy"
                    If UseInExpression Then
                        If Not RouteHierarchyFlagsContains(Flag) Then
                            _RouteHierarchyFlags.Add(Flag)
                        End If
                    Else
                        ' Same single-occurrence removal for the RouteHierarchy list.
                        _RouteHierarchyFlags.Remove(Flag)
                    End If
                Case "FormOfWay"
                    If UseInExpression Then
                        If Not FormOfWayFlagsContains(Flag) Then
                            _FormOfWayFlags.Add(Flag)
                        End If
                    Else
                        ' Same single-occurrence removal for the FormOfWay list.
                        _FormOfWayFlags.Remove(Flag)
                    End If
            End Select

        End If

    End Sub
    ''' <summary>
    ''' Plain accessors over the RouteHierarchy speed fields. Setting one changes memory only; the
    ''' profile sees the change after WriteSpeedsToOptionsDatabase, and SchemeSpeeds after a fresh
    ''' read.
    ''' </summary>
    Public Property RouteHierarchy_Motorway() As String
        Get
            Return _RouteHierarchy_Motorway
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_Motorway = value
        End Set
    End Property

    Public Property RouteHierarchy_ARoadPrimary() As String
        Get
            Return _RouteHierarchy_ARoadPrimary
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_ARoadPrimary = value
        End Set
    End Property

    Public Property RouteHierarchy_ARoad() As String
        Get
            Return _RouteHierarchy_ARoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_ARoad = value
        End Set
    End Property

    Public Property RouteHierarchy_BRoadPrimary() As String
        Get
            Return _RouteHierarchy_BRoadPrimary
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_BRoadPrimary = value
        End Set
    End Property

    Public Property RouteHierarchy_BRoad() As String
        Get
            Return _RouteHierarchy_BRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_BRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_MinorRoad() As String
        Get
            Return _RouteHierarchy_MinorRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_MinorRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_LocalRoad() As String
        Get
            Return _RouteHierarchy_LocalRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_LocalRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_LocalAccessRoad() As String
        Get
            Return _RouteHierarchy_LocalAccessRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_LocalAccessRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_RestrictedLocalAccessRoad() As String
        Get
            Return _RouteHierarchy_RestrictedLocalAccessRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_RestrictedLocalAccessRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_SecondaryAccessRoad() As String
        Get
            Return _RouteHierarchy_SecondaryAccessRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_SecondaryAccessRoad = value
        End Set
    End Property

    Public Property RouteHierarchy_RestrictedSecondaryAccessRoad() As String
        Get
            Return _RouteHierarchy_RestrictedSecondaryAccessRoad
        End Get
        Set(ByVal value As String)
            _RouteHierarchy_RestrictedSecondaryAccessRoad = value
        End Set
    End Property
    ''' <summary>
    ''' Plain accessors over the RoadClassification speed fields, with the same memory-only effect
    ''' as the RouteHierarchy properties.
    ''' </summary>
    Public Property RoadClassification_Motorway() As String
        Get
            Return _RoadClassification_Motorway
        End Get
        Set(ByVal value As String)
            _RoadClassification_Motorway = value
        End Set
    End Property

    Public Property RoadClassification_ARoad() As String
        Get
            Return _RoadClassification_ARoad
        End Get
        Set(ByVal value As String)
            _RoadClassification_ARoad = value
        End Set
    End Property

    Public Property RoadClassification_BRoad() As String
        Get
            Return _RoadClassification_BRoad
        End Get
        Set(ByVal value As String)
            _RoadClassification_BRoad = value
        End Set
    End Property

    Public Property RoadClassification_ClassifiedUnnumbered() As String
        Get
            Return _RoadClassification_ClassifiedUnnumbered
        End Get
        Set(ByVal value As String)
            _RoadClassification_ClassifiedUnnumbered = value
        End Set
    End Property

    Public Property RoadClassification_Unclassified() As String
        Get
            Return _RoadClassification_Unclassified
        End Get
        Set(ByVal value As String)
            _RoadClassification_Unclassified = value
        End Set
    End Property

    Public Property RoadClassification_NotClassified() As String
        Get
            Return _RoadClassification_NotClassified
        End Get
        Set(ByVal value As String)
            _RoadClassification_NotClassified = value
        End Set
    End Property

    Public Property RoadClassification_Unknown() As String
        Get
            Return _RoadClassification_Unknown
        End Get
        Set(ByVal value As String)
            _RoadClassification_Unknown = value
        End Set
    End Property
    ''' <summary>
    ''' Plain accessors over the FormOfWay speed fields. The TrafficIslandLink and EntranceOrExitWay
    ''' values each drive more than one WHEN line.
    ''' </summary>
    Public Property FormOfWay_SingleCarriageway() As String
        Get
            Return _FormOfWay_SingleCarriageway
        End Get
        Set(ByVal value As String)
            _FormOfWay_SingleCarriageway = value
        End Set
    End Property

    Public Property FormOfWay_DualCarriageway() As String
        Get
            Return _FormOfWay_DualCarriageway
        End Get
        Set(ByVal value As String)
            _FormOfWay_DualCarriageway = value
        End Set
    End Property

    Public Property FormOfWay_Roundabout() As String
        Get
            Return _FormOfWay_Roundabout
        End Get
        Set(ByVal value As String)
            _FormOfWay_Roundabout = value
        End Set
    End Property

    Public Property FormOfWay_SlipRoad() As String
        Get
            Return _FormOfWay_SlipRoad
        End Get
        Set(ByVal value As String)
            _FormOfWay_SlipRoad = value
        End Set
    End Property

    Public Property FormOfWay_ServiceRoad() As String
        Get
            Return _FormOfWay_ServiceRoad
        End Get
        Set(ByVal value As String)
            _FormOfWay_ServiceRoad = value
        End Set
    End Property

    Public Property FormOfWay_EnclosedTrafficArea() As String
        Get
            Return _FormOfWay_EnclosedTrafficArea
        End Get
        Set(ByVal value As String)
            _FormOfWay_EnclosedTrafficArea = value
        End Set
    End Property

    Public Property FormOfWay_TrafficIslandLink() As String
        Get
            Return _FormOfWay_TrafficIslandLink
        End Get
        Set(ByVal value As String)
            _FormOfWay_TrafficIslandLink = value
        End Set
    End Property

    Public Property FormOfWay_EntranceOrExitWay() As String
        Get
            Return _FormOfWay_EntranceOrExitWay
        End Get
        Set(ByVal value As String)
            _FormOfWay_EntranceOrExitWay = value
        End Set
    End Property

    Public Property FormOfWay_Track() As String
        Get
            Return _FormOfWay_Track
        End Get
        Set(ByVal value As String)
            _FormOfWay_Track = value
        End Set
    End Property

    Public Property FormOfWay_GuidedBusway() As String
        Get
            Return _FormOfWay_GuidedBusway
        End Get
        Set(ByVal value As String)
            _FormOfWay_GuidedBusway = value
        End Set
    End Property

    Public Property FormOfWay_SharedUseCarriageway() As String
        Get
            Return _FormOfWay_SharedUseCarriageway
        End Get
        Set(ByVal value As String)
            _FormOfWay_SharedUseCarriageway = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a travel-time expression for the active scheme: the segment length divided by a CASE
    ''' that maps each selected category value to its speed, then scaled by 60 / 1609.344. Since
    ''' 1609.344 is metres per mile, a _length# in metres gives minutes; e.g. 3218.688 at 30 mph
    ''' gives 3218.688 / 30 × 60 / 1609.344 = 4. Returns an empty string after a message box when
    ''' nothing usable is selected, and throws for an unknown scheme.
    ''' </summary>
    Public Function GenerateRoutingExpression() As String
        Dim expression As String = ""
        Dim flagsCount As Integer = 0
        ' The CASE gets no ELSE branch, so only the category values selected in the flag list map
        ' to a speed.
        Dim builder = New Text.StringBuilder("( _length# / CASE ")
        ' Each WHEN compares the attribute with a distinct literal, so the order of the WHEN lines
        ' does not change which speed a value gets. The {1} placeholder puts a newline before each
        ' WHEN.
        Select Case _Scheme
            Case "RoadClassification"
                flagsCount = _RoadClassificationFlags.Count
                If _RoadClassificationFlags.Contains("Unclassified") Then
                    ' The WHEN literals use spaced values ("B Road") while the Contains tests use
                    ' flag keys ("BRoad"); both must change together if a category is renamed.
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='Unclassified' THEN {0}", _RoadClassification_Unclassified, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("BRoad") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='B Road' THEN {0}", _RoadClassification_BRoad, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("ARoad") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='A Road' THEN {0}", _RoadClassification_ARoad, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("Motorway") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='Motorway' THEN {0}", _RoadClassification_Motorway, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("ClassifiedUnnumbered") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='Classified Unnumbered' THEN {0}", _RoadClassification_ClassifiedUnnumbered, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("NotClassified") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='Not Classified' THEN {0}", _RoadClassification_NotClassified, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("Unknown") Then
                    builder.AppendFormat("{1} WHEN RoadClassification$ ='Unknown' THEN {0}", _RoadClassification_Unknown, vbNewLine)
                End If

            Case "RouteHierarchy"
                flagsCount = _RouteHierarchyFlags.Count
                ' RouteHierarchy WHEN lines are always emitted in this fixed order, whatever order
                ' the names have in the flag list.
                If _RouteHierarchyFlags.Contains("LocalRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Local Road' THEN {0}", _RouteHierarchy_LocalRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("MinorRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Minor Road' THEN {0}", _RouteHierarchy_MinorRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("BRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='B Road' THEN {0}", _RouteHierarchy_BRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("ARoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='A Road' THEN {0}", _RouteHierarchy_ARoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("ARoadPrimary") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='A Road Primary' THEN {0}", _RouteHierarchy_ARoadPrimary, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("BRoadPrimary") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='B Road Primary' THEN {0}", _RouteHierarchy_BRoadPrimary, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("Motorway") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Motorway' THEN {0}", _RouteHierarchy_Motorway, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("LocalAccessRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Local Access Road' THEN {0}", _RouteHierarchy_LocalAccessRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("RestrictedLocalAccessRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Restricted Local Access Road' THEN {0}", _RouteHierarchy_RestrictedLocalAccessRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("SecondaryAccessRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Secondary Access Road' THEN {0}", _RouteHierarchy_SecondaryAccessRoad, vbNewLine)
                End If
                If _RouteHierarchyFlags.Contains("RestrictedSecondaryAccessRoad") Then
                    builder.AppendFormat("{1} WHEN RouteHierarchy$ ='Restricted Secondary Access Road' THEN {0}", _RouteHierarchy_RestrictedSecondaryAccessRoad, vbNewLine)
                End If

            Case "FormOfWay"
                flagsCount = _FormOfWayFlags.Count
                ' FormOfWay values are tested against the FormOfWay$ attribute with the same
                ' one-speed-per-flag rule, except for the two multi-value flags below.
                If _FormOfWayFlags.Contains("SingleCarriageway") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Single Carriageway' THEN {0}", _FormOfWay_SingleCarriageway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("DualCarriageway") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Dual Carriageway' THEN {0}", _FormOfWay_DualCarriageway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("SlipRoad") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Slip Road' THEN {0}", _FormOfWay_SlipRoad, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("Roundabout") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Roundabout' THEN {0}", _FormOfWay_Roundabout, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("ServiceRoad") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Service Road' THEN {0}", _FormOfWay_ServiceRoad, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("EnclosedTrafficArea") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Enclosed Traffic Area' THEN {0}", _FormOfWay_EnclosedTrafficArea, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("TrafficIslandLink") Then
                    ' One flag covers two FormOfWay$ values, and both get the Traffic Island Link
                    ' speed.
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Traffic Island Link' THEN {0}", _FormOfWay_TrafficIslandLink, vbNewLine)
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Traffic Island Link At Junction' THEN {0}", _FormOfWay_TrafficIslandLink, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("EntranceOrExitWay") Then
                    ' One flag emits three WHEN lines, so Entrance Way, Entrance Or Exit Way and
                    ' Exit Way share one speed. With only this flag selected, flagsCount is 1 but
                    ' three WHEN lines are written.
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Entrance Way' THEN {0}", _FormOfWay_EntranceOrExitWay, vbNewLine)
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Entrance Or Exit Way' THEN {0}", _FormOfWay_EntranceOrExitWay, vbNewLine)
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Exit Way' THEN {0}", _FormOfWay_EntranceOrExitWay, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("Track") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Track' THEN {0}", _FormOfWay_Track, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("GuidedBusway") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Guided Busway' THEN {0}", _FormOfWay_GuidedBusway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("SharedUseCarriageway") Then
                    builder.AppendFormat("{1} WHEN FormOfWay$ ='Shared Use Carriageway' THEN {0}", _FormOfWay_SharedUseCarriageway, vbNewLine)
                End If

            Case Else
                ' Thrown before the message box and before any check, so an unrecognised scheme
                ' surfaces as an exception rather than an empty string.
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", Scheme))

        End Select
        ' Example for RouteHierarchy with only Motorway selected at 70: "( _length# / CASE ", a
        ' newline, " WHEN RouteHierarchy$ ='Motorway' THEN 70", a newline, then " END ) * ( 60 /
        ' 1609.344)".
        builder.Append(vbNewLine)
        builder.Append(" END ) * ( 60 / 1609.344)")

        ' flagsCount is the size of the selected list, not the number of WHEN lines written, so
        ' the text is also checked for a WHEN line. A list whose only entries match no WHEN line
        ' is treated as nothing selected.
        If flagsCount > 0 AndAlso builder.ToString().Contains(" WHEN ") Then
            ' The full text, newlines included, is returned only when at least one WHEN line was
            ' written.
            expression = builder.ToString()
        Else
            ' The box reports the problem and the value from GetResult is discarded. The method
            ' then returns the empty string it started with, so callers must treat an empty result
            ' as nothing to run.
            Dim msgBox = New TopMostMessageBox("No routing categories selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "Routing Expression")
            msgBox.GetResult()
        End If

        Return expression
    End Function
    ''' <summary>
    ''' Stores the active scheme's selected flags and their current speeds under Name, inside the
    ''' serialised list kept at one profile key. An existing entry with the same name is dropped
    ''' first, so saving under that name replaces it and moves it to the end of the list, the order
    ''' UpdateSpeedComboList shows. Speeds of unselected categories are not saved.
    ''' </summary>
    Public Sub SaveNamedExpression(Name As String)

        ' The list is reread on every call, so entries deleted or saved since the last call are
        ' taken into account before this one is added.
        Dim s As String = _sis.GetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", "")
        Dim savedEpressions As SavedExpressions = New SavedExpressions(s)

        For Each e As Expression In savedEpressions.Expressions

            ' Only the first matching entry is removed. Exit For leaves the loop straight after
            ' Remove, so enumeration does not continue over the changed collection.
            If e.Name = Name Then
                savedEpressions.Expressions.Remove(e)
                Exit For
            End If

        Next

        Dim expression As Expression = New Expression()
        expression.Name = Name
        ' The scheme is stored with the entry so RecallSpeedsFromSavedConfig can switch back to
        ' it.
        expression.Scheme = _Scheme

        ' Flags are added in a fixed order per scheme, not the order of the flag list, and unknown
        ' or empty entries are never saved; e.g. a RoadClassification list of "" and "Motorway"
        ' saves only Motorway with its current speed.
        Select Case _Scheme
            Case "RoadClassification"
                If _RoadClassificationFlags.Contains("Unclassified") Then
                    expression.Flags.Add(New FlagAndSpeed("Unclassified", _RoadClassification_Unclassified))
                End If
                If _RoadClassificationFlags.Contains("BRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("BRoad", _RoadClassification_BRoad))
                End If
                If _RoadClassificationFlags.Contains("ARoad") Then
                    expression.Flags.Add(New FlagAndSpeed("ARoad", _RoadClassification_ARoad))
                End If
                If _RoadClassificationFlags.Contains("Motorway") Then
                    expression.Flags.Add(New FlagAndSpeed("Motorway", _RoadClassification_Motorway))
                End If
                If _RoadClassificationFlags.Contains("ClassifiedUnnumbered") Then
                    expression.Flags.Add(New FlagAndSpeed("ClassifiedUnnumbered", _RoadClassification_ClassifiedUnnumbered))
                End If
                If _RoadClassificationFlags.Contains("NotClassified") Then
                    expression.Flags.Add(New FlagAndSpeed("NotClassified", _RoadClassification_NotClassified))
                End If
                If _RoadClassificationFlags.Contains("Unknown") Then
                    expression.Flags.Add(New FlagAndSpeed("Unknown", _RoadClassification_Unknown))
                End If

            ' Each saved pair uses the camel-case flag key, which is what
            ' RecallSpeedsFromSavedConfig compares against when restoring speeds.
            Case "RouteHierarchy"
                If _RouteHierarchyFlags.Contains("LocalRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("LocalRoad", _RouteHierarchy_LocalRoad))
                End If
                If _RouteHierarchyFlags.Contains("MinorRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("MinorRoad", _RouteHierarchy_MinorRoad))
                End If
                If _RouteHierarchyFlags.Contains("BRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("BRoad", _RouteHierarchy_BRoad))
                End If
                If _RouteHierarchyFlags.Contains("ARoad") Then
                    expression.Flags.Add(New FlagAndSpeed("ARoad", _RouteHierarchy_ARoad))
                End If
                If _RouteHierarchyFlags.Contains("ARoadPrimary") Then
                    expression.Flags.Add(New FlagAndSpeed("ARoadPrimary", _RouteHierarchy_ARoadPrimary))
                End If
                If _RouteHierarchyFlags.Contains("BRoadPrimary") Then
                    expression.Flags.Add(New FlagAndSpeed("BRoadPrimary", _RouteHierarchy_BRoadPrimary))
                End If
                If _RouteHierarchyFlags.Contains("Motorway") Then
                    expression.Flags.Add(New FlagAndSpeed("Motorway", _RouteHierarchy_Motorway))
                End If
                If _RouteHierarchyFlags.Contains("LocalAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("LocalAccessRoad", _RouteHierarchy_LocalAccessRoad))
                End If
                If _RouteHierarchyFlags.Contains("RestrictedLocalAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("RestrictedLocalAccessRoad", _RouteHierarchy_RestrictedLocalAccessRoad))
                End If
                If _RouteHierarchyFlags.Contains("SecondaryAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("SecondaryAccessRoad", _RouteHierarchy_SecondaryAccessRoad))
                End If
                If _RouteHierarchyFlags.Contains("RestrictedSecondaryAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("RestrictedSecondaryAccessRoad", _RouteHierarchy_RestrictedSecondaryAccessRoad))
                End If
            Case "FormOfWay"
                If _FormOfWayFlags.Contains("SingleCarriageway") Then
                    expression.Flags.Add(New FlagAndSpeed("SingleCarriageway", _FormOfWay_SingleCarriageway))
                End If
                If _FormOfWayFlags.Contains("DualCarriageway") Then
                    expression.Flags.Add(New FlagAndSpeed("DualCarriageway", _FormOfWay_DualCarriageway))
                End If
                If _FormOfWayFlags.Contains("SlipRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("SlipRoad", _FormOfWay_SlipRoad))
                End If
                If _FormOfWayFlags.Contains("Roundabout") Then
                    expression.Flags.Add(New FlagAndSpeed("Roundabout", _FormOfWay_Roundabout))
                End If
                If _FormOfWayFlags.Contains("ServiceRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("ServiceRoad", _FormOfWay_ServiceRoad))
                End If
                If _FormOfWayFlags.Contains("EnclosedTrafficArea") Then
                    expression.Flags.Add(New FlagAndSpeed("EnclosedTrafficArea", _FormOfWay_EnclosedTrafficArea))
                End If
                ' TrafficIslandLink and EntranceOrExitWay are saved as a single pair each; the
                ' extra WHEN values are produced only when the expression is generated.
                If _FormOfWayFlags.Contains("TrafficIslandLink") Then
                    expression.Flags.Add(New FlagAndSpeed("TrafficIslandLink", _FormOfWay_TrafficIslandLink))
                End If
                If _FormOfWayFlags.Contains("EntranceOrExitWay") Then
                    expression.Flags.Add(New FlagAndSpeed("EntranceOrExitWay", _FormOfWay_EntranceOrExitWay))
                End If
                If _FormOfWayFlags.Contains("Track") Then
                    expression.Flags.Add(New FlagAndSpeed("Track", _FormOfWay_Track))
                End If
                If _FormOfWayFlags.Contains("GuidedBusway") Then
                    expression.Flags.Add(New FlagAndSpeed("GuidedBusway", _FormOfWay_GuidedBusway))
                End If
                If _FormOfWayFlags.Contains("SharedUseCarriageway") Then
                    expression.Flags.Add(New FlagAndSpeed("SharedUseCarriageway", _FormOfWay_SharedUseCarriageway))
                End If
            Case Else
                ' Thrown after the same-name entry was removed in memory but before anything is
                ' written, so the stored list stays as it was.
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", Scheme))
        End Select

        ' Appended after any same-name entry was removed, so names stay unique as long as every
        ' save goes through this method.
        savedEpressions.Expressions.Add(expression)

        Dim strSerialised As String = savedEpressions.Serialise()
        ' The whole list is rewritten as one string, replacing what was read at the start of the
        ' method.
        _sis.SetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", strSerialised)

    End Sub

    ''' <summary>
    ''' Refills the combo box with the saved configuration names in stored order. Clearing first
    ''' means repeated calls never duplicate names.
    ''' </summary>
    Public Sub UpdateSpeedComboList(cb As ComboBox)

        cb.Items.Clear()

        ' The saved list is read fresh from the profile, so the combo box reflects the latest save
        ' or delete from any caller that wrote the same key.
        Dim s As String = _sis.GetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", "")
        Dim savedEpressions As SavedExpressions = New SavedExpressions(s)

        For Each e As Expression In savedEpressions.Expressions
            cb.Items.Add(e.Name)
        Next

    End Sub
    ''' <summary>
    ''' Restores a saved configuration into memory. The active scheme becomes the saved one, that
    ''' scheme's flag list is replaced by the saved flags, and the saved speeds overwrite the
    ''' matching fields. Speeds not in the entry, and the other two schemes' lists, keep their
    ''' values. Nothing is written to the profile and SchemeSpeeds is not rebuilt;
    ''' WriteSpeedsToOptionsDatabase persists the result.
    ''' </summary>
    Public Sub RecallSpeedsFromSavedConfig(ConfigName As Object)

        Dim s As String = _sis.GetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", "")
        Dim savedExpressions As SavedExpressions = New SavedExpressions(s)
        For Each e As Expression In savedExpressions.Expressions

            ' ConfigName is an Object, so this comparison is late-bound. The loop has no Exit For,
            ' so if several entries share the name the last one processed wins, and a name with no
            ' match leaves all state unchanged.
            If e.Name = ConfigName Then

                ' Assigned to the field, bypassing the Scheme setter, so the profile's scheme key
                ' is not updated here.
                _Scheme = e.Scheme

                ' A saved scheme outside the three known names still replaces _Scheme but matches
                ' no case, leaving flags and speeds unchanged; the next GenerateRoutingExpression
                ' call then throws.
                Select Case _Scheme
                    Case "RoadClassification"
                        ' Clearing before adding leaves exactly the saved flags; e.g. an entry
                        ' holding only Motorway at 65 leaves a one-item list and sets the Motorway
                        ' speed to 65, while other speeds keep their values.
                        _RoadClassificationFlags.Clear()
                        For Each f As FlagAndSpeed In e.Flags
                            ' Every saved flag is added to the list, even one that matches none of
                            ' the speed tests below.
                            _RoadClassificationFlags.Add(CStr(f.Flag))
                            If f.Flag = "Unclassified" Then
                                _RoadClassification_Unclassified = f.Speed
                            End If
                            If f.Flag = "BRoad" Then
                                _RoadClassification_BRoad = f.Speed
                            End If
                            If f.Flag = "ARoad" Then
                                _RoadClassification_ARoad = f.Speed
                            End If
                            If f.Flag = "Motorway" Then
                                _RoadClassification_Motorway = f.Speed
                            End If
                            If f.Flag = "ClassifiedUnnumbered" Then
                                _RoadClassification_ClassifiedUnnumbered = f.Speed
                            End If
                            If f.Flag = "NotClassified" Then
                                _RoadClassification_NotClassified = f.Speed
                            End If
                            If f.Flag = "Unknown" Then
                                _RoadClassification_Unknown = f.Speed
                            End If
                        Next
                    Case "RouteHierarchy"
                        ' Same replace-then-restore steps for RouteHierarchy; categories absent
                        ' from the entry end up unselected but keep their current speeds.
                        _RouteHierarchyFlags.Clear()
                        For Each f As FlagAndSpeed In e.Flags
                            _RouteHierarchyFlags.Add(CStr(f.Flag))
                            If f.Flag = "LocalRoad" Then
                                _RouteHierarchy_LocalRoad = f.Speed
                            End If
                            If f.Flag = "MinorRoad" Then
                                _RouteHierarchy_MinorRoad = f.Speed
                            End If
                            If f.Flag = "BRoad" Then
                                _RouteHierarchy_BRoad = f.Speed
                            End If
                            If f.Flag = "ARoad" Then
                                _RouteHierarchy_ARoad = f.Speed
                            End If
                            If f.Flag = "ARoadPrimary" Then
                                _RouteHierarchy_ARoadPrimary = f.Speed
                            End If
                            If f.Flag = "BRoadPrimary" Then
                                _RouteHierarchy_BRoadPrimary = f.Speed
                            End If
                            If f.Flag = "Motorway" Then
                                _RouteHierarchy_Motorway = f.Speed
                            End If
                            If f.Flag = "LocalAccessRoad" Then
                                _RouteHierarchy_LocalAccessRoad = f.Speed
                            End If
                            If f.Flag = "RestrictedLocalAccessRoad" Then
                                _RouteHierarchy_RestrictedLocalAccessRoad = f.Speed
                            End If
                            If f.Flag = "SecondaryAccessRoad" Then
                                _RouteHierarchy_SecondaryAccessRoad = f.Speed
                            End If
                            If f.Flag = "RestrictedSecondaryAccessRoad" Then
                                _RouteHierarchy_RestrictedSecondaryAccessRoad = f.Speed
                            End If
                        Next
                    Case "FormOfWay"
                        ' Same replace-then-restore steps for FormOfWay, so a saved GuidedBusway
                        ' flag is selected again even though the default list omits it.
                        _FormOfWayFlags.Clear()
                        For Each f As FlagAndSpeed In e.Flags
                            _FormOfWayFlags.Add(CStr(f.Flag))
                            If f.Flag = "SingleCarriageway" Then
                                _FormOfWay_SingleCarriageway = f.Speed
                            End If
                            If f.Flag = "DualCarriageway" Then
                                _FormOfWay_DualCarriageway = f.Speed
                            End If
                            If f.Flag = "SlipRoad" Then
                                _FormOfWay_SlipRoad = f.Speed
                            End If
                            If f.Flag = "Roundabout" Then
                                _FormOfWay_Roundabout = f.Speed
                            End If
                            If f.Flag = "ServiceRoad" Then
                                _FormOfWay_ServiceRoad = f.Speed
                            End If
                            If f.Flag = "EnclosedTrafficArea" Then
                                _FormOfWay_EnclosedTrafficArea = f.Speed
                            End If
                            If f.Flag = "TrafficIslandLink" Then
                                _FormOfWay_TrafficIslandLink = f.Speed
                            End If
                            If f.Flag = "EntranceOrExitWay" Then
                                _FormOfWay_EntranceOrExitWay = f.Speed
                            End If
                            If f.Flag = "Track" Then
                                _FormOfWay_Track = f.Speed
                            End If
                            If f.Flag = "GuidedBusway" Then
                                _FormOfWay_GuidedBusway = f.Speed
                            End If
                            If f.Flag = "SharedUseCarriageway" Then
                                _FormOfWay_SharedUseCarriageway = f.Speed
                            End If
                        Next
                End Select

            End If

        Next

    End Sub

    ''' <summary>
    ''' Removes the first entry whose name equals Name and rewrites the stored list. If no entry
    ''' matches, the list is still re-serialised and written back. Leaving the loop right after
    ''' Remove avoids continuing enumeration over the changed collection.
    ''' </summary>
    Public Sub DeleteNamedExpression(Name As String)
        Dim s As String = _sis.GetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", "")
        Dim savedEpressions As SavedExpressions = New SavedExpressions(s)

        For Each e As Expression In savedEpressions.Expressions

            If e.Name = Name Then
                savedEpressions.Expressions.Remove(e)
                Exit For
            End If

        Next

        Dim strSerialised As String = savedEpressions.Serialise()
        ' The whole list is rewritten in one string, so the next UpdateSpeedComboList call no
        ' longer shows the deleted name.
        _sis.SetProfileStr("RoutingTools::Highways::SavedSpeedConfigurations$", strSerialised)
    End Sub

End Class
