' Produces the scatter-plot section of the report and the header and pass control around it.
' BuildPlot walks every pair of columns up to ColumnLimit and calls DrawScatterPlot once per
' requested group view. It talks to DrawScatterPlot only through shared fields: XIndex, YIndex,
' FirstGroupMask, SecondGroupMask, SelectedVariable and VariableIndex. DrawScatterPlot merges four
' row blocks into one 1-based point array and hands it to PlotWriter2.WritePlot. RunPlotPasses
' sets _layoutMode before each RenderReport call, and RenderReport dispatches on ExtraKind.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder27

        Private Sub BuildPlot()

            NoteWriter.AppendText(_panel.RichTextBox_Notes, ReportTexts(46))

            ' Caps the number of plotted columns at one less than FirstGroupCount; for example,
            ' FirstGroupCount 4 with ColumnLimit 10 leaves ColumnLimit 3.
            If ColumnLimit > FirstGroupCount - 1 Then
                ColumnLimit = FirstGroupCount - 1
            End If
            If ColumnLimit > FirstGroupCount - 1 Then
                ColumnLimit = FirstGroupCount - 1
            End If

            ' These fixed indices pick the PlotVariables entries DrawScatterPlot reads:
            ' SelectedVariable supplies subtype and display flags and the value passed to
            ' WritePlot, and VariableIndex supplies the interactive-edit setting.
            SelectedVariable = 24
            VariableIndex = 25
            ' Each unordered column pair is visited once with XIndex below YIndex; ColumnLimit 3
            ' gives (1,2), (1,3) and (2,3), so PlotMode 3 yields nine plots.
            If ColumnLimit > 1 Then
                For XIndex = 1 To ColumnLimit - 1
                    ProgressReporter.DoEvents()
                    For YIndex = XIndex + 1 To ColumnLimit
                        ' A mask of 0 hides that group's points in DrawScatterPlot. Mode 3 draws
                        ' group 1 hidden, then group 2 hidden, then both shown. Mode 1 and mode 2
                        ' draw only the first or second of those views, and any other mode draws
                        ' nothing.
                        Select Case PlotMode
                            Case Is = 3
                                FirstGroupMask = 0 : SecondGroupMask = -1 : DrawScatterPlot()
                                FirstGroupMask = -1 : SecondGroupMask = 0 : DrawScatterPlot()
                                FirstGroupMask = -1 : SecondGroupMask = -1 : DrawScatterPlot()
                            Case Is = 1
                                FirstGroupMask = 0 : SecondGroupMask = -1 : DrawScatterPlot()
                            Case Is = 2
                                FirstGroupMask = -1 : SecondGroupMask = 0 : DrawScatterPlot()
                        End Select
                    Next
                Next
            Else
                ' With ColumnLimit 1 or less there is no distinct pair, so column 1 is plotted
                ' against itself.
                XIndex = 1 : YIndex = 1
                Select Case PlotMode
                    Case Is = 3
                        FirstGroupMask = 0 : SecondGroupMask = -1 : DrawScatterPlot()
                        FirstGroupMask = -1 : SecondGroupMask = 0 : DrawScatterPlot()
                        FirstGroupMask = -1 : SecondGroupMask = -1 : DrawScatterPlot()
                    Case Is = 1
                        FirstGroupMask = 0 : SecondGroupMask = -1 : DrawScatterPlot()
                    Case Is = 2
                        FirstGroupMask = -1 : SecondGroupMask = 0 : DrawScatterPlot()
                End Select
            End If
            ProgressReporter.DoEvents()
        End Sub


        Private Sub DrawScatterPlot()
            ' The plot holds all four row blocks at once; with no rows at all, nothing is written.
            RowCount = FirstGroupCount + FirstGroupCount2 + SecondGroupCount + ThirdGroupCount
            If RowCount < 1 Then
                Exit Sub
            End If

            ' ModeIndex 0 and 1 pass straight through as the picture size flag; any other value
            ' becomes 9.
            Select Case ModeIndex
                Case Is = 0
                    Header.PictureSizeFlag = 0
                Case Is = 1
                    Header.PictureSizeFlag = 1
                Case Else
                    Header.PictureSizeFlag = 9
            End Select

            ' Counts is offset by one from the column number, matching XColumn = XIndex + 1 below,
            ' and the result is that column's share of Total as a percentage.
            XPercent = Counts(XIndex + 1) / Total * 100.0
            YPercent = Counts(YIndex + 1) / Total * 100.0

            Dim GS As ScatterPlots.SpInParmsType

            With GS
                .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
                .VariableLabels = ConvertedValue
                .EditInteractive = CInt(PlotVariables(VariableIndex).ParagraphValues(0))
                .Overlay = 0
                .NumGroups = 2
                ' The array holds NumGroups + 1 entries so names sit at 1-based indices 1 and 2,
                ' with index 0 unused.
                .GroupName = New String(.NumGroups) {}
                ' A nonzero GroupOrder swaps the two legend names; the row loop swaps group
                ' numbers the same way, so names and points stay matched.
                If GroupOrder = 0 Then
                    .GroupName(1) = GroupNames(1)
                    .GroupName(2) = GroupNames(2)
                Else
                    .GroupName(1) = GroupNames(2)
                    .GroupName(2) = GroupNames(1)
                End If


                .Labels.XVar = StringTable.GetString(817933) + CStr(XIndex)
                .Labels.YVar = StringTable.GetString(817933) + CStr(YIndex)
                .Labels.T = StringTable.GetString(920075) + .Labels.YVar + StringTable.GetString(560752) + .Labels.XVar
                .DataLabelVar = 1
                .Labels.X = .Labels.XVar + StringTable.GetString(49370) + Format(XPercent, StringTable.GetString(920122)) + StringTable.GetString(920129)
                .Labels.Y = .Labels.YVar + StringTable.GetString(49370) + Format(YPercent, StringTable.GetString(920122)) + StringTable.GetString(920129)
                .Labels.T1 = ""
                .Labels.T2 = ""
                .Labels.G = StringTable.GetString(24172)

                .OutMsg = .Labels.T
                Dim PlotArray() As ScatterPlots.PlotArrayType
                .PlotSubType = PlotVariables(SelectedVariable).PlotSubType
                .ShowRadiusPct = PlotVariables(SelectedVariable).ShowRadiusPct
                .ShowAlpha = PlotVariables(SelectedVariable).ShowAlpha
                .ShowNoInt = PlotVariables(SelectedVariable).ShowNoInt
                .NumRows = RowCount
                ' ReDim allocates RowCount + 1 slots; rows fill indices 1 to RowCount and slot 0
                ' is left empty.
                ReDim PlotArray(.NumRows)

                XColumn = XIndex + 1
                YColumn = YIndex + 1
                ' Rows come in four consecutive blocks: primary, secondary, tertiary, then
                ' remaining. Each source row is the plot row minus the sizes of earlier blocks.
                ' With block sizes 2, 3, 4 and 1, row 6 reads tertiary row 1 and row 10 reads
                ' remaining row 1.
                For RowIndex = 1 To RowCount
                    If (RowIndex <= FirstGroupCount2) Then
                        PlotArray(RowIndex).Text = PrimaryLabels(RowIndex)
                        PlotArray(RowIndex).W = 1.0
                        PlotArray(RowIndex).F = 1.0
                        PlotArray(RowIndex).X = PrimaryCoordinates(RowIndex, XColumn)
                        PlotArray(RowIndex).Y = PrimaryCoordinates(RowIndex, YColumn)
                        ' In every block the mask follows the group number: group 1 rows test
                        ' FirstGroupMask and group 2 rows test SecondGroupMask. GroupOrder only
                        ' decides which blocks get which number.
                        If (GroupOrder <> 0) Then
                            PlotArray(RowIndex).Group = 2
                            ' For the 0 and -1 masks set by BuildPlot, Not 0 is true, so a hidden
                            ' group's X is overwritten with -1.7E+308, near the Double minimum.
                            ' Not -1 is false, so the real coordinate is kept.
                            If Not SecondGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        Else
                            PlotArray(RowIndex).Group = 1
                            If Not FirstGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        End If
                    ElseIf (RowIndex <= (FirstGroupCount2 + ThirdGroupCount)) Then
                        PlotArray(RowIndex).Text = SecondaryLabels(RowIndex - FirstGroupCount2)
                        PlotArray(RowIndex).W = 1.0
                        PlotArray(RowIndex).F = 1.0
                        PlotArray(RowIndex).X = SecondaryCoordinates(RowIndex - FirstGroupCount2, XColumn)
                        PlotArray(RowIndex).Y = SecondaryCoordinates(RowIndex - FirstGroupCount2, YColumn)
                        If (GroupOrder <> 0) Then
                            PlotArray(RowIndex).Group = 2
                            If Not SecondGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        Else
                            PlotArray(RowIndex).Group = 1
                            If Not FirstGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        End If
                    ElseIf (RowIndex <= (FirstGroupCount2 + ThirdGroupCount + FirstGroupCount)) Then
                        ' This block takes its text from _rowLabels and its points from
                        ' TertiaryCoordinates, both indexed after the first two blocks.
                        PlotArray(RowIndex).Text = _rowLabels(RowIndex - FirstGroupCount2 - ThirdGroupCount)
                        PlotArray(RowIndex).W = 1.0
                        PlotArray(RowIndex).F = 1.0
                        PlotArray(RowIndex).X = TertiaryCoordinates(RowIndex - FirstGroupCount2 - ThirdGroupCount, XColumn)
                        PlotArray(RowIndex).Y = TertiaryCoordinates(RowIndex - FirstGroupCount2 - ThirdGroupCount, YColumn)
                        If (GroupOrder <> 0) Then
                            PlotArray(RowIndex).Group = 1
                            If Not FirstGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        Else
                            PlotArray(RowIndex).Group = 2
                            If Not SecondGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        End If
                    Else
                        ' The final block holds SecondGroupCount rows, the part of RowCount left
                        ' after the other three blocks.
                        PlotArray(RowIndex).Text = RemainingLabels(RowIndex - FirstGroupCount2 - ThirdGroupCount - FirstGroupCount)
                        PlotArray(RowIndex).W = 1.0
                        PlotArray(RowIndex).F = 1.0
                        PlotArray(RowIndex).X = RemainingCoordinates(RowIndex - FirstGroupCount2 - ThirdGroupCount - FirstGroupCount, XColumn)
                        PlotArray(RowIndex).Y = RemainingCoordinates(RowIndex - FirstGroupCount2 - ThirdGroupCount - FirstGroupCount, YColumn)
                        If (GroupOrder <> 0) Then
                            PlotArray(RowIndex).Group = 1
                            If Not FirstGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        Else
                            PlotArray(RowIndex).Group = 2
                            If Not SecondGroupMask Then
                                PlotArray(RowIndex).X = -1.7E+308
                            End If
                        End If
                    End If
                Next

                If RowCount > 0 Then
                    .NumRows = RowCount
                    PlotWriter2.WritePlot(GS, PlotArray, RowStart, RowHeaders, PlotVariables(SelectedVariable).ParagraphValues(0), _panel)
                End If

            End With

        End Sub


        Private Sub SetPageTitle()
            ' Resets the page counter to 0.
            ReportSettings.PageLayout.CurrentPage = 0
            Header.Ptt.Title = ReportTexts(1)
            Header.Ptt.Line1a = ReportTexts(10)
            ' The second header line spans the label range from Labels(1) to
            ' Labels(FirstGroupCount), with ReportTexts(11) placed between them.
            Header.Ptt.Line1b = Labels(1) + StringTable.GetString(50054) + ReportTexts(11) + StringTable.GetString(50054) + Labels(FirstGroupCount)
        End Sub

        Private Sub RunPlotPasses()

            ' ExtraCount 3 renders both layouts, mode 1 then mode 2. Counts 1 and 2 render a
            ' single layout, and any other count renders nothing.
            Select Case ExtraCount
                Case Is = 3
                    ' RenderReport takes no arguments, so _layoutMode, assigned just before each
                    ' call, is the only thing that differs between passes.
                    _layoutMode = 1
                    RenderReport()
                    _layoutMode = 2
                    RenderReport()
                Case Is = 1
                    ' For the same GroupOrder, counts 1 and 2 choose opposite layout modes.
                    If Not GroupOrder Then
                        _layoutMode = 2
                        RenderReport()
                    Else
                        _layoutMode = 1
                        RenderReport()
                    End If
                Case Is = 2
                    If Not GroupOrder Then
                        _layoutMode = 1
                        RenderReport()
                    Else
                        _layoutMode = 2
                        RenderReport()
                    End If
            End Select

        End Sub

        Private Sub RenderReport()

            ' ExtraKind 1 builds the full report and 2 builds the detail table. Any other value
            ' leaves the pass empty.
            Select Case ExtraKind
                Case Is = 1
                    BuildReport()
                Case Is = 2
                    BuildDetailTable()
            End Select

        End Sub

    End Class
End Namespace
