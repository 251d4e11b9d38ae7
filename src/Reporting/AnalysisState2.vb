' Holds the private per-instance state of a sealed reporting class that is visible only inside its
' assembly. The fields cover descriptive and test statistics, axis and label text, page and
' section counters, regression, normality and scatter-plot settings, and the vectors and matrices
' those values come from. The declarations fix no order in which the fields are filled. Each field
' starts at its type's default (zero, False or Nothing), except the arrays given bounds, which are
' allocated when each instance is constructed. Several quantities appear both as a number and as
' text, and several names recur with a leading underscore, so check which member of such a pair
' you are changing.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2
    'Dimension variables
    Private RowCount As Integer
    ''' <summary>
    ''' ValueMatrix and CovarianceMatrix are rank-two arrays declared without bounds, so they stay
    ''' Nothing until a ReDim or assignment. Calling GetUpperBound or indexing them before that
    ''' throws a NullReferenceException. The same holds for every other unbounded array in this
    ''' class.
    ''' </summary>
    Private ValueMatrix(,) As Double
    Private CovarianceMatrix(,) As Double
    Private LowerAxisValue As Double
    Private LowerAxisText As String
    Private GridStepValue As Double
    Private GridStepText As String
    Private MinValue As Double
    Private NoteText As String
    Private MaxValue As Double
    Private FooterText2 As String
    Private LowerLimit As Double
    Private HeaderText As String
    ''' <summary>
    ''' SignificanceLevel, AlternateSignificanceThreshold and Alpha are three separate Doubles, and
    ''' all start at 0.0. Nothing here derives one from another, so setting one leaves the others
    ''' unchanged.
    ''' </summary>
    Private SignificanceLevel As Double
    Private SubtitleText As String
    Private FootnoteValue As Double
    Private FootnoteText As String
    Private AlternateSignificanceThreshold As Double
    Private LegendText As String
    Private NoteValue As Double
    Private FormatName As String
    ''' <summary>
    ''' Options, BreakParameters, PanelFrm-typed Panel and the other record-typed fields start at
    ''' the default for their type. For a class type that default is Nothing, so a member access
    ''' fails until an instance is assigned.
    ''' </summary>
    Private Options As Factors.AnalysisModel
    Private SampleValues() As Double
    Private Alpha As Double
    Private SelectedIndex As Integer
    Private ProcedureMode As Factors.ProcedureModeType
    Private ResidualMatrix(,) As Double
    Private WeightMatrix(,) As Double
    Private HeaderValue As Double
    Private DataSetName As String
    Private Observations() As Double
    Private Threshold As Double
    Private ScaleFactor As Double
    Private BreakParameters As ReportTypes.BreakParmType
    ''' <summary>
    ''' The bound 5 allocates six elements, indices 0 through 5, when each instance is created. A
    ''' later ReDim can still resize the array; ReDim without Preserve discards the existing
    ''' contents.
    ''' </summary>
    Private Factors(5) As Factors.FactorType   'The factor array
    ''' <summary>
    ''' The bounds (1, 1) give a 2 by 2 grid of Object cells, indices 0 and 1 in each dimension, and
    ''' every cell starts as Nothing. GetLength(0) and GetLength(1) both return 2 until a ReDim
    ''' changes them.
    ''' </summary>
    Private CellValues(1, 1) As Object
    Private HeaderText2 As String
    Private FooterText As String
    Private GroupCount As Integer
    Private ThresholdValue As Double
    Private DisplayLabel As String
    Private ConfidencePercent As Double
    ''' <summary>
    ''' ConfidencePercentText is a separate String from the numeric ConfidencePercent. Nothing in
    ''' these declarations keeps them in step, and the same is true of WithinPercent, TrimPercent,
    ''' LowerAxis and GridStep with their Text companions.
    ''' </summary>
    Private ConfidencePercentText As String
    ''' <summary>
    ''' Visual Basic identifiers ignore case, so the leading underscore is what separates
    ''' _sampleSize from SampleSize further down. PageNumber and _pageNumber, ScaleFactor and
    ''' _scaleFactor, and Residuals and _residuals are further pairs of this kind. Each pair is two
    ''' distinct fields with independent values.
    ''' </summary>
    Private _sampleSize As Integer
    Private RowIndices() As Integer
    Private WithinPercent As Double
    Private WithinPercentText As String
    Private Margin As Double
    Private Spacing As Double
    Private PercentValues() As Double
    Private ColumnNames() As String
    Private ColumnIndices() As Integer
    Private _deviations() As Double
    Private Intercept As Double
    Private IterationCount As Integer
    Private LowerBound As Double
    Private UpperBound As Double
    Private Confidence As Double
    Private ValueKind As DataTypes.ValueType
    Private _decimalPlaces As Integer
    Private ExportFileName As String
    Private EventCounts() As Integer
    Private AppraisalFormat As ReportTypes.DecimalFormatTypeAppraisalRatios
    Private AppraisalLabel As String
    Private PageNumber As Integer
    Private Percentiles() As Double
    Private Tag As Object
    Private Labels() As String
    Private GridLabels(,) As String
    Private LowerTail As Double
    Private ExpectedRatio As Double
    Private SourceLabel As String
    Private MissingCount As Integer
    Private TotalCount As Integer
    Private ValidCount As Integer
    ''' <summary>
    ''' The bound 1 gives Factors2 two elements, indices 0 and 1, compared with six for Factors.
    ''' Each element starts as the default value of FactorType.
    ''' </summary>
    Private Factors2(1) As Factors.FactorType
    Private XmlTag As String
    Private ResultText As String
    Private RankOrder() As Integer
    Private GroupSizes() As Integer
    Private StatusText As String
    Private ExpectedValue As Double
    Private ObservedValue As Double
    Private Panel As FENBEFEN.PanelFrm
    Private Epsilon As Double
    Private Variance As Double
    Private Deviation As Double
    Private Skewness As Double
    Private Kurtosis As Double
    Private ExpectedFrequencies() As Double
    Private NoteLabel As String
    Private RowLabels() As String
    Private PValue As Double
    Private GroupLabels() As String
    Private DescriptionText As String
    Private Dimension As Integer
    Private _showDetails As Boolean
    Private _sheet As ReportTypes.HeType
    Private InputFormula As String
    Private Rounding As Integer
    Private StartRow As Integer
    Private BoxPlotSettings As BoxPlotRendering.BoxPlotInStructure
    Private SecondaryValueKind As DataTypes.ValueType
    Private AxisLabel As String
    Private VariableNames() As String
    Private _itemIndex As Integer
    Private LowerQuartiles() As Double
    Private UpperQuartiles() As Double
    Private Median As Double
    Private StartColumn As Integer
    Private EndColumn As Integer
    Private ColumnSpan As Integer
    Private RowSpan As Integer
    Private KurtosisVerdict As String
    Private LinRegOptions As Regression.LinRegOptionSet
    Private RegressionTerms() As Regression.RegressionTerm
    Private RegressionMatrix(,) As Double
    Private PrimaryRegression As Regression.LinRegType
    Private PrimaryRegressions() As Regression.LinRegType
    Private ReducedModels() As Regression.LinRegType
    Private FullModels() As Regression.LinRegType
    Private CandidateModels() As Regression.LinRegType
    ''' <summary>
    ''' _rowsWritten and _rowsPerPage are plain Integers that start at 0. Code that divides by
    ''' _rowsPerPage before giving it a value would hit a DivideByZeroException, because the divisor
    ''' is Integer zero.
    ''' </summary>
    Private _rowsWritten As Integer
    Private _rowsPerPage As Integer
    ''' <summary>
    ''' _pageStarts is declared with bound 1, so it holds two entries, indices 0 and 1. _pageEnds,
    ''' declared later with the same bound, also holds two. Neither array grows on its own, so
    ''' storing a third page needs a ReDim Preserve first.
    ''' </summary>
    Private _pageStarts(1) As Integer
    Private TermDegrees() As Integer
    Private ValueTable(,) As Object
    Private ValueRow() As Object
    Private ModelCount As Integer
    ''' <summary>
    ''' Four fields share the EqualVarianceType type but are independent slots. Each starts at that
    ''' enumeration's zero value, whether or not a named member has that value.
    ''' </summary>
    Private PooledVarianceMode As Boundaries.EqualVarianceType
    Private SeparateVarianceMode As Boundaries.EqualVarianceType
    Private WelchVarianceMode As Boundaries.EqualVarianceType
    Private DefaultVarianceMode As Boundaries.EqualVarianceType
    Private GroupMeans() As Double
    Private GroupVariances() As Double
    Private GroupWeights() As Double
    Private _pageEnds(1) As Integer
    Private BlockIndices() As Integer
    Private TrialCount As Integer
    Private ReplicateCount As Integer
    Private ClassCount As Integer
    Private ClassWidths() As Double
    Private BinCount As Integer
    Private BinIndices() As Integer
    Private CriticalValue As Double
    Private TestStatistic As Double
    Private FreedomValue As Double
    Private ChiSquare As Double
    Private FStatistic As Double
    Private TStatistic As Double
    Private ColumnMeans() As Double
    Private _totals() As Double
    Private RowMeans() As Double
    Private RowSums() As Double
    Private FittedValues() As Double
    Private PredictedValues() As Double
    Private ObservedSeries() As Double
    Private LagCount As Integer
    Private ResampleCount As Integer
    Private Quantile As Double
    Private Weight As Double
    Private WeightVector() As Double
    Private SkewnessVerdict As String
    Private SelectedRows() As Integer
    Private Effect As Double
    Private BetaValue As Double
    Private GammaValue As Double
    Private LowerCi() As Double
    Private UpperCi() As Double
    Private StdError As Double
    Private MarginOfError As Double
    Private Repetitions As Integer
    Private Coefficient As Double
    ''' <summary>
    ''' The explicit False initializer matches the Boolean default. It runs as part of construction,
    ''' before any other code can read the field.
    ''' </summary>
    Private ShowLegend As Boolean = False
    Private NormalityTest As Grid.NormTestType
    Private NormalityTests() As Grid.NormTestType
    Private NormalityResults() As Grid.NormalityResult
    Private OutlierCount As Integer
    ''' <summary>
    ''' OutlierIndices has bound 1 and so starts with two slots, indices 0 and 1, whatever
    ''' OutlierCount holds. SampleIndices, declared below with the same bound, also starts with two
    ''' slots. Nothing in the declarations ties an array's length to its count field.
    ''' </summary>
    Private OutlierIndices(1) As Integer
    Private ColumnCount As Integer
    Private _pageNumber As Integer
    Private MinSamples As Integer
    Private SampleSize As Integer
    Private PopulationSize As Integer
    Private SampleIndices(1) As Integer
    Private Seed As Integer
    Private _sampleCount As Integer
    ''' <summary>
    ''' Step is a Visual Basic keyword, so the field name must be bracketed. Unqualified references
    ''' must write [Step]; Me.Step works without brackets.
    ''' </summary>
    Private [Step] As Integer
    Private ExportFormat As String
    Private FirstIndex As Integer
    Private LastIndex As Integer
    Private HeaderRows As Integer
    Private FooterRows As Integer
    Private FifthSectionCount As Integer
    Private PictureSectionCount As Integer
    Private RemovedSaleCount As Integer
    Private CaseRowCount As Integer
    Private LevelCodes() As Integer
    Private LevelCount As Integer
    Private MaxLevel As Integer
    Private MinLevel As Integer
    ''' <summary>
    ''' ExtraSettings, ExtraIndices and ExtraOrder are unbounded and start as Nothing. ExtraCount
    ''' starts at 0, so a count of zero and an unallocated array coexist on a new instance.
    ''' </summary>
    Private ExtraSettings() As ReportTypes.CellRecord
    Private ExtraCount As Integer
    Private ExtraRatio As Double
    Private ExtraScale As Double
    Private ExtraIndices() As Integer
    Private ExtraOrder() As Integer
    Private FormTypes() As FENBEFEN.Enums._FormType
    Private FormCode As Integer
    Private ExtraWeight As Double
    Private SmoothedValues() As Double
    Private ScaledValues() As Double
    Private NormalizedValues() As Double
    Private CenteredValues() As Double
    Private RankedValues() As Double
    Private TransformedValues() As Double
    Private RatioBoundary As Factors.RatioBoundaryType
    Private ColumnHeader As String
    Private RowHeader As String
    Private _scaleFactor As Double
    Private SubsetSize As Integer
    Private _ratioType As FENBEFEN.Enums._RatioType
    Private LineCount As Integer
    Private RemovedValues() As Factors.RemovedValueType
    Private RemovedCount As Integer
    Private AnchorRow As Integer
    Private AnchorColumn As Integer
    Private AnchorOffset As Integer
    Private Residuals() As Double
    Private ErrorText As String
    Private ReferenceValue As Double
    Private PanelIndex As Integer
    Private Captions() As String
    Private ColumnWidth As Integer
    Private RowHeight As Integer
    Private RulerNames() As String
    ''' <summary>
    ''' The bound 18 allocates nineteen RulerType elements, indices 0 through 18. A loop written as
    ''' For i = 0 To 18 reaches all of them; 1 To 18 would skip element 0.
    ''' </summary>
    Private _rulers(18) As ReportTypes.RulerType
    Private Index As Integer
    Private _footer As String
    Private Ratio As Double
    Private Sequence As Integer
    Private ScoreMatrix(,) As Double
    Private LoadingMatrix(,) As Double
    Private Loadings() As Double
    Private Eigenvalues() As Double
    Private Scores() As Double
    Private Communalities() As Double
    Private Inertia As Double
    Private ClusterCount As Integer
    ''' <summary>
    ''' SectionLists starts with two elements, indices 0 and 1, while SectionIndex starts at 0. An
    ''' index of 2 or more raises an IndexOutOfRangeException unless the array has been resized
    ''' first.
    ''' </summary>
    Private SectionLists(1) As ReportTypes.SectionListType
    Private SectionWidth As Double
    Private SectionHeight As Double
    Private SectionIndex As Integer
    Private Column As Integer
    Private Row As Integer
    Private Level As Integer
    Private Depth As Integer
    Private Series4Code As Integer
    Private Series5Code As Integer
    Private Phase As Integer
    Private Cycle As Integer
    Private Generation As Integer
    Private HeaderFlag As Integer
    Private Attempt As Integer
    Private Retry As Integer
    Private Delay As Integer
    Private LineFlag As Integer
    Private GridFlag As Integer
    Private BorderFlag As Integer
    Private Score As Integer
    Private Ordinals() As Integer
    Private ShowFooter As Integer
    Private Ceiling As Integer
    Private Floor As Integer
    Private Capacity As Integer
    Private FontFlag As Integer
    Private Minimum As Integer
    Private MarginFlag As Integer
    Private Bias As Integer
    Private AlignFlag As Integer
    Private Flag As Integer
    Private IndentFlag As Integer
    Private Breaks() As Integer
    Private Multiplier As Double
    Private Exponent As Double
    ''' <summary>
    ''' SpInParameters, PlotType, XValues and ZValues start at their defaults. The two arrays stay
    ''' Nothing until a plot series is stored in them.
    ''' </summary>
    Private SpInParameters As ScatterPlots.SpInParmsType
    Private QueryText As String
    Private PlotType As ReportTypes.ScatPlotMakeType
    Private XValues() As Double
    Private _residuals() As Double
    Private ZValues() As Double
    Private GroupRows As Integer
    Private GroupColumns As Integer
    Private Strata As Integer
    Private Sigma As Double
    Private Quota As Integer
    Private Drift As Double
    Private Gain As Double
    Private Loss As Double
    Private CellObjects(,) As Object
    Private RowObjects() As Object
    Private Anchor As Integer
    Private Distance As Double
    Private _sectionState As Integer
    Private Formula As String
    Private _numerators() As Double
    Private DataY() As Double
    Private DataZ() As Double
    Private DataW() As Double
    Private DataV() As Double
    Private DataU() As Double
    Private ChartOptions As ReportTypes.AxisSettingsType
    Private Wedge As Double
    Private TrimPercent As Double
    Private TrimPercentText As String
    Private Coefficients() As Double
    Private ExpressionText As String
    Private Upper As Double
    Private Order As Integer
    Private Group As Integer
    Private Block As Integer
    Private Cell As Integer
    Private Payload As Object
    Private Source As Object
    Private ItemValue As Integer
    Private _chartNote As String
    Private ValueKinds() As DataTypes.ValueType
    Private Lows() As Double
    Private Highs() As Double
    Private Means() As Double
    Private Extent As Integer
    ''' <summary>
    ''' Each of the six label arrays here (FirstSectionLabels, Footers, Notes, Aliases,
    ''' FifthSectionLabels and PictureLabels) has bound 3, so each holds four Strings, indices 0
    ''' through 3. Every entry starts as Nothing rather than an empty string, so string members such
    ''' as Length fail on an unset entry. Concatenation with &amp; treats Nothing as empty.
    ''' </summary>
    Private FirstSectionLabels(3) As String
    Private Footers(3) As String
    Private Notes(3) As String
    Private Aliases(3) As String
    Private FifthSectionLabels(3) As String
    Private PictureLabels(3) As String
    Private Shift As Double
    Private Amounts() As Double
    Private Fraction As Double
    Private Items() As Object
    Private Prefix As String
    Private Quality As Double
    ''' <summary>
    ''' Plots, Parameters, Arguments and the other unbounded arrays down to Abscissas start as
    ''' Nothing. A For Each over one of them throws until it has been assigned, so test for Nothing
    ''' or allocate before looping.
    ''' </summary>
    Private Plots() As ScatterPlots.PlotArrayType
    Private Parameters() As Object
    Private Arguments() As Object
    Private Context As Object
    Private Bandwidth As Double
    Private DistanceMatrix(,) As Double
    Private CorrelationMatrix(,) As Double
    Private ColumnValues() As Double
    Private RowValues() As Double
    Private ProjectionMatrix(,) As Double
    Private LabelGrid(,) As String
    Private Shrinkage As Double
    Private Ranks() As Double
    Private Cells() As Object
    Private Separator As String
    Private OrderIndices() As Integer
    Private Lift As Double
    Private Leverage As Double
    Private Cluster As Integer
    Private TertiaryFactors() As Factors.FactorType
    Private Entries() As Object
    Private Ordinates() As Double
    Private Abscissas() As Double
    ''' <summary>
    ''' Cushion is an ordinary Double that starts at 0.0 like the other numeric fields.
    ''' </summary>
    Private Cushion As Double
End Class
End Namespace
