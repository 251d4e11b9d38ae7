' Builds the box-plot legend entries for the plot's connecting lines (between and within boxes,
' medians, means) and runs in one of three passes chosen by Task: 1 measures text and line sizes,
' 2 records each entry's layout in BP.Legend.Entry, and 3 draws titles, line samples, text and
' symbols. Each shown legend label TLab(n) is paired with the connecting line Ln(n) collected at
' the start. It yields one entry for the line, one entry per shown group, or one entry per shown
' group with a symbol. Passes 2 and 3 read widths, heights, line lengths, line widths and symbol
' radii that pass 1 stores on TLab and GLab, so pass 1 has to run before them. BP.Legend.EntryId,
' VertPosition, MaxBoxHeight, MaxTHeight and NumEntries carry over from call to call.
Imports DrawingTypes = Reporting.ScatterPlots
Namespace Reporting
	Partial Module BoxPlotRendering
		''' <summary>
		''' Task picks the pass (1 measure, 2 lay out, 3 draw). BP is passed ByRef, so the sizes and
		''' positions written to BP.Legend stay after the call. gr is used both for measuring and
		''' for drawing text.
		''' </summary>
		Public Sub DrawLegend(ByVal Task As Integer, ByRef BP As BoxPlotStructure, ByRef gr As Graphics)

			Dim TempClass1 As DrawingTypes.LineStructure
			Dim tb As DrawingTypes.TextLineStructure
			Dim TextHeight As Single
			Dim TitleText As DrawingTypes.TextLineStructure
			Dim SupTitleHeightSave As Single
			Dim SupTitleWidthSave As Single
			Dim TWidth As Single
			Dim VertSpacing As Single
			Dim GroupVertSpacing As Single
			Dim SymVertSpacing As Single
			Dim MeanHeight As Single
			Dim TrendLabelTop As Integer
			tb.Initialize()
			TitleText.Initialize()
			Dim EntryCount As Integer
			' Ln is filled from index 1 so that Ln(n) lines up with TLab(n). Slot 0 is never
			' assigned.
			Dim Ln(0) As DrawingTypes.LineType
			Dim LineCount As Integer
			Dim Line As DrawingTypes.LineType
			Dim LocOfBox As Integer
			Dim TempPercent As Single
			Dim LineLength As Single
			Dim SymbolLength As Integer
			Dim BoxHeight As Single
			Dim BoxHeight2 As Single
			Dim TextLeft As Single
			Dim TitleEntryWidth As Single
			Dim RangeWidth As Single
			Dim SymHorzPos As Integer
			Dim SymVertPos As Integer
			Dim SymbolVertStartPos As Integer
			Dim SymbolHorzStartPos As Integer
			Dim SymbolHorzEndPos As Integer
			Dim TextVertEntryStartPos As Integer
			Dim BoxPlotWhichSymbol As DrawingTypes.SymbolStructure
			Dim TrendLine As Single
			Dim SymCenterX As Single
			Dim SymCenterY As Single
			Dim SymHeight As Single
			Dim OutSymSize As Single
			Dim Percent As Single
			Dim HalfSym As Single
			Dim EntryHeight As Single
			Dim TextOverlap As Single


			' *********************************************
			' IN THIS CASE WE CALC THE LEGEND SIZE OR DRAW IT
			' *********************************************

			Select Case BP.NumFactors
				' A single-factor plot gives four lines: two box-side connectors, the median
				' connector and the means connector. Any other factor count adds the four
				' within-box connectors, for eight lines in all.
				Case 1
					ReDim Ln(4)
					Ln(1) = BP.Box.Side(0).ConnectBetween.Clone()
					Ln(2) = BP.Box.ConnectBetween50.Clone()
					Ln(3) = BP.Box.Side(1).ConnectBetween.Clone()
					Ln(4) = BP.Box.ConnectBetweenMeans.Clone()
				Case Else
					ReDim Ln(8)
					Ln(1) = BP.Box.Side(0).ConnectBetween.Clone()
					Ln(2) = BP.Box.ConnectBetween50.Clone()
					Ln(3) = BP.Box.Side(1).ConnectBetween.Clone()
					Ln(4) = BP.Box.Side(0).ConnectWithin.Clone()
					Ln(5) = BP.Box.ConnectWithin50.Clone()
					Ln(6) = BP.Box.Side(1).ConnectWithin.Clone()
					Ln(7) = BP.Box.ConnectBetweenMeans.Clone()
					Ln(8) = BP.Box.ConnectWithinMeans.Clone()
			End Select

			EntryCount = 0
			' LOOP THROUGH THE LINES
			For LineCount = 1 To BP.Legend.NumTLab
				EntryCount = 0
				' OK - CHECK IF IT IS ACTUALLY SHOWN
				If ((BP.Legend.TLab(LineCount).Show <> 0) _
							And (Ln(LineCount).Active <> 0)) Then
					' Line is a working copy for this label. Its Grp and Style.Width are set
					' further down before it is measured or drawn.
					Line = Ln(LineCount).Clone()

					' NOW ADD A LINE ENTRY FOR EACH BOX PLOT THAT WAS DEFINED

					' CHECK IF CUSTOM SUPER TITLE SIZE ETC.
					If (BP.Legend.TLab(LineCount).CustomTitle = 1) Then TitleText = BP.Legend.TLab(LineCount).Title.Clone()

					' ShowByGroups 0 gives a single entry for the line. 1 gives one entry for each
					' shown group, built in the branch further down.
					Select Case BP.Legend.TLab(LineCount).ShowByGroups

						Case 0
							'POSITION BY VARIABLE

							If Task = 1 Then _
								LegendDrawer.NewColumnLegend(EntryCount, BP.Legend.TLab(LineCount).NewColumn, BP.Legend)

							' NOW SET ITS COLOR AND TRANSPARENCY
							Select Case BP.Legend.TLabColorSource
								Case 0
									tb.Color = BP.Legend.TLab(1).TxT.Color
								Case 1
									' With TLabColorSource 1 the text takes the fill colour and
									' transparency of group 1's line style, so the label matches
									' its line.
									TempClass1 = LineStyles.GetLineInfoBoxPlotFP(1, Line.Line, BP.Box.Side(0).BoxFill)
									tb.Color = AxisDrawer.FillStructureToArgb(TempClass1.Fill)
									tb.Transparency = TempClass1.Transparency
							End Select

							' CHECK IF CUSTOM FONT AND LAYOUT
							If (BP.Legend.TLab(LineCount).CustomFont = 0) Then
								tb = BP.Legend.TLab(1).TxT.Clone()
								' TAKE OUT THE COLOR OF THE FONT
								Select Case BP.Legend.TLabColorSource
									Case 0
										tb.Color = BP.Legend.TLab(1).TxT.Color
									Case 1
										TempClass1 = LineStyles.GetLineInfoBoxPlotFP(1, Line.Line, BP.Box.Side(0).BoxFill)
										tb.Color = AxisDrawer.FillStructureToArgb(TempClass1.Fill)
										tb.Transparency = TempClass1.Transparency
								End Select
							Else
								tb = BP.Legend.TLab(LineCount).TxT.Clone()
							End If
							' Layout follows TLab(1) unless this label has its own layout. In both
							' cases it is applied to tb after the font and colour have been
							' chosen.
							If (BP.Legend.TLab(LineCount).CustomLayout = 0) Then _
								AxisDrawer.TxtLayout(BP.Legend.TLab(1).TxT, tb) _
								Else AxisDrawer.TxtLayout(BP.Legend.TLab(LineCount).TxT, tb)
							' The vertical alignment for the active layout type is set to 0 on
							' every entry, whatever the source text settings held.
							tb.VertAlign(tb.LayType) = 0

							' STARTING POSITION FOR THIS RECORD OF THE GROUP NAME STRING
							tb.Text = BP.Legend.TLab(LineCount).TxT.Text

							' EntryId goes up once per emitted entry in every pass. As long as the
							' same labels and groups are shown, pass 2 and pass 3 therefore arrive
							' at the same Entry slot that the earlier pass filled for that entry.
							BP.Legend.EntryId = BP.Legend.EntryId + 1
							'UPDATE ARRAY COUNTER
							'PUT THE ENTRY INTO THE ARRAY
							Select Case Task
								Case 1
									' NOW CALCULATE THE HEIGHT OF THE LINE
									BP.Legend.NumEntries = BP.Legend.NumEntries + 1
									If (BP.Legend.TLab(LineCount).CustomTitle = 1) Then
										' The title size is measured into TLab's TitleWidth and
										' TitleHeight, and passes 2 and 3 read it back from there.
										' Without a custom title both are zeroed, so no title
										' space is reserved.
										PlotMath.MeasureText(TitleText, BP.Legend.TLab(LineCount).TitleWidth, BP.Legend.TLab(LineCount).TitleHeight, gr)
									Else
										BP.Legend.TLab(LineCount).TitleWidth = 0
										BP.Legend.TLab(LineCount).TitleHeight = 0
									End If
									SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
									SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
									PlotMath.MeasureText(tb, BP.Legend.TLab(LineCount).TWidth, BP.Legend.TLab(LineCount).THeight, gr)
									' MaxTHeight keeps the tallest text measured so far across all
									' entries. Pass 3 uses it to nudge shorter text sideways.
									If (BP.Legend.TLab(LineCount).THeight > BP.Legend.MaxTHeight) Then _
									BP.Legend.MaxTHeight = BP.Legend.TLab(LineCount).THeight
									TWidth = BP.Legend.TLab(LineCount).TWidth
									TextHeight = BP.Legend.TLab(LineCount).THeight

									' The sample line length is TLab(0).Length unless this label
									' has a custom length.
									If (BP.Legend.TLab(LineCount).CustomLength = 0) Then _
									BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(0).Length Else _
									BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(LineCount).Length
									' Line width is chosen in three steps, each overriding the one
									' before: the line's group 0 style width, then TLab(0).Width
									' when TLabWidthSource is 1, then the label's own Width when
									' CustomWidth is 1. For example, widths of 2, 3 and 5 with
									' both switches on give 5.
									BP.Legend.TLab(LineCount).LineWidth = Line.Line.Group(0).Style.Width
									If BP.Legend.TLabWidthSource = 1 Then _
									BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(0).Width
									If (BP.Legend.TLab(LineCount).CustomWidth = 1) Then _
									BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(LineCount).Width
									' Grp 0 makes the single-entry sample use the line's group 0
									' style.
									Line.Line.Grp = 0

								Case 2
									TWidth = BP.Legend.TLab(LineCount).TWidth
									TextHeight = BP.Legend.TLab(LineCount).THeight
									SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
									SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
									' CInt rounds half to even, so a stored width of 2.5 becomes 2
									' and 3.5 becomes 4.
									Line.Line.Group(0).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth) 'Turn width to integer
								Case 3
									TWidth = BP.Legend.TLab(LineCount).TWidth
									TextHeight = BP.Legend.TLab(LineCount).THeight
									SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
									SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
									Line.Line.Grp = 0
							End Select

							'THE VERTICAL SPACING AS A SHRESHOLD PERCENT GOES HERE
							TempPercent = 1.2

							'NOW COMPUTE VERTICLE SPACING FOR THIS ENTRY

							Select Case BP.Legend.VertSpacingType
								Case 0
									Select Case Task
										Case 1
											' The line width is scaled by 1.2 before Max
											' combines it with the text height. For example, a
											' 5-pixel line counts as 6.
											VertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
										Case 2, 3
											VertSpacing = MathHelper.Max(BP.Legend.MaxBoxHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
									End Select
								Case 1
									VertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
							End Select

							' The entry array is created with 11 slots on first use.
							If (BP.Legend.Entry Is Nothing) Then
								ReDim BP.Legend.Entry(10)
							End If
							LocOfBox = BP.Legend.Entry.Count - 1

							' The array grows by Preserve whenever EntryId passes its last index.
							' For example, with 11 slots LocOfBox is 10; EntryId 11 then resizes
							' it to index 21, keeping the existing entries.
							If (LocOfBox < BP.Legend.EntryId) Then ReDim Preserve _
									BP.Legend.Entry(BP.Legend.EntryId + 10)

							'MOVE DOWN ONE LINE AND ACCOUNT FOR BORDERS
							Select Case Task
								Case 1
									' In pass 1 the entry stores only the extra space after it,
									' and only when the label asks for that space.
									If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
									BP.Legend.Entry(BP.Legend.EntryId).VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace
								Case 2
									LineLength = BP.Legend.TLab(LineCount).LineLength
									With BP.Legend.Entry(BP.Legend.EntryId)
										' Height briefly holds the starting VertPosition. After
										' the advance below it is replaced by the difference,
										' which is the entry's real height.
										.Height = BP.Legend.VertPosition
										.TitleHeight = SupTitleHeightSave
										.TitleWidth = SupTitleWidthSave
										.WidthText = TWidth
										.WidthSymbol = LineLength
										If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
										.VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace
									End With
								Case 3
									Line.Line.Group(0).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
									' TURN LINE WIDTH INTO INTEGER FOR GROUP ZERO

									If (BP.Legend.Orientation = 1) Then
										' In orientation 1 the row height comes from the entry's
										' MaxHeight. Otherwise it is this entry's own spacing.
										BoxHeight = BP.Legend.Entry(BP.Legend.EntryId).MaxHeight
									Else
										BoxHeight = VertSpacing
									End If

									' NOW DRAW THE BOX AND INFO

									SymbolLength = CInt(BP.Legend.Entry(BP.Legend.EntryId).WidthSymbol)

									' SymHorzPos is a vertical coordinate: the legend top plus
									' MarginInside(2), the legend title height, SpacingBefore and
									' the entry's Vert offset.
									SymHorzPos = BP.Legend.Top + BP.Legend.MarginInside(2) _
										+ BP.Legend.THeightTitle + BP.Legend.SpacingBefore + BP.Legend.Entry(BP.Legend.EntryId).Vert


									' IS THERE A SUPER TITLE ?
									If (BP.Legend.TLab(LineCount).CustomTitle = 1) Then
										TitleEntryWidth = BP.Legend.Entry(BP.Legend.EntryId).WidthEntry
										TextLeft = CSng(BP.Legend.Left + (BP.Legend.MarginInside(0))) _
											+ BP.Legend.Entry(BP.Legend.EntryId).HortSymbol
										' The super title spans the whole entry width and starts
										' at the entry's symbol column.
										AxisUtil.DrawTextInLegend(TitleText, TitleEntryWidth, SupTitleHeightSave, TextLeft, SymHorzPos, 1, gr)

										' INCREASE POSITION IF HORIZONTAL
										If (BP.Legend.Orientation = 0) Then SymHorzPos = CInt(SymHorzPos + SupTitleHeightSave)

									End If

									' INCREASE BY THE MAXIMUM SIZE OF THE GROUP TITLES
									If (BP.Legend.Orientation = 1) Then
										' In orientation 1 every entry is pushed down by
										' MaxTitleHeight, so entries sharing a row stay level
										' whether or not they have a title.
										SymHorzPos = SymHorzPos + BP.Legend.Entry(BP.Legend.EntryId).MaxTitleHeight
									End If

									' The line sits at half the row height. For example, a top of
									' 100 and BoxHeight 18 give y = 109.
									SymVertPos = CInt(SymHorzPos + (BoxHeight / 2))
									' CENTER IT VERTICALLY
									SymbolVertStartPos = SymVertPos
									SymbolHorzStartPos = CInt(CSng(BP.Legend.Left + BP.Legend.MarginInside(0)) _
										+ BP.Legend.Entry(BP.Legend.EntryId).HortSymbol)


									' CORRECT THE SYMHORZPOS TO CENTER IT
									SymbolHorzStartPos = CInt(SymbolHorzStartPos _
										+ ((BP.Legend.Entry(BP.Legend.EntryId).SymbolSpace) - SymbolLength) / 2)
									SymbolHorzEndPos = SymbolHorzStartPos + SymbolLength

									' The start and end points share the same y, so the sample is
									' a horizontal stretch of the line in its own style.
									LineStyles.DrawConnectSub(0, SymbolHorzStartPos, SymVertPos, SymbolHorzEndPos, SymbolVertStartPos _
										, Line.Line, gr)

									' PUT THE TEXT ENTRY NEXT TO THE BOX
									TextLeft = CSng(BP.Legend.Left + (BP.Legend.MarginInside(0))) _
										+ BP.Legend.Entry(BP.Legend.EntryId).HortText

									' CENTER THE TEXT VERTICALLY
									If (TextHeight < BP.Legend.MaxTHeight) Then
										RangeWidth = Math.Abs(BP.Legend.MaxTHeight - TextHeight)
										TextLeft = TextLeft + (RangeWidth * 0.15)
									End If
									' The text top is placed so the text is centred in the row.
									' For example, BoxHeight 18 and TextHeight 14 give an offset
									' of 2. Math.Abs keeps the offset positive even when the text
									' is taller than the row.
									TextVertEntryStartPos = CInt(SymHorzPos + Math.Abs(BoxHeight - TextHeight) / 2)
									AxisUtil.DrawTextInLegend(tb, TWidth, VertSpacing, TextLeft, TextVertEntryStartPos, 1, gr)

							End Select

							' The running position moves by this row's spacing while measuring. In
							' passes 2 and 3 with type 0 it moves by MaxBoxHeight, which gives
							' equal row pitch.
							Select Case BP.Legend.VertSpacingType
								Case 0
									Select Case Task
										Case 1
											BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + VertSpacing)
										Case 2, 3
											BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + BP.Legend.MaxBoxHeight)
									End Select
								Case 1
									BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + VertSpacing)
							End Select

							'ADD THE SPACING AFTER AND BEFORE
							BP.Legend.VertPosition = BP.Legend.VertPosition + (BP.Legend.SpacingBefore + BP.Legend.SpacingAfter)

							'ADD THE VERTICAL SPACING BEFORE DEPENDING ON THE ORIENTATION AND MODE
							If (BP.Legend.Orientation = 0) Then ' VERTICAL
								If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
								BP.Legend.VertPosition = BP.Legend.VertPosition + BP.Legend.TLab(LineCount).VerticalSpace
							End If

							Select Case Task
								Case 1
									' MaxBoxHeight only grows. In pass 2 it rises further only
									' when 1.2 × line width exceeds the value already found.
									If (VertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = VertSpacing
								Case 2
									If (VertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = VertSpacing
									' For example, if the entry started at 40 with spacing 18,
									' SpacingBefore 2 and SpacingAfter 3, VertPosition becomes 63
									' and Height becomes 23.
									BP.Legend.Entry(BP.Legend.EntryId).Height = BP.Legend.VertPosition - BP.Legend.Entry(BP.Legend.EntryId).Height
								Case 3
							End Select

						Case 1 'POSITION BY GROUP/STRATUM
							' *******************************************************
							' NOW HANDLE THE CASE OF A BOX PARTITIONED BY STRATUM OR STRATUM CATEGORY
							' *******************************************************

							' NOW FIND THE LAST ENABLED GROUP
							Dim LastOne As Integer = 0
							' LastOne is the highest-numbered shown group, or 0 if none is shown.
							' The label's extra vertical space is applied only after that group's
							' entry.
							For groupCounter As Integer = 1 To BP.PD.NumGroups
								If (BP.Legend.GLab(groupCounter).Show <> 0) Then LastOne = groupCounter
							Next

							Dim FirstOne As Integer = 0
							' FirstOne is the lowest-numbered shown group. Only its entry
							' measures, reserves and draws the super title; every other group gets
							' zero title size.
							For groupCounter As Integer = 1 To BP.PD.NumGroups
								If (BP.Legend.GLab(groupCounter).Show <> 0) Then
									FirstOne = groupCounter
									' THIS IS THE FIRST ONE
									Exit For
								End If
							Next groupCounter

							' ShowSymbols 0 gives a line sample per group. 1 adds each group's
							' symbol on top of its line.
							Select Case BP.Legend.TLab(LineCount).ShowSymbols
								Case 0

									EntryCount = 0 ' INITIALIZE

									For groupCounter As Integer = 1 To BP.PD.NumGroups

										If (BP.Legend.GLab(groupCounter).Show <> 0) Then

											If Task = 1 Then
												LegendDrawer.NewColumnLegend(EntryCount, BP.Legend.TLab(LineCount).NewColumn, BP.Legend)
											End If

											' Grp selects which group's style the sample line is
											' measured and drawn with.
											Line.Line.Grp = groupCounter
											' DETERMINE WHICH COLOR

											If (BP.Legend.TLab(LineCount).CustomFont = 0) Then ' OK TO USE DEFAULTS
												tb = BP.Legend.TLab(1).TxT.Clone()
												' TAKE OUT THE COLOR OF THE FONT
												Select Case BP.Legend.TLabColorSource
													Case 0
														tb.Color = BP.Legend.TLab(1).TxT.Color
													Case 1 ' PER THE TRACE
														' Colour taken from the line uses this group's
														' style, so each group's text matches its own line.
														TempClass1 = LineStyles.GetLineInfoBoxPlotFP(groupCounter, Line.Line, BP.Box.Side(0).BoxFill)
														tb.Color = AxisDrawer.FillStructureToArgb(TempClass1.Fill)
														tb.Transparency = TempClass1.Transparency
												End Select
											Else
												tb = BP.Legend.TLab(LineCount).TxT.Clone()
											End If

											If (BP.Legend.TLab(LineCount).CustomLayout = 0) Then _
											AxisDrawer.TxtLayout(BP.Legend.TLab(1).TxT, tb) _
											Else _
											AxisDrawer.TxtLayout(BP.Legend.TLab(LineCount).TxT, tb)
											tb.VertAlign(tb.LayType) = 0

											' BRING IN LEGEND TEXT

											Select Case BP.Legend.TLab(LineCount).LabelOrder
												Case 0
													tb.Text = BP.Legend.GLab(groupCounter).TxT.Text _
														+ BP.Legend.TLab(LineCount).CombiningText _
														+ BP.Legend.TLab(LineCount).TxT.Text
												Case 1
													tb.Text = BP.Legend.TLab(LineCount).TxT.Text _
														+ BP.Legend.TLab(LineCount).CombiningText _
														+ BP.Legend.GLab(groupCounter).TxT.Text
												Case 2
													tb.Text = BP.Legend.GLab(groupCounter).TxT.Text
												Case 3
													tb.Text = BP.Legend.TLab(LineCount).TxT.Text
											End Select

											' STARTING POSITION FOR THIS RECORD OF THE GROUP NAME STRING
											BP.Legend.EntryId = BP.Legend.EntryId + 1
											If (BP.Legend.Entry Is Nothing) Then
												ReDim BP.Legend.Entry(10)
											End If
											LocOfBox = BP.Legend.Entry.Count - 1
											If (LocOfBox < BP.Legend.EntryId) Then ReDim Preserve _
													BP.Legend.Entry(BP.Legend.EntryId + 10)

											'UPDATE ARRAY COUNTER

											'PUT THE ENTRY INTO THE ARRAY
											Select Case Task
												Case 1

													' NOW CALCULATE THE HEIGHT OF THE LINE
													BP.Legend.NumEntries = BP.Legend.NumEntries + 1
													' The title is measured again for every group, but
													' only the first shown group keeps its size.
													If (BP.Legend.TLab(LineCount).CustomTitle = 1) Then
														PlotMath.MeasureText(TitleText, BP.Legend.TLab(LineCount).TitleWidth, BP.Legend.TLab(LineCount).TitleHeight, gr)
													Else
														BP.Legend.TLab(LineCount).TitleWidth = 0
														BP.Legend.TLab(LineCount).TitleHeight = 0
													End If
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
													' TWidth and THeight on TLab are overwritten by each
													' group, so afterwards they hold the last group's
													' size. For that reason passes 2 and 3 measure each
													' group's text again.
													PlotMath.MeasureText(tb, BP.Legend.TLab(LineCount).TWidth, BP.Legend.TLab(LineCount).THeight, gr)
													If (BP.Legend.TLab(LineCount).THeight > BP.Legend.MaxTHeight) Then _
													BP.Legend.MaxTHeight = BP.Legend.TLab(LineCount).THeight
													TWidth = BP.Legend.TLab(LineCount).TWidth
													TextHeight = BP.Legend.TLab(LineCount).THeight

													' ASSIGN DEFAULT WIDTHS AND COLOR TO TITLE AND THEN UPDATE WITH NEW INFO
													If (BP.Legend.TLab(LineCount).CustomLength = 0) Then _
													BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(0).Length Else _
													BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(LineCount).Length
													BP.Legend.TLab(LineCount).LineWidth = Line.Line.Group(0).Style.Width
													If BP.Legend.TLabWidthSource = 1 Then _
													BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(0).Width
													If (BP.Legend.TLab(LineCount).CustomWidth = 1) Then _
													BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(LineCount).Width

												Case 2
													' The text is measured afresh, since the combined
													' text differs per group and TLab holds only one
													' size.
													PlotMath.MeasureText(tb, TWidth, TextHeight, gr)
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
													' The group's own style width is set to the rounded
													' legend line width, because this group's style is
													' the one drawn.
													Line.Line.Group(groupCounter).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
												Case 3
													PlotMath.MeasureText(tb, TWidth, TextHeight, gr)
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
											End Select

											'THE VERTICAL SPACING AS A SHRESHOLD PERCENT GOES HERE
											TempPercent = 1.2

											'NOW COMPUTE VERTICLE SPACING FOR THIS ENTRY

											Select Case BP.Legend.VertSpacingType
												Case 0
													Select Case Task
														Case 1
															GroupVertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
														Case 2, 3
															GroupVertSpacing = MathHelper.Max(BP.Legend.MaxBoxHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
													End Select
												Case 1
													GroupVertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
											End Select

											'MOVE DOWN ONE LINE AND ACCOUNT FOR BORDERS
											Select Case Task
												Case 1
													' The label's extra space is stored only on the last
													' shown group's entry, so the gap falls after the
													' whole group block.
													If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
													If (groupCounter = LastOne) Then _
													BP.Legend.Entry(BP.Legend.EntryId).VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace

												Case 2
													LineLength = BP.Legend.TLab(LineCount).LineLength
													With BP.Legend.Entry(BP.Legend.EntryId)
														.Height = BP.Legend.VertPosition
														.TitleHeight = SupTitleHeightSave
														.TitleWidth = SupTitleWidthSave
														.WidthText = TWidth
														.WidthSymbol = LineLength

														If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
														If (groupCounter = LastOne) Then _
														.VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace

													End With

												Case 3

													' In the per-group branch the sample length comes
													' from the label's LineLength, not the entry's
													' WidthSymbol.
													SymbolLength = CInt(BP.Legend.TLab(LineCount).LineLength)
													' Both group 0 and the current group get the rounded
													' width, so the line is the same width whichever
													' group style is used.
													Line.Line.Group(0).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
													' TURN LINE WIDTH INTO INTEGER FOR GROUP ZERO
													Line.Line.Group(groupCounter).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
													' TURN LINE WIDTH INTO INTEGER

													If (BP.Legend.Orientation = 1) Then
														BoxHeight = BP.Legend.Entry(BP.Legend.EntryId).MaxHeight
													Else
														BoxHeight = GroupVertSpacing
													End If

													' NOW DRAW THE BOX AND INFO

													SymHorzPos = BP.Legend.Top + BP.Legend.MarginInside(2) _
														+ BP.Legend.THeightTitle + BP.Legend.SpacingBefore + BP.Legend.Entry(BP.Legend.EntryId).Vert

													' IS THERE A SUPER TITLE
													If (BP.Legend.TLab(LineCount).CustomTitle = 1 _
														AndAlso groupCounter = FirstOne) Then
														TitleEntryWidth = BP.Legend.Entry(BP.Legend.EntryId).WidthEntry
														TextLeft = CSng(BP.Legend.Left + (BP.Legend.MarginInside(0))) + BP.Legend.Entry(BP.Legend.EntryId).HortSymbol
														AxisUtil.DrawTextInLegend(TitleText, TitleEntryWidth, SupTitleHeightSave, TextLeft, SymHorzPos, 1, gr)

														' INCREASE POSITION IF HORIZONTAL
														If (BP.Legend.Orientation = 0) Then SymHorzPos = CInt(SymHorzPos + SupTitleHeightSave)

													End If

													' INCREASE BY THE MAXIMUM SIZE OF THE GROUP TITLES
													If (BP.Legend.Orientation = 1) Then
														SymHorzPos = SymHorzPos + BP.Legend.Entry(BP.Legend.EntryId).MaxTitleHeight
													End If

													' The line is centred in the row height chosen
													' above.
													SymVertPos = CInt(SymHorzPos + (BoxHeight / 2))
													' CENTER IT VERTICALLY
													SymbolVertStartPos = SymVertPos

													SymbolHorzStartPos = CInt(CSng(BP.Legend.Left + BP.Legend.MarginInside(0)) _
														+ BP.Legend.Entry(BP.Legend.EntryId).HortSymbol)

													' CORRECT THE SYMHORZPOS TO CENTER IT
													SymbolHorzStartPos = CInt(SymbolHorzStartPos + ((BP.Legend.Entry(BP.Legend.EntryId).SymbolSpace) - SymbolLength) / 2)
													SymbolHorzEndPos = SymbolHorzStartPos + SymbolLength

													LineStyles.DrawConnectSub(0, SymbolHorzStartPos, SymVertPos, SymbolHorzEndPos, SymbolVertStartPos _
														, Line.Line, gr)

													' PUT THE TEXT ENTRY NEXT TO THE BOX
													TextLeft = CSng(BP.Legend.Left + BP.Legend.MarginInside(0)) _
														+ BP.Legend.Entry(BP.Legend.EntryId).HortText

													If (TextHeight < BP.Legend.MaxTHeight) Then
														RangeWidth = Math.Abs(BP.Legend.MaxTHeight - TextHeight)
														TextLeft = TextLeft + (RangeWidth * 0.15)
													End If
													TextVertEntryStartPos = CInt(SymHorzPos + Math.Abs(BoxHeight - TextHeight) / 2)
													' Text for group rows is drawn with the group row
													' spacing as its height.
													AxisUtil.DrawTextInLegend(tb, TWidth, GroupVertSpacing, TextLeft, TextVertEntryStartPos, 1, gr)

											End Select

											Select Case BP.Legend.VertSpacingType
												Case 0
													Select Case Task
														Case 1
															BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + GroupVertSpacing)
														Case 2, 3
															BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + BP.Legend.MaxBoxHeight)
													End Select
												Case 1
													BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + GroupVertSpacing)
											End Select

											'ADD THE SPACING AFTER AND BEFORE
											BP.Legend.VertPosition = BP.Legend.VertPosition + (BP.Legend.SpacingBefore + BP.Legend.SpacingAfter)

											'ADD THE VERTICAL SPACING BEFORE DEPENDING ON THE ORIENTATION AND MODE
											If (BP.Legend.Orientation = 0) Then ' VERTICAL
												' Both conditions are evaluated. The extra gap is
												' added only after the last shown group in
												' orientation 0.
												If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0 _
													And groupCounter = LastOne) Then _
													BP.Legend.VertPosition = BP.Legend.VertPosition + BP.Legend.TLab(LineCount).VerticalSpace
											End If

											Select Case Task
												Case 1
													If (GroupVertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = GroupVertSpacing
												Case 2
													If (GroupVertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = GroupVertSpacing
													BP.Legend.Entry(BP.Legend.EntryId).Height = BP.Legend.VertPosition - BP.Legend.Entry(BP.Legend.EntryId).Height
												Case 3
											End Select
										End If

									Next

								' Each shown group gets a line sample with that group's
								' mild-outlier symbol drawn on it.
								Case 1
									' *******************************************************
									' NOW HANDLE THE CASE OF A BOX PLOT PARTITIONED BY STRATUM AND ONE LEGEND LINE PER PLOT
									' *******************************************************

									EntryCount = 0 ' INITIALIZE

									For groupCounter As Integer = 1 To BP.PD.NumGroups

										If (BP.Legend.GLab(groupCounter).Show <> 0) Then

											If Task = 1 Then _
												LegendDrawer.NewColumnLegend(EntryCount, BP.Legend.TLab(LineCount).NewColumn, BP.Legend)

											Line.Line.Grp = groupCounter
											' The symbol comes from the box's mild-outlier symbol
											' set for this group. It is fetched again in every
											' pass, so size changes must be stored on GLab to
											' survive between passes.
											BoxPlotWhichSymbol = LineStyles.GetSymInfoBoxPlot(groupCounter, BP.Box.Side(0).OutlierMildSymbols)

											' NOW SET ITS COLOR AND TRANSPARENCY
											If (BP.Legend.TLab(LineCount).CustomFont = 0) Then ' OK TO USE DEFAULTS
												' In this branch the default text settings and
												' layout come from TLab(0).
												tb = BP.Legend.TLab(0).TxT.Clone()
												Select Case BP.Legend.TLabColorSource
													Case 0
														tb.Color = BP.Legend.TLab(0).TxT.Color
													Case 1 ' PER THE TRACE
														' Colour from the trace uses the mild-outlier symbol
														' style for this group.
														TempClass1 = LineStyles.GetLineInfoBoxPlotFP(groupCounter, Line.Line, BP.Box.Side(0).OutlierMildSymbols)
														tb.Color = AxisDrawer.FillStructureToArgb(TempClass1.Fill)
														tb.Transparency = TempClass1.Transparency
												End Select
											Else
												tb = BP.Legend.TLab(LineCount).TxT.Clone()
											End If

											If (BP.Legend.TLab(LineCount).CustomLayout = 0) Then _
												AxisDrawer.TxtLayout(BP.Legend.TLab(0).TxT, tb) _
											Else _
											AxisDrawer.TxtLayout(BP.Legend.TLab(LineCount).TxT, tb)
											tb.VertAlign(tb.LayType) = 0

											Select Case BP.Legend.TLab(LineCount).LabelOrder
												Case 0
													tb.Text = BP.Legend.GLab(groupCounter).TxT.Text _
														+ BP.Legend.TLab(LineCount).CombiningText _
														+ BP.Legend.TLab(LineCount).TxT.Text
												Case 1
													tb.Text = BP.Legend.TLab(LineCount).TxT.Text _
														+ BP.Legend.TLab(LineCount).CombiningText _
														+ BP.Legend.GLab(groupCounter).TxT.Text
												Case 2
													tb.Text = BP.Legend.GLab(groupCounter).TxT.Text
												Case 3
													tb.Text = BP.Legend.TLab(LineCount).TxT.Text
											End Select

											BP.Legend.EntryId = BP.Legend.EntryId + 1
											If (BP.Legend.Entry Is Nothing) Then
												ReDim BP.Legend.Entry(10)
											End If
											LocOfBox = BP.Legend.Entry.Count - 1
											If (LocOfBox < BP.Legend.EntryId) Then ReDim Preserve _
													BP.Legend.Entry(BP.Legend.EntryId + 10)

											'UPDATE ARRAY COUNTER
											Select Case Task
												Case 1

													' NOW CALCULATE THE HEIGHT OF THE LINE
													BP.Legend.NumEntries = BP.Legend.NumEntries + 1
													If (BP.Legend.TLab(LineCount).CustomTitle = 1) Then
														PlotMath.MeasureText(TitleText, BP.Legend.TLab(LineCount).TitleWidth, BP.Legend.TLab(LineCount).TitleHeight, gr)
													Else
														BP.Legend.TLab(LineCount).TitleWidth = 0
														BP.Legend.TLab(LineCount).TitleHeight = 0
													End If
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
													PlotMath.MeasureText(tb, BP.Legend.TLab(LineCount).TWidth, BP.Legend.TLab(LineCount).THeight, gr)
													If (BP.Legend.TLab(LineCount).THeight > BP.Legend.MaxTHeight) Then _
													BP.Legend.MaxTHeight = BP.Legend.TLab(LineCount).THeight
													TWidth = BP.Legend.TLab(LineCount).TWidth
													TextHeight = BP.Legend.TLab(LineCount).THeight

													' ASSIGN DEFAULT WIDTHS AND COLOR TO TITLE AND THEN UPDATE WITH NEW INFO
													If (BP.Legend.TLab(LineCount).CustomLength = 0) Then _
													BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(0).Length Else _
													BP.Legend.TLab(LineCount).LineLength = BP.Legend.TLab(LineCount).Length
													BP.Legend.TLab(LineCount).LineWidth = Line.Line.Group(0).Style.Width
													If BP.Legend.TLabWidthSource = 1 Then _
													BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(0).Width
													If (BP.Legend.TLab(LineCount).CustomWidth = 1) Then _
													BP.Legend.TLab(LineCount).LineWidth = BP.Legend.TLab(LineCount).Width

													' SymbolSize is a percentage. For example, 80
													' becomes 0.8.
													OutSymSize = BP.Legend.GLab(0).SymbolSize * 0.01 ' CONVERT TO 0-1 FROM 0-100 PERCENT
													' A group without a custom size keeps factor 1. A
													' custom size of 50 gives 0.5.
													If (BP.Legend.GLab(groupCounter).CustomSize = 0) Then
														Percent = 1.0
													Else
														Percent = BP.Legend.GLab(groupCounter).SymbolSize * 0.01
													End If

													' For example, TextHeight 17 gives 17 / 3.4 = 5, and
													' with factors 0.8 and 0.5 the symbol height is 2.
													SymHeight = TextHeight / 3.4 * OutSymSize * Percent

													' HERE WE HAVE TO PUT IN SOME CASE STATEMENTS DEPENDING ON THE SYMBOL TYPE STYLE FOR EACH OF THE PLOTS
													Select Case BP.Legend.GLabSymDisplayType
														Case 0
															' Mode 0 scales the stored radius: radius 6 with
															' 0.8, 1 and PcntSize 50 gives 2.4. A nonpositive
															' PcntSize falls back to ReportSettings.TempSymSize
															' times the two factors. Mode 1 uses SymHeight.
															Select Case BP.Legend.GLabUseActualSymSize
																Case 0
																	' USE USER ADJUSTABLE SYMBOL SIZE
																	If (BoxPlotWhichSymbol.PcntSize > 0) Then
																		BoxPlotWhichSymbol.Radius = BoxPlotWhichSymbol.Radius * OutSymSize * Percent * BoxPlotWhichSymbol.PcntSize * 0.01
																	Else
																		BoxPlotWhichSymbol.Radius = ReportSettings.TempSymSize * OutSymSize * Percent
																	End If
																	' PcntSize is reset to 100 after the percentage has
																	' been folded into Radius.
																	BoxPlotWhichSymbol.PcntSize = 100
																Case 1
																	' USE SYMBOL HEIGHT
																	BoxPlotWhichSymbol.Radius = SymHeight
																	BoxPlotWhichSymbol.PcntSize = 100
															End Select
														Case 1
															BoxPlotWhichSymbol.Shape.Value = -4
															BoxPlotWhichSymbol.BorderWidth = 0
															BoxPlotWhichSymbol.Radius = SymHeight
															BoxPlotWhichSymbol.PcntSize = 100
														Case 2
															BoxPlotWhichSymbol.Shape.Value = -1
															BoxPlotWhichSymbol.BorderWidth = 0
															BoxPlotWhichSymbol.Radius = 0
															BoxPlotWhichSymbol.PcntSize = 100
													End Select

													' UPDATE THE GLAB VALUES FOR THE GROUPS
													BP.Legend.GLab(groupCounter).SymRadiusTrend = BoxPlotWhichSymbol.Radius

												Case 2
													PlotMath.MeasureText(tb, TWidth, TextHeight, gr)
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
													Line.Line.Group(groupCounter).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
													' Pass 2 reuses the radius from pass 1, so
													' MeanHeight below matches the measured value.
													BoxPlotWhichSymbol.Radius = BP.Legend.GLab(groupCounter).SymRadiusTrend
													BoxPlotWhichSymbol.PcntSize = 100
												Case 3
													PlotMath.MeasureText(tb, TWidth, TextHeight, gr)
													If (groupCounter = FirstOne) Then
														SupTitleHeightSave = BP.Legend.TLab(LineCount).TitleHeight
														SupTitleWidthSave = BP.Legend.TLab(LineCount).TitleWidth
													Else
														SupTitleHeightSave = 0
														SupTitleWidthSave = 0
													End If
													BoxPlotWhichSymbol.Radius = BP.Legend.GLab(groupCounter).SymRadiusTrend
													BoxPlotWhichSymbol.PcntSize = 100
													' HERE WE HAVE TO PUT IN SOME CASE STATEMENTS DEPENDING ON THE SYMBOL TYPE STYLE FOR EACH OF THE PLOTS
													Select Case BP.Legend.GLabSymDisplayType
														Case 1
															BoxPlotWhichSymbol.Shape.Value = -4
															BoxPlotWhichSymbol.BorderWidth = 0
														Case 2
															BoxPlotWhichSymbol.Shape.Value = -1
													End Select

											End Select

											'THE VERTICAL SPACING AS A SHRESHOLD PERCENT GOES HERE
											TempPercent = 1.2

											'NOW COMPUTE VERTICLE SPACING FOR THIS ENTRY

											Select Case BP.Legend.VertSpacingType
												Case 0
													Select Case Task
														Case 1
															' The symbol needs 2.8 times its radius in height.
															' For example, radius 5 gives 14, which beats text
															' height 12.
															SymVertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
															MeanHeight = MathHelper.Max(TextHeight, BoxPlotWhichSymbol.Radius * 2.8)
														Case 2, 3
															SymVertSpacing = MathHelper.Max(BP.Legend.MaxBoxHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
															MeanHeight = MathHelper.Max(TextHeight, BoxPlotWhichSymbol.Radius * 2.8)
													End Select
												Case 1
													SymVertSpacing = MathHelper.Max(TextHeight, BP.Legend.TLab(LineCount).LineWidth * TempPercent)
													MeanHeight = MathHelper.Max(TextHeight, BoxPlotWhichSymbol.Radius * 2.8)
											End Select

											' TrendLine is half the symbol-based height and
											' competes with the line length for the symbol column
											' width.
											TrendLine = MeanHeight * 0.5

											'MOVE DOWN ONE LINE AND ACCOUNT FOR BORDERS
											Select Case Task
												Case 1

													LineLength = BP.Legend.TLab(LineCount).LineLength
													' For example, LineLength 30 and TrendLine 7 give a
													' width of 30, so the column fits whichever of the
													' line and symbol is larger.
													HalfSym = MathHelper.Max(LineLength, TrendLine)

													If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
													If (groupCounter = LastOne) Then _
													BP.Legend.Entry(BP.Legend.EntryId).VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace

												Case 2

													LineLength = BP.Legend.TLab(LineCount).LineLength

													HalfSym = MathHelper.Max(LineLength, TrendLine)

													'STARTING POSITION FOR THIS RECORD OF THE GROUP NAME STRING

													With BP.Legend.Entry(BP.Legend.EntryId)
														.Height = BP.Legend.VertPosition
														.TitleHeight = SupTitleHeightSave
														.TitleWidth = SupTitleWidthSave
														.WidthText = TWidth
														' The symbol column width stored for this entry is
														' that larger value, not just the line length.
														.WidthSymbol = HalfSym
														If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0) Then _
														If (groupCounter = LastOne) Then _
														.VerticalSpace = BP.Legend.TLab(LineCount).VerticalSpace
													End With

												Case 3
													Line.Line.Group(groupCounter).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
													' TURN LINE WIDTH INTO INTEGER FOR Group
													Line.Line.Group(0).Style.Width = CInt(BP.Legend.TLab(LineCount).LineWidth)
													' TURN LINE WIDTH INTO INTEGER FOR Group 0

													LineLength = BP.Legend.TLab(LineCount).LineLength
													' EntryHeight is the larger of the line-based and
													' symbol-based heights, and text is centred against
													' it below.
													EntryHeight = MathHelper.Max(SymVertSpacing, MeanHeight)

													If (BP.Legend.Orientation = 1) Then
														' Orientation 1 takes the shared row height.
														' Otherwise the symbol-based height is used.
														BoxHeight2 = BP.Legend.Entry(BP.Legend.EntryId).MaxHeight
													Else
														BoxHeight2 = MeanHeight
													End If

													' DRAW THE SUPER TITLE

													SymHorzPos = BP.Legend.Top + BP.Legend.MarginInside(2) + BP.Legend.SpacingBefore _
														+ BP.Legend.THeightTitle + BP.Legend.Entry(BP.Legend.EntryId).Vert
													If (BP.Legend.TLab(LineCount).CustomTitle = 1 _
														AndAlso groupCounter = FirstOne) Then

														TitleEntryWidth = BP.Legend.Entry(BP.Legend.EntryId).WidthEntry
														TextLeft = CSng(BP.Legend.Left + (BP.Legend.MarginInside(0))) _
															+ BP.Legend.Entry(BP.Legend.EntryId).HortSymbol
														AxisUtil.DrawTextInLegend(TitleText, TitleEntryWidth, SupTitleHeightSave, TextLeft, SymHorzPos, 1, gr)

														' INCREASE POSITION IF HORIZONTAL
														If (BP.Legend.Orientation = 0) Then SymHorzPos = CInt(SymHorzPos + SupTitleHeightSave)

													End If

													' INCREASE BY THE MAXIMUM SIZE OF THE GROUP TITLES
													If (BP.Legend.Orientation = 1) Then
														SymHorzPos = SymHorzPos + BP.Legend.Entry(BP.Legend.EntryId).MaxTitleHeight
													End If

													Select Case BP.Legend.VertSpacingType
														Case 1
															' Dividing by 2.1 rather than 2 places the line
															' slightly above the middle. For example, height 21
															' gives 10. With type 0 the larger of the line
															' spacing and the row height is used.
															TrendLabelTop = CInt(BoxHeight2 / 2.1)
														Case 0
															TrendLabelTop = CInt(MathHelper.Max(SymVertSpacing, BoxHeight2) / 2.1)
													End Select

													' USE CONNECT SUB TO DRAW THE LINE
													SymVertPos = SymHorzPos + TrendLabelTop
													SymbolVertStartPos = SymVertPos

													SymbolHorzStartPos = CInt(CSng(BP.Legend.Left + BP.Legend.MarginInside(0)) _
														+ BP.Legend.Entry(BP.Legend.EntryId).HortSymbol)

													' The line is centred in the symbol column. CInt
													' rounds any fractional offset to whole pixels.
													SymbolHorzStartPos = CInt(SymbolHorzStartPos + ((BP.Legend.Entry(BP.Legend.EntryId).SymbolSpace) - LineLength) / 2)
													SymbolHorzEndPos = CInt(SymbolHorzStartPos + LineLength)


													LineStyles.DrawConnectSub(0, SymbolHorzStartPos, SymVertPos, SymbolHorzEndPos, SymbolVertStartPos _
														, Line.Line, gr) ' THIS DOES THE DRAWING

													' PUT THE TEXT ENTRY NEXT TO THE BOX

													TextLeft = CSng(BP.Legend.Left + (BP.Legend.MarginInside(0))) _
														+ BP.Legend.Entry(BP.Legend.EntryId).HortText

													If (TextHeight < BP.Legend.MaxTHeight) Then
														RangeWidth = Math.Abs(BP.Legend.MaxTHeight - TextHeight)
														TextLeft = TextLeft + (RangeWidth * 0.15)
													End If

													' The text is first centred against BoxHeight2.
													TextVertEntryStartPos = CInt(SymHorzPos + Math.Abs(BoxHeight2 - TextHeight) / 2)
													' Then it is moved down by half the amount the entry
													' height exceeds the text. For example, EntryHeight
													' 18 and TextHeight 12 add 3.
													If (TextHeight < EntryHeight) Then
														TextOverlap = Math.Abs(EntryHeight - TextHeight)
														TextVertEntryStartPos = CInt(TextVertEntryStartPos + TextOverlap * 0.5)
													End If

													' DRAW TEXT CENTERED VERTICALLY WITHIN THE SYMBOL BOX WITH VERTICLE SPACING ADDED
													' TO CENTER IT WITHIN EACH OTHER
													AxisUtil.DrawTextInLegend(tb, TWidth, SymVertSpacing, TextLeft, TextVertEntryStartPos, 1, gr)

													' DRAW THE SYMBOL CENTERED ON THE LINE
													SymCenterX = CSng(BP.Legend.Left + BP.Legend.MarginInside(0)) + BP.Legend.Entry(BP.Legend.EntryId).HortSymbol _
														+ BP.Legend.Entry(BP.Legend.EntryId).SymbolSpace / 2
													SymCenterY = SymVertPos
													' The symbol is drawn after the line and the text,
													' so it paints over the middle of the line.
													LineStyles.DrawSymbolBoxPlot(BoxPlotWhichSymbol, SymCenterX, SymCenterY, gr)

											End Select


											Select Case BP.Legend.VertSpacingType
												Case 0
													Select Case Task
														Case 1
															' While measuring, and always with type 1, the row
															' advances by the larger of line spacing and symbol
															' height. Type 0 in passes 2 and 3 uses
															' MaxBoxHeight.
															BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + MathHelper.Max(SymVertSpacing, MeanHeight))
														Case 2, 3
															BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + BP.Legend.MaxBoxHeight)
													End Select
												Case 1
													BP.Legend.VertPosition = CInt(BP.Legend.VertPosition + MathHelper.Max(SymVertSpacing, MeanHeight))
											End Select


											'ADD THE SPACING AFTER AND BEFORE
											BP.Legend.VertPosition = BP.Legend.VertPosition + (BP.Legend.SpacingBefore + BP.Legend.SpacingAfter)

											'ADD THE VERTICAL SPACING BEFORE DEPENDING ON THE ORIENTATION AND MODE
											If (BP.Legend.Orientation = 0) Then
												' The label's extra gap follows only the last shown
												' group, in orientation 0.
												If (BP.Legend.TLab(LineCount).ShowVertSpace <> 0 _
													And groupCounter = LastOne) Then _
													BP.Legend.VertPosition = BP.Legend.VertPosition + BP.Legend.TLab(LineCount).VerticalSpace
											End If

											Select Case Task
												Case 3
												Case 1
													' MaxBoxHeight takes both the line spacing and the
													' symbol height, so uniform rows are tall enough for
													' the symbols.
													If (SymVertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = SymVertSpacing
													If (MeanHeight > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = MeanHeight
												Case 2
													If (SymVertSpacing > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = SymVertSpacing
													If (MeanHeight > BP.Legend.MaxBoxHeight) Then BP.Legend.MaxBoxHeight = MeanHeight
													' The entry's height becomes the distance the
													' running position moved for it, including the
													' spacing before and after and any extra gap.
													BP.Legend.Entry(BP.Legend.EntryId).Height = BP.Legend.VertPosition - BP.Legend.Entry(BP.Legend.EntryId).Height
											End Select

										End If
									Next

							End Select

					End Select
				End If
			Next ' OF LOOP THROUGH LINES

		End Sub 'DrawLegend


	End Module
End Namespace
