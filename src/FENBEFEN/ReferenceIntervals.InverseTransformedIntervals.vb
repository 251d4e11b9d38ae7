' Writes the report table of one-sided nonparametric intervals, one block per row of `_cells`,
' with one line per interval column. Each line shows either the stored limits or the limits passed
' through `CellWriter.InverseTransform` with that row's power and added constant. The loop
' counters `_rowIndex` and `_columnIndex` and the buffer `_rowValues` are class fields, so other
' members can see them while the table is being written. `BuildReport` runs before any line is
' written, and a footer taken from cell (1,1) closes the table.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

    '                       ****************************************************
    '                           REPORT WRITING SUBS
    '                       ****************************************************


    Private Sub WriteOneSidedNonparametricIntervals(ByVal printOption As Integer)
        Dim lastCol As Integer
        Dim col As Integer

        ' With print option 1 and `_mode2` equal to 0, nothing is written, not even the report
        ' header.
        If printOption = 1 And _mode2 = 0 Then Exit Sub
        BuildReport(_tailType, printOption, 1)

        For _rowIndex = 1 To _rowCount
            ' A row heading is only needed when there are several rows and several intervals.
            ' Otherwise each cell's own label is enough to identify the line.
            If _rowCount > 1 And _intervalCount > 1 Then
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If

            ' With more than one interval, one extra pass is added for column 0. For example,
            ' `_intervalCount` = 3 gives passes 1 to 4, and pass 4 is remapped to column 0, so
            ' that column prints last.
            lastCol = _intervalCount
            If _intervalCount > 1 Then lastCol = _intervalCount + 1

            For _columnIndex = 1 To lastCol
                col = _columnIndex
                If col = _intervalCount + 1 Then col = 0
                ' The buffer is reallocated for each cell, so no value carries over from the
                ' previous line. Only slots 0 to 4 are filled here.
                ReDim _rowValues(8)

                With _cells(_rowIndex, col)
                    If _intervalCount < 2 Then
                        _rowValues(0) = .Label
                    Else
                        _rowValues(0) = .GroupLabel
                    End If
                    _rowValues(1) = .Count

                    ' When _tailType is 1 the first set of limits is used. Any other value uses the
                    ' set ending in 2.
                    If _tailType = 1 Then
                        If printOption = 0 Then
                            _rowValues(2) = ValueFormatter.FormatValue(.LowerValue, _numberFormat)
                            _rowValues(3) = ValueFormatter.FormatValue(.MidValue, _numberFormat)
                            _rowValues(4) = ValueFormatter.FormatValue(.UpperValue, _numberFormat)
                        Else
                            ' The transform settings come from the current row's `_factors2`
                            ' entry, so every column in a row uses the same power and constant.
                            Dim power As Integer = _factors2(_rowIndex).Var.powertrans
                            Dim addConst As Double = _factors2(_rowIndex).Var.addconstant
                            _rowValues(2) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power, addConst, .LowerValue), _numberFormat)
                            _rowValues(3) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power, addConst, .MidValue), _numberFormat)
                            _rowValues(4) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power, addConst, .UpperValue), _numberFormat)
                        End If
                    ElseIf printOption = 0 Then
                        _rowValues(2) = ValueFormatter.FormatValue(.LowerValue2, _numberFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(.MidValue2, _numberFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(.UpperValue2, _numberFormat)
                    Else
                        Dim power2 As Integer = _factors2(_rowIndex).Var.powertrans
                        Dim addConst2 As Double = _factors2(_rowIndex).Var.addconstant
                        _rowValues(2) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power2, addConst2, .LowerValue2), _numberFormat)
                        _rowValues(3) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power2, addConst2, .MidValue2), _numberFormat)
                        _rowValues(4) = ValueFormatter.FormatValue(CellWriter.InverseTransform(power2, addConst2, .UpperValue2), _numberFormat)
                    End If
                End With

                ' A label wider than `_maxWidth` gets its own line. The numbers then follow on the
                ' next line under an empty label cell, which keeps the columns aligned.
                If Len(_rowValues(0)) > _maxWidth Then
                    ReportPrinter.WriteCells(_rowValues(0), 0, _report)
                    ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
                Else
                    ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
                End If
            Next _columnIndex
        Next _rowIndex

        ReportPrinter.WriteBlankLine(_report)
        ' The footer reads only cell (1,1), so it is the same whatever the number of rows or
        ' intervals. Each part is formatted with a pattern taken from the string table.
        ReportPrinter.WriteCells(StringTable.GetString(1245727) & _
            ValueFormatter.FormatValue(_cells(1, 1).FirstValue, StringTable.GetString(339757)) & _
            StringTable.GetString(1245760) & _
            ValueFormatter.FormatValue(_cells(1, 1).ConvergenceTolerance, StringTable.GetString(339757)) & _
            StringTable.GetString(1245775) & _
            ValueFormatter.FormatValue(_cells(1, 1).DeviationValue2, StringTable.GetString(562033)), 0, _report)
        ' Two blank lines separate this table from whatever the report writes next.
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.WriteBlankLine(_report)
    End Sub
End Class
End Namespace
