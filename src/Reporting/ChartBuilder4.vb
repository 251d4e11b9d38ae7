' Holds the private state of the chart builder as typed fields, with no methods or initializers in
' this file, so every field starts at its language default: 0 for numbers, False for Booleans,
' Nothing for strings and for arrays declared without bounds.
Namespace Reporting

Partial Friend NotInheritable Class ChartBuilder4

#Region " DECLARATIONS "
    ''' <summary>
    ''' The four plot edges all start at 0, so a rectangle built from them before assignment has
    ''' zero width and zero height.
    ''' </summary>
    Private PlotLeft As Integer
    Private PlotTop As Integer
    Private PlotRight As Integer
    Private PlotBottom As Integer
    ''' <summary>
    ''' Each axis bound starts at 0.0, so the span from minimum to maximum on either axis is zero
    ''' until the bounds are set.
    ''' </summary>
    Private AxisMinX As Double
    Private AxisMaxX As Double
    Private AxisMinY As Double
    Private AxisMaxY As Double
    Private TickSpacingX As Double
    Private TickSpacingY As Double
    ''' <summary>
    ''' ZoomFactor starts at 0.0, not 1.0, because Double fields default to zero.
    ''' </summary>
    Private ZoomFactor As Double
    Private RowCount As Integer
    Private ColumnCount As Integer
    ''' <summary>
    ''' TitleText, like the other String fields here, is Nothing until it is assigned.
    ''' </summary>
    Private TitleText As String
    Private SubtitleText As String
    ''' <summary>
    ''' SelectedIndex starts at 0, which is also the first valid index of a zero-based array, so the
    ''' value alone can't tell an unset selection from the first item.
    ''' </summary>
    Private SelectedIndex As Integer
    Private FooterText As String
    Private SampleCount As Integer
    Private MeanValue As Double
    Private StdDevValue As Double
    Private UpperLimit As Double
    Private LowerLimit As Double
    Private GroupSize As Integer
    Private MarginLeft As Double
    Private MarginTop As Double
    Private MarginRight As Double
    Private BarWidth As Integer
    Private OffsetX As Double
    Private OffsetY As Double
    Private LabelCount As Integer
    Private MinValue As Double
    Private MaxValue As Double
    Private Threshold As Double
    Private DecimalPlaces As Integer
    Private Weight As Double
    Private NoteText As String
    Private BinCount As Integer
    Private ScaleX As Double
    Private ScaleY As Double
    Private FirstIndex As Integer
    Private LastIndex As Integer
    Private HeightRatio As Double
    Private WidthRatio As Double
    Private DepthRatio As Double
    Private AngleX As Double
    Private AngleY As Double
    Private AngleZ As Double
    Private PointCountX As Integer
    Private PointCountY As Integer
    Private PointCountZ As Integer
    Private GridRows As Integer
    Private GridColumns As Integer
    Private LegendItems As Integer
    Private SeriesCount As Integer
    Private HighlightIndex As Integer
    Private ZeroLineIndex As Integer
    Private MarkerSize As Integer
    Private LineWidth As Integer
    Private FontSize As Integer
    Private PenWidth As Integer
    Private CursorIndex As Integer
    Private ViewportIndex As Integer
    Private ClipIndex As Integer
    Private FormatText As String
    Private StartRow As Integer
    Private EndRow As Integer
    Private StartColumn As Integer
    Private EndColumn As Integer
    Private RulerOffsetX As Double
    Private RulerOffsetY As Double
    Private SeriesIndex As Integer
    Private PanelIndex As Integer
    Private ColorIndex As Integer
    Private StyleIndex As Integer
    Private GroupIndex As Integer
    Private RulerLength As Double
    Private ScatterInput As ReportTypes.ScatPlotInType
    Private HeaderInfo As ReportTypes.HeType
    Private VariableInfo As ImportModels.VarInfoType
    ''' <summary>
    ''' The declared upper bound of 1 allocates two elements, at indices 0 and 1, when the instance
    ''' is created.
    ''' </summary>
    Private SectionItems(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' ValueItems and ValueBuffer are declared without bounds, so they stay Nothing until they are
    ''' allocated with ReDim or assigned; reading Length before that throws a
    ''' NullReferenceException.
    ''' </summary>
    Private ValueItems() As DataTypes.ValueType
    Private ValueBuffer() As DataTypes.ValueType
    Private ScatterMakeInfo As ReportTypes.ScatPlotMakeType
    Private ScatterPlotItems() As ScatterPlots.ScatterPlotType
    ''' <summary>
    ''' The upper bound of 8 gives nine elements, at indices 0 through 8.
    ''' </summary>
    Private RulerItems(8) As ReportTypes.RulerType
    Private ParameterValues() As Object
    Private ResultValues() As Object
    Private LabelTexts() As String
    ''' <summary>
    ''' CellValues has two dimensions and no bounds, so GetUpperBound(0) and GetUpperBound(1) are
    ''' available only after it has been allocated.
    ''' </summary>
    Private CellValues(,) As Object
    Private RowIndexes() As Integer
    Private BreakParams As ReportTypes.BreakParmType
    Private PlotValues() As Object
    Private FilterValues() As Object
    Private XbarItems() As ChartTypes.Xbartype
    Private ColumnNames() As String
    Private RowNames() As String
    Private GroupCounts() As Integer
    Private QcParams As ChartTypes.QCXbarParmsType
    Private ValueMeans() As Double
    Private ValueRanges() As Double
    Private UpperBounds() As Double
    Private LowerBounds() As Double
    Private SampleSizes() As Integer
    ''' <summary>
    ''' The upper bound of 9 gives ten Double slots, each 0.0 at first.
    ''' </summary>
    Private ProbabilityValues(9) As Double
    Private FactorSetA() As Factors.FactorType
    Private FactorSetB() As Factors.FactorType
    Private TitleLabels() As String
    Private AxisLabels() As String
    Private LegendLabels() As String
    Private ColorIndexes() As Integer
    Private SeriesSettings() As ReportTypes.CellRecord
    Private ParentPanel As FENBEFEN.PanelFrm
    Private PointIndexes() As Integer
    ''' <summary>
    ''' GridCounts and GridValues both have two dimensions and start unallocated; nothing in their
    ''' declarations ties the shape of one to the other.
    ''' </summary>
    Private GridCounts(,) As Integer
    Private GridValues(,) As Double
    Private CoordinateValues() As Double
    Private ResultCounts() As Integer
    Private ResultIndexes() As Integer
    Private ActiveCount As Integer
    Private StatusText As String
    Private ErrorMessages() As String
    Private HeaderRows As Integer
    Private HeaderColumns As Integer
    ''' <summary>
    ''' IsDirty starts False.
    ''' </summary>
    Private IsDirty As Boolean
    Private LegendPosition As Integer
    Private ExportPath As String
    ''' <summary>
    ''' FactorSetC through FactorSetJ are eight unbounded arrays of the same element type, and each
    ''' is Nothing until allocated.
    ''' </summary>
    Private FactorSetC() As Factors.FactorType
    Private FactorSetD() As Factors.FactorType
    Private FactorSetE() As Factors.FactorType
    Private FactorSetF() As Factors.FactorType
    Private FactorSetG() As Factors.FactorType
    Private FactorSetH() As Factors.FactorType
    Private FactorSetI() As Factors.FactorType
    Private FactorSetJ() As Factors.FactorType
    ''' <summary>
    ''' The Integer counters from RunCount through LevelCount start at 0; with Visual Basic's
    ''' default overflow checking, going past 2,147,483,647 raises an OverflowException.
    ''' </summary>
    Private RunCount As Integer
    Private StepCount As Integer
    Private ResetCount As Integer
    Private CycleCount As Integer
    Private TrialCount As Integer
    Private PassCount As Integer
    Private FailCount As Integer
    Private BatchCount As Integer
    Private ShiftCount As Integer
    Private LoopCount As Integer
    Private TickCount As Integer
    Private FrameCount As Integer
    Private MarkCount As Integer
    Private NodeCount As Integer
    Private EdgeCount As Integer
    Private LevelCount As Integer
    Private FactorSetK() As Factors.FactorType
    Private BlockIndex As Integer
    ''' <summary>
    ''' BlockSize and BlockOffset are separate Integers, not values taken from the length of
    ''' BlockValues, so they can disagree with the array.
    ''' </summary>
    Private BlockValues() As Double
    Private BlockSize As Integer
    Private BlockOffset As Integer
    Private FactorSetL() As Factors.FactorType
    Private RepeatCount As Integer
    Private RepeatIndex As Integer
    Private NoteLabels() As String
    Private FooterLabels() As String
    Private ItemIndex As Integer
    ''' <summary>
    ''' IsEnabled starts False.
    ''' </summary>
    Private IsEnabled As Boolean
    ''' <summary>
    ''' ExtraCount, ExtraIndex, ExtraOffset and ExtraLength start at 0 and have no declared link to
    ''' the lengths of ExtraValues or ExtraObjects, which both start as Nothing.
    ''' </summary>
    Private ExtraValues() As Double
    Private ExtraObjects() As Object
    Private ExtraCount As Integer
    Private ExtraIndex As Integer
    Private ExtraOffset As Integer
    Private ExtraLength As Integer

#End Region
End Class
End Namespace
