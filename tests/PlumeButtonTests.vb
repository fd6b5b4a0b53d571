Imports System.IO
Imports NetTopologySuite.IO
Imports NetTopologySuite.IO.Esri
Imports Xunit

''' <summary>
''' Presses the plume button against a hand-written contour table, checking the layer, the shapefile
''' and the button state afterwards, and that a malformed table survives a failed press.
''' </summary>
<Collection("host")>
Public Class PlumeButtonTests
    ' Three levels, each a closed ring of its own: 151 (Very Unhealthy), 13 just above the bound 12,
    ' and 12 on the bound (Good).
    Private Const Table = "Contours" & vbLf & "PM,X,Y" & vbLf &
        "151,1,1" & vbLf & "151,2,1" & vbLf & "151,2,2" & vbLf & "151,1,1" & vbLf &
        "13,0,0" & vbLf & "13,3,0" & vbLf & "13,3,3" & vbLf & "13,0,3" & vbLf & "13,0,0" & vbLf &
        "12,-1,-1" & vbLf & "12,4,-1" & vbLf & "12,4,4" & vbLf & "12,-1,-1" & vbLf

    <Fact>
    Sub PressMakesAColouredLayerFromTheContourTable()
        Host.Start()
        File.WriteAllText("c:/vsmkgs/VSMKTab.TXT", Table)
        Assert.Equal("pressed SELVIBEX_VSMKGSAddin_PlumeButton", Program.Run("press SELVIBEX_VSMKGSAddin_PlumeButton"))
        ' Vertex counts follow the table rows, including the closing row. The extent is the bounds
        ' of the level-12 ring. Level 13 falls in Moderate, while 12 on the bound is Good.
        Assert.StartsWith("layer Plume.shp transparency 40" & vbLf &
            "  PM 151: 4 vertices" & vbLf & "  PM 13: 5 vertices" & vbLf & "  PM 12: 4 vertices" & vbLf &
            "  151 Very Unhealthy: 143 63 151" & vbLf & "  13 Moderate: 255 255 0" & vbLf & "  12 Good: 0 228 0" & vbLf &
            "extent -1 -1 4 4", Program.Run("map"))
        Dim written = Shapefile.ReadAllFeatures("c:/vsmkgs/Plume.shp")
        Assert.Equal({151, 13, 12}, written.Select(Function(f) CInt(f.Attributes("PM"))))
        ' The expected ring runs the other way round from the table rows: 1 1 then 2 2, not 2 1.
        Assert.True(written(0).Geometry.EqualsExact(New WKTReader().Read("MULTIPOLYGON (((1 1, 2 2, 2 1, 1 1)))")))
        Assert.True(written(2).Geometry.EqualsExact(New WKTReader().Read("MULTIPOLYGON (((-1 -1, 4 4, 4 -1, -1 -1)))")))
        Assert.False(File.Exists("c:/vsmkgs/VSMKTab.TXT"))
        ' Once the table is consumed, the button reports itself disabled.
        Assert.Equal("SELVIBEX_VSMKGSAddin_PlumeButton is disabled", Program.Run("press SELVIBEX_VSMKGSAddin_PlumeButton"))

        File.WriteAllText("c:/vsmkgs/VSMKTab.TXT", Table)
        Program.Run("press SELVIBEX_VSMKGSAddin_PlumeButton")
        ' Plume.shp already exists, so the second layer goes to Plume1.shp and the first file is
        ' kept.
        Assert.StartsWith("layer Plume1.shp", Program.Run("map"))
        Assert.True(File.Exists("c:/vsmkgs/Plume.shp"))
        Assert.True(File.Exists("c:/vsmkgs/Plume1.shp"))
    End Sub

    <Fact>
    Sub AFailedPressKeepsTheTable()
        Host.Start()
        ' A non-numeric coordinate makes the press fail, and the table stays for another try.
        File.WriteAllText("c:/vsmkgs/VSMKTab.TXT", "Contours" & vbLf & "PM,X,Y" & vbLf & "12,east,north" & vbLf)
        Program.Run("press SELVIBEX_VSMKGSAddin_PlumeButton")
        Assert.True(File.Exists("c:/vsmkgs/VSMKTab.TXT"))
    End Sub
End Class
