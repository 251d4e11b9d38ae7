' Holds the private working state of a partial report class: scalar fields for counts, indexes,
' flags, statistics and text, plus arrays for series, matrices, labels and report layout. Option
' Strict Off permits late binding and implicit narrowing conversions, so assignments between the
' Integer and Double fields compile without casts. The constructor allocates only the section list
' and the ruler array, and every other array stays Nothing until something assigns it.
' LoadRulerTemplates passes the fifteen-slot ruler array to ReportPrinter.SetStandardRulers
' together with 14, the array's upper bound, so it depends on the allocation done in New.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports FENBEFEN
Imports TXTextControl

Imports Nevron.Chart
Imports Nevron.Chart.WinForm

Namespace Reporting
Partial Friend NotInheritable Class SpectrumReport

	''' <summary>
	''' Dim at class level declares private fields, so none of these are visible outside the class.
	''' Numeric fields start at 0 and strings at Nothing until assigned.
	''' </summary>
	Dim _lengthOne As Double
	Dim _lengthTwo As Double
	Dim _lengthThree As Double
	Dim _firstIndex As Integer
	Dim _percentText As String
	Dim _sectionCount As Integer
	Dim _pointCount As Integer
	Dim _unitName As String
	Dim _heightBase As Double
	Dim _heightTop As Double
	Dim _rowCount As Integer
	Dim _offsetX As Double
	Dim _offsetY As Double
	Dim _noteText As String
	Dim _ratioFirst As Double
	Dim _ratioSecond As Double
	Dim _stepCount As Integer
	Dim _stepIndex As Integer
	Dim _spanStart As Double
	Dim _spanEnd As Double
	Dim _codeText As String
	Dim _marginLeft As Double
	Dim _marginRight As Double
	Dim _flagAlpha As Integer
	Dim _flagBeta As Integer
	Dim _flagGamma As Integer
	Dim _flagDelta As Integer
	Dim _sectionText As String
	Dim _rulerText As String
	Dim _improvementPercent As Double
	Dim ResidualSumSquares As Double
	Dim _partCount As Integer
	Dim _tempValue As Double
	Dim _segmentIndex As Integer
	Dim _isSolved As Integer
	Dim Threshold As Double
	Dim Determinant As Double
	Dim _stopReason As String
	Dim _tagText As String
	Dim PreviousCriterion As Double
	Dim _levelCount As Integer
	Dim StepSize As Double
	Dim _iterationCount As Integer
	Dim _parameterIndex As Integer
	Dim _iterationIndex As Integer
	Dim _columnIndex As Integer
	Dim _totalSumOfSquares As Double
	Dim _indexSquaresSum As Double
	Dim _crossProductSum As Double
	Dim _indexDeviation As Double
	Dim _valueDeviation As Double
	Dim _valueSum As Double
	Dim _meanIndex As Double
	Dim _isFitted As Integer
	Dim CriticalValue As Double
	Dim TailProbability As Double
	Dim Sigma2 As Double
	Dim _meanValue As Double
	Dim DriftSlope As Double
	Dim DriftValue As Double
	Dim _lagIndex As Integer
	Dim _totalPoints As Integer
	Dim Criterion As Double
	Dim _codeIndex As Integer
	Dim LagOffset As Integer
	Dim _columnCount As Integer
	Dim _backcastLength As Integer
	Dim _sampleCount As Integer
	Dim _maxLag As Integer
	Dim _historyLength As Integer
	Dim _cellIndex As Integer
	Dim PValue As Double
	Dim ChiSquareDf As Double
	Dim ParamCount As Integer
	Dim TitleWritten As Integer
	Dim ColumnOffset As Integer
	''' <summary>
	''' CellIndex and _cellIndex are two distinct fields, and only the underscore tells them apart
	''' because VB names ignore case. The same holds for ColumnIndex and _columnIndex.
	''' </summary>
	Dim CellIndex As Integer
	Dim RowsPerColumn As Integer
	Dim Scale As Double
	Dim Coefficient As Double
	Dim Weight As Double
	Dim LagSum As Double
	Dim _meanResidual As Double
	Dim Variance As Double
	Dim _maxLength As Integer
	''' <summary>
	''' SampleCount is a Double while _sampleCount is an Integer, and they are independent fields,
	''' so writing one leaves the other unchanged.
	''' </summary>
	Dim SampleCount As Double
	Dim OrderLimit As Integer
	Dim CurrentPage As Integer
	Dim RankBase As Integer
	Dim RankStep As Integer
	Dim ColumnIndex As Integer
	Dim NextValue As Double
	Dim PreviousValue As Double
	Dim _warningLevel As Integer
	Dim HasGaps As Integer
	Dim IsMissing As Integer
	Dim _pointIndex As Integer
	Dim MaxValue As Double
	Dim MinValue As Double
	Dim ResultCode As Integer
	Dim _outputCount As Integer
	Dim _errorMessage As String
	Dim StatusText As String
	Dim StatusCode As Integer
	Dim CellSeparator As Integer
	Dim FactorCount As Integer
	Dim FactorTotal As Integer
	Dim MaxIndex As Integer
	Dim CombinedCode As Integer
	Dim SuffixCode As Integer
	Dim SecondCode As Integer
	Dim InfixCode As Integer
	Dim PrefixCode As Integer
	Dim RawSectionText As String
	Dim ReportTitle As String
	Dim _valueIndex As Integer
	Dim ValueCount As Integer
	Dim SectionIndex As Integer
	Dim OptionFlagA As Integer
	Dim OptionFlagB As Integer
	Dim OptionFlagC As Integer
	Dim OptionFlagD As Integer
	Dim OptionFlagE As Integer
	Dim OptionFlagF As Integer
	Dim OptionFlagG As Integer
	Dim OptionFlagH As Integer
	Dim _confidence As Double
	Dim MeasureB As Double
	Dim MeasureC As Double
	Dim RoundedA As Integer
	Dim ExtraSteps As Integer
	Dim PhaseBase As Integer
	Dim PhaseMax As Integer
	Dim _groupCount As Integer
	Dim Period As Integer
	Dim FlagSideA As Integer
	Dim FlagSideB As Integer
	Dim _highCount As Integer
	Dim RoundedH As Integer
	Dim _lowCount As Integer
	Dim _midCount As Integer
	Dim FlagK As Integer
	Dim _fixedCount As Integer
	Dim _logScale As Integer
	Dim _document As ReportTypes.HeType
	''' <summary>
	''' Array fields from here on are Nothing until allocated, and indexing one earlier throws a
	''' NullReferenceException. Only _sections and _rulers are sized in New.
	''' </summary>
	Dim _extraObjects() As Object
	Dim _sections() As ReportTypes.SectionListType
	Dim _matPrinter As MatrixPrinter.MatPrintType
	Dim _factors() As Factors.FactorType
	''' <summary>
	''' Labels holds DataTypes.ValueType items and _labels holds strings, so they are separate
	''' arrays despite the similar names.
	''' </summary>
	Dim Labels() As DataTypes.ValueType
	Dim _rulers() As ReportTypes.RulerType
	Dim _labels() As String
	Dim _levels() As Double
	Dim _indexes() As Integer
	Dim Ranks() As Double
	Dim _fitted() As Double
	Dim _residuals() As Double
	Dim _forwardFilter() As Double
	Dim _extendedSeries() As Double
	Dim _trialValues() As Double
	Dim _standardError() As Double
	Dim _backwardSeries() As Double
	Dim _positions() As Double
	Dim _energyValues() As Double
	Dim SmoothedValues() As Double
	Dim _resistanceValues() As Double
	Dim _inductanceValues() As Double
	Dim _columnHeaders() As String
	Dim _capacitanceValues() As Double
	Dim _filterCoefficientsB() As Double
	Dim _admittanceValues() As Double
	Dim _conductanceValues() As Double
	Dim _correlation(,) As Double
	Dim _auxValues() As Double
	Dim _table(,) As Double
	Dim Correlations() As Double
	Dim PartialSums() As Double
	Dim _matrixValues(,) As Double
	Dim _sliceValues() As Double
	Dim _weightValues() As Double
	Dim _baseValues() As Double
	Dim _denominatorCoefficients() As Double
	Dim _curveValues() As Double
	Dim _edgeValues() As Double
	Dim _splineValues() As Double
	Dim _rawValues() As Double
	Dim _cacheValues() As Double
	Dim _jacobian(,) As Double
	Dim _offsets() As Double
	Dim _orderValues() As Integer
	Dim TextList() As String
	Dim LabelList() As String
	Dim _countValues() As Integer
	Dim _cachedObjects() As Object
	Dim _items() As ReportTypes.CellRecord
	Dim _panel As FENBEFEN.PanelFrm
	Dim _lowValues() As Double
	Dim _highValues() As Double
	Dim LengthA As Integer
	Dim LengthB As Integer
	Dim _limitCount As Integer
	Dim _totalCount As Integer

	''' <summary>
	''' Allocates the two arrays whose sizes are fixed for the class, and all other fields keep
	''' their default values.
	''' </summary>
	Public Sub New()
		' An upper bound of 1 gives two section slots, indices 0 and 1.
		_sections = New ReportTypes.SectionListType(1) {}
		' An upper bound of 14 gives fifteen rulers, indices 0 through 14. LoadRulerTemplates
		' passes this same 14, so resizing the array here means checking that call too.
		_rulers = New ReportTypes.RulerType(14) {}
	End Sub

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub LoadRulerTemplates()
        ' Works on the array created in New, so calling this before the constructor has run, or
        ' after _rulers is replaced by a shorter array, leaves the 14 out of step with the array's
        ' real bound.
        ReportPrinter.SetStandardRulers(_rulers, 14)
    End Sub

End Class
End Namespace
