Option Strict Off
Option Explicit On

Namespace Reporting
Partial Module OddsRatioCalculator
	
	''' <summary>
	''' Writes one report section chosen by reportType. Cases 1 to 3 list estimates and confidence
	''' limits for the difference, the ratio and the odds ratio of the two proportions. Cases 4 to
	''' 24 print the observed effect followed by hypothesis test tables: 4–6, 13–15 and 19 for the
	''' difference; 7–9, 16–18 and 20 for the ratio; 10–12 and 21–24 for the odds ratio. Any other
	''' reportType still gets the section entry, the title block and the two closing blank lines,
	''' with no body.
	''' </summary>
	Public Sub WriteSectionRows(ByRef reportType As Integer, ByRef options As CategoryModels.ReportOptions, ByRef boot As BootSettings.BootType, ByRef report As ReportTypes.HeType, ByRef sectionIndex As Integer, ByRef sectionLevel As Integer, ByRef sections() As ReportTypes.SectionListType)
		
		' Cases 1 to 3 build rows in this structure when a row does not come straight from
		' options. Cases 2 and 3 fill it twice in one call: once from Stats and once from the
		' bootstrap results. Each fill writes Value, Lower and Upper again, so the bootstrap row
		' never shows the limits of the row before it. SE is assigned only in the bootstrap branch
		' of case 1.
		Dim limits As ConfidenceLimits.ConLimType
		
		' The same variable goes, in print order, to each ApplyLimits call of cases 1 to 3. The
		' test sections from case 4 onward never read or pass it, so its value there stays at the
		' zero set at the start.
		Dim rowIndex As Integer
		
		' The cellText variables receive the three texts that FormatInterval builds in cases 4 to
		' 6. The WriteRow call that follows reads them, and no other case uses them.
		Dim cellText2 As String
		' Holds the observed effect printed on the line after each test title. It is a difference
		' of proportions in cases 4 to 6, 13 to 15 and 19, and a ratio of proportions in 7 to 9,
		' 16 to 18 and 20. It is an odds ratio in 10 to 12 and 21 to 24. It holds -1.7E+308
		' whenever that case's proportion guard fails.
		Dim effect As Double
		' Used only as the first argument of FormatInterval in cases 4 to 6. Each of those cases
		' sets it to zero right before the call.
		Dim startValue As Double
		
		' Every case from 1 to 24 fills this ruler and applies it once, before its header rows.
		' There are three layouts: one for the limits tables of cases 1 to 3, a five-cell one for
		' the single-margin and fixed-title test sections, and a seven-cell one for the two-bound
		' sections 19, 20 and 24.
		Dim ruler As ReportTypes.RulerType
		
		Dim intervalPrefix As String
		Dim noteLabel1 As String
		Dim noteLabel2 As String
		Dim cellText1 As String
		Dim cellText3 As String
		
		' rowIndex starts at zero for every section. Only the limits rows of cases 1 to 3 pass it
		' on, in the order they are printed.
		rowIndex = 0
		' The section is added to the section list before anything is printed, with sectionIndex
		' passed for both index arguments.
		ReportPrinter.AddSectionEntry(sectionIndex, sectionIndex, sectionLevel, sections)
		' WriteTitleBlock is called after the section entry is added but before ApplyFormatting
		' and before FirstSectionTitle is set to 1. Any output it produces therefore comes ahead
		' of both of those changes.
		ReportPrinter.WriteTitleBlock(report)
		With report
			' This setting covers the title block, the section title and the header rows of each
			' case. Every case switches to ApplyFormatting(report, 0, 0) just before its data
			' rows, so moving either call changes which rows carry which setting.
			ReportPrinter.ApplyFormatting(report, 1, 1)
			' Set after WriteTitleBlock, so the title block is already written when this value
			' changes.
			report.FirstSectionTitle = 1
		End With
		
		' reportType is matched against 1 to 24. Zero, a negative number or anything above 24
		' falls through with no body, straight to the two closing blank lines. Cases 4 to 12 have
		' fixed titles. Cases 13 to 18 and 21 to 23 put one margin into the title twice, and cases
		' 19, 20 and 24 put in a lower and an upper bound.
		Select Case reportType
			Case 1
				
				' Cases 1 to 3 share the same ruler and the same three header rows. Only the
				' title, the limits rows and the bootstrap handling differ.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1197721), 0, report)
				
				' In the limits tables this blank line sits between the section title and the
				' column headers. The test sections place theirs after the effect line instead.
				ReportPrinter.WriteBlankLine(report)
				
				' The tab stops and the header cells must agree. Cases 1 to 3 use this layout with
				' four-cell rows from WriteCells. The first argument equals the number of
				' positions that follow and the number of flags after them; all three counts are
				' seven.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.7, 5, 6.3, 6.5, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
				
				' The stops are applied before the first WriteCells header row. As a result, all
				' three header rows and every limits row after them share the same column
				' positions.
				ReportPrinter.ApplyTabStops(ruler, report)
				
				' The confidence text is appended to the second and third column headings, so the
				' interval level shows in the header of every limits table.
				ReportPrinter.WriteCells(StringTable.GetString(840363), 0, "", 0, StringTable.GetString(84070) & options.ConfidenceText, 0, StringTable.GetString(84133) & options.ConfidenceText, 0, report)
				
				' Second header row. Its third and fourth cells repeat one string, so both limit
				' columns get the same sub-heading.
				ReportPrinter.WriteCells(StringTable.GetString(1195921), 0, StringTable.GetString(844446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, report)
				
				' Third header row. Its last two cells again repeat one string, which keeps the
				' two limit columns headed alike from top to bottom.
				ReportPrinter.WriteCells(StringTable.GetString(800081), 0, StringTable.GetString(340963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				' Row order here is print order. The same rowIndex variable goes to every
				' ApplyLimits call in turn. The second argument is 0 for the first rows and 1 for
				' the later ones, and stays with each row as written.
				ApplyLimits(options.DiffPrimary.Active, 0, StringTable.GetString(731261), options.DiffPrimary.CI, options.DiffFormat, rowIndex, report)
				' The secondary interval row has its own Active flag, apart from the primary row.
				' It shares DiffFormat and the running rowIndex with the rows around it.
				ApplyLimits(options.DiffSecondary.Active, 0, StringTable.GetString(1197806), options.DiffSecondary.CI, options.DiffFormat, rowIndex, report)
				' From here on, ShowOtherLimits is the first argument of each row. One setting
				' therefore governs all seven alternative difference limits, DiffLimit1 to
				' DiffLimit7.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197843), options.DiffLimit1, options.DiffFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197900), options.DiffLimit2, options.DiffFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197957), options.DiffLimit3, options.DiffFormat, rowIndex, report)
				' The second argument changes from 0 to 1 at DiffLimit4. It stays 1 for DiffLimit5
				' to DiffLimit7 and for the bootstrap row.
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(1198014), options.DiffLimit4, options.DiffFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(1198043), options.DiffLimit5, options.DiffFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(1198082), options.DiffLimit6, options.DiffFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(1198129), options.DiffLimit7, options.DiffFormat, rowIndex, report)
				
				' When Active is 0, the empty Then branch runs and no bootstrap row is written.
				' Any other value, such as 1 or -1, takes the Else branch, which fills limits from
				' the bootstrap difference and writes the row.
				If boot.Active = 0 Then
				Else
					' Bootstrap differences are copied as they are, standard error included, while
					' the ratio and odds rows apply Exp first. Index 1 of LCL and UCL is the entry
					' read for every bootstrap row in this routine.
					limits.Value = boot.P2B.D.Value
					limits.SE = boot.P2B.D.S
					limits.Lower = boot.P2B.D.LCL(1)
					limits.Upper = boot.P2B.D.UCL(1)
					' This branch runs only when boot.Active is nonzero, so the flag handed to
					' ApplyLimits through CInt is never zero here.
					ApplyLimits(CInt(boot.Active), 1, StringTable.GetString(731309), limits, options.DiffFormat, rowIndex, report)
				End If
				
			Case 2
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1198170), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				' This layout matches the one in cases 1 and 3, value for value. If one copy
				' changes alone, the ratio table stops lining up with the difference and odds
				' tables.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.7, 5, 6.3, 6.5, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteCells(StringTable.GetString(840363), 0, "", 0, StringTable.GetString(84070) & options.ConfidenceText, 0, StringTable.GetString(84133) & options.ConfidenceText, 0, report)
				
				' These header rows repeat the ones in case 1 cell for cell. Only the title and
				' the data rows below set the ratio table apart.
				ReportPrinter.WriteCells(StringTable.GetString(1195921), 0, StringTable.GetString(844446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, report)
				
				ReportPrinter.WriteCells(StringTable.GetString(800081), 0, StringTable.GetString(340963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				' Ratio rows take the ratio option sets and RatioFormat. The first two labels are
				' the same strings used for the difference rows in case 1.
				ApplyLimits(options.RatioPrimary.Active, 0, StringTable.GetString(731261), options.RatioPrimary.CI, options.RatioFormat, rowIndex, report)
				' The primary and secondary ratio rows depend on the RatioPrimary and
				' RatioSecondary Active flags. ShowOtherLimits has no effect on them, so they can
				' appear while the alternative rows are off.
				ApplyLimits(options.RatioSecondary.Active, 0, StringTable.GetString(1197806), options.RatioSecondary.CI, options.RatioFormat, rowIndex, report)
				' RatioLimit1 and RatioLimit2 have labels of their own. The third alternative row
				' then reuses the label that case 1 gives DiffLimit3.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1198245), options.RatioLimit1, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1198298), options.RatioLimit2, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197957), options.RatioLimit3, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1198351), options.RatioLimit4, options.RatioFormat, rowIndex, report)
				' Case 2 has five stored alternative rows, RatioLimit1 to RatioLimit5. Every
				' ApplyLimits call in this case, the bootstrap row included, passes 0 as its
				' second argument.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1198384), options.RatioLimit5, options.RatioFormat, rowIndex, report)
				
				' Both counts must be zero for this branch; a single zero count keeps the computed
				' limits. With no events in either group, the point estimate from Stats is still
				' printed, but both limits are replaced by the sentinel.
				If options.Counts.FirstCount = 0 And options.Counts.SecondCount = 0 Then
					' Both branches take Value from RatioValue, so only the two limits depend on
					' the counts. For example, FirstCount = 0 with SecondCount = 5 takes the Else
					' branch and prints RatioLower and RatioUpper from Stats.
					limits.Value = options.Stats.RatioValue
					' -1.7E+308 is just above Double.MinValue and far below any real estimate.
					' Every guard in this routine stores it when a value cannot be formed, instead
					' of leaving an older value in place.
					limits.Lower = -1.7E+308
					' Lower and Upper both get the sentinel, so the two limit cells of this row
					' hold the same value.
					limits.Upper = -1.7E+308
				Else
					' When at least one count is nonzero, Stats supplies all three numbers for
					' this row, and they are copied without change.
					limits.Value = options.Stats.RatioValue
					limits.Lower = options.Stats.RatioLower
					limits.Upper = options.Stats.RatioUpper
				End If
				
				' This row reuses the limits filled just above and shows only with
				' ShowOtherLimits, like the other alternative-limit rows.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(732938), limits, options.RatioFormat, rowIndex, report)
				
				' A zero Active value skips the bootstrap row. The limits filled from Stats just
				' above are then not written a second time.
				If boot.Active = 0 Then
				Else
					' The bootstrap ratio is held on the log scale, so Exp turns the estimate and
					' both limits back into ratio units. For example, a log estimate of 0.405 with
					' log limits 0.1 and 0.7 prints as about 1.50, with limits 1.105 and 2.014.
					' Exp is increasing, so this test is the same as asking whether the log
					' estimate lies between its own log limits.
					If System.Math.Exp(boot.P2B.r.Value) >= System.Math.Exp(boot.P2B.r.LCL(1)) And System.Math.Exp(boot.P2B.r.Value) <= System.Math.Exp(boot.P2B.r.UCL(1)) Then
						' The three Exp results are stored, not the log values. For example, log
						' values 0, -0.2 and 0.3 become 1, about 0.819 and about 1.350.
						limits.Value = System.Math.Exp(boot.P2B.r.Value)
						limits.Lower = System.Math.Exp(boot.P2B.r.LCL(1))
						limits.Upper = System.Math.Exp(boot.P2B.r.UCL(1))
					Else
						' If the bootstrap estimate falls outside its own interval, all three
						' fields get the sentinel rather than a row whose estimate lies outside
						' its limits. The row itself is still written below.
						limits.Value = -1.7E+308
						limits.Lower = -1.7E+308
						limits.Upper = -1.7E+308
					End If
					' This row is written on both branches of the containment test; only its
					' contents differ. If the log estimate is NaN, Exp gives NaN and both
					' comparisons are false, so the row carries three sentinels.
					ApplyLimits(CInt(boot.Active), 0, StringTable.GetString(731309), limits, options.RatioFormat, rowIndex, report)
				End If
				
			Case 3
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1198433), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 3.7, 5, 6.3, 6.5, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteCells(StringTable.GetString(840363), 0, "", 0, StringTable.GetString(84070) & options.ConfidenceText, 0, StringTable.GetString(84133) & options.ConfidenceText, 0, report)
				
				ReportPrinter.WriteCells(StringTable.GetString(1195921), 0, StringTable.GetString(844446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, report)
				
				ReportPrinter.WriteCells(StringTable.GetString(800081), 0, StringTable.GetString(340963), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				' Adding the two switches shows this row when either one is on. That holds only
				' while both flags are 0 or share a sign, since a 1 and a -1 would cancel to zero.
				ApplyLimits(options.ShowOddsLimits + options.ShowOtherLimits, 1, StringTable.GetString(1198530), options.Stats.OddsRatioLimit, options.RatioFormat, rowIndex, report)
				
				' These two rows reuse the labels that case 1 gives DiffLimit1 and DiffLimit2. The
				' values they print are the stored OddsLimitA and OddsLimitB, formatted with
				' RatioFormat.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197843), options.OddsLimitA, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(1197900), options.OddsLimitB, options.RatioFormat, rowIndex, report)
				
				' Odds ratio limits from Stats pass through the local limits variable. Only Value,
				' Lower and Upper are filled before it is printed.
				limits.Value = options.Stats.OddsRatio
				limits.Lower = options.Stats.OddsRatioLower
				limits.Upper = options.Stats.OddsRatioUpper
				
				' The odds ratio row taken from Stats passes 0 as its second argument. The four
				' rows for OddsLimit1 to OddsLimit4 that follow pass 1.
				ApplyLimits(options.ShowOtherLimits, 0, StringTable.GetString(733722), limits, options.RatioFormat, rowIndex, report)
				' OddsLimit1 to OddsLimit4 go from Stats straight to ApplyLimits, without passing
				' through the local limits variable. Filling limits here would therefore not
				' change these rows.
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(733757), options.Stats.OddsLimit1, options.RatioFormat, rowIndex, report)
				' This label string is also the one that case 10 uses for its third hypothesis
				' note.
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(731595), options.Stats.OddsLimit2, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(733815), options.Stats.OddsLimit3, options.RatioFormat, rowIndex, report)
				ApplyLimits(options.ShowOtherLimits, 1, StringTable.GetString(733828), options.Stats.OddsLimit4, options.RatioFormat, rowIndex, report)
				
				' Not is applied after the comparison, so this reads as Not (boot.Active = 0). The
				' block runs for any nonzero Active, which is the condition the Else branches of
				' cases 1 and 2 test.
				If Not boot.Active = 0 Then
					' Bootstrap odds values are also exponentiated from the log scale. All three
					' are printed as they come; the containment test used for the ratio rows is
					' not applied here.
					limits.Value = System.Math.Exp(boot.P2B.O.Value)
					' Example: a log odds ratio of 0.693, with log limits 0.2 and 1.2, prints as
					' about 2.0 with limits of about 1.221 and 3.320.
					limits.Lower = System.Math.Exp(boot.P2B.O.LCL(1))
					limits.Upper = System.Math.Exp(boot.P2B.O.UCL(1))
					
					' The odds bootstrap row passes 0 as the second argument, as the ratio
					' bootstrap row does; the difference bootstrap row passes 1.
					ApplyLimits(CInt(boot.Active), 0, StringTable.GetString(731309), limits, options.RatioFormat, rowIndex, report)
				End If
				
			Case 4
				
				' Case 4 opens the test sections. Each one prints its title, an effect line, a
				' blank line, the ruler and three header rows. Cases 4 to 6 may add a summary row,
				' and every test section ends with its hypothesis notes.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1198569), 0, report)
				
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					' A negative proportion counts as missing, so both must be at least zero
					' before the difference is taken. Zero is allowed on either side; P1 = 0.30
					' and P2 = 0.20 give 0.10.
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					' The sentinel is passed to FormatValue like any other number, so the effect
					' line is still written. For example, P1 = 0.30 with P2 = -1 fails the guard
					' and the sentinel is formatted.
					effect = -1.7E+308
				End If
				
				' The difference effect is formatted with DiffFormat, like the difference limits
				' in case 1. The ratio and odds sections format their effect with StatFormat.
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				' In the test sections this blank line separates the effect line from the header
				' rows that start under the new ruler.
				ReportPrinter.WriteBlankLine(report)
				
				' Layout shared by the single-margin and no-margin test sections. The three WriteRow
				' header rows and the interval row all pass five cells to match these stops.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				' The stops must be applied after SetRulerSixTabStops and before the three header
				' rows below. Otherwise those rows would not use this five-cell layout.
				ReportPrinter.ApplyTabStops(ruler, report)
				
				' First header row. The first cell is empty, the second and third repeat one
				' string, the fourth is empty and the last holds its own heading.
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				' The last heading cell appends options.HypothesisLabel, so the printed hypothesis
				' wording follows the options and not only the string table.
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				' The third cell of this row repeats string 340963, the same text the limits
				' tables put in the second cell of their last header row.
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				' intervalPrefix stays empty, and the two note labels are read afresh in every
				' test section. They are then handed to FormatInterval and to each
				' AppendHypothesisNotes call.
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' When ZeroCellFlag is 1, this summary row is skipped entirely, but the hypothesis
				' notes that follow are still appended. The cellText variables are only read
				' inside this block, so they need no value when it is skipped.
				If Not options.Stats.ZeroCellFlag = 1 Then
					' The start value is reset to zero just before FormatInterval, so the call
					' receives zero no matter what happened earlier in this call.
					startValue = 0
					' DiffStatistic1 belongs to this section. Cases 5 and 6 pass DiffStatistic2
					' and DiffStatistic3 in the same position, with the same zero start value,
					' Alpha and formats.
					FormatInterval(startValue, options.Stats.DiffStatistic1, options.Alpha, options.StatFormat, options.ProbFormat, intervalPrefix, noteLabel1, noteLabel2, cellText1, cellText2, cellText3)
					' Whatever FormatInterval leaves in cellText1 is thrown away, so that column
					' of the printed row stays empty. Only cellText2 and cellText3 carry its
					' result.
					cellText1 = ""
					' Or joins the two switches, so the row appears if either kind of test is
					' requested.
					If options.ShowApproxTests Or options.ShowExactTests Then
						' The first two cells are fixed strings and the last three are the
						' interval texts. Example: with ShowApproxTests = 0 and ShowExactTests =
						' 1, 0 Or 1 is 1 and the row is written; with both 0 it is skipped.
						ReportPrinter.WriteRow(StringTable.GetString(731659), 0, StringTable.GetString(363163), 0, cellText1, 0, cellText2, 0, cellText3, 0, report)
					End If
				End If
				' Each Hypotheses entry is fixed by its index and pairs with the label passed
				' beside it. Reordering these calls changes only the print order, but changing an
				' index prints a different result. Case 4 reads entries 18, 16, 17, 21, 4, 5, 1,
				' 8, 13, 9 and 10 in that order.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198849), StringTable.GetString(363163), options.Hypotheses(18), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The first three exact notes, for entries 18, 16 and 17, all pass string 363163
				' as the second label. That is the same string as the second cell of the summary
				' row above.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198890), StringTable.GetString(363163), options.Hypotheses(16), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198933), StringTable.GetString(363163), options.Hypotheses(17), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The fourth exact note pairs string 1198982 with 1199013. Cases 5 to 9 print this
				' same label pair against entry 22 in cases 5 and 8, 23 in cases 6 and 9, and 21
				' in case 7.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(21), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' From here on the notes depend on ShowApproxTests. Entries 4, 5 and 9 pass second
				' label 1199044, while entries 1, 8 and 13 pass 202358.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(731479), StringTable.GetString(1199044), options.Hypotheses(4), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199071), StringTable.GetString(1199044), options.Hypotheses(5), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Label 585775 with second label 202358 heads the note for entry 1 here. The same
				' pair labels entry 2 in cases 5 and 8 and entry 3 in cases 6 and 9.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(1), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199116), StringTable.GetString(202358), options.Hypotheses(8), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1184844), StringTable.GetString(202358), options.Hypotheses(13), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(731626), StringTable.GetString(1199044), options.Hypotheses(9), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' CorrectionValue is joined with &, which under Option Strict Off turns it into
				' text using the current culture. The decimal separator in this label therefore
				' follows the machine's settings.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199143), StringTable.GetString(1199192) & options.CorrectionValue & StringTable.GetString(36888), options.Hypotheses(10), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 5
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1199217), 0, report)
				
				' The difference guard allows P2 to be exactly 0, because subtraction cannot fail.
				' For example, P1 = 0.25 and P2 = 0 give an effect of 0.25, while a ratio section
				' would print the sentinel.
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				' This effect line matches case 4's, so the three difference sections without a
				' margin differ only in title, summary statistic and hypothesis entries.
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Not is applied after the comparison, so the summary row is built for any
				' ZeroCellFlag other than 1, such as 0, 2 or -1.
				If Not options.Stats.ZeroCellFlag = 1 Then
					startValue = 0
					' DiffStatistic2 is the value formatted here. Every other argument matches
					' case 4's call, so the summary rows of cases 4 to 6 look alike apart from
					' that statistic.
					FormatInterval(startValue, options.Stats.DiffStatistic2, options.Alpha, options.StatFormat, options.ProbFormat, intervalPrefix, noteLabel1, noteLabel2, cellText1, cellText2, cellText3)
					cellText1 = ""
					If options.ShowApproxTests Or options.ShowExactTests Then
						ReportPrinter.WriteRow(StringTable.GetString(731659), 0, StringTable.GetString(363163), 0, cellText1, 0, cellText2, 0, cellText3, 0, report)
					End If
				End If
				' The sum of the two switches shows this note when either approximate or exact
				' tests are requested. It is subject to the same sign rule as any summed flag.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests + options.ShowExactTests, StringTable.GetString(1199377), StringTable.GetString(363163), options.Hypotheses(20), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The exact note for entry 22 uses the label pair that case 4 gives entry 21. Case
				' 8 prints entry 22 under the same pair.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(22), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(2), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199116), StringTable.GetString(202358), options.Hypotheses(6), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1184844), StringTable.GetString(202358), options.Hypotheses(14), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The CorrectionValue label appears again, this time for entry 11. Case 4 uses
				' entry 10 and case 6 uses entry 12 for the same row.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199143), StringTable.GetString(1199192) & options.CorrectionValue & StringTable.GetString(36888), options.Hypotheses(11), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 6
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1199400), 0, report)
				
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				If Not options.Stats.ZeroCellFlag = 1 Then
					startValue = 0
					' Case 6 formats DiffStatistic3, so each of the three difference sections
					' without a margin owns one of DiffStatistic1 to DiffStatistic3.
					FormatInterval(startValue, options.Stats.DiffStatistic3, options.Alpha, options.StatFormat, options.ProbFormat, intervalPrefix, noteLabel1, noteLabel2, cellText1, cellText2, cellText3)
					cellText1 = ""
					If options.ShowApproxTests Or options.ShowExactTests Then
						ReportPrinter.WriteRow(StringTable.GetString(731659), 0, StringTable.GetString(363163), 0, cellText1, 0, cellText2, 0, cellText3, 0, report)
					End If
				End If
				' Case 6 mirrors case 5 with entries 19, 23, 3, 7, 15 and 12, in the same label
				' order.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests + options.ShowApproxTests, StringTable.GetString(1199377), StringTable.GetString(363163), options.Hypotheses(19), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Entry 23 is shared with case 9, which prints it under the same label pair. The
				' two sections therefore report that test identically.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(23), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(3), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199116), StringTable.GetString(202358), options.Hypotheses(7), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1184844), StringTable.GetString(202358), options.Hypotheses(15), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1199143), StringTable.GetString(1199192) & options.CorrectionValue & StringTable.GetString(36888), options.Hypotheses(12), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 7
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1199560), 0, report)
				
				' The ratio guard requires P2 to be above 0. For example, P1 = 0.3 and P2 = 0 fail
				' it, and the sentinel prints instead of a division by zero. A NaN in either
				' proportion also fails, since any comparison with NaN is false.
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					' Ratio of the proportions: P1 = 0.30 and P2 = 0.20 give 1.5. P2 must be
					' strictly positive to avoid dividing by zero, while a P1 of zero is allowed
					' and gives a ratio of 0.
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				' The ratio effect is formatted with StatFormat, while the ratio limits in case 2
				' use RatioFormat. The same estimate can therefore show different digits in the
				' two sections.
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				' The ratio sections use the five-cell layout of the difference sections, even
				' though cases 7 to 9 never write a summary row into it.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				' Cases 7 to 12 fill these variables but call no FormatInterval. The two note
				' labels still go to each AppendHypothesisNotes call.
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Entries 21 and 1 are the same ones case 4 prints, so both sections report these
				' two tests alike. Cases 8 and 9 likewise reuse 22/2 and 23/3 from cases 5 and 6.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(21), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Case 7 prints just two notes, one depending on ShowExactTests and one on
				' ShowApproxTests. There is no summary row in cases 7 to 12.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(1), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 8
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1199755), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(22), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(2), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 9
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1199915), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests, StringTable.GetString(1198982), StringTable.GetString(1199013), options.Hypotheses(23), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(585775), StringTable.GetString(202358), options.Hypotheses(3), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 10
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1200075), 0, report)
				
				' Example: P1 = 0.5 and P2 = 0.25 give odds of 1 and 1/3, so the odds ratio is
				' 3.0. A P2 of 0 fails the guard and prints the sentinel.
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					' Odds ratio from the two proportions. With P1 = 0.30 and P2 = 0.20, the odds
					' are 0.30/0.70 = 0.4286 and 0.20/0.80 = 0.25, giving 1.714. The guard only
					' keeps P2 above zero and P1 at or above zero. Under Double arithmetic, P1 = 1
					' gives infinity, P2 = 1 gives zero, and both equal to 1 give NaN, all without
					' an exception.
					effect = options.Stats.Proportion1 / (1 - options.Stats.Proportion1) / (options.Stats.Proportion2 / (1 - options.Stats.Proportion2))
				Else
					effect = -1.7E+308
				End If
				
				' The odds effect line has its own leading string but uses StatFormat like the
				' ratio sections, so odds and ratio effects show the same number of digits.
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' In the odds sections, the first note is shown for either kind of test through
				' the summed switches. The two notes after it depend on ShowApproxTests alone.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests + options.ShowExactTests, StringTable.GetString(731261), StringTable.GetString(363163), options.Hypotheses(32), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Entries 24 and 27 depend on ShowApproxTests alone. The first note, entry 32, is
				' labelled with string 731261, the same string as the primary limits row in cases
				' 1 and 2.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1200334), StringTable.GetString(202358), options.Hypotheses(24), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The note for entry 27 is labelled with string 731595, which also labels one of
				' the Stats odds rows in case 3.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(731595), StringTable.GetString(202358), options.Hypotheses(27), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 11
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1200363), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					' The effect comes from the same expression as case 10. Example: P1 = 0.2 and
					' P2 = 0.5 give odds of 0.25 and 1, so the effect prints as 0.25.
					effect = options.Stats.Proportion1 / (1 - options.Stats.Proportion1) / (options.Stats.Proportion2 / (1 - options.Stats.Proportion2))
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 11's first note reads entry 31, with the summed switches as its one flag.
				' For example, 1 + 0 = 1 and the flag is nonzero.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests + options.ShowExactTests, StringTable.GetString(731261), StringTable.GetString(363163), options.Hypotheses(31), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Case 11 reads entries 31, 25 and 28, and case 12 reads 30, 26 and 29, so each
				' odds section keeps its own three results.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1200334), StringTable.GetString(202358), options.Hypotheses(25), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(731595), StringTable.GetString(202358), options.Hypotheses(28), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 12
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1200565), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / (1 - options.Stats.Proportion1) / (options.Stats.Proportion2 / (1 - options.Stats.Proportion2))
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 12's first note reads entry 30. Across cases 10 to 12 the first entry steps
				' down 32, 31, 30, the second steps up 24, 25, 26 and the third steps up 27, 28,
				' 29.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests + options.ShowExactTests, StringTable.GetString(731261), StringTable.GetString(363163), options.Hypotheses(30), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1200334), StringTable.GetString(202358), options.Hypotheses(26), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(731595), StringTable.GetString(202358), options.Hypotheses(29), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 13
				
				' The margin appears twice in the title around one table string, formatted with
				' DiffFormat. Cases 16 to 18 and 21 to 23 build titles the same way from
				' RatioMargin or OddsMargin with StatFormat.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1200767) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(1200860) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(36888), 0, report)
				
				' The effect does not use DiffMargin. The margin appears only in the title, so
				' changing it leaves the printed effect the same.
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Multiplying the two flags works as a logical AND: an exact row is appended only
				' when exact tests are requested and this particular test is selected. The
				' approximate rows below depend on ShowApproxTests alone.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(43), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Example: ShowExactTests = 1 and DiffTest2 = 0 give 1 * 0 = 0, so entry 69 gets a
				' zero flag while entry 43 can still have a nonzero one.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(69), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' DiffTest3 gates entry 70. The three exact entries in case 13 are 43, 69 and 70,
				' not a consecutive run.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(70), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate rows reuse the labels of DiffLimit1 and DiffLimit2 from case 1,
				' then a third label, against entries 41, 49 and 55.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(41), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(49), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(55), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 14
				
				' Case 14 puts the same DiffMargin twice around its own middle string. Both copies
				' use DiffFormat, so they always print with the same digits.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201095) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(1201212) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Cases 13 to 15 share labels and gating but read different Hypotheses entries.
				' For example, the first exact row uses 43, 39 and 35 respectively, so the index
				' must change with the case.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(39), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' Across cases 13 to 15, the second exact entry steps down 69, 65, 61 and the
				' third steps down 70, 66, 62.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(65), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(66), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate entries of case 14 are 37, 50 and 56. The first is 4 lower than
				' in case 13, and the other two are 1 higher.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(37), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(50), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(56), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 15
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201257) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(1201374) & ValueFormatter.FormatValue(options.DiffMargin, options.DiffFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 15 completes the pattern, with exact entries 35, 61 and 62 and approximate
				' entries 33, 51 and 57.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(35), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(61), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(62), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(33), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(51), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(57), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 16
				
				' RatioMargin is formatted with StatFormat in the title. Cases 20 and 24 format
				' their ratio bounds with RatioFormat instead.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201419) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(1201502) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				' The effect uses the same guard as cases 7 to 9, and RatioMargin plays no part in
				' it. For example, P1 = 0.45 and P2 = 0.3 give 1.5 whatever the margin.
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' For ratio margins, the exact rows are gated by RatioTest1 to RatioTest3. The
				' indices are not ascending and must stay paired with the labels beside them.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(71), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' RatioTest2 pairs with entry 44, while RatioTest1 and RatioTest3 read 71 and 72.
				' Each flag must stay beside its own index.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(44), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(72), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate entries are 52, 42 and 58 in that order, so the middle row reads
				' the lowest index.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(52), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(42), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(58), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 17
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201549) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(1201656) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Compared with case 16, case 17 moves the indices 4 down or 1 up: exact 67, 40,
				' 68 and approximate 53, 38, 59.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(67), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(40), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(68), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(53), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(38), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(59), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 18
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201701) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(1201808) & ValueFormatter.FormatValue(options.RatioMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 18 continues the same steps, with exact entries 63, 36 and 64 and
				' approximate entries 54, 34 and 60.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(63), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(36), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest3, StringTable.GetString(1201021), StringTable.GetString(1199013), options.Hypotheses(64), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(54), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(34), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1201058), StringTable.GetString(202358), options.Hypotheses(60), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 19
				
				' Two separate bounds go into the title, each formatted with DiffFormat. The
				' closing string differs from the one used after single-margin titles.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1201853) & ValueFormatter.FormatValue(options.DiffLowerBound, options.DiffFormat) & StringTable.GetString(1201950) & ValueFormatter.FormatValue(options.DiffUpperBound, options.DiffFormat) & StringTable.GetString(1201979), 0, report)
				
				' The effect is computed as in case 4. The two bounds appear only in the title and
				' do not change the difference printed here.
				If options.Stats.Proportion2 >= 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 - options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1198709) & ValueFormatter.FormatValue(effect, options.DiffFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				' Seven-stop layout for the two-bound sections, cases 19, 20 and 24. Each WriteRow
				' call below passes seven cells, and the column headings come in two repeated
				' pairs to fit it.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.4, 3.3, 4.2, 5.1, 6, 6.1, 0, 1, 1, 1, 1, 1, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				' Seven cells to match the seven stops: an empty cell, two repeated headings, two
				' more repeated headings, another empty cell, then the heading string shared with
				' the five-cell layout.
				ReportPrinter.WriteRow("", 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202049), 0, StringTable.GetString(1202049), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				' String 1198799 repeats four times, once over each paired column. The row ends
				' with the HypothesisLabel heading, as in the five-cell layout.
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				' The paired columns alternate strings 340963 and 799954, so each bound gets the
				' same two sub-columns.
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Each exact row here is gated by ShowExactTests times its own DiffTest flag, and
				' the approximate rows by ShowApproxTests alone. The blank lines between the calls
				' carry no meaning.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest1, StringTable.GetString(1202070), StringTable.GetString(1199013), options.Hypotheses(47), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' Entries 75 and 76 come after 47. DiffTest2 and DiffTest3 gate them as in cases
				' 13 to 15, with the two-bound labels in place of the single-margin ones.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest2, StringTable.GetString(1202097), StringTable.GetString(1199013), options.Hypotheses(75), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.DiffTest3, StringTable.GetString(1202124), StringTable.GetString(1199013), options.Hypotheses(76), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate two-bound rows read entries 45, 73 and 74 under their own three
				' labels, which differ from the single-margin labels.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202151), StringTable.GetString(202358), options.Hypotheses(45), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202178), StringTable.GetString(202358), options.Hypotheses(73), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202205), StringTable.GetString(202358), options.Hypotheses(74), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 20
				
				' The ratio bounds here are formatted with RatioFormat, and the title ends with
				' the same closing string as in case 19.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1202232) & ValueFormatter.FormatValue(options.RatioLowerBound, options.RatioFormat) & StringTable.GetString(1202319) & ValueFormatter.FormatValue(options.RatioUpperBound, options.RatioFormat) & StringTable.GetString(1201979), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.Proportion1 / options.Stats.Proportion2
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1199698) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.4, 3.3, 4.2, 5.1, 6, 6.1, 0, 1, 1, 1, 1, 1, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202049), 0, StringTable.GetString(1202049), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 20 gates its exact rows with the RatioTest flags against entries 79, 48 and
				' 80, in the same label order as case 19.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest1, StringTable.GetString(1202070), StringTable.GetString(1199013), options.Hypotheses(79), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest2, StringTable.GetString(1202097), StringTable.GetString(1199013), options.Hypotheses(48), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.RatioTest3, StringTable.GetString(1202124), StringTable.GetString(1199013), options.Hypotheses(80), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate entries of case 20 are 77, 46 and 78. The middle one is the only
				' one below 70, the same shape as 45, 73 and 74 in case 19.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202151), StringTable.GetString(202358), options.Hypotheses(77), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202178), StringTable.GetString(202358), options.Hypotheses(46), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202205), StringTable.GetString(202358), options.Hypotheses(78), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 21
				
				' OddsMargin appears twice and is formatted with StatFormat both times, the same
				' format the odds effect line uses below.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1202348) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(1202478) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				' Example: P1 = 0.4 with P2 = 0 fails the guard, so the sentinel prints even when
				' Stats holds a finite odds ratio.
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					' The odds ratio is read from Stats as already computed, rather than rebuilt
					' from the proportions as in cases 10 to 12. The proportion guard still
					' decides whether it prints or becomes the sentinel.
					effect = options.Stats.OddsRatio
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Odds margin sections print two exact and two approximate tests, gated by
				' OddsTest1 and OddsTest2. There is no third odds test flag in this routine.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(95), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				' The exact odds entries come in pairs that step down by 2 per case: 95 and 96
				' here, 93 and 94 in case 22, 91 and 92 in case 23, and 89 and 90 in case 24.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(96), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' The approximate entries 85 and 86 are labelled with the DiffLimit1 and
				' DiffLimit2 strings from case 1, as in the other single-margin sections.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(85), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(86), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 22
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1202535) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(1202665) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.OddsRatio
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(93), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(94), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' Case 22's approximate pair is 83 and 84, and case 23 continues with 81 and 82.
				' So across cases 21 to 23 the pairs step down by 2.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(83), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(84), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 23
				
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1202722) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(1202827) & ValueFormatter.FormatValue(options.OddsMargin, options.StatFormat) & StringTable.GetString(36888), 0, report)
				
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.OddsRatio
				Else
					effect = -1.7E+308
				End If
				
				ReportPrinter.WriteCells(StringTable.GetString(1200255) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.5, 4.4, 5.4, 5.7, 6.7, 7.2, 0, 0, 1, 1, 0, 0, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(348075), 0, StringTable.GetString(348075), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(340278), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(364478), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest1, StringTable.GetString(1200907), StringTable.GetString(1199013), options.Hypotheses(91), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest2, StringTable.GetString(1200964), StringTable.GetString(1199013), options.Hypotheses(92), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197843), StringTable.GetString(202358), options.Hypotheses(81), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1197900), StringTable.GetString(202358), options.Hypotheses(82), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
			Case 24
				
				' The title of case 24 is built from two bounds like cases 19 and 20, and its
				' effect line uses its own leading string.
				ReportPrinter.WriteSectionTitle(StringTable.GetString(1202886) & ValueFormatter.FormatValue(options.RatioLowerBound, options.RatioFormat) & StringTable.GetString(1202983) & ValueFormatter.FormatValue(options.RatioUpperBound, options.RatioFormat) & StringTable.GetString(1201979), 0, report)
				
				' The two-bound odds section uses the same proportion guard and the same
				' Stats.OddsRatio as cases 21 to 23.
				If options.Stats.Proportion2 > 0 And options.Stats.Proportion1 >= 0 Then
					effect = options.Stats.OddsRatio
				Else
					effect = -1.7E+308
				End If
				
				' The effect is formatted with StatFormat, while the two title bounds above come
				' from RatioLowerBound and RatioUpperBound with RatioFormat.
				ReportPrinter.WriteCells(StringTable.GetString(1203012) & ValueFormatter.FormatValue(effect, options.StatFormat), 0, report)
				
				ReportPrinter.WriteBlankLine(report)
				
				' This is the seven-stop layout of cases 19 and 20, so each of the three header
				' rows below keeps seven cells.
				ReportPrinter.SetRulerSixTabStops(ruler, 7, 0.5, 2.4, 3.3, 4.2, 5.1, 6, 6.1, 0, 1, 1, 1, 1, 1, 0)
				
				ReportPrinter.ApplyTabStops(ruler, report)
				
				ReportPrinter.WriteRow("", 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202028), 0, StringTable.GetString(1202049), 0, StringTable.GetString(1202049), 0, "", 0, StringTable.GetString(1198776), 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(1198799), 0, StringTable.GetString(799954), 0, StringTable.GetString(898812) & options.HypothesisLabel, 0, report)
				
				ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(340963), 0, StringTable.GetString(799954), 0, StringTable.GetString(799963), 0, StringTable.GetString(1198822), 0, report)
				
				With report
					ReportPrinter.ApplyFormatting(report, 0, 0)
				End With
				
				intervalPrefix = ""
				noteLabel1 = StringTable.GetString(199614)
				noteLabel2 = StringTable.GetString(199621)
				
				' Case 24 prints two exact and two approximate two-bound tests, reading entries
				' 89, 90, 87 and 88.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest1, StringTable.GetString(1202070), StringTable.GetString(1199013), options.Hypotheses(89), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' OddsTest2 gates entry 90 with the second two-bound label. No third exact row
				' follows, unlike cases 19 and 20.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowExactTests * options.OddsTest2, StringTable.GetString(1202097), StringTable.GetString(1199013), options.Hypotheses(90), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
				' Labels 1202151 and 1202178 are the first two approximate two-bound labels from
				' cases 19 and 20. The third of those labels, 1202205, is not used in this case.
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202151), StringTable.GetString(202358), options.Hypotheses(87), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				HypothesisCalculator.AppendHypothesisNotes(options.ShowApproxTests, StringTable.GetString(1202178), StringTable.GetString(202358), options.Hypotheses(88), options.Alpha, options.StatFormat, options.ProbFormat, noteLabel1, noteLabel2, report)
				
		End Select
		
		' Two blank lines close every section, including one where reportType matched no case.
		ReportPrinter.WriteBlankLine(report)
		
		' The second blank line ends the section. Whatever the caller writes next starts after
		' both blank lines, whichever case ran.
		ReportPrinter.WriteBlankLine(report)
		
	End Sub
End Module
End Namespace
