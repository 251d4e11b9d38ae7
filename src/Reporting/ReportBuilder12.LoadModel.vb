' Reads the analysis settings from a positional array of cell records, checks the chosen variables
' and model formula, fits the model and then writes whichever tables, stored predictions,
' diagnostics and plots the settings turn on. Settings flow from _bandItems into _dataSet fields,
' format strings and the ordered Vars, VLab and _valueItems arrays, which the later steps share.
' InitializeModel, BuildObservations, FitModel and FillLabel must run in that order before any
' output step. Many output steps take no arguments and act on the _dataSet.ModelType value set
' just before each call. Input problems jump to a label that shows _dataSet.ErrorMessage, and
' runtime errors go to a separate handler.
Option Strict Off
Option Explicit On
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder12
        Friend Sub LoadModel(ByRef Folder As Integer, ByRef strCols() As ReportTypes.CellRecord, ByRef PanelForm As FENBEFEN.PanelFrm)

            Dim strFctr As String

            ' Every setting is read from a fixed index of strCols and always through
            ' ParagraphValues(0), so the meaning of each option depends only on its position in
            ' this array.
            _bandItems = strCols
            _panelForm = PanelForm

            ' _maxValue is the natural log of 10000, about 9.21.
            ReportPrinter.InitializeRuler(_report.TitleRuler)

            _maxValue = System.Math.Log(10000.0#)

            ' The wait cursor set here is put back to Default on all three ways out: ExitPoint,
            ' SysError and WarningTooFewFactors.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ReportSettings.RulerCounter = 0
            ValueTools.InitializeNotes(Folder, _noteLines)

            ' The handler is installed only after the ruler and note setup, so an error raised in
            ' those earlier calls is not routed to SysError.
            On Error GoTo SysError

            ' Flips a 0/1 option: a stored 0 gives Intercept 1, and a stored 1 gives Intercept 0.
            ' NoInt is then always the opposite of Intercept.
            _dataSet.ReportData.Intercept = System.Math.Abs(_bandItems(126).ParagraphValues(0) - 1)
            _dataSet.ReportData.NoInt = System.Math.Abs(1 - _dataSet.ReportData.Intercept)
            _dataSet.ModelOption = CInt(MathHelper.ReadDouble(_bandItems(26).ParagraphValues(0)))
            ' Options 1 and 3 give contrast type 1, options 2 and 4 give type 2, and options 1 and
            ' 2 also set subtype 1. Any other value leaves ContrastType at 0, which later switches
            ' off the two contrast reports and switches on the base and extended tables.
            Select Case _bandItems(4).ParagraphValues(0)
                Case 1
                    _dataSet.ContrastType = 1 : _dataSet.modelSubtype = 1
                Case 2
                    _dataSet.ContrastType = 2 : _dataSet.modelSubtype = 1
                Case 3
                    _dataSet.ContrastType = 1 : _dataSet.modelSubtype = 0
                Case 4
                    _dataSet.ContrastType = 2 : _dataSet.modelSubtype = 0
                Case Else
                    _dataSet.ContrastType = 0 : _dataSet.modelSubtype = 0
            End Select

            _dataSet.ManualOverride = CInt(MathHelper.ReadDouble(_bandItems(125).ParagraphValues(0)))
            _dataSet.NullsOption = CInt(MathHelper.ReadDouble(_bandItems(7).ParagraphValues(0)))
            ' Both calls write into the same _parseStatus, so only the status from the second
            ' (Alpha) parse is left afterwards.
            MathHelper.ParseConfidence(_bandItems(169).ParagraphValues(0), _dataSet.AltAlpha, _parseStatus)
            MathHelper.ParseConfidence(_bandItems(19).ParagraphValues(0), _dataSet.Alpha, _parseStatus)
            ' For Alpha 0.05 the quantile at 0.025 is about -1.96, so ZValue becomes 1.96. The
            ' label below shows 100*(1-0.05) = 95.
            _dataSet.ZValue = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(_dataSet.Alpha / 2.0#))
            _dataSet.ConfidenceText = Format(100.0# * (1.0# - _dataSet.Alpha), StringTable.GetString(896495))
            DoubleFlag = _bandItems(11).ParagraphValues(0)
            ' A stored 1 maps to 0 and any other value maps to 2. The result is passed as the
            ' second argument to every GetFormat call below.
            If DoubleFlag = 1 Then DoubleFlag = 0 Else DoubleFlag = 2
            YFormat = ValueFormatter.GetFormat(_bandItems(27).ParagraphValues(0), DoubleFlag)
            _outputPath = ValueFormatter.GetFormat(_bandItems(28).ParagraphValues(0), DoubleFlag)
            _formatCode = ValueFormatter.GetFormat(_bandItems(29).ParagraphValues(0), DoubleFlag)
            _percentFormat = ValueFormatter.GetFormat(_bandItems(30).ParagraphValues(0), DoubleFlag)
            XFormat = ValueFormatter.GetFormat(_bandItems(31).ParagraphValues(0), DoubleFlag)
            _yLabel = ValueFormatter.GetFormat(_bandItems(32).ParagraphValues(0), DoubleFlag)
            _dfBetaFormat = ValueFormatter.GetFormat(_bandItems(44).ParagraphValues(0), DoubleFlag)
            HeaderLevels = _bandItems(9).ParagraphValues(0)
            _trialIndex = _bandItems(10).ParagraphValues(0)
            _pivotColumn = _bandItems(4).ParagraphValues(0)
            _sampleEnd = CInt(MathHelper.ReadDouble(_bandItems(7).ParagraphValues(0)))

            ' Fills FactorMissingCount and _interactionFactors from the text of item 3. These
            ' become the first group of X variables.
            CellWriter.ReadVariables(_bandItems(3).ParagraphValues(0), 0, 0, _dataSet.FactorMissingCount, _interactionFactors)
            _minIterations = _bandItems(189).ParagraphValues(0)
            _maxIterations = _bandItems(190).ParagraphValues(0)
            ' Item 21 holds the covariates, bounded by the limits from items 189 and 190. It sets
            ' CovariateCount and _factorList.
            ModelBuilder2.ParseFactors(_bandItems(21).ParagraphValues(0), _minIterations, _maxIterations, _dataSet.CovariateCount, _factorList, False, "")
            ' The model needs at least one X variable from the two groups together; zero leads to
            ' the warning exit.
            _dataSet.ReportData.NumXVars = _dataSet.FactorMissingCount + _dataSet.CovariateCount
            If _dataSet.ReportData.NumXVars < 1 Then
                _dataSet.ErrorMessage = StringTable.GetString(831706)
                GoTo WarningTooFewFactors
            End If
            ' _minIterations is reused as the lower bound for the response parse below, so the
            ' value read for the covariate parse no longer applies after this line.
            _minIterations = _bandItems(195).ParagraphValues(0)

            strFctr = _bandItems(1).ParagraphValues(0)
            ' The response text has one substring replaced before parsing; the replacement is made
            ' only when the text contains it.
            If strFctr.Contains(StringTable.GetString(37189)) Then
                strFctr = Replace(strFctr, StringTable.GetString(37189), StringTable.GetString(1107979))
            End If
            ModelBuilder2.ParseFactors(strFctr, _minIterations, 0, _dimensionCount, _blockFactors, False, "")

            ' Exactly one response variable is accepted, so both zero and more than one end at the
            ' warning exit.
            If _dimensionCount <> 1 Then
                _dataSet.ErrorMessage = StringTable.GetString(1113878)
                GoTo WarningTooFewFactors
            End If

            CellWriter.ReadVariables(_bandItems(2).ParagraphValues(0), 0, 0, _dataSet.BlockCount, Factors)
            ' does block design exist
            If _dataSet.BlockCount > 0 Then
                ' Only the first block variable is kept, whatever the parse returned. It also
                ' names the export file.
                _dataSet.BlockCount = 1 'ok for only one sub-experiment
                _exportFileName = ColumnWriter.FormatFactor(Factors(1), HeaderLevels, 0)
            End If

            CellWriter.ReadVariables(_bandItems(6).ParagraphValues(0), 0, 0, _dataSet.RandomCount, _tertiaryFactors)
            ' Like the block variable, at most one random factor is kept.
            If _dataSet.RandomCount > 0 Then _dataSet.RandomCount = 1
            ' Layout of Vars: X factors, then covariates, then the response, then the block and
            ' random slots if present. For example, with 2 factors, 1 covariate, a block and a
            ' random factor, TotalFactors is 6, ResponseIndex is 4, BlockIndex is 5 and
            ' RandomIndex is 6. Without a block, BlockIndex equals ResponseIndex.
            _dataSet.TotalFactors = _dataSet.FactorMissingCount + _dataSet.CovariateCount + 1 + _dataSet.BlockCount + _dataSet.RandomCount
            _dataSet.ResponseIndex = _dataSet.FactorMissingCount + _dataSet.CovariateCount + 1
            '' Set random factor
            If _dataSet.RandomCount > 0 Then
                _dataSet.RandomIndex = _dataSet.TotalFactors
            Else
                _dataSet.RandomIndex = 0
            End If
            _dataSet.BlockIndex = _dataSet.FactorMissingCount + _dataSet.CovariateCount + 1 +
                                  _dataSet.BlockCount
            ' Slot 0 is never filled by the loops below; they fill from index 1. _chartRows counts
            ' the next free slot and _precisionDigits serves as the loop counter.
            ReDim _dataSet.ReportData.Vars(_dataSet.TotalFactors)
            _chartRows = 0
            For _precisionDigits = 1 To _dataSet.FactorMissingCount
                _chartRows = _chartRows + 1
                _dataSet.ReportData.Vars(_chartRows) = _interactionFactors(_precisionDigits).Clone
                ' Fixed tags each slot's role: 1 for factors, 2 for covariates, 3 for the response
                ' and 4 for both the block and the random variable.
                _dataSet.ReportData.Vars(_chartRows).Fixed = 1
            Next
            For _precisionDigits = 1 To _dataSet.CovariateCount
                _chartRows = _chartRows + 1
                _dataSet.ReportData.Vars(_chartRows) = _factorList(_precisionDigits).Clone
                _dataSet.ReportData.Vars(_chartRows).Fixed = 2
            Next
            _chartRows = _chartRows + 1
            _dataSet.ReportData.Vars(_chartRows) = _blockFactors(1).Clone
            _dataSet.ReportData.Vars(_chartRows).Fixed = 3

            'For the block factor if it exists
            If _dataSet.BlockCount > 0 Then
                _chartRows = _chartRows + 1
                _dataSet.ReportData.Vars(_chartRows) = Factors(1).Clone
                _dataSet.ReportData.Vars(_chartRows).Fixed = 4
            End If
            If _dataSet.RandomCount > 0 Then
                _chartRows = _chartRows + 1
                _dataSet.ReportData.Vars(_chartRows) = _tertiaryFactors(1).Clone
                _dataSet.ReportData.Vars(_chartRows).Fixed = 4
            End If
            ' One column per X variable plus one more.
            _tableColumns = _dataSet.ReportData.NumXVars + 1

            _responseIsX = 0
            ' Rejects a model whose response variable, matched by VarNo, is also listed among the
            ' X variables. _responseIsX serves as the found flag.
            For _chartRows = 1 To _dataSet.ReportData.NumXVars
                If _blockFactors(1).Var.VarNo =
                _dataSet.ReportData.Vars(_chartRows).Var.VarNo Then _responseIsX = 1
            Next
            ' The scan above has no early exit, so the flag stays 1 once any match is found.
            If _responseIsX = 1 Then
                _dataSet.ErrorMessage =
                StringTable.GetString(1108065)
                GoTo WarningTooFewFactors
            End If

            ' VLab uses the same indexes as Vars; slot 0 holds a fixed string from the table.
            ReDim _dataSet.ReportData.VLab(_dataSet.TotalFactors)
            _dataSet.ReportData.VLab(0) = StringTable.GetString(387269)
            CellWriter.PrepareFactor(_dataSet.ReportData.Vars(_dataSet.ResponseIndex))

            ' Covariate slots run from FactorMissingCount+1 to FactorMissingCount+CovariateCount,
            ' which this offset addresses.
            For _precisionDigits = 1 To _dataSet.CovariateCount
                CellWriter.PrepareFactor(_dataSet.ReportData.Vars(_dataSet.FactorMissingCount + _precisionDigits))
            Next

            ReDim _valueItems(_dataSet.TotalFactors)
            _sampleStart = 0
            For _precisionDigits = 1 To _dataSet.TotalFactors
                _dataSet.ReportData.VLab(_precisionDigits) =
                ColumnWriter.FormatFactor(_dataSet.ReportData.Vars(_precisionDigits), HeaderLevels, 0)

                _valueItems(_precisionDigits) = _dataSet.ReportData.Vars(_precisionDigits).Var.Clone
                ' Both the response slot and the covariate slots, those after FactorMissingCount
                ' up to NumXVars, are marked TextOrNumeric in _valueItems. Factor, block and
                ' random slots keep the type copied from Vars.
                If _precisionDigits = _dataSet.ResponseIndex Then _
                _valueItems(_precisionDigits).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                If _precisionDigits > _dataSet.FactorMissingCount And
                _precisionDigits <= _dataSet.ReportData.NumXVars Then _
                _valueItems(_precisionDigits).InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric

                ' _sampleStart ends as the largest VarNo among all slots. For VarNos 3, 7 and 5 it
                ' becomes 7.
                If _sampleStart < _dataSet.ReportData.Vars(_precisionDigits).Var.VarNo Then
                    _sampleStart = _dataSet.ReportData.Vars(_precisionDigits).Var.VarNo
                End If
            Next

            ' Options 0 to 3 map to orders 1 to 4, option 4 maps to 0 and option 5 maps to 5. Any
            ' other value leaves MaxOrder as it was.
            Select Case _bandItems(22).ParagraphValues(0)
                Case 0 : _dataSet.ReportData.MaxOrder = 1
                Case 1 : _dataSet.ReportData.MaxOrder = 2
                Case 2 : _dataSet.ReportData.MaxOrder = 3
                Case 3 : _dataSet.ReportData.MaxOrder = 4
                Case 4 : _dataSet.ReportData.MaxOrder = 0
                Case 5 : _dataSet.ReportData.MaxOrder = 5
            End Select

            ' Orders 0 to 4 generate the model automatically. Otherwise the formula text comes
            ' from item 23 and the order from item 24.
            Select Case _dataSet.ReportData.MaxOrder
                Case 0, 1, 2, 3, 4
                    ModelInitializer.BuildFullModel(_dataSet.ReportData)
                Case Else
                    _dataSet.ReportData.InModel = _bandItems(23).ParagraphValues(0)
                    _dataSet.ReportData.MaxOrder = CInt(MathHelper.ReadDouble(_bandItems(24).ParagraphValues(0)))
            End Select
            ' The formula is upper-cased and two substrings are both replaced with the same text,
            ' so that they are expanded alike.
            _dataSet.ReportData.InModel = UCase(_dataSet.ReportData.InModel)
            _dataSet.ReportData.InModel = ValueFormatter.ReplaceText(_dataSet.ReportData.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
            _dataSet.ReportData.InModel = ValueFormatter.ReplaceText(_dataSet.ReportData.InModel, StringTable.GetString(327846), StringTable.GetString(50054))
            ' Return if model formula is incorrect
            LogLinearModelHelpers.ExpandModelString(_dataSet.ReportData)
            If Len(_dataSet.ReportData.FormError) > 0 Then
                _dataSet.ErrorMessage = _dataSet.ReportData.FormError
                GoTo WarningTooFewFactors
            End If
            ' _resultCount and _sectionIndex repeat items 12 and 20, which gate WriteSumReport and
            ' the first BuildTable below.
            _resultCount = _bandItems(12).ParagraphValues(0)
            _sectionIndex = _bandItems(20).ParagraphValues(0)

            ' PlotFlag is set when any of items 5, 128, 138 or 139 is on; these are the same items
            ' that later trigger WriteAllRows and the three curve plots.
            If _bandItems(5).ParagraphValues(0) = 1 Or
               _bandItems(128).ParagraphValues(0) = 1 Or
               _bandItems(138).ParagraphValues(0) = 1 Or
               _bandItems(139).ParagraphValues(0) = 1 Then
                _dataSet.PlotFlag = 1
            Else
                _dataSet.PlotFlag = 0
            End If
            _bootstrapCount = 0
            ' SubsetFlag mirrors item 43, which later also triggers ProcessActiveXBlocks.
            If _bandItems(43).ParagraphValues(0) = 1 Then _dataSet.SubsetFlag = 1 Else _
                    _dataSet.SubsetFlag = 0
            _dataSet.DoubleFlag = 0
            ReportPrinter.ResetDocument(_report)

            ' _resultCode is 1 when either item 38 or item 168 is on; those items gate
            ' WriteBaseTable and WriteExtendedTable below.
            If _bandItems(38).ParagraphValues(0) = 0 And _bandItems(168).ParagraphValues(0) = 0 Then
                _resultCode = 0
            Else
                _resultCode = 1
            End If

            Call InitializeModel()
            Call BuildObservations()
            ' Each setup step reports problems through ErrorMessage instead of raising an error,
            ' so the message is checked after BuildObservations and again after FitModel. Output
            ' runs only when both checks pass.
            If Len(_dataSet.ErrorMessage) > 0 Then GoTo WarningTooFewFactors

            Call FitModel()
            If Len(_dataSet.ErrorMessage) > 0 Then GoTo WarningTooFewFactors
            Call FillLabel()

            If _bandItems(36).ParagraphValues(0) = 1 Then WriteSummary()
            If _bandItems(37).ParagraphValues(0) = 1 Then BuildSummaryReport()
            If _bandItems(12).ParagraphValues(0) = 1 And _dataSet.ContrastType <> 0 Then WriteSumReport()
            If _bandItems(127).ParagraphValues(0) = 1 And _dataSet.ContrastType <> 0 Then WriteDetailReport()

            ' StorePredictions takes no arguments; its kind is chosen by setting ModelType to 1, 2
            ' or 3 before each call. Several kinds may run in one pass.
            If (_bandItems(33).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 1
                StorePredictions()
            End If
            If (_bandItems(34).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 2
                StorePredictions()
            End If
            If (_bandItems(35).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 3
                StorePredictions()
            End If

            If (_bandItems(188).ParagraphValues(0) = 1) Then
                WriteDetailSheet()
            End If

            If (_dataSet.ContrastType = 0) Then
                If _bandItems(38).ParagraphValues(0) = 1 Then
                    WriteBaseTable()
                End If
                If (_bandItems(168).ParagraphValues(0) = 1) Then
                    WriteExtendedTable()
                End If
            End If

            If (_bandItems(20).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 1
                BuildTable()
            End If

            ' The second table kind is built only when a random factor exists, because RandomIndex
            ' is 0 otherwise.
            If (_bandItems(166).ParagraphValues(0) = 1) And _dataSet.RandomIndex > 0 Then
                _dataSet.ModelType = 2
                BuildTable()
            End If

            If (_bandItems(5).ParagraphValues(0) = 1) Then
                WriteAllRows()
            End If
            ' WriteResults runs on every successful pass, whatever the options are.
            WriteResults()

            ' Option 4 runs diagnostic kinds 2 and then 3. The two blocks below follow the same
            ' pattern: option 4 runs kinds 5 then 6 for item 39, and kinds 15 then 16 for item
            ' 167.
            Select Case _bandItems(13).ParagraphValues(0)
                Case 1
                    _dataSet.ModelType = 1
                    WriteInfluenceDiagnostics()
                Case 2
                    _dataSet.ModelType = 2
                    WriteInfluenceDiagnostics()
                Case 3
                    _dataSet.ModelType = 3
                    WriteInfluenceDiagnostics()
                Case 4
                    _dataSet.ModelType = 2
                    WriteInfluenceDiagnostics()
                    _dataSet.ModelType = 3
                    WriteInfluenceDiagnostics()
            End Select

            Select Case _bandItems(39).ParagraphValues(0)
                Case 1
                    _dataSet.ModelType = 4
                    ProcessInBlocks()
                Case 2
                    _dataSet.ModelType = 5
                    ProcessInBlocks()
                Case 3
                    _dataSet.ModelType = 6
                    ProcessInBlocks()
                Case 4
                    _dataSet.ModelType = 5
                    ProcessInBlocks()
                    _dataSet.ModelType = 6
                    ProcessInBlocks()
            End Select

            Select Case _bandItems(167).ParagraphValues(0)
                Case 1
                    _dataSet.ModelType = 14
                    ProcessInBlocks()
                Case 2
                    _dataSet.ModelType = 15
                    ProcessInBlocks()
                Case 3
                    _dataSet.ModelType = 16
                    ProcessInBlocks()
                Case 4
                    _dataSet.ModelType = 15
                    ProcessInBlocks()
                    _dataSet.ModelType = 16
                    ProcessInBlocks()
            End Select

            If (_bandItems(42).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 7
                WriteInfluenceDiagnostics()
            End If
            If (_bandItems(43).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 8
                ProcessActiveXBlocks()
            End If
            If (_bandItems(45).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 9
                ProcessSkippingExcluded()
            End If
            If (_bandItems(46).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 10
                ProcessSkippingExcluded()
            End If
            ' Reset here so the check before WritePictureSection reflects only the plot steps that
            ' follow.
            _bootstrapCount = 0

            If (_bandItems(50).ParagraphValues(0) = 1) Then
                ' Loops over the indexes of the active X columns in _subModel. When an intercept
                ' is present, column 1 is skipped. The second argument chooses the plot variant: 3
                ' here, and 0, 1 and 2 in the three loops that follow.
                For _activeXIndex = 1 To _subModel.NumActiveXs
                    _dataSet.CurrentX = _subModel.ActiveIndex(_activeXIndex)
                    If Not (_dataSet.ReportData.Intercept = 1 And _dataSet.CurrentX = 1) Then
                        ' DoEvents keeps the form responsive between plots.
                        ProgressReporter.DoEvents()
                        WritePredictionPlot(_dataSet.CurrentX, 3, 104, 105, 9)
                    End If
                Next
            End If

            If (_bandItems(47).ParagraphValues(0) = 1) Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1108240))
                _dataSet.ModelType = 0
                For _activeXIndex = 1 To _subModel.NumActiveXs
                    _dataSet.CurrentX = _subModel.ActiveIndex(_activeXIndex)
                    If Not (_dataSet.ReportData.Intercept = 1 And _dataSet.CurrentX = 1) Then
                        ProgressReporter.DoEvents()
                        WritePredictionPlot(_dataSet.CurrentX, 0, 108, 109, 9)
                    End If
                Next
            End If

            If (_bandItems(51).ParagraphValues(0) = 1) Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1108293))
                _dataSet.ModelType = 1
                For _activeXIndex = 1 To _subModel.NumActiveXs
                    _dataSet.CurrentX = _subModel.ActiveIndex(_activeXIndex)
                    If Not (_dataSet.ReportData.Intercept = 1 And _dataSet.CurrentX = 1) Then
                        ProgressReporter.DoEvents()
                        WritePredictionPlot(_dataSet.CurrentX, 1, 108, 109, 9)
                    End If
                Next
            End If

            If (_bandItems(52).ParagraphValues(0) = 1) Then
                _dataSet.ModelType = 2
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1108364))
                For _activeXIndex = 1 To _subModel.NumActiveXs
                    _dataSet.CurrentX = _subModel.ActiveIndex(_activeXIndex)
                    If Not (_dataSet.ReportData.Intercept = 1 And _dataSet.CurrentX = 1) Then
                        ProgressReporter.DoEvents()
                        WritePredictionPlot(_dataSet.CurrentX, 2, 108, 109, 9)
                    End If
                Next
            End If

            If (_bandItems(128).ParagraphValues(0) = 1) Then WriteRocCurve()
            If (_bandItems(138).ParagraphValues(0) = 1) Then WriteSensitivitySpecificityPlot()
            If (_bandItems(139).ParagraphValues(0) = 1) Then WriteSensitivitySumPlot()

            ' The picture section is written only when _bootstrapCount is above zero after the
            ' plot steps; it is reset just above.
            If (_bootstrapCount > 0) Then
                _report.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_bootstrapCount, _noteLines(19), 19, 19, 3, _plotLabels, _sectionCount, _noteLines, _rulers, _sectionList, _report)
            End If
            ' Runs on every successful pass, after all sections have been added.
            ReportPrinter.ReserveSectionSlots(_bitMask, _sectionCount, _sectionList, _noteLines)
            _panelForm.WriteProcSettingsReport(1, _report)
' Both normal completion and SysError, through Resume, come here, so the page display is refreshed
' on both.
ExitPoint:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
SysError:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' After the fatal error message, Resume ExitPoint clears the error state and continues
            ' the normal exit path.
            StringSplitter.ShowFatalError()
            Resume ExitPoint
' Input-check failures restore the cursor and show the message, then leave the method without the
' page refresh done at ExitPoint.
WarningTooFewFactors:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(_dataSet.ErrorMessage)
        End Sub
    End Class
End Namespace
