' Writes the notes report for the row at _rowIndex through ReportPrinter, in two tables. The first
' is a capability summary: control limits, spec limits, z values, percentages and capability
' indices from _parameters. The second compares the row's observed interval frequencies with
' counts expected from a normal curve built on the row's Mean and Sigma. It pools those counts
' into a chi-square sum and degrees of freedom for a verdict line, then adds two more verdict
' lines from figures this method only reads. Each table sets its own ruler, width and formatting
' on HeadKind before any rows are written, so that order must be kept.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class XbarChartCalculator
	
	Private Sub FillNotesReport()
        
		NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(139))
		' The title ruler must be set before WriteTitleBlock, because the title block is written
		' with it.
		HeadKind.TitleRuler = _rulers(6)
		ReportPrinter.WriteTitleBlock(HeadKind)
		ReportPrinter.ApplyTabStops(_rulers(1), HeadKind)
		ReportSettings.PageLayout.OutputWidth = 12
		ProgressReporter.DoEvents()
		ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
		HeadKind.FirstSectionTitle = 1
		ReportPrinter.WriteSection(_messages(139) & Description, _messages(139) & Description, 0, HeadKind)
		ReportPrinter.AddSectionEntry(126, 139, Sampling, SectionList)
		ReportPrinter.ApplyTabStops(_rulers(3), HeadKind)
		ReportPrinter.WriteCells(_messages(100), 0, _messages(7), 0, _messages(101), 0, _messages(8), 0, HeadKind)
        ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
        ReportPrinter.ApplyTabStops(_rulers(3), HeadKind)
		' Label cells are passed 0 while numeric cells are passed StepIndex, and this holds for
		' every table row below.
		ReportPrinter.WriteCells(_messages(50), 0, _parameters.cl3Lower(_rowIndex), StepIndex, _parameters.Mean(_rowIndex), StepIndex, _parameters.cl3upper(_rowIndex), StepIndex, HeadKind)
		ReportPrinter.WriteCells(_messages(75), 0, _parameters.cl4lower(_rowIndex), StepIndex, _parameters.Mean(_rowIndex), StepIndex, _parameters.cl4upper(_rowIndex), StepIndex, HeadKind)
		
        ' ReDim clears Values, so a spec cell whose flag is not -1 (True) prints empty rather than
        ' a value left from an earlier row; only indices 1 to 3 are used here.
        ReDim Values(6)
		If _parameters.LowerSpecFlag = -1 Then Values(1) = _parameters.LowerSpec
        If _parameters.TargetFlag = -1 Then Values(2) = _parameters.Target
        If _parameters.UpperSpecFlag = -1 Then Values(3) = _parameters.UpperSpec
        ReportPrinter.WriteCells(_messages(40), 0, Values(1), StepIndex, Values(2), StepIndex, Values(3), StepIndex, HeadKind)
        
        ReportPrinter.WriteCells(_messages(41), 0, ValueFormatter.FormatValue(_parameters.zlower(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.ztarget(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.zupper(_rowIndex), StringTable.GetString(892374)), StepIndex, HeadKind)
		ReportPrinter.WriteCells(_messages(42), 0, ValueFormatter.FormatValue(_parameters.PrcntLs(_rowIndex), StringTable.GetString(892374)), StepIndex, "", 0, ValueFormatter.FormatValue(_parameters.PrcntUs(_rowIndex), StringTable.GetString(892374)), StepIndex, HeadKind)
		ReportPrinter.WriteCells(_messages(43), 0, ValueFormatter.FormatValue(_parameters.cpk1(_rowIndex), StringTable.GetString(892374)), StepIndex, "", 0, ValueFormatter.FormatValue(_parameters.cpk2(_rowIndex), StringTable.GetString(892374)), StepIndex, HeadKind)
		ReportPrinter.WriteCells(_messages(44), 0, ValueFormatter.FormatValue(_parameters.cpLower(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.CP(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.cpUpper(_rowIndex), StringTable.GetString(892374)), StepIndex, HeadKind)
		ReportPrinter.WriteCells(_messages(45), 0, ValueFormatter.FormatValue(_parameters.cpkLower(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.cpk(_rowIndex), StringTable.GetString(892374)), StepIndex, ValueFormatter.FormatValue(_parameters.cpkUpper(_rowIndex), StringTable.GetString(892374)), StepIndex, HeadKind)
		
		FlagText = _messages(38) & StringTable.GetString(567839) & Format(_parameters.capcount(_rowIndex), "")
		' A nonzero StepIndex converts Sigma to Single before formatting, so it shows fewer
		' significant digits.
		If StepIndex <> 0 Then
			FlagText = FlagText & StringTable.GetString(988196) & Format(CSng(_parameters.Sigma(_rowIndex)), "")
        Else
            FlagText = FlagText & StringTable.GetString(988196) & Format(_parameters.Sigma(_rowIndex), "")
        End If
        FlagText = FlagText & StringTable.GetString(198178) & _messages(102) & StringTable.GetString(567839) & ValueFormatter.FormatValue(SignificanceLevel, StringTable.GetString(892374))
		ReportPrinter.WriteCells(FlagText, 0, HeadKind)

        ReportPrinter.WriteBlankLine(HeadKind)

        ' Second table: intervals of the fitted normal curve, with observed and expected counts
        ' and each pool's chi-square term.
        ReportPrinter.WriteTitleBlock(HeadKind)
        ReportSettings.PageLayout.OutputWidth = 15
        ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
        HeadKind.FirstSectionTitle = 1
        ReportPrinter.WriteSection(StringTable.GetString(988219), StringTable.GetString(988219), 0, HeadKind)
        ReportPrinter.AddSectionEntry(127, 103, Sampling, SectionList)
		ReportPrinter.ApplyTabStops(_rulers(5), HeadKind)
		' The first heading row is written with Underline 0 and the second with -1, so only the
		' lower row carries that setting.
		HeadKind.Underline = 0
        ReportPrinter.WriteRow(_messages(7), 0, _messages(8), 0, _messages(105), 0, _messages(107), 0, _messages(106), 0, _messages(105), 0, _messages(107), 0, _messages(106), 0, _messages(109), 0, HeadKind)
        HeadKind.Underline = -1
        ReportPrinter.WriteRow(_messages(104), 0, _messages(104), 0, _messages(38), 0, _messages(38), 0, _messages(38), 0, _messages(108), 0, _messages(108), 0, _messages(108), 0, _messages(115), 0, HeadKind)
		ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
		ReportPrinter.ApplyTabStops(_rulers(8), HeadKind)
		
        ' These accumulators are class fields, not locals, so they must be reset here or they
        ' would carry totals from an earlier call.
        ChiSquareSum = 0.0#
		NodeCount = 0
		Drift = 0.0#
		Jerk = 0.0#
		RebarSpacing = 0.0#
		Offset = 0.0#
		SectionCount = 0
		' With no observations the loop is skipped, which keeps it from dividing by capcount at
		' the Pressure and percentage steps.
		If _parameters.capcount(_rowIndex) > 0 Then
            For Threshold = 2 To 8
                ' Clearing Values on every pass leaves the open end of a tail interval empty:
                ' interval 2 fills only its upper bound and interval 8 only its lower.
                ReDim Values(9)
                If Threshold = 2 Then
                    ' Lower tail, below Mean minus 2.5 Sigma: with Mean 10 and Sigma 2 the bound
                    ' is 5, and Delta is NormalCdf(-2.5), about 0.0062, so 100 observations expect
                    ' about 0.62.
                    Ceiling = -2.5 * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                    Delta = NormalDistribution.NormalCdf(-2.5)
                    Values(2) = Ceiling
                ElseIf Threshold = 8 Then
                    Ceiling = 2.5 * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                    Delta = 1.0# - NormalDistribution.NormalCdf(2.5)
                    Values(1) = Ceiling
                Else
                    ' Inner intervals take their z bounds from Spread(Threshold - 1) and
                    ' Spread(Threshold), and Delta is the probability between them.
                    Stagnation = Spread(Threshold - 1)
                    Reynolds = Spread(Threshold)
                    Epsilon = NormalDistribution.NormalCdf(Stagnation)
                    Zeta = NormalDistribution.NormalCdf(Reynolds)
                    Delta = Zeta - Epsilon
                    Ceiling = Stagnation * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                    Bandwidth = Reynolds * _parameters.Sigma(_rowIndex) + _parameters.Mean(_rowIndex)
                    Values(1) = Ceiling
                    Values(2) = Bandwidth
                End If
				
                ' Mass is this interval's expected count. RebarSpacing and Offset are running
                ' expected and observed totals, while Drift and Jerk hold the expected and
                ' observed counts of the pool still open.
                Mass = Delta * _parameters.capcount(_rowIndex)
				RebarSpacing = RebarSpacing + Mass
                Offset = Offset + _parameters.Freq(_rowIndex, Threshold)
                Pressure = RebarSpacing / _parameters.capcount(_rowIndex)
                Drift = Drift + Mass
                Jerk = Jerk + _parameters.Freq(_rowIndex, Threshold)
                ' The first time the running expected share passes 95%, everything not yet
                ' expected or observed is added to the open pool. For example, with capcount 100
                ' and 96 expected so far, 4 is added to Drift and 100 minus Offset to Jerk.
                If Pressure > 0.95 And SectionCount = 0 Then
                    Drift = Drift + _parameters.capcount(_rowIndex) - RebarSpacing
                    Jerk = Jerk + _parameters.capcount(_rowIndex) - Offset
                    SectionCount = 1
                End If
                ' A pool closes once its expected count exceeds 5, at the last interval, or when
                ' the tail has just been folded into it.
                ' SectionCount 2 stops any pool from closing after the folded tail. For example,
                ' observed 8 against expected 6 gives (8-6)^2/6 = 0.667.
                If (Drift > 5 Or Threshold = 8 Or SectionCount = 1) And SectionCount < 2 Then
                    NodeCount = NodeCount + 1
                    ' Drift is positive whenever a pool closes, since every interval adds a
                    ' positive Mass.
                    ChiSquareTerm = (Jerk - Drift) * (Jerk - Drift) / Drift
                    Drift = 0.0#
                    Jerk = 0.0#
                    If SectionCount = 1 Then SectionCount = 2
                Else
                    ' Intervals that only extend an open pool show a term of 0 and add nothing to
                    ' the sum.
                    ChiSquareTerm = 0.0#
                End If
                ChiSquareSum = ChiSquareSum + ChiSquareTerm
                Values(3) = ValueFormatter.FormatValue(CDbl(_parameters.Freq(_rowIndex, Threshold)), StringTable.GetString(907501))
                Values(4) = ValueFormatter.FormatValue(Delta * _parameters.capcount(_rowIndex), StringTable.GetString(907501))
                ' Observed minus expected, as a count here and as a percentage of capcount at the
                ' second step below.
                Ductility = _parameters.Freq(_rowIndex, Threshold) - Delta * _parameters.capcount(_rowIndex)
                Values(5) = ValueFormatter.FormatValue(Ductility, StringTable.GetString(907501))
                Values(6) = ValueFormatter.FormatValue(100.0# * _parameters.Freq(_rowIndex, Threshold) / _parameters.capcount(_rowIndex), StringTable.GetString(907501))
                Values(7) = ValueFormatter.FormatValue(100.0# * Delta, StringTable.GetString(907501))
                Ductility = 100.0# * _parameters.Freq(_rowIndex, Threshold) / _parameters.capcount(_rowIndex) - 100.0# * Delta
                Values(8) = ValueFormatter.FormatValue(Ductility, StringTable.GetString(907501))
                Values(9) = ValueFormatter.FormatValue(ChiSquareTerm, StringTable.GetString(894086))
                ReportPrinter.WriteRow(Values(1), StepIndex, Values(2), StepIndex, Values(3), StepIndex, Values(4), StepIndex, Values(5), StepIndex, Values(6), StepIndex, Values(7), StepIndex, Values(8), StepIndex, Values(9), StepIndex, HeadKind)
            Next
        Else
            ' ChiSquareTerm is also zeroed so that no term from an earlier call remains.
            ChiSquareSum = 0.0#
            ChiSquareTerm = 0.0#
        End If
		ProgressReporter.DoEvents()
		' Totals row: observed and expected both print capcount, the differences print 0 and both
		' percentages print 100, while the last column prints the chi-square sum.
		ReDim Values(9)
        Values(3) = ValueFormatter.FormatValue(_parameters.capcount(_rowIndex), StringTable.GetString(907501))
		Values(4) = ValueFormatter.FormatValue(_parameters.capcount(_rowIndex), StringTable.GetString(907501))
		Values(5) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        Values(6) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        Values(7) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
        Values(8) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
        Values(9) = ValueFormatter.FormatValue(ChiSquareSum, StringTable.GetString(894086))

        ReportPrinter.WriteRow(_messages(48), 0, StringTable.GetString(50054), 0, Values(3), StepIndex, Values(4), StepIndex, Values(5), StepIndex, Values(6), StepIndex, Values(7), StepIndex, Values(8), StepIndex, Values(9), StepIndex, HeadKind)
		ReportPrinter.WriteBlankLine(HeadKind)

        ' Degrees of freedom start at one less than the number of closed pools. For example, 5
        ' pools with mean and sigma both estimated give 5 - 1 - 1 - 1 = 2.
        ElementCount = NodeCount - 1
		If _parameters.FixedMeanInt = 0 Then ElementCount = ElementCount - 1 'Reduce by 1 for interval mean estimated
        If Precision = 0 Then ElementCount = ElementCount - 1 ' reduce again by 1 If sigma Is estimated
		' ChiSquareProb is the upper-tail probability of the sum. With fewer than 1 degree of
		' freedom it is set to 0, which selects the first verdict whenever SignificanceLevel is
		' positive.
		If ElementCount >= 1 Then ChiSquareProb = 1.0# - NormalDistribution.ChiSquareCdf(ChiSquareSum, ElementCount) Else ChiSquareProb = 0.0#
        ' ChiSquareProb below SignificanceLevel selects the first verdict string, otherwise the second. The two
        ' lines after follow the same rule with their own figures.
        If ChiSquareProb < SignificanceLevel Then
            FlagText = StringTable.GetString(967627)
        Else
            FlagText = StringTable.GetString(988304)
        End If
		FlagText = StringTable.GetString(988329) & Format(ChiSquareSum, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(ChiSquareProb, StringTable.GetString(892374)) & StringTable.GetString(988421) & FlagText & StringTable.GetString(198807)
        ReportPrinter.WriteCells(FlagText, 0, HeadKind)
        If Conductivity < SignificanceLevel Then
            FlagText = StringTable.GetString(967627)
        Else
            FlagText = StringTable.GetString(988304)
        End If

        ' Viscosity and Conductivity are only read here, as this line's statistic and its
        ' probability.
        FlagText = StringTable.GetString(988478) & Format(Viscosity, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(Conductivity, StringTable.GetString(892374)) & StringTable.GetString(988421) & FlagText & StringTable.GetString(198807)
        ReportPrinter.WriteCells(FlagText, 0, HeadKind)
        If Height < SignificanceLevel Then
            FlagText = StringTable.GetString(967627)
        Else
            FlagText = StringTable.GetString(988304)
        End If

        ' Width is this line's statistic and Height its probability, formatted the same way as the
        ' lines above.
        FlagText = StringTable.GetString(988541) & Format(Width, StringTable.GetString(894086)) & StringTable.GetString(988388) & Format(Height, StringTable.GetString(892374)) & StringTable.GetString(988421) & FlagText & StringTable.GetString(198807)
        ReportPrinter.WriteCells(FlagText, 0, HeadKind)
		' FlagText is a shared field, so it is cleared here and no verdict text remains after the
		' report is written.
		FlagText = ""
		ReportPrinter.WriteBlankLine(HeadKind)

    End Sub
	
	
End Class
End Namespace
