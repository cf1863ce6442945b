Imports Talbenor.Routing.Forms
Imports Talbenor.Cad.General.Routing
Imports Talbenor.SIS.GisLink.Library
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing

<GisLinkProgramAttribute("Routing Tools", "{""FeatureName"":""SIS|GL|RoutingTools""}")>
Public Class Loader
    Private _sisApplication As SisApplication
    ''' <summary>
    ''' These stay empty until SetUpLocalNol runs, and are set back to empty when startup setup
    ''' fails.
    ''' </summary>
    Public Shared AppDataLocalFolder As String = String.Empty
    Public Shared LocalRoutingNol As String = String.Empty
    ''' <summary>
    ''' These are shared so a value set while a dialog is open can be read by the handler after
    ''' ShowDialog returns.
    ''' </summary>
    Private Shared s_RouteCostMessage As String = String.Empty
    Private Shared s_showDirections As Boolean = False
    ''' <summary>Profile keys of the route directions dialog.</summary>
    Public Const ProfileSelectedRoutingMode As String = "RoutingTools::Directions::Engine$"
    Public Const ProfileLastRouteExpression As String = "RoutingTools::Directions::Expression$"
    Public Const ProfileStartPoint As String = "RoutingTools::Directions::StartOverlay$"

    ''' <summary>
    ''' Get or set the Route Cost message
    ''' </summary>
    ''' <value>
    ''' The Route Cost message 
    ''' </value>
    Public Shared Property RouteCostMessage As String
        Get
            Return s_RouteCostMessage
        End Get
        Set(value As String)
            s_RouteCostMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the show directions boolean
    ''' </summary>
    Public Shared Property ShowDirections As Boolean
        Get
            Return s_showDirections
        End Get
        Set(value As Boolean)
            s_showDirections = value
        End Set
    End Property
    ''' <summary>
    ''' Starts off the Routing Tools Module by Displaying all of the buttons in the Routing tools Ribbon and Linking to the desired functions
    ''' </summary>
    ''' <param name="SisApplication">
    ''' The standard GISLink SISApplication argument
    ''' </param>
    Public Sub New(ByVal SisApplication As SisApplication)
        _sisApplication = SisApplication

        With SisApplication.RibbonGroup
            .Icon = My.Resources.Settings
            .Text = My.Resources.RoutingTools_RibbonGroup

            Dim settingsButton As New SisRibbonButton(My.Resources.Settings_RibbonButton, AddressOf ShowSettings)
                settingsButton.LargeImage = True
                settingsButton.AlwaysLargeImage = True
                settingsButton.Icon = My.Resources.Settings
                settingsButton.Help = My.Resources.Settings_RibbonButton
                settingsButton.Description = My.Resources.Settings_RibbonButtonDescription
                .Controls.Add(settingsButton)

            ' This button has no click handler; it only holds the sub items added below.
            Dim alterNetwork As New SisRibbonButton(My.Resources.AlterNetwork_RibbonButton)
                alterNetwork.LargeImage = True
                alterNetwork.Icon = My.Resources.RouteSpawnPoint
                .Controls.Add(alterNetwork)

            Dim measureButton = New SisRibbonButton(My.Resources.AllocateStraightRoutes_RibbonButton, AddressOf AllocateStraightRoutes)
                measureButton.Help = My.Resources.AllocateStraightRoutes_RibbonButton
                measureButton.Description = My.Resources.AllocateStraightRoutes_RibbonButtonDescription
                measureButton.Icon = My.Resources.RouteSpawnPoint
                measureButton.LargeImage = True
                alterNetwork.SubItems.Add(measureButton)

            Dim joinLinesButton = New SisRibbonButton(My.Resources.JoinLines_RibbonButton, AddressOf ChangeAttributes)
                joinLinesButton.MinSelection = 0
                joinLinesButton.MaxSelection = -1
                joinLinesButton.MinStatus = 2
                joinLinesButton.Help = My.Resources.JoinLines_RibbonButtonHelp
                joinLinesButton.Description = My.Resources.JoinLines_RibbonButtonDescription
                joinLinesButton.LargeImage = True
                joinLinesButton.Icon = My.Resources.Sliders_32
                alterNetwork.SubItems.Add(joinLinesButton)

            Dim makeIsochrones = New SisRibbonButton(My.Resources.MakeIsochrones_RibbonButton, AddressOf MakeIsochrone)
                makeIsochrones.LargeImage = True
                makeIsochrones.Class = SisProduct.TextSelect
                makeIsochrones.MinSelection = 1
                makeIsochrones.MaxSelection = -1
                makeIsochrones.MinStatus = 2
                makeIsochrones.Help = My.Resources.MakeIsochrones_RibbonButton
                makeIsochrones.Description = My.Resources.MakeIsochrones_RibbonButtonDescription
                makeIsochrones.Icon = My.Resources.MakeIsochrones_32
                makeIsochrones.LargeImage = True
                alterNetwork.SubItems.Add(makeIsochrones)

            Dim recreateRouteButton = New SisRibbonButton(My.Resources.RecreateRoute_RibbonButton, AddressOf RecreateRoute)
                recreateRouteButton.MinSelection = 0
                recreateRouteButton.MaxSelection = -1
                recreateRouteButton.MinStatus = 2
                recreateRouteButton.Description = My.Resources.RecreateRoute_RibbonButtonDescription
                recreateRouteButton.Help = My.Resources.RecreateRoute_RibbonButtonHelp
                recreateRouteButton.Icon = My.Resources.DirectionsDownloader
                recreateRouteButton.LargeImage = True
                alterNetwork.SubItems.Add(recreateRouteButton)

            Dim itineraryButton = New SisRibbonButton(My.Resources.Itinerary_RibbonButton, AddressOf ItineraryForm)
                itineraryButton.MinSelection = 0
                itineraryButton.MaxSelection = -1
                itineraryButton.MinStatus = 2
                itineraryButton.Description = My.Resources.Itinerary_ToolTip
                itineraryButton.Help = My.Resources.Itinerary_RibbonButton
                itineraryButton.Icon = My.Resources.Itinerary_32
                itineraryButton.LargeImage = True
                alterNetwork.SubItems.Add(itineraryButton)

            Dim createSpatialRouteGroup As New SisRibbonButton(My.Resources.CreateSpatialRouteGroup_RibbonGroup)
                createSpatialRouteGroup.Icon = My.Resources.RoutingTools_32
                createSpatialRouteGroup.LargeImage = True
                .Controls.Add(createSpatialRouteGroup)

            Dim linkDataPointsButton = New SisRibbonButton(My.Resources.LinkDataPoints_RibbonButton, AddressOf LinkDataPoints)
                linkDataPointsButton.Class = SisProduct.TextSelect
                linkDataPointsButton.MinSelection = 0
                linkDataPointsButton.MaxSelection = -1
                linkDataPointsButton.MinStatus = 2
                linkDataPointsButton.Description = My.Resources.LinkDataPoints_RibbonButtonDescription
                linkDataPointsButton.Help = My.Resources.LinkDataPoints_RibbonButton
                linkDataPointsButton.LargeImage = True
                linkDataPointsButton.Icon = My.Resources.RoutingTools_32
                createSpatialRouteGroup.SubItems.Add(linkDataPointsButton)

            Dim matchPointsButton = New SisRibbonButton(My.Resources.Matchpoints_RibbonButton, AddressOf MatchPoints)
                matchPointsButton.Class = SisProduct.TextSelect
                matchPointsButton.MinSelection = 0
                matchPointsButton.MaxSelection = -1
                matchPointsButton.MinStatus = 2
                matchPointsButton.Description = My.Resources.Matchpoints_RibbonButtonDescription
                matchPointsButton.Help = My.Resources.Matchpoints_RibbonButton
                matchPointsButton.Icon = My.Resources.MatchPoints_32
                matchPointsButton.LargeImage = True
                createSpatialRouteGroup.SubItems.Add(matchPointsButton)

            Dim findNearest = New SisRibbonButton(My.Resources.FindNearest_RibbonButton, AddressOf FindNearestThings)
                findNearest.MinSelection = 0
                findNearest.MaxSelection = -1
                findNearest.MinStatus = 2
                findNearest.Description = My.Resources.FindNearest_RibbonButtonDescription
                findNearest.Help = My.Resources.FindNearest_RibbonButtonHelp
                findNearest.Icon = My.Resources.ModifyRoutingTools_32
                findNearest.LargeImage = True
                createSpatialRouteGroup.SubItems.Add(findNearest)

        End With

        SetUpRoutingExpressions(SisApplication)
        RouteCostDatabase.LoadInterop()

    End Sub

    ''' <summary>
    ''' Displays the Settings Form for the Routing Directory
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally the SISApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks>
    ''' This shows the settings form, which is designed to show any saved settings,
    ''' and settings that need to be saved from the loaded GisLink application
    ''' </remarks>
    Private Sub ShowSettings(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim settingsDialog As New FormSettings(e.Desktop)
        settingsDialog.StartPosition = FormStartPosition.CenterScreen
        settingsDialog.ShowDialog()

        ' ShowDialog blocks until the form closes, so the desktop handed to the form stays usable
        ' for the form's whole life. Moving this above ShowDialog would leave the form holding a
        ' disposed desktop.
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Displays the Measure Form for the Routing Tools
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub AllocateStraightRoutes(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Cleared first so the summary below reports only a message set during this dialog. An
        ' empty message shows nothing.
        RouteCostMessage = String.Empty
        Dim measureDialog As New FormMeasure(e.Desktop)

        measureDialog.StartPosition = FormStartPosition.CenterScreen
        measureDialog.ShowDialog()

        If RouteCostMessage <> String.Empty Then
            e.Desktop.ShowUI(ResourceStrings.CompleteTitle, String.Format(My.Resources.CompleteResultsMessage, RouteCostMessage))
        End If
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Displays the Makes the Isochrones for the RoutingTools
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub MakeIsochrone(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim isochronesDialog As New FormIsochrones(e.Desktop)
        isochronesDialog.StartPosition = FormStartPosition.CenterScreen
        isochronesDialog.ShowDialog()
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    '''  Displays the Changes the attributes and extras attributes of routing tables
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub ChangeAttributes(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim joinDialog As New FormMultiPoint(e.Desktop)
        joinDialog.StartPosition = FormStartPosition.CenterScreen
        joinDialog.ShowDialog()
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Displays the Form that links the points to the road using unique identifiers
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub LinkDataPoints(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim linkPointsForm As New FormLinkPoints(e.Desktop)
        linkPointsForm.StartPosition = FormStartPosition.CenterScreen
        linkPointsForm.ShowDialog()
        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Displays the Form that links the points to the road using coordinates
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub MatchPoints(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim MatchPointsforms As New FormMatchPoints(e.Desktop)
        MatchPointsforms.StartPosition = FormStartPosition.CenterScreen
        MatchPointsforms.ShowDialog()
        e.Desktop.Dispose()
    End Sub


    ''' <summary>
    ''' Displays the Form that finds the nearest point using the road to measure distance
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub FindNearestThings(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Both shared values are cleared first so a result left by an earlier run cannot trigger
        ' the prompt.
        RouteCostMessage = String.Empty
        ShowDirections = False
        Dim findnearestform = New FormFindNearest(e.Desktop)
        findnearestform.StartPosition = FormStartPosition.CenterScreen
        findnearestform.ShowDialog()
        ' The prompt is shown only when the form set ShowDirections. The reply is upper-cased
        ' before the Contains test, so GOKEY must be held in upper case or the directions step
        ' never runs.
        If ShowDirections AndAlso e.Desktop.ShowUI(ResourceStrings.RouteMessageTitle, String.Format(My.Resources.RouteMessage, RouteCostMessage)).ToUpper.Contains(My.Resources.GOKEY) AndAlso ShowDirections Then
            '... They did.
            If RoutingHelpers.SelectSingleItemFromSelection(e.Desktop) Then
                Dim Roads As New ArrayList
                Dim strSelect As String = String.Empty
                ' Bidirectional is true only when the returned routing choice equals the
                ' DefaultSettings_routing_RoutingChoice resource text itself.
                Dim Bidirectional = e.Desktop.GetProfileStr(My.Resources.DefaultSettings_Routing, My.Resources.DefaultSettings_routing_RoutingChoice) = My.Resources.DefaultSettings_routing_RoutingChoice
                RoutingHelpers.ParseRouteDirections(e.Desktop, Roads, strSelect, Bidirectional)

                Dim routesNew = New FormRouteNew(e.Desktop)
                routesNew.txtName.Text = RoutingHelpers.JoinSegmentsText(Roads, strSelect)

                ' Select() gives the box focus, and Select(0, 0) then puts the caret at the start
                ' with nothing highlighted, so the start of the joined text is visible.
                routesNew.txtName.Select()
                routesNew.txtName.Select(0, 0)
                routesNew.ShowDialog()

            Else
                e.Desktop.ShowUI(ResourceStrings.RouteNetworkMessageTitle, ResourceStrings.RouteNetworkMessage)
            End If
        End If

        e.Desktop.Dispose()
    End Sub

    ''' <summary>
    ''' Displays the Form that helps recreate the road directions used earlier from a point to a point
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub RecreateRoute(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim directionsDialog = New FormRouteDirections(e.Desktop)
        directionsDialog.StartPosition = FormStartPosition.CenterScreen
        directionsDialog.ShowDialog()
        ' The click desktop is disposed before a second desktop is taken over below for building
        ' the route.
        e.Desktop.Dispose()

        'if the show directions bool is true then lets create the route
        If ShowDirections Then
            Dim SisApp As Desktop = Nothing
            ' If takeover fails, ShowDirections is cleared and SisApp stays Nothing, so the route
            ' step below is skipped.
            Try
                SisApp = _sisApplication.TakeoverDesktop()
            Catch
                MessageBox.Show(RoutingHelpers.DefaultCatalog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ShowDirections = False
            End Try

            If Not IsNothing(SisApp) AndAlso RoutingHelpers.SelectSingleItemFromSelection(SisApp) Then
                Dim Roads As New ArrayList
                Dim strSelect As String = String.Empty
                Dim Bidirectional = SisApp.GetProfileStr(My.Resources.DefaultSettings_Routing, My.Resources.DefaultSettings_routing_RoutingChoice) = My.Resources.DefaultSettings_routing_RoutingChoice
                RoutingHelpers.ParseRouteDirections(SisApp, Roads, strSelect, Bidirectional)

                Dim routesNew = New FormRouteNew(SisApp)
                routesNew.txtName.Text = RoutingHelpers.JoinSegmentsText(Roads, strSelect)

                routesNew.txtName.Select()
                routesNew.txtName.Select(0, 0)
                routesNew.ShowDialog()
            End If
            If Not IsNothing(SisApp) Then
                SisApp.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up the local routing NOL file and reads the routing settings from the profile
    ''' </summary>
    ''' <param name="SisApplication">
    ''' The SISApplication
    ''' </param>
    Private Sub SetUpRoutingExpressions(ByVal SisApplication As SisApplication)
        Dim Sis As Desktop = Nothing
        Try
            Sis = SisApplication.TakeoverDesktop()
            ' The NOL is set up before the profile reads, so an error there skips those reads and
            ' RoutingHelpers keeps its earlier settings.
            SetUpLocalNol(Sis)

            RoutingHelpers.DefaultProfileName = Sis.GetProfileStr(My.Resources.DefaultSettings_Location, My.Resources.InstallID)
            ' Convert.ToInt32 throws on a non-numeric time format, which lands in the Catch below
            ' and clears both local NOL paths. The routing key also holds the routing choice, so a
            ' non-numeric value there reads as 0, the unit's own default.
            RoutingHelpers.TimeFormatMode = Convert.ToInt32(Sis.GetProfileStr(My.Resources.DefaultSettings_TimeFormat, 1.ToString))
            Integer.TryParse(Sis.GetProfileStr(My.Resources.DefaultSettings_Routing, 0.ToString), RoutingHelpers.DistanceUnitMode)
        Catch
            AppDataLocalFolder = String.Empty
            LocalRoutingNol = String.Empty
        Finally
            If Not IsNothing(Sis) Then
                Sis.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the local routing NOL file
    ''' </summary>
    ''' <param name="Sis">
    ''' The SIS desktop
    ''' </param>
    ''' <remarks> 
    ''' Checks to see if the local network file exists, if not it makes one for the user and fills it, then inserts it
    ''' </remarks>
    Public Shared Sub SetUpLocalNol(ByVal Sis As Desktop)
        'Init the variables
        Dim Subscheme = Sis.GetInt(2, 0, My.Resources.DefaultSettings_Location_Subscheme)
        Dim Netscheme = Sis.GetInt(2, 0, My.Resources.DefaultSettings_Location_NetScheme)

        ' The folder path includes both scheme numbers, so each Subscheme and Netscheme pair gets
        ' its own folder and its own local NOL file.
        AppDataLocalFolder = String.Format(My.Resources.AppDataFolder, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Subscheme, Netscheme)


        'get ready to run and see if it has everything in it
        Directory.CreateDirectory(AppDataLocalFolder)
        ' Plain concatenation: AppDataFolder must end with a path separator or LocalNetDefaultText
        ' must start with one. Otherwise the file lands beside the folder under a joined name.
        LocalRoutingNol = AppDataLocalFolder & My.Resources.LocalNetDefaultText

        'does the nol file exist
        If Not File.Exists(LocalRoutingNol) Then


            'no it doesn't so make it
            Sis.NolCreate(LocalRoutingNol)
            ' The local file goes in slot 0. SetLocalNolExtras inserts the common file in slot 1,
            ' copies from 1 to 0 and saves slot 0, so these indexes must stay paired.
            Sis.NolInsert(LocalRoutingNol, 0, 0)
            Sis.SetSystemVariable(My.Resources.SysVar_NOLFile_FilePath, My.Resources.NOLFile_FilePath & LocalRoutingNol)

            'put in routing layers into NOL
            SetUpRoutingExpressions(Sis)
            SetLocalNolExtras(Sis)
        Else
            Sis.NolInsert(LocalRoutingNol, 0, 0)
            Sis.SetSystemVariable(My.Resources.SysVar_NOLFile_FilePath, My.Resources.NOLFile_FilePath & LocalRoutingNol)
        End If
    End Sub

    ''' <summary>
    ''' Displays the Form that lists out the itinerary for Osm or limited data.
    ''' </summary>
    ''' <param name="sender">
    ''' The object, normally SisApplication
    ''' </param>
    ''' <param name="e">
    ''' The arguement containing the desktop
    ''' </param>
    ''' <remarks> 
    ''' Make sure to dispose of the Desktop before setting SisApplication to nothing
    ''' </remarks>
    Private Sub ItineraryForm(ByVal sender As Object, ByVal e As SisClickArgs)
        ' The click desktop is released before the form opens. Show is non-modal and returns at
        ' once, so the form is given the SisApplication rather than this already disposed desktop.
        e.Desktop.Dispose()
        Dim itinerary As New FormItinerary(_sisApplication)

        itinerary.Show()

    End Sub

    ''' <summary>
    ''' Creates the Expressions for a Local network nol and fills it.
    ''' </summary>
    ''' <param name="Sis">
    ''' The SIS desktop
    ''' </param>
    Private Shared Sub SetUpRoutingExpressions(ByVal Sis As Desktop)
        'Routing DB Expressions
        Dim rexp As New RoutingExpression With {
            .NodeName = My.Resources.RoutingDbExp_NodeName,
            .Units = My.Resources.RoutingExp_Units,
            .ExpressionName = My.Resources.RoutingDbExp_ExpressionName0,
            .Expression = My.Resources.RoutingDbExp_Expression0
        }
        ' One RoutingExpression is reused for all six saves. NodeName and Units stay the same, and
        ' only the name and expression change before each Save.
        rexp.Save(Sis, LocalRoutingNol)

        rexp.ExpressionName = My.Resources.RoutingDbExp_ExpressionName1
        rexp.Expression = My.Resources.RoutingDbExp_Expression1
        rexp.Save(Sis, LocalRoutingNol)

        rexp.ExpressionName = My.Resources.RoutingDbExp_ExpressionName2
        rexp.Expression = My.Resources.RoutingDbExp_Expression2
        rexp.Save(Sis, LocalRoutingNol)

        rexp.ExpressionName = My.Resources.RoutingDbExp_ExpressionNameUPRNResearch
        rexp.Expression = My.Resources.RoutingDbExp_ExpressionUPRNResearch
        rexp.Save(Sis, LocalRoutingNol)

        rexp.ExpressionName = My.Resources.RoutingDbExp_ExpressionNameLockBehind
        rexp.Expression = My.Resources.RoutingDbExp_ExpressionLockBehind
        rexp.Save(Sis, LocalRoutingNol)

        rexp.ExpressionName = My.Resources.RoutingDbExp_ExpressionNamePlaceName
        rexp.Expression = My.Resources.RoutingDbExp_ExpressionPlaceName
        rexp.Save(Sis, LocalRoutingNol)

    End Sub

    ''' <summary>
    ''' Inserts the common NOL file and copies its objects into the local NOL
    ''' </summary>
    ''' <param name="Sis">
    ''' The SIS desktop
    ''' </param>
    Private Shared Sub SetLocalNolExtras(ByVal Sis As Desktop)
        ' The same rule applies here: the assembly path part or Common_Nol must supply the
        ' separator.
        Dim TheCommonNolPath As String = RoutingHelpers.GetExecutingAssemblyPathPart() & My.Resources.Common_Nol

        'Does the Common NOL file exist
        If File.Exists(TheCommonNolPath) Then
            ' Convert.ToInt32(True) is 1, not the -1 that CInt(True) gives in Visual Basic, so
            ' this flag argument receives 1 and the one at NolClose below receives 0.
            Sis.NolInsert(TheCommonNolPath, 1, Convert.ToInt32(True))
            Sis.SetSystemVariable(My.Resources.SysVar_NOLFile_FilePath, My.Resources.NOLFile_FilePath & TheCommonNolPath)

            CopyNolObjectToLocal(Sis, My.Resources.Cimp_Nol_CopyFrom, My.Resources.Cimp_Nol_CopyTo)

            'Html forms
            CopyNolObjectToLocal(Sis, My.Resources.HtmlFrm_Nol_CopyFrom, My.Resources.Html_Nol_Copy_To)
            CopyNolObjectToLocal(Sis, My.Resources.HtmlFrm_Nol_CopyFrom, My.Resources.Html_Nol_Copy_To_2)
            CopyNolObjectToLocal(Sis, My.Resources.HtmlFrm_Nol_CopyFrom, My.Resources.Html_Nol_Copy_To_3)
            CopyNolObjectToLocal(Sis, My.Resources.HtmlFrm_Nol_CopyFrom, My.Resources.Html_Nol_Copy_To_4)
            CopyNolObjectToLocal(Sis, My.Resources.HtmlFrm_Nol_CopyFrom, My.Resources.Html_Nol_Copy_To_5)

            'close after put into SIS.NOL
            Sis.NolClose(1, Convert.ToInt32(False))
            Sis.SetSystemVariable(My.Resources.SysVar_NOLFile_FilePath, My.Resources.NOL_FileObjectRecolor & TheCommonNolPath)
            Sis.NolSave(0)
        End If

    End Sub

    Private Shared Sub CopyNolObjectToLocal(ByVal Sis As Desktop, ByVal copyFrom As String, ByVal copyto As String)
        Try
            ' Each copy failure is swallowed so one missing object does not stop the remaining
            ' copies or startup. Nothing records which copy failed.
            Sis.CopyNolObject(1, 0, copyFrom, copyto)
        Catch
            'just catch it and  go
        End Try

    End Sub

End Class

Public Class LocationPoint
        Implements IEquatable(Of LocationPoint)

    Private _locationName As String
    Private _locationX As Double
    Private _locationY As Double

    Public Sub New(locationName As String, locationX As Double, locationY As Double)
        _locationName = locationName
        _locationX = locationX
        _locationY = locationY
    End Sub

    ''' <summary>
    ''' Double.Parse uses the current culture, so where the comma is the decimal separator "1.5" is
    ''' read as 15. Null or non-numeric text throws.
    ''' </summary>
    Public Sub New(locationName As String, locationX As String, locationY As String)
        _locationName = locationName
        _locationX = Double.Parse(locationX)
        _locationY = Double.Parse(locationY)
    End Sub

    ''' <summary>
    ''' List and combo controls show an item's ToString, so points appear by name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _locationName
    End Function

    Public ReadOnly Property locationName() As String
        Get
            Return _locationName
        End Get
    End Property

    Public ReadOnly Property locationX() As Double
        Get
            Return _locationX
        End Get
    End Property

    Public ReadOnly Property locationY() As Double
        Get
            Return _locationY
        End Get
    End Property

    ''' <summary>
    ''' Two points are equal when their names match; coordinates are ignored. Passing Nothing throws
    ''' NullReferenceException because other is dereferenced.
    ''' </summary>
    Public Overloads Function Equals(other As LocationPoint) As Boolean Implements IEquatable(Of LocationPoint).Equals
        If Me.locationName = other.locationName Then
            Return True
        End If
        Return False
    End Function
End Class
