Imports SisHost
Imports Talbenor.BookPlotter

''' <summary>
''' Save grid (from the context menu) and recall grid. Both open a file dialog whose
''' filter is a hidden string; with the placeholder (the id as text) that filter is not a valid
''' filter, so both jobs end there, before a file is written or read.
''' </summary>
Public Class GridFileTests

    Private Shared Function Cell(row As Integer, col As Integer, ref As String) As String
        Return $"{{'type':'point','points':[[{col * 100},{-row * 50}]],'props':{{'{Id(-268130851)}':{row},'{Id(-268130836)}':{col},'{Id(-268129795)}':'{ref}','{Id(-268129737)}':'2,2,100,50'}}}}"
    End Function

    <Fact>
    Public Sub SaveGridScansEachCellOfTheSelectedGridThenAsksForTheFile()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Grid','items':[" & Cell(1, 1, "A1") & "," & Cell(1, 2, "A2") & "," & Cell(2, 2, "B2") & "]}]}"))
        host.Document.Selection.Add(host.Document.Overlays(0).Items(0))
        ' SIS evaluates the property filters; the stand-in does not, so the test plays the cell filter
        ' the add-in defines before each scan: "<prefix>row<separator>col".
        host.Answers("GisEvaluate@") = Function(a) 0
        host.Answers("GisScanList&") =
            Function(a)
                Dim definition As String = host.Calls.Last(Function(c) c.StartsWith("Execute GisCreatePropertyFilter(""" & Id(-268129958) & """")).Split(""""c)(3)
                Dim rowCol() As String = definition.Substring(Id(-268129945).Length).Split({Id(-268129929)}, StringSplitOptions.None)
                Dim cells = host.Document.Lists(CStr(a(1))).Where(Function(i) CInt(i.Props(Id(-268130851))) = CInt(rowCol(0)) AndAlso CInt(i.Props(Id(-268130836))) = CInt(rowCol(1))).ToList()
                host.Document.Lists(CStr(a(0))) = cells
                Return cells.Count
            End Function

        Dim e As ArgumentException = Assert.Throws(Of ArgumentException)(Sub() host.Click(Id(-268128966)))

        Assert.Contains("filter", e.Message)
        Assert.Equal(4, host.Calls.Where(Function(c) c.StartsWith("Request GisScanList&")).Count())
        ' The page reference of every occupied cell is read, row by row.
        Assert.Equal({"A1", "A2", "B2"}, host.Calls.Where(Function(c) c.StartsWith("Request GisGetListItemStr$")).Select(Function(c) c.Split(""""c).Reverse().Skip(1).First()))
    End Sub

    <Fact>
    Public Sub RecallGridAsksForTheFileBeforeMakingAnOverlay()
        Dim host As Host = Start(Map("{'overlays':[{'name':'Streets','items':[]}]}"))

        Assert.Throws(Of ArgumentException)(Sub() host.Click(Id(-268128931)))

        Assert.Equal({"Streets"}, host.Document.Overlays.Select(Function(o) o.Name))
    End Sub
End Class
