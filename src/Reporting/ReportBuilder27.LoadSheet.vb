' Turns the on-screen entries of a panel into report settings, checks the chosen variables and
' then writes the report sections. LoadSheet reads each setting from ParagraphValues(0) of a fixed
' slot in the CellRecord array and stores it in class-level fields. It then fills Labels and
' Values in a fixed order: first group, second group, third variable, extra column. The section
' writers called afterwards take no arguments and work from those shared fields, so they must run
' after this loading step, and selectors such as SectionKind and ExtraKind are set just before
' each call. Validation failures jump to L2 and runtime errors to L1.
Imports FENBEFEN.Enums

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder27

    'Private Variables

    Friend Sub LoadSheet(ByRef d As Integer, ByRef e() As ReportTypes.CellRecord, ByRef g As FENBEFEN.PanelFrm)
        ' Arrays are reference types, so PlotVariables refers to the caller's array and every
        ' later slot read goes through it.
        PlotVariables = e
        _panel = g

        'Initialize the ruler
        ReportPrinter.InitializeRuler(Header.TitleRuler)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim RowHeaders(4)
        RowStart = 0 'reset last code value
        ' The handler is armed only from here on, so a runtime error in the ruler, cursor or ReDim
        ' steps above is not routed to L1.
        On Error GoTo L1

        ValueTools.LoadReportTexts(d, ReportTexts)

        'Setting up screen variables
        ConvertedValue = PlotVariables(9).ParagraphValues(0)
        AbsScale = Math.Abs(MathHelper.ReadDouble(PlotVariables(20).ParagraphValues(0)))
        'converts screen entries into variables
        OrientationMode = PlotVariables(10).ParagraphValues(0)
        ' Slot 10 collapses to two modes: an entry of 1 becomes 0, and any other value, 0
        ' included, becomes 2.
        If OrientationMode = 1 Then OrientationMode = 0 Else OrientationMode = 2
        ModeIndex = PlotVariables(8).ParagraphValues(0)
        ReDim GroupNames(2)
        GroupNames(1) = Trim(PlotVariables(18).ParagraphValues(0))
        GroupNames(2) = Trim(PlotVariables(19).ParagraphValues(0))
        FirstSectionCount = PlotVariables(11).ParagraphValues(0)
        SecondSectionCount = PlotVariables(12).ParagraphValues(0)
        ThirdSectionCount = PlotVariables(13).ParagraphValues(0)
        ExtraFlag = PlotVariables(14).ParagraphValues(0)
        ExtraCountA = PlotVariables(15).ParagraphValues(0)
        SecondExtraCount = PlotVariables(16).ParagraphValues(0)
        PlotMode = PlotVariables(17).ParagraphValues(0)

        'Expand points
        Select Case PlotMode
            ' PlotMode decides which groups get a mask of -1: 3 sets both, 1 only the second, 2
            ' only the first, and any other value, including 0, clears both.
            Case 3
                FirstGroupMask = -1 'sets the point expansion and direction
                SecondGroupMask = -1
            Case 1
                FirstGroupMask = 0
                SecondGroupMask = -1
            Case 2
                FirstGroupMask = -1
                SecondGroupMask = 0
            Case Else
                SecondGroupMask = 0
                FirstGroupMask = 0
        End Select

        UnitMode = PlotVariables(7).ParagraphValues(0)
        ' Example: UnitMode 1 gives ScaleFactor 100, while any value other than 0 or 1, negative
        ' ones included, falls into the 1000 case.
        Select Case UnitMode
            Case 0
                ScaleFactor = 1
                UnitLabel = StringTable.GetString(920022)
            Case 1
                UnitLabel = StringTable.GetString(920041)
                ScaleFactor = 100
            Case Else
                UnitLabel = StringTable.GetString(920060)
                ScaleFactor = 1000
        End Select

        ' CInt rounds the parsed double to the nearest integer, and halves go to the even value,
        ' so 4.5 gives 4.
        RowCount2 = CInt(MathHelper.ReadDouble(PlotVariables(6).ParagraphValues(0)))

        ProgressReporter.DoEvents()
        ' NextRow and RowLimit sit one past RowCount2, while ColumnLimit equals it: a count of 5
        ' gives 6, 6 and 5.
        NextRow = RowCount2 + 1
        RowLimit = RowCount2 + 1
        ColumnLimit = RowCount2
        'get the variable names

        CellWriter.ReadVariables(PlotVariables(1).ParagraphValues(0), 0, 0, FirstGroupCount, PrimaryFactors)

        ' Only the first group must be non-empty; the second, third and extra-column reads below
        ' may return zero and still pass.
        If FirstGroupCount < 1 Then
            ErrorMessage = ReportTexts(37)
            GoTo L2
        End If

        CellWriter.ReadVariables(PlotVariables(2).ParagraphValues(0), 0, 0, SecondGroupCount, SecondFactors)
        CellWriter.ReadVariables(PlotVariables(3).ParagraphValues(0), 0, 0, ThirdGroupFlag, ThirdFactors)
        CellWriter.ReadVariables(PlotVariables(4).ParagraphValues(0), 0, 0, ExtraColumnFlag, ColumnFactors)
        VarLimit = CellWriter.GetCount()
        ' ThirdGroupFlag and ExtraColumnFlag act as counts of 0 or 1, since only index 1 of their
        ' factor arrays is read later. Example: 3 + 2 + 1 + 1 gives TotalVarCount 7.
        GroupTotal = FirstGroupCount + SecondGroupCount + ThirdGroupFlag
        TotalVarCount = GroupTotal + ExtraColumnFlag 'number of variables
        ' assign memory
        ReDim Values(TotalVarCount)
        ' Both arrays are used from index 1 and slot 0 stays empty. Primary factors fill
        ' 1..FirstGroupCount, second-group factors follow, then the third variable and the extra
        ' column take the next slots.
        ReDim Labels(TotalVarCount)
        'Find the largest variable number from the data set
        MaxVarNo = 0
        ' The observation count of the first primary variable is the reference value. Every
        ' selected variable must report the same count, or the load stops with an error naming
        ' that variable's label.
        CurrentVarGroup = CellWriter.CountObservations(PrimaryFactors(1).Var.VarNo, VarLimit)

        For _rowIndex = 1 To FirstGroupCount
            Labels(_rowIndex) = ColumnWriter.FormatFactor(PrimaryFactors(_rowIndex), ConvertedValue, 0)
            Values(_rowIndex) = PrimaryFactors(_rowIndex).Var
            If MaxVarNo < PrimaryFactors(_rowIndex).Var.VarNo Then
                'calculates maximum variable number
                MaxVarNo = PrimaryFactors(_rowIndex).Var.VarNo
            End If
            ' test for invalid variable numbers
            If CurrentVarGroup <> CellWriter.CountObservations(PrimaryFactors(_rowIndex).Var.VarNo, VarLimit) Then
                ErrorMessage = ReportTexts(44) & StringTable.GetString(50054) & Labels(_rowIndex) & StringTable.GetString(50054) & ReportTexts(43)
                GoTo L2
            End If
        Next _rowIndex

        For _rowIndex = 1 To SecondGroupCount
            ' SecondIndex offsets past the first group, so with 3 primary factors the first
            ' second-group factor lands at index 4.
            SecondIndex = _rowIndex + FirstGroupCount
            Labels(SecondIndex) = ColumnWriter.FormatFactor(SecondFactors(_rowIndex), ConvertedValue, 0)
            Values(SecondIndex) = SecondFactors(_rowIndex).Var
            If MaxVarNo < SecondFactors(_rowIndex).Var.VarNo Then
                'calculates maximum variable number
                MaxVarNo = SecondFactors(_rowIndex).Var.VarNo
            End If
            ' test for invalid variable numbers
            If CurrentVarGroup <> CellWriter.CountObservations(SecondFactors(_rowIndex).Var.VarNo, VarLimit) Then
                ErrorMessage = ReportTexts(44) & StringTable.GetString(50054) & Labels(SecondIndex) & StringTable.GetString(50054) & ReportTexts(43)
                GoTo L2
            End If
        Next _rowIndex

        ' Recomputed so that SecondIndex points at the last filled slot even when the second-group
        ' loop did not run.
        SecondIndex = SecondGroupCount + FirstGroupCount
        If ThirdGroupFlag = 1 Then
            SecondIndex = SecondIndex + 1
            Labels(SecondIndex) = ColumnWriter.FormatFactor(ThirdFactors(1), ConvertedValue, 0)
            Values(SecondIndex) = ThirdFactors(1).Var
            If MaxVarNo < ThirdFactors(1).Var.VarNo Then
                'calculates maximum variable number
                MaxVarNo = ThirdFactors(1).Var.VarNo
            End If
            If CurrentVarGroup <> CellWriter.CountObservations(ThirdFactors(1).Var.VarNo, VarLimit) Then
                ErrorMessage = ReportTexts(44) & StringTable.GetString(50054) & Labels(SecondIndex) & StringTable.GetString(50054) & ReportTexts(43)
                GoTo L2
            End If
        End If
        If ExtraColumnFlag = 1 Then
            SecondIndex = SecondIndex + 1
            Labels(SecondIndex) = ColumnWriter.FormatFactor(ColumnFactors(1), ConvertedValue, 0)
            Values(SecondIndex) = ColumnFactors(1).Var
            ' The extra column's InternalType is set to TextOrNumeric after the assignment,
            ' whatever type ColumnFactors(1).Var carried.
            Values(SecondIndex).InternalType = _InternalType.TextOrNumeric
            If MaxVarNo < ColumnFactors(1).Var.VarNo Then
                'calculates maximum variable number
                MaxVarNo = ColumnFactors(1).Var.VarNo
            End If
            If CurrentVarGroup <> CellWriter.CountObservations(ColumnFactors(1).Var.VarNo, VarLimit) Then
                ErrorMessage = ReportTexts(44) & StringTable.GetString(50054) & Labels(SecondIndex) & StringTable.GetString(50054) & ReportTexts(43)
                GoTo L2
            End If
        End If

        ' Parameters is sized by the largest variable number seen, not by the number of variables,
        ' so it can be indexed directly by VarNo.
        ReDim Parameters(MaxVarNo)

        ReportPrinter.ResetDocument(Header)
        ProgressReporter.DoEvents()
        InitializeRulers()
        SetPageTitle()
        ProgressReporter.DoEvents()

        ' The main branch needs more than one observation and at least two primary variables;
        ' otherwise only the notes and settings below are written.
        If CurrentVarGroup > 1 And FirstGroupCount > 1 Then 'this is the main portion of the procedure
            BuildStatistics()
            ProgressReporter.DoEvents()
            ' Fewer than two active rows leave the analysis arrays unallocated: notes and settings only.
            If (FirstGroupCount2 > 1) And (FirstGroupCount > 1) Then
            If FirstSectionCount > 0 Then
                ' SectionKind is set before each call, so the same WriteProfileTable runs up to three
                ' times.
                SectionKind = 1
                WriteProfileTable()
                ProgressReporter.DoEvents()
            End If
            If SecondSectionCount > 0 Then
                SectionKind = 2
                WriteProfileTable()
            End If
            ProgressReporter.DoEvents()
            If ThirdSectionCount > 0 Then
                SectionKind = 3
                WriteProfileTable()
                ProgressReporter.DoEvents()
            End If

            'summary
            ComputeWeights()

            ' ComputeWeights runs whenever the inner branch is reached, before the optional
            ' summary table and plot passes.
            If ExtraFlag <> 0 Then
                BuildSummaryTable()
            End If
            If ExtraCountA <> 0 Then
                ' As with SectionKind, ExtraKind and ExtraCount are set before each RunPlotPasses
                ' call, so the second pass overwrites the values used by the first.
                ExtraKind = 1
                ExtraCount = ExtraCountA
                RunPlotPasses()
            End If
            If SecondExtraCount <> 0 Then
                ExtraKind = 2
                ExtraCount = SecondExtraCount
                RunPlotPasses()
            End If
            If PlotMode <> 0 Then
                BuildPlot()
                ' RowStart was reset to 0 at the start of the load, so the picture section is
                ' written only when the calls since then have raised it above 0.
                If RowStart > 0 Then
                    Header.FirstSectionTitle = 1
                    ReportPrinter.WritePictureSection(RowStart, ReportTexts(36), 36, 56, 10, RowHeaders, SectionCount, ReportTexts, _rulers, Sections, Header)
                End If

            End If
            End If

        End If


        ' The notes and the settings report are written whether or not the main branch ran. A
        ' validation failure skips them because it jumps straight to L2.
        NoteWriter.AppendText(_panel.RichTextBox_Notes, ReportTexts(33)) 'Input notes
        ReportPrinter.ReserveSectionSlots(NotesFlag, SectionCount, Sections, ReportTexts)
        _panel.WriteProcSettingsReport(1, Header)
L0:
        ' Normal completion and the L1 handler both end here, refreshing the page and restoring
        ' the cursor.
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
L1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError() 'finalizes error processing
        ' Resume L0 clears the error state and continues at the refresh, so the page display is
        ' still refreshed after a runtime error.
        Resume L0
L2:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' The L2 path ends after the message box without refreshing the page or writing notes.
        MsgBox(ErrorMessage) 'shows the error message to the user
    End Sub

End Class
End Namespace
