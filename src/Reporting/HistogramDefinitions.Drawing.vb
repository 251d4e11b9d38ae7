Namespace Reporting
Partial Module HistogramDefinitions

    Partial Structure HistoParmsType
        ''' <summary>Takes back the settings Serialize writes.</summary>
        Friend Sub Deserialize(ByVal reader As SettingsReader)
            Active = reader.Take()
            MaxUniques = reader.Take()
        End Sub
    End Structure

    Private Const Missing As Double = -1.7E+308

#Region "Histogram"

    ''' <summary>
    ''' Draws the histogram of the X values of rows 1 to sp.NumRows into sp.MetaFileName: bins
    ''' of a rounded width, about 1 + log2(n) of them, as bars of their counts under the title
    ''' Labels.T and the axis title Labels.X, and a dashed line at each value of sp.XGridValues
    ''' (specification limits and the like).
    ''' </summary>
    Sub CmdInitInitialize(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef inString As String)
        If data Is Nothing Then Exit Sub
        Dim values As New List(Of Double)
        For row As Integer = 1 To Math.Min(sp.NumRows, data.Length - 1)
            If data(row).X <> Missing Then values.Add(data(row).X)
        Next
        If values.Count = 0 Then Exit Sub
        Dim edges() As Double = Nothing
        Dim counts() As Integer = BinCounts(values, edges)
        Dim lines As List(Of Double) = PlotWriter2.ParseValues(sp.XGridValues)
        Dim xMin As Double = If(lines.Count > 0, Math.Min(edges(0), lines.First()), edges(0))
        Dim xMax As Double = If(lines.Count > 0, Math.Max(edges(edges.Length - 1), lines.Last()), edges(edges.Length - 1))

        Dim plot As ScatterPlots.ScatterPlotType = PlotWriter2.NewPlot(sp, xMin, xMax, 0, counts.Max())
        Using metafile As Imaging.Metafile = AxisUtil.CreateMetafile(sp.MetaFileName)
            If metafile Is Nothing Then Exit Sub
            Using g As Graphics = Graphics.FromImage(metafile)
                PlotWriter2.DrawFrame(plot, 1, sp.GroupName, LegendDrawer.GroupSymbols(1), g)
                Dim xAxis As ScatterPlots.AxisParmsType = plot.Axis(3), yAxis As ScatterPlots.AxisParmsType = plot.Axis(0)
                Dim baseline As Single = CSng(yAxis.Intercept)
                Using fill As New SolidBrush(Color.LightSteelBlue), border As New Pen(Color.Black, 1)
                    For b As Integer = 1 To edges.Length - 1
                        If counts(b) = 0 Then Continue For
                        Dim left As Single = CSng(edges(b - 1) * xAxis.Slope + xAxis.Intercept), right As Single = CSng(edges(b) * xAxis.Slope + xAxis.Intercept)
                        Dim top As Single = CSng(counts(b) * yAxis.Slope + yAxis.Intercept)
                        g.FillRectangle(fill, left, top, right - left, baseline - top)
                        g.DrawRectangle(border, left, top, right - left, baseline - top)
                    Next
                End Using
                Using pen As New Pen(Color.Red, 1) With {.DashStyle = Drawing2D.DashStyle.Dash}
                    For Each value As Double In lines
                        Dim x As Single = CSng(value * xAxis.Slope + xAxis.Intercept)
                        g.DrawLine(pen, x, plot.Meta.AxisLoc(2), x, plot.Meta.AxisLoc(3))
                    Next
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The bins of the histogram of values (at least one): bins of a rounded width, about 1 + log2(n)
    ''' of them, from edges(b - 1) to edges(b); counts(b) is the number of values in bin b.
    ''' </summary>
    Function BinCounts(ByVal values As List(Of Double), ByRef edges() As Double) As Integer()
        edges = BinEdges(values.Min(), values.Max(), CInt(Math.Ceiling(Math.Log(values.Count, 2) + 1)), 0)
        Dim counts(edges.Length - 1) As Integer
        For Each value As Double In values
            counts(BinOf(value, edges)) += 1
        Next
        Return counts
    End Function

    ''' <summary>
    ''' The edges of bins covering low to high, edges(0) to edges(count): of the given width, or
    ''' of a rounded width giving about the given count.
    ''' </summary>
    Private Function BinEdges(ByVal low As Double, ByVal high As Double, ByVal count As Integer, ByVal width As Double) As Double()
        If width <= 0 Then width = AxisUtil.NiceStep((high - low) / Math.Max(count, 1))
        Dim start As Double = Math.Floor(low / width) * width
        Dim number As Integer = Math.Max(1, CInt(Math.Ceiling((high - start) / width - 0.000000001)))
        If start + number * width <= high Then number += 1
        Dim edges(number) As Double
        For b As Integer = 0 To number
            edges(b) = start + b * width
        Next
        Return edges
    End Function

    ''' <summary>The bin (1 to the last) holding a value; values off the ends go to the end bins.</summary>
    Private Function BinOf(ByVal value As Double, ByVal edges() As Double) As Integer
        For b As Integer = 1 To edges.Length - 2
            If value < edges(b) Then Return b
        Next
        Return edges.Length - 1
    End Function

#End Region

#Region "Histograms inside a box plot"

    ''' <summary>Forgets the values found when the histograms of a box plot were last drawn.</summary>
    Sub InitializeHP(ByRef hp As HistoParmsType)
        hp.N = 0
        hp.NumGroups = 0
        hp.NumUniques = 0
        hp.U = Nothing
        hp.Edges = Nothing
        hp.Counts = Nothing
    End Sub

    ''' <summary>
    ''' The bins of the histograms over the data range of the value axis, on its scale: one per
    ''' distinct value when there are no more than MaxUniques of them (edges halfway between), else
    ''' Histo.BinCountIn bins (1 + log2(n) when unset), or bins of width Histo.BinUnitIn when its
    ''' unit is given (BinUnitType not 0).
    ''' </summary>
    Sub CalculateAxisTickPosition(ByVal n As Integer, ByRef hp As HistoParmsType, ByRef upperAxis As ScatterPlots.AxisParmsType, ByRef axis As ScatterPlots.AxisParmsType)
        If hp.U IsNot Nothing AndAlso hp.NumUniques >= 1 AndAlso hp.NumUniques <= hp.MaxUniques Then
            ReDim hp.Edges(hp.NumUniques)
            Dim half As Double = If(hp.NumUniques > 1, (hp.U(2) - hp.U(1)) / 2, 0.5)
            hp.Edges(0) = hp.U(1) - half
            For b As Integer = 1 To hp.NumUniques - 1
                hp.Edges(b) = (hp.U(b) + hp.U(b + 1)) / 2
            Next
            If hp.NumUniques > 1 Then half = (hp.U(hp.NumUniques) - hp.U(hp.NumUniques - 1)) / 2
            hp.Edges(hp.NumUniques) = hp.U(hp.NumUniques) + half
            Exit Sub
        End If
        Dim low As Double = AxisUtil.AxisScale(axis.Ref.DataMin, axis.Scale, axis.LogBaseId)
        Dim high As Double = AxisUtil.AxisScale(axis.Ref.DataMax, axis.Scale, axis.LogBaseId)
        Dim count As Integer = If(hp.Histo.BinCountIn > 0, hp.Histo.BinCountIn, CInt(Math.Ceiling(Math.Log(Math.Max(n, 1), 2) + 1)))
        hp.Edges = BinEdges(Math.Min(low, high), Math.Max(low, high), count, If(hp.Histo.BinUnitType <> 0, hp.Histo.BinUnitIn, 0))
    End Sub

    ''' <summary>
    ''' Counts the values of each group in each bin: the i-th smallest value is values(order(i))
    ''' and belongs to group groups(i), for i from 1 to hp.N.
    ''' </summary>
    Sub CalculateIndexPositions(ByRef hp As HistoParmsType, ByRef values() As Double, ByRef order() As Integer, ByRef groups() As Integer)
        If hp.Edges Is Nothing Then Exit Sub
        ReDim hp.Counts(hp.Edges.Length - 1, Math.Max(hp.NumGroups, 1))
        For i As Integer = 1 To hp.N
            hp.Counts(BinOf(values(order(i)), hp.Edges), Math.Min(Math.Max(groups(i), 1), Math.Max(hp.NumGroups, 1))) += 1
        Next
    End Sub

#End Region

End Module
End Namespace
