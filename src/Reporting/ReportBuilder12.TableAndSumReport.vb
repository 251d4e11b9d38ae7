' Prints a square classification table with its share of diagonal entries, then a per-model
' summary of log-likelihood progress. BuildTable fills CellGrid, with FillAverageColumn writing
' the heading row and the footer, and then passes the grid to MatrixPrinter. WriteSumReport writes
' one row per model and repeats the title block whenever its line counter restarts at zero. The
' two summing routines both use _precisionDigits as their loop counter. FillAverageColumn also
' depends on BuildTable having already set ColumnCount and re-dimensioned CellGrid.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

    Private Sub BuildTable()


        Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
        If _dataSet.ModelType = 1 Then
            MatrixPrinter.SectionTitle = StringTable.GetString(832640)

            ' The model type chooses both the section title and the size passed to
            ' AddSectionEntry.
            SectionSize = 11
        Else
            MatrixPrinter.SectionTitle = StringTable.GetString(867106)
            SectionSize = 38
        End If
        ReportPrinter.AddSectionEntry(SectionSize, SectionSize, _sectionCount, _sectionList)


        ' There is one slot per group plus a final slot that maps to index 0 of the classification
        ' table. For example, with GroupCount = 3, ColumnValues(1..4) and RowMap(1..4) become 1,
        ' 2, 3, 0.
        ColumnCount = _dataSet.GroupCount + 1
        RowCount = ColumnCount

        ReDim RowMap(RowCount)
        ReDim ColumnValues(ColumnCount)

        For ColumnIndex = 1 To ColumnCount
            If ColumnIndex < ColumnCount Then
                ColumnValues(ColumnIndex) = ColumnIndex
            Else
                ColumnValues(ColumnIndex) = 0
            End If
            RowMap(ColumnIndex) = ColumnValues(ColumnIndex)
        Next ColumnIndex

        ' Grid row 1 holds the column headings and rows 2 to RowCount+1 hold the data. Column 0
        ' holds the row labels and columns 1 to ColumnCount hold the cells. Row 0 is never written
        ' here.
        ReDim CellGrid(RowCount + 1, ColumnCount + 1 - 1)
        ' This call must come after the ReDim above, because the ReDim would erase the heading row
        ' it writes.
        FillAverageColumn()
        For RowIndex = 1 To RowCount
            If RowIndex < RowCount Then
                CellText = CStr(_dataSet.ReportData.Cat(0).C(RowIndex))
            Else
                CellText = StringTable.GetString(553682)
            End If
            ' Each data row is shifted down by one so that row 1 stays free for the headings.
            CellGrid(RowIndex + 1, 1 - 1) = CellText
            For ColumnIndex = 1 To ColumnCount
                If _dataSet.ModelType = 1 Then
                    CellGrid(RowIndex + 1, ColumnIndex + 1 - 1) = _dataSet.ClassificationTable1(RowMap(RowIndex), ColumnValues(ColumnIndex))
                Else
                    CellGrid(RowIndex + 1, ColumnIndex + 1 - 1) = _dataSet.ClassificationTable2(RowMap(RowIndex), ColumnValues(ColumnIndex))
                End If
            Next ColumnIndex
        Next RowIndex

        ReportSettings.PageLayout.OutputWidth = 8 + _dataSet.GroupCount

        MatrixPrinter.SkipTotal = 1
        MatrixPrinter.Page = _report.Ptt
        MatrixPrinter.Dbl = DoubleFlag
        If HeaderLevels = 2 Then
            MatrixPrinter.NumHeaders = 2
        Else
            MatrixPrinter.NumHeaders = 1

        End If

        MatrixPrinter.BoldHeaders = -1
        MatrixPrinter.UnderlineHeaders = -1
        MatrixPrinter.SkipBlankLineAfterTitle = 0

        MatrixPrinter.NumRows = RowCount
        MatrixPrinter.NumColumns = ColumnCount

        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit


        MatrixPrinter.MaxColumns = 5

        MatrixPrinter.LabelRuler = _rulers(8)
        MatrixPrinter.DataRuler = _rulers(8)

        MatrixPrinter.RowsPerCell = 1
        MatrixPrinter.UnderlineNextToLast = 0

        ' Every property set above must be in place before this call.
        Reporting.MatrixPrinter.PrintMatrix(MatrixPrinter, CellGrid, _report)

    End Sub

    Private Sub FillAverageColumn()

        For ColumnIndex = 1 To ColumnCount
            If ColumnIndex < ColumnCount Then

                CellGrid(1, ColumnIndex + 1 - 1) = _dataSet.ReportData.Cat(0).C(ColumnIndex)
            Else
                CellGrid(1, ColumnIndex + 1 - 1) = StringTable.GetString(553682)
            End If
        Next ColumnIndex
        MatrixPrinter.ColumnHeading = StringTable.GetString(844446)

        CellGrid(1, 1 - 1) = StringTable.GetString(804620)

        ' The diagonal counts for groups 1 to GroupCount are summed and divided by the (0, 0)
        ' entry of the table for the active model type. For example, a diagonal of 4 + 5 with (0,
        ' 0) = 12 gives 0.75.
        _classifiedCount = 0.0#
        For _precisionDigits = 1 To _dataSet.GroupCount

            If _dataSet.ModelType = 1 Then
                _classifiedCount = _classifiedCount + _dataSet.ClassificationTable1(_precisionDigits, _precisionDigits)
            Else
                _classifiedCount = _classifiedCount + _dataSet.ClassificationTable2(_precisionDigits, _precisionDigits)
            End If
        Next _precisionDigits

        ' A zero or negative (0, 0) entry gives a fraction of 0 rather than a division by zero.
        If _dataSet.ModelType = 1 Then
            If _dataSet.ClassificationTable1(0, 0) > 0 Then
                _classifiedFraction = _classifiedCount / _dataSet.ClassificationTable1(0, 0)
            Else
                _classifiedFraction = 0
            End If
        ElseIf _dataSet.ClassificationTable2(0, 0) > 0 Then
            _classifiedFraction = _classifiedCount / _dataSet.ClassificationTable2(0, 0)
        Else
            _classifiedFraction = 0
        End If

        MatrixPrinter.Footer1 = StringTable.GetString(1112971) & ValueFormatter.FormatValue(_classifiedFraction, StringTable.GetString(1018856))

    End Sub

    Private Sub WriteSumReport()


        ReportSettings.PageLayout.OutputWidth = 7 + _dataSet.NumModels
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(42, 42, _sectionCount, _sectionList)


        ' Holds the fraction of the last model that printed a row, so that each row can show its
        ' increase over that model.
        _previousValue = 0.0#

        _report.FirstSectionTitle = 1
        ' A new title block and column headings are written whenever _linesOnPage is zero. This
        ' happens on the first model and after each reset below.
        For _precisionDigits = 1 To _dataSet.NumModels
            If _linesOnPage = 0 Then
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)

                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(_rulers(1), _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, _report)

                ReportPrinter.ApplyTabStops(_rulers(12), _report)
                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(843027), 0, StringTable.GetString(650404), 0, StringTable.GetString(650404), 0, _report)

                ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)

            End If
            _linesOnPage = _linesOnPage + 1


            ' Index 0 is never used, so slots 1 to 5 map directly to the five columns.
            _rowValues = New Object(5) {}
            _rowValues(1) = _poissonSummaries(_precisionDigits).NumTerms
            _rowValues(2) = _poissonSummaries(_precisionDigits).NumXs
            ' A model with NumXs of 0 or less prints no row and leaves _previousValue unchanged,
            ' but it still adds to _linesOnPage.
            If _poissonSummaries(_precisionDigits).NumXs > 0 Then

                _rowValues(3) = ValueFormatter.FormatValue(_poissonSummaries(_precisionDigits).LogLike, XFormat)

                If _poissonSummaries(_precisionDigits).LogLike > _dataSet.LowLike Then
                    ' This scales LogLike to its position between LowLike and SatLike, and gives 0
                    ' at or below LowLike. For example, LowLike −100, SatLike −20 and LogLike −60
                    ' give 0.5. If the previous printed model gave 0.3, then _pValue is 0.2.
                    _crossoverFraction = (_poissonSummaries(_precisionDigits).LogLike - _dataSet.LowLike) / (_dataSet.SatLike - _dataSet.LowLike)
                Else
                    _crossoverFraction = 0.0#
                End If
                _pValue = _crossoverFraction - _previousValue
                _previousValue = _crossoverFraction

                _rowValues(4) = ValueFormatter.FormatValue(_crossoverFraction, YFormat)
                _rowValues(5) = ValueFormatter.FormatValue(_pValue, YFormat)
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), DoubleFlag, _rowValues(4), DoubleFlag, _rowValues(5), DoubleFlag, _report)
            End If
            ' The counter restarts, and a blank line is written, after PageLimit lines or after
            ' the last model, whichever comes first.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or _precisionDigits = _dataSet.NumModels Then

                _linesOnPage = 0
                ReportPrinter.WriteBlankLine(_report)

            End If
        Next _precisionDigits

    End Sub

End Class
End Namespace
