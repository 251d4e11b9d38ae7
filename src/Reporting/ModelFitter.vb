Namespace Reporting
''' <summary>
''' The Poisson regressions (ReportWriter, ReportBuilder13): a row of rows() holds its numeric
''' predictors in Values2 (after the intercept's 1), its category levels in Ids, its frequency
''' Gamma (Rank 1 when unusable), exposure Weight, count Scale (Flags 1 when unusable) and
''' ln(Scale!) in Shrinkage. log E(count) = log(exposure) + x'b is fitted by Newton-Raphson.
''' </summary>
Module ModelFitter

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' The design row of every row in Targets(1 To NumXs), from the model's columns (ModelType.df:
    ''' the intercept, numeric predictors and contrasts of the levels, multiplied over a column's
    ''' variables). A column that is a combination of the ones before it over the usable rows is
    ''' zeroed and marked inactive (df.Active 0).
    ''' </summary>
    Sub EstimateModel(ByRef model As Analysis2, ByRef rows() As DataPoint)
        Dim mt As CategoryModels.MdlModelType = model.ModelType
        Dim numeric As Integer = model.Rounds
        For r As Integer = 1 To model.CountType.Total
            With rows(r)
                ReDim .Targets(mt.NumXs)
                For c As Integer = 1 To mt.NumXs
                    Dim value As Double = 1
                    For v As Integer = 1 To mt.df(c).NumVars
                        Dim id As Integer = mt.df(c).VarId(v)
                        If id <= numeric Then
                            value *= .Values2(id + mt.Intercept)
                        Else
                            value *= mt.Vars(id).Contrast(mt.df(c).Lvl(v), .Ids(id - numeric))
                        End If
                    Next
                    .Targets(c) = value
                Next
            End With
        Next
        Dim basis As New List(Of Double())
        For c As Integer = 1 To mt.NumXs
            Dim column(model.CountType.Total) As Double
            Dim size As Double = 0
            For r As Integer = 1 To model.CountType.Total
                If Usable(rows(r)) Then column(r) = rows(r).Targets(c)
                size += column(r) * column(r)
            Next
            For Each u As Double() In basis
                Dim dot As Double = 0
                For r As Integer = 1 To model.CountType.Total
                    dot += u(r) * column(r)
                Next
                For r As Integer = 1 To model.CountType.Total
                    column(r) -= dot * u(r)
                Next
            Next
            Dim left As Double = 0
            For r As Integer = 1 To model.CountType.Total
                left += column(r) * column(r)
            Next
            If size > 0 AndAlso left > 0.000000001 * size Then
                Dim length As Double = Math.Sqrt(left)
                For r As Integer = 1 To model.CountType.Total
                    column(r) /= length
                Next
                basis.Add(column)
            Else
                model.ModelType.df(c).Active = 0
                For r As Integer = 1 To model.CountType.Total
                    rows(r).Targets(c) = 0
                Next
            End If
        Next
    End Sub

    Sub Compute(ByRef model As Analysis2, ByRef rows() As DataPoint)
        EstimateModel(model, rows)
    End Sub

    Private Function Usable(ByRef row As DataPoint) As Boolean
        Return row.Rank = 0 AndAlso row.Flags = 0
    End Function

    ''' <summary>
    ''' Fits the submodel's columns IXD(1 To NumActiveXs): Beta, the inverse of the information
    ''' XXI, the log likelihood (frequency-weighted over the usable rows) and the iterations. Each
    ''' row gets its fitted count (Leverage), residual (Gradient), Pearson residual (Tolerance) and
    ''' deviance residual (Dispersion); the model its Pearson dispersion (Deviation) and the factor
    ''' the Pearson residuals are scaled by (Minimum: 1, or 1 / root dispersion when Cycles is set).
    ''' A column with no information of its own keeps coefficient 0.
    ''' </summary>
    Sub Fit(ByRef model As Analysis2, ByRef subModel As FENBEFEN.PRSubModelType, ByRef rows() As DataPoint, ByRef panel As FENBEFEN.PanelFrm)
        Dim m As Integer = subModel.NumActiveXs
        Dim cols() As Integer = subModel.IXD
        Dim beta(m) As Double
        For k As Integer = 1 To m
            If model.ModelType.df(cols(k)).NumVars = 0 AndAlso model.SumExposure > 0 AndAlso model.SumY > 0 Then beta(k) = Math.Log(model.SumY / model.SumExposure)
        Next
        Dim info(m, m) As Double, inverse(m, m) As Double
        Dim logLike As Double = LogLikelihood(model, cols, m, beta, rows), iterations As Integer
        Dim limit As Integer = If(model.Upper >= 1, CInt(model.Upper), 50)
        Dim tolerance As Double = If(model.Delta > 0, model.Delta, 0.00000001)
        For iterations = 1 To limit
            ProgressReporter.DoEvents()
            Dim score(m) As Double
            Array.Clear(info, 0, info.Length)
            For r As Integer = 1 To model.CountType.Total
                If Not Usable(rows(r)) Then Continue For
                Dim mu As Double = FittedCount(rows(r), cols, m, beta)
                For a As Integer = 1 To m
                    Dim xa As Double = rows(r).Targets(cols(a))
                    score(a) += rows(r).Gamma * (rows(r).Scale - mu) * xa
                    For b As Integer = 1 To m
                        info(a, b) += rows(r).Gamma * mu * xa * rows(r).Targets(cols(b))
                    Next
                Next
            Next
            inverse = Invert(info, m)
            Dim change As Double = 0
            For a As Integer = 1 To m
                Dim delta As Double = 0
                For b As Integer = 1 To m
                    delta += inverse(a, b) * score(b)
                Next
                beta(a) += delta
                change = Math.Max(change, Math.Abs(delta))
            Next
            Dim previous As Double = logLike
            logLike = LogLikelihood(model, cols, m, beta, rows)
            If change < tolerance OrElse Math.Abs(logLike - previous) <= tolerance * Math.Max(1, Math.Abs(logLike)) Then Exit For
        Next
        subModel.Beta = beta
        subModel.XXI = inverse
        subModel.LogLike = logLike
        subModel.Iterations = Math.Min(iterations, limit)
        Dim pearson As Double = 0
        For r As Integer = 1 To model.CountType.Total
            With rows(r)
                .Leverage = FittedCount(rows(r), cols, m, beta)
                If Usable(rows(r)) Then
                    .Gradient = .Scale - .Leverage
                    .Tolerance = If(.Leverage > 0, .Gradient / Math.Sqrt(.Leverage), Missing)
                    Dim d As Double = If(.Scale > 0, .Scale * Math.Log(.Scale / .Leverage), 0) - .Gradient
                    .Dispersion = Math.Sign(.Gradient) * Math.Sqrt(Math.Max(0, 2 * d))
                    If .Tolerance <> Missing Then pearson += .Gamma * .Tolerance ^ 2
                Else
                    .Gradient = Missing
                    .Tolerance = Missing
                    .Dispersion = Missing
                End If
            End With
        Next
        model.Deviation = If(model.SumFreq > m, pearson / (model.SumFreq - m), 1)
        model.Minimum = If(model.Cycles <> 0 AndAlso model.Deviation > 0, 1 / Math.Sqrt(model.Deviation), 1)
    End Sub

    Private Function FittedCount(ByRef row As DataPoint, ByVal cols() As Integer, ByVal m As Integer, ByVal beta() As Double) As Double
        Dim eta As Double = Math.Log(If(row.Weight > 0, row.Weight, 1))
        For k As Integer = 1 To m
            eta += beta(k) * row.Targets(cols(k))
        Next
        Return Math.Exp(Math.Min(eta, 700))
    End Function

    Private Function LogLikelihood(ByRef model As Analysis2, ByVal cols() As Integer, ByVal m As Integer, ByVal beta() As Double, ByRef rows() As DataPoint) As Double
        Dim total As Double = 0
        For r As Integer = 1 To model.CountType.Total
            If Not Usable(rows(r)) Then Continue For
            Dim mu As Double = FittedCount(rows(r), cols, m, beta)
            total += rows(r).Gamma * (rows(r).Scale * Math.Log(Math.Max(mu, Double.Epsilon)) - mu - rows(r).Shrinkage)
        Next
        Return total
    End Function

    ''' <summary>The inverse of the information over the columns that carry information of their own (others 0).</summary>
    Private Function Invert(ByVal info(,) As Double, ByVal m As Integer) As Double(,)
        Dim inverse(m, m) As Double
        Dim work(,) As Double = CType(info.Clone(), Double(,))
        Dim keep As New List(Of Integer)
        For k As Integer = 1 To m
            Dim pivot As Double = work(k, k)
            If pivot <= 0.000000001 * Math.Max(info(k, k), ReportSettings.Epsilon) Then Continue For
            keep.Add(k)
            For r As Integer = k + 1 To m
                Dim f As Double = work(r, k) / pivot
                For c As Integer = k To m
                    work(r, c) -= f * work(k, c)
                Next
            Next
        Next
        If keep.Count = 0 Then Return inverse
        Dim reduced = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(keep.Count, keep.Count, Function(a, b) info(keep(a), keep(b))).Inverse()
        For a As Integer = 0 To keep.Count - 1
            For b As Integer = 0 To keep.Count - 1
                inverse(keep(a), keep(b)) = reduced(a, b)
            Next
        Next
        Return inverse
    End Function

End Module
End Namespace
