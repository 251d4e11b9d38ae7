Namespace Reporting
''' <summary>
''' Procedure 121: Lin's concordance correlation coefficient of two measurements of the same
''' subjects (cells 1 and 2): rc = 2 sxy / (sx^2 + sy^2 + (mean x - mean y)^2), moments with
''' divisor n, as the precision (Pearson's r) times the accuracy Cb, with limits at the level of
''' cell 3 from Fisher's z of rc and Lin's (1989) standard error on n - 2.
''' </summary>
Friend NotInheritable Class RegressionReport

    ''' <summary>
    ''' Report labels filled per procedure id by ValueTools.LoadLabels; Labels(1) becomes the report
    ''' title.
    ''' </summary>
    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Reads two variable specs from cells 1 and 2, pairs their values, computes divisor-n moments
    ''' and writes a descriptive table and an estimate table with limits; any runtime error after
    ''' the handler is set goes to Failed.
    ''' </summary>
    Friend Sub Analyze(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim x() As Double = Nothing
        Dim y() As Double = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.RefreshNames()
        Dim first As Integer = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
        Dim second As Integer = SpecParser.ReadFirstValue(0, CStr(cells(2).Values(0)))
        ' A spec below 1 in either cell stops the run with a message before any data is read.
        If first < 1 Or second < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' Cell 3 holds a percentage level, so 95 gives alpha 0.05.
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(3).Values(0)) / 100
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(4).Values(0), 0)

        ' ReadPairs returns the pair count n and fills x and y from index 1.
        Dim n As Integer = ProcedureSteps.ReadPairs(first, second, x, y)
        Dim meanX, meanY, sxx, syy, sxy As Double
        For k As Integer = 1 To n
            meanX += x(k) / n
            meanY += y(k) / n
        Next k
        ' The second pass needs the finished means, so the two loops must stay in this order.
        For k As Integer = 1 To n
            sxx += (x(k) - meanX) ^ 2 / n
            syy += (y(k) - meanY) ^ 2 / n
            sxy += (x(k) - meanX) * (y(k) - meanY) / n
        Next k
        ' Worked example: sxx 4, syy 1, sxy 1.5 and means 5 and 3 give rc = 3 / (4 + 1 + 4) =
        ' 0.333 and r = 0.75.
        Dim concordance As Double = 2 * sxy / (sxx + syy + (meanX - meanY) ^ 2)
        Dim r As Double = sxy / Math.Sqrt(sxx * syy)
        ' The fourth root of sxx*syy is the square root of sx*sy, so the same example gives u = 2
        ' / 1.414 = 1.414.
        Dim shift As Double = (meanX - meanY) / Math.Sqrt(Math.Sqrt(sxx * syy))
        Dim c2 As Double = concordance * concordance
        Dim varianceZ As Double = ((1 - r * r) * c2 / ((1 - c2) * r * r) + 2 * c2 * concordance * (1 - concordance) * shift ^ 2 / (r * (1 - c2) ^ 2) -
            c2 * c2 * shift ^ 4 / (2 * r * r * (1 - c2) ^ 2)) / (n - 2)
        ' Fisher's z of rc; limits are built on this scale and mapped back with Tanh, so they stay
        ' between -1 and 1.
        Dim z As Double = 0.5 * Math.Log((1 + concordance) / (1 - concordance))
        ' At alpha 0.05 the normal quantile's magnitude is about 1.96, which multiplies the
        ' standard error of z.
        Dim halfWidth As Double = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha / 2)) * Math.Sqrt(varianceZ)

        ' BeginReport and EndReport bracket every write to HeData and Rulers.
        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(first), ProcedureSteps.VariableName(second), HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"", "N", "Mean", "Variance"}, HeData)
        ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(first), n, ValueFormatter.FormatValue(meanX, valueFormat), ValueFormatter.FormatValue(sxx, valueFormat)}, HeData)
        ProcedureSteps.WriteCells(New Object() {ProcedureSteps.VariableName(second), n, ValueFormatter.FormatValue(meanY, valueFormat), ValueFormatter.FormatValue(syy, valueFormat)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"", "Estimate", "LCL", "UCL"}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Concordance rc", ValueFormatter.FormatValue(concordance, valueFormat),
            ValueFormatter.FormatValue(Math.Tanh(z - halfWidth), valueFormat), ValueFormatter.FormatValue(Math.Tanh(z + halfWidth), valueFormat)}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Precision r", ValueFormatter.FormatValue(r, valueFormat)}, HeData)
        ' Because rc = r * Cb, Cb is rc / r; the example gives 0.444.
        ProcedureSteps.WriteCells(New Object() {"Accuracy Cb", ValueFormatter.FormatValue(concordance / r, valueFormat)}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Location shift u", ValueFormatter.FormatValue(shift, valueFormat)}, HeData)
        ' The scale shift is sx / sy; sxx 4 and syy 1 give 2.
        ProcedureSteps.WriteCells(New Object() {"Scale shift v", ValueFormatter.FormatValue(Math.Sqrt(sxx / syy), valueFormat)}, HeData)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

' The handler restores the cursor and refreshes the page display, then the sub ends without
' resuming.
Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
