' Declares the private instance state of the DistanceAnalysis class. This state includes counters,
' scalar accumulators, one- and two-dimensional numeric arrays, label and header strings, and
' references to report, plot, factor and import types. No field has an initializer, so each Double
' and Integer starts at zero and each String and object reference starts as Nothing. Each dynamic
' array is Nothing until it is sized with ReDim. All fields are instance-level, so every method of
' the class reads and writes the same values, and a value left by one call stays visible to the
' next unless it is reset.
Namespace Reporting
Partial Friend NotInheritable Class DistanceAnalysis

    Private _scratchValue As Double
    Private SampleCount As Integer
    ''' <summary>
    ''' FactorCount and _factorCount are two separate fields because the underscore makes the names
    ''' differ, so assigning one leaves the other unchanged.
    ''' </summary>
    Private FactorCount As Integer
    ''' <summary>
    ''' Two-dimensional arrays such as this one must be sized with ReDim before use. ReDim Preserve
    ''' can change only the last dimension of such an array, so a resize that keeps contents cannot
    ''' grow the row count.
    ''' </summary>
    Private _centeredMatrix(,) As Double
    Private _diff As Double
    Private _minCorrelation As Double
    Private _scalingFactor As Double
    Private _outerIndex As Integer
    Private LabelNames() As String
    Private LabelCount As Integer
    Private _weightMatrix(,) As Double
    Private _pairIndexMatrix(,) As Integer
    Private _rowWeights() As Double
    Private RowCount As Integer
    Private _zeroIndex As Integer
    Private _sortedScores() As Double
    Private _rawValues() As Double
    Private _sortedIndices() As Integer
    Private _savedWeights() As Double
    Private _residual As Double
    Private _stressChange As Double
    Private _pairDistances() As Double
    Private _expectedValue As Double
    Private _squaredDistance As Double
    Private _expectedDistances() As Double

    Private _rowTotals() As Double
    Private _percentOfTotal As Double
    Private _vectorDifference As Double
    Private SelectedIndex As Integer
    Private _columnMaximums() As Double
    Private _columnMinimums() As Double
    Private _cumulativePercent As Double
    Private _eigenValues() As Double
    Private _eigenVectors(,) As Double
    Private _errorMessage As String
    Private _panel As FENBEFEN.PanelFrm

    Private _gradientMatrix(,) As Double
    Private _maxValue As Double
    Private _heWriter As ReportTypes.HeType

    Private _exitCode As Integer
    Private _clusterSizes() As Integer
    Private _pairRow As Integer
    Private _pairColumnItem As Integer
    Private _blockOffset As Integer
    Private _blockIndex As Integer
    Private _scatPlotIn As ReportTypes.ScatPlotInType
    Private _editItemIndex As Integer
    Private TickCount As Integer
    Private SectionCount As Integer
    Private _pairColumn As Integer
    Private LineWidth As Integer
    Private _rowRight As Integer
    Private _rowLeft As Integer
    Private _colRight As Integer
    Private _loopMid As Integer
    Private _pairSource As Integer
    Private _colLeft As Integer
    Private _loopLeft As Integer
    Private _levelTotals() As Integer
    Private NumericWidth As Integer
    Private _lastIndex As Integer
    Private _progressTicks As Integer
    Private _matrixColumns As Integer
    Private _matrixSize As Integer
    Private LastRow As Integer
    ''' <summary>
    ''' SeedValue is a separate field from _seedValue, so code that reads one sees nothing written
    ''' to the other.
    ''' </summary>
    Private SeedValue As Integer
    Private _writeCount As Integer
    Private _matrixRows As Integer

    Private _totalDistance As Double
    Private ReplicateCount As Integer

    Private ConfidenceLevel As Double

    Private MeanError As Double
    Private AlphaLevel As Double
    Private MissingFlags() As Integer
    ''' <summary>
    ''' _missingCount and MissingCount are separate counters, and both start at zero.
    ''' </summary>
    Private _missingCount As Integer

    Private ScaleMin As Double
    Private ScaleMax As Double
    Private _clusterWeights() As Double

    Private _seedValue As Integer
    Private _epsilon As Double
    Private _previousEnd As Integer
    Private _previousStart As Integer
    Private SubsetSize As Integer
    Private _tolerance As Double
    Private _randomStart As Integer
    Private _useColumnMode As Integer
    Private _maxIterations As Integer
    Private _itemCount As Integer
    Private _stepCursor As Integer

    Private VisibleRows As Integer
    Private _maxLevels As Integer
    Private _pairCounts(,) As Integer
    Private _countLimit As Integer
    ''' <summary>
    ''' MissingCount is separate from _missingCount, and neither is kept in step with MissingFlags
    ''' by its declaration.
    ''' </summary>
    Private MissingCount As Integer
    Private _pairLimit As Integer
    Private _pairLimitB As Integer
    Private _pairLimitC As Integer
    Private _factorCount As Integer
    Private _clusterMembers() As Integer
    Private _inputSize As Integer
    Private _reportHeight As Integer
    Private _reportWidth As Integer
    Private _mergeState As Integer
    Private _fileItems() As ReportTypes.CellRecord

    ''' <summary>
    ''' Elements of these Object arrays box any value type stored in them, and reading an element
    ''' back as a number or record needs an explicit conversion.
    ''' </summary>
    Private CellObjects() As Object
    Private _rowOrder() As Integer
    Private _percentChange As Double

    Private _percentFit As Double
    Private _columnOrder() As Integer
    Private _dimensionLimit As Integer
    Private TabIndex As Integer

    Private _levelCounts() As Integer
    Private _innerIndex As Integer

    Private _rowHeaders() As String
    Private _columnHeaders() As String
    Private _messages() As String

    ''' <summary>
    ''' Unlike the dynamic arrays, this array exists as soon as the object is created. It has eleven
    ''' slots, indices 0 through 10, and index 11 raises an IndexOutOfRangeException.
    ''' </summary>
    Private _rulers(10) As ReportTypes.RulerType

    Private _reportTitle As String

    Private _columnNorm As Double
    Private _rowNorm As Double

    Private _plotItemIndex As Integer
    Private _sectionIndex As Integer
    ''' <summary>
    ''' This array is allocated with the object and has two slots, indices 0 and 1. ReDim would be
    ''' needed before a third section could be stored.
    ''' </summary>
    Private _sectionList(1) As ReportTypes.SectionListType

    Private _writeSecondPlot As Integer
    Private _writeDetails As Integer
    Private _writePrimaryTable As Integer
    Private _writePlot As Integer
    Private _writeSectionTable As Integer
    Private _writeSummary As Integer
    Private _fittedDistance As Double
    Private _plotMode As Integer
    Private _plotTypes() As ScatterPlots.ScatterPlotType
    Private _plotTitle As String
    Private _scatPlotMake As ReportTypes.ScatPlotMakeType
    Private _columnSums(,) As Double
    Private _rowSums(,) As Double

    Private _rowLabel As String
    Private _columnLabel As String
    Private _sampleSize As Integer


    Private _clusterCentres() As Double
    Private _crossProducts(,) As Double
    Private _sumSquaresB As Double
    Private _dimensionErrors() As Double
    Private _sumSquaresA As Double

    Private _sumOfSquares As Double
    Private _maxStress As Double
    Private _sumSquaresRaw As Double

    Private _sumSquaresTotal As Double

    Private _ascendingCount As Integer
    Private _crossProductsB(,) As Double
    Private _factors() As Factors.FactorType
    Private _dimensionLabel As String
    Private _columnMean As Double
    Private _comparedCount As Integer
    Private _dimensionCount As Integer
    Private _selectedFactors() As Factors.FactorType
    Private _inputFile As String

    Private _varInfo As ImportModels.VarInfoType
    Private _valueItems() As DataTypes.ValueType


    Private _sectionTitles() As String
    Private _distance As Double
    Private _deltaX As Double
    Private _deltaY As Double

    ''' <summary>
    ''' Like the other (,) arrays, this one is Nothing until ReDim gives it both dimensions, so
    ''' reading it before sizing raises a NullReferenceException.
    ''' </summary>
    Private _bestCoordinates(,) As Double

    Private _stateObjects() As Object
    Private _headerText As String
    Private ExtraObjects() As Object
    Private _recordValues() As Double

    Private _labels() As String
    Private TagObjects() As Object
    Private _footerText As String

    ''' <summary>
    ''' Gradients is a one-dimensional array separate from the two-dimensional _gradientMatrix, and
    ''' sizing one does not size the other.
    ''' </summary>
    Private Gradients() As Double

End Class
End Namespace
