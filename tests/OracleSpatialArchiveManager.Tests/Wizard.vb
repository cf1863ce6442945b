Imports System.Reflection
Imports System.Runtime.Serialization
Imports OracleSpatialArchiveManager

''' <summary>
''' Opens the archive wizard behind its licence check, which always refuses here: the form is made
''' as its constructor makes it (the designer's InitializeComponent), less the licence check that
''' follows, then shown, so the wizard enters its first page as in the program.
''' </summary>
Module Wizard

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static

    Function Open() As ArchiveWizardAero
        Dim w As ArchiveWizardAero = CType(FormatterServices.GetUninitializedObject(GetType(ArchiveWizardAero)), ArchiveWizardAero)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(w, Nothing)
        Invoke(w, "InitializeComponent")
        SetField(w, "_appName", "Talbenor Oracle Spatial Archive Manager")
        w.Show()
        Application.DoEvents()
        Return w
    End Function

    Function Invoke(w As ArchiveWizardAero, name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(ArchiveWizardAero).GetMethod(name, Flags).Invoke(w, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Function GetField(w As ArchiveWizardAero, name As String) As Object
        Return GetType(ArchiveWizardAero).GetField(name, Flags).GetValue(w)
    End Function

    ''' <summary>Sets a field; a WithEvents field is set through its property, which joins its handlers.</summary>
    Sub SetField(w As ArchiveWizardAero, name As String, value As Object)
        Dim withEventsField As PropertyInfo = GetType(ArchiveWizardAero).GetProperty(name, Flags)
        If withEventsField IsNot Nothing Then
            withEventsField.SetValue(w, value)
        Else
            GetType(ArchiveWizardAero).GetField(name, Flags).SetValue(w, value)
        End If
    End Sub

    ''' <summary>Presses the wizard's Next (or Finish) button as the user would; it does nothing while disabled.</summary>
    Sub PressNext(w As ArchiveWizardAero)
        Dim texts() As String = {"Next >", w.WizardControl1.FinishButtonText}
        Descendants(w.WizardControl1).OfType(Of Button).First(Function(b) texts.Contains(b.Text) AndAlso Not TypeOf b.Parent Is AeroWizard.WizardPage).PerformClick()
    End Sub

    Private Iterator Function Descendants(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each c As Control In Descendants(child)
                Yield c
            Next
        Next
    End Function

End Module
