' Builds two sections of a regression report, one table row per step or coefficient, using
' class-level fields shared by both routines. BuildDetailRows writes one row per model step from
' the step records in PD, repeating the title block and column headings whenever the page line
' counter returns to zero. BuildBetaSection writes one row per coefficient with its estimate,
' standard error, t value, p value, significance mark and power. When a data-block flag is set, it
' also collects the fitted equation as text and prints it after the table.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder6

        Private Sub BuildDetailRows()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164936))

            'set margins
            ReportSettings.PageLayout.OutputWidth = 7 + _regressionModel.iPD

            _linesOnPage = 0
            'reserve screen lines
            ReportPrinter.AddSectionEntry(210, 210, _sectionIndex, _sectionList)

            'intit flag for section title display
            _header.FirstSectionTitle = 1
            ' _linesOnPage starts at zero, so the first pass always writes the title block and
            ' both heading rows before any data.
            For _termIndex = 1 To _regressionModel.iPD
                If _linesOnPage = 0 Then
                    _header.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_header)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _header)
                    ReportPrinter.ApplyFormatting(_header, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865157), 0, _header)
                    ReportPrinter.ApplyTabStops(_rulers(13), _header)
                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _header)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(836215), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _header)
                    ReportPrinter.ApplyFormatting(_header, 0, 0)
                End If
                _linesOnPage = _linesOnPage + 1
                ' The array is rebuilt for each row so values from the previous step cannot leak
                ' into empty cells; only indexes 1 to 7 are written, and index 0 stays unused.
                _rowValues = New Object(7) {}
                ' The step number is shifted by the intercept count, so with Intercept = 1 the
                ' first loop pass prints step 0.
                _rowValues(1) = _termIndex - _regressionModel.Mdl.Intercept

                If _regressionModel.PD(_termIndex).Varin > 0 Then
                    _rowValues(6) = _regressionModel.Mdl.Terms(_regressionModel.PD(_termIndex).Varin).NameCase
                    ' For the step that evaluates to 0, the two count columns are forced to "0"
                    ' instead of being read from the step record.
                    If _termIndex - _regressionModel.Mdl.Intercept = 0 Then
                        _rowValues(3) = CStr(0)
                        _rowValues(4) = CStr(0)
                    Else
                        _rowValues(3) = _regressionModel.PD(_termIndex).NumTerms
                        _rowValues(4) = _regressionModel.PD(_termIndex).MX
                    End If
                Else
                    _rowValues(6) = StringTable.GetString(387269)
                    ' When no variable entered at this step, the count columns are fixed at 1 and
                    ' 0.
                    _rowValues(3) = 1
                    _rowValues(4) = 0
                End If

                ' Action 1 leaves column 7 empty, and any other action fills it with the name of
                ' the term given by VarOut.
                If _regressionModel.PD(_termIndex).Action = 1 Then
                    _rowValues(2) = StringTable.GetString(521946)
                Else
                    _rowValues(2) = StringTable.GetString(951267)
                    _rowValues(7) = _regressionModel.Mdl.Terms(_regressionModel.PD(_termIndex).VarOut).NameCase
                End If

                ' With a zero total sum of squares, column 5 stays Nothing and the R2 cell is left
                ' blank.
                If _regressionModel.SSTotal > 0.0# Then
                    _rowValues(5) = ValueFormatter.FormatValue(_regressionModel.PD(_termIndex).R2, _regressionModel.FmtCorr)
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), _defaultIndex, _rowValues(3), _defaultIndex, _rowValues(4), _defaultIndex, _rowValues(5), 0, _rowValues(6), _defaultIndex, _rowValues(7), _defaultIndex, _header)

                'reset lines for next set of calculations
                If (_linesOnPage = ReportSettings.PageLayout.PageLimit) Or (_termIndex = _regressionModel.iPD) Then
                    ' Resetting the counter makes the next step reprint the headings, which starts
                    ' a new page block. Reaching the last step also closes the table with a blank
                    ' line.
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_header)
                End If
            Next
        End Sub

        Private Sub BuildBetaSection()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164977))

            'intitialization of screen
            ReportSettings.PageLayout.OutputWidth = CInt(7 + _regressionModel.MC * 1.5)

            ' The same flag is checked here, after each row and after the loop, so the wider
            ' layout, the equation text and the equation printout always appear together.
            If _dataBlocks(242).ParagraphValues(0) <> 0 Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2
            End If

            _linesOnPage = 0
            ' TPower reads df in the loop, so it has to hold the error degrees of freedom before
            ' the first row.
            _regressionModel.df = _regressionModel.DFe
            'reserve lines
            ReportPrinter.AddSectionEntry(145, 13, _sectionIndex, _sectionList)
            _betaNote = ""
            'initialize flag for section title display
            _header.FirstSectionTitle = 1
            ' The loop runs from NoInt, so the starting index depends on whether the model has no
            ' intercept. The i array maps each loop position to a coefficient index.
            For _alphaIndex = _regressionModel.Mdl.NoInt To _regressionModel.NAX
                _termIndex = _regressionModel.i(_alphaIndex)
                'write section title
                If _linesOnPage = 0 Then RegressionEngine2.BuildReportHeader(5, 0, _header, _rulers, _labels2, _regressionModel)
                _linesOnPage = _linesOnPage + 1
                _significanceMark = ""
                If _regressionModel.Mat.TvBeta(_termIndex) <> -1.7E+308 Then  'test whether this beta was estimated
                    _power = NormalDistribution.TPower(0, _regressionModel.Mat.TvBeta(_termIndex), _regressionModel.df, _regressionModel.AlphaTests)
                    ' The mark is chosen by comparing the p value with the test alpha, and
                    ' equality counts as significant.
                    If _regressionModel.Mat.TpBeta(_termIndex) <= _regressionModel.AlphaTests Then _significanceMark = StringTable.GetString(199614) Else _significanceMark = StringTable.GetString(199621)
                Else
                    ' The power takes the same value as the unestimated t value, so column 7 is
                    ' formatted from that value.
                    _power = -1.7E+308
                End If

                'write results
                _rowValues = New Object(7) {}
                _rowValues(1) = _regressionModel.Mdl.XLab(_termIndex)
                _rowValues(2) = ValueFormatter.FormatValue(_regressionModel.Mat.Beta(_termIndex), _regressionModel.FmtBeta)
                _rowValues(3) = ValueFormatter.FormatValue(_regressionModel.Mat.SeBeta(_termIndex), _regressionModel.FmtBeta)
                _rowValues(4) = ValueFormatter.FormatValue(_regressionModel.Mat.TvBeta(_termIndex), _regressionModel.FmtT)
                _rowValues(5) = ValueFormatter.FormatValue(_regressionModel.Mat.TpBeta(_termIndex), _regressionModel.FmtPr)
                _rowValues(6) = _significanceMark
                _rowValues(7) = ValueFormatter.FormatValue(_power, _regressionModel.FmtPr)

                ReportPrinter.WriteCellRow(7, _regressionModel.SkipChars, _rowValues, _defaultIndex, _header)

                If _dataBlocks(242).ParagraphValues(0) <> 0 Then
                    If _termIndex = 0 Then
                        ' Coefficient 0 is written as a bare number with no label.
                        _betaNote = CStr(_regressionModel.Mat.Beta(_termIndex))
                    ElseIf Len(_betaNote) = 0 Then
                        _betaNote = _regressionModel.Mat.Beta(_termIndex) & StringTable.GetString(193246) & _regressionModel.Mdl.XLab(_termIndex)
                    Else
                        ' A separator is added only before non-negative values, because a negative
                        ' beta already carries its own minus sign when converted to text.
                        If _regressionModel.Mat.Beta(_termIndex) >= 0 Then _betaNote = _betaNote & StringTable.GetString(433444)
                        _betaNote = _betaNote & _regressionModel.Mat.Beta(_termIndex) & StringTable.GetString(193246) & _regressionModel.Mdl.XLab(_termIndex)
                    End If
                End If

                ' Unlike the detail table, the page check here compares the printer's current page
                ' with the page limit rather than the line counter.
                If (ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit) Or (_alphaIndex = _regressionModel.NAX) Then
                    ReportPrinter.WriteBlankLine(_header)
                    _linesOnPage = 0
                    ReportPrinter.InsertPageBreakIfNeeded(_header)
                End If
            Next

            If _dataBlocks(242).ParagraphValues(0) <> 0 Then
                'print beta equation
                ReportPrinter.ApplyFormatting(_header, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(924942), 0, _header)
                ReportPrinter.ApplyFormatting(_header, 0, 0)
                ReportPrinter.WriteCells(_betaNote, 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                ' Clearing the note after printing means a later call starts with an empty
                ' equation.
                _betaNote = ""
            End If
        End Sub
    End Class
End Namespace
