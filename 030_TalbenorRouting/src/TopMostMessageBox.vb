''' <summary>
''' Shows a message box above other windows by giving it a hidden topmost owner form; the
''' constructor blocks until dismissed, after which GetResult returns the chosen button.
''' </summary>
Public Class TopMostMessageBox

    Private _result As MsgBoxResult = Nothing

    Public Sub New(ByVal prompt As String, ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal title As String)


        Dim fakeForm As New System.Windows.Forms.Form
        fakeForm.Size = New Drawing.Size(1, 1)
        fakeForm.StartPosition = FormStartPosition.CenterScreen
        fakeForm.Show()
        fakeForm.Focus()
        fakeForm.BringToFront()
        fakeForm.TopMost = True
        fakeForm.Visible = False

        _result = MessageBox.Show(fakeForm, prompt, title, button, icon)
        ' The owner form is disposed only after Show returns, since the dialog uses it while open.
        fakeForm.Dispose()
    End Sub

    Public Function GetResult() As MsgBoxResult
        Return _result
    End Function

End Class
