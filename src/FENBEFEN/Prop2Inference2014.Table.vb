Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    ''' <summary>
    ''' Reads the zero-cell adjustment as Props2corr2014.FillReportFields reads the same controls
    ''' (equalv 0 none, 1 zero cells only, 2 every cell; sm1 the amount added), and puts the
    ''' two-by-two table being reported (rows are the samples, columns the outcomes) where the
    ''' report's tables, charts and summary read it.
    ''' </summary>
    Private Sub LoadTableOptions()
        If Records(91).ParagraphValues(0) > 0 Then
            Profile.equalv = CInt(Records(43).ParagraphValues(0)) + 1
        Else
            Profile.equalv = 0
        End If
        Profile.sm1 = Math.Abs(MathHelper.ReadDouble(Records(44).ParagraphValues(0)))

        With Profile.InputRecord
            Profile.Count11 = .Cell11
            Profile.Count12 = .Cell12
            Profile.Count21 = .Cell21
            Profile.Count22 = .Cell22
            Profile.RowTotal1 = .N1
            Profile.RowTotal2 = .N2
            Profile.GrandTotal = .GrandTotal
        End With
        Profile.ColumnTotal1 = Profile.Count11 + Profile.Count21
        Profile.ColumnTotal2 = Profile.Count12 + Profile.Count22
        Profile.Group1Successes = Profile.Count11
        Profile.Group1Failures = Profile.Count12
        Profile.Group1Total = Profile.RowTotal1
        Profile.Group2Successes = Profile.Count21
        Profile.Group2Failures = Profile.Count22
        Profile.Group2Total = Profile.RowTotal2
        ' The summary's proportions, and each group's odds (successes to failures) as the factors
        ' of its odds ratio.
        If Profile.Group1Total > 0 Then Profile.Proportion1 = Profile.Group1Successes / Profile.Group1Total
        If Profile.Group2Total > 0 Then Profile.Proportion2 = Profile.Group2Successes / Profile.Group2Total
        Profile.Numerator1 = Profile.Group1Successes : Profile.Denominator1 = Profile.Group1Failures
        Profile.Numerator2 = Profile.Group2Failures : Profile.Denominator2 = Profile.Group2Successes
    End Sub

End Class
End Namespace
