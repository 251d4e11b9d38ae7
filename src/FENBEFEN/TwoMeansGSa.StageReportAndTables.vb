' Builds the final-stage results table for a two-group sequential comparison, turns
' spending-solver output into cumulative information times, and reads numeric grids stored as
' strings in report cell records. WriteStageReport reads the per-stage records in _looks and
' writes through the shared _report object. ComputeInformationTimes fills _cumulativeComplete and
' _completeIncrements from BoundsSolver.ComputeSpending. LoadStageTable and LoadStageRow decode a
' grid string into RecordState labels and copy numeric cells into coefficient arrays.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa


    ''' <summary>
    ''' Writes output only when StageNumber equals NumStagesFinal from _looks(0). It then writes the
    ''' title block, the ruler and tab setup, a section title, a message for the stage's action,
    ''' five header rows and one data row. m is reset to 0 and returns as 1.
    ''' </summary>
    Private Sub WriteStageReport(ByVal StageNumber As Integer, ByRef m As Integer)
        If StageNumber = _looks(0).NumStagesFinal Then
            m = 0
            Dim mF As Integer = 0
            _report.FirstSectionTitle = 1
            If m = 0 Or mF = 0 Then
                mF = 1

                'Horizontal placement
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                Dim Temp1 As Double = 1
                Dim Temp2 As Double = 1
                ' There are ten ruler positions (indexes 0 to 9) for preset 0. cType is passed to
                ' ApplyRulerPreset before ApplyTabStops uses it, so the two calls must stay in
                ' this order.
                Dim cRuler(9) As Double
                cRuler(0) = 0
                cRuler(1) = 0.5
                cRuler(2) = 1.5
                cRuler(3) = Temp2
                cRuler(4) = Temp2
                cRuler(5) = Temp2
                cRuler(6) = Temp2
                cRuler(7) = 0.01
                cRuler(8) = 0.01
                cRuler(9) = 0.01
                Dim [cType] As ReportTypes.RulerType
                ReportPrinter.ApplyRulerPreset(0, cRuler, [cType])
                ReportPrinter.ApplyTabStops([cType], _report)
                ' Formatting is switched to (1,1) for the title and the header rows, and back to
                ' (0,0) for the action message and the data row.
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1332098), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
                ' Only these three actions write a message line. Any other action value writes
                ' nothing here.
                Select Case _looks(StageNumber).Action
                    Case Enums._GSAction.AcceptLastStage
                        ReportPrinter.WriteCells(StringTable.GetString(1332191), 0, _report)
                    Case Enums._GSAction.CrossedLowerEff
                        ReportPrinter.WriteCells(StringTable.GetString(1332282) & StageNumber.ToString() & StringTable.GetString(198807), 0, _report)
                    Case Enums._GSAction.CrossedUpperEff
                        ReportPrinter.WriteCells(StringTable.GetString(1332430) & StageNumber.ToString() & StringTable.GetString(198807), 0, _report)
                End Select
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ' Each header array holds eleven entries, but the WriteRow calls below use only
                ' entries 0 to 6. The fourth and fifth entries of the first line both combine
                ' _group1Label with the same string.
                Dim sLine1() As String = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(918322), _group1Label & StringTable.GetString(29085), _group1Label & StringTable.GetString(29085), "", "", "", "", "", ""}
                Dim sLine2() As String = {StringTable.GetString(553478), StringTable.GetString(340985), StringTable.GetString(1332578), StringTable.GetString(1324110), StringTable.GetString(1324131), StringTable.GetString(894855), "", "", "", "", ""}
                Dim sLine3() As String = {StringTable.GetString(553478), StringTable.GetString(1331051), StringTable.GetString(1332603), StringTable.GetString(840363), StringTable.GetString(840363), StringTable.GetString(894855), "", "", "", "", ""}
                Dim sLine4() As String = {StringTable.GetString(553478), StringTable.GetString(1332628), StringTable.GetString(1332651), StringTable.GetString(1332676), StringTable.GetString(1332676), StringTable.GetString(894855), "", "", "", "", ""}
                Dim sLine5() As String = {StringTable.GetString(191256), StringTable.GetString(1332697), StringTable.GetString(1332720), StringTable.GetString(1332745), StringTable.GetString(1332766), StringTable.GetString(817308), "", "", "", "", ""}
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.WriteRow(sLine1(0), 0, sLine1(1), 0, sLine1(2), 0, sLine1(3), 0, sLine1(4), 0, sLine1(5), 0, sLine1(6), 0, _report)
                ReportPrinter.WriteRow(sLine2(0), 0, sLine2(1), 0, sLine2(2), 0, sLine2(3), 0, sLine2(4), 0, sLine2(5), 0, sLine2(6), 0, _report)
                ReportPrinter.WriteRow(sLine3(0), 0, sLine3(1), 0, sLine3(2), 0, sLine3(3), 0, sLine3(4), 0, sLine3(5), 0, sLine3(6), 0, _report)
                ReportPrinter.WriteRow(sLine4(0), 0, sLine4(1), 0, sLine4(2), 0, sLine4(3), 0, sLine4(4), 0, sLine4(5), 0, sLine4(6), 0, _report)
                ReportPrinter.WriteRow(sLine5(0), 0, sLine5(1), 0, sLine5(2), 0, sLine5(3), 0, sLine5(4), 0, sLine5(5), 0, sLine5(6), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' Reallocating clears every cell to Nothing. Indexes 1 to 6 are filled below, indexes
            ' 7 and 8 stay Nothing, and index 0 is never used.
            ReDim _rowValues(10)

            Dim LineCntr As Integer = 0
            With _looks(StageNumber)
                LineCntr += 1
                _rowValues(LineCntr) = StageNumber.ToString

                LineCntr += 1
                ' Every result cell after the stage number is filled only when both groups have a
                ' positive count. Otherwise that cell stays Nothing from the ReDim above.
                If .M1.N > 0 And .M2.N > 0 Then _
                    _rowValues(LineCntr) = ValueFormatter.FormatValue(.Diff, MeanFormat)

                LineCntr += 1
                If .M1.N > 0 And .M2.N > 0 Then _
                    _rowValues(LineCntr) = ValueFormatter.FormatValue(.Delta0, MeanFormat)

                LineCntr += 1
                ' DeltaCI(1) and DeltaCI(2) go into adjacent columns, cells 4 and 5 of the row.
                If .M1.N > 0 And .M2.N > 0 Then _
                    _rowValues(LineCntr) = ValueFormatter.FormatValue(.DeltaCI(1), MeanFormat)

                LineCntr += 1
                If .M1.N > 0 And .M2.N > 0 Then _
                    _rowValues(LineCntr) = ValueFormatter.FormatValue(.DeltaCI(2), MeanFormat)

                LineCntr += 1
                If .M1.N > 0 And .M2.N > 0 Then _
                    _rowValues(LineCntr) = ValueFormatter.FormatValue(.PValueB, _probFormat)

            End With
            m += 1

            ' Eight cells are written, so the row is one cell wider than the seven-cell header
            ' rows.
            ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _rowValues(8), 0, _report)

            ReportPrinter.WriteSectionBreaks(_report)
        End If

    End Sub


    Private Sub ProcessStageHeader(ByVal StageNumber As Integer, ByRef m As Integer)

    End Sub


    Private Sub ProcessStageFooter(ByVal StageNumber As Integer, ByRef m As Integer)

    End Sub

    Private Sub ProcessStageSummary(ByVal StageNumber As Integer, ByRef m As Integer)

    End Sub

    ''' <summary>
    ''' Arrays sized NumStages give indexes 0 to NumStages, and only 1 to NumStages are used.
    ''' ComputeSpending receives the Effect, EffectTime and Diff0 arrays and fills their elements.
    ''' </summary>
    Private Sub ComputeInformationTimes()
        Dim EffectTime(_looks(0).NumStages) As Double
        Dim PctComplete(_looks(0).NumStages) As Double
        Dim Effect(_looks(0).NumStages) As Double
        Dim sTemp As Double
        Dim Diff0(_looks(0).NumStages) As Double
        Dim hTemp As Double
        ReDim _cumulativeComplete(_looks(0).NumStages)
        ReDim _completeIncrements(_looks(0).NumStages)
        sTemp = 0.0
        hTemp = 0.0
        Call BoundsSolver.ComputeSpending(_looks(0).NumStages, MeanStats.PctN, MeanStats.BndEffLw, MeanStats.BndEffUp, 0.0#, Effect, EffectTime, Diff0, sTemp, hTemp, _panel)
        _cumulativeComplete(0) = 0.0
        Dim i As Integer
        For i = 1 To _looks(0).NumStages
            ' The increment for each stage is the sum of the solver's EffectTime and Diff0 for
            ' that stage.
            PctComplete(i) = EffectTime(i) + Diff0(i)

            ' _cumulativeComplete accumulates the increments. For example, increments 0.2 and 0.3 give
            ' times 0.2 and 0.5.
            _cumulativeComplete(i) = _cumulativeComplete(i - 1) + PctComplete(i)

            ' Subtraction recovers the increment from the running total. With times 0.2 and 0.5,
            ' the second increment is 0.5 - 0.2 = 0.3.
            _completeIncrements(i) = _cumulativeComplete(i) - _cumulativeComplete(i - 1)
        Next i

    End Sub

    ''' <summary>
    ''' Fills Coef(1..Tiu, 1..NumStages) from the grid string in the first paragraph value of
    ''' _chartElements(1). Row i, column j is read from Labels(i + 2, j + 1), so Coef(1,1) comes
    ''' from Labels(3,2). Row 0 and column 0 of Coef are not filled.
    ''' </summary>
    Private Sub LoadStageTable(ByVal Tiu As Integer, ByRef Coef(,) As Double)
        Dim sSpr As ButtonMetrics.RecordState
        ' These one-element arrays are only starting allocations. The loop below reads Labels up
        ' to (Tiu + 2, NumStages + 1) after LoadGridFromString has run.
        ReDim sSpr.Labels(0, 0)
        ReDim sSpr.Weights(0)
        ReDim sSpr.Indexes(0)
        ReDim sSpr.Values(0)
        ReDim Coef(Tiu, _looks(0).NumStages)

        With sSpr
            ' The mode and size fields are set before loading so the loader sees the expected grid
            ' shape.
            .Mode = 2
            .ColumnCount = _looks(0).NumStages
            .RowCount = Tiu
            .MaxRows = Tiu
        End With

        Call ButtonMetrics.LoadGridFromString(CStr(_chartElements(1).ParagraphValues(0)), sSpr, False)

        Dim c2 As Integer
        Dim r2 As Integer
        Dim s As String

        Dim i As Integer
        For i = 1 To Tiu
            For j As Integer = 1 To _looks(0).NumStages
                r2 = i + 2
                c2 = j + 1
                s = Trim(sSpr.Labels(r2, c2))
                ' Each cell starts at -1.7E+308 and keeps that value when the label is blank or
                ' not numeric. Only numeric text replaces it.
                Coef(i, j) = -1.7E+308
                If Trim(s) = "" Then
                ElseIf IsNumeric(s) Then
                    Coef(i, j) = MathHelper.ToNumber(s)
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Reads one grid row, chosen by Stage, from the cell record LC into Coef(1..NumCols). Coef(0)
    ''' is left at its default of zero.
    ''' </summary>
    Private Sub LoadStageRow(ByVal Tiu As Integer, ByVal Stage As Integer, ByVal NumCols As Integer, ByVal LC As ReportTypes.CellRecord, ByRef Coef() As Double)
        Dim sSpr As ButtonMetrics.RecordState
        ReDim sSpr.Labels(0, 0)
        ReDim sSpr.Weights(0)
        ReDim sSpr.Indexes(0)
        ReDim sSpr.Values(0)

        With sSpr
            .Mode = 2
            .ColumnCount = NumCols
            .RowCount = Tiu
            .MaxRows = Tiu
        End With

        Call ButtonMetrics.LoadGridFromString(CStr(LC.ParagraphValues(0)), sSpr, False)

        ReDim Coef(NumCols)

        Dim r1 As Integer = 2
        Dim c1 As Integer = 1
        ' The row offset of 2 matches LoadStageTable, so Stage 1 reads Labels row 3. Column i
        ' reads Labels column i + 1.
        Dim r2 As Integer = Stage + r1
        Dim c2 As Integer
        Dim s As String

        For i As Integer = 1 To NumCols
            c2 = i + c1
            s = Trim(sSpr.Labels(r2, c2))
            ' Blank or non-numeric cells keep the -1.7E+308 value, the same as in LoadStageTable.
            Coef(i) = -1.7E+308
            If Trim(s) = "" Then
            ElseIf IsNumeric(s) Then
                Coef(i) = MathHelper.ToNumber(s)
            End If
        Next i
    End Sub
End Class
End Namespace
