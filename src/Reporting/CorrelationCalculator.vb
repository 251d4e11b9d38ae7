' Holds the private state of the CorrelationCalculator reporting class: page and plot layout
' sizes, axis and tick settings, row and column ranges, series, axis and grid data, summary
' statistics and print dimensions, with every field private to the class.
Namespace Reporting
Partial Friend NotInheritable Class CorrelationCalculator

	''' <summary>
	''' Integer fields start at 0 and String fields at Nothing until assigned, so a zero margin or
	''' an absent title is the starting state rather than a chosen value.
	''' </summary>
	Private MarginLeft As Integer

	Private Title As String

	Private AxisMinimum As Double

	Private MarginTop As Integer

	Private MarginRight As Integer
	Private MarginBottom As Integer
	Private AxisMaximum As Double
	Private TickSpacing As Double
	Private PlotWidth As Integer
	Private PlotHeight As Integer
	Private LegendColumns As Integer
	Private LabelOffsetX As Double
	Private LabelOffsetY As Double
	Private FirstRow As Integer
	Private LastRow As Integer
	Private FirstColumn As Integer
	Private LastColumn As Integer
	Private SelectedIndex As Integer
	Private HighlightIndex As Integer

	Private SymbolSize As Integer
	Private GridRows As Integer
	Private GridColumns As Integer
	Private SeriesCount As Integer
	Private PointCount As Integer
	Private RulerCount As Integer
	Private SectionCount As Integer
	Private MinorTickCount As Integer
	Private MajorTickCount As Integer
	Private LabelPrecision As Integer
	Private LineWidth As Integer

	Private FontSize As Integer
	Private ColorIndex As Integer
	Private PatternIndex As Integer
	Private StyleIndex As Integer
	Private DecimalPlaces As Integer
	Private ZoomLevel As Integer
	Private RotationAngle As Integer
	Private StartOffset As Integer
	Private EndOffset As Integer
	Private BarGap As Integer
	Private BarWidth As Integer
	Private ExportDpi As Integer
	Private PageNumber As Integer
	Private FooterText As String
	Private HeaderHeight As Integer
	Private FooterHeight As Integer
	Private AxisLabel As String

	Private DefaultPointStyle As SectionVariable.CellFormat
	''' <summary>
	''' Series, Axes and the other arrays declared without an initializer start as Nothing, so code
	''' reading them must assign them first or check for Nothing.
	''' </summary>
	Private Series() As SectionVariable.CellItem
	Private Axes() As SectionVariable.AxisItem
	''' <summary>
	''' GridCells is declared with four dimensions; it stays Nothing until an array with all four
	''' bounds is assigned, and each access needs four indices.
	''' </summary>
	Private GridCells(,,,) As SectionVariable.GridCell
	Private ActiveSeries As Integer

	Private HeaderStyle As ReportTypes.HeType
	Private ScatterInput As ReportTypes.ScatPlotInType
	Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
	''' <summary>
	''' SectionLists is the only array created at declaration: New ReportTypes.SectionListType(1) {}
	''' sets upper bound 1, so each instance starts with two elements at indices 0 and 1.
	''' </summary>
	Private SectionLists As ReportTypes.SectionListType() = New ReportTypes.SectionListType(1) {}
	Private Values() As DataTypes.ValueType
	Private ScatterMaker As ReportTypes.ScatPlotMakeType
	Private Rulers() As ReportTypes.RulerType
	Private SeriesNames() As String
	Private LinePlotParms As ChartTypes.LinePlotParmsType
	Private LabelTexts() As String
	''' <summary>
	''' These Object arrays accept values of any type, so elements need a cast or late-bound access
	''' when read.
	''' </summary>
	Private ExtraValues() As Object
	Private RawValues() As Object
	Private CachedValues() As Object
	Private ReportItems() As SectionModels.BlockItem
	Private ColumnNames() As String
	Private RowNames() As String

	Private ScaleX As Integer
	Private ScaleY As Integer
	Private ItemCount As Integer
	Private ReportTitle As String

	Private ColumnWidth As Integer
	Private RowHeight As Integer
	Private MinX As Integer
	Private MinY As Integer
	Private MaxX As Integer
	Private OffsetX As Double
	Private OffsetY As Double
	Private Scale As Double
	Private Opacity As Double
	Private Tension As Double
	Private Threshold As Double
	Private Weight As Double
	Private SliceStart As Integer
	Private SliceEnd As Integer
	Private CursorX As Integer
	Private CursorY As Integer
	''' <summary>
	''' Double fields start at 0.0, so MeanValue through RangeValue read as zero until assigned.
	''' </summary>
	Private MeanValue As Double
	Private DeviationValue As Double
	Private MinValue As Double
	Private MaxValue As Double
	Private RangeValue As Double
	''' <summary>
	''' XValues and YValues are separate arrays, and their declarations do not tie their lengths
	''' together.
	''' </summary>
	Private XValues() As Double
	Private YValues() As Double
	Private Sections() As ReportTypes.CellRecord
	Private OwnerPanel As FENBEFEN.PanelFrm
	Private WeightValues() As Double
	Private PrintWidth As Integer
	Private PrintHeight As Integer

End Class
End Namespace
