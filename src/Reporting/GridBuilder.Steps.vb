Namespace Reporting
Partial Friend NotInheritable Class GridBuilder

    ''' <summary>
    ''' The group of the record just read: the place of its group value (_factorSource) among the
    ''' groups' values (_legendObjects(1, 1 To TotalRows)), 0 when it is none of them.
    ''' </summary>
    Private Sub ComputeFactorScore()
        _recordGroup = 0
        For group As Integer = 1 To TotalRows
            If Object.Equals(_legendObjects(1, group), _factorSource) OrElse CStr(_legendObjects(1, group)) = CStr(_factorSource) Then
                _recordGroup = group
                Exit Sub
            End If
        Next group
    End Sub

    ''' <summary>
    ''' The statistics of removing variable _sectionIndex, which is in the model, as Optimize
    ''' finds those of entering one that is not: from the swept diagonals its partial Wilks'
    ''' lambda (Baseline is 1 less it), F to remove on _groupDf and N - _groupDf - _sampleCount2
    ''' degrees of freedom (ValueC) with its probability (ValueE), and the variable's squared
    ''' multiple correlation with the others in the model (ValueF). The variable of smallest F is
    ''' kept as the one to remove (_lastRow, its statistics in _primaryFactor, _bandWidth and
    ''' _secondaryFactor).
    ''' </summary>
    Private Sub CalculateFactorStatistics()
        MatrixPrinter.MapToBlockIndex(_sectionIndex, _sectionIndex, _rowIndex, _columnIndex)
        Dim lambda As Double = 1.0#
        If Math.Abs(_matrixB(_rowIndex, _columnIndex)) >= ReportSettings.Epsilon Then lambda = _capacityMatrix(_rowIndex, _columnIndex) / _matrixB(_rowIndex, _columnIndex)
        Baseline = 1.0# - lambda
        Dim df2 As Double = RowVector(0) - _groupDf - _sampleCount2
        ValueC = 999.0#
        ValueE = 0.0#
        If lambda * _groupDf >= ReportSettings.Epsilon AndAlso df2 > 0 Then
            ValueC = Math.Max(Baseline * df2, 0.0#) / (lambda * _groupDf)
            ValueE = 1.0# - NormalDistribution.FCdf(ValueC, _groupDf, df2)
        End If
        ValueF = 0.0#
        If _demands(_sectionIndex) > ReportSettings.Epsilon AndAlso Math.Abs(_capacityMatrix(_rowIndex, _columnIndex)) >= ReportSettings.Epsilon Then
            ValueF = 1.0# + 1.0# / (_demands(_sectionIndex) * _capacityMatrix(_rowIndex, _columnIndex))
        End If
        ValueF = Math.Min(Math.Max(ValueF, 0.0#), 1.0#)
        If ValueC < _lowestCost Then
            _lowestCost = ValueC
            _lastRow = _factors(_sectionIndex).Var.VarNo
            _primaryFactor = Baseline
            _bandWidth = ValueC
            _secondaryFactor = ValueE
        End If
    End Sub

    ''' <summary>
    ''' The title and column headings of Optimize's table: in output mode 1 a row per variable
    ''' (in or out of the model, the variable, R-squared in percent, F, its probability, R-squared
    ''' with the variables in the model), otherwise a row per step (step, action, variable,
    ''' R-squared, F, probability, Wilks' lambda).
    ''' </summary>
    Private Sub WriteTableHeader()
        Header.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(Header)
        ReportPrinter.ApplyTabStops(_rulers(1), Header)
        ReportPrinter.ApplyFormatting(Header, 1, 1)
        ReportPrinter.WriteSectionTitle(Labels(If(_outputMode = 1, 7, 18)), 0, Header)
        ReportPrinter.ApplyTabStops(_rulers(7), Header)
        If _outputMode = 1 Then
            ReportPrinter.WriteRow("", 0, "", 0, "R2", 0, "F", 0, "P", 0, "R2(X)", 0, Header)
        Else
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "R2", 0, "F", 0, "P", 0, "Lambda", 0, Header)
        End If
        ReportPrinter.ApplyFormatting(Header, 0, 0)
    End Sub

    ''' <summary>
    ''' The values printed for the record just read: forms 15 and 16 its score on each group's
    ''' classification function (TransposedMatrix, constant in column 0), form 17 its score on
    ''' each of the RowCount canonical functions (WeightMatrix over the model's variables,
    ''' constant in row 0).
    ''' </summary>
    Private Sub ComputePointValues()
        If _formCode = 17 Then
            ReDim _pointValues(RowCount)
            For k As Integer = 1 To RowCount
                _pointValues(k) = WeightMatrix(0, k)
                For i As Integer = 1 To _sampleCount2
                    _pointValues(k) += WeightMatrix(i, k) * CDbl(_valueObjects(_factors(_columnMap(i)).Var.VarNo))
                Next i
            Next k
        Else
            For group As Integer = 1 To TotalRows
                _pointValues(group) = TransposedMatrix(group, 0)
                For i As Integer = 1 To SectionCount
                    If _activeFlags(i) = 1 Then _pointValues(group) += TransposedMatrix(group, i) * CDbl(_valueObjects(_factors(i).Var.VarNo))
                Next i
            Next group
        End If
    End Sub

    ''' <summary>
    ''' Procedure 46: the panel's group variable (cell 1) and variables (cell 3) read, the groups'
    ''' values collected, the group and total matrices built (ComputeMatrixStatistics), the
    ''' variables swept into the model (all of them, or stepwise by Optimize when a selection is
    ''' chosen in cell 5: at most cell 6 steps, probability to enter cell 7, to remove cell 8),
    ''' the discriminant and classification functions and the classification table fitted
    ''' (PrepareSections), then the tables of the check boxes 14-30 (forms 1-17, in order) and
    ''' 32 (the canonical functions). Priors (cell 4): 0 equal, else the groups' shares;
    ''' decimals cell 12.
    ''' </summary>
    Friend Sub BuildGrid(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim count As Integer
        On Error GoTo Failed
        Me.Panel = panel
        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, count, _factorList)
        CellWriter.ReadVariables(CStr(cells(3).Values(0)), 0, 0, SectionCount, _factors)
        If count < 1 Or SectionCount < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        _dataSetIndex = SectionCount + 1
        ReDim _valueTypes(_dataSetIndex), RowNames(_dataSetIndex), _activeFlags(SectionCount)
        For k As Integer = 1 To SectionCount
            _valueTypes(k) = _factors(k).Var
            RowNames(k) = ProcedureSteps.VariableName(_factors(k).Var.VarNo)
        Next k
        _factorList(1).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        _valueTypes(_dataSetIndex) = _factorList(1).Var
        RowNames(_dataSetIndex) = ProcedureSteps.VariableName(_factorList(1).Var.VarNo)
        _graphLabel = RowNames(_dataSetIndex)

        ' The groups: each value of the group variable in the rows the filter allows.
        Dim groups As New List(Of Object)
        Dim group As DataTypes.ValueType = _factorList(1).Var
        For row As Integer = 1 To CellWriter.GetCount()
            group.Row = row
            Dim value As Object = CellWriter.GetValue(group)
            If FilterEngine.IsRowAllowed(row) AndAlso Not group.IsMissing AndAlso Not groups.Contains(value) Then groups.Add(value)
        Next row
        If groups.TrueForAll(Function(v) IsNumeric(v)) Then groups.Sort(Function(a, b) CDbl(a).CompareTo(CDbl(b)))
        TotalRows = groups.Count
        ReDim _legendObjects(1, TotalRows), AltLabels(TotalRows)
        For g As Integer = 1 To TotalRows
            _legendObjects(1, g) = groups(g - 1)
            AltLabels(g) = CStr(groups(g - 1))
        Next g

        DecimalPlaces = CInt(cells(12).Values(0))
        Mode = CInt(cells(5).Values(0))
        _maxAllowedDeviation = MathHelper.ReadDouble(cells(7).Values(0))
        ProcedureSteps.BeginReport(panel, Header, _rulers)
        ReportPrinter.SetStandardRulers(_rulers, 16)
        SetTitleBlock()
        ComputeMatrixStatistics()
        If Len(_chartTitle) = 0 And TotalRows < 2 Then _chartTitle = Labels(31)
        If Len(_chartTitle) > 0 Then GoTo Stopped

        ReDim _pivotValues(TotalRows)
        For g As Integer = 1 To TotalRows
            _pivotValues(g) = If(CInt(cells(4).Values(0)) = 0, 1.0# / TotalRows, RowVector(g) / RowVector(0))
        Next g
        AlternateValue = 1.0#
        _extraValues = New Object(6) {}
        If Mode = 0 Then
            For _firstColumn = 1 To SectionCount
                InvertMatrix()
            Next _firstColumn
        Else
            ' Each Optimize prints the step just taken and finds the next: the weakest variable
            ' in the model leaves when its probability passes cell 8, else the strongest one
            ' out enters when Optimize found one under cell 7.
            _firstColumn = 0
            Do
                Optimize()
                _lastColumn = _firstColumn
                Dim varNo As Integer = If(_lastRow <> 0 AndAlso _secondaryFactor > MathHelper.ReadDouble(cells(8).Values(0)), _lastRow, _bestFactorNo)
                If varNo = 0 Or _boxStyle >= MathHelper.ReadDouble(cells(6).Values(0)) Then Exit Do
                _firstColumn = Array.FindIndex(_factors, Function(f) f.Var.VarNo = varNo)
                If varNo = _bestFactorNo And varNo <> _lastRow Then AlternateValue *= 1.0# - _bestSlack
                InvertMatrix()
                _boxStyle += 1
            Loop Until _sweepStatus = -1
        End If

        PrepareSections()
        If Len(_chartTitle) > 0 Then GoTo Stopped
        For _formCode = 1 To 17
            If CInt(cells(13 + _formCode).Values(0)) <> 0 Then
                If _formCode <= 12 Then BuildReport() Else RenderReport()
            End If
        Next _formCode
        If CInt(cells(32).Values(0)) <> 0 Then WriteEigenvalues()
        ReportPrinter.WriteSectionBreaks(Header)
        ProcedureSteps.EndReport(panel, Header)
        Exit Sub

Stopped:
        Cursor.Current = Cursors.Default
        MsgBox(_chartTitle)
        Exit Sub
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The canonical functions: BuildModel's eigenvalues (Values, their sum TotalBase), each
    ''' one's share, canonical correlation, and the Wilks' lambda of it and the later ones with
    ''' Bartlett's chi-square on (p - k + 1)(g - k) degrees of freedom.
    ''' </summary>
    Private Sub WriteEigenvalues()
        ProcedureSteps.WriteTitle(Labels(1), "Canonical functions", "", Header, _rulers)
        ProcedureSteps.WriteHeading(New Object() {"Function", "Eigenvalue", "Percent", "Canonical R", "Lambda", "Chi-square", "DF", "Prob"}, Header)
        For k As Integer = 1 To RowCount
            Dim lambda As Double = 1.0#
            For j As Integer = k To RowCount
                lambda /= 1.0# + Values(j)
            Next j
            Dim chiSquare As Double = -(RowVector(0) - 1 - (_sampleCount2 + TotalRows) / 2.0#) * Math.Log(lambda)
            Dim df As Double = (_sampleCount2 - k + 1) * (TotalRows - k)
            ProcedureSteps.WriteCells(New Object() {k, ValueFormatter.FormatValue(Values(k), StringTable.GetString(892374)),
                ValueFormatter.FormatValue(If(TotalBase > 0, 100.0# * Values(k) / TotalBase, 0.0#), StringTable.GetString(894086)),
                ValueFormatter.FormatValue(Math.Sqrt(Values(k) / (1.0# + Values(k))), StringTable.GetString(892374)),
                ValueFormatter.FormatValue(lambda, StringTable.GetString(892374)), ValueFormatter.FormatValue(chiSquare, StringTable.GetString(892374)), df,
                ValueFormatter.FormatValue(1.0# - NormalDistribution.ChiSquareCdf(chiSquare, df), StringTable.GetString(892374))}, Header)
        Next k
        ReportPrinter.WriteBlankLine(Header)
    End Sub

End Class
End Namespace
