' Builds break tables from the option records in Var, writes progress notes to the panel and fills
' the page-title lines in Header. Option 110 picks the mode. When it is Off, break and Y variables
' are loaded from the options and every row-variable by column-variable pair is tabulated and
' finished in turn. When it is On, a single table is built through BuildBreakTable. The settings
' read in between are assigned to members outside this method, and they are the state in place
' when BuildBreakTables and FinishTabulation run. The saved start and end pages are put back on
' the normal exit, the error exit and the ShowError exit.
Option Strict Off
Option Explicit On
Namespace Reporting

    Partial Friend NotInheritable Class BreakTableBuilder

        ''' <summary>
        ''' ID is only passed on to LoadLabels, while Var and Ptt are kept as Legends and Panel for
        ''' the rest of the run.
        ''' </summary>
        Friend Sub BuildTabulation(ByRef ID As Integer, ByRef Var() As ReportTypes.CellRecord, ByRef Ptt As FENBEFEN.PanelFrm)

            Dim ColWidthStr() As String
            Legends = Var
            Panel = Ptt
            ReportPrinter.InitializeRuler(Header.TitleRuler)
            ReportSettings.RulerCounter = 0
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ReportSettings.RulerCounter = 0

            ' Saves the page range so that ErrExit and ShowError can restore it, since the On
            ' branch sets both pages to zero before tabulating.
            Extent = ReportSettings.StartPage
            Length = ReportSettings.EndPage

            Dim i, p As Integer
            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, ReportSettings.MessageTexts(110))
            End With

            ' From here a runtime error jumps to ErrorHandler, which resumes at ErrExit so the
            ' page range and cursor are still restored; the lines above are not covered.
            On Error GoTo ErrorHandler
            PrintExtras.Procedure = 0
            ValueTools.LoadLabels(ID, ColumnLabels)
            ProgressReporter.DoEvents()
            ' A value that is neither Off nor On matches no Case, so no variables are loaded here
            ' and the second Select does no tabulation either.
            OutputOptions = CType(CInt(Legends(110).OptionVal(0)), PrintOptions)
            Select Case OutputOptions
                Case PrintOptions.Off
                    BreakParams(1).VariableNames = CInt(Legends(30).OptionVal(0))
                    BreakParams(1).ValueLabels = CInt(Legends(31).OptionVal(0))
                    Kind = CInt(Legends(23).OptionVal(0))
                    LastRow = 0
                    ' Only options 24 to 28 that are non-blank after trimming are packed into
                    ' Arguments from index 1; if only 25 and 27 hold text, LastRow is 2 and they
                    ' land in Arguments(1) and Arguments(2).
                    For i = 1 To 5
                        State = Strings.Trim(CStr(Legends(23 + i).OptionVal(0)))
                        If Len(State) > 0 Then
                            LastRow = LastRow + 1
                            Arguments(LastRow) = State
                        End If
                    Next i
                    Prefix = Strings.Trim(CStr(Legends(75).OptionVal(0)))
                    ' A blank prefix option falls back to a string-table default.
                    If Len(Prefix) = 0 Then
                        Prefix = StringTable.GetString(428162)
                    End If

                    BreakParams(1).Freq.VarNo = SpecParser.ReadFirstValue(0, Legends(22).OptionVal(0))

                    BreakVariableLoader.LoadBreakVariablesLimited(9, 14, 15, 16, 17, 18, 19, 20, 21, BreakParams(1), Factors, LastRow, Arguments, Legends)

                    ' The clone is taken after the break variables are loaded, so both sides share
                    ' them, and each side then gets its own Y variables: row ones into RowFactors
                    ' with Bins(1) and ColSpan, column ones into ColumnFactors with Bins(2) and
                    ' MaxBin.
                    BreakParams(2) = BreakParams(1).Clone
                    BreakVariableLoader.LoadYVariablesByMode(90, 91, 3, 120, 121, 5, 1, 2, 2, 50, BreakParams(1), RowFactors, Bins(1), ColSpan, LastRow, Arguments, Legends)

                    BreakVariableLoader.LoadYVariablesByMode(92, 93, 8, 122, 123, 10, 6, 7, 7, 50, BreakParams(2), ColumnFactors, Bins(2), MaxBin, LastRow, Arguments, Legends)

                    ProgressReporter.DoEvents()
                    ' Both sides need at least one Y variable; otherwise a message goes into
                    ' Footer and ShowError ends the run before anything is tabulated.
                    If BreakParams(1).NumYVars <= 0 Then
                        Footer = StringTable.GetString(1337575)
                        GoTo ShowError
                    ElseIf BreakParams(2).NumYVars <= 0 Then
                        Footer = StringTable.GetString(1337670)
                        GoTo ShowError
                    End If
                Case PrintOptions.[On]
                    ' In On mode there are no break variables and no frequency variable, just the
                    ' two table variables.
                    Kind = 0
                    LastRow = 0

                    BreakParams(1).Freq.VarNo = 0
                    BreakParams(1).NumBreakVars = 0
                    BreakParams(2) = BreakParams(1).Clone
                    BreakParams(1).NumVars = 2
            End Select

            Bandwidth = MathHelper.ReadDouble(Legends(4).OptionVal(0))
            ' Any value outside the open range 0 to 1 becomes 0.05, so 1.5 or 0 gives 0.05 while
            ' 0.2 is kept.
            Bandwidth = If(Bandwidth <= 0 Or Bandwidth >= 1, 0.05, Bandwidth)
            Selected = CInt(Legends(61).OptionVal(0))
            Trim = CInt(Legends(60).OptionVal(0))
            Shift = CInt(Legends(37).OptionVal(0))
            Pad = CInt(Legends(40).OptionVal(0))
            Fill = CInt(Legends(65).OptionVal(0))
            Mark = CInt(Legends(62).OptionVal(0))
            Tick = CInt(Legends(63).OptionVal(0))
            Column = CInt(Legends(97).OptionVal(0))
            Line = CInt(Legends(98).OptionVal(0))
            Outer = CInt(Legends(99).OptionVal(0))
            Spacing = CInt(Legends(36).OptionVal(0))
            Limit = CInt(Legends(89).OptionVal(0))
            Quality = MathHelper.ReadDouble(Legends(32).OptionVal(0))
            ' Quality must lie strictly between 0 and 100; for example 100 or -3 becomes 95.
            If Quality <= 0 Or Quality >= 100 Then
                Quality = 95
            End If
            Inner = CInt(Legends(41).OptionVal(0))
            Height = CInt(Legends(74).OptionVal(0))
            Slot = CInt(Legends(64).OptionVal(0))
            Segment = CInt(Legends(29).OptionVal(0))
            ' Reads three parallel blocks of eight options: RowBreaks from 52 to 59, ColumnBreaks
            ' from 76 to 83 and SectionFlags from 66 to 73.
            For i = 1 To 8
                RowBreaks(i) = CInt(Legends(i + 51).OptionVal(0))
                ColumnBreaks(i) = CInt(Legends(i + 75).OptionVal(0))
                SectionFlags(i) = CInt(Legends(i + 65).OptionVal(0))
            Next i
            Top = 0
            Marker = CInt(Legends(43).OptionVal(0))
            ' The justify type is stored one higher than the option value, so option 0 gives type
            ' 1.
            PrintExtras.ColumnJustifyType = CInt(Legends(33).OptionVal(0) + 1)
            PrintExtras.ColumnWidthType = CInt(Legends(34).OptionVal(0))
            ' SplitFields returns the field count p, and the widths array is filled from index 1
            ' to p with each field's absolute value converted from inches, so an entry of -1.5 is
            ' treated as 1.5 inches.
            p = StringSplitter.SplitFields(CStr(Legends(39).OptionVal(0)), ColWidthStr)
            ReDim PrintExtras.CustomColumnWidths(p)
            For i = 1 To p
                PrintExtras.CustomColumnWidths(i) = CSng(ProgressReporter.InchesToTwips(Math.Abs(MathHelper.ReadDouble(ColWidthStr(i)))))
            Next i
            HasTotal = 1
            TitleMode = CInt(Legends(35).OptionVal(0))
            GroupNames(1) = ValueFormatter.FormatLabel(Legends(44).OptionVal(0), DoubleFlag)
            GroupNames(2) = ValueFormatter.FormatLabel(Legends(45).OptionVal(0), DoubleFlag)
            GroupNames(3) = ValueFormatter.FormatLabel(Legends(45).OptionVal(0), DoubleFlag)
            GroupNames(4) = ValueFormatter.FormatLabel(Legends(45).OptionVal(0), DoubleFlag)
            GroupNames(5) = ValueFormatter.FormatLabel(Legends(46).OptionVal(0), DoubleFlag)
            GroupNames(6) = ValueFormatter.FormatLabel(Legends(48).OptionVal(0), DoubleFlag)
            GroupNames(7) = ValueFormatter.FormatLabel(Legends(47).OptionVal(0), DoubleFlag)
            GroupNames(8) = ValueFormatter.FormatLabel(Legends(47).OptionVal(0), DoubleFlag)
            Suffix = ValueFormatter.FormatLabel(Legends(47).OptionVal(0), DoubleFlag)
            Source = ValueFormatter.FormatLabel(Legends(48).OptionVal(0), DoubleFlag)
            Category = ValueFormatter.FormatLabel(Legends(49).OptionVal(0), DoubleFlag)

            ' Set only after the labels above were formatted, so those FormatLabel calls used the
            ' earlier value of DoubleFlag.
            DoubleFlag = 2
            ReportPrinter.ResetDocument(Header)
            InitRulers()
            Select Case OutputOptions
                Case PrintOptions.Off
                    ColumnTotal = CellWriter.GetCount()
                    Bottom = 1
                    Pass = ColumnTotal
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, ReportSettings.MessageTexts(114))
                    End With
                    ReportPrinter.ResetPageTitle(Header.Ptt)
                    ReportSettings.PageLayout.PageBreakFlag = 0
                    ' Factors holds the break variables in slots 1 to RowSpan, then the row
                    ' variable at Width and the column variable at Choice; with 3 break variables
                    ' NumVars is 5, the row is at 4 and the column at 5, and ReDim Preserve keeps
                    ' the loaded break slots.
                    RowSpan = BreakParams(1).NumBreakVars
                    BreakParams(1).NumVars = RowSpan + 2
                    ReDim Preserve Factors(BreakParams(1).NumVars)
                    ' Ranges are computed only for sides that have a positive bin count.
                    If Bins(1) > 0 Then
                        BreakVariableLoader.ComputeVariableRanges(Bins(1), ColSpan, RowFactors, Panel)
                    End If
                    If Bins(2) > 0 Then
                        BreakVariableLoader.ComputeVariableRanges(Bins(2), MaxBin, ColumnFactors, Panel)
                    End If
                    Width = RowSpan + 1
                    Choice = RowSpan + 2
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(894348))
                    End With
                    ' Every row Y variable is paired with every column Y variable, so 2 rows and 3
                    ' columns give 6 tabulations, each with its own titles and its own
                    ' FinishTabulation call.
                    For CurrentRow = 1 To BreakParams(1).NumYVars
                        Factors(Width) = RowFactors(CurrentRow).Clone
                        For Left = 1 To BreakParams(2).NumYVars
                            Factors(Choice) = ColumnFactors(Left).Clone
                            ProgressReporter.DoEvents()
                            SummaryStatistics.TabulateCounts(BreakParams(1), Factors, SourceGrid, Weights, CellGrid, RowFlags, Panel)
                            ' The output width is the break count plus six columns.
                            ReportSettings.PageLayout.OutputWidth = BreakParams(1).NumBreaks + 6
                            Header.Ptt.Title = StringTable.GetString(867810)
                            If BreakParams(1).Freq.VarNo > 0 Then
                                Header.Ptt.Line1a = StringTable.GetString(569377)
                                Header.Ptt.Line1b = CellWriter.GetVariableName(BreakParams(1).VariableNames, 0, 0, BreakParams(1).Freq.VarNo)
                            End If
                            If BreakParams(1).NumBreakVars > 0 Then
                                Header.Ptt.Line2a = StringTable.GetString(796394)
                            End If
                            With Panel
                                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1068505))
                            End With
                            Header.Ptt.Line3a = StringTable.GetString(670672)
                            Comment = CellWriter.GetVariableName(BreakParams(1).VariableNames, 0, 0, ColumnFactors(Left).Var.VarNo)
                            Header.Ptt.Line3b = Comment
                            Header.Ptt.Line4a = StringTable.GetString(670901)
                            Unit = CellWriter.GetVariableName(BreakParams(1).VariableNames, 0, 0, RowFactors(CurrentRow).Var.VarNo)
                            Header.Ptt.Line4b = Unit
                            Heading = Comment & StringTable.GetString(560761) & Unit
                            ' Section break tables are written only when option 61 is nonzero, but
                            ' FinishTabulation runs for every pair.
                            If Selected <> 0 Then
                                BuildBreakTables()
                                ReportPrinter.WriteSectionBreaks(Header)
                            End If
                            FinishTabulation()
                        Next Left
                    Next CurrentRow

                Case PrintOptions.[On]
                    ' The page range is zeroed only for this branch, and Extent and Length put it
                    ' back at exit.
                    ReportSettings.StartPage = 0
                    ReportSettings.EndPage = 0
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, ReportSettings.MessageTexts(114))
                    End With
                    ReportPrinter.ResetPageTitle(Header.Ptt)
                    ReportSettings.PageLayout.PageBreakFlag = 0
                    RowSpan = 0
                    BreakParams(1).NumVars = 2
                    ' Only two slots are needed: the row variable at 1 (Width) and the column
                    ' variable at 2 (Choice).
                    ReDim Preserve Factors(BreakParams(1).NumVars)
                    Width = 1
                    Choice = 2
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(894348))
                    End With
                    ProgressReporter.DoEvents()
                    BuildBreakTable()

                    ' BuildBreakTable's result is treated as a failure when Footer is non-empty
                    ' afterwards, and ShowError then ends the run.
                    If Footer <> "" Then
                        GoTo ShowError
                    End If
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1068505))
                    End With
                    ReportSettings.PageLayout.OutputWidth = BreakParams(1).NumBreaks + 6
                    Header.Ptt.Title = StringTable.GetString(867810)
                    Header.Ptt.Line3a = StringTable.GetString(670672)
                    ' The names come from the Factors slots filled by BuildBreakTable, not from
                    ' GetVariableName as in the Off branch.
                    Comment = Factors(Choice).VarName
                    Header.Ptt.Line3b = Comment
                    Header.Ptt.Line4a = StringTable.GetString(670901)
                    Unit = Factors(Width).VarName
                    Header.Ptt.Line4b = Unit
                    Heading = Comment & StringTable.GetString(560761) & Unit
                    If Selected <> 0 Then
                        BuildBreakTables()
                        ReportPrinter.WriteSectionBreaks(Header)
                    End If
                    FinishTabulation()

            End Select

            ProgressReporter.DoEvents()
            ' Runs after either branch to reserve section slots and write the settings report to
            ' the panel.
            ReportPrinter.ReserveSectionSlots(0, Mode, Sections, ColumnLabels)

            Panel.WriteProcSettingsReport(1, Header)
' This label serves both the normal path and the path resumed from ErrorHandler: it restores the
' page range, refreshes the display and resets the cursor.
ErrExit:

            ReportSettings.StartPage = Extent
            ReportSettings.EndPage = Length
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = System.Windows.Forms.Cursors.Default

            Exit Sub
ErrorHandler:
            Cursor.Current = System.Windows.Forms.Cursors.Default
            StringSplitter.ShowFatalError()

            Resume ErrExit
' Restores the page range and cursor and shows Footer in a message box; unlike ErrExit, no page
' refresh is made here.
ShowError:
            ReportSettings.StartPage = Extent
            ReportSettings.EndPage = Length
            Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(Footer, StringTable.GetString(559147), MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Sub

    End Class
End Namespace
