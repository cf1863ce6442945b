''' <summary>
''' Holds one column's definition, built from text flags for data type, nullability, indexing and
''' view inclusion. The constructor turns those texts into booleans by case-insensitive substring
''' tests. The interface-table flags start False and are set only through their setters. Marking a
''' column omitted overwrites its data type with "OMIT", which is how the omitted state is stored.
''' </summary>
Public Class columnInfo
    Dim _name As String = ""
    Dim _dataType As String = ""
    Dim _mustBeQuoted As Boolean = False
    Dim _indexed As Boolean = False
    Dim _canBeNull As Boolean = True
    Dim _isADate As Boolean = False
    Dim _includeInPremiumView As Boolean = False
    Dim _includeInPremiumInterfaceTable As Boolean = False
    Dim _indexInPremiumInterfaceTable As Boolean = False

    Public Sub New(name As String, datatype As String, nullable As String, indexed As String, includeInView As String)
        _name = name
        _dataType = datatype
        ' Substring tests decide quoting. "CHARACTER VARYING(20)" and "DATE" both need quotes, and
        ' so does any type whose name merely contains DATE.
        If InStr(_dataType.ToUpper, "CHARACTER") > 0 Or InStr(_dataType.ToUpper, "DATE") > 0 Then
            _mustBeQuoted = True
        End If
        ' Any text containing "NO" makes the column non-nullable, e.g. "NO" or "NOT NULL".
        ' Anything else leaves it nullable.
        If InStr(nullable.ToUpper, "NO") > 0 Then _canBeNull = False
        ' Only text containing "YES" sets the flag, so blank or other values leave the column
        ' unindexed.
        If InStr(indexed.ToUpper, "YES") > 0 Then _indexed = True
        If InStr(_dataType.ToUpper, "DATE") > 0 Then _isADate = True
        If InStr(includeInView.ToUpper, "YES") > 0 Then _includeInPremiumView = True
    End Sub

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Public ReadOnly Property dataType As String
        Get
            Return _dataType
        End Get
    End Property
    Public Property valueMustBeQuoted() As Boolean
        Get
            Return _mustBeQuoted
        End Get
        Set(value As Boolean)
            _mustBeQuoted = value
        End Set
    End Property
    Public ReadOnly Property indexed() As Boolean
        Get
            Return _indexed
        End Get
    End Property
    Public ReadOnly Property canBeNull() As Boolean
        Get
            Return _canBeNull
        End Get
    End Property
    Public ReadOnly Property isDate() As Boolean
        Get
            Return _isADate
        End Get
    End Property
    Public ReadOnly Property includeInPremiumView As Boolean
        Get
            Return _includeInPremiumView
        End Get ' Specificly intended to be a ReadOnly property
    End Property
    Public Property includeInPremiumInterfaceTable As Boolean
        Get
            Return _includeInPremiumInterfaceTable
        End Get
        Set(value As Boolean)
            _includeInPremiumInterfaceTable = value
        End Set
    End Property
    Public Property indexInPremiumInterfaceTable() As Boolean
        Get
            Return _indexInPremiumInterfaceTable
        End Get
        Set(value As Boolean)
            _indexInPremiumInterfaceTable = value
        End Set
    End Property
    ''' <summary>
    ''' Omission is read from the data type itself. Setting it does not recompute valueMustBeQuoted
    ''' or isDate, which keep their constructor values.
    ''' </summary>
    Public Property omitted As Boolean
        Get
            Return _dataType.ToUpper = "OMIT"
        End Get
        Set(value As Boolean)
            ' Setting False always throws, even on a column that was never omitted.
            If value Then
                _dataType = "OMIT"
            Else
                Throw New Exception("Omitted column cannot be 'un-omitted'")
            End If

        End Set
    End Property
End Class
