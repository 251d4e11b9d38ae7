' Writes one Mann-Whitney result section through ReportPrinter, with HeData carrying the output
' state between calls. It first sizes the output width from three row flags, then prints a title
' chosen by Mode. A two-row table follows with U, rank sums, means and sigma from
' MannWhitneyPrimary, then up to three result rows whose probabilities are compared with
' _currentValue. Tab stops are set and applied before the rows that depend on them. When Chi is
' set and both columns hold data, the same figures are also gathered into one text in
' Categories(1) and passed to PatternCatalog.WriteTable.
Imports FENBEFEN.Enums

Namespace Reporting
    Partial Friend NotInheritable Class ScatterPlotBuilder
        ''' <summary>
        ''' Runs in one pass. testname, DProb, zprob and zprobcc are filled in the result-row blocks
        ''' and read again in the Chi block near the end, so those blocks must stay ahead of it.
        ''' </summary>
        Private Sub BuildReport()
            ' This subroutine writes the reports.
            Dim testname As String
            ' Besides holding a probability, DProb is set to -1.7E+308 when ties exist, and the
            ' Chi block tests for that exact value to leave out the exact-probability text.
            Dim zprob, zprobcc, DProb As Double
            Dim ColTall, ColWidth As Integer

            HeData.FirstSectionTitle = 1
            ' Width grows with the three row flags SubtitleOffset, FooterOffset and PageCount.
            ' With all three at 1 it is 15 + 2 + 1 + 1 = 19.
            ReportSettings.PageLayout.OutputWidth = 15 + (2 * SubtitleOffset) + FooterOffset + PageCount
            ' With Chi set, a further three times each flag is added, so the example above becomes
            ' 19 + 3 + 3 + 3 = 28.
            If Chi Then
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + ((3 * SubtitleOffset) + (3 * FooterOffset) + (3 * PageCount))
            End If

            'RULER
            HeData.TitleRuler = _rulers(1)
            ' The title block goes out first. DoEvents then lets pending events run before ruler 7
            ' and formatting are applied to the lines that follow.
            Call ReportPrinter.WriteTitleBlock(HeData)
            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyTabStops(_rulers(7), HeData)
            Call ReportPrinter.ApplyFormatting(HeData, 1, 1)
            ' Only Mode values 145, 415 and 416 get a section title; any other value writes none
            ' here.
            If (Mode = 145) Then
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(967695), 0, HeData)
            Else
                If (Mode = 415) Then
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(967859), 0, HeData)
                Else
                    If (Mode = 416) Then
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(968021), 0, HeData)
                    End If
                End If
            End If

            ' The fixed 75 and 40 are passed with SectionCount and _sectionLists, so this section
            ' is registered before its body is written.
            ColTall = 75
            ColWidth = 40
            Call ReportPrinter.AddSectionEntry(ColTall, ColWidth, SectionCount, _sectionLists)

            'TITLES
            Call ReportPrinter.WriteBlankLine(HeData)
            Call ReportPrinter.ApplyFormatting(HeData, 1, 1)

            'CREATE COLUMN TITLES
            Call ReportPrinter.SetRulerSixTabStops(_rulers(8), 7, 0.5, 2, 2.9, 3.9, 4.8, 5.9, 6.8, 0, 0, 0, 0, 0, 0, 0)
            ' Ruler 8 has just been given seven stops, one per value from 0.5 to 6.8. Applying it
            ' here makes the two header rows and the two data rows line up on those stops.
            Call ReportPrinter.ApplyTabStops(_rulers(8), HeData)
            ' Header rows are written with nonzero formatting arguments, and data rows later
            ' switch to 0, 0.
            Call ReportPrinter.ApplyFormatting(HeData, 1, 0)
            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(968199), 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, StringTable.GetString(670495), 0, HeData)
            Call ReportPrinter.ApplyFormatting(HeData, 1, 1)
            Call ReportPrinter.WriteRow(StringTable.GetString(968210), 0, StringTable.GetString(798039), 0, StringTable.GetString(968227), 0, StringTable.GetString(796493), 0, StringTable.GetString(796493), 0, HeData)

            'CREATE REPORT
            Call ReportPrinter.ApplyFormatting(HeData, 0, 0)
            ' The row labelled VarName(1) then VarName(2) shows index 2 of U, SumRanks and Wnmean,
            ' and the next row reverses both the label and the index. wnsigma has no index and
            ' appears in both rows.
            Call ReportPrinter.WriteRow(MannWhitneyPrimary.VarName(1) & StringTable.GetString(233980) & MannWhitneyPrimary.VarName(2), 0, MannWhitneyPrimary.U(2), Offset2, MannWhitneyPrimary.SumRanks(2), Offset2, MannWhitneyPrimary.Wnmean(2), Offset2, MannWhitneyPrimary.wnsigma, Offset2, HeData)

            Call ReportPrinter.WriteRow(MannWhitneyPrimary.VarName(2) & StringTable.GetString(233980) & MannWhitneyPrimary.VarName(1), 0, MannWhitneyPrimary.U(1), Offset2, MannWhitneyPrimary.SumRanks(1), Offset2, MannWhitneyPrimary.Wnmean(1), Offset2, MannWhitneyPrimary.wnsigma, Offset2, HeData)

            Call ReportPrinter.WriteBlankLine(HeData)

            ' Tie-set count and multiplicity are printed here. The result rows below also depend
            ' on NumTieSets being zero to show an exact probability.
            Call ReportPrinter.WriteCells(StringTable.GetString(968246) & Format(MannWhitneyPrimary.NumTieSets) & StringTable.GetString(968297) & Format(MannWhitneyPrimary.Multiplicity), 0, HeData)
            ' Ruler 8 is reset to five stops for the result table. Any row written after this uses
            ' the new positions, not the seven used above.
            Call ReportPrinter.SetRulerSixTabStops(_rulers(8), 5, 0.5, 2.2, 3.8, 4.7, 5.6, 1, 1, 0, 0, 0, 0, 0, 0, 0)
            Call ReportPrinter.ApplyTabStops(_rulers(8), HeData)

            Call ReportPrinter.ApplyFormatting(HeData, 1, 1)

            ' Header rows for the result table depend on Mode. 145 writes a blank line and two
            ' rows, while 415 and 416 write three rows that differ only in one cell of the second
            ' row.
            Select Case Mode
                Case 145
                    Call ReportPrinter.WriteBlankLine(HeData)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, "", 0, StringTable.GetString(968350), 0, StringTable.GetString(796544), 0, HeData)
                    Call ReportPrinter.WriteRow(StringTable.GetString(869722), 0, StringTable.GetString(968361), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
                Case 415
                    Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, "", 0, StringTable.GetString(968350), 0, StringTable.GetString(962017), 0, HeData)
                    Call ReportPrinter.WriteRow(StringTable.GetString(869722), 0, StringTable.GetString(968361), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
                Case 416
                    Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, HeData)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(797597), 0, "", 0, StringTable.GetString(968350), 0, StringTable.GetString(962322), 0, HeData)
                    Call ReportPrinter.WriteRow(StringTable.GetString(869722), 0, StringTable.GetString(968361), 0, StringTable.GetString(797137), 0, StringTable.GetString(799963), 0, _defaultLabel, 0, HeData)
            End Select

            Call ReportPrinter.ApplyFormatting(HeData, 0, 0)

            ' testname labels every result row. For 145 it appends Mu. For 415 and 416 it names
            ' column 2 before column 1 and uses Abs(Mu), so Mu = -0.5 prints as 0.5.
            Select Case Mode
                Case 145
                    If (Alternative = _AlternativeHypo.NotEqual) Then
                        testname = StringTable.GetString(968384) & Format(Mu)
                    Else
                        If (Alternative = _AlternativeHypo.LessThan) Then
                            testname = StringTable.GetString(968419) & Format(Mu)
                        Else
                            If (Alternative = _AlternativeHypo.GreaterThan) Then
                                testname = StringTable.GetString(968454) & Format(Mu)
                            End If
                        End If
                    End If
                Case 415
                    If (Alternative = _AlternativeHypo.LessThan) Then
                        ' 415 and 416 swap the trailing strings 339469 and 1743 between the
                        ' LessThan and GreaterThan cases.
                        testname = StringTable.GetString(968489) & _columns(2).ColumnName & StringTable.GetString(968496) & _columns(1).ColumnName & StringTable.GetString(339469) & Format(System.Math.Abs(Mu))
                    Else
                        If (Alternative = _AlternativeHypo.GreaterThan) Then
                            testname = StringTable.GetString(968489) & _columns(2).ColumnName & StringTable.GetString(968509) & _columns(1).ColumnName & StringTable.GetString(1743) & Format(System.Math.Abs(Mu))
                        End If
                    End If
                Case 416
                    If (Alternative = _AlternativeHypo.LessThan) Then
                        testname = StringTable.GetString(968489) & _columns(2).ColumnName & StringTable.GetString(968496) & _columns(1).ColumnName & StringTable.GetString(1743) & Format(System.Math.Abs(Mu))
                    Else
                        If (Alternative = _AlternativeHypo.GreaterThan) Then
                            testname = StringTable.GetString(968489) & _columns(2).ColumnName & StringTable.GetString(968509) & _columns(1).ColumnName & StringTable.GetString(339469) & Format(System.Math.Abs(Mu))
                        End If
                    End If
            End Select

            ' ReDim without Preserve clears values from any earlier call. Indices 1 to 5 hold the
            ' five cells of each result row.
            ReDim _cellValues(5)

            ' Each of the three flags is tested as a truth value, so any nonzero value writes its
            ' row.
            If (SubtitleOffset) Then
                _cellValues(1) = testname : _cellValues(2) = StringTable.GetString(968522) : _cellValues(3) = ""
                ' An exact probability is chosen only when there are no tie sets; with ties the
                ' cell is left blank.
                If (MannWhitneyPrimary.NumTieSets = 0) Then
                    If Alternative = _AlternativeHypo.NotEqual Then
                        DProb = MannWhitneyPrimary.ExactProb.Both
                    Else : If Alternative = _AlternativeHypo.LessThan Then
                            DProb = MannWhitneyPrimary.ExactProb.Lower
                        Else : If Alternative = _AlternativeHypo.GreaterThan Then
                                DProb = MannWhitneyPrimary.ExactProb.Upper
                            End If
                        End If
                    End If
                    _cellValues(4) = ValueFormatter.FormatValue(DProb, FirstLabel)
                    ' Picks one of two labels by comparing with _currentValue. For example, DProb
                    ' 0.03 with _currentValue 0.05 gives string 199614, and 0.07 gives 199621;
                    ' equal values take the first.
                    If (DProb <= _currentValue) Then
                        _cellValues(5) = StringTable.GetString(199614)
                    Else
                        _cellValues(5) = StringTable.GetString(199621)
                    End If
                Else
                    _cellValues(4) = ""
                    ' Sentinel value checked again in the Chi block so the exact-probability text
                    ' is skipped when ties were present.
                    DProb = -1.7E+308
                End If
                ' Cell 2 (the row label) goes in the first column and testname in the second, the
                ' reverse of their array order.
                Call ReportPrinter.WriteRow(_cellValues(2), 0, _cellValues(1), 0, _cellValues(3), 0, _cellValues(4), 0, _cellValues(5), 0, HeData)
            End If

            ' Uncorrected z row. For every alternative the z cell is the same
            ' MannWhitneyPrimary.Z, and only the probability taken from ZProb changes.
            If (FooterOffset) Then
                _cellValues(1) = testname : _cellValues(2) = StringTable.GetString(759162)
                If (Alternative = _AlternativeHypo.NotEqual) Then
                    zprob = MannWhitneyPrimary.ZProb.Both
                    _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.Z, GroupName)
                Else
                    If (Alternative = _AlternativeHypo.LessThan) Then
                        zprob = MannWhitneyPrimary.ZProb.Lower
                        _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.Z, GroupName)
                    Else
                        If (Alternative = _AlternativeHypo.GreaterThan) Then
                            zprob = MannWhitneyPrimary.ZProb.Upper
                            _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.Z, GroupName)
                        End If
                    End If
                End If
                ' zprob is compared with _currentValue in the same way as DProb above, and the
                ' result is kept for the Chi text.
                _cellValues(4) = ValueFormatter.FormatValue(zprob, FirstLabel)
                If (zprob <= _currentValue) Then
                    _cellValues(5) = StringTable.GetString(199614)
                Else
                    _cellValues(5) = StringTable.GetString(199621)
                End If
                Call ReportPrinter.WriteRow(_cellValues(2), 0, _cellValues(1), 0, _cellValues(3), 0, _cellValues(4), 0, _cellValues(5), 0, HeData)
            End If

            ' Third row uses the zcc and zProbcc values, selected by Alternative like the rows
            ' above.
            If (PageCount) Then
                _cellValues(1) = testname : _cellValues(2) = StringTable.GetString(968535)
                If (Alternative = _AlternativeHypo.NotEqual) Then
                    zprobcc = MannWhitneyPrimary.zProbcc.Both
                    ' For the two-sided case the printed value is negated when the uncorrected Z
                    ' is below zero. For example, Z = -1.8 and zcc.Both = 1.6 prints -1.6.
                    If (MannWhitneyPrimary.Z < 0) Then
                        _cellValues(3) = ValueFormatter.FormatValue(-MannWhitneyPrimary.zcc.Both, GroupName)
                    Else
                        _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.zcc.Both, GroupName)
                    End If
                Else
                    If (Alternative = _AlternativeHypo.LessThan) Then
                        zprobcc = MannWhitneyPrimary.zProbcc.Lower
                        _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.zcc.Lower, GroupName)
                    Else
                        If (Alternative = _AlternativeHypo.GreaterThan) Then
                            zprobcc = MannWhitneyPrimary.zProbcc.Upper
                            _cellValues(3) = ValueFormatter.FormatValue(MannWhitneyPrimary.zcc.Upper, GroupName)
                        End If
                    End If
                End If
                ' zprobcc is kept past this block because the Chi text formats it again.
                _cellValues(4) = ValueFormatter.FormatValue(zprobcc, FirstLabel)
                If (zprobcc <= _currentValue) Then
                    _cellValues(5) = StringTable.GetString(199614)
                Else
                    _cellValues(5) = StringTable.GetString(199621)
                End If
                Call ReportPrinter.WriteRow(_cellValues(2), 0, _cellValues(1), 0, _cellValues(3), 0, _cellValues(4), 0, _cellValues(5), 0, HeData)
            End If

            Call ReportPrinter.WriteBlankLine(HeData)

            ' Footer sentence names column 2 before column 1. 415 and 416 share one wording and
            ' 145 has its own; other modes write none.
            Select Case Mode
                Case 145
                    Call ReportPrinter.WriteCells(StringTable.GetString(968584) & _columns(2).ColumnName & StringTable.GetString(341362) & _columns(1).ColumnName & StringTable.GetString(557114), 0, HeData)
                Case 415, 416
                    Call ReportPrinter.WriteCells(StringTable.GetString(968812) & _columns(2).ColumnName & StringTable.GetString(968825) & _columns(1).ColumnName & StringTable.GetString(968846), 0, HeData)
            End Select

            ' Extra note written only when the exact-probability row was enabled, whether or not
            ' ties blanked its value.
            If (SubtitleOffset) Then
                Call ReportPrinter.WriteCells(StringTable.GetString(969038), 0, HeData)
            End If

            ' VB And evaluates all three tests, and the block runs only when Chi is set and both
            ' columns have a positive N.
            If ((_columns(1).ColumnMeasure.N > 0) And (_columns(2).ColumnMeasure.N > 0) And Chi) Then
                ' ReDim gives indices 0 and 1, and only index 1 is filled. It starts as Nothing,
                ' and the concatenations below treat that as empty text.
                ReDim Categories(1)
                ' Exact-probability text is added only if that row was enabled and no ties
                ' replaced DProb with the sentinel.
                If SubtitleOffset And (DProb <> -1.7E+308) Then
                    Categories(1) = StringTable.GetString(969240)
                    Categories(1) = Categories(1) & StringTable.GetString(969562)
                End If
                If (FooterOffset) Then
                    Categories(1) = Categories(1) & StringTable.GetString(969683)
                    Categories(1) = Categories(1) & StringTable.GetString(970061)
                End If
                If (PageCount) Then
                    Categories(1) = Categories(1) & StringTable.GetString(970182)
                    Categories(1) = Categories(1) & StringTable.GetString(970614)
                End If
                ' These three strings are always appended, after whichever optional parts came
                ' before them.
                Categories(1) = Categories(1) & StringTable.GetString(970739)
                Categories(1) = Categories(1) & StringTable.GetString(970921)
                Categories(1) = Categories(1) & StringTable.GetString(971233)
                ' Each JoinText call adds a label, a value and a suffix to the growing text. Here
                ' the N of each column is added as text with CStr.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966940), CStr(_columns(1).ColumnMeasure.N), StringTable.GetString(5586))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966949), CStr(_columns(2).ColumnMeasure.N), StringTable.GetString(5586))

                ' The wording depends on whether FirstSample.Slope is below _currentValue; equal
                ' values take the second string.
                If FirstSample.Slope < _currentValue Then
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(566243), StringTable.GetString(966958), "")
                Else
                    Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(566243), StringTable.GetString(966965), "")
                End If

                ' Two-sided tests get one string and both one-sided alternatives share the other.
                Select Case Alternative
                    Case _AlternativeHypo.NotEqual
                        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966980), StringTable.GetString(966995), "")
                    Case Else
                        Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(966980), StringTable.GetString(967014), "")
                End Select

                ' All three probabilities are formatted whether or not their rows were written, so
                ' they carry whatever values the earlier blocks left.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(971256), ValueFormatter.FormatValue(DProb, FirstLabel), StringTable.GetString(428177))
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(971265), ValueFormatter.FormatValue(zprob, FirstLabel), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(971274), ValueFormatter.FormatValue(zprobcc, FirstLabel), "")

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568207), Format(_currentValue), "")

                ' The two pair labels use opposite column orders, matching the two data rows near
                ' the top.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967033), _columns(1).ColumnName & StringTable.GetString(233980) & _columns(2).ColumnName, "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(967042), _columns(2).ColumnName & StringTable.GetString(233980) & _columns(1).ColumnName, "")

                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568423), _columns(1).ColumnName, "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(220574), _columns(2).ColumnName, "")

                ' SumRanks(2) is listed before SumRanks(1), following the row order of the table
                ' above.
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568335), MannWhitneyPrimary.SumRanks(2), "")
                Categories(1) = ValueFormatter.JoinText(Categories(1), StringTable.GetString(568344), MannWhitneyPrimary.SumRanks(1), "")

                ' r and q start at zero and lastTextColumn at 7, and all three are handed to
                ' WriteTable with the single-entry Categories array.
                Dim r, q, lastTextColumn As Integer
                r = 0 : q = 0
                lastTextColumn = 7
                Call PatternCatalog.WriteTable(r, StringTable.GetString(965283), q, lastTextColumn, Categories, 1, 1, _rulers(1), "", HeData)

            End If

            ' Section breaks are written whether or not the Chi block ran, which closes the
            ' section in every case.
            Call ReportPrinter.WriteSectionBreaks(HeData)

        End Sub
    End Class
End Namespace
