' Turns filtered data records into survival rows, compares groups of those rows, and writes report
' sections and plot lines from them. BuildSurvivalTable must run first. It validates and stores
' each record in R(), numbers groups in the order they first appear, stores every Time as FlipCons
' minus the original value, sets labels and GOrder, and then calls
' ReportWriter3.ComputeGroupStats. AppendReportSection, ComputeLogRankTests and BuildGroupPlotData
' then read the same Pw and R(), and each turns stored times back into original ones as FlipCons
' minus the stored value. The group-test sections read the scores and chi-square statistics kept
' in Pw.Z, Pw.ZS and Pw.Cs.
Namespace Reporting
    Module SurvivalAnalysis

        ''' <summary>
        ''' Reads every record that FilterEngine allows, keeps the ones that pass validation as rows
        ''' of R(), and fills Pw with the group list, labels, time bounds and FlipCons. With fewer
        ''' than three valid rows it sets Pw.FormError and returns before labels, GOrder, NumGroups
        ''' or Wg are built, so callers must check FormError before reporting. Pw.N is not reset
        ''' here: accepted rows are numbered on from its value on entry.
        ''' </summary>
        Public Sub BuildSurvivalTable(ByRef Pw As ChartTypes.KMType, ByRef R() As ChartTypes.KMRowType, ByRef F As FENBEFEN.PanelFrm)
            Dim Condition As Integer
            Dim Freq As Double
            Dim LabelInfo As Object
            Dim ErrorInRow As Integer
            Dim Time0, Time As Double
            Dim S As String
            Dim Err, G, I, MaxNumGroups, ColCount, N, MaxRow As Integer
            Dim V() As Object

            ' FormError is cleared first so that a caller sees only a message raised by this run.
            Pw.FormError = ""
            NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(799803))
            ' V is sized to the highest used column index so that ReadRecord can put each variable
            ' at its column number. R is sized for every record, and slots left over by filtered
            ' or rejected records are trimmed by the ReDim Preserve after the loop.
            ReDim V(Pw.MaxColUsed)
            MaxRow = CellWriter.GetCount()
            ReDim R(MaxRow)

            Pw.LPP.NumGroups = 0
            ' Group value slots start at ten and grow in steps of ten; for example, the eleventh
            ' distinct group raises MaxNumGroups to 20 before it is stored.
            MaxNumGroups = 10
            ReDim Pw.Group(MaxNumGroups)
            Pw.OverAllMax = 0
            ColCount = 0

            ' TMaxFail tracks the largest Time or Time0 among failure rows, and OverAllMax the
            ' largest among all accepted rows, both on the original, unflipped scale.
            Pw.TMaxFail = 0
            For I = 1 To MaxRow
                ' Every 50th record adds its record number to the notes box and yields to the UI,
                ' so a long read stays responsive.
                If I Mod 50 = 0 Then
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(920181) & I)
                    ProgressReporter.DoEvents()
                End If
                If FilterEngine.IsRowAllowed(I) Then
                    ' ReadRecord sets ErrorInRow to a nonzero value for a record it cannot read.
                    ' Each check below only ever sets ErrorInRow to 1, so one failed check drops
                    ' the row even though the later checks still run.
                    CellWriter.ReadRecord(I, Pw.NumVars, Pw.Vt, V, ErrorInRow)
                    If ErrorInRow = 0 Then
                        ' Cells arrive as Object values, so a cell that cannot convert to Double
                        ' raises a conversion exception here instead of rejecting the row.
                        Time = V(Pw.TimeVar)
                        ' Times at or below Time0Min reject the row.
                        If Time <= Pw.Time0Min Then ErrorInRow = 1
                        ' With no censor variable, every row counts as a failure (Condition 1).
                        If Pw.CensorVar = 0 Then
                            Condition = 1
                        Else
                            ' The censor value is trimmed and upper-cased before comparison, so
                            ' CFail and CCensor match only if they are upper-case themselves. A
                            ' blank value always rejects the row.
                            S = UCase(Trim(V(Pw.CensorVar)))
                            If S = "" Then
                                ErrorInRow = 1
                            ElseIf S = Pw.CFail Then
                                Condition = 1
                            ElseIf S = Pw.CCensor Then
                                Condition = 0
                            Else
                                ' Values that match neither code follow UnKnownType: 0 treats them
                                ' as censored, 1 as failures, and any other setting rejects the
                                ' row.
                                Select Case Pw.UnKnownType
                                    Case 0
                                        Condition = 0
                                    Case 1
                                        Condition = 1
                                    Case Else
                                        ErrorInRow = 1
                                End Select
                            End If
                        End If
                        ' The entry-time variable is optional. A negative entry time is clamped to
                        ' 0, and a row that enters after its own Time is rejected. Without the
                        ' variable, every row enters at 0.
                        If Pw.Time0Var > 0 Then
                            Time0 = V(Pw.Time0Var)
                            If Time0 < 0 Then Time0 = 0
                            If Time0 > Time Then ErrorInRow = 1
                        Else
                            Time0 = 0
                        End If
                        ' Frequency weights default to 1; a zero or negative weight rejects the
                        ' row instead of being skipped.
                        If Pw.FreqVar = 0 Then
                            Freq = 1
                        Else
                            Freq = V(Pw.FreqVar)
                            If Freq <= 0 Then ErrorInRow = 1
                        End If
                    End If
                    ' Condition, Time, Time0 and Freq hold usable values only while ErrorInRow is
                    ' still 0, which is why the row is stored only in that case.
                    If ErrorInRow = 0 Then
                        Pw.N = Pw.N + 1
                        With R(Pw.N)
                            .Censor = Condition
                            .Count = Freq
                            .Time = Time
                            .Time0 = Time0
                            If .Censor = 1 Then
                                If Pw.TMaxFail < Time Then Pw.TMaxFail = Time
                                If Pw.TMaxFail < Time0 Then Pw.TMaxFail = Time0
                            End If

                            If Pw.OverAllMax < Time Then Pw.OverAllMax = Time
                            If Pw.OverAllMax < Time0 Then Pw.OverAllMax = Time0
                            ' With a group variable, the row's value is compared with each group
                            ' seen so far, using the variable's data type. A match sets Err to
                            ' TRUE and jumps out with G still holding the matching group's index.
                            If Pw.GroupPos > 0 Then
                                .Group = V(Pw.GroupVar)
                                Err = FALSE
                                For G = 1 To Pw.LPP.NumGroups
                                    If DataTypeComparer.CompareFactorData(Pw.Vars(Pw.GroupPos).Var.DataType, V(Pw.GroupVar), Pw.Group(G)) Then
                                        Err = TRUE
                                        GoTo PastLoop1
                                    End If
                                Next G
PastLoop1:
                                ' No match means a new group, which takes the next number. Group
                                ' numbers therefore follow first appearance in the data, not any
                                ' sort order; GOrder supplies the display order later.
                                If Err = FALSE Then
                                    Pw.LPP.NumGroups = Pw.LPP.NumGroups + 1
                                    If Pw.LPP.NumGroups > MaxNumGroups Then
                                        MaxNumGroups = MaxNumGroups + 10
                                        ReDim Preserve Pw.Group(MaxNumGroups)
                                    End If
                                    Pw.Group(Pw.LPP.NumGroups) = .Group
                                    .GroupNum = Pw.LPP.NumGroups
                                Else
                                    .GroupNum = G
                                End If
                            Else
                                ' Without a group variable, all rows share group 1 and the single
                                ' stored group value is 1.
                                .Group = 1
                                .GroupNum = 1
                                Pw.LPP.NumGroups = 1
                                Pw.Group(1) = 1
                            End If
                        End With
                    End If
                End If
            Next I
            ' Each Time is stored as FlipCons minus the original, with FlipCons ten above the
            ' largest time, so every stored Time is at least 10 and larger originals become
            ' smaller. For example, OverAllMax 50 gives FlipCons 60, and an original time of 12 is
            ' stored as 48; the report code gets 12 back as 60 - 48. Time0 stays on the original
            ' scale.
            Pw.FlipCons = Pw.OverAllMax + 10
            For N = 1 To Pw.N
                R(N).Time = Pw.FlipCons - R(N).Time
            Next N
            ' obscount is set from the accepted-row count before the minimum check, so it holds a
            ' value even when the run stops with an error.
            Pw.LPP.obscount = Pw.N
            ProgressReporter.DoEvents()
            ' Fewer than three accepted rows stop the run here with a message, and nothing after
            ' this point is built.
            If Pw.N < 3 Then
                Pw.FormError = StringTable.GetString(843432)
                Exit Sub
            End If

            ' R is trimmed to the accepted rows; slot 0 stays unused, as in every 1-based array
            ' here.
            ReDim Preserve R(Pw.N)
            If Pw.GroupPos > 0 Then
                ' FactorOrder produces GOrder, the display order of the discovered groups. Every
                ' report loop walks groups through GOrder(J) instead of by group number.
                ColumnWriter.FactorOrder(Pw.LPP.NumGroups, Pw.Group, Pw.GOrder, Pw.Vars(Pw.GroupPos).Var)
                ReDim Pw.GroupLabels(Pw.LPP.NumGroups)
                For G = 1 To Pw.LPP.NumGroups
                    ' Each group's label is computed from its stored value and the group
                    ' variable's value labels.
                    Pw.GroupLabels(G) = CellWriter.ComputeLabel(Pw.Group(G), Pw.Vars(Pw.GroupPos), Pw.ValueLabels, 0, "", LabelInfo)
                Next G
            Else
                ' A single ungrouped set gets one fixed label and an order that holds just group
                ' 1.
                ReDim Pw.GroupLabels(1)
                Pw.GroupLabels(1) = StringTable.GetString(28070)
                ReDim Pw.GOrder(1)
                Pw.GOrder(1) = 1
            End If

            ' NumGroups is copied from the counter only after all rows are read. Wg gets one slot
            ' per group before ComputeGroupStats is called with the finished rows.
            Pw.NumGroups = Pw.LPP.NumGroups

            ReDim Pw.Wg(Pw.NumGroups)
            ReportWriter3.ComputeGroupStats(Pw, R, F)
            ProgressReporter.DoEvents()

        End Sub

        ''' <summary>
        ''' Writes one report section chosen by PlotType: 0 gives summary counts plus three
        ''' descriptive percentiles, 1 the full survival table for group Pw.G, 2 five group tests
        ''' and, with more than two groups, every pair retested, 3 per-group scores for each test, 4
        ''' survival at requested times, and 5 requested percentiles. Case 2 recomputes each pair
        ''' through ComputeGroupStats. Cases 0, 4 and 5 overwrite Pw.G with each group in turn.
        ''' </summary>
        Public Sub AppendReportSection(ByRef PlotType As Integer, ByRef Pw As ChartTypes.KMType, _
                              ByRef R() As ChartTypes.KMRowType, ByRef V() As String, ByRef Q() As ReportTypes.RulerType, _
                              ByRef Heading As ReportTypes.HeType, ByRef F As FENBEFEN.PanelFrm)
            Dim RiskVal As Double
            Dim c As ChartTypes.KMType
            ' c gets default plot parameters here; in case 2 it is replaced by a clone of Pw for
            ' each pair.
            PlotCanvas.InitializeParams(c.LPP)
            Dim G1, G2 As Integer
            Dim DF, CountSum As Double
            Dim G, J, K1, L, K2, TestNum, Censored, Done, N, P, I, K, N2 As Integer
            Dim LastTime As Double
            Dim Row As Integer
            Dim GVal As Double
            Dim J1, J2, NumPairs As Integer
            Dim R1() As ChartTypes.KMRowType
            Dim D() As Object
            Dim AdjP, PctLen, PValue, FailTime, ConTimeMin, ConTimeMax, ZStatistic As Double

            Select Case PlotType

                Case 0 'Summary Tables

                    ReportSettings.PageLayout.OutputWidth = 10
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(640000))
                    Heading.TitleRuler = Q(5)
                    ReportPrinter.WriteTitleBlock(Heading)
                    ReportPrinter.ApplyTabStops(Q(1), Heading)
                    ReportPrinter.ApplyFormatting(Heading, 1, 1)
                    Heading.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(640000), 0, Heading)
                    ReportPrinter.WriteBlankLine(Heading)
                    ReportPrinter.ApplyFormatting(Heading, 1, 1)
                    ' With several groups, the first column carries the group label and the other
                    ' cells shift one place right (K1 = 1). With one group K1 = 0, so the label
                    ' goes into D(0), which is never printed.
                    If Pw.NumGroups > 1 Then
                        ReportPrinter.SetRulerSixTabStops(Q(8), 7, 0.5, 1.65, 2.75, 3.75, 4.75, 5.75, 6.5, _
                                0, 0, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(Q(8), Heading)
                        K1 = 1
                        ReportPrinter.WriteRow(StringTable.GetString(111410), 0, StringTable.GetString(487539), 0, _
                                             StringTable.GetString(143770), 0, StringTable.GetString(623777), 0, _
                                             StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, Heading)
                    Else
                        ReportPrinter.SetRulerSixTabStops(Q(8), 7, 0.5, 2, 3, 4, 5, 6, 6.5, _
                                0, 1, 1, 1, 1, 1, 1)
                        ReportPrinter.ApplyTabStops(Q(8), Heading)
                        K1 = 0
                        ReportPrinter.WriteRow(StringTable.GetString(487539), 0, StringTable.GetString(143770), 0, _
                                             StringTable.GetString(623777), 0, StringTable.GetString(81888), 0, _
                                             StringTable.GetString(81903), 0, Heading)
                    End If
                    ReportPrinter.ApplyFormatting(Heading, 0, 0)

                    ' For each group in display order, three lines are written: failures, censored
                    ' rows, and their total. Each line gives the row count, the summed frequency
                    ' and the time range.
                    For K = 1 To Pw.NumGroups
                        For L = 1 To 3

                            G = Pw.GOrder(K)

                            With Pw.Wg(G)
                                ' D is reallocated for every line, so no cell carries over from
                                ' the previous line, and cells left unset print blank.
                                ReDim D(6)
                                D(K1) = Pw.GroupLabels(G)
                                Select Case L
                                    Case 1
                                        D(K1 + 1) = StringTable.GetString(568820)
                                        D(K1 + 2) = .NumRowsFail
                                        D(K1 + 3) = .SumRowsFail
                                        ' The -1.7E+308 sentinel marks a bound that was never set,
                                        ' and that cell stays empty. Stored times are flipped, so
                                        ' the earliest original time is FlipCons minus the largest
                                        ' stored value and the latest is FlipCons minus the
                                        ' smallest. For example, FlipCons 60 with stored times
                                        ' from 20 to 55 prints a range of 5 to 40.
                                        If Math.Abs(.TMinFail) <> Math.Abs(-1.7E+308) Then D(K1 + 4) = (Pw.FlipCons - .TMaxFail)
                                        If Math.Abs(.TMaxFail) <> Math.Abs(-1.7E+308) Then D(K1 + 5) = (Pw.FlipCons - .TMinFail)
                                    Case 2
                                        D(K1 + 1) = StringTable.GetString(568837)
                                        D(K1 + 2) = .NumRowsCensor
                                        D(K1 + 3) = .SumRowsCensor
                                        If Math.Abs(.TMinCensor) <> Math.Abs(-1.7E+308) Then D(K1 + 4) = (Pw.FlipCons - .TMaxCensor)
                                        If Math.Abs(.TMaxCensor) <> Math.Abs(-1.7E+308) Then D(K1 + 5) = (Pw.FlipCons - .TMinCensor)
                                    Case Else
                                        D(K1 + 1) = StringTable.GetString(553682)
                                        D(K1 + 2) = .NumRowsFail + .NumRowsCensor
                                        D(K1 + 3) = .SumRowsCensor + .SumRowsFail
                                        If Math.Abs(.TMin) <> Math.Abs(-1.7E+308) Then D(K1 + 4) = (Pw.FlipCons - .TMax)
                                        If Math.Abs(.TMax) <> Math.Abs(-1.7E+308) Then D(K1 + 5) = (Pw.FlipCons - .TMin)
                                End Select

                            End With
                            ReportPrinter.WriteRow(D(1), 0, D(2), 0, D(3), Pw.Dbl, D(4), Pw.Dbl, D(5), _
                                              Pw.Dbl, D(6), Pw.Dbl, Heading)

                        Next L
                        ReportPrinter.WriteBlankLine(Heading)
                    Next K

                    ReportPrinter.WriteBlankLine(Heading)

                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(201791))

                    ReportSettings.PageLayout.OutputWidth = 4 + 3 * Pw.NumGroups

                    'reset the row counter
                    Row = 0

                    ReportPrinter.SetRulerSixTabStops(Q(2), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, _
                            0, 1, 1, 1, 1, 1, 1)
                    Heading.FirstSectionTitle = 1

                    ' Descriptive percentiles: for each group and each of the three
                    ' DescPercentiles values, finds the stored row where survival first reaches
                    ' the target, plus a confidence range of times around it.
                    For J = 1 To Pw.NumGroups
                        For P = 1 To 3
                            ' PctLen is the complement of the percentile, so the target survival 1
                            ' - PctLen equals DescPercentiles(P). For 0.5, the search looks for
                            ' survival at or below 0.5.
                            PctLen = 1 - Pw.DescPercentiles(P)

                            ' Row = 0 starts a new block with a title and column headings. Row
                            ' then counts on from CurrentPage, and the check after each group
                            ' resets it to 0 once Row + NumGroups reaches PageLimit.
                            If Row = 0 Then
                                Heading.TitleRuler = Q(5)
                                ReportPrinter.WriteTitleBlock(Heading)
                                ProgressReporter.DoEvents()
                                ReportPrinter.ApplyTabStops(Q(1), Heading)
                                ReportPrinter.ApplyFormatting(Heading, 1, 1)
                                ReportPrinter.WriteSectionTitle(StringTable.GetString(1172805), 0, Heading)
                                ReportPrinter.WriteBlankLine(Heading)

                                ' The single-group heading has no group column, matching the rows
                                ' below, which skip the label column.
                                If Pw.NumGroups = 1 Then
                                    ReportPrinter.ApplyTabStops(Q(2), Heading)
                                    ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Heading)
                                    ReportPrinter.WriteCells(StringTable.GetString(1172886), 0, StringTable.GetString(811864), 0, _
                                                  Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                                  Pw.CLAlphaStr & StringTable.GetString(912713), 0, Heading)
                                Else
                                    ReportPrinter.ApplyTabStops(Q(2), Heading)
                                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Heading)
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(1172886), 0, StringTable.GetString(811864), 0, _
                                                  Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                                  Pw.CLAlphaStr & StringTable.GetString(912713), 0, Heading)
                                End If
                                ReportPrinter.ApplyFormatting(Heading, 0, 0)

                                Row = ReportSettings.PageLayout.CurrentPage
                            End If

                            G = Pw.GOrder(J)

                            ' Pw.G is left pointing at the last group processed when the section
                            ' ends.
                            Pw.G = G

                            ' The sentinel marks all three results as not found yet; any result
                            ' still holding it prints as an empty cell.
                            ConTimeMin = -1.7E+308
                            ConTimeMax = -1.7E+308
                            FailTime = -1.7E+308
                            LastTime = 0.0
                            For I = 1 To Pw.N
                                With R(I)
                                    ' Only failure rows of the current group are examined, in the
                                    ' order they sit in R.
                                    If .GroupNum = G And .Censor = 1 Then
                                        If FailTime = -1.7E+308 Then
                                            ' The estimate is the first such row whose survival is
                                            ' at or below the target. The 1E-15 tolerance lets a
                                            ' value that equals the target up to rounding qualify
                                            ' too.
                                            If .ST.Value <= 1 - PctLen Or Math.Abs(.ST.Value - (1 - PctLen)) < 0.000000000000001 Then
                                                FailTime = .Time
                                            End If
                                        End If

                                        ' Z compares the row's survival with the target on the
                                        ' scale chosen by CL_Type: 1 is linear, 2 is the log of
                                        ' minus log, and any other value uses MathHelper.ArcSin of
                                        ' the square roots. ConTimeMin is the first row with Z ≤
                                        ' ZAlpha; ConTimeMax advances while Z ≥ -ZAlpha.
                                        Select Case Pw.CL_Type
                                            Case 1
                                                ' Linear scale: the distance from the target divided
                                                ' by the standard error. For example, survival 0.62
                                                ' with SE 0.05 and target 0.5 gives 2.4.
                                                ZStatistic = ((.ST.Value) - (1 - PctLen)) / .ST.SE
                                            Case 2
                                                ' GVal is the log of survival. Survival of exactly 1
                                                ' gives 0, and Z is then forced to 100, so with
                                                ' ZAlpha below 100 that row neither sets ConTimeMin
                                                ' nor ends the scan.
                                                GVal = Math.Log(Math.Abs(.ST.Value))
                                                If GVal = 0 Then
                                                    ZStatistic = 100
                                                Else
                                                    ZStatistic = Math.Log(Math.Abs(GVal)) - Math.Log(Math.Abs(Math.Log(1 - PctLen)))
                                                    ' The log-log difference is multiplied by GVal times
                                                    ' survival over SE, which divides it by the standard
                                                    ' error carried over to the log-minus-log scale.
                                                    ZStatistic = ZStatistic * GVal * .ST.Value / .ST.SE
                                                End If
                                            Case Else
                                                ' Arcsine-root scale: the difference of the arcsines
                                                ' of the square roots is scaled by
                                                ' 2·sqrt(S(1-S))/SE, written as doubling the product
                                                ' before the division.
                                                ZStatistic = MathHelper.ArcSin(Math.Sqrt(.ST.Value)) - MathHelper.ArcSin(Math.Sqrt(1 - PctLen))
                                                ZStatistic = ZStatistic * Math.Sqrt(Math.Abs(.ST.Value * (1 - .ST.Value)))
                                                ZStatistic = (ZStatistic + ZStatistic) / .ST.SE
                                        End Select

                                        ' ConTimeMin is fixed at the first row whose Z falls to
                                        ' ZAlpha or below, that is, where survival is no longer
                                        ' significantly above the target.
                                        If ConTimeMin = -1.7E+308 Then
                                            If ZStatistic <= Pw.ZAlpha Then ConTimeMin = .Time
                                        End If

                                        ' While Z stays at or above -ZAlpha, the upper end moves
                                        ' to the next row's time, or to the row's own time for the
                                        ' last row. The next row may belong to another group or be
                                        ' censored.
                                        If ZStatistic >= -Pw.ZAlpha Then
                                            If I < Pw.N Then
                                                ConTimeMax = R(I + 1).Time
                                            Else
                                                ConTimeMax = .Time
                                            End If
                                        End If

                                        If ZStatistic < -Pw.ZAlpha Then I = Pw.N + 1
                                    End If
                                End With
                            Next I

                            ReDim D(6)
                            ' Column layout: with several groups, D(1) holds the group label and
                            ' K2 = 1 shifts the other cells right.
                            If Pw.NumGroups = 1 Then
                                K2 = 0
                            Else
                                K2 = 1
                                D(1) = Pw.GroupLabels(G)
                            End If

                            ' Both label cells get the same percentile name; each layout prints
                            ' only one of them.
                            If P = 1 Then
                                D(K2 + 1) = StringTable.GetString(1172903)
                                D(K2 + 2) = StringTable.GetString(1172903)
                            End If
                            If P = 2 Then
                                D(K2 + 1) = StringTable.GetString(1172924)
                                D(K2 + 2) = StringTable.GetString(1172924)
                            End If
                            If P = 3 Then
                                D(K2 + 1) = StringTable.GetString(1172947)
                                D(K2 + 2) = StringTable.GetString(1172947)
                            End If

                            ' Each result is turned back into an original time as FlipCons minus
                            ' the stored time and formatted with FmtTime.
                            If FailTime <> -1.7E+308 Then D(K2 + 3) = ValueFormatter.FormatValue(Pw.FlipCons - FailTime, Pw.FmtTime)
                            If ConTimeMin <> -1.7E+308 Then D(K2 + 4) = ValueFormatter.FormatValue(Pw.FlipCons - ConTimeMin, Pw.FmtTime)
                            If ConTimeMax <> -1.7E+308 Then D(K2 + 5) = ValueFormatter.FormatValue(Pw.FlipCons - ConTimeMax, Pw.FmtTime)
                            If Pw.NumGroups = 1 Then
                                ' The ConTimeMax cell prints before the ConTimeMin cell because
                                ' the flip reverses order. With FlipCons 60, ConTimeMin 40 and
                                ' ConTimeMax 45 print as 15 and then 20, lower bound first. The
                                ' single-group layout prints label, estimate and the two bounds;
                                ' the grouped layout puts the group first.
                                ReportPrinter.WriteRow(D(1), 0, D(3), Pw.Dbl, D(5), Pw.Dbl, D(4), Pw.Dbl, D(6), Pw.Dbl, Heading)
                            Else
                                ReportPrinter.WriteRow(D(1), 0, D(2), Pw.Dbl, D(4), Pw.Dbl, D(6), Pw.Dbl, D(5), Pw.Dbl, Heading)
                            End If
                            Row = Row + 1
                        Next P

                        If Pw.NumGroups > 1 Then
                            ReportPrinter.WriteBlankLine(Heading)
                            Row = Row + 1
                        End If

                        ' A new heading block is forced when the next set of group lines might not
                        ' fit on the page.
                        If Row + Pw.NumGroups >= ReportSettings.PageLayout.PageLimit Then
                            Row = 0
                        End If

                    Next J

                    ReportPrinter.WriteBlankLine(Heading)

                Case 1 'Full Table

                    ' Full table for the group already selected in Pw.G.
                    G = Pw.G

                    ' A group with no rows, or with more rows than MaxRows, produces no output.
                    If Pw.Wg(G).N = 0 Or Pw.Wg(G).N > ReportSettings.MaxRows Then Exit Sub
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(1172968))
                    ReportSettings.PageLayout.OutputWidth = 4 + Pw.Wg(G).N

                    'reset the row counter
                    Row = 0
                    CountSum = 0

                    ReportPrinter.SetRulerSevenTabStops(Q(4), 8, 0.5, 2.1, 3.1, 4.1, 5.1, 5.7, 6.4, 7.2, _
                            0, 1, 1, 1, 1, 1, 1, 1)
                    Heading.FirstSectionTitle = 1

                    ' Rows are walked from last to first, so they print in the reverse of their
                    ' order in R. The loop visits every row and keeps only those of group G.
                    For K = 1 To Pw.N
                        I = Pw.N - K + 1
                        With R(I)
                            If .GroupNum = G Then
                                If Row = 0 Then
                                    Heading.TitleRuler = Q(5)
                                    ReportPrinter.WriteTitleBlock(Heading)
                                    ProgressReporter.DoEvents()
                                    ReportPrinter.ApplyTabStops(Q(1), Heading)
                                    ReportPrinter.ApplyFormatting(Heading, 1, 1)
                                    ReportPrinter.WriteBlankLine(Heading)
                                    If Pw.NumGroups = 1 Then
                                        ReportPrinter.WriteSectionTitle(StringTable.GetString(695985), 0, Heading)
                                    Else
                                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1173063) & Pw.GroupName & StringTable.GetString(567839) & Pw.GroupLabels(G), 0, Heading)
                                    End If
                                    ReportPrinter.WriteBlankLine(Heading)
                                    ReportPrinter.ApplyTabStops(Q(4), Heading)
                                    ReDim D(8)
                                    ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, _
                                                  StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, Heading)
                                    ReportPrinter.WriteRow(StringTable.GetString(799398), 0, StringTable.GetString(220365), 0, _
                                                  StringTable.GetString(340974), 0, Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                                  Pw.CLAlphaStr & StringTable.GetString(912713), 0, StringTable.GetString(1173104), 0, "", 0, Heading)
                                    ReportPrinter.WriteRow(StringTable.GetString(1173113), 0, StringTable.GetString(1173120), 0, _
                                                  StringTable.GetString(1173129), 0, StringTable.GetString(1173144), 0, _
                                                  StringTable.GetString(1173144), 0, StringTable.GetString(623777), 0, _
                                                  StringTable.GetString(623777), 0, Heading)
                                    ReportPrinter.ApplyFormatting(Heading, 0, 0)
                                    Row = ReportSettings.PageLayout.CurrentPage
                                End If
                                Row = Row + 1
                                ReDim D(8)
                                ' Time is shown on the original scale. A censored row gets a
                                ' marker prefix and leaves the survival columns blank. A failure
                                ' row prints survival, SE and bounds with FmtPct and adds its
                                ' frequency to the running total.
                                D(1) = Format(Pw.FlipCons - .Time, Pw.FmtTime)
                                If .Censor = 0 Then
                                    D(1) = StringTable.GetString(233989) & D(1)
                                Else
                                    D(2) = ValueFormatter.FormatValue(.ST.Value, Pw.FmtPct)
                                    D(3) = ValueFormatter.FormatValue(.ST.SE, Pw.FmtPct)
                                    D(4) = ValueFormatter.FormatValue(.ST.Lower, Pw.FmtPct)
                                    D(5) = ValueFormatter.FormatValue(.ST.Upper, Pw.FmtPct)
                                    CountSum = CountSum + .Count
                                End If
                                ' Risk and Count print for every row of the group, censored or
                                ' not.
                                D(6) = .Risk
                                D(7) = .Count
                                D(8) = CountSum
                                ReportPrinter.WriteRow(D(1), 0, D(2), Pw.Dbl, D(3), Pw.Dbl, D(4), Pw.Dbl, D(5), Pw.Dbl, D(6), Pw.Dbl, _
                                              D(7), Pw.Dbl, Heading)
                                ' When the page limit is reached, Row returns to 0 so the next row
                                ' starts with fresh headings.
                                If Row >= ReportSettings.PageLayout.PageLimit Then
                                    Row = 0
                                End If
                            End If
                        End With
                    Next K
                    ReportPrinter.WriteBlankLine(Heading)

                Case 2 'differences in HazRat

                    ' Group tests need at least two groups; with one group the section is empty.
                    ReDim D(6)
                    If Pw.NumGroups = 1 Then Exit Sub
                    ReportSettings.PageLayout.OutputWidth = 15
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(1084610))
                    Heading.TitleRuler = Q(5)
                    ReportPrinter.WriteTitleBlock(Heading)
                    ReportPrinter.ApplyTabStops(Q(1), Heading)
                    ReportPrinter.SetRulerSixTabStops(Q(13), 7, 0.5, 2.5, 2.8, 3.7, 4.8, 5, 6.5, _
                            0, 1, 1, 1, 1, 0, 1)
                    ReportPrinter.ApplyFormatting(Heading, 1, 1)
                    Heading.FirstSectionTitle = 1
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(1084610), 0, Heading)
                    ReportPrinter.WriteCells(StringTable.GetString(800119), 0, Heading)
                    ReportPrinter.ApplyFormatting(Heading, 0, 0)
                    ReportPrinter.WriteCells(StringTable.GetString(1173161), 0, Heading)
                    D(1) = StringTable.GetString(1173260)
                    ReportPrinter.WriteCells(D(1), 0, Heading)
                    ReportPrinter.WriteBlankLine(Heading)
                    ReportPrinter.ApplyFormatting(Heading, 1, 1)
                    ReportPrinter.ApplyTabStops(Q(13), Heading)
                    ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, Heading)
                    ReportPrinter.WriteRow(StringTable.GetString(892919), 0, StringTable.GetString(362985), 0, _
                                  StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _
                                  StringTable.GetString(1173367) & Pw.CLAlpha & StringTable.GetString(36888), 0, Heading)
                    ReportPrinter.ApplyFormatting(Heading, 0, 0)

                    ' Five tests are reported, and each test's name comes from V(41) to V(45).
                    For TestNum = 1 To 5
                        ReDim D(5)
                        D(1) = V(TestNum + 40)
                        D(2) = ValueFormatter.FormatValue(Pw.Cs(TestNum), Pw.FmtChi2)
                        ' Degrees of freedom are one less than the number of groups. For example,
                        ' 3 groups give 2 DF, and a statistic of 5.99 then gives a p-value of
                        ' about 0.05. The decision text depends on whether the p-value is at or
                        ' below CLAlpha.
                        DF = Pw.NumGroups - 1.0
                        D(3) = DF
                        PValue = 1 - NormalDistribution.ChiSquareCdf(Pw.Cs(TestNum), DF)
                        D(4) = ValueFormatter.FormatValue(PValue, Pw.FmtPct)
                        If PValue <= Pw.CLAlpha Then
                            D(5) = StringTable.GetString(199614)
                        Else
                            D(5) = StringTable.GetString(199621)
                        End If
                        ReportPrinter.WriteRow(D(1), 0, D(2), Pw.Dbl, D(3), Pw.Dbl, D(4), Pw.Dbl, D(5), Pw.Dbl, Heading)
                    Next TestNum
                    ReportPrinter.WriteBlankLine(Heading)

                    ' With exactly two groups, the overall test already compares the only pair, so
                    ' only notes follow; the pairwise block runs for three or more groups.
                    If Pw.NumGroups = 2.0 Then
                        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, Heading)
                        ReportPrinter.WriteCells(StringTable.GetString(1173386), 0, Heading)
                    End If
                    ReportPrinter.WriteBlankLine(Heading)

                    If Pw.NumGroups > 2 Then
                        ReportPrinter.ApplyFormatting(Heading, 1, 1)
                        Heading.FirstSectionTitle = 1
                        ReportPrinter.WriteSectionTitle(StringTable.GetString(1173483), 0, Heading)
                        ReportPrinter.WriteCells(StringTable.GetString(800119), 0, Heading)
                        ReportPrinter.ApplyFormatting(Heading, 0, 0)
                        ReportPrinter.WriteCells(StringTable.GetString(1173546), 0, Heading)
                        D(1) = StringTable.GetString(1173619)
                        ReportPrinter.WriteCells(D(1), 0, Heading)
                        ReportPrinter.WriteBlankLine(Heading)

                        ' NumPairs is k(k-1)/2, so 4 groups give 6 pairs. It is the multiplier for
                        ' the Bonferroni-adjusted p-values below.
                        NumPairs = Pw.NumGroups * (Pw.NumGroups - 1) / 2

                        For J1 = 1 To Pw.NumGroups - 1.0
                            For J2 = J1 + 1 To Pw.NumGroups
                                ' Each pair gets a fresh row array and a clone of Pw set to two
                                ' groups, and the pair's results are read from c instead of Pw.
                                ReDim R1(Pw.N)
                                c = Pw.Clone()
                                c.NumGroups = 2
                                I = 1
                                ' The two groups are renumbered 1 and 2, with the lower original
                                ' group number becoming 1. For example, GOrder values 5 and 2 map
                                ' 5 to 2 and 2 to 1.
                                If Pw.GOrder(J1) > Pw.GOrder(J2) Then
                                    G1 = 2
                                    G2 = 1
                                Else
                                    G1 = 1
                                    G2 = 2
                                End If
                                ' Only rows of the two groups are copied into R1, in their R order
                                ' and starting at index 1. Entries past the copied count keep
                                ' default values.
                                For N = 1 To Pw.N
                                    If R(N).GroupNum = Pw.GOrder(J1) Or R(N).GroupNum = Pw.GOrder(J2) Then
                                        R1(I) = R(N).Clone()
                                        If R1(I).GroupNum = Pw.GOrder(J1) Then
                                            R1(I).GroupNum = G1
                                        ElseIf R1(I).GroupNum = Pw.GOrder(J2) Then
                                            R1(I).GroupNum = G2
                                        End If
                                        I = I + 1
                                    End If
                                Next N
                                ' Statistics are recomputed on the two-group subset, and the test
                                ' statistics below come from c.Cs after this call.
                                ReportWriter3.ComputeGroupStats(c, R1, F)

                                ReportPrinter.ApplyFormatting(Heading, 1, 1)
                                ReportPrinter.ApplyTabStops(Q(13), Heading)
                                ReportPrinter.WriteRow(StringTable.GetString(1173686) & Pw.GroupLabels(Pw.GOrder(J1)) & StringTable.GetString(567973) & Pw.GroupLabels(Pw.GOrder(J2)), 0, _
                                              "", 0, "", 0, "", 0, "", 0, StringTable.GetString(1075490), 0, "", 0, Heading)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(810189), 0, "", 0, Heading)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, _
                                              StringTable.GetString(799954), 0, StringTable.GetString(796544), 0, Heading)
                                ReportPrinter.WriteRow(StringTable.GetString(892919), 0, StringTable.GetString(362985), 0, _
                                              StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, _
                                              StringTable.GetString(1173725) & Pw.CLAlpha & StringTable.GetString(36888), 0, _
                                              StringTable.GetString(799963), 0, _
                                              StringTable.GetString(1173725) & Pw.CLAlpha & StringTable.GetString(36888), 0, Heading)
                                ReportPrinter.ApplyFormatting(Heading, 0, 0)

                                For TestNum = 1 To 5
                                    ReDim D(7)
                                    D(1) = V(TestNum + 40)
                                    D(2) = ValueFormatter.FormatValue(c.Cs(TestNum), c.FmtChi2)
                                    DF = c.NumGroups - 1.0
                                    D(3) = DF
                                    PValue = 1 - NormalDistribution.ChiSquareCdf(c.Cs(TestNum), DF)
                                    D(4) = ValueFormatter.FormatValue(PValue, c.FmtPct)
                                    If PValue <= c.CLAlpha Then
                                        D(5) = StringTable.GetString(199614)
                                    Else
                                        D(5) = StringTable.GetString(199621)
                                    End If
                                    ' Bonferroni adjustment: the raw p-value times the number of
                                    ' pairs, capped at 1. For example, with 6 pairs, 0.02 becomes
                                    ' 0.12 and 0.3 becomes 1.
                                    AdjP = NumPairs * PValue
                                    If AdjP > 1 Then AdjP = 1
                                    D(6) = ValueFormatter.FormatValue(AdjP, c.FmtPct)
                                    If AdjP <= c.CLAlpha Then
                                        D(7) = StringTable.GetString(199614)
                                    Else
                                        D(7) = StringTable.GetString(199621)
                                    End If
                                    ReportPrinter.WriteRow(D(1), 0, D(2), c.Dbl, D(3), c.Dbl, D(4), c.Dbl, D(5), c.Dbl, D(6), c.Dbl, _
                                                  D(7), c.Dbl, Heading)
                                Next TestNum
                                ReportPrinter.WriteBlankLine(Heading)
                            Next J2
                        Next J1

                        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, Heading)
                        ReportPrinter.WriteCells(StringTable.GetString(1173386), 0, Heading)
                    End If

                Case 3

                    ' Per-group scores need at least two groups.
                    If Pw.NumGroups = 1 Then Exit Sub
                    ReportSettings.PageLayout.OutputWidth = 15
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(1085319))
                    Heading.TitleRuler = Q(5)

                    ReportPrinter.SetRulerSixTabStops(Q(14), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, _
                            0, 1, 1, 1, 1, 1, 1)

                    ' One block per test: each group's summed score Z, its standard deviation from
                    ' the diagonal of ZS, and their ratio.
                    For TestNum = 1 To 5
                        ReDim D(6)
                        ReportPrinter.WriteTitleBlock(Heading)
                        ReportPrinter.ApplyTabStops(Q(14), Heading)
                        ReportPrinter.ApplyFormatting(Heading, 1, 1)
                        Heading.FirstSectionTitle = 1
                        ReportPrinter.WriteSectionTitle(V(TestNum + 40) & StringTable.GetString(1085376), 0, Heading)
                        ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(128886), 0, StringTable.GetString(827985), 0, Heading)
                        ReportPrinter.WriteCells(StringTable.GetString(111410), 0, StringTable.GetString(797137), 0, _
                                      StringTable.GetString(340974), 0, StringTable.GetString(797137), 0, Heading)
                        ReportPrinter.ApplyFormatting(Heading, 0, 0)

                        For J = 1 To Pw.NumGroups
                            G = Pw.GOrder(J)
                            D(1) = Pw.GroupLabels(G)
                            D(2) = ValueFormatter.FormatValue(Pw.Z(TestNum, G), Pw.FmtChi2)
                            ' Abs keeps the square root defined if the variance comes out slightly
                            ' negative. The ratio prints only for a positive variance and is left
                            ' blank otherwise.
                            D(3) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(Pw.ZS(TestNum, G, G))), Pw.FmtChi2)
                            If Pw.ZS(TestNum, G, G) > 0.0 Then
                                D(4) = ValueFormatter.FormatValue(Pw.Z(TestNum, G) / Math.Sqrt(Math.Abs(Pw.ZS(TestNum, G, G))), Pw.FmtChi2)
                            Else
                                D(4) = ""
                            End If
                            ReportPrinter.WriteCells(D(1), 0, D(2), Pw.Dbl, D(3), Pw.Dbl, D(4), Pw.Dbl, Heading)
                        Next J

                        ' The block ends with the overall p-value of the same test, on NumGroups -
                        ' 1 degrees of freedom.
                        DF = Pw.NumGroups - 1.0
                        PValue = 1 - NormalDistribution.ChiSquareCdf(Pw.Cs(TestNum), DF)
                        D(1) = ValueFormatter.FormatValue(PValue, Pw.FmtPct)
                        ReportPrinter.WriteCells(StringTable.GetString(1085417) & D(1), 0, Heading)
                        ReportPrinter.WriteBlankLine(Heading)
                    Next TestNum

                Case 4

                    ' Survival at requested times is skipped when no times are requested or when
                    ' times × groups exceeds MaxRows.
                    If Pw.NumRelTimes = 0 Or (Pw.NumRelTimes) * Pw.NumGroups > ReportSettings.MaxRows Then Exit Sub
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(201791))
                    ReportSettings.PageLayout.OutputWidth = 4 + (Pw.NumRelTimes) * Pw.NumGroups

                    'reset the row counter
                    Row = 0

                    If Pw.NumGroups = 1 Then
                        ReportPrinter.SetRulerSevenTabStops(Q(4), 8, 0.5, 2.1, 3, 3.9, 4.8, 5.7, 6.5, 7, _
                                0, 1, 1, 1, 1, 1, 1, 1)
                    Else
                        ReportPrinter.SetRulerSixTabStops(Q(4), 7, 0.5, 2.1, 3, 3.9, 4.8, 5.7, 6.5, _
                                0, 1, 1, 1, 1, 1, 1)
                    End If
                    Heading.FirstSectionTitle = 1

                    For K = 1 To Pw.NumRelTimes

                        If Row = 0 Then
                            Heading.TitleRuler = Q(5)
                            ReportPrinter.WriteTitleBlock(Heading)
                            ProgressReporter.DoEvents()
                            ReportPrinter.ApplyTabStops(Q(1), Heading)
                            ReportPrinter.ApplyFormatting(Heading, 1, 1)
                            ReportPrinter.WriteBlankLine(Heading)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(1173742), 0, Heading)
                            ReportPrinter.WriteBlankLine(Heading)

                            If Pw.NumGroups = 1 Then
                                ReportPrinter.ApplyTabStops(Q(4), Heading)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, _
                                              StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, Heading)
                                ReportPrinter.WriteRow(StringTable.GetString(799398), 0, StringTable.GetString(220365), 0, _
                                              StringTable.GetString(340974), 0, Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, StringTable.GetString(1173104), 0, Heading)
                                ReportPrinter.WriteRow(StringTable.GetString(1173113), 0, StringTable.GetString(1173120), 0, _
                                              StringTable.GetString(1173129), 0, StringTable.GetString(1173144), 0, _
                                              StringTable.GetString(1173144), 0, StringTable.GetString(623777), 0, Heading)
                                ReportPrinter.ApplyFormatting(Heading, 0, 0)
                            Else
                                ReportPrinter.ApplyTabStops(Q(4), Heading)
                                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(802546), 0, StringTable.GetString(128886), 0, _
                                              StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, Heading)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(799398), 0, StringTable.GetString(220365), 0, _
                                              StringTable.GetString(340974), 0, Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, StringTable.GetString(1173104), 0, Heading)
                                ReportPrinter.WriteRow(Pw.GroupName, 0, StringTable.GetString(1173113), 0, StringTable.GetString(1173120), 0, _
                                              StringTable.GetString(1173129), 0, StringTable.GetString(1173144), 0, _
                                              StringTable.GetString(1173144), 0, StringTable.GetString(623777), 0, Heading)
                                ReportPrinter.ApplyFormatting(Heading, 0, 0)
                            End If

                            Row = ReportSettings.PageLayout.CurrentPage
                        End If

                        For J = 1 To Pw.NumGroups

                            G = Pw.GOrder(J)

                            Pw.G = G

                            ' The requested original time is moved onto the stored scale; for
                            ' example, FlipCons 60 and a requested time of 20 give 40. It is
                            ' printed back as 20.
                            FailTime = Pw.FlipCons - Pw.RelTimes(K)

                            LastTime = 0.0
                            ReDim D(7)
                            If Pw.NumGroups = 1 Then
                                K2 = 0
                            Else
                                K2 = 1
                                D(1) = Pw.GroupLabels(G)
                            End If

                            D(K2 + 1) = ValueFormatter.FormatValue(Pw.FlipCons - FailTime, Pw.FmtTime)
                            ' Risk comes from the first row of the group whose stored time is at
                            ' or above the requested one, within BigLittle. If no such row exists,
                            ' risk stays 0.
                            RiskVal = 0.0
                            For I = 1 To Pw.N
                                If R(I).GroupNum = G Then
                                    If FailTime <= R(I).Time + ReportSettings.BigLittle Then
                                        RiskVal = R(I).Risk
                                        Exit For
                                    End If
                                End If
                            Next I

                            D(K2 + 6) = RiskVal

                            ' Searches the group's failure rows for the one whose survival holds
                            ' at the requested time. Censored is used here as an "applies" flag.
                            ' It is set when the row's time equals the requested time within
                            ' BigLittle, or by looking at the group's next row.
                            For I = 1 To Pw.N - 1
                                If R(I).GroupNum = G And R(I).Censor = 1 Then
                                    Censored = 0

                                    If Math.Abs((R(I).Time - FailTime)) < ReportSettings.BigLittle Then
                                        Censored = 1
                                    Else
                                        ' The group's next failure row decides. If its stored time
                                        ' is beyond the requested time, the current row applies.
                                        ' If it is the group's last observation and at or beyond
                                        ' the requested time, the search moves on to it. Otherwise
                                        ' the current row does not apply.
                                        For N2 = I + 1 To Pw.N
                                            If R(N2).GroupNum = G And R(N2).Censor = 1 Then
                                                Done = 1
                                                If FailTime < R(N2).Time Then
                                                    Censored = 1
                                                    Exit For
                                                ElseIf FailTime <= R(N2).Time And N2 = Pw.GroupLastObs(G) Then
                                                    I = N2
                                                    Censored = 1
                                                    Exit For
                                                Else
                                                    Exit For
                                                End If
                                            ElseIf R(N2).GroupNum = G And N2 = Pw.GroupLastObs(G) Then
                                                Done = 1
                                                If FailTime > R(N2).Time Then
                                                    Exit For
                                                Else
                                                    Censored = 1
                                                    Exit For
                                                End If
                                            End If
                                        Next N2
                                    End If

                                    ' And binds tighter than Or. A row is used when it applies and
                                    ' lies at or before the requested stored time. It is also used
                                    ' when the requested stored time is below this row's and no
                                    ' row has been used yet (LastTime still 0).
                                    If R(I).Time <= FailTime And Censored = 1 Or FailTime < R(I).Time And LastTime = 0 Then
                                        If R(I).Time <= FailTime Then
                                            D(K2 + 2) = ValueFormatter.FormatValue(R(I).ST.Value, Pw.FmtPct)
                                            D(K2 + 3) = ValueFormatter.FormatValue(R(I).ST.SE, Pw.FmtPct)
                                            D(K2 + 4) = ValueFormatter.FormatValue(R(I).ST.Lower, Pw.FmtPct)
                                            D(K2 + 5) = ValueFormatter.FormatValue(R(I).ST.Upper, Pw.FmtPct)
                                        Else
                                            ' Before any failure, survival is reported as 1 with
                                            ' SE 0 and bounds of 1 to 1.
                                            D(K2 + 2) = ValueFormatter.FormatValue(1.0, Pw.FmtPct)
                                            D(K2 + 3) = ValueFormatter.FormatValue(0.0, Pw.FmtPct)
                                            D(K2 + 4) = ValueFormatter.FormatValue(1.0, Pw.FmtPct)
                                            D(K2 + 5) = ValueFormatter.FormatValue(1.0, Pw.FmtPct)
                                        End If
                                        LastTime = R(I).Time
                                        I = Pw.N + 1
                                    End If
                                End If

                            Next I

                            ' Single group: time, four survival columns, risk, then an empty cell.
                            ' Several groups: label, time, survival columns, then risk.
                            ReportPrinter.WriteRow(D(1), 0, D(2), Pw.Dbl, D(3), Pw.Dbl, D(4), Pw.Dbl, D(5), Pw.Dbl, D(6), Pw.Dbl, _
                                          D(7), Pw.Dbl, Heading)

                            Row = Row + 1
                        Next J

                        If Pw.NumGroups > 1 Then
                            ReportPrinter.WriteBlankLine(Heading)
                            Row = Row + 1
                        End If

                        If Row + Pw.NumGroups >= ReportSettings.PageLayout.PageLimit Then
                            Row = 0
                        End If

                    Next K

                    ReportPrinter.WriteBlankLine(Heading)

                Case 5

                    ' Requested percentiles are skipped when none are set or when percentiles ×
                    ' groups exceeds MaxRows.
                    If (Pw.NumPercentiles) = 0 Or (Pw.NumPercentiles) * Pw.NumGroups > ReportSettings.MaxRows Then Exit Sub
                    NoteWriter.AppendText(F.RichTextBox_Notes, StringTable.GetString(201791))
                    ReportSettings.PageLayout.OutputWidth = 4 + (Pw.NumPercentiles) * Pw.NumGroups

                    'reset the row counter
                    Row = 0

                    ReportPrinter.SetRulerSixTabStops(Q(2), 7, 0.5, 2.25, 3.25, 4.25, 5.25, 6.25, 7, _
                            0, 1, 1, 1, 1, 1, 1)
                    Heading.FirstSectionTitle = 1

                    For P = 1 To Pw.NumPercentiles
                        ' Same search as the descriptive percentiles, run over the user's
                        ' NumPercentiles values, with one line per group for each percentile.
                        PctLen = 1 - Pw.Percentiles(P)

                        If Row = 0 Then
                            Heading.TitleRuler = Q(5)
                            ReportPrinter.WriteTitleBlock(Heading)
                            ProgressReporter.DoEvents()
                            ReportPrinter.ApplyTabStops(Q(1), Heading)
                            ReportPrinter.ApplyFormatting(Heading, 1, 1)
                            ReportPrinter.WriteBlankLine(Heading)
                            ReportPrinter.WriteSectionTitle(StringTable.GetString(695886), 0, Heading)
                            ReportPrinter.WriteBlankLine(Heading)

                            If Pw.NumGroups = 1 Then
                                ReportPrinter.ApplyTabStops(Q(2), Heading)
                                ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Heading)
                                ReportPrinter.WriteCells(StringTable.GetString(220365), 0, StringTable.GetString(844446), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, Heading)
                                ReportPrinter.WriteCells(StringTable.GetString(1173857), 0, StringTable.GetString(816869), 0, _
                                              StringTable.GetString(816869), 0, StringTable.GetString(816869), 0, Heading)
                            Else
                                ReportPrinter.ApplyTabStops(Q(2), Heading)
                                ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Heading)
                                ReportPrinter.WriteRow("", 0, StringTable.GetString(220365), 0, StringTable.GetString(844446), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, _
                                              Pw.CLAlphaStr & StringTable.GetString(912713), 0, Heading)
                                ReportPrinter.WriteRow(Pw.GroupName, 0, StringTable.GetString(1173857), 0, StringTable.GetString(816869), 0, _
                                              StringTable.GetString(816869), 0, StringTable.GetString(816869), 0, Heading)
                            End If
                            ReportPrinter.ApplyFormatting(Heading, 0, 0)

                            Row = ReportSettings.PageLayout.CurrentPage
                        End If

                        For J = 1 To Pw.NumGroups

                            G = Pw.GOrder(J)

                            Pw.G = G

                            ConTimeMin = -1.7E+308
                            ConTimeMax = -1.7E+308
                            FailTime = -1.7E+308
                            LastTime = 0.0
                            For I = 1 To Pw.N
                                With R(I)
                                    If .GroupNum = G And .Censor = 1 Then
                                        If FailTime = -1.7E+308 Then
                                            If .ST.Value <= 1 - PctLen Or Math.Abs(.ST.Value - (1 - PctLen)) < 0.000000000000001 Then
                                                FailTime = .Time
                                            End If
                                        End If

                                        Select Case Pw.CL_Type
                                            Case 1
                                                ZStatistic = ((.ST.Value) - (1 - PctLen)) / .ST.SE
                                            Case 2
                                                GVal = Math.Log(Math.Abs(.ST.Value))
                                                If GVal = 0 Then
                                                    ZStatistic = 100
                                                Else
                                                    ZStatistic = Math.Log(Math.Abs(GVal)) - Math.Log(Math.Abs(Math.Log(1 - PctLen)))
                                                    ZStatistic = ZStatistic * GVal * .ST.Value / .ST.SE
                                                End If
                                            Case Else
                                                ZStatistic = MathHelper.ArcSin(Math.Sqrt(.ST.Value)) - MathHelper.ArcSin(Math.Sqrt(1 - PctLen))
                                                ZStatistic = ZStatistic * Math.Sqrt(Math.Abs(.ST.Value * (1 - .ST.Value)))
                                                ZStatistic = (ZStatistic + ZStatistic) / .ST.SE
                                        End Select

                                        If ConTimeMin = -1.7E+308 Then
                                            If ZStatistic <= Pw.ZAlpha Then ConTimeMin = .Time
                                        End If

                                        If ZStatistic >= -Pw.ZAlpha Then
                                            If I < Pw.N Then
                                                ConTimeMax = R(I + 1).Time
                                            Else
                                                ConTimeMax = .Time
                                            End If
                                        End If

                                        If ZStatistic < -Pw.ZAlpha Then I = Pw.N + 1
                                    End If
                                End With
                            Next I

                            ReDim D(6)
                            If Pw.NumGroups = 1 Then
                                K2 = 0
                            Else
                                K2 = 1
                                D(1) = Pw.GroupLabels(G)
                            End If

                            ' D(K2+1) holds the requested survival level and D(K2+2) its
                            ' complement; each layout prints only the level.
                            D(K2 + 1) = ValueFormatter.FormatValue(1 - PctLen, Pw.FmtPct)
                            D(K2 + 2) = ValueFormatter.FormatValue(PctLen, Pw.FmtPct)

                            If FailTime <> -1.7E+308 Then D(K2 + 3) = ValueFormatter.FormatValue(Pw.FlipCons - FailTime, Pw.FmtTime)
                            If ConTimeMin <> -1.7E+308 Then D(K2 + 4) = ValueFormatter.FormatValue(Pw.FlipCons - ConTimeMin, Pw.FmtTime)
                            If ConTimeMax <> -1.7E+308 Then D(K2 + 5) = ValueFormatter.FormatValue(Pw.FlipCons - ConTimeMax, Pw.FmtTime)
                            If Pw.NumGroups = 1 Then
                                ' Column order matches the descriptive section: estimate, then the
                                ' bound from ConTimeMax, then the bound from ConTimeMin.
                                ReportPrinter.WriteRow(D(1), 0, D(3), Pw.Dbl, D(5), Pw.Dbl, D(4), Pw.Dbl, D(6), Pw.Dbl, Heading)
                            Else
                                ReportPrinter.WriteRow(D(1), 0, D(2), Pw.Dbl, D(4), Pw.Dbl, D(6), Pw.Dbl, D(5), Pw.Dbl, Heading)
                            End If
                            Row = Row + 1
                        Next J

                        If Pw.NumGroups > 1 Then
                            ReportPrinter.WriteBlankLine(Heading)
                            Row = Row + 1
                        End If

                        If Row + Pw.NumGroups >= ReportSettings.PageLayout.PageLimit Then
                            Row = 0
                        End If
                    Next P

                    ReportPrinter.WriteBlankLine(Heading)
            End Select

        End Sub

        ''' <summary>
        ''' For each distinct failure time, builds the per-group observed-minus-expected score and
        ''' its covariance. It then weights and sums these for ten tests and reduces each test to a
        ''' chi-square statistic in Pw.Cs. Along the way it accumulates pairwise observed and
        ''' expected counts in Pw.H and turns them into hazard-ratio estimates. With one group or
        ''' fewer it does nothing. Z, ZS and H are reallocated on every call, which clears earlier
        ''' results.
        ''' </summary>
        Public Sub ComputeLogRankTests(ByRef Pw As ChartTypes.KMType, ByRef R() As ChartTypes.KMRowType)
            Dim GH As Double
            Dim Found As Integer
            Dim L As Double
            Dim Sa() As Double
            Dim E1, E1B, VarTerm, B, K, S2 As Double
            Dim X5, X6, TestNum As Integer
            Dim NN() As Integer
            Dim XSa, XSc As Integer
            Dim N1 As Double
            ' JJ is the row count. Times and SumN need at most one slot per row, since each row
            ' adds at most one distinct time.
            Dim JJ As Integer = Pw.N
            Dim N2 As Double
            Dim Ng As Integer = Pw.NumGroups
            Dim NgM1 As Integer = Ng - 1
            If Ng <= 1 Then Exit Sub

            Pw.NumTests = 10
            ReDim Pw.Z(Pw.NumTests, Pw.NumGroups)
            ReDim Pw.ZS(Pw.NumTests, Pw.NumGroups, Pw.NumGroups)
            ReDim Pw.H(Pw.NumGroups, Pw.NumGroups)

            Dim NumTimes As Integer
            Dim T As Double
            Dim Ra() As Double
            Dim CumSum As Double
            Dim M, CurTime, ZTotal As Double
            Dim Temp(Pw.NumTests) As Double
            Dim Times(JJ) As Double
            Dim SumN(JJ) As Integer

            NumTimes = 0
            ' Each failure row whose Time has not been seen yet defines a new distinct time. Ties
            ' are matched by exact equality, and only the first row at a given time carries that
            ' time's data.
            For XSa = 1 To JJ

                If R(XSa).Censor = 1 Then

                    CurTime = R(XSa).Time
                    Found = 0
                    For XSc = 1 To NumTimes
                        If CurTime = Times(XSc) Then
                            Found = 1
                            Exit For
                        End If
                    Next XSc

                    If Found = 0 Then

                        NumTimes = NumTimes + 1
                        Times(NumTimes) = CurTime
                        ' SumN records which row holds the data for this time, so the weighting
                        ' pass can find it.
                        SumN(NumTimes) = XSa

                        ' Sa and Ra are re-created empty for each time, and index 0 later holds
                        ' the totals.
                        ReDim Sa(Ng)
                        ReDim Ra(Ng)

                        For XSc = 1 To JJ
                            ' A row is at risk when CurTime lies in (Time0, Time]. Its frequency
                            ' adds to its group's risk count, and it adds to the failures only
                            ' when it fails at exactly CurTime.
                            If CurTime <= R(XSc).Time AndAlso CurTime > R(XSc).Time0 Then
                                X5 = R(XSc).GroupNum

                                Ra(X5) = Ra(X5) + R(XSc).Count
                                If R(XSc).Censor = 1 And CurTime = R(XSc).Time Then
                                    Sa(X5) = Sa(X5) + R(XSc).Count
                                End If
                            End If
                        Next XSc

                        For X5 = 1 To Ng
                            Ra(0) = Ra(0) + Ra(X5)
                            Sa(0) = Sa(0) + Sa(X5)
                        Next X5

                        ' Total risk and failures at this time are stored on the row for the
                        ' weighting pass.
                        R(XSa).Ri = Ra(0)
                        R(XSa).Di = Sa(0)

                        If Ra(0) > 0 Then

                            ' VarTerm is D(R-D)/(R-1), the hypergeometric variance factor; a
                            ' single subject at risk uses D instead. For example, R = 10 and D = 2
                            ' give 8/9 × 2 ≈ 1.78.
                            If Ra(0) > 1 Then
                                VarTerm = (Ra(0) - Sa(0)) / (Ra(0) - 1) * Sa(0)
                            Else
                                VarTerm = Sa(0)
                            End If

                            ' Score and covariance arrays are attached to the row that carries
                            ' this time.
                            ReDim R(XSa).Z(Ng)
                            ReDim R(XSa).ZS(Ng, Ng)

                            For X5 = 1 To Ng

                                For X6 = 1 To Ng

                                    If X5 <> X6 Then

                                        ' For each ordered pair, the pair's own failures T,
                                        ' survivors S2 and total M = N1 + N2 give expected
                                        ' failures of T·N1/M and T·N2/M. For example, 5 and 5 at
                                        ' risk with 2 failures give E1 = E1B = 1.
                                        T = Sa(X5) + Sa(X6)
                                        S2 = Ra(X5) - Sa(X5) + Ra(X6) - Sa(X6)
                                        N1 = Ra(X5)
                                        N2 = Ra(X6)

                                        M = T + S2

                                        If M > 0 Then

                                            E1 = T * N1 / M
                                            E1B = T * N2 / M
                                            With Pw.H(X5, X6)
                                                .Oa = .Oa + Sa(X5)
                                                .Ob = .Ob + Sa(X6)
                                                .Ea = .Ea + E1
                                                .EB = .EB + E1B

                                                'for calculating mantel-haensel chi. 
                                                If M > 1 Then
                                                    ' Hypergeometric variance N1·N2·T·S2 / (M²(M-1)); in
                                                    ' the example above, 25·2·8/(100·9) ≈ 0.444. The M >
                                                    ' 1 check avoids dividing by zero.
                                                    ZTotal = N1 * N2 / M / M * T * S2 / (M - 1)
                                                    .V = .V + ZTotal
                                                End If
                                            End With
                                        End If
                                    End If

                                Next X6

                            Next X5

                            For X5 = 1 To Ng

                                If Ra(X5) > 0 Then
                                    ' The score is observed minus expected failures, Sa(g) -
                                    ' Ra(g)·Sa(0)/Ra(0). For example, risk counts 4 and 6 with
                                    ' both failures in group 1 give 2 - 0.8 = 1.2 and 0 - 1.2 =
                                    ' -1.2. A group with nobody at risk keeps 0.
                                    B = Ra(X5) * (Sa(X5) / Ra(X5) - Sa(0) / Ra(0))
                                    R(XSa).Z(X5) = B

                                    B = Ra(X5) / Ra(0)
                                    For X6 = 1 To Ng

                                        If X5 = X6 Then L = 1 Else L = 0
                                        If Ra(X6) > 0 Then
                                            ' Covariance is VarTerm·(Ra(g)/Ra(0))·(δ -
                                            ' Ra(h)/Ra(0)); in that example ZS(1,1) = 1.78·0.4·0.6
                                            ' ≈ 0.427. Each covariance row sums to zero, and so do
                                            ' the scores.
                                            K = L - Ra(X6) / Ra(0)
                                            S2 = VarTerm * B * K
                                            R(XSa).ZS(X5, X6) = S2
                                        End If
                                    Next X6

                                End If

                            Next X5

                        End If

                    End If

                End If

            Next XSa

            ' Pairwise summaries and weighting run only when at least one failure time exists.
            If NumTimes > 0 Then

                For X5 = 1 To Ng

                    For X6 = 1 To Ng

                        If X5 <> X6 Then

                            With Pw.H(X5, X6)

                                ' Pairwise summaries need both expected counts to be positive.
                                If .Ea > 0 And .EB > 0 Then

                                    ' LRatioCM.SE first holds the variance 1/Ea + 1/Eb. Since Oa +
                                    ' Ob = Ea + Eb, (Oa-Ea)²(1/Ea + 1/Eb) equals the sum of
                                    ' (O-E)²/E over both groups, a one-DF chi-square. SE is
                                    ' square-rooted only afterwards, so this order must stay.
                                    .LRatioCM.SE = 1 / .Ea + 1 / .EB

                                    .CS_CM.Ts = .LRatioCM.SE * (.Oa - .Ea) ^ 2
                                    .CS_CM.Prob = 1 - NormalDistribution.ChiSquareCdf(.CS_CM.Ts, 1)

                                    If .V > 0 Then
                                        .CS_MH.Ts = ((.Oa - .Ea) ^ 2) / .V
                                        .CS_MH.Prob = 1 - NormalDistribution.ChiSquareCdf(.CS_MH.Ts, 1)
                                    End If

                                    .LRatioCM.SE = Math.Sqrt(Math.Abs(.LRatioCM.SE))

                                    ' Hra and Hrb are observed over expected for each group. Their
                                    ' ratio is the hazard ratio, and its interval is ±ZAlpha
                                    ' standard errors on the log scale, exponentiated back.
                                    .Hra = .Oa / .Ea
                                    .Hrb = .Ob / .EB

                                    If .Hrb > 0 Then

                                        .RatioCM.Value = .Hra / .Hrb
                                        If .RatioCM.Value > 0 Then

                                            .LRatioCM.Value = Math.Log(.RatioCM.Value)
                                            .LRatioCM.Lower = .LRatioCM.Value - Pw.ZAlpha * .LRatioCM.SE
                                            .LRatioCM.Upper = .LRatioCM.Value + Pw.ZAlpha * .LRatioCM.SE

                                            .RatioCM.Lower = Math.Exp(.LRatioCM.Lower)
                                            .RatioCM.Upper = Math.Exp(.LRatioCM.Upper)

                                        End If

                                    End If

                                    If .V > 0 Then

                                        ' With positive variance, the log hazard ratio is
                                        ' estimated as (O-E)/V with SE 1/sqrt(V), then
                                        ' exponentiated along with its bounds.
                                        .LRatioMH.SE = 1 / Math.Sqrt(.V)
                                        .LRatioMH.Value = (.Oa - .Ea) / .V
                                        .LRatioMH.Lower = .LRatioMH.Value - Pw.ZAlpha * .LRatioMH.SE
                                        .LRatioMH.Upper = .LRatioMH.Value + Pw.ZAlpha * .LRatioMH.SE

                                        .RatioMH.Value = Math.Exp(.LRatioMH.Value)
                                        .RatioMH.Lower = Math.Exp(.LRatioMH.Lower)
                                        .RatioMH.Upper = Math.Exp(.LRatioMH.Upper)

                                    End If

                                End If

                            End With

                        End If

                    Next X6

                Next X5

                ' RankIndices yields NN, an ordering of the distinct times. The weights below
                ' depend on the walk order, because CumSum and GH are running products.
                ArraySorter.RankIndices(NumTimes, Times, NN)

                CumSum = 1
                GH = 1
                For XSa = 1 To NumTimes

                    XSc = SumN(NN(XSa))

                    With R(XSc)

                        ' CumSum multiplies (1 - D/(R+1)) up to and including this time, giving
                        ' the Peto-Peto survival. GH multiplies (1 - D/R) but is updated only
                        ' after use, so each time sees the value from just before it.
                        CumSum = CumSum * (1 - (.Di / (.Ri + 1)))

                        ' Ten weights: 1 for log-rank, R for Gehan-Breslow, sqrt(R) for
                        ' Tarone-Ware, the Peto-Peto survival, its modified form ·R/(R+1), and
                        ' five Fleming-Harrington forms S^p(1-S)^q built from GH with (p,q) =
                        ' (1,0), (½,½), (1,1), (0,1) and (½,2).
                        Temp(1) = 1
                        Temp(2) = .Ri
                        Temp(3) = Math.Sqrt(Math.Abs(.Ri))
                        Temp(4) = CumSum
                        Temp(5) = CumSum * .Ri / (.Ri + 1)

                        Temp(9) = 1 - GH
                        Temp(6) = GH
                        Temp(8) = GH * (1 - GH)
                        Temp(7) = Math.Sqrt(GH) * Math.Sqrt(1 - GH)

                        Temp(10) = Math.Sqrt(GH) * (1 - GH) * (1 - GH)

                        ' GH is left unchanged when nobody is at risk.
                        If .Ri > 0 Then GH = GH * (1 - (.Di / .Ri))

                        For X5 = 1 To Ng

                            For TestNum = 1 To Pw.NumTests

                                ' Scores are added with the weight and covariances with its
                                ' square, giving Z and ZS for each test.
                                Pw.Z(TestNum, X5) = Pw.Z(TestNum, X5) + .Z(X5) * Temp(TestNum)

                            Next TestNum

                            For X6 = 1 To Ng

                                For TestNum = 1 To Pw.NumTests

                                    Pw.ZS(TestNum, X5, X6) = Pw.ZS(TestNum, X5, X6) + .ZS(X5, X6) * Temp(TestNum) * Temp(TestNum)
                                Next TestNum

                            Next X6

                        Next X5

                    End With

                Next XSa

            End If

            ReDim Pw.Cs(Pw.NumTests)

            For TestNum = 1 To Pw.NumTests
                ' Passing Ng - 1 means only the first Ng - 1 groups' scores and covariances enter
                ' each test's quadratic form. The left-out group is fixed by the others, because
                ' scores and covariance rows sum to zero.
                MatrixInversion.QuadraticFormSlice(NgM1, TestNum, Pw.Z, Pw.ZS, Pw.Cs(TestNum))
            Next TestNum

        End Sub

        ''' <summary>
        ''' Builds the step-shaped survival line for one group as plot points with bounds and censor
        ''' marks. Points are first collected in R order in Old. They are then copied in reverse
        ''' into PLine, with each X turned back into an original time as FlipCons - X. Nothing is
        ''' built when there are no rows.
        ''' </summary>
        Public Sub BuildGroupPlotData(ByVal Group As Integer, ByRef Pw As ChartTypes.KMType, ByRef R() As ChartTypes.KMRowType, ByRef PLine As ScatterPlots.LinePlotDataType)

            If Pw.N < 1 Then Exit Sub

            PLine.Label = Pw.GroupLabels(Group)
            ' The axis range comes from TMin and TMax as stored in Pw.
            PLine.XMinMax.Min = Pw.TMin
            PLine.XMinMax.Max = Pw.TMax

            Dim Lower, Upper, S1, ST, OldTime, TodayOld As Double
            Dim Old As ScatterPlots.LinePlotDataType
            ' Old starts with only slot 0, and points are added after it.
            ReDim Preserve Old.XYData(0)

            ' The curve starts at survival 1 with bounds of 1. OldTime 0 and TodayOld 1 describe
            ' the state before any failure.
            ST = 1
            Upper = 1
            Lower = 1
            S1 = 0
            OldTime = S1

            TodayOld = ST

            Dim I As Integer
            For I = 1 To Pw.N
                With R(I)
                    If .GroupNum = Group Then
                        ' Each failure row adds two points at its time: the survival before the
                        ' drop, then the new value, which draws the vertical step.
                        If .Censor <> 0 Then
                            ' TodayOld keeps the survival from before the first failure at this
                            ' time, so that tied rows can use the level from before the drop.
                            If OldTime <> .Time Then
                                OldTime = .Time
                                TodayOld = ST
                            End If
                            PlotWriter.AddPoint(.Time, ST, Lower, Upper, 0, Old)
                            ST = .ST.Value
                            Upper = .ST.Upper
                            Lower = .ST.Lower
                            PlotWriter.AddPoint(.Time, ST, Lower, Upper, 0, Old)
                        Else
                            ' A censored row becomes a mark with zero bounds and censor flag 1. At
                            ' the same time as the latest failure it sits at the level from before
                            ' the drop (TodayOld); otherwise it sits at the current level.
                            If .Time = OldTime Then
                                PlotWriter.AddPoint(.Time, TodayOld, 0, 0, 1, Old)
                            Else
                                PlotWriter.AddPoint(.Time, ST, 0, 0, 1, Old)
                            End If
                        End If
                    End If
                End With
            Next I
            ' When the group's latest censoring, as stored in Wg, lies beyond its latest failure,
            ' the line is extended flat to that censoring time, provided more than one point
            ' already exists.
            If Pw.Wg(Group).TMaxFail < Pw.Wg(Group).TMaxCensor Then
                If Old.NumDataPoints > 1 Then
                    PlotWriter.AddPoint(Pw.Wg(Group).TMaxCensor, ST, Lower, Upper, 0, Old)
                End If
            End If

            ' PLine is cut back to slot 0 before it is refilled, which drops any earlier points.
            ReDim Preserve PLine.XYData(0)

            ' Copying backwards reverses the point order, while FlipCons - X restores original
            ' times; for example, FlipCons 60 and stored X 45 plot at 15.
            For I = Old.NumDataPoints To 1 Step -1
                With Old.XYData(I)
                    PlotWriter.AddPoint(Pw.FlipCons - .X, .Y, .Lower, .Upper, .Censor, PLine)
                End With
            Next I
            ' The final ReDim trims XYData to the points actually added.
            ReDim Preserve PLine.XYData(PLine.NumDataPoints)
        End Sub

    End Module
End Namespace
