' Builds an EWMA control chart of subgroup ranges or SDs, computes per-segment one-sided
' standardized CUSUM sums, writes each subgroup's mean and spread into storage cells, and fills
' the report title block. The routines share class state: QcParams, SubgroupRows indexed 1 to
' obscount, the Panel notes box, and working fields such as Total, Weight, Wavelength and
' Frequency. ComputeCusum reads xbar, Count and Segment from each subgroup and writes its Cusum
' bounds back. The chart reads EwmaRbar, ErLimits and Rruns instead. The long loops yield to the
' UI and append a progress note every 1000 rows.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Reporting

    Partial Friend NotInheritable Class CapabilityCalculator

        '
        Private Sub DrawEwmaChart()

            Const Xs1 As Integer = 84
            Const Xs2 As Integer = 85

            ' With no observations there is nothing to draw, so the routine returns before
            ' allocating any series.
            If QcParams.obscount < 1 Then Exit Sub

            Try
                ' Ten series are initialized, but only 1 (EWMA points), 2 (center line) and 4
                ' (limit band) receive points here.
                Dim Qcplot(9) As DensityPlotTypes.QCPlotLineDataType
                For PlotIndex As Integer = 0 To 9
                    Qcplot(PlotIndex).Initialize(1)
                Next

                With QcParams
                    For CurrentRow = 1 To .obscount

                        ' With no limits available each point is flagged True. Otherwise the flag
                        ' is true only when EwmaRbar falls outside that row's ErLimits.
                        If .PrimaryFlag = 0 Then
                            DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).EwmaRbar, -1.7E+308, -1.7E+308, True, Qcplot(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                        Else
                            DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).EwmaRbar, -1.7E+308, -1.7E+308, SubgroupRows(CurrentRow).EwmaRbar > SubgroupRows(CurrentRow).ErLimits.Upper Or SubgroupRows(CurrentRow).EwmaRbar < SubgroupRows(CurrentRow).ErLimits.Lower, Qcplot(1).Groups(1), SubgroupRows(CurrentRow).Rruns, Names(CurrentRow))
                        End If

                        ' Under Option Strict Off any nonzero PrimaryFlag counts as true, so limit
                        ' bands are added exactly when the branch above used the limit test.
                        If .PrimaryFlag Then
                            DensityPlotTypes.AddPlotPoint(CurrentRow, SubgroupRows(CurrentRow).ErLimits.Lower, SubgroupRows(CurrentRow).ErLimits.Upper, Qcplot(4).Groups(1))
                        End If
                    Next CurrentRow

                    ' The center line has just two points, at the first and last row, each taking
                    ' rcenter of its own row's segment. If those segments differ, the line joins
                    ' two different centers.
                    DensityPlotTypes.AddPlotPoint(1, .rcenter(SubgroupRows(1).Segment), Qcplot(2).Groups(1))
                    DensityPlotTypes.AddPlotPoint(.obscount, .rcenter(SubgroupRows(.obscount).Segment), Qcplot(2).Groups(1))

                End With

                'change the obs axis label to that given
                Dim RangeLabel As ScatterPlots.LabelSubstitutesType
                With RangeLabel
                    If QcParams.RangeChart = 0 Then
                        .Y = StringTable.GetString(373661)
                    Else 'R
                        .Y = StringTable.GetString(987718)
                    End If
                    ' A positive LabelVar uses that variable's alias as the x-axis label,
                    ' otherwise a fixed string.
                    If QcParams.LabelVar > 0 Then
                        .X = Aliases(LabelVarIndex)  'label name
                    Else
                        .X = StringTable.GetString(553675)
                    End If
                    ' The chart title is the y label followed by a fixed suffix.
                    .T = .Y + StringTable.GetString(223631)
                    .G = StringTable.GetString(24172)
                    .XVarDataType = QcParams.LabelVarDataType
                End With
                DensityPlotTypes.RenderPlot(DensityPlotTypes.PlotLineStyles.Secondary, QcParams.obscount, Qcplot, RangeLabel, Xs1, Xs2, ColumnIndices(ColumnIndex), Columns, Batch, LabelText, ChartSeries, Panel, 0)

            Catch ex As Exception
                ' Any failure while building or rendering leaves the chart undrawn and only sets
                ' Caption to a message.
                Caption = StringTable.GetString(987739)
            End Try

        End Sub
        '
        Private Sub ComputeCusum()

            ' Total and Weight hold +CusumH and -CusumH as the bounds passed to WidenRange.
            Total = QcParams.CusumH
            Weight = -QcParams.CusumH

            With QcParams
                ' Each segment number is a layer handled on its own. The XSigma > 0 test also
                ' keeps the division below from being by zero.
                For Layer = 1 To Attempts
                    If .showCusum = 1 And .XSigma(Layer) > 0 Then
                        With Panel
                            NoteWriter.AppendText(.RichTextBox_Notes, Tokens(120))
                        End With
                        ' Both running sums restart at zero for every layer, so one segment never
                        ' carries into the next.
                        Wavelength = 0
                        Frequency = 0
                        For CurrentRow = 1 To .obscount
                            If CurrentRow Mod 1000 = 0 Then
                                ProgressReporter.DoEvents()
                                With Panel
                                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
                                End With
                            End If
                            ' Abs lets rows with a negative Segment join the CUSUM of the matching
                            ' positive layer.
                            If Abs(SubgroupRows(CurrentRow).Segment) = Layer Then
                                If SubgroupRows(CurrentRow).Count = 0 Then
                                    ' Empty subgroups get both bounds set to -1.7E+308 and leave
                                    ' the running sums untouched.
                                    SubgroupRows(CurrentRow).Cusum.Upper = -1.7E+308
                                    SubgroupRows(CurrentRow).Cusum.Lower = -1.7E+308
                                Else
                                    ' Example: xbar 12, XCenter 10, XSigma 1, CuSumK 0.5 gives
                                    ' Yield 2, Wavelength 0 to 1.5, and Frequency max(0, -2.5) =
                                    ' 0.
                                    Yield = (SubgroupRows(CurrentRow).xbar - .XCenter(Layer)) / .XSigma(Layer)
                                    Wavelength = MathHelper.Max(0, Yield - .CuSumK + Wavelength)      'one-sided Cusums, for model <= X - K
                                    Frequency = MathHelper.Max(0, -Yield - .CuSumK + Frequency) 'for model >= -X - K
                                    SubgroupRows(CurrentRow).Cusum.Upper = Wavelength
                                    ' The lower sum is stored negated so it sits below zero beside
                                    ' the upper one.
                                    SubgroupRows(CurrentRow).Cusum.Lower = -Frequency

                                    ' The stored values are passed before any restart below, so a
                                    ' value that crossed CusumH still reaches Weight and Total.
                                    MathHelper.WidenRange(Wavelength, Weight, Total)
                                    MathHelper.WidenRange(-Frequency, Weight, Total)

                                    ' A sum above CusumH is reset for the next row to 0 or, when
                                    ' CuSumRestart is nonzero, to CusumH / 2. With H = 5 a sum of
                                    ' 6 is kept for this row and the next starts from 2.5.
                                    If Wavelength > .CusumH Then
                                        If .CuSumRestart = 0 Then
                                            Wavelength = 0
                                        Else
                                            Wavelength = .CusumH / 2
                                        End If
                                    End If
                                    If Frequency > .CusumH Then
                                        If .CuSumRestart = 0 Then
                                            Frequency = 0
                                        Else
                                            Frequency = .CusumH / 2
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ProgressReporter.DoEvents()
                    End If
                Next
            End With

        End Sub
        '
        Private Sub FillSubgroupStats()
            ' When Clusters is 0 nothing is written.
            If Clusters = 0 Then Exit Sub
            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, Tokens(49))
            End With
            ' Buckets(1) is set before any value is written through WriteStorageValue.
            Buckets(1) = 1
            ' Despite its name, Column walks the subgroups 1 to obscount.
            For Column = 1 To QcParams.obscount
                If Column Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Column))
                    End With
                End If

                With SubgroupRows(Column)
                    ' The mean goes to the first value slot and the range or SD to the second,
                    ' both on the row held in the subgroup's Row.
                    CellWriter.WriteStorageValue(.xbar, 1, 1, SubgroupRows(Column).Row, Buckets, Cells)

                    If QcParams.RangeChart = 0 Then
                        CellWriter.WriteStorageValue(SubgroupRows(Column).Range, 2, 1, SubgroupRows(Column).Row, Buckets, Cells)
                    Else
                        CellWriter.WriteStorageValue(SubgroupRows(Column).SD, 2, 1, SubgroupRows(Column).Row, Buckets, Cells)
                    End If

                End With
            Next
        End Sub
        ' 
        Private Sub SetTitleBlock()
            With Orientation.Ptt
                .Title = Tokens(1)
                .Line1a = Tokens(19)
                .Line1b = Label
                ' The subtitle lines are set only for a non-empty subtitle; otherwise Line2a and
                ' Line2b keep whatever they already held.
                If QcParams.ReportSubTitle > "" Then
                    .Line2a = Tokens(122)
                    .Line2b = QcParams.ReportSubTitle
                End If
                ' The third title line is always cleared.
                .Line3a = ""
                .Line3b = ""
            End With
        End Sub
    End Class
End Namespace
