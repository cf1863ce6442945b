' Writes a plain-text log whose file is opened lazily on the first Write or WriteWithTime and
' flushed after every line. createLogfile names the file from the current time and writes header
' lines. Close appends a footer line and drops the writer, so a later write opens a fresh file.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.IO

Public Class Logfile
    Private _logfile As StreamWriter = Nothing
    Private _logfileFolder As String = Nothing


    Sub New()
        ' The folder is read only when the file is created, so LogfileFolder must be set before
        ' the first write to take effect; File.CreateText does not create the folder.
        _logfileFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName)
    End Sub

    Public Sub Write(ByVal entry As String)
        If IsNothing(_logfile) Then
            createLogfile()
        End If
        ' If creation failed, the entry is dropped silently and the next call tries to create the
        ' file again.
        If Not IsNothing(_logfile) Then
            _logfile.WriteLine(entry)
            _logfile.Flush()
        End If
    End Sub

    Public Sub WriteWithTime(ByVal entry As String)
        If IsNothing(_logfile) Then
            createLogfile()
        End If
        Dim timeEntry As String = FormatDateTime(Now, DateFormat.LongTime) & vbTab
        If Not IsNothing(_logfile) Then
            _logfile.WriteLine(timeEntry & entry)
            _logfile.Flush()
        End If
    End Sub

    ''' <summary>
    ''' Assigning a writer here skips the header lines that createLogfile writes.
    ''' </summary>
    Public Property StreamWriter() As StreamWriter
        Get
            Return _logfile
        End Get
        Set(ByVal Value As StreamWriter)
            _logfile = Value
        End Set
    End Property

    Public Property LogfileFolder() As String
        Get
            Return _logfileFolder
        End Get
        Set(ByVal Value As String)
            _logfileFolder = Value
        End Set
    End Property

    Private Sub createLogfile()
        Dim logFilePath As String
        If IsNothing(_logfile) Then
            ' Names are precise to the second, so two files opened in the same second share a path
            ' and CreateText overwrites the first.
            logFilePath = System.IO.Path.Combine(_logfileFolder, "Log " & Format(Now, "yyyy-MMM-dd-HH-mm-ss") & ".txt")
            'Create the logfile
            Try
                _logfile = File.CreateText(logFilePath)
                ' _logfile is already set at this point, so these Write calls do not re-enter
                ' createLogfile.
                write(Application.ProductName & " - " & Application.ProductVersion)
                write("Log file opened:" & vbTab & FormatDateTime(Now, DateFormat.LongDate) & " at " & FormatDateTime(Now, DateFormat.LongTime))
                If _gvRunFromCommandLine Then
                    write("Running loader from command line arguments")
                End If
            Catch ex As Exception
                'At this point there is no way to log the error
            End Try
        End If
    End Sub

    Public Sub Close()
        If Not IsNothing(_logfile) Then
            ' The footer goes through Write while the writer is still open, before it is closed.
            Write("Log file closed:" & vbTab & FormatDateTime(Now, DateFormat.LongDate) & " at " & FormatDateTime(Now, DateFormat.LongTime))
            _logfile.Close()
            _logfile = Nothing
        End If
    End Sub
End Class
