' Registers a GIS add-in whose constructor builds a ribbon group and a context menu item, each
' wired to a click handler here. Handlers share one desktop through the lazily created shared SIS
' property. Most of them dispose the click's own desktop, work through SIS, then dispose it and
' set it to Nothing, so the next read takes over a fresh one. Multi-step tools register
' application triggers and remove them in whichever callback ends the step, with instance flags so
' triggers are not added twice. Shared helpers parse extent and position strings under the
' invariant culture, and private helpers give the angle and distance between two picked points.
Imports System.IO
Imports Talbenor.SIS.GisLink.Library
<GisLinkProgram("Talbenor Housing Toolkit", "{""FeatureName"":""SIS|GL|HousingTk""}")> _
Public Class Loader

    ''' <summary>
    ''' Pen and brush style strings that StyleSelectedBoundary applies to the selected item.
    ''' </summary>
    Public Const BOUNDARY_PEN As String = "P_SOLID_255:0:0_80_40"
    Public Const BOUNDARY_BRUSH As String = "B_HT_0:0:0_255:255:0"

    ''' <summary>
    ''' Set by LaunchShowTools(SisTriggerArgs) and cleared by hideForm, which chooses its branch by
    ''' this flag.
    ''' </summary>
    Private m_MainDlgVisible As Boolean = False
    ''' <summary>
    ''' True while the two notice triggers are registered, so LaunchShowTools(SisClickArgs) adds
    ''' them once and hideForm removes them once.
    ''' </summary>
    Private m_NoticeTriggersRegistered As Boolean = False
    ''' <summary>
    ''' Guard for TOOL_NewRotatedArea, cleared by its early exits or by EndNewRotatedArea.
    ''' </summary>
    Private m_NewRotatedAreaRunning As Boolean = False

    ''' <summary>
    ''' Set by the constructor; the SIS property and every trigger call reach the application
    ''' through it, so nothing here works before construction.
    ''' </summary>
    Public Shared APP As SisApplication

    ''' <summary>
    ''' Backing field for SIS; Nothing means the next read takes over a new desktop.
    ''' </summary>
    Private Shared m_SIS As Desktop

    Public Sub New(ByVal SISApplication As SisApplication)
        ' Stored before anything else, since the ribbon setup and dummy both use APP.
        APP = SISApplication

        Try
            ' define the ribbon group
            Dim rbGroup As SisRibbonGroup = APP.RibbonGroup
            rbGroup.Text = "SIS|GL|Tools"

            ' This ribbon button and the context menu item below both call the no-schema outline
            ' handler; the schema variant sits in the smaller group further down.
            Dim TB_AutoOutlineButton As New SisRibbonButton("SIS|GL|AutoOutline",
                                                           New SisClickHandler(AddressOf TOOL_AutoOutlineWithoutSchema))

            TB_AutoOutlineButton.Help = "SIS|GL|AutoOutline"
            TB_AutoOutlineButton.Description = "SIS|GL|HT_TXT_AutoOutline"
            TB_AutoOutlineButton.Icon = ResourceHelper.GetIcon01()
            TB_AutoOutlineButton.LargeImage = True
            TB_AutoOutlineButton.MinSelection = 1
            TB_AutoOutlineButton.MaxSelection = 1
            TB_AutoOutlineButton.MinStatus = 2
            TB_AutoOutlineButton.Class = "SIS|GL|Housing_Drop"
            rbGroup.Controls.Add(TB_AutoOutlineButton)

            Dim outlinemenu As New SisMenuItem("SIS|GL|AutoOutline", New SisClickHandler(AddressOf TOOL_AutoOutlineWithoutSchema))
            outlinemenu.MinSelection = 1
            APP.ContextMenu.MenuItems.Add(outlinemenu)

            Dim TB_Notices As New SisRibbonButton("SIS|GL|HT_OUT_Notices",
                                                        New SisClickHandler(AddressOf LaunchShowTools))

            TB_Notices.Help = "SIS|GL|HT_OUT_Notices"
            TB_Notices.Description = "SIS|GL|HT_OUT_TXT_Notices"
            TB_Notices.Icon = ResourceHelper.GetIcon10()
            TB_Notices.LargeImage = True
            TB_Notices.MinSelection = 0
            TB_Notices.MaxSelection = -1
            TB_Notices.Class = "SIS|GL|ACCComAttrib"
            rbGroup.Controls.Add(TB_Notices)

            Dim OutlineGroup As New SisRibbonControlGroup

            Dim TB_AutoOutlineWithSchema As New SisRibbonButton("SIS|GL|AutoOutline", New SisClickHandler(AddressOf TOOL_AutoOutline))
            TB_AutoOutlineWithSchema.Help = "SIS|GL|HT_PointMarkers_help"
            TB_AutoOutlineWithSchema.Description = "SIS|GL|HT_PointMarkers_Desc"
            TB_AutoOutlineWithSchema.Icon = ResourceHelper.GetIcon02()
            TB_AutoOutlineWithSchema.LargeImage = False
            TB_AutoOutlineWithSchema.MinSelection = 1
            TB_AutoOutlineWithSchema.MaxSelection = 1
            TB_AutoOutlineWithSchema.MinStatus = 2
            TB_AutoOutlineWithSchema.Class = "SIS|GL|Housing_Drop"
            OutlineGroup.Controls.Add(TB_AutoOutlineWithSchema)

            Dim TB_DrawBoundary As New SisRibbonButton("SIS|GL|DrawBoundary", New SisClickHandler(AddressOf TOOL_DrawBoundary))
            TB_DrawBoundary.Help = "SIS|GL|DrawBoundary"
            TB_DrawBoundary.Description = "SIS|GL|HT_DrawBoundary_Desc"
            TB_DrawBoundary.Icon = ResourceHelper.GetIcon09()
            TB_DrawBoundary.LargeImage = False
            TB_DrawBoundary.MinSelection = 0
            TB_DrawBoundary.MaxSelection = -1
            TB_DrawBoundary.Class = "SIS|GL|ACCComAttrib"
            OutlineGroup.Controls.Add(TB_DrawBoundary)

            Dim TB_ShowAttributes As New SisRibbonButton("SIS|GL|PlotSubAreas", New SisClickHandler(AddressOf TOOL_ShowAttributes))
            TB_ShowAttributes.Help = "SIS|GL|PlotSubAreas"
            TB_ShowAttributes.Description = "SIS|GL|PlotSubAreas_Desc"
            TB_ShowAttributes.Icon = ResourceHelper.GetIcon07()
            TB_ShowAttributes.LargeImage = False
            TB_ShowAttributes.MinSelection = 1
            TB_ShowAttributes.MaxSelection = 1
            TB_ShowAttributes.Class = "SIS|GL|ACCComAttrib"
            OutlineGroup.Controls.Add(TB_ShowAttributes)

            Dim TB_DisperseAllPoints As New SisRibbonButton("SIS|GL|LabelSubArea", New SisClickHandler(AddressOf TOOL_DisperseAllPoints))
            TB_DisperseAllPoints.Help = "SIS|Gl|LabelSubArea"
            TB_DisperseAllPoints.Description = "SIS|GL|LabelSubArea_Desc"
            TB_DisperseAllPoints.Icon = ResourceHelper.GetIcon05()
            TB_DisperseAllPoints.LargeImage = False
            TB_DisperseAllPoints.MinSelection = 0
            TB_DisperseAllPoints.MaxSelection = -1
            TB_DisperseAllPoints.Class = "SIS|GL|ACCComAttrib"
            OutlineGroup.Controls.Add(TB_DisperseAllPoints)
            rbGroup.Controls.Add(OutlineGroup)


            Dim DrawingSheet As New SisRibbonControlGroup

            Dim TB_NeighbourNotification As New SisRibbonButton("SIS|GL|ArrangeSheets", New SisClickHandler(AddressOf TOOL_NeighbourNotification))
            TB_NeighbourNotification.Help = "SIS|GL|ArrangeSheets"
            TB_NeighbourNotification.Description = "SIS|GL|HT_ArrangeSheets_Desc"
            TB_NeighbourNotification.Icon = ResourceHelper.GetIcon08()
            TB_NeighbourNotification.LargeImage = False
            TB_NeighbourNotification.MinSelection = 1
            TB_NeighbourNotification.MaxSelection = -1
            TB_NeighbourNotification.MinStatus = 2
            TB_NeighbourNotification.Class = "SIS|GL|ACCComAttrib"
            DrawingSheet.Controls.Add(TB_NeighbourNotification)

            Dim TB_PolyCentroid As New SisRibbonButton("SIS|GL|HT_AutoAnalyse", New SisClickHandler(AddressOf TOOL_PolyCentroid))
            TB_PolyCentroid.Help = "SIS|GL|HT_AutoAnalyse"
            TB_PolyCentroid.Description = "SIS|GL|HT_AutoAnl_Desc1"
            TB_PolyCentroid.Icon = ResourceHelper.GetIcon04()
            TB_PolyCentroid.LargeImage = False
            TB_PolyCentroid.MinSelection = 0
            TB_PolyCentroid.MaxSelection = -1
            TB_PolyCentroid.Class = "SIS|GL|ACCComAttrib"
            DrawingSheet.Controls.Add(TB_PolyCentroid)

            Dim TB_NewRotatedArea As New SisRibbonButton("SIS|GL|HT_AutoAnalyse3DVF", New SisClickHandler(AddressOf TOOL_NewRotatedArea))
            TB_NewRotatedArea.Help = "SIS|GL|HT_AutoAnalyse3DVF"
            TB_NewRotatedArea.Description = "SIS|GL|HT_AutoAdvAnno_Desc"
            TB_NewRotatedArea.Icon = ResourceHelper.GetIcon03()
            TB_NewRotatedArea.LargeImage = False
            TB_NewRotatedArea.MinSelection = -1
            TB_NewRotatedArea.MaxSelection = -1
            TB_NewRotatedArea.Class = "SIS|GL|ACCComAttrib"
            DrawingSheet.Controls.Add(TB_NewRotatedArea)

            Dim TB_DisperseSelectedPoints As New SisRibbonButton("SIS|GL|HT_LegalAreas", New SisClickHandler(AddressOf TOOL_DisperseSelectedPoints))
            TB_DisperseSelectedPoints.Help = "SIS|GL|HT_LegalAreas"
            TB_DisperseSelectedPoints.Description = "SIS|GL|HT_LegalAreas_Desc"
            TB_DisperseSelectedPoints.Icon = ResourceHelper.GetIcon06()
            TB_DisperseSelectedPoints.LargeImage = False
            TB_DisperseSelectedPoints.MinSelection = 1
            TB_DisperseSelectedPoints.MaxSelection = -1
            TB_DisperseSelectedPoints.Class = "SIS|GL|ACCComAttrib"
            DrawingSheet.Controls.Add(TB_DisperseSelectedPoints)
            rbGroup.Controls.Add(DrawingSheet)

            ' Runs once, after all ribbon groups are added; see dummy.
            dummy()

        Catch ex As Exception

            ' A failure while building the ribbon is shown to the user instead of escaping the
            ' constructor.
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' A read after the field is cleared takes over a new desktop from APP. Setters either hand in
    ''' a click's desktop or set Nothing after disposing, so the next tool starts fresh.
    ''' </summary>
    Public Shared Property SIS() As Desktop
        Get
            If m_SIS Is Nothing Then
                m_SIS = APP.TakeoverDesktop()
            End If
            Return m_SIS
        End Get
        Set(ByVal value As Desktop)
            m_SIS = value
        End Set
    End Property

    ''' <summary>
    ''' Trigger-signature overload: releases the trigger's desktop and only marks the dialog flag as
    ''' set.
    ''' </summary>
    Private Sub LaunchShowTools(ByVal sender As Object, ByVal e As SisTriggerArgs)
        CType(e, SisClickArgs).Desktop.Dispose()
        If Not m_MainDlgVisible Then
            m_MainDlgVisible = True
        End If
    End Sub

    Private Sub hideForm(ByVal sender As Object, ByVal e As SisTriggerArgs)
        CType(e, SisClickArgs).Desktop.Dispose()

        ' With the flag set, hideForm clears it and relaunches using a SisClickArgs rebuilt from
        ' this trigger's desktop, window and tag. Otherwise it removes both notice triggers and
        ' resets the registration flag, so the next launch adds them again.
        If m_MainDlgVisible Then
            m_MainDlgVisible = False
            LaunchShowTools(Me, New SisClickArgs(CType(e, SisClickArgs).Desktop, CType(e, SisClickArgs).MainWindow, CType(e, SisClickArgs).Tag))
        Else
            APP.RemoveTrigger("SIS|GL|TOG_ANNO", AddressOf hideForm)
            APP.RemoveTrigger("SIS|GL|NEW_AREA", AddressOf LaunchShowTools)
            m_NoticeTriggersRegistered = False
        End If
    End Sub

    Private Sub LaunchShowTools(ByVal sender As Object, ByVal e As SisClickArgs)
        e.Desktop.Dispose()

        ' A trigger with the same name as the group type created below calls back into
        ' LaunchShowTools.
        If Not m_NoticeTriggersRegistered Then
            APP.AddTrigger("SIS|GL|TOG_ANNO", AddressOf hideForm)
            APP.AddTrigger("SIS|GL|NEW_AREA", AddressOf LaunchShowTools)
            m_NoticeTriggersRegistered = True
        End If
        ' A negative default area skips the scale copy, leaving xDefaultSheetScale unchanged.
        Dim AreaKey As Integer = SIS.GetInt(4, 0, "xDefaultArea")   'zero based index.
        If AreaKey >= 0 Then
            Dim MasterAreaKey As Integer = SIS.GetInt(5, AreaKey, "xMasterLink")
            Dim NewSheetScale As Double
            ' For example, area 3 with xMasterLink -1 reads its own xSheetScale from (5,3); with a
            ' master link and xMasterKey 7 it reads the scale from (6,7) instead.
            If MasterAreaKey = -1 Then  'This is the Master area
                NewSheetScale = SIS.GetFlt(5, AreaKey, "xSheetScale")
            Else
                Dim MasterKey As Integer = SIS.GetInt(5, AreaKey, "xMasterKey")
                NewSheetScale = SIS.GetFlt(6, MasterKey, "xSheetScale")
            End If
            SIS.SetFlt(4, 0, "xDefaultSheetScale", NewSheetScale)
        End If
        ' Registers the group type, then creates a group holding one point of that type at the
        ' origin and commits it with UpdateItem.
        SIS.RegisterGroupType("SIS|GL|NEW_AREA")
        SIS.CreateGroup(String.Empty)
        SIS.CreatePoint(0, 0, 0, "SIS|GL|NEW_AREA", 0, 1)
        SIS.UpdateItem()
        SIS.Dispose()
        SIS = Nothing
    End Sub

    Private Sub TOOL_ShowAttributes(ByVal sender As Object, ByVal e As SisClickArgs)
        Try
            e.Desktop.Dispose()
            ' Opens the first selected item before the attribute dialog; this button is limited to
            ' exactly one selected item.
            SIS.OpenSel(0)
            SchemaDialog.ShowAttributes()
            SIS.Dispose()
            SIS = Nothing
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub TOOL_AutoOutline(ByVal sender As Object, ByVal e As SisClickArgs)
        Try
            ' Hands this click's desktop to the shared property, so code reading Loader.SIS during
            ' ApplyAutoOutline uses it.
            SIS = e.Desktop
            Dim AO As New AutoOutline()
            ' ShowSchema is the only difference from TOOL_AutoOutlineWithoutSchema.
            AO.ShowSchema = True
            AO.ApplyAutoOutline()
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub TOOL_AutoOutlineWithoutSchema(ByVal sender As Object, ByVal e As SisClickArgs)
        Try
            SIS = e.Desktop
            Dim AO As New AutoOutline()
            AO.ShowSchema = False
            AO.ApplyAutoOutline()
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub TOOL_NeighbourNotification(ByVal sender As Object, ByVal e As SisClickArgs)
        e.Desktop.Dispose()
        Dim frm As New NeighbourNotificationDialog
        ' The dialog is modal, so SIS is released only after it closes.
        frm.ShowDialog()
        SIS.Dispose()
        SIS = Nothing
    End Sub

    Private Sub TOOL_PolyCentroid(ByVal sender As Object, ByVal e As SisClickArgs)
        e.Desktop.Dispose()
        ' Runs the command through a freshly taken-over desktop and releases it straight after.
        SIS.DoCommand("SIS|GL|PolyCentroid")
        SIS.Dispose()
        SIS = Nothing
    End Sub

    ''' <summary> begin process </summary>
    Private Sub TOOL_NewRotatedArea(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Guards against a second run while the two picks or the new-area command are pending;
        ' every exit path clears it, or EndNewRotatedArea does.
        If Not m_NewRotatedAreaRunning Then

            m_NewRotatedAreaRunning = True
            e.Desktop.Dispose()
            ' Cursor cue for the first pick, which becomes the origin of the rotated axes.
            SIS.SetStr(2, 0, "Cursor", "MoveLoc")
            Dim x1, y1, x2, y2, ret As Double
            ' A zero return from GetPosEx is taken as an abandoned pick: the flag is cleared and
            ' the desktop released before leaving.
            If SIS.GetPosEx(x1, y1, ret) = 0 Then
                m_NewRotatedAreaRunning = False
                SIS.Dispose()
                SIS = Nothing
                Exit Sub

            End If
            ' The second pick sets the direction of the rotated x axis.
            SIS.SetStr(2, 0, "Cursor", "RotateLoc")
            If SIS.GetPosEx(x2, y2, ret) = 0 Then
                m_NewRotatedAreaRunning = False
                SIS.Dispose()
                SIS = Nothing
                Exit Sub
            End If

            ' Angle in degrees from the first pick to the second. For example, picks (10,10) and
            ' (10,20) give 90, which becomes about 1.5708 radians for SetAxesAngle.
            Dim Angle = ComputeAngleFromPoints(x1, y1, x2, y2)

            Angle = DegreesToRadians(Angle)
            Dim Distance = PointsDistance(x1, y1, x2, y2)
            ' The axes are moved to the first pick and turned by the angle, so the new-area
            ' command runs in that frame until EndNewRotatedArea calls SetAxesNormal.
            SIS.MoveAxes(x1, y1, 0)

            SIS.SetAxesAngle(Angle)
            Try
                ' Any of the three events ends the run; registration failures are swallowed so the
                ' command still starts.
                APP.AddTrigger("GET_CLICK_POS_END", AddressOf EndNewRotatedArea)
                APP.AddTrigger("CANCEL", AddressOf EndNewRotatedArea)
                APP.AddTrigger("NEW_AREA", AddressOf EndNewRotatedArea)
            Catch
            End Try
            ' SIS is released right after the command starts; EndNewRotatedArea later works
            ' through a newly taken-over desktop.
            SIS.DoCommand("SIS|GL|NEW_AREA")
            SIS.Dispose()
            SIS = Nothing
        Else
            ' A run is already pending, so this click only releases its desktop.
            e.Desktop.Dispose()
        End If
    End Sub

    Private Sub EndNewRotatedArea(ByVal sender As Object, ByVal e As SisTriggerArgs)
        ' Cleared first, so a failure further down still lets the tool start again.
        m_NewRotatedAreaRunning = False

        Try
            ' Copies xNewArea from list 16 onto the first selected item and commits it. A failure
            ' here is ignored so the axes and triggers are still restored.
            SIS.OpenSel(0)
            Dim xNewArea = SIS.GetInt(16, 0, "xNewArea") 'Recover newarea key
            SIS.SetInt(0, 0, "xNewArea", xNewArea)
            SIS.UpdateItem()
        Catch
        End Try

        ' Puts the axes back and redraws them, undoing the move and rotation set by
        ' TOOL_NewRotatedArea.
        SIS.SetAxesNormal()
        SIS.DoCommand("SIS|GL|VIEWAXES")

        ' All three are removed, so whichever event fired first ends the run and the others no
        ' longer call back.
        APP.RemoveTrigger("GET_CLICK_POS_END", AddressOf EndNewRotatedArea)
        APP.RemoveTrigger("CANCEL", AddressOf EndNewRotatedArea)
        APP.RemoveTrigger("NEW_AREA", AddressOf EndNewRotatedArea)
        SIS.Dispose()
        SIS = Nothing

    End Sub

    Private Sub TOOL_DisperseSelectedPoints(ByVal sender As Object, ByVal e As SisClickArgs)
        ' The click's desktop goes to the dialog and is disposed only after the modal dialog
        ' closes; the False argument is the only difference from TOOL_DisperseAllPoints.
        Dim frm As New FormDispersePoints(e.Desktop, False)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        e.Desktop.Dispose()
        ' Clears the shared desktop so the next tool takes over a new one.
        SIS = Nothing
    End Sub

    Private Sub TOOL_DisperseAllPoints(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Same dialog as TOOL_DisperseSelectedPoints; only the second constructor argument differs.
        Dim frm As New FormDispersePoints(e.Desktop, True)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        e.Desktop.Dispose()
        SIS = Nothing
    End Sub

    Private Sub TOOL_DrawBoundary(ByVal sender As Object, ByVal e As SisClickArgs)
        ' Triggers are added before SEL_CAD starts so the first selection change is caught; a pen
        ' selection cancels without styling.
        APP.AddTrigger("PEN_SEL", AddressOf CancelDrawBoundary)
        APP.AddTrigger("NEW_SEL", AddressOf StyleSelectedBoundary)
        APP.AddTrigger("REMOVE_SEL", AddressOf StyleSelectedBoundary)
        e.Desktop.DoCommand("SIS|GL|SEL_CAD")
        e.Desktop.Dispose()
    End Sub

    Private Sub StyleSelectedBoundary(ByVal sender As Object, ByVal e As SisTriggerArgs)

        ' Copies the current selection into a named list, opens it, sets the boundary pen and
        ' brush and commits with UpdateItem.
        SIS.CreateListFromSelection("SIS|BZ|SelList")
        SIS.OpenList("SIS|BZ|SelList", 0)
        SIS.SetStr(0, 0, "Pen", BOUNDARY_PEN)
        SIS.SetStr(0, 0, "Brush", BOUNDARY_BRUSH)
        SIS.UpdateItem()

        ' Redraws the axes, then shows the attribute dialog.
        SIS.DoCommand("SIS|GL|VIEWAXES")
        SchemaDialog.ShowAttributes()

        ' Same three removals as CancelDrawBoundary, so whichever callback runs first ends the
        ' session.
        APP.RemoveTrigger("PEN_SEL", AddressOf CancelDrawBoundary)
        APP.RemoveTrigger("NEW_SEL", AddressOf StyleSelectedBoundary)
        APP.RemoveTrigger("REMOVE_SEL", AddressOf StyleSelectedBoundary)
        SIS.Dispose()
        SIS = Nothing
    End Sub

    ''' <summary>
    ''' Fired by PEN_SEL: drops all three triggers without styling anything.
    ''' </summary>
    Private Sub CancelDrawBoundary(ByVal sender As Object, ByVal e As SisTriggerArgs)
        APP.RemoveTrigger("PEN_SEL", AddressOf CancelDrawBoundary)
        APP.RemoveTrigger("NEW_SEL", AddressOf StyleSelectedBoundary)
        APP.RemoveTrigger("REMOVE_SEL", AddressOf StyleSelectedBoundary)
        SIS.Dispose()
        SIS = Nothing
    End Sub

    ''' <summary>
    ''' Shows a TopMostMessageBox titled with the ribbon group text and returns the button the user
    ''' chose.
    ''' </summary>
    Public Shared Function topMostMsgBox(ByVal prompt As String, ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon) As MsgBoxResult
        Dim msg As New TopMostMessageBox(prompt, button, icon, "SIS|GL|Tools")
        Return msg.show()
    End Function

    ''' <summary>
    ''' Parses an extent string into two corners under the invariant culture, so a '.' decimal
    ''' separator reads the same in any user locale. Returns true only when SplitExtent returns -1.
    ''' </summary>
    Public Shared Function sisSplitExtent(ByVal sis As Desktop, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByVal strExtent As String) As Boolean
        Dim bReturn As Boolean = False
        Dim OldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        Try
            bReturn = sis.SplitExtent(x1, y1, z1, x2, y2, z2, strExtent) = -1
        Catch
            x1 = -1
            y1 = -1
            z1 = -1
            x2 = -1
            y2 = -1
            z2 = -1
            bReturn = False
        End Try
        System.Threading.Thread.CurrentThread.CurrentCulture = OldCultureInfo
        Return bReturn
    End Function

    ''' <summary>
    ''' Same pattern as sisSplitExtent for one position: success only when SplitPos returns -1, and
    ''' all three outputs become -1 on an exception.
    ''' </summary>
    Public Shared Function sisSplitPos(ByVal sis As Desktop, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal strPos As String) As Boolean
        Dim bReturn As Boolean = False
        Dim OldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        Try
            bReturn = sis.SplitPos(x, y, z, strPos) = -1
        Catch
            x = -1
            y = -1
            z = -1
            bReturn = False
        End Try
        System.Threading.Thread.CurrentThread.CurrentCulture = OldCultureInfo
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the direction from the first point to the second in degrees, counterclockwise from
    ''' +x, from 0 up to but not including 360.
    ''' </summary>
    Private Function ComputeAngleFromPoints(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double) As Double
        Dim dAngle As Double = 0
        ' Vertical case first, avoiding a division by zero; identical points also land here and
        ' give 270.
        If dX2 = dX1 Then
            dAngle = (If(dY2 > dY1, 90, 270))
        Else
            If dY2 = dY1 Then
                dAngle = If(dX2 > dX1, 0, 180)
            Else
                ' Atan only covers -90 to 90, so quadrant offsets are added. From (0,0): to (1,1)
                ' gives 45, to (-1,1) gives -45+180 = 135, to (-1,-1) gives 45+180 = 225, to
                ' (1,-1) gives -45+360 = 315.
                If dY2 > dY1 Then
                    If dX2 > dX1 Then
                        dAngle = (Math.Atan((dY2 - dY1) / (dX2 - dX1)) * 180 / Math.PI)
                    Else
                        dAngle = ((Math.Atan((dY2 - dY1) / (dX2 - dX1)) + (Math.PI)) * 180 / Math.PI)
                    End If
                ElseIf dY2 < dY1 Then
                    If dX2 > dX1 Then
                        dAngle = ((Math.Atan((dY2 - dY1) / (dX2 - dX1)) + (Math.PI * 2)) * 180 / Math.PI)
                    Else
                        dAngle = ((Math.Atan((dY2 - dY1) / (dX2 - dX1)) + (Math.PI)) * 180 / Math.PI)
                    End If
                End If
            End If
        End If
        Return dAngle
    End Function

    ''' <summary>
    ''' Straight-line distance; for example, (0,0) to (3,4) gives 5.
    ''' </summary>
    Private Function PointsDistance(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double) As Double
        Return Math.Sqrt(Math.Pow((dX2 - dX1), 2) + Math.Pow((dY2 - dY1), 2))
    End Function

    ''' <summary>
    ''' For example, 180 gives π; the ByRef argument is only read.
    ''' </summary>
    Private Function DegreesToRadians(ByRef dAngle As Double) As Double
        Return dAngle / 180 * Math.PI
    End Function

    ''' <summary>
    ''' When codesign\certificate.gsc exists beside the add-in assembly, checks each FilePath in
    ''' list 8 case-insensitively. If the path is absent, it inserts the file at position 0 and sets
    ''' xNolTimeStamp to a fixed prefix followed by the path. Errors after the file check are
    ''' ignored, and the desktop is disposed whenever one was taken over.
    ''' </summary>
    Private Sub dummy()
        Dim LoadVersion As Desktop = Nothing
        Dim certFile = "codesign\certificate.gsc"
        Dim mysign = GetExeLocation() & "\" & certFile
        If File.Exists(mysign) Then
            Try
                LoadVersion = APP.TakeoverDesktop()
                Dim exists = False
                For licx = 0 To LoadVersion.GetNumNol() - 1

                    If String.Compare(LoadVersion.GetStr(8, licx, "FilePath"), mysign, True) = 0 Then
                        exists = True
                        Exit For

                    End If
                Next
                If Not exists Then
                    LoadVersion.NolInsert(mysign, 0, Convert.ToInt32(True))
                    LoadVersion.SetSystemVariable("xNolTimeStamp", "1332271" & mysign)
                End If
            Catch
            End Try
            If Not IsNothing(LoadVersion) Then
                LoadVersion.Dispose()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Folder of the running add-in assembly, worked out by GetFolderFromFileName.
    ''' </summary>
    Public Function GetExeLocation() As String
        Return GetFolderFromFileName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Returns everything before the last directory separator. For example, "C:\Addins\Tk.dll"
    ''' gives "C:\Addins". No separator, or one at index 0 or 1, gives an empty string.
    ''' </summary>
    Public Function GetFolderFromFileName(path As String) As String
        Dim delimiter As Integer = path.LastIndexOf(IO.Path.DirectorySeparatorChar)
        If delimiter <= 1 Then
            Return String.Empty
        End If
        Return path.Substring(0, delimiter)
    End Function

End Class
