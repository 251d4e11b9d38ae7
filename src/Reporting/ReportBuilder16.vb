Namespace Reporting
''' <summary>
''' Procedure 70: the Mantel-Haenszel test of a common odds ratio over strata, each stratum a row
''' of four counts (cells 1 to 4: a and b the first row of its two-by-two table, c and d the
''' second): each stratum's odds ratio ad / bc, the Mantel-Haenszel common odds ratio
''' sum(ad / n) / sum(bc / n) with Robins, Breslow and Greenland's limits at the level of cell 5,
''' and the chi-square of sum(a) against its expectation, with continuity correction, on 1 df.
''' </summary>
Friend NotInheritable Class ReportBuilder16

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim counts(4) As DataTypes.ValueType
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.RefreshNames()
        For j As Integer = 1 To 4
            counts(j).VarNo = SpecParser.ReadFirstValue(0, CStr(cells(j).Values(0)))
            counts(j).InternalType = FENBEFEN.Enums._InternalType.Numeric
            If counts(j).VarNo < 1 Then
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If
        Next j
        Dim alpha As Double = 1 - MathHelper.ReadDouble(cells(5).Values(0)) / 100
        Dim valueFormat As String = ValueFormatter.GetFormat(cells(6).Values(0), 0)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), "", "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Stratum", "a", "b", "c", "d", "Odds ratio"}, HeData)
        Dim r, s, pr, ps, qr, qs, sumA, expected, variance As Double
        For row As Integer = 1 To CellWriter.GetCount()
            If FilterEngine.IsRowAllowed(row) Then
                Dim cell(4) As Double
                Dim complete As Boolean = True
                For j As Integer = 1 To 4
                    counts(j).Row = row
                    Dim value As Object = CellWriter.GetValue(counts(j))
                    If counts(j).IsMissing OrElse Not IsNumeric(value) Then complete = False : Exit For
                    cell(j) = CDbl(value)
                Next j
                Dim n As Double = cell(1) + cell(2) + cell(3) + cell(4)
                If complete And n > 1 Then
                    Dim a As Double = cell(1), b As Double = cell(2), c As Double = cell(3), d As Double = cell(4)
                    ProcedureSteps.WriteCells(New Object() {row, a, b, c, d, ValueFormatter.FormatValue(If(b * c > 0, a * d / (b * c), CellWriter.MissingValue), valueFormat)}, HeData)
                    ' Robins, Breslow and Greenland: R = ad/n, S = bc/n, P = (a + d)/n, Q = (b + c)/n.
                    r += a * d / n
                    s += b * c / n
                    pr += (a + d) / n * a * d / n
                    ps += ((a + d) / n * b * c / n + (b + c) / n * a * d / n)
                    qs += (b + c) / n * b * c / n
                    sumA += a
                    expected += (a + b) * (a + c) / n
                    variance += (a + b) * (c + d) * (a + c) * (b + d) / (n * n * (n - 1))
                End If
            End If
        Next row
        Dim common As Double = r / s
        Dim se As Double = Math.Sqrt(pr / (2 * r * r) + ps / (2 * r * s) + qs / (2 * s * s))
        Dim z As Double = Math.Abs(NormalDistribution.ComputeNormalQuantile(alpha / 2))
        Dim chiSquare As Double = (Math.Abs(sumA - expected) - 0.5) ^ 2 / variance

        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"", "Estimate", "LCL", "UCL"}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Common odds ratio", ValueFormatter.FormatValue(common, valueFormat),
            ValueFormatter.FormatValue(common * Math.Exp(-z * se), valueFormat), ValueFormatter.FormatValue(common * Math.Exp(z * se), valueFormat)}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"", "Chi-square", "DF", "Prob"}, HeData)
        ProcedureSteps.WriteCells(New Object() {"Mantel-Haenszel", ValueFormatter.FormatValue(chiSquare, valueFormat), 1,
            ValueFormatter.FormatValue(1 - NormalDistribution.ChiSquareCdf(chiSquare, 1), valueFormat)}, HeData)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
