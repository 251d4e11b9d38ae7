Namespace Reporting
Partial Module IndexHelper

    ''' <summary>
    ''' The scatter plot of a paired sample: yValues against xValues for rows 1 to make.NumRows,
    ''' each point labelled by its data row (rows), titled title with axis titles xTitle and
    ''' yTitle; a nonzero identity adds the line Y = X. Its settings come from the plot cell
    ''' settings (edited there when it asks for it), and its file is added to fileNames.
    ''' </summary>
    Sub CreateScatterPlot(ByRef make As ReportTypes.ScatPlotMakeType, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef settings As ReportTypes.CellRecord, ByVal identity As Integer, ByRef yValues() As Object, ByRef xValues() As Object, ByRef differences() As Double, ByRef rows() As Integer, ByRef groupNames() As String, ByVal yTitle As String, ByVal xTitle As String, ByVal title As String, ByRef variableNames() As String, ByRef panel As FENBEFEN.PanelFrm)
        Dim n As Integer = make.NumRows
        If n <= 0 OrElse xValues Is Nothing OrElse yValues Is Nothing Then Exit Sub
        n = Math.Min(n, Math.Min(UBound(xValues), UBound(yValues)))
        Dim sp As ScatterPlots.SpInParmsType
        sp.NumRows = n
        sp.NumGroups = 1
        ReDim sp.GroupName(1)
        sp.Labels.X = xTitle : sp.Labels.XVar = xTitle
        sp.Labels.Y = yTitle : sp.Labels.YVar = yTitle
        sp.Labels.T = title : sp.Labels.T1 = ""
        sp.Labels.XVarDataType = DataTypes.DataKind.Number
        sp.Labels.YVarDataType = DataTypes.DataKind.Number
        sp.EditInteractive = CInt(MathHelper.ReadDouble(CStr(settings.EditInteractive(0))))
        sp.PlotSubType = settings.chartsubtype
        sp.ShowRadiusPct = settings.ShowRadiusPct
        sp.ShowAlpha = settings.ShowAlpha
        sp.ShowNoInt = settings.ShowNoInt
        Dim data(n) As ScatterPlots.PlotArrayType
        For i As Integer = 1 To n
            data(i).X = If(IsNumeric(xValues(i)), CDbl(xValues(i)), -1.7E+308)
            data(i).Y = If(IsNumeric(yValues(i)), CDbl(yValues(i)), -1.7E+308)
            data(i).Text = If(rows IsNot Nothing AndAlso i <= UBound(rows), rows(i).ToString(), i.ToString())
            data(i).Group = 1 : data(i).F = 1 : data(i).W = 1
        Next
        Dim inString As String = CStr(settings.ParagraphValues(0))
        PlotWriter2.AddMetaFile(sp, numPlots, fileNames, "ScatterPlot")
        Dim window As FENBEFEN.ScatterPlotFrm1 = AppContext.ActiveDocument.ScatterPlotFrm1
        PlotWriter2.EditSettings(window, window.PlotSetup, sp, data, inString)
        settings.ParagraphValues(0) = inString
        PlotWriter2.DrawScatterPlot(sp, data, False, If(identity <> 0, Function(group As Integer, x As Double) x, Nothing))
    End Sub

End Module
End Namespace
