Imports System.Globalization
Imports MapWindow.Interfaces

' The tests share one windowing thread's forms and SkiPathPlugin.DemGrid, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives SkiPathFinder through the host stand-in the way a user does: its menus, dialogs and map.</summary>
Module HostDriver

    ''' <summary>Starts the host with the plug-in, writing paths into a new application-data folder.</summary>
    Function StartHost() As MapWindowHost
        Dim appData As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Dim host As New MapWindowHost
        host.Show()
        Return host
    End Function

    Function PathFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SkiPathFinder")
    End Function

    Function MenuItem(ByVal host As MapWindowHost, ByVal name As String) As ToolStripMenuItem
        Return CType(host.MenuBar.Items("Ski Path Finder"), ToolStripMenuItem).DropDownItems(name)
    End Function

    ''' <summary>Clicks the menu item, answering each window that then opens over the host in turn;
    ''' a window that no answer is left for is closed.</summary>
    Sub ClickAndAnswer(ByVal host As MapWindowHost, ByVal item As String, ByVal ParamArray answers As Action(Of Form)())
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso answered.Add(f))
                                   If dialog Is Nothing Then Return
                                   If pending.Count = 0 Then dialog.Close() Else pending.Dequeue()(dialog)
                               End Sub
        timer.Start()
        MenuItem(host, item).PerformClick()
        timer.Dispose()
    End Sub

    ''' <summary>An answer to the file dialog: notes the filter that it offers, and opens the file.</summary>
    Function ChooseFile(ByVal fileName As String, ByVal offered As List(Of String)) As Action(Of Form)
        Return Sub(dialog)
                   Dim boxes = dialog.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                   offered.Add(boxes(0).Text)
                   boxes(1).Text = fileName
                   dialog.AcceptButton.PerformClick()
               End Sub
    End Function

    ''' <summary>An answer to a message box: notes its text, and presses OK.</summary>
    Function CloseMessage(ByVal shown As List(Of String)) As Action(Of Form)
        Return Sub(box)
                   shown.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                   box.AcceptButton.PerformClick()
               End Sub
    End Function

    ''' <summary>Clicks the menu item and returns the text of the message box that it shows.</summary>
    Function ClickForMessage(ByVal host As MapWindowHost, ByVal item As String) As String
        Dim shown As New List(Of String)
        ClickAndAnswer(host, item, CloseMessage(shown))
        Return shown.Single()
    End Function

    ''' <summary>Load DEM, choosing the file in the file dialog; returns the filter that the dialog offered.</summary>
    Function LoadDem(ByVal host As MapWindowHost, ByVal demFile As String) As String
        Dim offered As New List(Of String)
        ClickAndAnswer(host, "Load DEM", ChooseFile(demFile, offered))
        Return offered.Single()
    End Function

    ''' <summary>Writes an ESRI ASCII grid of square cells, 1 m unless given, with its lower left corner at (1000, 2000).</summary>
    Function WriteDem(ByVal rows As Double()(), Optional ByVal cellSize As Double = 1) As String
        Dim demFile As String = Path.GetTempFileName() & ".asc"
        Dim lines As New List(Of String) From {
            "ncols " & rows(0).Length, "nrows " & rows.Length, "xllcorner 1000", "yllcorner 2000", "cellsize " & cellSize, "NODATA_value -9999"}
        lines.AddRange(rows.Select(Function(r) String.Join(" ", r.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))))
        File.WriteAllLines(demFile, lines)
        File.WriteAllText(Path.ChangeExtension(demFile, ".prj"), "PROJCS[""test""]")
        Return demFile
    End Function

    ''' <summary>A DEM of one row of 100 cells of 10 m whose slope is 1, 5.1, 10.1 and 20.1 degrees over four stretches.</summary>
    Function BandedDem() As String
        Dim heights(99) As Double
        For c As Integer = 1 To 99
            heights(c) = heights(c - 1) + 10 * Math.Tan({1, 5.1, 10.1, 20.1}((c - 1) \ 25) * Math.PI / 180)
        Next
        Return WriteDem({heights}, 10)
    End Function

    ''' <summary>Presses a mouse button on the map at the centre of a cell of the loaded DEM.</summary>
    Sub ClickCell(ByVal host As MapWindowHost, ByVal button As Integer, ByVal column As Integer, ByVal row As Integer)
        Dim grid As MapWinGIS.Grid = SkiPathFinder.SkiPathPlugin.DemGrid
        Dim x As Integer = CInt((column + 0.5) * host.MapArea.ClientSize.Width / grid.Header.NumberCols)
        Dim y As Integer = CInt((row + 0.5) * host.MapArea.ClientSize.Height / grid.Header.NumberRows)
        host.Plugin.MapMouseMove(x, y, False)
        host.Plugin.MapMouseDown(button, 0, x, y, False)
    End Sub

    ''' <summary>Draw Ski Path through the given cells of row 0, the last one right-clicked.</summary>
    Sub DrawPath(ByVal host As MapWindowHost, ByVal ParamArray columns As Integer())
        MenuItem(host, "Draw Ski Path").PerformClick()
        For i As Integer = 0 To columns.Length - 1
            ClickCell(host, If(i = columns.Length - 1, 2, 1), columns(i), 0)
        Next
    End Sub

    Function Layers(ByVal host As MapWindowHost) As List(Of Layer)
        Return CType(host, IMapWin).Layers.Cast(Of Layer).ToList()
    End Function

End Module
