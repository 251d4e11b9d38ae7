' Writes the analysis-of-variance table of a fitted model into the shared report document. It lays
' out a column ruler, then writes the title and three header rows, an optional intercept row, the
' overall model row, one row per term that owns at least one fitted column, and finally the error
' and total rows. Every figure is read from ReportState and formatted through ValueFormatter,
' while ReportPrinter emits the rows into _document. The power column is filled only when
' _includeFitStats is off, and the header block is rewritten whenever a page overflow resets the
' line counter.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder14

    Private Sub FillAnovaReport()
        ' Width grows by 1.5 per term on a base of 12; with NumTerms = 4 it is CInt(18) = 18.
        ReportSettings.PageLayout.OutputWidth = CInt(12 + ReportState.Mdl.NumTerms * 1.5)
        Dim tabWidths() As Integer
        Dim tabSpacing() As Double
        Dim ruler As ReportTypes.RulerType
        Call ReportPrinter.AddSectionEntry(152, 2, _sectionIndex, _sectionLists)
        _document.FirstSectionTitle = 1

        ' Nine entries, one per column with index 0 leading; they are paired with tabSpacing by
        ' position, so both arrays must keep the same length and order.
        tabWidths = New Integer() {0, ReportState.FmtV(0), ReportState.FmtV(0),
                                   ReportState.FmtV(2), ReportState.FmtV(6), ReportState.FmtV(6),
                                   ReportState.FmtV(12), ReportState.FmtV(8), ReportState.FmtV(8)}
        ' With fit statistics the last spacing shrinks to 0.01 because the power cell is left
        ' empty, and the second column widens from 1.6 to 1.8.
        If _includeFitStats Then
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(576021))
            tabSpacing = New Double() {0, 0.5, 1.8, 0.9, 1, 1, 0.8, 0.8, 0.01}
        Else
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1163947))
            tabSpacing = New Double() {0, 0.5, 1.6, 0.9, 1, 1, 0.8, 0.8, 0.8}
        End If
        ' ruler gets no other assignment in this method, so this call must fill it before it is
        ' applied to the data rows; _rulers(1) and _rulers(2) serve only the title block.
        Call ReportPrinter.BuildRulerFromSpacing(ruler, DoubleSpaced, tabSpacing, tabWidths)
        _document.TitleRuler = _rulers(2)
        Call ReportPrinter.WriteTitleBlock(_document)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
        Call ReportPrinter.ApplyFormatting(_document, 1, 1)

        ' The title carries an extra suffix only when fit statistics are excluded.
        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(655586) & If(Not _includeFitStats, StringTable.GetString(1163986), ""), 0, _document)
        Call ReportPrinter.ApplyTabStops(ruler, _document)

        ' The three header rows spread the column captions over three lines; the last column's
        ' caption, which embeds AlphaTestsStr, appears only without fit statistics.
        Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0,
                                    "", 0, "", 0, "", 0, "", 0, "", 0, _document)
        Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0,
                                    StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0,
                                    StringTable.GetString(799954), 0, If(_includeFitStats, "", StringTable.GetString(797452)), 0, _document)
        Call ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0,
                                    StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0,
                                    StringTable.GetString(799963), 0,
                                    If(Not _includeFitStats, StringTable.GetString(37189) & ReportState.AlphaTestsStr & StringTable.GetString(920129), ""), 0, _document)
        Call ReportPrinter.ApplyFormatting(_document, 0, 0)

        ' The intercept row exists only when NoInt = 0; its df is then 1 - NoInt = 1, so SSMean
        ' fills both the sum-of-squares and the mean-square cells.
        If ReportState.Mdl.NoInt = 0 Then
            Call ReportPrinter.WriteRow(StringTable.GetString(387269), 0, 1 - ReportState.Mdl.NoInt, DoubleSpaced, "", 0,
                                      ValueFormatter.FormatValue(ReportState.SSMean, ReportState.Fmt(6)), DoubleSpaced,
                                      ValueFormatter.FormatValue(ReportState.SSMean, ReportState.Fmt(6)), DoubleSpaced, _document)
        End If

        ' -1.7E+308 is the marker this code uses for a value not computed; model power keeps it
        ' unless FRatio holds a value and the error df is positive.
        _power = -1.7E+308
        If ReportState.FRatio <> -1.7E+308 Then
            _modelDf = ReportState.NAX
            _dfeValue = ReportState.DFe
            If _dfeValue > 0 Then
                ' Power is the chance that a noncentral F with noncentrality df × F exceeds the
                ' critical value at level AlphaTests; with NAX = 3 and FRatio = 4 the
                ' noncentrality is 12.
                _fCritical = NormalDistribution.FInverse(1 - ReportState.AlphaTests, _modelDf, _dfeValue)
                _power = 1 - NormalDistribution.NoncentralFDistribution(_fCritical, _modelDf, _dfeValue, _modelDf * ReportState.FRatio)
            End If
        End If

        Call ReportPrinter.WriteRow(StringTable.GetString(584088), 0, ReportState.NAX, DoubleSpaced,
                                    ValueFormatter.FormatValue(ReportState.RSquare, ReportState.Fmt(2)), DoubleSpaced,
                                    ValueFormatter.FormatValue(ReportState.SSModel, ReportState.Fmt(6)), DoubleSpaced,
                                    ValueFormatter.FormatValue(ReportState.MSModel, ReportState.Fmt(6)), DoubleSpaced,
                                    ValueFormatter.FormatValue(ReportState.FRatio, ReportState.Fmt(12)), DoubleSpaced,
                                    ValueFormatter.FormatValue(ReportState.FFProb, ReportState.Fmt(8)), DoubleSpaced,
                                    If(_includeFitStats, "", ValueFormatter.FormatValue(_power, ReportState.Fmt(8))), DoubleSpaced, _document)

        _linesOnPage = 1
        ' Starting at 2 - NoInt skips term 1 when the intercept row was written above and includes
        ' it when NoInt = 1.
        For _rowIndex = 2 - ReportState.Mdl.NoInt To ReportState.Mdl.NumTerms
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1164037) & CStr(_rowIndex) &
                                  StringTable.GetString(325985) & CStr(ReportState.Mdl.NumTerms))
            _termMapped = 0
            ' A term gets a row only if at least one of the NAX columns maps to it. _termMapped
            ' is used here just as a found flag.
            For _startIndex = 1 To ReportState.NAX
                ' The 1 - NoInt offset shifts each column index by one when the intercept is
                ' present, before df is asked which term owns that column.
                _labelCount = ReportState.i(_startIndex) + (1 - ReportState.Mdl.NoInt)
                If ReportState.Mdl.df(_labelCount).Term = _rowIndex Then
                    _termMapped = 1
                    Exit For
                End If
            Next
            If _termMapped = 1 Then
                ' Zero means the previous row pushed CurrentPage past PageLimit, so the title and
                ' three header rows are written again; this block must stay identical to the one
                ' before the intercept row.
                If _linesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(655586) & If(Not _includeFitStats, StringTable.GetString(1163986), ""), 0, _document)
                    Call ReportPrinter.ApplyTabStops(ruler, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164001), 0,
                                                "", 0, "", 0, "", 0, "", 0, "", 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(119935), 0, StringTable.GetString(1164016), 0,
                                                StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, "", 0,
                                                StringTable.GetString(799954), 0, If(_includeFitStats, "", StringTable.GetString(797452)), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(830514), 0,
                                                StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, StringTable.GetString(799438), 0,
                                                StringTable.GetString(799963), 0,
                                                If(Not _includeFitStats, StringTable.GetString(37189) & ReportState.AlphaTestsStr & StringTable.GetString(920129), ""), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                ' The term's sum of squares is SSModel less Terms(k).R2 × SST, clamped at zero;
                ' with SSModel 50, R2 0.4 and SST 100 it is 10.
                _termSumOfSquares = ReportState.SSModel - ReportState.Mdl.Terms(_rowIndex).R2 * ReportState.SST
                If _termSumOfSquares < 0 Then _termSumOfSquares = 0
                If ReportState.SSTotal > 0 Then
                    ' Share of total variation; with SS 10 and SSTotal 200 it is 0.05, and a
                    ' non-positive SSTotal yields 0 instead of a division.
                    _termRSquared = _termSumOfSquares / ReportState.SSTotal
                Else
                    _termRSquared = 0
                End If
                _termDf = ReportState.Mdl.Terms(_rowIndex).NumDF
                _termMeanSquare = _termSumOfSquares / _termDf
                ' F, p and power need a positive error mean square, otherwise all three get the
                ' marker; the p-value is the upper tail of the central F with the term df and DFe.
                If ReportState.MSError > 0 Then
                    _termFRatio = _termMeanSquare / ReportState.MSError
                    _termPValue = 1 - NormalDistribution.FDistribution(_termFRatio, _termDf, ReportState.DFe)
                    If ReportState.DFe > 0 Then
                        _fCritical = NormalDistribution.FInverse(1 - ReportState.AlphaTests, _termDf, ReportState.DFe)
                        _power = 1 - NormalDistribution.NoncentralFDistribution(_fCritical, _termDf, ReportState.DFe, _termDf * _termFRatio)
                    End If
                Else
                    _termFRatio = -1.7E+308
                    _termPValue = -1.7E+308
                    _power = -1.7E+308
                End If
                ' Slot 0 stays unused; slots 1 to 8 match the eight cells passed to WriteCellRow.
                _rowValues = New Object(8) {}
                _rowValues(1) = ReportState.Mdl.Terms(_rowIndex).NameCase
                _rowValues(2) = _termDf
                _rowValues(3) = ValueFormatter.FormatValue(_termRSquared, ReportState.Fmt(2))
                _rowValues(4) = ValueFormatter.FormatValue(_termSumOfSquares, ReportState.Fmt(6))
                _rowValues(5) = ValueFormatter.FormatValue(_termMeanSquare, ReportState.Fmt(6))
                _rowValues(6) = ValueFormatter.FormatValue(_termFRatio, ReportState.Fmt(12))
                _rowValues(7) = ValueFormatter.FormatValue(_termPValue, ReportState.Fmt(8))
                _rowValues(8) = If(_includeFitStats, "", ValueFormatter.FormatValue(_power, ReportState.Fmt(8)))
                Call ReportPrinter.WriteCellRow(8, ReportState.SkipChars, _rowValues, DoubleSpaced, _document)
                _linesOnPage = _linesOnPage + 1
                ' Resetting to 0 only flags that the next emitted term must reprint the headers;
                ' counting restarts from 1 after that row.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then _linesOnPage = 0
            End If
        Next _rowIndex

        ' _rowValues is reused as scratch here: slot 3 holds the error share 1 - RSquare, or a
        ' blank when RSquare is negative.
        If ReportState.RSquare >= 0 Then
            _rowValues(3) = ValueFormatter.FormatValue(1 - ReportState.RSquare, ReportState.Fmt(2))
        Else
            _rowValues(3) = ""
        End If
        Call ReportPrinter.WriteRow(StringTable.GetString(340974), 0, ReportState.DFe, DoubleSpaced, _rowValues(3), DoubleSpaced,
                                  ValueFormatter.FormatValue(ReportState.SSError, ReportState.Fmt(6)), DoubleSpaced,
                                  ValueFormatter.FormatValue(ReportState.MSError, ReportState.Fmt(6)), DoubleSpaced, _document)
        ' The total row's label and df depend on the intercept: df is N - 1 with one and N
        ' without, so N = 20 gives 19 or 20.
        If ReportState.Mdl.NoInt = 0 Then
            _rowValues(3) = StringTable.GetString(851282)
        Else
            _rowValues(3) = StringTable.GetString(553682)
        End If
        Call ReportPrinter.WriteRow(_rowValues(3), 0, ReportState.N + ReportState.Mdl.NoInt - 1, DoubleSpaced, "", DoubleSpaced,
                                  ValueFormatter.FormatValue(ReportState.SSTotal, ReportState.Fmt(6)), DoubleSpaced,
                                  ValueFormatter.FormatValue(ReportState.MSTotal, ReportState.Fmt(6)), DoubleSpaced, _document)
        ' Section breaks close the table after the total row, so nothing else may be written into
        ' this section after this call.
        Call ReportPrinter.WriteSectionBreaks(_document)
    End Sub

End Class
End Namespace
