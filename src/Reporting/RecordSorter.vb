Namespace Reporting
''' <summary>
''' Sorts the computed tests of the correlated proportions report into their decisions: a test
''' whose probability is below the report's threshold rejects its null hypothesis.
''' </summary>
Module RecordSorter

    Private Const Missing As Double = -1.7E+308

    Private Function DecisionFor(ByVal probability As Double, ByVal alpha As Double, ByVal rejectId As Integer, ByVal acceptId As Integer) As String
        If probability = Missing Then Return ""
        Return StringTable.GetString(If(probability < alpha, rejectId, acceptId))
    End Function

    ''' <summary>
    ''' Fills Decision of the two-sided and one-sided tests (ProbValue), of the fourth, sixth and
    ''' seventh statistics (ProbLevel) and of the equivalence results (PValue).
    ''' </summary>
    Sub Sort(ByRef record As PrintRecords.ReportOptions)
        Dim alpha As Double = record.ProbThreshold
        record.TwoSidedTest.Decision = DecisionFor(record.TwoSidedTest.ProbValue, alpha, 199614, 199621)
        record.LowerTailTest.Decision = DecisionFor(record.LowerTailTest.ProbValue, alpha, 199614, 199621)
        record.UpperTailTest.Decision = DecisionFor(record.UpperTailTest.ProbValue, alpha, 199614, 199621)
        record.FourthStat.Decision = DecisionFor(record.FourthStat.ProbLevel, alpha, 199614, 199621)
        record.SixthStat.Decision = DecisionFor(record.SixthStat.ProbLevel, alpha, 199614, 199621)
        record.SeventhStat.Decision = DecisionFor(record.SeventhStat.ProbLevel, alpha, 199614, 199621)
        record.ConfidenceData.Decision = DecisionFor(record.ConfidenceData.PValue, alpha, 796544, 1067885)
        record.rCorrel.Decision = DecisionFor(record.rCorrel.PValue, alpha, 796544, 1067885)
    End Sub

End Module
End Namespace
