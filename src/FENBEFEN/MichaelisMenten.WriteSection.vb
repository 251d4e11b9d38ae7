Imports Reporting
Imports Reporting.FitModels
Imports Reporting.ReportTypes

Namespace FENBEFEN
    Partial Public NotInheritable Class MichaelisMenten

        ''' <summary>
        ''' Writes one report section chosen by ReportNumber. Cases 9 and 11 reassign GNum to each
        ''' group index and finally to 0; since GNum is ByRef, the caller sees that last value.
        ''' NView is a local starting at 0, so the first pass of each loop writes its header.
        ''' </summary>
        Friend Sub WriteSection(ByRef ReportNumber As Integer, ByRef GNum As Integer, ByRef ReportType As CFitType, ByRef Gr As CFGroupType(), ByRef H As HeType, ByRef RH As RulerType())
            Dim I, J As Integer
            Dim Alf2, R, YYY, StdErr As Double
            Dim StartNum As Integer
            Dim S As String
            Dim T1 As String
            ' B holds the cells of one output row as Objects, so a slot can hold a formatted
            ' string, a count or Nothing. Each ReDim clears every slot to Nothing, and a slot the
            ' case does not fill is passed to the printer as Nothing.
            Dim B() As Object
            ' Ln is the iteration row number in cases 1 and 7, and in case 13 it is reused as the
            ' estimated row count of one bootstrap block.
            Dim Ln As Integer
            Dim K As Integer
            Dim PT As Integer
            Dim NRows As Integer
            ' One PredValue instance is shared by every prediction call in this method. Its fields
            ' are read straight after each call, so a field the call leaves untouched still holds
            ' the previous observation's value.
            Dim PredValue As New PredValueType

            Dim Pct, Prob As Double
            Dim GN As Integer
            ' NView is the header flag for every paged loop here: 0 means the next row must first
            ' write a header block, and 1 means a header is already in place. Cases that page by
            ' group or by block set it back to 0 themselves before their loops.
            Dim NView As Integer
            Dim JC As Integer
            Dim SS As Double
            Dim StartStep As Integer
            Dim ResidualMS As Double
            ' In case 11 Heading holds each row's residual mean square, or the -1.7E+308 marker
            ' when none can be computed.
            Dim Heading As Double
            Dim SumMS As Double
            Dim Denom As Double
            Dim AdjR2 As Double
            Dim StoreResid As Integer
            'Statistics Variables
            Dim df1 As Double
            ' Fstat, like the other F-test values in case 11, starts at the -1.7E+308 marker and
            ' is replaced only when the comparison can be computed.
            Dim Fstat As Double

            ' ReportNumber values with no matching Case (for example 2, or anything above 14) fall
            ' through the Select and write nothing, because there is no Case Else.
            Select Case ReportNumber

                ' Cases 1 and 7 share one iteration-history table. They differ only in the value
                ' stored in ReportType.ReportType, which later selects the section entry, the
                ' heading text and the row-thinning rule.
                Case 1, 7
                    If ReportNumber = 1 Then
                        ' ReportType.ReportType is 0 for report 1 and 1 for report 7. It selects
                        ' the section entry (53 or 54), the heading text and whether iteration
                        ' rows are thinned.
                        ReportType.ReportType = 0
                    Else
                        ReportType.ReportType = 1
                    End If

                    ReportSettings.PageLayout.OutputWidth = 20
                    H.TitleRuler = RH(1)
                    ' The title block is written with RH(1) as the title ruler before the
                    ' section's own ruler is set up in RH(2).
                    Call ReportPrinter.WriteTitleBlock(H)
                    Call ReportPrinter.ApplyTabStops(RH(1), H)

                    NView = 0

                    ' Report 1 registers section 53 and report 7 section 54.
                    Call ReportPrinter.AddSectionEntry(53 + ReportType.ReportType, 53 + ReportType.ReportType, ReportType.SectionCount, ReportType.SectionList)

                    H.FirstSectionTitle = 1

                    ' The loop reads CI(1) through CI(iter), so the group must hold one CI entry
                    ' for each recorded iteration. With iter 0 the loop does not run and only the
                    ' closing blank line is written.
                    For Ln = 1 To Gr(GNum).iter
                        ' The header block is written whenever NView is 0, so resetting NView
                        ' starts a fresh header.
                        If NView = 0 Then
                            ' ApplyFormatting(H, 1, 1) before header text and ApplyFormatting(H,
                            ' 0, 0) after it bracket every header block in this method, so data
                            ' rows are always written with the second setting.
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)

                            If ReportType.ReportType = 0 Then
                                S = StringTable.GetString(810107)
                                Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)
                            Else
                                S = StringTable.GetString(810058)
                                Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)
                            End If

                            Call ReportPrinter.WriteBlankLine(H)

                            ' Only the first four parameter names fit the header columns; any
                            ' parameters beyond four are not shown.
                            ReDim B(4)

                            ' When NumParms is below four, the unused slots of B stay Nothing, so
                            ' the header row has empty parameter columns on the right.
                            For I = 1 To Gr(GNum).NumParms
                                If I <= 4 Then
                                    B(I) = Gr(GNum).BName0(I)
                                End If
                            Next I
                            ' The ruler is rebuilt inside the header block, so every repeated
                            ' header reapplies the same tab stops to RH(2) even if another section
                            ' changed them.
                            Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.0, 3.25, 4.5, 5.75, 7.0, 7.25, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(RH(2), H)

                            Call ReportPrinter.WriteCells(StringTable.GetString(908445), 0, StringTable.GetString(57007), 0, H)
                            ' The header row has six cells: two fixed captions followed by B(1) to
                            ' B(4), which line up with the four Beta columns of the data rows.
                            Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(647295), 0, B(1), 0, B(2), 0, B(3), 0, B(4), 0, H)

                            Call ReportPrinter.ApplyFormatting(H, 0, 0)
                            NView = 1
                        End If

                        ' The same four-column cap applies to each iteration's Beta values.
                        ReDim B(4)
                        For I = 1 To Gr(GNum).NumParms
                            If I <= 4 Then
                                ' Each Beta comes from the iteration record CI(Ln), not from the
                                ' group's final Beta, so the table shows how the estimates moved
                                ' from one iteration to the next.
                                B(I) = ValueFormatter.FormatValue(Gr(GNum).CI(Ln).Beta(I), ReportType.FmtB)
                            End If
                        Next I

                        If ReportType.ReportType = 0 Then
                            JC = 0
                            ' For report 1 the first five and last five iterations are always
                            ' listed. Otherwise runs of 1–10 list every row, 11–50 every 10th,
                            ' 51–100 every 20th and longer runs every 100th. With iter = 37 the
                            ' rows are 1–5, 10, 20, 30 and 33–37.
                            If Ln <= 5 Or Math.Abs(Ln - Gr(GNum).iter) <= 4 Then JC = 1
                            ' This Select only ever sets JC to 1, so it adds rows to those chosen
                            ' by the first-five and last-five test and never removes them.
                            Select Case Gr(GNum).iter
                                Case 1 To 10
                                    JC = 1
                                Case 11 To 50
                                    ' For iter = 25 this adds rows 10 and 20 to rows 1–5 and
                                    ' 21–25.
                                    If (Ln Mod 10) = 0 Then JC = 1
                                Case 51 To 100
                                    If (Ln Mod 20) = 0 Then JC = 1
                                Case Else
                                    If (Ln Mod 100) = 0 Then JC = 1
                            End Select

                        Else
                            ' Report 7 lists every iteration.
                            JC = 1
                        End If

                        If JC = 1 Then
                            ' The row carries the iteration number, that iteration's SSError in
                            ' the FmtSS format, and the four Beta cells, each written with the Dbl
                            ' setting read from the report options.
                            Call ReportPrinter.WriteRow(Ln, ReportType.Dbl, ValueFormatter.FormatValue(Gr(GNum).CI(Ln).SSError, ReportType.FmtSS), ReportType.Dbl, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)
                        End If
                        ' NView is handed to ResetIfLimitReached for every iteration, even ones
                        ' that were not listed. When it comes back as 0, the next pass writes a
                        ' new header block.
                        Call ReportPrinter.ResetIfLimitReached(NView)
                    Next Ln
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 3 writes the parameter table: each estimate with its standard error and
                ' two-sided limits, then fit counts and the model text.
                Case 3
                    ' The value grows by one for each parameter row.
                    ReportSettings.PageLayout.OutputWidth = 12 + Gr(GNum).NumParms 'Set line counter

                    H.TitleRuler = RH(1)
                    Call ReportPrinter.WriteTitleBlock(H)
                    Call ReportPrinter.ApplyTabStops(RH(1), H)

                    Call ReportPrinter.ApplyFormatting(H, 1, 1)
                    H.FirstSectionTitle = 1

                    ' The heading string goes through WriteGroupHeading, which also receives the
                    ' group so its label can be part of the heading.
                    S = StringTable.GetString(1129566)
                    Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)

                    Call ReportPrinter.WriteCells(StringTable.GetString(1129665), 0, H)
                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    ' Case 3 and case 20 both register section entry 4.
                    Call ReportPrinter.AddSectionEntry(4, 4, ReportType.SectionCount, ReportType.SectionList)

                    ' The trimmed Y column name is stored in the group's BName(0) each time this
                    ' section runs.
                    Gr(GNum).BName(0) = ReportSettings.Columns(ReportType.YVar)
                    Gr(GNum).BName(0) = Trim(Gr(GNum).BName(0))
                    ' The five-column ruler matches the five cells of each parameter row: name,
                    ' estimate, standard error, lower limit and upper limit.
                    Call ReportPrinter.SetRulerSixTabStops(RH(2), 5, 0.5, 2.25, 3.75, 5.0, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(RH(2), H)

                    Call ReportPrinter.ApplyFormatting(H, 1, 1)
                    ' The first header row repeats the same caption over the name and estimate
                    ' columns. The second row ends with the two limit captions.
                    Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(811881), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, H)
                    ' Both limit headings show 100 × (1 − Alpha), so Alpha 0.05 means a 95 percent
                    ' level.
                    Call ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(412105), 0, Format(100.0 * (1 - Gr(GNum).Alpha), "") & StringTable.GetString(912713), 0, Format(100.0 * (1 - Gr(GNum).Alpha), "") & StringTable.GetString(912713), 0, H)

                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    ' R is the residual degrees of freedom. With no residual df the limit columns
                    ' are left unset.
                    R = Gr(GNum).SumCnt - Gr(GNum).NumParms

                    ' When SumCnt equals NumParms, R is 0 and no t value is looked up, so StdErr
                    ' is set to 0 and only estimates and standard errors are written.
                    If R > 0 Then
                        ' The t value is taken at Alpha / 2 for two-sided limits; Alpha 0.05 gives
                        ' 0.025 per tail.
                        Alf2 = Gr(GNum).Alpha / 2.0#
                        ' Despite its name, StdErr here holds the t multiplier. Abs keeps it
                        ' positive whatever sign TCrit returns.
                        StdErr = Math.Abs(NormalDistribution.TCrit(Alf2, R))
                    Else
                        StdErr = 0.0#
                    End If

                    For I = 1 To Gr(GNum).NumParms
                        ' B is cleared for every parameter, so limits computed for one parameter
                        ' cannot reappear on the next row when R is not positive.
                        ReDim B(5)
                        B(1) = ValueFormatter.FormatValue(Gr(GNum).Beta(I), ReportType.FmtB)
                        B(2) = ValueFormatter.FormatValue(Gr(GNum).StdErr(I), ReportType.FmtB)
                        If R > 0 Then
                            ' Limits are Beta ± t × standard error. Beta 10, standard error 2 and
                            ' t 2.0 give 6 to 14.
                            B(3) = ValueFormatter.FormatValue(Gr(GNum).Beta(I) - StdErr * Gr(GNum).StdErr(I), ReportType.FmtB)
                            B(4) = ValueFormatter.FormatValue(Gr(GNum).Beta(I) + StdErr * Gr(GNum).StdErr(I), ReportType.FmtB)
                        End If
                        ' The name column uses BName0(I) and is written with 0 rather than Dbl,
                        ' matching how text cells are written throughout this method.
                        Call ReportPrinter.WriteRow(Gr(GNum).BName0(I), 0, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)
                    Next I

                    Call ReportPrinter.WriteBlankLine(H)

                    ' The first summary line pairs the iteration count with NumObs.
                    Call ReportPrinter.WriteCells(StringTable.GetString(809744), 0, Gr(GNum).iter, 0, StringTable.GetString(927803), 0, Gr(GNum).NumObs, 0, H)
                    ' R2 is formatted with a fixed format string rather than one of the FmtB/FmtSS
                    ' user formats, and it is paired with NumNmObs.
                    Call ReportPrinter.WriteCells(StringTable.GetString(650404), 0, ValueFormatter.FormatValue(Gr(GNum).R2, StringTable.GetString(892374)), 0, StringTable.GetString(867857), 0, Gr(GNum).NumNmObs, 0, H)
                    ' The seed is shown as an absolute value, so a negative stored seed prints as
                    ' positive. It is paired with SumCnt, the count used for the residual degrees
                    ' of freedom above.
                    Call ReportPrinter.WriteCells(StringTable.GetString(927822), 0, Math.Abs(ReportType.Seed), 0, StringTable.GetString(927845), 0, Gr(GNum).SumCnt, 0, H)

                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.ApplyFormatting(H, 1, 1)

                    Call ReportPrinter.WriteCells(StringTable.GetString(1129730), 0, H)
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)
                    ' The model text is taken from the group and passed through ResolveLabel with
                    ' the transformed-X label, the same helper the settings reader uses to build
                    ' transformed axis labels.
                    S = Gr(GNum).Mdl
                    S = ValueFormatter.ResolveLabel(0, S, StringTable.GetString(341294), ReportType.FPT.LabTranX)
                    Call ReportPrinter.WriteCells(S, 0, H)

                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 20 has the same layout as case 3, but its two rows hold the derived Vmax
                ' and Km instead of the fitted Beta values.
                Case 20
                    ReportSettings.PageLayout.OutputWidth = 12 + Gr(GNum).NumParms
                    H.TitleRuler = RH(1)
                    Call ReportPrinter.WriteTitleBlock(H)
                    Call ReportPrinter.ApplyTabStops(RH(1), H)

                    Call ReportPrinter.ApplyFormatting(H, 1, 1)
                    H.FirstSectionTitle = 1

                    S = StringTable.GetString(1129803)
                    Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)

                    Call ReportPrinter.WriteCells(StringTable.GetString(1129898), 0, H)
                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    Call ReportPrinter.AddSectionEntry(4, 4, ReportType.SectionCount, ReportType.SectionList)

                    ' As in case 3, the group's BName(0) is overwritten with the trimmed Y column
                    ' name each time the section runs.
                    Gr(GNum).BName(0) = ReportSettings.Columns(ReportType.YVar)
                    Gr(GNum).BName(0) = Trim(Gr(GNum).BName(0))
                    Call ReportPrinter.SetRulerSixTabStops(RH(2), 5, 0.5, 2.25, 3.75, 5.0, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(RH(2), H)

                    Call ReportPrinter.ApplyFormatting(H, 1, 1)
                    Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(796405), 0, StringTable.GetString(811881), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, H)
                    Call ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(811864), 0, StringTable.GetString(412105), 0, Format(100.0 * (1 - Gr(GNum).Alpha), "") & StringTable.GetString(912713), 0, Format(100.0 * (1 - Gr(GNum).Alpha), "") & StringTable.GetString(912713), 0, H)

                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    ' Vmax and Km use MMCnt, not SumCnt, for their residual degrees of freedom.
                    R = Gr(GNum).MMCnt - Gr(GNum).NumParms

                    If R > 0 Then
                        Alf2 = Gr(GNum).Alpha / 2.0#
                        ' The t multiplier is taken at half of Alpha with MMCnt − NumParms degrees
                        ' of freedom. With MMCnt 8 and two parameters it uses 6 df.
                        StdErr = System.Math.Abs(NormalDistribution.TCrit(Alf2, R))
                    Else
                        StdErr = 0.0#
                    End If

                    ' B is cleared before the Vmax row and again before the Km row, so an unset
                    ' standard error or limit on one row does not pick up values from the other.
                    ReDim B(5)
                    B(1) = ValueFormatter.FormatValue(Gr(GNum).Vmax, ReportType.FmtB)
                    ' The standard error and limits are filled only for a positive variance; a
                    ' zero or negative VarVmax leaves those columns unset.
                    If Gr(GNum).VarVmax > 0 Then
                        ' The standard error is the square root of the variance. For example,
                        ' VarKm 0.25 gives 0.5, and with Km 3 and t 2.5 the limits are 1.75 and
                        ' 4.25.
                        YYY = Math.Sqrt(Gr(GNum).VarVmax)
                        B(2) = ValueFormatter.FormatValue(YYY, ReportType.FmtB)
                        If R > 0 Then
                            B(3) = ValueFormatter.FormatValue(Gr(GNum).Vmax - StdErr * YYY, ReportType.FmtB)
                            B(4) = ValueFormatter.FormatValue(Gr(GNum).Vmax + StdErr * YYY, ReportType.FmtB)
                        End If
                    End If
                    ' The row labels are BName0(1) for Vmax and BName0(2) for Km, so this table
                    ' assumes the group has at least two named parameters.
                    Call ReportPrinter.WriteRow(Gr(GNum).BName0(1), 0, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                    ReDim B(5)
                    B(1) = ValueFormatter.FormatValue(Gr(GNum).Km, ReportType.FmtB)
                    ' Same rule for Km: no standard error or limits unless VarKm is positive.
                    If Gr(GNum).VarKm > 0 Then
                        YYY = Math.Sqrt(Gr(GNum).VarKm)
                        B(2) = ValueFormatter.FormatValue(YYY, ReportType.FmtB)
                        If R > 0 Then
                            B(3) = ValueFormatter.FormatValue(Gr(GNum).Km - StdErr * YYY, ReportType.FmtB)
                            B(4) = ValueFormatter.FormatValue(Gr(GNum).Km + StdErr * YYY, ReportType.FmtB)
                        End If
                    End If
                    Call ReportPrinter.WriteRow(Gr(GNum).BName0(2), 0, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)
                    Call ReportPrinter.WriteBlankLine(H)
                    ' SumCnt and MMCnt are shown side by side, because the limits above use MMCnt
                    ' while the other tables use SumCnt.
                    Call ReportPrinter.WriteCells(StringTable.GetString(927845), 0, Gr(GNum).SumCnt, 0, StringTable.GetString(1130009), 0, Gr(GNum).MMCnt, 0, H)
                    Call ReportPrinter.WriteCells(StringTable.GetString(1130042), 0, H)

                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 4 writes the analysis-of-variance table with rows for the mean, the fit
                ' over the mean, the model, the error and the two totals.
                Case 4
                    ' The ANOVA table is written only when there are residual degrees of freedom.
                    ' Example: SumCnt 12 and NumParms 2 give error df 10, corrected total 11 and
                    ' total 12.
                    If (Gr(GNum).SumCnt - Gr(GNum).NumParms) > 0 Then
                        ReportSettings.PageLayout.OutputWidth = 15

                        H.TitleRuler = RH(1)
                        Call ReportPrinter.WriteTitleBlock(H)
                        ' The section entry (55) is registered only when the table is written.
                        ' With no residual df the section writes nothing at all.
                        Call ReportPrinter.AddSectionEntry(55, 55, ReportType.SectionCount, ReportType.SectionList)
                        Call ReportPrinter.ApplyFormatting(H, 1, 1)

                        ' The ruler is set once, before the column headers, and is not rebuilt for
                        ' later rows because this table is not paged.
                        Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.25, 3.5, 4.75, 5.25, 6.0, 7.0, 0, 1, 1, 1, 1, 1, 1)
                        Call ReportPrinter.ApplyTabStops(RH(2), H)
                        H.FirstSectionTitle = 1

                        S = StringTable.GetString(718396)
                        Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)

                        Call ReportPrinter.WriteCells("", 0, "", 0, StringTable.GetString(799926), 0, StringTable.GetString(204463), 0, H)
                        Call ReportPrinter.WriteCells(StringTable.GetString(799228), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, H)
                        Call ReportPrinter.ApplyFormatting(H, 0, 0)

                        ReDim B(7)
                        ' The mean row always has 1 df, so its sum of squares and its mean square
                        ' are both SSMean.
                        B(1) = StringTable.GetString(204463)
                        B(2) = 1.0
                        B(3) = ValueFormatter.FormatValue(Gr(GNum).SSMean, ReportType.FmtSS)
                        B(4) = ValueFormatter.FormatValue(Gr(GNum).SSMean, ReportType.FmtSS)
                        Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                        ReDim B(7)
                        B(1) = StringTable.GetString(584088)
                        B(2) = Gr(GNum).NumParms
                        ' This row carries the fit's total over the mean: SSTotal − SSError with
                        ' NumParms df.
                        B(3) = ValueFormatter.FormatValue(Gr(GNum).SSTotal - Gr(GNum).SSError, ReportType.FmtSS)
                        ' Example: SSTotal 500, SSError 40 and NumParms 2 give 460 in the
                        ' sum-of-squares column and 230 in the mean-square column.
                        B(4) = ValueFormatter.FormatValue((Gr(GNum).SSTotal - Gr(GNum).SSError) / Gr(GNum).NumParms, ReportType.FmtSS)
                        Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                        ' The model row needs at least two parameters; otherwise its df would be 0
                        ' and the mean square would divide by zero.
                        If (Gr(GNum).NumParms - 1) > 0 Then
                            ReDim B(7)
                            B(1) = StringTable.GetString(812448)
                            B(2) = Gr(GNum).NumParms - 1
                            B(3) = ValueFormatter.FormatValue(Gr(GNum).SSModel, ReportType.FmtSS)
                            ' Example: SSModel 300 with three parameters gives df 2 and a mean
                            ' square of 150.
                            B(4) = ValueFormatter.FormatValue(Gr(GNum).SSModel / (Gr(GNum).NumParms - 1), ReportType.FmtSS)
                            Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                        End If

                        ' This repeats the outer test on the same group, so within the table the
                        ' error row is always written.
                        If (Gr(GNum).SumCnt - Gr(GNum).NumParms) > 0 Then
                            ReDim B(7)
                            B(1) = StringTable.GetString(340974)
                            B(2) = Gr(GNum).SumCnt - Gr(GNum).NumParms
                            B(3) = ValueFormatter.FormatValue(Gr(GNum).SSError, ReportType.FmtSS)
                            ' Example: SSError 40 over 10 error df gives a mean square of 4.
                            B(4) = ValueFormatter.FormatValue(Gr(GNum).SSError / (Gr(GNum).SumCnt - Gr(GNum).NumParms), ReportType.FmtSS)
                            Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)
                        End If

                        ' B(4) is not set for the two total rows, so their mean-square column
                        ' stays empty.
                        ReDim B(7)
                        B(1) = StringTable.GetString(799498)
                        ' The corrected total has SumCnt − 1 df. The uncorrected total below keeps
                        ' the full SumCnt.
                        B(2) = Gr(GNum).SumCnt - 1.0
                        B(3) = ValueFormatter.FormatValue(Gr(GNum).SSCTotal, ReportType.FmtSS)
                        Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                        ReDim B(7)
                        B(1) = StringTable.GetString(553682)
                        B(2) = Gr(GNum).SumCnt
                        B(3) = ValueFormatter.FormatValue(Gr(GNum).SSTotal, ReportType.FmtSS)
                        Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)
                        Call ReportPrinter.WriteBlankLine(H)
                    End If

                ' Case 5 hands the group's correlation matrix to MatrixPrinter instead of writing
                ' rows itself. All layout goes through the Mt print-settings record on ReportType.
                Case 5
                    Call ReportPrinter.AddSectionEntry(14, 14, ReportType.SectionCount, ReportType.SectionList)

                    ' OutputWidth grows with NumParms, matching the matrix's row count.
                    ReportSettings.PageLayout.OutputWidth = 4 + Gr(GNum).NumParms
                    ' Mt is reset before any of its fields are set, then filled field by field
                    ' before PrintMatrix reads it.
                    Call MatrixPrinter.ResetPrintType(ReportType.Mt)
                    ' The matrix printer gets the page value from H.Ptt so its output continues
                    ' the current page.
                    ReportType.Mt.Page = H.Ptt
                    ReportType.Mt.SectionTitle = StringTable.GetString(811955)
                    ' With more than one group, the grouping variable name and this group's label
                    ' are added to the title, so each group's matrix can be told apart.
                    If ReportType.NGrps > 1 Then
                        ReportType.Mt.SectionTitle = ReportType.Mt.SectionTitle & StringTable.GetString(920663) & ReportType.GVarName & StringTable.GetString(567839) & Gr(GNum).GroupLabel
                    End If

                    ' The matrix uses the same Dbl setting as the other tables.
                    ReportType.Mt.Dbl = ReportType.Dbl

                    ' Six column formats match MaxColumns = 6. Wider correlation matrices depend
                    ' on PrintMatrix splitting columns.
                    For I = 1 To 6
                        ReportType.Mt.ColFormat(I) = StringTable.GetString(892355)
                    Next I

                    ReportType.Mt.NumHeaders = 1
                    ' PageBreakFlag is cleared before the matrix is printed.
                    ReportSettings.PageLayout.PageBreakFlag = 0

                    ' -1 is Visual Basic's True, so the matrix headers are both bold and
                    ' underlined.
                    ReportType.Mt.BoldHeaders = -1
                    ReportType.Mt.UnderlineHeaders = -1

                    ReportType.Mt.MatFormat = 1
                    ' The matrix is square: NumParms rows by NumParms columns. Its rows are
                    ' limited by the page limit and its columns by MaxColumns.
                    ReportType.Mt.NumRows = Gr(GNum).NumParms
                    ReportType.Mt.NumColumns = Gr(GNum).NumParms
                    ReportType.Mt.MaxRows = ReportSettings.PageLayout.PageLimit
                    ReportType.Mt.MaxColumns = 6

                    ' The two rulers share the same tab positions and differ only in their final
                    ' flag values: 0 for the label ruler and 3 for the data ruler.
                    Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 0, 0, 0, 0, 0, 0)
                    Call ReportPrinter.SetRulerSixTabStops(RH(3), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 3, 3, 3, 3, 3, 3)
                    ReportType.Mt.LabelRuler = RH(2)
                    ReportType.Mt.DataRuler = RH(3)

                    ' BName0 is passed for all three name arguments, so every label in the matrix
                    ' comes from the parameter names.
                    Call MatrixPrinter.PrintMatrix(0, ReportType.Mt, Gr(GNum).Corr, Gr(GNum).BName0, Gr(GNum).BName0, Gr(GNum).BName0, H)
                    Call ReportPrinter.WriteBlankLine(H)
                Case 6
                    ' Case 6 lists every observation with its fitted value, limits and residual.
                    ' It registers section entry 15, the same entry used by case 10.
                    Call ReportPrinter.AddSectionEntry(15, 15, ReportType.SectionCount, ReportType.SectionList)

                    StartNum = 0

                    H.FirstSectionTitle = 1

                    For J = 1 To Gr(GNum).NumObs
                        ' The header is repeated when NView returns to 0. Here that happens only
                        ' when CurrentPage equals PageLimit exactly.
                        If NView = 0 Then
                            NView = 1
                            ' OutputWidth is 12 plus the number of observations, and it is set
                            ' again each time the header is rewritten.
                            ReportSettings.PageLayout.OutputWidth = 12 + Gr(GNum).NumObs 'Set line counter
                            Call ReportPrinter.WriteBlankLine(H)
                            H.TitleRuler = RH(1)
                            Call ReportPrinter.WriteTitleBlock(H)
                            Call ReportPrinter.ApplyTabStops(RH(1), H)
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)

                            S = StringTable.GetString(812042)
                            Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)

                            Call ReportPrinter.WriteBlankLine(H)
                            Call ReportPrinter.ApplyFormatting(H, 0, 0)
                            Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(RH(2), H)
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)

                            ' CLAlpha, built once from Alpha when the settings are read, is
                            ' appended to both limit captions in the top header row.
                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(416322) & ReportType.CLAlpha, 0, StringTable.GetString(416393) & ReportType.CLAlpha, 0, H)

                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(927868), 0, StringTable.GetString(927868), 0, H)
                            ' The X and Y column headers are the raw data column names from
                            ' ReportSettings.Columns, not the transformed labels.
                            Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0, ReportSettings.Columns(ReportType.XVar), 0, ReportSettings.Columns(ReportType.YVar), 0, StringTable.GetString(340963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(57007), 0, H)
                            Call ReportPrinter.ApplyFormatting(H, 0, 0)

                        End If

                        ' PredValue is read right after this call, so the call must fill it for
                        ' observation J before any column is formatted.
                        Call GroupUpdater.CFGrpXY(J, ReportType, Gr(GNum), PredValue)
                        ReDim B(7)

                        ' B(1) is the observation's source Row number, written unformatted, so a
                        ' reader can match the listing back to the data.
                        B(1) = Gr(GNum).D(J).Row

                        ' The raw X and Y values use FmtX and FmtY. The prediction, both limits
                        ' and the residual all use FmtY because they are on the Y scale.
                        B(2) = ValueFormatter.FormatValue(Gr(GNum).D(J).xraw, ReportType.FmtX)
                        B(3) = ValueFormatter.FormatValue(Gr(GNum).D(J).yraw, ReportType.FmtY)
                        B(4) = ValueFormatter.FormatValue(PredValue.Yhat, ReportType.FmtY)
                        B(5) = ValueFormatter.FormatValue(PredValue.LCL, ReportType.FmtY)
                        B(6) = ValueFormatter.FormatValue(PredValue.UCL, ReportType.FmtY)
                        B(7) = ValueFormatter.FormatValue(PredValue.Resid, ReportType.FmtY)

                        Call ReportPrinter.WriteRow(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, H)

                        If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                            NView = 0
                        End If
                    Next J
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 8 writes no report text. It only stores per-observation values back into
                ' the data columns chosen in the settings.
                Case 8
                    StoreResid = 0
                    ' Stored output runs only if at least one target column number is positive.
                    ' Each Store value is the column that receives that quantity.
                    If (ReportType.StoreResid > 0) Or (ReportType.StoreYhat > 0) Or (ReportType.StoreUCL > 0) Or (ReportType.StoreLCL > 0) Then
                        StoreResid = 1
                        For J = 1 To Gr(GNum).NumObs
                            With Gr(GNum).D(J)
                                ' One prediction per observation feeds all requested stored
                                ' columns, which are written at the observation's original Row.
                                Call GroupUpdater.CFGrpXY(J, ReportType, Gr(GNum), PredValue)
                                ' Each quantity goes to its own target column at the observation's
                                ' Row. A Store value of 0 skips that quantity.
                                If ReportType.StoreResid > 0 Then _
                                CellWriter.WriteNumber(PredValue.Resid, .Row, ReportType.StoreResid)
                                If ReportType.StoreYhat > 0 Then _
                                CellWriter.WriteNumber(PredValue.Yhat, .Row, ReportType.StoreYhat)

                                ' The outer test only groups the two limit writes; each write
                                ' still checks its own column.
                                If ReportType.StoreLCL > 0 Or ReportType.StoreUCL > 0 Then
                                    If ReportType.StoreLCL > 0 Then _
                                        CellWriter.WriteNumber(PredValue.LCL, .Row, ReportType.StoreLCL)
                                    If ReportType.StoreUCL > 0 Then _
                                         CellWriter.WriteNumber(PredValue.UCL, .Row, ReportType.StoreUCL)
                                End If
                            End With
                        Next J
                        ' DoEvents runs once after all rows are stored, not per row.
                        Call ProgressReporter.DoEvents()
                    End If
                ' Case 9 writes a one-line fit summary for each group, with an optional combined
                ' row, covering iterations, R2, the two fitted parameters and Vmax and Km.
                Case 9
                    ReportSettings.PageLayout.OutputWidth = 15
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    StartStep = 3

                    H.FirstSectionTitle = 1

                    ' The outer loop steps by three over Gr(1).NumParms. With two parameters it
                    ' runs once; with four it runs for I = 1 and I = 4.
                    For I = 1 To Gr(1).NumParms Step StartStep
                        ' NView is cleared at the start of every block, so each block begins with
                        ' its own header.
                        NView = 0

                        ' The combined row is added only when ShowFTest is set and there is more
                        ' than one group.
                        If ReportType.ShowFTest = 0 Or ReportType.NGrps = 1 Then
                            NRows = ReportType.NGrps
                        Else
                            NRows = ReportType.NGrps + 1
                        End If

                        For GN = 1 To NRows
                            If GN <= ReportType.NGrps Then
                                ' GNum walks the groups, and the extra row beyond NGrps uses
                                ' Gr(0), the combined fit.
                                GNum = GN
                            Else
                                GNum = 0
                            End If

                            If NView = 0 Then
                                NView = 1

                                H.TitleRuler = RH(1)
                                Call ReportPrinter.WriteTitleBlock(H)
                                Call ReportPrinter.ApplyTabStops(RH(1), H)
                                Call ReportPrinter.ApplyFormatting(H, 1, 1)

                                ' The section title is written only above the first block.
                                If I = 1 Then
                                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(927887), 0, H)
                                    Call ReportPrinter.WriteBlankLine(H)
                                End If

                                ' This table uses the eight-stop ruler, one stop for each of its
                                ' eight cells.
                                Call ReportPrinter.SetRulerEightTabStops(RH(2), 8, 0.5, 1.8, 2.3, 3.0, 4.25, 5.25, 6.25, 7.25, 8.25, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                                Call ReportPrinter.ApplyTabStops(RH(2), H)

                                ReDim B(9)
                                ' B has just been cleared, so the first four cells of both upper
                                ' header rows are empty and only the last four carry captions.
                                Call ReportPrinter.WriteRow(B(1), 0, B(2), 0, B(3), 0, B(4), 0, StringTable.GetString(1130097), 0, StringTable.GetString(81903), 0, StringTable.GetString(1130097), 0, StringTable.GetString(81903), 0, H)
                                Call ReportPrinter.WriteRow(B(1), 0, B(2), 0, B(3), 0, B(4), 0, StringTable.GetString(201726), 0, StringTable.GetString(843034), 0, StringTable.GetString(201726), 0, StringTable.GetString(843034), 0, H)

                                ' The first column caption is a fixed string for a single group
                                ' and the grouping variable name otherwise.
                                If ReportType.NGrps = 1 Then
                                    B(1) = StringTable.GetString(26420)
                                Else
                                    B(1) = ReportType.GVarName
                                End If
                                B(2) = StringTable.GetString(623777)
                                B(3) = StringTable.GetString(927956)
                                B(4) = StringTable.GetString(650404)
                                ' Each parameter name heads two columns: the fitted Beta value and
                                ' the derived Vmax or Km. The names come from whichever group is
                                ' current when the header is written.
                                B(5) = Gr(GNum).BName0(1)
                                B(6) = Gr(GNum).BName0(1)
                                B(7) = Gr(GNum).BName0(2)
                                B(8) = Gr(GNum).BName0(2)
                                Call ReportPrinter.WriteRow(B(1), 0, B(2), 0, B(3), 0, B(4), 0, B(5), 0, B(6), 0, B(7), 0, B(8), 0, H)
                                Call ReportPrinter.ApplyFormatting(H, 0, 0)
                            End If

                            ReDim B(8)

                            With Gr(GNum)
                                ' The row label is a fixed string for a single group, another
                                ' fixed string for the combined row, and the group label
                                ' otherwise.
                                If ReportType.NGrps = 1 Then
                                    B(1) = StringTable.GetString(352854)
                                Else
                                    If GNum = 0 Then
                                        B(1) = StringTable.GetString(622460)
                                    Else
                                        B(1) = .GroupLabel
                                    End If
                                End If
                                B(2) = .SumCnt
                                B(3) = .iter
                                ' R2 uses a fixed format from the string table; the parameter and
                                ' derived values use FmtB.
                                B(4) = ValueFormatter.FormatValue(.R2, StringTable.GetString(562018))
                                B(5) = ValueFormatter.FormatValue(.Beta(1), ReportType.FmtB)
                                B(6) = ValueFormatter.FormatValue(.Vmax, ReportType.FmtB)
                                B(7) = ValueFormatter.FormatValue(.Beta(2), ReportType.FmtB)
                                B(8) = ValueFormatter.FormatValue(.Km, ReportType.FmtB)

                            End With

                            ' A group label longer than SkipLineAfter goes on its own line, and
                            ' the numbers follow on the next line with an empty first cell.
                            If Len(B(1)) > ReportType.SkipLineAfter Then
                                Call ReportPrinter.WriteCells(B(1), 0, H)
                                Call ReportPrinter.WriteRow("", 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, B(8), ReportType.Dbl, H)
                            Else
                                Call ReportPrinter.WriteRow(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, B(8), ReportType.Dbl, H)
                            End If

                            ' Unlike the observation listing, this table restarts its header once
                            ' CurrentPage reaches or passes PageLimit.
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                                NView = 0
                            End If
                        Next GN
                        Call ReportPrinter.WriteBlankLine(H)
                    Next I
                ' Case 10 writes predictions, with limits, at the X values listed in the settings
                ' rather than at the observed rows.
                Case 10
                    ' With no requested X values the section writes nothing, not even its section
                    ' entry.
                    If ReportType.NXVals = 0 Then Exit Select

                    Call ReportPrinter.AddSectionEntry(15, 15, ReportType.SectionCount, ReportType.SectionList)

                    StartNum = 0

                    ' The ruler spacing depends on the Dbl setting.
                    If ReportType.Dbl = 0 Then
                        ' RH(2) is built once before the loop and only reapplied in each header
                        ' block, so every page of this listing uses the same layout.
                        Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 3.2, 4.7, 6.2, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                    Else
                        Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.25, 3.5, 4.75, 6.25, 7.0, 7.5, 0, 1, 1, 1, 1, 1, 1)
                    End If
                    H.FirstSectionTitle = 1

                    ' i is the same variable as I, because Visual Basic names are
                    ' case-insensitive.
                    For i = 1 To ReportType.NXVals
                        If NView = 0 Then
                            NView = 1

                            ReportSettings.PageLayout.OutputWidth = 12 + Gr(GNum).NumObs 'Set line counter
                            Call ReportPrinter.WriteBlankLine(H)
                            H.TitleRuler = RH(1)
                            Call ReportPrinter.WriteTitleBlock(H)
                            Call ReportPrinter.ApplyTabStops(RH(1), H)
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)

                            S = StringTable.GetString(927969)
                            Call RegressionReports.WriteGroupHeading(S, ReportType, Gr(GNum), H)
                            Call ReportPrinter.WriteBlankLine(H)
                            Call ReportPrinter.ApplyFormatting(H, 0, 0)

                            Call ReportPrinter.ApplyTabStops(RH(2), H)
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)
                            ' The column captions end with LabX and LabY, the variable labels
                            ' resolved when the settings were read.
                            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(568862), 0, StringTable.GetString(416322) & ReportType.CLAlpha, 0, StringTable.GetString(416393) & ReportType.CLAlpha, 0, H)
                            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(928048), 0, StringTable.GetString(642780), 0, StringTable.GetString(642780), 0, H)
                            Call ReportPrinter.WriteCells(ReportType.FPT.LabX, 0, ReportType.FPT.LabY, 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, H)
                            Call ReportPrinter.ApplyFormatting(H, 0, 0)

                        End If

                        ' Predictions here are for user-supplied X values, not for observed rows.
                        Call GroupUpdater.GrXY(1, ReportType.XVals(i), ReportType, Gr(GNum), PredValue)

                        ReDim B(7)

                        ' XVals is read from index 1 to NXVals, matching how the settings reader
                        ' fills it, so slot 0 is never used.
                        B(1) = ValueFormatter.FormatValue(ReportType.XVals(i), ReportType.FmtX)
                        B(2) = ValueFormatter.FormatValue(PredValue.Yhat, ReportType.FmtY)
                        B(3) = ValueFormatter.FormatValue(PredValue.LCL, ReportType.FmtY)
                        B(4) = ValueFormatter.FormatValue(PredValue.UCL, ReportType.FmtY)

                        Call ReportPrinter.WriteCells(B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                        ' A 0 returned in NView makes the next requested X value start a new
                        ' header.
                        Call ReportPrinter.ResetIfLimitReached(NView)
                    Next i
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 11 lists each group's fit with an extra combined row. It then tests whether
                ' separate group fits beat the single combined fit.
                Case 11

                    If ReportType.NGrps <= 1 Then Exit Select

                    ReportSettings.PageLayout.OutputWidth = 20
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)
                    NView = 0

                    ' NRows always includes the combined row here, unlike case 9, where that row
                    ' depends on ShowFTest.
                    NRows = ReportType.NGrps + 1
                    Denom = 0.0
                    ResidualMS = 0.0
                    H.FirstSectionTitle = 1

                    ' The combined row (GNum = 0) is always processed last, after every group has
                    ' been added to Denom and ResidualMS.
                    For GN = 1 To NRows
                        If GN <= ReportType.NGrps Then
                            GNum = GN
                        Else
                            GNum = 0
                        End If

                        If NView = 0 Then
                            NView = 1

                            H.TitleRuler = RH(1)
                            Call ReportPrinter.WriteTitleBlock(H)
                            Call ReportPrinter.ApplyTabStops(RH(1), H)
                            Call ReportPrinter.ApplyFormatting(H, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928065), 0, H)
                            Call ReportPrinter.WriteBlankLine(H)

                            Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.0, 2.4, 3.0, 3.6, 4.9, 6.2, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(RH(2), H)

                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(584088), 0, StringTable.GetString(340974), 0, StringTable.GetString(862512), 0, StringTable.GetString(799415), 0, H)
                            Call ReportPrinter.WriteRow(ReportType.GVarName, 0, StringTable.GetString(623777), 0, StringTable.GetString(927956), 0, StringTable.GetString(650404), 0, StringTable.GetString(797856), 0, StringTable.GetString(340974), 0, StringTable.GetString(340974), 0, H)
                            Call ReportPrinter.ApplyFormatting(H, 0, 0)
                        End If

                        ReDim B(7)

                        ' The combined row (GNum = 0) never adds to Denom or ResidualMS, so the
                        ' pooled totals come only from the separate groups.
                        If GNum = 0 Then
                            B(1) = StringTable.GetString(622460)
                        Else
                            B(1) = Gr(GNum).GroupLabel
                            ' Only groups with positive residual df add to the pooled totals.
                            ' ResidualMS accumulates summed SSError, not a mean square.
                            If Gr(GNum).SumCnt - Gr(GNum).NumParms > 0 Then
                                ' Example: groups with SumCnt 14 and 14, each with two parameters,
                                ' give Denom 24.
                                Denom = Denom + Gr(GNum).SumCnt - Gr(GNum).NumParms
                                ResidualMS = ResidualMS + Gr(GNum).SSError
                            End If
                        End If
                        B(2) = Gr(GNum).SumCnt
                        B(3) = Gr(GNum).iter
                        B(4) = ValueFormatter.FormatValue(Gr(GNum).R2, StringTable.GetString(562018))
                        ' B(5) is the raw residual df and is written as computed, even when it is
                        ' zero or negative.
                        B(5) = Gr(GNum).SumCnt - Gr(GNum).NumParms
                        B(6) = ValueFormatter.FormatValue(Gr(GNum).SSError, ReportType.FmtSS)

                        ' -1.7E+308 is written in place of the mean square when SSError is
                        ' negative or the group has no residual df.
                        If Gr(GNum).SSError >= 0.0# Then
                            If Gr(GNum).SumCnt - Gr(GNum).NumParms > 0 Then
                                Heading = Gr(GNum).SSError / (Gr(GNum).SumCnt - Gr(GNum).NumParms)
                            Else
                                Heading = -1.7E+308
                            End If
                        Else
                            Heading = -1.7E+308
                        End If

                        B(7) = ValueFormatter.FormatValue(Heading, ReportType.FmtSS)
                        ' As in case 9, a label longer than SkipLineAfter is written on its own
                        ' line and the numbers follow on the next row.
                        If Len(B(1)) > ReportType.SkipLineAfter Then
                            Call ReportPrinter.WriteCells(B(1), 0, H)
                            Call ReportPrinter.WriteRow("", 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, H)
                        Else
                            Call ReportPrinter.WriteRow(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, H)
                        End If

                        ' Paging is checked after every group row, so a long group list can
                        ' restart the header partway through, while the totals stay in Denom and
                        ' ResidualMS.
                        Call ReportPrinter.ResetIfLimitReached(NView)
                    Next GN

                    ' The F-test compares the combined fit in Gr(0) with the separate group fits.
                    ' df1 = (NGrps - 1) * NumParms; with 3 groups and 2 parameters, df1 = 4.
                    df1 = (ReportType.NGrps - 1) * Gr(0).NumParms
                    ' Each output starts at -1.7E+308, and the printed rows below show that value
                    ' unless a calculation replaces it.
                    SS = -1.7E+308
                    SumMS = -1.7E+308
                    Prob = -1.7E+308
                    Fstat = -1.7E+308
                    AdjR2 = -1.7E+308
                    Pct = -1.7E+308

                    ' All six outputs keep the -1.7E+308 marker unless the combined fit's SSError
                    ' is larger than the pooled group SSError.
                    If Gr(0).SSError - ResidualMS > 0 Then
                        ' SumMS is how much the combined fit's SSError exceeds the pooled SSError
                        ' of the separate groups.
                        SumMS = Gr(0).SSError - ResidualMS
                        If Gr(0).SSCTotal > 0 Then
                            ' Pct is 1 minus the pooled SSError over the combined corrected total.
                            ' It is clamped to the range 0 to 1.
                            Pct = 1.0# - ResidualMS / Gr(0).SSCTotal
                            ' Example: a pooled SSError of 30 with a combined SSCTotal of 120
                            ' gives Pct = 1 − 0.25 = 0.75.
                            If Pct > 1.0# Then Pct = 1.0#
                            If Pct < 0.0# Then Pct = 0.0#
                        End If

                        If df1 > 0 Then
                            ' Worked example: combined SSError 50, pooled 30 over Denom 24, df1 4.
                            ' Then SumMS = 20, SS = 5, AdjR2 = 30 / 24 = 1.25 and Fstat = 5 / 1.25
                            ' = 4.
                            SS = SumMS / df1
                            ' AdjR2 holds the pooled residual mean square and is the F
                            ' denominator, so a zero pooled sum or zero Denom leaves Fstat and
                            ' Prob at the marker.
                            If (ResidualMS > 0.0#) And (Denom) > 0.0# Then
                                AdjR2 = ResidualMS / Denom
                                Fstat = SS / AdjR2
                                ' Prob is 1 minus the value FDist returns for Fstat with df1 and
                                ' Denom degrees of freedom.
                                Prob = 1.0# - NormalDistribution.FDist(Fstat, df1, Denom)

                            End If
                        End If
                    End If

                    ReDim B(7)
                    ' The pooled row fills only the last four columns: Pct, Denom, the pooled
                    ' SSError and the pooled mean square, which stays at the marker unless it was
                    ' computed.
                    B(4) = ValueFormatter.FormatValue(Pct, StringTable.GetString(562018))
                    B(5) = Denom
                    B(6) = ValueFormatter.FormatValue(ResidualMS, ReportType.FmtSS)
                    B(7) = ValueFormatter.FormatValue(AdjR2, ReportType.FmtSS)
                    ' The two middle cells are passed as empty strings, so the pooled row leaves
                    ' the count and iteration columns blank.
                    Call ReportPrinter.WriteRow(StringTable.GetString(800737), 0, "", ReportType.Dbl, "", ReportType.Dbl, B(4), ReportType.Dbl, B(5), ReportType.Dbl, B(6), ReportType.Dbl, B(7), ReportType.Dbl, H)

                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)

                    Call ReportPrinter.ApplyFormatting(H, 1, 1)
                    H.FirstSectionTitle = 1
                    ' A second section title starts the F-test table under the group listing.
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928134), 0, H)
                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.0, 3.3, 4.1, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(RH(2), H)

                    Call ReportPrinter.WriteRow(StringTable.GetString(928181), 0, "", 0, "", 0, "", 0, StringTable.GetString(351876), 0, H)
                    Call ReportPrinter.WriteRow(StringTable.GetString(928194), 0, StringTable.GetString(797856), 0, StringTable.GetString(799415), 0, StringTable.GetString(928207), 0, StringTable.GetString(845474), 0, H)
                    Call ReportPrinter.ApplyFormatting(H, 0, 0)

                    ReDim B(7)
                    ' The test row shows df1, the mean square of the excess SSError (SS), Fstat in
                    ' a fixed format and Prob in FmtPr. Any of them can print the -1.7E+308
                    ' marker.
                    B(1) = df1
                    B(2) = ValueFormatter.FormatValue(SS, ReportType.FmtSS)
                    B(3) = ValueFormatter.FormatValue(Fstat, StringTable.GetString(562005))
                    B(4) = ValueFormatter.FormatValue(Prob, ReportType.FmtPr)
                    Call ReportPrinter.WriteRow(StringTable.GetString(352854), 0, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                    ReDim B(7)
                    ' The error row repeats Denom and the pooled mean square from AdjR2, the
                    ' denominator used for Fstat.
                    B(1) = Denom
                    B(2) = ValueFormatter.FormatValue(AdjR2, ReportType.FmtSS)
                    ' B(3) is unset after the ReDim, so the third cell of the error row is empty.
                    Call ReportPrinter.WriteCells(StringTable.GetString(340974), 0, B(1), ReportType.Dbl, B(2), ReportType.Dbl, B(3), ReportType.Dbl, H)

                    Call ReportPrinter.WriteBlankLine(H)

                    Call ReportPrinter.WriteBlankLine(H)

                ' Case 12 lists the MCXXC values for each pair of groups, along with MCCount and
                ' MCNXVals, which are the same on every row.
                Case 12
                    If ReportType.NGrps <= 1 Then Exit Select

                    ReportSettings.PageLayout.OutputWidth = 20
                    NView = 0

                    ' K starts at 0, adding the overall MCXXC(0, 0) row, only with more than two
                    ' groups. With two groups the single row is the pair 1–2.
                    If ReportType.NGrps > 2 Then
                        I = 0
                    Else
                        I = 1
                    End If

                    H.FirstSectionTitle = 1

                    For K = I To ReportType.NGrps - 1
                        For GN = K + 1 To ReportType.NGrps
                            If NView = 0 Then
                                NView = 1

                                H.TitleRuler = RH(1)
                                Call ReportPrinter.WriteTitleBlock(H)
                                Call ReportPrinter.ApplyTabStops(RH(1), H)
                                Call ReportPrinter.ApplyFormatting(H, 1, 1)

                                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928222), 0, H)

                                Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.3, 3.3, 4.5, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                                Call ReportPrinter.ApplyTabStops(RH(2), H)

                                Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(43153), 0, H)
                                Call ReportPrinter.WriteCells(StringTable.GetString(928181), 0, StringTable.GetString(928295), 0, StringTable.GetString(928322), 0, StringTable.GetString(928345), 0, H)
                                Call ReportPrinter.WriteCells(StringTable.GetString(928194), 0, StringTable.GetString(845474), 0, StringTable.GetString(928362), 0, StringTable.GetString(928377), 0, H)

                                Call ReportPrinter.ApplyFormatting(H, 0, 0)
                            End If

                            ReDim B(7)
                            If K = 0 Then
                                ' Setting GN to the loop's end value makes Next step past NGrps,
                                ' so K = 0 yields exactly one overall row. With NGrps = 3 the rows
                                ' are overall, 1–2, 1–3 and 2–3.
                                GN = ReportType.NGrps
                                B(1) = StringTable.GetString(352854)
                                ' The overall row reads MCXXC(0, 0); pair rows read MCXXC(K, GN)
                                ' with K below GN, so only the upper triangle of the array is
                                ' used.
                                B(2) = ValueFormatter.FormatValue(ReportType.MCXXC(0, 0), ReportType.FmtPr)
                                B(3) = ReportType.MCCount
                                B(4) = ReportType.MCNXVals
                            Else
                                ' The pair label joins the two group labels with a separator
                                ' string, and its length decides the line break below.
                                B(1) = Gr(K).GroupLabel & StringTable.GetString(567973) & Gr(GN).GroupLabel
                                B(2) = ValueFormatter.FormatValue(ReportType.MCXXC(K, GN), ReportType.FmtPr)
                                B(3) = ReportType.MCCount
                                B(4) = ReportType.MCNXVals
                            End If
                            If Len(B(1)) > ReportType.SkipLineAfter Then
                                Call ReportPrinter.WriteCells(B(1), 0, H)
                                Call ReportPrinter.WriteCells("", 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                            Else
                                Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                            End If
                            ' NView is checked after every row, so the header can restart between
                            ' two pairs of the same K.
                            Call ReportPrinter.ResetIfLimitReached(NView)
                        Next GN
                    Next K
                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 13 writes the bootstrap results for one group: a block for each parameter,
                ' then two sets of blocks for each bootstrap X value, then a footer.
                Case 13
                    ' Ln becomes at least 6 and serves as the row estimate for one bootstrap block
                    ' in the width and page checks.
                    If Gr(GNum).BT.NAlphas < 6 Then
                        Ln = 6
                    Else
                        Ln = Gr(GNum).BT.NAlphas
                    End If

                    ' Width estimate: with NAlphas 4 (raised to 6) and 2 X values, 4 + 6 × 5 = 34.
                    ReportSettings.PageLayout.OutputWidth = 4 + Ln * (3 + ReportType.BT.NXVals)
                    H.FirstSectionTitle = 1

                    ' RenderGroupHeader is called once before the tables and again each time the
                    ' page check below finds that the next block would pass PageLimit.
                    Call RenderGroupHeader(ReportNumber, GNum, ReportType, Gr, RH, H)

                    ' When the bootstrap flags trouble, only the notice is written and no tables
                    ' follow.
                    If Gr(GNum).BT.Trouble <> 0 Then
                        Call ReportPrinter.WriteCells(StringTable.GetString(928400), 0, H)
                        Call ReportPrinter.WriteCells(StringTable.GetString(928523), 0, H)
                        Call ReportPrinter.WriteBlankLine(H)
                        Exit Select
                    End If

                    ' Each parameter block is drawn from BT.MRB.B(I) and labelled with BName0(I),
                    ' using FmtB for values and FmtPr for the alpha levels.
                    For I = 1 To Gr(GNum).NumParms
                        T1 = Gr(GNum).BName0(I)
                        ' Parameter blocks are written with FirstSectionTitle 0, while the X-value
                        ' blocks below set it to 1.
                        H.FirstSectionTitle = 0

                        Call RegressionMethods.WriteDetailRowsCompact(T1, ReportType.FmtB, ReportType.FmtPr, Gr(GNum).BT.MRB.B(I), Gr(GNum).BT.NAlphas, Gr(GNum).BT.Alpha, StartNum, H)
                        ' The header is rewritten when the next block of about Ln rows would pass
                        ' PageLimit.
                        If ReportSettings.PageLayout.CurrentPage + Ln > ReportSettings.PageLayout.PageLimit Then
                            Call RenderGroupHeader(ReportNumber, GNum, ReportType, Gr, RH, H)
                        End If

                    Next I
                    Call ReportPrinter.WriteBlankLine(H)

                    ' The first X-value set reads BT.MRB.YCL(J). Its heading is built from the Y
                    ' and X column names and the formatted X value.
                    For J = 1 To Gr(GNum).BT.NXVals

                        S = StringTable.GetString(928655) & ReportSettings.Columns(ReportType.YVar) & StringTable.GetString(928736) & ReportSettings.Columns(ReportType.XVar) & StringTable.GetString(567839) & ValueFormatter.FormatValue(Gr(GNum).BT.XVals(J), ReportType.FmtX)
                        H.FirstSectionTitle = 1
                        Call RegressionMethods.WriteDetailRowsCompact(S, ReportType.FmtY, ReportType.FmtPr, Gr(GNum).BT.MRB.YCL(J), Gr(GNum).BT.NAlphas, Gr(GNum).BT.Alpha, StartNum, H)

                        If ReportSettings.PageLayout.CurrentPage + Ln > ReportSettings.PageLayout.PageLimit Then
                            Call RenderGroupHeader(ReportNumber, GNum, ReportType, Gr, RH, H)
                        End If
                    Next J
                    Call ReportPrinter.WriteBlankLine(H)

                    ' The second set reads BT.MRB.YPL(J) for the same X values and differs from
                    ' the first only in its leading text.
                    For J = 1 To Gr(GNum).BT.NXVals

                        S = StringTable.GetString(928749) & ReportSettings.Columns(ReportType.YVar) & StringTable.GetString(928736) & ReportSettings.Columns(ReportType.XVar) & StringTable.GetString(567839) & ValueFormatter.FormatValue(Gr(GNum).BT.XVals(J), ReportType.FmtX)
                        H.FirstSectionTitle = 1

                        Call RegressionMethods.WriteDetailRowsCompact(S, ReportType.FmtY, ReportType.FmtPr, Gr(GNum).BT.MRB.YPL(J), Gr(GNum).BT.NAlphas, Gr(GNum).BT.Alpha, StartNum, H)
                        If ReportSettings.PageLayout.CurrentPage + Ln > ReportSettings.PageLayout.PageLimit Then
                            Call RenderGroupHeader(ReportNumber, GNum, ReportType, Gr, RH, H)
                        End If

                    Next J
                    Call ReportPrinter.WriteBlankLine(H)

                    ' BT.Method 0 selects one method text and any other value selects the other.
                    ' CL_Type, the list index stored when the settings are read, chooses the
                    ' interval text the same way.
                    If Gr(GNum).BT.Method = 0 Then S = StringTable.GetString(842862) Else S = StringTable.GetString(57007)
                    If Gr(GNum).BT.CL_Type = 0 Then T1 = StringTable.GetString(147311) Else T1 = StringTable.GetString(928832)

                    ' The footer names the bootstrap method, the interval type and Nb.
                    S = StringTable.GetString(928853) & S & StringTable.GetString(928890) & T1 & StringTable.GetString(928943) & Gr(GNum).BT.Nb & StringTable.GetString(198807)
                    Call ReportPrinter.WriteCells(S, 0, H)
                    ' S and T1 are cleared after the footer so they carry no text out of this
                    ' case.
                    S = ""
                    T1 = ""

                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)
                ' Case 14 repeats the pairwise layout of case 12 once for each parameter, reading
                ' MCBBC(K, GN, PT) instead of MCXXC.
                Case 14
                    If ReportType.NGrps <= 1 Then Exit Select

                    NView = 0
                    ReportSettings.PageLayout.OutputWidth = 20

                    ' Same start rule as the pairwise table: the overall MCBBC(0, 0, PT) row
                    ' appears only with more than two groups.
                    If ReportType.NGrps > 2 Then
                        I = 0
                    Else
                        I = 1
                    End If

                    H.FirstSectionTitle = 1

                    ' PT runs over Gr(1).NumParms, so every group is assumed to have the same
                    ' number of parameters as the first.
                    For PT = 1 To Gr(1).NumParms
                        For K = I To ReportType.NGrps - 1
                            For GN = K + 1 To ReportType.NGrps
                                If NView = 0 Then
                                    NView = 1

                                    H.TitleRuler = RH(1)
                                    Call ReportPrinter.WriteTitleBlock(H)
                                    Call ReportPrinter.ApplyTabStops(RH(1), H)
                                    Call ReportPrinter.ApplyFormatting(H, 1, 1)

                                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(928988), 0, H)
                                    Call ReportPrinter.WriteBlankLine(H)

                                    Call ReportPrinter.SetRulerSixTabStops(RH(2), 7, 0.5, 2.1, 3.3, 4.4, 5.0, 6.3, 7.0, 0, 1, 1, 1, 1, 1, 1)
                                    Call ReportPrinter.ApplyTabStops(RH(2), H)
                                    Call ReportPrinter.WriteCells(StringTable.GetString(928181), 0, StringTable.GetString(796405), 0, StringTable.GetString(928295), 0, StringTable.GetString(928322), 0, H)
                                    ' The second caption row ends with a caption also used in case
                                    ' 3's summary, and its column takes MCCount.
                                    Call ReportPrinter.WriteCells(StringTable.GetString(928345), 0, StringTable.GetString(928194), 0, StringTable.GetString(845474), 0, StringTable.GetString(809744), 0, H)

                                    Call ReportPrinter.ApplyFormatting(H, 0, 0)
                                End If

                                ReDim B(7)
                                If K = 0 Then
                                    ' Forcing GN to NGrps ends the inner loop after the single
                                    ' overall row for this parameter. With 3 groups and 2
                                    ' parameters the section writes 8 rows.
                                    GN = ReportType.NGrps
                                    B(1) = StringTable.GetString(352854)
                                    ' For the overall row K is 0, so parameter names come from the
                                    ' combined fit Gr(0).
                                    B(2) = Gr(K).BName0(PT)
                                    B(3) = ValueFormatter.FormatValue(ReportType.MCBBC(0, 0, PT), ReportType.FmtPr)
                                    B(4) = ReportType.MCCount
                                Else
                                    B(1) = Gr(K).GroupLabel & StringTable.GetString(567973) & Gr(GN).GroupLabel
                                    ' Pair rows take the parameter name from the first group of
                                    ' the pair, Gr(K).
                                    B(2) = Gr(K).BName0(PT)
                                    B(3) = ValueFormatter.FormatValue(ReportType.MCBBC(K, GN, PT), ReportType.FmtPr)
                                    B(4) = ReportType.MCCount
                                End If

                                If Len(B(1)) > ReportType.SkipLineAfter Then
                                    Call ReportPrinter.WriteCells(B(1), 0, H)
                                    Call ReportPrinter.WriteCells("", 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                                Else
                                    Call ReportPrinter.WriteCells(B(1), 0, B(2), ReportType.Dbl, B(3), ReportType.Dbl, B(4), ReportType.Dbl, H)

                                End If

                                ' The header can restart anywhere within the three nested loops,
                                ' including between the rows of one parameter.
                                Call ReportPrinter.ResetIfLimitReached(NView)
                            Next GN
                        Next K
                    Next PT
                    Call ReportPrinter.WriteBlankLine(H)
                    Call ReportPrinter.WriteBlankLine(H)

            End Select

        End Sub

    End Class
End Namespace
