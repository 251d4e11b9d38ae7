Namespace Reporting
    Partial Friend NotInheritable Class ChartCalculator

        ''' <summary>
        ''' The fixed centre line of a control chart panel: the setting in row methodItem says
        ''' whether the mean is fixed (any value but 0); isFixed is then 1 and value the number in row
        ''' valueItem, else both are 0. columnItem names the column of per-stage values, which the
        ''' staged reader (ReadStageValues) takes.
        ''' </summary>
        Friend Shared Sub ReadFixedMean(ByVal methodItem As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef value As Double, ByRef cells() As ReportTypes.CellRecord)
            isFixed = If(SettingValue(cells, methodItem) <> 0, 1, 0)
            value = If(isFixed <> 0, MathHelper.ReadDouble(cells(valueItem).Values(0)), 0.0#)
        End Sub

        ''' <summary>
        ''' The fixed sigma: method is the panel's sigma choice (2 and 3 are the given sigma); isFixed
        ''' is then 1 and value the number in row valueItem, else both are 0.
        ''' </summary>
        Friend Shared Sub ReadFixedSigma(ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef value As Double, ByRef cells() As ReportTypes.CellRecord)
            isFixed = If(method = 2 OrElse method = 3, 1, 0)
            value = If(isFixed <> 0, MathHelper.ReadDouble(cells(valueItem).Values(0)), 0.0#)
        End Sub

        ''' <summary>
        ''' The fixed values of a staged chart, kind 1 the means (method the row of the mean setting)
        ''' and kind 2 the sigmas (method the sigma choice): when fixed, values(1 To count) are the
        ''' column named in row columnItem over rows 1 to rowCount (missing cells skipped), or the
        ''' fixedValue number of row valueItem when that column gives none; count is 0 when not fixed.
        ''' </summary>
        Friend Shared Sub ReadStageValues(ByVal kind As Integer, ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef values() As Double, ByVal rowCount As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
            Dim cell As DataTypes.ValueType
            Dim fixedValue As Double
            If kind = 1 Then
                ReadFixedMean(method, valueItem, columnItem, isFixed, fixedValue, cells)
            Else
                ReadFixedSigma(method, valueItem, columnItem, isFixed, fixedValue, cells)
            End If
            count = 0
            ReDim values(Math.Max(rowCount, 1))
            If isFixed = 0 Then Exit Sub
            cell.VarNo = SpecParser.ReadFirstValue(0, CStr(If(cells(columnItem).Values(0), "")))
            If cell.VarNo > 0 Then
                For row As Integer = 1 To rowCount
                    cell.Row = row
                    Dim entry As Object = CellWriter.GetValue(cell)
                    If cell.IsMissing OrElse Not IsNumeric(entry) Then Continue For
                    count += 1
                    values(count) = CDbl(entry)
                Next row
            End If
            If count = 0 Then
                count = 1
                values(1) = fixedValue
            End If
        End Sub

        Private Shared Function SettingValue(ByRef cells() As ReportTypes.CellRecord, ByVal item As Integer) As Integer
            Dim setting As Object = cells(item).Values(0)
            If setting Is Nothing OrElse Not IsNumeric(setting) Then Return 0
            Return CInt(setting)
        End Function

        ' The chart builders call these readers under these names.
        Friend Shared Sub ReadFixedValue(ByVal methodItem As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef value As Double, ByRef cells() As ReportTypes.CellRecord)
            ReadFixedMean(methodItem, valueItem, columnItem, isFixed, value, cells)
        End Sub
        Friend Shared Sub GetFixedMean(ByVal methodItem As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef value As Double, ByRef cells() As ReportTypes.CellRecord)
            ReadFixedMean(methodItem, valueItem, columnItem, isFixed, value, cells)
        End Sub
        Friend Shared Sub GetFixedSigma(ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef value As Double, ByRef cells() As ReportTypes.CellRecord)
            ReadFixedSigma(method, valueItem, columnItem, isFixed, value, cells)
        End Sub
        Friend Shared Sub ReadFixedValues(ByVal kind As Integer, ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef values() As Double, ByVal rowCount As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
            ReadStageValues(kind, method, valueItem, columnItem, isFixed, values, rowCount, count, cells)
        End Sub
        Friend Shared Sub ReadStageLimits(ByVal kind As Integer, ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef values() As Double, ByVal rowCount As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
            ReadStageValues(kind, method, valueItem, columnItem, isFixed, values, rowCount, count, cells)
        End Sub
        Friend Shared Sub ReadStageMeans(ByVal kind As Integer, ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef values() As Double, ByVal rowCount As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
            ReadStageValues(kind, method, valueItem, columnItem, isFixed, values, rowCount, count, cells)
        End Sub
        Friend Shared Sub ReadStageFixedMeans(ByVal kind As Integer, ByVal method As Integer, ByVal valueItem As Integer, ByVal columnItem As Integer, ByRef isFixed As Integer, ByRef values() As Double, ByVal rowCount As Integer, ByRef count As Integer, ByRef cells() As ReportTypes.CellRecord)
            ReadStageValues(kind, method, valueItem, columnItem, isFixed, values, rowCount, count, cells)
        End Sub

    End Class
End Namespace
