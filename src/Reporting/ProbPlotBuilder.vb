Namespace Reporting
''' <summary>
''' Normal probability plots of the procedures, and the missing-value test of plot coordinates.
''' </summary>
Module ProbPlotBuilder

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Writes the normal probability plot of rows 1 to sp.NumRows into a new metafile: within each
    ''' group the values (X) in ascending order against the normal scores of their plotting
    ''' positions (rank - 3/8) / (n + 1/4). The probability plot window edits the settings
    ''' inString first.
    ''' </summary>
    Sub PlotNormalProbabilityPlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByVal plotSubType As Integer, ByRef panel As FENBEFEN.PanelFrm)
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "ProbabilityPlot")
        sp.PlotSubType = plotSubType
        Dim window As FENBEFEN.ProbabilityPlotFrm = AppContext.ActiveDocument.ProbabilityPlotFrm
        PlotWriter2.EditSettings(window, window.ProbabilitySetup, sp, data, inString)
        Dim rows() As ScatterPlots.PlotArrayType = data
        Dim numRows As Integer = Math.Min(sp.NumRows, rows.Length - 1)
        Dim scored(numRows) As ScatterPlots.PlotArrayType
        Dim count As Integer = 0
        For Each groupRows In Enumerable.Range(1, numRows).Where(Function(r) rows(r).X <> Missing).GroupBy(Function(r) rows(r).Group)
            Dim ordered() As Integer = groupRows.OrderBy(Function(r) rows(r).X).ToArray()
            For rank As Integer = 1 To ordered.Length
                count += 1
                scored(count) = CType(rows(ordered(rank - 1)).Clone, ScatterPlots.PlotArrayType)
                scored(count).Y = NormalDistribution.ComputeNormalQuantile((rank - 0.375) / (ordered.Length + 0.25))
            Next
        Next
        Dim plotted As ScatterPlots.SpInParmsType = CType(sp.Clone, ScatterPlots.SpInParmsType)
        plotted.NumRows = count
        PlotWriter2.DrawScatterPlot(plotted, scored, False)
    End Sub

    ''' <summary>The probability plot of the procedure panels' settings, with the plot button's settings string.</summary>
    Sub CmdProbPlotInit(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByVal inString As String, ByVal plotType As Integer, ByRef panel As Object)
        PlotNormalProbabilityPlot(sp, data, numPlots, fileNames, inString, plotType, Nothing)
    End Sub

    ''' <summary>True when any of the values is missing or not a finite number.</summary>
    Function InvalidDblNum(ByVal ParamArray values() As Double) As Boolean
        Return values.Any(Function(v) v = Missing OrElse Double.IsNaN(v) OrElse Double.IsInfinity(v))
    End Function

End Module
End Namespace
