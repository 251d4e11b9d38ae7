' Validates a set of option entries for a two-by-two table of counts and writes a report of that
' table, its proportions, interval estimates, test results and bound comparisons. BuildReport is
' the only entry point callable from outside. It copies the entries into the shared RegressionData
' record and rejects bad input with a message box. It then calls BuildRulers, resets the document,
' hands the record to TextLayout.ComputeStatistics and only then calls WriteReportBody. Every
' writer call goes through ReportPrinter with the shared ReportSection, and the tab ruler applied
' last decides the column layout of the rows that follow it.
Namespace Reporting
''' <summary>
''' All state lives in instance fields that persist between calls to BuildReport. Rulers and row
''' buffers are rebuilt by ReDim on each run, while RegressionData fields not assigned in a run keep
''' their earlier values.
''' </summary>
Friend NotInheritable Class ReportPageBuilder
	''' <summary>
	''' Label strings for the second row of the paired test in WriteReportBody; both are rebuilt
	''' there just before that row is written.
	''' </summary>
	Dim SeriesName2 As String
	Dim RowLabel2 As String
	''' <summary>
	''' Passed to each EvaluateTest call and printed in ProbFormat in the row that follows it, so it
	''' only ever holds the value from the most recent call.
	''' </summary>
	Dim UnParam As Double
	''' <summary>
	''' Text for the last column of each test row; every EvaluateTest call overwrites it.
	''' </summary>
	Dim ResultText As String
	''' <summary>
	''' Labels for the first test row; RowLabel is reused later as the caption of the first
	''' bound-comparison row.
	''' </summary>
	Dim SeriesName As String
	Dim RowLabel As String
	''' <summary>
	''' Hold ShowStatement and ShowFileName while a title block is written with both turned off.
	''' </summary>
	Dim SaveLMC As Integer
	Dim SavePas As Integer
	''' <summary>
	''' Passed to AddSectionEntry at the start of WriteReportBody and to ReserveSectionSlots after
	''' the body is written, together with ListeType.
	''' </summary>
	Dim SectionCount As Integer
	''' <summary>
	''' Message shown by MsgBox when a validation check jumps to LblErreur; each check sets it right
	''' before the jump.
	''' </summary>
	Dim ConditHtm As String
	''' <summary>
	''' Digit count passed with numeric cells; WriteReportBody sets it to 0 before any row is
	''' written.
	''' </summary>
	Dim DecimalPt As Integer
	''' <summary>
	''' Document state passed to every ReportPrinter call. Its TitleRuler is initialised at the
	''' start of BuildReport and replaced by StyleSlots(2) in WriteReportBody.
	''' </summary>
	Dim ReportSection As ReportTypes.HeType
	''' <summary>
	''' Two-element section list, indexes 0 and 1, handed to AddSectionEntry and
	''' ReserveSectionSlots.
	''' </summary>
	Dim ListeType(1) As ReportTypes.SectionListType
	''' <summary>
	''' Holds the validated inputs, the derived labels and bounds, and the results that
	''' WriteReportBody reads back when it writes the rows.
	''' </summary>
	Dim RegressionData As PrintRecords.ReportOptions
	''' <summary>
	''' Row buffer. Each row ReDims it, which resets every element to Nothing, so a cell that a row
	''' leaves unset prints empty instead of showing the previous row's value.
	''' </summary>
	Dim cellValues() As Object
	''' <summary>
	''' Tab rulers built by BuildRulers and applied by slot index in WriteReportBody.
	''' </summary>
	Dim StyleSlots() As ReportTypes.RulerType
	''' <summary>
	''' Filled by GetAnalysisTitles; element 1 becomes the report title, and the whole array is
	''' passed on to ReserveSectionSlots.
	''' </summary>
	Dim LabelTable() As String
	''' <summary>
	''' String loaded once per run and passed to every EvaluateTest call.
	''' </summary>
	Dim EionEsauv As String
	Dim ListeConsignes(4) As String
	''' <summary>
	''' The caller's entries. BuildReport reads element 0 of ParagraphValues from entries 1 to 4 and
	''' 6 to 13.
	''' </summary>
	Dim OptionTable() As ReportTypes.CellRecord
	''' <summary>
	''' Panel that receives the settings report at the end of a run that passes validation.
	''' </summary>
	Dim AnalysisPanel As FENBEFEN.PanelFrm

    ''' <summary>
    ''' Reads the caller's option entries into RegressionData and validates them. When every check
    ''' passes, it builds the rulers, resets the document, computes the statistics and writes the
    ''' report, then adds PF's settings report. LesAnalyses must reach index 13, and each entry read
    ''' must have a ParagraphValues element 0. A failed check shows its message and returns without
    ''' writing anything or refreshing the page. A runtime error after the handler is set shows the
    ''' fatal error, then still refreshes the page and restores the cursor.
    ''' </summary>
    Friend Sub BuildReport(ByRef SI_2P As Integer, ByRef LesAnalyses() As ReportTypes.CellRecord, ByRef PF As FENBEFEN.PanelFrm)
        ' Arrays are reference types, so OptionTable and LesAnalyses are the same array rather
        ' than a copy.
        OptionTable = LesAnalyses
        AnalysisPanel = PF

        ' This runs before the On Error line, so an error raised here is not handled by ErrCalcul.
        ReportPrinter.InitializeRuler(ReportSection.TitleRuler)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' From here on, any runtime error jumps to ErrCalcul, including one raised inside
        ' BuildRulers or WriteReportBody. The GoTo LblErreur jumps used by validation are a
        ' separate path and do not pass through it.
        On Error GoTo ErrCalcul

        EionEsauv = StringTable.GetString(1016713)
        ' Fills LabelTable for the analysis selected by SI_2P; WriteReportBody reads element 1 as
        ' the title.
        Call ValueTools.GetAnalysisTitles(SI_2P, LabelTable)
        With RegressionData
            ' HypoType is set to 0 just before it is tested, so MeanLabel and every HypoType
            ' branch in WriteReportBody follow that value.
            .HypoType = 0
            If .HypoType = 0 Then
                .MeanLabel = StringTable.GetString(1016746)
            Else
                .MeanLabel = StringTable.GetString(1016771)
            End If

            ' Entries 6 and 7 choose the statistic and interval names printed in the footnotes.
            ' CInt rounds, so 2.6 selects case 3. A value outside the listed cases leaves NomStat
            ' or NomIC as they were.
            .StatType = CInt(OptionTable(6).ParagraphValues(0))
            .IC = CInt(OptionTable(7).ParagraphValues(0))

            Select Case .StatType
                Case 0 : .NomStat = StringTable.GetString(1016796)
                Case 1 : .NomStat = StringTable.GetString(1008201)
                Case 2 : .NomStat = StringTable.GetString(1016909)
                Case 3 : .NomStat = StringTable.GetString(1017041)
            End Select
            Select Case .IC
                Case 0 : .NomIC = StringTable.GetString(1017227)
                Case 1 : .NomIC = StringTable.GetString(1017352)
            End Select
            ' Entry 10 gives the format for plain values and entry 11 the one for probabilities;
            ' p-values use ProbFormat and most other formatted numbers use ValueFormat.
            .ValueFormat = ValueFormatter.GetFormat(OptionTable(10).ParagraphValues(0), DecimalPt)
            .ProbFormat = ValueFormatter.GetFormat(OptionTable(11).ParagraphValues(0), DecimalPt)
            ' Option entries map to cells out of row order: entry 1 feeds Count11, entry 3 feeds
            ' Count12, entry 2 feeds Count21 and entry 4 feeds Count22. With entries 1 to 4 set to
            ' 10, 20, 30 and 40, row 1 holds 10 and 30 and row 2 holds 20 and 40. A negative entry
            ' keeps its sign so the check below can reject it.
            .Count11 = MathHelper.ReadDouble(OptionTable(1).ParagraphValues(0))
            .Count12 = MathHelper.ReadDouble(OptionTable(3).ParagraphValues(0))
            .Count21 = MathHelper.ReadDouble(OptionTable(2).ParagraphValues(0))
            .Count22 = MathHelper.ReadDouble(OptionTable(4).ParagraphValues(0))
            ' The same four counts are stored again in Table, the copy that the checks below and
            ' the count tables read.
            .Table.Count11 = MathHelper.ReadDouble(OptionTable(1).ParagraphValues(0))
            .Table.Count12 = MathHelper.ReadDouble(OptionTable(3).ParagraphValues(0))
            .Table.Count21 = MathHelper.ReadDouble(OptionTable(2).ParagraphValues(0))
            .Table.Count22 = MathHelper.ReadDouble(OptionTable(4).ParagraphValues(0))

            ' Any negative count stops the run; zero counts pass this check.
            If .Table.Count11 < 0 Or .Table.Count12 < 0 Or .Table.Count21 < 0 Or .Table.Count22 < 0 Then
                ConditHtm = StringTable.GetString(1005604)
                GoTo LblErreur
            End If
            ' Counts that sum to less than 1 are rejected. All zeros fail, and so does 0.2 in
            ' every cell, which sums to 0.8; a single count of 1 passes.
            If .Table.Count11 + .Table.Count21 + .Table.Count12 + .Table.Count22 < 1 Then
                ConditHtm = StringTable.GetString(1005657)
                GoTo LblErreur
            End If

            .BaseStat.Level = 0
            ' Entry 12 is taken as a magnitude, so 0.2 and -0.2 both give bounds of -0.2 and 0.2.
            ' The check below requires that magnitude to be below 1, so 1 or more is rejected.
            .ConfidenceData.UpBound = Math.Abs(MathHelper.ReadDouble(OptionTable(12).ParagraphValues(0)))
            If .ConfidenceData.UpBound >= 1 Or .ConfidenceData.UpBound <= -1 Then
                ConditHtm = StringTable.GetString(1009452)
                GoTo LblErreur
            End If
            .ConfidenceData.LowBound = -.ConfidenceData.UpBound
            ' Entry 13 also becomes a magnitude and must be above 0. A value below 1 is inverted,
            ' so UpBound is at least 1 and LowBound is its reciprocal. For example, 0.8 gives 1.25
            ' and 0.8, and 2 gives 2 and 0.5, a pair symmetric around 1 on a ratio scale.
            .ConfidenceData2.UpBound = Math.Abs(MathHelper.ReadDouble(OptionTable(13).ParagraphValues(0)))
            If .ConfidenceData2.UpBound <= 0 Then
                ConditHtm = StringTable.GetString(1009557)
                GoTo LblErreur
            End If
            If .ConfidenceData2.UpBound < 1 Then
                .ConfidenceData2.UpBound = 1 / .ConfidenceData2.UpBound
            End If
            .ConfidenceData2.LowBound = 1 / .ConfidenceData2.UpBound
            ' Five statistics share BaseStat's level of 0, and the ninth to eleventh share level
            ' 1. The nine statistics listed here all get ProbThreshold as their alpha level.
            .SixthStat.Level = .BaseStat.Level
            .EighthStat.Level = .BaseStat.Level
            .SeventhStat.Level = .BaseStat.Level
            .FourthStat.Level = .BaseStat.Level
            .FifthStat.Level = .BaseStat.Level
            ' Entry 9 is the probability threshold; it is range-checked together with DeltaMu
            ' further down.
            .ProbThreshold = MathHelper.ReadDouble(OptionTable(9).ParagraphValues(0))
            .BaseStat.AlphaLevel = .ProbThreshold
            .SixthStat.AlphaLevel = .ProbThreshold
            .FifthStat.AlphaLevel = .ProbThreshold
            .FourthStat.AlphaLevel = .ProbThreshold
            .EighthStat.AlphaLevel = .ProbThreshold
            .SeventhStat.AlphaLevel = .ProbThreshold
            .NinthStat.AlphaLevel = .ProbThreshold
            .TenthStat.AlphaLevel = .ProbThreshold
            .EleventhStat.AlphaLevel = .ProbThreshold
            .NinthStat.Level = 1
            .TenthStat.Level = .NinthStat.Level
            .EleventhStat.Level = .NinthStat.Level

            ' Entry 8 is DeltaMu. DeltaMuPoint5 is the absolute value of ComputeNormalQuantile at
            ' half of it, so 0.05 passes 0.025. cv1 places 100 times (1 minus DeltaMu) in the
            ' level format between two fixed strings, so 0.05 gives 95. These lines run before the
            ' range check below, and nothing is printed if that check fails.
            .DeltaMu = MathHelper.ReadDouble(OptionTable(8).ParagraphValues(0))
            .DeltaMuPoint5 = Math.Abs(NormalDistribution.ComputeNormalQuantile(.DeltaMu / 2))
            .cv1 = StringTable.GetString(50054) & Format(100 * (1 - .DeltaMu), StringTable.GetString(896481)) & StringTable.GetString(29085)
            ' A threshold of 0.05 formats as 5 here; the result prefixes the threshold column
            ' headings in the later sections.
            .ProbLabelPrefix = Format(100 * .ProbThreshold, StringTable.GetString(896481)) & StringTable.GetString(29085)

            ' Both values must lie strictly between 0 and 1; 0 and 1 themselves are rejected.
            If .DeltaMu <= 0 Or .DeltaMu >= 1 Or .ProbThreshold <= 0 Or .ProbThreshold >= 1 Then
                ConditHtm = StringTable.GetString(1005754)
                GoTo LblErreur
            End If

            ' Delta is twice the threshold, with a cap. A threshold of 0.05 gives 0.1, so cv3
            ' shows 90. A threshold of 0.3 gives 0.6, which is above 0.5, so Delta becomes 0.45
            ' and cv3 shows 55. A threshold of 0.25 gives exactly 0.5 and is kept.
            .Delta = .ProbThreshold + .ProbThreshold
            If .Delta > 0.5 Then .Delta = 0.45
            .cv3 = StringTable.GetString(50054) & Format(100 * (1 - .Delta), StringTable.GetString(896481)) & StringTable.GetString(29085)

            ' BetaPuiss is the absolute value of ComputeNormalQuantile at the threshold. Both
            ' confidence records also get the threshold as Alpha.
            .BetaPuiss = Math.Abs(NormalDistribution.ComputeNormalQuantile(.ProbThreshold))
            .ConfidenceData.Alpha = .ProbThreshold
            .ConfidenceData2.Alpha = .ProbThreshold

            ' Order matters here. BuildRulers must fill StyleSlots before WriteReportBody applies
            ' them. ComputeStatistics must receive the whole record before WriteReportBody reads
            ' fields this class never assigns, such as Row1Total, GrandTotal, FirstStat and
            ' ConfidenceData.PValue.
            BuildRulers()

            ReportPrinter.ResetDocument(ReportSection)
            TextLayout.ComputeStatistics(RegressionData)

            Call WriteReportBody()
            ' Runs after the body so it sees SectionCount and ListeType as they stand after
            ' AddSectionEntry.
            ReportPrinter.ReserveSectionSlots(0, SectionCount, ListeType, LabelTable)

            ' Adds the panel's settings report to the same section as the last writing step.
            Call AnalysisPanel.WriteProcSettingsReport(1, ReportSection)
        End With
' Reached on normal completion and, through Resume, after a runtime error; both paths refresh the
' page and restore the cursor.
LBLCalcul:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

' Resume LBLCalcul clears the error and continues at the refresh, so whatever was written before
' the error is still displayed.
ErrCalcul:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume LBLCalcul
' Validation failures land here after ConditHtm is set. The sub ends after the message box,
' without refreshing the page.
LblErreur:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        MsgBox(ConditHtm)
    End Sub

    ''' <summary>
    ''' Writes the report in seven titled sections, plus two title blocks. Each section follows the
    ''' same steps: apply a heading ruler and ApplyFormatting with 1, 1; write the title and header
    ''' lines; switch back with ApplyFormatting with 0, 0; write one row per line from cellValues;
    ''' close with a blank line. It reads RegressionData without changing it, so validation and
    ''' ComputeStatistics in BuildReport must come first.
    ''' </summary>
    Private Sub WriteReportBody()
        ' Every numeric cell below is passed DecimalPt, so all of them get 0 digits.
        DecimalPt = 0
        ' The page width and break flag are set before AddSectionEntry and before the first title
        ' block is written.
        ReportSettings.PageLayout.OutputWidth = 7
        ReportSection.Ptt.Title = LabelTable(1)
        ReportSection.Ptt.Line1b = ""
        ReportSection.Ptt.Line3a = ""
        ReportSection.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0
        ' Passes the SectionCount and ListeType fields that ReserveSectionSlots receives once the
        ' body is done.
        ReportPrinter.AddSectionEntry(0, 32, SectionCount, ListeType)
        ' Slot 2 must already be built, which is why BuildReport calls BuildRulers before this
        ' method.
        ReportSection.TitleRuler = StyleSlots(2)

        ' ShowFileName and ShowStatement are zeroed only while the title block is written and are then restored.
        ' Later sections depend on the saved values coming back. Keep the save and restore paired
        ' around WriteTitleBlock.
        SavePas = ReportSettings.ShowFileName
        SaveLMC = ReportSettings.ShowStatement
        ReportSettings.ShowFileName = 0
        ReportSettings.ShowStatement = 0
        ReportPrinter.WriteTitleBlock(ReportSection)
        ReportSettings.ShowStatement = SaveLMC
        ReportSettings.ShowFileName = SavePas

        ' Slot 1 frames the section title and slot 4 the heading lines beneath it; the second
        ' section repeats this pattern.
        ReportPrinter.ApplyTabStops(StyleSlots(1), ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportPrinter.ApplyTabStops(StyleSlots(4), ReportSection)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1017473), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(411654), 0, "", 0, StringTable.GetString(677525), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(678203), 0, StringTable.GetString(1017530), 0, StringTable.GetString(1017530), 0, ReportSection)
        ' Slot 5 lays out the seven columns of the count tables: row label, two counts, row total,
        ' two values and share of the grand total.
        ReportPrinter.ApplyTabStops(StyleSlots(5), ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(1017579), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ' Counts and the row total go in unformatted; only the two values and the share use
        ' ValueFormat. The share is written only when GrandTotal is positive, so an empty table
        ' leaves that cell blank instead of dividing by zero. With Row1Total 40 and GrandTotal
        ' 100, the cell shows 0.4.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(1006183)
        cellValues(2) = RegressionData.Table.Count11
        cellValues(3) = RegressionData.Table.Count12
        cellValues(4) = RegressionData.Table.Row1Total
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.Table.Row1Value1, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.Table.Row1Value2, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(7) = ValueFormatter.FormatValue(RegressionData.Table.Row1Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ' The second row uses Count21, Count22 and the row 2 fields in the same way.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(1006200)
        cellValues(2) = RegressionData.Table.Count21
        cellValues(3) = RegressionData.Table.Count22
        cellValues(4) = RegressionData.Table.Row2Total
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.Table.Row2Value1, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.Table.Row2Value2, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(7) = ValueFormatter.FormatValue(RegressionData.Table.Row2Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ' Totals row: column totals, grand total, each column's share of the grand total, and a
        ' fixed 1 in the last cell.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(553682)
        cellValues(2) = RegressionData.Table.Col1Total
        cellValues(3) = RegressionData.Table.Col2Total
        cellValues(4) = RegressionData.Table.GrandTotal
        If RegressionData.Table.GrandTotal > 0 Then cellValues(5) = ValueFormatter.FormatValue(RegressionData.Table.Col1Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(6) = ValueFormatter.FormatValue(RegressionData.Table.Col2Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        cellValues(7) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' The second section repeats the first section's layout but shows proportions instead of
        ' counts.
        ReportPrinter.ApplyTabStops(StyleSlots(1), ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportPrinter.ApplyTabStops(StyleSlots(4), ReportSection)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1017592), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(677560), 0, StringTable.GetString(677591), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(678203), 0, StringTable.GetString(1017530), 0, StringTable.GetString(1017530), 0, ReportSection)
        ReportPrinter.ApplyTabStops(StyleSlots(5), ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(1017579), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, StringTable.GetString(1006183), 0, StringTable.GetString(1006200), 0, StringTable.GetString(553682), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ' Cells 2 and 3 are this row's counts over its row total, and cell 4 is a fixed 1. Cells 5
        ' and 6 are each count over its column total, and cell 7 is the row's share of the grand
        ' total. Each division checks its own denominator, so Count11 10 with Row1Total 40 shows
        ' 0.25, while a zero Row1Total leaves cells 2 and 3 blank.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(1006183)
        If RegressionData.Table.Row1Total > 0 Then cellValues(2) = ValueFormatter.FormatValue(RegressionData.Table.Count11 / RegressionData.Table.Row1Total, RegressionData.ValueFormat)
        If RegressionData.Table.Row1Total > 0 Then cellValues(3) = ValueFormatter.FormatValue(RegressionData.Table.Count12 / RegressionData.Table.Row1Total, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        If RegressionData.Table.Col1Total > 0 Then cellValues(5) = ValueFormatter.FormatValue(RegressionData.Table.Count11 / RegressionData.Table.Col1Total, RegressionData.ValueFormat)
        If RegressionData.Table.Col2Total > 0 Then cellValues(6) = ValueFormatter.FormatValue(RegressionData.Table.Count12 / RegressionData.Table.Col2Total, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(7) = ValueFormatter.FormatValue(RegressionData.Table.Row1Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ' Same cells for the second row, using Count21, Count22 and Row2Total.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(1006200)
        If RegressionData.Table.Row2Total > 0 Then cellValues(2) = ValueFormatter.FormatValue(RegressionData.Table.Count21 / RegressionData.Table.Row2Total, RegressionData.ValueFormat)
        If RegressionData.Table.Row2Total > 0 Then cellValues(3) = ValueFormatter.FormatValue(RegressionData.Table.Count22 / RegressionData.Table.Row2Total, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        If RegressionData.Table.Col1Total > 0 Then cellValues(5) = ValueFormatter.FormatValue(RegressionData.Table.Count21 / RegressionData.Table.Col1Total, RegressionData.ValueFormat)
        If RegressionData.Table.Col2Total > 0 Then cellValues(6) = ValueFormatter.FormatValue(RegressionData.Table.Count22 / RegressionData.Table.Col2Total, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(7) = ValueFormatter.FormatValue(RegressionData.Table.Row2Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ' Totals row: the two column shares of the grand total, followed by four fixed 1s.
        ReDim cellValues(9)
        cellValues(1) = StringTable.GetString(553682)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(2) = ValueFormatter.FormatValue(RegressionData.Table.Col1Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        If RegressionData.Table.GrandTotal > 0 Then cellValues(3) = ValueFormatter.FormatValue(RegressionData.Table.Col2Total / RegressionData.Table.GrandTotal, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        cellValues(7) = ValueFormatter.FormatValue(1.0, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Third section. The title joins MeanLabel to a fixed string, and slot 3 lays out label,
        ' number, value and the two interval limits, whose headings carry cv1.
        ReportPrinter.ApplyTabStops(StyleSlots(1), ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(RegressionData.MeanLabel & StringTable.GetString(1017669), 0, ReportSection)
        ReportPrinter.ApplyTabStops(StyleSlots(3), ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(84070) & RegressionData.cv1, 0, StringTable.GetString(84133) & RegressionData.cv1, 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(340278), 0, StringTable.GetString(348075), 0, StringTable.GetString(340963), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ' Cell 1's label depends on HypoType, cell 2 numbers the row, and cells 3 to 5 are the
        ' value and its lower and upper limits.
        ReDim cellValues(5)
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1011114)
        Else
            cellValues(1) = StringTable.GetString(1011474)
        End If
        cellValues(2) = 1
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.FirstStat.Value, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.FirstStat.Lower, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.FirstStat.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, ReportSection)

        ReDim cellValues(5)
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1011149)
        Else
            cellValues(1) = StringTable.GetString(1011509)
        End If
        cellValues(2) = 2
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.SecondStat.Value, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.SecondStat.Lower, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.SecondStat.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, ReportSection)

        ' The third and fourth rows set no number, so cell 2 stays Nothing after the ReDim and
        ' prints empty.
        ReDim cellValues(5)
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1011184)
        Else
            cellValues(1) = StringTable.GetString(1011544)
        End If
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.ThirdStat.Value, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.ThirdStat.Lower, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.ThirdStat.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, ReportSection)

        ReDim cellValues(5)
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1011225)
        Else
            cellValues(1) = StringTable.GetString(1011585)
        End If
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.FourthMeasure.Value, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.FourthMeasure.Lower, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.FourthMeasure.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Footnote lines: a fixed lead-in, a line chosen by HypoType, then the statistic and
        ' interval names picked from entries 6 and 7.
        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, ReportSection)
        If RegressionData.HypoType = 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(1011256), 0, ReportSection)
        Else
            ReportPrinter.WriteCells(StringTable.GetString(1011616), 0, ReportSection)
        End If
        ReportPrinter.WriteCells(RegressionData.NomStat, 0, ReportSection)
        ReportPrinter.WriteCells(RegressionData.NomIC, 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Fourth section: two ratio rows on slot 13, each with a value and lower and upper limits,
        ' written with WriteCells rather than WriteRow.
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportSection.FirstSectionTitle = 1
        If RegressionData.HypoType = 0 Then
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1017724), 0, ReportSection)
        Else
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1017827), 0, ReportSection)
        End If
        ReportPrinter.ApplyTabStops(StyleSlots(13), ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1017930), 0, "", 0, StringTable.GetString(84070) & RegressionData.cv1, 0, StringTable.GetString(84133) & RegressionData.cv1, 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(800081), 0, StringTable.GetString(340963), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ReDim cellValues(6)
        cellValues(1) = StringTable.GetString(737088)
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.FirstRatio.Value, RegressionData.ValueFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.FirstRatio.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.FirstRatio.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, ReportSection)

        ReDim cellValues(6)
        cellValues(1) = StringTable.GetString(737141)
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.SecondRatio.Value, RegressionData.ValueFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.SecondRatio.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.SecondRatio.Upper, RegressionData.ValueFormat)
        ReportPrinter.WriteCells(cellValues(1), 0, cellValues(2), DecimalPt, cellValues(3), DecimalPt, cellValues(4), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Fixed note lines for the ratio section; these do not depend on HypoType.
        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1012865), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(741213), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1012995), 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Labels for the first test row. Concatenating SixthStat.Level turns the level into text,
        ' which is 0 as set in BuildReport.
        If RegressionData.HypoType = 0 Then
            RowLabel = StringTable.GetString(1017969) & RegressionData.SixthStat.Level
            SeriesName = StringTable.GetString(1017986) & RegressionData.SixthStat.Level
        Else
            RowLabel = StringTable.GetString(1018005) & RegressionData.SixthStat.Level
            SeriesName = StringTable.GetString(1018022) & RegressionData.SixthStat.Level
        End If
        ' Fifth section on slot 6. Each test row shows two fixed labels, the row label, the
        ' statistic in ValueFormat, UnParam in ProbFormat and ResultText.
        ReportPrinter.ApplyTabStops(StyleSlots(6), ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1018041) & RegressionData.MeanLabel & StringTable.GetString(808044), 0, ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(958769), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(922868), 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, StringTable.GetString(797620), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(1013301) & RegressionData.ProbLabelPrefix, 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(1018088), 0, StringTable.GetString(1018099), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(799963), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ' EvaluateTest receives the statistic's UnParam, the threshold, EionEsauv and a series
        ' name. The WriteRow right after it prints ResultText and UnParam, so the two calls must
        ' stay adjacent.
        TextLayout.EvaluateTest(0, RegressionData.FourthStat.UnParam, RegressionData.ProbThreshold, EionEsauv, SeriesName, ResultText, UnParam)
        ReportPrinter.WriteRow(StringTable.GetString(1018108), 0, StringTable.GetString(20296), 0, RowLabel, 0, ValueFormatter.FormatValue(RegressionData.FourthStat.Statistic, RegressionData.ValueFormat), DecimalPt, ValueFormatter.FormatValue(UnParam, RegressionData.ProbFormat), DecimalPt, ResultText, 0, ReportSection)

        ' RowLabel and SeriesName are overwritten here, so the first test row must be written
        ' before this block runs.
        If RegressionData.HypoType = 0 Then
            RowLabel = StringTable.GetString(1018117) & RegressionData.SixthStat.Level
            RowLabel2 = StringTable.GetString(1018136) & RegressionData.SixthStat.Level
            SeriesName = StringTable.GetString(1018155) & RegressionData.SixthStat.Level
            SeriesName2 = StringTable.GetString(1018172) & RegressionData.SixthStat.Level
        Else
            RowLabel = StringTable.GetString(1018189) & RegressionData.SixthStat.Level
            RowLabel2 = StringTable.GetString(1018208) & RegressionData.SixthStat.Level
            SeriesName = StringTable.GetString(1018227) & RegressionData.SixthStat.Level
            SeriesName2 = StringTable.GetString(1018244) & RegressionData.SixthStat.Level
        End If
        ' Both rows test SeventhStat. The first passes 1 as the first argument with SeriesName2
        ' and prints RowLabel; the second passes 0 with SeriesName and prints RowLabel2.
        TextLayout.EvaluateTest(1, RegressionData.SeventhStat.UnParam, RegressionData.ProbThreshold, EionEsauv, SeriesName2, ResultText, UnParam)
        ReportPrinter.WriteRow(StringTable.GetString(1018261), 0, StringTable.GetString(28070), 0, RowLabel, 0, ValueFormatter.FormatValue(RegressionData.SeventhStat.Statistic, RegressionData.ValueFormat), DecimalPt, ValueFormatter.FormatValue(UnParam, RegressionData.ProbFormat), DecimalPt, ResultText, 0, ReportSection)
        TextLayout.EvaluateTest(0, RegressionData.SeventhStat.UnParam, RegressionData.ProbThreshold, EionEsauv, SeriesName, ResultText, UnParam)
        ReportPrinter.WriteRow(StringTable.GetString(1018280), 0, StringTable.GetString(28070), 0, RowLabel2, 0, ValueFormatter.FormatValue(RegressionData.SeventhStat.Statistic, RegressionData.ValueFormat), DecimalPt, ValueFormatter.FormatValue(UnParam, RegressionData.ProbFormat), DecimalPt, ResultText, 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' The page counter is set before a second title block, which is written under the same
        ' save-and-restore pairing of ShowFileName and ShowStatement as the first.
        ReportSettings.PageLayout.CurrentPage = 4000
        SavePas = ReportSettings.ShowFileName
        SaveLMC = ReportSettings.ShowStatement
        ReportSettings.ShowFileName = 0
        ReportSettings.ShowStatement = 0
        ReportPrinter.WriteTitleBlock(ReportSection)
        ReportSettings.ShowStatement = SaveLMC
        ReportSettings.ShowFileName = SavePas

        ' Sixth section on slot 12, with seven columns per row; two of the column headings carry
        ' cv3, which is built from the capped Delta.
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1018299), 0, ReportSection)
        ReportPrinter.ApplyTabStops(StyleSlots(12), ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, StringTable.GetString(1013252), 0, ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, RegressionData.cv3, 0, RegressionData.cv3, 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(962660), 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(799954), 0, StringTable.GetString(1013277), 0, StringTable.GetString(1013277), 0, StringTable.GetString(1013288), 0, StringTable.GetString(1013288), 0, StringTable.GetString(1013301) & RegressionData.ProbLabelPrefix, 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(928194), 0, StringTable.GetString(799963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(907413), 0, StringTable.GetString(907413), 0, StringTable.GetString(1013316), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ' Row for ConfidenceData: p-value in ProbFormat, the interval, the bounds set from entry
        ' 12 and the decision. With entry 12 at 0.2, cells 5 and 6 show -0.2 and 0.2.
        ReDim cellValues(8)
        If RegressionData.HypoType = 0 Then
            RowLabel = StringTable.GetString(1011184)
        Else
            RowLabel = StringTable.GetString(1011184)
        End If
        cellValues(1) = RowLabel
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.PValue, RegressionData.ProbFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.CI.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.CI.Upper, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.LowBound, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.UpBound, RegressionData.ValueFormat)
        cellValues(7) = RegressionData.ConfidenceData.Decision
        ' Cell 2 is already formatted text, so its digit argument is 0; the other cells pass
        ' DecimalPt, which is also 0.
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ' Same layout for ConfidenceData2, whose bounds come from entry 13; an entry of 0.8 shows
        ' 0.8 and 1.25.
        ReDim cellValues(8)
        If RegressionData.HypoType = 0 Then
            RowLabel = StringTable.GetString(1011225)
        Else
            RowLabel = StringTable.GetString(1011225)
        End If
        cellValues(1) = RowLabel
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.PValue, RegressionData.ProbFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.CI.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.CI.Upper, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.LowBound, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.UpBound, RegressionData.ValueFormat)
        cellValues(7) = RegressionData.ConfidenceData2.Decision
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' Notes under the sixth section end with the statistic and interval names.
        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1013384), 0, ReportSection)
        ReportPrinter.WriteCells(RegressionData.NomStat, 0, ReportSection)
        ReportPrinter.WriteCells(RegressionData.NomIC, 0, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' The seventh section repeats the sixth section's layout but reads PValue1 and Decision1
        ' from both confidence records. The interval and bound cells reuse the same fields as
        ' before.
        ReportPrinter.ApplyFormatting(ReportSection, 1, 1)
        ReportSection.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1018342) & RegressionData.MeanLabel & StringTable.GetString(1018379), 0, ReportSection)
        ReportPrinter.ApplyTabStops(StyleSlots(12), ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(796544), 0, ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, "", 0, "", 0, StringTable.GetString(1013252), 0, ReportSection)
        ReportPrinter.WriteRow("", 0, "", 0, RegressionData.cv3, 0, RegressionData.cv3, 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(1013864), 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(799954), 0, StringTable.GetString(1013277), 0, StringTable.GetString(1013277), 0, StringTable.GetString(1013288), 0, StringTable.GetString(1013288), 0, StringTable.GetString(1013301) & RegressionData.ProbLabelPrefix, 0, ReportSection)
        ReportPrinter.WriteRow(StringTable.GetString(928194), 0, StringTable.GetString(799963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, StringTable.GetString(907413), 0, StringTable.GetString(907413), 0, StringTable.GetString(1013316), 0, ReportSection)
        ReportPrinter.ApplyFormatting(ReportSection, 0, 0)

        ReDim cellValues(8)
        ' The first row label here depends on HypoType, unlike the sixth section's first row.
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1013353)
        Else
            cellValues(1) = StringTable.GetString(1013683)
        End If
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.PValue1, RegressionData.ProbFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.CI.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.CI.Upper, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.LowBound, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.ConfidenceData.UpBound, RegressionData.ValueFormat)
        cellValues(7) = RegressionData.ConfidenceData.Decision1
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)

        ReDim cellValues(8)
        If RegressionData.HypoType = 0 Then
            cellValues(1) = StringTable.GetString(1011225)
        Else
            cellValues(1) = StringTable.GetString(1011585)
        End If
        cellValues(2) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.PValue1, RegressionData.ProbFormat)
        cellValues(3) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.CI.Lower, RegressionData.ValueFormat)
        cellValues(4) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.CI.Upper, RegressionData.ValueFormat)
        cellValues(5) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.LowBound, RegressionData.ValueFormat)
        cellValues(6) = ValueFormatter.FormatValue(RegressionData.ConfidenceData2.UpBound, RegressionData.ValueFormat)
        cellValues(7) = RegressionData.ConfidenceData2.Decision1
        ReportPrinter.WriteRow(cellValues(1), 0, cellValues(2), 0, cellValues(3), DecimalPt, cellValues(4), DecimalPt, cellValues(5), DecimalPt, cellValues(6), DecimalPt, cellValues(7), DecimalPt, ReportSection)
        ReportPrinter.WriteBlankLine(ReportSection)

        ' The closing notes embed MeanLabel between fixed strings in two lines, then repeat the
        ' statistic and interval names.
        ReportPrinter.WriteCells(StringTable.GetString(17547), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1018468) & RegressionData.MeanLabel & StringTable.GetString(1018485), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1018550) & RegressionData.MeanLabel & StringTable.GetString(1018567), 0, ReportSection)
        ReportPrinter.WriteCells(StringTable.GetString(1014113), 0, ReportSection)
        ReportPrinter.WriteCells(RegressionData.NomStat, 0, ReportSection)
        ReportPrinter.WriteCells(RegressionData.NomIC, 0, ReportSection)
    End Sub

    ''' <summary>
    ''' Rebuilds StyleSlots from scratch on every run. ReDim creates fourteen empty rulers, indexes
    ''' 0 to 13, and each call below fills one slot with a count, tab positions and per-stop flags.
    ''' WriteReportBody applies slots 1 to 6, 12 and 13 by index, so renumbering a slot means
    ''' changing the matching ApplyTabStops calls as well.
    ''' </summary>
    Private Sub BuildRulers()
        ReDim StyleSlots(13)
        ' Slots 1 and 2 get identical stops. Slot 2 becomes the title ruler, and slot 1 is applied
        ' before the first three section titles.
        ReportPrinter.SetRulerSixTabStops(StyleSlots(1), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(2), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ' Slot 3 serves the header and data rows of the third section.
        ReportPrinter.SetRulerSixTabStops(StyleSlots(3), 7, 0.5, 2.1, 3.2, 4.3, 5.5, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)
        ' Slot 4 serves the heading lines of the two count tables; slot 5, two lines below, serves
        ' their rows.
        ReportPrinter.SetRulerSixTabStops(StyleSlots(4), 7, 0.5, 1.4, 4, 5.25, 5.75, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(5), 7, 0.5, 1.9, 2.6, 3.4, 4.5, 5.3, 6.1, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerTenTabStops(StyleSlots(7), 9, 0.5, 2, 3, 3.8, 4.5, 5.4, 6.3, 7, 7.1, 0.0, 1.0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(8), 5, 0.5, 3, 5.4, 7, 7.1, 7.2, 1.0, 1, 1, 1, 1, 1, 1, 1)
        ' Slot 6 serves the header and test rows of the fifth section.
        ReportPrinter.SetRulerSixTabStops(StyleSlots(6), 7, 0.5, 1.65, 2.5, 4.2, 5, 5.2, 7, 0, 0, 0, 1, 1, 0, 1)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(10), 7, 0.5, 3.5, 4.5, 5.5, 6.5, 6.6, 6.7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(11), 7, 0.5, 1.7, 2.6, 3.5, 4.6, 5.7, 6.2, 1, 1, 1, 1, 1, 1, 1)
        ' Slot 12 is filled by SetRulerSevenTabStops and serves both bound-comparison sections;
        ' slot 13 serves the ratio section.
        ReportPrinter.SetRulerSevenTabStops(StyleSlots(12), 8, 0.5, 2.4, 3.2, 4, 4.8, 5.6, 5.8, 6, 0, 1, 1, 1, 1, 1, 0, 0)
        ReportPrinter.SetRulerSixTabStops(StyleSlots(13), 7, 0.5, 3.2, 4.3, 5.5, 6.6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
    End Sub

End Class
End Namespace
