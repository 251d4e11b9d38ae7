' Writes the report table for a two-sample significance test, with one row per index from 1 to V.
' Each row holds the two group sizes, the two means and standard deviations, the difference of
' means and that difference's standard deviation. BuildTable drives ReportPrinter against the
' shared _report, _rulers and _looks state, and formats numbers through ValueFormatter with the
' shared _meanFormat and _stdDevFormat codes. The title block and two header rows are written
' before the first row, and again whenever Count has been reset at the page limit.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    'Write Reports for Two-Sample (Independent Group) Significance Tests
#Region "                           Write Test"
    ''' <summary>
    ''' V is the number of rows to write, so _looks must hold entries 1 to V. Count is overwritten
    ''' rather than added to, and on return holds the rows written since the last page-limit reset.
    ''' </summary>
    Private Sub BuildTable(V As Integer, ByRef Count As Integer)


        ' Blank starts at zero, so the first pass always writes the headers. It is then set to 1
        ' and stays there, which leaves a zero Count as the only later trigger for headers.
        Dim Blank As Integer
        Dim I As Integer
        Dim J As Integer
        Dim R As ReportTypes.RulerType
        Dim Widths() As Double
        Dim FirstWidth As Double
        Dim ColWidth As Double

        ' Output width grows with the row count; for example, V = 5 gives 13.
        ReportSettings.PageLayout.OutputWidth = 8 + V
        Count = 0

        'MAIN VARIABLE LOOP
        _report.FirstSectionTitle = 1

        ReportSettings.PageLayout.PageBreakFlag = -1

        For I = 1 To V

            If Count = 0 Or Blank = 0 Then

                'Setup Output Reports
                Blank = 1
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                FirstWidth = 0.8
                ColWidth = 0.85
                Widths = New Double() {0.0#, 0.5, 1.2, FirstWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, ColWidth, 0.01}
                ReportPrinter.ApplyRulerPreset(0, Widths, R)
                ReportPrinter.ApplyTabStops(R, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1324272) & V.ToString(), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteBlankLine(_report)

                ' This seven-stop header row groups the columns above the nine-stop ruler set
                ' next, whose stops align with the data rows.
                ReportPrinter.SetRulerSixTabStops(R, 7, 0.5, 2.2, 3.9, 5.8, 7.7, 7.8, 7.9, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(R, _report)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(1324343), 0, StringTable.GetString(1324378), 0, StringTable.GetString(1324411), 0, StringTable.GetString(1324460), 0, _report)

                ReportPrinter.SetRulerEightTabStops(R, 9, 0.5, 1.5, 2.2, 3.1, 3.9, 4.9, 5.8, 6.8, 7.7, 0, 1, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(R, _report)
                ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1236333), 0, StringTable.GetString(1236338), 0, StringTable.GetString(1316049), 0, StringTable.GetString(1316062), 0, StringTable.GetString(1324505), 0, StringTable.GetString(1324510), 0, StringTable.GetString(808044), 0, StringTable.GetString(1324515), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' Only slots 1 to 9 are filled and slot 0 stays unused, which is why J is incremented
            ' before each store.
            ReDim _rowValues(10)

            J = 0
            With _looks(V)
                J += 1
                _rowValues(J) = I.ToString()
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(.N1(I), 0)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(.N2(I), 0)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).M1.Mean, _meanFormat)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).M2.Mean, _meanFormat)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).M1.StdDev, _stdDevFormat)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).M2.StdDev, _stdDevFormat)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).Diff, _meanFormat)
                J += 1
                _rowValues(J) = ValueFormatter.FormatValue(_looks(I).Dif.StdDev, _stdDevFormat)
            End With
            Count += 1
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _rowValues(9), 0, _report)
            ' Once the current page reaches the limit, zeroing Count makes the next pass repeat
            ' the title block and both header rows.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                Count = 0
            End If

        Next

        ReportPrinter.WriteSectionBreaks(_report)

    End Sub
#End Region

End Class
End Namespace
