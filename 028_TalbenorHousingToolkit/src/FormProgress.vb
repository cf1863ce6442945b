Partial Public Class FormProgress

    ''' <summary>
    ''' Set only by the Cancel button; this form never closes itself on it.
    ''' </summary>
    Public CancelClicked As Boolean = False

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        CancelClicked = True
        Application.DoEvents()
    End Sub
End Class
