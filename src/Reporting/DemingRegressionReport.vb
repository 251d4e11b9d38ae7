' Declares the per-instance state of a partial report class for Deming regression: row and page
' layout counters, section flags and row positions, header and label arrays, axis and plot
' settings, decimal formatting and a regression result. Because the class is Partial, every part
' of it sees these fields, so they carry state between its members. Option Strict Off permits
' implicit narrowing conversions and late binding in this file.
Option Strict Off
Option Explicit On

Namespace Reporting

    Partial Friend NotInheritable Class DemingRegressionReport

        '---------------------------------------------------------------
        '  Purpose: Calculation module for Deming Regression
        '---------------------------------------------------------------

        Dim RowSpacing As Integer
        ''' <summary>
        ''' At class level, Dim declares Private fields, so these are reachable only from this
        ''' class's own parts.
        ''' </summary>
        Dim ErrorMessage As String
        Dim Panel As FENBEFEN.PanelFrm
        Dim Document As ReportTypes.HeType
        Dim RowLimit As Integer
        Dim SavedRowIndex As Integer
        Dim FormatTable() As ReportTypes.CellRecord
        Dim FirstRow As Integer
        Dim LastRow As Integer
        Dim Rulers() As ReportTypes.RulerType
        Dim TextStyle As Integer
        Dim SectionLists() As ReportTypes.SectionListType
        Dim ColumnCount As Integer
        Dim ValueIndex As Integer
        Dim PlotParameters As ScatterPlots.SpInParmsType
        Dim AxisLabels As ReportTypes.AxisSettingsType
        ''' <summary>
        ''' The Global prefix resolves Reporting from the root namespace, so the name cannot bind to
        ''' a namespace nested inside the enclosing Reporting namespace.
        ''' </summary>
        Dim Regression As Global.Reporting.Regression.DemingRegType
        Dim OutlierCount As Integer
        Dim HeaderRowCount As Integer
        Dim MaxFormulaRows As Integer
        Dim PlotRowCount As Integer
        Dim RegressionOrder As Integer
        Dim ScaleFactor As Integer
        Dim PageWidth As Integer
        Dim PageHeight As Integer
        Dim Section1Flag As Integer
        Dim RowPadding As Integer
        Dim Section2Flag As Integer
        Dim Section3GroupFlag As Integer
        Dim Section3MeanFlag As Integer
        Dim Section3DetailFlag As Integer
        Dim GroupEntries() As ColumnKind
        Dim DetailEntries() As ColumnKind
        Dim GroupLevelCount As Integer
        Dim MaxGroupDetail As Integer
        Dim NoteSpacing As Integer
        Dim ColumnSpacing As Integer
        Dim DecimalFormat As ReportTypes.DecimalFormatType
        Dim YVarText As String
        Dim XVarText As String
        Dim GroupVarText As String
        Dim Section1Row As Integer
        Dim Section2Row As Integer
        Dim Section3Row As Integer
        Dim Section1Headers() As String
        Dim Section2Headers() As String
        Dim Section3Headers() As String
        Dim RowLabels() As String
        Dim Storage As SectionVariable.StorageType

    End Class

End Namespace
