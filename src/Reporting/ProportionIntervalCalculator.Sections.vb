Namespace Reporting
    Partial Friend NotInheritable Class ProportionIntervalCalculator

        ''' <summary>
        ''' The heading row above a hypothesis table's column headings: procedures 418 and 419 put
        ''' one text over the decision column, as ScatterPlotBuilder does for its 415 and 416; 57
        ''' and 420 have none. Kind 1 tables have four columns, kind 2 tables five.
        ''' </summary>
        Private Sub PrintRecord(ByVal kind As Integer, ByVal d As Integer)
            If d <> 418 And d <> 419 Then Exit Sub
            If kind = 1 Then
                ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(962683), 0, EffectSetting)
            Else
                ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(962683), 0, EffectSetting)
            End If
        End Sub

    End Class
End Namespace
