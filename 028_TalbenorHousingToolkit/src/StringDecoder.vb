' Placeholder for the add-in's hidden string table, which the first commit does not hold: each
' call hands back the id as text (no table, no decoder).
Friend NotInheritable Class StringDecoder

    Private Sub New()
    End Sub

    Public Shared Function DecodeString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Class
