' Runs one report for this model class. It copies the dialog's cell records and panel into shared
' fields, reads model orders, flags and options from fixed cell positions, and then calls the
' estimation and output steps in a fixed order. Those steps talk to each other through the class's
' shared fields. Each checked step reports failure by leaving ErrorMessage non-empty, which sends
' control to a message box and ends the run. At the end, fitted values, limits and residuals are
' written back to storage columns named from the dependent variable's label.
Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11

    ''' <summary>
    ''' Only records and panelForm are used; they are kept in DataRows and Panel so the later steps,
    ''' which take no parameters, can reach them.
    ''' </summary>
    Friend Sub Execute(ByRef index As Integer, ByRef records As Reporting.ReportTypes.CellRecord(), ByRef panelForm As PanelFrm)
        '=============================================
        'This is the top of the chain of procedures
        'that generates a report.
        '=============================================

        DataRows = records
        Panel = panelForm

        Reporting.ReportPrinter.InitializeRuler(ReportWriterRange.TitleRuler)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'Initialize
        Reporting.ReportSettings.RulerCounter = 0

        ReDim ParameterNames(1)
        ReDim ColumnLabels(4)

        ' From here on, any runtime error, such as cell text that CInt cannot convert, jumps to
        ' L1. L1 shows a fatal error and resumes at L0, so the cursor is still reset and the page
        ' redrawn.
        On Error GoTo L1

        LoadStrings()

        ' Cell values are taken by fixed position in DataRows. Flags are converted directly with
        ' CInt, while orders and numeric options pass through VariableFromTextbox first.
        UseLogScale = CInt(DataRows(2).ParagraphValues(0))
        MissingChoice = CInt(DataRows(30).ParagraphValues(0))
        ArOrder = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(5).ParagraphValues(0)))
        Differencing = CInt(DataRows(6).ParagraphValues(0))
        SeasonalArOrder = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(7).ParagraphValues(0)))
        MaOrder = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(8).ParagraphValues(0)))
        SeasonalDifferencing = CInt(DataRows(9).ParagraphValues(0))
        SeasonalMaOrder = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(10).ParagraphValues(0)))
        HasCurrentMean = CInt(DataRows(3).ParagraphValues(0))
        HasDriftTerm = CInt(DataRows(4).ParagraphValues(0))

        ' The seasonal length and period are read only when MaOrder, SeasonalDifferencing and
        ' SeasonalMaOrder add up to a non-zero value. For example, values 0, 0, 0 set all three
        ' seasonal fields to zero and leave cells 11 and 12 unread.
        If MaOrder + SeasonalDifferencing + SeasonalMaOrder = 0 Then
            SeasonalLength = 0
            SeasonalOrder = 0
            SeasonalPeriod = 0
        Else
            SeasonalLength = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(11).ParagraphValues(0)))
            SeasonalOrder = SeasonalLength
            SeasonalPeriod = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(12).ParagraphValues(0)))
        End If

        SeasonalStart = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(13).ParagraphValues(0)))
        ForecastHorizon = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(18).ParagraphValues(0)))
        InitialLevel = CInt(Reporting.MathHelper.VariableFromTextbox(DataRows(14).ParagraphValues(0)))
        Tolerance = Reporting.MathHelper.VariableFromTextbox(DataRows(15).ParagraphValues(0))
        Damping = Reporting.MathHelper.VariableFromTextbox(DataRows(16).ParagraphValues(0))
        Alpha = Reporting.MathHelper.VariableFromTextbox(DataRows(19).ParagraphValues(0))
        CalendarFlag = CInt(DataRows(20).ParagraphValues(0))
        ExogenousFlag = CInt(DataRows(43).ParagraphValues(0))
        ShowExtended = CInt(DataRows(17).ParagraphValues(0))
        ForecastFlag = CInt(DataRows(44).ParagraphValues(0))
        OutlierFlag = CInt(DataRows(45).ParagraphValues(0))
        InterventionFlag = CInt(DataRows(46).ParagraphValues(0))
        SeasonalFlag = CInt(DataRows(47).ParagraphValues(0))
        PictureSizeMode = CInt(DataRows(48).ParagraphValues(0))
        LagCount2 = CInt(DataRows(49).ParagraphValues(0))

        'Get dependent variable
        Reporting.CellWriter.VariablesFromTextbox(DataRows(1).ParagraphValues(0), 0, 0, VariableCount, Factors)

        ' Factors is read from index 1, so the first parsed variable is the dependent series, and
        ' its number selects the data counted below.
        VariableNumber = Factors(1).Var.VarNo

        ModelLabel2 = Reporting.ColumnWriter.FormatFactor(Factors(1), LagCount2, 0)

        ' BaseLabel keeps the label before the log and mean wording is added, and it alone names
        ' the stored columns at the end.
        BaseLabel = ModelLabel2

        If UseLogScale = 1 Then
            ModelLabel2 = Reporting.StringTable.GetString(907872) & ModelLabel2 & Reporting.StringTable.GetString(36888)
        End If

        ' Drift takes precedence over a current mean: when both flags are 1, only the drift suffix
        ' is appended.
        If HasDriftTerm = 1 Then
            ModelLabel2 &= Reporting.StringTable.GetString(907885)
        ElseIf HasCurrentMean = 1 Then
            ModelLabel2 &= Reporting.StringTable.GetString(907898)
        End If

        Reporting.ProgressReporter.DoEvents()

        ' Cells 74 to 77 also name the storage columns used at the end. Here the first value
        ' parsed from each is summed into TotalOrder, which later sizes the section slots reserved
        ' in the report.
        NonSeasonalArOrder = Reporting.SpecParser.ReadFirstValue(0, DataRows(74).ParagraphValues(0))
        NonSeasonalDiffOrder = Reporting.SpecParser.ReadFirstValue(0, DataRows(75).ParagraphValues(0))
        NonSeasonalMaOrder = Reporting.SpecParser.ReadFirstValue(0, DataRows(76).ParagraphValues(0))
        SeasonalDiffOrder = Reporting.SpecParser.ReadFirstValue(0, DataRows(77).ParagraphValues(0))
        TotalOrder = NonSeasonalArOrder + NonSeasonalDiffOrder + NonSeasonalMaOrder + SeasonalDiffOrder

        Reporting.ProgressReporter.DoEvents()

        ReDim ModelValues(VariableCount)
        ModelValues(1) = Factors(1).Var

        ParameterIndex = Reporting.CellWriter.GetCount()
        SampleSize = Reporting.CellWriter.CountObservations(VariableNumber, ParameterIndex)

        ' The cell value is remapped: 1 becomes 0 and any other value becomes 2. The result picks
        ' the warning wording when WarningCode is 0.
        DefaultIndex = CInt(DataRows(50).ParagraphValues(0))
        If DefaultIndex = 1 Then
            DefaultIndex = 0
        Else
            DefaultIndex = 2
        End If

        WarningCode = CInt(DataRows(78).ParagraphValues(0))
        Select Case WarningCode
            Case 0
                If DefaultIndex = 2 Then
                    WarningText = Reporting.StringTable.GetString(180486)
                Else
                    WarningText = Reporting.StringTable.GetString(2549)
                End If
            Case 1
                WarningText = New String("#"c, 10) & Reporting.StringTable.GetString(5586)
            Case Else
                ' Codes above 1 append WarningCode minus one zeros, so a code of 3 adds two.
                WarningText = New String("#"c, 10) & Reporting.StringTable.GetString(248804) & New String("0"c, WarningCode - 1)
        End Select

        ' The document, rulers and title are set up before any series work, so the title is
        ' already in place when a later step fails.
        Reporting.ReportPrinter.ResetDocument(ReportWriterRange)
        ConfigureRulers()
        SetTitleFields()

        Reporting.ProgressReporter.DoEvents()
        InitializeSeries()
        ' A non-empty ErrorMessage after a checked step skips all remaining output and column
        ' storage.
        If Len(ErrorMessage) > 0 Then GoTo L2

        'Is the series long enough?
        Reporting.ProgressReporter.DoEvents()
        ' DataLength is set by InitializeSeries. A series shorter than five points stops the run
        ' with a fixed message.
        If DataLength < 5 Then
            ErrorMessage = Reporting.StringTable.GetString(822747)
            GoTo L2
        End If

        ' The trend is estimated first, then the series is restored and differenced. Of these
        ' three steps, only differencing is followed by an error check.
        EstimateTrend()
        Reporting.ProgressReporter.DoEvents()
        RestoreSeries()
        Reporting.ProgressReporter.DoEvents()
        DifferenceSeries()
        If Len(ErrorMessage) > 0 Then GoTo L2

        Reporting.ProgressReporter.DoEvents()
        InitializeModel()
        If Len(ErrorMessage) > 0 Then GoTo L2

        Reporting.ProgressReporter.DoEvents()
        ' Optional tables follow the option flags: CalendarFlag and ExogenousFlag must equal 1,
        ' while the later flags act on any non-zero value.
        If CalendarFlag = 1 Then
            WriteCandidateModelTable()
        End If
        WriteSummary()
        Reporting.ProgressReporter.DoEvents()
        WriteComparisonTable()
        Reporting.ProgressReporter.DoEvents()
        If ExogenousFlag = 1 Then
            BuildMatrixTable()
        End If

        Reporting.ProgressReporter.DoEvents()
        EstimateModel()
        If Len(ErrorMessage) > 0 Then GoTo L2

        Reporting.ProgressReporter.DoEvents()
        ComputeAutocorrelation()
        Reporting.ProgressReporter.DoEvents()
        SetStartIndex()
        Reporting.ProgressReporter.DoEvents()
        If ShowExtended <> 0 Then
            WriteResultsTable()
        End If

        Reporting.ProgressReporter.DoEvents()
        If ForecastFlag <> 0 Then
            RenderResidualPlot()
            If Len(ErrorMessage) > 0 Then GoTo L2
        End If

        Reporting.ProgressReporter.DoEvents()
        WriteSectionOne()
        If OutlierFlag <> 0 Then
            WriteForecastTable()
        End If
        If InterventionFlag <> 0 Then
            RenderSeriesPlot()
            If Len(ErrorMessage) > 0 Then GoTo L2
            Reporting.ProgressReporter.DoEvents()
            WriteSectionTwo()
            Reporting.ProgressReporter.DoEvents()
        End If
        If SeasonalFlag <> 0 Then
            WriteResidualTable()
        End If

        Reporting.ProgressReporter.DoEvents()
        ' The storage columns of cells 74 to 77: the fitted values and forecasts, their lower and
        ' upper limits, and the residuals.
        Reporting.SeriesSteps.StoreColumn(DataRows(74).ParagraphValues(0), BaseLabel & "_Forecast", Forecasts, 1, TotalLength)
        Reporting.SeriesSteps.StoreColumn(DataRows(75).ParagraphValues(0), BaseLabel & "_Lower", LowerBoundSeries, 1, TotalLength)
        Reporting.SeriesSteps.StoreColumn(DataRows(76).ParagraphValues(0), BaseLabel & "_Upper", UpperBoundSeries, 1, TotalLength)
        ' Residuals are stored for SampleSize rows, while the three series above are stored for
        ' TotalLength rows.
        Reporting.SeriesSteps.StoreColumn(DataRows(77).ParagraphValues(0), BaseLabel & "_Residual", Residuals, 1, SampleSize)
        Reporting.ReportPrinter.ReserveSectionSlots(TotalOrder, RulerWidth, SectionList, _labels)
        Panel.WriteProcSettingsReport(1, ReportWriterRange)

' Both normal completion and the L1 handler end here, refreshing the page and then restoring the
' default cursor.
L0:
        Reporting.ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

L1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Reporting.StringSplitter.ShowFatalError()
        ' Resume L0 clears the error state and rejoins the normal exit path.
        Resume L0

' This label is reached only through GoTo from the checks above. It shows ErrorMessage and returns
' without calling RefreshPageDisplay.
L2:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(ErrorMessage, MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Loads a fixed table message into ErrorMessage. A step that calls this makes the next Len
    ''' check in Execute send control to L2.
    ''' </summary>
    Private Sub SetDefaultError()
        ErrorMessage = Reporting.StringTable.GetString(907909)
    End Sub

End Class
End Namespace
