Namespace Reporting
Partial Module OddsRatioCalculator

    ''' <summary>
    ''' Writes one confidence-interval section for the statistic chosen by nClause: a heading, one
    ''' result row, and for some statistics a further header line after the row. Cases 1 to 10 and
    ''' 61 to 79 build the row from a ConLimType. Every other case passes a numeric row code to
    ''' AppendResultRow. An nClause with no matching Case writes nothing, though
    ''' RS.FirstSectionTitle is still set. Examples are 0, 17, 26, 33, 43 to 54, and anything above
    ''' 178.
    ''' </summary>
    Public Sub FillReportRow(ByRef nClause As Integer, ByRef UD As CategoryModels.ReportOptions, _
                             ByRef LPB As BootSettings.BootType, ByRef RS As ReportTypes.HeType)
        ' Only cases 10, 66, 69, 72 and 79 write to TLT. Each of them sets Value, Lower and Upper
        ' on every path it takes before passing TLT on. Every other case hands a UD field straight
        ' to the writer or sends a row code, so TLT is left untouched there.
        Dim TLT As ConfidenceLimits.ConLimType
        ' Starts at 0 on each call. Each branch makes at most one limit-range write, so that write
        ' always begins from a count of 0.
        Dim nFoot As Integer = 0
        ' This is set before the Select, so it holds for every branch, including an nClause that
        ' matches no Case.
        RS.FirstSectionTitle = 1
        ' Every branch that writes a row assigns Title just before the write call that uses it. An
        ' unmatched nClause leaves Title unassigned and unused. So do cases 10, 69 and 79 when
        ' bootstrap is inactive, because they assign it inside their LPB.Active check.
        Dim Title As String
        ' Each Case value below appears exactly once, so the Case blocks can sit in any order
        ' without changing which branch runs. Visual Basic runs only the first matching Case, so a
        ' value added twice would only ever reach its earlier block.
        Select Case nClause
            ' Case 7 shares its title with cases 11, 23, 30, 80, 85 and 90. Here, though, the
            ' interval comes from the ConLimType in UD.Ch2Lev and not from a row code.
            Case 7 '7
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                WriteLimitRange(Title, UD.Ch2Lev, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            ' Cases 6, 12, 24 and 31 share one title. This is the only one of them that reads
            ' UD.RR directly.
            Case 6 '6
                ' Cases 2 to 10 all pass 0 and 1 to WriteSectionTitles. What differs between them is
                ' the title and the ConLimType handed to WriteLimitRange.
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1197407)
                WriteLimitRange(Title, UD.RR, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            ' Case 1 is the only case from 1 to 10 whose second WriteSectionTitles argument is 0
            ' and not 1. Its title 617153 and the field UD.MD are used nowhere else in this
            ' method.
            Case 1 ' 1
                WriteSectionTitles(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(617153)
                WriteLimitRange(Title, UD.MD, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            ' Cases 2 to 5 differ only in the title and in the UD field they read: Rate1, Rate2,
            ' DR and RRate. They pass a ConLimType already held in UD, so the row shows whatever
            ' values the caller left in that field.
            Case 2 '2
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205275)
                WriteLimitRange(Title, UD.Rate1, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            Case 3 '3
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                WriteLimitRange(Title, UD.Rate2, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            Case 4 '4
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                WriteLimitRange(Title, UD.DR, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            Case 5 '5
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                WriteLimitRange(Title, UD.RRate, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
            ' Cases 8 and 9 pass the CI member nested inside a larger UD field, not a top-level
            ' ConLimType. Cases 67 and 68 do the same with meanRank1 and RankDiff.
            Case 8 '8
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(731261)
                WriteLimitRange(Title, UD.IntRateDiff.CI, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
                ' The extra header goes after the interval row, not before it. Case 67 makes the
                ' same call, and cases 9 and 68 use WriteSecondMaxNHeader in the same position.
                WriteMaxNHeader(UD, RS)
            ' Case 9's title is used again only by case 68, which also follows its row with
            ' WriteSecondMaxNHeader.
            Case 9
                WriteSectionTitles(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205380)
                WriteLimitRange(Title, UD.OddsRatio.CI, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
                WriteSecondMaxNHeader(UD, RS)
            ' Case 10 reads the bootstrap D result from LPB.P2B. Cases 69 and 79 read r and O from
            ' the same place.
            Case 10
                ' In cases 69 and 79 the heading comes before the check. Here it is inside the
                ' check, so with bootstrap inactive this case writes no heading and no row.
                If LPB.Active <> 0 Then
                    ' Only this case fills TLT.SE. The other TLT-based cases set only Value, Lower
                    ' and Upper. Element 1 of the bootstrap LCL and UCL arrays is the one read,
                    ' here and in cases 69 and 79.
                    TLT.Value = LPB.P2B.D.Value
                    TLT.SE = LPB.P2B.D.S
                    ' Unlike cases 69 and 79, no Math.Exp is applied here, so the numbers are
                    ' written on the scale stored in LPB.P2B.D. Example: Value 0.2 with LCL(1)
                    ' -0.1 and UCL(1) 0.5 is written as 0.2, -0.1 and 0.5. Nothing checks that
                    ' Value lies between the limits.
                    TLT.Lower = LPB.P2B.D.LCL(1)
                    TLT.Upper = LPB.P2B.D.UCL(1)
                    WriteSectionTitles(0, 1, UD, LPB, RS)
                    Title = StringTable.GetString(731309)
                    ' Cases 61 to 79 also pass UD.ValueMess, through WriteLimitRangeWithUnits. The
                    ' first WriteSectionTitles argument is 1 for cases 61 to 69 and 2 for cases 70 to
                    ' 79, against 0 for cases 1 to 10.
                    WriteLimitRange(Title, TLT, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, nFoot, RS)
                End If
            Case 61 '61
                ' In order, cases 61 to 63 and 67 to 69 reuse the titles of cases 3 to 5 and 8 to
                ' 10. Cases 67 to 69 also keep the trailing header or bootstrap check of cases 8
                ' to 10, so the difference lies in the UD field read.
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' This title string is shared with cases 3 and 70. The field passed, not the
                ' title, decides which interval is written.
                Title = StringTable.GetString(1205310)
                ' ValueMess is passed through unchanged so the limit row can carry it next to the
                ' numbers.
                WriteLimitRangeWithUnits(Title, UD.med1, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 62 '62
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' Case 62 reads med2 where case 61 reads med1. Its title is shared with cases 4
                ' and 71 and with the second row of every design block from case 37 onward.
                Title = StringTable.GetString(1205345)
                WriteLimitRangeWithUnits(Title, UD.med2, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 63 '63
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' Title 731232 also heads case 5 and the third row of each design block whose
                ' first WriteSection argument is 0 or 1.
                Title = StringTable.GetString(731232)
                WriteLimitRangeWithUnits(Title, UD.MedDiff, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 64 '64
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' Title 732862 here and title 1205413 in case 65 are each used by one case only,
                ' so changing either string affects only that row.
                Title = StringTable.GetString(732862)
                WriteLimitRangeWithUnits(Title, UD.GVR, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 65
                WriteSectionTitles(1, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205413)
                WriteLimitRangeWithUnits(Title, UD.MedSRankedDiff, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 66
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' Both limits have to be exactly zero to take this branch. The limits then become
                ' -1.7E+308, the value case 69 uses, while the point estimate still comes from
                ' P2T. The test reads NonParGeoMeanRatio, but the numbers written in either branch
                ' come from P2T.
                If (UD.NonParGeoMeanRatio.XBarL = 0 And UD.NonParGeoMeanRatio.XBarU = 0) Then
                    ' Value is the same P2T.GeoMeanRatio in both branches, and only the limits
                    ' depend on the test. Visual Basic's And evaluates both comparisons, which
                    ' does no harm here because neither has side effects. Example: XBarL 0 and
                    ' XBarU 0 write the ratio with both limits at -1.7E+308.
                    TLT.Value = UD.P2T.GeoMeanRatio
                    TLT.Lower = -1.7E+308
                    TLT.Upper = -1.7E+308
                Else
                    ' Example: XBarL 0 and XBarU 2.5 fail the test, so the ratio and the P2T
                    ' limits are written as they stand. Nothing checks that the ratio falls
                    ' between them.
                    TLT.Value = UD.P2T.GeoMeanRatio
                    TLT.Lower = UD.P2T.GeoMeanRatioLower
                    TLT.Upper = UD.P2T.GeoMeanRatioUpper
                End If
                ' Title 732938 is used only by this case. The heading goes out before TLT is
                ' filled, which is harmless because WriteSectionTitles is not given TLT.
                Title = StringTable.GetString(732938)
                ' TLT is a local filled only in the branch that runs. Each case that uses it sets
                ' the fields it needs before this call.
                WriteLimitRangeWithUnits(Title, TLT, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 67 '67
                WriteSectionTitles(1, 1, UD, LPB, RS)
                Title = StringTable.GetString(731261)
                WriteLimitRangeWithUnits(Title, UD.meanRank1.CI, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
                WriteMaxNHeader(UD, RS)
            Case 68 '68
                WriteSectionTitles(1, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205380)
                ' Case 68 matches case 9 in title and trailing header. It reads UD.RankDiff.CI in
                ' place of UD.OddsRatio.CI.
                WriteLimitRangeWithUnits(Title, UD.RankDiff.CI, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
                WriteSecondMaxNHeader(UD, RS)
            Case 69
                WriteSectionTitles(1, 1, UD, LPB, RS)
                ' The heading above is written whether or not bootstrap is active. Only the result
                ' row depends on LPB.Active. Case 79 follows the same order.
                If LPB.Active <> 0 Then
                    ' Math.Exp is strictly increasing, so this test gives the same result as
                    ' comparing r.Value with LCL(1) and UCL(1) directly, unless an exponential
                    ' overflows to infinity or underflows to zero. Example: Value 0.2, LCL -0.1
                    ' and UCL 0.5 become 1.221, 0.905 and 1.649, and the test passes.
                    If Math.Exp(LPB.P2B.r.Value) >= Math.Exp(LPB.P2B.r.LCL(1)) And _
                        Math.Exp(LPB.P2B.r.Value) <= Math.Exp(LPB.P2B.r.UCL(1)) Then
                        ' Math.Exp is recomputed here on the same inputs that passed the test. So
                        ' on this branch the written Value always lies between the written limits,
                        ' bounds included.
                        TLT.Value = Math.Exp(LPB.P2B.r.Value)
                        TLT.Lower = Math.Exp(LPB.P2B.r.LCL(1))
                        TLT.Upper = Math.Exp(LPB.P2B.r.UCL(1))
                    Else
                        ' This branch runs when the exponentiated value lies outside the
                        ' exponentiated limits. It also runs when any of them is NaN, since every
                        ' comparison with NaN is false. Example: Value 0.6, LCL -0.1 and UCL 0.5
                        ' give 1.822, which is above 1.649. The value and both limits then all
                        ' become -1.7E+308, whereas case 66 changes only the limits.
                        TLT.Value = -1.7E+308
                        TLT.Lower = -1.7E+308
                        TLT.Upper = -1.7E+308
                    End If
                    ' Title 731309 heads the bootstrap rows of cases 10, 69 and 79 and no others.
                    Title = StringTable.GetString(731309)
                    WriteLimitRangeWithUnits(Title, TLT, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                             UD.ValueMess, nFoot, RS)
                End If
            Case 70 '70
                ' Cases 70 and 71 read Slope1 and Slope2 under the same titles as cases 61 and 62.
                WriteSectionTitles(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                WriteLimitRangeWithUnits(Title, UD.Slope1, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 71 '71
                WriteSectionTitles(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                WriteLimitRangeWithUnits(Title, UD.Slope2, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 72 '72
                WriteSectionTitles(2, 1, UD, LPB, RS)
                ' UD has no ready ConLimType for the slope ratio, so one is put together from
                ' three separate P2T fields. Case 66 does the same for the geometric mean ratio.
                TLT.Value = UD.P2T.SlopeRatio
                TLT.Lower = UD.P2T.SlopeRatioLower
                TLT.Upper = UD.P2T.SlopeRatioUpper
                ' Title 733722 is used only here. As in the second branch of case 66, nothing
                ' checks that SlopeRatio lies between its limits before the row is written.
                Title = StringTable.GetString(733722)
                WriteLimitRangeWithUnits(Title, TLT, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 73 '73
                WriteSectionTitles(2, 1, UD, LPB, RS)
                ' Cases 73 to 78 pass a P2T field straight through as the ConLimType, so unlike
                ' case 72 they build no local copy. Titles 733757, 733780, 617065 and 733828 each
                ' appear in one case only.
                Title = StringTable.GetString(733757)
                WriteLimitRangeWithUnits(Title, UD.P2T.EQIIatXVal, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 74 '74
                WriteSectionTitles(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(733780)
                WriteLimitRangeWithUnits(Title, UD.P2T.EQIIIatXVal, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 75 '75
                WriteSectionTitles(2, 1, UD, LPB, RS)
                ' Title 731595 also heads cases 15, 25, 32, 83, 88 and 93, and each of those sends
                ' its own row code.
                Title = StringTable.GetString(731595)
                WriteLimitRangeWithUnits(Title, UD.P2T.meanXVal, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 76 '76
                WriteSectionTitles(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(617065)
                WriteLimitRangeWithUnits(Title, UD.P2T.meanYVal, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 77 '77
                WriteSectionTitles(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(733828)
                WriteLimitRangeWithUnits(Title, UD.P2T.varianceX, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 78 '78
                WriteSectionTitles(2, 1, UD, LPB, RS)
                ' Title 733853 is shared with cases 28 and 35, which print it through row codes 20
                ' and 19.
                Title = StringTable.GetString(733853)
                WriteLimitRangeWithUnits(Title, UD.P2T.varianceY, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                         UD.ValueMess, nFoot, RS)
            Case 79 '79
                WriteSectionTitles(2, 1, UD, LPB, RS)
                If LPB.Active <> 0 Then
                    ' There is no containment test here, unlike case 69. The exponentiated value
                    ' and limits are written even when the value falls outside them.
                    TLT.Value = Math.Exp(LPB.P2B.O.Value)
                    ' Example: O.Value 0.1, LCL(1) -0.2 and UCL(1) 0.4 are written as about 1.105,
                    ' 0.819 and 1.492. With O.Value 0.6 and UCL(1) 0.5, the row shows 1.822 above
                    ' an upper limit of 1.649.
                    TLT.Lower = Math.Exp(LPB.P2B.O.LCL(1))
                    TLT.Upper = Math.Exp(LPB.P2B.O.UCL(1))
                    Title = StringTable.GetString(731309)
                    WriteLimitRangeWithUnits(Title, TLT, UD.P2MessFoot, UD.P2Mess, UD.NumberFormat, _
                                             UD.ValueMess, nFoot, RS)
                End If
            ' In every case from here on that calls WriteSection, the third argument to
            ' AppendResultRow equals the first argument given to WriteSection (0, 1 or 2). Keep
            ' the two paired when adding a case.
            Case 11
                ' Cases 11 to 22 and 80 to 84 pass 2 as the second WriteSection argument. Cases 23
                ' to 29 and 85 to 89 pass 0, and cases 30 to 36 and 90 to 94 pass 1. The group-0
                ' run for 2 has eleven rows, against six for each of the other two.
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                ' The second argument is a row code that picks the result to print. The same title
                ' is reused with different codes across designs: title 730975 goes with code 1
                ' here, 2 in case 23, 3 in case 30, and the same codes again in cases 80, 85 and
                ' 90.
                AppendResultRow(Title, 1, 0, UD, RS)
            Case 12
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1197407)
                ' Title 1197407 takes codes 8, 6 and 7 in cases 12, 24 and 31. A title's code
                ' therefore does not follow a fixed offset across the three blocks.
                AppendResultRow(Title, 8, 0, UD, RS)
            Case 13
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205458)
                ' Cases 13, 14, 16, 19, 20 and 21 use titles and codes found only in this block.
                ' These rows have no counterpart under the second arguments 0 or 1.
                AppendResultRow(Title, 4, 0, UD, RS)
            Case 14
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205489)
                AppendResultRow(Title, 5, 0, UD, RS)
            Case 15
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                ' Title 731595 takes codes 13, 14 and 15 in the group-0 cases 15, 25 and 32. In
                ' the group-2 cases 83, 88 and 93 it takes codes 27, 28 and 29. Both runs ascend
                ' in the same block order: second argument 2, then 0, then 1.
                AppendResultRow(Title, 13, 0, UD, RS)
            Case 16
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(731626)
                AppendResultRow(Title, 9, 0, UD, RS)
            Case 18
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(731659)
                ' -100, -101 and -102 are the only negative row codes. They appear only with title
                ' 731659, in cases 18, 27 and 34.
                AppendResultRow(Title, -100, 0, UD, RS)
            Case 19
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205530)
                AppendResultRow(Title, 18, 0, UD, RS)
            Case 20
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205565)
                AppendResultRow(Title, 16, 0, UD, RS)
            Case 21
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205602)
                AppendResultRow(Title, 17, 0, UD, RS)
            Case 22
                WriteSection(0, 2, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                ' Title 733026 takes codes 21, 22 and 23 in cases 22, 29 and 36. The group-1 cases
                ' 81, 86 and 91 reuse those same three codes.
                AppendResultRow(Title, 21, 0, UD, RS)
                ' Count-type rows are followed by WriteCountHeader, which is written after the
                ' row. The same pattern holds wherever a count title (733026, 1205662, 1205697 or
                ' 732306) is used below.
                WriteCountHeader(UD, RS)
            Case 80
                WriteSection(1, 2, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                ' Unlike the design blocks from case 37 onward, group-1 rows here get no codes of
                ' their own. Case 80 sends code 1 just as case 11 does, and only the third
                ' argument changes from 0 to 1. Cases 85 and 90 repeat this with codes 2 and 3.
                AppendResultRow(Title, 1, 1, UD, RS)
            Case 81
                WriteSection(1, 2, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                AppendResultRow(Title, 21, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 82
                WriteSection(2, 2, UD, LPB, RS)
                Title = StringTable.GetString(1205633)
                ' Title 1205633 appears only in the group-2 cases 82, 87 and 92, with codes 24, 25
                ' and 26.
                AppendResultRow(Title, 24, 2, UD, RS)
            Case 83
                WriteSection(2, 2, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                AppendResultRow(Title, 27, 2, UD, RS)
            Case 84
                WriteSection(2, 2, UD, LPB, RS)
                Title = StringTable.GetString(731261)
                ' Title 731261 takes codes 32, 31 and 30 in cases 84, 89 and 94. These count down,
                ' while the other shared titles in these group-2 rows count up.
                AppendResultRow(Title, 32, 2, UD, RS)
            Case 23
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                AppendResultRow(Title, 2, 0, UD, RS)
            Case 24
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(1197407)
                AppendResultRow(Title, 6, 0, UD, RS)
            Case 25
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                AppendResultRow(Title, 14, 0, UD, RS)
            Case 27
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(731659)
                AppendResultRow(Title, -101, 0, UD, RS)
            Case 28
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(733853)
                ' Title 733853 appears only in the 0 and 1 blocks, with code 20 here and 19 in
                ' case 35. It has no row in the 2 block.
                AppendResultRow(Title, 20, 0, UD, RS)
            Case 29
                WriteSection(0, 0, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                AppendResultRow(Title, 22, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 85
                WriteSection(1, 0, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                AppendResultRow(Title, 2, 1, UD, RS)
            Case 86
                WriteSection(1, 0, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                AppendResultRow(Title, 22, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 87
                WriteSection(2, 0, UD, LPB, RS)
                Title = StringTable.GetString(1205633)
                ' Cases 87 to 89 are the group-2 rows for second argument 0. They reuse the titles
                ' of cases 82 to 84, and each code is one step away from its partner's: 25, 28 and
                ' 31 against 24, 27 and 32.
                AppendResultRow(Title, 25, 2, UD, RS)
            Case 88
                WriteSection(2, 0, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                AppendResultRow(Title, 28, 2, UD, RS)
            Case 89
                WriteSection(2, 0, UD, LPB, RS)
                Title = StringTable.GetString(731261)
                AppendResultRow(Title, 31, 2, UD, RS)

            Case 30
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                ' Cases 30 to 36 repeat the titles of cases 23 to 29. They send codes 3, 7, 15,
                ' -102, 19 and 23 where cases 23 to 29 send 2, 6, 14, -101, 20 and 22.
                AppendResultRow(Title, 3, 0, UD, RS)
            Case 31
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(1197407)
                AppendResultRow(Title, 7, 0, UD, RS)
            Case 32
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                AppendResultRow(Title, 15, 0, UD, RS)
            Case 34
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(731659)
                AppendResultRow(Title, -102, 0, UD, RS)
            Case 35
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(733853)
                AppendResultRow(Title, 19, 0, UD, RS)
            Case 36
                WriteSection(0, 1, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                AppendResultRow(Title, 23, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 90
                WriteSection(1, 1, UD, LPB, RS)
                Title = StringTable.GetString(730975)
                AppendResultRow(Title, 3, 1, UD, RS)
            Case 91
                WriteSection(1, 1, UD, LPB, RS)
                Title = StringTable.GetString(733026)
                AppendResultRow(Title, 23, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 92
                WriteSection(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(1205633)
                AppendResultRow(Title, 26, 2, UD, RS)
            Case 93
                WriteSection(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(731595)
                AppendResultRow(Title, 29, 2, UD, RS)
            Case 94
                WriteSection(2, 1, UD, LPB, RS)
                Title = StringTable.GetString(731261)
                AppendResultRow(Title, 30, 2, UD, RS)
            ' Each case n from 147 to 178 copies case n minus 32. It keeps the same title, the
            ' same first WriteSection argument and row-code group, and the same count header. Only
            ' the second argument, 6 lower, and the row code, 100 higher, differ. Example: case
            ' 147 matches case 115, with title 1205310, WriteSection(0, 4) against (0, 10), and
            ' code 137 against 37.
            Case 147
                ' Cases 147 to 178 form blocks that share the second WriteSection argument: 4, 6
                ' and 8, then 5, 7 and 9. Blocks whose first argument is 2 hold only four rows and
                ' leave out the 731232 and 732306 titles found in the 0 and 1 blocks.
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                AppendResultRow(Title, 137, 0, UD, RS)
            Case 148
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 150, 0, UD, RS)
            Case 149
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 156, 0, UD, RS)
            Case 150
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                ' The three count rows sit last in every six-row block, always in the title order
                ' 1205662, 1205697, 732306.
                AppendResultRow(Title, 139, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 151
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 165, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 152
                WriteSection(0, 4, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 166, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 153
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Group-1 blocks from case 115 onward have codes of their own and do not reuse the
                ' group-0 ones. Case 153 sends 153 where case 147 sends 137.
                AppendResultRow(Title, 153, 1, UD, RS)
            Case 154
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 138, 1, UD, RS)
            Case 155
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 159, 1, UD, RS)
            Case 156
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 167, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 157
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 140, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 158
                WriteSection(1, 6, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 168, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 159
                ' This block's first argument of 2 matches the row-code group 2 passed to
                ' AppendResultRow in each of its cases.
                WriteSection(2, 8, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                AppendResultRow(Title, 183, 2, UD, RS)
            Case 160
                WriteSection(2, 8, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                ' Trace for nClause 160: WriteSection(2, 8), then title 1205345, then
                ' AppendResultRow with code 184 in group 2, and no count header. Case 128 takes
                ' the same path with (2, 14) and code 84.
                AppendResultRow(Title, 184, 2, UD, RS)
            Case 161
                WriteSection(2, 8, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 193, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 162
                WriteSection(2, 8, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 194, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 163
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 163 copies case 131, with code 133 against 33 and second argument 5 against
                ' 11.
                AppendResultRow(Title, 133, 0, UD, RS)
            Case 164
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 151, 0, UD, RS)
            Case 165
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 157, 0, UD, RS)
            Case 166
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 135, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 167
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 161, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 168
                WriteSection(0, 5, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 162, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 169
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 169 sends 154, which is 100 more than the 54 of case 137. As in case 153,
                ' the group-1 block opens with the higher of its two leading codes: 154 before
                ' 134.
                AppendResultRow(Title, 154, 1, UD, RS)
            Case 170
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 134, 1, UD, RS)
            Case 171
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 160, 1, UD, RS)
            Case 172
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 163, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 173
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 136, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 174
                WriteSection(1, 7, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 164, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 175
                WriteSection(2, 9, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Cases 175 to 178 copy cases 143 to 146, giving codes 185, 186, 195 and 196.
                AppendResultRow(Title, 185, 2, UD, RS)
            Case 176
                WriteSection(2, 9, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 186, 2, UD, RS)
            Case 177
                WriteSection(2, 9, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 195, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 178
                WriteSection(2, 9, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 196, 2, UD, RS)
                WriteCountHeader(UD, RS)
            ' The designs here use second arguments 10, 12 and 14 for cases 115 to 130, and 11, 13
            ' and 15 for cases 131 to 146. They use 16, 17 and 18 for cases 37 to 42 and 105 to
            ' 114, and 19, 20 and 21 for cases 55 to 60 and 95 to 104. In each design the 0 block
            ' takes the lowest second argument and the 2 block the highest.
            Case 115
                ' Cases 115 to 146, 37 to 42, 55 to 60 and 95 to 114 follow the same block layout.
                ' Each design has one block for each first argument 0, 1 and 2, and each block has
                ' its own second argument.
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                AppendResultRow(Title, 37, 0, UD, RS)
            Case 116
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 50, 0, UD, RS)
            Case 117
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 56, 0, UD, RS)
            Case 118
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 39, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 119
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 65, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 120
                WriteSection(0, 10, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 66, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 121
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' In these designs group 1 has its own codes, unlike cases 80 to 91. For the same
                ' title, case 121 sends 53 where case 115 sends 37.
                AppendResultRow(Title, 53, 1, UD, RS)
            Case 122
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 38, 1, UD, RS)
            Case 123
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 59, 1, UD, RS)
            Case 124
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 67, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 125
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 40, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 126
                WriteSection(1, 12, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 68, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 127
                WriteSection(2, 14, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 127 opens the four-row group-2 block with codes 83, 84, 93 and 94. Each one
                ' is paired with a case 32 higher in the block of cases 159 to 162, which sends a
                ' code 100 higher.
                AppendResultRow(Title, 83, 2, UD, RS)
            Case 128
                WriteSection(2, 14, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 84, 2, UD, RS)
            Case 129
                WriteSection(2, 14, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 93, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 130
                WriteSection(2, 14, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 94, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 131
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 131 and case 163 differ only in the second argument, 11 against 5, and in
                ' the code, 33 against 133.
                AppendResultRow(Title, 33, 0, UD, RS)
            Case 132
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 51, 0, UD, RS)
            Case 133
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 57, 0, UD, RS)
            Case 134
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 35, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 135
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 61, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 136
                WriteSection(0, 11, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 62, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 137
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                AppendResultRow(Title, 54, 1, UD, RS)
            Case 138
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 34, 1, UD, RS)
            Case 139
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 60, 1, UD, RS)
            Case 140
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 63, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 141
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 36, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 142
                WriteSection(1, 13, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 64, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 143
                WriteSection(2, 15, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Cases 143 to 146 send 85, 86, 95 and 96, each two above the code of the matching
                ' case from 127 to 130.
                AppendResultRow(Title, 85, 2, UD, RS)
            Case 144
                WriteSection(2, 15, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 86, 2, UD, RS)
            Case 145
                WriteSection(2, 15, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 95, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 146
                WriteSection(2, 15, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 96, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 37
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Cases 37 to 42 are the 0 block of the design whose 1 and 2 blocks are cases 105
                ' to 114. The case numbers of one design need not be contiguous.
                AppendResultRow(Title, 41, 0, UD, RS)
            Case 38
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 49, 0, UD, RS)
            Case 39
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 55, 0, UD, RS)
            Case 40
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 43, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 41
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 69, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 42
                WriteSection(0, 16, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 70, 0, UD, RS)
                WriteCountHeader(UD, RS)

            Case 105
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 105 sends 52 for title 1205310, while its 0-block partner, case 37, sends
                ' 41.
                AppendResultRow(Title, 52, 1, UD, RS)
            Case 106
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 42, 1, UD, RS)
            Case 107
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 58, 1, UD, RS)
            Case 108
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 71, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 109
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 44, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 110
                WriteSection(1, 17, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 72, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 111
                WriteSection(2, 18, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Codes 81, 82, 91 and 92 keep the spacing of cases 127 to 130: two leading codes
                ' one apart, then two more that are ten higher.
                AppendResultRow(Title, 81, 2, UD, RS)
            Case 112
                WriteSection(2, 18, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 82, 2, UD, RS)
            Case 113
                WriteSection(2, 18, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 91, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 114
                WriteSection(2, 18, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 92, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 55
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Cases 55 to 60 form the 0 block of the last design, whose 1 and 2 blocks are
                ' cases 95 to 104.
                AppendResultRow(Title, 45, 0, UD, RS)
            Case 56
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 73, 0, UD, RS)
            Case 57
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 74, 0, UD, RS)
            Case 58
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 47, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 59
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 75, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 60
                WriteSection(0, 19, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                AppendResultRow(Title, 76, 0, UD, RS)
                WriteCountHeader(UD, RS)
            Case 95
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Case 95 sends 77 for title 1205310, against 45 in case 55.
                AppendResultRow(Title, 77, 1, UD, RS)
            Case 96
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 46, 1, UD, RS)
            Case 97
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(731232)
                AppendResultRow(Title, 78, 1, UD, RS)
            Case 98
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 79, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 99
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                AppendResultRow(Title, 48, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 100
                WriteSection(1, 20, UD, LPB, RS)
                Title = StringTable.GetString(732306)
                ' Taken together, the six-row blocks of cases 37 to 42, 55 to 60 and 95 to 146 use
                ' each row code from 33 to 80 exactly once.
                AppendResultRow(Title, 80, 1, UD, RS)
                WriteCountHeader(UD, RS)
            Case 101
                WriteSection(2, 21, UD, LPB, RS)
                Title = StringTable.GetString(1205310)
                ' Cases 101 to 104 are the only four-row block that sends four consecutive codes,
                ' 87 to 90, instead of two pairs ten apart.
                AppendResultRow(Title, 87, 2, UD, RS)
            Case 102
                WriteSection(2, 21, UD, LPB, RS)
                Title = StringTable.GetString(1205345)
                AppendResultRow(Title, 88, 2, UD, RS)
            Case 103
                WriteSection(2, 21, UD, LPB, RS)
                Title = StringTable.GetString(1205662)
                AppendResultRow(Title, 89, 2, UD, RS)
                WriteCountHeader(UD, RS)
            Case 104
                WriteSection(2, 21, UD, LPB, RS)
                Title = StringTable.GetString(1205697)
                ' Together, the four-row group-2 blocks of cases 101 to 146 use each row code from
                ' 81 to 96 exactly once.
                AppendResultRow(Title, 90, 2, UD, RS)
                WriteCountHeader(UD, RS)
        End Select

    End Sub

End Module
End Namespace
