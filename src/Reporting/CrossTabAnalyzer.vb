Namespace Reporting
Partial Friend NotInheritable Class CrossTabAnalyzer

    Private _rowCount As Integer
    ''' <summary>
    ''' Strings start as Nothing. The &amp; operator and Len treat that as empty, but calling String
    ''' methods on it throws.
    ''' </summary>
    Private _title As String
    Private _marginTop As Double
    Private _columnCount As Integer
    Private _gridRows As Integer
    Private _gridColumns As Integer
    Private _scaleX As Double
    Private _scaleY As Double
    Private _labelFontSize As Integer
    Private _tickCount As Integer
    Private _legendPosition As Integer
    Private _minValue As Double
    Private _maxValue As Double
    Private _seriesIndex As Integer
    Private _pointSize As Integer
    Private _lineWidth As Integer
    Private _markerStyle As Integer
    Private _colorIndex As Integer
    Private _dashStyle As Integer
    Private _precision As Integer
    Private _sectionCount As Integer
    Private _selectedSection As Integer
    Private _zoomLevel As Integer
    Private _offsetX As Integer
    Private _offsetY As Integer
    Private _axisFlags As Integer
    Private _startIndex As Integer
    Private _endIndex As Integer
    Private _stepCount As Integer
    Private _repeatCount As Integer
    Private _outlineWidth As Integer
    Private _shadowOffset As Integer
    Private _hatchMode As Integer
    Private _printMode As Integer
    Private _exportFormat As Integer
    Private _gridMode As Integer
    Private _tickLength As Integer
    Private _minorTickCount As Integer
    Private _majorTickCount As Integer
    Private _labelAngle As Integer
    Private _decimalPlaces As Integer
    Private _fontStyle As Integer
    Private _borderStyle As Integer
    Private _headerText As String
    Private _footerLines As Integer
    Private _pageMargin As Integer
    Private _footerText As String
    Private _lineStyle As SectionVariable.CellFormat
    ''' <summary>
    ''' Arrays declared with empty parentheses start as Nothing. Length, UBound or indexing on them
    ''' throws until a ReDim allocates them.
    ''' </summary>
    Private _cellItems() As SectionVariable.CellItem
    Private _rulerItems() As SectionVariable.AxisItem
    ''' <summary>
    ''' This array has four dimensions and no size yet. It stays Nothing until a ReDim sets all four
    ''' bounds, so GetUpperBound or indexing before then throws.
    ''' </summary>
    Private _gridCells(,,,) As SectionVariable.GridCell
    Private _selectedIndex As Integer
    Private _heSettings As ReportTypes.HeType
    Private _scatPlotInput As ReportTypes.ScatPlotInType
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    ''' <summary>
    ''' Declared with upper bound 1, so it starts with two elements, indexes 0 and 1, because VB
    ''' array bounds are inclusive.
    ''' </summary>
    Private _sectionLists(1) As ReportTypes.SectionListType
    Private _values() As DataTypes.ValueType
    Private _scatPlotMaker As ReportTypes.ScatPlotMakeType
    Private _rulers() As ReportTypes.RulerType
    Private _labels() As String
    Private _linePlotParams As ChartTypes.LinePlotParmsType
    Private _seriesNames() As String
    Private _tagObjects() As Object
    Private _cachedObjects() As Object
    Private _extraObjects() As Object
    Private _blockItems() As SectionModels.BlockItem
    Private _columnHeaders() As String
    Private _rowHeaders() As String
    Private _initialRow As Integer
    Private _initialColumn As Integer
    Private _lastRow As Integer
    Private _fileName As String
    Private _printWidth As Integer
    Private _printHeight As Integer
    Private _pixelWidth As Integer
    Private _pixelHeight As Integer
    Private _dpi As Integer
    Private _xOrigin As Double
    Private _yOrigin As Double
    ''' <summary>
    ''' Doubles start at 0, so dividing by _xScale or _yScale before they are set gives Infinity or
    ''' NaN, not an exception.
    ''' </summary>
    Private _xScale As Double
    Private _yScale As Double
    Private _xMin As Double
    Private _yMin As Double
    Private _zoom As Double
    Private _firstVisible As Integer
    Private _lastVisible As Integer
    Private _leftMargin As Integer
    Private _rightMargin As Integer
    Private _topMargin As Double
    Private _bottomMargin As Double
    Private _gapWidth As Double
    Private _barWidth As Double
    Private _lineSpacing As Double
    Private _xValues() As Double
    Private _yValues() As Double
    Private _sectionItems() As ReportTypes.CellRecord
    Private _panel As FENBEFEN.PanelFrm
    Private _weights() As Double
    Private _startRow As Integer
    Private _endRow As Integer

End Class
End Namespace
