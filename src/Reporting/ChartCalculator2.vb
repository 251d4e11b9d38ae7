' Holds the per-instance state of a chart calculator: counts, axis ranges, offsets, layout sizes,
' labels, and arrays of report, chart and factor records. The class is partial, so every field
' here is visible to, and shared by, the other parts of the class. Only the constructor runs in
' this part, and it sizes just three arrays. Option Strict Off permits late binding and implicit
' narrowing conversions, so reads from the Object arrays below convert at run time rather than
' being checked at compile time.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math


Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator2

    'Member variables
    Dim ItemCount As Integer
    Dim RowCount As Integer
    Dim ColumnCount As Integer
    Dim PointCount As Integer
    Dim MinX As Double
    Dim MaxX As Double
    Dim MinY As Double
    Dim MaxY As Double
    Dim MinZ As Double
    Dim MaxZ As Double
    Dim Scale As Double
    Dim Precision As Integer
    Dim LineWidth As Integer
    Dim Title As String
    Dim XLabel As String
    Dim CurrentRow As Integer
    Dim Subtitle As String
    Dim MarkerSize As Integer
    Dim OffsetX As Double
    Dim OffsetY As Double
    Dim OffsetZ As Double
    Dim Rotation As Double
    Dim GridDensity As Integer
    Dim AxisLength As Double
    Dim AxisOrigin As Double
    Dim AxisAngle As Double
    Dim SegmentCount As Integer
    Dim Threshold As Double
    Dim PlotScale As Double
    Dim DisplayMode As Integer
    Dim Amplitude As Double
    Dim Frequency As Double
    Dim Phase As Double
    Dim BreakCount As Integer
    Dim BreakOffset As Double
    Dim BreakLabel As String
    Dim PageIndex As Integer
    Dim HeightFactor As Double
    Dim WidthFactor As Double
    Dim SortOrder As Integer
    Dim ColorIndex As Integer
    Dim LowerBound As Double
    Dim UpperBound As Double
    Dim Gap As Double
    Dim Padding As Double
    Dim Spacing As Double
    Dim Margin As Double
    Dim FirstVisible As Integer
    Dim LastVisible As Integer
    Dim SelectedIndex As Integer
    Dim HoverIndex As Integer
    Dim RulerCount As Integer
    Dim LegendCount As Integer
    Dim SeriesCount As Integer
    Dim GroupCount As Integer
    Dim PlotRowLimit As Integer
    Dim FactorCount As Integer
    Dim LevelCount As Integer
    Dim HasNotes As Integer
    Dim RunCount As Integer
    Dim IterationCount As Integer
    Dim SampleCount As Integer
    Dim StepCount As Integer
    Dim Caption As String
    Dim Width As Integer
    Dim Height As Integer
    Dim OriginX As Integer
    Dim OriginY As Integer
    Dim ScaleX As Double
    Dim ScaleY As Double
    Dim CursorX As Integer
    Dim CursorY As Integer
    Dim ViewLeft As Integer
    Dim ViewTop As Integer
    Dim ViewSelection As Integer
    Dim ZoomLevel As Double
    ''' <summary>
    ''' These record-typed fields start at their default values, while every array field not sized
    ''' in the constructor starts as Nothing. UBound or indexing on such an array throws until it is
    ''' ReDim'd.
    ''' </summary>
    Dim ScatPlotInput As ReportTypes.ScatPlotInType
    Dim HeData As ReportTypes.HeType
    Dim VariableInfo As ImportModels.VarInfoType
    Dim Sections() As ReportTypes.SectionListType
    Dim Values() As DataTypes.ValueType
    Dim SecondaryValues() As DataTypes.ValueType
    Dim ScatPlotMaker As ReportTypes.ScatPlotMakeType
    Dim ScatterPlots() As ScatterPlots.ScatterPlotType
    Dim Rulers() As ReportTypes.RulerType
    ''' <summary>
    ''' With Option Strict Off, a value read from these Object arrays is converted implicitly where
    ''' it is used, so a mismatched element fails only then, with an InvalidCastException.
    ''' </summary>
    Dim Cells2() As Object
    Dim OtherCells() As Object
    Dim Names() As String
    ''' <summary>
    ''' Declared with two dimensions but no bounds, so any ReDim of Grid must give both bounds, as
    ''' in Grid(r, c).
    ''' </summary>
    Dim Grid(,) As Object
    Dim Indices() As Integer
    Dim BreakParameters As ReportTypes.BreakParmType
    Dim Rows() As Object
    Dim Columns() As Object
    Dim Subgroups() As ChartTypes.Xbartype
    Dim Labels() As String
    Dim Codes() As String
    Dim Counts() As Integer
    Dim Parameters As ChartTypes.QCXbarParmsType
    Dim XValues() As Double
    Dim YValues() As Double
    Dim ZValues() As Double
    Dim Weights() As Double
    Dim Ranks() As Integer
    Dim Buffer() As Double
    Dim Factors() As Factors.FactorType
    Dim OtherFactors() As Factors.FactorType
    Dim ChartNames() As String
    Dim Footers() As String
    Dim Tags() As String
    Dim Flags() As Integer
    Dim Cells() As ReportTypes.CellRecord
    Dim Panel As FENBEFEN.PanelFrm
    Dim Offsets() As Integer
    Dim Matrix(,) As Integer
    Dim LimitTable(,) As Double
    Dim Samples() As Double
    Dim Bins() As Integer
    Dim Ticks() As Integer
    Dim LabelCount As Integer
    Dim ChartTitle As String
    Dim FileNames() As String
    Dim ExportFormat As Integer
    Dim Quality As Integer
    Dim IsVisible As Boolean
    Dim Selection As Integer
    Dim Comment As String
    Dim Levels() As Factors.FactorType
    Dim RowFactors() As Factors.FactorType
    Dim ColumnFactors() As Factors.FactorType
    Dim LayerFactors() As Factors.FactorType
    Dim StackFactors() As Factors.FactorType
    Dim GroupFactors() As Factors.FactorType
    Dim ExtraFactors() As Factors.FactorType
    Dim AllFactors() As Factors.FactorType
    Dim Index As Integer
    Dim Total As Integer
    Dim Anchor As Integer
    Dim Offset As Integer
    ''' <summary>
    ''' Inside this class, the field named Left hides the VisualBasic Left string function, so
    ''' string slicing has to be written through the VB alias, as in VB.Left.
    ''' </summary>
    Dim Left As Integer
    Dim Right As Integer
    Dim Top As Integer
    Dim Bottom As Integer
    ''' <summary>
    ''' The brackets are needed because Step and End are reserved words in Visual Basic, so these
    ''' names must be escaped wherever they are declared.
    ''' </summary>
    Dim [Step] As Integer
    Dim Pass As Integer
    Dim Rank As Integer
    Dim Depth As Integer
    Dim Position As Integer
    Dim Start As Integer
    Dim [End] As Integer
    Dim Span As Integer
    Dim Terms() As Factors.FactorType
    Dim Stride As Integer
    Dim Thresholds() As Double
    Dim Minimum As Integer
    Dim Maximum As Integer
    Dim OffsetFactors() As Factors.FactorType
    Dim Iteration As Integer
    Dim Version As Integer
    Dim Keys() As String
    Dim Aliases() As String
    Dim Priority As Integer
    Dim IsEnabled As Boolean
    Dim Ratios() As Double
    Dim Payload() As Object
    Dim Group As Integer
    Dim Level As Integer
    Dim Code As Integer
    Dim LastRow As Integer


    ''' <summary>
    ''' ReDim takes an inclusive upper bound, so Sections gets indices 0 to 1 (two records), Rulers
    ''' gets 0 to 8 (nine), and Buffer gets 0 to 9 (ten Doubles, all zero). This lets those three
    ''' arrays be indexed straight away.
    ''' </summary>
    Sub New()
        ReDim Sections(1)
        ReDim Rulers(8)
        ReDim Buffer(9)
    End Sub
End Class
End Namespace
