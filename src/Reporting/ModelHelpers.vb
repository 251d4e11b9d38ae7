Namespace Reporting
''' <summary>
''' The parameters of the mixed models' likelihood search (ModelEstimator, CellFormatter): each
''' component Components(m) names a G parameter (INZIR 0: GR(ZIRP).Grp(ZIRG).ParmG(JNZIR)) or an
''' R parameter (ParmR(ZIRP).Grp(ZIRG): a variance Diag(JNZIR) when JNGIR is 1, else a
''' correlation Corr(JNZIR)), searched on a transformed scale (B).
''' </summary>
Module ModelHelpers

    ''' <summary>
    ''' A parameter on the search scale (direction 0) or back (direction 1): code 1 Fisher's z of a
    ''' correlation, code 2 the log of a variance, other codes unchanged.
    ''' </summary>
    Function TransformValue(ByVal code As Integer, ByVal direction As Integer, ByVal x As Double) As Double
        Select Case code
            Case 1
                If direction = 0 Then Return 0.5 * Math.Log((1 + Math.Max(-0.999999999999, Math.Min(0.999999999999, x))) / (1 - Math.Max(-0.999999999999, Math.Min(0.999999999999, x))))
                Return Math.Tanh(x)
            Case 2
                If direction = 0 Then Return Math.Log(Math.Max(x, Double.Epsilon))
                Return Math.Exp(Math.Min(x, 700))
            Case Else
                Return x
        End Select
    End Function

    ''' <summary>
    ''' Puts the search point theta(1 To Ni) into the parameters of permutation g (the reverse of
    ''' ModelEstimator.FillSubjectValues with mode 2). GOkay and ROKay tell whether its G
    ''' variances are positive and its R variances positive with correlations inside (-1, 1).
    ''' </summary>
    Sub SetParameters(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByVal theta() As Double)
        Dim gOkay As Integer = 1, rOkay As Integer = 1
        For m As Integer = 1 To model.Ni
            With model.Components(m)
                model.Components(m).B = theta(m)
                If .INZIR = 0 Then
                    Dim value As Double = If(.JNGIR = 1, TransformValue(2, 1, theta(m)), theta(m))
                    model.Perm(g).GR(.ZIRP).Grp(.ZIRG).ParmG(.JNZIR) = value
                    If .JNGIR = 1 AndAlso value <= 0 Then gOkay = 0
                ElseIf .JNGIR = 1 Then
                    Dim value As Double = TransformValue(2, 1, theta(m))
                    model.Perm(g).ParmR(.ZIRP).Grp(.ZIRG).Diag(.JNZIR) = value
                    If value <= 0 Then rOkay = 0
                Else
                    Dim value As Double = TransformValue(model.CorrTransform, 1, theta(m))
                    model.Perm(g).ParmR(.ZIRP).Grp(.ZIRG).Corr(.JNZIR) = value
                    If Math.Abs(value) >= 1 Then rOkay = 0
                End If
            End With
        Next
        model.Perm(g).GOkay = gOkay
        model.Perm(g).ROKay = rOkay
    End Sub

    ''' <summary>
    ''' The covariance matrices of permutation g from its parameters: each covariance type's G
    ''' (GR(k).Grp(1).G, its element at the place IZIR gives as row * 100 + column) and the repeated
    ''' pattern's R over the NumRepeats places (Perm(1).RMat): 1 diagonal, 2 compound symmetry,
    ''' 3 first-order autoregressive, 4 unstructured.
    ''' </summary>
    Sub CompileComponents(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        With model.Perm(g)
            For k As Integer = 1 To model.NumCovTypes
                Dim q As Integer = model.CovSpecs(k).ValDim
                ReDim .GR(k).Grp(1).G(q, q)
            Next
            For m As Integer = 1 To model.Ni
                With model.Components(m)
                    If .INZIR = 0 Then
                        Dim value As Double = model.Perm(g).GR(.ZIRP).Grp(.ZIRG).ParmG(.JNZIR)
                        model.Perm(g).GR(.ZIRP).Grp(.ZIRG).G(.IZIR \ 100, .IZIR Mod 100) = value
                        model.Perm(g).GR(.ZIRP).Grp(.ZIRG).G(.IZIR Mod 100, .IZIR \ 100) = value
                    End If
                End With
            Next
            Dim t As Integer = model.NumRepeats
            Dim diag() As Double = .ParmR(1).Grp(1).Diag, corr() As Double = .ParmR(1).Grp(1).Corr
            ReDim .Perm(1)
            ReDim .Perm(1).RMat(t, t)
            Dim h As Integer = 0
            For a As Integer = 1 To t
                For b As Integer = a To t
                    Dim value As Double
                    Select Case model.Repeated(1).Pattern
                        Case 2 : value = diag(1) * If(a = b, 1, corr(1))
                        Case 3 : value = diag(1) * corr(1) ^ (b - a)
                        Case 4
                            If a = b Then
                                value = diag(a)
                            Else
                                h += 1
                                value = corr(h) * Math.Sqrt(diag(a) * diag(b))
                            End If
                        Case Else : value = If(a = b, diag(1), 0)
                    End Select
                    .Perm(1).RMat(a, b) = value
                    .Perm(1).RMat(b, a) = value
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Readies term ic's test of its columns (SubTerms) against the residual degrees of freedom
    ''' (the observations less the design's rank, N and NumXs of the model).
    ''' </summary>
    Sub PrepareTermTest(ByVal ic As Integer, ByRef regression As CategoryModels.MdlModelType)
        With regression.Terms(ic)
            .Test0.Ls.Label = .NameCase
            .Test0.Columns = .SubTerms.Take(.NumSubTerms + 1).ToArray()
            .Test0.DenDF = regression.N - regression.NumXs
        End With
    End Sub

    ''' <summary>The terms' tests become the model's list of linear tests (Lt), which the report writes.</summary>
    Sub SummarizeTerms(ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        For t As Integer = 1 To Math.Min(model.SigRegModel.NumTerms, model.Lt.Length - 1)
            model.Lt(t) = model.SigRegModel.Terms(t).Test0
        Next
    End Sub

    ''' <summary>A covariate's setting text, kept with its variable.</summary>
    Sub SetCovariateText(ByVal text As String, ByRef setting As String)
        setting = Trim(text)
    End Sub

    ''' <summary>
    ''' Reads a covariance type's expression (EType): dimensions joined by "+", each the variables
    ''' (names or numbers) of a product joined by "*" or the interaction sign; BetList(d) gets each
    ''' dimension's variable numbers and ValDim their count. A variable not among vars(1 To count)
    ''' sets Msg.
    ''' </summary>
    Sub ApplyFactor(ByRef spec As Analysis3.MxM_CovSpecType, ByVal count As Integer, ByRef vars() As Factors.FactorType)
        Dim message As String = ""
        Dim dims As List(Of List(Of Integer)) = ReadProducts(spec.EType, count, vars, message)
        spec.Msg = message
        spec.ValDim = dims.Count
        ReDim spec.BetList(dims.Count)
        For d As Integer = 1 To dims.Count
            spec.BetList(d).NBet = dims(d - 1).Count
            spec.BetList(d).ToBet = {New Analysis3.MxM_BetVarType}.Concat(dims(d - 1).Select(Function(v) New Analysis3.MxM_BetVarType With {.VarId = v})).ToArray()
        Next
    End Sub

    ''' <summary>A model's text read as ApplyFactor reads an expression; a variable not in the model sets Err.</summary>
    Sub ApplyFactor(ByRef model As BootSettings.MRType, ByVal count As Integer, ByRef vars() As Factors.FactorType)
        Dim message As String = ""
        ReadProducts(model.ModelText, count, vars, message)
        model.Err = message
    End Sub

    ''' <summary>A covariance model's text read as ApplyFactor reads an expression; a variable not in the model sets Err.</summary>
    Sub ApplyFactor(ByRef model As Analysis3.MxM_CovModelType, ByVal count As Integer, ByRef vars() As Factors.FactorType)
        Dim message As String = ""
        ReadProducts(model.ModelText, count, vars, message)
        model.Err = message
    End Sub

    Private Function ReadProducts(ByVal text As String, ByVal count As Integer, ByVal vars() As Factors.FactorType, ByRef message As String) As List(Of List(Of Integer))
        Dim products As New List(Of List(Of Integer))
        For Each part As String In If(text, "").Split("+"c)
            Dim names As String = Trim(Replace(Replace(part, "*", " "), DataTypes.InteractionSymbol, " "))
            If names = "" Then Continue For
            Dim found As Integer
            Dim numbers() As Integer = Nothing
            SpecParser.ParseIndexList(0, names, ReportSettings.SheetColumnCount, found, numbers, True, message)
            Dim product As New List(Of Integer)
            For i As Integer = 1 To found
                Dim varNo As Integer = numbers(i)
                If Not Enumerable.Range(1, count).Any(Function(k) vars(k).Var.VarNo = varNo) Then message = names & ": " & StringTable.GetString(1145145)
                product.Add(varNo)
            Next
            products.Add(product)
        Next
        Return products
    End Function

End Module
End Namespace
