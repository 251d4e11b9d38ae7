' Writes one diagnostic table of a fitted model's report, one row per observation. The model type
' decides the section entry, the output width, which columns are filled and which rows are
' printed. Each step is mapped through Parameters2.frequencies to a slot of _observations, whose
' values fill _rowValues for ReportPrinter.WriteRow. BuildReport runs before the first printed row
' and again after each page limit. Rounding keeps the model type between calls, and
' WriteSectionBreaks closes the table.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport


    Private Sub WriteDiagnosticRows()
        Dim i1, j1 As Integer
        ' Each case sets i1 and j1 to the same section number before AddSectionEntry; types 7 and
        ' 14 to 16 share section 15, and a type not listed, such as 11, adds no entry and leaves
        ' the width as it was.
        Select Case Parameters2.ModelType
            Case 1
                ' The row limit is checked against this report's row count before anything is
                ' written.
                If Parameters2.Summary.Total > ReportSettings.MaxRows Then Exit Sub
                ' Width is 7 plus the row count, for example 120 rows give 127. Types 3, 6 and 16 use
                ' the YMissing count instead, because they print only those rows.
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                i1 = 8
                j1 = 8
                ReportPrinter.AddSectionEntry(i1, j1, Segment, Sections)
            Case 2
                ' Only type 1 checks MaxRows and returns early; this and the other types write the
                ' table whatever its size.
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 9
                i1 = 9
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 3
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.YMissing
                j1 = 10
                i1 = 10
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 4
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 12
                i1 = 12
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 5
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 13
                i1 = 13
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 6
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.YMissing
                j1 = 14
                i1 = 14
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 7
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 15
                i1 = 15
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 8
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 16
                i1 = 16
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 9
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 17
                i1 = 17
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 10
                ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                j1 = 18
                i1 = 18
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
            Case 14 To 16
                ' Type 16 prints only YMissing rows, so its width uses that count, while 14 and 15
                ' print from the full count.
                If Parameters2.ModelType = 16 Then
                    ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.YMissing
                Else
                    ReportSettings.PageLayout.OutputWidth = 7 + Parameters2.Summary.Total
                End If
                j1 = 15
                i1 = 15
                ReportPrinter.AddSectionEntry(j1, i1, Segment, Sections)
        End Select

        ' Lag counts rows printed since the last BuildReport; starting at 0 makes the first
        ' printed row call it.
        Lag = 0
        ' Rounding still holds the type from the previous call here, so FirstSectionTitle is reset
        ' only when the model type changes between tables.
        If Parameters2.ModelType <> Rounding Then
            HeTestKind.FirstSectionTitle = 1
        End If
        Rounding = Parameters2.ModelType


        For [Step] = 1 To Parameters2.Summary.Total
            ' Yields to ProgressReporter.DoEvents on steps 50, 100, 150 and so on, not on every
            ' row.
            If [Step] Mod 50 = 0 Then
                ProgressReporter.DoEvents()
            End If

            Fold = Parameters2.frequencies([Step])

            ' A frequency of 0 or less means the step has no observation, so no row is built or
            ' printed for it.
            If Fold > 0 Then

                ' A fresh array per row keeps values from the previous row out of unfilled slots;
                ' index 0 is never printed, and slots 1 to 8 map to the eight WriteRow columns.
                _rowValues = New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
                _rowValues(1) = [Step]
                If Parameters2.flags([Step]) = 0 Then
                    _rowValues(1) &= StringTable.GetString(352845)
                End If
                ' Iteration becomes 1 only for a row whose observed category differs from its
                ' predicted group, and types 2, 5 and 15 later print just those rows.
                Iteration = 0
                With _observations(Fold)
                    ' A CI(0) of 0 means no observed category, which leaves slot 2 empty and never
                    ' marks the row.
                    If .CI(0) > 0 Then
                        _rowValues(2) = Parameters2.ReportData.Cat(0).C(.CI(0))
                        If .CI(0) <> .PredGroup Then
                            _rowValues(1) &= StringTable.GetString(193246)
                            Iteration = 1
                        End If
                    End If
                    If .PredGroup > 0 Then
                        Select Case Parameters2.ModelType
                            Case 1 To 3
                                _rowValues(3) = Parameters2.ReportData.Cat(0).C(.PredGroup)
                                _rowValues(4) = ValueFormatter.FormatValue(.Pred(.PredGroup).Value, SubtitleText)
                                ' Lower and upper bounds are filled only for two groups; otherwise
                                ' slots 5 and 6 stay Nothing.
                                If Parameters2.GroupCount = 2 Then
                                    _rowValues(5) = ValueFormatter.FormatValue(.Pred(.PredGroup).Lower, SubtitleText)
                                    _rowValues(6) = ValueFormatter.FormatValue(.Pred(.PredGroup).Upper, SubtitleText)
                                End If
                            Case 4 To 6
                                ' Values go into slots 3 upward, one per group from BottomMargin
                                ' to Penalty, so the range can span at most six groups before
                                ' passing slot 8.
                                PageSize = 2
                                For IterationCount = BottomMargin To Penalty
                                    PageSize += 1
                                    _rowValues(PageSize) = ValueFormatter.FormatValue(.Pred(IterationCount).Value, SubtitleText)
                                Next
                            Case 14 To 16
                                PageSize = 2
                                For IterationCount = BottomMargin To Penalty
                                    PageSize += 1
                                    If .CI(0) = IterationCount Then
                                        ' The value shown is the indicator minus the prediction,
                                        ' for example observed group 2 with prediction 0.7 for
                                        ' group 2 gives 0.3, and 0.3 for group 1 gives -0.3.
                                        Median = 1.0#
                                    Else
                                        Median = 0.0#
                                    End If
                                    _rowValues(PageSize) = ValueFormatter.FormatValue(Median - .Pred(IterationCount).Value, SubtitleText)
                                Next
                            Case 7
                                _rowValues(3) = ValueFormatter.FormatValue(.ResidP, SubtitleText)
                                ' Each value is followed by a bar of width 15 built from its
                                ' absolute value against the matching MinMax range.
                                _rowValues(4) = ValueFormatter.FormatBar(System.Math.Abs(.ResidP), Parameters2.ResidPMinMax, 15)
                                _rowValues(5) = ValueFormatter.FormatValue(.ResidD, SubtitleText)
                                _rowValues(6) = ValueFormatter.FormatBar(System.Math.Abs(.ResidD), Parameters2.ResidDMinMax, 15)

                                'Hat
                                Scale = 0.0#
                                ' Keeps the largest Hat over all groups; starting from 0 means
                                ' all-negative values show as 0.
                                For IterationCount = 1 To Parameters2.GroupCount
                                    If .Hat(IterationCount) > Scale Then _
                                    Scale = .Hat(IterationCount)
                                Next
                                _rowValues(7) = ValueFormatter.FormatValue(Scale, SubtitleText)
                                _rowValues(8) = ValueFormatter.FormatBar(System.Math.Abs(Scale), Parameters2.HatMinMax, 15)

                            Case 8 'DFBeta
                                ' Each coefficient fills a value and bar pair, slots 3 and 4, then
                                ' 5 and 6, then 7 and 8, so at most three coefficients fit; the
                                ' value is formatted with YLabel instead of SubtitleText.
                                PageSize = 1
                                For IterationCount = RightMargin To Mode
                                    PageSize += 2
                                    _rowValues(PageSize) = ValueFormatter.FormatValue(.DFBeta(MaxRows, IterationCount), YLabel)
                                    _rowValues(PageSize + 1) = ValueFormatter.FormatBar(System.Math.Abs(.DFBeta(MaxRows, IterationCount)), Parameters2.DFBetaMinMax(IterationCount), 15)
                                Next

                            Case 9 'Covariate Pattern 
                                ' Rows without an observed category keep slots 3 to 8 empty.
                                If .CI(0) > 0 Then
                                    _rowValues(3) = ValueFormatter.FormatValue(.Hat(MaxRows), SubtitleText)
                                    _rowValues(4) = ValueFormatter.FormatBar(System.Math.Abs(.Hat(MaxRows)), Parameters2.HatMinMax, 15)
                                    _rowValues(5) = ValueFormatter.FormatValue(.DFC(MaxRows), SubtitleText)
                                    _rowValues(6) = ValueFormatter.FormatBar(System.Math.Abs(.DFC(MaxRows)), Parameters2.DFCMinMax, 15)
                                    _rowValues(7) = ValueFormatter.FormatValue(.DFCBar(MaxRows), SubtitleText)
                                    _rowValues(8) = ValueFormatter.FormatBar(System.Math.Abs(.DFCBar(MaxRows)), Parameters2.DFCBarMinMax, 15)
                                End If

                            Case 10 'Goodness of fit 

                                ' As for type 9, these columns are filled only when an observed
                                ' category exists.
                                If .CI(0) > 0 Then
                                    _rowValues(3) = ValueFormatter.FormatValue(.Hat(MaxRows), SubtitleText)
                                    _rowValues(4) = ValueFormatter.FormatBar(System.Math.Abs(.Hat(MaxRows)), Parameters2.HatMinMax, 15)
                                    _rowValues(5) = ValueFormatter.FormatValue(.DFDev(MaxRows), SubtitleText)
                                    _rowValues(6) = ValueFormatter.FormatBar(System.Math.Abs(.DFDev(MaxRows)), Parameters2.DFDevMinMax, 15)
                                    _rowValues(7) = ValueFormatter.FormatValue(.DFChi2(MaxRows), SubtitleText)
                                    _rowValues(8) = ValueFormatter.FormatBar(System.Math.Abs(.DFChi2(MaxRows)), Parameters2.DFChi2MinMax, 15)
                                End If
                        End Select
                    End If

                End With

                Select Case Parameters2.ModelType
                    ' ColumnIndex 1 prints the row; types 1, 4, 7, 8, 9, 10 and 14 print every row
                    ' with a frequency.
                    Case 1, 4, 7, 8, 9, 10, 14
                        ColumnIndex = 1
                    Case 2, 5, 15
                        ColumnIndex = Iteration
                    Case 3, 6, 16
                        ' Types 3, 6 and 16 print only observations with YMissing equal to 1,
                        ' matching the width set from the YMissing count.
                        If _observations(Fold).YMissing = 1 Then
                            ColumnIndex = 1
                        Else
                            ColumnIndex = 0
                        End If
                End Select
                If ColumnIndex = 1 Then
                    ' BuildReport runs before the first printed row and after each reset of Lag,
                    ' so an empty table never calls it.
                    If Lag = 0 Then
                        BuildReport()
                    End If
                    ReportPrinter.WriteRow(_rowValues(1), Alignment, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), Alignment, _rowValues(5), Alignment, _rowValues(6), Alignment, _rowValues(7), Alignment, _rowValues(8), Alignment, HeTestKind)

                    Lag = Lag + 1
                    ' Once the page reaches PageLimit, Lag returns to 0 and the next printed row
                    ' calls BuildReport again.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                        Lag = 0
                    End If
                End If
            End If
        Next

        ' Section breaks are written after the loop even when no row was printed.
        ReportPrinter.WriteSectionBreaks(HeTestKind)
    End Sub
End Class
End Namespace
