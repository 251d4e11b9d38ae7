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
    ''' lambda (Baseline is 1 less it), F to remove on _lineStyle and N - _lineStyle - _sampleCount2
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
        Dim df2 As Double = RowVector(0) - _lineStyle - _sampleCount2
        ValueC = 999.0#
        ValueE = 0.0#
        If lambda * _lineStyle >= ReportSettings.Epsilon AndAlso df2 > 0 Then
            ValueC = Math.Max(Baseline * df2, 0.0#) / (lambda * _lineStyle)
            ValueE = 1.0# - NormalDistribution.ComputeRatio(ValueC, _lineStyle, df2)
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
        ReportPrinter.WriteTitle2(Labels(If(_outputMode = 1, 7, 18)), 0, Header)
        ReportPrinter.ApplyTabStops(_rulers(7), Header)
        If _outputMode = 1 Then
            ReportPrinter.Invoke("", 0, "", 0, "R2", 0, "F", 0, "P", 0, "R2(X)", 0, Header)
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

End Class
End Namespace
