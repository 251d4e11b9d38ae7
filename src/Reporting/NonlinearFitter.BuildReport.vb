' BuildReport reads a fitting specification from a spec record array, fits a model with bounded
' parameters, and writes the results and optional plots to a report panel. It first stores the
' specs and panel in shared fields, sizes the working arrays, and builds operator and label tables
' from the string table. It then reads and validates the settings: the three damping values, the
' momentum term, the iteration limit, the confidence level, and up to 30 parameter slots, each
' with a name and a bounds string. Once the formula is expanded and parsed, the fit, covariance,
' report and plot routines run in a fixed order, and each one reads fields set by the steps before
' it. Validation failures jump to a message box and runtime errors go to a fatal-error handler;
' both paths leave through the common exit.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
    Partial Friend NotInheritable Class NonlinearFitter

        ''' <summary>
        ''' The specs are read only at fixed positions: 1 and 2 for the target and formula, 3 to 62
        ''' for the parameter slots, and 63 to 70, 92 to 99 and 122 to 125 for the settings.
        ''' </summary>
        Friend Sub BuildReport(ByRef procId As Integer, ByRef specs() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            PlotSpecs = specs
            OutputPanel = panel
            ReportPrinter.InitializeRuler(ReportSection.TitleRuler)
            FitArrayHelper.ResetSpec(ScatterPlotInputSpec)
            FitArrayHelper.ResizeItems(2, ScatterPlotItems)
            Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' SentinelValue ends up as the large positive value 1.7E+308.
            SentinelValue = Math.Abs(-1.7E+308)
            Tolerance = 1.192093E-07
            ReDim ValueArray(ReportSettings.SheetColumnCount)
            ReDim VariableValues(ReportSettings.SheetColumnCount)
            ' There are 30 parameter slots, and the loop below uses indices 1 to 30 of these
            ' arrays.
            SpareCounter28 = 30
            ReDim RawTokens(SpareCounter28)
            ReDim VariableNameList(SpareCounter28)
            ReDim LowerBoundValues(SpareCounter28)
            ReDim CurrentEstimates(SpareCounter28)
            ReDim PreviousEstimates(SpareCounter28)
            ReDim ParameterActiveFlags(SpareCounter28)
            ReDim LowerBoundValues(SpareCounter28)
            ReDim UpperBoundValues(SpareCounter28)
            ' UniqueVarNumbers is sized from whatever VariableCount holds on entry, because
            ' nothing in this method sets it first.
            ReDim UniqueVarNumbers(VariableCount)
            ' These arrays give the formula parser a capacity of 300 tokens on each stack.
            SpareCounter27 = 300
            ReDim OutputStack(SpareCounter27)
            ReDim OperatorStack(SpareCounter27)
            ReDim OutputTokens(SpareCounter27)
            ReDim InputTokens(SpareCounter27)
            ReDim ParameterValuesList(SpareCounter27)
            ReDim ParameterTypeCodes(SpareCounter27)
            ReDim VariableOrder(SpareCounter27)
            OperatorChars = StringTable.GetString(1173880)
            SpareText11 = StringTable.GetString(1173933)
            SpareCounter26 = 26
            ' Each character position of the string gives one precedence, and Val turns any
            ' non-digit character into 0. Entry 1 is then forced to 99 on the next line.
            For InnerIndex = 1 To SpareCounter26
                OperatorPrecedenceTable(InnerIndex) = CInt(Val(Mid(SpareText11, InnerIndex, 1)))
            Next
            OperatorPrecedenceTable(1) = 99
            SpareText10 = StringTable.GetString(2626)
            SpareText11 = StringTable.GetString(1173986)
            CandidateTokenCount = 12
            ' The string is read in 4-character groups, with a 3-character label followed by one
            ' token character. For example, i = 2 takes characters 5 to 7 as the label and
            ' character 8 as the token, so the 12 groups use 48 characters.
            For InnerIndex = 1 To CandidateTokenCount
                ParameterLabels(InnerIndex) = Mid(SpareText11, (InnerIndex - 1) * 4 + 1, 3)
                SpareTokenList(InnerIndex) = Mid(SpareText11, (InnerIndex - 1) * 4 + 4, 1)
            Next
            SpareText11 = ""
            ' From this point on, any runtime error jumps to L2.
            On Error GoTo L2
            ValueTools.LoadPhrases(procId, ReportPhrases)
            VariableLabelCount = CInt(PlotSpecs(69).ParagraphValues(0))
            FormatFlag = CInt(PlotSpecs(70).ParagraphValues(0))
            ' A value of 1 maps to 0, and every other value maps to 2.
            If FormatFlag = 1 Then
                FormatFlag = 0
            Else
                FormatFlag = 2
            End If
            ScaleInit = MathHelper.ReadDouble(PlotSpecs(68).ParagraphValues(0))
            TargetVarNo = SpecParser.ReadFirstValue(1, PlotSpecs(1).ParagraphValues(0))
            SpareText09 = CellWriter.GetVariableName(VariableLabelCount, 0, 0, TargetVarNo)
            Dim lateArgs As Object() = New Object() {PlotSpecs(2).ParagraphValues(0)}
            Dim copyBack As Boolean() = New Boolean() {True}
            ' This is a late-bound call to a Strings member whose name comes from the string
            ' table. The copyBack flag lets a changed argument be written back into spec 2.
            Dim lateResult As Object = NewLateBinding.LateGet(Nothing, GetType(Strings), StringTable.GetString(488537), lateArgs, Nothing, Nothing, copyBack)
            If copyBack(0) Then
                PlotSpecs(2).ParagraphValues(0) = lateArgs(0)
            End If
            ' ErrorSuffix holds the formula text from spec 2 here, and it is later copied into
            ' FormulaText.
            ErrorSuffix = Trim(CStr(lateResult))
            ValueFormatter.TrimText(ErrorSuffix, StringTable.GetString(50054))
            ErrorSuffix = UCase(ErrorSuffix)
            ' The four substitutions run in order, and each runs only when its search text is
            ' present, so the output of one can feed a later search.
            If InStr(ErrorSuffix, StringTable.GetString(1069052)) > 0 Then
                ErrorSuffix = ValueFormatter.ResolveLabel(0, ErrorSuffix, StringTable.GetString(1069052), StringTable.GetString(1069063))
            End If
            If InStr(ErrorSuffix, StringTable.GetString(1069072)) > 0 Then
                ErrorSuffix = ValueFormatter.ResolveLabel(0, ErrorSuffix, StringTable.GetString(1069072), StringTable.GetString(1069079))
            End If
            If InStr(ErrorSuffix, StringTable.GetString(1069088)) > 0 Then
                ErrorSuffix = ValueFormatter.ResolveLabel(0, ErrorSuffix, StringTable.GetString(1069088), StringTable.GetString(1069099))
            End If
            If InStr(ErrorSuffix, StringTable.GetString(1069108)) > 0 Then
                ErrorSuffix = ValueFormatter.ResolveLabel(0, ErrorSuffix, StringTable.GetString(1069108), StringTable.GetString(1069119))
            End If
            LambdaDamping = MathHelper.ReadDouble(PlotSpecs(63).ParagraphValues(0))
            LambdaDenominator = MathHelper.ReadDouble(PlotSpecs(64).ParagraphValues(0))
            LambdaNumerator = MathHelper.ReadDouble(PlotSpecs(65).ParagraphValues(0))
            MomentumTerm = MathHelper.ReadDouble(PlotSpecs(66).ParagraphValues(0))
            ' Each damping value must lie between 1E-9 and 1000, so a value of 0 or 5000 is
            ' rejected.
            If LambdaDamping < 0.000000001 Or LambdaDamping > 1000 Then
                ErrorMessage = ReportSettings.MessageTexts(578)
                GoTo L3
            End If
            If LambdaNumerator < 0.000000001 Or LambdaNumerator > 1000 Then
                ErrorMessage = ReportSettings.MessageTexts(579)
                GoTo L3
            End If
            If LambdaDenominator < 0.000000001 Or LambdaDenominator > 1000 Then
                ErrorMessage = ReportSettings.MessageTexts(580)
                GoTo L3
            End If
            ' The momentum term must lie between 0 and 100, inclusive.
            If MomentumTerm < 0 Or MomentumTerm > 100 Then
                ErrorMessage = ReportSettings.MessageTexts(581)
                GoTo L3
            End If
            ProgressReporter.DoEvents()
            MaxIterationsAllowed = CInt(MathHelper.ReadDouble(PlotSpecs(67).ParagraphValues(0)))
            ShowReportFlag = CInt(PlotSpecs(93).ParagraphValues(0))
            ' SpareCounter20 to SpareCounter23 later decide whether filtering and each plot run.
            SpareCounter25 = CInt(PlotSpecs(94).ParagraphValues(0))
            SpareCounter24 = CInt(PlotSpecs(95).ParagraphValues(0))
            SpareCounter23 = CInt(PlotSpecs(96).ParagraphValues(0))
            SpareCounter22 = CInt(PlotSpecs(97).ParagraphValues(0))
            SpareCounter21 = CInt(PlotSpecs(98).ParagraphValues(0))
            SpareCounter20 = CInt(PlotSpecs(99).ParagraphValues(0))
            ConfidenceLevel = MathHelper.ReadDouble(PlotSpecs(92).ParagraphValues(0))
            ' For example, a confidence level of 0.95 gives 100 × 0.05 = 5, which is formatted and
            ' then followed by a suffix.
            SpareText08 = Format(100 * (1 - ConfidenceLevel), StringTable.GetString(896481)) & StringTable.GetString(912713)
            SpareCounter19 = SpecParser.ReadFirstValue(0, PlotSpecs(122).ParagraphValues(0))
            SpareCounter18 = SpecParser.ReadFirstValue(0, PlotSpecs(123).ParagraphValues(0))
            SpareCounter17 = SpecParser.ReadFirstValue(0, PlotSpecs(124).ParagraphValues(0))
            SpareCounter16 = SpecParser.ReadFirstValue(0, PlotSpecs(125).ParagraphValues(0))
            ' This total is passed to ReserveSectionSlots at the end of the report.
            SpareCounter15 = SpareCounter19 + SpareCounter18 + SpareCounter16 + SpareCounter17
            MinNameLength = 0
            ParameterCount = 0
            ReDim CurrentEstimates(SpareCounter28)
            ReDim PreviousEstimates(SpareCounter28)
            ReDim ParameterActiveFlags(SpareCounter28)
            SpareCounter14 = 0
            ReDim SpareNames(SpareCounter28)
            ' Slot i takes its name from spec 2i+1 and its bounds from spec 2i+2, so slot 1 uses
            ' specs 3 and 4 and slot 30 uses specs 61 and 62. Empty names are skipped and
            ' SpareCounter14 packs the filled slots together, so names in slots 1 and 3 become
            ' parameters 1 and 2.
            For InnerIndex = 1 To SpareCounter28
                ColumnIndex = InnerIndex * 2 + 1
                SpareText07 = Trim(UCase(CStr(PlotSpecs(ColumnIndex).ParagraphValues(0))))
                SpareCounter13 = Len(SpareText07)
                If SpareCounter13 > 0 Then
                    SpareCounter14 = SpareCounter14 + 1
                    LowerBoundValues(SpareCounter14) = -1.7E+308
                    UpperBoundValues(SpareCounter14) = 1.7E+308
                    VariableNameList(SpareCounter14) = SpareText07
                    SpareNames(SpareCounter14) = UCase(SpareText07)
                    SpareText06 = CStr(PlotSpecs(ColumnIndex + 1).ParagraphValues(0))
                    ' The bounds text must split into exactly three values: the lower bound, the
                    ' starting estimate and the upper bound.
                    SpareCounter27 = StringSplitter.SplitValues(CStr(PlotSpecs(ColumnIndex + 1).ParagraphValues(0)), SpareStrings)
                    If SpareCounter27 <> 3 Then
                        ErrorMessage = ReportPhrases(54) & StringTable.GetString(50054) & PlotSpecs(ColumnIndex + 1).ParagraphValues(0)
                        GoTo L3
                    End If
                    LowerBoundValues(SpareCounter14) = MathHelper.ParseDouble(SpareStrings(1))
                    CurrentEstimates(SpareCounter14) = MathHelper.ParseDouble(SpareStrings(2))
                    UpperBoundValues(SpareCounter14) = MathHelper.ParseDouble(SpareStrings(3))
                    ' The upper bound must be strictly greater than the lower bound, and the start
                    ' must lie within the range inclusive. For example, "0 5 10" passes, while "0
                    ' 12 10" fails.
                    If UpperBoundValues(SpareCounter14) <= LowerBoundValues(SpareCounter14) Then
                        ErrorMessage = ReportSettings.MessageTexts(582) & SpareText07 & StringTable.GetString(36888)
                        GoTo L3
                    End If
                    If CurrentEstimates(SpareCounter14) < LowerBoundValues(SpareCounter14) Or CurrentEstimates(SpareCounter14) > UpperBoundValues(SpareCounter14) Then
                        ErrorMessage = ReportSettings.MessageTexts(583) & StringTable.GetString(50054) & SpareText07
                        GoTo L3
                    End If
                    ' Despite its name, MinNameLength keeps the longest name length seen.
                    If SpareCounter13 > MinNameLength Then
                        MinNameLength = SpareCounter13
                    End If
                    ' Because the name is upper-cased, a letter always falls in 65 to 90. A digit
                    ' leaves SpareCounter11 unchanged, and any other character records an error
                    ' while the scan goes on, so the last bad character is the one reported. For
                    ' example, "B2" passes, "12" fails at the check below, and "K_1" fails in the
                    ' scan.
                    SpareCounter11 = 0
                    ErrorMessage = ""
                    For SpareCounter10 = 1 To SpareCounter13
                        SpareCounter09 = Asc(Mid(VariableNameList(SpareCounter14), SpareCounter10, 1))
                        Select Case SpareCounter09
                            Case 48 To 57
                                VarFoundFlag = 2
                            Case 65 To 90
                                SpareCounter11 = 1
                                VarFoundFlag = 1
                            Case Else
                                SpareCounter11 = 1
                                ErrorMessage = StringTable.GetString(810874) & Mid(VariableNameList(SpareCounter14), SpareCounter10, 1) & StringTable.GetString(1174083) & SpareText07
                        End Select
                    Next
                    If SpareCounter11 = 0 Then
                        ErrorMessage = StringTable.GetString(1174126) & VariableNameList(SpareCounter14)
                    End If
                    If ErrorMessage > "" Then
                        GoTo L3
                    End If
                    ParameterActiveFlags(SpareCounter14) = 1
                    ParameterCount = ParameterCount + 1
                End If
            Next
            ProgressReporter.DoEvents()
            ' At least one named parameter is required.
            If ParameterCount < 1 Then
                ErrorMessage = StringTable.GetString(810954)
                GoTo L3
            End If
            FormulaText = ErrorSuffix
            ' ExpandTemplate returns error text, which is empty when it succeeds.
            ErrorMessage = TemplateExpander.ExpandTemplate(ParameterCount, SpareNames, CandidateTokenCount, ParameterLabels, ErrorSuffix, ReportLabel)
            If ErrorMessage > "" Then
                GoTo L3
            End If
            ' ParseFormula reports failure only through ErrorMessage.
            ParseFormula()
            If Len(ErrorMessage) > 0 Then
                GoTo L3
            End If
            ' ResultValues is sized by DataRowCount as it stands at this point.
            ReDim ResultValues(DataRowCount)
            ReportPrinter.ResetDocument(ReportSection)
            InitializeRulers()
            ReportSettings.PageLayout.PageBreakFlag = -1
            ReportSection.Ptt.Title = ReportPhrases(1)
            ReportSection.Ptt.Line1a = ReportPhrases(16)
            ReportSection.Ptt.Line1b = ReportSettings.Columns(TargetVarNo)
            ' The fit count starts at zero before the title section and footer are written.
            IterationCount = 0
            ReportSection.FirstSectionTitle = 1
            WriteFooter()
            ProgressReporter.DoEvents()
            InitialStep = 0
            ' The queue entries are processed with InitialStep reset to 0 before the fit starts.
            ProcessQueueEntries()
            ProgressReporter.DoEvents()
            ' Only a failed fit stops the run here, because the report and plot steps that follow
            ' have no error check in this method.
            RunLevenbergMarquardtFit()
            If Len(ErrorMessage) > 0 Then
                GoTo L3
            End If
            ' The covariance step depends on the fitted estimates, and the report writers after it
            ' depend on both.
            ProgressReporter.DoEvents()
            ComputeCovarianceMatrix()
            ProgressReporter.DoEvents()
            BuildRowLabels()
            ProgressReporter.DoEvents()
            WriteFitReport()
            ProgressReporter.DoEvents()
            BuildMatrixReport()
            ProgressReporter.DoEvents()
            PrintResults()
            ProgressReporter.DoEvents()
            ApplyLeadLag()
            ProgressReporter.DoEvents()
            ' Each optional step runs only when its flag is nonzero. PlotKind must be set before
            ' BuildScatterPlot or PlotAllPanels is called, because it picks which plot is drawn.
            If SpareCounter20 <> 0 Then
                FilterValidValues()
            End If
            ProgressReporter.DoEvents()
            If SpareCounter21 <> 0 Then
                PlotKind = 2
                BuildScatterPlot()
            End If
            ProgressReporter.DoEvents()
            If SpareCounter22 <> 0 Then
                PlotKind = 4
                BuildScatterPlot()
            End If
            ProgressReporter.DoEvents()
            If SpareCounter23 <> 0 Then
                PlotKind = 5
                PlotAllPanels()
            End If
            ProgressReporter.DoEvents()
            ' A picture section is written only when a plot row was recorded.
            If PlotRowIndex > 0 Then
                ReportSection.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(PlotRowIndex, ReportPhrases(17), 17, 18, 8, ColumnNames, ReportRowCount, ReportPhrases, RulerList, SectionList, ReportSection)
            End If
            ReportPrinter.ReserveSectionSlots(SpareCounter15, ReportRowCount, SectionList, ReportPhrases)
            OutputPanel.WriteProcSettingsReport(1, ReportSection)
' Every path ends here, refreshing the page display and restoring the cursor.
L0:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default
            Exit Sub
' Resume L0 clears the error state and continues at the common exit, so the page is still
' refreshed after a fatal error.
L2:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume L0
' This label is reached by GoTo for validation failures rather than by a runtime error, so it
' shows ErrorMessage and then leaves through the common exit.
L3:
            Cursor.Current = Cursors.Default
            MsgBox(ErrorMessage, MsgBoxStyle.OkOnly)
            GoTo L0
        End Sub

    End Class
End Namespace
