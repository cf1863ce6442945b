''' <summary>
''' The progress window the long runs show: a message, a bar and a Cancel button that the run
''' polls through CancelClicked between its steps.
''' </summary>
Public Class FormProgress
    Inherits Form

    Public ReadOnly ProgressBar As New ProgressBar With {.Dock = DockStyle.Top}
    Public ReadOnly MessageTextBox As New TextBox With {.Dock = DockStyle.Top, .ReadOnly = True}
    Private WithEvents ButtonCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}

    ''' <summary>Set by the Cancel button; the form does not close itself on it.</summary>
    Public CancelClicked As Boolean = False

    Public Sub New()
        Text = "Routing Tools"
        ClientSize = New Size(360, 90)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        Controls.AddRange(New Control() {ButtonCancel, ProgressBar, MessageTextBox})
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        CancelClicked = True
        Application.DoEvents()
    End Sub
End Class
