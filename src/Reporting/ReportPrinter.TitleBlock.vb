' WriteTitleBlock decides whether the current position calls for a title block and, if so, forces
' a page break, advances the page counters and writes the block. The block is a header line, an
' optional status notice, header notes, the title, and then optional file name, filter statement,
' five user lines and a section caption. The title goes through WriteTitleLine to InsertTextLine,
' which writes bold accent-coloured text into the editor selection and, while the block's
' FirstTopTitle is 1, registers a document target with a tree node. All routines share state
' through ReportSettings, and coloured writes save and restore TextColor around themselves.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Module ReportPrinter
	
	Public Sub WriteTitleBlock(ByRef d As ReportTypes.HeType)
		Dim k(0) As String
		Dim i As Integer
		Dim n As Integer
		Dim lIndex As Integer
		Dim lxi As Integer
		Dim npc As String
		Dim N_SEQLIST_END As Double
		Dim lRuler As ReportTypes.RulerType
		Dim Zn As String
		Dim Tt As String
		Dim doOnlyTitle As Boolean
		Dim lastY As Integer
		Dim [lib] As Integer
		Dim x As Integer
		Dim y As Integer
		
		i = 0
		lxi = 0
		
		' A block is due near the start (CurrentPage at most 2), when OutputWidth would reach
		' PageLimit (50 + 60 >= 100), or past 90% of the limit (95 / 100 = 0.95).
		If ReportSettings.PageLayout.CurrentPage <= 2 Then
			lxi = 1
		ElseIf (ReportSettings.PageLayout.CurrentPage + ReportSettings.PageLayout.OutputWidth) >= ReportSettings.PageLayout.PageLimit Then 
			lxi = 1
		ElseIf CDbl(ReportSettings.PageLayout.CurrentPage) / CDbl(ReportSettings.PageLayout.PageLimit) > 0.9 Then 
			lxi = 1
		End If
		
		' Both ruler arrays are sized 0..20 before SetRulerSingleTabStop fills them.
		ReDim lRuler.TB(20)
		ReDim lRuler.Style(20)
		
		If lxi = 1 Then
			' No break is requested at position 0; otherwise PageBreakFlag is set to -1 before
			' InsertPageBreakIfNeeded is called.
			If ReportSettings.PageLayout.CurrentPage > 0 Then
				
				ReportSettings.PageLayout.PageBreakFlag = -1
				
				InsertPageBreakIfNeeded(d)
			End If
			
			' Both counters advance on every block, and SectionMode picks which one is printed: 0
			' uses the layout counter, anything else the document counter.
			ReportSettings.PageLayout.PageNumber = ReportSettings.PageLayout.PageNumber + 1
			ReportSettings.DocumentInfo.PageNumber = ReportSettings.DocumentInfo.PageNumber + 1
			ApplyFormatting(d, 0, 0)
			
			d.Size = 10
			N_SEQLIST_END = GetPageHeightOffset()
			
			SetRulerSingleTabStop(lRuler, 1, 0.5, N_SEQLIST_END, 0, 1)
			
			ApplyTabStops(lRuler, d)
			
			If ReportSettings.DocumentInfo.SectionMode = 0 Then
				npc = CStr(ReportSettings.PageLayout.PageNumber)
			Else
				npc = CStr(ReportSettings.DocumentInfo.PageNumber)
			End If
			
			Zn = ""
			Tt = ""
			
			' The header line is written only if licensee, header text or page number is enabled;
			' with none of them, HeaderLines is zeroed and only a blank line is written.
			If ReportSettings.ShowLicensee <> 0 Then
				Zn = StringTable.GetString(556885) & ReportSettings.Licensing.LicenseeName
				doOnlyTitle = True
			End If
			
			If ReportSettings.ShowHeaderText <> 0 Then
				Tt = ReportSettings.HeaderText
				doOnlyTitle = True
			End If
			
			If (ReportSettings.HeaderOptions And ReportSettings.PageNumberOption) <> 0 Then
				' The separator is added only when Tt already has text, so header "Sales" on page
				' 3 gives "Sales", separator, "3", while page number alone gives "3".
				Tt = Tt & If(Tt <> "", StringTable.GetString(556896), "") & npc
				doOnlyTitle = True
			End If
			
			If doOnlyTitle Then
				' TextColor is saved, swapped for HeaderColor and restored after the write, and
				' CurrentColor is cleared first.
				lIndex = ReportSettings.TextColor
				ReportSettings.TextColor = ReportSettings.HeaderColor
				ReportSettings.CurrentColor = Nothing
				WriteCells(Zn, 0, Tt, 0, d)
				ReportSettings.TextColor = lIndex
				
				WriteBlankLine(d)
			Else
				ReportSettings.PageLayout.HeaderLines = 0
				WriteBlankLine(d)
			End If
			
			SetRulerSingleTabStop(lRuler, 2, 0.5, 4.25, 0, 2)
			
			ApplyTabStops(lRuler, d)
			
			d.Size = 10
			ApplyFormatting(d, 1, 1)
			' The position before the title is kept so that an extra empty cell can be written
			' later if the title block advanced it.
			lastY = ReportSettings.PageLayout.CurrentPage
			
			If ReportSettings.Licensing.Status = Edition.StatusCode.Unknown Then
				WriteCellValue(StringTable.GetString(556909), 0, d)
				' ExpiryDate is stored as an OLE Automation date and converted for display.
				WriteCellValue(StringTable.GetString(556998) & ReportSettings.Licensing.DaysLeft & StringTable.GetString(557019) & Date.FromOADate(ReportSettings.Licensing.ExpiryDate).ToShortDateString & StringTable.GetString(557114), 0, d)
				WriteBlankLine(d)
			End If
			
			' Style 1 puts each note line in the second cell and justifies the title; any other
			' style puts notes in the first cell and right-aligns the title.
			If ReportSettings.TitleStyle = 1 Then
				If Len(ReportSettings.HeaderNotes) > 0 Then
					[lib] = ReportSettings.TextColor
					ReportSettings.TextColor = ReportSettings.AccentColor
					ReportSettings.CurrentColor = Nothing
					' SplitText returns the piece count, and k is read from index 1 to n with each
					' piece trimmed.
					n = StringSplitter.SplitText(ReportSettings.HeaderNotes, StringTable.GetString(339021), k)
					For x = 1 To n
						WriteCells("", 0, k(x).Trim, 0, d)
					Next x
					ReportSettings.TextColor = [lib]
					
					WriteBlankLine(d)
				End If
				
				WriteTitleLine(True, d.Ptt.Title, 0, d)
			Else
				If Len(ReportSettings.HeaderNotes) > 0 Then
					y = ReportSettings.TextColor
					ReportSettings.TextColor = ReportSettings.AccentColor
					ReportSettings.CurrentColor = Nothing
					n = StringSplitter.SplitText(ReportSettings.HeaderNotes, StringTable.GetString(339021), k)
					For x = 1 To n
						WriteCells(k(x).Trim, 0, d)
					Next x
					ReportSettings.TextColor = y
					
					WriteBlankLine(d)
				End If
				
				WriteTitleLine(False, d.Ptt.Title, 0, d)
			End If
			
			ApplyFormatting(d, 0, 0)
			d.Size = 10
			SetRulerSingleTabStop(lRuler, 2, 0.5, 1.75, 0, 0)
			ApplyTabStops(lRuler, d)
			' i records whether any info line has been written, so only the first one gets a blank
			' line before it; if none is written, an empty cell is written at the end instead.
			If ReportSettings.ShowFileName <> 0 Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				WriteCells(StringTable.GetString(557119), 0, ReportSettings.FileDefaults.Name(3), 0, d)
				i = 1
			End If
			If ReportSettings.ShowStatement <> 0 Then
				Dim IXB As FENBEFEN.GridForm = AppContext.ActiveDocument.GetGridForm()
				If IXB.DocumentState.HasFilter And IXB.DocumentState.Active Then
					If i = 0 Then
						WriteBlankLine(d)
					End If
					WriteCells(StringTable.GetString(452452), 0, IXB.DocumentState.Filter.Statement, 0, d)
					i = 1
				End If
			End If
			' Each of the five user line pairs prints when either half is non-empty: two cells if
			' the b half has text, else a alone, and bold wraps the line when its flag is set.
			If (d.Ptt.Line1a > "") Or (d.Ptt.Line1b > "") Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If d.Ptt.Bold1 Then
					ApplyFormatting(d, 1, 1)
				End If
				If d.Ptt.Line1b > "" Then
					WriteCells(d.Ptt.Line1a, 0, d.Ptt.Line1b, 0, d)
				Else
					WriteCells(d.Ptt.Line1a, 0, d)
				End If
				If d.Ptt.Bold1 Then
					ApplyFormatting(d, 0, 0)
				End If
			End If
			If (d.Ptt.Line2a > "") Or (d.Ptt.Line2b > "") Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If d.Ptt.Bold2 Then
					ApplyFormatting(d, 1, 1)
				End If
				If d.Ptt.Line2b > "" Then
					WriteCells(d.Ptt.Line2a, 0, d.Ptt.Line2b, 0, d)
				Else
					WriteCells(d.Ptt.Line2a, 0, d)
				End If
				If d.Ptt.Bold2 Then
					ApplyFormatting(d, 0, 0)
				End If
			End If
			If (d.Ptt.Line3a > "") Or (d.Ptt.Line3b > "") Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If d.Ptt.Bold3 Then
					ApplyFormatting(d, 1, 1)
				End If
				If d.Ptt.Line3b > "" Then
					WriteCells(d.Ptt.Line3a, 0, d.Ptt.Line3b, 0, d)
				Else
					WriteCells(d.Ptt.Line3a, 0, d)
				End If
				If d.Ptt.Bold3 Then
					ApplyFormatting(d, 0, 0)
				End If
			End If
			
			If (d.Ptt.Line4a > "") Or (d.Ptt.Line4b > "") Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If d.Ptt.Bold4 Then
					ApplyFormatting(d, 1, 1)
				End If
				If d.Ptt.Line4b > "" Then
					WriteCells(d.Ptt.Line4a, 0, d.Ptt.Line4b, 0, d)
				Else
					WriteCells(d.Ptt.Line4a, 0, d)
				End If
				If d.Ptt.Bold4 Then
					ApplyFormatting(d, 0, 0)
				End If
			End If
			
			If (d.Ptt.Line5a > "") Or (d.Ptt.Line5b > "") Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If d.Ptt.Bold5 Then
					ApplyFormatting(d, 1, 1)
				End If
				If d.Ptt.Line5b > "" Then
					WriteCells(d.Ptt.Line5a, 0, d.Ptt.Line5b, 0, d)
				Else
					WriteCells(d.Ptt.Line5a, 0, d)
				End If
				If d.Ptt.Bold5 Then
					ApplyFormatting(d, 0, 0)
				End If
			End If
			
			' Section mode counts as an info line even when the caption is empty.
			If ReportSettings.DocumentInfo.SectionMode > 0 Then
				If i = 0 Then
					WriteBlankLine(d)
				End If
				i = 1
				If Len(ReportSettings.DocumentInfo.SectionCaption) > 0 Then
					WriteCells(ReportSettings.DocumentInfo.SectionCaption, 0, d)
				End If
			End If
			If lastY < ReportSettings.PageLayout.CurrentPage Then
				WriteCells("", 0, d)
			End If
			
			If i = 0 Then
				WriteCells("", 0, d)
			End If
			
			' Restoring the block's own ruler makes the text after the title use its tab stops
			' again.
			ApplyTabStops(d.TitleRuler, d)
			
			ReportSettings.PageLayout.TitleDone = True
		End If
		
		' The reset happens whether or not a block was written, so target registration in
		' InsertTextLine applies only to a title written while the flag was still 1.
		d.FirstTopTitle = 0
		
	End Sub
	
	''' <summary>
	''' The title is formatted with width g, a string-table suffix is appended, and the result goes
	''' to InsertTextLine with the alignment flag and 13.
	''' </summary>
	Public Sub WriteTitleLine(ByVal d As Boolean, ByVal e As String, ByVal g As Long, ByVal i As ReportTypes.HeType)
		
		Dim j As String
		
		j = FormatValue(e, CInt(g)) & StringTable.GetString(327846)
		InsertTextLine(d, 13, j, i)
		
	End Sub
	
	Public Sub PrintCoverPage(ByVal d As ReportTypes.HeType)
		
		Dim e As Integer
		Dim g As ReportTypes.RulerType
		
		' A zero page count from the editor is shown as 1.
		e = ReportSettings.EditorHost.textControl1.Pages
		If e = 0 Then e = 1
		' The seven-stop ruler g is used only for the page-count line; the title uses the block's
		' TitleRuler.
		SetRulerSixTabStops(g, 7, 0.5, 3.5, 4.5, 5, 6, 7, 7.9, 0, 1, 1, 1, 1, 1, 1)
		
		ApplyTabStops(d.TitleRuler, d)
		
		ApplyFormatting(d, 1, 1)
		WriteTitleLine(True, d.Ptt.Title, 0, d)
		ApplyFormatting(d, 0, 0)
		
		ApplyTabStops(g, d)
		
		WriteCells(StringTable.GetString(557134), 0, e & StringTable.GetString(119935) & Date.Now, 0, d)
		
		WriteBlankLine(d)
		
	End Sub
	
	Public Sub InsertTextLine(ByVal d As Boolean, ByVal e As Long, ByVal g As String, ByVal i As ReportTypes.HeType)
		
		Dim j As String
		Dim k As String
		Dim m As New TXTextControl.Image
		Dim dtt As Date
		
		dtt = Now
		
		' Bold, accent colour and alignment are set on the selection before its text is replaced,
		' so they apply to the inserted title.
		ReportSettings.EditorHost.textControl1.Selection.Bold = True
		ReportSettings.TitleMode = 1
		ReportSettings.EditorHost.textControl1.Selection.ForeColor = System.Drawing.Color.FromArgb(ReportSettings.AccentColor)
		ReportSettings.CurrentColor = System.Drawing.Color.FromArgb(ReportSettings.TextColor)
		If d Then
			ReportSettings.EditorHost.textControl1.Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Justify
		Else
			ReportSettings.EditorHost.textControl1.Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Right
		End If
		
		' With ShowTitles off, the selection is replaced by an empty string, but the target below
		' is still registered.
		If ReportSettings.ShowTitles <> 0 Then
			ReportSettings.EditorHost.textControl1.Selection.Text = g
		Else
			ReportSettings.EditorHost.textControl1.Selection.Text = ""
		End If
		
		
		ReportSettings.EditorHost.textControl1.Selection.ParagraphFormat.Alignment = TXTextControl.HorizontalAlignment.Left
		
		k = g.Trim
		j = Right(k, 7)
		If i.FirstTopTitle = 1 Then
			
			' The target name joins a string-table prefix, the trimmed text and the current time,
			' and its display Name is the trimmed text alone.
			Dim newTarget As New TXTextControl.DocumentTarget(StringTable.GetString(92924) & k & dtt)
			newTarget.Name = k
			
			' The target is added with the input position one character back, and the original
			' position is then restored.
			Dim intPos As Integer = ReportSettings.EditorHost.textControl1.InputPosition.TextPosition
			ReportSettings.EditorHost.textControl1.InputPosition = New TXTextControl.InputPosition(intPos - 1)
			
			Dim bRet As Boolean = (ReportSettings.EditorHost.textControl1.DocumentTargets.Add(newTarget))
			
			ReportSettings.EditorHost.textControl1.InputPosition = New TXTextControl.InputPosition(intPos)
			
			' add entry to TreeView
			Dim tn As New System.Windows.Forms.TreeNode
			' The tree node keeps the display name as Text, the unique target name as Name, and
			' the start position as Tag.
			tn.Text = newTarget.Name
			tn.Name = newTarget.TargetName
			tn.Tag = newTarget.Start
			ReportSettings.EditorHost.GetTreeView().Nodes.Add(tn)
			
			' PreviousTargets grows by one per target: from Nothing it becomes one element, and
			' from length 2, ReDim Preserve (2) gives three elements with the new name at index 2.
			If ReportSettings.EditorHost.PreviousTargets Is Nothing Then
				ReportSettings.EditorHost.PreviousTargets = New String(0) {}
				ReportSettings.EditorHost.PreviousTargets(0) = newTarget.TargetName
			Else
				ReDim Preserve ReportSettings.EditorHost.PreviousTargets(ReportSettings.EditorHost.PreviousTargets.Length)
				ReportSettings.EditorHost.PreviousTargets(ReportSettings.EditorHost.PreviousTargets.Length - 1) = newTarget.TargetName
			End If
		End If
		
	End Sub
	
	Public Function BuildPageLabel() As String
		Dim ReturnValue As String
		
		' The label is the Epsilon setting between two string-table pieces.
		ReturnValue = StringTable.GetString(557163) & ReportSettings.Epsilon & StringTable.GetString(557355)
		
		Return ReturnValue
	End Function
	
End Module
End Namespace
