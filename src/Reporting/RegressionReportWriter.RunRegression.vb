' Reads the settings rows of a regression panel into a command record, builds the model's variable
' list, fits the model and writes the chosen report sections and plots into the shared report
' document. RunRegression fills the fields _coefficientRows, _panelForm, _valueTypes, _numActive,
' _numRecords and _computeTermFits, which the other members of this partial class read. Control
' passes from parsing and validation to SummarizeData, an optional intercept-only fit,
' RunSubsetSearch, and then the writers and plot builders. A validation failure sets FormError and
' jumps to FormError1. A runtime error jumps to FormErr.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter
    ''' <summary>
    ''' The panel's settings rows are read by index. Each row's first value is either an option code
    ''' or text that is parsed. The fitting routines get the Command and Sd records passed on to
    ''' them.
    ''' </summary>
    Friend Sub RunRegression(ByRef procId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        '**************************************************************
        ' This sub executes the analysis and prints the results.
        '**************************************************************
        Dim Command As FENBEFEN.NBRegSumType
        Dim Sd As FENBEFEN.NBSubModelType
        Dim NumSections As Integer
        ' Stored in class fields because the writers and plot builders called later read the rows
        ' and the panel through these fields, not through the parameters.
        _coefficientRows = cells
        _panelForm = panel
        ReportPrinter.InitializeRuler(Document.TitleRuler)
        ' Makes ruler slots 0 to 14 and two section slots, which replace whatever an earlier run
        ' left behind.
        _rulers = New ReportTypes.RulerType(14) {}
        Sections = New ReportTypes.SectionListType(1) {}
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        '   Used with Ruler
        ReDim _groupNames(4)

        ' From here on, any runtime error goes to FormErr, which restores the cursor, shows the
        ' fatal error and resumes at EndPoint.
        On Error GoTo FormErr

        LoadMessages()

        'Initialize variables
        Dim SSFActiveX As Integer

        '  Get Sum of Squares Regression Values
        MathHelper.ParseValue(_coefficientRows(13).Values(0), Command.SSMaxR2, SSFActiveX)

        With Command

            ' AlphaDisp is parsed from row 62 only when the flag is exactly 1, so any other value
            ' leaves it unset.
            .AlphaDispFlag = _coefficientRows(61).Values(0)
            If .AlphaDispFlag = 1 Then
                MathHelper.ParseValue(_coefficientRows(62).Values(0), .AlphaDisp, SSFActiveX)
            End If

            'Intercept?
            .Model.Intercept = CInt(Math.Abs(_coefficientRows(6).Values(0) - 1))
            .Model.NoInt = Math.Abs(1 - .Model.Intercept)

            'Maximum number of X variables allowed at one time in a given
            'hierarchical level
            .SSMaxVars = CInt(MathHelper.ReadDouble(_coefficientRows(12).Values(0)))

            'Number of Characters to Skip from Start of Variable Name When Creating Labels
            .SkipChars = CInt(MathHelper.ReadDouble(_coefficientRows(188).Values(0)))

            'Output Labels?
            .ResType = CInt(_coefficientRows(16).Values(0))

            ' Maps option codes 1 to 4 onto the pair (SSType, Hierarchical): 1 gives (1,1), 2
            ' gives (2,1), 3 gives (1,0) and 4 gives (2,0). Any other code gives SSType 0, which
            ' later turns off the subset and step summaries and allows the term reports.
            Select Case _coefficientRows(11).Values(0)
                Case 1
                    .SSType = 1
                    .Hierarchical = 1
                Case 2
                    .SSType = 2
                    .Hierarchical = 1
                Case 3
                    .SSType = 1
                    .Hierarchical = 0
                Case 4
                    .SSType = 2
                    .Hierarchical = 0
                Case Else
                    .SSType = 0 'none
                    .Hierarchical = 0 'forward
            End Select

            ' An option of 1 sets the gap to 0 and every other value sets it to 2. The value also
            ' picks the default number format in the loop below.
            ColumnGap = CInt(_coefficientRows(15).Values(0))
            If ColumnGap = 1 Then
                ColumnGap = 0
            Else
                ColumnGap = 2
            End If

            Dim J As Integer
            Dim J1, J2, K, Kord As Integer

            'Get Entry Criteria
            J2 = 15
            ReDim NumberFormats(J2)
            For J = 1 To J2
                ' The table string is read in 3-character fields, one per format: J=2 reads
                ' characters 4 to 6. The number in that field is the settings row whose option
                ' gives format J.
                J1 = CInt(Val(Mid(StringTable.GetString(1071097), 1 + (J - 1) * 3, 3)))
                Kord = CInt(_coefficientRows(J1).Values(0))
                Select Case Kord
                    Case 0
                        If ColumnGap = 2 Then
                            NumberFormats(J) = StringTable.GetString(180486)
                        Else
                            NumberFormats(J) = StringTable.GetString(949498)
                        End If

                    Case Else
                        ' A nonzero option k asks for a decimal format built from k-1. For
                        ' example, option 3 passes 2 to GetDecimalFormat.
                        NumberFormats(J) = IndexHelper.GetDecimalFormat(Kord - 1, 20, True)
                End Select

            Next J

            'Maximum Number of Variables
            .NumECnts = StringSplitter.ParseNumberList(0, _coefficientRows(18).Values(0), .ECnt, 0, 1.7E+308)
            ' Only the first five parsed counts are kept, and each is truncated to a whole number.
            If .NumECnts > 5 Then .NumECnts = 5
            For J = 1 To .NumECnts
                .ECnt(J) = Int(.ECnt(J))
            Next

            MathHelper.ParseValue(_coefficientRows(17).Values(0), .Exposure, SSFActiveX)
            .Exposure = Math.Abs(.Exposure)

            MathHelper.ParseValue(_coefficientRows(5).Values(0), .Alpha, SSFActiveX)
            MathHelper.ParseValue(_coefficientRows(9).Values(0), .MinBetaChange, SSFActiveX)

            .PhiFlag = _coefficientRows(7).Values(0)
            ' Two-sided critical value. For example, Alpha=0.05 takes the normal quantile at
            ' 0.025, about -1.96, and Abs gives 1.96. CcStr then formats 100*(1-0.05)=95.
            .ZAlpha = CDbl(Math.Abs(NormalDistribution.ComputeNormalQuantile((.Alpha) / 2)))

            .CcStr = ValueFormatter.FormatValue(100 * (1 - .Alpha), StringTable.GetString(118566))

            'Maximum Iterations
            .MaxIterations = _coefficientRows(10).Values(0)
            ' Limits the iteration count to the range 1 to 1000. Values below 1 become 10, not 1.
            If .MaxIterations < 1 Then
                .MaxIterations = 10
            End If
            If .MaxIterations > 1000 Then
                .MaxIterations = 1000
            End If

            _termCount = _coefficientRows(14).Values(0)

            Dim NumYVars As Integer
            Dim Kya() As Factors.FactorType
            CellWriter.ReadVariables(_coefficientRows(1).Values(0), 0, 0, NumYVars, Kya)
            ' Only the first Y variable is used. An empty Y list stops the run with a form error.
            If NumYVars > 1 Then
                NumYVars = 1
            ElseIf NumYVars = 0 Then
                .FormError = StringTable.GetString(1071188)
                GoTo FormError1
            End If

            CellWriter.ReadVariables(_coefficientRows(3).Values(0), 0, 0, .NumNXVars, _classFactors)

            J1 = CInt(_coefficientRows(203).Values(0))
            J2 = CInt(_coefficientRows(204).Values(0))
            ModelBuilder2.ParseFactors(_coefficientRows(98).Values(0), J1, J2, .NumCXVars, _factorList, False, "")

            ' Numeric X variables come first, followed by the factor X variables parsed from row
            ' 98 with the limits in rows 203 and 204.
            .Model.NumXVars = .NumNXVars + .NumCXVars

            'Frequency vars
            CellWriter.ReadVariables(_coefficientRows(4).Values(0), 0, 0, .NumFreqs, FrequencyFactors)
            ' Only the first frequency variable and the first treatment variable are used, in the
            ' same way as for Y.
            If .NumFreqs > 1 Then .NumFreqs = 1

            'Treatment variables
            CellWriter.ReadVariables(_coefficientRows(2).Values(0), 0, 0, .NumTVars, TimeFactors)
            If .NumTVars > 1 Then .NumTVars = 1

            ' Y takes the slot after every X. For example, 2 numeric and 1 factor X give
            ' NumXVars=3, so Y is at position 4.
            .NumVars = .Model.NumXVars + 1

            'Get Y variable
            .YPos = .NumVars
            .YVarNo = Kya(1).Var.VarNo
            .YName = ColumnWriter.FormatFactor(Kya(1), _termCount, 0)

            'Stuff X's Factors and Y Factor into Model Vars

            ReDim .Model.Vars(.NumVars)
            J = 0
            For K = 1 To .NumNXVars
                J = J + 1
                .Model.Vars(J) = CType(_classFactors(K).Clone(), Factors.FactorType)
                ' Fixed marks each variable's role: 1 for numeric X, Y and treatment, 2 for factor
                ' X and 4 for frequency.
                .Model.Vars(J).Fixed = 1

                'Compare variables
                If _classFactors(K).Var.VarNo = .YVarNo Then
                    .FormError = StringTable.GetString(1071237)
                    GoTo FormError1
                End If
            Next K

            For K = 1 To .NumCXVars
                J += 1
                .Model.Vars(J) = CType(_factorList(K).Clone(), Factors.FactorType)
                .Model.Vars(J).Fixed = 2
                .Model.Vars(J).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric

                'Compare variables
                If _factorList(K).Var.VarNo = .YVarNo Then
                    .FormError = StringTable.GetString(1071237)
                    GoTo FormError1
                End If
            Next K

            J = J + 1
            .Model.Vars(J) = CType(Kya(1).Clone(), Factors.FactorType)
            .Model.Vars(J).Fixed = 1

            If .NumFreqs > 0 Then
                ' The optional variables are added after Y in a fixed order. With Y at 4, a
                ' frequency variable goes to 5 and a treatment variable to 6, or to 5 when there
                ' is no frequency variable. A position of 0 means the variable is absent.
                .NumVars = .NumVars + 1
                ReDim Preserve .Model.Vars(.NumVars)
                .FPos = .NumVars
                .Model.Vars(.FPos) = CType(FrequencyFactors(1).Clone(), Factors.FactorType)
                .FVarNo = FrequencyFactors(1).Var.VarNo
                .FName = ColumnWriter.FormatFactor(FrequencyFactors(1), _termCount, 0)

                .Model.Vars(.FPos).Fixed = 4
            Else
                .FPos = 0
            End If

            If .NumTVars > 0 Then
                .NumVars = .NumVars + 1
                ReDim Preserve .Model.Vars(.NumVars)
                .TPos = .NumVars
                .TName = ColumnWriter.FormatFactor(TimeFactors(1), _termCount, 0)

                .Model.Vars(.NumVars) = CType(TimeFactors(1).Clone(), Factors.FactorType)
                .TVarNo = TimeFactors(1).Var.VarNo

                .Model.Vars(.TPos).Fixed = 1
            Else
                .TPos = 0
            End If

            '''''''''''''''''''''''''
            'Replace Blank Levels With Values
            ''''''''''''''''''''''''

            'Do the Y variable
            CellWriter.PrepareFactor(.Model.Vars(.YPos))

            'Do the expose variables.
            For K = 1 To .NumCXVars
                ' Factor X variables fill the slots straight after the numeric ones, so slot
                ' NumNXVars+K holds factor K.
                CellWriter.PrepareFactor(.Model.Vars(.NumNXVars + K))
            Next K

            ReDim .Model.VLab(.NumVars)
            ' Slot 0 gets a fixed label, and slots 1 to NumVars take their labels from the
            ' variables below.
            .Model.VLab(0) = StringTable.GetString(387269)

            ReDim _valueTypes(.NumVars)
            _numActive = 0

            For K = 1 To .NumVars
                .Model.VLab(K) = ColumnWriter.FormatFactor(.Model.Vars(K), _termCount, 0)
                _valueTypes(K) = CType(.Model.Vars(K).Var.Clone(), DataTypes.ValueType)
                ' _numActive ends up holding the largest variable number used by any model
                ' variable, not a count of variables.
                If _numActive < .Model.Vars(K).Var.VarNo Then
                    _numActive = .Model.Vars(K).Var.VarNo
                End If
            Next K

            'Setup x Model
            Select Case _coefficientRows(110).Values(0)
                ' Option 4 gives order 0 and option 5 gives order 5. Orders 0 to 4 build the model
                ' through InitializeModel. Order 5 takes the model text from row 148 and the real
                ' maximum order from row 128.
                Case 0
                    .Model.MaxOrder = 1
                Case 1
                    .Model.MaxOrder = 2
                Case 2
                    .Model.MaxOrder = 3
                Case 3
                    .Model.MaxOrder = 4
                Case 4
                    .Model.MaxOrder = 0
                Case 5
                    .Model.MaxOrder = 5
            End Select

            Select Case .Model.MaxOrder
                Case 0 To 4
                    ModelInitializer.InitializeModel(.Model)
                Case Else
                    .Model.InModel = _coefficientRows(148).Values(0)
                    .Model.MaxOrder = CInt(MathHelper.ReadDouble(_coefficientRows(128).Values(0)))
            End Select

            ' The model text is upper-cased and two separator strings are replaced with one common
            ' string before ExpandModelString reads it.
            .Model.InModel = UCase(.Model.InModel)
            .Model.InModel = ValueFormatter.ReplaceString(.Model.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
            .Model.InModel = ValueFormatter.ReplaceString(.Model.InModel, StringTable.GetString(327846), StringTable.GetString(50054))

            LogLinearModelHelpers.ExpandModelString(.Model)
            If Len(.Model.FormError) > 0 Then
                .FormError = .Model.FormError
                GoTo FormError1
            End If

            _numRecords = CellWriter.GetCount()
            ' At least two records are needed, so zero or one stops the run.
            If _numRecords < 2 Then
                .FormError = StringTable.GetString(940610)
                GoTo FormError1
            End If

            ProgressReporter.DoEvents()
            ReportPrinter.ResetDocument(Document)
            ' Term fits are computed only when no subset search is chosen and one of the two term
            ' reports is asked for. These are the same conditions that later gate WriteTermsReport
            ' and WriteModelSummary.
            If .SSType = 0 And (_coefficientRows(197).Values(0) = 1 Or _coefficientRows(198).Values(0) = 1) Then
                _computeTermFits = 1
            Else
                _computeTermFits = 0
            End If
            LoadRulerTables()

            ProgressReporter.DoEvents()
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(852774))
            ' SummarizeData fills Sd and can report a problem through FormError, which is checked
            ' straight afterwards.
            SummarizeData(Command, Sd)
            If Len(.FormError) > 0 Then
                GoTo FormError1
            End If

            ModelBuilder2.BuildColumnLabels(.Model.NoInt, .YPos, .NumNXVars, .Model)

            ' With an intercept, an intercept-only model is fitted on copies, so Command and Sd
            ' stay unchanged. Its log-likelihood is stored in LogLike0 on both records before the
            ' subset search runs.
            If .Model.NoInt = 0 Then
                Dim Tr As FENBEFEN.NBRegSumType
                Tr = CType(.Clone(), FENBEFEN.NBRegSumType)
                Tr.Model.Intercept = 1
                Tr.Model.NoInt = 0
                Dim Sd1c As FENBEFEN.NBSubModelType
                Sd1c = CType(Sd.Clone(), FENBEFEN.NBSubModelType)

                Sd1c.NumActiveXs = 1

                RunFit(Tr, Sd1c)

                Sd.LogLike0 = Sd1c.LogLike
                .LogLike0 = Sd1c.LogLike

            End If

            RunSubsetSearch(Command, Sd)
            If Len(.FormError) > 0 Then
                GoTo FormError1
            End If

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809094))

            Document.Ptt.Title = StringTable.GetString(1171659)

            Document.Ptt.Line1a = StringTable.GetString(812119)
            Document.Ptt.Line1b = .YName

            ' The second title line is filled only when a frequency variable is in use.
            If .FVarNo > 0 Then
                Document.Ptt.Line2a = StringTable.GetString(569377)
                Document.Ptt.Line2b = .FName
            Else
                Document.Ptt.Line2a = ""
                Document.Ptt.Line2b = ""
            End If

            Document.Ptt.Line3a = ""
            Document.Ptt.Line3b = ""

            'First Section
            ReportSettings.PageLayout.PageBreakFlag = 0

            ' Each section is written only when its settings row is nonzero. The subset and step
            ' summaries also need a subset search (SSType not 0).
            If _coefficientRows(196).Values(0) <> 0 Then WriteRegressionSummary(Command, Sd)

            If _coefficientRows(20).Values(0) <> 0 Then WriteLogLikelihoodSummary(Command, Sd)

            If _coefficientRows(19).Values(0) <> 0 Then WriteVariableTable(Command)

            If _coefficientRows(30).Values(0) <> 0 And .SSType <> 0 Then
                WriteSubsetSummary(Command, Sd)
            End If
            If _coefficientRows(31).Values(0) <> 0 And .SSType <> 0 Then
                WriteStepSummary(Command)
            End If

            If _coefficientRows(23).Values(0) <> 0 Then
                WriteCoefficientTable(Command, Sd)
            End If
            If _coefficientRows(25).Values(0) <> 0 Then
                WriteModelEquation(Command, Sd)
            End If
            If _coefficientRows(24).Values(0) <> 0 Then
                WriteActiveTermsReport(Command, Sd)
            End If

            If _coefficientRows(21).Values(0) <> 0 Then
                WriteSubModelStatistics(Command, Sd)
            End If

            If (.SSType = 0 And _coefficientRows(197).Values(0) = 1) Then
                WriteTermsReport(Command, Sd)
            End If

            If (.SSType = 0 And _coefficientRows(198).Values(0) = 1) Then
                WriteModelSummary(Command, Sd)
            End If

            ' The section summary is written on every run that reaches this point, whatever the
            ' settings.
            WriteSectionSummary(Command, Sd)
            If _coefficientRows(26).Values(0) <> 0 Then
                WriteSummaryReport(Command)
            End If
            If _coefficientRows(27).Values(0) <> 0 Then
                WriteRowDetails(Command, Sd)
            End If
            If _coefficientRows(29).Values(0) <> 0 Then
                WriteSubModelReport(Command, Sd)
            End If


            ' _cycleCount counts plot sections. WritePictureSection runs only when it is above zero.
            _cycleCount = 0

            If _coefficientRows(37).Values(0) <> 0 Then
                ' When the model has an intercept, term 1 gets only a progress note and no plot.
                For J = 1 To Sd.NumActiveXs
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071424) & J.ToString)

                    If .Model.Intercept <> 0 And J = 1 Then
                    Else
                        ProgressReporter.DoEvents()
                        BuildPlot(Command, Sd, J, 6, 178, 179, 14)
                    End If
                Next J
            End If

            If _coefficientRows(33).Values(0) <> 0 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071471))
                BuildPlot(Command, Sd, 0, 3, 243, 244, 14)
            End If

            If _coefficientRows(32).Values(0) <> 0 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071518))
                Call BuildPlot(Command, Sd, 0, 4, 114, 115, 14)
            End If

            If _coefficientRows(35).Values(0) <> 0 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071571))
                Call BuildPlot(Command, Sd, 0, 1, 64, 65, 14)
            End If

            If _coefficientRows(34).Values(0) <> 0 Then
                For J = 1 To Sd.NumActiveXs
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1071622) & J.ToString)

                    If .Model.Intercept <> 0 And J = 1 Then
                    Else
                        ProgressReporter.DoEvents()
                        Call BuildPlot(Command, Sd, J, 5, 255, 256, 14)
                    End If
                Next J
            End If
            ' The picture section is written only if at least one plot above was built.
            If _cycleCount > 0 Then
                Document.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_cycleCount, _labels(13), 13, 13, 3, _groupNames, SectionIndex, _labels, _rulers, Sections, Document)
            End If
            'Create All Section Titles
            ReportPrinter.ReserveSectionSlots(NumSections, SectionIndex, Sections, _labels)

            ' Adds the report of the procedure's settings at the end of the document.
            _panelForm.WriteProcSettingsReport(1, Document)
        End With

        'This is the end jump
EndPoint:
        ' Both the normal path and the runtime-error path end here, refreshing the page display
        ' and restoring the cursor.
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

FormErr:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state before continuing at EndPoint.
        Resume EndPoint
FormError1:

        ' Validation failures end here. The cursor is reset and the stored message is shown, but
        ' RefreshPageDisplay is not called.
        Cursor.Current = Cursors.Default
        MsgBox(Command.FormError)

    End Sub

End Class
End Namespace
