' Builds the processing-settings section of a report in two passes. The first pass walks the
' visible control definitions in sorted order and collects label/value rows for each tab page,
' each typed as a plain setting, a heading, a blank separator or a table grid. The second pass
' writes those rows through ReportPrinter, estimating how many lines each block needs and
' reopening a titled section when the page is nearly full. Text is measured with a Graphics from
' the editor host and the default report font, so wrap widths and heading fill depend on rendered
' widths. ReportSettings.PageLayout and the He handle carry the output state between calls.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
    Inherits System.Windows.Forms.Form
	
	Friend Sub WriteProcSettingsReport(ByVal PageNum As Integer, ByRef He As ReportTypes.HeType)
		
		' Settings are saved before the flag test, so they are persisted even when the section is
		' not printed.
		AutoSaveProcSettings()
		If ReportSettings.PrintProcSettingsFlag = 0 Then
			Exit Sub
		End If
		
		Dim ColHeading As String
		Dim StringWidth As Single
		Dim HeaderBuffer As ReportTypes.TextBuffer
		Dim TextFont As System.Drawing.Font
		Dim ColMin, RowMin As Integer
		Dim PrintFlag As Boolean
		Dim mGraphics As System.Drawing.Graphics
		Dim ColMax As Integer
		Dim LastType As Enums._ButtonType
		Dim RowMax As Integer
		Dim ButtonLevel As Enums._ButtonType
		Dim MaxStringWidth As Single
		Dim CenterLeft As Double
		Dim CenterRight, NumCols, NumRows As Integer
		Dim TableGrid As ButtonMetrics.RecordState
		Dim ProcSettings As ReportTypes.ProcSettingsReportType
		Dim RowHeading As String
		Dim TitleRuler As ReportTypes.RulerType
		Dim L As Double
		Dim TitleCount As Integer
		Dim TempPrintString As String
		Dim SectionOpen As Integer
		Dim TempSettingValue As String = ""
		Dim UpdateFlag, PrintTitleFlag As Boolean
		Dim PanelNum, DataIndex As Integer
		Dim ListString, ItemString As String
		Dim ParEntryLength As Integer
		Dim TitleString() As String
		Dim SettingString() As String
		Dim NumTitleLines, NumValueLines As Integer
		Dim i, j, k As Integer
		Dim NoteString() As String
		Dim NumNoteLines, LineNum As Integer
		Dim RowCounter, ColCounter As Integer
		Dim ColList() As String
		Dim CellString(,) As Object
		Dim RowList() As String
		Dim r, c As Integer
		Dim StringSize As System.Drawing.SizeF
		
		SectionOpen = 0
		' Page arrays are used from index 1. ReDim makes indexes 0 to NumPages, and index 0 is
		' left unused.
		ProcSettings.NumPages = MathHelper.Max(_spacerTabIndex, NumTabs)
		ReDim ProcSettings.Page(ProcSettings.NumPages)
		He.FirstSectionTitle = 1
		
		' This Graphics is used only for MeasureString during collection. It is disposed, along
		' with the font, once the first pass ends.
		mGraphics = ReportSettings.EditorHost.CreateGraphics
		TextFont = New System.Drawing.Font(ReportSettings.DefaultFonts.Font.FontName, ReportSettings.DefaultFonts.Font.Size, System.Drawing.FontStyle.Regular)
		
		' CenterLeft is a pixel width taken from the page offset minus half an inch. CenterRight
		' starts as half of that width in pixels.
		CenterLeft = ProgressReporter.InchesToPixels(ReportPrinter.GetPageHeightOffset() - 0.5)
		CenterRight = CInt(ProgressReporter.InchesToPixels(ReportPrinter.GetPageHeightOffset() - 0.5) / 2)
		
		TempPrintString = ""
		Do 
			TempPrintString = TempPrintString & StringTable.GetString(341294)
			StringSize = mGraphics.MeasureString(TempPrintString, TextFont)
		Loop Until StringSize.Width >= CenterRight
		CenterRight = TempPrintString.Length
		
		For PanelNum = 1 To ProcSettings.NumPages
			With ProcSettings.Page(PanelNum)
				.Title = _tabCaptions(PanelNum)
				
				' The second string acts as a placeholder. Matches of the first pattern are
				' protected, then every match of the third pattern is removed, then the
				' placeholders become the third pattern.
				.Title = Replace(.Title, StringTable.GetString(199626), StringTable.GetString(249297))
				.Title = Replace(.Title, StringTable.GetString(199631), "")
				.Title = Replace(.Title, StringTable.GetString(249297), StringTable.GetString(199631))
				
				.Title = .Title & StringTable.GetString(341297)
				
				' The extra 100 slots leave room because one control can produce several rows,
				' such as wrapped lines or blank separators. Label, Value and Type are trimmed to
				' NumSettings after the page is built.
				ReDim .Label(_visibleFieldCount + 100)
				ReDim .Value(_visibleFieldCount + 100)
				ReDim .Type(_visibleFieldCount + 100)
				ReDim .ControlIndex(_visibleFieldCount + 100)
			End With
			
			For DataIndex = 1 To _visibleFieldCount
				' _sortedOrder gives a position in _visibleFieldIndexes, and that in turn gives
				' the ControlDefs index.
				With ControlDefs(_visibleFieldIndexes(_sortedOrder(DataIndex)))
					' PageIndex counts from zero while PanelNum counts from one. Only visible,
					' non-hidden controls with at least one field are listed.
					If .PageIndex = PanelNum - 1 AndAlso (.Visible = 1 And .Hidden = 0 And .FieldCount > 0) Then
						' Kinds(1) decides how the value text is obtained. UpdateFlag decides
						' whether any row is added for this control.
						Select Case .Kinds(1)
							Case 0
								UpdateFlag = True
								TempSettingValue = CStr(CType(Combobox1(_visibleFieldIndexes(_sortedOrder(DataIndex))), System.Windows.Forms.ComboBox).SelectedItem)
							Case 2, 5
								UpdateFlag = True
								TempSettingValue = CStr(.Values(0))
								If TempSettingValue = "" Then
									TempSettingValue = StringTable.GetString(341306)
								End If
							Case 1, 4, 7
								UpdateFlag = True
								TempSettingValue = CStr(.Values(0))
								If TempSettingValue = "" Then
									TempSettingValue = StringTable.GetString(341306)
								End If
							Case 3
								UpdateFlag = True
								' A value of 1 selects the first string. Any other value selects
								' the second.
								TempSettingValue = If(.Values(0) = 1, StringTable.GetString(341340), StringTable.GetString(341321))
							Case 12
								UpdateFlag = True
								TempSettingValue = ""
								' The heading text goes into HeaderBuffer. The level comes from
								' which marker the description contains, and a description with
								' neither marker produces no row.
								SeriesBuilder.ParseHeaderInfo(ControlDefs(_visibleFieldIndexes(_sortedOrder(DataIndex))), HeaderBuffer)
								
								If InStr(.Description, StringTable.GetString(336934)) <> 0 Then
									ButtonLevel = Enums._ButtonType.HeadingPanel_36
								ElseIf InStr(.Description, StringTable.GetString(336927)) <> 0 Then 
									ButtonLevel = Enums._ButtonType.SubHeadingPanel_26
								Else
									UpdateFlag = False
								End If
							Case 16
								' This kind adds a row only when its value is 1, and it reports
								' the description as the value.
								If .Values(0) = 1 Then
									UpdateFlag = True
									TempSettingValue = .Description
								Else
									UpdateFlag = False
								End If
							Case 18
								UpdateFlag = True
								TempSettingValue = CStr(.Values(0))
							Case 19
								UpdateFlag = True
								' The stored number is an OLE Automation date. CStr formats it
								' using the current culture.
								TempSettingValue = CStr(DateTime.FromOADate(CDbl(.Values(0))))
							Case 20
								UpdateFlag = True
								'Get the checked items in one string
								ListString = ""
								For Each ItemString In CheckedListbox1(_visibleFieldIndexes(_sortedOrder(DataIndex))).CheckedItems
									ListString = ListString & ItemString & StringTable.GetString(191313)
								Next 
								If ListString <> "" Then
									' This runs only when at least one item was checked, so an
									' empty selection stays an empty string.
									ListString = Strings.Left(ListString, ListString.Length - 2)
								End If
								TempSettingValue = ListString
							Case Else
								UpdateFlag = False
						End Select
						
						' A row needs a caption, even for headings.
						If UpdateFlag And .Caption <> "" Then
							If .Kinds(1) = 12 Then
								' A type-28 separator goes before a heading only if the page
								' already has rows and the previous row was not a heading. Stacked
								' headings therefore stay adjacent.
								If ProcSettings.Page(PanelNum).NumSettings > 0 And LastType <> Enums._ButtonType.HeadingPanel_36 And LastType <> Enums._ButtonType.SubHeadingPanel_26 Then
									'Put in a blank line if there has already been a setting entry
									ProcSettings.Page(PanelNum).NumSettings += 1
									ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings) = ""
									ProcSettings.Page(PanelNum).Value(ProcSettings.Page(PanelNum).NumSettings) = ""
									ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings) = 28
								End If
								
								HeaderBuffer.Text = ProgressReporter.FitToWidth(HeaderBuffer.Text, CInt(CenterLeft))
								
								ParEntryLength = HeaderBuffer.Text.Length
								
								Select Case ButtonLevel
									Case Enums._ButtonType.HeadingPanel_36
										' The heading is wrapped in its level's prefix and suffix.
										' It is then padded with at least one fill piece until its
										' measured width reaches CenterLeft pixels.
										HeaderBuffer.Text = StringTable.GetString(341355) & HeaderBuffer.Text & StringTable.GetString(50054)
										Do
											HeaderBuffer.Text = HeaderBuffer.Text & StringTable.GetString(341362)
											StringSize = mGraphics.MeasureString(HeaderBuffer.Text, TextFont)
										Loop Until StringSize.Width >= CenterLeft
									Case Enums._ButtonType.SubHeadingPanel_26
										HeaderBuffer.Text = StringTable.GetString(341365) & HeaderBuffer.Text & StringTable.GetString(50054)
										Do
											HeaderBuffer.Text = HeaderBuffer.Text & StringTable.GetString(341372)
											StringSize = mGraphics.MeasureString(HeaderBuffer.Text, TextFont)
										Loop Until StringSize.Width >= CenterLeft
								End Select
								ProcSettings.Page(PanelNum).NumSettings += 1
								ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings) = HeaderBuffer.Text
								ProcSettings.Page(PanelNum).Value(ProcSettings.Page(PanelNum).NumSettings) = ""
								ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings) = ButtonLevel
							' Table controls keep their raw value string, to be parsed as a grid
							' later. They also keep their control index, which is used to look up
							' a cell range.
							ElseIf .Kinds(1) = 18 Then
								ProcSettings.Page(PanelNum).NumSettings += 1
								ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings) = .Caption
								ProcSettings.Page(PanelNum).Value(ProcSettings.Page(PanelNum).NumSettings) = TempSettingValue
								ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings) = 101
								ProcSettings.Page(PanelNum).ControlIndex(ProcSettings.Page(PanelNum).NumSettings) = _visibleFieldIndexes(_sortedOrder(DataIndex))
							Else
								ReDim TitleString(0)
								ReDim SettingString(0)
								
								' The length minus the trimmed length counts the caption's leading
								' and trailing spaces. The caption's wrap width is reduced by that
								' count, and each wrapped line gets the same number of spaces
								' back. For example, "   Rate" gives 7 - 4 = 3, so it wraps at
								' CenterRight - 3 and each line starts with 3 spaces.
								ValueFormatter.SplitString(CenterRight - (.Caption.Length - Trim(.Caption).Length), .Caption, NumTitleLines, TitleString)
								ValueFormatter.SplitString(CenterRight, TempSettingValue, NumValueLines, SettingString)
								
								' One row is made per line of whichever side wraps to more lines.
								' On the shorter side, the slot keeps the value it got from ReDim.
								For j = 1 To Math.Max(NumTitleLines, NumValueLines)
									ProcSettings.Page(PanelNum).NumSettings += 1
									If j <= NumTitleLines Then
										ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings) = Space(.Caption.Length - Trim(.Caption).Length) & TitleString(j)
									End If
									' MaxStringWidth tracks the widest label across all pages,
									' continuation rows included. It later sets the value tab
									' stop.
									StringSize = mGraphics.MeasureString(ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings), TextFont)
									StringWidth = StringSize.Width
									If StringWidth > MaxStringWidth Then
										MaxStringWidth = StringWidth
									End If
									If j <= NumValueLines Then
										TempSettingValue = Space(.Caption.Length - Trim(.Caption).Length) & SettingString(j)
										ProcSettings.Page(PanelNum).Value(ProcSettings.Page(PanelNum).NumSettings) = TempSettingValue
									End If
									ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings) = 0
								Next
							End If
							
							' For a wrapped setting, LastType becomes 0. The separator test above
							' uses it.
							LastType = ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings)
						End If
					End If
				End With
			Next DataIndex
			' The arrays are shrunk to indexes 0 to NumSettings. A page with no rows keeps only
			' index 0.
			ReDim Preserve ProcSettings.Page(PanelNum).Label(ProcSettings.Page(PanelNum).NumSettings)
			ReDim Preserve ProcSettings.Page(PanelNum).Value(ProcSettings.Page(PanelNum).NumSettings)
			ReDim Preserve ProcSettings.Page(PanelNum).Type(ProcSettings.Page(PanelNum).NumSettings)
		Next PanelNum
		TextFont.Dispose()
		mGraphics.Dispose()
		
		' With paging off, CurrentPage starts at 0, so the two-thirds fill tests below do not
		' trigger.
		If ReportSettings.PageLayout.PagingEnabled = 0 Then
			ReportSettings.PageLayout.CurrentPage = 0
		End If
		
		' A page break is forced before the section when more than two-thirds of the page is
		' already used.
		If ReportSettings.PageBreaksOn <> 0 AndAlso ReportSettings.PageLayout.CurrentPage > 0.666 * ReportSettings.PageLayout.PageLimit Then
			ReportSettings.PageLayout.PageBreakPending = -1
			ReportSettings.PageLayout.PageBreakFlag = -1
			ReportPrinter.InsertPageBreakIfNeeded(He)
		End If
		
		ReportPrinter.WriteSectionBreaks(He)
		
		PrintTitleFlag = False
		ColHeading = ""
		RowHeading = ""
		
		For PanelNum = 1 To ProcSettings.NumPages
			With ProcSettings.Page(PanelNum)
				' The single tab stop sits 0.55 inch past the widest label, so values line up in
				' one column on every page.
				L = ProgressReporter.PixelsToInches(CInt(MaxStringWidth)) + 0.55
				
				ReportPrinter.SetRulerSingleTabStop(TitleRuler, 2, 0.5, L, 0, 0)
				
				ReportPrinter.ApplyTabStops(TitleRuler, He)
				He.TitleRuler = TitleRuler
				
				PrintTitleFlag = True
				TitleCount = 0
				
				For i = 1 To .NumSettings
					' This estimates a heading block's lines: 1 for the heading, 1 more if the
					' page title is pending, and every following non-heading row until the next
					' heading. A subheading right after a heading also counts. For example,
					' heading, subheading, 3 settings, heading, with the title pending, gives 2 +
					' 1 + 3 = 6.
					If .Type(i) = Enums._ButtonType.HeadingPanel_36 Or .Type(i) = Enums._ButtonType.SubHeadingPanel_26 Then
						
						ReportSettings.PageLayout.OutputWidth = 1 + If(PrintTitleFlag, 1, 0)
						PrintFlag = False
						For j = i + 1 To .NumSettings
							If .Type(j) <> Enums._ButtonType.HeadingPanel_36 And .Type(j) <> Enums._ButtonType.SubHeadingPanel_26 Then
								ReportSettings.PageLayout.OutputWidth += 1
								PrintFlag = True
							ElseIf j = i + 1 And .Type(i) = Enums._ButtonType.HeadingPanel_36 And .Type(j) = Enums._ButtonType.SubHeadingPanel_26 Then
								ReportSettings.PageLayout.OutputWidth += 1
								PrintFlag = True
							ElseIf PrintFlag Then
								Exit For
							End If
						Next j
						
						' If the block would overflow a page that is already over two-thirds full,
						' the section header is written again before it.
						If ReportSettings.PageLayout.CurrentPage + ReportSettings.PageLayout.OutputWidth > ReportSettings.PageLayout.PageLimit And ReportSettings.PageLayout.CurrentPage / ReportSettings.PageLayout.PageLimit > 0.666 Then
							SectionOpen = 0
						End If
						
					ElseIf .Type(i) = 101 Then
						
						' The range defaults to the whole grid. The first ControlList entry that
						' matches this control replaces it.
						ButtonMetrics.LoadGridFromString(.Value(i), TableGrid, True)
						RowMin = 1
						RowMax = TableGrid.RowCount
						ColMin = 1
						ColMax = TableGrid.ColumnCount
						RowHeading = ""
						ColHeading = ""
						
						For k = 1 To ReportSettings.ControlList.Count
							If ReportSettings.ControlList.CellInfo(k).ControlIndex = .ControlIndex(i) Then
								RowMin = ReportSettings.ControlList.CellInfo(k).RowMin
								RowMax = ReportSettings.ControlList.CellInfo(k).RowMax
								ColMin = ReportSettings.ControlList.CellInfo(k).ColMin
								ColMax = ReportSettings.ControlList.CellInfo(k).ColMax
								RowHeading = ReportSettings.ControlList.CellInfo(k).RowHeading
								ColHeading = ReportSettings.ControlList.CellInfo(k).ColHeading
								Exit For
							End If
						Next
						
						NumRows = RowMax - RowMin + 1
						NumCols = ColMax - ColMin + 1
						' A table is estimated at three lines plus its rows.
						ReportSettings.PageLayout.OutputWidth = 3 + NumRows
						If ReportSettings.PageLayout.CurrentPage + ReportSettings.PageLayout.OutputWidth > ReportSettings.PageLayout.PageLimit And ReportSettings.PageLayout.CurrentPage / ReportSettings.PageLayout.PageLimit > 0.666 Then
							SectionOpen = 0
						End If
						
					ElseIf ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
						SectionOpen = 0
					End If
					
					' Reopening writes the title block and section header. The introductory text
					' is written only for the first row of the first page, when the output is not
					' appended. HeaderMode chooses which text.
					If SectionOpen = 0 Then
						ReportPrinter.WriteTitleBlock(He)
						ReportPrinter.ApplyFormatting(He, 1, 1)
						ReportPrinter.WriteSectionHeader(StringTable.GetString(341375), "", 0, He)
						If PanelNum = 1 And i = 1 And ReportSettings.HeaderMode = 0 And ReportSettings.DocumentInfo.IsAppended = 0 Then
							ReportPrinter.ApplyFormatting(He, 0, 0)
							ReportPrinter.WriteCells(StringTable.GetString(341424), 0, He)
						End If
						ReportPrinter.WriteBlankLine(He)
						SectionOpen = 1
						If PanelNum = 1 And i = 1 And ReportSettings.HeaderMode = 1 And ReportSettings.DocumentInfo.IsAppended = 0 Then
							ReportPrinter.ApplyFormatting(He, 1, 1)
							ReportPrinter.WriteCells(StringTable.GetString(341459), 0, He)
							ReportPrinter.ApplyFormatting(He, 0, 0)
							If ReportSettings.ShowDescription = 1 Then
								ReDim NoteString(0)
								' The description is wrapped at 100 characters per line.
								ValueFormatter.SplitString(100, ReportSettings.DescriptionText, NumNoteLines, NoteString)
								For LineNum = 1 To NumNoteLines
									ReportPrinter.WriteCells(NoteString(LineNum), 0, He)
								Next
							Else
								ReportPrinter.WriteCells(StringTable.GetString(341506), 0, He)
							End If
							ReportPrinter.WriteBlankLine(He)
						End If
						' This forces the page title to print again after a reopened section
						' header.
						PrintTitleFlag = True
					End If
					
					If PrintTitleFlag Then
						ReportPrinter.ApplyFormatting(He, 1, 1)
						' The first print of a page title is plain. Later reprints in the same
						' page get a suffix.
						ReportPrinter.WriteCells(.Title & If(TitleCount > 0, StringTable.GetString(341581), ""), 0, He)
						PrintTitleFlag = False
						TitleCount += 1
					End If
					
					ReportPrinter.ApplyFormatting(He, 0, 0)
					' A heading is printed only when the next row is a setting or a table, or when
					' a top-level heading is directly followed by a subheading. Empty headings and
					' a heading in the last row are dropped.
					If .Type(i) = Enums._ButtonType.HeadingPanel_36 Or .Type(i) = Enums._ButtonType.SubHeadingPanel_26 Then
						If i < .NumSettings Then
							If .Type(i + 1) <> 28 And .Type(i + 1) <> Enums._ButtonType.HeadingPanel_36 And .Type(i + 1) <> .Type(i) Then
								ReportPrinter.WriteCells(.Label(i), 0, He)
							End If
						End If
					ElseIf .Type(i) = 101 Then
						ReDim CellString(NumRows, NumCols)
						ReDim RowList(0)
						ReDim ColList(0)
						RowCounter = 0
						ColCounter = 0
						' Row labels come from the column left of the range, and column labels
						' from the row above it. For example, rows 2–4 and columns 3–5 take
						' RowList from column 2 and ColList from row 1, and fill a 3×3 CellString.
						' Indexes start at 1.
						If ColMin - 1 > 0 Then
							ReDim RowList(NumRows)
							For r = RowMin To RowMax
								RowCounter += 1
								RowList(RowCounter) = TableGrid.Labels(r, ColMin - 1)
							Next
						End If
						If RowMin - 1 > 0 Then
							ReDim ColList(NumCols)
							For c = ColMin To ColMax
								ColCounter += 1
								ColList(ColCounter) = TableGrid.Labels(RowMin - 1, c)
							Next
						End If
						RowCounter = 0
						ColCounter = 0
						For r = RowMin To RowMax
							RowCounter += 1
							ColCounter = 0
							For c = ColMin To ColMax
								ColCounter += 1
								CellString(RowCounter, ColCounter) = TableGrid.Labels(r, c)
							Next
						Next
						ReportPrinter.WriteBlankLine(He)
						' The table colour applies only while the matrix prints. Afterwards the
						' title ruler is applied again for the label/value rows that follow.
						He.Color = System.Drawing.Color.FromArgb(ReportSettings.TableColor)
						MatrixPrinter.PrintMatrixWithLabels(.Label(i), RowHeading, ColHeading, RowList, ColList, CellString, He)
						He.Color = Nothing
						ReportPrinter.ApplyTabStops(TitleRuler, He)
					Else
						' A plain setting is written as two cells, the label and then the value at
						' the tab stop.
						ReportPrinter.WriteCells(.Label(i), 0, .Value(i), 0, He)
					End If
					
				Next i
			End With
			
			' Pages are separated by a blank line, except after the last page, on a full page, or
			' when each table starts a new page.
			If PanelNum < ProcSettings.NumPages And ReportSettings.PageLayout.CurrentPage < ReportSettings.PageLayout.PageLimit And ReportSettings.PageLayout.NewPagePerTable = 0 Then
				ReportPrinter.WriteBlankLine(He)
			End If
			
		Next PanelNum
	End Sub
End Class
End Namespace
