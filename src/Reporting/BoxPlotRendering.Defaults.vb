Imports FENBEFEN.Enums

Namespace Reporting
Partial Module BoxPlotRendering

    Partial Public Structure BoxPlotStructure

        ''' <summary>
        ''' The kind of plot and the number of factors the form shows: the plot windows' forms by
        ''' their kind (1 one factor, 2 two), the procedures' own forms a box plot, or an error bar
        ''' plot of the summary, means and difference inputs; two factors for the two-way box plot.
        ''' </summary>
        Private Sub InitializeReadVariablesFromOptions()
            Select Case Formtype
                Case _FormType.BoxPlotFrm1, _FormType.BoxPlotFrm2
                    PlotType = PlotKind.First
                Case _FormType.ErrorBarFrm1, _FormType.ErrorBarFrm2
                    PlotType = PlotKind.Second
                Case _FormType.DensityPlotFrm1, _FormType.DensityPlotFrm2
                    PlotType = PlotKind.Third
                Case _FormType.HistogramFrm1, _FormType.HistogramFrm2
                    PlotType = PlotKind.Fourth
                Case _FormType.DotPlotFrm1, _FormType.DotPlotFrm2
                    PlotType = PlotKind.Fifth
                Case _FormType.PercentileFrm1, _FormType.PercentileFrm2
                    PlotType = PlotKind.Sixth
                Case _FormType.ComboFrm1, _FormType.ComboFrm2
                    PlotType = PlotKind.Seventh
                Case Else
                    Select Case ProcDataInputType
                        Case _ProcDataInputType.Summary, _ProcDataInputType.MeansPlot, _ProcDataInputType.DiffsPlot, _ProcDataInputType.DiffsPlot1
                            PlotType = PlotKind.Second
                        Case Else
                            PlotType = PlotKind.First
                    End Select
            End Select
            Select Case Formtype
                Case _FormType.BoxPlotFrm2, _FormType.ErrorBarFrm2, _FormType.DensityPlotFrm2, _FormType.HistogramFrm2, _FormType.DotPlotFrm2, _FormType.PercentileFrm2, _FormType.ComboFrm2, _FormType.BoxPlotTwoWay
                    NumFactors = 2
                Case Else
                    NumFactors = 1
            End Select
        End Sub

        ''' <summary>
        ''' The drawing order shown (SubOrder, with the places in Order it came from): every entry
        ''' of Order, except the plot objects (10 to 15) this plot does not show.
        ''' </summary>
        Friend Sub Defaults_BoxOrder()
            Dim shown As New Dictionary(Of Integer, Integer) From {{10, PTile.ShowPercentilePlot}, {11, Box.ShowBoxPlot}, {12, Density.ShowDensity}, {13, Box.ShowDotPlot}, {14, ErrBar.ShowErrorBar}, {15, HP.Active}}
            ReDim SubOrder(NumOrder)
            ReDim SubOrderIndexes(NumOrder)
            NumOrderDisplayed = -1
            For i As Integer = 0 To NumOrder
                If shown.ContainsKey(Order(i)) AndAlso shown(Order(i)) = 0 Then Continue For
                NumOrderDisplayed += 1
                SubOrder(NumOrderDisplayed) = Order(i)
                SubOrderIndexes(NumOrderDisplayed) = i
            Next
        End Sub

        ''' <summary>
        ''' The symbols of the error bars' means (Sym) and of their raw data (RawSym): circles per
        ''' group, formatted by group with more than one factor.
        ''' </summary>
        Private Sub Data_Defaults_Means_Symbol_Parameters()
            Dim source As _ObjectFormatSource = ChooseByFactorCount(NumFactors, _ObjectFormatSource.SingleBase, _ObjectFormatSource.Group)
            ErrBar.Sym.Defaults(1, _ObjectNumType.Group, source, 0, Color.Black, 100, 0, 140, 80)
            ErrBar.RawSym.Defaults(1, _ObjectNumType.Group, source, 0, Color.DarkGray, 70, 0, 140, 80)
        End Sub

    End Structure

    Partial Structure BoxPlotParmsStructure

        ''' <summary>
        ''' A two-colored box (NumSections 1) of half the group's width with its median line,
        ''' whiskers to the adjacent values inside fences at 1.5 and 3 interquartile ranges (15 and 5
        ''' percent for the percent fences), crossbars and both kinds of outliers; no connecting
        ''' lines, extensions, notches, jitter or dot plot.
        ''' </summary>
        Friend Sub Defaults()
            Version = 1
            ShowBoxPlot = 1
            BoxWidth = 0
            FenceType = 0
            Jitter = 0
            PercentJitterWidth = 50
            PercentWidth = 50
            MultInnerFence = 1.5
            MultOuterFence = 3.0
            Notched = 0
            NumSections = 1
            PcntInnerFence = 15
            PcntOuterFence = 5
            ShowConnectBetween50 = 0
            ShowConnectWithin50 = 0
            ShowConnectBetweenMeans = 0
            ShowConnectWithinMeans = 0
            ShowDotPlot = 0
            ShowMedianExtension = 0
            ShowMedianLine = 1
            ShowMedianSymbol = 0
            SourceMedian = 0
            PercentileType = 1
            Space = 0
            If Side Is Nothing Then ReDim Side(1)
            For s As Integer = 0 To Side.GetUpperBound(0)
                With Side(s)
                    .ShowBoxExtensions = 0
                    .ShowBoxFill = 1
                    .ShowBoxBorder = 1
                    .ShowConnectWithin = 0
                    .ShowConnectBetween = 0
                    .ShowCrossbar = 1
                    .ShowMildOutliers = 1
                    .ShowSevereOutliers = 1
                    .ShowWhisker = 1
                    .SourceCrossbar = 0
                    .SourceWhisker = 0
                End With
            Next
        End Sub

    End Structure

#Region "Starting values"

    Private Const Missing As Double = -1.7E+308

    ''' <summary>The first value with one factor, the second with more (with their subgroups).</summary>
    Private Function ChooseByFactorCount(Of T)(ByVal numFactors As Integer, ByVal oneFactor As T, ByVal moreFactors As T) As T
        Return If(numFactors = 1, oneFactor, moreFactors)
    End Function

    ''' <summary>
    ''' A line of width 1 in one color, per group when formatted by group. It is left inactive: the
    ''' legend lists a connecting line only once it is made active.
    ''' </summary>
    Private Sub InitLineFromSource(ByVal direction As _LineDirection, ByVal source As _ObjectFormatSource, ByVal lineColor As Color, ByRef line As ScatterPlots.LineType)
        line.Active = 0
        line.Line.Defaults(If(source = _ObjectFormatSource.Group, _ObjectNumType.Group, _ObjectNumType.One), direction, 1, lineColor)
        line.Line.FormatSource = source
    End Sub

    Private Sub InitLine(ByVal direction As _LineDirection, ByVal lineColor As Color, ByRef line As ScatterPlots.LineType)
        InitLineFromSource(direction, _ObjectFormatSource.SingleBase, lineColor, line)
    End Sub

    ''' <summary>
    ''' A percentile plot segment: drawn or not, its share of the plot's width, its upper
    ''' percentile, its shape and its fill (per group, formatted from source).
    ''' </summary>
    Private Sub InitSeg(ByRef seg As PTileSegmentStructure, ByVal active As Integer, ByVal percentWidth As Integer, ByVal upperBoundary As Double, ByVal shape As _PtileSegType, ByVal source As _ObjectFormatSource, ByVal fillColor As Color)
        seg.Active = active
        seg.PercentWidth = percentWidth
        seg.UpperBoundary = upperBoundary
        seg.Shape = shape
        seg.FillGroups.Defaults(_ObjectNumType.Group, source, fillColor, 0)
    End Sub

    ''' <summary>
    ''' Axes 0 to count, each readied for its slot (0 left, 1 right, 2 top, 3 bottom), with no
    ''' limits of the user's (plot limits, lines or reference points).
    ''' </summary>
    Private Sub ReDim_OrientationAxes(ByVal count As Integer, ByRef axes() As ScatterPlots.AxisParmsType)
        ReDim axes(count)
        For slot As Integer = 0 To count
            AxisDrawer.InitializeAxis(slot, axes(slot))
            With axes(slot).Ref
                .MinPlot = Missing : .MaxPlot = Missing
                .MinLine = Missing : .MaxLine = Missing
                .MinRefPt = Missing : .MaxRefPt = Missing
            End With
        Next
    End Sub

    ''' <summary>Room for references 1 to numRefs (none shown yet) and their black circles.</summary>
    Private Sub ReDim_ExtraSymbols(ByVal numRefs As Integer, ByVal numSymbols As Integer, ByRef symbols As ScatterPlots.SymbolGroupsStructure)
        symbols.Defaults(0, _ObjectNumType.One, _ObjectFormatSource.SingleBase, 0, Color.Black, 100, 0, 140, 80)
        ReDim Preserve symbols.Group(numSymbols)
        For i As Integer = 1 To numSymbols
            symbols.Group(i) = CType(symbols.Group(0).Clone, ScatterPlots.SymbolStructure)
        Next
        ReDim symbols.Ref(numRefs)
        symbols.NumRefs = numRefs
    End Sub

    ''' <summary>
    ''' A legend label of the given list (1 groups, 2 lines, 3 values, 4 symbols), shown, in the
    ''' legend's font and sizes; the line labels draw lines of width 1.
    ''' </summary>
    Private Sub DefaultOneGroupByFactorLegend(ByVal kind As Integer, ByVal index As Integer, ByRef label As ScatterPlots.LegendLabelType)
        With label
            .TxT.Defaults_Label(1, "")
            .Title.Defaults_Title(1, "")
            .TxT.Defaults_Font(2)
            .Title.Defaults_Font(2)
            .SymbolSize = 100
            .Width = If(kind = 2, 1, 100)
            .Length = 20
            .Show = 1
            .CustomFont = 0
            .CustomLabel = 0
            .CustomLayout = 0
            .CustomLength = 0
            .CustomSize = 0
            .CustomTitle = 0
            .CustomWidth = 0
            .ShowByGroups = 0
            .LabelOrder = 0
            .ShowSymbols = 0
            .NewColumn = 0
            .ShowVertSpace = 0
            .VerticalSpace = 10
        End With
    End Sub

    ''' <summary>
    ''' The error bars: 1.96 standard deviations about the mean (or the 95 % interval, the 25th to
    ''' 75th percentile) over a filled, framed bar of half the group's width, with line and
    ''' crossbars; formatted by group with more than one factor.
    ''' </summary>
    Private Sub Defaults_BoxPlotParameter(ByVal numFactors As Integer, ByRef errBar As ErrorBarStructure)
        Dim source As _ObjectFormatSource = ChooseByFactorCount(numFactors, _ObjectFormatSource.SingleBase, _ObjectFormatSource.Group)
        With errBar
            .CurrentVersion = 1
            .Active = 1
            .CenterType = 0
            .ErrorBarType = 0
            .ErrorBarTypeMedian = 0
            .Multiplier = "1.96"
            .CILevel = "95"
            .PercentileLow = "25"
            .PercentileHigh = "75"
            .LineDirection = _LineDirection.Vertical
            .LineSource = 0
            .PercentWidth = 50
            .CrossbarPercentWidth = 50
            .ShowErrorBar = 0
            .ShowBorder = 1
            .ShowFill = 1
            .ShowLine = 1
            .ShowCrossBar = 1
            .ShowSymbol = 0
            .ShowRawSymbol = 0
            .JitterRawData = 0
            .RawDataPercentJitter = 50
            InitLineFromSource(_LineDirection.Diagonal, source, Color.Black, .Border)
            InitLineFromSource(_LineDirection.Vertical, source, Color.Black, .Line)
            .Fill.Defaults(_ObjectNumType.Group, source, Color.LightBlue, 0)
        End With
    End Sub

    ''' <summary>
    ''' The density traces: outlined (so a box drawn with them shows through), the width of the
    ''' group, on 100 points with the bandwidth from the interquartile range (10 % of the range
    ''' when chosen).
    ''' </summary>
    Private Sub Defaults_DensityPlotParameter(ByVal numFactors As Integer, ByRef density As DensityParmsStructure)
        Dim source As _ObjectFormatSource = ChooseByFactorCount(numFactors, _ObjectFormatSource.SingleBase, _ObjectFormatSource.Group)
        With density
            .Version = 0
            .Active = 1
            .NumCalcPoints = 100
            .IntWidthMethod = 0
            .IntWidthPctRange = 10
            .SmoothMethod = 0
            .Shape = 0
            .PercentWidth = 100
            .ShowDensity = 0
            .ShowFill = 0
            .ShowBorder = 1
            InitLineFromSource(_LineDirection.Diagonal, source, Color.Black, .Border)
            .Fill.Defaults(_ObjectNumType.Group, source, Color.LightBlue, 0)
        End With
    End Sub

    ''' <summary>
    ''' The histograms' bars: filled and framed, the width of the group, with bins found from the
    ''' data (one per value for at most 10 distinct values).
    ''' </summary>
    Private Sub Defaults_HPPlotParameter(ByVal numFactors As Integer, ByRef hp As HistogramDefinitions.HistoParmsType)
        Dim source As _ObjectFormatSource = ChooseByFactorCount(numFactors, _ObjectFormatSource.SingleBase, _ObjectFormatSource.Group)
        With hp.Histo
            .Version = 0
            .Active = 1
            .BinCountIn = 0
            .BinNumMaxStr = ""
            .BinNumMinStr = ""
            .BinIntMinStr = ""
            .BinType = 0
            .BinUnitIn = 0
            .BinUnitType = 0
            .CumulativeScale = 0
            .InteriorLines = 0
            .MaxUniques = 10
            .PercentWidth = 100
            .ShowBorder = 1
            .ShowFill = 1
            .ShowHisto = 1
            InitLineFromSource(_LineDirection.Diagonal, source, Color.Black, .Border)
            .Fill.Defaults(_ObjectNumType.Group, source, Color.LightSteelBlue, 0)
        End With
    End Sub

    ''' <summary>Histograms off, with one bin per value for as many distinct values as their bars allow.</summary>
    Private Sub Defaults_HPPlot(ByRef hp As HistogramDefinitions.HistoParmsType)
        hp.Active = 0
        hp.MaxUniques = hp.Histo.MaxUniques
        HistogramDefinitions.InitializeHP(hp)
    End Sub

    ''' <summary>The titles beside the other three sides empty, and no comments.</summary>
    Private Sub Defaults_RestOfLabs(ByRef labs As ScatterPlots.TitlesStructure)
        For Each side As Integer In {0, 1, 3}
            labs.Title1(side).Defaults_Text(0, "")
            labs.Title1(side).Defaults_Font(2)
            labs.Title2(side).Defaults_Text(0, "")
            labs.Title2(side).Defaults_Font(2)
        Next
        labs.DataPoint.Defaults_Text(0, "")
        labs.NumComments = 0
        ReDim labs.Comments(0)
        labs.Comments(0).Initialize()
    End Sub

#End Region

#Region "Value ranges"

    ''' <summary>
    ''' Widens the value range (minValue to maxValue) by the summaries a group with data draws:
    ''' its box from the lower to the upper quartile, the whiskers to the adjacent values, and the
    ''' means the mean lines join.
    ''' </summary>
    Private Sub ExpandRangeForSummary(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal summaries() As ScatterPlots.FiveNumberSummaryType, ByVal groups() As Integer, ByVal values() As Double, ByVal order() As Integer)
        If summaries Is Nothing Then Exit Sub
        Dim whiskers As Boolean = bp.Box.Side(0).ShowWhisker <> 0 OrElse bp.Box.Side(1).ShowWhisker <> 0
        Dim means As Boolean = bp.Box.ShowConnectBetweenMeans <> 0 OrElse bp.Box.ShowConnectWithinMeans <> 0
        For group As Integer = 1 To summaries.Length - 1
            With summaries(group)
                If .N = 0 Then Continue For
                If bp.Box.ShowBoxPlot <> 0 Then
                    MathHelper.WidenRange(.Q25, minValue, maxValue)
                    MathHelper.WidenRange(.Q75, minValue, maxValue)
                    If whiskers Then
                        MathHelper.WidenRange(.LowerAdjacent, minValue, maxValue)
                        MathHelper.WidenRange(.UpperAdjacent, minValue, maxValue)
                    End If
                End If
                If means Then MathHelper.WidenRange(.Mean, minValue, maxValue)
            End With
        Next
    End Sub

    ''' <summary>Widens the value range by the boxes of the percentile plot's shown segments.</summary>
    Private Sub ExpandRangeForBoxes(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal order() As Integer)
        If bp.PTile.ShowPercentilePlot = 0 OrElse bp.PTile.Seg Is Nothing Then Exit Sub
        For s As Integer = 1 To Math.Min(bp.PTile.NumSegments, bp.PTile.Seg.Length - 1)
            With bp.PTile.Seg(s)
                If .Active <> 1 OrElse .UpperQ Is Nothing Then Continue For
                For group As Integer = 1 To Math.Min(bp.Box.NumGroupsActive, .UpperQ.Length - 1)
                    MathHelper.WidenRange(.LowerQ(group), minValue, maxValue)
                    MathHelper.WidenRange(.UpperQ(group), minValue, maxValue)
                Next
            End With
        Next
    End Sub

    ''' <summary>Widens the value range by the whiskers of the error bars, their lower and upper limits.</summary>
    Private Sub ExpandRangeForWhiskers(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal order() As Integer)
        With bp.ErrBar
            If .ShowErrorBar = 0 OrElse .ErrLow Is Nothing OrElse (.ShowLine = 0 AndAlso .ShowCrossBar = 0) Then Exit Sub
            For group As Integer = 1 To Math.Min(bp.Box.NumGroupsActive, .ErrLow.Length - 1)
                MathHelper.WidenRange(.ErrLow(group), minValue, maxValue)
                MathHelper.WidenRange(.ErrHigh(group), minValue, maxValue)
            Next
        End With
    End Sub

    ''' <summary>Widens the value range by the means of the error bars, their symbols and bars.</summary>
    Private Sub ExpandRangeForMeans(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal order() As Integer)
        With bp.ErrBar
            If .ShowErrorBar = 0 OrElse .Mean Is Nothing Then Exit Sub
            For group As Integer = 1 To Math.Min(bp.Box.NumGroupsActive, .Mean.Length - 1)
                MathHelper.WidenRange(.Mean(group), minValue, maxValue)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Widens the value range to the smallest and largest value when a point is drawn at each of
    ''' them: the box's outliers (those beyond its whiskers), the dot plot, the error bars' raw
    ''' data and the density traces.
    ''' </summary>
    Private Sub ExpandRangeForOutliers(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal order() As Integer)
        If bp.PD.N < 1 Then Exit Sub
        Dim outliers As Boolean = False
        For s As Integer = 0 To 1
            If bp.Box.Side(s).ShowMildOutliers <> 0 OrElse bp.Box.Side(s).ShowSevereOutliers <> 0 Then outliers = True
        Next
        Dim points As Boolean = (bp.Box.ShowBoxPlot <> 0 AndAlso outliers) OrElse bp.Box.ShowDotPlot <> 0 OrElse (bp.ErrBar.ShowErrorBar <> 0 AndAlso bp.ErrBar.ShowRawSymbol <> 0) OrElse bp.Density.ShowDensity <> 0
        If Not points Then Exit Sub
        MathHelper.WidenRange(values(order(1)), minValue, maxValue)
        MathHelper.WidenRange(values(order(bp.PD.N)), minValue, maxValue)
    End Sub

    ''' <summary>Widens the value range by the extra symbols that are shown, at their place on the value axis.</summary>
    Private Sub ExpandRangeForExtras(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal order() As Integer)
        If bp.ExtraSymbols.Ref Is Nothing Then Exit Sub
        Dim axis As ScatterPlots.AxisParmsType = bp.Axis(bp.Meta.LoNum)
        For i As Integer = 1 To Math.Min(bp.ExtraSymbols.NumRefs, bp.ExtraSymbols.Ref.Length - 1)
            With bp.ExtraSymbols.Ref(i)
                If .Active = 0 OrElse Not IsNumeric(.LocationY) Then Continue For
                MathHelper.WidenRange(AxisUtil.AxisScale(CDbl(.LocationY), axis.Scale, axis.LogBaseId), minValue, maxValue)
            End With
        Next
    End Sub

    ''' <summary>
    ''' The value range of an input of values with their own limits: every value and limit of
    ''' rows 1 to PD.N, missing ones left out.
    ''' </summary>
    Private Sub DetermineMinAndMaxOfDataSet(ByRef maxValue As Double, ByRef minValue As Double, ByVal bp As BoxPlotStructure, ByVal values() As Double, ByVal upper() As Double, ByVal lower() As Double, ByVal order() As Integer)
        For i As Integer = 1 To bp.PD.N
            MathHelper.WidenRange(values(i), minValue, maxValue)
            MathHelper.WidenRange(upper(i), minValue, maxValue)
            MathHelper.WidenRange(lower(i), minValue, maxValue)
        Next
    End Sub

    ''' <summary>
    ''' A plot of the summaries, means or differences of real data (Page2Init) whose input gives
    ''' no limits has no error bar line or crossbar to draw, and no error label.
    ''' </summary>
    Private Sub DetermineDiffsAxis(ByVal inputType As _ProcDataInputType, ByVal errorType As _UserErrorInputType, ByRef errBar As ErrorBarStructure, ByVal initType As Integer, ByRef labels As ScatterPlots.LabelSubstitutesType)
        If initType <> _GraphicsInitType.Page2Init OrElse errorType <> _UserErrorInputType.None Then Exit Sub
        Select Case inputType
            Case _ProcDataInputType.Summary, _ProcDataInputType.MeansPlot, _ProcDataInputType.DiffsPlot, _ProcDataInputType.DiffsPlot1
                errBar.ShowLine = 0
                errBar.ShowCrossBar = 0
                labels.YErr = ""
        End Select
    End Sub

#End Region

End Module
End Namespace
