' Builds a Deming regression report from a panel's option cells. LoadReport first checks the Y, X
' and grouping variable choices and turns the options into alpha levels and number formats. It
' then runs the regression and writes each grouping level's sections into OutputDocument, which is
' handed to the panel at the end. Class-level fields carry the options, the section flags and the
' analysis record between these steps. Bad choices, and a message left by the regression, go to
' ShowError; runtime errors go to ErrorHandler, which resumes at ExitReport.
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class DemingRegressionReport3
    'Deming Regression

#Region " Local Variables "
    ''' <summary>
    ''' Holds 0 while the number formats are read and is set to 1 afterward.
    ''' </summary>
    Dim TauIndent As Integer
    ''' <summary>
    ''' Validation steps set this before jumping to ShowError, and a non-empty value after
    ''' RunDemingRegression sends control there too.
    ''' </summary>
    Dim ErrorMessage As String

    'Global Formats Variables
    Dim ReportPanel As FENBEFEN.PanelFrm
    Dim OutputDocument As ReportTypes.HeType
    Dim RowCount As Integer
    Dim GroupRowCount As Integer
    ''' <summary>
    ''' Each setting sits at a fixed index: 3 and 13 hold the Y and X specifications, 20 the
    ''' grouping variables, 40 to 50 and 100 to 107 the section flags and alpha levels, and 80 to 91
    ''' the number formats.
    ''' </summary>
    Dim PlotOptions() As ReportTypes.CellRecord
    Dim CellValues() As Object
    Dim FirstRowIndex As Integer


    Dim LastRowIndex As Integer
    Dim Rulers() As ReportTypes.RulerType
    Dim RulerCount As Integer
    Dim Sections() As ReportTypes.SectionListType
    Dim SectionCount As Integer
    Dim GroupLevelIndex As Integer
    Dim PlotParameters As ScatterPlots.SpInParmsType

    Dim PlotLabels As ReportTypes.AxisSettingsType
    Dim Analysis As Regression.DemingRegType

    ''' <summary>
    ''' A nonzero counter switches on a report section inside the group loop, except SpareCounter9,
    ''' which builds the grouped plot once before the loop.
    ''' </summary>
    Dim SpareCounter1 As Integer
    Dim SpareCounter2 As Integer
    Dim SpareCounter3 As Integer
    Dim SpareCounter4 As Integer
    Dim SpareCounter5 As Integer
    Dim SpareCounter6 As Integer
    Dim SpareCounter7 As Integer
    Dim SpareCounter8 As Integer
    Dim SpareCounter9 As Integer
    Dim SpareCounter10 As Integer

    'Common Stats formats
    Dim NumberFormat As ReportTypes.DecimalFormatType

    'Statistics Strings
    Dim YVarName As String
    Dim XVarName As String
    Dim GroupVarName As String
    Dim PlotRowIndex As Integer
    Dim PlotPointCount As Integer
    Dim PlotGroupIndex As Integer
    Dim ReportTitles() As String
    Dim SectionTitles() As String
    Dim ColumnHeaders() As String
    Dim OutputLabels() As String
#End Region

    ''' <summary>
    ''' Keeps options and panel in fields so the helper writers and the final
    ''' WriteProcSettingsReport call can reach them.
    ''' </summary>
    Friend Sub LoadReport(ByRef procId As Integer, ByRef options As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)
        Dim varNumbers() As Integer, groupLevel As Integer = 395
        ReportSettings.RulerCounter = 0
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        PlotOptions = options
        ReportPanel = panel
        ' The handler is set after the wait cursor is shown, so every failure path below can put
        ' the default cursor back.
        On Error GoTo ErrorHandler

        ValueTools.LoadLabelTexts(procId, OutputLabels)
        Call ReportPrinter.InitializeRuler(OutputDocument.TitleRuler)
        Call InitRulers()

        ' Only variable input is parsed here, so any other input kind leaves YVars as it is.
        Select Case Analysis.Y_InputType
            Case Regression.InputKind.VariableInput
                ' Parses option 3's text against the sheet's column count, putting the count in
                ' NumYVars and the indices in varNumbers; only the first index is used.
                Call SpecParser.ParseIndexList(1, PlotOptions(3).ParagraphValues(0), ReportSettings.SheetColumnCount, Analysis.NumYVars, varNumbers, False, "")
                If Analysis.NumYVars < 1 Then ErrorMessage = StringTable.GetString(997236) : GoTo ShowError
                ' ReDim to 1 discards earlier contents and leaves slot 1 for 1-based use.
                ReDim Analysis.YVars(1)
                Analysis.YVars(1).Var.VarNo = varNumbers(1)
                Call ColumnWriter.ResolveVariable(Analysis.YVars(1))
                Analysis.YVars(1).Var.DataType = CellWriter.GetDataType(Analysis.YVars(1).Var.VarNo)
        End Select

        Select Case Analysis.X_InputType
            Case Regression.InputKind.VariableInput
                Call SpecParser.ParseIndexList(1, PlotOptions(13).ParagraphValues(0), ReportSettings.SheetColumnCount, Analysis.NumXVars, varNumbers, False, "")
                If Analysis.NumXVars < 1 Then ErrorMessage = StringTable.GetString(997382) : GoTo ShowError
                ReDim Analysis.XVars(1)
                Analysis.XVars(1).Var.VarNo = varNumbers(1)
                Call ColumnWriter.ResolveVariable(Analysis.XVars(1))
                Analysis.XVars(1).Var.DataType = CellWriter.GetDataType(Analysis.XVars(1).Var.VarNo)
        End Select

        ' Zero grouping variables is allowed, but more than one is rejected.
        Call CellWriter.ReadVariables(PlotOptions(20).ParagraphValues(0), 0, 0, Analysis.NumGroupingVars, Analysis.GroupingVars)
        If Analysis.NumGroupingVars > 1 Then ErrorMessage = StringTable.GetString(943861) : GoTo ShowError
        If Analysis.NumGroupingVars > 0 Then _
            Analysis.GroupingVars(1).Var.DataType = CellWriter.GetDataType(Analysis.GroupingVars(1).Var.VarNo)

        SpareCounter1 = PlotOptions(40).ParagraphValues(0)
        SpareCounter2 = PlotOptions(41).ParagraphValues(0)
        SpareCounter4 = PlotOptions(44).ParagraphValues(0)
        SpareCounter3 = PlotOptions(42).ParagraphValues(0)
        SpareCounter5 = PlotOptions(45).ParagraphValues(0)
        'Confidence Level
        Analysis.Alpha_CI = 1 - MathHelper.ReadDouble(PlotOptions(43).ParagraphValues(0)) / 100
        Analysis.Alpha_CI = If(Analysis.Alpha_CI <= 0 Or Analysis.Alpha_CI >= 1, 0.05, Analysis.Alpha_CI)
        ' Unlike the confidence level, this option is read directly as a probability, for example
        ' 0.01, and uses the same 0.05 fallback outside (0, 1).
        Analysis.Alpha_Test = MathHelper.ReadDouble(PlotOptions(49).ParagraphValues(0))
        Analysis.Alpha_Test = If(Analysis.Alpha_Test <= 0 Or Analysis.Alpha_Test >= 1, 0.05, Analysis.Alpha_Test)
        SpareCounter7 = PlotOptions(50).ParagraphValues(0)
        GroupLevelIndex = PlotOptions(70).ParagraphValues(0)
        SectionCount = PlotOptions(71).ParagraphValues(0)

        'Get Labels for Decimal Places
        TauIndent = 0
        ' Each format is read from its own option cell, and the cell indices do not follow the
        ' order of the fields.
        NumberFormat.Beta = NumberFormat.GetFormat(PlotOptions(80).ParagraphValues(0), TauIndent)
        NumberFormat.SD = NumberFormat.GetFormat(PlotOptions(81).ParagraphValues(0), TauIndent)
        NumberFormat.Mean = NumberFormat.GetFormat(PlotOptions(85).ParagraphValues(0), TauIndent)
        NumberFormat.Predicted = NumberFormat.GetFormat(PlotOptions(86).ParagraphValues(0), TauIndent)
        NumberFormat.Resid = NumberFormat.GetFormat(PlotOptions(87).ParagraphValues(0), TauIndent)
        NumberFormat.ConfLevel = NumberFormat.GetFormat(PlotOptions(83).ParagraphValues(0), TauIndent)
        NumberFormat.Prob = NumberFormat.GetFormat(PlotOptions(82).ParagraphValues(0), TauIndent)
        NumberFormat.Alpha = NumberFormat.GetFormat(PlotOptions(84).ParagraphValues(0), TauIndent)
        NumberFormat.Tau = NumberFormat.GetFormat(PlotOptions(88).ParagraphValues(0), TauIndent)
        NumberFormat.ZValue = NumberFormat.GetFormat(PlotOptions(89).ParagraphValues(0), TauIndent)
        NumberFormat.Cusum = NumberFormat.GetFormat(PlotOptions(90).ParagraphValues(0), TauIndent)
        NumberFormat.COV = NumberFormat.GetFormat(PlotOptions(91).ParagraphValues(0), TauIndent)

        TauIndent = 1
        'calculate the alpha level
        Analysis.AlphaTStr = ValueFormatter.FormatValue(Analysis.Alpha_Test, NumberFormat.Alpha)
        ' Turns the alpha back into a percentage for display: 0.05 becomes 100 × 0.95 = 95,
        ' formatted with ConfLevel.
        Analysis.AlphaCIStr = ValueFormatter.FormatValue(100 * (1 - Analysis.Alpha_CI), NumberFormat.ConfLevel)
        SpareCounter8 = PlotOptions(100).ParagraphValues(0)
        SpareCounter9 = PlotOptions(106).ParagraphValues(0)
        SpareCounter10 = PlotOptions(107).ParagraphValues(0)

        ReportSettings.PageLayout.PageNumber = 0
        OutputDocument.Ptt.Title = StringTable.GetString(155453)
        ' The regression reports failure by filling ErrorMessage rather than raising an error,
        ' which is why Len is checked next.
        Call RunDemingRegression()
        If Len(ErrorMessage) > 0 Then GoTo ShowError
        Call ReportPrinter.ResetDocument(OutputDocument)
        If SpareCounter9 Then Call BuildGroupedPlot()

        'GROUP LEVEL LOOP ===========================================================================
        For groupLevel = 1 To Analysis.NumGroupingLevels
            'Grouping Label
            If Analysis.NumGroupingLevels > 1 Then
                ' Grouping lines are set only when there is more than one level.
                OutputDocument.Ptt.Line2a = StringTable.GetString(111410)
                OutputDocument.Ptt.Line2b = Analysis.GroupingLabels(groupLevel)
            End If
            ' A group whose coefficients could not be estimated gets only its header.
            If Not Analysis.Group(groupLevel).BetaError Then

                ' Plot counters are reset so that each level's plots start from zero.
                PlotRowIndex = 0
                PlotPointCount = 0
                PlotGroupIndex = 0

                If SpareCounter1 Then
                    Call WriteCoefficientTable(groupLevel)
                End If
                ' Full statistics need more than three observations; for example N = 3 gets the
                ' coefficient table, if it is switched on, and then only the header.
                If Analysis.Group(groupLevel).N > 3 Then
                    If SpareCounter2 Then Call WriteGroupSummary(groupLevel)
                    If SpareCounter4 Then Call WriteTauTest(groupLevel)
                    If SpareCounter5 Then Call WriteCusumTest(groupLevel)
                    If SpareCounter3 Then Call WriteBetaEstimates(groupLevel)
                    If SpareCounter7 Then Call WriteGroupDetails(groupLevel)
                    If SpareCounter8 Then Call ShowGroupPlot(1, groupLevel)
                    If SpareCounter10 Then Call ShowGroupPlot(3, groupLevel)
                Else
                    Call WriteGroupHeader(groupLevel)
                End If
            Else
                Call WriteGroupHeader(groupLevel)
            End If

            ' Flags a break and lets the printer insert it, so each grouping level ends on its own
            ' page when needed.
            ReportSettings.PageLayout.PageBreakFlag = -1
            Call ReportPrinter.InsertPageBreakIfNeeded(OutputDocument)
        Next groupLevel


        'report completed
        ReportPanel.WriteProcSettingsReport(1, OutputDocument)

' Reached both after normal completion and through Resume from ErrorHandler, so the page display
' is refreshed in both cases.
ExitReport:
        Call ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

ErrorHandler:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        Resume ExitReport

' Restores the cursor and shows the message, then leaves through End Sub without refreshing the
' page display.
ShowError:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox(ErrorMessage)
    End Sub

End Class
End Namespace
