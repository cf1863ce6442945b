' Holds road speeds, as miles-per-hour text, for three ways of grouping roads: classification,
' function and form of way. It loads them from the desktop's profile strings and saves them back,
' and it turns the active scheme into a travel-time routing expression.
' ReadSpeedsFromOptionsDatabase must run before anything else, because it fills every speed field,
' builds the three flag lists (Nothing until then) and builds SchemeSpeeds for the active scheme.
' Callers then change speeds and flags through UpdateSpeed, UpdateFlag and the properties, and
' persist them with WriteSpeedsToOptionsDatabase or as named configurations.
' GenerateRoutingExpression and SaveNamedExpression read only the flags and speeds of the scheme
' that _Scheme names.
Imports Talbenor.SIS.GisLink.Library
Public Class SpeedOpenRoads
    ''' <summary>
    ''' Desktop handle used for every profile read and write in this class; it is set once, in the
    ''' constructor.
    ''' </summary>
    Private _sis As Desktop = Nothing
    ''' <summary>
    ''' Active scheme. The code recognises only "RoadClassificationValue", "RoadFunctionValue" and
    ''' "FormOfWayValue"; any other value makes GetSchemeSpeeds, GenerateRoutingExpression and
    ''' SaveNamedExpression throw.
    ''' </summary>
    Private _Scheme As String = Nothing
    ''' <summary>
    ''' Speeds are kept as strings exactly as read from the profile or passed in, and they are
    ''' copied into the routing expression as text with no numeric conversion, so "70" becomes "THEN
    ''' 70".
    ''' </summary>
    Private _RoadFunction_Motorway As String = Nothing
    Private _RoadFunction_ARoad As String = Nothing
    Private _RoadFunction_BRoad As String = Nothing
    Private _RoadFunction_MinorRoad As String = Nothing
    Private _RoadFunction_LocalRoad As String = Nothing
    Private _RoadFunction_LocalAccessRoad As String = Nothing
    Private _RoadFunction_RestrictedLocalAccessRoad As String = Nothing
    Private _RoadFunction_SecondaryAccessRoad As String = Nothing
    ''' <summary>
    ''' Road-function categories to include in the expression. Entries use the no-space keys such as
    ''' "ARoad", not the display names such as "A Road" that GetSchemeSpeeds writes to the table.
    ''' </summary>
    Private _RoadFunctionFlags As List(Of String) = Nothing
    Private _RoadClassification_Motorway As String = Nothing
    Private _RoadClassification_ARoad As String = Nothing
    Private _RoadClassification_BRoad As String = Nothing
    Private _RoadClassification_ClassifiedUnnumbered As String = Nothing
    Private _RoadClassification_Unclassified As String = Nothing
    Private _RoadClassification_NotClassified As String = Nothing
    Private _RoadClassification_Unknown As String = Nothing
    ''' <summary>
    ''' Road-classification categories to include in the expression, keyed the same no-space way as
    ''' the road-function list.
    ''' </summary>
    Private _RoadClassificationFlags As List(Of String) = Nothing
    Private _FormOfWay_SingleCarriageway As String = Nothing
    Private _FormOfWay_DualCarriageway As String = Nothing
    Private _FormOfWay_SlipRoad As String = Nothing
    Private _FormOfWay_Roundabout As String = Nothing
    Private _FormOfWay_GuidedBusway As String = Nothing
    Private _FormOfWay_SharedUseCarriageway As String = Nothing
    ''' <summary>
    ''' Form-of-way categories to include in the expression, keyed the same no-space way as the
    ''' other lists.
    ''' </summary>
    Private _FormOfWayFlags As List(Of String) = Nothing

    ''' <summary>
    ''' Two-column table of display name and MPH for the active scheme. Only GetSchemeSpeeds
    ''' rebuilds it, so later speed or scheme changes do not show in it until
    ''' ReadSpeedsFromOptionsDatabase runs again.
    ''' </summary>
    Public SchemeSpeeds As DataTable = Nothing

    ''' <summary>
    ''' Stores the desktop and reads nothing, so every speed field and flag list stays Nothing until
    ''' ReadSpeedsFromOptionsDatabase is called.
    ''' </summary>
    Public Sub New(ByVal Desktop As Desktop)
        _sis = Desktop
    End Sub


    Public Sub ReadSpeedsFromOptionsDatabase()
        ' The scheme is read first, with "RoadFunctionValue" passed as the fallback argument; the
        ' speeds of all three schemes are then loaded whichever scheme is active.
        _Scheme = _sis.GetProfileStr("RoutingTools::OpenRoads::Schema$", "RoadFunctionValue")
        ReadRoadClassificationSpeedsFromOptionsDatabase()
        ReadRoadFunctionSpeedsFromOptionsDatabase()
        ReadFormOfWaySpeedsFromOptionsDatabase()

        ' Runs last because it copies the speed fields that the three reads above have just
        ' filled.
        GetSchemeSpeeds()
    End Sub

    ''' <summary>
    ''' Replaces SchemeSpeeds with a new table whose first column is named after the active scheme
    ''' and whose rows pair each category's display name with its current speed string.
    ''' </summary>
    Private Sub GetSchemeSpeeds()
        SchemeSpeeds = New DataTable

        ' Strips the five-character "Value" suffix for the column name, so "RoadFunctionValue" (17
        ' characters) becomes "RoadFunction" and "FormOfWayValue" becomes "FormOfWay". A scheme
        ' shorter than five characters makes Substring throw before the unknown-scheme check below
        ' is reached.
        Dim strFlagCaption As String = _Scheme.Substring(0, _Scheme.Length - 5)

        Dim colFlag As New DataColumn(strFlagCaption, GetType(String))
        Dim colSpeed As New DataColumn("MPH", GetType(String))
        SchemeSpeeds.Columns.Add(colFlag)
        SchemeSpeeds.Columns.Add(colSpeed)

        ' Row labels are display names with spaces, so a caller taking a label from this table
        ' must map it to the no-space key before passing it to UpdateSpeed or UpdateFlag.
        Select Case _Scheme
            Case "RoadClassificationValue"

                SchemeSpeeds.Rows.Add("Motorway", _RoadClassification_Motorway)
                SchemeSpeeds.Rows.Add("A Road", _RoadClassification_ARoad)
                SchemeSpeeds.Rows.Add("B Road", _RoadClassification_BRoad)
                SchemeSpeeds.Rows.Add("Classified Unnumbered", _RoadClassification_ClassifiedUnnumbered)
                SchemeSpeeds.Rows.Add("Unclassified", _RoadClassification_Unclassified)
                SchemeSpeeds.Rows.Add("Not Classified", _RoadClassification_NotClassified)
                SchemeSpeeds.Rows.Add("Unknown", _RoadClassification_Unknown)

            Case "RoadFunctionValue"
                SchemeSpeeds.Rows.Add("Motorway", _RoadFunction_Motorway)
                SchemeSpeeds.Rows.Add("A Road", _RoadFunction_ARoad)
                SchemeSpeeds.Rows.Add("B Road", _RoadFunction_BRoad)
                SchemeSpeeds.Rows.Add("Minor Road", _RoadFunction_MinorRoad)
                SchemeSpeeds.Rows.Add("Local Road", _RoadFunction_LocalRoad)
                SchemeSpeeds.Rows.Add("Local Access Road", _RoadFunction_LocalAccessRoad)
                SchemeSpeeds.Rows.Add("Restricted Local Access Road", _RoadFunction_RestrictedLocalAccessRoad)
                SchemeSpeeds.Rows.Add("Secondary Access Road", _RoadFunction_SecondaryAccessRoad)
            Case "FormOfWayValue"
                ' The rows list dual carriageway before single carriageway; row order here has no
                ' effect on the routing expression.
                SchemeSpeeds.Rows.Add("Dual Carriageway", _FormOfWay_DualCarriageway)
                SchemeSpeeds.Rows.Add("Single Carriageway", _FormOfWay_SingleCarriageway)
                SchemeSpeeds.Rows.Add("Roundabout", _FormOfWay_Roundabout)
                SchemeSpeeds.Rows.Add("Slip Road", _FormOfWay_SlipRoad)
                SchemeSpeeds.Rows.Add("Guided Busway", _FormOfWay_GuidedBusway)
                SchemeSpeeds.Rows.Add("Shared Use Carriageway", _FormOfWay_SharedUseCarriageway)
            ' The table already has its columns when this throws, so SchemeSpeeds is left as an
            ' empty two-column table.
            Case Else
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", _Scheme))
        End Select

    End Sub
    ''' <summary>
    ''' Loads all seven classification speeds and the classification usage list, with the second
    ''' argument of each read as the fallback value.
    ''' </summary>
    Private Sub ReadRoadClassificationSpeedsFromOptionsDatabase()
        _RoadClassification_Motorway = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::Motorway$", "70")
        _RoadClassification_ARoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::ARoad$", "70")
        _RoadClassification_BRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::BRoad$", "60")
        _RoadClassification_ClassifiedUnnumbered = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::ClassifiedUnnumbered$", "30")
        _RoadClassification_Unclassified = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::Unclassified$", "20")
        _RoadClassification_NotClassified = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::NotClassified$", "20")
        _RoadClassification_Unknown = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::Unknown$", "20")

        ' The fallback includes every classification category, so a fresh profile uses all seven
        ' in the expression.
        Dim Flags As String = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadClassification::UsageFlags$", "Motorway,ARoad,BRoad,ClassifiedUnnumbered,Unclassified,NotClassified,Unknown")
        ' The Select returns each piece unchanged and only serves to produce a List. Pieces are
        ' not trimmed, so "ARoad, BRoad" yields " BRoad", which matches no category. An empty
        ' stored string splits into one empty entry, so the list has Count 1.
        _RoadClassificationFlags = Flags.Split(","c).Select(Function(val As String)
                                                                Return val
                                                            End Function).ToList()
    End Sub
    ''' <summary>
    ''' Loads all eight road-function speeds and the road-function usage list in the same way as the
    ''' classification reader.
    ''' </summary>
    Private Sub ReadRoadFunctionSpeedsFromOptionsDatabase()

        _RoadFunction_Motorway = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::Motorway$", "70")
        _RoadFunction_ARoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::ARoad$", "70")
        _RoadFunction_BRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::BRoad$", "60")
        _RoadFunction_MinorRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::MinorRoad$", "30")
        _RoadFunction_LocalRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::LocalRoad$", "20")
        _RoadFunction_LocalAccessRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::LocalAccessRoad$", "20")
        _RoadFunction_RestrictedLocalAccessRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::RestrictedLocalAccessRoad$", "5")
        _RoadFunction_SecondaryAccessRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::SecondaryAccessRoad$", "5")
        ' The fallback lists all eight road-function categories.
        Dim Flags As String = _sis.GetProfileStr("RoutingTools::OpenRoads::RoadFunction::UsageFlags$", "Motorway,ARoad,BRoad,MinorRoad,LocalRoad,LocalAccessRoad,RestrictedLocalAccessRoad,SecondaryAccessRoad")
        _RoadFunctionFlags = Flags.Split(","c).Select(Function(val As String)
                                                          Return val
                                                      End Function).ToList()
    End Sub
    ''' <summary>
    ''' Loads all six form-of-way speeds and the form-of-way usage list in the same way as the other
    ''' readers.
    ''' </summary>
    Private Sub ReadFormOfWaySpeedsFromOptionsDatabase()
        _FormOfWay_SingleCarriageway = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::SingleCarriageway$", "60")
        _FormOfWay_DualCarriageway = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::DualCarriageway$", "70")
        _FormOfWay_SlipRoad = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::SlipRoad$", "30")
        _FormOfWay_Roundabout = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::Roundabout$", "20")
        _FormOfWay_GuidedBusway = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::GuidedBusway$", "30")
        _FormOfWay_SharedUseCarriageway = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::SharedUseCarriageway$", "5")
        ' The fallback list leaves out GuidedBusway. On a fresh profile its speed is loaded but it
        ' is not used in the expression until UpdateFlag adds it.
        Dim Flags As String = _sis.GetProfileStr("RoutingTools::OpenRoads::FormOfWay::UsageFlags$", "SingleCarriageway,DualCarriageway,SlipRoad,Roundabout,SharedUseCarriageway")
        _FormOfWayFlags = Flags.Split(","c).Select(Function(val As String)
                                                       Return val
                                                   End Function).ToList()
    End Sub
    ''' <summary>
    ''' Writes the scheme and then all three groups of speeds and flag lists, not only the active
    ''' scheme's. The flag lists must already exist, or the writers below fail on Count.
    ''' </summary>
    Public Sub WriteSpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::OpenRoads::Schema$", _Scheme)
        WriteRoadClassificationSpeedsToOptionsDatabase()
        WriteRoadFunctionSpeedsToOptionsDatabase()
        WriteFormOfWaySpeedsToOptionsDatabase()
    End Sub
    ''' <summary>
    ''' Writes each classification speed back under the key it was read from, then writes the usage
    ''' list as comma-separated text.
    ''' </summary>
    Private Sub WriteRoadClassificationSpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::Motorway$", _RoadClassification_Motorway)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::ARoad$", _RoadClassification_ARoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::BRoad$", _RoadClassification_BRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::ClassifiedUnnumbered$", _RoadClassification_ClassifiedUnnumbered)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::Unclassified$", _RoadClassification_Unclassified)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::NotClassified$", _RoadClassification_NotClassified)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::Unknown$", _RoadClassification_Unknown)
        ' An empty list is written as an empty string. On the next read that string splits into a
        ' single empty entry, which matches no category.
        Dim Flags As String = ""
        If _RoadClassificationFlags.Count > 0 Then
            Flags = String.Join(",", _RoadClassificationFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadClassification::UsageFlags$", Flags)
    End Sub
    ''' <summary>
    ''' Writes each road-function speed back under the key it was read from, then writes the usage
    ''' list in the same comma-joined form.
    ''' </summary>
    Private Sub WriteRoadFunctionSpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::Motorway$", _RoadFunction_Motorway)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::ARoad$", _RoadFunction_ARoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::BRoad$", _RoadFunction_BRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::MinorRoad$", _RoadFunction_MinorRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::LocalRoad$", _RoadFunction_LocalRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::LocalAccessRoad$", _RoadFunction_LocalAccessRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::RestrictedLocalAccessRoad$", _RoadFunction_RestrictedLocalAccessRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::SecondaryAccessRoad$", _RoadFunction_SecondaryAccessRoad)
        Dim Flags As String = ""
        If _RoadFunctionFlags.Count > 0 Then
            Flags = String.Join(",", _RoadFunctionFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::OpenRoads::RoadFunction::UsageFlags$", Flags)
    End Sub
    ''' <summary>
    ''' Writes each form-of-way speed back under the key it was read from, then writes the usage
    ''' list in the same comma-joined form.
    ''' </summary>
    Private Sub WriteFormOfWaySpeedsToOptionsDatabase()
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::SingleCarriageway$", _FormOfWay_SingleCarriageway)
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::DualCarriageway$", _FormOfWay_DualCarriageway)
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::SlipRoad$", _FormOfWay_SlipRoad)
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::Roundabout$", _FormOfWay_Roundabout)
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::GuidedBusway$", _FormOfWay_GuidedBusway)
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::SharedUseCarriageway$", _FormOfWay_SharedUseCarriageway)
        Dim Flags As String = ""
        If _FormOfWayFlags.Count > 0 Then
            Flags = String.Join(",", _FormOfWayFlags.ToList())
        End If
        _sis.SetProfileStr("RoutingTools::OpenRoads::FormOfWay::UsageFlags$", Flags)
    End Sub

    ''' <summary>
    ''' Unlike the speed properties, setting the scheme writes it to the profile at once. It does
    ''' not rebuild SchemeSpeeds.
    ''' </summary>
    Public Property Scheme() As String
        Get
            Return _Scheme
        End Get
        Set(ByVal value As String)
            _Scheme = value
            _sis.SetProfileStr("RoutingTools::OpenRoads::Schema$", _Scheme)
        End Set
    End Property

    ''' <summary>
    ''' Linear scan that stops at the first entry equal to value. UpdateFlag uses it so that adding
    ''' an existing category does not duplicate it.
    ''' </summary>
    Public Function RoadClassificationFlagsContains(ByVal value As String) As Boolean
        Dim RetVal As Boolean = False
        For Each val As String In _RoadClassificationFlags
            If val = value Then
                RetVal = True
                Exit For
            End If
        Next
        Return RetVal
    End Function
    ''' <summary>
    ''' Same scan over the road-function list.
    ''' </summary>
    Public Function RoadFunctionFlagsContains(ByVal value As String) As Boolean
        Dim RetVal As Boolean = False
        For Each val As String In _RoadFunctionFlags
            If val = value Then
                RetVal = True
                Exit For
            End If
        Next
        Return RetVal
    End Function
    ''' <summary>
    ''' Same scan over the form-of-way list.
    ''' </summary>
    Public Function FormOfWayFlagsContains(ByVal value As String) As Boolean
        Dim RetVal As Boolean = False
        For Each val As String In _FormOfWayFlags
            If val = value Then
                RetVal = True
                Exit For
            End If
        Next
        Return RetVal
    End Function

    'Sets the speed for a single flag in the given scheme.  Does not update the profile string.
    Public Sub UpdateSpeed(ByVal Scheme As String, ByVal Flag As String, ByVal Speed As String)
        ' A null, empty or whitespace flag is ignored. An unrecognised scheme or flag name also
        ' falls through every Select Case and changes nothing, with no error.
        If Not String.IsNullOrWhiteSpace(Flag) Then
            Select Case Scheme
                Case "RoadClassificationValue"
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
                Case "RoadFunctionValue"

                    Select Case Flag
                        Case "Motorway"
                            _RoadFunction_Motorway = Speed
                        Case "ARoad"
                            _RoadFunction_ARoad = Speed
                        Case "BRoad"
                            _RoadFunction_BRoad = Speed
                        Case "MinorRoad"
                            _RoadFunction_MinorRoad = Speed
                        Case "LocalRoad"
                            _RoadFunction_LocalRoad = Speed
                        Case "LocalAccessRoad"
                            _RoadFunction_LocalAccessRoad = Speed
                        Case "RestrictedLocalAccessRoad"
                            _RoadFunction_RestrictedLocalAccessRoad = Speed
                        Case "SecondaryAccessRoad"
                            _RoadFunction_SecondaryAccessRoad = Speed
                    End Select
                Case "FormOfWayValue"
                    Select Case Flag
                        Case "DualCarriageway"
                            _FormOfWay_DualCarriageway = Speed
                        Case "SingleCarriageway"
                            _FormOfWay_SingleCarriageway = Speed
                        Case "SlipRoad"
                            _FormOfWay_SlipRoad = Speed
                        Case "Roundabout"
                            _FormOfWay_Roundabout = Speed
                        Case "GuidedBusway"
                            _FormOfWay_GuidedBusway = Speed
                        Case "SharedUseCarriageway"
                            _FormOfWay_SharedUseCarriageway = Speed
                    End Select
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Adds a category to, or removes it from, the usage list of the named scheme. These lists
    ''' decide which WHEN clauses GenerateRoutingExpression writes and which flags
    ''' SaveNamedExpression stores. Like UpdateSpeed, it changes only memory, not the profile.
    ''' </summary>
    Public Sub UpdateFlag(ByVal Scheme As String, ByVal Flag As String, ByVal UseInExpression As Boolean)
        If Not String.IsNullOrWhiteSpace(Flag) Then
            Select Case Scheme
                Case "RoadClassificationValue"
                    ' The add path checks first, so repeated calls leave a single entry. Entries
                    ' that are already duplicated in a stored list are not merged.
                    If UseInExpression Then
                        If Not RoadClassificationFlagsContains(Flag) Then
                            _RoadClassificationFlags.Add(Flag)
                        End If
                    Else
                        ' List.Remove drops only the first matching entry and does nothing if the
                        ' flag is absent.
                        _RoadClassificationFlags.Remove(Flag)
                    End If
                Case "RoadFunctionValue"
                    If UseInExpression Then
                        If Not RoadFunctionFlagsContains(Flag) Then
                            _RoadFunctionFlags.Add(Flag)
                        End If
                    Else
                        _RoadFunctionFlags.Remove(Flag)
                    End If
                Case "FormOfWayValue"
                    If UseInExpression Then
                        If Not FormOfWayFlagsContains(Flag) Then
                            _FormOfWayFlags.Add(Flag)
                        End If
                    Else
                        _FormOfWayFlags.Remove(Flag)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Plain accessors over the speed fields. Setting a value neither writes the profile nor
    ''' refreshes SchemeSpeeds; WriteSpeedsToOptionsDatabase has to be called to persist it.
    ''' </summary>
    Public Property RoadFunction_Motorway() As String
        Get
            Return _RoadFunction_Motorway
        End Get
        Set(ByVal Value As String)
            _RoadFunction_Motorway = Value
        End Set
    End Property

    Public Property RoadFunction_ARoad() As String
        Get
            Return _RoadFunction_ARoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_ARoad = Value
        End Set
    End Property
    Public Property RoadFunction_BRoad() As String
        Get
            Return _RoadFunction_BRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_BRoad = Value
        End Set
    End Property
    Public Property RoadFunction_MinorRoad() As String
        Get
            Return _RoadFunction_MinorRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_MinorRoad = Value
        End Set
    End Property
    Public Property RoadFunction_LocalRoad() As String
        Get
            Return _RoadFunction_LocalRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_LocalRoad = Value
        End Set
    End Property
    Public Property RoadFunction_LocalAccessRoad() As String
        Get
            Return _RoadFunction_LocalAccessRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_LocalAccessRoad = Value
        End Set
    End Property
    Public Property RoadFunction_RestrictedLocalAccessRoad() As String
        Get
            Return _RoadFunction_RestrictedLocalAccessRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_RestrictedLocalAccessRoad = Value
        End Set
    End Property
    Public Property RoadFunction_SecondaryAccessRoad() As String
        Get
            Return _RoadFunction_SecondaryAccessRoad
        End Get
        Set(ByVal Value As String)
            _RoadFunction_SecondaryAccessRoad = Value
        End Set
    End Property
    Public Property RoadClassification_Motorway() As String
        Get
            Return _RoadClassification_Motorway
        End Get
        Set(ByVal Value As String)
            _RoadClassification_Motorway = Value
        End Set
    End Property
    Public Property RoadClassification_ARoad() As String
        Get
            Return _RoadClassification_ARoad
        End Get
        Set(ByVal Value As String)
            _RoadClassification_ARoad = Value
        End Set
    End Property
    Public Property RoadClassification_BRoad() As String
        Get
            Return _RoadClassification_BRoad
        End Get
        Set(ByVal Value As String)
            _RoadClassification_BRoad = Value
        End Set
    End Property
    Public Property RoadClassification_ClassifiedUnnumbered() As String
        Get
            Return _RoadClassification_ClassifiedUnnumbered
        End Get
        Set(ByVal Value As String)
            _RoadClassification_ClassifiedUnnumbered = Value
        End Set
    End Property
    Public Property RoadClassification_Unclassified() As String
        Get
            Return _RoadClassification_Unclassified
        End Get
        Set(ByVal Value As String)
            _RoadClassification_Unclassified = Value
        End Set
    End Property
    Public Property RoadClassification_NotClassified() As String
        Get
            Return _RoadClassification_NotClassified
        End Get
        Set(ByVal Value As String)
            _RoadClassification_NotClassified = Value
        End Set
    End Property
    Public Property RoadClassification_Unknown() As String
        Get
            Return _RoadClassification_Unknown
        End Get
        Set(ByVal Value As String)
            _RoadClassification_Unknown = Value
        End Set
    End Property
    Public Property FormOfWay_SingleCarriageway() As String
        Get
            Return _FormOfWay_SingleCarriageway
        End Get
        Set(ByVal Value As String)
            _FormOfWay_SingleCarriageway = Value
        End Set
    End Property

    Public Property FormOfWay_DualCarriageway() As String
        Get
            Return _FormOfWay_DualCarriageway
        End Get
        Set(ByVal Value As String)
            _FormOfWay_DualCarriageway = Value
        End Set
    End Property
    Public Property FormOfWay_SlipRoad() As String
        Get
            Return _FormOfWay_SlipRoad
        End Get
        Set(ByVal Value As String)
            _FormOfWay_SlipRoad = Value
        End Set
    End Property
    Public Property FormOfWay_Roundabout() As String
        Get
            Return _FormOfWay_Roundabout
        End Get
        Set(ByVal Value As String)
            _FormOfWay_Roundabout = Value
        End Set
    End Property
    Public Property FormOfWay_GuidedBusway() As String
        Get
            Return _FormOfWay_GuidedBusway
        End Get
        Set(ByVal Value As String)
            _FormOfWay_GuidedBusway = Value
        End Set
    End Property

    Public Property FormOfWay_SharedUseCarriageway() As String
        Get
            Return _FormOfWay_SharedUseCarriageway
        End Get
        Set(ByVal Value As String)
            _FormOfWay_SharedUseCarriageway = Value
        End Set
    End Property

    'Builds the routing cost expression from the current configuration
    Public Function GenerateRoutingExpression() As String

        ' RetVal stays empty unless the finished expression passes the check at the end, so
        ' callers receive "" when no category is in use.
        Dim RetVal As String = ""
        Dim FlagCount As Integer = 0
        ' The expression divides the segment's _length# by the speed that the CASE picks for its
        ' category, then scales the result. The WHEN values compare against the display names with
        ' spaces, not the flag keys.
        Dim sExpression As New System.Text.StringBuilder("( _length# / CASE ")
        Select Case _Scheme
            Case "RoadClassificationValue"
                FlagCount = _RoadClassificationFlags.Count
                'actual case expression
                If _RoadClassificationFlags.Contains("Unclassified") Then
                    ' {1} puts a line break before each WHEN, and {0} inserts the speed string
                    ' verbatim, for example "WHEN RoadClassification$ ='Unclassified' THEN 20".
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='Unclassified' THEN {0}", _RoadClassification_Unclassified, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("BRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='B Road' THEN {0}", _RoadClassification_BRoad, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("ARoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='A Road' THEN {0}", _RoadClassification_ARoad, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("Motorway") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='Motorway' THEN {0}", _RoadClassification_Motorway, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("ClassifiedUnnumbered") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='Classified Unnumbered' THEN {0}", _RoadClassification_ClassifiedUnnumbered, vbNewLine)
                End If
                If _RoadClassificationFlags.Contains("NotClassified") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='Not Classified' THEN {0}", _RoadClassification_NotClassified, vbNewLine)
                End If

                If _RoadClassificationFlags.Contains("Unknown") Then
                    sExpression.AppendFormat("{1} WHEN RoadClassification$ ='Unknown' THEN {0}", _RoadClassification_Unknown, vbNewLine)
                End If
            Case "RoadFunctionValue"
                ' Only categories whose key is in the usage list get a WHEN clause. List keys
                ' outside the eight names checked below add to FlagCount but write nothing.
                FlagCount = _RoadFunctionFlags.Count
                'actual case expression

                If _RoadFunctionFlags.Contains("LocalRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Local Road' THEN {0}", _RoadFunction_LocalRoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("MinorRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Minor Road' THEN {0}", _RoadFunction_MinorRoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("BRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='B Road' THEN {0}", _RoadFunction_BRoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("ARoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='A Road' THEN {0}", _RoadFunction_ARoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("Motorway") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Motorway' THEN {0}", _RoadFunction_Motorway, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("LocalAccessRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Local Access Road' THEN {0}", _RoadFunction_LocalAccessRoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("RestrictedLocalAccessRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Restricted Local Access Road' THEN {0}", _RoadFunction_RestrictedLocalAccessRoad, vbNewLine)
                End If
                If _RoadFunctionFlags.Contains("SecondaryAccessRoad") Then
                    sExpression.AppendFormat("{1} WHEN RoadFunction$ ='Secondary Access Road' THEN {0}", _RoadFunction_SecondaryAccessRoad, vbNewLine)
                End If

            Case "FormOfWayValue"
                FlagCount = _FormOfWayFlags.Count
                'actual case expression

                If _FormOfWayFlags.Contains("SingleCarriageway") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Single Carriageway' THEN {0}", _FormOfWay_SingleCarriageway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("DualCarriageway") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Dual Carriageway' THEN {0}", _FormOfWay_DualCarriageway, vbNewLine)
                    ' Segments valued 'Collapsed Dual Carriageway' get the dual carriageway speed.
                    ' No separate speed field or flag exists for them, and both clauses are
                    ' written whenever DualCarriageway is in use.
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Collapsed Dual Carriageway' THEN {0}", _FormOfWay_DualCarriageway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("SlipRoad") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Slip Road' THEN {0}", _FormOfWay_SlipRoad, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("Roundabout") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Roundabout' THEN {0}", _FormOfWay_Roundabout, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("GuidedBusway") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Guided Busway' THEN {0}", _FormOfWay_GuidedBusway, vbNewLine)
                End If
                If _FormOfWayFlags.Contains("SharedUseCarriageway") Then
                    sExpression.AppendFormat("{1} WHEN FormOfWay$ ='Shared Use Carriageway' THEN {0}", _FormOfWay_SharedUseCarriageway, vbNewLine)
                End If


            Case Else
                ' The message uses the Scheme property, which returns the same _Scheme value
                ' tested above.
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", Scheme))
        End Select

        sExpression.Append(vbNewLine)
        ' 60 / 1609.344 is minutes per hour over metres per mile, so with _length# in metres the
        ' result is minutes. Example: 1609.344 / 60 mph = 26.8224, times 0.0372823 gives 1.0
        ' minute.
        sExpression.Append(" END ) * ( 60 / 1609.344)")
        ' FlagCount is the length of the flag list, not the number of WHEN clauses written, so the
        ' expression must also hold at least one WHEN clause.
        If (FlagCount > 0) AndAlso sExpression.ToString().Contains(" WHEN ") Then
            RetVal = sExpression.ToString()
        Else
            ' When no WHEN clause was written, for example when the list holds only the single
            ' empty entry from an empty stored string, the user sees a modal warning and the
            ' method returns "".
            Dim msgbx As New TopMostMessageBox("No routing categories selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "Routing Expression")
            msgbx.GetResult()
        End If

        Return RetVal
    End Function


    'Serialises the current configuration as a named expression
    Public Sub SaveNamedExpression(ByVal Name As String)
        ' Loads every saved configuration from a single profile string, replaces any with the same
        ' name, and writes them all back. Only the active scheme's in-use flags and their speeds
        ' are stored.
        Dim current As String = _sis.GetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", "")
        Dim existingNamedExpressions As New SavedExpressions(current)

        ' The loop exits straight after Remove, so enumeration never continues over the changed
        ' collection. Because each save first removes its name, names saved through this method
        ' stay unique.
        For Each existingExp As Expression In existingNamedExpressions.Expressions
            If existingExp.Name = Name Then
                existingNamedExpressions.Expressions.Remove(existingExp)
                Exit For
            End If
        Next
        Dim expression As New Expression
        expression.Name = Name
        expression.Scheme = _Scheme
        ' Only known keys found in the active usage list are stored, in the fixed order below.
        ' Speeds of unused categories and of the other two schemes are not saved.
        Select Case _Scheme
            Case "RoadClassificationValue"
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
            Case "RoadFunctionValue"
                If _RoadFunctionFlags.Contains("LocalRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("LocalRoad", _RoadFunction_LocalRoad))
                End If
                If _RoadFunctionFlags.Contains("MinorRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("MinorRoad", _RoadFunction_MinorRoad))
                End If
                If _RoadFunctionFlags.Contains("BRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("BRoad", _RoadFunction_BRoad))
                End If
                If _RoadFunctionFlags.Contains("ARoad") Then
                    expression.Flags.Add(New FlagAndSpeed("ARoad", _RoadFunction_ARoad))
                End If
                If _RoadFunctionFlags.Contains("Motorway") Then
                    expression.Flags.Add(New FlagAndSpeed("Motorway", _RoadFunction_Motorway))
                End If
                If _RoadFunctionFlags.Contains("LocalAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("LocalAccessRoad", _RoadFunction_LocalAccessRoad))
                End If
                If _RoadFunctionFlags.Contains("RestrictedLocalAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("RestrictedLocalAccessRoad", _RoadFunction_RestrictedLocalAccessRoad))
                End If
                If _RoadFunctionFlags.Contains("SecondaryAccessRoad") Then
                    expression.Flags.Add(New FlagAndSpeed("SecondaryAccessRoad", _RoadFunction_SecondaryAccessRoad))
                End If

            Case "FormOfWayValue"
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
                If _FormOfWayFlags.Contains("GuidedBusway") Then
                    expression.Flags.Add(New FlagAndSpeed("GuidedBusway", _FormOfWay_GuidedBusway))
                End If
                If _FormOfWayFlags.Contains("SharedUseCarriageway") Then
                    expression.Flags.Add(New FlagAndSpeed("SharedUseCarriageway", _FormOfWay_SharedUseCarriageway))
                End If
            ' This throws before anything is written, so the profile's saved configurations stay
            ' unchanged; the entry with the same name has only been removed from the in-memory
            ' copy.
            Case Else
                Throw New Exception(String.Format("Routing scheme '{0}' not recognised", Scheme))
        End Select

        ' The new or replaced entry goes to the end, so a re-saved name moves to the bottom of the
        ' list that UpdateSpeedComboList builds.
        existingNamedExpressions.Expressions.Add(expression)
        Dim serialised As String = existingNamedExpressions.Serialise()
        _sis.SetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", serialised)
    End Sub


    'Populates a combobox with all saved expression names
    Public Sub UpdateSpeedComboList(ByVal cb As ComboBox)
        ' Clears the box first, then adds the saved names in stored order. An empty profile string
        ' gives an empty list if SavedExpressions parses it that way.
        cb.Items.Clear()
        Dim current As String = _sis.GetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", "")
        Dim existingNamedExpressions As New SavedExpressions(current)
        For Each exp As Expression In existingNamedExpressions.Expressions
            cb.Items.Add(exp.Name)
        Next
    End Sub

    'Sets the current configuration to that recalled from the named expression
    Public Sub RecallSpeedsFromSavedConfig(ByVal ConfigName As Object)
        ' Makes the saved configuration's scheme active, replaces that scheme's usage list with
        ' the saved flags, and overwrites their speeds. It changes only memory: the profile and
        ' SchemeSpeeds are not updated.
        Dim current As String = _sis.GetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", "")
        Dim existingNamedExpressions As New SavedExpressions(current)
        ' The loop does not stop at the first match, so if several entries share the name, each is
        ' applied in turn and the last one wins. No match leaves everything unchanged.
        For Each exp As Expression In existingNamedExpressions.Expressions
            If exp.Name = ConfigName Then
                ' The scheme is set before the Select. A saved scheme outside the three known
                ' values therefore becomes active with no list or speed changes, and later
                ' GenerateRoutingExpression throws.
                _Scheme = exp.Scheme
                Select Case _Scheme
                    Case "RoadClassificationValue"
                        ' The list is cleared and refilled with exactly the saved flags. Speeds of
                        ' categories not in the saved set keep their current values; they just
                        ' drop out of use.
                        _RoadClassificationFlags.Clear()
                        For Each flag As FlagAndSpeed In exp.Flags
                            _RoadClassificationFlags.Add(flag.Flag)
                            If flag.Flag = "Unclassified" Then
                                _RoadClassification_Unclassified = flag.Speed
                            End If
                            If flag.Flag = "BRoad" Then
                                _RoadClassification_BRoad = flag.Speed
                            End If
                            If flag.Flag = "ARoad" Then
                                _RoadClassification_ARoad = flag.Speed
                            End If
                            If flag.Flag = "Motorway" Then
                                _RoadClassification_Motorway = flag.Speed
                            End If
                            If flag.Flag = "ClassifiedUnnumbered" Then
                                _RoadClassification_ClassifiedUnnumbered = flag.Speed
                            End If
                            If flag.Flag = "NotClassified" Then
                                _RoadClassification_NotClassified = flag.Speed
                            End If
                            If flag.Flag = "Unknown" Then
                                _RoadClassification_Unknown = flag.Speed
                            End If
                        Next

                    Case "RoadFunctionValue"
                        _RoadFunctionFlags.Clear()
                        For Each flag As FlagAndSpeed In exp.Flags
                            ' Every saved flag goes into the list even if it matches none of the
                            ' speed fields below. Such a flag counts in FlagCount but writes no
                            ' WHEN clause.
                            _RoadFunctionFlags.Add(flag.Flag)
                            If flag.Flag = "LocalRoad" Then
                                _RoadFunction_LocalRoad = flag.Speed
                            End If
                            If flag.Flag = "MinorRoad" Then
                                _RoadFunction_MinorRoad = flag.Speed
                            End If
                            If flag.Flag = "BRoad" Then
                                _RoadFunction_BRoad = flag.Speed
                            End If
                            If flag.Flag = "ARoad" Then
                                _RoadFunction_ARoad = flag.Speed
                            End If
                            If flag.Flag = "Motorway" Then
                                _RoadFunction_Motorway = flag.Speed
                            End If
                            If flag.Flag = "LocalAccessRoad" Then
                                _RoadFunction_LocalAccessRoad = flag.Speed
                            End If
                            If flag.Flag = "RestrictedLocalAccessRoad" Then
                                _RoadFunction_RestrictedLocalAccessRoad = flag.Speed
                            End If
                            If flag.Flag = "SecondaryAccessRoad" Then
                                _RoadFunction_SecondaryAccessRoad = flag.Speed
                            End If
                        Next
                    Case "FormOfWayValue"
                        _FormOfWayFlags.Clear()
                        For Each flag As FlagAndSpeed In exp.Flags
                            _FormOfWayFlags.Add(flag.Flag)
                            If flag.Flag = "SingleCarriageway" Then
                                _FormOfWay_SingleCarriageway = flag.Speed
                            End If
                            If flag.Flag = "DualCarriageway" Then
                                _FormOfWay_DualCarriageway = flag.Speed
                            End If
                            If flag.Flag = "SlipRoad" Then
                                _FormOfWay_SlipRoad = flag.Speed
                            End If
                            If flag.Flag = "Roundabout" Then
                                _FormOfWay_Roundabout = flag.Speed
                            End If
                            If flag.Flag = "GuidedBusway" Then
                                _FormOfWay_GuidedBusway = flag.Speed
                            End If
                            If flag.Flag = "SharedUseCarriageway" Then
                                _FormOfWay_SharedUseCarriageway = flag.Speed
                            End If
                        Next

                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes the first saved configuration with this name and rewrites the profile string. The
    ''' rewrite happens even when no name matched, which re-serialises the existing entries.
    ''' </summary>
    Public Sub DeleteNamedExpression(ByVal Name As String)
        Dim current As String = _sis.GetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", "")
        Dim existingNamedExpressions As New SavedExpressions(current)
        For Each exp As Expression In existingNamedExpressions.Expressions
            If exp.Name = Name Then
                existingNamedExpressions.Expressions.Remove(exp)
                Exit For
            End If
        Next
        Dim serialised As String = existingNamedExpressions.Serialise()
        _sis.SetProfileStr("RoutingTools::OpenRoads::SavedSpeedConfigurations$", serialised)
    End Sub
End Class
