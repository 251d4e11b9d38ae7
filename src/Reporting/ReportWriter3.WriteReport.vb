' Writes one of twelve report tables, chosen by section from 0 to 11, from the km summary, its
' per-row array kmRows and its per-group data. Output goes through ReportPrinter into he, and a
' note line goes to the panel's notes box. Most tables follow the same pattern: return early when
' the data is empty or too large, set ReportSettings.PageLayout.OutputWidth, lay out a ruler, then
' print a title block and column headers whenever headerShown is 0, followed by data rows.
' headerShown is cleared when CurrentPage reaches PageLimit, so headers repeat on the next page.
' Groups are visited in km.GOrder order, and sections 4 to 6 leave km.G set to the last group
' visited, which sections 1 and 7 read to choose their group.
Namespace Reporting
Partial Module ReportWriter3


    ''' <summary>
    ''' Every argument is passed ByRef, and he is changed by nearly every printer call. The rulers
    ''' entries used are 1, 2, 4, 5, 8, 9, 11, 13 and 14. The titles entries used are testNo + 40,
    ''' testNo + 50 and 81. Callers must size both arrays to cover these indices. kmRows is read
    ''' from index 1 to km.N. Rows of different groups may be interleaved, and each section filters
    ''' them by GroupNum.
    ''' </summary>
    Public Sub WriteReport(ByRef section As Integer, ByRef km As ChartTypes.KMType, ByRef kmRows As ChartTypes.KMRowType(), ByRef titles As String(), ByRef rulers As ReportTypes.RulerType(), ByRef he As ReportTypes.HeType, ByRef panel As FENBEFEN.PanelFrm)
        he.FirstSectionTitle = 1 ' Start with title 1
        Dim atRisk As Double
        Dim degreesFreedom As Double
        Dim cumCount As Double
        Dim groupIndex As Integer
        Dim groupPos As Integer
        Dim posA, posB, groupA, groupB As Integer
        Dim colOffset As Integer
        Dim rowKind As Integer
        Dim testNo, relTimeNo, pctNo As Integer
        Dim found As Integer
        Dim rowNo, nextRow As Integer
        Dim lastTime As Double
        Dim logSurv As Double
        Dim lineCount As Integer
        Dim cells() As Object
        Dim pct As Double
        Dim prob As Double
        Dim headerShown As Integer
        Dim timeValue As Double
        Dim lowerLimit, upperLimit As Double
        Dim clLabel As String
        Dim groupTitle As String
        Dim zValue As Double
        Dim words1(), words2(), words3(), words4(), words5() As String
        Dim titleMode As Integer
        Dim wordA, wordB As String
        Dim lineNo As Integer
        ' Each Case is independent and ends by writing one or two blank lines, unless it returns
        ' early. The sections that need several groups return at once when km.NumGroups is 1.
        Select Case section
            Case 0
                ' Section 0 sets a fixed OutputWidth of 10, unlike the other sections, which
                ' derive it from row or group counts.
                ReportSettings.PageLayout.OutputWidth = 10
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(640000))
                End With
                headerShown = 0
                ' Each group in GOrder order gets three summary rows (rowKind 1, 2 and 3). Headers
                ' are printed before the first group and again after a page reset.
                For groupPos = 1 To km.NumGroups
                    If headerShown = 0 Then
                        he.TitleRuler = rulers(5)
                        ReportPrinter.WriteTitleBlock(he)
                        ReportPrinter.ApplyTabStops(rulers(1), he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(640000), 0, he)
                        ReportPrinter.ApplyFormatting(he, 1, 1)
                        ' With several groups, an extra leading tab stop and header cell hold the
                        ' group label, and colOffset shifts every data cell one place right. With
                        ' one group, the same five headings start at the first stop.
                        If km.NumGroups > 1 Then
                            ReportPrinter.SetRulerSixTabStops(rulers(8), 7, 0.5, 1.65, 2.75, 3.75, 4.75, 5.75, 6.5, 0, 0, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(rulers(8), he)
                            colOffset = 1 ' Extra column for group name
                            ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(487539), 0, StringTable.GetString(143770), 0, StringTable.GetString(623777), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, he)
                        Else
                            ReportPrinter.SetRulerSixTabStops(rulers(8), 7, 0.5, 2, 3, 4, 5, 6, 6.5, 0, 1, 1, 1, 1, 1, 1)
                            ReportPrinter.ApplyTabStops(rulers(8), he)
                            colOffset = 0
                            ReportPrinter.WriteRow(StringTable.GetString(487539), 0, StringTable.GetString(143770), 0, StringTable.GetString(623777), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, he)
                        End If
                        ReportPrinter.ApplyFormatting(he, 0, 0)
                        headerShown = 1
                    End If
                    ' rowKind picks which pair of counters and time limits is printed. Case 1 uses
                    ' the Fail fields, case 2 the Censor fields, and case 3 combines both and uses
                    ' TMin and TMax.
                    rowKind = 1
                    Do
                        groupIndex = km.GOrder(groupPos)
                        With km.Wg(groupIndex)
                            ' ReDim clears cells on each pass, so a time cell skipped by the
                            ' checks below stays empty and no value carries over from the previous
                            ' row. With colOffset 0, the group label lands in cells(0), which
                            ' WriteRow never receives, so a single-group table shows no label.
                            ReDim cells(6)
                            cells(colOffset) = km.GroupLabels(groupIndex)
                            Select Case rowKind
                                Case 1
                                    cells(colOffset + 1) = StringTable.GetString(842885)
                                    cells(colOffset + 2) = .NumRowsFail
                                    cells(colOffset + 3) = .SumRowsFail
                                    ' A time of magnitude 1.7E+308 is left out, so its cell prints
                                    ' empty. Math.Abs makes the test catch both +1.7E+308 and
                                    ' -1.7E+308.
                                    If Math.Abs(.TMinFail) <> Math.Abs(-1.7E+308) Then cells(colOffset + 4) = .TMinFail
                                    If Math.Abs(.TMaxFail) <> Math.Abs(-1.7E+308) Then cells(colOffset + 5) = .TMaxFail
                                Case 2
                                    cells(colOffset + 1) = StringTable.GetString(842898)
                                    cells(colOffset + 2) = .NumRowsCensor
                                    cells(colOffset + 3) = .SumRowsCensor
                                    If Math.Abs(.TMinCensor) <> Math.Abs(-1.7E+308) Then cells(colOffset + 4) = .TMinCensor
                                    If Math.Abs(.TMaxCensor) <> Math.Abs(-1.7E+308) Then cells(colOffset + 5) = .TMaxCensor
                                Case Else
                                    cells(colOffset + 1) = StringTable.GetString(553682)
                                    ' The total row adds the row counts and the sums from both
                                    ' counters. For example, NumRowsFail 7 and NumRowsCensor 3
                                    ' give 10.
                                    cells(colOffset + 2) = .NumRowsFail + .NumRowsCensor
                                    cells(colOffset + 3) = .SumRowsCensor + .SumRowsFail
                                    If Math.Abs(.TMin) <> Math.Abs(-1.7E+308) Then cells(colOffset + 4) = .TMin
                                    If Math.Abs(.TMax) <> Math.Abs(-1.7E+308) Then cells(colOffset + 5) = .TMax
                            End Select
                        End With
                        ' cells(1) to cells(6) are always passed. With one group, cells(6) was
                        ' never filled and prints empty. Text cells get format 0, and count and
                        ' time cells get km.Dbl.
                        ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, he)
                        rowKind += 1
                    Loop While rowKind <= 3
                    ' This section resets the header two pages earlier than the others (PageLimit
                    ' - 2 rather than PageLimit), because each group adds three rows. When the
                    ' header is reset, the blank separator line is not written, because the next
                    ' group starts with a new title block.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit - 2 Then
                        headerShown = 0
                    Else
                        ReportPrinter.WriteBlankLine(he)
                    End If
                Next
                ReportPrinter.WriteBlankLine(he)
            Case 1
                ' Only the group whose index the caller left in km.G is listed. Earlier calls for
                ' sections 4, 5 or 6 overwrite km.G, so callers must set it again before this
                ' section.
                groupIndex = km.G
                With km.Wg(groupIndex)
                    ' The table is skipped for an empty group or one with more rows than
                    ' ReportSettings.MaxRows. Or evaluates both sides, which is harmless here
                    ' because both sides are plain comparisons.
                    If .N = 0 Or .N > ReportSettings.MaxRows Then Return
                End With
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1084377))
                End With
                ' OutputWidth grows with the group's row count. For example, a group with N = 20
                ' gives 24.
                ReportSettings.PageLayout.OutputWidth = 4 + km.Wg(groupIndex).N
                headerShown = 0
                cumCount = 0
                ReportPrinter.SetRulerSevenTabStops(rulers(4), 8, 0.5, 1.8, 2.8, 3.8, 4.8, 5.4, 5.9, 6.5, 0, 1, 1, 1, 1, 1, 1, 1)
                ' The loop scans every row of kmRows and keeps only those whose GroupNum matches.
                ' Row order in kmRows is therefore the print order, and cumCount accumulates in
                ' that order.
                For rowNo = 1 To km.N
                    With kmRows(rowNo)
                        If .GroupNum = groupIndex Then
                            If headerShown = 0 Then
                                he.TitleRuler = rulers(5)
                                ReportPrinter.WriteTitleBlock(he)
                                ProgressReporter.DoEvents()
                                ReportPrinter.ApplyTabStops(rulers(1), he)
                                ReportPrinter.ApplyFormatting(he, 1, 1)
                                If km.NumGroups = 1 Then
                                    ReportPrinter.WriteSectionTitle(StringTable.GetString(860948), 0, he)
                                Else
                                    ' With several groups, the section title is built from two
                                    ' table strings around km.GroupName and the current group's
                                    ' label.
                                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1084468) + km.GroupName + StringTable.GetString(567839) + km.GroupLabels(groupIndex), 0, he)
                                End If
                                ReportPrinter.ApplyTabStops(rulers(4), he)
                                ReDim cells(8)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, "", 0, he)
                                ' Both confidence-limit headings use the same CLAlphaStr prefix,
                                ' so the limit columns carry the caller's alpha text.
                                ReportPrinter.WriteRow(StringTable.GetString(1084541), 0, StringTable.GetString(215447), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, "", 0, StringTable.GetString(553682), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084552), 0, StringTable.GetString(1084569), 0, StringTable.GetString(1084578), 0, StringTable.GetString(1084593), 0, StringTable.GetString(1084593), 0, StringTable.GetString(884549), 0, StringTable.GetString(623777), 0, StringTable.GetString(985610), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                                headerShown = 1
                            End If
                            ReDim cells(8)
                            cells(1) = Format(.Time, km.FmtTime)
                            ' A row with Censor = 0 shows only its time plus a suffix string,
                            ' together with Risk and Count, and its four estimate cells stay
                            ' empty. Only Censor = 1 rows print ST values and add to cumCount.
                            If .Censor = 0 Then
                                cells(1) = cells(1) & StringTable.GetString(433444)
                            Else
                                cells(2) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Value, km.FmtPct)
                                cells(3) = ValueFormatter.FormatValue(kmRows(rowNo).ST.SE, km.FmtPct)
                                cells(4) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Lower, km.FmtPct)
                                cells(5) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Upper, km.FmtPct)
                                ' cumCount is a running total over the printed Censor = 1 rows.
                                ' For example, Counts of 2 (Censor 1), 1 (Censor 0) and 3 (Censor
                                ' 1) print cumulative values 2, 2 and 5.
                                cumCount = cumCount + kmRows(rowNo).Count
                            End If
                            ' Risk and Count print for every row, whatever its Censor flag, and
                            ' cells(8) repeats the running total on Censor = 0 rows.
                            cells(6) = kmRows(rowNo).Risk
                            cells(7) = .Count
                            cells(8) = cumCount
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, cells(8), km.Dbl, he)
                            ' Once the page counter reaches PageLimit, the next matching row first
                            ' reprints the title block and the three header lines.
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                                headerShown = 0
                            End If
                        End If
                    End With
                Next rowNo
                ReportPrinter.WriteBlankLine(he)
            Case 2
                ' The test table compares groups, so it is skipped when there is only one.
                If km.NumGroups = 1 Then Return
                ReportSettings.PageLayout.OutputWidth = 26
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1084610))
                End With
                he.TitleRuler = rulers(5)
                ReportPrinter.WriteTitleBlock(he)
                ReportPrinter.ApplyTabStops(rulers(1), he)
                ' This table prints its header once, with no per-page reset, because it has one
                ' row per test.
                ReportPrinter.SetRulerSixTabStops(rulers(13), 7, 0.5, 2.5, 2.8, 3.7, 4.8, 5, 6.5, 0, 1, 1, 1, 1, 0, 1)
                ReportPrinter.ApplyFormatting(he, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1084610), 0, he)
                ReportPrinter.ApplyTabStops(rulers(13), he)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(928295), 0, StringTable.GetString(1084653), 0, he)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(348075), 0, StringTable.GetString(1084674), 0, he)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(799954), 0, StringTable.GetString(579484), 0, he)
                ReportPrinter.WriteRow(StringTable.GetString(892919), 0, StringTable.GetString(362985), 0, StringTable.GetString(797856), 0, StringTable.GetString(1084693), 0, StringTable.GetString(1084693), 0, StringTable.GetString(1084706), 0, he)
                ReportPrinter.ApplyFormatting(he, 0, 0)
                ' Each test gives one row: a name from titles(testNo + 40), the statistic
                ' km.Cs(testNo), the degrees of freedom, a p-value, an optional randomization
                ' p-value, and a trailing text from titles(testNo + 50).
                For testNo = 1 To km.NumTests
                    ReDim cells(6)
                    cells(1) = titles(testNo + 40)
                    cells(2) = ValueFormatter.FormatValue(km.Cs(testNo), km.FmtChi2)
                    ' The degrees of freedom are one less than the group count. For example, 3
                    ' groups give 2.
                    degreesFreedom = km.NumGroups - 1
                    cells(3) = degreesFreedom
                    ' The p-value is the upper tail of the chi-square distribution: 1 minus its
                    ' CDF at Cs. For example, Cs = 5.99 with 2 degrees of freedom gives about
                    ' 0.05.
                    prob = 1 - NormalDistribution.ChiSquareCdf(km.Cs(testNo), degreesFreedom)
                    cells(4) = ValueFormatter.FormatValue(prob, km.FmtPct)
                    ' The randomization column is filled only when km.NMC is positive. Otherwise
                    ' cells(5) stays empty after the ReDim.
                    If km.NMC > 0 Then cells(5) = ValueFormatter.FormatValue(km.RandProb(testNo), km.FmtPct)
                    cells(6) = titles(testNo + 50)
                    ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), 0, he)
                Next testNo
                ' When km.NMC is positive, a note line is built from two table strings around the
                ' NMC count.
                If km.NMC > 0 Then ReportPrinter.WriteCells(StringTable.GetString(1074680) & CStr(km.NMC) & StringTable.GetString(1074769), 0, he)
                ReportPrinter.WriteBlankLine(he)
                ' After the rows, three fixed note lines print. cells(1) is reused as a scratch
                ' string for them.
                cells(1) = StringTable.GetString(1084729)
                ReportPrinter.WriteCells(cells(1), 0, he)
                cells(1) = StringTable.GetString(1084935)
                ReportPrinter.WriteCells(cells(1), 0, he)
                cells(1) = StringTable.GetString(1085127)
                ReportPrinter.WriteCells(cells(1), 0, he)
                ReportPrinter.WriteBlankLine(he)
            Case 3
                If km.NumGroups = 1 Then Return
                ' OutputWidth is 3 + 6 * 2 = 15.
                ReportSettings.PageLayout.OutputWidth = 3 + 6 * 2
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1085319))
                End With
                he.TitleRuler = rulers(5)
                ReportPrinter.SetRulerSixTabStops(rulers(14), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, 0, 1, 1, 1, 1, 1, 1)
                headerShown = 0
                ' Each test gets its own block: a title made from the test name, one row per
                ' group, and a p-value line.
                For testNo = 1 To km.NumTests
                    ReDim cells(6)
                    For groupPos = 1 To km.NumGroups
                        If headerShown = 0 Then
                            ReportPrinter.WriteTitleBlock(he)
                            ReportPrinter.ApplyTabStops(rulers(14), he)
                            ReportPrinter.ApplyFormatting(he, 1, 1)
                            ReportPrinter.WriteSectionTitle(titles(testNo + 40) & StringTable.GetString(1085376), 0, he)
                            ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(128886), 0, StringTable.GetString(827985), 0, he)
                            ReportPrinter.WriteCells(StringTable.GetString(111410), 0, StringTable.GetString(797137), 0, StringTable.GetString(340974), 0, StringTable.GetString(797137), 0, he)
                            ReportPrinter.ApplyFormatting(he, 0, 0)
                            headerShown = 1
                        End If
                        groupIndex = km.GOrder(groupPos)
                        cells(1) = km.GroupLabels(groupIndex)
                        cells(2) = ValueFormatter.FormatValue(km.Z(testNo, groupIndex), km.FmtChi2)
                        ' The third column is the square root of the absolute diagonal entry
                        ' ZS(testNo, g, g). Abs keeps Sqrt from receiving a negative value.
                        cells(3) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(km.ZS(testNo, groupIndex, groupIndex))), km.FmtChi2)
                        ' The standardized value Z / Sqrt(ZS) is printed only when the diagonal
                        ' entry is positive. Otherwise the cell is left blank. For example, Z = 4
                        ' and ZS = 4 give 2 and 4 / 2 = 2.
                        If km.ZS(testNo, groupIndex, groupIndex) > 0 Then
                            cells(4) = ValueFormatter.FormatValue(km.Z(testNo, groupIndex) / Math.Sqrt(Math.Abs(km.ZS(testNo, groupIndex, groupIndex))), km.FmtChi2)
                        Else
                            cells(4) = ""
                        End If
                        ReportPrinter.WriteCells(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, he)
                        ' Here the page test uses > rather than >=, so the reset happens one page
                        ' later than in most other sections.
                        If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                            headerShown = 0
                        End If
                    Next groupPos
                    ' The p-value line repeats the Section 2 calculation for this test, using
                    ' km.Cs with NumGroups - 1 degrees of freedom.
                    degreesFreedom = km.NumGroups - 1
                    prob = 1 - NormalDistribution.ChiSquareCdf(km.Cs(testNo), degreesFreedom)
                    cells(1) = ValueFormatter.FormatValue(prob, km.FmtPct)
                    ReportPrinter.WriteCells(StringTable.GetString(1085417) & cells(1), 0, he)
                    ' Both branches clear headerShown, so every test starts with a fresh title
                    ' block. A blank line is added only when the page limit has not been passed.
                    If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                        headerShown = 0
                    Else
                        headerShown = 0
                        ReportPrinter.WriteBlankLine(he)
                    End If
                Next testNo
            Case 4
                ' The table has one row per reporting time and group, so it is skipped when there
                ' are no times or when NumRelTimes * NumGroups exceeds MaxRows. For example, 5
                ' times and 4 groups give 20 rows.
                If km.NumRelTimes = 0 Or km.NumRelTimes * km.NumGroups > ReportSettings.MaxRows Then
                    Return
                End If
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(201791))
                End With
                ReportSettings.PageLayout.OutputWidth = 4 + km.NumRelTimes * km.NumGroups
                ' One group uses a seven-stop ruler with no label column. Several groups use a
                ' six-stop ruler, and the header rows are shifted one cell right so the group
                ' label fits.
                If km.NumGroups = 1 Then
                    ReportPrinter.SetRulerSevenTabStops(rulers(4), 8, 0.5, 1.8, 2.8, 3.8, 4.8, 5.4, 5.9, 6.5, 0, 1, 1, 1, 1, 1, 1, 1)
                Else
                    ReportPrinter.SetRulerSixTabStops(rulers(4), 7, 0.5, 1.8, 2.8, 3.8, 4.8, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)
                End If
                headerShown = 0
                ' The outer loop is over reporting times and the inner loop is over groups, so
                ' rows for the same time are grouped together, with a blank line between times
                ' when there are several groups.
                For relTimeNo = 1 To km.NumRelTimes
                    For groupPos = 1 To km.NumGroups
                        If headerShown = 0 Then
                            he.TitleRuler = rulers(5)
                            ReportPrinter.WriteTitleBlock(he)
                            ProgressReporter.DoEvents()
                            ReportPrinter.ApplyTabStops(rulers(1), he)
                            ReportPrinter.ApplyFormatting(he, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1085462), 0, he)
                            If km.NumGroups = 1 Then
                                ReportPrinter.ApplyTabStops(rulers(4), he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084541), 0, StringTable.GetString(215447), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084552), 0, StringTable.GetString(1084569), 0, StringTable.GetString(1084578), 0, StringTable.GetString(1084593), 0, StringTable.GetString(1084593), 0, StringTable.GetString(884549), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                            Else
                                ReportPrinter.ApplyTabStops(rulers(4), he)
                                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1084541), 0, StringTable.GetString(215447), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, he)
                                ReportPrinter.WriteRow(km.GroupName, 0, StringTable.GetString(1084552), 0, StringTable.GetString(1084569), 0, StringTable.GetString(1084578), 0, StringTable.GetString(1084593), 0, StringTable.GetString(1084593), 0, StringTable.GetString(884549), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                            End If
                            headerShown = 1
                        End If
                        groupIndex = km.GOrder(groupPos)
                        ' km.G is overwritten with the group being printed, so after this section
                        ' it holds the last group in GOrder.
                        km.G = groupIndex
                        timeValue = km.RelTimes(relTimeNo)
                        lastTime = 0
                        ReDim cells(7)
                        ' colOffset shifts the time, estimate and at-risk cells right by one when
                        ' a group label column is present.
                        If km.NumGroups = 1 Then colOffset = 0 Else colOffset = 1
                        If colOffset = 1 Then cells(1) = km.GroupLabels(groupIndex)
                        cells(colOffset + 1) = ValueFormatter.FormatValue(timeValue, km.FmtTime)
                        atRisk = 0
                        ' The at-risk value is the Risk of the first row of this group whose Time
                        ' is at least timeValue - Epsilon. For example, with rows at times 2, 5
                        ' and 9 and timeValue 6, the row at 9 supplies Risk. If no row qualifies,
                        ' 0 is printed.
                        For rowNo = 1 To km.N
                            If kmRows(rowNo).GroupNum = groupIndex Then
                                If timeValue <= kmRows(rowNo).Time + ReportSettings.Epsilon Then
                                    atRisk = kmRows(rowNo).Risk
                                    Exit For
                                End If
                            End If
                        Next rowNo
                        cells(colOffset + 6) = atRisk
                        For rowNo = 1 To km.N - 1
                            If kmRows(rowNo).GroupNum = groupIndex And kmRows(rowNo).Censor = 1 Then
                                found = 0
                                ' A row whose time matches timeValue within Epsilon is taken at
                                ' once, without looking ahead.
                                If Math.Abs(kmRows(rowNo).Time - timeValue) < ReportSettings.Epsilon Then
                                    found = 1
                                Else
                                    ' Otherwise, the next Censor = 1 row of the same group
                                    ' decides: found is set when timeValue lies before it, which
                                    ' means the current row is the last step at or before
                                    ' timeValue.
                                    For nextRow = rowNo + 1 To km.N
                                        If kmRows(nextRow).GroupNum = groupIndex And kmRows(nextRow).Censor = 1 Then
                                            If timeValue < kmRows(nextRow).Time Then
                                                found = 1
                                            ElseIf timeValue <= kmRows(nextRow).Time And nextRow = km.GroupLastObs(groupIndex) Then
                                                rowNo = nextRow
                                                found = 1
                                            End If
                                            Exit For
                                        ElseIf kmRows(nextRow).GroupNum = groupIndex And nextRow = km.GroupLastObs(groupIndex) Then
                                            If timeValue <= kmRows(nextRow).Time Then found = 1
                                            Exit For
                                        End If
                                    Next nextRow
                                End If
                                ' In Visual Basic, And binds tighter than Or. A row is used when
                                ' it is at or before timeValue and found is set, or when timeValue
                                ' lies before it and no row has been used yet. With failure rows
                                ' at 2, 5 and 9 and timeValue 6, the row at 5 is chosen, because
                                ' the next row, at 9, lies after 6.
                                If kmRows(rowNo).Time <= timeValue And found = 1 Or timeValue < kmRows(rowNo).Time And lastTime = 0 Then
                                    If kmRows(rowNo).Time <= timeValue Then
                                        cells(colOffset + 2) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Value, km.FmtPct)
                                        cells(colOffset + 3) = ValueFormatter.FormatValue(kmRows(rowNo).ST.SE, km.FmtPct)
                                        cells(colOffset + 4) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Lower, km.FmtPct)
                                        cells(colOffset + 5) = ValueFormatter.FormatValue(kmRows(rowNo).ST.Upper, km.FmtPct)
                                    Else
                                        ' When timeValue lies before the group's first Censor = 1
                                        ' row, the estimate prints as 1 with SE 0 and limits 1 and
                                        ' 1, instead of values from a row.
                                        cells(colOffset + 2) = ValueFormatter.FormatValue(1.0, km.FmtPct)
                                        cells(colOffset + 3) = ValueFormatter.FormatValue(0.0, km.FmtPct)
                                        cells(colOffset + 4) = ValueFormatter.FormatValue(1.0, km.FmtPct)
                                        cells(colOffset + 5) = ValueFormatter.FormatValue(1.0, km.FmtPct)
                                    End If
                                    lastTime = kmRows(rowNo).Time
                                    ' Setting rowNo past km.N ends the For loop after Next, so the
                                    ' first matching row is the only one used.
                                    rowNo = km.N + 1
                                End If
                            End If
                        Next rowNo
                        ' cells(1) holds the group label with several groups. With one group,
                        ' cells(1) is the time and cells(7) is left empty.
                        ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, he)
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            headerShown = 0
                        End If
                    Next groupPos
                    ' The blank line and page check between reporting times apply only when
                    ' several groups share each block.
                    If km.NumGroups > 1 Then
                        ReportPrinter.WriteBlankLine(he)
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            headerShown = 0
                        End If
                    End If
                Next relTimeNo
                ReportPrinter.WriteBlankLine(he)
            Case 5 ' Percentile lifetimes
                ' Percentile rows are NumPercentiles * NumGroups, so this section skips for no
                ' percentiles or too many rows, as Section 4 does.
                If km.NumPercentiles = 0 Or km.NumPercentiles * km.NumGroups > ReportSettings.MaxRows Then
                    Return
                End If
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(201791))
                End With
                ' OutputWidth is 4 plus the row count. For example, 3 percentiles and 2 groups
                ' give 10.
                ReportSettings.PageLayout.OutputWidth = 4 + km.NumPercentiles * km.NumGroups
                headerShown = 0
                ReportPrinter.SetRulerSixTabStops(rulers(2), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, 0, 1, 1, 1, 1, 1, 1)
                For pctNo = 1 To km.NumPercentiles
                    ' pct is the target fraction. The time searched for is the first one at which
                    ' the ST value falls to 1 - pct. For example, pct = 0.25 looks for ST.Value at
                    ' or below 0.75.
                    pct = km.Percentiles(pctNo)
                    For groupPos = 1 To km.NumGroups
                        If headerShown = 0 Then
                            he.TitleRuler = rulers(5)
                            ReportPrinter.WriteTitleBlock(he)
                            ProgressReporter.DoEvents()
                            ReportPrinter.ApplyTabStops(rulers(1), he)
                            ReportPrinter.ApplyFormatting(he, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(640141), 0, he)
                            If km.NumGroups = 1 Then
                                ReportPrinter.ApplyTabStops(rulers(2), he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(220365), 0, StringTable.GetString(220365), 0, StringTable.GetString(215447), 0, StringTable.GetString(215447), 0, StringTable.GetString(215447), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1085527), 0, StringTable.GetString(1019260), 0, StringTable.GetString(423290), 0, StringTable.GetString(423290), 0, StringTable.GetString(423290), 0, he)
                            Else
                                ReportPrinter.ApplyTabStops(rulers(2), he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(220365), 0, StringTable.GetString(220365), 0, StringTable.GetString(215447), 0, StringTable.GetString(215447), 0, StringTable.GetString(215447), 0, he)
                                ReportPrinter.WriteRow(km.GroupName, 0, StringTable.GetString(1085527), 0, StringTable.GetString(1019260), 0, StringTable.GetString(423290), 0, StringTable.GetString(423290), 0, StringTable.GetString(423290), 0, he)
                            End If
                            ReportPrinter.ApplyFormatting(he, 0, 0)
                            headerShown = 1
                        End If
                        groupIndex = km.GOrder(groupPos)
                        km.G = groupIndex
                        ' All three results start at -1.7E+308, which marks them as not yet found.
                        ' A value that is never replaced is passed to the formatter unchanged.
                        lowerLimit = -1.7E+308
                        upperLimit = -1.7E+308
                        timeValue = -1.7E+308
                        lastTime = 0
                        ' Only Censor = 1 rows of the current group are examined. The point
                        ' estimate, lower limit and upper limit are each set from .Time as the
                        ' rows are walked in order.
                        For rowNo = 1 To km.N
                            With kmRows(rowNo)
                                If .GroupNum = groupIndex And .Censor = 1 Then
                                    If timeValue = -1.7E+308 Then
                                        ' The estimate is the first row whose ST value is at or
                                        ' below 1 - pct, with a 1E-15 tolerance so that a value
                                        ' equal to 1 - pct apart from rounding still counts.
                                        If .ST.Value <= 1 - pct Or Math.Abs(.ST.Value - (1 - pct)) < 1.0E-15 Then
                                            timeValue = .Time
                                        End If
                                    End If
                                    ' zValue measures how far the row's ST value lies from 1 - pct
                                    ' in standard-error units, with the scale set by km.CL_Type.
                                    Select Case km.CL_Type
                                        Case 1
                                            ' Type 1 compares on the plain scale. For example,
                                            ' ST.Value 0.6, pct 0.5 and SE 0.1 give (0.6 - 0.5) /
                                            ' 0.1 = 1.0.
                                            zValue = (.ST.Value - (1 - pct)) / .ST.SE
                                        Case 2
                                            If .ST.Value > 0 Then
                                                ' Type 2 compares ln|ln S| with ln|ln(1 - pct)|,
                                                ' scaled by ln S * S / SE. When S is exactly 1, ln S
                                                ' is 0, and zValue is set to 100 to avoid taking the
                                                ' log of zero. A non-positive S gives zValue 0.
                                                logSurv = Math.Log(Math.Abs(.ST.Value))
                                                If logSurv = 0 Then
                                                    zValue = 100
                                                Else
                                                    zValue = Math.Log(Math.Abs(logSurv)) - Math.Log(Math.Abs(Math.Log(1 - pct)))
                                                    zValue = zValue * logSurv * .ST.Value / .ST.SE
                                                End If
                                            Else
                                                zValue = 0
                                            End If
                                        Case Else
                                            ' The default type compares ASin(Sqrt(S)) with
                                            ' ASin(Sqrt(1 - pct)), multiplies by Sqrt(S(1 - S))
                                            ' and by 2, then divides by SE.
                                            zValue = MathHelper.ASin(Math.Sqrt(.ST.Value)) - MathHelper.ASin(Math.Sqrt(1 - pct))
                                            zValue *= Math.Sqrt(Math.Abs(.ST.Value * (1 - .ST.Value)))
                                            zValue = (zValue + zValue) / .ST.SE
                                    End Select
                                    ' The lower limit is the time of the first row whose zValue is
                                    ' at or below ZAlpha. Once it is set, later rows do not change
                                    ' it.
                                    If lowerLimit = -1.7E+308 And zValue <= km.ZAlpha Then
                                        lowerLimit = .Time
                                    End If
                                    ' The upper limit keeps moving to each later row whose zValue
                                    ' is at least -ZAlpha. With ZAlpha 1.96, zValues 1.0 and -1.5
                                    ' both move it, and -3.0 does not.
                                    If zValue >= -km.ZAlpha Then
                                        upperLimit = .Time
                                    End If
                                    ' The first row whose zValue falls below -ZAlpha ends the scan
                                    ' through rowNo, so no later row can change any of the three
                                    ' results.
                                    If zValue < -km.ZAlpha Then
                                        rowNo = km.N + 1
                                    End If
                                End If
                            End With
                        Next rowNo
                        ReDim cells(6)
                        If km.NumGroups = 1 Then colOffset = 0 Else colOffset = 1
                        If colOffset = 1 Then cells(1) = km.GroupLabels(groupIndex)
                        ' The first two columns show 1 - pct and pct, both in the percent format.
                        ' For example, pct 0.25 prints 0.75 and 0.25.
                        cells(colOffset + 1) = ValueFormatter.FormatValue(1 - pct, km.FmtPct)
                        cells(colOffset + 2) = ValueFormatter.FormatValue(pct, km.FmtPct)
                        cells(colOffset + 3) = ValueFormatter.FormatValue(timeValue, km.FmtTime)
                        cells(colOffset + 4) = ValueFormatter.FormatValue(lowerLimit, km.FmtTime)
                        cells(colOffset + 5) = ValueFormatter.FormatValue(upperLimit, km.FmtTime)
                        ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, he)
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            headerShown = 0
                        End If
                    Next groupPos
                    ' Groups for one percentile are separated from the next percentile by a blank
                    ' line only when there are several groups. The page check runs in both cases.
                    If km.NumGroups > 1 Then
                        ReportPrinter.WriteBlankLine(he)
                    End If
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        headerShown = 0
                    End If
                Next pctNo
                ReportPrinter.WriteBlankLine(he)
            Case 6
                ' This guard tests km.N rather than NumRelTimes, so an empty reporting-time list
                ' gets a title block the first time and then prints no rows.
                If km.N = 0 Or km.NumRelTimes * km.NumGroups > ReportSettings.MaxRows Then
                    Return
                End If
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1085546))
                End With
                ' OutputWidth is 3 plus the row count, one less than in Section 4.
                ReportSettings.PageLayout.OutputWidth = 3 + km.NumRelTimes * km.NumGroups
                headerShown = 0
                ReportPrinter.SetRulerSixTabStops(rulers(11), 7, 0.5, 1.8, 2.8, 3.8, 4.8, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)
                For relTimeNo = 1 To km.NumRelTimes
                    timeValue = km.RelTimes(relTimeNo)
                    ReDim cells(8)
                    For groupPos = 1 To km.NumGroups
                        If headerShown = 0 Then
                            ' This section uses rulers(1) as the title ruler, where most others
                            ' use rulers(5), and it never calls ApplyTabStops(rulers(1))
                            ' separately.
                            he.TitleRuler = rulers(1)
                            ReportPrinter.WriteTitleBlock(he)
                            ProgressReporter.DoEvents()
                            ReportPrinter.ApplyFormatting(he, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1085573), 0, he)
                            ReDim cells(8)
                            ReportPrinter.ApplyTabStops(rulers(11), he)
                            If km.NumGroups = 1 Then
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084541), 0, StringTable.GetString(912726), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084552), 0, StringTable.GetString(1085648), 0, StringTable.GetString(1085657), 0, StringTable.GetString(1085672), 0, StringTable.GetString(1085672), 0, StringTable.GetString(884549), 0, he)
                            Else
                                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1084541), 0, StringTable.GetString(912726), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, he)
                                ReportPrinter.WriteRow(km.GroupName, 0, StringTable.GetString(1084552), 0, StringTable.GetString(1085648), 0, StringTable.GetString(1085657), 0, StringTable.GetString(1085672), 0, StringTable.GetString(1085672), 0, StringTable.GetString(884549), 0, he)
                            End If
                            ReportPrinter.ApplyFormatting(he, 0, 0)
                            headerShown = 1
                        End If
                        groupIndex = km.GOrder(groupPos)
                        km.G = groupIndex
                        lastTime = 0
                        atRisk = 0
                        ' The at-risk lookup is the same as in Section 4. It takes the Risk of the
                        ' group's first row at or after timeValue - Epsilon, or 0 when no row
                        ' qualifies.
                        For rowNo = 1 To km.N
                            If kmRows(rowNo).GroupNum = groupIndex Then
                                If timeValue <= kmRows(rowNo).Time + ReportSettings.Epsilon Then
                                    atRisk = kmRows(rowNo).Risk
                                    Exit For
                                End If
                            End If
                        Next rowNo
                        ' Cells keep fixed positions 1 to 6 for every group count. The group label
                        ' is passed as a separate first argument below, instead of shifting cells
                        ' as Section 4 does.
                        cells(1) = Format(timeValue, km.FmtTime)
                        cells(6) = atRisk
                        ' The step search repeats Section 4's rules exactly but reads HT instead
                        ' of ST. Any change to the search must be made in both places to keep the
                        ' two tables aligned.
                        For rowNo = 1 To km.N - 1
                            If kmRows(rowNo).GroupNum = groupIndex And kmRows(rowNo).Censor = 1 Then
                                found = 0
                                If Math.Abs(kmRows(rowNo).Time - timeValue) < ReportSettings.Epsilon Then
                                    found = 1
                                Else
                                    For nextRow = rowNo + 1 To km.N
                                        If kmRows(nextRow).GroupNum = groupIndex And kmRows(nextRow).Censor = 1 Then
                                            If timeValue < kmRows(nextRow).Time Then
                                                found = 1
                                            ElseIf timeValue <= kmRows(nextRow).Time And nextRow = km.GroupLastObs(groupIndex) Then
                                                rowNo = nextRow
                                                found = 1
                                            End If
                                            Exit For
                                        ElseIf kmRows(nextRow).GroupNum = groupIndex And nextRow = km.GroupLastObs(groupIndex) Then
                                            If timeValue <= kmRows(nextRow).Time Then found = 1
                                            Exit For
                                        End If
                                    Next nextRow
                                End If
                                If kmRows(rowNo).Time <= timeValue And found = 1 Or timeValue < kmRows(rowNo).Time And lastTime = 0 Then
                                    If kmRows(rowNo).Time <= timeValue Then
                                        cells(2) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Value, km.FmtPct)
                                        cells(3) = ValueFormatter.FormatValue(kmRows(rowNo).HT.SE, km.FmtPct)
                                        cells(4) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Lower, km.FmtPct)
                                        cells(5) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Upper, km.FmtPct)
                                    Else
                                        ' Before the group's first Censor = 1 row, all four HT
                                        ' cells print 0, whereas Section 4 prints 1, 0, 1 and 1
                                        ' for ST.
                                        cells(2) = ValueFormatter.FormatValue(0.0, km.FmtPct)
                                        cells(3) = ValueFormatter.FormatValue(0.0, km.FmtPct)
                                        cells(4) = ValueFormatter.FormatValue(0.0, km.FmtPct)
                                        cells(5) = ValueFormatter.FormatValue(0.0, km.FmtPct)
                                    End If
                                    lastTime = kmRows(rowNo).Time
                                    rowNo = km.N + 1
                                End If
                            End If
                        Next rowNo
                        ' With one group there is no label column, so six cells go through WriteRow.
                        ' With several groups, WriteRow adds the group label in front.
                        If km.NumGroups = 1 Then
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, he)
                        Else
                            ReportPrinter.WriteRow(km.GroupLabels(groupIndex), 0, cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, he)
                        End If
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            headerShown = 0
                        End If
                    Next groupPos
                    If km.NumGroups > 1 Then
                        ReportPrinter.WriteBlankLine(he)
                    End If
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        headerShown = 0
                    End If
                Next relTimeNo
                ReportPrinter.WriteBlankLine(he)
            Case 7 ' Hazard table
                ' As in Section 1, the group comes from km.G, and the table is skipped for an
                ' empty group or one with more rows than MaxRows.
                groupIndex = km.G
                With km.Wg(groupIndex)
                    If .N = 0 Or .N > ReportSettings.MaxRows Then Return
                End With
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1085546))
                End With
                ' OutputWidth is 3 plus the group's row count, one less than in Section 1.
                ReportSettings.PageLayout.OutputWidth = 3 + km.Wg(groupIndex).N
                headerShown = 0
                cumCount = 0
                ReportPrinter.SetRulerSevenTabStops(rulers(4), 8, 0.5, 1.8, 2.8, 3.8, 4.8, 5.4, 5.9, 6.5, 0, 1, 1, 1, 1, 1, 1, 1)
                For rowNo = 1 To km.N
                    With kmRows(rowNo)
                        If .GroupNum = groupIndex Then
                            If headerShown = 0 Then
                                he.TitleRuler = rulers(5)
                                ReportPrinter.WriteTitleBlock(he)
                                ProgressReporter.DoEvents()
                                ReportPrinter.ApplyTabStops(rulers(1), he)
                                ReportPrinter.ApplyFormatting(he, 1, 1)
                                If km.NumGroups = 1 Then
                                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1085689), 0, he)
                                Else
                                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1085766) + km.GroupName + StringTable.GetString(567839) + km.GroupLabels(groupIndex), 0, he)
                                End If
                                ReDim cells(8)
                                ' cells(1) to cells(3) briefly hold header strings for the last
                                ' columns of the header rows. The ReDim at the start of each data
                                ' row clears them before any values are written.
                                cells(1) = StringTable.GetString(623777)
                                cells(2) = StringTable.GetString(985610)
                                cells(3) = StringTable.GetString(553682)
                                ReportPrinter.ApplyTabStops(rulers(4), he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, "", 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084541), 0, StringTable.GetString(912726), 0, StringTable.GetString(340974), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, km.CLAlphaStr + StringTable.GetString(912713), 0, StringTable.GetString(985623), 0, "", 0, cells(3), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(1084552), 0, StringTable.GetString(1085648), 0, StringTable.GetString(1085657), 0, StringTable.GetString(1085672), 0, StringTable.GetString(1085672), 0, StringTable.GetString(884549), 0, cells(1), 0, cells(2), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                                headerShown = 1
                            End If
                            ReDim cells(8)
                            cells(1) = Format(.Time, km.FmtTime)
                            If .Censor = 0 Then
                                cells(1) = cells(1) & StringTable.GetString(433444)
                            Else
                                ' The layout matches Section 1, but with HT fields. Only Censor =
                                ' 1 rows fill the four value cells and add their Count to
                                ' cumCount.
                                cells(2) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Value, km.FmtPct)
                                cells(3) = ValueFormatter.FormatValue(kmRows(rowNo).HT.SE, km.FmtPct)
                                cells(4) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Lower, km.FmtPct)
                                cells(5) = ValueFormatter.FormatValue(kmRows(rowNo).HT.Upper, km.FmtPct)
                                cumCount = cumCount + kmRows(rowNo).Count
                            End If
                            cells(6) = kmRows(rowNo).Risk
                            cells(7) = .Count
                            cells(8) = cumCount
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, cells(8), km.Dbl, he)
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                                headerShown = 0
                            End If
                        End If
                    End With
                Next rowNo
                ReportPrinter.WriteBlankLine(he)
            Case 8 ' Hazard ratio table
                ' The hazard-ratio rows are NumRelTimes * NumGroups, and the table is skipped for
                ' no rows or too many. OutputWidth is set before the note line, unlike in the
                ' other sections.
                If km.N = 0 Or km.NumRelTimes * km.NumGroups > ReportSettings.MaxRows Then Return
                ReportSettings.PageLayout.OutputWidth = 5 + km.NumRelTimes * km.NumGroups
                With panel
                    ' The notes line comes from titles(81) rather than from the string table.
                    NoteWriter.AppendText(.RichTextBox_Notes, titles(81))
                End With
                headerShown = 0
                ReportPrinter.SetRulerSixTabStops(rulers(9), 7, 0.5, 2.25, 3.5, 4.75, 6, 7, 7.5, 0, 1, 1, 1, 1, 1, 1)
                For relTimeNo = 1 To km.NumRelTimes
                    For groupPos = 1 To km.NumGroups
                        If headerShown = 0 Then
                            he.TitleRuler = rulers(5)
                            ReportPrinter.WriteTitleBlock(he)
                            ReportPrinter.ApplyTabStops(rulers(1), he)
                            ReportPrinter.ApplyFormatting(he, 1, 1)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1085853), 0, he)
                            groupTitle = ""
                            ReportPrinter.ApplyTabStops(rulers(9), he)
                            lineCount = 4
                            ReDim words1(lineCount)
                            ReDim words2(lineCount)
                            ReDim words3(lineCount)
                            ReDim words4(lineCount)
                            ReDim words5(lineCount)
                            titleMode = 3
                            wordA = km.CLAlphaStr + StringTable.GetString(912599)
                            wordB = StringTable.GetString(1019203)
                            ' The two confidence-limit columns get titleMode 3 and the CLAlphaStr
                            ' prefix joined to two different table strings. The time column and
                            ' the two value columns get titleMode 0. The wordA and wordB order
                            ' differs between the two limit calls.
                            WeibullCalculations.SetTitleWords(titleMode, wordA, wordB, km.LHazardRate, words4)
                            titleMode = 3
                            wordB = km.CLAlphaStr + StringTable.GetString(912614)
                            wordA = StringTable.GetString(1019203)
                            WeibullCalculations.SetTitleWords(titleMode, wordB, wordA, km.LHazardRate, words5)
                            titleMode = 0
                            wordB = ""
                            wordA = ""
                            WeibullCalculations.SetTitleWords(titleMode, wordB, wordA, km.LFailureTime, words1)
                            titleMode = 0
                            wordB = StringTable.GetString(201493)
                            wordA = ""
                            WeibullCalculations.SetTitleWords(titleMode, wordB, wordA, km.LHazardRate, words2)
                            titleMode = 0
                            wordB = StringTable.GetString(1019306)
                            wordA = ""
                            WeibullCalculations.SetTitleWords(titleMode, wordB, wordA, km.LHazardRate, words3)
                            For lineNo = 1 To lineCount
                                Dim lineParts(4) As String
                                lineParts(0) = words1(lineNo)
                                lineParts(1) = words2(lineNo)
                                lineParts(2) = words3(lineNo)
                                lineParts(3) = words4(lineNo)
                                lineParts(4) = words5(lineNo)
                                ' A header line whose five parts are all empty is skipped, so
                                ' columns with fewer words produce fewer header lines.
                                If Len(lineParts(0) & lineParts(1) & lineParts(2) & lineParts(3) & lineParts(4)) > 0 Then
                                    If km.NumGroups = 1 Then
                                        ReportPrinter.WriteRow(words1(lineNo), 0, words2(lineNo), 0, words3(lineNo), 0, words4(lineNo), 0, words5(lineNo), 0, he)
                                    Else
                                        ' With several groups, the group name heads the label
                                        ' column only on the fourth, last header line, so it sits
                                        ' directly above the labels.
                                        If lineNo = lineCount Then groupTitle = km.GroupName Else groupTitle = ""
                                        ReportPrinter.WriteRow(groupTitle, 0, words1(lineNo), 0, words2(lineNo), 0, words3(lineNo), 0, words4(lineNo), 0, words5(lineNo), 0, he)
                                    End If
                                End If
                            Next
                            ReportPrinter.ApplyFormatting(he, 0, 0)
                            headerShown = 1
                        End If
                        groupIndex = km.GOrder(groupPos)
                        ReDim cells(5)
                        ' The time column comes from km.HR(0, relTimeNo), formatted as a time. The
                        ' value, variance-named and limit columns come from row groupIndex of HR,
                        ' HRV, HRCLL and HRCLU.
                        cells(1) = ValueFormatter.FormatValue(km.HR(0, relTimeNo), km.FmtTime)
                        cells(2) = ValueFormatter.FormatValue(km.HR(groupIndex, relTimeNo), km.FmtPct)
                        cells(3) = ValueFormatter.FormatValue(km.HRV(groupIndex, relTimeNo), km.FmtPct)
                        cells(4) = ValueFormatter.FormatValue(km.HRCLL(groupIndex, relTimeNo), km.FmtPct)
                        cells(5) = ValueFormatter.FormatValue(km.HRCLU(groupIndex, relTimeNo), km.FmtPct)
                        If km.NumGroups = 1 Then
                            ' With one group, the time cell is also passed with km.Dbl. With
                            ' several groups, the label is text (0) and the rest use km.Dbl.
                            ReportPrinter.WriteRow(cells(1), km.Dbl, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, he)
                        Else
                            ReportPrinter.WriteRow(km.GroupLabels(groupIndex), 0, cells(1), km.Dbl, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, he)
                        End If
                        ' After the last group of a reporting time, a blank line separates blocks
                        ' unless the page limit was passed, in which case the header is reset
                        ' instead. This check uses >, and the check after the group loop uses >=.
                        If km.NumGroups > 1 And groupPos = km.NumGroups Then
                            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                                headerShown = 0
                            Else
                                ReportPrinter.WriteBlankLine(he)
                            End If
                        Else
                            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then headerShown = 0
                        End If
                    Next groupPos
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then headerShown = 0
                Next relTimeNo
                ReportPrinter.WriteBlankLine(he)
            Case 9 ' Group to group test
                ' Sections 9 to 11 compare pairs of groups and need at least two.
                If km.NumGroups = 1 Then Return
                ReportSettings.PageLayout.OutputWidth = 15
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(860218))
                End With
                he.TitleRuler = rulers(5)
                ReportPrinter.SetRulerSixTabStops(rulers(14), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, 0, 1, 1, 1, 1, 1, 1)
                headerShown = 0
                ' Every ordered pair of distinct groups prints, so both A-B and B-A appear. For
                ' example, 3 groups give 3 * 2 = 6 rows, in GOrder order.
                For posA = 1 To km.NumGroups
                    groupA = km.GOrder(posA)
                    For posB = 1 To km.NumGroups
                        groupB = km.GOrder(posB)
                        If groupA <> groupB Then
                            ' The header prints before the first pair and again only after a page
                            ' reset, because headerShown is set at the start of the block.
                            If headerShown = 0 Then
                                headerShown = 1
                                ReportPrinter.WriteTitleBlock(he)
                                ReportPrinter.ApplyTabStops(rulers(14), he)
                                ReportPrinter.ApplyFormatting(he, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(860218), 0, he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1085894), 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1085903), 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(840413), 0, StringTable.GetString(1085916), 0, StringTable.GetString(799241), 0, StringTable.GetString(912726), 0, StringTable.GetString(912726), 0, StringTable.GetString(1085933), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(84798), 0, StringTable.GetString(985610), 0, StringTable.GetString(985610), 0, StringTable.GetString(1085946), 0, StringTable.GetString(824648), 0, StringTable.GetString(1085957), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(26420), 0, StringTable.GetString(1085966), 0, StringTable.GetString(1085981), 0, StringTable.GetString(1085996), 0, StringTable.GetString(1086011), 0, StringTable.GetString(1086030), 0, StringTable.GetString(936429), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                            End If
                            ReDim cells(7)
                            ' Each paired cell joins the A and B values with the same separator
                            ' string from the table.
                            cells(1) = km.GroupLabels(groupA) & StringTable.GetString(233980) & km.GroupLabels(groupB)
                            ' The per-group total adds SumRowsCensor and SumRowsFail, the same
                            ' total as row 3 of Section 0.
                            cells(2) = (km.Wg(groupA).SumRowsCensor + km.Wg(groupA).SumRowsFail) & StringTable.GetString(233980) & (km.Wg(groupB).SumRowsCensor + km.Wg(groupB).SumRowsFail)
                            cells(3) = km.H(groupA, groupB).Oa & StringTable.GetString(233980) & km.H(groupA, groupB).Ob
                            ' The expected values and the two Hr values are formatted with a
                            ' format string taken from the table, not with one of the km format
                            ' fields.
                            cells(4) = ValueFormatter.FormatValue(km.H(groupA, groupB).Ea, StringTable.GetString(561996)) & StringTable.GetString(233980) & ValueFormatter.FormatValue(km.H(groupA, groupB).EB, StringTable.GetString(561996))
                            cells(5) = ValueFormatter.FormatValue(km.H(groupA, groupB).Hra, StringTable.GetString(561996)) & StringTable.GetString(233980) & ValueFormatter.FormatValue(km.H(groupA, groupB).Hrb, StringTable.GetString(561996))
                            ' Both the ratio value and the V column use km.FmtRatio.
                            cells(6) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioCM.Value, km.FmtRatio)
                            cells(7) = ValueFormatter.FormatValue(km.H(groupA, groupB).V, km.FmtRatio)
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, he)
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then headerShown = 0
                        End If
                    Next posB
                Next posA
                ' Two blank lines close each pairwise table.
                ReportPrinter.WriteBlankLine(he)
                ReportPrinter.WriteBlankLine(he)
            Case 10
                If km.NumGroups = 1 Then Return
                ReportSettings.PageLayout.OutputWidth = 15
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(860273))
                End With
                he.TitleRuler = rulers(5)
                ReportPrinter.SetRulerSixTabStops(rulers(14), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 6.9, 0, 1, 1, 1, 1, 1, 1)
                headerShown = 0
                ' clLabel is built once, so both confidence-limit headings share the CLAlphaStr
                ' prefix.
                clLabel = km.CLAlphaStr + StringTable.GetString(912713)
                For posA = 1 To km.NumGroups
                    groupA = km.GOrder(posA)
                    For posB = 1 To km.NumGroups
                        groupB = km.GOrder(posB)
                        If groupA <> groupB Then
                            If headerShown = 0 Then
                                headerShown = 1
                                ReportPrinter.WriteTitleBlock(he)
                                ReportPrinter.ApplyTabStops(rulers(14), he)
                                ReportPrinter.ApplyFormatting(he, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(860273), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1085894), 0, "", 0, "", 0, "", 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1085903), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(843027), 0, StringTable.GetString(843027), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(912726), 0, clLabel, 0, clLabel, 0, StringTable.GetString(912726), 0, StringTable.GetString(912726), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(824648), 0, StringTable.GetString(352751), 0, StringTable.GetString(352751), 0, StringTable.GetString(824648), 0, StringTable.GetString(824648), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(26420), 0, StringTable.GetString(1086030), 0, StringTable.GetString(1086039), 0, StringTable.GetString(1086039), 0, StringTable.GetString(340963), 0, StringTable.GetString(684523), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                            End If
                            ReDim cells(7)
                            cells(1) = km.GroupLabels(groupA) & StringTable.GetString(233980) & km.GroupLabels(groupB)
                            ' The columns are the RatioCM value with its lower and upper limits in
                            ' the ratio format, then the LRatioCM value and SE in the percent
                            ' format. cells(7) is never filled and prints empty.
                            cells(2) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioCM.Value, km.FmtRatio)
                            cells(3) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioCM.Lower, km.FmtRatio)
                            cells(4) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioCM.Upper, km.FmtRatio)
                            cells(5) = ValueFormatter.FormatValue(km.H(groupA, groupB).LRatioCM.Value, km.FmtPct)
                            cells(6) = ValueFormatter.FormatValue(km.H(groupA, groupB).LRatioCM.SE, km.FmtPct)
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, he)
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then headerShown = 0
                        End If
                    Next posB
                Next posA
                ReportPrinter.WriteBlankLine(he)
                ReportPrinter.WriteBlankLine(he)
            Case 11
                ' Section 11 prints two statistic pairs per group pair, one from CS_CM and one
                ' from CS_MH.
                If km.NumGroups = 1 Then Return
                ReportSettings.PageLayout.OutputWidth = 15
                With panel
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(860354))
                End With
                he.TitleRuler = rulers(5)
                ' The ruler's stops differ from Sections 9 and 10 at the fifth position (6.1),
                ' which makes room for the extra statistic column.
                ReportPrinter.SetRulerSixTabStops(rulers(14), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.1, 6.9, 0, 1, 1, 1, 1, 1, 1)
                headerShown = 0
                clLabel = km.CLAlphaStr + StringTable.GetString(912713)
                For posA = 1 To km.NumGroups
                    groupA = km.GOrder(posA)
                    For posB = 1 To km.NumGroups
                        groupB = km.GOrder(posB)
                        If groupA <> groupB Then
                            If headerShown = 0 Then
                                headerShown = 1
                                ReportPrinter.WriteTitleBlock(he)
                                ReportPrinter.ApplyTabStops(rulers(14), he)
                                ReportPrinter.ApplyFormatting(he, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(860354), 0, he)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(1085894), 0, "", 0, StringTable.GetString(1086044), 0, "", 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1085894), 0, StringTable.GetString(1086044), 0, StringTable.GetString(1085903), 0, StringTable.GetString(1085894), 0, StringTable.GetString(1086059), 0, StringTable.GetString(1086044), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(1085903), 0, StringTable.GetString(1086059), 0, StringTable.GetString(860535), 0, StringTable.GetString(1085903), 0, StringTable.GetString(860535), 0, StringTable.GetString(1086059), 0, he)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(912726), 0, StringTable.GetString(912726), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, he)
                                ReportPrinter.WriteRow(StringTable.GetString(26420), 0, StringTable.GetString(824648), 0, StringTable.GetString(824648), 0, StringTable.GetString(832882), 0, StringTable.GetString(799963), 0, StringTable.GetString(832882), 0, StringTable.GetString(799963), 0, he)
                                ReportPrinter.ApplyFormatting(he, 0, 0)
                            End If
                            ReDim cells(7)
                            cells(1) = km.GroupLabels(groupA) & StringTable.GetString(233980) & km.GroupLabels(groupB)
                            ' Two ratio estimates sit beside each other, followed by the Ts
                            ' statistic and Prob for CS_CM and then for CS_MH. Statistics use
                            ' km.FmtChi2 and probabilities use km.FmtPct.
                            cells(2) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioCM.Value, km.FmtRatio)
                            cells(3) = ValueFormatter.FormatValue(km.H(groupA, groupB).RatioMH.Value, km.FmtRatio)
                            cells(4) = ValueFormatter.FormatValue(km.H(groupA, groupB).CS_CM.Ts, km.FmtChi2)
                            cells(5) = ValueFormatter.FormatValue(km.H(groupA, groupB).CS_CM.Prob, km.FmtPct)
                            cells(6) = ValueFormatter.FormatValue(km.H(groupA, groupB).CS_MH.Ts, km.FmtChi2)
                            cells(7) = ValueFormatter.FormatValue(km.H(groupA, groupB).CS_MH.Prob, km.FmtPct)
                            ReportPrinter.WriteRow(cells(1), 0, cells(2), km.Dbl, cells(3), km.Dbl, cells(4), km.Dbl, cells(5), km.Dbl, cells(6), km.Dbl, cells(7), km.Dbl, he)
                            ' The header is reset when the page counter reaches PageLimit, and
                            ' Section 11 ends, like Sections 9 and 10, with two blank lines.
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then headerShown = 0
                        End If
                    Next posB
                Next posA
                ReportPrinter.WriteBlankLine(he)
                ReportPrinter.WriteBlankLine(he)
        End Select
    End Sub

End Module
End Namespace
