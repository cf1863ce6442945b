' Progress dialog that hands its progress bar and status text box to callers, and records a Cancel
' click in a public flag for them to read.
Partial Public Class FormProgress

    Public CancelClicked As Boolean = False

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        CancelClicked = True
        Application.DoEvents()
    End Sub

    Public Function GetProgressBar() As ProgressBar
        Return ProgressBar1
    End Function

    Public Function GetStatusTextBox() As TextBox
        Return txt_Exit
    End Function
End Class
