' Builds a two-sample proportion report from option records and two-by-two count tables.
' RunAnalysis loops over break groups, loads each group's four cell counts into
' Profile.InputRecord and calls BuildReport. BuildReport turns the option records into Profile
' display flags, runs the loading and estimate steps in a fixed order, and stops if
' _crossTab.ErrorFlag is set. Otherwise it writes the title, body, optional tables and section
' plots. The section plots come from WriteSectionHeaders, which calls WriteSectionRow for each
' switched-on section while sharing _pictureCount and _heModel. Data moves through the shared
' Profile, Records, _crossTab and _heModel objects rather than through return values.
Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

#Region " Class-wide Variables "

#End Region

#Region " Report Output "

    ''' <summary>
    ''' Clears the cross-table first so no earlier contents carry over, then copies its layout
    ''' options from the first paragraph value of option records 453, 454, 457 and 459.
    ''' </summary>
    Private Sub ApplyCrossTabSettings()

        _crossTab.ClearTable()   'Clear the table
        _crossTab.RowJustification = 0
        _crossTab.DFmt(1) = Reporting.ValueFormatter.DecimalFormat(Records(457).ParagraphValues(0), 0)
        _crossTab.ShowTables = 1
        _crossTab.TablesDisplayed = 1
        _crossTab.ColumnJustifyType = CInt(Records(453).ParagraphValues(0))
        ' The stored number is cast to the ColumnWidthMode enum, so the record must hold one of
        ' that enum's values.
        _crossTab.ColumnWidthType = CType(CInt(Records(454).ParagraphValues(0)), Reporting.MatrixPrinter.ColumnWidthMode)
        _crossTab.CustomColumnWidthString = CStr(Records(459).ParagraphValues(0))
        _crossTab.SplitColumnHeadings = 0

    End Sub

    ''' <summary>
    ''' Runs once per break group from RunAnalysis, so every Profile flag and counter it uses is set
    ''' again here rather than kept from the previous group.
    ''' </summary>
    Private Sub BuildReport()

        ' Record 422 is a master switch: when it is zero, all variant flags are cleared whatever
        ' the individual options in records 425 to 429 hold.
        If Records(422).ParagraphValues(0) = 0 Then
            Profile.ShowVariants = 0
            Profile.ShowVariant0 = 0
            Profile.ShowVariant1 = 0
            Profile.ShowVariant2 = 0
            Profile.ShowVariant3 = 0
        Else
            Profile.ShowVariant0 = CInt(Records(425).ParagraphValues(0))
            Profile.ShowVariant1 = CInt(Records(427).ParagraphValues(0))
            Profile.ShowVariant2 = CInt(Records(428).ParagraphValues(0))
            Profile.ShowVariant3 = CInt(Records(429).ParagraphValues(0))
            ' The four option values are summed and then clamped to 1 below, so ShowVariants is
            ' 1 if any option is nonzero. For example, options 1, 0, 1, 0 give a sum of 2 and a
            ' flag of 1.
            Profile.ShowVariants = Profile.ShowVariant0 + Profile.ShowVariant1 + Profile.ShowVariant2 + Profile.ShowVariant3
            If Profile.ShowVariants <> 0 Then
                Profile.ShowVariants = 1
            End If
        End If

        ' Record 430 works the same way for the cross-table flags, overriding records 433 to 441
        ' when it is zero.
        If Records(430).ParagraphValues(0) = 0 Then
            Profile.ShowCrossTab = 0
            Profile.ShowCounts = 0
            Profile.ShowRowPercents = 0
            Profile.ShowProportions = 0
            Profile.ShowTotalPercents = 0
        Else
            ' For example, counts and total percents on (1, 0, 0, 1) leave ShowCrossTab at 2, not
            ' 1.
            Profile.ShowCounts = CInt(Records(433).ParagraphValues(0))
            Profile.ShowRowPercents = CInt(Records(439).ParagraphValues(0))
            Profile.ShowProportions = CInt(Records(440).ParagraphValues(0))
            Profile.ShowTotalPercents = CInt(Records(441).ParagraphValues(0))
            ' Unlike ShowVariants, this keeps the raw sum and is not clamped to 1.
            Profile.ShowCrossTab = Profile.ShowCounts + Profile.ShowRowPercents + Profile.ShowProportions + Profile.ShowTotalPercents
        End If

        ' The counters start at zero for each group before the loading steps below run.
        Profile.Counter1 = 0
        Profile.Counter2 = 0
        Profile.ShowSummary = CInt(Records(220).ParagraphValues(0))
        ' These steps run in this order, each filling Profile state that the later ones read.
        Call ApplyCoreSettings()
        Call ApplyModeSettings()
        Call ReadPrimaryValues()
        Call ReadSecondaryValues()
        Call LoadBaseStats()
        Call LoadInputs()
        Call ComputeInferredFlags()
        Call LoadSettings()
        Call LoadTableOptions()
        ' The error flag is cleared just before ComputeEstimates, so a flag left by an earlier
        ' group cannot stop this one.
        _crossTab.ErrorFlag = 0

        Call ComputeEstimates()
        ' If the estimates failed, nothing is printed for this group, and RunAnalysis then stops
        ' its loop as well.
        If _crossTab.ErrorFlag <> 0 Then Exit Sub
        Call RefreshReportData()

        Reporting.ReportSettings.PageLayout.PageBreakFlag = -1

        ' A page break is requested only when the current page already has printed lines.
        If Reporting.ReportSettings.PageLayout.LinesPrinted > 0 Then
            Reporting.ReportPrinter.InsertPageBreakIfNeeded(_heModel)
        End If

        'Insert the title
        Select Case _selectedIndex
            ' Only these five selections set a title; any other _selectedIndex leaves the title as
            ' it was.
            Case 332
                _heModel.Ptt.Title = Reporting.StringTable.GetString(844465)
            Case 335
                _heModel.Ptt.Title = Reporting.StringTable.GetString(1187572)
            Case 336
                _heModel.Ptt.Title = Reporting.StringTable.GetString(1187665)
            Case 337
                _heModel.Ptt.Title = Reporting.StringTable.GetString(1187750)
            Case 338
                _heModel.Ptt.Title = Reporting.StringTable.GetString(1187851)
        End Select
        Call Reporting.ReportPrinter.WriteTitleBlock(_heModel)

        Call ComposeReport()
        ' The group pointer is reset so that EvaluateGroups starts from the first group.
        Profile.GroupPointer = 0
        Call EvaluateGroups()
        Call WriteOptionalTables()
        Call RunChecks()
        Call WriteSectionHeaders()

    End Sub

    Private Sub WriteSectionHeaders()
        Dim i As Integer

        ' When no section is shown, neither the rows nor the picture section are written.
        If _anySectionShown <> 0 Then
            ' The picture count is reset to zero before the rows, which receive this value in turn.
            _pictureCount = 0
            For i = 0 To 3
                ' The Integer is converted to Boolean here, so any nonzero switch writes that
                ' section, and a zero skips it. Indices 0 to 3 match the four cases in
                ' WriteSectionRow.
                If _sectionSwitches(i) Then
                    Call WriteSectionRow(i)
                End If
            Next i

            ' Once every row is done, the picture section is written with the count the rows built
            ' up.
            _heModel.PictureSizeFlag = 0
            _heModel.FirstSectionTitle = 1
            Call Reporting.ReportPrinter.WritePictureSection(_pictureCount, Reporting.StringTable.GetString(796367), _
                  _crossTab.SectionAddLong, 10, 11, 4, _
                  _groupNames, _rulerIndex, _labels, _rulers, _sectionLists, _heModel)
        End If

    End Sub

    ''' <summary>
    ''' The value of i, from 0 to 3, selects the fill routine and a pair of option records: the plot
    ''' settings record and the one right after it (273/274, 277/278, 279/280 or 281/282). Both are
    ''' passed to WritePlotSection.
    ''' </summary>
    Private Sub WriteSectionRow(ByVal i As Integer)
        Dim LValue As Object
        Dim LStr As String
        Dim TitleToUse As String
        Dim mat(2, 2) As Object
        Dim LeftVal(2) As Object
        Dim RightVal(2) As Object
        Dim upperLine As String
        Dim lowerLine As String
        Dim cvLoc As Reporting.BoxPlotRendering.BoxPlotInStructure
        Dim cvPlot(2, 2) As Double
        Dim rowHeading(2) As String
        Dim colHeading(2) As String
        Dim subtitle As String

        Select Case i
            Case 0
                ' Each fill routine gets False as its last argument and leaves its results in mat,
                ' LValue, LeftVal and RightVal.
                ExportRawValues(mat, LValue, LeftVal, RightVal, False)
                LStr = Reporting.StringTable.GetString(411654)
                TitleToUse = Reporting.StringTable.GetString(623777)
                _plotSettingsRecord = 273
                _editInteractiveRecord = _plotSettingsRecord + 1
            Case 1
                Call FillBasePercentages(mat, LValue, LeftVal, RightVal, False)
                LStr = Reporting.StringTable.GetString(1187936) & Profile.Group1Name
                TitleToUse = Reporting.StringTable.GetString(1187975) & Profile.Group1Name
                _plotSettingsRecord = 277
                _editInteractiveRecord = _plotSettingsRecord + 1
            Case 2
                Call WriteProportionOutput(mat, LValue, LeftVal, RightVal, False)
                LStr = Reporting.StringTable.GetString(1187936) & Profile.Group2Name
                TitleToUse = Reporting.StringTable.GetString(1187975) & Profile.Group2Name
                _plotSettingsRecord = 279
                _editInteractiveRecord = _plotSettingsRecord + 1
            Case 3
                Call FillTotalPercentages(mat, LValue, LeftVal, RightVal, False)
                LStr = Reporting.StringTable.GetString(947762)
                TitleToUse = Reporting.StringTable.GetString(945732)
                _plotSettingsRecord = 281
                _editInteractiveRecord = _plotSettingsRecord + 1
        End Select

        ' The two sample names label the upper and lower sides of the plot.
        upperLine = Profile.Group1Name
        lowerLine = Profile.Group2Name

        colHeading(1) = Profile.ColumnHeading1
        colHeading(2) = Profile.ColumnHeading2
        rowHeading(1) = Profile.RowHeading1
        rowHeading(2) = Profile.RowHeading2
        ' Only indices 1 and 2 are copied; row and column 0 of both arrays stay unused, which
        ' matches the 2, 2 size given to FillPlotStructure.
        cvPlot(1, 1) = mat(1, 1)
        cvPlot(1, 2) = mat(1, 2)
        cvPlot(2, 1) = mat(2, 1)
        cvPlot(2, 2) = mat(2, 2)

        subtitle = ""
        ' When record 276 is 1, the subtitle is the break label that RunAnalysis stored in Line2b
        ' for the current group.
        If Records(276).ParagraphValues(0) = 1 Then
            subtitle = _heModel.Ptt.Line2b
        End If
        Call Reporting.ReportWriter4.FillPlotStructure(2, 2, cvPlot, _
                        colHeading, rowHeading, upperLine, TitleToUse, lowerLine, LStr, subtitle, cvLoc)

        Call Reporting.ReportWriter4.WritePlotSection(Enums._FormType.Prop2Inference, _
                  Reporting.ReportWriter4.FormOption.None, 4, _
                  cvLoc, _pictureCount, _groupNames, Records(_plotSettingsRecord).ParagraphValues(0), Records(_editInteractiveRecord).ParagraphValues(0), _panelForm, _isTwoTailed)

    End Sub

    ''' <summary>
    ''' Fills a grid with one row per sample and columns for successes, failures, total and a
    ''' labelled proportion.
    ''' </summary>
    Private Sub FillStatisticsGrid(ByRef mat(,) As Object)
        'Setup various matrices
        Dim myMeanDiff_1 As Double = -1.7E+308
        ' When a total is zero, the -1.7E+308 placeholder is formatted instead of a ratio, which
        ' avoids dividing by zero. For example, 12 successes out of 40 give 0.3.
        Dim myProportion_1 As Double = -1.7E+308
        If Profile.Group1Total > 0 Then
            myMeanDiff_1 = Profile.Group1Successes / Profile.Group1Total
        End If
        If Profile.Group2Total > 0 Then
            myProportion_1 = Profile.Group2Successes / Profile.Group2Total
        End If
        mat(1, 1) = Reporting.ValueFormatter.FormatValue(Profile.Group1Successes, Profile.CountFormat)
        mat(1, 2) = Reporting.ValueFormatter.FormatValue(Profile.Group1Failures, Profile.CountFormat)
        mat(1, 3) = Reporting.ValueFormatter.FormatValue(Profile.Group1Total, Profile.CountFormat)
        mat(1, 4) = Reporting.StringTable.GetString(340176) & Reporting.ValueFormatter.FormatValue(myMeanDiff_1, Profile.ProportionFormat)
        mat(2, 1) = Reporting.ValueFormatter.FormatValue(Profile.Group2Successes, Profile.CountFormat)
        mat(2, 2) = Reporting.ValueFormatter.FormatValue(Profile.Group2Failures, Profile.CountFormat)
        mat(2, 3) = Reporting.ValueFormatter.FormatValue(Profile.Group2Total, Profile.CountFormat)
        mat(2, 4) = Reporting.StringTable.GetString(340187) & Reporting.ValueFormatter.FormatValue(myProportion_1, Profile.ProportionFormat)
    End Sub

    ''' <summary>
    ''' Writes one report for each break group of the current column and row variables, from the
    ''' group's two-by-two table: its rows are the two samples compared, its columns the counted
    ''' outcome and the other one.
    ''' </summary>
    Private Sub RunAnalysis()
        Dim counts(,) As Double = Nothing
        Dim rowNames() As String = Nothing
        Dim colNames() As String = Nothing
        ' When NumBreaks is zero, the loop body never runs and no report is written.
        For group As Integer = 1 To _crossTab.Bp(1).NumBreaks
            ' Fills counts, rowNames and colNames for this group; only indices 1 and 2 of counts
            ' are read below.
            Reporting.SummaryStatistics.CountCrossTable(_crossTab.Bp(1), _crossTab.Break, _crossTab.ColVar, _crossTab.RowVar, _crossTab.BreakRows, group, counts, rowNames, colNames)
            ' Without break variables, Line2b keeps its previous value.
            If _crossTab.Bp(1).NumBreakVars > 0 Then _heModel.Ptt.Line2b = _crossTab.BreakLabels(group)
            With Profile.InputRecord
                .Cell11 = counts(1, 1)
                .Cell12 = counts(1, 2)
                .Cell21 = counts(2, 1)
                .Cell22 = counts(2, 2)
                ' Row sums give the sample sizes. For example, cells 12, 28, 20 and 20 give N1 =
                ' 40, N2 = 40 and GrandTotal = 80.
                .N1 = .Cell11 + .Cell12
                .N2 = .Cell21 + .Cell22
                .GrandTotal = .N1 + .N2
            End With
            Call BuildReport()
            ' An error in any group ends the whole run, and later groups are not reported.
            If _crossTab.ErrorFlag <> 0 Then Exit Sub
        Next group
    End Sub

#End Region

End Class
End Namespace
