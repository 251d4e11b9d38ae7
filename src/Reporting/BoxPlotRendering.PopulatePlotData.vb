' Fills a box-plot structure with synthetic sample rows laid out by group and subgroup, using a
' fixed set of Y values chosen by the plot's input type. PopulatePlotData first picks those values
' and the number of points per group. It then sets the group counts and fills the name arrays.
' Next it writes one XYData row per group, subgroup and point, adding error bars for the
' speed-of-sound types. When the limits are marked custom, the written rows go to ApplyAxisScaling
' with the Y range taken from the limits.
Imports DrawingTypes = Reporting.ScatterPlots
Namespace Reporting

    Partial Module BoxPlotRendering

        Public Sub PopulatePlotData(ByRef limits As DrawingTypes.DataLimitsType, ByRef plot As BoxPlotInStructure, ByVal inputType As FENBEFEN.Enums._ProcDataInputType)

            Dim grpIdx As Integer
            Dim h As Integer
            Dim grp1 As Integer
            Dim ku As Integer
            Dim i As Integer

            Dim MinX, MaxX As Double

            'Zero label.
            plot.SPL.Labels.Clear()

            ' MinX and MaxX bound the sample Y values, and both are also passed to
            ' ApplyAxisScaling at the end.
            MinX = 3
            MaxX = 118

            Dim grpNo As Integer
            Dim yValues As Double()
            ' The choice is made on plot.SPL.ProcDataInputType, not on the inputType argument,
            ' which is only passed on to ApplyAxisScaling.
            Select Case plot.SPL.ProcDataInputType
                Case FENBEFEN.Enums._ProcDataInputType.SpeedOfSound, FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundUS
                    ' Rows read from index 1, so element 0 of each array is never used; here the
                    ' single point is 57.5.
                    yValues = {0.0, (MaxX - MinX) / 2.0}
                    limits.NumPointsPerGroup = 1
                Case FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundError, FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundGWLSD
                    yValues = {0.0, 0.0}
                    limits.NumPointsPerGroup = 1
                Case Else
                    yValues = {0.0, MinX, 5.0, 10.0, 11.0, 12.0, 13.0, 14.0, 15.0, 20.0, 21.0, 22.0, 23.0, 24.0, 25.0, 26.0, 27.0, 28.0, 29.0, 30.0, 31.0, 32.0, 33.0, 34.0, 35.0, 36.0, 37.0, 38.0, 39.0, 40.0, 45.0, 46.0, 47.0, 48.0, 49.0, 50.0, 55.0, 57.0, 83.0, MaxX}
                    ' The upper bound is 39, so each group gets 39 points running from MinX up to
                    ' MaxX.
                    limits.NumPointsPerGroup = yValues.GetUpperBound(0)
            End Select


            ' Counts are clamped to at least 1 so the totals never drop to zero; for example, 3
            ' groups and 0 subgroups give NumGroups 3 and NumRows 3 times the points per group.
            plot.SPL.NumGrp1s = MathHelper.Max(limits.NumGroups, 1)
            plot.SPL.NumGrp2s = MathHelper.Max(limits.NumSubGroups, 1)

            plot.SPL.NumGroups = plot.SPL.NumGrp1s * plot.SPL.NumGrp2s
            plot.SPL.NumRows = plot.SPL.NumGroups * limits.NumPointsPerGroup

            ku = plot.SPL.NumGroups
            ' The name arrays are used from index 1, so element 0 stays empty.
            ReDim plot.SPL.GroupName(ku)
            For h = 1 To ku
                plot.SPL.GroupName(h) = StringTable.GetString(60665) & CStr(h)
            Next h
            ReDim plot.SPL.Grp1Name(limits.NumGroups)
            ' With only one subgroup level, the first-level names use a different string-table
            ' label.
            If plot.SPL.NumGrp2s = 1 Then
                For grpNo = 1 To limits.NumGroups
                    plot.SPL.Grp1Name(grpNo) = StringTable.GetString(419043) & CStr(grpNo)
                Next grpNo
            Else
                For grpIdx = 1 To limits.NumGroups
                    plot.SPL.Grp1Name(grpIdx) = StringTable.GetString(566364) & CStr(grpIdx)
                Next grpIdx
            End If
            ReDim plot.SPL.Grp2Name(limits.NumSubGroups)
            For i = 1 To limits.NumSubGroups
                plot.SPL.Grp2Name(i) = StringTable.GetString(566371) & CStr(i)
            Next i

            ReDim plot.XYData(plot.SPL.NumRows)
            Dim rowno = 0
            Dim groupNo = 0
            ' These loops use the raw limits counts, so rowno ends as the number of rows actually
            ' written, and that count is passed to ApplyAxisScaling.
            For grp1 = 1 To limits.NumGroups
                For h = 1 To limits.NumSubGroups
                    groupNo = groupNo + 1
                    For i = 1 To limits.NumPointsPerGroup
                        rowno = rowno + 1
                        With plot.XYData(rowno)
                            .Grp1 = grp1
                            .Grp2 = h
                            .Group = groupNo
                            ' Y shrinks with the fourth root of the subgroup index; at subgroup 16
                            ' the value is halved, so 57.5 becomes 28.75.
                            .Y = yValues(i) / (h ^ 0.25)
                            .F = 1.0
                            .X = grp1
                            .Text = rowno.ToString
                        End With

                        Select Case plot.SPL.ProcDataInputType
                            Case FENBEFEN.Enums._ProcDataInputType.SpeedOfSound, FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundUS
                                '5% error bars
                                plot.XYData(rowno).ErrY.UserDelta = plot.XYData(rowno).Y / 20
                                ' For example, Y of 57.5 gives a delta of 2.875 and bounds of
                                ' 54.625 to 60.375.
                                plot.XYData(rowno).ErrY.UserLowerBound = plot.XYData(rowno).Y - plot.XYData(rowno).ErrY.UserDelta
                                plot.XYData(rowno).ErrY.UserUpperBound = plot.XYData(rowno).Y + plot.XYData(rowno).ErrY.UserDelta
                            Case FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundError, FENBEFEN.Enums._ProcDataInputType.SpeedOfSoundGWLSD
                                'error bars extending 15 from value
                                plot.XYData(rowno).ErrY.UserDelta = 15
                                ' With Y at 0 the bounds become -15 and 15.
                                plot.XYData(rowno).ErrY.UserLowerBound = plot.XYData(rowno).Y - plot.XYData(rowno).ErrY.UserDelta
                                plot.XYData(rowno).ErrY.UserUpperBound = plot.XYData(rowno).Y + plot.XYData(rowno).ErrY.UserDelta
                        End Select

                    Next i
                Next h
            Next grp1

            ' The axis is built from the limits only when Custom equals 1; otherwise no scaling is
            ' applied here.
            If limits.Custom = 1 Then
                Dim axis0 As New DrawingTypes.AxisParmsType
                axis0.Ref.MinPlot = limits.YMin
                axis0.Ref.MaxPlot = limits.YMax
                axis0.Scale = 1
                ApplyAxisScaling(rowno, MinX, MaxX, axis0, plot.XYData, inputType)
            End If

        End Sub

    End Module

End Namespace
