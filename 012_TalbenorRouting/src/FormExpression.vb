''' <summary>Shows a routing expression built in the settings pages, read only.</summary>
Public Class FormExpression
    Inherits Form

    Friend ReadOnly ExpressionTextBox As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private WithEvents ButtonClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New(ByVal expressionText As String)
        Text = "Routing expression"
        ClientSize = New Size(480, 240)
        ' The fill text box comes first in the collection, so the bottom-docked button is laid out
        ' first and the text box takes the remaining space.
        Controls.AddRange(New Control() {ExpressionTextBox, ButtonClose})
        ' Enter closes the form with the OK result.
        AcceptButton = ButtonClose
        ExpressionTextBox.Text = expressionText
    End Sub
End Class
