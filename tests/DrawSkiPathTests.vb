Imports System.Data
Imports MapWindow.Interfaces
Imports MapWinGIS
Imports SkiPathFinder

Public Class DrawSkiPathTests

    <Fact>
    Public Sub DrawSkiPath_WritesThePathRatedFromTheDem_AndAddsItAsALayer()
        Dim host As MapWindowHost = StartHost()
        LoadDem(host, BandedDem())
        Assert.Equal("Please draw a ski path.", ClickForMessage(host, "Draw Graph"))

        ' A left click in column 0 starts the path and a right click in column 99 ends it. With a
        ' 1000 m lower left corner and 10 m cells, column 99 spans x 1990 to 2000, which is the
        ' range checked below.
        DrawPath(host, 0, 99)

        Dim written As New Shapefile
        Assert.True(written.Open(Path.Combine(PathFolder(), "path1.shp")))
        Assert.Equal("PROJCS[""test""]", written.Projection)
        Assert.Equal(2, written.Shape(0).numPoints)
        Assert.InRange(written.Shape(0).Point(1).x, 1990.0, 2000.0)
        ' The DEM's four equal stretches lie just above 0 and the band edges of 5, 10 and 20 degrees.
        Assert.Equal({"path1", "25", "25", "25", "25"}, Enumerable.Range(0, 5).Select(Function(f) CStr(written.CellValue(f, 0))))
        Dim pathLayer As Layer = Layers(host).Last()
        Assert.Equal("path1", pathLayer.Name)
        Assert.Equal(eLayerType.LineShapefile, pathLayer.LayerType)
        host.Close()
    End Sub

    <Fact>
    Public Sub RightClickBeforeAVertex_IsIgnored_AndTheNextPathTakesTheNextFreeName()
        Dim host As MapWindowHost = StartHost()
        LoadDem(host, BandedDem())
        DrawPath(host, 0, 10)

        MenuItem(host, "Draw Ski Path").PerformClick()
        ' A right click as the first click of a new path comes before any vertex. The layer count
        ' staying at 2 (DEM and path1) shows that it added nothing.
        ClickCell(host, 2, 20, 0)
        Assert.Equal(2, Layers(host).Count)
        ClickCell(host, 1, 20, 0)
        ClickCell(host, 2, 30, 0)

        Assert.Equal({"DEM", "path1", "path2"}, Layers(host).Select(Function(l) l.Name))
        Assert.True(File.Exists(Path.Combine(PathFolder(), "path2.shp")))
        host.Close()
    End Sub

    <Fact>
    Public Sub RightClickOnTheLastVertex_AddsALevelSegment()
        Dim host As MapWindowHost = StartHost()
        LoadDem(host, BandedDem())

        ' All three clicks lie in the first 25 columns, the 1-degree stretch, and the last one
        ' repeats column 24. Field 1 therefore holds the whole length, 100, and the other bands
        ' hold 0.
        DrawPath(host, 0, 24, 24)

        Dim rated As Shapefile = Layers(host).Last().GetObject()
        Assert.Equal({"100", "0", "0", "0"}, Enumerable.Range(1, 4).Select(Function(f) CStr(rated.CellValue(f, 0))))
        host.Close()
    End Sub

    <Fact>
    Public Sub ElevationProfile_OfThreePoints_ContinuesTheDistanceAcrossSegments()
        Dim grid As New Grid
        ' One row of 199 cells of 10 m rising 10 m per cell, so the slope is 1, or 45 degrees.
        grid.Open(WriteDem({Enumerable.Range(0, 199).Select(Function(c) CDbl(10 * c)).ToArray()}, 10))
        Dim route As New Shapefile
        ' The route is only built in memory and never saved, so the empty file name is never used.
        route.CreateNew("", ShpfileType.SHP_POLYLINE)
        Dim line As New Shape
        ' The three x values are the centres of columns 0, 99 and 198, and y 2005 is the centre of
        ' row 0. The two segments are therefore 990 m each.
        For Each x As Double In {1005, 1995, 2985}
            line.InsertPoint(New MapWinGIS.Point With {.x = x, .y = 2005}, line.numPoints)
        Next
        route.EditInsertShape(line, 0)

        Dim profile As DataTable = SkiPathPlugin.CalculateElevationProfile(route, grid)

        ' Each segment is sampled from its start to its end, 100 points over 99 cells of 10 m, and the
        ' second one's first sample is the first one's end. The DEM rises 10 m a cell, so each row's
        ' height equals its distance along the route, and the slope is 45 degrees throughout.
        Assert.Equal(199, profile.Rows.Count)
        ' The last distance is the two segments together, 990 + 990 = 1980 m.
        Assert.Equal(1980.0, CDbl(profile.Rows(198)(0)), 6)
        Assert.All(profile.Rows.Cast(Of DataRow), Sub(row)
                                                      Assert.Equal(CDbl(row(0)), CDbl(row(1)), 6)
                                                      Assert.Equal(45.0, CDbl(row(2)), 6)
                                                  End Sub)
    End Sub

End Class
