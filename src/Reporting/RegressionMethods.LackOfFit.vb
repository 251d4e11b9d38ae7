Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Namespace Reporting
Partial Module RegressionMethods

    Public Sub ComputeLackOfFit(ByRef X() As Double, ByRef Y() As Double, ByRef W() As Double, ByRef lin As Regression.LinRegType)

        Dim I As Integer
        Dim J As Integer
        Dim k As Integer
        Dim NG As Integer
        Dim IRow() As Integer
        Dim N As Integer
        Dim maxD As Integer
        Dim Ni() As Double
        Dim SumW() As Double
        Dim ySum() As Double
        Dim s2sum() As Double
        Dim Wi As Double
        Dim WOld As Double
        Dim XOld As Double
        Dim YOld As Double

        '   This subroutine is designed to do a test of lack-of-fit when there
        '   are replications present in the data.  This occurs often in design
        '   of experiments when a variable is repeated several times.  The test
        '   is the same as the classic lack-of-fit test in the analysis of variance:
        '
        '   Source         df          SS            MS
        '   Model
        '   Error N-2    Observed SSE
        '    PureError   Replications  Pure Error SS Pure Error MS
        '    LackOfFit

        N = CInt(lin.N)
        ' Every group holds at least two values, so there are at most N/2 groups. For N = 10 the
        ' arrays get 7 slots.
        maxD = CInt(N / 2 + 2)
        Call ArraySorter.RankIndices(N, X, IRow)

        ReDim s2sum(maxD)
        ReDim ySum(maxD)
        ReDim Ni(maxD)
        ReDim SumW(maxD)
        NG = 0
        J = 1
        ' Values equal to -1.7E+308 are skipped below, so the first accepted X can never match
        ' this start value.
        XOld = -1.7E+308

        '   Units having like values of X() must be grouped to compute the pure error.

        For k = 1 To CInt(lin.N)
            I = IRow(k)
            If (X(I) <> -1.7E+308 AndAlso Y(I) <> -1.7E+308) Then
                If (lin.WP > 0) Then
                    Wi = W(I)
                Else
                    Wi = 1
                End If
                If (Wi > 0) Then
                    ' X was ranked, so equal X values arrive one after another. A group opens only
                    ' on the second equal value, seeded with the first value held in XOld, YOld
                    ' and WOld. A value seen once never forms a group.
                    If (X(I) = XOld) Then
                        ' J = 1 means the previous value started a new run. J = 0 means the
                        ' current group is still open, so later equal values join it.
                        If (J = 1) Then
                            NG = NG + 1
                            Ni(NG) = 1
                            SumW(NG) = WOld
                            ySum(NG) = YOld * WOld
                            s2sum(NG) = YOld * YOld * WOld
                        End If
                        ' Ni starts at 1 for the seeded value, and the current value then adds one
                        ' more.
                        J = 0
                        Ni(NG) = Ni(NG) + 1
                        SumW(NG) = SumW(NG) + Wi
                        ySum(NG) = ySum(NG) + Y(I) * Wi
                        s2sum(NG) = s2sum(NG) + Y(I) * Y(I) * Wi
                    Else
                        XOld = X(I)
                        YOld = Y(I)
                        WOld = Wi
                        J = 1
                    End If
                End If
            End If
        Next

        ' Clear the variables:

        lin.PureErrorSS = 0
        lin.LOFSS = 0
        lin.PureErrorDF = 0
        lin.PureErrorNG = NG

        'There should be at least one group with more than one value.  If there are no groups,
        'then there were no replications.  If the mean square error is zero, then the Y()
        'values were all equal.  Thus, in both cases, the pure error SS should be zero also.

        If (NG > 0 And lin.MSE > 0) Then

            ' Compute the pure error sum of squares and df.

            For I = 1 To NG
                ' Each group contributes its size minus one. For groups of 3 and 2 this gives 3.
                lin.PureErrorDF = lin.PureErrorDF + Ni(I) - 1
                ' Weighted within-group sum of squares, sum(w*y^2) - (sum(w*y))^2 / sum(w). For Y
                ' values 2 and 4 with weight 1 this is 20 - 36/2 = 2.
                lin.PureErrorSS = lin.PureErrorSS + s2sum(I) - ySum(I) / SumW(I) * ySum(I)
            Next

            ' Compute the LOF SS and DF.
            lin.DFLOF = lin.df - lin.PureErrorDF
            If (lin.DFLOF >= 1 And lin.PureErrorDF >= 1) Then
                lin.LOFSS = lin.SSE - lin.PureErrorSS

                ' Compute the mean squares and F-ratio
                lin.PureErrorMS = lin.PureErrorSS / lin.PureErrorDF
                ' When this check fails, LOFMS, PureErrorF and PureErrorPr are left as they were,
                ' because this routine does not clear them.
                If (lin.LOFSS >= 0 And lin.PureErrorMS > 0) Then
                    lin.LOFMS = lin.LOFSS / lin.DFLOF
                    lin.PureErrorF = lin.LOFMS / lin.PureErrorMS
                    lin.PureErrorPr = 1 - NormalDistribution.FCdf(lin.PureErrorF, lin.DFLOF, lin.PureErrorDF)
                End If
            End If

        End If

    End Sub

    '------------------------------------------------------------------------------------------------------------------------

    Public Sub TrackMinMax(ByRef I As Integer, ByRef bx As Double, ByRef by As Double, ByRef tempgx As Double, ByRef tempgy As Double, ByRef gymin As Double, ByRef gymax As Double)

        If I <> 0 Then
            tempgx = bx
            tempgy = by

            ' X and Y values both widen the same gymin..gymax range.
            If (tempgx <> -1.7E+308) Then
                If (tempgx < gymin) Then gymin = tempgx
                If (tempgx > gymax) Then gymax = tempgx
            End If
            If (tempgy <> -1.7E+308) Then
                If (tempgy < gymin) Then gymin = tempgy
                If (tempgy > gymax) Then gymax = tempgy
            End If
        Else
            tempgx = -1.7E+308
            tempgy = -1.7E+308
        End If

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------
    '   This routine splits the response values, ordered on the sort variable, into
    '   equally sized groups and tests these groups for equal variance.

    Public Sub PrepareEqualVarianceTest(ByRef N As Integer, ByRef yColumn As Integer, ByRef Y() As Double, _
        ByRef X() As Double, ByRef Alpha As Double, ByRef ev As Boundaries.EqualVarianceType)

        Call HypothesisTests.ResetEqualVarianceResult(ev)
        ev.Alpha = Alpha
        ' With fewer than four values, ev keeps only the reset result and Alpha.
        If (N < 4) Then Exit Sub

        Dim I As Integer
        Dim IRow() As Integer
        Dim J As Integer
        Dim K As Integer
        Dim maxd As Integer
        Dim Nd() As Integer
        Dim GroupSize As Integer = CInt(Int(N / yColumn))
        Dim SumNd As Integer
        Dim Dp(,) As Double

        ReDim Nd(yColumn)
        SumNd = 0
        maxd = 0
        For I = 1 To yColumn
            Nd(I) = GroupSize
            SumNd = SumNd + GroupSize
        Next
        ' The remainder goes one value at a time to the first groups. For N = 10 and 3 groups the
        ' sizes are 4, 3 and 3, and maxd is 4.
        For I = 1 To yColumn
            If (SumNd < N) Then
                Nd(I) = Nd(I) + 1
                SumNd = SumNd + 1
            End If
            If (Nd(I) > maxd) Then maxd = Nd(I)
        Next

        ' X is the sort variable and Y is the response vector.
        Call ArraySorter.RankIndices(N, X, IRow)

        ReDim Dp(yColumn, maxd)
        K = 0
        ' Groups are filled in rank order of X, so group 1 holds the Y values with the lowest X.
        For I = 1 To yColumn
            For J = 1 To Nd(I)
                K = K + 1
                Dp(I, J) = Y(IRow(K))
            Next J
        Next I

        Call MatrixPrinter.SortRowValues(yColumn, Nd, Dp)
        Call HypothesisTests.TestBrownForsytheVariance(yColumn, Dp, Nd, ev)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    '   Calculate the mean of the data and the central moments up to order M.

    Public Sub ComputeMomentCoefficients(ByRef N As Integer, ByRef Col As Double, ByRef WP As Integer, ByRef X() As Double, _
        ByRef W() As Double, ByRef M As Integer, ByRef Sums() As Double, ByRef Moments() As Double, ByRef frm As FENBEFEN.PanelFrm)

        ReDim Sums(M)
        ReDim Moments(M)
        ' Col is the count of accepted values, or their weight sum when WP is not 0, and it is the
        ' divisor for the mean and every moment.
        Col = 0#
        If (N < 1) Then Exit Sub
        Moments(1) = 0#

        Dim I As Integer
        Dim J As Integer
        Dim Wi As Double
        Dim Xi As Double
        Dim Dev As Double
        Dim Prod As Double
        Dim SumX As Double

        If (WP = 0) Then

            For I = 1 To N
                If (X(I) <> -1.7E+308) Then
                    SumX = SumX + X(I)
                    Col = Col + 1
                End If
            Next

        Else

            For I = 1 To N
                Xi = X(I)
                Wi = W(I)
                If (Not (X(I) = -1.7E+308) And Wi > 0) Then
                    SumX = SumX + Xi * Wi
                    Col = Col + Wi
                End If
            Next

        End If

        If (Col <= 0) Then Exit Sub
        SumX = SumX / Col
        Moments(1) = SumX

        If (WP = 0) Then

            For I = 1 To N
                If (I Mod 1000 = 0) Then
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(frm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(I))
                End If
                If (X(I) <> -1.7E+308) Then
                    Dev = MathHelper.SafeAdd(X(I), -SumX)
                    Prod = Dev
                    ' Prod equals Dev^J at step J, so Sums(J) collects the J-th power of the
                    ' deviations. Sums(1) stays 0.
                    For J = 2 To M
                        Prod = Prod * Dev
                        Sums(J) = Sums(J) + Prod
                    Next
                End If
            Next

        Else

            For I = 1 To N
                ' The weighted loop yields to the UI every 100 rows but writes a note only every
                ' 1000 rows.
                If (I Mod 100 = 0) Then
                    ProgressReporter.DoEvents()
                End If
                If (I Mod 1000 = 0) Then
                    NoteWriter.AppendText(frm.RichTextBox_Notes, StringTable.GetString(570922) & CStr(I))
                End If
                If (Not (X(I) = -1.7E+308) And W(I) > 0) Then
                    Dev = MathHelper.SafeAdd(X(I), -SumX)
                    Prod = Dev
                    For J = 2 To M
                        Prod = Prod * Dev
                        Sums(J) = Sums(J) + Prod * W(I)
                    Next
                End If
            Next

        End If

        ProgressReporter.DoEvents()
        If (Col > ReportSettings.Epsilon) Then
            For J = 2 To M
                ' Only orders above 4 with a near-zero sum are forced to exactly 0.
                If (J > 4) Then
                    If (Abs(Sums(J)) < ReportSettings.Epsilon) Then
                        Sums(J) = 0
                    End If
                End If
                ' The divisor is Col, not Col - 1. For X = 1, 2, 3 the mean is 2 and Moments(2) =
                ' 2/3.
                Moments(J) = Sums(J) / Col
            Next
        End If

    End Sub

End Module
End Namespace
