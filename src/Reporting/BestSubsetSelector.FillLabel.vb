' Fills the report's title and label lines: line one pairs a caption with the selected factor's
' variable label, and lines two and three are blanked.
Namespace Reporting
    Partial Friend NotInheritable Class BestSubsetSelector

        Private Sub FillLabel()

            Report.Ptt.Title = StringTable.GetString(855140)

            Report.Ptt.Line1a = StringTable.GetString(799398)
            ' Data.FactorIndex must be a valid index into VLab.
            Report.Ptt.Line1b = Data.ReportData.VLab(Data.FactorIndex)
            ' Setting these to empty overwrites any earlier text.
            Report.Ptt.Line2a = ""
            Report.Ptt.Line2b = ""
            Report.Ptt.Line3a = ""
            Report.Ptt.Line3b = ""
        End Sub

    End Class
End Namespace
