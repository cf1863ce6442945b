''' <summary>
''' Pairs a record type with a table name, trimming both in the constructor, which throws on
''' Nothing; neither value changes afterwards.
''' </summary>
Public Class recordMapping
    Dim _recordType As String = ""
    Dim _tableName As String = ""

    Public ReadOnly Property recordType() As String
        Get
            Return _recordType
        End Get
    End Property

    Public ReadOnly Property tableName() As String
        Get
            Return _tableName
        End Get
    End Property

    Sub New(ByVal recordType As String, ByVal tableName As String)
        _recordType = recordType.Trim
        _tableName = tableName.Trim
    End Sub

End Class
