' Turns the panel's stored settings into a model description, reads the data, runs a stepwise
' search, and then writes whichever report sections and plots are switched on. BuildModel reads
' each option from a fixed slot of the cell-record array and fills the shared _model structure and
' the formatting fields. It then lays out the variable list in this order: blocking factors,
' factor-level variables, the interaction factor, and the optional secondary and batch factors. A
' setup problem stores message text in _model.Model and jumps to ShowMessage, which shows that
' text and ends without refreshing the page. A runtime error goes to ErrorHandler, which reports
' it and resumes at Closing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.CompilerServices
Namespace Reporting
Partial Friend NotInheritable Class ReportWriter

    ''' <summary>
    ''' Ttl is kept as _dataColumns and read by fixed slot numbers throughout, and Modu is kept for
    ''' writing notes and the final settings report. PNum is used only to load the column headers.
    ''' </summary>
    Friend Sub BuildModel(ByRef PNum As Integer, ByRef Ttl() As ReportTypes.CellRecord, ByRef Modu As FENBEFEN.PanelFrm)
        _dataColumns = Ttl
        _panelForm = Modu
        ' Clears the ruler, section and label arrays and the ruler counter, so nothing from an
        ' earlier run carries into this report.
        ReportPrinter.InitializeRuler(Header.TitleRuler)
        ReDim _rulers(14)
        ReDim _sections(1)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim _rowLabels(4)
        ReDim _columnLabels(4)

        On Error GoTo ErrorHandler

        ValueTools.LoadLabels(PNum, _columnHeaders)
        MathHelper.ReadNumber(_dataColumns(13).ParagraphValues(0), _model.Scaling, _readStatus)
        ' Calls, by late binding, the System.Math member whose name is held in the string table,
        ' passing the slot 6 value minus one; the result becomes Intercept.
        _model.ModelType.Intercept = CInt(NewLateBinding.LateGet(Nothing, GetType(System.Math), StringTable.GetString(180515), New Object() {_dataColumns(6).ParagraphValues(0) - 1}, Nothing, Nothing, Nothing))
        ' NoInt is the complement of Intercept: an Intercept of 1 gives 0, and an Intercept of 0
        ' gives 1.
        _model.ModelType.NoInt = System.Math.Abs(1 - _model.ModelType.Intercept)
        _model.Window = CInt(MathHelper.ReadDouble(_dataColumns(12).ParagraphValues(0)))
        _model.Levels = CInt(MathHelper.ReadDouble(_dataColumns(188).ParagraphValues(0)))
        _plotKind = CInt(_dataColumns(16).ParagraphValues(0))

        ' Slot 11 sets two values: choices 1 and 2 give a Shift of 1 or 2 with PeriodNumber 1,
        ' choices 3 and 4 give a Shift of 1 or 2 with PeriodNumber 0, and anything else zeroes
        ' both. A Shift of 0 later selects the term sections instead of the summary and detail
        ' reports.
        Select Case _dataColumns(11).ParagraphValues(0)
            Case 1
                _model.Shift = 1
                _model.PeriodNumber = 1
            Case 2
                _model.Shift = 2
                _model.PeriodNumber = 1
            Case 3
                _model.Shift = 1
                _model.PeriodNumber = 0
            Case 4
                _model.Shift = 2
                _model.PeriodNumber = 0
            Case Else
                _model.Shift = 0
                _model.PeriodNumber = 0
        End Select

        FieldWidth = CInt(_dataColumns(15).ParagraphValues(0))
        ' Only a stored 1 gives width 0; every other value gives 2. This width then picks which
        ' fixed format is used when the decimals choice is 0.
        If FieldWidth = 1 Then
            FieldWidth = 0
        Else
            FieldWidth = 2
        End If

        _columnOffset = 13
        ReDim _formatStrings(_columnOffset)
        For ActiveIndex = 1 To _columnOffset
            ' Each pass takes the next three-character slice of a table string as a slot number:
            ' pass 1 reads characters 1–3, pass 2 reads characters 4–6, and so on through pass 13.
            ColumnIndex = CInt(Val(Mid(StringTable.GetString(1183261), 1 + (ActiveIndex - 1) * 3, 3)))
            _decimalsChoice = CInt(_dataColumns(ColumnIndex).ParagraphValues(0))
            Select Case _decimalsChoice
                Case 0
                    If FieldWidth = 2 Then
                        _formatStrings(ActiveIndex) = StringTable.GetString(180486)
                    Else
                        _formatStrings(ActiveIndex) = StringTable.GetString(949498)
                    End If
                Case Else
                    ' Decimal choices above 0 are shifted down by one, so a stored 3 asks for 2
                    ' decimals.
                    _formatStrings(ActiveIndex) = IndexHelper.GetDecimalFormat(_decimalsChoice - 1, 20, True)
            End Select
        Next

        _model.Columns = StringSplitter.ParseNumbers(0, CStr(_dataColumns(18).ParagraphValues(0)), _model.Doses, 0.0, 1.7E+308)
        ' No more than five values are kept, and each is cut to its integer part; because the
        ' parse range starts at 0, 2.7 becomes 2.
        If _model.Columns > 5 Then
            _model.Columns = 5
        End If
        For ActiveIndex = 1 To _model.Columns
            _model.Doses(ActiveIndex) = Int(_model.Doses(ActiveIndex))
        Next

        MathHelper.ReadNumber(_dataColumns(17).ParagraphValues(0), _model.Margin2, _readStatus)
        _model.Margin2 = System.Math.Abs(_model.Margin2)
        MathHelper.ReadNumber(_dataColumns(5).ParagraphValues(0), _model.Power, _readStatus)
        MathHelper.ReadNumber(_dataColumns(9).ParagraphValues(0), _model.Delta, _readStatus)
        _model.Cycles = CInt(_dataColumns(7).ParagraphValues(0))
        ' Ceiling is the size of the two-sided normal critical value; for example, a Power of 0.05
        ' gives the quantile at 0.025, about −1.96, so Ceiling is about 1.96. Method holds
        ' 100·(1−Power) formatted, 95 in that case.
        _model.Ceiling = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(_model.Power / 2.0))
        _model.Method = ValueFormatter.FormatValue(100.0 * (1.0 - _model.Power), StringTable.GetString(118566))
        _model.Step = CDbl(_dataColumns(10).ParagraphValues(0))
        ' Out-of-range steps are not treated alike: a value below 1 is replaced by 10, not 1,
        ' while a value above 1000 is cut to 1000. So 0.5 becomes 10 and 5000 becomes 1000.
        If _model.Step < 1.0 Then
            _model.Step = 10.0
        End If
        If _model.Step > 1000.0 Then
            _model.Step = 1000.0
        End If
        _valueCount = CInt(_dataColumns(14).ParagraphValues(0))

        CellWriter.ReadVariables(_dataColumns(1).ParagraphValues(0), 0, 0, _pairCount, _interactionFactors)
        ' Only the first interaction factor is ever used, so the count is capped at 1. An empty
        ' selection stops with a message.
        If _pairCount > 1 Then
            _pairCount = 1
        ElseIf _pairCount = 0 Then
            _model.Model = StringTable.GetString(1071188)
            GoTo ShowMessage
        End If

        CellWriter.ReadVariables(_dataColumns(3).ParagraphValues(0), 0, 0, _model.Rounds, _blockingFactors)
        _sampleSizeMax = CInt(_dataColumns(203).ParagraphValues(0))
        _sampleSizeMin = CInt(_dataColumns(204).ParagraphValues(0))
        ModelBuilder2.ParseFactors(_dataColumns(98).ParagraphValues(0), _sampleSizeMax, _sampleSizeMin, _model.Rows, _factorLevels, False, "")
        ' The X variables are the blocking factors (Rounds) plus the factor-level variables
        ' (Rows). Having none of either stops the run.
        _model.ModelType.NumXVars = _model.Rounds + _model.Rows
        If _model.ModelType.NumXVars = 0 Then
            _model.Model = StringTable.GetString(1183340)
            GoTo ShowMessage
        End If

        CellWriter.ReadVariables(_dataColumns(4).ParagraphValues(0), 0, 0, _model.Groups, _secondaryFactors)
        If _model.Groups > 1 Then
            _model.Groups = 1
        End If

        CellWriter.ReadVariables(_dataColumns(2).ParagraphValues(0), 0, 0, _model.BatchSize, _factors)
        If _model.BatchSize > 1 Then
            _model.BatchSize = 1
        End If

        ' The interaction factor takes the slot just after the X variables. For example, Rounds 2
        ' and Rows 1 put it in slot 4; an optional secondary factor would then take slot 5 and a
        ' batch factor slot 6.
        _model.Outcomes = _model.ModelType.NumXVars + 1
        _model.Attempts = _model.Outcomes
        _model.Timeout = _interactionFactors(1).Var.VarNo
        _model.Label2 = ColumnWriter.FormatFactor(_interactionFactors(1), _valueCount, 0)

        ' Copy the X variables into the model
        ReDim _model.ModelType.Vars(_model.Outcomes)
        ColumnIndex = 0
        For ActiveIndex = 1 To _model.Rounds
            ColumnIndex = ColumnIndex + 1
            _model.ModelType.Vars(ColumnIndex) = CType(_blockingFactors(ActiveIndex).Clone(), Factors.FactorType)
            _model.ModelType.Vars(ColumnIndex).Fixed = 1
            ' An X variable may not be the same column as the interaction factor, whose number is
            ' held in Timeout. The Vars array has already been resized at this point.
            If _blockingFactors(ActiveIndex).Var.VarNo = _model.Timeout Then
                _model.Model = StringTable.GetString(1071237)
                GoTo ShowMessage
            End If
        Next
        For ActiveIndex = 1 To _model.Rows
            ColumnIndex = ColumnIndex + 1
            _model.ModelType.Vars(ColumnIndex) = CType(_factorLevels(ActiveIndex).Clone(), Factors.FactorType)
            _model.ModelType.Vars(ColumnIndex).Fixed = 2
            ' Factor-level variables are marked Fixed 2 and forced to text-or-numeric, while
            ' blocking factors are marked Fixed 1.
            _model.ModelType.Vars(ColumnIndex).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            If _factorLevels(ActiveIndex).Var.VarNo = _model.Timeout Then
                _model.Model = StringTable.GetString(1071237)
                GoTo ShowMessage
            End If
        Next

        ColumnIndex = ColumnIndex + 1
        _model.ModelType.Vars(ColumnIndex) = CType(_interactionFactors(1).Clone(), Factors.FactorType)
        _model.ModelType.Vars(ColumnIndex).Fixed = 1

        If _model.Groups > 0 Then
            _model.Outcomes = _model.Outcomes + 1
            ' ReDim Preserve keeps the slots already filled and adds one at the end. Stage records
            ' where the secondary factor sits.
            ReDim Preserve _model.ModelType.Vars(_model.Outcomes)
            _model.Stage = _model.Outcomes
            _alternativeIndex = 1
            _model.ModelType.Vars(_model.Stage) = CType(_secondaryFactors(1).Clone(), Factors.FactorType)
            _model.Cohort = _secondaryFactors(1).Var.VarNo
            _model.Remark = ColumnWriter.FormatFactor(_secondaryFactors(1), _valueCount, 0)
            _model.ModelType.Vars(_model.Stage).Fixed = 4
        Else
            _model.Stage = 0
            _alternativeIndex = 0
            ' _frequency is set only in this branch.
            _frequency = 1.0
        End If

        If _model.BatchSize > 0 Then
            _model.Outcomes = _model.Outcomes + 1
            ReDim Preserve _model.ModelType.Vars(_model.Outcomes)
            _model.Repeats = _model.Outcomes
            _model.Caption = ColumnWriter.FormatFactor(_factors(1), _valueCount, 0)
            _model.ModelType.Vars(_model.Outcomes) = CType(_factors(1).Clone(), Factors.FactorType)
            _model.Samples = _factors(1).Var.VarNo
            _model.ModelType.Vars(_model.Repeats).Fixed = 1
        Else
            _model.Repeats = 0
        End If

        ' Extract indicator variables
        CellWriter.PrepareFactor(_model.ModelType.Vars(_model.Attempts))
        For ActiveIndex = 1 To _model.Rows
            CellWriter.PrepareFactor(_model.ModelType.Vars(_model.Rounds + ActiveIndex))
        Next

        ' VLab(0) gets a fixed table label, and VLab(i) labels Vars(i). _groupCount ends as the
        ' largest column number among all the variables.
        ReDim _model.ModelType.VLab(_model.Outcomes)
        _model.ModelType.VLab(0) = StringTable.GetString(387269)
        ReDim _valueTypes(_model.Outcomes)
        _groupCount = 0
        For ActiveIndex = 1 To _model.Outcomes
            _model.ModelType.VLab(ActiveIndex) = ColumnWriter.FormatFactor(_model.ModelType.Vars(ActiveIndex), _valueCount, 0)
            _valueTypes(ActiveIndex) = CType(_model.ModelType.Vars(ActiveIndex).Var.Clone(), DataTypes.ValueType)
            If _groupCount < _model.ModelType.Vars(ActiveIndex).Var.VarNo Then
                _groupCount = _model.ModelType.Vars(ActiveIndex).Var.VarNo
            End If
        Next

        ' Choices 0–3 map to orders 1–4, choice 4 maps to 0, and choice 5 maps to 5. Any other
        ' value leaves MaxOrder as it was.
        Select Case _dataColumns(110).ParagraphValues(0)
            Case 0
                _model.ModelType.MaxOrder = 1
            Case 1
                _model.ModelType.MaxOrder = 2
            Case 2
                _model.ModelType.MaxOrder = 3
            Case 3
                _model.ModelType.MaxOrder = 4
            Case 4
                _model.ModelType.MaxOrder = 0
            Case 5
                _model.ModelType.MaxOrder = 5
        End Select

        ' Orders 0–4 build the default term list. Anything else reads the term string from slot
        ' 148 and the order from slot 128.
        Select Case _model.ModelType.MaxOrder
            Case 0, 1, 2, 3, 4
                ModelInitializer.BuildDefaultModel(_model.ModelType)
            Case Else
                _model.ModelType.InModel = CStr(_dataColumns(148).ParagraphValues(0))
                _model.ModelType.MaxOrder = CInt(MathHelper.ReadDouble(_dataColumns(128).ParagraphValues(0)))
        End Select

        ' The term string is upper-cased, and two different table strings are both replaced with
        ' the same third one before expansion. Any error text from ExpandModelString stops the
        ' run.
        _model.ModelType.InModel = UCase(_model.ModelType.InModel)
        _model.ModelType.InModel = ValueFormatter.ReplaceAll(_model.ModelType.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
        _model.ModelType.InModel = ValueFormatter.ReplaceAll(_model.ModelType.InModel, StringTable.GetString(327846), StringTable.GetString(50054))
        LogLinearModelHelpers.ExpandModelString(_model.ModelType)
        If Len(_model.ModelType.FormError) > 0 Then
            _model.Model = _model.ModelType.FormError
            GoTo ShowMessage
        End If

        _recordCount = CellWriter.GetCount()
        ' Fewer than two records stops the run.
        If _recordCount < 2 Then
            _model.Model = StringTable.GetString(940610)
            GoTo ShowMessage
        End If

        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(Header)

        ' _writeTermSections is 1 only when Shift is 0 and one of the two term sections (printed below
        ' under the same conditions) is requested.
        If _model.Shift = 0 And (_dataColumns(197).ParagraphValues(0) = 1 Or _dataColumns(198).ParagraphValues(0) = 1) Then
            _writeTermSections = 1
        Else
            _writeTermSections = 0
        End If

        InitializeRulers()
        ProgressReporter.DoEvents()

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852774))
        ' ReadData and RunStepwiseSearch report failure by leaving text in _model.Model, the same
        ' field used for the messages above.
        ReadData()
        If Len(_model.Model) > 0 Then
            GoTo ShowMessage
        End If

        ' Column labels are built after ReadData has succeeded and before the stepwise search
        ' runs.
        ModelBuilder2.BuildColumnLabels(_model.ModelType.NoInt, _model.Attempts, _model.Rounds, _model.ModelType)
        RunStepwiseSearch()
        If Len(_model.Model) > 0 Then
            GoTo ShowMessage
        End If

        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809094))
        Header.Ptt.Title = StringTable.GetString(865646)
        Header.Ptt.Line1a = StringTable.GetString(812119)
        Header.Ptt.Line1b = _model.Label2
        ' The second header line is filled only when a secondary factor was chosen, because Cohort
        ' is set only in that branch.
        If _model.Cohort > 0 Then
            Header.Ptt.Line2a = StringTable.GetString(569377)
            Header.Ptt.Line2b = _model.Remark
        Else
            Header.Ptt.Line2a = ""
            Header.Ptt.Line2b = ""
        End If
        Header.Ptt.Line3a = ""
        Header.Ptt.Line3b = ""

        ReportSettings.PageLayout.PageBreakFlag = 0
        If _dataColumns(196).ParagraphValues(0) <> 0 Then WriteSummaryPage()

        If _dataColumns(20).ParagraphValues(0) <> 0 Then WriteLikelihoodTable()
        If _dataColumns(19).ParagraphValues(0) <> 0 Then WriteVariableRows()
        ' The summary and detail reports need a nonzero Shift, which is the opposite of the
        ' condition on the two term sections below.
        If _dataColumns(30).ParagraphValues(0) <> 0 And (_model.Shift <> 0) Then WriteSummaryReport()
        If _dataColumns(31).ParagraphValues(0) <> 0 And (_model.Shift <> 0) Then WriteDetailReport()
        If _dataColumns(23).ParagraphValues(0) <> 0 Then WriteReport()
        If _dataColumns(25).ParagraphValues(0) <> 0 Then BuildCoefficientLabels()
        If _dataColumns(24).ParagraphValues(0) <> 0 Then PrintActiveXSection()
        If _dataColumns(21).ParagraphValues(0) <> 0 Then BuildWideLayout()

        If _model.Shift = 0 And _dataColumns(197).ParagraphValues(0) = 1 Then PrintTermsSection()
        If _model.Shift = 0 And _dataColumns(198).ParagraphValues(0) = 1 Then RenderTermReport()

        BuildReport()

        If _dataColumns(26).ParagraphValues(0) <> 0 Then RenderAlternatePage()
        If _dataColumns(27).ParagraphValues(0) <> 0 Then WriteDataPage()
        If _dataColumns(28).ParagraphValues(0) <> 0 Then RenderStandardPage()
        If _dataColumns(29).ParagraphValues(0) <> 0 Then WriteFittedPage()

        ' The counter starts at zero before the plots. A picture section is written at the end
        ' only if it is above zero then.
        _labelCount = 0
        If _dataColumns(37).ParagraphValues(0) <> 0 Then
            For ActiveIndex = 1 To _subModel.NumActiveXs
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071424) & ActiveIndex.ToString())
                ' With an intercept, active term 1 gets no plot, and the rest are renumbered down
                ' by one; for example, ActiveIndex 3 gives _activeIndex 2.
                If Not (_model.ModelType.Intercept <> 0 And ActiveIndex = 1) Then
                    ProgressReporter.DoEvents()
                    _activeIndex = ActiveIndex - _model.ModelType.Intercept
                    BuildScatterPlot(ActiveIndex, 6, 178, 179, 14)
                End If
            Next
        End If

        If _dataColumns(33).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071471))
            BuildScatterPlot(0, 3, 243, 244, 14)
        End If
        If _dataColumns(32).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071518))
            BuildScatterPlot(0, 4, 114, 115, 14)
        End If
        If _dataColumns(35).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071571))
            BuildScatterPlot(0, 1, 64, 65, 14)
        End If
        If _dataColumns(36).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1073573))
            BuildScatterPlot(0, 2, 68, 69, 14)
        End If

        If _dataColumns(34).ParagraphValues(0) <> 0 Then
            For ActiveIndex = 1 To _subModel.NumActiveXs
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071622) & ActiveIndex.ToString())
                ' Same intercept skip and renumbering as the earlier per-term plot loop.
                If Not (_model.ModelType.Intercept <> 0 And ActiveIndex = 1) Then
                    ProgressReporter.DoEvents()
                    _activeIndex = ActiveIndex - _model.ModelType.Intercept
                    BuildScatterPlot(ActiveIndex, 5, 255, 256, 14)
                End If
            Next
        End If

        If _labelCount > 0 Then
            Header.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(_labelCount, _columnHeaders(13), 13, 13, 3, _columnLabels, _sectionCount, _columnHeaders, _rulers, _sections, Header)
        End If

        ReportPrinter.ReserveSectionSlots(_colorIndex, _sectionCount, _sections, _columnHeaders)
        _panelForm.WriteProcSettingsReport(1, Header)

Closing:
        ' Reached both after normal completion and after ErrorHandler resumes, so the page display
        ' is refreshed in both cases.
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

ErrorHandler:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume Closing

' The message paths reset the cursor and show the text, then fall through to End Sub without
' refreshing the page.
ShowMessage:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox(_model.Model, MsgBoxStyle.OkOnly)
    End Sub

End Class
End Namespace
