Namespace Reporting

''' <summary>
''' Box-Cox transformation of a regression (procedure 302): the response (cell 1) on the X
''' variables of cell 12, with an intercept. Analyze, which the single sample (300) and one-way
''' (301) transformations share, finds the power lambda of (y^lambda - 1) / lambda (log y at 0)
''' that maximizes the profile log likelihood -n/2 log(SSE / n) + (lambda - 1) sum log y, SSE the
''' residual sum of squares of the transformed values, over the range of cells 3 and 4, with its
''' limits where the log likelihood falls half the chi-square(1) quantile of the confidence level
''' (cell 6) below the largest. The values are shifted by cell 2 first and must then be positive.
''' It reports the estimate and limits, the log likelihood at the steps of cell 5 (where cell 8 is
''' checked) and its curve (plot 10, 11), and stores the values transformed by the estimate in the
''' column of cell 9.
''' </summary>
Friend NotInheritable Class BoxCoxReport

    Friend Sub RunBoxCoxAnalysis(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing
        Dim count As Integer
        CellWriter.ReadVariables(CStr(cells(12).Values(0)), 0, 0, count, variables)
        Dim yVar As Integer = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        If yVar < 1 OrElse count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        Dim ys As New List(Of Double), rows As New List(Of Integer), xs As New List(Of Double())
        For row As Integer = 1 To CellWriter.GetCount()
            Dim point(count) As Double
            Dim value As DataTypes.ValueType
            value.Row = row
            point(0) = 1
            For v As Integer = 0 To count
                value.VarNo = If(v = 0, yVar, variables(v).Var.VarNo)
                Dim x As Double = CDbl(CellWriter.GetValue(value))
                If value.IsMissing Then Exit For
                If v = 0 Then ys.Add(x) Else point(v) = x
                If v = count AndAlso FilterEngine.IsRowAllowed(row) Then
                    rows.Add(row)
                    xs.Add(point)
                End If
            Next
            If ys.Count > xs.Count Then ys.RemoveAt(ys.Count - 1)
        Next
        Dim design = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfRowArrays(xs)
        Dim qr = design.QR()
        Analyze(procedureId, cells, panel, String.Join(" ", variables.Skip(1).Select(Function(f) f.VarName)), yVar, ys.ToArray(), rows.ToArray(),
            Function(z)
                Dim fitted = design * qr.Solve(MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfArray(z))
                Return z.Select(Function(v, i) (v - fitted(i)) ^ 2).Sum()
            End Function)
    End Sub

    ''' <summary>
    ''' The search, report and storage of a Box-Cox transformation of y (the values of variable
    ''' yVar in the data rows rows), residualSS giving the residual sum of squares of transformed
    ''' values; about names what y is fitted on.
    ''' </summary>
    Friend Shared Sub Analyze(ByVal procedureId As Integer, ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm, ByVal about As String, ByVal yVar As Integer, ByVal y() As Double, ByVal rows() As Integer, ByVal residualSS As Func(Of Double(), Double))
        Dim labels() As String = Nothing
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        Try
            ValueTools.LoadLabels(procedureId, labels)
            Dim shift As Double = MathHelper.ReadDouble(cells(2).Values(0))
            Dim n As Integer = y.Length
            If n < 3 OrElse y.Any(Function(v) v + shift <= 0) Then
                MsgBox("The Box-Cox transformation needs three or more values, each positive once the shift is added.")
                Exit Sub
            End If
            Dim logSum As Double = y.Sum(Function(v) Math.Log(v + shift))
            Dim transform As Func(Of Double, Double()) = Function(lambda) y.Select(Function(v) If(Math.Abs(lambda) < 0.000000001, Math.Log(v + shift), ((v + shift) ^ lambda - 1) / lambda)).ToArray()
            Dim logLikelihood As Func(Of Double, Double) = Function(lambda) -n / 2 * Math.Log(residualSS(transform(lambda)) / n) + (lambda - 1) * logSum
            Dim lowest As Double = MathHelper.ReadDouble(cells(3).Values(0)), highest As Double = MathHelper.ReadDouble(cells(4).Values(0))
            Dim best As Double = MathNet.Numerics.FindMinimum.OfScalarFunctionConstrained(Function(lambda) -logLikelihood(lambda), lowest, highest, 0.0000000001)
            Dim cutoff As Double = logLikelihood(best) - MathNet.Numerics.Distributions.ChiSquared.InvCDF(1, MathHelper.ReadDouble(cells(6).Values(0)) / 100) / 2
            Dim lower As Object = "", upper As Object = ""
            Dim valueFormat As String = ValueFormatter.GetFormat(cells(7).Values(0), 0)
            If logLikelihood(lowest) < cutoff Then lower = ValueFormatter.FormatValue(MathNet.Numerics.FindRoots.OfFunction(Function(lambda) logLikelihood(lambda) - cutoff, lowest, best, 0.0000000001), valueFormat)
            If logLikelihood(highest) < cutoff Then upper = ValueFormatter.FormatValue(MathNet.Numerics.FindRoots.OfFunction(Function(lambda) logLikelihood(lambda) - cutoff, best, highest, 0.0000000001), valueFormat)

            ProcedureSteps.BeginReport(panel, he, rulers)
            ProcedureSteps.WriteTitle(labels(1), ProcedureSteps.VariableName(yVar), about, he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"N", "Lambda", "Log likelihood", "Lower limit", "Upper limit"}, he)
            ProcedureSteps.WriteCells(New Object() {n, ValueFormatter.FormatValue(best, valueFormat), ValueFormatter.FormatValue(logLikelihood(best), valueFormat), lower, upper}, he)
            ReportPrinter.WriteBlankLine(he)
            Dim stepSize As Double = MathHelper.ReadDouble(cells(5).Values(0))
            If CInt(cells(8).Values(0)) <> 0 AndAlso stepSize > 0 Then
                ProcedureSteps.WriteHeading(New Object() {"Lambda", "Log likelihood"}, he)
                For k As Integer = 0 To CInt(Math.Floor((highest - lowest) / stepSize + 0.000000001))
                    ProcedureSteps.WriteCells(New Object() {ValueFormatter.FormatValue(lowest + k * stepSize, valueFormat), ValueFormatter.FormatValue(logLikelihood(lowest + k * stepSize), valueFormat)}, he)
                Next
                ReportPrinter.WriteBlankLine(he)
            End If
            Dim column As Integer = SpecParser.ReadFirstValue(0, CStr(cells(9).Values(0)))
            If column > 0 Then
                Dim z() As Double = transform(best)
                CellWriter.SetColumnName(column, True, False, "BoxCox" & ProcedureSteps.VariableName(yVar), True)
                For i As Integer = 0 To n - 1
                    CellWriter.SetValue(z(i), rows(i), column)
                Next
            End If
            If CInt(cells(11).Values(0)) <> 0 Then
                Dim lines(1) As ScatterPlots.LinePlotLineDataType
                Dim plotCount, sectionCount As Integer
                Dim plotNames() As String = Nothing
                Dim sections(1) As ReportTypes.SectionListType
                lines(1).NumGroups = 1
                ReDim lines(1).Groups(1)
                lines(1).Groups(1).Label = "Log likelihood"
                For k As Integer = 0 To 100
                    PlotWriter.AddPoint(lowest + (highest - lowest) * k / 100, logLikelihood(lowest + (highest - lowest) * k / 100), lines(1).Groups(1))
                Next
                Dim subst As ScatterPlots.LabelSubstitutesType
                subst.T = "Box-Cox transformation"
                subst.X = "Lambda"
                subst.Y = "Log likelihood"
                PlotWriter.DrawLinePlot(PlotWriter.ChartState.Standard, 1, lines, subst, 10, 11, plotCount, plotNames, cells, panel)
                ReportPrinter.WritePictureSection(plotCount, "Box-Cox transformation", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
            End If
            ProcedureSteps.EndReport(panel, he)
        Catch
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

End Class

End Namespace
