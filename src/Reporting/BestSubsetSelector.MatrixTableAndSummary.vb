' Builds two report sections from Data: a square table of group-by-group values with a ratio in
' its footer, and a paged summary of candidate solutions. BuildMatrixTable sizes the shared
' CellValues, ColumnMap and Indices arrays and calls BuildFooter to fill the header row and footer
' text. It then fills the body and hands PrintFormat and CellValues to MatrixPrinter.
' WriteSummarySection writes rows straight to ReportPrinter and repeats its heading block whenever
' the shared _linesOnPage counter is back at zero.
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector
#Region "Variables"


#End Region

#Region "Subroutines"
    Private Sub BuildMatrixTable()
        MatrixPrinter.ResetPrintType(PrintFormat)
        If Data.ModelType = 1 Then
            PrintFormat.SectionTitle = StringTable.GetString(832640)
            RowCount = 11
        Else
            PrintFormat.SectionTitle = StringTable.GetString(867106)
            RowCount = 38
        End If
        ' The RowCount picked from ModelType above is passed as both of the first two arguments
        ' when registering the section.
        ReportPrinter.AddSectionEntry(RowCount, RowCount, SectionCount2, Sections)
        ' There is one column per group plus a final column that maps to index 0. With GroupCount
        ' 3, ColumnMap becomes 1, 2, 3, 0, and Indices copies that mapping for the rows.
        NumColumns = Data.GroupCount + 1
        DisplayMode = NumColumns
        ReDim Indices(DisplayMode)
        ReDim ColumnMap(NumColumns)
        ColumnIndex2 = 1
        Do While ColumnIndex2 <= NumColumns
            If ColumnIndex2 < NumColumns Then
                ColumnMap(ColumnIndex2) = ColumnIndex2
            Else
                ColumnMap(ColumnIndex2) = 0
            End If
            Indices(ColumnIndex2) = ColumnMap(ColumnIndex2)
            ColumnIndex2 = ColumnIndex2 + 1
        Loop
        ' Row 1 holds the headings written by BuildFooter, and rows 2 to DisplayMode+1 hold the
        ' data. BuildFooter must run after this ReDim, because the ReDim would discard its row.
        ReDim CellValues(DisplayMode + 1, NumColumns)
        BuildFooter()
        Iteration = 1
        Do While Iteration <= DisplayMode
            ' The last row reuses the fixed label of the last header column. Its cells, like those
            ' in the last column, read the index-0 entries of the table.
            If Iteration < DisplayMode Then
                CellText = CStr(Data.ReportData.Cat(0).C(Iteration))
            Else
                CellText = StringTable.GetString(553682)
            End If
            CellValues(Iteration + 1, 0) = CellText
            ColumnIndex2 = 1
            Do While ColumnIndex2 <= NumColumns
                ' ModelType 1 reads Data.Median and any other value reads Data.Means. BuildFooter
                ' makes the same choice, so the body and the footer use the same table.
                If Data.ModelType = 1 Then
                    CellValues(Iteration + 1, ColumnIndex2) = Data.Median(Indices(Iteration), ColumnMap(ColumnIndex2))
                Else
                    CellValues(Iteration + 1, ColumnIndex2) = Data.Means(Indices(Iteration), ColumnMap(ColumnIndex2))
                End If
                ColumnIndex2 = ColumnIndex2 + 1
            Loop
            Iteration = Iteration + 1
        Loop
        ReportSettings.PageLayout.OutputWidth = 8 + Data.GroupCount
        PrintFormat.SkipTotal = 1
        PrintFormat.Page = Report.Ptt
        PrintFormat.Dbl = DefaultIndex
        If HeaderCount = 2 Then
            PrintFormat.NumHeaders = 2
        Else
            PrintFormat.NumHeaders = 1
        End If
        ' CInt(True) is -1 in Visual Basic, so both header flags receive -1 rather than 1.
        PrintFormat.BoldHeaders = CInt(True)
        PrintFormat.UnderlineHeaders = CInt(True)
        PrintFormat.NumRows = DisplayMode
        PrintFormat.NumColumns = NumColumns
        PrintFormat.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintFormat.MaxColumns = 5
        PrintFormat.LabelRuler = Rulers(8)
        PrintFormat.DataRuler = Rulers(8)
        PrintFormat.RowsPerCell = 1
        PrintFormat.UnderlineNextToLast = 0
        MatrixPrinter.PrintMatrix(PrintFormat, CellValues, Report)
    End Sub

    Private Sub BuildFooter()
        ColumnIndex2 = 1
        Do While ColumnIndex2 <= NumColumns
            If ColumnIndex2 < NumColumns Then
                CellValues(1, ColumnIndex2) = Data.ReportData.Cat(0).C(ColumnIndex2)
            Else
                CellValues(1, ColumnIndex2) = StringTable.GetString(553682)
            End If
            ColumnIndex2 = ColumnIndex2 + 1
        Loop
        PrintFormat.ColumnHeading = StringTable.GetString(844446)
        CellValues(1, 0) = StringTable.GetString(804620)
        ' The footer value is the sum of diagonal entries 1 to GroupCount divided by the (0,0)
        ' entry. With diagonal 10, 20, 30 and a (0,0) entry of 100, the footer shows 0.6.
        Epsilon = 0
        Width = 1
        Do While Width <= Data.GroupCount
            If Data.ModelType = 1 Then
                Epsilon += Data.Median(Width, Width)
            Else
                Epsilon += Data.Means(Width, Width)
            End If
            Width = Width + 1
        Loop
        ' When the (0,0) entry is zero or negative, the ratio is set to 0 instead of dividing.
        If Data.ModelType = 1 Then
            If Data.Median(0, 0) > 0 Then
                Reference = Epsilon / Data.Median(0, 0)
            Else
                Reference = 0
            End If
        ElseIf Data.Means(0, 0) > 0 Then
            Reference = Epsilon / Data.Means(0, 0)
        Else
            Reference = 0
        End If
        PrintFormat.Footer1 = StringTable.GetString(1112971) & ValueFormatter.FormatValue(Reference, StringTable.GetString(1018856))
    End Sub

    Private Sub WriteSummarySection()
        ReportSettings.PageLayout.OutputWidth = 7 + Data.NumSolutions
        _linesOnPage = 0
        ReportPrinter.AddSectionEntry(42, 42, SectionCount2, Sections)
        PValue2 = 0
        Report.FirstSectionTitle = 1
        Width = 1
        Do While Width <= Data.NumSolutions
            ' The heading block is written only at the start of a page and only for a row that
            ' will print. Rows with NumXs 0 are skipped entirely and do not count toward the page.
            If _linesOnPage = 0 And SummaryRows(Width).NumXs > 0 Then
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(Rulers(1), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(865220), 0, Report)
                ReportPrinter.ApplyTabStops(Rulers(12), Report)
                ReportPrinter.WriteRow(StringTable.GetString(808514), 0, StringTable.GetString(808514), 0, StringTable.GetString(843027), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(340963), 0, StringTable.GetString(247822), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            ReDim RawValues(5)
            RawValues(1) = SummaryRows(Width).NumTerms
            RawValues(2) = SummaryRows(Width).NumXs
            If SummaryRows(Width).NumXs > 0 Then
                _linesOnPage = _linesOnPage + 1
                RawValues(3) = ValueFormatter.FormatValue(SummaryRows(Width).LogLike, LabelX)
                ' LogLike is scaled into the MinChi2 to MaxChi2 range, so Min 10, Max 50 and
                ' LogLike 30 give 0.5. Values at or below MinChi2 become 0.
                If SummaryRows(Width).LogLike > Data.MinChi2 Then
                    ChiSquare = (SummaryRows(Width).LogLike - Data.MinChi2) / (Data.MaxChi2 - Data.MinChi2)
                Else
                    ChiSquare = 0
                End If
                ' The last column shows the change from the previous printed row. PValue2 starts
                ' at 0 and is not reset at page breaks, so the first row shows its full value and
                ' later pages continue the chain; a previous 0.2 and a current 0.5 give 0.3.
                StandardError = ChiSquare - PValue2
                PValue2 = ChiSquare
                RawValues(4) = ValueFormatter.FormatValue(ChiSquare, NoteText)
                RawValues(5) = ValueFormatter.FormatValue(StandardError, NoteText)
                ReportPrinter.WriteRow(RawValues(1), 0, RawValues(2), 0, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, Report)
            End If
            ' A blank line ends the page after PageLimit printed rows, or after the last solution
            ' if any row was printed. Resetting the counter makes the next printed row rewrite the
            ' heading block.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or (Width = Data.NumSolutions And _linesOnPage > 0) Then
                _linesOnPage = 0
                ReportPrinter.WriteBlankLine(Report)
            End If
            Width = Width + 1
        Loop
    End Sub


#End Region

End Class
End Namespace
