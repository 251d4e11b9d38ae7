Imports FENBEFEN

Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6
        ''' <summary>
        ''' Dim at class level makes each field Private, and every partial declaration of
        ''' ReportBuilder6 shares the same fields per instance.
        ''' </summary>
        Dim _dataBlocks As ReportTypes.CellRecord()
        ''' <summary>
        ''' As instance fields, these values persist between calls on the same ReportBuilder6
        ''' object, so a method that reads one sees whatever the last writer left there.
        ''' </summary>
        Dim _panel As PanelFrm
        Dim _title As String
        Dim _cutoffValue As Double
        Dim _previousResidual As Double
        ''' <summary>
        ''' Integer arithmetic is overflow-checked unless the project turns that off, so going past
        ''' 2,147,483,647 throws an OverflowException instead of wrapping.
        ''' </summary>
        Dim _pageIndex As Integer
        Dim _xLabel As String
        Dim _clTypeLabel As String
        Dim _alphaCount As Integer
        Dim _maxEigenvalueRatio As Double
        Dim _cumulativePercent As Double
        Dim _eigenvalueSum As Double
        Dim _significanceMark As String
        Dim _betaNote As String
        Dim _r2Change As Double
        Dim _previousR2 As Double
        Dim _colIndex As Integer
        Dim _varianceTotal As Double
        Dim _rowCount As Integer
        Dim _firstRow As Integer
        Dim _lastRow As Integer
        Dim _firstColumn As Integer
        Dim _alphaLevel As Integer
        Dim _freqLabel As String
        Dim _termPValue As Double
        Dim _termFRatio As Double
        Dim _termMeanSquare As Double
        Dim _termDF As Double
        Dim _termShare As Double
        Dim _termSumSquares As Double
        Dim _pointSize As Integer
        Dim _fCritical As Double
        ''' <summary>
        ''' As a Double, a zero here used as a divisor gives Infinity or NaN instead of throwing: 5
        ''' / 0 yields Infinity and 0 / 0 yields NaN, and either one carries on through later
        ''' arithmetic.
        ''' </summary>
        Dim _errorDF As Double
        Dim _modelDF As Double
        Dim _power As Double
        Dim _bootstrapPictureCount As Integer
        ''' <summary>
        ''' The fields ending in 2 and in 1 form two parallel groups of four Doubles; each is a
        ''' separate field, so setting one group leaves the other at its last value or its default
        ''' of 0.
        ''' </summary>
        Dim _pValueChange2 As Double
        Dim _fChange2 As Double
        Dim _pValueChange1 As Double
        Dim _fChange1 As Double
        Dim _dfDenominator2 As Double
        Dim _dfNumerator2 As Double
        Dim _dfDenominator1 As Double
        Dim _dfNumerator1 As Double
        Dim _linesOnPage As Integer
        Dim _reportVariant As Integer
        Dim _analysisMode As Integer
        Dim _iterationCount As Integer
        Dim _columnIndex As Integer
        Dim _pressResidual As Double
        Dim _alphaIndex As Integer
        Dim _usedRow As Integer
        Dim _outlierCount As Integer
        Dim _residualCount As Integer
        Dim _dwPreviousResidual As Double
        Dim _meanSquare As Double
        Dim _fStatistic As Double
        Dim _criticalValue As Double
        Dim _confidence As Double
        Dim _dwNumerator As Double
        Dim _dwDenominator As Double
        Dim _sectionIndex As Integer
        Dim _endIndex As Integer
        Dim _stepCount As Integer
        Dim _reportName As String
        Dim _sourceFile As String
        Dim _outputPath As String
        Dim _unitLabel As String
        Dim _legendText As String
        Dim _pictureCount As Integer
        Dim _yIndex As Integer
        Dim _rowHeight As Integer
        Dim _termIndex As Integer
        Dim _labelOffset As Integer
        Dim _tickCount As Integer
        Dim _gridCount As Integer
        Dim _precision As Integer
        Dim _defaultIndex As Integer
        ''' <summary>
        ''' Storing an Integer or Double here boxes it, and reading it back with CInt or CDbl throws
        ''' an InvalidCastException when the content cannot be converted.
        ''' </summary>
        Dim _tag As Object
        ''' <summary>
        ''' The DataTypes qualifier keeps this name from resolving to System.ValueType.
        ''' </summary>
        Dim _valueInfo As DataTypes.ValueType
        Dim _header As ReportTypes.HeType
        Dim _indexes As Integer()
        Dim _scatterInput As ReportTypes.ScatPlotInType
        Dim _scatterInputAlt As ReportTypes.ScatPlotInType
        Dim _values As Double()
        Dim _regressionModel As BootSettings.MRType
        Dim _mrSubModel As CategoryModels.MRSubMDLType
        Dim _matPrinter As MatrixPrinter.MatPrintType
        Dim _mlObservations As PoissonModels.MLObsType
        Dim _rowValues As Object()
        Dim _counts As Integer()
        Dim _regression As ClusterModel.RegressionType
        Dim _currentObservation As PoissonModels.ObservationRecord
        Dim _rightResult As PoissonModels.ObservationRecord
        Dim _labels2 As String()
        Dim _rulers As ReportTypes.RulerType()
        Dim _ranks As Integer()
        Dim _sectionList As ReportTypes.SectionListType()
        Dim _scatterPlots As ScatterPlots.ScatterPlotType()
        Dim _scatterMaker As ReportTypes.ScatPlotMakeType
        Dim _textLines As ScatterPlots.TextLineStructure
        Dim _layout As ReportTypes.AxisSettingsType
        ''' <summary>
        ''' Arrays are reference types, so assigning one String() field to another makes both refer
        ''' to the same elements; an independent copy needs Clone or Array.Copy.
        ''' </summary>
        Dim _labels As String()
        Dim _categories As String()
        Dim _extras As Object()
        Dim _extraValues As Object()
        Dim _leftLimit As Object
        Dim _resultObject As Object
        Dim _residualNote As Object
        ''' <summary>
        ''' Strings are immutable, so each concatenation onto this field builds a new String, and
        ''' many appends in a loop recopy the growing text each time.
        ''' </summary>
        Dim _notes As String
        ''' <summary>
        ''' _matrix and _evValues are rank-2 arrays. ReDim can change their bounds but not their
        ''' rank, and ReDim Preserve can resize only the last dimension.
        ''' </summary>
        Dim _matrix As Double(,)
        Dim _rowNames As String()
        Dim _columnNames As String()
        Dim _groupNames As String()
        ''' <summary>
        ''' Each element takes two subscripts, and GetUpperBound(0) and GetUpperBound(1) give the
        ''' last index of each dimension; for example, ReDim _evValues(2, 4) makes 3 by 5, or 15,
        ''' elements.
        ''' </summary>
        Dim _evValues As Double(,)
        Dim _displayNames As String()
        Dim _formulas As String()
        Dim _comments As String()
        Dim _orderIndexes As Integer()
        ''' <summary>
        ''' These four Integer counts are declared apart from the arrays, so nothing ties them to
        ''' any array's length; after a ReDim, any count meant to match the new bounds has to be
        ''' updated separately.
        ''' </summary>
        Dim _rowTotal As Integer
        Dim _columnTotal As Integer
        Dim _cellCount As Integer
        Dim _blockCount As Integer
        ''' <summary>
        ''' Assigns nothing, so every field starts at its type default. Numeric fields start at 0,
        ''' and String, array and Object fields start at Nothing. Any code that reads an array,
        ''' string or Object field must assign it first or check it for Nothing.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
