' Builds and renders a range or standard-deviation control chart from the per-row statistics in
' XBars, writes those statistics back to storage, and fills in the report title lines.
' BuildPlotLines packs everything into ten line series in LP: the plotted points, the primary and
' secondary limits, three bands around the centre, the centre line and a two-point trend line. It
' then hands them to DensityPlotTypes.RenderPlot. All three routines read the shared ChartParams
' and XBars. XBars must already hold entries 1 through obscount before any of them runs.
Namespace Reporting
Partial Friend NotInheritable Class ChartBuilder2
    Private Sub BuildPlotLines()
        ' With no observations it returns before the Try, so nothing is rendered and ErrorMessage
        ' is left unchanged.
        If ChartParams.obscount < 1 Then Exit Sub
        Try


            Dim startposition, stopposition As Integer
            Dim LP() As DensityPlotTypes.QCPlotLineDataType
            ' Only the entries at indices 1 through 5 and the three starting at PlotLineKind.Start
            ' are filled here, but RenderPlot receives all ten.
            ReDim LP(0 To 9)

            For j = 0 To 9
                LP(j).Initialize(1)
            Next j

            startposition = 80
            stopposition = 81
            Dim startrowposition As Integer
            Dim stoprowposition As Integer

            ' stoprowposition is the first column that is plotted and the left end of the trend
            ' line. For example, method 3 with N = 50 and Last = 40 starts at column 2, while N =
            ' 30 starts at column 1. startrowposition is only passed on to RenderPlot.
            If ChartParams.MaxCount > 1 Then
                startrowposition = 0
                stoprowposition = 1
            ElseIf ChartParams.CalcRows.Method = 1 Then
                If ChartParams.CalcRows.FirstRow = 1 Then
                    startrowposition = 1
                    stoprowposition = 2

                Else
                    stoprowposition = 1
                    startrowposition = 0
                End If

            ElseIf ChartParams.CalcRows.Method = 3 Then
                If ChartParams.CalcRows.N >= ChartParams.ChartRows.Last Then
                    startrowposition = 1
                    stoprowposition = 2
                Else
                    stoprowposition = 1
                    startrowposition = 0
                End If
            Else
                startrowposition = 1
                stoprowposition = 2
            End If

            For Column = stoprowposition To ChartParams.obscount

                If ChartParams.RangeChart = 0 Then
                    ' The fifth argument is a constant True when there are no primary limits.
                    ' Otherwise it is true only when the value lies strictly outside Rprilimits,
                    ' so a value equal to a limit is not flagged.
                    If ChartParams.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(Column, XBars(Column).Range, -1.7E+308, -1.7E+308, True, LP(1).Groups(1), XBars(Column).Rruns, HeaderNames(Column), FooterNames(Column))
                    Else
                        DensityPlotTypes.AddXbarPoints(Column, XBars(Column).Range, -1.7E+308, -1.7E+308, XBars(Column).Range > XBars(Column).Rprilimits.Upper Or XBars(Column).Range < XBars(Column).Rprilimits.Lower, LP(1).Groups(1), XBars(Column).Rruns, HeaderNames(Column), FooterNames(Column))
                    End If
                Else
                    If ChartParams.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(Column, XBars(Column).SD, -1.7E+308, -1.7E+308, True, LP(1).Groups(1), XBars(Column).Rruns, HeaderNames(Column), FooterNames(Column))
                    Else
                        DensityPlotTypes.AddXbarPoints(Column, XBars(Column).SD, -1.7E+308, -1.7E+308, XBars(Column).SD > XBars(Column).Rprilimits.Upper Or XBars(Column).SD < XBars(Column).Rprilimits.Lower, LP(1).Groups(1), XBars(Column).Rruns, HeaderNames(Column), FooterNames(Column))
                    End If
                End If
                ' Primary limits go to series 4 and secondary limits to series 5, each as a
                ' lower/upper pair at this column.
                If ChartParams.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(Column, XBars(Column).Rprilimits.Lower, XBars(Column).Rprilimits.Upper, LP(4).Groups(1))
                End If
                If ChartParams.SecondaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(Column, XBars(Column).RSecLimits.Lower, XBars(Column).RSecLimits.Upper, LP(5).Groups(1))
                End If
                Dim j As DensityPlotTypes.PlotLineKind
                Dim k As Integer
                Dim temp, tv1, tv2 As Double
                j = DensityPlotTypes.PlotLineKind.Start
                ' Bands are added from widest to narrowest, k = 3, 2 and 1, into three consecutive
                ' series starting at Start. The unit is the gap between the upper primary limit
                ' and the centre, divided by PrimaryMult. For example, Upper 9, centre 6 and
                ' PrimaryMult 3 give a unit of 1 and bands 3–9, 4–8 and 5–7. If PrimaryMult is not
                ' positive, all three bands collapse onto the centre.
                For k = 3 To 1 Step -1


                    If ChartParams.PrimaryMult > 0 Then
                        temp = (XBars(Column).Rprilimits.Upper - ChartParams.rcenter(Math.Abs(XBars(Column).Segment))) / ChartParams.PrimaryMult
                    Else
                        temp = 0
                    End If

                    tv1 = MathHelper.Max(ChartParams.rcenter(Math.Abs(XBars(Column).Segment)) + temp * k, 0)
                    tv2 = MathHelper.Max(ChartParams.rcenter(Math.Abs(XBars(Column).Segment)) + temp * (-1 * k), 0)

                    DensityPlotTypes.AddPlotPoint(Column, tv2, tv1, LP(j).Groups(1))
                    j = j + 1
                Next k


                ' The centre is looked up by the absolute segment number, so each column uses its
                ' own segment's centre.
                DensityPlotTypes.AddPlotPoint(Column, ChartParams.rcenter(Math.Abs(XBars(Column).Segment)), LP(2).Groups(1))

            Next Column
            ' GroupCount and Level are the x-values at the two ends of the trend line. For
            ' example, method 3 with Last = 50 and N = 20 gives 31 and 50. Any other method value
            ' leaves both unchanged.
            Select Case ChartParams.CalcRows.Method
                Case 0
                    GroupCount = 1
                    Level = ChartParams.obscount
                Case 1
                    GroupCount = ChartParams.ChartRows.FirstRow
                    Level = ChartParams.ChartRows.LastRow
                Case 2
                    GroupCount = 1
                    Level = ChartParams.obscount
                Case 3
                    GroupCount = ChartParams.ChartRows.Last - ChartParams.ChartRows.N + 1
                    Level = ChartParams.ChartRows.Last
                Case 4
                    GroupCount = XBars(1).Row
                    Level = XBars(ChartParams.obscount).Row
                Case 5
                    GroupCount = XBars(1).Row
                    Level = XBars(ChartParams.obscount).Row
            End Select
            ' Each end uses the arbar/brbar pair of its own column's segment. For example, arbar
            ' 2, brbar 0.1 and GroupCount 31 give 5.1. Both points go into series 3.
            Dim valuecent(0 To 2) As Double
            valuecent(1) = ChartParams.arbar(Math.Abs(XBars(stoprowposition).Segment)) + ChartParams.brbar(Math.Abs(XBars(stoprowposition).Segment)) * GroupCount
            valuecent(2) = ChartParams.arbar(Math.Abs(XBars(ChartParams.obscount).Segment)) + ChartParams.brbar(Math.Abs(XBars(ChartParams.obscount).Segment)) * Level
            If True Then
                DensityPlotTypes.AddPlotPoint(stoprowposition, valuecent(1), LP(3).Groups(1))
                DensityPlotTypes.AddPlotPoint(ChartParams.obscount, valuecent(2), LP(3).Groups(1))
            End If

            Dim StringOption As ScatterPlots.LabelSubstitutesType

            If ChartParams.RangeChart = 0 Then
                StringOption.Y = StringTable.GetString(987577) 'R
            Else
                StringOption.Y = StringTable.GetString(987602) 'S
            End If

            ' When a label variable is chosen, its key becomes the x-axis caption.
            If ChartParams.LabelVar > 0 Then
                StringOption.X = Keys(LabelIndex)
            Else
                StringOption.X = StringTable.GetString(83639) 'Observation
            End If
            StringOption.T = StringOption.Y & StringTable.GetString(223631) 'out of control?
            StringOption.G = StringTable.GetString(24172) 'The following points are out of control in the R chart: 
            StringOption.XVarDataType = ChartParams.LabelVarDataType


            ' The 80 and 81 set above are passed here unchanged.
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Empty2, ChartParams.obscount, LP, StringOption, startposition, stopposition, Ranks(Cursor), Aliases, Checksum, OutputText, Records, Panel, startrowposition)
        Catch ex As Exception
            ' Any failure in building or rendering is swallowed here, and only this message is
            ' recorded.
            ErrorMessage = StringTable.GetString(987661) 'There was a problem with your title so no 'out of control' message follows.
        End Try

    End Sub
    Private Sub UpdateXbarStats()
        ' With Hops = 0 nothing is written and no note is added.
        If Hops = 0 Then Exit Sub

        'change to cumulative Sums
        NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(49))

        Choices(1) = 1
        For Row = 1 To ChartParams.obscount
            ' Every 1000 rows it yields to the UI and appends the current row count to the notes.
            If Row Mod 1000 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(570922) & Row)
            End If
            ' xbar is written to column 1 and the dispersion value to column 2, at the row each
            ' entry came from rather than at the loop index.
            CellWriter.WriteStorageValue(XBars(Row).xbar, 1, 1, XBars(Row).Row, Choices, Indices)
            If ChartParams.RangeChart = 0 Then
                CellWriter.WriteStorageValue(XBars(Row).Range, 2, 1, XBars(Row).Row, Choices, Indices)
            Else
                CellWriter.WriteStorageValue(XBars(Row).SD, 2, 1, XBars(Row).Row, Choices, Indices)
            End If


        Next Row
    End Sub
    Private Sub FillReportTitles()
        'Add title to the chart
        HeKind.Ptt.Title = Descriptions(1)
        HeKind.Ptt.Line1a = Descriptions(19) 'Line 1 label
        HeKind.Ptt.Line1b = Comment
        ' The subtitle line is set only for a non-empty subtitle; otherwise Line2 keeps whatever
        ' it held before, while Line3 is always cleared.
        If ChartParams.ReportSubTitle > "" Then      'the user entered a subtitle in the dialog box
            HeKind.Ptt.Line2a = Descriptions(122) ' Label for subtitle
            HeKind.Ptt.Line2b = ChartParams.ReportSubTitle 'subtitle
        End If
        HeKind.Ptt.Line3a = ""
        HeKind.Ptt.Line3b = ""
    End Sub
End Class
End Namespace
