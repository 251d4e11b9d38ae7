' LoadPanelData turns the settings stored in an array of cell records into the fields of Data and
' Data.ModelType, builds the ordered list of model variables, expands and fits the model, then
' writes each report section and plot that the settings switch on. Every setting is read from
' PlotSeriesList by a fixed index, always from ParagraphValues(0). Input problems put a message in
' Data.Model and jump to ErrTrap, which shows it in a message box. Runtime errors go to
' Err_Renamed, which reports them and resumes at the shared cleanup in Errx. Each exit path
' restores the cursor that is set to a wait cursor near the start.
Imports Microsoft.VisualBasic.CompilerServices

Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder13

    ''' <summary>
    ''' The cells and panel are kept in class fields rather than passed along, so every setting read
    ''' below comes through PlotSeriesList and output goes to MainPanel.
    ''' </summary>
    Friend Sub LoadPanelData(ByRef procedureNumber As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        PlotSeriesList = cells
        MainPanel = panel

        ReportPrinter.InitializeRuler(_sheet.TitleRuler)

        ' Visual Basic array bounds are upper indices, so _rulers holds indices 0 to 14 and
        ' Sections holds 0 to 1.
        _rulers = New ReportTypes.RulerType(14) {}
        Sections = New ReportTypes.SectionListType(1) {}

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        RowNames = New String(4) {}
        ColumnLabels = New String(4) {}

        ' Only errors raised from here on are caught by Err_Renamed; the setup above runs without
        ' this handler.
        On Error GoTo Err_Renamed
        ValueTools.LoadProcedureLabels(procedureNumber, LabelList)

        MathHelper.ParseNumber(PlotSeriesList(13).ParagraphValues(0), Data.Scaling, RowCount)

        ' The Math member is called by late binding with its name taken from the string table;
        ' copyBack makes the argument behave as ByRef, so any change the call makes to it is
        ' written back into setting 6.
        Dim lateArgs() As Object = {PlotSeriesList(6).ParagraphValues(0)}
        Dim copyBack() As Boolean = {True}
        Dim interceptValue As Object = NewLateBinding.LateGet(Nothing, GetType(Math), StringTable.GetString(180515), lateArgs, Nothing, Nothing, copyBack)
        If copyBack(0) Then
            PlotSeriesList(6).ParagraphValues(0) = lateArgs(0)
        End If
        Data.ModelType.Intercept = CInt(interceptValue)
        ' NoInt is the complement of Intercept: an Intercept of 1 gives 0 and an Intercept of 0
        ' gives 1.
        Data.ModelType.NoInt = Math.Abs(1 - Data.ModelType.Intercept)
        Data.Window = CInt(MathHelper.ReadDouble(PlotSeriesList(12).ParagraphValues(0)))
        Data.Levels = CInt(MathHelper.ReadDouble(PlotSeriesList(188).ParagraphValues(0)))
        RetryCount = CInt(PlotSeriesList(16).ParagraphValues(0))

        ' Setting 11 selects a (Shift, PeriodNumber) pair: 1 gives (1,1), 2 gives (2,1), 3 gives
        ' (1,0), 4 gives (2,0), and any other value gives (0,0); a Shift of 0 later enables the
        ' term and header reports and disables the likelihood and detail reports.
        Select Case PlotSeriesList(11).ParagraphValues(0)
            Case 1
                Data.Shift = 1
                Data.PeriodNumber = 1
            Case 2
                Data.Shift = 2
                Data.PeriodNumber = 1
            Case 3
                Data.Shift = 1
                Data.PeriodNumber = 0
            Case 4
                Data.Shift = 2
                Data.PeriodNumber = 0
            Case Else
                Data.Shift = 0
                Data.PeriodNumber = 0
        End Select

        ' A value of 1 becomes 0 and anything else becomes 2; only 2 changes which default format
        ' a zero-type column gets below.
        OutputFlags = CInt(PlotSeriesList(15).ParagraphValues(0))
        If OutputFlags = 1 Then
            OutputFlags = 0
        Else
            OutputFlags = 2
        End If

        ColumnOffset = 13
        ' FormatStrings spans 0 to 13, and only indices 1 to 13 are filled.
        ReDim FormatStrings(ColumnOffset)

        For ColumnIndex = 1 To ColumnOffset
            ' The string is read as consecutive three-character fields, and column k uses
            ' characters 3k-2 to 3k as a setting index; for example, column 2 reads characters 4
            ' to 6.
            DrawCount = CInt(Val(Mid(StringTable.GetString(1183261), 1 + (ColumnIndex - 1) * 3, 3)))    ' Variable's number.
            PlotWidth = CInt(PlotSeriesList(DrawCount).ParagraphValues(0))    ' Type.
            Select Case PlotWidth
                Case 0
                    If OutputFlags = 2 Then
                        FormatStrings(ColumnIndex) = StringTable.GetString(180486)
                    Else
                        FormatStrings(ColumnIndex) = StringTable.GetString(949498)
                    End If
                Case Else
                    ' A nonzero type t gives a format built from t - 1, so a type of 3 passes 2 to
                    ' GetDecimalFormat.
                    FormatStrings(ColumnIndex) = IndexHelper.GetDecimalFormat(PlotWidth - 1, 20, True)
            End Select
        Next ColumnIndex

        ' SplitNumbers fills Data.Doses from setting 18, limited to the range 0 to 1.7E+308, and
        ' returns how many values it found; at most five are kept, and Int truncates each one, so
        ' 2.7 becomes 2.
        Data.Columns = StringSplitter.SplitNumbers(0, CStr(PlotSeriesList(18).ParagraphValues(0)), Data.Doses, 0, 1.7E+308)
        If Data.Columns > 5 Then
            Data.Columns = 5
        End If
        For ColumnIndex = 1 To Data.Columns
            Data.Doses(ColumnIndex) = Int(Data.Doses(ColumnIndex))
        Next ColumnIndex

        MathHelper.ParseNumber(PlotSeriesList(17).ParagraphValues(0), Data.Margin2, RowCount)
        Data.Margin2 = Math.Abs(Data.Margin2)

        MathHelper.ParseNumber(PlotSeriesList(5).ParagraphValues(0), Data.Power, RowCount)

        MathHelper.ParseNumber(PlotSeriesList(9).ParagraphValues(0), Data.Delta, RowCount)

        Data.Cycles = CInt(PlotSeriesList(7).ParagraphValues(0))
        ' Taking the absolute value makes Ceiling positive whichever tail the quantile at Power /
        ' 2 falls in.
        Data.Ceiling = Math.Abs(NormalDistribution.ComputeNormalQuantile(Data.Power / 2))
        ' The label is the complementary percentage, so a Power of 0.05 formats 95.
        Data.Method = ValueFormatter.FormatValue(100 * (1 - Data.Power), StringTable.GetString(118566))
        Data.Step = CDbl(PlotSeriesList(10).ParagraphValues(0))
        ' A Step below 1 is replaced by 10 rather than 1, and a Step above 1000 is cut to 1000;
        ' for example, 0 becomes 10 and 5000 becomes 1000.
        If Data.Step < 1 Then
            Data.Step = 10
        End If
        If Data.Step > 1000 Then
            Data.Step = 1000
        End If

        VariableCount = CInt(PlotSeriesList(14).ParagraphValues(0))
        ' ReadVariables parses setting 1 into ResponseFactors and returns their count in FontSize;
        ' only the first response is used, and having none stops with a message.
        CellWriter.ReadVariables(PlotSeriesList(1).ParagraphValues(0), 0, 0, FontSize, ResponseFactors)
        If FontSize > 1 Then
            FontSize = 1
        ElseIf FontSize = 0 Then
            Data.Model = StringTable.GetString(1071188)
            GoTo ErrTrap
        End If

        CellWriter.ReadVariables(PlotSeriesList(3).ParagraphValues(0), 0, 0, Data.Rounds, ExtraFactors)

        GroupCount = CInt(PlotSeriesList(203).ParagraphValues(0))
        PageIndex = CInt(PlotSeriesList(204).ParagraphValues(0))
        ' The grouping variables from setting 98 are built using GroupCount and PageIndex from
        ' settings 203 and 204, and their count lands in Data.Rows.
        SpecParser.BuildFactors(PlotSeriesList(98).ParagraphValues(0), GroupCount, PageIndex, Data.Rows, FactorList)
        Data.ModelType.NumXVars = Data.Rounds + Data.Rows
        If Data.ModelType.NumXVars = 0 Then
            Data.Model = StringTable.GetString(1183340)
            GoTo ErrTrap
        End If

        CellWriter.ReadVariables(PlotSeriesList(4).ParagraphValues(0), 0, 0, Data.Groups, CovariateFactors)
        ' At most one covariate and one interaction variable are kept, so the counts act as on/off
        ' flags below.
        If Data.Groups > 1 Then
            Data.Groups = 1
        End If
        CellWriter.ReadVariables(PlotSeriesList(2).ParagraphValues(0), 0, 0, Data.BatchSize, InteractionFactors)
        If Data.BatchSize > 1 Then
            Data.BatchSize = 1
        End If

        ' Outcomes counts the explanatory variables plus the response, and Attempts keeps the
        ' response position. For example, with Rounds 2 and Rows 1, slots 1 and 2 hold the extra
        ' variables, slot 3 holds the grouping variable and slot 4 holds the response.
        Data.Outcomes = Data.ModelType.NumXVars + 1
        Data.Attempts = Data.Outcomes   ' Variable count.
        Data.Timeout = ResponseFactors(1).Var.VarNo
        Data.Label2 = ColumnWriter.FormatFactor(ResponseFactors(1), VariableCount, 0)
        ' Slot 0 of Vars is allocated but never filled by the loops below.
        Data.ModelType.Vars = New Factors.FactorType(Data.Outcomes) {}
        DrawCount = 0

        For ColumnIndex = 1 To Data.Rounds
            DrawCount += 1
            Data.ModelType.Vars(DrawCount) = ExtraFactors(ColumnIndex).Clone
            Data.ModelType.Vars(DrawCount).Fixed = 1

            ' An explanatory variable that is also the response stops the run with a message.
            If ExtraFactors(ColumnIndex).Var.VarNo = Data.Timeout Then
                Data.Model = StringTable.GetString(1071237)
                GoTo ErrTrap
            End If

        Next ColumnIndex

        For ColumnIndex = 1 To Data.Rows

            DrawCount += 1
            Data.ModelType.Vars(DrawCount) = FactorList(ColumnIndex).Clone
            ' The Fixed codes separate the roles: 1 marks extra, response and interaction
            ' variables, 2 marks grouping variables and 4 marks the covariate.
            Data.ModelType.Vars(DrawCount).Fixed = 2
            Data.ModelType.Vars(DrawCount).Var.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric

            If FactorList(ColumnIndex).Var.VarNo = Data.Timeout Then
                Data.Model = StringTable.GetString(1071237)
                GoTo ErrTrap
            End If

        Next ColumnIndex

        DrawCount += 1
        Data.ModelType.Vars(DrawCount) = ResponseFactors(1).Clone
        Data.ModelType.Vars(DrawCount).Fixed = 1

        ' Optional variables are appended after the response, and ReDim Preserve keeps the slots
        ' already filled; with four slots in use, the covariate goes to 5 and the interaction
        ' variable to 6. Stage and Repeats record those slots, and 0 means absent.
        If Data.Groups > 0 Then
            Data.Outcomes = Data.Outcomes + 1
            ReDim Preserve Data.ModelType.Vars(Data.Outcomes)
            Data.Stage = Data.Outcomes
            SampleIndex = 1
            Data.ModelType.Vars(Data.Stage) = CovariateFactors(1).Clone
            Data.Cohort = CovariateFactors(1).Var.VarNo
            Data.Remark = ColumnWriter.FormatFactor(CovariateFactors(1), VariableCount, 0)
            Data.ModelType.Vars(Data.Stage).Fixed = 4
        Else
            Data.Stage = 0
            SampleIndex = 0
            ' CriticalValue is assigned only on this branch, when no covariate is present.
            CriticalValue = 1.0
        End If

        If Data.BatchSize > 0 Then
            Data.Outcomes = Data.Outcomes + 1
            ReDim Preserve Data.ModelType.Vars(Data.Outcomes)
            Data.Repeats = Data.Outcomes
            Data.Caption = ColumnWriter.FormatFactor(InteractionFactors(1), VariableCount, 0)
            Data.ModelType.Vars(Data.Outcomes) = InteractionFactors(1).Clone
            Data.Samples = InteractionFactors(1).Var.VarNo
            Data.ModelType.Vars(Data.Repeats).Fixed = 1
        Else
            Data.Repeats = 0
        End If

        ' Data is loaded for the response and for each grouping variable, which occupy slots
        ' Rounds + 1 to Rounds + Rows.
        CellWriter.LoadFactorData(Data.ModelType.Vars(Data.Attempts))

        For ColumnIndex = 1 To Data.Rows
            CellWriter.LoadFactorData(Data.ModelType.Vars(Data.Rounds + ColumnIndex))
        Next ColumnIndex

        ' VLab(0) comes from the string table and the other labels follow slot order;
        ' ObservationCount ends as the largest variable number among slots 1 to Outcomes.
        Data.ModelType.VLab = New String(Data.Outcomes) {}
        Data.ModelType.VLab(0) = StringTable.GetString(387269)
        ReDim ValueList(Data.Outcomes)
        ObservationCount = 0

        For ColumnIndex = 1 To Data.Outcomes
            Data.ModelType.VLab(ColumnIndex) = ColumnWriter.FormatFactor(Data.ModelType.Vars(ColumnIndex), VariableCount, 0)
            ValueList(ColumnIndex) = Data.ModelType.Vars(ColumnIndex).Var.Clone

            If ObservationCount < Data.ModelType.Vars(ColumnIndex).Var.VarNo Then
                ObservationCount = Data.ModelType.Vars(ColumnIndex).Var.VarNo
            End If
        Next ColumnIndex

        ' A MaxOrder from 0 to 4 lets InitializeModel build the model; any other value takes the
        ' model text from setting 148 and the order from setting 128, and both paths are then
        ' expanded and checked for a form error.
        Data.ModelType.MaxOrder = CInt(PlotSeriesList(110).ParagraphValues(0))
        Select Case Data.ModelType.MaxOrder
            Case 0, 1, 2, 3, 4
                ModelInitializer.InitializeModel(Data.ModelType)
            Case Else
                Data.ModelType.InModel = CStr(PlotSeriesList(148).ParagraphValues(0))
                Data.ModelType.MaxOrder = CInt(MathHelper.ReadDouble(PlotSeriesList(128).ParagraphValues(0)))
        End Select
        LogLinearModelHelpers.ExpandModelString(Data.ModelType)
        If Len(Data.ModelType.FormError) > 0 Then
            Data.Model = Data.ModelType.FormError
            GoTo ErrTrap
        End If

        ' When setting 191 is 1, the expanded model text is written back into setting 148 and
        ' shown on the panel, and the method leaves without fitting; the cursor is reset here
        ' because Errx is skipped.
        If PlotSeriesList(191).ParagraphValues(0) = 1 Then
            PlotSeriesList(148).ParagraphValues(0) = Data.ModelType.OutModel
            TableBuilder.SetPanelText(148, Data.ModelType.OutModel, MainPanel)
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            Exit Sub
        End If

        ' A count from GetCount below 2 stops the run with a message.
        OutputWidth = CellWriter.GetCount()
        If OutputWidth < 2 Then
            Data.Model = StringTable.GetString(940610)
            GoTo ErrTrap
        End If

        ProgressReporter.DoEvents()
        ReportPrinter.ResetDocument(_sheet)
        ' TrialCount is 1 under exactly the condition that later runs WriteTermReport or
        ' WriteHeader.
        If (Data.Shift = 0) And (PlotSeriesList(197).ParagraphValues(0) = 1 Or PlotSeriesList(198).ParagraphValues(0) = 1) Then
            TrialCount = 1
        Else
            TrialCount = 0
        End If

        InitializeRulers()
        ProgressReporter.DoEvents()
        NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(852774))
        ' Both fitting steps report failure by leaving text in Data.Model, which is checked after
        ' each one.
        FitFullModel()
        If Len(Data.Model) > 0 Then GoTo ErrTrap

        ModelUtilities2.AssignFactorLabels(Data.ModelType.NoInt, Data.Attempts, Data.Rounds, Data.ModelType)
        FitModel()
        If Len(Data.Model) > 0 Then GoTo ErrTrap

        NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(809094))
        _sheet.Ptt.Title = StringTable.GetString(865646)
        _sheet.Ptt.Line1a = StringTable.GetString(812119)
        _sheet.Ptt.Line1b = Data.Label2
        ' The second title pair is filled only when a covariate variable number was recorded.
        If Data.Cohort > 0 Then
            _sheet.Ptt.Line2a = StringTable.GetString(569377)
            _sheet.Ptt.Line2b = Data.Remark
        Else
            _sheet.Ptt.Line2a = ""
            _sheet.Ptt.Line2b = ""
        End If
        _sheet.Ptt.Line3a = ""
        _sheet.Ptt.Line3b = ""
        ReportSettings.PageLayout.PageBreakFlag = 0
        ' Each nonzero setting switches on one report part, and the parts are written in the order
        ' of these calls.
        If PlotSeriesList(196).ParagraphValues(0) <> 0 Then
            WriteSummary()
        End If
        If PlotSeriesList(20).ParagraphValues(0) <> 0 Then
            BuildLayout()
        End If
        If PlotSeriesList(21).ParagraphValues(0) <> 0 Then
            BuildSecondPage()
        End If
        ' The likelihood and detail reports also require a nonzero Shift.
        If PlotSeriesList(30).ParagraphValues(0) <> 0 And Not (Data.Shift = 0) Then
            WriteLikelihoodReport()
        End If
        If PlotSeriesList(31).ParagraphValues(0) <> 0 And Not (Data.Shift = 0) Then
            WriteDetails()
        End If
        If PlotSeriesList(19).ParagraphValues(0) <> 0 Then
            WriteVariables()
        End If
        If PlotSeriesList(23).ParagraphValues(0) <> 0 Then
            WriteBetaReport()
        End If
        If PlotSeriesList(25).ParagraphValues(0) <> 0 Then
            BuildSummaryText()
        End If
        If Data.Shift = 0 Then
            If PlotSeriesList(197).ParagraphValues(0) = 1 Then
                WriteTermReport()
            End If
            If PlotSeriesList(198).ParagraphValues(0) = 1 Then
                WriteHeader()
            End If
        End If

        WriteSections()
        If PlotSeriesList(24).ParagraphValues(0) <> 0 Then
            WriteXReport()
        End If

        If PlotSeriesList(26).ParagraphValues(0) <> 0 Then
            WriteNarrowRows()
        End If

        If PlotSeriesList(27).ParagraphValues(0) <> 0 Then
            WriteReportPage()
        End If

        If PlotSeriesList(28).ParagraphValues(0) <> 0 Then
            WriteWideRows()
        End If

        If PlotSeriesList(29).ParagraphValues(0) <> 0 Then
            WriteLogReport()
        End If

        ' TickCount starts at zero here; the picture section at the end is written only if it is
        ' positive after the plot requests.
        TickCount = 0
        If PlotSeriesList(37).ParagraphValues(0) <> 0 Then
            For ColumnIndex = 1 To _subModel.NumActiveXs
                NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1071424) & ColumnIndex.ToString)
                ' With an intercept, column 1 is skipped; ColumnWidth shifts the index past it, so
                ' with an Intercept of 1, column 3 gives 2.
                If Not ((Data.ModelType.Intercept <> 0) And ColumnIndex = 1) Then
                    ProgressReporter.DoEvents()
                    ColumnWidth = ColumnIndex - Data.ModelType.Intercept
                    BuildPlotInput(ColumnIndex, 6, 178, 179, 14)
                End If
            Next ColumnIndex
        End If

        If PlotSeriesList(33).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1071471))
            Call BuildPlotInput(0, 3, 243, 244, 14)
        End If

        If PlotSeriesList(32).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1071518))
            Call BuildPlotInput(0, 4, 114, 115, 14)
        End If

        If PlotSeriesList(35).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1071571))
            Call BuildPlotInput(0, 1, 64, 65, 14)
        End If

        If PlotSeriesList(36).ParagraphValues(0) <> 0 Then
            NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1073573))
            Call BuildPlotInput(0, 2, 68, 69, 14)
        End If

        If PlotSeriesList(34).ParagraphValues(0) <> 0 Then
            For ColumnIndex = 1 To _subModel.NumActiveXs
                NoteWriter.AppendText(MainPanel.RichTextBox_Notes, StringTable.GetString(1071622) & ColumnIndex.ToString)
                If Not ((Data.ModelType.Intercept <> 0) And ColumnIndex = 1) Then
                    ProgressReporter.DoEvents()
                    ColumnWidth = ColumnIndex - Data.ModelType.Intercept
                    BuildPlotInput(ColumnIndex, 5, 255, 256, 14)
                End If
            Next ColumnIndex
        End If

        If TickCount > 0 Then
            _sheet.FirstSectionTitle = 1
            Call ReportPrinter.WritePictureSection(TickCount, LabelList(13), 13, 13, 3, ColumnLabels, _sectionCount, LabelList, _rulers, Sections, _sheet)
        End If
        ' Section slots and the settings report are written only on the path that reaches this
        ' point.
        ReportPrinter.ReserveSectionSlots(StepSize, _sectionCount, Sections, LabelList)
        MainPanel.WriteProcSettingsReport(1, _sheet)

' The normal path falls through to this cleanup, and Err_Renamed resumes here, so both refresh the
' page display.
Errx:

        '   Clean up
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Exit Sub
Err_Renamed:
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state and continues at the shared cleanup.
        Resume Errx
' ErrTrap is reached only by GoTo; it shows the message in Data.Model and ends without refreshing
' the page display.
ErrTrap:
        '   Error trap routine
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        MsgBox(Data.Model)
    End Sub

End Class
End Namespace
