' Reads the settings panel's cell records into the shared analysis state, checks the chosen
' variables, then writes the report sections that the cells switch on. Control runs in a fixed
' order: it derives settings from cells, builds Report.Vars (covariates, then factors, then the
' single-column roles), configures the model, checks the observation count, builds records, runs
' stepwise selection, and finally calls each optional writer whose cell is nonzero. Fields such as
' _analysis, _chartSeries, _catIndex, _reportMode and _pictureCount are shared with the other
' members of the class, so later steps read what earlier steps set. A check that fails with a
' message jumps to VarError, and an unexpected runtime error jumps to UnExpectedError.
Namespace Reporting
    Partial Friend NotInheritable Class CoxReportBuilder

        ''' <summary>
        ''' The arguments are kept in fields so the other members can read them. Each setting is
        ''' taken from element 0 of pDataValue of the cell record with that index.
        ''' </summary>
        Friend Sub LoadPanelData(ByRef procIndex As Integer, _
                     ByRef data As ReportTypes.CellRecord(), _
                     ByRef panel As FENBEFEN.PanelFrm)

            _chartSeries = data
            _panel = panel

            ReportPrinter.InitializeRuler(_document.TitleRuler)
            ' _sections gets slots 0 and 1 here; WritePictureSection and ReserveSectionSlots later
            ' receive it.
            ReDim _sections(1) ' Output sections.

            ' The cursor is set back to Default on every exit: the normal end, the early return
            ' after the model text is written, UnExpectedError and VarError.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor 'Show the hourglass cursor.

            ReportSettings.RulerCounter = 0

            ' Both arrays get indices 0 to 4; _labelNames is later passed to WritePictureSection.
            ReDim _groupLabels(4)
            ReDim _labelNames(4)

            ' Statements above this line are not covered. After it, a runtime error shows a fatal
            ' error and resumes at ExitSubProcedure, so the page display is still refreshed.
            On Error GoTo UnExpectedError

            ValueTools.LoadTermNames(procIndex, _termNames)

            _analysis.ErrorFlag = 1

            _analysis.MaxIterations = _chartSeries(7).pDataValue(0)
            _analysis.N1 = _chartSeries(17).pDataValue(0)
            _analysis.N2 = _chartSeries(20).pDataValue(0)
            _analysis.VarRatio = _chartSeries(3).pDataValue(0)
            _analysis.Report.Intercept = 0
            _analysis.Report.NoInt = 1
            _analysis.VarS1 = MathHelper.ReadDouble(_chartSeries(212).pDataValue(0))
            _analysis.VarS2 = MathHelper.ReadDouble(_chartSeries(188).pDataValue(0))
            ' Factor2Label is a sum of absolute values, so it is zero only when both cells are
            ' zero. FixUseR below depends on that.
            _analysis.Factor2Label = Math.Abs(_chartSeries(32).pDataValue(0)) + Math.Abs(_chartSeries(29).pDataValue(0))

            ' The second test runs after this one, so when both match, 2 wins. For example, cell
            ' 27 = -1 and cell 34 = 1 gives FixUseF = 2.
            If Math.Abs(_chartSeries(27).pDataValue(0)) = 1 Or Math.Abs(_chartSeries(33).pDataValue(0)) = 1 Then
                _analysis.FixUseF = 1
            End If

            If Math.Abs(_chartSeries(34).pDataValue(0)) = 1 Or Math.Abs(_chartSeries(35).pDataValue(0)) = 1 Then
                _analysis.FixUseF = 2
            End If

            ' F sums the signed values of the same cells that switch on the output writers further
            ' down. After the optional group below, it is reduced to a 0/1 flag.
            _analysis.F = _
            _chartSeries(26).pDataValue(0) + _
            _chartSeries(27).pDataValue(0) + _
            _chartSeries(28).pDataValue(0) + _
            _chartSeries(29).pDataValue(0)

            _analysis.F = _analysis.F + _
                                                         _chartSeries(32).pDataValue(0) + _
                                                         _chartSeries(33).pDataValue(0) + _
                                                         _chartSeries(34).pDataValue(0) + _
                                                         _chartSeries(35).pDataValue(0)

            _analysis.F = _analysis.F + _
                                                         _chartSeries(36).pDataValue(0) + _
                                                         _chartSeries(37).pDataValue(0) + _chartSeries(16).pDataValue(0) + _chartSeries(48).pDataValue(0)
            ' Cells 171 to 176 count toward F, Factor2Label and FixUseF only when cell 50 is
            ' positive.
            If _chartSeries(50).pDataValue(0) > 0 Then
                _analysis.F = _analysis.F + _
                _chartSeries(171).pDataValue(0) + _
                _chartSeries(172).pDataValue(0) + _
                _chartSeries(173).pDataValue(0) + _
                _chartSeries(174).pDataValue(0)
                _analysis.F = _analysis.F + _
                                _chartSeries(176).pDataValue(0) + _chartSeries(175).pDataValue(0)
                _analysis.Factor2Label = Math.Abs(_chartSeries(173).pDataValue(0)) + _
                                                    _analysis.Factor2Label

                ' Cell 175 can set 1 only if nothing earlier set FixUseF. Cell 176 sets 2 whatever
                ' the prior value.
                If _analysis.FixUseF = 0 Then
                    If Math.Abs(_chartSeries(175).pDataValue(0)) = 1 Then
                        _analysis.FixUseF = 1
                    End If
                End If
                If Math.Abs(_chartSeries(176).pDataValue(0)) = 1 Then
                    _analysis.FixUseF = 2
                End If
            End If

            ' Any nonzero sum becomes 1 (for example, 3 becomes 1), and a zero sum stays 0.
            If _analysis.F <> 0 Then _analysis.F = 1

            ' FixUseR is 1 exactly when Factor2Label is 0, and 0 otherwise.
            If _analysis.Factor2Label = 0 Then
                _analysis.FixUseR = 1
            Else
                _analysis.FixUseR = 0
            End If

            ' Cell 211 carries two settings. Values 1 and 3 give ReportType 1, values 2 and 4 give
            ' ReportType 2, and values 1 and 2 give ReportStart 1. Any other value, including 0,
            ' sets both to 0.
            Select Case _chartSeries(211).pDataValue(0)
                Case 1
                    _analysis.ReportType = 1
                    _analysis.ReportStart = 1
                Case 2
                    _analysis.ReportType = 2
                    _analysis.ReportStart = 1
                Case 3
                    _analysis.ReportType = 1
                    _analysis.ReportStart = 0
                Case 4
                    _analysis.ReportType = 2
                    _analysis.ReportStart = 0
                Case Else
                    _analysis.ReportType = 0
                    _analysis.ReportStart = 0
            End Select

            ' Only a cell value of exactly 1 gives a format of 0; every other value gives 2. The format
            ' also picks the placeholder text for unset labels below.
            _numberFormat = _chartSeries(15).pDataValue(0)
            If _numberFormat = 1 Then
                _numberFormat = 0
            Else
                _numberFormat = 2
            End If

            ' _labels gets indices 0 to 13, and only 1 to 13 are filled.
            _labelCount = 13
            ReDim _labels(_labelCount)

            For _currentIndex = 1 To _labelCount
                ' Pass k reads three characters of a table string, starting at character 3k-2;
                ' pass 2, for example, reads characters 4 to 6. Val turns them into a cell index,
                ' and a result of 0 leaves that label unset.
                _catIndex = Val(Mid(StringTable.GetString(958384), 1 + (_currentIndex - 1) * 3, 3))
                If _catIndex > 0 Then
                    _decimalsChoice = _chartSeries(_catIndex).pDataValue(0)
                    ' A choice of 0 takes placeholder text picked by _numberFormat. A choice n
                    ' above 0 passes n-1 to GetDecimalFormat, so 3 passes 2.
                    Select Case _decimalsChoice
                        Case 0
                            If _numberFormat = 2 Then
                                _labels(_currentIndex) = StringTable.GetString(180486)
                            Else
                                _labels(_currentIndex) = StringTable.GetString(949498)
                            End If
                        Case Else
                            _labels(_currentIndex) = IndexHelper.GetDecimalFormat(_decimalsChoice - 1, 20, True)
                    End Select
                End If
            Next

            MathHelper.ParseAlpha(_chartSeries(205).pDataValue(0), _analysis.Alpha, _parseStatus)
            ' _parseStatus is overwritten here, so only the status from cell 209 remains.
            MathHelper.ParseAlpha(_chartSeries(209).pDataValue(0), _analysis.Alpha1, _parseStatus)

            ' This is the two-sided normal critical value. For Alpha 0.05 the quantile at 0.025 is
            ' about -1.96, so ZAlpha is about 1.96.
            _analysis.ZAlpha = Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysis.Alpha / 2.0#))

            ' For Alpha 0.05 the value formatted is 95.
            _analysis.ConfidenceLabel = ValueFormatter.FormatValue(100 * (1.0 - _analysis.Alpha), StringTable.GetString(118566))

            _analysis.Power = MathHelper.ReadDouble(_chartSeries(210).pDataValue(0))
            ' Values below 1 become 10, not 1, and values above 1000 become 1000. For example, 0.5
            ' gives 10 and 5000 gives 1000.
            If _analysis.Power < 1 Then _analysis.Power = 10
            If _analysis.Power > 1000 Then _analysis.Power = 1000

            _nameOption = _chartSeries(14).pDataValue(0)

            ReDim _tertiaryFactors(1)

            ' Covariates listed in cell 9 fill _auxiliaryFactors, with their count in
            ' NumCovariates. The factor list in cell 10 is read with the counts from cells 225 and
            ' 226.
            CellWriter.ReadVariables(_chartSeries(9).pDataValue(0), 0, 0, _analysis.NumCovariates, _auxiliaryFactors)

            _eventCount = _chartSeries(225).pDataValue(0)
            _censorCount = _chartSeries(226).pDataValue(0)
            SpecParser.BuildFactors(_chartSeries(10).pDataValue(0), _eventCount, _censorCount, _analysis.NumFactors, _primaryFactors)

            _analysis.Report.NumXVars = _analysis.NumCovariates + _analysis.NumFactors

            ' If neither list yields a variable, the run stops with a message.
            If _analysis.Report.NumXVars = 0 Then
                _analysis.FormError = StringTable.GetString(850398)
                GoTo VarError
            End If

            ' The four extra slots hold the single-column roles from cells 1, 2, 4 and 11 added
            ' below. Index 0 is left unused.
            ReDim _analysis.Report.Vars(_analysis.Report.NumXVars + 4)

            ' _catIndex is the running fill position in Vars. Covariates take Fixed 1, and factors
            ' take Fixed 2 and are switched to TextOrNumeric before initialization.
            _catIndex = 0
            For _currentIndex = 1 To _analysis.NumCovariates
                _catIndex = _catIndex + 1
                _analysis.Report.Vars(_catIndex) = _auxiliaryFactors(_currentIndex).Clone
                _analysis.Report.Vars(_catIndex).Fixed = 1
            Next
            For _currentIndex = 1 To _analysis.NumFactors
                _catIndex = _catIndex + 1
                _analysis.Report.Vars(_catIndex) = _primaryFactors(_currentIndex).Clone
                _analysis.Report.Vars(_catIndex).Fixed = 2
                _analysis.Report.Vars(_catIndex).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
                CellWriter.InitializeFactor(_analysis.Report.Vars(_catIndex))
            Next

            ' _primaryFactors is reused as scratch for each single-column read, and only its first
            ' element is used. A count above 1 is cut to 1. A count of 0 is fatal here, but for
            ' cells 2, 4 and 11 it only leaves that role at 0.
            CellWriter.ReadVariables(_chartSeries(1).pDataValue(0), 0, 0, _columnIndex2, _primaryFactors)
            If _columnIndex2 > 1 Then
                _columnIndex2 = 1
            ElseIf _columnIndex2 = 0 Then
                _analysis.FormError = StringTable.GetString(949569)
                GoTo VarError
            End If
            _catIndex = _catIndex + 1
            _analysis.Report.Vars(_catIndex) = _primaryFactors(1).Clone
            _analysis.Report.Vars(_catIndex).Fixed = 1
            ' C1Value1 is the position of this variable in Vars, not a VarNo. With 2 covariates
            ' and 1 factor, for example, it is 4.
            _analysis.C1Value1 = _catIndex
            _analysis.C1VarNo1 = _primaryFactors(1).Var.VarNo

            _analysis.B1 = ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)

            CellWriter.ReadVariables(_chartSeries(2).pDataValue(0), 0, 0, _columnIndex2, _primaryFactors)
            ' A variable from cell 2 goes in the next slot with Fixed 4; in the example above that
            ' is position 5. Without one, W1Value and W1VarNo stay 0.
            If _columnIndex2 > 0 Then
                _catIndex = _catIndex + 1
                _analysis.Report.Vars(_catIndex) = _primaryFactors(1).Clone
                _analysis.Report.Vars(_catIndex).Fixed = 4
                _analysis.W1Value = _catIndex
                _analysis.W1VarNo = _primaryFactors(1).Var.VarNo

                _analysis.W1 = ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
            Else
                _analysis.W1Value = 0
                _analysis.W1VarNo = 0
            End If

            CellWriter.ReadVariables(_chartSeries(4).pDataValue(0), 0, 0, _columnIndex2, _primaryFactors)
            If _columnIndex2 > 0 Then
                _catIndex = _catIndex + 1
                _analysis.Report.Vars(_catIndex) = _primaryFactors(1).Clone
                _analysis.Report.Vars(_catIndex).Fixed = 1
                _analysis.P1Value = _catIndex
                _analysis.P1VarNo = _primaryFactors(1).Var.VarNo

                _analysis.P1 = ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
                CellWriter.InitializeFactor(_analysis.Report.Vars(_catIndex))

                ' The two label cells are read only when cell 4 names a variable.
                _analysis.P1Label = Trim(_chartSeries(5).pDataValue(0))
                _analysis.P2Label = Trim(_chartSeries(6).pDataValue(0))

            Else
                _analysis.P1Value = 0
                _analysis.P1VarNo = 0
            End If

            CellWriter.ReadVariables(_chartSeries(11).pDataValue(0), 0, 0, _columnIndex2, _primaryFactors)
            If _columnIndex2 > 0 Then
                _catIndex = _catIndex + 1
                _analysis.Report.Vars(_catIndex) = _primaryFactors(1).Clone
                _analysis.Report.Vars(_catIndex).Fixed = 4
                _analysis.C2Value1 = _catIndex
                _analysis.C2VarNo1 = _primaryFactors(1).Var.VarNo

                _analysis.B2 = ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
            Else
                _analysis.C2Value1 = 0
                _analysis.C2VarNo1 = 0
                _scaleFactor = 0
            End If

            ' LastVarUsed ends between NumXVars + 1 and NumXVars + 4, depending on how many
            ' optional roles were found.
            _analysis.LastVarUsed = _catIndex

            ' VLab(0) holds a fixed string, and entries 1 to LastVarUsed follow the order of Vars.
            ' _valueEntries holds a copy of each entry's Var at the same index.
            ReDim _analysis.Report.VLab(_analysis.LastVarUsed)
            _analysis.Report.VLab(0) = StringTable.GetString(387269)

            ReDim _valueEntries(_analysis.LastVarUsed)
            _maxVarNo = 0

            For _currentIndex = 1 To _analysis.LastVarUsed
                _analysis.Report.VLab(_currentIndex) = ColumnWriter.FormatFactor(_analysis.Report.Vars(_currentIndex), _nameOption, 0)
                _valueEntries(_currentIndex) = _analysis.Report.Vars(_currentIndex).Var.Clone
                ' After this loop _maxVarNo holds the largest VarNo among the used variables.
                If _maxVarNo < _analysis.Report.Vars(_currentIndex).Var.VarNo Then
                    _maxVarNo = _analysis.Report.Vars(_currentIndex).Var.VarNo
                End If
            Next

            ' An error text that this call leaves in Report.FormError is copied up and ends the
            ' run.
            LogLinearModelHelpers.ConfigureModelFromRow(110, 128, 148, _analysis.Report, _chartSeries)

            If Len(_analysis.Report.FormError) > 0 Then
                _analysis.FormError = _analysis.Report.FormError
                GoTo VarError
            End If

            ' When cell 191 is 1, the run only writes the model text back to cell 148 and the
            ' panel, then returns. It skips the rest, including RefreshPageDisplay.
            If _chartSeries(191).pDataValue(0) = 1 Then
                _chartSeries(148).pDataValue(0) = _analysis.Report.OutModel
                TableBuilder.SetPanelText(148, _analysis.Report.OutModel, _panel)
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            _sheetRowCount = CellWriter.GetCount()
            _dataRowCount = 0
            ' _dataRowCount ends as the highest observation count over all used variables. If
            ' that is below 2, the run stops with a message.
            For _currentIndex = 1 To _analysis.LastVarUsed
                _rowCount = CellWriter.CountObservations(_analysis.Report.Vars(_currentIndex).Var.VarNo, _sheetRowCount)
                ' The maximum is kept, not the sum: counts 40, 38 and 1 give 40.
                If _rowCount > _dataRowCount Then _dataRowCount = _rowCount
            Next

            If _dataRowCount < 2 Then
                _analysis.FormError = StringTable.GetString(940610)
                GoTo VarError
            End If

            ' DoEvents lets the window process pending messages between the long steps.
            ProgressReporter.DoEvents()

            ReportPrinter.ResetDocument(_document)

            ' _gridColumns is 1 under the same condition that later runs WriteReport or
            ' WriteTermTable: ReportType 0 and cell 197 or 198 equal to 1.
            If _analysis.ReportType = 0 And (_chartSeries(197).pDataValue(0) = 1 Or _chartSeries(198).pDataValue(0) = 1) Then
                _gridColumns = 1
            Else
                _gridColumns = 0
            End If

            InitializeRulers()

            ProgressReporter.DoEvents()

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(852774))
            ' BuildRecords reports failure through _analysis.FormError, which is checked right
            ' after. RunStepwiseSelection is checked the same way.
            BuildRecords()

            If Len(_analysis.FormError) > 0 Then
                GoTo VarError
            End If

            ' Factor labels are assigned after the records exist and before SetTitles runs.
            ModelUtilities2.AssignFactorLabels(_analysis.Report.NoInt, _analysis.C1Value1, _analysis.NumCovariates, _analysis.Report)

            SetTitles()

            _pageIndex = 0
            RunStepwiseSelection()

            If Len(_analysis.FormError) > 0 Then
                GoTo VarError
            End If
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(809094))

            ' From here each writer runs only when its cell is nonzero. They run in this fixed
            ' order, which is the order their output is added.
            If _chartSeries(196).pDataValue(0) <> 0 Then
                WriteSummaryPage()
            End If

            ' The Cox sections and the stepwise table are skipped when ReportType is 0, even if
            ' their cells are set.
            If _chartSeries(30).pDataValue(0) <> 0 And _analysis.ReportType <> 0 Then
                WriteCoxSections()
            End If

            If _chartSeries(31).pDataValue(0) <> 0 And _analysis.ReportType <> 0 Then
                WriteStepwiseTable()
            End If

            If _chartSeries(23).pDataValue(0) <> 0 Then
                WriteRegressionCoefficients()
            End If

            If _chartSeries(25).pDataValue(0) <> 0 Then
                WriteSummary()
            End If

            If _chartSeries(24).pDataValue(0) <> 0 Then
                BuildReport()
            End If

            If _analysis.ReportType = 0 Then
                If _chartSeries(197).pDataValue(0) = 1 Then
                    WriteReport()
                End If
                If _chartSeries(198).pDataValue(0) = 1 Then
                    WriteTermTable()
                End If
            End If

            ' PopulateResidualRows runs every time, before the writers that follow.
            PopulateResidualRows()

            If _chartSeries(19).pDataValue(0) <> 0 Then
                FillResultsSection()
            End If

            If _chartSeries(26).pDataValue(0) <> 0 Then
                WriteCoxSnellDevianceTable()
            End If

            If _chartSeries(29).pDataValue(0) <> 0 Then
                WriteResidualTable()
            End If

            If _chartSeries(27).pDataValue(0) <> 0 Then
                ' WriteAllBlocks runs with the _reportMode set just before it: 1 for cell 27, 3
                ' for cell 34. If both cells are set, the mode stays 3 afterwards.
                _reportMode = 1
                WriteAllBlocks()
            End If

            If _chartSeries(34).pDataValue(0) <> 0 Then
                _reportMode = 3
                WriteAllBlocks()
            End If

            If _chartSeries(28).pDataValue(0) <> 0 Then
                BuildSummaryReport()
            End If

            ' The count is reset here, before the row and plot writers below. WritePictureSection runs
            ' only if the count is above zero after them.
            _pictureCount = 0
            If _chartSeries(32).pDataValue(0) <> 0 Then
                WriteCovariateRows(1, 68, 69, 14)
            End If
            If _chartSeries(33).pDataValue(0) <> 0 Then
                WriteCovariateRows(2, 84, 85, 14)
            End If
            If _chartSeries(35).pDataValue(0) <> 0 Then
                WriteCovariateRows(3, 88, 89, 14)
            End If


            If _chartSeries(36).pDataValue(0) <> 0 Then
                ' The plot calls use group numbers 4 to 7, continuing after the 1 to 3 passed to
                ' WriteCovariateRows.
                BuildPlot(0, 4, 249, 250, 14)
            End If

            If _chartSeries(37).pDataValue(0) <> 0 Then
                BuildPlot(0, 5, 243, 244, 14)
            End If

            If _chartSeries(16).pDataValue(0) <> 0 Then
                BuildPlot(0, 6, 114, 115, 14)
            End If

            If _chartSeries(48).pDataValue(0) <> 0 Then
                BuildPlot(0, 7, 64, 65, 14)
            End If

            If _pictureCount > 0 Then
                _document.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_pictureCount, _termNames(13), 13, 13, 3, _labelNames, _sectionCount, _termNames, _rulers, _sections, _document)
            End If

            ' Slots are reserved whether or not a picture section was written. The panel then adds
            ' its settings report to the same document.
            ReportPrinter.ReserveSectionSlots(_axisPrecision, _sectionCount, _sections, _termNames)

            _panel.WriteProcSettingsReport(1, _document)

' Both the normal path and UnExpectedError end here, so the page display is refreshed and the
' cursor restored.
ExitSubProcedure:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default 'Change mouse icon to a standard arrow
            Exit Sub

UnExpectedError:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            StringSplitter.ShowFatalError() 'Unexpected error
            Resume ExitSubProcedure

' This is reached by GoTo from each check that sets FormError. It shows the message and falls
' through to End Sub without refreshing the page display.
VarError:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(_analysis.FormError)

        End Sub

    End Class
End Namespace
