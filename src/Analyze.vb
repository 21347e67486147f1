' Builds a risk comparison across every line shapefile in the map. For each line layer, the first
' shape supplies five values from fields 0 to 4: a path name and four risk values. WeightedAverage
' turns the four risk values into one score, which is sorted into an overall risk label. One row
' is added per line layer, in layer order, and the finished table is bound to the grid.
Imports MapWindow.Interfaces
Imports MapWinGIS
Imports System.Windows.Forms
Imports System.Data

Public Class Analyze
    Public Sub CompareSkiPaths(ByVal mapWin As IMapWin)


        ' Columns are added without a type, so each cell holds its value as a string until the
        ' call to WeightedAverage converts it to Double.
        Dim comparisonTable As New DataTable
        comparisonTable.Columns.Add(New DataColumn("path"))
        comparisonTable.Columns.Add(New DataColumn("Normal Risk"))
        comparisonTable.Columns.Add(New DataColumn("Moderate Risk"))
        comparisonTable.Columns.Add(New DataColumn("High Risk"))
        comparisonTable.Columns.Add(New DataColumn("Very High Risk"))
        comparisonTable.Columns.Add(New DataColumn("Overall Risk"))



        For Each pathLayer As MapWindow.Interfaces.Layer In mapWin.Layers
            If pathLayer.LayerType = eLayerType.LineShapefile Then
                Dim pathSf As MapWinGIS.Shapefile = pathLayer.GetObject
                Dim newrow As DataRow = comparisonTable.NewRow
                newrow(0) = pathSf.CellValue(0, 0)
                newrow(1) = pathSf.CellValue(1, 0)
                newrow(2) = pathSf.CellValue(2, 0)
                newrow(3) = pathSf.CellValue(3, 0)
                newrow(4) = pathSf.CellValue(4, 0)
                ' The Double score is rounded to Integer. With weights summing to 18, values 0, 0,
                ' 0, 30 give 240 / 18 = 13.33, which is stored as 13 and labelled Moderate.
                Dim result As Integer = WeightedAverage(newrow(1), newrow(2), newrow(3), newrow(4))
                If result < 10 Then
                    newrow(5) = "Normal"
                ElseIf result < 15 Then
                    newrow(5) = "Moderate"
                ElseIf result < 20 Then
                    newrow(5) = "High"
                Else
                    newrow(5) = "Very High"
                End If

                comparisonTable.Rows.Add(newrow)

            End If

        Next


        DataGridView1.DataSource = comparisonTable

    End Sub


    Private Function WeightedAverage(ByVal normal As Double, ByVal moderate As Double, ByVal high As Double, ByVal veryHigh As Double) As Double
        'Find the average weight of each path
        Dim normalWeight As Double = 1
        Dim moderateWeight As Double = 3
        Dim highWeight As Double = 6
        Dim veryHighWeight As Double = 8
        ' Dividing by the weight sum 18 keeps the score on the scale of the inputs, so four equal
        ' values of 20 give 20 back.
        Dim result As Double = (normal * normalWeight + moderate * moderateWeight + high * highWeight + veryHigh * veryHighWeight) / (normalWeight + moderateWeight + highWeight + veryHighWeight)
        Return result

    End Function

End Class
