' Writes two report sections through ReportPrinter. Each follows the same order: set the page
' output width, write the title block, apply title tab stops and formatting, write and register a
' section title, then switch to body tab stops. FillSecondaryReport writes one row per group with
' its weight, count, formatted ratio, squared r and percentage classified on the diagonal, then a
' total row. BuildHeaderRows writes only two heading rows and resets formatting for the rows that
' follow. Both rely on shared class state such as Report, Rulers, Data and SubModel.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Reporting
Friend NotInheritable Partial Class BestSubsetSelector

    Private Sub FillSecondaryReport()
        ReportSettings.PageLayout.OutputWidth = 15
        Report.TitleRuler = Rulers(4)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(Rulers(1), Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        Report.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(876948), 0, Report)
        ReportPrinter.AddSectionEntry(6, 6, SectionCount2, Sections)

        ReportPrinter.ApplyTabStops(Rulers(14), Report)
        ReportPrinter.WriteRow(Data.ReportData.Vars(Data.GroupVarIndex).VarName,
                          0, "", 0, StringTable.GetString(1113992), 0, "", 0, StringTable.GetString(1114005), 0, StringTable.GetString(1114028), 0, Report)
        ReportPrinter.WriteRow(StringTable.GetString(236155), 0, StringTable.GetString(623777), 0, StringTable.GetString(143770), 0, StringTable.GetString(1110074), 0, StringTable.GetString(647241), 0, StringTable.GetString(1110110), 0, Report)
        ReportPrinter.ApplyFormatting(Report, 0, 0)
        ' ClassifiedSum collects the diagonal of Classified across all groups, for the total row's
        ' percentage.
        ClassifiedSum = 0.0#
        For CategoryIndex = 1 To Data.GroupCount
            CategoryLabel = ValueFormatter.FormatValue(Data.Ratios2(CategoryIndex), NoteText)
            ' A negative r leaves the squared column blank; for example, r = 0.5 prints as 0.25.
            If SubModel.r(CategoryIndex) >= 0 Then
                FileSuffix = ValueFormatter.FormatValue(SubModel.r(CategoryIndex) ^ 2, NoteText)
            Else
                FileSuffix = ""
            End If
            ClassifiedSum = ClassifiedSum + SubModel.Classified(CategoryIndex, CategoryIndex)
            ' A group with zero weight gets an empty percentage instead of a division. For
            ' example, Classified(2,2) = 30 with Weights(2) = 40 gives 75.
            If Data.Weights(CategoryIndex) > 0 Then
                Caption = ValueFormatter.FormatValue(100 * SubModel.Classified(CategoryIndex, CategoryIndex) / Data.Weights(CategoryIndex), ErrorMessage)
            Else
                Caption = ""
            End If
            ReportPrinter.WriteRow(Data.ReportData.Cat(0).C(CategoryIndex), 0, Data.Weights(CategoryIndex), 0, Data.Counts(CategoryIndex), 0, CategoryLabel, 0, FileSuffix, 0, Caption, 0, Report)
        Next CategoryIndex
        ' Index 0 of Weights serves as the total, so a diagonal sum of 90 over Weights(0) = 120
        ' gives 75.
        If Data.Weights(0) > 0 Then
            Caption = ValueFormatter.FormatValue(100 * ClassifiedSum / Data.Weights(0), ErrorMessage)
        Else
            Caption = ""
        End If
        ReportPrinter.WriteRow(StringTable.GetString(553682), 0, Data.Weights(0), 0, Data.Counts(0), 0, "", 0, "", 0, Caption, 0, Report)
        ReportPrinter.WriteBlankLine(Report)
    End Sub

    Private Sub BuildHeaderRows()
        ' The width grows by one for each unit of NumSVC, unlike the fixed 15 in
        ' FillSecondaryReport.
        ReportSettings.PageLayout.OutputWidth = 5 + Data.Classifier.NumSVC
        Report.TitleRuler = Rulers(4)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(Rulers(1), Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(858426), 0, Report)
        ReportPrinter.AddSectionEntry(41, 41, SectionCount2, Sections)

        ReportPrinter.ApplyTabStops(Rulers(11), Report)
        ReportPrinter.WriteCells(StringTable.GetString(895647), 0, StringTable.GetString(519933), 0, StringTable.GetString(329283), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340341), 0, StringTable.GetString(340341), 0, Report)
        _linesOnPage = 5
        ReportPrinter.ApplyFormatting(Report, 0, 0)
    End Sub
End Class
End Namespace
