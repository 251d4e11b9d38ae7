' Holds the working state of one part of a report class: counters, row and section indexes, data
' arrays, message text and Integer option switches for each report section. The only behaviour
' here is InitRulers, which fills the fixed ten-slot ruler array through ReportPrinter.
Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression
	Dim _filterState As Integer
	Dim _pendingRows As Integer
	Dim _lineCount As Integer
	''' <summary>
	''' Declared with upper bound 9, so it has ten slots, indexes 0 to 9.
	''' </summary>
	Dim _formatStrings(9) As String
	Dim _errorMessage As String
	Dim _parentPanel As FENBEFEN.PanelFrm

	Dim _columnCount As Integer
	Dim _lastValidRow As Integer

	Dim _filteredRowCount As Integer
	Dim _sectionCount As Integer
	Dim _observationCount As Integer
	Dim _bookmarkIndex As Integer
	Dim _sectionIndex As Integer
	Dim _dataRowCount As Integer
	''' <summary>
	''' Declared without bounds, so it stays Nothing until it is sized.
	''' </summary>
	Dim _rowKeys() As Integer
	Dim _nonMissingCount As Integer
	Dim _responseCount As Integer

	Dim _plotSpecs() As ReportTypes.CellRecord
	Dim _tableRow As Integer
	Dim _xValues() As Object
	Dim _yValues() As Double
	Dim _residualSums() As Double
	Dim _rowIndex As Integer

	Dim _totalRows As Integer
	Dim _labelTable() As String
	''' <summary>
	''' Ten slots, indexes 0 to 9. InitRulers passes 9, which matches this upper bound.
	''' </summary>
	Dim _rulers(9) As ReportTypes.RulerType
	''' <summary>
	''' Two entries, indexes 0 and 1.
	''' </summary>
	Dim _sectionLists(1) As ReportTypes.SectionListType
	Dim _showOlsSummary As Integer
	Dim _columnWidth As Integer
	Dim _labelWidth As Integer
	Dim _showFirstStage As Integer
	Dim _showResidualHistogram As Integer
	Dim _showHausmanTest As Integer

	Dim _showOlsCoefficients As Integer
	Dim _showSummaryReport As Integer
	Dim _showResidualProbabilityPlot As Integer
	Dim _showStructuralEquation As Integer
	Dim _showEstimates As Integer
	Dim _showResidualVsXPlots As Integer
	Dim _showResidualVsResponsePlot As Integer
	Dim _lineHeight As Integer
	''' <summary>
	''' Two-dimensional and unsized, so it is Nothing until it is given dimensions.
	''' </summary>
	Dim _crossTab As Integer(,)
	Dim _groupCount As Integer
	Dim _rowStart As Integer

	Dim _weightSum As Double
	Dim _nameOption As Integer

	Dim _warningMessage As String
	Dim _hausmanMessage As String
	Dim _rowWeight As Double '29Aug2008
	Dim _variableIndex As Integer '31Aug2008
	Dim _groupNames() As String  '6Sep2008
	Dim _sectionNames() As String  '6Sep2008
	Dim _rowData() As Object  '6Sep2008
	Dim _responseIndex As Integer '6Sep2008

	Dim _rawValues() As Object

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitRulers()
        ' The rulers stay unfilled until this call runs.
        ReportPrinter.SetStandardRulers(_rulers, 9)
    End Sub

End Class
End Namespace
