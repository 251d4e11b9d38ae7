Namespace Reporting
    Partial Friend NotInheritable Class ChartCalculator
        ''' <summary>
        ''' Every field here is private instance state that the other partial files of this class
        ''' can reach, so each ChartCalculator keeps its own copy. Nothing here resets a field
        ''' between runs: a value left by one routine is still there for the next unless that code
        ''' overwrites it. Numbers start at 0 and Booleans at False.
        ''' </summary>
        Private BeamWidth As Double
        Private BeamDepth As Double
        ''' <summary>
        ''' Assigning a value to this field copies it when ReportTypes.BreakParmType is a structure,
        ''' and shares one object when it is a class, so changes made through another variable show
        ''' up here only in the class case. The same holds for every field below whose type comes
        ''' from ReportTypes, ChartTypes, MatrixPrinter, ImportModels or FENBEFEN.
        ''' </summary>
        Private BreakParameters As ReportTypes.BreakParmType
        Private FlangeCount As Integer
        Private FlangeThickness As Double
        Private PreviousSumA As Double
        Private PreviousSumB As Double
        Private AdjustedValue As Double
        Private PlateThickness As Double
        Private PlateCount As Integer
        Private CenterLine As Double
        Private LoadCaseCount As Integer
        Private LoadMagnitude As Double
        Private ConcreteStrength As Double
        Private SteelYield As Double
        Private AxialForce As Double
        Private ShearForce As Double
        ''' <summary>
        ''' Arrays declared with empty parentheses start as Nothing. Reading their Length, UBound or
        ''' any element before a ReDim throws.
        ''' </summary>
        Private ComponentNames() As String
        Private NodeCount As Integer
        Private ElementCount As Integer
        Private MomentX As Double
        Private MomentY As Double
        Private Deflection As Double
        Private Rotation As Double
        ''' <summary>
        ''' String fields start as Nothing, not as an empty string. Calling a member such as Length
        ''' or Trim on one before it is assigned throws, although VB string comparison and
        ''' concatenation treat Nothing as empty.
        ''' </summary>
        Private ProjectTitle As String
        ''' <summary>
        ''' MinX, MinY, MaxX and MaxY all start at 0, not at Double.MaxValue or Double.MinValue. A
        ''' first comparison against them therefore sees 0 unless they are set first. For example,
        ''' with data values 3 and 5, a running minimum that starts from MinX stays at 0.
        ''' </summary>
        Private MinX As Double
        Private MinY As Double
        Private MaxX As Double
        Private MaxY As Double
        Private OriginX As Double
        Private OriginY As Double
        ''' <summary>
        ''' VB array bounds are upper indices, not lengths: this array starts with 26 elements,
        ''' indexed 0 to 25. Loops over it should run to UBound, not to 26.
        ''' </summary>
        Private LowerBoundCoeffs(25) As Double
        Private LowerLimitBase As Double
        Private SampleFactor As Double
        ''' <summary>
        ''' A Double left at 0 does not throw when it is used as a divisor. The result is Infinity
        ''' or NaN, and that value then spreads through later arithmetic without any error being
        ''' raised.
        ''' </summary>
        Private ScaleFactor As Double
        Private Clearance As Double
        ''' <summary>
        ''' This array has the same 0 to 25 range as LowerBoundCoeffs. Code that walks both with one
        ''' index depends on their bounds staying equal.
        ''' </summary>
        Private LowerFactorArray(25) As Double
        Private D3Multiplier As Double
        Private DampingRatio As Double
        Private Stiffness As Double
        Private Mass As Double
        Private Period As Double
        Private IterationCount As Integer
        ''' <summary>
        ''' While MaxIterations is still 0, a loop such as For i = 1 To MaxIterations makes no
        ''' passes at all.
        ''' </summary>
        Private MaxIterations As Integer
        ''' <summary>
        ''' ReDim ElementConnectivity(n) gives n + 1 zeroed elements and discards any earlier
        ''' contents. ReDim Preserve keeps the existing elements instead.
        ''' </summary>
        Private ElementConnectivity() As Integer
        Private Pressure As Double
        Private NodeIndices() As Integer
        Private ElementIndices() As Integer
        Private Eccentricity As Double
        Private Curvature As Double
        Private F1Multiplier As Double
        Private CrackWidth As Double
        Private Settlement As Double
        Private PrimaryOffset As Double
        Private SecondaryOffset As Double
        Private SectionIndex As Integer
        Private MemberIndex As Integer
        ''' <summary>
        ''' ErrorMessage and LastMessage are separate fields. Setting one leaves any earlier text in
        ''' the other in place.
        ''' </summary>
        Private ErrorMessage As String
        Private Panel As FENBEFEN.PanelFrm
        Private SectionElement As ReportTypes.HeType
        Private RowCount As Integer
        Private ColumnCount As Integer
        Private SelectedIndex As Integer
        Private PrintCount As Integer
        ''' <summary>
        ''' ForceValues, MomentValues and DisplacementValues are each ReDim'd on their own. Nothing
        ''' here keeps their bounds equal, so reading all three with one index depends on the code
        ''' that sizes them.
        ''' </summary>
        Private ForceValues() As Double
        Private MomentValues() As Double
        Private DisplacementValues() As Double
        Private PlotInput As ReportTypes.ScatPlotInType
        Private PointIndices() As Integer
        Private PlotPointCount As Integer
        Private GridSize As Integer
        Private CurrentIndex As Integer
        Private AxisCount As Integer
        Private EndRow As Integer
        Private LabelCount As Integer
        Private XAxisScale As Double
        Private YAxisScale As Double
        ''' <summary>
        ''' Each of these Factors.FactorType arrays, and CombinedFactors further down, is a separate
        ''' reference. After LoadFactors = PrimaryFactors, both names point at one array, so an
        ''' element change made through either one shows in both. A later ReDim of either name gives
        ''' that name a new array and breaks the link.
        ''' </summary>
        Private PrimaryFactors() As Factors.FactorType
        Private SecondaryFactors() As Factors.FactorType
        Private TertiaryFactors() As Factors.FactorType
        Private ResistanceFactors() As Factors.FactorType
        Private LoadFactors() As Factors.FactorType
        Private ServiceFactors() As Factors.FactorType
        Private StrengthFactors() As Factors.FactorType
        Private ExtremeFactors() As Factors.FactorType
        Private FatigueFactors() As Factors.FactorType
        Private SeismicFactors() As Factors.FactorType
        Private ThermalFactors() As Factors.FactorType
        Private CreepFactors() As Factors.FactorType
        Private ShrinkageFactors() As Factors.FactorType
        Private DurabilityFactors() As Factors.FactorType
        Private PartialSafetyFactor As Double
        Private LoadCombinationFactor As Double
        Private CombinationCount As Integer
        ''' <summary>
        ''' Xcoordinates and Ycoordinates are sized independently. A point's X and Y line up only if
        ''' both arrays were ReDim'd to the same upper bound, for example both to 9 for ten points.
        ''' </summary>
        Private Xcoordinates() As Double
        Private Ycoordinates() As Double
        Private HeaderRows As Integer
        Private FooterRows As Integer
        Private ColumnWidth As Integer
        Private LineCount As Integer
        Private OutputFormat As String
        Private RebarIndices() As Integer
        Private StirrupIndices() As Integer
        Private BarDiameterIndex As Integer
        Private SpacingIndex As Integer
        Private CoverIndex As Integer
        Private LayerIndex As Integer
        Private Spacing As Double
        Private SectionCode As Integer
        Private MaterialPrint As MatrixPrinter.MatPrintType
        Private PrintPage As Integer
        Private PrintLines As Integer
        Private PrintColumns As Integer
        Private DisplayCount As Integer
        Private TotalPages As Integer
        Private PageIndex As Integer
        ''' <summary>
        ''' MaterialCount is not tied to the size of MaterialNames. After ReDim MaterialNames(4) the
        ''' array has five slots, while MaterialCount keeps whatever value it was last given.
        ''' </summary>
        Private MaterialNames() As String
        Private MaterialCount As Integer
        Private LastMessage As String
        Private EffectiveWidth As Double
        Private EffectiveDepth As Double
        Private ReinforcementCount As Integer
        Private BarCount As Integer
        Private StirrupCount As Integer
        Private SpliceCount As Integer
        Private AnchorCount As Integer
        Private HookCount As Integer
        Private BendCount As Integer
        Private CutCount As Integer
        Private WeldCount As Integer
        Private BoltCount As Integer
        Private ShearCapacity() As Double
        Private GirderCount As Integer
        Private BraceCount As Integer
        Private FrameCount As Integer
        Private BayCount As Integer
        Private StoreyCount As Integer
        Private SpanCount As Integer
        Private PierCount As Integer
        Private AbutmentCount As Integer
        Private SupportCount As Integer
        Private HingeCount As Integer
        Private JointCount As Integer
        Private RestraintCount As Integer
        Private DofCount As Integer
        Private EquationCount As Integer
        Private SolverIterations As Integer
        Private ConvergenceCode As Integer
        Private FailureCount As Integer
        Private WarningCount As Integer
        Private ErrorCount As Integer
        Private InfoCount As Integer
        Private RevisionCount As Integer
        Private VersionNumber As Integer
        Private IncludeCurrent As Boolean
        ''' <summary>
        ''' This array starts with three entries, indices 0 to 2.
        ''' </summary>
        Private SegmentRows(2) As Integer
        Private SortKey As Integer
        Private FilterIndex As Integer
        Private GroupIndices() As Integer
        Private TypeIndices() As Integer
        Private StatusCodes() As Integer
        Private SelectedRow As Integer
        Private LabelVarIndex As Integer
        ''' <summary>
        ''' After a ReDim, each element of ResultItems or Bars is Nothing if its type is a class, or
        ''' a zeroed value if it is a structure. In the class case an element must be created before
        ''' its members are set.
        ''' </summary>
        Private ResultItems() As ReportTypes.CellRecord
        Private Bars() As ChartTypes.Xbartype
        Private ColumnHeaders() As String
        Private Footers() As String
        ''' <summary>
        ''' Elements are Object, so any number stored here is boxed, and each element is Nothing
        ''' right after a ReDim. Reading an element into a typed variable needs a conversion such as
        ''' CDbl.
        ''' </summary>
        Private CellValues() As Object
        Private TableIndices() As Integer
        Private LoadTotal As Double
        Private ResultTotal As Double
        Private LowerBarValue As Double
        Private BoltGroupIndices() As Integer
        Private PeakStress As Double
        Private MinStress As Double
        Private AverageStress As Double
        Private StressRange As Double
        Private Parameters As ChartTypes.QCXbarParmsType
        Private IterationLimit As Integer
        Private FirstRowFlag As Boolean
        ''' <summary>
        ''' Two-dimensional arrays declared as (,) also start as Nothing. ReDim must set both bounds
        ''' before use, and ReDim Preserve can change only the last one.
        ''' </summary>
        Private CellGrid(,) As Object
        ''' <summary>
        ''' After a ReDim every element is False. A ReDim Preserve to a larger upper bound adds
        ''' False entries at the end and keeps the earlier ones.
        ''' </summary>
        Private VisibleFlags() As Boolean
        Private ExportCount As Integer
        Private AngleX As Double
        Private AngleY As Double
        Private AngleZ As Double
        Private MinBoundBottom As Double
        Private ZoneCount As Integer
        Private ZoneValues() As Double
        ''' <summary>
        ''' CenterTable and CenterTableAlt are two independent arrays. Writing to one never changes
        ''' the other unless one has been assigned to the other, in which case both names share a
        ''' single array.
        ''' </summary>
        Private CenterTable(,) As Double
        Private Transform(,) As Double
        Private BearingCapacity As Double
        Private DampingMatrix(,) As Double
        Private CoreRadius As Double
        Private OuterRadius As Double
        Private RingCount As Integer
        Private WallFriction As Double
        Private RoughnessCode As Integer
        Private DrillDepth As Double
        Private LayerTotal As Integer
        Private InputPath As String
        Private OutputPath As String
        Private Mu As Double
        Private WarningMessages() As String
        ''' <summary>
        ''' This array starts with 16 ruler slots, indexed 0 to 15. RulerCount is kept separately,
        ''' so the array's length does not show how many slots are in use.
        ''' </summary>
        Private _rulers(15) As ReportTypes.RulerType
        ''' <summary>
        ''' Nothing ties RulerCount to the size of _rulers. With the array's 16 slots, writing to
        ''' index 16 (the seventeenth ruler) without a ReDim Preserve throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Private RulerCount As Integer
        Private SectionRows As Integer
        Private ShearArea As Double
        Private SectionWidths() As Double
        Private CenterTableAlt(,) As Double
        Private Inertia As Double
        Private MinBoundBottomAlt As Double
        Private ShearDistribution(,) As Double
        Private CentroidY As Double
        Private CentroidDistance(,) As Double
        Private TorsionalConstant As Double
        Private WarpingConstant As Double
        Private PlasticModulus As Double
        Private ElasticModulus As Double
        ''' <summary>
        ''' SectionList has only indices 0 and 1, so a third entry at index 2 needs a ReDim Preserve
        ''' first; otherwise the write throws IndexOutOfRangeException.
        ''' </summary>
        Private SectionListCount As Integer
        ''' <summary>
        ''' This array starts with two entries, indices 0 and 1. SectionListCount is kept separately
        ''' from that length.
        ''' </summary>
        Private SectionList(1) As ReportTypes.SectionListType
        Private LayoutRows As Integer
        Private LayoutColumns As Integer
        Private LayoutSpacing As Integer
        Private SigmaFactorTable(,) As Double
        Private GridWeights(,) As Double
        Private GridResults(,) As Double
        Private ResultScale As Double
        ''' <summary>
        ''' The Global prefix starts the type lookup at the root namespace. The path
        ''' Reporting.ScatterPlots is read from there, not from any name in scope here, such as this
        ''' field, which is also called ScatterPlots.
        ''' </summary>
        Private ScatterPlots() As Global.Reporting.ScatterPlots.ScatterPlotType
        Private PlotTitle As String
        Private PlotMaker As ReportTypes.ScatPlotMakeType
        Private PlotScale As Double
        ''' <summary>
        ''' PlotXValues, PlotYValues, PlotZValues, PlotWeights and PlotIndices are five independent
        ''' arrays. Treating entry i of each as one point holds only while all five share the same
        ''' upper bound.
        ''' </summary>
        Private PlotXValues() As Double
        Private PlotYValues() As Double
        Private PlotZValues() As Double
        Private PlotWeights() As Double
        Private PlotIndices() As Integer
        Private PlotMinimum As Double
        Private PlotMaximum As Double
        Private ColumnIndex As Integer
        Private PlotOffset As Double
        Private PlotGridIndices(,) As Integer
        Private PlotStep As Integer
        Private Ductility As Double
        Private CompressiveStrength As Double
        Private TensileStrength As Double
        Private CreepCoefficient As Double
        Private LoadHistory() As Double
        Private YieldMoment As Double
        Private PlasticMoment As Double
        Private CrackMoment As Double
        Private IntegrationPoints As Integer
        Private ShearCentre As Double
        Private LoadEccentricity As Double
        Private BendingStiffness As Double
        Private ReinforcementIndices() As Integer
        Private AxialStiffness As Double
        Private AxialCount As Integer
        Private TransverseStress As Double
        Private GeometryCode As Integer
        Private CombinedFactors() As Factors.FactorType
        Private VariableInfo As ImportModels.VarInfoType
        ''' <summary>
        ''' ValueType here is DataTypes.ValueType, as written, and not System.ValueType.
        ''' </summary>
        Private ValueEntries() As DataTypes.ValueType
        Private ValueRecords() As DataTypes.ValueType
        Private ElementLabels() As String
        Private NodeLabels() As String
        Private CoefficientA As Double
        Private CoefficientB As Double
        Private CoefficientC As Double
        Private CoefficientD As Double
        Private CoefficientE As Double
        Private CoefficientF As Double
        ''' <summary>
        ''' Assigning one of these matrices to another, such as StiffnessInverse = InfluenceMatrix,
        ''' copies only the reference. Both names then edit the same elements until one of them is
        ''' ReDim'd.
        ''' </summary>
        Private InfluenceMatrix(,) As Double
        Private StiffnessInverse(,) As Double
        Private FlexibilityMatrix(,) As Double
        ''' <summary>
        ''' MatrixOrder is not linked to the bounds of the matrices above. ReDim M(2, 2) makes a 3
        ''' by 3 array, so an order of 3 matches upper bound 2, not 3.
        ''' </summary>
        Private MatrixOrder As Integer
        Private RightHandSide() As Double
        Private ResidualNorm As Double
        Private SolverData() As Object
        Private SolverStatus As Integer
        ''' <summary>
        ''' While ToleranceLimit is still 0, no nonnegative value is less than it, so a strict
        ''' less-than test against it cannot succeed.
        ''' </summary>
        Private ToleranceLimit As Double
        Private ConvergenceRatio As Double
        Private RelaxationFactor As Double
        Private DampingCoefficient As Double
        Private ExtraData() As Object
        Private AuxData() As Object
        Private LowerBounds() As Double
        Private UpperBounds() As Double
        Private FieldNames() As String
        Private ParamNames() As String
        Private RunTag As String
        Private LoadScale As Double
        Private ResultData() As Object
        Private BoundTrackTop As Double
        Private BoundTrackBottom As Double
        ''' <summary>
        ''' BendingMoments, Strains and LoadHistory are sized separately from one another and from
        ''' DeflectionProfile, whose fixed upper bound is 9.
        ''' </summary>
        Private BendingMoments() As Double
        Private Strains() As Double
        Private AxialRatio As Double
        ''' <summary>
        ''' This array starts with ten points, indexed 0 to 9.
        ''' </summary>
        Private DeflectionProfile(9) As Double
        Private CrackWidthLimit As Double
        Private SlipFactor As Double
        Private BoundaryOffset As Double
        Private ResultCode As Integer
        Private LabelFormat As String
        ''' <summary>
        ''' GroupTotal and RecordCount are Integers. A sum that passes 2,147,483,647 raises
        ''' OverflowException unless integer overflow checks are turned off for the project.
        ''' </summary>
        Private GroupTotal As Integer
        ''' <summary>
        ''' No ReDim of any array here updates RecordCount. After ReDim ValueRecords(9) there are
        ''' ten slots, whatever value RecordCount holds.
        ''' </summary>
        Private RecordCount As Integer
    End Class
End Namespace
