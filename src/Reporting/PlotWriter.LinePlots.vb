Namespace Reporting
Partial Module PlotWriter

    ''' <summary>
    ''' Appends a point to a line plot. XYData grows ten slots at a time and holds the points from
    ''' index 1; the Y range is tracked. Callers trim XYData to NumDataPoints when done.
    ''' </summary>
    Public Sub AddPoint(ByVal x As Double, ByVal y As Double, ByVal lower As Double, ByVal upper As Double, ByVal censor As Integer, ByRef plot As ScatterPlots.LinePlotDataType)
        Dim size As Double = If(plot.XYData Is Nothing, -1, plot.XYData.GetUpperBound(0))
        plot.NumDataPoints += 1
        PlotHelpers.ExpandArrayAndTrackRange(plot.NumDataPoints, size, plot.XYData, plot.YMinMax.Min, plot.YMinMax.Max, y)
        With plot.XYData(plot.NumDataPoints)
            .X = x
            .Y = y
            .Lower = lower
            .Upper = upper
            .Censor = censor
        End With
    End Sub

    ''' <summary>A point without limits.</summary>
    Public Sub AddPoint(ByVal x As Double, ByVal y As Double, ByRef plot As ScatterPlots.LinePlotDataType)
        AddPoint(x, y, 0, 0, 0, plot)
    End Sub

    ''' <summary>
    ''' Writes the line plots lines(1 to n), each with its groups as separate lines, into new
    ''' metafiles counted in plotCount and named in names: kind is the chart drawn, subst gives the
    ''' titles (T, X, Y), and the panel rows style and edit the plot's settings. Points marked as
    ''' censored are drawn alone, not joined.
    ''' </summary>
    Public Sub DrawLinePlot(ByVal kind As ChartState, ByVal count As Integer, ByRef lines() As ScatterPlots.LinePlotLineDataType, ByRef subst As ScatterPlots.LabelSubstitutesType, ByVal style As Integer, ByVal edit As Integer, ByRef plotCount As Integer, ByRef names() As String, ByRef rows() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim sp As ScatterPlots.SpInParmsType
        Dim points() As ScatterPlots.PlotArrayType
        Dim n As Integer
        For k As Integer = 1 To lines.GetUpperBound(0)
            sp = New ScatterPlots.SpInParmsType
            sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            sp.PlotSubType = kind
            sp.EditInteractive = CInt(rows(edit).Values(0))
            sp.NumGroups = lines(k).NumGroups
            ReDim sp.GroupName(sp.NumGroups)
            sp.Labels.T = subst.T
            sp.Labels.X = subst.X
            sp.Labels.Y = subst.Y
            sp.Labels.G = subst.G
            n = 0
            ReDim points(0)
            For g As Integer = 1 To lines(k).NumGroups
                sp.GroupName(g) = lines(k).Groups(g).Label
                For p As Integer = 1 To lines(k).Groups(g).NumDataPoints
                    n += 1
                    ReDim Preserve points(n)
                    With lines(k).Groups(g).XYData(p)
                        points(n).X = .X
                        points(n).Y = .Y
                        points(n).Group = If(.Censor = 1, 0, g)
                        points(n).W = 1
                        points(n).F = 1
                    End With
                Next p
            Next g
            If n > 0 Then
                sp.NumRows = n
                PlotWriter2.AddMetaFile(sp, plotCount, names, "LinePlot")
                PlotWriter2.EditSettings(AppContext.ActiveDocument.LinePlotFrm, AppContext.ActiveDocument.LinePlotFrm.PlotSetup, sp, points, rows(style).Values(0))
                PlotWriter2.DrawScatterPlot(sp, points, True)
            End If
        Next k
    End Sub

End Module
End Namespace
