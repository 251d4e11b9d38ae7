' Holds the working state of GroupTableBuilder as private fields, grouped into regions labeled for
' Rose, Sps and Mpm work, plus regions labeled as shared between them. No methods are declared
' here. Every part of the partial class sees these fields, so a value one part writes is read by
' the others through the same instance. The class is Friend and NotInheritable, so only code in
' the same assembly can use it and no class can derive from it.
Namespace Reporting
Partial Friend NotInheritable Class GroupTableBuilder

#Region "Variables Needed For Rose"
    ''' <summary>
    ''' A class-level Dim declares a private field. Array fields declared with empty parentheses,
    ''' like this one, stay Nothing until a ReDim or an assignment gives them a size.
    ''' </summary>
    Dim Factors() As Factors.FactorType
    Dim _columnSpacing As Integer
    Dim RowOffset As Integer
    Dim _numberFormat As String
    Dim FormatPattern As String
    Dim ColumnCount As Integer
    Dim BaseValue As DataTypes.ValueType
    Dim Caption As String
    Dim Panel As FENBEFEN.PanelFrm
    Dim _groupIndex As Integer
    Dim GroupRowIndex As Integer
    Dim FirstRow As Integer
    Dim LastRow As Integer
    Dim PageNumber As Integer
    Dim Symbols() As ScatterPlots.SymType
    Dim DataRows() As PoissonModels.GroupStatistics
    Dim RoseInfo As PoissonModels.RoseType
    ''' <summary>
    ''' This two-dimensional array is typed as Object, so each cell can hold a value of any type; it
    ''' is Nothing until it is allocated.
    ''' </summary>
    Dim CellGrid(,) As Object
    Dim _sections() As ReportTypes.SectionInfo
    Dim SectionLabel As String
    Dim CurrentSection As ReportTypes.SectionInfo
    Dim ItemCount As Integer
    Dim SymbolTable() As ScatterPlots.SymType
    Dim ActiveFactors() As Factors.FactorType

    Dim BreakParams As ReportTypes.BreakParmType


    Dim Threshold As DataTypes.ValueType

    Dim RoseValues() As PoissonModels.RoseDataType
    Dim RoseMatrix(,) As PoissonModels.RoseDataType
    Dim RoseWeights(,) As PoissonModels.RoseDataType
    Dim _sheet As ReportTypes.HeType
    Dim MaxRows As Integer
    Dim MinRows As Integer
    Dim ColumnWidth As Integer
    Dim RowHeight As Integer
    Dim LineCount As Integer
    Dim LabelSubstitutes As ScatterPlots.LabelSubstitutesType

    Dim Precision As Integer
    Dim Units As String

    Dim DecimalPlaces As Integer
    Dim Indent As Integer
    Dim Margin As Integer
    Dim Spacing As Integer
    Dim ColumnSpan As Integer
    Dim Annotations() As ReportTypes.CellRecord
    Dim StartColumn As Integer
    Dim EndColumn As Integer

    Dim Summary As Object
    Dim Footer As Object
    Dim GroupRows() As PoissonModels.GroupStatistics
    Dim _options As PoissonModels.RoseType
    Dim SortOrder As Integer
    Dim DisplayMode As Integer
    Dim BorderWidth As Integer
    Dim Alignment As Integer
    Dim Padding As Integer
#End Region
#Region "Variables shared by Rose, Sps. and Mpm"
    Dim Headers() As String
    Dim CellStyles(,) As PoissonModels.PairStatistics
#End Region

#Region "Variables Needed for Sps"
    ''' <summary>
    ''' The 10 is the upper index, so this array has eleven elements, 0 through 10, created with
    ''' each instance.
    ''' </summary>
    Dim _rulers(10) As ReportTypes.RulerType
    Dim DefaultValue As DataTypes.ValueType
    Dim MarginTop As Integer
    ''' <summary>
    ''' An upper bound of 1 gives two elements, at indices 0 and 1.
    ''' </summary>
    Dim SectionList(1) As ReportTypes.SectionListType
    Dim Font As ScatterPlots.FontType
    Dim ScatterPlots() As ScatterPlots.ScatterPlotType
    Dim ScatterSubstitutes As ScatterPlots.SPSubsType
    ''' <summary>
    ''' This field has no As clause, so it is typed Object; the same holds for Payload, Extra and
    ''' Context.
    ''' </summary>
    Dim Cursor
    Dim ReportWidth As Integer
    Dim _firstPass As Integer
    Dim TextBlock As ReportTypes.AxisSettingsType
    Dim Gap As Integer
    Dim Rows As Integer
    Dim Columns As Integer
    Dim Total As Integer
#End Region

#Region "Variables Needed For Mpm"
    Dim VariableInfo As ImportModels.VarInfoType
    ''' <summary>
    ''' An upper bound of 4 gives five slots, 0 through 4. Labels has the same size, so an index
    ''' that is valid in one array is valid in the other.
    ''' </summary>
    Dim VariableNames(4) As String 'holds variable names
    Dim Title As String
    Dim Labels(4) As String 'holds variable labels
    Dim Scale As Double
    Dim Payload
    Dim MinValue As DataTypes.ValueType
    Dim Footnote As String
#End Region

#Region "The following are shared by mpm and sps"
    Dim RoseSeries() As PoissonModels.RoseDataType
    Dim Coefficients(,) As Double
    Dim CurrentRose As PoissonModels.RoseDataType
    Dim RoseGrid(,) As PoissonModels.RoseDataType
    Dim RoseTable(,) As PoissonModels.RoseDataType
    Dim Counter As Integer
    Dim Extra
    Dim Context
    Dim MaxValue As DataTypes.ValueType
#End Region

End Class
End Namespace
