' Lays out a report page for each variable listed in block 1, using the factors listed in block
' 130. The cell array and panel are first stored in class fields, so the step methods can read
' them. For each effect, the loop runs a fixed chain: read settings, check indices, build label
' and formula tables, compute, and then write output. Runtime errors go to PROC_ERR. A step that
' fails instead sets _errorMessage, and the caller checks it after the step and jumps to
' CUSTOM_ERR.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

    ' /* TITLE Degree of Differencing */

    Friend Sub LayoutPages(ByRef procedureId As Integer, _
       ByRef cells() As ReportTypes.CellRecord, _
       ByRef panelForm As FENBEFEN.PanelFrm)

        Const N_MODS As Integer = 2 '**** Changed to 2 from 1
        Dim j As Integer

        ' These fields must be set before anything reads Blocks, including the reads of blocks 75
        ' and 76 below and the step methods inside the loop.
        Blocks = cells
        Panel = panelForm

        ReportPrinter.InitializeRuler(HeSettings.TitleRuler)

        '**** Output section.
        EigenSolver.InitializeData(CellInfo)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ReportSettings.RulerCounter = 0 '**** log(2) = 0.0, log(A) = 1.0 and log(10) = 2.0
        ' From here on, a runtime error such as a failed CInt jumps to PROC_ERR. That handler
        ' restores the cursor, reports the error and resumes at PROC_EXIT.
        On Error GoTo PROC_ERR
        InitializeRulers() '**** Get unknown flags (in yyy array)
        ValueTools.LoadLabels(procedureId, Names) '**** Called from ValidateEntries() too
        ProgressReporter.DoEvents()

        ' Batch and Window come from the first paragraph value of blocks 75 and 76, converted with
        ' CInt.
        Batch = CInt(Blocks(75).ParagraphValues(0))
        Window = CInt(Blocks(76).ParagraphValues(0))

        ' Ranks is cut back to one element before each parse refills it.
        ReDim Ranks(0)

        ' The parse returns the entry count in Lag and the variable numbers in Ranks(1) to
        ' Ranks(Lag).
        SpecParser.ParseIndexList(1, _
            Blocks(1).ParagraphValues(0), ReportSettings.SheetColumnCount, Lag, Ranks, False, "")

        If Lag > 0 Then
            ' ReDim Effects(Lag) gives indices 0 to Lag, and only 1 to Lag are used, so each index
            ' matches Ranks. For example, Lag 3 fills Effects(1) to Effects(3). If Lag is 0, the
            ' analysis loop never runs.
            ReDim Effects(Lag)

            For _rowIndex = 1 To Lag
                Effects(_rowIndex).Var.VarNo = _
                    Ranks(_rowIndex)
                ColumnWriter.ResolveVariable(Effects(_rowIndex))
            Next _rowIndex
        End If

        ' This parse overwrites Ranks, so the effect numbers must already be copied into Effects.
        SpecParser.ParseIndexList(0, _
            Blocks(130).ParagraphValues(0), ReportSettings.SheetColumnCount, _options.FactorCount, Ranks, False, "")

        If _options.FactorCount > 0 Then
            ReDim Factors(_options.FactorCount)

            For _rowIndex = 1 To _options.FactorCount
                Factors(_rowIndex).Var.VarNo = _
                    Ranks(_rowIndex)
                ColumnWriter.ResolveVariable(Factors(_rowIndex))
            Next _rowIndex
        End If

        ' With Quota at 0, InitializeTitle runs inside the loop.
        Quota = 0
        ReportSettings.PageLayout.OutputWidth = 100 '**** ps
        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(HeSettings)


        '**** Begin Factor analysis loop
        For Tally = 1 To Lag
            ' The per-effect totals are cleared so that they do not carry over from the previous
            ' effect.
            _options.NObs = 0 '**** nobs
            _options.EffectiveN = 0 '**** Effective sample size
            _options.SumWt = 0 '**** sumwt
            _options.SumWt2 = 0 '**** sumwt2
            _options.SumTerm = 0 '**** sumterm
            _options.Name = "" '**** name
            ReadSettings() '**** Load xxx array
            ' A non-empty _errorMessage ends the whole run, not just this effect.
            If Len(_errorMessage) > 0 Then GoTo CUSTOM_ERR
            If Buckets = 1 Then Identifier = StringTable.GetString(638103)

            CollectFixedIndices() '**** Error check
            If Len(_errorMessage) > 0 Then GoTo CUSTOM_ERR

            TableBuilder.BuildLabelTable(_options.FactorCount, _
               Levels, _
               _options.TermCount, _
               Repeats, _
               Matrix, _
               LabelTable, _
               Counts, _
               SizeByFactor, _
               _factors)

            ' When Buckets is 1, the label text goes to block 132 and the panel, and a message is
            ' shown. The loop then exits before any analysis. Because Buckets is not 0, the final
            ' printing and page refresh are also skipped.
            If Buckets = 1 Then
                BuildLabelText()
                Blocks(132).ParagraphValues(0) = Identifier
                TableBuilder.SetPanelText(132, Identifier, Panel)
                MsgBox(Names(65))
                Exit For
            End If

            ParseLabelRule() '**** Analyze input
            If Len(_errorMessage) > 0 Then GoTo CUSTOM_ERR
            ProgressReporter.DoEvents()
            TableBuilder.DeriveFormulas(_options, _
                _factors, _
                Repeats, _
                Levels, _
                IsActive, _
                LabelTable, _
                Headers, _
                Indices, _
                Matrix) '**** Makes the tx array

            ComputeStatistics()  '**** Find Sections List
            If Len(_errorMessage) > 0 Then GoTo CUSTOM_ERR
            ProgressReporter.DoEvents()
            ParseLevelCodes() '**** Makes the yy array
            ProgressReporter.DoEvents()
            RunAnalysis()  '**** Calculate data if all M
            If Len(_errorMessage) > 0 Then GoTo CUSTOM_ERR

            ProgressReporter.DoEvents()
            ' Output is produced only when the total weight is positive. Page-break handling below
            ' still runs either way.
            If _options.SumWt > 0 Then
                ' /* WRITE */
                If Folds <> 0 Or Groups <> 0 Or CellInfo.StoreFlag <> 0 Then
                    ComputeEffects()
                End If
                ProgressReporter.DoEvents()

                ' /* OUTPUT -- Analysis */
                If Groups <> 0 Then
                    WriteReport()
                End If
                ProgressReporter.DoEvents()

                ' /* HEADER -- Analysis */
                If Quota = 0 Then
                    InitializeTitle()
                End If
                ProgressReporter.DoEvents()

                ' /* TITLE -- Analysis */
                HeSettings.Ptt.Line1b = ColumnWriter.FormatFactor(Effects(Tally), _
                   Batch, 0)
                ProgressReporter.DoEvents()

                ' /* OUTPUT -- Heading */
                If Partitions <> 0 Then
                    BuildTable()
                End If
                ProgressReporter.DoEvents()

                ' /* EXIT -- Dividing */
                If _options.EffectiveN > 0 Then
                    ' The check avoids dividing by zero. For example, Fraction 12 with EffectiveN
                    ' 48 gives 0.25, and EffectiveN 0 gives 0.
                    Percentage = Fraction / _options.EffectiveN
                Else
                    Percentage = 0.0
                End If

                Build()
                ProgressReporter.DoEvents()
                If Folds <> 0 Then WriteFolds()
                ProgressReporter.DoEvents()

                If Groups <> 0 Then
                    ' Tags holds the aliases followed by the pass descriptions. For example,
                    ' LinesDrawn 4 and Passes 2 give Hits 6, with Tags(5) and Tags(6) taken from
                    ' Descriptions(1) and Descriptions(2).
                    Hits = LinesDrawn + Passes
                    Tags = Aliases

                    ReDim Preserve Tags(Hits)

                    For j = 1 To Passes
                        Tags(LinesDrawn + j) = Descriptions(j)
                    Next j
                    HeSettings.FirstSectionTitle = 1

                    ReportPrinter.WritePictureSection(Hits, _
                        Names(77), 77, 76, 9, Tags, _
                        Limit, Names, _rulers, Sections, HeSettings)
                End If

                If CellInfo.StoreFlag <> 0 Then
                    StoreResults()
                End If

                ProgressReporter.DoEvents()
            End If

            ReportSettings.PageLayout.PageBreakFlag = -1   '**** png
            ' A page break goes only between effects, never after the last one.
            If Tally < Lag Then
                ReportPrinter.InsertPageBreakIfNeeded(HeSettings)
                ReportSettings.PageLayout.CurrentPage = 0 '**** The align for the next variable
            End If
        Next Tally
        '**** End Factor analysis loop

        If Buckets = 0 Then ' /* IF NO BATCH ISSUE */
            '**** Done with printing.
            ReportPrinter.ReserveSectionSlots(0, Limit, Sections, Names)
            Panel.WriteProcSettingsReport(1, HeSettings)
        End If

' This label is reached after the loop ends normally, or through Resume from PROC_ERR.
PROC_EXIT:
        If Buckets = 0 Then ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

PROC_ERR:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume PROC_EXIT

' This path restores the cursor and shows the step's message, then ends without the page refresh
' done at PROC_EXIT.
CUSTOM_ERR:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox(_errorMessage)
    End Sub

End Class
End Namespace
