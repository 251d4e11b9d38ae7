' Builds the printed results for the final stage and loads the numeric input grids it relies on.
' BuildStageReport acts only when the given line equals the final stage count: it resets
' TitleCount, writes the title block and column headings, then one formatted row taken from the
' matching _looks entry. InitializeStageSums fills the shared Estimates and Variances arrays from
' the bounds solver. LoadGrid and LoadRow turn text grids into numbers and mark blank or
' non-numeric cells with -1.7E+308, the same value EvaluateCell skips when formatting.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " Private Variables "

    ' Panels

#End Region

    ''' <summary>
    ''' Gives an empty cell while TitleCount has not passed NumStages (TitleCount 2, NumStages 3
    ''' gives ""). Later it formats Look with UserFormat unless Look holds the -1.7E+308 marker, in
    ''' which case AS3Out is never assigned.
    ''' </summary>
    Private Function EvaluateCell(ByRef TitleCount As Integer, ByRef NumStages As Integer, ByRef Look As Double, ByRef UserFormat As String) As String
        Dim AS3Out As String
        If TitleCount <= NumStages Then
            AS3Out = ""
        Else
            If Look <> -1.7E+308 Then
                AS3Out = ValueFormatter.FormatValue(Look, UserFormat)
            End If
        End If
        EvaluateCell = AS3Out
    End Function

    Private Sub OnStageBegin(ByVal RepeatLine As Integer, ByRef TitleCount As Integer)
    End Sub

    'name : BuildStageReport
    'arguments :- 1) RepeatLine
    '2) TitleCount
    'returns : Nothing.
    'details : Write the title block and the results row of the final stage.
    Private Sub BuildStageReport(ByVal RepeatLine As Integer, ByRef TitleCount As Integer)
        Dim I As Integer
        Dim AS1 As ReportTypes.RulerType
        Dim Counter As Integer
        ' Stage 0 of _looks carries the run-wide counts, so only the line matching the final stage
        ' produces output.
        If RepeatLine = _looks(0).NumStagesFinal Then
            ' Variant 0 gets the wider layout and the six-column results table. Any other variant
            ' writes two text lines only.
            If [Variant] = 0 Then
                ReportSettings.PageLayout.OutputWidth = 10
            Else
                ReportSettings.PageLayout.OutputWidth = 7
            End If
            TitleCount = 0
            I = 0
            _report.FirstSectionTitle = 1
            If TitleCount = 0 Or I = 0 Then
                I = 1
                _report.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_report)
                Dim Step1 As Double
                Dim XValue As Double
                Dim Ruler(9) As Double
                Step1 = 1
                XValue = 1
                Ruler(0) = 0
                Ruler(1) = 0.5
                Ruler(2) = 1.5
                Ruler(3) = XValue
                Ruler(4) = XValue
                Ruler(5) = XValue
                Ruler(6) = XValue
                Ruler(7) = 0.01
                Ruler(8) = 0.01
                Ruler(9) = 0.01
                ' Builds ruler preset 0 from the ten values and applies its tab stops before the
                ' section title is written.
                Call ReportPrinter.ApplyRulerPreset(0, Ruler, AS1)
                Call ReportPrinter.ApplyTabStops(AS1, _report)
                Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1329070) & RepeatLine.ToString() & StringTable.GetString(36888), 0, _report)
                Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                If [Variant] = 0 Then
                    Call ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ' The three heading lines each use their own set of six tab stops. The last
                    ' set is left in place on purpose, because the data row written further down
                    ' has to line up under those columns.
                    Call ReportPrinter.SetRulerSixTabStops(AS1, 7, 0.5, 2.1, 5.2, 6.2, 6.4, 6.8, 6.9, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(AS1, _report)
                    Call ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(111410), 0, _report)
                    Call ReportPrinter.WriteCells("", 0, StringTable.GetString(804620), 0, StringTable.GetString(1329195), 0, StringTable.GetString(821234), 0, _report)
                    Call ReportPrinter.SetRulerSixTabStops(AS1, 7, 0.5, 2.1, 3.2, 5.2, 6.2, 6.25, 6.9, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(AS1, _report)
                    Call ReportPrinter.WriteRow("", 0, StringTable.GetString(808044), 0, StringTable.GetString(810189), 0, StringTable.GetString(1245508) & ExtraLabel & StringTable.GetString(1329276), 0, StringTable.GetString(810189), 0, _report)
                    Call ReportPrinter.SetRulerSixTabStops(AS1, 7, 0.5, 2.1, 3.2, 4.2, 5.2, 6.2, 6.9, 0, 1, 1, 1, 1, 1, 1)
                    Call ReportPrinter.ApplyTabStops(AS1, _report)
                    Call ReportPrinter.WriteRow(StringTable.GetString(191256), 0, StringTable.GetString(1329313), 0, StringTable.GetString(808044), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(817308), 0, _report)
                    Call ReportPrinter.ApplyFormatting(_report, 0, 0)
                Else
                    Call ReportPrinter.WriteCells(StringTable.GetString(1329340), 0, _report)
                    Call ReportPrinter.WriteCells(StringTable.GetString(1329548), 0, _report)
                End If
            End If
            If [Variant] = 0 Then
                ' ReDim clears the slots, so a column that is skipped below prints as empty. Only
                ' slots 1 to 6 are used.
                ReDim _rowValues(10)
                Counter = 0
                With _looks(RepeatLine)
                    ' Counter is advanced whether or not a value is written, so each statistic
                    ' always lands in its own column.
                    Counter = Counter + 1
                    _rowValues(Counter) = RepeatLine.ToString()
                    Counter = Counter + 1
                    ' Formatting needs both groups to have observations. If either N is zero,
                    ' every cell after the stage number stays blank.
                    If .M1.N > 0 And .M2.N > 0 Then _rowValues(Counter) = ValueFormatter.FormatValue(.Diff, _meanFormat)
                    Counter = Counter + 1
                    If .M1.N > 0 And .M2.N > 0 Then _rowValues(Counter) = ValueFormatter.FormatValue(.Delta0, _meanFormat)
                    Counter = Counter + 1
                    If .M1.N > 0 And .M2.N > 0 Then _rowValues(Counter) = ValueFormatter.FormatValue(.DeltaCI(1), _meanFormat)
                    Counter = Counter + 1
                    If .M1.N > 0 And .M2.N > 0 Then _rowValues(Counter) = ValueFormatter.FormatValue(.DeltaCI(2), _meanFormat)
                    Counter = Counter + 1
                    If .M1.N > 0 And .M2.N > 0 Then _rowValues(Counter) = ValueFormatter.FormatValue(.PValueB, PValueFormat)
                End With
                ' Counts the data row so EvaluateCell can tell heading positions from value
                ' positions.
                TitleCount = TitleCount + 1
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, _rowValues(4), 0, _rowValues(5), 0, _rowValues(6), 0, _report)
            End If
            Call ReportPrinter.WriteSectionBreaks(_report)
        End If
    End Sub


    Private Sub OnStageFinish(ByVal RepeatLine As Integer, ByRef TitleCount As Integer)
    End Sub
    Private Sub OnSectionBegin(ByVal RepeatLine As Integer, ByRef TitleCount As Integer)
    End Sub
    Private Sub OnSectionEnd(ByVal RepeatLine As Integer, ByRef TitleCount As Integer)
    End Sub

    'name : InitializeStageSums
    'arguments : None
    'returns : Nothing.
    'details : Compute the cumulative stage sums and their differences.
    Private Sub InitializeStageSums()
        Dim AveragePartSum As Double, VarianceDiff As Double, VarianceDiffOut(), ConfideBound(), Average(), VarianceSum() As Double
        Dim I As Integer
        ReDim Average(_looks(0).NumStages)
        ReDim VarianceDiffOut(_looks(0).NumStages)
        ReDim ConfideBound(_looks(0).NumStages)
        ReDim VarianceSum(_looks(0).NumStages)
        ReDim Estimates(_looks(0).NumStages)
        ReDim Variances(_looks(0).NumStages)
        AveragePartSum = 0
        VarianceDiff = 0
        ' The solver fills Average and VarianceDiffOut per stage for indexes 1 to NumStages. Each
        ' array is sized NumStages+1, which leaves index 0 unused except in Estimates.
        Call BoundsSolver.SeqConfidence(_looks(0).NumStages, _meanResults.PctN, _meanResults.BndEffLw, _meanResults.BndEffUp, 0, ConfideBound, Average, VarianceDiffOut, AveragePartSum, VarianceDiff, _panel)
        ' Seeds the running total, because the loop reads Estimates(I-1) starting at I=1.
        Estimates(0) = 0
        For I = 1 To _looks(0).NumStages
            VarianceSum(I) = Average(I) + VarianceDiffOut(I)
            ' Estimates is a running total of the per-stage sums, and Variances recovers each
            ' stage's own share. For example, Average 1 and 2 with VarianceDiffOut 0.5 and 0.5
            ' give sums 1.5 and 2.5, Estimates 1.5 and 4.0, and Variances 1.5 and 2.5.
            Estimates(I) = Estimates(I - 1) + VarianceSum(I)
            Variances(I) = Estimates(I) - Estimates(I - 1)
        Next I
    End Sub

    'name : LoadGrid
    'arguments :- AS10, Array2(,)
    'returns : Nothing.
    'details : Read the numeric grid of rows and stages.
    Private Sub LoadGrid(ByVal AS10 As Integer, ByRef Array2(,) As Double)
        Dim GtKOut As ButtonMetrics.RecordState
        GtKOut.Labels = New String(0, 0) {}
        GtKOut.Values = New Single(0) {}
        GtKOut.Indexes = New Integer(0) {}
        GtKOut.Weights = New Single(0) {}
        ' Row 0 and column 0 of Array2 are never filled. Data sits at rows 1 to AS10 and stages 1
        ' to NumStages.
        ReDim Array2(AS10, _looks(0).NumStages)
        GtKOut.Mode = 2
        GtKOut.ColumnCount = _looks(0).NumStages
        GtKOut.RowCount = AS10
        GtKOut.MaxRows = AS10
        ' The text grid comes from the first paragraph value of plot template 1 and is parsed in
        ' mode 2 into GtKOut.Labels.
        Call ButtonMetrics.LoadGridFromString(CStr(PlotTemplates(1).ParagraphValues(0)), GtKOut, False)
        Dim AS14 As Integer, AS15 As Integer, row3 As Integer, col3 As Integer
        Dim AS1 As String
        For AS14 = 1 To AS10
            For AS15 = 1 To _looks(0).NumStages
                ' Labels are offset from the data indexes: data row r and stage s are read from
                ' label row r+2 and column s+1. So row 1, stage 1 comes from Labels(3, 2).
                row3 = AS14 + 2
                col3 = AS15 + 1
                AS1 = Trim(GtKOut.Labels(row3, col3))
                ' Preset the missing-value marker so empty or non-numeric text leaves it in place.
                Array2(AS14, AS15) = -1.7E+308
                If Trim(AS1) <> "" Then
                    If IsNumeric(AS1) Then
                        Array2(AS14, AS15) = MathHelper.ParseNumber(AS1)
                    End If
                End If
            Next AS15
        Next AS14
    End Sub

    'name : LoadRow
    'arguments :- AS9, AS10, AS11, CLook, AS12()
    'returns : Nothing.
    'details : Read the look rows and column.

    Private Sub LoadRow(ByVal AS9 As Integer, ByVal AS10 As Integer, ByVal AS11 As Integer, ByVal CLook As ReportTypes.CellRecord, ByRef AS12() As Double)
        Dim inc1 As Integer, i1 As Integer, AS16 As Integer, AS17 As Integer
        Dim GtKOut As ButtonMetrics.RecordState
        GtKOut.Labels = New String(0, 0) {}
        GtKOut.Values = New Single(0) {}
        GtKOut.Indexes = New Integer(0) {}
        GtKOut.Weights = New Single(0) {}
        GtKOut.Mode = 2
        GtKOut.ColumnCount = AS11
        GtKOut.RowCount = AS9
        GtKOut.MaxRows = AS9
        ' Parses the grid held in the given cell record's first paragraph value, sized to AS9 rows
        ' and AS11 columns.
        Call ButtonMetrics.LoadGridFromString(CStr(CLook.ParagraphValues(0)), GtKOut, False)
        ReDim AS12(AS11)
        inc1 = 1
        i1 = 2
        ' Only one label row is read, offset by two like LoadGrid. AS10 = 4 reads label row 6.
        AS17 = AS10 + i1
        For AS16 = 1 To AS11
            Dim col3 As Integer = AS16 + inc1
            Dim AS14 As String
            AS14 = Trim(GtKOut.Labels(AS17, col3))
            ' Same rule as LoadGrid: only numeric, non-blank text replaces the -1.7E+308 marker.
            ' Index 0 of AS12 is left unset.
            AS12(AS16) = -1.7E+308
            If Trim(AS14) <> "" Then
                If IsNumeric(AS14) Then
                    AS12(AS16) = MathHelper.ParseNumber(AS14)
                End If
            End If
        Next AS16
    End Sub

End Class
End Namespace
