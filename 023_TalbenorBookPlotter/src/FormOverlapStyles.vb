' Lets the user pick a pen style folder and a brush style folder, held under two desktop profile
' keys. Load reads both keys and fills each combo from the catalog, leaving out the folders listed
' in gvars. OK keeps only text that matches a listed item and writes both keys back. The form owns
' the Desktop it is given and disposes it on OK, on Cancel, or when it closes any other way.
Imports Talbenor.SIS.GisLink.Library

Public Class FormOverlapStyles

    '=======================================================================
    'Local variables.
    Private sisDesktop As Desktop

    '=======================================================================
    Public Sub New(ByVal sisDesktop As Desktop)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.sisDesktop = sisDesktop

    End Sub
    '=======================================================================
    Private Sub FormOverlapStyles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' These are the same two keys that OkButton_Click writes, so the dialog reopens with the
        ' folders saved last time.
        Dim varPen As String = DesktopCalls.GetProfileString(sisDesktop, _
                                                             "PixieStyles", _
                                                             String.Empty)

        Dim varBrush As String = DesktopCalls.GetProfileString(sisDesktop, _
                                                               "PixieFillStyles", _
                                                               String.Empty)

        ' Each combo is filled for its catalog kind, "Pen" or "Brush", and is given the saved
        ' folder name and the gvars list of folders to leave out.
        DesktopCalls.PopulateComboFromCatalog(sisDesktop, _
                                              "Pen", _
                                              PenFolderCombo, _
                                              varPen, _
                                              gvars.styleFoldersToIgnorePen)

        DesktopCalls.PopulateComboFromCatalog(sisDesktop, _
                                              "Brush", _
                                              BrushFolderCombo, _
                                              varBrush, _
                                              gvars.styleFoldersToIgnoreBrush)

    End Sub
    '=======================================================================
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        ' The field is set to Nothing before Close, so FormClosed skips its own Dispose and the
        ' desktop is disposed only once.
        sisDesktop.Dispose()
        sisDesktop = Nothing
        Me.Close()

    End Sub
    '=======================================================================
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        Dim itm As Object, blnFound As Boolean

        'Make sure comboboxes have a value.
        If PenFolderCombo.Text <> String.Empty Then
            ' Typed text is compared with each listed item. Text that matches none, such as a
            ' partly typed folder name, is cleared, so only a listed folder or an empty string is
            ' saved.
            blnFound = False
            For Each itm In PenFolderCombo.Items
                If CStr(itm) = PenFolderCombo.Text Then
                    blnFound = True
                    Exit For
                End If
            Next
            If blnFound = False Then PenFolderCombo.Text = String.Empty
        End If

        If BrushFolderCombo.Text <> String.Empty Then
            blnFound = False
            For Each itm In BrushFolderCombo.Items
                If CStr(itm) = BrushFolderCombo.Text Then
                    blnFound = True
                    Exit For
                End If
            Next
            If blnFound = False Then BrushFolderCombo.Text = String.Empty
        End If

        'Save the selected styles to the profile.
        Call DesktopCalls.SetProfileString(sisDesktop, _
                                           "PixieStyles", _
                                           PenFolderCombo.Text)
        ' Both keys are written even when a combo is empty, so an empty selection overwrites the
        ' saved folder.
        Call DesktopCalls.SetProfileString(sisDesktop, _
                                           "PixieFillStyles", _
                                           BrushFolderCombo.Text)

        'Release memory and close dialog.
        sisDesktop.Dispose()
        sisDesktop = Nothing
        Me.Close()

    End Sub
    '=======================================================================
    Private Sub FormOverlapStyles_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Covers closing by any other means than OK or Cancel.
        If sisDesktop IsNot Nothing Then
            ' When the form is closed from the title bar, the field is still set, so the desktop
            ' is released here instead.
            sisDesktop.Dispose()
            sisDesktop = Nothing
        End If

    End Sub
    '=======================================================================
End Class
