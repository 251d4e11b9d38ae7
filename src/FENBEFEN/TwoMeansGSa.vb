Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa
    'Instance Variables - INPUT Group
    Dim _alphaLevel As Double
    ''' <summary>
    ''' Dim at class scope declares Private fields, so everything below is reachable only from
    ''' inside this class, including its other Partial declarations.
    ''' </summary>
    Dim _titleText As String
    ''' <summary>
    ''' String fields here and below start as Nothing. Joining one with &amp; treats Nothing as an
    ''' empty string, but calling a String member such as Length or Trim on it before it is assigned
    ''' throws NullReferenceException.
    ''' </summary>
    Dim _xAxisLabel As String
    Dim _betaLevel As Double
    Dim _outputPath As String
    ''' <summary>
    ''' Arrays declared with no bounds stay Nothing until they are assigned or ReDim'd, so UBound or
    ''' indexing on them throws until then.
    ''' </summary>
    Dim _cumulativeComplete() As Double
    ''' <summary>
    ''' ReDim without Preserve throws away whatever an array held. ReDim Preserve keeps existing
    ''' elements but can change only the last dimension, so code that grows these arrays step by
    ''' step has to use Preserve or it loses earlier entries.
    ''' </summary>
    Dim _completeIncrements() As Double
    Dim _subjects() As Reporting.Results.GSSubjectType
    Dim _design As Reporting.Results.GroupSequentialType
    ''' <summary>
    ''' Integer fields such as this one are 32-bit and start at 0. Visual Basic checks integer
    ''' arithmetic for overflow by default, so a result past 2,147,483,647 throws OverflowException
    ''' instead of wrapping to a negative number.
    ''' </summary>
    Dim _alphaCount As Integer
    Dim _powerLevel As Double
    Dim _boundaryValues() As Double
    Dim _spendingValues() As Double
    Dim _informationFractions() As Double
    ''' <summary>
    ''' UpperBounds is declared with Dim like its neighbours, so it is private even though its
    ''' casing differs. The same holds for MeanFormat, StdDevFormat, MeanStats, SectionIndex and
    ''' SubtitleText further down.
    ''' </summary>
    Dim UpperBounds() As Double
    Dim _breakParms As Reporting.ReportTypes.BreakParmType
    Dim _factorList() As Reporting.Factors.FactorType
    Dim _rowGroup As Integer
    Dim _groupOneCode As Integer
    Dim _groupTwoCode As Integer
    Dim _hazardRatio As Double
    ''' <summary>
    ''' Double fields start at 0 and are not set here, so any division by one of these values before
    ''' assignment gives Infinity or NaN, not an exception.
    ''' </summary>
    Dim _effectSize As Double
    Dim _group1Label As String
    Dim _maxIterations As Integer
    Dim _resultCode As Integer
    Dim _footerText As String
    Dim MeanFormat As String
    Dim _probFormat As String
    Dim StdDevFormat As String
    Dim _zFormat As String
    Dim _countFormat As String
    Dim _valueFormat As String

    'Instance Variables - OUTPUT Group
    Dim _infoFractionFormat As String
    Dim _spentFormat As String

    'Instance Variables - REPORT Group
    Dim _nominalLevelFormat As String
    Dim _boundFormat As String
    Dim _spentPercentFormat As String
    Dim _firstLabel As String
    Dim _caption As String
    Dim _subtitle As String
    ''' <summary>
    ''' Class-typed fields like this one hold Nothing until something assigns an instance to them.
    ''' Any member access before that throws NullReferenceException.
    ''' </summary>
    Dim _panel As PanelFrm
    Dim MeanStats As Reporting.Boundaries.GSMeanType
    Dim _interactionFactors() As Reporting.Factors.FactorType
    Dim _primaryLabel As String
    Dim _secondaryLabel As String
    Dim _report As Reporting.ReportTypes.HeType
    Dim _hypoValue As Double
    Dim _boxPlotSpec As Reporting.BoxPlotRendering.BoxPlotInStructure
    ''' <summary>
    ''' An enum field starts at the underlying value 0, whether or not the enum declares a member
    ''' with that value. A Select Case over its named members can therefore fall through to Case
    ''' Else, or match nothing, on a fresh instance.
    ''' </summary>
    Dim _inputKind As Enums._InputType
    Dim _currentIndex As Integer
    Dim _lastRow3 As Integer
    Dim _lookLimit As Integer
    Dim _numStages As Integer
    Dim _numPeriods As Integer
    Dim _sectionCount2 As Integer
    Dim _numRepeats As Integer
    Dim _tolerance As Double
    Dim _valueCell As Reporting.DataTypes.ValueType
    Dim _decimalPlaces As Integer
    Dim _formulaText As String
    Dim _looks() As Reporting.Boundaries.LookType
    Dim _covariateFactors() As Reporting.Factors.FactorType
    Dim _sheetName As String
    Dim _rangeName As String
    Dim _pathPrefix As String
    Dim _maxObservations As Integer
    Dim _endIndex As Integer
    Dim _sectionCount As Integer
    Dim _lastRow As Integer
    Dim _bucketCount As Integer
    Dim _chartElements() As Reporting.ReportTypes.CellRecord

    'Instance Variables - Execute Variables
    Dim _dataSource As String
    Dim _dataTag As String
    Dim _scaleFactor As Double
    Dim _currentRow As Integer
    Dim _firstRow As Integer
    Dim _lastRow2 As Integer
    Dim _columnNames() As String
    Dim _rulers() As Reporting.ReportTypes.RulerType
    Dim SectionIndex As Integer
    Dim _sectionLists() As Reporting.ReportTypes.SectionListType
    Dim _sectionCount3 As Integer
    Dim _offsetX As Integer
    Dim _offsetY As Integer
    Dim _widthPx As Integer
    Dim _heightPx As Integer
    Dim _marginLeft As Integer
    Dim _marginTop As Integer
    Dim _marginRight As Integer
    Dim _marginBottom As Integer
    Dim _paddingValue As Integer
    Dim _lineWidth As Integer
    Dim _fontSize As Integer
    Dim _gridStep As Integer
    Dim _tickCount As Integer
    Dim _tickLength As Integer
    Dim _labelRotation As Integer
    Dim _dotSize As Integer
    Dim _barWidth As Integer
    Dim _barGap As Integer
    Dim _seriesIndex As Integer
    Dim _seriesCount As Integer
    Dim _categoryIndex As Integer
    Dim _categoryCount As Integer
    Dim _colorIndex As Integer
    Dim _paletteSize As Integer
    Dim _precisionDigits As Integer
    Dim _rowHeight As Integer
    Dim _columnWidth As Integer
    Dim _cellPadding As Integer
    Dim _iconSize As Integer
    Dim _legendPosition As Integer
    Dim _axisOrder As Integer
    Dim _gridLines As Integer
    Dim _tickOffset As Integer
    Dim _zoomLevel As Integer
    Dim _scatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    Dim _headerText As String
    Dim _clTypeLabel As String
    ''' <summary>
    ''' Option Strict Off lets code call members on Object fields late-bound, resolving them only at
    ''' run time. A misspelled member or an unexpected stored type therefore fails with an exception
    ''' only when that line actually runs. Each of these fields starts as Nothing.
    ''' </summary>
    Dim _userData As Object
    Dim _ratioValue As Double
    Dim _anchorIndex As Integer
    Dim _factorIndex2 As Integer
    Dim _cachedResult As Object
    Dim _previewState As Object
    Dim _statusObject As Object
    Dim _errorObject As Object
    Dim _tempObject As Object
    Dim _sessionState As Object
    Dim _configObject As Object
    Dim _resultHolder As Object
    Dim _lastValue As Object
    Dim _flagCount As Integer
    Dim _factorCell1 As Reporting.DataTypes.ValueType
    Dim _endValue As Reporting.DataTypes.ValueType
    Dim _iterationCount As Integer
    Dim _factorCell2 As Reporting.DataTypes.ValueType
    Dim _maxSpec As Reporting.DataTypes.ValueType
    Dim _retryCount As Integer
    Dim _factorCursor As Integer
    Dim _checkpointState As Object
    Dim _dialogState As Object
    Dim _filterState As Object
    Dim _sortState As Object
    Dim _selectionState As Object
    Dim _clipboardState As Object
    Dim _undoState As Object
    Dim _redoState As Object
    Dim _dragState As Object
    Dim _hoverState As Object
    Dim _labelOne As String
    Dim _groupOneName As String
    Dim _groupTwoName As String
    Dim _licenseKey As String
    Dim _extraOne As Object
    Dim _extraTwo As Object
    Dim _extraThree As Object
    Dim _extraFour As Object
    Dim _extraFive As Object
    Dim _extraSix As Object
    Dim _flagOne As Integer
    Dim _flagTwo As Integer
    Dim _flagThree As Integer
    Dim _flagFour As Integer
    Dim _flagFive As Integer
    Dim _flagSix As Integer
    Dim _flagSeven As Integer
    Dim _flagEight As Integer
    Dim _flagNine As Integer
    Dim _flagTen As Integer
    Dim _flagEleven As Integer
    Dim _flagTwelve As Integer
    Dim _flagThirteen As Integer
    ''' <summary>
    ''' An array that has been sized but not filled holds Nothing in each String slot and 0 in each
    ''' Double slot. Code reading elements beyond those it assigned gets those defaults rather than
    ''' an error.
    ''' </summary>
    Dim _stringArrayOne() As String
    Dim _sectionBuffer() As String
    Dim _doubleValue As Double
    Dim _doubleArray() As Double
    Dim _doubleValueTwo As Double
    Dim _doubleArrayTwo() As Double
    Dim _labels1() As String
    Dim _labels2() As String

    'Instance Variables - MEMBER Group
    Dim _currentValue As Object
    Dim _intValue As Integer
    Dim SubtitleText As String
    ''' <summary>
    ''' This array, like the other FactorType arrays above, needs assigning or sizing before its
    ''' first element is read.
    ''' </summary>
    Dim _allFactors() As Reporting.Factors.FactorType

    ''' <summary>
    ''' Parameterless constructor that does no setup of its own: numeric fields stay 0, Strings and
    ''' arrays stay Nothing, until other code assigns them.
    ''' </summary>
    Public Sub New()
        ' No arguments are passed to the base constructor, so the base type has to offer an
        ' accessible parameterless constructor. That call also has to be the first statement in
        ' this constructor.
        MyBase.New()
    End Sub
End Class
End Namespace
