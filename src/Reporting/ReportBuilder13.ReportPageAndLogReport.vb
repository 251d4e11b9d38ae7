' Writes two paged tables to the shared _sheet, one row per entry of GridRecords up to
' Data.CountType.Total. WriteReportPage reports each record's scale, leverage, a standard error
' taken from a quadratic form, bounds at Data.Ceiling standard errors either side, and the weight.
' WriteLogReport turns each record into a rate and prints, for up to five columns of Data.Doses,
' the Poisson probability of that count at that rate. Both use _linesOnPage to decide when to
' reprint the page headers, and both reuse _rowValues as the row buffer.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    Private Sub WriteReportPage()
        ' Tables with more rows than MaxRows are skipped entirely.
        If Data.CountType.Total > ReportSettings.MaxRows Then Exit Sub

        ' Width grows with the row count, e.g. Total 20 gives 24.
        ReportSettings.PageLayout.OutputWidth = 4 + Data.CountType.Total
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(9, 9, _sectionCount, Sections)

        _sheet.FirstSectionTitle = 1
        For RowIndex = 1 To Data.CountType.Total
            ' DoEvents runs every tenth row and at each page header, so long tables still let
            ' progress events through.
            If RowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()
            If _linesOnPage = 0 Then
                _sheet.TitleRuler = _rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyTabStops(_rulers(9), _sheet)
                ' Formatting is switched to 1,1 for the header rows and back to 0,0 after them.
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865983), 0, _sheet)
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(416322) & Data.Method & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Data.Method & StringTable.GetString(29085), 0, _sheet)
                ReportPrinter.WriteRow("", 0, Data.Label2, 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Data.Caption, 0, _sheet)
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(340963), 0, StringTable.GetString(340974), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(1072040), 0, _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            End If '_linesOnPage = 0

            ' The counter is raised before the row is written, so it equals PageLimit on the last
            ' row of a page.
            _linesOnPage += 1

            ' The buffer is reallocated for every row, so no value from the previous row carries
            ' over.
            ReDim _rowValues(7)
            With GridRecords(RowIndex)
                _rowValues(1) = .Index
                _rowValues(2) = ValueFormatter.FormatValue(.Scale, FormatStrings(7))
                _rowValues(3) = ValueFormatter.FormatValue(.Leverage, FormatStrings(9))
                MatrixInversion.IndexedQuadraticForm(_subModel.NumActiveXs, _subModel.IXD, .Targets, _subModel.XXI, Scale2)
                ' When Cycles is 0 the quadratic form is used alone; otherwise it is scaled by
                ' Deviation. Abs keeps Sqrt from returning NaN on a negative product.
                If Data.Cycles = 0 Then
                    _standardError = .Leverage * Math.Sqrt(Math.Abs(Scale2))
                Else
                    _standardError = .Leverage * Math.Sqrt(Math.Abs(Scale2 * Data.Deviation))
                End If
                _rowValues(4) = ValueFormatter.FormatValue(_standardError, FormatStrings(9))

                ' Worked example: Leverage 2 and Scale2 0.25 with Cycles 0 give a standard error
                ' of 2*0.5 = 1, so Ceiling 1.96 gives bounds 0.04 and 3.96.
                LowerBound = .Leverage - Data.Ceiling * _standardError
                UpperBound = .Leverage + Data.Ceiling * _standardError
                _rowValues(5) = ValueFormatter.FormatValue(LowerBound, FormatStrings(9))
                _rowValues(6) = ValueFormatter.FormatValue(UpperBound, FormatStrings(9))

                _rowValues(7) = ValueFormatter.FormatValue(.Weight, FormatStrings(8))
            End With
            ReportPrinter.WriteRow(_rowValues(1), OutputFlags, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)

            ' Reset at PageLimit, e.g. 50, makes row 51 start a new page with fresh headers. The
            ' reset on the final row leaves the counter at zero for the next table.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Data.CountType.Total Then _linesOnPage = 0
        Next 'RowIndex

        ReportPrinter.WriteBlankLine(_sheet)
    End Sub

    Private Sub WriteLogReport()
        If Data.CountType.Total > ReportSettings.MaxRows Then Exit Sub

        ReportSettings.PageLayout.OutputWidth = 4 + Data.CountType.Total
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(14, 14, _sectionCount, Sections)

        ' Holds ln((k)!) for each column's count k, filled once so the row loop does not repeat
        ' LogGamma. Index 0 is unused.
        ReDim ScaledValues(Data.Columns)
        For ColumnIndex = 1 To Data.Columns
            ScaledValues(ColumnIndex) = MathHelper.LogGamma(Data.Doses(ColumnIndex) + 1.0)
        Next 'ColumnIndex

        EulerConstant = Math.Exp(1.0)

        _sheet.FirstSectionTitle = 1
        For RowIndex = 1 To Data.CountType.Total
            If RowIndex Mod 10 = 0 Then ProgressReporter.DoEvents()
            If _linesOnPage = 0 Then
                _sheet.TitleRuler = _rulers(9)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(_sheet)
                ReportPrinter.ApplyTabStops(_rulers(9), _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1183488) & ValueFormatter.FormatValue(Data.Margin2, FormatStrings(7)), 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(180489), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, StringTable.GetString(1072114), 0, _sheet)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(654168), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, StringTable.GetString(1072133), 0, _sheet)

                ' The dose header is cleared first, so columns beyond Data.Columns stay at their
                ' default value.
                ReDim _rowValues(5)
                For ColumnIndex = 1 To 5
                    If ColumnIndex <= Data.Columns Then
                        _rowValues(ColumnIndex) = Data.Doses(ColumnIndex)
                    End If
                Next 'ColumnIndex
                ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(942393), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _sheet)
                ReportPrinter.ApplyFormatting(_sheet, 0, 0)
            End If '_linesOnPage = 0

            _linesOnPage += 1

            ReDim _rowValues(7)
            With GridRecords(RowIndex)
                _rowValues(1) = .Index
                Denominator = .Weight
                ' A zero or negative weight is treated as 1. For example, Leverage 3, Weight 0 and
                ' Margin2 2 give a ScaleFactor of 6.
                If Denominator <= 0.0 Then
                    Denominator = 1.0
                End If
                ScaleFactor = .Leverage / Denominator * Data.Margin2
            End With
            _rowValues(2) = ValueFormatter.FormatValue(ScaleFactor, FormatStrings(9))

            ' The logarithm needs a positive rate; otherwise the row shows only the index and
            ' ScaleFactor.
            If ScaleFactor > 0.0 Then
                LogValue = Math.Log(ScaleFactor)
                For ColumnIndex = 1 To 5
                    If ColumnIndex <= Data.Columns Then
                        ' This is the log of the Poisson probability. For example, ScaleFactor 2
                        ' and a dose of 1 give -2 + ln 2 - 0 = -1.307, which exponentiates to
                        ' 0.2707.
                        FirstMoment = -ScaleFactor + Data.Doses(ColumnIndex) * LogValue - ScaledValues(ColumnIndex)
                        ' Cells whose log value is above EulerConstant are left at their default
                        ' value from the ReDim.
                        If FirstMoment <= EulerConstant Then
                            FirstMoment = Math.Exp(FirstMoment)
                            _rowValues(ColumnIndex + 2) = ValueFormatter.FormatValue(FirstMoment, FormatStrings(5))
                        End If
                    End If
                Next 'ColumnIndex
            End If 'ScaleFactor > 0

            ReportPrinter.WriteRow(_rowValues(1), OutputFlags, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _rowValues(6), OutputFlags, _rowValues(7), OutputFlags, _sheet)

            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Data.CountType.Total Then _linesOnPage = 0
        Next 'RowIndex

        ReportPrinter.WriteBlankLine(_sheet)
    End Sub

End Class
End Namespace
