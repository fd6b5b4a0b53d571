' Stand-in for Microsoft.VisualBasic's Shell, which under Mono can't start a program whose path holds
' ":", and the one Windows path mapping that every stand-in here uses.
Imports System.IO

Public Module WindowsShell

    ''' <summary>Starts the program at the mapped path and returns its process id.</summary>
    Public Function Shell(PathName As String, Optional Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional Wait As Boolean = False, Optional Timeout As Integer = -1) As Integer
        Dim started = Process.Start(New ProcessStartInfo(Path.GetFullPath(MapPath(PathName))) With {.UseShellExecute = False})
        If Wait Then started.WaitForExit(Timeout)
        Return started.Id
    End Function

    ''' <summary>C:\vsmkgs\X as Mono's VB run-time takes it under MONO_IOMAP=all: c:/vsmkgs/X, relative.</summary>
    Friend Function MapPath(windowsPath As String) As String
        Dim mapped = windowsPath.Replace("\", "/")
        Return If(mapped.Length > 1 AndAlso mapped(1) = ":", Char.ToLower(mapped(0)) & mapped.Substring(1), mapped)
    End Function
End Module
