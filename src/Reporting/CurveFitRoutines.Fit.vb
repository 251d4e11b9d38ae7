Namespace Reporting
''' <summary>
''' The steps the curve fits share around their iterations: reading the data of a fit, the
''' statistics of the parameters at the solution, and the parameters of a formula model.
''' </summary>
Partial Module CurveFitRoutines

    ''' <summary>
    ''' Reads X (vars(1)) and Y (vars(2)) of rows 1 to fpt.NumObs through values (indexed by
    ''' variable number) into xRaw and yRaw, their transforms (fpt.XTransNo, fpt.YTransNo; 0 leaves
    ''' a value as it is) into xTran and yTran, xTran^p for p = 2 to fpt.MaxPower into xPwr(p, row),
    ''' and the ranges of the rows with both values; the residual and prediction arrays start
    ''' missing. Rows the filter leaves out, and missing or non-numeric cells, are -1.7E+308.
    ''' errorCode is 49 when X has no range, 50 when Y has none, 51 when no row has both, else 0.
    ''' </summary>
    Sub PrepareFitData(ByRef fpt As FitModels.FnPlotParmsType, ByRef vars() As DataTypes.ValueType, ByRef values() As Object, ByRef residTran() As Double, ByRef predVal() As Double, ByRef xPwr(,) As Double, ByRef residRaw() As Double, ByRef xTran() As Double, ByRef yTran() As Double, ByRef xRaw() As Double, ByRef yRaw() As Double, ByRef errorCode As Integer)
        Dim n As Integer = fpt.NumObs, missingCount As Integer, valid As Integer = 0
        errorCode = 0
        If fpt.MaxPower > 1 Then
            ReDim xPwr(fpt.MaxPower, n)
        Else
            ReDim xPwr(1, 0)
        End If
        ReDim residTran(n) : ReDim predVal(n) : ReDim residRaw(n)
        ReDim xTran(n) : ReDim yTran(n) : ReDim xRaw(n) : ReDim yRaw(n)
        fpt.XRawMin = 1.7E+308 : fpt.XRawMax = Missing : fpt.YRawMin = 1.7E+308 : fpt.YRawMax = Missing
        fpt.XTranMin = 1.7E+308 : fpt.XTranMax = Missing : fpt.YTranMin = 1.7E+308 : fpt.YTranMax = Missing
        For row As Integer = 1 To n
            residTran(row) = Missing : predVal(row) = Missing : residRaw(row) = Missing
            xRaw(row) = Missing : yRaw(row) = Missing : xTran(row) = Missing : yTran(row) = Missing
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            CellWriter.ReadRecord(row, 2, vars, values, missingCount)
            xRaw(row) = NumberIn(vars(1), values)
            yRaw(row) = NumberIn(vars(2), values)
            If xRaw(row) <> Missing Then xTran(row) = If(fpt.XTransNo > 0, TransformValue(fpt.XTransNo, xRaw(row)), xRaw(row))
            If yRaw(row) <> Missing Then yTran(row) = If(fpt.YTransNo > 0, TransformValue(fpt.YTransNo, yRaw(row)), yRaw(row))
            If xTran(row) <> Missing Then
                Dim product As Double = xTran(row)
                For power As Integer = 2 To fpt.MaxPower
                    product *= xTran(row)
                    xPwr(power, row) = product
                Next
            End If
            If xTran(row) = Missing OrElse yTran(row) = Missing Then Continue For
            valid += 1
            fpt.XRawMin = Math.Min(fpt.XRawMin, xRaw(row)) : fpt.XRawMax = Math.Max(fpt.XRawMax, xRaw(row))
            fpt.YRawMin = Math.Min(fpt.YRawMin, yRaw(row)) : fpt.YRawMax = Math.Max(fpt.YRawMax, yRaw(row))
            fpt.XTranMin = Math.Min(fpt.XTranMin, xTran(row)) : fpt.XTranMax = Math.Max(fpt.XTranMax, xTran(row))
            fpt.YTranMin = Math.Min(fpt.YTranMin, yTran(row)) : fpt.YTranMax = Math.Max(fpt.YTranMax, yTran(row))
        Next
        If fpt.XTranMax = fpt.XTranMin Then
            errorCode = 49
        ElseIf fpt.YTranMax = fpt.YTranMin Then
            errorCode = 50
        ElseIf valid = 0 Then
            errorCode = 51
        End If
    End Sub

    ''' <summary>The number a variable holds in values, or -1.7E+308 when it is missing or not a number.</summary>
    Private Function NumberIn(ByRef v As DataTypes.ValueType, ByRef values() As Object) As Double
        If v.IsMissing OrElse v.VarNo < 0 OrElse v.VarNo > UBound(values) Then Return Missing
        Dim value As Object = values(v.VarNo)
        If value Is Nothing OrElse Not IsNumeric(value) Then Return Missing
        Return CDbl(value)
    End Function

    ''' <summary>
    ''' The parameters' statistics at the solution of a fit: hinv holds the packed cross products
    ''' of the derivatives (J'J) and gets their inverse, factored in hmat; corrInv is that inverse
    ''' over the parameters whose status is 1 (0 elsewhere), corr their correlations, stdErr
    ''' SdErr * sqrt of its diagonal and t each estimate over its standard error. fpt gets the
    ''' residual variance Sgm2 = SSError / (NumNmObs - NumParms), its log, SdErr and the t
    ''' multiplier TV at fpt.Alpha.
    ''' </summary>
    Sub ComputeStatisticsFromMatrix(ByRef fpt As FitModels.FnPlotParmsType, ByRef corr(,) As Double, ByRef corrInv(,) As Double, ByRef hinv() As Double, ByRef stdErr() As Double, ByRef status() As Integer, ByRef hmat() As Double, ByRef t() As Double)
        Dim n As Integer = fpt.NumParms, packed As Integer = n * (n + 1) \ 2
        Dim singular As Integer
        ReDim corr(n, n) : ReDim corrInv(n, n) : ReDim stdErr(n) : ReDim t(n)
        If hmat Is Nothing OrElse UBound(hmat) < packed Then ReDim hmat(packed)
        If hinv Is Nothing OrElse UBound(hinv) < packed Then ReDim Preserve hinv(packed)
        For k As Integer = 1 To packed
            hmat(k) = hinv(k)
        Next
        Dim active(n) As Integer
        For i As Integer = 1 To n
            If status IsNot Nothing AndAlso i <= UBound(status) AndAlso status(i) = 1 Then active(i) = 1
        Next
        CholeskyDecompose(n, singular, 0.000000000001, active, hmat)
        For j As Integer = 1 To n
            If active(j) <> 1 Then Continue For
            Dim column(n) As Double
            column(j) = 1
            CholeskySolve(n, packed, 0, active, hmat, column)
            For i As Integer = 1 To n
                corrInv(i, j) = column(i)
            Next
        Next
        For i As Integer = 1 To n
            For j As Integer = 1 To i
                hinv(PackedIndex(i, j)) = corrInv(i, j)
            Next
        Next
        Dim df As Integer = fpt.NumNmObs - fpt.NumParms
        fpt.Sgm2 = If(df > 0, fpt.SSError / df, 0)
        fpt.LogSgm2 = If(fpt.Sgm2 > 0, Math.Log(fpt.Sgm2), 0)
        fpt.SdErr = Math.Sqrt(fpt.Sgm2)
        fpt.TV = If(df > 0, Math.Abs(NormalDistribution.TQuantile(fpt.Alpha / 2, df)), 0)
        For i As Integer = 1 To n
            stdErr(i) = fpt.SdErr * Math.Sqrt(Math.Max(0, corrInv(i, i)))
            If stdErr(i) > 0 AndAlso fpt.Beta IsNot Nothing AndAlso i <= UBound(fpt.Beta) Then t(i) = fpt.Beta(i) / stdErr(i)
            For j As Integer = 1 To n
                Dim scale As Double = Math.Sqrt(Math.Max(0, corrInv(i, i) * corrInv(j, j)))
                corr(i, j) = If(scale > 0, corrInv(i, j) / scale, If(i = j, 1, 0))
            Next
        Next
    End Sub

    Sub ComputeStatisticsFromMatrix(ByRef fpt As FitModels.FnPlotParmsType, ByRef corr(,) As Double, ByRef corrInv(,) As Double, ByRef hinv() As Double, ByRef stdErr() As Double, ByRef status() As Double, ByRef hmat() As Double, ByRef t() As Double)
        Dim flags() As Integer = If(status Is Nothing, Nothing, Array.ConvertAll(status, Function(s) CInt(s)))
        ComputeStatisticsFromMatrix(fpt, corr, corrInv, hinv, stdErr, flags, hmat, t)
    End Sub

    ''' <summary>
    ''' The parameters of a formula model (fit.FPT.Model): its single letters A to J stand for
    ''' parameters 1 to 10, the highest one used is the parameter count, and each is bound to its
    ''' entry of fit.Bound (BindParameterBounds, which reports a letter without one).
    ''' </summary>
    Sub ParseFormula(ByRef fit As FitModels.CFitType, ByRef group As FitModels.CFGroupType)
        Dim errorFlag, boundIndex As Integer
        group.NumParms = 0
        For Each word As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(If(fit.FPT.Model, ""), "[A-Za-z_][A-Za-z0-9_]*")
            If word.Length <> 1 Then Continue For
            Dim index As Integer = Asc(UCase(word.Value)) - 64
            If index >= 1 AndAlso index <= 10 Then group.NumParms = Math.Max(group.NumParms, index)
        Next
        FitModelInitializer.BindParameterBounds(boundIndex, fit, group, errorFlag)
    End Sub

    Private ReadOnly Formulas As New Dictionary(Of String, List(Of FormulaParser.Token))

    ''' <summary>
    ''' Parses a model formula in X and the parameters A to J (variables 11 and 1 to 10 of the
    ''' program). False with errorPos (1-based) where it stops making sense.
    ''' </summary>
    Function CompileFormula(ByVal formula As String, ByRef program As List(Of FormulaParser.Token), ByRef errorPos As Integer) As Boolean
        formula = If(formula, "")
        If Formulas.TryGetValue(formula, program) Then Return True
        Dim names As Func(Of String, Integer) = FormulaParser.VariableNumber
        FormulaParser.VariableNumber = Function(name) If(UCase(name) = "X", 11, If(name.Length = 1 AndAlso UCase(name) >= "A" AndAlso UCase(name) <= "J", Asc(UCase(name)) - 64, 0))
        Try
            If Not FormulaParser.Compile(formula, program, errorPos) Then Return False
        Finally
            FormulaParser.VariableNumber = names
        End Try
        Formulas(formula) = program
        Return True
    End Function

    ''' <summary>The value of a model formula at x with parameters beta(1 To 10); missing where it has none.</summary>
    Function FormulaValue(ByVal formula As String, ByVal beta() As Double, ByVal x As Double) As Double
        Dim program As List(Of FormulaParser.Token) = Nothing
        If x = Missing OrElse Not CompileFormula(formula, program, 0) Then Return Missing
        Dim values(11) As Object
        For k As Integer = 1 To 10
            values(k) = If(beta IsNot Nothing AndAlso k <= beta.GetUpperBound(0), beta(k), 0.0#)
        Next
        values(11) = x
        Dim result As Object = FormulaParser.Evaluate(program, values)
        If Not IsNumeric(result) Then Return Missing
        Dim value As Double = CDbl(result)
        Return If(Double.IsNaN(value) OrElse Double.IsInfinity(value), Missing, value)
    End Function

End Module
End Namespace
