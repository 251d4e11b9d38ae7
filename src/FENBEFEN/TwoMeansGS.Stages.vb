Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    ''' <summary>Starts the run's output: page count, title lines and the stored boundaries of a run before.</summary>
    Private Sub ResetOutput()
        ReportSettings.PageLayout.CurrentPage = 0
        ReportPrinter.ResetPageTitle(_report.Ptt)
        _meanResults.BndEffLw = Nothing
        _meanResults.BndEffUp = Nothing
        _meanResults.PctN = Nothing
        _meanResults.Info = Nothing
    End Sub

    ''' <summary>
    ''' After the data of every look is read: NumStagesData is the last look with data in both
    ''' groups, the planned deviations of stages without their own are the entered ones (slot 0),
    ''' and each stage's observed deviation is the look's sample deviation, or the planned one while
    ''' a group has fewer than two values. Every look gets these deviations.
    ''' </summary>
    Private Sub PrepareStages()
        Dim n As Integer = _looks(0).NumStages
        With _looks(0)
            .NumStagesData = 0
            For k As Integer = 1 To n
                If _looks(k).M1.N > 0 AndAlso _looks(k).M2.N > 0 Then .NumStagesData = k
            Next k
            For i As Integer = 1 To n
                If .Sig1K(i) <= 0 Then .Sig1K(i) = .Sig1K(0)
                If .Sig2K(i) <= 0 Then .Sig2K(i) = .Sig2K(0)
                .Sig1Stg(i) = If(_looks(i).M1.N > 1, _looks(i).M1.StdDev, .Sig1K(i))
                .Sig2Stg(i) = If(_looks(i).M2.N > 1, _looks(i).M2.StdDev, .Sig2K(i))
            Next i
        End With
        For k As Integer = 1 To UBound(_looks)
            _looks(k).Sig1K = CType(_looks(0).Sig1K.Clone(), Double())
            _looks(k).Sig2K = CType(_looks(0).Sig2K.Clone(), Double())
            _looks(k).Sig1Stg = CType(_looks(0).Sig1Stg.Clone(), Double())
            _looks(k).Sig2Stg = CType(_looks(0).Sig2Stg.Clone(), Double())
        Next k
    End Sub

    ''' <summary>
    ''' Gives look the design-wide settings held by design (look 0): stages, design, hypothesis,
    ''' error rates, deltas and the four boundary specifications. The look's own data and
    ''' information stay as they are.
    ''' </summary>
    Private Sub CalculateStageInfo(ByRef design As Boundaries.LookType, ByRef look As Boundaries.LookType)
        Dim copy As Boundaries.LookType = CType(design.Clone(), Boundaries.LookType)
        look.NumStages = copy.NumStages
        look.GSDesign = copy.GSDesign
        look.AlternativeHypo = copy.AlternativeHypo
        look.AlternativeHypoHold = copy.AlternativeHypoHold
        look.Sides = copy.Sides
        look.TestAlpha = copy.TestAlpha
        look.TestAlphaHold = copy.TestAlphaHold
        look.TestBeta = copy.TestBeta
        look.TestBetaHold = copy.TestBetaHold
        look.k0 = copy.k0
        look.Delta = copy.Delta
        look.DeltaDesign = copy.DeltaDesign
        look.DeltaData = copy.DeltaData
        look.NumDels = copy.NumDels
        look.iDelRptId = copy.iDelRptId
        look.Del = copy.Del
        look.BE = copy.BE
        look.BFE = copy.BFE
        look.BH = copy.BH
        look.BFH = copy.BFH
    End Sub

    ''' <summary>
    ''' The table the bound solver works on: looks 0 to count of source, copied, with sides sides.
    ''' The same call copies a solved table back into the looks.
    ''' </summary>
    Private Sub BuildCritTable(ByVal count As Integer, ByVal sides As Double, ByRef source() As Boundaries.LookType, ByRef target() As Boundaries.LookType)
        For k As Integer = 0 To count
            target(k) = CType(source(k).Clone(), Boundaries.LookType)
            target(k).Sides = sides
            If target(k).Del Is Nothing AndAlso source(0).Del IsNot Nothing Then
                target(k).Del = CType(source(0).Clone(), Boundaries.LookType).Del
            End If
        Next k
    End Sub

    ''' <summary>The efficacy bound's table: the solver solves BE, the efficacy specification.</summary>
    Private Sub BuildEfficacyTable(ByVal count As Integer, ByVal sides As Double, ByRef source() As Boundaries.LookType, ByRef target() As Boundaries.LookType)
        BuildCritTable(count, sides, source, target)
    End Sub

    ''' <summary>The harm bound's table: BE holds the harm specification (BH).</summary>
    Private Sub BuildHarmTable(ByVal count As Integer, ByVal sides As Double, ByRef source() As Boundaries.LookType, ByRef target() As Boundaries.LookType)
        BuildCritTable(count, sides, source, target)
        For k As Integer = 0 To count
            target(k).BE = source(k).BH.Clone()
        Next k
    End Sub

    ''' <summary>The futility bound's table: BE holds the futility specification (BFE).</summary>
    Private Sub BuildFutilityTable(ByVal count As Integer, ByVal sides As Double, ByRef source() As Boundaries.LookType, ByRef target() As Boundaries.LookType)
        BuildCritTable(count, sides, source, target)
        For k As Integer = 0 To count
            target(k).BE = source(k).BFE.Clone()
        Next k
    End Sub

    ''' <summary>The harm futility bound's table: BE holds its specification (BFH).</summary>
    Private Sub BuildFutilityHarmTable(ByVal count As Integer, ByVal sides As Double, ByRef source() As Boundaries.LookType, ByRef target() As Boundaries.LookType)
        BuildCritTable(count, sides, source, target)
        For k As Integer = 0 To count
            target(k).BE = source(k).BFH.Clone()
        Next k
    End Sub

    ''' <summary>
    ''' Keeps the solved efficacy bounds of the last look with data, with each stage's share of
    ''' the information in percent, for the sequential confidence intervals.
    ''' </summary>
    Private Sub StoreBoundaries()
        Dim n As Integer = _looks(0).NumStages
        Dim look As Integer = Math.Max(_actualStages, 0)
        ReDim _meanResults.BndEffLw(n)
        ReDim _meanResults.BndEffUp(n)
        ReDim _meanResults.PctN(n)
        ReDim _meanResults.Info(n)
        With _looks(look)
            For i As Integer = 1 To n
                If .BE.LoBndZ IsNot Nothing AndAlso i <= UBound(.BE.LoBndZ) Then _meanResults.BndEffLw(i) = .BE.LoBndZ(i)
                If .BE.HiBndZ IsNot Nothing AndAlso i <= UBound(.BE.HiBndZ) Then _meanResults.BndEffUp(i) = .BE.HiBndZ(i)
                If .InfoPropsAct IsNot Nothing Then _meanResults.PctN(i) = 100 * .InfoPropsAct(i)
                If .InfoVal IsNot Nothing Then _meanResults.Info(i) = .InfoVal(i)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Gives a one-sided design its other side: the missing efficacy bound of each stage becomes
    ''' the negated one that was solved, so both bounds are stored and reported.
    ''' </summary>
    Private Sub MirrorBoundaries()
        For k As Integer = 0 To Columns
            With _looks(k)
                If .BE.LoBndZ Is Nothing OrElse .BE.HiBndZ Is Nothing Then Continue For
                For stage As Integer = 1 To Math.Min(UBound(.BE.LoBndZ), UBound(.BE.HiBndZ))
                    If .BE.TestDirection = 1 Then
                        .BE.LoBndZ(stage) = -.BE.HiBndZ(stage)
                    Else
                        .BE.HiBndZ(stage) = -.BE.LoBndZ(stage)
                    End If
                Next stage
            End With
        Next k
        StoreBoundaries()
    End Sub

    ''' <summary>
    ''' Each stage's share of the pooled sample so far (percent of the last stage's) and its
    ''' information, 1 / (s1^2 / n1 + s2^2 / n2) with the entered deviations; the sequential
    ''' confidence intervals start from these. Without data at the last stage the shares are even.
    ''' </summary>
    Private Sub WriteSummaryReport()
        Dim n As Integer = _looks(0).NumStages
        Dim total As Double = _looks(n).M1.N + _looks(n).M2.N
        ReDim Preserve _meanResults.PctN(n)
        ReDim Preserve _meanResults.Info(n)
        ReDim Preserve _meanResults.BndEffLw(n)
        ReDim Preserve _meanResults.BndEffUp(n)
        For i As Integer = 1 To n
            If total > 0 Then
                _meanResults.PctN(i) = (_looks(i).M1.N + _looks(i).M2.N) / total * 100
                _meanResults.Info(i) = GetOneSampleNAtStage(_looks(0).Sig1K(0), _looks(0).Sig2K(0), _looks(i).M1.N, _looks(i).M2.N)
            Else
                _meanResults.PctN(i) = i / n * 100
                _meanResults.Info(i) = 0
            End If
        Next i
    End Sub

    ''' <summary>The probability plots show the variables as the box plot and histograms name them.</summary>
    Private Sub InitializePlotSettings()
        ScratchIndex = CInt(PlotTemplates(72).ParagraphValues(0))
    End Sub

    ''' <summary>
    ''' The information of the mean difference, 1 / (sigma1^2 / n1 + sigma2^2 / n2); 0 when there
    ''' is none (both groups empty or no deviation).
    ''' </summary>
    Private Function GetOneSampleNAtStage(ByVal sigma1 As Double, ByVal sigma2 As Double, ByVal n1 As Double, ByVal n2 As Double) As Double
        Dim v As Double = 0
        If n1 > 0 Then v += sigma1 * sigma1 / n1
        If n2 > 0 Then v += sigma2 * sigma2 / n2
        If v > 0 Then Return 1 / v
        Return 0
    End Function

End Class
End Namespace
