' Summarizes the d bootstrap values in m.X as a mean and a sample standard deviation. It then
' sorts them and, for each of the e percent levels in j, sets m.LCL and m.UCL from percentiles,
' either taken directly or reflected about m.Value.
Namespace Reporting
Partial Module HypothesisTests

    Public Sub ComputeBootstrapLimits( _
            ByRef d As System.Int32, _
            ByRef e As System.Int32, _
            ByRef g As System.Int32, _
            ByRef i As System.Int32, _
            ByRef j As System.Double(), _
            ByRef m As PoissonModels.BootDetailType)

        Dim c As Int32
        Dim f As Int32
        Dim n As Int32
        Dim withCount As Double
        Dim withMean As Double
        Dim t As Int32
        Dim u As Int32
        Dim amean As Double
        Dim ss As Double
        Dim delta As Double
        Dim k As Double
        Dim vb As Double

        amean = 0.0#
        withMean = 0.0#
        ss = 0.0#
        ' withMean counts the values so far; each value moves amean by its deviation over that
        ' count, while ss accumulates squared deviations in the same pass.
        For c = 1 To d
            vb = m.X(c)
            If c > 1 Then
                withCount = withMean
                withMean = withMean + 1
                vb = vb - amean
                delta = vb / withMean
                amean = amean + delta
                ss = ss + withCount * delta * vb
            Else
                withMean = 1.0#
                amean = vb
            End If
        Next c

        m.Mean = amean

        ' Fewer than two values gives zero rather than dividing by zero.
        If withMean >= 2 Then
            m.S = Math.Sqrt(Math.Abs(ss / (withMean - 1)))
        Else
            m.S = 0
        End If

        ArraySorter.SortValues(d, m.X)

        n = CInt(d / 2)

        ReDim m.LCL(e)
        ReDim m.UCL(e)

        For f = 1 To e

            ' A level of 95 becomes 0.95 and folds to 0.05, giving tails at 0.025 and 0.975.
            k = j(f) / 100.0#
            If k > 0.5 Then k = 1.0# - k
            ' Too few values leaves both limits Missing: with d of 20, 2/20 = 0.1 exceeds 0.05.
            If (2.0# / withMean > k) Then
                t = 0
                u = 0
                m.LCL(f) = Missing
                m.UCL(f) = Missing
                GoTo continue_next
            End If

            vb = Medians.PercentileValue(g, (k) / 2, d, m.X)
            delta = Medians.PercentileValue(g, 1 - k / 2, d, _
                                                         m.X)
            If (i = 0) Then
                m.LCL(f) = vb
                m.UCL(f) = delta
            Else
                ' A nonzero i reflects the percentiles about m.Value, so the upper percentile sets
                ' the lower limit; both limits are clamped to m.Min through m.Max.
                m.LCL(f) = 2 * m.Value - delta
                If (m.LCL(f) < m.Min) Then m.LCL(f) = m.Min
                If (m.LCL(f) > m.Max) Then m.LCL(f) = m.Max
                m.UCL(f) = 2 * m.Value - (vb)
                If (m.UCL(f) < m.Min) Then m.UCL(f) = m.Min
                If (m.UCL(f) > m.Max) Then m.UCL(f) = m.Max
            End If
continue_next:
        Next f

    End Sub

End Module
End Namespace
