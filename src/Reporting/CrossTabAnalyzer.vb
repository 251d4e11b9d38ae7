' Holds the instance state of this partial class as plain fields: Integer counters and indices,
' Double layout and scale values, a run of numbered Integer section options, strings for titles
' and messages, and arrays of section, grid, axis, plot and value records.
Namespace Reporting
Partial Friend NotInheritable Class CrossTabAnalyzer

    ''' <summary>
    ''' Numeric fields start at 0 and String fields start at Nothing when an instance is created, so
    ''' any read before assignment sees those defaults.
    ''' </summary>
    Private _rowCount As Integer
    Private _title As String
    Private _marginTop As Double
    Private _columnCount As Integer
    Private _gridRows As Integer
    Private _gridColumns As Integer
    Private _comparison As Double
    Private _scaleY As Double
    Private _matchedLabel As Integer
    Private _responseColumn As Integer
    Private _missingResponseCount As Integer
    Private _rowGroup As Double
    Private _frequency As Double
    Private _missingCount As Integer
    Private _pointSize As Integer
    Private _rowIndex As Integer
    Private _markerStyle As Integer
    Private _pictureCount As Integer
    Private _maxVarNo As Integer
    Private _loopIndex As Integer
    Private _chosenSectionCount As Integer
    Private _selectedSection As Integer
    Private _zoomLevel As Integer
    Private _offsetX As Integer
    Private _offsetY As Integer
    Private _axisFlags As Integer
    Private _startIndex As Integer
    ''' <summary>
    ''' The numbered option fields are separate Integer members rather than an array, so each must
    ''' be read or set by its own name. Their suffixes are neither contiguous nor in order.
    ''' </summary>
    Private _sectionOption60 As Integer
    Private _sectionOption59 As Integer
    Private _sectionOption41 As Integer
    Private _sectionOption68 As Integer
    Private _sectionOption67 As Integer
    Private _sectionOption61 As Integer
    Private _sectionOption62 As Integer
    Private _sectionOption63 As Integer
    Private _sectionOption64 As Integer
    Private _sectionOption65 As Integer
    Private _sectionOption66 As Integer
    Private _sectionOption141 As Integer
    Private _sectionOption142 As Integer
    Private _sectionOption143 As Integer
    Private _sectionOption144 As Integer
    Private _sectionOption145 As Integer
    Private _headerText As String
    Private _readErrors As Integer
    Private _confidenceReadErrors As Integer
    Private _errorMessage As String
    Private _lineStyle As SectionVariable.CellFormat
    ''' <summary>
    ''' Arrays declared with empty parentheses are Nothing until they are allocated with ReDim or
    ''' assigned, so reading Length or an element before that raises NullReferenceException.
    ''' </summary>
    Private _cellItems() As SectionVariable.CellItem
    Private _rulerItems() As SectionVariable.AxisItem
    ''' <summary>
    ''' The three commas fix the rank at four, so any ReDim of this array must supply exactly four
    ''' bounds.
    ''' </summary>
    Private _gridCells(,,,) As SectionVariable.GridCell
    Private _selectedIndex As Integer
    Private _heSettings As ReportTypes.HeType
    Private _scatPlotInput As ReportTypes.ScatPlotInType
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    ''' <summary>
    ''' Declared with an upper bound of 1, so this array is allocated at construction with two
    ''' elements, indices 0 and 1, unlike the other arrays here.
    ''' </summary>
    Private _sectionLists(1) As ReportTypes.SectionListType
    Private _values() As DataTypes.ValueType
    Private _scatPlotMaker As ReportTypes.ScatPlotMakeType
    Private _rulers() As ReportTypes.RulerType
    Private _labels() As String
    Private _linePlotParams As ChartTypes.LinePlotParmsType
    Private _seriesNames() As String
    ''' <summary>
    ''' Object arrays accept elements of any type, so a value taken out needs a cast or late binding
    ''' before it can be used as its actual type.
    ''' </summary>
    Private _tagObjects() As Object
    Private _cachedObjects() As Object
    Private _extraObjects() As Object
    Private _blockItems() As SectionModels.BlockItem
    Private _columnHeaders() As String
    Private _rowHeaders() As String
    Private _groupIndex As Integer
    Private _rejectRow As Integer
    Private _lastRow As Integer
    Private _breakLabel As String
    Private _rowResponse As Integer
    Private _otherItemIndex As Integer
    Private _itemIndex As Integer
    Private _labelIndex As Integer
    Private _columnResponse As Integer
    Private _xOrigin As Double
    Private _yOrigin As Double
    Private _xScale As Double
    Private _yScale As Double
    Private _xMin As Double
    Private _yMin As Double
    Private _zoom As Double
    Private _firstVisible As Integer
    Private _lastVisible As Integer
    Private _leftMargin As Integer
    Private _rightMargin As Integer
    Private _xDeviation As Double
    Private _bottomMargin As Double
    Private _gapWidth As Double
    Private _barWidth As Double
    Private _yDeviation As Double
    Private _xValues() As Double
    Private _yValues() As Double
    Private _sectionItems() As ReportTypes.CellRecord
    ''' <summary>
    ''' Declaring this form reference does not create the form, so it stays Nothing until an
    ''' instance is assigned.
    ''' </summary>
    Private _panel As FENBEFEN.PanelFrm
    Private _responseValues() As Double
    Private _startRow As Integer
    Private _endRow As Integer

End Class
End Namespace
