' Turns the fitted results of one regression group into plots and, optionally, into worksheet
' cells. FillPlotSeries pairs a chosen residual series with a chosen x-axis quantity and hands
' point records plus labels to PlotWriter2. FillResidualArray and FillResidualArrayWithSe copy the
' chosen residual series into an array that is sorted and then drawn as a histogram or a
' probability plot. ApplyFormatsToGroup writes per-row result series back to the columns chosen in
' Storage. All four read the same Regression.Group(I1) entry, whose series are indexed 1 to N, so
' that group must already hold its fitted results.
Imports Reporting.ReportTypes
Imports Reporting.Regression
Imports Reporting.ScatterPlots
Imports Reporting.SectionVariable
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport

    '******************************************
    Private Sub FillPlotSeries(ByVal Resid As ColumnKind, ByVal OverX As PlotAxis, ByVal I1 As Integer)
        '******************************************
        Dim I2 As Integer
        ' Arr runs from 0 to N, but only elements 1 through N are filled, matching the 1-based
        ' group series that PlotWriter2 receives along with NumRows = N.
        Dim Arr(0 To Regression.Group(I1).N) As PlotArrayType

        For I2 = 1 To Regression.Group(I1).N
            ' The residual kind picks the Y series: None takes WeightedResid, First YResid, Second
            ' RawYResid and Third XResid.
            Select Case Resid
                Case ColumnKind.None
                    Arr(I2).Y = Regression.Group(I1).WeightedResid(I2)
                Case ColumnKind.First
                    Arr(I2).Y = Regression.Group(I1).YResid(I2)
                Case ColumnKind.Second
                    Arr(I2).Y = Regression.Group(I1).RawYResid(I2)
                Case ColumnKind.Third
                    Arr(I2).Y = Regression.Group(I1).XResid(I2)
            End Select
            ' The axis choice takes X from the fitted values (Zero, One), the observed data
            ' (Three, Four) or the mean of the pair (Two, Five); for example, Xhat 4 and Yhat 6
            ' under Two give X = (4 + 6) / 2 = 5.
            Select Case OverX
                Case PlotAxis.Zero
                    Arr(I2).X = Regression.Group(I1).Yhat(I2)
                Case PlotAxis.One
                    Arr(I2).X = Regression.Group(I1).Xhat(I2)
                Case PlotAxis.Two
                    Arr(I2).X = (Regression.Group(I1).Xhat(I2) + Regression.Group(I1).Yhat(I2)) / 2.0#
                Case PlotAxis.Three
                    Arr(I2).X = Regression.Group(I1).YData(I2)
                Case PlotAxis.Four
                    Arr(I2).X = Regression.Group(I1).XData(I2)
                Case PlotAxis.Five
                    Arr(I2).X = (Regression.Group(I1).XData(I2) + Regression.Group(I1).YData(I2)) / 2.0#
            End Select
            ' Row keeps the source worksheet row, so each plotted point can be traced back to its
            ' observation, and Text shows that same row number as the point label.
            Arr(I2).Row = Regression.Group(I1).Row(I2)
            Arr(I2).Text = CStr(Regression.Group(I1).Row(I2))
            ' Every point is placed in group 1 with F and W set to 1, so the whole group is drawn
            ' as one uniform series.
            Arr(I2).Group = 1
            Arr(I2).F = 1.0#
            Arr(I2).W = 1.0#
        Next I2
        ' NumRows tells the writer how many entries of Arr, counted from index 1, hold data.
        PlotParameters.NumRows = Regression.Group(I1).N
        PlotParameters.EditInteractive = CInt(FormatTable(109).Values(0))

        Dim ResidLabel As String
        ' The Y label and the residual title follow the same four cases as the data selection
        ' above, so a new ColumnKind has to be added to both Select blocks to keep the data and
        ' the labels in step.
        Select Case Resid
            Case ColumnKind.None
                PlotParameters.Labels.Y = StringTable.GetString(1001781) & AxisLabels.Y & StringTable.GetString(489786) & AxisLabels.X
                ResidLabel = StringTable.GetString(715253)
            Case ColumnKind.First
                PlotParameters.Labels.Y = StringTable.GetString(567891) & AxisLabels.Y & StringTable.GetString(1001828)
                ResidLabel = StringTable.GetString(715292)
            Case ColumnKind.Second
                PlotParameters.Labels.Y = StringTable.GetString(1001847) & AxisLabels.Y & StringTable.GetString(1001882)
                ResidLabel = StringTable.GetString(715333)
            Case ColumnKind.Third
                PlotParameters.Labels.Y = StringTable.GetString(567891) & AxisLabels.X & StringTable.GetString(1001905)
                ResidLabel = StringTable.GetString(715386)
        End Select
        Dim XLabel As String
        ' For the data axes (Three, Four) the plain variable name serves both as the axis label
        ' and as the title part, while the fitted and averaged axes wrap the name in StringTable
        ' text.
        Select Case OverX
            Case PlotAxis.Zero
                PlotParameters.Labels.X = StringTable.GetString(1001924) & AxisLabels.Y & StringTable.GetString(1001965)
                XLabel = StringTable.GetString(1001980) & AxisLabels.Y & StringTable.GetString(1001965)
            Case PlotAxis.One
                PlotParameters.Labels.X = StringTable.GetString(1001924) & AxisLabels.X & StringTable.GetString(1002001)
                XLabel = StringTable.GetString(1001980) & AxisLabels.X & StringTable.GetString(1002001)
            Case PlotAxis.Two
                PlotParameters.Labels.X = StringTable.GetString(1002016) & AxisLabels.X & StringTable.GetString(489786) & AxisLabels.Y & StringTable.GetString(1002079)
                XLabel = StringTable.GetString(1002112)
            Case PlotAxis.Three
                PlotParameters.Labels.X = AxisLabels.Y
                XLabel = PlotParameters.Labels.X
            Case PlotAxis.Four
                PlotParameters.Labels.X = AxisLabels.X
                XLabel = PlotParameters.Labels.X
            Case PlotAxis.Five
                PlotParameters.Labels.X = StringTable.GetString(1001678) & AxisLabels.X & StringTable.GetString(339469) & AxisLabels.Y & StringTable.GetString(1001699)
                XLabel = PlotParameters.Labels.X
        End Select
        ' The title joins the residual title and the x description with a StringTable separator,
        ' and T2 is cleared so no text left in the shared PlotParameters from an earlier call
        ' remains.
        PlotParameters.Labels.T = ResidLabel & StringTable.GetString(567973) & XLabel
        PlotParameters.Labels.YVarDataType = DataTypes.DataKind.Number
        PlotParameters.Labels.T2 = ""

        ' Display options come from format entry 108, which also supplies the value passed to
        ' WritePlot, while entry 109 above sets EditInteractive.
        PlotParameters.PlotSubType = FormatTable(108).MultiSubType
        PlotParameters.ShowRadiusPct = FormatTable(108).ShowRadiusPct
        PlotParameters.ShowAlpha = FormatTable(108).ShowAlpha
        PlotParameters.ShowNoInt = FormatTable(108).ShowNoInt
        ' OutMsg is built from the finished Y and X labels, so it has to come after both label
        ' blocks.
        PlotParameters.OutMsg = StringTable.GetString(1002167) & PlotParameters.Labels.Y & StringTable.GetString(560752) & PlotParameters.Labels.X
        PlotWriter2.WritePlot(PlotParameters, Arr, Section3Row, Section3Headers, FormatTable(108).Values(0), Panel)
    End Sub

    '*************************************
    Private Sub FillResidualArray(ByVal Resid As ColumnKind, ByVal I1 As Integer)
        '*************************************
        Dim I2 As Integer
        ' DD runs from 0 to N with data in 1 through N, the same count N that is later passed to
        ' Sort1Darray and CreateHistogram.
        Dim DD(0 To Regression.Group(I1).N) As Double
        For I2 = 1 To Regression.Group(I1).N
            Select Case Resid
                Case ColumnKind.None
                    DD(I2) = Regression.Group(I1).WeightedResid(I2)
                Case ColumnKind.First
                    DD(I2) = Regression.Group(I1).YResid(I2)
                Case ColumnKind.Second
                    DD(I2) = Regression.Group(I1).RawYResid(I2)
                Case ColumnKind.Third
                    DD(I2) = Regression.Group(I1).XResid(I2)
            End Select
        Next I2
        ' After this sort the order of DD no longer follows the group rows, so DD suits only
        ' distribution plots and not per-row output.
        ArraySorter.Sort1Darray(Regression.Group(I1).N, DD)
        Dim XL As String
        ' These labels match the Y-axis labels of FillPlotSeries for the same residual kind.
        Select Case Resid
            Case ColumnKind.None
                XL = StringTable.GetString(1001781) & AxisLabels.Y & StringTable.GetString(489786) & AxisLabels.X
            Case ColumnKind.First
                XL = StringTable.GetString(567891) & AxisLabels.Y & StringTable.GetString(1001828)
            Case ColumnKind.Second
                XL = StringTable.GetString(1001847) & AxisLabels.Y & StringTable.GetString(1001882)
            Case ColumnKind.Third
                XL = StringTable.GetString(567891) & AxisLabels.X & StringTable.GetString(1001905)
        End Select
        Dim T As String
        ' The histogram title is a StringTable prefix followed by the same residual label used for
        ' the axis.
        T = StringTable.GetString(917920) & XL
        ' Format entries 111 and 112 supply the histogram settings, and the sorted DD with its
        ' count N supplies the data.
        Call PlotRenderer.CreateHistogram("", FormatTable(111).Values(0), CInt(FormatTable(112).Values(0)), FormatTable(111).MultiSubType, Section3Row, Section3Headers, Regression.Group(I1).N, DD, T, XL, Panel)
    End Sub

    '****************************************
    Private Sub FillResidualArrayWithSe(ByVal Resid As ColumnKind, ByVal I1 As Integer)
        '****************************************
        Dim I2 As Integer
        ' The array layout and sort are the same as in FillResidualArray; only the labelling and
        ' the plot type differ.
        Dim DD(0 To Regression.Group(I1).N) As Double
        For I2 = 1 To Regression.Group(I1).N
            Select Case Resid
                Case ColumnKind.None
                    DD(I2) = Regression.Group(I1).WeightedResid(I2)
                Case ColumnKind.First
                    DD(I2) = Regression.Group(I1).YResid(I2)
                Case ColumnKind.Second
                    DD(I2) = Regression.Group(I1).RawYResid(I2)
                Case ColumnKind.Third
                    DD(I2) = Regression.Group(I1).XResid(I2)
            End Select
        Next I2
        ArraySorter.Sort1Darray(Regression.Group(I1).N, DD)
        Dim XL As String
        ' Only the None case differs from FillResidualArray: it uses the short residual title
        ' instead of the composite weighted-residual label.
        Select Case Resid
            Case ColumnKind.None
                XL = StringTable.GetString(715253)
            Case ColumnKind.First
                XL = StringTable.GetString(567891) & AxisLabels.Y & StringTable.GetString(1001828)
            Case ColumnKind.Second
                XL = StringTable.GetString(1001847) & AxisLabels.Y & StringTable.GetString(1001882)
            Case ColumnKind.Third
                XL = StringTable.GetString(567891) & AxisLabels.X & StringTable.GetString(1001905)
        End Select
        ' Format entries 114 and 115 together with ValueIndex configure the probability plot, and
        ' the trailing 1 and 0.0 are passed as fixed arguments.
        Call PlotRenderer.CreateProbPlot(FormatTable(114), FormatTable(115), ValueIndex, Section3Row, Section3Headers, Regression.Group(I1).N, DD, XL, Panel, 1, 0.0#)
    End Sub

    '*******************************
    Private Sub ApplyFormatsToGroup(ByVal I1 As Integer)
        '***********************
        'This routine stores the results of the Deming Regression
        'if called for by user.
        Dim I2 As Integer
        Dim I3 As Integer
        With Regression.Group(I1)
            ' NumSVC acts as a gate: when it is zero, no cell is written, even if some slots are
            ' marked active.
            If Storage.NumSVC > 0 Then
                For I2 = 1 To .N
                    ' For each observation I2, every storage slot whose Active flag equals 1 gets
                    ' one number, written at the observation's source row in that slot's FCol
                    ' column.
                    For I3 = 1 To Storage.NumSV
                        If Storage.SV(I3).Active = 1 Then
                            ' The slot number fixes the series: 1 to 4 write YPred_Data and its
                            ' SE, LCL and UCL companions, 5 and 6 write Xhat and Yhat, 7 to 10
                            ' write the four residual kinds, and 11 writes Weights, while a slot
                            ' above 11 writes nothing.
                            Select Case I3
                                Case 1
                                    CellWriter.WriteNumber(.YPred_Data(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 2
                                    CellWriter.WriteNumber(.YPredSE_Data(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 3
                                    CellWriter.WriteNumber(.YPredLCL_Data(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 4
                                    CellWriter.WriteNumber(.YPredUCL_Data(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 5
                                    CellWriter.WriteNumber(.Xhat(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 6
                                    CellWriter.WriteNumber(.Yhat(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 7
                                    CellWriter.WriteNumber(.XResid(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 8
                                    CellWriter.WriteNumber(.YResid(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 9
                                    CellWriter.WriteNumber(.RawYResid(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 10
                                    CellWriter.WriteNumber(.WeightedResid(I2), .Row(I2), Storage.SV(I3).FCol)
                                Case 11
                                    CellWriter.WriteNumber(.Weights(I2), .Row(I2), Storage.SV(I3).FCol)
                            End Select
                        End If
                    Next I3
                Next I2
            End If
        End With
    End Sub


End Class
End Namespace
