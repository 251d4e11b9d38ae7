' Writes two report sections for a regression model: a diagnostics summary and a table of
' normality tests. Each method follows the same steps: it appends a note to the panel, sets the
' output width, registers a section entry, builds the header, then writes rows with
' ReportPrinter.WriteCells and finishes with a blank line. All data comes from _regressionModel,
' and all rows go out through _header after the header is built. The shared fields _freqLabel,
' _leftLimit, _resultObject and _alphaLevel are overwritten from row to row, so each one is only
' valid for the row written just after it is set.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6

        Private Sub WriteDiagnostics()

            'Set rich text box
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(582549))
            ' OutputWidth is a shared page-layout setting, so each section sets its own width
            ' before writing. The normality section uses 10.
            ReportSettings.PageLayout.OutputWidth = 15
            ReportPrinter.AddSectionEntry(140, 140, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1
            RegressionEngine2.BuildReportHeader(14, 0, _header, _rulers, _labels2, _regressionModel)

            ' Each row holds two label/value pairs: model figures on the left and row counts from
            ' NumRows on the right. Raw values are passed with index 0, and numbers run through
            ' ValueFormatter are passed with _defaultIndex.
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, _regressionModel.Mdl.VLab(_regressionModel.YPos), 0, StringTable.GetString(898254), 0, _regressionModel.NumRows.Total, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(1164363), 0, _regressionModel.NAX, 0, StringTable.GetString(898296), 0, _regressionModel.NumRows.Filtered, 0, _header)

            ' A positive FreqPos picks that variable's label. Zero or a negative value falls back
            ' to a fixed string.
            If _regressionModel.FreqPos > 0 Then
                _freqLabel = _regressionModel.Mdl.VLab(_regressionModel.FreqPos)
            Else
                _freqLabel = StringTable.GetString(165885)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(614148), 0, _freqLabel, 0, StringTable.GetString(898370), 0, _regressionModel.NumRows.XMissing, 0, _header)

            ReportPrinter.WriteCells(StringTable.GetString(836215), 0, ValueFormatter.FormatValue(_regressionModel.RSquare, _regressionModel.FmtCorr), _defaultIndex, StringTable.GetString(1164406), 0, _regressionModel.NumRows.FMissing, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(1166710), 0, ValueFormatter.FormatValue(_regressionModel.RBar, _regressionModel.FmtCorr), _defaultIndex, StringTable.GetString(898331), 0, _regressionModel.NumRows.YMissing, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(851393), 0, ValueFormatter.FormatValue(_regressionModel.CV, _regressionModel.FmtCorr), _defaultIndex, StringTable.GetString(898450), 0, _regressionModel.NumRows.Used, 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(822890), 0, ValueFormatter.FormatValue(_regressionModel.MSE, _regressionModel.FmtMS), _defaultIndex, StringTable.GetString(1088117), 0, ValueFormatter.FormatValue(_regressionModel.SumWeights, _regressionModel.FmtT), _defaultIndex, _header)

            ' _freqLabel is reused here as status text. Later assignments win, so FormError
            ' outranks Warning. For example, if both are non-empty, the FormError string is shown.
            _freqLabel = StringTable.GetString(898157) 'initialize
            If Len(_regressionModel.Warning) > 0 Then _freqLabel = StringTable.GetString(898192)
            If Len(_regressionModel.FormError) > 0 Then _freqLabel = StringTable.GetString(898223)
            ReportPrinter.WriteCells(StringTable.GetString(898413), 0, ValueFormatter.FormatValue(_regressionModel.RootMSE, _regressionModel.FmtMS), _defaultIndex, StringTable.GetString(898532), 0, _freqLabel, 0, _header)

            ' The right-hand pair is left empty because this last row has no partner value.
            ReportPrinter.WriteCells(StringTable.GetString(898497), 0, ValueFormatter.FormatValue(_regressionModel.AAPError, _regressionModel.FmtT), _defaultIndex, "", 0, "", 0, _header)

            ReportPrinter.WriteBlankLine(_header)

        End Sub

        Private Sub WriteNormalityTests()

            'Set rich text box
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164455))
            ReportSettings.PageLayout.OutputWidth = 10
            ReportPrinter.AddSectionEntry(153, 120, _sectionIndex, _sectionList)
            _header.FirstSectionTitle = 1
            RegressionEngine2.BuildReportHeader(12, 0, _header, _rulers, _labels2, _regressionModel)

            ' The row is built from _leftLimit, _resultObject and _alphaLevel as they stand after
            ' ClassifyCellValues runs on the statistic, its probability and AlphaAssumptions.
            ' Choose maps _alphaLevel 1 to an empty cell and 2 or 3 to a string. Any value outside
            ' 1 to 3 makes Choose return Nothing.
            HypothesisTests.ClassifyCellValues(_regressionModel.SWilk, _regressionModel.SWilkProb, _leftLimit, _resultObject, _regressionModel.AlphaAssumptions, _alphaLevel)
            ReportPrinter.WriteCells(StringTable.GetString(954717), 0, _leftLimit, _defaultIndex, _resultObject, _defaultIndex, Choose(_alphaLevel, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            HypothesisTests.ClassifyCellValues(_regressionModel.AD, _regressionModel.ADProb, _leftLimit, _resultObject, _regressionModel.AlphaAssumptions, _alphaLevel)
            ReportPrinter.WriteCells(StringTable.GetString(954742), 0, _leftLimit, _defaultIndex, _resultObject, _defaultIndex, Choose(_alphaLevel, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            ' The last three rows take their statistic/probability pairs from Ntd. Each WriteCells
            ' must follow its own classification call, because the next call overwrites the
            ' scratch fields.
            HypothesisTests.ClassifyCellValues(_regressionModel.Ntd.Sb1z, _regressionModel.Ntd.Sb1Prob, _leftLimit, _resultObject, _regressionModel.AlphaAssumptions, _alphaLevel)
            ReportPrinter.WriteCells(StringTable.GetString(905965), 0, _leftLimit, _defaultIndex, _resultObject, _defaultIndex, Choose(_alphaLevel, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            HypothesisTests.ClassifyCellValues(_regressionModel.Ntd.B2z, _regressionModel.Ntd.B2prob, _leftLimit, _resultObject, _regressionModel.AlphaAssumptions, _alphaLevel)
            ReportPrinter.WriteCells(StringTable.GetString(906004), 0, _leftLimit, _defaultIndex, _resultObject, _defaultIndex, Choose(_alphaLevel, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            HypothesisTests.ClassifyCellValues(_regressionModel.Ntd.OmniK, _regressionModel.Ntd.OmniProb, _leftLimit, _resultObject, _regressionModel.AlphaAssumptions, _alphaLevel)
            ReportPrinter.WriteCells(StringTable.GetString(906043), 0, _leftLimit, _defaultIndex, _resultObject, _defaultIndex, Choose(_alphaLevel, "", StringTable.GetString(199614), StringTable.GetString(199621)), 0, _header)

            ReportPrinter.WriteBlankLine(_header)

        End Sub

    End Class
End Namespace
