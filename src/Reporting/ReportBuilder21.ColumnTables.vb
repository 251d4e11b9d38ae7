' Splits the table's columns into pages of at most three and writes each page's header rows, then
' adds a legend that ties each column number to its label. ComputeLayout clamps XCount, fills
' RowMap with the column numbers for one page at a time and calls BuildReport for each page.
' WriteReport reads XCount and RowMap to place each column's label in a pair of row slots.
' FooterWritten and IsBlockStart are shared between the two methods and decide whether a title
' suffix and the report header are written.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21
#Region "Class Data"
#End Region
#Region "Report Definition"
    Private Sub WriteReport()
        ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
        Sheet.TitleRuler = _rulers(1)
        ' The output width is derived from the current column settings plus a fixed margin of 18.
        ReportSettings.PageLayout.OutputWidth = 18 + ColumnBase + ColumnOffset
        ReportPrinter.WriteTitleBlock(Sheet)
        ReportPrinter.ApplyTabStops(_rulers(1), Sheet)
        ReportPrinter.ApplyFormatting(Sheet, 1, 1)
        If LabelCount > 1 Then
            FooterLine = StringTable.GetString(1291425) & DataTypes(LabelIndex).Label(0)
        Else
            FooterLine = StringTable.GetString(1291540)
        End If
        ' ComputeLayout resets FooterWritten to 0, so the first title after that reset has no
        ' suffix and every later title gets string 341581 appended.
        If FooterWritten = 0 Then
            FooterWritten = 1
        Else
            FooterLine &= StringTable.GetString(341581)
        End If
        ReportPrinter.WriteSectionTitle(FooterLine, 0, Sheet)
        ReportPrinter.WriteBlankLine(Sheet)
        ReDim RowValues(0 To 11)
        ReDim RowTexts(0 To 11)
        If CurrentRecord.ItemCount = 0 Then
            RowValues(1) = StringTable.GetString(1291625)
        Else
            RowValues(1) = CurrentRecord.Caption & StringTable.GetString(233986)
        End If
        RowTexts(1) = ""
        RowValues(2) = EmptyText
        RowTexts(2) = EmptyText
        RowValues(3) = EmptyText
        RowTexts(3) = EmptyText
        RowValues(4) = ElideText(DataTypes(LabelIndex).Label(0), FirstStyleIndex, SecondStyleIndex, ThirdStyleIndex)
        RowTexts(4) = StringTable.GetString(913405)
        ' Column slot X fills indices 2X+3 and 2X+4, so X=1 fills 5 and 6 and X=3 fills 9 and 10.
        ' The loop stops at the first zero entry, because slots past the last column on the final
        ' page are zeroed.
        For XIndex = 1 To XCount
            If RowMap(XIndex) <= 0 Then Exit For
            RowValues(XIndex + XIndex + 3) = EmptyText
            RowValues(XIndex + XIndex + 4) = ElideText(Items(ItemIndexes(RowMap(XIndex))).Label(0), SecondLabelIndex, SecondStyleIndex, ThirdStyleIndex)
            RowTexts(XIndex + XIndex + 3) = EmptyText
            RowTexts(XIndex + XIndex + 4) = StringTable.GetString(1291648) & RowMap(XIndex)
        Next XIndex
        ReportPrinter.ApplyFormatting(Sheet, 1, 1)
        ' With IsAlternateLayout 0, index 5 is left out and ruler 15 is used, while the other
        ' layout writes index 5 under ruler 11.
        If IsAlternateLayout = 0 Then
            ReportPrinter.ApplyTabStops(_rulers(15), Sheet)
            ReportPrinter.WriteRow(RowTexts(1), 0, RowTexts(3), 0, RowTexts(4), 0, RowTexts(6), 0, RowTexts(7), 0, RowTexts(8), 0, RowTexts(9), 0, RowTexts(10), 0, RowTexts(11), 0, Sheet)
            ReportPrinter.WriteRow(RowValues(1), 0, RowValues(3), 0, RowValues(4), 0, RowValues(6), 0, RowValues(7), 0, RowValues(8), 0, RowValues(9), 0, RowValues(10), 0, RowValues(11), 0, Sheet)
        Else
            ReportPrinter.ApplyTabStops(_rulers(11), Sheet)
            ReportPrinter.WriteRow(RowTexts(1), 0, RowTexts(3), 0, RowTexts(4), 0, RowTexts(5), 0, RowTexts(6), 0, RowTexts(7), 0, RowTexts(8), 0, RowTexts(9), 0, RowTexts(10), 0, RowTexts(11), 0, Sheet)
            ReportPrinter.WriteRow(RowValues(1), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, RowValues(8), 0, RowValues(9), 0, RowValues(10), 0, RowValues(11), 0, Sheet)
        End If
        ' ReDim clears the previous row before the third row is built. That row uses a slot pair
        ' one lower than above: X=1 fills indices 4 and 5.
        ReDim RowValues(0 To 11)
        RowValues(2) = EmptyText & StringTable.GetString(1291671)
        RowValues(3) = EmptyText & StringTable.GetString(340963)
        For XIndex = 1 To XCount
            If RowMap(XIndex) <= 0 Then Exit For
            RowValues(XIndex + XIndex + 2) = EmptyText & StringTable.GetString(340963)
            RowValues(XIndex + XIndex + 3) = StringTable.GetString(948535)
        Next XIndex
        ReportPrinter.ApplyTabStops(_rulers(10), Sheet)
        ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), 0, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, RowValues(8), 0, RowValues(9), 0, RowValues(10), 0, RowValues(11), 0, Sheet)
        ReportPrinter.ApplyFormatting(Sheet, 0, 0)
        ' Setting this to 1 keeps ComputeLayout's legend loop from calling FillReportHeader again
        ' until the page limit is passed.
        IsBlockStart = 1
    End Sub

    Private Sub ComputeLayout()
        ' The column count per page is one more than the stored value, clamped to 1–3. For
        ' example, a stored value of 5 gives 6, which is clamped to 3.
        XCount = _sectionItems(85).Values(0) + 1
        If XCount < 1 Then
            XCount = 1
        End If
        If XCount > 3 Then
            XCount = 3
        End If
        ' Index 0 of RowMap is never used, and slots 1 to XCount hold the column numbers for the
        ' current page.
        ReDim RowMap(0 To XCount)
        ' Resetting this flag makes the next WriteReport title omit the suffix.
        FooterWritten = 0
        Sheet.FirstSectionTitle = 1
        ' Each pass builds one page of up to XCount columns. With 7 columns and XCount 3, pages
        ' start at 1, 4 and 7. If _tableCompCount is below 1, no page is built.
        For _rulerOffset = 1 To _tableCompCount Step XCount
            'find which columns to put on this page
            _rowCount = 0
            For RowIndex = 1 To XCount
                ' With _tableCompCount 7 and XCount 3, the page at offset 7 maps its slots to 7, 0
                ' and 0, so _rowCount is 1.
                RowMap(RowIndex) = (_rulerOffset + RowIndex - 1)
                If RowMap(RowIndex) > _tableCompCount Then
                    RowMap(RowIndex) = 0
                Else
                    _rowCount = _rowCount + 1
                End If
            Next RowIndex
            BuildReport()
        Next _rulerOffset
        If _lineIndex <> 0 Then
            IsBlockStart = 0
            FooterWritten = 0
            ReportPrinter.WriteBlankLine(Sheet)
            ' Row 0 pairs the label from DataTypes. Rows 1 to _tableCompCount pair each column's
            ' item label through ItemIndexes.
            For RowIndex = 0 To _tableCompCount
                ' The header is written before the first legend row and again after the page limit
                ' has been passed.
                If IsBlockStart = 0 Then FillReportHeader()
                ReDim RowValues(0 To 2)
                If RowIndex = 0 Then
                    RowValues(1) = StringTable.GetString(913405)
                    RowValues(2) = DataTypes(LabelIndex).Label(0)
                Else
                    RowValues(1) = StringTable.GetString(1291648) & RowIndex
                    CurrentItemId = ItemIndexes(RowIndex)
                    RowValues(2) = Items(CurrentItemId).Label(0)
                End If
                ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Sheet)
                ' Clearing IsBlockStart here makes the next row write a fresh header first.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                    IsBlockStart = 0
                End If
            Next RowIndex
        End If
    End Sub
#End Region

End Class
End Namespace
