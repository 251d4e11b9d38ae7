' Holds the private per-instance state of the CapabilityCalculator class as fields only: scalar
' numbers, strings, fixed-length buffers, resizable one- and two-dimensional arrays, and values of
' report, chart, factor and import types. Every field starts at its type's default when an
' instance is created: 0 for numbers, Nothing for strings, object references and unsized arrays.
' Fixed-length arrays are allocated at construction with zeroed elements. Because the class is
' NotInheritable and the fields are Private, only the class's own members can read or change them.
Namespace Reporting
Partial Friend NotInheritable Class CapabilityCalculator
	Private StartX As Double
	Private EndX As Double
	Private BreakParams As ReportTypes.BreakParmType
	Private SectionCount As Integer
	Private MinValue As Double
	Private MaxValue As Double
	Private Scale As Double
	Private Offset As Double
	Private Tolerance As Double
	Private PointCount As Integer
	Private Threshold As Double
	Private Iterations As Integer
	Private Margin As Double
	Private Width As Double
	Private Height As Double
	Private Left As Double
	Private Top As Double
	''' <summary>
	''' Declared without bounds, so this array is Nothing until ReDim or an assignment gives it
	''' storage, and indexing it before then throws a NullReferenceException.
	''' </summary>
	Private Labels() As String
	Private RowCount As Integer
	Private ColumnCount As Integer
	Private Mean As Double
	Private StdDev As Double
	Private Slope As Double
	Private Intercept As Double
	Private Title As String
	Private Minimum As Double
	Private Maximum As Double
	''' <summary>
	''' The brackets are needed because Step is a Visual Basic keyword; code refers to this field
	''' the same way.
	''' </summary>
	Private [Step] As Double
	Private Sum As Double
	Private Total As Double
	Private Weight As Double
	''' <summary>
	''' A Visual Basic array declaration gives the upper bound, not the length, so this holds 26
	''' Doubles at indices 0 through 25, all 0.0 when the instance is created.
	''' </summary>
	Private Samples(25) As Double
	Private Alpha As Double
	Private Beta As Double
	Private Gamma As Double
	Private Delta As Double
	''' <summary>
	''' Also sized with upper bound 25, so it has the same 26 elements as Samples.
	''' </summary>
	Private Residuals(25) As Double
	Private Epsilon As Double
	Private Ratio As Double
	Private Factor As Double
	Private Bias As Double
	Private Lambda As Double
	Private Index As Integer
	Private Counter As Integer
	Private Codes() As Integer
	Private Power As Double
	Private Ranks() As Integer
	Private Groups() As Integer
	Private Low As Double
	Private High As Double
	Private Lower As Double
	Private Upper As Double
	Private Center As Double
	Private Spread As Double
	Private Variance As Double
	Private DecimalPlaces As Integer
	Private Caption As String
	''' <summary>
	''' This is an object reference and is Nothing until assigned, so a member access through it
	''' fails before then.
	''' </summary>
	Private Panel As FENBEFEN.PanelFrm
	Private Orientation As ReportTypes.HeType
	Private Level As Integer
	Private Mode As Integer
	Private Precision As Integer
	Private Direction As Integer
	Private Xs() As Double
	Private Ys() As Double
	Private Zs() As Double
	Private InputKind As ReportTypes.ScatPlotInType
	Private Flags() As Integer
	Private Repeat As Integer
	Private Depth As Integer
	Private CurrentRow As Integer
	Private Column As Integer
	Private Row As Integer
	Private Distance As Double
	Private Angle As Double
	Private Factors() As Factors.FactorType
	Private Kind As Integer
	Private Size As Integer
	Private Start As Integer
	''' <summary>
	''' The brackets are needed because End is a Visual Basic keyword.
	''' </summary>
	Private [End] As Integer
	Private Coefficient As Double
	Private Status As Integer
	Private PrintFormat As MatrixPrinter.MatPrintType
	Private Cursor As Integer
	Private Limit As Integer
	Private Capacity As Integer
	Private Values() As Double
	Private ColumnIndex As Integer
	Private Attempts As Integer
	Private Pass As Integer
	''' <summary>
	''' Upper bound 2 gives three Integer slots at indices 0, 1 and 2, each starting at 0.
	''' </summary>
	Private ColumnIndices(2) As Integer
	Private Seed As Integer
	Private Phase As Integer
	Private Ordering() As Integer
	Private Buckets() As Integer
	Private Channel As Integer
	Private LabelVarIndex As Integer
	Private ChartSeries() As ReportTypes.CellRecord
	Private SubgroupRows() As ChartTypes.Xbartype
	Private Names() As String
	Private Payloads() As Object
	Private Sizes() As Integer
	Private Padding As Double
	Private Gap As Double
	Private Radius As Double
	Private Tags() As Integer
	Private Scaling As Double
	Private Pitch As Double
	Private Roll As Double
	Private Yaw As Double
	Private QcParams As ChartTypes.QcParmsType
	Private Revision As Integer
	Private Baseline As Double
	Private Multiplier As Double
	Private Exponent As Double
	Private Version As Integer
	Private Coordinates() As Double
	''' <summary>
	''' This two-dimensional array has no storage until ReDim, and ReDim takes upper bounds per
	''' dimension. For example, ReDim Matrix(2, 3) yields 3 × 4 = 12 cells.
	''' </summary>
	Private Matrix(,) As Double
	Private Covariance(,) As Double
	Private Determinant As Double
	Private Jacobian(,) As Double
	Private FloorValue As Double
	Private Ceiling As Double
	Private Rank As Integer
	Private Norm As Double
	Private Generation As Integer
	Private Density As Double

	Private Trials As Integer
	Private Footer As String
	Private Header As String
	Private Noise As Double
	Private Tokens() As String
	''' <summary>
	''' Nine slots at indices 0 through 8, each starting at the RulerType default.
	''' </summary>
	Private Rulers(8) As ReportTypes.RulerType
	Private Sequence As Integer
	Private Bins As Integer
	Private Shift As Double
	Private Buffer() As Double
	Private Grid(,) As Double
	Private Temperature As Double
	Private Pressure As Double
	Private Transform(,) As Double
	Private Inertia As Double
	Private Kernel(,) As Double
	Private Momentum As Double
	Private Friction As Double
	Private Viscosity As Double
	Private Energy As Double
	Private Section As Integer
	''' <summary>
	''' Upper bound 1 gives exactly two SectionListType slots, at indices 0 and 1.
	''' </summary>
	Private Sections(1) As ReportTypes.SectionListType
	Private Layer As Integer
	Private Group As Integer
	Private Frame As Integer
	Private Surface(,) As Double
	Private Plane(,) As Double
	Private Volume(,) As Double
	Private Drift As Double
	Private Plots() As ScatterPlots.ScatterPlotType
	Private PlotBuilder As ReportTypes.ScatPlotMakeType
	Private Area As Double
	Private Coefs() As Double
	Private Forces() As Double
	Private Torque As Double
	Private Load As Double
	Private Occurrences As Integer
	Private Deviation As Double
	''' <summary>
	''' This Integer grid is Nothing until resized, and ReDim Preserve can change only its last
	''' dimension.
	''' </summary>
	Private Cells(,) As Integer
	Private Clusters As Integer
	Private Errors As Double
	Private Bandwidth As Double
	Private Wavelength As Double
	Private Frequency As Double
	Private Phases() As Double
	Private Amplitude As Double
	Private Velocity As Double
	Private Acceleration As Double
	Private Mass As Double
	Private Heat As Double
	Private Conductance As Double
	Private Permutation() As Integer
	Private Quality As Double
	Private Retries As Integer
	Private Confidence As Double
	Private Bucket As Integer
	Private FactorLevels() As Factors.FactorType
	Private VarInfo As ImportModels.VarInfoType
	Private Entries() As DataTypes.ValueType
	Private Results() As DataTypes.ValueType
	Private Columns() As String
	Private Rows() As String
	Private Skew As Double
	Private Kurtosis As Double
	Private Probability As Double
	Private ChiSquare As Double
	Private Gain As Double
	Private Loss As Double
	Private Hessian(,) As Double
	Private CorrelationMatrix(,) As Double
	Private Projection(,) As Double
	Private Dimension As Integer
	Private SigmaValues() As Double
	Private Sigma As Double
	Private Items() As Object
	Private Marker As Integer
	Private Pivot As Double
	Private Scatter As Double
	Private Entropy As Double
	Private Divergence As Double
	Private Records() As Object
	Private Deltas() As Double
	Private Targets() As Double
	Private Aliases() As String
	Private Label As String
	Private Brightness As Double
	Private Parts() As Object
	Private Stress As Double
	Private Strain As Double
	Private Moments() As Double
	Private Deflections() As Double
	Private Shear As Double
	''' <summary>
	''' Ten Doubles at indices 0 through 9, allocated and zeroed when the instance is created.
	''' </summary>
	Private Curvatures(9) As Double
	Private Torsion As Double
	Private Modulus As Double
	Private Yield As Double
	Private Batch As Integer
	''' <summary>
	''' Like every String field here, this starts as Nothing. Calling an instance member such as
	''' Length on it before assignment throws a NullReferenceException.
	''' </summary>
	Private LabelText As String
End Class
End Namespace
