' Holds the private working state of a report-building class: titles, counters, running
' statistics, index cursors, report-type records and numeric arrays, plus one routine that hands
' the ruler array to ReportPrinter.SetStandardRulers. All of these are class-level fields rather
' than locals or parameters, so each keeps its value between calls on the same instance and is
' shared by every method of the class. The class is Friend and NotInheritable, so it is reachable
' only inside its assembly and cannot be derived from.
Imports System.Math

Namespace Reporting
Friend NotInheritable Partial Class RegressionReportBuilder
	
	''' <summary>
	''' Until assigned, each scalar field holds its language default: Nothing for String fields, 0
	''' for Integer and Short fields, and 0.0 for Double fields.
	''' </summary>
	Private ModelTitle As String
	Private ModelSubtitle As String
	Private ProcessedCount As Integer
	Private ValidCount As Integer
	Private PageNumber As Integer
	Private MaxRatio As Double
	Private CumulativePercent As Double
	Private TotalWeight As Double
	Private RowNote As String
	Private ColumnIndexStart As Integer
	Private ColumnIndexEnd As Integer
	Private LastRowIndex As Integer
	Private CellNumber As Double
	Private RowSum As Double
	Private RowMax As Double
	Private RowSumSquares As Double
	Private RowSlot As Integer
	Private ColumnCount As Integer
	Private MatrixRowIndex As Integer
	Private MinimumValue As Double
	Private ExtraNote As String
	Private CoefficientOfVariation As Double
	Private Residual As Double
	Private Ratio As Double
	Private MeanValue As Double
	Private Variance As Double
	Private DegreesOfFreedom As Double
	Private SampleSize As Double
	Private StdError As Double
	Private SumOfSquares As Double
	Private SumOfProducts As Double
	Private LineCounter As Integer
	Private ItemIndex As Integer
	Private WeightedSum As Double
	Private ReportRow As Integer
	Private FiniteCount As Integer
	Private ValidGroupCount As Integer
	Private MissingFlag As Integer
	Private DeltaTerm As Double
	Private UpdateStep As Double
	Private CurrentValue As Double
	Private SkipFlag As Integer
	Private RowCounter As Integer
	Private ValidRowTotal As Integer
	Private SelectedCount As Integer
	Private WeightTotal As Double
	Private MaxRowsIndex As Integer
	Private NumRowsDimension As Integer
	Private TitleSuffix As String
	Private FinalRowCount As Integer
	Private ResultRowCount As Integer
	Private SubtotalRows As Integer
	Private ColumnStartPosition As Integer
	Private ColumnIndex As Integer
	Private RowIndex As Integer
	Private InnerIndex As Integer
	Private VariableNumber As Integer
	Private FirstLabel As String
	Private SecondLabel As String
	Private Mean As Double
	Private Sigma As Double
	Private Beta As Double
	Private CountA As Integer
	Private CountB As Integer
	Private ColumnInner As Integer
	Private RowInner As Integer
	Private TempIndex As Integer
	Private HalfWidth As Double
	Private HeaderRow As Integer
	Private LabelCount As Integer
	Private PlotIndex As Integer
	Private Caption As String
	Private XCoordinate As Double
	Private PlotRowCount As Integer
	Private Stamp As String
	Private TotalPlotRows As Integer
	Private GroupPrefix As String
	Private ResultFormat As String
	''' <summary>
	''' Short is 16-bit, with a range of -32768 to 32767. With Visual Basic's default overflow
	''' checking, arithmetic that leaves this range throws OverflowException instead of wrapping.
	''' </summary>
	Private DisplayFlags As Short
	Private Divisor As Double
	Private InnerRowIndex As Integer
	Private Weight As Double
	Private ReportTitle As String
	Private BestIndex As Integer
	Private Statistic As Double
	Private SumSquares As Double
	Private Convergence As Double
	Private Tolerance As Double
	Private ScaleFactor As Double
	Private ColumnNumber As Integer
	Private PreviousStatistic As Double
	Private IterationCount As Integer
	Private FailureFlag As Integer
	Private Status As Integer
	Private ColumnLimit As Integer
	Private TableNumber As Integer
	Private DataFlag As Integer
	Private DecimalsSetting As Integer
	Private FormatDecimals As Integer
	Private OutputDecimals As Integer
	Private RowsLimit As Integer
	Private CaseLimit As Integer
	Private ColumnSlot As Integer
	Private ValueSlot As Integer
	Private ResidualFlag As Integer
	Private ReportFlag As Integer
	Private LineSpacing As Integer
	Private PartitionSize As Integer
	Private OverlayLevel As Integer
	Private GroupIndex As Integer
	Private SubgroupIndex As Integer
	Private RowPosition As Integer
	Private LevelCount As Integer
	Private HighIndex As Integer
	Private DetailFlag As Integer
	Private HiddenColumns As Integer
	Private PageRows As Integer
	Private DataRowLimit As Integer
	Private VariableSlot As Integer
	Private SortOrder As Integer
	Private CountOfPairs As Integer
	Private ColumnsTotal As Integer
	Private DefaultIndex As Integer
	Private TieCount As Integer
	Private MaxColumnIndex As Integer
	Private ObjectSlotCount As Integer
	Private GroupWeight As Double
	Private WeightColumn As Integer
	Private VarCount As Integer
	Private ResultOffset As Integer
	Private TargetIndex As Integer
	Private VariableCount As Integer
	Private CurrentRow As Integer
	Private MaxTotal As Double
	Private CountPlots As Integer
	Private BasisValue As Double
	Private RangeWidth As Double
	''' <summary>
	''' This limit is a Double while IterationCount is an Integer. Comparing the two widens the
	''' counter to Double, so a fractional limit such as 10.5 lets the counter reach 10 before a
	''' greater-than test succeeds.
	''' </summary>
	Private MaxIterations As Double
	Private ShowTrendFlag As Integer
	Private IsMultiRegression As Integer
	Private SelectedValue As Double
	Private SumValues As Double
	Private ThresholdValue As Double
	Private CurrentGroup As Integer
	Private DatasetCount As Integer
	Private PreviousIndex As Integer
	Private ValidOutputRows As Integer
	Private ArrayCapacity As Integer
	Private ItemCount As Integer
	Private RowCursor As Integer
	Private ZeroValue As Integer
	Private ErrorMessage As String
	Private ColumnLimitCount As Integer
	Private MaxIndex As Integer
	Private GroupLimit As Integer
	Private WarningFlag As Integer
	Private PanelIndex As Integer
	Private ReportHeader As ReportTypes.HeType
	''' <summary>
	''' Arrays declared without bounds, like this one, are Nothing until a ReDim or an assignment
	''' gives them storage. Reading an element before then throws NullReferenceException.
	''' </summary>
	Private CellBuffer() As Object
	Private ScatterInput As ReportTypes.ScatPlotInType
	Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
	Private SecondaryScatterInput As ReportTypes.ScatPlotInType
	''' <summary>
	''' Visual Basic array bounds give the highest index, not the element count, so this array has
	''' two elements, at indices 0 and 1.
	''' </summary>
	Private SectionList(1) As ReportTypes.SectionListType
	Private SingleValue As DataTypes.ValueType
	Private ValueList() As DataTypes.ValueType
	Private MatrixPrinter As Reporting.MatrixPrinter.MatPrintType
	Private RowIndexList() As Integer
	Private ScatterMaker As ReportTypes.ScatPlotMakeType
	Private SecondaryScatterMaker As ReportTypes.ScatPlotMakeType
	Private PrimaryValue As DataTypes.ValueType
	Private ChartOptions As ReportTypes.AxisSettingsType
	Private ChartArguments() As Object
	''' <summary>
	''' Ten elements, at indices 0 through 9. The upper bound 9 is the same number WriteRulerSetup
	''' passes with this array, so resizing the array and editing that call must be done together to
	''' keep them equal.
	''' </summary>
	Private RulerList(9) As ReportTypes.RulerType
	Private PrintArguments() As Object
	Private ExtraArguments() As Object
	Private Messages() As String
	Private ColumnWeights() As Double
	Private MapIndex() As Integer
	Private VariableMap() As Integer
	Private VarNumbers() As Integer
	Private ValueBuffer() As Object
	''' <summary>
	''' A two-dimensional array with no bounds yet, so it is Nothing until ReDim sets both
	''' dimensions. ReDim Preserve can change only the last dimension of such an array.
	''' </summary>
	Private CorrelationMatrix(,) As Double
	Private ColumnMeans() As Double
	Private Results() As SectionVariable.FactorTerm
	Private DataMatrix(,) As Double
	Private Weights() As Double
	Private DesignMatrix(,) As Double
	Private Residuals() As Double
	Private ResidualCopy() As Double
	Private XValues() As Object
	Private YValues() As Object
	Private FactorsA() As Reporting.Factors.FactorType
	Private Factors() As Reporting.Factors.FactorType
	Private FactorsB() As Reporting.Factors.FactorType
	Private FormatCodes() As String
	Private ColumnFormats() As String
	Private GroupNames() As String
	''' <summary>
	''' Seven elements, at indices 0 through 6, each Nothing until a string is stored.
	''' </summary>
	Private FormatSpecs(6) As String
	Private Sections() As ReportTypes.CellRecord
	Private MainPanel As FENBEFEN.PanelFrm
	Private ExtraIndexes() As Integer
	Private IndexGrid(,) As Integer
	Private Standardized() As Double
	Private Fitted() As Double
	Private Labels() As String
	Private RowOrder() As Integer
	Private RowLabels() As String
	Private ColumnWeightsCopy() As Double
	Private TempValue As Object
	Private ResponseValues() As Double
	Private ScaledValues() As Double
	Private LowerBounds() As Double
	Private UpperBounds() As Double
	Private TextRow() As String
	Private TableRowLabels() As String
	Private TableValues(,) As Double
	Private PercentLabels() As String
	Private FooterLabels() As String
	Private PercentTable(,) As Double
	Private ColumnHeaders() As String
	Private ColumnHeadersAlt() As String
	Private ChartValues() As Double

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub WriteRulerSetup()
        ' The array is a reference type, so any elements SetStandardRulers writes into RulerList
        ' stay in the field after this call returns. The 9 matches the array's declared upper
        ' bound.
        ReportPrinter.SetStandardRulers(RulerList, 9)
    End Sub

End Class
End Namespace
