''' <summary>
''' Stores the chosen grid alignment in gvars, and only when OK is pressed. The horizontal value is
''' the combo index times 2 (0, 2, 4) and the vertical value is the index times 3 (0, 3, 6).
''' </summary>
Public Class FormGridAlignment

    'Local variables.
    Dim varHorizontalAlignment As Integer = 0
    Dim varVerticalAlignment As Integer = 0

    '=======================================================================
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    '=======================================================================
    Private Sub FormGridAlignment_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Calculate initial alignment indices.
        varHorizontalAlignment = CInt(gvars.horizontalGridAlignment / 2)
        ' Converts stored values back to combo indices. For example, a stored vertical 6 gives 6 /
        ' 3 = index 2 (Bottom).
        varVerticalAlignment = CInt(gvars.verticalGridAlignment / 3)

        'Set initial alignment values.
        HorizontalStyleCombo.SelectedIndex = varHorizontalAlignment
        ' The combos start at index -1, so these assignments raise SelectedIndexChanged. That
        ' handler rescales the fields from indices to stored values.
        VerticalStyleCombo.SelectedIndex = varVerticalAlignment

        'Set sample image. The images run left to right along the top row, then the middle and the
        ' bottom rows, so the image is the horizontal index (half its stored value) plus three times
        ' the vertical index (its stored value).
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment \ 2 + varVerticalAlignment)

    End Sub
    '=======================================================================
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        ' Closes without writing to gvars, so the previous alignment stays.
        Me.Close()

    End Sub
    '=======================================================================
    Private Sub HorizontalStyleCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontalStyleCombo.SelectedIndexChanged

        'Get and set horizontal alignment.
        varHorizontalAlignment = HorizontalStyleCombo.SelectedIndex * 2

        'Set sample image.
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment \ 2 + varVerticalAlignment)

    End Sub
    '=======================================================================
    Private Sub VerticalStyleCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalStyleCombo.SelectedIndexChanged

        'Get and set vertical alignment.
        varVerticalAlignment = VerticalStyleCombo.SelectedIndex * 3

        'Set sample image.
        PreviewBox.Image = GridImages.Images(varHorizontalAlignment \ 2 + varVerticalAlignment)

    End Sub
    '=======================================================================
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        'Set values.
        gvars.horizontalGridAlignment = varHorizontalAlignment
        ' Saved in scaled form, which Load divides back into indices.
        gvars.verticalGridAlignment = varVerticalAlignment

        'Close the dialog.
        Me.Close()

    End Sub
    '=======================================================================
End Class
