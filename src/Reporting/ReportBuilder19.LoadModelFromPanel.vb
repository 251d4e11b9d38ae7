' Reads one procedure's settings from the panel's cell array, checks them, builds the model's
' variable list and terms, and writes the report sections that the cells switch on. Options are
' decoded into _analysisData first. Variables then go into Model.Vars in a fixed order:
' covariates, factors, the dependent variable, then optional frequency, censor and group
' variables. The model string is expanded, the data is counted, and LoadCoxData and
' ScanForClusters run before the section writers. A failed check sets ErrorMessage and jumps to
' ShowMessage, while a runtime error goes to ErrHandler, which resumes at LeaveRtn to refresh the
' page display.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder19


    Friend Sub LoadModelFromPanel(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim modelText As String
        Dim j As Integer
        ' The arguments are copied into fields, and every later step reads the settings through
        ' _chartItems rather than the parameter.
        _procedureId = procedureId
        _chartItems = cells
        _notesPanel = panel
        ReportPrinter.InitializeRuler(_document.TitleRuler)

        ReDim _sections(1)

        ' The wait cursor is set before error handling starts, and each of the three exits below
        ' puts the default cursor back.
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ReDim _rowHeaders(4)
        ReDim _columnHeaders(4)

        ' From here on, a runtime error jumps to ErrHandler, so a failure in the calls above this
        ' line is not caught by it.
        On Error GoTo ErrHandler

        Call ValueTools.LoadCategoryNames(_procedureId, _categoryNames)

        'Get Info from spreadsheet

        _analysisData.DataSheet = _chartItems(252).Values(0)
        ' Each setting is element 0 of a fixed cell index, so the cell numbers in this method act
        ' as the panel's layout.
        _analysisData.DataSheetName = _chartItems(253).Values(0)
        _analysisData.Status = 1
        _analysisData.LabelOption = _chartItems(7).Values(0)
        _analysisData.RowOption = _chartItems(17).Values(0)
        _analysisData.ColumnOption = _chartItems(20).Values(0)
        _analysisData.FilterOption = _chartItems(3).Values(0)
        _analysisData.Model.Intercept = 0
        _analysisData.Model.NoInt = 1

        _analysisData.MaxIterations = _
           MathHelper.ReadDouble(_chartItems(212).Values(0))
        _analysisData.DecimalPlaces = _
           MathHelper.ReadDouble(_chartItems(188).Values(0))
        ' Each positive cell adds 1 through Math.Sign, so two switched-on cells give 2 and two
        ' zero cells give 0.
        _analysisData.MainEffectCount = _
           Math.Sign((_chartItems(32).Values(0))) + Math.Sign((_chartItems(29).Values(0)))

        If Math.Sign((_chartItems(27).Values(0))) = 1 Or Math.Sign((_chartItems(33).Values(0))) = 1 Then _analysisData.PlotType = 1
        ' This test runs after the previous one, so when cells from both pairs are set, PlotType
        ' ends as 2.
        If Math.Sign((_chartItems(34).Values(0))) = 1 Or Math.Sign((_chartItems(35).Values(0))) = 1 Then _analysisData.PlotType = 2

        ' AnyPlots first collects raw sums of the plot cells and is reduced to a flag further
        ' down.
        _analysisData.AnyPlots = _
           _chartItems(26).Values(0) + _
           _chartItems(27).Values(0) + _
           _chartItems(28).Values(0) + _
           _chartItems(29).Values(0)  'Any main effects


        _analysisData.AnyPlots = _
           _analysisData.AnyPlots + _
           _chartItems(32).Values(0) + _
           _chartItems(33).Values(0) + _
           _chartItems(34).Values(0) + _
           _chartItems(35).Values(0)

        _analysisData.AnyPlots = _
           _analysisData.AnyPlots + _
           _chartItems(36).Values(0) + _
           _chartItems(37).Values(0) + _
           _chartItems(16).Values(0) + _
           _chartItems(48).Values(0)

        If _chartItems(50).Values(0) > _
           0 Then 'Got Unequal Groups
           ' The six cells from 171 to 176 count only when cell 50 is positive.
           _analysisData.AnyPlots = _
              _analysisData.AnyPlots + _
              _chartItems(171).Values(0) + _
              _chartItems(172).Values(0) + _
              _chartItems(173).Values(0) + _
              _chartItems(174).Values(0)

           _analysisData.AnyPlots = _
              _analysisData.AnyPlots + _
              _chartItems(176).Values(0) + _
              _chartItems(175).Values(0)

           _analysisData.MainEffectCount = _
              Math.Sign((_chartItems(173).Values(0))) + _
              _analysisData.MainEffectCount 'Got a main effect present

           ' Cell 175 sets type 1 only if no earlier cell chose a type, but cell 176 sets type 2
           ' regardless of what came before.
           If _analysisData.PlotType = 0 Then
              If Math.Sign((_chartItems(175).Values(0))) = 1 Then _
                 _analysisData.PlotType = 1
           End If
           If Math.Sign((_chartItems(176).Values(0))) = 1 Then _
              _analysisData.PlotType = 2
        End If

        ' Any nonzero sum counts as true here, so a sum of 3 becomes 1 and a sum of 0 stays 0.
        If _analysisData.AnyPlots Then
           _analysisData.AnyPlots = 1
        End If
        'Check any main effects
        If _analysisData.MainEffectCount = 0 Then
           _analysisData.NoMainEffects = 1
        Else
           _analysisData.NoMainEffects = 0
        End If

        ' Codes 1 to 4 pair an interaction level of 1 or 2 with details on (1, 2) or off (3, 4);
        ' any other code gives level 0 with no details.
        Select Case _chartItems(211).Values(0)
           Case Is = 1
              _analysisData.InteractionLevel = 1
              _analysisData.ShowDetails = 1
           Case Is = 2
              _analysisData.InteractionLevel = 2
              _analysisData.ShowDetails = 1
           Case Is = 3
              _analysisData.InteractionLevel = 1
              _analysisData.ShowDetails = 0
           Case Is = 4
              _analysisData.InteractionLevel = 2
              _analysisData.ShowDetails = 0
           Case Else
              _analysisData.InteractionLevel = 0
              _analysisData.ShowDetails = 0
        End Select


        _columnGap = _chartItems(15).Values(0)
        ' Only a cell value of exactly 1 gives a gap of 0, and every other value, including 0,
        ' gives 2.
        If _columnGap = 1 Then
           _columnGap = 0
        Else :
           _columnGap = 2
        End If

        'Get StrucPs
        _formatCount = 13
        ReDim _formatStrings(_formatCount)
        ' Builds format strings 1 to 13, one slot for each setting cell named in the table string.
        For _rowIndex2 = 1 To _formatCount
           ' The slot's three-character field of the table string is read as a cell index; Val
           ' turns a blank or non-numeric field into 0, and the slot is then left unset.
           _catVarIndex = Val(Mid$(StringTable.GetString(958384), 1 + (_rowIndex2 - 1) * 3, 3))
           If _catVarIndex > 0 Then
              _columnCount = _chartItems(_catVarIndex).Values(0)
              Select Case _columnCount
                 Case 0
                    ' When the cell is 0, the column gap picks which of two table strings becomes
                    ' the slot's format.
                    If _columnGap = 2 Then
                       _formatStrings(_rowIndex2) = StringTable.GetString(180486)
                    Else
                       _formatStrings(_rowIndex2) = StringTable.GetString(949498)
                    End If
                 Case Else
                    ' A nonzero cell value selects index value - 1, so 3 gives GetDecimalFormat(2, 20,
                    ' True).
                    _formatStrings(_rowIndex2) = _
                       IndexHelper.GetDecimalFormat(_columnCount - 1, 20, True)
              End Select
           End If
        Next
        ' Both calls write to the same _parseStatus, so after the second call only its result
        ' remains.
        MathHelper.ReadAlpha(_chartItems(205).Values(0), _analysisData.Alpha, _parseStatus)
        MathHelper.ReadAlpha(_chartItems(209).Values(0), _analysisData.Alpha2, _parseStatus)

        'Get C.I. Lengths

        _twoSidedAlpha = _analysisData.Alpha * 2

        ' The doubling and the halving cancel, so the quantile is taken at Alpha itself; with
        ' Alpha 0.05, _twoSidedAlpha is 0.1, the label is formatted from 90, and the quantile is
        ' taken at 0.05.
        _criticalZ = Math.Abs(NormalDistribution.ComputeNormalQuantile(_twoSidedAlpha / 2))

        _hypothesisLabel = ValueFormatter.FormatValue((1 - _twoSidedAlpha) * 100, StringTable.GetString(118566))

        ' Here the quantile is taken at half of Alpha, so with Alpha 0.05 it is taken at 0.025 and
        ' the label below is formatted from 95.
        _analysisData.ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysisData.Alpha / 2))

        _analysisData.ConfidenceLabel = ValueFormatter.FormatValue((1 - _analysisData.Alpha) * 100, StringTable.GetString(118566))

        _analysisData.IterationLimit = MathHelper.ReadDouble(_chartItems(210).Values(0))

        ' Values below 1 are raised to 10, not to 1, so 0.5 becomes 10, while 5000 is capped at
        ' 1000.
        If _analysisData.IterationLimit < 1 Then _analysisData.IterationLimit = 10
        If _analysisData.IterationLimit > 1000 Then _analysisData.IterationLimit = 1000

        'Get Inverse or Difference test value

        Select Case _procedureId
           ' _procedureId holds procedureId. For 421 and 422, cell 94 picks the direction and cell
           ' 95 the value compared with 1, and the two procedures reject opposite sides. If cell
           ' 94 is neither 0 nor 1, the direction keeps the field's earlier value.
           Case 421
              Select Case _chartItems(94).Values(0)
                 Case 0
                    _alternativeHypothesis = FENBEFEN.Enums._AlternativeHypo.GreaterThan
                 Case 1
                    _alternativeHypothesis = FENBEFEN.Enums._AlternativeHypo.LessThan
              End Select
              _hypothesizedRatio = MathHelper.ReadDouble(_chartItems(95).Values(0))
              ' For 421, LessThan stops on a ratio below 1 and GreaterThan on one above 1; a ratio
              ' of exactly 1 passes either way.
              Select Case _alternativeHypothesis
                 Case FENBEFEN.Enums._AlternativeHypo.LessThan
                    If _hypothesizedRatio < 1 Then
                       _analysisData.ErrorMessage = StringTable.GetString(960407)
                       GoTo ShowMessage
                    End If
                 Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                    If _hypothesizedRatio > 1 Then
                       _analysisData.ErrorMessage = StringTable.GetString(960537)
                       GoTo ShowMessage
                    End If
              End Select
           Case 422
              Select Case _chartItems(94).Values(0)
                 Case 0
                    _alternativeHypothesis = FENBEFEN.Enums._AlternativeHypo.GreaterThan
                 Case 1
                    _alternativeHypothesis = FENBEFEN.Enums._AlternativeHypo.LessThan
              End Select
              _hypothesizedRatio = MathHelper.ReadDouble(_chartItems(95).Values(0))
              ' For 422 the checks are reversed: LessThan stops above 1, GreaterThan stops below
              ' 1, and exactly 1 again passes.
              Select Case _alternativeHypothesis
                 Case FENBEFEN.Enums._AlternativeHypo.LessThan
                    If _hypothesizedRatio > 1 Then
                       _analysisData.ErrorMessage = StringTable.GetString(960660)
                       GoTo ShowMessage
                    End If
                 Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                    If _hypothesizedRatio < 1 Then
                       _analysisData.ErrorMessage = StringTable.GetString(960775)
                       GoTo ShowMessage
                    End If
              End Select
           Case 423
              _upperRatioBound = MathHelper.ReadDouble(_chartItems(94).Values(0))
              _lowerRatioBound = MathHelper.ReadDouble(_chartItems(95).Values(0))
              ' Equal bounds are rejected as well, so an upper and a lower bound of 2 and 2 stop
              ' the analysis.
              If _upperRatioBound <= _lowerRatioBound Then
                 _analysisData.ErrorMessage = StringTable.GetString(960896)
                 GoTo ShowMessage
              End If
        End Select

        'Get Predictor Variables
        _nameOption = _chartItems(14).Values(0)
        _tableColumns = _chartItems(91).Values(0)

        ' When cell 90 is blank, modelText keeps its initial value, and the parse below decides
        ' NumFactors from that.
        If Trim(_chartItems(90).Values(0)) <> "" Then _
           modelText = _chartItems(90).Values(0) & StringTable.GetString(961116) & Trim(CStr(_chartItems(99).Values(0))) & StringTable.GetString(36888)

        ' With no factors parsed, the method stops at the check that follows.
        Call ModelBuilder2.ParseFactors(modelText, 0, 0, _analysisData.NumFactors, _secondaryFactors, False, "")
        If _analysisData.NumFactors = 0 Then
           _analysisData.ErrorMessage = StringTable.GetString(961123)
           GoTo ShowMessage
        End If
        ReDim _primaryFactors(1)
        ' A nonzero cell 91 adds covariates from cell 9 and extra factors from cell 10, which are
        ' read from the column range that cells 225 and 226 give.
        If _tableColumns Then
           ReDim _outcomeFactors(1)
           CellWriter.ReadVariables(_chartItems(9).Values(0), 0, 0, _analysisData.NumCovariates, _weightFactors)

           _replicateCount = _chartItems(225).Values(0)'starting col.
           _seedValue = _chartItems(226).Values(0)' # of columns

           ModelBuilder2.ParseFactors(_chartItems(10).Values(0), _replicateCount, _seedValue, _analysisData.NumFactors, _primaryFactors, False, "")
           ' The count is raised by one and the list is shifted up to free slot 1; for example,
           ' two parsed factors in slots 1 and 2 move to slots 2 and 3.
           _analysisData.NumFactors = _analysisData.NumFactors + 1

           ReDim Preserve _primaryFactors(_analysisData.NumFactors)

           For j = _analysisData.NumFactors To 2 Step -1
              _primaryFactors(j) = _primaryFactors(j - 1).Clone
           Next
        End If
        ' Slot 1 takes the first factor from the model text, whether or not the table-column
        ' branch ran.
        _primaryFactors(1) = _secondaryFactors(1).Clone

        _analysisData.Model.NumXVars = _
           _analysisData.NumCovariates + _
           _analysisData.NumFactors
        If _analysisData.Model.NumXVars = 0 Then
           _analysisData.ErrorMessage = StringTable.GetString(831706)
           GoTo ShowMessage
        End If

        'Create Var Matrix for X Variable

        ReDim _analysisData.Model.Vars(_analysisData.Model.NumXVars + _
                                                              4)

        ' _catVarIndex is the running slot cursor; with 2 covariates and 1 factor, slots 1 and 2
        ' are covariates and slot 3 is the factor.
        _catVarIndex = 0
        For _rowIndex2 = 1 To _analysisData.NumCovariates
           _catVarIndex = _catVarIndex + 1
           _analysisData.Model.Vars(_catVarIndex) = _
              _weightFactors(_rowIndex2).Clone
           _analysisData.Model.Vars(_catVarIndex).Fixed = 1
        Next
        For _rowIndex2 = 1 To _analysisData.NumFactors
           _catVarIndex = _catVarIndex + 1
           _analysisData.Model.Vars(_catVarIndex) = _
              _primaryFactors(_rowIndex2).Clone
           ' Factors get Fixed code 2, covariates, the dependent and censor variables get 1, and
           ' frequency and group variables get 4.
           _analysisData.Model.Vars(_catVarIndex).Fixed = 2
           _analysisData.Model.Vars(_catVarIndex).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
           Call CellWriter.InitializeFactor(_analysisData.Model.Vars(_catVarIndex))
        Next

        'Get dependent variable

        Call CellWriter.ReadVariables(_chartItems(1).Values(0), 0, 0, _dashStyle, _primaryFactors)
        ' _dashStyle receives the number of variables read; only the first is used when several
        ' are given, and none at all stops the analysis.
        If _dashStyle > 1 Then
           _dashStyle = 1
        ElseIf _dashStyle = 0 Then
           _analysisData.ErrorMessage = StringTable.GetString(949569)
           GoTo ShowMessage
        End If
        _catVarIndex = _catVarIndex + 1
        _analysisData.Model.Vars(_catVarIndex) = _primaryFactors(1).Clone
        _analysisData.Model.Vars(_catVarIndex).Fixed = 1

        _analysisData.DepIndex = _catVarIndex
        _analysisData.DepVarNo = _
           _primaryFactors(1).Var.VarNo
        _analysisData.DepLabel = ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)

        ' Cells 2, 4 and 11 each add a slot only when they name a variable; otherwise their index
        ' and variable number stay 0.
        Call CellWriter.ReadVariables(_chartItems(2).Values(0), 0, 0, _dashStyle, _primaryFactors)
        If _dashStyle > 0 Then
           _catVarIndex = _catVarIndex + 1

           _analysisData.Model.Vars(_catVarIndex) = _
              _primaryFactors(1).Clone

           _analysisData.Model.Vars(_catVarIndex).Fixed = 4
           _analysisData.FreqIndex = _catVarIndex
           _analysisData.FreqVarNo = _
              _primaryFactors(1).Var.VarNo
           _analysisData.FreqLabel = _
              ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
        Else
           _analysisData.FreqIndex = 0
           _analysisData.FreqVarNo = 0
        End If

        Call CellWriter.ReadVariables(_chartItems(4).Values(0), 0, 0, _dashStyle, _primaryFactors)
        If _dashStyle > 0 Then
           _catVarIndex = _catVarIndex + 1

           _analysisData.Model.Vars(_catVarIndex) = _
              _primaryFactors(1).Clone

           _analysisData.Model.Vars(_catVarIndex).Fixed = 1
           _analysisData.CensorIndex = _catVarIndex
           _analysisData.CensorVarNo = _
              _primaryFactors(1).Var.VarNo

           _analysisData.CensorLabel = _
              ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
           CellWriter.InitializeFactor(_analysisData.Model.Vars(_catVarIndex))

           ' The censor and failed values are kept as trimmed text, only when a censor variable is
           ' present.
           _analysisData.CensorValue = Trim(_chartItems(5).Values(0))
           _analysisData.FailedValue = Trim(_chartItems(6).Values(0))
        Else
           _analysisData.CensorIndex = 0
           _analysisData.CensorVarNo = 0
        End If

        Call CellWriter.ReadVariables(_chartItems(11).Values(0), 0, 0, _dashStyle, _primaryFactors)
        If _dashStyle > 0 Then
           _catVarIndex = _catVarIndex + 1

           _analysisData.Model.Vars(_catVarIndex) = _
              _primaryFactors(1).Clone

           _analysisData.Model.Vars(_catVarIndex).Fixed = 4
           _analysisData.GroupIndex = _catVarIndex
           _analysisData.GroupVarNo = _
              _primaryFactors(1).Var.VarNo

           _analysisData.GroupLabel = _
              ColumnWriter.FormatFactor(_primaryFactors(1), _nameOption, 0)
        Else
           _analysisData.GroupIndex = 0
           _analysisData.GroupVarNo = 0

           ' The chi-square value is reset only on the path without a group variable.
           _chiSquareValue = 0
        End If
        ' NumVars is the cursor's final value, so it counts every slot filled above and none of
        ' the unused spare slots.
        _analysisData.NumVars = _catVarIndex

        ReDim _analysisData.Model.VLab(_analysisData.NumVars)
        ' VLab(0) takes a fixed table label, and slots 1 to NumVars take the variable labels.
        _analysisData.Model.VLab(0) = StringTable.GetString(387269)

        ReDim _argValues(_analysisData.NumVars)
        _maxVarNo = 0
        For _rowIndex2 = 1 To _analysisData.NumVars
           _analysisData.Model.VLab(_rowIndex2) = _
              ColumnWriter.FormatFactor(_analysisData.Model.Vars(_rowIndex2), _nameOption, 0)
           _argValues(_rowIndex2) = _
              _analysisData.Model.Vars(_rowIndex2).Var.Clone
           ' _maxVarNo ends as the largest variable number among the model variables.
           If _maxVarNo < _analysisData.Model.Vars(_rowIndex2).Var.VarNo _
              Then _maxVarNo = _
                 _analysisData.Model.Vars(_rowIndex2).Var.VarNo
        Next

        'Get Order of Response Surface model

        Select Case _chartItems(110).Values(0)
           Case Is = 0
              _analysisData.Model.MaxOrder = 1
           Case Is = 1
              _analysisData.Model.MaxOrder = 2
           Case Is = 2
              _analysisData.Model.MaxOrder = 3
           Case Is = 3
              _analysisData.Model.MaxOrder = 4
           Case Is = 4
              _analysisData.Model.MaxOrder = 0
           Case Is = 5
              _analysisData.Model.MaxOrder = 5
        End Select

        ' Orders 0 to 4 have their terms built by InitializeModel; any other order, 5 included,
        ' takes the model text from cell 148 and replaces the order with the value in cell 128.
        Select Case _analysisData.Model.MaxOrder
           Case 0 To 4
              Call ModelInitializer.InitializeModel(_analysisData.Model)
           Case Else
              _analysisData.Model.InModel = _chartItems(148).Values(0)
              _analysisData.Model.MaxOrder = MathHelper.ReadDouble(_chartItems(128).Values(0))
        End Select


        ' The model text is uppercased and two table strings are replaced by a third before
        ' expansion.
        _analysisData.Model.InModel = UCase(_analysisData.Model.InModel)
        _analysisData.Model.InModel = _
           ValueFormatter.ReplaceText(_analysisData.Model.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
        _analysisData.Model.InModel = _
           ValueFormatter.ReplaceText(_analysisData.Model.InModel, StringTable.GetString(327846), StringTable.GetString(50054))

        Call LogLinearModelHelpers.ExpandModelString(_analysisData.Model)
        ' ExpandModelString reports a bad model through FormError, and any text there stops the
        ' analysis.
        If Len(_analysisData.Model.FormError) > 0 Then
           _analysisData.ErrorMessage = _analysisData.Model.FormError
           GoTo ShowMessage
        End If

        'Check that there are sufficient levels of nominal to run test

        _recordCount2 = CellWriter.GetCount()
        ' _dataRowCount keeps the largest observation count over the model variables: counts 1, 3
        ' and 0 give 3 and pass, while no count above 1 stops the analysis.
        _dataRowCount = 0
        For _rowIndex2 = 1 To _analysisData.NumVars
           ' Each variable's observations are counted against the total taken from GetCount.
           _recordCount = CellWriter.CountObservations(_analysisData.Model.Vars(_rowIndex2).Var.VarNo, _recordCount2)
           If _recordCount > _dataRowCount Then _dataRowCount = _recordCount
        Next

        If _dataRowCount < 2 Then
           _analysisData.ErrorMessage = StringTable.GetString(940610)
           GoTo ShowMessage
        End If

        Call ProgressReporter.DoEvents()

        ReportPrinter.ResetDocument(_document)

        ' Term tables are wanted only when there are no interactions and cell 197 or 198 is
        ' exactly 1.
        If _analysisData.InteractionLevel = 0 And _
           (_chartItems(197).Values(0) = 1 Or _chartItems(198).Values(0) = 1) Then _
           _termTablesWanted = 1 _
        Else _
           _termTablesWanted = 0

        InitializeRulers()
        ProgressReporter.DoEvents()

        NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(852774))

        ' LoadCoxData signals failure through ErrorMessage, which is checked right after it
        ' returns.
        LoadCoxData()

        If Len(_analysisData.ErrorMessage) > 0 Then GoTo ShowMessage


        'Check categorical variable
        If _analysisData.Model.Cat(1).NumC < _
           2 Then
           _analysisData.ErrorMessage = StringTable.GetString(961180)
           GoTo ShowMessage
        End If

        If _analysisData.Model.Cat(1).NumC > _
           2 Then
           _analysisData.ErrorMessage = StringTable.GetString(961386)
           GoTo ShowMessage
        End If
        'Re dimension arrays in MD if covariates
        ModelBuilder2.BuildColumnLabels(_analysisData.Model.NoInt, _analysisData.DepIndex, _analysisData.NumCovariates, _analysisData.Model)

        SetTitleLines()

        _displayOrder = 0

        ' ScanForClusters also reports failure through ErrorMessage.
        ScanForClusters()

        If Len(_analysisData.ErrorMessage) > 0 Then GoTo ShowMessage
        NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(809094))
        ' The section writers run in this order, each only when its cell is nonzero, and some also
        ' require an interaction level.
        If _chartItems(196).Values(0) <> 0 Then BuildSummaryPage()

        If _chartItems(101).Values(0) <> 0 Then WriteRatioSection()

        If _chartItems(30).Values(0) <> 0 And _analysisData.InteractionLevel <> _
           0 Then WriteMainReport()

        If _chartItems(31).Values(0) <> 0 And _analysisData.InteractionLevel <> _
           0 Then WritePoissonSections()

        If _chartItems(23).Values(0) <> 0 Then WriteSummaryReport()

        If _chartItems(25).Values(0) <> 0 Then BuildSummary()

        If _chartItems(24).Values(0) <> 0 Then BuildReport()

        'No Interactions
        If _analysisData.InteractionLevel = 0 Then

           ' These two writers need the cell to be exactly 1, not just nonzero, and run only with
           ' no interactions.
           If _chartItems(197).Values(0) = 1 Then WriteReport()

           If _chartItems(198).Values(0) = 1 Then WriteTermSections()

        End If

        BuildVariableReport()


        If _chartItems(19).Values(0) <> 0 Then BuildRegressionPages()

        If _chartItems(26).Values(0) <> 0 Then BuildResidualPages()

        If _chartItems(29).Values(0) <> 0 Then BuildRegressionReport()

        ' In a single-line If, both statements after Then are conditional, so _layoutVariant picks
        ' variant 1 or 3 just before the shared writer runs.
        If _chartItems(27).Values(0) <> 0 Then _layoutVariant = 1 : WriteAllSections()

        If _chartItems(34).Values(0) <> 0 Then _layoutVariant = 3 : WriteAllSections()

        If _chartItems(28).Values(0) <> 0 Then BuildHazardPages()

        ' Settings are resolved below only when _pictureCount is positive after the plot calls.
        _pictureCount = 0
        If _chartItems(32).Values(0) <> 0 Then WriteEachColumn(1, 68, 69, 14)
        If _chartItems(33).Values(0) <> 0 Then WriteEachColumn(2, 84, 85, 14)
        If _chartItems(35).Values(0) <> 0 Then WriteEachColumn(3, 88, 89, 14)
        If _chartItems(36).Values(0) <> 0 Then BuildPlotData(0, 4, 249, 250, 14)
        If _chartItems(37).Values(0) <> 0 Then BuildPlotData(0, 5, 243, 244, 14)
        If _chartItems(16).Values(0) <> 0 Then BuildPlotData(0, 6, 114, 115, 14)
        If _chartItems(48).Values(0) <> 0 Then BuildPlotData(0, 7, 64, 65, 14)

        ' A positive count sends the section title flag, category name 13 and the shared section
        ' arrays to the picture section writer.
        If _pictureCount > 0 Then
           _document.FirstSectionTitle = 1
           ReportPrinter.WritePictureSection(_pictureCount, _categoryNames(13), 13, 13, 3, _columnHeaders, _activeSections, _categoryNames, _rulers, _sections, _document)
        End If

        ReportPrinter.ReserveSectionSlots(_exportFormat, _activeSections, _sections, _categoryNames)

        ' The settings report is written last, only on the normal path.
        _notesPanel.WriteProcSettingsReport(1, _document)

' The normal path reaches this label by falling through, and ErrHandler reaches it through Resume,
' so both refresh the page display.
LeaveRtn:

        ReportPrinter.RefreshPageDisplay(True)


        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Reached by any runtime error after error handling was set up; the cursor is reset before the
' fatal-error report is shown.
ErrHandler:
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error and continues at LeaveRtn, so the display is refreshed even
        ' after a failure.
        Resume LeaveRtn

' Each failed check jumps here; the message is shown and the method ends without refreshing the
' page display.
ShowMessage:
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(_analysisData.ErrorMessage)

    End Sub

End Class
End Namespace
