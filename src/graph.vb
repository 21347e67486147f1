' Lets the user pick a ski path from a combo box and plots its elevation profile. DrawGraph keeps
' the map in _mapWin and fills the box with the path names of the line layers. The selection
' handler looks the chosen name up again among those layers and asks SkiPathPlugin for the path's
' profile over DemGrid. It then draws elevation and slope against cumulative distance. DrawGraph
' must run before any selection is handled, since the handler reads _mapWin.
Imports MapWindow.Interfaces
Imports MapWinGIS
Imports ZedGraph

Public Class graph
    Private _mapWin As IMapWin

    Public Sub DrawGraph(ByVal mapWin As IMapWin)
        ' This is set before the combo box is bound, because binding can raise
        ' SelectedIndexChanged, and the handler walks _mapWin.Layers.
        _mapWin = mapWin
        Dim arlist As New ArrayList
        For Each pathLayer As MapWindow.Interfaces.Layer In mapWin.Layers

            If pathLayer.LayerType = eLayerType.LineShapefile Then
                Dim pathSf As MapWinGIS.Shapefile = pathLayer.GetObject

                ' Lists field 0 of each layer's first shape, the path's name. The handler finds
                ' the layer by this value, so a renamed layer still draws.
                arlist.Add(pathSf.CellValue(0, 0))

            End If

        Next

        ComboBox1.DataSource = arlist



    End Sub


    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim s As String = ComboBox1.SelectedValue
        For Each pathLayer As MapWindow.Interfaces.Layer In _mapWin.Layers
            If pathLayer.LayerType = eLayerType.LineShapefile AndAlso pathLayer.GetObject.CellValue(0, 0) = s Then
                Dim pathSf As MapWinGIS.Shapefile = pathLayer.GetObject

                Dim table As DataTable = SkiPathPlugin.CalculateElevationProfile(pathSf, SkiPathPlugin.DemGrid)

                ' An empty profile gives zero-length arrays and a loop that never runs, so both
                ' curves are added without points.
                Dim count As Integer = table.Rows.Count
                Dim distanceCum(count - 1) As Double
                Dim z(count - 1) As Double
                Dim slope(count - 1) As Double

                ' Profile columns are read by position: 0 is cumulative distance, 1 is elevation
                ' and 2 is slope.
                For i = 0 To count - 1
                    distanceCum(i) = table.Rows(i)(0)
                    z(i) = table.Rows(i)(1)
                    slope(i) = table.Rows(i)(2)
                Next

                ' Clearing first drops the curves of the previously selected path, so only this
                ' path's two curves are shown.
                Me.skiGraph.GraphPane.CurveList.Clear()
                Me.skiGraph.GraphPane.AddCurve("Elevation Profile", distanceCum, z, Color.Blue)
                Me.skiGraph.GraphPane.XAxis.Title.Text = "Distance (meters)"
                Me.skiGraph.GraphPane.YAxis.Title.Text = "Elevation (meters)"
                skiGraph.AxisChange()

                Dim slopeCrv As LineItem = Me.skiGraph.GraphPane.AddCurve("Slope", distanceCum, slope, Color.Red)
                ' Slope goes on the secondary Y axis so that its range is scaled apart from the
                ' elevation values.
                slopeCrv.IsY2Axis = True
                skiGraph.GraphPane.Y2Axis.Title.Text = "slope"
                skiGraph.AxisChange()

                ' Update the title
                skiGraph.GraphPane.Title.Text = CType(ComboBox1.SelectedValue, String)
                skiGraph.Refresh()
                skiGraph.AxisChange()

                ' Only the first layer with a matching path name is drawn.
                Return
            End If
        Next

    End Sub
End Class
