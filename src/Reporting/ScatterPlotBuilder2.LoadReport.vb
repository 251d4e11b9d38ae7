' Loads the settings for one censored-regression report from the cell records passed in, validates
' and derives the fit parameters, then builds the report. The records are stored in Plots, and
' fixed indices of Plots map to individual settings. The selected variables are collected in a
' fixed order into Factors: response, optional stress, the variables from Plots(4), optional
' group, optional interval, optional order. Once the variables are collected, the document is
' reset, the analysis is run, the censored regression is fitted, and the sections are rendered and
' written to the panel. Missing input, an analysis message or a runtime error each reset the
' cursor before the method returns.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder2

    ''' <summary>
    ''' NumRowsInFile is passed to ReadLabels, which fills Labels2; the messages and notes below
    ''' index into Labels2.
    ''' </summary>
    Friend Sub LoadReport(ByRef NumRowsInFile As Integer, ByRef temp1() As ReportTypes.CellRecord, ByRef PnlFrm As FENBEFEN.PanelFrm)

        Plots = temp1
        _panel = PnlFrm
        ReportPrinter.InitializeRuler(_reportTable.TitleRuler)

        PlotCanvas.InitializeLinePlot(LinePlotParams)

        ReDim _rowValues(6)
        ' The wait cursor is set here, and each exit label below sets it back to Default.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ReportSettings.RulerCounter = 0

        ReDim Categories(2)
        ReDim GroupNames(2)

        On Error GoTo ErrorHandler

        ValueTools.ReadLabels(NumRowsInFile, Labels2)

        ' The setting string is parsed into Percentiles, with bounds 1.0E-300 and 100.0 passed to
        ' the parser; the returned count drives the loop below.
        CensorSettings.NumPercentiles = StringSplitter.ParseNumberList(1, CStr(Plots(10).V(0)), CensorSettings.Percentiles, 1.0E-300, 100.0)

        For LastIndex = 1 To CensorSettings.NumPercentiles
            ' Scales percents to fractions; for example an entry of 95 becomes 0.95.
            CensorSettings.Percentiles(LastIndex) = CensorSettings.Percentiles(LastIndex) / 100.0
        Next

        FirstIndex = CInt(MathHelper.ReadDouble(Plots(17).V(0)))
        ValueFormatter.FindVarSetting(173, Plots, PercentFormat)
        ValueFormatter.FindVarSetting(18, Plots, DataName)
        ValueFormatter.FindVarSetting(128, Plots, FilePath)

        ' LastIndex is reused here as the selector and later as a loop counter. Values outside 0
        ' to 7 leave distribution and LogFlag unchanged.
        LastIndex = CInt(Plots(160).V(0))
        Select Case LastIndex
            Case 0
                CensorSettings.distribution = 4
                CensorSettings.LogFlag = 1
            Case 1
                CensorSettings.distribution = 5
                CensorSettings.LogFlag = 0
            Case 2
                CensorSettings.distribution = 7
                CensorSettings.LogFlag = 0
            Case 3
                CensorSettings.distribution = 6
                CensorSettings.LogFlag = 1
            Case 4
                CensorSettings.distribution = 1
                CensorSettings.LogFlag = 2
            Case 5
                CensorSettings.distribution = 2
                CensorSettings.LogFlag = 1
            Case 6
                CensorSettings.distribution = 3
                CensorSettings.LogFlag = 0
            Case 7
                CensorSettings.distribution = 8
                CensorSettings.LogFlag = 1
        End Select

        Coefficient = MathHelper.ReadDouble(Plots(2).V(0))
        CensorSettings.CFail = Trim(CStr(Plots(156).V(0)))
        CensorSettings.CRight = Trim(CStr(Plots(157).V(0)))
        CensorSettings.CLeft = Trim(CStr(Plots(158).V(0)))
        CensorSettings.CInterval = Trim(CStr(Plots(159).V(0)))
        CensorSettings.MinRelChange = MathHelper.ReadDouble(Plots(13).V(0))
        CensorSettings.MaxIters = CInt(MathHelper.ReadDouble(Plots(12).V(0)))
        CensorSettings.MP = MathHelper.ReadDouble(Plots(154).V(0))
        ' MP must lie in (0, 0.1]; a value of zero or below, or above 0.1, is replaced with 1e-6.
        If CensorSettings.MP <= 0 Then
            CensorSettings.MP = 0.000001
        ElseIf CensorSettings.MP > 0.1 Then
            CensorSettings.MP = 0.000001
        End If

        Density2 = CInt(Plots(66).V(0))
        Resolution = CInt(Plots(68).V(0))
        Quality = CInt(Plots(60).V(0))
        Orientation = CInt(Plots(59).V(0))
        AxisMode = CInt(Plots(61).V(0))
        ComputeMode = CInt(Plots(62).V(0))
        ExportFlag = CInt(Plots(70).V(0))
        BottomPad = CInt(Plots(63).V(0))
        TopPad = CInt(Plots(64).V(0))
        RightPad = CInt(Plots(65).V(0))
        SecondaryScatterMaker.TrendLine = CInt(Plots(126).V(0))
        SecondaryScatterMaker.ResidLine = CInt(Plots(127).V(0))
        LeftPad = CInt(Plots(16).V(0))

        CensorSettings.CLAlpha = MathHelper.ReadDouble(Plots(8).V(0))
        ' The note shows the confidence level; for example a CLAlpha of 0.05 gives 100 × 0.95 =
        ' 95.
        NoteText = Format((100.0 * (1.0 - CensorSettings.CLAlpha)), StringTable.GetString(896481))
        ColumnWidth = CInt(Plots(19).V(0))
        ' A setting of 1 maps to width 0; every other value maps to 2.
        If ColumnWidth = 1 Then
            ColumnWidth = 0
        Else
            ColumnWidth = 2
        End If

        If IsNumeric(Plots(153).V(0)) = True Then
            CensorSettings.Sts = CDbl(Plots(153).V(0))
        End If

        ' Lambda defaults to 1.0 when the setting is not numeric. Sts keeps its prior value in
        ' that case.
        If IsNumeric(Plots(152).V(0)) = True Then
            CensorSettings.Lambda = CDbl(Plots(152).V(0))
        Else
            CensorSettings.Lambda = 1.0
        End If


        ReDim InteractionFactors(1)
        ReDim Factors(4)
        MaxIterations = 0

        ' ReadVariables returns the count of parsed variables in its fourth argument. A count of
        ' zero means no response variable was chosen.
        CellWriter.ReadVariables(Plots(1).V(0), 0, 0, MaxIterations, InteractionFactors)

        If MaxIterations = 0 Then
            ReportHeader = Labels2(22)
            GoTo ShowMessage
        Else
            Factors(1) = InteractionFactors(1).Clone
            ' From here on, MaxIterations counts the entries filled in Factors, not iterations.
            MaxIterations = 1
            SeedValue = 0
            ' InteractionFactors is re-dimensioned before every read so stale entries from the
            ' previous read cannot be cloned.
            ReDim InteractionFactors(1)
            CellWriter.ReadVariables(Plots(15).V(0), 0, 0, SeedValue, InteractionFactors)

            If SeedValue > 0 Then

                ' Only the first stress variable is kept, even if several were parsed.
                SeedValue = 1
                CensorSettings.StressVar = InteractionFactors(1).Var.VarNo
                MaxIterations = MaxIterations + 1
                ReDim Preserve Factors(MaxIterations)
                Factors(MaxIterations) = InteractionFactors(1).Clone

                ColumnWriter.ResolveVariable(Factors(MaxIterations))
                ' Both stress constants are set only when Plots(9) is numeric.
                If IsNumeric(Plots(9).V(0)) = True Then
                    CensorSettings.StressA = CDbl(Plots(9).V(0))
                    CensorSettings.StressB = CDbl(Plots(41).V(0))
                End If

            Else
                CensorSettings.StressVar = 0
            End If


            ReplicateCount = 0
            ReDim InteractionFactors(1)
            CellWriter.ReadVariables(Plots(4).V(0), 0, 0, ReplicateCount, InteractionFactors)

            If ReplicateCount > 0 Then

                ' Factors is grown once to hold every variable from Plots(4) before the loop fills
                ' it.
                ReDim Preserve Factors(MaxIterations + ReplicateCount)

                For LastIndex = 1 To ReplicateCount
                    MaxIterations = MaxIterations + 1
                    Factors(MaxIterations) = InteractionFactors(LastIndex).Clone
                    ColumnWriter.ResolveVariable(Factors(MaxIterations))
                Next

            End If

            If CensorSettings.StressVar > 0 Then
                ' The stress variable counts as a predictor. Example: a stress variable plus 2
                ' others gives ReplicateCount 3, Nx1 4 and CaseCount 5.
                ReplicateCount = ReplicateCount + 1
            End If

            If ReplicateCount > 0 Then
                CensorSettings.Nx1 = ReplicateCount + 1
                CaseCount = CensorSettings.Nx1 + 1
            Else
                ' With no predictors at all, the fit cannot proceed, so a message is shown
                ' instead.
                ReportHeader = StringTable.GetString(831706)
                GoTo ShowMessage
            End If

            GroupCount = 0
            ReDim InteractionFactors(1)
            CellWriter.ReadVariables(Plots(3).V(0), 0, 0, GroupCount, InteractionFactors)

            If GroupCount > 0 Then
                MaxIterations = MaxIterations + 1
                ReDim Preserve Factors(MaxIterations)
                Factors(MaxIterations) = InteractionFactors(1).Clone
                SplitCount = InteractionFactors(1).Var.VarNo
                ' BinCount records the position of the group variable in Factors, while SplitCount
                ' holds its variable number.
                BinCount = MaxIterations
            Else
                BinCount = 0
                SplitCount = 0
            End If

            Lags = 0
            ReDim InteractionFactors(1)
            CellWriter.ReadVariables(Plots(155).V(0), 0, 0, Lags, InteractionFactors)

            If Lags > 0 Then
                MaxIterations = MaxIterations + 1
                ReDim Preserve Factors(MaxIterations)
                Factors(MaxIterations) = InteractionFactors(1).Clone
                CensorSettings.IntervalVar = InteractionFactors(1).Var.VarNo
            Else
                CensorSettings.IntervalVar = 0
            End If

            Degrees = 0
            ReDim InteractionFactors(1)
            CellWriter.ReadVariables(Plots(5).V(0), 0, 0, Degrees, InteractionFactors)

            If Degrees > 0 Then
                MaxIterations = MaxIterations + 1
                ReDim Preserve Factors(MaxIterations)
                Factors(MaxIterations) = InteractionFactors(1).Clone
                Order = InteractionFactors(1).Var.VarNo
            Else
                Order = 0
            End If

            ReDim _variableNames(MaxIterations)
            ReDim Values(MaxIterations)
            Dimension = 0

            ' Entries are read from index 1; index 0 of Factors, _variableNames and Values is not
            ' filled here.
            For LastIndex = 1 To MaxIterations
                _variableNames(LastIndex) = ColumnWriter.FormatFactor(Factors(LastIndex), LeftPad, 0)
                Values(LastIndex) = Factors(LastIndex).Var.Clone
                If Values(LastIndex).VarNo = SplitCount Then
                    ' The variable whose number equals SplitCount, the group variable, is treated
                    ' as text for the analysis.
                    Values(LastIndex).InternalType = FENBEFEN.Enums._InternalType.Text
                End If
                ' Dimension ends as the largest variable number among the selected factors.
                If Dimension < Factors(LastIndex).Var.VarNo Then Dimension = Factors(LastIndex).Var.VarNo
            Next

            EndColumn = 0
            StartColumn = 0

            ' The document must be reset and the rulers and titles set up before RunAnalysis
            ' writes to it.
            ReportPrinter.ResetDocument(_reportTable)
            ProgressReporter.DoEvents()
            InitializeRulers()
            SetPlotTitles()
            ProgressReporter.DoEvents()
            RunAnalysis()
            ' RunAnalysis reports a problem through ReportHeader; any non-empty text stops the
            ' report and shows it.
            If Len(ReportHeader) > 0 Then GoTo ShowMessage

            ProgressReporter.DoEvents()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(53))

            ReDim Weights(CensorSettings.Nx1)

            ' EndRow is passed as the row count for the fit.
            CensorSettings.N = EndRow

            ' The fit fills Matrix, Predictions, Residuals, Samples and Entries, which
            ' RenderSections then uses.
            WeibullEstimator.FitCensoredRegression(CensorSettings, Matrix, Predictions, Residuals, Samples, Entries)

            RenderSections()
            ProgressReporter.DoEvents()

            ReportPrinter.ReserveSectionSlots(0, StartRow, Sections, Labels2)
            _panel.WriteProcSettingsReport(1, _reportTable)
        End If
AllDone:

        ' Reached on success and, through Resume, after a handled error, so the page display is
        ' refreshed in both cases.
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrorHandler:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        ' After the fatal error is shown, execution resumes at AllDone to refresh the display and
        ' leave normally.
        StringSplitter.ShowFatalError()
        Resume AllDone
' The message path ends the method after the message box without refreshing the page display.
ShowMessage:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(ReportHeader, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
