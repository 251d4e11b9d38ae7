' Holds private, per-instance state for an assembly-internal, non-inheritable class: counts,
' bounds, scale factors, text, and arrays of model, factor, plot and table records.
Namespace Reporting
Friend NotInheritable Partial Class AnalysisState

    ''' <summary>
    ''' Double fields start at 0.0, so dividing by one that was never set gives Infinity or NaN
    ''' instead of an exception.
    ''' </summary>
    Private ScaleX As Double
    Private ScaleY As Double
    Private ScaleZ As Double
    ''' <summary>
    ''' Integer fields start at 0, so integer division (\ or Mod) by one that was never set throws
    ''' DivideByZeroException.
    ''' </summary>
    Private RowCount As Integer
    Private ColumnCount As Integer
    Private _model As Cox.RegressionProject
    Private SampleSize As Integer
    Private ParameterCount As Integer
    Private LowerBound As Double
    Private UpperBound As Double
    Private DegreesOfFreedom As Integer
    ''' <summary>
    ''' Arrays declared without bounds are Nothing until one is assigned, so code must allocate them
    ''' (for example with ReDim) before indexing or reading Length.
    ''' </summary>
    Private Weights() As Double
    Private Residuals() As Double
    Private Tolerance As Double
    ''' <summary>
    ''' String fields start as Nothing rather than an empty string; &amp; concatenation treats
    ''' Nothing as empty, but calling a member on it throws NullReferenceException.
    ''' </summary>
    Private Title As String
    ''' <summary>
    ''' Factors, CovariateFactors, FactorLevels and ReferenceFactors share an element type but are
    ''' separate arrays; assigning one to another copies the array reference, so both names then
    ''' share the same elements.
    ''' </summary>
    Private Factors() As Reporting.Factors.FactorType
    Private IterationLimit As Integer
    Private OutputWidth As Integer
    Private _labels() As String
    Private PlotWidth As Integer
    Private PlotHeight As Integer
    Private Mean As Double
    Private MinIndex As Integer
    Private MaxIndex As Integer
    Private _expValue As Double
    Private Slope As Double
    Private Intercept As Double
    Private ParentPanel As FENBEFEN.PanelFrm
    Private CovariateFactors() As Reporting.Factors.FactorType
    Private CategoryCount As Integer
    Private GroupIndexes() As Integer
    Private Threshold As Double
    Private CategoryModel As CategoryModels.MLCatType
    Private Heterogeneity As ReportTypes.HeType
    Private Dimension As Integer
    Private Precision As Integer
    Private Seed As Integer
    Private PrimaryPlotInput As ReportTypes.ScatPlotInType
    Private SecondaryPlotInput As ReportTypes.ScatPlotInType
    Private RunCount As Integer
    Private RowOffset As Integer
    Private ColumnOffset As Integer
    Private StartIndex As Integer
    Private EndIndex As Integer
    Private StepCount As Integer
    Private LagCount As Integer
    Private Repetitions As Integer
    Private LowerLimit As Double
    Private UpperLimit As Double
    Private Iterations As Integer
    Private Variance As Double
    Private MinSample As Integer
    Private _targetVarNo As Integer
    Private GroupCount As Integer
    Private _suffix As String
    Private Columns As Integer
    Private Rows As Integer
    Private Decimals As Integer
    Private Footer As String
    Private Precedence As Integer
    Private _coxModel As Cox.CoxModelType
    Private SecondaryCoxModel As Cox.CoxModelType
    Private TertiaryCoxModel As Cox.CoxModelType
    Private Offset As Integer
    Private Order As Integer
    Private Choice As Integer
    Private Flag As Integer
    Private Selection As Integer
    ''' <summary>
    ''' The initializer sets the same value as the Integer default and runs each time an instance is
    ''' constructed.
    ''' </summary>
    Private _referenceCount As Integer = 0
    Private Mode As Integer
    Private Status As Integer
    Private Code As Integer
    Private HeEntries() As ReportTypes.CellRecord
    Private CoxRegData() As Cox.CoxRegDataType
    ''' <summary>
    ''' Object arrays accept any value, and value types stored in them are boxed, so reading them
    ''' back needs a cast to the stored type.
    ''' </summary>
    Private SecondarySavedObjects() As Object
    Private TertiarySavedObjects() As Object
    Private Depth As Integer
    Private PoissonDetails() As PoissonModels.PoisSSDetType
    Private PassCount As Integer
    Private Deviance As Double
    Private PoissonSummaries() As PoissonModels.PoisSSSumType
    Private Fraction As Double
    Private Coefficients() As Double
    Private Index As Integer
    Private RowLabels() As String
    Private ColumnLabels() As String
    Private Separator As String
    Private Notes() As String
    Private SelectedIndex As Integer
    Private _rulers() As ReportTypes.RulerType
    Private Scale As Double
    Private Bins As Integer
    Private _standardError As Double
    Private Rotation As Integer
    Private _sectionLists() As ReportTypes.SectionListType
    Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
    Private ModelLabel As String
    Private Left As Integer
    Private Top As Integer
    Private Right As Integer
    Private Bottom As Integer
    Private Margin As Double
    Private Display As ReportTypes.AxisSettingsType
    Private Heading As String
    Private Level As Integer
    Private FactorLevels() As Reporting.Factors.FactorType
    Private Width As Integer
    Private ValueDefinitions() As DataTypes.ValueType
    Private DisplayName As String
    Private Epsilon As Double
    Private Headers() As String
    Private Footnotes() As String
    Private Cells() As Object
    Private Widths() As Integer
    Private Format As String
    Private Extras() As Object
    Private ReferenceFactors() As Reporting.Factors.FactorType
    Private Buffer() As Object
    Private Prefix As String
    Private Multiplier As Double


End Class
End Namespace
