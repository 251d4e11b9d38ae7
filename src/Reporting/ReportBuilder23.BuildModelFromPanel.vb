' Reads the job options and variable choices from the item array into the shared analysis state.
' It then builds the model's variable list and term string, checks that enough data rows exist,
' and calls the class's section writers in a fixed order to fill the panel's report. Class-level
' fields such as _analysis, _factorList, _colIndex and _sortOrder serve as scratch state that is
' reused from step to step, so each block depends on what the block before it left behind.
' Validation failures show a message and stop. Runtime errors show a fatal error and then still
' refresh the page display.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder23


    ''' <summary>
    ''' Entry point from the item array, the section array and the panel form.
    ''' This procedure reads the options and variables from the items, builds the model,
    ''' and puts the output sections into the panel form.
    ''' </summary>
    Friend Sub BuildModelFromPanel(ByRef PD As Integer, ByRef PItem() As ReportTypes.CellRecord, ByRef Panel As FENBEFEN.PanelFrm)

        'This is the procedure that gets things ready to start regressing.
        _rulerList = PItem
        ' The panel is kept in a field because its notes box receives progress text further down,
        ' and it writes the settings report near the end.
        _notesPanel = Panel

        ReportPrinter.InitializeRuler(_header.TitleRuler)
        ReDim _sections(1)
        ' The normal end and both handlers each set the cursor back to default.
        Cursor.Current = Cursors.WaitCursor


        ReportSettings.RulerCounter = 0
        ReDim _tableLabels(4)
        ReDim _outputNames(4)
        ' From here on, a runtime error jumps to ErrHandler. ErrHandler resumes at the label just
        ' before the page refresh, so the remaining writers are skipped but the display is still
        ' refreshed.
        On Error GoTo ErrHandler

        ValueTools.LoadLabels(PD, _notes)

        ' Job Options
        _analysis.Title1 = _rulerList(252).ParmString(0)
        _analysis.Title2 = _rulerList(253).ParmString(0)
        _analysis.NumLT = 1
        _analysis.PrtPvals = _rulerList(7).ParmString(0)
        _analysis.NumDec = _rulerList(17).ParmString(0)
        _analysis.ConMtx = _rulerList(20).ParmString(0)
        _analysis.DiagMtx = _rulerList(3).ParmString(0)
        ' With NoInt set, the model is built without an intercept. NoInt is later passed to
        ' BuildColumnLabels.
        _analysis.Model.Intercept = 0
        _analysis.Model.NoInt = 1

        ' The text is read as a double and then rounded by CInt, which rounds halves to even, so
        ' "2.5" gives 2 and "3.5" gives 4.
        _analysis.Tolerance = CInt(MathHelper.ReadDouble(_rulerList(212).ParmString(0)))
        _analysis.Alpha1 = CInt(MathHelper.ReadDouble(_rulerList(188).ParmString(0)))

        ' Adds the results of a Math member, named by a string-table entry and called through late
        ' binding, applied to items 32 and 29.
        _analysis.NumSelected = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(32).ParmString(0)}, Nothing, Nothing, Nothing) + NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(29).ParmString(0)}, Nothing, Nothing, Nothing)

        ' Transformed becomes 1 if either test here passes. The next test can then raise it to 2,
        ' so 2 wins when both pass. If neither passes, Transformed keeps the value it already
        ' held.
        If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(27).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Or NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(33).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Then
            _analysis.Transformed = 1
        End If
        If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(34).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Or NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(35).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Then
            _analysis.Transformed = 2
        End If

        ' These three lines combine twelve output-selection items. Only whether the result is zero
        ' matters, because it is reduced to a 0/1 flag further down.
        _analysis.NumYCases = _rulerList(26).ParmString(0) + _rulerList(27).ParmString(0) + _rulerList(28).ParmString(0) + _rulerList(29).ParmString(0)
        _analysis.NumYCases = _analysis.NumYCases + _rulerList(32).ParmString(0) + _rulerList(33).ParmString(0) + _rulerList(34).ParmString(0) + _rulerList(35).ParmString(0)
        _analysis.NumYCases = _analysis.NumYCases + _rulerList(36).ParmString(0) + _rulerList(37).ParmString(0) + _rulerList(16).ParmString(0) + _rulerList(48).ParmString(0)

        ' When item 50 is positive, six more items join NumYCases and item 173 joins NumSelected.
        ' Item 175 can set Transformed to 1 only if it is still 0. Item 176 can raise it to 2 in
        ' any case.
        If _rulerList(50).ParmString(0) > 0 Then
            _analysis.NumYCases = _analysis.NumYCases + _rulerList(171).ParmString(0) + _rulerList(172).ParmString(0) + _rulerList(173).ParmString(0) + _rulerList(174).ParmString(0)
            _analysis.NumYCases = _analysis.NumYCases + _rulerList(176).ParmString(0) + _rulerList(175).ParmString(0)
            _analysis.NumSelected = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(173).ParmString(0)}, Nothing, Nothing, Nothing) + _analysis.NumSelected
            If _analysis.Transformed = 0 Then
                If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(175).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Then
                    _analysis.Transformed = 1
                End If
            End If
            If NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), New Object() {_rulerList(176).ParmString(0)}, Nothing, Nothing, Nothing) = 1 Then
                _analysis.Transformed = 2
            End If
        End If

        ' Collapses the combined value into a flag: any nonzero result becomes 1.
        If _analysis.NumYCases <> 0 Then _analysis.NumYCases = 1

        ' OneSampleT is set only when none of the selection items above contributed to
        ' NumSelected.
        If _analysis.NumSelected = 0 Then
            _analysis.OneSampleT = 1
        Else
            _analysis.OneSampleT = 0
        End If

        ' Select Case
        Select Case _rulerList(211).ParmString(0)

            ' Item 211 picks TranX and DFForm together. Choices 1 and 2 give TranX 1 or 2 with
            ' DFForm 1, choices 3 and 4 give the same TranX values with DFForm 0, and any other
            ' value clears both. TranX 0 later enables the term tables and blocks the Poisson
            ' outputs.
            Case 1
                _analysis.TranX = 1
                _analysis.DFForm = 1

            Case 2
                _analysis.TranX = 2
                _analysis.DFForm = 1

            Case 3
                _analysis.TranX = 1
                _analysis.DFForm = 0

            Case 4
                _analysis.TranX = 2
                _analysis.DFForm = 0

            Case Else
                _analysis.TranX = 0
                _analysis.DFForm = 0

        End Select

        ' Item 15 equal to 1 maps to format 0, and any other value maps to 2. The label loop below
        ' uses this only when a decimals choice is 0.
        _numberFormat = _rulerList(15).ParmString(0)
        If _numberFormat = 1 Then
            _numberFormat = 0
        Else
            _numberFormat = 2
        End If

        _labelCount = 13
        ReDim _labels(_labelCount)
        For _currentX = 1 To _labelCount
            ' The table string holds fixed-width three-character fields, one per label. For label
            ' 2 it reads characters 4 to 6, and Val turns them into an item index. A field that
            ' gives 0 leaves that label unset.
            _colIndex = CInt(Val(Mid(StringTable.GetString(958384), 1 + (_currentX - 1) * 3, 3)))
            If _colIndex > 0 Then
                _decimalsChoice = _rulerList(_colIndex).ParmString(0)
                Select Case _decimalsChoice
                    Case 0
                        If _numberFormat = 2 Then
                            _labels(_currentX) = StringTable.GetString(180486)
                        Else
                            _labels(_currentX) = StringTable.GetString(949498)
                        End If
                    Case Else
                        ' A nonzero decimals choice is shifted down by one before lookup, so
                        ' choice 3 asks GetDecimalFormat for 2.
                        _labels(_currentX) = IndexHelper.GetDecimalFormat(_decimalsChoice - 1, 20, True)
                End Select
            End If
        Next

        MathHelper.ReadAlpha(_rulerList(205).ParmString(0), _analysis.Alpha, _parseStatus)
        ' _parseStatus is overwritten by this second call, so only Alpha2's parse status survives.
        MathHelper.ReadAlpha(_rulerList(209).ParmString(0), _analysis.Alpha2, _parseStatus)
        ' Taking the absolute value keeps ZValue positive whichever tail sign the quantile routine
        ' returns for Alpha / 2.
        _analysis.ZValue = Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysis.Alpha / 2))
        ' For Alpha 0.05 the value passed for formatting is 100 * 0.95 = 95.
        _analysis.ConfLevel = ValueFormatter.FormatValue(100 * (1 - _analysis.Alpha), StringTable.GetString(118566))

        _analysis.MaxIter = CInt(MathHelper.ReadDouble(_rulerList(210).ParmString(0)))
        ' Clamps the iteration limit. A value of 0 or below becomes 10, and 5000 becomes 1000.
        If _analysis.MaxIter < 1 Then _analysis.MaxIter = 10
        If _analysis.MaxIter > 1000 Then
            _analysis.MaxIter = 1000
        End If

        _legendPosition = _rulerList(14).ParmString(0)

        ReDim _tertiaryFactors(1)
        ' Item 9 gives the covariate count and list. Item 10, together with the seed and point
        ' count from items 225 and 226, gives the factor count and list.
        CellWriter.ReadVariables(_rulerList(9).ParmString(0), 0, 0, _analysis.NumCovariates, _extraFactors)
        _seedValue = _rulerList(225).ParmString(0)
        _pointCount = _rulerList(226).ParmString(0)
        ModelBuilder2.ParseFactors(_rulerList(10).ParmString(0), _seedValue, _pointCount, _analysis.NumFactors, _factorList, False, "")

        _analysis.Model.NumXVars = _analysis.NumCovariates + _analysis.NumFactors
        ' A model with no covariates and no factors stops here with a message.
        If _analysis.Model.NumXVars = 0 Then
            _analysis.ErrorFound = StringTable.GetString(831706)
            GoTo ErrHandler2
        End If

        ' Four spare slots leave room for the role variables appended below: the time column and
        ' the optional E, S and SePt columns. Slot 0 is unused, since the loops start at 1.
        ReDim _analysis.Model.Vars(_analysis.Model.NumXVars + 4)
        _colIndex = 0
        ' _colIndex is the running fill position. Covariates come first with Fixed 1, then factors
        ' with Fixed 2, then the role variables in the order shown.
        For _currentX = 1 To _analysis.NumCovariates
            _colIndex = _colIndex + 1
            _analysis.Model.Vars(_colIndex) = _extraFactors(_currentX).Clone
            _analysis.Model.Vars(_colIndex).Fixed = 1
        Next

        For _currentX = 1 To _analysis.NumFactors
            _colIndex = _colIndex + 1
            _analysis.Model.Vars(_colIndex) = _factorList(_currentX).Clone
            _analysis.Model.Vars(_colIndex).Fixed = 2
            _analysis.Model.Vars(_colIndex).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            CellWriter.PrepareFactor(_analysis.Model.Vars(_colIndex))
        Next

        ' _sortOrder is reused here as the count read back, and _factorList is overwritten. The
        ' factors were already cloned into Vars above, so they are not lost. Only the first
        ' variable is kept; a count of 0 stops with a message.
        CellWriter.ReadVariables(_rulerList(1).ParmString(0), 0, 0, _sortOrder, _factorList)
        If _sortOrder > 1 Then
            _sortOrder = 1
        ElseIf _sortOrder = 0 Then
            _analysis.ErrorFound = StringTable.GetString(949569)
            GoTo ErrHandler2
        End If

        _colIndex = _colIndex + 1
        _analysis.Model.Vars(_colIndex) = _factorList(1).Clone
        _analysis.Model.Vars(_colIndex).Fixed = 1
        _analysis.Tcol = _colIndex
        _analysis.Rcol1 = _factorList(1).Var.VarNo
        _analysis.TLabel = ColumnWriter.FormatFactor(_factorList(1), _legendPosition, 0)

        ' The E variable is optional and is stored with Fixed 4. When absent, its column and row
        ' references are zeroed.
        CellWriter.ReadVariables(_rulerList(2).ParmString(0), 0, 0, _sortOrder, _factorList)
        If _sortOrder > 0 Then
            _colIndex = _colIndex + 1
            _analysis.Model.Vars(_colIndex) = _factorList(1).Clone
            _analysis.Model.Vars(_colIndex).Fixed = 4
            _analysis.Evar = _colIndex
            _analysis.Erow1 = _factorList(1).Var.VarNo
            _analysis.ELabel = ColumnWriter.FormatFactor(_factorList(1), _legendPosition, 0)

        Else
            _analysis.Evar = 0
            _analysis.Erow1 = 0
        End If

        ' The S variable is optional and is prepared like a factor. Its two titles are trimmed
        ' from items 5 and 6.
        CellWriter.ReadVariables(_rulerList(4).ParmString(0), 0, 0, _sortOrder, _factorList)
        If _sortOrder > 0 Then
            _colIndex = _colIndex + 1
            _analysis.Model.Vars(_colIndex) = _factorList(1).Clone
            _analysis.Model.Vars(_colIndex).Fixed = 1
            _analysis.SVar = _colIndex
            _analysis.SRow1 = _factorList(1).Var.VarNo
            _analysis.SLabel = ColumnWriter.FormatFactor(_factorList(1), _legendPosition, 0)
            CellWriter.PrepareFactor(_analysis.Model.Vars(_colIndex))

            _analysis.STitle = Trim(_rulerList(5).ParmString(0))
            _analysis.STitle2 = Trim(_rulerList(6).ParmString(0))

        Else
            _analysis.SVar = 0
            _analysis.SRow1 = 0

        End If

        ' The SePt variable is optional and is also stored with Fixed 4. When absent, _meanValue
        ' is reset as well.
        CellWriter.ReadVariables(_rulerList(11).ParmString(0), 0, 0, _sortOrder, _factorList)
        If _sortOrder > 0 Then
            _colIndex = _colIndex + 1
            _analysis.Model.Vars(_colIndex) = _factorList(1).Clone
            _analysis.Model.Vars(_colIndex).Fixed = 4
            _analysis.SePtVar = _colIndex
            _analysis.SePtVrRow = _factorList(1).Var.VarNo
            _analysis.SePtLabel = ColumnWriter.FormatFactor(_factorList(1), _legendPosition, 0)


        Else
            _analysis.SePtVar = 0
            _analysis.SePtVrRow = 0
            _meanValue = 0.0
        End If

        ' Store total length of a row in variables array
        _analysis.NumVrs = _colIndex
        ' VLab is indexed like Vars, and slot 0 holds a fixed heading from the string table.
        ReDim _analysis.Model.VLab(_analysis.NumVrs)
        _analysis.Model.VLab(0) = StringTable.GetString(387269)

        ReDim _args(_analysis.NumVrs)

        _maxVarNo = 0
        For _currentX = 1 To _analysis.NumVrs
            _analysis.Model.VLab(_currentX) = ColumnWriter.FormatFactor(_analysis.Model.Vars(_currentX), _legendPosition, 0)
            ' _args receives a clone of each variable's Var in column order.
            _args(_currentX) = _analysis.Model.Vars(_currentX).Var.Clone
            ' Leaves _maxVarNo at the highest VarNo among the model variables.
            If _maxVarNo < _analysis.Model.Vars(_currentX).Var.VarNo Then
                _maxVarNo = _analysis.Model.Vars(_currentX).Var.VarNo
            End If
        Next

        ' Set Model Options
        Select Case _rulerList(110).ParmString(0)

            ' Item 110 maps choices 0 to 3 to orders 1 to 4, choice 4 to order 0, and choice 5 to
            ' order 5. Any other value leaves MaxOrder as it was.
            Case 0
                _analysis.Model.MaxOrder = 1

            Case 1
                _analysis.Model.MaxOrder = 2

            Case 2
                _analysis.Model.MaxOrder = 3

            Case 3
                _analysis.Model.MaxOrder = 4

            Case 4
                _analysis.Model.MaxOrder = 0

            Case 5
                _analysis.Model.MaxOrder = 5

        End Select

        ' Orders 0 to 4 let SetModelTerms build the terms. Anything else, such as choice 5, takes
        ' a typed model string from item 148 and its order from item 128.
        Select Case _analysis.Model.MaxOrder
            Case 0 To 4
                ModelInitializer.SetModelTerms(_analysis.Model)

            Case Else
                _analysis.Model.InModel = _rulerList(148).ParmString(0)
                _analysis.Model.MaxOrder = CInt(MathHelper.ReadDouble(_rulerList(128).ParmString(0)))

        End Select

        ' The string is upper-cased and two separators are replaced by the same text before
        ' ExpandModelString parses it. A non-empty FormError stops the run.
        _analysis.Model.InModel = UCase(_analysis.Model.InModel)

        _analysis.Model.InModel = ValueFormatter.ReplaceText(_analysis.Model.InModel, StringTable.GetString(339021), StringTable.GetString(50054))
        _analysis.Model.InModel = ValueFormatter.ReplaceText(_analysis.Model.InModel, StringTable.GetString(327846), StringTable.GetString(50054))

        LogLinearModelHelpers.ExpandModelString(_analysis.Model)
        If Len(_analysis.Model.FormError) > 0 Then
            _analysis.ErrorFound = _analysis.Model.FormError
            GoTo ErrHandler2
        End If

        ' _dataRowCount becomes the largest observation count over the model variables. Fewer than 2
        ' rows stops the run.
        _sheetRowCount = CellWriter.GetCount()
        _dataRowCount = 0
        For _currentX = 1 To _analysis.NumVrs
            ' Each variable's count is taken against the sheet's row count read just above.
            _recordCount = CellWriter.CountObservations(_analysis.Model.Vars(_currentX).Var.VarNo, _sheetRowCount)
            If _recordCount > _dataRowCount Then
                _dataRowCount = _recordCount
            End If
        Next
        If _dataRowCount < 2 Then
            _analysis.ErrorFound = StringTable.GetString(940610)
            GoTo ErrHandler2
        End If

        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(_header)

        ' _groupSize is 1 only under the same condition that later runs WriteTermTable or
        ' WriteTermSection.
        If _analysis.TranX = 0 And (_rulerList(197).ParmString(0) = 1 Or _rulerList(198).ParmString(0) = 1) Then
            _groupSize = 1
        Else
            _groupSize = 0
        End If

        InitRulers()
        ProgressReporter.DoEvents()

        ' One note is appended before data preparation and another after selection, so the notes
        ' box shows how far the run got.
        NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(852774))

        PrepareCoxData()
        If Len(_analysis.ErrorFound) > 0 Then GoTo ErrHandler2

        ' BuildColumnLabels needs Tcol and NumCovariates, so it must follow the variable assembly
        ' and PrepareCoxData.
        ModelBuilder2.BuildColumnLabels(_analysis.Model.NoInt, _analysis.Tcol, _analysis.NumCovariates, _analysis.Model)

        SetPlotTitles()

        ' _endYear is cleared before RunSelection. RunSelection's error is checked before any
        ' output is written.
        _endYear = 0

        RunSelection()

        If Len(_analysis.ErrorFound) > 0 Then GoTo ErrHandler2

        NoteWriter.AppendText(_notesPanel.RichTextBox_Notes, StringTable.GetString(809094))

        If _rulerList(196).ParmString(0) <> 0 Then
            WriteSummary()
        End If

        ' Both Poisson outputs require a nonzero TranX as well as their own items.
        If _rulerList(30).ParmString(0) <> 0 And Not _analysis.TranX = 0 Then

            WritePoissonReport()

        End If


        If _rulerList(31).ParmString(0) <> 0 And Not _analysis.TranX = 0 Then

            WritePoissonSection()

        End If

        If _rulerList(23).ParmString(0) <> 0 Then

            WriteCoxReport()

        End If

        If _rulerList(25).ParmString(0) <> 0 Then
            BuildLabelText()

        End If
        If _rulerList(24).ParmString(0) <> 0 Then
            BuildPage()

        End If

        ' The term outputs run only when TranX is 0 and their item is exactly 1, not merely
        ' nonzero.
        If _analysis.TranX = 0 Then
            If _rulerList(197).ParmString(0) = 1 Then
                WriteTermTable()
            End If
            If _rulerList(198).ParmString(0) = 1 Then
                WriteTermSection()
            End If
        End If

        ' BuildSurvivalSection runs without any option check.
        BuildSurvivalSection()

        If _rulerList(19).ParmString(0) <> 0 Then
            WriteDataRows()
        End If

        If _rulerList(26).ParmString(0) <> 0 Then
            WriteReport()
        End If

        If _rulerList(29).ParmString(0) <> 0 Then
            BuildRegressionSection()
        End If

        If _rulerList(27).ParmString(0) <> 0 Then
            ' BuildSections reads its variant from _modelVariant, so the field must be set before
            ' each of the two calls.
            _modelVariant = 1
            BuildSections()
        End If

        If _rulerList(34).ParmString(0) <> 0 Then
            _modelVariant = 3
            BuildSections()
        End If

        If _rulerList(28).ParmString(0) <> 0 Then
            WriteSummaryReport()
        End If

        ' Starts from zero for the sections below. WritePictureSection runs only if the count ends
        ' above zero.
        _outputCount = 0
        If _rulerList(32).ParmString(0) <> 0 Then
            ' Items 32, 33, 35, 36, 37, 16 and 48 are among those combined into NumYCases above.
            ' Each call here passes its own sequence number, 1 to 7.
            SetColumnFormats(1, 68, 69, 14)
        End If
        If _rulerList(33).ParmString(0) <> 0 Then
            SetColumnFormats(2, 84, 85, 14)
        End If
        If _rulerList(35).ParmString(0) <> 0 Then
            SetColumnFormats(3, 88, 89, 14)
        End If
        If _rulerList(36).ParmString(0) <> 0 Then
            BuildPlotData(0, 4, 249, 250, 14)
        End If
        If _rulerList(37).ParmString(0) <> 0 Then
            BuildPlotData(0, 5, 243, 244, 14)
        End If
        If _rulerList(16).ParmString(0) <> 0 Then
            BuildPlotData(0, 6, 114, 115, 14)
        End If
        If _rulerList(48).ParmString(0) <> 0 Then
            BuildPlotData(0, 7, 64, 65, 14)
        End If

        If _outputCount > 0 Then

            ' The picture section uses note 13 as its title and writes the collected _outputNames.
            _header.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(_outputCount, _notes(13), 13, 13, 3, _outputNames, _sectionCount, _notes, _rulers, _sections, _header)
        End If

        ' Section slots are reserved after all writers have run, and the panel's settings report
        ' comes last.
        Call ReportPrinter.ReserveSectionSlots(_pageOffset, _sectionCount, _sections, _notes)
        Call _notesPanel.WriteProcSettingsReport(1, _header)
19:
        ' Both the normal path and ErrHandler's Resume reach this refresh. ErrHandler2 exits
        ' without it.
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default


        Exit Sub
ErrHandler:
        Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        ' Continues at the labelled refresh, which skips the section reservation and the settings
        ' report.
        Resume 19


' Reached by validation failures. It shows the stored message and leaves without refreshing the
' page display.
ErrHandler2:
        Cursor.Current = Cursors.Default
        MsgBox(_analysis.ErrorFound)
        Exit Sub

    End Sub


End Class
End Namespace
