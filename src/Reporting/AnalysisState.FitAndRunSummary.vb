' Fits a Cox regression model by iterating Newton-Raphson steps on the coefficients, then writes a
' run summary of that fit into the report. FitModel seeds the coefficients and repeats a cycle:
' linear predictors, likelihood derivatives from CoxRegressionMethods, inverted information
' matrix, coefficient step. WriteRunSummary reads the stored results (iteration count, convergence
' measure, LogLike0, the starting-value choice) from the class's _model and _coxModel fields. The
' summary's iteration-limit message compares MaxIterations with Iterations, the same limit
' FitModel uses to stop.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState

    Private Sub FitModel(ByRef project As Cox.RegressionProject, ByRef Model As Cox.CoxModelType, ByRef CoxReg() As Cox.CoxRegDataType, ByRef pOutputFrm As FENBEFEN.PanelFrm)
        'Estimates the beta values from the data by maximum likelihood iterations.
        '  On Entry
        '      CoxReg(*)      = The observations or cases.
        '
        '  On Exit
        '      Model.B(*)     = A vector containing the beta or partial
        '                       regression coefficients.
        '
        '      Model.Var(*,*) = The inverse of the information matrix.
        '
        '      CoxReg(*).ExpXB = Exp(xb).  This is also known as the
        '                       hazard function for this observation.
        Dim i, col As Integer
        Dim converged As Integer
        Dim state As Integer = 0
        Dim threshold As Double
        Dim thlv, gpi() As Double
        Dim determinant As Double
        Dim TestNum As Integer
        Dim items() As String
        Dim RowsLoaded As Integer
        Dim xbhatm1 As Double

        ' B is sized by NumXs, but only slots 1 to NumActiveXs are seeded and updated; slot 0 is
        ' unused.
        ReDim Model.B(project.Design.NumXs)
        Model.Iterations = 1

        'Load the Initial Estimates for the Beta coefficients
        Select Case project.BetaType
            Case 0
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = 0.0#
                Next i
            Case 1
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = 0.01
                Next i
            Case 2
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = 1.0#
                Next i
            Case 3
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = -0.3
                Next i
            Case 4
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = -1.0#
                Next i
            Case 5
                ' The loop reads items(1) through items(RowsLoaded). A missing or non-numeric
                ' entry repeats the last numeric value, starting from 0. For example, with entries
                ' "0.5" and "x" and three active Xs, B becomes 0.5, 0.5, 0.5.
                RowsLoaded = StringSplitter.SplitItems(project.IniBetas, items)
                xbhatm1 = 0
                For i = 1 To Model.NumActiveXs
                    If i <= RowsLoaded Then
                        If IsNumeric(items(i)) Then
                            xbhatm1 = CDbl(items(i))
                            Model.B(i) = xbhatm1
                        Else
                            Model.B(i) = xbhatm1
                        End If
                    Else
                        Model.B(i) = xbhatm1
                    End If
                Next i
        End Select

        ' state is 0 while iterating and 1 once converged or out of iterations. That forces one
        ' more pass at the final B, so Xb, ExpXB, the derivatives and Var all match the returned
        ' coefficients. The pass then sets state 2 and leaves the loop.
        Do
            If project.OutMethod = 0 Then
                With pOutputFrm
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(949747) & project.Design.OutModel & StringTable.GetString(949786) & Model.Iterations)
                End With
            End If
            For TestNum = 1 To project.NumRows

                ' Yields to the UI every 100 rows so long fits do not freeze the form.
                If (TestNum Mod 100) = 0 Then
                    ProgressReporter.DoEvents()
                End If
                CoxReg(TestNum).Xb = 0.0#
                ' XDNum maps the i-th active coefficient to its column in XDiff, so inactive
                ' covariates are skipped.
                For i = 1 To Model.NumActiveXs
                    CoxReg(TestNum).Xb = CoxReg(TestNum).Xb + (Model.B(i) * CoxReg(TestNum).XDiff(Model.XDNum(i)))
                Next i
                ' Caps the exponent at 690, just below the point where Math.Exp overflows to
                ' infinity. For example, Xb = 700 gives ExpXB = Exp(690).
                If CoxReg(TestNum).Xb < 690.0# Then
                    CoxReg(TestNum).ExpXB = Math.Exp(CoxReg(TestNum).Xb)
                Else
                    CoxReg(TestNum).ExpXB = Math.Exp(690.0#)
                End If
            Next TestNum
            CoxRegressionMethods.ComputeLikelihoodDerivatives(project, CoxReg, Model, pOutputFrm)
            ' With a non-zero baseline type and no active covariates there is nothing to estimate,
            ' so the routine returns after the derivatives are computed and leaves Var unset.
            If project.BaselineType <> 0 And Model.NumActiveXs = 0 Then
                Exit Sub
            End If
            ' Captures the log-likelihood at the starting coefficients, which the summary later
            ' reports as LogLike0.
            If Model.Iterations = 1 AndAlso state = 0 Then
                Model.LogLike0 = Model.LogLike
            End If
            ' FPP is copied into Var before inversion so the inversion does not overwrite FPP.
            ReDim Model.Var(Model.NumActiveXs, Model.NumActiveXs)
            'Place the inverse of the Fisher information matrix in the Var array
            For i = 1 To Model.NumActiveXs
                For col = 1 To Model.NumActiveXs
                    Model.Var(i, col) = Model.FPP(i, col)
                Next
            Next
            MatrixPrinter.InvertMatrixInPlace(Model.Var, Model.NumActiveXs, determinant, ReportSettings.Epsilon)
            'Use a modified Newton-Raphson method for maximizing the log-likelihood
            If state = 0 Then
                'Calculate the H(u) (delta) Vector
                ReDim gpi(Model.NumActiveXs)
                ' The step vector is the inverted matrix multiplied by the FP vector. gpi is
                ' freshly sized each iteration, so it starts at zero before accumulating.
                For i = 1 To Model.NumActiveXs
                    For col = 1 To Model.NumActiveXs
                        gpi(i) = gpi(i) + Model.Var(i, col) * Model.FP(col)
                    Next
                Next
                'Calculate n+1 estimates
                converged = 1
                ' Coefficients with |B| at or below Epsilon are skipped in the convergence test.
                ' Once one coefficient fails the test, converged stays 0 and later ones are not
                ' checked. Convergence therefore holds the relative step of the last coefficient
                ' checked.
                For i = 1 To Model.NumActiveXs
                    Model.B(i) = Model.B(i) + gpi(i)
                    thlv = Model.B(i)
                    If Math.Abs(thlv) > ReportSettings.Epsilon Then
                        If converged = 1 Then
                            If Math.Abs(thlv) > 0.0# Then
                                Model.Convergence = Math.Abs(gpi(i)) / Math.Abs(thlv)
                            Else
                                Model.Convergence = 0.0#
                            End If
                            ' The test is relative. For example, with B = 2 and Tolerance 0.001
                            ' the step must be under 0.002.
                            threshold = Math.Abs(thlv) * project.Tolerance
                            '  Here we are checking to see if we have
                            '  converged.
                            If Math.Abs(gpi(i)) < threshold Then
                                converged = 1
                            Else
                                converged = 0
                            End If
                        End If
                    End If
                Next i
                '   If converged is 1 here then we have adequately converged
                If converged = 1 Then
                    state = 1
                Else
                    Model.Iterations = Model.Iterations + 1
                    '   test to see if we have iterated more than the maximum number of times.
                    If Model.Iterations >= project.MaxIterations Then
                        state = 1
                    End If
                End If
            Else
                state = 2
            End If
        Loop While state <= 1
    End Sub

    Private Sub WriteRunSummary()
        ' Sets a fixed output width and title ruler before the title block, then switches rulers
        ' for the two-column label/value rows that follow.
        ReportSettings.PageLayout.OutputWidth = 17
        Heterogeneity.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(Heterogeneity)
        ReportPrinter.ApplyTabStops(_rulers(1), Heterogeneity)
        ReportPrinter.ApplyFormatting(Heterogeneity, 1, 1)
        Heterogeneity.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, Heterogeneity)
        ReportPrinter.AddSectionEntry(16, 16, Rotation, _sectionLists)
        ReportPrinter.WriteBlankLine(Heterogeneity)
        ReportPrinter.ApplyTabStops(_rulers(11), Heterogeneity)
        Dim iter As String
        ' Shows the last covariate entered, or a default text when none were entered.
        If _model.NumXsEntered > 0 Then
            iter = _model.LastXEntered
        Else
            iter = StringTable.GetString(165885)
        End If
        Dim back As String
        ' BaselineType 1 and 2 have their own labels; any other value falls back to the same
        ' default text used for iter.
        Select Case _model.BaselineType
            Case 1
                back = StringTable.GetString(234415)
            Case 2
                back = StringTable.GetString(949811)
            Case Else
                back = StringTable.GetString(165885)
        End Select
        ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, StringTable.GetString(796405), 0, StringTable.GetString(340963), 0, Heterogeneity)
        ReportPrinter.ApplyFormatting(Heterogeneity, 0, 0)
        ' Total rows are the used, missing and filtered rows added back together. For example, 100
        ' + 5 + 3 gives 108.
        ReportPrinter.WriteCells(StringTable.GetString(927803), 0, _model.NumRows + _model.NumRowsMissing + _model.NumRowsFiltered, 0, StringTable.GetString(949846), 0, _suffix, 0, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(898296), 0, _model.NumRowsMissing, 0, StringTable.GetString(949887), 0, _referenceCount, 0, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(949932), 0, _model.NumRowsFiltered, 0, StringTable.GetString(949965), 0, _model.FilterNumber, 0, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(898254), 0, _model.NumRows, 0, StringTable.GetString(949994), 0, _model.Method & StringTable.GetString(49370) & _model.OutputTime & StringTable.GetString(36888), 0, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(950035), 0, _model.ConfidenceLimit, 0, StringTable.GetString(950072), 0, _model.ConfLevel & StringTable.GetString(49370) & _model.AlphaLevel & StringTable.GetString(36888), 0, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(950119), 0, _model.RefGroupDLN + _model.RefGroupDLX - 1, 0, StringTable.GetString(950182), 0, iter, 0, Heterogeneity)
        ' Subtracts one less than the reference count from the active coefficient count.
        ReportPrinter.WriteCells(StringTable.GetString(950219), 0, _coxModel.NumActiveXs - (_referenceCount - 1), 0, StringTable.GetString(950266), 0, back, 0, Heterogeneity)
        ' Tolerance and Convergence are written with IterationLimit in the format slot, unlike the
        ' integer counts.
        ReportPrinter.WriteCells(StringTable.GetString(950293), 0, _coxModel.Iterations, 0, StringTable.GetString(950324), 0, _model.Tolerance, IterationLimit, Heterogeneity)
        ReportPrinter.WriteCells(StringTable.GetString(950367), 0, _model.MaxIterations, 0, StringTable.GetString(950420), 0, _coxModel.Convergence, IterationLimit, Heterogeneity)
        ' Reaching or passing MaxIterations selects the message for hitting the iteration limit;
        ' otherwise the other heading is used.
        If _model.MaxIterations <= _coxModel.Iterations Then
            Heading = StringTable.GetString(950461)
        Else
            Heading = StringTable.GetString(950532)
        End If
        Dim thlv As String = StringTable.GetString(912675)
        ReportPrinter.WriteCells(thlv, 0, ValueFormatter.FormatValue(_model.LogLike0, _labels(6)), 0, StringTable.GetString(898532), 0, Heading, IterationLimit, Heterogeneity)
        ' -1.7E+308 marks a missing log-likelihood and is passed through unchanged. Otherwise the
        ' value is -2 times LogLike0; for example, -120.5 gives 241.
        Dim zz As Double = -1.7E+308
        If _model.LogLike0 <> -1.7E+308 Then
            zz = -2 * _model.LogLike0
        End If

        ' Each BetaType writes its starting-value cell. Case 5 writes a prefix text joined to the
        ' raw IniBetas string instead of a number.
        Select Case _model.BetaType
            Case 0
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950584), 0, 0, 0, Heterogeneity)
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950584), 0, 0.3, 0, Heterogeneity)
            Case 2
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950584), 0, 1, 0, Heterogeneity)
            Case 3
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950584), 0, -0.3, 0, Heterogeneity)
            Case 4
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950584), 0, -1, 0, Heterogeneity)
            Case 5
                ReportPrinter.WriteCells(StringTable.GetString(950567), 0, ValueFormatter.FormatValue(zz, _labels(2)), 0, StringTable.GetString(950609) & _model.IniBetas, 0, Heterogeneity)
        End Select
        ' Closes the summary block with the section breaks after all rows are written.
        ReportPrinter.WriteSectionBreaks(Heterogeneity)
    End Sub
End Class
End Namespace
