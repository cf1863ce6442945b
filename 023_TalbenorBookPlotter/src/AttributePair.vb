Imports System
Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library

' convenience class for storing key/value string pairs
Public Class AttributePair
    ''' <summary>
    ''' Both fields stay Nothing until set, as nothing here assigns them.
    ''' </summary>
    Public name As String
    Public value As String
End Class
