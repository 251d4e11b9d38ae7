' Builds an analysis model from a template's numbered cell records and the panel they belong to,
' then runs the analysis and writes the chosen report sections. The method reads fixed record
' indices into the shared _model and class fields, and checks the response variable, predictors,
' group variable and data counts in turn. It then calls PrepareCoxData, BuildColumnLabels,
' SetTitle, RunSelection and the section writers in a fixed order. A failed check sets
' _model.ErrorMsg and jumps to L2, which shows that message. A runtime error jumps to L1 and then
' resumes at L0, which refreshes the page display.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class AnalysisState

    Friend Sub LoadModelFromPanel(ByRef iTemplateNumber As Integer, ByRef TemplateData() As ReportTypes.CellRecord, ByRef PanelObject As FENBEFEN.PanelFrm)
        ' This local is only filled with the response variable's number, name and label so that it
        ' can be formatted into _suffix.
        Dim targetFactor As Factors.FactorType
        Dim NewCmd As Object
        Dim S1 As String
        Dim S2 As String
        Dim J As Integer
        Dim K As Integer
        Dim x1 As Integer
        Dim x2 As Integer
        Dim x3 As Integer
        Dim x4 As Integer
        Dim x5 As Integer

        HeEntries = TemplateData
        ParentPanel = PanelObject
        ReportPrinter.InitializeRuler(Heterogeneity.TitleRuler)

        ' The array has two elements, indices 0 and 1. It is passed to ReserveSectionSlots once
        ' the report sections are written.
        _sectionLists = New ReportTypes.SectionListType(1) {}

        'Show the wait cursor.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ReportSettings.RulerCounter = 0

        ' ReDim without Preserve drops whatever Headers and Footnotes held before, leaving five
        ' empty slots (0 to 4) each.
        ReDim Headers(4)
        ReDim Footnotes(4)
        ' From here on, any runtime error goes to L1. That includes a bad record index and a
        ' failed conversion.
        On Error GoTo L1
        ValueTools.InitializeStrings(iTemplateNumber, Notes)

        _model.ModuleNumber = CInt(HeEntries(252).ParagraphValues(0))
        _model.ModuleName = CStr(HeEntries(253).ParagraphValues(0))
        _model.PowerAnalysis = 1

        'Load the group information
        _model.Groups = CInt(HeEntries(7).ParagraphValues(0))
        _model.CaseEntry = CInt(HeEntries(17).ParagraphValues(0))
        _model.CaseFieldNumber = CInt(HeEntries(20).ParagraphValues(0))
        _model.CaseQualifiers = CInt(HeEntries(3).ParagraphValues(0))

        _model.Model.Intercept = 0
        _model.Model.NoInt = 1

        ' Alpha is one more than the stored value, converted by CInt. For example, a stored 0
        ' gives Alpha 1.
        _model.Alpha = CInt(MathHelper.ReadDouble(HeEntries(212).ParagraphValues(0)) + 1.0)
        _model.TailType = CInt(MathHelper.ReadDouble(HeEntries(188).ParagraphValues(0)))

        'Get the equations information
        _model.EquationType = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(32).ParagraphValues(0)}, Nothing, Nothing, Nothing) + NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(29).ParagraphValues(0)}, Nothing, Nothing, Nothing)
        ' The Or here does not short-circuit, so both late-bound calls run. This check and the one
        ' below only ever assign EqualType. When neither is 1, it keeps its earlier value.
        If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(27).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Or NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(33).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Then
            _model.EqualType = 1
        End If
        ' This runs after the check above, so when records 34 or 35 give 1, EqualType ends as 2
        ' even if 27 or 33 also gave 1.
        If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(34).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Or NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(35).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Then
            _model.EqualType = 2
        End If

        'Get the Vary Parameters
        _model.ComputeNN = HeEntries(26).ParagraphValues(0) + HeEntries(27).ParagraphValues(0) + HeEntries(28).ParagraphValues(0) + HeEntries(29).ParagraphValues(0)
        ' ComputeNN adds up twelve records here (26–29, 32–37, 16, 48). Only whether the total is
        ' nonzero matters later.
        _model.ComputeNN = _model.ComputeNN + HeEntries(32).ParagraphValues(0) + HeEntries(33).ParagraphValues(0) + HeEntries(34).ParagraphValues(0) + HeEntries(35).ParagraphValues(0)
        _model.ComputeNN = _model.ComputeNN + HeEntries(36).ParagraphValues(0) + HeEntries(37).ParagraphValues(0) + HeEntries(16).ParagraphValues(0) + HeEntries(48).ParagraphValues(0)

        ' A positive record 50 brings in six more records (171–176). Record 173 also feeds
        ' EquationType. Record 175 can set EqualType to 1 only while it is still 0, but record 176
        ' sets it to 2 whatever it held.
        If HeEntries(50).ParagraphValues(0) > 0 Then
            _model.ComputeNN = _model.ComputeNN + HeEntries(171).ParagraphValues(0) + HeEntries(172).ParagraphValues(0) + HeEntries(173).ParagraphValues(0) + HeEntries(174).ParagraphValues(0)
            _model.ComputeNN = _model.ComputeNN + HeEntries(176).ParagraphValues(0) + HeEntries(175).ParagraphValues(0)
            _model.EquationType = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(173).ParagraphValues(0)}, Nothing, Nothing, Nothing) + _model.EquationType
            If _model.EqualType = 0 Then
                If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(175).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Then _model.EqualType = 1
            End If
            If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {HeEntries(176).ParagraphValues(0)}, Nothing, Nothing, Nothing) = 1 Then _model.EqualType = 2
        End If

        ' The sum becomes a 0/1 flag. A total of 3, or any other nonzero total, gives 1.
        If _model.ComputeNN <> 0 Then _model.ComputeNN = 1

        ' Examples are shown only when the accumulated EquationType is exactly 0.
        If _model.EquationType = 0 Then
            _model.ShowExamples = 1
        Else
            _model.ShowExamples = 0
        End If

        ' Codes 1 and 3 give Means 1, codes 2 and 4 give Means 2, and 1 and 2 also show group
        ' statistics. Any other code gives Means 0. That suppresses the summary and detail sheets
        ' and allows WriteModelTermsTable.
        Select Case HeEntries(211).ParagraphValues(0)
            Case 1
                _model.Means = 1
                _model.ShowGStats = 1
            Case 2
                _model.Means = 2
                _model.ShowGStats = 1
            Case 3
                _model.Means = 1
                _model.ShowGStats = 0
            Case 4
                _model.Means = 2
                _model.ShowGStats = 0
            Case Else
                _model.Means = 0
                _model.ShowGStats = 0
        End Select

        ' A record 15 of 1 gives IterationLimit 0, and any other value gives 2. The label loop
        ' below uses it to choose the text for zero-width entries.
        IterationLimit = CInt(HeEntries(15).ParagraphValues(0))
        If IterationLimit = 1 Then
            IterationLimit = 0
        Else
            IterationLimit = 2
        End If

        ' _labels gets indices 0 to 13. The loop fills only 1 to 13.
        Flag = 13
        ReDim _labels(Flag)
        For x1 = 1 To Flag
            ' Each slot takes its own three-character field from one string-table entry. Slot x1
            ' starts at character 3*(x1-1)+1, so slot 2 reads characters 4–6. Val turns the field
            ' into a record index, and a result of 0 leaves that label unset.
            K = CInt(Val(Mid(StringTable.GetString(949419), 1 + (x1 - 1) * 3, 3)))
            If K > 0 Then
                ' A width of 0 gets a fixed text label. Any other width w gets a decimal format
                ' built from w-1, so a width of 3 calls GetDecimalFormat(2, 20, True).
                OutputWidth = CInt(HeEntries(K).ParagraphValues(0))
                Select Case OutputWidth
                    Case 0
                        If IterationLimit = 2 Then
                            _labels(x1) = StringTable.GetString(180486)
                        Else
                            _labels(x1) = StringTable.GetString(949498)
                        End If
                    Case Else
                        _labels(x1) = IndexHelper.GetDecimalFormat(OutputWidth - 1, 20, True)
                End Select
            End If
        Next
        ' MaxSearch has to be read here because the two search values below are derived from it.
        MathHelper.ParseNumber(HeEntries(205).ParagraphValues(0), _model.MaxSearch, Precision)
        MathHelper.ParseNumber(HeEntries(209).ParagraphValues(0), _model.Guess, Precision)

        'Get the search information.
        _model.MinAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(_model.MaxSearch / 2.0))
        ' MinPower is formatted from 100*(1-MaxSearch). For example, MaxSearch 0.05 gives 95
        ' before formatting.
        _model.MinPower = ValueFormatter.FormatValue(100.0 * (1.0 - _model.MaxSearch), StringTable.GetString(118566))
        ' The iteration count is clamped. Values below 1, including a blank read as 0, become 10
        ' rather than 1, and values above 1000 become 1000.
        _model.MaxIterations = CInt(MathHelper.ReadDouble(HeEntries(210).ParagraphValues(0)))
        If _model.MaxIterations < 1 Then _model.MaxIterations = 10
        If _model.MaxIterations > 1000 Then _model.MaxIterations = 1000

        Level = CInt(HeEntries(14).ParagraphValues(0))

        ReDim FactorLevels(1)

        ' Record 9 supplies NumIVNew and ReferenceFactors. These become the first slots of Vars,
        ' with Fixed set to 1.
        CellWriter.ReadVariables(HeEntries(9).ParagraphValues(0), 0, 0, _model.NumIVNew, ReferenceFactors)

        PlotHeight = CInt(HeEntries(225).ParagraphValues(0))
        PlotWidth = CInt(HeEntries(226).ParagraphValues(0))

        ' A response variable number of 0 means none was given, and the run stops with a message.
        _targetVarNo = SpecParser.ReadFirstValue(0, HeEntries(13).ParagraphValues(0))
        If _targetVarNo = 0 Then
            _model.ErrorMsg = StringTable.GetString(949505)
            GoTo L2
        End If
        S1 = CStr(HeEntries(13).ParagraphValues(0))
        ' S2 is the response spec with a suffix appended, and it is the part added to the factor
        ' command. S1 stays bare and is appended to the model string later.
        S2 = CStr(HeEntries(13).ParagraphValues(0) & StringTable.GetString(949562))
        NewCmd = HeEntries(10).ParagraphValues(0)
        NewCmd = Trim(CStr(NewCmd))
        If ButtonMetrics.IsBlank(CStr(NewCmd)) Then NewCmd = ""
        ' There are three cases. An empty command becomes S2 alone. A command holding the
        ' interaction symbol gets the symbol, a separator and S2 added. Any other command gets
        ' only the separator and S2 added.
        If Len(NewCmd) < 1 Then
            NewCmd = S2
        ElseIf InStr(CStr(NewCmd), DataTypes.InteractionSymbol) > 0 Then
            NewCmd = NewCmd & DataTypes.InteractionSymbol & StringTable.GetString(50054) & S2
        Else
            NewCmd = NewCmd & StringTable.GetString(50054) & S2
        End If
        ' ParseFactors is given the plot dimensions and yields NumIVF and Factors. A total of zero
        ' predictors and factors aborts the run below.
        ModelBuilder2.ParseFactors(NewCmd, PlotHeight, PlotWidth, _model.NumIVF, Factors, False, "")
        _model.Model.NumXVars = _model.NumIVNew + _model.NumIVF
        If _model.Model.NumXVars = 0 Then
            _model.ErrorMsg = StringTable.GetString(831706)
            GoTo L2
        End If

        'Set up the vars array
        ReDim _model.Model.Vars(_model.Model.NumXVars + 4)

        'Load in the new Xvars
        J = 0
        ' J counts filled slots from 1 upward. Vars was sized NumXVars+4, which leaves room for
        ' the group, mean and SD slots appended after the loops.
        For x2 = 1 To _model.NumIVNew
            J = J + 1
            _model.Model.Vars(J) = CType(ReferenceFactors(x2).Clone(), Factors.FactorType)
            _model.Model.Vars(J).Fixed = 1
        Next
        'Load in the new Factors
        For x3 = 1 To _model.NumIVF
            J = J + 1
            _model.Model.Vars(J) = CType(Factors(x3).Clone(), Factors.FactorType)
            _model.Model.Vars(J).Fixed = 2
            ' Factors differ from the new predictors in three ways: Fixed is set to 2, the
            ' internal type is forced to TextOrNumeric, and each one goes through PrepareFactor.
            _model.Model.Vars(J).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            CellWriter.PrepareFactor(_model.Model.Vars(J))
        Next

        ' Record 4 names the group variable. A count of 0 aborts the run. A count above 1 is
        ' reduced to 1, so only Factors(1) is used.
        CellWriter.ReadVariables(HeEntries(4).ParagraphValues(0), 0, 0, Code, Factors)
        If Code > 1 Then
            Code = 1
        ElseIf Code = 0 Then
            _model.ErrorMsg = StringTable.GetString(949569)
            GoTo L2
        End If

        ' The group slot comes directly after all predictors and factors. With two new predictors
        ' and one factor, GroupIndex is 4.
        J = J + 1
        _model.Model.Vars(J) = CType(Factors(1).Clone(), Factors.FactorType)
        _model.Model.Vars(J).Fixed = 1
        _model.GroupIndex = J
        _model.GroupVarNo = Factors(1).Var.VarNo
        _model.GroupLabel = ColumnWriter.FormatFactor(Factors(1), Level, 0)

        targetFactor.Var.VarNo = _targetVarNo
        targetFactor.VarName = CellWriter.GetVariableName(0, 0, 0, _targetVarNo)
        targetFactor.VarLabel = CellWriter.GetVarLabel(_targetVarNo)
        _suffix = ColumnWriter.FormatFactor(targetFactor, Level, 0)

        _model.LowerLimit = 0
        _model.UpperLimit = 0
        ' Record 4 is read again here. When its count is nonzero, its first factor fills the mean
        ' slot, and records 5 and 6 supply the trimmed paneled limits.
        CellWriter.ReadVariables(HeEntries(4).ParagraphValues(0), 0, 0, Code, Factors)

        If Code > 0 Then
            J = J + 1
            _model.Model.Vars(J) = CType(Factors(1).Clone(), Factors.FactorType)
            _model.Model.Vars(J).Fixed = 1
            _model.MeanIndex = J
            _model.MeanVarNo = Factors(1).Var.VarNo
            _model.MeanLabel = ColumnWriter.FormatFactor(Factors(1), Level, 0)
            CellWriter.PrepareFactor(_model.Model.Vars(J))

            _model.PaneledMin = Trim(CStr(HeEntries(5).ParagraphValues(0)))
            _model.PaneledMax = Trim(CStr(HeEntries(6).ParagraphValues(0)))
        Else
            _model.MeanIndex = 0
            _model.MeanVarNo = 0
        End If
        ' Record 11 gives the SD variable, marked Fixed 4. When it is absent, both index fields
        ' are 0 and Epsilon is cleared.
        CellWriter.ReadVariables(HeEntries(11).ParagraphValues(0), 0, 0, Code, Factors)
        If Code > 0 Then
            J = J + 1
            _model.Model.Vars(J) = CType(Factors(1).Clone(), Factors.FactorType)
            _model.Model.Vars(J).Fixed = 4
            _model.SDIndex = J
            _model.SDVarNo = Factors(1).Var.VarNo
            _model.SDLabel = ColumnWriter.FormatFactor(Factors(1), Level, 0)
        Else
            _model.SDIndex = 0
            _model.SDVarNo = 0
            Epsilon = 0.0
        End If

        'Get the known values
        _model.VarCount = J
        ' Label slot 0 holds a fixed string-table label. Slots 1 to VarCount get each variable's
        ' formatted name. Columns ends as the largest VarNo among them.
        ReDim _model.Model.VLab(_model.VarCount)
        _model.Model.VLab(0) = StringTable.GetString(387269)
        ReDim ValueDefinitions(_model.VarCount)
        Columns = 0
        For x4 = 1 To _model.VarCount
            _model.Model.VLab(x4) = ColumnWriter.FormatFactor(_model.Model.Vars(x4), Level, 0)
            ValueDefinitions(x4) = CType(_model.Model.Vars(x4).Var.Clone(), DataTypes.ValueType)
            If Columns < _model.Model.Vars(x4).Var.VarNo Then Columns = _model.Model.Vars(x4).Var.VarNo
        Next

        ' Codes 0–3 map to orders 1–4, code 4 maps to 0 and code 5 maps to 5. Any other code
        ' leaves MaxOrder unchanged.
        Select Case HeEntries(110).ParagraphValues(0)
            Case 0 : _model.Model.MaxOrder = 1
            Case 1 : _model.Model.MaxOrder = 2
            Case 2 : _model.Model.MaxOrder = 3
            Case 3 : _model.Model.MaxOrder = 4
            Case 4 : _model.Model.MaxOrder = 0
            Case 5 : _model.Model.MaxOrder = 5
        End Select

        ' Orders 0 to 4 are built by BuildInModelString. Any other value takes the model text from
        ' record 148 and the order from record 128.
        Select Case _model.Model.MaxOrder
            Case 0 To 4
                'Load in the interactions
                BuildInModelString(_model.Model)
            Case Else
                _model.Model.InModel = CStr(HeEntries(148).ParagraphValues(0))
                _model.Model.MaxOrder = CInt(MathHelper.ReadDouble(HeEntries(128).ParagraphValues(0)))
        End Select

        'Fix the Model List
        _model.Model.InModel = UCase(_model.Model.InModel) & StringTable.GetString(433444) & UCase(S1)
        ' Two string-table tokens are both replaced with the same separator that joins the factor
        ' command, so the expanded model sees a single delimiter.
        _model.Model.InModel = ValueFormatter.ReplaceAll(_model.Model.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
        _model.Model.InModel = ValueFormatter.ReplaceAll(_model.Model.InModel, StringTable.GetString(327846), StringTable.GetString(50054))

        'Determine if the model has a possible error
        LogLinearModelHelpers.ExpandModelString(_model.Model)
        ' ExpandModelString reports problems through FormError instead of raising, so a nonempty
        ' FormError ends the run here.
        If Len(_model.Model.FormError) > 0 Then
            _model.ErrorMsg = _model.Model.FormError
            GoTo L2
        End If

        ' Decimals holds the GetCount result and is passed to every CountObservations call. Status
        ' ends as the largest count over all variables. If the best is 1, the run stops with a
        ' message.
        Decimals = CellWriter.GetCount()

        Status = 0
        For x5 = 1 To _model.VarCount
            Offset = CellWriter.CountObservations(_model.Model.Vars(x5).Var.VarNo, Decimals)
            If Offset > Status Then Status = Offset
        Next
        If Status < 2 Then
            _model.ErrorMsg = StringTable.GetString(940610)
            GoTo L2
        End If

        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(Heterogeneity)

        ' Top is 1 only when Means is 0 and record 197 or 198 is 1.
        If (_model.Means = 0) And ((HeEntries(197).ParagraphValues(0) = 1) Or (HeEntries(198).ParagraphValues(0) = 1)) Then
            Top = 1
        Else
            Top = 0
        End If

        InitializeRulers()
        ProgressReporter.DoEvents()
        NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(852774))

        ' PrepareCoxData and RunSelection signal failure through _model.ErrorMsg, so it is checked
        ' after each of them before continuing.
        PrepareCoxData()
        If Len(_model.ErrorMsg) > 0 Then GoTo L2

        ModelBuilder2.BuildColumnLabels(_model.Model.NoInt, _model.GroupIndex, _model.NumIVNew, _model.Model)
        SetTitle()
        ' MaxIndex is cleared just before RunSelection, so each run starts from 0.
        MaxIndex = 0
        RunSelection()
        If Len(_model.ErrorMsg) > 0 Then GoTo L2

        NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(809094))

        'Output the report sections
        If HeEntries(196).ParagraphValues(0) <> 0 Then
            WriteRunSummary()
        End If
        ' Summary and detail sheets need Means to be nonzero, and WriteModelTermsTable below needs it to
        ' be 0.
        If (HeEntries(30).ParagraphValues(0) <> 0) And Not (_model.Means = 0) Then
            WriteSummarySheet()
        End If
        If (HeEntries(31).ParagraphValues(0) <> 0) And Not (_model.Means = 0) Then
            WriteDetailSheet()
        End If
        ' Records 23 and 24 enable their sections independently of Means.
        If HeEntries(23).ParagraphValues(0) <> 0 Then
            WriteReport()
        End If
        If HeEntries(24).ParagraphValues(0) <> 0 Then
            BuildReport()
        End If
        ' The terms table depends on record 197 alone. Record 198 affects only the Top value set
        ' earlier.
        If _model.Means = 0 Then
            If HeEntries(197).ParagraphValues(0) = 1 Then
                WriteModelTermsTable()
            End If
        End If

        ' Slots are reserved after all sections are written, and then the panel's settings report
        ' is added.
        ReportPrinter.ReserveSectionSlots(Left, Rotation, _sectionLists, Notes)
        ParentPanel.WriteProcSettingsReport(1, Heterogeneity)
' Both a normal finish and a resume from L1 arrive here, so the page display is refreshed and the
' cursor reset on both paths.
L0:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' Exit Sub keeps a successful run from falling into the error handlers below.
        Exit Sub
L1:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume L0 clears the error state and continues at L0.
        Resume L0
' Failed checks end here. The cursor is reset and the message is shown, but the page display is
' not refreshed on this path.
L2:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox(_model.ErrorMsg, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
