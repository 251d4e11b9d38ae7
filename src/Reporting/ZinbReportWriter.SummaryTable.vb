' Writes a summary table with one row per variable, showing its name, mean, minimum and maximum.
' Model 0 supplies the dependent-variable row, the optional frequency and T rows, and its X rows;
' model 1 adds its own X rows after them. The steps run in a fixed order: page width, title block,
' section title and entry, column ruler and header, data rows, then section breaks. Rows are built
' in the shared `_rowValues` array, using indices 1 to 4 only.
Namespace Reporting
    Partial Friend NotInheritable Class ZinbReportWriter

        Private Sub WriteZinbSummary(ByRef D As FENBEFEN.ZINBRegSumType)

            ' The width is set before the title block is written, at 6 plus model 0's variable
            ' count.
            ReportSettings.PageLayout.OutputWidth = 6 + D.Mdl(0).NumVars

            Dim MyRu As ReportTypes.RulerType
            Dim I As Integer
            Dim J As Integer
            Dim H As String

            Report.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(Report)
            ReportPrinter.ApplyTabStops(_rulers(1), Report)

            ReportPrinter.ApplyFormatting(Report, 1, 1)
            Report.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(576077), 0, Report)
            ReportPrinter.WriteBlankLine(Report)

            ' Registers this section in `_sectionLists` and advances `_sectionCount`.
            ReportPrinter.AddSectionEntry(11, 11, _sectionCount, _sectionLists)

            ' Fills the local ruler `MyRu` with the table's tab stops, and the next line applies
            ' it, so the header and rows share one column layout.
            ReportPrinter.SetRulerSixTabStops(MyRu, 7, 0.5, 2.5, 3.75, 5, 5.2, 6.25, 6.75, 0, 1, 1, 1, 0, 0, 0)
            ReportPrinter.ApplyTabStops(MyRu, Report)

            ReportPrinter.ApplyFormatting(Report, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, Report)

            ReportPrinter.ApplyFormatting(Report, 0, 0)

            ' With zero total weight, only the header is printed, and the method returns before
            ' any rows or section breaks.
            If D.Mdl(0).SumWeights = 0 Then
                Exit Sub
            End If

            ' Index 0 is never filled, so elements 1 to 4 map directly to the four cells.
            _rowValues = New Object(4) {}

            ' The Y column comes right after the X columns. With 3 X variables, Y is column 4,
            ' frequency is column 5 and T is column 6.
            J = D.Mdl(0).NumNXVars + 1 'Convert the var pos to the col position in the means, mins, and maxes

            _rowValues(1) = D.Mdl(0).Vars(D.Mdl(0).YPos).VarName

            ' `Mean` holds weighted sums, so dividing by `SumWeights` gives the mean. If the
            ' weight is negative, the mean cell is left unset.
            If D.Mdl(0).SumWeights > 0.0# Then
                _rowValues(2) = ValueFormatter.FormatValue(D.Mdl(0).Mean(J) / D.Mdl(0).SumWeights, NumberFormats(12))
            End If
            _rowValues(3) = ValueFormatter.FormatValue(D.Mdl(0).MinHold(J), NumberFormats(12))
            _rowValues(4) = ValueFormatter.FormatValue(D.Mdl(0).MaxHold(J), NumberFormats(12))
            ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, Report)

            If D.Mdl(0).NumFreqs > 0 Then
                ' The frequency mean is divided by the count `N`, not by the weights.
                J = D.Mdl(0).NumNXVars + 2 'Convert the var pos to the col position in the means, mins, and maxes

                _rowValues(1) = D.Mdl(0).Vars(D.Mdl(0).FPos).VarName
                If D.Mdl(0).N > 0 Then
                    _rowValues(2) = ValueFormatter.FormatValue(D.Mdl(0).Mean(J) / D.Mdl(0).N, NumberFormats(12))
                End If
                _rowValues(3) = ValueFormatter.FormatValue(D.Mdl(0).MinHold(J), NumberFormats(12))
                _rowValues(4) = ValueFormatter.FormatValue(D.Mdl(0).MaxHold(J), NumberFormats(12))
                H = ""
                ' The extra note cell is filled only when the frequency variable's position is
                ' above 0, and `WriteRow` takes it as a fifth cell.
                If D.Mdl(0).FPos > 0 Then
                    H = StringTable.GetString(1342234)
                End If
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, H, 0, Report)
            End If


            If D.Mdl(0).NumTVars > 0 Then
                J = D.Mdl(0).NumNXVars + 3 'Convert the var pos to the col position in the means, mins, and maxes

                _rowValues(1) = D.Mdl(0).Vars(D.Mdl(0).TPos).VarName

                If D.Mdl(0).SumWeights > 0.0# Then
                    _rowValues(2) = ValueFormatter.FormatValue(D.Mdl(0).Mean(J) / D.Mdl(0).SumWeights, NumberFormats(12))
                End If
                _rowValues(3) = ValueFormatter.FormatValue(D.Mdl(0).MinHold(J), NumberFormats(12))
                _rowValues(4) = ValueFormatter.FormatValue(D.Mdl(0).MaxHold(J), NumberFormats(12))

                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, Report)
            End If

            For I = 1 To D.Mdl(0).NumNXVars 'NXVars are Xs only

                ' The array is cleared for each row, so a skipped mean prints empty instead of
                ' repeating the previous row's value.
                ReDim _rowValues(4)
                _rowValues(1) = StringTable.GetString(1340980) & D.Mdl(0).Vars(I).VarName

                If D.Mdl(0).SumWeights > 0.0# Then
                    _rowValues(2) = ValueFormatter.FormatValue(D.Mdl(0).Mean(I) / D.Mdl(0).SumWeights, NumberFormats(12))
                End If
                _rowValues(3) = ValueFormatter.FormatValue(D.Mdl(0).MinHold(I), NumberFormats(12))
                _rowValues(4) = ValueFormatter.FormatValue(D.Mdl(0).MaxHold(I), NumberFormats(12))
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, Report)
            Next                ' Variables

            ' Model 1's sums are divided by model 0's total weight, which is the same weight used
            ' for every other mean in the table.
            For I = 1 To D.Mdl(1).NumNXVars 'NXVars are Xs only

                ReDim _rowValues(4)
                _rowValues(1) = StringTable.GetString(1340987) & D.Mdl(1).Vars(I).VarName

                If D.Mdl(0).SumWeights > 0.0# Then
                    _rowValues(2) = ValueFormatter.FormatValue(D.Mdl(1).Mean(I) / D.Mdl(0).SumWeights, NumberFormats(12))
                End If
                _rowValues(3) = ValueFormatter.FormatValue(D.Mdl(1).MinHold(I), NumberFormats(12))
                _rowValues(4) = ValueFormatter.FormatValue(D.Mdl(1).MaxHold(I), NumberFormats(12))
                ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), CellSpacing, _rowValues(3), CellSpacing, _rowValues(4), CellSpacing, Report)
            Next                ' Variables

            ' The section breaks are written only on this path, after every row.
            ReportPrinter.WriteSectionBreaks(Report)

        End Sub

    End Class
End Namespace
