' BuildReport writes the report sections one after another, in a fixed order, and each section is
' gated by its own form-level flag. The section writers share Document, Rulers, Messages,
' PageIndex, SectionList and ReportSettings.PageLayout. The paged writers also use HeaderWritten
' to decide when to repeat their headings. A non-empty ErrorMessage after the paged sections, any
' scatter plot or FillDataCells ends the run early. FillDataCells always runs last unless the run
' was stopped before it.
Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

    Private Sub BuildReport()

        ' PageBreakFlag is cleared before any section is written.
        ReportSettings.PageLayout.PageBreakFlag = 0

        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, Messages(7))
        End With

        ' The sections below are written in this order, so their SectionList entries follow the
        ' same order.
        If CutLine Then
            WriteFactorSection()
        End If

        If MaxSteps Then
            WriteFormattedTable()
        End If

        If ExtraOffset Then
            PrintScoreTable()
        End If

        If DimCount Then
            PrintLoadingsTable()
        End If

        If PassCount Then
            PrintMatrices()
        End If

        If ShowCount Then
            PrintCovarianceTable()
        End If

        If TiesCount Then
            BuildPagedSections()
            ' An error here skips the scatter plots and FillDataCells.
            If Len(ErrorMessage) > 0 Then Exit Sub
        End If

        If HeightCount Then

            'Set Defaults
            CurrentSection = 34
            ' SampleSize counts plots here, starting from zero for the loop below.
            SectionIndex = 35
            SampleSize = 0

            ' Every ordered pair of columns is plotted, including a column with itself. For
            ' example, NumCols of 3 gives 9 plots, and the note shows SampleSize running from 1 to
            ' 9.
            For YVarIndex = 1 To NumCols
                For XVarIndex = 1 To NumCols
                    SampleSize = SampleSize + 1
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, Messages(3) & StringTable.GetString(50054) & CStr(SampleSize))
                    End With
                    PlotScatterResults()
                    ' The first plot error stops the loops, so the remaining pairs are not
                    ' plotted.
                    If Len(ErrorMessage) > 0 Then Exit Sub
                Next XVarIndex
            Next YVarIndex
            ProgressReporter.DoEvents()
            ' The picture section is written only when PlotSequence is above zero.
            If PlotSequence > 0 Then
                Document.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(PlotSequence, Messages(6), 6, 8, 5, Captions, PageIndex, Messages, Rulers, SectionList, Document)
            End If
        End If

        ' This runs even when no section flag is set.
        FillDataCells()
        If Len(ErrorMessage) > 0 Then Exit Sub

    End Sub


    ''' <summary>
    ''' Writes one row per variable and repeats the title block and column headers whenever a page
    ''' fills.
    ''' </summary>
    Private Sub WriteFactorSection()

        ReportPrinter.AddSectionEntry(27, 27, _
        PageIndex, SectionList)
        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, Messages(2))
        End With
        ' For example, NumSelected of 3 gives an output width of 10.
        ReportSettings.PageLayout.OutputWidth = 7 + NumSelected
        HeaderWritten = 0
        Document.FirstSectionTitle = 1

        ' HeaderWritten of 0 makes the next pass write the title block and both header rows before
        ' its data row.
        For VarIndex = 1 To NumVariables

            'Page Heading
            If HeaderWritten = 0 Then
                ProgressReporter.DoEvents()
                Document.TitleRuler = Rulers(6)
                ReportPrinter.WriteTitleBlock(Document)
                ReportPrinter.ApplyTabStops(Rulers(1), Document)

                'Section and page title on one line
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(27), 0, Document)
                'Underlines Heading
                ReportPrinter.ApplyTabStops(Rulers(4), Document)

                ' This row puts heading text only over the last two of the five columns, above the
                ' column-header row.
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, Messages(28), 0, Messages(29), 0, Document)
                'Column Headers
                ReportPrinter.WriteRow(Messages(30), 0, Messages(31), 0, Messages(34), 0, Messages(32), 0, Messages(33), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
                HeaderWritten = 1
            End If

            ' Print Data Line
            If VarIndex <= NumFactors Then
                ' Rows are labelled by index range. With NumFactors 2 and NumObservations 3, rows
                ' 1 to 2 get LabelPrefix, rows 3 to 5 get XLabelPrefix, and rows from 6 on get the
                ' fixed string.
                SourceName = LabelPrefix
            ElseIf VarIndex <= NumObservations + NumFactors Then
                SourceName = XLabelPrefix
            Else
                SourceName = StringTable.GetString(684210)
            End If

            'Get factor combinations.
            CellText = ColumnWriter.FormatFactor(Factors(VarIndex), FactorOptions, 0)
            ' CaseCount is the same value on every row.
            ReportPrinter.WriteRow(SourceName, 0, CellText, 0, VarMeans(VarIndex), DecimalPlaces, VarianceSums(VarIndex), DecimalPlaces, CaseCount, DecimalPlaces, Document)

            ' Headings are repeated only if the page limit is reached and more rows remain, so no
            ' heading is left dangling after the last row.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And VarIndex < NumVariables Then
                HeaderWritten = 0
            End If

        Next VarIndex
        ReportPrinter.WriteBlankLine(Document)

        ' PrintPageHeader follows each section writer.
        PrintPageHeader()

    End Sub


    ''' <summary>
    ''' Prints InputMatrix through MatrixPrinter, with every layout choice carried in PrintSpec.
    ''' </summary>
    Private Sub WriteFormattedTable()

        ReportPrinter.AddSectionEntry(25, 25, _
        PageIndex, SectionList)
        ReportSettings.PageLayout.OutputWidth = 4 + NumSelected

        ' The reset clears settings left by earlier matrix sections before new ones are set.
        MatrixPrinter.ResetPrintType(PrintSpec)

        PrintSpec.Page = Document.Ptt
        If NumSelectedVars = 0 Then
            PrintSpec.SectionTitle = Messages(25)
        Else
            PrintSpec.SectionTitle = Messages(26)
        End If
        PrintSpec.Dbl = DecimalPlaces
        ' The first six column formats all use the same format string.
        For ItemIndex = 1 To 6
            PrintSpec.ColFormat(ItemIndex) = StringTable.GetString(892355)
        Next ItemIndex
        PrintSpec.NumHeaders = 1
        ' -1 is the Visual Basic True value for these flags.
        PrintSpec.BoldHeaders = -1
        PrintSpec.UnderlineHeaders = -1
        PrintSpec.MatFormat = 1
        ' The table has NumSelected rows and CountSecond columns, split into blocks of at most 5
        ' columns and PageLimit rows.
        PrintSpec.NumRows = NumSelected
        PrintSpec.NumColumns = CountSecond
        PrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintSpec.BoldRowLabels = 1
        PrintSpec.MaxColumns = 5
        PrintSpec.LabelRuler = Rulers(8)
        PrintSpec.DataRuler = Rulers(8)

        ' Index 0 is unused. The same label array serves for rows and columns.
        ReDim RowLabels(NumSelected)
        For ItemIndex = 1 To NumSelected
            RowLabels(ItemIndex) = ColumnWriter.FormatFactor(Factors(ItemIndex), FactorOptions, 0)
        Next ItemIndex
        MatrixPrinter.PrintMatrix(0, PrintSpec, InputMatrix, RowLabels, RowLabels, RowLabels, Document)

        ReportPrinter.WriteBlankLine(Document)

        PrintPageHeader()

    End Sub


    ''' <summary>
    ''' Writes one scored row per column, repeating headings across pages the same way as
    ''' WriteFactorSection.
    ''' </summary>
    Private Sub PrintScoreTable()

        ReportPrinter.AddSectionEntry(51, 51, _
        PageIndex, SectionList)
        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, Messages(2))
        End With
        ' For example, NumCols of 6 gives an output width of 10.
        ReportSettings.PageLayout.OutputWidth = NumCols + 4
        HeaderWritten = 0
        Document.FirstSectionTitle = 1

        For RowIndex = 1 To NumCols

            'Page Heading
            If HeaderWritten = 0 Then
                ProgressReporter.DoEvents()
                Document.TitleRuler = Rulers(6)
                ReportPrinter.WriteTitleBlock(Document)
                ReportPrinter.ApplyTabStops(Rulers(1), Document)

                'Section and page title on one line.
                ReportPrinter.ApplyFormatting(Document, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(51), 0, Document)
                ReportPrinter.WriteBlankLine(Document)
                'Heading on first line of each page.
                ReportPrinter.ApplyTabStops(Rulers(3), Document)

                ' Two header rows span the eight data columns.
                ReportPrinter.WriteRow(Messages(40), 0, Messages(39), 0, "", 0, "", 0, Messages(52), 0, Messages(53), 0, Messages(54), 0, Messages(59), 0, Document)
                ReportPrinter.WriteRow(Messages(41), 0, Messages(48), 0, Messages(58), 0, Messages(57), 0, Messages(56), 0, Messages(56), 0, Messages(55), 0, Messages(60), 0, Document)
                ReportPrinter.ApplyFormatting(Document, 0, 0)
                HeaderWritten = 1
            End If

            '********* Data Line **********
            ReDim RowValues(8)
            ' These values are set before ComputeAxisScales is called, and CutoffLower, MinLimit,
            ' MaxLimit and DisplayScale are read after it. For example, with NumFactors 5 and
            ' RowIndex 2, ShiftedIndex is 1 and PctDiff is 4.
            ShiftedIndex = RowIndex - 1
            PctDiff = NumFactors - ShiftedIndex
            RemainingCount = NumObservations - ShiftedIndex
            CurrentValue = DiagScores(RowIndex)
            ComputeAxisScales()
            RowValues(1) = RowIndex
            RowValues(2) = ValueFormatter.FormatValue(StdDevs(RowIndex), StringTable.GetString(892374))
            RowValues(3) = ValueFormatter.FormatValue(Eigenvalues(RowIndex), StringTable.GetString(892374))
            RowValues(4) = ValueFormatter.FormatValue(CutoffLower, StringTable.GetString(894086))
            RowValues(5) = ValueFormatter.FormatValue(MinLimit, StringTable.GetString(920134))
            RowValues(6) = ValueFormatter.FormatValue(MaxLimit, StringTable.GetString(920134))
            RowValues(7) = ValueFormatter.FormatValue(DisplayScale, StringTable.GetString(892374))
            RowValues(8) = ValueFormatter.FormatValue(DiagScores(RowIndex), StringTable.GetString(892374))
            ' The row number is written with no decimals. The other seven values use
            ' DecimalPlaces.
            ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), DecimalPlaces, RowValues(3), DecimalPlaces, RowValues(4), DecimalPlaces, RowValues(5), DecimalPlaces, RowValues(6), DecimalPlaces, RowValues(7), DecimalPlaces, RowValues(8), DecimalPlaces, Document)

            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And RowIndex < NumCols Then
                HeaderWritten = 0
            End If

        Next RowIndex
        ' Messages(61) closes the table after the last row, and only once.
        ReportPrinter.WriteCells(Messages(61), 0, Document)
        ReportPrinter.WriteBlankLine(Document)

        PrintPageHeader()

    End Sub

End Class
End Namespace
