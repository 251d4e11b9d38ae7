Imports Reporting
Imports FENBEFEN.Enums

''' <summary>
''' The box plot renderer (BoxPlotRendering.DrawBoxPlot) on known data: the value range it widens
''' by what it draws.
''' </summary>
Public Class BoxPlotTests

    ''' <summary>
    ''' A one-way box plot of group a (1 to 9 and 30) and group b (2, 4, 6, 8). In group a the
    ''' quartiles are 2.75 and 8.25, so the inner fence is 16.5: the whisker ends at 9 and 30 is an
    ''' outlier. The value range reaches 30 only while the outliers are drawn.
    ''' </summary>
    <Fact>
    Public Sub ValueRangeReachesTheOutliersOnlyWhileTheyAreDrawn()
        For Each outliers As Integer In {1, 0}
            Dim box As BoxPlotRendering.BoxPlotInStructure
            ReportWriter4.BoxPlotSingleFactor(14, 2, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 30, 2, 4, 6, 8}, {0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 2, 2, 2, 2}, {"", "a", "b"}, "group", "y", "title", box)
            box.SPL.MetaFileName = IO.Path.GetTempFileName()
            Dim plot As BoxPlotRendering.BoxPlotStructure
            plot.PreparePlot(_FormType.BoxPlotOneWay, box.SPL.ProcDataInputType, "")
            For side As Integer = 0 To 1
                plot.Box.Side(side).ShowMildOutliers = outliers
                plot.Box.Side(side).ShowSevereOutliers = outliers
            Next
            BoxPlotRendering.DrawBoxPlot(box, plot, New System.ComponentModel.BackgroundWorker)
            IO.File.Delete(box.SPL.MetaFileName)
            Assert.Equal(1.0, plot.Axis(plot.Meta.LoNum).Ref.DataMin)
            Assert.Equal(If(outliers = 1, 30.0, 9.0), plot.Axis(plot.Meta.LoNum).Ref.DataMax)
            ' The groups sit at 1 and 2 on the group axis, half a group's room either side.
            Assert.Equal(0.5, plot.Axis(plot.Meta.LoGrp).Ref.Minimum)
            Assert.Equal(2.5, plot.Axis(plot.Meta.LoGrp).Ref.Maximum)
        Next
    End Sub

    ''' <summary>
    ''' A plot of two means (10 and 20) whose rows give their confidence limits (7 to 13, 15 to 26):
    ''' the error bars run to those bounds, and the value range is theirs.
    ''' </summary>
    <Fact>
    Public Sub MeansPlotBarsRunToTheBoundsTheRowsGive()
        Dim box As BoxPlotRendering.BoxPlotInStructure
        ReportWriter4.WriteMeanPlot(2, {0, 10.0, 20.0}, {"", "a", "b"}, "group", "y", "title", "", box)
        box.SPL.YErrorInputType = _UserErrorInputType.Bounds
        box.XYData(1).ErrY.UserLowerBound = 7 : box.XYData(1).ErrY.UserUpperBound = 13
        box.XYData(2).ErrY.UserLowerBound = 15 : box.XYData(2).ErrY.UserUpperBound = 26
        box.SPL.GraphicsInitType = _GraphicsInitType.Page2Init
        box.SPL.MetaFileName = IO.Path.GetTempFileName()
        Dim plot As BoxPlotRendering.BoxPlotStructure
        plot.PreparePlot(_FormType.ErrorBarFrm1, box.SPL.ProcDataInputType, "")
        BoxPlotRendering.DrawBoxPlot(box, plot, New System.ComponentModel.BackgroundWorker)
        IO.File.Delete(box.SPL.MetaFileName)
        Assert.Equal({10.0, 20.0}, plot.ErrBar.Mean.Skip(1))
        Assert.Equal({7.0, 15.0}, plot.ErrBar.ErrLow.Skip(1))
        Assert.Equal({13.0, 26.0}, plot.ErrBar.ErrHigh.Skip(1))
        Assert.Equal(7.0, plot.Axis(plot.Meta.LoNum).Ref.DataMin)
        Assert.Equal(26.0, plot.Axis(plot.Meta.LoNum).Ref.DataMax)
    End Sub

End Class
