' Declares the private instance state of a non-inheritable partial reporting class: integer
' counters and indices, heading and title strings, flags, arrays, and inputs for scatter and
' forest plots. It has no methods or initializers, so every field starts at its type's default
' value.
Imports ReportModel
Imports Factors
Imports AnalysisModels
Imports ScatterPlots
Imports System.Drawing.Drawing2D
Imports RENLEVO_Nevron_Conversion
Imports FENBEFEN.Enums
Namespace Reporting
Partial Friend NotInheritable Class PlotBuilder
	''' <summary>
	''' In Visual Basic, each Integer field starts at zero, each Boolean at False, and each String
	''' at Nothing.
	''' </summary>
	Dim _groupHeaderWritten As Integer
	Dim _forestSpecIndex As Integer
	Dim _panelForm As FENBEFEN.PanelFrm
	Dim _groupIndex As Integer

	Dim _pageTitle As String
	''' <summary>
	''' Arrays declared with empty parentheses are Nothing until they are sized, so indexing them
	''' before that throws.
	''' </summary>
	Dim _sortKeys() As Integer
	Dim _groupLabels() As String
	Dim _useAlternateLayout As Boolean
	Dim _plotHeader As HeType
	Dim _svCursor As Integer
	Dim _layoutVariant As Integer
	Dim _scatterInputA As ScatPlotInType
	Dim _scatterInputB As ScatPlotInType
	Dim _scatterInputC As ScatPlotInType
	Dim _forestPanelIndex As Integer
	Dim _editPlotIndex As Integer
	Dim _sectionRowCount As Integer
	Dim _currentRow As Integer
	Dim _groupItemCount As Integer
	Dim _dataCount As Integer
	Dim _columnIndex As Integer
	Dim _lastColumn As Integer
	Dim _rowsOnPage As Integer
	Dim _analysisInput As ModelTypes2.ExperimentSettings
	Dim _forestRows() As DataPoint
	Dim _plotGroups() As ModelTypes2.ChipResult
	Dim _outputRowId As Integer
	Dim _metaFileCount As Integer
	Dim _plotSpecs() As ReportTypes.CellRecord
	Dim _columnCursor As Integer
	Dim _rowValues() As Object
	Dim _forestSubType As _ForestSubType
	Dim _plotMode As Integer
	Dim _rowWeights() As Double
	Dim _sectionTitles() As String
	Dim _variableNames() As String
	''' <summary>
	''' A bound of 3 gives four rulers, with indices 0 to 3.
	''' </summary>
	Dim _rulers(3) As RulerType
	Dim _plotIndex As Integer
	Dim _sectionCount As Integer
	''' <summary>
	''' A bound of 1 gives two section lists, with indices 0 and 1.
	''' </summary>
	Dim _sectionLists(1) As SectionListType
    Dim _groupSizes() As Integer

    Dim _scatterPlots() As ScatterPlotType
	Dim _exportPath As String
	Dim _scatterMaker As ScatPlotMakeType
	Dim _titleWritten As Integer

	Dim _plotOptions As PlotOptions

	Dim _groupHeading As String
	Dim _variableHeading As String
	Dim _xHeading As String
	Dim _yHeading As String
	Dim _statHeading As String
	Dim _footerText As String

	Dim _plotArgs As Object
	Dim _factors() As FactorType
	Dim _currentSe As Double

	''' <summary>
	''' A bound of 4 gives five file-name slots, with indices 0 to 4.
	''' </summary>
	Dim _metaFileNames(4) As String
	Dim _unitLabel As String
	Dim _thresholds() As Double
	Dim _trailingText As String
	Dim _defaultScale As Double

	Dim _subtitle As String


End Class
End Namespace
