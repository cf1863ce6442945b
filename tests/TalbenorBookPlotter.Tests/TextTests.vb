Imports SisHost
Imports Talbenor.BookPlotter

''' <summary>The Add Text window places a page number marker and labels the item SIS selects next.</summary>
Public Class TextTests

    <Fact>
    Public Sub PageNumberMarkerIsPlacedThenWrittenIntoTheSelectedItem()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Template','items':[]}]}"))
        ' The button opens its window without blocking, so OpenForm can find it afterwards among
        ' the open forms.
        Click(host, Id(-268128509))
        Dim form As FormTextAndPageNumbers = OpenForm(Of FormTextAndPageNumbers)()
        Try
            Field(Of ListBox)(form, "ToolList").SelectedIndex = 2
            ' The padded " 7 " shows that the number is trimmed: the field later holds "7 Page ",
            ' and the label appends the marker text "PageNumber".
            Field(Of TextBox)(form, "PageNumberBox").Text = " 7 "
            Field(Of Button)(form, "PageNumberButton").PerformClick()

            Dim marker As Item = host.Document.Overlays(0).Items.Single()
            Assert.Equal("text", marker.Type)
            Assert.Equal("PageNumber", marker.Props("#TEXT"))
            Assert.True(host.Triggers.ContainsKey("SIS_EVENT_TOOL_SELECTED"))

            host.Document.Selection.Add(marker)
            ' Firing the tool-selected event writes into the selected marker, clears the selection
            ' and removes its own trigger.
            host.Fire("SIS_EVENT_TOOL_SELECTED")
            Assert.Equal("7 Page ", marker.Props("#FIELD"))
            Assert.Equal("7 Page PageNumber", marker.Props(Id(-268138546)))
            Assert.Empty(host.Document.Selection)
            Assert.False(host.Triggers.ContainsKey("SIS_EVENT_TOOL_SELECTED"))
        Finally
            ' Closing in Finally keeps this window out of Application.OpenForms for later tests,
            ' even when an assertion fails.
            form.Close()
        End Try
    End Sub
End Class
