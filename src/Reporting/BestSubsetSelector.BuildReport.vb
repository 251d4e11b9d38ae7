' Writes the opening of a report: the title block, a section title naming the response variable,
' then a three-row column header whose wording and column order depend on Data.ModelType. Each
' block is written only after the tab stops and formatting it relies on have been applied to
' Report, so reordering the calls changes how later text is laid out. Model types 1, 2 and 3 each
' get their own header. Any other value still gets the title block and section title, but no
' header rows.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector

    Private Sub BuildReport()

        Me.Report.TitleRuler = Rulers(6)


        '************************************************
        'Definir cabeceras
        '************************************************
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(Rulers(1), Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        Select Case Data.ModelType
            Case 1
                CategoryLabel = LineNames(2)
            Case 2
                CategoryLabel = LineNames(3)
            Case 3
                CategoryLabel = LineNames(4)
        End Select
        ' Builds the section title from the model prefix, the response variable's label and its
        ' Ref, joined by fixed table strings.
        CategoryLabel = CategoryLabel & StringTable.GetString(1150833) & Data.ReportData.VLab(Data.ResponseIndex) & StringTable.GetString(567839) & Data.ReportData.Vars(Data.ResponseIndex).Ref & StringTable.GetString(36888)

        ReportPrinter.WriteSectionTitle(CategoryLabel, 0, Report)
        ReportPrinter.ApplyTabStops(Rulers(3), Report)
        ReportPrinter.ApplyFormatting(Report, 1, 0)
        ' Each case writes two header rows with formatting 1, 0, then switches to 1, 1 before the
        ' third row.
        Select Case Data.ModelType
            Case 1
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(960001), 0, StringTable.GetString(960001), 0, StringTable.GetString(1113344), 0, Report)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(797137), 0, StringTable.GetString(799954), 0, StringTable.GetString(824648), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(1150872), 0, StringTable.GetString(340974), 0, StringTable.GetString(1150895), 0, StringTable.GetString(799963), 0, StringTable.GetString(960031), 0, Report)
            Case 2
                ' Types 2 and 3 put Data.ConfidenceText inside two column captions.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, "", 0, StringTable.GetString(416322) & Data.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Data.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(1113344), 0, Report)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(821983), 0, StringTable.GetString(128886), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(1150872), 0, StringTable.GetString(340974), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(960031), 0, Report)
            Case 3
                ' Type 3 has no blank third column. It moves caption 1113344 into that slot and
                ' drops the final column.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(1113344), 0, StringTable.GetString(416322) & Data.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(416393) & Data.ConfidenceText & StringTable.GetString(29085), 0, Report)
                ReportPrinter.WriteRow("", 0, StringTable.GetString(821983), 0, StringTable.GetString(824648), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(1150872), 0, StringTable.GetString(960031), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Report)
        End Select
        ' Sets formatting back to 0, 0 once the header is finished.
        ReportPrinter.ApplyFormatting(Report, 0, 0)


    End Sub
End Class
End Namespace
