Namespace Reporting
''' <summary>
''' The t tests with a margin (procedures 312, 313, 410-413 and 317): non-inferiority and
''' superiority as one one-sided t test against the margin, equivalence as two one-sided t tests
''' against the lower and upper bounds, of one sample's mean less a reference, of the mean of
''' paired differences, or of the difference of two means. They read the cells of their sibling,
''' the two-sample non-inferiority test (414): 2 which direction is better (0 higher, 1 lower), 63
''' the variables (a sample each, or the responses), 69 the margin (the lower bound of
''' equivalence), 71 the upper bound of equivalence, 70 alpha, 122 the input kind and 123, 124 the
''' two columns, 126 the group variable, 149 the reference mean, 151 and 152 the decimals of values
''' and probabilities.
''' </summary>
Module MarginTTests

    Enum Design
        OneSample
        Paired
        TwoSample
    End Enum

    Enum Hypothesis
        NonInferiority
        Superiority
        Equivalence
    End Enum

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType
    Private Cells() As ReportTypes.CellRecord
    Private Alpha, LowBound, UpBound As Double
    Private ValueFormat, ProbFormat As String
    Private Kind As Hypothesis

    ''' <summary>Reads the panel, runs the tests of each sample, pair or response and writes the report.</summary>
    Sub Run(ByVal procedureId As Integer, ByVal panelCells() As ReportTypes.CellRecord, ByVal panel As FENBEFEN.PanelFrm, ByVal sampling As Design, ByVal test As Hypothesis)
        Dim count As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim first() As Double = Nothing
        Dim second() As Double = Nothing
        On Error GoTo Failed

        Cells = panelCells
        Kind = test
        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.RefreshNames()
        Dim inputKind As Integer = CInt(Cells(122).Values(0))
        Dim columnOne As Integer = SpecParser.ReadFirstValue(0, CStr(Cells(123).Values(0)))
        Dim columnTwo As Integer = SpecParser.ReadFirstValue(0, CStr(Cells(124).Values(0)))
        If sampling = Design.OneSample Or (sampling = Design.TwoSample And inputKind = FENBEFEN.Enums._InputType.RespColGrpCol) Then
            CellWriter.ReadVariables(CStr(Cells(63).Values(0)), 0, 0, count, variables)
        ElseIf columnOne > 0 And columnTwo > 0 Then
            count = 1
        End If
        If count < 1 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If

        Alpha = MathHelper.ReadDouble(Cells(70).Values(0))
        ValueFormat = ValueFormatter.GetFormat(Cells(151).Values(0), 0)
        ProbFormat = ValueFormatter.GetFormat(Cells(152).Values(0), 0)
        Dim margin As Double = Math.Abs(MathHelper.ReadDouble(Cells(69).Values(0)))
        ' The null hypothesis puts the difference at or beyond the bound on the worse side (non-
        ' inferiority) or short of the margin on the better side (superiority).
        Dim sign As Integer = If(CInt(Cells(2).Values(0)) = 1, -1, 1)
        Select Case Kind
            Case Hypothesis.NonInferiority
                LowBound = -sign * margin
            Case Hypothesis.Superiority
                LowBound = sign * margin
            Case Hypothesis.Equivalence
                LowBound = MathHelper.ReadDouble(Cells(69).Values(0))
                UpBound = MathHelper.ReadDouble(Cells(71).Values(0))
        End Select
        If Kind <> Hypothesis.Equivalence Then UpBound = LowBound
        Dim higherIsBetter As Boolean = sign = 1

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        For v As Integer = 1 To count
            ProcedureSteps.NextPage(v, HeData)
            Select Case sampling
                Case Design.OneSample
                    Dim varNo As Integer = variables(v).Var.VarNo
                    Dim sample As Boundaries.MeanType = Summarize(ProcedureSteps.ReadSample(varNo, first), first)
                    Dim reference As Double = MathHelper.ReadDouble(Cells(149).Values(0))
                    ProcedureSteps.WriteTitle(Labels(1), ProcedureSteps.VariableName(varNo), "", HeData, Rulers)
                    WriteGroups(New String() {ProcedureSteps.VariableName(varNo)}, New Boundaries.MeanType() {sample})
                    ReportPrinter.WriteCells("Reference mean", 0, ValueFormatter.FormatValue(reference, ValueFormat), 0, HeData)
                    WriteOneSampleTests(sample, reference, higherIsBetter)
                Case Design.Paired
                    Dim n As Integer = ProcedureSteps.ReadPairs(columnOne, columnTwo, first, second)
                    Dim differences(n) As Double
                    For k As Integer = 1 To n
                        differences(k) = first(k) - second(k)
                    Next k
                    Dim nameOne As String = ProcedureSteps.VariableName(columnOne)
                    Dim nameTwo As String = ProcedureSteps.VariableName(columnTwo)
                    Dim difference As Boundaries.MeanType = Summarize(n, differences)
                    ProcedureSteps.WriteTitle(Labels(1), nameOne, nameTwo, HeData, Rulers)
                    WriteGroups(New String() {nameOne, nameTwo, nameOne & " - " & nameTwo},
                        New Boundaries.MeanType() {Summarize(n, first), Summarize(n, second), difference})
                    WriteOneSampleTests(difference, 0, higherIsBetter)
                Case Design.TwoSample
                    Dim names(1) As String
                    If inputKind = FENBEFEN.Enums._InputType.RespColGrpCol Then
                        Dim groupVar As Integer = SpecParser.ReadFirstValue(0, CStr(Cells(126).Values(0)))
                        SplitByGroup(variables(v).Var.VarNo, groupVar, first, second, names)
                    Else
                        ProcedureSteps.ReadSample(columnOne, first)
                        ProcedureSteps.ReadSample(columnTwo, second)
                        names(0) = ProcedureSteps.VariableName(columnOne)
                        names(1) = ProcedureSteps.VariableName(columnTwo)
                    End If
                    Dim groupOne As Boundaries.MeanType = Summarize(first.Length - 1, first)
                    Dim groupTwo As Boundaries.MeanType = Summarize(second.Length - 1, second)
                    ProcedureSteps.WriteTitle(Labels(1), names(0), names(1), HeData, Rulers)
                    WriteGroups(names, New Boundaries.MeanType() {groupOne, groupTwo})
                    WriteTwoSampleTests(groupOne, groupTwo)
            End Select
            ReportPrinter.WriteSectionBreaks(HeData)
        Next v
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

    ''' <summary>Count, mean, standard deviation, standard error and limits (HypothesisTests.ComputeMeanLimits).</summary>
    Private Function Summarize(ByVal n As Integer, ByVal values() As Double) As Boundaries.MeanType
        Dim result As Boundaries.MeanType
        result.N = n
        result.Alpha = Alpha
        For k As Integer = 1 To n
            result.Mean += values(k) / n
        Next k
        For k As Integer = 1 To n
            result.SumSquares += (values(k) - result.Mean) ^ 2
        Next k
        HypothesisTests.ComputeMeanLimits(result)
        Return result
    End Function

    ''' <summary>
    ''' The responses of rows whose group variable is at its first level into first, at its second
    ''' into second (the break levels ColumnWriter finds, as the two-sample tests split a column).
    ''' </summary>
    Private Sub SplitByGroup(ByVal response As Integer, ByVal groupVar As Integer, ByRef first() As Double, ByRef second() As Double, ByRef names() As String)
        Dim breaks As ReportTypes.BreakParmType
        Dim factors(5) As Factors.FactorType
        Dim levels(1, 1) As Object
        Dim values() As Double = Nothing
        Dim rows() As Integer = Nothing
        breaks.MaxBreaks = 1
        factors(1).Varin = groupVar
        ColumnWriter.FillFactors(breaks, factors, levels, False, False, 0)
        Dim n As Integer = ProcedureSteps.ReadSample(response, values, rows)
        Dim samples As New List(Of Double)(), others As New List(Of Double)()
        samples.Add(0)
        others.Add(0)
        For k As Integer = 1 To n
            Select Case ColumnWriter.GetBreakLevel(rows(k), breaks, factors, levels)
                Case 1 : samples.Add(values(k))
                Case 2 : others.Add(values(k))
            End Select
        Next k
        first = samples.ToArray()
        second = others.ToArray()
        names(0) = ColumnWriter.FormatLevels(1, breaks, factors, levels, 0, 0)
        names(1) = ColumnWriter.FormatLevels(2, breaks, factors, levels, 0, 0)
    End Sub

    Private Sub WriteGroups(ByVal names() As String, ByVal groups() As Boundaries.MeanType)
        ProcedureSteps.WriteHeading(New Object() {"", "N", "Mean", "Std Dev", "Std Err", "LCL", "UCL"}, HeData)
        For k As Integer = 0 To groups.Length - 1
            HypothesisTests.WriteGroupRow(names(k), groups(k), ValueFormat, HeData)
        Next k
        ReportPrinter.WriteBlankLine(HeData)
        If Kind = Hypothesis.Equivalence Then
            ReportPrinter.WriteCells("Lower bound", 0, ValueFormatter.FormatValue(LowBound, ValueFormat), 0,
                "Upper bound", 0, ValueFormatter.FormatValue(UpBound, ValueFormat), 0, HeData)
        Else
            ReportPrinter.WriteCells("Margin", 0, ValueFormatter.FormatValue(LowBound, ValueFormat), 0, HeData)
        End If
        ReportPrinter.WriteCells("Alpha", 0, Alpha, 0, HeData)
    End Sub

    ''' <summary>
    ''' The test of a mean (a sample's, or the paired differences') less the reference: its
    ''' difference and standard error as a one-sample t test, on n - 1 degrees of freedom.
    ''' </summary>
    Private Sub WriteOneSampleTests(ByRef sample As Boundaries.MeanType, ByVal reference As Double, ByVal higherIsBetter As Boolean)
        Dim test As Boundaries.Ttest1Type
        test.Diff = sample.Mean - reference
        test.SE = sample.SE
        test.df = sample.N - 1
        WriteHeading()
        WriteTests("", test, higherIsBetter)
    End Sub

    ''' <summary>The test of the difference of two means, with equal and with unequal variances.</summary>
    Private Sub WriteTwoSampleTests(ByRef groupOne As Boundaries.MeanType, ByRef groupTwo As Boundaries.MeanType)
        Dim tests As Boundaries.Ttest2TwoMeansType
        Dim testType As Integer = 1
        Dim sigma As Double = 0
        HypothesisTests.ComputeTTest2TwoMeans(groupOne, groupTwo, tests, testType, Alpha, sigma, sigma)
        WriteHeading()
        WriteTests("Equal variances: ", tests.Equal, True)
        WriteTests("Unequal variances: ", tests.Unequal, True)
    End Sub

    Private Sub WriteHeading()
        ReportPrinter.WriteBlankLine(HeData)
        ProcedureSteps.WriteHeading(New Object() {"H0", "Diff", "Std Err", "T", "DF", "Prob", "Decision"}, HeData)
    End Sub

    ''' <summary>
    ''' The one-sided test against each bound, rejected below alpha: H0 diff at or below the lower
    ''' bound (upper tail), H0 diff at or above the upper bound (lower tail); a non-inferiority or
    ''' superiority test where lower is better is the second against its margin. Then the limits
    ''' of the difference at 1 - 2 alpha (equivalence) or its one-sided limit at 1 - alpha.
    ''' </summary>
    Private Sub WriteTests(ByVal prefix As String, ByRef test As Boundaries.Ttest1Type, ByVal higherIsBetter As Boolean)
        Dim lowerLimit As Double = CellWriter.MissingValue
        Dim upperLimit As Double = CellWriter.MissingValue
        Dim tail As Double = Math.Abs(NormalDistribution.InvTDist(Alpha, test.df))
        If Kind = Hypothesis.Equivalence Or higherIsBetter Then
            WriteTest(prefix & "Diff <= " & ValueFormatter.FormatValue(LowBound, ValueFormat), test, LowBound, True)
            lowerLimit = test.Diff - tail * test.SE
        End If
        If Kind = Hypothesis.Equivalence Or Not higherIsBetter Then
            WriteTest(prefix & "Diff >= " & ValueFormatter.FormatValue(UpBound, ValueFormat), test, UpBound, False)
            upperLimit = test.Diff + tail * test.SE
        End If
        ReportPrinter.WriteCells(prefix & "Limits of Diff", 0, ValueFormatter.FormatValue(lowerLimit, ValueFormat), 0,
            ValueFormatter.FormatValue(upperLimit, ValueFormat), 0, HeData)
    End Sub

    Private Sub WriteTest(ByVal name As String, ByRef test As Boundaries.Ttest1Type, ByVal bound As Double, ByVal upperTail As Boolean)
        Dim t As Double = CellWriter.MissingValue
        Dim prob As Double = CellWriter.MissingValue
        Dim decision As String = ""
        If test.SE > 0 And test.df >= 1 Then
            t = (test.Diff - bound) / test.SE
            prob = NormalDistribution.Tdist(t, test.df)
            If upperTail Then prob = 1 - prob
            decision = StringTable.GetString(If(prob < Alpha, 796544, 1067885))
        End If
        ProcedureSteps.WriteCells(New Object() {name, ValueFormatter.FormatValue(test.Diff, ValueFormat), ValueFormatter.FormatValue(test.SE, ValueFormat),
            ValueFormatter.FormatValue(t, ValueFormat), ValueFormatter.FormatValue(test.df, ValueFormat), ValueFormatter.FormatValue(prob, ProbFormat), decision}, HeData)
    End Sub

End Module
End Namespace
