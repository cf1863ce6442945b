Imports System.Reflection

''' <summary>
''' Closes each message box as soon as it opens and keeps its text, so a test can follow a flow that
''' shows one (Mono's message box form keeps its text in a field).
''' </summary>
NotInheritable Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private WithEvents _timer As New Timer With {.Interval = 50, .Enabled = True}

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
