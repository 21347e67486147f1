Imports System.Windows.Forms
Imports MapWinGIS

Public Class SkiPathPlugin
    Implements MapWindow.Interfaces.IPlugin


    Private _mapWin As MapWindow.Interfaces.IMapWin
    Public Shared DemGrid As Grid = New MapWinGIS.Grid 'used in modes

    'variables for mouse clicks
    Private _boolDraw As Boolean = False
    Private _boolFirstPointClick As Boolean = False
    Private _curX As Double = -1
    Private _curY As Double = -1
    Private _lastStartX As Double = -1
    Private _lastStartY As Double = -1
    Private _listOfPoints As New List(Of MapWinGIS.Point) 'list of coordinates from clicks
    Private _drawingHandle As Integer = -1

    'globals needed in progress
    Private _table As New DataTable
    Private _lastSkiShapefile As Shapefile
    Private _menuDrawPath As Boolean = False 'true/false on whether a ski path can be drawn based on DEM being loaded
    Private _menuDrawGraph As Boolean = False
    Private _layerHandles As New List(Of Integer) 'layers this plug-in added, removed at Terminate

#Region "IPlugin Members"
    Public ReadOnly Property Author() As String Implements MapWindow.Interfaces.IPlugin.Author
        Get
            Return "Alex Brown, Sam Green"
        End Get
    End Property

    Public ReadOnly Property BuildDate() As String Implements MapWindow.Interfaces.IPlugin.BuildDate
        Get
            Return Date.Now()
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements MapWindow.Interfaces.IPlugin.Description
        Get
            Return "Find the best ski path"
        End Get
    End Property

    Public Sub Initialize(ByVal MapWin As MapWindow.Interfaces.IMapWin, ByVal ParentHandle As Integer) _
        Implements MapWindow.Interfaces.IPlugin.Initialize
        _mapWin = MapWin
        _mapWin.Menus.AddMenu("Ski Path Finder")
        _mapWin.Menus.AddMenu("Load DEM", "Ski Path Finder")
        _mapWin.Menus.AddMenu("Draw Ski Path", "Ski Path Finder")
        _mapWin.Menus.AddMenu("Draw Graph", "Ski Path Finder")
        _mapWin.Menus.AddMenu("Compare Ski Paths", "Ski Path Finder")

    End Sub

    Public Sub ItemClicked(ByVal ItemName As String, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.ItemClicked

        'only proceed if DEM is loaded
        If (ItemName = "Load DEM") Then
            LoadDEM()

        ElseIf (ItemName = "Draw Ski Path") Then

            ' _menuDrawPath is set only after a DEM loads. Neither flag is ever cleared.
            If _menuDrawPath = False Then
                MsgBox("Please load a DEM.", vbInformation, "Ski Path Finder")
                Exit Sub
            End If

            ' enabling DrawPath mode
            _listOfPoints.Clear()
            _boolDraw = True
            ' This turns off the map's own cursor tool so clicks are left to this plug-in.
            _mapWin.View.CursorMode = MapWinGIS.tkCursorMode.cmNone
            _mapWin.View.MapCursor = MapWinGIS.tkCursor.crsrCross

        ElseIf (ItemName = "Draw Graph") Then

            If _menuDrawPath = False Then
                MsgBox("Please load a DEM.", vbInformation, "Ski Path Finder")
                Exit Sub
            ElseIf _menuDrawGraph = False Then
                MsgBox("Please draw a ski path.", vbInformation, "Ski Path Finder")
                Exit Sub

            End If

            Dim graph As New SkiPathFinder.graph

            graph.DrawGraph(_mapWin)
            graph.Show()

        ElseIf (ItemName = "Compare Ski Paths") Then

            If _menuDrawPath = False Then
                MsgBox("Please load a DEM.", vbInformation, "Ski Path Finder")
                Exit Sub
            ElseIf _menuDrawGraph = False Then
                MsgBox("Please draw a ski path.", vbInformation, "Ski Path Finder")
                Exit Sub

            End If

            Dim analyzeForm As New Analyze
            analyzeForm.CompareSkiPaths(_mapWin)
            analyzeForm.Show()

        End If

    End Sub

    Public Sub LayerRemoved(ByVal Handle As Integer) _
        Implements MapWindow.Interfaces.IPlugin.LayerRemoved

    End Sub

    Public Sub LayersAdded(ByVal Layers() As MapWindow.Interfaces.Layer) _
        Implements MapWindow.Interfaces.IPlugin.LayersAdded
    End Sub

    Public Sub LayersCleared() _
        Implements MapWindow.Interfaces.IPlugin.LayersCleared
    End Sub

    Public Sub LayerSelected(ByVal Handle As Integer) _
        Implements MapWindow.Interfaces.IPlugin.LayerSelected

    End Sub

    Public Sub LegendDoubleClick(ByVal Handle As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.LegendDoubleClick

    End Sub

    Public Sub LegendMouseDown(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.LegendMouseDown

    End Sub

    Public Sub LegendMouseUp(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.LegendMouseUp

    End Sub

    Public Sub MapDragFinished(ByVal Bounds As System.Drawing.Rectangle, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.MapDragFinished

    End Sub

    Public Sub MapExtentsChanged() _
        Implements MapWindow.Interfaces.IPlugin.MapExtentsChanged
    End Sub

    Public Sub MapMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal screenX As Integer, ByVal screenY As Integer, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.MapMouseDown

        If _boolDraw = False Then 'check if user decides to start drawing
            Exit Sub
        End If

        ' Button 2 is the right button. Its point becomes the last vertex and the path is saved.
        ' Any other button adds a vertex.
        If Button = 2 Then    ' right-click to end drawing

            ' A right-click before any vertex is ignored and drawing mode stays on.
            If _boolFirstPointClick = False Then 'if user ends before clicking a first point
                Exit Sub
            End If

            'get the last point from user
            _mapWin.View.PixelToProj(screenX, screenY, _lastStartX, _lastStartY)
            Dim clickPoint As MapWinGIS.Point = New MapWinGIS.Point
            clickPoint.x = _lastStartX
            clickPoint.y = _lastStartY
            _listOfPoints.Add(clickPoint)

            _mapWin.View.MapCursor = tkCursor.crsrMapDefault

            'clears the drawings and uses imeediate heighlight to shp file. otherwise duplicate lines
            _mapWin.View.Draw.ClearDrawings()

            Dim pathName As String = GetNewPathName()
            CreatePathShapefile(pathName, _listOfPoints)

            ' Resetting the flags lets the next "Draw Ski Path" start fresh. _menuDrawGraph
            ' unlocks the Graph and Compare menus.
            _boolDraw = False
            _boolFirstPointClick = False
            _menuDrawGraph = True

        Else

            ' Each click opens a new drawing without clearing the one before, so the preview line
            ' last drawn toward this click stays on screen as the fixed segment, and only the
            ' newest preview is cleared on mouse move.
            _drawingHandle = _mapWin.View.Draw.NewDrawing(tkDrawReferenceList.dlSpatiallyReferencedList)

            'get the first point from user
            _mapWin.View.PixelToProj(screenX, screenY, _lastStartX, _lastStartY)
            Dim clickPoint As New MapWinGIS.Point
            clickPoint.x = _lastStartX
            clickPoint.y = _lastStartY
            _listOfPoints.Add(clickPoint)

            _boolFirstPointClick = True

        End If

    End Sub

    Public Sub MapMouseMove(ByVal ScreenX As Integer, ByVal ScreenY As Integer, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.MapMouseMove

        ' The preview line is drawn only once there is a first vertex.
        If (_boolDraw = True And _boolFirstPointClick = True) Then
            _mapWin.View.PixelToProj(ScreenX, ScreenY, _curX, _curY)
            _mapWin.View.Draw.ClearDrawing(_drawingHandle)
            _drawingHandle = _mapWin.View.Draw.NewDrawing(tkDrawReferenceList.dlSpatiallyReferencedList)
            _mapWin.View.Draw.DrawLine(_lastStartX, _lastStartY, _curX, _curY, 2, Color.Red)
        End If

    End Sub

    Public Sub MapMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal ScreenX As Integer, ByVal ScreenY As Integer, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.MapMouseUp


    End Sub

    Private Sub LoadDEM()
        'opens a file dialog, loads a DEM file to be included in path analysis
        Dim fd As New OpenFileDialog
        fd.Title = "Please select a DEM"
        fd.Filter = DemGrid.CdlgFilter

        Dim fileName As String

        If fd.ShowDialog = DialogResult.OK Then

            fileName = fd.FileName

            'open it
            Try
                Dim dem As MapWindow.Interfaces.Layer = _mapWin.Layers.Add(fileName, "DEM")
                _layerHandles.Add(dem.Handle)
                _mapWin.View.CursorMode = tkCursorMode.cmNone

                'save the layer's grid to global Grid object
                DemGrid = dem.GetGridObject

                'enable the draw ski path menu
                Me._menuDrawPath = True

            Catch ex As Exception
                MsgBox("There was an error loading the DEM.")
            End Try

        End If

    End Sub

    Private Function GetNewPathName() As String
        'creates a folder if it doesnt exist and finds the next available path name.
        Dim appDataFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        Dim pathFolderName As String = appDataFolder + "\SkiPathFinder"
        Dim pathFileName As String
        Dim pathNumber As Integer

        'check if SkiPathFinder folder exists in application data,if not create a new one
        If Not (System.IO.Directory.Exists(pathFolderName)) Then
            System.IO.Directory.CreateDirectory(pathFolderName)
        End If

        pathNumber = 1
        pathFileName = pathFolderName & "\path" & pathNumber & ".shp"


        'find next unused path name between path1 and path100
        For i As Integer = 1 To 100
            pathFileName = pathFolderName & "\path" & pathNumber & ".shp"

            If (System.IO.File.Exists(pathFileName)) Then
                pathNumber = pathNumber + 1
                Continue For
            Else
                Exit For
            End If
        Next


        Return pathFileName
    End Function

    Private Function CreatePathShapefile(ByVal pathName As String, ByVal listOfPoints As List(Of MapWinGIS.Point)) As MapWinGIS.Shapefile

        'create a new shapefile
        Dim skiShp As MapWinGIS.Shapefile = New MapWinGIS.Shapefile
        skiShp.CreateNew(pathName, ShpfileType.SHP_POLYLINE)
        skiShp.StartEditingShapes(True)

        'add fields now. name, normal, moderate, high, very high
        'create fields in path shapefile
        'code from MW help for adding fields

        Dim pathNameField As MapWinGIS.Field = New MapWinGIS.Field
        pathNameField.Name = "name"
        pathNameField.Type = FieldType.STRING_FIELD
        ' Inserting at NumFields appends, so the field order is name, normal, moderate, high, very
        ' high. UpdateRiskValues writes by these positions.
        skiShp.EditInsertField(pathNameField, skiShp.NumFields)

        Dim normalField As MapWinGIS.Field = New MapWinGIS.Field
        normalField.Name = "normal"
        normalField.Type = FieldType.DOUBLE_FIELD
        skiShp.EditInsertField(normalField, skiShp.NumFields)

        Dim moderateField As MapWinGIS.Field = New MapWinGIS.Field
        moderateField.Name = "moderate"
        moderateField.Type = FieldType.DOUBLE_FIELD
        skiShp.EditInsertField(moderateField, skiShp.NumFields)

        Dim highField As MapWinGIS.Field = New MapWinGIS.Field
        highField.Name = "high"
        highField.Type = FieldType.DOUBLE_FIELD
        skiShp.EditInsertField(highField, skiShp.NumFields)

        Dim veryHighField As MapWinGIS.Field = New MapWinGIS.Field
        veryHighField.Name = "very high"
        veryHighField.Type = FieldType.DOUBLE_FIELD
        skiShp.EditInsertField(veryHighField, skiShp.NumFields)


        'create the shape with points
        Dim skiShape As MapWinGIS.Shape = New MapWinGIS.Shape
        skiShape.ShapeType = ShpfileType.SHP_POLYLINE

        For Each point1 As MapWinGIS.Point In listOfPoints
            skiShape.InsertPoint(point1, skiShape.numPoints)
        Next

        'add the shape to shapefile
        skiShp.EditInsertShape(skiShape, skiShp.NumShapes)

        'add name of path as a value - get shp name from pathname string
        Dim skiShpName As String = System.IO.Path.GetFileNameWithoutExtension(pathName)
        skiShp.EditCellValue(0, 0, skiShpName)

        ' The points are map coordinates that ProjToCell turns into DEM cells, so the path takes
        ' the DEM's projection.
        skiShp.Projection = DemGrid.Header.Projection

        'analyze the slope/elevation and put the information into datatable
        Dim dt As DataTable = CalculateElevationProfile(skiShp, DemGrid)

        'analyze the slopes and put in array
        Dim riskPercentageArray As Double() = AnalyzeRisk(dt)

        'update the risk assessment values for path
        UpdateRiskValues(riskPercentageArray, skiShp)

        skiShp.StopEditingShapes()
        skiShp.Save()
        skiShp.Close()

        'save last shp to global shp layer
        _lastSkiShapefile = skiShp

        ' The layer is added from the saved file on disk.
        Dim pathLayer As MapWindow.Interfaces.Layer = _mapWin.Layers.Add(pathName)
        pathLayer.Name = skiShpName
        _layerHandles.Add(pathLayer.Handle)

        Return skiShp

    End Function

    Private Sub UpdateRiskValues(ByVal riskArray As Double(), ByVal shpFile As Shapefile)
        shpFile.StartEditingTable()
        ' Field 0 holds the name and fields 1 to 4 follow the insert order in CreatePathShapefile.
        ' Shape 0 is the only shape in the file.
        shpFile.EditCellValue(1, 0, riskArray(0))
        shpFile.EditCellValue(2, 0, riskArray(1))
        shpFile.EditCellValue(3, 0, riskArray(2))
        shpFile.EditCellValue(4, 0, riskArray(3))
        shpFile.StopEditingTable()


    End Sub

    ''' <summary>
    ''' Builds one table for the whole route, with distance along the route, elevation and slope.
    ''' Only the first shape is read.
    ''' </summary>
    Public Shared Function CalculateElevationProfile(ByVal shpFile As Shapefile, ByVal elevationGrid As Grid) As DataTable

        'create the table schema
        Dim table As New DataTable
        ' The columns are created without a type, so DataTable stores the values as strings and
        ' readers convert them back to Double. The order distance, elevation, slope is relied on
        ' by position here and in AnalyzeRisk.
        table.Columns.Add(New DataColumn("distance"))
        table.Columns.Add(New DataColumn("elevation"))
        table.Columns.Add(New DataColumn("slope"))

        'get first shape in the skipath shapefile
        Dim pathShape As Shape = shpFile.Shape(0)

        'split the shape into pieces
        For i As Integer = 0 To pathShape.numPoints - 1 'get 2 coordinates

            ' Each point except the last opens a segment to the next point. A route of n points
            ' gives n - 1 segments, and a single point adds no rows.
            If Not i = pathShape.numPoints - 1 Then

                Dim startPoint As MapWinGIS.Point = pathShape.Point(i)
                Dim endPoint As MapWinGIS.Point = pathShape.Point(i + 1)

                ' Segments are appended in drawing order, because ExtractElevation continues
                ' distances from the table's last row.
                Call ExtractElevation(startPoint.x, startPoint.y, endPoint.x, endPoint.y, elevationGrid, table)

            End If

        Next

        Return table

    End Function

    Private Shared Sub ExtractElevation(ByVal startX As Double, ByVal startY As Double, ByVal endX As Double, ByVal endY As Double, ByVal elevationGrid As Grid, ByRef table As DataTable)
        'finds the slope of two sequential points, finds the elevation

        Dim dxReal As Double = elevationGrid.Header.dX 'lenght between grid cells
        Dim dyReal As Double = elevationGrid.Header.dY

        Dim dxGrid As Double, dyGrid As Double, dCell As Double, i As Double, j As Double
        Dim distanceSummed As Double = 0

        ' Step 1 - Convert projection coordinates to grid coordinates
        Dim iStartCell As Double, jStartCell As Double
        elevationGrid.ProjToCell(startX, startY, iStartCell, jStartCell)

        Dim iEndCell As Double, jEndCell As Double
        elevationGrid.ProjToCell(endX, endY, iEndCell, jEndCell)

        ' Step 2 - Analyze linear segment
        ' 2.a - Divide the profile distance in DN1 segments.
        Dim DN As Integer = 100 'no of points to look at
        Dim distanceArray(DN - 1) As Double 'store new distances
        Dim elevationArray(DN - 1) As Double
        Dim slopeArray(DN - 1) As Double 'store slope values for each point

        ' 2.b - Calculate the dxReal/dyReal change component between each consecutive point.
        dxGrid = (iEndCell - iStartCell) / (DN - 1)
        dyGrid = (jEndCell - jStartCell) / (DN - 1)

        ' 2.c - Use Pythagoras' Theorem to calculate the actual distance between the points
        dCell = Math.Sqrt(Math.Pow(dxGrid * dxReal, 2) + Math.Pow(dyGrid * dyReal, 2)) 'calculates DISTANCE between 2 points in map units

        'add the distance and elevation to array
        For m As Integer = 0 To DN - 1 'all elements in DEM array

            ' The first sample sits on the start cell at distance 0. Each later sample moves one
            ' step and adds dCell.
            If m = 0 Then
                i = iStartCell
                j = jStartCell
            Else
                i = i + dxGrid
                j = j + dyGrid
                distanceSummed = distanceSummed + dCell
            End If

            distanceArray(m) = distanceSummed
            elevationArray(m) = elevationGrid.Value(i, j)

        Next

        'calculate the slopes for each point segment. point 0 to point 1, 1 to 2, etc... last point is similar to second last point
        For k As Integer = 0 To distanceArray.Length - 1
            'do slope and add to SlopeArray for each point segment

            If k = distanceArray.Length - 1 Then 'last point... make the last point similar to second last point
                ' Exiting here keeps k + 1 inside the array. The last sample copies the slope
                ' before it, which needs at least two samples.
                slopeArray(k) = slopeArray(k - 1) 'k - 1 means SECOND LAST
                Exit For
            End If

            ' The absolute difference makes uphill and downhill stretches count the same.
            Dim heightDiff As Double = Math.Abs(elevationArray(k) - elevationArray(k + 1))
            ' The angle of the rise over the run dCell. If both clicks fall in the same cell, dCell
            ' and the rise are 0, and Atan2 gives a level 0.
            Dim slopeRadians As Double = Math.Atan2(heightDiff, dCell)

            ' The risk bands in AnalyzeRisk are in degrees.
            slopeArray(k) = slopeRadians * 180 / Math.PI

        Next

        'add data to table 
        If table.Rows.Count = 0 Then
            'if table is empty and this is the first profile to be added
            For l As Integer = 0 To elevationArray.Length - 1
                Dim newRow As DataRow = table.NewRow

                newRow(0) = distanceArray(l)
                newRow(1) = elevationArray(l)
                newRow(2) = slopeArray(l)

                table.Rows.Add(newRow)
            Next
        Else 'table is not empty and there already one profile in the table

            ' Distances restart at 0 in each segment, so they are offset by the previous segment's
            ' last distance to stay cumulative along the route.
            Dim lastEntryDistance As Double = (table.Rows.Item(table.Rows.Count - 1).Item(0))

            ' Sample 0 is skipped because it stands in for the previous segment's last row. The
            ' first segment adds 100 rows and each later one 99, so a three-point route gives 199
            ' rows.
            For n As Integer = 1 To elevationArray.Length - 1 'first element is already in the table as the last entry of the previous profile
                Dim newRow As DataRow = table.NewRow

                newRow(0) = distanceArray(n) + lastEntryDistance ' when previous run... add it to dist from graph
                newRow(1) = elevationArray(n)
                newRow(2) = slopeArray(n)

                table.Rows.Add(newRow)
            Next

        End If


    End Sub

    Private Function AnalyzeRisk(ByVal table As DataTable) As Double()
        'takes the datatable from CalculateElevationProfile and checks each slope's value and puts into appropriate pile. Returns array of
        'percentages. 

        'values for grouping
        'less than 5 - low normal
        '5-10 moderate
        '10-20 high
        '20-> very high

        Dim riskPercentageArray(4) As Double
        Dim lowNormal As Integer = 0
        Dim moderate As Integer = 0
        Dim high As Integer = 0
        Dim veryHigh As Integer = 0

        ' Shares are by row count. Each segment has a fixed number of samples, so a short segment
        ' weighs as much as a long one.
        Dim totalNoOfElements As Integer = table.Rows.Count

        For Each row As DataRow In table.Rows
            Dim slopeElement As Double = row.Item(2)

            ' The bands are tested from low to high, so each slope lands in exactly one: under 5,
            ' 5 to under 10, 10 to under 20, and 20 and over.
            If slopeElement < 5 Then
                lowNormal = lowNormal + 1
            ElseIf slopeElement < 10 Then
                moderate = moderate + 1
            ElseIf slopeElement < 20 Then
                high = high + 1
            Else
                veryHigh = veryHigh + 1
            End If

        Next

        'calculate end percentages
        riskPercentageArray(0) = (lowNormal / totalNoOfElements) * 100
        riskPercentageArray(1) = (moderate / totalNoOfElements) * 100
        riskPercentageArray(2) = (high / totalNoOfElements) * 100
        riskPercentageArray(3) = (veryHigh / totalNoOfElements) * 100

        Return riskPercentageArray

    End Function

    Public Sub Message(ByVal msg As String, ByRef Handled As Boolean) _
        Implements MapWindow.Interfaces.IPlugin.Message
    End Sub

    Public ReadOnly Property Name() As String Implements MapWindow.Interfaces.IPlugin.Name
        Get
            Return "SkiPathFinder"
        End Get
    End Property

    Public Sub ProjectLoading(ByVal ProjectFile As String, ByVal SettingsString As String) _
        Implements MapWindow.Interfaces.IPlugin.ProjectLoading
    End Sub


    Public Sub ProjectSaving(ByVal ProjectFile As String, ByRef SettingsString As String) _
        Implements MapWindow.Interfaces.IPlugin.ProjectSaving
    End Sub

    Public ReadOnly Property SerialNumber() As String Implements MapWindow.Interfaces.IPlugin.SerialNumber
        Get
            Return "SkiPathFinder1"
        End Get
    End Property

    Public Sub ShapesSelected(ByVal Handle As Integer, ByVal SelectInfo As MapWindow.Interfaces.SelectInfo) _
        Implements MapWindow.Interfaces.IPlugin.ShapesSelected
    End Sub

    Public Sub Terminate() _
        Implements MapWindow.Interfaces.IPlugin.Terminate
        _mapWin.Menus.Remove("Ski Path Finder")
        ' Only the DEM and path layers that this plug-in added are removed; the user's own stay.
        For Each layerHandle As Integer In _layerHandles
            _mapWin.Layers.Remove(layerHandle)
        Next
    End Sub

    Public ReadOnly Property Version() As String Implements MapWindow.Interfaces.IPlugin.Version
        Get
            Return "1.0"
        End Get
    End Property

#End Region
End Class
