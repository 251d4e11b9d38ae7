#Region "Imports"

Imports System.Math
Imports Extreme.Numerics

#End Region

Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics
    Dim SelectedCount As Integer
    Dim ShrinkageFlag As Integer
    Dim ShrinkageFactor As Double
    Dim ShrinkageDelta As Double
    Dim PreviousEstimate As Double
    Dim Estimate As Double
    Dim PriorRatio As Double
    Dim DegreesOfFreedomExcess As Double
    Dim SampleCountMinusOne As Double
    '  MatPrint Parms
    Dim CorrelationsComputed As Integer
    Dim ReportTitle As String
    Dim HasWarning As Integer
    Dim ChiSquareValue As Double
    Dim ProbabilityValue As Double
    Dim Measure10 As Double
    Dim Measure11 As Double
    Dim Measure12 As Double
    Dim Measure13 As Double
    Dim Measure14 As Double
    Dim Measure15 As Double
    Dim Measure16 As Double
    Dim Measure17 As Double
    Dim Measure18 As Double
    Dim ThresholdValue As Double
    Dim ZScore As Double
    Dim Measure21 As Double
    Dim SkewnessScale As Double
    Dim Measure23 As Double
    Dim KurtosisStatistic As Double
    Dim SkewnessStatistic As Double
    Dim StandardError As Double
    Dim Measure27 As Double
    Dim MomentEstimate As Double
    Dim SampleSize As Double
    Dim Setting05 As Integer         ' First Dependent Variable
    Dim Setting06 As Integer
    Dim Setting07 As Integer         ' Last Dependent Variable
    Dim Measure30 As Double          ' Passing R2 to RENLEVO1
    Dim NeedsNewSection As Integer
    Dim Setting09 As Integer         ' Pass into RENLEVO1 the Decimal Places that were used in the output of the Indepdnent Var in RENLEVO
    Dim Measure31 As Double          ' Added Plots
    Dim Measure32 As Double
    Dim Measure33 As Double
    Dim Measure34 As Double
    Dim Tolerance As Double
    Dim Setting10 As Integer
    Dim Setting11 As Integer
    Dim PivotValue As Double
    Dim Setting12 As Integer
    Dim InverseMode As Integer ' sets # of decimals
    Dim DeterminantMinusOne As Double ' cp1 used in text area output (f1 is delta 2)
    Dim Measure38 As Double
    Dim ScaleFactor As Double
    Dim ReportedDeterminant As Double
    Dim Setting14 As Integer      ' General Loop variable
    Dim Setting15 As Integer
    Dim Setting16 As Integer
    ' Box cox power function parameters
    Dim Measure41 As Double
    Dim Setting17 As Integer
    Dim Setting18 As Integer
    Dim Measure42 As Double
    Dim Measure43 As Double
    Dim _columnIndex As Integer  ' Fixed decimals dependent variable
    Dim Found As Integer   ' Fixed decimals inependent variable
    Dim Setting21 As Integer
    Dim Setting22 As Integer
    Dim Measure44 As Double   ' Fixed decimals for slope
    ' Textarea control Vars
    Dim Setting23 As Integer
    Dim ColumnIndex As Integer
    Dim Measure45 As Double ' DF
    Dim Measure46 As Double
    Dim Setting25 As Integer
    Dim HasError As Integer
    Dim ItemIndex As Integer
    Dim Measure47 As Double             '  MaxDepVar Dmin Transform
    Dim MinimumValue As Integer
    Dim Measure48 As Double
    Dim RowIndex As Integer
    Dim VarIndex As Integer
    Dim MatchCount As Integer ' oCalc start Column out in RENLEVO1
    Dim Setting32 As Integer
    Dim Measure49 As Double
    Dim Measure50 As Double  ' Time variable used in timers
    Dim Note02 As String      ' Testing variable
    Dim _fileNumber As Integer 'used to invoke OptionSeqNeighbor
    Dim LayoutId As Integer ' Exact Tests invoked from the main form
    Dim Setting34 As Integer ' no serial correlation tests blanket statement for CalcRegress
    Dim LoopIndex As Integer ' Another Loop for Factors
    Dim ResultCode As Integer
    Dim RowLimit As Integer
    Dim MaxVarNo As Integer
    Dim Setting36 As Integer
    Dim Setting37 As Integer
    Dim Setting38 As Integer
    Dim Setting39 As Integer
    Dim Setting40 As Integer
    Dim Setting41 As Integer
    Dim Setting42 As Integer
    Dim ErrorMessage As String
    Dim _itemCount As Integer
    Dim BaseScale As Double
    Dim ScaleFactor2 As Double
    Dim PageCount As Integer ' User specifies spread named OptimData lists titles in titles numeric cells
    Dim SectionCount As Integer ' first output Col in OptimData
    Dim TitleStyle As Integer ' Box Cox selection parm
    Dim FactorIndex As Integer ' Test type to set optional variables
    '  Used in Data Download Base
    ' Workspace variables
    Dim CheckFlag As Integer
    Dim ColumnOffset As Integer
    Dim HasOutput As Integer
    Dim FirstVarNo As Integer
    Dim SecondVarNo As Integer
    Dim OutputMode As Integer ' Chart 1 Every other tick mark
    '     Querry specifiers used to Invoke the dialog boxes and override the error
    '     handling with the dialog boxes messages after the help button is pressed
    Dim ReportTable As ReportTypes.HeType
    Dim Factors() As Global.Reporting.Factors.FactorType
    Dim Configuration As PrintRecords.OutputRecord    ' starting 06Aug2009
    Dim MaterialPrintType As MatrixPrinter.MatPrintType
    Dim SectionLists(1) As ReportTypes.SectionListType
    Dim Values() As DataTypes.ValueType
    Dim Rulers(12) As ReportTypes.RulerType
    Dim _labels() As String
    Dim RowMeans() As Double
    Dim Labels() As String
    Dim CovarianceMatrix(,) As Double
    Dim InverseMatrix(,) As Double
    Dim CorrelationMatrix(,) As Double
    Dim Vector01() As Double
    Dim IndexVector01() As Integer
    Dim Vector02() As Double
    Dim Vector03() As Double
    Dim IndexVector02() As Integer
    Dim IndexVector03() As Integer
    Dim Extras() As Object
    Dim Records() As ReportTypes.CellRecord
    Dim ReportPanel As FENBEFEN.PanelFrm
    Dim ReportMatrix(,) As Double
    Dim Setting45 As Integer
    Dim SortedValues() As Double
    Dim WorkValues() As Double
    Dim CountMatrix(,) As Integer
    Dim SumByRow() As Double
    Dim MinByRow() As Double
    Dim MaxByRow() As Double
    Dim ValueMatrix(,) As Double
    Dim RankMatrix(,) As Integer
    Dim VarNoIndex() As Integer
    Dim IndexVector04() As Integer
    Dim RowRanks() As Integer
    Dim Estimates() As Double
    Dim IndexVector06() As Integer
    Dim Vector10() As Double
    Dim Vector11() As Double
    Dim Vector12() As Double
    Dim Vector13() As Double
    Dim SortIndex() As Integer

    Friend Sub LoadReport(ByRef MDB2 As Integer, _
    ByRef Wrksp As ReportTypes.CellRecord(), _
    ByRef g As FENBEFEN.PanelFrm)
        '
        Records = Wrksp
        ReportPanel = g
        '
        ReportPrinter.InitializeRuler(ReportTable.TitleRuler)
        '
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' Errors raised from here on go to L2. The ruler reset and wait cursor above run before
        ' this handler is active.
        On Error GoTo L2
        '
        ' Get Work space saved values
        '
        ValueTools.LoadTitles(MDB2, _labels) ' get Titles
        '
        ColumnOffset = Records(10).ParagraphValues(0)    '  Optional params
        CheckFlag = Records(22).ParagraphValues(0)
        ' A saved value of 1 means no offset; any other value, including 0, gives an offset of 2.
        If ColumnOffset = 1 Then
            ColumnOffset = 0
        Else
            ColumnOffset = 2
        End If
        FactorIndex = Records(11).ParagraphValues(0)   ' Test Type QuickPanel
        TitleStyle = Records(3).ParagraphValues(0)    '  BoxCox
        ' The Double from ReadDouble is stored in an Integer, so it is rounded to the nearest
        ' whole number, and a value out of Integer range raises an error that goes to L2.
        SectionCount = MathHelper.ReadDouble(Records(4).ParagraphValues(0))     '  OutputCol
        PageCount = MathHelper.ReadDouble(Records(2).ParagraphValues(0))     '  TitleCol
        '
        ScaleFactor2 = MathHelper.ReadDouble(Records(9).ParagraphValues(0)) '  Start Row
        '
        BaseScale = MathHelper.ReadDouble(Records(8).ParagraphValues(0))  ' Rownum
        ' With TitleStyle 0 the output column is forced to 0 whatever was saved in Records(4).
        If TitleStyle = 0 Then SectionCount = 0               '  if BoxCox is inactive, cancel output
        '
        CellWriter.ReadVariables(Records(1).ParagraphValues(0), 0, 0, _itemCount, Factors) '  Parses Spec including slash errors
        '
        If _itemCount < 1 Then   '  we will want at least 1 factor indicaded in each model or there is no anaysis to perform
            ErrorMessage = _labels(2)
            GoTo L3
        End If
        Setting42 = Records(12).ParagraphValues(0)
        Setting41 = Records(13).ParagraphValues(0) '  decimals on
        Setting40 = Records(14).ParagraphValues(0) '  input area, outputs to textarea
        Setting39 = Records(15).ParagraphValues(0) '  single screen plots
        Setting38 = Records(16).ParagraphValues(0) '  DnArrows .promt
        OutputMode = Records(17).ParagraphValues(0) ' Chart 1 every other tick
        Setting37 = Records(18).ParagraphValues(0) ' Runtime Traverals
        Setting36 = Records(19).ParagraphValues(0) ' att label to the dep var
        FirstVarNo = SpecParser.ReadFirstValue(0, Records(20).ParagraphValues(0))
        SecondVarNo = SpecParser.ReadFirstValue(0, Records(21).ParagraphValues(0))
        '
        ReDim Labels(_itemCount)
        ReDim Values(_itemCount)
        '
        MaxVarNo = 0
        RowLimit = CellWriter.GetCount()
        ResultCode = CellWriter.CheckVariable(FirstVarNo, RowLimit, StringTable.GetString(1309305))
        ' Only result code 7 stops the run; any other code lets processing go on.
        If ResultCode = 7 Then
            ErrorMessage = StringTable.GetString(989872)
            GoTo L3
        End If
        '
        ResultCode = CellWriter.CheckVariable(SecondVarNo, RowLimit, StringTable.GetString(1309324))
        If ResultCode = 7 Then
            ErrorMessage = StringTable.GetString(989872)
            GoTo L3
        End If
        '
        '
        For LoopIndex = 1 To _itemCount
            Labels(LoopIndex) = ColumnWriter.FormatFactor(Factors(LoopIndex), FactorIndex, 0)
            Values(LoopIndex) = Factors(LoopIndex).Var
            ' The highest VarNo sets the size of VarNoIndex and _rawValues, which are indexed
            ' directly by VarNo.
            If MaxVarNo < Factors(LoopIndex).Var.VarNo Then
                MaxVarNo = Factors(LoopIndex).Var.VarNo
            End If
        Next LoopIndex
        '
        ReDim VarNoIndex(MaxVarNo)  ' An array opf VarNos, Active is JVars = True
        For LoopIndex = 1 To _itemCount
            ' With CheckFlag 0 each variable gets its own observation count; otherwise every
            ' variable is given the full row count RowLimit.
            If CheckFlag = 0 Then
                VarNoIndex(Factors(LoopIndex).Var.VarNo) = CellWriter.CountObservations(Factors(LoopIndex).Var.VarNo, RowLimit)
            Else
                VarNoIndex(Factors(LoopIndex).Var.VarNo) = RowLimit
            End If
        Next LoopIndex
        '
        ReDim _rawValues(MaxVarNo)
        '
        ' This is the normal terminaation case, the error terminations got to L1
        '
        '
        '   setup the Spreadsheet to receive results
        '
        '
        Setting34 = Records(6).ParagraphValues(0) ' the only time set
        '
        ReportPrinter.ResetDocument(ReportTable)
        ' DoEvents runs between steps, so the form can repaint while the long steps run. The
        ' steps stay in this order because each one prepares the state the next one uses.
        ProgressReporter.DoEvents()
        InitializeRulers()
        ProgressReporter.DoEvents()
        SetTitleLines()
        ProgressReporter.DoEvents()
        BuildSampleStatistics()
        ' ErrorMessage is checked only after BuildSampleStatistics. Len of an unset string is 0,
        ' so a run that never set a message goes on.
        If Len(ErrorMessage) > 0 Then GoTo L3
        ComputeStandardErrors()
        ProgressReporter.DoEvents()
        AllocateWorkspace()
        ProgressReporter.DoEvents()
        PrepareMatrix()
        ProgressReporter.DoEvents()
        RunProcessingSteps()
        ProgressReporter.DoEvents()
        LoadDataFile()
        ProgressReporter.DoEvents()
        '
        ReportPrinter.ReserveSectionSlots(HasOutput, LayoutId, SectionLists, _labels)
        ReportPanel.WriteProcSettingsReport(1, ReportTable)
' Both the normal end and the fatal error path finish here, so the page display is refreshed and
' the cursor is restored.
L1:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
L2:
        Cursor.Current = Cursors.Default
        Call StringSplitter.ShowFatalError()
        ' Resume clears the error state before L1 runs. A second error during the refresh is then
        ' not caught by this handler.
        Resume L1
L3:
        Cursor.Current = Cursors.Default
        ' The validation path shows the message and leaves without going through L1, so the page
        ' display is not refreshed.
        MsgBox(ErrorMessage, MsgBoxStyle.OkOnly, Nothing)
    End Sub

    ''' <summary>
    ''' The report title always comes from _labels(1). Styles 1 and 2 share the first subtitle line
    ''' and differ only in the second line. Any other style, including 0, blanks both lines.
    ''' </summary>
    Private Sub SetTitleLines()
        ReportTable.Ptt.Title = _labels(1)
        Select Case TitleStyle
            Case 1
                ReportTable.Ptt.Line1a = _labels(3)
                ReportTable.Ptt.Line1b = _labels(4)
            Case 2
                ReportTable.Ptt.Line1a = _labels(3)
                ReportTable.Ptt.Line1b = _labels(5)
            Case Else
                ReportTable.Ptt.Line1a = ""
                ReportTable.Ptt.Line1b = ""
        End Select
    End Sub

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 12)
    End Sub

End Class
End Namespace
