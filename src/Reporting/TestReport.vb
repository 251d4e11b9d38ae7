' Declares the private fields of one part of the partial TestReport class. They cover report text
' and export settings, counts and indices, statistical results such as the p-value, t statistic
' and confidence bounds, arrays of tests and entries, and a panel form reference.
Namespace Reporting
	Friend NotInheritable Partial Class TestReport

        'Procedure Options
		Private _reportTitle As String
		Private _reportSubtitle As String
		Private _reportFooter As String
		Private _reportAuthor As String
		Private _reportDate As String
		Private _numberFormat As String
		''' <summary>
		''' Numeric fields start at zero and String fields start at Nothing until they are assigned.
		''' </summary>
		Private _rowCount As Integer
		Private _columnCount As Integer
		Private _pageIndex As Integer
		''' <summary>
		''' These fields are typed as Object, so each can hold a value of any type and starts as
		''' Nothing.
		''' </summary>
		Private _leftValue As Object
		Private _rightValue As Object
		Private _resultValue As Object
		Private _tagValue As Object
		Private _sourceObject As Object
		Private _targetObject As Object
		Private _sampleSize As Integer
		Private _groupCount As Integer
		Private _degreesOfFreedom As Integer
		Private _selectedLabel As String
		Private _threshold As Double
		Private _itemCount As Integer
	    Private _document As ReportTypes.HeType
		''' <summary>
		''' The 2 is an upper index, so this array holds three elements, indices 0 to 2.
		''' </summary>
		Private _hypothesisTests(2) As PoissonModels.HypoType
		''' <summary>
		''' Upper bound 1 gives two elements, indices 0 and 1.
		''' </summary>
		Private _sectionLists(1) As ReportTypes.SectionListType
		''' <summary>
		''' Declared without bounds, so this array is Nothing until a ReDim or an assignment sizes
		''' it, and indexing it before then fails.
		''' </summary>
		Private _rawValues() As Object
		Private _labels() As String
		Private _rulerData As ReportTypes.RulerType
		Private _meanOne As Boundaries.MeanType
		Private _meanTwo As Boundaries.MeanType
		Private _ttestPrimary As Boundaries.Ttest2TwoMeansType
		Private _ttestSecondary As Boundaries.Ttest2TwoMeansType
		Private _ttestTertiary As Boundaries.Ttest2TwoMeansType
		Private _outputPath As String
		Private _outputName As String
		Private _exportFormat As String
		Private _exportNote As String

		'Data Options
		Private _sumOfSquares As Double
		Private _standardError As Double
		Private _pValue As Double
		Private _tStatistic As Double
		Private _confidenceLow As Double
		Private _confidenceHigh As Double
		Private _firstSigma As Double
		Private _secondSigma As Double
		Private _effectSize As Double
		Private _weight As Double
		Private _variance As Double
		Private _groupOneSize As Integer
		Private _groupTwoSize As Integer
		Private _groupOneCount As Integer
		Private _groupTwoCount As Integer
		Private _minimumCount As Integer
		Private _maximumCount As Integer
		Private _firstIndex As Integer
		Private _secondIndex As Integer
		Private _thirdIndex As Integer
		Private _fourthIndex As Integer
		Private _fifthIndex As Integer
		Private _sixthIndex As Integer
		Private _seventhIndex As Integer
		Private _scoreOne As Double
		Private _scoreTwo As Double
		''' <summary>
		''' Unsized like the arrays above, so it needs a ReDim before any element is read or
		''' written.
		''' </summary>
		Private _resultEntries() As ReportTypes.CellRecord

		Private _panelForm As FENBEFEN.PanelFrm
	End Class
End Namespace
