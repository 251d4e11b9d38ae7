' Builds a paged report for one procedure from the passed cell records. It reads sample texts,
' counts and option flags from fixed entry indices into fields of the partial class, resolves the
' response variables and factors, and then runs the calculation steps (formula derivation, line
' values, analysis, solution) in that order. Flag entries then choose which sections, plots and
' tables are written. Validation problems put a message in Text18 and jump to ShowMessage. Runtime
' errors go to ProcErr, which restores the cursor and resumes at ProcEnd so the page display is
' still refreshed.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9
	Friend Sub BuildPageReport(ByRef procNo As Integer, ByRef cellRecords() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)
        Dim I As Integer
        Dim J As Integer
        Entries = cellRecords
		_panel = panelForm
		ReportPrinter.InitializeRuler(CurrentHeight.TitleRuler)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' Errors raised by the ruler setup and cursor change above this handler are not caught
        ' here and pass to the caller.
        On Error GoTo ProcErr
        InitializeRulers()
        ValueTools.LoadStrings(procNo, Labels06)
		Text19 = CStr(Entries(24).Values(0))
		ProgressReporter.DoEvents()
		ControlChartRules.ParseSampleText(Entries(23).Values(0), Number115, Real35)
		ControlChartRules.ParseSampleText(Entries(3).Values(0), Number115, Real34)

        ControlChartRules.ParseSampleText(Entries(4).Values(0), Number114, Real33)
		' Real32 is the absolute gap between the values parsed from entries 4 and 3. For example,
		' 5 and 7.5 give 2.5.
		Real32 = Math.Abs(Real33 - Real34)
        ControlChartRules.ParseSampleText(Entries(5).Values(0), Number113, Real31)
		Number112 = CInt(Entries(13).Values(0))
		Number111 = CInt(Entries(14).Values(0))
		ReDim Indices03(0)
        ' Indices03 is cut back to a single slot before the parse fills it. Number110 receives the
        ' number of indices found, and the rest of the method uses it as the response count.
        SpecParser.ParseIndexList(1, Entries(1).Values(0), ReportSettings.SheetColumnCount, Number110, Indices03, False, "")
		ColumnWriter.LoadFactors(Factors03, 6, 0, Number109, Entries)
		Number117 = 0


        ' With no factor from entry 6, a single response sets Number117 to 1, which later skips
        ' the sections at BuildSectionTable to WriteVarianceComponents. With a factor, only one response is
        ' accepted.
        If Number109 = 0 Then
            If Number110 = 1 Then Number117 = 1
        Else
            If Number110 > 1 Then
                Text18 = StringTable.GetString(1069510)
                GoTo ShowMessage
            End If
        End If

        ' Arrays here are used from index 1, so slot 0 of Factors01 stays unused and Number110
        ' slots are filled by the loop.
        ReDim Factors01(Number110)

        For Number116 = 1 To Number110
            Factors01(Number116).Var.VarNo = Indices03(Number116)
            ColumnWriter.ResolveVariable(Factors01(Number116))
        Next

        ' A single response labels the report with its own factor and the first factor from entry
        ' 6. Several responses use a fixed string and the entry 24 text instead.
        If Number110 = 1 Then
            _baseName = ColumnWriter.FormatFactor(Factors01(1), Number112, 0)
            Text16 = ColumnWriter.FormatFactor(Factors03(1), Number112, 0)

        Else
            _baseName = StringTable.GetString(1069676)
            Text16 = Text19

        End If
        Number108 = 0
        ReportSettings.PageLayout.OutputWidth = 100
        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(CurrentHeight)
        Number107 = 1
        CurrentItem.FactorCount = 0
        CurrentItem.TermCount = 0


        CurrentItem.ValidCount = 0
        CurrentItem.FixedCount = 0
        CurrentItem.CellCount = 0
        CurrentItem.Title = ""
        ReDim _dimensions(10)
        ReDim Indices06(10)
        ReDim Indices07(10)
        ReDim Indices08(10)
        Number116 = 1
        ColumnWriter.LoadFactors(_factors, 2, 0, CurrentItem.FactorCount, Entries)
        ' If entry 2 gives no factor, the run stops with message 111.
        If CurrentItem.FactorCount < 1 Then
            Text18 = Labels06(111)
            GoTo ShowMessage
        End If
        ' The factor counts are forced to 2 whatever LoadFactors reported. Slot 2 is replaced by
        ' the entry 6 factor only when one was loaded.
        _factors(1).Fixed = 1
        Text15 = ColumnWriter.FormatFactor(_factors(1), Number112, 0)
        If Number109 > 0 Then _factors(2) = Factors03(1)
        CurrentItem.FixedCount = 2
        CurrentItem.FactorCount = 2
        Number106 = 0
        Text14 = StringTable.GetString(638103)
        Number105 = CInt(Entries(20).Values(0))
        Number104 = CInt(Entries(30).Values(0))
        Number121 = CInt(Entries(37).Values(0))
        Number103 = CInt(Entries(50).Values(0))
        Number123 = CInt(Entries(57).Values(0))
        Number102 = CInt(Entries(40).Values(0))
        Number122 = CInt(Entries(47).Values(0))
        IntegerValue101 = CInt(Entries(19).Values(0))
        Number100 = CInt(Entries(18).Values(0))
        Number99 = CInt(Entries(16).Values(0))
        Number98 = CInt(Entries(17).Values(0))
        Number97 = CInt(Entries(15).Values(0))
        Number96 = CInt(Entries(21).Values(0))
        Number95 = CInt(Entries(8).Values(0))
        ' An entry 8 value of 1 maps to 0, and any other value maps to 2. The loop below uses this
        ' to choose the text for unselected options.
        If Number95 = 1 Then Number95 = 0 Else Number95 = 2
        Number94 = 4
        ReDim Labels01(Number94)

        ' Entries 9 through 12 feed Labels01(1..4). A value of 0 gives one of two fixed texts. A
        ' value n gives a decimal format built from n-1, so an entry 10 value of 3 calls
        ' GetDecimalFormat(2, 20, True) for Labels01(2).
        For Number93 = 1 To Number94
            Number116 = CInt(Entries(8 + Number93).Values(0))

            Select Case Number116
                Case 0 'Not Selected
                    If Number95 = 2 Then
                        Labels01(Number93) = StringTable.GetString(180486)
                    Else
                        Labels01(Number93) = StringTable.GetString(2549)
                    End If
                Case Else
                    Labels01(Number93) = IndexHelper.GetDecimalFormat(Number116 - 1, 20, True)
            End Select
        Next


        ProgressReporter.DoEvents()
        Number57 = CellWriter.GetCount()
        _rowCount = Number57
        Number91 = 1
        Number90 = _rowCount

        ' With no rows from CellWriter, nothing can be computed, so the run stops with message 29.
        If Number90 <= 0 Then
            Text18 = Labels06(29)
            GoTo ShowMessage
        End If
        ' Entry 7 is read as a percentage. For example, 5 gives Real30 = 1 - 0.05 = 0.95, which is
        ' then formatted into Text13.
        Real30 = 1 - MathHelper.ReadDouble(Entries(7).Values(0)) / 100.0

        Text13 = Format(Real30, StringTable.GetString(896363))
        _factors(2).Fixed = 1
        Number89 = 3
        ReDim Indices09(3)
        ' The third factor is marked -1 and listed first in Indices09, which BuildLabelTable
        ' receives along with the two factors marked 1.
        _factors(Number89).Fixed = -1
        Indices09(1) = Number89


        TableBuilder.BuildLabelTable(CurrentItem.FactorCount, Number89, CurrentItem.TermCount, Number88, Grid03, Grid02, Indices09, Indices18, _factors)


        Number87 = 0
        ValueFormatter.TrimText(Text14, StringTable.GetString(50054))
        Text14 = UCase(Text14)


        Number86 = Len(Text14)

        ' The test is a string ordering comparison rather than an equality check. Any trimmed,
        ' upper-cased text that sorts at or before the reference string stops the run.
        If Text14 <= StringTable.GetString(50054) Then
            Text18 = Labels06(69)
            GoTo ShowMessage
        End If


        ' Every one of the Number88 terms from BuildLabelTable starts with a weight of 1 in
        ' Indices15.
        ReDim Indices15(Number88)
        For Number116 = 1 To Number88
            Indices15(Number116) = 1
        Next

        Number87 = Number88
        Text12 = ""
        Text11 = ""
        ProgressReporter.DoEvents()
        TableBuilder.DeriveFormulas(CurrentItem, _factors, Number88, Number89, Indices15, Grid02, Labels05, Indices04, Grid03)
        InitializeNotes()
        ' InitializeNotes, and RunAnalysis below, report problems only through Text18. A non-empty
        ' Text18 after either step ends the run with that message.
        If Len(Text18) > 0 Then GoTo ShowMessage
        ProgressReporter.DoEvents()
        ComputeLineValues()
        ProgressReporter.DoEvents()
        RunAnalysis()
        If Len(Text18) > 0 Then GoTo ShowMessage
        ProgressReporter.DoEvents()

        ' Without valid cells, no section is written, but the slot reservation and the settings
        ' report after this block still run.
        If CurrentItem.ValidCount > 0 Then
            ComputeSolution()
            ProgressReporter.DoEvents()
            If Number104 <> 0 Then BuildReport()
            ProgressReporter.DoEvents()
            If Number102 <> 0 Then BuildFactorBoxPlots()
            ProgressReporter.DoEvents()
            If Number103 <> 0 Then BuildLevelBoxPlots()
            ' The page title and header lines are set only while Number108 is still 0. Number108
            ' was cleared near the top, and setting it to 1 stops a second setup.
            If Number108 = 0 Then
                Number108 = 1
                ReportSettings.PageLayout.CurrentPage = 0
                CurrentHeight.Ptt.Title = Labels06(1)
                CurrentHeight.Ptt.Line1a = StringTable.GetString(1069699)
                ReportSettings.PageLayout.PageBreakFlag = 0
            End If
            ProgressReporter.DoEvents()
            ' With several responses, the title lists them all.
            If Number110 = 1 Then
                ReDim Indices01(1)
                Indices01(1) = Factors01(1).Var.VarNo
            Else
                Indices01 = Indices03
            End If
            CurrentHeight.Ptt.Line1b = CellWriter.BuildVariableList(Number110, Indices01, Number112, 0, 0)
            WriteStandardSectionsPage()
            ProgressReporter.DoEvents()
            If Number105 <> 0 Then WriteSummaryRows()
            If IntegerValue101 <> 0 Then WriteGroupMeans()
            If Number100 <> 0 Then WriteVarianceTable()
            ' Number117 is 1 only for a single response with no entry 6 factor. In that case these
            ' three sections are skipped.
            If Number117 = 0 Then
                If Number99 <> 0 Then BuildSectionTable()
                ProgressReporter.DoEvents()

                If Number98 <> 0 Then WriteVarianceIntervals()
                If Number97 <> 0 Then WriteVarianceComponents()
                ProgressReporter.DoEvents()
            End If

            If Number96 <> 0 Then WriteDetailRows()
            ProgressReporter.DoEvents()

            If Number104 <> 0 Or Number102 <> 0 Or Number103 <> 0 Then
                Number75 = Number76 + Number77 + Number78 + Number79 + Number80 + Number81

                ReDim Labels07(Number75)
                For J = 1 To Number76
                    Labels07(J) = Labels08(J)
                Next

                I = I + Number76

                For J = 1 To Number77
                    Labels07(I + J) = Labels09(J)
                Next

                I = I + Number77

                For J = 1 To Number78
                    Labels07(I + J) = Labels10(J)
                Next

                I = I + Number78

                For J = 1 To Number79
                    Labels07(I + J) = Labels11(J)
                Next

                I = I + Number79

                For J = 1 To Number80
                    Labels07(I + J) = Labels12(J)
                Next

                I = I + Number80

                For J = 1 To Number81
                    Labels07(I + J) = Labels13(J)
                Next

                I = I + Number81
                CurrentHeight.FirstSectionTitle = 1
                CurrentHeight.PictureSizeFlag = 0
                ReportPrinter.WritePictureSection(Number75, Labels06(77), 77, 76, 9, Labels07, Number74, Labels06, Rulers, SectionLists, CurrentHeight)
            End If
            ProgressReporter.DoEvents()
        End If
        ' Reached whether or not any output was produced, so section slots and the settings report
        ' are always written on a normal finish.
        ReportPrinter.ReserveSectionSlots(0, Number74, SectionLists, Labels06)
        _panel.WriteProcSettingsReport(1, CurrentHeight)
ProcEnd:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Resume ProcEnd clears the error state and lets the page refresh and cursor reset still take
' place.
ProcErr:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume ProcEnd
' The validation path shows its message and leaves without refreshing the page display.
ShowMessage:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(Text18)
    End Sub
End Class
End Namespace
