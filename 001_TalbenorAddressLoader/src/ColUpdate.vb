''' <summary>
''' One requested change to a column. Name and old name are held in upper case, so later comparisons
''' must use upper case too.
''' </summary>
Public Class ColUpdate
    Dim _columnName As String
    Dim _action As String
    Dim _oldColumnName As String

    Public Sub New(columnName As String, columnAction As String, oldColumnName As String)
        _columnName = columnName.ToUpper
        ' Set through the property so the action is checked and upper-cased. An unknown action
        ' makes the constructor throw.
        action = columnAction
        ' The old name is optional and stays Nothing when not given.
        If Not IsNothing(oldColumnName) Then _oldColumnName = oldColumnName.ToUpper
    End Sub

    Public ReadOnly Property columnName As String
        Get
            Return _columnName
        End Get
    End Property
    Public Property action As String
        Get
            Return _action
        End Get
        Set(value As String)
            Dim newAction As String = value.ToUpper
            ' Only NEW, DELETE and RENAME are accepted, in any case.
            If newAction <> "NEW" And newAction <> "DELETE" And newAction <> "RENAME" Then
                Throw New Exception(String.Format("Unrecognised update action: {0}", value))
            End If
            _action = newAction
        End Set
    End Property
    Public ReadOnly Property oldColumnName As String
        Get
            Return _oldColumnName
        End Get
    End Property
End Class
