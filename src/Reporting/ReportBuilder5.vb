Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder5
#Region " Dimensioning Section "
    'Data variables
    Private _ownerContext As Object  'DataGrid variable
    ''' <summary>
    ''' These fields are Private, but every Partial part of ReportBuilder5 shares them, so a rename
    ''' or type change reaches all of those parts.
    ''' </summary>
    Private _itemCount As Integer    'number of data values (sample size)
    Private _currentColumn As Integer    'number of independent variables
    Private _columnCount As Integer  'number of X's in regression
    Private _leverageCutoff As Double 'variance of Y, used in R-Square calcs
    Private _sectionNumber As Integer  'the number of rows in the X matrix
    Private _endIndex As Integer  'the number of columns in the X matrix
    ''' <summary>
    ''' Starts as Nothing, which the VB = operator treats as equal to an empty string, but calling a
    ''' String method on it throws.
    ''' </summary>
    Private _numberFormat As String
    Private _labelText As String
    Private _seriesIndex As Integer
    Private _pointCount As Integer
    Private _minValue As Double
    Private _maxValue As Double
    ''' <summary>
    ''' The degree-of-freedom fields start at 0, and Double division by them before they are set
    ''' gives Infinity or NaN rather than an exception.
    ''' </summary>
    Private _dfRegression As Double
    Private _dfRegressionPartial As Double
    Private _dfeValue As Double
    Private _dfResidual As Double
    Private _dfResidualPartial As Double
    ''' <summary>
    ''' Declared without bounds, so the grid is Nothing until a ReDim sizes it, and ReDim Preserve
    ''' can then change only its second dimension.
    ''' </summary>
    Private _valueGrid(,) As Double
    Private _dffitsCutoff As Double
    Private _precision As Integer
    Private _adjustedAlpha As Double
    Private _rightMargin As Double
    Private _topMargin As Double
    Private _panelForm As FENBEFEN.PanelFrm
    Private _valueHolder As DataTypes.ValueType
    Private _minX As Double
    'Data Stuff
    Private _visibleIndices() As Integer 'a dim'd array of values in data array to ignore
    Private _rotation As Double 'variable used to create missing value arrays
    'Centroid Section Variables
    Private _header As ReportTypes.HeType
    Private _selectedIndices() As Integer 'a dim'd array of original value index
    Private _activeIndex As Integer 'the number of rows in the X matrix
    Private _fileName As String 'holds choices for covar or corr centrioding
    Private _rowIndex As Integer
    Private _rowIndex2 As Integer
    Private _gridColumns As Integer 'number of rows (for expanded readin)
    Private _gridRows As Integer 'number of cols (for expanded readin)
    Private _primaryInput As ReportTypes.ScatPlotInType
    Private _secondaryInput As ReportTypes.ScatPlotInType
    'Sweep Section Variables
    Private _legendPosition As Integer
    Private _fontSize As Integer
    Private _lineWidth As Integer
    Private _markerSize As Integer
    Private _xIndex As Integer
    Private _alphaIndex As Integer
    Private _pageCount As Integer
    Private _sectionCount2 As Integer  'case number for leverage plots
    Private _linesOnPage As Integer  'case number for leverage plots
    Private _elementValues() As Double
    'mlr section variables
    Private _model As BootSettings.MRType 'MLR Running type flag
    ''' <summary>
    ''' Like the grid above, this two-dimensional array is Nothing until sized, and only its last
    ''' dimension can change under ReDim Preserve.
    ''' </summary>
    Private _resultTable(,) As Double 'contains the xpx inverse matrix
    Private _density As Double 'number of betas in betas array
    Private _accumulatedText As String 'title for reporting MLR table
    Private _subModel As CategoryModels.MRSubMDLType 'sub-model type
    Private _thickness As Double 'error sums of squares for reduced models
    'subsets section variables
    Private _materialPrint As MatrixPrinter.MatPrintType
    Private _firstRow As Integer 'pointer to the first independent variable 
    Private _lastRow As Integer 'number of possible x's on equation (c13 minus irrelevant x's)
    Private _baseOffset As Integer 'number used to ID later outcomes
    Private _lastColumn As Integer 'number of rows in the StoreFrm
    Private _repeatCount As Integer 'number of columns in the StoreFrm
    Private _iterations As Integer 'total number of StoreFrme items
    Private _dataRows() As ReportTypes.CellRecord 'used to determine which values to report in later sumps
    'diagnostics and valid variables
    Private _xAxisLabel As String
    Private _yAxisLabel As String
    Private _zAxisLabel As String
    Private _observation As PoissonModels.MLObsType
    ''' <summary>
    ''' Elements are Object, so numbers stored here are boxed and must be converted back before
    ''' arithmetic.
    ''' </summary>
    Private _rowValues As Object() 'data array as a variant
    Private _fStatistic As Double
    Private _pValue As Double
    Private _fStatisticPartial As Double
    Private _median As Double
    Private _sampleCount As Integer 'degree of error freedom
    Private _betaValue As Double 'residual in correlation tests
    Private _breakIndices() As Integer
    Private _displayText As String 'used to create error tranformation
    Private _intercept As Double 'end value for power loop 1.5 to c with .1 steps
    Private _markerIndex As Integer 'number of cols in sumcrossprod minus c
    Private _labelIndex As Integer 'number of rows in the StoreFrm
    Private _minRange As Double 'holds the sigma in the transformation of Y 
    Private _maxRange As Double 'holds the sigma in the transformation of Y 
    Private _currentRow As PoissonModels.ObservationRecord
    Private _upperBound As PoissonModels.ObservationRecord
    'StoreFrm pointers
    Private _regression As ClusterModel.RegressionType
    Private _correlation As Double
    Private _previousResidual As Double
    Private _rSquaredChange As Double
    Private _columnHeaders() As String 'on form
    Private _rowHeaders() As String 'variable title for error message
    Private _gap As Double 'variable value for error message
    Private _captions() As String
    Private _rulerCount As Integer
    Private _rulers() As ReportTypes.RulerType
    Private _activeSection As Integer
    Private _highlightIndices() As Integer
    Private _dwDenominator As Double
    Private _sectionCount As Integer 'form index
    Private _sectionLists() As ReportTypes.SectionListType
    Private _dwNumerator As Double 'stores the x value for later dia calcs
    Private _scatterPlots() As ScatterPlots.ScatterPlotType 'crit value plot ptr
    Private _footer As String 'residual selection flag
    Private _plotBuilder As ReportTypes.ScatPlotMakeType
    Private _xOffset As Double 'the individual item used to dim the plot arrays
    Private _textLineCount As Integer 'number of spec vectors bing tested
    Private _evidenceSum As Double 'critical value of Hotelling
    'error message
    Private _totalEvents As Double
    Private _cumulativePercent As Double 'value used to transform response values (power or log)
    'Text ListBoxes
    Private _rowLabels() As String 'a string arry that temporarly holds changing lisbox data
    Private _textLayout As ScatterPlots.TextLineStructure 'used to show dummy values
    Private _exportNames() As String 'the string arry of names for the response (dependent) variables
    Private _columnLabels() As String 'the string arry of names for the model building variables
    Private _indexLabels() As String 'the string arry of names for the required variables
    Private _viewSettings As ReportTypes.AxisSettingsType
    'strings for reporting in ANOVA table
    Private _defaultFormat As String 'error term from anova table
    Private _clTypeText As String 'model term from anova table
    ''' <summary>
    ''' These holders start as Nothing and keep the type of whatever was last assigned, so code
    ''' reading them must check that type before use.
    ''' </summary>
    Private _cachedValue As Object 'temrary getcolarray holder
    Private _pendingValue As Object
    Private _lastValue As Object
    Private _revision As Integer 'goodness of fit
    Private _alphaChoice As Integer 'used in GOF calc
    Private _outputLabels() As String 'used for GOF calculations
    Private _errors() As String
    Private _argumentList() As Object 'Used in GOF calc
    Private _helpText As String 'used to create a tranform name
    Private _cachedItems() As Object
    Private _templateName As String
    Private _generation As Integer 'loop controller when zooming in on plot PNG files
    ''' <summary>
    ''' Starts as False until assigned.
    ''' </summary>
    Private _isAlternate As Boolean 'used in regressions to determine case level

#End Region 'Dimensioning Section

End Class
End Namespace
