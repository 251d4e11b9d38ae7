' Fills the Ptt title and first line from string-table text and the dataset's tax ID column.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

  Private Sub FillLabel()
    _report.Ptt.Title = StringTable.GetString(855140)

    _report.Ptt.Line1a = StringTable.GetString(799398)
    _report.Ptt.Line1b = _dataSet.ReportData.VLab(_dataSet.TaxIdColumn)

    ' Line2 and Line3 get empty strings, clearing any earlier values.
    _report.Ptt.Line2a = ""
    _report.Ptt.Line2b = ""

    _report.Ptt.Line3a = ""
    _report.Ptt.Line3b = ""

  End Sub
End Class
End Namespace
