Namespace Reporting
Partial Module ControlChartRules

   ''' <summary>
   ''' Whether a chart keeps row row by its row choices: unstaged, method 4 keeps the rows whose
   ''' keep variable holds the keep value and method 5 drops the rows whose remove variable holds
   ''' the remove value; staged, RowKeepMethod 1 and 2 do the same with the staged keep and remove
   ''' variables. Values are compared as trimmed text; any other choice keeps every row.
   ''' </summary>
   Public Function KeepsRow(ByVal row As Integer, ByRef parms As ChartTypes.QCXbarParmsType) As Boolean
      If parms.StageType = 0 Then
         Select Case parms.CalcRows.Method
            Case 4
               If parms.KeepRowsCalcOneVar > 0 Then Return HoldsValue(row, parms.KeepRowsCalcOneVar, parms.KeepRowsCalcOneVal)
            Case 5
               If parms.RemoveRowsCalcOneVar > 0 Then Return Not HoldsValue(row, parms.RemoveRowsCalcOneVar, parms.RemoveRowsCalcOneVal)
         End Select
      Else
         Select Case parms.CalcRows.RowKeepMethod
            Case 1
               If parms.KeepRowsCalcMultVar > 0 Then Return HoldsValue(row, parms.KeepRowsCalcMultVar, parms.KeepRowsCalcMultVal)
            Case 2
               If parms.RemoveRowsCalcMultVar > 0 Then Return Not HoldsValue(row, parms.RemoveRowsCalcMultVar, parms.RemoveRowsCalcMultVal)
         End Select
      End If
      Return True
   End Function

   Private Function HoldsValue(ByVal row As Integer, ByVal column As Integer, ByVal value As String) As Boolean
      Dim cell As DataTypes.ValueType
      cell.VarNo = column
      cell.Row = row
      Dim entry As Object = CellWriter.GetValue(cell)
      If cell.IsMissing Then Return False
      Return String.Equals(Trim(CStr(entry)), Trim(If(value, "")), StringComparison.OrdinalIgnoreCase)
   End Function

End Module
End Namespace
