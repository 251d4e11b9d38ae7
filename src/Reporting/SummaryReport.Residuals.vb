' Computes a linear prediction for each selected case from the scaled coefficients and the
' residual of the observed value against it, then prints these per case as a paged table.
' ComputeResiduals must run first, because it sizes and fills Targets, Payloads, Attachments and
' Residuals, which WriteReportRows reads row by row. Both methods share Bottom as the row count
' and CurrentRow as the loop counter. Both call ProgressReporter.DoEvents at intervals during
' their long loops.
Namespace Reporting
Partial Friend NotInheritable Class SummaryReport

#Region "variablesused"
#End Region

    Private Sub ComputeResiduals()
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(141))
        ' The arrays are sized to Bottom and used from index 1, so index 0 is left unused.
        ReDim Targets(Bottom)
        ReDim Payloads(Bottom)
        ReDim Attachments(Bottom)
        ReDim Residuals(Bottom)

        ' Flags counts the cases that get a residual, and Residuals is filled compactly from 1 to
        ' Flags, so it can hold fewer filled entries than Targets.
        Flags = 0
        For CurrentRow = 1 To Bottom
            If CurrentRow Mod 30 = 0 Then
                ProgressReporter.DoEvents()
            End If
            If CurrentRow Mod 1000 = 0 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & CurrentRow)
            End If

            Mode = _selectedCases(CurrentRow)
            CellWriter.ReadRecord(Mode, Frame, ValueRows, Items, Left)
            ' Kind becomes -1 if any ranked predictor is DBNull or equals -1.7E+308, and that
            ' skips the prediction for this case.
            Kind = 0
            ' The outcome value is read from Factors2(LastRow + 1), the slot just past the LastRow
            ' predictors.
            Cluster = LastRow + 1
            For Delay = 1 To LastRow
                If Not IsDBNull(Items(Factors2(Ranks(Delay)).Var.VarNo)) AndAlso Items(Factors2(Ranks(Delay)).Var.VarNo) = -1.7E+308 Then Kind = -1
                If IsDBNull(Items(Factors2(Ranks(Delay)).Var.VarNo)) Then Kind = -1
            Next
            Attachments(CurrentRow) = Items(Factors2(Cluster).Var.VarNo)
            ' Targets starts at -1.7E+308, so skipped cases carry the same value that the inputs
            ' use to mark a missing entry.
            Targets(CurrentRow) = -1.7E+308
            If Kind = 0 Then
                ' The prediction is ScaledCoefficients(0) plus ScaledCoefficients(k) times predictor
                ' k. For example, 2 + 0.5 × 4 = 4, and an actual of 5 gives a residual of 1.
                Density = _caseRecords(_factorIndex).ScaledCoefficients(0)
                For Color = 1 To LastRow
                    Index = Ranks(Color)
                    Density = Density + Items(Factors2(Index).Var.VarNo) * _caseRecords(_factorIndex).ScaledCoefficients(Color)
                Next
                Payloads(CurrentRow) = Density
                ' With a prediction of 4 and an actual of 5, Targets gets 1 and Flags rises by
                ' one. A DBNull or -1.7E+308 actual leaves only the prediction stored.
                If Not IsDBNull(Attachments(CurrentRow)) AndAlso Attachments(CurrentRow) <> -1.7E+308 Then
                    Targets(CurrentRow) = Attachments(CurrentRow) - Density
                    Flags = Flags + 1
                    Residuals(Flags) = Targets(CurrentRow)
                End If


                ' When Hue is -1, the prediction and the residual are written back to storage
                ' slots 1 and 2 for this case.
                If Hue = -1 Then
                    CellWriter.WriteStorageValue(Density, 1, Budget, Mode, _sectionIndexes, _sectionMarks)
                    CellWriter.WriteStorageValue(Targets(CurrentRow), 2, Budget, Mode, _sectionIndexes, _sectionMarks)
                End If
            End If
        Next
        ProgressReporter.DoEvents()
    End Sub

#Region "DriftResults STARTS"
    Private Sub WriteReportRows()
        ' Nothing is printed when the row count exceeds ReportSettings.MaxRows.
        If (Bottom > ReportSettings.MaxRows) Then Exit Sub
        ReportSettings.PageLayout.OutputWidth = 4 + Bottom
        Rank = 0
        ReportPrinter.AddSectionEntry(64, 64, Bucket, Sections)
        _tableFormat.FirstSectionTitle = 1
        For CurrentRow = 1 To Bottom
            If CurrentRow Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
            End If
            ' Rank counts the rows on the current page, and at 0 the title block and header row
            ' are written again.
            If Rank = 0 Then
                _tableFormat.TitleRuler = _rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_tableFormat)
                ReportPrinter.ApplyTabStops(_rulers(9), _tableFormat)
                ReportPrinter.ApplyFormatting(_tableFormat, 1, 1)
                ReportPrinter.WriteSectionTitle(_messageTexts(64) & Keyword, 0, _tableFormat)
                ReportPrinter.WriteCells(_messageTexts(101), 0, _messageTexts(97), 0, _messageTexts(98), 0, _messageTexts(105), 0, _tableFormat)
                ReportPrinter.ApplyFormatting(_tableFormat, 0, 0)
            End If
            Rank = Rank + 1
            ReDim _rowValues(4)

            ' The columns run case, actual, prediction, residual, so the Attachments value goes in
            ' slot 2 before the Payloads value in slot 3.
            _rowValues(1) = _selectedCases(CurrentRow)
            _rowValues(3) = Payloads(CurrentRow)
            _rowValues(2) = Attachments(CurrentRow)
            _rowValues(4) = Targets(CurrentRow)

            'Normal procedure to fill a following row in the spread.
            ReportPrinter.WriteCells(_rowValues(1), Capacity, _rowValues(2), Capacity, _rowValues(3), Capacity, _rowValues(4), Capacity, _tableFormat)

            ' With a PageLimit of 50, row 50 resets Rank, and row 51 begins with a fresh header.
            If Rank = ReportSettings.PageLayout.PageLimit Or CurrentRow = Bottom Then
                Rank = 0
            End If
        Next
        ReportPrinter.WriteBlankLine(_tableFormat)
    End Sub
#End Region
End Class
End Namespace
