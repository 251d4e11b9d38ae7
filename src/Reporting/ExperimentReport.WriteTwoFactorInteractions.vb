' Builds a two-by-two interaction table for each pair of coded factors. For each pair, the rows of
' Matrix are split by whether each factor's code is -1. Responses are summed and counted into the
' Pairwise and Pairs cells, and StringUtil.CellMean turns those into four cell means. A titled
' section with means, differences, interaction and averages is written only when CheckCount stays
' zero. The shared class fields are overwritten for every pair.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

    Private Sub WriteTwoFactorInteractions()
        ReDim Headings(2)
        ReDim Pairs(1, 1)
        ReDim Pairwise(1, 1)

        ' A always precedes B, so each unordered pair among factors 1 to Offset is visited once.
        ' With Offset below 2 nothing is written.
        For FactorAIndex = 1 To Offset - 1
            ProgressReporter.DoEvents()
            Headings(1) = FactorsByIndex(FactorAIndex).VarName
            For FactorBIndex = FactorAIndex + 1 To Offset
                Headings(2) = FactorsByIndex(FactorBIndex).VarName
                ' ReDim without Preserve refills both arrays with zeros, so sums and counts from
                ' the previous pair cannot leak into this one.
                ReDim Pairwise(1, 1)
                ReDim Pairs(1, 1)

                For RowCounter = 1 To RowCountN
                    ' Only an exact -1 maps to level 0. Any other code, including 0, counts as
                    ' level 1.
                    If Matrix(RowCounter, FactorAIndex) = -1 Then
                        LevelA = 0
                    Else
                        LevelA = 1
                    End If
                    If Matrix(RowCounter, FactorBIndex) = -1 Then
                        LevelB = 0
                    Else
                        LevelB = 1
                    End If

                    Pairwise(LevelA, LevelB) = Pairwise(LevelA, LevelB) + Responses(RowCounter)
                    Pairs(LevelA, LevelB) = Pairs(LevelA, LevelB) + 1
                Next RowCounter

                ' CheckCount is reset before the four CellMean calls, and the table is written
                ' only if none of them changes it.
                CheckCount = 0

                StringUtil.CellMean(0, 0, Pairwise, Pairs, CheckCount, LowMean)
                ' The index order is (A level, B level). MidLowMean is A high with B low, and
                ' MidHighMean is A low with B high.
                StringUtil.CellMean(1, 0, Pairwise, Pairs, CheckCount, MidLowMean)
                StringUtil.CellMean(0, 1, Pairwise, Pairs, CheckCount, MidHighMean)
                StringUtil.CellMean(1, 1, Pairwise, Pairs, CheckCount, HighMean)

                If CheckCount = 0 Then
                    ReportSettings.PageLayout.OutputWidth = 11
                    ReportPrinter.WriteTitleBlock(Writer)
                    ReportPrinter.ApplyFormatting(Writer, 1, 1)
                    Writer.FirstSectionTitle = 1

                    ReportPrinter.WriteSectionTitle("Residual = " & FactorsByIndex(FactorBIndex).VarName & " - " & FactorsByIndex(FactorAIndex).VarName & " - " & Factors(1).VarName, 0, Writer)

                    ReportPrinter.AddSectionEntry(1, 10, [Option], Sections)
                    ReportPrinter.WriteBlankLine(Writer)
                    ReportPrinter.ApplyTabStops(Rulers(6), Writer)

                    ReportPrinter.WriteRow("", 0, Headings(1), 0, Headings(1), 0, "", 0, "", 0, Writer)
                    ReportPrinter.WriteRow(Headings(2), 0, Table(FactorAIndex, 1), 0, Table(FactorAIndex, 2), 0, "Interaction", 0, "E(Y)", 0, Writer)

                    ReportPrinter.ApplyFormatting(Writer, 0, 0)
                    ' Each body row gives the A-low mean, the A-high mean, their difference and
                    ' their average. With cell means 10, 14, 12 and 20, the B-low row reads 10,
                    ' 14, 4, 12.
                    ReportPrinter.WriteRow(Table(FactorBIndex, 1), 0, ValueFormatter.FormatValue(LowMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(MidLowMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(MidLowMean - LowMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue((LowMean + MidLowMean) / 2, NumberFormat), ZeroPad, Writer)
                    ReportPrinter.WriteRow(Table(FactorBIndex, 2), 0, ValueFormatter.FormatValue(MidHighMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(HighMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(HighMean - MidHighMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue((MidHighMean + HighMean) / 2, NumberFormat), ZeroPad, Writer)
                    ' The first two columns give B's effect at each A level. The interaction cell
                    ' is half the change in A's effect, (8 - 4) / 2 = 2 in the example. The last
                    ' cell is B's main effect, 16 - 12 = 4.
                    ReportPrinter.WriteRow("Interaction", 0, ValueFormatter.FormatValue(MidHighMean - LowMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue(HighMean - MidLowMean, NumberFormat), ZeroPad, ValueFormatter.FormatValue((HighMean - MidHighMean - (MidLowMean - LowMean)) / 2, NumberFormat), ZeroPad, ValueFormatter.FormatValue((MidHighMean + HighMean) / 2 - (LowMean + MidLowMean) / 2, NumberFormat), ZeroPad, Writer)
                    ' This row gives the average over B for each A level, then A's main effect,
                    ' then the grand mean: 11, 17, 6 and 14 in the example.
                    ReportPrinter.WriteRow("E(Y)", 0, ValueFormatter.FormatValue((LowMean + MidHighMean) / 2, NumberFormat), ZeroPad, ValueFormatter.FormatValue((MidLowMean + HighMean) / 2, NumberFormat), ZeroPad, ValueFormatter.FormatValue((MidLowMean + HighMean) / 2 - (LowMean + MidHighMean) / 2, NumberFormat), ZeroPad, ValueFormatter.FormatValue((LowMean + MidHighMean + MidLowMean + HighMean) / 4, NumberFormat), ZeroPad, Writer)
                    ReportPrinter.WriteBlankLine(Writer)
                End If

            Next FactorBIndex
        Next FactorAIndex
    End Sub

End Class
End Namespace
