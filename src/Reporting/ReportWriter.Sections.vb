' Writes two report sections and builds scatter plots for a fitted model. All of it is driven by
' the shared _model and _subModel fields and printed through ReportPrinter with the common Header.
' WriteSummaryPage and WriteVariableRows each set the output width, print a title block and
' register a section before writing rows of four cells, then close with WriteSectionBreaks.
' WriteVariableRows leaves the _activeIndex field holding the last row it filled, or 0.
' BuildScatterPlot reads that field for the x-axis label of kinds 5 and 6, so the order of calls
' decides that label.
Namespace Reporting
    Partial Friend NotInheritable Class ReportWriter

        ' Poisson regression: the run summary and variable sections as its second copy
        ' ReportBuilder13 writes them (WriteSummary, WriteVariables), and the plots of the fit.

        Private Sub WriteSummaryPage()

            ' Output width grows with the number of outcomes, so 3 outcomes gives 7.
            ReportSettings.PageLayout.OutputWidth = 4 + _model.Outcomes
            Header.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(Header)
            ReportPrinter.ApplyTabStops(_rulers(1), Header)
            ' Formatting is set to 1,1 for the title and column header row and reset to 0,0 before
            ' the value rows.
            ReportPrinter.ApplyFormatting(Header, 1, 1)
            Header.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, Header)
            ' Registers this page in the section list through _sectionCount and _sections;
            ' WriteVariableRows does the same with 11.
            ReportPrinter.AddSectionEntry(16, 16, _sectionCount, _sections)

            ReportPrinter.ApplyTabStops(_rulers(11), Header)
            ' Each row written below is two label/value pairs across four columns, laid out on
            ' ruler 11 rather than the ruler 1 used for the title.
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, Header)
            ReportPrinter.ApplyFormatting(Header, 0, 0)

            ' Shift values other than 1 and 2, including 0 and negatives, fall back to the same
            ' text used below when there is no batch factor or group factor.
            Select Case _model.Shift
                Case 1
                    _footnoteText = StringTable.GetString(234415)
                Case 2
                    _footnoteText = StringTable.GetString(949811)
                Case Else
                    _footnoteText = StringTable.GetString(165885)
            End Select
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _model.Label2, 0, StringTable.GetString(950266), 0, _footnoteText, 0, Header)

            If _model.BatchSize > 0 Then
                ' _factors is read only when BatchSize > 0, at index 1 because the
                ' arrays are 1-based.
                _footnoteText = _factors(1).VarName
            Else
                _footnoteText = StringTable.GetString(165885)
            End If
            ' The count shown is the sum of Rows and Rounds, so 100 and 4 prints 104.
            ReportPrinter.WriteCells(StringTable.GetString(618484), 0, _footnoteText, 0, StringTable.GetString(959063), 0, _model.Rows + _model.Rounds, 0, Header)

            If _model.Groups > 0 Then
                ' _secondaryFactors is read only when Groups > 0.
                _footnoteText = _secondaryFactors(1).VarName
            Else
                _footnoteText = StringTable.GetString(165885)
            End If
            ' The intercept is left out of the count. For example, 6 active Xs with LowerLimit = 1
            ' shows 5.
            ReportPrinter.WriteCells(StringTable.GetString(950182), 0, _footnoteText, 0, StringTable.GetString(959127), 0, _subModel.NumActiveXs - _model.ModelType.Intercept, 0, Header)

            ReportPrinter.WriteCells(StringTable.GetString(867857), 0, _model.Iterations2, 0, StringTable.GetString(809744), 0, _subModel.Iterations, 0, Header)
            ' Lower goes through _formatStrings(6) and is padded to FieldWidth, while Kappa is
            ' written as is at width 0.
            ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _model.Kappa, 0, StringTable.GetString(1183598), 0, ValueFormatter.FormatValue(_model.Lower, _formatStrings(6)), FieldWidth, Header)
            ReportPrinter.WriteCells(StringTable.GetString(1183631), 0, _model.Upper, FieldWidth, StringTable.GetString(1183670), 0, _model.Delta, FieldWidth, Header)

            ' Only the trailing label depends on Cycles: zero picks one text and any other value
            ' picks the other; this row has three cells and no fourth value.
            If _model.Cycles = 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, ValueFormatter.FormatValue(_model.Deviation, _formatStrings(6)), FieldWidth, StringTable.GetString(1183732), 0, Header)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, ValueFormatter.FormatValue(_model.Deviation, _formatStrings(6)), FieldWidth, StringTable.GetString(1183821), 0, Header)
            End If

            ReportPrinter.WriteSectionBreaks(Header)

        End Sub
        Private Sub WriteVariableRows()

            ' The page setup matches WriteSummaryPage, but the column header row below uses ruler
            ' 6 and stays in formatting 1,1.
            ReportSettings.PageLayout.OutputWidth = 4 + _model.Outcomes
            Header.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(Header)
            ReportPrinter.ApplyTabStops(_rulers(1), Header)
            ReportPrinter.ApplyFormatting(Header, 1, 1)
            Header.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(576077), 0, Header)
            ReportPrinter.AddSectionEntry(11, 11, _sectionCount, _sections)

            ReportPrinter.ApplyTabStops(_rulers(6), Header)
            ReportPrinter.ApplyFormatting(Header, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, Header)
            ReportPrinter.ApplyFormatting(Header, 0, 0)

            ' Most rows below divide by Kappa, so with Kappa 0 only the header is printed, and
            ' this early exit also skips WriteSectionBreaks.
            If _model.Kappa = 0 Then
                Exit Sub
            End If

            ' The Rounds rows for the model variables come first, then up to three fixed rows. For
            ' example, Rounds 4, Groups 0 and BatchSize 2 runs indices 1 to 7, skips 6 and prints
            ' six rows.
            For ActiveIndex = 1 To _model.Rounds + 3
                ' ReDim without Preserve clears the previous row's cells; slots 1 to 4 are used.
                ReDim RowValues(4)
                ' Zero marks the row as skipped. A branch that fills the row sets it to
                ' ActiveIndex, which then indexes _minimums.
                _activeIndex = 0

                If ActiveIndex <= _model.Rounds Then
                    RowValues(1) = _model.ModelType.Vars(ActiveIndex).VarName
                    RowValues(2) = ValueFormatter.FormatValue(_weightedSums(ActiveIndex) / _model.Kappa, _formatStrings(12))
                    _activeIndex = ActiveIndex
                ElseIf ActiveIndex = _model.Rounds + 1 Then
                    ' This row takes its name from the variable at position Attempts, while its
                    ' values still come from slot Rounds + 1 of _weightedSums.
                    RowValues(1) = _model.ModelType.Vars(_model.Attempts).VarName
                    RowValues(2) = ValueFormatter.FormatValue(_weightedSums(ActiveIndex) / _model.Kappa, _formatStrings(12))
                    _activeIndex = ActiveIndex
                ElseIf ActiveIndex = _model.Rounds + 2 Then
                    If _model.Groups > 0 Then
                        RowValues(1) = _model.ModelType.Vars(_model.Stage).VarName
                        ' The Stage row's mean divides by Iterations2 instead of Kappa.
                        RowValues(2) = ValueFormatter.FormatValue(_weightedSums(ActiveIndex) / _model.Iterations2, _formatStrings(12))
                        _activeIndex = ActiveIndex
                    End If
                ElseIf _model.BatchSize > 0 Then
                    RowValues(1) = _model.ModelType.Vars(_model.Repeats).VarName
                    RowValues(2) = ValueFormatter.FormatValue(_weightedSums(ActiveIndex) / _model.Kappa, _formatStrings(12))
                    _activeIndex = ActiveIndex
                End If

                ' Minimum and maximum fill cells 3 and 4 only for a row a branch filled, where
                ' _activeIndex equals ActiveIndex.
                If _activeIndex > 0 Then
                    RowValues(3) = ValueFormatter.FormatValue(_minimums(_activeIndex), _formatStrings(12))
                    RowValues(4) = ValueFormatter.FormatValue(_maximums(ActiveIndex), _formatStrings(12))
                    ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), FieldWidth, RowValues(3), FieldWidth, RowValues(4), FieldWidth, Header)
                End If
            Next

            ReportPrinter.WriteSectionBreaks(Header)

        End Sub
' from

        ''' <summary>
        ''' A plot of the fit: kinds 5 and 6 against active term term (the residual, or the count
        ''' for 6), kind 3 the residual against the fitted mean, 4 against the row, 1 against the
        ''' count, and kind 2 the count against the fitted mean; the plot settings come from the
        ''' panel rows style and edit, and the plot is counted in _labelCount.
        ''' </summary>
        Private Sub BuildScatterPlot(ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal section As Integer)
            Dim plot As ScatterPlots.SpInParmsType
            ' The array is sized to Total; rows 1 to Total are filled and index 0 is left unused.
            Dim points(_model.CountType.Total) As ScatterPlots.PlotArrayType
            plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            ' The first value of the edit column, converted to Integer, sets EditInteractive.
            plot.EditInteractive = CInt(_dataColumns(edit).Values(0))
            plot.PlotSubType = _dataColumns(style).PlotSubType
            plot.ShowRadiusPct = _dataColumns(style).ShowRadiusPct
            plot.ShowAlpha = _dataColumns(style).ShowAlpha
            plot.ShowNoInt = _dataColumns(style).ShowNoInt
            ' All points go in one group with a single name, and each point gets weight 1 below.
            plot.NumGroups = 1
            ReDim plot.GroupName(1)
            plot.GroupName(1) = StringTable.GetString(120110)
            plot.Labels.G = plot.GroupName(1)
            ' Kinds 2 and 6 use the bare count label; every other kind prefixes it with another
            ' string.
            plot.Labels.YVar = If(kind = 2 Or kind = 6, _model.Label2, StringTable.GetString(567891) & _model.Label2)
            plot.Labels.Y = plot.Labels.YVar
            Select Case kind
                Case 5, 6 : plot.Labels.XVar = _model.ModelType.Vars(_activeIndex).VarName
                Case 2, 3 : plot.Labels.XVar = StringTable.GetString(952578)
                Case 4 : plot.Labels.XVar = StringTable.GetString(10248)
                Case Else : plot.Labels.XVar = _model.Label2
            End Select
            plot.Labels.X = plot.Labels.XVar
            ' The title joins the y and x labels with a separator string.
            plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
            plot.Labels.XVarDataType = DataTypes.DataKind.Number
            plot.Labels.YVarDataType = DataTypes.DataKind.Number
            plot.OutMsg = StringTable.GetString(906455)
            plot.NumRows = _model.CountType.Total
            ' Rows is read from 1 to Total, so it must hold at least that many entries.
            For row As Integer = 1 To _model.CountType.Total
                With Rows(row)
                    points(row).Group = 1
                    points(row).W = 1
                    ' Gamma goes into F for every kind.
                    points(row).F = .Gamma
                    points(row).Y = If(kind = 2 Or kind = 6, .Scale, .Tolerance)
                    Select Case kind
                        ' For kinds 5 and 6 the x value is the row's target at the column
                        ' _subModel.IXD maps term to, while the axis label above comes from
                        ' _activeIndex.
                        Case 5, 6 : points(row).X = .Targets(_subModel.IXD(term))
                        Case 2, 3 : points(row).X = .Leverage
                        Case 4 : points(row).X = .Index
                        Case Else : points(row).X = .Scale
                    End Select
                    ' Each point is labelled with its row index as text.
                    points(row).Text = CStr(.Index)
                End With
            Next row
            ' The style column's first value and _columnLabels are passed to the writer along with
            ' the plot and its points.
            PlotWriter2.WritePlot(plot, points, _labelCount, _columnLabels, _dataColumns(style).Values(0), _panelForm)
        End Sub

    End Class
End Namespace
