Namespace Reporting
    Partial Friend NotInheritable Class SummaryReport

        ' Principal component regression: the data scan, correlation matrix and its eigen
        ' decomposition, variable checks and residual plots, as the ridge twin
        ' (RegressionReportBuilder) runs them.
    Private Sub ScanDataRows()

        Partition = 0
        Subtitle = ""

        Global.Reporting.MatrixPrinter.MapToBlockIndexChecked(Cluster, (Cluster), SecondValue, FirstValue)
        ReDim _designMatrix(SecondValue, FirstValue)

        ReDim _meanValues(Cluster)
        ReDim Counts(Cluster)
        ReDim Maxima(Cluster)
        ReDim Sums(Cluster)

        SampleSize = 0
        Radius = 0.0#
        ReDim Items(Closes)
        ReDim _selectedCases(Reserve)
        Bottom = 0
        Right = 0

        REM Initialize column minimums and maximums.

        For Delay = 1 To Cluster
            ' Sentinel extremes make the first valid value replace both bounds, so no special
            ' first-row case is needed.
            Maxima(Delay) = 1.7E+308
            Sums(Delay) = -1.7E+308
        Next Delay

        For Top = 1 To Reserve
            If Top Mod 100 = 0 Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(570922) & Top)
            End If

            If FilterEngine.IsRowAllowed(Top) Then
                Bottom = Bottom + 1
                _selectedCases(Bottom) = Top

                CellWriter.ReadRecord(Top, Frame, ValueRows, Items, Left)

                If Left = 0 Then
                    Right = Right + 1
                    _selectedCases(Right) = Top

                    If Cursor > 0 Then
                        Drift = CDbl(Items(Cursor))
                    Else
                        Drift = 1.0
                    End If

                    SampleSize = SampleSize + 1
                    Radius = Radius + Drift
                    For Delay = 1 To Cluster
                        Width = CDbl(Items(Factors2(Delay).Var.VarNo))
                        If Width < Maxima(Delay) Then
                            Maxima(Delay) = Width
                        End If
                        If Width > Sums(Delay) Then
                            Sums(Delay) = Width
                        End If
                        ' The first valid row only seeds the means, because with no earlier weight
                        ' there is no cross-product term to add.
                        If SampleSize > 1 Then
                            'Compute a running MEAN for each variable.
                            Height = Drift * (Width - _meanValues(Delay)) / Radius

                            'Compute the incremental element of the sums of cross products.
                            Opacity = (Radius - Drift) * Height
                            ' Only Color >= Delay is visited, so just one triangle of the
                            ' symmetric matrix is filled. Those means are still the old ones,
                            ' which is why the mean update comes after this loop.
                            For Color = Delay To Cluster
                                Global.Reporting.MatrixPrinter.MapToBlockIndex(Color, Delay, Phase, Batch)
                                _designMatrix(Phase, Batch) = _designMatrix(Phase, Batch) + Opacity * (Items(Factors2(Color).Var.VarNo) - _meanValues(Color))
                            Next Color
                        Else
                            Height = Drift * (Width - _meanValues(Delay)) / Radius
                        End If
                        'Save the running averages in the _meanValues array
                        _meanValues(Delay) = _meanValues(Delay) + Height
                    Next Delay
                Else
                    Kind = 0
                    For Delay = 1 To LastRow
                        ' -1.7E+308 marks a missing value here, as DBNull does.
                        If Not IsDBNull(Items(Factors2(Delay).Var.VarNo)) AndAlso Items(Factors2(Delay).Var.VarNo) = -1.7E+308 Then
                            Kind = -1
                        End If
                        If IsDBNull(Items(Factors2(Delay).Var.VarNo)) Then
                            Kind = -1
                        End If
                    Next Delay

                    If Kind = 0 Then
                        Right = Right + 1
                        _selectedCases(Right) = Top
                    End If
                End If
            End If
        Next Top

        ProgressReporter.DoEvents()

        Style = SampleSize
        ' Partition -1 means usable data was found. With no valid row or no positive total weight,
        ' the sub stops with an error message.
        If Style > 0 And Radius > 0 Then
            Partition = -1
            Bottom = Right
            ' Trims the row list to the count carried forward as Bottom.
            ReDim Preserve _selectedCases(Bottom)
        Else
            Prefix = _messageTexts(34)
            Exit Sub
        End If
    End Sub
        Private Sub ComputeCorrelationMatrix()

            ReDim _weightMatrix(Marker, Marker)
            ReDim _eigenValues(Marker)

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(16))

            For Segment = 1 To Marker
                Global.Reporting.MatrixPrinter.MapToBlockIndex(Segment, Segment, Line, Page)
                ' Yields to the UI every 50 variables so long runs stay responsive.
                If Segment Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                Elevation = _designMatrix(Line, Page)
                If Elevation < ReportSettings.Epsilon Then
                    Elevation = 0.0
                End If
                _eigenValues(Segment) = Elevation

                For Cycle = Segment To Marker
                    Global.Reporting.MatrixPrinter.MapToBlockIndex(Segment, Cycle, Phase, Batch)
                    Global.Reporting.MatrixPrinter.MapToBlockIndex(Cycle, Cycle, Group, Sequence)
                    ' Gain takes only the last diagonal entry.
                    If Segment = Marker And Cycle = Marker Then
                        Gain = _designMatrix(Phase, Batch)
                    End If

                    Roll = _designMatrix(Group, Sequence)
                    If Roll < ReportSettings.Epsilon Then
                        Roll = 0.0
                    End If

                    ' Yaw is the square root of the two diagonal entries' product, and the ratio
                    ' below is their correlation; E.g. diagonals 4 and 9 with cross entry 3 give 3
                    ' / 6 = 0.5. On the diagonal the ratio is 1.
                    Yaw = Elevation * Roll
                    If Yaw < ReportSettings.Epsilon Then
                        Yaw = 0.0
                    Else
                        Yaw = Math.Sqrt(Yaw)
                    End If

                    Pitch = _designMatrix(Phase, Batch)
                    If Math.Abs(Pitch) < ReportSettings.Epsilon Then
                        Pitch = 0.0
                    End If

                    ' When either variance is clipped to zero the pair is skipped and its entry
                    ' stays 0 from the ReDim, so no division by zero occurs.
                    If Yaw > 0.0 Then
                        _weightMatrix(Segment, Cycle) = Pitch / Yaw
                        ' Only the upper triangle is computed; mirroring keeps the matrix
                        ' symmetric for the eigen step.
                        _weightMatrix(Cycle, Segment) = _weightMatrix(Segment, Cycle)
                    End If
                Next Cycle
            Next Segment

            ProgressReporter.DoEvents()

            ReDim _frequencies(LastRow)
            ReDim _loadingMatrix(LastRow, LastRow)

            Global.Reporting.MatrixPrinter.ComputeEigenDecomposition(LastRow, 1, _weightMatrix, _frequencies, _loadingMatrix)

            For Delay = 1 To LastRow
                ' Rounding can leave small negative eigenvalues; they are clipped to zero.
                If _frequencies(Delay) < 0.0 Then _frequencies(Delay) = 0.0
            Next Delay

            ProgressReporter.DoEvents()

        End Sub
        Private Sub ValidateVariables()

            ' Version stays 0 on success and becomes -1 at the first failed check; each check
            ' shows one message and exits, so later checks are skipped.
            Version = 0
            FooterText = StringTable.GetString(191240)
            HeaderText = StringTable.GetString(191240)

            ' Positions is filled up to LastRow, so LastRow must not exceed Cluster.
            ReDim Positions(Cluster)

            For Delay = 1 To LastRow
                ' A Ranks of 0 means that no factor has matched this row yet.
                Ranks(Delay) = 0
                Positions(Delay) = Factors2(Delay).Var.VarNo
            Next Delay

            For Delay = 1 To LastRow
                Alignment = Positions(Delay)
                Color = 0

                ' A variable counts as a duplicate when its VarNo matches one already mapped in an
                ' earlier row.
                If Delay > 1 Then
                    For Slot = 1 To Delay - 1
                        If Factors2(Ranks(Slot)).Var.VarNo = Alignment Then
                            Color = 1
                            ' Pushing the loop variable past its bound ends the For loop at the
                            ' first match.
                            Slot = Delay + 1
                        End If
                    Next Slot
                End If

                If Color = 1 Then
                    Dim Response As MsgBoxResult = MsgBox(_messageTexts(5) & StringTable.GetString(50054) & CStr(Alignment) & StringTable.GetString(50054) & _messageTexts(14), MsgBoxStyle.OkOnly)
                    Version = -1
                    Exit Sub
                End If

                For Slot = 1 To LastRow
                    ' Takes the first factor with this VarNo.
                    If Alignment = Factors2(Slot).Var.VarNo Then
                        Ranks(Delay) = Slot
                        Slot = LastRow + 1
                    End If
                Next Slot

                If Ranks(Delay) = 0 Then
                    Dim Response As MsgBoxResult = MsgBox(_messageTexts(5) & StringTable.GetString(50054) & CStr(Alignment) & StringTable.GetString(50054) & _messageTexts(14), MsgBoxStyle.OkOnly)
                    Version = -1
                    Exit Sub
                End If
            Next Delay

            ProgressReporter.DoEvents()

            For Delay = 1 To Marker
                Global.Reporting.MatrixPrinter.MapToBlockIndex(Delay, Delay, Anchor, Column)
                ' A diagonal entry below Epsilon means the variable has no variance, so it cannot
                ' be correlated.
                If _designMatrix(Anchor, Column) < ReportSettings.Epsilon Then
                    Dim Response As MsgBoxResult = MsgBox(_messageTexts(5) & StringTable.GetString(50054) & CStr(Factors2(Delay).Var.VarNo) & StringTable.GetString(50054) & _messageTexts(8), MsgBoxStyle.OkOnly)
                    Version = -1
                    Exit Sub
                End If
            Next Delay

            ProgressReporter.DoEvents()

            Global.Reporting.MatrixPrinter.MapToBlockIndexChecked(Marker, Marker, Start, Count)

            ProgressReporter.DoEvents()

            Global.Reporting.MatrixPrinter.MapToBlockIndex(Marker, Marker, Row, Column)

        End Sub
    ''' <summary>
    ''' A residual plot of the retained components' fit: kind 4 against the response, kind 5 against
    ''' predictor term. Plot kind, editing and labels come from the panel rows style, edit, label.
    ''' </summary>
    Private Sub BuildScatterPlot(ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal label As Integer)
        Dim plot As ScatterPlots.SpInParmsType
        Dim points() As ScatterPlots.PlotArrayType
        Dim count As Integer
        plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        plot.VariableLabels = CInt(Bands(label).Values(0))
        plot.EditInteractive = CInt(Bands(edit).Values(0))
        plot.PlotSubType = Bands(style).PlotSubType
        plot.ShowRadiusPct = Bands(style).ShowRadiusPct
        plot.ShowAlpha = Bands(style).ShowAlpha
        plot.ShowNoInt = Bands(style).ShowNoInt
        plot.NumGroups = 1
        ReDim plot.GroupName(1)
        plot.GroupName(1) = StringTable.GetString(120110)
        plot.Labels.G = plot.GroupName(1)
        plot.Labels.YVar = _rowLabels(Cluster)
        plot.Labels.Y = StringTable.GetString(567891) & plot.Labels.YVar
        plot.Labels.XVar = If(kind = 4, _rowLabels(Cluster), _rowLabels(term))
        plot.Labels.X = plot.Labels.XVar
        plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
        plot.Labels.XVarDataType = DataTypes.DataKind.Number
        plot.Labels.YVarDataType = DataTypes.DataKind.Number
        plot.OutMsg = StringTable.GetString(If(kind = 4, 906402, 906455))
        ReDim points(Bottom)
        For CurrentRow = 1 To Bottom
            If Targets(CurrentRow) <> -1.7E+308 Then
                count += 1
                points(count).Group = 1
                points(count).W = 1
                points(count).F = 1
                points(count).Y = Targets(CurrentRow)
                If kind = 4 Then
                    points(count).X = Payloads(CurrentRow)
                Else
                    CellWriter.ReadRecord(_selectedCases(CurrentRow), Frame, ValueRows, Items, Left)
                    points(count).X = Items(Factors2(Ranks(term)).Var.VarNo)
                End If
                points(count).Text = CStr(_selectedCases(CurrentRow))
            End If
        Next CurrentRow
        If count > 0 Then
            plot.NumRows = count
            PlotWriter2.WritePlot(plot, points, LabelIndex, Aliases, Bands(style).Values(0), _panelForm)
        End If
    End Sub

    End Class
End Namespace
