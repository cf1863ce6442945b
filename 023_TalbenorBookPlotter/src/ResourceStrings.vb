''' <summary>
''' Placeholder for the hidden string table of this assembly, which is not in the project: it hands
''' back the id as text. No table and no decoder are written (see README).
''' </summary>
Friend Module ResourceStrings
    Friend Function GetString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
