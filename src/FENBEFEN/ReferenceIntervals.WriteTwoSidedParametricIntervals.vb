' Writes the table of two-sided parametric intervals, one block per row of _cells, after
' BuildReport sets up the report for the chosen scale mode. Each printed line holds a label, the
' statistic, the lower and upper limits and the two bounds of each limit. Scale mode 0 prints the
' limits as stored. Any other mode passes each limit through CellWriter.InverseTransform, using
' the row's power transform and add constant from _factors2. The loop counters _rowIndex and
' _columnIndex are class fields, so they keep their last values after the call.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals

   Private Sub WriteTwoSidedParametricIntervals(ByVal scaleMode As Integer)

      Dim lastColumn As Integer

      Dim groupIndex As Integer

      Dim addConstant As Double

      Dim powerTransform As Integer

      ' The inverse-transformed table is skipped when _mode2 is 0; scale mode 0 is always written.
      If (scaleMode = 1 And _mode2 = 0) Then Exit Sub

      Call BuildReport(0, scaleMode, 0)

      For _rowIndex = 1 To _rowCount

         ' A separate heading line with the row's label is written only when there are several
         ' rows and several intervals.
         If _rowCount > 1 And _intervalCount > 1 Then

            Call ReportPrinter.WriteBlankLine(_report)



            ' The formatting is switched on just before the label and reset just after, so it
            ' covers only the label.
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)



            Call ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)

            ReportPrinter.ApplyFormatting(_report, 0, 0)

         End If

         lastColumn = _intervalCount

         ' With several intervals one extra column is added. For example, 3 intervals give columns
         ' 1 to 4, and column 4 reads group 0, so group 0 prints last. With a single interval,
         ' group 0 is never printed.
         If _intervalCount > 1 Then lastColumn = _intervalCount + 1

         For _columnIndex = 1 To lastColumn

            groupIndex = _columnIndex

            If groupIndex = (_intervalCount + 1) Then groupIndex = 0

            ' The array is recreated for each column, so no value carries over from the previous
            ' line.
            ReDim _rowValues(8)

            If _intervalCount < 2 Then

               _rowValues(0) = _cells(_rowIndex, groupIndex).Label

            Else

               _rowValues(0) = _cells(_rowIndex, groupIndex).GroupLabel

            End If

            _rowValues(1) = _cells(_rowIndex, groupIndex).Statistic

            If scaleMode = 0 Then

               _rowValues(2) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).LowerLimit, _numberFormat)

               _rowValues(3) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).UpperLimit, _numberFormat)

               _rowValues(4) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).LowerLimitLcl, _numberFormat)

               _rowValues(5) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).LowerLimitUcl, _numberFormat)

               _rowValues(6) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).UpperLimitLcl, _numberFormat)

               _rowValues(7) = ValueFormatter.FormatValue(_cells(_rowIndex, groupIndex).UpperLimitUcl, _numberFormat)

            Else

               ' Every column of a row uses the same transform and constant.
               powerTransform = _factors2(_rowIndex).Var.powertrans

               addConstant = _factors2(_rowIndex).Var.addconstant

               _rowValues(2) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).LowerLimit), _numberFormat)

               _rowValues(3) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).UpperLimit), _numberFormat)

               _rowValues(4) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).LowerLimitLcl), _numberFormat)

               _rowValues(5) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).LowerLimitUcl), _numberFormat)

               _rowValues(6) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).UpperLimitLcl), _numberFormat)

               _rowValues(7) = ValueFormatter.FormatValue(CellWriter.InverseTransform(powerTransform, addConstant, _cells(_rowIndex, groupIndex).UpperLimitUcl), _numberFormat)

            End If

            ' A label longer than _maxWidth goes on its own line, and the values follow on the
            ' next line with an empty first cell.
            If Len(_rowValues(0)) > _maxWidth Then

               Call ReportPrinter.WriteCells(_rowValues(0), 0, _report)

               Call ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)

            Else

               Call ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _rowValues(7), 0, _report)

            End If

         Next _columnIndex

      Next _rowIndex

      Call ReportPrinter.WriteBlankLine(_report)

      Call ReportPrinter.WriteBlankLine(_report)

   End Sub
End Class
End Namespace
