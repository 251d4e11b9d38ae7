' Builds a report of regression plots from the settings held in an array of cell records.
' RunRegressionPlots first reads the Y variables, one required X variable and up to two optional
' variables into _regression, checking each. It then fits one model per Y variable, each pass
' starting from a saved copy in _linRegOutput. After each fit it writes whichever of eight plots
' are switched on by non-zero cells 41 to 48. Input problems set FormError and jump to L2, and
' runtime errors jump to L1; both paths end at L0, which restores switched cells and refreshes the
' page display.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder8

#Region " Code Window"


    ''' <summary>
    ''' The arrays are passed ByRef and stored in fields, so the plot writers and helper methods
    ''' called below read the same cells and panel. Each Y variable gets its own fit, its own plot
    ''' set and, except for the last, a page break.
    ''' </summary>
    Friend Sub RunRegressionPlots(ByRef procId As Integer, ByRef cells As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)
        _cells = cells
        _panelForm = panel
        Call ReportPrinter.InitializeRuler(_document.TitleRuler)

        Call RegressionMethods.AllocateArrays(_regression)
        Call RegressionMethods.AllocateArrays(_linRegOutput)
        ' Sums gets two slots (0 and 1), and the label and name arrays are sized for the indices
        ' the plot writers fill.
        _currentRow.Sums = New Double(1) {}
        _sectionLists = New ReportTypes.SectionListType(1) {}
        _axisLabels = New String(5) {}
        _comparisonNames = New String(4) {}
        _footerNames = New String(4) {}
        Dim residualPoints() As ScatterPlots.PlotArrayType
        Dim residualIndex As Integer
        Dim absResidualPoints() As ScatterPlots.PlotArrayType
        Dim absResidualIndex As Integer
        Dim rStudentPoints() As ScatterPlots.PlotArrayType
        Dim rStudentIndex As Integer
        Dim sequencePoints() As ScatterPlots.PlotArrayType
        Dim sequenceIndex As Integer
        Dim serialPoints() As ScatterPlots.PlotArrayType
        Dim serialIndex As Integer
        Dim nextIndex As Integer
        Dim seedValue As Single = 0
        Call RandomSource.Initialize(seedValue)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' The ruler counter restarts at zero for each run, so a report does not continue the
        ' numbering of an earlier one.
        ReportSettings.RulerCounter = 0

        ' From here on, any runtime error jumps to L1, which still passes through the cell restore
        ' at L0.
        On Error GoTo L1
        Call ValueTools.LoadProcedureLabels(procId, _labelsText)

        Call ApplySelection(_regression, _cells)
        _regression.NV = 2

        ' Cell 61 feeds both this value, passed later to FormatFactor and CreateProbPlot, and the
        ' VariableLabels setting of the scatter plots.
        _maxIterations = CInt(_cells(61).Values(0))
        _regression.Vars = New Factors.FactorType(4) {}
        ' Cell 1 holds the Y variable list; NY is the count read, and the run stops with a message
        ' if it is below 1.
        Call CellWriter.ReadVariables(_cells(1).Values(0), 0, 0, _regression.NY, _regression.YVars)
        If _regression.NY < 1 Then
            _regression.FormError = StringTable.GetString(951880)
            GoTo L2
        End If
        ' Cell 2 must name exactly one variable: none and more than one raise different messages.
        ' The variable goes into Vars(1), and Xp and Yp are fixed at 1 and 2, so the current Y
        ' variable later fills Vars(2).
        Call CellWriter.ReadVariables(_cells(2).Values(0), 0, 0, _plotIndex, _factors)
        Select Case _plotIndex
            Case 0
                _regression.FormError = StringTable.GetString(951965)
                GoTo L2
            Case 1
                _regression.NInV = 1
                _regression.Vars(1) = _factors(1).Clone
                _regression.XV = _factors(1).Var.VarNo

                _regression.Xp = 1

                _regression.NInV = 2

                _regression.Yp = 2
            Case Else
                _regression.FormError = StringTable.GetString(952050)
                GoTo L2
        End Select

        ' Cell 3 is optional; when it names one variable, that variable goes into the next free
        ' Vars slot and FP records that slot. For example, NInV moves from 2 to 3 and FP becomes
        ' 3.
        Call CellWriter.ReadVariables(_cells(3).Values(0), 0, 0, _plotIndex, _factors)
        Select Case _plotIndex
            Case 0
                '---Nothing
            Case 1
                _regression.NInV = _regression.NInV + 1
                _regression.FP = _regression.NInV
                _regression.Vars(_regression.NInV) = _factors(1).Clone
                _regression.F_V = _factors(1).Var.VarNo
            Case Else
                _regression.FormError = StringTable.GetString(952123)
                GoTo L2
        End Select

        ' Cell 4 follows the same rule as cell 3. With both present, NInV reaches 4, the highest
        ' index of Vars; with only cell 4, WP is 3.
        Call CellWriter.ReadVariables(_cells(4).Values(0), 0, 0, _plotIndex, _factors)
        Select Case _plotIndex
            Case 0
                '---Nothing
            Case 1
                _regression.NInV = _regression.NInV + 1

                _regression.WP = _regression.NInV

                _regression.Vars(_regression.NInV) = _factors(1).Clone
                _regression.Wv = _factors(1).Var.VarNo
            Case Else
                _regression.FormError = StringTable.GetString(952123)
                GoTo L2
        End Select

        Amount2 = MathHelper.ReadDouble(_cells(165).Values(0))

        ' Cell 165 is read as a percentage, so 5 gives a spacing of 1 - 0.05 = 0.95.
        BaseSpacing = 1 - (Amount2 / 100.0#)

        Mode = CInt(_cells(167).Values(0))

        IsCompact = CInt(_cells(179).Values(0))

        ' The display mode comes from cell 180 when IsCompact is 0 and from cell 174 otherwise.
        ' Amount is read only when IsCompact is exactly 1.
        If IsCompact = 0 Then
            DisplayMode = CInt(_cells(180).Values(0))
        Else
            DisplayMode = CInt(_cells(174).Values(0))
        End If
        If IsCompact = 1 Then
            Amount = MathHelper.ReadDouble(_cells(173).Values(0))
        End If
        Offset = MathHelper.ReadDouble(_cells(172).Values(0))

        _regression.NoInt = CInt(_cells(5).Values(0))
        ' Parameter loading can set FormError; any message stops the run before the document is
        ' reset.
        Call RegressionMethods.LoadParameters(_regression, _cells)
        If _regression.FormError > "" Then
            GoTo L2
        End If
        _regression.Nrows = CellWriter.GetCount()
        ' The document is reset and the standard rulers set only after all input checks above have
        ' passed.
        Call ReportPrinter.ResetDocument(_document)

        Call ReportPrinter.SetStandardRulers(_rulers, 30)

        ' _linRegOutput keeps the configured model. Each pass below restores _regression from it,
        ' so a fit for one Y variable does not carry into the next.
        _linRegOutput = _regression.Clone
        For _yIndex = 1 To _regression.NY
            _regression = _linRegOutput.Clone
            _extraSectionCount = 0
            _firstSectionCount = 0
            Call RegressionMethods.InitializeSettings(_regression, _cells, _labelsText)

            If Len(_regression.FormError) > 0 Then
                GoTo L2
            End If

            _regression.ZWarn = 0
            _regression.Collab = New String(_regression.NInV) {}
            _regression.Collab(0) = StringTable.GetString(387269)
            _regression.Vt = New DataTypes.ValueType(_regression.NInV) {}
            ' The current Y variable replaces the slot at Yp, so labels, value types and
            ' MaxColUsed are built for this Y.
            _regression.Vars(_regression.Yp) = _regression.YVars(_yIndex).Clone
            _regression.YV = _regression.YVars(_yIndex).Var.VarNo
            _regression.MaxColUsed = 0
            ' Collab(0) holds a fixed string and Collab(1..NInV) the formatted variable names.
            ' MaxColUsed ends as the largest VarNo among Vars(1..NInV).
            For _rowIndex2 = 1 To _regression.NInV
                _regression.Collab(_rowIndex2) = ColumnWriter.FormatFactor(_regression.Vars(_rowIndex2), _maxIterations, 0)

                _regression.Vt(_rowIndex2) = _regression.Vars(_rowIndex2).Var.Clone()

                If _regression.MaxColUsed < _regression.Vars(_rowIndex2).Var.VarNo Then
                    _regression.MaxColUsed = _regression.Vars(_rowIndex2).Var.VarNo
                End If
            Next _rowIndex2
            ' The row count is checked on every pass, although it is read only once before the
            ' loop.
            If _regression.Nrows <= 0 Then
                _regression.FormError = StringTable.GetString(952202)
                GoTo L2
            End If
            Call AccumulateRows()

            If Len(_regression.FormError) > 0 Then
                GoTo L2
            End If
            _regression.Warning = ""
            ' Fitting stops with a message when N is below 2.
            If _regression.N < 2 Then
                _regression.FormError = ReportSettings.MessageTexts(447)
                GoTo L2
            End If

            ' The plots below read _plotPoints and _standardErrors, so the fit and diagnostics
            ' must run first.
            Call RegressionMethods.FitLinearRegression(_regression)

            Call ComputeFitAndDiagnostics()

            Call ProgressReporter.DoEvents()
            Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(952299))

            ' These fields are shared by every plot of this Y variable. Each block below then
            ' overwrites labels, row count, the interactive flag and the four display settings
            ' from its own cells.
            _scatterParams.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            _scatterParams.VariableLabels = CInt(_cells(61).Values(0))
            _scatterParams.Overlay = 0

            _scatterParams.NumGroups = 1
            _scatterParams.GroupName = New String(1) {}
            _scatterParams.GroupName(1) = StringTable.GetString(120110)
            _scatterParams.Labels.G = StringTable.GetString(120110)

            _axisSettings.XLabel = _regression.Collab(_regression.Xp)

            _axisSettings.YLabel = _regression.Collab(_regression.Yp)
            _scatterParams.Labels.T1 = ""
            _scatterParams.Labels.T2 = ""
            ' Offset, read from cell 172, becomes the Alpha shown on the plots.
            _scatterParams.Alpha = Offset
            _scatterParams.NoInt = _regression.NoInt
            _scatterParams.Labels.XVar = _axisSettings.XLabel
            _scatterParams.Labels.YVar = _axisSettings.YLabel

            ' Cell 41 turns on the plot of _plotPoints as they stand. It is the only plot that
            ' uses _firstSectionCount and _footerNames; the others share _extraSectionCount and
            ' _comparisonNames, and both counters restart at 0 for each Y variable.
            If _cells(41).Values(0) <> 0 Then
                _scatterParams.NumRows = _regression.NRowsEst
                _scatterParams.EditInteractive = CInt(_cells(72).Values(0))
                _scatterParams.Labels.X = _axisSettings.XLabel
                _scatterParams.Labels.Y = _axisSettings.YLabel
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X
                _scatterParams.Labels.XVarDataType = CellWriter.GetDataType(_regression.XV)
                _scatterParams.Labels.YVarDataType = CellWriter.GetDataType(_regression.YV)

                With _cells(71)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(952324)


                Call PlotWriter2.WritePlot(_scatterParams, _plotPoints, _firstSectionCount, _footerNames, _cells(71).Values(0), _panelForm)

            End If
            If _cells(42).Values(0) <> 0 Then

                _scatterParams.EditInteractive = CInt(_cells(76).Values(0))

                _scatterParams.NumRows = _regression.NRowsEst
                _scatterParams.Labels.X = _axisSettings.XLabel
                _scatterParams.Labels.Y = StringTable.GetString(567891) & _axisSettings.YLabel
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X
                _scatterParams.Labels.XVarDataType = CellWriter.GetDataType(_regression.XV)

                _scatterParams.Labels.YVarDataType = DataTypes.DataKind.Number

                ' The array runs from 0 to NumRows, and the loop fills 1 to NumRows, matching the
                ' indexing of _plotPoints. Only the copies in this array get the residual as Y.
                ReDim residualPoints(_scatterParams.NumRows)
                For residualIndex = 1 To _scatterParams.NumRows
                    residualPoints(residualIndex) = _plotPoints(residualIndex).Clone
                    residualPoints(residualIndex).Y = _plotPoints(residualIndex).Resid
                Next residualIndex

                With _cells(75)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(906455)

                Call PlotWriter2.WritePlot(_scatterParams, residualPoints, _extraSectionCount, _comparisonNames, _cells(75).Values(0), _panelForm)
            End If
            If _cells(43).Values(0) <> 0 Then
                _scatterParams.EditInteractive = CInt(_cells(65).Values(0))
                _scatterParams.NumRows = _regression.NRowsEst
                _scatterParams.Labels.X = _axisSettings.XLabel
                _scatterParams.Labels.Y = StringTable.GetString(952357) & _axisSettings.YLabel & StringTable.GetString(952380)
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X
                _scatterParams.Labels.XVarDataType = CellWriter.GetDataType(_regression.XV)
                _scatterParams.Labels.YVarDataType = DataTypes.DataKind.Number
                ' Same copy as the residual plot, but Y is the absolute residual, so a residual of
                ' -2.5 plots at 2.5.
                ReDim absResidualPoints(_scatterParams.NumRows)
                For absResidualIndex = 1 To _scatterParams.NumRows
                    absResidualPoints(absResidualIndex) = _plotPoints(absResidualIndex).Clone
                    absResidualPoints(absResidualIndex).Y = System.Math.Abs(_plotPoints(absResidualIndex).Resid)
                Next absResidualIndex
                With _cells(64)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(952385)

                Call PlotWriter2.WritePlot(_scatterParams, absResidualPoints, _extraSectionCount, _comparisonNames, _cells(64).Values(0), _panelForm)
            End If
            If _cells(44).Values(0) <> 0 Then
                _scatterParams.EditInteractive = CInt(_cells(111).Values(0))
                _scatterParams.NumRows = _regression.NRowsEst
                _scatterParams.Labels.X = _axisSettings.XLabel
                _scatterParams.Labels.Y = StringTable.GetString(952438) & _axisSettings.YLabel & StringTable.GetString(36888)
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X
                _scatterParams.Labels.XVarDataType = CellWriter.GetDataType(_regression.XV)
                _scatterParams.Labels.YVarDataType = DataTypes.DataKind.Number
                ' Y is the RStudent value of each point, and X stays as in _plotPoints.
                ReDim rStudentPoints(_scatterParams.NumRows)
                For rStudentIndex = 1 To _scatterParams.NumRows
                    rStudentPoints(rStudentIndex) = _plotPoints(rStudentIndex).Clone
                    rStudentPoints(rStudentIndex).Y = _plotPoints(rStudentIndex).RStudent
                Next rStudentIndex
                With _cells(68)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(952457)

                Call PlotWriter2.WritePlot(_scatterParams, rStudentPoints, _extraSectionCount, _comparisonNames, _cells(68).Values(0), _panelForm)
            End If
            If _cells(45).Values(0) <> 0 Then
                _scatterParams.EditInteractive = CInt(_cells(115).Values(0))
                _scatterParams.NumRows = _regression.NRowsEst
                _scatterParams.Labels.X = StringTable.GetString(10248)
                _scatterParams.Labels.Y = StringTable.GetString(952504) & _axisSettings.YLabel & StringTable.GetString(36888)
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X

                _scatterParams.Labels.XVarDataType = DataTypes.DataKind.Number
                _scatterParams.Labels.YVarDataType = DataTypes.DataKind.Number
                ' Both axes are replaced: X becomes the Row stored on each point and Y its
                ' residual, giving residuals in row order.
                ReDim sequencePoints(_scatterParams.NumRows)
                For sequenceIndex = 1 To _scatterParams.NumRows
                    sequencePoints(sequenceIndex) = _plotPoints(sequenceIndex).Clone
                    sequencePoints(sequenceIndex).Y = _plotPoints(sequenceIndex).Resid
                    sequencePoints(sequenceIndex).X = _plotPoints(sequenceIndex).Row
                Next sequenceIndex

                With _cells(114)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(952525)
                Call PlotWriter2.WritePlot(_scatterParams, sequencePoints, _extraSectionCount, _comparisonNames, _cells(114).Values(0), _panelForm)
            End If
            If _cells(46).Values(0) <> 0 Then
                _scatterParams.EditInteractive = CInt(_cells(119).Values(0))
                ' Each point pairs a residual with the next one, so there is one point fewer than
                ' rows. With NRowsEst = 4, the three points are (r1, r2), (r2, r3) and (r3, r4).
                ' With NRowsEst = 1, the loop does not run.
                _scatterParams.NumRows = _regression.NRowsEst - 1

                _scatterParams.Labels.X = StringTable.GetString(952578)
                _scatterParams.Labels.Y = StringTable.GetString(952504) & _axisSettings.YLabel & StringTable.GetString(36888)
                _scatterParams.Labels.T = _scatterParams.Labels.Y & StringTable.GetString(567973) & _scatterParams.Labels.X

                _scatterParams.Labels.XVarDataType = DataTypes.DataKind.Number
                _scatterParams.Labels.YVarDataType = DataTypes.DataKind.Number

                ReDim serialPoints(_scatterParams.NumRows)
                For serialIndex = 1 To _scatterParams.NumRows
                    nextIndex = serialIndex + 1
                    ' Each point starts from a copy of the later row, and its X is then set to the
                    ' earlier row's residual.
                    serialPoints(serialIndex) = _plotPoints(nextIndex).Clone
                    serialPoints(serialIndex).Y = _plotPoints(nextIndex).Resid
                    serialPoints(serialIndex).X = _plotPoints(serialIndex).Resid
                Next serialIndex

                With _cells(118)
                    _scatterParams.PlotSubType = .PlotSubType
                    _scatterParams.ShowRadiusPct = .ShowRadiusPct
                    _scatterParams.ShowAlpha = .ShowAlpha
                    _scatterParams.ShowNoInt = .ShowNoInt
                End With
                _scatterParams.OutMsg = StringTable.GetString(952611)
                Call PlotWriter2.WritePlot(_scatterParams, serialPoints, _extraSectionCount, _comparisonNames, _cells(118).Values(0), _panelForm)
            End If
            If _cells(47).Values(0) <> 0 Then
                ' The labels are set again because the earlier plot blocks leave _axisSettings in
                ' place only if they ran.
                _axisSettings.XLabel = _regression.Collab(_regression.Xp)
                _axisSettings.YLabel = _regression.Collab(_regression.Yp)

                ' The histogram draws from _standardErrors with N as its count. Cell 122 supplies
                ' the value and sub type, and cell 123 supplies the integer setting.
                Call PlotRenderer.CreateHistogram("", _cells(122).Values(0), CInt(_cells(123).Values(0)), _cells(122).PlotSubType, _extraSectionCount, _comparisonNames, _regression.N, _standardErrors, StringTable.GetString(39112), StringTable.GetString(952504) & _axisSettings.YLabel & StringTable.GetString(36888), _panelForm)
            End If
            If _cells(48).Values(0) <> 0 Then
                ' The normal probability plot takes cells 126 and 127 whole, together with the
                ' same _standardErrors and N as the histogram.
                Call PlotRenderer.CreateProbPlot(_cells(126), _cells(127), _maxIterations, _extraSectionCount, _comparisonNames, _regression.N, _standardErrors, StringTable.GetString(952504) & _axisSettings.YLabel & StringTable.GetString(36888), _panelForm, 1, 0.0)
            End If
            Call FillPageContent()


            ' A page break follows every Y variable but the last. With NY = 3, breaks come after
            ' the first and second. The page counter is reset so the next variable's output starts
            ' a new page count.
            If _yIndex < _regression.NY Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                ReportPrinter.InsertPageBreakIfNeeded(_document)
                ReportSettings.PageLayout.CurrentPage = 0
            End If

            Call ProgressReporter.DoEvents()

        Next _yIndex

        ' Slot reservation and the settings report run once, after all Y variables, and only when
        ' no input error jumped past them.
        Call ReportPrinter.ReserveSectionSlots(_axisCount, _sectionCount, _sectionLists, _labelsText)
        _panelForm.WriteProcSettingsReport(1, _document)

L0:
        ' Oh lists cells that were switched while the procedure ran. A negative entry clears cell
        ' |entry| to 0, and a positive entry sets that cell to 1. An entry not yet noted (a run
        ' stopped before they were) is 0 and has nothing to restore.
        For _rowIndex2 = 1 To _regression.NOh
            _crossIndex = _regression.Oh(_rowIndex2)
            If _crossIndex < 0 Then
                _cells(System.Math.Abs(_crossIndex)).Values(0) = 0
            ElseIf _crossIndex > 0 Then
                _cells(_crossIndex).Values(0) = 1
            End If
        Next _rowIndex2

        ' Both the normal and the error paths arrive here, so the page display is refreshed and
        ' the cursor restored whichever way the run ended.
        Call ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
' Runtime errors show a fatal error notice. Resume L0 clears the error state and continues at the
' restore step, not at the failing line.
L1:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume L0
' Input errors land here. The cursor is reset and the message is shown, and the routine then
' passes through L0, so the cell restore and the page refresh still run.
L2:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' FormError holds the message set by whichever check failed.
        MsgBox(_regression.FormError)
        GoTo L0

    End Sub

#End Region

End Class
End Namespace
