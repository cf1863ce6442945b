' A dialog that places a blank photo item on the page layout, sized to a chosen sheet size minus
' four margins, with an optional line border around the whole sheet. The constructor takes over
' the desktop and keeps the handle in sis. The OK and Close handlers dispose sis and set it to
' Nothing before closing, so the FormClosed handler finds nothing left to dispose. OK registers a
' trigger on the group-placement end event before it builds the group. The trigger's handler,
' createGroup, later takes a fresh desktop, deselects everything and unregisters itself.
Imports Talbenor.SIS.GisLink.Library

Public Class FormPhotoItem

    Dim app As Talbenor.SIS.GisLink.Library.SisApplication
    Dim sis As Talbenor.SIS.GisLink.Library.Desktop
    Public Sub New(ByVal sisApp As Talbenor.SIS.GisLink.Library.SisApplication)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        app = sisApp
        ' This handle is held until the dialog closes and disposes it.
        sis = app.TakeoverDesktop()

    End Sub
    Private Sub FormPhotoItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Index 1 is the default and gives a 297 by 210 sheet in ButtonOK_Click.
        ComboBoxMapFrameSize.SelectedIndex = 1

    End Sub

    ''' <summary>
    ''' This only disposes sis when the form closes some other way, because the OK and Close buttons
    ''' dispose it and set it to Nothing before calling Close.
    ''' </summary>
    Private Sub FormPhotoItem_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        If sis IsNot Nothing Then
            sis.Dispose()
            sis = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Clears a box whose text is not numeric or is negative. ButtonOK_Click treats an empty box as
    ''' invalid, so bad input becomes a "not valid" message instead of a conversion error. Zero is
    ''' kept.
    ''' </summary>
    Private Sub validateTextBoxNumber(ByVal tb As TextBox)

        'if textbox is empty, then don't need to validate
        If tb.Text = "" Then Exit Sub

        ' If CDbl fails, testValue stays 0, so the negative check below does nothing for text that
        ' was already cleared.
        Dim testValue As Double = 0.0

        Try
            testValue = CDbl(tb.Text)
        Catch ex As Exception
            tb.Text = ""
        End Try

        'check that the textbox contents are actually positive
        If testValue < 0 Then tb.Text = ""

    End Sub
    Private Sub TextBoxLeft_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLeft.Leave
        validateTextBoxNumber(TextBoxLeft)
    End Sub
    Private Sub TextBoxRight_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRight.Leave
        validateTextBoxNumber(TextBoxRight)
    End Sub
    Private Sub TextBoxTop_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxTop.Leave
        validateTextBoxNumber(TextBoxTop)
    End Sub
    Private Sub TextBoxBottom_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxBottom.Leave
        validateTextBoxNumber(TextBoxBottom)
    End Sub
    ''' <summary>
    ''' When equalising, only the top margin is entered. ButtonOK_Click copies it into the other
    ''' three margins.
    ''' </summary>
    Private Sub CheckBoxEqualise_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxEqualise.CheckStateChanged
        If CheckBoxEqualise.Checked Then
            TextBoxLeft.Enabled = False
            TextBoxBottom.Enabled = False
            TextBoxRight.Enabled = False
        Else
            TextBoxLeft.Enabled = True
            TextBoxBottom.Enabled = True
            TextBoxRight.Enabled = True
        End If
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click

        sis.Dispose()
        sis = Nothing
        Me.Close()

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        ' Equalised mode needs only the top box, and normal mode needs all four.
        If CheckBoxEqualise.Checked Then
            If TextBoxTop.Text = "" Then
                MsgBox("Top Margin is not valid", MsgBoxStyle.Exclamation, Global.bookplotter.gvars.appTitle)
                Exit Sub
            End If
        Else
            If TextBoxTop.Text = "" Or TextBoxLeft.Text = "" Or TextBoxRight.Text = "" Or TextBoxBottom.Text = "" Then
                MsgBox("Margins are not valid", MsgBoxStyle.Exclamation, Global.bookplotter.gvars.appTitle)
                Exit Sub
            End If
        End If

        ' Margins are divided by 1000, the same scale applied to the sheet size below. With
        ' equalise on and a top margin of 10, every margin becomes 0.01.
        Dim mapFrameTopMargin As Double = CDbl(TextBoxTop.Text) / 1000
        Dim mapFrameLeftMargin As Double = mapFrameTopMargin
        Dim mapFrameRightMargin As Double = mapFrameTopMargin
        Dim mapFrameBottomMargin As Double = mapFrameTopMargin

        If Not CheckBoxEqualise.Checked Then
            mapFrameLeftMargin = CDbl(TextBoxLeft.Text) / 1000
            mapFrameRightMargin = CDbl(TextBoxRight.Text) / 1000
            mapFrameBottomMargin = CDbl(TextBoxBottom.Text) / 1000
        End If

        Dim height As Double = 0.0
        Dim width As Double = 0.0

        ' SelectedIndex is -1 when nothing is selected, and that case falls to Case Else.
        Select Case ComboBoxMapFrameSize.SelectedIndex
            Case 0
                width = 210
                height = 148
            Case 1
                width = 297
                height = 210
            Case 2
                width = 420
                height = 297
            Case 3
                width = 594
                height = 420
            Case 4
                width = 840
                height = 594
            Case 5
                width = 1188
                height = 840
            Case Else
                MsgBox("Paper size not recognised", MsgBoxStyle.Critical, "Error!")
                Exit Sub
        End Select

        ' Example for index 1 with four margins of 10: the sheet becomes 0.297 by 0.21, and the
        ' frame becomes 0.277 by 0.19 after the subtraction below.
        width = width / 1000
        height = height / 1000

        ' Portrait swaps the sides, so index 1 gives 0.21 wide and 0.297 high before margins.
        If RadioButtonPortrait.Checked Then
            Dim temp As Double = width
            width = height
            height = temp
        End If

        width = width - mapFrameLeftMargin - mapFrameRightMargin
        height = height - mapFrameTopMargin - mapFrameBottomMargin

        ' The trigger is added before the group is created, so createGroup runs when placing this
        ' group finishes.
        Debug.Print("Adding trigger - " + "AComPlaceGroup::End")

        'add trigger to create the map frame

        app.AddTrigger("AComPlaceGroup::End", New Talbenor.SIS.GisLink.Library.SisTriggerHandler(AddressOf createGroup))

        'make page layout window active
        sisLib.sisCompose(sis)

        'create a group into which to place a new photo group
        sisLib.sisCreateGroup(sis, "")

        'create a photo to act as a map frame
        sisLib.sisCreatePhoto(sis, 0, 0, width, height)

        'set the photoframe colours to white and any border to grey
        sisLib.sisSetStr(sis, 0, 0, "_pen$", "P_SOLID_192:192:192_0_0")
        sisLib.sisSetStr(sis, 0, 0, "_brush$", "B_SO_255:255:255_255:255:0")

        ' The photo sits at the origin with the reduced size. Pushing the border out by each
        ' margin makes its rectangle span the full sheet, for example 0.297 by 0.21.
        If Me.CheckBoxBorder.Checked Then

            'create the map frame board by creating a line border
            sisLib.sisMoveTo(sis, -mapFrameLeftMargin, -mapFrameBottomMargin, 0)
            sisLib.sisLineTo(sis, width + mapFrameRightMargin, -mapFrameBottomMargin, 0)
            sisLib.sisLineTo(sis, width + mapFrameRightMargin, height + mapFrameTopMargin, 0)
            sisLib.sisLineTo(sis, -mapFrameLeftMargin, height + mapFrameTopMargin, 0)
            ' The last point repeats the first, which closes the rectangle.
            sisLib.sisLineTo(sis, -mapFrameLeftMargin, -mapFrameBottomMargin, 0)

            sisLib.sisStoreAsLine(sis)

            ' After the border line is stored, the pen is set to dotted black before the item is
            ' updated.
            sisLib.sisSetStr(sis, 0, 0, "_pen$", "P_DOT_0:0:0_0_0")

        End If

        sisLib.sisUpdateItem(sis)

        ' Setting sis to Nothing stops FormClosed from disposing it again.
        sis.Dispose()
        sis = Nothing

        Me.Close()

    End Sub

    ''' <summary>
    ''' Handler for the group-placement end event. It uses its own desktop handle because the
    ''' dialog's handle was released when OK closed the form.
    ''' </summary>
    Private Sub createGroup(ByVal sender As Object, ByVal e As Talbenor.SIS.GisLink.Library.SisClickArgs)

        ' get the DT object and then deselect the photoitem, as PaintTool otherwise selects the photo
        sis = app.TakeoverDesktop()
        sisLib.sisDeselectAll(sis)
        sis.Dispose()

        ' The removal names the same event and the same handler method that were registered in
        ' ButtonOK_Click.
        Debug.Print("Removing trigger - " + "AComPlaceGroup::End")

        'remove the trigger
        app.RemoveTrigger("AComPlaceGroup::End", New Talbenor.SIS.GisLink.Library.SisTriggerHandler(AddressOf createGroup))

    End Sub

End Class
