' Reads a panel's settings into shared model state, builds a log-linear style best-subset model
' from them, and writes the report sections the settings ask for. Each setting is read from
' Values(0) of a numbered slot in LayerItems. The settings first fill the shared Data and
' Data.ReportData fields and the ordered variable list in ReportData.Vars. The model string is
' then expanded, and NULModelEstimate, the parameterless BuildModel overload and FitBestSubset run
' in that order. The output routines come last, each gated by a flag slot and most steered only by
' the shared Data.ModelType set just before the call. Validation failures jump to ERRS with a
' message, and runtime errors go through PROC_ERR.
Namespace Reporting
Partial Friend NotInheritable Class BestSubsetSelector

	''' <summary>
	''' NCodes is kept as LayerItems and Frm as ParentPanel, so every later step and helper reads
	''' these fields rather than the arguments; Ref only selects which labels LoadLabels puts into
	''' LineNames.
	''' </summary>
	Friend Sub BuildModel(ByRef Ref As Integer, ByRef NCodes() As ReportTypes.CellRecord, ByRef Frm As FENBEFEN.PanelFrm)
        LayerItems = NCodes
        ParentPanel = Frm
        ReportPrinter.InitializeRuler(Report.TitleRuler)
        UpperBound = Math.Log(10000)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ValueTools.LoadLabels(Ref, LineNames)
        ' The handler is armed only from here on, so an error in the setup lines above propagates
        ' to the caller instead of reaching PROC_ERR.
        On Error GoTo PROC_ERR

        Data.ReportData.Intercept = Math.Abs(LayerItems(126).Values(0))
        ' With slot 126 holding 0 or 1 the two flags are complementary: Intercept 1 gives NoInt 0,
        ' and Intercept 0 gives NoInt 1.
        Data.ReportData.NoInt = Math.Abs(1 - Data.ReportData.Intercept)
        Data.ModelID = CInt(MathHelper.ReadDouble(LayerItems(26).Values(0)))

        ' Slot 4 picks the predictor count and subtype: 1 gives (1,1), 2 gives (2,1), 3 gives
        ' (1,0), 4 gives (2,0), and any other value gives NPred 0. NPred 0 later routes output to
        ' the default and extended summaries instead of the summary and detail sections.
        Select Case LayerItems(4).Values(0)
            Case 1
                Data.NPred = 1
                Data.modelSubtype = 1
            Case 2
                Data.NPred = 2
                Data.modelSubtype = 1
            Case 3
                Data.NPred = 1
                Data.modelSubtype = 0
            Case 4
                Data.NPred = 2
                Data.modelSubtype = 0
            Case Else
                Data.NPred = 0
                Data.modelSubtype = 0
        End Select

        Data.DepVar = CInt(MathHelper.ReadDouble(LayerItems(125).Values(0)))
        Data.YCol = CInt(MathHelper.ReadDouble(LayerItems(7).Values(0)))
        MathHelper.ParseNumber(LayerItems(169).Values(0), Data.Prob, RightMargin)
        MathHelper.ParseNumber(LayerItems(19).Values(0), Data.ConstVar, RightMargin)
        ' The absolute value makes the critical value positive whichever tail the quantile comes
        ' from; ConstLev is the matching percentage, for example ConstVar 0.05 gives 100 * 0.95 =
        ' 95.
        Data.X2Const = Math.Abs(NormalDistribution.ComputeNormalQuantile(Data.ConstVar / 2))
        Data.ConstLev = Format(100 * (1 - Data.ConstVar), StringTable.GetString(896495))
        ' Slot 11 equal to 1 selects format index 0, and any other value selects 2; the seven text
        ' fields below are formatted with that index.
        DefaultIndex = CInt(LayerItems(11).Values(0))
        If DefaultIndex = 1 Then
            DefaultIndex = 0
        Else
            DefaultIndex = 2
        End If
        With Me
            .NoteText = ValueFormatter.GetFormat(LayerItems(27).Values(0), DefaultIndex)
            .InputFilePath = ValueFormatter.GetFormat(LayerItems(28).Values(0), DefaultIndex)
            .ExportFileName = ValueFormatter.GetFormat(LayerItems(29).Values(0), DefaultIndex)
            .ErrorMessage = ValueFormatter.GetFormat(LayerItems(30).Values(0), DefaultIndex)
            .LabelX = ValueFormatter.GetFormat(LayerItems(31).Values(0), DefaultIndex)
            .LabelY = ValueFormatter.GetFormat(LayerItems(32).Values(0), DefaultIndex)
            .OutputFilePath = ValueFormatter.GetFormat(LayerItems(44).Values(0), DefaultIndex)
        End With

        HeaderCount = CInt(LayerItems(9).Values(0))
        Turns = CInt(LayerItems(10).Values(0))
        Level = CInt(LayerItems(4).Values(0))

        ' ReferenceIndex is read from the same slot 7 as Data.YCol.
        ReferenceIndex = CInt(MathHelper.ReadDouble(LayerItems(7).Values(0)))
        ' X variables come from two sources: slot 3 fills BlockFactors and NXVars, and slot 21,
        ' with Seed and RunNumber, fills FactorTypes and NumX2Vars; together they must give at
        ' least one variable.
        CellWriter.ReadVariables(LayerItems(3).Values(0), 0, 0, Data.NXVars, BlockFactors)
        Seed = CInt(LayerItems(189).Values(0))
        RunNumber = CInt(LayerItems(190).Values(0))
        SpecParser.BuildFactors(LayerItems(21).Values(0), Seed, RunNumber, Data.NumX2Vars, FactorTypes)
        Data.ReportData.NumXVars = Data.NXVars + Data.NumX2Vars
        If Data.ReportData.NumXVars < 1 Then
            Data.ErrorMessage = StringTable.GetString(831706)
            GoTo ERRS
        End If
        ' Seed is reused here with the value from slot 195, and slot 1 must yield exactly one
        ' factor, which becomes the single Fixed = 3 entry of the variable list.
        Seed = CInt(LayerItems(195).Values(0))
        SpecParser.BuildFactors(LayerItems(1).Values(0), Seed, 0, Capacity, NestedFactors)
        If Capacity <> 1 Then
            Data.ErrorMessage = StringTable.GetString(1113878)
            GoTo ERRS
        End If
        CellWriter.ReadVariables(LayerItems(2).Values(0), 0, 0, Data.NEffectTypes, Factors)
        ' Only the first effect factor is ever used, so the count is clamped to 1 and the report
        ' title is taken from it.
        If Data.NEffectTypes > 0 Then
            Data.NEffectTypes = 1
            Me.ReportTitle = ColumnWriter.FormatFactor(Factors(1), HeaderCount, 0)
        End If
        CellWriter.ReadVariables(LayerItems(6).Values(0), 0, 0, Data.NDMCodes, TreatmentFactors)
        ' As with the effect factor, only the first treatment factor is used, so its count is
        ' clamped to 1.
        If Data.NDMCodes > 0 Then
            Data.NDMCodes = 1
        End If
        ' Vars layout: 1..NXVars (Fixed 1), then the NumX2Vars entries (Fixed 2), then the nested
        ' factor at NAllVD1 (Fixed 3), then the optional effect and treatment entries (Fixed 4).
        ' Example: 3 and 2 X variables with both options give NAllVD1 6, OnVar 7, NVarD1 8 and
        ' ResVar 8.
        Data.NVarD1 = Data.NXVars + Data.NumX2Vars + 1 + Data.NEffectTypes + Data.NDMCodes
        Data.NAllVD1 = Data.NXVars + Data.NumX2Vars + 1
        If Data.NDMCodes > 0 Then
            Data.ResVar = Data.NVarD1
        Else
            Data.ResVar = 0
        End If
        Data.OnVar = Data.NXVars + Data.NumX2Vars + 1 + Data.NEffectTypes
        ' The upper bound NVarD1 leaves index 0 unused in Vars, while VLab(0) receives a fixed
        ' label.
        ReDim Data.ReportData.Vars(Data.NVarD1)
        FirstIndex = 0
        For Width = 1 To Data.NXVars
            FirstIndex = FirstIndex + 1
            Data.ReportData.Vars(FirstIndex) = CType(BlockFactors(Width).Clone(), Factors.FactorType)
            Data.ReportData.Vars(FirstIndex).Fixed = 1
        Next Width
        For Width = 1 To Data.NumX2Vars
            FirstIndex = FirstIndex + 1
            Data.ReportData.Vars(FirstIndex) = CType(FactorTypes(Width).Clone(), Factors.FactorType)
            Data.ReportData.Vars(FirstIndex).Fixed = 2
        Next Width
        FirstIndex = FirstIndex + 1
        Data.ReportData.Vars(FirstIndex) = CType(NestedFactors(1).Clone(), Factors.FactorType)
        Data.ReportData.Vars(FirstIndex).Fixed = 3
        If Data.NEffectTypes > 0 Then
            FirstIndex = FirstIndex + 1
            Data.ReportData.Vars(FirstIndex) = CType(Factors(1).Clone(), Factors.FactorType)
            Data.ReportData.Vars(FirstIndex).Fixed = 4
        End If
        If Data.NDMCodes > 0 Then
            FirstIndex = FirstIndex + 1
            Data.ReportData.Vars(FirstIndex) = CType(TreatmentFactors(1).Clone(), Factors.FactorType)
            Data.ReportData.Vars(FirstIndex).Fixed = 4
        End If
        ' Rank counts the X variables plus one.
        Rank = Data.ReportData.NumXVars + 1
        CurrentIndex = 0
        ' The nested factor's VarNo must not match any X variable; a match sets the flag and stops
        ' the run with an error.
        For FirstIndex = 1 To Data.ReportData.NumXVars
            If NestedFactors(1).Var.VarNo = Data.ReportData.Vars(FirstIndex).Var.VarNo Then CurrentIndex = 1
        Next FirstIndex
        If CurrentIndex = 1 Then
            Data.ErrorMessage = StringTable.GetString(1108065)
            GoTo ERRS
        End If
        ReDim Data.ReportData.VLab(Data.NVarD1)
        Data.ReportData.VLab(0) = StringTable.GetString(387269)
        ' The nested entry and each second-kind X entry are prepared here; the same positions are
        ' marked TextOrNumeric in the loop below.
        CellWriter.PrepareFactor(Data.ReportData.Vars(Data.NAllVD1))
        For Width = 1 To Data.NumX2Vars
            CellWriter.PrepareFactor(Data.ReportData.Vars(Data.NXVars + Width))
        Next Width
        ReDim Values(Data.NVarD1)
        IterationLimit = 0
        For Width = 1 To Data.NVarD1
            Data.ReportData.VLab(Width) = ColumnWriter.FormatFactor(Data.ReportData.Vars(Width), HeaderCount, 0)
            Values(Width) = CType(Data.ReportData.Vars(Width).Var.Clone(), DataTypes.ValueType)
            If Width = Data.NAllVD1 Then Values(Width).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            If Width > Data.NXVars And Width <= Data.ReportData.NumXVars Then Values(Width).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            ' IterationLimit ends as the largest VarNo across all entries of the variable list.
            If IterationLimit < Data.ReportData.Vars(Width).Var.VarNo Then
                IterationLimit = Data.ReportData.Vars(Width).Var.VarNo
            End If
        Next Width
        Data.ReportData.MaxOrder = CInt(LayerItems(22).Values(0))
        ' MaxOrder 0 to 4 builds the default model. Any other value takes the model string from
        ' slot 23 and replaces MaxOrder with the number in slot 24.
        Select Case Data.ReportData.MaxOrder
            Case 0, 1, 2, 3, 4
                ModelInitializer.BuildDefaultModel(Data.ReportData)
            Case Else
                Data.ReportData.InModel = CStr(LayerItems(23).Values(0))
                Data.ReportData.MaxOrder = CInt(MathHelper.ReadDouble(LayerItems(24).Values(0)))
        End Select
        LogLinearModelHelpers.ExpandModelString(Data.ReportData)
        ' ExpandModelString reports a malformed model through FormError, and a non-empty value
        ' aborts the run with that text.
        If Len(Data.ReportData.FormError) > 0 Then
            Data.ErrorMessage = Data.ReportData.FormError
            GoTo ERRS
        End If
        ' Slot 25 set to 1 only writes the expanded model back to slot 23 and the panel text, then
        ' exits without fitting; this path skips PROC_EXIT, so no page refresh happens.
        If LayerItems(25).Values(0) = 1 Then
            LayerItems(23).Values(0) = Data.ReportData.OutModel
            TableBuilder.SetPanelText(23, Data.ReportData.OutModel, ParentPanel)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If
        Category = CInt(LayerItems(12).Values(0))
        SectionCount = CInt(LayerItems(20).Values(0))
        ' ModelTUCode is set when any of slots 5, 128, 138 or 139 is 1; these are the same flags
        ' that later trigger WriteAllSections, DoStandardErrors, DoStandardVariances and
        ' DoLSiRvsDF.
        If LayerItems(5).Values(0) = 1 Or LayerItems(128).Values(0) = 1 Or LayerItems(138).Values(0) = 1 Or LayerItems(139).Values(0) = 1 Then
            Data.ModelTUCode = 1
        Else
            Data.ModelTUCode = 0
        End If
        Multiplier = 0
        ' Slot 43 also triggers ProcessThreeRowBlocks with ModelType 8 further down.
        If LayerItems(43).Values(0) = 1 Then
            Data.EMSMeans = 1
        Else
            Data.EMSMeans = 0
        End If
        Data.NActiveXs = 0
        ReportPrinter.ResetDocument(Report)
        ' StyleIndex becomes 1 when either the default summary flag (38) or the extended summary
        ' flag (168) is set.
        If (LayerItems(38).Values(0) = 0 And LayerItems(168).Values(0) = 0) Then
            StyleIndex = 0
        Else
            StyleIndex = 1
        End If
        ' Only the build and fit steps are checked for an error message, and both checks come
        ' before any report section is written.
        NULModelEstimate()
        BuildModel()
        If Len(Data.ErrorMessage) > 0 Then GoTo ERRS
        FitBestSubset()
        If Len(Data.ErrorMessage) > 0 Then GoTo ERRS
        FillLabel()

        If LayerItems(36).Values(0) = 1 Then FillMainTable()
        If LayerItems(37).Values(0) = 1 Then FillSecondaryReport()

        If LayerItems(12).Values(0) = 1 And Data.NPred <> 0 Then WriteSummarySection()
        If LayerItems(127).Values(0) = 1 And Data.NPred <> 0 Then WriteDetailSection()
        ' These output routines take no arguments, so the variant each one produces reaches it
        ' only through Data.ModelType, set just before the call.
        If LayerItems(33).Values(0) = 1 Then
            Data.ModelType = 1
            PrintModelStep()
        End If
        If LayerItems(34).Values(0) = 1 Then
            Data.ModelType = 2
            PrintModelStep()
        End If
        If LayerItems(35).Values(0) = 1 Then
            Data.ModelType = 3
            PrintModelStep()
        End If
        If LayerItems(188).Values(0) = 1 Then BuildFullReport()
        If Data.NPred = 0 Then
            If LayerItems(38).Values(0) = 1 Then WriteDefaultSummary()
            If LayerItems(168).Values(0) = 1 Then WriteExtendedSummary()
        End If
        If LayerItems(20).Values(0) = 1 Then
            Data.ModelType = 1
            BuildMatrixTable()
        End If
        If LayerItems(166).Values(0) = 1 And Data.ResVar > 0 Then
            Data.ModelType = 2
            BuildMatrixTable()
        End If
        If LayerItems(5).Values(0) = 1 Then WriteAllSections()
        WriteModelSheet()

        ' Code 4 runs the diagnostics twice, first with type 2 and then with type 3.
        Select Case LayerItems(13).Values(0)
            Case 1
                Data.ModelType = 1
                RunDiagnostics()
            Case 2
                Data.ModelType = 2
                RunDiagnostics()
            Case 3
                Data.ModelType = 3
                RunDiagnostics()
            Case 4
                Data.ModelType = 2
                RunDiagnostics()
                Data.ModelType = 3
                RunDiagnostics()
        End Select

        ' Code 4 writes two block sets, types 5 and 6; slot 167 below uses the same pattern with
        ' types 15 and 16.
        Select Case LayerItems(39).Values(0)
            Case 1
                Data.ModelType = 4
                BuildFiveRowBlocks()
            Case 2
                Data.ModelType = 5
                BuildFiveRowBlocks()
            Case 3
                Data.ModelType = 6
                BuildFiveRowBlocks()
            Case 4
                Data.ModelType = 5
                BuildFiveRowBlocks()
                Data.ModelType = 6
                BuildFiveRowBlocks()
        End Select
        Select Case LayerItems(167).Values(0)
            Case 1
                Data.ModelType = 14
                BuildFiveRowBlocks()
            Case 2
                Data.ModelType = 15
                BuildFiveRowBlocks()
            Case 3
                Data.ModelType = 16
                BuildFiveRowBlocks()
            Case 4
                Data.ModelType = 15
                BuildFiveRowBlocks()
                Data.ModelType = 16
                BuildFiveRowBlocks()
        End Select
        If LayerItems(42).Values(0) = 1 Then
            Data.ModelType = 7
            RunDiagnostics()
        End If
        If LayerItems(43).Values(0) = 1 Then
            Data.ModelType = 8
            ProcessThreeRowBlocks()
        End If
        If LayerItems(45).Values(0) = 1 Then
            Data.ModelType = 9
            ProcessRowsExceptFixed()
        End If
        If LayerItems(46).Values(0) = 1 Then
            Data.ModelType = 10
            ProcessRowsExceptFixed()
        End If
        ' Multiplier is cleared before the plot loops, so only what the following steps leave in
        ' it decides whether the picture section is written.
        Multiplier = 0
        ' Each active X index from SubModel.IXD is plotted, except index 1 when the intercept is
        ' on. This loop sets no ModelType, so it runs with whatever value the previous step left.
        If LayerItems(50).Values(0) = 1 Then
            For Height = 1 To SubModel.NumActiveXs
                Data.ActV = SubModel.IXD(Height)
                If Not (Data.ReportData.Intercept = 1 And Data.ActV = 1) Then
                    ProgressReporter.DoEvents()
                    FillPlotParameters(Data.ActV, 3, 104, 105, 9)
                End If
            Next Height
        End If
        If LayerItems(47).Values(0) = 1 Then
            NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(1108240))
            Data.ModelType = 0
            For Height = 1 To SubModel.NumActiveXs
                Data.ActV = SubModel.IXD(Height)
                If Not (Data.ReportData.Intercept = 1 And Data.ActV = 1) Then
                    ProgressReporter.DoEvents()
                    FillPlotParameters(Data.ActV, 0, 108, 109, 9)
                End If
            Next Height
        End If
        If LayerItems(51).Values(0) = 1 Then
            NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(1108293))
            Data.ModelType = 1
            For Height = 1 To SubModel.NumActiveXs
                Data.ActV = SubModel.IXD(Height)
                If Not (Data.ReportData.Intercept = 1 And Data.ActV = 1) Then
                    ProgressReporter.DoEvents()
                    FillPlotParameters(Data.ActV, 1, 108, 109, 9)
                End If
            Next Height
        End If
        If LayerItems(52).Values(0) = 1 Then
            Data.ModelType = 2
            NoteWriter.AppendText(ParentPanel.RichTextBox_Notes, StringTable.GetString(1108364))
            For Height = 1 To SubModel.NumActiveXs
                Data.ActV = SubModel.IXD(Height)
                If Not (Data.ReportData.Intercept = 1 And Data.ActV = 1) Then
                    ProgressReporter.DoEvents()
                    FillPlotParameters(Data.ActV, 2, 108, 109, 9)
                End If
            Next Height
        End If

        If LayerItems(128).Values(0) = 1 Then DoStandardErrors()
        If LayerItems(138).Values(0) = 1 Then DoStandardVariances()
        If LayerItems(139).Values(0) = 1 Then DoLSiRvsDF()
        ' The picture section is written only when the earlier steps leave Multiplier positive; it
        ' uses LineNames(19) as its title.
        If Multiplier > 0 Then
            Report.FirstSectionTitle = 1
            ReportPrinter.WritePictureSection(Multiplier, LineNames(19), 19, 19, 3, Headers, SectionCount2, LineNames, Rulers, Sections, Report)
        End If
        ' Section slots and the settings report are written only on the normal path; both error
        ' labels skip them.
        ReportPrinter.ReserveSectionSlots(ColorIndex, SectionCount2, Sections, LineNames)
        ParentPanel.WriteProcSettingsReport(1, Report)

' PROC_EXIT is reached by falling through the normal path or by Resume from PROC_ERR; either way
' the page display refreshes and the cursor is reset.
PROC_EXIT:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

' For runtime errors the cursor is reset and a fatal error is shown. Resume then clears the error
' state and continues at PROC_EXIT.
PROC_ERR:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()

        Resume PROC_EXIT
' ERRS is reached only by GoTo after a validation or fitting message; it shows that message and
' ends without refreshing the page display.
ERRS:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(Data.ErrorMessage)
	End Sub
End Class
End Namespace
