Namespace Reporting
''' <summary>
''' Category coding of the regression models (ModelBuilder2.SetCategoryCoding), and the
''' regression reports' extra page width for their term labels: labels longer than the
''' 12 characters the standard layout holds widen the page by one inch per 10 further characters,
''' up to the SkipChars limit beyond which a label takes a line of its own.
''' The least-squares steps of the multiple regressions (BootSettings.MRType): design columns
''' 1 To NX (Mdl.df(column + Mdl.Intercept)) with the response at MCY = MC = NX + 1, the columns
''' in the fit i(1 To NAX) with i(0) = 0 (the intercept) and i(NAX + 1) = MCY, and the cell of
''' columns a and b in A, AX, C, XX and Corr at (IR(a, b), IC(a, b)), the block and offset of the
''' packed symmetric storage MatrixPrinter prints them from (MapToBlockIndex).
''' </summary>
Module RegressionSolver

    Private Const Missing As Double = -1.7E+308

    Private Function LabelWidth(ByVal longest As Integer, ByVal skipChars As Integer) As Integer
        If skipChars > 0 AndAlso longest > skipChars Then longest = skipChars
        If longest <= 12 Then Return 0
        Return CInt(Math.Ceiling((longest - 12) / 10.0#))
    End Function

    ''' <summary>Width for the labels 1 to count of labels.</summary>
    Function GetCount(ByVal count As Integer, ByVal first As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Dim longest As Integer = 0
        If labels IsNot Nothing Then
            For k As Integer = first To Math.Min(count, labels.Length - 1)
                longest = Math.Max(longest, Len(labels(k)))
            Next
        End If
        Return LabelWidth(longest, skipChars)
    End Function

    ''' <summary>Width for the labels of the model's terms index(0) (the intercept, unless noInt) to index(count).</summary>
    Function GetDimension(ByVal count As Integer, ByVal noInt As Integer, ByRef index() As Integer, ByRef labels() As String, ByVal skipChars As Integer) As Integer
        Dim longest As Integer = 0
        If index IsNot Nothing AndAlso labels IsNot Nothing Then
            For k As Integer = If(noInt <> 0, 1, 0) To Math.Min(count, index.Length - 1)
                If index(k) >= 0 AndAlso index(k) < labels.Length Then longest = Math.Max(longest, Len(labels(index(k))))
            Next
        End If
        Return LabelWidth(longest, skipChars)
    End Function

    Sub SetCategoryLevels(ByVal first As Integer, ByVal numNumeric As Integer, ByVal numCategorical As Integer, ByVal position As Integer, ByRef coding As CategoryModels.MLCatType, ByRef model As CategoryModels.MdlModelType)
        ModelBuilder2.SetCategoryCoding(first, numNumeric, numCategorical, position, coding, model)
    End Sub


    '---------------------------------------------------------------- the least-squares fit

    ''' <summary>Puts the columns cols(1 To count) in the fit.</summary>
    Private Sub SetActive(ByRef mr As BootSettings.MRType, ByVal cols() As Integer, ByVal count As Integer)
        mr.NAX = count
        mr.NAX1 = count + 1
        mr.NaxPlusOne = count + 1
        ReDim mr.i(count + 1)
        For k As Integer = 1 To count
            mr.i(k) = cols(k)
        Next
        mr.i(count + 1) = mr.MCY
    End Sub

    ''' <summary>The layout for nx design columns, all of them in the fit.</summary>
    Private Sub SetLayout(ByRef mr As BootSettings.MRType, ByVal nx As Integer)
        mr.NX = nx
        mr.MCY = nx + 1
        mr.MC = mr.MCY
        ReDim mr.IR(mr.MC, mr.MC)
        ReDim mr.IC(mr.MC, mr.MC)
        For a As Integer = 0 To mr.MC
            For b As Integer = 0 To mr.MC
                MatrixPrinter.MapToBlockIndex(a, b, mr.IR(a, b), mr.IC(a, b))
            Next
        Next
        mr.NNr = mr.IR(mr.MCY, mr.MCY)
        mr.NNc = mr.IC(mr.MCY, mr.MCY)
        mr.MaxRIndex = mr.NNr
        mr.MaxCIndex = If(mr.NNr > 1, 32000, mr.NNc)
        Dim all(nx) As Integer
        For k As Integer = 1 To nx
            all(k) = k
        Next
        SetActive(mr, all, nx)
    End Sub

    ''' <summary>
    ''' The cross products of the columns cols(1 To m) and the response (row and column m + 1):
    ''' centered (Mat.AX) with an intercept, raw without one.
    ''' </summary>
    Function NormalMatrix(ByRef mr As BootSettings.MRType, ByVal cols() As Integer, ByVal m As Integer) As Double(,)
        Dim idx(m + 1) As Integer
        For k As Integer = 1 To m
            idx(k) = cols(k)
        Next
        idx(m + 1) = mr.MCY
        Dim s(m + 1, m + 1) As Double
        For a As Integer = 1 To m + 1
            For b As Integer = 1 To m + 1
                s(a, b) = mr.Mat.AX(mr.IR(idx(a), idx(b)), mr.IC(idx(a), idx(b)))
                If mr.Mdl.NoInt <> 0 Then s(a, b) += mr.SumWeights * mr.Mat.Mean(idx(a)) * mr.Mat.Mean(idx(b))
            Next
        Next
        Return s
    End Function

    ''' <summary>
    ''' Gaussian forward elimination of the symmetric s(1 To m + 1, 1 To m + 1) over its first m
    ''' columns in turn. A column whose pivot falls under Epsilon or a 1E-9 share of its own sum
    ''' of squares depends on the columns before it: it is zeroed and kept(k) is False. Row k then
    ''' holds the pivot of column k and its cross products adjusted for the columns before it;
    ''' the result is the residual sum of squares s(m + 1, m + 1).
    ''' </summary>
    Function Eliminate(ByRef s(,) As Double, ByVal m As Integer, ByRef kept() As Boolean) As Double
        ReDim kept(m)
        Dim diag(m) As Double
        For k As Integer = 1 To m
            diag(k) = s(k, k)
        Next
        For k As Integer = 1 To m
            Dim pivot As Double = s(k, k)
            kept(k) = pivot > ReportSettings.Epsilon AndAlso pivot > 0.000000001 * diag(k)
            If Not kept(k) Then
                For c As Integer = k To m + 1
                    s(k, c) = 0
                    s(c, k) = 0
                Next
                Continue For
            End If
            For r As Integer = k + 1 To m + 1
                Dim f As Double = s(r, k) / pivot
                If f = 0 Then Continue For
                For c As Integer = k + 1 To m + 1
                    s(r, c) -= f * s(k, c)
                Next
            Next
        Next
        Return s(m + 1, m + 1)
    End Function

    ''' <summary>
    ''' Fits the response on the columns i(1 To NAX) from the cross products in Mat.AX: A holds
    ''' their forward elimination in that order (pivots, cross products with the response adjusted
    ''' for the columns before, the residual sum of squares at (NNr, NNc)), C the inverse of their
    ''' cross products, Beta the coefficients (Beta(0) the intercept) and AmatYY the residual sum
    ''' of squares; DFe is N less the coefficients.
    ''' </summary>
    Sub SolveNormalEquations(ByRef mr As BootSettings.MRType)
        Dim m As Integer = mr.NAX
        Dim s(,) As Double = NormalMatrix(mr, mr.i, m)
        Dim work(,) As Double = CType(s.Clone(), Double(,))
        Dim kept() As Boolean = Nothing
        mr.AmatYY = Eliminate(work, m, kept)
        ReDim mr.Mat.A(mr.MaxRIndex, mr.MaxCIndex)
        ReDim mr.Mat.C(mr.MaxRIndex, mr.MaxCIndex)
        If mr.Mat.Beta Is Nothing OrElse mr.Mat.Beta.Length <= mr.MC Then ReDim mr.Mat.Beta(mr.MC)
        Array.Clear(mr.Mat.Beta, 0, mr.Mat.Beta.Length)
        For a As Integer = 1 To m + 1
            For b As Integer = a To m + 1
                Dim ja As Integer = mr.i(a), jb As Integer = mr.i(b)
                mr.Mat.A(mr.IR(ja, jb), mr.IC(ja, jb)) = work(a, b)
            Next
        Next
        Dim pos As New List(Of Integer)
        For k As Integer = 1 To m
            If kept(k) Then pos.Add(k)
        Next
        If pos.Count > 0 Then
            Dim inverse = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(pos.Count, pos.Count, Function(a, b) s(pos(a), pos(b))).Inverse()
            For a As Integer = 0 To pos.Count - 1
                Dim ja As Integer = mr.i(pos(a))
                For b As Integer = 0 To pos.Count - 1
                    Dim jb As Integer = mr.i(pos(b))
                    mr.Mat.C(mr.IR(ja, jb), mr.IC(ja, jb)) = inverse(a, b)
                    mr.Mat.Beta(ja) += inverse(a, b) * s(pos(b), m + 1)
                Next
            Next
        End If
        If mr.Mdl.NoInt = 0 Then
            mr.Mat.Beta(0) = mr.Mat.Mean(mr.MCY)
            For k As Integer = 1 To m
                mr.Mat.Beta(0) -= mr.Mat.Beta(mr.i(k)) * mr.Mat.Mean(mr.i(k))
            Next
        End If
        mr.DFe = mr.N + mr.Mdl.NoInt - mr.NAX1
    End Sub

    ''' <summary>The residual sum of squares of the fit on the columns cols(1 To m).</summary>
    Private Function ResidualSS(ByRef mr As BootSettings.MRType, ByVal cols() As Integer, ByVal m As Integer) As Double
        Dim s(,) As Double = NormalMatrix(mr, cols, m)
        Dim kept() As Boolean = Nothing
        Return Eliminate(s, m, kept)
    End Function

    ''' <summary>The total sum of squares the fits are measured against (corrected with an intercept).</summary>
    Private Function TotalSS(ByRef mr As BootSettings.MRType) As Double
        Dim none(0) As Integer
        Return NormalMatrix(mr, none, 0)(1, 1)
    End Function

    ''' <summary>
    ''' Lays out the design of the model just read (ModelBuilder2.ReadObservations): the cross
    ''' products of all its columns show the columns that depend on the columns before them
    ''' (aliased levels and interactions); these go from the model (Mdl.df, the terms' df lists,
    ''' NumXs and the column labels), so that the columns left are 1 To NX, all in the fit.
    ''' </summary>
    Sub DropRedundantTerms(ByRef mr As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        Dim nx As Integer = mr.Mdl.NumXs - mr.Mdl.Intercept
        If nx < 1 Then
            mr.FormError = StringTable.GetString(831706)
            Return
        End If
        SetLayout(mr, nx)
        mr.CO.iter = 0
        RowPredictor.AccumulateCrossProducts(mr, panel)
        If mr.BuiltFlag = 0 Then
            mr.FormError = StringTable.GetString(1143962)
            Return
        End If
        Dim s(,) As Double = NormalMatrix(mr, mr.i, nx)
        Dim kept() As Boolean = Nothing
        Eliminate(s, nx, kept)
        Dim keep As New List(Of Integer)
        For c As Integer = 1 To nx
            If kept(c) Then keep.Add(c)
        Next
        If keep.Count = 0 Then
            mr.FormError = StringTable.GetString(831706)
            Return
        End If
        If keep.Count = nx Then Return
        Dim newIndex(mr.Mdl.NumXs) As Integer
        Dim df(keep.Count + mr.Mdl.Intercept) As CategoryModels.MLDFType
        If mr.Mdl.Intercept <> 0 Then
            df(1) = mr.Mdl.df(1)
            newIndex(1) = 1
        End If
        For k As Integer = 1 To keep.Count
            df(k + mr.Mdl.Intercept) = mr.Mdl.df(keep(k - 1) + mr.Mdl.Intercept)
            newIndex(keep(k - 1) + mr.Mdl.Intercept) = k + mr.Mdl.Intercept
        Next
        For t As Integer = 1 To mr.Mdl.NumTerms
            With mr.Mdl.Terms(t)
                Dim n As Integer = 0
                For d As Integer = 1 To .NumDF
                    If newIndex(.df(d)) > 0 Then
                        n += 1
                        .df(n) = newIndex(.df(d))
                    End If
                Next
                .NumDF = n
                If n = 0 Then .Active = 0
            End With
        Next
        For Each labels As String() In {mr.Mdl.XLab, mr.Mdl.XLab1, mr.Mdl.XLab2}
            If labels Is Nothing Then Continue For
            For k As Integer = 1 To keep.Count
                labels(k) = labels(keep(k - 1))
            Next
            labels(keep.Count + 1) = labels(nx + 1)
        Next
        mr.Mdl.df = df
        mr.Mdl.NumXs = keep.Count + mr.Mdl.Intercept
        If mr.Mdl.XLab IsNot Nothing Then ReDim Preserve mr.Mdl.XLab(keep.Count + 1)
        If mr.Mdl.XLab1 IsNot Nothing Then ReDim Preserve mr.Mdl.XLab1(keep.Count + 1)
        If mr.Mdl.XLab2 IsNot Nothing Then ReDim Preserve mr.Mdl.XLab2(keep.Count + 1)
        SetLayout(mr, keep.Count)
    End Sub

    ''' <summary>
    ''' For the test of each term (Terms(t).R2): the fit without the term's columns, as the share
    ''' of the total sum of squares SST it leaves to the model.
    ''' </summary>
    Sub FitSubModel(ByRef mr As BootSettings.MRType, ByRef subModel As CategoryModels.MRSubMDLType, ByRef panel As FENBEFEN.PanelFrm)
        Dim total As Double = TotalSS(mr)
        Dim cols(mr.NAX) As Integer
        For t As Integer = 1 + mr.Mdl.Intercept To mr.Mdl.NumTerms
            ProgressReporter.DoEvents()
            Dim m As Integer = 0
            For k As Integer = 1 To mr.NAX
                If mr.Mdl.df(mr.i(k) + mr.Mdl.Intercept).Term <> t Then
                    m += 1
                    cols(m) = mr.i(k)
                End If
            Next
            mr.Mdl.Terms(t).R2 = If(mr.SST > 0, (total - ResidualSS(mr, cols, m)) / mr.SST, 0.0#)
        Next
    End Sub

    Sub BuildSubModel(ByRef mr As BootSettings.MRType, ByRef subModel As CategoryModels.MRSubMDLType, ByRef panel As FENBEFEN.PanelFrm)
        FitSubModel(mr, subModel, panel)
    End Sub

    ''' <summary>The submodel's count of coefficients: the columns in the fit and the intercept.</summary>
    Sub CountSubModelCoefficients(ByRef mr As BootSettings.MRType, ByRef subModel As CategoryModels.MRSubMDLType)
        subModel.NumActiveXs = mr.NAX + mr.Mdl.Intercept
    End Sub


    '---------------------------------------------------------------- hierarchical selection

    ''' <summary>R² of the fit on the columns of the terms with status(t) = 1; count is the number of those columns.</summary>
    Private Function StatusR2(ByRef mr As BootSettings.MRType, ByVal status() As Integer, ByRef count As Integer) As Double
        Dim cols() As Integer = TermColumns(mr, status, count)
        Return If(mr.SST > 0, (TotalSS(mr) - ResidualSS(mr, cols, count)) / mr.SST, 0.0#)
    End Function

    ''' <summary>The design columns of the terms with status(t) = 1, in model order.</summary>
    Private Function TermColumns(ByRef mr As BootSettings.MRType, ByVal status() As Integer, ByRef count As Integer) As Integer()
        Dim cols(mr.NX) As Integer
        count = 0
        For c As Integer = 1 To mr.NX
            If status(mr.Mdl.df(c + mr.Mdl.Intercept).Term) = 1 Then
                count += 1
                cols(count) = c
            End If
        Next
        Return cols
    End Function

    Private Sub AddStep(ByRef mr As BootSettings.MRType, ByRef steps As Integer, ByVal action As Integer, ByVal termIn As Integer, ByVal termOut As Integer, ByVal r2 As Double, ByVal numX As Integer, ByVal size As Integer)
        steps += 1
        If steps > mr.PD.GetUpperBound(0) Then ReDim Preserve mr.PD(steps + 50)
        With mr.PD(steps)
            .Action = action
            .Varin = termIn
            .VarOut = termOut
            .R2 = r2
            .MX = numX
            .NumTerms = size
        End With
    End Sub

    ''' <summary>
    ''' The hierarchical fits (SSType 1 or 2) over the cross products of all the columns: from the
    ''' intercept, the term that raises R² most joins at each step, a term joining only once its
    ''' subterms are in when Hierarchical is set; with SSType 2 each step then swaps a term in the
    ''' model for one outside while that raises R². At most SSMaxVars terms; PD(1 To iPD) lists
    ''' the steps and PS(size) the best model of each size. The columns of the model chosen go in
    ''' the fit in model order; the submodel keeps them in the order their terms joined (Mdl.Xi).
    ''' </summary>
    Sub RunStepwiseSelection(ByRef mr As BootSettings.MRType, ByRef subModel As CategoryModels.MRSubMDLType, ByRef panel As FENBEFEN.PanelFrm)
        RowPredictor.AccumulateCrossProducts(mr, panel)
        If mr.BuiltFlag = 0 Then
            mr.FormError = StringTable.GetString(1143962)
            Return
        End If
        RowPredictor.BuildCorrelationMatrix(mr, panel)
        mr.ErrorSpec = 0
        Dim numTerms As Integer = mr.Mdl.NumTerms
        If mr.SSMaxVars < 1 OrElse mr.SSMaxVars > numTerms Then mr.SSMaxVars = numTerms
        Dim status(numTerms) As Integer
        Dim entry As New List(Of Integer)
        ReDim mr.PD(100)
        ReDim mr.PS(mr.SSMaxVars + 1)
        Dim steps As Integer = 0, count As Integer, best As Double = -1.7E+308
        If mr.Mdl.Intercept <> 0 Then
            status(1) = 1
            AddStep(mr, steps, 1, 1, 0, 0, 1, 1)
            mr.PS(1).NumTerms = 1
            mr.PS(1).NumXs = 1
        End If
        For size As Integer = mr.Mdl.Intercept + 1 To mr.SSMaxVars
            ProgressReporter.DoEvents()
            Dim bestTerm As Integer = 0
            For t As Integer = 1 + mr.Mdl.Intercept To numTerms
                If mr.Mdl.Terms(t).NumDF = 0 OrElse LogLinearModelHelpers.IsTermReadyToAdd(t, mr.Hierarchical, mr.Mdl, status) <> 1 Then Continue For
                status(t) = 1
                Dim r2 As Double = StatusR2(mr, status, count)
                status(t) = 0
                If r2 > best Then
                    best = r2
                    bestTerm = t
                End If
            Next
            If bestTerm = 0 Then Exit For
            status(bestTerm) = 1
            entry.Add(bestTerm)
            StatusR2(mr, status, count)
            AddStep(mr, steps, 1, bestTerm, 0, best, count + mr.Mdl.Intercept, size)
            If mr.SSType = 2 Then
                Dim swapped As Boolean
                Do
                    swapped = False
                    For out As Integer = 1 + mr.Mdl.Intercept To numTerms
                        If LogLinearModelHelpers.IsTermSplittable(out, mr.Hierarchical, mr.Mdl, status) <> 1 Then Continue For
                        status(out) = 0
                        For t As Integer = 1 + mr.Mdl.Intercept To numTerms
                            If t = out OrElse mr.Mdl.Terms(t).NumDF = 0 OrElse LogLinearModelHelpers.IsTermReadyToAdd(t, mr.Hierarchical, mr.Mdl, status) <> 1 Then Continue For
                            status(t) = 1
                            Dim r2 As Double = StatusR2(mr, status, count)
                            If r2 > best + 0.000000001 Then
                                best = r2
                                entry(entry.IndexOf(out)) = t
                                AddStep(mr, steps, 2, t, out, best, count + mr.Mdl.Intercept, size)
                                swapped = True
                                Exit For
                            End If
                            status(t) = 0
                        Next
                        If swapped Then Exit For
                        status(out) = 1
                    Next
                Loop While swapped
            End If
            StatusR2(mr, status, count)
            With mr.PS(size)
                .NumTerms = size
                .NumXs = count + mr.Mdl.Intercept
                .R2 = best
            End With
        Next
        mr.iPD = steps
        Dim cols() As Integer = TermColumns(mr, status, count)
        SetActive(mr, cols, count)
        subModel.Mdl = CType(mr.Mdl.Clone(), CategoryModels.MdlModelType)
        ReDim subModel.Mdl.Xi(count)
        Dim n As Integer = 0
        For Each t As Integer In entry
            For d As Integer = 1 To mr.Mdl.Terms(t).NumDF
                n += 1
                subModel.Mdl.Xi(n) = mr.Mdl.Terms(t).df(d) - mr.Mdl.Intercept
            Next
        Next
        For t As Integer = 1 + mr.Mdl.Intercept To numTerms
            subModel.Mdl.Terms(t).Active = status(t)
        Next
        subModel.NumActiveXs = count + mr.Mdl.Intercept
    End Sub

    ''' <summary>Exchanges the order of the columns in the fit (model order) with the order their terms joined the selection.</summary>
    Sub SwapModelTerms(ByRef mr As BootSettings.MRType, ByRef subModel As CategoryModels.MRSubMDLType)
        If subModel.Mdl.Xi Is Nothing Then Return
        For k As Integer = 1 To Math.Min(mr.NAX, subModel.Mdl.Xi.GetUpperBound(0))
            Dim column As Integer = mr.i(k)
            mr.i(k) = subModel.Mdl.Xi(k)
            subModel.Mdl.Xi(k) = column
        Next
    End Sub

    '---------------------------------------------------------------- robust and autocorrelated errors

    ''' <summary>
    ''' The weight of a residual r at scale s: Huber's (Rob.RType 0), Tukey's biweight (1) or
    ''' Andrews' sine (2), with tuning constant Rob.C.
    ''' </summary>
    Private Function RobustWeight(ByRef rob As BootSettings.RobustType, ByVal r As Double, ByVal s As Double) As Double
        If s <= 0 OrElse r = Missing Then Return 1.0#
        Dim u As Double = Math.Abs(r / s)
        Dim c As Double = If(rob.C > 0, rob.C, 1.345)
        Select Case rob.RType
            Case 1
                Return If(u < c, (1 - (u / c) ^ 2) ^ 2, 0.0#)
            Case 2
                If u = 0 Then Return 1.0#
                Return If(u < Math.PI * c, Math.Sin(u / c) / (u / c), 0.0#)
            Case Else
                Return If(u <= c, 1.0#, c / u)
        End Select
    End Function

    ''' <summary>The residual of a design row under the robust fit Rob.Beta(iteration, ·).</summary>
    Private Function RobustResidual(ByRef mr As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType, ByVal iteration As Integer) As Double
        If obs.Xd(mr.MCY) = Missing Then Return Missing
        Dim fit As Double = If(mr.Mdl.NoInt = 0, mr.Rob.Beta(iteration, 0), 0.0#)
        For k As Integer = 1 To mr.NAX
            If obs.Xd(mr.i(k)) = Missing Then Return Missing
            fit += mr.Rob.Beta(iteration, mr.i(k)) * obs.Xd(mr.i(k))
        Next
        Return obs.Xd(mr.MCY) - fit
    End Function

    ''' <summary>A row's weight under the robust fit of the given iteration and its scale MAD / Cs.</summary>
    Function RobustRowWeight(ByRef mr As BootSettings.MRType, ByRef obs As PoissonModels.MLObsType, ByVal iteration As Integer) As Double
        Dim cs As Double = If(mr.Rob.Cs > 0, mr.Rob.Cs, 0.6745)
        Return RobustWeight(mr.Rob, RobustResidual(mr, obs, iteration), mr.Rob.MAD(iteration) / cs)
    End Function

    ''' <summary>
    ''' Weighted least squares over the rows A.Row(1 To NumRows.Used) on the intercept (unless
    ''' NoInt) and the columns i(1 To NAX), each row weighted by its robust weight at iteration
    ''' weightsFrom (1 when that is negative). The coefficients by column (0 the intercept), or
    ''' Nothing when their cross products are singular.
    ''' </summary>
    Private Function WeightedFit(ByRef mr As BootSettings.MRType, ByVal weightsFrom As Integer) As Double()
        Dim p As Integer = mr.NAX
        Dim xtx(p, p) As Double, xty(p) As Double, x(p) As Double
        For r As Integer = 1 To mr.NumRows.Used
            Dim obs As PoissonModels.MLObsType = Nothing
            RegressionEngine2.BuildObservation(mr.A.Row(r), mr, obs)
            Dim y As Double = obs.Xd(mr.MCY)
            If y = Missing Then Continue For
            x(0) = If(mr.Mdl.NoInt = 0, 1.0#, 0.0#)
            Dim complete As Boolean = True
            For k As Integer = 1 To p
                x(k) = obs.Xd(mr.i(k))
                If x(k) = Missing Then complete = False
            Next
            If Not complete Then Continue For
            Dim w As Double = If(weightsFrom >= 0, RobustRowWeight(mr, obs, weightsFrom), 1.0#)
            For a As Integer = 0 To p
                xty(a) += w * x(a) * y
                For b As Integer = 0 To p
                    xtx(a, b) += w * x(a) * x(b)
                Next
            Next
        Next
        If mr.Mdl.NoInt <> 0 Then xtx(0, 0) = 1.0#
        Dim solution As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        Try
            solution = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfArray(xtx).Cholesky().Solve(MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfArray(xty))
        Catch ex As ArgumentException
            Return Nothing
        End Try
        Dim beta(mr.MC) As Double
        beta(0) = solution(0)
        For k As Integer = 1 To p
            beta(mr.i(k)) = solution(k)
        Next
        Return beta
    End Function

    ''' <summary>
    ''' One fit of the robust iterations, or the bootstrap's refit: weighted least squares with
    ''' the rows' robust weights at the previous iteration (all 1 on iteration 0 or without robust
    ''' estimation) into Rob.Beta(Rob.iter, ·); MaxChange(iter) is the largest change of a
    ''' coefficient relative to the previous fit. BT.Trouble marks a fit that failed.
    ''' </summary>
    Sub FitRobustModel(ByRef mr As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        Dim it As Integer = mr.Rob.iter
        Dim beta() As Double = WeightedFit(mr, If(mr.Rob.Active <> 0, it - 1, -1))
        mr.BT.Trouble = If(beta Is Nothing, 1, 0)
        If beta Is Nothing Then Return
        Dim change As Double = 0
        For k As Integer = 0 To mr.NAX
            Dim j As Integer = mr.i(k)
            mr.Rob.Beta(it, j) = beta(j)
            If it > 0 AndAlso Math.Abs(mr.Rob.LastBeta(j)) > ReportSettings.Epsilon Then change = Math.Max(change, Math.Abs(beta(j) - mr.Rob.LastBeta(j)) / Math.Abs(mr.Rob.LastBeta(j)))
            mr.Rob.LastBeta(j) = beta(j)
        Next
        mr.Rob.MaxChange(it) = change
    End Sub

    ''' <summary>
    ''' The residuals of the fit Rob.Beta(Rob.iter, ·) over the used rows: R25, R50, R75 and R100
    ''' are the quartiles and largest of their absolute values, MAD the median absolute residual
    ''' and RobustLimit the residual beyond which a row's weight falls, C times the scale MAD / Cs.
    ''' </summary>
    Sub ComputeRobustStatistics(ByRef mr As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        Dim it As Integer = mr.Rob.iter
        Dim sizes As New List(Of Double)
        For r As Integer = 1 To mr.NumRows.Used
            Dim obs As PoissonModels.MLObsType = Nothing
            RegressionEngine2.BuildObservation(mr.A.Row(r), mr, obs)
            Dim e As Double = RobustResidual(mr, obs, it)
            If e <> Missing Then sizes.Add(Math.Abs(e))
        Next
        If sizes.Count = 0 Then Return
        sizes.Sort()
        Dim n As Integer = sizes.Count
        mr.Rob.R25(it) = sizes(Math.Max(0, CInt(Math.Ceiling(0.25 * n)) - 1))
        mr.Rob.R50(it) = If(n Mod 2 = 1, sizes(n \ 2), (sizes(n \ 2 - 1) + sizes(n \ 2)) / 2)
        mr.Rob.R75(it) = sizes(Math.Max(0, CInt(Math.Ceiling(0.75 * n)) - 1))
        mr.Rob.R100(it) = sizes(n - 1)
        mr.Rob.MAD(it) = mr.Rob.R50(it)
        mr.Rob.RobustLimit(it) = mr.Rob.C * mr.Rob.MAD(it) / If(mr.Rob.Cs > 0, mr.Rob.Cs, 0.6745)
    End Sub

    ''' <summary>
    ''' Mat.AX, Mat.Mean, SumWeights and N over the used rows weighted by their robust weights at
    ''' the last robust iteration, for the final fit of a robust regression.
    ''' </summary>
    Sub RobustCrossProducts(ByRef mr As BootSettings.MRType)
        Dim last As Integer = mr.Rob.iter - 1
        ReDim mr.Mat.AX(mr.MaxRIndex, mr.MaxCIndex)
        ReDim mr.Mat.Mean(mr.MC)
        mr.N = 0
        mr.SumWeights = 0
        Dim x(mr.NAX1) As Double
        For r As Integer = 1 To mr.NumRows.Used
            Dim obs As PoissonModels.MLObsType = Nothing
            RegressionEngine2.BuildObservation(mr.A.Row(r), mr, obs)
            Dim w As Double = RobustRowWeight(mr, obs, last)
            If RobustResidual(mr, obs, last) = Missing OrElse w <= 0 Then Continue For
            mr.N += 1
            Dim before As Double = mr.SumWeights
            mr.SumWeights += w
            For k As Integer = 1 To mr.NAX1
                x(k) = obs.Xd(mr.i(k)) - mr.Mat.Mean(mr.i(k))
            Next
            For k As Integer = 1 To mr.NAX1
                Dim a As Integer = mr.i(k)
                For k2 As Integer = k To mr.NAX1
                    Dim b As Integer = mr.i(k2)
                    mr.Mat.AX(mr.IR(a, b), mr.IC(a, b)) += w * before / mr.SumWeights * x(k) * x(k2)
                Next
            Next
            For k As Integer = 1 To mr.NAX1
                mr.Mat.Mean(mr.i(k)) += w * x(k) / mr.SumWeights
            Next
        Next
    End Sub

    ''' <summary>
    ''' One Cochrane-Orcutt step at CO.Rho (iteration CO.iter): the cross products of the
    ''' quasi-differenced rows and their fit (the intercept estimates b0 (1 - Rho)) into
    ''' CO.Beta(iter, ·); the residuals of the rows on the original scale (CO.Resid0) and on the
    ''' differenced scale (CO.Resid1); and the next Rho, their lag-one autocorrelation, with its
    ''' change in CO.MaxChange(iter). CO.LastRow and LastResid give the last used row and residual.
    ''' </summary>
    Sub FitWeightedModel(ByRef mr As BootSettings.MRType, ByRef panel As FENBEFEN.PanelFrm)
        Dim it As Integer = mr.CO.iter
        RowPredictor.AccumulateCrossProducts(mr, panel)
        If mr.BuiltFlag = 0 Then Return
        SolveNormalEquations(mr)
        For k As Integer = 0 To mr.NAX
            mr.CO.Beta(it, mr.i(k)) = mr.Mat.Beta(mr.i(k))
            mr.CO.LastBeta(mr.i(k)) = mr.Mat.Beta(mr.i(k))
        Next
        For k As Integer = 1 To mr.NAX1
            Dim j As Integer = mr.i(k)
            mr.CO.Mean(k) = mr.Mat.Mean(j)
            mr.CO.SD(k) = If(mr.N > 1, Math.Sqrt(Math.Abs(mr.Mat.AX(mr.IR(j, j), mr.IC(j, j))) / (mr.N - 1)), 0.0#)
            mr.CO.Min(k) = mr.Mat.MinHold(j)
            mr.CO.Max(k) = mr.Mat.MaxHold(j)
        Next
        Dim used As Integer = mr.NumRows.Used
        ReDim mr.CO.Resid0(used)
        ReDim mr.CO.Resid1(used)
        Dim obs As PoissonModels.MLObsType = Nothing, prevObs As PoissonModels.MLObsType = Nothing
        Dim lagged As Double = 0, squares As Double = 0
        For r As Integer = 1 To used
            mr.CO.Resid0(r) = RowPredictor.ComputeResidual(0, r, it, mr, obs, prevObs)
            mr.CO.Resid1(r) = RowPredictor.ComputeResidual(1, r, it, mr, obs, prevObs)
            If mr.CO.Resid0(r) = Missing Then Continue For
            squares += mr.CO.Resid0(r) ^ 2
            If r > 1 AndAlso mr.CO.Resid0(r - 1) <> Missing Then lagged += mr.CO.Resid0(r) * mr.CO.Resid0(r - 1)
        Next
        mr.CO.LastRow = mr.A.Row(used)
        mr.CO.LastResid = mr.CO.Resid0(used)
        Dim rho As Double = If(squares > 0, lagged / squares, 0.0#)
        mr.CO.MaxChange(it) = Math.Abs(rho - mr.CO.Rho)
        mr.CO.Rho = rho
    End Sub

    '---------------------------------------------------------------- collinearity

    ''' <summary>Eigenvalues (descending) and eigenvectors of the matrix of the columns i(1 To m) of source.</summary>
    Private Sub Eigen(ByRef mr As BootSettings.MRType, ByVal source(,) As Double, ByVal m As Integer, ByRef values() As Double, ByRef vectors(,) As Double)
        ReDim values(m)
        ReDim vectors(m, m)
        If m < 1 OrElse source Is Nothing Then Return
        Dim ir(,) As Integer = mr.IR, ic(,) As Integer = mr.IC, idx() As Integer = mr.i
        Dim evd = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(m, m, Function(r, c) source(ir(idx(r + 1), idx(c + 1)), ic(idx(r + 1), idx(c + 1)))).Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)
        Dim order As List(Of Integer) = Enumerable.Range(0, m).OrderByDescending(Function(e) evd.EigenValues(e).Real).ToList()
        For e As Integer = 1 To m
            values(e) = evd.EigenValues(order(e - 1)).Real
            For r As Integer = 1 To m
                vectors(r, e) = evd.EigenVectors(r - 1, order(e - 1))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The collinearity pages' eigenvalues and eigenvectors: of the correlations of the columns in
    ''' the fit (CorrEv(1 To NAX), CorrEvC(position, eigenvalue)) and of their scaled raw cross
    ''' products with the intercept (AxxEv(1 To NAX1), AxxEvC; position NAX1 the intercept).
    ''' </summary>
    Sub ComputeCollinearityEigen(ByRef mr As BootSettings.MRType)
        Eigen(mr, mr.Mat.Corr, mr.NAX, mr.Mat.CorrEv, mr.Mat.CorrEvC)
        Eigen(mr, mr.Mat.Axx, mr.NAX1, mr.Mat.AxxEv, mr.Mat.AxxEvC)
    End Sub

End Module
End Namespace
