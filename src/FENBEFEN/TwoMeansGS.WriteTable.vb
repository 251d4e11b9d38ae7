' Writes one iteration's two-means results as a paged report table with one row per column from 1
' to _sampleCount. Heading blocks built from StringTable text are printed before the first row and
' again after any row that reaches the page limit. Each row combines per-column values of
' _looks(Iter) with M1 and M2 standard deviations from earlier iterations' entries, formatted into
' _rowValues before ReportPrinter writes it. NumTheta returns to the caller as the number of rows
' written since the last heading.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>
    ''' Print the means
    ''' </summary>
    Private Sub WriteTable(ByVal Iter As Int32, ByRef NumTheta As Int32)
        Dim PointCounter As Int32
        Dim Col As Int32

        ' A zero NumTheta makes the first pass through the loop print the heading block.
        NumTheta = 0
        PointCounter = 0
        _report.FirstSectionTitle = 1
        ReportSettings.PageLayout.PageBreakFlag = -1

        For Col = 1 To _sampleCount

            ' PointCounter only moves from 0 to 1, so after the first row the heading reprints
            ' only when the page-limit check has reset NumTheta to zero.
            If NumTheta = 0 Or PointCounter = 0 Then
                PointCounter = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                Dim x1 As Double = 0.8
                Dim Delta As Double = 0.85
                Dim Arr() As Double = {0, 0.5, 1.2, x1, Delta, Delta, Delta, Delta, Delta, Delta, Delta, Delta, 0.01}
                Dim oneRR As ReportTypes.RulerType
                ReportPrinter.ApplyRulerPreset(0, Arr, oneRR)
                ReportPrinter.ApplyTabStops(oneRR, _report)

                '***************** Generate Heading for Two-means Analysis in the output database *************************
                'Print heading and definitions

                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1324890) & Iter.ToString, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.ApplyFormatting(_report, 1, 1)

                ReportPrinter.WriteBlankLine(_report)

                ' The three-cell heading line uses this set of tab stops, and the nine-label row
                ' uses the set built next.
                ReportPrinter.SetRulerSixTabStops(oneRR, 7, 0.5, 2.2, 4.9, 7.6, 7.7, 7.8, 7.9, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(oneRR, _report)
                Dim zc As String = ""
                ReportPrinter.WriteCells(zc, 0, StringTable.GetString(1324989), 0, StringTable.GetString(1325022), 0, StringTable.GetString(1325085), 0, _report)
                ReportPrinter.SetRulerEightTabStops(oneRR, 9, 0.5, 1.55, 2.25, 3.1, 3.9, 4.9, 5.8, 6.6, 7.6, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(oneRR, _report)
                ' There are nine labels here, one for each value a data row writes from
                ' _rowValues(1) to _rowValues(9).
                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1324505), 0, StringTable.GetString(1324510), 0, StringTable.GetString(1324505), 0, StringTable.GetString(1324510), 0, StringTable.GetString(1325148), 0, StringTable.GetString(1324505), 0, StringTable.GetString(1324510), 0, StringTable.GetString(1325157), 0, _report)

                ReportPrinter.ApplyFormatting(_report, 0, 0)

            End If

            'initialize line for database output
            ReDim _rowValues(10)
            Dim TDes As String
            ' Only the last column's row puts the extra StringTable text before its two stage
            ' values.
            If Col = _sampleCount Then
                TDes = StringTable.GetString(193246)
            Else
                TDes = ""
            End If

            ' ColCount fills _rowValues slots 1 to 9 in order, so slots 0 and 10 stay unused.
            Dim ColCount As Int32 = 0

            With _looks(Iter)
                ColCount += 1
                _rowValues(ColCount) = Col.ToString
                ' Only columns up to Iter show their stored M1 and M2 standard deviations. For
                ' example, with Iter = 2 and _sampleCount = 4, rows 1 and 2 get values and rows 3
                ' and 4 get two empty cells.
                If Col <= Iter Then
                    ColCount += 1
                    _rowValues(ColCount) = ValueFormatter.FormatValue(_looks(Col).M1.StdDev, _stdDevFormat)
                    ColCount += 1
                    _rowValues(ColCount) = ValueFormatter.FormatValue(_looks(Col).M2.StdDev, _stdDevFormat)
                Else
                    ColCount += 1
                    _rowValues(ColCount) = ""
                    ColCount += 1
                    _rowValues(ColCount) = ""
                End If
                ColCount += 1
                ' The remaining values come from _looks(Iter) indexed by Col; standard deviations
                ' use _stdDevFormat and the two information values use _valueFormat.
                _rowValues(ColCount) = TDes & ValueFormatter.FormatValue(.Sig1Stg(Col), _stdDevFormat)
                ColCount += 1
                _rowValues(ColCount) = TDes & ValueFormatter.FormatValue(.Sig2Stg(Col), _stdDevFormat)
                ColCount += 1
                _rowValues(ColCount) = ValueFormatter.FormatValue(.InfoVal(Col), _valueFormat)
                ColCount += 1
                _rowValues(ColCount) = ValueFormatter.FormatValue(.Sig1K(Col), _stdDevFormat)
                ColCount += 1
                _rowValues(ColCount) = ValueFormatter.FormatValue(.Sig2K(Col), _stdDevFormat)
                ColCount += 1
                _rowValues(ColCount) = ValueFormatter.FormatValue(.InfoMaxVal(Col), _valueFormat)
            End With

            NumTheta = NumTheta + 1

            'Write line to the output database
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)

            ' Resetting NumTheta here makes the next row start with a new heading block, and if
            ' this was the last row the caller gets zero.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                NumTheta = 0
            End If

        Next Col

        ' A blank line, one closing text line and section breaks end the table.
        ReportPrinter.WriteBlankLine(_report)

        'End Database Output-----------------------------------------------------------------------------------------------------
        ReportPrinter.WriteCells(StringTable.GetString(1325174), 0, _report)
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

End Class
End Namespace
