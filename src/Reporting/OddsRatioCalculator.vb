' Computes z statistics and p-values for a 2x2 table's odds ratio: one based on the log odds ratio
' over a Woolf-type standard error, one using a Robins–Breslow–Greenland-style variance, and exact
' tail probabilities from BrentSolver.Evaluate. It normalizes the result of d.Clone() rather than
' d itself.
Option Strict Off
Option Explicit On

Imports System

Namespace Reporting
Partial Module OddsRatioCalculator

    Public Sub ComputeIntervals(ByRef d As ReportTypes.ModelSpec, ByRef e() As Double, ByRef g() As Double)
        Dim i As Double, j As Double, m As Double, n As Double, o As Integer

        Dim r As Integer, y As Double, Dist As Boundaries.BoundParams
        Dim d1 As ReportTypes.ModelSpec
        Dim bu As Double, bv As Double, bw As Double, bx As Double, by As Double
        r = 9
        ' Slots 1 to 9 hold three triples of statistic and p-value: two-sided, lower tail, upper
        ' tail. Index 0 is unused.
        ReDim e(r)
        ReDim g(r)

        Dim temp As Object = d.Clone()
        d1 = CType(temp, ReportTypes.ModelSpec)
        BrentSolver.Normalize(d1)

        ' This sentinel stays in every slot when any cell is zero, and in slots 1 to 3 when y is
        ' zero.
        For o = 1 To r
            e(o) = -1.7E+308
            g(o) = -1.7E+308
        Next o
        If (d1.CellB > 0.0# And d1.CellC > 0.0# And d1.CellA > 0.0# And d1.CellD > 0.0#) Then
            bu = System.Math.Log(System.Math.Abs(d1.CellA * d1.CellD / (d1.CellB * d1.CellC)))
            ' Example: a=b=c=d=10 gives log(1)=0 and y=sqrt(0.4)≈0.632, so z=0.
            y = System.Math.Sqrt(System.Math.Abs(1.0# / d1.CellA + 1.0# / d1.CellB + 1.0# / d1.CellC + 1.0# / d1.CellD))
            If (y > 0.0#) Then
                e(1) = bu / y
                g(1) = 2.0# * NormalDistribution.NormalCdf(-System.Math.Abs(e(1)))
                e(2) = e(1)
                e(3) = e(1)
                g(2) = NormalDistribution.NormalCdf(e(2))
                g(3) = 1.0# - g(2)
            End If

            i = d1.CellA + d1.CellD
            j = d1.CellC + d1.CellB
            m = d1.CellA * d1.CellD
            n = d1.CellC * d1.CellB
            ' With P=a+d, Q=b+c, R=ad, S=bc, this is P/(2R)+(PS+QR)/(2RS)+Q/(2S). For all cells
            ' equal to 10 it gives 0.1+0.2+0.1=0.4, which matches the variance used for slot 1.
            y = i / (2.0# * m) + (i * n + j * m) / (2.0# * m * n) + j * n / (2.0# * n * n)

            y = System.Math.Sqrt(System.Math.Abs(y))
            e(4) = bu / y
            g(4) = 2.0# * NormalDistribution.NormalCdf(-System.Math.Abs(e(4)))
            e(5) = e(4)
            e(6) = e(4)
            g(5) = NormalDistribution.NormalCdf(e(5))
            g(6) = 1.0# - g(5)

            ' Cells are truncated to whole counts for the exact calculation.
            bv = Int(d1.CellA)
            bw = Int(d1.CellB)
            bx = Int(d1.CellC)
            by = Int(d1.CellD)

            Dist.RowTotal1 = bv + bw
            Dist.RowTotal2 = bx + by
            Dist.ColumnTotal = bv + bx
            Dist.Count = bv
            Dist.Tail = 0
            Dist.Scale = 1.0#
            BrentSolver.Evaluate(Dist)
            e(7) = bv : g(7) = Dist.Probability
            Dist.Tail = 1
            Dist.Scale = 1.0#
            BrentSolver.Evaluate(Dist)
            e(8) = bv : g(8) = Dist.Probability
            e(9) = bv
            ' The two-sided exact p-value is twice the smaller tail, capped at 1.
            g(9) = 2.0# * MathHelper.Minimum(g(7), g(8))
            If (g(9) > 1.0#) Then
                g(9) = 1.0#
            End If
        End If
    End Sub

End Module
End Namespace
