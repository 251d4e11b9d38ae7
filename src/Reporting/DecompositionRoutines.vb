' Decomposes a symmetric matrix per group and its correlation-scaled form, then turns the log sums
' into corrected chi-square and F p-values. DecomposeAndScore walks groups 0 to N, stores each
' group's decomposition values and log sums, and accumulates lstar, lambda and lstarvar over
' groups 1 to N only, reporting trouble through Error1. ComputeAdjustedInterval takes a pooled
' lngU plus those three sums and returns the statistics, degrees of freedom and p-values. It
' checks lngU against -999999999.0, the same value DecomposeAndScore writes for a group whose
' decomposition had a too-small value.
Imports System.Math

Namespace Reporting
Module DecompositionRoutines

#Region " Compute Moments "

   Public Sub DecomposeAndScore(ByRef pp As Integer, _
                          ByRef N As Integer, _
                          ByRef k As Integer(), _
                          ByRef v As Double(,,), _
                          ByRef rowz As Integer, _
                          ByRef m As Double(,), _
                          ByRef lngdetm As Double(,), _
                          ByRef lngDetAve As Double(), _
                          ByRef lngDetSS As Double(), _
                          ByRef lstar As Double, _
                          ByRef lstarvar As Double, _
                          ByRef lambda As Double, _
                          ByRef Error1 As Integer)

      Dim lngDet As Double
      Dim p() As Double, xtx(,) As Double

      Dim total As Double
      Dim error2 As Integer
      Dim blockRow As Integer, blockCol As Integer
      Dim p2(,) As Double = New Double(0, 0) {}

      ' Outputs are reset first so an early exit leaves zero sums; N of zero or less sets Error1 =
      ' 1.
      Error1 = 0
      lstarvar = 0
      lambda = 0
      lstar = 0
      If N <= 0 Then
         Error1 = 1
         Exit Sub
      End If
      ' ReDim replaces the caller's ByRef arrays, so lngDetSS starts each group at zero before
      ' logs are added into it; groups run 0 to N, matrix entries 1 to pp.
      ReDim xtx(pp, pp), p(pp), lngDetAve(N), lngDetSS(N)
      Dim j As Integer
      Redim m(N, pp), lngdetm(N, pp)
      For i As Integer = 0 To N
         Call ProgressReporter.DoEvents()
         Dim nu As Double = k(i) - 1.0
         ReDim p2(pp, pp)

         ' With rowz = 0 only the upper triangle is read, each (I1, J1) mapped by
         ' MatrixPrinter.MapToBlockIndex to its place in v and mirrored; otherwise the full pp by
         ' pp block is copied.
         If rowz = 0 Then
            For I1 As Integer = 1 To pp
               For J1 As Integer = I1 To pp
                  Call MatrixPrinter.MapToBlockIndex(I1, J1, blockRow, blockCol)
                  p2(I1, J1) = v(i, blockRow, blockCol)
                  p2(J1, I1) = p2(I1, J1)
               Next J1
            Next I1
         Else
            For I1 As Integer = 1 To pp
               For J1 As Integer = 1 To pp
                  p2(I1, J1) = v(i, I1, J1)
               Next J1
            Next I1
         End If

         Call MatrixPrinter.ComputeEigenDecomposition(pp, 1, p2, p, xtx)
         total = 0.0 : error2 = 0
         For I1 As Integer = 1 To pp
            ' Values under ReportSettings.Epsilon are zeroed instead of logged, so Log never sees
            ' zero or a negative; Error1 = 3 records this but the loop continues.
            If p(I1) >= ReportSettings.Epsilon Then
               total += Log(p(I1))
            Else
               error2 = -1 : p(I1) = 0.0 : Error1 = 3
            End If
            m(i, I1) = p(I1)
         Next I1
         ' lngDet is Exp of the log sum, the product of the values, or 0 when any value was too
         ' small.
         If error2 <> 0 Then
            lngDetAve(i) = -999999999.0
            lngDet = 0.0
         Else
            lngDetAve(i) = total
            lngDet = Exp(total)
         End If
         ' Group 0 is stored but never summed. A later group with zero product or nu <= 0 ends the
         ' routine with Error1 = 2, leaving later groups zero. Example: k(1) = 5, k(2) = 3 give nu
         ' 4 and 2, lambda = 0.75, lstarvar = 1/16 + 1/4 = 0.3125.
         If i > 0 Then
            If lngDet = 0.0 Or nu <= 0.0 Then
               Error1 = 2
               Exit Sub
            End If
            lstar += nu * Log(lngDet)
            lambda += 1.0 / nu
            lstarvar += 1.0 / (nu * nu)
         End If
         'NOW REPEAT COMPUTATIONS FOR CORRELATION MATRIX
         For I1 As Integer = 1 To pp
            For j = I1 + 1 To pp
               ' Off-diagonals are divided by the square roots of their two diagonals, with Abs
               ' covering negative diagonals; a divisor at or below Epsilon gives 0.
               Dim tte As Double = Sqrt(Abs(p2(I1, I1))) * Sqrt(Abs(p2(j, j)))
               If tte > ReportSettings.Epsilon Then
                  tte = p2(I1, j) / tte
               Else
                  tte = 0.0
               End If
               p2(I1, j) = tte
               p2(j, I1) = tte
            Next j
            ' The diagonal is set to 1 only after row I1 is scaled, because later rows still
            ' divide by their own untouched diagonals.
            p2(I1, I1) = 1.0
         Next I1
         Call MatrixPrinter.ComputeEigenDecomposition(pp, 1, p2, p, xtx)
         Dim error3 As Integer = 0
         For I1 As Integer = 1 To pp
            ' Same small-value rule, flagged only through lngDetSS(i) = -999999999.0, not Error1.
            If p(I1) < ReportSettings.Epsilon Then
               p(I1) = 0.0 : error3 = -1
            Else
               lngDetSS(i) += Log(p(I1))
            End If
            lngdetm(i, I1) = p(I1)
         Next I1
         If error3 <> 0 Then
            lngDetSS(i) = -999999999.0
         End If
      Next i
      p2 = New Double(0, 0) {}
   End Sub

   Public Sub ComputeAdjustedInterval(ByRef lngU As Double, _
       ByRef n As Integer, _
       ByRef k As Integer, _
       ByRef Nparms As Integer, _
       ByRef lstar As Double, _
       ByRef lstarvar As Double, _
       ByRef lambda As Double, _
       ByRef lambdafactor_Renamed As Double, _
       ByRef SSSmall As Double, _
       ByRef v1 As Double, _
       ByRef v2 As Double, _
       ByRef nf As Integer, _
       ByRef nd As Integer, _
       ByRef lrPValue As Double, _
       ByRef p1 As Double, _
       ByRef LRSmall As Double)

      LRSmall = 0.0
      ProgressReporter.DoEvents()
      ' Runs only with a usable lngU and at least two groups; otherwise degrees of freedom are 0
      ' and both p-values 1, while SSSmall keeps the caller's value.
      If lngU <> -999999999.0 And k > 1 Then
         ' LRSmall is lngU weighted by n - k minus the per-group sum lstar.
         Dim lngBar As Double = (n - k) * lngU
         LRSmall = lngBar - lstar
         ' temp, the first degrees of freedom, is (k - 1) * Nparms * (Nparms + 1) / 2: k = 3,
         ' Nparms = 2 give 6.
         Dim temp As Double = 0.5 * (k - 1.0) * Nparms * (Nparms + 1.0)
         ' alph1 and alph2 use lambda and lstarvar with the pooled 1/(n - k) and its square
         ' removed; for Nparms = 2 the factors are 13 and 4.
         Dim x3 As Double = (lambda - 1.0 / (n - k)) * (2.0 * (CDbl(Nparms) * Nparms) + 3.0 * Nparms - 1.0)
         Dim alph1 As Double = x3 / (6.0 * (k - 1.0) * (Nparms + 1.0))
         Dim x4 As Double = 1.0 / (CDbl(n - k) * (n - k))
         Dim alph2 As Double = (lstarvar - x4) * ((Nparms - 1.0) * (Nparms + 2.0)) / (6.0 * (k - 1.0))
         Dim beta1 As Double = alph2 - alph1 * alph1
         ' bartlettU is the second degrees of freedom as an absolute value; the sign of beta1
         ' picks the formula for f2 and the F statistic.
         Dim bartlettU As Double = Abs((temp + 2.0) / beta1)
         Dim f1 As Double, f2 As Double
         If beta1 <= 0.0 Then
            f2 = bartlettU / (1.0 - alph1 + 2.0 / bartlettU)
            lambdafactor_Renamed = bartlettU * LRSmall / (temp * (f2 - LRSmall))
         Else
            f2 = temp / (1.0 - alph1 - temp / bartlettU)
            lambdafactor_Renamed = LRSmall / f2
         End If
         ' A negative F statistic zeroes LRSmall, temp and bartlettU, so nf, nd, v1 and v2 become
         ' 0 and lrPValue is 1.
         If lambdafactor_Renamed < 0.0 Then
            lambdafactor_Renamed = 0.0 : LRSmall = 0.0 : temp = 0.0 : bartlettU = 0.0
         End If
         ' Capping at 32000 keeps CInt within Integer range; CInt rounds to nearest.
         If temp < 32000.0 Then
            nf = CInt(temp)
         Else
            nf = 32000
         End If
         If bartlettU < 32000.0 Then
            nd = CInt(bartlettU)
         Else
            nd = 32000
         End If

         v1 = temp : v2 = bartlettU

         ' SSSmall is LRSmall scaled by 1 - alph1, clamped at 0, then tested as chi-square with v1
         ' degrees of freedom for p1.
         SSSmall = LRSmall * (1.0 - alph1)

         If SSSmall < 0.0 Then
            SSSmall = 0.0
         End If
         p1 = 1.0 - NormalDistribution.ChiSquareCdf(SSSmall, v1)
         f1 = lambdafactor_Renamed
         ' f2's formula value is replaced by the integer nf, so the F test uses rounded, capped
         ' degrees of freedom.
         f2 = nf
         Dim f3 As Double = nd
         If f3 > 32000 Then
            f3 = 32000
         End If
         If f1 > 0.0 Then
            lrPValue = 1.0 - NormalDistribution.FCdf(f1, f2, f3)
         Else
            f1 = 0.0 : lrPValue = 1.0
         End If
      Else
         lambdafactor_Renamed = 0.0
         nf = 0 : nd = 0 : v1 = 0.0 : v2 = 0.0 : lrPValue = 1.0 : p1 = 1.0
      End If
   End Sub

#End Region

End Module
End Namespace
