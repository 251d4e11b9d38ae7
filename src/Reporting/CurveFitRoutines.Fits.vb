Namespace Reporting
Partial Module CurveFitRoutines

#Region "Fit data and statistics"

    ''' <summary>
    ''' Reads the fit's data as the fit report copies it between fits (CopyAndScaleData): rows 1
    ''' to fpt.NumObs of X (valueTypes(1)) and Y (valueTypes(2)) into xRaw and yRaw, transformed by
    ''' fpt.XTransNo and fpt.YTransNo into xTran and yTran, the powers 2 to fpt.MaxPower of xTran
    ''' into xPower(p, row), the ranges into fpt; a row the filter leaves out, or with a value
    ''' missing or outside its transform, is missing throughout. The residual and prediction
    ''' arrays are sized to the rows. errorCode is 49 when X has no spread, 50 when Y has none, 51
    ''' when no row is usable, else 0.
    ''' </summary>
    Sub PrepareFitData(ByRef fpt As FitModels.FnPlotParmsType, ByRef valueTypes() As DataTypes.ValueType, ByRef values() As Object,
            ByRef residTran() As Double, ByRef predicted() As Double, ByRef xPower(,) As Double, ByRef residRaw() As Double,
            ByRef xTran() As Double, ByRef yTran() As Double, ByRef xRaw() As Double, ByRef yRaw() As Double, ByRef errorCode As Integer)
        Dim n As Integer = fpt.NumObs
        Dim missingCount As Integer, usable As Integer = 0
        Dim largest As Integer = Math.Max(valueTypes(1).VarNo, valueTypes(2).VarNo)
        If values Is Nothing OrElse values.GetUpperBound(0) < largest Then ReDim values(largest)
        ReDim xPower(Math.Max(fpt.MaxPower, 1), n)
        ReDim residTran(n)
        ReDim predicted(n)
        ReDim residRaw(n)
        ReDim xTran(n)
        ReDim yTran(n)
        ReDim xRaw(n)
        ReDim yRaw(n)
        fpt.XRawMin = 1.7E+308 : fpt.XRawMax = Missing
        fpt.YRawMin = 1.7E+308 : fpt.YRawMax = Missing
        fpt.XTranMin = 1.7E+308 : fpt.XTranMax = Missing
        fpt.YTranMin = 1.7E+308 : fpt.YTranMax = Missing
        For row As Integer = 1 To n
            If row Mod 1000 = 0 Then ProgressReporter.DoEvents2()
            xRaw(row) = Missing : yRaw(row) = Missing : xTran(row) = Missing : yTran(row) = Missing
            residTran(row) = Missing : residRaw(row) = Missing : predicted(row) = Missing
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRecord(row, 2, valueTypes, values, missingCount)
            If Not valueTypes(1).IsMissing Then
                xRaw(row) = CDbl(values(valueTypes(1).VarNo))
                xTran(row) = TransformValue(fpt.XTransNo, xRaw(row))
            End If
            If Not valueTypes(2).IsMissing Then
                yRaw(row) = CDbl(values(valueTypes(2).VarNo))
                yTran(row) = TransformValue(fpt.YTransNo, yRaw(row))
            End If
            If xTran(row) <> Missing Then
                Dim product As Double = xTran(row)
                For power As Integer = 2 To fpt.MaxPower
                    product *= xTran(row)
                    xPower(power, row) = product
                Next power
            End If
            If xTran(row) = Missing OrElse yTran(row) = Missing Then Continue For
            usable += 1
            fpt.XRawMin = Math.Min(fpt.XRawMin, xRaw(row)) : fpt.XRawMax = Math.Max(fpt.XRawMax, xRaw(row))
            fpt.YRawMin = Math.Min(fpt.YRawMin, yRaw(row)) : fpt.YRawMax = Math.Max(fpt.YRawMax, yRaw(row))
            fpt.XTranMin = Math.Min(fpt.XTranMin, xTran(row)) : fpt.XTranMax = Math.Max(fpt.XTranMax, xTran(row))
            fpt.YTranMin = Math.Min(fpt.YTranMin, yTran(row)) : fpt.YTranMax = Math.Max(fpt.YTranMax, yTran(row))
        Next row
        errorCode = 0
        If fpt.XTranMax = fpt.XTranMin Then
            errorCode = 49
        ElseIf fpt.YTranMax = fpt.YTranMin Then
            errorCode = 50
        ElseIf usable = 0 Then
            errorCode = 51
        End If
    End Sub

    ''' <summary>
    ''' The statistics of a finished least-squares fit from the packed cross products of its
    ''' derivatives at the estimates: the residual variance fpt.Sgm2 (fpt.SSError over the
    ''' observations less the free parameters) with fpt.SdErr and fpt.LogSgm2, the inverse cross
    ''' products in inverse, the standard errors of the parameters whose status is 1 in stdErr
    ''' and their correlations in corr. work and column are scratch.
    ''' </summary>
    Sub ComputeStatisticsFromMatrix(ByRef fpt As FitModels.FnPlotParmsType, ByRef corr(,) As Double, ByRef inverse(,) As Double,
            ByRef crossProducts() As Double, ByRef stdErr() As Double, ByVal status() As Integer, ByRef work() As Double, ByRef column() As Double)
        FitStatistics(fpt, corr, inverse, crossProducts, stdErr, Function(i) status(i) = 1, work, column)
    End Sub

    Sub ComputeStatisticsFromMatrix(ByRef fpt As FitModels.FnPlotParmsType, ByRef corr(,) As Double, ByRef inverse(,) As Double,
            ByRef crossProducts() As Double, ByRef stdErr() As Double, ByVal status() As Double, ByRef work() As Double, ByRef column() As Double)
        FitStatistics(fpt, corr, inverse, crossProducts, stdErr, Function(i) status(i) = 1, work, column)
    End Sub

    Private Sub FitStatistics(ByRef fpt As FitModels.FnPlotParmsType, ByRef corr(,) As Double, ByRef inverse(,) As Double,
            ByRef crossProducts() As Double, ByRef stdErr() As Double, ByVal active As Func(Of Integer, Boolean), ByRef work() As Double, ByRef column() As Double)
        Dim n As Integer = fpt.NumParms
        Dim df As Double = fpt.NumNmObs - fpt.NumParmsNotMasked
        Dim singular As Integer = 0
        fpt.Sgm2 = If(df > 0, fpt.SSError / df, 0)
        fpt.SdErr = Math.Sqrt(fpt.Sgm2)
        fpt.LogSgm2 = If(fpt.Sgm2 > 0, Math.Log(fpt.Sgm2), Missing)
        ReDim work(n * (n + 1) \ 2)
        For k As Integer = 1 To n * (n + 1) \ 2
            work(k) = crossProducts(k)
        Next k
        Factor(n, singular, 1.0E-12, active, work)
        ReDim inverse(n, n)
        ReDim corr(n, n)
        ReDim stdErr(n)
        ReDim column(n)
        For j As Integer = 1 To n
            If Not active(j) Then Continue For
            Array.Clear(column, 0, column.Length)
            column(j) = 1
            SolveFactor(n, active, work, column)
            For i As Integer = 1 To n
                inverse(i, j) = column(i)
            Next i
        Next j
        For i As Integer = 1 To n
            If active(i) AndAlso inverse(i, i) > 0 Then stdErr(i) = Math.Sqrt(fpt.Sgm2 * inverse(i, i))
        Next i
        For i As Integer = 1 To n
            For j As Integer = 1 To n
                If inverse(i, i) > 0 AndAlso inverse(j, j) > 0 Then corr(i, j) = inverse(i, j) / Math.Sqrt(inverse(i, i) * inverse(j, j))
            Next j
        Next i
    End Sub

#End Region

End Module
End Namespace
