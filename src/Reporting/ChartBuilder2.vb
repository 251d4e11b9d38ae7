' Holds the working state of the ChartBuilder2 reporting class as private instance fields, with no
' methods in this file. The fields cover geometry, loads, scaling, indexing, text, factor tables,
' matrices and scatter-plot data. Each field is declared with Dim at class level, so it is Private
' to ChartBuilder2 and lasts as long as the instance. Any method that reads a field sees whatever
' an earlier call on the same instance left there, so the order of calls decides each field's
' value. No field has an initializer, so until code assigns them, numbers start at 0, Booleans at
' False, and strings, object references and unsized arrays at Nothing.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2

#Region "Global Variables"

   Dim Width As Double
   Dim Height As Double
   Dim BreakParm As ReportTypes.BreakParmType
   Dim NodeCount As Integer
   Dim Thickness As Double
   Dim Depth As Double
   Dim Load As Double
   Dim Moment As Double
   Dim Shear As Double
   Dim BarCount As Integer
   Dim Area As Double
   Dim StepCount As Integer
   Dim Stress As Double
   Dim Strain As Double
   Dim Ratio As Double
   Dim Offset As Double
   Dim Limit As Double
   ''' <summary>
   ''' LabelList has no bounds, so it stays Nothing until it is assigned or sized with ReDim.
   ''' Reading its Length or indexing it before then throws NullReferenceException.
   ''' </summary>
   Dim LabelList() As String
   Dim RowIndex As Integer
   Dim ColumnIndex As Integer
   Dim Factor As Double
   Dim Tolerance As Double
   Dim Pressure As Double
   Dim Force As Double
   ''' <summary>
   ''' Caption starts as Nothing. Calling a String member such as Length on it before assignment
   ''' throws.
   ''' </summary>
   Dim Caption As String
   Dim Span As Double
   Dim Spacing As Double
   Dim Elevation As Double
   Dim Curvature As Double
   Dim Deflection As Double
   Dim Rotation As Double
   ''' <summary>
   ''' Coordinates(25) is sized by its upper bound, so it has 26 elements at indexes 0 through 25,
   ''' allocated and zero-filled when the instance is created. Mass is a separate Double declared in
   ''' the same statement.
   ''' </summary>
   Dim Coordinates(25) As Double, Mass As Double
   Dim Density As Double
   Dim Temperature As Double, Velocity As Double
   ''' <summary>
   ''' Weights(25) also holds 26 zero-filled elements, indexes 0 to 25. A loop that runs from 0 to
   ''' Weights.Length - 1 covers them all.
   ''' </summary>
   Dim Weights(25) As Double
   Dim Modulus As Double, Capacity As Double
   Dim Resistance As Double
   Dim Stiffness As Double, Damping As Double
   Dim PointCount As Integer
   Dim LineCount As Integer
   ''' <summary>
   ''' NodeIds, ElementIds and SupportIds are unsized Integer arrays, so each is Nothing until code
   ''' allocates it.
   ''' </summary>
   Dim NodeIds() As Integer
   Dim Ordinate As Double
   Dim ElementIds() As Integer
   Dim SupportIds() As Integer
   Dim MinValue As Double, MaxValue As Double
   Dim ScaleX As Double, ScaleY As Double
   Dim OffsetX As Double, OffsetY As Double
   Dim Angle As Double
   Dim GroupCount As Integer, SectionCount As Integer
   Dim ErrorMessage As String
   ''' <summary>
   ''' Panel is an object reference and stays Nothing until it is assigned.
   ''' </summary>
   Dim Panel As FENBEFEN.PanelFrm
   Dim HeKind As ReportTypes.HeType
   Dim Index1 As Integer
   Dim DisplayMode As Integer
   Dim Precision As Integer
   Dim Digits As Integer
   Dim ValuesA() As Double, ValuesB() As Double
   Dim ValuesC() As Double
   Dim ScatterInput As ReportTypes.ScatPlotInType
   Dim IndexList() As Integer
   Dim Counter As Integer
   Dim Iteration As Integer
   Dim Column As Integer
   Dim Row As Integer
   Dim Level As Integer
   Dim Stage As Integer
   Dim Alpha As Double
   Dim Beta As Double
   Dim FactorsPrimary() As Factors.FactorType, FactorsSecondary() As Factors.FactorType
   Dim FactorsTertiary() As Factors.FactorType, FactorsFourth() As Factors.FactorType
   Dim FactorsFifth() As Factors.FactorType, FactorsSixth() As Factors.FactorType
   Dim FactorsSeventh() As Factors.FactorType, FactorsEighth() As Factors.FactorType
   Dim FactorsNinth() As Factors.FactorType, FactorsTenth() As Factors.FactorType
   Dim FactorsEleventh() As Factors.FactorType, FactorsTwelfth() As Factors.FactorType
   Dim FactorsThirteenth() As Factors.FactorType, FactorsFourteenth() As Factors.FactorType

   Dim Gamma As Double
   Dim Delta As Double
   Dim Sequence As Integer
   Dim Samples() As Double
   Dim Readings() As Double
   Dim Total As Integer
   Dim Remaining As Integer
   Dim Marker As Integer
   Dim Code As Integer
   Dim Label As String
   Dim Sizes() As Integer
   Dim Counts() As Integer
   Dim Tally As Integer
   Dim Serial As Integer
   Dim Rank As Integer
   Dim Order As Integer
   Dim Efficiency As Double
   Dim Phase As Integer

   Dim MatrixPrint As MatrixPrinter.MatPrintType
   Dim Mode As Integer
   Dim Style As Integer
   ''' <summary>
   ''' Variant is a reserved word in Visual Basic, so the field name is escaped in brackets.
   ''' Unqualified references to it need the same brackets.
   ''' </summary>
   Dim [Variant] As Integer
   Dim Kind As Integer
   Dim Group As Integer
   Dim Slot As Integer
   Dim Names() As String
   Dim Version As Integer

   Dim ChartTitle As String

   Dim LowerLimit As Double
   Dim UpperLimit As Double
   Dim Flags As Integer
   Dim Priority As Integer
   Dim Cycle As Integer
   Dim MaxIterations As Integer
   Dim Retries As Integer
   Dim Timeout As Integer
   Dim Levels As Integer
   Dim Pages As Integer
   Dim Bands As Integer
   Dim Lanes As Integer
   Dim Moments() As Double
   Dim Cursor As Integer
   Dim Anchor As Integer
   Dim Shift As Integer
   Dim Chunk As Integer
   Dim Bucket As Integer
   Dim Segment As Integer
   Dim Window As Integer
   Dim Batch As Integer
   Dim Grade As Integer
   Dim Tier As Integer
   Dim Cell As Integer
   Dim Position As Integer
   Dim Bin As Integer
   Dim Block As Integer
   Dim Frame As Integer
   Dim Section As Integer
   Dim Pivot As Integer
   Dim Axis As Integer
   Dim Gauge As Integer
   Dim Quota As Integer
   Dim Budget As Integer
   Dim Reserve As Integer
   ''' <summary>
   ''' IsEnabled starts False until code sets it.
   ''' </summary>
   Dim IsEnabled As Boolean
   ''' <summary>
   ''' Ranks(2) has three elements, indexes 0 to 2.
   ''' </summary>
   Dim Ranks(2) As Integer
   Dim Quantity As Integer
   Dim Bound As Integer
   Dim Sorted() As Integer
   Dim Picks() As Integer
   Dim Choices() As Integer
   Dim Mark As Integer
   Dim LabelIndex As Integer
   Dim Records() As ReportTypes.CellRecord
   Dim XBars() As ChartTypes.Xbartype

   Dim HeaderNames() As String
   Dim FooterNames() As String
   Dim Payloads() As Object
   Dim Codes() As Integer

   Dim Bias As Double
   Dim Sigma As Double
   Dim Epsilon As Double
   Dim Links() As Integer
   Dim Lift As Double
   Dim Drag As Double
   Dim Thrust As Double
   Dim Torque As Double
   Dim ChartParams As ChartTypes.QCXbarParmsType
   Dim Quality As Integer
   ''' <summary>
   ''' IsLocked starts False until code sets it.
   ''' </summary>
   Dim IsLocked As Boolean
   ''' <summary>
   ''' Table is a two-dimensional Object array with no size yet, so it must be created with ReDim or
   ''' New before use. Its numeric elements are stored boxed, so reading one back as a number needs
   ''' a conversion.
   ''' </summary>
   Dim Table(,) As Object
   Dim Switches() As Boolean
   Dim Threshold As Integer
   Dim Ceiling As Double

   Dim Floor As Double
   Dim Margin As Double
   Dim Clearance As Double
   Dim Revision As Integer
   Dim Knots() As Double
   ''' <summary>
   ''' Matrix, Jacobian, Inertia and the other two-dimensional Double arrays below have no declared
   ''' extents. Their shapes come only from whichever code allocates them.
   ''' </summary>
   Dim Matrix(,) As Double
   Dim Jacobian(,) As Double
   Dim Compliance As Double
   Dim Inertia(,) As Double
   Dim Stretch As Double
   Dim Shrink As Double

   Dim Iterations As Integer
   Dim Tension As Double
   Dim Sweep As Integer
   Dim Gust As Double
   Dim Pitch As Integer
   Dim Unit As String
   Dim Material As String
   Dim Yield As Double
   Dim Descriptions() As String
   ''' <summary>
   ''' RulerItems(15) holds 16 entries, indexes 0 to 15.
   ''' </summary>
   Dim RulerItems(15) As ReportTypes.RulerType
   Dim Chapter As Integer
   Dim Sample As Integer
   Dim Pulse As Double
   Dim Profile() As Double
   Dim Grid(,) As Double
   Dim Gain As Double
   Dim Bend As Double
   Dim Tensor(,) As Double
   Dim Crack As Double
   Dim Mesh(,) As Double
   Dim Twist As Double
   Dim Bearing As Double
   Dim Wind As Double
   Dim Impact As Double
   Dim Bays As Integer
   ''' <summary>
   ''' SectionList(1) holds two entries, indexes 0 and 1, so a full loop over it runs from 0 to 1.
   ''' </summary>
   Dim SectionList(1) As ReportTypes.SectionListType
   Dim SampleIndex As Integer
   Dim Panels As Integer
   Dim Decks As Integer
   Dim Plane(,) As Double
   Dim Surface(,) As Double
   Dim Volume(,) As Double
   Dim Quotient As Double
   Dim ScatterPlots() As ScatterPlots.ScatterPlotType
   Dim Subtitle As String
   Dim ScatterMaker As ReportTypes.ScatPlotMakeType
   Dim Dispersion As Double
   Dim Anchors() As Double
   Dim Probes() As Double
   Dim Targets() As Double
   Dim Outputs() As Double
   Dim Buckets() As Integer
   Dim Inflow As Double
   Dim Outflow As Double
   Dim Cluster As Integer
   Dim Skew As Double
   Dim Indices(,) As Integer
   Dim Hops As Integer
   Dim Drift As Double
   Dim Sag As Double
   Dim Creep As Double
   Dim Shock As Double
   Dim Harmonics() As Double
   Dim Lag As Double
   Dim Rebound As Double
   Dim Fatigue As Double
   Dim Cycles As Integer
   Dim Stroke As Double
   Dim Bulk As Double
   Dim Torsion As Double
   Dim Routes() As Integer
   Dim Flux As Double
   Dim ChartType As Integer
   Dim Viscosity As Double
   Dim Tag As Integer
   ''' <summary>
   ''' FactorsExtra is a fifteenth FactorType array, declared apart from the fourteen above and also
   ''' Nothing until allocated.
   ''' </summary>
   Dim FactorsExtra() As Factors.FactorType
   Dim VarInfo As ImportModels.VarInfoType
   Dim Entries() As DataTypes.ValueType
   Dim Options() As DataTypes.ValueType
   Dim Aliases() As String
   Dim Tags() As String
   Dim Energy As Double
   Dim Power As Double
   Dim Heat As Double
   Dim Light As Double
   Dim Sound As Double
   Dim Humidity As Double
   Dim Covariance(,) As Double
   ''' <summary>
   ''' _meanTable is a two-dimensional Double array. It stays Nothing until allocated, and its
   ''' extents come only from that allocation.
   ''' </summary>
   Dim _meanTable(,) As Double
   Dim Projection(,) As Double
   Dim Generation As Integer
   Dim Residuals() As Double
   Dim Drop As Double
   Dim Results() As Object
   Dim Epoch As Integer
   Dim Tilt As Double
   Dim Roll As Double
   Dim Yaw As Double
   Dim Heave As Double
   Dim Buffer() As Object
   Dim Cache() As Object
   Dim Spectrum() As Double
   Dim Envelope() As Double
   Dim Keys() As String
   Dim Headers() As String
   Dim Comment As String

   Dim Ballast As Double
   Dim Attributes() As Object
   Dim Quake As Double
   Dim Slack As Double
   Dim Curve() As Double
   Dim Trace() As Double
   Dim Leak As Double
   ''' <summary>
   ''' Basis(9) has ten elements, indexes 0 through 9, all 0 when the instance is created.
   ''' </summary>
   Dim Basis(9) As Double
   Dim Droop As Double
   Dim Sway As Double
   Dim Surge As Double
   Dim Checksum As Integer
   ''' <summary>
   ''' OutputText starts as Nothing. Calling a String member on it before assignment throws
   ''' NullReferenceException.
   ''' </summary>
   Dim OutputText As String
   Dim Mirror As Integer

   ''' <summary>
   ''' Lookup starts at 0. Because a default of 0 is a valid array index, code cannot use its value
   ''' alone to tell whether it was ever set.
   ''' </summary>
   Dim Lookup As Integer

#End Region


End Class
End Namespace
