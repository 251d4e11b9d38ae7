Namespace Reporting

''' <summary>
''' Comparable sales (procedure 136): the comparables analysis of procedure 371
''' (ReportBuilder21.PopulateReport) on the cells of this procedure's panel. The panel names the
''' subject by a variable (cells 1 to 24 and 81 to 97 are ReportBuilder21's own), and lists its
''' seventeen variables as rows of variable, weight and adjustment a unit (cells 25 to 75, three
''' a row): each is a similarity variable of its weight, and one with an adjustment is also an
''' adjusted variable. Cell 85, beside the counts of comparables, is the distance of the weighted
''' value (ReportBuilder21's cell 314), and the list of cell 21 the switch of the time adjustment
''' (cell 119).
''' </summary>
Friend NotInheritable Class SalesComparisonCalculator

    Friend Sub GenerateReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings(479) As ReportTypes.CellRecord
        For k As Integer = 0 To 479
            ReDim settings(k).Values(0)
        Next
        For k As Integer = 1 To 97
            If k <= 24 OrElse k >= 81 Then settings(k).Values(0) = cells(k).Values(0)
        Next
        settings(119).Values(0) = cells(21).Values(0)
        settings(314).Values(0) = cells(85).Values(0)
        Dim adjusted As Integer = 0
        For row As Integer = 1 To 17
            Dim first As Integer = 22 + 3 * row
            settings(23 + 2 * row).Values(0) = cells(first).Values(0)
            settings(24 + 2 * row).Values(0) = cells(first + 1).Values(0)
            If Len(Trim(CStr(cells(first + 2).Values(0)))) > 0 Then
                adjusted += 1
                settings(199 + 2 * adjusted).Values(0) = cells(first).Values(0)
                settings(200 + 2 * adjusted).Values(0) = cells(first + 2).Values(0)
            End If
        Next
        Call New ReportBuilder21().PopulateReport(procedureId, settings, panel)
    End Sub

End Class

End Namespace
