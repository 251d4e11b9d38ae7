Namespace Reporting
''' <summary>
''' ROC curves of the ROC procedures (one test, two tests on independent groups, two tests on the
''' same subjects): the weighted true and false positive fractions of a test at each of its values,
''' a value at or above the cut-off counting as positive, drawn as one connected curve per test.
''' </summary>
Module RocPlot

    ''' <summary>
    ''' The points of one ROC curve from the values and weights of the negative group (0, rows 1 to
    ''' count0) and the positive group (1, rows 1 to count1): (0, 0), then for each distinct value
    ''' from the largest down, the false positive fraction in fpr and the true positive fraction in
    ''' tpr, ending at (1, 1). Returns the number of points (0 when either group weighs nothing).
    ''' </summary>
    Function CurvePoints(ByVal count0 As Integer, ByVal values0() As Double, ByVal weights0() As Double, ByVal count1 As Integer, ByVal values1() As Double, ByVal weights1() As Double, ByRef fpr() As Double, ByRef tpr() As Double) As Integer
        Dim total0 As Double = 0, total1 As Double = 0
        Dim cuts As New List(Of Double)
        For i As Integer = 1 To count0
            total0 += weights0(i)
            cuts.Add(values0(i))
        Next i
        For i As Integer = 1 To count1
            total1 += weights1(i)
            cuts.Add(values1(i))
        Next i
        If total0 <= 0 OrElse total1 <= 0 Then Return 0
        Dim distinct As List(Of Double) = cuts.Distinct().OrderByDescending(Function(v) v).ToList()
        ReDim fpr(distinct.Count + 1), tpr(distinct.Count + 1)
        Dim points As Integer = 1
        For Each cut As Double In distinct
            Dim above0 As Double = 0, above1 As Double = 0
            For i As Integer = 1 To count0
                If values0(i) >= cut Then above0 += weights0(i)
            Next i
            For i As Integer = 1 To count1
                If values1(i) >= cut Then above1 += weights1(i)
            Next i
            points += 1
            fpr(points - 1) = above0 / total0
            tpr(points - 1) = above1 / total1
        Next cut
        fpr(0) = 0 : tpr(0) = 0
        ' The smallest value counts every row as positive, so the last point is (1, 1).
        Return points
    End Function

    ''' <summary>
    ''' Draws the curves of one plot (the tests of one stratum or group) into a new metafile added to
    ''' plotNames (plotCount counts them): curve k has the points 0 to counts(k) - 1 of fpr(k) and
    ''' tpr(k) and is named names(k), with the chance line from (0, 0) to (1, 1).
    ''' </summary>
    Sub WriteCurves(ByVal curveCount As Integer, ByVal names() As String, ByVal counts() As Integer, ByVal fpr()() As Double, ByVal tpr()() As Double, ByVal title As String, ByRef plotCount As Integer, ByRef plotNames() As String)
        Dim sp As ScatterPlots.SpInParmsType
        Dim rows As Integer = 2
        For k As Integer = 1 To curveCount
            rows += counts(k)
        Next k
        If rows = 2 Then Exit Sub
        Dim data(rows) As ScatterPlots.PlotArrayType
        sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        sp.NumGroups = curveCount + 1
        ReDim sp.GroupName(curveCount + 1)
        Dim row As Integer = 0
        For k As Integer = 1 To curveCount
            sp.GroupName(k) = names(k)
            For p As Integer = 0 To counts(k) - 1
                row += 1
                SetPoint(data(row), fpr(k)(p), tpr(k)(p), k)
            Next p
        Next k
        sp.GroupName(curveCount + 1) = "y = x"
        SetPoint(data(row + 1), 0, 0, curveCount + 1)
        SetPoint(data(row + 2), 1, 1, curveCount + 1)
        sp.Labels.X = "1 - Specificity"
        sp.Labels.Y = "Sensitivity"
        sp.Labels.XVar = sp.Labels.X
        sp.Labels.YVar = sp.Labels.Y
        sp.Labels.T = title
        sp.OutMsg = title
        sp.Labels.XVarDataType = DataTypes.DataKind.Number
        sp.Labels.YVarDataType = DataTypes.DataKind.Number
        sp.NumRows = rows
        PlotWriter2.AddMetaFile(sp, plotCount, plotNames, "ROC")
        PlotWriter2.DrawScatterPlot(sp, data, True)
    End Sub

    Private Sub SetPoint(ByRef point As ScatterPlots.PlotArrayType, ByVal x As Double, ByVal y As Double, ByVal group As Integer)
        point.X = x
        point.Y = y
        point.Group = group
        point.W = 1.0#
        point.F = 1.0#
    End Sub

End Module
End Namespace
