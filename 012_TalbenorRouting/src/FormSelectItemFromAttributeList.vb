Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Lists the attributes of the picked overlay's schema, so the user sees which one identifies
''' its items before the routes are linked.
''' </summary>
Public Class FormSelectItemFromAttributeList
    Inherits Form

    Friend ReadOnly AttributeCombo As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents ButtonOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New(ByVal Sis As Desktop, ByVal overlay As Integer)
        Text = "Select the attribute"
        ClientSize = New Size(320, 80)
        Controls.AddRange(New Control() {AttributeCombo, ButtonOK})
        AcceptButton = ButtonOK
        RoutingHelpers.SelectSchemaField(Sis, AttributeCombo, overlay, String.Empty)
    End Sub
End Class
