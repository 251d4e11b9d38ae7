' Holds the working state of a report builder as private fields that every routine of this partial
' class shares, and sets up the table rulers. The fields are class-level rather than local, so a
' value one routine stores stays visible to the next. The order in which routines run therefore
' decides what each one reads. InitializeRulers passes the fixed-size ruler array to
' ReportPrinter.SetStandardRulers.
Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder27


    ''' <summary>
    ''' Numeric fields like this one start at 0 when an instance is created, and String fields start
    ''' at Nothing. A routine that reads a field before another routine assigns it gets that
    ''' default.
    ''' </summary>
    Private _chiSquareTerm As Double
    Private XIndex As Integer
    Private YIndex As Integer
    Private XColumn As Integer
    Private YColumn As Integer
    Private _angle As Double
    Private _firstAngle As Double
    Private _secondAngle As Double
    Private _startLabel As String
    Private _endLabel As String
    Private AbsScale As Double
    Private _cellValue As Double
    Private _firstCoordinate As Double
    Private _secondCoordinate As Double
    Private _columnCursor As Integer
    ''' <summary>
    ''' Arrays declared with empty parentheses, like this one, are Nothing until a ReDim or an
    ''' assignment gives them storage. Indexing one before that throws a NullReferenceException.
    ''' </summary>
    Private GroupNames() As String
    Private _columnHeaders() As String
    Private _rowLabels() As String
    Private RemainingLabels() As String
    Private _squaredCorrelation As Double
    Private _firstSquaredCorrelation As Double
    Private _secondSquaredCorrelation As Double
    Private _firstIndex As Integer
    Private _columnsPerGroup As Integer
    Private _contribution As Double
    Private _firstContribution As Double
    Private _secondContribution As Double
    Private _pointDistance As Double
    Private _currentTitle As String
    Private OrientationMode As Integer
    Private _orderIndices() As Integer
    Private _columnWeights() As Double
    Private _columnWeights2() As Double
    Private _rowErrors() As Double
    Private _columnStdDevs() As Double
    Private _rowScales() As Double
    Private _residualValues() As Double
    Private _columnScales() As Double
    Private _percentOfTotal As Double
    Private XPercent As Double
    Private YPercent As Double
    Private _columnEnd As Integer
    Private Total As Double
    Private Counts() As Double
    Private _groupCount As Integer
    Private _cumulativePercent As Double
    ''' <summary>
    ''' Two-dimensional arrays are also unallocated until a ReDim. ReDim Preserve can resize only
    ''' the last dimension, so adding rows while keeping the contents needs a new array and an
    ''' element-by-element copy.
    ''' </summary>
    Private PrimaryCoordinates(,) As Double
    Private _columnStart As Integer
    Private _columnStartIndex As Integer
    Private _columnBounds(,) As Double
    Private UnitLabel As String
    Private ErrorMessage As String
    ''' <summary>
    ''' Holds a FENBEFEN.PanelFrm reference, which is Nothing until assigned, so any member access
    ''' through it needs an assignment to have happened first.
    ''' </summary>
    Private _panel As FENBEFEN.PanelFrm
    Private SecondaryCoordinates(,) As Double
    Private TertiaryCoordinates(,) As Double
    Private _scaledBounds(,) As Double
    Private RemainingCoordinates(,) As Double
    Private Header As ReportTypes.HeType
    Private _rowIndex As Integer
    Private SecondIndex As Integer
    Private _cellIndex As Integer
    Private _permutationIndices() As Integer
    Private _blockCount As Integer
    Private _blockSizes() As Integer
    Private _leftValues() As Double
    Private _rightValues() As Double
    Private _scatPlotInput As ReportTypes.ScatPlotInType
    Private VariableIndex As Integer
    Private _indexText As String
    Private _columnIndex As Integer
    Private _columnOffset As Integer
    Private _groupOffset As Integer
    Private RowIndex As Integer
    Private _scoreMatrix(,) As Double
    Private _baseTotal As Double
    Private _percentValue As Double
    Private _fileLabel As String
    Private _cellCount As Integer
    Private FirstGroupCount2 As Integer
    Private _symbolIndex As Integer
    Private SectionKind As Integer
    Private MaxVarNo As Integer
    Private _decimalPlaces As Integer
    Private VarLimit As Integer
    Private _labelIndex As Integer
    Private _axisIndex As Integer
    Private _tableRowCount As Integer
    Private GroupTotal As Integer
    Private RowCount2 As Integer
    Private RowLimit As Integer
    Private _firstSetCount As Integer
    Private ColumnLimit As Integer
    Private NextRow As Integer
    Private RowStart As Integer
    Private RowCount As Integer
    Private ExtraColumnFlag As Integer
    Private CurrentVarGroup As Integer
    Private ThirdGroupFlag As Integer
    Private _barLength As Integer
    Private SecondGroupCount As Integer
    Private TotalVarCount As Integer
    Private FirstGroupCount As Integer
    Private PlotVariables() As ReportTypes.CellRecord
    Private _groupName As String
    Private _columnMeans(,) As Double
    Private _inertiaShare As Double
    Private _betaMatrix(,) As Double
    Private SecondGroupMask As Integer
    Private _pivotIndices() As Integer
    Private FirstGroupMask As Integer
    Private ModeIndex As Integer
    Private _inverseMatrix(,) As Double
    Private _combinedSquaredCorrelation As Double
    Private _layoutMode As Integer
    Private ExtraKind As Integer
    Private _factorCount As Integer
    Private _factorNames() As String
    Private ColumnFactors() As Factors.FactorType
    Private _factorIndex As Integer
    Private ExtraCount As Integer
    Private PrimaryLabels() As String
    Private SecondaryLabels() As String
    Private _labelNames() As String
    Private _totalItems As Integer
    Private ReportTexts() As String
    ''' <summary>
    ''' The upper bound of 10 gives eleven slots, indices 0 through 10, and the array is allocated
    ''' with each instance. InitializeRulers passes the number 10 alongside it, so keep the declared
    ''' bound and that argument in step when changing either.
    ''' </summary>
    Private _rulers(10) As ReportTypes.RulerType
    Private ThirdFactors() As Factors.FactorType
    Private _barText As String
    ''' <summary>
    ''' This is a separate field from _secondSquaredCorrelation, and assigning one leaves the other unchanged.
    ''' Check which one a routine reads before changing either.
    ''' </summary>
    Private ScaleFactor As Double
    Private UnitMode As Integer
    Private SelectedVariable As Integer
    Private SectionCount As Integer
    ''' <summary>
    ''' The upper bound of 1 gives two slots, indices 0 and 1, allocated with each instance, and
    ''' each element starts as the default value of its type.
    ''' </summary>
    Private Sections(1) As ReportTypes.SectionListType
    Private SecondExtraCount As Integer
    Private PlotMode As Integer
    Private ThirdSectionCount As Integer
    Private ExtraFlag As Integer
    Private ExtraCountA As Integer
    Private FirstSectionCount As Integer
    Private SecondSectionCount As Integer
    Private _sampleIndex As Integer
    Private _frameIndex As Integer
    Private _sheetIndex As Integer
    Private _scatterPlots() As ScatterPlots.ScatterPlotType
    Private _plotTitle As String
    Private _scatPlotMaker As ReportTypes.ScatPlotMakeType
    Private NotesFlag As Integer
    Private _columnTotal As Double
    Private ThirdGroupCount As Integer
    Private SecondFactors() As Factors.FactorType
    Private _rowLabel As String
    Private _columnValues() As Double
    Private _capacityValue As Integer
    Private GroupOrder As Integer
    Private ConvertedValue As Integer
    Private PrimaryFactors() As Factors.FactorType
    Private _hintText As String
    Private _varInfo As ImportModels.VarInfoType
    Private _titleLabel As String
    Private Values() As DataTypes.ValueType
    Private _pointMass As Double
    Private RowHeaders() As String
    Private _coefficientMatrix(,) As Double
    ''' <summary>
    ''' Object arrays accept values of any type. Reading an element back as a specific type needs a
    ''' conversion, which fails at run time if the stored value cannot convert.
    ''' </summary>
    Private _paramValues() As Object
    Private _comment As String
    Private Parameters() As Object
    Private _errorMatrix(,) As Double
    Private Labels() As String
    Private _stateValues() As Object
    Private _statusText As String

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Arrays are reference types, so any change SetStandardRulers makes to the elements of
        ' _rulers stays in the field after the call returns. Call this before relying on the
        ' contents of the rulers.
        ReportPrinter.SetStandardRulers(_rulers, 10)
    End Sub

End Class

End Namespace
