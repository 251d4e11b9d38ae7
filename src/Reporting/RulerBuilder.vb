Namespace Reporting

''' <summary>
''' Stepwise regression (procedure 61) of the response (cell 1) on the X variables (cell 2), weighted
''' by the variable of cell 7 where one is given, read and fitted as the all possible regressions
''' (PlotReport) read and fit them. Forward selection (cell 3: 0) adds, at each step, the variable
''' of the largest partial F while its probability is below that to enter (cell 4); backward
''' elimination (1) starts from all of them and removes the variable of the smallest partial F
''' while its probability is above that to remove (cell 5); stepwise (2) adds as forward selection
''' does, then removes any variable that has come above the probability to remove. It reports each
''' step (the variable, its F and probability, the model's R-squared and mean square error) and
''' the final model's coefficients with their t tests.
''' </summary>
Friend NotInheritable Class RulerBuilder

    Friend Sub BuildRulers(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim labels() As String = Nothing
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        Dim names() As String = Nothing
        Dim y() As Double = Nothing
        Dim x(,) As Double = Nothing
        Try
            ValueTools.LoadLabels(procedureId, labels)
            If Not PlotReport.ReadRegression(cells(1).Values(0), cells(2).Values(0), cells(7).Values(0), names, y, x) Then Exit Sub
            Dim p As Integer = names.Length - 1, n As Integer = y.Length
            Dim method As Integer = CInt(MathHelper.ReadDouble(cells(3).Values(0)))
            Dim toEnter As Double = MathHelper.ReadDouble(cells(4).Values(0)), toRemove As Double = MathHelper.ReadDouble(cells(5).Values(0))
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(6).Values(0), 0)
            Dim total As Double = PlotReport.SumOfSquares(y, x, New Integer() {})
            Dim model As New List(Of Integer)
            If method = 1 Then model.AddRange(Enumerable.Range(1, p))

            ProcedureSteps.BeginReport(panel, he, rulers)
            ProcedureSteps.WriteTitle(labels(1), ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))), "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"Step", "Action", "Variable", "F", "Prob", "R-squared", "MSE"}, he)
            Dim stepNumber As Integer = 0
            Do
                Dim sse As Double = PlotReport.SumOfSquares(y, x, model.ToArray())
                Dim candidate As Integer = 0, candidateF As Double = 0, adding As Boolean = False
                ' Removal first where a variable has come above the probability to remove.
                If method <> 0 Then
                    For Each j As Integer In model
                        Dim reduced As Double = PlotReport.SumOfSquares(y, x, model.Where(Function(k) k <> j).ToArray())
                        Dim f As Double = (reduced - sse) / (sse / (n - model.Count - 1))
                        If candidate = 0 OrElse f < candidateF Then candidate = j : candidateF = f
                    Next
                    If candidate <> 0 AndAlso Probability(candidateF, n - model.Count - 1) <= toRemove Then candidate = 0
                End If
                If candidate = 0 AndAlso method <> 1 Then
                    adding = True
                    For j As Integer = 1 To p
                        If model.Contains(j) Then Continue For
                        Dim larger As Double = PlotReport.SumOfSquares(y, x, model.Concat({j}).ToArray())
                        Dim f As Double = (sse - larger) / (larger / (n - model.Count - 2))
                        If candidate = 0 OrElse f > candidateF Then candidate = j : candidateF = f
                    Next
                    If candidate <> 0 AndAlso Probability(candidateF, n - model.Count - 2) >= toEnter Then candidate = 0
                End If
                If candidate = 0 OrElse stepNumber >= 2 * p + 2 Then Exit Do
                Dim df As Integer = n - model.Count - If(adding, 2, 1)
                If adding Then model.Add(candidate) Else model.Remove(candidate)
                stepNumber += 1
                Dim after As Double = PlotReport.SumOfSquares(y, x, model.ToArray())
                ProcedureSteps.WriteCells(New Object() {stepNumber, If(adding, "Entered", "Removed"), names(candidate), ValueFormatter.FormatValue(candidateF, valueFormat),
                    ValueFormatter.FormatValue(Probability(candidateF, df), valueFormat), ValueFormatter.FormatValue(1 - after / total, valueFormat),
                    ValueFormatter.FormatValue(after / (n - model.Count - 1), valueFormat)}, he)
            Loop
            ReportPrinter.WriteBlankLine(he)

            model.Sort()
            Dim coefficients As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = Nothing
            Dim residual As Double = PlotReport.Fit(y, x, model.ToArray(), coefficients)
            Dim mse As Double = residual / (n - model.Count - 1)
            Dim design = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(n, model.Count + 1, Function(i, j) x(i, If(j = 0, 0, model(j - 1))))
            Dim inverse = (design.TransposeThisAndMultiply(design)).Inverse()
            ProcedureSteps.WriteHeading(New Object() {"Term", "Coefficient", "Std Err", "T", "Prob"}, he)
            For j As Integer = 0 To model.Count
                Dim se As Double = Math.Sqrt(mse * inverse(j, j))
                Dim t As Double = coefficients(j) / se
                ProcedureSteps.WriteCells(New Object() {If(j = 0, "Intercept", names(model(j - 1))), ValueFormatter.FormatValue(coefficients(j), valueFormat), ValueFormatter.FormatValue(se, valueFormat),
                    ValueFormatter.FormatValue(t, valueFormat), ValueFormatter.FormatValue(2 * (1 - MathNet.Numerics.Distributions.StudentT.CDF(0, 1, n - model.Count - 1, Math.Abs(t))), valueFormat)}, he)
            Next
            ReportPrinter.WriteBlankLine(he)
            ReportPrinter.WriteCells("R-squared", 0, ValueFormatter.FormatValue(1 - residual / total, valueFormat), 0, "MSE", 0, ValueFormatter.FormatValue(mse, valueFormat), 0, he)
            ProcedureSteps.EndReport(panel, he)
        Catch
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    ''' <summary>The probability above a partial F on 1 and df degrees of freedom.</summary>
    Private Shared Function Probability(ByVal f As Double, ByVal df As Integer) As Double
        If df < 1 Then Return 1
        Return 1 - MathNet.Numerics.Distributions.FisherSnedecor.CDF(1, df, Math.Max(f, 0))
    End Function

End Class

End Namespace
