' Stand-in for MapWindow.Interfaces, the plug-in API of the MapWindow GIS desktop, which is not to be
' had here: only the members that SkiPathFinder implements or calls. The host stand-in in stubs/Host
' implements IMapWin.
Imports MapWinGIS

Namespace MapWindow.Interfaces

    Public Enum eLayerType
        Grid
        LineShapefile
    End Enum

    Public Enum ClickLocation
        None
    End Enum

    Public Class SelectInfo
    End Class

    Public Interface IPlugin
        ReadOnly Property Author As String
        ReadOnly Property BuildDate As String
        ReadOnly Property Description As String
        ReadOnly Property Name As String
        ReadOnly Property SerialNumber As String
        ReadOnly Property Version As String
        Sub Initialize(ByVal MapWin As IMapWin, ByVal ParentHandle As Integer)
        Sub Terminate()
        Sub ItemClicked(ByVal ItemName As String, ByRef Handled As Boolean)
        Sub LayerRemoved(ByVal Handle As Integer)
        Sub LayersAdded(ByVal Layers() As Layer)
        Sub LayersCleared()
        Sub LayerSelected(ByVal Handle As Integer)
        Sub LegendDoubleClick(ByVal Handle As Integer, ByVal Location As ClickLocation, ByRef Handled As Boolean)
        Sub LegendMouseDown(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As ClickLocation, ByRef Handled As Boolean)
        Sub LegendMouseUp(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As ClickLocation, ByRef Handled As Boolean)
        Sub MapDragFinished(ByVal Bounds As Rectangle, ByRef Handled As Boolean)
        Sub MapExtentsChanged()
        Sub MapMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal x As Integer, ByVal y As Integer, ByRef Handled As Boolean)
        Sub MapMouseMove(ByVal ScreenX As Integer, ByVal ScreenY As Integer, ByRef Handled As Boolean)
        Sub MapMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal x As Integer, ByVal y As Integer, ByRef Handled As Boolean)
        Sub Message(ByVal msg As String, ByRef Handled As Boolean)
        Sub ProjectLoading(ByVal ProjectFile As String, ByVal SettingsString As String)
        Sub ProjectSaving(ByVal ProjectFile As String, ByRef SettingsString As String)
        Sub ShapesSelected(ByVal Handle As Integer, ByVal SelectInfo As SelectInfo)
    End Interface

    Public Interface IMapWin
        ReadOnly Property Menus As Menus
        ReadOnly Property View As View
        ReadOnly Property Layers As Layers
    End Interface

    Public Interface Menus
        ''' <summary>Adds a menu item with this name as its text, under ParentMenu where one is named.</summary>
        Sub AddMenu(ByVal Name As String, Optional ByVal ParentMenu As String = Nothing)
        Sub Remove(ByVal Name As String)
    End Interface

    Public Interface View
        Property CursorMode As tkCursorMode
        Property MapCursor As tkCursor
        ReadOnly Property Draw As Draw
        Sub PixelToProj(ByVal PixelX As Double, ByVal PixelY As Double, ByRef ProjX As Double, ByRef ProjY As Double)
    End Interface

    Public Interface Draw
        ''' <summary>Starts a drawing that the following lines go into, and returns its handle.</summary>
        Function NewDrawing(ByVal Projection As tkDrawReferenceList) As Integer
        Sub DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal PixelWidth As Integer, ByVal Color As Color)
        Sub ClearDrawing(ByVal DrawHandle As Integer)
        Sub ClearDrawings()
    End Interface

    Public Interface Layers
        Inherits IEnumerable
        ''' <summary>Opens a .asc as a grid layer or a .shp as a line-shapefile layer; throws for a file it can't read.</summary>
        Function Add(ByVal Filename As String, Optional ByVal LayerName As String = Nothing) As Layer
        Sub Remove(ByVal LayerHandle As Integer)
    End Interface

    Public Class Layer
        Private ReadOnly _object As Object

        Public Sub New(ByVal layerType As eLayerType, ByVal layerObject As Object)
            Me.LayerType = layerType
            _object = layerObject
        End Sub

        Public Property Name As String
        Public Property Handle As Integer
        Public ReadOnly Property LayerType As eLayerType

        Public Function GetObject() As Object
            Return _object
        End Function

        Public Function GetGridObject() As Grid
            Return TryCast(_object, Grid)
        End Function
    End Class

End Namespace
