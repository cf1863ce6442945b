Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Join lines: joins the selected points, in selection order, into lines on a new internal
''' overlay. A straight line expression draws one line through them all; a routing expression
''' finds a route for each leg.
''' </summary>
Public Class FormMultiPoint
    Inherits Form

    Private Const ListJoin As String = "JoinLinesSelection"
    Private Const OverlayJoin As String = "Joined lines"
    Private ReadOnly m_sis As Desktop
    Friend ReadOnly OptionTabs As New TabControl With {.Dock = DockStyle.Fill}
    Friend ReadOnly ExpressionTree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Friend ReadOnly ExpressionCombo As New ComboBox With {.Dock = DockStyle.Bottom, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents OkButton As New Button With {.Text = "OK", .Dock = DockStyle.Right}
    Friend WithEvents CloseButton As New Button With {.Text = "Cancel", .Dock = DockStyle.Right}

    Public Sub New(ByVal Sis As Desktop)
        m_sis = Sis
        Text = "Join lines"
        ClientSize = New Size(380, 360)
        Dim sisPage As New TabPage("SIS") With {.Tag = "SIS"}
        sisPage.Controls.AddRange(New Control() {ExpressionTree, ExpressionCombo})
        Dim osrmPage As New TabPage("OSRM") With {.Tag = "OSRM"}
        osrmPage.Controls.Add(New ListBox With {.Name = "lbOsrmExpression", .Dock = DockStyle.Fill})
        Dim valhallaPage As New TabPage("Valhalla") With {.Tag = "VALHALLA"}
        valhallaPage.Controls.Add(New ListBox With {.Name = "lbValhallaExpression", .Dock = DockStyle.Fill})
        OptionTabs.TabPages.AddRange(New TabPage() {sisPage, osrmPage, valhallaPage})
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.AddRange(New Control() {OkButton, CloseButton})
        Controls.AddRange(New Control() {OptionTabs, buttons})
        Loader.RouteCostMessage = String.Empty
    End Sub

    Private Sub FormMultiPoint_Load(sender As Object, e As EventArgs) Handles Me.Load
        RoutingHelpers.InitialiseRoutingPanel(m_sis, RoutingCommand.MultiPoint, Me)
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Dim engine As String = String.Empty
        Dim name As String = String.Empty
        Dim expression As String = String.Empty
        Dim units As String = String.Empty
        Dim noGoArea As String = String.Empty
        ' This call fills engine, name, expression and units from the selected tab. When it
        ' returns False, nothing further runs and no list or overlay is created.
        If Not RoutingExpressions.GetSelectedRoutingExpression(OptionTabs, engine, name, expression, units) Then
            m_sis.ShowUI(gsErrorTitle, gsErrorNoRoutingPoint)
            Return
        End If
        ' The check also yields noGoArea, which later goes into every route leg's label.
        If Not RoutingHelpers.ValidateSpatialFilter(m_sis, ExpressionCombo, noGoArea) Then Return

        m_sis.CreateListFromSelection(ListJoin)
        Dim count As Integer = m_sis.GetListSize(ListJoin)
        ' Fewer than two selected items cannot make a line, so the temporary list is emptied
        ' before returning.
        If count < 2 Then
            m_sis.ShowUI(gsErrorTitle, "Select two or more points to join.")
            RoutingHelpers.ClearListSafely(m_sis, ListJoin)
            Return
        End If
        ' Both arrays hold one entry per list item, at indices 0 to count - 1.
        Dim xs(count - 1), ys(count - 1) As Double
        For i As Integer = 0 To count - 1
            xs(i) = m_sis.GetListItemFlt(ListJoin, i, gslXCoordinate)
            ys(i) = m_sis.GetListItemFlt(ListJoin, i, gslYCoordinate)
        Next
        ' The coordinates are copied out first so that the list can be emptied before any drawing
        ' starts.
        RoutingHelpers.ClearListSafely(m_sis, ListJoin)

        ' The current overlay count becomes the number of the new internal overlay, which is then
        ' made the default overlay before anything is drawn or routed.
        Dim overlay As Integer = m_sis.GetInt(4, 0, gslOverlayCount)
        m_sis.CreateInternalOverlay(OverlayJoin, overlay)
        m_sis.SetInt(4, 0, gslDefaultOverlay, overlay)
        Try
            ' The straight-line case makes one line item through every point in selection order.
            ' For example, three points give MoveTo(p0), LineTo(p1) and LineTo(p2), and then a
            ' single StoreAsLine.
            If expression = Desktop.GIS_TYPE_LINE Then
                m_sis.MoveTo(xs(0), ys(0), 0)
                For i As Integer = 1 To count - 1
                    m_sis.LineTo(xs(i), ys(i), 0)
                Next
                m_sis.StoreAsLine()
                m_sis.UpdateItem()
            Else
                ' In the routing case each consecutive pair is a separate leg. Three points give
                ' two FindRoute calls, p0 to p1 and then p1 to p2, and every leg gets a label
                ' built from the engine and the no-go area.
                For i As Integer = 1 To count - 1
                    m_sis.FindRoute(xs(i - 1), ys(i - 1), 0, xs(i), ys(i), 0, expression, RoutingHelpers.BuildSegmentLabel(engine, True, -1, noGoArea))
                Next
            End If
        Catch ex As Exception
            ' An exception ends the remaining steps or legs, but whatever was already created
            ' stays on the overlay. After the message, the engine and expression choices are still
            ' saved and the form closes.
            m_sis.ShowUI(gsErrorTitle, ex.Message)
        End Try
        ' These are saved after every run that gets this far, including one that failed inside the
        ' Try.
        m_sis.SetProfileStr("RoutingEngineSelected", engine)
        m_sis.SetProfileStr("RoutingExpressionSelected", name)
        Close()
    End Sub
End Class
