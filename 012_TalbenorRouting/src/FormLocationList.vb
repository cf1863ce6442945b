Public Class FormLocationList

    Private m_disp As Talbenor.SIS.GisLink.Library.Desktop
    Private overlayNum As Integer
    Private locPropName As String

    'Must provide reference to List of Location object and populate with the locations selected
    Private m_locList As List(Of LocationPoint)
    Private m_locations As List(Of LocationPoint)

    ''' <summary>
    ''' selectedLocations is the caller's list; it is changed only on a successful OK, so Cancel
    ''' leaves it as it was.
    ''' </summary>
    Public Sub New(ByVal sis As Talbenor.SIS.GisLink.Library.Desktop, ByVal overlayNo As Integer, _
                    ByVal propertyName As String, ByRef selectedLocations As List(Of LocationPoint))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.m_disp = sis
        Me.overlayNum = overlayNo
        Me.locPropName = propertyName
        Me.m_locList = New List(Of LocationPoint)
        Me.m_locations = selectedLocations
    End Sub

    Private Sub FormLocationList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Populate the label with information from the Talbenor SIS API
        m_label1.Text = m_disp.GetStr(5, overlayNum, m_disp.m(263))

        Try
            'Create a new list in the list manager
            m_disp.CreateListFromOverlay(overlayNum, m_disp.m(228))
            'Get the population of the list 
            Dim listPop As Integer = RoutingHelpers.GetListSizeSafely(m_disp, m_disp.m(228))

            If listPop > 0 Then
                Dim nullCount As Integer = 0

                Dim strTest As String = locPropName & m_disp.m(636)
                m_disp.OpenListCursor(m_disp.m(228), m_disp.m(228), strTest)
                Try

                For index As Integer = 0 To listPop - 1
                    Dim locationStr As String = m_disp.GetCursorFieldValues(m_disp.m(228), m_disp.m(224), m_disp.m(280))
                    Dim location() As String = locationStr.Split(New Char() {vbTab})

                    ' A row whose first field equals the m(280) argument given to
                    ' GetCursorFieldValues is counted, not listed.
                    If location(0) <> m_disp.m(280) Then
                        ' Needs at least three tab-separated fields; fewer throws and is handled
                        ' by the Catch below.
                        Dim locPoint As LocationPoint = New LocationPoint(location(0), location(1), location(2))
                        m_listBoxLoc.Items.Add(locPoint)
                    Else
                        nullCount += 1
                    End If

                    ' Move the cursor to the next line
                    m_disp.MoveCursor(m_disp.m(228), 1)
                Next
                Finally
                ' Close the cursor
                m_disp.CloseCursor(m_disp.m(228))

                'Clear the list.
                RoutingHelpers.ClearListSafely(m_disp, m_disp.m(228))
                End Try

                'add something to signify that there are no locations
                If m_listBoxLoc.Items.Count = 0 Then
                    ' The placeholder is a String, not a LocationPoint; disabling the list keeps
                    ' it from being checked, which would break the LocationPoint loop in the OK
                    ' handler.
                    m_listBoxLoc.Items.Add("None Available")
                    m_listBoxLoc.Enabled = False
                End If
            Else
                m_listBoxLoc.Items.Add("None Available")
                m_listBoxLoc.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error Encountered: " & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' With the control box hidden, Cancel is then the only way to close the dialog.
            m_okButton.Enabled = False
        End Try
    End Sub

    Private Sub m_okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_okButton.Click
        If m_listBoxLoc.CheckedItems.Count = 0 Then
            MessageBox.Show("No locations checked", Application.ProductName, MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
            Return
        End If

        ' Earlier contents of the caller's list are replaced, not merged.
        m_locations.Clear()
        For Each locPoint As LocationPoint In m_listBoxLoc.CheckedItems
            m_locations.Add(locPoint)
        Next

        ' The OK button has no DialogResult of its own, so it is set here only after a selection
        ' passes the check.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
