Imports System.IO
Imports Xunit

''' <summary>
''' The one ArcMap stand-in host that the tests share (My.ArcMap keeps the first application it finds):
''' c:/vsmkgs laid out as the start command lays it out, the add-in loaded through config.xml.
''' </summary>
Module Host
    Private loaded As Boolean

    Sub Start()
        If Not loaded Then
            File.Copy("smoke.exe", "c:/vsmkgs/smoke.exe", True)
            Program.Load("config.xml")
            loaded = True
        End If
        For Each stale In Directory.GetFiles("c:/vsmkgs", "Plume*").Concat(Directory.GetFiles("c:/vsmkgs", "VSMK*"))
            File.Delete(stale)
        Next
        Program.Run("data")
    End Sub

    ''' <summary>Waits, with a bound, for the file that the smoke stand-in writes.</summary>
    Function WaitForTable() As String
        For tries = 1 To 300
            If File.Exists("c:/vsmkgs/VSMKTab.TXT") Then Return File.ReadAllText("c:/vsmkgs/VSMKTab.TXT")
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("no VSMKTab.TXT from the smoke stand-in")
    End Function
End Module

<CollectionDefinition("host", DisableParallelization:=True)>
Public Class HostCollection
End Class
