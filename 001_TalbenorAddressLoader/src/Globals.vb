' Process-wide state and helpers shared by the loader: a Win32 console attach, a command-line flag
' and shared log that redirect message output, and a case-insensitive list search. MyMsgBox reads
' both _gvRunFromCommandLine and _log, so in command-line mode _log must be set before the first
' message.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices


Module Globals

    ''' <summary>
    ''' P/Invoke into kernel32; SetLastError lets a caller read the Win32 error through
    ''' Marshal.GetLastWin32Error when this returns False.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Function AttachConsole(ByVal dwProcessId As Integer) As Boolean
    End Function

    Public _gvRunFromCommandLine As Boolean = False
    Public _log As Logfile = Nothing

    ' check if a given list contains a given string, ignore case in search
    Public Function listContains(ByVal stringList As List(Of String), ByVal entryToSearchFor As String) As Boolean
        Dim itemFound As Boolean = False
        ' Both sides are uppercased before comparing, so entryToSearchFor, and each item visited
        ' before a match, must not be Nothing.
        Dim value As String = entryToSearchFor.ToUpper
        For Each item As String In stringList
            If item.ToUpper = value Then
                itemFound = True
                Exit For
            End If
        Next
        listContains = itemFound
    End Function

    ''' <summary>
    ''' On the command line no dialog appears and Ok is always returned, so a caller testing for Yes
    ''' gets False. Style is matched exactly, so a combined style such as Critical Or YesNo falls to
    ''' Case Else, and title is not used.
    ''' </summary>
    Public Function MyMsgBox(ByVal prompt As String, style As MsgBoxStyle, Optional ByVal title As String = "") As MsgBoxResult
        If _gvRunFromCommandLine Then
            Select Case style
                Case MsgBoxStyle.Critical
                    _log.Write(String.Format("**** {0} ****", prompt))
                    Console.WriteLine(String.Format("**** {0} ****", prompt))
                Case MsgBoxStyle.Exclamation
                    _log.Write(String.Format("** {0} **", prompt))
                    Console.WriteLine(String.Format("** {0} **", prompt))
                Case Else
                    _log.Write(prompt)
                    Console.WriteLine(String.Format("{0}", prompt))
            End Select
            Return MsgBoxResult.Ok
        Else
            Return MsgBox(prompt, style, title)
        End If
    End Function

End Module
