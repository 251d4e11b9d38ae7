Namespace Reporting

''' <summary>
''' Tolerance intervals (procedure 186): for each variable (cell 1), intervals that hold at least
''' the proportion P (cell 3) of the population with confidence gamma (cell 4). Normal, two-sided
''' (cell 5): mean +- k s with Howe's k = z((1 + P) / 2) sqrt((n - 1)(1 + 1/n) / chi-square(1 -
''' gamma; n - 1)); normal, one-sided (cell 6): mean - k s and mean + k s with the factor of
''' Natrella's approximation; distribution-free (cell 7): the widest symmetric pair of order
''' statistics whose confidence, P(Binomial(n, P) &lt; s - r), reaches gamma, or the sample's
''' extremes with the confidence they reach.
''' </summary>
Friend NotInheritable Class ReportBuilder2

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim titles() As String = Nothing
        Dim factors() As Factors.FactorType = Nothing
        Dim numVars, missing, n, r As Integer
        Dim values() As Object
        Dim coverage, confidence, mean, sd, k, z, a, b, level As Double
        Dim decimals As String
        ValueTools.LoadLabels(procedureId, titles)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, numVars, factors)
        If numVars = 0 Then
            MsgBox(titles(22), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        coverage = MathHelper.ReadDouble(cells(3).Values(0))
        confidence = MathHelper.ReadDouble(cells(4).Values(0))
        If coverage <= 0 Or coverage >= 1 Or confidence <= 0 Or confidence >= 1 Then
            MsgBox("The proportion covered and the confidence must lie between 0 and 1.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        decimals = ValueFormatter.GetFormat(cells(8).Values(0), 0)
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        Dim title As String = "Tolerance intervals for " & coverage * 100 & "% of the population with " & confidence * 100 & "% confidence"
        CrossProducts.StartTable(title, {"Variable", "Interval", "n", "Mean", "SD", "Factor", "Lower", "Upper", "Confidence"}, he, rulers)
        For v As Integer = 1 To numVars
            Dim data As New List(Of Double)
            ReDim values(factors(v).Var.VarNo)
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                CellWriter.ReadRow(row, 1, {Nothing, factors(v)}, values, missing)
                If missing = 0 Then data.Add(CDbl(values(factors(v).Var.VarNo)))
            Next
            n = data.Count
            If n < 2 Then Continue For
            data.Sort()
            mean = data.Average()
            sd = Math.Sqrt(data.Sum(Function(x) (x - mean) ^ 2) / (n - 1))
            Dim name As String = factors(v).VarName
            If CInt(cells(5).Values(0)) <> 0 Then
                k = NormalDistribution.ComputeNormalQuantile((1 + coverage) / 2) * Math.Sqrt((n - 1) * (1 + 1 / n) / MathNet.Numerics.Distributions.ChiSquared.InvCDF(n - 1, 1 - confidence))
                CrossProducts.WriteCells(he, name, "Normal, two-sided", CStr(n), Number(mean, decimals), Number(sd, decimals), Number(k, decimals), Number(mean - k * sd, decimals), Number(mean + k * sd, decimals), "")
            End If
            If CInt(cells(6).Values(0)) <> 0 Then
                z = NormalDistribution.ComputeNormalQuantile(confidence)
                a = 1 - z * z / (2 * (n - 1))
                b = NormalDistribution.ComputeNormalQuantile(coverage) ^ 2 - z * z / n
                k = (NormalDistribution.ComputeNormalQuantile(coverage) + Math.Sqrt(NormalDistribution.ComputeNormalQuantile(coverage) ^ 2 - a * b)) / a
                CrossProducts.WriteCells(he, name, "Normal, one-sided", CStr(n), Number(mean, decimals), Number(sd, decimals), Number(k, decimals), Number(mean - k * sd, decimals), Number(mean + k * sd, decimals), "")
            End If
            If CInt(cells(7).Values(0)) <> 0 Then
                ' The interval from the r-th smallest to the r-th largest value; r grows while the
                ' confidence still reaches gamma.
                r = 1
                Do While r < n \ 2 AndAlso OrderConfidence(n, r + 1, coverage) >= confidence
                    r += 1
                Loop
                level = OrderConfidence(n, r, coverage)
                CrossProducts.WriteCells(he, name, "Distribution-free", CStr(n), "", "", "", Number(data(r - 1), decimals), Number(data(n - r), decimals), Number(level, "0.000000"))
            End If
        Next
        ReportPrinter.WriteBlankLine(he)
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The confidence that the r-th smallest to r-th largest of n values cover the proportion p:
    ''' the chance of fewer than n - 2r + 1 successes in n trials of chance p.
    ''' </summary>
    Private Shared Function OrderConfidence(ByVal n As Integer, ByVal r As Integer, ByVal p As Double) As Double
        Return MathNet.Numerics.Distributions.Binomial.CDF(p, n, n - 2 * r)
    End Function

    Private Shared Function Number(ByVal value As Double, ByVal format As String) As String
        Return ValueFormatter.FormatValue(value, format)
    End Function

End Class

End Namespace
