' Declares the private working state of a report builder: page, section, group and row counters,
' index arrays, scatter and forest plot inputs, rulers, captions and sample statistics.
Namespace Reporting
Partial Friend NotInheritable Class PlotReportBuilder


	''' <summary>
	''' Dim at class level makes each field Private, and numeric fields start at zero until
	''' assigned.
	''' </summary>
	Dim _headerWritten As Integer, _selectedIndex As Integer
	Dim _panel As FENBEFEN.PanelFrm
	Dim _sectionIndex As Integer
	Dim _pageTitle As String
	''' <summary>
	''' Arrays declared with empty parentheses stay Nothing until sized with ReDim, so reading an
	''' element before that throws.
	''' </summary>
	Dim _rowIndexes() As Integer
	Dim _groupLabels() As String
	Dim _isSortedByGroup As Boolean
	Dim _pageHeader As ReportTypes.HeType
	Dim _svRowIndex As Integer

	Dim _useAltLayout As Integer, _scatterInputA As ReportTypes.ScatPlotInType, _scatterInputB As ReportTypes.ScatPlotInType
	Dim _scatterInputC As ReportTypes.ScatPlotInType, _forestOutputIndex As Integer, _plotGroupIndex As Integer
	Dim _rowsWritten As Integer, _groupRow As Integer, _groupSectionRow As Integer, _sectionCounter As Integer
	Dim _columnCounter As Integer, _valueCounter As Integer, _rowInGroup As Integer
	Dim _dataSet As ModelTypes2.ExperimentSettings
	Dim _forestRows() As ModelTypes2.ProbeRecord
	Dim _sectionRows() As ModelTypes2.ChipResult
	Dim _pendingRows As Integer, _metaFileCount As Integer
	Dim _plotDefinitions() As ReportTypes.CellRecord
	Dim _columnIndex As Integer

	Dim _forestSubType As FENBEFEN.Enums._ForestSubType
	Dim _layoutMode As Integer
	Dim _sectionWeights() As Double
	Dim _varNames() As String
	Dim _varLabels() As String
	''' <summary>
	''' Visual Basic array bounds give the upper index, so this holds four rulers, indexes 0 through
	''' 3.
	''' </summary>
	Dim _rulers(3) As ReportTypes.RulerType
	Dim _plotIndex As Integer
	Dim _rulerIndex As Integer
	''' <summary>
	''' Upper bound 1 gives two section lists, at indexes 0 and 1.
	''' </summary>
	Dim _sectionLists(1) As ReportTypes.SectionListType

	Dim _sectionIds() As Integer
	Dim _scatterPlots() As ScatterPlots.ScatterPlotType
	Dim _plotSuffix As String
	Dim _forestBuilder As ReportTypes.ScatPlotMakeType
	Dim _titleWritten As Integer
	Dim _statsInfo As ReportTypes.AxisSettingsType

	Dim _groupCaption As String
	Dim _varCaption As String
	Dim _outcomeLabel As String
	Dim _timeLabel As String
	Dim _rangeLabel As String
	Dim _footerLabel As String
	Dim _dataHolder As Object
	Dim _factors() As Factors.FactorType
	Dim _sampleSE As Double
	''' <summary>
	''' Upper bound 4 gives five file names, indexes 0 to 4, each Nothing until assigned.
	''' </summary>
	Dim _metaFileNames(4) As String
	Dim _tempValues() As Object
	Dim _inputString As String
	Dim _sampleMeans() As Double
	Dim _labelValues() As Object
	Dim _elementLabel As String
	Dim _scaleFactor As Double
	Dim _summaryText As String

End Class
End Namespace
