' Stand-in for the MapWindow GIS desktop, the program that loads SkiPathFinder. It does the host's part
' for the plug-in and no more: a menu bar built from Menus, layers opened from files, and a map area
' that spans the loaded grid, passes the mouse on to the plug-in and paints the plug-in's drawings and
' each line-shapefile layer. It draws no DEM.
Imports System.IO
Imports MapWindow.Interfaces
Imports MapWinGIS

Public Class MapWindowHost
    Inherits Form
    Implements IMapWin, Menus, View, Draw, Layers

    Private Class DrawnLine
        Public X1, Y1, X2, Y2 As Double
        Public Width As Integer
        Public Color As Color
    End Class

    Public ReadOnly Plugin As New SkiPathFinder.SkiPathPlugin
    Public ReadOnly MenuBar As New MenuStrip
    Public ReadOnly MapArea As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private ReadOnly _layers As New List(Of Layer)
    Private ReadOnly _drawings As New Dictionary(Of Integer, List(Of DrawnLine))
    Private _newestDrawing As Integer = 0
    Private _newestLayer As Integer = 0
    Private _mapCursor As tkCursor
    ' The map area's extent in map coordinates: left, bottom, width and height. It spans the last grid added.
    Private _extent As Double() = {0, 0, 1, 1}

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New MapWindowHost)
    End Sub

    Public Sub New()
        Text = "MapWindow (stand-in)"
        ClientSize = New Size(640, 480)
        Controls.Add(MapArea)
        Controls.Add(MenuBar)
        MainMenuStrip = MenuBar
        ' The Shift argument is always 0 here, so held modifier keys never reach the plug-in,
        ' unlike the MapWindow desktop, which passes them with each mouse event.
        AddHandler MapArea.MouseDown, Sub(sender, e) Plugin.MapMouseDown(ButtonNumber(e), 0, e.X, e.Y, False)
        AddHandler MapArea.MouseMove, Sub(sender, e) Plugin.MapMouseMove(e.X, e.Y, False)
        AddHandler MapArea.MouseUp, Sub(sender, e) Plugin.MapMouseUp(ButtonNumber(e), 0, e.X, e.Y, False)
        AddHandler MapArea.Paint, AddressOf PaintMap
        Plugin.Initialize(Me, Handle.ToInt32())
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Plugin.Terminate()
        MyBase.OnFormClosed(e)
    End Sub

    Private Shared Function ButtonNumber(ByVal e As MouseEventArgs) As Integer
        Return If(e.Button = MouseButtons.Right, 2, 1)
    End Function

#Region "IMapWin"
    Private ReadOnly Property Menus As Menus Implements IMapWin.Menus
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property View As View Implements IMapWin.View
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property Layers As Layers Implements IMapWin.Layers
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Menus"
    Private Sub AddMenu(ByVal Name As String, Optional ByVal ParentMenu As String = Nothing) Implements Menus.AddMenu
        Dim item As New ToolStripMenuItem(Name) With {.Name = Name}
        AddHandler item.Click, Sub() Plugin.ItemClicked(Name, False)
        If ParentMenu Is Nothing Then
            MenuBar.Items.Add(item)
        Else
            CType(MenuBar.Items.Find(ParentMenu, True).First(), ToolStripMenuItem).DropDownItems.Add(item)
        End If
    End Sub

    Private Sub RemoveMenu(ByVal Name As String) Implements Menus.Remove
        For Each item As ToolStripItem In MenuBar.Items.Find(Name, True)
            item.Owner.Items.Remove(item)
        Next
    End Sub
#End Region

#Region "View"
    Private Property CursorMode As tkCursorMode Implements View.CursorMode

    Private Property MapCursor As tkCursor Implements View.MapCursor
        Get
            Return _mapCursor
        End Get
        Set(ByVal value As tkCursor)
            _mapCursor = value
            MapArea.Cursor = If(value = tkCursor.crsrCross, Cursors.Cross, Cursors.Default)
        End Set
    End Property

    Private ReadOnly Property Draw As Draw Implements View.Draw
        Get
            Return Me
        End Get
    End Property

    Private Sub PixelToProj(ByVal PixelX As Double, ByVal PixelY As Double, ByRef ProjX As Double, ByRef ProjY As Double) Implements View.PixelToProj
        ProjX = _extent(0) + PixelX * _extent(2) / MapArea.ClientSize.Width
        ProjY = _extent(1) + (MapArea.ClientSize.Height - PixelY) * _extent(3) / MapArea.ClientSize.Height
    End Sub

    Private Function ProjToPixel(ByVal x As Double, ByVal y As Double) As PointF
        Return New PointF(CSng((x - _extent(0)) * MapArea.ClientSize.Width / _extent(2)),
                          CSng(MapArea.ClientSize.Height - (y - _extent(1)) * MapArea.ClientSize.Height / _extent(3)))
    End Function

    Private Sub PaintMap(ByVal sender As Object, ByVal e As PaintEventArgs)
        For Each layer As Layer In _layers.Where(Function(l) l.LayerType = eLayerType.LineShapefile)
            Dim sf As Shapefile = layer.GetObject()
            For s As Integer = 0 To sf.NumShapes - 1
                Dim shp As Shape = sf.Shape(s)
                e.Graphics.DrawLines(Pens.Blue, Enumerable.Range(0, shp.numPoints).Select(Function(i) ProjToPixel(shp.Point(i).x, shp.Point(i).y)).ToArray())
            Next
        Next
        For Each line As DrawnLine In _drawings.Values.SelectMany(Function(d) d)
            Using pen As New Pen(line.Color, line.Width)
                e.Graphics.DrawLine(pen, ProjToPixel(line.X1, line.Y1), ProjToPixel(line.X2, line.Y2))
            End Using
        Next
    End Sub
#End Region

#Region "Draw"
    Private Function NewDrawing(ByVal Projection As tkDrawReferenceList) As Integer Implements Draw.NewDrawing
        _newestDrawing += 1
        _drawings(_newestDrawing) = New List(Of DrawnLine)
        Return _newestDrawing
    End Function

    Private Sub DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal PixelWidth As Integer, ByVal Color As Color) Implements Draw.DrawLine
        _drawings(_newestDrawing).Add(New DrawnLine With {.X1 = x1, .Y1 = y1, .X2 = x2, .Y2 = y2, .Width = PixelWidth, .Color = Color})
        MapArea.Invalidate()
    End Sub

    Private Sub ClearDrawing(ByVal DrawHandle As Integer) Implements Draw.ClearDrawing
        _drawings.Remove(DrawHandle)
        MapArea.Invalidate()
    End Sub

    Private Sub ClearDrawings() Implements Draw.ClearDrawings
        _drawings.Clear()
        MapArea.Invalidate()
    End Sub
#End Region

#Region "Layers"
    Private Function AddLayer(ByVal Filename As String, Optional ByVal LayerName As String = Nothing) As Layer Implements Layers.Add
        Dim layer As Layer
        If Path.GetExtension(Filename).ToLowerInvariant() = ".asc" Then
            Dim grid As New Grid
            If Not grid.Open(Filename) Then Throw New IOException("Can't read the grid " & Filename)
            Dim h As GridHeader = grid.Header
            _extent = {h.XllCenter - h.dX / 2, h.YllCenter - h.dY / 2, h.NumberCols * h.dX, h.NumberRows * h.dY}
            layer = New Layer(eLayerType.Grid, grid)
        Else
            Dim sf As New Shapefile
            If Not sf.Open(Filename) Then Throw New IOException("Can't read the shapefile " & Filename)
            layer = New Layer(eLayerType.LineShapefile, sf)
        End If
        layer.Name = If(LayerName, Path.GetFileNameWithoutExtension(Filename))
        _newestLayer += 1
        layer.Handle = _newestLayer
        ' Adding or removing a layer here never calls the plug-in's LayersAdded or LayerRemoved,
        ' unlike the MapWindow desktop, which tells its plug-ins of layer changes.
        _layers.Add(layer)
        MapArea.Invalidate()
        Return layer
    End Function

    Private Sub RemoveLayer(ByVal LayerHandle As Integer) Implements Layers.Remove
        _layers.RemoveAll(Function(l) l.Handle = LayerHandle)
        MapArea.Invalidate()
    End Sub

    Private Function GetLayerEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _layers.GetEnumerator()
    End Function
#End Region

End Class
