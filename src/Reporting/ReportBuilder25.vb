' Keeps the private state of a partial report builder: integer counters and flags,
' double-precision bounds and ratios, label and format strings, and arrays of values, labels,
' sections, rulers and plot records. InitializeRulers is the only routine that acts on this state
' here. It passes the ruler array to ReportPrinter.SetStandardRulers so the report's tables get
' their rulers. The System.Math import lets this file call Math members without qualifying them.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

   ''' <summary>
   ''' Dim at class level declares Private fields. Every part of the partial class can reach them,
   ''' but nothing outside the class can. Int32 and Double fields start at zero until code assigns
   ''' them.
   ''' </summary>
   Dim _rowCount As Int32
   Dim _firstRatio As Double
   Dim _showDeviation As Int32
   Dim _pageIndex As Int32
   Dim _maxDeviation As Double
   Dim _minDeviation As Double
   Dim _startRow As Int32
   Dim _sectionOpen As Int32
   Dim _cycleLimit As Int32
   Dim _reportMode As Int32
   ''' <summary>
   ''' String fields start as Nothing rather than an empty string, so code that reads them before
   ''' assigning must handle Nothing.
   ''' </summary>
   Dim _formatFirstColumn As String
   Dim _labelText As String
   Dim _labelCode As String
   Dim _unitText As String
   Dim _dateText As String
   Dim _notes As String
   Dim _sourceName As String
   Dim _authorName As String
   Dim _versionText As String
   Dim _deviationPercent As Double
   Dim _commentText As String
   Dim _headerText As String
   Dim _footerText As String
   Dim _dataRow As Int32
   Dim _codeIndex As Int32
   Dim _missingCount As Int32
   Dim _scaleFactor As Double
   Dim _linePosition As Int32
   Dim _observationCount As Int32
   Dim _lineCount As Int32
   Dim _rowIndex As Int32
   Dim _startValue As Double
   Dim _upperBound As Double
   Dim _lowerBound As Double
   Dim _pointCount As Int32
   Dim _seriesCount As Int32
   Dim _seriesLabel As String
   Dim _factorCount As Int32
   Dim _sampleCount As Int32
   Dim _groupCount As Int32
   Dim _groupName As String
   Dim _formatIndex As Int32
   Dim _dataLength As Int32
   Dim _fitOrder As Int32
   Dim _passCount As Int32
   Dim _ratioColumn As Int32
   Dim _minDeviationColumn As Int32
   Dim _maxDeviationColumn As Int32
   Dim _tolerancePercent As Double
   Dim _fitEnabled As Int32
   Dim _linearEnabled As Int32
   Dim _constantEnabled As Int32
   Dim _optionCount As Int32
   Dim _rowStride As Int32
   Dim _columnStride As Int32
   Dim _sheetVersion As Int32
   Dim _sectionCount As Int32
   Dim _cellCount As Int32
   Dim _resultCount As Int32
   Dim _outputPath As String
   Dim _randomSeed As Int32
   Dim _coefficient As Double
   Dim _formatNumeric As String
   Dim _formatFixed As String
   Dim _showTotals As Int32
   Dim _fillIndex As Int32
   ''' <summary>
   ''' Array fields stay Nothing until something allocates them with ReDim or assigns an array, so
   ''' any indexing must come after that.
   ''' </summary>
   Dim _values() As Double
   Dim _settings As SectionVariable.ReportData
   Dim _iterations() As SectionVariable.FBIterType
   Dim _parameters() As SectionVariable.Cell2
   Dim _columnOrder() As Int32
   Dim _sectionOrder() As Int32
   Dim _cell As ReportTypes.HeType
   Dim _scatterInput As ReportTypes.ScatPlotInType
   Dim _upperLabel As Object
   Dim _lowerLabel As Object
   Dim _factors() As Factors.FactorType
   Dim _factorValues() As Double
   Dim _labels() As String
   Dim _rowValues() As Object
   Dim _counts() As Int32
   Dim _observedValues() As Double
   ''' <summary>
   ''' A rectangular two-dimensional array of doubles, read and written with two subscripts.
   ''' </summary>
   Dim _matrix(,) As Double
   Dim _betaFormat As String
   Dim _expectedValues() As Double
   Dim _sectionNames() As String
   Dim _rulers() As ReportTypes.RulerType
   Dim _sectionLists() As ReportTypes.SectionListType
   Dim _scatterPlots() As ScatterPlots.ScatterPlotType
   Dim _scatterBuilder As ReportTypes.ScatPlotMakeType
   Dim _headers() As String
   Dim _footers() As String
   Dim _rowLabels() As String
   Dim _columnLabels() As String
   Dim _rowNames() As String
   Dim _columnNames() As String
   Dim _rowSpans() As Int32
   Dim _chartOptions As ReportTypes.AxisSettingsType
   Dim _valueSettings() As DataTypes.ValueType
   Dim _valueNames() As String
   Dim _valueCells() As Object
   Dim _decimalDigits As Int32
   Dim _selectedSection As Int32
   Dim _sectionIndex As Int32
   Dim _rowLimit As Int32
   Dim _colCount As Int32
   Dim _formats() As ReportTypes.CellRecord
   ''' <summary>
   ''' Holds a single panel form reference, which is Nothing until assigned.
   ''' </summary>
   Dim _panel As FENBEFEN.PanelFrm

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' _rulers is passed in its current state, together with the fixed value 15. The standard
        ' ruler setup is left entirely to SetStandardRulers.
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

End Class
End Namespace
