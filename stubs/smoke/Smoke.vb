' Stand-in for smoke.exe, the smoke model (not rebuilt). It reads the map X,Y (the first two values)
' from c:/vsmkgs/VSMKXY.TXT and writes c:/vsmkgs/VSMKTab.TXT: two header rows, then for each of a few
' PM levels a closed square ring of rows "level,x,y" around that point, smaller for a higher level.
Imports System.Globalization
Imports System.IO

Module Smoke
    Sub Main()
        Dim xy = File.ReadAllText("c:/vsmkgs/VSMKXY.TXT").Split(","c)
        Dim x = Double.Parse(xy(0), CultureInfo.InvariantCulture)
        Dim y = Double.Parse(xy(1), CultureInfo.InvariantCulture)
        Dim rows As New List(Of String) From {"Smoke contours (stand-in)", "PM,X,Y"}
        For Each level In {200, 100, 40, 10}
            Dim half = 1 / level
            For Each corner In {(-1, -1), (1, -1), (1, 1), (-1, 1), (-1, -1)}
                rows.Add(String.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", level, x + corner.Item1 * half, y + corner.Item2 * half))
            Next
        Next
        ' Written whole, then moved into place, so that a reader never sees half a table.
        File.WriteAllLines("c:/vsmkgs/VSMKTab.tmp", rows)
        File.Delete("c:/vsmkgs/VSMKTab.TXT")
        File.Move("c:/vsmkgs/VSMKTab.tmp", "c:/vsmkgs/VSMKTab.TXT")
    End Sub
End Module
