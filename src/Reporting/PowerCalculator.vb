Namespace Reporting

''' <summary>
''' Acceptance sampling plan (procedure 375): the single sampling plan (sample size n, acceptance
''' number c) of smallest n that accepts a lot at the acceptable quality level (cell 1) with
''' probability at least 1 - alpha (cell 3) and one at the rejectable quality level (cell 2) with
''' probability at most beta (cell 4). The number of defectives in the sample is binomial, or
''' hypergeometric when the lot size (cell 5) is given.
''' </summary>
Friend NotInheritable Class PowerCalculator

    Friend Sub Calculate(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim he As ReportTypes.HeType
        Dim rulers(5) As ReportTypes.RulerType
        Dim aql, rql, alpha, beta, lot As Double
        Dim n, c As Integer
        aql = MathHelper.ReadDouble(cells(1).Values(0))
        rql = MathHelper.ReadDouble(cells(2).Values(0))
        alpha = MathHelper.ReadDouble(cells(3).Values(0))
        beta = MathHelper.ReadDouble(cells(4).Values(0))
        lot = Int(MathHelper.ReadDouble(cells(5).Values(0)))
        If Not (0 <= aql And aql < rql And rql <= 1 And 0 < alpha And alpha < 1 And 0 < beta And beta < 1) Then
            MsgBox("The quality levels must satisfy 0 <= AQL < RQL <= 1 and the risks lie between 0 and 1.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        ' For each acceptance number in turn, the smallest sample that holds the consumer's risk;
        ' the first that also holds the producer's risk is the plan.
        For c = 0 To 1000
            n = c + 1
            Do While AcceptProbability(n, c, rql, lot) > beta
                n += 1
                If lot > 0 And n > lot Then Exit Do
            Loop
            If lot > 0 And n > lot Then Exit For
            If AcceptProbability(n, c, aql, lot) >= 1 - alpha Then Exit For
        Next
        ReportPrinter.InitializeRuler(he.TitleRuler)
        ReportPrinter.ResetDocument(he)
        ReportPrinter.SetStandardRulers(rulers, 5)
        CrossProducts.StartTable("Single sampling plan", {"", "Value"}, he, rulers)
        If lot > 0 And n > lot Then
            CrossProducts.WriteCells(he, "No plan within the lot size")
        Else
            CrossProducts.WriteCells(he, "Sample size", CStr(n))
            CrossProducts.WriteCells(he, "Acceptance number", CStr(c))
            CrossProducts.WriteCells(he, "Acceptance at AQL", Format(AcceptProbability(n, c, aql, lot), "0.000000"))
            CrossProducts.WriteCells(he, "Producer's risk", Format(1 - AcceptProbability(n, c, aql, lot), "0.000000"))
            CrossProducts.WriteCells(he, "Consumer's risk", Format(AcceptProbability(n, c, rql, lot), "0.000000"))
        End If
        ReportPrinter.WriteBlankLine(he)
        panel.WriteProcSettingsReport(1, he)
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>
    ''' The probability that a sample of n from a lot with defective proportion p holds at most c
    ''' defectives: binomial, or hypergeometric from a lot of the given size (0 for none).
    ''' </summary>
    Friend Shared Function AcceptProbability(ByVal n As Integer, ByVal c As Integer, ByVal p As Double, ByVal lot As Double) As Double
        If lot <= 0 Then Return MathNet.Numerics.Distributions.Binomial.CDF(p, n, c)
        Dim defectives As Integer = CInt(Math.Round(p * lot))
        Return MathNet.Numerics.Distributions.Hypergeometric.CDF(CInt(lot), defectives, Math.Min(n, CInt(lot)), c)
    End Function

End Class

End Namespace
