Imports System.IO
Imports SisHost
Imports Talbenor.Routing

''' <summary>
''' The routing unit settings pages, run as SIS runs them: the add-in is loaded into the SIS
''' stand-in and its Settings button opens FormSettings modally; each test works the form from the
''' message loop, then closes it. The hidden strings read back as their ids, so the profile keys
''' and messages that the form hides are checked by id.
''' </summary>
Public Class FormSettingsTests

    Private Const LinkNode As String = "RoutingUnitSettingLink"

    ''' <summary>The add-in loaded on an empty document and this profile, with a fresh local NOL.</summary>
    Private Shared Function Start(ParamArray profile As String()) As Host
        Dim host As New Host()
        ' The option list's index is kept under a hidden key whose default is hidden too; a stored
        ' index stands in for it.
        host.Document.Profile("480922411") = "0"
        For i As Integer = 0 To profile.Length - 1 Step 2
            host.Document.Profile(profile(i)) = profile(i + 1)
        Next
        host.Load(GetType(Loader))
        ' Each test starts from the local NOL that start-up makes, not from the last test's.
        host.Document.Nols.Clear()
        File.Delete(Loader.LocalRoutingNol)
        Loader.SetUpLocalNol(host.NewDesktop())
        Return host
    End Function

    ''' <summary>Saves a link expression into the local NOL, as the form's own save does.</summary>
    Private Shared Function AddLinkExpression(ByVal host As Host, ByVal name As String, ByVal expression As String) As RoutingExpression
        Dim linkExpression As New RoutingExpression() With {.Expression = expression, .Units = "metres"}
        linkExpression.NodeName = LinkNode
        linkExpression.ExpressionName = name
        linkExpression.Save(host.NewDesktop(), Loader.LocalRoutingNol)
        Return linkExpression
    End Function

    ''' <summary>Clicks Settings and runs the step once the form is shown; the form is closed after it.</summary>
    Private Shared Function OpenSettings(ByVal host As Host, ByVal stepOnForm As Action(Of FormSettings)) As Windows
        Dim w As New Windows(Sub(f) AfterShown(f, Sub()
                                                    Try
                                                        stepOnForm(CType(f, FormSettings))
                                                    Finally
                                                        f.Close()
                                                    End Try
                                                End Sub))
        Using w
            host.Click("Settings")
        End Using
        Return w
    End Function

    ''' <summary>
    ''' Runs the step after the form's Shown event: a form is visible while its Load handler still
    ''' runs, and that handler lets the message loop run, so a step could start before Load ends.
    ''' </summary>
    Friend Shared Sub AfterShown(ByVal form As Form, ByVal stepOnForm As Action)
        Dim shown As Reflection.FieldInfo = GetType(Form).GetField("shown_raised", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        If CBool(shown.GetValue(form)) Then
            stepOnForm()
        Else
            AddHandler form.Shown, Sub() form.BeginInvoke(stepOnForm)
        End If
    End Sub

    Private Shared Function NolObject(ByVal host As Host, ByVal fullName As String) As String()
        Return host.Document.Nols(0).Objects.FirstOrDefault(Function(o) o(1) = fullName)
    End Function

    <Fact>
    Public Sub SettingsEditsALinkExpressionAndSavesItToTheLocalNol()
        Dim host As Host = Start()
        Dim tolls As RoutingExpression = AddLinkExpression(host, "Tolls", "(dgvLinkExpressions_Attribute A12') '5') (dgvLinkExpressions_Attribute M4') '7')")
        host.Document.Profile("r_EXPNAME") = tolls.FullName
        host.Document.Profile("r_FRMSETTING") = "0"

        Dim pages As String = Nothing, rows As String = Nothing, costPage As String = Nothing
        OpenSettings(host, Sub(form)
                               pages = String.Join(",", form.TabHost.TabPages.Cast(Of TabPage)().Select(Function(p) CStr(p.Tag)))
                               rows = String.Join(",", form.LinkGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(2).Value))
                               form.LinkGrid.Rows(0).Cells(2).Value = "9"
                               form.LinkNameTextBox.Text = "Tolls weekday"
                               form.LinkSaveButton.PerformClick()
                               form.ItemList.SelectedIndex = 2
                               costPage = String.Join(",", form.TabHost.TabPages.Cast(Of TabPage)().Select(Function(p) CStr(p.Tag)))
                           End Sub)

        ' The saved group opens, the saved expression is chosen and its terms fill the grid.
        Assert.Equal("$ROUTING_UNIT_SETTING_GROUP_DURATION$", pages)
        Assert.Equal("A12=5,M4=7", rows)
        Assert.Equal("$ROUTING_UNIT_SETTING_GROUP_ROAD$", costPage)
        ' Saving writes the edited grid under the new name and remembers it; closing keeps the group.
        Dim saved As String() = NolObject(host, "Shrtname\" & LinkNode & "\Tolls weekday")
        Assert.NotNull(saved)
        Assert.Contains("(dgvLinkExpressions_Attribute A12') '9') (dgvLinkExpressions_Attribute M4') '7')", saved(2))
        Assert.Equal(saved(1), host.Document.Profile("480920654"))
        Assert.Equal("2", host.Document.Profile("r_FRMSETTING"))
    End Sub

    <Fact>
    Public Sub ABinaryZeroTermAddsTheRoadTollRowWithItsValue()
        Dim host As Host = Start()
        Dim tolls As RoutingExpression = AddLinkExpression(host, "Tolls", "$LINK_TOLL_EXPRESSION$ (BINARY '1' = '2') (BINARY '0' = '4')")
        host.Document.Profile("r_EXPNAME") = tolls.FullName

        Dim rows As String = Nothing
        OpenSettings(host, Sub(form) rows = String.Join(",", form.LinkGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(2).Value)))

        Assert.Equal("Is a Road based toll from B to A.=4", rows)
    End Sub

    <Fact>
    Public Sub ABlankNameIsRefusedAndNothingIsSaved()
        Dim host As Host = Start()
        Dim tolls As RoutingExpression = AddLinkExpression(host, "Tolls", "(dgvLinkExpressions_Attribute A12') '5')")
        host.Document.Profile("r_EXPNAME") = tolls.FullName
        Dim before As Integer = host.Document.Nols(0).Objects.Count

        OpenSettings(host, Sub(form)
                               form.LinkNameTextBox.Text = "  "
                               form.LinkSaveButton.PerformClick()
                           End Sub)

        Assert.Contains(host.Calls, Function(c) c = "Request GisShowUI$(""480913058"", ""480923020"") = """"")
        Assert.Equal(before, host.Document.Nols(0).Objects.Count)
    End Sub

    <Fact>
    Public Sub TheUnitChoicesAreKeptInTheProfile()
        Dim host As Host = Start("RoutingTools::TimeFormat$", "1", "RoutingTools::Routing$", "1")

        Dim loaded As Boolean() = Nothing
        OpenSettings(host, Sub(form)
                               loaded = {form.radioButtonDuration.Checked, form.radioButtonMetric.Checked}
                               form.radioButtonMinutes.Checked = True
                               form.radioButtonImperial.Checked = True
                           End Sub)

        Assert.Equal({True, True}, loaded)
        Assert.Equal("0", host.Document.Profile("480924068"))
        Assert.Equal("0", host.Document.Profile("480906682"))
        Assert.Equal(0, RoutingHelpers.TimeFormatMode)
        Assert.Equal(0, RoutingHelpers.DistanceUnitMode)
    End Sub

End Class
