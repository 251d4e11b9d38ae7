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
        Profile.sm1 = Math.Abs(MathHelper.CumulativeProbability(Records(44).ParagraphValues(0)))

        With Profile.InputRecord
            Profile.Count11 = .c445958fa8db26e97e3dbcd02c5944c3d
            Profile.Count12 = .c2993bfbaac794b0e8ed34de88b761fa5
            Profile.Count21 = .c2ef998ad1736323ec44d6a51083bf7d2
            Profile.Count22 = .c5d26343922600d3355d48ce8cf5cf2a7
            Profile.RowTotal1 = .c46ccc2adfc37dcd2357be0bb28bbed86
            Profile.RowTotal2 = .c0050e7f8ef4a3a4556266d31d0cb6ad7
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
