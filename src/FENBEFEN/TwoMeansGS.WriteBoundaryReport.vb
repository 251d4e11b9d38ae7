Imports Reporting
Imports System.Math

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' Writes the boundary table for look WhichCI, with one row per planned stage from 1 to
    ''' _sampleCount. The columns depend on _looks(0).GSDesign. A design outside 1 to 9 gets the
    ''' title block but no column headers and no rows.
    ''' </summary>
    Private Sub WriteBoundaryReport(ByVal WhichCI As Integer, _
                                    ByRef FinishedFlag As Integer)
        ' The output width grows with the stage count; 5 stages give 17.
        ReportSettings.PageLayout.OutputWidth = 12 + _sampleCount
        ' The caller's value is ignored. On return FinishedFlag holds the number of rows written
        ' since the header was last printed, or 0 if the last row reached the page limit.
        FinishedFlag = 0
        ' Marker is assigned on every stage before any design branch reads it. It gets either one
        ' string-table entry or the empty string, so it never carries text over from an earlier
        ' row.
        Dim Marker As String
        ' HeaderDone only moves from 0 to 1 in this method. After the first header block it no
        ' longer affects the test, so later header reprints come only from FinishedFlag returning
        ' to 0.
        Dim HeaderDone As Integer = 0
        ' Index 0 of the reported look's cumulative BE lower-spending array is zeroed before any
        ' row is built. The rows below read stage indexes 1 and up only, and this method does not
        ' read LoSpentCum again.
        _looks(WhichCI).BE.LoSpentCum(0) = 0.0#
        ' Set once per call, before the loop. The value is already on the shared report object
        ' when the first title block is written, and it stays there for any header reprinted after
        ' a page reset.
        _report.FirstSectionTitle = 1
        ' BndZ holds one boundary at a time. Each assignment is read by the 10/-10 test and the
        ' formatting call directly after it, so its value never has to survive into the next
        ' column.
        Dim BndZ As Double
        ' Stage is both the printed row number and an index into _looks and into every boundary
        ' and information array. Those arrays must therefore reach at least index _sampleCount, or
        ' the loop reads past their ends.
        Dim Stage As Integer
        ' One ruler value is refilled by every SetRuler call. Only the ruler most recently passed
        ' to ApplyTabStops governs the lines written after it, so a Set without a following Apply
        ' changes nothing on the page.
        Dim Ruler As ReportTypes.RulerType
        ' Each design branch fills its own decision variable. None carries over between stages
        ' because each is reassigned before use.
        Dim Result1, Result2, Result3, Result4, Result5, Result6 As String

        ' With _sampleCount below 1 the loop body never runs: no title block, no rows, and
        ' FinishedFlag stays 0. The closing-note test and the section breaks after the loop are
        ' still reached.
        For Stage = 1 To _sampleCount
            ' The header block is printed before the first row through HeaderDone. It is printed
            ' again before any row that follows a page-limit reset of FinishedFlag.
            If FinishedFlag = 0 Or HeaderDone = 0 Then
                ' This is the only assignment to HeaderDone, so it cannot force a second header by
                ' itself.
                HeaderDone = 1
                ' The title ruler is reassigned from _rulers(1) on every header pass, including
                ' reprints after a page-limit reset, independently of the column rulers applied
                ' further down.
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                ' Formatting goes to (1, 1) for the section title, back to (0, 0) for the
                ' information lines, to (1, 1) again for the column titles, and to (0, 0) before
                ' the rows. The data rows depend on that last call, so these calls must stay
                ' paired.
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' The look number is appended to the title, so each look's table is labelled
                ' separately.
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1323793) & WhichCI.ToString(), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' The maximum information is read from the reported look at its own index, not
                ' from _looks(0).
                ReportPrinter.WriteCells(StringTable.GetString(1321596) & ValueFormatter.FormatValue(_looks(WhichCI).InfoMaxVal(WhichCI), _valueFormat), 0, _report)
                ' The hypothesis text always comes from _looks(0), while the maximum-information
                ' line above comes from the reported look. The two lines can therefore draw on
                ' different entries of _looks.
                ReportPrinter.WriteCells(StringTable.GetString(1321639) & _looks(0).AltHypoStr, 0, _report)
                ' A fixed string-table line follows, and then a blank line separates the
                ' information lines from the column titles.
                ReportPrinter.WriteCells(StringTable.GetString(1323860), 0, _report)
                ReportPrinter.WriteBlankLine(_report)
                ' Column titles are written in the (1, 1) state. The call after the Select returns
                ' to (0, 0) for the data rows.
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' Header cell counts must match the rows below: design 1 has 5 cells, designs 2,
                ' 3, 4 and 7 have 6, and designs 5, 6, 8 and 9 have 9. Adding a row cell without a
                ' header cell shifts the titles.
                Select Case _looks(0).GSDesign
                    ' Each SetRuler call takes a count, that many positions and that many integer
                    ' settings. Here that is 7 positions from 0.5 to 6.9 and then 7 integers.
                    ' Changing the count without changing both lists leaves the arguments out of
                    ' step.
                    Case 1
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.8, 2.8, 3.9, 4.3, 6.35, 6.9, 0, 1, 1, 1, 0, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' The group line leaves its first cell empty, so its three titles fall on
                        ' the second to fourth tab stops and sit above the columns they head.
                        ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(183066), 0, StringTable.GetString(191267), 0, _report)
                        ' Five column titles, matching the five cells that each design 1 row
                        ' writes.
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(879567), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                    ' Designs 2 and 3 share one header. Design 3 keeps whatever AlternativeHypo
                    ' value _looks(0) already holds.
                    Case 2, 3
                        If _looks(0).GSDesign = 2 Then
                            ' Designs 2, 5 and 8 force AlternativeHypo to 2 on the shared
                            ' _looks(0). The change outlasts this call and decides every tail and
                            ' boundary chosen in the rows. The row loop sets it again for the same
                            ' designs.
                            _looks(0).AlternativeHypo = 2
                        End If
                        ' The group header line uses a 7-stop ruler. The 9-stop ruler must be
                        ' applied before the column-title line, so each ApplyTabStops call has to
                        ' stay between the lines it serves.
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' This group line has four cells on the 7-stop ruler. The 9-stop ruler is
                        ' applied only afterwards, for the six column titles.
                        ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                        ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7.0#, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' Six column titles, matching the six cells of each design 2 or 3 row.
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1322938), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                    ' Design 4's header uses the same rulers and group line as designs 2 and 3. It
                    ' differs only in the two boundary column titles and does not force
                    ' AlternativeHypo.
                    Case 4
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                        ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7.0#, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' Six titles again, lining up with the six cells of each design 4 row.
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(183066), 0, StringTable.GetString(183110), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                    Case 5, 6
                        ' Design 5 is forced here, before the group titles are chosen below. For
                        ' design 5 the titles therefore always come out in the AlternativeHypo = 2
                        ' order, and only design 6 can take either order.
                        If _looks(0).GSDesign = 5 Then
                            _looks(0).AlternativeHypo = 2
                        End If
                        ' This first 7-stop ruler serves only the group-title line. A second
                        ' 7-stop ruler and then a 9-stop ruler follow, and each is applied just
                        ' before the one line it lays out.
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 3.1, 5.4, 6.25, 6.15, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' The two group titles swap places with AlternativeHypo. This matches the
                        ' rows, where columns 1 and 4 swap which tail of |z| they show.
                        If _looks(0).AlternativeHypo = 2 Then
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(1323967), 0, StringTable.GetString(1324020), 0, _report)
                        Else
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(1324020), 0, StringTable.GetString(1323967), 0, _report)
                        End If
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.5, 3.1, 3.8, 5.4, 6.25, 6.9, 0, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' The middle line writes the same pair of string-table entries twice, one
                        ' pair under each group title, and puts one more title in the sixth cell.
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1324073), 0, StringTable.GetString(585775), 0, StringTable.GetString(1324073), 0, StringTable.GetString(191267), 0, _report)
                        ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.5, 2.3, 3.1, 3.8, 4.6, 5.4, 6.25, 6.4, 0, 1, 1, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ' Nine column titles, matching the nine cells of each design 5 or 6 row.
                        ' The entry that heads cell 1 appears again at cell 4, the second observed
                        ' column.
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1323120), 0, StringTable.GetString(817308), 0, StringTable.GetString(1322938), 0, StringTable.GetString(1323141), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                    ' Design 7's header is the same as design 4's, call for call and argument for
                    ' argument.
                    Case 7
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.7, 3.6, 4.7, 6.25, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ReportPrinter.WriteCells("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1322876), 0, StringTable.GetString(191267), 0, _report)
                        ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.7, 2.7, 3.6, 4.7, 5.1, 6.15, 6.35, 7.0#, 0, 1, 1, 1, 1, 0, 0, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(183066), 0, StringTable.GetString(183110), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                    ' Designs 8 and 9 repeat the design 5 and 6 header exactly. Design 8 takes the
                    ' forced orientation just as design 5 does.
                    Case 8, 9
                        If _looks(0).GSDesign = 8 Then
                            _looks(0).AlternativeHypo = 2
                        End If
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 3.1, 5.4, 6.25, 6.15, 6.35, 6.9, 0, 1, 1, 1, 1, 0, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        If _looks(0).AlternativeHypo = 2 Then
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(1323967), 0, StringTable.GetString(1324020), 0, _report)
                        Else
                            ReportPrinter.WriteCells("", 0, StringTable.GetString(1324020), 0, StringTable.GetString(1323967), 0, _report)
                        End If
                        ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 1.5, 3.1, 3.8, 5.4, 6.25, 6.9, 0, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(585775), 0, StringTable.GetString(1324073), 0, StringTable.GetString(585775), 0, StringTable.GetString(1324073), 0, StringTable.GetString(191267), 0, _report)
                        ReportPrinter.SetRulerEightTabStops(Ruler, 9, 0.5, 1.5, 2.3, 3.1, 3.8, 4.6, 5.4, 6.25, 6.4, 0, 1, 1, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(Ruler, _report)
                        ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(817308), 0, StringTable.GetString(1322917), 0, StringTable.GetString(1323120), 0, StringTable.GetString(817308), 0, StringTable.GetString(1322938), 0, StringTable.GetString(1323141), 0, StringTable.GetString(220365), 0, StringTable.GetString(805212), 0, _report)
                End Select
                ' For a design outside 1 to 9 this call follows straight after the blank line. The
                ' table then keeps its title block but has no column titles.
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            ' The counter goes up once per row. Only its return to 0 is read inside this method.
            FinishedFlag = FinishedFlag + 1
            ' The marker goes on just one cell: the last stage of the last look. It also requires
            ' the stages actually run to equal the planned count.
            If WhichCI = _sampleCount And Stage = _sampleCount And _sampleCount = _actualStages Then
                Marker = StringTable.GetString(193246)
            Else
                Marker = ""
            End If
            ' ReDim without Preserve resets every cell each stage. A cell a branch skips, such as
            ' the observed column when the look has no statistic, then prints empty instead of
            ' keeping the previous stage's text.
            ReDim _rowValues(20)
            ' This Select must list the same designs as the header Select. An unmatched design
            ' writes no row, yet FinishedFlag still counts the stage and the page check below
            ' still runs.
            Select Case _looks(0).GSDesign
                ' Design 1 fills cells 0 to 4: stage, observed tail, BE boundary tail, information
                ' fraction with marker, and decision.
                Case 1
                    ' Inside each With block, members with a leading dot (Z, BE, BH, BFE, BFH,
                    ' InfoPropsAct) belong to the reported look, while _looks(Stage).Z is the
                    ' statistic of the row's own stage. Every row therefore shows the reported
                    ' look's boundaries at that stage index beside that stage's own statistic.
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        ' With AlternativeHypo = 2 the upper tail is shown: 1 - Φ(z) beside
                        ' HiBndZ, so z = 1.96 gives about 0.025. Otherwise the lower tail Φ(z) is
                        ' shown beside LoBndZ.
                        If _looks(0).AlternativeHypo = 2 Then
                            ' The outer test is on the reported look, _looks(WhichCI). If its
                            ' statistic is the sentinel -1.7E+308, the observed column stays empty
                            ' on every row. The inner test is on the row's own stage: a sentinel
                            ' there goes to the formatter as is rather than through the normal
                            ' CDF.
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    ' The sentinel goes to the formatter unchanged under _zFormat.
                                    ' How it prints is left to ValueFormatter.FormatValue.
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            ' For stage 3 of look 5 this reads _looks(5).BE.HiBndZ(3), not the
                            ' boundary stored on _looks(3).
                            BndZ = .BE.HiBndZ(Stage)
                            ' A boundary of exactly 10 or -10 is not turned into a probability;
                            ' the sentinel -1.7E+308 is formatted in its place. Any other value,
                            ' however large, goes through the CDF.
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                ' The replacement sentinel is formatted with _hypoFormat, the same
                                ' format a real boundary tail in this column uses.
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                ' This is the upper tail of the boundary: HiBndZ = 2.0 prints
                                ' about 0.0228.
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' This is the lower tail of the signed statistic. z = -1.96
                                    ' gives about 0.025, while z = 1.96 gives about 0.975.
                                    _rowValues(1) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            ' In this orientation only the lower BE boundary is shown, and only it
                            ' is tested for the decision below.
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                ' LoBndZ = -2.5 prints about 0.0062.
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        ' The marker is prefixed to the information-fraction cell, so that cell's
                        ' text is longer on the marked row.
                        _rowValues(3) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        ' Result1 is reset to the default label on every stage. It is replaced
                        ' only when the statistic is missing or crosses the boundary.
                        Result1 = StringTable.GetString(1321688)
                        ' A stage without a statistic gets an empty decision. Crossing needs
                        ' strict inequality, so a z equal to the boundary keeps the default label.
                        ' Designs 1, 2, 3, 4 and 7 set a stage's label from one boundary test per
                        ' orientation.
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result1 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' With HiBndZ(Stage) = 2.5, z = 2.7 gives the crossing label, while z
                            ' = 2.5 keeps the default.
                            If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                Result1 = StringTable.GetString(1323162)
                            End If
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            ' In the lower orientation, with LoBndZ(Stage) = -2.5, z = -2.6 gives
                            ' the crossing label and z = -2.4 keeps the default.
                            Result1 = StringTable.GetString(1323162)
                        End If
                        _rowValues(4) = Result1
                        ' Stages after the reported look show only their planned boundaries. The
                        ' observed value and decision are blanked after being computed, so this
                        ' overrides any label set above.
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(4) = ""
                        End If
                        ' Five cells, in the order of the five column titles written in the design
                        ' 1 header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
                    End With
                ' Designs 2 and 3 fill cells 0 to 5: stage, observed tail of |z|, BE boundary, BH
                ' boundary, information fraction with marker, and decision.
                Case 2, 3
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        If _looks(0).GSDesign = 2 Then
                            _looks(0).AlternativeHypo = 2
                        End If
                        ' As in design 1, the outer test is on the reported look and the inner
                        ' test is on the stage's own statistic.
                        If .Z <> -1.7E+308 Then
                            If _looks(Stage).Z = -1.7E+308 Then
                                _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                            Else
                                ' Abs makes the observed value a one-sided tail of |z| in either
                                ' orientation. z = -2.0 and z = 2.0 both give 1 - Φ(2.0), about
                                ' 0.0228.
                                _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _zFormat)
                            End If
                        End If
                        If _looks(0).AlternativeHypo = 2 Then
                            ' With AlternativeHypo = 2, BE.HiBndZ = 2.5 prints 1 - Φ(2.5), about
                            ' 0.0062.
                            BndZ = .BE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' In this orientation BE.HiBndZ is shown as an upper tail and
                            ' BH.LoBndZ as a lower tail, Φ(bound). In the other orientation the
                            ' two swap tails.
                            BndZ = .BH.LoBndZ(Stage)
                            ' BH.LoBndZ = -1.0 prints Φ(-1.0), about 0.1587.
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            ' In the other orientation, BE.LoBndZ = -2.0 prints Φ(-2.0), about
                            ' 0.0228, and BH.HiBndZ = 1.0 then prints 1 - Φ(1.0), about 0.1587.
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BH.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        ' The information fraction moves to cell 4 here because this layout has
                        ' two boundary columns.
                        _rowValues(4) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        ' BE is tested before BH, so if z passes both, only the BE label appears.
                        Result2 = StringTable.GetString(1321688)
                        ' As in design 1, a missing statistic clears the label and each crossing
                        ' needs strict inequality.
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result2 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' Take BE.HiBndZ = 2.8 and BH.LoBndZ = 0.3. Then z = 3.0 gives the BE
                            ' label, z = 0.1 gives the BH label, and z = 1.5 keeps the default.
                            If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                Result2 = StringTable.GetString(1323213)
                            ElseIf _looks(Stage).Z < .BH.LoBndZ(Stage) Then
                                Result2 = StringTable.GetString(1323250)
                            End If
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            ' The other orientation mirrors the tests: below BE.LoBndZ is checked
                            ' first, then above BH.HiBndZ.
                            Result2 = StringTable.GetString(1323213)
                        ElseIf _looks(Stage).Z > .BH.HiBndZ(Stage) Then
                            Result2 = StringTable.GetString(1323250)
                        End If
                        _rowValues(5) = Result2
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(5) = ""
                        End If
                        ' Six cells, matching the six column titles of the design 2 and 3 header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
                    End With
                ' Design 4 fills cells 0 to 5 like designs 2 and 3, but with BFE in place of BH.
                ' Its observed tail uses the signed statistic, not Abs.
                Case 4
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        ' Design 4 never forces AlternativeHypo, so its orientation is whatever
                        ' _looks(0) holds on entry.
                        If _looks(0).AlternativeHypo = 2 Then
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' This is a signed upper tail: z = -1.0 prints about 0.8413.
                                    ' Designs 2 and 3 would print about 0.1587 for the same z
                                    ' because of Abs.
                                    _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            ' BE.HiBndZ is shown as an upper tail here, as in design 1.
                            BndZ = .BE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' In this orientation both boundary columns are shown as upper tails,
                            ' 1 - Φ(bound), including the BFE lower bound.
                            BndZ = .BFE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' This is a signed lower tail: z = 1.0 prints about 0.8413,
                                    ' and z = -1.0 about 0.1587.
                                    _rowValues(1) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            ' In this orientation both boundary columns become lower tails,
                            ' Φ(bound). For example, BFE.HiBndZ = 0.5 prints about 0.6915.
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        _rowValues(4) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        ' Result3 starts each stage as the default label and is replaced only by
                        ' the tests below.
                        Result3 = StringTable.GetString(1321688)
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result3 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' The BE test comes first, so when z passes both boundaries the BFE
                            ' label never appears.
                            If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                ' Take BE.HiBndZ = 2.5 and BFE.LoBndZ = 0.0. Then z = 2.7 gives
                                ' the BE label, z = -0.4 gives the BFE label, and z = 1.2 keeps
                                ' the default.
                                Result3 = StringTable.GetString(1323287)
                            ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                Result3 = StringTable.GetString(1323320)
                            End If
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            ' Mirrored: a z below BE.LoBndZ wins over a z above BFE.HiBndZ,
                            ' because the BE test comes first.
                            Result3 = StringTable.GetString(1323287)
                        ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                            Result3 = StringTable.GetString(1323320)
                        End If
                        _rowValues(5) = Result3
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(5) = ""
                        End If
                        ' Six cells, matching the six column titles of the design 4 header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
                    End With
                ' Designs 5 and 6 fill cells 0 to 8: stage, first observed tail, BE, BFE, second
                ' observed tail, BH, BFH, information fraction with marker, and decision.
                Case 5, 6
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        If _looks(0).GSDesign = 5 Then
                            _looks(0).AlternativeHypo = 2
                        End If
                        If _looks(0).AlternativeHypo = 2 Then
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    ' The sentinel goes out with _zFormat, while real tails in
                                    ' this column use _hypoFormat. The two can therefore print in
                                    ' different formats within the same column.
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' Columns 1 and 4 are complementary tails of |z| and sum to 1.
                                    ' For z = 1.5 they show about 0.0668 and 0.9332. Which tail
                                    ' lands in which column swaps with AlternativeHypo.
                                    _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            ' In this orientation, cells 2 and 3 are upper tails, 1 - Φ(bound),
                            ' and cells 5 and 6 are lower tails, Φ(bound).
                            BndZ = .BE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' The second observed column repeats the same outer and inner sentinel
                            ' tests as the first.
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            ' BH.LoBndZ = -1.0 prints about 0.1587.
                            BndZ = .BH.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(5) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(5) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' BFH.HiBndZ = 0.8 prints Φ(0.8), about 0.7881.
                            BndZ = .BFH.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(6) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(6) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' In this orientation cell 1 is Φ(|z|) and cell 4 is 1 -
                                    ' Φ(|z|). For z = -1.5 these print about 0.9332 and 0.0668.
                                    _rowValues(1) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            ' Every boundary tail flips relative to the branch above: cells 2 and
                            ' 3 become Φ(bound), and cells 5 and 6 become 1 - Φ(bound).
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            BndZ = .BH.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(5) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(5) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFH.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(6) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(6) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        ' The information fraction with its marker sits in cell 7, just before the
                        ' decision.
                        _rowValues(7) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        ' The tests run in a fixed order: BFH first, then BFE, then BH, then BE,
                        ' with nested checks inside the first two. When z passes several
                        ' boundaries at once, the first matching branch picks the label, so
                        ' reordering changes the decision printed.
                        Result4 = StringTable.GetString(1321688)
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result4 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' Worked case with AlternativeHypo = 2, BFH.HiBndZ = 0.5, BE.HiBndZ =
                            ' 2.5, BFE.LoBndZ = 1.0 and BH.LoBndZ = -0.5. Then z = 3.0 gives entry
                            ' 1323353, z = 1.5 gives 1323447, z = 0.8 gives 1323400, z = 0.2 gives
                            ' 1323531, and z = -1.0 gives 1323484.
                            If _looks(Stage).Z > .BFH.HiBndZ(Stage) Then
                                If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                    Result4 = StringTable.GetString(1323353)
                                ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                    Result4 = StringTable.GetString(1323400)
                                Else
                                    Result4 = StringTable.GetString(1323447)
                                End If
                            ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                If _looks(Stage).Z < .BH.LoBndZ(Stage) Then
                                    Result4 = StringTable.GetString(1323484)
                                Else
                                    Result4 = StringTable.GetString(1323531)
                                End If
                            ElseIf _looks(Stage).Z < .BH.LoBndZ(Stage) Then
                                ' This is reached only when z is at most BFH.HiBndZ and at least
                                ' BFE.LoBndZ, so it can fire only when BFE.LoBndZ is below
                                ' BH.LoBndZ. With the example values above it never does.
                                Result4 = StringTable.GetString(1323250)
                            ElseIf _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                ' Likewise, this can fire only when BE.HiBndZ is below BFH.HiBndZ.
                                Result4 = StringTable.GetString(1323213)
                            End If
                        ElseIf _looks(Stage).Z < .BFH.LoBndZ(Stage) Then
                            ' The other orientation mirrors every test with the inequalities
                            ' reversed. BFH.LoBndZ, BE.LoBndZ, BFE.HiBndZ and BH.HiBndZ take the
                            ' roles of their counterparts above, and the same string entries are
                            ' used.
                            If _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                                Result4 = StringTable.GetString(1323353)
                            ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                                Result4 = StringTable.GetString(1323400)
                            Else
                                Result4 = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                            ' This is reached when z is at least BFH.LoBndZ and above BFE.HiBndZ.
                            If _looks(Stage).Z > .BH.HiBndZ(Stage) Then
                                Result4 = StringTable.GetString(1323484)
                            Else
                                Result4 = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(Stage).Z > .BH.HiBndZ(Stage) Then
                            Result4 = StringTable.GetString(1323250)
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            Result4 = StringTable.GetString(1323213)
                        End If
                        ' The decision goes into the last cell, 8.
                        _rowValues(8) = Result4
                        ' Three cells are blanked here because this layout has two observed
                        ' columns (1 and 4) as well as the decision.
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(4) = ""
                            _rowValues(8) = ""
                        End If
                        ' Nine cells, matching the nine column titles of the design 5 and 6
                        ' header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
                    End With
                ' Design 7 rows are built exactly as design 4 rows: same cells, boundary objects,
                ' tails and label entries. A change to one needs the same change to the other for
                ' the two tables to stay alike.
                Case 7
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        If _looks(0).AlternativeHypo = 2 Then
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            BndZ = .BE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' BFE.LoBndZ is shown as an upper tail, as in design 4.
                            BndZ = .BFE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(1) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(_looks(Stage).Z), _zFormat)
                                End If
                            End If
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        ' The information fraction sits in cell 4, as in design 4.
                        _rowValues(4) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        Result5 = StringTable.GetString(1321688)
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result5 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' BE is tested before BFE, so when z passes both boundaries only the
                            ' BE label appears.
                            If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                Result5 = StringTable.GetString(1323287)
                            ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                Result5 = StringTable.GetString(1323320)
                            End If
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            Result5 = StringTable.GetString(1323287)
                        ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                            Result5 = StringTable.GetString(1323320)
                        End If
                        _rowValues(5) = Result5
                        ' Stages after the reported look lose their observed value and decision,
                        ' as in the other designs.
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(5) = ""
                        End If
                        ' Six cells, matching the design 7 header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _report)
                    End With
                ' Designs 8 and 9 rows are built exactly as designs 5 and 6 rows, with design 8
                ' forced just as design 5 is.
                Case 8, 9
                    With _looks(WhichCI)
                        _rowValues(0) = Stage.ToString()
                        If _looks(0).GSDesign = 8 Then
                            _looks(0).AlternativeHypo = 2
                        End If
                        If _looks(0).AlternativeHypo = 2 Then
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' Upper tail of |z| in cell 1, with _hypoFormat for real
                                    ' values and _zFormat for the sentinel.
                                    _rowValues(1) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            BndZ = .BE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' The second observed column takes the complementary tail, so cells 1
                            ' and 4 sum to 1 whenever both are filled.
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            BndZ = .BH.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(5) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(5) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' BFH.HiBndZ is shown as a lower tail in this orientation, as in
                            ' designs 5 and 6.
                            BndZ = .BFH.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(6) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(6) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        Else
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(1) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    ' In this orientation cell 1 becomes Φ(|z|) and cell 4 becomes
                                    ' 1 - Φ(|z|).
                                    _rowValues(1) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            BndZ = .BE.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(2) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(2) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            BndZ = .BFE.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(3) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(3) = ValueFormatter.FormatValue(NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            If .Z <> -1.7E+308 Then
                                If _looks(Stage).Z = -1.7E+308 Then
                                    _rowValues(4) = ValueFormatter.FormatValue(_looks(Stage).Z, _zFormat)
                                Else
                                    _rowValues(4) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(Abs(_looks(Stage).Z)), _hypoFormat)
                                End If
                            End If
                            BndZ = .BH.HiBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(5) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(5) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                            ' BFH.LoBndZ is shown as an upper tail here.
                            BndZ = .BFH.LoBndZ(Stage)
                            If BndZ = 10.0# Or BndZ = -10.0# Then
                                _rowValues(6) = ValueFormatter.FormatValue(-1.7E+308, _hypoFormat)
                            Else
                                _rowValues(6) = ValueFormatter.FormatValue(1 - NormalDistribution.NormalCdf(BndZ), _hypoFormat)
                            End If
                        End If
                        ' The information fraction with its marker sits in cell 7.
                        _rowValues(7) = Marker & ValueFormatter.FormatValue(.InfoPropsAct(Stage), PropsFormat)
                        Result6 = StringTable.GetString(1321688)
                        If _looks(Stage).Z = -1.7E+308 Then
                            Result6 = ""
                        ElseIf _looks(0).AlternativeHypo = 2 Then
                            ' The test order matches designs 5 and 6, so the worked values given
                            ' there produce the same labels here.
                            If _looks(Stage).Z > .BFH.HiBndZ(Stage) Then
                                If _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                    Result6 = StringTable.GetString(1323353)
                                ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                    Result6 = StringTable.GetString(1323400)
                                Else
                                    Result6 = StringTable.GetString(1323447)
                                End If
                            ElseIf _looks(Stage).Z < .BFE.LoBndZ(Stage) Then
                                If _looks(Stage).Z < .BH.LoBndZ(Stage) Then
                                    Result6 = StringTable.GetString(1323484)
                                Else
                                    Result6 = StringTable.GetString(1323531)
                                End If
                            ElseIf _looks(Stage).Z < .BH.LoBndZ(Stage) Then
                                Result6 = StringTable.GetString(1323250)
                            ElseIf _looks(Stage).Z > .BE.HiBndZ(Stage) Then
                                Result6 = StringTable.GetString(1323213)
                            End If
                        ElseIf _looks(Stage).Z < .BFH.LoBndZ(Stage) Then
                            ' Mirrored orientation: being below both BFH.LoBndZ and BE.LoBndZ
                            ' gives the same entry as the first nested case above.
                            If _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                                Result6 = StringTable.GetString(1323353)
                            ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                                Result6 = StringTable.GetString(1323400)
                            Else
                                Result6 = StringTable.GetString(1323447)
                            End If
                        ElseIf _looks(Stage).Z > .BFE.HiBndZ(Stage) Then
                            If _looks(Stage).Z > .BH.HiBndZ(Stage) Then
                                Result6 = StringTable.GetString(1323484)
                            Else
                                Result6 = StringTable.GetString(1323531)
                            End If
                        ElseIf _looks(Stage).Z > .BH.HiBndZ(Stage) Then
                            Result6 = StringTable.GetString(1323250)
                        ElseIf _looks(Stage).Z < .BE.LoBndZ(Stage) Then
                            Result6 = StringTable.GetString(1323213)
                        End If
                        ' The decision goes into cell 8, after the information fraction.
                        _rowValues(8) = Result6
                        ' Three cells are cleared for later stages: the two observed columns and
                        ' the decision.
                        If WhichCI < Stage Then
                            _rowValues(1) = ""
                            _rowValues(4) = ""
                            _rowValues(8) = ""
                        End If
                        ' Nine cells, matching the design 8 and 9 header.
                        ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
                    End With
            End Select
            ' Reaching the page limit zeroes FinishedFlag, which makes the next stage reprint the
            ' whole header block.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                FinishedFlag = 0
            End If
        Next
        ' The closing note uses the same condition as the marker. The ratio divides the final
        ' look's information at the last stage by _looks(0)'s value at that stage, so 95 / 100
        ' prints 0.95 in PropsFormat. The division is in Double, so a zero denominator gives
        ' Infinity or NaN rather than an exception.
        If WhichCI = _sampleCount And _sampleCount = _actualStages Then
            ' The blank line and both note lines appear only on the last look's table, and only
            ' when the stages actually run equal the planned count.
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.WriteCells(StringTable.GetString(1323568), 0, _report)
            ' Here _looks(_sampleCount) is the reported look, because the condition requires
            ' WhichCI = _sampleCount. The two string-table entries wrap the formatted ratio.
            ReportPrinter.WriteCells(StringTable.GetString(1323782) & ValueFormatter.FormatValue(_looks(_sampleCount).InfoVal(_sampleCount) / _looks(0).InfoVal(_sampleCount), PropsFormat) & StringTable.GetString(198807), 0, _report)
        End If
        ' Section breaks are written on every call, even when no rows were printed.
        ReportPrinter.WriteSectionBreaks(_report)

    End Sub
End Class
End Namespace
