Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics

    ''' <summary>
    ''' The missing-value patterns (when slot 17 asks for them): each pattern the rows show, by the
    ''' pattern number RowRanks gives its rows, with its count of rows, its share of the rows read
    ''' and the variables it lacks, under WriteFooter's headings.
    ''' </summary>
    Private Sub WriteSampleRows()
        If OutputMode = 0 Then Exit Sub
        Dim counts As New SortedDictionary(Of Integer, Integer)
        Dim firstRows As New Dictionary(Of Integer, Integer)
        For row As Integer = 1 To MatchCount
            If RowRanks(row) > 0 Then
                If counts.ContainsKey(RowRanks(row)) Then
                    counts(RowRanks(row)) += 1
                Else
                    counts(RowRanks(row)) = 1
                    firstRows(RowRanks(row)) = row
                End If
            End If
        Next
        If counts.Count = 0 Then Exit Sub

        ReportPrinter.AddSectionEntry(44, 44, LayoutId, SectionLists)
        ReportSettings.PageLayout.OutputWidth = 4
        NeedsNewSection = 1
        ReportTable.FirstSectionTitle = 1
        For Each pattern As KeyValuePair(Of Integer, Integer) In counts
            If NeedsNewSection = 1 Then WriteFooter()
            ReportPrinter.WriteCells(pattern.Key, 0, pattern.Value, 0, ValueFormatter.FormatValue(100.0 * pattern.Value / MinimumValue, StringTable.GetString(894086)), 0, MissingVariables(firstRows(pattern.Key)), 0, ReportTable)
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then NeedsNewSection = 1
        Next
        ReportPrinter.WriteBlankLine(ReportTable)
    End Sub

    ''' <summary>
    ''' The rows with missing values (slot 18), at most BaseScale of them when it is positive: each
    ''' row's number, its values of the two identifying variables (slots 20 and 21) when chosen, its
    ''' pattern number and the variables it lacks.
    ''' </summary>
    Private Sub PrintSelectedTable()
        Dim idNames(2) As String
        Dim ids() As Integer = {0, FirstVarNo, SecondVarNo}
        Dim idValues(2) As DataTypes.ValueType
        For k As Integer = 1 To 2
            If ids(k) > 0 Then
                idNames(k) = ReportSettings.Columns(ids(k))
                idValues(k).VarNo = ids(k)
            End If
        Next
        ReportPrinter.AddSectionEntry(44, 44, LayoutId, SectionLists)
        ReportSettings.PageLayout.OutputWidth = 5
        NeedsNewSection = 1
        ReportTable.FirstSectionTitle = 1
        Dim listed As Integer = 0
        For row As Integer = 1 To MatchCount
            If RowRanks(row) <= 0 Then Continue For
            If BaseScale > 0 AndAlso listed >= BaseScale Then Exit For
            If NeedsNewSection = 1 Then
                ReportTable.TitleRuler = Rulers(6)
                ReportPrinter.WriteTitleBlock(ReportTable)
                ReportPrinter.ApplyTabStops(Rulers(1), ReportTable)
                ReportPrinter.ApplyFormatting(ReportTable, 1, 1)
                ReportPrinter.WriteSectionTitle(_labels(44), 0, ReportTable)
                ReportPrinter.ApplyTabStops(Rulers(7), ReportTable)
                ReportPrinter.WriteRow("", 0, idNames(1), 0, idNames(2), 0, _labels(45), 0, _labels(46), 0, ReportTable)
                ReportPrinter.ApplyFormatting(ReportTable, 0, 0)
                NeedsNewSection = 0
            End If
            Dim cells(2) As Object
            For k As Integer = 1 To 2
                If ids(k) > 0 Then
                    idValues(k).Row = row
                    cells(k) = CellWriter.GetValue(idValues(k))
                End If
            Next
            listed += 1
            ReportPrinter.WriteRow(row, 0, cells(1), 0, cells(2), 0, RowRanks(row), 0, MissingVariables(row), 0, ReportTable)
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then NeedsNewSection = 1
        Next
        ReportPrinter.WriteBlankLine(ReportTable)
    End Sub

    ''' <summary>The labels of the variables that have no value in data row row, in a list.</summary>
    Private Function MissingVariables(ByVal row As Integer) As String
        Dim text As String = ""
        CellWriter.ReadRecord(row, _itemCount, Values, _rawValues, HasError)
        For v As Integer = 1 To _itemCount
            If row <= VarNoIndex(Factors(v).Var.VarNo) AndAlso _rawValues(Factors(v).Var.VarNo) = -1.7E+308 Then
                text &= Labels(v) & StringTable.GetString(50054)
            End If
        Next
        Return text
    End Function

End Class
End Namespace
