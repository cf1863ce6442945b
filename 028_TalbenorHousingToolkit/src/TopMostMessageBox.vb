''' <summary>
''' Displays the message box from the constructor, owned by a hidden 1x1 top-most form so it appears
''' above other windows. The constructor waits for the answer, and show only returns that stored
''' result.
''' </summary>
Public Class TopMostMessageBox

    Private m_result As MsgBoxResult = 0

    Public Sub New(prompt As String, button As MessageBoxButtons, icon As MessageBoxIcon, title As String)
        Dim d As New Form
        d.Size = New Size(1, 1)
        d.StartPosition = FormStartPosition.CenterScreen
        d.Show()
        d.Focus()
        d.BringToFront()
        d.TopMost = True
        d.Visible = False
        m_result = MessageBox.Show(d, prompt, title, button, icon)
        d.Dispose()
    End Sub

    Public Function show() As MsgBoxResult
        Return m_result
    End Function
End Class
