Namespace Reporting
''' <summary>
''' The steps the cluster procedures share (hierarchical clustering 6 and the clustered heat map
''' 282, fuzzy clustering 7, k-means 8, medoid partitioning 9, regression clustering 10): the
''' rows read with their labels, the variables scaled, the distances between rows and the starting
''' rows of the partitioning methods.
''' </summary>
Module ClusterSteps

    ''' <summary>
    ''' The rows the filter allows where every variable holds a number: data(i, j) (i = 1 To n,
    ''' j = 1 To the variables' count) and each row's label, the value of the label variable that
    ''' labelSpec names or else the row number. Returns n.
    ''' </summary>
    Function ReadRows(ByVal variables() As Factors.FactorType, ByVal labelSpec As Object, ByRef data(,) As Double, ByRef labels() As String) As Integer
        Dim p As Integer = variables.Length - 1
        Dim labelCount As Integer
        Dim label() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(If(labelSpec, "")), 0, 0, labelCount, label)
        If labelCount > 0 Then label(1).Var.InternalType = FENBEFEN.Enums._InternalType.Text
        Dim kept As New List(Of Double())
        Dim names As New List(Of String)
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim x(p) As Double
            Dim complete As Boolean = True
            For j As Integer = 1 To p
                variables(j).Var.Row = row
                Dim value As Object = CellWriter.GetValue(variables(j).Var)
                If variables(j).Var.IsMissing OrElse Not IsNumeric(value) Then complete = False : Exit For
                x(j) = CDbl(value)
            Next
            If Not complete Then Continue For
            kept.Add(x)
            If labelCount > 0 Then
                label(1).Var.Row = row
                names.Add(CStr(CellWriter.GetValue(label(1).Var)))
            Else
                names.Add(CStr(row))
            End If
        Next
        Dim n As Integer = kept.Count
        ReDim data(n, p)
        ReDim labels(n)
        For i As Integer = 1 To n
            For j As Integer = 1 To p
                data(i, j) = kept(i - 1)(j)
            Next
            labels(i) = names(i - 1)
        Next
        Return n
    End Function

    ''' <summary>
    ''' The variables of a cluster panel's cell 1 (the program's message where it names none), their
    ''' rows labelled by the variable of cell labelCell (ReadRows), scaled as cell scaleCell says
    ''' (ScaleColumns; scaleCell 0 for none). Returns the rows' count, 0 without variables.
    ''' </summary>
    Function ReadPanelRows(ByVal cells() As ReportTypes.CellRecord, ByVal labelCell As Integer, ByVal scaleCell As Integer, ByRef variables() As Factors.FactorType, ByRef data(,) As Double, ByRef labels() As String) As Integer
        variables = PlotTableReport.Variables(cells(1).Values(0), 997236)
        If variables Is Nothing Then Return 0
        Dim n As Integer = ReadRows(variables, cells(labelCell).Values(0), data, labels)
        If scaleCell > 0 Then ScaleColumns(CInt(cells(scaleCell).Values(0)), data)
        Return n
    End Function

    ''' <summary>With scale 1 each column is divided by its standard deviation; other scales leave the data.</summary>
    Sub ScaleColumns(ByVal scale As Integer, ByRef data(,) As Double)
        If scale <> 1 Then Exit Sub
        Dim n As Integer = data.GetUpperBound(0)
        For j As Integer = 1 To data.GetUpperBound(1)
            Dim column(n - 1) As Double
            For i As Integer = 1 To n
                column(i - 1) = data(i, j)
            Next
            Dim sd As Double = MathNet.Numerics.Statistics.Statistics.StandardDeviation(column)
            If Not sd > 0 Then Continue For
            For i As Integer = 1 To n
                data(i, j) /= sd
            Next
        Next
    End Sub

    ''' <summary>Row i of data as a vector indexed from 1.</summary>
    Function RowOf(ByVal data(,) As Double, ByVal i As Integer) As Double()
        Dim x(data.GetUpperBound(1)) As Double
        For j As Integer = 1 To x.Length - 1
            x(j) = data(i, j)
        Next
        Return x
    End Function

    ''' <summary>
    ''' The distances d(i, k) between the rows of data: kind 1 the Manhattan distance, any other the
    ''' Euclidean. model takes the count of rows, the largest distance and the pair of rows at it.
    ''' </summary>
    Function Distances(ByVal data(,) As Double, ByVal kind As Integer, ByRef model As ClusterModel.ClusterType) As Double(,)
        Dim n As Integer = data.GetUpperBound(0)
        Dim p As Integer = data.GetUpperBound(1)
        Dim identity(p, p) As Double
        For j As Integer = 1 To p
            identity(j, j) = 1
        Next
        Dim d(n, n) As Double
        model.NumRows = n
        model.MaxDistance = 0
        model.MaxRIndex = 1
        model.MaxCIndex = Math.Min(2, n)
        For i As Integer = 1 To n
            Dim x() As Double = RowOf(data, i)
            For k As Integer = i + 1 To n
                Dim y() As Double = RowOf(data, k)
                d(i, k) = If(kind = 1, SolverMath.ManhattanDistance(x, y, p), Math.Sqrt(SolverMath.QuadraticFormOfDifference(x, y, identity, p)))
                d(k, i) = d(i, k)
                If d(i, k) > model.MaxDistance Then
                    model.MaxDistance = d(i, k)
                    model.MaxRIndex = i
                    model.MaxCIndex = k
                End If
            Next
        Next
        Return d
    End Function

    ''' <summary>
    ''' The k rows the partitioning methods start from: the two rows farthest apart, then each time
    ''' the row whose distance to the rows already chosen is the largest.
    ''' </summary>
    Function FarthestRows(ByVal d(,) As Double, ByVal k As Integer, ByVal model As ClusterModel.ClusterType) As Integer()
        Dim n As Integer = d.GetUpperBound(0)
        Dim chosen(k) As Integer
        chosen(1) = model.MaxRIndex
        If k > 1 Then chosen(2) = model.MaxCIndex
        For c As Integer = 3 To k
            Dim best As Double = -1
            For i As Integer = 1 To n
                Dim nearest As Double = Double.MaxValue
                For m As Integer = 1 To c - 1
                    nearest = Math.Min(nearest, d(i, chosen(m)))
                Next
                If nearest > best Then
                    best = nearest
                    chosen(c) = i
                End If
            Next
        Next
        Return chosen
    End Function

    ''' <summary>A number with the given decimals.</summary>
    Function Number(ByVal value As Double, ByVal decimals As Object) As String
        Return ValueFormatter.FormatValue(value, ValueFormatter.GetFormat(decimals, 0))
    End Function

End Module
End Namespace
