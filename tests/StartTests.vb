Imports System.IO
Imports Xunit

''' <summary>
''' Checks that the enabled states of the button and the tool follow the files in c:/vsmkgs and the
''' layout command.
''' </summary>
<Collection("host")>
Public Class StartTests

    <Fact>
    Sub CommandsFollowTheHostsDocument()
        Host.Start()
        Assert.Equal("SELVIBEX_VSMKGSAddin_PlumeButton disabled" & vbLf & "SELVIBEX_VSMKGSAddin_MatchTool enabled", Program.Run("status"))
        ' An empty table is enough: the file's presence, not its content, enables the button.
        File.WriteAllText("c:/vsmkgs/VSMKTab.TXT", "")
        Assert.Equal("SELVIBEX_VSMKGSAddin_PlumeButton enabled" & vbLf & "SELVIBEX_VSMKGSAddin_MatchTool enabled", Program.Run("status"))
        ' After layout, both commands report disabled and a click is refused.
        Program.Run("layout")
        Assert.Equal("SELVIBEX_VSMKGSAddin_PlumeButton disabled" & vbLf & "SELVIBEX_VSMKGSAddin_MatchTool disabled", Program.Run("status"))
        Assert.Equal("SELVIBEX_VSMKGSAddin_MatchTool is disabled", Program.Run("click SELVIBEX_VSMKGSAddin_MatchTool 1 2"))
    End Sub
End Class
