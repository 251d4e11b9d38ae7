' Two routines each write one paged table into the shared report document, with one row for each
' position from 1 to Results.NAX, taken in the order given by Results.i. Each routine first adds a
' note, sets the output width and records a section entry. It then builds a column ruler from
' matching width and format arrays and loops over the rows. When LinesOnPage is zero, the loop
' writes the title block and header rows before the data row. The routines share class state
' (_document, _rulers, _rowIndex, _rowValues, LinesOnPage, BlankSpan), so each one resets
' LinesOnPage before its loop.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder22

        '****************************************************************************
        Private Sub BuildDetailTable()
            ' Fmt and Wdth are read in pairs: index 0 is zero and indexes 1 to 8 give one column's
            ' format code and width, which BuildRulerFromSpacing combines into WPR.
            Dim Fmt(8) As Integer
            Dim Wdth(8) As Double
            Dim WPR As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(865285))
            ' The width is 7 plus ColumnOffset, so a nonzero offset widens the output by that
            ' amount.
            ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset

            ' Starting at zero makes the first pass of the loop write the page headers.
            LinesOnPage = 0
            Call ReportPrinter.AddSectionEntry(30, 5, _sectionCount, _sections)

            _document.FirstSectionTitle = 1

            Fmt(0) = 0
            Fmt(1) = Results.FmtV(0)
            Fmt(2) = Results.FmtV(2)
            Fmt(3) = Results.FmtV(2)
            Fmt(4) = Results.FmtV(2)
            Fmt(5) = Results.FmtV(2)
            Fmt(6) = Results.FmtV(2)
            Fmt(7) = Results.FmtV(0)
            Fmt(8) = Results.FmtV(0)
            Wdth(0) = 0
            Wdth(1) = 0.5
            Wdth(2) = 2
            Wdth(3) = 1
            Wdth(4) = 1
            Wdth(5) = 1
            Wdth(6) = 1
            Wdth(7) = 0.7
            Wdth(8) = 0.7
            ReportPrinter.BuildRulerFromSpacing(WPR, BlankSpan, Wdth, Fmt)

            ' Results.i maps each display position to the row index that is read. If NAX is below
            ' 1, the loop never runs and no headers are written.
            For RowIndex = 1 To Results.NAX
                _rowIndex = Results.i(RowIndex)
                If LinesOnPage = 0 Then
                    ' The title ruler is set before the title block is written. The title uses
                    ' _rulers(1) tab stops and the column headers use WPR, so the call order
                    ' matters.
                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1163431), 0, _document)
                    Call ReportPrinter.ApplyTabStops(WPR, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(340985), 0, StringTable.GetString(1163477), 0, StringTable.GetString(50054), 0, "", 0, "", 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163500), 0, StringTable.GetString(1163523), 0, StringTable.GetString(1163550), 0, StringTable.GetString(650404), 0, StringTable.GetString(1163573), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(1163450), 0, StringTable.GetString(1163594), 0, StringTable.GetString(863256), 0, StringTable.GetString(1163617), 0, StringTable.GetString(1163638), 0, StringTable.GetString(1163659), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(1163682), 0, StringTable.GetString(1163709), 0, StringTable.GetString(1163730), 0, StringTable.GetString(1163749), 0, StringTable.GetString(1163762), 0, StringTable.GetString(1163777), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(1163792), 0, StringTable.GetString(1163819), 0, StringTable.GetString(1163842), 0, StringTable.GetString(830514), 0, StringTable.GetString(831695), 0, StringTable.GetString(1163853), 0, _document)
                    ' This call is paired with the (1, 1) call before the title, so the header
                    ' formatting does not carry into the data rows.
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                LinesOnPage = LinesOnPage + 1

                ' A new array is made for each row so that no value from the previous row is left
                ' behind. Element 0 is never filled, and the 6 passed to WriteCellRow matches the
                ' highest index.
                _rowValues = New Object(6) {}
                _rowValues(1) = Results.Mdl.XLab(_rowIndex)
                _rowValues(2) = ValueFormatter.FormatValue(Results.Mat.Sqr2(_rowIndex), Results.Fmt(2))
                ' When SSTotal is zero or less, cells 3 and 4 stay Nothing and no division by zero
                ' happens. For example, IncSeqSS 12 with SSTotal 48 gives 0.25, formatted with
                ' Fmt(2).
                If Results.SSTotal > 0 Then _rowValues(3) = ValueFormatter.FormatValue(Results.Mat.IncSeqSS(_rowIndex) / Results.SSTotal, Results.Fmt(2))
                If Results.SSTotal > 0 Then _rowValues(4) = ValueFormatter.FormatValue(Results.Mat.LastSS(_rowIndex) / Results.SSTotal, Results.Fmt(2))
                _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.Smpr2(_rowIndex), Results.Fmt(2))
                ' The partial correlation is squared here, so 0.5 prints as 0.25.
                _rowValues(6) = ValueFormatter.FormatValue(Results.Mat.PartialCorr(_rowIndex) ^ 2, Results.Fmt(2))
                Call ReportPrinter.WriteCellRow(6, Results.SkipChars, _rowValues, BlankSpan, _document)

                ' Or evaluates both tests. On the page limit or the last row, LinesOnPage is reset
                ' so that any following row starts with new headers. Section breaks are written
                ' before the page break check.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Results.NAX Then
                    LinesOnPage = 0
                    ReportPrinter.WriteSectionBreaks(_document)
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next RowIndex
        End Sub

        '****************************************************************************
        Private Sub BuildTable()
            Dim Fmt(8) As Integer
            Dim Wdth(8) As Double
            Dim WPR As ReportTypes.RulerType

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1163874))
            ReportSettings.PageLayout.OutputWidth = 7 + ColumnOffset

            LinesOnPage = 0
            ' This table records its own section entry arguments, which differ from those of the
            ' detail table.
            Call ReportPrinter.AddSectionEntry(34, 63, _sectionCount, _sections)

            _document.FirstSectionTitle = 1

            Fmt(0) = 0
            Fmt(1) = Results.FmtV(0)
            ' Columns 2 to 4 hold sums of squares and take FmtV(6), while the correlation columns
            ' 5 and 6 take FmtV(2).
            Fmt(2) = Results.FmtV(6)
            Fmt(3) = Results.FmtV(6)
            Fmt(4) = Results.FmtV(6)
            Fmt(5) = Results.FmtV(2)
            Fmt(6) = Results.FmtV(2)
            Fmt(7) = Results.FmtV(0)
            Fmt(8) = Results.FmtV(0)
            Wdth(0) = 0
            Wdth(1) = 0.5
            Wdth(2) = 2
            Wdth(3) = 1
            Wdth(4) = 0.9
            Wdth(5) = 0.85
            Wdth(6) = 0.85
            Wdth(7) = 0.7
            Wdth(8) = 0.7
            ReportPrinter.BuildRulerFromSpacing(WPR, BlankSpan, Wdth, Fmt)

            For RowIndex = 1 To Results.NAX
                _rowIndex = Results.i(RowIndex)
                If LinesOnPage = 0 Then
                    _document.TitleRuler = _rulers(2)
                    Call ReportPrinter.WriteTitleBlock(_document)
                    Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                    Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                    Call ReportPrinter.WriteSectionTitle(StringTable.GetString(865367), 0, _document)
                    ' Unlike the detail table, a blank line separates the title from the column
                    ' headers.
                    Call ReportPrinter.WriteBlankLine(_document)
                    Call ReportPrinter.ApplyTabStops(WPR, _document)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(821234), 0, StringTable.GetString(821283), 0, StringTable.GetString(329283), 0, "", 0, "", 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(799926), 0, StringTable.GetString(733815), 0, StringTable.GetString(803284), 0, _document)
                    Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(799939), 0, StringTable.GetString(201047), 0, StringTable.GetString(201047), 0, _document)
                    Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                End If
                LinesOnPage = LinesOnPage + 1

                _rowValues = New Object(6) {}
                _rowValues(1) = Results.Mdl.XLab(_rowIndex)
                ' Multiplying Sqr2 by SSTotal scales it back to a sum, so 0.3 with SSTotal 200
                ' prints as 60. No division is done, so no guard is needed.
                _rowValues(2) = ValueFormatter.FormatValue(Results.Mat.Sqr2(_rowIndex) * Results.SSTotal, Results.Fmt(6))
                ' Raw sums are printed here, while the detail table prints them divided by
                ' SSTotal.
                _rowValues(3) = ValueFormatter.FormatValue(Results.Mat.IncSeqSS(_rowIndex), Results.Fmt(6))
                _rowValues(4) = ValueFormatter.FormatValue(Results.Mat.LastSS(_rowIndex), Results.Fmt(6))
                _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.SimpleCorr(_rowIndex), Results.Fmt(2))
                ' The partial correlation is printed unsquared, unlike in BuildDetailTable.
                _rowValues(6) = ValueFormatter.FormatValue(Results.Mat.PartialCorr(_rowIndex), Results.Fmt(2))
                Call ReportPrinter.WriteCellRow(6, Results.SkipChars, _rowValues, BlankSpan, _document)

                ' This has the same page-end and last-row handling as the detail table, so headers
                ' repeat after each page break.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Results.NAX Then
                    LinesOnPage = 0
                    ReportPrinter.WriteSectionBreaks(_document)
                    ReportPrinter.InsertPageBreakIfNeeded(_document)
                End If
            Next RowIndex
        End Sub

    End Class

End Namespace
