Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder27

        ''' <summary>
        ''' Prints the active table of the correspondence analysis as SectionKind asks: 1 the counts
        ''' with their row and column totals, 2 the row profiles (each row over its total), 3 the
        ''' column profiles; profiles are scaled by ScaleFactor and printed in UnitLabel, and their
        ''' total row (column) holds the column (row) masses. Rows are PrimaryLabels, columns
        ''' _rowLabels, in either orientation that BuildStatistics chose.
        ''' </summary>
        Private Sub WriteProfileTable()
            Dim pt As MatrixPrinter.MatPrintType
            Dim data(FirstGroupCount2 + 1, FirstGroupCount + 1) As Double
            Dim rowNames(FirstGroupCount2 + 1) As String
            Dim columnNames(FirstGroupCount + 1) As String
            Dim r, c As Integer
            For r = 0 To FirstGroupCount2
                For c = 0 To FirstGroupCount
                    Dim value As Double = _scoreMatrix(r, c)
                    If r = 0 And c = 0 Then value = _baseTotal
                    ' A profile divides by the row (kind 2) or column (kind 3) total; an empty total leaves 0.
                    Dim total As Double = If(SectionKind = 2, If(r = 0, _baseTotal, _scoreMatrix(r, 0)), If(c = 0, _baseTotal, _scoreMatrix(0, c)))
                    If SectionKind > 1 Then value = If(total > 0, value / total * ScaleFactor, 0.0)
                    ' The totals (index 0) print last, below the rows and right of the columns.
                    data(If(r = 0, FirstGroupCount2 + 1, r), If(c = 0, FirstGroupCount + 1, c)) = value
                Next c
            Next r
            For r = 1 To FirstGroupCount2
                rowNames(r) = PrimaryLabels(r)
            Next r
            For c = 1 To FirstGroupCount
                columnNames(c) = _rowLabels(c)
            Next c
            rowNames(FirstGroupCount2 + 1) = ReportTexts(8)
            columnNames(FirstGroupCount + 1) = ReportTexts(8)

            NoteWriter.AppendText(_panel.RichTextBox_Notes, ReportTexts(11 + SectionKind))
            ReportPrinter.AddSectionEntry(11 + SectionKind, 11 + SectionKind, SectionCount, Sections)
            ReportSettings.PageLayout.OutputWidth = 2 + FirstGroupCount
            MatrixPrinter.ResetPrintType(pt)
            pt.Page = Header.Ptt
            pt.SectionTitle = ReportTexts(11 + SectionKind)
            For c = 1 To 6
                pt.ColFormat(c) = If(SectionKind = 1, StringTable.GetString(892374), UnitLabel)
            Next c
            pt.NumHeaders = 1
            pt.BoldHeaders = -1
            pt.UnderlineHeaders = -1
            pt.MatFormat = 1
            pt.NumRows = FirstGroupCount2 + 1
            pt.NumColumns = FirstGroupCount + 1
            pt.MaxRows = ReportSettings.PageLayout.PageLimit
            pt.MaxColumns = 6
            pt.LabelRuler = _rulers(2)
            pt.DataRuler = _rulers(2)
            MatrixPrinter.PrintMatrix(0, pt, data, rowNames, columnNames, columnNames, Header)
            ' Profiles printed per 100 or per 1000 get the unit footer.
            If SectionKind > 1 And UnitMode = 1 Then ReportPrinter.WriteCells(ReportTexts(19), 0, Header)
            If SectionKind > 1 And UnitMode = 2 Then ReportPrinter.WriteCells(ReportTexts(20), 0, Header)
            ReportPrinter.WriteBlankLine(Header)
        End Sub

    End Class
End Namespace
