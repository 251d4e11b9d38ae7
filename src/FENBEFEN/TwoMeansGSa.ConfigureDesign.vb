' Builds a demonstration two-measurement design from 60 synthetic subjects, whose two readings are
' the natural logs of the row number and of the row number plus 2. It then derives means, sums of
' squares, a correlation and confidence limits for each measurement and for their difference, and
' may draw plots. ComputeLookStatistics reads the current look in _looks(_numRepeats) and uses
' FindDeltaBound to get a confidence interval and a midpoint estimate for the difference. It then
' gets p-values from SolveBounds. The routines share state through _design, _subjects, _looks and
' _panel.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGSa

    Private Sub ConfigureDesign()

        Dim ZCritCum(), m1, m2 As Double
        Dim Sub1orig(), Sub2orig(), SubDiff() As Double
        Dim X1(), X2(), Y(), Diff() As Double
        Dim Ranks1(), Ranks2(), Ranks3() As Double
        Dim SumYY As Double
        Dim Type1() As Integer
        Dim Row(), tstr As String
        Dim Plots As ReportTypes.ScatPlotMakeType
        Dim Nt1, Nt2, Nt3 As Grid.NormTestType

        With _design

            .Layout = 1
            .MeanDiffType = 0
            .LoaCiType = 1
            .NumVars1 = 1
            .NumVars1 = 2
            .CILevel = 95
            .D.ZMult = 1.96
            .X.ZMult = 1.96
            .Y.ZMult = 1.96
            .AlphaAssumptions = 0.05

            .Alpha = .AlphaAssumptions
            ' With CILevel 95 this gives 0.05, which feeds the quantile below and every Alpha set
            ' later.
            .CIAlpha = 1 - .CILevel / 100

            With .D
                ' Takes the absolute value of the quantile at CIAlpha/2 (0.025 here), so the
                ' stored two-sided multiplier is positive whichever tail the function returns.
                .ZCIAlpha = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(_design.CIAlpha / 2))
            End With

            .X.ZCIAlpha = .D.ZCIAlpha
            .Y.ZCIAlpha = .D.ZCIAlpha

            .CLAlphaStr = Format(.CILevel, StringTable.GetString(118566))
            .Corr = ReportSettings.gcMsg38
            .NumSubjects = 0
            .NumMeasurements = 0

            .NumRows = 60

            ReDim _subjects(.NumRows)

            ' Row 1 gives X1 = Log(1) = 0 and X2 = Log(3) ≈ 1.0986, so its difference is about
            ' -1.0986. Every difference equals Log(r/(r+2)) and is negative.
            For _currentRow = 1 To .NumRows
                With _subjects(_currentRow)
                    .Row = _currentRow
                    .SubjectNo = _currentRow
                    .X.mi = 1
                    .Y.mi = 1
                    ReDim .X1(1), .X2(1), .Diff(1)
                    .X1(1) = Log(_currentRow)
                    .X2(1) = Log(_currentRow + 2)
                    .X.Mean = .X1(1)
                    .Y.Mean = .X2(1)
                    .Diff(1) = MathHelper.AddValues(.X1(1), -.X2(1))
                    .D.Mean = MathHelper.AddValues(.X.Mean, -.Y.Mean)
                End With
            Next _currentRow

            .NumSubjects = .NumRows
            .NumMeasurements = 2 * .NumRows

            ReDim X1(.NumRows), X2(.NumRows), Y(.NumRows), Diff(.NumRows), SubDiff(.NumRows), Type1(.NumRows), Row(.NumRows)

            HypothesisTests.ResetMeanStats(.M1)
            HypothesisTests.ResetMeanStats(.M2)
            HypothesisTests.ResetMeanStats(.Diff)

            .M1.N = .NumRows
            .M2.N = .NumRows
            .Diff.N = .NumRows

            ' Y and Diff keep unsorted copies of X1 and X2, so that the cross-products below still
            ' pair the two readings of the same subject after X1 and X2 are sorted in place.
            For _currentRow = 1 To .NumSubjects
                With _subjects(_currentRow)
                    X1(_currentRow) = .X1(1)
                    X2(_currentRow) = .X2(1)
                    Y(_currentRow) = .X1(1)
                    Diff(_currentRow) = .X2(1)
                    SubDiff(_currentRow) = .Diff(1)
                    _design.M1.Mean += .X1(1)
                    _design.M2.Mean += .X2(1)
                    _design.Diff.Mean += .Diff(1)
                    Row(_currentRow) = .Row.ToString
                    Type1(_currentRow) = 1
                End With
            Next _currentRow

            ' Means hold raw sums until they are divided here, and the NumRows guard stops a
            ' division by zero. SumYY becomes the sum of products of deviations from the two
            ' means.
            SumYY = 0
            If .NumRows > 0 Then
                .M1.Mean /= .M1.N
                .M2.Mean /= .M2.N
                .Diff.Mean /= .Diff.N
                For _currentRow = 1 To .NumRows
                    m1 = Y(_currentRow) - .M1.Mean
                    m2 = Diff(_currentRow) - .M2.Mean
                    SumYY += m1 * m2
                Next _currentRow
            End If

            tstr = ""

            If .M1.N > 0 Then
                ' ReDim Preserve keeps the values while trimming each array to its N, then each is
                ' sorted before the rank moments are computed. DoEvents lets the interface respond
                ' between sorts.
                ReDim Preserve X1(.M1.N), Y(.M1.N), Diff(.M1.N)
                ArraySorter.SortNumber(.M1.N, X1)

                ReDim Preserve X2(.M2.N)
                ProgressReporter.DoEvents()

                ArraySorter.SortNumber(.M2.N, X2)
                ProgressReporter.DoEvents()
                ReDim Preserve SubDiff(.Diff.N)

                ArraySorter.SortNumber(.Diff.N, SubDiff)
            End If

            .M1.Alpha = .CIAlpha
            .M2.Alpha = .CIAlpha
            .Diff.Alpha = .CIAlpha

            NonparametricTests.Initialize(Nt1)
            NonparametricTests.Initialize(Nt2)
            NonparametricTests.Initialize(Nt3)

            If .M1.N > 0 Then
                ' Element 2 of each returned moment array is taken as that variable's sum of
                ' squares.
                HypothesisTests.ComputeRankMoments(.M1.N, X1, .M1.Mean, Nt1.MaxMoments, ZCritCum, Ranks1, _panel)
                HypothesisTests.ComputeRankMoments(.M2.N, X2, .M2.Mean, Nt2.MaxMoments, Sub1orig, Ranks2, _panel)
                HypothesisTests.ComputeRankMoments(.Diff.N, SubDiff, .Diff.Mean, Nt3.MaxMoments, Sub2orig, Ranks3, _panel)

                .M1.SumSquares = ZCritCum(2)
                .M2.SumSquares = Sub1orig(2)
                .Diff.SumSquares = Sub2orig(2)

                ' The correlation is SumYY divided by the square roots of both sums of squares. If
                ' either is zero it keeps the message text set earlier.
                If ZCritCum(2) > 0 And Sub1orig(2) > 0 Then
                    .Corr = SumYY / Sqrt(ZCritCum(2)) / Sqrt(Sub1orig(2))
                End If

                HypothesisTests.ComputeMeanLimits(.M1)
                HypothesisTests.ComputeMeanLimits(.M2)
                HypothesisTests.ComputeMeanLimits(.Diff)

                ' Only the difference ranks are released here.
                NonparametricTests.Release(.Diff.N, Sub2orig, Ranks3, Nt3)

                With Plots
                    .NumRows = _design.M1.N
                    .NumGroups = 1
                    .RadiusActive = 0
                    .GroupsActive = 0
                    .RowLabelsActive = -1
                    .XVarNo = 1
                    .YVarNo = 2
                End With

                .NumPlots = 0
                .NumPlots1 = 0

                ' Each plot is drawn only when the first paragraph value of its chart element is
                ' nonzero.
                If _chartElements(109).ParagraphValues(0) <> 0 Then
                    RenderHistograms()
                    ProgressReporter.DoEvents()
                End If

                If _chartElements(163).ParagraphValues(0) <> 0 Then
                    RenderProbabilityPlots()
                    ProgressReporter.DoEvents()
                End If

                If _chartElements(166).ParagraphValues(0) <> 0 Then
                    RenderGroupSequentialPlot()
                    ProgressReporter.DoEvents()
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Gathers the information fractions and lower and upper effect bounds of the selected Del
    ''' entry for the current look. It then solves once at the requested level for a confidence
    ''' interval and once at a tiny level for a point estimate, and finally computes the p-values.
    ''' </summary>
    Private Sub ComputeLookStatistics()

        Dim Level As Double
        Dim Bounds(), Info(), Lower(), Upper() As Double
        Dim ZValue As Double
        Dim k As Integer

        With _looks(_numRepeats)

            ReDim Info(_numRepeats), Lower(_numRepeats), Upper(_numRepeats)

            For k = 1 To _numRepeats
                Info(k) = .InfoPropsAct(k)
                Lower(k) = .Del(.iDelRptId).EffBndLow(k)
                Upper(k) = .Del(.iDelRptId).EffBndUp(k)
            Next k

            ZValue = .Z
            ' The percentage becomes a fraction, so 95 gives 0.95.
            Level = _effectSize / 100

            ReDim Bounds(2)
            FindDeltaBound(Level, _numRepeats, Info, 2, Lower, Upper, ZValue, Bounds)

            ReDim .DeltaCI(2)
            ' The solver works in standardized units, so both limits are multiplied by SDdiff to
            ' return to the data scale.
            .DeltaCI(1) = Bounds(1) * .SDdiff
            .DeltaCI(2) = Bounds(2) * .SDdiff

            ReDim Bounds(2)
            ' At level 0.00001 the two bounds nearly meet, and their midpoint serves as the point
            ' estimate. For example, bounds -0.2 and 0.4 with SDdiff 2 give Delta0 = 2 × 0.2 / 2 =
            ' 0.2.
            Level = 0.00001
            FindDeltaBound(Level, _numRepeats, Info, 2, Lower, Upper, ZValue, Bounds)

            ' -1.7E+308 marks a bound the solver could not find, and it is passed on as the
            ' estimate in that case.
            If Not (Bounds(1) = -1.7E+308) And Not (Bounds(2) = -1.7E+308) Then
                .Delta0 = .SDdiff * (Bounds(1) + Bounds(2)) / 2
            Else
                .Delta0 = -1.7E+308
            End If

            ' Lower, upper and two-sided p-values are written straight into the look record.
            SolveBounds(Info, Lower, Upper, ZValue, .PValueL, .PValueU, .PValueB, _panel)

        End With

    End Sub

    Private Sub FindDeltaBound(ByVal level As Double, ByVal numLooks As Integer, ByVal info() As Double, ByVal sides As Double, ByVal lower() As Double, ByVal upper() As Double, ByVal z As Double, ByRef bounds() As Double)

        Dim maxIter As Integer
        Dim tolerance As Double = 0.000001

        maxIter = 200
        ' Bounds is reallocated with indices 0 to 2 before each solve, and callers read only
        ' indices 1 and 2. The search stops after 200 iterations or at a tolerance of 0.000001.
        ReDim bounds(2)

        BoundsSolver.FindBounds(level, z, numLooks, info, lower, upper, tolerance, bounds, maxIter, _panel)

    End Sub

End Class
End Namespace
