Namespace Reporting
Partial Friend NotInheritable Class ChartForm

#Region "Local Variables"
    ''' <summary>
    ''' Numeric fields start at 0 and strings at Nothing, since the constructor sets none of them.
    ''' </summary>
    Private _marginLeft As Integer
    Private _title As String
    Private _scaleX As Double
    Private _marginRight As Integer
    Private _marginTop As Integer
    Private _marginBottom As Integer
    Private _comparison As Double
    Private _maxX As Double
    Private _matchedBlock As Integer
    Private _labelCount As Integer
    Private _missingResponseCount As Integer
    Private _rowGroup As Double
    Private _frequency As Double
    Private _missingCount As Integer
    Private _lineWidth As Integer
    Private _rowNumber As Integer
    Private _axisIndex As Integer
    Private _selectedIndex As Integer
    Private _maxVarNo As Integer
    Private _loopIndex As Integer
    Private _sectionIndex As Integer
    Private _sectionCount As Integer
    Private _pageIndex As Integer
    Private _pageCount As Integer
    Private _colorIndex As Integer
    Private _markerStyle As Integer
    Private _decimalPlaces As Integer
    Private _precision As Integer
    Private _dataRows As Integer
    Private _dataColumns As Integer
    Private _valueCount As Integer
    Private _itemCount As Integer
    Private _firstIndex As Integer
    Private _lastIndex As Integer
    Private _startIndex As Integer
    Private _endIndex As Integer
    Private _stepSize As Integer
    Private _offset As Integer
    Private _flags As Integer
    Private _mode As Integer
    Private _option As Integer
    Private _kind As Integer
    Private _code As Integer
    Private _fileName As String
    Private _otherReadErrors As Integer
    Private _readErrors As Integer
    Private _errorMessage As String
#End Region

#Region "Filled Text Box Variables"

    'text parameter variables
    Private _format As SectionVariable.CellFormat
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until ReDim or an assignment gives it a size;
    ''' reading it before then throws. The same holds for every other array field in this class.
    ''' </summary>
    Private _entries() As SectionVariable.CellItem

    'ColumnListParms for column lists
    Private _seriesData() As SectionVariable.AxisItem

    'A 4 d array for filled variables
    Private _gridCube(,,,) As SectionVariable.GridCell

    'Plotting parameters
    Private _selection As Integer  'Number of plots on the page

    'Height, Type, and Plot type.  See ReportTypes for values
    Private _headerSettings As ReportTypes.HeType
    Private _scatterInput As ReportTypes.ScatPlotInType
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _sectionLists() As ReportTypes.SectionListType

    'Arrays for filled variables
    Private _values() As DataTypes.ValueType 'Name of variables
    Private _scatterMaker As ReportTypes.ScatPlotMakeType
    Private _rulers() As ReportTypes.RulerType
    Private _labels() As String
    Private _linePlotParams As ChartTypes.LinePlotParmsType
    Private _rowNames() As String
    Private _cellValues() As Object
    Private _rowValues() As Object
    Private _columnValues() As Object
    Private _chartParts() As SectionModels.BlockItem

    'name of output record
    Private _columnNames() As String
    Private _seriesNames() As String

    'state variables
    Private _currentBlock As Integer 'Main loop variable-i.e., current main section number
    Private _rejectRow As Integer 'Current variable in the lstVar
    Private _groupIndex As Integer 'Text list index

    Private _blockName As String 'Temporary storage
    Private _rowResponse As Integer 'Temporary storage
    Private _otherEntryIndex As Integer 'Temporary storage
    Private _entryIndex As Integer 'Temporary storage
    Private _blockIndex As Integer 'Temporary storage
    Private _columnResponse As Integer 'Dimension for ListBoxPrint and TablePrint local vars

#End Region

#Region "Parameters"

    Private _xOffset As Double 'Width of plotting area minus all non-text stuff
    Private _yOffset As Double 'Height of plots on screen
    Private _xScale As Double 'Minimum height allowed for a Column List
    Private _yScale As Double 'Height of page (Either 11 or 14 inches)
    Private _xStep As Double 'Actual page layout width
    Private _yStep As Double 'Minimum width of a print page, in inches
    Private _rotationAngle As Double 'Spacing between 1 inch box lines
    Private _zoomLevel As Integer 'Lines available in one record
    Private _hitIndex As Integer 'Standard record size
    Private _hoverIndex As Integer 'Number of plots on a page
    Private _dragIndex As Integer 'Number of characters per line
    Private _xDeviation As Double 'Default width of report
    Private _upperBound As Double 'Minimum width of report
    Private _meanValue As Double 'Maximum width of report
    Private _spreadValue As Double 'Width of page
    Private _yDeviation As Double 'Length of trace
    Private _xValues() As Double 'Array to temporarily store text box setting
    Private _yValues() As Double  'Array to temporarily store text box setting
    Private _cellStyles() As ReportTypes.CellRecord

    'Shared Variables needed throughout module
    Private _panelForm As FENBEFEN.PanelFrm 'frmPanel form
    Private _weights() As Double 'Temporary holding variable for plot info, 2nd is "From", 3rd is "Through"
    Private _sampleCount As Integer 'Void for sub calls
    Private _sampleIndex As Integer 'Temporary count variable

#End Region

    ''' <summary>
    ''' Only the section list array is created here; every other field keeps its default value until
    ''' something assigns it.
    ''' </summary>
    Public Sub New()
        ' The base constructor runs before the section list is allocated.
        MyBase.New()

        ' A Visual Basic array bound is the highest index, so this makes two section lists, at
        ' indices 0 and 1.
        _sectionLists = New ReportTypes.SectionListType(1) {}
    End Sub

End Class
End Namespace
