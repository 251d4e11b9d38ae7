' Supports a formula-driven nonlinear fit: it pops operands during postfix evaluation, writes
' current parameter estimates into a report label, parses the formula and sizes the per-variable
' and per-row arrays, and draws probability and scatter plots of YValues. ParseFormula must run
' first, because it sets ValueCount, VariableValues, DataRowCount and the YValues and
' SecondaryValues arrays that the plotting methods read. Every plotting path skips entries equal
' to -1.7E+308. State is shared through class fields: InnerIndex is both the loop counter in
' PlotAllPanels and the variable selector read inside BuildScatterPlot.
Namespace Reporting
Partial Friend NotInheritable Class NonlinearFitter

    Sub ReadLastValues()
        'Takes the last two values from the output stack
        ErrorMessage = ""
        ' Two values are required; with OutputValueCount 1 the test gives -1, so an error text is
        ' set and the operands and count are left unchanged.
        If OutputValueCount - 2 < 0 Then
            ErrorMessage = StringTable.GetString(810807)
            Exit Sub
        End If
        '
        RightOperand = OutputStack(OutputValueCount - 1)
        ' The stack is read by count, so with OutputValueCount 5 the right operand is index 4 and
        ' the left operand is index 3.
        LeftOperand = OutputStack(OutputValueCount - 2)
        ' If either operand holds the -1.7E+308 marker, OperationMode becomes 1; otherwise it is
        ' 0.
        If RightOperand = -1.7E+308 Or LeftOperand = -1.7E+308 Then
            OperationMode = 1
        Else
            OperationMode = 0
        End If
        ' Only one slot is released, so the top of the stack is now the slot that held the left
        ' operand (old count 5 leaves new count 4, top index 3).
        OutputValueCount = OutputValueCount - 1
        ' FunctionResult starts as the marker value and stays that way unless it is assigned
        ' afterwards.
        FunctionResult = -1.7E+308
    End Sub
    '
    Sub ReadLastValue()
        'Takes the last value from the output stack
        RightOperand = OutputStack(OutputValueCount - 1)
        ' Unlike ReadLastValues, this neither checks for underflow nor changes the count, so
        ' OutputValueCount must be at least 1 on entry.
        If RightOperand = -1.7E+308 Then
            OperationMode = 1
        Else
            OperationMode = 0
        End If
        FunctionResult = -1.7E+308
    End Sub
    '
    Sub BuildRowLabels()
        ' For each parameter, the name and its estimate are wrapped in the same pair of delimiter
        ' strings and replaced in ReportLabel; each pass feeds the previous label back in, so the
        ' replacements accumulate.
        For InnerIndex = 1 To ParameterCount
            ReplacementName = StringTable.GetString(37189) & SpareNames(InnerIndex) & StringTable.GetString(36888)
            ' With FormatFlag 2 the estimate goes through Single before becoming text, which gives
            ' fewer significant digits than the Double form.
            If FormatFlag = 2 Then
                SpareText05 = Trim(CStr(CSng(CurrentEstimates(InnerIndex))))
            Else
                SpareText05 = Trim(CStr(CurrentEstimates(InnerIndex)))
            End If
            SpareText05 = StringTable.GetString(37189) & SpareText05 & StringTable.GetString(36888)
            ReportLabel = ValueFormatter.ResolveLabel(0, ReportLabel, ReplacementName, SpareText05)
        Next
        ' These scratch fields are cleared so that no text carries over to other users of them.
        SpareText05 = ""
        ReplacementName = ""
        UpperCaseToken = ""
    End Sub
    '
    Sub FilterValidValues()
        SpareCounter08 = 0
        ' ColumnMap is filled by ArraySorter.RankIndices with an index permutation, and YValues is
        ' then read in that order.
        ReDim ColumnMap(DataRowCount)
        ArraySorter.RankIndices(DataRowCount, YValues, ColumnMap)
        ReDim SpareResults(DataRowCount)
        Dim PlotTitle As String
        For ObservationIndex = 1 To DataRowCount
            ' Marker values are skipped, so SpareResults(1..SpareCounter08) holds only real
            ' values; for example, 5 rows containing one marker give a count of 4.
            If YValues(ColumnMap(ObservationIndex)) <> -1.7E+308 Then
                SpareCounter08 = SpareCounter08 + 1
                SpareResults(SpareCounter08) = YValues(ColumnMap(ObservationIndex))
            End If
        Next
        ' No probability plot is drawn when every value is the marker.
        If SpareCounter08 > 0 Then
            ProgressReporter.DoEvents()
            PlotTitle = StringTable.GetString(567891) & SpareText09
            PlotRenderer.CreateProbPlot(PlotSpecs(151), PlotSpecs(152), VariableLabelCount, PlotRowIndex, ColumnNames, SpareCounter08, SpareResults, PlotTitle, OutputPanel, 1, 0)
        End If
    End Sub
    '
    Sub PlotAllPanels()
        ' The loop runs ValueCount-1 times, which equals VariableCount as set by ParseFormula;
        ' BuildScatterPlot reads InnerIndex as the variable to plot when PlotKind is 5.
        For InnerIndex = 1 To ValueCount - 1
            BuildScatterPlot()
            ProgressReporter.DoEvents()
        Next
    End Sub
    '
    Sub BuildScatterPlot()
        Dim EditRow, SpecRow As Integer
        Dim Inparms As ScatterPlots.SpInParmsType
        Dim Points() As ScatterPlots.PlotArrayType
        With Inparms
        .Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        .Overlay = 0
        .NumGroups = 1
        ReDim .GroupName(1)
        .GroupName(1) = StringTable.GetString(120110)
        .Labels.G = StringTable.GetString(26420)
        .Labels.T1 = ""
        .Labels.T2 = ""
        .Labels.XVarDataType = DataTypes.DataKind.Number
        .Labels.YVarDataType = DataTypes.DataKind.Number
        ' PlotKind picks the PlotSpecs rows: 2 uses 155/156, 4 uses 159/160, 5 uses 163/164. Any
        ' other value leaves SpecRow and EditRow at 0.
        Select Case PlotKind
        Case 2
            SpecRow = 155
            EditRow = 156
            .Labels.YVar = StringTable.GetString(13674)
            .Labels.XVar = StringTable.GetString(10248)
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.G = ""
            .OutMsg = StringTable.GetString(1071571)
        Case 4
            SpecRow = 159
            EditRow = 160
            .Labels.YVar = StringTable.GetString(13674)
            .Labels.XVar = StringTable.GetString(568862)
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.G = ""
            .OutMsg = StringTable.GetString(1071518)
        Case 5
            SpecRow = 163
            EditRow = 164
            ' For PlotKind 5, the X axis name and data type both come from variable InnerIndex.
            .Labels.XVar = CellWriter.GetVariableName(VariableLabelCount, 0, 0, VariableValues(InnerIndex).VarNo)
            .Labels.YVar = StringTable.GetString(13674)
            .Labels.X = .Labels.XVar
            .Labels.Y = .Labels.YVar
            .Labels.T = .Labels.Y & StringTable.GetString(567973) & .Labels.X
            .Labels.G = ""
            .OutMsg = StringTable.GetString(1073633) & InnerIndex.ToString
            .Labels.XVarDataType = CellWriter.GetVarDataType(VariableValues(InnerIndex).VarNo)
        End Select
        .VariableLabels = VariableLabelCount
        .EditInteractive = CInt(PlotSpecs(EditRow).ParagraphValues(0))
        .PlotSubType = PlotSpecs(SpecRow).PlotSubType
        .ShowRadiusPct = PlotSpecs(SpecRow).ShowRadiusPct
        .ShowAlpha = PlotSpecs(SpecRow).ShowAlpha
        .ShowNoInt = PlotSpecs(SpecRow).ShowNoInt
        'Fill points array with the non-missing values
        PlotPointCount = 0
        ' NumRows is first set to all rows so that Points can be sized, and is reduced to the
        ' number of kept points before writing.
        .NumRows = DataRowCount
        ReDim Points(.NumRows)
        For DataIndex = 1 To DataRowCount
            ' Kept points are packed from index 1; for rows 1 to 4 with row 3 a marker, points 1
            ' to 3 carry the texts "1", "2" and "4".
            If YValues(DataIndex) <> -1.7E+308 Then
                PlotPointCount = PlotPointCount + 1
                With Points(PlotPointCount)
                    .Text = DataIndex.ToString
                    .W = 1
                    .F = 1
                    .Group = 1
                    Select Case PlotKind
                    Case 2
                        .Y = YValues(DataIndex)
                        ' For PlotKind 2 the X value is the row number itself.
                        .X = DataIndex
                    Case 4
                        .Y = YValues(DataIndex)
                        .X = SecondaryValues(DataIndex)
                    Case 5
                        ' Row is set before the value is read, so VariableValues(InnerIndex).Row
                        ' is left at the last non-marker row.
                        VariableValues(InnerIndex).Row = DataIndex
                        .Y = YValues(DataIndex)
                        .X = CellWriter.GetDataValue(VariableValues(InnerIndex))
                    End Select
                End With
            End If
        Next
        ProgressReporter.DoEvents()
        If PlotPointCount > 0 Then
            .NumRows = PlotPointCount
            PlotWriter2.WritePlot(Inparms, Points, PlotRowIndex, ColumnNames, PlotSpecs(SpecRow).ParagraphValues(0), OutputPanel)
        End If
        End With
    End Sub
    '
    Sub ParseFormula()
        ' This is a string comparison, so parsing stops when FormulaText sorts at or before the
        ' stored text.
        If FormulaText <= StringTable.GetString(50054) Then Exit Sub
        NormalizeFormula()
        ProgressReporter.DoEvents()
        ' Either stage can set ErrorMessage, and processing stops at the first error.
        If ErrorMessage <> "" Then Exit Sub
        ConvertToPostfix()
        ProgressReporter.DoEvents()
        If ErrorMessage <> "" Then Exit Sub
        ReDim TokenNames(TokenTotal)
        ReDim PreviousTokens(TokenTotal)
        ReDim ParameterTokenIndexes(TokenTotal)
        ParameterTokenCount = 0
        For LoopIndex = 1 To TokenTotal
            PreviousTokens(LoopIndex) = OutputTokens(LoopIndex)
            TokenNames(LoopIndex) = OutputTokens(LoopIndex)
            ' Tokens that contain the stored substring are recorded; if tokens 2 and 5 contain it,
            ' ParameterTokenCount is 2 and the recorded indexes are 2 and 5.
            If InStr(TokenNames(LoopIndex), StringTable.GetString(561188)) > 0 Then
                ParameterTokenCount = ParameterTokenCount + 1
                ParameterTokenIndexes(ParameterTokenCount) = LoopIndex
            End If
        Next
        '
        If TargetVarNo < 1 Then
            ErrorMessage = ReportSettings.MessageTexts(584)
            Exit Sub
        End If
        '
        ValueCount = VariableCount + 1
        ' The last slot, ValueCount, holds the target variable, and slots 1..VariableCount follow
        ' VariableOrder.
        ReDim VariableNumbers(ValueCount)
        ReDim VariableValues(ValueCount)
        VariableNumbers(ValueCount) = TargetVarNo
        VariableValues(ValueCount).VarNo = TargetVarNo
        VarTableHandle = CellWriter.GetCount()
        ' MaxVarNo starts at the target's observation count and is raised to the largest count
        ' found; counts 30, 28 and 35 give 35.
        MaxVarNo = CellWriter.CountObservations(TargetVarNo, VarTableHandle)
        For InnerIndex = 1 To VariableCount
            VariableValues(InnerIndex).VarNo = VariableOrder(InnerIndex)
            VariableNumbers(InnerIndex) = VariableOrder(InnerIndex)
            VarMaxCandidate = CellWriter.CountObservations(VariableNumbers(InnerIndex), VarTableHandle)
            If VarMaxCandidate > MaxVarNo Then
                MaxVarNo = VarMaxCandidate
            End If
        Next
        '
        ReDim UniqueVarNumbers(VariableCount)
        ' Distinct variable numbers are collected in first-seen order, so VariableOrder 3, 5, 3
        ' gives the list 3, 5 and a count of 2.
        UniqueVarCount = 0
        For InnerIndex = 1 To VariableCount
            CandidateVarNo = VariableOrder(InnerIndex)
            VarFoundFlag = 0
            For ColumnIndex = 1 To UniqueVarCount
                If UniqueVarNumbers(ColumnIndex) = CandidateVarNo Then
                    VarFoundFlag = 1
                    Exit For
                End If
            Next
            If VarFoundFlag = 0 Then
                UniqueVarCount = UniqueVarCount + 1
                UniqueVarNumbers(UniqueVarCount) = CandidateVarNo
            End If
        Next
        '
        DataRowCount = MaxVarNo
        ' Fewer than two rows stops the setup with an error message.
        If DataRowCount < 2 Then
            ErrorMessage = ReportSettings.MessageTexts(585)
            Exit Sub
        End If
        ' Both arrays are sized to DataRowCount here but not filled.
        ReDim YValues(DataRowCount)
        ReDim SecondaryValues(DataRowCount)
    End Sub
End Class
End Namespace
