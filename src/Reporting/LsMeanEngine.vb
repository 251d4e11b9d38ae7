' Computes least-squares means, standard errors, confidence limits and t tests for each term of a
' fitted regression model, along with adjusted pairwise differences and differences from a control
' level. ComputeLsMeans drives the flow. It sets covariate values, either fixed or averaged over
' the used rows, marks which variables appear in the model and counts rows per level combination.
' It then calls BuildContrastMatrices, ComputeEstimatesForRows, ComparePairwise and
' CompareToControl for each term. BuildDesignRow turns one level combination into a design vector
' Xd, and ComputeMeanEstimate turns any Xd into an estimate from the model's Beta values.
' BuildTermLevels must run first to fill the XDescr level lists, and the value -1.7E308 marks
' missing inputs and unavailable results throughout.
Namespace Reporting
    Module LsMeanEngine

        ''' <summary>
        ''' Results are written into MLDF: XValue, the used-variable indicator arrays and their
        ''' counts, the row count of each contrast, and, through the helper calls, each term's LS
        ''' means and difference tables. MLDF.XDescr must already hold the comparison sets, as
        ''' BuildTermLevels produces them. MLDF.ColIndex must have an entry for every continuous
        ''' x-variable from 1 to NumNXVars.
        ''' </summary>
        Friend Sub ComputeLsMeans(ByRef MLDF As CategoryModels.Section, ByRef IAS As BootSettings.MRType)
            ' All later reads, and the ReDim of each CI array, go through MLModel, the object
            ' returned by IAS.Clone(), not through IAS directly.
            Dim MLModel As BootSettings.MRType = IAS.Clone()
            Dim ExtVarCnt As Integer
            Dim Stat As Boolean
            Dim MDLVFnd As Boolean
            Dim NumConVars As Integer

            ' Arrays in this module are used from index 1; ReDim also allocates element 0, which
            ' these loops never touch.
            ReDim MLDF.XValue((MLModel.NumNXVars))

            'Fill XValue array. XValue array contains the x-variables and stores the values
            'of the x-variables that will be used to compute the LS means
            For XVarCnt As Integer = 1 To MLModel.NumNXVars
                ' A ColIndex entry other than the -1.7E308 marker is a covariate value fixed by
                ' the caller and is copied in as is. Marker entries keep the 0 left by the ReDim
                ' and are turned into the data mean below.
                If MLDF.ColIndex(XVarCnt) <> -1.7000000000000000000000000000000000000000000E308 Then
                    MLDF.XValue(XVarCnt) = CDbl(MLDF.ColIndex(XVarCnt))
                End If
            Next

            ReDim MLDF.LineSerYValueIndicator((MLModel.NumNXVars))
            'MLDF.Numx_0_MdlxUsed counts the x-variables that are used in the Mdl
            MLDF.Numx_0_MdlxUsed = 0
            ' For each continuous x-variable, scan every term's variable list for its VarNo. The
            ' inner Exit For together with the MDLVFnd test leaves both loops at the first match,
            ' so a variable used in several terms is counted once.
            For XVarCnt As Integer = 1 To MLModel.NumNXVars
                MDLVFnd = False
                For TermCnt As Integer = 1 To MLModel.Mdl.NumXs
                    For VarCnt As Integer = 1 To MLModel.Mdl.df(TermCnt).NumVars
                        ' Matching is by VarNo: the term's VarId is first mapped through Mdl.Vars
                        ' and then compared with the x-variable's own VarNo.
                        If MLModel.Mdl.Vars(XVarCnt).Var.VarNo = MLModel.Mdl.Vars(MLModel.Mdl.df(TermCnt).VarId(VarCnt)).Var.VarNo Then
                            MDLVFnd = True
                            Exit For
                        End If
                    Next
                    If MDLVFnd Then
                        Exit For
                    End If
                Next
                ' The flag is True when the variable occurs in at least one term. For example,
                ' with terms A and A*B and B continuous, B is flagged even though it appears only
                ' inside the interaction.
                MLDF.LineSerYValueIndicator(XVarCnt) = MDLVFnd
                If MDLVFnd Then
                    MLDF.Numx_0_MdlxUsed = MLDF.Numx_0_MdlxUsed + 1
                End If
            Next

            ReDim MLDF.CBYValueIndicator((MLModel.NumCXVars))
            'MLDF.NumCX_0_MdlxUsed counts the c-variables that are used in the Mdl
            MLDF.NumCX_0_MdlxUsed = 0
            For CVarCnt As Integer = 1 To MLModel.NumCXVars
                ' Categorical variables follow the continuous ones in Mdl.Vars, so categorical
                ' variable k sits at k + NumNXVars. With 2 continuous and 3 categorical variables,
                ' CVarCnt 3 maps to Mdl.Vars(5).
                ExtVarCnt = CVarCnt + MLModel.NumNXVars
                MDLVFnd = False
                For TermCnt As Integer = 1 To MLModel.Mdl.NumXs
                    For VarCnt As Integer = 1 To MLModel.Mdl.df(TermCnt).NumVars
                        If MLModel.Mdl.Vars(ExtVarCnt).Var.VarNo = MLModel.Mdl.Vars(MLModel.Mdl.df(TermCnt).VarId(VarCnt)).Var.VarNo Then
                            MDLVFnd = True
                            Exit For
                        End If
                    Next
                    If MDLVFnd Then
                        Exit For
                    End If
                Next
                MLDF.CBYValueIndicator(CVarCnt) = MDLVFnd
                If MDLVFnd Then
                    MLDF.NumCX_0_MdlxUsed = MLDF.NumCX_0_MdlxUsed + 1
                End If
            Next

            ' Gives every categorical variable a fresh CI array before the row loop.
            ' AddUniqueObject receives CI(1) for each data row, and the level match further down
            ' reads CI(1) back.
            For NumConVars = 1 To MLModel.NumCXVars
                ExtVarCnt = NumConVars + MLModel.NumNXVars
                ReDim MLModel.Mdl.Vars(ExtVarCnt).CI(1)
            Next

            'Compute the XValue at their mean value.
            For i1 As Integer = 1 To MLModel.NumRows.Used
                ' After ReadRecord, this row's values are read from XObs by variable number, both
                ' for the covariate sums and for the level lookups.
                CellWriter.ReadRecord(MLModel.A.Row(i1), MLModel.NumVars, MLModel.Vt, MLModel.XObs, 0)
                For XVarCnt As Integer = 1 To MLModel.NumNXVars
                    ' Only columns holding the marker accumulate a sum; columns fixed by the
                    ' caller keep their value.
                    If Not MLDF.ColIndex(XVarCnt) <> -1.7000000000000000000000000000000000000000000E308 Then
                        MLDF.XValue(XVarCnt) = MLDF.XValue(XVarCnt) + MLModel.XObs(MLModel.XVars(XVarCnt).Var.VarNo)
                    End If
                Next

                For NumConVars = 1 To MLModel.NumCXVars
                    ExtVarCnt = NumConVars + MLModel.NumNXVars
                    ' Looks up this row's value of the categorical variable in the level list
                    ' Cat(NumConVars).C. The result left in CI(1) is what the contrast match
                    ' compares with ContrastCoeff.
                    LogLinearModelHelpers.AddUniqueObject(MLModel.XObs(MLModel.Mdl.Vars(ExtVarCnt).Var.VarNo),
                                            MLModel.Mdl.Vars(ExtVarCnt).Var.DataType, MLModel.Mdl.Cat(NumConVars).NumC,
                                            MLModel.Mdl.Cat(NumConVars).C, MLModel.Mdl.Vars(ExtVarCnt).CI(1))
                Next
                ' Counts the data rows that fall in each contrast of every term. A Blank term
                ' counts every row. A main effect or interaction counts a row only when all LenCI
                ' of its variables match.
                For q As Integer = 1 To MLDF.NumXCoeff
                    Select Case MLDF.XDescr(q).TermCase
                        Case CategoryModels.CellKind.Blank
                            For c As Integer = 1 To MLDF.XDescr(q).NumContrast
                                MLDF.XDescr(q).Contrast(c).NumRowsMdlxUsed += 1
                            Next

                        Case CategoryModels.CellKind.MainEffect, CategoryModels.CellKind.Interaction
                            For c As Integer = 1 To MLDF.XDescr(q).NumContrast
                                Stat = True
                                For l As Integer = 1 To MLDF.XDescr(q).LenCI
                                    ' The row fails at the first variable whose CI(1) differs from
                                    ' ContrastCoeff(l). For example, with an A*B contrast whose
                                    ' coefficients are (2,1), a row with A at 2 and B at 3 fails
                                    ' at l = 2 and is not counted.
                                    If MLDF.XDescr(q).Contrast(c).ContrastCoeff(l) <> MLModel.Mdl.Vars(MLDF.XDescr(q).VarId(l)).CI(1) Then
                                        Stat = False
                                        Exit For
                                    End If
                                Next
                                If Stat = True Then
                                    MLDF.XDescr(q).Contrast(c).NumRowsMdlxUsed += 1
                                End If
                            Next

                    End Select
                Next
            Next


            ' Divides each accumulated sum by NumRows.Used to get the mean; values 2, 4 and 9 over
            ' 3 rows give 5. This runs only after every row has been summed, and it relies on
            ' NumRows.Used being above 0.
            For XVarCnt As Integer = 1 To MLModel.NumNXVars
                If Not MLDF.ColIndex(XVarCnt) <> -1.7000000000000000000000000000000000000000000E308 Then
                    MLDF.XValue(XVarCnt) = MLDF.XValue(XVarCnt) / MLModel.NumRows.Used
                End If
            Next

            'Build the contrast matrices and compute the LS means and the comparisons of each term.
            For q As Integer = 1 To MLDF.NumXCoeff
                ' Contrast tables are rebuilt for each term, because the rows of a variable depend
                ' on whether that variable belongs to the current term.
                BuildContrastMatrices(MLModel.NumNXVars, MLModel.NumCXVars, MLModel.Mdl, MLDF.XDescr(q))

                ' LS means for every level combination are computed first. The comparison routines
                ' then build their own design rows in clones of the same comparison set.
                ComputeEstimatesForRows(MLDF.XDescr(q), MLDF.XValue, MLModel)

                ComparePairwise(MLDF.ShowPairwise, MLDF.PairwiseMethod, MLDF.PairwiseMaxVars, _
                                  MLDF.XDescr(q), MLDF.XValue, MLModel)

                CompareToControl(MLDF.ShowControl, MLDF.ControlMethod, MLDF.ControlAltHypo, _
                                 MLDF.XDescr(q), MLDF.XValue, MLModel)
            Next

        End Sub

        ''' <summary>
        ''' The estimate is Beta(0) when IsSpline is True, plus Xd(j)*Beta(j) over the NAX indices
        ''' listed in MLModel.i. Its variance factor is a quadratic form over the same indices, and
        ''' SE is the square root of MSE times that factor. DenDF, limits, T and a two-sided p-value
        ''' are then stored in LSM.
        ''' </summary>
        Friend Sub ComputeMeanEstimate(ByRef CXY As PoissonModels.MLObsType, _
                                ByRef LSM As CategoryModels.LSMeanType, _
                                ByRef MLModel As BootSettings.MRType, _
                                Optional ByVal IsSpline As Boolean = True, _
                                Optional ByVal IsCallerCXY As Boolean = False)

            Dim CovCont As Double = 0.0#
            Dim Cont1 As Double
            Dim Cont2 As Double
            Dim indx1 As Integer
            Dim indx2 As Integer
            Dim MSEPredVal As Double

            ' IsSpline includes the intercept. Differences pass False because subtracting two
            ' design rows leaves no intercept to add.
            If IsSpline = True Then
                LSM.Mean = MLModel.Mat.Beta(0)
            Else
                LSM.Mean = 0
            End If
            For u1 As Integer = 1 To MLModel.NAX
                indx1 = MLModel.i(u1)
                LSM.Mean = LSM.Mean + CXY.Xd(indx1) * MLModel.Mat.Beta(indx1)
                If IsSpline = True Then
                    ' With the intercept, each Xd value is centred on Mat.Mean before it enters
                    ' the quadratic form, and 1/SumWeights is added to the total afterwards.
                    Cont1 = CXY.Xd(indx1) - MLModel.Mat.Mean(indx1)
                    For u2 As Integer = 1 To MLModel.NAX
                        indx2 = MLModel.i(u2)
                        Cont2 = (CXY.Xd(indx2) - MLModel.Mat.Mean(indx2)) * MLModel.Mat.C(MLModel.IR(indx1, indx2), MLModel.IC(indx1, indx2))
                        CovCont = CovCont + Cont1 * Cont2
                    Next
                Else
                    ' Without the intercept, the raw Xd values enter the quadratic form, which
                    ' suits difference vectors.
                    Cont1 = CXY.Xd(indx1)
                    For u2 As Integer = 1 To MLModel.NAX
                        indx2 = MLModel.i(u2)
                        Cont2 = CXY.Xd(indx2) * MLModel.Mat.C(MLModel.IR(indx1, indx2), MLModel.IC(indx1, indx2))
                        CovCont = CovCont + Cont1 * Cont2
                    Next

                End If
            Next

            If IsSpline = True Then
                CovCont = CovCont + (1 / MLModel.SumWeights)
            End If

            ' A positive Weight scales the variance factor. ComputeConfidenceLimits sets Weight to
            ' 0, so its estimates skip this step.
            If CXY.Weight > 0 Then
                CovCont = CovCont * CXY.Weight
            End If
            ' IsCallerCXY adds 1 to the factor, as for predicting a single new observation. With
            ' MSE 4 and a factor of 0.25, SE is 1 without the added term and about 2.24 with it.
            If IsCallerCXY = True Then
                MSEPredVal = MLModel.MSE * (CovCont + 1)
            Else
                MSEPredVal = MLModel.MSE * CovCont
            End If
            ' A negative variance product gets the marker instead of a square root.
            If MSEPredVal >= 0 Then
                LSM.SE = Math.Sqrt(MSEPredVal)
            Else
                LSM.SE = -1.7000000000000000000000000000000000000000000E308
            End If

            LSM.DenDF = MLModel.DF
            ' Limits and tests are formed only for a positive SE, so a zero SE and a marker SE
            ' both give marker limits, T and ProbLevel. The p-value adds both Student t tails with
            ' DenDF degrees of freedom; for T = 2.1 it is TCdf(-2.1) + 1 - TCdf(2.1).
            If LSM.SE > 0 Then
                LSM.UCL = LSM.Mean + MLModel.TTValue * LSM.SE
                LSM.LCL = LSM.Mean - MLModel.TTValue * LSM.SE
                LSM.T = LSM.Mean / LSM.SE
                LSM.ProbLevel = NormalDistribution.TCdf(-Math.Abs(LSM.T), LSM.DenDF) + (1 - NormalDistribution.TCdf(Math.Abs(LSM.T), LSM.DenDF))
            Else
                LSM.UCL = -1.7000000000000000000000000000000000000000000E308
                LSM.LCL = -1.7000000000000000000000000000000000000000000E308
                LSM.T = -1.7000000000000000000000000000000000000000000E308
                LSM.ProbLevel = -1.7000000000000000000000000000000000000000000E308
            End If

        End Sub

        ''' <summary>
        ''' For each level combination of one term, builds the design row in XDesc and evaluates it
        ''' with the intercept and without the prediction term. The result is stored in that
        ''' contrast's LSMean.
        ''' </summary>
        Friend Sub ComputeEstimatesForRows(ByRef XDesc As CategoryModels.ComparisonSet, _
                                           ByRef XValue() As Double, ByRef MLModel As BootSettings.MRType)

            For i As Integer = 1 To XDesc.NumContrast
                BuildDesignRow(i, XDesc, XValue, MLModel)
                Call ComputeMeanEstimate(XDesc.Contrast(i).DesignColumns, XDesc.Contrast(i).LSMean, MLModel, True, False)
            Next

        End Sub


        ''' <summary>
        ''' Fills MC.LSDiff with the difference for every unordered pair of levels and then adjusts
        ''' the p-value and limits of each difference by MCType. This runs only for non-Blank terms
        ''' with a nonzero ShowDiff and at most MaxLenCI variables.
        ''' </summary>
        Friend Sub ComparePairwise(ByVal ShowDiff As Integer, ByVal MCType As CategoryModels.AdjustmentMethod, _
                                   ByVal MaxLenCI As Integer, ByRef MC As CategoryModels.ComparisonSet, _
                                   ByRef XValue() As Double, ByRef MLModel As BootSettings.MRType)

            Dim d As Integer
            Dim s1 As Integer

            ' ShowDiff is an Integer, so And works bitwise on the -1/0 values of the Boolean
            ' tests, and any nonzero ShowDiff enables the block.
            If MC.TermCase <> CategoryModels.CellKind.Blank And ShowDiff And MC.LenCI <= MaxLenCI Then
                ' There are n(n-1)/2 pairs; 4 levels give 6 differences, stored in LSDiff from
                ' index 1.
                MC.NLSDiff = CInt((MC.NumContrast * (MC.NumContrast - 1)) / 2)
                ReDim MC.LSDiff(MC.NLSDiff)

                ' The design rows for the first and second member of each pair are built in
                ' NXDescD and NXDescD2 respectively, not in MC.
                Dim NXDescD As CategoryModels.ComparisonSet = MC.Clone()
                Dim NXDescD2 As CategoryModels.ComparisonSet = MC.Clone()

                ' s1 walks the pairs in the order (1,2), (1,3) … (1,n), (2,3) and so on. With n =
                ' 3 that is (1,2), (1,3), (2,3), three entries, matching NLSDiff.
                s1 = 0
                For d = 1 To MC.NumContrast - 1
                    BuildDesignRow(d, NXDescD, XValue, MLModel)

                    For d1 As Integer = d + 1 To MC.NumContrast

                        s1 = s1 + 1
                        BuildDesignRow(d1, NXDescD2, XValue, MLModel)

                        With MC.LSDiff(s1)
                            ' The difference starts as a clone of the first row's Xd, so it has
                            ' the same bounds. Each element from 1 upward then becomes first minus
                            ' second, while element 0 keeps the first row's value.
                            .DesignColumns.Xd = CType(NXDescD.Contrast(d).DesignColumns.Xd.Clone(), Double())
                            For n As Integer = 1 To NXDescD.Contrast(d).DesignColumns.Xd.GetUpperBound(0)
                                .DesignColumns.Xd(n) = (NXDescD.Contrast(d).DesignColumns.Xd(n) - NXDescD2.Contrast(d1).DesignColumns.Xd(n))
                            Next

                            .Unadjusted.Label = NXDescD.Contrast(d).LSMean.Label & StringTable.GetString(1743) & NXDescD2.Contrast(d1).LSMean.Label

                            ' The difference is evaluated without the intercept and without the
                            ' prediction term, which gives the unadjusted two-sided t test.
                            Call ComputeMeanEstimate(.DesignColumns, .Unadjusted, MLModel, False, False)
                        End With

                        ' Adjusted begins as a copy of Unadjusted. It is overwritten only when
                        ' there is more than one pair and T is not the marker; otherwise the
                        ' adjusted values equal the unadjusted ones.
                        MC.LSDiff(s1).Adjusted = MC.LSDiff(s1).Unadjusted.Clone()

                        With MC.LSDiff(s1)
                            If MC.NLSDiff > 1 Then
                                If Not .Adjusted.T = -1.7000000000000000000000000000000000000000000E308 Then
                                    Select Case MCType
                                        Case CategoryModels.AdjustmentMethod.Standard
                                            ' Standard leaves the copied values as they are and
                                            ' goes on to the next pair.
                                            Continue For
                                        ' Tukey-Kramer uses the studentized range of NumContrast
                                        ' means, with |T|*sqrt(2) as the range statistic. T is
                                        ' then replaced by the range quantile at ConfLevel divided
                                        ' by sqrt(2), so after this case T holds the critical
                                        ' value and no longer the observed statistic.
                                        Case CategoryModels.AdjustmentMethod.TukeyKramer
                                            'Tukey-Kramer probabilities
                                            .Adjusted.ProbLevel = NormalDistribution.RangeUpperTailProbability(Math.Abs(.Adjusted.T) * Math.Sqrt(2), MC.NumContrast, .Adjusted.DenDF)
                                            'Tukey-Kramer critical value
                                            .Adjusted.T = NormalDistribution.RangeQuantile(MLModel.ConfLevel, MC.NumContrast, .Adjusted.DenDF) / Math.Sqrt(2)
                                            'Tukey-Kramer LCL and UCL
                                            .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                            .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                        ' Scheffe refers T^2/(k-1) to F with k-1 and DenDF degrees
                                        ' of freedom, where k is NumContrast; with k = 4 and T = 3
                                        ' the F statistic is 3. The critical value is sqrt((k-1)
                                        ' times the F quantile).
                                        Case CategoryModels.AdjustmentMethod.Scheffe
                                            'Scheffe probabilities
                                            .Adjusted.ProbLevel = 1 - NormalDistribution.FCdf((.Adjusted.T ^ 2) / (MC.NumContrast - 1), MC.NumContrast - 1, .Adjusted.DenDF)
                                            'Scheffe critical value
                                            .Adjusted.T = Math.Sqrt((MC.NumContrast - 1) * Math.Abs(NormalDistribution.FQuantile(MLModel.ConfLevel, (MC.NumContrast - 1), .Adjusted.DenDF)))
                                            'Scheffe LCL and UCL
                                            .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                            .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                        ' Bonferroni multiplies p by the number of pairs, capped
                                        ' at 1, and splits 1 - ConfLevel over 2*NLSDiff tails.
                                        ' With 6 pairs and ConfLevel 0.95, the t quantile is taken
                                        ' at about 0.00417. That quantile is negative, so the
                                        ' limits use its absolute value.
                                        Case CategoryModels.AdjustmentMethod.Bonferroni
                                            'Bonferroni probabilities
                                            .Adjusted.ProbLevel = Math.Min(.Adjusted.ProbLevel * MC.NLSDiff, 1)
                                            'Bonferroni critical value
                                            .Adjusted.T = NormalDistribution.TQuantile((1 - MLModel.ConfLevel) / 2 / MC.NLSDiff, .Adjusted.DenDF)
                                            'Bonferroni LCL and UCL
                                            .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                            .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                        ' Sidak uses 1-(1-p)^m for m pairs; p = 0.01 and m = 3
                                        ' give about 0.0297. The per-comparison tail comes from 1
                                        ' - ConfLevel^(1/m), halved for two sides.
                                        Case CategoryModels.AdjustmentMethod.Sidak
                                            'Sidak probabilities
                                            .Adjusted.ProbLevel = 1 - Math.Pow(1 - .Adjusted.ProbLevel, MC.NLSDiff)
                                            'Sidak critical value
                                            .Adjusted.T = NormalDistribution.TQuantile((1 - Math.Pow(MLModel.ConfLevel, 1 / MC.NLSDiff)) / 2, .Adjusted.DenDF)
                                            'Sidak LCL and UCL
                                            .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                            .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                    End Select
                                End If
                            End If
                        End With
                    Next
                Next
            End If
        End Sub


        ''' <summary>
        ''' Fills MC.CtrlDiff with each non-control level minus the control level, for main-effect
        ''' terms only. It applies the one- or two-sided test chosen by AltHypoth and then the
        ''' adjustment chosen by MCType.
        ''' </summary>
        Friend Sub CompareToControl(ByVal ShowDiff As Integer, ByVal MCType As CategoryModels.BlockKind, _
                                    ByVal AltHypoth As FENBEFEN.Enums._AlternativeHypo, _
                                    ByRef MC As CategoryModels.ComparisonSet, _
                                    ByRef XValue() As Double, ByRef MLModel As BootSettings.MRType)

            Dim NCNT As Integer
            Dim d As Integer

            'Compute Student t-probabilities for the difference between each level and the
            'control level when TermCase is a main effect
            If MC.TermCase = CategoryModels.CellKind.MainEffect And ShowDiff Then
                ' There is one difference for each non-control level, NumContrast - 1 in total.
                MC.NCtrlDiff = MC.NumContrast - 1
                ReDim MC.CtrlDiff(MC.NCtrlDiff)

                Dim NXDescD As CategoryModels.ComparisonSet = MC.Clone()
                Dim NXDescD2 As CategoryModels.ComparisonSet = MC.Clone()
                Dim CovVars() As Integer

                NCNT = 0

                ' CovVars takes the row count of each level, as counted in ComputeLsMeans. The
                ' Dunnett routines receive these counts and reorder them so the control comes
                ' last.
                ReDim CovVars(MC.NumContrast)
                For ncnt1 As Integer = 1 To MC.NumContrast
                    CovVars(ncnt1) = MC.Contrast(ncnt1).NumRowsMdlxUsed
                Next

                ' The control's design row is built once in NXDescD2 at position ControlIndex(1)
                ' and is reused for every difference.
                BuildDesignRow(MC.ControlIndex(1), NXDescD2, XValue, MLModel)

                For d = 1 To MC.NumContrast
                    ' The control is skipped by comparing each contrast's first ContrastCoeff with
                    ' ControlIndex(1), so NCNT counts only the other levels.
                    If NXDescD.Contrast(d).ContrastCoeff(1) <> MC.ControlIndex(1) Then
                        BuildDesignRow(d, NXDescD, XValue, MLModel)
                        NCNT = NCNT + 1
                        With MC.CtrlDiff(NCNT)
                            .DesignColumns.Xd = CType(NXDescD.Contrast(d).DesignColumns.Xd.Clone(), Double())
                            For n As Integer = 1 To NXDescD.Contrast(d).DesignColumns.Xd.GetUpperBound(0)
                                ' The difference vector is this level's Xd minus the control's Xd,
                                ' element by element from index 1.
                                .DesignColumns.Xd(n) = (NXDescD.Contrast(d).DesignColumns.Xd(n) - NXDescD2.Contrast(MC.ControlIndex(1)).DesignColumns.Xd(n))
                            Next
                            .Unadjusted.Label = NXDescD.Contrast(d).LSMean.Label & StringTable.GetString(1743) & NXDescD2.Contrast(MC.ControlIndex(1)).LSMean.Label

                            Call ComputeMeanEstimate(.DesignColumns, .Unadjusted, MLModel, False, False)

                            ' For a one-sided hypothesis, the two-sided p-value is replaced by one
                            ' tail. LessThan uses P(t <= T) and GreaterThan uses 1 - P(t <= T);
                            ' with T = -2 the first is small and the second is close to 1.
                            ' NotEqual keeps the two-sided value.
                            Select Case AltHypoth
                                Case FENBEFEN.Enums._AlternativeHypo.LessThan
                                    .Unadjusted.ProbLevel = NormalDistribution.TCdf(.Unadjusted.T, .Unadjusted.DenDF)

                                Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                                    .Unadjusted.ProbLevel = 1 - NormalDistribution.TCdf(.Unadjusted.T, .Unadjusted.DenDF)

                            End Select
                        End With

                        MC.CtrlDiff(NCNT).Adjusted = MC.CtrlDiff(NCNT).Unadjusted.Clone()

                        With MC.CtrlDiff(NCNT)
                            ' Adjustments apply only when there are at least two differences and T
                            ' is not the marker. With a single difference, only the one-sided
                            ' critical value and limits are reset, without any adjustment.
                            If MC.NCtrlDiff > 1 Then
                                If Not .Adjusted.T = -1.7000000000000000000000000000000000000000000E308 Then
                                    Select Case MCType
                                        ' Dunnett replaces T with the critical value from
                                        ' ComputeCriticalStatistic and ProbLevel with the level
                                        ' found by SearchCriticalValue, both based on the level
                                        ' counts and the control index. Two-sided limits use |T|.
                                        ' One-sided limits use the signed T and set the open side
                                        ' to the marker.
                                        Case CategoryModels.BlockKind.Dunnett
                                            Select Case AltHypoth
                                                Case FENBEFEN.Enums._AlternativeHypo.NotEqual
                                                    .Adjusted.T = ComputeCriticalStatistic(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.ConfLevel)
                                                    .Adjusted.ProbLevel = SearchCriticalValue(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.AlphaTests, .Adjusted.Mean, .Adjusted.SE)
                                                    .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                    .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                Case FENBEFEN.Enums._AlternativeHypo.LessThan
                                                    .Adjusted.T = ComputeCriticalStatistic(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.ConfLevel)
                                                    .Adjusted.ProbLevel = SearchCriticalValue(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.AlphaTests, .Adjusted.Mean, .Adjusted.SE)
                                                    .Adjusted.LCL = -1.7000000000000000000000000000000000000000000E308
                                                    .Adjusted.UCL = .Adjusted.Mean + .Adjusted.T * .Adjusted.SE
                                                Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                                                    .Adjusted.T = ComputeCriticalStatistic(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.ConfLevel)
                                                    .Adjusted.ProbLevel = SearchCriticalValue(AltHypoth, NXDescD.ControlIndex(1), d, MC.NumContrast, CovVars, MLModel.AlphaTests, .Adjusted.Mean, .Adjusted.SE)
                                                    .Adjusted.LCL = .Adjusted.Mean - .Adjusted.T * .Adjusted.SE
                                                    .Adjusted.UCL = -1.7000000000000000000000000000000000000000000E308
                                            End Select
                                        ' Bonferroni divides by NCtrlDiff. The two-sided case also
                                        ' halves 1 - ConfLevel and the one-sided cases do not:
                                        ' with 3 differences and 0.95, the tails are about 0.0083
                                        ' and 0.0167.
                                        Case CategoryModels.BlockKind.Bonferroni
                                            Select Case AltHypoth
                                                Case FENBEFEN.Enums._AlternativeHypo.NotEqual
                                                    'Bonferroni probabilities
                                                    .Adjusted.ProbLevel = Math.Min(.Adjusted.ProbLevel * MC.NCtrlDiff, 1)
                                                    'Bonferroni critical value
                                                    .Adjusted.T = NormalDistribution.TQuantile((1 - MLModel.ConfLevel) / 2 / MC.NCtrlDiff, .Adjusted.DenDF)
                                                    'Bonferroni LCL and UCL
                                                    .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                    .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                Case FENBEFEN.Enums._AlternativeHypo.LessThan
                                                    .Adjusted.ProbLevel = Math.Min(.Adjusted.ProbLevel * MC.NCtrlDiff, 1)
                                                    .Adjusted.T = NormalDistribution.TQuantile((1 - MLModel.ConfLevel) / MC.NCtrlDiff, .Adjusted.DenDF)
                                                    .Adjusted.LCL = -1.7000000000000000000000000000000000000000000E308
                                                    .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                                                    .Adjusted.ProbLevel = Math.Min(.Adjusted.ProbLevel * MC.NCtrlDiff, 1)
                                                    .Adjusted.T = NormalDistribution.TQuantile((1 - MLModel.ConfLevel) / MC.NCtrlDiff, .Adjusted.DenDF)
                                                    .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                    .Adjusted.UCL = -1.7000000000000000000000000000000000000000000E308
                                            End Select
                                        ' Standard keeps ProbLevel. For one-sided hypotheses it
                                        ' uses the lower-tail quantile at 1 - ConfLevel as the
                                        ' critical value, and NotEqual keeps the copied values.
                                        Case CategoryModels.BlockKind.Standard
                                            Select Case AltHypoth
                                                Case FENBEFEN.Enums._AlternativeHypo.LessThan
                                                    .Adjusted.T = NormalDistribution.TQuantile(1 - MLModel.ConfLevel, .Adjusted.DenDF)
                                                    .Adjusted.LCL = -1.7000000000000000000000000000000000000000000E308
                                                    .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                                                    .Adjusted.T = NormalDistribution.TQuantile(1 - MLModel.ConfLevel, .Adjusted.DenDF)
                                                    .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                                    .Adjusted.UCL = -1.7000000000000000000000000000000000000000000E308
                                            End Select
                                    End Select
                                End If
                            Else
                                ' With a single difference there is no multiplicity adjustment.
                                ' The one-sided bound uses the 1 - ConfLevel quantile by absolute
                                ' value, and the open side gets the marker.
                                Select Case AltHypoth
                                    Case FENBEFEN.Enums._AlternativeHypo.LessThan
                                        .Adjusted.T = NormalDistribution.TQuantile(1 - MLModel.ConfLevel, .Adjusted.DenDF)
                                        .Adjusted.LCL = -1.7000000000000000000000000000000000000000000E308
                                        .Adjusted.UCL = .Adjusted.Mean + Math.Abs(.Adjusted.T) * .Adjusted.SE

                                    Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                                        .Adjusted.T = NormalDistribution.TQuantile(1 - MLModel.ConfLevel, .Adjusted.DenDF)
                                        .Adjusted.LCL = .Adjusted.Mean - Math.Abs(.Adjusted.T) * .Adjusted.SE
                                        .Adjusted.UCL = -1.7000000000000000000000000000000000000000000E308

                                End Select
                            End If
                        End With
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Builds Contrast(Row).DesignColumns for one level combination. It overwrites the term's
        ''' variables in a copied observation with the values in Pairs, sets the continuous columns
        ''' from XValue and finds each categorical level index. It then writes one Xd element per
        ''' active term, the product of that term's variable values or contrast entries.
        ''' BuildContrastMatrices must already have filled the Contrast tables.
        ''' </summary>
        Public Sub BuildDesignRow(ByVal Row As Integer, ByRef MC As CategoryModels.ComparisonSet, _
                                  ByRef XValue() As Double, ByRef MLModel As BootSettings.MRType)

            Dim TermCnt As Integer
            Dim XCnt As Integer
            Dim VarCnt As Integer
            Dim VarIndx As Integer
            Dim r As Integer
            Dim VarIdx As Integer
            Dim Product As Double
            Dim ContVal As Double
            Dim RowObs() As Object
            Dim XVal As Double
            Dim CatVal As Object
            Dim YVal As Double
            Dim Cnt As Integer

            'Compute the design vector Xd of one row of the X matrix for the given contrast.
            ReDim MC.Contrast(Row).DesignColumns.CI(MLModel.NumCXVars)
            ReDim MC.Contrast(Row).DesignColumns.X(MLModel.NumNXVars)
            ' Starts from an array copy of XObs, so variables outside the term keep the values
            ' XObs holds now, and XObs itself is left unchanged.
            RowObs = CType(MLModel.XObs.Clone(), Object())
            For Cnt = 1 To MC.LenCI
                RowObs(MLModel.Mdl.Vars(MC.VarId(Cnt)).Var.VarNo) = MC.Contrast(Row).Pairs(Cnt)
            Next
            ' YVal is read from the copy's response variable and is written to Xd(MCY) at the end.
            YVal = CDbl(RowObs(MLModel.Mdl.Vars(MLModel.YPos).Var.VarNo))
            If MLModel.NumNXVars > 0 Then
                For r = 1 To MLModel.NumNXVars
                    XVal = XValue(r)
                    ' Every continuous column takes XValue, the fixed or averaged covariate, so
                    ' all levels are evaluated at the same covariate point.
                    MC.Contrast(Row).DesignColumns.X(r) = XVal
                Next
            End If

            If MLModel.NumCXVars > 0 Then
                For r = 1 To MLModel.NumCXVars
                    VarIndx = r + MLModel.NumNXVars
                    CatVal = RowObs(MLModel.Mdl.Vars(VarIndx).Var.VarNo)
                    ' Numeric category values go through MathHelper.ReadDouble before the lookup;
                    ' other values are looked up as they are.
                    If IsNumeric(CatVal) Then
                        CatVal = MathHelper.ReadDouble(CatVal)
                    End If
                    LogLinearModelHelpers.AddUniqueObject(CatVal, MLModel.Mdl.Vars(VarIndx).Var.DataType, MLModel.Mdl.Cat(r).NumC, _
                                                          MLModel.Mdl.Cat(r).C, MC.Contrast(Row).DesignColumns.CI(r))
                Next
            End If

            ' TermCnt advances only for active terms that have variables, so Xd is packed. With
            ' terms A (active), B (inactive) and A*C (active), Xd(1) holds A and Xd(2) holds A*C.
            TermCnt = 0
            ReDim MC.Contrast(Row).DesignColumns.Xd(MLModel.Mdl.NumXs + 1)
            For XCnt = 1 To MLModel.Mdl.NumXs
                With MLModel.Mdl.df(XCnt)
                    If .Active = 1 Then
                        TermCnt = TermCnt + 1
                        If .NumVars = 0 Then
                            TermCnt = TermCnt - 1
                        Else
                            For VarCnt = 1 To .NumVars
                                VarIdx = .VarId(VarCnt)
                                ' A variable with at most one level contributes its X value. Any
                                ' other variable contributes the Contrast entry for the term's
                                ' level Lvl and the row's level index CI. For A*x with a contrast
                                ' entry of 1 and x = 3.5, the product is 3.5.
                                If MLModel.Mdl.Vars(VarIdx).NumLevels <= 1 Then
                                    If VarCnt = 1 Then
                                        Product = MC.Contrast(Row).DesignColumns.X(VarIdx)
                                    Else
                                        Product *= MC.Contrast(Row).DesignColumns.X(VarIdx)
                                    End If
                                Else
                                    ContVal = MLModel.Mdl.Vars(VarIdx).Contrast(.Lvl(VarCnt), MC.Contrast(Row).DesignColumns.CI(VarIdx - MLModel.NumNXVars))
                                    If VarCnt = 1 Then
                                        Product = ContVal
                                    Else
                                        Product *= ContVal
                                    End If
                                End If
                            Next
                            MC.Contrast(Row).DesignColumns.Xd(TermCnt) = Product
                        End If
                    End If
                End With
            Next
            ' The response value goes into Xd(MCY). The array has NumXs + 1 slots after index 0,
            ' so MCY must not exceed NumXs + 1.
            MC.Contrast(Row).DesignColumns.Xd(MLModel.MCY) = YVal
        End Sub


        ''' <summary>
        ''' Fills the Contrast table of each categorical variable that has more than one level.
        ''' Variables in term MC get indicator rows, so the estimate is specific to each level.
        ''' Variables outside the term get rows of 1/NumLevels, which averages over their levels.
        ''' </summary>
        Public Sub BuildContrastMatrices(ByRef NumXVars As Integer, ByRef NumConVars As Integer, _
                                         ByRef Mdl As CategoryModels.MdlModelType, ByRef MC As CategoryModels.ComparisonSet)

            Dim MDLVFnd As Boolean = False
            Dim RefLvl As Integer

            'Compute the contrast matrix of each categorical variable in the Mdl
            For ConVarCnt As Integer = 1 To NumConVars
                With Mdl.Vars(ConVarCnt + NumXVars)
                    If .NumLevels > 1 Then
                        ReDim .Contrast(.NumLevels, .NumLevels)
                        RefLvl = .RefIndex
                        ' An out-of-range RefIndex falls back to the last level; with 4 levels and
                        ' RefIndex 0, level 4 becomes the reference.
                        If RefLvl < 1 Or RefLvl > .NumLevels Then
                            RefLvl = .NumLevels
                        End If
                        MDLVFnd = False
                        For VarCnt As Integer = 1 To MC.LenCI
                            If .Var.VarNo = MC.VarNos(VarCnt) Then
                                MDLVFnd = True
                                Exit For
                            End If
                        Next
                        ' For example, with 3 levels and reference level 3, rows 1 and 2 become
                        ' (1,0,0) and (0,1,0) inside the term and (1/3,1/3,1/3) outside it. Row 3
                        ' stays zero from the ReDim.
                        For r As Integer = 1 To .NumLevels
                            If r <> RefLvl Then
                                For x As Integer = 1 To .NumLevels
                                    If MDLVFnd Then
                                        If x = r Then
                                            .Contrast(r, x) = 1
                                        Else
                                            .Contrast(r, x) = 0
                                        End If
                                    Else
                                        .Contrast(r, x) = 1 / .NumLevels
                                    End If
                                Next
                            End If
                        Next
                    End If
                End With
            Next
        End Sub

        ''' <summary>
        ''' Adds one comparison set to MC.XDescr for each model term, and to that set one contrast
        ''' for each level combination. A term with no variables gets a Blank set with a single
        ''' contrast. A term made only of variables in CatVarIdUsed gets a MainEffect or Interaction
        ''' set. Any other term gets no set.
        ''' </summary>
        Public Sub BuildTermLevels(ByRef MC As CategoryModels.Section, _
                                   ByRef MLModel As BootSettings.MRType)

            Dim MDLVFnd As Boolean = False
            Dim INDVID1(0) As Integer
            Dim INDVID2(0) As Integer
            Dim CNT1 As Integer
            Dim NumIntPair As Integer
            Dim RefIdx(0) As Integer
            Dim VarNos(0) As Integer
            Dim XVarCnt As Integer
            Dim ExtVarCnt As Integer
            Dim NumCXVars As Integer
            Dim X(,) As Object
            Dim WV() As Object
            Dim VV() As String
            Dim w As Integer
            Dim CI(,) As Integer
            Dim VID1() As Integer
            Dim z As Integer
            Dim q2 As Integer
            Dim q4 As Integer
            Dim q5 As Integer
            Dim z1 As Integer
            Dim p As Integer
            Dim m As Integer
            Dim vr As Integer
            Dim ind As Integer

            'Build the levels of the terms included in the regression equation.
            'These are used to compute the LS-Means and standard error for all the variables
            'used in the regression equation
            MC.OrgMlxVars()

            For XVarCnt = 1 To MLModel.Mdl.NumTerms
                If MLModel.Mdl.Terms(XVarCnt).NumVars = 0 Then
                    Call MC.AddContrastType(StringTable.GetString(387269), CategoryModels.CellKind.Blank, 0, Nothing, Nothing, Nothing)
                    MC.XDescr(MC.NumXCoeff).AddContrast(StringTable.GetString(352854), Nothing, Nothing)
                Else
                    ' HOTCont is set for any term with two or more variables, even when the term
                    ' is later skipped.
                    If MLModel.Mdl.Terms(XVarCnt).NumVars >= 2 Then
                        MC.HOTCont = True
                    End If
                    For ExtVarCnt = 1 To MLModel.Mdl.Terms(XVarCnt).NumVars
                        MDLVFnd = False
                        For NumCXVars = 1 To MLModel.Mdl.NumCatVarIdUsed
                            If MLModel.Mdl.CatVarIdUsed(NumCXVars) = MLModel.Mdl.Terms(XVarCnt).VarId(ExtVarCnt) Then
                                MDLVFnd = True
                                Exit For
                            End If
                        Next

                        ' The scan stops at the first variable not in CatVarIdUsed, leaving
                        ' MDLVFnd False, so the whole term is skipped.
                        If MDLVFnd = False Then
                            Exit For
                        End If
                    Next

                    If MDLVFnd Then
                        ReDim VarNos(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ReDim RefIdx(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        For q2 = 1 To MLModel.Mdl.Terms(XVarCnt).NumVars
                            VarNos(q2) = MLModel.Mdl.Vars(MLModel.Mdl.Terms(XVarCnt).VarId(q2)).Var.VarNo
                            RefIdx(q2) = MLModel.Mdl.Vars(MLModel.Mdl.Terms(XVarCnt).VarId(q2)).RefIndex
                        Next
                        If MLModel.Mdl.Terms(XVarCnt).NumVars = 1 Then
                            Call MC.AddContrastType(MLModel.Mdl.Terms(XVarCnt).NameCase, CategoryModels.CellKind.MainEffect, MLModel.Mdl.Terms(XVarCnt).NumVars, MLModel.Mdl.Terms(XVarCnt).VarId, VarNos, RefIdx)
                        Else
                            Call MC.AddContrastType(MLModel.Mdl.Terms(XVarCnt).NameCase, CategoryModels.CellKind.Interaction, MLModel.Mdl.Terms(XVarCnt).NumVars, MLModel.Mdl.Terms(XVarCnt).VarId, VarNos, RefIdx)
                        End If

                        ' For each variable of the term, INDVID1 records its position among
                        ' MLModel.CVars, matched by VarNo, and INDVID2 records its level count.
                        ' NumIntPair is the product of the level counts; 3 and 2 levels give 6
                        ' combinations.
                        CNT1 = 0
                        NumIntPair = 1
                        ReDim INDVID1(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ReDim INDVID2(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        For q5 = 1 To MLModel.Mdl.Terms(XVarCnt).NumVars
                            For NumCXVars = 1 To MLModel.Mdl.NumCatVarIdUsed
                                If MLModel.Mdl.CatVarIdUsed(NumCXVars) = MLModel.Mdl.Terms(XVarCnt).VarId(q5) Then
                                    CNT1 = CNT1 + 1
                                    For vr = 1 To MLModel.NumCXVars
                                        If MLModel.Mdl.Vars(MLModel.Mdl.CatVarIdUsed(NumCXVars)).Var.VarNo = MLModel.CVars(vr).Var.VarNo Then
                                            ind = vr
                                        End If
                                    Next

                                    INDVID1(CNT1) = ind
                                    INDVID2(CNT1) = MLModel.Mdl.Cat(ind).NumC
                                    NumIntPair = NumIntPair * INDVID2(CNT1)
                                    Exit For
                                End If
                            Next
                        Next

                        ReDim VV(NumIntPair)
                        ReDim X(NumIntPair, MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ReDim CI(NumIntPair, MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ' Levels are laid out like an odometer, with the first variable changing
                        ' slowest, and z is the block length, divided by each level count in turn.
                        ' With 2 and 3 levels, variable 1 fills rows 1,1,1,2,2,2 in a single pass
                        ' and variable 2 fills 1,2,3,1,2,3 in two passes.
                        z = NumIntPair
                        For z1 = 1 To CNT1

                            w = 0
                            z = CInt(z / INDVID2(z1))
                            Do
                                For p = 1 To MLModel.Mdl.Cat(INDVID1(z1)).NumC
                                    For m = 1 To z
                                        w = w + 1
                                        ' Each label in VV grows by the level value and, for every
                                        ' variable except the last, a string-table separator and a
                                        ' space. X keeps the level value and CI keeps its position
                                        ' p.
                                        VV(w) = VV(w) & MLModel.Mdl.Cat(INDVID1(z1)).C(p)
                                        X(w, z1) = MLModel.Mdl.Cat(INDVID1(z1)).C(p)
                                        CI(w, z1) = p
                                        If z1 < CNT1 Then
                                            VV(w) = VV(w) & StringTable.GetString(37148) & Space(1)
                                        End If
                                    Next
                                Next
                            Loop While Not w = NumIntPair
                        Next

                        ReDim WV(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ReDim VID1(MLModel.Mdl.Terms(XVarCnt).NumVars)
                        ' Each combination is passed to AddContrast as its label, its level values
                        ' in WV and its level positions in VID1.
                        For q4 = 1 To NumIntPair
                            For NumCXVars = 1 To MLModel.Mdl.Terms(XVarCnt).NumVars
                                WV(NumCXVars) = X(q4, NumCXVars)
                                VID1(NumCXVars) = CI(q4, NumCXVars)
                            Next
                            MC.XDescr(MC.NumXCoeff).AddContrast(VV(q4), WV, VID1)
                        Next
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mixes a studentized-range tail probability with an F-based tail probability. The range
        ''' part gets weight Wt = (NumGroups - 1)/NumGroups; with NumGroups 4, the range part gets
        ''' 0.75 and the F part 0.25.
        ''' </summary>
        Public Function ComputeCombinedProbability(ByRef Stat As Double, ByRef NumMeans As Double, _
                                                   ByRef NumGroups As Double, ByRef DF As Double) As Double
            Dim ProbF As Double
            Dim ProbRange As Double
            Dim Wt As Double = (NumGroups - 1) / NumGroups

            ProbRange = 1 - NormalDistribution.RangeProbability(Math.Abs(Stat) * Math.Sqrt(2), NumMeans, DF)
            ' ^ binds tighter than the subtraction, so FCdf(...) is raised to the power NumGroups
            ' first, and ProbF is 1 minus that power.
            ProbF = 1 - NormalDistribution.FCdf(Stat ^ 2, 1, DF) ^ NumGroups
            Return Wt * ProbRange + (1 - Wt) * ProbF
        End Function

        ''' <summary>
        ''' Bisects on the probability scale for the Prob at which the Dunnett critical value from
        ''' EigenSolver.InitializeFactors puts the bound of this difference exactly at zero. The
        ''' Prob found is returned as the adjusted p-value, or the marker if the search does not
        ''' settle.
        ''' </summary>
        Public Function SearchCriticalValue(ByVal AltHypoth As FENBEFEN.Enums._AlternativeHypo, ByVal ControlIdx As Integer, _
                                            ByVal GroupIdx As Integer, ByVal NumGroups As Double, ByVal GroupCounts() As Integer, _
                                            ByVal Alpha As Double, ByVal Mean As Double, ByVal SE As Double) As Double
            Dim Prob As Double
            Dim Tol As Double
            Dim CritVal As Double
            Dim Iter As Integer
            Dim Diff As Double
            Dim Lower As Double
            Dim MaxIter As Integer
            Dim Tails As Integer
            Dim Counts(CInt(NumGroups)) As Integer
            Dim Upper As Double

            'Put the control group last
            Iter = 0
            ' Reorders the counts so the control's count comes last and the others keep their
            ' order; with 4 groups and control 2, (a,b,c,d) becomes (a,c,d,b).
            For GrpCnt As Integer = 1 To CInt(NumGroups)
                If GrpCnt <> ControlIdx Then
                    Iter = Iter + 1
                    Counts(Iter) = GroupCounts(GrpCnt)
                Else
                    Counts(CInt(NumGroups)) = GroupCounts(GrpCnt)
                End If
            Next

            'Bisection search for the probability level
            Prob = 0.5
            MaxIter = 500
            Lower = 1.0E-100
            Upper = 1 - Lower
            Tol = 0.0000000001
            Iter = 0
            ' Tails is 3 for NotEqual and 2 otherwise, and it is passed as the first argument of
            ' InitializeFactors.
            If AltHypoth = FENBEFEN.Enums._AlternativeHypo.NotEqual Then
                Tails = 3
            Else
                Tails = 2
            End If
            Do
                ' Once the bracket is narrower than Tol, Lower is moved onto Upper, so the next
                ' midpoint is Upper itself.
                If Math.Abs(Upper - Lower) <= Tol Then
                    Lower = Upper
                End If
                Prob = (Lower + Upper) / 2
                EigenSolver.InitializeFactors(Tails, NumGroups, 1 - Prob, Counts, CritVal)
                Select Case AltHypoth
                    Case FENBEFEN.Enums._AlternativeHypo.NotEqual
                        ' In the two-sided case, if |Mean| lies beyond |CritVal|*SE the difference
                        ' is significant at level Prob, so Upper moves down; otherwise Lower moves
                        ' up. The one-sided cases apply the same rule to the signed bound on their
                        ' own side.
                        Diff = Math.Abs(Mean) - Math.Abs(CritVal) * SE
                        If Diff > 0 Then
                            Upper = Prob
                        ElseIf Diff < 0 Then
                            Lower = Prob
                        End If
                    Case FENBEFEN.Enums._AlternativeHypo.LessThan
                        Diff = Mean + CritVal * SE
                        If Diff > 0 Then
                            Lower = Prob
                        ElseIf Diff < 0 Then
                            Upper = Prob
                        End If
                    Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                        Diff = Mean - CritVal * SE
                        If Diff > 0 Then
                            Upper = Prob
                        ElseIf Diff < 0 Then
                            Lower = Prob
                        End If
                End Select
                Iter = Iter + 1
            Loop Until Math.Abs(Lower - Upper) < Tol Or Iter > 500

            If Iter <= MaxIter Then
                Return Prob
            End If
            Return -1.7000000000000000000000000000000000000000000E308
        End Function

        ''' <summary>
        ''' Applies the same control-last reordering as SearchCriticalValue. It calls
        ''' InitializeFactors once at ConfLevel and returns the critical value it produces.
        ''' </summary>
        Public Function ComputeCriticalStatistic(ByVal AltHypoth As FENBEFEN.Enums._AlternativeHypo, ByVal ControlIdx As Integer, _
                                                 ByVal GroupIdx As Integer, ByVal NumGroups As Double, ByVal GroupCounts() As Integer, _
                                                 ByVal ConfLevel As Double) As Double
            Dim CritVal As Double
            Dim Cnt As Integer
            Dim Tails As Integer
            Dim Counts(CInt(NumGroups)) As Integer

            Cnt = 0
            If AltHypoth = FENBEFEN.Enums._AlternativeHypo.NotEqual Then
                Tails = 3
            Else
                Tails = 2
            End If
            'Put the control group last
            For GrpCnt As Integer = 1 To CInt(NumGroups)
                If GrpCnt <> ControlIdx Then
                    Cnt = Cnt + 1
                    Counts(Cnt) = GroupCounts(GrpCnt)
                Else
                    Counts(CInt(NumGroups)) = GroupCounts(GrpCnt)
                End If
            Next
            EigenSolver.InitializeFactors(Tails, NumGroups, ConfLevel, Counts, CritVal)
            Return CritVal
        End Function

        ''' <summary>
        ''' Fills LCL and UCL at NumPoints x-values for one level of the first categorical variable.
        ''' BandType 1 includes the prediction term and BandType 2 does not. Any other BandType
        ''' leaves both arrays at zero.
        ''' </summary>
        Public Sub ComputeConfidenceLimits(ByVal Level As Integer, ByVal XVals() As Double, ByVal NumPoints As Integer, _
                                           ByVal BandType As Integer, ByRef LCL() As Double, ByRef UCL() As Double, _
                                           ByRef MLModel As BootSettings.MRType)
            ReDim LCL(NumPoints)
            ReDim UCL(NumPoints)
            Dim IntIdx As Integer
            Dim LSM As CategoryModels.LSMeanType
            Dim CXY As PoissonModels.MLObsType
            Dim Col As Integer

            CXY.Weight = 0
            ReDim CXY.Xd(MLModel.NAX)
            ' Xd(1) holds the x-value, and level indicators start at Xd(2) with the reference
            ' level skipped. With 3 levels, reference 1 and Level 3, Col reaches 3 and Xd(3) is
            ' set to 1. The reference level sets no indicator.
            If MLModel.NumCXVars > 0 Then
                Col = 1
                For lv As Integer = 1 To MLModel.Mdl.Cat(1).NumC
                    If lv <> MLModel.Mdl.Cat(1).RefIndex Then
                        Col = Col + 1
                        If lv = Level Then
                            CXY.Xd(Col) = 1
                            If MLModel.Mdl.MaxOrder <= 1 Then
                                Exit For
                            End If
                            ' For MaxOrder above 1, IntIdx points to the x-by-level column, which
                            ' lies NumC - 1 columns after the level's indicator; with 3 levels and
                            ' Col 3, IntIdx is 5. Otherwise IntIdx stays 0.
                            IntIdx = MLModel.Mdl.Cat(1).NumC - 1 + Col
                            Exit For
                        End If
                    End If
                Next
            End If

            Select Case BandType
                Case 1
                    ' Each point sets Xd(1), and the interaction column when there is one, to the
                    ' x-value before estimating. The level indicators stay the same for every
                    ' point.
                    For p As Integer = 1 To NumPoints
                        CXY.Xd(1) = XVals(p)
                        If IntIdx > 0 Then
                            CXY.Xd(IntIdx) = XVals(p)
                        End If
                        Call ComputeMeanEstimate(CXY, LSM, MLModel, True, True)
                        UCL(p) = LSM.UCL
                        LCL(p) = LSM.LCL
                    Next
                Case 2
                    For p As Integer = 1 To NumPoints
                        CXY.Xd(1) = XVals(p)
                        If IntIdx > 0 Then
                            CXY.Xd(IntIdx) = XVals(p)
                        End If
                        Call ComputeMeanEstimate(CXY, LSM, MLModel, True, False)
                        UCL(p) = LSM.UCL
                        LCL(p) = LSM.LCL
                    Next
            End Select
        End Sub

    End Module
End Namespace
