' Writes the per-row residual and influence listing of a regression report, in one of fourteen
' layouts chosen by CategoryCount. FillResidualRows first registers the section, sets
' _regression.ResidFlag and estimates the lines the section needs, and writes nothing when that
' estimate exceeds ReportSettings.MaxRows. It then loops over the used data rows, or over the X
' values for layouts 13 and 14. For each row it fills CurrentRow through RegressionMethods,
' formats the layout's columns with ValueFormatter and writes them to _document through
' ReportPrinter, writing headers through WriteRegressionReport whenever OutputLevel is 0. Layout
' notes follow when _regression.Notes is 1.
Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport4

        ''' <summary>
        ''' The method runs in three stages: the first Select Case sizes the section, the loop
        ''' computes and prints rows, and the tail writes notes. LagCount, OutputLevel, SampleCount,
        ''' CurrentRow and LabelArray are not declared here, so their values outlive this call. The
        ''' CategoryCount value must match one of the layouts below for anything to be sized or
        ''' printed.
        ''' </summary>
        Private Sub FillResidualRows()
            ' By default the loop runs once per used data row. Layouts 13 and 14 replace this
            ' count with _regression.NXVals further down, because they walk X values rather than
            ' data rows.
            LagCount = _regression.NRowsUsed

            'register the section and estimate the lines it needs
            Select Case CategoryCount
                ' Every case does the same three things: it calls AddSectionEntry with one number
                ' repeated in both first arguments, it sets a ResidFlag value, and it estimates
                ' OutputWidth as a base plus the row count plus Notes times a per-layout factor.
                ' For example, layout 1 with 40 used rows and Notes = 1 gives 5 + 40 + 1 * 3 = 48.
                Case 1
                    ReportPrinter.AddSectionEntry(18, 18, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 1
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 3
                Case 2
                    ReportPrinter.AddSectionEntry(19, 19, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 2
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 3
                Case 3
                    ReportPrinter.AddSectionEntry(17, 17, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 3
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 3
                Case 4
                    ReportPrinter.AddSectionEntry(15, 15, _sectionCount, _sectionLists)
                    ' Layout 4 uses a base of 4 and a factor of 9, so 40 rows with Notes = 1 give
                    ' 4 + 40 + 9 = 53. Here ResidFlag is assigned after the estimate rather than
                    ' before it.
                    ReportSettings.PageLayout.OutputWidth = 4 + _regression.NRowsUsed + _regression.Notes * 9
                    _regression.ResidFlag = 4
                Case 5
                    ReportPrinter.AddSectionEntry(20, 20, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 5
                    ' Layout 5 uses a base of 3 and a factor of 7. With 40 rows and Notes = 1 that
                    ' gives 3 + 40 + 7 = 50.
                    ReportSettings.PageLayout.OutputWidth = 3 + _regression.NRowsUsed + _regression.Notes * 7
                Case 6
                    ReportPrinter.AddSectionEntry(11, 11, _sectionCount, _sectionLists)
                    ' Layouts 6, 7, 8, 13 and 14 set ResidFlag to 0 rather than to their own
                    ' layout number.
                    _regression.ResidFlag = 0
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 6
                Case 7
                    ReportPrinter.AddSectionEntry(12, 12, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 0
                    ' Layout 7 has the largest factor, 12. With 40 rows and Notes = 1 that gives 4
                    ' + 40 + 12 = 56, and with Notes = 0 it gives 44.
                    ReportSettings.PageLayout.OutputWidth = 4 + _regression.NRowsUsed + _regression.Notes * 12
                Case 8
                    ReportPrinter.AddSectionEntry(14, 14, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 0
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 6
                Case 9
                    ReportPrinter.AddSectionEntry(22, 22, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 9
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 3
                Case 10
                    ReportPrinter.AddSectionEntry(23, 23, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 10
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 3
                Case 11
                    ' Layout 11 passes the same AddSectionEntry number as layout 10, but it uses a
                    ' note factor of 4.
                    ReportPrinter.AddSectionEntry(23, 23, _sectionCount, _sectionLists)
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 4
                    _regression.ResidFlag = 11
                Case 12
                    ReportPrinter.AddSectionEntry(54, 54, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 3
                    ' Layout 12 sets ResidFlag to 3 and uses the smallest note factor, 2.
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NRowsUsed + _regression.Notes * 2
                Case 13
                    ReportPrinter.AddSectionEntry(59, 59, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 0
                    ' For layouts 13 and 14 both the size estimate and the loop length come from
                    ' NXVals. As a result, the loop below visits each X value once and never reads
                    ' RowUsed.
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NXVals + _regression.Notes * 3
                    LagCount = _regression.NXVals
                Case 14
                    ReportPrinter.AddSectionEntry(60, 60, _sectionCount, _sectionLists)
                    _regression.ResidFlag = 0
                    ReportSettings.PageLayout.OutputWidth = 5 + _regression.NXVals + _regression.Notes * 3
                    LagCount = _regression.NXVals
            End Select

            ' When the estimate exceeds MaxRows, the method leaves here. The section entry and
            ' ResidFlag have already been set, but no rows, blank lines or notes are written. An
            ' estimate of 48 against MaxRows of 45 ends the method here. A CategoryCount outside 1
            ' to 14 matches no case above, so OutputWidth keeps its earlier value and LagCount
            ' stays at NRowsUsed.
            If ReportSettings.PageLayout.OutputWidth > ReportSettings.MaxRows Then
                Exit Sub
            End If

            ' OutputLevel 0 means the headers still have to be written. It is reset before the
            ' zero-count check, so a value left over from an earlier call cannot suppress the
            ' headers of this listing.
            OutputLevel = 0
            ' With no rows or X values to visit, the method returns before the blank line and the
            ' notes. In this case nothing at all is written to _document.
            If LagCount = 0 Then
                Exit Sub
            End If

            _document.FirstSectionTitle = 1

            ' SampleCount runs from 1. For data layouts it indexes _regression.RowUsed, and for
            ' layouts 13 and 14 it indexes _regression.XVals directly.
            For SampleCount = 1 To LagCount
                ' ProgressReporter.DoEvents is called on every hundredth iteration (100, 200, and
                ' so on) rather than on every row. This keeps the cost low on long listings.
                If SampleCount Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                'compute the values of the current row
                Select Case CategoryCount
                    ' X-value layouts build the row from XVals alone. YVector is set to the
                    ' sentinel -1.7E+308 before the diagnostics call. The print tests of layouts
                    ' 13 and 14 pass on that sentinel, so unless ComputeResidualDiagnostics
                    ' changes YVector, every X value is printed whatever AllRows holds.
                    Case 13, 14
                        CurrentRow.XValues = _regression.XVals(SampleCount)
                        CurrentRow.YVector = -1.7E+308
                        RegressionMethods.ComputeResidualDiagnostics(_regression, CurrentRow)
                    ' Case 15 copies the X value without computing diagnostics, and the output
                    ' Select below has no branch for 15.
                    Case 15
                        CurrentRow.XValues = _regression.XVals(SampleCount)
                    Case Else
                        ' The data row number is RowUsed(SampleCount) converted with CInt.
                        ' CurrentRow's X, Y, frequency and weight fields are passed in with the
                        ' regression's arrays and MeanVector. ComputeResidualDiagnostics then runs
                        ' on CurrentRow, so these two calls must stay in this order.
                        RegressionMethods.ReadCaseValues(CInt(_regression.RowUsed(SampleCount)), _regression.NInV, _regression.Vt, RowLabelsData, _regression.XV, _regression.YV, _regression.F_V, _regression.Wv, CurrentRow.XValues, CurrentRow.YVector, CurrentRow.CaseFrequency, CurrentRow.FrequencyWeights, MeanVector)
                        RegressionMethods.ComputeResidualDiagnostics(_regression, CurrentRow)
                End Select

                ' A new array with slots 0 to 8 is created for every row. Any cell that a layout
                ' fills only conditionally is therefore Nothing, never text left from the previous
                ' row. Examples are column 7 of layout 3, the weight columns of layout 12 and
                ' column 7 of layout 5. Slot 0 is never written.
                LabelArray = New Object(8) {}

                'format and write the row
                Select Case CategoryCount
                    ' Layouts 1 to 3 and 9 to 14 print a row when AllRows is 1 or when YVector
                    ' equals the sentinel. A row that fails this test writes nothing, but it still
                    ' reaches the PageLimit check after the Select.
                    Case 1
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            ' Headers are written just before the first printed row, and again
                            ' after each reset of OutputLevel. A listing whose rows are all
                            ' filtered out therefore gets no header at all.
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            ' The current page number stored here is what the PageLimit test after
                            ' the Select compares against. Until that test resets it to 0, the
                            ' headers are not repeated.
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            ' The first column holds the stored row number unformatted. The other
                            ' cells go through ValueFormatter with the regression's per-quantity
                            ' format settings.
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            ' The limit fields are converted with CDbl before formatting. Layout 2
                            ' fills the same three columns from IndividualLimits, and layout 11
                            ' fills them from BandLimits.
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.StdError), _regression.FmtSE)
                            LabelArray(6) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.Lower), _regression.FmtY)
                            LabelArray(7) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.Upper), _regression.FmtY)
                            ' This is the seven-cell form of WriteRow. Each cell is followed by
                            ' _regression.Dbl, and _document is the target.
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 2
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.StdError), _regression.FmtSE)
                            LabelArray(6) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.Lower), _regression.FmtY)
                            LabelArray(7) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.Upper), _regression.FmtY)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 3
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.Residual, _regression.FmtRes)
                            LabelArray(6) = ValueFormatter.FormatValue(CurrentRow.StdResidual, _regression.FmtStd)
                            ' Percent error, |Residual / YVector| * 100, is printed only when
                            ' YVector is farther from zero than ReportSettings.Epsilon and neither
                            ' value is the sentinel. For example, Residual 2 and YVector 40 give
                            ' 5. VB's And does not short-circuit, but the division sits inside the
                            ' If body, so it runs only after the whole test has passed.
                            If Math.Abs(CurrentRow.YVector) > ReportSettings.Epsilon And Not (CurrentRow.YVector = -1.7E+308) And Not (CurrentRow.Residual = -1.7E+308) Then
                                LabelArray(7) = ValueFormatter.FormatValue(Math.Abs(CurrentRow.Residual / CurrentRow.YVector) * 100, _regression.FmtPr)
                            End If
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 4
                        ' And binds tighter than Or, so a row prints when AllRows is 1, or when
                        ' |RStudent| > 2 and RStudent is not the sentinel. Layouts 4 to 8 share
                        ' this test, so with AllRows off they list only rows with large RStudent
                        ' values.
                        If _regression.AllRows = 1 Or Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.Residual, _regression.FmtRes)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.RStudent, _regression.FmtStd)
                            ' This is the same test as the row filter, so with AllRows off every
                            ' printed row gets string 193246 prefixed to its RStudent cell.
                            If Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                                LabelArray(4) = StringTable.GetString(193246) & LabelArray(4)
                            End If
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.State, _regression.FmtStd)
                            ' The 4 / SampleSize threshold on State is checked only when
                            ' SampleSize is above 1, which also keeps a zero SampleSize out of the
                            ' division. SampleSize 40 gives 0.1, so a State of 0.15 gets the
                            ' prefix. The State > -1.7E+308 term excludes the sentinel.
                            If _regression.SampleSize > 1 Then
                                If Math.Abs(CurrentRow.State) > 4 / _regression.SampleSize And CurrentRow.State > -1.7E+308 Then
                                    LabelArray(5) = StringTable.GetString(193246) & LabelArray(5)
                                End If
                            End If
                            LabelArray(6) = ValueFormatter.FormatValue(CurrentRow.CooksD, _regression.FmtStd)
                            ' A CooksD above 1 gets the same prefix as a large RStudent or State
                            ' value. The sentinel itself is excluded.
                            If Math.Abs(CurrentRow.CooksD) > 1 And Not (CurrentRow.CooksD = -1.7E+308) Then
                                LabelArray(6) = StringTable.GetString(193246) & LabelArray(6)
                            End If
                            LabelArray(7) = ValueFormatter.FormatValue(CurrentRow.StdErrResid, _regression.FmtSE)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 5
                        If _regression.AllRows = 1 Or Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            ' Layout 5 has no X column. It lists RStudent, Dffits, CooksD,
                            ' CovRatio and one or two DfBetas, and each is prefixed with string
                            ' 946729 when it passes its threshold. Sentinel values are never
                            ' tested against a threshold.
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.RStudent, _regression.FmtStd)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.Dffits, _regression.FmtStd)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.CooksD, _regression.FmtStd)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.CovRatio, _regression.FmtStd)
                            If CurrentRow.RStudent <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.RStudent) > 2 Then
                                    LabelArray(2) = StringTable.GetString(946729) & LabelArray(2)
                                End If
                            End If
                            If CurrentRow.Dffits <> -1.7E+308 Then
                                ' The Dffits threshold is 1 when SampleSize is below 30, and 2 /
                                ' Sqrt(1 / SampleSize) when it is 30 or more. For SampleSize 100
                                ' that is 2 / 0.1 = 20. The DfBetas columns below use the same two
                                ' thresholds.
                                If _regression.SampleSize < 30 Then
                                    If Math.Abs(CurrentRow.Dffits) > 1 Then
                                        LabelArray(3) = StringTable.GetString(946729) & LabelArray(3)
                                    End If
                                ElseIf Math.Abs(CurrentRow.Dffits) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                    LabelArray(3) = StringTable.GetString(946729) & LabelArray(3)
                                End If
                            End If
                            ' A CooksD above 0.5 gets 946729. Above 1 it also gets 193246
                            ' prepended in front of that, so a value of 1.2 carries both prefixes
                            ' with 193246 first. Layouts 7 and 8 mark CooksD the same way.
                            If CurrentRow.CooksD <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.CooksD) > 0.5 Then
                                    LabelArray(4) = StringTable.GetString(946729) & LabelArray(4)
                                End If
                                If Math.Abs(CurrentRow.CooksD) > 1 Then
                                    LabelArray(4) = StringTable.GetString(193246) & LabelArray(4)
                                End If
                            End If
                            If CurrentRow.CovRatio <> -1.7E+308 Then
                                ' By VB precedence this is 1 + (3 / SampleSize) * (2 - NoInt).
                                ' SampleSize 50 gives 1 + 0.06 * 2 = 1.12 with NoInt 0, and 1.06
                                ' with NoInt 1.
                                If Math.Abs(CurrentRow.CovRatio) > 1 + 3 / _regression.SampleSize * (1 + (1 - _regression.NoInt)) Then
                                    LabelArray(5) = StringTable.GetString(946729) & LabelArray(5)
                                End If
                            End If
                            ' With NoInt 0, DfBetas(0) and DfBetas(1) fill columns 6 and 7.
                            ' Otherwise only DfBetas(1) is shown, in column 6, and column 7 is
                            ' left as Nothing.
                            If _regression.NoInt = 0 Then
                                LabelArray(6) = ValueFormatter.FormatValue(CurrentRow.DfBetas(0), _regression.FmtStd)
                                LabelArray(7) = ValueFormatter.FormatValue(CurrentRow.DfBetas(1), _regression.FmtStd)
                                If CurrentRow.DfBetas(0) <> -1.7E+308 Then
                                    If _regression.SampleSize < 30 Then
                                        If Math.Abs(CurrentRow.DfBetas(0)) > 1 Then
                                            LabelArray(6) = StringTable.GetString(946729) & LabelArray(6)
                                        End If
                                    ElseIf Math.Abs(CurrentRow.DfBetas(0)) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                        LabelArray(6) = StringTable.GetString(946729) & LabelArray(6)
                                    End If
                                End If
                                If CurrentRow.DfBetas(1) <> -1.7E+308 Then
                                    If _regression.SampleSize < 30 Then
                                        If Math.Abs(CurrentRow.DfBetas(1)) > 1 Then
                                            LabelArray(7) = StringTable.GetString(946729) & LabelArray(7)
                                        End If
                                    ElseIf Math.Abs(CurrentRow.DfBetas(1)) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                        LabelArray(7) = StringTable.GetString(946729) & LabelArray(7)
                                    End If
                                End If
                            Else
                                LabelArray(6) = ValueFormatter.FormatValue(CurrentRow.DfBetas(1), _regression.FmtStd)
                                If CurrentRow.DfBetas(1) <> -1.7E+308 Then
                                    If _regression.SampleSize < 30 Then
                                        If Math.Abs(CurrentRow.DfBetas(1)) > 1 Then
                                            LabelArray(6) = StringTable.GetString(946729) & LabelArray(6)
                                        End If
                                    ElseIf Math.Abs(CurrentRow.DfBetas(1)) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                        LabelArray(6) = StringTable.GetString(946729) & LabelArray(6)
                                    End If
                                End If
                            End If
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 6
                        If _regression.AllRows = 1 Or Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.Residual, _regression.FmtRes)
                            ' Each value column is followed by a FormatBar cell built from the
                            ' absolute value, the regression's maximum for that measure and the
                            ' width 15. A value's sign therefore shows only in its numeric cell.
                            LabelArray(4) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.Residual), _regression.MaxResid, 15)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.StdResidual, _regression.FmtStd)
                            LabelArray(6) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.StdResidual), _regression.MaxStdResid, 15)
                            LabelArray(7) = ValueFormatter.FormatValue(CurrentRow.RStudent, _regression.FmtStd)
                            LabelArray(8) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.RStudent), _regression.MaxRstudent, 15)
                            If CurrentRow.RStudent <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.RStudent) > 2 Then
                                    LabelArray(7) = StringTable.GetString(946729) & LabelArray(7)
                                End If
                            End If
                            ' This is the eight-cell form of WriteRow, which also carries the bar
                            ' in slot 8. Cells 2 and 3 are followed by 0 instead of
                            ' _regression.Dbl.
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), 0, LabelArray(3), 0, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, LabelArray(8), _regression.Dbl, _document)
                        End If

                    Case 7
                        If _regression.AllRows = 1 Or Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.Dffits, _regression.FmtStd)
                            LabelArray(4) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.Dffits), _regression.MaxDffits, 15)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.CooksD, _regression.FmtStd)
                            LabelArray(6) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.CooksD), _regression.MaxCooksD, 15)
                            ' Layout 7 lists only DfBetas(1), whatever NoInt holds, unlike layout
                            ' 5.
                            LabelArray(7) = ValueFormatter.FormatValue(CurrentRow.DfBetas(1), _regression.FmtStd)
                            LabelArray(8) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.DfBetas(1)), _regression.MaxDFBeta, 15)
                            If CurrentRow.Dffits <> -1.7E+308 Then
                                If _regression.SampleSize < 30 Then
                                    If Math.Abs(CurrentRow.Dffits) > 1 Then
                                        LabelArray(3) = StringTable.GetString(946729) & LabelArray(3)
                                    End If
                                ElseIf Math.Abs(CurrentRow.Dffits) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                    LabelArray(3) = StringTable.GetString(946729) & LabelArray(3)
                                End If
                            End If
                            ' CooksD is marked with both thresholds here, exactly as in layout 5.
                            If CurrentRow.CooksD <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.CooksD) > 0.5 Then
                                    LabelArray(5) = StringTable.GetString(946729) & LabelArray(5)
                                End If
                                If Math.Abs(CurrentRow.CooksD) > 1 Then
                                    LabelArray(5) = StringTable.GetString(193246) & LabelArray(5)
                                End If
                            End If
                            If CurrentRow.DfBetas(1) <> -1.7E+308 Then
                                If _regression.SampleSize < 30 Then
                                    If Math.Abs(CurrentRow.DfBetas(1)) > 1 Then
                                        LabelArray(7) = StringTable.GetString(946729) & LabelArray(7)
                                    End If
                                ElseIf Math.Abs(CurrentRow.DfBetas(1)) > 2 / Math.Sqrt(1 / _regression.SampleSize) Then
                                    LabelArray(7) = StringTable.GetString(946729) & LabelArray(7)
                                End If
                            End If
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), 0, LabelArray(3), 0, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, LabelArray(8), _regression.Dbl, _document)
                        End If

                    Case 8
                        If _regression.AllRows = 1 Or Math.Abs(CurrentRow.RStudent) > 2 And Not (CurrentRow.RStudent = -1.7E+308) Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.RStudent, _regression.FmtStd)
                            LabelArray(4) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.RStudent), _regression.MaxRstudent, 15)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.CooksD, _regression.FmtStd)
                            LabelArray(6) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.CooksD), _regression.MaxCooksD, 15)
                            ' State is shown here with a bar scaled against MaxHat but with no
                            ' threshold prefix, unlike layout 4.
                            LabelArray(7) = ValueFormatter.FormatValue(CurrentRow.State, _regression.FmtStd)
                            LabelArray(8) = ValueFormatter.FormatBar(Math.Abs(CurrentRow.State), _regression.MaxHat, 15)
                            If CurrentRow.CooksD <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.CooksD) > 0.5 Then
                                    LabelArray(5) = StringTable.GetString(946729) & LabelArray(5)
                                End If
                                If Math.Abs(CurrentRow.CooksD) > 1 Then
                                    LabelArray(5) = StringTable.GetString(193246) & LabelArray(5)
                                End If
                            End If
                            ' The RStudent prefix is added after the CooksD prefixes. Each one
                            ' changes only its own cell, so the order does not affect the output.
                            If CurrentRow.RStudent <> -1.7E+308 Then
                                If Math.Abs(CurrentRow.RStudent) > 2 Then
                                    LabelArray(3) = StringTable.GetString(946729) & LabelArray(3)
                                End If
                            End If
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), 0, LabelArray(3), 0, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, LabelArray(8), _regression.Dbl, _document)
                        End If

                    Case 9
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            ' Layouts 9 and 10 print Y before X, followed by PredictedX, all with
                            ' FmtX except the Y cell.
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.PredictedX, _regression.FmtX)
                            ' The StdError field of InverseMeanLimits is overwritten with XValues
                            ' - PredictedX before printing, or with the sentinel when either value
                            ' is the sentinel. For example, X 12.5 and predicted 12.1 put 0.4 in
                            ' column 5. The change stays in CurrentRow, and column 5 is formatted
                            ' with FmtX rather than FmtSE.
                            If Not (CurrentRow.XValues = -1.7E+308) And Not (CurrentRow.PredictedX = -1.7E+308) Then
                                CurrentRow.InverseMeanLimits.StdError = CurrentRow.XValues - CurrentRow.PredictedX
                            Else
                                CurrentRow.InverseMeanLimits.StdError = -1.7E+308
                            End If
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseMeanLimits.StdError), _regression.FmtX)
                            LabelArray(6) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseMeanLimits.Lower), _regression.FmtX)
                            LabelArray(7) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseMeanLimits.Upper), _regression.FmtX)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 10
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.PredictedX, _regression.FmtX)
                            If Not (CurrentRow.XValues = -1.7E+308) And Not (CurrentRow.PredictedX = -1.7E+308) Then
                                ' Layout 10 applies the same overwrite to InverseIndividualLimits.
                                ' It prints that structure's Lower and Upper values in columns 6
                                ' and 7.
                                CurrentRow.InverseIndividualLimits.StdError = CurrentRow.XValues - CurrentRow.PredictedX
                            Else
                                CurrentRow.InverseIndividualLimits.StdError = -1.7E+308
                            End If
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseIndividualLimits.StdError), _regression.FmtX)
                            LabelArray(6) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseIndividualLimits.Lower), _regression.FmtX)
                            LabelArray(7) = ValueFormatter.FormatValue(CDbl(CurrentRow.InverseIndividualLimits.Upper), _regression.FmtX)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 11
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            ' Layout 11 uses the column set of layouts 1 and 2, with the limits
                            ' taken from BandLimits.
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.BandLimits.StdError), _regression.FmtSE)
                            LabelArray(6) = ValueFormatter.FormatValue(CDbl(CurrentRow.BandLimits.Lower), _regression.FmtY)
                            LabelArray(7) = ValueFormatter.FormatValue(CDbl(CurrentRow.BandLimits.Upper), _regression.FmtY)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 12
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            LabelArray(1) = _regression.RowUsed(SampleCount)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(3) = ValueFormatter.FormatValue(CurrentRow.YVector, _regression.FmtY)
                            LabelArray(4) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            LabelArray(5) = ValueFormatter.FormatValue(CurrentRow.Residual, _regression.FmtRes)
                            ' VariableIndex tracks the next free column. The weight column comes
                            ' before the frequency column, and each is added only when WP or FP is
                            ' above 0. With WP = 0 and FP > 0, the frequency lands in column 6 and
                            ' column 7 stays Nothing. Both columns are formatted with FmtRes.
                            VariableIndex = 5
                            If _regression.WP > 0 Then
                                VariableIndex = VariableIndex + 1
                                LabelArray(VariableIndex) = ValueFormatter.FormatValue(CurrentRow.FrequencyWeights, _regression.FmtRes)
                            End If
                            If _regression.FP > 0 Then
                                VariableIndex = VariableIndex + 1
                                LabelArray(VariableIndex) = ValueFormatter.FormatValue(CurrentRow.CaseFrequency, _regression.FmtRes)
                            End If
                            ' A single seven-cell call serves every combination of WP and FP.
                            ' Columns not filled above are passed as Nothing.
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, LabelArray(6), _regression.Dbl, LabelArray(7), _regression.Dbl, _document)
                        End If

                    Case 13
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            ' Cases 13 and 14 have no row-number column. They print five columns
                            ' through the five-cell form of WriteRow.
                            LabelArray(1) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            LabelArray(3) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.StdError), _regression.FmtSE)
                            LabelArray(4) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.Lower), _regression.FmtY)
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.MeanLimits.Upper), _regression.FmtY)
                            ' The five-cell form of WriteRow passes only slots 1 to 5, so slots 6
                            ' to 8 of the fresh array are never read.
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, _document)
                        End If

                    Case 14
                        If _regression.AllRows = 1 Or CurrentRow.YVector = -1.7E+308 Then
                            If OutputLevel = 0 Then
                                RegressionMethods.WriteRegressionReport(1, CategoryCount, _regression, _rulers, _document, CategoryLabels)
                            End If
                            OutputLevel = ReportSettings.PageLayout.CurrentPage
                            ' Layout 14 mirrors layout 13, with the three limit columns taken from
                            ' IndividualLimits instead of MeanLimits.
                            LabelArray(1) = ValueFormatter.FormatValue(CurrentRow.XValues, _regression.FmtX)
                            LabelArray(2) = ValueFormatter.FormatValue(CurrentRow.SelectedItem, _regression.FmtY)
                            LabelArray(3) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.StdError), _regression.FmtSE)
                            LabelArray(4) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.Lower), _regression.FmtY)
                            LabelArray(5) = ValueFormatter.FormatValue(CDbl(CurrentRow.IndividualLimits.Upper), _regression.FmtY)
                            ReportPrinter.WriteRow(LabelArray(1), _regression.Dbl, LabelArray(2), _regression.Dbl, LabelArray(3), _regression.Dbl, LabelArray(4), _regression.Dbl, LabelArray(5), _regression.Dbl, _document)
                        End If
                End Select

                ' Clearing OutputLevel when the page reaches PageLimit makes the next listed row
                ' write the headers again. The comparison with LagCount also clears it on the
                ' last row of the loop.
                If OutputLevel = ReportSettings.PageLayout.PageLimit Or SampleCount = LagCount Then
                    ' A skipped row leaves OutputLevel at the page of the last printed row, so the
                    ' PageLimit test still applies to it. The reset after the final row leaves
                    ' OutputLevel at 0 when the method ends.
                    OutputLevel = 0
                End If
            Next

            ' One blank line closes the table, even when every row was filtered out by the print
            ' test.
            ReportPrinter.WriteBlankLine(_document)

            'notes
            If _regression.Notes = 1 Then
                ' Notes are written only when Notes is exactly 1, and the OutputWidth estimate
                ' above counted their lines. Layouts 1 to 12 pass their own number to
                ' WriteReportSection. Layouts 13 and 14 pass 1 and 2, matching the mean and
                ' individual limit columns they share with layouts 1 and 2.
                Select Case CategoryCount
                    Case 1 To 12
                        RegressionMethods.WriteReportSection(CategoryCount, _document)
                    Case 13
                        RegressionMethods.WriteReportSection(1, _document)
                    Case 14
                        RegressionMethods.WriteReportSection(2, _document)
                End Select
                ' A second blank line follows the notes only when notes were written.
                ReportPrinter.WriteBlankLine(_document)
            End If
        End Sub

    End Class
End Namespace
