Option Explicit On

Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.Enums

Partial Public Class FormLineAttributes

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="MapEdit"></param>
    ''' <param name="FromOverlayPos"></param>
    ''' <param name="ToOverlayPos"></param>
    ''' <param name="AdditFromPropsAl"></param>
    ''' <param name="AdditToPropsAl"></param>
    Sub New(MapEdit As Desktop, FromOverlayPos As Integer, ToOverlayPos As Integer, AdditFromPropsAl As ArrayList, AdditToPropsAl As ArrayList)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mMapEdit = MapEdit
        mFromOverlayPos = FromOverlayPos
        mToOverlayPos = ToOverlayPos
        ' The lists are stored by reference, not copied, so the caller sees the ticked columns
        ' after this dialog closes.
        mAdditFromPropsAl = AdditFromPropsAl
        mAdditToPropsAl = AdditToPropsAl
    End Sub

    ''' <summary>
    ''' Closes the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Close()
    End Sub

    ''' <summary>
    ''' Populates both list boxes with candidate column names when the form is loaded.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormLineAttributes_Load(sender As Object, e As EventArgs) Handles Me.Load
        'populate list boxes with candidate column names
        LoadInClusterAttributes(lbFromNodeAttributes, mFromOverlayPos)
        LoadInClusterAttributes(lbToNodeAttributes, mToOverlayPos)
    End Sub

    ''' <summary>
    ''' Initialises the selected column(s) when the OK button is clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Initialise_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'get selected columns

        'get from node attributes
        mAdditFromPropsAl.Clear()
        ' Both lists are emptied first, so earlier picks never linger and OK with nothing ticked
        ' leaves them empty.
        mAdditToPropsAl.Clear()
        Dim s As String
        ' Every item is a String because LoadInClusterAttributes adds only column names.
        For Each s In lbFromNodeAttributes.CheckedItems
            mAdditFromPropsAl.Add(s)
        Next

        'get to node attributes
        For Each s In lbToNodeAttributes.CheckedItems
            mAdditToPropsAl.Add(s)
        Next

        'close form
        Close()
    End Sub

    ''' <summary>
    ''' Populates a list box with candidate columns.
    ''' </summary>
    ''' <param name="clb">Check list box.</param>
    ''' <param name="inOverlayPos">Overlay position.</param>
    Private Sub LoadInClusterAttributes(clb As CheckedListBox, inOverlayPos As Integer)

        'clear items
        clb.Items.Clear()

        'if layer present
        If inOverlayPos >= 0 Then

            'get candidate columns
            mMapEdit.GetOverlaySchema(CShort(inOverlayPos), "Schema")
            ' The schema is saved under the name "Schema" and then loaded by that same name, so
            ' these two calls must keep this order and name.
            mMapEdit.LoadSchema("Schema")
            ' A field count of zero leaves the list empty but still enabled.
            For n As Integer = 0 To mMapEdit.GetInt(11, 0, "FieldCount") - 1

                If RoutingHelpers.IsNumericText(mMapEdit.GetStr(12, n, "FieldType")) Then
                    Dim ColumnName As String = mMapEdit.GetStr(12, n, "FieldName")
                    clb.Items.Add(ColumnName)
                End If

            Next

            'enable list box
            clb.Enabled = True
            ' Sorting changes only display order; selections are read back by name.
            clb.Sorted = True

            'layer is not present
        Else
            ' A negative position means no layer, so this side stays empty and nothing can be
            ' ticked.
            clb.Enabled = False
        End If
    End Sub


#Region " Private Fields "

    ''' <summary>
    ''' -1 matches the no-layer test in LoadInClusterAttributes.
    ''' </summary>
    Private ReadOnly mFromOverlayPos As Integer = -1
    Private ReadOnly mToOverlayPos As Integer = -1
    Private ReadOnly mAdditFromPropsAl As ArrayList
    Private ReadOnly mAdditToPropsAl As ArrayList
    Private mMapEdit As Desktop
#End Region

End Class
