Option Strict On
Option Explicit On
''' <summary>
''' Holds a level, an address base code and an integer code number, which are set once in the
''' constructor and exposed only through read-only properties.
''' </summary>
Public Class featureCode
    Private _level As Integer = 0
    Private _addressBaseCode As String = ""
    Private _sisFc As Integer = 0
Public Sub New(ByVal level As Integer, ByVal AddressBaseCode As String, ByVal SisFc As Integer)
    _level = level
    _addressBaseCode = AddressBaseCode
    _sisFc = SisFc
End Sub
    ReadOnly Property codeLevel As Integer
        Get
            ' Assigning to the property name sets the value its getter returns.
            codeLevel = _level
        End Get
    End Property
    ReadOnly Property codeString As String
        Get
            codeString = _addressBaseCode
        End Get
    End Property
    ReadOnly Property codeNumber As Integer
        Get
            codeNumber = _sisFc
        End Get
    End Property
End Class
