Namespace Reporting
''' <summary>
''' Pieces of the two-group comparisons: the Mann-Whitney kernel of a pair of values and the
''' rates of a classification table.
''' </summary>
Module CrossProducts

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' The Mann-Whitney score of a group-0 value against a group-1 value: 1 when the group-1
    ''' value is larger, 0.5 for a tie, 0 when smaller, -1.7E+308 when either is missing.
    ''' </summary>
    Function ScoreDifference(ByVal method As Integer, ByVal value0 As Double, ByVal value1 As Double) As Double
        If value0 = Missing OrElse value1 = Missing Then Return Missing
        If value1 > value0 Then Return 1.0#
        If value1 = value0 Then Return 0.5
        Return 0.0#
    End Function

    Function PairTerm(ByVal method As Integer, ByVal value0 As Double, ByVal value1 As Double) As Double
        Return ScoreDifference(method, value0, value1)
    End Function

    Function CompareValues(ByVal method As Integer, ByVal value0 As Double, ByVal value1 As Double) As Double
        Return ScoreDifference(method, value0, value1)
    End Function

    ''' <summary>Sensitivity TP / (TP + FN) and specificity TN / (TN + FP); -1.7E+308 when a margin is empty.</summary>
    Sub ComputeRates(ByRef cell As SectionVariable.ResultSet)
        Dim positives As Double = cell.TruePositives + cell.FalseNegatives
        Dim negatives As Double = cell.TrueNegatives + cell.FalsePositives
        cell.Sensitivity = If(positives > 0, cell.TruePositives / positives, Missing)
        cell.Specificity = If(negatives > 0, cell.TrueNegatives / negatives, Missing)
    End Sub

End Module
End Namespace
