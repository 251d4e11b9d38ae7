' Reads numeric report settings from fixed positions in the cell records into class fields, builds
' the title and status text, and then runs a fixed chain of calculation and printing steps, some
' of them turned on by option flags. The steps share their data through class fields and report a
' failure by leaving `_errorMessage` non-empty. After each step that can fail, the chain checks
' that field and jumps to L1, which restores the cursor and shows the message. Runtime errors go
' to ErrorCatch, which shows a fatal error and resumes at L0 to refresh the page display. The wait
' cursor is reset on all three exits.
Namespace Reporting
Friend NotInheritable Partial Class SpectrumReport

    ''' <summary>
    ''' `Ps` is only passed on to `LoadProcedureLabels`. `IV` and `PanelMgr` are kept in fields so
    ''' the later steps and the closing settings report can reach them.
    ''' </summary>
    Friend Sub LoadAndCalculate(ByRef Ps As Integer, ByRef IV As ReportTypes.CellRecord(), ByRef PanelMgr As FENBEFEN.PanelFrm)

        _items = IV
        _panel = PanelMgr

        ReportPrinter.InitializeRuler(_document.TitleRuler)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ReportSettings.RulerCounter = 0

        ReDim TextList(1)
        ReDim LabelList(4)

        ' The handler is set only here, so a runtime error in the ruler setup or the ReDims above
        ' is not routed to ErrorCatch.
        On Error GoTo ErrorCatch

        ValueTools.LoadProcedureLabels(Ps, _labels)

        ' Every setting comes from the first `ParagraphValues` entry at a fixed index, so `IV`
        ' needs at least 79 entries (index 78 is read). Values that go through `ReadDouble` and
        ' then `CInt` use banker's rounding, so 2.5 becomes 2.
        LengthA = CInt(_items(32).ParagraphValues(0))

        LengthB = CInt(_items(30).ParagraphValues(0))

        _logScale = CInt(_items(2).ParagraphValues(0))

        _fixedCount = CInt(MathHelper.ReadDouble(_items(5).ParagraphValues(0)))

        FlagK = CInt(_items(6).ParagraphValues(0))

        _midCount = CInt(MathHelper.ReadDouble(_items(7).ParagraphValues(0)))

        _lowCount = CInt(MathHelper.ReadDouble(_items(8).ParagraphValues(0)))

        RoundedH = CInt(_items(9).ParagraphValues(0))

        _highCount = CInt(MathHelper.ReadDouble(_items(10).ParagraphValues(0)))

        FlagSideB = CInt(_items(3).ParagraphValues(0))

        FlagSideA = CInt(_items(4).ParagraphValues(0))

        ' When `_lowCount`, `RoundedH` and `_highCount` are all 0, items 11 and 12 are never read,
        ' and `Period`, `_groupCount` and `PhaseMax` stay 0.
        If (_lowCount + RoundedH + _highCount) = 0 Then
            Period = 0
            _groupCount = 0
            PhaseMax = 0
        Else
            Period = CInt(MathHelper.ReadDouble(_items(11).ParagraphValues(0)))
            _groupCount = Period
            PhaseMax = CInt(MathHelper.ReadDouble(_items(12).ParagraphValues(0)))
        End If

        PhaseBase = CInt(MathHelper.ReadDouble(_items(13).ParagraphValues(0)))

        ExtraSteps = CInt(MathHelper.ReadDouble(_items(18).ParagraphValues(0)))

        RoundedA = CInt(MathHelper.ReadDouble(_items(14).ParagraphValues(0)))

        MeasureC = MathHelper.ReadDouble(_items(15).ParagraphValues(0))

        MeasureB = MathHelper.ReadDouble(_items(16).ParagraphValues(0))

        _confidence = MathHelper.ReadDouble(_items(19).ParagraphValues(0))

        OptionFlagH = CInt(_items(20).ParagraphValues(0))

        OptionFlagG = CInt(_items(43).ParagraphValues(0))

        OptionFlagF = CInt(_items(17).ParagraphValues(0))

        OptionFlagE = CInt(_items(44).ParagraphValues(0))

        OptionFlagD = CInt(_items(45).ParagraphValues(0))

        OptionFlagC = CInt(_items(46).ParagraphValues(0))

        OptionFlagB = CInt(_items(47).ParagraphValues(0))

        OptionFlagA = CInt(_items(48).ParagraphValues(0))

        SectionIndex = CInt(_items(49).ParagraphValues(0))

        ' `ReadVariables` fills `ValueCount` and `_factors`. The lines below use `_factors(1)`, so
        ' at least one factor is expected at index 1.
        CellWriter.ReadVariables(_items(1).ParagraphValues(0), 0, 0, ValueCount, _factors)

        _valueIndex = _factors(1).Var.VarNo

        ReportTitle = ColumnWriter.FormatFactor(_factors(1), SectionIndex, 0)

        RawSectionText = ReportTitle

        If _logScale = 1 Then
            ReportTitle = StringTable.GetString(907872) & ReportTitle & StringTable.GetString(36888)
        End If

        ' Side A takes precedence when both side flags are 1.
        If FlagSideA = 1 Then
            ReportTitle = ReportTitle & StringTable.GetString(907885)
        ElseIf FlagSideB = 1 Then
            ReportTitle = ReportTitle & StringTable.GetString(907898)
        End If

        ProgressReporter.DoEvents()

        PrefixCode = SpecParser.ReadFirstValue(0, _items(74).ParagraphValues(0))

        InfixCode = SpecParser.ReadFirstValue(0, _items(75).ParagraphValues(0))

        SecondCode = SpecParser.ReadFirstValue(0, _items(76).ParagraphValues(0))

        SuffixCode = SpecParser.ReadFirstValue(0, _items(77).ParagraphValues(0))

        ' This sum is passed later to `ReserveSectionSlots`.
        CombinedCode = PrefixCode + InfixCode + SecondCode + SuffixCode

        ProgressReporter.DoEvents()

        ' `Labels` is sized to `ValueCount`, but only entry 1 is filled here.
        ReDim Labels(ValueCount)

        Labels(1) = _factors(1).Var

        MaxIndex = CellWriter.GetCount()

        FactorCount = CellWriter.CountObservations(_valueIndex, MaxIndex)

        FactorTotal = FactorCount

        CellSeparator = CInt(_items(50).ParagraphValues(0))

        ' A setting of 1 maps to separator 0 and any other value maps to 2. This choice picks the
        ' status text when `StatusCode` is 0.
        If CellSeparator = 1 Then
            CellSeparator = 0
        Else
            CellSeparator = 2
        End If

        StatusCode = CInt(_items(78).ParagraphValues(0))

        Select Case StatusCode
            Case 0
                If CellSeparator = 2 Then
                    StatusText = StringTable.GetString(180486)
                Else
                    StatusText = StringTable.GetString(2549)
                End If
            Case 1
                StatusText = New String("#"c, 10) & StringTable.GetString(5586)
            Case Else
                ' Appends `StatusCode - 1` zeros, so a code of 3 gives two. A negative code makes
                ' the `String` constructor throw, which lands in ErrorCatch.
                StatusText = New String("#"c, 10) & StringTable.GetString(248804) & New String("0"c, StatusCode - 1)
        End Select

        ' The document is cleared before the templates and title block are written into it.
        ReportPrinter.ResetDocument(_document)

        LoadRulerTemplates()

        ApplyTitleBlock()

        ProgressReporter.DoEvents()

        PrepareSeries()

        If Len(_errorMessage) > 0 Then GoTo L1

        ProgressReporter.DoEvents()

        ' A count of 4 stops the report with a message. A count of 5 or more goes on to the trend
        ' statistics.
        Select Case _outputCount
            Case Is < 5
                _errorMessage = StringTable.GetString(822747)

                GoTo L1
            Case Else
                ComputeTrendStatistics()
        End Select

        ProgressReporter.DoEvents()

        RemoveTrend()

        ProgressReporter.DoEvents()

        RunDifferencingPasses()

        If Len(_errorMessage) > 0 Then GoTo L1

        ProgressReporter.DoEvents()

        InitializeAndSolve()

        If Len(_errorMessage) > 0 Then GoTo L1

        ProgressReporter.DoEvents()

        ' Options H and G run only when the flag is exactly 1. The other option flags run on any
        ' nonzero value.
        If OptionFlagH = 1 Then PrintResultTable()

        PrintSummary()

        ProgressReporter.DoEvents()

        PrintDetailTable()

        ProgressReporter.DoEvents()

        If OptionFlagG = 1 Then BuildMatrix()

        ProgressReporter.DoEvents()

        FitCurve()

        If Len(_errorMessage) > 0 Then GoTo L1

        ProgressReporter.DoEvents()

        ComputeAutocorrelation()

        ProgressReporter.DoEvents()

        ApplyRowFormatting()

        ProgressReporter.DoEvents()

        If OptionFlagF <> 0 Then PrintComparison()

        ProgressReporter.DoEvents()

        If OptionFlagE <> 0 Then
            BuildFirstPlot()
            If Len(_errorMessage) > 0 Then GoTo L1
        End If

        ProgressReporter.DoEvents()

        WriteFirstTitle()

        If OptionFlagD <> 0 Then PrintHeader()

        ' The second title is written only together with the second plot, while the first title is
        ' always written.
        If OptionFlagC <> 0 Then
            BuildSecondPlot()
            If Len(_errorMessage) > 0 Then GoTo L1
            ProgressReporter.DoEvents()
            WriteSecondTitle()
            ProgressReporter.DoEvents()
        End If

        If OptionFlagB <> 0 Then PrintSectionTable()

        ProgressReporter.DoEvents()

        ReportPrinter.ReserveSectionSlots(CombinedCode, ResultCode, _sections, _labels)

        _panel.WriteProcSettingsReport(1, _document)

' Reached both after a normal run and after `Resume` from ErrorCatch.
L0:
        ReportPrinter.RefreshPageDisplay(True)

        System.Windows.Forms.Cursor.Current = Cursors.Default

        Exit Sub

ErrorCatch:

        System.Windows.Forms.Cursor.Current = Cursors.Default

        StringSplitter.ShowFatalError()

        ' `Resume` clears the error state before continuing at L0.
        Resume L0

' The message path ends the Sub without refreshing the page display.
L1:

        System.Windows.Forms.Cursor.Current = Cursors.Default

        MsgBox(_errorMessage, MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' Stores a fixed message in `_errorMessage`. If this runs during a step, the length check that
    ''' follows that step sends `LoadAndCalculate` to L1.
    ''' </summary>
    Private Sub SetErrorMessage()

        _errorMessage = StringTable.GetString(907909)

    End Sub

End Class
End Namespace
