Imports System.Reflection
Imports SisHost
Imports Talbenor.BookPlotter

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The SIS stand-in with the add-in loaded as SIS loads it, and the helpers the tests share: the
''' hidden strings are the placeholder's id texts, message boxes are closed as they open, and the
''' wizard is driven through its own buttons.
''' </summary>
Module Desk

    Function Id(n As Integer) As String
        Return n.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Function Start(Optional mapJson As String = Nothing) As Host
        Dim host As New Host(mapJson)
        host.Load(GetType(BookPlotter))
        Return host
    End Function

    Function Map(json As String) As String
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, json.Replace("'", """"))
        Return file
    End Function

    ''' <summary>Runs the click and lets the windows it opened load.</summary>
    Sub Click(host As Host, text As String)
        host.Click(text)
        Application.DoEvents()
    End Sub

    Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    Iterator Function Descendants(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each c As Control In Descendants(child)
                Yield c
            Next
        Next
    End Function

    Function Field(Of T)(owner As Object, name As String) As T
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p As PropertyInfo = owner.GetType().GetProperty(name, flags)
        Return CType(If(p IsNot Nothing, p.GetValue(owner), owner.GetType().GetField(name, flags).GetValue(owner)), T)
    End Function

    ''' <summary>Presses the wizard's Next (or Finish) button as the user would; it does nothing while disabled.</summary>
    Sub PressNext(wizard As AeroWizard.WizardControl)
        Dim texts() As String = {"Next >", wizard.FinishButtonText}
        Descendants(wizard).OfType(Of Button).First(Function(b) texts.Contains(b.Text) AndAlso Not TypeOf b.Parent Is AeroWizard.WizardPage).PerformClick()
        Application.DoEvents()
    End Sub
End Module

''' <summary>Runs an action on the first window of type T once it is shown (a modal dialog blocks the test's own call).</summary>
Public NotInheritable Class WhenShown(Of T As Form)
    Implements IDisposable

    Public Shown As Boolean
    Private ReadOnly _action As Action(Of T)
    Private WithEvents _timer As New Timer With {.Interval = 50, .Enabled = True}

    Public Sub New(action As Action(Of T))
        _action = action
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        Dim form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
        If form Is Nothing OrElse Shown Then Return
        Shown = True
        _timer.Stop()
        _action(form)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
