' Loads chart settings from numbered Blocks into shared fields, then checks and turns them into
' factor, label and header state, stopping with _errorMessage set when a check fails.
' CollectFixedIndices and the ParseLabelRule loops reuse the shared _rowIndex counter.
' ParseLabelRule reads Identifier, which ReadSettings or BuildLabelText fill, and marks terms in
' IsActive with Coordinate as the count. ConfigureRuler writes the report header, and
' ApplySegmentLabels resolves Positions for partnered terms.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

#Region "ReadSettings"
	Private Sub ReadSettings()

		' Upper bound 10 matches the ten factor rows loaded below.
		ReDim LevelCounts(10)
		ReDim Ends(10)
		ReDim IndexMap(10)
		ReDim GroupIds(10)
		_rowIndex = 1
		Do While _rowIndex <= 10
			' Row r reads block indices (r-1)*3+2 through r*3, so row 1 uses 2 to 3 and row 10
			' uses 29 to 30.
			ColumnWriter.LoadFactors(_factors, (_rowIndex - 1) * 3 + 2, _rowIndex * 3, _options.FactorCount, Blocks)
			_rowIndex = _rowIndex + 1
		Loop 

		' Each check returns early with _errorMessage set, so the later fields are not read.
		If Lag = 0 Then
			_errorMessage = Names(4)
			Return
		End If

		If _options.FactorCount < 1 Then
			_errorMessage = Names(6)
			Return
		End If

		' Stays True only if no factor from 1 to FactorCount has a nonzero Fixed.
		IsDirty = True

		For _rowIndex = 1 To _options.FactorCount
			If _factors(_rowIndex).Fixed <> 0 Then IsDirty = False
		Next 

		StartColumn = Blocks(131).ParagraphValues(0)
        ' A value of 0 gives a fixed string, and 1 to 4 put the digit before a suffix, for example
        ' 3 gives "3" plus the suffix. Any other value takes the text from block 132.
        Select Case StartColumn

            Case 0
                Identifier = StringTable.GetString(638103)

            Case 1 To 4
                Identifier = Format$(StartColumn) + StringTable.GetString(803592)
			Case Else
				Identifier = Blocks(132).ParagraphValues(0)
		End Select

		EndRow = Blocks(74).ParagraphValues(0)
        ' A block 74 value of 1 becomes 0, and every other value becomes 2.
        If EndRow = 1 Then
            EndRow = 0
        Else
            EndRow = 2
        End If
   
		EigenSolver.PopulateWorksheet(141, 140, 139, EndRow, 89, 10, 134, 82, 83, 84, 135, 136, 137, 138, 85, 86, 87, 88, 0, 0, Blocks, CellInfo)

		' Runs after PopulateWorksheet, so covariates override whatever display mode it set.
		If _options.CovariateCount > 0 Then CellInfo.DisplayMode = 0

		ScatterBuilder.VertAxisScaling = Blocks(128).ParagraphValues(0)
		Partitions = Blocks(77).ParagraphValues(0)
		Groups = Blocks(81).ParagraphValues(0)
		Revision = Blocks(93).ParagraphValues(0)
		Sampled = Blocks(78).ParagraphValues(0)
		Folds = Blocks(80).ParagraphValues(0)
		ScatterBuilder.ConnectPoints = Blocks(129).ParagraphValues(0)
		Buckets = Blocks(133).ParagraphValues(0)
		StartRow = CellWriter.GetCount()
		Grid = 1
		Tick = StartRow
        Tolerance = MathHelper.ReadDouble(Blocks(73).ParagraphValues(0))
		LegendText = Format$(Tolerance, StringTable.GetString(896363))

	End Sub
#End Region

#Region "CollectFixedIndices"
	''' <summary>
	''' Counts(1..3) records the indices of factors with Fixed = -1, and Iterations counts every
	''' such factor even past three.
	''' </summary>
	Private Sub CollectFixedIndices()

		Levels = _options.FactorCount + 1
		ReDim Counts(3)
		Iterations = 0
		For _rowIndex = 1 To _options.FactorCount

			If _factors(_rowIndex).Fixed = -1 Then
				Iterations = Iterations + 1
				If Iterations <= UBound(Counts) Then Counts(Iterations) = _rowIndex
			End If

		Next 
		
		' Fixed factors are rejected when covariates are present.
		If Iterations > 0 And _options.CovariateCount > 0 Then
			_errorMessage = Names(74)
			Return
		End If

		' At most two are allowed, so after the extra level is appended Iterations is at most 3
		' and fits Counts.
		If Iterations > 2 Then
			_errorMessage = Names(68)
			Return
		End If

		' Level FactorCount+1 is always marked fixed and appended. With FactorCount 4 and only
		' factor 2 fixed, this gives Counts(1)=2, Counts(2)=5 and Iterations 2.
		_factors(Levels).Fixed = -1
		Iterations = Iterations + 1
		Counts(Iterations) = Levels

	End Sub
#End Region

#Region "BuildLabelText"
	Private Sub BuildLabelText()

		Identifier = ""
		' Uses the [End] field as its counter and puts the separator only between labels, for
		' example A, B, C becomes A sep B sep C.
		For [End] = 1 To _options.TermCount
			Caption = LabelTable([End], 0)
			If [End] < _options.TermCount Then Caption = Caption + StringTable.GetString(433444)
			Identifier = Identifier + Caption
		Next 
		
	End Sub
#End Region

#Region "ParseLabelRule"
	Private Sub ParseLabelRule()

		Coordinate = 0
		ValueFormatter.TrimText(Identifier, StringTable.GetString(50054))
		Identifier = UCase(Identifier)
		NameLength = Len(Identifier)
		
		' An Identifier comparing less than or equal to the trim string is rejected.
		If Identifier <= StringTable.GetString(50054) Then
			_errorMessage = Names(69)
			Return
		End If

		ReDim IsActive(Repeats)
        Select Case Identifier

			' The same string as the StartColumn 0 case marks every term from 1 to Repeats active.
			Case StringTable.GetString(638103)
				
				For _rowIndex = 1 To Repeats
					IsActive(_rowIndex) = 1
				Next 
				
				Coordinate = Repeats
            Case StringTable.GetString(896376), StringTable.GetString(896385), StringTable.GetString(896394), StringTable.GetString(896403)
				' The leading character becomes a length limit. Labels without the marker string
				' pass at length up to Enabled, and labels with it pass at Enabled+2.
				Enabled = CInt(MathHelper.ToNumber(Mid$(Identifier, 1, 1)))

				For _rowIndex = 1 To _options.TermCount
					If InStr(LabelTable(_rowIndex, 0), StringTable.GetString(37189)) = 0 Then
						If Len(LabelTable(_rowIndex, 0)) <= Enabled Then
							IsActive(_rowIndex) = 1
							Coordinate = Coordinate + 1
						End If
					Else
						If Len(LabelTable(_rowIndex, 0)) <= Enabled + 2 Then
							IsActive(_rowIndex) = 1
							Coordinate = Coordinate + 1
						End If
					End If
				Next
				Coordinate = Coordinate + 1
				IsActive(Repeats) = 1
			Case Else
				CurrentLabel = ""
				Coordinate = 0
				' Splits Identifier on the separator, and the last character also ends a token.
				For _rowIndex = 1 To NameLength
					Subtitle = Mid$(Identifier, _rowIndex, 1)
					If Subtitle <> StringTable.GetString(433444) Then CurrentLabel = CurrentLabel + Subtitle
					If Subtitle = StringTable.GetString(433444) Or _rowIndex = NameLength Then
						For TermIndex = 1 To Repeats
							If CurrentLabel = LabelTable(TermIndex, 0) Then
								IsActive(TermIndex) = 1
								' Setting TermIndex past Repeats ends the search, leaving it at
								' Repeats+11 after a match and Repeats+1 without one.
								TermIndex = Repeats + 10
								CurrentLabel = ""
								Coordinate = Coordinate + 1
							End If
						Next 
						' When no label matched, the token is reported between the two message
						' parts.
						If TermIndex < _options.TermCount + 4 Then
							_errorMessage = Names(70) + CurrentLabel + Names(71)
							Return
						End If
					End If
				Next 
				
				' The last term is always set active, without adding to Coordinate here.
				IsActive(Repeats) = 1
		End Select

		CurrentLabel = ""
		Subtitle = ""

	End Sub
#End Region

#Region "ConfigureRuler"
	''' <summary>
	''' Sets the title ruler, writes the section heading and two header rows with formatting toggled
	''' between them, then restores ruler 4 tab stops with formatting off.
	''' </summary>
	Private Sub ConfigureRuler()

		HeSettings.TitleRuler = _rulers(1)
		ReportPrinter.WriteTitleBlock(HeSettings)
		ReportPrinter.ApplyTabStops(_rulers(4), HeSettings)
		ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
		ReportPrinter.WriteSection(Names(8), Names(8), 0, HeSettings)
		ReportPrinter.AddSectionEntry(82, 8, Limit, Sections)
		ReportPrinter.ApplyFormatting(HeSettings, 1, 0)
		ReportPrinter.WriteRow(Names(20), 0, "", 0, Names(30), 0, Names(29), 0, Names(22), 0, HeSettings)
		ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
		ReportPrinter.WriteRow(Names(30), 0, Names(21), 0, Names(45), 0, Names(30), 0, Names(26), 0, HeSettings)
		ReportPrinter.ApplyTabStops(_rulers(4), HeSettings)
		ReportPrinter.ApplyFormatting(HeSettings, 0, 0)

	End Sub
#End Region

#Region "ApplySegmentLabels"
	Private Sub ApplySegmentLabels()

		' Entries for terms without Partners = 1 keep their ReDim default.
		ReDim Positions(Repeats)
		For _rowIndex = 1 To _options.TermCount
			If Partners(_rowIndex) = 1 Then TableBuilder.ResolveLabelIndex(_rowIndex, Repeats, Headers, LabelTable, Positions(_rowIndex), Footer)
		Next 
		
	End Sub
#End Region

End Class
End Namespace
