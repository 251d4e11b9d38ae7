' Writes a paged coefficient table to the report document, with one row per model term giving its
' estimate, standard error and lower and upper confidence limits. Table1 chooses the title and the
' source of the standard errors: 0 uses Results, and 1 uses AlternateResults while keeping the
' same estimates and TTValue. Header rows are written whenever LinesOnPage is zero. Each page
' limit or the final row closes with a footnote quoting TTValue, then section breaks and a
' possible page break.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    Private Sub BuildReport(ByVal Table1 As Integer)
        Dim Formats() As Integer
        Dim Widths() As Double
        Dim RL As ReportTypes.RulerType
        Dim PortType As Integer
        Dim TitleOut As String
        Select Case Table1
            Case 0
                TitleOut = StringTable.GetString(1247508)
            Case 1
                TitleOut = StringTable.GetString(1247644)
        End Select
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, TitleOut)
        ' The output width depends on ColumnOffset, so the table shifts when that offset changes.
        ReportSettings.PageLayout.OutputWidth = 8 + ColumnOffset
        LinesOnPage = 0
        PortType = 3
        ReportPrinter.AddSectionEntry(146, PortType, _sectionCount, _sections)
        _document.FirstSectionTitle = 1
        ' Formats and Widths are parallel nine-entry arrays, and slot 0 is a zero lead-in.
        ' BuildRulerFromSpacing turns them into the RL ruler, which is used for the heading and
        ' data rows.
        Formats = New Integer() {0, Results.FmtV(0), Results.FmtV(1), Results.FmtV(10), Results.FmtV(1), Results.FmtV(1), Results.FmtV(0), Results.FmtV(0), Results.FmtV(0)}
        Widths = New Double() {0, 0.5, 1.8, 0.9, 0.9, 0.9, 0.9, 0.6, 0.7}
        ReportPrinter.BuildRulerFromSpacing(RL, BlankSpan, Widths, Formats)

        ' Results.i maps each loop position to the row index used in XLab, Beta and SeBeta.
        For RowIndex = Results.Mdl.NoInt To Results.NAX
            _rowIndex = Results.i(RowIndex)
            ' LinesOnPage starts at zero and is reset after each footer, so the title and column
            ' headings are repeated at the top of every page.
            If LinesOnPage = 0 Then
                _document.TitleRuler = _rulers(2)
                ReportPrinter.WriteTitleBlock(_document)
                ReportPrinter.ApplyTabStops(_rulers(1), _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)
                ReportPrinter.WriteSectionTitle(TitleOut, 0, _document)
                ReportPrinter.WriteBlankLine(_document)
                ReportPrinter.ApplyTabStops(RL, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 0)
                ' The two limit headings embed Results.ConfLevelStr, so the headings follow the
                ' confidence level in use.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & Results.ConfLevelStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Results.ConfLevelStr & StringTable.GetString(29085), 0, "", 0, _document)
                ReportPrinter.ApplyFormatting(_document, 1, 1)

                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, "", 0, _document)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(899615), 0, StringTable.GetString(899615), 0, "", 0, _document)

                ReportPrinter.ApplyFormatting(_document, 0, 0)
            End If
            LinesOnPage = LinesOnPage + 1
            ' A fresh six-slot array is made for every row, and slot 0 is never filled. When the
            ' standard error is not positive, cells 4 and 5 stay Nothing instead of holding the
            ' previous row's limits.
            _rowValues = New Object(5) {}
            _rowValues(1) = Results.Mdl.XLab(_rowIndex)
            _rowValues(2) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex), Results.Fmt(1))
            Select Case Table1
                Case 0
                    _rowValues(3) = ValueFormatter.FormatValue(Results.Mat.SeBeta(_rowIndex), Results.Fmt(10))
                    If Results.Mat.SeBeta(_rowIndex) > 0 Then
                        ' Limits are Beta minus and plus TTValue times the standard error. For
                        ' example, Beta 2.0, SeBeta 0.5 and TTValue 2 give 1.0 and 3.0.
                        _rowValues(4) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex) - Results.TTValue * Results.Mat.SeBeta(_rowIndex), Results.Fmt(1))
                        _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex) + Results.TTValue * Results.Mat.SeBeta(_rowIndex), Results.Fmt(1))
                    End If
                Case 1
                    _rowValues(3) = ValueFormatter.FormatValue(AlternateResults.Mat.SeBeta(_rowIndex), Results.Fmt(10))
                    If AlternateResults.Mat.SeBeta(_rowIndex) > 0 Then
                        _rowValues(4) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex) - Results.TTValue * AlternateResults.Mat.SeBeta(_rowIndex), Results.Fmt(1))
                        _rowValues(5) = ValueFormatter.FormatValue(Results.Mat.Beta(_rowIndex) + Results.TTValue * AlternateResults.Mat.SeBeta(_rowIndex), Results.Fmt(1))
                    End If
            End Select
            ReportPrinter.WriteCellRow(5, Results.SkipChars, _rowValues, BlankSpan, _document)
            ' The footer is written either when the current page reaches PageLimit or on the last
            ' term, whichever comes first.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or RowIndex = Results.NAX Then
                LinesOnPage = 0
                ReportPrinter.WriteCells(StringTable.GetString(899630) & ValueFormatter.FormatValue(Results.TTValue, Results.Fmt(12)) & StringTable.GetString(198807), BlankSpan, _document)
                ReportPrinter.WriteSectionBreaks(_document)
                ReportPrinter.InsertPageBreakIfNeeded(_document)
            End If
        Next RowIndex
    End Sub

End Class
End Namespace
