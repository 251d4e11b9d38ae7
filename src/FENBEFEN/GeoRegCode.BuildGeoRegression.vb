' Reads a regression setup from an array of cell records indexed by option slot, builds the
' model's variable list, fits the model and writes the requested report sections and plots.
' BuildGeoRegression keeps the settings array and panel in shared fields so that PrepareSummary,
' RunFit, RunSelection and the Write methods read the same state. The variable layout is the
' numeric Xs, then the class Xs, then the response, then an optional frequency variable and an
' optional time variable. After PrepareSummary, an intercept-only fit supplies the baseline
' log-likelihood, and only then does RunSelection run on the full summary. Input problems jump to
' a label that shows a message, while runtime errors go to a handler that reports them and still
' refreshes the page.
Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

    ''' <summary>
    ''' SEC holds one record per option slot, and each setting is read from ParagraphValues(0) of a
    ''' fixed index. The report sections run in a fixed order after fitting, and each is gated by
    ''' its own slot being nonzero.
    ''' </summary>
    Friend Sub BuildGeoRegression(ByRef GNSC As Integer, ByRef SEC() As Reporting.ReportTypes.CellRecord, ByRef PanelFrmName As PanelFrm)

        Dim NumSections As Integer
        Dim NumES As Integer = 384

        ' These fields are shared with the helper methods called below, so they must be set before
        ' any of them run.
        _termArray = SEC
        _panelForm = PanelFrmName
        Reporting.ReportPrinter.InitializeRuler(Report.TitleRuler)

        ReDim Rulers(0 To 14)
        ReDim Sections(0 To 1)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Reporting.ReportSettings.RulerCounter = 0
        ReDim _groupNames(0 To 4)

        ' From here on, any runtime error goes to ErrorHandler. Errors raised by the ruler and
        ' array setup above are not routed there.
        On Error GoTo ErrorHandler

        InitMessages()

        Dim LenG As Integer
        Dim w, j, k, SR, TC As Integer
        Dim GeoRegSum As GeoRegSumType
        Dim SubModel As GeoSubModelType
        Dim GeoRegSum2 As GeoRegSumType
        Dim GeoSubModel As GeoSubModelType
        Dim XX0 As Integer
        Dim YVars() As Reporting.Factors.FactorType
        Dim ClassOption1, ClassOption2 As Integer
        Dim IC As Integer

        Reporting.MathHelper.GetDouble(_termArray(13).ParagraphValues(0), GeoRegSum.SSMaxR2, LenG)

        GeoRegSum.AlphaDispFlag = 1
        GeoRegSum.AlphaDisp = 1.0#

        ' Slot 6 toggles the intercept. A value of 0 gives Intercept = 1 and NoInt = 0, and a
        ' value of 1 gives Intercept = 0 and NoInt = 1. For values 0 and 1 the two fields are
        ' always complementary.
        GeoRegSum.Model.Intercept = System.Math.Abs(_termArray(6).ParagraphValues(0) - 1)
        GeoRegSum.Model.NoInt = System.Math.Abs(1 - GeoRegSum.Model.Intercept)
        GeoRegSum.SSMaxVars = CInt(Reporting.MathHelper.SafeVal(_termArray(12).ParagraphValues(0)))
        GeoRegSum.SkipChars = CInt(Reporting.MathHelper.SafeVal(_termArray(188).ParagraphValues(0)))

        GeoRegSum.ResType = CInt(_termArray(16).ParagraphValues(0))
        ' Options 1 and 3 pick SSType 1, and options 2 and 4 pick SSType 2. Only options 1 and 2
        ' are hierarchical. Any other value gives SSType 0, which later turns off the subset and
        ' step reports and turns on the likelihood-table and full-model options.
        Select Case _termArray(11).ParagraphValues(0)
        Case 1 : GeoRegSum.SSType = 1 : GeoRegSum.Hierarchical = 1
        Case 2 : GeoRegSum.SSType = 2 : GeoRegSum.Hierarchical = 1
        Case 3 : GeoRegSum.SSType = 1 : GeoRegSum.Hierarchical = 0
        Case 4 : GeoRegSum.SSType = 2 : GeoRegSum.Hierarchical = 0
        Case Else : GeoRegSum.SSType = 0 : GeoRegSum.Hierarchical = 0
        End Select

        'Ignore Coding
        CellSpacing = CInt(_termArray(15).ParagraphValues(0))

        ' A setting of 1 maps to spacing 0 and every other value maps to 2. The format loop below
        ' uses this to pick the default wording for an empty choice.
        Select Case CellSpacing
        Case 1
            CellSpacing = 0
        Case Else
            CellSpacing = 2
        End Select


        'Choices
        Dim JM34 As Integer
        ReDim Formats(15)
        For JM34 = 1 To 15
            ' Takes the three-character chunk for this position and converts it to a number. For
            ' example, JM34 = 4 starts at character 10, reads "004" and gives 4, so format JM34 is
            ' read from slot JM34.
            Dim JM34Str As String = Mid("001002003004005006007008009010011012013014015", 1 + (JM34 - 1) * 3, 3)
            Dim JM34Str2 As Integer = CInt(Val(JM34Str))
            Dim JMInt As Integer = CInt(_termArray(JM34Str2).ParagraphValues(0))
            Select Case JMInt
            Case 0 'If the list is empty
                If (CellSpacing = 2) Then
                    Formats(JM34) = "Standard"
                Else
                    Formats(JM34) = "Difference"
                End If
            Case Else
                ' A nonzero choice is shifted down by one before it is used as the decimal-format
                ' index. A choice of 0 means no choice, and the default name depends on the
                ' spacing.
                Formats(JM34) = Reporting.IndexHelper.GetDecimalFormat(JMInt - 1, 20, True)

            End Select
        Next JM34


        ' Parses a list of numbers bounded by 0 and 1.7E+308. At most five are kept, and each is
        ' truncated with Int, so 2.7 becomes 2.
        GeoRegSum.NumECnts = Reporting.StringSplitter.GetNumberList(0, _termArray(18).ParagraphValues(0), GeoRegSum.ECnt, 0, 1.7E+308)
        If GeoRegSum.NumECnts > 5 Then GeoRegSum.NumECnts = 5
        For IC = 1 To GeoRegSum.NumECnts
            GeoRegSum.ECnt(IC) = Int(GeoRegSum.ECnt(IC))
        Next IC


        Reporting.MathHelper.GetDouble(_termArray(17).ParagraphValues(0), GeoRegSum.Exposure, LenG)
        ' A negative entry is treated as its magnitude.
        GeoRegSum.Exposure = System.Math.Abs(GeoRegSum.Exposure)

        Reporting.MathHelper.GetDouble(_termArray(5).ParagraphValues(0), GeoRegSum.Alpha, LenG)
        Reporting.MathHelper.GetDouble(_termArray(9).ParagraphValues(0), GeoRegSum.MinBetaChange, LenG)

        GeoRegSum.PhiFlag = CInt(_termArray(7).ParagraphValues(0))
        ' ZAlpha is the two-sided normal critical value. With Alpha 0.05 the quantile at 0.025 is
        ' about -1.96, so ZAlpha is 1.96 and CcStr formats 95.
        GeoRegSum.ZAlpha = System.Math.Abs(Reporting.NormalDistribution.ComputeNormalQuantile(GeoRegSum.Alpha / 2))
        GeoRegSum.CcStr = Reporting.ValueFormatter.FormatValue((100.0# * (1.0# - GeoRegSum.Alpha)), "")

        ' Values below 1 become 10 rather than 1, and values above 1000 are clamped to 1000. So 0
        ' gives 10 and 5000 gives 1000.
        GeoRegSum.MaxIterations = CDbl(_termArray(10).ParagraphValues(0))
        If GeoRegSum.MaxIterations < 1.0# Then GeoRegSum.MaxIterations = 10.0#
        If GeoRegSum.MaxIterations > 1000.0# Then GeoRegSum.MaxIterations = 1000.0#
        _missingCount = CInt(_termArray(14).ParagraphValues(0))


        'Dependent Variable
        Reporting.CellWriter.GetList(_termArray(1).ParagraphValues(0), 0, 0, XX0, YVars)
        ' Only the first response variable is used. An empty list stops the run with a message.
        If (XX0 > 1) Then
            XX0 = 1
        Else
            If XX0 = 0 Then
                GeoRegSum.FormError = "Y variable is missing."
                GoTo Combine6
            End If
        End If

        'The X list
        Reporting.CellWriter.GetList(_termArray(3).ParagraphValues(0), 0, 0, GeoRegSum.NumNXVars, _allFactors)
        ClassOption1 = CInt(_termArray(203).ParagraphValues(0))
        ClassOption2 = CInt(_termArray(204).ParagraphValues(0))
        Reporting.ModelBuilder2.ParseFactors(_termArray(98).ParagraphValues(0), ClassOption1, ClassOption2, GeoRegSum.NumCXVars, _classFactors, False, "")
        ' The X count includes both the numeric factors and the class factors that ParseFactors
        ' produced from slot 98 and the two class options.
        GeoRegSum.Model.NumXVars = GeoRegSum.NumNXVars + GeoRegSum.NumCXVars


        'Weight Variable (Frequency)
        Reporting.CellWriter.GetList(_termArray(4).ParagraphValues(0), 0, 0, GeoRegSum.NumFreqs, FreqFactors)
        ' Only the first frequency variable is kept, and likewise only the first time variable
        ' below.
        If GeoRegSum.NumFreqs > 1 Then GeoRegSum.NumFreqs = 1

        'Time Trend Variable
        Reporting.CellWriter.GetList(_termArray(2).ParagraphValues(0), 0, 0, GeoRegSum.NumTVars, TermFactors)
        If GeoRegSum.NumTVars > 1 Then GeoRegSum.NumTVars = 1

        ' The response goes right after all Xs. For example, 3 numeric and 2 class Xs put Y at 6,
        ' a frequency variable at 7 and a time variable at 8, or at 7 if there is no frequency
        ' variable.
        GeoRegSum.NumVars = GeoRegSum.Model.NumXVars + 1
        GeoRegSum.YPos = GeoRegSum.NumVars
        GeoRegSum.YVarNo = YVars(1).Var.VarNo
        GeoRegSum.YName = Reporting.ColumnWriter.FormatFactor(YVars(1), _missingCount, 0)

        ' The array is sized 0 to NumVars, and slot 0 is not filled here.
        ReDim GeoRegSum.Model.Vars(GeoRegSum.NumVars)

        k = 0
        For TC = 1 To GeoRegSum.NumNXVars
            k = k + 1
            GeoRegSum.Model.Vars(k) = CType(_allFactors(TC).Clone(), Reporting.Factors.FactorType)
            ' Fixed codes used here: 1 for numeric Xs, the response and the time variable, 2 for
            ' class Xs, and 4 for the frequency variable.
            GeoRegSum.Model.Vars(k).Fixed = 1
            ' The response may not appear among the Xs. The first match stops the whole build
            ' through Combine6.
            If _allFactors(TC).Var.VarNo = GeoRegSum.YVarNo Then
                GeoRegSum.FormError = "Response variable is also an X variable."
                GoTo Combine6
            End If
        Next TC
        For TC = 1 To GeoRegSum.NumCXVars
            k = k + 1
            GeoRegSum.Model.Vars(k) = CType(_classFactors(TC).Clone(), Reporting.Factors.FactorType)
            GeoRegSum.Model.Vars(k).Fixed = 2
            ' Class factors are re-typed so that they can hold text or numeric levels.
            GeoRegSum.Model.Vars(k).Var.InternalType = Enums._InternalType.TextOrNumeric
            If _classFactors(TC).Var.VarNo = GeoRegSum.YVarNo Then
                GeoRegSum.FormError = "Response variable is also an X variable."
                GoTo Combine6
            End If
        Next TC
        k = k + 1
        GeoRegSum.Model.Vars(k) = CType(YVars(1).Clone(), Reporting.Factors.FactorType)
        GeoRegSum.Model.Vars(k).Fixed = 1

        'Frequency Variable
        If GeoRegSum.NumFreqs > 0 Then
            GeoRegSum.NumVars = GeoRegSum.NumVars + 1
            ' Preserve grows the array by one while keeping the variables placed so far.
            ReDim Preserve GeoRegSum.Model.Vars(0 To GeoRegSum.NumVars)
            GeoRegSum.FPos = GeoRegSum.NumVars
            GeoRegSum.Model.Vars(GeoRegSum.FPos) = CType(FreqFactors(1).Clone(), Reporting.Factors.FactorType)
            GeoRegSum.FVarNo = FreqFactors(1).Var.VarNo
            GeoRegSum.FName = Reporting.ColumnWriter.FormatFactor(FreqFactors(1), _missingCount, 0)
            GeoRegSum.Model.Vars(GeoRegSum.FPos).Fixed = 4
        Else
            ' A position of 0 marks the absence of a frequency variable, and TPos does the same
            ' for the time variable.
            GeoRegSum.FPos = 0
        End If

        'Time Trend Variable
        If GeoRegSum.NumTVars > 0 Then
            GeoRegSum.NumVars = GeoRegSum.NumVars + 1
            ReDim Preserve GeoRegSum.Model.Vars(0 To GeoRegSum.NumVars)
            GeoRegSum.TPos = GeoRegSum.NumVars
            GeoRegSum.TName = Reporting.ColumnWriter.FormatFactor(TermFactors(1), _missingCount, 0)
            GeoRegSum.Model.Vars(GeoRegSum.NumVars) = CType(TermFactors(1).Clone(), Reporting.Factors.FactorType)
            GeoRegSum.TVarNo = TermFactors(1).Var.VarNo
            GeoRegSum.Model.Vars(GeoRegSum.TPos).Fixed = 1
        Else
            GeoRegSum.TPos = 0
        End If

        ' Only the response and the class factors are prepared. The class factors occupy positions
        ' NumNXVars + 1 through NumNXVars + NumCXVars.
        Call Reporting.CellWriter.PrepareFactor(GeoRegSum.Model.Vars(GeoRegSum.YPos))
        For TC = 1 To GeoRegSum.NumCXVars
            Call Reporting.CellWriter.PrepareFactor(GeoRegSum.Model.Vars(GeoRegSum.NumNXVars + TC))
        Next TC

        ReDim GeoRegSum.Model.VLab(0 To GeoRegSum.NumVars)
        GeoRegSum.Model.VLab(0) = "Blank"

        'Variable Names
        ReDim _valueTypes(0 To GeoRegSum.NumVars)
        ' Ends as the largest VarNo among all model variables. For example, VarNos 4, 9 and 2 give
        ' 9.
        _modelDegrees = 0
        For j = 1 To GeoRegSum.NumVars
            GeoRegSum.Model.VLab(j) = Reporting.ColumnWriter.FormatFactor(GeoRegSum.Model.Vars(j), _missingCount, 0)
            _valueTypes(j) = CType(GeoRegSum.Model.Vars(j).Var.Clone(), Reporting.DataTypes.ValueType)
            If _modelDegrees < GeoRegSum.Model.Vars(j).Var.VarNo Then
                _modelDegrees = GeoRegSum.Model.Vars(j).Var.VarNo
            End If
        Next j

        ' Slot values 0 to 3 map to orders 1 to 4, value 4 maps to 0 and value 5 maps to 5. Any
        ' other value leaves MaxOrder as it was.
        Select Case _termArray(110).ParagraphValues(0)
        Case 0 : GeoRegSum.Model.MaxOrder = 1
        Case 1 : GeoRegSum.Model.MaxOrder = 2
        Case 2 : GeoRegSum.Model.MaxOrder = 3
        Case 3 : GeoRegSum.Model.MaxOrder = 4
        Case 4 : GeoRegSum.Model.MaxOrder = 0
        Case 5 : GeoRegSum.Model.MaxOrder = 5
        End Select

        ' Standard orders build the term string automatically. Any other order takes a typed model
        ' string from slot 148, with its own maximum order from slot 128.
        Select Case GeoRegSum.Model.MaxOrder
        Case 0, 1, 2, 3, 4
            Reporting.ModelInitializer.InitializeModel(GeoRegSum.Model)
        Case Else
            GeoRegSum.Model.InModel = CStr(_termArray(148).ParagraphValues(0))
            GeoRegSum.Model.MaxOrder = CInt(Reporting.MathHelper.SafeVal(_termArray(128).ParagraphValues(0)))
        End Select

        ' The model string is upper-cased and stripped of spaces and tabs before it is expanded.
        ' ExpandModelString reports parse problems through Model.FormError.
        GeoRegSum.Model.InModel = UCase(GeoRegSum.Model.InModel)
        GeoRegSum.Model.InModel = Reporting.ValueFormatter.ReplaceText(GeoRegSum.Model.InModel, " ", "")
        GeoRegSum.Model.InModel = Reporting.ValueFormatter.ReplaceText(GeoRegSum.Model.InModel, vbTab, "")

        Call Reporting.LogLinearModelHelpers.ExpandModelString(GeoRegSum.Model)
        If Len(GeoRegSum.Model.FormError) > 0 Then
            GeoRegSum.FormError = GeoRegSum.Model.FormError
            GoTo Combine6
        End If

        ' Fewer than two counted rows stops the run, because filters would leave nothing to fit.
        _iterationLimit = Reporting.CellWriter.GetCount()
        If _iterationLimit < 2 Then
            GeoRegSum.FormError = "Check filters."
            GoTo Combine6
        End If


        Reporting.ProgressReporter.DoEvents()

        Call Reporting.ReportPrinter.ResetDocument(Report)


        ' The full model is forced only when no subset selection is active and either the
        ' likelihood table or the full-model report is requested. Those same two slots gate their
        ' reports further down.
        If (GeoRegSum.SSType = 0) And (_termArray(197).ParagraphValues(0) = 1 Or _termArray(198).ParagraphValues(0) = 1) Then
            _forceFullModel = 1
        Else
            _forceFullModel = 0
        End If


        InitializeRulers()

        Reporting.ProgressReporter.DoEvents()

        Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, "")

        ' PrepareSummary can set FormError, so the check right after it must stay before any
        ' fitting.
        Call PrepareSummary(GeoRegSum, SubModel)

        If Len(GeoRegSum.FormError) > 0 Then GoTo Combine6

        Call Reporting.ModelBuilder2.BuildColumnLabels(GeoRegSum.Model.NoInt, GeoRegSum.YPos, GeoRegSum.NumNXVars, GeoRegSum.Model)


        'PLACE AN INTERCEPT ('NOINT' SET TO 1)
        If GeoRegSum.Model.NoInt = 0 Then

            'SET UP VARIOUS VARIABLES FOR INTERCEPT ONLY
            GeoRegSum2 = CType(GeoRegSum.Clone(), GeoRegSumType)
            ' The fit runs on a copy of the summary, forced to have an intercept and exactly one
            ' active term. Its log-likelihood becomes LogLike0, the baseline stored in both the
            ' main summary and the submodel. When NoInt is 1 this fit is skipped and LogLike0 is
            ' left unset.
            GeoRegSum2.Model.Intercept = 1
            GeoRegSum2.Model.NoInt = 0

            GeoSubModel = CType(SubModel.Clone(), GeoSubModelType)
            GeoSubModel.NumActiveXs = 1

            Call RunFit(GeoRegSum2, GeoSubModel)

            SubModel.LogLike0 = GeoSubModel.LogLike
            GeoRegSum.LogLike0 = GeoSubModel.LogLike

        End If

        ' Runs on the full summary after the baseline is stored, and may report a model error
        ' through FormError.
        Call RunSelection(GeoRegSum, SubModel)

        If Len(GeoRegSum.FormError) > 0 Then GoTo Combine6


        'Model Characteristics
        '=====================
        Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, "")


        Report.Ptt.Title = "Regression Model"
        Report.Ptt.Line1a = "Dependent Variable"
        Report.Ptt.Line1b = GeoRegSum.YName
        ' The second title line is filled only when a frequency variable was set up. Otherwise it
        ' is blanked so that no earlier title text remains.
        If GeoRegSum.FVarNo > 0 Then
            Report.Ptt.Line2a = "Frequency Variable"
            Report.Ptt.Line2b = GeoRegSum.FName
        Else
            Report.Ptt.Line2a = ""
            Report.Ptt.Line2b = ""
        End If
        Report.Ptt.Line3a = ""
        Report.Ptt.Line3b = ""


        Reporting.ReportSettings.PageLayout.PageBreakFlag = 0


        If _termArray(196).ParagraphValues(0) <> 0 Then
            Call WriteSummary(GeoRegSum, SubModel)
        End If


        If _termArray(20).ParagraphValues(0) <> 0 Then

            WriteLikelihoodSection(GeoRegSum, SubModel)

        End If

        If _termArray(19).ParagraphValues(0) <> 0 Then
            WriteSummaryTable(GeoRegSum)
        End If

        ' The subset summary and the step report apply only when a subset method (SSType 1 or 2)
        ' is active.
        If _termArray(30).ParagraphValues(0) <> 0 And Not (GeoRegSum.SSType = 0) Then
            WriteSubsetSummary(GeoRegSum, SubModel)
        End If
        If _termArray(31).ParagraphValues(0) <> 0 And Not (GeoRegSum.SSType = 0) Then
            WriteStepReport(GeoRegSum)
        End If

        If _termArray(23).ParagraphValues(0) <> 0 Then
            WriteCoefficients(GeoRegSum, SubModel)
        End If
        If _termArray(25).ParagraphValues(0) <> 0 Then
            WriteEquation(GeoRegSum, SubModel)
        End If
        If _termArray(24).ParagraphValues(0) <> 0 Then
            WriteSubModelTable(GeoRegSum, SubModel)
        End If
        If _termArray(21).ParagraphValues(0) <> 0 Then

            Call WriteSummarySection(GeoRegSum, SubModel)
        End If
        If (GeoRegSum.SSType = 0) And _termArray(197).ParagraphValues(0) = 1 Then
            WriteLikelihoodTable(GeoRegSum, SubModel)
        End If
        If (GeoRegSum.SSType = 0) And _termArray(198).ParagraphValues(0) = 1 Then
            WriteFullModelReport(GeoRegSum, SubModel)
        End If
        ' This is the one section that is always written.
        WriteReport(GeoRegSum, SubModel)
        If _termArray(26).ParagraphValues(0) <> 0 Then
            WriteRows(GeoRegSum)
        End If
        If _termArray(27).ParagraphValues(0) <> 0 Then
            WriteSummaryTable(GeoRegSum, SubModel)
        End If
        If _termArray(29).ParagraphValues(0) <> 0 Then
            WriteProbabilityTable(GeoRegSum, SubModel)
        End If


        ' WritePictureSection below runs only if this value is above zero after the plots.
        _lastFormId = 0

        If _termArray(37).ParagraphValues(0) <> 0 Then
            ' Produces one plot per active term.
            For w = 1 To SubModel.NumActiveXs
                Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, "Subset " & w.ToString)


                ' The first term is skipped when the model has an intercept. The jump lands on
                ' Next, so it acts as a continue.
                If (GeoRegSum.Model.Intercept <> 0) And (w = 1) Then GoTo Combine5

                Reporting.ProgressReporter.DoEvents()
                SR = w - GeoRegSum.Model.Intercept
                BuildScatterPlot(GeoRegSum, SubModel, w, 6, 178, 179, 14)

Combine5:
            Next

        End If
        If _termArray(33).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, vbCrLf & (vbCrLf) & "All Possbile Models")
            ' Whole-run plots pass 0 as the term index, unlike the per-term loops.
            BuildScatterPlot(GeoRegSum, SubModel, 0, 3, 243, 244, 14)
        End If

        If _termArray(32).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, vbCrLf & (vbCrLf) & "Forward Selection")
            BuildScatterPlot(GeoRegSum, SubModel, 0, 4, 114, 115, 14)
        End If
        If _termArray(35).ParagraphValues(0) <> 0 Then
            Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, vbCrLf & (vbCrLf) & "Stepwise Regression")
            BuildScatterPlot(GeoRegSum, SubModel, 0, 1, 64, 65, 14)
        End If
        If _termArray(34).ParagraphValues(0) <> 0 Then
            ' Follows the same per-term pattern as the earlier loop, including skipping the first
            ' term when there is an intercept.
            For w = 1 To SubModel.NumActiveXs
                Reporting.NoteWriter.AppendText(_panelForm.RichTextBox_Notes, vbCrLf & (vbCrLf) & "Backward Elimination " & w.ToString)
                If (GeoRegSum.Model.Intercept <> 0) And (w = 1) Then GoTo Combine1

                Reporting.ProgressReporter.DoEvents()
                SR = w - GeoRegSum.Model.Intercept
                BuildScatterPlot(GeoRegSum, SubModel, w, 5, 255, 256, 14)

Combine1:
            Next w
        End If

        If _lastFormId > 0 Then
            Report.FirstSectionTitle = 1
            Reporting.ReportPrinter.WritePictureSection(_lastFormId, _labels(13), 13, 13, 3, _groupNames, ColumnWidth, _labels, Rulers, Sections, Report)
        End If

        Reporting.ReportPrinter.ReserveSectionSlots(NumSections, ColumnWidth, Sections, _labels)

        _panelForm.WriteProcSettingsReport(1, Report)


' Both normal completion and the error handler finish here, refreshing the page display and
' restoring the cursor.
combinations0:
        Reporting.ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

' The cursor is reset before the fatal-error message is shown. Resume then clears the error state
' and continues at the common exit.
ErrorHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Reporting.StringSplitter.ShowFatalError()

        Resume combinations0


' Input and model problems land here. The message is shown and the method ends without refreshing
' the page display.
Combine6:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox((GeoRegSum.FormError))

    End Sub
End Class
End Namespace
