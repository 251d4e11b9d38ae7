' Writes the per-observation table of a regression report, with one of five row layouts picked by
' _reportVariant. GenerateReport appends a note to the panel's notes box and leaves early when the
' row count would exceed ReportSettings.MaxRows. Otherwise it registers a section entry and walks
' the observations. For each one, RegressionEngine2.ComputePrediction fills _currentObservation, a
' per-variant filter decides whether a row is printed, and the formatted values in _rowValues go
' to ReportPrinter.WriteRow. _linesOnPage controls when a header is built, and a blank line closes
' the table.
Option Strict Off
Option Explicit On

Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder6

    Private Sub GenerateReport()
        Dim PanelObj As FENBEFEN.PanelFrm
        Dim RichTextBoxObj As System.Windows.Forms.RichTextBox

        ' The notes box is read into a local, appended to and assigned back to the panel property;
        ' the progress notes inside the loop follow the same pattern.
        PanelObj = _panel
        RichTextBoxObj = PanelObj.RichTextBox_Notes
        NoteWriter.AppendText(RichTextBoxObj, StringTable.GetString(587485))
        PanelObj.RichTextBox_Notes = RichTextBoxObj

        ' Variant 5 bounds the expected row count by Nobs * WCut; for example, 200 observations
        ' with WCut 0.5 gives 100, which is then compared with MaxRows. The other variants compare
        ' Nobs itself. When the limit is exceeded, the method returns before any section entry,
        ' header or row is written, so only the note above appears.
        If _reportVariant = 5 Then
            If _regressionModel.Nobs * _regressionModel.Rob.WCut > ReportSettings.MaxRows Then
                Exit Sub
            End If
        Else
            If _regressionModel.Nobs > ReportSettings.MaxRows Then
                Exit Sub
            End If
        End If


        ' The output width grows with the observation count: 50 observations give a width of 54.
        ReportSettings.PageLayout.OutputWidth = 4 + _regressionModel.Nobs

        ' Starting at zero makes the first printed row build the report header.
        _linesOnPage = 0
        ' Each variant registers its own pair of ids. A variant outside 1 to 5 registers nothing
        ' and matches no case in the loop, so it prints only the closing blank line.
        Select Case _reportVariant
            Case 1
                ReportPrinter.AddSectionEntry(149, 95, _sectionIndex, _sectionList)
            Case 2
                ReportPrinter.AddSectionEntry(150, 96, _sectionIndex, _sectionList)
            Case 3
                ReportPrinter.AddSectionEntry(134, 103, _sectionIndex, _sectionList)
            Case 4
                ReportPrinter.AddSectionEntry(151, 106, _sectionIndex, _sectionList)
            Case 5
                ReportPrinter.AddSectionEntry(172, 172, _sectionIndex, _sectionList)
        End Select

        ' Only a flag of 0 is replaced, by 2; any other value is left as set. This happens once,
        ' before any prediction is computed.
        If _regressionModel.DfBetasFlag = 0 Then _regressionModel.DfBetasFlag = 2

        _header.FirstSectionTitle = 1

        ' The counter is the field _outlierCount, so other members can read it while rows are
        ' printed. When Nobs is 0 the body never runs.
        For _outlierCount = 1 To _regressionModel.Nobs
            ' On every 100th observation the UI is pumped and a progress note is appended; for
            ' example, 250 observations give notes at 100 and 200.
            If _outlierCount Mod 100 = 0 Then
                ProgressReporter.DoEvents()
                PanelObj = _panel
                RichTextBoxObj = PanelObj.RichTextBox_Notes
                NoteWriter.AppendText(RichTextBoxObj, StringTable.GetString(906080) & CStr(_outlierCount) & StringTable.GetString(325985) & CStr(_regressionModel.Nobs))
                PanelObj.RichTextBox_Notes = RichTextBoxObj
            End If

            ' The mapped row number is passed to ComputePrediction as returned, but it is printed
            ' through Math.Abs, so a negative value shows as positive.
            _usedRow = _regressionModel.A.RowUsed(_outlierCount)
            RegressionEngine2.ComputePrediction(_usedRow, _currentObservation, _regressionModel)

            ' ReDim without Preserve clears all slots for each observation, so a column that is
            ' skipped prints empty instead of repeating the previous row's value. Slot 0 is not
            ' used.
            ReDim _rowValues(7)
            Select Case _reportVariant
                Case 1
                    ' Variants 1 to 3 print every observation when AllRows is 1. Otherwise they
                    ' print only observations whose ActualY equals -1.7E+308. Or evaluates both
                    ' sides.
                    If _regressionModel.AllRows = 1 Or _currentObservation.ActualY = -1.7E+308 Then
                        If _linesOnPage = 0 Then
                            RegressionEngine2.BuildReportHeader(1, _reportVariant, _header, _rulers, _labels2, _regressionModel)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_usedRow)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.ActualY, _regressionModel.FmtY)
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Mean, _regressionModel.FmtY)
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.SE, _regressionModel.FmtY)
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.Lower, _regressionModel.FmtY)
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.Upper, _regressionModel.FmtY)
                        ' The six columns are the row number, actual Y, fitted mean, and the SE,
                        ' lower and upper bounds of the mean limits, all formatted with FmtY.
                        ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)
                    End If
                Case 2
                    If _regressionModel.AllRows = 1 Or _currentObservation.ActualY = -1.7E+308 Then
                        If _linesOnPage = 0 Then
                            RegressionEngine2.BuildReportHeader(1, _reportVariant, _header, _rulers, _labels2, _regressionModel)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_usedRow)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.ActualY, _regressionModel.FmtY)
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Mean, _regressionModel.FmtY)
                        ' Variant 2 has the same layout as variant 1 but takes its values from the
                        ' prediction limits.
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.SE, _regressionModel.FmtY)
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.Lower, _regressionModel.FmtY)
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.Upper, _regressionModel.FmtY)
                        ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)
                    End If
                Case 3
                    If _regressionModel.AllRows = 1 Or _currentObservation.ActualY = -1.7E+308 Then
                        If _linesOnPage = 0 Then
                            RegressionEngine2.BuildReportHeader(1, _reportVariant, _header, _rulers, _labels2, _regressionModel)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_usedRow)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.ActualY, _regressionModel.FmtY)
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Mean, _regressionModel.FmtY)
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Residual, _regressionModel.FmtY)
                        ' The square-root column is filled only for a non-negative Var; otherwise
                        ' slot 6 stays empty.
                        If _currentObservation.Pred.Var >= 0 Then _rowValues(6) = ValueFormatter.FormatValue(System.Math.Sqrt(System.Math.Abs(_currentObservation.Pred.Var)), _regressionModel.FmtY)
                        ' The percent error is |Residual / ActualY| * 100; for example, residual 2
                        ' and actual -40 give 5, formatted with FmtT. It is skipped when |ActualY|
                        ' is at most Epsilon, which avoids dividing by a value near zero, or when
                        ' either value equals -1.7E+308.
                        If Math.Abs(_currentObservation.ActualY) > ReportSettings.Epsilon And _currentObservation.ActualY <> -1.7E+308 And _currentObservation.Pred.Residual <> -1.7E+308 Then
                            _rowValues(5) = Math.Abs(_currentObservation.Pred.Residual / _currentObservation.ActualY) * 100
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _regressionModel.FmtT)
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)
                    End If
                Case 4 ' Studentized Deleted Residual
                    ' And binds tighter than Or, so this reads as AllRows = 1 Or (|DelStudRes| > 2
                    ' And DelStudRes <> -1.7E+308). For example, 2.5 prints and -1.9 does not.
                    ' Variant 4 fills seven columns, all formatted with FmtCorr.
                    If _regressionModel.AllRows = 1 Or System.Math.Abs(_currentObservation.Pred.DelStudRes) > 2 And _currentObservation.Pred.DelStudRes <> -1.7E+308 Then
                        If _linesOnPage = 0 Then
                            RegressionEngine2.BuildReportHeader(1, _reportVariant, _header, _rulers, _labels2, _regressionModel)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_usedRow)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Pred.StudRes, _regressionModel.FmtCorr)
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.DelStudRes, _regressionModel.FmtCorr)
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Leverage, _regressionModel.FmtCorr)
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.DFits, _regressionModel.FmtCorr)
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.CovRatio, _regressionModel.FmtCorr)
                        _rowValues(7) = ValueFormatter.FormatValue(_currentObservation.Pred.CookD, _regressionModel.FmtCorr)
                        ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _rowValues(7), _defaultIndex, _header)
                    End If
                Case 5 ' Weighted Residual
                    ' Variant 5 ignores AllRows and prints only rows whose robust weight is at
                    ' most WCut. This is the same cutoff used in the size check above.
                    If _currentObservation.RobustWeight <= _regressionModel.Rob.WCut Then
                        If _linesOnPage = 0 Then
                            RegressionEngine2.BuildReportHeader(1, _reportVariant, _header, _rulers, _labels2, _regressionModel)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_usedRow)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.ActualY, _regressionModel.FmtY)
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Mean, _regressionModel.FmtY)
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Residual, _regressionModel.FmtY)
                        ' The weight uses the FmtPr format. The percent-error column below follows
                        ' the same rule as variant 3.
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.RobustWeight, _regressionModel.FmtPr)
                        If Math.Abs(_currentObservation.ActualY) > ReportSettings.Epsilon And _currentObservation.ActualY <> -1.7E+308 And _currentObservation.Pred.Residual <> -1.7E+308 Then
                            _rowValues(5) = Math.Abs(_currentObservation.Pred.Residual / _currentObservation.ActualY) * 100
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _regressionModel.FmtT)
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), _defaultIndex, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), _defaultIndex, _rowValues(6), _defaultIndex, _header)
                    End If
            End Select


            ' When the printer's current page equals PageLimit, or the last observation has been
            ' processed, the reset makes the next printed row rebuild the header. A page count
            ' beyond the limit does not match this test.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _outlierCount = _regressionModel.Nobs Then
                _linesOnPage = 0
            End If
        Next _outlierCount

        ' The blank line is written even when the filter printed no rows.
        ReportPrinter.WriteBlankLine(_header)
    End Sub

End Class
End Namespace
