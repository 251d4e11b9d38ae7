Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the procedure chosen by ProcIdNum on this panel, then writes one status note. A run
    ''' happens when the licence is valid or its status is Unknown. Any other status shows a message
    ''' and opens registration instead. StopFlag and ProcedureRunState turn away a second call that
    ''' arrives while a run is in progress.
    ''' </summary>
    Public Sub RunProcedure()
        ' Set before the licence check, so a call that ends in the registration branch also leaves
        ' batch mode off.
        Reporting.ReportSettings.IsBatchMode = False

        ' Both are the default (empty) Color. NoColor is assigned to BackColor below to drop any
        ' highlight colour left from guide mode.
        Dim TColor As System.Drawing.Color = Nothing
        ' NoColor is only read, at the two menu BackColor assignments below. It is never passed to
        ' ClearHighlight, so nothing that call does with its colour arguments can change the value
        ' those two menus receive.
        Dim NoColor As System.Drawing.Color = Nothing

        ' Or evaluates both operands, so LicenseStatus is read even when IsLicensed is True. An
        ' Unknown status also takes this branch, so the licence Else branch never sees Unknown.
        If Reporting.ReportSettings.Licensing.IsLicensed Or Reporting.ReportSettings.Licensing.LicenseStatus = Reporting.Edition.StatusCode.Unknown Then
            ' StopFlag is True only while a call is inside the block below. A nested call goes to
            ' the Else branch instead.
            If (StopFlag = False) Then

                ' The guide session is reset to its first step with nothing pending, whatever mode
                ' it was in.
                _guideSession.StepCount = 0

                ' A Mode other than 1 skips ClearHighlight entirely, so Steps is never indexed and
                ' may then be empty. StepCount has already been zeroed before this test, so every
                ' mode ends up with the same counters after the resets that follow.
                If (_guideSession.Mode = 1) Then
                    ' This must run before CurrentStep and HighlightColor are reset below, because
                    ' it reads both to find the highlighted control and its colour. In the other
                    ' order it would get step 0 and an empty colour. Steps(CurrentStep) must exist
                    ' whenever Mode is 1. TColor is the default Color and is passed for both
                    ' colour outputs.
                    Reporting.GuideEngine.ClearHighlight(_guideSession.Steps(_guideSession.CurrentStep).ControlIndex, _guideSession.HighlightColor, TColor, _guideSession.BaseColor, TColor, ControlDefs, Me)
                End If

                ' PendingCount is not one of ClearHighlight's arguments, so its place after that
                ' call is not needed by it. It is zeroed here with the other session counters, so
                ' the session starts this run with a zero count.
                _guideSession.PendingCount = 0
                ' Nothing gives an empty Color. This runs after ClearHighlight has used the old
                ' value.
                _guideSession.HighlightColor = Nothing
                ' Mode itself is not changed. A session that was in mode 1 stays in mode 1, now
                ' pointing at index 0 of Steps with an empty highlight colour.
                _guideSession.CurrentStep = 0

                ' The guide and menu controls are restored to their normal look before the run
                ' starts.
                GetGreenButton().ForeColor = System.Drawing.Color.White
                ' Color.Empty means the item has no colour of its own, so WinForms draws it with
                ' its default background instead of any colour assigned earlier.
                GetAboutMenu().BackColor = NoColor
                ' The About and Run menus are the only menu items this method recolours. The green
                ' button above gets a fixed White foreground instead of an empty colour.
                GetRunMenu().BackColor = NoColor

                ' The caption is looked up in the string table by numeric id on every call and
                ' assigned without a condition. Whatever text the button showed before is
                ' replaced, even when it already had this caption.
                GetButtonOrangeA2().Text = Reporting.StringTable.GetString(328985)
                ' ApplyOpacity is called with the GuideMe icon, 1.0 and True each time, and its
                ' result replaces the button's image. The getter is called again here, once for
                ' each property that is set.
                GetButtonOrangeA2().Image = Reporting.DpiScaler.ApplyOpacity(Reporting.Icons.GuideMe, 1.0, True)

                ' Both hosts are marked as having a procedure running. Nothing in this method sets
                ' either flag back to True.
                Reporting.ReportSettings.EditorHost.ProcNotRunning = False
                ' Both host flags are written before StopFlag and before the first message pump.
                ' Any handler those pumps let run therefore already sees both hosts marked as
                ' having a procedure running.
                Reporting.ReportSettings.PrimaryOutputFrm.ProcNotRunning = False

                ' StopFlag must be True before ConfigureOutputForm and the DoEvents below. Both
                ' let queued clicks run, and one of them can call RunProcedure again. With the flag
                ' already set, that nested call skips the run and only sets ProcedureRunState to 2.
                StopFlag = True

                ' The editor host's output form is configured before any builder is created.
                Reporting.ReportPrinter.ConfigureOutputForm(Reporting.ReportSettings.EditorHost)

                ' Queued input is handled here on the UI thread, inside this call. A handler that
                ' calls RunProcedure re-enters this method, takes the StopFlag Else branch and
                ' returns before DoEvents itself returns. The outer run then continues from the
                ' next line.
                System.Windows.Forms.Application.DoEvents()
                ' This method never restores the previous cursor. The wait cursor set here, and
                ' again after the second pump, is left for other code to change.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' ProcedureRunState is 0 when idle and 1 during a run here. It is 2 after a nested
                ' call is turned away, which does not stop this run. A 1 on entry (a run still going
                ' on another panel) skips the whole dispatch, but the flag resets after this block
                ' still run.
                If (Reporting.ReportSettings.ProcedureRunState <> 1) Then
                    ' Trace: ProcedureRunState 0 on entry passes the test above and becomes 1
                    ' here. A click pumped by the DoEvents below that calls RunProcedure takes the
                    ' StopFlag Else branch and writes 2. The dispatch carries on regardless, and
                    ' teardown writes 0. An entry value of 2, left by such a turned-away call,
                    ' also passes the test, because only 1 skips the dispatch.
                    Reporting.ReportSettings.ProcedureRunState = 1

                    ' This second pump happens after ProcedureRunState is 1 and StopFlag is True,
                    ' so any call it lets through is also turned away.
                    System.Windows.Forms.Application.DoEvents()

                    ' This disables the form's controls for the run. SetEnabledState(Me, True,
                    ' True) further down undoes it.
                    SetEnabledState(Me, False, True)

                    ' The id, usage record and saved panel state are stored before the builder
                    ' runs, so they are kept even when the run produces no output.
                    Reporting.ReportSettings.LastProcId = ProcIdNum
                    ' Same builder and call as id 48; the two differ only in ProcIdNum.
                    Reporting.CommandDispatcher.RecordUsage(ProcIdNum)
                    ' LastProcId, RecordUsage and SaveProcedureState all run before BeginRun and
                    ' outside the Try, so they stay recorded even if the builder later throws. An
                    ' exception raised by one of these three calls is not handled by the Catch
                    ' below, which covers only the Select.
                    Reporting.DocumentMaintenance.SaveProcedureState(ProcIdNum)

                    ' Application.DoEvents can let the cursor return to the default shape, so the
                    ' wait cursor is set again after the pump and the control disabling above.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    ' BeginRun here pairs with EndRun after the note is written.
                    Reporting.ReportSettings.ProcedureLog.BeginRun()

                    ' These flags are cleared before dispatch because the note chosen after the
                    ' Select reads SuppressAllOutput and NoVarOverlaps. A value left over from an
                    ' earlier run would select the wrong branch and note.
                    Reporting.ReportSettings.ProcedureActive = True
                    ' Nothing after the Select in this method sets SuppressAllOutput. A True value
                    ' seen at the note choice can only come from code that ran during dispatch, or
                    ' from a handler that a message pump let run.
                    Reporting.ReportSettings.SuppressAllOutput = False
                    ' NoVarOverlaps is tested only when SuppressAllOutput is False. A builder that
                    ' leaves both flags True therefore gets the first branch's note and page
                    ' handling, not this flag's.
                    Reporting.ReportSettings.NoVarOverlaps = False

                    ' The default template is saved only when the document's ReportType is 0.
                    If (Reporting.ReportSettings.DocumentInfo.ReportType = 0) Then
                        ' SaveDefaultTemplate runs while the controls are disabled and
                        ' ProcedureRunState is 1, but it is outside the Try. An exception raised
                        ' here is not handled by the Catch below, which covers only the Select.
                        SaveDefaultTemplate()
                    End If

                    ' The control list is reset after the template save and before the builder
                    ' runs.
                    Reporting.ReportSettings.ControlList.Reset()

                    ' Each Case creates a new builder and passes ProcIdNum, ControlDefs and this
                    ' form. An id with no Case (for example 22, 25, 26 or 428) runs nothing, but
                    ' it still passes through the note and reset steps below. Several builders
                    ' serve more than one id, and ProcIdNum is the only thing that tells those ids
                    ' apart.
                    ' An error that a class lets out is shown as the builders show theirs, and the
                    ' run still ends below, so that this and the other panels can run again.
                    Try
                    ' There is no Case Else. Trace for id 22: no Case matches, no builder runs and
                    ' nothing reaches the Catch. Both output flags are still False from above, so
                    ' with CalculationsOnly False the third note branch runs, refreshes the pages
                    ' and focuses VariablePanels(22). With CalculationsOnly True, only the fourth
                    ' note is appended.
                    Select Case ProcIdNum

                        ' FactorialAnovaReport.RenderChart gets no form-type argument, only the
                        ' id, ControlDefs and this form. ProcIdNum is therefore its only
                        ' indication of which procedure was chosen.
                        Case 1
                            Dim FactorialAnovaReport As New Reporting.FactorialAnovaReport
                            ' AnovaReport serves many ids. The form type passed as the first
                            ' argument selects the analysis.
                            FactorialAnovaReport.RenderChart(ProcIdNum, ControlDefs, Me)
                        ' Most Cases pass exactly ProcIdNum, ControlDefs and Me, in that order.
                        ' Only the AnovaReport, BoxPlotExporter, MosaicPlotData and
                        ' BoxPlotLabelledExporter Cases put extra arguments in front of those
                        ' three.
                        Case 2
                            Dim ChartLayout As New Reporting.ChartLayout
                            ChartLayout.LayoutPages(ProcIdNum, ControlDefs, Me)
                        ' AlignmentTable is created fresh on each call, as is every builder in
                        ' this Select. No builder object carries over from one run to the next,
                        ' even when the same id is run twice in a row.
                        Case 3
                            Dim AlignmentTable As New Reporting.AlignmentTable
                            AlignmentTable.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' Method names vary from builder to builder: BuildReport, LoadReport,
                        ' RunAnalysis, LayoutPages, RenderChart and many more. Adding an id means
                        ' copying the exact call its builder exposes, not just the type name.
                        Case 4
                            Dim ReportBuilder4 As New Reporting.ReportBuilder4
                            ReportBuilder4.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' The number in a builder's type name does not follow the id order of the
                        ' Cases: ReportBuilder4 sits at id 4, but ReportBuilder20 sits at id 5.
                        Case 5
                            Dim ReportBuilder20 As New Reporting.ReportBuilder20
                            ReportBuilder20.RunAnalysis(ProcIdNum, ControlDefs, Me)
                        ' Same builder and form type as id 118. FormOption One here and Two there
                        ' are the only difference besides ProcIdNum.
                        Case 6
                            ' Same form type as id 391; the two differ only in ProcIdNum.
                            Dim DendrogramBuilder As New Reporting.DendrogramBuilder
                            DendrogramBuilder.BuildClusterPlot(ProcIdNum, ControlDefs, Me)
                        ' In VB the name of a local declared inside a Case is visible only within
                        ' that Case block. That is why the same local names can be declared again
                        ' in later Cases without a clash.
                        Case 7
                            Dim ClusterAnalysis As New Reporting.ClusterAnalysis
                            ClusterAnalysis.RunAnalysis(ProcIdNum, ControlDefs, Me)
                        Case 8
                            Dim ReportBuilder17 As New Reporting.ReportBuilder17
                            ReportBuilder17.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 9
                            Dim ProportionTestReport As New Reporting.ProportionTestReport
                            ProportionTestReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' SplineSolver is reached through LoadReport, and that call is the whole
                        ' of id 10's dispatch. Nothing else in this Case runs before or after it.
                        Case 10
                            Dim SplineSolver As New Reporting.SplineSolver
                            SplineSolver.LoadReport(ProcIdNum, ControlDefs, Me)
                        ' PowerReport (id 11), PowerReport2 (id 30) and PowerReport3 (id 31) are
                        ' three distinct types, all reached through BuildReport. PowerCalculator
                        ' at id 375 uses Calculate instead.
                        Case 11
                            Dim PowerReport As New Reporting.PowerReport
                            PowerReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' FactorReportBuilder.BuildPanelResults serves id 12 only. Like every
                        ' builder here, it receives a reference to this form through Me, along
                        ' with the form's ControlDefs.
                        Case 12
                            Dim FactorReportBuilder As New Reporting.FactorReportBuilder
                            FactorReportBuilder.BuildPanelResults(ProcIdNum, ControlDefs, Me)
                        Case 13
                            ' Same builder and form type as id 119, with FormOption One here and
                            ' Two there.
                            Dim RegressionEngine As New Reporting.RegressionEngine
                            RegressionEngine.BuildPlots(ProcIdNum, ControlDefs, Me)
                        ' Same form type as id 392; the two differ only in ProcIdNum.
                        Case 14
                            Dim ModelSolver As New Reporting.ModelSolver
                            ModelSolver.Build(ProcIdNum, ControlDefs, Me)
                        Case 15
                            Dim NonlinearFitter As New Reporting.NonlinearFitter
                            NonlinearFitter.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 16
                            Dim TestReport As New Reporting.TestReport
                            TestReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' MosaicPlotData gets the ttest1SampleBayesian form type with FormOption
                        ' One.
                        Case 17
                            ' CurveFitter2 here and CurveFitter at id 318 are different types,
                            ' even though both are called through BuildFitPlots with the same
                            ' three arguments.
                            Dim CurveFitter2 As New Reporting.CurveFitter2
                            CurveFitter2.BuildFitPlots(ProcIdNum, ControlDefs, Me)
                        Case 18
                            Dim SignTestReport As New Reporting.SignTestReport
                            SignTestReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 19
                            Dim RankSumReport As New Reporting.RankSumReport
                            RankSumReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 20
                            ' ModelFitter2 also exposes BuildFitPlots. Three Cases, 17, 20 and
                            ' 318, use that method name on three different types.
                            Dim ModelFitter2 As New Reporting.ModelFitter2
                            ModelFitter2.BuildFitPlots(ProcIdNum, ControlDefs, Me)
                        Case 21
                            Dim CorrelationAnalyzer As New Reporting.CorrelationAnalyzer
                            CorrelationAnalyzer.PopulateReport(ProcIdNum, ControlDefs, Me)

                        Case 23
                            Dim SampleStatistics As New Reporting.SampleStatistics
                            SampleStatistics.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 24
                            Dim RunsTestReport As New Reporting.RunsTestReport
                            RunsTestReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 27
                            Dim ExperimentReport As New Reporting.ExperimentReport
                            ExperimentReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' ScatterPlotBuilder.CalculatePanelResults also serves ids 415, 416 and
                        ' 417.
                        Case 28
                            ' ContourGridBuilder.CreateContourPlot handles id 28. Id 75 uses a
                            ' separate type, ContourPlotter, through its PlotContour method.
                            Dim ContourGridBuilder As New Reporting.ContourGridBuilder
                            ContourGridBuilder.CreateContourPlot(ProcIdNum, ControlDefs, Me)
                        Case 29
                            Dim CodeTableReport As New Reporting.CodeTableReport
                            CodeTableReport.BuildTable(ProcIdNum, ControlDefs, Me)
                        ' PowerReport2 and PowerReport3 take adjacent ids 30 and 31. They share a
                        ' method name but are separate types, so a change to one does not affect
                        ' the other's id.
                        Case 30
                            Dim PowerReport2 As New Reporting.PowerReport2
                            PowerReport2.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 31
                            Dim PowerReport3 As New Reporting.PowerReport3
                            PowerReport3.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' Same builder and call as id 382.
                        Case 32
                            Dim GoodnessOfFitReport As New Reporting.GoodnessOfFitReport
                            GoodnessOfFitReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 33
                            Dim ReportData As New Reporting.ReportData
                            ReportData.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 34
                            ' ARIMA11 is named without the Reporting qualifier, and the local has
                            ' the type's own name. Inside this Case the name then denotes the
                            ' local, so Execute is an instance call on the object just created.
                            Dim ARIMA11 As New ARIMA11
                            ARIMA11.Execute(ProcIdNum, ControlDefs, Me)
                        Case 35
                            Dim RulerLayout As New Reporting.RulerLayout
                            RulerLayout.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 36
                            Dim ForecastReport As New Reporting.ForecastReport
                            ForecastReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 37
                            ' ReportBuilder15 is entered through LoadChartInputs rather than a
                            ' build-named method. The Select passes the same three arguments
                            ' whatever the method is called.
                            Dim ReportBuilder15 As New Reporting.ReportBuilder15
                            ReportBuilder15.LoadChartInputs(ProcIdNum, ControlDefs, Me)
                        Case 38
                            Dim ChartBuilder3 As New Reporting.ChartBuilder3
                            ChartBuilder3.BuildChart(ProcIdNum, ControlDefs, Me)
                        Case 39
                            Dim ReportChartBuilder As New Reporting.ReportChartBuilder
                            ReportChartBuilder.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 40
                            Dim PlotReport2 As New Reporting.PlotReport2
                            PlotReport2.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 41
                            Dim PlotReport3 As New Reporting.PlotReport3
                            PlotReport3.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 42
                            Dim PerformanceReport As New Reporting.PerformanceReport
                            PerformanceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 43
                            Dim SectionReportGenerator As New Reporting.SectionReportGenerator
                            SectionReportGenerator.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' FactorAnalysisReport.LoadPanelData at id 44 shares its method name with
                        ' CoxReportBuilder at id 162. It is also a separate type from
                        ' FactorReportBuilder at id 12.
                        Case 44
                            Dim FactorAnalysisReport As New Reporting.FactorAnalysisReport
                            FactorAnalysisReport.LoadPanelData(ProcIdNum, ControlDefs, Me)
                        Case 45
                            Dim ReportBuilder27 As New Reporting.ReportBuilder27
                            ReportBuilder27.LoadSheet(ProcIdNum, ControlDefs, Me)
                        Case 46
                            Dim GridBuilder As New Reporting.GridBuilder
                            GridBuilder.BuildGrid(ProcIdNum, ControlDefs, Me)
                        Case 47
                            Dim ReportBuilder30 As New Reporting.ReportBuilder30
                            ReportBuilder30.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 48
                            Dim ReportBuilder10 As New Reporting.ReportBuilder10
                            ReportBuilder10.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 49
                            Dim CorrelationReport As New Reporting.CorrelationReport
                            CorrelationReport.GenerateReport(ProcIdNum, ControlDefs, Me)
                        Case 50
                            Dim FitEngine As New Reporting.FitEngine
                            FitEngine.RunFit(ProcIdNum, ControlDefs, Me)
                        Case 51
                            Dim ControlChartCalculator As New Reporting.ControlChartCalculator
                            ControlChartCalculator.LoadReportInputs(ProcIdNum, ControlDefs, Me)
                        Case 52
                            Dim DistanceAnalysis As New Reporting.DistanceAnalysis
                            DistanceAnalysis.LoadAndAnalyze(ProcIdNum, ControlDefs, Me)
                        Case 53
                            ' Declaring ReportBuilder10 a second time is allowed because each Case
                            ' block has its own scope for locals. The same holds for every
                            ' repeated local name further down this Select.
                            Dim ReportBuilder10 As New Reporting.ReportBuilder10
                            ReportBuilder10.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' PlotReport (54), PlotReport2 (40) and PlotReport3 (41) are three
                        ' distinct types. The first two are reached through BuildReport, and the
                        ' third through LoadReport.
                        Case 54
                            Dim PlotReport As New Reporting.PlotReport
                            PlotReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 56
                            Dim CorrelationReport2 As New Reporting.CorrelationReport2
                            CorrelationReport2.GenerateReport(ProcIdNum, ControlDefs, Me)
                        Case 57
                            Dim ProportionIntervalCalculator As New Reporting.ProportionIntervalCalculator
                            ProportionIntervalCalculator.Calculate(ProcIdNum, ControlDefs, Me)
                        ' RegressionReport3.LoadLayout at id 58 shares its method name with
                        ' ReportBuilder26 at id 334, but the two types are unrelated in this
                        ' Select.
                        Case 58
                            Dim RegressionReport3 As New Reporting.RegressionReport3
                            RegressionReport3.LoadLayout(ProcIdNum, ControlDefs, Me)
                        Case 61
                            ' RulerBuilder.BuildRulers here and RulerLayout.BuildReport at id 35
                            ' are separate types with separate methods. Ids 59 and 60 have no
                            ' Case.
                            Dim RulerBuilder As New Reporting.RulerBuilder
                            RulerBuilder.BuildRulers(ProcIdNum, ControlDefs, Me)

                        Case 63
                            Dim ChartBuilder5 As New Reporting.ChartBuilder5
                            ChartBuilder5.RenderReport(ProcIdNum, ControlDefs, Me)

                        ' Case 70 follows Case 63 directly, so ids 64 to 69 reach no builder and
                        ' go straight to the note step. Id 62 is likewise unmatched.
                        Case 70
                            Dim ReportBuilder16 As New Reporting.ReportBuilder16
                            ReportBuilder16.BuildReport(ProcIdNum, ControlDefs, Me)

                        ' AnovaReport.RunAnalysis is reached from sixteen Cases: 74, 76, 79, 82,
                        ' 88, 110 to 117, 176, 391 and 392. In each of them the form type is the
                        ' first argument, ahead of ProcIdNum.
                        Case 74
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' Anova is passed here as an explicit enum value, so the form type
                            ' reaches the builder as an argument of its own, separate from the id.
                            AnovaReport.RunAnalysis(Enums._FormType.Anova, ProcIdNum, ControlDefs, Me)

                        Case 75
                            Dim ContourPlotter As New Reporting.ContourPlotter
                            ContourPlotter.PlotContour(ProcIdNum, ControlDefs, Me)

                        ' OneWayANOVA is passed for id 76. Id 77 has no Case, so the next
                        ' AnovaReport Case after this one is 79.
                        Case 76
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.OneWayANOVA, ProcIdNum, ControlDefs, Me)

                        Case 78
                            Dim TrendTestReport As New Reporting.TrendTestReport
                            TrendTestReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 79
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.TwoWayANOVA, ProcIdNum, ControlDefs, Me)
                        Case 81
                            Dim RankReportWriter As New Reporting.RankReportWriter
                            RankReportWriter.WriteReport(ProcIdNum, ControlDefs, Me)

                        Case 82
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.OneWayCovariance, ProcIdNum, ControlDefs, Me)

                        Case 83
                            Dim ScatterPlotReport As New Reporting.ScatterPlotReport
                            ScatterPlotReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 84
                            Dim ReportBuilder3 As New Reporting.ReportBuilder3
                            ReportBuilder3.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 85
                            Dim ReportBuilder9 As New Reporting.ReportBuilder9
                            ReportBuilder9.BuildPageReport(ProcIdNum, ControlDefs, Me)

                        Case 86
                            Dim SampleBuffer As New Reporting.SampleBuffer
                            SampleBuffer.LoadReport(ProcIdNum, ControlDefs, Me)

                        Case 87
                            Dim BoxPlotExporter As New Reporting.BoxPlotExporter
                            ' BuildBoxPlot takes a form type and a ReportWriter4.FormOption before
                            ' the usual three arguments. The option enum is reached through
                            ' ReportWriter4, even though the builder is BoxPlotExporter.
                            BoxPlotExporter.BuildBoxPlot(Enums._FormType.TukeyHSDMultComp, _
                                            Reporting.ReportWriter4.FormOption.One, ProcIdNum, ControlDefs, Me)

                        Case 88
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' ConditionalLogisticsRegTTEQ goes to AnovaReport for id 88. The
                            ' trailing underscore continues the statement onto the next line, so
                            ' both lines form a single call.
                            AnovaReport.RunAnalysis(Enums._FormType.ConditionalLogisticsRegTTEQ, _
                                            ProcIdNum, ControlDefs, Me)

                        ' EquivalenceReport (89) and EquivalenceReport2 (91) are separate types.
                        ' Id 90 between them has no Case.
                        Case 89
                            Dim EquivalenceReport As New Reporting.EquivalenceReport
                            EquivalenceReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 91
                            Dim EquivalenceReport2 As New Reporting.EquivalenceReport2
                            EquivalenceReport2.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 92
                            Dim SurfacePlotDataLoader As New Reporting.SurfacePlotDataLoader
                            SurfacePlotDataLoader.LoadPlotData(ProcIdNum, ControlDefs, Me)
                        ' Pairs with id 314: same form type, FormOption One here and Two there.
                        ' Ids 310 and 315 pair the same way.
                        Case 93
                            Dim ToleranceReport As New Reporting.ToleranceReport
                            ToleranceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' Ids 94 and 95 have no Case, so Case 93 is followed directly by 96.
                        Case 96
                            Dim BreakReportBuilder As New Reporting.BreakReportBuilder
                            BreakReportBuilder.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 97
                            Dim RegressionReportBuilder As New Reporting.RegressionReportBuilder
                            RegressionReportBuilder.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 98
                            Dim SummaryReport As New Reporting.SummaryReport
                            SummaryReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 99
                            Dim PooledZReport As New Reporting.PooledZReport
                            PooledZReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 100
                            ' WeibullReport (100), WeibullReportBuilder2 (101) and
                            ' WeibullReportBuilder (102) are three different types. The first two
                            ' use LoadReport, and the third uses RunAnalysis.
                            Dim WeibullReport As New Reporting.WeibullReport
                            WeibullReport.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 101
                            Dim WeibullReportBuilder2 As New Reporting.WeibullReportBuilder2
                            WeibullReportBuilder2.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 102
                            Dim WeibullReportBuilder As New Reporting.WeibullReportBuilder
                            ' Prop2Inference2014.BuildCrossTab also serves ids 335 to 338, with
                            ' only ProcIdNum to tell them apart.
                            WeibullReportBuilder.RunAnalysis(ProcIdNum, ControlDefs, Me)
                        Case 103
                            Dim ScatterPlotBuilder2 As New Reporting.ScatterPlotBuilder2
                            ScatterPlotBuilder2.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 104
                            Dim ReportBuilder29 As New Reporting.ReportBuilder29
                            ReportBuilder29.BuildReport(ProcIdNum, ControlDefs, Me)
                        ' Props2corr2014.BuildCrossTab also serves ids 349, 350 and 351.
                        Case 105
                            ' Ids 340 to 348 all call PrecisionReport.BuildReport; only ProcIdNum
                            ' differs between them.
                            Dim ReportBuilder7 As New Reporting.ReportBuilder7
                            ReportBuilder7.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 106
                            Dim LowerLimitReport As New Reporting.LowerLimitReport
                            LowerLimitReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 107
                            Dim VarianceReport As New Reporting.VarianceReport
                            VarianceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 108
                            Dim HotellingReport As New Reporting.HotellingReport
                            HotellingReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 109
                            Dim BoxPlotExporter As New Reporting.BoxPlotExporter
                            ' ANOVA_Summarized is passed with FormOption.One. How each option
                            ' changes the output is decided inside BoxPlotExporter, not in this
                            ' method.
                            BoxPlotExporter.BuildBoxPlot(Enums._FormType.ANOVA_Summarized, _
                                Reporting.ReportWriter4.FormOption.One, ProcIdNum, ControlDefs, Me)
                        Case 110
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' NCCurve starts a block of eight consecutive AnovaReport Cases, 110
                            ' through 117, each passing a different form type.
                            AnovaReport.RunAnalysis(Enums._FormType.NCCurve, ProcIdNum, ControlDefs, Me)

                        Case 111
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.OneWayDunnett, _
                                ProcIdNum, ControlDefs, Me)

                        Case 112
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.LatinSquare, _
                                ProcIdNum, ControlDefs, Me)

                        Case 113
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' CrossOver here is a form type passed to AnovaReport. Id 182 uses a
                            ' separate CrossOverReport type through BuildReport.
                            AnovaReport.RunAnalysis(Enums._FormType.CrossOver, _
                                ProcIdNum, ControlDefs, Me)

                        Case 114
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.LogisticRegression, _
                                ProcIdNum, ControlDefs, Me)

                        Case 115
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' StepwiseLogisticRegression and BestSubsetsLogisticRegression, ids
                            ' 115 and 116, follow LogisticRegression at 114. All three reach the
                            ' same RunAnalysis method.
                            AnovaReport.RunAnalysis(Enums._FormType.StepwiseLogisticRegression, ProcIdNum, ControlDefs, Me)
                        Case 116
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.BestSubsetsLogisticRegression, ProcIdNum, ControlDefs, Me)

                        ' Ids 387 and 388 make the same call and differ only in ProcIdNum.
                        Case 117
                            Dim AnovaReport As New Reporting.AnovaReport
                            AnovaReport.RunAnalysis(Enums._FormType.OneWayBayesian, ProcIdNum, ControlDefs, Me)
                        Case 118
                            Dim BoxPlotExporter As New Reporting.BoxPlotExporter
                            BoxPlotExporter.BuildBoxPlot(Enums._FormType.TukeyHSDMultComp, _
                                            Reporting.ReportWriter4.FormOption.Two, ProcIdNum, ControlDefs, Me)

                        Case 119
                            Dim BoxPlotExporter As New Reporting.BoxPlotExporter
                            BoxPlotExporter.BuildBoxPlot(Enums._FormType.ANOVA_Summarized, _
                                                        Reporting.ReportWriter4.FormOption.Two, ProcIdNum, ControlDefs, Me)

                        Case 120
                            Dim MosaicPlotData As New Reporting.MosaicPlotData
                            MosaicPlotData.Generate(Enums._FormType.ttest1SampleBayesian, Reporting.ReportWriter4.FormOption.One, ProcIdNum, ControlDefs, Me)

                        Case 121
                            Dim RegressionReport As New Reporting.RegressionReport
                            ' RegressionReport.Analyze is the last Case before a gap: ids 122 to
                            ' 135 have no Case and go straight to the note step.
                            RegressionReport.Analyze(ProcIdNum, ControlDefs, Me)

                        Case 136
                            Dim SalesComparisonCalculator As New Reporting.SalesComparisonCalculator
                            SalesComparisonCalculator.GenerateReport(ProcIdNum, ControlDefs, Me)

                        Case 145
                            Dim ScatterPlotBuilder As New Reporting.ScatterPlotBuilder
                            ' Id 145 follows a gap, because ids 137 to 144 have no Case. Id 146
                            ' after it is unmatched too.
                            ScatterPlotBuilder.CalculatePanelResults(ProcIdNum, ControlDefs, Me)

                        Case 147
                            ' ReportBuilder here has no number suffix. It is a type distinct from
                            ' ReportBuilder2 through ReportBuilder30 used elsewhere, and it is
                            ' called through GenerateReport.
                            Dim ReportBuilder As New Reporting.ReportBuilder
                            ' ProportionIntervalCalculator.Calculate serves ids 418, 419 and 420
                            ' as well as 57.
                            ReportBuilder.GenerateReport(ProcIdNum, ControlDefs, Me)

                        Case 150
                            ' Ids 421, 422 and 423 all call ReportBuilder19.LoadModelFromPanel.
                            Dim SurvivalReportBuilder As New Reporting.SurvivalReportBuilder
                            ' SurvivalReportBuilder (150), SurvivalTableBuilder (262) and
                            ' SurvivalReportWriter (263) are three separate types with different
                            ' method names. Ids 148 and 149 have no Case.
                            SurvivalReportBuilder.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 151
                            Dim ReportWriter2 As New Reporting.ReportWriter2
                            ReportWriter2.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 153
                            ' Ids 427, 429 and 430 share BoxPlotDataBuilder.BuildModel. Id 428 has
                            ' no Case and runs nothing.
                            Dim RegressionReport4 As New Reporting.RegressionReport4
                            RegressionReport4.BuildPlots(ProcIdNum, ControlDefs, Me)

                        Case 154
                            Dim ReportBuilder18 As New Reporting.ReportBuilder18
                            ReportBuilder18.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 155
                            Dim T2Reporter As New Reporting.T2Reporter
                            T2Reporter.Build(ProcIdNum, ControlDefs, Me)
                        Case 156
                            Dim ReportBuilder6 As New Reporting.ReportBuilder6
                            ReportBuilder6.BuildModel(ProcIdNum, ControlDefs, Me)
                        Case 157
                            ' ReportBuilder5.BuildModel is reached from five Cases with identical
                            ' bodies: 157, 158, 159, 373 and 382. Only ProcIdNum tells them apart
                            ' inside the builder.
                            Dim ReportBuilder5 As New Reporting.ReportBuilder5
                            ReportBuilder5.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 158
                            Dim ReportBuilder5 As New Reporting.ReportBuilder5
                            ReportBuilder5.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 159
                            Dim ReportBuilder5 As New Reporting.ReportBuilder5
                            ReportBuilder5.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 160
                            ' ReportWriter.BuildModel at id 160 belongs to a different type from
                            ' ReportBuilder5, although both expose a BuildModel method with the
                            ' same arguments.
                            Dim ReportWriter As New Reporting.ReportWriter
                            ReportWriter.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 161
                            Dim ReportBuilder12 As New Reporting.ReportBuilder12
                            ReportBuilder12.LoadModel(ProcIdNum, ControlDefs, Me)

                        Case 162
                            Dim CoxReportBuilder As New Reporting.CoxReportBuilder
                            CoxReportBuilder.LoadPanelData(ProcIdNum, ControlDefs, Me)

                        ' BreakTableBuilder at id 164 and BreakReportBuilder at id 96 are separate
                        ' types. Id 163 has no Case.
                        Case 164
                            Dim BreakTableBuilder As New Reporting.BreakTableBuilder
                            BreakTableBuilder.BuildTabulation(ProcIdNum, ControlDefs, Me)

                        Case 165
                            Dim OptimizationReport As New Reporting.OptimizationReport
                            OptimizationReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 166
                            ' The type is FreqTables9, written with empty parentheses after New,
                            ' which is the same as leaving them out. The local is named
                            ' FreqTables, without the suffix.
                            Dim FreqTables As New FreqTables9()
                            FreqTables.BuildTables(ProcIdNum, ControlDefs, Me)

                        Case 171
                            ' Case 171 follows Case 166, so ids 167 to 170 have no Case.
                            Dim ScatterReportBuilder As New Reporting.ScatterReportBuilder
                            ScatterReportBuilder.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 172
                            Dim LayoutBuilder4 As New Reporting.LayoutBuilder4
                            LayoutBuilder4.Render(ProcIdNum, ControlDefs, Me)
                        Case 173
                            Dim FrontierReport As New Reporting.FrontierReport
                            FrontierReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 174
                            Dim ReportPageBuilder As New Reporting.ReportPageBuilder
                            ReportPageBuilder.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 175
                            Dim OriginRegressionReport As New Reporting.OriginRegressionReport
                            OriginRegressionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 176
                            Dim AnovaReport As New Reporting.AnovaReport
                            ' ANOVABlocking at id 176 is the only AnovaReport Case between 117 and
                            ' 391.
                            AnovaReport.RunAnalysis(Enums._FormType.ANOVABlocking, ProcIdNum, ControlDefs, Me)

                        Case 177
                            Dim FitReportBuilder As New Reporting.FitReportBuilder
                            FitReportBuilder.BuildReport(ProcIdNum, ControlDefs, Me)

                        ' Ids 177 to 181 use five distinct types, FitReportBuilder,
                        ' PlotReportWriter, PlotReportBuilder, PlotBuilder and PlotDataBuilder2,
                        ' with PopulateForm and LoadReport among their methods.
                        Case 178
                            Dim PlotReportWriter As New Reporting.PlotReportWriter
                            PlotReportWriter.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 179
                            Dim PlotReportBuilder As New Reporting.PlotReportBuilder
                            PlotReportBuilder.PopulateForm(ProcIdNum, ControlDefs, Me)
                        Case 180
                            Dim PlotBuilder As New Reporting.PlotBuilder
                            PlotBuilder.LoadReport(ProcIdNum, ControlDefs, Me)

                        Case 181
                            Dim PlotDataBuilder2 As New Reporting.PlotDataBuilder2
                            PlotDataBuilder2.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 182
                            Dim CrossOverReport As New Reporting.CrossOverReport
                            CrossOverReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 184
                            Dim BudgetAllocationReport As New Reporting.BudgetAllocationReport
                            ' Ids 183 and 185 have no Case. BudgetAllocationReport sits between
                            ' them at 184.
                            BudgetAllocationReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 186
                            Dim ReportBuilder2 As New Reporting.ReportBuilder2
                            ReportBuilder2.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 187
                            Dim XbarReportWriter As New Reporting.XbarReportWriter
                            ' XbarReportWriter.LoadReport at id 187 is the last Case before a gap:
                            ' ids 188 to 200 match nothing.
                            XbarReportWriter.LoadReport(ProcIdNum, ControlDefs, Me)

                        Case 201
                            Dim LinkageBatchRunner As New Reporting.LinkageBatchRunner
                            ' LinkageBatchRunner.RunBatch here and LinkageRunner.RunAnalysis at id
                            ' 288 are separate types with separate methods.
                            LinkageBatchRunner.RunBatch(ProcIdNum, ControlDefs, Me)
                        Case 202
                            Dim DistanceReport As New Reporting.DistanceReport
                            DistanceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 203
                            Dim QuasiLikelihoodReport As New Reporting.QuasiLikelihoodReport
                            ' Case 203 is followed by Case 260, so ids 204 to 259 have no Case and
                            ' reach only the note step.
                            QuasiLikelihoodReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 260
                            Dim OrdinalRegressionReport As New Reporting.OrdinalRegressionReport
                            OrdinalRegressionReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 261
                            Dim GroupTableBuilder As New Reporting.GroupTableBuilder
                            GroupTableBuilder.BuildRosePlot(ProcIdNum, ControlDefs, Me)

                        Case 262
                            Dim SurvivalTableBuilder As New Reporting.SurvivalTableBuilder
                            SurvivalTableBuilder.LoadSurvivalReport(ProcIdNum, ControlDefs, Me)

                        Case 263
                            Dim SurvivalReportWriter As New Reporting.SurvivalReportWriter
                            SurvivalReportWriter.WriteReport(ProcIdNum, ControlDefs, Me)

                        Case 282
                            Dim PieChartReport As New Reporting.PieChartReport
                            ' Case 282 follows 263, which leaves 264 to 281 without a Case. Ids
                            ' 283 to 285 are also unmatched before 286.
                            PieChartReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        ' RegressionReport (121, Analyze), RegressionReport2 (286, BuildModel),
                        ' RegressionReport3 (58, LoadLayout) and RegressionReport4 (153,
                        ' BuildPlots) are four types with four different methods.
                        Case 286
                            Dim RegressionReport2 As New Reporting.RegressionReport2
                            RegressionReport2.BuildModel(ProcIdNum, ControlDefs, Me)
                        Case 287
                            Dim ReportBuilder28 As New Reporting.ReportBuilder28
                            ReportBuilder28.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 288
                            Dim LinkageRunner As New Reporting.LinkageRunner
                            LinkageRunner.RunAnalysis(ProcIdNum, ControlDefs, Me)
                        ' Case 297 follows Case 288, so ids 289 to 296 have no Case.
                        Case 297
                            Dim SectionModel As New Reporting.SectionModel
                            SectionModel.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 298
                            Dim CrosstabBuilder As New Reporting.CrosstabBuilder
                            CrosstabBuilder.BuildCrosstab(ProcIdNum, ControlDefs, Me)

                        Case 299
                            Dim FrameAnalysis As New Reporting.FrameAnalysis
                            FrameAnalysis.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        ' Ids 300, 301 and 302 use three different types. The first two call
                        ' RunAnalysis, and the third calls RunBoxCoxAnalysis.
                        Case 300
                            Dim BoxCoxScatterReport As New Reporting.BoxCoxScatterReport
                            BoxCoxScatterReport.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 301
                            Dim BoxCoxAnalysis As New Reporting.BoxCoxAnalysis
                            BoxCoxAnalysis.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 302
                            Dim BoxCoxReport As New Reporting.BoxCoxReport
                            BoxCoxReport.RunBoxCoxAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 303
                            ' The local TCPB has a different name from its type. Only the type,
                            ' PointBiserialCorr, decides which Calculate runs.
                            Dim TCPB As New PointBiserialCorr
                            TCPB.Calculate(ProcIdNum, ControlDefs, Me)

                        Case 304
                            Dim ReportGenerator As New Reporting.ReportGenerator
                            ReportGenerator.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 305
                            Dim ItemAnalysisReport As New Reporting.ItemAnalysisReport
                            ItemAnalysisReport.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 306
                            ' MichaelisMenten is both the type and the local name. Inside this
                            ' Case the name denotes the local, so BuildPlots is called on the new
                            ' instance.
                            Dim MichaelisMenten As New MichaelisMenten
                            MichaelisMenten.BuildPlots(ProcIdNum, ControlDefs, Me)

                        Case 307
                            Dim BlandAltmanAnalysis As New Reporting.BlandAltmanAnalysis
                            BlandAltmanAnalysis.LoadAnalysis(ProcIdNum, ControlDefs, Me)

                        ' DemingRegressionReport (308), DemingRegressionReport3 (395) and
                        ' DemingRegressionReport2 (396) are three types, reached through
                        ' RunAnalysis, LoadReport and BuildReport respectively.
                        Case 308
                            Dim DemingRegressionReport As New Reporting.DemingRegressionReport
                            DemingRegressionReport.RunAnalysis(ProcIdNum, ControlDefs, Me)
                        Case 309
                            Dim BoxPlotLabelledExporter As New Reporting.BoxPlotLabelledExporter
                            ' BuildChart takes a form type and a FormOption ahead of the shared
                            ' arguments, in the same order as BoxPlotExporter.BuildBoxPlot, but it
                            ' belongs to a different type.
                            BoxPlotLabelledExporter.BuildChart(Enums._FormType.OutlierTests, Reporting.ReportWriter4.FormOption.One, ProcIdNum, ControlDefs, Me)

                        Case 310
                            Dim BoxPlotLabelledExporter As New Reporting.BoxPlotLabelledExporter
                            BoxPlotLabelledExporter.BuildChart(Enums._FormType.SimultaneousOutlierTest, Reporting.ReportWriter4.FormOption.One, ProcIdNum, ControlDefs, Me)

                        Case 311

                            ' The type OutlierTests called here is distinct from the
                            ' Enums._FormType.OutlierTests value passed in Cases 309 and 314. The
                            ' local is named OutlierTests1, so it does not reuse the type's name.
                            Dim OutlierTests1 As New OutlierTests
                            OutlierTests1.AnalyzeOutliers(ProcIdNum, ControlDefs, Me)

                        Case 312
                            ' TTestPairedEq (312), TTestPairedNI (313) and TTestPairedSup (410)
                            ' are unqualified types. Each is used as its own local name and called
                            ' through RunAnalysis.
                            Dim TTestPairedEq As New TTestPairedEq
                            TTestPairedEq.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 313
                            Dim TTestPairedNI As New TTestPairedNI
                            TTestPairedNI.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 314
                            Dim BoxPlotLabelledExporter As New Reporting.BoxPlotLabelledExporter
                            BoxPlotLabelledExporter.BuildChart(Enums._FormType.OutlierTests, Reporting.ReportWriter4.FormOption.Two, ProcIdNum, ControlDefs, Me)
                        Case 315
                            Dim BoxPlotLabelledExporter As New Reporting.BoxPlotLabelledExporter
                            BoxPlotLabelledExporter.BuildChart(Enums._FormType.SimultaneousOutlierTest, Reporting.ReportWriter4.FormOption.Two, ProcIdNum, ControlDefs, Me)

                        ' BoxPlotReport.BuildReport at id 316 is a separate type from
                        ' BoxPlotExporter and BoxPlotLabelledExporter, and it takes no form type
                        ' or option.
                        Case 316

                            Dim BoxPlotReport As New Reporting.BoxPlotReport
                            BoxPlotReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 317
                            Dim RateReport As New Reporting.RateReport
                            RateReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 318
                            Dim CurveFitter As New Reporting.CurveFitter
                            CurveFitter.BuildFitPlots(ProcIdNum, ControlDefs, Me)

                        Case 319
                            ' StemLeafClass and StemLeafBBClass, at ids 319 and 320, are two
                            ' different types, both reached through BuildReport. The locals drop
                            ' the Class suffix.
                            Dim StemLeaf As New StemLeafClass
                            StemLeaf.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 320
                            Dim StemLeafBB As New StemLeafBBClass
                            StemLeafBB.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 321
                            ' Ids 321 to 330 use ten different types. The method name changes
                            ' almost every time: LoadXbarParameters, BuildChart,
                            ' LoadChartParameters, BuildControlChart, ConfigureChartFromParameters
                            ' and others.
                            Dim XbarChartBuilder3 As New Reporting.XbarChartBuilder3
                            XbarChartBuilder3.LoadXbarParameters(ProcIdNum, ControlDefs, Me)

                        Case 322
                            Dim ChartBuilder2 As New Reporting.ChartBuilder2
                            ChartBuilder2.BuildChart(ProcIdNum, ControlDefs, Me)

                        Case 323
                            Dim XbarChartBuilder As New Reporting.XbarChartBuilder
                            XbarChartBuilder.LoadChartParameters(ProcIdNum, ControlDefs, Me)

                        Case 324
                            Dim ChartCalculator As New Reporting.ChartCalculator
                            ChartCalculator.BuildControlChart(ProcIdNum, ControlDefs, Me)

                        Case 325
                            Dim ControlChartBuilder As New Reporting.ControlChartBuilder
                            ControlChartBuilder.ConfigureChartFromParameters(ProcIdNum, ControlDefs, Me)

                        Case 326
                            Dim ControlChartCalculator2 As New Reporting.ControlChartCalculator2
                            ControlChartCalculator2.ConfigureXbarChart(ProcIdNum, ControlDefs, Me)

                        Case 327
                            Dim ChartLimitCalculator As New Reporting.ChartLimitCalculator
                            ChartLimitCalculator.LoadChartParameters(ProcIdNum, ControlDefs, Me)

                        Case 328
                            Dim XbarChartBuilder2 As New Reporting.XbarChartBuilder2
                            XbarChartBuilder2.ApplyChartSettings(ProcIdNum, ControlDefs, Me)

                        Case 329
                            Dim ControlChartBuilder2 As New Reporting.ControlChartBuilder2
                            ControlChartBuilder2.BuildXbarChart(ProcIdNum, ControlDefs, Me)

                        Case 330
                            Dim CapabilityAnalyzer As New Reporting.CapabilityAnalyzer
                            ' CapabilityAnalyzer shares the BuildXbarChart method name with
                            ' ControlChartBuilder2 at id 329 and with the types at ids 352 to 354.
                            CapabilityAnalyzer.BuildXbarChart(ProcIdNum, ControlDefs, Me)
                        Case 331
                            ' The type is NormalityTestsType while the local is NormalityTests.
                            ' The method called is RunNormalityTests.
                            Dim NormalityTests As New NormalityTestsType
                            NormalityTests.RunNormalityTests(ProcIdNum, ControlDefs, Me)
                        Case 332
                            ' Prop2Inference2014 is unqualified and used as its own local name for
                            ' id 332. Ids 333 and 334 use other types before this type returns at
                            ' 335.
                            Dim Prop2Inference2014 As New Prop2Inference2014
                            Prop2Inference2014.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 333
                            Dim ProportionColumnReport As New Reporting.ProportionColumnReport

                            ProportionColumnReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 334
                            Dim ReportBuilder26 As New Reporting.ReportBuilder26
                            ReportBuilder26.LoadLayout(ProcIdNum, ControlDefs, Me)

                        Case 335
                            ' The local names in Cases 335 to 338 all differ. Each still creates
                            ' the same Prop2Inference2014 type and calls the same BuildCrossTab,
                            ' so the local name has no effect on what runs.
                            Dim Prop2SupInf As New Prop2Inference2014
                            Prop2SupInf.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 336
                            Dim Prop2SupSup As New Prop2Inference2014
                            Prop2SupSup.BuildCrossTab(ProcIdNum, ControlDefs, Me)

                        Case 337
                            Dim Prop2NISup As New Prop2Inference2014
                            Prop2NISup.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 338
                            Dim Prop2NIInf As New Prop2Inference2014
                            Prop2NIInf.BuildCrossTab(ProcIdNum, ControlDefs, Me)

                        Case 339
                            ' Props2corr2014 is created here for id 339 under a different local
                            ' name than in Cases 349 to 351. The names differ, but the type and
                            ' method do not.
                            Dim Props2CorrOneSampleEq As New Props2corr2014
                            Props2CorrOneSampleEq.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 340
                            ' Each of these nine Cases creates its own PrecisionReport, so no
                            ' instance is shared between runs, even when the same id is chosen
                            ' twice.
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 341
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 342
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 343
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 344
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 345
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 346
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 347
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 348
                            Dim PrecisionReport As New Reporting.PrecisionReport
                            PrecisionReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 349
                            Dim Props2CorrTwoSampleNI As New Props2corr2014
                            Props2CorrTwoSampleNI.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 350
                            Dim Props2CorrTwoSampleNISup As New Props2corr2014
                            Props2CorrTwoSampleNISup.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 351
                            Dim Props2CorrTwoSampleNIInf As New Props2corr2014
                            Props2CorrTwoSampleNIInf.BuildCrossTab(ProcIdNum, ControlDefs, Me)
                        Case 352
                            Dim XbarChartBuilder5 As New Reporting.XbarChartBuilder5
                            XbarChartBuilder5.BuildXbarChart(ProcIdNum, ControlDefs, Me)
                        Case 353
                            Dim XbarChartBuilder4 As New Reporting.XbarChartBuilder4
                            XbarChartBuilder4.BuildXbarChart(ProcIdNum, ControlDefs, Me)

                        Case 354
                            Dim ChartCalculator2 As New Reporting.ChartCalculator2
                            ChartCalculator2.BuildXbarChart(ProcIdNum, ControlDefs, Me)

                        Case 355
                            Dim ChartBuilder4 As New Reporting.ChartBuilder4
                            ChartBuilder4.BuildControlChart(ProcIdNum, ControlDefs, Me)

                        Case 356
                            ' FitReportWriter2.RenderPlots serves ids 356 and 394 with identical
                            ' bodies. The builder sees only ProcIdNum to tell the two apart.
                            Dim FitReportWriter2 As New Reporting.FitReportWriter2
                            FitReportWriter2.RenderPlots(ProcIdNum, ControlDefs, Me)

                        Case 361
                            ' Cases 361 to 369 use unqualified types, each with a method name of
                            ' its own. Ids 357 to 360 have no Case.
                            Dim LP11Code As New LP11Code
                            LP11Code.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 362
                            Dim MILPcode As New MILPcode
                            MILPcode.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 363
                            Dim QPcode As New QPcode
                            QPcode.SolveAndReport(ProcIdNum, ControlDefs, Me)

                        Case 364
                            Dim TransAlgCode As New TransAlgCode
                            TransAlgCode.SolveLinearProgram(ProcIdNum, ControlDefs, Me)

                        Case 365
                            Dim AssignmentCode As New AssignmentCode
                            AssignmentCode.SolveAndReport(ProcIdNum, ControlDefs, Me)

                        Case 366
                            Dim MinSpanTreeCode As New MinSpanTreeCode
                            MinSpanTreeCode.BuildMinSpanTree(ProcIdNum, ControlDefs, Me)

                        Case 367
                            Dim ShortestRouteCode As New ShortestRouteCode
                            ShortestRouteCode.ComputeShortestRoute(ProcIdNum, ControlDefs, Me)

                        Case 368
                            Dim MaxFlowCode As New MaxFlowCode
                            MaxFlowCode.RunMaxFlow(ProcIdNum, ControlDefs, Me)

                        Case 369
                            Dim MinCostFlowCode As New MinCostFlowCode
                            MinCostFlowCode.RunFlowAnalysis(ProcIdNum, ControlDefs, Me)

                        ' AnalysisState2.BuildRatioReport at id 370 and
                        ' AnalysisState.LoadModelFromPanel at id 381 are separate types with
                        ' different methods.
                        Case 370
                            Dim AnalysisState2 As New Reporting.AnalysisState2
                            AnalysisState2.BuildRatioReport(ProcIdNum, ControlDefs, Me)

                        Case 371
                            Dim ReportBuilder21 As New Reporting.ReportBuilder21
                            ReportBuilder21.PopulateReport(ProcIdNum, ControlDefs, Me)

                        Case 372
                            Dim ReportBuilder25 As New Reporting.ReportBuilder25
                            ReportBuilder25.RunEstimation(ProcIdNum, ControlDefs, Me)

                        Case 373
                            Dim ReportBuilder5 As New Reporting.ReportBuilder5
                            ReportBuilder5.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 374
                            Dim ReportBuilder8 As New Reporting.ReportBuilder8
                            ReportBuilder8.RunRegressionPlots(ProcIdNum, ControlDefs, Me)

                        Case 375
                            Dim PowerCalculator As New Reporting.PowerCalculator
                            PowerCalculator.Calculate(ProcIdNum, ControlDefs, Me)

                        Case 376
                            Dim InflatedPoissonReport As New Reporting.InflatedPoissonReport
                            InflatedPoissonReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 377
                            Dim ChartForm As New Reporting.ChartForm
                            ChartForm.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 378
                            Dim CrossTabAnalyzer As New Reporting.CrossTabAnalyzer
                            CrossTabAnalyzer.BuildPanelReport(ProcIdNum, ControlDefs, Me)

                        Case 379
                            Dim CorrelationCalculator As New Reporting.CorrelationCalculator
                            CorrelationCalculator.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 380
                            Dim TransshipmentCode As New TransshipmentCode
                            ' TransshipmentCode at id 380 is unqualified, like the types at 361 to
                            ' 369, and is called through GenerateReport.
                            TransshipmentCode.GenerateReport(ProcIdNum, ControlDefs, Me)
                        Case 381
                            Dim AnalysisState As New Reporting.AnalysisState
                            ' AnalysisState.LoadModelFromPanel shares its method name with
                            ' ReportBuilder19 at ids 421 to 423, but the types differ.
                            AnalysisState.LoadModelFromPanel(ProcIdNum, ControlDefs, Me)
                        Case 382
                            Dim ReportBuilder5 As New Reporting.ReportBuilder5
                            ReportBuilder5.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 383
                            Dim RegressionReportWriter As New Reporting.RegressionReportWriter
                            RegressionReportWriter.RunRegression(ProcIdNum, ControlDefs, Me)

                        Case 384
                            ' GeoRegCode is created with empty parentheses, which is the same as
                            ' none, under the local name GeoRegression.
                            Dim GeoRegression As New GeoRegCode()
                            GeoRegression.BuildGeoRegression(ProcIdNum, ControlDefs, Me)

                        Case 385
                            Dim TwoStageRegression As New Reporting.TwoStageRegression
                            TwoStageRegression.WriteReport(ProcIdNum, ControlDefs, Me)

                        Case 386
                            Dim ZinbReportWriter As New Reporting.ZinbReportWriter
                            ZinbReportWriter.GenerateReport(ProcIdNum, ControlDefs, Me)
                        Case 387
                            Dim CoincidenceReport As New Reporting.CoincidenceReport
                            CoincidenceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 388
                            Dim CoincidenceReport As New Reporting.CoincidenceReport
                            CoincidenceReport.BuildReport(ProcIdNum, ControlDefs, Me)
                        Case 389
                            ' ZIPcode is unqualified and used as its own local name, so inside
                            ' this Case the name refers to the new instance.
                            Dim ZIPcode As New ZIPcode
                            ZIPcode.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 390
                            Dim AnalysisReport As New Reporting.AnalysisReport
                            AnalysisReport.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 391
                            ' AnovaReport is declared again here. Each Case block scopes its own
                            ' locals, so the many AnovaReport declarations above do not clash with
                            ' this one.
                            Dim AnovaReport As New Reporting.AnovaReport

                            AnovaReport.RunAnalysis(Enums._FormType.ConditionalLogisticsRegTTEQ, _
                                ProcIdNum, ControlDefs, Me)
                        Case 392
                            Dim AnovaReport As New Reporting.AnovaReport

                            AnovaReport.RunAnalysis(Enums._FormType.OneWayDunnett, _
                                    ProcIdNum, ControlDefs, Me)

                        Case 393
                            ' DescTables11.BuildDescriptiveTable at id 393 and
                            ' DescTablesToDatabase.BuildTables at id 397 are separate types with
                            ' separate method names.
                            Dim DescTables As New DescTables11
                            DescTables.BuildDescriptiveTable(ProcIdNum, ControlDefs, Me)
                        Case 394
                            Dim FitReportWriter2 As New Reporting.FitReportWriter2
                            FitReportWriter2.RenderPlots(ProcIdNum, ControlDefs, Me)
                        Case 395
                            Dim DemingRegressionReport3 As New Reporting.DemingRegressionReport3
                            DemingRegressionReport3.LoadReport(ProcIdNum, ControlDefs, Me)
                        Case 396
                            Dim DemingRegressionReport2 As New Reporting.DemingRegressionReport2
                            DemingRegressionReport2.BuildReport(ProcIdNum, ControlDefs, Me)

                        Case 397
                            Dim DescTablesToDatabase As New DescTablesToDatabase
                            DescTablesToDatabase.BuildTables(ProcIdNum, ControlDefs, Me)

                        Case 398
                            Dim CircularCorr As New CircularCorr
                            CircularCorr.GenerateRoseReport(ProcIdNum, ControlDefs, Me)

                        Case 399
                            Dim ReferenceIntervals As New ReferenceIntervals
                            ReferenceIntervals.ComputeReferenceIntervals(ProcIdNum, ControlDefs, Me)

                        Case 400
                            ' TwoMeansGS (400) and TwoMeansGSa (401) are different types. The
                            ' first is called through ComputeDesign, and the second through
                            ' BuildDesignAndReport.
                            Dim TwoMeansGS As New TwoMeansGS
                            TwoMeansGS.ComputeDesign(ProcIdNum, ControlDefs, Me)

                        Case 401
                            Dim TwoMeansGSa As New TwoMeansGSa
                            TwoMeansGSa.BuildDesignAndReport(ProcIdNum, ControlDefs, Me)
                        Case 410
                            ' Case 410 follows 401, so ids 402 to 409 have no Case. TTestPairedSup
                            ' makes the same RunAnalysis call as TTestPairedEq and TTestPairedNI
                            ' at 312 and 313.
                            Dim TTestPairedSup As New TTestPairedSup
                            TTestPairedSup.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 411
                            ' TTest1NI, TTest1Sup and TTest1Eq, at ids 411 to 413, are separate
                            ' unqualified types. Each is called through RunAnalysis with the
                            ' shared arguments.
                            Dim TTest1NI As New TTest1NI
                            TTest1NI.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 412
                            Dim TTest1Sup As New TTest1Sup
                            TTest1Sup.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 413
                            Dim TTest1Eq As New TTest1Eq
                            TTest1Eq.RunAnalysis(ProcIdNum, ControlDefs, Me)

                        Case 414
                            ' AnalysisParameters.LoadPanel is the only call for id 414. As with
                            ' the other load-named methods, it is the whole of this id's dispatch.
                            Dim AnalysisParameters As New Reporting.AnalysisParameters
                            AnalysisParameters.LoadPanel(ProcIdNum, ControlDefs, Me)

                        Case 415
                            ' This body matches Case 145's exactly, as do the next two. A change
                            ' to this call for one of these ids has to be repeated in all four
                            ' Cases to keep them alike.
                            Dim ScatterPlotBuilder As New Reporting.ScatterPlotBuilder
                            ScatterPlotBuilder.CalculatePanelResults(ProcIdNum, ControlDefs, Me)

                        Case 416
                            Dim ScatterPlotBuilder As New Reporting.ScatterPlotBuilder
                            ScatterPlotBuilder.CalculatePanelResults(ProcIdNum, ControlDefs, Me)

                        Case 417
                            Dim ScatterPlotBuilder As New Reporting.ScatterPlotBuilder
                            ScatterPlotBuilder.CalculatePanelResults(ProcIdNum, ControlDefs, Me)

                        Case 418
                            Dim ProportionIntervalCalculator As New Reporting.ProportionIntervalCalculator
                            ProportionIntervalCalculator.Calculate(ProcIdNum, ControlDefs, Me)

                        Case 419
                            Dim ProportionIntervalCalculator As New Reporting.ProportionIntervalCalculator
                            ProportionIntervalCalculator.Calculate(ProcIdNum, ControlDefs, Me)

                        Case 420
                            Dim ProportionIntervalCalculator As New Reporting.ProportionIntervalCalculator
                            ProportionIntervalCalculator.Calculate(ProcIdNum, ControlDefs, Me)

                        Case 421
                            Dim ReportBuilder19 As New Reporting.ReportBuilder19
                            ReportBuilder19.LoadModelFromPanel(ProcIdNum, ControlDefs, Me)

                        Case 422
                            Dim ReportBuilder19 As New Reporting.ReportBuilder19
                            ReportBuilder19.LoadModelFromPanel(ProcIdNum, ControlDefs, Me)

                        Case 423
                            Dim ReportBuilder19 As New Reporting.ReportBuilder19
                            ReportBuilder19.LoadModelFromPanel(ProcIdNum, ControlDefs, Me)

                        Case 424
                            ' ClusRandMeansDatabase at id 424 is called through LoadReport.
                            ' ClusRandPropsDatabase and ClusRandRatesDatabase, at 425 and 426, are
                            ' called through RunReport.
                            Dim ClusRandMeans As New ClusRandMeansDatabase
                            ClusRandMeans.LoadReport(ProcIdNum, ControlDefs, Me)

                        Case 425
                            Dim ClusRandProps As New ClusRandPropsDatabase
                            ClusRandProps.RunReport(ProcIdNum, ControlDefs, Me)

                        Case 426
                            Dim ClusRandRates As New ClusRandRatesDatabase
                            ClusRandRates.RunReport(ProcIdNum, ControlDefs, Me)
                        Case 427
                            Dim BoxPlotDataBuilder As New Reporting.BoxPlotDataBuilder
                            BoxPlotDataBuilder.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 429
                            Dim BoxPlotDataBuilder As New Reporting.BoxPlotDataBuilder
                            BoxPlotDataBuilder.BuildModel(ProcIdNum, ControlDefs, Me)

                        Case 430
                            ' Case 430 is the last Case. Any id above 430 reaches no builder and
                            ' goes straight to the note step with both output flags False.
                            Dim BoxPlotDataBuilder As New Reporting.BoxPlotDataBuilder
                            BoxPlotDataBuilder.BuildModel(ProcIdNum, ControlDefs, Me)

                    End Select
                    Catch
                        ' Catch without a type takes any exception thrown by the chosen builder.
                        ' After ShowFatalError returns, control falls through to the note choice,
                        ' which reads SuppressAllOutput and NoVarOverlaps as the builder left
                        ' them. A failed run still gets exactly one note and the full teardown,
                        ' including ProcedureRunState back to 0.
                        Reporting.StringSplitter.ShowFatalError()
                    End Try

                    ' Branch order sets precedence: SuppressAllOutput wins over NoVarOverlaps.
                    ' CalculationsOnly decides whether pages are refreshed, and it alone chooses
                    ' between the last two branches. Exactly one note is appended per dispatch.
                    If (Reporting.ReportSettings.SuppressAllOutput = True) Then
                        ' Trace: SuppressAllOutput True with CalculationsOnly False refreshes the
                        ' pages, focuses the variable panel and then appends the note.
                        ' SuppressAllOutput True with CalculationsOnly True skips straight to the
                        ' note.
                        If (Reporting.ReportSettings.CalculationsOnly = False) Then
                            ' Pages are refreshed without the flag only when output is visible.
                            ' VariablePanels must have an entry at ProcIdNum for this Focus call.
                            Reporting.ReportPrinter.RefreshPageDisplay(False)
                            ' The same VariablePanels(ProcIdNum) lookup appears in the
                            ' normal-completion branch, so both branches depend on that entry. An
                            ' id with no Case still reaches one of them when CalculationsOnly is
                            ' False.
                            Reporting.ReportSettings.VariablePanels(ProcIdNum).Focus()
                        End If

                        ' The note is appended even when CalculationsOnly is True.
                        Reporting.NoteWriter.AppendNote(RichTextBox_Notes, Reporting.StringTable.GetString(337499))

                    ElseIf (Reporting.ReportSettings.NoVarOverlaps = True) Then
                        ' Reached only with SuppressAllOutput False and NoVarOverlaps True.
                        ' CalculationsOnly True skips the refresh here, but the note below is
                        ' still appended.
                        If (Reporting.ReportSettings.CalculationsOnly = False) Then
                            ' This is the only branch that passes True to RefreshPageDisplay, and
                            ' it leaves focus where it is.
                            Reporting.ReportPrinter.RefreshPageDisplay(True)
                        End If

                        ' Each branch appends a note from a different string-table id. Exactly one
                        ' of four notes follows each dispatch, so the note alone shows which
                        ' branch ran.
                        Reporting.NoteWriter.AppendNote(RichTextBox_Notes, Reporting.StringTable.GetString(337592))

                    ElseIf (Reporting.ReportSettings.CalculationsOnly = False) Then
                        ' Normal completion with visible output: refresh, focus this procedure's
                        ' variable panel, then add the note.
                        Reporting.ReportPrinter.RefreshPageDisplay(False)
                        ' With both output flags False, this branch also runs for every id that
                        ' has no Case. VariablePanels needs entries for those ids too whenever
                        ' CalculationsOnly is False.
                        Reporting.ReportSettings.VariablePanels(ProcIdNum).Focus()
                        ' All four notes go to RichTextBox_Notes on this form, after any page
                        ' refresh and focus change.
                        Reporting.NoteWriter.AppendNote(RichTextBox_Notes, Reporting.StringTable.GetString(337679))

                    Else
                        ' CalculationsOnly with neither flag set adds the note only, with no page
                        ' refresh or focus change.
                        Reporting.NoteWriter.AppendNote(RichTextBox_Notes, Reporting.StringTable.GetString(337833))
                    End If

                    ' Teardown order: end the log run, clear the busy state, re-enable the
                    ' controls, then return ProcedureRunState to 0. A new run also needs StopFlag
                    ' cleared, which happens after this block.
                    Reporting.ReportSettings.ProcedureLog.EndRun()

                    ' This method only clears the busy state. SetBusy(False) runs after EndRun and
                    ' before the controls are re-enabled.
                    Reporting.AppContext.ActiveDocument.MainForm.SetBusy(False)

                    ' This call differs from the earlier disabling call only in its second
                    ' argument, False then and True now. The third argument is True in both.
                    SetEnabledState(Me, True, True)

                    ' This overwrites a 2 written by a turned-away call during the run. After the
                    ' method returns, the state reads 0 either way, and that rejected call leaves
                    ' no trace in it.
                    Reporting.ReportSettings.ProcedureRunState = 0

                End If

                'Reset when analysis is complete
                Reporting.ReportSettings.ProcedureActive = False
                ' These resets run on every pass through this branch, including when
                ' ProcedureRunState was non-zero and nothing was dispatched. Both flags are False
                ' again before StopFlag is cleared.
                Reporting.ReportSettings.SuppressAllOutput = False
                ' When ProcedureRunState was 1 on entry, nothing was dispatched and
                ' ProcedureActive was never set True by this call, yet it is still set False just
                ' above. SuppressAllOutput and NoVarOverlaps are likewise cleared on that path.
                Reporting.ReportSettings.NoVarOverlaps = False

                'Then turn off the flag.
                StopFlag = False

            Else

                ' This call arrived while another run held StopFlag. The run already in progress
                ' is left alone, StopFlag stays set for it, and only the state is marked 2.
                Reporting.ReportSettings.ProcedureRunState = 2

            End If

        Else

            ' Reached only when IsLicensed is False and the status is not Unknown. A status
            ' without a Case here shows no message but still opens registration below.
            Select Case Reporting.ReportSettings.Licensing.LicenseStatus

                ' The message is MenuName and the formatted expiry date spliced between
                ' string-table entries. The caption is MenuName followed by another entry, the
                ' same one the Cancelled and Skipped cases use.
                Case Reporting.Edition.StatusCode.TimedOut

                    ' ExpirationDate is held as an OLE Automation date (a Double). FromOADate
                    ' converts it and throws ArgumentException for values outside the OLE date
                    ' range. ToShortDateString formats with the current culture.
                    MessageBox.Show(Reporting.StringTable.GetString(337876) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(337887) & _
                            DateTime.FromOADate(Reporting.ReportSettings.Licensing.ExpirationDate).ToShortDateString() & _
                            Reporting.StringTable.GetString(198807), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(337928), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

                ' As with TimedOut, FromOADate is called while the message string is built, so the
                ' date conversion happens before MessageBox.Show is reached.
                Case Reporting.Edition.StatusCode.Cancelled

                    ' Same layout as the TimedOut message; only the middle string differs.
                    MessageBox.Show(Reporting.StringTable.GetString(337876) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(337981) & _
                            DateTime.FromOADate(Reporting.ReportSettings.Licensing.ExpirationDate).ToShortDateString() & _
                            Reporting.StringTable.GetString(198807), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(337928), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

                ' Skipped is the third status whose message carries an expiry date. Its entry
                ' before the date differs from those of TimedOut and Cancelled.
                Case Reporting.Edition.StatusCode.Skipped

                    ' MessageBox.Show is modal, so the registration dialog below opens only after
                    ' the user dismisses this box. The same holds for every message in this
                    ' Select.
                    MessageBox.Show(Reporting.StringTable.GetString(337876) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(338038) & _
                            DateTime.FromOADate(Reporting.ReportSettings.Licensing.ExpirationDate).ToShortDateString() & _
                            Reporting.StringTable.GetString(198807), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(337928), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

                ' If LicenseNumber is numeric, CStr formats it with the current culture. Apart
                ' from the opening entry, this message and its caption use table entries not
                ' shared with the date messages.
                Case Reporting.Edition.StatusCode.Invalid

                    ' The Invalid message shows the licence number instead of an expiry date.
                    MessageBox.Show(Reporting.StringTable.GetString(337876) & CStr(Reporting.ReportSettings.LicenseNumber) & _
                            Reporting.StringTable.GetString(338103) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(338134), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(338161), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

                ' Corrupt starts with an opening entry of its own, unlike the four cases above,
                ' and it has its own caption entry.
                Case Reporting.Edition.StatusCode.Corrupt

                    ' The Corrupt and Busy messages carry no date, so FromOADate is not reached
                    ' for them.
                    MessageBox.Show(Reporting.StringTable.GetString(338210) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(338219), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(338320), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

                Case Reporting.Edition.StatusCode.Busy

                    ' The Busy message reuses the closing entry of the three date messages, but it
                    ' has its own opening and caption entries.
                    MessageBox.Show(Reporting.StringTable.GetString(338389) & Reporting.ReportSettings.MenuName & _
                            Reporting.StringTable.GetString(198807), _
                            Reporting.ReportSettings.MenuName & Reporting.StringTable.GetString(338480), MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

            End Select

            ' This is called for every status that reaches this branch, whether or not a message
            ' box was shown.
            Reporting.ProgressReporter.OpenDialog(Reporting.ProgressReporter.DialogKind.Registration, Me, Reporting.AppContext.ActiveDocument.RegistrationForm)

            ' Runs after OpenDialog returns. The registration form's licence details are refreshed
            ' whatever happened in the dialog.
            Reporting.AppContext.ActiveDocument.RegistrationForm.RefreshLicenseInfo()

        End If

    End Sub

End Class

End Namespace
