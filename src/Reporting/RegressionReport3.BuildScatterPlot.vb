' Builds a scatter plot of scaled coefficients against their position and passes it to the plot
' writer. Plot options, the edit flag and the variable labels come from three output sections
' chosen by index; axis labels are fixed. Points 1 to _order all go in one group with unit weight.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReport3

    '------------------------------------
    Private Sub BuildScatterPlot(ByVal plotOption As Integer, ByVal editOption As Integer, ByVal labelOption As Integer)

        Dim Temp As ScatterPlots.SpInParmsType
        Dim Plot() As ScatterPlots.PlotArrayType

        Temp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        Temp.VariableLabels = _outputSections(labelOption).ParagraphValues(0)

        Temp.EditInteractive = _outputSections(editOption).ParagraphValues(0)
        Temp.PlotSubType = _outputSections(plotOption).PlotSubType
        Temp.ShowRadiusPct = _outputSections(plotOption).ShowRadiusPct
        Temp.ShowAlpha = _outputSections(plotOption).ShowAlpha
        Temp.ShowNoInt = _outputSections(plotOption).ShowNoInt
        Temp.Overlay = 0
        Temp.NumGroups = 1
        ' Group arrays are 1-based here, so slot 0 stays unused.
        ReDim Temp.GroupName(1)
        Temp.GroupName(1) = "Sum of Ranks (T+)"
        Temp.Labels.G = "Count"

        Temp.Labels.T1 = ""
        Temp.Labels.T2 = ""
        Temp.Labels.YVar = "Wilcoxon Statistic"
        Temp.Labels.XVar = "Sample Number"
        Temp.Labels.X = Temp.Labels.XVar
        Temp.Labels.Y = Temp.Labels.YVar
        Temp.Labels.T = Temp.Labels.Y & " vs " & Temp.Labels.X
        Temp.Labels.G = ""
        Temp.OutMsg = "Scatter Plot of Run Means and Standard Deviations"
        Temp.Labels.XVarDataType = DataTypes.DataKind.Number
        Temp.Labels.YVarDataType = DataTypes.DataKind.Number

        Temp.NumRows = _order
        ' The array holds _order + 1 entries, and entry 0 keeps default values.
        ReDim Plot(Temp.NumRows)
        ' The class field _rowIndex is the loop counter, so it stays at _order + 1 after the loop
        ' when _order is 1 or more.
        For _rowIndex = 1 To _order
            With Plot(_rowIndex)
                .Text = _rowIndex.ToString
                .W = 1
                .F = 1
                .Group = 1

                .X = _rowIndex
                ' With coefficient 0.2 and scale factor 2, Y is 0.4. When _varCount is 1, Y
                ' becomes 0.6.
                .Y = _coefficients(_rowIndex) * _scaleFactor
                'Transform to 1 - prob for Neg Correl.
                If _varCount = 1 Then .Y = 1 - .Y
            End With
        Next _rowIndex


        ' Lets pending UI events run before the plot is drawn.
        ProgressReporter.DoEvents()
        ' With _order at 0 or below, nothing is plotted.
        If _order > 0 Then PlotWriter2.WritePlot(Temp, Plot, _detailRows, _predictorNames, _outputSections(plotOption).ParagraphValues(0), _panel)

    End Sub


End Class
End Namespace
