' Builds the ROC sections of an analysis report. Three loop routines split groups or index ranges
' into inclusive bounds held in shared fields, then call WriteDiagnosticRows for each range.
' CalculateAllSections runs every group through ComputeIntervals, which reads the current group
' from the shared ColumnWidth field. For each group it prints counts and rates per cut point, adds
' up the ROC area by trapezoids, and ends with that area, its standard error and confidence
' limits.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisReport


    ''' <summary>
    ''' Cuts groups into windows of Depth (5) groups, with BottomMargin and Penalty as inclusive
    ''' bounds. The last window is clamped, so 12 groups give 1–5, 6–10 and 11–12.
    ''' </summary>
    Private Sub ProcessSlidingWindows()
        Depth = 5
        For MaxRows = 1 To Parameters2.GroupCount Step Depth
            BottomMargin = MaxRows
            Penalty = BottomMargin + Depth - 1
            If Penalty > Parameters2.GroupCount Then Penalty = Parameters2.GroupCount
            WriteDiagnosticRows()
        Next MaxRows
    End Sub

    ''' <summary>
    ''' Passes each group other than ControlGroup as a one-group range, with both bounds equal.
    ''' </summary>
    Private Sub ProcessExceptSkippedIndex()
        For MaxRows = 1 To Parameters2.GroupCount
            If MaxRows <> Parameters2.ControlGroup Then
                BottomMargin = MaxRows
                Penalty = MaxRows
                WriteDiagnosticRows()
            End If
        Next MaxRows
    End Sub

    ''' <summary>
    ''' For each group other than ControlGroup, splits 1..NumActiveXs into blocks of three, with
    ''' RightMargin and Mode as inclusive bounds, so 7 gives 1–3, 4–6 and 7–7. MaxRows keeps the
    ''' current group during the inner loop.
    ''' </summary>
    Private Sub ProcessActiveXGroups()
        LevelCount = 3
        For MaxRows = 1 To Parameters2.GroupCount
            If MaxRows <> Parameters2.ControlGroup Then
                For Rotation = 1 To _subModel.NumActiveXs Step LevelCount
                    RightMargin = Rotation
                    Mode = RightMargin + LevelCount - 1
                    If Mode > _subModel.NumActiveXs Then Mode = _subModel.NumActiveXs
                    WriteDiagnosticRows()
                Next Rotation
            End If
        Next MaxRows
    End Sub

    Private Sub CalculateAllSections()
        ' ColumnWidth is the group index that ComputeIntervals and WriteOutputHeaders read, so it
        ' must be set before each call.
        For ColumnWidth = 1 To Parameters2.GroupCount
            ComputeIntervals()
        Next ColumnWidth
    End Sub

    ''' <summary>
    ''' Writes the section title from _rowLabels(ColumnWidth) and two header rows for the nine
    ''' columns. Formatting is switched on only around the headers.
    ''' </summary>
    Private Sub WriteOutputHeaders()
        ReportPrinter.WriteTitleBlock(HeTestKind)
        ReportPrinter.ApplyTabStops(_rulers(1), HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 1, 1)
        ReportPrinter.ApplyTabStops(_rulers(16), HeTestKind)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1109546) + _rowLabels(ColumnWidth), 0, HeTestKind)
        ReportPrinter.WriteBlankLine(HeTestKind)
        ReportPrinter.WriteRow(StringTable.GetString(799954), 0, StringTable.GetString(1109589), 0, StringTable.GetString(1109602), 0, StringTable.GetString(1109615), 0, StringTable.GetString(1109628), 0, StringTable.GetString(1109641), 0, StringTable.GetString(1109664), 0, StringTable.GetString(1109641), 0, StringTable.GetString(220365), 0, (""), 0, HeTestKind)
        ReportPrinter.WriteRow(StringTable.GetString(1109687), 0, StringTable.GetString(2626), 0, StringTable.GetString(2606), 0, StringTable.GetString(2586), 0, StringTable.GetString(2549), 0, StringTable.GetString(1109700), 0, StringTable.GetString(1109715), 0, StringTable.GetString(1109730), 0, StringTable.GetString(836910), 0, (""), 0, HeTestKind)
        ReportPrinter.ApplyFormatting(HeTestKind, 0, 0)
    End Sub

    Private Sub ComputeIntervals()
        ' One output column per cut point, plus four.
        ReportSettings.PageLayout.OutputWidth = 4 + Parameters2.CutPointCount
        HeTestKind.TitleRuler = _rulers(4)
        ' Tier 0 means headers are due before the next row. Spread and Ceiling hold the previous
        ' ROC point's x (1 - specificity) and y (sensitivity), starting at (1,1). MinX sums the
        ' area.
        Tier = 0
        Spread = 1.0#
        Ceiling = 1.0#
        MinX = 0.0#
        HeTestKind.FirstSectionTitle = 1

        Dim firstFalsePositives As Double
        Dim TopNF As Double
        Dim outputText As String
        For RowCount = 1 To Parameters2.CutPointCount
            If Tier = 0 Then WriteOutputHeaders()
            Tier = 1
            ' Counts are indexed by outcome (1 or 0), group and cut point. The other cells are
            ' derived by subtracting from the totals in Weights(ColumnWidth) and Weights(0).
            Optimizer.TruePositives = Parameters2.CutoffCounts(1, ColumnWidth, RowCount)
            Optimizer.TrueNegatives = Parameters2.CutoffCounts(0, ColumnWidth, RowCount)
            Optimizer.FalseNegatives = Parameters2.Weights(ColumnWidth) - Optimizer.TruePositives
            Optimizer.FalsePositives = Parameters2.Weights(0) - Optimizer.TruePositives - Optimizer.TrueNegatives - Optimizer.FalseNegatives
            ' The first cut point's false positives and true positives become the two sample sizes
            ' for the standard error.
            If RowCount = 1 Then
                firstFalsePositives = Optimizer.FalsePositives
                TopNF = Optimizer.TruePositives
            End If
            CrossProducts.ComputeRates(Optimizer)
            Deviance = Optimizer.TruePositives + Optimizer.FalsePositives + Optimizer.FalseNegatives + Optimizer.TrueNegatives
            ' Accuracy is (TP+TN) over all four cells. With a zero total it stays 0.
            If Deviance > 0.0# Then Deviance = (Optimizer.TruePositives + Optimizer.TrueNegatives) / Deviance
            ' A negative rate gives the row the sentinel -1.7E+308 and adds no area.
            If Optimizer.Specificity >= 0 And Optimizer.Sensitivity >= 0 Then
                Deviation = Optimizer.Specificity + Optimizer.Sensitivity
                Floor = Optimizer.Sensitivity
                Skew = 1.0# - Optimizer.Specificity
                ' The trapezoid is the width |previous x - x| times the lower height plus half the
                ' height difference. From (1,1) to x 0.6, y 0.9 it adds 0.4 × 0.95 = 0.38.
                If Floor > Ceiling Then
                    MinX += System.Math.Abs(Spread - Skew) * (System.Math.Abs(Ceiling - Floor) / 2.0# + Ceiling)
                Else
                    MinX += System.Math.Abs(Spread - Skew) * (System.Math.Abs(Ceiling - Floor) / 2.0# + Floor)
                End If
                Ceiling = Floor
                Spread = Skew
            Else
                Deviation = -1.7E+308
            End If
            outputText = ValueFormatter.FormatValue(Parameters2.CutPoints(RowCount), SubtitleText)
            ReportPrinter.WriteRow(outputText, Alignment, Optimizer.TruePositives, Alignment, Optimizer.FalsePositives, Alignment, Optimizer.FalseNegatives, Alignment, Optimizer.TrueNegatives, Alignment, ValueFormatter.FormatValue(Optimizer.Sensitivity, SubtitleText), Alignment, ValueFormatter.FormatValue(Optimizer.Specificity, SubtitleText), Alignment, ValueFormatter.FormatValue(Deviation, SubtitleText), Alignment, ValueFormatter.FormatValue(Deviance, SubtitleText), Alignment, (""), Alignment, HeTestKind)
            ' Past the page limit with rows left, a page break is requested and Tier resets, so
            ' headers repeat.
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit And RowCount < Parameters2.CutPointCount Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                Tier = 0
            End If
        Next RowCount
        outputText = StringTable.GetString(1109755) & ValueFormatter.FormatValue(MinX, SubtitleText)
        ' All statistics stay at the sentinel unless the area is below 1 and both sample sizes are
        ' positive.
        Dim ci2 As Double = -1.7E+308
        Dim ci2Hi As Double = -1.7E+308
        Dim cMonHat As Double = -1.7E+308
        Dim cMonHatHi As Double = -1.7E+308
        ' The area must be below 1, because 1 - MinX is a divisor and a log argument.
        If MinX < 1.0# Then
            Dim cOverSDpl As Double = MinX / (2.0# - MinX)
            Dim cOverSDmn As Double = 2.0# * MinX * MinX / (1.0# + MinX)
            If firstFalsePositives > 0.0# And TopNF > 0.0# Then
                ' Variance of the area from the area and both sample sizes. ci2Hi is its square
                ' root, the standard error.
                ci2 = MinX * (1.0# - MinX) + (firstFalsePositives - 1.0#) * (cOverSDpl - MinX * MinX) + (TopNF - 1.0#) * (cOverSDmn - MinX * MinX)
                ci2 /= (firstFalsePositives * TopNF)
                ci2Hi = System.Math.Sqrt(System.Math.Abs(ci2))
                ' The limits use t = log((1+A)/(1-A)), with variance 4·var/(1-A²)² and ±|ZValue|
                ' standard deviations. They are mapped back by (1-e^-t)/(1+e^-t), the inverse of
                ' that transform.
                Dim ci As Double = System.Math.Log((1.0# + MinX) / (1.0# - MinX))
                Dim cVar As Double = 4.0# * ci2 / System.Math.Pow(1.0# - System.Math.Pow(MinX, 2.0#), 2.0#)
                Dim cDev As Double = System.Math.Sqrt(System.Math.Abs(cVar))
                Dim cPtLo As Double = ci - System.Math.Abs(Parameters2.ZValue) * cDev
                Dim cPtHi As Double = ci + System.Math.Abs(Parameters2.ZValue) * cDev
                cMonHat = (1.0# - System.Math.Exp(-cPtLo)) / (1.0# + System.Math.Exp(-cPtLo))
                cMonHatHi = (1.0# - System.Math.Exp(-cPtHi)) / (1.0# + System.Math.Exp(-cPtHi))
            End If
        End If
        ' The summary line gives area, standard error and lower and upper limits. Section breaks
        ' then close the group.
        outputText = outputText & StringTable.GetString(1109802) & ValueFormatter.FormatValue(ci2Hi, SubtitleText)
        outputText = outputText & StringTable.GetString(1109827) & ValueFormatter.FormatValue(cMonHat, SubtitleText)
        outputText = outputText & StringTable.GetString(1109854) & ValueFormatter.FormatValue(cMonHatHi, SubtitleText)
        ReportPrinter.WriteCells(outputText, 0, HeTestKind)
        ReportPrinter.WriteSectionBreaks(HeTestKind)
    End Sub

End Class
End Namespace
