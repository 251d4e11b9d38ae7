Namespace Reporting

''' <summary>
''' All possible regressions (procedure 54): the least-squares fit of the response (cell 1) on every
''' subset of the X variables (cell 3) of up to the number of terms of cell 4 (all where 0), weighted
''' by the variable of cell 2 where one is given. For each number of terms it reports the model of
''' the largest R-squared, or every model in order of R-squared where cell 6 is checked, with its
''' adjusted R-squared, mean square error and Mallows' Cp (against the model of all the X
''' variables), and plots the best R-squared, adjusted R-squared and Cp against the number of
''' terms (plots 24, 28 and 112, where cells 7, 8 and 9 are checked), to six decimals. The multiple regression's
''' engine (ReportBuilder5) is not used: it stops at its hidden report switches and model text.
''' </summary>
Friend NotInheritable Class PlotReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim labels() As String = Nothing
        Dim he As ReportTypes.HeType
        Dim rulers() As ReportTypes.RulerType = Nothing
        Dim names() As String = Nothing
        Dim y() As Double = Nothing
        Dim x(,) As Double = Nothing
        Try
            ValueTools.LoadLabels(procedureId, labels)
            If Not ReadRegression(cells(1).Values(0), cells(3).Values(0), cells(2).Values(0), names, y, x) Then Exit Sub
            Dim p As Integer = names.Length - 1, n As Integer = y.Length
            Dim largest As Integer = CInt(MathHelper.ReadDouble(cells(4).Values(0)))
            If largest < 1 OrElse largest > p Then largest = p
            Dim total As Double = SumOfSquares(y, x, New Integer() {})
            Dim fullMse As Double = SumOfSquares(y, x, Enumerable.Range(1, p).ToArray()) / (n - p - 1)
            Dim best(largest, 3) As Double
            Dim sixPlaces As String = ValueFormatter.GetFormat("6", 0)
            ProcedureSteps.BeginReport(panel, he, rulers)
            ProcedureSteps.WriteTitle(labels(1), ProcedureSteps.VariableName(SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))), "", he, rulers)
            ProcedureSteps.WriteHeading(New Object() {"Terms", "R-squared", "Adj R-squared", "MSE", "Cp", "Model"}, he)
            For size As Integer = 1 To largest
                Dim models As New List(Of Tuple(Of Double, Integer()))
                For Each subset As Integer() In Subsets(p, size)
                    models.Add(Tuple.Create(SumOfSquares(y, x, subset), subset))
                Next
                models.Sort(Function(a, b) a.Item1.CompareTo(b.Item1))
                For m As Integer = 0 To If(CInt(cells(6).Values(0)) <> 0, models.Count - 1, 0)
                    Dim sse As Double = models(m).Item1
                    Dim row() As Double = {1 - sse / total, 1 - sse / total * (n - 1) / (n - size - 1), sse / (n - size - 1), sse / fullMse - (n - 2 * (size + 1))}
                    If m = 0 Then
                        For j As Integer = 0 To 3
                            best(size, j) = row(j)
                        Next
                    End If
                    ProcedureSteps.WriteCells(New Object() {size, ValueFormatter.FormatValue(row(0), sixPlaces), ValueFormatter.FormatValue(row(1), sixPlaces), ValueFormatter.FormatValue(row(2), sixPlaces), ValueFormatter.FormatValue(row(3), sixPlaces), String.Join(" ", models(m).Item2.Select(Function(j) names(j)))}, he)
                Next
            Next
            ReportPrinter.WriteBlankLine(he)
            Dim plotCount, sectionCount As Integer
            Dim plotNames() As String = Nothing
            Dim sections(1) As ReportTypes.SectionListType
            For Each plot As Object() In {({7, 24, 0, "R-squared"}), ({8, 28, 1, "Adj R-squared"}), ({9, 112, 3, "Cp"})}
                If CInt(cells(CInt(plot(0))).Values(0)) = 0 Then Continue For
                Dim lines(1) As ScatterPlots.LinePlotLineDataType
                lines(1).NumGroups = 1
                ReDim lines(1).Groups(1)
                lines(1).Groups(1).Label = CStr(plot(3))
                For size As Integer = 1 To largest
                    PlotWriter.AddPoint(size, best(size, CInt(plot(2))), lines(1).Groups(1))
                Next
                Dim subst As ScatterPlots.LabelSubstitutesType
                subst.T = CStr(plot(3)) & " of the best model"
                subst.X = "Terms"
                subst.Y = CStr(plot(3))
                PlotWriter.DrawLinePlot(PlotWriter.ChartState.Standard, 1, lines, subst, CInt(plot(1)), CInt(plot(1)) + 1, plotCount, plotNames, cells, panel)
            Next
            If plotCount > 0 Then ReportPrinter.WritePictureSection(plotCount, "All possible regressions", 1, 1, 3, plotNames, sectionCount, plotNames, rulers, sections, he)
            ProcedureSteps.EndReport(panel, he)
        Catch
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Try
    End Sub

    ''' <summary>
    ''' The rows the filter allows where the response, the X variables (names(1 To p)) and the
    ''' weight, where one is named, all hold a number: y(0 To n - 1) and x(i, j) (column 0 the
    ''' intercept), each row multiplied by the square root of its weight. Shows the program's
    ''' message and returns False without a response or X variable.
    ''' </summary>
    Friend Shared Function ReadRegression(ByVal response As Object, ByVal predictors As Object, ByVal weight As Object, ByRef names() As String, ByRef y() As Double, ByRef x(,) As Double) As Boolean
        Dim variables() As Factors.FactorType = Nothing
        Dim count As Integer
        CellWriter.ReadVariables(CStr(predictors), 0, 0, count, variables)
        Dim columns As New List(Of Integer) From {SpecParser.ReadFirstValue(0, CStr(response))}
        If columns(0) < 1 OrElse count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Return False
        End If
        names = New String(count) {}
        For j As Integer = 1 To count
            columns.Add(variables(j).Var.VarNo)
            names(j) = variables(j).VarName
        Next
        columns.Add(SpecParser.ReadFirstValue(0, CStr(weight)))
        Dim rows As New List(Of Double())
        For row As Integer = 1 To CellWriter.GetCount()
            Dim values(count + 1) As Double
            Dim complete As Boolean = FilterEngine.IsRowAllowed(row)
            For j As Integer = 0 To count + 1
                Dim cell As DataTypes.ValueType
                cell.VarNo = columns(j)
                cell.Row = row
                values(j) = If(j = count + 1 AndAlso columns(j) < 1, 1, CDbl(CellWriter.GetValue(cell)))
                If cell.IsMissing AndAlso Not (j = count + 1 AndAlso columns(j) < 1) Then complete = False
            Next
            If complete AndAlso values(count + 1) > 0 Then rows.Add(values)
        Next
        y = rows.Select(Function(r) r(0) * Math.Sqrt(r(count + 1))).ToArray()
        x = New Double(rows.Count - 1, count) {}
        For i As Integer = 0 To rows.Count - 1
            x(i, 0) = Math.Sqrt(rows(i)(count + 1))
            For j As Integer = 1 To count
                x(i, j) = rows(i)(j) * x(i, 0)
            Next
        Next
        Return True
    End Function

    ''' <summary>The residual sum of squares of y on the intercept and the columns terms of x.</summary>
    Friend Shared Function SumOfSquares(ByVal y() As Double, ByVal x(,) As Double, ByVal terms() As Integer) As Double
        Dim coefficients As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = Nothing
        Return Fit(y, x, terms, coefficients)
    End Function

    ''' <summary>
    ''' The least-squares fit of y on the intercept and the columns terms of x: the coefficients in
    ''' coefficients (intercept first), the residual sum of squares returned.
    ''' </summary>
    Friend Shared Function Fit(ByVal y() As Double, ByVal x(,) As Double, ByVal terms() As Integer, ByRef coefficients As MathNet.Numerics.LinearAlgebra.Vector(Of Double)) As Double
        Dim design = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(y.Length, terms.Length + 1, Function(i, j) x(i, If(j = 0, 0, terms(j - 1))))
        Dim response = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfArray(y)
        coefficients = design.QR().Solve(response)
        Return (response - design * coefficients).DotProduct(response - design * coefficients)
    End Function

    ''' <summary>The subsets of size size of 1 to p, each in increasing order.</summary>
    Private Shared Iterator Function Subsets(ByVal p As Integer, ByVal size As Integer) As IEnumerable(Of Integer())
        Dim current(size - 1) As Integer
        For k As Integer = 0 To size - 1
            current(k) = k + 1
        Next
        Do
            Yield CType(current.Clone(), Integer())
            Dim k As Integer = size - 1
            Do While k >= 0 AndAlso current(k) = p - size + k + 1
                k -= 1
            Loop
            If k < 0 Then Exit Do
            current(k) += 1
            For j As Integer = k + 1 To size - 1
                current(j) = current(j - 1) + 1
            Next
        Loop
    End Function

End Class

End Namespace
