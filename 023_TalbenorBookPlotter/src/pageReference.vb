''' <summary>
''' Pairs a page number with a reference string, both set by the constructor.
''' </summary>
Public Class pageReference
    Public pageNo As Integer = 0
    Public pageRef As String = String.Empty
    Public Sub New(pageNumber As Integer, pageReference As String)
        pageNo = pageNumber
        pageRef = pageReference
    End Sub
End Class
