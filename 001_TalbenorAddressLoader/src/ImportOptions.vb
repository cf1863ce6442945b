''' <summary>
''' Holds the path and table of one import together with its option flags
''' </summary>
Public Class ImportOptions
    Private _path As String = String.Empty
    Private _tableName As String = String.Empty
    ''' <summary>
    ''' Recognised, matched and both flag fields are set only in the constructor from its text
    ''' arguments; recognised can later be overridden with SetIsRecognised.
    ''' </summary>
    Private _isRecognised As Boolean = False
    Private _isFlagged As Boolean = False
    Private _isEnabled As Boolean = True
    Private _isMatched As Boolean = False
    Private _isSecondaryFlagged As Boolean = False
    ''' <summary>
    ''' Marked and acknowledged start False and change only through their setters.
    ''' </summary>
    Private _isMarked As Boolean = False
    Private _isAcknowledged As Boolean = False

    ''' <summary>
    ''' Each flag is a case-insensitive substring test: the argument is upper-cased and InStr
    ''' returns a 1-based position, so any result above zero means the resource text occurs in it.
    ''' The four text arguments must not be Nothing, since ToUpper is called on each.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal tableName As String, ByVal enabledText As String, ByVal flagText As String, ByVal secondaryFlagText As String)
        _path = path
        _tableName = tableName
        If InStr(_tableName.ToUpper(), ResourceStrings.GetString(1018783204)) > 0 Or InStr(_tableName.ToUpper(), ResourceStrings.GetString(1018787142)) > 0 Then
            _isRecognised = True
        End If
        ' Enabled is the default; finding the resource text here disables the import.
        If InStr(enabledText.ToUpper(), ResourceStrings.GetString(1018783124)) > 0 Then
            _isEnabled = False
        End If
        If InStr(flagText.ToUpper(), ResourceStrings.GetString(1018767454)) > 0 Then
            _isFlagged = True
        End If
        ' Uses the same resource key as the second recognised test, so at construction a matched
        ' table is also recognised, but not the reverse.
        If InStr(_tableName.ToUpper(), ResourceStrings.GetString(1018787142)) > 0 Then
            _isMatched = True
        End If
        ' Checked against the same resource text as flagText.
        If InStr(secondaryFlagText.ToUpper(), ResourceStrings.GetString(1018767454)) > 0 Then
            _isSecondaryFlagged = True
        End If
    End Sub

    Public Function GetPath() As String
        Return _path
    End Function

    Public Sub SetPath(ByVal value As String)
        _path = value
    End Sub

    Public Function GetTableName() As String
        Return _tableName
    End Function

    Public Function GetIsRecognised() As Boolean
        Return _isRecognised
    End Function

    Public Sub SetIsRecognised(ByVal value As Boolean)
        _isRecognised = value
    End Sub

    Public Function GetIsFlagged() As Boolean
        Return _isFlagged
    End Function

    Public Function GetIsEnabled() As Boolean
        Return _isEnabled
    End Function

    Public Function GetIsMatched() As Boolean
        Return _isMatched
    End Function

    Public Function GetIsSecondaryFlagged() As Boolean
        Return _isSecondaryFlagged
    End Function

    Public Function GetIsMarked() As Boolean
        Return _isMarked
    End Function

    Public Sub SetIsMarked(ByVal value As Boolean)
        _isMarked = value
    End Sub

    Public Function GetIsAcknowledged() As Boolean
        Return _isAcknowledged
    End Function

    Public Sub SetIsAcknowledged(ByVal value As Boolean)
        _isAcknowledged = value
    End Sub

    Public Function IsDefaultTable() As Boolean
        ' Compares the whole upper-cased name, not a substring as the constructor does.
        Return _tableName.ToUpper() = ResourceStrings.GetString(1018767274)
    End Function

    ''' <summary>
    ''' Only True is accepted and replaces the table name with the default one; False throws rather
    ''' than changing the name.
    ''' </summary>
    Public Sub SetDefaultTable(ByVal value As Boolean)
        If value Then
            _tableName = ResourceStrings.GetString(1018767274)
            Return
        End If
        Throw New Exception(ResourceStrings.GetString(1018783133))
    End Sub
End Class
