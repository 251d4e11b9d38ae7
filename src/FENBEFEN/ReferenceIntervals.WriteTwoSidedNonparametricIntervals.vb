' Writes the table of two-sided nonparametric reference limits that StoreCell left in _cells. Each
' row gives a variable's (or break group's) count, its data percentiles at _alphaValue and
' _betaValue, and the order-statistic confidence limits of each. Pass 0 prints them on the
' computed scale. Pass 1 back-transforms them and is skipped when _mode2 is 0. StoreCell and
' ApplyTitles must have filled _cells before this runs.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

#Region "Internal Methods"

    ''' <summary>
    ''' Holds one table row's texts; WriteOneSidedRobustIntervals re-dimensions and fills the same
    ''' field.
    ''' </summary>
    Private _rowValues As Object()
    Private Sub WriteTwoSidedNonparametricIntervals(ByVal pass As Int32)
        Dim lastColumn As Int32, index As Int32

        If pass = 1 And _mode2 = 0 Then
            Exit Sub
        End If

        BuildReport(0, pass, 1)

        ' The loops count with the class fields _rowIndex and _columnIndex, which StoreCell also
        ' reads, so both are left changed after this method.
        For _rowIndex = 1 To _rowCount
            ' With several variables and several break groups, each variable gets a bold heading
            ' line of its own.
            If _rowCount > 1 And _intervalCount > 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                If pass = 0 Then
                    ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                Else
                    ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                End If
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            lastColumn = _intervalCount
            ' With groups, one extra column is written and mapped to cell 0, all groups together:
            ' for 3 groups, columns 1 to 4 print cells 1, 2, 3 and 0.
            If _intervalCount > 1 Then lastColumn = _intervalCount + 1
            For _columnIndex = 1 To lastColumn
                index = _columnIndex
                If index = _intervalCount + 1 Then index = 0
                ReDim _rowValues(8)
                If _intervalCount < 2 Then
                    If _mode2 = 0 Then
                        _rowValues(0) = _cells(_rowIndex, index).Label
                    Else
                        _rowValues(0) = _cells(_rowIndex, index).Label
                    End If
                Else
                    _rowValues(0) = _cells(_rowIndex, index).GroupLabel
                End If
                ' Level holds n, the number of values StoreCell collected after frequency
                ' weighting.
                _rowValues(1) = _cells(_rowIndex, index).Level
                If pass = 0 Then
                    ' The lower percentile with its lower and upper order-statistic limits, then
                    ' the same three for the upper percentile.
                    _rowValues(2) = ValueFormatter.FormatValue(_cells(_rowIndex, index).MeanContrast, _numberFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(_cells(_rowIndex, index).SdvContrast, _numberFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(_cells(_rowIndex, index).MedContrast, _numberFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(_cells(_rowIndex, index).IqrContrast, _numberFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(_cells(_rowIndex, index).LetrContrast, _numberFormat)
                    _rowValues(7) = ValueFormatter.FormatValue(_cells(_rowIndex, index).LbuContrast, _numberFormat)
                Else
                    ' The cells hold values on the transformed scale, so each of the six is mapped
                    ' back through the variable's power and added constant.
                    Dim powerTrans As Int32 = _factors2(_rowIndex).Var.powertrans, addConstant As Double = _factors2(_rowIndex).Var.addconstant
                    _rowValues(2) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).MeanContrast), _numberFormat)
                    _rowValues(3) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).SdvContrast), _numberFormat)
                    _rowValues(4) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).MedContrast), _numberFormat)
                    _rowValues(5) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).IqrContrast), _numberFormat)
                    _rowValues(6) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).LetrContrast), _numberFormat)
                    _rowValues(7) = ValueFormatter.FormatValue(CellWriter.Untransform(powerTrans, addConstant, _cells(_rowIndex, index).LbuContrast), _numberFormat)
                End If
                ' A label wider than _maxWidth takes a line of its own, and the numbers follow on
                ' the next line under an empty first cell.
                If Len(_rowValues(0)) > _maxWidth Then
                    ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                Else
                    ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                End If
            Next _columnIndex
        Next _rowIndex

        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub

#End Region

End Class
End Namespace
