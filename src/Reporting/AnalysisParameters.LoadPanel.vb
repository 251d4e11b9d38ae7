' LoadPanel reads report settings from the LegVars cell records at fixed row positions and
' resolves which groups or factor levels are to be compared. It then writes one report section per
' pair, each pair going through the same steps: load the values, build the box plot and write the
' report. A page break is inserted between pairs but not after the last one. Settings are kept in
' fields of the partial class, which are set here before the pair loops start.
Namespace Reporting
  Partial Friend NotInheritable Class AnalysisParameters

    ''' <summary>
    ''' A two-dimensional grid that is resized to (1,1) on every call and handed to
    ''' ColumnWriter.FillFactors.
    ''' </summary>
    Private DataGrid As Object(,)

    Friend Sub LoadPanel(ByRef nVars As Integer, ByRef LegVars() As ReportTypes.CellRecord, ByRef ReportForm As FENBEFEN.PanelFrm)

      Rows = LegVars
      Panel = ReportForm
      ReportPrinter.InitializeRuler(HeData.TitleRuler)
      ReDim Headings(4)
      ReDim Items(0)
      ReDim Factors(5)
      ReDim DataGrid(1, 1)
      ReDim SectionLists(1)

      ' From here on, any runtime error jumps to Guess; the ReDims above run without this handler.
      On Error GoTo Guess

      Cursor.Current = Cursors.WaitCursor
      ReportSettings.RulerCounter = 0
      Dim zTemp As Single = 0
      RandomSource.Reseed(zTemp)
      ValueTools.LoadLabels(nVars, Labels)

      ' Each setting sits at a fixed row index in LegVars, and only Values(0) of each row is read.
      TitleText = ValueFormatter.FormatText(Rows(151).Values(0), Columns)
      HeaderText = ValueFormatter.FormatText(Rows(153).Values(0), Columns)
      Caption2 = ValueFormatter.FormatText(Rows(154).Values(0), Columns)
      FooterText = ValueFormatter.FormatText(Rows(152).Values(0), Columns)

      ColumnCount = CInt(Rows(3).Values(0))
      InputType = CType(Rows(122).Values(0), FENBEFEN.Enums._InputType)

      ' For any other input type neither branch runs, so ColumnIndex and AllFactors keep whatever
      ' values they already held.
      Select Case InputType
        Case FENBEFEN.Enums._InputType.RespColGrpCol
          CellWriter.ReadVariables(Rows(63).Values(0), 0, 0, ColumnIndex, AllFactors)

        Case FENBEFEN.Enums._InputType.TwoCols
          Kind = SpecParser.ReadFirstValue(1, Rows(123).Values(0))
          Magnitude = SpecParser.ReadFirstValue(1, Rows(124).Values(0))
          ' Joins the two numbers with a separator taken from the string table, building a spec
          ' string that ReadVariables parses the same way it parses the row 63 text.
          ResultObject = Kind.ToString() & StringTable.GetString(50054) & Magnitude.ToString()
          CellWriter.ReadVariables(ResultObject, 0, 0, ColumnIndex, AllFactors)
      End Select

      ' A zero or negative ColumnIndex means no columns were resolved, so the message in
      ' Labels(70) is shown and no report is written.
      If ColumnIndex <= 0 Then
        ErrorMessage = Labels(70)
        GoTo Done
      End If

      Maximum = MathHelper.ReadDouble(Rows(142).Values(0))
      TargetValue = MathHelper.ReadDouble(Rows(149).Values(0))
      Bottom = CInt(Rows(127).Values(0))
      Limit = CInt(Rows(127).Values(0))

      Mode = 0

      ' Only 0 and 1 are handled. Any other value leaves Mode and AbsoluteValue as they were,
      ' and value 0 makes AbsoluteValue negative.
      Select Case Rows(2).Values(0)
        Case 0
          Mode = 2
          AbsoluteValue = -System.Math.Abs(MathHelper.ReadDouble(Rows(69).Values(0)))

        Case 1
          Mode = 1
          AbsoluteValue = System.Math.Abs(MathHelper.ReadDouble(Rows(69).Values(0)))
      End Select

      ' get var number for line type
      Code = CInt(Rows(129).Values(0))
      Revision = CInt(Rows(130).Values(0))
      CountA = CInt(Rows(131).Values(0))

      ' get var number for panel
      CountC = CInt(Rows(76).Values(0))

      ' get var number for Xmin
      Extent = CInt(Rows(72).Values(0))

      ' get var number for Xmax
      ColorIndex = CInt(Rows(73).Values(0))

      ' get var number for Xincr
      Group = CInt(Rows(77).Values(0))

      ' get var number for Yincr
      CountB = CInt(Rows(78).Values(0))

      ' get var number for xlabel
      CountD = CInt(Rows(75).Values(0))

      ' get var number for heigth
      ' get var number for weigth
      Level = CInt(Rows(30).Values(0))
      Depth = CInt(Rows(31).Values(0))

      ' get var number for Font size
      Rank = CInt(Rows(32).Values(0))

      ItemCount = CellWriter.GetCount()
      ' ItemCount is clamped to at least 1, and Offset takes the clamped value.
      If ItemCount < 1 Then ItemCount = 1

      DecimalPlaces = 1
      Offset = ItemCount

      ' Columns is zeroed just before the test, so the Else branch always runs and Columns ends up
      ' as 2.
      Columns = 0
      If Columns = 1 Then
        Columns = 0
      Else
        Columns = 2
      End If

      BaseRate = MathHelper.ReadDouble(Rows(70).Values(0))

      ' Maximum is treated as a percentage; for example, a Maximum of 5 gives 1 - 5/100 = 0.95.
      DiscountFactor = 1 - Maximum / 100
      PercentText = Maximum.ToString()

      NoteWriter.AppendText(Panel.RichTextBox_Notes, ReportSettings.MessageTexts(65))
      ReportPrinter.ResetDocument(HeData)

      If InputType = FENBEFEN.Enums._InputType.RespColGrpCol Then

        'Get the order of variables in the variable box
        CellWriter.ReadVariables(Rows(126).Values(0), 0, 0, ColumnMax, RowFactors)

        ' The cap of 5 matches Factors being sized 0 to 5, so indices 1 to MaxBreaks stay in
        ' range; for example, a ColumnMax of 7 gives 5 breaks.
        BreakParameter.MaxBreaks = MathHelper.MinOf(5, ColumnMax)

        For DegreesOfFreedom = 1 To BreakParameter.MaxBreaks
          Factors(DegreesOfFreedom).Varin = SpecParser.ReadFirstValue(0, RowFactors(DegreesOfFreedom).Var.VarNo.ToString())
        Next DegreesOfFreedom
      Else
        BreakParameter.MaxBreaks = 1
        For DegreesOfFreedom = 1 To BreakParameter.MaxBreaks
          Factors(DegreesOfFreedom).Varin = SpecParser.ReadFirstValue(0, "")
        Next DegreesOfFreedom
      End If

      ColumnWriter.FillFactors(BreakParameter, Factors, DataGrid, False, False, 0)

      ReportSettings.PageLayout.OutputWidth = 100
      ProgressReporter.DoEvents()

      ' When NumVars is 0 there is no factor variable, so the groups themselves are compared in
      ' pairs.
      If BreakParameter.NumVars = 0 Then

        ' With fewer than two groups no pair exists, and the sub returns before the section slots
        ' are reserved or the display is refreshed.
        If ColumnIndex < 2 Then
          Cursor.Current = Cursors.Default
          Exit Sub
        End If

        'Loop through the list of groups
        For DegreesOfFreedom = 1 To ColumnIndex
          ' Starting one past the outer index visits each unordered pair once; for example, a
          ' ColumnIndex of 3 gives (1,2), (1,3) and (2,3).
          For ColIndex = DegreesOfFreedom + 1 To ColumnIndex

            LoadTwoGroupValues()
            ProgressReporter.DoEvents()
            BuildBoxPlot()
            ProgressReporter.DoEvents()
            WriteReport()

            ' This is false only for the last pair (ColumnIndex-1, ColumnIndex), so in the
            ' three-group example the breaks follow (1,2) and (1,3) but not (2,3).
            If DegreesOfFreedom < ColumnIndex - 1 Or ColIndex < ColumnIndex Then
              ReportSettings.PageLayout.PageBreakFlag = -1
              ReportPrinter.InsertPageBreakIfNeeded(HeData)
              ReportSettings.PageLayout.CurrentPage = 0
            End If
            ProgressReporter.DoEvents()

          Next ColIndex
        Next DegreesOfFreedom
      Else

        'Loop through the list of factors
        For DegreesOfFreedom = 1 To ColumnIndex
          For BreakRow = 1 To BreakParameter.NumBreaks
            ' Within each group, every unordered pair of break levels is visited once, in the same
            ' way as the group pairs above.
            For BreakCol = BreakRow + 1 To BreakParameter.NumBreaks

              LoadSingleGroupValues()
              ProgressReporter.DoEvents()
              BuildBoxPlot()
              ProgressReporter.DoEvents()
              WriteReport()

              ' No page break is inserted only at the final combination, where DegreesOfFreedom =
              ' ColumnIndex, BreakRow = NumBreaks-1 and BreakCol = NumBreaks.
              If DegreesOfFreedom < ColumnIndex Or BreakRow < BreakParameter.NumBreaks - 1 Or BreakCol < BreakParameter.NumBreaks Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                ReportPrinter.InsertPageBreakIfNeeded(HeData)
                ReportSettings.PageLayout.CurrentPage = 0
              End If
              ProgressReporter.DoEvents()

            Next BreakCol
          Next BreakRow
        Next DegreesOfFreedom
      End If

      ReportPrinter.ReserveSectionSlots(0, ListIndex, SectionLists, Labels)
      Panel.WriteProcSettingsReport(1, HeData)

' Both the normal path and the error handler reach this label, so the page display is refreshed
' whether or not an error occurred.
Brok:

      ReportPrinter.RefreshPageDisplay(True)

      Cursor.Current = Cursors.Default
      Exit Sub

Guess:

      Cursor.Current = Cursors.Default
      StringSplitter.ShowFatalError()

      ' Resume clears the error and continues at Brok, so the display is still refreshed after a
      ' failure.
      Resume Brok

' This label is reached only from the ColumnIndex check, and it exits without refreshing the page
' display.
Done:

      Cursor.Current = Cursors.Default
      MsgBox(ErrorMessage)

    End Sub

  End Class
End Namespace
