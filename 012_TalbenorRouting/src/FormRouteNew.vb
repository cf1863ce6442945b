Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Shows the directions of the recreated route: the caller fills txtName with the joined
''' direction segments and the route summary.
''' </summary>
Public Class FormRouteNew
    Inherits Form

    Private ReadOnly m_sis As Desktop
    Public ReadOnly txtName As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private WithEvents ButtonClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New(ByVal Sis As Desktop)
        m_sis = Sis
        Text = "Route directions"
        ClientSize = New Size(420, 360)
        Controls.AddRange(New Control() {txtName, ButtonClose})
        AcceptButton = ButtonClose
    End Sub
End Class
