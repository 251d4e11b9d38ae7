' Builds a multi-page report. It first reads settings from fixed slots of the passed cell records
' into class fields. It then runs one comparison for each pair of groups: without break factors it
' pairs each response level with each later one, and with factors it pairs each break with each
' later break, once per level. For each pair a test routine, the parameterless BuildReport
' overload and ISSRWT run in that order, reading the class fields set here, and a page break
' follows every pair but the last. Runtime errors show a fatal message and still refresh the page
' display.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotReport

    Friend Sub BuildReport(ByRef RespColGrpCol As Integer, ByRef Kolarr As ReportTypes.CellRecord(), ByRef pPFrmBreaks As FENBEFEN.PanelFrm)


        Dim ErrorNum As Integer = 316

        ' Both parameters are kept in fields so the other members of the partial class can read
        ' them, including the parameterless overload called inside the loops.
        _cells = Kolarr
        _inputPanel = pPFrmBreaks

        Call ReportPrinter.InitializeRuler(_document.TitleRuler)
        ReDim _labels(4)
        ReDim _extraItems(0)
        ' This gives indices 0 to 5, and the loops below use only 1 to MaxBreaks. MaxBreaks is
        ' capped at 5, so those indices stay in bounds.
        _factors = New Factors.FactorType(5) {}
        _grid = New Object(1, 1) {}
        '''''''''''''''''''''''''''''''''
        'Initialize Report
        '''''''''''''''''''''''''''''''''
        _sectionList = New ReportTypes.SectionListType(1) {}


        ' The handler covers only the lines after this one, so a failure in the setup above is not
        ' routed to ErrorHandler.
        On Error GoTo ErrorHandler
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        Dim VPerm As Single = 0
        RandomSource.Seed(VPerm)
        ValueTools.LoadLabels(RespColGrpCol, _columnHeaders)

        _firstLabel = ValueFormatter.FormatValue(_cells(151).ParagraphValues(0), _mode)
        _dataSourcePath = ValueFormatter.FormatValue(_cells(153).ParagraphValues(0), _mode)
        _fourthLabel = ValueFormatter.FormatValue(_cells(154).ParagraphValues(0), _mode)
        _outputFilePath = ValueFormatter.FormatValue(_cells(152).ParagraphValues(0), _mode)
        _inputRowCount = CInt(_cells(3).ParagraphValues(0))
        _inputKind = CType(_cells(122).ParagraphValues(0), FENBEFEN.Enums._InputType)
        Select Case _inputKind
            Case FENBEFEN.Enums._InputType.RespColGrpCol
                CellWriter.ReadVariables(_cells(63).ParagraphValues(0), 0, 0, _levelCount, _auxFactors)

            Case FENBEFEN.Enums._InputType.TwoCols
                _spanB = SpecParser.ReadFirstValue(1, _cells(123).ParagraphValues(0))
                _outputWidth = SpecParser.ReadFirstValue(1, _cells(124).ParagraphValues(0))
                ' The two values are joined with a separator from the string table, so the TwoCols
                ' input can be parsed by the same ReadVariables call that the RespColGrpCol branch
                ' uses.
                _summaryText = _spanB.ToString() & StringTable.GetString(50054) & _outputWidth.ToString()
                CellWriter.ReadVariables(_summaryText, 0, 0, _levelCount, _auxFactors)
        End Select

        ' With no levels there is nothing to compare. The jump goes to LE1a, which shows the
        ' message from header 70 and skips the page display refresh at LE1.
        If _levelCount <= 0 Then
            _errorMessage = _columnHeaders(70)
            GoTo LE1a
        End If
        _percent = MathHelper.ReadDouble(_cells(142).ParagraphValues(0))
        _ceiling = MathHelper.ReadDouble(_cells(149).ParagraphValues(0))
        _startColumn = CInt(_cells(127).ParagraphValues(0))
        _endCount = CInt(_cells(128).ParagraphValues(0))
        _testType = 0

        Select Case _cells(2).ParagraphValues(0)
            ' A value of 0 in slot 2 stores a negative magnitude of slot 69 with test type 2, and
            ' a value of 1 stores a positive magnitude with test type 1. Any other value leaves
            ' the test type at 0 and the limit unchanged.
            Case 0 : _testType = 2 : _lowerLimit = -Math.Abs(MathHelper.ReadDouble(_cells(69).ParagraphValues(0)))
            Case 1 : _testType = 1 : _lowerLimit = Math.Abs(MathHelper.ReadDouble(_cells(69).ParagraphValues(0)))
        End Select

        _endColumn = CInt(_cells(129).ParagraphValues(0))
        _scaleB = CInt(_cells(130).ParagraphValues(0))
        _sectionCount = CInt(_cells(131).ParagraphValues(0))
        _showHistograms = CInt(_cells(76).ParagraphValues(0))
        _nameOption = CInt(_cells(72).ParagraphValues(0))
        _labelOption = CInt(_cells(73).ParagraphValues(0))
        _showProbabilityPlots = CInt(_cells(77).ParagraphValues(0))
        _showBoxPlot = CInt(_cells(78).ParagraphValues(0))
        _showMannWhitney = CInt(_cells(75).ParagraphValues(0))
        _limitA = CInt(_cells(30).ParagraphValues(0))
        _limitB = CInt(_cells(31).ParagraphValues(0))
        _limitC = CInt(_cells(32).ParagraphValues(0))
        _dataRowCount = CellWriter.GetCount()

        ' The count is clamped to at least 1, so the row range from _firstDataRow to _lastDataRow
        ' is never empty.
        If _dataRowCount < 1 Then _dataRowCount = 1
        _firstDataRow = 1

        _lastDataRow = _dataRowCount
        _mode = 0

        If _mode = 1 Then _mode = 0 Else _mode = 2
        _testAlpha = MathHelper.ReadDouble(_cells(70).ParagraphValues(0))
        ' For example, a percent of 95 gives a complement of 0.05.
        _complement = 1 - _percent / 100
        _percentText = _percent.ToString()
        With _inputPanel
            NoteWriter.AppendText(.RichTextBox_Notes, ReportSettings.MessageTexts(65))
        End With
        ReportPrinter.ResetDocument(_document)
        If _inputKind = FENBEFEN.Enums._InputType.RespColGrpCol Then
            CellWriter.ReadVariables(_cells(126).ParagraphValues(0), 0, 0, _degreesOfFreedom, _secondaryFactorTypes)
            _breakParams.MaxBreaks = MathHelper.Min(5, _degreesOfFreedom)
            For _factorIndex = 1 To _breakParams.MaxBreaks
                _factors(_factorIndex).Varin = SpecParser.ReadFirstValue(0, _secondaryFactorTypes(_factorIndex).Var.VarNo.ToString())
            Next _factorIndex
        Else
            _breakParams.MaxBreaks = 1
            ' The TwoCols input always uses a single break, built from an empty spec.
            For _factorIndex = 1 To _breakParams.MaxBreaks : _factors(_factorIndex).Varin = SpecParser.ReadFirstValue(0, "") : Next _factorIndex
        End If
        ColumnWriter.LBreaks(_breakParams, _factors, _grid, False, False, 0)
        ReportSettings.PageLayout.OutputWidth = 100 : ProgressReporter.DoEvents()

        ' NumVars is filled in by LBreaks, and its value decides which loop below runs.
        If _breakParams.NumVars = 0 Then 'No Factors
            ' With fewer than two levels no pair exists, so the method restores the cursor and
            ' returns before any section or settings report is written.
            If _levelCount < 2 Then
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
            For _factorIndex = 1 To _levelCount
                For _currentIteration = _factorIndex + 1 To _levelCount

                    Call RunGroupedMeans()
                    ProgressReporter.DoEvents()


                    Call BuildReport()
                    ProgressReporter.DoEvents()

                    ISSRWT()

                    ' The only pair that skips a break is factorIndex = n-1 with currentIteration
                    ' = n, which is the last pair. For n = 3 the pairs are (1,2), (1,3) and (2,3),
                    ' so breaks follow only the first two.
                    If _factorIndex < _levelCount - 1 Or _currentIteration < _levelCount Then
                        ReportSettings.PageLayout.PageBreakFlag = -1
                        ReportPrinter.InsertPageBreakIfNeeded(_document)
                        ReportSettings.PageLayout.CurrentPage = 0
                    End If


                    ProgressReporter.DoEvents()


                Next _currentIteration

            Next _factorIndex
        Else
            For _factorIndex = 1 To _levelCount
                For _breakRow = 1 To _breakParams.NumBreaks
                    For _breakCol = _breakRow + 1 To _breakParams.NumBreaks
                        Call RunTwoMeansTest()
                        ProgressReporter.DoEvents()

                        Call BuildReport()
                        ProgressReporter.DoEvents()

                        ISSRWT()

                        ' This check is false only for the final triple: the last level, breakRow
                        ' = NumBreaks-1 and breakCol = NumBreaks. That triple is the last one the
                        ' loops produce, so no break is left trailing after the last section.
                        If _factorIndex < _levelCount Or _breakRow < _breakParams.NumBreaks - 1 Or _breakCol < _breakParams.NumBreaks Then
                            ReportSettings.PageLayout.PageBreakFlag = -1
                            ReportPrinter.InsertPageBreakIfNeeded(_document)
                            ReportSettings.PageLayout.CurrentPage = 0
                        End If
                        ProgressReporter.DoEvents()


                    Next _breakCol
                Next _breakRow
            Next _factorIndex
        End If
        ' Section slots and the settings report are added once, after all pair sections are in the
        ' document.
        ReportPrinter.ReserveSectionSlots(0, _breakIndex, _sectionList, _columnHeaders)
        _inputPanel.WriteProcSettingsReport(1, _document)
LE1:    ReportPrinter.RefreshPageDisplay(True)

        Cursor.Current = Cursors.Default

        Exit Sub
' After showing the error, Resume LE1 continues at the refresh, so a document that was partly
' built is still displayed.
ErrorHandler:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume LE1

LE1a:
        Cursor.Current = Cursors.Default
        MsgBox(_errorMessage)

    End Sub
End Class
End Namespace
