Imports MapWindow.Interfaces
Imports MapWinGIS
Imports ZedGraph

''' <summary>
''' Each test starts its own host and closes it, along with any window it opened, before it ends.
''' </summary>
Public Class PathWindowsTests

    ''' <summary>A host with the banded DEM, path1 over all of it and path2 over its gentle first stretch.</summary>
    Private Shared Function HostWithTwoPaths() As MapWindowHost
        Dim host As MapWindowHost = StartHost()
        LoadDem(host, BandedDem())
        DrawPath(host, 0, 99)
        DrawPath(host, 0, 24)
        Return host
    End Function

    Private Shared Function OpenWindow(ByVal host As MapWindowHost, ByVal item As String) As Form
        MenuItem(host, item).PerformClick()
        ' The window the click just opened is taken to be the last form in OpenForms.
        Return Application.OpenForms.Cast(Of Form).Last()
    End Function

    Private Shared Function GridRows(ByVal window As Form) As List(Of String())
        ' Each grid row becomes the array of its cell values as strings, in column order.
        Return window.Controls.OfType(Of DataGridView).Single().Rows.Cast(Of DataGridViewRow) _
            .Select(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub DrawGraph_ListsThePaths_AndPlotsTheChosenOnesProfileAndSlope()
        Dim host As MapWindowHost = HostWithTwoPaths()
        ' The paths are listed by their name field, which stays when the user renames a layer.
        Layers(host)(2).Name = "gentle run"
        Dim window As Form = OpenWindow(host, "Draw Graph")
        Dim choice As ComboBox = window.Controls.OfType(Of ComboBox).Single()
        Dim plot As ZedGraphControl = window.Controls.OfType(Of ZedGraphControl).Single()

        Assert.Equal({"path1", "path2"}, choice.Items.Cast(Of String))
        ' Changing the selection must redraw the plot for path2, since the assertions below read
        ' it with no other step in between.
        choice.SelectedIndex = 1

        Assert.Equal("path2", plot.GraphPane.Title.Text)
        Dim elevation As CurveItem = plot.GraphPane.CurveList("Elevation Profile")
        Assert.Equal(100, elevation.Points.Count)
        Assert.Equal(240.0, elevation.Points(99).X, 6)
        ' The last point, 240 along the path, sits 240·tan(1°) ≈ 4.19 higher, an average grade of
        ' 1° over this stretch.
        Assert.Equal(240 * Math.Tan(Math.PI / 180), elevation.Points(99).Y, 6)
        ' Slope is drawn against the second Y axis, apart from the elevation scale.
        Assert.True(plot.GraphPane.CurveList("Slope").IsY2Axis)
        window.Close()
        host.Close()
    End Sub

    <Fact>
    Public Sub CompareSkiPaths_ShowsEachPathsSharesAndOverallRisk()
        Dim host As MapWindowHost = HostWithTwoPaths()

        Dim window As Form = OpenWindow(host, "Compare Ski Paths")

        ' path1 weighs (25·1 + 25·3 + 25·6 + 25·8) / 18 = 25 and is rated Very High; path2 weighs
        ' 100·1 / 18 ≈ 5.6 and is rated Normal.
        Assert.Equal({"path1", "25", "25", "25", "25", "Very High"}, GridRows(window)(0))
        Assert.Equal({"path2", "100", "0", "0", "0", "Normal"}, GridRows(window)(1))
        window.Close()
        host.Close()
    End Sub

    <Fact>
    Public Sub CompareSkiPaths_RatesTheWeightedAverageAtTheBandEdges()
        Dim host As MapWindowHost = StartHost()
        LoadDem(host, BandedDem())
        DrawPath(host, 0, 24)
        ' Weights 1, 3, 6 and 8 over 18: these shares weigh 9, 10, 14, 15, 19 and 20.
        For Each shares As Double() In {({69.0, 31, 0, 0}), ({60.0, 40, 0, 0}), ({24.0, 76, 0, 0}), ({15.0, 85, 0, 0}), ({39.0, 21, 40, 0}), ({48.0, 0, 52, 0})}
            WritePath(host, shares)
        Next

        Dim window As Form = OpenWindow(host, "Compare Ski Paths")

        ' The first row is the drawn path, then one row per share set in order; the expected
        ' ratings put the edges between weights 9 and 10, 14 and 15, and 19 and 20, so 10, 15 and
        ' 20 each open the next band.
        Assert.Equal({"Normal", "Normal", "Moderate", "Moderate", "High", "High", "Very High"}, GridRows(window).Select(Function(r) r(5)))
        window.Close()
        host.Close()
    End Sub

    ''' <summary>Writes a rated path the way the plug-in does, and adds it to the host as a layer.</summary>
    Private Shared Sub WritePath(ByVal host As MapWindowHost, ByVal shares As Double())
        Dim pathFile As String = Path.GetTempFileName() & ".shp"
        Dim sf As New Shapefile
        sf.CreateNew(pathFile, ShpfileType.SHP_POLYLINE)
        For Each name As String In {"name", "normal", "moderate", "high", "very high"}
            ' Inserting at NumFields appends, so name is field 0 and the four share fields are 1
            ' to 4 in band order.
            sf.EditInsertField(New Field With {.Name = name, .Type = If(name = "name", FieldType.STRING_FIELD, FieldType.DOUBLE_FIELD)}, sf.NumFields)
        Next
        Dim line As New Shape
        ' Two points 10 units apart on x make the one polyline the shapefile needs.
        line.InsertPoint(New MapWinGIS.Point With {.x = 1000.5, .y = 2000.5}, 0)
        line.InsertPoint(New MapWinGIS.Point With {.x = 1010.5, .y = 2000.5}, 1)
        sf.EditInsertShape(line, 0)
        ' The name cell takes the temp file's base name, which still ends in the temp extension.
        sf.EditCellValue(0, 0, Path.GetFileNameWithoutExtension(pathFile))
        For i As Integer = 0 To 3
            ' Field i + 1 takes shares(i), so shares needs at least four values, ordered normal,
            ' moderate, high, very high.
            sf.EditCellValue(i + 1, 0, shares(i))
        Next
        ' Saved before Add, because the layer is opened from the file path.
        sf.Save()
        CType(host, IMapWin).Layers.Add(pathFile)
    End Sub

End Class
