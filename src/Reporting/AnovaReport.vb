Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The box plot procedures: box (74, 110), dot (76, 112), percentile (79, 113), density (82, 114),
''' error-bar (88, 111), histogram (176, 115) and combined plots (116, 117) of the values of each
''' group, and the error-bar charts of group summaries (391, 392). The run switch's form type names
''' the plot; the box plot window's form of that plot (BoxPlotRendering) draws it, one factor or
''' two. The report is the table of what the plot draws of each group and the plot.
''' </summary>
Friend NotInheritable Class AnovaReport

    ' Panel cells: the variables, the group variables of the first and second factor, the plot's
    ' settings and its check box (edit the plot before it is drawn); for the summaries the error
    ' input (1 a plus-or-minus column, 2 lower and upper limit columns) and those columns.
    Private Const VariablesCell As Integer = 1
    Private Const FirstGroupCell As Integer = 2
    Private Const SecondGroupCell As Integer = 3
    Private Const PlotCell As Integer = 6
    Private Const ErrorInputCell As Integer = 25
    Private Const DeltaCell As Integer = 26
    Private Const LowerCell As Integer = 27
    Private Const UpperCell As Integer = 28

    Private _cells() As ReportTypes.CellRecord
    Private _panel As FENBEFEN.PanelFrm
    Private _kind As _FormType
    Private _report As PlotTableReport

    ''' <summary>The plot form of the run switch's form type.</summary>
    Private Shared Function PlotForm(ByVal formType As _FormType) As _FormType
        Select Case formType
            Case _FormType.Anova : Return _FormType.BoxPlotFrm1
            Case _FormType.NCCurve : Return _FormType.BoxPlotFrm2
            Case _FormType.OneWayANOVA : Return _FormType.DotPlotFrm1
            Case _FormType.LatinSquare : Return _FormType.DotPlotFrm2
            Case _FormType.TwoWayANOVA : Return _FormType.PercentileFrm1
            Case _FormType.CrossOver : Return _FormType.PercentileFrm2
            Case _FormType.OneWayCovariance : Return _FormType.DensityPlotFrm1
            Case _FormType.LogisticRegression : Return _FormType.DensityPlotFrm2
            Case _FormType.ConditionalLogisticsRegTTEQ : Return _FormType.ErrorBarFrm1
            Case _FormType.OneWayDunnett : Return _FormType.ErrorBarFrm2
            Case _FormType.ANOVABlocking : Return _FormType.HistogramFrm1
            Case _FormType.StepwiseLogisticRegression : Return _FormType.HistogramFrm2
            Case _FormType.BestSubsetsLogisticRegression : Return _FormType.ComboFrm1
            Case Else : Return _FormType.ComboFrm2
        End Select
    End Function

    Friend Sub RunAnalysis(ByVal formType As _FormType, ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        _cells = cells
        _panel = panel
        _kind = PlotForm(formType)
        Dim summaries As Boolean = (procedureId = 391 OrElse procedureId = 392)
        PlotTableReport.Run(Sub() Plots(summaries))
    End Sub

    Private Sub Plots(ByVal summaries As Boolean)
        Dim twoFactors As Boolean = (_kind = _FormType.BoxPlotFrm2 OrElse _kind = _FormType.DotPlotFrm2 OrElse _kind = _FormType.PercentileFrm2 OrElse _kind = _FormType.DensityPlotFrm2 OrElse _kind = _FormType.ErrorBarFrm2 OrElse _kind = _FormType.HistogramFrm2 OrElse _kind = _FormType.ComboFrm2)
        Dim variables() As Factors.FactorType = PlotTableReport.Variables(_cells(VariablesCell).Values(0), 997236)
        If variables Is Nothing Then Exit Sub
        Dim first As New PlotGroups(_cells(FirstGroupCell).Values(0))
        Dim second As New PlotGroups(If(twoFactors, _cells(SecondGroupCell).Values(0), ""))
        _report = New PlotTableReport()
        If summaries Then
            PlotSummaries(variables(1), first, second)
        ElseIf first.Given AndAlso (second.Given OrElse Not twoFactors) Then
            ' Each variable is plotted by the groups.
            For Each variable As Factors.FactorType In variables.Skip(1)
                PlotValues({variable}, first, second)
            Next
        Else
            ' The variables are the levels of the factor no group variable gives.
            PlotValues(variables.Skip(1).ToArray(), first, second)
        End If
        _report.Finish(_panel)
    End Sub

    ''' <summary>
    ''' One plot of the values of the variables: a group variable given is a factor of its groups,
    ''' and the variables are a factor of their own when there is more than one of them or no group
    ''' variable (the first factor unless a first group variable is given).
    ''' </summary>
    Private Sub PlotValues(ByVal variables() As Factors.FactorType, ByVal first As PlotGroups, ByVal second As PlotGroups)
        Dim byVariable As Boolean = Not first.Given OrElse (variables.Length > 1 AndAlso Not second.Given)
        Dim variableNames() As String = {""}.Concat(variables.Select(Function(f) ColumnWriter.FormatFactor(f, 0, 0))).ToArray()
        Dim names1() As String = If(first.Given, first.Names(), variableNames)
        Dim names2() As String = If(second.Given, second.Names(), If(first.Given AndAlso byVariable, variableNames, Nothing))
        Dim values As New List(Of Double) From {0}, levels1 As New List(Of Integer) From {0}, levels2 As New List(Of Integer) From {0}
        For v As Integer = 0 To variables.Length - 1
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                Dim value As Double? = PlotGroups.ValueAt(variables(v), row)
                If value Is Nothing Then Continue For
                Dim level1 As Integer = If(first.Given, first.GroupOf(row), v + 1)
                Dim level2 As Integer = If(second.Given, second.GroupOf(row), If(first.Given AndAlso byVariable, v + 1, 1))
                If level1 = 0 OrElse level2 = 0 Then Continue For
                values.Add(value.Value) : levels1.Add(level1) : levels2.Add(level2)
            Next
        Next
        Dim responseName As String = If(variables.Length = 1, variableNames(1), "")
        Dim title As String = String.Join(", ", variableNames.Skip(1))
        Dim box As BoxPlotRendering.BoxPlotInStructure
        ReportWriter4.BoxPlotByGroups(values.Count - 1, names1.Length - 1, If(names2 Is Nothing, 1, names2.Length - 1), values.ToArray(), levels1.ToArray(), levels2.ToArray(), names1, names2, first.Title, responseName, second.Title, title, "", box)
        WritePlot(box, title)
    End Sub

    ''' <summary>
    ''' The error bars of group summaries: each row one group (of the label columns, or the row
    ''' itself), its value in the variable and its bar from the plus-or-minus column or the limit
    ''' columns.
    ''' </summary>
    Private Sub PlotSummaries(ByVal variable As Factors.FactorType, ByVal first As PlotGroups, ByVal second As PlotGroups)
        Dim errorInput As Integer = CInt(Val(_cells(ErrorInputCell).Values(0)))
        Dim delta As Factors.FactorType = PlotGroups.Column(_cells(DeltaCell).Values(0)), lower As Factors.FactorType = PlotGroups.Column(_cells(LowerCell).Values(0)), upper As Factors.FactorType = PlotGroups.Column(_cells(UpperCell).Values(0))
        Dim rows As New List(Of Integer) From {0}
        Dim values As New List(Of Double) From {0}, levels1 As New List(Of Integer) From {0}, levels2 As New List(Of Integer) From {0}
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim value As Double? = PlotGroups.ValueAt(variable, row)
            If value Is Nothing Then Continue For
            Dim level1 As Integer = If(first.Given, first.GroupOf(row), rows.Count)
            Dim level2 As Integer = If(second.Given, second.GroupOf(row), 1)
            If level1 = 0 OrElse level2 = 0 Then Continue For
            rows.Add(row) : values.Add(value.Value) : levels1.Add(level1) : levels2.Add(level2)
        Next
        Dim names1() As String = If(first.Given, first.Names(), rows.Select(Function(r) CStr(r)).ToArray())
        Dim names2() As String = If(second.Given, second.Names(), Nothing)
        Dim name As String = ColumnWriter.FormatFactor(variable, 0, 0)
        Dim box As BoxPlotRendering.BoxPlotInStructure
        ReportWriter4.BoxPlotByGroups(values.Count - 1, names1.Length - 1, If(names2 Is Nothing, 1, names2.Length - 1), values.ToArray(), levels1.ToArray(), levels2.ToArray(), names1, names2, first.Title, name, second.Title, name, "", box)
        box.SPL.ProcDataInputType = _ProcDataInputType.Summary
        box.SPL.YErrorInputType = CType(errorInput, _UserErrorInputType)
        For k As Integer = 1 To rows.Count - 1
            With box.XYData(k).ErrY
                .UserDelta = If(PlotGroups.ValueAt(delta, rows(k)), 0)
                .UserLowerBound = If(PlotGroups.ValueAt(lower, rows(k)), Missing)
                .UserUpperBound = If(PlotGroups.ValueAt(upper, rows(k)), Missing)
            End With
        Next
        WritePlot(box, name)
    End Sub

    Private Const Missing As Double = -1.7E+308

    ''' <summary>
    ''' The table of what the plot of box draws of each group (the error bars' center and ends, or
    ''' the mean, the whiskers' ends and the quartiles), then the plot.
    ''' </summary>
    Private Sub WritePlot(ByRef box As BoxPlotRendering.BoxPlotInStructure, ByVal title As String)
        Dim settings As String = CStr(_cells(PlotCell).Values(0))
        Dim plot As BoxPlotRendering.BoxPlotStructure
        plot.PreparePlot(_kind, box.SPL.ProcDataInputType, settings)
        plot.PD.N = box.SPL.NumRows
        plot.PD.NumGroups = box.SPL.NumGroups
        Dim values() As Double = Nothing, upper() As Double = Nothing, lower() As Double = Nothing, order() As Integer = Nothing, groups() As Integer = Nothing
        Dim texts() As String = Nothing, summaries() As ScatterPlots.FiveNumberSummaryType = Nothing
        Dim trace As ScatterPlots.DensityTraceType, densities(,) As CategoryModels.DensityPoint = Nothing
        Dim rows As New List(Of Object())
        Dim heads() As String
        If box.SPL.ProcDataInputType = _ProcDataInputType.Summary Then
            BoxPlotRendering.PrepareErrorBarData(box.SPL.YErrorInputType, plot, box.XYData, values, upper, lower, order, groups, texts, summaries)
        ElseIf box.SPL.NumRows > 0 Then
            BoxPlotRendering.PrepareBoxData(plot, box.XYData, values, order, groups, texts, trace, densities, summaries)
        End If
        If plot.ErrBar.ShowErrorBar <> 0 Then
            heads = {"", "N", "Center", "Lower", "Upper"}
        Else
            heads = {"", "N", "Mean", "Lower whisker", "Q1", "Median", "Q3", "Upper whisker"}
        End If
        For group As Integer = 1 To If(summaries Is Nothing, 0, summaries.Length - 1)
            If summaries(group).N = 0 Then Continue For
            If plot.ErrBar.ShowErrorBar <> 0 Then
                rows.Add({box.SPL.GroupName(group), summaries(group).N, plot.ErrBar.Mean(group), plot.ErrBar.ErrLow(group), plot.ErrBar.ErrHigh(group)})
            Else
                With summaries(group)
                    rows.Add({box.SPL.GroupName(group), .N, .Mean, .LowerAdjacent, .Q25, .Q50, .Q75, .UpperAdjacent})
                End With
            End If
        Next
        _report.WriteTable(title, box.SPL.Labels.X, heads, rows)
        Dim plotCount As Integer = 0
        Dim fileNames() As String = Nothing
        ReportWriter4.ShowPlotForm(_kind, ReportWriter4.FormOption.None, box.SPL.NumRows, box, plotCount, fileNames, settings, CInt(_cells(PlotCell + 1).Values(0)), _panel, True)
        _cells(PlotCell).Values(0) = settings
        _report.WritePictures(title, plotCount, fileNames)
    End Sub

End Class
End Namespace
