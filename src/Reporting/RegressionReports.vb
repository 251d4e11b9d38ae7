' Prints the sections of a curve-fitting report, most of them for a single group, and runs a
' permutation test that compares the groups. WriteReport takes a section code and a group index.
' Each code sets the page layout, writes its own headings and rows through ReportPrinter, and uses
' WriteGroupHeading or WriteBootstrapHeading for titles. RunPermutationTest pools the group data,
' reshuffles it and refits it through GroupUpdater. It calls ComputePairwiseDistances once for the
' observed groups and again for each shuffled set where every group could be fitted. The
' proportions, count and X grid it leaves in gf are what sections 12 and 14 print, so it must run
' before those sections are requested, while page state in ReportSettings.PageLayout, the heading
' record Ht and the rulers R are shared by all sections.
Namespace Reporting
Module RegressionReports
    'This module contains the procedures used to print the results of
    '  the curve fitting (general regression) models.

    '********************************************************************
    Public Sub WriteGroupHeading(ByRef Title As String, ByRef gf As FitModels.CFitType, _
                                 ByRef gp As FitModels.CFGroupType, ByRef Ht As ReportTypes.HeType)
        ' Writes a section title. With more than one group, the grouping variable name and this
        ' group's label are appended, joined by fixed table strings. Title is ByRef and is set to
        ' an empty string after it is written, so the caller's variable is cleared.
        If gf.NGrps <= 1 Then
            ReportPrinter.WriteSectionTitle(Title, 0, Ht)
        Else
            ReportPrinter.WriteSectionTitle(Title & StringTable.GetString(920663) & gf.GVarName & StringTable.GetString(567839) & gp.GroupLabel, 0, Ht)
        End If
        Title = ""
    End Sub



    '*******************************************************************
    Public Sub ComputePairwiseDistances(ByRef gf As FitModels.CFitType, ByRef gp() As FitModels.CFGroupType)
        ' Fills gf.MCBB with the absolute difference in each parameter estimate between every pair
        ' of groups i<j. Fills gf.MCXX with the absolute differences in predicted Y, summed over
        ' the MCXVals grid. Slot (0,0) of each array accumulates the total over all pairs, and
        ' only the upper triangle is filled. Example: three groups with Beta(1) of 1.0, 1.5 and
        ' 3.0 give MCBB(1,2,1)=0.5, MCBB(1,3,1)=2.0, MCBB(2,3,1)=1.5 and MCBB(0,0,1)=4.0.
        Dim i, j As Integer
        Dim k As Object
        Dim temp As Double

        ' ReDim without Preserve zeroes the array, so the sums below start fresh on every call.
        ' This matters because the same routine runs once on the observed groups and again on each
        ' completed shuffled set. The parameter count of group 1 sizes the third dimension for all
        ' groups.
        ReDim gf.MCBB(gf.NGrps, gf.NGrps, gp(1).NumParms)

        For i = 1 To (gf.NGrps - 1)
            For j = (i + 1) To gf.NGrps
                For k = 1 To gp(1).NumParms
                    temp = Math.Abs(gp(i).Beta(k) - gp(j).Beta(k))
                    gf.MCBB(i, j, k) = gf.MCBB(i, j, k) + temp
                    gf.MCBB(0, 0, k) = gf.MCBB(0, 0, k) + temp
                Next k
            Next j
        Next i

        ' With no X grid the predicted-value distances are skipped, and MCXX is neither resized
        ' nor changed by this call.
        If (gf.MCNXVals <= 0) Then Exit Sub

        ReDim gf.MCXX(gf.NGrps, gf.NGrps)
        ' Row 0 of PVT is never filled; rows 1 to NGrps hold each group's prediction at each grid
        ' point.
        Dim PVT(gf.NGrps, gf.MCNXVals) As FitModels.PredValueType
        'Get the PredVals from each group at each X value.
        For i = 1 To gf.NGrps
            For k = 1 To gf.MCNXVals
                ' Mode 0 is passed to PredictAtX here, while section 10 of WriteReport passes 1
                ' for its own prediction table.
                Call GroupUpdater.PredictAtX(0, gf.MCXVals(k), gf, gp(i), PVT(i, k))
            Next k
        Next i
        For i = 1 To (gf.NGrps - 1)
            For j = (i + 1) To gf.NGrps
                For k = 1 To gf.MCNXVals
                    ' A grid point is left out of a pair's sum when either group's Yhat equals
                    ' -1.7E+308. Different pairs can therefore be summed over different numbers of
                    ' X values.
                    If Not (PVT(i, k).Yhat = -1.7E+308) And Not (PVT(j, k).Yhat = -1.7E+308) Then
                        temp = Math.Abs(PVT(i, k).Yhat - PVT(j, k).Yhat)
                        gf.MCXX(i, j) = gf.MCXX(i, j) + temp
                        gf.MCXX(0, 0) = gf.MCXX(0, 0) + temp
                    End If
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Runs a permutation test of group differences. All usable observations are pooled and dealt
    ''' back into groups of the original sizes MCIters times, and each shuffled set is refitted. The
    ''' share of completed fits whose distances equal or exceed the observed ones is stored in
    ''' gf.MCBBC and gf.MCXXC, and the number of completed fits in gf.MCCount. gf.MCXVals is also
    ''' rewritten here.
    ''' </summary>
    Public Sub RunPermutationTest(ByRef gf As FitModels.CFitType, ByRef GP() As FitModels.CFGroupType, ByRef Frm As FENBEFEN.PanelFrm)
        Dim tgf As FitModels.CFitType
        Dim i, j, k As Integer

        'Initialize the plot parameters of tgf.
        PlotRoutines.InitPlotParams(tgf.FPT)

        ' A single group has nothing to compare with, so the test ends before any MC field of gf
        ' is touched.
        If gf.NGrps <= 1 Then Exit Sub

        ' Shuffled data are written into the copies in G, not into GP; GP supplies the observed
        ' fits that the shuffled results are measured against.
        Dim G(gf.NGrps) As FitModels.CFGroupType
        For i = 1 To gf.NGrps
            G(i) = CType(GP(i).Clone, FitModels.CFGroupType)
        Next i

        Dim nobs As Integer = 0
        ' This first total rounds each SumCnt with CInt. It is used only to size comD and to check
        ' the count against the number of groups.
        For i = 1 To gf.NGrps
            nobs = CInt(nobs + GP(i).SumCnt)
        Next i

        ' The test needs more observations than groups; otherwise it ends here.
        If nobs <= gf.NGrps Then Exit Sub

        Dim comD(nobs) As FitModels.CFDataType
        Dim NObsGrp(gf.NGrps) As Integer
        Dim ncomd As Integer = 0
        ' ltemp starts at +1.7E+308 and utemp at -1.7E+308, so the first accepted raw X replaces
        ' both. They end as the smallest and largest raw X among the rows pooled below.
        Dim ltemp As Double = Math.Abs(-1.7E+308)
        Dim utemp As Double = -1.7E+308
        For i = 1 To gf.NGrps
            For k = 1 To GP(i).NumObs
                ' A row is pooled only if its Cnt is positive and neither XTran nor YTran equals
                ' -1.7E+308.
                If GP(i).D(k).Cnt > 0 Then
                    If GP(i).D(k).XTran <> -1.7E+308 Then
                        If GP(i).D(k).YTran <> -1.7E+308 Then
                            If GP(i).D(k).xraw < ltemp Then
                                ltemp = GP(i).D(k).xraw
                            End If
                            If GP(i).D(k).xraw > utemp Then
                                utemp = GP(i).D(k).xraw
                            End If
                            ' A row with Cnt above one is expanded into that many copies, each
                            ' with Cnt 1, so duplicates can be shuffled into different groups.
                            ' NObsGrp(i) counts the expanded rows per group. Example: a row with
                            ' Cnt 3 adds three entries to comD and 3 to its group's count.
                            For ndups = 1 To GP(i).D(k).Cnt
                                NObsGrp(i) += 1
                                ncomd += 1
                                comD(ncomd) = CType(GP(i).D(k).Clone, FitModels.CFDataType)
                                comD(ncomd).Cnt = 1
                            Next ndups
                        End If
                    End If
                End If
            Next k
        Next i

        ' GId gives the owning group of each pooled slot. The first NObsGrp(1) slots belong to
        ' group 1, the next NObsGrp(2) to group 2, and so on, so shuffled groups keep their
        ' original expanded sizes. The data arrays of G are resized to those counts, and their
        ' SumCnt is set to match.
        Dim GId(ncomd) As Integer
        nobs = 0
        For i = 1 To gf.NGrps
            With G(i)
                ReDim .D(NObsGrp(i))
                .NumObs = NObsGrp(i)
                .SumCnt = .NumObs
                For k = 1 To .NumObs
                    nobs = nobs + 1
                    GId(nobs) = i
                Next k
            End With
        Next i

        ' Builds the X grid for the predicted-value comparison from the pooled raw X range. One
        ' value gives the midpoint, more give evenly spaced points including both ends, and 0
        ' leaves MCXVals as it was. Example: range 2 to 10 with MCNXVals 5 gives a step of 2 and
        ' the points 2, 4, 6, 8 and 10.
        Select Case gf.MCNXVals
            Case 0
            Case 1
                ReDim gf.MCXVals(1)
                gf.MCXVals(1) = (ltemp + utemp) / 2
            Case Else
                ReDim gf.MCXVals(gf.MCNXVals)
                Dim temp1 As Double = (utemp - ltemp) / (gf.MCNXVals - 1)
                For i = 1 To gf.MCNXVals
                    gf.MCXVals(i) = ltemp + (i - 1) * temp1
                Next i
        End Select

        ' tgf is cloned after the grid is set, so shuffled fits are compared over the same
        ' MCXVals. It serves as the settings passed to FitGroup and receives the shuffled
        ' distances, while gf keeps the observed distances computed next.
        tgf = CType(gf.Clone, FitModels.CFitType)
        ComputePairwiseDistances(gf, GP)


        ' The exceedance counters and MCCount are zeroed here; ReDim also clears any results left
        ' from an earlier run.
        gf.MCCount = 0.0
        ReDim gf.MCXXC(gf.NGrps, gf.NGrps)
        ReDim gf.MCBBC(gf.NGrps, gf.NGrps, GP(1).NumParms)

        Dim RandX() As Double
        Dim pmNV() As Integer = Nothing
        'Loop on number of simulations.
        For ln = 1 To gf.MCIters
            ' A progress note is appended to the form's notes box every fifth iteration.
            If (ln Mod 5) = 0 Then
                Call NoteWriter.AppendText(Frm.RichTextBox_Notes, StringTable.GetString(927754) & ln)
            End If
            ' NObsGrp is reset so it serves as the next fill position within each group while rows
            ' are dealt out.
            ReDim NObsGrp(gf.NGrps)
            ReDim RandX(ncomd)
            'Assign random numbers.
            For i = 1 To ncomd
                RandX(i) = RandomSource.NextRandom()
            Next i
            ' pmNV is filled from the ranked random numbers and is used only as an index into GId.
            ' Pooled row i therefore goes to the group that owns slot pmNV(i).
            Call ArraySorter.RankIndices(ncomd, RandX, pmNV)

            'Reassign data to other groups at random.
            For i = 1 To ncomd
                k = GId(pmNV(i))
                NObsGrp(k) += 1
                ' Each pooled row is cloned into the next free position of its assigned group.
                G(k).D(NObsGrp(k)) = CType(comD(i).Clone, FitModels.CFDataType)
            Next i

            'Estimate parameters of this new shuffled data.
            j = 0
            For i = 1 To gf.NGrps
                ' Groups are fitted in order, and the first group that sets CantCompute stops the
                ' loop. That leaves j below NGrps, so the whole iteration is discarded and does
                ' not count toward MCCount.
                Call GroupUpdater.FitGroup(tgf, G(i), Frm)
                If G(i).CantCompute <> 0 Then Exit For
                j += 1
            Next i

            'If all groups were fit then compute mc test for them all.
            If j = gf.NGrps Then
                ' MCCount counts only iterations where every group was fitted, so it never exceeds
                ' MCIters. It is the divisor for the proportions computed after the loop.
                gf.MCCount = gf.MCCount + 1.0
                ComputePairwiseDistances(tgf, G)
                'Store number that equal or exceed those from original data.
                If gf.MCNXVals > 0 Then
                ' Ties count as exceedances because the comparison is >=. Index (0,0) compares the
                ' all-pairs totals.
                If tgf.MCXX(0, 0) >= gf.MCXX(0, 0) Then
                    gf.MCXXC(0, 0) += 1.0
                End If
                For i = 1 To gf.NGrps - 1
                    For j = i + 1 To gf.NGrps
                        If tgf.MCXX(i, j) >= gf.MCXX(i, j) Then
                            gf.MCXXC(i, j) += 1.0
                        End If
                    Next j
                Next i
                End If
                ' Parameter comparisons are counted in every completed iteration, whether or not
                ' an X grid exists.
                For k = 1 To GP(1).NumParms
                    If tgf.MCBB(0, 0, k) >= gf.MCBB(0, 0, k) Then
                        gf.MCBBC(0, 0, k) += 1.0
                    End If
                    For i = 1 To gf.NGrps - 1
                        For j = i + 1 To gf.NGrps
                            If tgf.MCBB(i, j, k) >= gf.MCBB(i, j, k) Then
                                gf.MCBBC(i, j, k) += 1.0
                            End If
                        Next j
                    Next i
                Next k
            End If   'if model computed.
        Next ln

        ' Counts become proportions of completed fits. Example: 95 completed fits, 19 of which had
        ' a total parameter distance at least as large as observed, give MCBBC(0,0,k) = 0.2. When
        ' no iteration completed, the counts stay at zero.
        If gf.MCCount > 0.0 Then
            'Compute probabilities.
            For k = 1 To GP(1).NumParms
                gf.MCBBC(0, 0, k) = gf.MCBBC(0, 0, k) / gf.MCCount
                For i = 1 To gf.NGrps - 1
                    For j = i + 1 To gf.NGrps
                        gf.MCBBC(i, j, k) = gf.MCBBC(i, j, k) / gf.MCCount
                    Next j
                Next i
            Next k
            ' MCXXC is divided even when MCNXVals is 0; its counts are then all zero.
            gf.MCXXC(0, 0) = gf.MCXXC(0, 0) / gf.MCCount
            For i = 1 To gf.NGrps - 1
                For j = i + 1 To gf.NGrps
                    gf.MCXXC(i, j) = gf.MCXXC(i, j) / gf.MCCount
                Next j
            Next i
        End If
    End Sub





    '*******************************************************************
    Public Sub WriteReport(ByRef GP_Prt As Integer, ByRef e As Integer, ByRef gf As FitModels.CFitType, _
                           ByRef GP() As FitModels.CFGroupType, ByRef Ht As ReportTypes.HeType, ByRef R() As ReportTypes.RulerType)
        'Deals with a single group. gp is the general regression
        '    results structure. gf is the fitting type (the control structure).
        '    e is the group pointer.
        '    Ht is the heading type.
        '    R is printing ruler.
        Dim k, n, r1, spaces, f As Integer
        ' Writes one report section, chosen by GP_Prt, for group e. Each case sets OutputWidth,
        ' writes its own headings and rows through ReportPrinter, and where it does so registers a
        ' section with AddSectionEntry. Values are staged in the Object array bh so numbers and
        ' formatted strings can share one row call. Sections 9 and 11 reassign e while looping
        ' over groups, and since e is ByRef the caller sees the last index used.
        Dim j, u, v, je, grp1 As Integer
        Dim grp2 As Object
        Dim temp, temp2 As Double
        Dim s, s2, s3 As String
        Dim bh() As Object
        Dim PVT As FitModels.PredValueType

        Select Case (GP_Prt)
            ' Iteration history. GP_Prt 1 sets ReportType 0 and GP_Prt 7 sets 1. ReportType picks
            ' the section entry (53 or 54) and the heading, and decides whether rows are thinned.
            Case 1, 7
                If GP_Prt = 1 Then
                    gf.ReportType = 0
                Else
                    gf.ReportType = 1
                End If
                ReportSettings.PageLayout.OutputWidth = 20
                Ht.TitleRuler = R(1)
                Call ReportPrinter.WriteTitleBlock(Ht)
                Call ReportPrinter.ApplyTabStops(R(1), Ht)
                ' f is the heading flag. Whenever it is 0 at the top of a pass, the heading block
                ' is written and f is set to 1. After each row, f is handed to
                ' ResetIfLimitReached.
                f = 0 'noblnkline
                Call ReportPrinter.AddSectionEntry(53 + gf.ReportType, 53 + gf.ReportType, gf.SectionCount, gf.SectionList)
                Ht.FirstSectionTitle = 1
                For k = 1 To GP(e).iter
                    If (f = 0) Then
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        If (gf.ReportType = 0) Then
                            Call WriteGroupHeading(StringTable.GetString(810107), gf, GP(e), Ht)
                        Else
                            Call WriteGroupHeading(StringTable.GetString(810058), gf, GP(e), Ht)
                        End If
                        Call ReportPrinter.WriteBlankLine(Ht)
                        ' Only the first four parameters fit this column layout, so later names
                        ' and estimates do not appear in the history table.
                        ReDim bh(4)
                        For j = 1 To GP(e).NumParms
                            If (j <= 4) Then bh(j) = GP(e).BName(j)
                        Next j
                        Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.0, 3.25, 4.5, 5.75, 7.0, 7.25, 0, 1, 1, 1, 1, 1, 1)
                        Call ReportPrinter.ApplyTabStops(R(2), Ht)
                        Call ReportPrinter.WriteCells(StringTable.GetString(908445), 0, StringTable.GetString(57007), 0, Ht)
                        Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(647295), 0, bh(1), 0, bh(2), 0, bh(3), 0, bh(4), 0, Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                        f = 1
                    End If
                    ReDim bh(4)
                    For j = 1 To GP(e).NumParms
                        If (j <= 4) Then bh(j) = ValueFormatter.FormatValue(GP(e).CI(k).Beta(j), gf.FmtB)
                    Next j
                    If gf.ReportType = 0 Then
                        spaces = 0
                        ' Under ReportType 0 a row is printed for the first five and the last five
                        ' iterations. The cases below only add rows and never remove any. Example:
                        ' with 37 iterations, rows 1 to 5, 10, 20, 30 and 33 to 37 are printed;
                        ' with 10 or fewer, every row is printed.
                        If (k <= 5) Or (Math.Abs(k - GP(e).iter) <= 4) Then spaces = 1
                        Select Case (GP(e).iter)
                            Case 1 To 10
                                spaces = 1
                            Case 11 To 50
                                If k Mod 10 = 0 Then spaces = 1
                            Case 51 To 100
                                If k Mod 20 = 0 Then spaces = 1
                            Case Else
                                If k Mod 100 = 0 Then spaces = 1
                        End Select
                    Else
                        spaces = 1
                    End If
                    If (spaces = 1) Then
                        ' Each printed row shows the iteration number, that iteration's SSError
                        ' and up to four of its estimates from CI(k).
                        Call ReportPrinter.WriteRow(k, gf.Dbl, ValueFormatter.FormatValue(GP(e).CI(k).SSError, gf.FmtSS), gf.Dbl, bh(1), gf.Dbl, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    End If
                    Call ReportPrinter.ResetIfLimitReached(f)
                Next k
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 3
                ' Parameter estimates with standard errors and confidence limits for group e.
                ReportSettings.PageLayout.OutputWidth = 12 + GP(e).NumParms
                Ht.TitleRuler = R(1)
                Call ReportPrinter.WriteTitleBlock(Ht)
                Call ReportPrinter.ApplyTabStops(R(1), Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                Ht.FirstSectionTitle = 1
                Call WriteGroupHeading(StringTable.GetString(811815), gf, GP(e), Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                Call ReportPrinter.AddSectionEntry(4, 4, gf.SectionCount, gf.SectionList)

                ' Slot 0 of BName receives the trimmed name of the Y column; the table below lists
                ' slots 1 to NumParms.
                GP(e).BName(0) = ReportSettings.Columns(gf.YVar) : GP(e).BName(0) = Trim(GP(e).BName(0))
                Call ReportPrinter.SetRulerSixTabStops(R(2), 5, 0.5, 2.25, 3.75, 5.0, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(R(2), Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(811881), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Ht)
                ' The limit headings show 100*(1-Alpha); with Alpha 0.05 that is 95.
                Call ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(412105), 0, _
                              Format(100.0 * (1.0 - GP(e).Alpha), "") & StringTable.GetString(912713), 0, _
                              Format(100.0 * (1.0 - GP(e).Alpha), "") & StringTable.GetString(912713), 0, Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                ' temp2 is the residual degrees of freedom. When it is positive, temp becomes the
                ' absolute t quantile at Alpha/2, and each limit is Beta plus or minus temp times
                ' StdErr. Example: SumCnt 12 with 2 parameters gives 10 degrees of freedom, and
                ' with Alpha 0.05 the quantile is taken at 0.025. With no residual degrees of
                ' freedom the limit cells stay empty.
                temp2 = GP(e).SumCnt - GP(e).NumParms
                If temp2 > 0.0 Then
                    temp = GP(e).Alpha / 2.0
                    temp = NormalDistribution.TQuantile(temp, temp2)
                    temp = Math.Abs(temp)
                Else
                    temp = 0.0
                End If
                For j = 1 To GP(e).NumParms
                    ReDim bh(5)
                    bh(1) = ValueFormatter.FormatValue(GP(e).Beta(j), gf.FmtB)
                    bh(2) = ValueFormatter.FormatValue(GP(e).StdErr(j), gf.FmtB)
                    If temp2 > 0 Then
                        bh(3) = ValueFormatter.FormatValue(GP(e).Beta(j) - temp * GP(e).StdErr(j), gf.FmtB)
                        bh(4) = ValueFormatter.FormatValue(GP(e).Beta(j) + temp * GP(e).StdErr(j), gf.FmtB)
                    End If
                    Call ReportPrinter.WriteRow(GP(e).BName(j), 0, bh(1), gf.Dbl, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                Next j
                Call ReportPrinter.WriteBlankLine(Ht)

                Call ReportPrinter.WriteCells(StringTable.GetString(809744), 0, GP(e).iter, 0, StringTable.GetString(927803), 0, GP(e).NumObs, 0, Ht)
                s = ValueFormatter.FormatValue(GP(e).R2, StringTable.GetString(892374))
                Call ReportPrinter.WriteCells(StringTable.GetString(647241), 0, s, 0, StringTable.GetString(867857), 0, GP(e).NumNmObs, 0, Ht)
                ' The seed is printed as its absolute value, beside SumCnt.
                Call ReportPrinter.WriteCells(StringTable.GetString(927822), 0, Math.Abs(gf.Seed), 0, StringTable.GetString(927845), 0, GP(e).SumCnt, 0, Ht)
                ' The model text block is written only when Mdl is not empty.
                If (GP(e).Mdl <> "") Then
                    Call ReportPrinter.WriteBlankLine(Ht)
                    Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                    Call ReportPrinter.WriteCells(StringTable.GetString(924942), 0, Ht)
                    Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                    Call ReportPrinter.WriteCells(GP(e).Mdl, 0, Ht)
                End If
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 4
                ' The sums-of-squares table is written only when SumCnt exceeds NumParms.
                ' Otherwise the whole section, including its section entry, is skipped.
                If GP(e).SumCnt - GP(e).NumParms > 0.0 Then
                    ReportSettings.PageLayout.OutputWidth = 15
                    Ht.TitleRuler = R(1)
                    Call ReportPrinter.WriteTitleBlock(Ht)
                    Call ReportPrinter.AddSectionEntry(55, 55, gf.SectionCount, gf.SectionList)
                    Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                    Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.25, 3.5, 4.75, 5.25, 6.0, 7.0, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(R(2), Ht)
                    Ht.FirstSectionTitle = 1
                    Call WriteGroupHeading(StringTable.GetString(718396), gf, GP(e), Ht)
                    Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, Ht)
                    Call ReportPrinter.WriteCells(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, Ht)
                    Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                    ' Each row puts degrees of freedom in bh(2), a sum of squares in bh(3), and
                    ' that sum divided by its degrees of freedom in bh(4). The first row uses
                    ' SSMean with 1 degree of freedom, so its two values match.
                    ReDim bh(7)
                    bh(1) = StringTable.GetString(204463)
                    bh(2) = 1.0
                    bh(3) = ValueFormatter.FormatValue(GP(e).SSMean, gf.FmtSS)
                    bh(4) = ValueFormatter.FormatValue(GP(e).SSMean, gf.FmtSS)
                    Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    ReDim bh(7)
                    bh(1) = StringTable.GetString(584088)
                    bh(2) = GP(e).NumParms
                    ' This row uses SSTotal minus SSError, spread over NumParms degrees of
                    ' freedom.
                    bh(3) = ValueFormatter.FormatValue(GP(e).SSTotal - GP(e).SSError, gf.FmtSS)
                    bh(4) = ValueFormatter.FormatValue((GP(e).SSTotal - GP(e).SSError) / GP(e).NumParms, gf.FmtSS)
                    Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    ' The SSModel row needs at least two parameters, because its divisor is
                    ' NumParms - 1.
                    If (GP(e).NumParms - 1 > 0) Then
                        ReDim bh(7)
                        bh(1) = StringTable.GetString(812448)
                        bh(2) = GP(e).NumParms - 1
                        bh(3) = ValueFormatter.FormatValue(GP(e).SSModel, gf.FmtSS)
                        bh(4) = ValueFormatter.FormatValue(GP(e).SSModel / (GP(e).NumParms - 1), gf.FmtSS)
                        Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    End If
                    If (GP(e).SumCnt - GP(e).NumParms > 0.0) Then
                        ReDim bh(7)
                        bh(1) = StringTable.GetString(340974)
                        ' Example: SumCnt 20, NumParms 3 and SSError 34 give 17 degrees of freedom
                        ' and a mean square of 2.
                        bh(2) = GP(e).SumCnt - GP(e).NumParms
                        bh(3) = ValueFormatter.FormatValue(GP(e).SSError, gf.FmtSS)
                        bh(4) = ValueFormatter.FormatValue(GP(e).SSError / (GP(e).SumCnt - GP(e).NumParms), gf.FmtSS)
                        Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    End If
                    ' The last two rows list SSCTotal with SumCnt - 1 and SSTotal with SumCnt
                    ' degrees of freedom. bh is cleared before each of them, so their fourth cell
                    ' is empty.
                    ReDim bh(7)
                    bh(1) = StringTable.GetString(799498)
                    bh(2) = GP(e).SumCnt - 1.0
                    bh(3) = ValueFormatter.FormatValue(GP(e).SSCTotal, gf.FmtSS)
                    Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    ReDim bh(7)
                    bh(1) = StringTable.GetString(553682)
                    bh(2) = GP(e).SumCnt
                    bh(3) = ValueFormatter.FormatValue(GP(e).SSTotal, gf.FmtSS)
                    Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    Call ReportPrinter.WriteBlankLine(Ht)
                End If
            Case 5
                Call ReportPrinter.AddSectionEntry(14, 14, gf.SectionCount, gf.SectionList)
                ReportSettings.PageLayout.OutputWidth = 4 + GP(e).NumParms
                ' Prints the GP(e).Corr matrix through MatrixPrinter. The print settings in gf.Mt
                ' are reset, then set for a square NumParms matrix with at most six columns per
                ' block and PageLimit rows, using the BName list for row and column labels.
                Call MatrixPrinter.ResetPrintType(gf.Mt)
                gf.Mt.Page = Ht.Ptt
                gf.Mt.SectionTitle = StringTable.GetString(811955)
                If gf.NGrps > 1 Then gf.Mt.SectionTitle &= StringTable.GetString(920663) & gf.GVarName & StringTable.GetString(567839) & GP(e).GroupLabel
                gf.Mt.Dbl = gf.Dbl
                For k = 1 To 6
                    gf.Mt.ColFormat(k) = StringTable.GetString(892355)
                Next k
                gf.Mt.NumHeaders = 1
                ReportSettings.PageLayout.PageBreakFlag = 0
                gf.Mt.BoldHeaders = True
                gf.Mt.UnderlineHeaders = True
                gf.Mt.MatFormat = 1
                gf.Mt.NumRows = GP(e).NumParms
                gf.Mt.NumColumns = GP(e).NumParms
                gf.Mt.MaxRows = ReportSettings.PageLayout.PageLimit
                gf.Mt.MaxColumns = 6
                Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
                ' Labels use ruler R(2) with alignment code 0 and data use R(3) with code 3, both
                ' on the same tab stops.
                Call ReportPrinter.SetRulerSixTabStops(R(3), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 3, 3, 3, 3, 3, 3)
                gf.Mt.LabelRuler = R(2)
                gf.Mt.DataRuler = R(3)
                Call MatrixPrinter.PrintMatrix(0, gf.Mt, GP(e).Corr, GP(e).BName, GP(e).BName, GP(e).BName, Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 6
                Call ReportPrinter.AddSectionEntry(15, 15, gf.SectionCount, gf.SectionList)
                f = 0
                Ht.FirstSectionTitle = 1
                ' Observation table. For each data row, PredictAtRow fills PVT with Yhat, lower
                ' and upper limits and the residual, which are printed beside the row number and
                ' the raw X and Y.
                For u = 1 To GP(e).NumObs
                    If (f = 0) Then
                        f = 1
                        ReportSettings.PageLayout.OutputWidth = 12 + GP(e).NumObs
                        Call ReportPrinter.WriteBlankLine(Ht)
                        Ht.TitleRuler = R(1)
                        Call ReportPrinter.WriteTitleBlock(Ht)
                        Call ReportPrinter.ApplyTabStops(R(1), Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        Call WriteGroupHeading(StringTable.GetString(812042), gf, GP(e), Ht)
                        Call ReportPrinter.WriteBlankLine(Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                        Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                        Call ReportPrinter.ApplyTabStops(R(2), Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(416322) & gf.CLAlpha, 0, StringTable.GetString(416393) & gf.CLAlpha, 0, Ht)
                        Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(927868), 0, StringTable.GetString(927868), 0, Ht)
                        Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, ReportSettings.Columns(gf.XVar), 0, ReportSettings.Columns(gf.YVar), 0, StringTable.GetString(340963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(57007), 0, Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                    End If
                    Call GroupUpdater.PredictAtRow(u, gf, GP(e), PVT)
                    ReDim bh(7)
                    bh(1) = GP(e).D(u).Row
                    bh(2) = ValueFormatter.FormatValue(GP(e).D(u).xraw, gf.FmtX)
                    bh(3) = ValueFormatter.FormatValue(GP(e).D(u).yraw, gf.FmtY)
                    bh(4) = ValueFormatter.FormatValue(PVT.Yhat, gf.FmtY)
                    bh(5) = ValueFormatter.FormatValue(PVT.LCL, gf.FmtY)
                    bh(6) = ValueFormatter.FormatValue(PVT.UCL, gf.FmtY)
                    bh(7) = ValueFormatter.FormatValue(PVT.Resid, gf.FmtY)
                    Call ReportPrinter.WriteRow(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                    ' The heading is rewritten only when CurrentPage equals PageLimit exactly
                    ' after a row.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then f = 0
                Next u
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 8
                Dim trouble As Integer = 0
                ' Stores per-row predictions back into the worksheet. Each Store field above zero
                ' names a target column, and CellWriter writes the value at the observation's row
                ' number. Nothing is written when all four Store fields are zero or below.
                If gf.StoreResid > 0 Or gf.StoreYhat > 0 Or gf.StoreUCL > 0 Or gf.StoreLCL > 0 Then
                    trouble = 1
                    For u = 1 To GP(e).NumObs
                        With GP(e).D(u)
                            Call GroupUpdater.PredictAtRow(u, gf, GP(e), PVT)
                            If (gf.StoreResid > 0) Then Call CellWriter.WriteNumber(PVT.Resid, .Row, gf.StoreResid)
                            If (gf.StoreYhat > 0) Then Call CellWriter.WriteNumber(PVT.Yhat, .Row, gf.StoreYhat)
                            If gf.StoreLCL > 0 Or gf.StoreUCL > 0 Then
                                If gf.StoreLCL > 0 Then Call CellWriter.WriteNumber(PVT.LCL, .Row, gf.StoreLCL)
                                If gf.StoreUCL > 0 Then Call CellWriter.WriteNumber(PVT.UCL, .Row, gf.StoreUCL)
                            End If
                        End With
                    Next u
                    ' ProgressReporter.DoEvents runs once, after all rows have been written.
                    Call ProgressReporter.DoEvents()
                End If
            Case 9
                ReportSettings.PageLayout.OutputWidth = 15
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                ' Coefficient summary across groups, three parameters per block, with block starts
                ' taken from group 1's parameter count. Example: seven parameters give blocks
                ' starting at 1, 4 and 7, and the last block shows only parameter 7 because v must
                ' not exceed NumParms.
                n = 3
                Ht.FirstSectionTitle = 1
                For k = 1 To GP(1).NumParms Step n
                    f = 0
                    'Compute total number of coef. we are to do.
                    If (gf.ShowFTest = 0) Or (gf.NGrps = 1) Then
                        j = gf.NGrps
                    Else
                        j = gf.NGrps + 1
                    End If
                    For je = 1 To j
                        If (je <= gf.NGrps) Then
                            e = je
                        Else
                            e = 0    'Pooled-for-F-test
                        End If
                        ' The column headings are written at the start of each block and again
                        ' after the page limit is reached. The section title appears only with the
                        ' first block.
                        If (f = 0) Then
                            f = 1
                            Ht.TitleRuler = R(1)
                            Call ReportPrinter.WriteTitleBlock(Ht)
                            Call ReportPrinter.ApplyTabStops(R(1), Ht)
                            Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                            If k = 1 Then
                                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(927887), 0, Ht)
                                Call ReportPrinter.WriteBlankLine(Ht)
                            End If
                            Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 1.8, 2.3, 3.0, 4.25, 5.5, 6.75, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(R(2), Ht)
                            ReDim bh(7)
                            If (gf.NGrps = 1) Then
                                bh(1) = StringTable.GetString(26420)
                            Else
                                bh(1) = gf.GVarName
                            End If
                            bh(2) = StringTable.GetString(623777)
                            bh(3) = StringTable.GetString(927956)
                            bh(4) = StringTable.GetString(836215)
                            For u = 1 To n
                                v = k + u - 1
                                If (v <= GP(e).NumParms) Then bh(u + 4) = GP(e).BName(v)
                            Next u
                            Call ReportPrinter.WriteRow(bh(1), 0, bh(2), 0, bh(3), 0, bh(4), 0, bh(5), 0, bh(6), 0, bh(7), 0, Ht)
                            Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                        End If
                        ReDim bh(7)
                        If (gf.NGrps = 1) Then
                            bh(1) = StringTable.GetString(352854)
                        ElseIf (e = 0) Then
                            bh(1) = StringTable.GetString(622460)
                        Else
                            bh(1) = GP(e).GroupLabel
                        End If
                        bh(2) = GP(e).SumCnt
                        bh(3) = GP(e).iter
                        bh(4) = ValueFormatter.FormatValue(GP(e).R2, StringTable.GetString(562018))
                        For u = 1 To n
                            v = k + u - 1
                            If (v <= GP(e).NumParms) Then bh(u + 4) = ValueFormatter.FormatValue(GP(e).Beta(v), gf.FmtB)
                        Next u
                        ' A label longer than SkipLineAfter is written on its own line, and the
                        ' numbers follow on the next row under an empty first cell.
                        If Len(bh(1)) > gf.SkipLineAfter Then
                            Call ReportPrinter.WriteCells(bh(1), 0, Ht)
                            Call ReportPrinter.WriteRow("", 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                        Else
                            Call ReportPrinter.WriteRow(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                        End If
                        ' The heading flag is rearmed once CurrentPage reaches or passes
                        ' PageLimit.
                        If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                            f = 0
                        End If
                    Next je
                    Call ReportPrinter.WriteBlankLine(Ht)
                Next k
            Case 10
                ' Predictions at the user X values in gf.XVals; the section is left out when
                ' NXVals is 0. The column stops of the ruler depend on gf.Dbl.
                If gf.NXVals = 0 Then Exit Sub
                Call ReportPrinter.AddSectionEntry(15, 15, gf.SectionCount, gf.SectionList)
                f = 0
                If gf.Dbl = 0 Then
                    Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 3.2, 4.7, 6.2, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                Else
                    Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.25, 3.5, 4.75, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                End If
                Ht.FirstSectionTitle = 1
                For k = 1 To gf.NXVals
                    If (f = 0) Then
                        f = 1
                        ReportSettings.PageLayout.OutputWidth = 12 + GP(e).NumObs
                        Call ReportPrinter.WriteBlankLine(Ht)
                        Ht.TitleRuler = R(1)
                        Call ReportPrinter.WriteTitleBlock(Ht)
                        Call ReportPrinter.ApplyTabStops(R(1), Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        Call WriteGroupHeading(StringTable.GetString(927969), gf, GP(e), Ht)
                        Call ReportPrinter.WriteBlankLine(Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                        Call ReportPrinter.ApplyTabStops(R(2), Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        Call ReportPrinter.WriteCells("", 0, StringTable.GetString(568862), 0, StringTable.GetString(416322) & gf.CLAlpha, 0, StringTable.GetString(416393) & gf.CLAlpha, 0, Ht)
                        Call ReportPrinter.WriteCells("", 0, StringTable.GetString(928048), 0, StringTable.GetString(642780), 0, StringTable.GetString(642780), 0, Ht)
                        Call ReportPrinter.WriteCells(gf.FPT.LabX, 0, gf.FPT.LabY, 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                    End If
                    'Estimate the S.V.s and compute the prediction.
                    Call GroupUpdater.PredictAtX(1, gf.XVals(k), gf, GP(e), PVT)
                    ReDim bh(7)
                    ' Each row shows the X value, then Yhat and the two limits returned by
                    ' PredictAtX for that X.
                    bh(1) = ValueFormatter.FormatValue(gf.XVals(k), gf.FmtX)
                    bh(2) = ValueFormatter.FormatValue(PVT.Yhat, gf.FmtY)
                    bh(3) = ValueFormatter.FormatValue(PVT.LCL, gf.FmtY)
                    bh(4) = ValueFormatter.FormatValue(PVT.UCL, gf.FmtY)
                    Call ReportPrinter.WriteCells(bh(1), gf.Dbl, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                    Call ReportPrinter.ResetIfLimitReached(f)
                Next k
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 11
                ' Compares the group fits with the pooled fit in GP(0). It prints a row for each
                ' group and then the pooled one, a combined line, and an F test. Only groups with
                ' positive residual degrees of freedom add to SubS1 and SumSSE.
                If gf.NGrps <= 1 Then Exit Sub
                ReportSettings.PageLayout.OutputWidth = 20
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                f = 0
                Dim SubS1 As Double
                k = gf.NGrps + 1
                Dim SumSSE As Double = 0.0
                SubS1 = 0.0
                Ht.FirstSectionTitle = 1
                For j = 1 To k
                    If (j <= gf.NGrps) Then
                        e = j
                    Else
                        e = 0
                    End If
                    If (f = 0) Then
                        f = 1
                        Ht.TitleRuler = R(1)
                        Call ReportPrinter.WriteTitleBlock(Ht)
                        Call ReportPrinter.ApplyTabStops(R(1), Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928065), 0, Ht)
                        Call ReportPrinter.WriteBlankLine(Ht)
                        Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.0, 2.4, 3.0, 3.6, 4.9, 6.2, 0, 1, 1, 1, 1, 1, 1)
                        Call ReportPrinter.ApplyTabStops(R(2), Ht)
                        Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(584088), 0, StringTable.GetString(340974), 0, StringTable.GetString(862512), 0, StringTable.GetString(799415), 0, Ht)
                        Call ReportPrinter.WriteRow(gf.GVarName, 0, StringTable.GetString(623777), 0, StringTable.GetString(927956), 0, StringTable.GetString(836215), 0, StringTable.GetString(797856), 0, StringTable.GetString(340974), 0, StringTable.GetString(340974), 0, Ht)
                        Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                    End If
                    ReDim bh(7)
                    If e = 0 Then
                        bh(1) = StringTable.GetString(622460)
                    Else
                        bh(1) = GP(e).GroupLabel
                        If (GP(e).SumCnt - GP(e).NumParms) > 0.0 Then
                            SubS1 = SubS1 + (GP(e).SumCnt - GP(e).NumParms)
                            SumSSE = SumSSE + GP(e).SSError
                        End If
                    End If
                    bh(2) = GP(e).SumCnt
                    bh(3) = GP(e).iter
                    bh(4) = ValueFormatter.FormatValue(GP(e).R2, StringTable.GetString(562018))
                    bh(5) = GP(e).SumCnt - GP(e).NumParms
                    bh(6) = ValueFormatter.FormatValue(GP(e).SSError, gf.FmtSS)
                    ' The mean square is SSError over residual degrees of freedom. When SSError is
                    ' negative or there are no residual degrees of freedom, -1.7E+308 is passed to
                    ' FormatValue instead.
                    If (GP(e).SSError >= 0.0) Then
                        If (GP(e).SumCnt - GP(e).NumParms > 0.0) Then
                            temp = GP(e).SSError / (GP(e).SumCnt - GP(e).NumParms)
                        Else
                            temp = -1.7E+308
                        End If
                    Else
                        temp = -1.7E+308
                    End If
                    bh(7) = ValueFormatter.FormatValue(temp, gf.FmtSS)
                    If Len(bh(1)) > gf.SkipLineAfter Then
                        Call ReportPrinter.WriteCells(bh(1), 0, Ht)
                        Call ReportPrinter.WriteRow("", 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                    Else
                        Call ReportPrinter.WriteRow(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                    End If
                    Call ReportPrinter.ResetIfLimitReached(f)
                Next j
                ' The F test compares the pooled SSError with the sum of the group SSErrors. SSEm
                ' is their difference, spread over NGrps - 1 times the pooled parameter count,
                ' then divided by SumSSE over SubS1. Example: three groups with two parameters
                ' give NParms 4. Pooled SSError 50, SumSSE 30 and SubS1 24 give SSModel 5, MSE
                ' 1.25 and F 4, with P one minus the F CDF on 4 and 24 degrees of freedom.
                Dim NParms As Double = (gf.NGrps - 1) * GP(0).NumParms
                Dim SSModel As Double = -1.7E+308
                Dim SSEm As Double = -1.7E+308
                Dim Ftest As Double = -1.7E+308
                Dim Pval As Double = -1.7E+308
                Dim MSE As Double = -1.7E+308
                Dim wr As Double = -1.7E+308
                ' Any statistic whose conditions fail keeps -1.7E+308; the conditions are a
                ' positive SSE difference, a positive SSCTotal or NParms, and positive SumSSE and
                ' SubS1.
                If (GP(0).SSError - SumSSE) > 0.0 Then
                    SSEm = GP(0).SSError - SumSSE
                    If (GP(0).SSCTotal > 0.0) Then
                        ' wr is one minus SumSSE over the pooled SSCTotal, clamped to the range 0
                        ' to 1.
                        wr = 1.0 - (SumSSE / GP(0).SSCTotal)
                        If wr > 1.0 Then wr = 1.0
                        If wr < 0.0 Then wr = 0.0
                    End If
                    If NParms > 0.0 Then
                        SSModel = SSEm / NParms
                        If (SumSSE > 0.0) And SubS1 > 0.0 Then
                            MSE = SumSSE / SubS1
                            Ftest = SSModel / MSE
                            Pval = 1.0 - NormalDistribution.FCdf(Ftest, NParms, SubS1)
                        End If
                    End If
                End If
                ReDim bh(7)
                bh(4) = ValueFormatter.FormatValue(wr, StringTable.GetString(562018))
                bh(5) = SubS1
                bh(6) = ValueFormatter.FormatValue(SumSSE, gf.FmtSS)
                bh(7) = ValueFormatter.FormatValue(MSE, gf.FmtSS)
                Call ReportPrinter.WriteRow(StringTable.GetString(800737), 0, "", gf.Dbl, "", gf.Dbl, bh(4), gf.Dbl, bh(5), gf.Dbl, bh(6), gf.Dbl, bh(7), gf.Dbl, Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                Ht.FirstSectionTitle = 1
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928134), 0, Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.0, 3.3, 4.1, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(R(2), Ht)
                Call ReportPrinter.WriteRow(StringTable.GetString(928181), 0, "", 0, "", 0, "", 0, StringTable.GetString(351876), 0, Ht)
                Call ReportPrinter.WriteRow(StringTable.GetString(928194), 0, StringTable.GetString(797856), 0, StringTable.GetString(799415), 0, StringTable.GetString(928207), 0, StringTable.GetString(845474), 0, Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                ReDim bh(7)
                bh(1) = NParms
                bh(2) = ValueFormatter.FormatValue(SSModel, gf.FmtSS)
                bh(3) = ValueFormatter.FormatValue(Ftest, StringTable.GetString(562005))
                bh(4) = ValueFormatter.FormatValue(Pval, gf.FmtPr)
                Call ReportPrinter.WriteRow(StringTable.GetString(352854), 0, bh(1), gf.Dbl, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                ReDim bh(7)
                bh(1) = SubS1
                bh(2) = ValueFormatter.FormatValue(MSE, gf.FmtSS)
                Call ReportPrinter.WriteCells(StringTable.GetString(340974), 0, bh(1), gf.Dbl, bh(2), gf.Dbl, bh(3), gf.Dbl, Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 12
                ' Permutation results for predicted values, read from gf.MCXXC and gf.MCCount, so
                ' RunPermutationTest must have run on this gf. With more than two groups the loop
                ' starts at grp1 = 0 to print an overall row first. With two groups only the
                ' single pair is printed.
                If gf.NGrps <= 1 Then Exit Sub
                ReportSettings.PageLayout.OutputWidth = 20
                f = 0
                If gf.NGrps > 2 Then k = 0 Else k = 1
                Ht.FirstSectionTitle = 1
                For grp1 = k To gf.NGrps - 1
                    For grp2 = (grp1 + 1) To gf.NGrps
                        If (f = 0) Then
                            f = 1
                            Ht.TitleRuler = R(1)
                            Call ReportPrinter.WriteTitleBlock(Ht)
                            Call ReportPrinter.ApplyTabStops(R(1), Ht)
                            Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928222), 0, Ht)
                            Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.3, 3.3, 4.5, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(R(2), Ht)
                            Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(43153), 0, Ht)
                            Call ReportPrinter.WriteCells(StringTable.GetString(928181), 0, StringTable.GetString(928295), 0, StringTable.GetString(928322), 0, StringTable.GetString(928345), 0, Ht)
                            Call ReportPrinter.WriteCells(StringTable.GetString(928194), 0, StringTable.GetString(845474), 0, StringTable.GetString(928362), 0, StringTable.GetString(928377), 0, Ht)
                            Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                        End If
                        ReDim bh(7)
                        If (grp1 = 0) Then
                            ' Setting grp2 to NGrps ends the inner loop after this pass, so grp1 =
                            ' 0 yields exactly one row, taken from slot (0,0).
                            grp2 = gf.NGrps
                            bh(1) = StringTable.GetString(352854)
                            bh(2) = ValueFormatter.FormatValue(gf.MCXXC(0, 0), gf.FmtPr)
                            bh(3) = gf.MCCount
                            bh(4) = gf.MCNXVals
                        Else
                            bh(1) = GP(grp1).GroupLabel & StringTable.GetString(567973) & GP(grp2).GroupLabel
                            bh(2) = ValueFormatter.FormatValue(gf.MCXXC(grp1, grp2), gf.FmtPr)
                            bh(3) = gf.MCCount
                            bh(4) = gf.MCNXVals
                        End If
                        If Len(bh(1)) > gf.SkipLineAfter Then
                            Call ReportPrinter.WriteCells(bh(1), 0, Ht)
                            Call ReportPrinter.WriteCells("", 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                        Else
                            Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                        End If
                        Call ReportPrinter.ResetIfLimitReached(f)
                    Next grp2
                Next grp1
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 13
                ' Bootstrap results for group e. k is the larger of 6 and NAlphas and serves as
                ' the number of lines a block may need. After each block the heading is rewritten
                ' when CurrentPage + k exceeds PageLimit. Example: with 4 alphas and PageLimit 50,
                ' that happens once CurrentPage reaches 45.
                If GP(e).BT.NAlphas < 6 Then
                    k = 6
                Else
                    k = GP(e).BT.NAlphas
                End If
                ReportSettings.PageLayout.OutputWidth = 4 + k * (3 + gf.BT.NXVals)
                Ht.FirstSectionTitle = 1
                Call WriteBootstrapHeading(GP_Prt, e, gf, GP, R, Ht)
                ' When the bootstrap flagged trouble, two message lines follow the heading and the
                ' section ends there.
                If GP(e).BT.Trouble Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(928400), 0, Ht)
                    Call ReportPrinter.WriteCells(StringTable.GetString(928523), 0, Ht)
                    Call ReportPrinter.WriteBlankLine(Ht)
                    Exit Sub
                End If
                ' Blocks follow in this order: one per parameter from MRB.B, then one per
                ' bootstrap X value from MRB.YCL, then one per X value from MRB.YPL. Each block is
                ' labelled and passed the alpha list for WriteDetailRowsCompact.
                For n = 1 To GP(e).NumParms
                    s2 = GP(e).BName(n)
                    Ht.FirstSectionTitle = 0
                    Call RegressionMethods.WriteDetailRowsCompact(s2, gf.FmtB, gf.FmtPr, GP(e).BT.MRB.B(n), GP(e).BT.NAlphas, GP(e).BT.Alpha, r1, Ht)
                    If ReportSettings.PageLayout.CurrentPage + k > ReportSettings.PageLayout.PageLimit Then Call WriteBootstrapHeading(GP_Prt, e, gf, GP, R, Ht)
                Next n
                Call ReportPrinter.WriteBlankLine(Ht)
                For n = 1 To GP(e).BT.NXVals
                    ' The label joins fixed strings with the Y and X column names and the
                    ' formatted X value for this block.
                    s3 = StringTable.GetString(928655) & ReportSettings.Columns(gf.YVar) & StringTable.GetString(928736) & ReportSettings.Columns(gf.XVar) & StringTable.GetString(567839)
                    s3 = s3 & ValueFormatter.FormatValue(GP(e).BT.XVals(n), gf.FmtX)
                    Ht.FirstSectionTitle = 1
                    Call RegressionMethods.WriteDetailRowsCompact(s3, gf.FmtY, gf.FmtPr, GP(e).BT.MRB.YCL(n), GP(e).BT.NAlphas, GP(e).BT.Alpha, r1, Ht)
                    If ReportSettings.PageLayout.CurrentPage + k > ReportSettings.PageLayout.PageLimit Then Call WriteBootstrapHeading(GP_Prt, e, gf, GP, R, Ht)
                Next n
                Call ReportPrinter.WriteBlankLine(Ht)
                For n = 1 To GP(e).BT.NXVals
                    s3 = StringTable.GetString(928749) & ReportSettings.Columns(gf.YVar) & StringTable.GetString(928736) & ReportSettings.Columns(gf.XVar) & StringTable.GetString(567839)
                    s3 = s3 & ValueFormatter.FormatValue(GP(e).BT.XVals(n), gf.FmtX)
                    Ht.FirstSectionTitle = 1
                    Call RegressionMethods.WriteDetailRowsCompact(s3, gf.FmtY, gf.FmtPr, GP(e).BT.MRB.YPL(n), GP(e).BT.NAlphas, GP(e).BT.Alpha, r1, Ht)
                    If ReportSettings.PageLayout.CurrentPage + k > ReportSettings.PageLayout.PageLimit Then Call WriteBootstrapHeading(GP_Prt, e, gf, GP, R, Ht)
                Next n
                Call ReportPrinter.WriteBlankLine(Ht)
                ' The closing line combines texts chosen by BT.Method and BT.CL_Type with the
                ' count Nb; s and s2 are cleared after use.
                If GP(e).BT.Method = 0 Then _
                    s = StringTable.GetString(842862) Else s = StringTable.GetString(57007)
                If GP(e).BT.CL_Type = 0 Then _
                    s2 = StringTable.GetString(147311) Else s2 = StringTable.GetString(928832)
                s3 = StringTable.GetString(928853) & s & StringTable.GetString(928890) & s2 & StringTable.GetString(928943) & GP(e).BT.Nb & StringTable.GetString(198807)
                Call ReportPrinter.WriteCells(s3, 0, Ht)
                s = ""
                s2 = ""
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
            Case 14
                ' Same layout as section 12, but repeated for every parameter n and read from
                ' gf.MCBBC. With more than two groups this gives one overall row per parameter.
                If gf.NGrps <= 1 Then Exit Sub
                f = 0
                ReportSettings.PageLayout.OutputWidth = 20
                If gf.NGrps > 2 Then k = 0 Else k = 1
                Ht.FirstSectionTitle = 1
                For n = 1 To GP(1).NumParms
                    For grp1 = k To gf.NGrps - 1
                        For grp2 = (grp1 + 1) To gf.NGrps
                            If (f = 0) Then
                                f = 1
                                Ht.TitleRuler = R(1)
                                Call ReportPrinter.WriteTitleBlock(Ht)
                                Call ReportPrinter.ApplyTabStops(R(1), Ht)
                                Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928988), 0, Ht)
                                Call ReportPrinter.WriteBlankLine(Ht)
                                Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 2.1, 3.3, 4.4, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                                Call ReportPrinter.ApplyTabStops(R(2), Ht)
                                Call ReportPrinter.WriteCells(StringTable.GetString(928181), 0, StringTable.GetString(796405), 0, StringTable.GetString(928295), 0, StringTable.GetString(928322), 0, Ht)
                                Call ReportPrinter.WriteCells(StringTable.GetString(928345), 0, StringTable.GetString(928194), 0, StringTable.GetString(845474), 0, StringTable.GetString(809744), 0, Ht)
                                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
                            End If
                            ReDim bh(7)
                            If (grp1 = 0) Then
                                ' As in section 12, this assignment ends the inner loop, so grp1 =
                                ' 0 prints one overall row for parameter n from MCBBC(0,0,n).
                                grp2 = gf.NGrps
                                bh(1) = StringTable.GetString(352854)
                                bh(2) = GP(grp1).BName(n)
                                bh(3) = ValueFormatter.FormatValue(gf.MCBBC(0, 0, n), gf.FmtPr)
                                bh(4) = gf.MCCount
                            Else
                                bh(1) = GP(grp1).GroupLabel & StringTable.GetString(567973) & GP(grp2).GroupLabel
                                bh(2) = GP(grp1).BName(n)
                                bh(3) = ValueFormatter.FormatValue(gf.MCBBC(grp1, grp2, n), gf.FmtPr)
                                bh(4) = gf.MCCount
                            End If
                            If Len(bh(1)) > gf.SkipLineAfter Then
                                Call ReportPrinter.WriteCells(bh(1), 0, Ht)
                                Call ReportPrinter.WriteCells("", 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                            Else
                                Call ReportPrinter.WriteCells(bh(1), 0, bh(2), gf.Dbl, bh(3), gf.Dbl, bh(4), gf.Dbl, Ht)
                            End If
                            Call ReportPrinter.ResetIfLimitReached(f)
                        Next grp2
                    Next grp1
                Next n
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
            Case Else
        End Select
    End Sub


    '*******************************************************************
    Private Sub WriteBootstrapHeading(ByVal gp_print As Integer, ByVal e As Integer, ByVal gf As FitModels.CFitType, ByVal GP() As FitModels.CFGroupType, ByVal R() As ReportTypes.RulerType, ByVal Ht As ReportTypes.HeType)
        ' Writes the heading block for the bootstrap section, and only GP_Prt 13 produces output.
        ' The title names the group variable and label when there are several groups, and the two
        ' column-heading rows use ruler R(2). Section 13 calls it once at its start and again
        ' whenever the next block might pass the page limit.
        Dim s As String
        Select Case (gp_print)
            Case 13
                Ht.TitleRuler = R(1)
                Call ReportPrinter.WriteTitleBlock(Ht)
                Call ReportPrinter.ApplyTabStops(R(1), Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 1, 1)
                If (gf.NGrps = 1) Then
                    s = StringTable.GetString(858569)
                Else
                    s = StringTable.GetString(929069) & gf.GVarName & StringTable.GetString(567839) & GP(e).GroupLabel
                End If
                Call ReportPrinter.WriteSectionTitle(s, 0, Ht)
                Call ReportPrinter.WriteBlankLine(Ht)
                Call ReportPrinter.SetRulerSixTabStops(R(2), 7, 0.5, 3.1, 3.2, 5.35, 6.7, 6.75, 7.0, 0, 1, 0, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(R(2), Ht)
                Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, Ht)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, Ht)
                Call ReportPrinter.ApplyFormatting(Ht, 0, 0)
        End Select
    End Sub

End Module
End Namespace
