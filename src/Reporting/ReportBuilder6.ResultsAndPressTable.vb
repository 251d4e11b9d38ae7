' Writes two report sections for a fitted regression model held in _regressionModel: an
' analysis-of-variance table with model, error and total rows plus a power figure, and a PRESS
' table comparing prediction-based statistics with their fitted counterparts. Both methods follow
' the same order: append a note, register a section entry, set the output width, build the header
' into _header, write rows through ReportPrinter, then close with a blank line. _rowValues is
' shared scratch for cell text, and _power, _modelDF, _errorDF and _fCritical are shared fields
' that WriteResults fills before use.
Namespace Reporting

    Friend NotInheritable Partial Class ReportBuilder6

        Private Sub WriteResults()

            With _panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164092))
            End With

            ReportSettings.PageLayout.OutputWidth = 12

            ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sectionList)

            _header.FirstSectionTitle = 1 ' first line of the section is the section title

            RegressionEngine2.BuildReportHeader(11, 0, _header, _rulers, _labels2, _regressionModel)

            ' Object(8) gives nine slots (0 to 8); only slot 3 is used below, reused for each
            ' row's fraction-of-total cell.
            _rowValues = New Object(8) {}

            ' This row is written only when NoInt is 0, so its df of 1 - NoInt always prints as 1.
            If _regressionModel.Mdl.NoInt = 0 Then
                ReportPrinter.WriteRow(StringTable.GetString(387269), 0,
                    1 - _regressionModel.Mdl.NoInt, _defaultIndex,
                    "", 0,
                    ValueFormatter.FormatValue(_regressionModel.SSMean, _regressionModel.FmtMS), _defaultIndex,
                    ValueFormatter.FormatValue(_regressionModel.SSMean, _regressionModel.FmtMS), _defaultIndex,
                    _header)
            End If

            ' -1.7E+308 marks a missing value; _power keeps it when FRatio carries that mark or
            ' error df is not positive, and it is still passed to the formatter.
            _power = -1.7E+308
            If _regressionModel.FRatio <> -1.7E+308 Then

                _modelDF = _regressionModel.NAX
                _errorDF = _regressionModel.DFe
                If _errorDF > 0 Then
                    ' Example: alpha 0.05 with 3 and 20 df gives a critical F near 3.10; the
                    ' noncentrality is model df times the F ratio, e.g. 3 × 4.0 = 12, and power is
                    ' one minus the returned probability at the critical value.
                    _fCritical = NormalDistribution.InverseFDistribution(1 - _regressionModel.AlphaTests, _modelDF, _errorDF) ' (1 - alpha, numerator df, denominator df)
                    _power = 1 - NormalDistribution.NoncentralFProbability(_fCritical, _modelDF, _errorDF, _modelDF * _regressionModel.FRatio)
                End If
            End If

            ' A negative RSquare leaves the cell blank instead of printing a meaningless fraction.
            If _regressionModel.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.RSquare, _regressionModel.FmtCorr)
            Else
                _rowValues(3) = ""
            End If

            ReportPrinter.WriteRow(_labels2(19), 0,
                _regressionModel.NAX, _defaultIndex,
                _rowValues(3), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.SSModel, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.MSModel, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.FRatio, _regressionModel.FmtT), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.FFProb, _regressionModel.FmtPr), _defaultIndex,
                ValueFormatter.FormatValue(_power, _regressionModel.FmtPr), _defaultIndex,
                _header)

            ' The error row shows the remaining fraction, e.g. RSquare 0.82 prints 0.18.
            If _regressionModel.RSquare >= 0 Then
                _rowValues(3) = ValueFormatter.FormatValue(1 - _regressionModel.RSquare, _regressionModel.FmtCorr)
            Else
                _rowValues(3) = ""
            End If

            ReportPrinter.WriteRow(StringTable.GetString(340974), 0,
                _regressionModel.DFe, _defaultIndex,
                _rowValues(3), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.SSError, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.MSError, _regressionModel.FmtMS), _defaultIndex,
                _header)

            ' The total row's label depends on whether NoInt is set.
            If _regressionModel.Mdl.NoInt = 0 Then
                _rowValues(3) = StringTable.GetString(851282)
            Else
                _rowValues(3) = StringTable.GetString(553682)
            End If

            ' Total df is N + NoInt - 1: with N = 25 that is 24 when NoInt is 0 and 25 when it is
            ' 1. Its fraction column is the constant 1.
            ReportPrinter.WriteRow(_rowValues(3), 0,
                _regressionModel.N + _regressionModel.Mdl.NoInt - 1, _defaultIndex,
                ValueFormatter.FormatValue(1, _regressionModel.FmtCorr), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.SSTotal, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.MSTotal, _regressionModel.FmtMS), _defaultIndex,
                _header)

            ReportPrinter.WriteBlankLine(_header)
        End Sub

        ''' <summary>
        ''' Each of the three rows pairs a PRESS-based value with its fitted counterpart: Press with
        ''' SSError, PressAbs with SumAbsResid, PressR2 with RSquare.
        ''' </summary>
        Private Sub WritePressTable()

            With _panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164133))
            End With

            ReportPrinter.AddSectionEntry(32, 32, _sectionIndex, _sectionList)

            ' This table uses width 9, narrower than the 12 set for the results table, because
            ' each row has only two value columns.
            ReportSettings.PageLayout.OutputWidth = 9

            _header.FirstSectionTitle = 1 ' first line of the section is the section title

            RegressionEngine2.BuildReportHeader(15, 0, _header, _rulers, _labels2, _regressionModel)

            ReportPrinter.WriteCells(StringTable.GetString(953410), 0,
                ValueFormatter.FormatValue(_regressionModel.Press, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.SSError, _regressionModel.FmtMS), _defaultIndex,
                _header)

            ReportPrinter.WriteCells(StringTable.GetString(953459), 0,
                ValueFormatter.FormatValue(_regressionModel.PressAbs, _regressionModel.FmtMS), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.SumAbsResid, _regressionModel.FmtMS), _defaultIndex,
                _header)

            ReportPrinter.WriteCells(StringTable.GetString(836215), 0,
                ValueFormatter.FormatValue(_regressionModel.PressR2, _regressionModel.FmtCorr), _defaultIndex,
                ValueFormatter.FormatValue(_regressionModel.RSquare, _regressionModel.FmtCorr), _defaultIndex,
                _header)

            ' The blank line ends the section, as in WriteResults.
            ReportPrinter.WriteBlankLine(_header)
        End Sub

    End Class

End Namespace
