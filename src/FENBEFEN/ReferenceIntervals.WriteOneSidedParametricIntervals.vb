' Writes one-sided parametric reference interval results into the shared report, one line per
' cell, optionally converting values back from the transformed scale. Everything it reads (_cells,
' _rowCount, _intervalCount, _tailType, _factors2, _report) is class state that must already be
' filled before the call. BuildReport writes the section header first, then the nested loops walk
' rows and interval columns, using the _rowIndex and _columnIndex fields as loop counters.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ReferenceIntervals


   Private Sub WriteOneSidedParametricIntervals(ByVal Transformed As Integer)

      ' With Transformed = 1 and _mode2 = 0 the method returns before BuildReport, so not even a
      ' header is written.
      If Transformed = 1 And _mode2 = 0 Then Exit Sub

      BuildReport(_tailType, Transformed, 0)

      Dim PowerTrans As Integer
      Dim AddConst As Double

      For _rowIndex = 1 To _rowCount
         ' A row label heading is written only when there are several rows and several intervals.
         ' Formatting is set to 1,1 for it and reset to 0,0 afterwards.
         If _rowCount > 1 And _intervalCount > 1 Then
            ReportPrinter.WriteBlankLine(_report)
            ReportPrinter.ApplyFormatting(_report, 1, 1)
            ReportPrinter.WriteCells(_cells(_rowIndex, 1).Label, 0, _report)
            ReportPrinter.ApplyFormatting(_report, 0, 0)
         End If

         Dim loopCount As Integer
         loopCount = _intervalCount
         ' With several intervals one extra pass is made. For example, _intervalCount = 3 gives
         ' passes 1 to 4, and pass 4 is mapped to column 0, so column 0 prints last.
         If _intervalCount > 1 Then
            loopCount = _intervalCount + 1
         End If

         For _columnIndex = 1 To loopCount
            Dim JJ As Integer
            JJ = _columnIndex
            If JJ = _intervalCount + 1 Then
               JJ = 0
            End If

            ' The array is cleared for each cell; only slots 0 to 4 are filled here.
            ReDim _rowValues(8)

            ' A single interval is labelled by Label, several by GroupLabel.
            If _intervalCount < 2 Then
               _rowValues(0) = _cells(_rowIndex, JJ).Label
            Else
               _rowValues(0) = _cells(_rowIndex, JJ).GroupLabel
            End If
            _rowValues(1) = _cells(_rowIndex, JJ).Stat

            ' A _tailType of 1 prints mean, median and LMean; any other value prints SD,
            ' MeanDifference and LSD.
            If _tailType = 1 Then
               If Transformed = 0 Then
                  _rowValues(2) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).mean, _numberFormat)
                  _rowValues(3) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).median, _numberFormat)
                  _rowValues(4) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).LMean, _numberFormat)
               Else
                  '' reverse transform if needed
                  PowerTrans = _factors2(_rowIndex).Var.powertrans
                  ' The transform parameters come from the row, so every column in a row shares
                  ' them.
                  AddConst = _factors2(_rowIndex).Var.addconstant
                  _rowValues(2) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).mean), _numberFormat)
                  _rowValues(3) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).median), _numberFormat)
                  _rowValues(4) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).LMean), _numberFormat)
               End If
            Else

               If Transformed = 0 Then
                  _rowValues(2) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).SD, _numberFormat)
                  _rowValues(3) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).MeanDifference, _numberFormat)
                  _rowValues(4) = ValueFormatter.FormatValue(_cells(_rowIndex, JJ).LSD, _numberFormat)
               Else
                  '' reverse transform if needed
                  PowerTrans = _factors2(_rowIndex).Var.powertrans
                  AddConst = _factors2(_rowIndex).Var.addconstant
                  _rowValues(2) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).SD), _numberFormat)
                  _rowValues(3) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).MeanDifference), _numberFormat)
                  _rowValues(4) = ValueFormatter.FormatValue(CellWriter.ReverseTransform(PowerTrans, AddConst, _cells(_rowIndex, JJ).LSD), _numberFormat)
               End If
            End If
            ' A label longer than _maxWidth goes on its own line, followed by the values with an
            ' empty first column.
            If Len(_rowValues(0)) > _maxWidth Then
               ReportPrinter.WriteCells(_rowValues(0), 0, _report)
               ReportPrinter.WriteRow("", 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
            Else
               ReportPrinter.WriteRow(_rowValues(0), 0, _rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _report)
            End If
         Next

      Next

      ' Two blank lines close the section.
      ReportPrinter.WriteBlankLine(_report)
      ReportPrinter.WriteBlankLine(_report)

   End Sub
End Class
End Namespace
