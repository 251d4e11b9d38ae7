' Fits a mixed model by maximising a log-likelihood, with all state held on the AnalysisData
' record passed by reference. LoadModelSpec turns panel option cells into the model description:
' variables, covariance expressions, repeated patterns, limits and print formats. EstimateStep
' reads the current parameters through FillSubjectValues, builds a search direction from Vc and
' the gradient, and tries trial parameter sets. It keeps the first trial whose likelihood, from
' ComputeLikelihood, is not worse than the best so far. ComputeLikelihood reads the subjects from
' a scratch file and builds each subject's covariance matrix with BuildRandomPairs and
' BuildInformationMatrix. It accumulates the generalised least-squares sums, then solves for the
' fixed effects, sigma squared and the likelihood.
Namespace Reporting
    Module ModelEstimator

        ''' <summary>
        ''' Mode 0 makes one trial, using Direction itself as the parameter vector. Any other Mode
        ''' makes up to ConMaxs trials at Start − StepSize·Direction, halving the step each time.
        ''' BestLike, BestPerm, LastLike and the PJ sums are shared with later calls. Convergence
        ''' figures and derivatives are refreshed afterwards only when the last likelihood
        ''' evaluation raised no trouble.
        ''' </summary>
        Public Sub EstimateStep(ByRef G As Integer, ByRef Mode As Integer, ByRef PoolBase As Analysis3.AnalysisData, ByRef P As FENBEFEN.PanelFrm)
            '  Takes one step along the search direction and keeps the first trial that improves the likelihood
            Dim Factor As Double
            Dim m, Improved, o As Integer
            Dim Direction() As Double
            Dim StepSize As Double
            Dim NumParm As Integer = PoolBase.Ni
            Dim NumSteps As Integer
            Dim Start(), Trial() As Double

            ' Case 2 loads each component's current, transformed parameter value into
            ' Components(m).B, which becomes the starting point copied just below.
            FillSubjectValues(2, G, PoolBase)
            ' The arrays are 1-based to match Components and Direction; index 0 is unused.
            ReDim Start(NumParm)
            ReDim Trial(NumParm)
            For m = 1 To NumParm
                Start(m) = PoolBase.Components(m).B
                Trial(m) = Start(m)
            Next m

            '   Search direction = Vc * Gradient
            With PoolBase.Perm(G)
                ' Direction is handed in empty and sized by the callee; it is the product of the
                ' Vc matrix and the gradient held for permutation G.
                MatrixPrinter.MultiplyMatrixVector(0, NumParm, NumParm, .Hy.Vc, .Hy.Gradient, Direction)
            End With
            ' A ReDim without Preserve discards any values left in T for this permutation.
            ReDim PoolBase.Perm(G).T(NumParm)

            Factor = 2
            ' StepSize starts at twice the Stop value because the loop halves it before its first
            ' use. With Stop = 1, the trials use steps 1, 0.5, 0.25 and so on.
            StepSize = PoolBase.PJ.[Stop] * Factor
            Improved = 0
            ' ConMaxs comes from LoadModelSpec and caps how many halvings are tried.
            If (Mode = 0) Then
                NumSteps = 1
            Else
                NumSteps = PoolBase.ConMaxs
            End If

            For o = 1 To NumSteps
                StepSize = StepSize / Factor
                ' These sums are restarted for every trial, so after the loop they describe the
                ' last trial made.
                PoolBase.PJ.RelChange = 0
                PoolBase.PJ.GradSum = 0
                PoolBase.PJ.ParmSum = 0
                If (Mode = 0) Then
                    For m = 1 To NumParm
                        ' In Mode 0 the trial is the direction vector itself, not an offset from
                        ' Start, so StepSize has no effect on it.
                        Trial(m) = Direction(m)
                        PoolBase.PJ.GradSum = PoolBase.PJ.GradSum + Math.Abs(Direction(m))
                        PoolBase.PJ.ParmSum = PoolBase.PJ.ParmSum + Math.Abs(Trial(m))
                    Next m
                Else
                    For m = 1 To NumParm
                        ' Example: Start = 0.5, Direction = 0.2 and StepSize = 1 give 0.3; the
                        ' next, halved trial gives 0.4.
                        Trial(m) = Start(m) - StepSize * Direction(m)
                        PoolBase.PJ.GradSum = PoolBase.PJ.GradSum + Math.Abs(Direction(m))
                        PoolBase.PJ.ParmSum = PoolBase.PJ.ParmSum + Math.Abs(Trial(m))
                    Next m
                End If

                ' The GOkay and ROKay flags tested next are read after this call, which copies
                ' Trial into the structures of permutation G.
                ModelHelpers.SetParameters(G, PoolBase, Trial)
                ' A trial whose flags are not both 1 is skipped without evaluating the likelihood,
                ' and CurLike keeps its previous value.
                If (PoolBase.Perm(G).GOkay = 1 And PoolBase.Perm(G).ROKay = 1) Then
                    ComputeLikelihood(G, PoolBase, P)
                    PoolBase.PJ.CurLike = PoolBase.Perm(G).Likelihood
                    ' Example: LastLike = −100 and CurLike = −98 give 1 − 100/98 ≈ −0.0204.
                    PoolBase.PJ.RelChange = 1 - Math.Abs(PoolBase.PJ.LastLike / PoolBase.PJ.CurLike)
                    ' A worse likelihood, or one flagged as troubled, moves on to the next,
                    ' smaller step. In Mode 0 the loop simply ends.
                    If (PoolBase.PJ.CurLike < PoolBase.PJ.BestLike Or PoolBase.Perm(G).LikeTrouble = 1) Then
                        Continue For
                    End If
                    ' The first acceptable trial wins, so larger steps are preferred over smaller
                    ' ones. Its permutation index is recorded as the best.
                    Improved = 1
                    PoolBase.PJ.BestLike = PoolBase.PJ.CurLike
                    PoolBase.PJ.BestPerm = G
                    Exit For
                End If
            Next o

            ' LastLike takes CurLike even when no trial was accepted. It then holds the last
            ' evaluated trial, or the carried-over value if none was evaluated.
            PoolBase.PJ.LastLike = PoolBase.PJ.CurLike
            If (PoolBase.Perm(G).LikeTrouble = 0) Then
                ' Convergence is checked before the derivatives are recomputed, so it sees the
                ' gradient from before this step.
                ConvergenceChecker.CheckConvergence(G, PoolBase)
                CellFormatter.ComputeDerivatives(G, Mode, PoolBase, P)
                If (Mode > 0) Then
                    With PoolBase.Perm(G)
                        ' With a usable Hessian, GHG is the quadratic form of the gradient through
                        ' Vc; when the Hessian is flagged singular, it falls back to the plain sum
                        ' of squared gradient entries.
                        If (PoolBase.Perm(G).Hy.HessianSing = 0) Then
                            MatrixPrinter.ComputeSparseQuadraticForm(NumParm, .Hy.Gradient, .Hy.Vc, .Hy.GHG)
                        Else
                            MatrixPrinter.DotProduct(NumParm, .Hy.Gradient, .Hy.Gradient, .Hy.GHG)
                        End If
                        .Hy.ConvHAbs = .Hy.GHG
                        ' The relative measure divides by the likelihood only when it is nonzero.
                        ' Example: GHG = 0.02 and CurLike = −200 give ConvHRel = 0.0001.
                        If (PoolBase.PJ.CurLike <> 0) Then
                            .Hy.ConvHRel = Math.Abs(.Hy.GHG / PoolBase.PJ.CurLike)
                        Else
                            .Hy.ConvHRel = Math.Abs(.Hy.GHG)
                        End If
                    End With
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills SD.EI as an Ni×1 column of observed minus fitted values, using the fixed-effect
        ''' vector Pool.B. Example: Y = 5, X row (1, 2) and B = (1, 1.5) give a fit of 4 and a
        ''' residual of 1.
        ''' </summary>
        Public Sub ComputeResiduals(ByRef Pool As Analysis3.MxM_PoolType, ByRef SD As Analysis3.MxM_SDataType)
            '  Residuals of one subject: Yi - Xi * B
            Dim g, i As Integer
            Dim Ni As Integer = SD.Ni
            Dim NX As Integer = SD.NX
            ' The ReDim clears any earlier residuals, so the column always matches the subject's
            ' current Ni.
            ReDim SD.EI(Ni, 1)
            For i = 1 To Ni
                Dim Fit As Double
                Fit = 0
                For g = 1 To NX
                    Fit += Pool.B(g) * SD.Xi(i, g)
                Next g
                SD.EI(i, 1) = SD.Yi(i) - Fit
            Next i
        End Sub

        ''' <summary>
        ''' IDM starts zeroed and receives, for each covariance group, the sparse product Zi·G·Zi′,
        ''' followed by the residual triplets. Each Zr(row).H(grp) lists .N nonzero Z entries, with
        ''' .i(p) giving the random-effect index and .Z(p) the value. Only the lower triangle is
        ''' computed, then mirrored.
        ''' </summary>
        Public Sub BuildInformationMatrix(ByRef N As Integer, ByRef NumGroups As Integer, ByRef SD As Analysis3.MxM_SDataType, ByRef GR() As Analysis3.MxM_GrType, ByRef IDM(,) As Double, ByRef NumElements As Integer, ByRef Rows() As Integer, ByRef Cols() As Integer, ByRef Values() As Double)
            '  Builds Zi * G * Zi' for every group and adds the R elements
            ReDim IDM(N, N)
            Dim GVal As Double
            Dim Lvl, ColIdx As Integer
            Dim ZVal As Double
            Dim v, q, p, grp As Integer
            Dim Sum As Double
            Dim Row, Col As Integer

            For grp = 1 To NumGroups
                For Col = 1 To N
                    With SD.Zr(Col).H(grp)
                        ' Starting Row at Col visits each unordered pair once; the mirror
                        ' assignment below fills the other half.
                        For Row = Col To N
                            Sum = 0
                            For p = 1 To .N
                                ColIdx = .i(p)
                                ZVal = .Z(p)
                                ' Zero Z entries are skipped, since they add nothing to the sum.
                                If (ZVal <> 0) Then
                                    With SD.Zr(Row).H(grp)
                                        For q = 1 To .N
                                            ' The G matrix level is taken from the Row
                                            ' observation's group level, and the same G(ColIdx,
                                            ' i(q)) pattern is used for every q.
                                            Lvl = SD.zi(Row).Grp(grp)
                                            GVal = GR(grp).Grp(Lvl).G(ColIdx, .i(q))
                                            If (GVal <> 0) Then
                                                ' Example: with one entry per row, Z values 1 and 2
                                                ' and G = 0.5, the pair adds 1 × 2 × 0.5 = 1.
                                                Sum += .Z(q) * ZVal * GVal
                                            End If
                                        Next q
                                    End With
                                End If
                            Next p
                            ' The sum is added rather than assigned so that contributions from
                            ' several groups accumulate in the same cell.
                            IDM(Row, Col) = IDM(Row, Col) + Sum
                            IDM(Col, Row) = IDM(Row, Col)
                        Next Row
                    End With
                Next Col
            Next grp

            '  Add the residual (R) elements
            For v = 1 To NumElements
                Row = Rows(v)
                Col = Cols(v)
                IDM(Row, Col) = IDM(Row, Col) + Values(v)
                ' A diagonal element is written once; mirroring it would make no difference.
                If (Row <> Col) Then
                    IDM(Col, Row) = IDM(Row, Col)
                End If
            Next v
        End Sub

        ''' <summary>
        ''' Reads Opts(0) of fixed cell positions in Parms. Failures stop early with ErrMsg or Msg
        ''' set, leaving PoolBase partly filled. Variables must be placed into Mdl.Vars before the
        ''' covariance and repeated specifications are read, because those look up Fixed = 2 entries
        ''' there.
        ''' </summary>
        Public Sub LoadModelSpec(ByRef PoolBase As Analysis3.AnalysisData, ByRef Parms() As ReportTypes.CellRecord)
            '  Converts the panel options into the internal model description
            Dim SubjVars() As Factors.FactorType
            Dim BaseStr, Cust1Str, Cust2Str As String
            Dim ClassVars() As Factors.FactorType
            Dim VarKind, MinLevel, VarNo As Integer
            Dim IdList() As Integer
            Dim i, Pos1, Pos2, Pos3, Found, k, jPos, kPos, BasePos, C1Pos, C2Pos, NumSubjVars, NumClass, NumSubj, NumFound As Integer

            ' The array's upper bound decides DfOpt. With 258, cell 259 does not exist and the
            ' default is used; any other size leaves DfOpt untouched.
            Select Case UBound(Parms)
                Case 258
                    PoolBase.DfOpt = 15
                Case 259
                    PoolBase.DfOpt = CInt(Parms(259).Opts(0))
            End Select

            PoolBase.YPosInp = CInt(Parms(77).Opts(0))
            PoolBase.XPosInp = CInt(Parms(78).Opts(0))
            PoolBase.NoConstant = CInt(Parms(251).Opts(0))

            '**********************models**********************
            PoolBase.TauVar = CInt(Parms(23).Opts(0))
            PoolBase.RhoVar = CInt(Parms(24).Opts(0))
            PoolBase.OmegaVar = CInt(Parms(25).Opts(0))

            PoolBase.W1N = CInt(Parms(135).Opts(0))
            PoolBase.W2N = CInt(Parms(136).Opts(0))
            PoolBase.ActRM = CInt(Parms(18).Opts(0))
            PoolBase.ActGM = CInt(Parms(21).Opts(0))
            PoolBase.X2BetaN = CInt(Parms(75).Opts(0))
            PoolBase.CNTER2 = CInt(Parms(76).Opts(0))
            PoolBase.TRY16 = CInt(Parms(252).Opts(0))

            ' The flag is only ever raised here, never cleared, so a value left from an earlier
            ' load persists.
            If (PoolBase.X2BetaN > 0 Or PoolBase.CNTER2 > 0) Then
                PoolBase.X2yes = 1
            End If

            PoolBase.MuVar = CInt(Parms(26).Opts(0))
            PoolBase.NuVar = CInt(Parms(88).Opts(0))

            If (PoolBase.NuVar > 0 Or PoolBase.MuVar > 0 Or PoolBase.X2BetaN > 0) Then
                PoolBase.BetaYes = 1
            End If

            '**********************options**********************
            PoolBase.PConst = CInt(Parms(128).Opts(0))
            PoolBase.FlagNegVar = CInt(Parms(86).Opts(0))
            PoolBase.PatYes = CInt(Parms(57).Opts(0))

            ' PattCol is raised when either pattern output or negative-variance flagging is
            ' requested.
            If (PoolBase.PatYes > 0 Or PoolBase.FlagNegVar > 0) Then
                PoolBase.PattCol = 1
            End If

            PoolBase.Tolerance = MathHelper.ReadDouble(Parms(73).Opts(0))

            ' The panel value is remapped: 1 becomes 0, and anything else becomes 2. GetFormat
            ' then receives the mapped code.
            PoolBase.ForG = CInt(Parms(74).Opts(0))
            If (PoolBase.ForG = 1) Then
                PoolBase.ForG = 0
            Else
                PoolBase.ForG = 2
            End If

            '**********************printing options**********************
            PoolBase.NumCorr = 11   'This equals the total number of printing items
            ReDim PoolBase.PCType(PoolBase.NumCorr)

            ' Slot 0 is a placeholder; the format loop below starts at 1.
            PoolBase.PCType(0) = -1
            'corresponds to the order of the items on the panel.
            PoolBase.PCType(1) = CInt(Parms(80).Opts(0))    'Tau
            PoolBase.PCType(2) = CInt(Parms(81).Opts(0))    'Rho
            PoolBase.PCType(3) = CInt(Parms(82).Opts(0))    'Omega
            PoolBase.PCType(4) = CInt(Parms(83).Opts(0))    'W1X
            PoolBase.PCType(5) = CInt(Parms(84).Opts(0))    'Beta
            PoolBase.PCType(6) = CInt(Parms(85).Opts(0))    'W2X
            PoolBase.PCType(7) = CInt(Parms(87).Opts(0))    ' Sigma2
            PoolBase.PCType(8) = CInt(Parms(72).Opts(0))    ' Residuals
            ' Items 9 and 10 get constant codes instead of panel values.
            PoolBase.PCType(10) = 1
            PoolBase.PCType(9) = 2
            ' Item 11 reads the same cell as item 5, so both share one setting.
            PoolBase.PCType(11) = CInt(Parms(84).Opts(0))    ' VD

            ReDim PoolBase.PCTypeString(PoolBase.NumCorr)
            Dim NumIds, PatternNo, CovNo As Integer
            Dim SubjList() As Factors.FactorType
            Dim StdErrText As String
            Dim DimNo As Integer
            Dim Symb As String
            Dim FoundVars() As Factors.FactorType
            Dim BetNo, LabWidth As Integer
            Dim CovType As String
            Dim Running As Integer
            ' Every print item gets its format string from its type code and the ForG setting
            ' chosen above.
            For Running = 1 To PoolBase.NumCorr
                PoolBase.PCTypeString(Running) = ValueFormatter.GetFormat(PoolBase.PCType(Running), PoolBase.ForG)
            Next Running

            ' The raw value is overwritten for 0–4, reversing 0–3 (0→3, 1→2, 2→1, 3→0) and keeping
            ' 4. Any other value keeps the raw integer.
            PoolBase.StdStartN = CInt(Parms(13).Opts(0))
            Select Case Parms(13).Opts(0)
                Case 0
                    PoolBase.StdStartN = 3
                Case 1
                    PoolBase.StdStartN = 2
                Case 2
                    PoolBase.StdStartN = 1
                Case 3
                    PoolBase.StdStartN = 0
                Case 4
                    PoolBase.StdStartN = 4
            End Select

            StdErrText = CStr(Parms(201).Opts(0))
            ' The text is parsed with MathHelper.ReadDouble, like the calls around it.
            PoolBase.StdErrStart = MathHelper.ReadDouble(StdErrText)

            '**********************limits options**********************
            PoolBase.PJ.MaxIts = CInt(MathHelper.ReadDouble(Parms(49).Opts(0)))       ' Maximum Iterations
            PoolBase.PJ.MaxCycles = CInt(MathHelper.ReadDouble(Parms(200).Opts(0)))
            PoolBase.PJ.[Stop] = MathHelper.ReadDouble(Parms(198).Opts(0))            ' Stop Value
            PoolBase.PJ.StdErrStart = PoolBase.StdErrStart

            PoolBase.CPStart = MathHelper.ReadDouble(Parms(253).Opts(0))
            PoolBase.TpStart = MathHelper.ReadDouble(Parms(254).Opts(0))

            ' PJFin holds the settings for the final pass. Mode and MaxSteps are fixed here, not
            ' read from the panel.
            PoolBase.PJFin.StartValue = 0
            PoolBase.PJFin.Mode = 1
            PoolBase.PJFin.MaxIts = CInt(MathHelper.ReadDouble(Parms(46).Opts(0)))
            PoolBase.PJFin.MaxSteps = 100
            PoolBase.PJFin.MaxCycles = CInt(MathHelper.ReadDouble(Parms(200).Opts(0)))
            PoolBase.PJFin.[Stop] = MathHelper.ReadDouble(Parms(198).Opts(0))
            PoolBase.PJFin.GradTol = MathHelper.ReadDouble(Parms(45).Opts(0))     'Final Gradient Tolerance
            PoolBase.PJFin.HessTol = MathHelper.ReadDouble(Parms(47).Opts(0))
            PoolBase.PJFin.MaxHits = MathHelper.ReadDouble(Parms(48).Opts(0))           'Max Hits

            ' StdStartN is 0 only when the panel cell held 3, and then the width is read from a
            ' different cell.
            If (PoolBase.StdStartN = 0) Then
                PoolBase.PJFin.Width = MathHelper.ReadDouble(Parms(53).Opts(0))
            Else
                PoolBase.PJFin.Width = MathHelper.ReadDouble(Parms(228).Opts(0))
            End If

            ' Max Iterations during the Cyclic Parameter Estimation procedure.
            PoolBase.ConMaxs = CInt(MathHelper.ReadDouble(Parms(199).Opts(0)))
            PoolBase.Limits.Prec = 0.000006 ' Precision

            PoolBase.CorrTransform = CInt(Math.Round(Parms(225).Opts(0)))
            PoolBase.ActGMLevel = CDbl(Parms(21).Opts(0))
            ' Both arrays are sized 0–2; later only index 1 of SubjIndex and index 0 of SubjNested
            ' are written.
            ReDim PoolBase.SubjIndex(2)
            ReDim PoolBase.SubjNested(2)

            '************** Get list of required variables that need to be input
            CellWriter.ReadVariables(Parms(2).Opts(0), 0, 0, PoolBase.MxM.NumNXVars, PoolBase.MxM.XVars)

            If (PoolBase.MxM.NumNXVars > 0) Then
                For i = 1 To PoolBase.MxM.NumNXVars
                    ' Each covariate starts from the general symbol in cell 224 and may be
                    ' overridden by one of six per-variable slots.
                    Symb = CStr(Parms(224).Opts(0))
                    For k = 1 To 6
                        ' The k-th 4-character field of a table string, converted with CInt, gives
                        ' the cell to inspect. For example, k = 3 takes characters 9–12.
                        jPos = CInt(Mid(StringTable.GetString(1144559), 1 + (k - 1) * 4, 4))
                        VarNo = SpecParser.ReadFirstValue(0, Parms(jPos).Opts(0))
                        ' The first slot whose variable number matches wins, and its companion
                        ' cell supplies the symbol.
                        If (VarNo = PoolBase.MxM.XVars(i).Var.VarNo) Then
                            kPos = CInt(Mid(StringTable.GetString(1144608), 1 + (k - 1) * 4, 4))
                            Symb = CStr(Parms(kPos).Opts(0))
                            Exit For
                        End If
                    Next k
                    ModelHelpers.SetCovariateText(Symb, PoolBase.MxM.XVars(i).MxM.COV)
                Next i
            End If

            CellWriter.ReadVariables(Parms(6).Opts(0), 0, 0, NumFound, FoundVars)
            If (NumFound > 0) Then
                ' A clone is stored, so later edits to FoundVars do not reach Tau. When nothing is
                ' found, Tau keeps its previous value.
                PoolBase.Tau = CType(FoundVars(1).Clone(), Factors.FactorType)
            End If

            CellWriter.ReadVariables(Parms(5).Opts(0), 0, 0, NumFound, FoundVars)
            If (NumFound > 0) Then
                PoolBase.Omega = CType(FoundVars(1).Clone(), Factors.FactorType)
            End If

            CellWriter.ReadVariables(Parms(1).Opts(0), 0, 0, NumFound, FoundVars)
            ' Exactly one variable is accepted; none leaves YFactor as it was, and more than one
            ' stops with an error.
            Select Case NumFound
                Case 1
                    PoolBase.YFactor = CType(FoundVars(1).Clone(), Factors.FactorType)
                Case 0
                Case Else
                    PoolBase.ErrMsg = StringTable.GetString(1131802)
                    Exit Sub
            End Select

            CellWriter.ReadVariables(Parms(11).Opts(0), 0, 0, NumFound, FoundVars)
            Select Case NumFound
                Case 1
                    PoolBase.SubjectVar = CType(FoundVars(1).Clone(), Factors.FactorType)
                Case 0
                Case Else
                    PoolBase.ErrMsg = StringTable.GetString(1131802)
                    Exit Sub
            End Select

            CellWriter.ReadVariables(Parms(20).Opts(0), 0, 0, NumFound, FoundVars)
            Select Case NumFound
                Case 1
                    PoolBase.Level2Var = CType(FoundVars(1).Clone(), Factors.FactorType)
                Case 0
                Case Else
                    PoolBase.ErrMsg = StringTable.GetString(1144657)
                    Exit Sub
            End Select

            PoolBase.MxM.NumVars = PoolBase.MxM.NumNXVars
            ReDim PoolBase.MxM.Mdl.Vars(PoolBase.MxM.NumVars)

            ' Covariates occupy Mdl.Vars(1..NumNXVars) and are marked Fixed = 1, which keeps them
            ' out of the covariance-variable lookups below.
            For i = 1 To PoolBase.MxM.NumNXVars
                PoolBase.MxM.XVars(i).Fixed = 1
                PoolBase.MxM.Mdl.Vars(i) = CType(PoolBase.MxM.XVars(i).Clone(), Factors.FactorType)
            Next i

            '   Class variables
            MinLevel = -1
            VarKind = 5
            SpecParser.BuildFactors(Parms(3).Opts(0), MinLevel, VarKind, NumClass, ClassVars)
            If (NumClass > 0) Then
                For i = 1 To NumClass
                    With ClassVars(i)
                        ' The general type and base cells give the defaults; a matching
                        ' per-variable slot below may replace them.
                        .MxM.Class_Item.C_Type = CInt(Parms(145).Opts(0))
                        .MxM.Class_Item.Base = Trim(CStr(Parms(14).Opts(0)))
                        For k = 1 To 6
                            jPos = CInt(Mid(StringTable.GetString(1144738), 1 + (k - 1) * 4, 4))   'connects to a position in the panel
                            VarNo = SpecParser.ReadFirstValue(0, Parms(jPos).Opts(0))
                            If (VarNo = ClassVars(i).Var.VarNo) Then
                                kPos = CInt(Mid(StringTable.GetString(1144787), 1 + (k - 1) * 4, 4))
                                BasePos = CInt(Mid(StringTable.GetString(1144836), 1 + (k - 1) * 4, 4))
                                .MxM.Class_Item.C_Type = CInt(Parms(kPos).Opts(0))
                                BaseStr = Trim(CStr(Parms(BasePos).Opts(0)))
                                ' An empty per-variable base keeps the general base.
                                If (Len(BaseStr) > 0) Then
                                    .MxM.Class_Item.Base = BaseStr
                                End If
                                ' Only type 7 goes on to read the two custom lists; any other
                                ' matched type ends the slot search here.
                                If (.MxM.Class_Item.C_Type <> 7) Then
                                    Exit For
                                End If
                                C1Pos = CInt(Mid(StringTable.GetString(1144885), 1 + (k - 1) * 4, 4))
                                C2Pos = CInt(Mid(StringTable.GetString(1144934), 1 + (k - 1) * 4, 4))
                                Cust1Str = Trim(CStr(Parms(C1Pos).Opts(0)))
                                Cust2Str = Trim(CStr(Parms(C2Pos).Opts(0)))
                                ' When only the second list is given, it is parsed into Cust1 and
                                ' NCust1, so a single list always lands in the first slot.
                                If (Len(Cust1Str) > 0 And Len(Cust2Str) > 0) Then
                                    .MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust1Str, .MxM.Class_Item.Cust1)
                                    .MxM.Class_Item.NCust2 = StringSplitter.ParseCustom(0, Cust2Str, .MxM.Class_Item.Cust2)
                                ElseIf (Len(Cust1Str) > 0) Then
                                    .MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust1Str, .MxM.Class_Item.Cust1)
                                ElseIf (Len(Cust2Str) > 0) Then
                                    .MxM.Class_Item.NCust1 = StringSplitter.ParseCustom(0, Cust2Str, .MxM.Class_Item.Cust1)
                                End If
                                Exit For
                            End If
                        Next k
                    End With
                Next i
            End If

            '   Subject variable
            SpecParser.BuildFactors(Parms(11).Opts(0), MinLevel, VarKind, NumSubj, SubjList)
            Select Case NumSubj
                Case 1
                Case 0
                    PoolBase.ErrMsg = StringTable.GetString(1144983)
                    Exit Sub
                Case Else
                    PoolBase.ErrMsg = StringTable.GetString(1145058)
                    Exit Sub
            End Select

            ' The class variables come first; the extra slot at the end holds the subject.
            PoolBase.MxM.NumCXVars = NumClass + NumSubjVars + 1
            ReDim PoolBase.MxM.CVars(PoolBase.MxM.NumCXVars)
            If (NumClass > 0) Then
                For i = 1 To NumClass
                    PoolBase.MxM.CVars(i) = CType(ClassVars(i).Clone(), Factors.FactorType)
                Next i
            End If
            If (NumSubjVars = 1) Then
                PoolBase.SubjectPos = PoolBase.MxM.NumCXVars - 1
                PoolBase.SubjIndex(1) = PoolBase.MxM.NumCXVars
                PoolBase.SubjNested(0) = 1
                SubjList(1).SubjectType = 1
                PoolBase.MxM.CVars(PoolBase.SubjectPos) = CType(SubjList(1).Clone(), Factors.FactorType)
                SubjVars(1).SubjectType = 2
                PoolBase.MxM.CVars(PoolBase.SubjIndex(1)) = CType(SubjVars(1).Clone(), Factors.FactorType)
            Else
                ' Example: with two class variables and no separate subject variables, NumCXVars =
                ' 3 and the subject sits at position 3.
                PoolBase.SubjectPos = PoolBase.MxM.NumCXVars
                PoolBase.SubjNested(0) = 0
                SubjList(1).SubjectType = 1
                PoolBase.MxM.CVars(PoolBase.SubjectPos) = CType(SubjList(1).Clone(), Factors.FactorType)
            End If

            '***** Variables in the model include the class variables
            PoolBase.MxM.NumVars = PoolBase.MxM.NumVars + PoolBase.MxM.NumCXVars
            ReDim Preserve PoolBase.MxM.Mdl.Vars(PoolBase.MxM.NumVars)
            For i = 1 To PoolBase.MxM.NumCXVars
                CellWriter.PrepareFactor(PoolBase.MxM.CVars(i))
                ' Fixed = 2 marks these entries as the ones the covariance and repeated lookups
                ' may match.
                PoolBase.MxM.CVars(i).Fixed = 2
                PoolBase.MxM.CVars(i).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                PoolBase.MxM.Mdl.Vars(i + PoolBase.MxM.NumNXVars) = CType(PoolBase.MxM.CVars(i).Clone(), Factors.FactorType)
            Next i
            PoolBase.MxM.Mdl.NumXVars = PoolBase.MxM.NumVars

            If (PoolBase.MxM.NumVars <= 0) Then
                PoolBase.ErrMsg = StringTable.GetString(1131891)
                Exit Sub
            End If

            '   Dependent variable
            CellWriter.ReadVariables(Parms(1).Opts(0), 0, 0, PoolBase.MxM.NumYVars, PoolBase.MxM.YVars)
            If (PoolBase.MxM.NumYVars > 0) Then
                PoolBase.MxM.NumYVars = 1
                PoolBase.MxM.NumVars = PoolBase.MxM.NumVars + 1
                ReDim Preserve PoolBase.MxM.Mdl.Vars(PoolBase.MxM.NumVars)
                PoolBase.MxM.Mdl.Vars(PoolBase.MxM.NumVars) = CType(PoolBase.MxM.YVars(1).Clone(), Factors.FactorType)
                PoolBase.MxM.YPos = PoolBase.MxM.NumVars
            Else
                PoolBase.ErrMsg = StringTable.GetString(1132010)
                Exit Sub
            End If

            '   Id / string label arrays
            ReDim PoolBase.MxM.Vt(PoolBase.MxM.NumVars)
            ReDim PoolBase.MxM.Mdl.VLab(PoolBase.MxM.NumVars)
            PoolBase.MxM.Mdl.VLab(0) = StringTable.GetString(387269)

            PoolBase.MxM.MaxColUsed = 0
            LabWidth = 0
            For i = 1 To PoolBase.MxM.NumVars
                ' LabWidth is passed to every FormatFactor call as a shared argument.
                PoolBase.MxM.Mdl.VLab(i) = ColumnWriter.FormatFactor(PoolBase.MxM.Mdl.Vars(i), LabWidth, 0)
                PoolBase.MxM.Vt(i) = CType(PoolBase.MxM.Mdl.Vars(i).Var.Clone(), DataTypes.ValueType)
                ' MaxColUsed ends as the largest column number among all model variables.
                If (PoolBase.MxM.MaxColUsed < PoolBase.MxM.Vt(i).VarNo) Then
                    PoolBase.MxM.MaxColUsed = PoolBase.MxM.Vt(i).VarNo
                End If
            Next i

            ' k stays at NumVars, so each earlier variable is compared with the dependent
            ' variable. The check catches the dependent column also appearing as a covariate,
            ' class or subject variable.
            For i = 1 To PoolBase.MxM.NumVars - 1   'Testing for duplicate variables
                k = PoolBase.MxM.NumVars
                If (PoolBase.MxM.Vt(k).VarNo = PoolBase.MxM.Vt(i).VarNo) Then
                    PoolBase.ErrMsg = StringTable.GetString(1132099) & PoolBase.MxM.Mdl.Vars(k).VarName & StringTable.GetString(1132144)
                    Exit Sub
                End If
            Next i

            CellWriter.ReadVariables(Parms(9).Opts(0), 0, 0, PoolBase.NumBlups, PoolBase.BlupVars)

            PoolBase.Eb.EType = CStr(Parms(8).Opts(0))
            PoolBase.Eb.EbV = CInt(Math.Round(Parms(17).Opts(0)))
            PoolBase.Eb.TypeCode = 99

            k = 0

            ' Each of the five expressions has a type cell (Pos1), a variable-list cell (Pos2) and
            ' a count cell (Pos3). Only expressions with a non-empty type are kept, and k packs
            ' them from slot 1.
            ReDim PoolBase.CovSpecs(5)
            ' Read restricted covariance info for each of the 5 different expressions
            For i = 1 To 5
                Select Case i
                    Case 1      'Tau Covariance
                        Pos1 = 175
                        Pos2 = 177
                        Pos3 = 176

                    Case 2
                        Pos1 = 178
                        Pos2 = 190
                        Pos3 = 179

                    Case 3
                        Pos1 = 181
                        Pos2 = 191
                        Pos3 = 182

                    Case 4
                        Pos1 = 184
                        Pos2 = 189
                        Pos3 = 185

                    Case Else   'Gamma covariance
                        Pos1 = 187
                        Pos2 = 192
                        Pos3 = 188

                End Select

                CovType = Trim(CStr(Parms(Pos1).Opts(0)))
                If (Len(CovType) > 0) Then
                    k = k + 1
                    With PoolBase.CovSpecs(k)
                        .EType = CovType
                        ' Every kept expression records the subject's column number; the dimension
                        ' check near the end compares against it.
                        .SubjectVar = SubjList(1).Var.VarNo
                        SpecParser.ParseIndexList(0, Parms(Pos2).Opts(0), ReportSettings.SheetColumnCount, NumIds, IdList, False, "")

                        If (NumIds >= 1) Then
                            .CovVar.Id = IdList(1)
                            Found = 0
                            ' Pos1 is reused as the loop counter once its cell has been read; the
                            ' Select resets it on the next pass.
                            For Pos1 = 1 To PoolBase.MxM.NumVars
                                ' A column number is turned into a position in Mdl.Vars, and only
                                ' class or subject entries qualify. Example: column 7 stored at
                                ' position 4 gives Id = 4.
                                If (.CovVar.Id = PoolBase.MxM.Mdl.Vars(Pos1).Var.VarNo AndAlso PoolBase.MxM.Mdl.Vars(Pos1).Fixed = 2) Then
                                    .CovVar.Id = Pos1
                                    .CovVar.Var = PoolBase.MxM.Mdl.Vars(Pos1)
                                    Found = 1
                                    Exit For
                                End If
                            Next Pos1
                            ' A listed variable that is not a class or subject variable stops
                            ' loading with Msg, not ErrMsg.
                            If (Found = 0) Then
                                PoolBase.Msg = CStr(Parms(Pos2).Opts(0) & StringTable.GetString(1145145))
                                Exit Sub
                            End If
                        Else
                            ' Id 0 means the expression has no grouping variable.
                            .CovVar.Id = 0
                        End If

                        .NumCov = CInt(Math.Round(Parms(Pos3).Opts(0)))
                        .TypeCode = 99
                    End With
                End If
            Next i
            ' Models and CovSpecs are trimmed to the number of expressions kept; Preserve keeps
            ' the first k entries.
            PoolBase.NumCovTypes = k
            ReDim Preserve PoolBase.Models(k)
            ReDim Preserve PoolBase.CovSpecs(k)

            ' Repeated (residual) patterns
            ReDim PoolBase.Repeated(5)
            k = 0
            For i = 1 To 5
                Select Case i
                    Case 1
                        Pos1 = 207
                        Pos2 = 208
                    Case 2
                        Pos1 = 209
                        Pos2 = 210
                    Case 3
                        Pos1 = 214
                        Pos2 = 215
                    Case 4
                        Pos1 = 218
                        Pos2 = 219
                    Case Else
                        Pos1 = 222
                        Pos2 = 223
                End Select

                ' A nonzero cell value both selects the pattern and gives its number.
                If CBool(Parms(Pos1).Opts(0)) Then
                    k = k + 1
                    SpecParser.ParseIndexList(0, Parms(Pos2).Opts(0), ReportSettings.SheetColumnCount, NumIds, IdList, False, "")
                    With PoolBase.Repeated(k)
                        PatternNo = CInt(Parms(Pos1).Opts(0))
                        ' Numbers 15–28 reuse the names of 1–14.
                        Select Case PatternNo
                            Case 1, 15
                                .PatternName = StringTable.GetString(863924)
                            Case 2, 16
                                .PatternName = StringTable.GetString(1145214)
                            Case 3, 17
                                .PatternName = StringTable.GetString(1145249)
                            Case 4, 18
                                .PatternName = StringTable.GetString(1145260)
                            Case 5, 19
                                .PatternName = StringTable.GetString(1145287)
                            Case 6, 20
                                .PatternName = StringTable.GetString(1145314)
                            Case 7, 21
                                .PatternName = StringTable.GetString(1145337)
                            Case 8, 22
                                .PatternName = StringTable.GetString(1145360)
                            Case 9, 23
                                .PatternName = StringTable.GetString(1145383)
                            Case 10, 24
                                .PatternName = StringTable.GetString(1145406)
                            Case 11, 25
                                .PatternName = StringTable.GetString(1145425)
                            Case 12, 26
                                .PatternName = StringTable.GetString(1145444)
                            Case 13, 27
                                .PatternName = StringTable.GetString(1145463)
                            Case 14, 28
                                .PatternName = StringTable.GetString(1145482)
                            Case Else
                                .PatternName = StringTable.GetString(43296)
                        End Select

                        Select Case PatternNo
                            ' The upper range marks a heterogeneous version of the same pattern.
                            ' Example: 17 gives pattern 3, flagged heterogeneous, with a suffix
                            ' added to its name.
                            Case 15 To 28
                                .Heterogeneous = 1
                                .PatternName = .PatternName & StringTable.GetString(1145507)
                                .Pattern = PatternNo - 14
                            Case Else
                                .Heterogeneous = 0
                                .Pattern = PatternNo
                        End Select

                        If (NumIds >= 1) Then
                            .GroupVar.Id = IdList(1)
                            Found = 0
                            ' This uses the same class-or-subject lookup as the covariance
                            ' expressions. Here the message on failure is only the cell text.
                            For Pos1 = 1 To PoolBase.MxM.NumVars
                                If (.GroupVar.Id = PoolBase.MxM.Mdl.Vars(Pos1).Var.VarNo AndAlso PoolBase.MxM.Mdl.Vars(Pos1).Fixed = 2) Then
                                    .GroupVar.Id = Pos1
                                    .GroupVar.Var = PoolBase.MxM.Mdl.Vars(Pos1)
                                    Found = 1
                                    Exit For
                                End If
                            Next Pos1
                            If (Found = 0) Then
                                PoolBase.Msg = CStr(Parms(Pos2).Opts(0))
                                Exit Sub
                            End If
                        Else
                            .GroupVar.Id = 0
                        End If
                    End With
                End If
            Next i

            ' At least one repeated pattern is required.
            If (k = 0) Then
                PoolBase.ErrMsg = StringTable.GetString(1132290)
                Exit Sub
            End If
            PoolBase.NumRepeated = k
            ReDim Preserve PoolBase.Repeated(k)

            ' MATRIX CONSTRAINTS
            ModelHelpers.ApplyFactor(PoolBase.Eb, PoolBase.MxM.NumVars, PoolBase.MxM.Mdl.Vars)
            If (Len(PoolBase.Eb.Msg) > 0) Then
                PoolBase.Msg = PoolBase.Eb.Msg
                Exit Sub
            End If

            For CovNo = 1 To PoolBase.NumCovTypes
                ModelHelpers.ApplyFactor(PoolBase.CovSpecs(CovNo), PoolBase.MxM.NumVars, PoolBase.MxM.Mdl.Vars)
                ' Every dimension of a covariance expression must list the subject variable among
                ' its entries. Found holds the dimension number when it does.
                For DimNo = 1 To PoolBase.CovSpecs(CovNo).ValDim
                    Found = 0
                    For BetNo = 1 To PoolBase.CovSpecs(CovNo).BetList(DimNo).NBet
                        If (PoolBase.CovSpecs(CovNo).BetList(DimNo).ToBet(BetNo).VarId = PoolBase.CovSpecs(CovNo).SubjectVar) Then
                            Found = DimNo
                            Exit For
                        End If
                    Next BetNo
                    If (Found = 0) Then
                        ' The error names the failing dimension and the expression type.
                        PoolBase.ErrMsg = StringTable.GetString(892678) & CStr(DimNo) & StringTable.GetString(1132389) & PoolBase.CovSpecs(CovNo).EType & StringTable.GetString(1132434)
                        Exit Sub
                    End If
                Next DimNo
                If (Len(PoolBase.CovSpecs(CovNo).Msg) > 0) Then
                    PoolBase.Msg = PoolBase.CovSpecs(CovNo).Msg
                    Exit Sub
                End If
            Next CovNo

            ' MLiteral also chooses between the two sigma-squared and likelihood formulas in
            ' ComputeLikelihood.
            PoolBase.MLiteral = CInt(Parms(12).Opts(0))
            If (PoolBase.MLiteral = 0) Then
                PoolBase.MethodName = StringTable.GetString(737141)
            Else
                PoolBase.MethodName = StringTable.GetString(1132515)
            End If
        End Sub

        ''' <summary>
        ''' G selects the permutation whose parameters are evaluated. The sentinel −1E20 marks an
        ''' invalid parameter set or a failed subject matrix, and −1E10 marks a negative quadratic
        ''' form or a bad determinant. EstimateStep compares likelihoods directly, so both sentinels
        ''' lose to any ordinary value.
        ''' </summary>
        Public Sub ComputeLikelihood(ByRef G As Integer, ByRef PoolBase As Analysis3.AnalysisData, ByRef P As FENBEFEN.PanelFrm)
            '  This sub computes the LogLikelihood.
            Dim Prec, Y As Double
            Dim i, j, m, k12, k As Integer
            Dim LnV, EVE, LogDet, LogPi As Double
            Dim Nx, NumElements, Wi, NumXs, NDF As Integer
            Dim values() As Double
            Dim row(), col() As Integer
            Dim SD(0) As Analysis3.MxM_SDataType

            ' If these values are true then we continue
            If (PoolBase.Perm(G).ROKay = 0) Then
                PoolBase.Perm(G).Likelihood = -1.0E+20
                Exit Sub
            End If
            If (PoolBase.Perm(G).GOkay = 0) Then
                PoolBase.Perm(G).Likelihood = -1.0E+20
                Exit Sub
            End If

            PoolBase.Perm(G).Likelihood = 0

            ' Compile components of the Likelihood Equation (Sigma^2 model)
            ModelHelpers.CompileComponents(G, PoolBase, P)

            '   Rewind the scratch file holding the subjects
            PoolBase.ScratchFile.Seek(0, IO.SeekOrigin.Begin)
            NumXs = PoolBase.XInfo.NumXs
            ' StdErrStart doubles as the precision passed to both matrix inversions.
            Prec = PoolBase.StdErrStart
            Dim IDM(,), L(,) As Double
            Dim LastY As Double
            Dim Trouble As Integer
            Dim Detvij As Double
            Dim Swp, Rank As Integer
            Dim XWi(,), XIW(,) As Double
            Dim Det As Double
            Dim XWY() As Double
            Dim E, E1 As Double

            With PoolBase.Perm(G)
                ' The accumulators are resized and zeroed, so nothing from an earlier evaluation
                ' leaks in.
                ReDim .XVX(NumXs, NumXs)
                ReDim .XVY(NumXs)
                .YVY = 0
                .LnV = 0
                Wi = 0
                ' LastY flips sign on each negative determinant; together with Trouble it rejects
                ' the whole evaluation after the loop.
                LastY = 1
                Trouble = 0
                .LikeTrouble = 0

                For i = 1 To PoolBase.NumSubject
                    PoolBase.ScratchFile.ReadRecord(SD(0))   'Reads the next subject from scratch file
                    Nx = PoolBase.Subjects(i).Ni
                    ' Wi totals the observations across subjects and acts as N in the
                    ' sigma-squared and likelihood formulas.
                    Wi = Wi + Nx

                    ' Construct Vi Matrices
                    BuildRandomPairs(G, i, NumElements, row, col, values, PoolBase, P)
                    BuildInformationMatrix(Nx, PoolBase.NumCovTypes, SD(0), .GR, IDM, NumElements, row, col, values)
                    ' The first three subjects' matrices are kept for display, but only when
                    ' NoConstant is 1.
                    If (i <= 3 AndAlso PoolBase.NoConstant = 1) Then
                        .NumSubjectVis = i
                        .Subject(i).Ni = Nx
                        CellFormatter.CopyMatrix(Nx, IDM, .Subject(i).VI)
                    End If

                    ' Invert Vi and get its determinant
                    MatrixPrinter.InvertAndGetRank(0, IDM, L, Nx, Detvij, Swp, Prec)
                    If (Detvij < 0) Then
                        LastY = -1 * LastY
                        Trouble = 1
                        .LikeTrouble = 1
                    End If
                    If (Swp > 0) Then
                        Trouble = 1
                        .LikeTrouble = 1
                        Exit For
                    End If
                    ' A zero determinant adds nothing to the log sum instead of calling Log on
                    ' zero.
                    If (Math.Abs(Detvij) > 0) Then
                        .LnV = .LnV + Math.Log(Math.Abs(Detvij))
                    End If

                    ' Construct XVX Matrix
                    MatrixPrinter.MultiplyMatrixVariant(1, Nx, NumXs, Nx, SD(0).Xi, L, XWi)
                    MatrixPrinter.MultiplyMatrixVariant(0, NumXs, Nx, NumXs, XWi, SD(0).Xi, XIW)
                    For m = 1 To NumXs
                        For j = 1 To NumXs
                            .XVX(j, m) = .XVX(j, m) + XIW(j, m)
                        Next j
                    Next m

                    '   Construct XVY Matrix
                    MatrixPrinter.MultiplyMatrixVector(0, NumXs, Nx, XWi, SD(0).Yi, XWY)
                    For j = 1 To NumXs
                        .XVY(j) = .XVY(j) + XWY(j)
                    Next j

                    '   Construct YVY element
                    E1 = 0
                    With SD(0)
                        ' The double loop forms Yi′·L·Yi. Example: with Nx = 2, Y = (1, 2) and L
                        ' the identity, it adds 5.
                        For k = 1 To Nx
                            For k12 = 1 To Nx
                                E1 += .Yi(k12) * L(k12, k) * .Yi(k)
                            Next k12
                        Next k
                    End With
                    .YVY = .YVY + E1
                Next i

                ' Any troubled subject makes the whole likelihood invalid.
                If (LastY < 0 Or Trouble = 1) Then
                    PoolBase.Perm(G).Likelihood = -1.0E+20
                    Exit Sub
                End If

                '  Find the inverse of XVX matrix and the betas
                MatrixPrinter.InvertAndGetRank(0, .XVX, .XvX1, NumXs, Det, Rank, Prec)
                MatrixPrinter.MultiplyMatrixVector(0, NumXs, NumXs, .XvX1, .XVY, .B)
                .NumB = NumXs

                E = 0
                For j = 1 To NumXs
                    E += .B(j) * .XVY(j)
                Next j

                '   Compute BVB
                Y = 0
                For j = 1 To NumXs
                    For m = 1 To NumXs
                        Y += .B(j) * .XVX(j, m) * .B(m)
                    Next m
                Next j

                ' EVE = YVY − 2·B′XVY + B′XVX·B, which equals (Y − XB)′V⁻¹(Y − XB) summed over
                ' subjects.
                .EVE = .YVY - E - E + Y
                NDF = NumXs - Rank

                '  Compute sigma^2
                If (PoolBase.MLiteral = 0) Then
                    ' Example: EVE = 50 and Wi = 25 give sigma squared = 2. With no observations,
                    ' sigma squared is set to 1.
                    If (Wi > 0) Then
                        .Sigma2 = .EVE / Wi
                    Else
                        .Sigma2 = 1
                    End If
                Else
                    ' Example: EVE = 50, Wi = 25 and NDF = 5 give 2.5. If Wi does not exceed NDF,
                    ' sigma squared is set to 1.
                    If (Wi > NDF) Then
                        .Sigma2 = .EVE / (Wi - NDF)
                    Else
                        .Sigma2 = 1
                    End If
                End If

                '  Compute Likelihood
                If (PoolBase.MLiteral = 0) Then
                    If (.EVE < 0) Then
                        .Likelihood = -1.0E+10
                    Else
                        LnV = .LnV
                        EVE = .EVE
                        ' The constant is 2π. Example: LnV = 10, EVE = 25 and Wi = 25 give 10 + 25
                        ' + 25 × 1.8379 ≈ 80.95, so the likelihood is about −40.47.
                        .Likelihood = LnV + EVE + Wi * Math.Log(6.28318530717958)
                        .Likelihood = -.Likelihood / 2
                    End If
                Else
                    ' This formula also adds log Det of XVX and scales the 2π term by Wi − NDF. A
                    ' non-positive Det would make the log undefined, so it gets the sentinel.
                    If (Det <= 0 Or .EVE < 0 Or .YVY < 0) Then
                        .Likelihood = -1.0E+10
                    Else
                        LnV = .LnV
                        EVE = .EVE
                        LogDet = Math.Log(Det)
                        LogPi = (Wi - NDF) * Math.Log(6.28318530717958)
                        .Likelihood = LnV + EVE + LogDet + LogPi
                        .Likelihood = -.Likelihood / 2
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Level1 is the permutation index and G the subject index. Only pairs with column ≥ row in
        ''' the same variance subgroup (ZIRP) and a nonzero RMat value become triplets, so
        ''' NumElements can be 0. Example: Ni = 3 in one subgroup yields at most six triplets,
        ''' (1,1), (1,2), (1,3), (2,2), (2,3) and (3,3).
        ''' </summary>
        Public Sub BuildRandomPairs(ByRef Level1 As Integer, ByRef G As Integer, ByRef NumElements As Integer, ByRef row() As Integer, ByRef col() As Integer, ByRef values() As Double, ByRef PoolBase As Analysis3.AnalysisData, ByRef P As FENBEFEN.PanelFrm)
            '  Creates an element by element description of the covariance structure
            Dim N2, Ni, jjv, mmv As Integer
            Dim C As Double
            Dim j, m, jj, mm As Integer

            With PoolBase.Subjects(G)
                Ni = .Ni
                N2 = Ni * Ni
                ' The arrays are sized for the Ni² worst case, although at most Ni(Ni+1)/2 entries
                ' are filled.
                ReDim row(N2), col(N2), values(N2)
                NumElements = 0

                For j = 1 To Ni
                    'Find j's location
                    jj = .Vars(j)
                    'Get j's variance subgroup information
                    jjv = .ZIRP(j)

                    For m = j To Ni
                        'Find m's location
                        mm = .Vars(m)
                        'Get m's variance subgroup information
                        mmv = .ZIRP(m)

                        '  If j and m are in the same variance group then get R value
                        If (jjv = mmv) Then
                            ' Vars maps the observation to its row and column in the subgroup's R
                            ' matrix, so RMat is indexed by position, not by observation number.
                            C = PoolBase.Perm(Level1).Perm(jjv).RMat(jj, mm)
                            If (C <> 0) Then
                                NumElements = NumElements + 1
                                row(NumElements) = j
                                col(NumElements) = m
                                values(NumElements) = C
                            End If
                        End If
                    Next m
                Next j
            End With
        End Sub

        ''' <summary>
        ''' j selects the task and k the permutation. Case 0 copies the Tau column into T and raises
        ''' both okay flags. Case 1 rewrites the Omega column with the current parameters. Case 2
        ''' stores the parameters in Components(g).B for EstimateStep.
        ''' </summary>
        Public Sub FillSubjectValues(ByRef j As Integer, ByRef k As Integer, ByRef PoolBase As Analysis3.AnalysisData)
            '   Fills the subject values (0), the Omega column (1) or the parameter values (2)
            Dim x As Double
            Dim i, Q, n, b, h, d, a, g, y As Integer
            Dim Missing As Double

            Select Case j
                Case 0
                    If (PoolBase.Tau.Var.VarNo > 0) Then
                        d = CellWriter.GetCount()
                        a = CellWriter.CountObservations(PoolBase.Tau.Var.VarNo, d)
                        ' The Tau column must hold exactly one value per parameter; otherwise
                        ' loading stops with an error and the flags are left alone.
                        If (a <> PoolBase.Ni) Then
                            PoolBase.ErrMsg = StringTable.GetString(1145554)
                            Exit Sub
                        End If
                        ReDim PoolBase.Perm(k).T(PoolBase.Ni)

                        For g = 1 To PoolBase.Ni
                            PoolBase.Tau.Var.Row = g
                            x = CDbl(CellWriter.GetValue(PoolBase.Tau.Var))
                            ' The missing-value marker becomes 0, so an empty cell starts that
                            ' parameter at zero.
                            If (x = -1.7E+308) Then 'changes missing value to a zero
                                x = 0
                            End If
                            PoolBase.Perm(k).T(g) = x
                        Next g
                        PoolBase.Perm(k).ROKay = 1
                        PoolBase.Perm(k).GOkay = 1
                    End If

                Case 1
                    If (PoolBase.Omega.Var.VarNo > 0) Then
                        d = CellWriter.GetCount()
                        a = CellWriter.CountObservations(PoolBase.Omega.Var.VarNo, d)
                        ' The whole column is first overwritten with the missing marker, so rows
                        ' beyond Ni do not keep stale numbers.
                        For y = 1 To a
                            Missing = -1.7E+308
                            CellWriter.WriteNumber(Missing, y, PoolBase.Omega.Var.VarNo)
                        Next y
                        For g = 1 To PoolBase.Ni
                            With PoolBase.Components(g)
                                y = .ZIRP
                                b = .ZIRG
                                h = .JNZIR
                                i = .INZIR
                                Q = .JNGIR
                                n = .IZIR
                                ' INZIR = 0 selects a G parameter, and any other value an R
                                ' parameter; ZIRP and ZIRG pick the structure and group, and JNZIR
                                ' the element.
                                If (i = 0) Then
                                    If (Q = 1) Then
                                        x = PoolBase.Perm(k).GR(y).Grp(b).ParmG(h)
                                        ' In this case, only G elements with JNGIR = 1 pass
                                        ' through TransformValue with code 2. The others are
                                        ' written as stored.
                                        x = ModelHelpers.TransformValue(2, 0, x)
                                    Else
                                        x = PoolBase.Perm(k).GR(y).Grp(b).ParmG(h)
                                    End If
                                Else
                                    If (Q = 1) Then
                                        x = PoolBase.Perm(k).ParmR(y).Grp(b).Diag(h)
                                        x = ModelHelpers.TransformValue(2, 0, x)
                                    Else
                                        x = PoolBase.Perm(k).ParmR(y).Grp(b).Corr(h)
                                        ' R correlations use the transform code read from the
                                        ' panel in LoadModelSpec, while R diagonals use code 2.
                                        x = ModelHelpers.TransformValue(PoolBase.CorrTransform, 0, x)
                                    End If
                                End If
                            End With
                            CellWriter.WriteNumber(x, g, PoolBase.Omega.Var.VarNo)
                        Next g
                    End If

                ' This uses the same mapping as case 1, but the result goes into Components(g).B
                ' instead of a sheet column.
                Case 2  '  Sets Gamma
                    For g = 1 To PoolBase.Ni
                        With PoolBase.Components(g)
                            y = .ZIRP
                            b = .ZIRG
                            h = .JNZIR
                            i = .INZIR
                            Q = .JNGIR
                            n = .IZIR
                            If (i = 0) Then
                                x = PoolBase.Perm(k).GR(y).Grp(b).ParmG(h)
                                If (Q = 1) Then
                                    x = ModelHelpers.TransformValue(2, 0, x)
                                End If
                            Else
                                If (Q = 1) Then
                                    x = PoolBase.Perm(k).ParmR(y).Grp(b).Diag(h)
                                    x = ModelHelpers.TransformValue(2, 0, x)
                                Else
                                    x = PoolBase.Perm(k).ParmR(y).Grp(b).Corr(h)
                                    x = ModelHelpers.TransformValue(PoolBase.CorrTransform, 0, x)
                                End If
                            End If
                        End With
                        PoolBase.Components(g).B = x
                    Next g
            End Select
        End Sub

    End Module
End Namespace
