Namespace Reporting
''' <summary>Bland-Altman limits of agreement of two measurement methods.</summary>
Module AgreementCalculator

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' From the paired differences (diff: N, Mean, StdDev): the bias with its t limits at
    ''' agr.CIAlpha, the limits of agreement bias -/+ k sd (k = LmtMultiplier) and their t limits
    ''' with standard error sd sqrt(1 / n + k^2 / (2 (n - 1))); eq gets the bias as its interval.
    ''' </summary>
    Sub ComputeAgreement(ByRef first As Boundaries.MeanType, ByRef second As Boundaries.MeanType, ByRef diff As Boundaries.MeanType, ByRef eq As ConfidenceLimits.EquivTestType, ByRef agr As BlandAltman.AgreementType)
        Dim n As Double = diff.N
        agr.DiffMean = diff.Mean
        If n < 2 OrElse diff.StdDev = Missing Then
            agr.DiffMeanLCL = Missing : agr.DiffMeanUCL = Missing
            agr.LowLimit = Missing : agr.UpLimit = Missing
            agr.LowLimitLCL = Missing : agr.LowLimitUCL = Missing : agr.UpLimitLCL = Missing : agr.UpLimitUCL = Missing
            Return
        End If
        Dim alpha As Double = If(agr.CIAlpha > 0 AndAlso agr.CIAlpha < 1, agr.CIAlpha, 0.05)
        Dim t As Double = NormalDistribution.TQuantile(1 - alpha / 2, n - 1)
        Dim sd As Double = diff.StdDev, k As Double = agr.LmtMultiplier
        Dim seMean As Double = sd / Math.Sqrt(n)
        agr.DiffMeanLCL = diff.Mean - t * seMean
        agr.DiffMeanUCL = diff.Mean + t * seMean
        agr.LowLimit = diff.Mean - k * sd
        agr.UpLimit = diff.Mean + k * sd
        Dim seLimit As Double = sd * Math.Sqrt(1 / n + k * k / (2 * (n - 1)))
        agr.LowLimitLCL = agr.LowLimit - t * seLimit : agr.LowLimitUCL = agr.LowLimit + t * seLimit
        agr.UpLimitLCL = agr.UpLimit - t * seLimit : agr.UpLimitUCL = agr.UpLimit + t * seLimit
        eq.CI.Value = diff.Mean : eq.CI.SE = seMean
        eq.CI.Lower = agr.DiffMeanLCL : eq.CI.Upper = agr.DiffMeanUCL
    End Sub

    Sub DifferenceMethods(ByRef first As Boundaries.MeanType, ByRef second As Boundaries.MeanType, ByRef diff As Boundaries.MeanType, ByRef eq As ConfidenceLimits.EquivTestType, ByRef agr As BlandAltman.AgreementType)
        ComputeAgreement(first, second, diff, eq, agr)
    End Sub

    ''' <summary>
    ''' The Bland-Altman plot: the points of data (mean of the two methods on X, their difference
    ''' on Y) with the bias sp.Agr.DiffMean and the limits of agreement sp.Agr.LowLimit and UpLimit
    ''' drawn across it (each labelled by its value), written as the scatter plots are.
    ''' </summary>
    Sub CreatePlot(ByRef sp As ScatterPlots.SpInParmsType, ByRef data() As ScatterPlots.PlotArrayType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByRef panel As FENBEFEN.PanelFrm)
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "ScatterPlot")
        Dim window As FENBEFEN.ScatterPlotFrm1 = AppContext.ActiveDocument.ScatterPlotFrm1
        PlotWriter2.EditSettings(window, window.PlotSetup, sp, data, inString)
        Dim lines() As Double = {Missing, Missing, sp.Agr.DiffMean, sp.Agr.LowLimit, sp.Agr.UpLimit}
        Dim plotted As ScatterPlots.SpInParmsType = CType(sp.Clone, ScatterPlots.SpInParmsType)
        plotted.NumGroups = 4
        ReDim plotted.GroupName(4)
        If sp.GroupName IsNot Nothing AndAlso sp.GroupName.Length > 1 Then plotted.GroupName(1) = sp.GroupName(1)
        For group As Integer = 2 To 4
            plotted.GroupName(group) = If(lines(group) = Missing, "", lines(group).ToString("G4"))
        Next
        PlotWriter2.DrawScatterPlot(plotted, data, False, Function(group As Integer, x As Double) lines(group))
    End Sub

End Module
End Namespace
