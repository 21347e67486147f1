Imports MapWindow.Interfaces
Imports SkiPathFinder

Public Class LoadDemTests

    <Fact>
    Public Sub PluginAddsItsMenu_AndTerminateRemovesItAndItsOwnLayers()
        Dim host As MapWindowHost = StartHost()
        Dim items = CType(host.MenuBar.Items("Ski Path Finder"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text)
        Assert.Equal({"Load DEM", "Draw Ski Path", "Draw Graph", "Compare Ski Paths"}, items)
        ' A layer added straight through the host rather than the plug-in, which must outlast the
        ' close while the plug-in's own layers go.
        CType(host, IMapWin).Layers.Add(WriteDem({({1.0, 2.0})}), "user's map")
        LoadDem(host, WriteDem({({1.0, 2.0})}))
        DrawPath(host, 0, 1)

        ' Closing the host must end the plug-in, taking its menu off the bar.
        host.Close()

        Assert.Null(host.MenuBar.Items("Ski Path Finder"))
        Assert.Equal({"user's map"}, Layers(host).Select(Function(l) l.Name))
    End Sub

    <Fact>
    Public Sub LoadDem_MakesTheChosenGridTheDemLayer()
        Dim host As MapWindowHost = StartHost()

        ' The returned filter string is checked to offer .asc files.
        Dim filter As String = LoadDem(host, WriteDem({({1.0, 2.0, 3.0}), ({4.0, 5.0, 6.0})}))

        Assert.Contains("*.asc", filter)
        Dim dem As Layer = Layers(host).Single()
        Assert.Equal("DEM", dem.Name)
        Assert.Equal(eLayerType.Grid, dem.LayerType)
        ' Same, not Equal: the plug-in's shared DemGrid must be the very grid object the layer
        ' holds.
        Assert.Same(dem.GetGridObject(), SkiPathPlugin.DemGrid)
        host.Close()
    End Sub

    <Fact>
    Public Sub LoadDem_OfAFileThatIsNoDem_SaysSo()
        Dim host As MapWindowHost = StartHost()
        ' GetTempFileName makes an empty file; adding .asc gives a new path with the grid
        ' extension, and the text written to it is no grid.
        Dim notADem As String = Path.GetTempFileName() & ".asc"
        File.WriteAllText(notADem, "not a grid")

        Dim shown As New List(Of String)
        ClickAndAnswer(host, "Load DEM", ChooseFile(notADem, New List(Of String)), CloseMessage(shown))

        Assert.Equal({"There was an error loading the DEM."}, shown)
        ' A failed load must leave no layer behind.
        Assert.Empty(Layers(host))
        host.Close()
    End Sub

    <Fact>
    Public Sub BeforeADem_TheOtherItemsAskForOne()
        Dim host As MapWindowHost = StartHost()

        ' Every item but Load DEM needs a DEM first.
        For Each item As String In {"Draw Ski Path", "Draw Graph", "Compare Ski Paths"}
            Assert.Equal("Please load a DEM.", ClickForMessage(host, item))
        Next
        host.Close()
    End Sub

End Class
