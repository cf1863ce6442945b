Imports System.Drawing

Namespace My.Resources

    ''' <summary>The strongly typed accessors of Resources.resx.</summary>
    <HideModuleName>
    Friend Module Resources

        Private ReadOnly s_manager As New Global.System.Resources.ResourceManager("Talbenor.Routing.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                Return s_manager
            End Get
        End Property

        Private Function GetStringResource(ByVal name As String) As String
            Return s_manager.GetString(name)
        End Function

        Private Function GetIconResource(ByVal name As String) As Icon
            Return CType(s_manager.GetObject(name), Icon)
        End Function

        Friend ReadOnly Property RoutingTools_RibbonGroup As String
            Get
                Return GetStringResource("RoutingTools_RibbonGroup")
            End Get
        End Property

        Friend ReadOnly Property Settings_RibbonButton As String
            Get
                Return GetStringResource("Settings_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property Settings_RibbonButtonDescription As String
            Get
                Return GetStringResource("Settings_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property AlterNetwork_RibbonButton As String
            Get
                Return GetStringResource("AlterNetwork_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property AllocateStraightRoutes_RibbonButton As String
            Get
                Return GetStringResource("AllocateStraightRoutes_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property AllocateStraightRoutes_RibbonButtonDescription As String
            Get
                Return GetStringResource("AllocateStraightRoutes_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property JoinLines_RibbonButton As String
            Get
                Return GetStringResource("JoinLines_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property JoinLines_RibbonButtonHelp As String
            Get
                Return GetStringResource("JoinLines_RibbonButtonHelp")
            End Get
        End Property

        Friend ReadOnly Property JoinLines_RibbonButtonDescription As String
            Get
                Return GetStringResource("JoinLines_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property MakeIsochrones_RibbonButton As String
            Get
                Return GetStringResource("MakeIsochrones_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property MakeIsochrones_RibbonButtonDescription As String
            Get
                Return GetStringResource("MakeIsochrones_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property RecreateRoute_RibbonButton As String
            Get
                Return GetStringResource("RecreateRoute_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property RecreateRoute_RibbonButtonHelp As String
            Get
                Return GetStringResource("RecreateRoute_RibbonButtonHelp")
            End Get
        End Property

        Friend ReadOnly Property RecreateRoute_RibbonButtonDescription As String
            Get
                Return GetStringResource("RecreateRoute_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property Itinerary_RibbonButton As String
            Get
                Return GetStringResource("Itinerary_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property Itinerary_ToolTip As String
            Get
                Return GetStringResource("Itinerary_ToolTip")
            End Get
        End Property

        Friend ReadOnly Property CreateSpatialRouteGroup_RibbonGroup As String
            Get
                Return GetStringResource("CreateSpatialRouteGroup_RibbonGroup")
            End Get
        End Property

        Friend ReadOnly Property LinkDataPoints_RibbonButton As String
            Get
                Return GetStringResource("LinkDataPoints_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property LinkDataPoints_RibbonButtonDescription As String
            Get
                Return GetStringResource("LinkDataPoints_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property Matchpoints_RibbonButton As String
            Get
                Return GetStringResource("Matchpoints_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property Matchpoints_RibbonButtonDescription As String
            Get
                Return GetStringResource("Matchpoints_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property FindNearest_RibbonButton As String
            Get
                Return GetStringResource("FindNearest_RibbonButton")
            End Get
        End Property

        Friend ReadOnly Property FindNearest_RibbonButtonHelp As String
            Get
                Return GetStringResource("FindNearest_RibbonButtonHelp")
            End Get
        End Property

        Friend ReadOnly Property FindNearest_RibbonButtonDescription As String
            Get
                Return GetStringResource("FindNearest_RibbonButtonDescription")
            End Get
        End Property

        Friend ReadOnly Property CompleteResultsMessage As String
            Get
                Return GetStringResource("CompleteResultsMessage")
            End Get
        End Property

        Friend ReadOnly Property RouteMessage As String
            Get
                Return GetStringResource("RouteMessage")
            End Get
        End Property

        Friend ReadOnly Property GOKEY As String
            Get
                Return GetStringResource("GOKEY")
            End Get
        End Property

        Friend ReadOnly Property AppDataFolder As String
            Get
                Return GetStringResource("AppDataFolder")
            End Get
        End Property

        Friend ReadOnly Property LocalNetDefaultText As String
            Get
                Return GetStringResource("LocalNetDefaultText")
            End Get
        End Property

        Friend ReadOnly Property Common_Nol As String
            Get
                Return GetStringResource("Common_Nol")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_Location As String
            Get
                Return GetStringResource("DefaultSettings_Location")
            End Get
        End Property

        Friend ReadOnly Property InstallID As String
            Get
                Return GetStringResource("InstallID")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_TimeFormat As String
            Get
                Return GetStringResource("DefaultSettings_TimeFormat")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_Routing As String
            Get
                Return GetStringResource("DefaultSettings_Routing")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_routing_RoutingChoice As String
            Get
                Return GetStringResource("DefaultSettings_routing_RoutingChoice")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_Location_Subscheme As String
            Get
                Return GetStringResource("DefaultSettings_Location_Subscheme")
            End Get
        End Property

        Friend ReadOnly Property DefaultSettings_Location_NetScheme As String
            Get
                Return GetStringResource("DefaultSettings_Location_NetScheme")
            End Get
        End Property

        Friend ReadOnly Property SysVar_NOLFile_FilePath As String
            Get
                Return GetStringResource("SysVar_NOLFile_FilePath")
            End Get
        End Property

        Friend ReadOnly Property NOLFile_FilePath As String
            Get
                Return GetStringResource("NOLFile_FilePath")
            End Get
        End Property

        Friend ReadOnly Property NOL_FileObjectRecolor As String
            Get
                Return GetStringResource("NOL_FileObjectRecolor")
            End Get
        End Property

        Friend ReadOnly Property Cimp_Nol_CopyFrom As String
            Get
                Return GetStringResource("Cimp_Nol_CopyFrom")
            End Get
        End Property

        Friend ReadOnly Property Cimp_Nol_CopyTo As String
            Get
                Return GetStringResource("Cimp_Nol_CopyTo")
            End Get
        End Property

        Friend ReadOnly Property HtmlFrm_Nol_CopyFrom As String
            Get
                Return GetStringResource("HtmlFrm_Nol_CopyFrom")
            End Get
        End Property

        Friend ReadOnly Property Html_Nol_Copy_To As String
            Get
                Return GetStringResource("Html_Nol_Copy_To")
            End Get
        End Property

        Friend ReadOnly Property Html_Nol_Copy_To_2 As String
            Get
                Return GetStringResource("Html_Nol_Copy_To_2")
            End Get
        End Property

        Friend ReadOnly Property Html_Nol_Copy_To_3 As String
            Get
                Return GetStringResource("Html_Nol_Copy_To_3")
            End Get
        End Property

        Friend ReadOnly Property Html_Nol_Copy_To_4 As String
            Get
                Return GetStringResource("Html_Nol_Copy_To_4")
            End Get
        End Property

        Friend ReadOnly Property Html_Nol_Copy_To_5 As String
            Get
                Return GetStringResource("Html_Nol_Copy_To_5")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_NodeName As String
            Get
                Return GetStringResource("RoutingDbExp_NodeName")
            End Get
        End Property

        Friend ReadOnly Property RoutingExp_Units As String
            Get
                Return GetStringResource("RoutingExp_Units")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionName0 As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionName0")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_Expression0 As String
            Get
                Return GetStringResource("RoutingDbExp_Expression0")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionName1 As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionName1")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_Expression1 As String
            Get
                Return GetStringResource("RoutingDbExp_Expression1")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionName2 As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionName2")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_Expression2 As String
            Get
                Return GetStringResource("RoutingDbExp_Expression2")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionNameUPRNResearch As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionNameUPRNResearch")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionUPRNResearch As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionUPRNResearch")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionNameLockBehind As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionNameLockBehind")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionLockBehind As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionLockBehind")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionNamePlaceName As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionNamePlaceName")
            End Get
        End Property

        Friend ReadOnly Property RoutingDbExp_ExpressionPlaceName As String
            Get
                Return GetStringResource("RoutingDbExp_ExpressionPlaceName")
            End Get
        End Property

        Friend ReadOnly Property Settings As Icon
            Get
                Return GetIconResource("Settings")
            End Get
        End Property

        Friend ReadOnly Property RouteSpawnPoint As Icon
            Get
                Return GetIconResource("RouteSpawnPoint")
            End Get
        End Property

        Friend ReadOnly Property Sliders_32 As Icon
            Get
                Return GetIconResource("Sliders_32")
            End Get
        End Property

        Friend ReadOnly Property MakeIsochrones_32 As Icon
            Get
                Return GetIconResource("MakeIsochrones_32")
            End Get
        End Property

        Friend ReadOnly Property DirectionsDownloader As Icon
            Get
                Return GetIconResource("DirectionsDownloader")
            End Get
        End Property

        Friend ReadOnly Property Itinerary_32 As Icon
            Get
                Return GetIconResource("Itinerary_32")
            End Get
        End Property

        Friend ReadOnly Property RoutingTools_32 As Icon
            Get
                Return GetIconResource("RoutingTools_32")
            End Get
        End Property

        Friend ReadOnly Property MatchPoints_32 As Icon
            Get
                Return GetIconResource("MatchPoints_32")
            End Get
        End Property

        Friend ReadOnly Property ModifyRoutingTools_32 As Icon
            Get
                Return GetIconResource("ModifyRoutingTools_32")
            End Get
        End Property

    End Module

End Namespace

Namespace My.Resources

    ''' <summary>The mode names of FormIsochrones, kept in the form's own resources.</summary>
    Friend NotInheritable Class FormIsochrones

        Private Shared ReadOnly s_manager As New Global.System.Resources.ResourceManager("Talbenor.Routing.FormIsochrones", GetType(FormIsochrones).Assembly)

        Friend Shared ReadOnly Property txtDistance As String
            Get
                Return s_manager.GetString("txtDistance")
            End Get
        End Property

        Friend Shared ReadOnly Property txtTime As String
            Get
                Return s_manager.GetString("txtTime")
            End Get
        End Property

        Friend Shared ReadOnly Property strTimeIsoCost As String
            Get
                Return s_manager.GetString("strTimeIsoCost")
            End Get
        End Property

        Friend Shared ReadOnly Property strProfileBased As String
            Get
                Return s_manager.GetString("strProfileBased")
            End Get
        End Property

    End Class

End Namespace
