Namespace Reporting
''' <summary>
''' Plot setup of the curve-fit procedures: their plot parameters and residual plots. A class of
''' shared members, so that its BuildScatterPlot leaves the procedures' own of that name alone.
''' </summary>
Friend NotInheritable Class PlotRoutines

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' Plot parameters with no plots yet and room for 99 inputs: their terms (Add, Inn, Mult),
    ''' labels, plot indexes and transforms.
    ''' </summary>
    Shared Sub InitPlotParams(ByRef parms As FitModels.FnPlotParmsType)
        ReDim parms.Add(99)
        ReDim parms.Inn(99)
        ReDim parms.Mult(99)
        ReDim parms.LabTranXs(99)
        ReDim parms.LabXs(99)
        ReDim parms.PPlotIndx(99)
        ReDim parms.Rplotindx(99)
        ReDim parms.SV(4)
        ReDim parms.Xtrans(99)
        ReDim parms.Xtransnos(99)
        ReDim parms.Ytrans(99)
        parms.InSp = New FitModels.FitInSpType
        parms.NumPlots = 0
        parms.rt1 = 52
    End Sub

    ''' <summary>
    ''' Plots the residuals against one input (plot kind 2) for observations 1 to numObs: raw
    ''' residuals against raw values (DataType 1) or transformed residuals against transformed
    ''' values, leaving out missing ones, with the plot settings in cells(specRow) and the editing
    ''' choice in cells(editRow).
    ''' </summary>
    Shared Sub BuildScatterPlot(ByVal kind As Integer, ByVal specRow As Integer, ByVal editRow As Integer, ByVal numObs As Integer, ByRef numPlots As Integer, ByVal rawValues() As Double, ByVal transformedValues() As Double, ByVal rawResiduals() As Double, ByVal transformedResiduals() As Double, ByRef fileNames() As String, ByRef parms As FitModels.FnPlotParmsType, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim raw As Boolean = parms.DataType = 1
        Dim xValues() As Double = If(raw, rawValues, transformedValues)
        Dim yValues() As Double = If(raw, rawResiduals, transformedResiduals)
        If xValues Is Nothing OrElse yValues Is Nothing Then Exit Sub
        Dim sp As ScatterPlots.SpInParmsType
        sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.Labels.X = If(raw, parms.LabX, parms.LabTranX)
        sp.Labels.Y = If(raw, parms.LabY, parms.LabTranY)
        sp.Labels.XVar = sp.Labels.X
        sp.Labels.YVar = sp.Labels.Y
        sp.Labels.T = parms.Labels.T
        sp.EditInteractive = CInt(cells(editRow).Values(0))
        sp.PlotSubType = cells(specRow).PlotSubType
        sp.ShowRadiusPct = cells(specRow).ShowRadiusPct
        sp.ShowAlpha = cells(specRow).ShowAlpha
        sp.ShowNoInt = cells(specRow).ShowNoInt
        Dim points(numObs) As ScatterPlots.PlotArrayType
        For obs As Integer = 1 To Math.Min(numObs, Math.Min(xValues.Length, yValues.Length) - 1)
            If xValues(obs) = Missing OrElse yValues(obs) = Missing Then Continue For
            sp.NumRows += 1
            With points(sp.NumRows)
                .X = xValues(obs)
                .Y = yValues(obs)
                .Group = 1
                .F = 1
                .W = 1
                .Text = obs.ToString
            End With
        Next
        If sp.NumRows > 0 Then PlotWriter2.WritePlot(sp, points, numPlots, fileNames, cells(specRow).ParagraphValues(0), panel)
    End Sub

End Class
End Namespace
