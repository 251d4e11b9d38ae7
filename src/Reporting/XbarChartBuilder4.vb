' Declares the private state of the partial class XbarChartBuilder4: scalar layout and statistics
' settings, record-typed settings, and many arrays and counters. None of the code here runs. All
' the fields are instance members, so each builder object holds its own copy, and any method of
' the class reads and writes them directly. Only three arrays get storage at construction:
' Sections, Rulers and Means. Every other array stays Nothing until ReDim sizes it, so code that
' indexes one must size it first. Imports System.Math lets its functions be called without
' qualification. The VB alias gives a qualified route to Visual Basic runtime functions that
' fields here hide.
#Region "Imports"

Imports RENLEVO
Imports System.Math
Imports RENLEVO.Statistics
Imports RENLEVO.Scaling
Imports Arrays = RENLEVO.ArrayRoutines

Imports RENLEVO.Matrix
Imports VB = Microsoft.VisualBasic
Imports SpecialFunctions

#End Region

Namespace Reporting
Partial Friend NotInheritable Class XbarChartBuilder4

    'Main Component Definitions

#Region "Main Definitions"
    'Start of Component specific dimensions and definitions
    Dim ChartWidth As Integer, ChartHeight As Integer, MarginLeft As Integer, MarginTop As Integer
    ''' <summary>
    ''' A Dim at class level declares a Private field. Numeric fields start at 0 and String fields
    ''' start as Nothing until assigned, so an origin, scale or range that was never set reads as
    ''' zero.
    ''' </summary>
    Dim OriginX As Double, OriginY As Double, ScaleX As Double, ScaleY As Double
    Dim RangeMinX As Double, RangeMaxX As Double, RangeMinY As Double
    Dim PointSize As Integer, LineWidth As Integer
    Dim Title As String, XAxisLabel As String
    Dim TickCount As Integer, YAxisLabel As String
    Dim GridStep As Integer, BarWidth As Double, BarSpacing As Double, BarOffset As Double, BarBase As Double, SeriesCount As Integer
    Dim LabelAngle As Double, LabelOffsetX As Double, LabelOffsetY As Double, SelectedIndex As Integer, MeanValue As Double, StdDeviation As Double, HoverIndex As Integer, MinValue As Double, MaxValue As Double, StepValue As Double
    Dim DecimalPlaces As Integer, Threshold As Double, Caption As String, ColorIndex As Integer, FillRatio As Double, StrokeRatio As Double, RowCount As Integer, ColumnCount As Integer, Gain As Double, Offset As Double, Ratio As Double, Tolerance As Double, Weight As Double, Bias As Double
    Dim PanelLeft As Integer, PanelTop As Integer, PanelWidth As Integer, PanelHeight As Integer, LegendX As Integer, LegendY As Integer, SampleCount As Integer, BinCount As Integer, IterationCount As Integer, ItemCount As Integer, GroupCount As Integer, PageIndex As Integer, PageSize As Integer, FontSize As Integer, Precision As Integer
    Dim Mode As Integer, FormatString As String, Flags As Integer, Level As Integer, Depth As Integer
    Dim Order As Integer, Alpha As Double, Beta As Double
    Dim Priority As Integer, Slot As Integer, Channel As Integer, Stage As Integer, Version As Integer, Scale As Double

    Dim PlotInput As ReportTypes.ScatPlotInType, HeSettings As ReportTypes.HeType

    Dim VariableInfo As ImportModels.VarInfoType

    ''' <summary>
    ''' Sections(1) gives an upper bound of 1, so two elements, at indexes 0 and 1, exist from
    ''' construction.
    ''' </summary>
    Dim Sections(1) As ReportTypes.SectionListType
    ''' <summary>
    ''' Values and ValueLabels are declared without bounds, so they are Nothing. ReDim must size
    ''' them before any element is read or written.
    ''' </summary>
    Dim Values() As DataTypes.ValueType, ValueLabels() As DataTypes.ValueType
    Dim PlotBuilder As ReportTypes.ScatPlotMakeType

    Dim ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    ''' <summary>
    ''' Rulers(8) holds nine elements, at indexes 0 through 8.
    ''' </summary>
    Dim Rulers(8) As ReportTypes.RulerType

    Private Payload() As Object	'ScatPlot
    Private Extras() As Object	'ScatQExch
    Private Names() As String	'ScatVNameX12
    ''' <summary>
    ''' Grid is two-dimensional and unallocated. ReDim Grid(r, c) creates (r+1) by (c+1) cells, so
    ''' ReDim Grid(2, 3) gives 3 by 4, or 12 cells.
    ''' </summary>
    Private Grid(,) As Object	'ScatDataFX12
    Private Indexes() As Integer	'ScatFVX12
    Private BreakParams As ReportTypes.BreakParmType	'BrkParmX12
    Private Cells() As Object	'BrkDataStX12
    Private Rows() As Object	'BrkDataFinX12

    Private XBars() As ChartTypes.Xbartype	'XbarAX12
    Private Headers() As String	'VNameAttX12
    Private Footers() As String	'QCXbarGLabelX12
    Private Codes() As Integer	'QCXbarGVecX12
    Private QcParams As ChartTypes.QCXbarParmsType	'QCXbarParmsX12
    Private Xs() As Double	'X2BLCLX12
    Private Ys() As Double	'X2BUCLX12
    Private Zs() As Double	'X6BLCLX12
    Private Lows() As Double	'X6BUCLX12
    Private Highs() As Integer	'VCalcAttX12
    ''' <summary>
    ''' Means(9) allocates ten Doubles, at indexes 0 through 9, and each is zero until written.
    ''' </summary>
    Private Means(9) As Double	'XbarBarDataX12

    Private Factors() As Reporting.Factors.FactorType	'GFacTrmX12
    Private FactorsB() As Reporting.Factors.FactorType	'TFacTrmX12
    Private Labels() As String	'VFacIVarX12
    Private Tags() As String	'GLabelX12
    Private Notes() As String	'TLabelX12
    Private Groups() As Integer	'VizTypeX12
    Private Entries() As ReportTypes.CellRecord	'GLabIndex
    Private Panel As FENBEFEN.PanelFrm	'HeAnal
    Private Lookup() As Integer	'HeA3TransNum
    ''' <summary>
    ''' Inside this class the name Matrix means this field, not the imported RENLEVO.Matrix
    ''' namespace, so members of that namespace need a qualified name here.
    ''' </summary>
    Private Matrix(,) As Integer	'HeFacFreq
    ''' <summary>
    ''' WeightGrid is two-dimensional like Matrix above. ReDim Preserve on either can change only
    ''' the last bound and keep the contents.
    ''' </summary>
    Private WeightGrid(,) As Double	'HeMean
    Private Residuals() As Double	'HeMeanSeq
    Private Ranks() As Integer	'IFacIndX12
    Private Ties() As Integer	'FacLevX12
    Private Anchor As Integer	'NumFacX12
    Private Path As String	'FacNameX12
    Private Aliases() As String	'FacLabX12
    ''' <summary>
    ''' Inside this class the field Left, like Right below, hides the Visual Basic string function
    ''' of the same name. Those functions must therefore be reached as VB.Left and VB.Right.
    ''' </summary>
    Private Left As Integer	'LongestNumLevX12
    Private Right As Integer	'Longest_Level_StringX12
    ''' <summary>
    ''' Boolean fields start as False, so IsEnabled and IsDirty read False until something sets
    ''' them.
    ''' </summary>
    Private IsEnabled As Boolean	'Save_cont_conX12
    Private Tab As Integer	'GPrgNextX12
    Private Locale As String	'LastNameX12
    Private FactorsC() As Reporting.Factors.FactorType	'GTempX12
    Private FactorsD() As Reporting.Factors.FactorType	'TTempX12
    Private FactorsE() As Reporting.Factors.FactorType	'GTemp2X12
    Private FactorsF() As Reporting.Factors.FactorType	'TTemp2X12
    Private FactorsG() As Reporting.Factors.FactorType	'GTemp3X12
    Private FactorsH() As Reporting.Factors.FactorType	'TTemp3X12
    Private FactorsI() As Reporting.Factors.FactorType	'GTemp4X12
    Private FactorsJ() As Reporting.Factors.FactorType	'TTemp4X12
    ''' <summary>
    ''' The brackets let the keyword Step serve as a field name. Code refers to it as [Step], or as
    ''' Me.Step, where member access needs no brackets.
    ''' </summary>
    Private [Step] As Integer	'NumPriorFacX12
    Private Repeat As Integer	'NumToPoolX12
    Private Hits As Integer	'HE_numNoneW_X6X12
    Private Misses As Integer	'HeW_Count_X12
    Private Retries As Integer	'Max_Num_Poss_X12
    Private Errors As Integer	'Max_No_Deg_NonW_X12
    Private Warnings As Integer	'HeN2ML_X12
    Private Checks As Integer	'HeNgroup_X12
    Private Passes As Integer	'Hegrp_X12
    Private Failures As Integer	'haX12
    Private Skipped As Integer	'i3X12
    Private Total As Integer	'iaX12
    Private Pending As Integer	'ibX12
    Private Completed As Integer	'ic_setX12
    Private Queued As Integer	'iexpX12
    Private Running As Integer	'ikX12
    Private FactorsK() As Reporting.Factors.FactorType	'kpX12
    Private Generation As Integer	'lfacX12
    Private Samples() As Double	'mX12
    Private Seed As Integer	'HE_NUM_REG_PARAMX12
    Private Budget As Integer	'Num_Diff_X12
    Private FactorsL() As Reporting.Factors.FactorType	'numtempkpX12
    Private Limit As Integer	'ord1X12
    Private StartIndex As Integer	'Outer_Forms_X12
    Private Captions() As String	'WithinErrLabelX12
    Private Units() As String	'BetweenErrLabelX12
    Private Revision As Integer	'HE_P_LambdaX12
    Private IsDirty As Boolean	'IncludeConstantX12
    Private Ordinates() As Double	'y_12
    Private Attributes() As Object	'AnyDataForRegX12
    Private Span As Integer	'AnyMissingX12
    Private Index As Integer	'Hetitle_HE_X12
    Private Cursor As Integer	'ScatTitle_HE_X12
    Private Capacity As Integer	'NumRepFixed_HE_X12

#End Region

End Class
End Namespace
