' Stand-in for MapWinGIS, the MapWindow host's GIS component (a Windows ActiveX library that does not
' run here), with only the members that SkiPathFinder and the host stand-in call. Grid reads a DEM in
' the ESRI ASCII grid format; Shapefile writes and reads real .shp, .shx and .dbf files through
' NetTopologySuite.IO.Esri.Shapefile.
Imports System.Globalization
Imports System.IO
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace MapWinGIS

    Public Enum tkCursorMode
        cmNone
    End Enum

    Public Enum tkCursor
        crsrMapDefault
        crsrCross
    End Enum

    Public Enum tkDrawReferenceList
        dlSpatiallyReferencedList
    End Enum

    Public Enum ShpfileType
        SHP_POLYLINE = 3
    End Enum

    Public Enum FieldType
        STRING_FIELD
        DOUBLE_FIELD
    End Enum

    Public Class Point
        Public Property x As Double
        Public Property y As Double
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Type As FieldType
    End Class

    Public Class Shape
        Private ReadOnly _points As New List(Of Point)

        Public Property ShapeType As ShpfileType

        Public ReadOnly Property numPoints As Integer
            Get
                Return _points.Count
            End Get
        End Property

        Public ReadOnly Property Point(ByVal PointIndex As Integer) As Point
            Get
                Return _points(PointIndex)
            End Get
        End Property

        Public Function InsertPoint(ByVal NewPoint As Point, ByVal PointIndex As Integer) As Boolean
            _points.Insert(PointIndex, NewPoint)
            Return True
        End Function
    End Class

    ''' <summary>A polyline shapefile with its attribute table: one row of cells for each shape.</summary>
    Public Class Shapefile
        Private _fileName As String
        Private ReadOnly _fields As New List(Of Field)
        Private ReadOnly _shapes As New List(Of Shape)
        Private ReadOnly _cells As New List(Of List(Of Object))

        Public Property Projection As String = ""

        Public ReadOnly Property NumFields As Integer
            Get
                Return _fields.Count
            End Get
        End Property

        Public ReadOnly Property NumShapes As Integer
            Get
                Return _shapes.Count
            End Get
        End Property

        Public ReadOnly Property Shape(ByVal ShapeIndex As Integer) As Shape
            Get
                Return _shapes(ShapeIndex)
            End Get
        End Property

        Public ReadOnly Property CellValue(ByVal FieldIndex As Integer, ByVal ShapeIndex As Integer) As Object
            Get
                Return _cells(ShapeIndex)(FieldIndex)
            End Get
        End Property

        Public Function CreateNew(ByVal ShapefileName As String, ByVal ShapefileType As ShpfileType) As Boolean
            _fileName = ShapefileName
            Return True
        End Function

        Public Function EditInsertField(ByVal NewField As Field, ByVal FieldIndex As Integer) As Boolean
            _fields.Insert(FieldIndex, NewField)
            For Each row As List(Of Object) In _cells
                row.Insert(FieldIndex, Nothing)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Shapes and cells go in whether or not editing was started, unlike MapWinGIS, whose edit
        ''' calls return False outside editing mode.
        ''' </summary>
        Public Function EditInsertShape(ByVal NewShape As Shape, ByVal ShapeIndex As Integer) As Boolean
            _shapes.Insert(ShapeIndex, NewShape)
            _cells.Insert(ShapeIndex, New List(Of Object)(New Object(_fields.Count - 1) {}))
            Return True
        End Function

        Public Function EditCellValue(ByVal FieldIndex As Integer, ByVal ShapeIndex As Integer, ByVal NewVal As Object) As Boolean
            _cells(ShapeIndex)(FieldIndex) = NewVal
            Return True
        End Function

        ' Edits are kept in memory until Save, so the editing modes and Close have nothing to do.
        Public Function StartEditingShapes(Optional ByVal StartEditTable As Boolean = True) As Boolean
            Return True
        End Function

        Public Function StopEditingShapes() As Boolean
            Return True
        End Function

        Public Function StartEditingTable() As Boolean
            Return True
        End Function

        Public Function StopEditingTable() As Boolean
            Return True
        End Function

        Public Function Close() As Boolean
            Return True
        End Function

        ''' <summary>Writes the .shp, .shx and .dbf files, and a .prj where there is a projection.</summary>
        Public Function Save() As Boolean
            Dim options As New ShapefileWriterOptions(ShapeType.PolyLine)
            For Each field As Field In _fields
                If field.Type = FieldType.STRING_FIELD Then
                    options.AddCharacterField(field.Name, 254)
                Else
                    options.AddNumericDoubleField(field.Name)
                End If
            Next
            If Projection <> "" Then options.Projection = Projection

            Using writer = NetTopologySuite.IO.Esri.Shapefile.OpenWrite(_fileName, options)
                For s As Integer = 0 To _shapes.Count - 1
                    Dim shp As Shape = _shapes(s)
                    Dim coordinates = Enumerable.Range(0, shp.numPoints).Select(Function(i) New Coordinate(shp.Point(i).x, shp.Point(i).y))
                    writer.Geometry = New MultiLineString({New LineString(coordinates.ToArray())})
                    For f As Integer = 0 To _fields.Count - 1
                        writer.Fields(f).Value = _cells(s)(f)
                    Next
                    writer.Write()
                Next
            End Using
            Return True
        End Function

        ''' <summary>Reads a polyline shapefile; False where the file can't be read as one.</summary>
        Public Function Open(ByVal ShapefileName As String) As Boolean
            Try
                Using reader = NetTopologySuite.IO.Esri.Shapefile.OpenRead(ShapefileName)
                    Projection = If(reader.Projection, "")
                    For Each dbfField In reader.Fields
                        Dim isText As Boolean = dbfField.FieldType = Dbf.DbfType.Character
                        _fields.Add(New Field With {.Name = dbfField.Name, .Type = If(isText, FieldType.STRING_FIELD, FieldType.DOUBLE_FIELD)})
                    Next
                    While reader.Read()
                        Dim newShape As New Shape With {.ShapeType = ShpfileType.SHP_POLYLINE}
                        For Each c As Coordinate In reader.Geometry.Coordinates
                            newShape.InsertPoint(New Point With {.x = c.X, .y = c.Y}, newShape.numPoints)
                        Next
                        _shapes.Add(newShape)
                        _cells.Add(reader.Fields.Select(Function(f) f.Value).ToList())
                    End While
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class GridHeader
        Public Property NumberCols As Integer
        Public Property NumberRows As Integer
        Public Property XllCenter As Double
        Public Property YllCenter As Double
        Public Property dX As Double
        Public Property dY As Double
        Public Property Projection As String = ""
    End Class

    ''' <summary>A DEM read from an ESRI ASCII grid (.asc), with its rows from north to south.</summary>
    Public Class Grid
        Private _values As Double(,)
        Private _nodataValue As Double = -9999

        Public ReadOnly Property Header As New GridHeader

        ''' <summary>
        ''' A fixed filter for ASCII grids only, unlike MapWinGIS, whose filter offers every grid
        ''' format it can open.
        ''' </summary>
        Public ReadOnly Property CdlgFilter As String
            Get
                Return "ESRI ASCII Grid (*.asc)|*.asc"
            End Get
        End Property

        ''' <summary>The cell's value, or the NODATA value for a cell outside the grid.</summary>
        Public ReadOnly Property Value(ByVal Column As Integer, ByVal Row As Integer) As Double
            Get
                If Column < 0 OrElse Row < 0 OrElse Column >= Header.NumberCols OrElse Row >= Header.NumberRows Then
                    Return _nodataValue
                End If
                Return _values(Row, Column)
            End Get
        End Property

        Public Sub ProjToCell(ByVal x As Double, ByVal y As Double, ByRef Column As Integer, ByRef Row As Integer)
            Column = CInt(Math.Floor((x - (Header.XllCenter - Header.dX / 2)) / Header.dX))
            Row = CInt(Math.Floor((Header.YllCenter - Header.dY / 2 + Header.NumberRows * Header.dY - y) / Header.dY))
        End Sub

        ''' <summary>Reads the header and the cells; False where the file is not an ESRI ASCII grid.</summary>
        Public Function Open(ByVal Filename As String) As Boolean
            Try
                ' Only the ESRI ASCII grid text format is read, unlike MapWinGIS, which opens
                ' several raster formats.
                Dim tokens As String() = File.ReadAllText(Filename).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim keys As New Dictionary(Of String, Double)
                Dim p As Integer = 0
                While Char.IsLetter(tokens(p)(0))
                    keys(tokens(p).ToLowerInvariant()) = Double.Parse(tokens(p + 1), CultureInfo.InvariantCulture)
                    p += 2
                End While

                Header.NumberCols = CInt(keys("ncols"))
                Header.NumberRows = CInt(keys("nrows"))
                Header.dX = keys("cellsize")
                Header.dY = keys("cellsize")
                Header.XllCenter = If(keys.ContainsKey("xllcenter"), keys("xllcenter"), keys("xllcorner") + Header.dX / 2)
                Header.YllCenter = If(keys.ContainsKey("yllcenter"), keys("yllcenter"), keys("yllcorner") + Header.dY / 2)
                If keys.ContainsKey("nodata_value") Then _nodataValue = keys("nodata_value")
                If tokens.Length - p <> Header.NumberCols * Header.NumberRows Then Return False

                ReDim _values(Header.NumberRows - 1, Header.NumberCols - 1)
                For i As Integer = 0 To Header.NumberCols * Header.NumberRows - 1
                    _values(i \ Header.NumberCols, i Mod Header.NumberCols) = Double.Parse(tokens(p + i), CultureInfo.InvariantCulture)
                Next

                Dim prjFile As String = Path.ChangeExtension(Filename, ".prj")
                Header.Projection = If(File.Exists(prjFile), File.ReadAllText(prjFile), "")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
