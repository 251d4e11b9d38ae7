' Builds one report page by appending a note, choosing header and footer text, then calling a
' fixed sequence of section writers, each gated by its own flag or count. Picture sections go
' through ReportPrinter.WritePictureSection, which shares ClusterCount, RulerNames, _rulers,
' SectionLists and _sheet across all calls. The calls run in a fixed order, so reordering them
' changes the sequence of section writes. The page-break settings are updated at the end.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisState2

        Private Sub BuildPageLayout()
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(798108))

            ' With details shown, the header is cleared and the footer is the formatted first
            ' factor; otherwise both come from the string table.
            If _showDetails Then
                HeaderText2 = ""
                FooterText = ColumnWriter.FormatFactor(Factors2(1), Cell, 0)
            Else
                HeaderText2 = StringTable.GetString(796394)
                FooterText = StringTable.GetString(829804)
            End If

            ' Each writer below runs only when its flag or count is nonzero; a zero skips that
            ' section entirely.
            If HeaderFlag <> 0 Then
                WriteReportBody()
            End If
            If FontFlag <> 0 Then
                WriteExcludedSales()
            End If
            If Capacity <> 0 Then
                WriteSalesList()
            End If
            If SectionIndex <> 0 Then
                WriteRatioReport()
            End If
            ' The price report also needs a ratio type other than Ratios, so a nonzero Column
            ' alone does not trigger it.
            If _ratioType <> FENBEFEN.Enums._RatioType.Ratios AndAlso Column <> 0 Then
                BuildPriceReport()
            End If
            If Generation <> 0 Then
                BuildRatioReport()
            End If
            If BorderFlag <> 0 Then
                WriteReport()
            End If

            ' FirstSectionTitle is set to 1 before every WritePictureSection call here and below;
            ' these first two calls leave PictureSizeFlag as it is.
            If FirstIndex > 0 Then
                _sheet.FirstSectionTitle = 1
                Formula = StringTable.GetString(1296741)
                ReportPrinter.WritePictureSection(FirstIndex, Formula, 123, 122, 7, FirstSectionLabels, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
            End If

            If LastIndex > 0 Then
                _sheet.FirstSectionTitle = 1
                ' A count of exactly 1 picks one suffix and any larger count the other; the suffix
                ' is appended to a fixed prefix for the title.
                If LastIndex = 1 Then
                    Formula = StringTable.GetString(130226)
                Else
                    Formula = StringTable.GetString(352901)
                End If
                ReportPrinter.WritePictureSection(LastIndex, StringTable.GetString(1296794) & Formula, 101, 118, 9, Footers, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
            End If

            If LineFlag <> 0 Then
                WriteNormalityTables()
            End If
            If Delay <> 0 Then
                WriteEqualVarianceTables()
            End If

            If GridFlag <> 0 Then
                ' The four-step factor section runs only when SampleIndices(1) exceeds 1;
                ' otherwise, including at exactly 1, the alternate page is built instead.
                If SampleIndices(1) > 1 Then
                    WriteFactorSectionTitle()
                    WriteOverallTestRow()
                    WriteDetailReport()
                    WriteHeterogeneitySummary()
                Else
                    BuildAlternatePage()
                End If
            End If

            If PictureSectionCount > 0 Then
                ' PictureSizeFlag is reset to 0 before this and each later picture section.
                _sheet.PictureSizeFlag = 0
                _sheet.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(PictureSectionCount, StringTable.GetString(1296859), 4, 4, 9, PictureLabels, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
            End If

            ' For the Ratios type this whole block is skipped, including its picture sections,
            ' even when their counts are positive.
            If _ratioType <> FENBEFEN.Enums._RatioType.Ratios Then
                If ShowFooter <> 0 Then
                    WriteRegressionSection()
                End If
                If Ceiling <> 0 Then
                    WriteSpearmanSection()
                End If
                If HeaderRows > 0 Then
                    _sheet.PictureSizeFlag = 0
                    _sheet.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(HeaderRows, StringTable.GetString(1296936), 4, 4, 9, Notes, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
                End If
                If MarginFlag <> 0 Then
                    BuildPrimaryReport()
                End If
                If FooterRows > 0 Then
                    _sheet.PictureSizeFlag = 0
                    _sheet.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(FooterRows, StringTable.GetString(1297005), 4, 4, 9, Aliases, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
                End If
                If AlignFlag <> 0 Then
                    BuildSecondaryReport()
                End If
                If FifthSectionCount > 0 Then
                    _sheet.PictureSizeFlag = 0
                    _sheet.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(FifthSectionCount, StringTable.GetString(1297072), 4, 4, 9, FifthSectionLabels, ClusterCount, RulerNames, _rulers, SectionLists, _sheet)
                End If
                If IndentFlag <> 0 Then
                    BuildReport()
                End If
            End If

            ' PageBreakFlag is set to -1 on every call, whether or not a break is inserted.
            ReportSettings.PageLayout.PageBreakFlag = -1
            ' VB's And evaluates both sides; a break is inserted only when Dimension is nonzero
            ' and Cluster is below MinLevel, after which CurrentPage restarts at 0.
            If Not (Dimension = 0) And Cluster < MinLevel Then
                ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                ReportSettings.PageLayout.CurrentPage = 0
            End If
        End Sub

    End Class
End Namespace
