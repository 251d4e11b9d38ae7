' Holds the per-instance state of a reporting analysis object as private fields: numbers, text,
' arrays, matrices and structured report and chart values. The constructor gives six of the arrays
' a fixed starting size. Every scalar field starts at its type's default when an object is
' created: zero for Double and Integer, False for Boolean and Nothing for String. Array fields not
' sized in the constructor stay Nothing until they are dimensioned or assigned, so indexing one
' first raises a NullReferenceException. No field is Shared, so each instance keeps its own copy
' of all of this state.
Namespace Reporting
    Partial Friend NotInheritable Class CapabilityAnalyzer
        ''' <summary>
        ''' These Double fields have no initializer, so each reads as 0.0 until assigned; dividing
        ''' by one before it is set gives Infinity or NaN rather than an exception, because Double
        ''' division by zero does not throw.
        ''' </summary>
        Private WidthA As Double
        Private WidthB As Double
        Private BreakParm As ReportTypes.BreakParmType
        Private SectionCount As Integer
        Private Depth As Double
        Private Thickness As Double
        Private Span As Double
        Private LoadFactor As Double
        Private YieldStress As Double
        ''' <summary>
        ''' Integer counts like this start at 0, and unlike the Double fields, integer division by
        ''' an unset count raises DivideByZeroException.
        ''' </summary>
        Private NodeCount As Integer
        Private Modulus As Double
        Private BarCount As Integer
        Private Area As Double
        Private Inertia As Double
        Private Moment As Double
        Private Shear As Double
        Private Axial As Double
        ''' <summary>
        ''' The empty parentheses declare an array reference with no elements; it is Nothing until
        ''' ReDim or an assignment gives it a size.
        ''' </summary>
        Private ItemNames() As String
        Private RowIndex As Integer
        Private ColumnIndex As Integer
        Private Stiffness As Double
        Private Ratio As Double
        Private Deflection As Double
        Private Temperature As Double
        Private ReportTitle As String
        Private Pressure As Double
        Private Density As Double
        Private Weight As Double
        Private Height As Double
        Private Length As Double
        Private Width As Double
        ''' <summary>
        ''' The constructor sizes this array to 26 elements, indices 0 through 25, because a ReDim
        ''' bound is the upper index rather than a count.
        ''' </summary>
        Private Coordinates() As Double
        Private Offset As Double
        Private Eccentricity As Double
        Private Curvature As Double
        Private Slope As Double
        ''' <summary>
        ''' The constructor also sizes this array to 26 elements, indices 0 through 25, each
        ''' starting at 0.0.
        ''' </summary>
        Private Forces() As Double
        Private Twist As Double
        Private Strain As Double
        Private Damping As Double
        Private Frequency As Double
        Private Velocity As Double
        Private PointCount As Integer
        Private LayerCount As Integer
        Private LayerIndices() As Integer
        Private Clearance As Double
        Private GroupIndices() As Integer
        Private SupportIndices() As Integer
        Private Elongation As Double
        Private Spacing As Double
        Private Pitch As Double
        Private Gap As Double
        Private Ductility As Double
        Private Fatigue As Double
        Private Hardness As Double
        Private StepCount As Integer
        Private FileName As String
        Private _panel As FENBEFEN.PanelFrm
        Private HeightKind As ReportTypes.HeType
        Private ColumnNumber As Integer
        Private RowNumber As Integer
        Private PageNumber As Integer
        Private CopyCount As Integer
        Private LeftValues() As Double
        Private RightValues() As Double
        Private CenterValues() As Double
        Private ScatterInput As ReportTypes.ScatPlotInType
        Private MarkerIndices() As Integer
        Private SeriesCount As Integer
        Private TableRows As Integer
        Private TableColumns As Integer
        Private FirstIndex As Integer
        Private LastIndex As Integer
        Private MinValue As Double
        Private MaxValue As Double
        ''' <summary>
        ''' PrimaryFactors, FactorSet2 through FactorSet14 and FactorSet15 further down make fifteen
        ''' Factors.FactorType arrays. The constructor sizes none of them, so each is Nothing until
        ''' assigned.
        ''' </summary>
        Private PrimaryFactors() As Factors.FactorType
        Private FactorSet2() As Factors.FactorType
        Private FactorSet3() As Factors.FactorType
        Private FactorSet4() As Factors.FactorType
        Private FactorSet5() As Factors.FactorType
        Private FactorSet6() As Factors.FactorType
        Private FactorSet7() As Factors.FactorType
        Private FactorSet8() As Factors.FactorType
        Private FactorSet9() As Factors.FactorType
        Private FactorSet10() As Factors.FactorType
        Private FactorSet11() As Factors.FactorType
        Private FactorSet12() As Factors.FactorType
        Private FactorSet13() As Factors.FactorType
        Private FactorSet14() As Factors.FactorType
        Private Bending As Double
        Private Shrinkage As Double
        Private ItemCount As Integer
        Private Samples() As Double
        Private Weights() As Double
        Private MinCount As Integer
        Private MaxCount As Integer
        Private StartRow As Integer
        Private EndRow As Integer
        Private Label As String
        Private Sequence() As Integer
        Private Ranks() As Integer
        Private Total As Integer
        Private Remainder As Integer
        Private Index As Integer
        Private Counter As Integer
        Private Cost As Double
        Private Flag As Integer
        Private PrintMode As MatrixPrinter.MatPrintType
        Private Code As Integer
        Private Version As Integer
        Private Status As Integer
        Private Mode As Integer
        ''' <summary>
        ''' The brackets let the reserved word Option serve as a field name, and unqualified
        ''' references to it need the same brackets.
        ''' </summary>
        Private [Option] As Integer
        Private Level As Integer
        Private Notes() As String
        Private Quantity As Integer
        Private Description As String
        Private Tolerance As Double
        Private Margin As Double
        Private Group As Integer
        Private Batch As Integer
        Private Sort As Integer
        Private Rank As Integer
        Private Position As Integer
        Private Phase As Integer
        Private Slot As Integer
        Private Bucket As Integer
        ''' <summary>
        ''' Step is a reserved word in For loops, so this field name needs brackets wherever it is
        ''' used without a qualifier.
        ''' </summary>
        Private [Step] As Integer
        Private Pass As Integer
        Private Results() As Double
        Private Iteration As Integer
        Private Attempt As Integer
        Private Retry As Integer
        Private Cycle As Integer
        Private Epoch As Integer
        Private Trial As Integer
        Private Sample As Integer
        Private Lot As Integer
        Private Shift As Integer
        Private Block As Integer
        Private Section As Integer
        Private Zone As Integer
        Private Sector As Integer
        Private Lane As Integer
        Private Tier As Integer
        Private Grade As Integer
        Private ClassCode As Integer
        Private Channel As Integer
        Private Port As Integer
        Private Route As Integer
        Private Hop As Integer
        Private Bay As Integer
        ''' <summary>
        ''' Starts as False for every new instance.
        ''' </summary>
        Private IsLocked As Boolean
        ''' <summary>
        ''' The constructor sizes this array to three elements, indices 0 through 2, each starting
        ''' at 0.
        ''' </summary>
        Private Breaks() As Integer
        Private Hits As Integer
        Private Misses As Integer
        Private Buckets() As Integer
        Private Counts() As Integer
        Private Lengths() As Integer
        Private Repeat As Integer
        Private Passes As Integer
        Private ColumnSpecs() As ReportTypes.CellRecord
        Private XBars() As ChartTypes.Xbartype
        Private Titles() As String
        Private Captions() As String
        Private Payloads() As Object
        Private Tags() As Object
        Private Ids() As Integer
        Private Alpha As Double
        Private Beta As Double
        Private Gamma As Double
        Private Orders() As Integer
        Private Mean As Double
        Private Variance As Double
        Private StdDev As Double
        Private Median As Double
        Private _chartParams As ChartTypes.QCXbarParmsType
        Private Records As Integer
        Private IsValid As Boolean
        ''' <summary>
        ''' A two-dimensional array stays Nothing until a ReDim supplies both bounds, and ReDim can
        ''' change those bounds but never the number of dimensions.
        ''' </summary>
        Private Grid(,) As Object
        Private Flags() As Boolean
        Private Limit As Integer
        Private Scale As Double
        Private Bias As Double
        Private Gain As Double
        Private Precision As Integer
        Private Timeline() As Double
        ''' <summary>
        ''' Like the other (,) fields, this matrix has no size until it is dimensioned, so reading
        ''' Matrix(0, 0) first raises a NullReferenceException.
        ''' </summary>
        Private Matrix(,) As Double
        Private Covariance(,) As Double
        Private Correlation As Double
        Private Jacobian(,) As Double
        Private Efficiency As Double
        ''' <summary>
        ''' Error is a reserved word, so the field name is bracketed.
        ''' </summary>
        Private [Error] As Double
        Private Iterations As Integer
        Private Residual As Double
        Private Dof As Integer
        Private Kappa As Double
        Private Seed As Integer
        Private Name As String
        Private Unit As String
        Private Tension As Double
        Private Headers() As String
        ''' <summary>
        ''' The constructor sizes this array to 21 elements, indices 0 through 20, each holding the
        ''' default value of ReportTypes.RulerType.
        ''' </summary>
        Private _rulers() As ReportTypes.RulerType
        Private Anchor As Integer
        Private Reserved As Integer
        Private Utilization As Double
        Private Profile() As Double
        Private InfluenceLine(,) As Double
        Private Momentum As Double
        Private Impulse As Double
        Private Weighting(,) As Double
        Private Buckling As Double
        Private Flexibility(,) As Double
        Private Creep As Double
        Private Relaxation As Double
        Private Hysteresis As Double
        Private Resilience As Double
        Private LimitCount As Integer
        ''' <summary>
        ''' The constructor sizes this array to two elements, indices 0 and 1.
        ''' </summary>
        Private Sections() As ReportTypes.SectionListType
        Private Columns As Integer
        Private Stage As Integer
        Private _decimals(,) As Double
        Private Compliance(,) As Double
        Private Rigidity(,) As Double
        Private Deviation As Double
        ''' <summary>
        ''' The field has the same name as the ScatterPlots namespace, and inside this class that
        ''' name would bind to the field. The Global prefix makes the type name resolve from the
        ''' root namespace instead.
        ''' </summary>
        Private ScatterPlots() As Global.Reporting.ScatterPlots.ScatterPlotType
        Private Caption As String
        Private PlotBuilder As ReportTypes.ScatPlotMakeType
        Private Angle As Double
        Private Angles() As Double
        Private Phases() As Double
        Private Amplitudes() As Double
        Private Periods() As Double
        Private Indexes() As Integer
        Private Torque As Double
        Private Power As Double
        Private Cells As Integer
        Private Energy As Double
        Private CellGrid(,) As Integer
        Private Quota As Integer
        Private Compression As Double
        Private Shrink As Double
        Private Creepage As Double
        Private Settlement As Double
        Private Readings() As Double
        Private Humidity As Double
        Private Dew As Double
        Private Viscosity As Double
        Private Conductivity As Double
        Private Permeability As Double
        Private Porosity As Double
        Private Steps() As Integer
        Private Drift As Double
        Private Bins As Integer
        Private Skew As Double
        Private Rounds As Integer
        Private FactorSet15() As Factors.FactorType
        Private Variable As ImportModels.VarInfoType
        Private Values() As DataTypes.ValueType
        Private ValueList() As DataTypes.ValueType
        Private RowLabels() As String
        Private ColumnLabels() As String
        Private Mass As Double
        Private Friction As Double
        Private Resistance As Double
        Private Capacity As Double
        Private Demand As Double
        Private Reserve As Double
        Private Factors2D(,) As Double
        Private Transfer(,) As Double
        Private Projection(,) As Double
        Private Batches As Integer
        Private Reactions() As Double
        Private Ultimate As Double
        ''' <summary>
        ''' Handles is a reserved word, so the field name is bracketed.
        ''' </summary>
        Private [Handles]() As Object
        Private Revision As Integer
        Private Amplitude As Double
        Private Wavelength As Double
        Private Harmonic As Double
        Private Slip As Double
        Private Extras() As Object
        Private Loads() As Double
        Private Moments() As Double
        Private Remarks() As String
        Private Aliases() As String
        Private Summary As String
        Private Load As Double
        Private Entries() As Object
        Private Strength As Double
        Private Hazard As Double
        Private Vertices() As Double
        Private Points() As Double
        Private Threshold As Double
        ''' <summary>
        ''' The constructor sizes this array to ten elements, indices 0 through 9.
        ''' </summary>
        Private Nodes() As Double
        Private Fidelity As Double
        Private Coefficient As Double
        Private Factor As Double
        Private Ordinal As Integer
        Private Remark As String
        Private Threads As Integer
        Private Retries As Integer
        Private Comment As String
        Private Footer As String
        Private Marks() As Integer
        Private Signals() As Integer
        Private Gradient As Double
        Private Intercept As Double
        Private Rebound As Double
        Private Tilt As Double
        Private Lift As Double
        Private Torsion As Double
        Private Token As Integer

        ''' <summary>
        ''' Runs once per instance and allocates exactly six arrays. ReDim without Preserve creates
        ''' a new array whose elements all hold the element type's default value. Nothing is lost
        ''' here because the fields were Nothing before. Arrays not listed here keep the Nothing
        ''' they start with.
        ''' </summary>
        Public Sub New()
            ' ReDim Coordinates(25) gives 26 Double slots, 0 to 25, so a loop over them runs For i
            ' = 0 To 25 or To UBound(Coordinates).
            ReDim Coordinates(25)
            ' Forces gets the same bound as Coordinates, so both arrays hold 26 elements after
            ' construction.
            ReDim Forces(25)
            ' A bound of 2 gives Breaks three Integer slots, all 0.
            ReDim Breaks(2)
            ' A bound of 20 gives _rulers 21 elements.
            ReDim _rulers(20)
            ' A bound of 1 gives Sections two elements, indices 0 and 1.
            ReDim Sections(1)
            ' A bound of 9 gives Nodes ten Double slots, all 0.0.
            ReDim Nodes(9)
        End Sub

    End Class

End Namespace
