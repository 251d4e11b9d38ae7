' Implements Grubbs' extreme studentized deviation outlier test on 1-based arrays, where element 0
' is unused. GrubbsCalc takes the mean and sample standard deviation, chooses the lowest or
' highest value according to the hypothesis type, and turns its ESD into a t statistic and a
' probability. GrubbsUpdate then removes the flagged element by the index GrubbsCalc returned, so
' the two can be called in turn to strip outliers one at a time.
Imports Reporting

Namespace FENBEFEN
Public Module OutlierTestsSubs

    Public Sub GrubbsCalc(ByVal HypoType As Integer, _
                      ByRef N As Integer, _
                      ByRef X1() As Double, _
                      ByRef X_ESD As Double, _
                      ByRef ESD As Double, _
                      ByRef ESDProb As Double, _
                      ByRef ISDN As Integer)

    ' Purpose -
    ' To return the ESD for the extremes for one dataset.
    ' M630, Grubb's, Extreme Studentized Deviation (ESD) Test

    ' Declare the variables.
        Dim i As Integer
        Dim Sum As Double
        Dim X_Bar As Double
        Dim ESD_Num As Double
        Dim ESD_Denom As Double
        Dim SSS As Double
        Dim Std As Double
        Dim Min1 As Double
        Dim MinN As Integer
        Dim Max1 As Double
        Dim MaxN As Integer
        Dim tValue As Double
        Dim tProb As Double
        Dim ESDt As Double
        Dim dN As Double
        Dim ESD_Num_Tot As Double
        Dim Factor As Double
        Dim Diff As Double

        ' Initialize variables
        Sum = 0
        i = 0
        SSS = 0
        ' ESDProb stays 1 when N is below 1, when every value is equal (Std 0), or when the t
        ' denominator is zero.
        ESDProb = 1
        Std = 0
        dN = N
        ' Calculate the mean.

        If N >= 1 Then
            For i = 1 To N
                Sum = Sum + X1(i)
            Next i
            X_Bar = Sum / dN
            ' Calculate the standard deviation.
            For i = 1 To N
                Diff = MathHelper.Add(X1(i), -X_Bar)
                SSS = SSS + Diff * Diff
            Next i
            ' With one point the n-1 divisor would be zero, so Std stays 0 and the test is
            ' skipped.
            If N >= 2 Then
                Std = System.Math.Sqrt(System.Math.Abs(SSS / (dN - 1.0#)))
            End If
            If Std > 0 Then

                ' Calculate the ESD
                Max1 = X1(1)
                Min1 = X1(1)
                MaxN = 1
                MinN = 1
                For i = 1 To N
                    If X1(i) > Max1 Then
                        Max1 = X1(i)
                        MaxN = i
                    End If
                    If X1(i) < Min1 Then
                        Min1 = X1(i)
                        MinN = i
                    End If
                Next i
                ' Both deviations are positive distances from the mean: ESD_Num for the maximum,
                ' ESD_Denom for the minimum.
                ESD_Num = (Max1 - X_Bar) / Std
                ESD_Denom = (X_Bar - Min1) / Std
                ' 0 is two-sided and takes the larger deviation, doubling the probability; 1 tests
                ' the minimum and 2 the maximum, one-sided.
                Select Case HypoType
                    Case 0
                        If System.Math.Abs(ESD_Num) > System.Math.Abs(ESD_Denom) Then
                            ISDN = MaxN
                            ESD = ESD_Num
                            X_ESD = Max1
                        Else
                            ISDN = MinN
                            ESD = System.Math.Abs(ESD_Denom)
                            X_ESD = Min1
                        End If
                        Factor = 2.0#
                    Case 1
                        ISDN = MinN
                        ESD = System.Math.Abs(ESD_Denom)
                        X_ESD = Min1
                        Factor = 1.0#
                    Case 2
                        ISDN = MaxN
                        ESD = ESD_Num
                        X_ESD = Max1
                        Factor = 1.0#
                End Select
                ' These give t² = n(n-2)G²/((n-1)²-nG²). For 1,2,3,10: mean 4, Std √(50/3),
                ' G²=2.16, t² = 17.28/0.36 = 48.
                ESD_Num_Tot = dN * (dN - 2.0#) * ESD * ESD
                ESD_Denom = (dN - 1.0#) * (dN - 1.0#) - dN * ESD * ESD
                ' ESD_Denom could be zero if the ESD is large and n is 3 or 4, in
                '   which case then we have a division error.  In this case set ESDt = 0.
                ESDt = 0.0#
                If System.Math.Abs(ESD_Denom) > 0.0# Then
                    ESDt = ESD_Num_Tot / ESD_Denom
                    tValue = System.Math.Sqrt(System.Math.Abs(ESDt))
                    tProb = 1.0# - NormalDistribution.Tprob(tValue, N - 2.0#) ' upper tail probability
                    ' Multiplying by n applies a Bonferroni-style correction across all points,
                    ' and the result is then capped at 1.
                    ESDProb = (tProb * dN) * Factor
                    If ESDProb > 1.0# Then
                        ESDProb = 1.0#
                    End If
                End If

            End If

        End If

    End Sub

    Public Sub GrubbsUpdate(ByRef N As Integer, _
    ByRef X1() As Double, _
    ByVal ISDN As Integer)
        ' Purpose -
        ' To update the dataset with the ESD point take off.
        ' Declare the variables.
        Dim X2() As Double
        Dim i As Integer
        Dim J As Integer

        ' Initialize variables
        X2 = X1.Clone()
        ' ReDim without Preserve empties X1, so the surviving values are copied back from the
        ' clone into slots 1 to N-1.
        ReDim X1(N - 1)
        J = 0
        For i = 1 To N
            If (i <> ISDN) Then
                J = J + 1
                X1(J) = X2(i)
            End If
        Next i
        ' N now counts the kept points, ready for the next GrubbsCalc call.
        N = J

    End Sub
End Module
End Namespace
