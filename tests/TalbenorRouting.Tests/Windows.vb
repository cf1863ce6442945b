Imports System.Reflection

''' <summary>
''' Handles the windows the add-in opens while a test clicks: each message box is closed and its
''' text kept; every other form is handed once to the test's step, which runs from the message
''' loop. After 30 s every open form is closed, so a test that goes wrong still ends.
''' </summary>
Friend NotInheritable Class Windows
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Seen As New List(Of Form)
    Private ReadOnly m_timer As New Timer With {.Interval = 50}
    Private ReadOnly m_started As Date = Date.Now

    Public Sub New(Optional ByVal onForm As Action(Of Form) = Nothing)
        AddHandler m_timer.Tick, Sub(s, e) Tick(onForm)
        m_timer.Start()
    End Sub

    Private Sub Tick(ByVal onForm As Action(Of Form))
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not form.Visible OrElse Seen.Contains(form) Then Continue For
            Seen.Add(form)
            If form.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)))
                form.Close()
            ElseIf onForm IsNot Nothing Then
                Dim f As Form = form
                Try
                    f.BeginInvoke(Sub() onForm(f))
                Catch e As InvalidOperationException
                End Try
            End If
        Next
        If (Date.Now - m_started).TotalSeconds > 30 Then
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                form.Close()
            Next
        End If
    End Sub

    ''' <summary>The first control of this type and caption (any caption when empty) at any depth.</summary>
    Public Shared Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal text As String = "") As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (text = "" OrElse c.Text = text) Then Return CType(c, T)
            Dim inner As T = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub

End Class
