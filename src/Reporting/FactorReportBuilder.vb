' Holds the per-instance state of a report-building class that is visible only inside its assembly
' and cannot be inherited. Because these class-level Dim declarations are private and not Shared,
' every procedure of the class, across all of its Partial declarations, reads and writes the same
' per-object copies. None of the fields has an initializer, so each starts at its type's default:
' 0 for numbers, Nothing for strings, arrays, objects and untyped fields.
Namespace Reporting
    Partial Friend NotInheritable Class FactorReportBuilder

#Region " Variables "
        'Input Variables
        Dim LowerBound As Double
        ''' <summary>
        ''' In VB a single As clause applies to every name before it in the list, so both HeaderText
        ''' and FooterText are String.
        ''' </summary>
        Dim HeaderText, FooterText As String
        Dim UpperBound As Double
        Dim SectionLabel As String
        Dim FirstRow As Integer
        ''' <summary>
        ''' BreakParm and the other structure-typed fields hold value copies, so changes to a copy
        ''' taken elsewhere do not change the field.
        ''' </summary>
        Dim LastRow As Integer, BreakParm As ReportTypes.BreakParmType
        ''' <summary>
        ''' An array declared without bounds is Nothing until it is assigned or ReDim'd, so reading
        ''' its Length before then throws a NullReferenceException.
        ''' </summary>
        Dim Factors As Factors.FactorType()
        Dim RowStatus As Integer, FirstGroupCode As Integer, SecondGroupCode As Integer
        Dim MinValue As Double, MaxValue As Double
        Dim Caption As String
        Dim ColumnIndex As Integer, ColumnCount As Integer
        Dim FirstExpression As String, SecondExpression As String, FirstSummaryText As String, SecondSummaryText As String, FirstLabelText As String, SecondLabelText As String, FirstNoteText As String, SecondNoteText As String
        Dim OwnerPanel As FENBEFEN.PanelFrm
        Dim SecondFactors As Factors.FactorType()
        Dim HeType As ReportTypes.HeType
        Dim FirstMedian As Double, SecondMedian As Double, ThirdMedian As Double
        Dim BoxPlot As BoxPlotRendering.BoxPlotInStructure
        Dim InputType As FENBEFEN.Enums._InputType
        Dim Precision As Integer
        Dim Alpha As Double
        Dim FirstTitle As String, SecondTitle As String, ThirdTitle As String, FourthTitle As String
        Dim VarianceType As Boundaries.EqualVarianceType
        Dim FirstGroupStats As Boundaries.MeanType, SecondGroupStats As Boundaries.MeanType
        Dim SampleCount As Integer
        ''' <summary>
        ''' Parentheses after the name declare a one-dimensional array exactly as Double() would, so
        ''' FirstGroupValues and SecondGroupValues start as Nothing.
        ''' </summary>
        Dim FirstGroupValues() As Double, SecondGroupValues() As Double
        Dim MannWhitneyData As Boundaries.MannWhitneytype
        Dim RankIndices() As Integer
        Dim FirstNormTest As Grid.NormTestType, SecondNormTest As Grid.NormTestType
        Dim CountA As Integer, CountB As Integer, CountC As Integer, MaxSampleIndex As Integer, DataPointCount As Integer
        Dim RulerList() As ReportTypes.CellRecord
        Dim RawValues() As Object
        Dim MeanDifference As Double, StdDeviation As Double, PooledVariance As Double
        Dim FirstReportLine As String, SecondReportLine As String
        Dim DecimalPlaces As Integer
        Dim TStatistic As Double
        Dim CurrentRow As Integer, StartIndex As Integer, EndIndex As Integer
        Dim ReportStrings() As String
        Dim GroupCount As Integer, SelectedIndex As Integer
        Dim T2Data As SectionVariable.T2Type
        Dim Rulers() As ReportTypes.RulerType
        Dim RulerCount As Integer
        Dim Sections() As ReportTypes.SectionListType
        ''' <summary>
        ''' This list shares one Integer type, so all twenty of these layout values start at 0 until
        ''' something assigns them.
        ''' </summary>
        Dim SectionCount As Integer, ColumnStart As Integer, ColumnEnd As Integer, RowStart As Integer, RowEnd As Integer, LeftMargin As Integer, RightMargin As Integer, TopMargin As Integer, BottomMargin As Integer, ChartWidth As Integer, ChartHeight As Integer, PlotLeft As Integer, PlotTop As Integer, PlotWidth As Integer, PlotHeight As Integer, AxisTickCount As Integer, LegendRows As Integer, LegendColumns As Integer, MarkerSize As Integer, LineWidth As Integer
        Dim XMin As Double, XMax As Double
        Dim ScatterPlots() As ScatterPlots.ScatterPlotType
        Dim XValues() As Double, YValues() As Double
        Dim YMin As Double, YMax As Double, Slope As Double, Intercept As Double
        Dim CorrelationItems() As BootSettings.ChartSeries
        Dim FirstAxisLabel As String, SecondAxisLabel As String
        Dim TwoSampleTTest As Boundaries.Ttest2TwoMeansType
        ''' <summary>
        ''' With no As clause the field is Object, and member calls on it resolve only at run time,
        ''' which requires Option Strict Off.
        ''' </summary>
        Dim ResultObject
        Dim PValue As Double
        Dim FactorIndex As Integer, LevelIndex As Integer
        ''' <summary>
        ''' All nine cell fields are untyped and therefore Object, starting as Nothing, and can hold
        ''' any value including boxed numbers.
        ''' </summary>
        Dim FirstCellValue, SecondCellValue, ThirdCellValue, FourthCellValue, FifthCellValue, SixthCellValue, SeventhCellValue, EighthCellValue, NinthCellValue
        Dim StatusCode As Integer
        Dim FirstVariable As DataTypes.ValueType, SecondVariable As DataTypes.ValueType
        Dim VariableIndex As Integer
        Dim ThirdVariable As DataTypes.ValueType, FourthVariable As DataTypes.ValueType
        Dim FirstDimension As Integer, SecondDimension As Integer
        ''' <summary>
        ''' Like the cell fields, these ten lookup fields are Object and stay Nothing until
        ''' assigned.
        ''' </summary>
        Dim FirstLookup, SecondLookup, ThirdLookup, FourthLookup, FifthLookup, SixthLookup, SeventhLookup, EighthLookup, NinthLookup, TenthLookup
        Dim FirstFactorLabel As String, FirstFactorSummary As String, SecondFactorSummary As String, ThirdFactorLabel As String
        ''' <summary>
        ''' These seven result fields are Object as well, so reading one returns whatever was last
        ''' stored there, or Nothing.
        ''' </summary>
        Dim FirstResultObject, SecondResultObject, ThirdResultObject, FourthResultObject, FifthResultObject, SixthResultObject, SeventhResultObject

        'Scratch Variables
        Dim FirstCounter As Integer, SecondCounter As Integer, ThirdCounter As Integer, FourthCounter As Integer, FifthCounter As Integer, SixthCounter As Integer, SeventhCounter As Integer, EighthCounter As Integer, NinthCounter As Integer, TenthCounter As Integer, EleventhCounter As Integer, TwelfthCounter As Integer, _columnSpan As Integer
        Dim FirstLabels() As String, SecondLabels() As String
        Dim FirstGroupData() As Double, Scale As Double, ThirdGroupData() As Double
        ''' <summary>
        ''' CorrelationMatrix is a two-dimensional array that stays Nothing until it is ReDim'd with
        ''' two bounds.
        ''' </summary>
        Dim SecondGroupData() As Double, Offset As Double, FourthGroupData() As Double, FirstGroupNames() As String, SecondGroupNames() As String, CorrelationMatrix(,) As Double
        Dim CurrentIndex As Integer, FactorSummary As String
        Dim AllFactors() As Factors.FactorType
#End Region


    End Class
End Namespace
