' Keeps the working state of a scatter plot report as private fields of one class. The fields
' cover plot bounds and scale factors, page padding and pixel size, label and title strings, and
' arrays for observation rows, samples, predictions, residuals and coefficients. Report layout
' records sit beside these, among them a ruler array, two section slots and scatter plot maker
' settings. InitializeRulers fills the ruler array, and CensorKind names the censoring codes a
' row's CensorStatus may hold.
Namespace Reporting
   Partial Friend NotInheritable Class ScatterPlotBuilder2

      Private XMin As Double
      Private XMax As Double
      Private YMin As Double
      Private YMax As Double
      Private XScale As Double
      Private YScale As Double
      Private XOffset As Double
      Private ErrorTerm As Double
      Private FailureProbability As Double
      Private ExpZ As Double
      Private Density As Double
      Private MarginBottom As Double
      Private TickLength As Double
      Private InvSqrt2Pi As Double
      Private MarkerSize As Double
      Private FontSize As Double
      Private ColIndex As Integer
      Private Alpha As Double
      Private Beta As Double
      Private Gamma As Double
      Private Delta As Double
      Private Epsilon As Double
      Private Zeta As Double
      Private ColumnCount As Integer
      Private LinearPredictor As Double
      Private TitleText As String
      Private RowIndex As Integer
      Private LabelText As String
      Private Scale As Double
      Private FooterText As String
      Private Offset As Double
      Private LayerCount As Integer
      Private Weight As Double
      Private Tolerance As Double
      Private Ratio As Double
      Private SeriesIndex As Integer
      Private AxisTitle As String
      Private XAxisLabel As String
      Private YAxisLabel As String
      ''' <summary>
      ''' Short is a 16-bit value, so Precision can only hold values from -32768 to 32767, and
      ''' larger assignments overflow.
      ''' </summary>
      Private Precision As Short
      Private Iterations As Integer
      Private SampleSize As Integer
      Private Bias As Double
      Private Variance As Double
      Private Slope As Double
      Private OutputPath As String
      Private WidthPixels As Integer
      Private HeightPixels As Integer
      Private ColorIndex As Integer
      Private _pointIndex As Integer
      Private FontIndex As Integer
      Private Intercept As Double
      Private StartRow As Integer
      Private EndRow As Integer
      Private StartColumn As Integer
      Private EndColumn As Integer
      Private Dimension As Integer
      Private Order As Integer
      Private Degrees As Integer
      Private Lags As Integer
      Private BinCount As Integer
      Private SplitCount As Integer
      Private GroupCount As Integer
      Private CaseCount As Integer
      Private ReplicateCount As Integer
      Private SeedValue As Integer
      Private ReportHeader As String
      Private MaxIterations As Integer
      Private ColumnWidth As Integer
      Private NoteText As String
      Private LeftPad As Integer
      Private RightPad As Integer
      Private TopPad As Integer
      Private BottomPad As Integer
      Private ExportFlag As Integer
      Private ComputeMode As Integer
      Private AxisMode As Integer
      Private Orientation As Integer
      Private Quality As Integer
      Private Resolution As Integer
      Private Density2 As Integer
      Private Coefficient As Double
      Private FilePath As String
      Private DataName As String
      Private PercentFormat As String
      Private FirstIndex As Integer
      Private LastIndex As Integer
      Private Mode As Integer
      Private CensorSettings As PoissonModels.CensorRegType
      Private ScatterInput As ReportTypes.ScatPlotInType
      ''' <summary>
      ''' Arrays declared with empty parentheses start as Nothing, so they need a ReDim or an
      ''' assignment before any element is read; otherwise indexing throws a NullReferenceException.
      ''' </summary>
      Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
      Private _reportTable As ReportTypes.HeType
      ''' <summary>
      ''' An upper bound of 1 gives two elements, at indices 0 and 1.
      ''' </summary>
      Private Sections(1) As ReportTypes.SectionListType
      Private Values() As DataTypes.ValueType
      Private Entries() As PoissonModels.ObservationRow
      Private Samples() As Double
      ''' <summary>
      ''' Only the rank is fixed here, with two dimensions for Matrix and three for Cube. The
      ''' extents come from whatever ReDim allocates them, and a ReDim cannot change the rank.
      ''' </summary>
      Private Matrix(,) As Double
      Private MatrixPrint As MatrixPrinter.MatPrintType
      Private Predictions() As Double
      Private Residuals() As Double
      Private Coefficients() As Double
      Private ScatterMaker As ReportTypes.ScatPlotMakeType
      Private SecondaryScatterMaker As ReportTypes.ScatPlotMakeType
      ''' <summary>
      ''' An upper bound of 10 gives eleven slots, indexed 0 through 10.
      ''' </summary>
      Private Rulers(10) As ReportTypes.RulerType
      Private Labels() As Object
      Private Cells() As Object
      Private Labels2() As String
      Private LinePlotArray() As ChartTypes.LinePlotPart
      Private LinePlotParams As ChartTypes.LinePlotParmsType
      Private Headers() As String
      Private Rows() As Object
      Private _rowValues() As Object
      Private Factors() As Reporting.Factors.FactorType
      Private InteractionFactors() As Reporting.Factors.FactorType
      Private Categories() As String
      Private GroupNames() As String
      Private _variableNames() As String
      Private Indices() As Integer
      Private Cube(,,) As Double
      Private Plots() As ReportTypes.CellRecord
      Private _panel As FENBEFEN.PanelFrm
      Private Weights() As Double
      Private Units() As String
      Private Means() As Double
      Private Ranks() As Integer
      Private Quantiles() As Double
      Private Gradient() As Double
      Private Titles() As String
      Private Counter As Integer
      Private PendingCount As Integer
      Private Version As Integer
      Private Flags As Integer

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' The count 10 matches the upper bound of Rulers, whose eleven slots run from 0 to 10. The
        ' array goes to the call as a reference, so any elements the call writes are kept in the
        ' field afterward.
        ReportPrinter.SetStandardRulers(Rulers, 10)
    End Sub

    ''' <summary>Censoring of a row as its CensorStatus holds it (1 is a failure).</summary>
    Private Enum CensorKind
        ''' <summary>
        ''' The values skip 1, the failure code. Converting a status of 1 to CensorKind gives a
        ''' value with no member name, and Enum.IsDefined returns False for it.
        ''' </summary>
        RightCensored = 0
        LeftCensored = 2
        IntervalCensored = 3
    End Enum

   End Class
End Namespace
