Imports System.IO
Imports Xunit

''' <summary>
''' Checks that each click with the tool writes its point and yields a fresh table that depends on
''' the point.
''' </summary>
<Collection("host")>
Public Class MatchToolTests

    <Fact>
    Sub EachClickWritesItsPointAndStartsTheSmokeModel()
        Host.Start()
        Dim tables As New List(Of String)
        For Each point In {"-80.5 35.25", "12.75 -3.5"}
            ' The seeded table must be replaced by each run, or WaitForTable returns it at once.
            File.WriteAllText("c:/vsmkgs/VSMKTab.TXT", "stale")
            Assert.Equal("clicked SELVIBEX_VSMKGSAddin_MatchTool", Program.Run("click SELVIBEX_VSMKGSAddin_MatchTool " & point))
            Dim xy = point.Replace(" ", ",")
            ' A click at "-80.5 35.25" expects "-80.5,35.25,-80.5,35.25,".
            Assert.Equal(xy & "," & xy & ",", File.ReadAllText("c:/vsmkgs/VSMKXY.TXT"))
            tables.Add(Host.WaitForTable())
        Next
        Assert.DoesNotContain("stale", tables)
        Assert.NotEqual(tables(0), tables(1))
    End Sub
End Class
