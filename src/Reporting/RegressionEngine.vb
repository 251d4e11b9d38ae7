' Declares the instance state of a sealed class that is visible only inside its own assembly. The
' state is numeric scalars, string buffers, one- and two-dimensional arrays, and records from the
' reporting, plotting and matrix-printing types. Because every value is a class-level field, any
' method of the class reads and writes the same copy, so values persist between calls on one
' instance.
Namespace Reporting
Friend NotInheritable Partial Class RegressionEngine
    Private PackedSize As Integer
    Private Pivot As Double
    Private SavedValue As Double
    Private ParmNames() As String
    Private RowCount As Integer
    Private ReducedRank As Integer
    Private TextBuffer As String
    Private ScaleFactor As Double
    Private MatchCount As Integer
    ''' <summary>
    ''' Like the other arrays declared with a comma and no bounds, this is Nothing until a ReDim
    ''' gives both dimensions, and indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private SymMatrix(,) As Double
    Private Jacobian(,) As Double
    Private AcceptedCount As Integer
    Private MaxValues() As Double
    Private MinValues() As Double
    Private DecimalPlaces As Integer
    Private BlockSize As Integer
    Private HasNegativeTerms As Integer
    ''' <summary>
    ''' After a ReDim, each element of this string grid is Nothing rather than an empty string, so
    ''' text operations on an unfilled cell need a Nothing check.
    ''' </summary>
    Private TermGrid(,) As String
    Private StepSize As Double
    Private Lambda As Double
    Private ResidualDf As Double
    Private ModelTitleUpper As String
    Private MdlHeader As String
    ''' <summary>
    ''' Integer elements start at 0 after a ReDim, so an unset cell of this matrix looks the same as
    ''' a stored zero.
    ''' </summary>
    Private SignMatrix(,) As Integer
    Private NegTermText As String
    Private SavedParms() As Double
    Private ParmStatus() As Double
    Private ErrorMessage As String
    Private PlotParms As FitModels.FnPlotParmsType
    Private NotesPanel As FENBEFEN.PanelFrm
    ''' <summary>
    ''' Visual Basic array bounds are inclusive, so this holds eight slots, indices 0 through 7, and
    ''' each starts as Nothing.
    ''' </summary>
    Private Labels(7) As String
    Private SumDirection As Double
    Private Gradient() As Double
    Private Report As ReportTypes.HeType
    Private LoopIndex As Integer
    Private NextIndex As Integer
    ''' <summary>
    ''' Arrays declared with empty parentheses, like this one, have no storage until they are
    ''' ReDim'd, and their Length cannot be read before that.
    ''' </summary>
    Private Solution() As Double
    Private Ratio As Double
    Private Flag As Integer
    Private ColumnCount As Integer
    Private PivotIndex As Integer
    Private RowIdx As Integer
    Private ColIdx As Integer
    Private Offset As Integer
    Private IterationCount As Integer
    Private ParmIndex As Integer
    Private PrevParm As Integer
    Private ParmLoop As Integer
    Private Mean() As Double
    Private InnerIndex As Integer
    Private PrevIndex As Integer
    Private PivotRow As Integer
    Private Mode As Integer
    Private CurCol As Integer
    Private TriIndex As Integer
    Private DiagIndex As Integer
    Private Damping As Double
    Private DampNumerator As Double
    ''' <summary>
    ''' Like every Double field here, this starts at 0.0. Dividing a Double by zero gives Infinity
    ''' or NaN rather than raising an exception, so a divisor used before assignment fails silently.
    ''' </summary>
    Private DampDivisor As Double
    Private Limit As Double
    Private StepCounter As Integer
    Private Stage As Integer
    Private LogB As Double
    Private LogA As Double
    Private MaxBound() As Double
    Private MaxStagnation As Integer
    Private Seed As Integer
    ''' <summary>
    ''' Six slots, indices 0 through 5, all starting at 0.
    ''' </summary>
    Private ActiveFlags(5) As Integer
    Private SSRegression As Double
    Private Order() As Integer
    Private SSRegressionAdj As Double
    Private Mode2 As Integer
    Private MatrixPrint As MatrixPrinter.MatPrintType
    Private ValidCount As Integer
    Private Shrink As Double
    Private HasPositiveTerms As Integer
    Private TitleLineA As String
    Private TitleLineB As String
    Private ExponentMatrix(,) As Integer
    Private RankCheck As Integer
    Private Pass As Integer
    Private PosTermText As String
    Private Unit As Integer
    Private Delta As Integer
    Private ValidationCode As Integer
    Private Names2D(,) As String
    Private PhaseIndex As Integer
    Private SavedValidCount As Integer
    Private ObsCount As Integer
    Private LastParm As Integer
    Private GridRuleSet() As ReportTypes.CellRecord
    Private Tick As Integer
    Private ModelPrefix As String
    Private ModelSuffix As String
    Private Sigma2 As Double
    Private Weights() As Double
    Private YValues() As Double
    Private YValue As Double
    Private Offset2 As Double
    Private XValues() As Double
    Private XValue As Double
    Private ObsIndex As Integer
    Private RSquared As Double
    Private Messages() As String
    ''' <summary>
    ''' The inclusive upper bound gives eleven slots, indices 0 through 10.
    ''' </summary>
    Private Rulers(10) As ReportTypes.RulerType
    Private Tolerance As Double
    Private Ratio2 As Double
    Private AbsB As Double
    Private AbsA As Double
    Private Epsilon As Double
    Private SectionCount As Integer
    ''' <summary>
    ''' Two slots, indices 0 and 1.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    Private Group As Integer
    Private Kind As Integer
    Private VerboseFlag As Integer
    Private Page As Integer
    Private Width As Integer
    Private Column As Integer
    Private Row As Integer
    Private Height As Integer
    ''' <summary>
    ''' The square brackets let the reserved word Step, used in For loops, serve as this field's
    ''' name.
    ''' </summary>
    Private [Step] As Double
    Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    Private ScatterMaker As ReportTypes.ScatPlotMakeType
    Private InformationMatrix() As Double
    Private DeltaVector() As Double
    Private MinStep As Double
    Private InitialStep As Double
    Private Alt As Integer
    Private Alt2 As Integer
    Private Slot As Integer
    Private SweepCount As Integer
    Private Group2 As Integer
    Private Bucket As Integer
    Private Level As Integer
    Private Weight As Double
    Private CurrentValue As Double
    Private Direction() As Double
    Private RowLoop As Integer
    Private StepDelta As Double
    Private SignPattern(,) As Integer
    Private Sign As Integer
    Private TermsA() As String
    Private Tier As Integer
    Private SSTotal As Double
    Private OutputSink As ReportTypes.AxisSettingsType
    Private Margin As Double
    Private Bias As Double
    Private UpperBound() As Double
    Private Lower() As Double
    Private OpenX() As Double
    Private MaxAlpha As Double
    Private Stride As Integer
    ''' <summary>
    ''' Six slots, indices 0 through 5, all starting at 0.
    ''' </summary>
    Private ObsIndices(5) As Integer
    Private Flags2() As Integer
    Private YWeights() As Double
    Private ValueTypes() As DataTypes.ValueType
    Private Cov2() As Double
    Private ObsOrder() As Integer
    ''' <summary>
    ''' Five string slots, indices 0 through 4, each Nothing until assigned.
    ''' </summary>
    Private Headers(4) As String
    Private Gamma() As Double
    Private GammaB() As Double
    Private Scratch() As Double
    Private Values() As Double
    Private RawValues() As Double
    Private Zeta As Double
    Private MissingFlag As Integer
    Private Tau As Double
    ''' <summary>
    ''' Object elements can hold any type, and numeric values are boxed when stored, so reading one
    ''' back as a number needs a conversion.
    ''' </summary>
    Private OutputCells() As Object
    Private Beta() As Double
    Private Delta2() As Double
    Private Theta() As Double
    Private Phi As Double
    Private Products() As Double
    Private Partials() As Double
    Private StatusFlags() As Integer
    Private ZeroFlag As Integer
    Private Cells() As Object
    Private FinalValues() As Double
    Private Kappa As Double
    Private Xi As Double
    Private Responses() As Double
    Private Psi As Double
    Private Omega As Double
    Private MaxIter As Integer
    ''' <summary>
    ''' This counter starts at 0 and keeps its value between calls on the same instance, so it must
    ''' be reset explicitly before each new use.
    ''' </summary>
    Private Tries As Integer

End Class
End Namespace
