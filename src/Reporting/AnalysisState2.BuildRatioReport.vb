' Reads a ratio report's options from an indexed array of cell records, checks them, and builds
' one report section for each selected group value. BuildRatioReport stores these options in the
' class's shared fields before any of the per-group calls run. Those options include the date
' limits, the ratio bounds, the number formats and the variables to compare. Each pass of the
' group loop resets the Options counters and runs ComputeRatioStudy. It lays out a page only when
' rows were filled. A missing required variable ends the run at ShowMessage with nothing written,
' while a runtime error goes to ErrorExit, which still refreshes the page display.
Imports RENLEVO.Statistics
Imports RENLEVO.DatabaseGeneral
Imports RENLEVO.General
Imports RENLEVO.VB
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports RENLEVO.MainModule
Imports FENBEFEN.PartsNotFacts
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2


    ''' <summary>
    ''' Parms is indexed by fixed setting positions, and each setting is read from its first element
    ''' of Values.
    ''' </summary>
    Friend Sub BuildRatioReport(ByRef LuDbId As Integer, ByRef Parms() As ReportTypes.CellRecord, ByRef PanelFrm As FENBEFEN.PanelFrm)
        Dim ReportName As Integer = 370

        ExtraSettings = Parms
        Panel = PanelFrm
        ReportPrinter.InitializeRuler(_sheet.TitleRuler)
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0

        ' On Error is set only after this call, so a failure in InitializeRuler or SetRulers does
        ' not reach ErrorExit.
        SetRulers()

        'Initialize variables
        On Error GoTo ErrorExit
        ValueTools.LoadLabels(LuDbId, RulerNames)
        ReportPrinter.ResetDocument(_sheet)

        _ratioType = CType(ExtraSettings(15).Values(0), FENBEFEN.Enums._RatioType)
        SubsetSize = CInt(ExtraSettings(5).Values(0))
        ' A zero subset size keeps raw ratios with scale 1; any other value gives scale 100 and
        ' uses the format from setting 158 instead of setting 82.
        If SubsetSize = 0 Then
            _scaleFactor = 1
        Else
            _scaleFactor = 100
        End If
        ' Every GetFormat call below receives zero decimal places, and the value is raised to 1
        ' only after the last format is read.
        _decimalPlaces = 0

        If SubsetSize = 0 Then
            AppraisalFormat.RatioStats = AppraisalFormat.GetFormat(ExtraSettings(82).Values(0), _decimalPlaces)
        Else
            AppraisalFormat.RatioStats = AppraisalFormat.GetFormat(ExtraSettings(158).Values(0), _decimalPlaces)
        End If
        AppraisalFormat.PercentStats = AppraisalFormat.GetFormat(ExtraSettings(156).Values(0), _decimalPlaces)
        AppraisalFormat.PVals = AppraisalFormat.GetFormat(ExtraSettings(83).Values(0), _decimalPlaces)
        AppraisalFormat.TestStats = AppraisalFormat.GetFormat(ExtraSettings(84).Values(0), _decimalPlaces)
        AppraisalFormat.PRB = AppraisalFormat.GetFormat(ExtraSettings(159).Values(0), _decimalPlaces)
        AppraisalFormat.PRD = AppraisalFormat.GetFormat(ExtraSettings(157).Values(0), _decimalPlaces)
        AppraisalFormat.Corr = AppraisalFormat.GetFormat(ExtraSettings(160).Values(0), _decimalPlaces)
        AppraisalFormat.Price_App = AppraisalFormat.GetFormat(ExtraSettings(85).Values(0), _decimalPlaces)
        AppraisalFormat.AlphaTitle = AppraisalFormat.GetFormat(ExtraSettings(86).Values(0), _decimalPlaces)
        _decimalPlaces = 1

        ValueKind.VarNo = SpecParser.ReadFirstValue(0, ExtraSettings(88).Values(0))
        ValueKind.InternalType = FENBEFEN.Enums._InternalType.Date
        ' The date limits count only when a date variable was chosen; otherwise all three limit
        ' counts are reset to zero below.
        If ValueKind.VarNo > 0 Then
            AnchorColumn = CInt(ExtraSettings(129).Values(0))
            AnchorOffset = CInt(ExtraSettings(130).Values(0))
            If AnchorColumn = 1 Then
                UpperBound = CDbl(ExtraSettings(90).Values(0))
                ' The stored number is an OLE date, and the limit counts as set only when it
                ' is not zero and converts to a valid date.
                If UpperBound <> 0 AndAlso IsValidOADate(UpperBound) Then
                    LagCount = 1
                    Quantile = UpperBound
                End If
            End If
            If AnchorOffset = 1 Then
                Confidence = CDbl(ExtraSettings(91).Values(0))
                If Confidence <> 0 AndAlso IsValidOADate(Confidence) Then
                    ResampleCount = 1
                    Weight = Confidence
                End If
            End If
            ' The third limit is used only for ratio types other than Ratios. It needs a nonzero
            ' value from setting 94 and a valid date from setting 93. A zero date passes this
            ' test, because IsValidOADate accepts 0.
            If _ratioType <> FENBEFEN.Enums._RatioType.Ratios Then
                RowCount = CInt(ExtraSettings(131).Values(0))
                If RowCount = 1 Then
                    Ratio = MathHelper.ReadDouble(ExtraSettings(94).Values(0))
                    If Ratio <> 0 Then
                        Threshold = CDbl(ExtraSettings(93).Values(0))
                        If IsValidOADate(Threshold) Then
                            ScaleFactor = Threshold
                        Else
                            RowCount = 0
                        End If
                    Else
                        RowCount = 0
                    End If
                End If
            Else
                RowCount = 0
            End If
        Else
            LagCount = 0
            ResampleCount = 0
            RowCount = 0
        End If

        ' The two flags turn on the ratio bounds, and the bound text comes from the trimmed header
        ' strings. For example, with flag 128 at 1 and a header of "1.5", MaxRatioFlag becomes 1
        ' and MaxRatio is parsed from "1.5".
        RemovedCount = CInt(ExtraSettings(127).Values(0))
        AnchorRow = CInt(ExtraSettings(128).Values(0))
        RowHeader = Trim(CStr(ExtraSettings(9).Values(0)))
        ColumnHeader = Trim(CStr(ExtraSettings(10).Values(0)))
        If AnchorRow = 1 Then
            If Len(ColumnHeader) > 0 Then
                RatioBoundary.MaxRatioFlag = 1
                RatioBoundary.MaxRatio = MathHelper.ParseNumber(ColumnHeader)
            End If
        End If
        If RemovedCount = 1 Then
            If Len(RowHeader) > 0 Then
                RatioBoundary.MinRatioFlag = 1
                RatioBoundary.MinRatio = MathHelper.ParseNumber(RowHeader)
            End If
        End If

        Group = CInt(ExtraSettings(7).Values(0))        'AppPlus
        Median = MathHelper.ReadDouble(ExtraSettings(8).Values(0))           'RatioFrom
        Cell = CInt(ExtraSettings(79).Values(0))         'SalePlus
        Block = CInt(ExtraSettings(80).Values(0))  'TestReason
        SecondaryValueKind.VarNo = SpecParser.ReadFirstValue(0, ExtraSettings(18).Values(0))
        AxisLabel = Trim(CStr(ExtraSettings(19).Values(0)))
        ' VariableNames is filled from index 1 and changed to upper case, so later matching does
        ' not depend on the case of the user's text.
        If SecondaryValueKind.VarNo > 0 Then
            PopulationSize = StringSplitter.SplitNames(AxisLabel, VariableNames)
            For Rounding = 1 To PopulationSize
                VariableNames(Rounding) = UCase(VariableNames(Rounding))
            Next Rounding
            SecondaryValueKind.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
        End If

        ' Each ratio type needs its own variables, and any missing one stops the run with its own
        ' message. OneAppOneSale needs two single variables in TertiaryFactors slots 1 and 2.
        ' SumAppSumSale needs two variable lists. Every other type, Ratios included, needs one
        ' variable in slot 1.
        Select Case _ratioType
            Case FENBEFEN.Enums._RatioType.OneAppOneSale
                ReDim TertiaryFactors(2)
                SelectedIndex = SpecParser.ReadFirstValue(0, ExtraSettings(2).Values(0))
                If SelectedIndex < 1 Then
                    StatusText = StringTable.GetString(1295811)
                    GoTo ShowMessage
                End If
                Sequence = SpecParser.ReadFirstValue(0, ExtraSettings(3).Values(0))
                If Sequence < 1 Then
                    StatusText = StringTable.GetString(1295882)
                    GoTo ShowMessage
                End If
                TertiaryFactors(1).Var.VarNo = SelectedIndex
                ColumnWriter.ResolveVariable(TertiaryFactors(1))
                TertiaryFactors(2).Var.VarNo = Sequence
                ColumnWriter.ResolveVariable(TertiaryFactors(2))
            ' This branch fills the ProcedureMode lists and leaves TertiaryFactors as it was.
            Case FENBEFEN.Enums._RatioType.SumAppSumSale
                CellWriter.ReadVariables(ExtraSettings(13).Values(0), 0, 0, ProcedureMode.FirstVarCount, ProcedureMode.FirstVarList)
                If ProcedureMode.FirstVarCount < 1 Then
                    StatusText = StringTable.GetString(1295811)
                    GoTo ShowMessage
                End If

                CellWriter.ReadVariables(ExtraSettings(14).Values(0), 0, 0, ProcedureMode.SecondVarCount, ProcedureMode.SecondVarList)
                If ProcedureMode.SecondVarCount < 1 Then
                    StatusText = StringTable.GetString(1295882)
                    GoTo ShowMessage
                End If

            Case Else
                ReDim TertiaryFactors(1)
                LineCount = SpecParser.ReadFirstValue(0, ExtraSettings(16).Values(0))
                If LineCount < 1 Then
                    StatusText = StringTable.GetString(1295955)
                    GoTo ShowMessage
                End If
                TertiaryFactors(1).Var.VarNo = LineCount
                ColumnWriter.ResolveVariable(TertiaryFactors(1))
        End Select
        ' A nonempty index list turns on details mode, with one pass per listed value in
        ' RankOrder. An empty list gives one pass over all the data with _pageNumber set to 1.
        SpecParser.ParseIndexList(0, ExtraSettings(12).Values(0), ReportSettings.SheetColumnCount, _pageNumber, RankOrder, False, "")
        If _pageNumber > 0 Then
            _showDetails = True
        Else
            _showDetails = False
            _pageNumber = 1
        End If

        GroupColumns = SpecParser.ReadFirstValue(0, ExtraSettings(96).Values(0))
        Strata = SpecParser.ReadFirstValue(0, ExtraSettings(97).Values(0))
        GroupRows = GroupColumns + Strata
        '******************** Do loop for case variable, no text **********
        For ItemValue = 1 To _pageNumber
            ' Each pass after the first starts a new title block, and a page break is inserted
            ' only if a page has already been started.
            If ItemValue > 1 Then
                ExtraCount = 0
                _sheet.FirstTopTitle = 1
                If ReportSettings.PageLayout.CurrentPage > 0 Then
                    ReportSettings.PageLayout.PageBreakFlag = -1
                    ReportPrinter.InsertPageBreakIfNeeded(_sheet)
                End If
            End If
            ' In details mode Options.PageNumber stays 0 unless FindGroupValue finds the group
            ' value. In that case the whole pass is skipped.
            If _showDetails = True Then
                Options.PageNumber = 0
                ColumnWriter.FindGroupValue(Factors2, RankOrder(ItemValue), 0, Options.PageNumber)
            Else
                Options.PageNumber = 1
            End If
            If Options.PageNumber > 0 Then
                ShowLegend = True
                Dimension = 1
                Options.CountObservations = 0
                Options.NumRowsFilled = 0
                Options.CodeValue1 = 0
                Options.CodeValue2 = 0
                Options.CodeTitle = ""
                LoadChartFields()

                ComputeRatioStudy()
                ' A calculation error with a single group ends the run through ShowMessage without
                ' writing the report. With several groups the error is shown and cleared, and the
                ' loop goes on.
                If Len(StatusText) > 0 Then
                    If _pageNumber = 1 Then GoTo ShowMessage
                    Cursor.Current = Cursors.Default
                    MsgBox(StatusText)
                    StatusText = ""
                ElseIf Options.NumRowsFilled > 0 Then
                    LoadData()
                    PrepareRanks()
                    ReportSettings.PageLayout.OutputWidth = 100
                    ' ExtraCount is reset at the start of each later pass, so the title is rebuilt
                    ' for each group.
                    If ExtraCount = 0 Then BuildTitle()
                    _sheet.Ptt.Line1b = ErrorText
                    If SecondaryValueKind.VarNo > 0 Then
                        _sheet.Ptt.Line2a = StringTable.GetString(1296018)
                        _sheet.Ptt.Line2b = CellWriter.GetVariableName(Cell, 0.0, 0, SecondaryValueKind.VarNo)
                        _sheet.Ptt.Line3a = StringTable.GetString(1296047)
                        _sheet.Ptt.Line3b = AxisLabel
                    End If
                    BuildPageLayout()
                End If
            End If
        Next
        ' These final steps run only after the loop ends normally, and the settings summary goes
        ' to the panel last.
        ExtraCount = 0
        ReportSettings.PageLayout.OutputWidth = 100
        ReportPrinter.ReserveSectionSlots(0, ClusterCount, SectionLists, RulerNames)

        Panel.WriteProcSettingsReport(1, _sheet)

' The normal path and ErrorExit both arrive here, so the page display is refreshed and the cursor
' restored in either case.
ErrorExit0:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrorExit:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state and goes on at ErrorExit0, so no second error message is
        ' shown.
        Resume ErrorExit0

' Reached only by GoTo when a check fails. The sub then ends after the message without refreshing
' the display or writing the settings report.
ShowMessage:
        Cursor.Current = Cursors.Default
        MsgBox(StatusText)
    End Sub

    ''' <summary>
    ''' The open interval matches the range DateTime.FromOADate accepts, so any value that passes
    ''' can be turned into a date without an exception.
    ''' </summary>
    Private Shared Function IsValidOADate(ByVal Value As Double) As Boolean
        Return Value > -657435.0 AndAlso Value < 2958466.0
    End Function
End Class
End Namespace
