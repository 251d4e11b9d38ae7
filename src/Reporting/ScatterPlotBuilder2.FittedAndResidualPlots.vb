' Builds two scatter plots from a fitted regression and passes each to PlotWriter2.WritePlot. The
' first shows a fitted value per accepted row plus a straight prediction line across the observed
' X range; the second shows residuals against the same X column. Both methods fill an
' SpInParmsType with labels and group names and a 1-based PlotArrayType array, reading the shared
' CensorSettings coefficients, Matrix, Predictions and Entries. They reuse class fields such as
' Counter, PendingCount, SeriesIndex, Weight and LinePlotParams as scratch state, so each call
' overwrites what the other left there.
Namespace Reporting
Partial Friend NotInheritable Class ScatterPlotBuilder2

    ''' <summary>
    ''' Writes one plot holding the accepted data rows followed by Iterations evenly spaced points
    ''' of the prediction line for predictor SampleSize.
    ''' </summary>
    Private Sub BuildFittedPlot()
        'Obtains regression coefficients for a variable predicted y regression function(X)
        'Fill in prediction line

        Dim d As ScatterPlots.SpInParmsType

        ' Counter picks the Plots entry that supplies the subtype, display flags and the value
        ' passed to WritePlot; PendingCount picks the entry that supplies EditInteractive.
        Counter = 188
        PendingCount = 189
        ' Number of points drawn on the prediction line; CInt rounds the stored value.
        Iterations = CInt(Plots(38).Values(0))
        d.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        d.VariableLabels = LeftPad
        d.EditInteractive = Plots(PendingCount).Values(0)
        d.Overlay = 0
        ' Groups 1 to 4 take data rows through CensorStatus + 1, and group 5 is kept for the line
        ' points.
        d.NumGroups = 5
        ReDim d.GroupName(5)
        d.GroupName(1) = StringTable.GetString(854143)
        d.GroupName(2) = StringTable.GetString(842885)
        d.GroupName(3) = StringTable.GetString(854172)
        d.GroupName(4) = StringTable.GetString(854199)
        d.GroupName(5) = StringTable.GetString(568862)
        d.Labels.YVarDataType = DataTypes.DataKind.Number
        With CensorSettings
            ' These label cases match the Y values computed below: 2, 4, 6 and 8 are plotted as
            ' natural logs, 1 as base 10 logs and 3, 5 and 7 unchanged. Any other distribution
            ' leaves the label unset.
            Select Case .distribution
                Case 2, 4, 6, 8
                    d.Labels.YVar = StringTable.GetString(919314) & _variableNames(1) & StringTable.GetString(36888)
                Case 1
                    d.Labels.YVar = StringTable.GetString(911926) & _variableNames(1) & StringTable.GetString(36888)
                Case 3, 5, 7
                    d.Labels.YVar = _variableNames(1)
            End Select
        End With
        ' Only when SampleSize and SeedValue are both 1 does the X label show a log scale or
        ' stress transform; otherwise it is the plain variable name, with its data type looked up
        ' from the variable.
        If SampleSize = 1 And SeedValue = 1 Then
            'If No Intercept and simple regression and no transform of X
            With CensorSettings
                If .StressA = 0 Then
                    Select Case .distribution
                        Case 1
                            d.Labels.XVar = StringTable.GetString(911926) & _variableNames(SampleSize + 1) & StringTable.GetString(36888)
                        Case 2, 4, 6, 8
                            d.Labels.XVar = StringTable.GetString(919314) & _variableNames(SampleSize + 1) & StringTable.GetString(36888)
                        Case 3, 5, 7
                            d.Labels.XVar = _variableNames(SampleSize + 1)
                    End Select
                Else
                    With d.Labels
                        ' Trim turns the numeric StressA into text, so the label reads StressA,
                        ' the variable name and StressB joined by fixed strings.
                        .XVar = Trim(CensorSettings.StressA) & StringTable.GetString(1172294) & _variableNames(SampleSize + 1) & StringTable.GetString(339469) & Trim(CStr(CensorSettings.StressB)) & StringTable.GetString(36888)
                    End With
                End If
                d.Labels.XVarDataType = DataTypes.DataKind.Number
            End With
        Else
            d.Labels.XVar = _variableNames(SampleSize + 1)
            d.Labels.XVarDataType = CellWriter.GetVariableDataType(Values(SampleSize + 1).VarNo)
        End If
        d.Labels.X = d.Labels.XVar
        d.Labels.Y = d.Labels.YVar
        ' Title joins the Y and X labels around a fixed separator.
        d.Labels.T = d.Labels.Y & StringTable.GetString(567973) & d.Labels.X
        d.Labels.T1 = ""
        d.Labels.T2 = ""
        d.Labels.G = StringTable.GetString(454440)
        d.OutMsg = StringTable.GetString(567933) & d.Labels.T

        Dim e() As ScatterPlots.PlotArrayType

        d.PlotSubType = Plots(Counter).ItemSubType
        d.ShowRadiusPct = Plots(Counter).ShowRadiusPct
        d.ShowAlpha = Plots(Counter).ShowAlpha
        d.ShowNoInt = Plots(Counter).ShowNoInt
        ' Room for every data row plus every line point; ReDim gives indices 0 to NumRows, and
        ' since SeriesIndex is incremented before use, slot 0 is never filled.
        d.NumRows = EndRow + Iterations
        ReDim e(d.NumRows)
        SeriesIndex = 0
        ' Extremes are seeded inverted so the first accepted X replaces both, giving the range the
        ' prediction line later spans.
        LinePlotParams.XMax = -1.7E+308
        LinePlotParams.XMin = 1.7E+308
        For _pointIndex = 1 To EndRow
            ' Rows with a negative CensorStatus, or a prediction at or below -1.7E+308, are left
            ' out.
            If Entries(_pointIndex).CensorStatus >= 0 And Predictions(_pointIndex) > -1.7E+308 Then

                SeriesIndex = SeriesIndex + 1

                With e(SeriesIndex)
                    .Text = _pointIndex.ToString
                    .W = 1
                    .F = Entries(_pointIndex).Freq
                    ' CensorStatus 0 maps to group 1.
                    .Group = Entries(_pointIndex).CensorStatus + 1
                    ' X comes from variable SampleSize + 1 of the design matrix for this row, the
                    ' same column the residual plot uses.
                    .X = Matrix(SampleSize + 1, _pointIndex)
                    If .X < LinePlotParams.XMin Then LinePlotParams.XMin = .X
                    If .X > LinePlotParams.XMax Then LinePlotParams.XMax = .X
                    '   Calculate the fitted dependent variable
                    Select Case CensorSettings.distribution
                        Case 2, 4, 6, 8    'Data is Transformed
                            .Y = Math.Log(Predictions(_pointIndex))
                        Case 1
                            .Y = MathHelper.CommonLog(Predictions(_pointIndex))
                        Case 3, 5, 7   'Untransformed
                            .Y = Predictions(_pointIndex)
                    End Select
                End With
            End If
        Next _pointIndex

        'Now determine the actual regression line
        Ratio = ((LinePlotParams.XMax - LinePlotParams.XMin) / (Iterations - 1))
        ' Ratio spaces the line points from XMin to XMax, and Tolerance starts one step below XMin
        ' because the loop adds Ratio before using it; with XMin 2, XMax 10 and Iterations 5,
        ' Ratio is 2 and the X values are 2, 4, 6, 8 and 10.
        Tolerance = LinePlotParams.XMin - Ratio
        ' Weight becomes the intercept plus B(k + 1) times Ave(k + 1) for every predictor k except
        ' SampleSize, holding the other predictors at their averages; the SampleSize term is added
        ' per point below.
        Weight = CensorSettings.B(1)   'offset
        For LayerCount = 1 To ReplicateCount
            If LayerCount <> SampleSize Then
                ' For predictor 1 with SeedValue 1, its average is first passed through
                ' ComputeTransformedValue with the stress settings and log flag.
                If LayerCount = 1 And SeedValue = 1 Then
                    Weight = Weight + CensorSettings.B(LayerCount + 1) * LikelihoodCalculator.ComputeTransformedValue(CensorSettings.Ave(LayerCount + 1), CensorSettings.StressA, CensorSettings.StressB, CensorSettings.LogFlag)
                Else
                    Weight = Weight + CensorSettings.B(LayerCount + 1) * CensorSettings.Ave(LayerCount + 1)
                End If
            End If
        Next LayerCount

        For _pointIndex = 1 To Iterations
            SeriesIndex = SeriesIndex + 1
            With e(SeriesIndex)
                .Text = _pointIndex.ToString
                .W = 1
                .F = 1
                .Group = 5

                Tolerance = Tolerance + Ratio
                ' Each line point is Weight plus the SampleSize coefficient times X, a straight
                ' line; unlike the data points its Y is not passed through a log here.
                Offset = Weight + CensorSettings.B(SampleSize + 1) * Tolerance
                .X = Tolerance
                .Y = Offset
            End With
        Next _pointIndex

        ' Lets pending UI events run before the plot is written.
        ProgressReporter.DoEvents()
        ' NumRows is cut to the filled count because rows skipped by the filter leave unused
        ' trailing slots.
        If SeriesIndex > 0 Then
            d.NumRows = SeriesIndex
            Call PlotWriter2.WritePlot(d, e, StartColumn, GroupNames, Plots(Counter).Values(0), _panel)
        End If
    End Sub

    ''' <summary>
    ''' Writes one plot of per-row residuals against predictor SampleSize, with no fitted line.
    ''' </summary>
    Private Sub BuildResidualPlot()
        '  Display Residual vs X Theoretical

        'calculates residuals (Y -Bx) and plots vs. specified x
        'Obtains regression coefficients

        Dim d As ScatterPlots.SpInParmsType

        ' Different Plots entries from the fitted plot, read the same way for flags,
        ' EditInteractive and the value passed to WritePlot.
        Counter = 94
        PendingCount = 95
        d.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        d.Overlay = 0
        ' Only the four CensorStatus groups are needed, as no line points are added.
        d.NumGroups = 4
        ReDim d.GroupName(4)
        d.GroupName(1) = StringTable.GetString(854143)
        d.GroupName(2) = StringTable.GetString(842885)
        d.GroupName(3) = StringTable.GetString(854172)
        d.GroupName(4) = StringTable.GetString(854199)
        d.Labels.G = StringTable.GetString(454440)
        d.Labels.T1 = ""
        d.Labels.T2 = ""
        d.Labels.YVar = StringTable.GetString(13674)
        d.Labels.YVarDataType = DataTypes.DataKind.Number
        If SampleSize = 1 And SeedValue = 1 Then
            'If No Intercept and simple regression and no transform of X
            With CensorSettings
                If .StressA = 0 Then
                    Select Case .distribution
                        Case 1
                            d.Labels.XVar = StringTable.GetString(911926) & _variableNames(SampleSize + 1) & StringTable.GetString(36888)
                        Case 2, 4, 6, 8
                            d.Labels.XVar = StringTable.GetString(919314) & _variableNames(SampleSize + 1) & StringTable.GetString(36888)
                        Case 3, 5, 7
                            d.Labels.XVar = _variableNames(SampleSize + 1)
                    End Select
                Else
                    With d.Labels
                        .XVar = Trim(CensorSettings.StressA) & StringTable.GetString(1172294) & _variableNames(SampleSize + 1) & StringTable.GetString(339469) & Trim(CStr(CensorSettings.StressB)) & StringTable.GetString(36888)
                    End With
                End If
                d.Labels.XVarDataType = DataTypes.DataKind.Number
            End With
        Else
            d.Labels.XVar = _variableNames(SampleSize + 1)
            d.Labels.XVarDataType = CellWriter.GetVariableDataType(Values(SampleSize + 1).VarNo)
        End If
        d.Labels.X = d.Labels.XVar
        d.Labels.Y = d.Labels.YVar
        d.Labels.T = d.Labels.Y & StringTable.GetString(567973) & d.Labels.X
        d.Labels.G = StringTable.GetString(454440)
        d.OutMsg = StringTable.GetString(1337042) & d.Labels.X

        d.VariableLabels = LeftPad
        d.EditInteractive = Plots(PendingCount).Values(0)
        d.PlotSubType = Plots(Counter).ItemSubType
        d.ShowRadiusPct = Plots(Counter).ShowRadiusPct
        d.ShowAlpha = Plots(Counter).ShowAlpha
        d.ShowNoInt = Plots(Counter).ShowNoInt
        ' Sized for data rows alone since no line points follow.
        d.NumRows = EndRow
        Dim e() As ScatterPlots.PlotArrayType
        ReDim e(d.NumRows)
        SeriesIndex = 0
        With CensorSettings
            LinePlotParams.XMax = -1.7E+308
            LinePlotParams.XMin = 1.7E+308
            For _pointIndex = 1 To EndRow
                ' Same row filter as the fitted plot, so both plots show the same rows.
                If Entries(_pointIndex).CensorStatus >= 0 And Predictions(_pointIndex) > -1.7E+308 Then
                    SeriesIndex = SeriesIndex + 1
                    e(SeriesIndex).Text = _pointIndex.ToString
                    e(SeriesIndex).W = 1
                    e(SeriesIndex).F = Entries(_pointIndex).Freq
                    e(SeriesIndex).Group = Entries(_pointIndex).CensorStatus + 1
                    e(SeriesIndex).X = Matrix(SampleSize + 1, _pointIndex)
                    If e(SeriesIndex).X < LinePlotParams.XMin Then LinePlotParams.XMin = e(SeriesIndex).X
                    If e(SeriesIndex).X > LinePlotParams.XMax Then LinePlotParams.XMax = e(SeriesIndex).X
                    ' Weight is reset for each row and becomes the sum over k from 1 to Nx1 of
                    ' B(k) times Matrix(k, row); with Nx1 2, B of 1 and 0.5 and matrix values 1
                    ' and 4, Weight is 3, and the residual is the scaled prediction minus 3.
                    Weight = 0
                    For LayerCount = 1 To .Nx1
                        Weight = Weight + .B(LayerCount) * Matrix(LayerCount, _pointIndex)
                    Next LayerCount
                    'Calculate residuals
                    Select Case .distribution
                        ' Residuals are taken on the same scale as the fitted plot's Y: natural or
                        ' base 10 logs or unchanged, depending on the distribution.
                        Case 2, 4, 6, 8
                            e(SeriesIndex).Y = Math.Log(Predictions(_pointIndex)) - Weight
                        Case 1
                            e(SeriesIndex).Y = MathHelper.CommonLog(Predictions(_pointIndex)) - Weight
                        Case 3, 5, 7
                            e(SeriesIndex).Y = Predictions(_pointIndex) - Weight
                    End Select
                End If
            Next _pointIndex
        End With

        ' As in the fitted plot, NumRows is trimmed to the rows actually filled, and nothing is
        ' written when every row was skipped.
        If SeriesIndex > 0 Then
            d.NumRows = SeriesIndex
            Call PlotWriter2.WritePlot(d, e, StartColumn, GroupNames, Plots(Counter).Values(0), _panel)
        End If
    End Sub
End Class
End Namespace
