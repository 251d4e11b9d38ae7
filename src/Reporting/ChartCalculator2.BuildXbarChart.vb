Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend NotInheritable Class ChartCalculator2

    ''' <summary>
    ''' Builds the X-bar chart in two passes over the same settings. The first pass takes its row
    ''' selection from cells 5, 6, 7 and 73 and builds with Priority 1. The second pass takes it
    ''' from cells 9, 10, 11 and 74 and builds with Priority 2. A setup problem sets Caption and
    ''' exits through l3740. A runtime error exits through VBErrorHandler1.
    ''' </summary>
    Friend Sub BuildXbarChart(ByRef columnIndex As Integer, ByRef cellRecords() As ReportTypes.CellRecord, ByRef panelForm As FENBEFEN.PanelFrm)

        Cells = cellRecords 'store input parms into common
        Panel = panelForm
        FitArrayHelper.ResetPlotInput(ScatPlotInput)
        ReportPrinter.InitializeRuler(HeData.TitleRuler)
        XbarLimitCalculator.Initialize(Parameters) 'initialize variables
        FitArrayHelper.SetDefaults(1, ScatterPlots) 'set up default parameters
        ' Each exit (l2200, VBErrorHandler1, l3740) sets the cursor back to Default, so a new exit
        ' path must do the same.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor 'Hourglass
        ReportSettings.RulerCounter = 0 'Temporary kluge to fix crash
        Parameters.Program = 1 '0=X-bar and R; 1=X-bar and S; 2=R and MR; 3=u chart...
        ChartNames = New String(2) {} '3 headers

        ' **** error trap

        On Error GoTo VBErrorHandler1 'read limits

        LabelCount = 1
        ChartTitle = "" 'only one line here
        'Get Columns---------------------------------------------------------------
        ValueTools.LoadLabels(columnIndex, Names) '(IN COMMON)
        '-------------------------------------------------------------------------
        Parameters.ChartType = 2 '0=xbar only for imr
        ' CalcRows and ChartRows are loaded from the same cells, so both start the first pass with
        ' identical row settings.
        Parameters.CalcRows.rowList = CStr(Cells(75).ParagraphValues(0)) 'list of 1 or 2 rows to keep
        Parameters.CalcRows.Method = CInt(Cells(5).ParagraphValues(0))
        ' CInt rounds half to even after ReadDouble, so 2.5 becomes 2 and 3.5 becomes 4. A value
        ' outside the Integer range raises an error and goes to VBErrorHandler1.
        Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Cells(6).ParagraphValues(0)))
        Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Cells(7).ParagraphValues(0)))
        Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(Cells(73).ParagraphValues(0))) 'number of rows
        Parameters.ChartRows.Method = CInt(Cells(5).ParagraphValues(0))
        Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Cells(6).ParagraphValues(0)))
        Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Cells(7).ParagraphValues(0)))
        Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(Cells(73).ParagraphValues(0)))
        Parameters.ReportSubTitle = CStr(Cells(36).ParagraphValues(0)) '(IN COMMON)
        Parameters.PlotSubtitle = CStr(Cells(37).ParagraphValues(0)) '(IN COMMON)
        Height = CellWriter.GetCount()
        Parameters.StageType = CInt(Cells(239).ParagraphValues(0)) '(IN COMMON)
        Parameters.StagesSpecType = CInt(Cells(240).ParagraphValues(0)) '(IN COMMON)

        ' StageType 0 filters rows by method. Any other value takes stages, and Method is then
        ' replaced with 6 or 7, overriding the value read from cell 5.
        If (Parameters.StageType = 0) = True Then

            '3/22/05
            If (Parameters.CalcRows.Method = 4) = True Then
                'keep the rows with the smallest value of a variable
                Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Cells(217).ParagraphValues(0)) '(IN COMMON)
                ' Element 1 receives the variable. The count found comes back in [Step], and only
                ' a positive count replaces the value from ReadFirstValue.
                ReDim Levels(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(217).ParagraphValues(0), 0, 0, [Step], Levels)
                Index = 0
                If [Step] > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.KeepRowsCalcOneVar = Levels(1).Var.VarNo '(IN COMMON)
                    Parameters.KeepRowsCalcOneVarFormat = Levels(1).Var.Format '(IN COMMON)
                    Parameters.KeepRowsCalcOneVarDataType = Levels(1).Var.DataType
                    Index = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, Height)
                End If
                Parameters.KeepRowsCalcOneVal = CStr(Cells(218).ParagraphValues(0)) '(IN COMMON)
            End If

            If (Parameters.CalcRows.Method = 5) = True Then
                'delete the rows with the largest value of a variable
                Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Cells(219).ParagraphValues(0)) '(IN COMMON)
                ReDim RowFactors(1)
                CellWriter.ReadVariables(Cells(219).ParagraphValues(0), 0, 0, Pass, RowFactors)
                Total = 0
                If Pass > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.RemoveRowsCalcOneVar = RowFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.RemoveRowsCalcOneVarFormat = RowFactors(1).Var.Format '(IN COMMON)
                    Parameters.RemoveRowsCalcOneVarDataType = RowFactors(1).Var.DataType
                    Total = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, Height)
                End If
                Parameters.RemoveRowsCalcOneVal = CStr(Cells(220).ParagraphValues(0)) '(IN COMMON)
            End If

            ' Methods 0 to 3 need no extra settings. Methods 4 and 5 both use RowKeepMethod 1 and
            ' differ only in the cells and string-table text used for the message.
            Select Case Parameters.CalcRows.Method

                Case 0, 1, 2, 3

                Case 4 'keep 1
                    Parameters.CalcRows.RowKeepMethod = 1
                    Comment = CStr(StringTable.GetString(920577) & Cells(217).ParagraphValues(0) & StringTable.GetString(920592) & Cells(218).ParagraphValues(0))

                Case 5 'keep 1 (delete but this is the same way)
                    Parameters.CalcRows.RowKeepMethod = 1
                    Comment = CStr(StringTable.GetString(920577) & Cells(219).ParagraphValues(0) & StringTable.GetString(920609) & Cells(220).ParagraphValues(0))

            End Select
        Else 'TakeStages
            ' In stage mode, RowKeepMethod 1 keeps rows using cells 242 and 243, and 2 removes
            ' rows using cells 244 and 245. Any other value leaves the default stage message.
            Parameters.CalcRows.RowKeepMethod = CInt(Cells(241).ParagraphValues(0))
            If (Parameters.StagesSpecType = 0) = True Then '3/22/05
                'Reads the stage variable names into common
                Parameters.StageVar = SpecParser.ReadFirstValue(0, Cells(227).ParagraphValues(0)) '(IN COMMON)
                '3/4/2005 - add - fixes issue 141
                ReDim Terms(1) 'limit number of variables to 1
                CellWriter.ReadVariables(Cells(227).ParagraphValues(0), 0, 0, Stride, Terms)
                Selection = 0
                If Stride > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.StageVar = Terms(1).Var.VarNo
                    Parameters.StageVarFormat = Terms(1).Var.Format
                    Parameters.StageVarDataType = Terms(1).Var.DataType
                    Selection = CellWriter.CountObservations(Parameters.StageVar, Height)
                End If
                ' Method 7 applies only when StagesSpecType is 0; any other spec type uses 6.
                Parameters.CalcRows.Method = 7
            Else
                'TakeStages
                Parameters.CalcRows.Method = 6 'Take 1 stage at a time...
            End If '3122005

            Comment = StringTable.GetString(923201)
            If (Parameters.CalcRows.RowKeepMethod = 1) = True Then
                'additional code for keep multiple variables 3022005
                'Reads the keep rows variable names into common
                Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Cells(242).ParagraphValues(0)) '(IN COMMON)
                ReDim StackFactors(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(242).ParagraphValues(0), 0, 0, Position, StackFactors)
                Left = 0
                If Position > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.KeepRowsCalcMultVar = StackFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.KeepRowsCalcMultVarFormat = StackFactors(1).Var.Format '(IN COMMON)
                    Parameters.KeepRowsCalcMultVarDataType = StackFactors(1).Var.DataType
                    Left = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, Height)
                End If
                Parameters.KeepRowsCalcMultVal = CStr(Cells(243).ParagraphValues(0)) '(IN COMMON)
                'Message to user
                Comment = CStr(StringTable.GetString(920577) & Cells(242).ParagraphValues(0) & StringTable.GetString(920592) & Cells(243).ParagraphValues(0))
                'end additional code for keep multiple variables 3022005
            End If '222005
            '3212005
            If (Parameters.CalcRows.RowKeepMethod = 2) = True Then
                'additional code for keep multiple variables 3022005
                'Reads the keep rows variable names into common
                Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Cells(244).ParagraphValues(0)) '(IN COMMON)
                ReDim GroupFactors(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(244).ParagraphValues(0), 0, 0, Start, GroupFactors)
                Right = 0
                If Start > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.RemoveRowsCalcMultVar = GroupFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.RemoveRowsCalcMultVarFormat = GroupFactors(1).Var.Format '(IN COMMON)
                    Parameters.RemoveRowsCalcMultVarDataType = GroupFactors(1).Var.DataType
                    Right = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, Height)
                End If
                Parameters.RemoveRowsCalcMultVal = CStr(Cells(245).ParagraphValues(0)) '(IN COMMON)
                'Message to user
                Comment = CStr(StringTable.GetString(920577) & Cells(244).ParagraphValues(0) & StringTable.GetString(920609) & Cells(245).ParagraphValues(0))
                'end additional code for keep multiple variables 3022005
            End If '321005
        End If '3122005

        Parameters.PrimaryMult = MathHelper.ReadDouble(Cells(13).ParagraphValues(0)) '(IN COMMON)
        Parameters.SecondaryMult = MathHelper.ReadDouble(Cells(14).ParagraphValues(0)) '(IN COMMON)
        Parameters.PrimaryFlag = 1
        Parameters.SecondaryFlag = 1
        ' A multiplier of 0 turns its flag off, so an empty or zero cell 13 or 14 hides that line
        ' rather than drawing it at the mean.
        If Parameters.PrimaryMult = 0 Then
            Parameters.PrimaryFlag = 0
        End If
        If Parameters.SecondaryMult = 0 Then
            Parameters.SecondaryFlag = 0
        End If
        ZoomLevel = MathHelper.ReadDouble(Cells(30).ParagraphValues(0)) 'use tracecalcept tolerance

        'Reads the upper and lower specs into common (IN COMMON)
        ControlChartRules.ParseSampleText(Cells(31).ParagraphValues(0), Parameters.LowerSpecFlag, Parameters.LowerSpec) '(IN COMMON)
        ControlChartRules.ParseSampleText(Cells(32).ParagraphValues(0), Parameters.UpperSpecFlag, Parameters.UpperSpec) '(IN COMMON)
        ProgressReporter.DoEvents()
        ' Without stages, a single fixed mean is read from cells 33 to 35. With stages, a fixed
        ' mean is read per stage into Thresholds.
        If (Parameters.StageType = 0) = True Then '05/16/2007
            Call ChartCalculator.ReadFixedMean(33, 34, 35, Parameters.FixedMeanInt, Parameters.fixedxbar, Cells)
        Else
            Call ChartCalculator.ReadStageFixedMeans(1, 33, 34, 35, Parameters.FixedMeanInt, Thresholds, Height, Minimum, Cells)
        End If '05162007
        ' Keeps the first-pass FixedMeanInt, because the second pass overwrites it with 1 before
        ' building again.
        Maximum = Parameters.FixedMeanInt

        'Reads the number of digits into common (IN COMMON)
        ViewTop = CInt(MathHelper.ReadDouble(Cells(46).ParagraphValues(0)))
        If ViewTop > 0 Then
            ' Nine "#" characters, then the string-table piece, then ViewTop zeros. For example,
            ' ViewTop 3 ends the format with "000".
            Parameters.LabelFmt = New String(Chr(35), 9) + StringTable.GetString(248804) + New String(Chr(48), ViewTop)
        Else
            Parameters.LabelFmt = New String(Chr(35), 9) + StringTable.GetString(5586)
        End If
        '5191998
        ViewLeft = CInt(MathHelper.ReadDouble(Cells(29).ParagraphValues(0)))

        Parameters.ShowMean = 1
        Parameters.showtrend = 1 '060997
        Parameters.showspecs = 1 'set to show specs
        Parameters.showzones = 1 'set to show zones
        Parameters.UseRuns = 1
        Parameters.Showruns = 1

        '8/17/2012 fix to AV2012-344
        CursorY = CInt(Cells(61).ParagraphValues(0)) 'center plot
        CursorX = CInt(Cells(40).ParagraphValues(0)) 'show primary plot
        Parameters.ShowXBARplot = CInt(Cells(62).ParagraphValues(0))

        'determine the number of tests
        ViewTop = 0
        ' Buffer is filled from index 1, one entry per step of ScaleY, and ViewTop ends as the
        ' number stored. With a Double ScaleY this stores -3.5 to 3.5 in steps of 1, which is
        ' eight values in Buffer(1) to Buffer(8).
        For ScaleY = -3.5 To 3.5
            ViewTop = ViewTop + 1
            Buffer(ViewTop) = ScaleY
        Next ScaleY

        ScaleX = 6.28318530717958

        OriginY = CInt(Cells(38).ParagraphValues(0))
        '5171998 xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx

        ReDim Factors(3)
        ReDim OtherFactors(1)
        Parameters.NumVars = 0 'keep track of # variables to plot '2/2002
        Height = CellWriter.GetCount()
        ProgressReporter.DoEvents() 'tests if ok to proceed
        'unused from inspc plot 1 how to handle this one with 3 variables?
        If Parameters.ChartType <> 2 Then
            Call CellWriter.ReadVariables(Cells(1).ParagraphValues(0), 0, 0, ViewTop, OtherFactors)
            If ViewTop >= 1 Then
                Parameters.NumVars = 1
                Factors(1) = OtherFactors(1)
                Width = Factors(1).Var.VarNo
                Height = CellWriter.CountObservations(Width, Height)
                ProgressReporter.DoEvents()
            End If
            If Width = 0 Then
                Caption = StringTable.GetString(923228)
                GoTo l3740
            End If
        End If

        Call CellWriter.ReadVariables(Cells(2).ParagraphValues(0), 0, 0, ViewTop, OtherFactors)
        If ViewTop >= 1 Then
            Parameters.NumVars = Parameters.NumVars + 1
            Factors(Parameters.NumVars) = OtherFactors(1)
            StepCount = Factors(Parameters.NumVars).Var.VarNo
            Height = CellWriter.CountObservations(StepCount, Height)
            ProgressReporter.DoEvents()
        End If
        ' A zero variable number stops with the message before anything is built.
        If StepCount = 0 Then '3122005
            Caption = StringTable.GetString(923307)
            GoTo l3740
        End If
        '-------------optional column----------------------------------
        Call CellWriter.ReadVariables(Cells(3).ParagraphValues(0), 0, 0, SampleCount, OtherFactors)
        ' OtherFactors is reused here, so after this call OtherFactors(1) holds the label
        ' variable. The copy into Factors further down depends on that, so no other ReadVariables
        ' call into OtherFactors may come in between.
        If SampleCount > 0 Then
            'must trim variable names of blank spaces and translate to uppercase
            Parameters.LabelVar = OtherFactors(1).Var.VarNo '(IN COMMON)
            Parameters.LabelVarFormat = OtherFactors(1).Var.Format '(IN COMMON)
            Parameters.LabelVarDataType = OtherFactors(1).Var.DataType
            OriginX = CellWriter.CountObservations(Parameters.LabelVar, Height)
            ProgressReporter.DoEvents()
        End If

        'Read in the point label variables from the spreadsheet.
        'Reads the label variable name into common
        Parameters.PointLabelVar = SpecParser.ReadFirstValue(0, Cells(228).ParagraphValues(0)) '(IN COMMON)
        ReDim OffsetFactors(1)
        Call CellWriter.ReadVariables(Cells(228).ParagraphValues(0), 0, 0, Iteration, OffsetFactors)
        Version = 0
        If Iteration > 0 Then
            'must trim variable names of blank spaces and translate to uppercase
            Parameters.PointLabelVar = OffsetFactors(1).Var.VarNo '(IN COMMON)
            Parameters.PointLabelVarFormat = OffsetFactors(1).Var.Format '(IN COMMON)
            Parameters.PointLabelVarDataType = OffsetFactors(1).Var.DataType
            Version = CellWriter.CountObservations(Parameters.PointLabelVar, Height)
        End If
        'check for enough variables
        If Parameters.NumVars < 1 Then
            Caption = StringTable.GetString(809182)
            GoTo l3740
        End If

        'this is only needed once in the loop
        'make sure at least one variable has at least one variable
        IterationCount = 1 'number of variable
        ReDim Offsets(IterationCount)
        ReDim Matrix(IterationCount, 1)
        ' Offsets(1) gets the number of entries parsed from cell 72 and Matrix the entries.
        ' HasNotes becomes 1 as soon as any entry is positive, and is later passed to
        ' ReserveSectionSlots.
        Call CellWriter.ParseColumnList(1, Cells(72).ParagraphValues(0), Offsets, Matrix)
        Me.RunCount = SpecParser.ReadFirstValue(0, Cells(72).ParagraphValues(0)) '(IN COMMON)
        HasNotes = 0
        For LevelCount = 1 To IterationCount
            For FactorCount = 1 To Offsets(LevelCount)
                If Matrix(LevelCount, FactorCount) > 0 Then
                    HasNotes = 1
                    Exit For
                End If
            Next FactorCount
            If HasNotes = 1 Then Exit For
        Next LevelCount

        'create new variable string array to be inserted in varptr
        PlotRowLimit = 0 'subcklabeled1 problem
        ' Factors layout: 1 to NumVars are plotted variables, NumVars+1 is the label column
        ' (Group) and NumVars+2 is the point label column (Level). GroupCount is the last index
        ' used and sizes Footers, Keys and Values.
        If Parameters.LabelVar > 0 Then
            GroupCount = Parameters.NumVars + 1 '3/22/2005 issue 90
            Group = GroupCount
            ReDim Preserve Factors(GroupCount)
            Factors(GroupCount) = OtherFactors(1)
        Else
            GroupCount = Parameters.NumVars
        End If
        If Parameters.PointLabelVar > 0 Then
            Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.PointLabelVar, VariableInfo)
            GroupCount = Parameters.NumVars + 2 '3/22/2005 issue 90
            Level = GroupCount
            ReDim Preserve Factors(GroupCount)
            Factors(GroupCount) = OffsetFactors(1)
        End If
        ReDim Footers(GroupCount)
        ReDim Keys(GroupCount)
        Footers(0) = StringTable.GetString(878864)
        Keys(0) = ""
        ReDim Values(GroupCount)
        SeriesCount = 0
        LegendCount = 0
        For ViewTop = 1 To GroupCount
            Footers(ViewTop) = ColumnWriter.FormatFactor(Factors(ViewTop), OriginY, 0)
            Values(ViewTop) = Factors(ViewTop).Var
            ' SeriesCount ends as the highest column number among all entries, label columns
            ' included.
            If SeriesCount < Factors(ViewTop).Var.VarNo Then SeriesCount = Factors(ViewTop).Var.VarNo
            ' LegendCount becomes 1 when two consecutive plotted variables are not adjacent
            ' columns. For example, VarNo 3 and 5 differ by 2, which sets it. Label columns are
            ' not compared.
            If ViewTop <= Parameters.NumVars And ViewTop > 1 Then
                If Math.Abs(Factors(ViewTop).Var.VarNo - Factors(ViewTop - 1).Var.VarNo) > 1 Then LegendCount = 1
            End If
        Next ViewTop
        ProgressReporter.DoEvents()
        If Parameters.LabelVar > 0 Then
            Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.LabelVar, VariableInfo)
            ' Label columns are always treated as text. A format is copied, and formatflag set,
            ' only when VariableInfo holds a non-empty one.
            Values(Group).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VariableInfo.Format) > 0 Then
                Values(Group).Format = VariableInfo.Format
                Values(Group).formatflag = 1
            End If
        End If

        If Parameters.PointLabelVar > 0 Then
            Call CellWriter.GetVariableInfo(ImportModels.ChartColumnCodes.FormatDefinition, Parameters.PointLabelVar, VariableInfo)
            Values(Level).InternalType = FENBEFEN.Enums._InternalType.Text
            If Len(VariableInfo.Format) > 0 Then
                Values(Level).Format = VariableInfo.Format
                Values(Level).formatflag = 1
            End If
        End If

        '-------------end optional column----------------------------------
        '1/27/2011 start new code to manage row variables access
        Parameters.NumRows = Height
        Parameters.RowStart = 1 ' default
        Parameters.RowStop = Parameters.NumRows
        '1/27/2011 end new code to manage rows variable access

        'Read the header lines into the array
        'Read up to two headers lines
        RulerCount = CInt(Cells(39).ParagraphValues(0))
        ' Cell 39 equal to 1 means no header lines; any other value means two.
        If RulerCount = 1 Then
            RulerCount = 0
        Else
            RulerCount = 2
        End If

        '2/23/09 release 9 change to put column information on the plot
        ReportPrinter.ResetDocument(HeData) 'set font sizes
        ShowColumnInfo() 'show column information (holding all scaling)
        ApplyReportTitles() 'set the default plot specifications
        Priority = 1
        BuildChart()
        ' BuildChart reports a problem by setting Caption. A non-empty Caption ends the run before
        ' any calculation.
        If Len(Caption) > 0 Then GoTo l3740
        'Read in the fixed parameters from the command file.
        HoverIndex = 1 'set program to 1 means qcxbar chart
        SelectedIndex = 1
        CalculateChart()

        Comment = "" 'will change below for some methods

        ' Second pass. It mirrors the first-pass block cell for cell (221-224 for 217-220, 246-250
        ' for 241-245), so a change to one block usually needs the same change in the other.
        Parameters.CalcRows.Method = CInt(Cells(9).ParagraphValues(0)) 'statistics
        Parameters.CalcRows.FirstRow = CInt(MathHelper.ReadDouble(Cells(10).ParagraphValues(0)))
        Parameters.CalcRows.LastRow = CInt(MathHelper.ReadDouble(Cells(11).ParagraphValues(0)))
        Parameters.CalcRows.N = CInt(MathHelper.ReadDouble(Cells(74).ParagraphValues(0))) 'number of rows
        Parameters.ChartRows.Method = CInt(Cells(9).ParagraphValues(0))
        Parameters.ChartRows.FirstRow = CInt(MathHelper.ReadDouble(Cells(10).ParagraphValues(0)))
        Parameters.ChartRows.LastRow = CInt(MathHelper.ReadDouble(Cells(11).ParagraphValues(0)))
        Parameters.ChartRows.N = CInt(MathHelper.ReadDouble(Cells(74).ParagraphValues(0)))

        If (Parameters.StageType = 0) = True Then
            If (Parameters.CalcRows.Method = 4) = True Then
                'keep the rows with the smallest value of a variable
                Parameters.KeepRowsCalcOneVar = SpecParser.ReadFirstValue(0, Cells(221).ParagraphValues(0)) '(IN COMMON)
                ReDim Levels(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(221).ParagraphValues(0), 0, 0, [Step], Levels)
                Index = 0
                If [Step] > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.KeepRowsCalcOneVar = Levels(1).Var.VarNo '(IN COMMON)
                    Parameters.KeepRowsCalcOneVarFormat = Levels(1).Var.Format '(IN COMMON)
                    Parameters.KeepRowsCalcOneVarDataType = Levels(1).Var.DataType
                    Index = CellWriter.CountObservations(Parameters.KeepRowsCalcOneVar, Height)
                End If
                Parameters.KeepRowsCalcOneVal = CStr(Cells(222).ParagraphValues(0)) '(IN COMMON)
            End If
            If (Parameters.CalcRows.Method = 5) = True Then
                'delete the rows with the largest value of a variable
                Parameters.RemoveRowsCalcOneVar = SpecParser.ReadFirstValue(0, Cells(223).ParagraphValues(0)) '(IN COMMON)
                ReDim RowFactors(1)
                CellWriter.ReadVariables(Cells(223).ParagraphValues(0), 0, 0, Pass, RowFactors)
                Total = 0
                If Pass > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.RemoveRowsCalcOneVar = RowFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.RemoveRowsCalcOneVarFormat = RowFactors(1).Var.Format '(IN COMMON)
                    Parameters.RemoveRowsCalcOneVarDataType = RowFactors(1).Var.DataType
                    Total = CellWriter.CountObservations(Parameters.RemoveRowsCalcOneVar, Height)
                End If
                Parameters.RemoveRowsCalcOneVal = CStr(Cells(224).ParagraphValues(0)) '(IN COMMON)
            End If

            Select Case Parameters.CalcRows.Method
                Case 0, 1, 2, 3
                Case 4 'keep 1
                    Parameters.CalcRows.RowKeepMethod = 1
                    Comment = CStr(StringTable.GetString(920577) & Cells(221).ParagraphValues(0) & StringTable.GetString(920592) & Cells(222).ParagraphValues(0))
                Case 5 'keep 1 (delete but this is the same way)
                    Parameters.CalcRows.RowKeepMethod = 1
                    Comment = CStr(StringTable.GetString(920577) & Cells(223).ParagraphValues(0) & StringTable.GetString(920609) & Cells(224).ParagraphValues(0))
                Case Else
            End Select
        Else 'takestages
            Parameters.CalcRows.RowKeepMethod = CInt(Cells(246).ParagraphValues(0))
            If (Parameters.StagesSpecType = 0) = True Then '4/17/05
                'Reads the stage variable names into common
                Parameters.StageVar = SpecParser.ReadFirstValue(0, Cells(227).ParagraphValues(0)) '(IN COMMON)
                '3/4/2005 - add - fixes issue 141
                ReDim Terms(1) 'limit number of variables to 1
                CellWriter.ReadVariables(Cells(227).ParagraphValues(0), 0, 0, Stride, Terms)
                Selection = 0
                If Stride > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.StageVar = Terms(1).Var.VarNo
                    Parameters.StageVarFormat = Terms(1).Var.Format
                    Parameters.StageVarDataType = Terms(1).Var.DataType
                    Selection = CellWriter.CountObservations(Parameters.StageVar, Height)
                End If
                Parameters.CalcRows.Method = 7
            Else
                'TakeStages
                Parameters.CalcRows.Method = 6 'Take 1 stage at a time...
            End If '04172005

            Comment = StringTable.GetString(923201)
            If (Parameters.CalcRows.RowKeepMethod = 1) = True Then
                'additional code for keep multiple variables 3022005
                'Reads the keep rows variable names into common
                Parameters.KeepRowsCalcMultVar = SpecParser.ReadFirstValue(0, Cells(247).ParagraphValues(0)) '(IN COMMON)
                ReDim StackFactors(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(247).ParagraphValues(0), 0, 0, Position, StackFactors)
                Left = 0
                If Position > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.KeepRowsCalcMultVar = StackFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.KeepRowsCalcMultVarFormat = StackFactors(1).Var.Format '(IN COMMON)
                    Parameters.KeepRowsCalcMultVarDataType = StackFactors(1).Var.DataType
                    Left = CellWriter.CountObservations(Parameters.KeepRowsCalcMultVar, Height)
                End If
                Parameters.KeepRowsCalcMultVal = CStr(Cells(248).ParagraphValues(0)) '(IN COMMON)
                'Message to user
                Comment = CStr(StringTable.GetString(920577) & Cells(247).ParagraphValues(0) & StringTable.GetString(920592) & Cells(248).ParagraphValues(0))
                'end additional code for keep multiple variables 3022005
            End If '5191998
            '3212005
            If (Parameters.CalcRows.RowKeepMethod = 2) = True Then
                'additional code for keep multiple variables 3022005
                'Reads the keep rows variable names into common
                Parameters.RemoveRowsCalcMultVar = SpecParser.ReadFirstValue(0, Cells(249).ParagraphValues(0)) '(IN COMMON)
                ReDim GroupFactors(1) 'limit to 1 value
                CellWriter.ReadVariables(Cells(249).ParagraphValues(0), 0, 0, Start, GroupFactors)
                Right = 0
                If Start > 0 Then
                    'must trim variable names of blank spaces and translate to uppercase
                    Parameters.RemoveRowsCalcMultVar = GroupFactors(1).Var.VarNo '(IN COMMON)
                    Parameters.RemoveRowsCalcMultVarFormat = GroupFactors(1).Var.Format '(IN COMMON)
                    Parameters.RemoveRowsCalcMultVarDataType = GroupFactors(1).Var.DataType
                    Right = CellWriter.CountObservations(Parameters.RemoveRowsCalcMultVar, Height)
                End If
                Parameters.RemoveRowsCalcMultVal = CStr(Cells(250).ParagraphValues(0)) '(IN COMMON)
                'Message to user
                Comment = CStr(StringTable.GetString(920577) & Cells(249).ParagraphValues(0) & StringTable.GetString(920609) & Cells(250).ParagraphValues(0))
                'end additional code for keep multiple variables 3022005
            End If '5191998
            '3212005 - End Trim
        End If '04172005

        ' The second pass always builds with FixedMeanInt 1, whatever cells 33 to 35 held.
        Parameters.FixedMeanInt = 1
        '5/12/04
        Priority = 2 'allow dummy value for fixed mean
        BuildChart()

        '2222001-moved caltracecept
        If Len(Caption) > 0 Then GoTo l3740

        HoverIndex = 1 'set program to 1 for qcxbar chart
        ' The subgroup means are normalized, and the notes and chart written, before CalculateChart
        ' reads them.
        NormalizeSubgroupMeans()
        UpdateNotesAndPlot()
        CalculateChart()

        ReportPrinter.ReserveSectionSlots(HasNotes, LastVisible, Sections, Names)

        Panel.WriteProcSettingsReport(1, HeData)
l2200:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Every runtime error after On Error lands here, including CInt on a non-numeric or out-of-range
' cell value. The cursor is restored before the dialog, and Resume l2200 clears the error so the
' page is still refreshed.
VBErrorHandler1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        Resume l2200
' Setup failures end here. This path shows Caption but skips the page refresh that l2200 does.
l3740:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(Caption)

    End Sub

End Class
End Namespace
