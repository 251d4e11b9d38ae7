' Builds one report page in a fixed order: it computes Dimension, fills the page title lines, then
' appends each enabled section to _document. Most sections are gated by a nonzero first paragraph
' value of a numbered entry in Parameters. The remaining sections depend on positive counts, on
' the show flags of _sections2(0), or on _reportKind (427 to 430). Every picture section goes
' through ReportPrinter.WritePictureSection with the same shared arguments. The order of the calls
' is the order in which sections land on the page, and WriteStoreRows always runs last.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

    Private Sub ComposePage()
        '  Adjust things
        Dimension = RegressionSolver.GetDimension(_options.NAX, _options.Mdl.NoInt, _options.i, _options.Mdl.XLab, _options.SkipChars)

        ''Title for first page
        _document.Ptt.Title = ReportSettings.Procs(ReportSettings.CurrentProc).Title & StringTable.GetString(897804)
        ' Report kind 427 gets its own Line1a caption, and every other kind shares the second one.
        Select Case _reportKind
            Case 427
                _document.Ptt.Line1a = StringTable.GetString(897819)
            Case Else
                _document.Ptt.Line1a = StringTable.GetString(799398)
        End Select
        _document.Ptt.Line1b = _options.Mdl.VLab(_options.YPos)
        ' The frequency line pair is filled only for a positive FreqColumn. Otherwise both halves
        ' are emptied, like Line3 just below, so no values from an earlier page remain.
        If _options.FreqColumn > 0 Then
            _document.Ptt.Line2a = StringTable.GetString(809229)
            _document.Ptt.Line2b = _options.Mdl.VLab(_options.FreqPos)
        Else
            _document.Ptt.Line2a = ""
            _document.Ptt.Line2b = ""
        End If
        _document.Ptt.Line3a = ""
        _document.Ptt.Line3b = ""
        ' Line4a is cleared when there is no warning, so no warning from an earlier run stays
        ' on the page.
        If Len(_options.Warning) > 0 Then _document.Ptt.Line4a = _options.Warning Else _document.Ptt.Line4a = ""

        ''Show the reports
        ReportSettings.PageLayout.PageBreakFlag = 0
        ' PageBreakFlag is reset to 0 just above, before the first section is written.
        If Parameters(257).ParagraphValues(0) <> 0 Then WriteRegressionReport()

        ''-------------------------------------------------------------------------------''
        ''Insert Reports as the Program Dictates
        Select Case _reportKind
            ' Only kinds 429 and 430 write an Iterations section here. PictureSizeFlag is raised
            ' to 12 for this one call and set back to 0 afterwards, so the larger value does not
            ' carry into the picture sections written later.
            Case 429, 430
                _document.FirstSectionTitle = 1
                _document.PictureSizeFlag = 12
                If Iterations > 0 Then ReportPrinter.WritePictureSection(Iterations, StringTable.GetString(659090), 138, 139, 3, RightLabels, SectionCount, GroupNames, _rulers, _sections, _document)
                _document.PictureSizeFlag = 0
        End Select

        If Parameters(212).ParagraphValues(0) <> 0 Then FillReport()

        If Parameters(288).ParagraphValues(0) <> 0 Then BuildTermReport()

        If Parameters(214).ParagraphValues(0) <> 0 Then WriteMainTable()

        If Parameters(215).ParagraphValues(0) <> 0 Then WriteAlternateTable()

        If Parameters(124).ParagraphValues(0) <> 0 Then WriteTable()

        If Parameters(125).ParagraphValues(0) <> 0 Then WriteTermSetTests()

        If FirstNoteCount > 0 Then
            ' Every note block sets FirstSectionTitle before its WritePictureSection call, and new
            ' blocks should do the same.
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(FirstNoteCount, StringTable.GetString(622437), 138, 139, 3, BottomLabels, SectionCount, GroupNames, _rulers, _sections, _document)
        End If

        ' The factor limits table can appear only when the report itself is shown, so a detail
        ' flag without the show flag writes nothing.
        If _sections2(0).ShowReport <> 0 Then
            WriteReport()
            If _sections2(0).ShowDetail <> 0 Then WriteFactorLimitsTable()
        End If

        If RightCount > 0 Then
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(RightCount, StringTable.GetString(897844), 138, 139, 3, ExtraLabels, SectionCount, GroupNames, _rulers, _sections, _document)
        End If

        If Parameters(220).ParagraphValues(0) <> 0 Then
            RenderReport()
            If _sections2(0).ShowSummary <> 0 Then WriteGroupMeansTable()
        End If

        If IntervalCount > 0 Then
            _document.FirstSectionTitle = 1
            ' Kind 430 uses a fixed caption, while every other kind builds its caption around
            ' OutputFileName.
            Select Case _reportKind
                Case 430
                    ReportPrinter.WritePictureSection(IntervalCount, StringTable.GetString(659212), 138, 139, 3, FormulaNames, SectionCount, GroupNames, _rulers, _sections, _document)
                Case Else
                    ReportPrinter.WritePictureSection(IntervalCount, StringTable.GetString(897899) & OutputFileName & StringTable.GetString(897938), 138, 139, 3, FormulaNames, SectionCount, GroupNames, _rulers, _sections, _document)
            End Select
        End If

        ' Kind 427 writes an Iterations section and then a Degrees section. Kind 428 first calls
        ' BuildReport when MaxCount is nonzero, then writes a Degrees section with a different
        ' caption. Other kinds write neither here, so each kind gets at most one Iterations
        ' section.
        Select Case _reportKind
            Case 427
                If Iterations > 0 Then
                    _document.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(Iterations, StringTable.GetString(657087), 138, 139, 3, RightLabels, SectionCount, GroupNames, _rulers, _sections, _document)
                End If
                If Degrees > 0 Then
                    _document.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(Degrees, StringTable.GetString(657178), 138, 139, 3, LabelNames, SectionCount, GroupNames, _rulers, _sections, _document)
                End If
            Case 428
                If MaxCount <> 0 Then BuildReport()
                If Degrees > 0 Then
                    _document.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(Degrees, StringTable.GetString(38953), 138, 139, 3, LabelNames, SectionCount, GroupNames, _rulers, _sections, _document)
                End If
        End Select

        If Parameters(255).ParagraphValues(0) <> 0 Then WriteNormalityReport()

        If NumberCases > 0 Then
            _document.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(NumberCases, StringTable.GetString(651554), 138, 139, 3, TopLabels, SectionCount, GroupNames, _rulers, _sections, _document)
        End If

        ' These three flags are independent, so GenerateReport may run up to three times.
        ' PageIndex is set to 3, 1 and 2 before the respective calls, in that order.
        If Parameters(221).ParagraphValues(0) <> 0 Then
            PageIndex = 3
            GenerateReport()
        End If
        If Parameters(222).ParagraphValues(0) <> 0 Then
            PageIndex = 1
            GenerateReport()
        End If
        If Parameters(223).ParagraphValues(0) <> 0 Then
            PageIndex = 2
            GenerateReport()
        End If

        ' WriteStoreRows runs on every call, regardless of which sections were enabled above.
        WriteStoreRows()
    End Sub

End Class
End Namespace
