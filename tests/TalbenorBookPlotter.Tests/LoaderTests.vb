Imports SisHost
Imports Talbenor.BookPlotter
Imports Talbenor.SIS.GisLink.Library

''' <summary>Load, the key map square and Book Plot's licence refusal, through the loader as SIS starts it.</summary>
Public Class LoaderTests

    ''' <summary>
    ''' Load registers its controls with the host. Kind 1 entries are ribbon buttons and kind 0 is
    ''' the context menu item, and the test reads both back in registration order.
    ''' </summary>
    <Fact>
    Public Sub LoadBuildsTheRibbonTheContextMenuAndTheGridFilter()
        Dim host As Host = Start()

        Dim buttons = host.Controls.Where(Function(c) c.Kind = 1).Select(Function(c) c.Text).ToList()
        ' One caption id appears twice, in fifth and sixth place, so two ribbon buttons share a
        ' caption. Assert.Equal compares position by position, so reordering the registrations
        ' fails this line.
        Assert.Equal({Id(-268128417), Id(-268128509), Id(-268128268), Id(-268128642), Id(-268128713), Id(-268128713), Id(-268128537), Id(-268128931)}, buttons)
        Assert.Equal(Id(-268128436), host.Applications(0).RibbonGroup.Text)

        ' Save Book Grid on the context menu: one selected item passing the grid filter.
        Dim item As SisMenuItem = CType(host.Controls.Single(Function(c) c.Kind = 0).Control, SisMenuItem)
        Assert.Equal(Id(-268128966), item.Text)
        Assert.Equal(Id(-268128817), item.Filter)
        ' With MinSelection and MaxSelection both 1, the menu item applies only when exactly one
        ' selected item passes its filter.
        Assert.Equal(1, item.MinSelection)
        Assert.Equal(1, item.MaxSelection)
        ' The filter named on the menu item must also be created during load. The whole recorded
        ' call text is matched, quotes and both arguments included.
        Assert.Contains("Execute GisCreatePropertyFilter(""" & Id(-268128817) & """, """ & Id(-268128782) & """)", host.Calls)
    End Sub

    <Fact>
    Public Sub BookPlotIsRefusedWithoutTheProductLicence()
        Dim host As Host = Start()
        Dim shown As New List(Of Object())
        ' Records the argument array of every GisShowUI$ request and answers with an empty string.
        host.Answers("GisShowUI$") = Function(a)
                                         shown.Add(a)
                                         Return ""
                                     End Function

        Click(host, Id(-268128417))

        ' Single() requires exactly one UI request, and element 1 of its arguments must be the
        ' licence message id.
        Assert.Equal(Id(-268129225), shown.Single()(1))
        Assert.Empty(Application.OpenForms.OfType(Of FormBookPlotter)())
        Assert.DoesNotContain(host.Calls, Function(c) c.Contains(Id(-268131717)))
    End Sub

    <Fact>
    Public Sub KeyMapPlacesTheIndexSquareAndItsTriggerDeselectsOnce()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Template','items':[]}]}"))

        Click(host, Id(-268128268))

        ' Single() proves the click added exactly one item to the Template overlay.
        Dim square As Item = host.Document.Overlays(0).Items.Single()
        Assert.Equal("area", square.Type)
        ' Points 0 and 2 are opposite corners of a square centred on the origin with a half-side
        ' of 0.006. Take(2) drops any third coordinate.
        Assert.Equal({-0.006, -0.006}, square.Points(0).Take(2))
        Assert.Equal({0.006, 0.006}, square.Points(2).Take(2))
        Assert.Equal(-1, square.Props(Id(-268129685)))
        Assert.Equal(Id(-268129388), square.Props(Id(-268129384)))
        Assert.Equal(Id(-268129718), square.Props(Id(-268129348)))

        host.Document.Selection.Add(square)
        ' Firing the trigger with the square selected must empty the selection and unregister the
        ' trigger, so the trigger acts only once.
        host.Fire(Id(-268129282))
        Assert.Empty(host.Document.Selection)
        Assert.False(host.Triggers.ContainsKey(Id(-268129282)))
    End Sub
End Class
