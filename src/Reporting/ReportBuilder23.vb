' Declares the per-instance state of an assembly-internal, non-inheritable report builder. The
' fields hold fitted model results such as coefficients, residuals, log-likelihoods, p-values and
' standard errors. They also hold record, label and factor arrays, and the layout settings for
' pages, rulers, sections and scatter plots. Every field is Private, so only code inside this
' class can read or change it. Each new instance starts with every field at its Visual Basic
' default value.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23


    ''' <summary>
    ''' Double fields start at 0 until assigned. A result field that reads 0 may therefore be either
    ''' a computed zero or a value that was never set.
    ''' </summary>
    Private _sheetValue As Double
    Private _lowerLimit As Double
    Private _stdError As Double
    Private _sampleCount As Integer
    Private _bestTerm As Integer
    Private _analysis As Cox.RegressionProject
    ''' <summary>
    ''' Integer fields such as this index start at 0, which in Visual Basic's zero-based arrays
    ''' addresses the first element.
    ''' </summary>
    Private _cellIndex As Integer
    Private _censorFlag As Integer
    Private _deviance As Double
    Private _waldPValue As Double
    Private _columnCount As Integer
    ''' <summary>
    ''' An array declared with empty parentheses and no bounds is Nothing until it is assigned or
    ''' sized with ReDim. Reading an element or its Length before then throws a
    ''' NullReferenceException. ReDim without Preserve discards any existing contents.
    ''' </summary>
    Private _coefficients() As Double
    Private _residuals() As Double
    Private _logLikelihood As Double
    Private _categoryKey As String
    Private _factorList() As Factors.FactorType
    Private _numberFormat As Integer
    Private _decimalsChoice As Integer
    Private _labels() As String
    Private _pointCount As Integer
    Private _seedValue As Integer
    Private _activeXCount As Double
    Private _dfIndex As Integer
    Private _endYear As Integer
    Private _expEstimate As Double
    Private _confidenceWidth As Double
    Private _expUpper As Double
    Private _notesPanel As FENBEFEN.PanelFrm
    Private _secondaryFactors() As Factors.FactorType
    Private _firstIndex As Integer
    Private _groupIndexes() As Integer
    Private _scaleFactor As Double
    Private _categoryModel As CategoryModels.MLCatType
    Private _header As ReportTypes.HeType
    Private _currentX As Integer
    Private _columnOffset As Integer
    Private _hasCensorData As Integer
    Private _parseStatus As Integer
    Private _blockSize As Integer
    Private _xAxisPlot As ReportTypes.ScatPlotInType
    Private _yAxisPlot As ReportTypes.ScatPlotInType
    Private _removedTerm As Integer
    Private _logRowCount As Integer
    Private _factorVarIndex As Integer
    Private _blockStart As Integer
    Private _colIndex As Integer
    Private _catIndex As Integer
    Private _includedXCount As Integer
    Private _candidateDfCount As Integer
    Private _rowIndex2 As Integer
    Private _rowIndex As Integer
    Private _lineWidth As Integer
    Private _logCutoff As Double
    Private _previousLogLike As Double
    Private _linesOnPage As Integer
    Private _yMinimum As Double
    Private _lastIndex As Integer
    Private _maxVarNo As Integer
    Private _logCapacity As Integer
    Private _sheetRowCount As Integer
    ''' <summary>
    ''' String fields start as Nothing rather than holding text. String-typed members of the class
    ''' need no conversion when they are read.
    ''' </summary>
    Private _modelEquation As String
    Private _missingCount As Integer
    Private _coxModel As Cox.CoxModelType
    Private _fullModel As Cox.CoxModelType
    Private _reducedModel As Cox.CoxModelType
    Private _recordCount As Integer
    Private _stepIndex As Integer
    Private _randomSeed As Integer
    Private _labelCount As Integer
    Private _printDecimals As Integer
    Private _outputCount As Integer
    Private _dataRowCount As Integer
    Private _sortOrder As Integer
    Private _rulerList() As ReportTypes.CellRecord
    Private _records() As Cox.CoxRegDataType
    ''' <summary>
    ''' Elements typed Object can hold values of mixed types in one row. A value-type element such
    ''' as a Double is boxed when stored. It must be converted back to its own type when read, and a
    ''' wrong conversion fails at run time instead of at compile time.
    ''' </summary>
    Private _rowValues() As Object
    Private _headerRow() As Object
    Private _headerValues() As Object
    Private _addedTerm As Integer
    Private _stepwiseDetails() As PoissonModels.PoisSSDetType
    Private _iterationCount As Integer
    Private _pValue As Double
    Private _stepwiseSummaries() As PoissonModels.PoisSSSumType
    Private _probability As Double
    Private _expectedCounts() As Double
    Private _lengthLimit As Integer
    Private _columnNames() As String
    Private _rowNames() As String
    Private _outputPath As String
    Private _notes() As String
    Private _modelVariant As Integer
    Private _rulers() As ReportTypes.RulerType
    Private _effectiveSize As Double
    Private _weightIndex As Integer
    Private _standardError As Double
    Private _sectionCount As Integer
    Private _sections() As ReportTypes.SectionListType
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _footerText As String
    Private _pageOffset As Integer
    Private _groupSize As Integer
    Private _swapMade As Integer
    Private _replacementTerm As Integer
    Private _bandwidth As Double
    Private _plotSettings As ReportTypes.AxisSettingsType
    Private _termIndex As Integer
    Private _headerTitle As String
    Private _legendPosition As Integer
    Private _tertiaryFactors() As Factors.FactorType
    Private _columnIndex As Integer
    Private _args() As DataTypes.ValueType
    Private _errorText As String
    Private _meanValue As Double
    Private _tableLabels() As String
    Private _outputNames() As String
    Private _chartData() As Object
    Private _varNumbers() As Integer
    Private _reportTitle As String
    ''' <summary>
    ''' Like the other Object arrays, this one is Nothing until assigned, and its elements are
    ''' untyped until converted.
    ''' </summary>
    Private _recordValues() As Object
    Private _extraFactors() As Factors.FactorType
    Private _summaryValues() As Object
    Private _fileComment As String
    ''' <summary>
    ''' This last Double field also defaults to 0 until assigned.
    ''' </summary>
    Private _zValue As Double


End Class
End Namespace
