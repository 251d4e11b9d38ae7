Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport3
    Private Sub ConfigurePlotDefaults()
        'Constructors for non-group process. if we decide to use groups, we'll change them at the
        '      appropriate time.
        PlotParameters.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        PlotParameters.VariableLabels = GroupLevelIndex
        PlotParameters.Overlay = 0 '0:Blank first; 1: Overlay
        PlotLabels.XName = ProgressReporter.LimitLength(XVarName, 30) 'X variable
        PlotLabels.YName = ProgressReporter.LimitLength(YVarName, 30)
        PlotParameters.Labels.T1 = "" 'Title line
        PlotParameters.Labels.T2 = ""
        PlotParameters.Alpha = Analysis.Alpha_CI
        PlotParameters.Labels.XVar = PlotLabels.XName
        PlotParameters.Labels.YVar = PlotLabels.YName
        ' Only variable input sets the data types; list input leaves the earlier values in place.
        Select Case Analysis.Y_InputType
            Case Regression.InputKind.Variables
                PlotParameters.Labels.YVarDataType = Analysis.YVars(1).Var.DataType
            Case Else 'ListOfColumns
        End Select
        Select Case Analysis.X_InputType
            Case Regression.InputKind.Variables
                PlotParameters.Labels.XVarDataType = Analysis.XVars(1).Var.DataType
            Case Else 'List
        End Select
    End Sub
    Private Sub BuildGroupedPlot()
        ' With one grouping level or none, nothing is drawn and no report settings are resolved.
        If Analysis.NumGroupingLevels <= 1 Then Exit Sub

        ' PlotRowIndex is reset before BuildPlotData passes it to EditPlot.
        PlotRowIndex = 0
        ConfigurePlotDefaults() 'Set up PlotParameters fields that are common to all output frm types
        'For current report form: Set position of variable names lines, if they exist
        OutputDocument.Ptt.Line2a = "A" 'Line under title, if variable name row exists
        'for Means, Std Dev, and Std Errors, Use first line above column head underline
        OutputDocument.Ptt.Line2b = "M" 'Line above column head underline
        BuildPlotData()
        OutputDocument.FirstSectionTitle = 1
        OutputDocument.PictureSizeFlag = 1 '2 row full sheet
        ReportPrinter.WritePictureSection(PlotRowIndex,
                                      "Summary of the Regression Analysis",
                                      4, 4, 1, ReportTitles,
                                      RulerCount,
                                      OutputLabels,
                                      Rulers,
                                      Sections, OutputDocument)
    End Sub
    Private Sub BuildResidualPlot(i0 As Integer)
        'Creates Plot of the residuals vs predicted values for group i0
        Dim w1 As String
        Dim v1 As String
        Dim plot1() As ScatterPlots.PlotArrayType
        Dim i1 As Integer
        Dim x1 As Double

        'Recall that Pred = Beta0 + Beta1 * X
        ReDim plot1(Analysis.Group(i0).N)
        For i1 = 1 To Analysis.Group(i0).N
            ' x1 is the predicted value. With Beta0 = 2, Beta1 = 0.5, X = 4 and Y = 5, the
            ' prediction is 4 and the residual is 1.
            x1 = Analysis.Group(i0).Beta(0) + Analysis.Group(i0).Beta(1) * Analysis.Group(i0).XData(i1)
            plot1(i1).Y = Analysis.Group(i0).YData(i1) - x1
            plot1(i1).X = Analysis.Group(i0).XData(i1)
            plot1(i1).Row = Analysis.Group(i0).Row(i1)
            plot1(i1).Text = Analysis.Group(i0).Row(i1)
            plot1(i1).Group = 1
            plot1(i1).F = 1.0#
            plot1(i1).W = 1.0#
        Next i1

        PlotParameters.NumRows = Analysis.Group(i0).N
        PlotParameters.EditInteractive = PlotOptions(109).Values(0) '0:If box is left blank, replace missing data over plot with default value
        PlotParameters.Labels.Y = "Residuals of " & PlotLabels.YName
        v1 = "Residuals of " & PlotLabels.YName
        PlotParameters.Labels.X = PlotLabels.XName
        w1 = PlotParameters.Labels.X
        ' The group suffix is added only when there is more than one grouping level.
        PlotParameters.Labels.T = v1 & " by " & w1 & If(Analysis.NumGroupingLevels > 1, " of " & GroupVarName & " = " & ValueFormatter.FormatText(Analysis.GroupingLabels(i0), False), "")
        PlotParameters.Labels.YVarDataType = DataTypes.DataKind.Number
        PlotParameters.Labels.T2 = "" 'Title line
        PlotParameters.PlotSubType = PlotOptions(108).PlotSubType
        PlotParameters.ShowRadiusPct = PlotOptions(108).ShowRadiusPct
        PlotParameters.ShowAlpha = PlotOptions(108).ShowAlpha
        PlotParameters.ShowNoInt = PlotOptions(108).ShowNoInt
        PlotParameters.OutMsg = "Plot of " & PlotParameters.Labels.Y & " by " & PlotParameters.Labels.X
        PlotWriter2.WritePlot(PlotParameters, plot1, PlotGroupIndex, ColumnHeaders, PlotOptions(108).Values(0), ReportPanel) 'Redraw Pred vs Res plot
    End Sub
    Private Sub ShowGroupPlot(i0 As Integer, i1 As Integer) 'i0: Output Option 1-Detailed Summary, 2-Reg eq selected from variable rank list boxes 3-Residuals vs pred values plots

        ConfigurePlotDefaults() 'Set up PlotParameters fields that are common to all output frm types
        PlotParameters.NumGroups = 1
        PlotParameters.GroupName = New String(0 To 1) {}
        ' The single group sits at index 1, matching Group = 1 on the plotted points.
        PlotParameters.GroupName(1) = Analysis.GroupingLabels(i1)
        PlotParameters.Labels.G = "Group"
        Select Case i0
            Case 1 'Detailed summary for one group
                ' Any nonzero SpareCounter8 draws the plot. The report settings below are resolved
                ' either way.
                If SpareCounter8 Then BuildGroupDemingPlot(i1)
                OutputDocument.FirstSectionTitle = 1
                OutputDocument.PictureSizeFlag = 12
                ReportPrinter.WritePictureSection(PlotRowIndex, "Summary of the Regression Analysis" &
                                        If(Analysis.NumGroupingLevels > 1, " of " & GroupVarName & " = " & ValueFormatter.FormatText(Analysis.GroupingLabels(i1), False), ""), 4, 4, 1, ReportTitles, RulerCount, OutputLabels, Rulers, Sections, OutputDocument)

            Case 3 'Residual vs predicted values plot for one group
                ' Any nonzero SpareCounter10 draws the plot. The report settings below are
                ' resolved either way.
                If SpareCounter10 Then BuildResidualPlot(i1)
                OutputDocument.FirstSectionTitle = 1
                OutputDocument.PictureSizeFlag = 0
                ' This uses PlotGroupIndex and ColumnHeaders, the same pair passed to WritePlot,
                ' while case 1 uses PlotRowIndex and ReportTitles as EditPlot does.
                ReportPrinter.WritePictureSection(PlotGroupIndex, "Residuals of " & PlotLabels.YName & If(Analysis.NumGroupingLevels > 1, " of " & GroupVarName & " = " & ValueFormatter.FormatText(Analysis.GroupingLabels(i1), False), ""), 4, 4, 1, ColumnHeaders, RulerCount, OutputLabels, Rulers, Sections, OutputDocument)
        End Select
    End Sub
    Private Sub BuildGroupDemingPlot(i0 As Integer) 'Creates Plot of the data and the regression line for one group

        Dim plot1() As ScatterPlots.PlotArrayType
        Dim i1 As Integer

        With Analysis.Group(i0)
            ReDim plot1(.N)

            For i1 = 1 To .N
                plot1(i1).X = .XData(i1)
                plot1(i1).Y = .YData(i1)
                plot1(i1).Row = .Row(i1)
                plot1(i1).Text = .Row(i1)
                plot1(i1).Group = 1
                plot1(i1).F = 1.0#
                plot1(i1).W = 1.0#
            Next i1

            PlotParameters.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm
            PlotParameters.NumRows = .N
            PlotParameters.EditInteractive = PlotOptions(102).Values(0) '0:If box is left blank, replace missing data over plot with default value
            PlotParameters.Labels.X = PlotLabels.XName
            PlotParameters.Labels.Y = PlotLabels.YName
            PlotParameters.Labels.T = "Regression Plot of " & PlotParameters.Labels.Y & " by " & PlotParameters.Labels.X
            PlotParameters.Labels.T2 = If(Analysis.NumGroupingLevels > 1, GroupVarName & " = " & ValueFormatter.FormatText(Analysis.GroupingLabels(i0), False) & "  ", "") & "(Delete points by clicking on them)"
            PlotParameters.Deming = CType(Analysis.Clone(), Regression.DemingRegType)
            ' The chosen group is copied into slot 1 of the cloned analysis, so it matches Group =
            ' 1 on every point in plot1.
            PlotParameters.Deming.Group(1) = CType(PlotParameters.Deming.Group(i0).Clone(), Regression.DemingRegGroupType)

            PlotParameters.PlotSubType = PlotOptions(101).PlotSubType
            PlotParameters.ShowRadiusPct = PlotOptions(101).ShowRadiusPct
            PlotParameters.ShowAlpha = PlotOptions(101).ShowAlpha
            PlotParameters.ShowNoInt = PlotOptions(101).ShowNoInt
            PlotParameters.OutMsg = "Plot and regression line"
            PlotFormEditor.EditPlot(PlotParameters, plot1, PlotRowIndex, ReportTitles, PlotOptions(101).Values(0), ReportPanel)
        End With
    End Sub
    Private Sub BuildPlotData()
        'Name for window containing plot of the data and the regression line for one group
        Dim plot1() As ScatterPlots.PlotArrayType
        Dim i0 As Integer
        Dim i1 As Integer

        NoteWriter.AppendText(ReportPanel.RichTextBox_Notes, "Plot and regression line for all groups")
        PlotParameters.NumGroups = Analysis.NumGroupingLevels 'Fill PlotParameters fields that are common to all output frm types
        ' GroupName is 1-based like GroupingLabels; index 0 is left unused.
        ReDim PlotParameters.GroupName(0 To PlotParameters.NumGroups)
        For i0 = 1 To PlotParameters.NumGroups
            PlotParameters.GroupName(i0) = Analysis.GroupingLabels(i0)
        Next i0
        PlotParameters.Labels.G = GroupVarName

        ReDim plot1(0 To 0)

        PlotParameters.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm
        PlotParameters.NumRows = 0
        PlotParameters.EditInteractive = PlotOptions(102).Values(0) '0:If box is left blank, replace missing data over plot with default value
        PlotParameters.Labels.X = PlotLabels.XName
        PlotParameters.Labels.Y = PlotLabels.YName
        PlotParameters.Labels.T = "Regression Plot of " & PlotParameters.Labels.Y & " by " & PlotParameters.Labels.X
        PlotParameters.Labels.T2 = ""
        PlotParameters.Deming = CType(Analysis.Clone(), Regression.DemingRegType)

        PlotParameters.PlotSubType = PlotOptions(101).PlotSubType
        PlotParameters.ShowRadiusPct = PlotOptions(101).ShowRadiusPct
        PlotParameters.ShowAlpha = PlotOptions(101).ShowAlpha
        PlotParameters.ShowNoInt = PlotOptions(101).ShowNoInt

        For i0 = 1 To Analysis.NumGroupingLevels
            With Analysis.Group(i0)
                ' A group with BetaError adds no points, but its Group number is still skipped, so
                ' the Group values in plot1 can have gaps.
                If Not .BetaError Then
                    ' NumRows still holds the rows from earlier groups, so this group is appended
                    ' after them. For two groups with N = 5 and 3, plot1 runs 0..8 and group 2
                    ' fills 6..8. Slot 0 is never filled.
                    ReDim Preserve plot1(0 To CInt(PlotParameters.NumRows + .N)) '**NumRows is the accumulated total of rows, pass by pass
                    For i1 = 1 To .N
                        plot1(PlotParameters.NumRows + i1).X = .XData(i1)
                        plot1(PlotParameters.NumRows + i1).Y = .YData(i1)
                        plot1(PlotParameters.NumRows + i1).Row = .Row(i1)
                        plot1(PlotParameters.NumRows + i1).Text = .Row(i1)
                        plot1(PlotParameters.NumRows + i1).Group = i0
                        plot1(PlotParameters.NumRows + i1).F = 1.0#
                        plot1(PlotParameters.NumRows + i1).W = 1.0#
                    Next i1
                    PlotParameters.NumRows = PlotParameters.NumRows + .N 'Update cumulative number of rows
                End If
            End With
        Next i0
        PlotParameters.OutMsg = "Plot and regression lines for all groups"
        PlotFormEditor.EditPlot(PlotParameters, plot1, PlotRowIndex, ReportTitles, PlotOptions(101).Values(0), ReportPanel)
    End Sub
    Private Sub ComputePairedTrendTest(n As Integer, x As Double(), y As Double(), a As Double, b As Double, ByRef ks As Double, ByRef ks_prime As Double, ByRef p As Double)

        Dim i As Integer
        Dim j As Integer
        Dim Z1 As Double()
        Dim d As Integer()
        Dim Z As Double()
        Dim Sig As Double
        Dim C1, C2, C As Double
        Dim E0, E1, E2, E3 As Double
        Dim J11, J23 As Double

        ReDim d(0 To n), Z1(0 To n)

        ' A zero slope exits before Sig is computed, so ks, ks_prime and p keep whatever values
        ' the caller passed in.
        If b = 0.0# Then Exit Sub
        ' Sig = Sqrt(1 + 1/b^2); for b = 1 it is Sqrt(2), about 1.414.
        Sig = Math.Sqrt(1.0# + 1.0# / (b * b))

        '  Replace (Yf(Row) - Beta(0) + Beta(1)*J1) in finding ZL by
        '  (Y-(Y-J/B + X/B) +(J - X)) = 2x - 2J + y/B - X/B
        For i = 1 To n
            ' Z1 here serves only to rank the points; RankIndices fills d, and Z1 is reallocated
            ' before the next pass.
            Z1(i) = (y(i) + x(i) / b - a) / Sig
        Next i

        'Sort in ascending order
        ArraySorter.RankIndices(n, Z1, d)

        'Compute the one-sample Kolmogorov-Smirnov statistic
        ReDim Z(0 To n), Z1(0 To n)

        ' Z1 and Z were just reallocated, so both start at zero; only the order held in d carries
        ' over. Z(0) = 0 seeds the running sum below.
        Z(0) = 0.0#
        C2 = 0.0#
        C1 = 0.0#
        C = 0.0#

        For i = 1 To n
            ' d(i) is the index of the i-th smallest projected value, so points are classed in
            ' ascending order of Z1.
            j = d(i)
            Z1(j) = a + b * x(j)
            If y(j) > Z1(j) Then
                C2 = C2 + 1.0#
            ElseIf y(j) < Z1(j) Then
                C1 = C1 + 1.0#
            Else
                C = C + 1.0#
            End If
        Next i

        ' Points above the line get weight Sqrt(C1/C2) and points below get -Sqrt(C2/C1), so the
        ' weights of all points add up to zero. With C2 = 4 and C1 = 1 the weights are 0.5 and -2,
        ' and 4*0.5 - 1*2 = 0.
        If C2 > 0.0# Then
            J23 = Math.Sqrt(C1 / C2)
        Else
            J23 = 0.0#
        End If

        ' A side with no points leaves its weight at zero; this also avoids dividing by zero.
        If C1 > 0.0# Then
            J11 = -Math.Sqrt(C2 / C1)
        Else
            J11 = 0.0#
        End If

        Dim D_K_cutoff_at_Alpha05 As Double
        Dim Ta As Double
        Ta = 1.36
        D_K_cutoff_at_Alpha05 = Ta * Math.Sqrt(C1 + 1.0#)

        ' Points lying exactly on the line add nothing to the running sum.
        For i = 1 To n
            j = d(i)
            If y(j) > Z1(j) Then
                Z(i) = J23
            ElseIf y(j) < Z1(j) Then
                Z(i) = J11
            Else
                Z(i) = 0.0#
            End If
        Next i

        '  Find largest Kolmogorov deviation KS from the sums of ZL(i)
        ks = 0.0#
        ' ks is the largest absolute partial sum of Z, taken in ranked order 1 to n.
        For i = 1 To n
            Z(i) = Z(i - 1) + Z(i)
            If Math.Abs(Z(i)) > ks Then ks = Math.Abs(Z(i))
        Next i

        ' Adding 1 to C1 keeps the divisor nonzero when no point lies below the line.
        ks_prime = ks / Math.Sqrt(C1 + 1.0#)

        '  Compute significance level of KS, using a Von Mises distribution function
        E0 = 2.20561551777529
        E1 = -3.19170712246249
        E2 = 0.214798327475805
        E3 = (E0 + E1 * ks_prime) / (1.0# - E2 * ks_prime)

        ' Exponents of 70 or more are not passed to Exp; p is set to 1 instead. Together with the
        ' cap below, p never exceeds 1.
        If E3 < 70.0# Then
            p = Math.Exp(E3)
        Else
            p = 1.0#
        End If

        If p > 1.0# Then p = 1.0#

    End Sub
End Class
End Namespace
