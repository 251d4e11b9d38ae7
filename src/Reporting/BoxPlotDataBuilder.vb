' Holds the private working state of a partial, non-inheritable Friend class: integer counters and
' indexes, double-precision limits and statistics, strings for titles, notes and labels, one- and
' two-dimensional arrays, and values of types from other reporting, regression and plotting
' modules. The members here are all private instance fields. Any procedure of the class, in
' whatever partial declaration, can read and change them, and they keep their values between calls
' on the same instance.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

        ''' <summary>
        ''' Declared with upper bound 0, so it starts with exactly one element at index 0. Storing
        ''' more steps requires resizing it with ReDim, and ReDim without Preserve discards what it
        ''' held.
        ''' </summary>
        Private _sections2(0) As CategoryModels.Section 'Saved Procedure Steps
        Private ExtraState As Object 'Report which is read into during at execution time
        ''' <summary>
        ''' Integer fields start at 0 and Double fields at 0.0 until assigned, so a zero error code,
        ''' count or bound is also what an unset field reads as.
        ''' </summary>
        Private ErrorCode As Integer
        Private ColumnCount As Integer
        Private RowCount As Integer
        Private ThreePOverN As Double
        Private _rowCounter As Integer
        ''' <summary>
        ''' String fields start as Nothing, so calling a member such as Length on one before it is
        ''' assigned throws NullReferenceException.
        ''' </summary>
        Private _probMarker As String
        Private Precision As Integer
        Private LineWidth As Integer
        Private FormatText As String
        Private MinimumValue As Double
        Private LowerBoundRatio As Double
        Private UpperLimit As Double
        Private LowerLimit As Double
        Private MeanBound As Double
        Private ScaleBound As Double
        Private ShiftBound As Double
        ''' <summary>
        ''' Declared without bounds, so it is Nothing until a ReDim or an assignment gives it a
        ''' size. Indexing it earlier throws NullReferenceException.
        ''' </summary>
        Private CovarianceMatrix(,) As Double
        Private TwoSqrtPOverN As Double
        Private SpreadCount As Integer
        Private CenterValue As Double
        Private SpreadValue As Double
        Private OffsetValue As Double
        Private _panel As FENBEFEN.PanelFrm
        Private ScaleDescriptor As DataTypes.ValueType
        Private MedianValue As Double
        ''' <summary>
        ''' Like the other arrays declared with empty parentheses, it has no storage until assigned
        ''' or resized.
        ''' </summary>
        Private ColumnIndexes() As Integer
        Private TwoPOverN As Double
        Private _document As ReportTypes.HeType
        Private ColumnTypes() As Integer
        Private ActiveIndex As Integer
        Private NoteText As String
        Private CurrentCase As Integer
        Private PlotColumn As Integer
        Private ReportWidth As Integer
        Private TestStatus As Integer
        Private ScatterInput As ReportTypes.ScatPlotInType
        Private ScatterInputAlt As ReportTypes.ScatPlotInType
        Private HeaderRows As Integer
        Private FooterRows As Integer
        Private SeriesCount As Integer
        Private DataStartRow As Integer
        Private DataEndRow As Integer
        Private RowIndex As Integer
        Private LabelColumn As Integer
        Private RowUsedFlag As Integer
        Private _linesOnPage As Integer
        Private ObservedValues() As Double
        Private RegressionData As BootSettings.MRType 'The type of regression used
        Private SampleStats As BootSettings.MRType 'The actual type of Regression being done being done in a sub module
        ''' <summary>
        ''' Two-dimensional with no bounds, so ReDim must set both dimensions before use. Under
        ''' ReDim Preserve only the last dimension may change.
        ''' </summary>
        Private DesignMatrix(,) As Double
        Private ResidualMean As Double
        Private Title As String 'Used to create variable names for regression
        Private SubModel As CategoryModels.MRSubMDLType
        Private StandardError As Double
        Private MatrixLayout As MatrixPrinter.MatPrintType 'If we print a matrix, how are pages divided up, normally they are divided left to right and up to down
        Private PredictorCount As Integer
        Private Dimension As Integer
        Private Iterations As Integer
        Private Degrees As Integer
        Private NumberCases As Integer
        Private FirstNoteCount As Integer
        Private RightCount As Integer
        Private IntervalCount As Integer
        Private BinCount As Integer
        Private MaxIndex As Integer
        Private HeadingOne As String
        Private HeadingTwo As String
        Private FootnoteText As String
        Private Observations As PoissonModels.MLObsType
        Private Scale As Double
        Private MinScore As Double
        Private MaxScore As Double
        Private Intercept As Double
        Private Flag As Integer
        Private Slope As Double
        Private GroupIndexes() As Integer
        Private SeriesLabel As String
        Private Weight As Double
        Private StartIndex As Integer
        Private EndIndex As Integer
        Private LowerValue As Double
        Private UpperValue As Double
        Private CurrentObservation As PoissonModels.ObservationRecord
        Private PreviousObservation As PoissonModels.ObservationRecord
        Private RegressionInfo As ClusterModel.RegressionType
        Private SumSquares As Double
        Private MaxResidual As Double
        Private Variance As Double
        Private ColumnNames() As String 'array storage for the titles of any sub mode
        Private RowNames() As String
        Private LimitConstant As Double
        Private GroupNames() As String
        Private PageIndex As Integer
        Private _rulers() As ReportTypes.RulerType
        Private TotalPages As Integer
        Private PageBreaks() As Integer
        Private ErrorSum As Double
        Private SectionCount As Integer
        Private _sections() As ReportTypes.SectionListType
        Private AverageError As Double
        Private ScatterPlots() As ScatterPlots.ScatterPlotType
        Private ScatterLabel As String
        Private ScatterMaker As ReportTypes.ScatPlotMakeType
        Private ReferenceValue As Double
        Private ReportLevel As Integer
        Private Lambda As Double
        Private Threshold As Double
        Private Quantile As Double
        Private Headers() As String
        Private TextLine As ScatterPlots.TextLineStructure
        Private Labels() As String
        Private Footers() As String
        Private Captions() As String
        Private PlotOptions As ReportTypes.AxisSettingsType
        Private PlotTitle As String
        Private PlotSubtitle As String 'Used in fillimg a report
        Private PlotState As Object 'Temporary object referenece holder
        Private PlotData As Object 'Temporary object referenece holder
        Private PlotLegend As Object 'Temporary object referenece holder
        Private LeftMargin As Integer
        Private RightMargin As Integer
        Private LabelNames() As String
        Private RightLabels() As String
        Private TopLabels() As String
        Private BottomLabels() As String
        Private ExtraLabels() As String
        Private FormulaNames() As String
        Private ExtraData() As Object
        Private ErrorText As String
        Private ResultData() As Object
        Private StatusText As String
        Private PrecisionDigits As Integer
        Private MaxPrecision As Integer
        ''' <summary>
        ''' A Boolean field starts as False, so this flag is off until some code sets it.
        ''' </summary>
        Private ShowBoxPlot As Boolean
        Private PooledVariance As Boundaries.EqualVarianceType
        Private SeparateVariance As Boundaries.EqualVarianceType
        Private WelchVariance As Boundaries.EqualVarianceType
        Private LeveneVariance As Boundaries.EqualVarianceType
        Private GroupCount As Integer
        ''' <summary>
        ''' Bounds (0, 0) make this a one-by-one matrix whose single cell at (0, 0) exists from the
        ''' start and reads 0.0. A larger size needs ReDim, and with Preserve only the second
        ''' dimension may grow.
        ''' </summary>
        Private CorrelationMatrix(0, 0) As Double
        Private VarianceMatrix(0, 0) As Double
        Private CovarianceInverse(0, 0) As Double
        Private PlotSize As Integer
        ''' <summary>
        ''' Starts with a single element at index 0 holding 0, so a lookup at index 0 succeeds
        ''' before any resize, while index 1 throws IndexOutOfRangeException.
        ''' </summary>
        Private IndexMap(0) As Integer
        Private MinIndex As Integer
        Private MaxCount As Integer
        Private MinCount As Integer
        ''' <summary>
        ''' Another one-by-one matrix, so the same sizing rules apply as for the matrices declared
        ''' just above it.
        ''' </summary>
        Private ScratchMatrix(0, 0) As Double

End Class
End Namespace
