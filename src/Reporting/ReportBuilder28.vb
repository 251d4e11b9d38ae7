Imports Dist = MathNet.Numerics.Distributions

Namespace Reporting
''' <summary>
''' Procedure 287: data simulation, as many random values as cell 3 asks (100 where it names no
''' number) from the distribution typed in cell 1 as its name and parameters, such as
''' Normal(0, 1): Normal(mean, sd), Uniform(low, high), Exponential(mean), Gamma(shape, scale),
''' Beta(a, b), ChiSquare(df), T(df), F(df1, df2), LogNormal(mu, sigma), Weibull(shape, scale),
''' Binomial(n, p), Poisson(mean). The values go into the variable of cell 30; the report gives
''' their summary (check box 28) and histogram (button 53, as procedure 78 draws it).
''' </summary>
Friend NotInheritable Class ReportBuilder28

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells, owner As FENBEFEN.PanelFrm = panel, id As Integer = procedureId
        PlotTableReport.Run(Sub() Simulate(id, settings, owner))
    End Sub

    Private Sub Simulate(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim formula As String = Trim(CStr(If(cells(1).Values(0), "")))
        Dim parts() As String = formula.Split({"("c, ")"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(part) part.Trim()).ToArray()
        Dim p() As Double = parts.Skip(1).Select(Function(x) MathHelper.ReadDouble(x)).ToArray()
        Dim draw As Func(Of Double, Double) = Quantile(If(parts.Length > 0, parts(0).ToLowerInvariant(), ""), p)
        If draw Is Nothing Then
            MsgBox("The distribution " & formula & " is not one this simulation draws from.")
            Exit Sub
        End If
        Dim count As Integer = CInt(Int(MathHelper.ReadDouble(cells(3).Values(0))))
        If count < 1 Then count = 100
        Dim seed As Integer
        RandomSource.SeedFrom("", seed)
        Dim values As New List(Of Double)
        For k As Integer = 1 To count
            values.Add(draw(RandomSource.NextRandom()))
        Next
        Dim store As Factors.FactorType = PlotGroups.Column(cells(30).Values(0))
        If store.Var.VarNo > 0 Then
            For row As Integer = 1 To Math.Max(count, CellWriter.GetCount())
                CellWriter.SetValue(If(row <= count, values(row - 1), -1.7E+308), row, store.Var.VarNo)
            Next
        End If

        Dim texts() As String = Nothing
        ValueTools.LoadLabels(procedureId, texts)
        Dim report As New PlotTableReport()
        If CInt(MathHelper.ReadDouble(cells(28).Values(0))) <> 0 Then
            Dim sorted() As Double = values.OrderBy(Function(v) v).ToArray()
            report.WriteTable(texts(1), formula, {"Count", "Mean", "Standard deviation", "Least", "Median", "Greatest"}, New List(Of Object()) From {
                New Object() {count, values.Average(), If(count > 1, MathNet.Numerics.Statistics.Statistics.StandardDeviation(values), -1.7E+308), sorted(0), MathNet.Numerics.Statistics.Statistics.Median(sorted), sorted(count - 1)}})
        End If
        Dim settings As String = CStr(cells(53).Values(0))
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        Dim column() As Double = {0.0}.Concat(values).ToArray()
        PlotRenderer.CreateHistogram("", settings, CInt(cells(54).Values(0)), 0, plotCount, fileNames, count, column, formula, formula, panel)
        report.WritePictures(formula, plotCount, fileNames)
        cells(53).Values(0) = settings
        report.Finish(panel)
    End Sub

    ''' <summary>The quantile function of the distribution named (its first letters will do), Nothing for an unknown name.</summary>
    Private Shared Function Quantile(ByVal name As String, ByVal p() As Double) As Func(Of Double, Double)
        Dim a As Double = If(p.Length > 0, p(0), 0), b As Double = If(p.Length > 1, p(1), 1)
        If name = "" Then Return Nothing
        If "normal".StartsWith(name) Then Return Function(u) Dist.Normal.InvCDF(a, b, u)
        If "uniform".StartsWith(name) Then Return Function(u) a + (b - a) * u
        If "exponential".StartsWith(name) Then Return Function(u) -a * Math.Log(1 - u)
        If "gamma".StartsWith(name) Then Return Function(u) Dist.Gamma.InvCDF(a, 1 / b, u)
        If "beta".StartsWith(name) Then Return Function(u) Dist.Beta.InvCDF(a, b, u)
        If "chisquare".StartsWith(name) Then Return Function(u) Dist.ChiSquared.InvCDF(a, u)
        If "t" = name Then Return Function(u) Dist.StudentT.InvCDF(0, 1, a, u)
        If "f" = name Then Return Function(u) Dist.FisherSnedecor.InvCDF(a, b, u)
        If "lognormal".StartsWith(name) Then Return Function(u) Dist.LogNormal.InvCDF(a, b, u)
        If "weibull".StartsWith(name) Then Return Function(u) b * Math.Pow(-Math.Log(1 - u), 1 / a)
        If "binomial".StartsWith(name) Then Return Function(u) Discrete(u, Function(k) Dist.Binomial.CDF(b, CInt(a), k))
        If "poisson".StartsWith(name) Then Return Function(u) Discrete(u, Function(k) Dist.Poisson.CDF(a, k))
        Return Nothing
    End Function

    ''' <summary>The least whole k whose distribution function reaches u.</summary>
    Private Shared Function Discrete(ByVal u As Double, ByVal cdf As Func(Of Double, Double)) As Double
        Dim k As Integer = 0
        Do While cdf(k) < u AndAlso k < 100000000
            k += 1
        Loop
        Return k
    End Function

End Class
End Namespace
