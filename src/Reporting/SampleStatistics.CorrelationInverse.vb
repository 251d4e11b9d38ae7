Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics

    Private Sub InvertCorrelationMatrix()
        'This routine sweeps the matrix pivot by pivot. Pivots whose absolute size falls below
        'Tolerance are not swept; their rows and columns are set to zero instead.
        'Solution matrix is returned in InverseMatrix(,). _itemCount is the
        'dimension of the matrix.
        DeterminantMinusOne = ReportedDeterminant - 1.0#
        For RowIndex = 1 To _itemCount
            For ColumnIndex = 1 To _itemCount
                If InverseMode = 1 Then
                    InverseMatrix(RowIndex, ColumnIndex) = CovarianceMatrix(RowIndex, ColumnIndex)
                Else
                    ' Dividing by ReportedDeterminant - 1 needs that value to differ from 1. At
                    ' exactly 1, Double division gives infinities or NaN rather than an exception.
                    InverseMatrix(RowIndex, ColumnIndex) = CorrelationMatrix(RowIndex, ColumnIndex) / DeterminantMinusOne
                End If
            Next
        Next
        For Setting12 = 1 To _itemCount
            ' In mode 2 only factors whose raw value is present (not the -1.7E+308 missing marker)
            ' are swept. The entries that link a missing factor to the swept ones then hold the
            ' regression weights that SolveRow reads.
            If _rawValues(Factors(Setting12).Var.VarNo) <> -1.7E+308 Or InverseMode = 1 Then
                If Abs(InverseMatrix(Setting12, Setting12)) > Tolerance Then
                    PivotValue = InverseMatrix(Setting12, Setting12)
                    ' Negating the reciprocal gives the pivot the sign convention of the sweep, so
                    ' the diagonal of a swept factor becomes -1/pivot.
                    InverseMatrix(Setting12, Setting12) = -1.0# / InverseMatrix(Setting12, Setting12)
                    For Setting11 = 1 To _itemCount
                        If (Setting11 <> Setting12) Then
                            ' Only the column entry is computed and then mirrored into the row, so
                            ' the matrix must be symmetric on entry.
                            InverseMatrix(Setting11, Setting12) = InverseMatrix(Setting11, Setting12) / PivotValue
                            InverseMatrix(Setting12, Setting11) = InverseMatrix(Setting11, Setting12)
                        End If
                    Next

                    For Setting11 = 1 To _itemCount
                        If (Setting11 <> Setting12) Then
                            For Setting10 = 1 To _itemCount
                                If (Setting10 <> Setting12) Then
                                    ' Both factors here were already divided by PivotValue, so
                                    ' multiplying by it gives a_ik*a_kj/pivot. For example,
                                    ' a_ik=2, a_kj=6 and pivot 4 become 0.5*1.5*4 = 3 = 2*6/4.
                                    InverseMatrix(Setting11, Setting10) = InverseMatrix(Setting11, Setting10) - InverseMatrix(Setting11, Setting12) * InverseMatrix(Setting12, Setting10) * PivotValue
                                End If
                            Next
                        End If
                    Next
                Else
                    ' A pivot at or below Tolerance zeroes its whole row and column, including the
                    ' diagonal, so that factor adds nothing to later estimates.
                    For LoopIndex = 1 To _itemCount
                        InverseMatrix(LoopIndex, Setting12) = 0#
                        InverseMatrix(Setting12, LoopIndex) = 0#
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub SolveRow()
        Select Case TitleStyle
            Case Is = 1
                Estimates(VarIndex) = Vector03(VarIndex)
                Exit Select
            Case Is = 2
                If Setting14 = 0 Then 'on the first call,
                    'perform the sweep and set Setting14 to 1.
                    Setting14 = 1
                    ' The sweep runs once while Setting14 is 0. Later calls reuse InverseMatrix,
                    ' so Setting14 must be reset if raw values or matrices change.
                    InvertCorrelationMatrix()
                End If
                'Test whether the raw value of factor VarIndex is missing.
                If _rawValues(Factors(VarIndex).Var.VarNo) = -1.7E+308 Then
                    ' The estimate is the base value plus weighted deviations of present factors.
                    ' For example, base 10, weight 0.5, estimate 14 and base 12 give 10 + 0.5*2 =
                    ' 11.
                    Measure34 = Vector03(VarIndex)
                    Measure33 = 0.0#
                    For ColumnIndex = 1 To _itemCount
                        If _rawValues(Factors(ColumnIndex).Var.VarNo) <> -1.7E+308 Then
                            Measure32 = InverseMatrix(ColumnIndex, VarIndex)
                            ' Estimates of present factors are read here, so they must be filled
                            ' before this call.
                            Measure33 = Measure33 + Measure32 * Estimates(ColumnIndex)
                            Measure34 = Measure34 - Measure32 * Vector03(ColumnIndex)
                        End If
                    Next
                    'Combine the adjusted value with the weighted estimates.
                    Estimates(VarIndex) = Measure34 + Measure33
                End If
        End Select

        ' Snapping to a stored value happens only when RankMatrix(VarIndex, 0) is positive.
        If TitleStyle > 0 And RankMatrix(VarIndex, 0) > 0 Then
            Measure31 = 1.7E+308
            Setting09 = 0

            ' Search the column of ValueMatrix that has the minimum absolute difference
            ' from Estimates(VarIndex) and use it as the estimate.
            For _columnIndex = 1 To PageCount
                Measure45 = Abs(Estimates(VarIndex) - ValueMatrix(VarIndex, _columnIndex))
                ' A strict comparison keeps the first column on ties. NaN differences never win,
                ' so Setting09 can stay 0 and the estimate is left unchanged.
                If Measure45 < Measure31 Then
                    Measure31 = Measure45
                    Setting09 = _columnIndex
                End If
            Next
            If Setting09 > 0 Then
                Estimates(VarIndex) = ValueMatrix(VarIndex, Setting09)
            End If
        End If
    End Sub

    Private Sub PrepareMatrix()
        ' Scale CovarianceMatrix() by (Measure41 - 1) and copy it symmetrically into CorrelationMatrix().
        DeterminantMinusOne = Measure41 - 1.0#
        For RowIndex = 1 To _itemCount
            For ColumnIndex = 1 To _itemCount
               ' This scales CovarianceMatrix in place, so calling it twice divides twice. A
               ' Measure41 of 1 makes the divisor zero.
               CovarianceMatrix(RowIndex, ColumnIndex) = CovarianceMatrix(RowIndex, ColumnIndex) / DeterminantMinusOne
            Next
        Next
        ProgressReporter.DoEvents()

        For RowIndex = 1 To _itemCount
            ' Only the lower triangle is read and mirrored, so the upper triangle of
            ' CovarianceMatrix is ignored.
            For ColumnIndex = 1 To RowIndex
                CorrelationMatrix(RowIndex, ColumnIndex) = CovarianceMatrix(RowIndex, ColumnIndex)
                CorrelationMatrix(ColumnIndex, RowIndex) = CorrelationMatrix(RowIndex, ColumnIndex)
            Next
        Next
    End Sub

    Private Sub WriteOrderTableHeader()

        'Titles for the summary (or first) level results
        ReportTable.TitleRuler = Rulers(6)

        'Refresh
        ProgressReporter.DoEvents()

        'Bold font for main title
        ReportPrinter.WriteTitleBlock(ReportTable)
        'Main title
        ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
        'Normal font for subtitle
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        'Sub title
        ReportPrinter.WriteSectionTitle(_labels(10), 0, ReportTable)
        'Bold font for table title
        ReportPrinter.ApplyTabStops(Rulers(10), ReportTable)
        'Normal font for following lines
        ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
        ' Table Top line
        ReportPrinter.WriteCells("", 0, "", 0, _labels(11), 0, ReportTable)
        ' Table Second or title line
        ReportPrinter.WriteCells(_labels(12), 0, "", 0, _labels(14), 0, _labels(15), 0, ReportTable)
        ' Table Third line
        ReportPrinter.WriteCells(_labels(13), 0, _labels(18), 0, _labels(17), 0, _labels(16), 0, ReportTable)
        ReportPrinter.ApplyFormatting(ReportTable, 0, 0)

        'Reset generated title line counter.
        NeedsNewSection = 0
    End Sub

    Private Sub ProcessSections()
        'Return if SectionCount equals 0
        If SectionCount = 0 Then Exit Sub

        ReportPrinter.AddSectionEntry(10, 10, LayoutId, SectionLists)
        ' There are 2+SectionCount displayed columns.

        ReportSettings.PageLayout.OutputWidth = 2 + SectionCount

        'Initialize NeedsNewSection to 1. This serves to initiate title row at the first pass.
        NeedsNewSection = 1
        'Set left title to True = 1
        ReportTable.FirstSectionTitle = 1

        'Start a loop over every order, from 0 to SectionCount.
        For Setting17 = 0 To SectionCount
            'Generate title lines if necessary (NeedsNewSection=1). NeedsNewSection can be reset to 1
            'during the last iteration.
            If NeedsNewSection = 1 Then
                ' This clears NeedsNewSection, so titles repeat only after a full page.
                WriteOrderTableHeader()
            End If
            ' Dimension array Extras() and write the row values to it.
            ReDim Extras(4)
            Extras(1) = Setting17 '(order)
            If SectionCount > 0 Then
                '  Also write the index, the value, and its percentage change from the previous order.
                If Setting17 > 0 Then
                    ' Percent change from the previous order, for example 100 to 110 gives 10. A
                    ' previous value of 0 yields infinity or NaN.
                    Measure30 = (Vector01(Setting17) / Vector01(Setting17 - 1) - 1) * 100.0#
                Else
                    Measure30 = 0.0#
                End If
                Extras(2) = IndexVector06(Setting17)
                Extras(3) = ValueFormatter.FormatValue(Vector01(Setting17), StringTable.GetString(894553))
                Extras(4) = ValueFormatter.FormatValue(Measure30, StringTable.GetString(894086))
            End If
            ReportPrinter.WriteCells(Extras(1), 0, Extras(2), ColumnOffset, Extras(3), ColumnOffset, Extras(4), ColumnOffset, ReportTable)

            ' When the page is full, generate a new title.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ' The flag is set after the row is written, so the new title precedes the next
                ' row.
                NeedsNewSection = 1
            End If

            'End of order loop.
        Next Setting17

        'Maintain 1 blank line to separate child results from parent results.
        ReportPrinter.WriteBlankLine(ReportTable)

    End Sub
End Class
End Namespace
