Option Explicit On
Option Strict On

Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class CircularCorr

    ''' <summary>
    ''' Declared without bounds, so this stays Nothing until ReDim runs; calling UBound or indexing
    ''' it before then throws.
    ''' </summary>
    Dim _factorTypes() As Factors.FactorType 'Formula Factor list

    'Data variables
    Dim _zeroPad As Integer 'number of observations
    Dim _rowCount As Integer
    Dim _labelFormat As String 'time/angle 1 variable
    Dim _labelFormatAlt As String 'time/angle 2 variable
    Dim _sectionCount As Integer 'first observation
    ''' <summary>
    ''' With Option Strict On, this Object must be converted explicitly, for example with CInt, CDbl
    ''' or CStr, before arithmetic or string use.
    ''' </summary>
    Dim _factorValue As Object 'frequency variable
    Dim _valueInfo As DataTypes.ValueType
    Dim _cAlphaSuffix As String 'Weight Variable
    Dim _panelForm As PanelFrm
    Dim _groupIndex As Integer 'Section space
    Dim _outerIndex As Integer 'Column space
    Dim _innerIndex As Integer 'Row space
    Dim _groupVarFlag As Integer 'Second Section Depth for C_Irreg
    Dim _rosePlotIndex As Integer 'first Section Depth for C_Reg and C_Rand
    Dim _symbolTypes() As ScatterPlots.SymType 'Symbol list
    Dim _pairedStats() As PoissonModels.GroupStatistics
    Dim _currentRose As PoissonModels.RoseType 'Rose diagram variable
    ''' <summary>
    ''' Two-dimensional and unsized, so it is Nothing until ReDim. ReDim Preserve can only change
    ''' the last dimension, so row-count changes need a fresh ReDim.
    ''' </summary>
    Dim _cellGrid(,) As Object 'Obs data (editor)
    Dim _sectionInfos() As ReportTypes.SectionInfo 'Variable sections (explanatory)
    Dim _footnoteText As String
    Dim _sectionInfo As ReportTypes.SectionInfo 'current variable (explanatory)
    Dim _sectionSpacing As Integer 'Sections
    Dim _symbolTypeList() As ScatterPlots.SymType 'Symbol list
    Dim _groupNameValue As Object 'Frequency variable
    Dim _factorList() As Factors.FactorType 'Formula Factor list
    Dim _breakParams As ReportTypes.BreakParmType
    Dim _axisValue As DataTypes.ValueType
    Dim _currentRoseRows() As PoissonModels.RoseDataType 'Data array
    Dim _rowGrid(,) As PoissonModels.RoseDataType 'Angle/Time1 Data array
    Dim _altRowGrid(,) As PoissonModels.RoseDataType 'Angle/Time2 Data array
    Dim _headerSettings As ReportTypes.HeType 'Red Line Type

    'Panel control variables
    Dim _maxRowIndex As Integer 'Sub-section space
    'output sections
    Dim _labelSpan As Integer
    'plot frame sections
    Dim _pairCount As Integer
    'frame contents sections
    Dim _rowIndex As Integer
    Dim _groupRowCount As Integer
    Dim _labelSettings As ScatterPlots.LabelSubstitutesType 'label substitutes
    Dim _titleIndex As Integer 'plot precision
    Dim _titleText As String 'file name of rtfs
    Dim _headingIndex As Integer 'number of variables in varlisti
    Dim _dataStart As Integer 'number of variables in varlistd
    Dim _metaIndex As Integer 'number of variables in varlisty
    Dim _metaCount As Integer 'number of variables in varlistg
    Dim _editIndex As Integer 'number of variables in varlist
    Dim _inputLists() As ReportTypes.CellRecord 'output sections

    Dim _sectionCounter As Integer 'Number of variables in varlist
    Dim _maxRowLimit As Integer
    Dim _sessionData As Object
    Dim _sessionState As Object
    Dim _groupStats() As PoissonModels.GroupStatistics
    Dim _roseSettings As PoissonModels.RoseType 'Rose diagram array
    Dim _inputIndex As Integer 'row count of section 3 output
    Dim _inputGroupIndex As Integer 'column count of section 3 output
    Dim _inputRowIndex As Integer 'row count of section 2 output
    Dim _inputSlot As Integer 'Section space
    Dim _currentRow As Integer
    Dim _reportNames() As String 'Variable list for reordering
    Dim _pairStats(,) As PoissonModels.PairStatistics 'plot format style array
    ''' <summary>
    ''' A bound of 10 gives eleven elements, indices 0 to 10. Loops should run to UBound rather than
    ''' stop at 9.
    ''' </summary>
    Dim _rulers(10) As ReportTypes.RulerType 'array with original stats
    Dim _scaleValue As DataTypes.ValueType 'block stat type
    Dim _scaleCount As Integer 'space between blocks
    ''' <summary>
    ''' A bound of 1 gives two section lists, indices 0 and 1.
    ''' </summary>
    Dim _sectionLists(1) As ReportTypes.SectionListType 'section list
    Dim _fontSettings As ScatterPlots.FontType 'plot style array
    Dim _scatterPlots() As ScatterPlots.ScatterPlotType 'scatter plot array
    Dim _spSubstitutes As ScatterPlots.SPSubsType 'scatter plot subs type
    Dim _spValue As Object 'store frequency values
    Dim _spCount As Integer 'total x interval count
    Dim _sectionPhase As Integer 'total y interval count
    Dim _plotSettings As ReportTypes.AxisSettingsType 'stadium vars

    Dim _noteRow As Integer 'section 2 row for P values
    Dim _groupCounter As Integer 'section 2 col for P values
    Dim _groupVarIndex As Integer ' section 2 col for strengths
    Dim _groupTotal As Integer ' section 2 row for strengths
    Dim _varInfo As ImportModels.VarInfoType
    ''' <summary>
    ''' Five entries, indices 0 to 4. Each entry is Nothing until assigned.
    ''' </summary>
    Dim _fileNames(4) As String
    Dim _dataTitle As String
    ''' <summary>
    ''' Also five entries, indices 0 to 4, the same size as _fileNames.
    ''' </summary>
    Dim _rosePlotFileNames(4) As String
    Dim _zeroThreshold As Double
    Dim _lastValue As Object
    Dim _leftValue As DataTypes.ValueType
    Dim _heading As String
    Dim _roseRows() As PoissonModels.RoseDataType
    ''' <summary>
    ''' Unsized until ReDim. Both dimensions must be set before any element is read.
    ''' </summary>
    Dim _rowDegrees(,) As Double 'correlations
    Dim _roseRow As PoissonModels.RoseDataType
    Dim _rowMatrix(,) As PoissonModels.RoseDataType
    Dim _rowMatrixAlt(,) As PoissonModels.RoseDataType
    Dim _dataCount As Integer 'Plot Color Define
    Dim _rawGroup As Object
    Dim _rawRow As Object
    Dim _rowValueInfo As DataTypes.ValueType

End Class
End Namespace
