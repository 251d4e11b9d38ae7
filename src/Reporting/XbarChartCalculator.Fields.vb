' Declares the private instance state of XbarChartCalculator, from scalar numbers and counters to
' arrays, matrices, report records and form references. Only declarations appear here, so every
' field starts at its type's default until a member of the class assigns it. Fixed-size arrays are
' allocated with each instance, while unsized arrays and object references stay Nothing until
' assigned. Because none of the fields is Shared, each calculator object keeps its own copy.
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator
    ''' <summary>
    ''' A Dim at class level makes the field Private, so only members of this class can reach it.
    ''' Numeric fields start at zero.
    ''' </summary>
    Dim Width As Double
    Dim Height As Double
    Dim BreakParms As ReportTypes.BreakParmType
    Dim SectionCount As Integer
    Dim BiasCorrectionFactor As Double
    Dim Thickness As Double
    Dim SecondStageBase As Double
    Dim MinCountC4 As Double
    Dim Load As Double
    Dim NodeCount As Integer
    Dim Stress As Double
    Dim IterationLimit As Integer
    Dim Tolerance As Double
    Dim Moment As Double
    Dim ChiSquareTerm As Double
    Dim ChiSquareSum As Double
    Dim SignificanceLevel As Double
    ''' <summary>
    ''' VB identifiers ignore case, so a field spelled LabelNames would clash with labelnames. The
    ''' leading underscore in _labelNames makes it a separate name, and the two are independent
    ''' arrays.
    ''' </summary>
    Dim LabelNames As String()
    Dim RowCount As Integer
    Dim ColumnCount As Integer
    Dim IncludedCount As Double
    Dim Ratio As Double
    Dim Area As Double
    Dim Inertia As Double
    Dim FlagText As String
    Dim ChiSquareProb As Double
    Dim RebarSpacing As Double
    Dim Offset As Double
    Dim Pressure As Double
    Dim CusumMax As Double
    Dim CusumMin As Double
    ''' <summary>
    ''' VB sizes arrays by upper bound, so Coefficients(25) holds 26 Doubles at indices 0 through
    ''' 25. They are created at 0.0 with each instance rather than left as Nothing.
    ''' </summary>
    Dim Coefficients(25) As Double
    Dim Factor As Double
    Dim FirstStageBase As Double
    Dim Limit As Double
    Dim Capacity As Double
    ''' <summary>
    ''' Results(25) also holds 26 elements, the same length as Coefficients, so indices 0 to 25 are
    ''' valid in both.
    ''' </summary>
    Dim Results(25) As Double
    Dim ChartD3Value As Double
    Dim MinCountD3 As Double
    Dim D3Factor As Double
    Dim Strain As Double
    Dim Curvature As Double
    Dim StepIndex As Integer
    Dim ElementCount As Integer
    ''' <summary>
    ''' Unsized arrays such as ElementIds are Nothing until assigned or ReDim'd. Reading Length or
    ''' an element before that raises a NullReferenceException.
    ''' </summary>
    Dim ElementIds As Integer()
    Dim Ductility As Double
    Dim NodeIds As Integer()
    Dim SupportIds As Integer()
    Dim Mass As Double
    Dim Weight As Double
    Dim Force As Double
    Dim MinCountF1 As Double
    Dim Rotation As Double
    Dim Angle As Double
    Dim Slope As Double
    Dim Precision As Integer
    Dim _errorMessage As String
    ''' <summary>
    ''' The panel reference starts as Nothing, so any member that uses it must run after something
    ''' assigns it.
    ''' </summary>
    Dim _panel As FENBEFEN.PanelFrm
    Dim HeadKind As ReportTypes.HeType
    Dim _rawIndex As Integer
    Dim PointCount As Integer
    Dim LineCount As Integer
    Dim ColumnIndex As Integer
    Dim SegmentCounts As Double()
    Dim SegmentSumSquares As Double()
    Dim SegmentSums As Double()
    Dim PlotInput As ReportTypes.ScatPlotInType
    Dim Groups As Integer()
    Dim GroupIndex As Integer
    Dim Sweep As Integer
    Dim _segmentIndex As Integer
    Dim Repeats As Integer
    Dim Batch As Integer
    Dim LowerLimit As Double
    Dim Clearance As Double
    Dim LoadFactors As Factors.FactorType()
    Dim ResistanceFactors As Factors.FactorType()
    Dim MomentFactors As Factors.FactorType()
    Dim ShearFactors As Factors.FactorType()
    Dim AxialFactors As Factors.FactorType()
    Dim TorsionFactors As Factors.FactorType()
    Dim DeadFactors As Factors.FactorType()
    Dim LiveFactors As Factors.FactorType()
    Dim WindFactors As Factors.FactorType()
    Dim SeismicFactors As Factors.FactorType()
    Dim ThermalFactors As Factors.FactorType()
    Dim CreepFactors As Factors.FactorType()
    Dim ShrinkFactors As Factors.FactorType()
    Dim CombinationFactors As Factors.FactorType()
    Dim Utilization As Double
    Dim Eccentricity As Double
    Dim Priority As Integer
    Dim Spectrum As Double()
    Dim Period As Double()
    Dim Iterations As Integer
    Dim NodeTotal As Integer
    Dim Passes As Integer
    Dim Cycles As Integer
    Dim Title As String
    Dim Bars As Integer()
    Dim Tendons As Integer()
    Dim Rows As Integer
    Dim Columns As Integer
    Dim Nodes As Integer
    Dim Elements As Integer
    Dim Gain As Double
    Dim Decimals As Integer
    Dim PrintMode As MatrixPrinter.MatPrintType
    Dim PrintWidth As Integer
    Dim PageNumber As Integer
    Dim Copies As Integer
    Dim FontSize As Integer
    Dim LineWidth As Integer
    Dim Margin As Integer
    Dim Headers As String()
    Dim Mode As Integer
    Dim Caption As String
    ''' <summary>
    ''' LowerLimit2 is a separate field from LowerLimit, and assigning one leaves the other
    ''' unchanged.
    ''' </summary>
    Dim LowerLimit2 As Double
    Dim Maximum As Double
    Dim FirstRow As Integer
    Dim LastRow As Integer
    Dim FirstColumn As Integer
    Dim LastColumn As Integer
    Dim Flags As Integer
    Dim Channels As Integer
    Dim Stage As Integer
    ''' <summary>
    ''' Step is a reserved word in VB, so the brackets are needed to use it as a field name.
    ''' </summary>
    Dim [Step] As Integer
    Dim IncludedGroups As Integer
    Dim Style As Integer
    Dim Samples As Double()
    Dim Quality As Integer
    Dim Bins As Integer
    Dim Lanes As Integer
    Dim Spans As Integer
    Dim Joints As Integer
    Dim Layers As Integer
    Dim Plies As Integer
    Dim Segments As Integer
    Dim Pockets As Integer
    Dim Holes As Integer
    Dim Ribs As Integer
    Dim Stiffeners As Integer
    Dim Hinges As Integer
    Dim Supports As Integer
    Dim Anchors As Integer
    Dim Piers As Integer
    Dim Footings As Integer
    Dim _gridRows As Integer
    Dim Beams As Integer
    Dim Girders As Integer
    Dim Purlins As Integer
    Dim Braces As Integer
    ''' <summary>
    ''' IsConverged starts as False until a member of the class sets it.
    ''' </summary>
    Dim IsConverged As Boolean
    ''' <summary>
    ''' Faces(2) holds three Integers at indices 0, 1 and 2, all starting at 0.
    ''' </summary>
    Dim Faces(2) As Integer
    Dim Edges As Integer
    Dim GroupTotal As Integer
    Dim LoadIds As Integer()
    Dim MaterialIds As Integer()
    Dim ElementTypes As Integer()
    Dim Revision As Integer
    Dim _labelVarIndex As Integer
    Dim _resultRows As ReportTypes.CellRecord()
    Dim XbarPoints As ChartTypes.Xbartype()
    Dim Names As String()
    Dim Units As String()
    ''' <summary>
    ''' An Object array can hold values of mixed types, so reading a number from it needs a
    ''' conversion when Option Strict is on.
    ''' </summary>
    Dim Values As Object()
    Dim Codes As Integer()
    Dim Alpha As Double
    Dim Beta As Double
    Dim Gamma As Double
    Dim Indexes As Integer()
    Dim Delta As Double
    Dim Epsilon As Double
    Dim Zeta As Double
    Dim Eta As Double
    Dim _parameters As ChartTypes.QCXbarParmsType
    Dim Iteration As Integer
    Dim IsValid As Boolean
    ''' <summary>
    ''' Grid is a two-dimensional array that stays Nothing until allocated. GetUpperBound(0) and
    ''' GetUpperBound(1) then give its row and column limits.
    ''' </summary>
    Dim Grid As Object(,)
    Dim Enabled As Boolean()
    Dim Group As Integer
    Dim Theta As Double
    Dim Kappa As Double
    Dim Lambda As Double
    Dim Tally As Integer
    Dim Weights As Double()
    ''' <summary>
    ''' Two-dimensional Double tables such as ControlLimitTable have no size until assigned or
    ''' ReDim'd. A ReDim Preserve can only change the last dimension.
    ''' </summary>
    Dim ControlLimitTable As Double(,)
    Dim InitialUpperMatrix As Double(,)
    Dim Bias As Double
    Dim Flexibility As Double(,)
    Dim Sigma As Double
    Dim Rho As Double
    Dim Sequence As Integer
    Dim Omega As Double
    Dim Cursor As Integer
    Dim Nu As Double
    Dim Tag As Integer
    Dim Description As String
    Dim _chartLabel As String
    Dim Xi As Double
    Dim _messages As String()
    ''' <summary>
    ''' _rulers(15) gives sixteen slots, indexed 0 to 15, created with each instance.
    ''' </summary>
    Dim _rulers(15) As ReportTypes.RulerType
    Dim Dimension As Integer
    Dim Rank As Integer
    Dim Chi As Double
    Dim Vector As Double()
    Dim Jacobian As Double(,)
    Dim Phi As Double
    Dim Mu As Double
    Dim Hessian As Double(,)
    Dim SdSum As Double
    Dim SdMatrix As Double(,)
    Dim Residual As Double
    Dim Norm As Double
    Dim Variance As Double
    Dim Mean As Double
    Dim Sampling As Integer
    ''' <summary>
    ''' SectionList(1) has exactly two slots, at indices 0 and 1.
    ''' </summary>
    Dim SectionList(1) As ReportTypes.SectionListType
    Dim _rowIndex As Integer
    Dim Extent As Integer
    Dim Span As Integer
    Dim _sigmaTable As Double(,)
    Dim CenterMatrix As Double(,)
    Dim Forces As Double(,)
    Dim Damping As Double
    Dim ScatterPlots As ScatterPlots.ScatterPlotType()
    Dim PlotTitle As String
    Dim PlotBuilder As ReportTypes.ScatPlotMakeType
    Dim CurrentRange As Double
    Dim Abscissa As Double()
    Dim Ordinates As Double()
    Dim Residuals As Double()
    Dim Gradients As Double()
    Dim Orders As Integer()
    Dim Skew As Double
    Dim Kurtosis As Double
    Dim Anchor As Integer
    Dim Pitch As Double
    Dim Connectivity As Integer(,)
    Dim Partition As Integer
    Dim Drift As Double
    Dim Jerk As Double
    Dim Velocity As Double
    Dim Acceleration As Double
    Dim Trace As Double()
    Dim Bulk As Double
    Dim Viscosity As Double
    Dim Conductivity As Double
    Dim Permeability As Double
    Dim ChartCenter As Double
    Dim ChartMean As Double
    Dim Routes As Integer()
    Dim Friction As Double
    Dim Generation As Integer
    Dim CurrentXbar As Double
    Dim Attempts As Integer
    Dim ExtraFactors As Factors.FactorType()
    Dim VarInfo As ImportModels.VarInfoType
    Dim Entries As DataTypes.ValueType()
    Dim Outcomes As DataTypes.ValueType()
    Dim Keys As String()
    Dim Labels As String()
    Dim CurrentValue As Double
    Dim Ceiling As Double
    Dim Bandwidth As Double
    Dim Wavelength As Double
    Dim Frequency As Double
    Dim Amplitude As Double
    Dim Covariance As Double(,)
    Dim Correlation As Double(,)
    Dim Projection As Double(,)
    Dim Sites As Integer
    Dim Buffer As Double()
    Dim Timestep As Double
    Dim Cache As Object()
    Dim Threshold As Integer
    Dim Gradient As Double
    Dim Momentum As Double
    Dim Decay As Double
    Dim Rate As Double
    Dim Options As Object()
    Dim Lower As Double()
    Dim Upper As Double()
    ''' <summary>
    ''' _labelNames is a distinct field from LabelNames above, so filling one does not fill the
    ''' other.
    ''' </summary>
    Dim _labelNames As String()
    Dim Sources As String()
    Dim Path As String
    Dim Scale2 As Double
    Dim Snapshot As Object()
    Dim Baseline As Double
    Dim Quotient As Double
    Dim Basis As Double()
    Dim Cofactors As Double()
    Dim Cant As Double
    ''' <summary>
    ''' Spread(9) holds ten Doubles, indices 0 to 9, all starting at 0.0.
    ''' </summary>
    Dim Spread(9) As Double
    Dim Stagnation As Double
    Dim Reynolds As Double
    Dim Mach As Double
    Dim Steps As Integer
    Dim _chartTitle As String
End Class
End Namespace
