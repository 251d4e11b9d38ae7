' Holds the working state for one report builder: sample-size and power settings, factor and model
' arrays, moment sums, plot, page and ruler layout, and captions. Every field is private instance
' state, so all parts of this partial class read and write the same values, while two builder
' instances never share them. Until a routine assigns them, numeric fields are zero and arrays,
' strings and object references are Nothing. The one routine shown fills the ruler table by
' passing it to ReportPrinter.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    Private SampleCount As Integer
    Private SeedValue As Integer
    Private AlphaLevel As Double
    Private BetaLevel As Double
    ''' <summary>
    ''' EffectSizes and StdDevs are separate arrays with no shared length, so any code that indexes
    ''' both in step has to size them alike itself.
    ''' </summary>
    Private EffectSizes() As Double
    Private StdDevs() As Double
    Private FactorList() As Factors.FactorType
    Private OutputFlags As Integer
    Private PlotWidth As Integer
    Private FormatStrings() As String
    Private PageIndex As Integer
    Private GroupCount As Integer
    ''' <summary>
    ''' LowerBound2 and UpperBound2 are kept apart from LowerBound and UpperBound further down, so
    ''' the two pairs can hold different limits at the same time.
    ''' </summary>
    Private LowerBound2 As Double
    Private UpperBound2 As Double
    Private MinEffect As Double
    Private MaxEffect As Double
    Private IterationLimit As Integer
    Private Denominator As Double
    Private MainPanel As FENBEFEN.PanelFrm
    Private CovariateFactors() As Factors.FactorType
    Private ResidualVariance As Double
    Private ExpectedPower As Double
    Private CategoryKind As CategoryModels.MLCatType
    Private _sheet As ReportTypes.HeType
    Private ColumnIndex As Integer
    Private ColumnWidth As Integer
    Private RowCount As Integer
    Private PlotInputType As ReportTypes.ScatPlotInType
    Private PlotOutputType As ReportTypes.ScatPlotInType
    Private FirstRowIndex As Integer
    Private LastRowIndex As Integer
    Private ReplicateIndex As Integer
    Private SelectedIndex As Integer
    Private DrawCount As Integer
    Private SubsetSize As Integer
    Private ModelOrder As Integer
    Private ChainLength As Integer
    Private RowIndex As Integer
    Private TotalRuns As Integer
    Private MaxDepth As Integer
    Private LoadingVector() As Double
    Private _linesOnPage As Integer
    Private MeanValue As Double
    Private LogValue As Double
    Private ScaledValues() As Double
    Private ObservationCount As Integer
    ''' <summary>
    ''' EulerConstant is an ordinary field rather than a Const, so it reads 0.0 until some routine
    ''' stores a value in it.
    ''' </summary>
    Private EulerConstant As Double
    Private ResponseValues() As Double
    Private DegreesFreedom As Integer
    Private OutputWidth As Integer
    Private Title As String
    Private XValues() As Double
    Private YValues() As Double
    ''' <summary>
    ''' Three fields of the same sub-model type let three sub-model settings be held side by side
    ''' without overwriting each other.
    ''' </summary>
    Private _subModel As FENBEFEN.PRSubModelType
    Private SecondaryModel As FENBEFEN.PRSubModelType
    Private TertiaryModel As FENBEFEN.PRSubModelType
    Private MatrixPrintMode As MatrixPrinter.MatPrintType
    Private ScaleFactor As Double
    Private RowOffset As Integer
    Private ColumnOffset As Integer
    Private MarginSize As Integer
    Private GridLines As Integer
    Private TickCount As Integer
    Private FontSize As Integer
    Private PlotSeriesList() As ReportTypes.CellRecord
    Private GridRecords() As DataPoint
    Private SecondaryGridRecords() As DataPoint
    ''' <summary>
    ''' Elements of an Object array take any value by boxing, so readers have to cast each element
    ''' back to the type that was stored.
    ''' </summary>
    Private _rowValues() As Object
    Private Flags As Integer
    Private Data As Analysis2
    Private DetectionTypes() As PoissonModels.PoisSSDetType
    Private ItemCount As Integer
    ''' <summary>
    ''' The four moment fields start at zero on a new instance, so they can be accumulated into
    ''' without a separate reset, but reusing an instance keeps earlier totals.
    ''' </summary>
    Private FirstMoment As Double
    Private SecondMoment As Double
    Private ThirdMoment As Double
    Private FourthMoment As Double
    'Poisson Variables for Sample Size Sums
    Private SumTypes() As PoissonModels.PoisSSSumType
    Private LeftMargin As Double
    Private Length As Double
    Private RetryCount As Integer
    Private TopMargin As Double
    Private BottomMargin As Double
    Private Offset As Double
    Private FileName As String
    Private LabelList() As String
    'Variables for Ruler
    Private _rulers() As ReportTypes.RulerType
    Private Precision As Integer
    Private MinimumValue As Double
    Private _standardError As Double
    Private _sectionCount As Integer
    Private Sections() As ReportTypes.SectionListType
    'Scatter Plot Variables
    Private ScatterPlots() As ScatterPlots.ScatterPlotType
    Private OutputPath As String
    Private PrimaryPlotBuilder As ReportTypes.ScatPlotMakeType
    Private SecondaryPlotBuilder As ReportTypes.ScatPlotMakeType
    Private Intercept As Double
    Private StepSize As Integer
    Private TrialCount As Integer
    Private Coefficients() As Double
    Private IndexMap() As Integer
    Private StartIndex As Integer
    Private EndIndex As Integer
    Private LabelStyle As ReportTypes.AxisSettingsType
    Private _termIndex As Integer
    Private Caption As String
    Private InteractionFactors() As Factors.FactorType
    Private PredictedValues() As Double
    Private ResidualValues() As Double
    Private VariableCount As Integer
    Private ValueList() As DataTypes.ValueType
    Private Scale2 As Double
    Private Label As String
    Private CriticalValue As Double
    Private SampleIndex As Integer
    Private RowNames() As String
    Private ColumnLabels() As String
    Private Cache() As Object
    Private OrderIndices() As Integer
    Private Description As String
    Private Revision As Integer
    Private Extras() As Object
    Private Scale As Double
    Private ExtraFactors() As Factors.FactorType
    Private Residuals() As Double
    Private LowerBound As Double
    Private UpperBound As Double
    Private Attributes() As Object
    Private Footer As String
    Private ResponseFactors() As Factors.FactorType

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' The ruler array and the fixed count 14 go to the shared ReportPrinter routine; this
        ' method assigns nothing itself, so what ends up in _rulers depends entirely on what that
        ' routine does with the array it receives.
        ReportPrinter.SetStandardRulers(_rulers, 14)
    End Sub

End Class
End Namespace
