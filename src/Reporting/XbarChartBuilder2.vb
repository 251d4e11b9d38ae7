Namespace Reporting
    Partial Friend NotInheritable Class XbarChartBuilder2
        ''' <summary>
        ''' These fields start at their defaults (zero, False or Nothing) when the builder is
        ''' created. Every partial part of the class reads and writes this same set of fields.
        ''' </summary>
        Private MinValue As Double
        Private MaxValue As Double
        Private _breakParms As ReportTypes.BreakParmType
        ''' <summary>
        ''' As an Integer this holds whole numbers from -2,147,483,648 to 2,147,483,647 and starts
        ''' at 0. In Visual Basic, dividing by it with / converts both sides to Double, so 5 / 0
        ''' gives positive infinity and 0 / 0 gives NaN, while integer division 5 \ 0 throws
        ''' DivideByZeroException.
        ''' </summary>
        Private _sampleCount As Integer
        Private _c4Constant As Double
        ''' <summary>
        ''' PreviousCenter, CenterBase and CenterValue are three separate Double fields, each
        ''' starting at 0.0; writing one leaves the other two unchanged.
        ''' </summary>
        Private PreviousCenter As Double
        Private CenterBase As Double
        ''' <summary>
        ''' MeanCountAdjusted and CountEstimate are independent of each other and of the
        ''' CountWeights and CountTable arrays; no declaration here computes one from another.
        ''' </summary>
        Private MeanCountAdjusted As Double
        Private CountEstimate As Double
        Private _pointCount As Integer
        Private CenterValue As Double
        Private _groupIndex As Integer
        ''' <summary>
        ''' Being a Double, a running total kept here carries binary rounding, so adding 0.1 and 0.2
        ''' gives 0.30000000000000004 rather than exactly 0.3, and a long sum can drift by small
        ''' amounts.
        ''' </summary>
        Private _sumSquares As Double
        Private _scaleFactor As Double
        Private _offsetX As Double
        Private _offsetY As Double
        Private _zoomLevel As Double
        ''' <summary>
        ''' Arrays declared without bounds, like this one, stay Nothing until code gives them a size
        ''' with ReDim. Indexing one before that throws.
        ''' </summary>
        Private _labelNames() As String
        Private _rowCount As Integer
        Private _columnCount As Integer
        Private _marginLeft As Double
        Private _marginRight As Double
        Private _marginTop As Double
        Private _marginBottom As Double
        ''' <summary>
        ''' A String field that starts as Nothing can be joined with &amp; without error, but
        ''' reading an instance member on it, such as Trim or Length, throws NullReferenceException
        ''' until a string is assigned.
        ''' </summary>
        Private _labelText As String
        Private _axisMin As Double
        Private _axisMax As Double
        Private _tickSpacing As Double
        Private _plotWidth As Double
        Private _plotHeight As Double
        Private _dataScale As Double
        ''' <summary>
        ''' The bound is the highest index, so this holds 26 entries, indices 0 through 25.
        ''' </summary>
        Private CountWeights(25) As Double
        ''' <summary>
        ''' RangeSpreadPrevious and RangeSpreadBase are separate Double fields that both start at
        ''' 0.0.
        ''' </summary>
        Private RangeSpreadPrevious As Double
        Private RangeSpreadBase As Double
        Private SigmaLowerBound As Double
        Private SigmaValue As Double
        ''' <summary>
        ''' This matches CountWeights in size, with 26 entries at indices 0 through 25. A ReDim
        ''' without Preserve would clear the entries already stored.
        ''' </summary>
        Private CountTable(25) As Double
        ''' <summary>
        ''' D3Constant, D3Estimate, MincountFactor and MincountEstimate are four independent Double
        ''' fields; none of them is derived from another by anything declared here.
        ''' </summary>
        Private D3Constant As Double
        Private MincountFactor As Double
        Private D3Estimate As Double
        ''' <summary>
        ''' This field is separate from SigmaEstimate below. Setting one never changes the other.
        ''' </summary>
        Private _sigmaEstimate As Double
        Private _varianceTotal As Double
        Private _iterationCount As Integer
        Private _subgroupSize As Integer
        ''' <summary>
        ''' ReDim Preserve on an array such as this one keeps the existing entries up to the smaller
        ''' of the old and new upper bounds, while plain ReDim replaces it with a new array whose
        ''' entries are all 0.
        ''' </summary>
        Private _subgroupIds() As Integer
        Private _rangeAverage As Double
        Private _sampleOrder() As Integer
        Private _classMarks() As Integer
        Private _sumX As Double
        Private F1Estimate As Double
        Private F1Constant As Double
        Private MincountEstimate As Double
        ''' <summary>
        ''' This field is separate from _sigmaEstimate above.
        ''' </summary>
        Private SigmaEstimate As Double
        Private PrimaryDeviation As Double
        Private SecondaryDeviation As Double
        Private _decimalPlaces As Integer
        ''' <summary>
        ''' ErrorMessage starts as Nothing, so a test of ErrorMessage Is Nothing is True until code
        ''' stores a string in it.
        ''' </summary>
        Private ErrorMessage As String
        Private ChartPanel As FENBEFEN.PanelFrm
        Private _header As ReportTypes.HeType
        Private _pageWidth As Integer
        Private _pageHeight As Integer
        Private _printCopies As Integer
        Private _printQuality As Integer
        Private _histogramBins() As Double
        Private _cumulativeValues() As Double
        Private _rankedValues() As Double
        Private _scatPlotInput As ReportTypes.ScatPlotInType
        Private _pointGroups() As Integer
        Private _lineWidth As Integer
        Private _fontSize As Integer
        Private PointIndex As Integer
        Private _observationIndex As Integer
        Private _labelCount As Integer
        Private _yLowerBound As Double
        Private _yUpperBound As Double
        ''' <summary>
        ''' _factorsA through _factorsN are fourteen separate arrays, and _factorsO further down is
        ''' a fifteenth. Arrays are reference types, so assigning one of these fields to another
        ''' makes both names point at the same array, and a later change through either name shows
        ''' through the other.
        ''' </summary>
        Private _factorsA() As Factors.FactorType
        Private _factorsB() As Factors.FactorType
        Private _factorsC() As Factors.FactorType
        Private _factorsD() As Factors.FactorType
        Private _factorsE() As Factors.FactorType
        Private _factorsF() As Factors.FactorType
        Private _factorsG() As Factors.FactorType
        Private _factorsH() As Factors.FactorType
        Private _factorsI() As Factors.FactorType
        Private _factorsJ() As Factors.FactorType
        Private _factorsK() As Factors.FactorType
        Private _factorsL() As Factors.FactorType
        Private _factorsM() As Factors.FactorType
        Private _factorsN() As Factors.FactorType
        Private _sigmaUpper As Double
        Private _sigmaLower As Double
        Private _bandIndex As Integer
        Private _bandValues() As Double
        Private _bandWeights() As Double
        Private _stageMeanCount As Integer
        Private _stageSigmaCount As Integer
        ''' <summary>
        ''' _savedFixedMean and _savedMode are Integer fields that start at 0 and are separate from
        ''' _mode, declared further down.
        ''' </summary>
        Private _savedFixedMean As Integer
        Private _savedMode As Integer
        Private _dataLabel As String
        Private _caseIds() As Integer
        Private _caseGroups() As Integer
        Private _maxVarNo As Integer
        Private _rowEnd As Integer
        Private _colStart As Integer
        Private _sheetRowCount As Integer
        ''' <summary>
        ''' _meanRange is separate from _rangeAverage above and _rangeSum below; each is a Double
        ''' starting at 0.0, and setting one leaves the others as they were.
        ''' </summary>
        Private _meanRange As Double
        Private _factorRowCount As Integer
        Private _matPrintMode As MatrixPrinter.MatPrintType
        Private _dataRowCount As Integer
        Private _responseRowCount As Integer
        Private _subgroupRowCount As Integer
        Private _pointLabelRowCount As Integer
        Private _stageRowCount As Integer
        Private _printLimit As Integer
        Private _printLabels() As String
        Private SubgroupIndex As Integer
        Private _label As String
        Private _chartLowerLimit As Double
        Private _chartUpperLimit As Double
        Private _keepOneVarRowCount As Integer
        Private _removeOneVarRowCount As Integer
        Private _tableHeaderRows As Integer
        Private _tableFooterRows As Integer
        Private _keepMultVarRowCount As Integer
        Private _removeMultVarRowCount As Integer
        Private _selectedIndex As Integer
        Private _selectedCount As Integer
        Private _focusIndex As Integer
        Private _focusCount As Integer
        Private _weightValues() As Double
        ''' <summary>
        ''' ColumnIndex2 and ColumnIndex, declared further down, are distinct Integer fields; both
        ''' start at 0.
        ''' </summary>
        Private ColumnIndex2 As Integer
        ''' <summary>
        ''' This field is separate from _rowCount. The two names differ by the underscore, so they
        ''' do not refer to the same value.
        ''' </summary>
        Private RowCount As Integer
        Private _stageIndex As Integer
        Private _stageCount As Integer
        Private _groupCount As Integer
        Private _groupSize As Integer
        Private _lotIndex As Integer
        Private _lotCount As Integer
        Private _shiftIndex As Integer
        Private _shiftCount As Integer
        Private _dayIndex As Integer
        Private _dayCount As Integer
        Private _weekIndex As Integer
        Private _periodIndex As Integer
        Private _periodCount As Integer
        Private _cycleIndex As Integer
        Private _cycleCount As Integer
        Private _zoneIndex As Integer
        Private _zoneCount As Integer
        Private _spanIndex As Integer
        Private _spanCount As Integer
        Private _totalCount As Integer
        ''' <summary>
        ''' Boolean fields such as IsRowIncluded and IsFirstSubgroup start as False, so any True
        ''' state has to be assigned by code.
        ''' </summary>
        Private IsRowIncluded As Boolean
        ''' <summary>
        ''' This holds three entries, at indices 0, 1 and 2.
        ''' </summary>
        Private GroupIndexes(2) As Integer
        Private _minIndex As Integer
        Private _maxIndex As Integer
        Private _indexList() As Integer
        Private _countList() As Integer
        Private _rankList() As Integer
        Private _limitCount As Integer
        Private LabelIndex As Integer
        ''' <summary>
        ''' ChartRecords and ChartStatistics are separate arrays whose sizes are set independently;
        ''' giving one a size with ReDim does not size the other.
        ''' </summary>
        Private ChartRecords() As ReportTypes.CellRecord
        Private ChartStatistics() As ChartTypes.Xbartype
        Private RunLabels() As String
        Private SegmentLabels() As String
        ''' <summary>
        ''' An Object array stores Double or Integer values boxed. An element still holding Nothing
        ''' converts to 0 under CDbl or CInt, so an unfilled slot reads as zero rather than raising
        ''' an error.
        ''' </summary>
        Private _rawValues() As Object
        Private _sortedIndex() As Integer
        Private _intervalWidth As Double
        Private _intervalHeight As Double
        ''' <summary>
        ''' LowerBarCandidate and UpperBarCandidate are separate from LowerBarMin, UpperBarMax and
        ''' their Alt counterparts; all six are Double fields starting at 0.0.
        ''' </summary>
        Private LowerBarCandidate As Double
        Private _sampleMarks() As Integer
        Private _alphaLevel As Double
        Private _betaLevel As Double
        Private _kappaValue As Double
        Private UpperBarCandidate As Double
        Private ChartParameters As ChartTypes.QCXbarParmsType
        Private RowLimit As Integer
        Private IsFirstSubgroup As Boolean
        ''' <summary>
        ''' The grid has no size until a ReDim sets both bounds. Its cells are Object, so each
        ''' element starts as Nothing.
        ''' </summary>
        Private ChartGrid(,) As Object
        Private _flagArray() As Boolean
        Private _rangeCount As Integer
        Private _lowerBound As Double
        Private UpperBarMax As Double
        Private LowerBarMin As Double
        ''' <summary>
        ''' _bandCount is an Integer of its own and is not tied to the length of _bandValues or
        ''' _bandWeights by anything declared here.
        ''' </summary>
        Private _bandCount As Integer
        Private _midValues() As Double
        ''' <summary>
        ''' This two-dimensional table is Nothing until it is given a size. AlternateMeanTable and
        ''' MeanAdjustTable are separate arrays and do not share storage with it.
        ''' </summary>
        Private MeanTable(,) As Double
        ''' <summary>
        ''' For two-dimensional arrays such as this one, ReDim Preserve can change only the last
        ''' bound, and changing the first bound while preserving raises an error at run time; plain
        ''' ReDim may set both bounds and clears every cell to 0.
        ''' </summary>
        Private _covarianceMatrix(,) As Double
        Private _correlation As Double
        Private _residualMatrix(,) As Double
        ''' <summary>
        ''' PrimaryLimitMax and PrimaryLimitMin start at 0.0 each, as do PrimaryDeviation and
        ''' SecondaryDeviation above; nothing declared here ties these values to one another.
        ''' </summary>
        Private PrimaryLimitMax As Double
        Private PrimaryLimitMin As Double
        Private _dfFactor As Integer
        Private _chiValue As Double
        Private _dfTotal As Integer
        Private _fStatistic As Double
        Private CurrentRow As Integer
        Private _labelPrefix As String
        Private _chartTitle As String
        Private _rangeSum As Double
        Private _columnHeaders() As String
        ''' <summary>
        ''' This holds sixteen rulers, at indices 0 through 15. _rulerCount is a separate value and
        ''' is not kept in step with this size by anything declared here.
        ''' </summary>
        Private _rulers(15) As ReportTypes.RulerType
        Private _rulerCount As Integer
        Private _rulerIndex As Integer
        Private _rulerStep As Double
        Private _rulerMarks() As Double
        Private AlternateMeanTable(,) As Double
        Private UpperBarMaxAlt As Double
        Private LowerBarMinAlt As Double
        Private _sectionGrid(,) As Double
        Private _sectionWidth As Double
        Private _sectionMatrix(,) As Double
        Private _sectionHeight As Double
        Private _sectionOffset As Double
        Private _secondaryLower As Double
        Private _secondaryUpper As Double
        Private _sectionCount As Integer
        ''' <summary>
        ''' This holds two section lists, at indices 0 and 1.
        ''' </summary>
        Private _sectionList(1) As ReportTypes.SectionListType
        Private ChartIndex As Integer
        Private _sectionEnd As Integer
        Private _rPlotEnabled As Integer
        ''' <summary>
        ''' SigmaFactorTable is separate from MeanTable, AlternateMeanTable and MeanAdjustTable;
        ''' each two-dimensional table takes its own bounds from its own ReDim, and its indices
        ''' follow the order of those bounds.
        ''' </summary>
        Private SigmaFactorTable(,) As Double
        Private _plotMatrix(,) As Double
        Private _plotCoords(,) As Double
        Private SubgroupSigma As Double
        Private _scatterPlots() As ScatterPlots.ScatterPlotType
        Private _plotLabel As String
        Private _scatPlotMaker As ReportTypes.ScatPlotMakeType
        Private _plotRatio As Double
        Private _plotXValues() As Double
        Private _plotYValues() As Double
        Private _plotZValues() As Double
        Private _plotWeights() As Double
        Private _plotIndices() As Integer
        Private _plotOffsetX As Double
        Private _plotOffsetY As Double
        Private ColumnIndex As Integer
        Private _plotMinimum As Double
        ''' <summary>
        ''' Cells of an Integer grid start at 0 once the grid is sized, so a 0 read back cannot be
        ''' told apart from a cell that was never written.
        ''' </summary>
        Private _plotCellIndex(,) As Integer
        Private _lastPage As Integer
        Private _plotTilt As Double
        Private _plotDepth As Double
        Private _plotRadius As Double
        Private _plotAngle As Double
        Private _plotBaseline() As Double
        Private _plotSlope As Double
        Private _plotIntercept As Double
        Private _plotExponent As Double
        ''' <summary>
        ''' LimitWidth is a Double that starts at 0.0 and is separate from _intervalWidth,
        ''' _sectionWidth and _plotWidth.
        ''' </summary>
        Private LimitWidth As Double
        Private _plotNormScale As Double
        Private _plotSpread As Double
        Private _plotLabelIndex() As Integer
        Private _plotHeightMax As Double
        Private _mode As Integer
        Private _plotSeriesScale As Double
        Private _plotSeriesIndex As Integer
        Private _factorsO() As Factors.FactorType
        Private _varInfo As ImportModels.VarInfoType
        Private _valueTypesA() As DataTypes.ValueType
        Private _valueTypesB() As DataTypes.ValueType
        Private AxisLabels() As String
        Private _rowLabels() As String
        Private _sampleStdDev As Double
        Private _sampleMean As Double
        Private _processMean As Double
        Private _processSigma As Double
        Private _globalMax As Double
        Private _globalMin As Double
        Private _conformityMatrix(,) As Double
        Private MeanAdjustTable(,) As Double
        Private _weightMatrix(,) As Double
        Private _matrixSize As Integer
        Private _matrixDiagonal() As Double
        Private _limitOffset As Double
        Private _cellValues() As Object
        Private _cellTotal As Integer
        ''' <summary>
        ''' XLimitTemp and XLimitSign are Double fields starting at 0.0. Comparing a Double with NaN
        ''' by =, &lt; or &gt; always gives False, so a NaN stored in either fails every range
        ''' check.
        ''' </summary>
        Private XLimitTemp As Double
        Private XLimitSign As Double
        Private _doseRate As Double
        Private _doseLimit As Double
        Private _doseRecords() As Object
        Private _doseSeries() As Double
        Private _doseWeights() As Double
        Private LabelTexts() As String
        Private _doseUnits() As String
        Private _doseNote As String
        Private _doseFactor As Double
        Private _doseSamples() As Object
        ''' <summary>
        ''' SbarLowerMax and SbarUpperMin start at 0.0 and are separate from the Primary and Bar
        ''' limit fields above.
        ''' </summary>
        Private SbarLowerMax As Double
        Private SbarUpperMin As Double
        Private _doseCurve() As Double
        Private _doseBaseline() As Double
        Private _doseMax As Double
        ''' <summary>
        ''' This holds ten bins, at indices 0 through 9.
        ''' </summary>
        Private _doseBins(9) As Double
        Private _doseMin As Double
        Private _doseAdjust As Double
        Private _doseRatio As Double
        ''' <summary>
        ''' SummaryRowCount is separate from RowCount, _rowCount and the other row counts declared
        ''' above; each starts at 0.
        ''' </summary>
        Private SummaryRowCount As Integer
        ''' <summary>
        ''' This field is separate from _chartTitle. Both titles start as Nothing.
        ''' </summary>
        Private ChartTitle As String
        ''' <summary>
        ''' _doseRun and _doseStep are separate Integer fields that start at 0, independent of the
        ''' _doseBins array and its ten entries.
        ''' </summary>
        Private _doseRun As Integer
        Private _doseStep As Integer
    End Class
End Namespace
