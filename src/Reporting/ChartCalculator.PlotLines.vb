' Builds the range or standard-deviation chart for a set of subgroups, writes each subgroup's mean
' and spread into storage cells, and fills the report title block. BuildPlotLines gathers
' per-subgroup values from Bars and Parameters into ten line series and passes them to
' DensityPlotTypes.RenderPlot along with the Panel, ResultItems and labels. ComputeXbarValues
' writes the same Bars values through CellWriter, posting progress to the panel's notes box. All
' three methods read the shared Parameters, Bars, Panel and message tables of the partial class.
Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator

    ''' <summary>
    ''' Exits at once when there are no subgroups. Fills one point per plotted subgroup into each
    ''' series, adds a two-point trend line, and then renders the chart.
    ''' </summary>
    Private Sub BuildPlotLines()
        If Parameters.obscount < 1 Then
            Exit Sub
        End If

        Try

            Dim x As Double
            Dim xe As Double
            Dim lim As Double
            Dim obser As Integer
            Dim i1 As Integer
            Dim width As Integer
            Dim height As Integer
            Dim lab2 As New ScatterPlots.LabelSubstitutesType
            ' Slot 1 holds the plotted statistic, 2 the center, 3 the trend line, 4 the primary
            ' limits and 5 the secondary limits. The three sigma bands fill consecutive slots
            ' starting at PlotLineKind.Start.
            Dim xn2(9) As DensityPlotTypes.QCPlotLineDataType
            Dim j As DensityPlotTypes.PlotLineKind


            For i = 0 To 9
                xn2(i).Initialize(1)
            Next i
            width = 80
            height = 81

            ' i1 is the first subgroup plotted, and obser is passed to RenderPlot. When obser is
            ' 1, i1 is 2 and the first subgroup is left out; for example, Method 1 with FirstRow 1
            ' starts at subgroup 2.
            If Parameters.MaxCount > 1 Then
                obser = 0
                i1 = 1
            ElseIf Parameters.CalcRows.Method = 1 Then
                If Parameters.CalcRows.FirstRow = 1 Then
                    obser = 1
                    i1 = 2
                Else
                    i1 = 1
                    obser = 0
                End If
            ElseIf Parameters.CalcRows.Method = 3 Then
                If Parameters.CalcRows.N >= Parameters.ChartRows.Last Then
                    obser = 1
                    i1 = 2
                Else
                    i1 = 1
                    obser = 0
                End If
            Else
                obser = 1
                i1 = 2
            End If

            For CurrentIndex = i1 To Parameters.obscount
                If Parameters.RangeChart = 0 Then ' 0 means range chart'
                    If Parameters.PrimaryFlag = 0 Then
                        ' Both middle arguments are near the most negative Double. With no primary
                        ' limits the point's flag is simply True.
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).Range, -1.7E+308, -1.7E+308, True, xn2(1).Groups(1), Bars(CurrentIndex).Rruns, ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    Else
                        ' The flag is true only when the range lies strictly outside the primary
                        ' limits; a value equal to a limit is not flagged.
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).Range, -1.7E+308, -1.7E+308, Bars(CurrentIndex).Range > Bars(CurrentIndex).Rprilimits.Upper _
                            Or Bars(CurrentIndex).Range < Bars(CurrentIndex).Rprilimits.Lower, xn2(1).Groups(1), Bars(CurrentIndex).Rruns, ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    End If
                Else
                    If Parameters.PrimaryFlag = 0 Then
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).SD, -1.7E+308, -1.7E+308, True, xn2(1).Groups(1), Bars(CurrentIndex).Rruns, ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    Else
                        DensityPlotTypes.AddXbarPoints(CurrentIndex, Bars(CurrentIndex).SD, -1.7E+308, -1.7E+308, Bars(CurrentIndex).SD > Bars(CurrentIndex).Rprilimits.Upper _
                            Or Bars(CurrentIndex).SD < Bars(CurrentIndex).Rprilimits.Lower, xn2(1).Groups(1), Bars(CurrentIndex).Rruns, ColumnHeaders(CurrentIndex), Footers(CurrentIndex))
                    End If
                End If
                If Parameters.PrimaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentIndex, Bars(CurrentIndex).Rprilimits.Lower, Bars(CurrentIndex).Rprilimits.Upper, xn2(4).Groups(1))
                End If
                If Parameters.SecondaryFlag <> 0 Then
                    DensityPlotTypes.AddPlotPoint(CurrentIndex, Bars(CurrentIndex).RSecLimits.Lower, Bars(CurrentIndex).RSecLimits.Upper, xn2(5).Groups(1))
                End If
                j = DensityPlotTypes.PlotLineKind.Start
                ' Each pass adds one band pair around the segment's center, using the half-width x
                ' = (primary upper − center) / PrimaryMult at ±3x, ±2x and ±x, with both ends
                ' floored at 0. Example: center 4, upper 10 and PrimaryMult 3 give x = 2, which
                ' yields bands 0–10, 0–8 and 2–6. A PrimaryMult of 0 or less collapses every band
                ' onto the center.
                For i = 3 To 1 Step -1
                    If Parameters.PrimaryMult > 0 Then
                        x = (Bars(CurrentIndex).Rprilimits.Upper - Parameters.rcenter(Math.Abs(Bars(CurrentIndex).Segment))) / Parameters.PrimaryMult
                    Else
                        x = 0
                    End If
                    xe = MathHelper.Max(Parameters.rcenter(Math.Abs(Bars(CurrentIndex).Segment)) + x * i, 0)
                    lim = MathHelper.Max(Parameters.rcenter(Math.Abs(Bars(CurrentIndex).Segment)) + x * -i, 0)
                    DensityPlotTypes.AddPlotPoint(CurrentIndex, lim, xe, xn2(j).Groups(1))
                    j = CType(CInt(j) + 1, DensityPlotTypes.PlotLineKind)
                Next i
                ' The center is looked up by the absolute Segment, so negative segment numbers
                ' share the center of their positive counterparts.
                DensityPlotTypes.AddPlotPoint(CurrentIndex, Parameters.rcenter(Math.Abs(Bars(CurrentIndex).Segment)), xn2(2).Groups(1))
            Next
            ' These are the row positions used for the trend line's endpoints. A Method outside
            ' 0–5 leaves SectionIndex and EndRow as they were.
            Select Case Parameters.CalcRows.Method
                Case 0
                    SectionIndex = 1
                    EndRow = Parameters.obscount
                Case 1
                    SectionIndex = Parameters.ChartRows.FirstRow
                    EndRow = Parameters.ChartRows.LastRow
                Case 2
                    SectionIndex = 1
                    EndRow = Parameters.obscount
                Case 3
                    SectionIndex = Parameters.ChartRows.Last - Parameters.ChartRows.N + 1
                    EndRow = Parameters.ChartRows.Last
                Case 4
                    SectionIndex = Bars(1).Row
                    EndRow = Bars(Parameters.obscount).Row
                Case 5
                    SectionIndex = Bars(1).Row
                    EndRow = Bars(Parameters.obscount).Row
            End Select

            Dim yy(2) As Double

            ' Each endpoint is arbar + brbar × row, using the segment of the first and last
            ' plotted subgroup respectively. The line is drawn from subgroup i1 to subgroup
            ' obscount.
            yy(1) = Parameters.arbar(Math.Abs(Bars(i1).Segment)) + Parameters.brbar(Math.Abs(Bars(i1).Segment)) * SectionIndex
            yy(2) = Parameters.arbar(Math.Abs(Bars(Parameters.obscount).Segment)) + Parameters.brbar(Math.Abs(Bars(Parameters.obscount).Segment)) * EndRow
            DensityPlotTypes.AddPlotPoint(i1, yy(1), xn2(3).Groups(1))
            DensityPlotTypes.AddPlotPoint(Parameters.obscount, yy(2), xn2(3).Groups(1))
            If Parameters.RangeChart = 0 Then
                lab2.Y = StringTable.GetString(987577)
            Else
                lab2.Y = StringTable.GetString(987602)
            End If
            If Parameters.LabelVar > 0 Then
                lab2.X = FieldNames(LabelVarIndex)
            Else
                lab2.X = StringTable.GetString(83639)
            End If
            lab2.T = lab2.Y & StringTable.GetString(223631)
            lab2.G = StringTable.GetString(24172)
            lab2.XVarDataType = Parameters.LabelVarDataType
            DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Empty2, Parameters.obscount, xn2, lab2, width, height, SegmentRows(GirderCount), ElementLabels, ResultCode, LabelFormat, ResultItems, Panel, obser)
        Catch ex As Exception
            ErrorMessage = StringTable.GetString(987661)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped when PlotStep is 0. Otherwise the mean goes to column 1 and the range or SD to
    ''' column 2, at each bar's own Row.
    ''' </summary>
    Private Sub ComputeXbarValues()
        If PlotStep = 0 Then
            Exit Sub
        End If
        Dim RichTextBox As RichTextBox

        ' The notes box is read, appended to and assigned back, because it is reached through a
        ' Panel property rather than edited in place.
        RichTextBox = Panel.RichTextBox_Notes
        NoteWriter.AppendText(RichTextBox, WarningMessages(49))
        Panel.RichTextBox_Notes = RichTextBox

        ' StatusCodes(1) is set before any write and passed to every WriteStorageValue call.
        StatusCodes(1) = 1
        For AxisCount = 1 To Parameters.obscount
            ' Every 1000th subgroup yields to the message loop and appends a progress note with
            ' the current count.
            If (AxisCount Mod 1000) = 0 Then
                ProgressReporter.DoEvents()
                RichTextBox = Panel.RichTextBox_Notes
                NoteWriter.AppendText(RichTextBox, StringTable.GetString(570922) & AxisCount)
                Panel.RichTextBox_Notes = RichTextBox
            End If
            CellWriter.WriteStorageValue(Bars(AxisCount).xbar, 1, 1, Bars(AxisCount).Row, StatusCodes, PlotGridIndices)
            If Parameters.RangeChart = 0 Then
                CellWriter.WriteStorageValue(Bars(AxisCount).Range, 2, 1, Bars(AxisCount).Row, StatusCodes, PlotGridIndices)
            Else
                CellWriter.WriteStorageValue(Bars(AxisCount).SD, 2, 1, Bars(AxisCount).Row, StatusCodes, PlotGridIndices)
            End If
        Next AxisCount
    End Sub

    Private Sub FillReportHeader()
        SectionElement.Ptt.Title = WarningMessages(1)
        SectionElement.Ptt.Line1a = WarningMessages(19)
        SectionElement.Ptt.Line1b = RunTag

        ' The subtitle line is filled only when the subtitle compares greater than an empty
        ' string. The third line is always cleared.
        If Parameters.ReportSubTitle > "" Then
            SectionElement.Ptt.Line2a = WarningMessages(122)
            SectionElement.Ptt.Line2b = Parameters.ReportSubTitle
        End If

        SectionElement.Ptt.Line3a = ""
        SectionElement.Ptt.Line3b = ""

    End Sub

End Class
End Namespace
