' Writes the opening of a report: a title block, a section title picked by the data set's
' ModelType, and a three-row column header whose wording and column count also depend on
' ModelType. BuildLayout runs in a fixed order: it sets the title ruler, writes the title block,
' applies tab stops from ruler entry 1, and writes the section title. It then switches to ruler
' entry 3 for the header rows and resets formatting to (0, 0) at the end.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12
	
	Private Sub BuildLayout()
		
        ' Ruler entry 6 is assigned to the report before the title block is written.
        _report.TitleRuler = _rulers(6)
   	
        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyTabStops(_rulers(1), _report)
		ReportPrinter.ApplyFormatting(_report, 1, 1)
		' If ModelType is not 1, 2 or 3, no case matches and FactorLabel keeps its earlier value,
		' which is still written as the section title.
		Select Case _dataSet.ModelType
            Case 1
                FactorLabel = StringTable.GetString(663066)
            Case 2
                FactorLabel = StringTable.GetString(866509)
            Case 3
                FactorLabel = StringTable.GetString(866574)
        End Select
		ReportPrinter.WriteSectionTitle(FactorLabel, 0, _report)
        ReportPrinter.WriteBlankLine(_report)
        
        ' The header rows use the tab stops of ruler entry 3, not the entry 1 stops used for the
        ' title.
        ReportPrinter.ApplyTabStops(_rulers(3), _report)
      
        ReportPrinter.ApplyFormatting(_report, 1, 0)
        
        
        ' Cases 1 and 2 write six cells per row and case 3 writes five, since it drops the second
        ' column. Any other ModelType writes no header rows. Formatting changes to (1, 1) only
        ' before the third row.
        Select Case _dataSet.ModelType
            Case 1
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(960001), 0, StringTable.GetString(960001), 0, StringTable.GetString(1113344), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(797137), 0, StringTable.GetString(799954), 0, StringTable.GetString(824648), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(951528), 0, StringTable.GetString(799963), 0, StringTable.GetString(951543), 0, _report)
            Case 2
                ' The fourth and fifth headings wrap the data set's ConfidenceText between two
                ' table strings, so each row carries the current value.
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & _dataSet.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _dataSet.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(1113344), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(340974), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, StringTable.GetString(824648), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(899415), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(951543), 0, _report)
            Case 3
                ReportPrinter.WriteRow("", 0, StringTable.GetString(201726), 0, StringTable.GetString(1113344), 0, StringTable.GetString(416322) & _dataSet.ConfidenceText & StringTable.GetString(29085), 0, StringTable.GetString(416393) & _dataSet.ConfidenceText & StringTable.GetString(29085), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(824648), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(899406), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, _report)
        End Select
		' Resetting to (0, 0) keeps the (1, 1) formatting set before the last header row from
		' carrying into later output.
		ReportPrinter.ApplyFormatting(_report, 0, 0)

    End Sub

End Class
End Namespace
