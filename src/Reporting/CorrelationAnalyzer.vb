' PopulateReport builds one report section per column pair from the option records passed in
' VarList. It copies those options into fields that the other methods of this partial class share,
' and it parses two column index lists. For each pair it calls ComputeCorrelation, RunAnalysis and
' WriteResults in that order, with a page break between pairs. Runtime errors go to Problem, which
' shows a fatal error and resumes at doneOut. An empty X or Y column list goes to cErr, which
' shows a message box instead of producing a report.
Namespace Reporting
    Friend NotInheritable Partial Class CorrelationAnalyzer
        Private Threshold As Double
        Private TitleText As String
        Private SourceName As String
        Private Offset As Double
        Private Label As String
        Private SampleCount As Integer
        Private ColumnIndex As Integer
        Private MinValue As Double
        Private MaxValue As Double
        Private Precision As Integer
        Private Caption As String
        Private Tag As Object
        Private Deviations() As Double
        Private RowCount As Integer
        Private HeaderText As String
        Private FooterText As String
        Private XAxisTitle As String
        Private YAxisTitle As String
        Private ChartTitle As String
        Private PooledStats As Boundaries.MeanType
        Private DataFilePath As String
        Private OutputPath As String
        Private ReportText As String
        Private _panelForm As FENBEFEN.PanelFrm
        Private Alpha As Double
        Private RowIndexes() As Integer
        Private VariableNames() As String
        Private HeStatistic As ReportTypes.HeType
        Private Formula As String
        Private Lower As Double
        Private Upper As Double
        Private PrimaryPlotInput As ReportTypes.ScatPlotInType
        Private SecondaryPlotInput As ReportTypes.ScatPlotInType
        Private CurrentPairIndex As Integer
        Private Sum As Double
        Private ColumnOneName As String
        Private ColumnTwoName As String
        Private GroupName As String
        Private GroupOne As Boundaries.MeanType
        Private GroupTwo As Boundaries.MeanType
        Private PairCount As Integer
        Private ValuesOne() As Double
        Private ValuesTwo() As Double
        Private Differences() As Double
        Private NormalityOne As Grid.NormTestType
        Private NormalityTwo As Grid.NormTestType
        Private NormalityDiff As Grid.NormTestType
        Private Rank As Integer
        Private LastRow As Integer
        Private FirstRow As Integer
        Private RowLimit As Integer

        Private ReportSections() As ReportTypes.CellRecord
        Private RawValues() As Object
        Private OutputFile As String
        Private CurrentRow As Integer
        Private SectionNames() As String
        Private StartRow As Integer
        Private EndRow As Integer
        Private ColumnHeaders() As String
        Private Mode As Integer
        Private TwoSampleTest As SectionVariable.T2Type
        Private Ruler As ReportTypes.RulerType
        Private Rulers() As ReportTypes.RulerType
        Private TickCount As Integer
        Private Sections() As ReportTypes.SectionListType
        Private Padding As Integer
        Private Width As Integer
        Private Height As Integer
        Private Margin As Integer
        Private Columns As Integer
        Private Rows As Integer
        Private Depth As Integer
        Private SeriesCount As Integer
        Private Gap As Integer
        Private [Step] As Integer
        Private BinCount As Integer
        Private Frequency As Integer
        Private Repeats As Integer
        Private Seed As Integer
        Private Trials As Integer
        Private Decimals As Integer
        Private ScatterPlots() As Reporting.ScatterPlots.ScatterPlotType
        Private PlotTitle As String
        Private PlotBuilder As ReportTypes.ScatPlotMakeType
        Private XValues() As Double
        Private YValues() As Double
        Private Residuals() As Double
        Private SumProducts As Double
        Private Records() As BootSettings.ChartSeries
        Private ChartOptions As ReportTypes.AxisSettingsType
        Private InputFileName As String
        Private DisplayName As String
        Private ResultsStore As Boundaries.MeanOptionsType
        Private Variance As Double
        Private ItemIndex As Integer

        Private Value1 As Object
        Private Value2 As Object
        Private Value3 As Object
        Private Value4 As Object
        Private Value5 As Object
        Private Value6 As Object
        Private Value7 As Object

        Private Value8 As Object
        Private Value9 As Object
        Private XVariable As DataTypes.ValueType
        Private YVariable As DataTypes.ValueType
        Private DiffVariable As DataTypes.ValueType

        Private RunningCount As Integer
        Private XColumns() As Integer
        Private YColumns() As Integer
        Private CellX1 As Object
        Private CellX2 As Object
        Private CellX3 As Object
        Private CellX4 As Object
        Private CellY1 As Object
        Private CellY2 As Object
        Private CellY3 As Object
        Private CellY4 As Object
        Private XStatisticsText As String
        Private YStatisticsText As String
        Private CachedValue1 As Object
        Private CachedValue2 As Object
        Private CachedValue3 As Object
        Private CachedValue4 As Object
        Private CachedValue5 As Object
        Private CachedValue6 As Object
        Private Counter1 As Integer
        Private Counter2 As Integer
        Private Counter3 As Integer
        Private Counter4 As Integer
        Private Counter5 As Integer
        Private Counter6 As Integer
        Private Counter7 As Integer
        Private Counter8 As Integer
        Private Counter9 As Integer
        Private Counter10 As Integer
        Private Counter11 As Integer
        Private Counter12 As Integer
        Private Counter13 As Integer
        Private XLabels() As String
        Private YLabels() As String
        Private WilcoxonTest As PowerModel.WilcoxonType
        Private Difference As Double
        Private XSorted() As Double
        Private XRawValues() As Object
        Private YSorted() As Double
        Private YRawValues() As Object
        Private XCurrent As Object
        Private YDifference As Double
        Private YCurrent As Object
        Private XNormSum As Double
        Private YNormSum As Double

        Friend Sub PopulateReport(ByRef Lines As Integer, ByRef VarList() As ReportTypes.CellRecord, ByRef pn As FENBEFEN.PanelFrm)
            Dim cCodeName As Integer = 21
            ' Storing the record array and the panel in fields lets the per-pair methods reach the
            ' options and the notes box without parameters; ReportSections refers to the same
            ' array object as VarList.
            ReportSections = VarList
            _panelForm = pn
            ReportPrinter.InitializeRuler(HeStatistic.TitleRuler)
            ' Index 1 gives two-element arrays, and XLabels and YLabels get five elements each.
            ReDim SectionNames(1)
            ReDim VariableNames(1)
            ReDim Sections(1)
            ReDim Records(0)
            ReDim XLabels(4)
            ReDim YLabels(4)
            ' Errors raised from this line on go to Problem; the ReDims above run before the
            ' handler is active.
            On Error GoTo Problem
            ' The wait cursor is set back to Default on every exit: at doneOut, at Problem and at
            ' cErr.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            RandomSource.Seed(0.0!)
            InitializeRulers()
            ValueTools.LoadLabels(Lines, ColumnHeaders) 'Read in Options Grid
            ' RowCount is only assigned further down, so these four formats see the value it held
            ' before this method set it.
            Me.FooterText = ValueFormatter.GetFormat(ReportSections(169).VarValue(0), RowCount)
            Me.XAxisTitle = ValueFormatter.GetFormat(ReportSections(171).VarValue(0), RowCount)
            Me.ChartTitle = ValueFormatter.GetFormat(ReportSections(172).VarValue(0), RowCount)
            Me.YAxisTitle = ValueFormatter.GetFormat(ReportSections(170).VarValue(0), RowCount)
            ' Records(0) exists because of the ReDim Records(0) above, which creates exactly one
            ' element.
            HypothesisTests.ApplyInputsPercent(1, Records(0), ReportSections)
            ' Taking the absolute value before CInt makes the sample count non-negative, so -250.4
            ' becomes 250; CInt rounds half to even, so 250.5 also gives 250.
            TwoSampleTest.MCSamples = CInt(Math.Abs(MathHelper.ReadDouble(ReportSections(134).VarValue(0))))
            ReDim XColumns(0)
            ReDim YColumns(0)
            ' After these two calls, the loop below tests FirstRow and RowLimit as the X and Y
            ' counts, and SheetColumnCount bounds the parsed indexes.
            SpecParser.ParseIndexList(0, ReportSections(85).VarValue(0), ReportSettings.SheetColumnCount, FirstRow, XColumns, False, "")
            SpecParser.ParseIndexList(0, ReportSections(86).VarValue(0), ReportSettings.SheetColumnCount, RowLimit, YColumns, False, "")
            ' These options are assigned by implicit conversion to the field types, so a value
            ' that cannot convert raises an error that is handled at Problem.
            RunningCount = ReportSections(91).VarValue(0)
            MaxValue = MathHelper.ReadDouble(ReportSections(151).VarValue(0))
            Offset = MathHelper.ReadDouble(ReportSections(165).VarValue(0))
            Rows = ReportSections(94).VarValue(0)
            Gap = ReportSections(95).VarValue(0)
            Width = ReportSections(97).VarValue(0)
            Depth = ReportSections(93).VarValue(0)
            BinCount = ReportSections(96).VarValue(0)
            [Step] = ReportSections(133).VarValue(0)
            Columns = ReportSections(153).VarValue(0)
            Margin = ReportSections(154).VarValue(0)
            Precision = ReportSections(155).VarValue(0)
            SampleCount = ReportSections(158).VarValue(0)
            Frequency = ReportSections(160).VarValue(0)
            SeriesCount = ReportSections(161).VarValue(0)
            Repeats = ReportSections(166).VarValue(0)
            Seed = ReportSections(30).VarValue(0)
            Trials = ReportSections(31).VarValue(0)
            Decimals = ReportSections(32).VarValue(0)

            Padding = ReportSections(164).VarValue(0)
            Height = ReportSections(120).VarValue(0)
            LastRow = CellWriter.GetCount()
            StartRow = 1    'Global start
            EndRow = LastRow  'Global finish
            Upper = MathHelper.ReadDouble(ReportSections(87).VarValue(0))
            Lower = MathHelper.ReadDouble(ReportSections(88).VarValue(0))
            ' The lower bound must lie strictly between 0 and 1; 0, 1 or 1.2 all become 0.5.
            If Lower <= 0 Or Lower >= 1 Then Lower = 0.5

            RowCount = 2
            If RowCount = 1 Then
                RowCount = 0
            Else
                RowCount = 2
            End If
            Threshold = MathHelper.ReadDouble(ReportSections(89).VarValue(0))
            ' MaxValue is read as a percentage and turned into its complement, so 95 gives 0.05.
            MinValue = 1.0 - MaxValue / 100
            Caption = Format(MaxValue, StringTable.GetString(118566))
            ' The note is appended before the document is reset, so it appears even when a
            ' validation failure ends the run at cErr.
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, ReportSettings.MessageTexts(65))
            ReportPrinter.ResetDocument(HeStatistic)
            ProgressReporter.DoEvents()
            ' TickCount starts at zero for this run, and its value after the loop is passed to
            ' ReserveSectionSlots.
            TickCount = 0
            ' Both column lists must be non-empty: an empty X list skips to the message at 256 and
            ' an empty Y list to the one at 252.
            If FirstRow > 0 Then
                If RowLimit > 0 Then
                    ' The loop runs for the larger of the two counts, so 3 X columns and 5 Y
                    ' columns give PairCount 5.
                    If FirstRow < RowLimit Then
                        PairCount = RowLimit
                    Else
                        PairCount = FirstRow
                    End If
                    ' ItemIndex is a field, not a local variable, so the three per-pair methods
                    ' can see which pair is current.
                    For ItemIndex = 1 To PairCount
                        ' Tag is reset to the missing-value marker before each pair, so a result
                        ' from the previous pair cannot carry over.
                        Tag = ReportSettings.MissingValue
                        ' The order matters: computation fills the shared fields, the analysis
                        ' reads them, and WriteResults prints them.
                        ComputeCorrelation()
                        ProgressReporter.DoEvents()
                        RunAnalysis()
                        ProgressReporter.DoEvents()
                        WriteResults()
                        ' Page breaks go only between pairs, so with PairCount 3 they follow pairs
                        ' 1 and 2 and not the last.
                        If ItemIndex < PairCount Then
                            ' Setting the flag to -1 asks InsertPageBreakIfNeeded for a break, and
                            ' CurrentPage is then reset to 0 for the next pair's pages.
                            ReportSettings.PageLayout.PageBreakFlag = -1
                            ReportPrinter.InsertPageBreakIfNeeded(HeStatistic)
                            ReportSettings.PageLayout.CurrentPage = 0
                        End If
                        ProgressReporter.DoEvents()
                    Next ItemIndex
                Else
                    ' This message is shown when no Y columns were parsed, and the message at 256
                    ' when no X columns were parsed.
                    ReportText = StringTable.GetString(1121359)
                    GoTo cErr
                End If
            Else
                ReportText = StringTable.GetString(1121428)
                GoTo cErr
            End If

            ' Section slots and the settings report are written once, after every pair has been
            ' printed.
            ReportPrinter.ReserveSectionSlots(0, TickCount, Sections, ColumnHeaders)
            _panelForm.WriteProcSettingsReport(1, HeStatistic)
' doneOut is reached both by falling through and by Resume from Problem, so the page display is
' refreshed after an error as well.
doneOut:    ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub
Problem:    System.Windows.Forms.Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ' Resume clears the error state before continuing at doneOut, so the handler does not
            ' stay in error mode.
            Resume doneOut
' cErr is reached only by GoTo and does not pass through doneOut, so neither the page display
' refresh nor the settings report happens on this path.
cErr:       System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox(ReportText)
        End Sub

    End Class
End Namespace
