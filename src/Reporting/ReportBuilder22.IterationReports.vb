' Builds two paged tables from the robust iteration results in `Results.Rob` and writes them into
' the shared `_document`. The first table lists, for each iteration, the largest change and four
' statistics (`R25` to `R100`). The second lists the largest change and up to four coefficients,
' then adds a final row taken from `Results.Mat.Beta`. Both follow the same order. They append the
' title to the notes box, set the output width, register a section and define a six-stop ruler.
' They then write rows and repeat the header whenever `LinesOnPage` is zero. The shared fields
' `_rowIndex`, `_rowValues` and `LinesOnPage` carry the state between the header and the row
' steps.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    Private Sub BuildFirstReport()

        Dim FormatSec() As Integer
        Dim ColForm() As Double
        Dim Section As ReportTypes.RulerType

        'setup top of output page

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1247177))

        ' The width grows with the iteration count; for example, 5 iterations give a width of 14.
        ReportSettings.PageLayout.OutputWidth = 9 + Results.Rob.iter

        ' A zero count makes the first loop pass write the table header.
        LinesOnPage = 0

        ReportPrinter.AddSectionEntry(8, 3, _sectionCount, _sections)

        _document.FirstSectionTitle = 1

        FormatSec = {0, Results.FmtV(0), Results.FmtV(12), Results.FmtV(14), Results.FmtV(14), Results.FmtV(14), Results.FmtV(14), Results.FmtV(0), Results.FmtV(0)}
        ColForm = {0, 0.5, 2, 1, 1, 1.1, 1, 0.5, 0.5}

        ReportPrinter.SetRulerSixTabStops(Section, CLng(7), 0.5, 2.1, 2.35, 3.6, 4.85, 6.1, 7.35, 0, 1, 0, 0, 0, 0, 0)


        ' There is one row per iteration, from 0 to `iter - 1`; if `iter` is zero, no rows or
        ' header are written and no section break follows.
        For _rowIndex = 0 To Results.Rob.iter - 1

            ' The header is rewritten on the first row and again after each reset of
            ' `LinesOnPage`.
            If LinesOnPage = 0 Then

                'setup header for each table

                _document.TitleRuler = _rulers(2)

                ReportPrinter.WriteTitleBlock(_document)

                Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1247177), 0, _document)

                Call ReportPrinter.WriteBlankLine(_document)

                ' The column ruler must be applied after the title block so that the three header
                ' lines and the data rows use the six column stops.
                Call ReportPrinter.ApplyTabStops(Section, _document)

                Call ReportPrinter.WriteRow("", 0, StringTable.GetString(1247236), 0, "", 0, "", 0, "", 0, "", 0, _document)
                Call ReportPrinter.WriteCells(StringTable.GetString(1168057), 0, StringTable.GetString(1247259), 0, StringTable.GetString(1247278), 0, _document)
                Call ReportPrinter.WriteRow(StringTable.GetString(808574), 0, StringTable.GetString(821958), 0, StringTable.GetString(1165433), 0, StringTable.GetString(1165442), 0, StringTable.GetString(1165451), 0, StringTable.GetString(1165460), 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)

            End If
            LinesOnPage = LinesOnPage + 1

            ' `ReDim` clears the array on every row, so no value carries over; index 0 is unused,
            ' and slots 1 to 6 fill the six columns.
            ReDim _rowValues(6)
            _rowValues(1) = _rowIndex
            ' The largest change uses format 7, and the four statistic columns share format 14.
            _rowValues(2) = ValueFormatter.FormatValue(Results.Rob.MaxChange(_rowIndex), Results.Fmt(7))
            _rowValues(3) = ValueFormatter.FormatValue(Results.Rob.R25(_rowIndex), Results.Fmt(14))
            _rowValues(4) = ValueFormatter.FormatValue(Results.Rob.R50(_rowIndex), Results.Fmt(14))
            _rowValues(5) = ValueFormatter.FormatValue(Results.Rob.R75(_rowIndex), Results.Fmt(14))
            _rowValues(6) = ValueFormatter.FormatValue(Results.Rob.R100(_rowIndex), Results.Fmt(14))

            Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)


            ' When the current page reaches the page limit, the line count is reset so the header
            ' is repeated on the next row.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = Results.Rob.iter Then

                LinesOnPage = 0

                ReportPrinter.InsertPageBreakIfNeeded(_document)

            End If

        Next

        ' Section breaks are written only if rows were written since the last reset.
        If LinesOnPage <> 0 Then Call ReportPrinter.WriteSectionBreaks(_document)


    End Sub

    Private Sub BuildSecondReport()

        Dim m, no As Integer

        Dim FormatSec() As Integer
        Dim ColForm() As Double

        Dim Section As ReportTypes.RulerType

        'setup top of Notes

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1247438))

        ' The width for this table is one less than the first table's width for the same iteration
        ' count.
        ReportSettings.PageLayout.OutputWidth = 8 + Results.Rob.iter

        LinesOnPage = 0

        ReportPrinter.AddSectionEntry(4, 3, _sectionCount, _sections)

        _document.FirstSectionTitle = 1

        FormatSec = {0, Results.FmtV(0), Results.FmtV(12), Results.FmtV(14), Results.FmtV(14), Results.FmtV(14), Results.FmtV(14), Results.FmtV(0), Results.FmtV(0)}
        ColForm = {0, 0.5, 2, 1, 1, 1.1, 1, 0.5, 0.5}

        ReportPrinter.SetRulerSixTabStops(Section, CLng(7), 0.5, 2.1, 3.35, 4.6, 5.85, 7.1, 7.6, 0, 1, 1, 1, 1, 1, 1)

        ' The loop runs to `iter` inclusive, so it writes one extra final row after the
        ' per-iteration rows.
        For _rowIndex = 0 To Results.Rob.iter

            If LinesOnPage = 0 Then

                'setup header for each table

                _document.TitleRuler = _rulers(2)

                ReportPrinter.WriteTitleBlock(_document)

                Call ReportPrinter.ApplyTabStops(_rulers(1), _document)

                ReportPrinter.ApplyFormatting(_document, 1, 1)

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1247438), 0, _document)

                Call ReportPrinter.WriteBlankLine(_document)

                Call ReportPrinter.ApplyTabStops(Section, _document)

                ' Slots 1 to 4 hold the coefficient column labels; any label that is not filled
                ' stays empty.
                ReDim _rowValues(4)
                ' `no` adds one more label when `NoInt` is not 1; for example, with `NoInt` 0 and
                ' `NX` 3, `m` runs from 1 to 4.
                If Results.Mdl.NoInt = 1 Then
                    no = 0
                Else
                    no = 1
                End If

                For m = 1 To Results.NX + no
                    ' Only four coefficient columns exist, so labels past the fourth are dropped;
                    ' the label index is `m - 1 + NoInt`, giving 0 to 3 when `NoInt` is 0.
                    If m <= 4 Then _rowValues(m) = StringTable.GetString(1247503) + CStr(m - 1 + Results.Mdl.NoInt) + StringTable.GetString(36888)
                Next m

                Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1247236), 0, _document)
                Call ReportPrinter.WriteCells(StringTable.GetString(1168057), 0, StringTable.GetString(1247259), 0, _document)
                Call ReportPrinter.WriteRow(StringTable.GetString(808574), 0, StringTable.GetString(821958), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)

            End If

            LinesOnPage = LinesOnPage + 1

            ReDim _rowValues(6)
            _rowValues(1) = _rowIndex
            ' The final row has no iteration, so its change column stays empty.
            If _rowIndex < Results.Rob.iter Then _rowValues(2) = ValueFormatter.FormatValue(Results.Rob.MaxChange(_rowIndex), Results.Fmt(7))

            If Results.Mdl.NoInt = 1 Then
                no = 0
            Else
                no = 1
            End If

            For _columnIndex = 1 To Results.NAX + no

                ' `Results.i` picks which coefficient goes in each column; for example, `i(1) = 2`
                ' with `NoInt` 0 reads coefficient 1.
                _columnValue = Results.i(_columnIndex)

                ' Coefficients go in columns 3 to 6, so any beyond the fourth are skipped.
                If _columnIndex <= 4 Then
                    If _rowIndex < Results.Rob.iter Then
                        _rowValues(_columnIndex + 2) = ValueFormatter.FormatValue(Results.Rob.Beta(_rowIndex, _columnValue - 1 + Results.Mdl.NoInt), Results.Fmt(1))
                    Else
                        ' The extra final row shows the values from `Results.Mat.Beta` rather than
                        ' an iteration's values.
                        _rowValues(_columnIndex + 2) = ValueFormatter.FormatValue(Results.Mat.Beta(_columnValue - 1 + Results.Mdl.NoInt), Results.Fmt(1))
                    End If
                End If
            Next _columnIndex

            Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)


            ' The final row always meets this test, so `LinesOnPage` is zero when the loop ends.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = Results.Rob.iter Then

                LinesOnPage = 0

                ReportPrinter.InsertPageBreakIfNeeded(_document)

            End If

        Next _rowIndex

        If LinesOnPage <> 0 Then Call ReportPrinter.WriteSectionBreaks(_document)

    End Sub

End Class
End Namespace
