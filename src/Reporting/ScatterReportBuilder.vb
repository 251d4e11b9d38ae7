' Declares a builder class, sealed so no class can derive from it, whose instance fields hold the
' working state for a report: numeric limits and scale factors, counters and indexes, label and
' format strings, and arrays of values, rulers, sections and plot records. Of all these fields,
' the shown code uses only Rulers, which PopulateRulers hands to ReportPrinter.SetStandardRulers.
Namespace Reporting
Partial Friend NotInheritable Class ScatterReportBuilder
    Private FirstRatio As Double
    Private PointVisible As Integer
    Private SectionCounter As Integer
    Private LowerLimit As Double
    Private UpperLimit As Double
    Private TitleState As Integer
    Private RulerPending As Integer
    Private RulerMarks As Integer
    Private PlotKind As Integer
    Private XAxisLabel As String
    Private YAxisLabel As String
    Private TopNote As String
    Private BottomNote As String
    Private SideNote As String
    Private ScaleRatio As Double
    Private RowLabelA As String
    Private RowLabelB As String
    Private ColumnCount As Integer
    Private RowCount As Integer
    Private MaxRowIndex As Integer
    Private DisplayScale As Double
    Private LineIndex As Integer
    Private PageNumber As Integer
    Private StartRow As Integer
    Private BetaIndex As Integer
    Private MeanValue As Double
    Private StdValue As Double
    Private MinValue As Double
    Private ReportWidth As Integer
    Private ReportHeight As Integer
    Private ReportTitle As String
    Private ColumnIndex As Integer
    Private RowIndex As Integer
    Private SeriesCount As Integer
    Private SeriesName As String
    Private ItemCount As Integer
    Private CurrentPage As Integer
    Private PrintLayoutFlag As Integer
    Private FirstColumn As Integer
    Private LastColumn As Integer
    Private GroupSize As Integer
    Private ErrorCode As Integer
    Private Tolerance As Double
    Private ThirdPlotCount As Integer
    Private SecondPlotCount As Integer
    Private FirstPlotCount As Integer
    Private HasFootnote As Integer
    Private HasBetaPanel As Integer
    Private HasAnnotation As Integer
    Private Offset As Integer
    Private HasSummary As Integer
    Private SummaryLabel As String
    Private TrendIndex As Integer
    Private TrendValue As Double
    Private NumberFormat As String
    Private ValueFormat As String
    Private PaddingWidth As Integer
    Private LoopIndex As Integer
    ''' <summary>
    ''' Like every array field here, this one is declared without bounds, so it holds Nothing until
    ''' code assigns or ReDims it; indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private RawValues() As Double
    Private ChartDataSource As SectionVariable.ReportData
    Private Iterations() As SectionVariable.FBIterType
    Private BetaItems() As SectionVariable.Cell2
    Private SelectionFlags() As Integer
    Private HeadingSection As ReportTypes.HeType
    Private ScatterInput As ReportTypes.ScatPlotInType
    Private UpperBoundText As Object
    Private LowerBoundText As Object
    Private Factors() As Reporting.Factors.FactorType
    Private ColumnValues() As Double
    Private ColumnNames() As String
    Private RowBuffer() As Object
    Private RowIndexes() As Integer
    Private ObservedValues() As Double
    ''' <summary>
    ''' Being two-dimensional, it needs both bounds set in one ReDim before use, and a later ReDim
    ''' Preserve can change only its last dimension.
    ''' </summary>
    Private ValueMatrix(,) As Double
    Private ExpectedValues() As Double
    Private RowHeadings() As String
    ''' <summary>
    ''' PopulateRulers is the only shown code that touches this array, and it holds Nothing until
    ''' that call or other code gives it one.
    ''' </summary>
    Private Rulers() As ReportTypes.RulerType
    Private Sections() As ReportTypes.SectionListType
    Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    Private ScatterMaker As ReportTypes.ScatPlotMakeType
    Private BetaNames() As String
    Private VarNames() As String
    Private OutputLabels() As String
    Private OutputIndexes() As Integer
    Private PanelSettings As ReportTypes.AxisSettingsType
    Private ValueTypes() As DataTypes.ValueType
    Private LabelTexts() As String
    Private CellValues() As Object
    Private FirstSectionIndex As Integer
    Private CurrentSectionIndex As Integer
    Private SectionIndex As Integer
    Private SubIndex As Integer
    Private ValueIndex As Integer
    Private ItemTypes() As ReportTypes.CellRecord
    Private Panel As FENBEFEN.PanelFrm

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub PopulateRulers()
        ' Because an array is a reference type, SetStandardRulers can fill the elements of an
        ' existing Rulers array, but while Rulers is still Nothing the callee can give the field
        ' an array only if that parameter is ByRef; the literal 10 is passed on unchanged.
        ReportPrinter.SetStandardRulers(Rulers, 10)
    End Sub

End Class
End Namespace
