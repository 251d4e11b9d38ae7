Namespace Reporting
''' <summary>
''' The randomization test of one sample's mean (the one-sample and paired procedures run it when
''' asked): T-squared of the mean against the hypothesized value, with one variable the square
''' of the t statistic, and its probability over MCSamples random sign changes of the deviations
''' from that value, the one-sample counterpart of HypothesisTests.ComputeT2Statistics.
''' </summary>
Module Outputs

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' T-squared of values 1 to count against hypothesized: control.G(1) holds the sample's
    ''' count, mean and variance, T2O the statistic and MCProb its randomization probability.
    ''' </summary>
    Sub ComputeT2(ByRef control As SectionVariable.T2Type, ByVal count As Double, ByVal hypothesized As Double, ByRef values() As Double, ByRef panel As FENBEFEN.PanelFrm)
        Dim n As Integer = CInt(count)
        control.ErrFlag = 0
        control.NumXs = 1
        control.NG = 1
        control.Nobs = n
        control.T2O = Missing
        control.MCProb = Missing
        ReDim control.G(1)
        ReDim control.G(1).Mean(1)
        ReDim control.G(1).Ss(1, 1)
        ReDim control.G(1).Vc(1, 1)
        control.G(1).N = n
        If n < 2 Then
            control.ErrFlag = 1
            Exit Sub
        End If
        Dim deviations(n) As Double
        For k As Integer = 1 To n
            deviations(k) = values(k) - hypothesized
        Next k
        control.T2O = OneSampleT2(deviations, n, control.G(1))
        control.G(1).Mean(1) += hypothesized
        If control.MCSamples <= 0 Then Exit Sub
        Dim scratch As SectionVariable.T2GroupType
        Dim flipped(n) As Double
        Dim atLeast As Integer = 0
        For sample As Integer = 1 To control.MCSamples
            If sample Mod 200 = 0 Then ProgressReporter.DoEvents()
            For k As Integer = 1 To n
                flipped(k) = If(RandomSource.NextRandom() < 0.5, -deviations(k), deviations(k))
            Next k
            If OneSampleT2(flipped, n, scratch) >= control.T2O Then atLeast += 1
        Next sample
        control.MCProb = atLeast / control.MCSamples
    End Sub

    ''' <summary>n times the squared mean of the deviations over their variance; group gets their mean, sum of squares and variance.</summary>
    Private Function OneSampleT2(ByRef deviations() As Double, ByVal n As Integer, ByRef group As SectionVariable.T2GroupType) As Double
        Dim mean As Double = 0, squares As Double = 0
        For k As Integer = 1 To n
            mean += deviations(k)
        Next k
        mean /= n
        For k As Integer = 1 To n
            squares += (deviations(k) - mean) ^ 2
        Next k
        ReDim group.Mean(1)
        ReDim group.Ss(1, 1)
        ReDim group.Vc(1, 1)
        group.N = n
        group.Mean(1) = mean
        group.Ss(1, 1) = squares
        group.Vc(1, 1) = squares / (n - 1)
        If group.Vc(1, 1) <= 0 Then Return If(mean = 0, 0, Double.MaxValue)
        Return n * mean * mean / group.Vc(1, 1)
    End Function

End Module
End Namespace
