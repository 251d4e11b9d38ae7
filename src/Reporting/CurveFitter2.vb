Namespace Reporting
Partial Friend NotInheritable Class CurveFitter2
    ''' <summary>
    ''' Working state for one fit. Numeric fields start at zero, and string, object and
    ''' uninitialized array fields start as Nothing until assigned.
    ''' </summary>
    Private HessianLength As Integer
    ''' <summary>
    ''' Every field here is an instance field, so its value stays on the object from one call to the
    ''' next, and a field not set again before a later fit still holds what the earlier fit left.
    ''' Members in other parts of this Partial class use the same fields.
    ''' </summary>
    Private StepFactor As Double
    Private SavedParam As Double
    ''' <summary>
    ''' Once allocated, each element is Nothing until set. The = operator treats a Nothing element
    ''' as equal to an empty string, but reading its Length throws a NullReferenceException.
    ''' </summary>
    Private RowLabels As String()
    Private OutputWidth As Integer
    Private ParamTotal As Integer
    ''' <summary>
    ''' The &amp; operator and Len treat a Nothing string as empty, so appending to this field
    ''' before it is assigned gives just the other operand, while calling a String method on it
    ''' throws.
    ''' </summary>
    Private NumberText As String
    Private FitType As FitModels.CFitType
    ''' <summary>
    ''' Declared As Object, so a numeric or structure value stored here is boxed, and the field
    ''' holds that boxed copy rather than the original variable.
    ''' </summary>
    Private RowBuffer As Object
    Private TitleText As String

    Private LastCost As Double
    Private ClampCount As Integer
    ''' <summary>
    ''' Two-dimensional and Nothing until allocated. ReDim Preserve can only resize its last
    ''' dimension, so changing the row count keeps no data.
    ''' </summary>
    Private DesignMatrix As Double(,)
    Private FormatMode As Integer
    Private ColumnIndex As Integer
    Private NegativeText As String
    Private UpperText As String
    Private StepSize As Double
    Private DegreesFreedom As Double
    ''' <summary>
    ''' Like every array field without an initializer, this is Nothing until assigned, so reading
    ''' its Length or an element before then throws a NullReferenceException.
    ''' </summary>
    Private StartBeta As Double()
    Private FuncData As FitModels.FuncDataType()
    Private MaxIterations As Integer
    Private ErrorMessage As String
    Private IterationCount As Integer
    Private Panel As FENBEFEN.PanelFrm
    ''' <summary>
    ''' The bound is the upper index, so this holds eight entries, indices 0 to 7, each Nothing
    ''' until set.
    ''' </summary>
    Private Descriptions As String() = New String(7) {}
    Private DirectionalDerivative As Double
    Private Report As ReportTypes.HeType
    Private StepIndex As Integer
    Private NextIndex As Integer
    Private Tolerance As Double

    Private ColumnWidth As Integer
    Private RowIndex As Integer
    ''' <summary>
    ''' An Integer tops out at 2,147,483,647, so a product of two values near 50,000, such as 50,000
    ''' × 50,000 = 2,500,000,000, does not fit in it.
    ''' </summary>
    Private FlatIndex As Integer
    Private PivotIndex As Integer

    Private ValidCount As Integer
    Private ParamLimit As Integer
    Private PrintRow As Integer
    Private PrintColumn As Integer

    Private IterationNumber As Integer
    Private ParamIndex As Integer
    Private PrevIndex As Integer
    Private InnerParamIndex As Integer

    ''' <summary>
    ''' One-dimensional, so unlike DesignMatrix, ReDim Preserve can change its length and keeps the
    ''' elements that still fit. ReDim without Preserve gives a new array with every element 0.
    ''' </summary>
    Private Delta As Double()
    Private MatrixRow As Integer
    Private PrevParam As Integer

    Private PivotParam As Integer
    Private ResidualCount As Integer
    Private ObsIndex As Integer
    Private TriangleIndex As Integer

    Private DiagIndex As Integer
    Private DampingFactor As Double
    Private DampingDecrease As Double
    Private DampingIncrease As Double
    Private InitialDamping As Double

    Private SectionCount As Integer
    Private ObservationsUsed As Integer
    Private LogRatio As Double
    Private LogNumerator As Double

    ''' <summary>
    ''' Assigning an array to this field copies the reference, not the elements, so when it and
    ''' another field name the same array, a write through either is seen through both.
    ''' </summary>
    Private PreviousBeta As Double()

    Private Column As Integer
    Private SignCount As Integer
    Private MaxDeviation As Integer
    Private MaxRetries As Integer
    Private MaxModelPower As Integer

    Private ResultText As String
    Private RegressionSS As Double
    Private DisplayRows As Integer
    Private ErrorSS As Double
    Private RowCount As Integer
    Private MatrixPrint As MatrixPrinter.MatPrintType

    Private ActiveCount As Integer
    ''' <summary>
    ''' A Double keeps about 15 to 17 significant digits, so near 1.0 the spacing between values is
    ''' about 2.2E-16. Adding a smaller amount to 1.0 leaves it unchanged.
    ''' </summary>
    Private Epsilon As Double
    Private ParamCountCheck As Integer
    Private Precision As Integer

    Private ExpressionTop As String
    Private ExpressionLeft As String

    Private ActiveTerms As Integer
    Private NonZeroCount As Integer
    Private ColumnStart As Integer
    Private TermCount As Integer

    Private ParamDim As Integer
    Private ParamRecords As ReportTypes.CellRecord()

    Private BoundFlags As Integer()

    Private ConvergenceTol As Double
    Private Scratch As Double()

    Private ScaleIndex As Integer

    Private RowOffset As Integer
    Private LowBound As Double
    Private ObservedY As Double
    Private ObservedX As Double
    Private PrevX As Double()

    Private Weight As Double
    Private PrevY As Double()

    Private LastY As Double
    Private ObsRow As Integer
    Private ColumnPrint As Integer

    Private RSquared As Double
    ''' <summary>
    ''' A For Each over this field before it is assigned throws a NullReferenceException rather than
    ''' running zero times.
    ''' </summary>
    Private Messages As String()
    ''' <summary>
    ''' Eleven entries, indices 0 to 10. Each slot holds its type's default until filled.
    ''' </summary>
    Private Rulers As ReportTypes.RulerType() = New ReportTypes.RulerType(10) {}

    Private StepNorm As Double
    Private RatioA As Double
    Private AbsDelta As Double
    Private Difference As Double
    Private SectionIndex As Integer
    Private Penalty As Double
    Private SectionTotal As Integer
    ''' <summary>
    ''' Two entries, indices 0 and 1.
    ''' </summary>
    Private Sections As ReportTypes.SectionListType() = New ReportTypes.SectionListType(1) {}

    Private TitleRow As Integer
    Private Status As Integer
    Private LeftMargin As Integer
    Private VerboseLevel As Integer
    Private Column2 As Integer
    Private PlotRows As Integer
    Private PlotColumns As Integer
    Private LineCount As Integer
    Private PageWidth As Integer

    Private Correction As Double
    Private ScatterPlots As ScatterPlots.ScatterPlotType()
    Private SignText As String
    Private ScatterMaker As ReportTypes.ScatPlotMakeType
    Private Hessian As Double()
    Private JacobianRow As Double()

    Private StepLength As Double
    Private InitialStep As Double
    Private MaxIterationsPlus As Integer
    Private SignificantCount As Integer
    Private ParamsTotal As Integer
    Private ColIndex As Integer
    Private TermIndex As Integer
    Private ExtraCount As Integer
    Private MaxLabels As Integer

    Private ObsSum As Double
    Private Residual As Double
    Private Direction As Double()
    Private ScaledStep As Double
    Private SampleCount As Integer

    Private TotalSS As Double
    Private ResultSet As ReportTypes.AxisSettingsType

    Private TValue As Double
    Private ErrorTerm As Double
    Private UpperTrial As Double()

    Private CoeffA As Double
    Private TranslationText As String
    Private Decimals As Integer
    Private ModelFlags As Integer()
    Private ValueSet As DataTypes.ValueType()
    Private Variance As Double()

    Private CurrentX As Double
    Private CurrentY As Double
    Private ChiSquare As Double
    Private ChiFloor As Double
    ''' <summary>
    ''' With Object elements, each slot can hold a value of any type, and once the array is
    ''' allocated each slot stays Nothing until set.
    ''' </summary>
    Private ResultRows As Object()
    Private PrintRows As Object()
    ''' <summary>
    ''' Two-dimensional like DesignMatrix, with the same ReDim Preserve limit on its first
    ''' dimension.
    ''' </summary>
    Private Terms As Double(,)
    Private BetaCopy As Double()
    Private Observed As Double()
    Private Scale As Double

    Private ModelValues As Double()
    Private Tail As Double

    Private ParamLow As Integer
    Private ParamHigh As Integer

    Private XValue As Double
    Private YValue As Double
    Private LowerCI As Double
    Private UpperCI As Double

    Private TableRows As Object()

    ''' <summary>
    ''' Clone on a Double() gives a separate array with the same values, so later writes to the
    ''' clone leave this array unchanged.
    ''' </summary>
    Private Offsets As Double()
    Private DeltaLimit As Double
    Private Shrink As Double
    Private Xs As Double()
    ''' <summary>
    ''' As a Double, dividing by zero gives Infinity or NaN instead of an exception. Every =, &lt;,
    ''' &gt;, &lt;= and &gt;= comparison with NaN is False, even NaN = NaN.
    ''' </summary>
    Private Ratio As Double

    Private LabelIndex As Integer
    Private PrintIndex As Integer
    Private Alpha2 As Double
End Class
End Namespace
