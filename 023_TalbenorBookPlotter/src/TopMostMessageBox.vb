''' <summary>
''' Shows a modal message box owned by a hidden, top-most 1x1 form so that it opens in front, and
''' keeps the button the user clicked for GetResult.
''' </summary>
Public Class TopMostMessageBox
    Private messageResult As MsgBoxResult = 0

    Public Sub New(ByVal prompt As String, ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal title As String)
        Dim myForm As Form = New Form()
        'Form is not Visible.
        myForm.Size = New Size(1, 1)
        myForm.StartPosition = FormStartPosition.CenterScreen
        myForm.Show()
        myForm.Focus()
        myForm.BringToFront()
        myForm.TopMost = True
        myForm.Visible = False
        ' Blocks until the box is closed, so the owner form is disposed only after the user has
        ' answered.
        messageResult = CType(MessageBox.Show(myForm, prompt, title, button, icon), MsgBoxResult)
        myForm.Dispose()
    End Sub
    Public Function GetResult() As MsgBoxResult
        Return messageResult
    End Function
End Class
