Namespace Reporting
    Partial Friend NotInheritable Class CapabilityAnalyzer

        ''' <summary>
        ''' The chi-square test of normality of segment Columns over its seven classes (Freq 2 to 8:
        ''' the tails beyond ±2.5 sigma and the classes between the z bounds Nodes), as
        ''' CapabilityCalculator's capability notes run it: classes are pooled until their expected
        ''' count passes 5, and once 95% is expected the rest of the upper tail is folded in. Token 1
        ''' gives the statistic (Shear) and the number of pooled terms (NodeCount); Token 2 also
        ''' writes each class's row (bounds, observed, expected, difference, their percents, term).
        ''' </summary>
        Private Sub AdvanceStage()
            Dim count As Double = _chartParams.capcount(Columns)
            Dim mean As Double = _chartParams.Mean(Columns), sigma As Double = _chartParams.Sigma(Columns)
            Dim share, expected, observed, expectedTotal, observedTotal, pooledExpected, pooledObserved, term As Double
            Dim folded As Integer
            Shear = 0.0#
            NodeCount = 0
            If count <= 0 Then Exit Sub
            For cls As Integer = 2 To 8
                Payloads = New Object(9) {}
                If cls = 2 Then
                    share = NormalDistribution.NormalCdf(-2.5#)
                    Payloads(2) = -2.5 * sigma + mean
                ElseIf cls = 8 Then
                    share = 1 - NormalDistribution.NormalCdf(2.5#)
                    Payloads(1) = 2.5 * sigma + mean
                Else
                    share = NormalDistribution.NormalCdf(Nodes(cls)) - NormalDistribution.NormalCdf(Nodes(cls - 1))
                    Payloads(1) = Nodes(cls - 1) * sigma + mean
                    Payloads(2) = Nodes(cls) * sigma + mean
                End If
                expected = share * count
                observed = _chartParams.Freq(Columns, cls)
                expectedTotal += expected
                observedTotal += observed
                If folded = 0 Then
                    pooledExpected += expected
                    pooledObserved += observed
                End If
                If expectedTotal / count > 0.95 And folded = 0 Then
                    pooledExpected += count - expectedTotal
                    pooledObserved += count - observedTotal
                    folded = 1
                End If
                If (pooledExpected > 5.0# Or cls = 8) And folded < 2 Then
                    NodeCount += 1
                    term = (pooledObserved - pooledExpected) * (pooledObserved - pooledExpected) / pooledExpected
                    pooledExpected = 0.0#
                    pooledObserved = 0.0#
                    If folded = 1 Then folded = 2
                Else
                    term = 0.0#
                End If
                Shear += term
                If Token = 2 Then
                    Payloads(3) = ValueFormatter.FormatValue(observed, StringTable.GetString(907501))
                    Payloads(4) = ValueFormatter.FormatValue(expected, StringTable.GetString(907501))
                    Payloads(5) = ValueFormatter.FormatValue(observed - expected, StringTable.GetString(907501))
                    Payloads(6) = ValueFormatter.FormatValue(100 * observed / count, StringTable.GetString(907501))
                    Payloads(7) = ValueFormatter.FormatValue(100 * share, StringTable.GetString(907501))
                    Payloads(8) = ValueFormatter.FormatValue(100 * observed / count - 100 * share, StringTable.GetString(907501))
                    Payloads(9) = ValueFormatter.FormatValue(term, StringTable.GetString(894086))
                    ReportPrinter.WriteRow(Payloads(1), PointCount, Payloads(2), PointCount, Payloads(3), PointCount, Payloads(4), PointCount, Payloads(5), PointCount,
                        Payloads(6), PointCount, Payloads(7), PointCount, Payloads(8), PointCount, Payloads(9), PointCount, HeightKind)
                End If
            Next cls
        End Sub

    End Class
End Namespace
