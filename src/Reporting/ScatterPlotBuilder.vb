' Holds the working state for building a report as private fields, and prepares the table rulers.
' Every field starts at its type's default: numeric fields at zero, and strings and arrays
' declared with empty parentheses at Nothing until something assigns them. Arrays declared with a
' bound are allocated when the object is created, with that bound as their highest index.
' InitializeRulers hands the fixed-size ruler array to ReportPrinter, which can fill its elements
' in place because an array is passed as a reference.
Namespace Reporting
Friend NotInheritable Partial Class ScatterPlotBuilder

#Region " Variables "

   Private SampleMeanA As Double

   Private SampleMeanB As Double
   Private PooledVariance As Double
   Private StandardError As Double
   Private ReportTitle As String
   Private ConfidenceLevel As Double
   ''' <summary>
   ''' Declared without a size, so it is Nothing until assigned; indexing it before then throws a
   ''' NullReferenceException, and the same holds for every other array here declared with empty
   ''' parentheses.
   ''' </summary>
   Private ColumnNames() As String

   Private CurrentSample As FitModels.Metrics

   Private Offset2 As Integer
   Private Threshold As Double
   Private RawValues() As Double
   Private OutputPath As String
   Private LowerBound As Double
   Private _currentValue As Double
   Private _defaultLabel As String
   Private YAxisLabel As String
   Private Tolerance As Double
   ''' <summary>
   ''' The 1 is the upper bound, not the count, so this holds two elements at indices 0 and 1,
   ''' created along with the object.
   ''' </summary>
   Private Factors(1) As Reporting.Factors.FactorType
   Private FileName As String
   Private FirstLabel As String
   Private VariableName As String
   Private GroupName As String
   Private Notes As String
   Private ActivePanel As FENBEFEN.PanelFrm
   Private _leftEdge As Double
   Private _rightEdge As Double
   Private StatusMessage As String
   Private RankOrder() As Integer
   Private LabelNames() As String
   Private SampleSizeA As Integer
   Private SampleSizeB As Integer
   Private TieCount As Integer
   Private IterationCount As Integer
   Private DecimalPlaces As Integer
   Private HeData As ReportTypes.HeType
   Private SelectedIndex As Integer
   Private ScatterInputs() As ReportTypes.ScatPlotInType
   Private PlotWidth As Integer
   Private PlotHeight As Integer
   Private _pointIndex As Integer
   Private Median As Double
   Private Mean As Double
   Private Variance As Double
   Private DegreesOfFreedom As Integer
   Private ZScore As Double
   Private ColumnIndex As Integer
   Private RowIndex As Integer
   Private PageIndex As Integer
   Private PValue As Double
   Private CriticalValue As Double
   Private MannWhitneyPrimary As Boundaries.MannWhitneytype
   Private MannWhitneySecondary As Boundaries.MannWhitneytype
   Private MannWhitneyCombined As Boundaries.MannWhitneytype
   Private ShapiroResult As Grid.NormTestType
   Private KolmogorovResult As Grid.NormTestType
   Private FrequencyCount As Integer
   Private BinCount As Integer
   Private BinCounts() As Integer
   Private MinCount As Integer
   Private MaxCount As Integer
   Private SeedValue As Integer
   Private _sectionCount As Integer
   Private _rowCount As Integer
   Private Precision As Integer
   Private Iterations As Integer
   Private ExportFormat As Integer
   Private GridCells() As ReportTypes.CellRecord
   Private HeaderRows As Integer
   Private PreviousSample As FitModels.Metrics
   Private ForecastValues() As Double
   Private ResidualValues() As Double
   Private SourceName As String
   Private DisplayName As String
   Private ScaleFactor As Double
   Private Offset As Double
   Private Slope As Double
   Private Intercept As Double
   Private RSquared As Double
   Private StandardDeviation As Double
   Private MinValue As Double
   Private SeriesCount As Integer
   ''' <summary>
   ''' Four elements, indices 0 through 3, allocated with the object; each slot holds the default
   ''' for its type until set.
   ''' </summary>
   Private Samples(3) As FitModels.Metrics
   Private _centerX As Double
   Private ExportPath As String
   Private ColumnCount As Integer
   Private HeaderNames() As String
   Private RowNames() As String
   ''' <summary>
   ''' Seventeen slots, indices 0 through 16. InitializeRulers passes 16, this array's upper bound,
   ''' alongside it, so keep the two in step when either changes.
   ''' </summary>
   Private _rulers(16) As ReportTypes.RulerType
   Private AxisMin As Double
   Private AxisTicks As Integer
   Private AxisMax As Double
   Private ScaleStep As Double
   Private SectionCount As Integer
   ''' <summary>
   ''' Upper bound 1 gives two elements, indices 0 and 1.
   ''' </summary>
   Private _sectionLists(1) As ReportTypes.SectionListType
   ''' <summary>
   ''' Unsized, so it has no elements until an array is assigned or ReDim sizes it.
   ''' </summary>
   Private _columns() As FitModels.Column2
   Private ColumnWidth As Integer
   Private RowHeight As Integer
   Private LeftMargin As Integer
   Private TopMargin As Integer
   Private RightMargin As Integer
   Private BottomMargin As Integer
   Private FontSize As Integer
   Private LineWidth As Integer
   Private MarkerSize As Integer
   Private TickLength As Integer
   Private GridSpacing As Integer
   Private LegendColumns As Integer
   Private LegendRows As Integer
   Private TitleOffset As Integer
   Private SubtitleOffset As Integer
   Private FooterOffset As Integer
   Private PageCount As Integer
   Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
   Private ChartTitle As String
   ''' <summary>
   ''' Upper bound 4 gives five elements, indices 0 through 4.
   ''' </summary>
   Private ScatterSpecs(4) As ReportTypes.ScatPlotMakeType
   Private Quantile1 As Double
   Private Quantile3 As Double
   Private Quantile2 As Double
   Private InterquartileRange As Double
   Private Categories() As String
   Private Gamma As Double
   Private Delta As Integer
   Private Epsilon As Double
   Private Zeta As Double
   Private Eta As Double
   Private FirstSample As FitModels.Metrics
   Private SecondSample As FitModels.Metrics
   Private Theta As Double
   Private Lambda As Double
   Private Kappa As Double
   Private Sigma As Double
   Private Rho As Integer
   Private _variableLabels As Integer
   Private ValueEntries() As DataTypes.ValueType
   Private Omega As Double
   Private Phi As Double
   ''' <summary>
   ''' Four strings at indices 0 through 3, each Nothing until set, so callers that concatenate or
   ''' measure them need to allow for that.
   ''' </summary>
   Private _sectionTitles(3) As String
   Private Chi As Integer
   Private Psi As Double
   Private Buckets() As FitModels.Bucket
   Private CachedObject As Object
   Private CachedObjects() As Object
   Private Label As String
   Private Payloads() As Object
   ''' <summary>
   ''' Two-dimensional, with neither dimension sized; it stays Nothing until ReDim or an assignment
   ''' supplies both dimensions.
   ''' </summary>
   Private Matrix(,) As Double
   Private Arguments() As Object
   Private Alpha As Double
   Private Beta As Double
   Private _factors() As Reporting.Factors.FactorType
   Private Xi As Double
   Private Nu As Double
   Private Mu As Double
   Private Alternative As FENBEFEN.Enums._AlternativeHypo
   Private Rate As Double
   Private Scale As Double
   Private Shift As Double
   Private Bias As Double
   Private Level As Integer
   Private Ratio As Double
   Private Mode As Integer

#End Region

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Passes the array itself, not a copy, so whatever the printer writes into its elements
        ' remains in _rulers after the call. The 16 matches the array's upper bound rather than
        ' its element count of 17.
        ReportPrinter.SetStandardRulers(_rulers, 16)
    End Sub

End Class
End Namespace
