' Builds a per-variable report from a table of numbered input records and a panel.
' LoadReportInputs copies the records and panel into shared fields and reads its settings from
' fixed record positions. It then runs ComputeRowStatistics, ComputeStatistics and WriteReport
' once for each selected variable, with page breaks between variables. ComputeRowStatistics fills
' SortedValues and MeanResults with that variable's usable row values. BuildScatterPlot reads
' those two fields, so it depends on ComputeRowStatistics having run for the current variable.
Namespace Reporting
    Partial Friend NotInheritable Class ControlChartCalculator
        ''' <summary>
        ''' Stores the record array and panel in the shared Entries and Panel fields, which every
        ''' other method here reads. The ByRef parameters are never reassigned.
        ''' </summary>
        Friend Sub LoadReportInputs(ByRef Formtype As Integer, ByRef InpStr As ReportTypes.CellRecord(), ByRef FileForm As FENBEFEN.PanelFrm)

            Entries = InpStr
            Panel = FileForm

            ReportPrinter.InitializeRuler(HeTestResult.TitleRuler)
            ReDim LabelsA(1)
            ReDim StringValues(1)
            ReDim SectionLists(1)
            ReDim Profiles(0)
            ReDim LabelsB(4)
            ReDim LabelsC(4)

            ' From here on, any runtime error goes to ErrorRoutine. It restores the cursor, shows
            ' the fatal error and resumes at ExitRoutine, so the page display is still refreshed.
            On Error GoTo ErrorRoutine

            Cursor.Current = Cursors.WaitCursor

            ReportSettings.RulerCounter = 0
            Dim rdum As Single = 0
            RandomSource.Seed(rdum)

            InitRulers()

            ValueTools.LoadLabels(Formtype, Labels)

            Me.AxisName = ValueFormatter.GetFormat(Entries(169).ParagraphValues(0), SampleSize)
            Me.SeriesName = ValueFormatter.GetFormat(Entries(171).ParagraphValues(0), SampleSize)
            Me.GroupName = ValueFormatter.GetFormat(Entries(172).ParagraphValues(0), SampleSize)
            Me.LegendText = ValueFormatter.GetFormat(Entries(170).ParagraphValues(0), SampleSize)

            HypothesisTests.ApplyInputsPercent(1, Profiles(0), Entries)

            ' The sign is dropped and CInt rounds to the nearest integer, with ties going to the
            ' even one. For example, -2500.6 becomes 2501.
            T2Result.MCSamples = CInt(Math.Abs(MathHelper.ReadDouble(Entries(134).ParagraphValues(0))))

            ReDim IndexesA(0)
            ReDim IndexesB(0)
            ' Tally and IndexesA are read below as the count and the 1-based list of variables to
            ' process, one report section per entry.
            SpecParser.ParseIndexList(0, Entries(85).ParagraphValues(0), ReportSettings.SheetColumnCount, Tally, IndexesA, False, "")

            Direction = CInt(Entries(91).ParagraphValues(0))

            SigmaLow = MathHelper.ReadDouble(Entries(152).ParagraphValues(0))
            MeanLow = MathHelper.ReadDouble(Entries(161).ParagraphValues(0))
            RangeLow = MathHelper.ReadDouble(Entries(165).ParagraphValues(0))
            MeanHigh = MathHelper.ReadDouble(Entries(177).ParagraphValues(0))

            Width = CInt(Entries(175).ParagraphValues(0))
            Height = CInt(Entries(154).ParagraphValues(0))
            Margin = CInt(Entries(176).ParagraphValues(0))
            TotalCount = CInt(Entries(155).ParagraphValues(0))
            Count = CInt(Entries(157).ParagraphValues(0))
            Index = CInt(Entries(159).ParagraphValues(0))
            Value = CInt(Entries(167).ParagraphValues(0))

            Limit = CInt(Entries(160).ParagraphValues(0))
            Capacity = CInt(Entries(166).ParagraphValues(0))

            StartIndex = CInt(Entries(30).ParagraphValues(0))
            EndIndex = CInt(Entries(31).ParagraphValues(0))
            Anchor = CInt(Entries(32).ParagraphValues(0))

            Gap = CInt(Entries(164).ParagraphValues(0))

            Padding = CInt(Entries(179).ParagraphValues(0))
            Spacing = CInt(Entries(178).ParagraphValues(0))

            Bucket = CInt(Entries(120).ParagraphValues(0))

            EnableFirstPass = CInt(Entries(94).ParagraphValues(0))
            EnableSecondPass = CInt(Entries(95).ParagraphValues(0))
            EnableCleanup = CInt(Entries(97).ParagraphValues(0))
            [Step] = CInt(Entries(93).ParagraphValues(0))
            Flag = CInt(Entries(96).ParagraphValues(0))
            EnableNormalityTest = CInt(Entries(133).ParagraphValues(0))

            ' Kind and Mode bound the row loop in ComputeRowStatistics, so every row from 1 to
            ' this count is visited for each variable.
            [Option] = CellWriter.GetCount()

            Kind = 1
            Mode = [Option]

            Sigma = MathHelper.ReadDouble(Entries(87).ParagraphValues(0))
            HypoProbValue = MathHelper.ReadDouble(Entries(88).ParagraphValues(0))
            ' Any probability outside the open interval 0 to 1 falls back to 0.5. For example, 0
            ' or 1.2 becomes 0.5, while 0.3 is kept.
            If (HypoProbValue <= 0.0# Or HypoProbValue >= 1.0#) Then HypoProbValue = 0.5

            SampleSize = 2
            If SampleSize = 1 Then
                SampleSize = 0
            Else
                SampleSize = 2
            End If

            Alpha = MathHelper.ReadDouble(Entries(89).ParagraphValues(0))
            ' SigmaLow is read as a percentage here, so 95 gives 0.05.
            MedianRank = 1 - SigmaLow / 100
            MethodName = Format(SigmaLow, StringTable.GetString(118566))

            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, ReportSettings.MessageTexts(65))
            End With

            ReportPrinter.ResetDocument(HeTestResult)
            ProgressReporter.DoEvents()

            Columns = 0

            If Tally > 0 Then

                ' Offset is the shared field that ComputeRowStatistics uses to choose the variable
                ' from IndexesA. CachedResult is reset so nothing carries over from the previous
                ' variable.
                For Offset = 1 To Tally
                    CachedResult = ReportSettings.DefaultValue

                    ComputeRowStatistics()
                    ProgressReporter.DoEvents()
                    ComputeStatistics()
                    WriteReport()

                    ' A page break is inserted only between variables, never after the last one.
                    ' CurrentPage is reset to 0 for the next variable.
                    If Offset < Tally Then
                        ReportSettings.PageLayout.PageBreakFlag = -1
                        ReportPrinter.InsertPageBreakIfNeeded(HeTestResult)
                        ReportSettings.PageLayout.CurrentPage = 0
                    End If

                Next Offset

            Else

                ' With no variables selected, control jumps to RecErrMess. That path skips
                ' ReserveSectionSlots and the page refresh in ExitRoutine, then ends after the
                ' message box.
                ReportText = StringTable.GetString(1119044)

                GoTo RecErrMess

            End If

            ReportPrinter.ReserveSectionSlots(0, Columns, SectionLists, Labels)
            Panel.WriteProcSettingsReport(1, HeTestResult)

' Reached after a normal run and after ErrorRoutine.
ExitRoutine:
            ReportPrinter.RefreshPageDisplay(True)
            Cursor.Current = Cursors.Default

            Exit Sub

ErrorRoutine:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            Resume ExitRoutine

RecErrMess:

            Cursor.Current = Cursors.Default

            MsgBox(ReportText)
        End Sub

        ''' <summary>
        ''' Collects the current variable's values. Each allowed, non-missing row increments
        ''' MeanResults.N and is stored at position N, so filled entries run from 1 to N.
        ''' MeanResults.Mean holds the running sum, not an average. SortedValues is sized to the row
        ''' count, which N cannot exceed.
        ''' </summary>
        Private Sub ComputeRowStatistics()

            With Panel
                NoteWriter.AppendText(.RichTextBox_Notes, Labels(3))
            End With

            ValueRecordA.VarNo = IndexesA(Offset)
            ValueRecordA.InternalType = FENBEFEN.Enums._InternalType.Numeric

            Me.FooterText = CellWriter.GetVariableName(Direction, 0.0#, 0, IndexesA(Offset))

            Tag = ""
            ReDim SortedValues([Option])

            HypothesisTests.ResetMeanStats(MeanSeriesA)
            HypothesisTests.ResetMeanStats(MeanSeriesB)
            HypothesisTests.ResetMeanStats(MeanResults)
            HypothesisTests.ResetHypothesisResult(MeanOptions)

            For Scale = Kind To Mode
                ' Every 1000th row, the loop lets the UI process messages and writes a progress
                ' note.
                If Scale Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    With Panel
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & CStr(Scale))
                    End With
                End If

                If FilterEngine.IsRowAllowed(Scale) Then
                    ValueRecordA.Row = Scale
                    Tag2 = CellWriter.ReadValue(ValueRecordA)
                    If Not ValueRecordA.IsMissing Then
                        MeanResults.N = MeanResults.N + 1
                        SortedValues(CInt(MeanResults.N)) = CDbl(Tag2)
                        MeanResults.Mean = MeanResults.Mean + Tag2
                    End If
                End If
            Next Scale

            ProgressReporter.DoEvents()

        End Sub

        ''' <summary>
        ''' Plots pairs of collected values, taking the k-th entry with the k-th entry from the end.
        ''' It needs at least four values and silently does nothing otherwise.
        ''' </summary>
        Public Sub BuildScatterPlot()
            Dim PlotCount As Integer
            Dim NumValues As Integer = CInt(MeanResults.N)

            If NumValues < 4 Then
                Exit Sub
            End If

            Dim HalfCount, RestCount As Integer
            Dim SpIn As ScatterPlots.SpInParmsType

            SpIn.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
            SpIn.VariableLabels = Direction
            SpIn.EditInteractive = CInt(Entries(148).ParagraphValues(0))
            SpIn.Overlay = 0
            SpIn.NumGroups = 1
            ' GroupName is used from index 1 and element 0 is left unset.
            ReDim SpIn.GroupName(SpIn.NumGroups)
            SpIn.GroupName(1) = StringTable.GetString(120110)

            SpIn.Labels.XVar = StringTable.GetString(808044)
            SpIn.Labels.YVar = StringTable.GetString(180489)
            SpIn.Labels.T = StringTable.GetString(597136)
            SpIn.DataLabelVar = 0
            SpIn.Labels.X = SpIn.Labels.XVar
            SpIn.Labels.Y = SpIn.Labels.YVar
            SpIn.Labels.T1 = ""
            SpIn.Labels.T2 = ""
            SpIn.Labels.G = StringTable.GetString(26420)
            SpIn.OutMsg = SpIn.Labels.T
            SpIn.Labels.XVarDataType = DataTypes.DataKind.Number
            SpIn.Labels.YVarDataType = DataTypes.DataKind.Number

            Dim PlotArray As ScatterPlots.PlotArrayType()
            Dim UpperIndex As Integer

            ' The plot sub-type and display options come from record 147.
            With Entries(147)
                SpIn.PlotSubType = .PlotSubType
                SpIn.ShowRadiusPct = .ShowRadiusPct
                SpIn.ShowAlpha = .ShowAlpha
                SpIn.ShowNoInt = .ShowNoInt
            End With

            ' CInt rounds half to even, so N/2 can round up for odd N. The clamp turns this into
            ' the floor. For N=7, 3.5 becomes 4, RestCount is 3, so HalfCount is 3. For N=5, 2.5
            ' becomes 2 directly.
            HalfCount = CInt(NumValues / 2)
            RestCount = NumValues - HalfCount
            If RestCount < HalfCount Then
                HalfCount = RestCount
            End If
            SpIn.NumRows = HalfCount

            ReDim PlotArray(HalfCount)

            PlotCount = 0
            For LoopIndex = 1 To HalfCount
                PlotCount = PlotCount + 1
                ' For N=7, k=1 pairs entries 1 and 7 and k=3 pairs entries 3 and 5. The middle
                ' entry of an odd count is never plotted.
                UpperIndex = NumValues - LoopIndex + 1
                With PlotArray(PlotCount)
                    .Text = LoopIndex.ToString()
                    .W = 1.0#
                    .F = 1.0#
                    ' X is the gap between the pair and Y is their midpoint. For example, values 2
                    ' and 10 give X=8 and Y=6.
                    .X = SortedValues(UpperIndex) - SortedValues(LoopIndex)
                    .Y = (SortedValues(UpperIndex) + SortedValues(LoopIndex)) / 2
                    .Group = 1
                End With
            Next LoopIndex

            ' NumRows is set again to the number of points actually filled before the plot is
            ' written.
            If PlotCount > 0 Then
                SpIn.NumRows = PlotCount
                PlotWriter2.WritePlot(SpIn, PlotArray, ResultCode, LabelsB, Entries(147).ParagraphValues(0), Panel)
            End If
        End Sub

    End Class
End Namespace
