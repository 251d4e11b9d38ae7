' Writes a percentiles table into the shared report: it sets title lines, sizes the output width
' from the row and interval counts, writes a section title with optional extra lines, then prints
' two header rows and one line of seven formatted values for each cell visited. It reads class
' state filled elsewhere (_cells, _rowCount, _intervalCount, _mode2, _factors). It also uses the
' class fields _rowIndex and _columnIndex as loop counters. A local ruler built early is
' re-applied after the conditional block switches tab stops to _rulers(5).
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

    Private Sub WritePercentilesTable()
        ' PRINTS THE TITLE LINES

        'Print title
        _report.Ptt.Title = _titles(1)

        ' The second title lines are set only when VarNo is positive, with the second one taken
        ' from the first cell's Formula1; otherwise they are left as they were.
        If _valueInfo.VarNo > 0 Then
            _report.Ptt.Line2a = StringTable.GetString(569377)
            _report.Ptt.Line2b = _cells(1, 1).Formula1
        End If

        _report.TitleRuler = _rulers(5)

        'Set the amount of space available for text in each section
        If _rowCount = 1 And _intervalCount = 1 Then
            ' The width starts from a base of 8, and each later branch adds to that base according
            ' to how many rows and intervals there are.
            ReportSettings.PageLayout.OutputWidth = 8
        ElseIf _rowCount = 1 And _intervalCount > 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _intervalCount
        ElseIf _rowCount > 1 And _intervalCount = 1 Then
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount
        Else
            ' With 3 rows and 2 intervals this gives 8 + 3 * (2 + 2) = 20.
            ReportSettings.PageLayout.OutputWidth = 8 + _rowCount * (_intervalCount + 2)
        End If

        'Add additional information to title
        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)

        ' These ten column widths build a local ruler from preset 0, and that ruler is used again
        ' for the table after the _mode2 block.
        Dim widths() As Double = {0, 0.5, 1.6, 0.85, 0.85, 0.85, 0.85, 0.85, 0.85, 0.8}
        Dim ruler As ReportTypes.RulerType
        ReportPrinter.ApplyRulerPreset(0, widths, ruler)
        ReportPrinter.ApplyTabStops(ruler, _report)

        _report.FirstSectionTitle = 1

        'Build second line of title
        Dim st2 As String = ""
        Dim st3 As String = ""
        ' st2 heads the second header row and st3 the first; with fewer than two intervals st2 is
        ' a fixed string, otherwise st2 is the formatted first factor and st3 is filled only when
        ' there are several rows.
        If _intervalCount < 2 Then
            st2 = StringTable.GetString(143841)
        Else
            If _rowCount > 1 Then
                st3 = StringTable.GetString(1244763)
            End If
            st2 = Trim(ColumnWriter.FormatFactor(_factors(1), _factorIndex, 0))
        End If

        _footerText = StringTable.GetString(704194)

        ' A single row appends its cell's Formula3 to the footer text, while several rows append a
        ' fixed string only when _mode2 is nonzero.
        Select Case _rowCount

            Case 1
                _footerText = _footerText + StringTable.GetString(325985) + _cells(1, 1).Formula3

            Case Else

                If _mode2 <> 0 Then
                    _footerText = _footerText + StringTable.GetString(1244782)
                End If
        End Select

        ReportPrinter.WriteSectionTitle(_footerText, 0, _report)

        'Add conditional title information
        If _mode2 = 1 Then
            ' Two extra lines are written under the title ruler with formatting 0, 0, and then the
            ' table's formatting and local ruler are restored before the headers.
            ReportPrinter.ApplyTabStops(_rulers(5), _report)

            ReportPrinter.ApplyFormatting(_report, 0, 0)

            ReportPrinter.WriteCells(StringTable.GetString(1244823), 0, _dataSetName, 0, _report)
            ReportPrinter.WriteCells(StringTable.GetString(1244864), 0, _dataSetName, 0, _report)

            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.ApplyTabStops(ruler, _report)

        End If

        ReportPrinter.WriteBlankLine(_report)

        'Prepare for next section
        ReportPrinter.AddSectionEntry(111, 91, _sectionCount, _sectionLists)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ' These two header rows sit over the seven value columns, with st3 and st2 in the label
        ' column.
        ReportPrinter.WriteRow(st3, 0, StringTable.GetString(1245093), 0, StringTable.GetString(1245102), 0, StringTable.GetString(1165433), 0, StringTable.GetString(1165442), 0, StringTable.GetString(1165451), 0, StringTable.GetString(1245111), 0, StringTable.GetString(1245120), 0, _report)
        ReportPrinter.WriteRow(st2, 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, StringTable.GetString(1245129), 0, _report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ReportPrinter.ApplyFormatting(_report, 0, 0)

        For _rowIndex = 1 To _rowCount
            ' When there are both several rows and several intervals, each row group starts with a
            ' blank line and a heading taken from that row's first cell.
            If _rowCount > 1 And _intervalCount > 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteCells(_cells(_rowIndex, 1).Formula3, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            Dim zks As Int32
            zks = _intervalCount
            ' Having more than one interval adds one extra pass, so 3 intervals give zks = 4.
            If _intervalCount > 1 Then zks = _intervalCount + 1

            For _columnIndex = 1 To zks

                Dim z3 As Int32 = _columnIndex
                ' That extra pass reads column 0 of _cells, so with 3 intervals the order is 1, 2,
                ' 3, then 0.
                If z3 = _intervalCount + 1 Then z3 = 0

                ' ReDim gives nine fresh slots on every pass, so no text carries over from the
                ' previous cell.
                ReDim _rowValues(8)

                'Get values
                With _cells(_rowIndex, z3)
                    ' The label comes from Formula3 or Label1 for a single interval, depending on
                    ' _mode2, and from Form when there are several intervals.
                    If _intervalCount < 2 Then
                        If _mode2 = 0 Then
                            _rowValues(0) = .Formula3
                        Else
                            _rowValues(0) = .Label1
                        End If
                    Else
                        _rowValues(0) = .Form
                    End If

                    _rowValues(1) = .Sup

                    _rowValues(2) = ValueFormatter.FormatValue(.Value1, _decimalFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(.Value2, _decimalFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(.Value3, _decimalFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(.Value4, _decimalFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(.Value5, _decimalFormat)
                    _rowValues(7) = ValueFormatter.FormatValue(.Value6, _decimalFormat)
                    _rowValues(8) = ValueFormatter.FormatValue(.Value7, _decimalFormat)
                End With

                ' A label longer than _maxWidth gets a line of its own, and the values follow on
                ' the next line with an empty label cell.
                If Len(_rowValues(0)) > _maxWidth Then

                    ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    ReportPrinter.WriteRow("", 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)

                Else

                    ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)

                End If

            Next _columnIndex

        Next _rowIndex

        ' Two blank lines close the table.
        ReportPrinter.WriteBlankLine(_report)

        ReportPrinter.WriteBlankLine(_report)

    End Sub
End Class
End Namespace
