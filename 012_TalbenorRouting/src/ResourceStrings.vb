''' <summary>
''' Placeholder for the hidden string table of this assembly, which is not in the project: each
''' member hands back its id (or, for the named ones, its name) as text. No table and no decoder
''' are written (see README).
''' </summary>
Friend NotInheritable Class ResourceStrings

    Private Sub New()
    End Sub

    Friend Shared Function fb(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function GetString(ByVal id As Integer) As String
        Return fb(id)
    End Function

    Friend Shared ReadOnly Property CompleteTitle As String
        Get
            Return NameOf(CompleteTitle)
        End Get
    End Property

    Friend Shared ReadOnly Property RouteMessageTitle As String
        Get
            Return NameOf(RouteMessageTitle)
        End Get
    End Property

    Friend Shared ReadOnly Property RouteNetworkMessage As String
        Get
            Return NameOf(RouteNetworkMessage)
        End Get
    End Property

    Friend Shared ReadOnly Property RouteNetworkMessageTitle As String
        Get
            Return NameOf(RouteNetworkMessageTitle)
        End Get
    End Property

End Class
