' Writes three regression report sections: serial correlations with a Durbin-Watson test, per-term
' means and ranges, and a matrix of observations by term. Each section appends a note to the
' panel's notes box, registers a section entry, sets the output width, and then writes rows
' through ReportPrinter or MatrixPrinter using the shared _header, _rulers and _labels2. The
' methods reuse class fields such as _termIndex, _freqLabel and _rowValues as scratch, so each one
' overwrites values the others left behind.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder6

    Private Sub WriteSerialTests()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164530))


        ReportPrinter.AddSectionEntry(154, 129, _sectionIndex, _sectionList)
        ReportSettings.PageLayout.OutputWidth = 12

        _header.FirstSectionTitle = 1
        RegressionEngine2.BuildReportHeader(13, 0, _header, _rulers, _labels2, _regressionModel)

        ' Prints lags 1 to 24 as three columns of eight rows. Row k holds SerialCorr(k),
        ' SerialCorr(k+8) and SerialCorr(k+16), so row 3 shows lags 3, 11 and 19.
        For _termIndex = 1 To 8
            ReportPrinter.WriteRow(_termIndex, _defaultIndex, ValueFormatter.FormatValue(_regressionModel.Mat.SerialCorr(_termIndex), _regressionModel.FmtCorr), _defaultIndex, _termIndex + 8, _defaultIndex, ValueFormatter.FormatValue(_regressionModel.Mat.SerialCorr(_termIndex + 8), _regressionModel.FmtCorr), _defaultIndex, _termIndex + 16, _defaultIndex, ValueFormatter.FormatValue(_regressionModel.Mat.SerialCorr(_termIndex + 16), _regressionModel.FmtCorr), _defaultIndex, _header)
        Next
        ' The cutoff starts as the configured setting. When residuals without missing values
        ' exist, it becomes 2/sqrt(n), so 100 residuals give 0.2. A count of zero keeps the
        ' setting, which avoids dividing by zero.
        _residualNote = ReportSettings.SerialCorrelationCutoff
        If _regressionModel.NumNoMissResid > 0 Then _residualNote = ValueFormatter.FormatValue(2 / Math.Sqrt(_regressionModel.NumNoMissResid), StringTable.GetString(892374))
        ReportPrinter.WriteCells(_labels2(131) & StringTable.GetString(50054) & _residualNote, 0, _header)
        ReportPrinter.WriteBlankLine(_header)

        ReportPrinter.ApplyFormatting(_header, 1, 1)
        _header.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _header)
        _regressionModel.DW.MaxN = ReportSettings.MaxDurbinWatsonRows

        ' When N exceeds MaxDurbinWatsonRows, the method writes lines giving the limit and N and
        ' returns before ComputeDurbinWatson, so no statistic or probability is printed.
        If _regressionModel.DW.MaxN < _regressionModel.N Then
            ReportPrinter.ApplyFormatting(_header, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(953873) & ReportSettings.MaxDurbinWatsonRows & StringTable.GetString(953978), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _header)
            ReportPrinter.WriteCells(StringTable.GetString(954163) & _regressionModel.N, 0, _header)
            ReportPrinter.WriteBlankLine(_header)
            Exit Sub

        End If
        ' Must run after the size check and before DW.DW, PosProb and NegProb are read below.
        ModelInitializer.ComputeDurbinWatson(0, _regressionModel)
        ReportPrinter.ApplyTabStops(_rulers(26), _header)
        ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(954262), 0, _header)
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(954301), 0, _header)


        ReportPrinter.ApplyFormatting(_header, 0, 0)
        ReportPrinter.WriteCells(StringTable.GetString(864021), 0, ValueFormatter.FormatValue(_regressionModel.DW.DW, _regressionModel.FmtPr), _defaultIndex, _header)

        ' A negative probability prints with an empty label. Both sides are compared with
        ' AlphaAssumptions.
        If (_regressionModel.DW.PosProb < 0.0#) Then
            _freqLabel = ""
        ElseIf (_regressionModel.DW.PosProb < _regressionModel.AlphaAssumptions) Then
            _freqLabel = StringTable.GetString(199614)
        Else
            _freqLabel = StringTable.GetString(199621)
        End If
        ReportPrinter.WriteCells(StringTable.GetString(954332), 0, ValueFormatter.FormatValue(_regressionModel.DW.PosProb, _regressionModel.FmtPr), _defaultIndex, _freqLabel, 0, _header)
        ' Uses the same three-way labelling as the positive probability above.
        If (_regressionModel.DW.NegProb < 0.0#) Then
            _freqLabel = ""
        ElseIf (_regressionModel.DW.NegProb < _regressionModel.AlphaAssumptions) Then
            _freqLabel = StringTable.GetString(199614)
        Else
            _freqLabel = StringTable.GetString(199621)
        End If
        ReportPrinter.WriteCells(StringTable.GetString(954413), 0, ValueFormatter.FormatValue(_regressionModel.DW.NegProb, _regressionModel.FmtPr), _defaultIndex, _freqLabel, 0, _header)

        ReportPrinter.WriteBlankLine(_header)

    End Sub

    Private Sub WriteMeanAndRangeTable()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(576077))
        ' The width is four fixed columns plus one for each of the MC terms.
        ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.MC
        ReportPrinter.AddSectionEntry(144, 6, _sectionIndex, _sectionList)
        _linesOnPage = 0

        _header.FirstSectionTitle = 1
        For _termIndex = 1 To _regressionModel.MC
            ReDim _rowValues(6)
            ' _linesOnPage is zero on the first row and again after each page break, so the header
            ' is rebuilt at the top of every page.
            If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(10, 0, _header, _rulers, _labels2, _regressionModel)
            _rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
            _rowValues(2) = _regressionModel.N
            _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Mat.Mean(_termIndex), _regressionModel.FmtMean)
            ' IR and IC pick the term's diagonal cell in AX. The standard deviation is
            ' sqrt(|AX|/(N-1)), so AX 36 with N 10 gives 2.
            _firstColumn = _regressionModel.IR(_termIndex, _termIndex)
            _lastRow = _regressionModel.IC(_termIndex, _termIndex)
            If _regressionModel.Mat.AX(_firstColumn, _lastRow) > 0.0# And _regressionModel.N > 1 Then
                _rowValues(4) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_regressionModel.Mat.AX(_firstColumn, _lastRow) / (_regressionModel.N - 1))), _regressionModel.FmtMean)
            Else
                ' Used when the diagonal value is not positive or N is 1 or less, in place of a
                ' formatted deviation.
                _rowValues(4) = -1.7E+308
            End If
            _rowValues(5) = _regressionModel.Mat.MinHold(_termIndex)
            _rowValues(6) = _regressionModel.Mat.MaxHold(_termIndex)
            ReportPrinter.WriteCellRow(6, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)
            _linesOnPage = _linesOnPage + 1
            ' Breaks the page only when the page limit is reached and terms remain, so no break
            ' follows the last row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And _termIndex < _regressionModel.MC Then
                _linesOnPage = 0
                ReportPrinter.InsertPageBreakIfNeeded(_header)
            End If
        Next
        ReportPrinter.WriteBlankLine(_header)

    End Sub

    Private Sub WriteObservationTable()
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164833))
        ' When there are too many observations, only the note is written: no section entry or
        ' table follows.
        If _regressionModel.Nobs > ReportSettings.MaxRows Then Exit Sub
        ReportPrinter.AddSectionEntry(155, 115, _sectionIndex, _sectionList)
        ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.Nobs
        MatrixPrinter.ResetPrintType(_matPrinter)
        _matPrinter.Page = _header.Ptt
        _matPrinter.SectionTitle = _labels2(115)
        _matPrinter.Dbl = _defaultIndex
        For _termIndex = 1 To 6 : _matPrinter.ColFormat(_termIndex) = _regressionModel.FmtBeta : Next
        _matPrinter.NumHeaders = 2
        _matPrinter.BoldHeaders = True
        _matPrinter.UnderlineHeaders = True
        _matPrinter.MatFormat = 1
        _matPrinter.NumRows = _regressionModel.Nobs
        ' The column count is NAX1 minus Mdl.NoInt.
        _matPrinter.NumColumns = _regressionModel.NAX1 - _regressionModel.Mdl.NoInt
        _matPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        ProgressReporter.DoEvents()
        _matPrinter.MaxColumns = 5
        _matPrinter.LabelRuler = _rulers(9)
        _matPrinter.DataRuler = _rulers(9)
        _matPrinter.CornerText2 = StringTable.GetString(553675)
        ReDim _rowNames(_regressionModel.Nobs)
        For _termIndex = 1 To _regressionModel.Nobs
            ' Row labels use the absolute value of RowUsed, so any sign is dropped.
            _rowNames(_termIndex) = Format(Math.Abs(_regressionModel.A.RowUsed(_termIndex)), "")
        Next
        ReDim _columnNames(_regressionModel.NAX1)
        ReDim _groupNames(_regressionModel.NAX1)
        ' Slots 1 to NAX are filled through the index map i. The arrays are sized NAX1 so that the
        ' final slot can take the fixed label set next.
        For _alphaIndex = 1 To _regressionModel.NAX
            _termIndex = _regressionModel.i(_alphaIndex)
            _columnNames(_alphaIndex) = _regressionModel.Mdl.XLab1(_termIndex)
            _groupNames(_alphaIndex) = _regressionModel.Mdl.XLab2(_termIndex)
        Next
        _columnNames(_regressionModel.NAX1) = StringTable.GetString(387269)
        MatrixPrinter.PrintMatrix(0, _matPrinter, _matrix, _rowNames, _groupNames, _columnNames, _header)
        ReportPrinter.WriteBlankLine(_header)

    End Sub


End Class
End Namespace
