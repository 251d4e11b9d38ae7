Namespace Reporting
''' <summary>
''' Regression clustering (procedure 10, menu item RCluster): the rows are split into the clusters
''' of cell 4 each with its own least-squares line (plane) of the Y variable of cell 1 on the X
''' variables of cell 2 (rows labelled by the variable in cell 3). The rows start in groups of
''' their residuals from the line of all rows, smallest first; each cluster's line is then fitted
''' and each row goes to the cluster whose line predicts it best, until no row moves or the
''' iterations of cell 5 are spent. The report gives the summary, each cluster's coefficients with
''' R-squared and residual standard deviation (cell 6) and each row's cluster, prediction and
''' residual (cell 7), numbers in the decimals of cell 8.
''' </summary>
Friend NotInheritable Class SplineSolver

    Friend Sub LoadReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings() As ReportTypes.CellRecord = cells
        Dim owner As FENBEFEN.PanelFrm = panel
        PlotTableReport.Run(Sub() Partition(settings, owner))
    End Sub

    Private Sub Partition(ByVal cells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm)
        Dim response() As Factors.FactorType = PlotTableReport.Variables(cells(1).Values(0), 997236)
        If response Is Nothing Then Exit Sub
        Dim predictors() As Factors.FactorType = PlotTableReport.Variables(cells(2).Values(0), 997236)
        If predictors Is Nothing Then Exit Sub
        Dim variables() As Factors.FactorType = response.Take(2).Concat(predictors.Skip(1)).ToArray()
        Dim data(,) As Double = Nothing
        Dim labels() As String = Nothing
        Dim n As Integer = ClusterSteps.ReadRows(variables, cells(3).Values(0), data, labels)
        Dim p As Integer = predictors.Length - 1
        If n <= p + 1 Then Exit Sub
        Dim k As Integer = Math.Max(1, Math.Min(n \ (p + 1), CInt(Val(cells(4).Values(0)))))
        Dim coefficients(k)() As Double
        coefficients(1) = Fit(data, Enumerable.Range(1, n).ToList(), p)
        ' The first groups: the rows in order of their residuals from the line of all rows.
        Dim order As List(Of Integer) = Enumerable.Range(1, n).OrderBy(Function(i) Residual(data, i, coefficients(1))).ToList()
        Dim group(n) As Integer
        For rank As Integer = 0 To n - 1
            group(order(rank)) = rank * k \ n + 1
        Next
        Dim iterations As Integer = 0
        Dim moved As Boolean = True
        Do While moved AndAlso iterations < Math.Max(1, CInt(Val(cells(5).Values(0))))
            iterations += 1
            For c As Integer = 1 To k
                Dim members As List(Of Integer) = RowsIn(group, c)
                If members.Count > p Then coefficients(c) = Fit(data, members, p)
            Next
            moved = False
            For i As Integer = 1 To n
                Dim best As Integer = group(i)
                For c As Integer = 1 To k
                    If Math.Abs(Residual(data, i, coefficients(c))) < Math.Abs(Residual(data, i, coefficients(best))) Then best = c
                Next
                If best <> group(i) Then moved = True
                group(i) = best
            Next
        Loop
        For c As Integer = 1 To k
            Dim members As List(Of Integer) = RowsIn(group, c)
            If members.Count > p Then coefficients(c) = Fit(data, members, p)
        Next
        Dim decimals As Object = cells(8).Values(0)
        Dim errorSum As Double = 0, totalSum As Double = 0
        Dim meanY As Double = Enumerable.Range(1, n).Average(Function(i) data(i, 1))
        For i As Integer = 1 To n
            errorSum += Residual(data, i, coefficients(group(i))) ^ 2
            totalSum += (data(i, 1) - meanY) ^ 2
        Next
        Dim report As New PlotTableReport()
        report.WriteTable("Regression clustering", ColumnWriter.FormatFactor(response(1), 0, 0), {"Item", "Value"}, New List(Of Object()) From {
            New Object() {"Rows", CStr(n)},
            New Object() {"X variables", CStr(p)},
            New Object() {"Clusters", CStr(k)},
            New Object() {"Iterations", CStr(iterations)},
            New Object() {"Residual sum of squares", ClusterSteps.Number(errorSum, decimals)},
            New Object() {"R-squared", ClusterSteps.Number(If(totalSum > 0, 1 - errorSum / totalSum, 0), decimals)}})
        If CInt(cells(6).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For c As Integer = 1 To k
                Dim members As List(Of Integer) = RowsIn(group, c)
                Dim sse As Double = members.Sum(Function(i) Residual(data, i, coefficients(c)) ^ 2)
                Dim mean As Double = If(members.Count > 0, members.Average(Function(i) data(i, 1)), 0)
                Dim sst As Double = members.Sum(Function(i) (data(i, 1) - mean) ^ 2)
                Dim line As New List(Of Object) From {CStr(c), CStr(members.Count), ClusterSteps.Number(If(sst > 0, 1 - sse / sst, 0), decimals),
                    If(members.Count > p + 1, ClusterSteps.Number(Math.Sqrt(sse / (members.Count - p - 1)), decimals), "")}
                For j As Integer = 0 To p
                    line.Add(ClusterSteps.Number(coefficients(c)(j), decimals))
                Next
                table.Add(line.ToArray())
            Next
            Dim heads As New List(Of String) From {"Cluster", "Rows", "R-squared", "Residual SD", "Intercept"}
            heads.AddRange(predictors.Skip(1).Select(Function(v) ColumnWriter.FormatFactor(v, 0, 0)))
            report.WriteTable("Cluster regressions", "", heads.ToArray(), table)
        End If
        If CInt(cells(7).Values(0)) <> 0 Then
            Dim table As New List(Of Object())
            For i As Integer = 1 To n
                Dim difference As Double = Residual(data, i, coefficients(group(i)))
                table.Add(New Object() {labels(i), CStr(group(i)), ClusterSteps.Number(data(i, 1), decimals), ClusterSteps.Number(data(i, 1) - difference, decimals), ClusterSteps.Number(difference, decimals)})
            Next
            report.WriteTable("Cluster membership", "", {"Row", "Cluster", "Y", "Predicted", "Residual"}, table)
        End If
        report.Finish(panel)
    End Sub

    ''' <summary>The rows in cluster c.</summary>
    Private Shared Function RowsIn(ByVal group() As Integer, ByVal c As Integer) As List(Of Integer)
        Return Enumerable.Range(1, group.Length - 1).Where(Function(i) group(i) = c).ToList()
    End Function

    ''' <summary>The least-squares intercept and slopes of column 1 of data on columns 2 To p + 1, over the rows given.</summary>
    Private Shared Function Fit(ByVal data(,) As Double, ByVal rows As List(Of Integer), ByVal p As Integer) As Double()
        Dim x(rows.Count - 1)() As Double
        Dim y(rows.Count - 1) As Double
        For r As Integer = 0 To rows.Count - 1
            x(r) = Enumerable.Range(2, p).Select(Function(j) data(rows(r), j)).ToArray()
            y(r) = data(rows(r), 1)
        Next
        Return MathNet.Numerics.LinearRegression.MultipleRegression.QR(x, y, True)
    End Function

    ''' <summary>Row i's Y less its prediction by the coefficients (intercept first).</summary>
    Private Shared Function Residual(ByVal data(,) As Double, ByVal i As Integer, ByVal b() As Double) As Double
        Dim prediction As Double = b(0)
        For j As Integer = 1 To b.Length - 1
            prediction += b(j) * data(i, j + 1)
        Next
        Return data(i, 1) - prediction
    End Function

End Class
End Namespace
