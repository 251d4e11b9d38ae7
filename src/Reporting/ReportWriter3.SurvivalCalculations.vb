Namespace Reporting
Partial Module ReportWriter3
    Public Sub ComputeSurvivalLimits(ByRef N As Integer, ByRef ZAlpha As Double, ByRef CLType As ConfidenceLimits.ConLimType)
        'Purpose: To compute S confidence by transforming the SE
        'and set the CL_TYpes to not available if we are missing
        'either value or SE.
        'Check to see if value could not be obtained
        If Not CLType.Value = -1.7E+308 And Not CLType.SE = -1.7E+308 Then
            ' N selects the transform: 1 for plain limits, 2 for log, and any other value for
            ' arcsine-square-root.
            Select Case N
                Case 1
                    'Straight CL
                    CLType.Lower = CLType.Value - (ZAlpha * CLType.SE)
                    ' S is a probability, so the plain limits are clipped to [0,1].
                    If CLType.Lower < 0 Then CLType.Lower = 0
                    CLType.Upper = CLType.Value + (ZAlpha * CLType.SE)
                    If CLType.Upper > 1 Then CLType.Upper = 1
                Case 2
                    'Log Transformation
                    Dim tSE As Double = CLType.SE / CLType.Value
                    ' Log(1) = 0 would divide by zero, and Log(0) is undefined. For Value 0 or
                    ' outside (0,1], Lower and Upper keep whatever they held on entry.
                    If CLType.Value > 0 And CLType.Value < 1 Then
                        Dim tPow As Double
                        tPow = ZAlpha * tSE / Math.Log(CLType.Value)
                        ' Math.Exp overflows to infinity above about 709. Past this limit the
                        ' previous Lower and Upper are left in place.
                        If tPow < 700.0 Then
                            tPow = Math.Exp(tPow)
                            If tPow > 0 Then
                                'these are inverted here from formula
                                'because they will be used to define z score
                                CLType.Lower = CLType.Value ^ (1.0 / tPow)
                                CLType.Upper = CLType.Value ^ tPow
                            End If
                        End If
                    ElseIf CLType.Value = 1 Then
                        ' S = 1 has no spread on this scale, so both limits collapse to 1.
                        CLType.Lower = 1
                        CLType.Upper = 1
                    End If
                Case Else  'Asin(sqrt(S))
                    Dim tSin As Double
                    Dim tUpper As Double
                    Dim tLower As Double
                    Dim tSE As Double
                    tSin = MathHelper.ArcSin(Math.Sqrt(Math.Abs(CLType.Value)))
                    tSE = CLType.SE / CLType.Value
                    If CLType.Value > 0 And CLType.Value < 1 Then
                        ' Works on the arcsine-square-root scale. The bounds are clamped to [0,
                        ' pi/2] below so that Sin^2 maps them back monotonically into [0,1].
                        tLower = tSin - ((ZAlpha) / 2.0 * tSE * Math.Sqrt(CLType.Value / (1 - CLType.Value)))
                        tUpper = tSin + ((ZAlpha) / 2.0 * tSE * Math.Sqrt(CLType.Value / (1 - CLType.Value)))
                        If tLower > 0 Then CLType.Lower = tLower Else CLType.Lower = 0
                        If tUpper < 1.570796326794895 Then CLType.Upper = tUpper Else CLType.Upper = 1.570796326794895
                        CLType.Lower = Math.Pow(Math.Sin(CLType.Lower), 2)
                        CLType.Upper = Math.Pow(Math.Sin(CLType.Upper), 2)
                    ElseIf CLType.Value = 1 Then
                        CLType.Lower = 1
                        CLType.Upper = 1
                    End If
            End Select
        Else
            ' A missing value or SE makes both limits not available.
            CLType.Lower = -1.7E+308
            CLType.Upper = -1.7E+308
        End If
    End Sub
    Public Sub ComputeHazardLimits(ByRef N As Integer, ByRef ZAlpha As Double, ByRef CLType As ConfidenceLimits.ConLimType)
        'Purpose: To compute CHF confidence intervals.
        'Base options use transformations of the var(CHF).
        'Check to see if value could not be obtained
        If Not CLType.Value = -1.7E+308 And Not CLType.SE = -1.7E+308 Then
            Select Case N
                Case 1
                    'Straight CL
                    CLType.Lower = CLType.Value - (ZAlpha * CLType.SE)
                    If CLType.Lower < 0 Then CLType.Lower = 0
                    ' The cumulative hazard has no upper bound, so only the lower limit is
                    ' clipped.
                    CLType.Upper = CLType.Value + (ZAlpha * CLType.SE)
                Case 2
                    'Add a Constant
                    Dim tSE As Double

                    'Avoid a divide by zero
                    If CLType.Value > 0 Then
                        tSE = ZAlpha * CLType.SE / CLType.Value

                        'Limit to stop an overflow
                        If tSE < 700.0 Then
                            tSE = Math.Exp(tSE)
                            If tSE > 0 Then
                                'these are inverted here from formula
                                'because they will be used to define z score
                                CLType.Lower = CLType.Value / tSE
                                ' Log-transformed limits. For H 0.5, SE 0.1 and ZAlpha 1.96, the
                                ' factor is Exp(0.392) = 1.48, so Lower = 0.338 and Upper = 0.740.
                                CLType.Upper = CLType.Value * tSE
                            End If
                        End If
                    End If
                Case Else
                    'Asin(Exp(-H/2))
                    Dim tSin As Double
                    Dim E1 As Double
                    Dim E2 As Double
                    Dim tTemp As Double
                    ' At H = 0, Exp(H) - 1 is 0 and the SE term would divide by zero, so the
                    ' limits are marked not available.
                    If Not CLType.Value = 0 Then
                        tSin = Math.Exp(-CLType.Value / 2.0)
                        tSin = MathHelper.ArcSin(tSin)
                        tTemp = ZAlpha / 2.0 * CLType.SE / Math.Sqrt(Math.Abs(Math.Exp(CLType.Value) - 1))
                        E2 = tSin - tTemp
                        E1 = tSin + tTemp
                        If E1 >= 1.570796326794895 Then E1 = 1.570796326794895
                        If E2 < 0 Then E2 = 0
                        ' -2*Log(Sin(E)) decreases as E grows, so the upper arcsine bound E1 gives
                        ' the lower H limit. A bound clamped to 0 would take Log(0), so that limit
                        ' is left unchanged.
                        If Not E1 = -1.7E+308 And Not E1 = 0 Then CLType.Lower = -2 * Math.Log(Math.Abs(Math.Sin(E1)))
                        If Not E2 = -1.7E+308 And Not E2 = 0 Then CLType.Upper = -2 * Math.Log(Math.Abs(Math.Sin(E2)))
                    Else
                        CLType.Lower = -1.7E+308
                        CLType.Upper = -1.7E+308
                    End If
            End Select
        Else
            CLType.Lower = -1.7E+308
            CLType.Upper = -1.7E+308
        End If
    End Sub
    Public Sub ComputeSurvival(ByRef N As Integer, ByRef KM As ChartTypes.KMType, ByRef kmArr() As ChartTypes.KMRowType)
        Dim Row As Integer
        Dim J As Integer          'a dummy
        Dim Sigma_Hazard As Double   'Total Hazard Function
        Dim SurvProd As Double    'Product-limit estimate of S
        Dim Num As Double     'Variance of S sum
        Dim DeltaSigma_Hazard As Double  'SE of H
        Dim DeltaS As Double      'SE of S
        Dim Sum As Double     'Variance of H sum

        For Row = 1 To N
            'Calculate the initial risk set for each row
            ' and save in this element
            kmArr(Row).Risk = kmArr(Row).Count
            ' Only rows after Row are counted, so kmArr must already be sorted by ascending time.
            ' A later row joins this risk set only if its entry time Time0 is before this row's
            ' Time.
            For J = Row + 1 To N
                If kmArr(Row).Time > kmArr(J).Time0 Then kmArr(Row).Risk = kmArr(Row).Risk + kmArr(J).Count
            Next J

            'If it is an event, calculate h and save in this element
            If kmArr(Row).Censor = 1 Then
                ' Only event rows get a hazard jump d/n and a survival factor 1 - d/n. Censored
                ' rows keep their existing HI and Si.
                kmArr(Row).HI = (kmArr(Row).Count / kmArr(Row).Risk)
                kmArr(Row).Si = 1 - kmArr(Row).HI
            End If

        Next Row

        'Initialize
        Sigma_Hazard = 0
        SurvProd = 1
        Num = 0
        Sum = 0

        For Row = 1 To N
            'Initialize the confidence limits
            kmArr(Row).HT.SE = -1.7E+308
            kmArr(Row).HT.Lower = -1.7E+308
            kmArr(Row).HT.Upper = -1.7E+308
            kmArr(Row).ST.SE = -1.7E+308
            kmArr(Row).ST.Lower = -1.7E+308
            kmArr(Row).ST.Upper = -1.7E+308

            If kmArr(Row).Censor = 1 Then
                ' Product-limit and cumulative-hazard running totals are updated only at events.
                ' For 1 event of 10 at risk and then 2 of 8, S is 0.9 and then 0.675, and H is 0.1
                ' and then 0.35.
                SurvProd = SurvProd * kmArr(Row).Si
                Sigma_Hazard = Sigma_Hazard + kmArr(Row).HI
            End If

            'Assign the estimate of the survival function
            kmArr(Row).ST.Value = SurvProd

            'Assign the estimate of the hazard function
            kmArr(Row).HT.Value = Sigma_Hazard

            MathHelper.WidenRange(kmArr(Row).HT.Value, KM.HazardMin, KM.HazardMax)

            'Calculate the variance of H if possible
            If kmArr(Row).Risk >= 1 Then
                If kmArr(Row).Censor = 1 Then AccumulateTerm(KM.HazardVarType, Sum, kmArr(Row).Count, kmArr(Row).Risk)

                DeltaSigma_Hazard = Math.Sqrt(Math.Abs(Sum))
                kmArr(Row).HT.SE = Math.Sqrt(Math.Abs(Sum))

                'Calculate the hazard confidence interval
                ComputeHazardLimits(KM.CL_Type, KM.ZAlpha, kmArr(Row).HT)
                MathHelper.WidenRange(kmArr(Row).HT.Lower, KM.HazardCLMin, KM.HazardCLMax)
                MathHelper.WidenRange(kmArr(Row).HT.Upper, KM.HazardCLMin, KM.HazardCLMax)
            End If

            'Calculate the variance of S if possible
            If kmArr(Row).Risk > kmArr(Row).Count Then
                If kmArr(Row).Censor = 1 Then Num = Num + (kmArr(Row).Count / (kmArr(Row).Risk * (kmArr(Row).Risk - kmArr(Row).Count)))

                ' SE(S) = S * Sqrt(sum of d/(n(n-d))). For the example above: 0.675 * Sqrt(1/90 +
                ' 2/48) = 0.155.
                DeltaS = SurvProd * Math.Sqrt(Math.Abs(Num))
                kmArr(Row).ST.SE = DeltaS

                'Calculate the survival function confidence interval
                ComputeSurvivalLimits(KM.CL_Type, KM.ZAlpha, kmArr(Row).ST)

            End If
        Next Row

    End Sub
    Public Sub ComputeSmoothedHazard(ByRef N As Integer, ByRef HK(,) As Double, ByRef HKCLL(,) As Double, ByRef HKCLU(,) As Double, ByRef HKV(,) As Double, ByRef kmArr() As ChartTypes.KMRowType, ByRef KM As ChartTypes.KMType)
        Dim BW As Double   'The bandwidth used for this group
        Dim I As Integer
        Dim K As Integer
        Dim V As Double
        Dim Sum_Var As Double
        Dim SumZDD As Double
        Dim CurrentZ As Integer
        Dim Z As Double
        Dim Last_CH As Double
        Dim ZEndTime As Double
        Dim DD As Double  'The delta of the d values
        Dim PriorCH As Double
        Dim NRows As Integer = KM.Wg(KM.G).N

        Dim ZN As Integer
        Dim ZD() As Double
        Dim ZTime() As Double
        Dim ZS() As Double
        Dim ZV() As Double
        Dim TempZ As Double

        'Now we need to "uncompress" the Z function and put it into arrays
        'ZD array holds the hazard estimate for a uncompressed row
        'ZS array holds the corresponding count
        'ZV array holds the corresponding variances
        'ZTime holds the time for that row

        ReDim ZD(NRows), ZV(NRows), ZS(NRows), ZTime(NRows)

        ZN = 0
        Last_CH = 0.0#
        PriorCH = 0.0#

        ' Turns the cumulative hazard and its variance back into per-event increments, using only
        ' event rows with an available hazard. For example, cumulative values 0.1 and 0.35 become
        ' jumps of 0.1 and 0.25.
        For I = 1 To NRows
            With kmArr(I)
                If .Censor = 1 And Not .HT.Value = -1.7E+308 Then
                    ZN = ZN + 1   'new record
                    ZTime(ZN) = .Time
                    ZS(ZN) = .Count
                    TempZ = .HT.SE * .HT.SE
                    ZD(ZN) = .HT.Value - Last_CH
                    ZV(ZN) = Math.Abs(TempZ - PriorCH)
                    Last_CH = .HT.Value
                    PriorCH = TempZ
                End If
            End With
        Next I

        ProgressReporter.DoEvents()

        ' At least two event times are needed to smooth.
        If ZN > 1 Then
            ZEndTime = ZTime(ZN)

            'The bandwidth could come in as a percentage, so it needs to be converted
            'to actual time for this process.
            If KM.BandWidthType = 0 Then
                KM.BandWidth = KM.BandWidthAmt
            Else
                KM.BandWidth = KM.BandWidthAmt / 100.0 * KM.TMaxFail
            End If

            'Set a default bandwidth of 1000 if we somehow did not assign a bandwidth
            'Reset the bandwidth if it is larger than the time of last failure
            If KM.BandWidth <= 0 Then
                KM.BandWidth = 1000.0#
            End If

            ' The bandwidth is written back to KM and capped at TMaxFail, so every group uses this
            ' same rule.
            If KM.BandWidth > KM.TMaxFail Then
                KM.BandWidth = KM.TMaxFail
            End If

            BW = KM.BandWidth

            'Do for each t value....
            For K = 1 To N

                If K Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                ' Calculate the estimator for the current time value
                V = HK(0, K)

                'Only compute for times before the maximum failure time
                If V <= KM.TMaxFail Then
                    SumZDD = 0.0#
                    Sum_Var = 0.0#
                    CurrentZ = 0

                    ' Exits early once the kernel has been positive and then returns 0. This
                    ' relies on ZTime being ascending, which holds because kmArr is sorted by time
                    ' within the group.
                    For I = 1 To ZN
                        Z = WeibullFunctions.EvaluateKernel(KM.Kernel, BW, V, ZTime(I), ZEndTime)

                        If Z > 0 Then
                            'Good data!, set the flag that found something.
                            CurrentZ = 1

                            ' The estimate is the sum of K/BW times each hazard jump, and the
                            ' variance is the sum of (K/BW)^2 times each variance jump.
                            DD = Z / BW
                            SumZDD = SumZDD + (DD * ZD(I))

                            Sum_Var = Sum_Var + (DD * DD * ZV(I))

                        ElseIf CurrentZ = 1 Then
                            'z has gone to 0
                            'exit the loop, no more to do
                            Exit For
                        End If
                    Next I

                    ' No event inside the kernel window leaves the rate and its band not available
                    ' at this time.
                    If SumZDD > 0 Then
                        HK(KM.G, K) = SumZDD

                        If SumZDD > KM.MaxHazardRate Then
                            KM.MaxHazardRate = SumZDD
                        End If

                        HKV(KM.G, K) = Math.Sqrt(Math.Abs(Sum_Var))

                        'If we can compute a hazard confidence interval
                        If HK(KM.G, K) <> -1.7E+308 Then
                            If HK(KM.G, K) > 0 Then
                                Dim tPow As Double
                                ' Log-transformed band HK*Exp(±z*SE/HK). For HK 0.02, SE 0.005 and
                                ' z 1.96: Lower 0.0123 and Upper 0.0327.
                                tPow = KM.ZAlpha * HKV(KM.G, K) / HK(KM.G, K)

                                If -tPow < 300.0 Then
                                    HKCLL(KM.G, K) = HK(KM.G, K) * Math.Exp(-tPow)
                                Else
                                    HKCLL(KM.G, K) = -1.7E+308
                                End If

                                ' Above this exponent the upper limit is marked not available
                                ' instead of overflowing.
                                If tPow < 300.0 Then
                                    HKCLU(KM.G, K) = HK(KM.G, K) * Math.Exp(tPow)
                                Else
                                    HKCLU(KM.G, K) = -1.7E+308
                                End If

                                ' MaxHazardRate and MaxHazardRateCL are running maxima across all
                                ' groups and both grids. They are not reset here.
                                If HKCLL(KM.G, K) > KM.MaxHazardRateCL Then KM.MaxHazardRateCL = HKCLL(KM.G, K)
                                If HKCLU(KM.G, K) > KM.MaxHazardRateCL Then KM.MaxHazardRateCL = HKCLU(KM.G, K)
                            End If
                        Else
                            'Leave the HK value and set the CL to not available for coloring.
                            HKCLL(KM.G, K) = -1.7E+308
                            HKCLU(KM.G, K) = -1.7E+308
                        End If
                        'If not, set the HR, variance, and CL to not available
                    Else
                        HK(KM.G, K) = -1.7E+308
                        HKV(KM.G, K) = -1.7E+308
                        HKCLL(KM.G, K) = -1.7E+308
                        HKCLU(KM.G, K) = -1.7E+308
                    End If
                Else
                    HK(KM.G, K) = -1.7E+308
                    HKV(KM.G, K) = -1.7E+308
                    HKCLL(KM.G, K) = -1.7E+308
                    HKCLU(KM.G, K) = -1.7E+308
                End If
            Next K
        Else
            For K = 1 To N
                HK(KM.G, K) = -1.7E+308
                HKV(KM.G, K) = -1.7E+308
                HKCLL(KM.G, K) = -1.7E+308
                HKCLU(KM.G, K) = -1.7E+308
            Next K
        End If

    End Sub
    Public Sub MergeTiedRows(ByRef N As Integer, ByRef KM As ChartTypes.KMType, ByRef kmArr() As ChartTypes.KMRowType)
        If N = 0 Then Exit Sub
        Dim ArrCensor(N) As Double
        Dim I As Integer
        Dim J As Integer
        Dim NM As Integer
        Dim LastCensor As Integer
        Dim Lasttime As Double
        Dim Lasttime0 As Double
        Dim T As Integer
        Dim SIndex() As Integer
        Dim NewArr() As ChartTypes.KMRowType
        Dim UTime(N) As Double
        ReDim NewArr(N)

        For J = 1 To N
            With kmArr(J)
                UTime(J) = .Time
                ' Censor is negated so that an ascending second key puts events (1) ahead of
                ' censored rows (0) at a tied time. ComputeSurvival then counts the censored row
                ' at that time as still at risk.
                ArrCensor(J) = -.Censor
            End With
        Next J
        ReDim SIndex(N)
        ArraySorter.TurboSort(N, UTime, ArrCensor, SIndex)
        UTime = Nothing : ArrCensor = Nothing

        'Now we compress the rows, and put into NewArr
        If KM.Time0Var = 0 Then
            'Method 1: ties on time only
            For J = 1 To N
                'I is the row to be compared
                I = SIndex(J)
                With kmArr(I)
                    If J = 1 Then
                        'Save the first observation
                        'Save the variables
                        NM = 1
                        NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                        Lasttime = .Time
                        LastCensor = .Censor
                    ' Ties need exactly equal Double times. Merged rows keep the fields of the
                    ' first row in the run and add up Count.
                    ElseIf .Time = Lasttime Then
                        'If Same time
                        If LastCensor = .Censor Then
                            'If same censoring type, just add fields and write.
                            With NewArr(NM)
                                .Count = .Count + kmArr(I).Count
                            End With
                        Else
                            'if different censor type
                            NM = NM + 1
                            NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                            LastCensor = .Censor
                        End If
                    Else
                        'Not same time
                        NM = NM + 1
                        NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                        Lasttime = .Time
                        LastCensor = .Censor
                    End If
                End With
            Next J
        Else
            'Method 2: ties on time and entry time
            For J = 1 To N
                'I is the row to be compared
                I = SIndex(J)
                T = FindTiedRow(NewArr, NM, kmArr(I))
                With kmArr(I)
                    If J = 1 Then
                        'Save the first observation
                        'Save the variables

                        NM = 1
                        NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                        Lasttime = .Time
                        Lasttime0 = .Time0
                        LastCensor = .Censor
                    ElseIf T > 0 Then
                        'Same time, entry time and censoring type as a row already saved
                        NewArr(T).Count = NewArr(T).Count + kmArr(I).Count
                    ElseIf .Time = Lasttime And .Time0 = Lasttime0 Then
                        'If Same time
                        If LastCensor = .Censor Then
                            'If same censoring type, just add fields and write.
                            With NewArr(NM)
                                .Count = .Count + kmArr(I).Count
                            End With
                        Else
                            'if different censor type
                            NM = NM + 1
                            NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                            LastCensor = .Censor
                        End If
                    Else
                        'Not same time
                        NM = NM + 1
                        NewArr(NM) = CType(kmArr(I).Clone, ChartTypes.KMRowType)
                        Lasttime = .Time
                        Lasttime0 = .Time0
                        LastCensor = .Censor
                    End If
                End With
            Next J
        End If

        'Return the modified array
        N = NM
        For J = 1 To N
            kmArr(J) = CType(NewArr(J).Clone, ChartTypes.KMRowType)
        Next J
        NewArr = Nothing
        ' Survival is recomputed on the merged rows, which are sorted by time as ComputeSurvival
        ' requires.
        ComputeSurvival(N, KM, kmArr)

    End Sub

    Private Function FindTiedRow(ByRef NewArr() As ChartTypes.KMRowType, ByVal NM As Integer, ByVal Row As ChartTypes.KMRowType) As Integer
        Dim K As Integer = NM
        Do While K >= 1
            If NewArr(K).Time <> Row.Time Then Exit Do
            If NewArr(K).Time0 = Row.Time0 And NewArr(K).Censor = Row.Censor Then Return K
            K = K - 1
        Loop
        Return 0
    End Function

    Public Sub ComputeGroupStats(ByRef KM As ChartTypes.KMType, ByRef kmArr() As ChartTypes.KMRowType, ByRef Form As FENBEFEN.PanelFrm)
        Dim Censor As Integer
        Dim Count As Double
        Dim I As Integer
        Dim J As Integer
        Dim NTotal As Integer = 0
        Dim NM As Integer
        Dim GroupArr() As ChartTypes.KMRowType
        Dim KMTimeArr(KM.N) As ChartTypes.KMRowType
        Dim Time As Double

        For I = 1 To KM.NumGroups
            NoteWriter.AppendText(Form.RichTextBox_Notes, StringTable.GetString(1086076) & I.ToString)
            'Set the initial group limits for use in Kernel estimate
            KM.Wg(I).TMax = -1.7E+308
            KM.Wg(I).TMin = 1.7E+308
            KM.Wg(I).TMaxCensor = -1.7E+308
            KM.Wg(I).TMaxFail = -1.7E+308
            KM.Wg(I).TMinCensor = 1.7E+308
            KM.Wg(I).TMinFail = 1.7E+308
            'Set group with current group as this group
            KM.G = I
            'Construct the Kaplan Meier Table for only this group
            ReDim GroupArr(KM.N)
            NM = 0
            For J = 1 To KM.N
                If kmArr(J).GroupNum = I Then
                    NM = NM + 1
                    GroupArr(NM) = CType(kmArr(J).Clone, ChartTypes.KMRowType)
                    With GroupArr(NM)
                        Time = .Time : Count = .Count : Censor = .Censor
                        'Set the group variables
                        With KM.Wg(I)
                            ' WMAX
                            If Time > .TMax Then .TMax = Time
                            ' WMIN
                            If Time < .TMin Then .TMin = Time
                            If Censor = 0 Then
                                ' WMAXCENSOR
                                If Time > .TMaxCensor Then .TMaxCensor = Time
                                ' WMINCENSOR
                                If Time < .TMinCensor Then .TMinCensor = Time

                                'num censored subjects rows and sum.
                                .NumRowsCensor = .NumRowsCensor + 1
                                .N = .N + 1
                                .SumRowsCensor = .SumRowsCensor + Count

                            Else
                                ' WMAXFAIL
                                If Time > .TMaxFail Then .TMaxFail = Time
                                ' WMINFAIL
                                If Time < .TMinFail Then .TMinFail = Time

                                'STATISTICS ARRAY sum and Count Rows Failures
                                .NumRowsFail = .NumRowsFail + 1
                                .N = .N + 1
                                .SumRowsFail = .SumRowsFail + Count

                            End If
                        End With
                        With KM
                            ' All Groups Max, Min
                            If Time > .TMax Then .TMax = Time
                            If Time < .TMin Then .TMin = Time

                            If Censor = 0 Then
                                ' All Groups max, min censor
                                If Time > .TMaxCensor Then .TMaxCensor = Time
                                If Time < .TMinCensor Then .TMinCensor = Time

                                'SUM and Count number and sum of risk factors Censored case
                                .NumRowsCensor = .NumRowsCensor + 1
                                .SumRowsCensor = .SumRowsCensor + Count
                            Else
                                'All groups max min failure
                                If Time > .TMaxFail Then .TMaxFail = Time
                                If Time < .TMinFail Then .TMinFail = Time
                                'SUM and Count number and sum of risk factors
                                'Failure case
                                .NumRowsFail = .NumRowsFail + 1
                                .SumRowsFail = .SumRowsFail + Count
                            End If

                        End With
                    End With
                End If
            Next J
            ' Sorts, merges and computes survival for this group alone. KM.G is already set to
            ' this group.
            MergeTiedRows(NM, KM, GroupArr)
            For J = 1 To NM
                NTotal = NTotal + 1
                ' Merged groups are appended in group order. kmArr ends up grouped, and sorted by
                ' time within each group.
                KMTimeArr(NTotal) = CType(GroupArr(J).Clone, ChartTypes.KMRowType)
            Next J
            ' Overwrites the raw-row count added up above with the merged row count.
            ' ComputeSmoothedHazard reads KM.Wg(G).N as the length of the merged per-group array,
            ' so this must match the NM rows handed to it.
            KM.Wg(I).N = NM
        Next I
        GroupArr = Nothing

        KM.N = NTotal
        ReDim kmArr(NTotal)
        For J = 1 To NTotal
            kmArr(J) = CType(KMTimeArr(J).Clone, ChartTypes.KMRowType)
        Next J
        KMTimeArr = Nothing

        ReDim KM.GroupLastObs(KM.NumGroups)
        If KM.NumGroups = 1 Then
            KM.GroupLastObs(1) = KM.N
        Else
            For I = 1 To KM.NumGroups
                ' Keeps the last index where each group appears. A group with no rows stays 0.
                For J = 1 To KM.N
                    If kmArr(J).GroupNum = I Then
                        KM.GroupLastObs(I) = J
                    End If
                Next J
            Next I
        End If

        If KM.Method = 0 Then
            ComputeHazardRatios(KM, kmArr, Form)
        End If

    End Sub

    Public Sub BuildHazardTables(ByRef KM As ChartTypes.KMType, ByRef kmArr() As ChartTypes.KMRowType, ByRef KMTimeArr() As ChartTypes.KMRowType)
        'Allocate the hazard rate arrays
        ReDim KM.HR(KM.NumGroups, KM.NumRelTimes)
        ReDim KM.HRV(KM.NumGroups, KM.NumRelTimes)
        ReDim KM.HRCLU(KM.NumGroups, KM.NumRelTimes)
        ReDim KM.HRCLL(KM.NumGroups, KM.NumRelTimes)
        ReDim KM.HazNP(KM.NumGroups, KM.LPP.NumSurvivors)
        ReDim KM.HazNPV(KM.NumGroups, KM.LPP.NumSurvivors)
        ReDim KM.HazNPCLU(KM.NumGroups, KM.LPP.NumSurvivors)
        ReDim KM.HazNPCLL(KM.NumGroups, KM.LPP.NumSurvivors)

        'Using the maximum failure time
        Dim Delta As Double = KM.TMaxFail / (KM.LPP.NumSurvivors - 1.0)
        Dim NM As Integer
        Dim GMax As Double = -Delta
        Dim I As Integer
        Dim J As Integer

        For J = 1 To KM.LPP.NumSurvivors
            GMax = GMax + Delta
            KM.HazNP(0, J) = GMax
        Next J

        'Set up the Kernel X axis
        For J = 1 To KM.NumRelTimes
            KM.HR(0, J) = KM.RelTimes(J)
        Next J

        For I = 1 To KM.NumGroups
            'Update the current group to this group
            KM.G = I
            ' KMTimeArr is rebuilt for each group and trimmed to its NM rows, the same count
            ' stored in KM.Wg(I).N.
            ReDim KMTimeArr(KM.N)

            NM = 0
            For J = 1 To KM.N
                If kmArr(J).GroupNum = I Then
                    NM = NM + 1
                    KMTimeArr(NM) = CType(kmArr(J).Clone, ChartTypes.KMRowType)
                End If
            Next J
            ReDim Preserve KMTimeArr(NM)
            ' Each group is smoothed twice: once on the RelTimes grid and once on the even grid
            ' built above.
            ComputeSmoothedHazard(KM.NumRelTimes, KM.HR, KM.HRCLL, KM.HRCLU, KM.HRV, KMTimeArr, KM)
            ComputeSmoothedHazard(KM.LPP.NumSurvivors, KM.HazNP, KM.HazNPCLL, KM.HazNPCLU, KM.HazNPV, KMTimeArr, KM)
        Next I

    End Sub

End Module

End Namespace
