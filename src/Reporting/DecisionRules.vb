' Fills the confidence bounds, p-values and decision text of a ConfidenceLimits.EquivTestType in
' place, using its CI.Value, CI.SE, Z, LowBound and UpBound with normal-tail probabilities. The
' two-sided routines test the value against both bounds and keep the larger p-value. The one-sided
' routines test it only against LowBound. Each routine in a pair differs only in the Decision
' wording used when the p-value falls below alpha. When SE is not positive, every numeric result
' is set to -1.7E+308 and Decision is cleared.
Namespace Reporting
Module DecisionRules

   Public Sub ApplyTwoSidedTestWithText(ByRef ltta As ConfidenceLimits.EquivTestType, _
                              ByRef alpha As Double, ByRef leftCh As String)
      Dim se As Double = ltta.CI.SE
      If se > 0.0 Then
         ' t1 counts how many standard errors the estimate sits above LowBound, and t2 how many it
         ' sits below UpBound; Value 0.1, LowBound -0.2, UpBound 0.2 and SE 0.1 give t1 = 3 and t2
         ' = 1.
         Dim t1 As Double = (ltta.CI.Value - ltta.LowBound) / se
         Dim t2 As Double = (-ltta.CI.Value + ltta.UpBound) / se
         ltta.CI.Lower = ltta.CI.Value - ltta.Z * se
         ltta.CI.Upper = ltta.CI.Value + ltta.Z * se
         ltta.PValue1 = 1.0 - NormalDistribution.NormalCdf(t1)
         ltta.PValue2 = 1.0 - NormalDistribution.NormalCdf(t2)
         ' Keeping the larger tail means the test passes only when both sides pass: in the
         ' example, 1 - NormalCdf(3) ≈ 0.0013 and 1 - NormalCdf(1) ≈ 0.159, so PValue ≈ 0.159 and
         ' alpha 0.05 takes the Else branch.
         ltta.PValue = MathHelper.Max(ltta.PValue1, ltta.PValue2)

         If ltta.PValue < alpha Then
            ' Decision becomes leftCh followed by UpBound in its default string form.
            ltta.Decision = leftCh & ltta.UpBound
         Else
            ltta.Decision = StringTable.GetString(1018653)
         End If
      Else
         ' Without a positive SE no statistic is computed, so each result gets -1.7E+308 rather
         ' than keeping the caller's earlier values.
         ltta.CI.Lower = -1.7E+308
         ltta.CI.Upper = -1.7E+308
         ltta.PValue1 = -1.7E+308
         ltta.PValue2 = -1.7E+308
         ltta.PValue = -1.7E+308
         ltta.Decision = ""
      End If
   End Sub

   Public Sub ApplyTwoSidedTest(ByRef ltta As ConfidenceLimits.EquivTestType, _
                               ByRef alpha As Double, ByRef leftCh As String)

      Dim se As Double = ltta.CI.SE
      If se > 0.0 Then
         Dim t1 As Double = (ltta.CI.Value - ltta.LowBound) / se
         Dim t2 As Double = (-ltta.CI.Value + ltta.UpBound) / se

         ltta.CI.Lower = ltta.CI.Value - ltta.Z * se
         ltta.CI.Upper = ltta.CI.Value + ltta.Z * se

         ltta.PValue1 = 1.0 - NormalDistribution.NormalCdf(t1)
         ltta.PValue2 = 1.0 - NormalDistribution.NormalCdf(t2)
         ltta.PValue = MathHelper.Max(ltta.PValue1, ltta.PValue2)

         ' Same computation as the routine above; only the wording comes from the string table
         ' instead of leftCh.
         If ltta.PValue < alpha Then
            ltta.Decision = StringTable.GetString(796544)
         Else
            ltta.Decision = StringTable.GetString(1067885)
         End If
      Else
         ltta.CI.Lower = -1.7E+308
         ltta.CI.Upper = -1.7E+308
         ltta.PValue1 = -1.7E+308
         ltta.PValue2 = -1.7E+308
         ltta.PValue = -1.7E+308
         ltta.Decision = ""
      End If
   End Sub

   Public Sub ApplyOneSidedTestWithText(ByRef xltt As ConfidenceLimits.EquivTestType, _
                               ByRef alpha As Double, ByRef leftCh As String)
      Dim se As Double = xltt.CI.SE
      If se > 0.0 Then
         ' Only the distance above LowBound is tested, so only CI.Lower is set and PValue is
         ' PValue1 alone; CI.Upper and PValue2 keep whatever the caller passed in.
         Dim t1 As Double = (xltt.CI.Value - xltt.LowBound) / se
         xltt.CI.Lower = xltt.CI.Value - xltt.Z * se
         xltt.PValue1 = 1.0 - NormalDistribution.NormalCdf(t1)
         xltt.PValue = xltt.PValue1
         If xltt.PValue < alpha Then
            xltt.Decision = leftCh & xltt.UpBound
         Else
            xltt.Decision = StringTable.GetString(1018653)
         End If
      Else
         ' Unlike the computed branch, this path also overwrites CI.Upper and PValue2.
         xltt.CI.Lower = -1.7E+308
         xltt.CI.Upper = -1.7E+308
         xltt.PValue1 = -1.7E+308
         xltt.PValue2 = -1.7E+308
         xltt.PValue = -1.7E+308
         xltt.Decision = ""
      End If
   End Sub

   Public Sub ApplyOneSidedTest(ByRef xltt As ConfidenceLimits.EquivTestType, _
                               ByRef alpha As Double, ByRef leftCh As String)
      Dim se As Double = xltt.CI.SE
      If se > 0.0 Then
         Dim t1 As Double = (xltt.CI.Value - xltt.LowBound) / se
         xltt.CI.Lower = xltt.CI.Value - xltt.Z * se
         xltt.PValue1 = 1.0 - NormalDistribution.NormalCdf(t1)
         xltt.PValue = xltt.PValue1
         If xltt.PValue < alpha Then
            xltt.Decision = StringTable.GetString(796544)
         Else
            xltt.Decision = StringTable.GetString(1067885)
         End If
      Else
         xltt.CI.Lower = -1.7E+308
         xltt.CI.Upper = -1.7E+308
         xltt.PValue1 = -1.7E+308
         xltt.PValue2 = -1.7E+308
         xltt.PValue = -1.7E+308
         xltt.Decision = ""
      End If
   End Sub

End Module
End Namespace
