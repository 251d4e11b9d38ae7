' Builds the picture sections of a Deming regression report: a scatter plot for each group or for
' all groups combined, a difference-versus-mean plot, and per-level series and residual plots.
' WriteSectionTables picks the work by section number. It fills the shared PlotParameters, has a
' builder turn group data into a 1-based PlotData array and pass it to PlotFormEditor or
' PlotWriter2, then calls ReportPrinter.WritePictureSection. PlotParameters is shared between the
' builders and each one overwrites only the fields it needs, so ConfigureScatterPlot is called
' before the group settings and labels are applied.
Namespace Reporting

    Partial Friend NotInheritable Class DemingRegressionReport

        ''' <summary>
        ''' Runs only when there is more than one grouping level. Section1Row is reset to 0 before
        ''' the combined plot is built, and that plot is then written as its own picture section.
        ''' </summary>
        Private Sub ShowGroupedPlot()
            If Regression.NumGroupingLevels > 1 Then
                Section1Row = 0
                ConfigureScatterPlot()
                Document.Ptt.Line2a = StringTable.GetString(111410)
                Document.Ptt.Line2b = StringTable.GetString(622460)
                OpenCombinedPlot()
                Document.FirstSectionTitle = 1
                Document.PictureSizeFlag = 1
                ReportPrinter.WritePictureSection(Section1Row, StringTable.GetString(1001335), 4, 4, 1, Section1Headers, TextStyle, RowLabels, Rulers, SectionLists, Document)
            End If
        End Sub

        ''' <summary>
        ''' Sets the plot up for one group: GroupName is resized so that only slot 1 is used, and it
        ''' holds this group's label. Every section title adds the group variable and the formatted
        ''' group label when there is more than one grouping level; otherwise only the base title is
        ''' used.
        ''' </summary>
        Private Sub WriteSectionTables(ByVal SectionNum As Integer, ByVal GroupNum As Integer)
            ConfigureScatterPlot()
            PlotParameters.NumGroups = 1
            ReDim PlotParameters.GroupName(1)
            PlotParameters.GroupName(1) = Regression.GroupingLabels(GroupNum)
            PlotParameters.Labels.G = StringTable.GetString(24172)

            Dim LevelNum, DetailNum, MeanNum, ResidualNum As Integer

            Select Case SectionNum
                Case 1
                    ' Each section builds its plot only when its flag is nonzero, but the picture
                    ' section is written either way, using the section's current row and headers.
                    If Section1Flag <> 0 Then
                        OpenGroupPlot(GroupNum)
                    End If
                    Document.FirstSectionTitle = 1
                    Document.PictureSizeFlag = 12
                    ReportPrinter.WritePictureSection(Section1Row, StringTable.GetString(714695) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GroupNum), False), ""), 4, 4, 1, Section1Headers, TextStyle, RowLabels, Rulers, SectionLists, Document)
                Case 2
                    If Section2Flag <> 0 Then
                        BuildBlandAltmanPlot(GroupNum)
                    End If
                    Document.FirstSectionTitle = 1
                    Document.PictureSizeFlag = 0
                    ReportPrinter.WritePictureSection(Section2Row, StringTable.GetString(714869) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GroupNum), False), ""), 4, 4, 1, Section2Headers, TextStyle, RowLabels, Rulers, SectionLists, Document)
                Case 3
                    If Section3GroupFlag <> 0 Then
                        ' Makes one FillPlotSeries call for each pairing of a level and a detail
                        ' entry. For example, 2 levels and 3 detail entries give 6 calls, all for
                        ' the same GroupNum.
                        For LevelNum = 1 To GroupLevelCount
                            For DetailNum = 1 To MaxGroupDetail
                                FillPlotSeries(GroupEntries(LevelNum), CType(DetailEntries(DetailNum), PlotAxis), GroupNum)
                            Next DetailNum
                        Next LevelNum
                    End If
                    ' The mean and detail flags each run their own pass over the same levels, so
                    ' enabling both fills the residual arrays twice per level: once plain and once
                    ' with standard errors.
                    If Section3MeanFlag <> 0 Then
                        For MeanNum = 1 To GroupLevelCount
                            FillResidualArray(GroupEntries(MeanNum), GroupNum)
                        Next MeanNum
                    End If
                    If Section3DetailFlag <> 0 Then
                        For ResidualNum = 1 To GroupLevelCount
                            FillResidualArrayWithSe(GroupEntries(ResidualNum), GroupNum)
                        Next ResidualNum
                    End If
                    Document.FirstSectionTitle = 1
                    Document.PictureSizeFlag = 0
                    ReportPrinter.WritePictureSection(Section3Row, StringTable.GetString(714924) & If(Regression.NumGroupingLevels > 1, StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GroupNum), False), ""), 4, 4, 1, Section3Headers, TextStyle, RowLabels, Rulers, SectionLists, Document)
            End Select
        End Sub

        ''' <summary>
        ''' Copies the N points of one group into PlotData starting at index 1, leaving index 0 at
        ''' its default. Each point gets Group = 1 because the plot is set up to show a single
        ''' group, and F and W are both 1.
        ''' </summary>
        Private Sub OpenGroupPlot(ByVal GroupNum As Integer)

            Dim PlotData() As ScatterPlots.PlotArrayType
            Dim I As Integer

            With Regression.Group(GroupNum)
                ReDim PlotData(.N)
                For I = 1 To .N
                    PlotData(I).X = .XData(I)
                    PlotData(I).Y = .YData(I)
                    PlotData(I).Row = .Row(I)
                    PlotData(I).Text = CStr(.Row(I))
                    PlotData(I).Group = 1
                    PlotData(I).F = 1
                    PlotData(I).W = 1
                Next I

                PlotParameters.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm
                PlotParameters.NumRows = .N
            End With
            ' The interactive-edit flag comes from format entry 102, while the plot subtype and
            ' display switches below come from entry 101.
            PlotParameters.EditInteractive = CInt(FormatTable(102).Vals(0))
            PlotParameters.Labels.X = AxisLabels.XLab
            PlotParameters.Labels.Y = AxisLabels.YLab
            ' Labels.Y and Labels.X must be assigned first, because the title is built from them.
            ' The extra prefix is added only when the regression kind is Deming.
            PlotParameters.Labels.T = If(Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming, StringTable.GetString(1001414), "") & StringTable.GetString(1001433) & PlotParameters.Labels.Y & StringTable.GetString(567973) & PlotParameters.Labels.X
            PlotParameters.Labels.T2 = If(Regression.NumGroupingLevels > 1, GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(GroupNum), False) & StringTable.GetString(191313), "") & StringTable.GetString(1001476)

            ' The regression is cloned and the chosen group's clone is put into slot 1. The plot's
            ' single group 1 then carries this group's fit. For example, with GroupNum 3,
            ' Deming.Group(1) becomes a copy of group 3, which matches Group = 1 on every point.
            PlotParameters.Deming = CType(Regression.Clone(), Regression.DemingRegType)
            PlotParameters.Deming.Group(1) = CType(PlotParameters.Deming.Group(GroupNum).Clone(), Regression.DemingRegGroupType)
            PlotParameters.PlotSubType = FormatTable(101).PlotSubType
            PlotParameters.ShowRadiusPct = FormatTable(101).ShowRadiusPct
            PlotParameters.ShowAlpha = FormatTable(101).ShowAlpha
            PlotParameters.ShowNoInt = FormatTable(101).ShowNoInt
            PlotParameters.OutMsg = StringTable.GetString(1001505)

            PlotFormEditor.ShowPlot(PlotParameters, PlotData, Section1Row, Section1Headers, FormatTable(101).Vals(0), Panel)

        End Sub

        ''' <summary>
        ''' Merges the points of every group into one plot, keeping each point's original group
        ''' number so it lines up with GroupName(GroupNum). A note is appended to the panel before
        ''' the plot is built.
        ''' </summary>
        Private Sub OpenCombinedPlot()

            Dim PlotData() As ScatterPlots.PlotArrayType
            Dim I As Integer
            Dim GroupNum As Integer

            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(1001562))

            PlotParameters.NumGroups = Regression.NumGroupingLevels
            ReDim PlotParameters.GroupName(PlotParameters.NumGroups)
            For I = 1 To PlotParameters.NumGroups
                PlotParameters.GroupName(I) = Regression.GroupingLabels(I)
            Next I

            PlotParameters.Labels.G = GroupVarText
            ' PlotData starts with only slot 0, and NumRows starts at 0. NumRows then serves as
            ' the running offset where the next group's points are written.
            ReDim PlotData(0)

            PlotParameters.Formtype = FENBEFEN.Enums._FormType.DemingRegPlotFrm
            PlotParameters.NumRows = 0
            PlotParameters.EditInteractive = CInt(FormatTable(102).Vals(0))
            PlotParameters.Labels.X = AxisLabels.XLab
            PlotParameters.Labels.Y = AxisLabels.YLab
            PlotParameters.Labels.T = If(Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming, StringTable.GetString(1001414), "") & StringTable.GetString(1001433) & PlotParameters.Labels.Y & StringTable.GetString(567973) & PlotParameters.Labels.X
            PlotParameters.Labels.T2 = ""

            PlotParameters.Deming = CType(Regression.Clone(), Regression.DemingRegType)
            PlotParameters.PlotSubType = FormatTable(101).PlotSubType
            PlotParameters.ShowRadiusPct = FormatTable(101).ShowRadiusPct
            PlotParameters.ShowAlpha = FormatTable(101).ShowAlpha
            PlotParameters.ShowNoInt = FormatTable(101).ShowNoInt

            For GroupNum = 1 To Regression.NumGroupingLevels
                With Regression.Group(GroupNum)
                    ' Groups with BetaError set are left out completely: their points add no rows,
                    ' although their names stay in GroupName.
                    If .BetaError = False Then
                        ' The array grows with Preserve so earlier groups' points are kept. For
                        ' example, with groups of N = 5 and N = 4, the first group fills 1 to 5
                        ' and NumRows becomes 5, then the second fills 6 to 9 and NumRows becomes
                        ' 9.
                        ReDim Preserve PlotData(PlotParameters.NumRows + .N)
                        For I = 1 To .N
                            PlotData(PlotParameters.NumRows + I).X = .XData(I)
                            PlotData(PlotParameters.NumRows + I).Y = .YData(I)
                            PlotData(PlotParameters.NumRows + I).Row = .Row(I)
                            PlotData(PlotParameters.NumRows + I).Text = CStr(.Row(I))
                            PlotData(PlotParameters.NumRows + I).Group = GroupNum
                            PlotData(PlotParameters.NumRows + I).F = 1
                            PlotData(PlotParameters.NumRows + I).W = 1
                        Next I

                        PlotParameters.NumRows = PlotParameters.NumRows + .N
                    End If
                End With
            Next GroupNum
            PlotParameters.OutMsg = StringTable.GetString(1001603)

            PlotFormEditor.ShowPlot(PlotParameters, PlotData, Section1Row, Section1Headers, FormatTable(101).Vals(0), Panel)

        End Sub

        ''' <summary>
        ''' Plots the difference against the mean for each point. Y is XData minus YData, and X is
        ''' their average. For example, XData = 10 and YData = 8 give the point (9, 2).
        ''' </summary>
        Private Sub BuildBlandAltmanPlot(ByVal GroupNum As Integer)

            Dim PlotData() As ScatterPlots.PlotArrayType
            Dim I As Integer

            With Regression.Group(GroupNum)
                ReDim PlotData(.N)
                For I = 1 To .N
                    PlotData(I).Y = .XData(I) - .YData(I)
                    PlotData(I).X = (.XData(I) + .YData(I)) / 2
                    PlotData(I).Row = .Row(I)
                    PlotData(I).Text = CStr(.Row(I))
                    PlotData(I).Group = 1
                    PlotData(I).F = 1
                    PlotData(I).W = 1
                Next I

                PlotParameters.NumRows = .N
            End With
            ' This plot takes its interactive flag from format entry 105 and its style settings
            ' from entry 104. Labels.T is built from the new Y and X labels, so it must be
            ' assigned after them.
            PlotParameters.EditInteractive = CInt(FormatTable(105).Vals(0))
            PlotParameters.Labels.Y = StringTable.GetString(980178) & AxisLabels.XLab & StringTable.GetString(1743) & AxisLabels.YLab & StringTable.GetString(36888)
            PlotParameters.Labels.X = StringTable.GetString(1001678) & AxisLabels.XLab & StringTable.GetString(339469) & AxisLabels.YLab & StringTable.GetString(1001699)
            PlotParameters.Labels.T = StringTable.GetString(909525) & PlotParameters.Labels.Y & StringTable.GetString(567973) & PlotParameters.Labels.X
            PlotParameters.Labels.T2 = ""

            PlotParameters.PlotSubType = FormatTable(104).PlotSubType
            PlotParameters.ShowRadiusPct = FormatTable(104).ShowRadiusPct
            PlotParameters.ShowAlpha = FormatTable(104).ShowAlpha
            PlotParameters.ShowNoInt = FormatTable(104).ShowNoInt
            PlotParameters.OutMsg = StringTable.GetString(1001708)

            ' The result goes to PlotWriter2 rather than PlotFormEditor, and it is placed with
            ' Section2Row and Section2Headers, which the section 2 picture is written with.
            PlotWriter2.WritePlot(PlotParameters, PlotData, Section2Row, Section2Headers, FormatTable(104).Vals(0), Panel)

        End Sub

    End Class

End Namespace
