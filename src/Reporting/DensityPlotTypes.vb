Namespace Reporting
''' <summary>
''' Types of the quality control line charts.
''' </summary>
Partial Module DensityPlotTypes

    ''' <summary>
    ''' Slots of a chart's line array. Slots 0 to 5 and 9 hold the data and limit lines; the
    ''' sigma bands take Start and the two slots after it.
    ''' </summary>
    Public Enum PlotLineKind
        Start = 6
    End Enum

    ''' <summary>
    ''' Kind of quality control chart drawn by RenderPlot. XBar and Xbar are one name.
    ''' </summary>
    Public Enum PlotLineStyles
        Default2 = 0
        Empty2 = 1
        Primary = 2
        Secondary = 3
        Tertiary = 4
        Xbar = 5
        XbarR = 6
        XbarChart = 7
        Individuals = 8
        MovingAverage = 9
        Cusum = 10
        PlotScale = 11
    End Enum

    ''' <summary>
    ''' One line of a chart: its groups of points, used from index 1.
    ''' </summary>
    <Serializable()> Structure QCPlotLineDataType
        Dim Groups() As ScatterPlots.LinePlotDataType

        ''' <summary>
        ''' Makes room for numGroups groups, each empty.
        ''' </summary>
        Sub Initialize(ByVal numGroups As Integer)
            ReDim Groups(numGroups)
        End Sub

        Sub InitializeGroups(ByVal numGroups As Integer)
            Initialize(numGroups)
        End Sub
    End Structure

End Module
End Namespace
