' Describes one database table for the loader: its column list, its primary-key column names, two
' pairs of coordinate column names, an optional feature-code mapping and an optional name prefix.
' The constructor creates the lists empty, and td starts as Nothing. The feature-code index is
' found by searching columns when addressBaseFeatureClassColumn is assigned, so columns must be
' filled before that. nameWithoutPrefix strips the prefix by its length alone.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Collections.Generic

Public Class tableInfo
    ''' <summary>
    ''' These are public fields, so callers can replace the lists; the constructor only makes sure
    ''' each starts empty rather than Nothing.
    ''' </summary>
    Public columns As List(Of columnInfo)
    Public pkColumnNames As List(Of String)

    Public xrefValues As List(Of String)
    Public updates As List(Of ColUpdate)
    Public td As DataTable = Nothing

    Private _name As String = ""
    Private _x1Name As String = ""
    Private _y1Name As String = ""
    Private _x2Name As String = ""
    Private _y2Name As String = ""
    Private _fcAddressBaseColumn As String = ""
    Private _fcDatabaseColumn As String = ""
    Private _fcColumnIndex As Integer = -1      'the index to this column in the array of databaseColumns

    Private _nameHasPrefix As Boolean = False
    Private _prefix As String = ""

    Sub New(ByVal tableName As String)
        _name = tableName
        columns = New List(Of columnInfo)
        pkColumnNames = New List(Of String)
        xrefValues = New List(Of String)
        updates = New List(Of ColUpdate)
    End Sub

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property x1Column() As String
        Get
            Return _x1Name
        End Get
        Set(ByVal Value As String)
            _x1Name = Value
        End Set
    End Property

    Public Property y1Column() As String
        Get
            Return _y1Name
        End Get
        Set(ByVal Value As String)
            _y1Name = Value
        End Set
    End Property

    Public Property x2Column() As String
        Get
            Return _x2Name
        End Get
        Set(ByVal Value As String)
            _x2Name = Value
        End Set
    End Property

    Public Property y2Column() As String
        Get
            Return _y2Name
        End Get
        Set(ByVal Value As String)
            _y2Name = Value
        End Set
    End Property

    Public ReadOnly Property hasFeatureCodes() As Boolean
        Get
            ' Both the database column and the addressBase column must be non-empty; assigning
            ' only one leaves this False.
            Return _fcDatabaseColumn <> "" And _fcAddressBaseColumn <> ""
        End Get
    End Property

    Public Property addressBaseFeatureClassColumn() As String
        Get
            Return _fcAddressBaseColumn
        End Get
        Set(ByVal Value As String)
            _fcAddressBaseColumn = Value
            'Now get the array index for the database column
            _fcColumnIndex = -1
            For i As Integer = 0 To columns.Count - 1
                ' The first column whose Name equals the assigned value wins.
                If columns(i).Name = _fcAddressBaseColumn Then
                    _fcColumnIndex = i
                    Exit For
                End If
            Next i
        End Set
    End Property

    Public Property databaseFeatureCodeColumn() As String
        Get
            Return _fcDatabaseColumn
        End Get
        Set(ByVal Value As String)
            _fcDatabaseColumn = Value
        End Set
    End Property

    Public ReadOnly Property fcColumnIndex() As Integer
        Get
            Return _fcColumnIndex
        End Get
    End Property

    Public Property prefix() As String
        Get
            Return _prefix
        End Get
        Set(ByVal Value As String)
            _prefix = Value
        End Set
    End Property

    Public Property nameHasPrefix() As Boolean
        Get
            Return _nameHasPrefix
        End Get
        Set(ByVal Value As Boolean)
            _nameHasPrefix = Value
        End Set
    End Property

    Public ReadOnly Property nameWithoutPrefix() As String
        Get
            Dim nameWithoutDBOPrefix As String
            ' Only the prefix length is used: the first Len(prefix) characters are removed without
            ' checking that they match, so the name "dbo.Streets" with the prefix "dbo." gives
            ' "Streets". A prefix longer than the name makes Substring throw.
            If _nameHasPrefix Then
                Dim prefixLength As Integer = Len(_prefix)
                Dim tableNameLength As Integer = Len(_name)
                nameWithoutDBOPrefix = _name.Substring(prefixLength, tableNameLength - prefixLength)
            Else
                nameWithoutDBOPrefix = _name
            End If
            Return nameWithoutDBOPrefix
        End Get
    End Property

End Class
