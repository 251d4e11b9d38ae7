Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    ''' <summary>The probability and box plots name the variables as the panel's option 72 asks.</summary>
    Private Sub sngBoxPlot()
        _factorCursor = CInt(_chartElements(72).ParagraphValues(0))
    End Sub

    ''' <summary>Histograms of the current look's two samples, drawn as the two-sample path draws them.</summary>
    Private Sub RenderHistograms()
        With _looks(_currentIndex)
            PlotRenderer.CreateHistogram("", _chartElements(24).ParagraphValues(0), CInt(_chartElements(25).ParagraphValues(0)), _chartElements(24).PlotIndex, .NumPlots, _stringArrayOne, CInt(.Nobs(1)), .X1, StringTable.GetString(39112), _dataSource, _panel)
            ProgressReporter.DoEvents()
            PlotRenderer.CreateHistogram("", _chartElements(24).ParagraphValues(0), CInt(_chartElements(25).ParagraphValues(0)), _chartElements(24).PlotIndex, .NumPlots, _stringArrayOne, CInt(.Nobs(2)), .X2, StringTable.GetString(39112), _dataTag, _panel)
        End With
    End Sub

    ''' <summary>Normal probability plots of the current look's two samples.</summary>
    Private Sub RenderProbabilityPlots()
        With _looks(_currentIndex)
            PlotRenderer.CreateProbPlot(_chartElements(28), _chartElements(29), _factorCursor, .NumPlots, _stringArrayOne, CInt(.Nobs(1)), .X1, _dataSource, _panel, 1, 0)
            ProgressReporter.DoEvents()
            PlotRenderer.CreateProbPlot(_chartElements(28), _chartElements(29), _factorCursor, .NumPlots, _stringArrayOne, CInt(.Nobs(2)), .X2, _dataTag, _panel, 1, 0)
        End With
    End Sub

    ''' <summary>
    ''' The group sequential chart: each look's Z statistic against its information, with the
    ''' efficacy, harm and futility bounds of look 0's design.
    ''' </summary>
    Private Sub RenderGroupSequentialPlot()
        Dim numStages As Integer = _looks(0).NumStages
        If numStages < 1 Then Exit Sub
        Dim parms As ScatterPlots.SpInParmsType
        Dim points(numStages) As ScatterPlots.PlotArrayType
        parms.CurveFitFlag = 3
        parms.Formtype = Enums._FormType.GrpSeqFrm
        parms.VariableLabels = _factorCursor
        parms.NumRows = numStages
        parms.Labels.XVarDataType = DataTypes.DataKind.Number
        parms.Labels.YVarDataType = DataTypes.DataKind.Number
        parms.GSParms.Initialize()
        parms.GSParms.GSPlotType = 3
        parms.GSParms.GSDesign = _looks(0).GSDesign
        parms.GSParms.GSDirection = _looks(0).AlternativeHypo
        For look As Integer = 1 To numStages
            With points(look)
                .W = 1 : .F = 1 : .Group = 1
                .Y = _looks(look).Z
                .X = _looks(0).InfoVal(look)
                ReDim .GS(0)
                .GS(0).Eff1 = _looks(0).BE.HiBndZ(look)
                .GS(0).Eff2 = _looks(0).BH.LoBndZ(look)
                .GS(0).Fut1 = _looks(0).BFE.LoBndZ(look)
                .GS(0).Fut2 = _looks(0).BFH.HiBndZ(look)
                .GS(0).Info = _looks(0).InfoVal(look)
                .GS(0).Look = look
            End With
        Next look
        PlotDriver.PlotSpline(0, parms, points, _design.NumPlots, _stringArrayOne, _chartElements(166).ParagraphValues(0), _panel)
    End Sub

End Class
End Namespace
