''' <summary>
''' Holds a name with the first and last values that belong to it
''' </summary>
Public Class RecordKey
    Private _firstValue As Integer = 0
    Private _name As String = String.Empty
    Private _lastValue As Integer = 0

    Public Sub New(ByVal firstValue As Integer, ByVal name As String, ByVal lastValue As Integer)
        _firstValue = firstValue
        _name = name
        _lastValue = lastValue
    End Sub

    Public Function GetFirstValue() As Integer
        Return _firstValue
    End Function

    Public Function GetName() As String
        Return _name
    End Function

    Public Function GetLastValue() As Integer
        Return _lastValue
    End Function
End Class
