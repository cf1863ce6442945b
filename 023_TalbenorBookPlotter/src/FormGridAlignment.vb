''' <summary>
''' Stores the chosen grid alignment in gvars, and only when OK is pressed. The combos list Left,
''' Center, Right and Top, Center, Bottom, and each entry is stored as its GridAlign value.
''' </summary>
Public Class FormGridAlignment

    'Local variables: the combo indices, and the GridAlign value of each entry in combo order.
    Dim varHorizontalAlignment As Integer = 0
    Dim varVerticalAlignment As Integer = 0
    Dim horizontalValues() As Integer = {GridAlign.Left, GridAlign.Centre, GridAlign.Right}
    Dim verticalValues() As Integer = {GridAlign.Top, GridAlign.Middle, GridAlign.Bottom}

    '=======================================================================
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    '=======================================================================
    Private Sub FormGridAlignment_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Calculate initial alignment indices.
        varHorizontalAlignment = Array.IndexOf(horizontalValues, gvars.horizontalGridAlignment)
        ' Converts stored values back to combo indices. For example, a stored vertical 6 (Bottom)
        ' gives index 2.
        varVerticalAlignment = Array.IndexOf(verticalValues, gvars.verticalGridAlignment)

        'Set initial alignment values.
        HorizontalStyleCombo.SelectedIndex = varHorizontalAlignment
        ' The combos start at index -1, so these assignments raise SelectedIndexChanged, which
        ' shows the preview.
        VerticalStyleCombo.SelectedIndex = varVerticalAlignment

        'Set sample image. The images run left to right along the top row, then the middle and the
        ' bottom rows, so the image is the horizontal index plus three times the vertical index.
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment + varVerticalAlignment * 3)

    End Sub
    '=======================================================================
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        ' Closes without writing to gvars, so the previous alignment stays.
        Me.Close()

    End Sub
    '=======================================================================
    Private Sub HorizontalStyleCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontalStyleCombo.SelectedIndexChanged

        'Get and set horizontal alignment.
        varHorizontalAlignment = HorizontalStyleCombo.SelectedIndex

        'Set sample image.
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment + varVerticalAlignment * 3)

    End Sub
    '=======================================================================
    Private Sub VerticalStyleCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalStyleCombo.SelectedIndexChanged

        'Get and set vertical alignment.
        varVerticalAlignment = VerticalStyleCombo.SelectedIndex

        'Set sample image.
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment + varVerticalAlignment * 3)

    End Sub
    '=======================================================================
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        'Set values.
        gvars.horizontalGridAlignment = horizontalValues(varHorizontalAlignment)
        ' Saved as GridAlign values, which Load finds back in the lists.
        gvars.verticalGridAlignment = verticalValues(varVerticalAlignment)

        'Close the dialog.
        Me.Close()

    End Sub
    '=======================================================================
End Class
