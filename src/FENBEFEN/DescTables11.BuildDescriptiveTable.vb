' Builds a descriptive statistics report from a command's cell records and writes it, one break
' group at a time, into the panel's report document. The method stores the records and form in
' class fields shared with the writer methods. It reads layout and formatting settings from fixed
' record slots and assembles item labels and title lines. It then loads break, column and factor
' variables and counts rows, checking each step and jumping to a message box when required input
' is missing. Finally it sends each qualifying break group to the table writer chosen by the
' layout's column mode.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.CompilerServices
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

	''' <summary>
	''' Records and Panel keep references to the passed command records and form, so SetupBreak and
	''' the Write…Output methods read the same data this method configures.
	''' </summary>
	Friend Sub BuildDescriptiveTable(ByRef CommandNumber As Integer, ByRef Cmnd() As ReportTypes.CellRecord, ByRef Form As PanelFrm)

		Dim widthTexts() As String = Nothing
		Dim spec As ClusterModel.OutputSpec = Nothing
		Dim positions() As Integer = Nothing
		Dim I As Integer
		Dim ErrorNumber As Integer = 393
		Dim widthCount As Integer
		Dim widthIndex As Integer
		Dim titleIndex As Integer
		Dim itemIndex As Integer
		Dim labelIndex As Integer
		Dim rowIndex As Integer
		Dim breakIndex As Integer

            Records = Cmnd
            Panel = Form
            ReportPrinter.InitializeRuler(HeData.TitleRuler)
            PrintExtra.Procedure = 1
            Context.AllocateBuffers()
            I = 0
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' Nothing above this point is routed to PROC_ERR, because the On Error handler is only
            ' installed on the next statement.
            NoteWriter.AppendText(Panel.RichTextBox_Notes, ReportSettings.MessageTexts(53))

            On Error GoTo PROC_ERR

            ValueTools.LoadHeaders(CommandNumber, Headers)
            ProgressReporter.DoEvents()
            ' Each setting comes from the first paragraph value of a fixed record slot and is
            ' coerced with CInt under Option Strict Off.
            BreakParms(1).VariableNames = CInt(Records(30).ParagraphValues(0))
            BreakParms(1).ValueLabels = CInt(Records(31).ParagraphValues(0))
            StartCol = CInt(Records(61).ParagraphValues(0))
            HasHeader = CInt(Records(52).ParagraphValues(0))

            ' VB's Or evaluates both comparisons, so Mode is 1 when either StartCol or HasHeader
            ' equals 1, and 0 otherwise.
            Mode = If(StartCol = 1 Or HasHeader = 1, 1, 0)

            ' The stored justification code is shifted up by one, so a stored 0 becomes type 1.
            PrintExtra.ColumnJustifyType = CInt(Records(66).ParagraphValues(0) + 1)
            PrintExtra.ColumnWidthType = CInt(Records(67).ParagraphValues(0))
            ' SplitList returns the number of entries and fills widthTexts, which the loop reads
            ' from index 1. ReDim leaves slot 0 of CustomColumnWidths unused.
            widthCount = StringSplitter.SplitList(CStr(Records(69).ParagraphValues(0)), widthTexts)
            ReDim PrintExtra.CustomColumnWidths(widthCount)
            For widthIndex = 1 To widthCount
                ' Abs turns negative entries into positive widths, so "-1.5" and "1.5" both give a
                ' 1.5-inch column before conversion to twips.
                PrintExtra.CustomColumnWidths(widthIndex) = CSng(ProgressReporter.InchesToTwips(Math.Abs(MathHelper.ToNumber(widthTexts(widthIndex)))))
            Next widthIndex

            TableKind = CInt(Records(35).ParagraphValues(0))

            ' The call is late-bound with one argument and a copy-back flag. When the binder
            ' reports the argument as copied back, the record value is replaced with what the call
            ' left in precisionArgs.
            Dim precisionArgs() As Object = {Records(63).ParagraphValues(0)}
            Dim copyBack() As Boolean = {True}
            Precision = CInt(NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), precisionArgs, Nothing, Nothing, copyBack))
            If copyBack(0) Then
                Records(63).ParagraphValues(0) = precisionArgs(0)
            End If

            ColumnIndex = 0
            GroupCount = 0
            TitleCount = 1
            ' The indent is twice the stored value, so a stored 3 gives TitleIndent 6.
            Context.TitleIndent = CInt(Records(23).ParagraphValues(0) * 2)

            ReDim FormValues(5)
            RowTotal = 0

            ' Compacts the non-blank trimmed titles from records 24 to 28 into FormValues starting
            ' at slot 1. If only records 24 and 27 hold text, RowTotal ends at 2 and those titles
            ' sit in slots 1 and 2.
            For titleIndex = 1 To 5
                Tag = Trim(CStr(Records(23 + titleIndex).ParagraphValues(0)))
                If Len(Tag) > 0 Then
                    RowTotal = RowTotal + 1
                    FormValues(RowTotal) = Tag
                End If
            Next titleIndex

            ' Both name tables hold 25 entries with an empty slot 0, so item index 1 to 24 maps
            ' directly to a name.
            RowNames = New String() {"", _
                StringTable.GetString(623777), StringTable.GetString(871088), StringTable.GetString(463034), _
                StringTable.GetString(204463), StringTable.GetString(838580), StringTable.GetString(412105), _
                StringTable.GetString(463072), StringTable.GetString(463107), StringTable.GetString(11433), _
                StringTable.GetString(81888), StringTable.GetString(81903), StringTable.GetString(373436), _
                StringTable.GetString(1002530), StringTable.GetString(463282), StringTable.GetString(119336), _
                StringTable.GetString(119251), StringTable.GetString(463313), StringTable.GetString(463147), _
                StringTable.GetString(1002922), StringTable.GetString(1002969), StringTable.GetString(851393), _
                StringTable.GetString(1003040), StringTable.GetString(463429), StringTable.GetString(463446)}

            ColumnNames = New String() {"", _
                StringTable.GetString(623777), StringTable.GetString(428162), StringTable.GetString(463034), _
                StringTable.GetString(204463), StringTable.GetString(337401), StringTable.GetString(463142), _
                StringTable.GetString(1003091), StringTable.GetString(1003116), StringTable.GetString(11433), _
                StringTable.GetString(553925), StringTable.GetString(871174), StringTable.GetString(373436), _
                StringTable.GetString(463217), StringTable.GetString(671837), StringTable.GetString(671791), _
                StringTable.GetString(671814), StringTable.GetString(671860), StringTable.GetString(1003141), _
                StringTable.GetString(463406), StringTable.GetString(463413), StringTable.GetString(413761), _
                StringTable.GetString(463422), StringTable.GetString(463429), StringTable.GetString(463446)}

            ' ParseSelectionFlags supplies LastRow, the per-item Assignments and positions, and
            ' SortIndices then orders positions over 0 to LastRow together with Context.Sizes.
            ButtonMetrics.ParseSelectionFlags(CStr(Records(129).ParagraphValues(0)), Records(129).ItemCount, LastRow, Context.Assignments, positions)
            ArraySorter.SortIndices(0, LastRow, positions, Context.Sizes)
            ReDim Context.Labels(LastRow)
            Context.Iterations = 0

            ' Precision picks the label table: 0 uses RowNames, any other value uses ColumnNames.
            For itemIndex = 1 To LastRow
                If Precision = 0 Then
                    Context.Labels(itemIndex) = RowNames(itemIndex)
                Else
                    Context.Labels(itemIndex) = ColumnNames(itemIndex)
                End If
                Select Case Context.Assignments(itemIndex)
                    Case 1
                        ' An assignment of 1 is flipped to -1 and counted, so Iterations ends as
                        ' the number of items flagged 1; with none flagged the method stops with a
                        ' message.
                        Context.Assignments(itemIndex) = -Context.Assignments(itemIndex)
                        Context.Iterations = Context.Iterations + 1
                End Select
            Next itemIndex

            If Context.Iterations < 1 Then
                Title = StringTable.GetString(1003148)
                GoTo ErrorHandler
            End If

            AnalysisHelpers.ConfigureTableLayout(CommandNumber, Records, spec)
            ' A positive spec.Decimals is used as a count of labels to report. Labels 1 to
            ' Decimals are joined, each followed by the same separator string, and shown as the
            ' error text.
            If spec.Decimals > 0 Then
                Title = ""
                For labelIndex = 1 To spec.Decimals
                    Title = Title & spec.Labels(labelIndex) & StringTable.GetString(50054)
                Next labelIndex
                GoTo ErrorHandler
            End If

            ' Several items share one setting record, for example items 1 and 2 both format record
            ' 44, so they always display the same formatted value.
            ReDim Labels(LastRow)
            Labels(1) = ValueFormatter.FormatSetting(Records(44).ParagraphValues(0), PrintFlags)
            Labels(2) = ValueFormatter.FormatSetting(Records(44).ParagraphValues(0), PrintFlags)
            Labels(3) = ValueFormatter.FormatSetting(Records(45).ParagraphValues(0), PrintFlags)
            Labels(4) = ValueFormatter.FormatSetting(Records(45).ParagraphValues(0), PrintFlags)
            Labels(5) = ValueFormatter.FormatSetting(Records(46).ParagraphValues(0), PrintFlags)
            Labels(6) = ValueFormatter.FormatSetting(Records(46).ParagraphValues(0), PrintFlags)
            Labels(7) = ValueFormatter.FormatSetting(Records(45).ParagraphValues(0), PrintFlags)
            Labels(8) = ValueFormatter.FormatSetting(Records(45).ParagraphValues(0), PrintFlags)
            Labels(9) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(10) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(11) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(12) = ValueFormatter.FormatSetting(Records(50).ParagraphValues(0), PrintFlags)
            Labels(13) = ValueFormatter.FormatSetting(Records(50).ParagraphValues(0), PrintFlags)
            Labels(14) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(15) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(16) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(17) = ValueFormatter.FormatSetting(Records(49).ParagraphValues(0), PrintFlags)
            Labels(18) = ValueFormatter.FormatSetting(Records(46).ParagraphValues(0), PrintFlags)
            Labels(19) = ValueFormatter.FormatSetting(Records(46).ParagraphValues(0), PrintFlags)
            Labels(20) = ValueFormatter.FormatSetting(Records(46).ParagraphValues(0), PrintFlags)
            Labels(21) = ValueFormatter.FormatSetting(Records(47).ParagraphValues(0), PrintFlags)
            Labels(22) = ValueFormatter.FormatSetting(Records(48).ParagraphValues(0), PrintFlags)
            Labels(23) = ValueFormatter.FormatSetting(Records(55).ParagraphValues(0), PrintFlags)
            Labels(24) = ValueFormatter.FormatSetting(Records(56).ParagraphValues(0), PrintFlags)

            ' Loads the break variables together with the compacted titles, then the column
            ' variable list and the frequency variable taken from the first value of record 22,
            ' whose info fills VarInfo.
            BreakVariableLoader.LoadBreakVariablesFromRow(14, BreakParms(1), Factors, RowTotal, FormValues, Records)
            CellWriter.ParseVariableList(Records(75).ParagraphValues(0), 0, 0, ColumnTotal, ColumnFactors)
            BreakParms(1).Freq.VarNo = SpecParser.ReadFirstValue(0, Records(22).ParagraphValues(0))
            CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.Name, BreakParms(1).Freq.VarNo, VarInfo)

            ' A table needs at least one column variable.
            If ColumnTotal < 1 Then
                Title = StringTable.GetString(1003227)
                GoTo ErrorHandler
            End If

            TextLimit = CInt(Records(102).ParagraphValues(0))
            LineCount = CInt(Records(103).ParagraphValues(0))

            ' When both settings are 1, LineCount drops to 0 for a DataAndStats summary, for a
            ' Stats summary with column mode 0 or 1, and for a Stats summary in mode 2 with a Data
            ' footer and exactly one column variable. Every other combination keeps 1.
            If LineCount = 1 And TextLimit = 1 Then
                Select Case spec.SummaryContents
                    Case Enums._TableContents.DataAndStats
                        LineCount = 0
                    Case Enums._TableContents.Stats
                        Select Case spec.Columns
                            Case 0, 1
                                LineCount = 0
                            Case 2
                                Select Case spec.FooterContents
                                    Case Enums._TableContents.Data
                                        If ColumnTotal = 1 Then
                                            LineCount = 0
                                        End If
                                End Select
                        End Select
                End Select
            End If

            ProgressReporter.DoEvents()
            ' BreakParms(2) starts from a clone of BreakParms(1) taken after the frequency
            ' variable is set, and the two are then filled with different factor kinds.
            BreakParms(2) = CType(BreakParms(1).Clone(), ReportTypes.BreakParmType)

            ' spec.Columns selects which factor kinds feed each parameter set. Mode 0 loads kinds
            ' 1 and 3 without checks. Mode 1 loads kind 1, then kind 4 if the X axis is used,
            ' otherwise kind 2 if the Y axis is used.
            Select Case spec.Columns
                Case 0
                    AnalysisHelpers.BuildFactorVariables(1, BreakParms(1), SecondaryFactors, Extras(1), ColumnStart, RowTotal, FormValues, Records)
                    AnalysisHelpers.BuildFactorVariables(3, BreakParms(2), TertiaryFactors, Extras(2), SectionIndex, RowTotal, FormValues, Records)
                Case 1
                    AnalysisHelpers.BuildFactorVariables(1, BreakParms(1), SecondaryFactors, Extras(1), ColumnStart, RowTotal, FormValues, Records)
                    If spec.XAxisLocation <> Enums._ItemLoc.NotUsed Then
                        AnalysisHelpers.BuildFactorVariables(4, BreakParms(2), TertiaryFactors, Extras(2), SectionIndex, RowTotal, FormValues, Records)
                        If BreakParms(2).NumYVars < 1 Then
                            Title = StringTable.GetString(1003342)
                            GoTo ErrorHandler
                        End If
                    ElseIf spec.YAxisLocation <> Enums._ItemLoc.NotUsed Then
                        AnalysisHelpers.BuildFactorVariables(2, BreakParms(2), TertiaryFactors, Extras(2), SectionIndex, RowTotal, FormValues, Records)
                        If BreakParms(2).NumYVars < 1 Then
                            Title = StringTable.GetString(1003457)
                            GoTo ErrorHandler
                        End If
                    End If
                    ' With the X axis unused, the Y location moves into X and Y is cleared. Only
                    ' the first of header, body, footer and summary that holds G2 is relabelled
                    ' G1.
                    If spec.XAxisLocation = Enums._ItemLoc.NotUsed Then
                        spec.XAxisLocation = spec.YAxisLocation
                        spec.YAxisLocation = Enums._ItemLoc.NotUsed
                        If spec.HeaderContents = Enums._TableContents.G2 Then
                            spec.HeaderContents = Enums._TableContents.G1
                        ElseIf spec.BodyContents = Enums._TableContents.G2 Then
                            spec.BodyContents = Enums._TableContents.G1
                        ElseIf spec.FooterContents = Enums._TableContents.G2 Then
                            spec.FooterContents = Enums._TableContents.G1
                        ElseIf spec.SummaryContents = Enums._TableContents.G2 Then
                            spec.SummaryContents = Enums._TableContents.G1
                        End If
                    End If
                Case 2
                    AnalysisHelpers.BuildFactorVariables(4, BreakParms(2), TertiaryFactors, Extras(2), SectionIndex, RowTotal, FormValues, Records)
                    AnalysisHelpers.BuildFactorVariables(2, BreakParms(1), SecondaryFactors, Extras(1), ColumnStart, RowTotal, FormValues, Records)
                    ' The combined check must come first; otherwise an empty pair would report
                    ' only the BreakParms(2) message.
                    If BreakParms(2).NumYVars < 1 And BreakParms(1).NumYVars < 1 Then
                        Title = StringTable.GetString(1003572)
                        GoTo ErrorHandler
                    End If
                    If BreakParms(2).NumYVars < 1 Then
                        Title = StringTable.GetString(1003342)
                        GoTo ErrorHandler
                    End If
                    If BreakParms(1).NumYVars < 1 Then
                        Title = StringTable.GetString(1003457)
                        GoTo ErrorHandler
                    End If
            End Select

            ReportPrinter.ResetDocument(HeData)
            InitializeRulers()
            ' CountRows runs after the document and rulers are reset, and a count of 0 ends the
            ' method with a message.
            RowCount = CellWriter.CountRows()
            If RowCount < 1 Then
                Title = StringTable.GetString(940610)
                GoTo ErrorHandler
            End If

            FirstRow = 1
            MaxRow = RowCount
            ReportPrinter.ResetPageTitle(HeData.Ptt)
            ReportSettings.PageLayout.PageBreakFlag = 0

            ' Ranges are only computed for factor sets whose extra count is positive.
            If Extras(1) > 0 Then
                BreakVariableLoader.ComputeVariableRanges(Extras(1), ColumnStart, SecondaryFactors, Panel)
            End If
            If Extras(2) > 0 Then
                BreakVariableLoader.ComputeVariableRanges(Extras(2), SectionIndex, TertiaryFactors, Panel)
            End If

            ' With break variables, NumVars is set to the break count only for BuildBreakGroups,
            ' and BreakParms(2) takes the resulting NumBreaks. Without them there is one break,
            ' and ItemIds, freshly zeroed by ReDim, marks each allowed row with 1. For MaxRow 4
            ' with row 3 filtered out, ItemIds(1..4) is 1, 1, 0, 1.
            If BreakParms(1).NumBreakVars > 0 Then
                BreakParms(1).NumVars = BreakParms(1).NumBreakVars
                BreakParms(2).NumVars = BreakParms(2).NumBreakVars
                SummaryStatistics.BuildBreakGroups(BreakParms(1), Factors, Grid, Values, Cells, ItemIds, Panel)
                BreakParms(2).NumBreaks = BreakParms(1).NumBreaks
            Else
                ReDim ItemIds(MaxRow)
                BreakParms(1).NumBreaks = 1
                BreakParms(2).NumBreaks = 1
                For rowIndex = FirstRow To MaxRow
                    If FilterEngine.IsRowAllowed(rowIndex) Then
                        ItemIds(rowIndex) = 1
                    End If
                Next rowIndex
            End If

            ' These totals replace the temporary break-only counts used above.
            BreakParms(1).NumVars = BreakParms(1).NumYVars + BreakParms(1).NumBreakVars
            BreakParms(2).NumVars = BreakParms(2).NumYVars + BreakParms(2).NumBreakVars
            ProgressReporter.DoEvents()
            ' Output width grows with the break count, so 3 breaks give 9.
            ReportSettings.PageLayout.OutputWidth = BreakParms(1).NumBreaks + 6

            HeData.Ptt.Title = StringTable.GetString(1003778)
            If BreakParms(1).Freq.VarNo > 0 Then
                HeData.Ptt.Line1a = StringTable.GetString(569377)
                HeData.Ptt.Line1b = VarInfo.Name
            End If
            If BreakParms(1).NumBreakVars > 0 Then
                HeData.Ptt.Line2a = StringTable.GetString(796394)
            End If

            If spec.Height = 1 Or spec.Margin = 1 Then
                If spec.Height = 1 And spec.Margin = 1 Then
                    HeData.Ptt.Line3a = StringTable.GetString(340408)
                    HeData.Ptt.Line4a = StringTable.GetString(340486)
                Else
                    HeData.Ptt.Line3a = StringTable.GetString(608988)
                End If
            End If

            For breakIndex = 1 To BreakParms(1).NumBreaks
                SetupBreak(breakIndex)
                ' And binds tighter than Or here, so a break is written when ValueCount is 0, or
                ' when it is 1 and TitleIndent is positive. ValueCount is read after SetupBreak
                ' for that break.
                If ValueCount = 0 Or ValueCount = 1 And Context.TitleIndent > 0 Then
                    Select Case spec.Columns
                        Case 0
                            WriteTableOutput(breakIndex, spec)
                        Case 1
                            WriteRowTableOutput(breakIndex, spec)
                        Case 2
                            WriteColumnTableOutput(breakIndex, spec)
                    End Select
                    ' CurrentPage is set to 32000 after every break that was written.
                    ReportSettings.PageLayout.CurrentPage = 32000
                End If
            Next breakIndex

            ProgressReporter.DoEvents()
            Panel.WriteProcSettingsReport(1, HeData)

' Both normal completion and PROC_ERR end here, refreshing the page display and restoring the
' cursor.
ProcEnd:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub

PROC_ERR:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ' Resume clears the error state and continues at ProcEnd, so the display is still
            ' refreshed after a fatal error.
            Resume ProcEnd

' Reached only by GoTo with Title holding the message. After the box closes the method ends
' without refreshing the page display.
ErrorHandler:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show(Title, ReportSettings.ProgramTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

End Class
End Namespace
