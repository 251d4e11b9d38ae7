' Builds contour plots of a fitted expression over pairs of variables, then adds a probability
' plot of scaled values and runs the matrix steps that produce per-term weights. BuildContourGrid
' walks each pair of distinct columns and hands the pair to BuildContourSurface through the shared
' fields HasData (Y column) and IsDirty (X column). For each pair, BuildContourSurface sets axis
' ranges, samples the centre of each grid cell, and evaluates the expression with the other
' columns held at fixed values. The X, Y and Z results are passed to
' ColorFillResolver.CreateContourPlot. RunContour orders the setup calls and ends with
' ComputeResiduals.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Color
Imports System.Windows.Forms.Application


Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder


    Private Sub BuildContourGrid()

        ' The loop variables are class fields read inside BuildContourSurface, so each unordered
        ' pair is drawn once; with OffsetEnd = 3 the pairs are (1,2), (1,3) and (2,3).
        For HasData = 1 To OffsetEnd
            For IsDirty = HasData + 1 To OffsetEnd
                Call ProgressReporter.DoEvents()
                Call BuildContourSurface()
            Next IsDirty
        Next HasData

    End Sub

    ''' <summary>
    ''' Values up to 99 step by one, 100 to 109 map to 110 to 200 in tens, and 110 to 115 map to 250
    ''' to 500 in fifties; for example, 105 gives 160. Any value above 115 matches no case and
    ''' returns 0.
    ''' </summary>
    Public Function NextLevel(ByRef d As Integer) As Integer

        Select Case d

            Case Is <= 99 : Return d + 1
            Case 100 : Return 110
            Case 101 : Return 120
            Case 102 : Return 130
            Case 103 : Return 140
            Case 104 : Return 150
            Case 105 : Return 160
            Case 106 : Return 170
            Case 107 : Return 180
            Case 108 : Return 190
            Case 109 : Return 200
            Case 110 : Return 250
            Case 111 : Return 300
            Case 112 : Return 350
            Case 113 : Return 400
            Case 114 : Return 450
            Case 115 : Return 500

        End Select

    End Function

    Private Sub BuildContourSurface()

        ScatterPlots(2).NumItems = 400

        LineName = ColumnLabels(IsDirty)
        PatternName = ColumnLabels(HasData)
        ColorName = ColumnLabels(Path)

        ' Timeout sets the number of X cells and Retries sets the number of Y cells; the same
        ' counts drive the sampling loops below.
        ScatterPlots(2).Sun.NumXBins = Timeout
        ScatterPlots(2).Sun.NumYBins = Retries
        ScatterPlots(2).Sun.NumZBins = RunCount

        ScatterPlots(2).Sun.Active = CInt(SeriesInfos(125).ParagraphValues(0))

        ' The decimal settings come from SeriesInfos at the column index times four plus ten; for
        ' example, column 2 reads entry 18.
        SecondaryScatterInput.vdecimals = CInt(SeriesInfos(HasData * 4 + 10).ParagraphValues(0))
        SecondaryScatterInput.hdecimals = CInt(SeriesInfos(IsDirty * 4 + 10).ParagraphValues(0))

        ScatterPlots(2).PD.XMin = ExpectedValues(IsDirty)
        ScatterPlots(2).PD.XMax = ObservedValues(IsDirty)

        ScatterPlots(2).PD.YMin = ExpectedValues(HasData)
        ScatterPlots(2).PD.YMax = ObservedValues(HasData)

        Call IndexHelper.RoundAxisRange(ScatterPlots(2).PD.XMin, ScatterPlots(2).PD.XMax, ScatterPlots(2).PD.XMin, ScatterPlots(2).PD.XMax, 0)
        Call IndexHelper.RoundAxisRange(ScatterPlots(2).PD.YMin, ScatterPlots(2).PD.YMax, ScatterPlots(2).PD.YMin, ScatterPlots(2).PD.YMax, 0)

        ' The axis-set flags are cleared for every pair before ApplyAxisOverrides receives them.
        ScatterPlots(2).PD.XAxisSet = 0
        ScatterPlots(2).PD.YAxisSet = 0
        ScatterPlots(2).PD.ZAxisSet = 0

        Call IndexHelper.ApplyAxisOverrides(HeaderNames(HasData), FooterLines(HasData), ScatterPlots(2).PD.YMin, ScatterPlots(2).PD.YMax, ScatterPlots(2).PD.YAxisSet)
        Call IndexHelper.ApplyAxisOverrides(HeaderNames(IsDirty), FooterLines(IsDirty), ScatterPlots(2).PD.XMin, ScatterPlots(2).PD.XMax, ScatterPlots(2).PD.XAxisSet)

        ' This runs after the overrides, so the spans divided below come from the final bounds.
        Call IndexHelper.EnsureNonEmptyRange(ScatterPlots(2).PD.YMin, ScatterPlots(2).PD.YMax)
        Call IndexHelper.EnsureNonEmptyRange(ScatterPlots(2).PD.XMin, ScatterPlots(2).PD.XMax)

        ' These are cell sizes. With YMin 0, YMax 10 and Retries 5, Saturation is 2 and the
        ' sampled Y centres are 1, 3, 5, 7 and 9.
        Saturation = (ScatterPlots(2).PD.YMax - ScatterPlots(2).PD.YMin) / Retries
        Hue = (ScatterPlots(2).PD.XMax - ScatterPlots(2).PD.XMin) / Timeout

        Revision = Retries * Timeout

        ScatterPlots(2).PD.N = Revision
        Iteration = 0

        Call ProgressReporter.DoEvents()

        ' The arrays are filled from index 1 through Revision by the pre-incremented Iteration, so
        ' element 0 is left unused.
        ReDim LeftValues(Revision)
        ReDim RightValues(Revision)
        ReDim CenterValues(Revision)

        For Flags = 0 To Retries - 1
            Baseline = Saturation * (Flags + 0.5) + ScatterPlots(2).PD.YMin
            Call ProgressReporter.DoEvents()
            For ValueCount = 0 To Timeout - 1
                Iteration += 1

                Tension = Hue * (ValueCount + 0.5) + ScatterPlots(2).PD.XMin

                PrimaryPlotArray = SecondaryPlotArray
                PrimaryPlotArray.X = Tension
                PrimaryPlotArray.Y = Baseline

                ReDim Values(OffsetEnd)

                ' The X and Y columns take the grid coordinates. Every other column takes
                ' SmoothedValues, or WeightValues where SmoothedValues holds the -1.7E+308 marker.
                For Bank = 1 To OffsetEnd
                    If Bank = IsDirty Then
                        Values(Bank) = Tension
                    ElseIf Bank = HasData Then
                        Values(Bank) = Baseline
                    ElseIf SmoothedValues(Bank) = -1.7E+308 Then
                        Values(Bank) = WeightValues(Bank)
                    Else
                        Values(Bank) = SmoothedValues(Bank)
                    End If
                Next Bank


                ' Precision starts at the constant term NormalizedValues(0) and then gets one term
                ' added per channel.
                Precision = NormalizedValues(0)

                For Channel = 1 To SortMode
                    ' A four-character series name is read as four digits: a column, its power, a
                    ' second column and its power. For example, "1221" adds coefficient ×
                    ' Values(1)² × Values(2). A second column of 0 drops the second factor, and
                    ' non-digits read as 0.
                    If Len(SeriesNames(Channel)) = 4 Then
                        MergeMode = CInt(Val(Mid$(SeriesNames(Channel), 1, 1)))
                        SplitCount = CInt(Val(Mid$(SeriesNames(Channel), 2, 1)))
                        IndexEnd = CInt(Val(Mid$(SeriesNames(Channel), 3, 1)))
                        IndexStart = CInt(Val(Mid$(SeriesNames(Channel), 4, 1)))
                        Scale = NormalizedValues(Channel)
                        For Copies = 1 To SplitCount
                            Scale *= Values(MergeMode)
                        Next Copies
                        If IndexEnd > 0 Then
                            For Copies = 1 To IndexStart
                                Scale *= Values(IndexEnd)
                            Next Copies
                        End If
                        Precision += Scale
                    Else
                        Precision += NormalizedValues(Channel) * InterpolatedValues(Channel)
                    End If
                Next Channel

                PrimaryPlotArray.Z = Precision

                ' ZMin and ZMax are only widened here and are not reset in this method.
                If Precision < ScatterPlots(2).PD.ZMin Then ScatterPlots(2).PD.ZMin = Precision
                If Precision > ScatterPlots(2).PD.ZMax Then ScatterPlots(2).PD.ZMax = Precision

                LeftValues(Iteration) = PrimaryPlotArray.X
                RightValues(Iteration) = PrimaryPlotArray.Y
                CenterValues(Iteration) = PrimaryPlotArray.Z
            Next ValueCount
        Next Flags

        LabelSubstitutesData.T = StringTable.GetString(1283339)
        LabelSubstitutesData.X = LineName
        LabelSubstitutesData.XVar = LineName
        LabelSubstitutesData.Y = PatternName
        LabelSubstitutesData.YVar = PatternName
        LabelSubstitutesData.Z = ColorName
        LabelSubstitutesData.ZVar = ColorName

        ' Iteration now equals Retries × Timeout, which is the number of points passed.
        Call ColorFillResolver.CreateContourPlot(ContourSubTypeValue, Iteration, LeftValues, RightValues, CenterValues, LabelSubstitutesData, Shift, AxisNames, PrintFlags, LabelFlags, SeriesInfos, PanelForm)

    End Sub

    Private Sub UpdateNotes()

        Call NoteWriter.AppendText(PanelForm.RichTextBox_Notes, _messages(21))

        ' The probability plot is built only when AxisIndices(1) is non-zero.
        If AxisIndices(1) <> 0 Then

            SortFlags = 84
            ExportFlags = 85
            Call Finish()
            ReDim SelectionFlags(PaperHeight)
            ' SelectionFlags, filled by RankIndices, sets the order in which ScaledValues are
            ' visited.
            Call ArraySorter.RankIndices(PaperHeight, ScaledValues, SelectionFlags)
            ReDim ScoreValues(PaperHeight - PaperWidth)
            Dpi = 0
            For Iteration = 1 To PaperHeight
                ' A progress note and a UI yield happen every 1000 items.
                If Iteration Mod 1000 = 0 Then
                    Call ProgressReporter.DoEvents()
                    Call NoteWriter.AppendText(PanelForm.RichTextBox_Notes, StringTable.GetString(1283378) + CStr(Iteration))
                End If
                ' Marker values are skipped, so ScoreValues is packed from index 1 through Dpi.
                If ScaledValues(SelectionFlags(Iteration)) <> -1.7E+308 Then
                    Dpi += 1
                    ScoreValues(Dpi) = ScaledValues(SelectionFlags(Iteration))
                End If
            Next Iteration

            ' At least two values are needed before a probability plot is created.
            If Dpi > 1 Then
                Call PlotRenderer.CreateProbPlot(SeriesInfos(SortFlags), SeriesInfos(ExportFlags), Port, Shift, AxisNames, Dpi, ScoreValues, ColumnLabels(Path), PanelForm, 1, 0.0#)
            End If

        End If

        Call ProgressReporter.DoEvents()

    End Sub

    Private Sub RunContour()

        Call BuildHints()
        ' Any non-empty text in OffsetStart ends the run before any computation.
        If Len(OffsetStart) > 0 Then Exit Sub
        ' SortMode becomes the term count that ComputeResiduals and the contour loop iterate over.
        SortMode = FillStyle
        LineStyle = OffsetEnd - 1
        DotSize = (1) + SortMode
        Call ComputeDistribution()
        ' Ratio takes Stiffness only for a single group; otherwise it is set to -1.
        If GroupCount = 1 Then
            Ratio = Stiffness
        Else
            Ratio = -1.0#
        End If
        Call SolveShortestPaths()

        ' For example, a covariance entry of 20 with MarginRight 80 gives 0.75.
        MarginLeft = 1 - (CovarianceMatrix(Rows, Columns) / MarginRight)

        Call InitializeMatrices()
        Call ComputeResiduals()
        Call ComputeGradientStats()

    End Sub

    Private Sub ComputeResiduals()

        For Scheme = 1 To SortMode
            ' Only terms with a ZoneIndices value of zero or more are processed. EliminateColumn
            ' is called once before and once after each measurement, and the weight is read
            ' between the two calls.
            If ZoneIndices(Scheme) > -1 Then
                Call EliminateColumn()
                WeightFactors(Scheme) = Math.Abs(CovarianceMatrix(Rows, Columns) - MatrixValues(Rows, Columns))
                ' Differences below ReportSettings.Epsilon are set to zero; for example, 1E-9
                ' becomes 0 when Epsilon is 1E-6.
                If WeightFactors(Scheme) < ReportSettings.Epsilon Then WeightFactors(Scheme) = 0.0#
                Call EliminateColumn()
            End If
        Next Scheme

    End Sub

End Class
End Namespace
