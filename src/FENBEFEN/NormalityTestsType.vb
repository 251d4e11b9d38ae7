Imports Reporting

Namespace FENBEFEN
''' <summary>
''' Procedure 331: the normality tests of each variable of the panel (cell 1), as the residual
''' and assumption reports list them: Shapiro-Wilk W and Anderson-Darling A^2 (Sampler), the
''' skewness, kurtosis and omnibus tests of the sample moments (HypothesisTests.ComputeRankMoments,
''' NonparametricTests.Release), each with its verdict at the level of cell 2.
''' </summary>
Friend NotInheritable Class NormalityTestsType

    ''' <summary>
    ''' Runs five normality tests on each variable chosen in the panel and writes one titled table
    ''' per variable. RunNormalityTests reads the variables, alpha and number format once, then for
    ''' each variable reads the sample, sorts it, computes its mean, passes it to the moment
    ''' routines and to the Shapiro-Wilk and Anderson-Darling routines, and writes their rows. Alpha
    ''' and ValueFormat are kept on the instance so that WriteTest can judge and format each row;
    ''' they are set before the first WriteTest call. Any runtime error jumps to the Failed handler
    ''' at the end.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType
    Private Alpha As Double
    Private ValueFormat As String

    Friend Sub RunNormalityTests(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As PanelFrm)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim values() As Double = Nothing
        Dim sums() As Double = Nothing
        Dim moments() As Double = Nothing
        Dim norm As Grid.NormTestType
        Dim w, wProb, ad, adProb As Double
        Dim status As Integer
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, variables)
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' Set here and read by every WriteTest call for all variables.
        Alpha = MathHelper.ReadDouble(cells(2).Values(0))
        ValueFormat = ValueFormatter.GetFormat(cells(3).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            Dim n As Integer = ProcedureSteps.ReadSample(variables(v).Var.VarNo, values)
            ' The sample is sorted ascending before any test routine reads it, so every test sees
            ' the same order.
            ArraySorter.Sort(n, values)
            Dim mean As Double = 0
            ' Each value is divided by n as it is added, so the sum is never formed whole; with n
            ' = 0 the loop does not run and the mean stays 0.
            For k As Integer = 1 To n
                mean += values(k) / n
            Next k
            ' norm is reset for each variable, and it must be reset before ComputeRankMoments
            ' because that call reads norm.MaxMoments.
            NonparametricTests.Initialize(norm)
            HypothesisTests.ComputeRankMoments(n, values, mean, norm.MaxMoments, sums, moments, panel)
            ' Turns the sums and moments into the skewness, kurtosis and omnibus results that are
            ' read from norm below.
            NonparametricTests.Release(n, sums, moments, norm)
            Sampler.ComputeWilkProb(n, values, w, wProb, status)
            Sampler.AndersonDarling(n, values, 2, ad, adProb, status)

            ProcedureSteps.NextPage(v, HeData)
            ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(variables(v).Var.VarNo), "", HeData, Rulers)
            ReportPrinter.WriteCells("N", 0, n, 0, "Alpha", 0, Alpha, 0, HeData)
            ProcedureSteps.WriteHeading(New Object() {"Test", "Statistic", "Prob", "Decision"}, HeData)
            WriteTest("Shapiro-Wilk W", w, wProb)
            WriteTest("Anderson-Darling", ad, adProb)
            WriteTest("Skewness Z", norm.Sb1z, norm.Sb1Prob)
            WriteTest("Kurtosis Z", norm.B2z, norm.B2prob)
            WriteTest("Omnibus K2", norm.OmniK, norm.OmniProb)
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

' Restores the default cursor, shows the fatal error message and refreshes the page display.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>A test's row: normality is rejected where its probability is below alpha.</summary>
    Private Sub WriteTest(ByVal name As String, ByVal statistic As Double, ByVal prob As Double)
        Dim decision As String = ""
        ' A missing probability leaves the decision blank; otherwise, with alpha 0.05, a prob of
        ' 0.03 picks string 199614 and a prob of 0.20 picks 199621.
        If prob <> CellWriter.MissingValue Then decision = StringTable.GetString(If(prob < Alpha, 199614, 199621))
        ProcedureSteps.WriteCells(New Object() {name, ValueFormatter.FormatValue(statistic, ValueFormat), ValueFormatter.FormatValue(prob, ValueFormat), decision}, HeData)
    End Sub

End Class
End Namespace
