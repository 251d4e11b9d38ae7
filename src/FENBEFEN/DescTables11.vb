' Declares only private fields holding report-building state: factor arrays, value and cell grids,
' section rows, counters, limits and caption text.
Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

   ''' <summary>
   ''' In Visual Basic the number is the upper index, so this array has three elements, indices 0 to
   ''' 2; the same rule gives Factors nine slots.
   ''' </summary>
   Private BreakParms(2) As Reporting.ReportTypes.BreakParmType
   Private Factors(8) As Reporting.Factors.FactorType
   ''' <summary>
   ''' Arrays declared without a bound, like this one and the grids below, are Nothing until
   ''' assigned, so they must be sized before indexing.
   ''' </summary>
   Private Values() As Double
   Private Cells(,) As Object
   Private ValueCount As Integer
   Private ItemIds() As Integer
   Private Grid(,) As Object
   Private LabelCount As Integer
   Private SecondaryFactors() As Reporting.Factors.FactorType
   Private Indexes(,) As Integer
   Private Matrix(,) As Object
   Private Sections() As Reporting.ReportTypes.DataRow
   Private SectionCount As Integer
   Private TertiaryFactors() As Reporting.Factors.FactorType
   Private RowLimit As Integer
   Private ColumnLimit As Integer
   ''' <summary>
   ''' Three elements, indices 0 to 2.
   ''' </summary>
   Private QuaternaryFactors(2) As Reporting.Factors.FactorType
   Private Mode As Integer
   Private GroupCount As Integer
   Private PrintFlags As Integer
   Private Labels() As String
   Private TitleCount As Integer
   Private Title As String
   Private FormArgs() As Object
   Private Panel As PanelFrm
   Private FooterText As String
   Private HeData As Reporting.ReportTypes.HeType
   Private ColumnFactors() As Reporting.Factors.FactorType
   Private FormValues() As Object
   Private Context As Reporting.ClusterModel.AnalysisState
   Private PrintExtra As Reporting.MatrixPrinter.MatPrintExtraType
   Private RowStart As Integer
   Private ColumnStart As Integer
   Private ColumnTotal As Integer
   Private RowTotal As Integer
   ''' <summary>
   ''' Three object slots, indices 0 to 2.
   ''' </summary>
   Private Extras(2) As Object
   Private CellCounter As Integer
   Private SectionIndex As Integer
   Private RowCount As Integer
   Private LastRow As Integer
   Private Records() As Reporting.ReportTypes.CellRecord
   Private HasHeader As Integer
   Private StartCol As Integer
   Private ColumnIndex As Integer
   Private FirstRow As Integer
   Private MaxRow As Integer
   Private Headers() As String
   Private Rulers() As Reporting.ReportTypes.RulerType
   Private SectionTotal As Integer
   ''' <summary>
   ''' Two section lists, indices 0 and 1.
   ''' </summary>
   Private SectionLists(1) As Reporting.ReportTypes.SectionListType
   ''' <summary>
   ''' The only field with an initializer starts True, while the Integer fields start at 0 and the
   ''' String fields at Nothing.
   ''' </summary>
   Private ShowNotes As Boolean = True
   Private SpanCount As Integer
   Private TableKind As Integer
   Private RowNames() As String
   Private ColumnNames() As String
   Private Precision As Integer
   Private Options As Reporting.Tables.ReportConfig
   ''' <summary>
   ''' Four captions, indices 0 to 3, each Nothing until set.
   ''' </summary>
   Private Captions(3) As String
   Private Tag As Object
   Private HeaderText As String
   Private CaptionText As String
   Private TextLimit As Integer
   Private LineCount As Integer
   Private VarInfo As Reporting.ImportModels.VarInfoType
End Class
End Namespace
