Namespace Reporting
''' <summary>
''' Mixed models for repeated measures (procedure 202, menu item MixModRM): the response of cell 1
''' measured on the subjects of cell 2 at the times of cell 3 (the repeated factor), with the
''' between-subject factor of cell 4 and the covariates of cell 5 (both optional). The fixed
''' effects are the factors, their interaction and the covariates; the residuals of a subject
''' follow the repeated pattern of cell 6 (1 diagonal, 2 compound symmetry, 3 first-order
''' autoregressive, 4 unstructured) over the times. Cell 7 chooses maximum likelihood (0) or
''' restricted maximum likelihood (1); cells 8 and 9 the search's iterations and tolerance, cell
''' 10 the alpha of the fixed effects' limits. The fit and its report are the mixed models' engine
''' (ConvergenceChecker, ModelEstimator, ModelDataLoader.WriteSection), run as LinkageRunner runs it.
''' </summary>
Friend NotInheritable Class DistanceReport

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim model As Analysis3.AnalysisData
        PlotDataBuilder.InitializeModel(model)
        Dim response() As Factors.FactorType = PlotTableReport.Variables(cells(1).Values(0), 997236)
        If response Is Nothing Then Exit Sub
        Dim subject() As Factors.FactorType = PlotTableReport.Variables(cells(2).Values(0), 997236)
        If subject Is Nothing Then Exit Sub
        Dim time() As Factors.FactorType = PlotTableReport.Variables(cells(3).Values(0), 997236)
        If time Is Nothing Then Exit Sub
        Dim count As Integer
        Dim group() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(CStr(If(cells(4).Values(0), "")), 0, 0, count, group)
        model.YFactor = response(1)
        model.SubjectVar = subject(1)
        model.MxM.NumCXVars = count + 1
        model.MxM.CVars = {New Factors.FactorType}.Concat(If(count > 0, {group(1)}, {})).Concat({time(1)}).ToArray()
        CellWriter.ReadVariables(CStr(If(cells(5).Values(0), "")), 0, 0, model.MxM.NumNXVars, model.MxM.XVars)
        model.NumRepeated = 1
        ReDim model.Repeated(1)
        model.Repeated(1).Pattern = CInt(Val(cells(6).Values(0)))
        model.Repeated(1).GroupVar.Id = 1
        model.Repeated(1).GroupVar.Var = time(1)
        model.SigRegModel.MaxOrder = 2
        ReadSearch(model, cells, 7)
        Fit(model, procedureId, panel)
    End Sub

    ''' <summary>The method (cell first), iterations, tolerance and alpha (the three cells after it).</summary>
    Friend Shared Sub ReadSearch(ByRef model As Analysis3.AnalysisData, ByVal cells() As ReportTypes.CellRecord, ByVal first As Integer)
        model.MLiteral = CInt(Val(cells(first).Values(0)))
        model.PJ.MaxIts = CInt(MathHelper.ReadDouble(cells(first + 1).Values(0)))
        model.Tolerance = MathHelper.ReadDouble(cells(first + 2).Values(0))
        model.SigAlpha = MathHelper.ReadDouble(cells(first + 3).Values(0))
    End Sub

    ''' <summary>
    ''' Fits the model the panel set up and writes its report, as LinkageRunner does: the data, the
    ''' search, the tests of the terms, the report sections, the panel's settings; a check that
    ''' fails shows its message.
    ''' </summary>
    Friend Shared Sub Fit(ByRef model As Analysis3.AnalysisData, ByVal procedureId As Integer, ByVal panel As FENBEFEN.PanelFrm)
        Dim graph As ReportTypes.HeType
        Dim rulers(13) As ReportTypes.RulerType
        Dim labels() As String = Nothing
        ReportPrinter.InitializeRuler(graph.TitleRuler)
        ReportSettings.RulerCounter = 0
        ValueTools.LoadProcedureLabels(procedureId, labels)
        Cursor.Current = Cursors.WaitCursor
        Try
            ConvergenceChecker.CheckModelData(model, panel)
            If Len(model.ErrMsg) = 0 Then ConvergenceChecker.CheckModelGeometry(model, panel)
            If Len(model.ErrMsg) = 0 Then
                ConvergenceChecker.PrepareModel(model)
                CellFormatter.AllocateItems(model)
                ConvergenceChecker.CheckDesign(model, panel)
            End If
            If Len(model.ErrMsg) > 0 Then
                Cursor.Current = Cursors.Default
                MsgBox(model.ErrMsg)
                Exit Sub
            End If
            If model.Sect(0).LikeTrouble = 0 AndAlso model.MessageFlag = 0 AndAlso model.Sect(0).Likelihood <> -1.0E+20 Then
                ConvergenceChecker.CopySectionToPermutation(0, model)
                CellFormatter.CalculateLikelihood(0, 2, model, panel)
                CellFormatter.EvaluateSumsOfSquares(0, model, panel)
                model.Lt = New CategoryModels.LinTestType(0) {}
                CellFormatter.InitializeLinTests(model)
                For ic As Integer = 1 To model.SigRegModel.NumTerms
                    If model.SigRegModel.Terms(ic).NumVars > 0 Then
                        ModelHelpers.PrepareTermTest(ic, model.SigRegModel)
                        model.SigRegModel.Terms(ic).Test0.Ls.Alpha = model.SigAlpha
                        ContrastCalculator.TestParameter(0, model.SigRegModel.Terms(ic).Test0, model.Sect(0), model.Nam, model.Xs, model.Ys)
                    End If
                Next
                ResultPrinter.PrintTermTests(model, panel)
                ModelHelpers.SummarizeTerms(model, panel)
            End If
            ModelDataLoader.WriteSection(-3, model, graph, rulers, labels, panel)
            ReportPrinter.ResetDocument(graph)
            For section As Integer = 0 To 4
                ModelDataLoader.WriteSection(section, model, graph, rulers, labels, panel)
            Next
            If model.MessageFlag = 1 Then ModelDataLoader.WriteSection(-5, model, graph, rulers, labels, panel)
            If model.Sect(0).Likelihood = -1.0E+20 Then ModelDataLoader.WriteSection(-6, model, graph, rulers, labels, panel)
            panel.WriteProcSettingsReport(1, graph)
            ReportPrinter.RefreshPageDisplay(True)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
        Finally
            model.MxM_tParm.Close()
        End Try
        Cursor.Current = Cursors.Default
    End Sub

End Class
End Namespace
