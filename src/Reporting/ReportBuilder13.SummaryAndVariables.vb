' Writes two report sections onto the shared sheet: a summary of run settings, then a per-variable
' table. Both methods use the same setup order. They set the output width, title ruler, title
' block, tab stops and heading formatting. Then they write the section title, register the
' section, write header cells and reset formatting to (0, 0) before body rows of four label/value
' cells. They share _sheet, _rulers, _sectionCount, Caption and Data with the rest of the partial
' class.
Option Strict Off
Option Explicit On

Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder13

        Private Sub WriteSummary()

            ' Width is four plus the outcome count, so 3 outcomes gives a width of 7.
            ReportSettings.PageLayout.OutputWidth = 4 + Data.Outcomes
            _sheet.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            _sheet.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, _sheet)
            ' Registers this section in Sections, passing 16 for both values; WriteVariables
            ' passes 11.
            ReportPrinter.AddSectionEntry(16, 16, _sectionCount, Sections)

            ReportPrinter.ApplyTabStops(_rulers(11), _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' Shift values 1 and 2 get their own captions; any other value, including 0, falls to
            ' the same default string used below when no factor exists.
            Select Case Data.Shift
                Case 1
                    Caption = StringTable.GetString(234415)
                Case 2
                    Caption = StringTable.GetString(949811)
                Case Else
                    Caption = StringTable.GetString(165885)
            End Select
            ReportPrinter.WriteCells(StringTable.GetString(583595), 0, Data.Label2, 0, StringTable.GetString(950266), 0, Caption, 0, _sheet)

            ' Caption is reassigned in each branch before the next WriteCells, so the shift
            ' caption from the previous row never carries into this one.
            If Data.BatchSize > 0 Then
                Caption = InteractionFactors(1).VarName
            Else
                Caption = StringTable.GetString(165885)
            End If
            ' The fourth cell is the sum of Rows and Rounds, e.g. 10 rows and 2 rounds show 12.
            ReportPrinter.WriteCells(StringTable.GetString(618484), 0, Caption, 0, StringTable.GetString(959063), 0, Data.Rows + Data.Rounds, 0, _sheet)

            If Data.Groups > 0 Then
                Caption = CovariateFactors(1).VarName
            Else
                Caption = StringTable.GetString(165885)
            End If
            ' The intercept flag is subtracted from the active X count, so 5 active Xs with
            ' Intercept 1 show 4.
            ReportPrinter.WriteCells(StringTable.GetString(950182), 0, Caption, 0, StringTable.GetString(959127), 0, _subModel.NumActiveXs - Data.ModelType.Intercept, 0, _sheet)

            ReportPrinter.WriteCells(StringTable.GetString(867857), 0, Data.Iterations2, 0, StringTable.GetString(809744), 0, _subModel.Iterations, 0, _sheet)
            ' Only Lower and Deviation pass through FormatStrings(6); Kappa, Upper and Delta are
            ' written as-is, and value cells carry OutputFlags while labels pass 0.
            ReportPrinter.WriteCells(StringTable.GetString(950035), 0, Data.Kappa, 0, StringTable.GetString(1183598), 0, ValueFormatter.FormatValue(Data.Lower, FormatStrings(6)), OutputFlags, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1183631), 0, Data.Upper, OutputFlags, StringTable.GetString(1183670), 0, Data.Delta, OutputFlags, _sheet)

            ' Cycles being zero or not changes only the trailing label string.
            If Data.Cycles = 0 Then
                ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, ValueFormatter.FormatValue(Data.Deviation, FormatStrings(6)), OutputFlags, StringTable.GetString(1183732), 0, _sheet)
            Else
                ReportPrinter.WriteCells(StringTable.GetString(1183703), 0, ValueFormatter.FormatValue(Data.Deviation, FormatStrings(6)), OutputFlags, StringTable.GetString(1183821), 0, _sheet)
            End If

            ReportPrinter.WriteBlankLine(_sheet)

        End Sub

        Private Sub WriteVariables()

            ReportSettings.PageLayout.OutputWidth = 4 + Data.Outcomes
            _sheet.TitleRuler = _rulers(6)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            _sheet.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(576077), 0, _sheet)
            ReportPrinter.AddSectionEntry(11, 11, _sectionCount, Sections)

            ReportPrinter.ApplyTabStops(_rulers(6), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(340341), 0, StringTable.GetString(204463), 0, StringTable.GetString(81888), 0, StringTable.GetString(81903), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' Kappa divides most rows below, so when it is zero the table stops after its header
            ' and the closing blank line is not written.
            If Data.Kappa = 0 Then
                Exit Sub
            End If

            ' Runs Rounds + 3 times. With Rounds = 2, indices 1 and 2 are round variables and 3
            ' uses Attempts. Index 4 uses Stage only if Groups > 0, and 5 uses Repeats only if
            ' BatchSize > 0.
            For ColumnIndex = 1 To Data.Rounds + 3
                ' Re-dimensioned every pass so cells from the previous row cannot leak into a
                ' skipped or partial one; slot 0 is unused.
                ReDim _rowValues(4)
                ' ColumnWidth acts as both the "row filled" flag and the YValues index; it stays 0
                ' when a conditional row is skipped.
                ColumnWidth = 0

                If ColumnIndex <= Data.Rounds Then
                    _rowValues(1) = Data.ModelType.Vars(ColumnIndex).VarName
                    _rowValues(2) = ValueFormatter.FormatValue(XValues(ColumnIndex) / Data.Kappa, FormatStrings(12))
                    ColumnWidth = ColumnIndex
                ElseIf ColumnIndex = Data.Rounds + 1 Then
                    _rowValues(1) = Data.ModelType.Vars(Data.Attempts).VarName
                    _rowValues(2) = ValueFormatter.FormatValue(XValues(ColumnIndex) / Data.Kappa, FormatStrings(12))
                    ColumnWidth = ColumnIndex
                ElseIf ColumnIndex = Data.Rounds + 2 Then
                    If Data.Groups > 0 Then
                        _rowValues(1) = Data.ModelType.Vars(Data.Stage).VarName
                        ' This row divides by Iterations2 rather than Kappa.
                        _rowValues(2) = ValueFormatter.FormatValue(XValues(ColumnIndex) / Data.Iterations2, FormatStrings(12))
                        ColumnWidth = ColumnIndex
                    End If
                ElseIf Data.BatchSize > 0 Then
                    _rowValues(1) = Data.ModelType.Vars(Data.Repeats).VarName
                    _rowValues(2) = ValueFormatter.FormatValue(XValues(ColumnIndex) / Data.Kappa, FormatStrings(12))
                    ColumnWidth = ColumnIndex
                End If

                If ColumnWidth > 0 Then
                    _rowValues(3) = ValueFormatter.FormatValue(YValues(ColumnWidth), FormatStrings(12))
                    ' ResponseValues is indexed by the loop index while YValues uses ColumnWidth;
                    ' both are equal whenever a row is written.
                    _rowValues(4) = ValueFormatter.FormatValue(ResponseValues(ColumnIndex), FormatStrings(12))
                    ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _sheet)
                End If
            Next

            ReportPrinter.WriteBlankLine(_sheet)

        End Sub

    End Class

End Namespace
