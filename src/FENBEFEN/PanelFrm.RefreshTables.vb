' Renders a preview of a table layout on the form from the output spec that
' Reporting.AnalysisHelpers.ConfigureTableLayout returns. When the spec's Decimals is zero,
' RefreshTables fills caption labels 150 to 154 and a 6-by-6 grid of Label1 controls, 161 to 196,
' with placeholder titles and item names for the header, body, footer and summary parts. Grid
' cells are addressed as 161 + 6*row + column, so row headers are 167, 173, 179, 185 and 191 and
' body column headers are 162 to 166. After filling the grid, RefreshTables calls
' HideDataStatsWithoutFooter or HideDataStatsWithFooter, which blank cells beyond the row or
' column count and recentre the body caption, so they must run after the grid is filled. With a
' nonzero Decimals the grid is hidden and two labels show the spec's Labels text instead.
Namespace FENBEFEN
Partial Public NotInheritable Class PanelFrm
	Inherits System.Windows.Forms.Form
	
	
	Private Sub RefreshTables()
		
		If Not IsReady Then Exit Sub
		
		Dim tmp As Reporting.ClusterModel.OutputSpec
		
		' tmp is declared without a value, and every field read below comes from it after this
		' call.
		Reporting.AnalysisHelpers.ConfigureTableLayout(ProcIdNum, ControlDefs, tmp)
		
		Dim Col1, Col2, g1color, g2color As System.Drawing.Color
		
		Col1 = Drawing.Color.Purple
		Col2 = Drawing.Color.Green
		g1color = Drawing.Color.Blue
		g2color = Drawing.Color.DarkOrange
		
		' Purple marks data items and green marks statistic items throughout; the checkboxes fall
		' back to black when their axis location is NotUsed.
		Label1(75).ForeColor = Col1
		Label1(129).ForeColor = Col2
		Checkbox1(2).ForeColor = IIf(tmp.XAxisLocation <> Enums._ItemLoc.NotUsed, g1color, Drawing.Color.Black)
		Checkbox1(7).ForeColor = IIf(tmp.YAxisLocation <> Enums._ItemLoc.NotUsed, g2color, Drawing.Color.Black)
		
		Dim r(), Tstat(), g1(), g2(), NotSet() As String
		Dim coltitle, rowtitle, Tstatcoltitle As String
		Dim g1rowtitle, g2rowtitle, NotSetTitle As String
		Dim headTitle, bodyTitle, footTitle, dataandSstring As String
		Dim headItems(), bodyItems(), footItems(), firstcolstat() As String
		Dim headColor, bodyColor, footColor, firstcolstatcolor As System.Drawing.Color
		Dim i, j As Integer
		
		If tmp.Decimals = 0 Then
			
			Label1(117).Visible = True
			For j = 150 To 154
				Label1(j).Visible = True
			Next j
			
			For j = 161 To 196
				Label1(j).Visible = True
			Next j
			
			Tstatcoltitle = Reporting.StringTable.GetString(340278)
			
			' Each item array holds seven strings. With Width 1 there is a single unnumbered name;
			' otherwise names are numbered from 1 up to Width, capped at 7, and the other slots
			' stay Nothing. For example, Width 3 fills slots 0 to 2 with suffixes 1, 2 and 3.
			If tmp.Width = 1 Then
				Tstat = New String() {Reporting.StringTable.GetString(340297), "", "", "", "", "", ""}
			Else
				Tstat = New String(6) {}
				For i = 1 To Reporting.MathHelper.Min(tmp.Width, 7)
					Tstat(i - 1) = Reporting.StringTable.GetString(340320) & CStr(i)
				Next i
			End If
			coltitle = Reporting.StringTable.GetString(340341)
			
			' Rows builds r in the same way that Width builds Tstat.
			If tmp.Rows = 1 Then
				
				r = New String() {Reporting.StringTable.GetString(340358), "", "", "", "", "", ""}
			Else
				r = New String(6) {}
				For i = 1 To Reporting.MathHelper.Min(tmp.Rows, 7)
					r(i - 1) = Reporting.StringTable.GetString(340389) & CStr(i)
				Next i
			End If
			
			rowtitle = Reporting.StringTable.GetString(340408)
			
			g1 = New String() {Reporting.StringTable.GetString(120110), Reporting.StringTable.GetString(120125), Reporting.StringTable.GetString(120140), Reporting.StringTable.GetString(120155), Reporting.StringTable.GetString(340441), Reporting.StringTable.GetString(340456), Reporting.StringTable.GetString(340471)}
			g1rowtitle = Reporting.StringTable.GetString(340486)
			
			g2 = New String() {Reporting.StringTable.GetString(340519), Reporting.StringTable.GetString(340534), Reporting.StringTable.GetString(340549), Reporting.StringTable.GetString(340564), Reporting.StringTable.GetString(340579), Reporting.StringTable.GetString(340594), Reporting.StringTable.GetString(340609)}
			g2rowtitle = Reporting.StringTable.GetString(340624)
			
			NotSetTitle = ""
			NotSet = New String() {"", "", "", "", "", "", ""}
			
			' Each grid part picks a title, an item array and a colour from its contents value. A
			' value that matches no Case leaves these variables Nothing, so indexing the items
			' later throws and lands in the Catch below.
			Select Case tmp.HeaderContents
				Case Enums._TableContents.Data
					headTitle = coltitle
					headItems = r
					headColor = Col1
				Case Enums._TableContents.Stats
					headTitle = Tstatcoltitle
					headItems = Tstat
					headColor = Col2
				Case Enums._TableContents.G1
					headTitle = rowtitle
					headItems = g1
					headColor = g1color
				Case Enums._TableContents.G2
					headTitle = g1rowtitle
					headItems = g2
					headColor = g2color
				Case Enums._TableContents.NotSet
					headTitle = NotSetTitle
					headItems = NotSet
					headColor = Drawing.Color.Black
			End Select
			Select Case tmp.BodyContents
				Case Enums._TableContents.Data
					bodyTitle = coltitle
					bodyItems = r
					bodyColor = Col1
				Case Enums._TableContents.Stats
					bodyTitle = Tstatcoltitle
					bodyItems = Tstat
					bodyColor = Col2
				Case Enums._TableContents.G1
					bodyTitle = rowtitle
					bodyItems = g1
					bodyColor = g1color
				Case Enums._TableContents.G2
					bodyTitle = g1rowtitle
					bodyItems = g2
					bodyColor = g2color
				Case Enums._TableContents.NotSet
					bodyTitle = NotSetTitle
					bodyItems = NotSet
					bodyColor = Drawing.Color.Black
			End Select
			' The footer uses its own title strings for Data, G1 and G2, distinct from the header
			' and body titles.
			Select Case tmp.FooterContents
				Case Enums._TableContents.Data
					footTitle = Reporting.StringTable.GetString(340341)
					footItems = r
					footColor = Col1
				Case Enums._TableContents.Stats
					footTitle = Tstatcoltitle
					footItems = Tstat
					footColor = Col2
				Case Enums._TableContents.G1
					footTitle = Reporting.StringTable.GetString(340651)
					footItems = g1
					footColor = g1color
				Case Enums._TableContents.G2
					footTitle = Reporting.StringTable.GetString(340674)
					footItems = g2
					footColor = g2color
				Case Enums._TableContents.NotSet
					footTitle = NotSetTitle
					footItems = NotSet
					footColor = Drawing.Color.Black
			End Select
			' The summary chooses firstcolstat, whose first entry names the summary item, together
			' with a qualifier string. For the data and stats cases, a NotSet header, or failing
			' that a NotSet body, takes a summary colour instead of black, because the summary
			' item is placed there later.
			Select Case tmp.SummaryContents
				Case Enums._TableContents.DataAndStats
					' The qualifier depends on which of Rows and Width equal 1. For example, Rows
					' 1 with Width 4 chooses string 340278, the same string as the stats column
					' title.
					If tmp.Rows = 1 And tmp.Width = 1 Then
						dataandSstring = ""
					ElseIf tmp.Rows = 1 Then
						dataandSstring = Reporting.StringTable.GetString(340278)
					ElseIf tmp.Width = 1 Then
						dataandSstring = Reporting.StringTable.GetString(340697)
					Else
						dataandSstring = Reporting.StringTable.GetString(340724)
					End If
					firstcolstat = Tstat
					firstcolstatcolor = Col1
					
					If tmp.HeaderContents = Enums._TableContents.NotSet Then
						headColor = Col2
					ElseIf tmp.BodyContents = Enums._TableContents.NotSet Then
						bodyColor = Col2
					End If
				Case Enums._TableContents.Data
					If tmp.Rows = 1 Then
						dataandSstring = ""
					Else
						dataandSstring = Reporting.StringTable.GetString(340358)
					End If
					' r is the same array object as any headItems, bodyItems or footItems chosen
					' for Data, so overwriting r(0) here also changes the first item of those
					' parts.
					r(0) = Reporting.StringTable.GetString(340358)
					
					firstcolstat = r
					firstcolstatcolor = Col1
					If tmp.HeaderContents = Enums._TableContents.NotSet Then
						headColor = Col1
					ElseIf tmp.BodyContents = Enums._TableContents.NotSet Then
						bodyColor = Col1
					End If
				Case Enums._TableContents.Stats
					If tmp.Width = 1 Then
						dataandSstring = ""
					Else
						dataandSstring = Reporting.StringTable.GetString(340297)
					End If
					firstcolstat = Tstat
					firstcolstatcolor = Col2
					If tmp.HeaderContents = Enums._TableContents.NotSet Then
						headColor = Col2
					ElseIf tmp.BodyContents = Enums._TableContents.NotSet Then
						bodyColor = Col2
					End If
				Case Enums._TableContents.G1
					dataandSstring = rowtitle
					firstcolstat = g1
					firstcolstatcolor = g1color
				Case Enums._TableContents.G2
					dataandSstring = g1rowtitle
					firstcolstat = g2
					firstcolstatcolor = g2color
				Case Enums._TableContents.NotSet
					dataandSstring = g2rowtitle
					firstcolstat = NotSet
					firstcolstatcolor = Drawing.Color.Black
			End Select
			' The final text joins a prefix, the first summary item and, when the qualifier is
			' nonempty, the qualifier wrapped in two further strings. DataAndStats shows both
			' Tstat(0) and r(0) and adds the prefix only when Rows or Width is 1. With NotSet,
			' dataandSstring keeps g2rowtitle unchanged.
			If tmp.SummaryContents <> Enums._TableContents.NotSet Then
				If tmp.SummaryContents = Enums._TableContents.DataAndStats Then
					dataandSstring = IIf(tmp.Rows = 1 Or tmp.Width = 1, Reporting.StringTable.GetString(340803), "") & Tstat(0) & Reporting.StringTable.GetString(325985) & r(0) & IIf((dataandSstring <> ""), Reporting.StringTable.GetString(340838) & dataandSstring & Reporting.StringTable.GetString(36888), "")
				Else
					dataandSstring = (Reporting.StringTable.GetString(340803) & firstcolstat(0) & (IIf((dataandSstring <> ""), Reporting.StringTable.GetString(340895) & dataandSstring & Reporting.StringTable.GetString(36888), "")))
				End If
			End If
			
			Try
				Label1(147).Text = ""
				Label1(148).Text = ""
				
				Label1(115).ForeColor = Drawing.Color.Black
				
				Label1(150).Text = dataandSstring
				Label1(150).ForeColor = firstcolstatcolor
				Label1(151).Text = ""
				Label1(154).Text = headTitle
				Label1(154).ForeColor = headColor
				
				' Labels 152 to 154 share one bold, underlined font built from the current font of
				' label 152.
				Label1(152).Font = New System.Drawing.Font(Label1(152).Font, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
				Label1(153).Font = Label1(152).Font
				Label1(154).Font = Label1(152).Font
				' Every data cell first gets a placeholder string and label 196's colour; cells
				' not overwritten below keep this filler unless a helper blanks them.
				For j = 168 To 196
					Label1(j).Text = Reporting.StringTable.GetString(340952)
					Label1(j).ForeColor = Label1(196).ForeColor
				Next j
				' Without a footer, body items fill row 0, columns 1 to 5, and header items fill
				' column 0, rows 1 to 5. Caption 152 is hidden while it moves and is shown again
				' at the end. G1 and G2 captions sit a quarter of their width left of label 164.
				If tmp.FooterContents = Enums._TableContents.NotSet Then
					
					Label1(152).Visible = False
					Label1(152).Text = bodyTitle
					Label1(152).ForeColor = bodyColor
					Label1(153).Text = ""
					Select Case tmp.BodyContents
						Case Enums._TableContents.G1, Enums._TableContents.G2
							Label1(152).Left = (Label1(164).Left - Label1(152).Width / 4)
						Case Else
							Label1(152).Left = Label1(164).Left
					End Select
					
					j = 0
					For i = 162 To 166
						Label1(i).Text = bodyItems(j)
						Label1(i).ForeColor = bodyColor
						j = j + 1
					Next i
					
					j = 0
					For i = 167 To 191 Step 6
						Label1(i).Text = headItems(j)
						Label1(i).ForeColor = headColor
						j = j + 1
					Next i
					
					' Legend location is paired with Rows and title location with Width, so each
					' trims the grid along whichever axis it occupies.
					HideDataStatsWithoutFooter(tmp.LegendLocation, tmp.Rows)
					HideDataStatsWithoutFooter(tmp.TitleLocation, tmp.Width)
					
					Label1(152).Visible = True
				Else
					
					
					' With a footer, column 1 holds footer items, so label 162 takes the footer
					' title and only four body items fit in labels 163 to 166.
					Label1(153).Visible = False
					Label1(152).Text = ""
					Label1(153).Text = bodyTitle
					Label1(153).ForeColor = bodyColor
					Select Case tmp.BodyContents
						Case Enums._TableContents.G1, Enums._TableContents.G2
							Label1(153).Left = Label1(164).Left + Label1(153).Width / 5
						Case Enums._TableContents.Stats
							Label1(153).Left = Label1(164).Left + (Label1(163).Left - Label1(162).Left) / 2
						Case Else
							Label1(153).Left = Label1(164).Left
					End Select
					
					j = 0
					
					Label1(162).Text = footTitle
					Label1(162).ForeColor = footColor
					For i = 163 To 166
						Label1(i).Text = bodyItems(j)
						Label1(i).ForeColor = bodyColor
						j = j + 1
					Next i
					
					' Header items go only to rows 1 and 4 (labels 167 and 185), which gives two
					' blocks.
					j = 0
					For i = 167 To 191 Step 6
						If i = 167 Or i = 185 Then
							Label1(i).Text = headItems(j)
							Label1(i).ForeColor = headColor
							j = j + 1
						Else
							Label1(i).Text = ""
						End If
					Next i
					
					
					
					' j cycles through 0, 1 and blank, so column 1 reads footItems(0),
					' footItems(1), empty, footItems(0), footItems(1) down rows 1 to 5. This
					' repeats the footer items beside each header block, and row 3 (179 to 184)
					' ends fully blank as a separator.
					j = 0
					For i = 168 To 192 Step 6
						If j = 2 Then
							Label1(i).Text = ""
							j = 0
						Else
							Label1(i).Text = footItems(j)
							Label1(i).ForeColor = footColor
							j = j + 1
						End If
					Next i
					
					For i = 181 To 184
						Label1(i).Text = ""
					Next i
					
					HideDataStatsWithFooter(tmp.LegendLocation, tmp.Rows)
					HideDataStatsWithFooter(tmp.TitleLocation, tmp.Width)
					
					Label1(153).Visible = True
				End If
				
				
				
				' When the body is NotSet, the summary item takes the first body slot: label 162
				' without a footer, or label 163 with a footer, using fallback text if the item is
				' empty. Columns 3 to 5 are then blanked, and without a footer column 2 is blanked
				' as well.
				If tmp.BodyContents = Enums._TableContents.NotSet Then
					If tmp.FooterContents = Enums._TableContents.NotSet Then
						Label1(162).Text = firstcolstat(0)
						Label1(162).ForeColor = bodyColor
						For i = 0 To 4
							Label1(169 + (6 * i)).Text = ""
						Next i
						
					Else
						Label1(163).Text = IIf(firstcolstat(0) <> "", firstcolstat(0), Reporting.StringTable.GetString(340963))
						Label1(163).ForeColor = bodyColor
					End If
					
					For j = 170 To 172
						For i = 0 To 4
							Label1(j + (6 * i)).Text = ""
						Next i
					Next j
					
				Else
					' When only the header is NotSet, the summary item goes into row 1's header
					' cell and rows 2 to 5 are blanked entirely: j steps from 173 to 191 and i
					' covers the six cells of each row.
					If tmp.HeaderContents = Enums._TableContents.NotSet Then
						Label1(154).Text = ""
						Label1(167).Text = firstcolstat(0)
						Label1(167).ForeColor = headColor
						For j = 173 To 191 Step 6
							For i = 0 To 5
								Label1(j + i).Text = ""
							Next i
						Next j
					End If
				End If
				
			Catch ex As Exception
				' Any exception while filling the grid puts an error string into all five caption
				' labels instead.
				For i = 150 To 154
					Label1(i).Text = Reporting.StringTable.GetString(340974)
				Next i
				
			End Try
			
			
		Else
			' With a nonzero Decimals, the grid and captions are hidden. Label 147 shows
			' Labels(1), and from Decimals 2 upward label 148 shows a prefixed Labels(2).
			For i = 150 To 154
				Label1(i).Visible = False
			Next i
			
			For i = 161 To 196
				Label1(i).Visible = False
			Next i
			
			Label1(147).Text = tmp.Labels(1)
			' IIf evaluates both branches, so tmp.Labels(2) is read even when Decimals is 1.
			Label1(148).Text = IIf(tmp.Decimals >= 2, Reporting.StringTable.GetString(340985) & tmp.Labels(2), "")
			Label1(115).ForeColor = Drawing.Color.Red
			Label1(117).Visible = False
		End If
	End Sub
	
	''' <summary>
	''' Blanks cells outside NumItems in the no-footer layout. The Row case clears everything from
	''' the row after NumItems up to 196; for example, NumItems 2 starts at 179 and clears rows 3 to
	''' 5 including their headers. NumItems 5 or more clears nothing.
	''' </summary>
	Public Sub HideDataStatsWithoutFooter(ByVal Location As Enums._ItemLoc, ByVal NumItems As Integer)
		If Location = Enums._ItemLoc.Row Then
			For i = (167 + (6 * NumItems)) To 196
				Label1(i).Text = ""
			Next i
		ElseIf Location = Enums._ItemLoc.Column Then
			' The Column case clears data columns NumItems+1 to 5 in all five rows; for example,
			' NumItems 3 clears labels 171 and 172 and the cells below them.
			For i = (168 + NumItems) To 172
				For j = 1 To 5
					Label1(i + (6 * (j - 1))).Text = ""
				Next j
			Next i
			' Centres the caption over the kept columns: its left edge becomes 162's left plus
			' half of min(NumItems-1, 4) column steps. For example, NumItems 3 places it one full
			' step right of 162.
			Label1(152).Left = (Label1(162).Left + (Reporting.MathHelper.Min(NumItems - 1, 4) * (Label1(163).Left - Label1(162).Left)) / 2)
		End If
	End Sub
	
	''' <summary>
	''' In the footer layout, the Row case acts only when NumItems is 1, emptying the data cells of
	''' rows 4 and 5 while leaving row 4's header.
	''' </summary>
	Public Sub HideDataStatsWithFooter(ByVal Location As Enums._ItemLoc, ByVal NumItems As Integer)
		If Location = Enums._ItemLoc.Row And NumItems = 1 Then
			For i = 186 To 190
				Label1(i).Text = ""
			Next i
			For i = 192 To 196
				Label1(i).Text = ""
			Next i
		ElseIf Location = Enums._ItemLoc.Column Then
			' Data columns start at 169 here because column 1 holds footer items; for example,
			' NumItems 2 clears 171 and 172 in every row. The caption then recentres from 163
			' using at most 3 column steps.
			For i = (169 + NumItems) To 172
				For j = 1 To 5
					Label1(i + (6 * (j - 1))).Text = ""
				Next j
			Next i
			Label1(153).Left = (Label1(163).Left + (Reporting.MathHelper.Min(NumItems - 1, 3) * (Label1(163).Left - Label1(162).Left)) / 2)
		ElseIf Location = Enums._ItemLoc.SubRow And NumItems = 1 Then
			
			' SubRow with one item empties columns 2 to 5 of rows 2 and 5. It then copies row 4
			' (185 to 190) into the blank separator row 3 and clears row 4, so the second block
			' moves up next to the first.
			For i = 175 To 178
				Label1(i).Text = ""
			Next i
			For i = 193 To 196
				Label1(i).Text = ""
			Next i
			For i = 179 To 184
				Label1(i).Text = Label1(i + 6).Text
				Label1(i).ForeColor = Label1(i + 6).ForeColor
				Label1(i + 6).Text = ""
			Next i
			
		End If
		
	End Sub
	
End Class
End Namespace
