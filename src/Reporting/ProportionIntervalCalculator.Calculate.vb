Namespace Reporting
Partial Friend NotInheritable Class ProportionIntervalCalculator

    ''' <summary>
    ''' The one-proportion procedures: 57, and 418, 419 and 420 (non-inferiority, superiority,
    ''' equivalence). The successes and the sample size are the typed counts (input type 0, cells
    ''' 1 and 2), or are counted in each chosen variable (cell 10) at the success value (17),
    ''' weighted by the frequency variable (11), in each group of the break variables (8). Each is
    ''' tested by ComputeConfidenceBounds at the procedure's hypothesized proportions and written by
    ''' BuildSectionTable. 418 and 419 test the reference proportion (45) moved by the margin (3)
    ''' towards the side that list 18 names; 420 tests the reference less the lower limit (50, the
    ''' upper one when blank) and plus the upper limit (49).
    ''' </summary>
    Friend Sub Calculate(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim variables() As Factors.FactorType = Nothing
        Dim count, v, group, row, sections As Integer
        Dim weightCell As DataTypes.ValueType
        Dim value As Object
        Dim weight, reference, margin As Double
        Dim typed As Boolean

        TableRowArray = cells
        PanelForm = panel
        ReportPrinter.InitializeRuler(EffectSetting.TitleRuler)
        On Error GoTo ErrorTrap
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReportPrinter.SetStandardRulers(RulerList, 6)

        ' Confidence level (cell 4, percent) and test level (5), as the one-sample t test reads
        ' its cells of the same captions; the report's switches and formats.
        Alpha = 1 - MathHelper.ReadDouble(cells(4).ParagraphValues(0)) / 100
        Pivot = Alpha
        WeightA = MathHelper.ReadDouble(cells(5).ParagraphValues(0))
        DecimalPlaces = CInt(cells(12).ParagraphValues(0))
        MinRows = CInt(cells(13).ParagraphValues(0))
        MaxRows = CInt(cells(14).ParagraphValues(0))
        StartColumn = CInt(cells(15).ParagraphValues(0))
        EndColumn = CInt(cells(16).ParagraphValues(0))
        TotalPages = CInt(cells(19).ParagraphValues(0))
        PageIndex = CInt(cells(20).ParagraphValues(0))
        LineCount = CInt(cells(21).ParagraphValues(0))
        FontSize = CInt(cells(27).ParagraphValues(0))
        FormatName = ValueFormatter.GetFormat(cells(6).ParagraphValues(0), 0)
        CaptionText = ValueFormatter.GetFormat(cells(22).ParagraphValues(0), 0)
        HeaderText = ValueFormatter.GetFormat(cells(23).ParagraphValues(0), 0)
        OutputPath = ValueFormatter.GetFormat(cells(25).ParagraphValues(0), 0)
        UnitText = ValueFormatter.GetFormat(cells(26).ParagraphValues(0), 0)

        Select Case procedureId
            Case 418, 419
                reference = MathHelper.ReadDouble(cells(45).ParagraphValues(0))
                margin = Math.Abs(MathHelper.ReadDouble(cells(3).ParagraphValues(0)))
                ' List 18: 0 when higher proportions are better (the upper tail is tested), 1
                ' when lower ones are.
                ColumnSpan = If(CInt(cells(18).ParagraphValues(0)) = 0, 2, 1)
                Beta = reference + If((ColumnSpan = 2) = (procedureId = 419), margin, -margin)
            Case 420
                reference = MathHelper.ReadDouble(cells(45).ParagraphValues(0))
                ScoreAlpha = reference + Math.Abs(MathHelper.ReadDouble(cells(49).ParagraphValues(0)))
                ScoreBeta = reference - Math.Abs(MathHelper.ReadDouble(cells(If(Len(Trim(CStr(cells(50).ParagraphValues(0)))) > 0, 50, 49)).ParagraphValues(0)))
            Case Else
                Beta = MathHelper.ReadDouble(cells(3).ParagraphValues(0))
                ColumnSpan = CInt(cells(18).ParagraphValues(0))
        End Select

        typed = CInt(cells(7).ParagraphValues(0)) = 0
        count = 1
        If Not typed Then
            CellWriter.ReadVariables(cells(10).ParagraphValues(0), 0, 0, count, variables)
            If count < 1 Then
                Cursor.Current = Cursors.Default
                MsgBox(StringTable.GetString(1119044))
                Exit Sub
            End If
            weightCell.VarNo = SpecParser.ReadFirstValue(0, CStr(cells(11).ParagraphValues(0)))
            CellWriter.ReadVariables(cells(8).ParagraphValues(0), 0, 0, BreakParameters.MaxBreaks, SecondaryFactorList)
            BreakParameters.MaxBreaks = Math.Min(BreakParameters.MaxBreaks, 10)
            For v = 1 To BreakParameters.MaxBreaks
                FactorList(v).Varin = SecondaryFactorList(v).Var.VarNo
            Next v
            ColumnWriter.SetupBreaks(BreakParameters, FactorList, GridCells, False, False, 0)
            RecordHolder = PrintMode.Extended
            ReportTitle = CStr(cells(17).ParagraphValues(0))
        End If

        NoteWriter.AppendText(PanelForm.RichTextBox_Notes, ReportSettings.MessageTexts(65))
        ReportPrinter.ResetDocument(EffectSetting)
        For v = 1 To count
            If Not typed Then
                variables(v).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                LastMessage = ColumnWriter.FormatFactor(variables(v), 0, 0)
            End If
            For group = Math.Min(1, BreakParameters.NumVars) To BreakParameters.NumBreaks
                If typed Then
                    SampleSize = Math.Abs(MathHelper.ReadDouble(cells(2).ParagraphValues(0)))
                    SuccessCount = Math.Min(Math.Abs(MathHelper.ReadDouble(cells(1).ParagraphValues(0))), SampleSize)
                Else
                    SampleSize = 0
                    SuccessCount = 0
                    For row = 1 To CellWriter.GetCount()
                        If Not FilterEngine.IsRowAllowed(row) Then Continue For
                        If ColumnWriter.GetBreakGroup(row, BreakParameters, FactorList, GridCells) <> group Then Continue For
                        variables(v).Var.Row = row
                        value = CellWriter.GetValue(variables(v).Var)
                        If variables(v).Var.IsMissing Then Continue For
                        weight = 1
                        If weightCell.VarNo > 0 Then
                            weightCell.Row = row
                            weight = CDbl(CellWriter.GetValue(weightCell))
                            If weightCell.IsMissing Then Continue For
                        End If
                        SampleSize += weight
                        If CStr(value) = ReportTitle Then SuccessCount += weight
                    Next row
                    EffectSetting.Ptt.Line2b = ColumnWriter.FormatLevels(group, BreakParameters, FactorList, GridCells, 0, 0)
                End If
                If SampleSize <= 0 Then Continue For

                ' The outputs in the order the report reads them: the exact test, then the
                ' corrected z test against the null's standard error with its probability, the
                ' one against the estimate's, and the uncorrected one (420: at each limit).
                If procedureId = 420 Then
                    ComputeConfidenceBounds(ScoreBeta, PrimaryLimitA, PrimaryLimitC, SecondaryLimitA, PrimaryLimitB, PrimaryLimitD, SecondaryLimitB, SecondaryLimitC)
                    ComputeConfidenceBounds(ScoreAlpha, SecondaryLimitD, TertiaryLimitA, TertiaryLimitB, TertiaryLimitC, TertiaryLimitD, QuaternaryLimitA, QuaternaryLimitB)
                Else
                    ComputeConfidenceBounds(Beta, PrimaryBound, SecondaryBound, TertiaryBound, LowerHypoBound, UpperHypoBound, LowerHypoTail, UpperHypoTail)
                End If
                If sections > 0 Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    ReportPrinter.InsertPageBreakIfNeeded(EffectSetting)
                    ReportSettings.PageLayout.CurrentPage = 0
                End If
                BuildSectionTable(procedureId)
                sections += 1
            Next group
        Next v
        PanelForm.WriteProcSettingsReport(1, EffectSetting)

ExitHere:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorTrap:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume ExitHere
    End Sub

End Class
End Namespace
