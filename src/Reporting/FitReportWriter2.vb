' Fits a regression model and a second model built from initial settings against the same data,
' then writes a comparison report with tables and plots. RenderPlots reads a mode from Cells(45).
' Mode 0 fits 44 candidate models from a table of parameter pairs and keeps the one with the
' highest R2. Modes 1 and 2 fit one model from loaded settings. Each fit passes through the same
' chain of configuration, model text, data preparation, regression, nonlinear fitting, statistics
' and equation building, and a non-Nothing FormError after any step ends the run with a message.
' The helpers read the Cells field, which RenderPlots fills from its argument first, and turn
' error rows into messages through Names.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2


    ''' <summary>
    ''' Kept from the RenderPlots argument so the settings report can be written through it at the
    ''' end of the run.
    ''' </summary>
    Private _panelForm As FENBEFEN.PanelFrm
    ''' <summary>
    ''' Report state: its title ruler is reset at the start, its first section title is set before
    ''' the picture section, and it is passed whole to the picture writer and the settings report.
    ''' </summary>
    Private _report As ReportTypes.HeType
    ''' <summary>
    ''' Input cells taken from the RenderPlots argument. Entry 45 picks the fitting mode and entry
    ''' 67 holds the range text parsed in PrepareFitDataAndRange, so this must be set before any
    ''' helper runs.
    ''' </summary>
    Private Cells() As ReportTypes.CellRecord
    Private _rowValues() As Object
    ''' <summary>
    ''' Message table indexed by the error row that data preparation returns; the text becomes the
    ''' fit's FormError. It is also passed to section reservation and the picture writer.
    ''' </summary>
    Private Names() As String
    Private _sectionState As Integer
    ''' <summary>
    ''' Label resolved from the Y-transform symbol of each fitted model. In mode 0 it is overwritten
    ''' on every pass, so after the loop it holds the value for model 44.
    ''' </summary>
    Private _modelName As String
    Private Title As String
    ''' <summary>
    ''' Stores the cell array and form in fields, fits the model or models, writes every report
    ''' section and plot, and then refreshes the page. The normal end, a FormError stop and a
    ''' runtime error all pass through RetrunCond, which refreshes the page and restores the default
    ''' cursor.
    ''' </summary>
    Friend Sub RenderPlots( _
                           ByRef index As Integer, _
                           ByRef cellList() As ReportTypes.CellRecord, _
                           ByRef panelForm As FENBEFEN.PanelFrm)

        ' Upper bound of fits and initFits: 44 in search mode and 0 for a single model. It is also
        ' passed to the report and table writers.
        Dim lastModel As Integer
        Dim fits() As FitModels.CFitType
        Dim initFits() As FitModels.CFitType
        ' Index of the chosen model in fits and initFits. It stays 0 in single mode; in search
        ' mode 0 means no model has been chosen yet.
        Dim best As Integer
        Dim scaleValue As Double, xValue As Double, predictedValue As Double
        Dim errorText As String
        Dim modelNo As Integer
        Dim bestR2 As Double
        Dim residualCount As Integer
        Dim residual As Double
        ' Holds standardized residuals at indices 1 to residualCount for the normality
        ' probability.
        Dim quantiles() As Double
        Dim plotCount As Integer
        Dim plotFiles() As String
        Dim plotNo As Integer
        ' Starts empty so that Completed shows a message only when a step set a non-empty
        ' FormError.
        errorText = ""
        Cells = cellList
        _panelForm = panelForm

        ReportPrinter.InitializeRuler(_report.TitleRuler)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        LoadHeaderLabels()
        ' The handler is armed only after the ruler, counter and header setup, so a failure in
        ' those calls does not go to ErrorHandler.
        On Error GoTo ErrorHandler

        ' CInt converts the stored paragraph text; text that cannot be converted raises an error,
        ' which goes to ErrorHandler.
        Select Case CInt(Cells(45).ParagraphValues(0))


            Case 0 'Determining the Best Boolean Model
                lastModel = 44
                ReDim fits(lastModel)
                ReDim initFits(lastModel)
                ' firstParam and secondParam give the two parameter indices for each model number.
                ' Entries 1 to 8 pair k with 0. Entries 9 to 44 list every pair (i, j) with 1 <= i
                ' <= j <= 8 in row order, 8+7+...+1 = 36 pairs. For example, model 9 is (1,1),
                ' model 16 is (1,8), model 17 is (2,2) and model 44 is (8,8).
                Dim firstParam(44) As Integer
                Dim secondParam(44) As Integer
                firstParam(0) = 0
                firstParam(1) = 1
                firstParam(2) = 2
                firstParam(3) = 3
                firstParam(4) = 4
                firstParam(5) = 5
                firstParam(6) = 6
                firstParam(7) = 7
                firstParam(8) = 8
                firstParam(9) = 1
                firstParam(10) = 1
                firstParam(11) = 1
                firstParam(12) = 1
                firstParam(13) = 1
                firstParam(14) = 1
                firstParam(15) = 1
                firstParam(16) = 1
                firstParam(17) = 2
                firstParam(18) = 2
                firstParam(19) = 2
                firstParam(20) = 2
                firstParam(21) = 2
                firstParam(22) = 2
                firstParam(23) = 2
                firstParam(24) = 3
                firstParam(25) = 3
                firstParam(26) = 3
                firstParam(27) = 3
                firstParam(28) = 3
                firstParam(29) = 3
                firstParam(30) = 4
                firstParam(31) = 4
                firstParam(32) = 4
                firstParam(33) = 4
                firstParam(34) = 4
                firstParam(35) = 5
                firstParam(36) = 5
                firstParam(37) = 5
                firstParam(38) = 5
                firstParam(39) = 6
                firstParam(40) = 6
                firstParam(41) = 6
                firstParam(42) = 7
                firstParam(43) = 7
                firstParam(44) = 8
                secondParam(0) = 0
                secondParam(1) = 0
                secondParam(2) = 0
                secondParam(3) = 0
                secondParam(4) = 0
                secondParam(5) = 0
                secondParam(6) = 0
                secondParam(7) = 0
                secondParam(8) = 0
                secondParam(9) = 1
                secondParam(10) = 2
                secondParam(11) = 3
                secondParam(12) = 4
                secondParam(13) = 5
                secondParam(14) = 6
                secondParam(15) = 7
                secondParam(16) = 8
                secondParam(17) = 2
                secondParam(18) = 3
                secondParam(19) = 4
                secondParam(20) = 5
                secondParam(21) = 6
                secondParam(22) = 7
                secondParam(23) = 8
                secondParam(24) = 3
                secondParam(25) = 4
                secondParam(26) = 5
                secondParam(27) = 6
                secondParam(28) = 7
                secondParam(29) = 8
                secondParam(30) = 4
                secondParam(31) = 5
                secondParam(32) = 6
                secondParam(33) = 7
                secondParam(34) = 8
                secondParam(35) = 5
                secondParam(36) = 6
                secondParam(37) = 7
                secondParam(38) = 8
                secondParam(39) = 6
                secondParam(40) = 7
                secondParam(41) = 8
                secondParam(42) = 7
                secondParam(43) = 8
                secondParam(44) = 8
                best = 0
                bestR2 = 0
                ' The loop starts at 1, so fits(0) and initFits(0) are allocated but never fitted
                ' in this mode.
                For modelNo = 1 To lastModel
                    ' These fields are set before InitializeFitArrays and ConfigureFit so those
                    ' steps see the model number and parameter pair. Id 0 marks the fitted model
                    ' and Id 1 marks the initial one.
                    With fits(modelNo)
                        .FPT.ModelClass = 0
                        .ModelNo = modelNo
                        .iP1 = firstParam(modelNo)
                        .iP2 = secondParam(modelNo)
                        .Id = 0
                    End With
                    InitializeFitArrays(fits(modelNo))
                    ConfigureFit(fits(modelNo))
                    ' Each FormError check stops the whole search at the first failing model.
                    ' Nothing is reported for models already fitted; Completed shows the message.
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    BuildModelText(fits(modelNo))
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    ' Data preparation comes after the model text and before the regression, which
                    ' reads the transformed arrays it fills.
                    PrepareFitDataAndRange(fits(modelNo))
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    SolveRegression(fits(modelNo))
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    _modelName = ValueFormatter.ResolveLabel(0, fits(modelNo).FuncSym0(fits(modelNo).FPT.YTransNo), StringTable.GetString(341294), StringTable.GetString(925432))
                    SetPlotTitles(fits(modelNo))
                    ApplyParameterBounds(fits(modelNo))
                    FitNonlinearModel(fits(modelNo))
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    ' Statistics are computed from the fitted model's matrices into its own
                    ' correlation, standard-error and SSCP fields, after the nonlinear fit and
                    ' before the equation text is built.
                    CurveFitRoutines.ComputeStatisticsFromMatrix(fits(modelNo).FPT, _
                        fits(modelNo).Corr, _
                        fits(modelNo).FPT.CorrInv, _
                        fits(modelNo).Jacobian, _
                        fits(modelNo).StdErr, _
                        fits(modelNo).FPT.FixedBound, _
                        fits(modelNo).SSCP, _
                        fits(modelNo).T0)
                    ' BuildEquation runs twice. The Dbl 0 result in Mdl is saved to MdlHP, then
                    ' Dbl 2 rebuilds Mdl, so both forms are kept. Swapping the order would store
                    ' the Dbl 2 form in MdlHP.
                    fits(modelNo).Dbl = 0
                    BuildEquation(fits(modelNo))
                    fits(modelNo).MdlHP = fits(modelNo).Mdl
                    fits(modelNo).Dbl = 2
                    BuildEquation(fits(modelNo))
                    ' The initial model starts from InitializeFit rather than ConfigureFit. As
                    ' with the fitted model, Id is set before InitializeFitArrays.
                    initFits(modelNo).Id = 1
                    InitializeFitArrays(initFits(modelNo))
                    InitializeFit(initFits(modelNo))
                    If initFits(modelNo).FormError IsNot Nothing Then
                        errorText = initFits(modelNo).FormError
                        GoTo Completed
                    End If

                    BuildModelText(initFits(modelNo))
                    If initFits(modelNo).FormError IsNot Nothing Then
                        errorText = initFits(modelNo).FormError
                        GoTo Completed
                    End If

                    ' Needs the model text of both models already built. Its error is recorded on
                    ' fits, not on initFits, which is why fits is checked next.
                    CompareFits(fits(modelNo), _
                                initFits(modelNo))
                    If fits(modelNo).FormError IsNot Nothing Then
                        errorText = fits(modelNo).FormError
                        GoTo Completed
                    End If

                    SolveRegression(initFits(modelNo))
                    If initFits(modelNo).FormError IsNot Nothing Then
                        errorText = initFits(modelNo).FormError
                        GoTo Completed
                    End If

                    SetPlotTitles(initFits(modelNo))
                    ApplyParameterBounds(initFits(modelNo))
                    FitNonlinearModel(initFits(modelNo))
                    If initFits(modelNo).FormError IsNot Nothing Then
                        errorText = initFits(modelNo).FormError
                        GoTo Completed
                    End If

                    CurveFitRoutines.ComputeStatisticsFromMatrix(initFits(modelNo).FPT, _
                            initFits(modelNo).Corr, _
                            initFits(modelNo).FPT.CorrInv, _
                            initFits(modelNo).Jacobian, _
                            initFits(modelNo).StdErr, _
                            initFits(modelNo).FPT.FixedBound, _
                            initFits(modelNo).SSCP, _
                            initFits(modelNo).T0)
                    ' The equation is built once more with the current Dbl before the Dbl 0 / Dbl
                    ' 2 pair. That pair leaves MdlHP and Mdl set as for the fitted model.
                    BuildEquation(initFits(modelNo))
                    initFits(modelNo).Dbl = 0
                    BuildEquation(initFits(modelNo))
                    initFits(modelNo).MdlHP = initFits(modelNo).Mdl
                    initFits(modelNo).Dbl = 2
                    BuildEquation(initFits(modelNo))
                    ' R2 is 1 - SSError / CtotalSS; for example, SSError 20 and CtotalSS 80 give
                    ' 0.75. When CtotalSS is not positive, the reset leaves R2 at 0 and no
                    ' division happens.
                    fits(modelNo).R2 = 0
                    With fits(modelNo)
                        If .FPT.CtotalSS > 0 Then
                            fits(modelNo).R2 = 1 - .FPT.SSError / .FPT.CtotalSS
                        End If
                    End With
                    ' The first model always becomes best. Later models replace it only with a
                    ' strictly higher R2, so with R2 values 0.60, 0.75 and 0.75 the second model
                    ' wins the tie.
                    If best = 0 Then
                        best = modelNo
                        bestR2 = fits(modelNo).R2
                    Else
                        If fits(modelNo).R2 > bestR2 Then
                            best = modelNo
                            bestR2 = fits(modelNo).R2
                        End If
                    End If
                    ' Unlike fits, initFits R2 is not reset first, so with CtotalSS <= 0 it keeps
                    ' whatever value it already held.
                    With initFits(modelNo)
                        If .FPT.CtotalSS > 0 Then
                            initFits(modelNo).R2 = 1 - .FPT.SSError / .FPT.CtotalSS
                        End If
                    End With
                    ' Made for every candidate here. The same copy is made again for the chosen
                    ' model after the Select, so single-model mode also has it.
                    fits(modelNo).FPTs = initFits(modelNo).FPT.Clone
                    ' Residual pass: each observation is predicted through ComputeFitValues from
                    ' its raw X, and its standardized residual is collected.
                    residualCount = 0
                    ReDim quantiles(fits(modelNo).FPT.NumObs) 'To lessen the chance of reading unassigned values
                    For fits(modelNo).Row1 = 1 To fits(modelNo).FPT.NumObs
                        ComputeFitValues(fits(modelNo).XRaw(fits(modelNo).Row1), 50, fits(modelNo), xValue, predictedValue, scaleValue)

                        ' -1.7E+308 marks a missing value. The residual keeps that marker unless
                        ' the observed Y and the prediction are both present and the scale is
                        ' positive.
                        residual = -1.7E+308
                        If fits(modelNo).YTran(fits(modelNo).Row1) <> -1.7E+308 And predictedValue <> -1.7E+308 And scaleValue > 0 Then
                            residual = fits(modelNo).YTran(fits(modelNo).Row1) - predictedValue
                            residualCount = residualCount + 1
                            ' Only valid residuals are stored, so entries 1 to residualCount are
                            ' filled with no gaps. For example, residual 3 with scale 2 stores
                            ' 1.5.
                            quantiles(residualCount) = residual / scaleValue
                        End If
                    Next

                    Dim wilkW As Double = -1.7E+308
                    fits(modelNo).SWilkProb = -1.7E+308
                    Dim wilkFlag As Integer = 0
                    ' residualCount, not NumObs, tells ComputeWilkProb how many leading entries of
                    ' quantiles are filled.
                    Sampler.ComputeWilkProb(residualCount, quantiles, wilkW, fits(modelNo).SWilkProb, wilkFlag)
                Next modelNo
            ' Modes 1 and 2 fit one model at index 0, with settings from LoadFitSettings instead
            ' of the parameter table. This branch sets no ModelNo or parameter pair and runs no
            ' residual or normality-probability pass.
            Case 1, 2 'Single Boolean Model number
                lastModel = 0
                ReDim fits(lastModel)
                ReDim initFits(lastModel)
                best = 0
                fits(best).Id = 0
                InitializeFitArrays(fits(best))
                LoadFitSettings(fits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                BuildModelText(fits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                PrepareFitDataAndRange(fits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                SolveRegression(fits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                _modelName = ValueFormatter.ResolveLabel(0, fits(best).FuncSym0(fits(best).FPT.YTransNo), StringTable.GetString(341294), StringTable.GetString(925432))
                SetPlotTitles(fits(best))
                ApplyParameterBounds(fits(best))
                FitNonlinearModel(fits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                CurveFitRoutines.ComputeStatisticsFromMatrix(fits(best).FPT, _
                fits(best).Corr, _
                fits(best).FPT.CorrInv, _
                fits(best).Jacobian, _
                fits(best).StdErr, _
                fits(best).FPT.FixedBound, _
                fits(best).SSCP, _
                fits(best).T0)
                fits(best).Dbl = 0
                BuildEquation(fits(best))
                fits(best).MdlHP = fits(best).Mdl
                fits(best).Dbl = 2
                BuildEquation(fits(best))
                initFits(best).Id = 1
                InitializeFitArrays(initFits(best))
                InitializeFit(initFits(best))
                If initFits(best).FormError IsNot Nothing Then
                    errorText = initFits(best).FormError
                    GoTo Completed
                End If

                BuildModelText(initFits(best))
                If initFits(best).FormError IsNot Nothing Then
                    errorText = initFits(best).FormError
                    GoTo Completed
                End If

                CompareFits(fits(best), _
                            initFits(best))
                If fits(best).FormError IsNot Nothing Then
                    errorText = fits(best).FormError
                    GoTo Completed
                End If

                SolveRegression(initFits(best))
                If initFits(best).FormError IsNot Nothing Then
                    errorText = initFits(best).FormError
                    GoTo Completed
                End If

                SetPlotTitles(initFits(best))
                ApplyParameterBounds(initFits(best))
                FitNonlinearModel(initFits(best))
                If initFits(best).FormError IsNot Nothing Then
                    errorText = initFits(best).FormError
                    GoTo Completed
                End If

                CurveFitRoutines.ComputeStatisticsFromMatrix(initFits(best).FPT, _
                                initFits(best).Corr, _
                                initFits(best).FPT.CorrInv, _
                                initFits(best).Jacobian, _
                                initFits(best).StdErr, _
                                initFits(best).FPT.FixedBound, _
                                initFits(best).SSCP, _
                                initFits(best).T0)
                initFits(best).Dbl = 0
                BuildEquation(initFits(best))
                initFits(best).MdlHP = initFits(best).Mdl
                initFits(best).Dbl = 2
                BuildEquation(initFits(best))
                ' Same R2 formula, but neither value is reset first, so with CtotalSS <= 0 each
                ' keeps its prior value.
                If fits(best).FPT.CtotalSS > 0 Then fits(best).R2 = 1 - fits(best).FPT.SSError / fits(best).FPT.CtotalSS
                If initFits(best).FPT.CtotalSS > 0 Then initFits(best).R2 = 1 - initFits(best).FPT.SSError / initFits(best).FPT.CtotalSS

        End Select
        'Comparison of the best model with the initial model
        WriteFitReport(lastModel, fits(best), initFits(best))
        ' Only the table writer receives every fit; the other writers see just the chosen pair.
        WriteFitTable(lastModel, best, fits, initFits)

        WriteSummary(fits(best), initFits(best))

        WriteIterationTable(fits(best))
        WriteIterationTable(initFits(best))
        'Setting the differences
        WriteFitReport(fits(best), initFits(best))
        ' The fit report and fit summary are written in both directions, each model against the
        ' other.
        WriteFitReport(initFits(best), fits(best))

        WriteFitSummary(fits(best), initFits(best))
        WriteFitSummary(initFits(best), fits(best))

        ' Repeats the copy for the chosen model, which single-model mode never made.
        ' RunNormalityTest follows it.
        fits(best).FPTs = initFits(best).FPT.Clone

        RunNormalityTest(fits(best), initFits(best))

        WritePercentileTable(fits(best), initFits(best))

        WriteAnovaTable(fits(best))
        WriteAnovaTable(initFits(best))

        WriteCorrelationTable(fits(best))
        WriteCorrelationTable(initFits(best))

        WriteResiduals(fits(best), initFits(best))
        StoreDiagnostics(fits(best))

        ' The best model's raw and residual plots use index 0 and an empty label. The initial
        ' model's plots below use index 1 and the best model's transformed-Y label.
        PrepareRawPlot(0, 124, 125, fits(best), "")
        ShowResidualPlot(0, 128, 129, fits(best), "")
        PrepareTransformedPlot(68, 69, fits(best))
        PlotResiduals(72, 73, fits(best))

        PrepareRawPlot(1, 108, 109, initFits(best), fits(best).FPT.LabTranY)
        ShowResidualPlot(1, 128, 129, initFits(best), fits(best).FPT.LabTranY)

        ' Taken after the six plot calls above, from the NumPlots of both models.
        plotCount = fits(best).FPT.NumPlots + initFits(best).FPT.NumPlots
        ' Slots start at 1. The two slots past the combined count receive the files appended after
        ' the counter reset below.
        ReDim plotFiles(plotCount + 2)
        'Copy All Plot Files
        'Copying first those of the best model
        For plotNo = 1 To fits(best).FPT.NumPlots
            plotFiles(plotNo) = fits(best).WmfName(plotNo)
        Next plotNo
        'Then copy for the init model
        For plotNo = 1 To initFits(best).FPT.NumPlots
            ' The initial model's files follow the best model's, offset by its NumPlots. For
            ' example, 3 and 2 plots fill slots 1-3 and then 4-5.
            plotFiles(plotNo + fits(best).FPT.NumPlots) = initFits(best).WmfName(plotNo)
        Next plotNo

        ' Those files are already copied, so after the counter restarts, the loop below copies
        ' only files added by the next two plots and appends them from plotCount + 1.
        fits(best).FPT.NumPlots = 0 'So the number of plots is zero

        ShowTransformedResidualPlot(76, 77, fits(best))
        ShowSpreadLocationPlot(92, 93, fits(best))

        For plotNo = 1 To fits(best).FPT.NumPlots
            plotCount = plotCount + 1
            plotFiles(plotCount) = fits(best).WmfName(plotNo)
        Next plotNo

        'Update sections when the option to save sections is used.

        ReportPrinter.ReserveSectionSlots(fits(best).StoreFlag, fits(best).SectionCount, fits(best).SectionList, Names)

        ' With no plot files, no ruler or picture section is written.
        If plotCount > 0 Then
            _report.FirstSectionTitle = 1
            ' Only rulers(1) is configured; element 0 keeps its default value.
            Dim rulers(1) As ReportTypes.RulerType
            ReportPrinter.SetRulerSixTabStops(rulers(1), 7, 0.5, 2, 3, 4.1, 4.9, 5.75, 6.6, 0, 0, 0, 3, 0, 0, 0)

            ReportPrinter.WritePictureSection(plotCount, StringTable.GetString(812138), 17, 18, 1, plotFiles, fits(best).SectionCount, Names, rulers, fits(best).SectionList, _report)
        End If

        ' The initial model's section slots are reserved after the picture section; the best
        ' model's slots were reserved before it.
        ReportPrinter.ReserveSectionSlots(initFits(best).StoreFlag, initFits(best).SectionCount, initFits(best).SectionList, Names)

        ' The settings report is written last, through the form saved at entry.
        _panelForm.WriteProcSettingsReport(1, _report)

' Shared exit, reached from the normal end, from Completed and from the error handler.
RetrunCond:
        ReportPrinter.RefreshPageDisplay(True)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
ErrorHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state and continues at RetrunCond, so the page is still
        ' refreshed after the fatal error is shown.
        Resume RetrunCond

' Reached by GoTo when a step sets FormError. It restores the cursor, shows any message and
' rejoins the shared exit.
Completed:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' A FormError that is an empty string still stops the run but shows no message.
        If Len(errorText) > 0 Then
            MsgBox(errorText)
        End If
        GoTo RetrunCond

    End Sub
    ''' <summary>
    ''' Fills the fit's raw, transformed, predicted and residual arrays from FPT and Vt, then parses
    ''' the time range from Cells(67). values is scratch space sized 0 to SheetColumnCount. A
    ''' positive errorRow becomes FormError through Names.
    ''' </summary>
    Private Sub PrepareFitDataAndRange(ByRef fit As FitModels.CFitType)
        'quick check for no time data for reexpressing data
        Dim errorRow As Integer
        Dim values(ReportSettings.SheetColumnCount) As Object
        CurveFitRoutines.PrepareFitData(fit.FPT, fit.Vt, values, fit.ResidTran, fit.PredVal, fit.XPwr, fit.ResidRaw, fit.XTran, fit.YTran, fit.XRaw, fit.YRaw, errorRow)
        ' Text that is blank or only spaces is replaced with a default string and written back
        ' into Cells, so later reads see it.
        If Len(Trim(Cells(67).ParagraphValues(0))) = 0 Then
            Cells(67).ParagraphValues(0) = StringTable.GetString(638470)
        End If

        ' ParseRangeSpec writes XTranMax, NumTimes and Time. Because the error check comes after
        ' it, it runs even when PrepareFitData has already reported a row.
        SpecParser.ParseRangeSpec( _
            Cells(67).ParagraphValues(0), _
            fit.FPT.XTranMax, _
            fit.NumTimes, _
            fit.Time)

        ' errorRow 0 means success. A positive row selects its message from Names, which the
        ' caller then sees as a non-Nothing FormError.
        If errorRow > 0 Then
            fit.FormError = Names(errorRow)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs the class's PrepareFitData overload that takes both models and an error row. Any
    ''' positive row becomes fit.FormError, never initFit's, and RenderPlots checks it right after
    ''' the call.
    ''' </summary>
    Private Sub CompareFits(ByRef fit As FitModels.CFitType, ByRef initFit As FitModels.CFitType)
        Dim errorRow As Integer
        Dim values(ReportSettings.SheetColumnCount) As Object
        'Calculator for the residuals
        PrepareFitData(fit, _
                initFit, _
                errorRow)
        If errorRow > 0 Then
            fit.FormError = Names(errorRow)
            Exit Sub
        End If
    End Sub


End Class
End Namespace
