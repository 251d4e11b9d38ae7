Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

    ''' <summary>
    ''' The count term of the negative binomial likelihood, log Gamma(y + theta) - log Gamma(theta):
    ''' the sum of log(j + theta) for j from 0 to y - 1, theta being one over the dispersion.
    ''' </summary>
    Private Function SumLogFactorial(ByVal y As Double, ByVal theta As Double) As Double
        Dim sum As Double = 0
        For j As Integer = 0 To CInt(y) - 1
            sum += Math.Log(j + theta)
        Next j
        Return sum
    End Function

    ''' <summary>Opens a section: its entry in the section list, the title block and the title.</summary>
    Private Sub OpenSection(ByVal id As Integer, ByVal title As String, ByRef ruler As ReportTypes.RulerType)
        ReportPrinter.AddSectionEntry(id, id, SectionIndex, Sections)
        Document.FirstSectionTitle = 1
        Document.TitleRuler = _rulers(9)
        ReportPrinter.WriteTitleBlock(Document)
        ReportPrinter.ApplyTabStops(ruler, Document)
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        ReportPrinter.WriteSectionTitle(title, 0, Document)
        ReportPrinter.WriteBlankLine(Document)
        ReportPrinter.ApplyFormatting(Document, 0, 0)
    End Sub

    ''' <summary>The run summary: the variables, the rows read and used, the iterations and the log likelihood.</summary>
    Private Sub WriteRegressionSummary(ByRef d As FENBEFEN.NBRegSumType, ByRef m As FENBEFEN.NBSubModelType)
        ReportSettings.PageLayout.OutputWidth = 10
        OpenSection(5, _labels(5), _rulers(2))
        ReportPrinter.WriteCells(StringTable.GetString(812119), 0, d.YName, 0, StringTable.GetString(927803), 0, d.Nrows, 0, Document)
        ReportPrinter.WriteCells(StringTable.GetString(569377), 0, d.FName, 0, StringTable.GetString(898254), 0, d.N, 0, Document)
        ReportPrinter.WriteCells(StringTable.GetString(1072040), 0, d.TName, 0, StringTable.GetString(809744), 0, m.Iterations, 0, Document)
        ReportPrinter.WriteCells(StringTable.GetString(959300), 0, ValueFormatter.FormatValue(m.LogLike, NumberFormats(6)), ColumnGap, StringTable.GetString(959166), 0, d.MaxIterations, 0, Document)
        ReportPrinter.WriteSectionBreaks(Document)
    End Sub

    ''' <summary>Mean, minimum and maximum of the response, the frequencies, the exposure and each predictor.</summary>
    Private Sub WriteVariableTable(ByRef d As FENBEFEN.NBRegSumType)
        ReportSettings.PageLayout.OutputWidth = 6 + d.Model.NumVars
        OpenSection(11, _labels(11), _rulers(2))
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, Document)
        ReportPrinter.ApplyFormatting(Document, 0, 0)
        If d.Model.SumWeights <= 0 Then Exit Sub
        ' Predictors take columns 1 to NumNXVars; the response, frequency and exposure follow.
        WriteVariableRow(d, d.Model.Vars(d.Model.YPos).VarName, d.Model.NumNXVars + 1, d.Model.SumWeights)
        If d.Model.NumFreqs > 0 Then WriteVariableRow(d, d.Model.Vars(d.Model.FPos).VarName, d.Model.NumNXVars + 2, d.Model.N)
        If d.Model.NumTVars > 0 Then WriteVariableRow(d, d.Model.Vars(d.Model.TPos).VarName, d.Model.NumNXVars + 3, d.Model.SumWeights)
        For k As Integer = 1 To d.Model.NumNXVars
            WriteVariableRow(d, d.Model.Vars(k).VarName, k, d.Model.SumWeights)
        Next k
        ReportPrinter.WriteSectionBreaks(Document)
    End Sub

    Private Sub WriteVariableRow(ByRef d As FENBEFEN.NBRegSumType, ByVal name As String, ByVal column As Integer, ByVal divisor As Double)
        ReportPrinter.WriteCells(name, 0, ValueFormatter.FormatValue(d.Model.Mean(column) / divisor, NumberFormats(12)), ColumnGap, ValueFormatter.FormatValue(d.Model.MinHold(column), NumberFormats(12)), ColumnGap, ValueFormatter.FormatValue(d.Model.MaxHold(column), NumberFormats(12)), ColumnGap, Document)
    End Sub

    ''' <summary>
    ''' Rate ratios of the active terms: exp(b) and its limits exp(b -/+ z se), se from the inverse
    ''' information matrix and z the normal value of the confidence level.
    ''' </summary>
    Private Sub WriteSubModelStatistics(ByRef d As FENBEFEN.NBRegSumType, ByRef m As FENBEFEN.NBSubModelType)
        ReportSettings.PageLayout.OutputWidth = 6 + m.NumActiveXs
        OpenSection(12, _labels(12), _rulers(2))
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        ReportPrinter.WriteCells(StringTable.GetString(340341), 0, _labels(12), 0, StringTable.GetString(416322) & d.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & d.CcStr & StringTable.GetString(29085), 0, Document)
        ReportPrinter.ApplyFormatting(Document, 0, 0)
        Dim b, se As Double
        For k As Integer = 1 To m.NumActiveXs
            b = m.Beta(k)
            se = Math.Sqrt(Math.Abs(m.HessInv(k, k)))
            ReportPrinter.WriteCells(d.Model.df(m.IXD(k)).Label, 0, ValueFormatter.FormatValue(Math.Exp(b), NumberFormats(9)), ColumnGap, ValueFormatter.FormatValue(Math.Exp(b - d.ZAlpha * se), NumberFormats(9)), ColumnGap, ValueFormatter.FormatValue(Math.Exp(b + d.ZAlpha * se), NumberFormats(9)), ColumnGap, Document)
        Next k
        ReportPrinter.WriteSectionBreaks(Document)
    End Sub

    ''' <summary>
    ''' Dispersion of the fit: the Pearson chi-square, its ratio to the degrees of freedom, the
    ''' deviance ratio and the critical value the ratio is compared with.
    ''' </summary>
    Private Sub WriteSectionSummary(ByRef d As FENBEFEN.NBRegSumType, ByRef m As FENBEFEN.NBSubModelType)
        ReportSettings.PageLayout.OutputWidth = 8
        OpenSection(10, _labels(10), _rulers(2))
        ReportPrinter.WriteCells(_labels(10), 0, ValueFormatter.FormatValue(d.Pearson, NumberFormats(6)), ColumnGap, ValueFormatter.FormatValue(d.Phi, NumberFormats(6)), ColumnGap, ValueFormatter.FormatValue(d.DevP, NumberFormats(6)), ColumnGap, Document)
        ReportPrinter.WriteCells(StringTable.GetString(824216), 0, ValueFormatter.FormatValue(d.PhiFac, NumberFormats(6)), ColumnGap, Document)
        ReportPrinter.WriteSectionBreaks(Document)
    End Sub

    ''' <summary>The fitted mean and the raw and standardized residuals of each row.</summary>
    Private Sub WriteRowDetails(ByRef d As FENBEFEN.NBRegSumType, ByRef m As FENBEFEN.NBSubModelType)
        If d.NumRows.Total > ReportSettings.MaxRows Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 4 + d.NumRows.Total
        RowsOnPage = 0
        For row As Integer = 1 To d.NumRows.Total
            If (row Mod 10) = 0 Then ProgressReporter.DoEvents()
            If RowsOnPage = 0 Then
                OpenSection(9, _labels(9), _rulers(9))
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, d.YName, 0, StringTable.GetString(1341745), 0, StringTable.GetString(1341760), 0, StringTable.GetString(1327717), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
            End If
            RowsOnPage += 1
            With _dataRows(row)
                ReportPrinter.WriteRow(.Row, 0, ValueFormatter.FormatValue(.Y, NumberFormats(7)), ColumnGap, ValueFormatter.FormatValue(.XExp, NumberFormats(9)), ColumnGap, ValueFormatter.FormatValue(.Res, NumberFormats(9)), ColumnGap, ValueFormatter.FormatValue(.Resw, NumberFormats(9)), ColumnGap, Document)
            End With
            If RowsOnPage = ReportSettings.PageLayout.PageLimit Then RowsOnPage = 0
        Next row
        ReportPrinter.WriteSectionBreaks(Document)
    End Sub

    ''' <summary>
    ''' A residual plot: kinds 5 and 6 against active term term, kind 3 against the fitted mean,
    ''' 4 against the row, 1 against the response; the plot settings come from the panel rows
    ''' style and edit, and the plot is counted in _cycleCount.
    ''' </summary>
    Private Sub BuildPlot(ByRef d As FENBEFEN.NBRegSumType, ByRef m As FENBEFEN.NBSubModelType, ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal section As Integer)
        Dim plot As ScatterPlots.SpInParmsType
        Dim points(d.NumRows.Total) As ScatterPlots.PlotArrayType
        plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        plot.EditInteractive = CInt(_coefficientRows(edit).Values(0))
        plot.PlotSubType = _coefficientRows(style).PlotSubType
        plot.ShowRadiusPct = _coefficientRows(style).ShowRadiusPct
        plot.ShowAlpha = _coefficientRows(style).ShowAlpha
        plot.ShowNoInt = _coefficientRows(style).ShowNoInt
        plot.NumGroups = 1
        ReDim plot.GroupName(1)
        plot.GroupName(1) = StringTable.GetString(120110)
        plot.Labels.G = plot.GroupName(1)
        plot.Labels.YVar = d.YName
        plot.Labels.Y = StringTable.GetString(567891) & d.YName
        Select Case kind
            Case 5, 6 : plot.Labels.XVar = d.Model.df(m.IXD(term)).Label
            Case 3 : plot.Labels.XVar = StringTable.GetString(952578)
            Case 4 : plot.Labels.XVar = StringTable.GetString(10248)
            Case Else : plot.Labels.XVar = d.YName
        End Select
        plot.Labels.X = plot.Labels.XVar
        plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
        plot.Labels.XVarDataType = DataTypes.DataKind.Number
        plot.Labels.YVarDataType = DataTypes.DataKind.Number
        plot.OutMsg = StringTable.GetString(906455)
        plot.NumRows = d.NumRows.Total
        For row As Integer = 1 To d.NumRows.Total
            With _dataRows(row)
                points(row).Group = 1
                points(row).W = 1
                points(row).F = .W
                points(row).Y = .Resw
                Select Case kind
                    Case 5, 6 : points(row).X = .X(m.IXD(term))
                    Case 3 : points(row).X = .XExp
                    Case 4 : points(row).X = .Row
                    Case Else : points(row).X = .Y
                End Select
                points(row).Text = CStr(.Row)
            End With
        Next row
        PlotWriter2.WritePlot(plot, points, _cycleCount, _groupNames, _coefficientRows(style).Values(0), _panelForm)
    End Sub

End Class
End Namespace
