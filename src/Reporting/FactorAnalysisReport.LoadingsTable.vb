' Prints a table in four passes over the same columns 1 to NumCols, writing one row per column in
' each pass. Each row shows a per-column value, a running total of that value within the pass, and
' a ratio of two per-column arrays, all read from class fields filled elsewhere. A heading block
' is written before the first row and again whenever the page limit is reached, controlled by the
' shared HeaderWritten flag. The table is then closed with a blank line and a call to
' PrintPageHeader.
Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

    Private Sub PrintLoadingsTable()

        ' Registers this section with the current page index in SectionList before any table
        ' output is written.
        Call ReportPrinter.AddSectionEntry(35, 35, PageIndex, SectionList)

        With Panel
            NoteWriter.AppendText(.RichTextBox_Notes, Messages(2))
        End With

        ' Output width grows with the column count, for example NumCols = 5 gives 5 * 4 + 5 = 25.
        ReportSettings.PageLayout.OutputWidth = (NumCols * 4) + 5

        ' A zero flag makes the first row of the first pass write the heading block.
        HeaderWritten = 0
        Document.FirstSectionTitle = 1

        ' Each pass picks which per-column array supplies the printed value and its running total.
        For ItemIndex = 1 To 4

            ' The sums restart in every pass, so the running column totals only within the current
            ' pass. All four sums are updated on each row, but only one is printed.
            SumA = 0
            SumB = 0
            SumX = 0
            SumY = 0

            For RowIndex = 1 To NumCols

                If HeaderWritten = 0 Then
                    ProgressReporter.DoEvents()
                    Document.TitleRuler = Rulers(6)

                    Call ReportPrinter.WriteTitleBlock(Document)
                    Call ReportPrinter.ApplyTabStops(Rulers(1), Document)

                    Call ReportPrinter.ApplyFormatting(Document, 1, 1)

                    Call ReportPrinter.WriteSectionTitle(Messages(35), 0, Document)
                    Call ReportPrinter.WriteBlankLine(Document)

                    Call ReportPrinter.ApplyTabStops(Rulers(2), Document)

                    Call ReportPrinter.WriteRow(Messages(39), 0, Messages(42), 0, Messages(38), 0, Messages(36), 0, Messages(46), 0, Messages(39), 0, Document)
                    Call ReportPrinter.WriteRow(Messages(40), 0, Messages(43), 0, Messages(49), 0, Messages(37), 0, Messages(37), 0, Messages(48), 0, Document)
                    Call ReportPrinter.WriteRow(Messages(41), 0, Messages(44), 0, Messages(45), 0, Messages(38), 0, Messages(38), 0, Messages(47), 0, Document)

                    Call ReportPrinter.ApplyFormatting(Document, 0, 0)
                    HeaderWritten = 1
                End If

                ' ReDim gives a fresh seven-slot array (indices 0 to 6) on every row. Slot 0 is
                ' never used.
                ReDim RowValues(6)

                BucketCount = DenomSums(RowIndex)
                Diff = ScaledCoefs(RowIndex)
                ' The ratio column is ScaledCoefs divided by DenomSums, for example 0.3 / 0.6 =
                ' 0.5. A zero or negative denominator gives 1 instead of dividing. The ratio does
                ' not depend on the pass, so each pass repeats it for the same column.
                If BucketCount > 0 Then
                    ScaleRatio = Diff / BucketCount
                Else
                    ScaleRatio = 1
                End If
                BucketRatio = ColSquaredSums(RowIndex)
                Diff2 = WeightedMeans(RowIndex)
                SumX = SumX + BucketCount
                SumA = SumA + Diff
                SumY = SumY + BucketRatio
                SumB = SumB + Diff2
                ' Pass 1 prints DenomSums, pass 2 ScaledCoefs, pass 3 WeightedMeans, and pass 4
                ' ColSquaredSums. Values and running totals are multiplied by 100 before
                ' formatting, so 0.25 prints from 25.
                Select Case ItemIndex
                    Case 1
                        RowValues(1) = RowIndex
                        RowValues(2) = LabelPrefix
                        RowValues(3) = LabelPrefix
                        RowValues(4) = ValueFormatter.FormatValue(100 * BucketCount, StringTable.GetString(907501))
                        RowValues(5) = ValueFormatter.FormatValue(100 * SumX, StringTable.GetString(907501))
                        RowValues(6) = ValueFormatter.FormatValue(ScaleRatio, StringTable.GetString(894553))
                        ' The index and both label cells are passed 0 as their decimal argument,
                        ' and the three numeric cells use DecimalPlaces.
                        Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), DecimalPlaces, RowValues(5), DecimalPlaces, RowValues(6), DecimalPlaces, Document)
                    Case 2
                        RowValues(1) = RowIndex
                        RowValues(2) = LabelPrefix
                        RowValues(3) = XLabelPrefix
                        RowValues(4) = ValueFormatter.FormatValue(100 * Diff, StringTable.GetString(907501))
                        RowValues(5) = ValueFormatter.FormatValue(100 * SumA, StringTable.GetString(907501))
                        RowValues(6) = ValueFormatter.FormatValue(ScaleRatio, StringTable.GetString(894553))
                        Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), DecimalPlaces, RowValues(5), DecimalPlaces, RowValues(6), DecimalPlaces, Document)
                    Case 3
                        RowValues(1) = RowIndex
                        RowValues(2) = XLabelPrefix
                        RowValues(3) = LabelPrefix
                        RowValues(4) = ValueFormatter.FormatValue(100 * Diff2, StringTable.GetString(907501))
                        RowValues(5) = ValueFormatter.FormatValue(100 * SumB, StringTable.GetString(907501))
                        RowValues(6) = ValueFormatter.FormatValue(ScaleRatio, StringTable.GetString(894553))
                        ReportPrinter.WriteRow(
                         RowValues(1), 0, RowValues(2), 0,
                         RowValues(3), 0, RowValues(4),
                         DecimalPlaces, RowValues(5),
                         DecimalPlaces, RowValues(6),
                         DecimalPlaces, Document)
                    ' The outer loop stops at 4, so this branch only runs in the fourth pass.
                    Case Else
                        RowValues(1) = RowIndex
                        RowValues(2) = XLabelPrefix
                        RowValues(3) = XLabelPrefix
                        RowValues(4) = ValueFormatter.FormatValue(100 * BucketRatio, StringTable.GetString(907501))
                        RowValues(5) = ValueFormatter.FormatValue(100 * SumY, StringTable.GetString(907501))
                        RowValues(6) = ValueFormatter.FormatValue(ScaleRatio, StringTable.GetString(894553))
                        ReportPrinter.WriteRow(
                         RowValues(1), 0, RowValues(2), 0,
                         RowValues(3), 0, RowValues(4),
                         DecimalPlaces, RowValues(5),
                         DecimalPlaces, RowValues(6),
                         DecimalPlaces, Document)
                End Select

                ' Once the current page reaches the limit, clearing the flag makes the next row
                ' write the heading block again.
                If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                    HeaderWritten = 0
                End If
            Next RowIndex
            ' A blank line separates the output of one pass from the next.
            ReportPrinter.WriteBlankLine(Document)
        Next ItemIndex
        Call ReportPrinter.WriteBlankLine(Document)

        ' The page header is printed only after all four passes and the closing blank line.
        Call PrintPageHeader()

    End Sub

End Class
End Namespace
