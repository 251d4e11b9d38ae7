Namespace Reporting
Partial Module ModelDataLoader

    ''' <summary>
    ''' One section of the mixed models' report, from the fit kept in section 0: -3 readies the
    ''' rulers and the title, 0 the run summary, 1 the fixed effects, 2 the term tests, 3 the
    ''' covariance parameters, 4 the covariance matrices (the fixed effects' limits at SigAlpha, 0.05
    ''' where it is not set); -5 says the search stopped at its
    ''' iteration limit, -6 that the likelihood could not be evaluated. Other numbers write nothing.
    ''' AIC is -2 log likelihood + 2 d and BIC -2 log likelihood + d ln(subjects), d the covariance
    ''' parameters (with the fixed effects' rank under maximum likelihood).
    ''' </summary>
    Sub WriteSection(ByRef section As Integer, ByRef model As Analysis3.AnalysisData, ByRef he As ReportTypes.HeType, ByRef rulers() As ReportTypes.RulerType, ByRef labels() As String, ByRef panel As FENBEFEN.PanelFrm)
        ' Every section reads its estimates from the fit kept in Sect(0), so that fit must be
        ' filled before any section other than -3, -5 or -6 is written.
        Dim fit As Analysis3.MxM_PermType = model.Sect(0)
        ' A log likelihood of -1.0E+20 marks a failed fit: sections 1 to 4 then write nothing, and
        ' section 0 leaves out every likelihood-based row.
        Dim failed As Boolean = fit.Likelihood = -1.0E+20
        ' Estimates, errors and limits use six decimals, while t ratios, F values and
        ' probabilities use four.
        Dim format As String = "0.000000"
        Select Case section
            Case -3
                ReportPrinter.SetStandardRulers(rulers, 12)
                he.Ptt.Title = "Mixed model"
                he.Ptt.Line1a = model.Nam
                ' Only an MLiteral of 0 means maximum likelihood; any other value is reported as
                ' restricted.
                he.Ptt.Line1b = If(model.MLiteral = 0, "Maximum likelihood", "Restricted maximum likelihood")
            Case 0
                ' Example: with Ni = 3 and NumXs = 4, d is 7 under maximum likelihood and 3
                ' otherwise; with a log likelihood of -100 and 20 subjects, d = 7 gives AIC 214
                ' and BIC about 220.97.
                Dim d As Integer = model.Ni + If(model.MLiteral = 0, model.SigRegModel.NumXs, 0)
                CrossProducts.StartTable("Run summary", {"Item", "Value"}, he, rulers)
                CrossProducts.WriteCells(he, "Rows", CStr(model.SigRegModel.N))
                CrossProducts.WriteCells(he, "Subjects", CStr(model.NumSubject))
                CrossProducts.WriteCells(he, "Fixed-effect columns", CStr(model.XInfo.NumXs))
                CrossProducts.WriteCells(he, "Covariance parameters", CStr(model.Ni))
                ' Pattern indexes PatternNames directly, so it must lie in 0 to 4, or the lookup
                ' raises an IndexOutOfRangeException.
                CrossProducts.WriteCells(he, "Repeated pattern", PatternNames(model.Repeated(1).Pattern))
                CrossProducts.WriteCells(he, "Iterations", CStr(model.PJ.Iterations))
                ' Only a Converged value of 1 prints Yes.
                CrossProducts.WriteCells(he, "Converged", If(model.PJ.Converged = 1, "Yes", "No"))
                If Not failed Then
                    CrossProducts.WriteCells(he, "Log likelihood", Microsoft.VisualBasic.Format(fit.Likelihood, format))
                    CrossProducts.WriteCells(he, "-2 log likelihood", Microsoft.VisualBasic.Format(-2 * fit.Likelihood, format))
                    CrossProducts.WriteCells(he, "AIC", Microsoft.VisualBasic.Format(-2 * fit.Likelihood + 2 * d, format))
                    ' BIC penalises by the log of the number of subjects, not of the rows.
                    CrossProducts.WriteCells(he, "BIC", Microsoft.VisualBasic.Format(-2 * fit.Likelihood + d * Math.Log(model.NumSubject), format))
                    CrossProducts.WriteCells(he, "Residual sum of squares", Microsoft.VisualBasic.Format(model.S_Square, format))
                End If
                ReportPrinter.WriteBlankLine(he)
            Case 1
                If failed Then Exit Sub
                ' Every effect shares one residual df, the rows minus the regression columns.
                Dim df As Double = model.SigRegModel.N - model.SigRegModel.NumXs
                ' A SigAlpha of 0, 1 or anything outside that open interval falls back to 0.05.
                Dim alpha As Double = If(model.SigAlpha > 0 AndAlso model.SigAlpha < 1, model.SigAlpha, 0.05)
                ' Example: alpha 0.05 and df 20 give t of about 2.086; when df is 0 or less, t is
                ' 0, so each limit equals its estimate.
                Dim t As Double = If(df > 0, MathNet.Numerics.Distributions.StudentT.InvCDF(0, 1, df, 1 - alpha / 2), 0)
                CrossProducts.StartTable("Fixed effects", {"Effect", "Estimate", "Std error", "t", "DF", "Prob", "Lower", "Upper"}, he, rulers)
                For j As Integer = 1 To model.XInfo.NumXs
                    ' The standard error is the root of the diagonal of XvX1, with negative
                    ' diagonals clipped to 0; a zero error gives ratio 0 and a blank Prob.
                    Dim se As Double = Math.Sqrt(Math.Max(fit.XvX1(j, j), 0))
                    Dim ratio As Double = If(se > 0, fit.B(j) / se, 0)
                    ' Prob is two-sided, 2(1 - CDF(|ratio|)), so a ratio of 2.086 with df 20
                    ' prints about 0.0500.
                    CrossProducts.WriteCells(he, model.Fit.XLab(j), Microsoft.VisualBasic.Format(fit.B(j), format), Microsoft.VisualBasic.Format(se, format), Microsoft.VisualBasic.Format(ratio, "0.0000"), CStr(df),
                        If(se > 0 AndAlso df > 0, Microsoft.VisualBasic.Format(2 * (1 - MathNet.Numerics.Distributions.StudentT.CDF(0, 1, df, Math.Abs(ratio))), "0.0000"), ""),
                        Microsoft.VisualBasic.Format(fit.B(j) - t * se, format), Microsoft.VisualBasic.Format(fit.B(j) + t * se, format))
                Next
                ReportPrinter.WriteBlankLine(he)
            Case 2
                ' Lt is used from index 1, so an array of fewer than two entries holds no term to
                ' test.
                If failed OrElse model.Lt Is Nothing OrElse model.Lt.Length < 2 Then Exit Sub
                CrossProducts.StartTable("Tests of the fixed-effect terms", {"Term", "Num DF", "Den DF", "F", "Prob"}, he, rulers)
                For k As Integer = 1 To model.Lt.Length - 1
                    With model.Lt(k)
                        ' A term whose Columns is Nothing is skipped without a row.
                        If .Columns IsNot Nothing Then CrossProducts.WriteCells(he, .Ls.Label, CStr(.NumDF), CStr(.DenDF), Microsoft.VisualBasic.Format(.F, "0.0000"), Microsoft.VisualBasic.Format(.Prob, "0.0000"))
                    End With
                Next
                ReportPrinter.WriteBlankLine(he)
            Case 3
                If failed Then Exit Sub
                CrossProducts.StartTable("Covariance parameters", {"Parameter", "Estimate", "Std error"}, he, rulers)
                For m As Integer = 1 To model.Ni
                    With model.Components(m)
                        ' INZIR 0 selects a G element; otherwise JNGIR 1 selects an R variance
                        ' (Diag) and any other value an R correlation (Corr), each located by
                        ' ZIRP, ZIRG and JNZIR.
                        Dim estimate As Double = If(.INZIR = 0, fit.GR(.ZIRP).Grp(.ZIRG).ParmG(.JNZIR), If(.JNGIR = 1, fit.ParmR(.ZIRP).Grp(.ZIRG).Diag(.JNZIR), fit.ParmR(.ZIRP).Grp(.ZIRG).Corr(.JNZIR)))
                        ' The search's scale is the log of a variance and Fisher's z of a correlation.
                        Dim slope As Double = If(.JNGIR = 1, estimate, If(.INZIR = 0, 1, 1 - estimate * estimate))
                        ' Vc holds the negated variance on the search scale; the error is slope
                        ' times its root, e.g. a variance of 4 with Vc(m, m) = -0.01 gives 4 × 0.1
                        ' = 0.4.
                        Dim variance As Double = If(fit.Hy.Vc Is Nothing, 0, -fit.Hy.Vc(m, m))
                        ' The error stays blank when that variance is not positive or the Hessian
                        ' is flagged singular.
                        CrossProducts.WriteCells(he, ComponentName(model, m), Microsoft.VisualBasic.Format(estimate, format), If(variance > 0 AndAlso fit.Hy.HessianSing = 0, Microsoft.VisualBasic.Format(slope * Math.Sqrt(variance), format), ""))
                    End With
                Next
                ReportPrinter.WriteBlankLine(he)
            Case 4
                If failed Then Exit Sub
                Dim t As Integer = model.NumRepeats
                ' The header stops at 8 columns, though every one of the t rows is written, so
                ' with t = 10 the table has 10 rows of 8 values.
                CrossProducts.StartTable("Repeated covariance matrix", {"Place"}.Concat(Enumerable.Range(1, Math.Min(t, 8)).Select(Function(c) CStr(c))).ToArray(), he, rulers)
                For a As Integer = 1 To t
                    ' The lambda reads this per-iteration copy rather than the loop control
                    ' variable; ToArray evaluates it within the same iteration.
                    Dim row As Integer = a
                    CrossProducts.WriteCells(he, {CStr(a)}.Concat(Enumerable.Range(1, Math.Min(t, 8)).Select(Function(b) Microsoft.VisualBasic.Format(fit.Perm(1).RMat(row, b), "0.0000"))).ToArray())
                Next
                ReportPrinter.WriteBlankLine(he)
                For k As Integer = 1 To model.NumCovTypes
                    Dim q As Integer = model.CovSpecs(k).ValDim
                    ' Only group 1's G is shown for each covariance type.
                    Dim g(,) As Double = fit.GR(k).Grp(1).G
                    Dim names As New List(Of String) From {"Effect"}
                    For c As Integer = 1 To q
                        ' names(0) is "Effect", so names(a) below is the label of dimension a.
                        names.Add(DimensionName(model, k, c))
                    Next
                    CrossProducts.StartTable("Random-effects covariance matrix " & k, names.ToArray(), he, rulers)
                    For a As Integer = 1 To q
                        Dim row As Integer = a
                        CrossProducts.WriteCells(he, {names(a)}.Concat(Enumerable.Range(1, q).Select(Function(b) Microsoft.VisualBasic.Format(g(row, b), "0.0000"))).ToArray())
                    Next
                    ReportPrinter.WriteBlankLine(he)
                Next
            Case -5
                ' The message is written as the title of a table with one empty header.
                CrossProducts.StartTable("The search stopped after " & model.PJ.Iterations & " iterations before the likelihood settled; the estimates are those of its last step.", {""}, he, rulers)
            Case -6
                CrossProducts.StartTable("The likelihood cannot be evaluated at the starting values: a covariance matrix is not positive definite.", {""}, he, rulers)
        End Select
    End Sub

    ''' <summary>
    ''' Index 0 is blank; 1 to 4 follow the Pattern codes.
    ''' </summary>
    Private ReadOnly PatternNames() As String = {"", "Diagonal", "Compound symmetry", "First-order autoregressive", "Unstructured"}

    ''' <summary>A covariance parameter's name: a G element by its covariance type and dimensions, an R variance or correlation by its places.</summary>
    Private Function ComponentName(ByRef model As Analysis3.AnalysisData, ByVal m As Integer) As String
        With model.Components(m)
            If .INZIR = 0 Then
                ' IZIR packs two dimensions as a × 100 + b; for example, 203 names dimensions 2
                ' and 3, so dimensions must stay below 100.
                Dim a As Integer = .IZIR \ 100, b As Integer = .IZIR Mod 100
                Return If(a = b, "Variance of " & DimensionName(model, .ZIRP, a), "Covariance of " & DimensionName(model, .ZIRP, a) & ", " & DimensionName(model, .ZIRP, b))
            End If
            Dim t As Integer = model.NumRepeats
            ' Only pattern 4 gets per-place names; every other pattern has one residual variance
            ' and one correlation name.
            If model.Repeated(1).Pattern <> 4 Then Return If(.JNGIR = 1, "Residual variance", "Correlation")
            If .JNGIR = 1 Then Return "Variance at place " & .JNZIR
            ' Correlations are numbered over the upper triangle in row order: with t = 4, places
            ' (1,2) to (3,4) get numbers 1 to 6.
            Dim h As Integer = 0
            For a As Integer = 1 To t
                For b As Integer = a + 1 To t
                    h += 1
                    If h = .JNZIR Then Return "Correlation of places " & a & ", " & b
                Next
            Next
            ' A JNZIR outside 1 to t(t-1)/2 matches no pair and yields an empty name.
            Return ""
        End With
    End Function

    ''' <summary>A random-effect dimension's name: its variables other than the subject, or Intercept.</summary>
    Private Function DimensionName(ByRef model As Analysis3.AnalysisData, ByVal k As Integer, ByVal d As Integer) As String
        Dim names As New List(Of String)
        With model.CovSpecs(k).BetList(d)
            For b As Integer = 1 To .NBet
                ' The subject variable is dropped from each dimension's name.
                If .ToBet(b).VarId <> model.SubjectVar.Var.VarNo Then names.Add(ProcedureSteps.VariableName(.ToBet(b).VarId))
            Next
        End With
        ' For example, two remaining variables give "A*B"; a dimension with only the subject or no
        ' variables is "Intercept".
        Return If(names.Count = 0, "Intercept", String.Join("*", names))
    End Function

End Module
End Namespace
