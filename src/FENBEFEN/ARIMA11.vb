' Declares the per-instance state of the ARIMA11 class and a constructor that allocates two of its
' arrays. Nearly everything here is a private field: order and flag values as Integer, statistics
' and scale values as Double, labels as String, numeric work arrays, and report structures from
' the Reporting namespace. None of the fields is Shared, so a value set by one call stays on the
' object and is seen by every later call on the same instance. A new instance starts with its
' numeric fields at zero. Its strings, and every array except the two the constructor sizes, start
' as Nothing.
Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11

#Region "Declarations"

    Private CurrentUpper As Double
    Private CurrentLower As Double
    Private CurrentForecast As Double
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so StartIndex and _startIndex are separate fields
    ''' only because of the leading underscore. The same holds
    ''' for LagCount and _lagCount. Dropping the underscore from either member of a pair makes the
    ''' names clash at compile time. Writing one name where the other was meant compiles without any
    ''' warning.
    ''' </summary>
    Private StartIndex As Integer
    Private ForecastLabel As String
    Private DiffOrderSpan As Integer
    Private ParamStartIndex As Integer
    Private TitleText As String
    Private LowerBoundValue As Double
    Private DisplayValue As Double
    Private RowIndexCounter As Integer
    ''' <summary>
    ''' The Section group here and the Residual group below each declare seven members in the same
    ''' order with the same types: Double, Double, String, Double, Double, Integer, Integer.
    ''' Changing a type in one group does not change the matching member of the other, so the two
    ''' can drift apart.
    ''' </summary>
    Private SectionRatio As Double
    Private SectionShare As Double
    Private SectionLabel As String
    Private SectionDenominator As Double
    Private SectionNumerator As Double
    Private SectionFlag As Integer
    Private SectionIndex As Integer
    Private ResidualRatio As Double
    Private ResidualShare As Double
    Private ResidualLabel As String
    Private ResidualDenominator As Double
    Private ResidualNumerator As Double
    Private ResidualFlag As Integer
    Private ResidualIndex As Integer
    Private ResultLength As Integer
    Private TableEndIndex As Integer
    Private ModelLabel As String
    Private ModelSummaryText As String
    Private ImprovementPercent As Double
    Private ResidualSumSquares As Double
    Private _lagCount As Integer
    Private _confidenceLevel As Double
    Private CodeGroup As Integer
    Private _decimalPlaces As Integer
    Private Threshold As Double
    Private Determinant As Double
    Private StopReason As String
    Private _yAxisTitle As String
    Private PreviousCriterion As Double
    Private MatrixOrder As Integer
    Private StepSize As Double
    Private CurrentCombination As Integer
    Private _fitStatus As Integer
    Private _startIndex As Integer
    Private _endIndex As Integer
    Private _referenceValue As Double
    Private _tStatisticTwo As Double
    Private _pValueOne As Double
    Private _pValueTwo As Double
    Private _standardErrorOne As Double
    Private _standardErrorTwo As Double
    Private _criterionValue As Double
    Private ModelFitted As Integer
    Private CriticalValue As Double
    Private TailProbability As Double
    Private Sigma2 As Double
    Private ConstantTerm As Double
    Private DriftSlope As Double
    Private DriftValue As Double
    Private _lagPosition As Integer
    Private TotalLength As Integer
    Private Criterion As Double
    Private _fitIndex As Integer
    Private LagOffset As Integer
    Private StateSize As Integer
    Private LagCount As Integer
    Private FitStart As Integer
    Private _forecastSteps As Integer
    Private SeasonalArTermCount As Integer
    Private ArTermCount As Integer
    Private _chiSquarePValue As Double
    Private _chiSquareDf As Double
    Private ParamCount As Integer
    Private SectionOpened As Integer
    Private ColumnOffset As Integer
    Private ColumnPosition As Integer
    Private PageRows As Integer
    Private ScaleFactor As Double
    Private _seriesValueTwo As Double
    Private ScaleMax As Double
    Private ScaleMin As Double
    Private MeanResidual As Double
    Private RangeSpan As Double
    Private RowCount As Integer
    Private ScaleRatio As Double
    Private ObservationCount As Integer
    Private Position As Integer
    Private SeasonYear As Integer
    ''' <summary>
    ''' SeasonPeriod is a separate field from SeasonalPeriod, declared further down. The two names
    ''' differ only by the letters "al", and writing one where the other was meant compiles without
    ''' complaint.
    ''' </summary>
    Private SeasonPeriod As Integer
    Private Index As Integer
    Private PrevValue As Double
    Private NextValue As Double
    Private MissingFlag As Integer
    ' Cell 30: missing values are averaged from their neighbours (0), carried forward (1) or dropped (2).
    Private MissingChoice As Integer
    Private HasMissingValue As Integer
    Private _isMissing As Integer
    Private SectionOneIndex As Integer
    Private MaxValue As Double
    Private MinValue As Double
    Private RulerWidth As Integer
    Private DataLength As Integer
    Private ErrorMessage As String
    Private WarningText As String
    Private WarningCode As Integer
    Private DefaultIndex As Integer
    Private SampleSize As Integer
    Private ParameterIndex As Integer
    Private TotalOrder As Integer
    Private SeasonalDiffOrder As Integer
    Private NonSeasonalMaOrder As Integer
    Private NonSeasonalDiffOrder As Integer
    Private NonSeasonalArOrder As Integer
    Private BaseLabel As String
    Private ModelLabel2 As String
    Private VariableNumber As Integer
    Private VariableCount As Integer
    ''' <summary>
    ''' LagCount2 is a third, independent field. It is not an alias of LagCount or _lagCount, and
    ''' assigning one of them leaves the others unchanged.
    ''' </summary>
    Private LagCount2 As Integer
    Private PictureSizeMode As Integer
    ''' <summary>
    ''' These flags are Integer rather than Boolean, as are UseLogScale, HasDriftTerm and
    ''' HasCurrentMean. Each starts at 0 and can hold any integer, not only 0 and 1.
    ''' </summary>
    Private SeasonalFlag As Integer
    Private InterventionFlag As Integer
    Private OutlierFlag As Integer
    Private ForecastFlag As Integer
    Private ShowExtended As Integer
    Private ExogenousFlag As Integer
    Private CalendarFlag As Integer
    ''' <summary>
    ''' Alpha, Damping and Tolerance are 0.0 on a new instance until something assigns them.
    ''' </summary>
    Private Alpha As Double
    Private Damping As Double
    Private Tolerance As Double
    Private InitialLevel As Integer
    Private ForecastHorizon As Integer
    Private SeasonalStart As Integer
    Private SeasonalPeriod As Integer
    Private SeasonalOrder As Integer
    Private SeasonalLength As Integer
    Private HasDriftTerm As Integer
    Private HasCurrentMean As Integer
    Private SeasonalMaOrder As Integer
    Private SeasonalDifferencing As Integer
    Private MaOrder As Integer
    Private SeasonalArOrder As Integer
    Private Differencing As Integer
    Private ArOrder As Integer
    Private UseLogScale As Integer
    Private ReportWriterRange As Reporting.ReportTypes.HeType
    ''' <summary>
    ''' Object() arrays such as RowValues, RawData and _extraValues hold boxed values of any type.
    ''' Reading an element as a number needs a conversion, and that conversion can fail at run time.
    ''' </summary>
    Private RowValues As Object()
    Private SectionList As Reporting.ReportTypes.SectionListType()
    Private _matPrintSettings As Reporting.MatrixPrinter.MatPrintType
    Private Factors As Reporting.Factors.FactorType()
    Private ModelValues As Reporting.DataTypes.ValueType()
    Private _rulers As Reporting.ReportTypes.RulerType()
    Private _labels As String()
    Private RawData As Object()
    Private Series As Double()
    Private TimeIndex As Double()
    Private Forecasts As Double()
    Private Residuals As Double()
    Private ArCoefficients As Double()
    Private WorkSeries As Double()
    Private Estimates As Double()
    Private StdErrors As Double()
    Private MaCoefficients As Double()
    Private PeriodCodes As Double()
    Private _covarianceValues As Double()
    Private SeriesCopy As Double()
    Private _autocorrelations As Double()
    Private _partialAutocorrelations As Double()
    Private _parameterNames As String()
    Private CoefficientsA As Double()
    Private CoefficientsB As Double()
    Private CoefficientsC As Double()
    Private CoefficientsD As Double()
    ''' <summary>
    ''' Covariance, Correlation, Weights and Gradients are the only two-dimensional rectangular
    ''' arrays here, indexed as (row, column). Every other array field is one-dimensional.
    ''' </summary>
    Private Covariance As Double(,)
    Private Projection As Double()
    Private Correlation As Double(,)
    Private ResidualValues As Double()
    Private _upperBoundValues As Double()
    Private Weights As Double(,)
    Private _impulseResponses As Double()
    Private _cumulativeValues As Double()
    Private _bestFitValues As Double()
    Private SeasonalArTerms As Double()
    Private UpperBoundSeries As Double()
    Private LowerBoundSeries As Double()
    Private VarianceSeries As Double()
    Private _noiseValues As Double()
    Private _outlierValues As Double()
    Private Gradients As Double(,)
    Private ScaledVector As Double()
    Private _orderIndexes As Integer()
    ''' <summary>
    ''' ParameterNames and _parameterNames on the String() line above are distinct only because of
    ''' the leading underscore. Removing the underscore makes the names clash, and using one for the
    ''' other compiles silently.
    ''' </summary>
    Private ParameterNames As String()
    Private ColumnLabels As String()
    Private _countValues As Integer()
    Private _extraValues As Object()
    Private DataRows As Reporting.ReportTypes.CellRecord()
    Private Panel As PanelFrm
    Private ArTerms As Double()
    Private MaTerms As Double()
    Private ReportFlag As Integer
    Private ReportStep As Integer

#End Region

    ''' <summary>
    ''' Only SectionList and _rulers are allocated here. Every other array field stays Nothing until
    ''' code assigns it, so indexing such an array first throws a NullReferenceException.
    ''' </summary>
    Public Sub New()
        ' A Visual Basic array bound is the upper index, not the length, so (1) gives two entries,
        ' SectionList(0) and SectionList(1). Reading SectionList(2) throws an
        ' IndexOutOfRangeException.
        SectionList = New Reporting.ReportTypes.SectionListType(1) {}
        ' The bound 14 gives fifteen entries, _rulers(0) through _rulers(14). Code that walks them
        ' with For i = 0 To 14 covers every slot, while For i = 0 To 15 would run past the end.
        _rulers = New Reporting.ReportTypes.RulerType(14) {}
    End Sub

End Class
End Namespace
