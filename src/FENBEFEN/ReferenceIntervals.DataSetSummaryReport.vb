' Writes a reference-limits table to the shared _report, with one printed line per cell of the
' _cells grid, indexed by row and interval. WriteNormalLimitsTable sets the titles and sizes the
' output width from _rowCount and _intervalCount. It then sets tab stops from a ruler preset,
' writes the section title and four heading rows, and loops over the grid. The class fields
' _rowIndex and _columnIndex serve as the loop counters. The method overwrites the fields
' _footerText and _rowValues as it runs.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

#Region " Dimensioning "

#End Region

#Region "Main"
    Private Sub WriteNormalLimitsTable()
        Dim d As String
        Dim e() As Double
        Dim g As ReportTypes.RulerType
        Dim i, j As String
        Dim m, n As Integer

        'Setup the main report title
        _report.Ptt.Title = _titles(1)
        ' The second title line, with the variable name taken from cell (1, 1), is set only when
        ' VarNo is positive.
        If _valueInfo.VarNo > 0 Then
            _report.Ptt.Line2a = StringTable.GetString(569377)
            _report.Ptt.Line2b = _cells(1, 1).VariableName
        End If

        _report.TitleRuler = _rulers(5)

        'Setup the output width
        If _rowCount = 1 And _intervalCount = 1 Then
            ReportSettings.PageLayout.OutputWidth = 8
        ElseIf _rowCount = 1 And _intervalCount > 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _intervalCount
        ElseIf _rowCount > 1 And _intervalCount = 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount
        Else
            ' Both counts above one: for example, 3 rows and 2 intervals give 8 + 3 * (2 + 2) =
            ' 20.
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount * (_intervalCount + 2)
        End If

        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)

        ' The preset built from these ten values gives the tab stops g that the headings and data
        ' rows use.
        e = New Double() {0, 0.5, 1.8, 0.95, 0.75, 0.9, 0.9, 0.9, 0.85, 0.8}
        ReportPrinter.ApplyRulerPreset(0, e, g)
        ReportPrinter.ApplyTabStops(g, _report)
        _report.FirstSectionTitle = 1

        'Setup the section titles.
        i = ""
        d = ""
        j = ""
        ' d and j become the lower two lines of the first heading column. With one interval d is a
        ' fixed string; otherwise d is the formatted factor name, and j is filled only when there
        ' are several rows.
        If _intervalCount < 2 Then
            d = StringTable.GetString(143841)
        Else
            If _rowCount > 1 Then
                j = StringTable.GetString(1244763)
            End If
            d = Trim(ColumnWriter.FormatFactor(_factors(1), _factorIndex, 0))
        End If

        _footerText = StringTable.GetString(1244895)
        ' A single row appends its cell's label to the section title; several rows append a
        ' further string only when _mode2 is nonzero.
        Select Case _rowCount
            Case 1
                _footerText = _footerText & StringTable.GetString(325985) & _cells(1, 1).Label
            Case Else
                If _mode2 <> 0 Then
                    _footerText &= StringTable.GetString(1244782)
                End If
        End Select

        ReportPrinter.WriteSectionTitle(_footerText, 0, _report)

        ' The two data-set lines are written with the title ruler and plain formatting, then bold
        ' formatting and the g tab stops are restored so the headings below stay aligned.
        If _mode2 = 1 Then
            ReportPrinter.ApplyTabStops(_rulers(5), _report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)
            ReportPrinter.WriteCells(StringTable.GetString(1244823), 0, _dataSetName, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1244864), 0, _dataSetName, 0, _report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.ApplyTabStops(g, _report)
        End If

        ReportPrinter.AddSectionEntry(111, 91, _sectionCount, _sectionLists)

        'Column headings
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ' Four heading rows, each with eight columns in the same order as the data rows below.
        ReportPrinter.WriteRow(StringTable.GetString(894855), 0, StringTable.GetString(893770), 0, StringTable.GetString(892831), 0, StringTable.GetString(198178), 0, StringTable.GetString(915714), 0, StringTable.GetString(915714), 0, StringTable.GetString(1244928), 0, StringTable.GetString(1244947), 0, _report)
        ReportPrinter.WriteRow(StringTable.GetString(894855), 0, StringTable.GetString(893770), 0, StringTable.GetString(892831), 0, StringTable.GetString(198178), 0, StringTable.GetString(915714), 0, StringTable.GetString(915714), 0, StringTable.GetString(1244962), 0, StringTable.GetString(1244981), 0, _report)
        ReportPrinter.WriteRow(j, 0, StringTable.GetString(893770), 0, StringTable.GetString(894117), 0, StringTable.GetString(198178), 0, StringTable.GetString(1244990), 0, StringTable.GetString(1245011), 0, StringTable.GetString(770339), 0, StringTable.GetString(770339), 0, _report)
        ReportPrinter.WriteRow(d, 0, StringTable.GetString(204463), 0, StringTable.GetString(811639), 0, StringTable.GetString(413761), 0, StringTable.GetString(1245032), 0, StringTable.GetString(1245053), 0, StringTable.GetString(1245074), 0, StringTable.GetString(817308), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)

        'Loop thru the rows
        For _rowIndex = 1 To _rowCount
            ' A bold row label precedes its block only when both rows and intervals number more
            ' than one.
            If _rowCount > 1 And _intervalCount > 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' With several intervals, one extra pass is made. The last index, _intervalCount + 1,
            ' maps to column 0 of _cells, so for 3 intervals the columns print in the order 1, 2,
            ' 3, 0.
            m = _intervalCount
            If _intervalCount > 1 Then
                m = _intervalCount + 1
            End If

            'Loop thru the intervals
            For _columnIndex = 1 To m
                n = _columnIndex
                If n = _intervalCount + 1 Then
                    n = 0
                End If

                ' ReDim gives each cell a fresh nine-slot array, so no value carries over from the
                ' previous cell.
                ReDim _rowValues(8)
                With _cells(_rowIndex, n)
                    ' With one interval, _mode2 chooses between Label and AltLabel; with several,
                    ' the factor label names the interval.
                    If _intervalCount < 2 Then
                        If _mode2 = 0 Then
                            _rowValues(0) = .Label
                        Else
                            _rowValues(0) = .AltLabel
                        End If
                    Else
                        _rowValues(0) = .FactorLabel
                    End If
                    _rowValues(1) = .N
                    _rowValues(2) = ValueFormatter.FormatValue(.BoundsRecord, _intervalFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(.Spread, _headerText)
                    _rowValues(4) = ValueFormatter.FormatValue(.LowerLimit, _limitFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(.UpperLimit, _limitFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(.ThirdRowValues, _medianFormat)
                    _rowValues(7) = ValueFormatter.FormatValue(.LowerPercent, _percentFormat)
                    _rowValues(8) = ValueFormatter.FormatValue(.UpperPercent, _percentFormat)
                End With

                ' A label wider than _maxWidth gets its own line, and the values follow on the
                ' next line under an empty first column. Slot 6 prints before slots 4 and 5,
                ' matching the heading order.
                If Len(_rowValues(0)) > _maxWidth Then
                    ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(6), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
                Else
                    ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(6), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(7), 0, _rowValues(8), 0, _report)
                End If
            Next
        Next

        ' Two blank lines close the table.
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteBlankLine(_report)

    End Sub

#End Region

End Class
End Namespace
