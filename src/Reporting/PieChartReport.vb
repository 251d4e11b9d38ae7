Namespace Reporting
''' <summary>
''' Clustered heat map (procedure 282, menu items ClustHeapMap, ClustHeapMap_2 and ClustHeapMap_3;
''' layout DialogLayouts 282): the rows of the variables in cell 1 (labelled by the variable in
''' cell 7) and the variables themselves are each clustered as the hierarchical clustering does
''' (DendrogramBuilder.Agglomerate), the rows by the linkage of list 30 over the distance of list
''' 24, the variables by list 10 over list 14 (the lists' positions in DendrogramBuilder's names;
''' their defaults are group average and Euclidean). The report gives the linkage tables of the
''' rows (cell 19) and of the variables (cell 20), the data in the clustered order (cell 40) and,
''' with cell 41, the heat map of that table (a colour scale from blue at the smallest value to red
''' at the largest) and the two dendrograms. Variables are named as list 18 says (0 names, 1
''' labels, 2 both).
''' </summary>
Friend NotInheritable Class PieChartReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() HeatMap(settings, owner))
    End Sub

    Private Sub HeatMap(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing, data(,) As Double = Nothing, labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadPanelRows(cells, 7, 0, variables, data, labels)
        If n < 2 Then Exit Sub
        Dim p As Integer = variables.Length - 1
        Dim names(p) As String
        For j As Integer = 1 To p
            names(j) = ColumnWriter.FormatFactor(variables(j), CInt(cells(18).Values(0)), 0)
        Next
        Dim columns(p, n) As Double
        For i As Integer = 1 To n
            For j As Integer = 1 To p
                columns(j, i) = data(i, j)
            Next
        Next
        Dim decimals As Object = 4
        Dim report As New PlotTableReport()
        Dim rowTree As New Tree(data, cells(30).Values(0), cells(24).Values(0))
        If CInt(cells(19).Values(0)) <> 0 Then DendrogramBuilder.WriteLinkage(report, "Row linkage", rowTree.Heights, rowTree.Joined, labels, decimals)
        Dim columnTree As Tree = If(p > 1, New Tree(columns, cells(10).Values(0), cells(14).Values(0)), Nothing)
        If CInt(cells(20).Values(0)) <> 0 AndAlso columnTree IsNot Nothing Then DendrogramBuilder.WriteLinkage(report, "Variable linkage", columnTree.Heights, columnTree.Joined, names, decimals)
        Dim rowOrder() As Integer = rowTree.Order()
        Dim columnOrder() As Integer = If(columnTree Is Nothing, {0, 1}, columnTree.Order())
        If CInt(cells(40).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For position As Integer = 1 To n
                Dim line As New List(Of Object) From {labels(rowOrder(position))}
                For c As Integer = 1 To p
                    line.Add(ClusterSteps.Number(data(rowOrder(position), columnOrder(c)), decimals))
                Next
                table.Add(line.ToArray())
            Next
            Dim heads As New List(Of String) From {"Row"}
            heads.AddRange(columnOrder.Skip(1).Select(Function(j) names(j)))
            report.WriteTable("Clustered data", "", heads.ToArray(), table)
        End If
        If CInt(cells(41).Values(0)) <> 0 Then
            Dim files As New List(Of String) From {"", DrawHeatMap(data, rowOrder, columnOrder, labels, names)}
            files.Add(DendrogramBuilder.DrawDendrogram(rowTree.Heights, rowTree.Members, rowTree.Sizes, labels, "", cells))
            If columnTree IsNot Nothing Then files.Add(DendrogramBuilder.DrawDendrogram(columnTree.Heights, columnTree.Members, columnTree.Sizes, names, "", cells))
            report.WritePictures("Heat map", files.Count - 1, files.ToArray())
        End If
        report.Finish(panel)
    End Sub

    ''' <summary>The hierarchical clustering of the rows of data by a linkage and distance list position.</summary>
    Private NotInheritable Class Tree
        Friend Heights() As Double, Joined(,) As Integer, Members(,) As Integer, Sizes() As Integer

        Sub New(ByVal data(,) As Double, ByVal linkage As Object, ByVal distance As Object)
            Dim model As ClusterModel.ClusterType
            Dim kind As Integer = If(CInt(Val(distance)) = 1, 1, 0)
            DendrogramBuilder.Agglomerate(ClusterSteps.Distances(data, kind, model), Math.Max(0, Math.Min(6, CInt(Val(linkage)))), Heights, Joined, Members, Sizes)
        End Sub

        ''' <summary>The rows in the dendrogram's order, from index 1.</summary>
        Function Order() As Integer()
            Dim n As Integer = Heights.Length
            Return Enumerable.Range(0, n + 1).Select(Function(position) If(position = 0, 0, Members(n - 1, position))).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' The heat map on a device page: a cell a value in the clustered order of rows and columns,
    ''' coloured along the scale of HeatMapPlots.HeatMapPlotType from blue (smallest) through white
    ''' to red (largest), with its row and column labels and the scale's ends below; returns the
    ''' picture's file.
    ''' </summary>
    Private Shared Function DrawHeatMap(ByVal data(,) As Double, ByVal rowOrder() As Integer, ByVal columnOrder() As Integer, ByVal labels() As String, ByVal names() As String) As String
        Dim n As Integer = rowOrder.Length - 1, p As Integer = columnOrder.Length - 1
        Dim scale As HeatMapPlots.HeatMapPlotType
        scale.NumColors = 10
        ReDim scale.Colors(scale.NumColors)
        For c As Integer = 1 To scale.NumColors
            Dim t As Double = (c - 1) / (scale.NumColors - 1)
            Dim low As Integer = CInt(255 * Math.Min(1, 2 * t)), high As Integer = CInt(255 * Math.Min(1, 2 - 2 * t))
            scale.Colors(c) = Color.FromArgb(low, Math.Min(low, high), high).ToArgb()
        Next
        scale.LMin = Double.MaxValue
        scale.LMax = Double.MinValue
        For i As Integer = 1 To n
            For j As Integer = 1 To p
                scale.LMin = Math.Min(scale.LMin, data(i, j))
                scale.LMax = Math.Max(scale.LMax, data(i, j))
            Next
        Next
        Dim target, page, picture As Integer
        AxisDrawer.BeginPage(0, target, page, 12000, 10000, "")
        Dim left As Integer = 2000, top As Integer = 1400, width As Integer = 9000, height As Integer = 7400
        Dim black As Integer = Color.Black.ToArgb()
        Dim pen As Integer = AxisDrawer.CreatePenHandle(black, 0, 1)
        Dim brushes(scale.NumColors) As Integer
        For c As Integer = 1 To scale.NumColors
            brushes(c) = AxisDrawer.CreateBrushHandle(scale.Colors(c))
        Next
        For position As Integer = 1 To n
            Dim y As Integer = top + (position - 1) * height \ n
            AxisDrawer.DrawText(target, labels(rowOrder(position)), left - 60, y + height \ (2 * n), black, 0, 0, 1, 1)
            For c As Integer = 1 To p
                Dim x As Integer = left + (c - 1) * width \ p
                Dim value As Double = data(rowOrder(position), columnOrder(c))
                Dim stepNo As Integer = If(scale.LMax > scale.LMin, 1 + CInt(Math.Floor((value - scale.LMin) / (scale.LMax - scale.LMin) * (scale.NumColors - 0.000001))), 1)
                Dim corners() As ScatterPlots.PointApiType = {Nothing, New ScatterPlots.PointApiType With {.X = x, .Y = y}, New ScatterPlots.PointApiType With {.X = left + c * width \ p, .Y = y},
                    New ScatterPlots.PointApiType With {.X = left + c * width \ p, .Y = top + position * height \ n}, New ScatterPlots.PointApiType With {.X = x, .Y = top + position * height \ n}}
                AxisDrawer.DrawPolygon(target, corners, 4, 1, pen, brushes(stepNo))
            Next
        Next
        For c As Integer = 1 To p
            AxisDrawer.DrawText(target, names(columnOrder(c)), left + (2 * c - 1) * width \ (2 * p), top - 60, black, 90, 0, 0, 1)
        Next
        For c As Integer = 1 To scale.NumColors
            Dim corners() As ScatterPlots.PointApiType = {Nothing, New ScatterPlots.PointApiType With {.X = left + (c - 1) * 300, .Y = 9100}, New ScatterPlots.PointApiType With {.X = left + c * 300, .Y = 9100},
                New ScatterPlots.PointApiType With {.X = left + c * 300, .Y = 9400}, New ScatterPlots.PointApiType With {.X = left + (c - 1) * 300, .Y = 9400}}
            AxisDrawer.DrawPolygon(target, corners, 4, 1, pen, brushes(c))
        Next
        AxisDrawer.DrawText(target, Format(scale.LMin, "G6"), left, 9450, black, 0, 0, 2, 0)
        AxisDrawer.DrawText(target, Format(scale.LMax, "G6"), left + scale.NumColors * 300, 9450, black, 0, 0, 2, 0)
        AxisDrawer.FinishImage(2, target, picture, 12000, 10000, "")
        Dim fileName As String = FileHelper.BuildFileName(StringTable.GetString(570933), StringTable.GetString(568059))
        AxisDrawer.SaveMetaFile(picture, fileName, 0)
        AxisDrawer.ReleaseImage(picture)
        Return fileName
    End Function

End Class
End Namespace
