' Builds a multi-section summary report on a panel form from the settings carried in an array of
' cell records. It reads counts and flags from fixed entries of that array and sizes the label and
' value arrays. It then makes one pass per Factors entry, running a fixed chain of scan, matrix
' and regression steps and writing each table or plot whose flag is non-zero. Class fields such as
' Bands, Cluster, ValueRows, _rowLabels and Prefix carry state between these steps. A non-empty
' Prefix ends the run at TheEnd with a message box, while normal runs and trapped errors both
' finish at Cleanup.
Namespace Reporting
    Partial Friend NotInheritable Class SummaryReport

        ''' <summary>
        ''' Action chooses which texts LoadLabels puts in _messageTexts, TheCols becomes Bands, and
        ''' the form receives notes, plots and the settings report.
        ''' </summary>
        Friend Sub BuildReport(ByRef Action As Integer, ByRef TheCols() As ReportTypes.CellRecord, ByRef RepeatedMeasuresForm As FENBEFEN.PanelFrm)

            Dim TitleName As String
            Dim SubtitleName As String
            Dim ProbTitle As String

            ' These lines run before On Error is set, so an exception here goes to the caller
            ' rather than to ErrHandler.
            Bands = TheCols
            _panelForm = RepeatedMeasuresForm
            ReportPrinter.InitializeRuler(_tableFormat.TitleRuler)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportSettings.RulerCounter = 0
            ' Both arrays hold five strings, indexes 0 to 4.
            _variableNames = New String(4) {}
            Aliases = New String(4) {}

            'Set up error trapping
            On Error GoTo ErrHandler

            ValueTools.LoadLabels(Action, _messageTexts)

            Epoch = CInt(Bands(210).Values(0))
            ' Each call reads the first value of one band into a count and its matching array; the
            ' counts bound the loops below.
            CellWriter.ReadVariables(Bands(204).Values(0), 0, 0, Generation, Factors)
            CellWriter.ReadVariables(Bands(205).Values(0), 0, 0, LastRow, Factors2)
            CellWriter.ReadVariables(Bands(206).Values(0), 0, 0, Priority, Scores)

            ' A zero count ends the run with a message, and TheEnd skips RefreshPageDisplay and
            ' the settings report.
            If Generation = 0 Then
                Prefix = _messageTexts(22)
                GoTo TheEnd
            ElseIf LastRow = 0 Then
                Prefix = _messageTexts(26)
                GoTo TheEnd
            End If

            '-- ******************** --
            For Delay = 1 To 6
                ' Bands 190 to 195 give one digit count per column: zero leaves the format empty,
                ' and 3 calls GetDecimalFormat(2, 20, True).
                Denominator = CInt(Bands(Delay + 189).Values(0))
                Select Case Denominator
                    Case 0
                        _columnFormats(Delay) = ""
                    Case Else
                        _columnFormats(Delay) = IndexHelper.GetDecimalFormat(Denominator - 1, 20, True)
                End Select
            Next Delay
            '-- ******************** --

            Numerator = 100
            Exponent = MathHelper.ReadDouble(Bands(237).Values(0))
            If Exponent < 1 Then Exponent = 1
            ' The upper limit is applied last, so LastRow 5 with a read value of 7 gives Exponent
            ' 4 and Mask 1, and LastRow 1 leaves Exponent 0.
            If Exponent > LastRow - 1 Then
                Exponent = LastRow - 1
            End If
            Mask = CInt(LastRow - Exponent)

            ReDim _caseRecords(LastRow)
            ' Cluster is the first slot past the LastRow entries of Factors2; with LastRow 3 it is
            ' 4, and Frame becomes 5 when Priority is positive.
            Cluster = LastRow + 1
            Marker = Cluster
            If Priority > 0 Then
                Tick = 1
                Frame = Cluster + 1
                ReDim Preserve Factors2(Frame)
                Factors2(Cluster + 1) = Scores(1)
                Cursor = Scores(1).Var.VarNo
            Else
                Frame = Cluster
                ReDim Preserve Factors2(Frame)
                Tick = 0
                Drift = 1.0
            End If

            ReDim _rowLabels(Frame)
            ' Slot 0 takes a fixed text, and slots 1 to Frame take formatted factor labels.
            _rowLabels(0) = _messageTexts(32)
            ReDim ValueRows(Frame)
            Closes = 0

            For Delay = 1 To Frame
                _rowLabels(Delay) = ColumnWriter.FormatFactor(Factors2(Delay), Epoch, 0)
                ValueRows(Delay) = Factors2(Delay).Var
                ' Closes ends as the largest VarNo across Factors2 slots and every Factors entry,
                ' so Ranks can be indexed by any VarNo.
                If Closes < Factors2(Delay).Var.VarNo Then Closes = Factors2(Delay).Var.VarNo
            Next Delay

            For Delay = 1 To Generation
                If Closes < Factors(Delay).Var.VarNo Then Closes = Factors(Delay).Var.VarNo
            Next Delay

            ReDim Ranks(Closes)
            ' Each value below switches one table or plot on when non-zero.
            Opens = CInt(Bands(212).Values(0))
            Writes = CInt(Bands(213).Values(0))
            Reads = CInt(Bands(225).Values(0))
            Saves = CInt(Bands(226).Values(0))
            Loads = CInt(Bands(227).Values(0))
            Evictions = CInt(Bands(230).Values(0))
            Misses = CInt(Bands(223).Values(0))
            Hits = CInt(Bands(224).Values(0))
            Warnings = CInt(Bands(239).Values(0))
            Errors = CInt(Bands(214).Values(0))
            Checks = CInt(Bands(215).Values(0))
            Attempts = CInt(Bands(216).Values(0))
            Timeout = CInt(Bands(222).Values(0))
            Retries = CInt(Bands(141).Values(0))
            Threads = CInt(Bands(142).Values(0))
            Exposure = CInt(Bands(232).Values(0))
            Contrast = CInt(Bands(231).Values(0))
            Gamma = CInt(Bands(233).Values(0))
            Brightness = CInt(Bands(234).Values(0))

            Saturation = 14
            ReDim _sectionIndexes(Saturation)
            ReDim _sectionMarks(Saturation, 1)

            ' List numbers 1 and 2 fill both section arrays from bands 182 and 183.
            CellWriter.ParseColumnList(1, Bands(182).Values(0), _sectionIndexes, _sectionMarks)
            CellWriter.ParseColumnList(2, Bands(183).Values(0), _sectionIndexes, _sectionMarks)

            Hue = 0
            If Generation > 0 Then
                For Plane = 1 To Saturation
                    If _sectionIndexes(Plane) >= Generation Then
                        Axis = _sectionMarks(Plane, Generation)
                        If Axis > 0 Then
                            Hue = -1
                            Exit For
                        End If
                    End If
                Next Plane
            End If

            Dimension = CellWriter.GetCount()
            ' A count below 1 stops the run with a message before any page is written.
            If Dimension < 1 Then
                Prefix = _messageTexts(27)
                GoTo TheEnd
            End If

            Reserve = Dimension

            ProgressReporter.DoEvents()

            Capacity = CInt(Bands(211).Values(0))
            ' A band value of 1 maps to 0, and any other value maps to 2.
            If Capacity = 1 Then
                Capacity = 0
            Else
                Capacity = 2
            End If
            ' The document is reset once, so every pass appends to the same document.
            ReportPrinter.ResetDocument(_tableFormat)
            InitializeRulerData()

            For Budget = 1 To Generation

                ' Each pass writes the current Factors entry into slot Cluster, so the steps below
                ' see it as the last row with a fresh label.
                Factors2(Cluster) = Factors(Budget)
                ValueRows(Cluster) = Factors(Budget).Var
                _rowLabels(Cluster) = ColumnWriter.FormatFactor(Factors2(Cluster), Epoch, 0)

                ProgressReporter.DoEvents()

                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(143))

                ScanDataRows()

                ' ScanDataRows may set Prefix, and a non-empty Prefix stops this pass and every
                ' later one.
                If Len(Prefix) > 0 Then GoTo TheEnd

                ProgressReporter.DoEvents()
                ComputeCorrelationMatrix()
                ProgressReporter.DoEvents()
                ValidateVariables()
                ProgressReporter.DoEvents()
                ComputeComponentRegressions()
                ProgressReporter.DoEvents()

                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(140))
                ' The steps below may advance these counters, and a positive value adds a picture
                ' section after the tables.
                LabelIndex = 0
                Rotation = 0
                ' A pass writes plots and tables only when Partition is -1 and Version is 0;
                ' otherwise it adds only the notes.
                If Partition = -1 And Version = 0 Then
                    ComputeResiduals()
                    ProgressReporter.DoEvents()
                    NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _messageTexts(140))
                    If Retries <> 0 Then PlotCoefficientTrace(44, 45, 210)
                    If Threads <> 0 Then PlotVarianceTrace(52, 53, 210)
                    If Exposure <> 0 Then
                        SubtitleName = StringTable.GetString(897462) & _rowLabels(Marker)
                        TitleName = StringTable.GetString(567891) & _rowLabels(Marker)
                        ' Flags and Residuals are sorted together before each plot that uses them.
                        ArraySorter.SortValues(Flags, Residuals)
                        PlotRenderer.CreateHistogram("", Bands(254).Values(0), CInt(Bands(255).Values(0)), Bands(254).Decimals, LabelIndex, Aliases, Flags, Residuals, SubtitleName, TitleName, _panelForm)
                        ProgressReporter.DoEvents()
                    End If
                    If Contrast <> 0 Then
                        ProbTitle = StringTable.GetString(567891) & _rowLabels(Marker)
                        ArraySorter.SortValues(Flags, Residuals)
                        PlotRenderer.CreateProbPlot(Bands(258), Bands(259), Epoch, LabelIndex, Aliases, Flags, Residuals, ProbTitle, _panelForm, 1, 0.0#)
                    End If
                    If Gamma <> 0 Then BuildScatterPlot(0, 4, 124, 125, 210)
                    If Brightness <> 0 Then
                        ' One scatter plot is drawn for each row from 1 to LastRow.
                        For Delay = 1 To LastRow
                            ProgressReporter.DoEvents()
                            BuildScatterPlot(Delay, 5, 24, 25, 210)
                        Next Delay
                    End If
                    ProgressReporter.DoEvents()

                    _tableFormat.Ptt.Title = _messageTexts(1)
                    _tableFormat.Ptt.Line1a = _messageTexts(21)
                    _tableFormat.Ptt.Line1b = _rowLabels(Cluster)
                    If Cursor > 0 Then
                        _tableFormat.Ptt.Line2a = _messageTexts(4)
                        _tableFormat.Ptt.Line2b = _rowLabels(Cluster + 1)
                    Else
                        _tableFormat.Ptt.Line2a = ""
                        _tableFormat.Ptt.Line2b = ""
                    End If
                    _tableFormat.Ptt.Line3a = "" 'Clear  page heading
                    _tableFormat.Ptt.Line3b = "" 'Clear  page heading
                    ' The flag is cleared before the tables, and the page-break step below sets it
                    ' again between passes.
                    ReportSettings.PageLayout.PageBreakFlag = 0

                    If Opens <> 0 Then BuildCoefficientTable()
                    If Writes <> 0 Then BuildPageThree()
                    If Reads <> 0 Then PrintSectionRows()
                    If Saves <> 0 Then WriteHistogramTable()
                    If Loads <> 0 Then BuildPageFour()
                    If Rotation > 0 Then
                        _tableFormat.PictureSizeFlag = 8
                        _tableFormat.FirstSectionTitle = 1
                        Call ReportPrinter.WritePictureSection(Rotation, _messageTexts(137), 137, 139, 3, _variableNames, Bucket, _messageTexts, _rulers, Sections, _tableFormat)
                        _tableFormat.PictureSizeFlag = 0
                    End If
                    If Evictions <> 0 Then BuildMatrixTable()
                    If Hits <> 0 Then BuildPageOne()
                    If Warnings <> 0 Then WriteCorrelationTable()
                    If Errors <> 0 Then WriteObservationsTable()
                    If Checks <> 0 Then PrintFirstPage()
                    ' Factor scores are written when either Checks or Misses is set.
                    If Checks <> 0 Or Misses <> 0 Then WriteFactorScores()
                    If Attempts <> 0 Then WriteCoefficientsTable()
                    If Timeout <> 0 Then WriteReportRows()
                    If LabelIndex > 0 Then
                        _tableFormat.FirstSectionTitle = 1
                        Call ReportPrinter.WritePictureSection(LabelIndex, _messageTexts(138), 138, 139, 3, Aliases, Bucket, _messageTexts, _rulers, Sections, _tableFormat)
                    End If
                    ' A page break goes between passes but not after the last one, and the page
                    ' count starts again at 0.
                    If Budget < Generation Then
                        ReportSettings.PageLayout.PageBreakFlag = -1
                        ReportPrinter.InsertPageBreakIfNeeded(_tableFormat)
                        ReportSettings.PageLayout.CurrentPage = 0
                        ProgressReporter.DoEvents()
                    End If
                End If
            Next Budget

            ' Runs once after all passes, using the Hue found before the loop.
            ReportPrinter.ReserveSectionSlots(Hue, Bucket, Sections, _messageTexts)
            _panelForm.WriteProcSettingsReport(1, _tableFormat)
Cleanup:
            ReportPrinter.RefreshPageDisplay(True)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub

ErrHandler:
            ' The error path restores the cursor, reports the error, and resumes at Cleanup, so
            ' the page display is still refreshed.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume Cleanup

TheEnd:
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' Prefix holds the text chosen by whichever check stopped the run.
            MsgBox(Prefix)
        End Sub

    End Class
End Namespace
