' Writes one table of per-row regression diagnostics into _document, with the table type chosen by
' _labelCount from 1 to 14. A first Select registers the section with ReportPrinter, sets
' _regression.ResidFlag, sizes ReportSettings.PageLayout.OutputWidth and picks how many entries
' the loop walks; if that width is over ReportSettings.MaxRows, nothing is written. The loop loads
' each entry into _currentRow, through ReadCaseValues or from _regression.XVals, and runs
' ComputeResidualDiagnostics. A second Select then formats the cells with ValueFormatter and sends
' them to ReportPrinter.WriteRow, writing the report heading again whenever [Step] is 0. After the
' loop, a blank line closes the table, followed by a notes section when _regression.Notes is 1.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

    ''' <summary>
    ''' Expects _labelCount and the _regression fields it reads to be set beforehand. For a
    ''' _labelCount outside 1 to 14, the first Select leaves Layout, Nc and OutputWidth as they
    ''' were, and the second Select has no branch, so no row is written. The class fields
    ''' _sortCount, _currentRow, _rowValues2 and _rowIndex2 are overwritten as working state.
    ''' </summary>
    Private Sub WriteDiagnosticRows()
        ' Nc and Layout get the same number in every branch. So the case 1 call, which passes them
        ' in the other order, still hands AddSectionEntry the same two values as the other cases.
        Dim Layout, Nc As Integer
        ' NRL holds the data row number that RowUsed maps the current loop position to.
        Dim NRL As Integer

        ' Dimension is the loop count. It defaults to the number of rows used in the fit, and only
        ' tables 13 and 14 replace it with NXVals.
        Dimension = _regression.NRowsUsed
        ' Each branch computes OutputWidth as a small margin, plus one line per walked entry, plus
        ' Notes times a factor for that table. For table 1 with 100 rows used and Notes = 1, that
        ' is 5 + 100 + 3 = 108.
        Select Case _labelCount
            Case 1
                Layout = 18
                Nc = 18
                ReportPrinter.AddSectionEntry(Layout, Nc, _sectionCount, _sectionLists)
                ' ResidFlag is set on _regression before the loop, so it is already in place every
                ' time _regression is passed to ComputeResidualDiagnostics.
                _regression.ResidFlag = 1
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 3)
            Case 2
                Nc = 19
                Layout = 19
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 2
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 3)
            Case 3
                Nc = 17
                Layout = 17
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 3
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 3)
            Case 4
                Nc = 15
                Layout = 15
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                ' Table 4 uses a margin of 4 and a notes factor of 9. For example, 50 rows with
                ' Notes = 1 give 4 + 50 + 9 = 63.
                ReportSettings.PageLayout.OutputWidth = 4 + _regression.NRowsUsed + (_regression.Notes * 9)
                _regression.ResidFlag = 4
            Case 5
                Nc = 20
                Layout = 20
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 5
                ' Table 5 uses a margin of 3 and a notes factor of 7. With 40 rows and Notes = 1,
                ' that is 3 + 40 + 7 = 50.
                ReportSettings.PageLayout.OutputWidth = 3 + _regression.NRowsUsed + (_regression.Notes * 7)
            Case 6
                Nc = 11
                Layout = 11
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                ' Tables 6, 7, 8, 13 and 14 set ResidFlag to 0. Tables 1 to 5 and 9 to 11 set it
                ' to their own number.
                _regression.ResidFlag = 0
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 6)
            Case 7
                Nc = 12
                Layout = 12
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 0
                ' Table 7 has the largest notes factor, 12. So Notes = 1 adds 12 lines on top of 4
                ' plus the row count.
                ReportSettings.PageLayout.OutputWidth = 4 + _regression.NRowsUsed + (_regression.Notes * 12)
            Case 8
                Nc = 14
                Layout = 14
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 0
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 6)
            Case 9
                Nc = 22
                Layout = 22
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 9
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 3)
            Case 10
                Nc = 23
                Layout = 23
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 10
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 3)
            Case 11
                Nc = 23
                Layout = 23
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 4)
                _regression.ResidFlag = 11
            Case 12
                Nc = 54
                Layout = 54
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                ' Table 12 sets ResidFlag to 3, the same value table 3 uses, and has the smallest
                ' notes factor, 2.
                _regression.ResidFlag = 3
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + (_regression.Notes * 2)
            Case 13
                Nc = 59
                Layout = 59
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 0
                ' Tables 13 and 14 walk the NXVals entries of XVals instead of the fitted rows.
                ' Both the width and the loop count therefore use NXVals, e.g. 5 + 25 + 3 = 33 for
                ' 25 X values with Notes = 1.
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NXVals + (_regression.Notes * 3)
                Dimension = _regression.NXVals
            Case 14
                Nc = 60
                Layout = 60
                ReportPrinter.AddSectionEntry(Nc, Layout, _sectionCount, _sectionLists)
                _regression.ResidFlag = 0
                ReportSettings.PageLayout.OutputWidth = 5 + _regression.NXVals + (_regression.Notes * 3)
                Dimension = _regression.NXVals
        End Select

        ' With the example width of 108, a MaxRows of 100 leaves the method here. This happens
        ' before any heading, row, blank line or notes are written, and before [Step] is reset.
        If ReportSettings.PageLayout.OutputWidth > ReportSettings.MaxRows Then Exit Sub

        ' [Step] starts at 0 so that the first row to pass its filter writes the report heading.
        [Step] = 0
        ' When there is nothing to walk, the method leaves before setting FirstSectionTitle and
        ' before the closing blank line and notes.
        If Dimension = 0 Then Exit Sub
        _document.FirstSectionTitle = 1
        ' _sortCount is a class field used as the loop counter. It doubles as the index into
        ' RowUsed and XVals, and the end-of-page test below compares it with Dimension.
        For _sortCount = 1 To Dimension
            ' Calls ProgressReporter.DoEvents once per hundred entries, at rows 100, 200 and so
            ' on, rather than on every row.
            If (_sortCount Mod 100 = 0) Then ProgressReporter.DoEvents()
            Select Case _labelCount
                Case 13, 14
                    ' Tables 13 and 14 have no data rows. Each pass takes its X from XVals by
                    ' position and runs the diagnostics for that X alone.
                    _currentRow.XV = _regression.XVals(_sortCount)
                    ' YV is set to -1.7E+308, the value the code treats as "no value" throughout.
                    ' This same value makes every X pass the YV test of the second Select,
                    ' whatever AllRows is.
                    _currentRow.YV = -1.7E+308
                    RegressionMethods.ComputeResidualDiagnostics(_regression, _currentRow)
                Case 15
                    ' Label count 15 only loads X here. The second Select has no case 15, so no
                    ' cell or row is built for it.
                    _currentRow.XV = _regression.XVals(_sortCount)
                Case Else
                    ' RowUsed maps the loop position to a data row number. Tables 1 to 12 also
                    ' print that number in cell 1.
                    NRL = _regression.RowUsed(_sortCount)
                    ' Passes the row number, the regression's arrays and the _currentRow fields
                    ' XV, YV, LM and UM, plus _rowValues, to ReadCaseValues.
                    ' ComputeResidualDiagnostics runs after it, so it sees this row's values in
                    ' _currentRow.
                    RegressionMethods.ReadCaseValues(NRL, _regression.NInV, _regression.Vt, _labelValues, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, _currentRow.XV, _currentRow.YV, _currentRow.LM, _currentRow.UM, _rowValues)

                    RegressionMethods.ComputeResidualDiagnostics(_regression, _currentRow)
            End Select
            ' ReDim without Preserve gives a fresh array of nine cells (0 to 8, with 0 unused) for
            ' every row. A cell that a branch skips, such as cell 7 in table 3 or cells 6 and 7 in
            ' table 12, then holds Nothing rather than the previous row's text.
            ReDim _rowValues2(8)
            Select Case _labelCount
                Case 1
                    ' Tables 1 to 3 and 9 to 14 print every row when AllRows is 1. Otherwise they
                    ' print only rows whose YV equals -1.7E+308.
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        ' Only the first written row after [Step] is reset writes the heading.
                        ' [Step] then takes the current page number, so later rows skip the
                        ' heading until the end-of-page test clears it.
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.YM.StdError, _regression.FmtSE)
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.YM.Lower, _regression.FmtY)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.YM.Upper, _regression.FmtY)
                        ' Writes seven cells, each paired with _regression.Dbl as its line style.
                        ' The cells are row number, X, Y, YE, and the three YM values.
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If

                Case 2
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        ' Table 2 matches table 1 except that the last three cells come from YP
                        ' instead of YM.
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.YP.StdError, _regression.FmtSE)
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.YP.Lower, _regression.FmtY)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.YP.Upper, _regression.FmtY)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 3
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        ' Table 3 replaces the interval cells with Residual, StdResid and a
                        ' percentage, each with its own format from _regression.
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.Residual, _regression.FmtRes)
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.StdResid, _regression.FmtStd)
                        ' The percentage is |Residual / YV| × 100, so a residual of 0.5 on YV = 10
                        ' gives 5. It is skipped when |YV| is within Epsilon, to avoid dividing by
                        ' a near-zero Y, or when either value is -1.7E+308; cell 7 is then left
                        ' empty.
                        If Math.Abs(_currentRow.YV) > ReportSettings.Epsilon And _currentRow.YV <> -1.7E+308 And _currentRow.Residual <> -1.7E+308 Then
                            _rowValues2(7) = ValueFormatter.FormatValue(Math.Abs(_currentRow.Residual / _currentRow.YV) * 100, _regression.FmtPr)
                        End If
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 4
                    ' In VB, And binds tighter than Or and neither short-circuits, so this reads
                    ' AllRows = 1 Or (|RStudent| > 2 And RStudent <> -1.7E+308). The second test
                    ' is needed because the absolute value of -1.7E+308 is also above 2.
                    If _regression.AllRows = 1 Or Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.Residual, _regression.FmtRes)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.RStudent, _regression.FmtStd)
                        ' Prepends the text of StringTable entry 193246 to the RStudent cell. The
                        ' test matches the row filter, so when AllRows is not 1, every printed row
                        ' carries this prefix on its RStudent cell.
                        If Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then _rowValues2(4) = StringTable.GetString(193246) & _rowValues2(4)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.Hat, _regression.FmtStd)
                        If _regression.N > 1 Then
                            ' A leverage above 4 / N, such as above 0.2 when N = 20, adds a marker
                            ' to the leverage cell.
                            If Math.Abs(_currentRow.Hat) > 4 / _regression.N And _currentRow.Hat > -1.7E+308 Then _rowValues2(5) = StringTable.GetString(193246) & _rowValues2(5)
                        End If
                        ' A Cook value above 1 gets the same 193246 prefix as the RStudent and Hat
                        ' cells.
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.Cook, _regression.FmtStd)
                        If Math.Abs(_currentRow.Cook) > 1 And _currentRow.Cook <> -1.7E+308 Then _rowValues2(6) = StringTable.GetString(193246) & _rowValues2(6)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.ResidSD, _regression.FmtSE)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 5
                    ' Table 5 uses the same row filter as table 4. It flags RStudent, DFFITS,
                    ' CovRatio and the DF cells with entry 946729, and uses 193246 only for Cook
                    ' above 1.
                    If _regression.AllRows = 1 Or Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.RStudent, _regression.FmtStd)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.DFFITS, _regression.FmtStd)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.Cook, _regression.FmtStd)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.CovRatio, _regression.FmtStd)
                        If _currentRow.RStudent <> -1.7E+308 Then
                            If Math.Abs(_currentRow.RStudent) > 2 Then _rowValues2(2) = StringTable.GetString(946729) & _rowValues2(2)
                        End If
                        If _currentRow.DFFITS <> -1.7E+308 Then
                            ' The DFFITS cutoff is 1 when N is under 30, and 2 / Sqrt(1 / N)
                            ' otherwise. For N = 36, that is 2 / (1/6) = 12.
                            If _regression.N < 30 Then
                                If Math.Abs(_currentRow.DFFITS) > 1 Then _rowValues2(3) = StringTable.GetString(946729) & _rowValues2(3)
                            Else
                                If Math.Abs(_currentRow.DFFITS) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(3) = StringTable.GetString(946729) & _rowValues2(3)
                            End If
                        End If
                        If _currentRow.Cook <> -1.7E+308 Then
                            ' Both tests can apply. A Cook of 1.2 first gets the 946729 text, then
                            ' the 193246 text in front of it, so the cell reads the 193246 text,
                            ' the 946729 text and then the number.
                            If Math.Abs(_currentRow.Cook) > 0.5 Then _rowValues2(4) = StringTable.GetString(946729) & _rowValues2(4)
                            If Math.Abs(_currentRow.Cook) > 1 Then _rowValues2(4) = StringTable.GetString(193246) & _rowValues2(4)
                        End If
                        If _currentRow.CovRatio <> -1.7E+308 Then
                            ' The cutoff evaluates left to right as 1 + (3 / N) × (2 − NoInt).
                            ' With N = 20, it is 1.3 when NoInt is 0 and 1.15 when NoInt is 1.
                            If Math.Abs(_currentRow.CovRatio) > 1 + 3 / _regression.N * (1 + (1 - _regression.NoInt)) Then _rowValues2(5) = StringTable.GetString(946729) & _rowValues2(5)
                        End If
                        ' With NoInt = 0, DF(0) and DF(1) go to cells 6 and 7 under the same
                        ' N-dependent cutoff as DFFITS. Otherwise only DF(1) is shown, in cell 6,
                        ' and cell 7 stays empty.
                        If _regression.NoInt = 0 Then
                            _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.DF(0), _regression.FmtStd)
                            _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.DF(1), _regression.FmtStd)
                            If _currentRow.DF(0) <> -1.7E+308 Then
                                If _regression.N < 30 Then
                                    If Math.Abs(_currentRow.DF(0)) > 1 Then _rowValues2(6) = StringTable.GetString(946729) & _rowValues2(6)
                                Else
                                    If Math.Abs(_currentRow.DF(0)) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(6) = StringTable.GetString(946729) & _rowValues2(6)
                                End If
                            End If
                            If _currentRow.DF(1) <> -1.7E+308 Then
                                If _regression.N < 30 Then
                                    If Math.Abs(_currentRow.DF(1)) > 1 Then _rowValues2(7) = StringTable.GetString(946729) & _rowValues2(7)
                                Else
                                    If Math.Abs(_currentRow.DF(1)) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(7) = StringTable.GetString(946729) & _rowValues2(7)
                                End If
                            End If
                        Else
                            ' Without an intercept only DF(1) is printed, and its cutoff is still
                            ' 1 below N = 30; e.g. DF(1) = 1.4 with N = 12 is flagged.
                            _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.DF(1), _regression.FmtStd)
                            If _currentRow.DF(1) <> -1.7E+308 Then
                                If _regression.N < 30 Then
                                    If Math.Abs(_currentRow.DF(1)) > 1 Then _rowValues2(6) = StringTable.GetString(946729) & _rowValues2(6)
                                Else
                                    If Math.Abs(_currentRow.DF(1)) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(6) = StringTable.GetString(946729) & _rowValues2(6)
                                End If
                            End If
                        End If
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 6
                    If _regression.AllRows = 1 Or Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        ' Table 6 pairs Residual, StdResid and RStudent each with a bar cell, so
                        ' it needs cell 8 and the eight-cell WriteRow overload.
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.Residual, _regression.FmtRes)
                        ' FormatBar receives the absolute value, the table-wide maximum for that
                        ' measure held in _regression, and 15. Each bar is therefore built against
                        ' the largest value in the table, not just this row.
                        _rowValues2(4) = ValueFormatter.FormatBar(Math.Abs(_currentRow.Residual), _regression.MaxResid, 15)

                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.StdResid, _regression.FmtStd)
                        _rowValues2(6) = ValueFormatter.FormatBar(Math.Abs(_currentRow.StdResid), _regression.MaxStdResid, 15)

                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.RStudent, _regression.FmtStd)
                        _rowValues2(8) = ValueFormatter.FormatBar(Math.Abs(_currentRow.RStudent), _regression.MaxRstudent, 15)

                        ' Only the RStudent value cell gets the 946729 prefix; its bar cell in
                        ' cell 8 is left as built.
                        If _currentRow.RStudent <> -1.7E+308 Then
                            If Math.Abs(_currentRow.RStudent) > 2 Then _rowValues2(7) = StringTable.GetString(946729) & _rowValues2(7)
                        End If
                        ' This overload takes eight cells. Columns 2 and 3 are written with kind 0
                        ' line style, and the others use Dbl.
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), 0, (_rowValues2(3)), 0, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, (_rowValues2(8)), _regression.Dbl, _document)
                    End If
                Case 7
                    If _regression.AllRows = 1 Or Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        ' Table 7 pairs DFFITS, Cook and DF(1) each with a bar, and flags them
                        ' with the same cutoffs as table 5.
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.DFFITS, _regression.FmtStd)
                        _rowValues2(4) = ValueFormatter.FormatBar(Math.Abs(_currentRow.DFFITS), _regression.MaxDffits, 15)

                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.Cook, _regression.FmtStd)
                        _rowValues2(6) = ValueFormatter.FormatBar(Math.Abs(_currentRow.Cook), _regression.MaxCooksD, 15)

                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.DF(1), _regression.FmtStd)
                        _rowValues2(8) = ValueFormatter.FormatBar(Math.Abs(_currentRow.DF(1)), _regression.MaxDFBeta, 15)

                        ' With N = 25, the DFFITS cutoff is 1, so a DFFITS of -1.3 is flagged
                        ' through its absolute value.
                        If _currentRow.DFFITS <> -1.7E+308 Then
                            If _regression.N < 30 Then
                                If Math.Abs(_currentRow.DFFITS) > 1 Then _rowValues2(3) = StringTable.GetString(946729) & _rowValues2(3)
                            Else
                                If Math.Abs(_currentRow.DFFITS) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(3) = StringTable.GetString(946729) & _rowValues2(3)
                            End If

                        End If
                        If _currentRow.Cook <> -1.7E+308 Then
                            If Math.Abs(_currentRow.Cook) > 0.5 Then _rowValues2(5) = StringTable.GetString(946729) & _rowValues2(5)
                            If Math.Abs(_currentRow.Cook) > 1 Then _rowValues2(5) = StringTable.GetString(193246) & _rowValues2(5)
                        End If
                        If _currentRow.DF(1) <> -1.7E+308 Then
                            If _regression.N < 30 Then
                                If Math.Abs(_currentRow.DF(1)) > 1 Then _rowValues2(7) = StringTable.GetString(946729) & _rowValues2(7)
                            Else
                                If Math.Abs(_currentRow.DF(1)) > 2 / Math.Sqrt(1 / _regression.N) Then _rowValues2(7) = StringTable.GetString(946729) & _rowValues2(7)
                            End If

                        End If

                        ' Uses the same eight-cell call as table 6, with cells 2 and 3 written
                        ' using line style 0.
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), 0, (_rowValues2(3)), 0, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, (_rowValues2(8)), _regression.Dbl, _document)
                    End If
                Case 8
                    If _regression.AllRows = 1 Or Math.Abs(_currentRow.RStudent) > 2 And _currentRow.RStudent <> -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)

                        ' Table 8 pairs RStudent, Cook and Hat each with a bar. Unlike table 4,
                        ' Hat gets no flag here.
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.RStudent, _regression.FmtStd)
                        _rowValues2(4) = ValueFormatter.FormatBar(Math.Abs(_currentRow.RStudent), _regression.MaxRstudent, 15)

                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.Cook, _regression.FmtStd)
                        _rowValues2(6) = ValueFormatter.FormatBar(Math.Abs(_currentRow.Cook), _regression.MaxCooksD, 15)

                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.Hat, _regression.FmtStd)
                        _rowValues2(8) = ValueFormatter.FormatBar(Math.Abs(_currentRow.Hat), _regression.MaxHat, 15)

                        ' The Cook flags come before the RStudent flag in this table. Each edits
                        ' only its own cell, so the order does not change the output.
                        If _currentRow.Cook <> -1.7E+308 Then
                            If Math.Abs(_currentRow.Cook) > 0.5 Then _rowValues2(5) = StringTable.GetString(946729) & _rowValues2(5)
                            If Math.Abs(_currentRow.Cook) > 1 Then _rowValues2(5) = StringTable.GetString(193246) & _rowValues2(5)
                        End If

                        If _currentRow.RStudent <> -1.7E+308 Then
                            If Math.Abs(_currentRow.RStudent) > 2 Then _rowValues2(3) = StringTable.GetString(946729) & _rowValues2(3)
                        End If

                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), 0, (_rowValues2(3)), 0, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, (_rowValues2(8)), _regression.Dbl, _document)
                    End If
                Case 9
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        ' Tables 9 and 10 put YV before XV and add XP in cell 4.
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.XP, _regression.FmtX)
                        ' The difference XV − XP is stored in XT.StdError and printed in cell 5
                        ' with the X format; XV = 4.2 and XP = 3.9 give 0.3. If either value is
                        ' -1.7E+308, the cell gets -1.7E+308 instead. The assignment changes
                        ' _currentRow for the rest of this pass.
                        If _currentRow.XV <> -1.7E+308 And _currentRow.XP <> -1.7E+308 Then
                            _currentRow.XT.StdError = _currentRow.XV - _currentRow.XP
                        Else
                            _currentRow.XT.StdError = -1.7E+308
                        End If
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.XT.StdError, _regression.FmtX)
                        ' The lower and upper values printed here are the ones already held in XT,
                        ' since this branch only overwrites XT.StdError.
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.XT.Lower, _regression.FmtX)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.XT.Upper, _regression.FmtX)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 10
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.XP, _regression.FmtX)
                        If _currentRow.XV <> -1.7E+308 And _currentRow.XP <> -1.7E+308 Then
                            ' Table 10 repeats table 9 with XM instead of XT, storing XV − XP in
                            ' XM.StdError.
                            _currentRow.XM.StdError = _currentRow.XV - _currentRow.XP
                        Else
                            _currentRow.XM.StdError = -1.7E+308
                        End If
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.XM.StdError, _regression.FmtX)
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.XM.Lower, _regression.FmtX)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.XM.Upper, _regression.FmtX)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 11
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        ' Table 11 matches table 1 except that the last three cells come from YS.
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.YS.StdError, _regression.FmtSE)
                        _rowValues2(6) = ValueFormatter.FormatValue(_currentRow.YS.Lower, _regression.FmtY)
                        _rowValues2(7) = ValueFormatter.FormatValue(_currentRow.YS.Upper, _regression.FmtY)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 12
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = _regression.RowUsed(_sortCount)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YV, _regression.FmtY)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.Residual, _regression.FmtRes)
                        ' _rowIndex2 tracks the last filled cell, starting after the residual in
                        ' cell 5. With WP > 0 and FP > 0, UM goes to cell 6 and LM to cell 7. With
                        ' only FP > 0, LM lands in cell 6 and cell 7 stays empty.
                        _rowIndex2 = 5
                        If (_regression.WP > 0) Then
                            _rowIndex2 = _rowIndex2 + 1
                            _rowValues2(_rowIndex2) = ValueFormatter.FormatValue(_currentRow.UM, _regression.FmtRes)
                        End If
                        If (_regression.FP > 0) Then
                            _rowIndex2 = _rowIndex2 + 1
                            _rowValues2(_rowIndex2) = ValueFormatter.FormatValue(_currentRow.LM, _regression.FmtRes)
                        End If
                        ' Always sends seven cells, so cells not filled above pass as Nothing from
                        ' the fresh array.
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, (_rowValues2(6)), _regression.Dbl, (_rowValues2(7)), _regression.Dbl, _document)
                    End If
                Case 13
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        ' Tables 13 and 14 have no row-number column. They write five cells
                        ' starting with X, through the five-cell WriteRow overload.
                        _rowValues2(1) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YM.StdError, _regression.FmtSE)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YM.Lower, _regression.FmtY)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.YM.Upper, _regression.FmtY)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, _document)
                    End If
                Case 14
                    If _regression.AllRows = 1 Or _currentRow.YV = -1.7E+308 Then
                        If ([Step] = 0) Then RegressionMethods.WriteRegressionReport((1), _labelCount, _regression, _rulers, _document, _labelsText)
                        [Step] = ReportSettings.PageLayout.CurrentPage
                        _rowValues2(1) = ValueFormatter.FormatValue(_currentRow.XV, _regression.FmtX)
                        _rowValues2(2) = ValueFormatter.FormatValue(_currentRow.YE, _regression.FmtY)
                        ' Table 14 matches table 13 but takes the last three cells from YP, just
                        ' as table 2 differs from table 1.
                        _rowValues2(3) = ValueFormatter.FormatValue(_currentRow.YP.StdError, _regression.FmtSE)
                        _rowValues2(4) = ValueFormatter.FormatValue(_currentRow.YP.Lower, _regression.FmtY)
                        _rowValues2(5) = ValueFormatter.FormatValue(_currentRow.YP.Upper, _regression.FmtY)
                        ReportPrinter.WriteRow((_rowValues2(1)), _regression.Dbl, (_rowValues2(2)), _regression.Dbl, (_rowValues2(3)), _regression.Dbl, (_rowValues2(4)), _regression.Dbl, (_rowValues2(5)), _regression.Dbl, _document)
                    End If
            End Select
            ' A Step of 0 makes the next written row first write the report heading again. Step is
            ' reset when the page reaches PageLimit or on the last row of the table, so the heading
            ' repeats on each new page.
            If ([Step] = ReportSettings.PageLayout.PageLimit) Or (_sortCount = Dimension) Then [Step] = 0
        Next
        ' Closes the table with a blank line. It is written even when no row passed the filter, as
        ' long as Dimension was not 0 and the width check passed.
        ReportPrinter.WriteBlankLine(_document)
        ' Tables 1 to 12 write the notes section with their own number. Table 13 reuses section 1
        ' and table 14 reuses section 2, the tables that print the same YM and YP columns.
        If (_regression.Notes = 1) Then
            Select Case _labelCount
                Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12
                    RegressionMethods.WriteReportSection(_labelCount, _document)
                Case 13
                    RegressionMethods.WriteReportSection((1), _document)
                Case 14
                    RegressionMethods.WriteReportSection((2), _document)
            End Select
            ReportPrinter.WriteBlankLine(_document)
        End If
    End Sub
End Class
End Namespace
