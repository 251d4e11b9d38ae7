' Builds the report by adding each enabled section and then the per-variable plots of a fitted
' regression. RenderSections checks one flag per section in a fixed order; for each nonzero flag
' it adds a section entry at StartRow and calls that section's writer, then builds the graphs and
' adds the section headers. BuildPlotSeries uses the class field SampleSize as its loop counter,
' and BuildPlotData reads that field to pick which predictor to plot. BuildPlotData puts the
' observed points and an evenly spaced fitted line into one array, then hands that array to the
' plot writer.
Namespace Reporting
    Partial Friend NotInheritable Class ScatterPlotBuilder2

        ' Members Variables

        '
        ' --------------------------------------------------------------------
        ' Print the selected report sections
        '
        Private Sub RenderSections()
            ReportSettings.PageLayout.PageBreakFlag = 0
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(33))
            ' The first item of plot setting 66 becomes Density2, and a zero value skips the
            ' section below.
            Density2 = CInt(Plots(66).Items(0))
            ProgressReporter.DoEvents()

            ' Each enabled section passes the same code as the first two arguments to
            ' AddSectionEntry, and the order of these blocks sets the order of the sections.
            If Density2 <> 0 Then
                ReportPrinter.AddSectionEntry(88, 88, StartRow, Sections)
                FillReport()
            End If
            If Orientation <> 0 Then
                ReportPrinter.AddSectionEntry(2, 2, StartRow, Sections)
                BuildReport()
            End If
            If Resolution <> 0 Then
                ReportPrinter.AddSectionEntry(87, 87, StartRow, Sections)
                WriteCoefficientTable()
            End If
            If ComputeMode <> 0 Then
                ReportPrinter.AddSectionEntry(71, 71, StartRow, Sections)
                WriteResults()
            End If
            If AxisMode <> 0 Then
                ReportPrinter.AddSectionEntry(69, 69, StartRow, Sections)
                WritePercentileTable()
            End If
            If Quality <> 0 Then
                ReportPrinter.AddSectionEntry(17, 17, StartRow, Sections)
                FillSummaryTable()
            End If

            ' BUILD GRAPHS
            BuildPlotSeries()
            ' This runs only after every section and graph has been added.
            AddSectionHeaders()
        End Sub

        '
        ' --------------------------------------------------------------------
        ' Build the plots for each variable
        '
        Private Sub BuildPlotSeries()
            NoteWriter.AppendText(_panel.RichTextBox_Notes, Labels2(46))

            ' The probability plot is built once, before the per-variable loops.
            If TopPad <> 0 Then
                BuildProbabilityPlot()
            End If

            ' SampleSize is a class field, not a local, and BuildPlotData reads it to take
            ' variable SampleSize + 1 as x against variable 1 as y.
            For SampleSize = 1 To ReplicateCount
                If ExportFlag <> 0 Then
                    BuildPlotData()
                End If
                If RightPad <> 0 Then
                    BuildFittedPlot()
                End If
            Next

            ' Residual plots get their own pass, so they come after every scatter and fitted plot.
            For SampleSize = 1 To ReplicateCount
                If BottomPad <> 0 Then
                    BuildResidualPlot()
                End If
            Next
        End Sub

        '
        ' --------------------------------------------------------------------
        ' Scatter plot of the data with the fitted regression line
        '
        Private Sub BuildPlotData()
            ' Counter indexes this plot's settings in Plots, and PendingCount indexes its
            ' interactive-edit option.
            Counter = 138
            PendingCount = 139
            Iterations = CInt(Plots(108).Items(0))
            ' The fitted line needs at least 2 points, because the step below divides by
            ' Iterations - 1.
            Iterations = MathHelper.Max(2, Iterations)

            Dim spParms As ScatterPlots.SpInParmsType
            spParms.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            spParms.VariableLabels = LeftPad
            spParms.EditInteractive = CInt(Plots(PendingCount).Items(0))
            spParms.Overlay = 0
            ' Data points take group CensorCode + 1, and fitted-line points take group 5.
            spParms.NumGroups = 5
            ReDim spParms.GroupName(5)
            spParms.GroupName(1) = StringTable.GetString(854143)
            spParms.GroupName(2) = StringTable.GetString(842885)
            spParms.GroupName(3) = StringTable.GetString(854172)
            spParms.GroupName(4) = StringTable.GetString(854199)
            spParms.GroupName(5) = StringTable.GetString(568862)

            ' Labels
            spParms.Labels.XVar = _variableNames(SampleSize + 1)
            spParms.Labels.YVar = _variableNames(1)
            spParms.Labels.X = spParms.Labels.XVar
            spParms.Labels.Y = spParms.Labels.YVar
            spParms.Labels.T = spParms.Labels.Y & StringTable.GetString(567973) & spParms.Labels.X
            spParms.Labels.T1 = ""
            spParms.Labels.T2 = ""
            spParms.Labels.G = StringTable.GetString(454440)
            spParms.OutMsg = StringTable.GetString(567933) & spParms.Labels.T
            spParms.Labels.XVarDataType = CellWriter.GetDataType(Values(SampleSize + 1).VarNo)
            spParms.Labels.YVarDataType = DataTypes.DataKind.Number

            Dim plotArray() As ScatterPlots.PlotArrayType
            With Plots(Counter)
                spParms.PlotSubType = .PlotSubType
                spParms.ShowRadiusPct = .ShowRadiusPct
                spParms.ShowAlpha = .ShowAlpha
                spParms.ShowNoInt = .ShowNoInt
            End With

            ' The array is sized for every row plus every line point and used from index 1.
            ' NumRows is later cut to the count actually filled.
            spParms.NumRows = EndRow + Iterations
            ReDim plotArray(spParms.NumRows)

            ' Data points
            SeriesIndex = 0
            ' XMax and XMin start at opposite extremes, so the first kept point sets both.
            LinePlotParams.XMax = -1.7E+308
            LinePlotParams.XMin = 1.7E+308
            For _pointIndex = 1 To EndRow
                ' A row is skipped when its censor code is negative or its prediction is not above
                ' -1.7E+308.
                If Entries(_pointIndex).CensorCode >= 0 And Predictions(_pointIndex) > -1.7E+308 Then
                    SeriesIndex += 1
                    With plotArray(SeriesIndex)
                        .Text = _pointIndex.ToString()
                        .W = 1
                        .F = Entries(_pointIndex).Frequency
                        .Group = Entries(_pointIndex).CensorCode + 1
                        ' For the first variable with SeedValue = 1, x comes from Coefficients;
                        ' otherwise it comes from row SampleSize + 1 of Matrix.
                        If SampleSize = 1 And SeedValue = 1 Then
                            .X = Coefficients(_pointIndex)
                        Else
                            .X = Matrix(SampleSize + 1, _pointIndex)
                        End If
                        If .X < LinePlotParams.XMin Then
                            LinePlotParams.XMin = CDbl(.X)
                        End If
                        If .X > LinePlotParams.XMax Then
                            LinePlotParams.XMax = CDbl(.X)
                        End If
                        .Y = Predictions(_pointIndex)
                    End With
                End If
            Next

            ' Fitted line, other variables at their means
            Ratio = (LinePlotParams.XMax - LinePlotParams.XMin) / (Iterations - 1)
            ' Tolerance starts one step below XMin and is advanced before each point, so the line
            ' runs from XMin to XMax. For example, XMin 0, XMax 10 and Iterations 6 give Ratio 2
            ' and x values 0, 2, 4, 6, 8, 10.
            Tolerance = LinePlotParams.XMin - Ratio
            ' The intercept plus each other variable's coefficient times its Ave holds those
            ' variables at their means. The first variable's Ave goes through
            ' ComputeTransformedValue when SeedValue = 1, matching the x values above.
            Weight = CensorSettings.B(1)
            For LayerCount = 1 To ReplicateCount
                If LayerCount <> SampleSize Then
                    If LayerCount = 1 And SeedValue = 1 Then
                        Weight += CensorSettings.B(LayerCount + 1) * LikelihoodCalculator.ComputeTransformedValue(CensorSettings.Ave(LayerCount + 1), CensorSettings.StressA, CensorSettings.StressB, CensorSettings.LogFlag)
                    Else
                        Weight += CensorSettings.B(LayerCount + 1) * CensorSettings.Ave(LayerCount + 1)
                    End If
                End If
            Next

            For _pointIndex = 1 To Iterations
                SeriesIndex += 1
                Tolerance += Ratio
                ' The plotted variable gets the same transform when it is the first variable and
                ' SeedValue = 1.
                If SampleSize = 1 And SeedValue = 1 Then
                    Offset = Weight + CensorSettings.B(SampleSize + 1) * LikelihoodCalculator.ComputeTransformedValue(Tolerance, CensorSettings.StressA, CensorSettings.StressB, CensorSettings.LogFlag)
                Else
                    Offset = Weight + CensorSettings.B(SampleSize + 1) * Tolerance
                End If

                ' The linear predictor is mapped back to the response scale. Distributions 4, 6
                ' and 8 take exp only below 300 and leave larger values as they are, 1 takes a
                ' power of 10, 2 takes exp without a limit, and any other distribution is left
                ' unchanged.
                Select Case CensorSettings.distribution
                    Case 4, 6, 8
                        If Offset < 300 Then
                            Offset = Math.Exp(Offset)
                        End If
                    Case 1
                        Offset = 10 ^ Offset
                    Case 2
                        Offset = Math.Exp(Offset)
                End Select

                With plotArray(SeriesIndex)
                    .Text = SeriesIndex.ToString()
                    .W = 1
                    .F = 1
                    .Group = 5
                    .X = Tolerance
                    .Y = Offset
                End With
            Next

            ProgressReporter.DoEvents()
            If SeriesIndex > 0 Then
                ' NumRows is set to the number of filled entries so that it matches what was
                ' written into the array.
                spParms.NumRows = SeriesIndex
                PlotWriter2.WritePlot(spParms, plotArray, StartColumn, GroupNames, Plots(Counter).Items(0), _panel)
            End If
        End Sub

    End Class
End Namespace
