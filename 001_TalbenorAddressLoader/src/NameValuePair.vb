''' <summary>
''' Holds a name and a value, trimming both once at construction so the two getters always return
''' the trimmed text; a Nothing argument throws.
''' </summary>
Public NotInheritable Class NameValuePair
    Private _name As String = String.Empty
    Private _value As String = String.Empty

    Public Sub New(ByVal name As String, ByVal value As String)
        _name = name.Trim()
        _value = value.Trim()
    End Sub

    Public Function GetName() As String
        Return _name
    End Function

    Public Function GetValue() As String
        Return _value
    End Function
End Class
