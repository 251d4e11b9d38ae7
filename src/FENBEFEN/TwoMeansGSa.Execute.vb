' Writes one entry to _report: a string-table text followed by _currentIndex, placed between two
' ApplyFormatting calls.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa


  Private Sub Execute()

    With _report
      Reporting.ReportPrinter.ApplyFormatting(_report, 0, 0)
      ' The index is appended with no separator, so an index of 3 ends the text with "3".
      Reporting.ReportPrinter.WriteCells(Reporting.StringTable.GetString(1329657) & _currentIndex.ToString, 0, _report)
      Reporting.ReportPrinter.ApplyFormatting(_report, 1, 1)
    End With

  End Sub

End Class
End Namespace
