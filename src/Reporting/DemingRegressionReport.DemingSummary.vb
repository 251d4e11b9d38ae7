' Writes the Deming regression sections of a report into the shared Document through
' ReportPrinter: a per-group summary heading, a per-group residuals table, a list of active stored
' variables, and the settings for a scatter plot. Each writer sets TitleRuler to Rulers(1), writes
' a title block, applies tab stops from one entry of Rulers, and switches formatting with
' ApplyFormatting before its caption rows, restoring it with ApplyFormatting(Document, 0, 0)
' afterwards. The two table writers call their header routine again whenever CurrentPage passes
' PageLimit, so those header routines must be safe to repeat partway through a table. The group
' index d selects entries in Regression.Group and Regression.GroupingLabels.
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport


    '==============================================================================================

    Private Sub WriteDemingSummary(ByVal d As Int32)
        '-----------------------------------------------------------------------------------------------
        'Purpose: Writing Section Head
        'Inputs:  d, group number
        'Output:  None

        '== Begin Section Head
        '==============================================================================================

        Document.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(Document)
        ' Rulers(6) gives the layout for the five-cell caption rows below, and it is applied again
        ' after the section header is written.
        ReportPrinter.ApplyTabStops(Rulers(6), Document)

        'Sub-Title 1
        '-------------------------------------------------------------------------------------
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        Dim temp1 As String = StringTable.GetString(714411)
        Dim temp2 As String
        ' With zero or one grouping level the title has no suffix. Otherwise the suffix is built
        ' from two string-table pieces around GroupVarText and the formatted label of group d.
        If Regression.NumGroupingLevels <= 1 Then
            temp2 = ""
        Else
            temp2 = StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False)
        End If
        ReportPrinter.WriteSectionHeader(temp1 & temp2, "", 0, Document)
        ReportPrinter.ApplyTabStops(Rulers(6), Document)

        ReportPrinter.ApplyFormatting(Document, 1, 0)
        '-------------------------------------------------------------------------------------
        ReportPrinter.WriteRow(StringTable.GetString(50054), 0, StringTable.GetString(340985), 0, StringTable.GetString(1000865), 0, StringTable.GetString(340985), 0, StringTable.GetString(340985), 0, Document)
        ' The confidence level is 100 * (1 - Alpha_CI): an Alpha_CI of 0.05 gives a value near 95.
        ' It is appended with the default Double-to-string conversion, so no rounding is applied,
        ' and it is repeated in the fourth and fifth cells.
        ReportPrinter.WriteRow(StringTable.GetString(50054), 0, StringTable.GetString(340985), 0, StringTable.GetString(914646), 0, StringTable.GetString(416322) & 100.0# * (1 - Regression.Alpha_CI) & StringTable.GetString(29085), 0, StringTable.GetString(416393) & 100.0# * (1 - Regression.Alpha_CI) & StringTable.GetString(29085), 0, Document)
        ReportPrinter.WriteRow(StringTable.GetString(50054), 0, StringTable.GetString(644428), 0, StringTable.GetString(1000886), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, Document)
        ReportPrinter.WriteRow(StringTable.GetString(352848), 0, StringTable.GetString(1000842), 0, StringTable.GetString(1000907), 0, StringTable.GetString(1000928), 0, StringTable.GetString(1000928), 0, Document)

        ReportPrinter.ApplyFormatting(Document, 0, 0)

        '== End Section Head
        '==============================================================================================
    End Sub

    ''' <summary>
    ''' Writes the residuals table for group d. If the group has more than ReportSettings.MaxRows
    ''' observations, nothing at all is written, not even the header.
    ''' </summary>
    Private Sub WriteDemingGroupDetail(ByVal d As Int32)
        '-----------------------------------------------------------------------------------------------
        'Purpose: Writing Section Body
        'Inputs:  d, group number
        'Output:  None

        If Regression.Group(d).N > ReportSettings.MaxRows Then
            Exit Sub
        End If

        ' The output width and first-section flag are set before the header so that the first
        ' title block picks them up.
        ReportSettings.PageLayout.OutputWidth = 10
        Document.FirstSectionTitle = 1
        Call WriteResidualsHeader(d)

        Dim ind As Int32
        ' RowValues is used from index 1 to 7, and index 0 stays unused.
        ReDim RowValues(7)
        ' Observations are 1-based. When N is 0, only the header and the two trailing blank lines
        ' are written.
        For ind = 1 To Regression.Group(d).N
            'If the next value in the table will overlap the bottom margin then draw a grouping level header
            'and continue the group tabel on the next page.
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                Call WriteResidualsHeader(d)
            End If
            RowValues(1) = Regression.Group(d).Row(ind)
            ' X and Y data use the Mean decimal format, while all four residual columns below use
            ' the Resid format.
            RowValues(2) = ValueFormatter.FormatValue(Regression.Group(d).XData(ind), DecimalFormat.Mean)
            RowValues(3) = ValueFormatter.FormatValue(Regression.Group(d).YData(ind), DecimalFormat.Mean)
            RowValues(4) = ValueFormatter.FormatValue(Regression.Group(d).XResid(ind), DecimalFormat.Resid)
            RowValues(5) = ValueFormatter.FormatValue(Regression.Group(d).YResid(ind), DecimalFormat.Resid)
            RowValues(6) = ValueFormatter.FormatValue(Regression.Group(d).RawYResid(ind), DecimalFormat.Resid)
            RowValues(7) = ValueFormatter.FormatValue(Regression.Group(d).WeightedResid(ind), DecimalFormat.Resid)

            ' Only the third cell is followed by RowSpacing; every other cell is followed by 0.
            ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), RowSpacing, RowValues(4), 0, RowValues(5), 0, RowValues(6), 0, RowValues(7), 0, Document)

        Next 'ind
        ' Two blank lines separate this group's table from whatever is written next.
        ReportPrinter.WriteBlankLine(Document)
        ReportPrinter.WriteBlankLine(Document)

    End Sub

    ''' <summary>
    ''' Writes the title and three caption rows for the residuals table, using the seven-column
    ''' layout from Rulers(5).
    ''' </summary>
    Private Sub WriteResidualsHeader(ByVal d As Int32)
        '-----------------------------------------------------------------------------------------------
        'Purpose: Writing SubHeader
        'Inputs:  d, group number
        'Output:  None

        'Sub-Title 1
        '-------------------------------------------------------------------------------------
        Document.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(Document)
        ReportPrinter.ApplyTabStops(Rulers(5), Document)
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        Dim temp1 As String = StringTable.GetString(13674)
        Dim temp2 As String
        If Regression.NumGroupingLevels <= 1 Then
            temp2 = ""
        Else
            temp2 = StringTable.GetString(920663) & GroupVarText & StringTable.GetString(567839) & ValueFormatter.FormatLabel(Regression.GroupingLabels(d), False)
        End If
        ReportPrinter.WriteSectionHeader(temp1 & temp2, "", 0, Document)
        ReportPrinter.ApplyTabStops(Rulers(5), Document)
        ReportPrinter.ApplyFormatting(Document, 1, 0)
        '-------------------------------------------------------------------------------------
        ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(1000951), 0, StringTable.GetString(1000968), 0, StringTable.GetString(1000985), 0, If(Regression.Reg_Type = Reporting.Regression.RegressionKind.Deming, StringTable.GetString(998408), ""), 0, Document)
        ReportPrinter.WriteRow(StringTable.GetString(198178), 0, StringTable.GetString(50054), 0, StringTable.GetString(50054), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(1001006), 0, StringTable.GetString(1001027), 0, Document)
        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(352848), 0, StringTable.GetString(352851), 0, StringTable.GetString(1001046), 0, StringTable.GetString(1001063), 0, StringTable.GetString(1001080), 0, StringTable.GetString(1001006), 0, Document)

        ReportPrinter.ApplyFormatting(Document, 0, 0)
    End Sub

    ''' <summary>
    ''' Lists each active stored variable by name next to its column text, then writes a closing
    ''' note. Nothing is written when NumSVC is 0.
    ''' </summary>
    Private Sub WriteStoreValues()
        '-----------------------------------------------------------------------------------------------
        'Purpose: Writing Section Body
        'Inputs:  None
        'Notes:   Write the SPECIAL VARIABLES
        'Output:  None

        'Return if there are no SV's.
        If Storage.NumSVC = 0 Then Exit Sub

        ReportSettings.PageLayout.OutputWidth = 10
        Document.FirstSectionTitle = 1
        Call WritePageTitle()

        Dim ind As Int32
        ReDim RowValues(2)
        ' Only entries with Active = 1 are written. RowValues(2) is looked up in
        ' ReportSettings.Columns using the entry's FCol.
        For ind = 1 To Storage.NumSV
            If Storage.SV(ind).Active = 1 Then
                ' As in the residuals table, passing the page limit repeats the page title before
                ' the next row.
                If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                    Call WritePageTitle()
                End If
                RowValues(1) = Storage.SV(ind).Name
                RowValues(2) = ReportSettings.Columns(Storage.SV(ind).FCol)
                ReportPrinter.WriteCells(RowValues(1), 0, RowValues(2), 0, Document)
            End If
        Next
        ReportPrinter.WriteBlankLine(Document)
        ' The closing note is written once, after all rows and a blank line.
        ReportPrinter.WriteCells(StringTable.GetString(1001101), 0, Document)

    End Sub

    ''' <summary>
    ''' Line2a and Line2b are assigned before WriteTitleBlock so that this title block carries them.
    ''' Rulers(8) lays out the two-cell caption row.
    ''' </summary>
    Private Sub WritePageTitle()
        '-----------------------------------------------------------------------------------------------
        'Purpose: Writing SubHeader
        'Inputs:  None
        'Output:  None

        'Sub-Title 1
        '-------------------------------------------------------------------------------------
        Document.Ptt.Line2a = StringTable.GetString(111410)
        Document.Ptt.Line2b = StringTable.GetString(622460)
        Document.TitleRuler = Rulers(1)

        ReportPrinter.WriteTitleBlock(Document)
        ReportPrinter.ApplyTabStops(Rulers(8), Document)
        ReportPrinter.ApplyFormatting(Document, 1, 1)
        ReportPrinter.WriteSectionHeader(StringTable.GetString(582578), "", 0, Document)

        ReportPrinter.WriteBlankLine(Document)
        ReportPrinter.WriteCells(StringTable.GetString(1001289), 0, StringTable.GetString(340341), 0, Document)
        ReportPrinter.ApplyFormatting(Document, 0, 0)

    End Sub

    ''' <summary>
    ''' Fills PlotParameters and AxisLabels for the scatter plot. Both axis labels are cut by
    ''' ProgressReporter.Truncate with a limit of 30, and Alpha is copied from Regression.Alpha_CI.
    ''' </summary>
    Private Sub ConfigureScatterPlot()
        ' Purpose: Put DR specific variables on form 

        PlotParameters.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        PlotParameters.VariableLabels = ValueIndex
        PlotParameters.Overlay = 0
        AxisLabels.XLabel = ProgressReporter.Truncate(XVarText, 30)
        AxisLabels.YLabel = ProgressReporter.Truncate(YVarText, 30)
        PlotParameters.Labels.T1 = ""
        PlotParameters.Labels.T2 = ""
        PlotParameters.Alpha = Regression.Alpha_CI
        ' The plot labels copy the axis labels here, so the prefixes added later for
        ' multiple-variable input reach AxisLabels only, not PlotParameters.Labels.
        PlotParameters.Labels.XVar = AxisLabels.XLabel
        PlotParameters.Labels.YVar = AxisLabels.YLabel

        ' For single-variable input, the first Y variable's data type is used. For multiple
        ' variables, neighbouring pairs are compared, and the first mismatch sets the type to
        ' Mixed. With one Y variable the loop does not run, so the first type is kept. Any other
        ' input kind leaves YVarDataType unchanged.
        Select Case Regression.Y_InputType
            Case Reporting.Regression.InputKind.SingleVariable
                PlotParameters.Labels.YVarDataType = Regression.YVars(1).Var.DataType
            Case Reporting.Regression.InputKind.MultipleVariables
                Dim same_type As Boolean = True
                For ind As Int32 = 2 To Regression.NumYVars
                    If Regression.YVars(ind - 1).Var.DataType <> Regression.YVars(ind).Var.DataType Then
                        same_type = False
                        Exit For
                    End If
                Next
                PlotParameters.Labels.YVarDataType = If(same_type = True, Regression.YVars(1).Var.DataType, _
                                                        DataTypes.DataKind.Mixed)
                AxisLabels.YLabel = StringTable.GetString(1001312) & AxisLabels.YLabel
        End Select

        ' The X axis follows the same rules as Y: first variable's type, Mixed on any adjacent
        ' mismatch, and a string-table prefix added to the label for multiple-variable input.
        Select Case Regression.X_InputType
            Case Reporting.Regression.InputKind.SingleVariable
                PlotParameters.Labels.XVarDataType = Regression.XVars(1).Var.DataType
            Case Reporting.Regression.InputKind.MultipleVariables
                Dim same_type As Boolean = True
                For ind As Int32 = 2 To Regression.NumXVars
                    If Regression.XVars(ind - 1).Var.DataType <> Regression.XVars(ind).Var.DataType Then
                        same_type = False
                        Exit For
                    End If
                Next
                PlotParameters.Labels.XVarDataType = If(same_type = True, Regression.XVars(1).Var.DataType, _
                                                        DataTypes.DataKind.Mixed)
                AxisLabels.XLabel = StringTable.GetString(1001312) & AxisLabels.XLabel
        End Select

    End Sub

End Class
End Namespace
