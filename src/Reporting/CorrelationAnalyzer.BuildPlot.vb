' Plots pairs of values taken from opposite ends of Deviations: for each pair, X is the upper
' value minus the lower one and Y is their mean. Plot settings come from report sections 147 and
' 148 and the string table, and the finished points go to PlotWriter2.WritePlot.
Namespace Reporting
Partial Friend NotInheritable Class CorrelationAnalyzer
    Public Sub BuildPlot()
        Dim numObs As Integer = CInt(PooledStats.N)
        ' With fewer than four observations nothing is drawn; four observations give two points.
        If numObs < 4 Then Exit Sub
        Dim pointCount As Integer
        Dim remainder As Integer
        Dim numRows As Integer
        Dim upperIndex As Integer
        Dim ScatPlt As ScatterPlots.SpInParmsType
        With ScatPlt
            .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            .VariableLabels = RunningCount
            .EditInteractive = CInt(ReportSections(148).ParagraphValues(0))

            .Overlay = 0 'Overlay is on (columns)
            .NumGroups = 1
            ' Index 1 is the single group that every point below is assigned to.
            ReDim .GroupName(.NumGroups)
            .GroupName(1) = StringTable.GetString(120110) 'Matrix Plot

            .Labels.XVar = StringTable.GetString(808044) 'col for first selected variable
            .Labels.YVar = StringTable.GetString(180489) 'col for second selected variable

            .Labels.T = StringTable.GetString(597136)
            .DataLabelVar = 0 'No labels for points
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T1 = "" 'T1
            .Labels.T2 = "" 'T2
            .Labels.G = StringTable.GetString(26420) 'G
            .OutMsg = .Labels.T

            .Labels.XVarDataType = DataTypes.DataKind.Number
            .Labels.YVarDataType = DataTypes.DataKind.Number

            .PlotSubType = ReportSections(147).PlotSubType
            .ShowRadiusPct = ReportSections(147).ShowRadiusPct
            .ShowAlpha = ReportSections(147).ShowAlpha
            .ShowNoInt = ReportSections(147).ShowNoInt

            ' CInt rounds half to even, so the check below turns this into the floor of half: 7
            ' gives CInt(3.5)=4, remainder 3, so 3 pairs.
            numRows = CInt(numObs / 2)
            remainder = numObs - numRows
            If remainder < numRows Then numRows = remainder
            .NumRows = numRows

            ' Points are filled from index 1 upward; index 0 stays empty.
            Dim PlotArray(numRows) As ScatterPlots.PlotArrayType
            pointCount = 0

            For CurrentPairIndex = 1 To numRows
                pointCount = pointCount + 1
                ' Pairs element i with its mirror from the end: with 7 observations, 1 with 7, 2
                ' with 6, 3 with 5, leaving the middle one out.
                upperIndex = numObs - CurrentPairIndex + 1
                With PlotArray(pointCount)

                    .Text = CurrentPairIndex.ToString
                    .W = 1
                    .F = 1
                    .X = Deviations(upperIndex) - Deviations(CurrentPairIndex)
                    .Y = (Deviations(upperIndex) + Deviations(CurrentPairIndex)) / 2
                    .Group = 1
                End With 'PlotArray
            Next CurrentPairIndex
            If pointCount > 0 Then
                .NumRows = pointCount

                PlotWriter2.WritePlot(ScatPlt, PlotArray, Rank, XLabels, ReportSections(147).ParagraphValues(0), _panelForm)
            End If
        End With 'ScatPlt

    End Sub
End Class
End Namespace
