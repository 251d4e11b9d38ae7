' Holds the private state for one correlation report: the document, cross-tab and row options,
' arrays of cell records, labels, rulers and sections, and the counts, widths and scale values
' that go with them. Only fields are declared here, and each starts with a default or a pre-sized
' array.
Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

#Region " Corr Plot Declarations "
    Private _lookupOffset As Integer
    Private _title As String
    Private _panel As PanelFrm
    Private _footer As String
    Private _rangeText As String
    Private _subtitle As String
    Private _notes As String
    Private _document As Reporting.ReportTypes.HeType
    Private _crossTab As Reporting.Tables.CrossTab22Type
    Private _cellRow As Reporting.PrintRecords.ReportOptions
    ''' <summary>
    ''' An upper bound of 0 creates a one-element array, so index 0 can be read before the array is
    ''' resized.
    ''' </summary>
    Private _dataRows() As Reporting.ReportTypes.CellRecord = New Reporting.ReportTypes.CellRecord(0) {}
    Private _rowValues() As Object = New Object(0) {}
    Private _hideLabels As Integer = 0
    Private _calcState As Reporting.CategoryModels.ReportOptions
    Private _ratio As Double
    Private _labels() As String = New String(0) {}
    Private _rulers() As Reporting.ReportTypes.RulerType = New Reporting.ReportTypes.RulerType(0) {}
    Private _rulerCount As Integer
    ''' <summary>
    ''' An upper bound of 1 gives two section slots, at indexes 0 and 1.
    ''' </summary>
    Private _sections() As Reporting.ReportTypes.SectionListType = New Reporting.ReportTypes.SectionListType(1) {}
    ''' <summary>
    ''' Unlike the arrays around it, this stays Nothing until it is assigned, so indexing it earlier
    ''' throws.
    ''' </summary>
    Private _sectionIndexes() As Integer
    Private _pageCount As Integer
    Private _columnCount As Integer
    Private _scale As Double
    Private _settings As Reporting.ReportTypes.AxisSettingsType
    ''' <summary>
    ''' An upper bound of 4 gives five slots, indexes 0 through 4, the same size as _lineIndexes
    ''' below.
    ''' </summary>
    Private _codes() As String = New String(4) {}
    ''' <summary>
    ''' This is read from the string table while the instance is being constructed.
    ''' </summary>
    Private _cellSuffix As String = Reporting.StringTable.GetString(29085)
    Private _startIndex As Integer
    Private _isEnabled As Boolean = True
    Private _minWidth As Integer
    Private _maxWidth As Integer
    Private _lineCount As Integer
    Private _lineIndexes(4) As Integer
    Private _titleCode As Integer
#End Region
End Class
End Namespace
