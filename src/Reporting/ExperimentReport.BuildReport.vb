' Builds an experiment report in a fixed sequence of steps. It first reads settings from numbered
' entries of the cell records into class fields and checks that the required factor lists are not
' empty. It then runs analysis steps, each of which may set ErrorMessage, and writes the title,
' factor list, ANOVA, estimates, optional interaction sections and plots through Writer and
' ReportPrinter. SortSeries and SortSeriesIfMultiple share the Indices and Lows fields, so they
' run one after the other. A runtime error shows a fatal-error message and still refreshes the
' page, while a validation failure shows ErrorMessage and returns without refreshing.
Namespace Reporting

   Partial Friend NotInheritable Class ExperimentReport

      ''' <summary>
      ''' Items and Panel are stored in fields first because every later step reads them rather than
      ''' taking parameters.
      ''' </summary>
      Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cellItems() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)
         Items = cellItems
         Panel = panelForm
         ReportPrinter.InitializeRuler(Writer.TitleRuler)
         Dim i As Integer
         Dim seed As Single = 0
         RandomSource.Reseed(seed)
         Cursor.Current = Cursors.WaitCursor
         ReportSettings.RulerCounter = 0
         ZeroPad = 1
         ValueTools.LoadTitles(procedureId, Titles)
         ' The error trap is set only after the titles are loaded, so failures in the lines above
         ' it are not sent to ErrorHandler.
         On Error GoTo ErrorHandler
         ' GrandMin and GrandMax start at opposite extremes, so the first value compared replaces
         ' both.
         ScatterSettings.GrandMin = 1.0E+308
         ScatterSettings.GrandMax = -1.0E+308
         ' Items 1, 3 and 2 each give back a variable count (Mode, Offset, Flag) and the list of
         ' those variables.
         CellWriter.ReadVariables(Items(1).ParagraphValues(0), 0, 0, Mode, Factors)
         CellWriter.ReadVariables(Items(3).ParagraphValues(0), 0, 0, Offset, FactorsByIndex)
         CellWriter.ReadVariables(Items(2).ParagraphValues(0), 0, 0, Flag, FactorList)
         ' ThirdFactorCount holds the VarNo of the first variable from item 2, or zero when item 2
         ' lists none.
         If Flag > 0 Then
            ThirdFactorCount = FactorList(1).Var.VarNo
         Else
            ThirdFactorCount = 0
         End If
         If Mode > 0 Then
            FactorIndex = Factors(1).Var.VarNo
         Else
            ErrorMessage = StringTable.GetString(1020238)
            GoTo ReportError
         End If
         If Offset > 0 Then
            ' Factors sit in slots 1..Offset, the item-1 factor goes at Offset+1, and the optional
            ' third one at Offset+2.
            ReDim SortIndex(Offset + 2)
            For Labels = 1 To Offset
               SortIndex(Labels) = FactorsByIndex(Labels).Var.VarNo
            Next
         Else
            ErrorMessage = StringTable.GetString(1020311)
            GoTo ReportError
         End If
         Comment = CStr(Items(4).ParagraphValues(0))
         UpperBound = MathHelper.ReadDouble(Items(5).ParagraphValues(0))
         ' A negative value is treated as zero, and any positive value clears Comment, so Comment
         ' survives only when UpperBound is zero.
         If UpperBound <= 0 Then
            UpperBound = 0
         End If
         If UpperBound > 0 Then
            Comment = ""
         End If
         LowerBound = SeriesBuilder.ClampValue(Items(8).ParagraphValues(0), 0, 1)
         Total = CInt(Items(9).ParagraphValues(0))
         [End] = CInt(Items(10).ParagraphValues(0))
         Start = CInt(Items(11).ParagraphValues(0))
         LevelIndex = SpecParser.ReadFirstValue(0, Items(14).ParagraphValues(0))
         Level = 0
         Rows = CInt(MathHelper.ReadDouble(Items(12).ParagraphValues(0)))
         Count = CInt(MathHelper.ReadDouble(Items(13).ParagraphValues(0)))
         ' The format is nine "#" characters plus string-table text plus Rows zeros. For example,
         ' Rows = 3 ends in "000".
         If Rows > 0 Then
            NumberFormat = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, Rows)
         Else
            NumberFormat = New String("#"c, 9) & StringTable.GetString(5586)
         End If
         If Count > 0 Then
            Format = New String("#"c, 9) & StringTable.GetString(248804) & New String("0"c, Count)
         Else
            Format = New String("#"c, 9) & StringTable.GetString(5586)
         End If
         MaxWidth = CInt(Items(7).ParagraphValues(0))
         ' Setting codes map as 0→0, 1→2, 2→3, and any other value gives 100.
         Select Case MaxWidth
            Case 0
               MaxWidth = 0
            Case 1
               MaxWidth = 2
            Case 2
               MaxWidth = 3
            Case Else
               MaxWidth = 100
         End Select
         ' For example, Offset = 2 with a third factor gives FactorLimit = 4.
         FactorLimit = Offset + 1
         SortIndex(FactorLimit) = FactorIndex
         If ThirdFactorCount > 0 Then
            FactorLimit = FactorLimit + 1
            SortIndex(FactorLimit) = ThirdFactorCount
         End If
         ' ExperimentCount ends as the smallest observation count over all FactorLimit variables.
         ' For example, Runs 20 with counts 20, 18 and 19 gives 18.
         Runs = CellWriter.GetCount()
         ExperimentCount = Runs
         ReDim ValueTypes(FactorLimit)
         If ThirdFactorCount > 0 Then
            ValueTypes(FactorLimit) = FactorList(1).Var
            ' The third factor and the index factors are forced to Text, while the item-1 factor
            ' keeps its own type.
            ValueTypes(FactorLimit).InternalType = FENBEFEN.Enums._InternalType.Text
         End If
         ValueTypes(Offset + 1) = Factors(1).Var
         For Labels = 1 To FactorLimit
            Counter = CellWriter.CountObservations(SortIndex(Labels), Runs)
            If Counter < ExperimentCount Then
               ExperimentCount = Counter
            End If
            If Labels <= Offset Then
               ValueTypes(Labels) = FactorsByIndex(Labels).Var
               ValueTypes(Labels).InternalType = FENBEFEN.Enums._InternalType.Text
            End If
         Next
         ReadDataRows()
         ProgressReporter.DoEvents()
         ' Each of the following steps can set ErrorMessage, so the check after each one stops the
         ' report before anything is written.
         BuildRankTable()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         ComputeGroupCount()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         BuildUniqueLevels()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         ValidateParameters()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         ReportPrinter.ResetDocument(Writer)
         ProgressReporter.DoEvents()
         Writer.Ptt.Title = Titles(1)
         InitializeRulers()
         ReportSettings.PageLayout.PageBreakFlag = 0
         ' Rulers(2) is used for the title block, then the tab stops of Rulers(1) are applied for
         ' the body.
         Writer.TitleRuler = Rulers(2)
         ReportPrinter.WriteTitleBlock(Writer)
         ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.CurrentPage + 1
         ReportPrinter.ApplyTabStops(Rulers(1), Writer)
         WriteFactorList()
         ProgressReporter.DoEvents()
         BuildEffectTable()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         CollectWords()
         ProgressReporter.DoEvents()
         WriteFactorSection()
         ProgressReporter.DoEvents()
         WriteSummaryHeader()
         ProgressReporter.DoEvents()
         ComputeStatistics()
         ProgressReporter.DoEvents()
         LoadSectionData()
         If Len(ErrorMessage) > 0 Then
            GoTo ReportError
         End If
         BuildReport()
         ProgressReporter.DoEvents()
         WriteAnovaSection()
         ProgressReporter.DoEvents()
         WriteEstimates()
         ProgressReporter.DoEvents()
         ' Items 9, 10 and 11 (Total, End, Start) switch the two-factor, three-factor and plot
         ' sections on when non-zero.
         If Total <> 0 Then
            WriteTwoFactorInteractions()
         End If
         ProgressReporter.DoEvents()
         If [End] <> 0 Then
            WriteThreeFactorInteractions()
         End If
         ProgressReporter.DoEvents()
         If Start <> 0 Then
            ' Stage and Group pick Items 24 and 25 as the cell records that SortSeries and
            ' SortSeriesIfMultiple pass to the plot renderer.
            Stage = 24
            Group = 25
            SortSeriesIfMultiple()
            SortSeries()
            If ColumnCount > 0 Then
               Writer.FirstSectionTitle = 1
               ReportPrinter.WritePictureSection(ColumnCount, StringTable.GetString(819290), 1, 1, 1, FactorNames, [Option], Titles, Rulers, Sections, Writer)
            End If
         End If
         ' A value of 1 in item 130 adds an effects plot. Its names are Headers followed by
         ' RowLabels. For example, LevelCount 3 and SourceCount 2 gives 5 names, with slots 4 and
         ' 5 from RowLabels.
         Bound = CInt(Items(130).ParagraphValues(0))
         If Bound = 1 Then
            Anchor = CInt(Items(37).ParagraphValues(0))
            ComputeEffects()
            ReDim FactorNames(0)
            ColumnCount = LevelCount + SourceCount
            FactorNames = Headers
            ' ReDim Preserve makes a new, longer array, so the RowLabels entries are not written
            ' into Headers itself.
            ReDim Preserve FactorNames(ColumnCount)
            For i = 1 To SourceCount
               FactorNames(LevelCount + i) = RowLabels(i)
            Next
            If ColumnCount > 0 Then
               Writer.FirstSectionTitle = 1
               ReportPrinter.WritePictureSection(ColumnCount, StringTable.GetString(819801), 1, 1, 1, FactorNames, [Option], Titles, Rulers, Sections, Writer)
            End If
         End If
         ' The filter runs only when item 14 gave a positive first value.
         If LevelIndex > 0 Then
            ApplyFilter()
         End If
         ReportPrinter.ReserveSectionSlots(Level, [Option], Sections, Titles)
         Panel.WriteProcSettingsReport(1, Writer)
FinishReport:
         ReportPrinter.RefreshPageDisplay(True)
         Cursor.Current = Cursors.Default
         Exit Sub
' A runtime error resets the cursor and reports the failure, then resumes at FinishReport so the
' page display is still refreshed.
ErrorHandler:
         Cursor.Current = Cursors.Default
         StringSplitter.ShowFatalError()
         Resume FinishReport
' A validation failure shows ErrorMessage and leaves the sub here, without refreshing the page.
ReportError:
         Cursor.Current = Cursors.Default
         MsgBox(ErrorMessage, MsgBoxStyle.OkOnly)
      End Sub

      ''' <summary>
      ''' Ranks the TotalColumns entries of Highs, copies them into Lows in rank order (1-based),
      ''' and plots them with Titles(15). It then clears the working arrays.
      ''' </summary>
      Private Sub SortSeries()
         ReDim Indices(TotalColumns)
         ReDim Lows(TotalColumns)
         ArraySorter.RankIndices(TotalColumns, Highs, Indices)
         For Labels = 1 To TotalColumns
            Lows(Labels) = Highs(Indices(Labels))
         Next
         PlotRenderer.CreateProbPlot(Items(Stage), Items(Group), PageHeight, ColumnCount, FactorNames, TotalColumns, Lows, Titles(15), Panel, 1, 0)
         ' Clearing these fields leaves nothing behind, and both sorters re-dimension them before
         ' use.
         Indices = Nothing
         Lows = Nothing
      End Sub

      ''' <summary>
      ''' Does the same as SortSeries for the RowCountN entries of Scores with Titles(14), but only
      ''' when there are at least two replicates.
      ''' </summary>
      Private Sub SortSeriesIfMultiple()
         If Replicates < 2 Then
            Exit Sub
         End If
         ReDim Indices(RowCountN)
         ReDim Lows(RowCountN)
         ArraySorter.RankIndices(RowCountN, Scores, Indices)
         For Labels = 1 To RowCountN
            Lows(Labels) = Scores(Indices(Labels))
         Next
         PlotRenderer.CreateProbPlot(Items(Stage), Items(Group), PageHeight, ColumnCount, FactorNames, RowCountN, Lows, Titles(14), Panel, 1, 0)
         Indices = Nothing
         Lows = Nothing
      End Sub

   End Class

End Namespace
