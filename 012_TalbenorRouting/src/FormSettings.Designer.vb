<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _gisDesktop As Talbenor.SIS.GisLink.Library.Desktop
    Private _tabControlSecond As System.Windows.Forms.TabControl = Nothing
    Private _expressionStore As RoutingExpressions = Nothing
    Private _selectedIndex As Integer = -1
    Private _initialized As Boolean = True

    Public Sub New(ByVal SisDesktop As Talbenor.SIS.GisLink.Library.Desktop)
        InitializeComponent()
        ItemList().DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        ItemList().ItemHeight = CInt(ItemList().ItemHeight * 1.5)
        _tabControlSecond = New System.Windows.Forms.TabControl()
        For Each page As System.Windows.Forms.TabPage In TabHost().TabPages
            _tabControlSecond.TabPages.Add(page)
        Next
        _gisDesktop = SisDesktop
    End Sub
End Class
