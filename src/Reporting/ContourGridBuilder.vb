' Builds a contour-plot report by running a fixed sequence of steps on one instance, with the
' private fields below acting as the shared state those steps read and write. CreateContourPlot
' stores the caller's cell records and panel form, resets the title ruler and scatter inputs, and
' prepares the axis and page index arrays. It then calls ImportSheet, RunAnalysis, RunContour,
' SolveSystem, WriteResults, UpdateNotes, optionally BuildContourGrid, then RunPatternSearch and
' PrintReport. A non-empty OffsetStart after any of the first three steps stops the run and is
' shown to the user. Runtime errors go to a handler that reports a fatal error and still refreshes
' the page display.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

   Private PlotWidth As Integer
   Private MinX As Double
   Private MaxX As Double
   Private MinY As Double
   Private PointCount As Integer
   Private Title As String
   Private RowCount As Integer
   Private ColumnCount As Integer
   Private SeriesCount As Integer
   Private XLabel As String
   Private YLabel As String
   Private ZLabel As String
   Private FooterText As String
   Private LineWidth As Integer
   Private XScale As Double
   Private YPrecision As Integer
   Private YScale As Double
   Private GridLines As Integer
   Private TickCount As Integer
   Private MarkerSize As Integer
   Private OffsetX As Double
   Private LegendIndex As Integer
   Private ColorIndex As Integer
   Private FontSize As Integer
   Private AlphaLevel As Integer
   Private Threshold As Double
   Private Opacity As Double
   Private Tolerance As Double
   Private FlagMode As Integer
   Private Rotation As Double
   Private ChannelIndex As Integer
   Private SampleStart As Integer
   Private SampleEnd As Integer
   Private Iterations As Integer
   Private ZoomFactor As Double
   Private PanX As Double
   Private PanY As Double
   Private ClipMin As Double
   Private ClipMax As Double
   Private BinWidth As Double
   Private BinOffset As Double
   Private Gamma As Double
   Private Seed As Integer
   Private Bias As Double
   Private PageIndex As Integer
   Private PageCount As Integer
   Private HeightRatio As Double
   Private WidthRatio As Double
   Private Stride As Integer
   Private Padding As Integer
   Private DataFormat As String
   Private DefaultValue As Double
   Private MaxIterations As Integer
   Private MinCount As Integer
   Private ToolMode As Integer
   Private DisplayMode As Integer
   Private ReadyFlag As Integer
   Private ErrorCount As Integer
   Private SmoothFactor As Double
   Private FrameIndex As Integer
   Private FrameCount As Integer
   Private DecayRate As Double
   Private ScaleX As Double
   Private ScaleY As Double
   Private Visible As Integer
   Private Locked As Integer
   Private Weight As Double
   Private Selected As Integer
   Private Priority As Integer
   Private Order As Integer
   Private Rank As Integer
   Private Caption As String
   Private LowerBound As Double
   Private UpperBound As Double
   Private MeanValue As Double
   Private VarianceValue As Double
   Private Median As Double
   Private Skew As Double
   Private Kurtosis As Double
   Private Minimum As Double
   Private Maximum As Double
   Private Total As Double
   Private Average As Double
   Private Deviation As Double
   Private Residual As Double
   Private [Error] As Double
   Private Slope As Double
   Private Intercept As Double
   Private Curvature As Double
   Private Gradient As Double
   Private Energy As Double
   Private Magnitude As Double
   Private Phase As Double
   Private Offset As Double
   Private NameFilter As String
   Private ExportPath As String
   Private ImportPath As String
   Private CutoffLow As Double
   Private BinCount As Integer
   Private CutoffHigh As Double
   Private Sensitivity As Double
   Private GroupLabel As String
   Private SeriesLabel As String
   Private ItemCount As Integer
   Private LevelCount As Integer
   Private HeaderText As String
   Private FormatString As String
   Private UnitLabel As String
   Private DescriptionText As String
   Private StartIndex As Integer
   Private EndIndex As Integer
   Private SourceName As String
   Private DepthCount As Integer
   Private LayerIndex As Integer
   Private ColumnIndex As Integer
   Private RowIndex As Integer
   Private Alpha As Double
   Private Beta As Double
   Private Delta As Double
   Private Epsilon As Double
   Private Zeta As Double
   Private Eta As Double
   Private Theta As Double
   Private Lambda As Double
   Private Mu As Double
   Private Nu As Double
   Private TickSpacing As Integer
   Private ScaleOffset As Double
   Private ScaleFactor As Double
   Private ShowGrid As Integer
   Private ShowLegend As Integer
   Private _colIndex As Integer
   Private ShowTitle As Integer
   Private Orientation As Integer
   Private Justification As Integer
   Private Anchor As Integer
   Private Layout As Integer
   Private Mode As Integer
   Private Scheme As Integer
   Private MarginLeft As Double
   Private MarginRight As Double
   Private Columns As Integer
   Private Rows As Integer
   Private Ratio As Double
   Private DotSize As Integer
   Private LineStyle As Integer
   Private FillStyle As Integer
   Private Legend As String
   Private Dpi As Integer
   Private PaperWidth As Integer
   Private PaperHeight As Integer
   Private Footer As String
   Private Copies As Integer
   Private Scale As Double
   Private IndexStart As Integer
   Private IndexEnd As Integer
   Private SplitCount As Integer
   Private MergeMode As Integer
   Private SortMode As Integer
   Private Precision As Double
   Private Tension As Double
   Private Values() As Double
   Private ValueCount As Integer
   Private Baseline As Double
   Private Flags As Integer
   Private Iteration As Integer
   Private Version As Integer
   Private Notes As String
   Private Revision As Integer
   Private Hue As Double
   Private Saturation As Double
   Private ColorName As String
   Private PatternName As String
   Private LineName As String
   Private IsDirty As Integer
   Private HasData As Integer
   Private IsValid As Integer
   Private IsEnabled As Integer
   Private IsHidden As Integer
   Private Width As Integer
   Private Height As Integer
   Private Depth As Integer
   Private Path As Integer
   ''' <summary>
   ''' Used as the early-stop message. CreateContourPlot tests its length after ImportSheet,
   ''' RunAnalysis and RunContour, and any non-empty text ends the run and is shown in a message
   ''' box.
   ''' </summary>
   Private OffsetStart As String
   Private OffsetEnd As Integer
   Private RunCount As Integer
   Private Retries As Integer
   Private Timeout As Integer
   Private Attempts As Integer
   Private Limit As Integer
   Private Capacity As Integer
   Private Quota As Integer
   Private Generation As Integer
   Private Density As Integer
   Private CellCount As Integer
   Private Stiffness As Double
   Private GroupCount As Integer
   Private BlockSize As Integer
   Private Mass As Integer
   Private Damping As Double
   Private Description As Integer
   Private Index As String
   Private Slot As Integer
   Private Channel As Integer
   Private Bank As Integer
   Private Port As Integer
   Private Lane As Integer
   Private Cursor As Integer
   Private Marker As Integer
   Private Pivot As Integer
   ''' <summary>
   ''' Passed with Mask, Sections and _messages to ReportPrinter.ReserveSectionSlots once printing
   ''' is done.
   ''' </summary>
   Private SecondaryOffset As Integer
   Private Mask As Integer
   ''' <summary>
   ''' Set to 0 just before UpdateNotes runs.
   ''' </summary>
   Private Shift As Integer
   ''' <summary>
   ''' Set to 1 between SolveSystem and WriteResults.
   ''' </summary>
   Private Reserved As Integer
   Private Payload() As Object
   Private PrimaryPlotArray As ScatterPlots.PlotArrayType
   Private SecondaryPlotArray As ScatterPlots.PlotArrayType
   Private HeSeriesData As ReportTypes.HeType
   Private ScatterInputData As ReportTypes.ScatPlotInType
   Private ScatterPlots() As ScatterPlots.ScatterPlotType
   Private SecondaryScatterInput As ReportTypes.ScatPlotInType
   ''' <summary>
   ''' Declared with upper bound 1, so it holds elements 0 and 1, and is handed to
   ''' ReserveSectionSlots.
   ''' </summary>
   Private Sections(1) As ReportTypes.SectionListType
   Private ValueEntries() As DataTypes.ValueType
   Private MatrixLayout As MatrixPrinter.MatPrintType
   Private ExtraData As Object
   Private ColumnNames() As String
   Private PrintOptionsData As ReportTypes.AxisSettingsType
   Private UserData As Object
   Private ContextObject As Object
   ''' <summary>
   ''' Fixed array with upper bound 13, giving 14 ruler slots.
   ''' </summary>
   Private Rulers(13) As ReportTypes.RulerType
   Private _messages() As String
   Private RawSamples() As Double
   Private WeightValues() As Double
   Private SmoothedValues() As Double
   Private IndexMap() As Integer
   Private BaselineValues() As Double
   Private SelectionFlags() As Integer
   Private GroupIndices() As Integer
   Private ResidualValues() As Double
   Private LevelIndices() As Integer
   Private ColorIndices() As Integer
   Private GridValues(,) As Double
   Private ShapeCodes() As Integer
   Private TargetValues() As Double
   Private ReferenceValues() As Double
   Private ScaledValues() As Double
   Private TickIndices() As Integer
   Private LabelIndices() As Integer
   Private ZoneIndices() As Integer
   Private BinIndices() As Integer
   Private PageIndices() As Integer
   Private MatrixValues(,) As Double
   Private WeightFactors() As Double
   Private SeriesNames() As String
   ''' <summary>
   ''' Starts as a single-element three-dimensional array (every bound 0).
   ''' </summary>
   Private VoxelCounts(0, 0, 0) As Integer
   Private UpperBounds2() As Double
   Private LowerBounds2() As Double
   Private CountsPerBin() As Integer
   Private DepthValues() As Double
   Private ExpectedValues() As Double
   Private ObservedValues() As Double
   Private NormalizedValues() As Double
   Private HeaderNames() As String
   Private FooterLines() As String
   Private VariableInfo As ImportModels.VarInfoType
   Private FlagValues() As Integer
   Private MinimaValues() As Double
   Private MaximaValues() As Double
   Private SmoothingValues() As Double
   Private ValueIndices() As Integer
   Private LabelTexts() As String
   Private CovarianceMatrix(,) As Double
   Private TransformMatrix(,) As Double
   Private OffsetValues() As Double
   Private InterpolatedValues() As Double
   Private ColumnLabels() As String
   Private RowLabels() As String
   Private ScatterMakerData As ReportTypes.ScatPlotMakeType
   Private AxisNames() As String
   ''' <summary>
   ''' Re-created with upper bound 2 on every call. A non-zero element 2 is what selects the 3D grid
   ''' branch in CreateContourPlot.
   ''' </summary>
   Private AxisIndices() As Integer
   Private SourceFileName As String
   Private TargetFileName As String
   ''' <summary>
   ''' Holds the caller's array reference, so the steps work on the same records the caller passed
   ''' in.
   ''' </summary>
   Private SeriesInfos() As ReportTypes.CellRecord
   Private PanelForm As FENBEFEN.PanelFrm
   Private HighlightIndices() As Integer
   Private TitleLines() As String
   Private SubtitleLines() As String
   Private ExtraPayload As Object
   Private ScoreValues() As Double
   Private ProbabilityValues() As Double
   Private ConfidenceValues() As Double
   Private StandardErrors() As Double
   Private BiasValues() As Double
   Private RankValues() As Integer
   Private CellPayloads() As Object
   Private LeftValues() As Double
   Private RightValues() As Double
   Private CenterValues() As Double
   ''' <summary>
   ''' Reset to RSRegression at the start of every CreateContourPlot call, so a value left over from
   ''' an earlier run never carries into the next.
   ''' </summary>
   Private ContourSubTypeValue As FENBEFEN.Enums._ContourSubType
   Private LabelSubstitutesData As ScatterPlots.LabelSubstitutesType
   ''' <summary>
   ''' Set to 88 (and PrintFlags to 89) only on the 3D branch, right before BuildContourGrid.
   ''' Otherwise it keeps whatever value it already had.
   ''' </summary>
   Private LabelFlags As Integer
   Private PrintFlags As Integer
   Private SortFlags As Integer
   Private ExportFlags As Integer

   '***************************************************************************
   'Contour plot
   Friend Sub CreateContourPlot(ByRef PNum As Integer, ByRef Contours() As ReportTypes.CellRecord, ByRef Form As FENBEFEN.PanelFrm)

      ' Keep these assignments first: every later step reads the records and the form through
      ' these fields, not through the parameters.
      SeriesInfos = Contours
      PanelForm = Form

      ' Clears the title ruler and both scatter inputs so nothing from a previous report leaks
      ' into this one.
      ReportPrinter.InitializeRuler(HeSeriesData.TitleRuler)
      FitArrayHelper.ClearScatPlotIn(ScatterInputData)
      FitArrayHelper.ClearScatPlotIn(SecondaryScatterInput)
      ' Resizes the shared ScatterPlots array, with the count argument 2, before any step fills
      ' it.
      FitArrayHelper.ResizeScatterPlots(2, ScatterPlots)

      ' ReDim without Preserve throws away the previous contents. After this, AxisIndices(2) is 0
      ' until a later step sets it, and only then is the 3D branch taken.
      ReDim AxisIndices(2)
      ReDim AxisNames(2)
      ' Indices 1 to 6 are filled and index 0 stays 0. The values 1, 7, 12, 16, 19 and 21 rise by
      ' steps of 6, 5, 4, 3 and 2.
      ReDim PageIndices(6)
      PageIndices(1) = 1
      PageIndices(2) = 7
      PageIndices(3) = 12
      PageIndices(4) = 16
      PageIndices(5) = 19
      PageIndices(6) = 21

      ContourSubTypeValue = FENBEFEN.Enums._ContourSubType.RSRegression

      ' The wait cursor is set before any work begins. Each exit label (normal, error and early
      ' stop) puts the default cursor back.
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

      ' This reset runs before the error handler is installed, so an error raised here does not go
      ' to L1.
      ReportSettings.RulerCounter = 0
      ' From here on, any runtime error jumps to L1 instead of propagating to the caller.
      On Error GoTo L1

      ' Each step can set OffsetStart. The check after it stops the sequence before the next step
      ' depends on incomplete state, with later steps skipped and nothing printed.
      ImportSheet(PNum)
      If Len(OffsetStart) > 0 Then GoTo L2
      RunAnalysis()
      If Len(OffsetStart) > 0 Then GoTo L2
      RunContour()
      If Len(OffsetStart) > 0 Then GoTo L2

      ' From here on, OffsetStart is no longer checked. Only a runtime error can cut the sequence
      ' short.
      SolveSystem()
      Reserved = 1
      WriteResults()
      Shift = 0
      UpdateNotes()

      ' Only taken when a previous step has set AxisIndices(2) to a non-zero value. Otherwise no
      ' grid is built and the run goes straight to the pattern search.
      If AxisIndices(2) <> 0 Then 'A 3d contour type
         LabelFlags = 88
         PrintFlags = 89
         BuildContourGrid()
      End If

      ' Runs on both 2D and 3D paths, after any grid has been built and before the report is
      ' printed.
      RunPatternSearch()
      PrintReport()

      ' Called only after PrintReport succeeds, using the shared Mask, SecondaryOffset, Sections
      ' and _messages state.
      ReportPrinter.ReserveSectionSlots(Mask, SecondaryOffset, Sections, _messages)

      ' Writes the settings report onto the caller's panel form from HeSeriesData, including the
      ' title ruler initialised at the start.
      PanelForm.WriteProcSettingsReport(1, HeSeriesData)

' Reached both by normal completion and by Resume from the error handler, so the page display is
' refreshed in both cases.
L0:
      ReportPrinter.RefreshPageDisplay(True)
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

      Exit Sub

' Shows the fatal-error message after restoring the cursor. Resume L0 clears the error and
' continues at the refresh instead of leaving the method.
L1:
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      StringSplitter.ShowFatalError()
      Resume L0

' Early-stop path. It shows OffsetStart in a message box and then reaches End Sub directly, so
' unlike the other two paths it skips RefreshPageDisplay.
L2:
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      MsgBox(OffsetStart)

   End Sub

End Class
End Namespace
