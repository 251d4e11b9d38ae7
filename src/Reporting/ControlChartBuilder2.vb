' Holds the private state of a sealed reporting class that is visible only inside its assembly:
' numeric scalars, counters, strings, one- and two-dimensional arrays, and fields of report,
' chart, factor and import types. Each field is declared with Dim at class level, so each is
' private to the class and starts at its type's default value. Doubles and Integers start at zero,
' Booleans at False, and Strings and unsized arrays at Nothing. Six arrays are created with fixed
' bounds when each instance is constructed, so every instance gets its own copies and code can
' index them without allocating first.
Namespace Reporting
Partial Friend NotInheritable Class ControlChartBuilder2
	''' <summary>
	''' The scalar Double and Integer fields from here on read as zero until something assigns them,
	''' and nothing in their declarations limits their range or fixes a unit.
	''' </summary>
	Dim Width As Double
	Dim Height As Double
	Dim BreakParams As ReportTypes.BreakParmType
	Dim BreakCount As Integer
	Dim Depth As Double
	Dim Thickness As Double
	Dim Area As Double
	Dim Inertia As Double
	Dim Moment As Double
	Dim SectionCount As Integer
	Dim Stress As Double
	Dim ElementCount As Integer
	Dim Load As Double
	Dim Strain As Double
	Dim Ratio As Double
	Dim Factor As Double
	Dim Offset As Double
	''' <summary>
	''' This array and the other arrays declared without bounds are Nothing until they are assigned
	''' or given a size with ReDim, so indexing one or reading its Length before then throws a
	''' NullReferenceException.
	''' </summary>
	Dim LabelNames() As String
	Dim RowCount As Integer
	Dim ColumnCount As Integer
	Dim MinValue As Double
	Dim MaxValue As Double
	Dim StepSize As Double
	Dim Tolerance As Double
	''' <summary>
	''' String fields start as Nothing, so calling an instance member such as Length or Trim on one
	''' before assignment throws, while Len and String.IsNullOrEmpty accept Nothing.
	''' </summary>
	Dim FilePath As String
	Dim Mean As Double
	Dim Variance As Double
	Dim Deviation As Double
	Dim Correlation As Double
	Dim Intercept As Double
	Dim Slope As Double
	''' <summary>
	''' New Double(25) sets the upper bound, not the count, so the array has 26 zeroed elements
	''' indexed 0 to 25; a ReDim without Preserve would replace them with zeros.
	''' </summary>
	Dim XValues() As Double = New Double(25) {}
	Dim Alpha As Double
	Dim Beta As Double
	Dim Gamma As Double
	Dim Delta As Double
	''' <summary>
	''' The array has the same bounds as XValues, so any index from 0 to 25 is valid in both arrays.
	''' </summary>
	Dim YValues() As Double = New Double(25) {}
	Dim Epsilon As Double
	Dim Sigma As Double
	Dim Lambda As Double
	Dim Omega As Double
	Dim Rho As Double
	Dim IterationCount As Integer
	Dim MaxIterations As Integer
	''' <summary>
	''' Integer() after the name declares the same one-dimensional array type as the () after
	''' LeftIndices and RightIndices, and like them it starts as Nothing.
	''' </summary>
	Dim IndexMap As Integer()
	Dim Pressure As Double
	Dim LeftIndices() As Integer
	Dim RightIndices() As Integer
	Dim Temperature As Double
	Dim Density As Double
	Dim Velocity As Double
	Dim Mass As Double
	Dim Force As Double
	Dim Torque As Double
	Dim Weight As Double
	Dim _firstRow As Integer
	Dim EndIndex As Integer
	Dim _errorMessage As String
	Dim _panel As FENBEFEN.PanelFrm
	Dim HeadingInfo As ReportTypes.HeType
	Dim PageNumber As Integer
	Dim LineCount As Integer
	Dim ColumnWidth As Integer
	Dim RowHeight As Integer
	Dim ScatterX() As Double
	Dim ScatterY() As Double
	Dim ScatterZ() As Double
	Dim ScatterInput As ReportTypes.ScatPlotInType
	Dim GroupIds() As Integer
	Dim GroupCount As Integer
	Dim SampleCount As Integer
	Dim TrialCount As Integer
	Dim ReplicateCount As Integer
	Dim _lastRow As Integer
	Dim SeriesCount As Integer
	Dim ScaleX As Double
	Dim ScaleY As Double
	Dim PrimaryFactors() As Factors.FactorType
	Dim SecondaryFactors() As Factors.FactorType
	Dim TertiaryFactors() As Factors.FactorType
	Dim QuaternaryFactors() As Factors.FactorType
	Dim FixedFactors() As Factors.FactorType
	Dim RandomFactors() As Factors.FactorType
	Dim NestedFactors() As Factors.FactorType
	Dim CrossFactors() As Factors.FactorType
	Dim BlockFactors() As Factors.FactorType
	Dim SplitFactors() As Factors.FactorType
	Dim PooledFactors() As Factors.FactorType
	Dim WeightFactors() As Factors.FactorType
	Dim LevelFactors() As Factors.FactorType
	Dim ExtraFactors() As Factors.FactorType
	Dim Coefficient As Double
	Dim Exponent As Double
	Dim Precision As Integer
	Dim LowerBounds() As Double
	Dim UpperBounds() As Double
	Dim RowIndex As Integer
	Dim ColumnIndex As Integer
	Dim LevelIndex As Integer
	Dim CellIndex As Integer
	Dim Caption As String
	Dim RankOrder() As Integer
	Dim PermutationIndex() As Integer
	Dim MinRows As Integer
	Dim MaxRows As Integer
	Dim MinColumns As Integer
	Dim MaxColumns As Integer
	Dim Threshold As Double
	Dim SelectedIndex As Integer
	Dim MatrixPrintMode As MatrixPrinter.MatPrintType
	Dim PrintWidth As Integer
	Dim PrintHeight As Integer
	Dim Decimals As Integer
	Dim ReportLines As Integer
	Dim Margin As Integer
	Dim Padding As Integer
	Dim HeaderLabels() As String
	Dim OptionCode As Integer
	Dim Notes As String
	Dim Lower As Double
	Dim Upper As Double
	Dim Rank As Integer
	Dim Order As Integer
	Dim Position As Integer
	Dim Slot As Integer
	Dim Bucket As Integer
	Dim Bin As Integer
	Dim Level As Integer
	Dim Stage As Integer
	Dim Cycle As Integer
	''' <summary>
	''' The brackets let the VB keyword Step serve as a field name; code refers to the field as
	''' Step.
	''' </summary>
	Dim [Step] As Integer
	Dim Weights() As Double
	Dim Quota As Integer
	Dim Capacity As Integer
	Dim Sequence As Integer
	Dim Anchor As Integer
	Dim StartOffset As Integer
	Dim Limit As Integer
	Dim Pivot As Integer
	Dim Span As Integer
	Dim Gap As Integer
	Dim ColumnSpan As Integer
	Dim Group As Integer
	Dim Batch As Integer
	Dim Partition As Integer
	Dim Segment As Integer
	Dim Chunk As Integer
	Dim Tier As Integer
	Dim Rung As Integer
	Dim _selectedColumn As Integer
	Dim Lane As Integer
	Dim RowOffset As Integer
	Dim Slice As Integer
	Dim Band As Integer
	Dim IsActive As Boolean
	''' <summary>
	''' The bound 2 gives three zeroed elements, indexed 0 to 2, allocated with each instance.
	''' </summary>
	Dim Ordinals(2) As Integer
	Dim Magnitude As Integer
	Dim Repeat As Integer
	Dim Pattern() As Integer
	Dim Ranks() As Integer
	Dim Groups() As Integer
	Dim Total As Integer
	Dim _labelVarIndex As Integer
	Dim Items() As ReportTypes.CellRecord
	Dim XbarTypes() As ChartTypes.Xbartype
	Dim Names() As String
	Dim _pointNotes() As String
	''' <summary>
	''' Object arrays such as this one, Payload, Results, Outputs and Extras box any value type
	''' stored in them, so reading a number back needs a conversion.
	''' </summary>
	Dim Tags() As Object
	Dim Dimensions() As Integer
	Dim Sum As Double
	Dim SumSquares As Double
	Dim Cross As Double
	Dim Counts() As Integer
	Dim Lead As Double
	Dim Trail As Double
	Dim Spread As Double
	Dim Skew As Double
	Dim _chartParams As ChartTypes.QCXbarParmsType
	Dim Mode As Integer
	Dim IsValid As Boolean
	''' <summary>
	''' The array is two-dimensional and unsized, so it needs a ReDim with both bounds, for example
	''' ReDim Matrix(3, 4) for 4 by 5 cells, before any element can be set.
	''' </summary>
	Dim Matrix(,) As Object
	Dim Flags() As Boolean
	Dim Iterations As Integer
	Dim Confidence As Double
	Dim Bias As Double
	Dim Scale As Double
	Dim Shift As Double
	''' <summary>
	''' Variant is a reserved word in VB, so the brackets are needed to use it as an Integer field
	''' name; Option and Decimal below are bracketed for the same reason.
	''' </summary>
	Dim [Variant] As Integer
	Dim Values() As Double
	Dim GridA(,) As Double
	Dim _correlationMatrix(,) As Double
	Dim Ceiling As Double
	Dim GridC(,) As Double
	Dim Floor As Double
	Dim UpperLimit As Double
	Dim Code As Integer
	Dim Efficiency As Double
	Dim Index As Integer
	Dim Fraction As Double
	Dim [Option] As Integer
	Dim Label As String
	Dim Suffix As String
	Dim Residual As Double
	Dim Categories() As String
	''' <summary>
	''' The bound 15 gives sixteen RulerType elements, indexed 0 to 15, each at that type's default
	''' value.
	''' </summary>
	Dim _rulers(15) As ReportTypes.RulerType
	Dim [Decimal] As Integer
	Dim Digits As Integer
	Dim Spacing As Double
	Dim Spacings() As Double
	Dim GridD(,) As Double
	Dim Ordinate As Double
	Dim Abscissa As Double
	Dim GridE(,) As Double
	Dim Gradient As Double
	Dim GridF(,) As Double
	Dim Baseline As Double
	Dim Damping As Double
	Dim Stiffness As Double
	Dim Compliance As Double
	Dim ZoneCount As Integer
	''' <summary>
	''' The bound 1 gives exactly two elements, indexes 0 and 1.
	''' </summary>
	Dim Sections(1) As ReportTypes.SectionListType
	Dim Phase As Integer
	Dim Turn As Integer
	Dim Generation As Integer
	Dim GridG(,) As Double
	Dim GridH(,) As Double
	Dim GridI(,) As Double
	Dim Kurtosis As Double
	Dim ScatterPlots() As ScatterPlots.ScatterPlotType
	Dim PlotTitle As String
	Dim ScatterMaker As ReportTypes.ScatPlotMakeType
	Dim Sample As Double
	Dim Buffer1() As Double
	Dim Buffer2() As Double
	Dim Buffer3() As Double
	Dim Buffer4() As Double
	Dim Buckets() As Integer
	Dim Bandwidth As Double
	Dim Smoothing As Double
	Dim _columnIndex As Integer
	Dim Resolution As Double
	''' <summary>
	''' This field is the only two-dimensional Integer array here; the other grids hold Doubles or
	''' Objects, and all of them start as Nothing.
	''' </summary>
	Dim IndexGrid(,) As Integer
	Dim LayerCount As Integer
	Dim Quantile As Double
	Dim Percentile As Double
	Dim Median As Double
	Dim Dispersion As Double
	Dim Profile() As Double
	Dim _decayRate As Double
	Dim Impulse As Double
	Dim Momentum As Double
	Dim Pulse As Double
	Dim Drift As Double
	Dim Vibration As Double
	Dim Periods() As Integer
	Dim Frequency As Double
	Dim Cycles As Integer
	Dim Amplitude As Double
	Dim Harmonic As Integer
	Dim AuxFactors() As Factors.FactorType
	Dim VarInfo As ImportModels.VarInfoType
	Dim ValueEntries() As DataTypes.ValueType
	Dim Entries() As DataTypes.ValueType
	Dim Headers() As String
	Dim Footers() As String
	Dim Peak As Double
	Dim Trough As Double
	Dim Overshoot As Double
	Dim Undershoot As Double
	Dim Rise As Double
	Dim Fall As Double
	Dim GridJ(,) As Double
	Dim GridK(,) As Double
	Dim GridL(,) As Double
	Dim Revision As Integer
	Dim Residuals() As Double
	Dim Gain As Double
	Dim Payload() As Object
	Dim Version As Integer
	Dim Reserve As Double
	Dim Clearance As Double
	Dim Headroom As Double
	Dim Excess As Double
	Dim Results() As Object
	Dim Outputs() As Object
	Dim Forces() As Double
	Dim Moments() As Double
	Dim Keys() As String
	Dim Aliases() As String
	Dim Sheet As String
	Dim Quotient As Double
	Dim Extras() As Object
	Dim Extent As Double
	Dim Reach As Double
	Dim Vector() As Double
	Dim Vector2() As Double
	Dim Rate As Double
	''' <summary>
	''' The bound 9 gives ten Doubles, indexed 0 to 9, all zero at construction.
	''' </summary>
	Dim Series(9) As Double
	Dim Scatter As Double
	Dim Tension As Double
	Dim Shear As Double
	Dim Tag As Integer
	''' <summary>
	''' Comment is an ordinary String field: only an apostrophe or REM starts a VB comment, so the
	''' name has no special meaning here.
	''' </summary>
	Dim Comment As String
	Dim Ordinal As Integer
	Dim Reference As Integer
End Class
End Namespace
