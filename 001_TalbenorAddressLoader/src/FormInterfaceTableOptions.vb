''' <summary>
''' Options dialog for the interface table. The constructor argument enables or disables the create
''' button. A Yes to the confirmation sets FormAero.createIfaceTableNow to True and closes the form,
''' while OK only closes it. On Load the checkbox is set from
''' My.Settings.InterfaceTableConcatenatedAddresses, and every change writes that setting and saves
''' it at once, so no OK is needed to keep it.
''' </summary>
Public Class FormInterfaceTableOptions
    Dim _enableBuildButton As Boolean = True

    Sub New(ByVal EnableBuildButton As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _enableBuildButton = EnableBuildButton
        ButtonCreateNow.Enabled = _enableBuildButton
    End Sub

    Private Sub ButtonCreateNow_Click(sender As Object, e As EventArgs) Handles ButtonCreateNow.Click
        If MsgBox("Are you sure you want to create an interface table right now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Please confirm") = MsgBoxResult.Yes Then
            FormAero.createIfaceTableNow = True
            Me.Close()
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Me.close()
    End Sub

    Private Sub FormInterfaceTableOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckBoxCreateConcatenatedAddresses.Checked = My.Settings.InterfaceTableConcatenatedAddresses
    End Sub

    Private Sub CheckBoxCreateConcatenatedAddresses_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCreateConcatenatedAddresses.CheckedChanged
        My.Settings.InterfaceTableConcatenatedAddresses = CheckBoxCreateConcatenatedAddresses.Checked
        My.Settings.Save()
    End Sub
End Class
