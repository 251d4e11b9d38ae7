Namespace Reporting
Partial Friend NotInheritable Class ZinbReportWriter

    ''' <summary>The rulers of the report's tables.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(_rulers, 14)
    End Sub

    ''' <summary>Fits the full model on the rows of the count part and of the zero part.</summary>
    Private Sub FitModel(ByRef summary As FENBEFEN.ZINBRegSumType, ByRef subModel As FENBEFEN.ZINBSubModelType)
        FitSubModel(summary, subModel, ResultRows, _auxiliaryRecords, _panelForm)
    End Sub

    ''' <summary>
    ''' The design row of every record of both parts: Predictions(i) is term i of its model, the
    ''' product of the term's numeric values (Coefficients) and category contrasts (Indices).
    ''' </summary>
    Private Sub FillDesignRows(ByRef summary As FENBEFEN.ZINBRegSumType, ByRef countRows() As RegressionParams, ByRef zeroRows() As RegressionParams)
        FillDesignRows(summary.Mdl(0), countRows)
        FillDesignRows(summary.Mdl(1), zeroRows)
    End Sub

    Private Sub FillDesignRows(ByRef model As CategoryModels.MdlModelType, ByRef records() As RegressionParams)
        Dim u As Double
        Dim k As Integer
        For m As Integer = 1 To model.NumRows.Total
            ReDim records(m).Predictions(model.NumXs)
            For i As Integer = 1 To model.NumXs
                u = 1
                For j As Integer = 1 To model.df(i).NumVars
                    k = model.df(i).VarId(j)
                    If model.Vars(k).NumLevels <= 1 Then
                        u *= records(m).Coefficients(k + model.Intercept)
                    Else
                        u *= model.Vars(k).Contrast(model.df(i).Lvl(j), records(m).Indices(k - model.NumNXVars))
                    End If
                Next j
                records(m).Predictions(i) = u
            Next i
        Next m
    End Sub

    ''' <summary>hessInv(0..n, 0..n) becomes the inverse of hess(0..n, 0..n); index 0 is the dispersion.</summary>
    Private Sub InvertInformationMatrix(ByVal n As Integer, ByRef hess(,) As Double, ByRef hessInv(,) As Double)
        Dim work(n + 1, n + 1) As Double
        Dim determinant As Double
        For i As Integer = 0 To n
            For j As Integer = 0 To n
                work(i + 1, j + 1) = hess(i, j)
            Next j
        Next i
        MatrixPrinter.InvertMatrixInPlace(work, n + 1, determinant, ReportSettings.Epsilon)
        ReDim hessInv(n, n)
        For i As Integer = 0 To n
            For j As Integer = 0 To n
                hessInv(i, j) = work(i + 1, j + 1)
            Next j
        Next i
    End Sub

    ''' <summary>Opens a section: its entry in the section list, the title block and the title.</summary>
    Private Sub OpenSection(ByVal id As Integer, ByVal title As String, ByRef ruler As ReportTypes.RulerType)
        ReportPrinter.AddSectionEntry(id, id, _sectionCount, _sectionLists)
        Report.FirstSectionTitle = 1
        Report.TitleRuler = _rulers(9)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(ruler, Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        ReportPrinter.WriteSectionTitle(title, 0, Report)
        ReportPrinter.WriteBlankLine(Report)
        ReportPrinter.ApplyFormatting(Report, 0, 0)
    End Sub

    ''' <summary>The run summary: the variables, the rows, the share of zeros, the iterations and the log likelihood.</summary>
    Private Sub WriteModelSummary(ByRef d As FENBEFEN.ZINBRegSumType, ByRef m As FENBEFEN.ZINBSubModelType)
        ReportSettings.PageLayout.OutputWidth = 10
        OpenSection(5, _labels(5), _rulers(2))
        ReportPrinter.WriteCells(StringTable.GetString(812119), 0, d.Mdl(0).YName, 0, StringTable.GetString(898254), 0, d.Mdl(0).NumRows.Total, 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(569377), 0, d.Mdl(0).FName, 0, StringTable.GetString(809744), 0, m.Iterations, 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(m.LogLike, NumberFormats(6)), CellSpacing, StringTable.GetString(959166), 0, d.MaxIterations, 0, Report)
        ReportPrinter.WriteCells(_labels(18), 0, ValueFormatter.FormatValue(d.PcntZero, NumberFormats(7)), CellSpacing, Report)
        ReportPrinter.WriteSectionBreaks(Report)
    End Sub

    ''' <summary>The dispersion and fit of the model: Pearson chi-square and its ratio, AIC and the log likelihoods.</summary>
    Private Sub WriteReport(ByRef d As FENBEFEN.ZINBRegSumType, ByRef m As FENBEFEN.ZINBSubModelType)
        ReportSettings.PageLayout.OutputWidth = 8
        OpenSection(10, _labels(10), _rulers(2))
        ReportPrinter.WriteRow(_labels(10), 0, ValueFormatter.FormatValue(d.Pearson, NumberFormats(6)), CellSpacing, ValueFormatter.FormatValue(d.DevP, NumberFormats(6)), CellSpacing, ValueFormatter.FormatValue(m.AIC1, NumberFormats(6)), CellSpacing, ValueFormatter.FormatValue(d.LogLike0, NumberFormats(6)), CellSpacing, Report)
        ReportPrinter.WriteSectionBreaks(Report)
    End Sub

    ''' <summary>One line per row: the response, the fitted count, the residual and its variance.</summary>
    Private Sub WriteObservationRows(ByRef d As FENBEFEN.ZINBRegSumType)
        If d.Mdl(0).NumRows.Total > ReportSettings.MaxRows Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 4 + d.Mdl(0).NumRows.Total
        _linesOnPage = 0
        For row As Integer = 1 To d.Mdl(0).NumRows.Total
            If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
            If _linesOnPage = 0 Then
                OpenSection(8, _labels(8), _rulers(9))
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, d.Mdl(0).YName, 0, StringTable.GetString(1341745), 0, StringTable.GetString(1341760), 0, StringTable.GetString(1327717), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            _linesOnPage += 1
            With ResultRows(row)
                ReportPrinter.WriteRow(.Status, 0, ValueFormatter.FormatValue(.Tolerance, NumberFormats(7)), CellSpacing, ValueFormatter.FormatValue(.Median, NumberFormats(9)), CellSpacing, ValueFormatter.FormatValue(.Residual, NumberFormats(9)), CellSpacing, ValueFormatter.FormatValue(.Variance, NumberFormats(9)), CellSpacing, Report)
            End With
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
        Next row
        ReportPrinter.WriteSectionBreaks(Report)
    End Sub

    ''' <summary>
    ''' A residual plot: kinds 6 and 7 against term term of the count or zero part, 5 and 8 the
    ''' same for the second fit, 3 against the fitted count, 4 against the row, 1 against the
    ''' response. The settings come from the panel rows style and edit; each plot is counted in
    ''' _iterationLimit.
    ''' </summary>
    Private Sub BuildPlot(ByRef d As FENBEFEN.ZINBRegSumType, ByRef m As FENBEFEN.ZINBSubModelType, ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal section As Integer)
        Dim plot As ScatterPlots.SpInParmsType
        Dim count As Integer = d.Mdl(0).NumRows.Total
        Dim points(count) As ScatterPlots.PlotArrayType
        Dim part As Integer = If(kind = 7 OrElse kind = 8, 1, 0)
        Dim records() As RegressionParams = If(part = 0, ResultRows, _auxiliaryRecords)
        plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        plot.EditInteractive = CInt(_termArray(edit).ParagraphValues(0))
        plot.PlotSubType = _termArray(style).PlotSubType
        plot.ShowRadiusPct = _termArray(style).ShowRadiusPct
        plot.ShowAlpha = _termArray(style).ShowAlpha
        plot.ShowNoInt = _termArray(style).ShowNoInt
        plot.NumGroups = 1
        ReDim plot.GroupName(1)
        plot.GroupName(1) = StringTable.GetString(120110)
        plot.Labels.G = plot.GroupName(1)
        plot.Labels.YVar = d.Mdl(0).YName
        plot.Labels.Y = StringTable.GetString(567891) & d.Mdl(0).YName
        Select Case kind
            Case 5, 6, 7, 8 : plot.Labels.XVar = d.Mdl(part).df(term).Label
            Case 3 : plot.Labels.XVar = StringTable.GetString(952578)
            Case 4 : plot.Labels.XVar = StringTable.GetString(10248)
            Case Else : plot.Labels.XVar = d.Mdl(0).YName
        End Select
        plot.Labels.X = plot.Labels.XVar
        plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
        plot.Labels.XVarDataType = DataTypes.DataKind.Number
        plot.Labels.YVarDataType = DataTypes.DataKind.Number
        plot.OutMsg = StringTable.GetString(906455)
        plot.NumRows = count
        For row As Integer = 1 To count
            points(row).Group = 1
            points(row).W = 1
            points(row).F = ResultRows(row).Weight
            points(row).Y = ResultRows(row).Residual
            Select Case kind
                Case 5, 6, 7, 8 : points(row).X = records(row).Predictions(term)
                Case 3 : points(row).X = ResultRows(row).Median
                Case 4 : points(row).X = row
                Case Else : points(row).X = ResultRows(row).Tolerance
            End Select
            points(row).Text = CStr(ResultRows(row).Status)
        Next row
        PlotWriter2.WritePlot(plot, points, _iterationLimit, _headers, _termArray(style).ParagraphValues(0), _panelForm)
    End Sub

End Class
End Namespace
