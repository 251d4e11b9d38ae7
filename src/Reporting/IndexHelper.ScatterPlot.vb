Namespace Reporting
Partial Module IndexHelper

    ''' <summary>
    ''' The scatter plot of the paired columns (yValues against xValues, rows 1 to maker.NumRows),
    ''' written as the one-sample procedure writes its plot (PlotWriter2.WritePlot) with the plot
    ''' settings of the settings row; the metafile name is added to plotNames.
    ''' </summary>
    Sub CreateScatterPlot(ByRef maker As ReportTypes.ScatPlotMakeType, ByRef plotCount As Integer, ByRef plotNames() As String,
            ByRef settings As ReportTypes.CellRecord, ByVal editInteractive As Integer, ByRef yValues() As Object, ByRef xValues() As Object,
            ByRef differences() As Double, ByRef rowIndexes() As Integer, ByRef sectionNames() As String,
            ByVal yName As String, ByVal xName As String, ByVal title As String, ByRef variableNames() As String, ByRef panel As FENBEFEN.PanelFrm)
        ' sp is filled field by field and passed, with data, to PlotWriter2.WritePlot.
        Dim sp As ScatterPlots.SpInParmsType
        Dim data() As ScatterPlots.PlotArrayType
        sp.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        sp.EditInteractive = editInteractive
        sp.Overlay = 0
        ' There is one group: GroupName(1) is the y name and every point below gets Group 1.
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.GroupName(1) = yName
        sp.Labels.XVar = xName
        sp.Labels.YVar = yName
        sp.Labels.X = xName
        sp.Labels.Y = yName
        ' An empty title falls back to the y name, and OutMsg repeats whichever title is used.
        sp.Labels.T = If(title = "", yName, title)
        sp.Labels.T1 = ""
        sp.Labels.T2 = ""
        sp.OutMsg = sp.Labels.T
        sp.Labels.XVarDataType = DataTypes.DataKind.Number
        sp.Labels.YVarDataType = DataTypes.DataKind.Number
        ' The plot subtype and display options come from the settings row.
        sp.PlotSubType = settings.PlotSubType
        sp.ShowRadiusPct = settings.ShowRadiusPct
        sp.ShowAlpha = settings.ShowAlpha
        sp.ShowNoInt = settings.ShowNoInt
        ' Points use indexes 1 to NumRows. Each point's text is its row number, and its weight and
        ' frequency are 1. CDbl raises an error on an entry that is not a number, so both columns
        ' need numbers in every row.
        ReDim data(maker.NumRows)
        For row As Integer = 1 To maker.NumRows
            With data(row)
                .Text = CStr(row)
                .W = 1.0#
                .F = 1.0#
                .X = CDbl(xValues(row))
                .Y = CDbl(yValues(row))
                .Group = 1
            End With
        Next row
        sp.NumRows = maker.NumRows
        ' When there are no rows, nothing is written and plotCount and plotNames are left
        ' unchanged.
        If sp.NumRows > 0 Then PlotWriter2.WritePlot(sp, data, plotCount, plotNames, settings.ParagraphValues(0), panel)
    End Sub

End Module
End Namespace
