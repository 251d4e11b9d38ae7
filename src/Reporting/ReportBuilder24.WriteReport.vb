' Writes one per-observation regression table into the report, chosen by _rulerCount: tables 1 and
' 2 show the fitted value, its standard error and lower and upper limits from MeanLimits or
' PredLimits, table 3 shows residuals, and table 4 shows the seven-column set from
' StandardizedResidual to CovRatio. For each observation, RegressionEngine2.ComputePrediction
' fills the shared _currentObs, and the selected Case formats it into _rowValues and prints it.
' The class field _linesOnPage controls the headings: while it is zero, the next printed row is
' preceded by the title block and column headings. AllRows both caps how many rows print and
' decides whether rows must pass a per-table filter.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder24
    Private Sub WriteReport()
        Dim Shading As ReportTypes.RulerType
        Dim Shading1 As ReportTypes.RulerType
        Dim Shading2 As ReportTypes.RulerType
        Dim Shading3 As ReportTypes.RulerType
        Dim RowCount As Integer
        Dim ROWS As Integer
        ' The note is appended before the size checks, so it appears even when the method exits
        ' early without writing a table.
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(587485))
        ' With _rulerCount 5, the size test uses Nobs times Rob.WCut. For example, 200
        ' observations with WCut 3 gives 600, which is compared with MaxRows. Every other table
        ' compares Nobs alone. Exceeding the limit leaves before any section entry or output is
        ' written.
        If _rulerCount = 5 Then
            If _modelResults.Nobs * _modelResults.Rob.WCut > ReportSettings.MaxRows Then Exit Sub
        ElseIf _modelResults.Nobs > ReportSettings.MaxRows Then
            Exit Sub
        End If
        ' The output width grows with the observation count. For example, 50 observations give 54.
        ReportSettings.PageLayout.OutputWidth = 4 + _modelResults.Nobs
        ' Starting at zero makes the first qualifying row write the heading block.
        _linesOnPage = 0
        ' Each table registers its own pair of section ids. A _rulerCount outside 1 to 5 registers
        ' nothing, and the loop below then matches no Case and prints no rows.
        Select Case _rulerCount
            Case 1
                Call ReportPrinter.AddSectionEntry(149, 95, _sectionIndex, _sectionLists)
            Case 2
                Call ReportPrinter.AddSectionEntry(150, 96, _sectionIndex, _sectionLists)
            Case 3
                Call ReportPrinter.AddSectionEntry(134, 103, _sectionIndex, _sectionLists)
            Case 4
                Call ReportPrinter.AddSectionEntry(151, 106, _sectionIndex, _sectionLists)
            Case 5
                Call ReportPrinter.AddSectionEntry(172, 172, _sectionIndex, _sectionLists)
        End Select
        ' A zero DfBetasFlag is replaced by 2, and any nonzero setting is kept.
        If _modelResults.DfBetasFlag = 0 Then _modelResults.DfBetasFlag = 2
        _header.FirstSectionTitle = 1
        RowCount = 0
        ' The row cap is set here. AllRows 0 or 1 allows up to Nobs rows, 2 allows 50, 3 allows
        ' 100, and any other value, including negatives, allows 500.
        Select Case _modelResults.AllRows
            Case 0, 1
                ROWS = _modelResults.Nobs
            Case 2
                ROWS = 50
            Case 3
                ROWS = 100
            Case Else
                ROWS = 500
        End Select
        ' The counter is the class field _alphaIndex, so its final value stays visible to other
        ' members. After Exit For it holds the index of the row that went over the cap.
        For _alphaIndex = 1 To _modelResults.Nobs
            ' Every 100th observation yields to pending events and appends a progress note built
            ' from the current index and Nobs.
            If (_alphaIndex Mod 100) = 0 Then
                Call ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(906080) & _alphaIndex & StringTable.GetString(325985) & _modelResults.Nobs)
            End If
            ' RowUsed maps the loop position to a row index that can be negative. The printed
            ' first column uses its absolute value.
            _cursorIndex = _modelResults.A.RowUsed(_alphaIndex)
            RegressionEngine2.ComputePrediction(_cursorIndex, _currentObs, _modelResults)
            ' ReDim without Preserve resets every element each pass, so a column skipped for this
            ' row never shows the previous row's value. Index 0 is not used.
            ReDim _rowValues(7)
            Select Case _rulerCount
                Case 1
                    ' With AllRows 0, only rows whose PredictedValue equals -1.7E+308 are printed.
                    ' With AllRows 1 or more, every row prints.
                    If (_modelResults.AllRows >= 1) Or (_currentObs.PredictedValue = -1.7E+308) Then
                        RowCount = RowCount + 1
                        ' RowCount counts printed rows only. With a cap of 50, the 51st qualifying
                        ' row ends the loop without being printed.
                        If RowCount > ROWS Then Exit For
                        ' The heading block is written at the start of the table and again after
                        ' _linesOnPage is reset near the bottom of the loop.
                        If _linesOnPage = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(863587), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ' Fills the local ruler with the six-column tab layout that the
                            ' heading and data rows below are aligned to.
                            ReportPrinter.SetRulerSixTabStops(Shading, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(Shading, _header)
                            ' Formatting is switched for the three heading lines and set back to
                            ' (0, 0) after them, so data rows print with the other setting.
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ' The three WriteRow calls stack into one title per column; the
                            ' confidence level prefixes the lower and upper limit headings.
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _modelResults.ConfLevelStr & StringTable.GetString(912599), 0, _modelResults.ConfLevelStr & StringTable.GetString(912614), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _header)
                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_cursorIndex)
                        ' Value columns use format slot 14, and the standard error column uses
                        ' slot 11.
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObs.PredictedValue, _modelResults.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObs.Pred.FitStdError, _modelResults.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObs.Pred.MeanLimits.SE, _modelResults.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObs.Pred.MeanLimits.Lower, _modelResults.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObs.Pred.MeanLimits.Upper, _modelResults.Fmt(14))
                        ReportPrinter.WriteRow(_rowValues(1), DecimalPlaces, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _rowValues(5), DecimalPlaces, _rowValues(6), DecimalPlaces, _header)
                    End If
                Case 2
                    ' Same layout as table 1, filled from PredLimits instead of MeanLimits.
                    If (_modelResults.AllRows >= 1) Or (_currentObs.PredictedValue = -1.7E+308) Then
                        RowCount = RowCount + 1
                        If RowCount > ROWS Then Exit For
                        If _linesOnPage = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(863684), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ReportPrinter.SetRulerSixTabStops(Shading1, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(Shading1, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, _modelResults.ConfLevelStr & StringTable.GetString(912599), 0, _modelResults.ConfLevelStr & StringTable.GetString(912614), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(863793), 0, StringTable.GetString(863793), 0, _header)
                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_cursorIndex)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObs.PredictedValue, _modelResults.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObs.Pred.FitStdError, _modelResults.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObs.Pred.PredLimits.SE, _modelResults.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObs.Pred.PredLimits.Lower, _modelResults.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObs.Pred.PredLimits.Upper, _modelResults.Fmt(14))
                        ReportPrinter.WriteRow(_rowValues(1), DecimalPlaces, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _rowValues(5), DecimalPlaces, _rowValues(6), DecimalPlaces, _header)
                    End If
                Case 3
                    ' Table 3 uses the same row filter and cap as tables 1 and 2.
                    If (_modelResults.AllRows >= 1) Or (_currentObs.PredictedValue = -1.7E+308) Then
                        RowCount = RowCount + 1
                        If RowCount > ROWS Then Exit For
                        If _linesOnPage = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(587485), 0, _header)
                            ReportPrinter.SetRulerSixTabStops(Shading2, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(Shading2, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ' Only the last two columns carry extra heading text on the first
                            ' heading line.
                            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, StringTable.GetString(841802), 0, _header)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(906181), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, _modelResults.Mdl.VLab(_modelResults.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, StringTable.GetString(906196), 0, _header)
                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_cursorIndex)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObs.PredictedValue, _modelResults.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObs.Pred.FitStdError, _modelResults.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObs.Pred.Residual, _modelResults.Fmt(14))
                        ' The square root of ResidualVariance is taken only when it is
                        ' non-negative. Otherwise column 6 stays empty for this row.
                        If _currentObs.Pred.ResidualVariance >= 0 Then
                            _rowValues(6) = ValueFormatter.FormatValue(System.Math.Sqrt(System.Math.Abs(_currentObs.Pred.ResidualVariance)), _modelResults.Fmt(6))
                        End If
                        ' The percentage is |Residual / PredictedValue| × 100. For example, a
                        ' residual of 2 with a predicted value of 40 gives 5. It is skipped when
                        ' the predicted value is within Epsilon of zero or either value equals
                        ' -1.7E+308, which leaves column 5 empty.
                        If System.Math.Abs(_currentObs.PredictedValue) > ReportSettings.Epsilon And Not (_currentObs.PredictedValue = -1.7E+308) And Not (_currentObs.Pred.Residual = -1.7E+308) Then
                            ' _rowValues(5) first holds the raw percentage and is then overwritten
                            ' with its formatted text.
                            _rowValues(5) = System.Math.Abs(_currentObs.Pred.Residual / _currentObs.PredictedValue) * 100
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _modelResults.Fmt(7))
                        End If
                        ReportPrinter.WriteRow(_rowValues(1), DecimalPlaces, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _rowValues(5), DecimalPlaces, _rowValues(6), DecimalPlaces, _header)
                    End If
                Case 4
                    ' And binds tighter than Or, so the test is AllRows >= 1 Or (|RStudent| > 2
                    ' And RStudent is not -1.7E+308). With AllRows 0, an RStudent of -2.5 prints,
                    ' while 1.9 is skipped.
                    If (_modelResults.AllRows >= 1) Or (System.Math.Abs(_currentObs.Pred.RStudent) > 2) And Not (_currentObs.Pred.RStudent = -1.7E+308) Then
                        RowCount = RowCount + 1
                        If RowCount > ROWS Then Exit For
                        If _linesOnPage = 0 Then
                            _header.TitleRuler = _rulers(2)
                            ReportPrinter.WriteTitleBlock(_header)
                            ReportPrinter.ApplyTabStops(_rulers(1), _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(643262), 0, _header)
                            ReportPrinter.WriteBlankLine(_header)
                            ' The stops after 1.75 are one unit apart instead of 1.25, so seven
                            ' columns fit where the other tables have six.
                            ReportPrinter.SetRulerSixTabStops(Shading3, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(Shading3, _header)
                            ReportPrinter.ApplyFormatting(_header, 1, 0)
                            ' This table has seven columns, so WriteCells and WriteRow are used
                            ' instead of the six-column WriteRow.
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(827985), 0, "", 0, StringTable.GetString(863917), 0, _header)
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(57007), 0, StringTable.GetString(644936), 0, StringTable.GetString(863924), 0, StringTable.GetString(645038), 0, StringTable.GetString(649221), 0, StringTable.GetString(644980), 0, _header)
                            ReportPrinter.ApplyFormatting(_header, 0, 0)
                        End If
                        _linesOnPage = _linesOnPage + 1
                        _rowValues(1) = System.Math.Abs(_cursorIndex)
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObs.Pred.StandardizedResidual, _modelResults.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObs.Pred.RStudent, _modelResults.Fmt(14))
                        ' Hat diagonal and Cook's D share format slot 2, and CovRatio uses slot 7.
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObs.Pred.HatDiagonal, _modelResults.Fmt(2))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObs.Pred.CooksD, _modelResults.Fmt(2))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObs.Pred.Dffits, _modelResults.Fmt(14))
                        _rowValues(7) = ValueFormatter.FormatValue(_currentObs.Pred.CovRatio, _modelResults.Fmt(7))
                        ' This overload takes seven value and decimal pairs, one more than the
                        ' other tables use.
                        ReportPrinter.WriteRow(_rowValues(1), DecimalPlaces, _rowValues(2), DecimalPlaces, _rowValues(3), DecimalPlaces, _rowValues(4), DecimalPlaces, _rowValues(5), DecimalPlaces, _rowValues(6), DecimalPlaces, _rowValues(7), DecimalPlaces, _header)
                    End If
                ' Table 5 writes no rows. The loop still computes each prediction and reports
                ' progress, and only the section entry and closing blank line are produced.
                Case 5
            End Select
            ' Resetting _linesOnPage when CurrentPage reaches PageLimit makes the next qualifying
            ' row repeat the heading block. On the last observation the reset only leaves the
            ' counter at zero for later callers.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _alphaIndex = _modelResults.Nobs Then
                _linesOnPage = 0
            End If
        Next
        ' The blank line closes the table after a normal finish or an Exit For. It is not written
        ' after the early Exit Sub at the top.
        ReportPrinter.WriteBlankLine(_header)
    End Sub
End Class
End Namespace
