' Reads the settings of a staged two-group design from fixed template records and runs the
' analysis for every stage. It then solves the stage boundaries for the chosen design and writes
' the report to the panel. ComputeDesign copies template values into class fields and the
' _looks(0) record, and calls BoundsSolver.SetupBoundary once for each boundary the design uses.
' It then runs RunAnalysis for every pair of break groups at every stage. Next it copies _looks
' into Crit tables, solves them, clones them back and fills the z bounds and nominal levels,
' before StoreBoundaries and BuildReport run. Every validation failure puts a message in Mode and
' jumps to L4, which shows it in a message box.
Imports Reporting

Namespace FENBEFEN
    Partial Public NotInheritable Class TwoMeansGS

        ''' <summary>
        ''' Results are left in _looks, the format and flag fields, _report and the panel rather
        ''' than returned. Templates and Frm are copied into PlotTemplates and _panel first, because
        ''' every later step in this method reads them from those fields. Parameterless members such
        ''' as RunAnalysis can only reach them through class state.
        ''' </summary>
        Friend Sub ComputeDesign(ByRef ProcFired As Integer, ByRef Templates() As ReportTypes.CellRecord, ByRef Frm As PanelFrm)
            ' Planned stage count from template 54. It sizes _looks and every per-stage array
            ' below; with 0 the stage loops do not run at all.
            Dim numStages As Integer
            ' Last stage whose information proportion is checked to be below 1. It is chosen only
            ' after PrepareStages has set NumStagesData.
            Dim lastStage As Integer
            Dim loopIndex As Integer
            Dim stage As Integer
            ' delCount, delValues, delText and delError serve the optional list of extra deltas
            ' parsed from template 20. delCount is read back after SplitNumbers as the number of
            ' values to copy.
            Dim delCount As Integer
            Dim delValues() As Double
            Dim delText As String
            Dim delError As String
            Dim parseError As Integer
            ' varSpec and varCount carry a one-variable spec built from Precision, so that
            ' ReadVariables can confirm it names exactly one variable.
            Dim varSpec As Object
            Dim varCount As Integer
            ' Single-precision seed handed to RandomSource.SetSeed before the analysis starts.
            Dim seed As Single

            ' From here on, each setting comes from ParagraphValues(0) of a fixed template index.
            ' The index is the only link between a field and its source, so moving a setting means
            ' changing its index here.
            PlotTemplates = Templates
            _panel = Frm
            ReportPrinter.InitializeRuler(_report.TitleRuler)
            ReDim Notices(4)
            ' CInt rounds to the nearest integer with ties to even, so a stored 3.5 gives 4 stages
            ' and 2.5 gives 2.
            numStages = CInt(PlotTemplates(54).ParagraphValues(0))
            ' _looks needs slots 0 to numStages+1. Slot 0 holds the design inputs, and the Crit
            ' tables built later use the same upper bound (_sampleCount + 1, where _sampleCount
            ' equals NumStages), so the element-wise clones fit exactly. Example: numStages 3
            ' gives _looks(0..4).
            ReDim _looks(numStages + 1)
            ' _factors gets slots 0 to 5 because MaxBreaks is capped at 5 below and the fill loop
            ' starts at index 1.
            ReDim _factors(5)
            ReDim _grid(1, 1)
            ReDim _sectionLists(1)
            ReportPrinter.SetStandardRulers(_rulers, 9)

            ' Display formats for the report come from templates 151 to 161 in one block. They are
            ' fixed before any computation, so every later value formatted from them uses the same
            ' patterns.
            _meanFormat = ValueFormatter.GetFormat(PlotTemplates(151).ParagraphValues(0), ResultCode)
            PValueFormat = ValueFormatter.GetFormat(PlotTemplates(153).ParagraphValues(0), ResultCode)
            _zFormat = ValueFormatter.GetFormat(PlotTemplates(154).ParagraphValues(0), ResultCode)
            _stdDevFormat = ValueFormatter.GetFormat(PlotTemplates(152).ParagraphValues(0), ResultCode)
            _countFormat = ValueFormatter.GetFormat(PlotTemplates(155).ParagraphValues(0), ResultCode)
            _valueFormat = ValueFormatter.GetFormat(PlotTemplates(156).ParagraphValues(0), ResultCode)
            PropsFormat = ValueFormatter.GetFormat(PlotTemplates(157).ParagraphValues(0), ResultCode)
            PowerFormat = ValueFormatter.GetFormat(PlotTemplates(158).ParagraphValues(0), ResultCode)
            _hypoFormat = ValueFormatter.GetFormat(PlotTemplates(161).ParagraphValues(0), ResultCode)
            Pattern = ValueFormatter.GetFormat(PlotTemplates(159).ParagraphValues(0), ResultCode)
            PercentFormat = ValueFormatter.GetFormat(PlotTemplates(160).ParagraphValues(0), ResultCode)

            ' [Variant] controls sign handling later. With 0, design 3 negates a solved upper
            ' bound when storing the opposite-side bound, and MirrorBoundaries runs at the end
            ' when _computeStage3 is nonzero.
            [Variant] = CInt(PlotTemplates(315).ParagraphValues(0))
            _meanResults.RemainLookProps = CInt(PlotTemplates(10).ParagraphValues(0))
            ' Template 41 holds a zero-based choice, so adding 1 gives GSDesign 1 to 9, which
            ' every Select below switches on. Example: a stored 4 gives GSDesign 5.
            _looks(0).GSDesign = CInt(PlotTemplates(41).ParagraphValues(0) + 1)
            _probabilityThreshold = MathHelper.ParseValue(PlotTemplates(149).ParagraphValues(0))
            Significance = MathHelper.ParseValue(PlotTemplates(142).ParagraphValues(0))
            ExtraLabel = ValueFormatter.FormatValue(Significance, StringTable.GetString(118566))

            ' Each flag is CInt of a template value, with ties rounded to even, so 0.5 becomes 0
            ' and 1.5 becomes 2. Where _computeStage3 is tested near the end, only zero versus
            ' nonzero matters.
            _computeStage1 = CInt(PlotTemplates(171).ParagraphValues(0))
            _computeStage2 = CInt(PlotTemplates(172).ParagraphValues(0))
            _computeStage3 = CInt(PlotTemplates(173).ParagraphValues(0))
            _computeStage4 = CInt(PlotTemplates(174).ParagraphValues(0))
            _computeStage5 = CInt(PlotTemplates(175).ParagraphValues(0))
            _computeStage6 = CInt(PlotTemplates(176).ParagraphValues(0))
            _computeStage7 = CInt(PlotTemplates(177).ParagraphValues(0))
            _computeStage8 = CInt(PlotTemplates(178).ParagraphValues(0))
            _computeStage9 = CInt(PlotTemplates(312).ParagraphValues(0))
            _oneSidedUpperFlag = CInt(PlotTemplates(302).ParagraphValues(0))
            _oneSidedLowerFlag = CInt(PlotTemplates(303).ParagraphValues(0))
            _oneSidedStage2Flag = CInt(PlotTemplates(304).ParagraphValues(0))
            _oneSidedStage3Flag = CInt(PlotTemplates(305).ParagraphValues(0))
            _oneSidedStage4Flag = CInt(PlotTemplates(306).ParagraphValues(0))
            _oneSidedStage5Flag = CInt(PlotTemplates(307).ParagraphValues(0))
            _oneSidedStage6Flag = CInt(PlotTemplates(313).ParagraphValues(0))
            _loopStage1Flag = CInt(PlotTemplates(181).ParagraphValues(0))
            _loopStage2Flag = CInt(PlotTemplates(236).ParagraphValues(0))
            _loopStage3Flag = CInt(PlotTemplates(182).ParagraphValues(0))
            _loopStage4Flag = CInt(PlotTemplates(183).ParagraphValues(0))
            _loopStage5Flag = CInt(PlotTemplates(184).ParagraphValues(0))
            _loopStage6Flag = CInt(PlotTemplates(185).ParagraphValues(0))
            Frame = CInt(PlotTemplates(206).ParagraphValues(0))
            _loopStage7Flag = CInt(PlotTemplates(186).ParagraphValues(0))
            _loopStage8Flag = CInt(PlotTemplates(187).ParagraphValues(0))
            _loopStage9Flag = CInt(PlotTemplates(188).ParagraphValues(0))
            _loopStage10Flag = CInt(PlotTemplates(314).ParagraphValues(0))
            Extent = CInt(PlotTemplates(127).ParagraphValues(0))
            Padding = CInt(PlotTemplates(128).ParagraphValues(0))
            Ceiling = CInt(PlotTemplates(155).ParagraphValues(0))
            Floor = CInt(PlotTemplates(156).ParagraphValues(0))

            ' Designs come in groups of three that pick the alternative the same way. 1, 4 and 7
            ' read it from template 64 and set Sequence 1. 2, 5 and 8 force 0 with Sequence 2. 3,
            ' 6 and 9 read template 65 with Sequence 2. Both template values are zero-based and
            ' shifted by 1. A GSDesign outside 1 to 9 leaves AlternativeHypo and Sequence as they
            ' were.
            Select Case _looks(0).GSDesign
                Case 1
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(64).ParagraphValues(0) + 1)
                    Sequence = 1
                Case 2
                    _looks(0).AlternativeHypo = 0
                    Sequence = 2
                Case 3
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(65).ParagraphValues(0) + 1)
                    Sequence = 2
                Case 4
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(64).ParagraphValues(0) + 1)
                    Sequence = 1
                Case 5
                    _looks(0).AlternativeHypo = 0
                    Sequence = 2
                Case 6
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(65).ParagraphValues(0) + 1)
                    Sequence = 2
                Case 7
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(64).ParagraphValues(0) + 1)
                    Sequence = 1
                Case 8
                    _looks(0).AlternativeHypo = 0
                    Sequence = 2
                Case 9
                    _looks(0).AlternativeHypo = CInt(PlotTemplates(65).ParagraphValues(0) + 1)
                    Sequence = 2
            End Select
            ' This Hold copy survives the solver. After the Crit tables are cloned back into
            ' _looks, each record's AlternativeHypo is restored from its Hold field.
            _looks(0).AlternativeHypoHold = _looks(0).AlternativeHypo

            ' AlternativeHypo 0 gives two sides, while 1 and 2 both give one side and differ only
            ' in the label string. Any other value leaves Sides and AltHypoStr unchanged.
            Select Case _looks(0).AlternativeHypo
                Case 0
                    _looks(0).Sides = 2
                    _looks(0).AltHypoStr = StringTable.GetString(1319185)
                Case 1
                    _looks(0).Sides = 1
                    _looks(0).AltHypoStr = StringTable.GetString(1319254)
                Case 2
                    _looks(0).Sides = 1
                    _looks(0).AltHypoStr = StringTable.GetString(1319301)
            End Select

            ' Designs 3, 6 and 9 replace the label chosen above whatever template 65 held. Design
            ' 3 uses the same label as the two-sided case.
            Select Case _looks(0).GSDesign
                Case 3
                    _looks(0).AltHypoStr = StringTable.GetString(1319185)
                Case 6
                    _looks(0).AltHypoStr = StringTable.GetString(1319348)
                Case 9
                    _looks(0).AltHypoStr = StringTable.GetString(1319348)
            End Select

            Gap = CInt(PlotTemplates(129).ParagraphValues(0))
            Flags = CInt(PlotTemplates(137).ParagraphValues(0))
            Pivot = CInt(PlotTemplates(130).ParagraphValues(0))
            Mask = CInt(PlotTemplates(138).ParagraphValues(0))
            Slope = CInt(PlotTemplates(139).ParagraphValues(0))
            Cursor = CInt(PlotTemplates(132).ParagraphValues(0))
            Depth = CInt(PlotTemplates(131).ParagraphValues(0))

            With _looks(0)
                ' DeltaData starts equal to DeltaDesign; both come from template 69.
                .DeltaDesign = MathHelper.ParseValue(PlotTemplates(69).ParagraphValues(0))
                .DeltaData = .DeltaDesign
                delCount = 0
                ' Only delValues(1) to delValues(delCount) are read back, so index 0 is never
                ' copied into Del.
                delValues = New Double() {0, 0}
                delError = ""
                delText = CStr(PlotTemplates(20).ParagraphValues(0))
                ' The limits passed are the full Double range, so no value is rejected for its
                ' size. The separator text comes from the string table.
                StringSplitter.SplitNumbers(delText, StringTable.GetString(558023), Double.MinValue, Double.MaxValue, delCount, delValues, delError)
                .iDelRptId = 1
                ' Del is laid out with Del(1) as the design delta, Del(2) as the data delta and
                ' the parsed extras from Del(3) on. Example: three extras give NumDels 5 and Del
                ' sized 0 to 5, with Del(0) not set here.
                .NumDels = 2 + delCount
                ReDim .Del(.NumDels)
                .Del(1).Delta = .DeltaDesign
                .Del(2).Delta = .DeltaData
                For loopIndex = 1 To delCount
                    .Del(loopIndex + 2).Delta = delValues(loopIndex)
                Next loopIndex
                ' Each flag is set to 1 only when its template value is nonzero. Nothing here sets
                ' it back to 0.
                If PlotTemplates(17).ParagraphValues(0) <> 0 Then
                    .DelDesignFlag = 1
                End If
                If PlotTemplates(18).ParagraphValues(0) <> 0 Then
                    .DelDataFlag = 1
                End If
                If PlotTemplates(19).ParagraphValues(0) <> 0 Then
                    .DelCustomFlag = 1
                End If
                ' Extra deltas are kept only when template 178 or 188 is nonzero; these are the
                ' same values read into _computeStage8 and _loopStage9Flag. Otherwise NumDels
                ' drops back to 2 while Del keeps its larger size, so anything bounded by NumDels
                ' sees only the design and data deltas.
                If PlotTemplates(178).ParagraphValues(0) <> 0 Or PlotTemplates(188).ParagraphValues(0) <> 0 Then
                    'Ok.  do nothing
                Else
                    .NumDels = 2
                End If
            End With

            ' The working Delta starts at the design delta.
            _looks(0).Delta = _looks(0).DeltaDesign
            ShowDetails = CInt(PlotTemplates(43).ParagraphValues(0))
            Region = CInt(PlotTemplates(76).ParagraphValues(0))
            ScratchIndex = CInt(PlotTemplates(72).ParagraphValues(0))
            _levelCount = CInt(PlotTemplates(73).ParagraphValues(0))
            Bias = CInt(PlotTemplates(77).ParagraphValues(0))
            Alignment = CInt(PlotTemplates(78).ParagraphValues(0))
            Anchor = CInt(PlotTemplates(75).ParagraphValues(0))
            Limit = CInt(PlotTemplates(103).ParagraphValues(0))
            InputKind = Val(PlotTemplates(122).ParagraphValues(0))
            ' _hypoValue reads the same template 69 as DeltaDesign, so the two start equal.
            _hypoValue = MathHelper.ParseValue(PlotTemplates(69).ParagraphValues(0))

            ResultCode = 0
            If ResultCode = 1 Then
                ResultCode = 0
            Else
                ResultCode = 2
            End If

            ExtraLabel = ValueFormatter.FormatValue(Significance, StringTable.GetString(118566))
            ' NumStages must be stored in _looks(0) before the SetupBoundary calls below, which
            ' receive it as an argument.
            _looks(0).NumStages = numStages

            ' Each boundary the design uses gets its own SetupBoundary call, and each call fills
            ' BE, BH, BFE or BFH of _looks(0) from its own block of templates. Designs 1 and 2 set
            ' only BE, design 3 adds BH, designs 4, 5, 7 and 8 add BFE, and designs 6 and 9 set
            ' all four. The second and third arguments are 1,0 for BE, 1,1 for BH, 2,2 for BFE and
            ' 2,3 for BFH. Mode is tested right after.
            Select Case _looks(0).GSDesign
                Case 1
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                Case 2
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                Case 3
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 1, 1, PlotTemplates(55), PlotTemplates(56), PlotTemplates(57), PlotTemplates(202), PlotTemplates(70), PlotTemplates(59), PlotTemplates(0), PlotTemplates(0), PlotTemplates(317), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BH, Sequence, Mode)
                Case 4
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                Case 5
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                Case 6
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(316), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 1, 1, PlotTemplates(55), PlotTemplates(56), PlotTemplates(57), PlotTemplates(202), PlotTemplates(70), PlotTemplates(59), PlotTemplates(0), PlotTemplates(0), PlotTemplates(317), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BH, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 3, PlotTemplates(96), PlotTemplates(97), PlotTemplates(98), PlotTemplates(204), PlotTemplates(71), PlotTemplates(61), PlotTemplates(100), PlotTemplates(101), PlotTemplates(319), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFH, Sequence, Mode)
                Case 7
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                Case 8
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                Case 9
                    BoundsSolver.SetupBoundary([Variant], 1, 0, PlotTemplates(85), PlotTemplates(86), PlotTemplates(87), PlotTemplates(201), PlotTemplates(70), PlotTemplates(58), PlotTemplates(0), PlotTemplates(0), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 1, 1, PlotTemplates(55), PlotTemplates(56), PlotTemplates(57), PlotTemplates(202), PlotTemplates(70), PlotTemplates(59), PlotTemplates(0), PlotTemplates(0), PlotTemplates(319), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BH, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 2, PlotTemplates(88), PlotTemplates(89), PlotTemplates(90), PlotTemplates(203), PlotTemplates(71), PlotTemplates(60), PlotTemplates(102), PlotTemplates(101), PlotTemplates(318), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFE, Sequence, Mode)
                    BoundsSolver.SetupBoundary([Variant], 2, 3, PlotTemplates(96), PlotTemplates(97), PlotTemplates(98), PlotTemplates(204), PlotTemplates(71), PlotTemplates(61), PlotTemplates(100), PlotTemplates(101), PlotTemplates(319), _looks(0).AlternativeHypo, _looks(0).NumStages, _looks(0).BFH, Sequence, Mode)
            End Select

            ' A non-empty Mode after setup skips the whole computation. The empty Then branch
            ' falls through to L4, which shows Mode in a message box, so the work below runs only
            ' while Mode is empty.
            If Mode > "" Then
            Else
                ' BE's function id comes straight from template 85. FuncParm is reset to 0, and
                ' only ids 0 and 6 take a parameter, from templates 86 and 87 respectively.
                _looks(0).BE.FuncID = CInt(PlotTemplates(85).ParagraphValues(0))
                _looks(0).BE.FuncParm = 0
                Select Case _looks(0).BE.FuncID
                    Case 0
                        _looks(0).BE.FuncParm = MathHelper.ParseValue(PlotTemplates(86).ParagraphValues(0))
                    Case 6
                        _looks(0).BE.FuncParm = MathHelper.ParseValue(PlotTemplates(87).ParagraphValues(0))
                End Select
                ' The display name is chosen by id. Ids 0 and 6 place FuncParm between two
                ' string-table pieces, so FuncParm 2.5 puts "2.5" in the middle. Id 7, and any id
                ' outside 0 to 7, leaves Name unchanged.
                Select Case _looks(0).BE.FuncID
                    Case 3
                        _looks(0).BE.Name = StringTable.GetString(1308071)
                    Case 4
                        _looks(0).BE.Name = StringTable.GetString(1308096)
                    Case 5
                        _looks(0).BE.Name = StringTable.GetString(1308131)
                    Case 6
                        _looks(0).BE.Name = StringTable.GetString(1308162) & _looks(0).BE.FuncParm.ToString() & StringTable.GetString(36888)
                    Case 0
                        _looks(0).BE.Name = StringTable.GetString(1308189) & _looks(0).BE.FuncParm.ToString() & StringTable.GetString(36888)
                    Case 1
                        _looks(0).BE.Name = StringTable.GetString(1308236)
                    Case 2
                        _looks(0).BE.Name = StringTable.GetString(1308281)
                    Case 7
                End Select

                On Error GoTo L3
                On Error GoTo 0
                ' The wait cursor set here is restored at both exits, L2 and L4, so any new exit
                ' path must reset it too.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ReportSettings.RulerCounter = 0
                seed = 0
                ' The seed is fixed at 0 rather than taken from the clock or the templates.
                RandomSource.SetSeed(seed)
                ResetOutput()
                ' ReDim without Preserve discards any captions left from an earlier run, leaving
                ' 96 empty slots.
                ReDim Captions(95)
                ' Reference and Sheet are trimmed once here because they are passed unchanged to
                ' SetupBreaks for every stage.
                Reference = Trim(CStr(PlotTemplates(7).ParagraphValues(0)))
                Sheet = Trim(CStr(PlotTemplates(8).ParagraphValues(0)))
                NoteWriter.AppendText(_panel.RichTextBox_Notes, ReportSettings.MessageTexts(65))
                ' The notes message is appended before the document is reset and retitled, so it
                ' is not tied to the new report.
                ReportPrinter.ResetDocument(_report)
                _report.Ptt.Title = StringTable.GetString(1319419)

                ' k0 is parsed as a number and then rounded by CInt, with ties to even, so 2.5
                ' gives 2.
                _looks(0).k0 = CInt(MathHelper.ParseValue(PlotTemplates(119).ParagraphValues(0)))
                ' _baseline (template 70) becomes TestAlpha and Boundary (template 71) becomes
                ' TestBeta. The SetupBoundary calls above receive the same templates, 70 for BE
                ' and BH and 71 for BFE and BFH. The Hold copies are what the clone-back loops
                ' restore later.
                _baseline = MathHelper.ParseValue(PlotTemplates(70).ParagraphValues(0))
                Boundary = MathHelper.ParseValue(PlotTemplates(71).ParagraphValues(0))
                _looks(0).TestAlpha = _baseline
                _looks(0).TestAlphaHold = _baseline
                _looks(0).TestBeta = Boundary
                _looks(0).TestBetaHold = Boundary

                ' Every per-stage array covers 0 to numStages. Index 0 holds the entered value and
                ' index numStages the final stage, so a design with 4 stages gives five slots in
                ' each array.
                ReDim _looks(0).Sig1K(numStages)
                ReDim _looks(0).Sig2K(numStages)
                ReDim _looks(0).Sig1Stg(numStages)
                ReDim _looks(0).Sig2Stg(numStages)
                ReDim _looks(0).Sig1KIn(numStages)
                ReDim _looks(0).Sig2KIn(numStages)
                ReDim _looks(0).Sig1StgIn(numStages)
                ReDim _looks(0).Sig2StgIn(numStages)
                ReDim _looks(0).N1(numStages)
                ReDim _looks(0).N2(numStages)
                ReDim _looks(0).N1In(numStages)
                ReDim _looks(0).N2In(numStages)

                ' Sample sizes are taken as magnitudes, so an entry of -40 is used as 40. The
                ' final-stage sizes start equal to the entered ones.
                _looks(0).N1(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(116).ParagraphValues(0)))
                _looks(0).N2(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(117).ParagraphValues(0)))
                _looks(0).N1(numStages) = _looks(0).N1(0)
                _looks(0).N2(numStages) = _looks(0).N2(0)
                ' _meanResults sigmas are reset before slot 0 is written. Both the look record and
                ' _meanResults then start from the same two absolute standard deviations.
                _meanResults.ResetSigmas()
                _looks(0).Sig1K(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(114).ParagraphValues(0)))
                _looks(0).Sig2K(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(115).ParagraphValues(0)))
                _meanResults.Sigma1(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(114).ParagraphValues(0)))
                _meanResults.Sigma2(0) = Math.Abs(MathHelper.ParseValue(PlotTemplates(115).ParagraphValues(0)))

                ' ReDim sets every proportion to zero before one of the branches below fills them.
                ReDim _looks(0).InfoVal(numStages)
                ReDim _looks(0).InfoPropsAct(numStages)
                ' Mode 0 spaces the looks evenly and pins the last one to exactly 1. The /
                ' operator is floating-point division, so numStages 4 gives 0.25, 0.5, 0.75 and 1
                ' rather than zeros.
                Select Case PlotTemplates(6).ParagraphValues(0)
                    Case 0
                        For loopIndex = 1 To numStages - 1
                            _looks(0).InfoPropsAct(loopIndex) = loopIndex / numStages
                        Next loopIndex
                        _looks(0).InfoPropsAct(numStages) = 1
                    Case 1
                        ' Custom proportions come from the text in template 5. parseError starts
                        ' at 0, and each of the codes 1, 2 and 3 selects its own message before
                        ' jumping to L4, so any other code lets the run continue.
                        parseError = 0
                        StringSplitter.ParseInfoProportions(numStages, Trim(CStr(PlotTemplates(5).ParagraphValues(0))), _looks(0).InfoPropsAct, parseError)
                        If parseError = 1 Then
                            Mode = StringTable.GetString(1319506)
                            GoTo L4
                        End If
                        If parseError = 2 Then
                            Mode = StringTable.GetString(1319607)
                            GoTo L4
                        End If
                        If parseError = 3 Then
                            Mode = StringTable.GetString(1319688)
                            GoTo L4
                        End If
                End Select

                ' These loop counters are not declared in this method, so their current values
                ' stay visible to other members of the class, including the parameterless
                ' RunAnalysis. Each stage re-reads its variables and breaks before running its
                ' analyses.
                For CurrentIndex = 1 To _looks(0).NumStages
                    SampleCount = CellWriter.GetRowCount()
                    ' SampleCount is clamped to at least 1, so a source reporting 0 rows is
                    ' treated as one row.
                    If SampleCount < 1 Then
                        SampleCount = 1
                    End If
                    ' Template 63 supplies the variable list, which fills [Step] and Factors.
                    ' [Step] must be positive, otherwise the run stops at L4 with a message.
                    CellWriter.ReadVariables(PlotTemplates(63).ParagraphValues(0), 0, 0, [Step], Factors)
                    ' Precision is read as a single value and turned back into a spec string.
                    ' ReadVariables must then report exactly one variable, otherwise the run stops
                    ' with a message.
                    Precision = SpecParser.ReadFirstValue(1, PlotTemplates(121).ParagraphValues(0))
                    varSpec = Precision.ToString()
                    varCount = 1
                    CellWriter.ReadVariables(varSpec, 0, 0, varCount, _factorsOne)
                    If varCount <> 1 Then
                        Mode = StringTable.GetString(1319793)
                        GoTo L4
                    End If
                    If [Step] <= 0 Then
                        Mode = StringTable.GetString(1319876)
                        GoTo L4
                    End If
                    CellWriter.ReadVariables(PlotTemplates(126).ParagraphValues(0), 0, 0, Total, Effects)
                    ' At most five break variables are used, matching the 0 to 5 size of _factors.
                    ' Total 7 gives MaxBreaks 5, and Total 2 gives 2.
                    _breakParams.MaxBreaks = MathHelper.MinInt(5, Total)
                    For Factor1Index = 1 To _breakParams.MaxBreaks
                        _factors(Factor1Index).Varin = SpecParser.ReadFirstValue(0, Effects(Factor1Index).Var.VarNo.ToString())
                    Next Factor1Index
                    ' SetupBreaks receives Reference, Sheet and the selected break variables. The
                    ' NumBreaks it leaves in _breakParams bounds the pair loops below.
                    ColumnWriter.SetupBreaks(Reference, Sheet, _breakParams, _factors, _grid, False, False, 0)
                    ReportSettings.PageLayout.OutputWidth = 100
                    ProgressReporter.DoEvents()
                    ' For each of the [Step] entries, every unordered pair of groups is analysed
                    ' once, and the first code is always below the second. Example: NumBreaks 3
                    ' gives pairs (1,2), (1,3) and (2,3), so [Step] 2 means six RunAnalysis calls
                    ' per stage; fewer than two breaks gives none.
                    For Factor1Index = 1 To [Step]
                        For _groupOneCode = 1 To _breakParams.NumBreaks
                            For _groupTwoCode = _groupOneCode + 1 To _breakParams.NumBreaks
                                RunAnalysis()
                            Next _groupTwoCode
                        Next _groupOneCode
                    Next Factor1Index
                Next CurrentIndex

                ' _sampleCount keeps the planned stage count, which fixes the size of every Crit
                ' table below. NumStagesData, read after PrepareStages, becomes Columns, the upper
                ' index of every _stageIndex loop that follows.
                _sampleCount = _looks(0).NumStages
                PrepareStages()
                _actualStages = _looks(0).NumStagesData
                Columns = _actualStages
                ComputeStageValues()
                ' When NumStagesData equals the planned count, the final stage is left out of the
                ' check because its proportion may legitimately be 1. Otherwise every stage up to
                ' NumStagesData is checked. Example: 4 planned and 4 with data checks stages 1 to
                ' 3; 2 with data checks stages 1 and 2.
                If _looks(0).NumStagesData = _looks(0).NumStages Then
                    lastStage = _looks(0).NumStagesData - 1
                Else
                    lastStage = _looks(0).NumStagesData
                End If
                For loopIndex = 1 To lastStage
                    ' A proportion of 1 or more at a checked stage stops the run with a message
                    ' that names the stage and the planned stage count.
                    If _looks(loopIndex).InfoPropsAct(loopIndex) >= 1 Then
                        Mode = StringTable.GetString(1319951) & loopIndex.ToString() & StringTable.GetString(1320032) & _looks(0).NumStages.ToString() & StringTable.GetString(1320284)
                        GoTo L4
                    End If
                Next loopIndex
                ' Stage information is computed for every planned stage, pairing the design record
                ' _looks(0) with each stage record. This runs only after the proportions have
                ' passed the check.
                For loopIndex = 1 To _looks(0).NumStages
                    CalculateStageInfo(_looks(0), _looks(loopIndex))
                Next loopIndex

                ' Each look from 0 to Columns gets NominalLevel and LoBndZ arrays sized 0 to its
                ' own NumStages for all four boundary records. The per-design loops below then
                ' write within those bounds.
                For _stageIndex = 0 To Columns
                    ReDim _looks(_stageIndex).BE.NominalLevel(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BE.LoBndZ(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BH.NominalLevel(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BH.LoBndZ(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BFE.NominalLevel(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BFE.LoBndZ(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BFH.NominalLevel(_looks(_stageIndex).NumStages)
                    ReDim _looks(_stageIndex).BFH.LoBndZ(_looks(_stageIndex).NumStages)
                Next _stageIndex

                ' Each design builds Crit tables from _looks, solves them with BoundsSolver, and
                ' writes the solved z bounds and nominal levels back into the boundary records.
                ' Designs 1, 2, 4 and 7 pass 1.0 to the table builders, and designs 3, 5, 6, 8 and
                ' 9 pass 2.0.
                Select Case _looks(0).GSDesign
                    Case 1
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        ' BuildCritTable is used in both directions: first from _looks into Crit1,
                        ' then, after solving, from Crit1 back into _looks. That is why the loop
                        ' below reads the solved Del(1) bounds from _looks itself.
                        BuildCritTable(_sampleCount + 1, 1.0, _looks, Crit1)
                        BoundsSolver.SolveCritTable(Crit1, _panel)
                        BuildCritTable(_sampleCount + 1, 1.0, Crit1, _looks)
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                ' Design 1 fills only BE, storing both effective bounds of the
                                ' first delta and its nominal alpha for stages 1 onward.
                                _looks(_stageIndex).BE.LoBndZ(stage) = _looks(_stageIndex).Del(1).EffBndLow(stage)
                                _looks(_stageIndex).BE.HiBndZ(stage) = _looks(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BE.NominalLevel(stage) = _looks(_stageIndex).Del(1).AlphaNom(stage)
                            Next stage
                        Next _stageIndex
                    Case 2
                        Dim Crit2(_sampleCount + 1) As Boundaries.LookType
                        BuildCritTable(_sampleCount + 1, 1.0, _looks, Crit2)
                        BoundsSolver.SolveCritTable(Crit2, _panel)
                        BuildCritTable(_sampleCount + 1, 1.0, Crit2, _looks)
                        For _stageIndex = 0 To Columns
                            ' Design 2 starts at stage 0 and stores half of AlphaNom, so 0.02
                            ' becomes 0.01. BH gets the same lower bound as BE, and CopyBounds is
                            ' given BE as both source and target.
                            For stage = 0 To _looks(_stageIndex).NumStages
                                _looks(_stageIndex).BE.LoBndZ(stage) = _looks(_stageIndex).Del(1).EffBndLow(stage)
                                _looks(_stageIndex).BH.LoBndZ(stage) = _looks(_stageIndex).Del(1).EffBndLow(stage)
                                _looks(_stageIndex).BE.HiBndZ(stage) = _looks(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BE.NominalLevel(stage) = _looks(_stageIndex).Del(1).AlphaNom(stage) / 2
                                BoundsSolver.CopyBounds(stage, _looks(_stageIndex).BE, _looks(_stageIndex).BE)
                            Next stage
                        Next _stageIndex
                    Case 3
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit5(_sampleCount + 1) As Boundaries.LookType
                        ' The efficacy and harm tables are solved independently here, whereas
                        ' designs 4 to 9 use the paired solvers.
                        BuildEfficacyTable(_sampleCount + 1, 2.0, _looks, Crit1)
                        BuildHarmTable(_sampleCount + 1, 2.0, _looks, Crit5)
                        BoundsSolver.SolveCritTable(Crit1, _panel)
                        BoundsSolver.SolveCritTable(Crit5, _panel)
                        ' Replacing each _looks entry with a clone of Crit1 carries over all
                        ' solved fields. The Hold fields then restore AlternativeHypo, TestAlpha
                        ' and TestBeta, and Sides is forced to 2. The loop covers 0 to
                        ' _sampleCount+1, the full size both arrays share.
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 2
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                ' TestDirection picks the side: with 1, BE takes the upper bound
                                ' and BH the lower one, and with 0 the roles swap. With [Variant]
                                ' 0 the opposite-side bound is the negated solved bound, so 2.4
                                ' becomes -2.4; otherwise it is stored as solved. Any other
                                ' TestDirection leaves the bounds untouched and sets only the
                                ' nominal levels.
                                Select Case _looks(_stageIndex).BE.TestDirection
                                    Case 1
                                        _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        If [Variant] = 0 Then
                                            _looks(_stageIndex).BH.LoBndZ(stage) = -Crit5(_stageIndex).Del(1).EffBndUp(stage)
                                        Else
                                            _looks(_stageIndex).BH.LoBndZ(stage) = Crit5(_stageIndex).Del(1).EffBndUp(stage)
                                        End If
                                        BoundsSolver.CopyUpperBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BH)
                                        ' In every MergeBounds call in this method, the record
                                        ' given upper bounds comes first and the record given
                                        ' lower bounds second. The third argument receives the
                                        ' merged result. Here BE holds the upper side, so it
                                        ' leads.
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BE, _looks(_stageIndex).BH, _looks(_stageIndex).BE)
                                    Case 0
                                        If [Variant] = 0 Then
                                            _looks(_stageIndex).BE.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        Else
                                            _looks(_stageIndex).BE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        End If
                                        _looks(_stageIndex).BH.HiBndZ(stage) = Crit5(_stageIndex).Del(1).EffBndUp(stage)
                                        BoundsSolver.CopyLowerBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BH)
                                        ' With TestDirection 0, BH holds the upper bound, so it is
                                        ' passed first.
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BH, _looks(_stageIndex).BE, _looks(_stageIndex).BE)
                                End Select
                                _looks(_stageIndex).BE.NominalLevel(stage) = Crit1(_stageIndex).Del(1).AlphaNom(stage)
                                _looks(_stageIndex).BH.NominalLevel(stage) = Crit5(_stageIndex).Del(1).AlphaNom(stage)
                            Next stage
                        Next _stageIndex
                    Case 4
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit2(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 1.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 1.0, _looks, Crit2)
                        ' Positions gets entries 0 to NumStages, all zero, before the first solve.
                        ' The paired solver receives the same array on every call.
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' The tables built by BuildEfficacyTable and BuildFutilityTable are solved
                        ' together. The first argument is 1 for this pair, and 2 for the harm pair
                        ' in designs 6 and 9.
                        BoundsSolver.SolveCritPair(1, Crit1, Crit2, Positions, _panel)
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 1
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                Select Case _looks(_stageIndex).BE.TestDirection
                                    Case 1
                                        _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyUpperBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit2(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        ' Nominal levels are standard normal tail probabilities at
                                        ' the stored z. An upper bound uses 1 - NormalCdf(z), so z
                                        ' = 1.96 gives about 0.025. A futility bound of 0.5 gives
                                        ' 1 - 0.691 = 0.309.
                                        _looks(_stageIndex).BE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BE.HiBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.LoBndZ(stage))
                                    Case 0
                                        ' With TestDirection 0 the solved bounds are negated and
                                        ' the lower tail is used. EffBndUp 2.0 becomes BE.LoBndZ
                                        ' -2.0, with nominal level NormalCdf(-2.0), about 0.023.
                                        _looks(_stageIndex).BE.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyLowerBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit2(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BE.LoBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.HiBndZ(stage))
                                End Select
                            Next stage
                        Next _stageIndex
                    Case 5
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit5(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 2.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 2.0, _looks, Crit5)
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' When KeepOverlapped is 0, the solve is repeated while the first delta's
                        ' lower bound stays negative at successive interim ranks. Each negative
                        ' rank increments Positions for that look and re-solves, and the first
                        ' non-negative rank ends the walk. Example: rank 1 and then rank 2
                        ' negative after successive solves, with rank 3 not, leaves Positions at 2
                        ' after three solves. The final rank is never examined.
                        If Crit5(0).BFE.KeepOverlapped = 0 Then
                            BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                            For _stageIndex = 0 To Columns
                                For Rank = 1 To _looks(0).NumStages - 1
                                    If Crit1(_stageIndex).Del(1).EffBndLow(Rank) < 0 Then
                                        Positions(_stageIndex) += 1
                                        BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                                    Else
                                        Exit For
                                    End If
                                Next Rank
                            Next _stageIndex
                        Else
                            ' With KeepOverlapped nonzero, a single solve is kept whatever sign
                            ' the lower bounds have.
                            BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                        End If
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 2
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                ' Design 5 stores a symmetric set in which BH and BFH are the
                                ' negatives of the BE and BFE bounds. EffBndUp 2.8 and EffBndLow
                                ' 0.4 give BE.HiBndZ 2.8, BFE.LoBndZ 0.4, BH.LoBndZ -2.8 and
                                ' BFH.HiBndZ -0.4. TestDirection is not consulted here.
                                _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                _looks(_stageIndex).BH.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BFH.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                BoundsSolver.CopyBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                BoundsSolver.CopyBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BFE)
                                _looks(_stageIndex).BE.NominalLevel(stage) = Crit1(_stageIndex).Del(1).AlphaNom(stage)
                                ' BE takes the solver's AlphaNom, while BFE's level is the upper
                                ' tail above its own lower bound.
                                _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(Crit1(_stageIndex).Del(1).EffBndLow(stage))
                            Next stage
                        Next _stageIndex
                    Case 6
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit5(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit3(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit7(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 2.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 2.0, _looks, Crit5)
                        BuildHarmTable(_sampleCount + 1, 2.0, _looks, Crit3)
                        BuildFutilityHarmTable(_sampleCount + 1, 2.0, _looks, Crit7)
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' Overlap walk for four boundaries, in which both pairs are re-solved
                        ' together after each increment. The walk continues only while neither
                        ' lower bound has a magnitude of exactly 10 and the efficacy lower bound
                        ' lies beyond the negated harm lower bound.
                        If Crit5(0).BFE.KeepOverlapped = 0 Then
                            BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                            BoundsSolver.SolveCritPair(2, Crit3, Crit7, Positions, _panel)
                            For _stageIndex = 0 To Columns
                                For Rank = 1 To _looks(0).NumStages - 1
                                    Select Case _looks(_stageIndex).BE.TestDirection
                                        Case 1
                                            ' Direction 1 example: a Crit1 lower bound of -0.8
                                            ' with a Crit3 lower bound of 0.5 gives -0.8 < -0.5,
                                            ' so Positions grows and both pairs are re-solved. A
                                            ' Crit1 lower bound of -0.3 fails the test and ends
                                            ' the walk for this look.
                                            If Math.Abs(Crit1(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Math.Abs(Crit3(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Crit1(_stageIndex).Del(1).EffBndLow(Rank) < -Crit3(_stageIndex).Del(1).EffBndLow(Rank) Then
                                                Positions(_stageIndex) += 1
                                                BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                                                BoundsSolver.SolveCritPair(2, Crit3, Crit7, Positions, _panel)
                                            Else
                                                Exit For
                                            End If
                                        Case 0
                                            ' Direction 0 mirrors the test: the negated Crit1
                                            ' lower bound must exceed the Crit3 lower bound, as
                                            ' with -0.8 and 0.5, since 0.8 > 0.5. A TestDirection
                                            ' other than 0 or 1 matches neither case, so the rank
                                            ' loop runs through without re-solving.
                                            If Math.Abs(Crit1(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Math.Abs(Crit3(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And -Crit1(_stageIndex).Del(1).EffBndLow(Rank) > Crit3(_stageIndex).Del(1).EffBndLow(Rank) Then
                                                Positions(_stageIndex) += 1
                                                BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                                                BoundsSolver.SolveCritPair(2, Crit3, Crit7, Positions, _panel)
                                            Else
                                                Exit For
                                            End If
                                    End Select
                                Next Rank
                            Next _stageIndex
                        Else
                            BoundsSolver.SolveCritPair(1, Crit1, Crit5, Positions, _panel)
                            BoundsSolver.SolveCritPair(2, Crit3, Crit7, Positions, _panel)
                        End If
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            ' This is the same clone-back as in design 3, except that Sides is set
                            ' to 1.
                            _looks(stage).Sides = 1
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                Select Case _looks(_stageIndex).BE.TestDirection
                                    Case 1
                                        ' Direction 1: BE and BFE come from Crit1, and BH and BFH
                                        ' are negated from Crit3. The copied bound details come
                                        ' from the table matching each record. The levels use the
                                        ' upper tail for BE and BFE and the lower tail for BH and
                                        ' BFH.
                                        _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        _looks(_stageIndex).BH.LoBndZ(stage) = -Crit3(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFH.HiBndZ(stage) = -Crit3(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyUpperBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit3(_stageIndex).BE, _looks(_stageIndex).BH)
                                        BoundsSolver.CopyUpperBounds(stage, Crit7(_stageIndex).BE, _looks(_stageIndex).BFH)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BE, _looks(_stageIndex).BH, _looks(_stageIndex).BE)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BFH, _looks(_stageIndex).BFE, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BE.HiBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.LoBndZ(stage))
                                        _looks(_stageIndex).BH.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BH.LoBndZ(stage))
                                        _looks(_stageIndex).BFH.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFH.HiBndZ(stage))
                                    Case 0
                                        ' Direction 0 flips every sign and tail relative to
                                        ' direction 1. BE and BFE become negatives of Crit1, BH
                                        ' and BFH take Crit3 as solved, and the levels use the
                                        ' lower tail for BE and BFE and the upper tail for BH and
                                        ' BFH.
                                        _looks(_stageIndex).BE.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        _looks(_stageIndex).BH.HiBndZ(stage) = Crit3(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFH.LoBndZ(stage) = Crit3(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyLowerBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit3(_stageIndex).BE, _looks(_stageIndex).BH)
                                        BoundsSolver.CopyLowerBounds(stage, Crit7(_stageIndex).BE, _looks(_stageIndex).BFH)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BH, _looks(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BFE, _looks(_stageIndex).BFH, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BE.LoBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.HiBndZ(stage))
                                        _looks(_stageIndex).BH.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BH.HiBndZ(stage))
                                        _looks(_stageIndex).BFH.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFH.LoBndZ(stage))
                                End Select
                            Next stage
                        Next _stageIndex
                    Case 7
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit2(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 1.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 1.0, _looks, Crit2)
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' Design 7 matches design 4 except that the pair is solved with
                        ' SolveCritPairBeta.
                        BoundsSolver.SolveCritPairBeta(1, Crit1, Crit2, Positions, _panel)
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 1
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                Select Case _looks(_stageIndex).BE.TestDirection
                                    Case 1
                                        _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyUpperBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit2(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BE.HiBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.LoBndZ(stage))
                                    Case 0
                                        _looks(_stageIndex).BE.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyLowerBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit2(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BE.LoBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.HiBndZ(stage))
                                End Select
                            Next stage
                        Next _stageIndex
                    Case 8
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit2(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 2.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 2.0, _looks, Crit2)
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' Design 8 repeats design 5's overlap walk, with SolveCritPairBeta doing
                        ' the solving.
                        If Crit2(0).BFE.KeepOverlapped = 0 Then
                            BoundsSolver.SolveCritPairBeta(1, Crit1, Crit2, Positions, _panel)
                            For _stageIndex = 0 To Columns
                                For Rank = 1 To _looks(0).NumStages - 1
                                    If Crit1(_stageIndex).Del(1).EffBndLow(Rank) < 0 Then
                                        Positions(_stageIndex) += 1
                                        BoundsSolver.SolveCritPairBeta(1, Crit1, Crit2, Positions, _panel)
                                    Else
                                        Exit For
                                    End If
                                Next Rank
                            Next _stageIndex
                        Else
                            BoundsSolver.SolveCritPairBeta(1, Crit1, Crit2, Positions, _panel)
                        End If
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 2
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                _looks(_stageIndex).BH.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                _looks(_stageIndex).BFH.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                BoundsSolver.CopyBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                BoundsSolver.CopyBounds(stage, Crit2(_stageIndex).BE, _looks(_stageIndex).BFE)
                                _looks(_stageIndex).BE.NominalLevel(stage) = Crit1(_stageIndex).Del(1).AlphaNom(stage)
                                ' Unlike design 5, the futility level uses the magnitude of the
                                ' lower bound. Both -0.4 and 0.4 give 1 - NormalCdf(0.4), about
                                ' 0.345.
                                _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(Math.Abs(Crit1(_stageIndex).Del(1).EffBndLow(stage)))
                            Next stage
                        Next _stageIndex
                    Case 9
                        Dim Crit1(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit5(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit3(_sampleCount + 1) As Boundaries.LookType
                        Dim Crit7(_sampleCount + 1) As Boundaries.LookType
                        BuildEfficacyTable(_sampleCount + 1, 2.0, _looks, Crit1)
                        BuildFutilityTable(_sampleCount + 1, 2.0, _looks, Crit5)
                        BuildHarmTable(_sampleCount + 1, 2.0, _looks, Crit3)
                        BuildFutilityHarmTable(_sampleCount + 1, 2.0, _looks, Crit7)
                        ReDim Positions(_looks(0).NumStages)
                        For Rank = 0 To _looks(0).NumStages
                            Positions(Rank) = 0
                        Next Rank
                        ' Design 9 is design 6 with SolveCritPairBeta for both pairs; the overlap
                        ' test and the storage of the four boundaries are unchanged.
                        If Crit5(0).BFE.KeepOverlapped = 0 Then
                            BoundsSolver.SolveCritPairBeta(1, Crit1, Crit5, Positions, _panel)
                            BoundsSolver.SolveCritPairBeta(2, Crit3, Crit7, Positions, _panel)
                            For _stageIndex = 0 To Columns
                                For Rank = 1 To _looks(0).NumStages - 1
                                    Select Case _looks(_stageIndex).BE.TestDirection
                                        Case 1
                                            If Math.Abs(Crit1(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Math.Abs(Crit3(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Crit1(_stageIndex).Del(1).EffBndLow(Rank) < -Crit3(_stageIndex).Del(1).EffBndLow(Rank) Then
                                                Positions(_stageIndex) += 1
                                                BoundsSolver.SolveCritPairBeta(1, Crit1, Crit5, Positions, _panel)
                                                BoundsSolver.SolveCritPairBeta(2, Crit3, Crit7, Positions, _panel)
                                            Else
                                                Exit For
                                            End If
                                        Case 0
                                            If Math.Abs(Crit1(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And Math.Abs(Crit3(_stageIndex).Del(1).EffBndLow(Rank)) <> 10 And -Crit1(_stageIndex).Del(1).EffBndLow(Rank) > Crit3(_stageIndex).Del(1).EffBndLow(Rank) Then
                                                Positions(_stageIndex) += 1
                                                BoundsSolver.SolveCritPairBeta(1, Crit1, Crit5, Positions, _panel)
                                                BoundsSolver.SolveCritPairBeta(2, Crit3, Crit7, Positions, _panel)
                                            Else
                                                Exit For
                                            End If
                                    End Select
                                Next Rank
                            Next _stageIndex
                        Else
                            BoundsSolver.SolveCritPairBeta(1, Crit1, Crit5, Positions, _panel)
                            BoundsSolver.SolveCritPairBeta(2, Crit3, Crit7, Positions, _panel)
                        End If
                        For stage = 0 To _sampleCount + 1
                            _looks(stage) = CType(Crit1(stage).Clone(), Boundaries.LookType)
                            _looks(stage).AlternativeHypo = _looks(stage).AlternativeHypoHold
                            _looks(stage).TestAlpha = _looks(stage).TestAlphaHold
                            _looks(stage).TestBeta = _looks(stage).TestBetaHold
                            _looks(stage).Sides = 1
                        Next stage
                        For _stageIndex = 0 To Columns
                            For stage = 1 To _looks(_stageIndex).NumStages
                                Select Case _looks(_stageIndex).BE.TestDirection
                                    Case 1
                                        _looks(_stageIndex).BE.HiBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.LoBndZ(stage) = Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        _looks(_stageIndex).BH.LoBndZ(stage) = -Crit3(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFH.HiBndZ(stage) = -Crit3(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyUpperBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        BoundsSolver.CopyLowerBounds(stage, Crit3(_stageIndex).BE, _looks(_stageIndex).BH)
                                        BoundsSolver.CopyUpperBounds(stage, Crit7(_stageIndex).BE, _looks(_stageIndex).BFH)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BE, _looks(_stageIndex).BH, _looks(_stageIndex).BE)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BFH, _looks(_stageIndex).BFE, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BE.HiBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.LoBndZ(stage))
                                        _looks(_stageIndex).BH.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BH.LoBndZ(stage))
                                        _looks(_stageIndex).BFH.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFH.HiBndZ(stage))
                                    Case 0
                                        _looks(_stageIndex).BE.LoBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFE.HiBndZ(stage) = -Crit1(_stageIndex).Del(1).EffBndLow(stage)
                                        _looks(_stageIndex).BH.HiBndZ(stage) = Crit3(_stageIndex).Del(1).EffBndUp(stage)
                                        _looks(_stageIndex).BFH.LoBndZ(stage) = Crit3(_stageIndex).Del(1).EffBndLow(stage)
                                        BoundsSolver.CopyLowerBounds(stage, Crit1(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit5(_stageIndex).BE, _looks(_stageIndex).BFE)
                                        BoundsSolver.CopyUpperBounds(stage, Crit3(_stageIndex).BE, _looks(_stageIndex).BH)
                                        BoundsSolver.CopyLowerBounds(stage, Crit7(_stageIndex).BE, _looks(_stageIndex).BFH)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BH, _looks(_stageIndex).BE, _looks(_stageIndex).BE)
                                        BoundsSolver.MergeBounds(stage, _looks(_stageIndex).BFE, _looks(_stageIndex).BFH, _looks(_stageIndex).BFE)
                                        _looks(_stageIndex).BE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BE.LoBndZ(stage))
                                        _looks(_stageIndex).BFE.NominalLevel(stage) = NormalDistribution.NormalCdf(_looks(_stageIndex).BFE.HiBndZ(stage))
                                        _looks(_stageIndex).BH.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BH.HiBndZ(stage))
                                        _looks(_stageIndex).BFH.NominalLevel(stage) = 1 - NormalDistribution.NormalCdf(_looks(_stageIndex).BFH.LoBndZ(stage))
                                End Select
                            Next stage
                        Next _stageIndex
                End Select

                ' StoreBoundaries and ApplyFinalStageCount run for every design. MirrorBoundaries
                ' runs only when _computeStage3 is nonzero and [Variant] is 0.
                StoreBoundaries()
                ApplyFinalStageCount()
                If _computeStage3 <> 0 Then
                    If [Variant] = 0 Then
                        MirrorBoundaries()
                    End If
                End If
                ' The report is built from the restored TestAlpha of the design record, after all
                ' boundaries have been stored.
                BuildReport(_looks(0).TestAlpha, CInt(_looks(0).TestAlpha))
                ' Both summary strings wrap a GroupSequentialData value in the same format pattern
                ' and closing piece from the string table.
                GroupSequentialData.AlphaStr = StringTable.GetString(37189) & ValueFormatter.FormatValue(GroupSequentialData.Alpha, StringTable.GetString(339757)) & StringTable.GetString(36888)
                GroupSequentialData.DecisionStr = StringTable.GetString(913420) & ValueFormatter.FormatValue(GroupSequentialData.AlphaAssumptions, StringTable.GetString(339757)) & StringTable.GetString(36888)
                ' The page counter advances by a fixed 65 before the settings report is written to
                ' the panel.
                ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.CurrentPage + 65
                _panel.WriteProcSettingsReport(1, _report)
' L2 is the shared exit: it refreshes the page display, restores the cursor and leaves before the
' code at L3 and L4 can run.
L2:
                ReportPrinter.RefreshPageDisplay(True)
                System.Windows.Forms.Cursor.Current = Cursors.Default
                Exit Sub
' The code at L3 restores the cursor, shows the fatal error and then resumes at L2, so the page
' display is still refreshed.
L3:
                System.Windows.Forms.Cursor.Current = Cursors.Default
                StringSplitter.ShowFatalError()
                Resume L2
            End If
' L4 is reached by every validation failure, and by a non-empty Mode from the setup calls, with
' Mode holding the message. It restores the cursor and shows Mode, but does not refresh the page
' display.
L4:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox(Mode, MsgBoxStyle.OkOnly)
        End Sub

    End Class
End Namespace
