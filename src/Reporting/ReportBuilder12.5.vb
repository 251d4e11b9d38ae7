Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder12

  Private Sub FillLabel()
    _report.PageTitle.Title = StringTable.GetString(855140)

    _report.PageTitle.Line1a = StringTable.GetString(799398)
    ' Line1b shows the TaxIdColumn variable's label beside the Line1a caption.
    _report.PageTitle.Line1b = _dataSet.ReportData.VLab(_dataSet.TaxIdColumn)

    ' Heading lines two and three stay blank for this report.
    _report.PageTitle.Line2a = ""
    _report.PageTitle.Line2b = ""

    _report.PageTitle.Line3a = ""
    _report.PageTitle.Line3b = ""

  End Sub
End Class
End Namespace
