' Writes two report sections for a design whose factor columns in Matrix hold -1 for one level and
' any other value for the other: a three-way table of cell means for each triple of factors, and a
' listing of the run settings and factors. Both methods read shared class state (Offset,
' FactorsByIndex, Table, Writer, Titles, Rulers) and follow the same order: set OutputWidth, write
' the title block, section title and section entry, then apply ruler tab stops before writing
' rows.
Namespace Reporting
    Partial Friend NotInheritable Class ExperimentReport
#Region "Windows Code"
        ''' <summary>
        ''' Visits each triple of factor indices with A &lt; B &lt; C, so Offset = 4 gives four
        ''' tables: (1,2,3), (1,2,4), (1,3,4) and (2,3,4). Returns early when fewer than three
        ''' factors exist, since no triple can be formed.
        ''' </summary>
        Private Sub WriteThreeFactorInteractions()
            If Offset < 3 Then Return
            ' Slots 1 to 3 are used, and the section title and column headings read them as factor
            ' names.
            ReDim Headings(3)

            For FactorAIndex = 1 To Offset - 1
                ' Lets the progress display update once per first factor instead of once per
                ' table.
                ProgressReporter.DoEvents()
                Headings(1) = FactorsByIndex(FactorAIndex).VarName

                For FactorBIndex = FactorAIndex + 1 To Offset
                    Headings(2) = FactorsByIndex(FactorBIndex).VarName

                    For ThirdFactorIndex = FactorBIndex + 1 To Offset
                        Headings(3) = FactorsByIndex(ThirdFactorIndex).VarName

                        ' Re-dimensioning clears both arrays for each triple; without it, sums and
                        ' counts from the previous triple would carry into this one.
                        ReDim Cube(1, 1, 1)
                        ReDim CellCounts(1, 1, 1)
                        ' A value of -1 maps to index 0 and any other value to index 1, so each
                        ' row adds its response to exactly one of the eight cells and raises that
                        ' cell's count by one.
                        For RowCounter = 1 To RowCountN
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
                            If Matrix(RowCounter, ThirdFactorIndex) = -1 Then
                                LevelC = 0
                            Else
                                LevelC = 1
                            End If

                            Cube(LevelA, LevelB, LevelC) = Cube(LevelA, LevelB, LevelC) + Responses(RowCounter)
                            CellCounts(LevelA, LevelB, LevelC) = CellCounts(LevelA, LevelB, LevelC) + 1
                        Next RowCounter

                        ' CheckCount is reset before the eight calls, and the table for this
                        ' triple is written only if it is still 0 afterwards. Each call reads cell
                        ' (A,B,C) and puts its result in the named variable, so the names do not
                        ' describe the values they hold: StdDeviation, for example, receives cell
                        ' (0,0,1).
                        CheckCount = 0
                        Call StringUtil.ComputeCellMean(0, 0, 0, Cube, CellCounts, CheckCount, Contrast)

                        Call StringUtil.ComputeCellMean(1, 0, 0, Cube, CellCounts, CheckCount, FactorAEffect)

                        Call StringUtil.ComputeCellMean(0, 1, 0, Cube, CellCounts, CheckCount, FactorBEffect)

                        Call StringUtil.ComputeCellMean(1, 1, 0, Cube, CellCounts, CheckCount, InteractionEffect)

                        Call StringUtil.ComputeCellMean(0, 0, 1, Cube, CellCounts, CheckCount, StdDeviation)

                        Call StringUtil.ComputeCellMean(1, 0, 1, Cube, CellCounts, CheckCount, SumSquares)

                        Call StringUtil.ComputeCellMean(0, 1, 1, Cube, CellCounts, CheckCount, MeanSquare)

                        Call StringUtil.ComputeCellMean(1, 1, 1, Cube, CellCounts, CheckCount, Variance)

                        If CheckCount = 0 Then
                            ReportSettings.PageLayout.OutputWidth = 11
                            ReportPrinter.WriteTitleBlock(Writer)
                            ReportPrinter.ApplyFormatting(Writer, 1, 1)
                            Writer.FirstSectionTitle = 1
                            ' The title joins the factor names in the order B, A, third factor,
                            ' then adds the name of Factors(1).
                            ReportPrinter.WriteSectionTitle(Titles(11) & FactorsByIndex(FactorBIndex).VarName & StringTable.GetString(560761) & FactorsByIndex(FactorAIndex).VarName & StringTable.GetString(560761) & FactorsByIndex(ThirdFactorIndex).VarName & StringTable.GetString(920663) & Factors(1).VarName, 0, Writer)
                            Call ReportPrinter.AddSectionEntry(1, 11, [Option], Sections)
                            Call ReportPrinter.WriteBlankLine(Writer)

                            ReportPrinter.ApplyTabStops(Rulers(6), Writer)

                            ' The two heading rows for A show its level labels as 1,1,2,2. The two
                            ' heading rows for the third factor show 1,2,1,2. Together they make
                            ' four columns: (A0,C0), (A0,C1), (A1,C0) and (A1,C1).
                            Call ReportPrinter.WriteRow("", 0, Headings(1), 0, Headings(1), 0, Headings(1), 0, Headings(1), 0, Writer)
                            Call ReportPrinter.WriteRow("", 0, Table(FactorAIndex, 1), 0, Table(FactorAIndex, 1), 0, Table(FactorAIndex, 2), 0, Table(FactorAIndex, 2), 0, Writer)
                            Call ReportPrinter.WriteRow("", 0, Headings(3), 0, Headings(3), 0, Headings(3), 0, Headings(3), 0, Writer)
                            Call ReportPrinter.WriteRow(Headings(2), 0, Table(ThirdFactorIndex, 1), 0, Table(ThirdFactorIndex, 2), 0, Table(ThirdFactorIndex, 1), 0, Table(ThirdFactorIndex, 2), 0, Writer)

                            Call ReportPrinter.ApplyFormatting(Writer, 0, 0)

                            ' The first row is B at index 0, holding cells (0,0,0), (0,0,1),
                            ' (1,0,0) and (1,0,1) in the column order above. The next row does the
                            ' same for B at index 1.
                            ReportPrinter.WriteRow(Table(FactorBIndex, 1), 0, ValueFormatter.FormatValue(Contrast, NumberFormat), ZeroPad, ValueFormatter.FormatValue(StdDeviation, NumberFormat), ZeroPad, ValueFormatter.FormatValue(FactorAEffect, NumberFormat), ZeroPad, ValueFormatter.FormatValue(SumSquares, NumberFormat), ZeroPad, Writer)
                            ReportPrinter.WriteRow(Table(FactorBIndex, 2), 0, ValueFormatter.FormatValue(FactorBEffect, NumberFormat), ZeroPad, ValueFormatter.FormatValue(MeanSquare, NumberFormat), ZeroPad, ValueFormatter.FormatValue(InteractionEffect, NumberFormat), ZeroPad, ValueFormatter.FormatValue(Variance, NumberFormat), ZeroPad, Writer)

                            Call ReportPrinter.WriteBlankLine(Writer)
                        End If
                    Next ThirdFactorIndex
                Next FactorBIndex
            Next FactorAIndex

        End Sub

        Private Sub WriteFactorList()
            ' The width grows by one for each factor.
            ReportSettings.PageLayout.OutputWidth = 12 + Offset
            ReportPrinter.WriteTitleBlock(Writer)
            ReportPrinter.ApplyFormatting(Writer, 1, 1)
            Writer.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(Titles(12), 0, Writer)
            Call ReportPrinter.AddSectionEntry(1, 12, [Option], Sections)
            Call ReportPrinter.WriteBlankLine(Writer)

            Writer.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1021952), 0, Writer)
            ReportPrinter.ApplyFormatting(Writer, 0, 0)

            ReportPrinter.ApplyTabStops(Rulers(5), Writer)

            Call ReportPrinter.WriteCells(StringTable.GetString(601941), 0, Factors(1).VarName, 0, Writer)
            Call ReportPrinter.WriteCells(StringTable.GetString(122371), 0, CStr(RowCountN), 0, Writer)

            Call ReportPrinter.WriteCells(StringTable.GetString(1021973), 0, CStr(Replicates), 0, Writer)

            ' With a third factor present, its name is written along with its levels. Otherwise a
            ' fixed text is written in its place.
            If ThirdFactorCount > 0 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(1021984), 0, FactorList(1).VarName, 0, Writer)
                Summary = ""

                ' The separator goes between levels only and not after the last one. A TrialCount
                ' of 0 leaves the summary empty.
                For RepeatIndex = 1 To TrialCount
                    Summary = Summary & CurrentLevels(RepeatIndex)
                    If RepeatIndex < TrialCount Then Summary = Summary & StringTable.GetString(191313)
                Next RepeatIndex

                Call ReportPrinter.WriteCells(StringTable.GetString(1021999), 0, Summary, 0, Writer)
            Else
                Call ReportPrinter.WriteCells(StringTable.GetString(1021984), 0, StringTable.GetString(165885), 0, Writer)
            End If

            Call ReportPrinter.WriteBlankLine(Writer)

            ' The two heading rows are written under the first formatting setting, and the setting
            ' is switched back before the per-factor rows.
            ReportPrinter.ApplyFormatting(Writer, 1, 1)
            Call ReportPrinter.WriteCells(StringTable.GetString(817933), 0, StringTable.GetString(817933), 0, StringTable.GetString(799963), 0, StringTable.GetString(799963), 0, Writer)
            Call ReportPrinter.WriteCells(StringTable.GetString(64943), 0, StringTable.GetString(437238), 0, StringTable.GetString(1022026), 0, StringTable.GetString(1022033), 0, Writer)
            ReportPrinter.ApplyFormatting(Writer, 0, 0)

            For CharIndex = 1 To Offset
                ' Chr(CharIndex + 64) gives the letter for the factor, so index 1 gives "A" and
                ' index 2 gives "B". The letter is followed by the index and the level labels
                ' Table(i,1) and Table(i,2).
                Token = Chr(CharIndex + 64) & StringTable.GetString(37189) & CStr(CharIndex) & StringTable.GetString(36888)
                Call ReportPrinter.WriteCells(Token, 0, FactorsByIndex(CharIndex).VarName, 0, Table(CharIndex, 1), 0, Table(CharIndex, 2), 0, Writer)
            Next CharIndex

            Call ReportPrinter.WriteBlankLine(Writer)
        End Sub

#End Region
    End Class
End Namespace
