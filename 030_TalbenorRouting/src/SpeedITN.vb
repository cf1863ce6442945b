Imports Talbenor.SIS.GisLink.Library
''' <summary>
''' mph speeds as text for the OS ITN road network, one per descriptive term, kept as profile
''' options like SpeedOpenRoads and SpeedHighways. Only the enabled terms enter the expression.
''' </summary>
Public Class SpeedITN
    Private Shared ReadOnly s_terms As String()() = {
        New String() {"Motorway", "Motorway", "70"},
        New String() {"ARoad", "A Road", "60"},
        New String() {"BRoad", "B Road", "50"},
        New String() {"MinorRoad", "Minor Road", "30"},
        New String() {"LocalStreet", "Local Street", "20"},
        New String() {"PrivateRoadPublicallyAccessible", "Private Road - Publicly Accessible", "10"},
        New String() {"PrivateRoadRestrictedAccess", "Private Road - Restricted Access", "10"},
        New String() {"PedestrianisedStreet", "Pedestrianised Street", "5"},
        New String() {"Alley", "Alley", "5"}}

    Private _sis As Desktop = Nothing
    Private _speeds As New Dictionary(Of String, String)
    Private _flags As List(Of String) = Nothing

    Public SchemeSpeeds As DataTable = Nothing

    Public Sub New(ByVal Desktop As Desktop)
        _sis = Desktop
    End Sub

    Public Sub ReadSpeedsFromOptionsDatabase()
        SchemeSpeeds = New DataTable
        SchemeSpeeds.Columns.Add(New DataColumn("DescriptiveTerm", GetType(String)))
        SchemeSpeeds.Columns.Add(New DataColumn("MPH", GetType(String)))
        For Each term As String() In s_terms
            _speeds(term(0)) = _sis.GetProfileStr(String.Format("RoutingTools::ITN::DescriptiveTerm::{0}$", term(0)), term(2))
            SchemeSpeeds.Rows.Add(term(1), _speeds(term(0)))
        Next
        _flags = _sis.GetProfileStr("RoutingTools::ITN::DescriptiveTerm::UsageFlags$", String.Join(",", s_terms.Select(Function(t) t(0)))).Split(","c).ToList()
    End Sub

    ''' <summary>
    ''' The travel time in minutes over _length# in metres, as SpeedOpenRoads builds it; empty,
    ''' with a warning, when no term is enabled.
    ''' </summary>
    Public Function GenerateRoutingExpression() As String
        Dim sExpression As New System.Text.StringBuilder("( _length# / CASE ")
        For Each term As String() In s_terms
            If _flags.Contains(term(0)) Then
                sExpression.AppendFormat("{1} WHEN DescriptiveTerm$ ='{2}' THEN {0}", _speeds(term(0)), vbNewLine, term(1))
            End If
        Next
        sExpression.Append(vbNewLine)
        sExpression.Append(" END ) * ( 60 / 1609.344)")
        If _flags.Count > 0 AndAlso sExpression.ToString().Contains(" WHEN ") Then
            Return sExpression.ToString()
        End If
        Dim msgbx As New TopMostMessageBox("No routing categories selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "Routing Expression")
        msgbx.GetResult()
        Return String.Empty
    End Function
End Class
