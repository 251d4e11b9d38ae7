' Two private report routines print, for each group of the target variable except the reference
' group, a heading naming the target variable and that group's row label, followed by a text line
' for the group. ShowCoefficientLabels has LogLinearModelHelpers fill a local label array using a
' number format chosen from grid 186. ShowCoefficientStrings has the helpers fill
' Parameters2.CoefficientText and then ends with four fixed lines. Both set the output width and
' title ruler before writing the title block, and use ruler 1 for the section title and ruler 4
' for the rows.
Namespace Reporting
    Partial Friend NotInheritable Class AnalysisReport

        Private Sub ShowCoefficientLabels()

            ' CInt rounds the grid's first paragraph value to an integer level, which is passed
            ' with Alignment to pick the value format.
            Dim level As Integer = CInt(Grids(186).ParagraphValues(0))
            Dim format As String = ValueFormatter.GetFormat(level, Alignment)
            ' The upper bound is GroupCount, so indices 1 to GroupCount read by the loop exist;
            ' index 0 is never read here.
            Dim labels(Parameters2.GroupCount) As String
            Dim label As String

            ' labels is handed to the helper to fill before any row is written.
            LogLinearModelHelpers.BuildCoefficientLabels(Parameters2, _subModel, format, labels)

            ' These must be set before WriteTitleBlock, which takes HeTestKind.
            ReportSettings.PageLayout.OutputWidth = 15
            HeTestKind.TitleRuler = _rulers(4)

            ReportPrinter.WriteTitleBlock(HeTestKind)
            ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
            ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
            HeTestKind.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1110131), 0, HeTestKind)

            ReportPrinter.AddSectionEntry(43, 43, Segment, Sections)
            ReportPrinter.WriteBlankLine(HeTestKind)

            ReportPrinter.ApplyTabStops(_rulers(4), HeTestKind)

            ' Groups run from 1 to GroupCount, skipping RefGroup; with GroupCount 4 and RefGroup
            ' 2, rows are written for groups 1, 3 and 4.
            For ColumnWidth = 1 To Parameters2.GroupCount
                If ColumnWidth <> Parameters2.RefGroup Then
                    ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
                    label = _rowLabels(ColumnWidth)
                    ReportPrinter.WriteCells(StringTable.GetString(1110240) & _
                        Parameters2.ReportData.Vars(Parameters2.targetVarIndex).VarName & _
                        StringTable.GetString(1110273) & _
                        Parameters2.ReportData.Vars(Parameters2.targetVarIndex).VarName & _
                        StringTable.GetString(567839) & label, 0, HeTestKind)

                    ' The body line uses formatting 0, 0; the next heading switches back to 1, 1.
                    ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
                    ReportPrinter.WriteCells(labels(ColumnWidth), 0, HeTestKind)

                    ReportPrinter.WriteBlankLine(HeTestKind)
                End If
            Next

        End Sub

        Private Sub ShowCoefficientStrings()

            Dim label As String

            ' This fills CoefficientText, which the loop reads, so it must run first.
            LogLinearModelHelpers.BuildCoefficientStrings(Parameters2, _subModel)

            ReportSettings.PageLayout.OutputWidth = 15
            HeTestKind.TitleRuler = _rulers(4)

            ReportPrinter.WriteTitleBlock(HeTestKind)
            ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
            ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
            HeTestKind.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1110298), 0, HeTestKind)

            ReportPrinter.AddSectionEntry(43, 43, Segment, Sections)
            ReportPrinter.WriteBlankLine(HeTestKind)

            ReportPrinter.ApplyTabStops(_rulers(4), HeTestKind)

            For ColumnWidth = 1 To Parameters2.GroupCount
                If ColumnWidth <> Parameters2.RefGroup Then
                    ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
                    label = _rowLabels(ColumnWidth)
                    ReportPrinter.WriteCells(StringTable.GetString(1110240) & _
                        Parameters2.ReportData.Vars(Parameters2.targetVarIndex).VarName & _
                        StringTable.GetString(1110273) & _
                        Parameters2.ReportData.Vars(Parameters2.targetVarIndex).VarName & _
                        StringTable.GetString(567839) & label, 0, HeTestKind)

                    ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
                    ReportPrinter.WriteBlankLine(HeTestKind)
                    ' Unlike the label routine, a blank line separates the heading from this text.
                    ReportPrinter.WriteCells(Parameters2.CoefficientText(ColumnWidth), 0, HeTestKind)

                    ReportPrinter.WriteBlankLine(HeTestKind)
                End If
            Next

            ' These four lines are written once, after all group rows.
            ReportPrinter.WriteCells(StringTable.GetString(1110421), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1110599), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1110759), 0, HeTestKind)
            ReportPrinter.WriteCells(StringTable.GetString(1110961), 0, HeTestKind)
            ReportPrinter.WriteBlankLine(HeTestKind)

        End Sub

    End Class
End Namespace
