Imports System.Runtime.InteropServices

Namespace SqlServerTypes
    ''' <summary>
    ''' Loads the native spatial library of Microsoft.SqlServer.Types, which the package copies
    ''' beside the program in x86\ and x64\ (SqlServerSpatial170.dll), before SqlGeometry is used.
    ''' </summary>
    Public Class Utilities
        <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Private Shared Function LoadLibrary(ByVal libname As String) As IntPtr
        End Function

        Public Shared Sub LoadNativeAssemblies(ByVal rootApplicationPath As String)
            ' The native library is built for Windows only; elsewhere there is nothing to load.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
            Dim nativePath As String = IO.Path.Combine(rootApplicationPath, If(IntPtr.Size > 4, "x64", "x86"), "SqlServerSpatial170.dll")
            If LoadLibrary(nativePath) = IntPtr.Zero Then
                Throw New Exception(String.Format("Error loading {0} (ErrorCode: {1})", nativePath, Marshal.GetLastWin32Error()))
            End If
        End Sub
    End Class
End Namespace
