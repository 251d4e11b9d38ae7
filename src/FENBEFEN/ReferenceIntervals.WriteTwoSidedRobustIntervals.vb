' Writes a table of robust two-sided interval results, one block per row index, and ends with a
' summary line. For each row, it loops over the interval cells and, when there is more than one
' interval, adds a final pass over cell index 0. Each pass fills a nine-slot buffer: a label, NN,
' and six statistics. The statistics are written either as stored or passed through
' CellWriter.InverseTransform using that row's power-transform settings. The row index, column
' index and buffer are class fields that this method overwrites.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

    Private Sub WriteTwoSidedRobustIntervals(ByVal reportMode As Integer)

        Dim J As Integer

        Dim nc1 As Integer

        ' VB's And evaluates both sides; the result is that mode 1 writes nothing while _mode2 is
        ' 0.
        If reportMode = 1 And _mode2 = 0 Then Return

        Call BuildReport(0, reportMode, 2)

        ' _rowIndex and _columnIndex are shared fields, so after this loop they keep their final
        ' values.
        For _rowIndex = 1 To _rowCount
            ' A bold sub-heading with the row's label is written only when both rows and intervals
            ' are plural.
            If _rowCount > 1 And _intervalCount > 1 Then

                Call ReportPrinter.WriteBlankLine(_report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)

                Call ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            nc1 = _intervalCount

            ' Example: _intervalCount = 3 gives nc1 = 4, so columns 1 to 3 map to J = 1 to 3.
            ' Column 4 maps to J = 0, which puts cell 0 last. With one interval, J never becomes
            ' 0.
            If (_intervalCount > 1) Then nc1 = _intervalCount + 1

            For _columnIndex = 1 To nc1
                J = _columnIndex
                If (J = _intervalCount + 1) Then J = 0

                ' Re-allocating the buffer on each pass keeps values from a previous cell out of
                ' this row.
                ReDim _rowValues(8)

                With _cells(_rowIndex, J)
                    If (_intervalCount < 2) Then
                        _rowValues(0) = .Label
                    Else
                        _rowValues(0) = .GroupLabel
                    End If

                    _rowValues(1) = .NN
                    If (reportMode = 0) Then
                        _rowValues(2) = ValueFormatter.FormatValue(.Esumx, _numberFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(.Esumxsquared, _numberFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(.Sumxbxc, _numberFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(.Termfactor, _numberFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(.L, _numberFormat)
                        _rowValues(7) = ValueFormatter.FormatValue(.U, _numberFormat)
                    Else
                        ' The transform settings come from the row's factor, so every column in a
                        ' block shares them.
                        Dim j2 As Integer = _factors2(_rowIndex).Var.powertrans
                        Dim addconstant As Double = _factors2(_rowIndex).Var.addconstant

                        _rowValues(2) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .Esumx), _numberFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .Esumxsquared), _numberFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .Sumxbxc), _numberFormat)
                        _rowValues(5) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .Termfactor), _numberFormat)
                        _rowValues(6) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .L), _numberFormat)
                        _rowValues(7) = ValueFormatter.FormatValue(CellWriter.InverseTransform(j2, addconstant, .U), _numberFormat)

                    End If
                End With

                ' A label wider than _maxWidth is written on its own line, and the row follows
                ' with a blank first cell.
                If Len(_rowValues(0)) > _maxWidth Then
                    Call ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    Call ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                Else
                    Call ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)
                End If
            Next
        Next

        Call ReportPrinter.WriteBlankLine(_report)

        ' The footer reads only cell (1,1), even when there are many rows or intervals.
        Call ReportPrinter.WriteCells(StringTable.GetString(1245727) & ValueFormatter.FormatValue(_cells(1, 1).FirstValue, StringTable.GetString(339757)) & StringTable.GetString(1245760) & ValueFormatter.FormatValue(_cells(1, 1).ConvergenceTolerance, StringTable.GetString(339757)) & StringTable.GetString(1245810) & ValueFormatter.FormatValue(_cells(1, 1).DeviationValue2, StringTable.GetString(562033)) & StringTable.GetString(1245853) & _cells(1, 1).ComponentCount.ToString(), 0, _report)
        Call ReportPrinter.WriteBlankLine(_report)
        Call ReportPrinter.WriteBlankLine(_report)

    End Sub

End Class
End Namespace
