Imports SisHost
Imports Talbenor.BookPlotter

''' <summary>Overlap styles and user grid: the dialogs the ribbon opens, filled in and confirmed.</summary>
Public Class GridTests

    <Fact>
    Public Sub UserGridMakesOneNumberedRectanglePerCellOnANewOverlay()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Streets','items':[]}]}"))
        Using boxes As New MessageBoxes(),
              dialog As New WhenShown(Of FormUserGrid)(
                Sub(f)
                    Field(Of RadioButton)(f, "GridRadioButton").Checked = True
                    Field(Of TextBox)(f, "ColumnCountBox").Text = "2"
                    Field(Of TextBox)(f, "RowCountBox").Text = "3"
                    Field(Of TextBox)(f, "CellWidthBox").Text = "50"
                    Field(Of TextBox)(f, "CellHeightBox").Text = "40"
                    Field(Of Button)(f, "OkButton").PerformClick()
                End Sub)
            Click(host, Id(-268128713))
            Assert.True(dialog.Shown)
        End Using

        Dim grid As Overlay = host.Document.Overlays(1)
        Assert.Equal(Id(-268130946), grid.Name)
        Assert.Equal(1, host.Document.CurrentOverlay)
        Assert.Equal(6, grid.Items.Count)
        ' Columns run right from x 0, rows down from y 0; row and column are stored 1-based.
        Dim last As Item = grid.Items.Last()
        Assert.Equal({50.0, -80.0}, last.Points(0).Take(2))
        Assert.Equal({100.0, -120.0}, last.Points(2).Take(2))
        Assert.Equal(3, last.Props(Id(-268130851)))
        Assert.Equal(2, last.Props(Id(-268130836)))
        Assert.Equal(String.Join(Id(-268130228), {"2", "3", "50", "40"}), last.Props(Id(-268129737)))
        Assert.True(host.Triggers.ContainsKey(Id(-268129282)))
    End Sub

    <Fact>
    Public Sub OverlapStylesSavesTheStyleFoldersToTheProfile()
        Dim host As Host = Start()
        host.Document.Profile("PixieStyles") = "Old pens"
        host.Document.Profile("PixieFillStyles") = "Old brushes"
        Using boxes As New MessageBoxes(),
              dialog As New WhenShown(Of FormOverlapStyles)(
                Sub(f)
                    Field(Of ComboBox)(f, "PenFolderCombo").Text = "Not in the catalog"
                    Field(Of Button)(f, "OkButton").PerformClick()
                End Sub)
            Click(host, Id(-268128642))
            Assert.True(dialog.Shown)
            ' The catalog type names are hidden strings: with the placeholder neither "Pen" nor
            ' "Brush" passes the check, so both lists stay empty and say so.
            Assert.Equal({Id(-268113123) & "Pen" & Id(-268113118), Id(-268113123) & "Brush" & Id(-268113118)}, boxes.Texts)
        End Using

        ' A folder that is not in its list is cleared, so the profile is emptied, not left as it was.
        Assert.Equal("", host.Document.Profile("PixieStyles"))
        Assert.Equal("", host.Document.Profile("PixieFillStyles"))
    End Sub
End Class
