' Builds a multi-section report for each group of data into a shared sheet and writes progress
' notes to the panel's notes box. PopulateReport runs everything in order: it loads instructions
' and settings, builds the comparison groups, sets up rulers, and resets the document and page
' title. It then loops over the groups, running each flagged section. Finally it reserves the
' section listing, writes the settings report and refreshes the page display. Its state lives in
' the class fields, so group-level flags and buffers carry from one call to the next.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21
    Private TitleEnabled As Integer
    Private _minX As Double
    Private DateValue As Double
    Private _minZ As Double
    Private EmptyText As String
    Private _pageNumber As Integer
    Private _maxX As Double
    Private _maxY As Double
    Private _maxZ As Double
    Private BaseValue As Double
    Private _rowCount As Integer
    Private XCount As Integer
    Private _nodeCount As Integer
    Private _elementTypeCode As Integer
    Private FooterText As String
    Private _loadCaseIndex As Integer
    Private _stressLimit As Double
    Private _difference As Double
    Private _weightFactor As Double
    Private _temperature As Double
    Private _materialName As String
    Private _iterationCount As Integer
    Private _tolerance As Double
    ''' <summary>
    ''' Same value type as _secondaryValue, _minValue and _maxValue.
    ''' </summary>
    Private _currentValue As DataTypes.ValueType
    Private _sectionIndex As Integer
    Private DateFormat As String
    Private ExportNote As String
    Private _firstRow As Integer
    Private _lastRow As Integer
    Private DistanceUnitIndex As Integer
    Private FirstColumnIndex As Integer
    Private ValueColumnIndex As Integer
    Private LabelColumnIndex As Integer
    Private PercentUnitIndex As Integer
    Private _dampingRatio As Double
    Private _euclideanDistances As Double()
    Private _minkowskiDistances As Double()
    Private ReportMode As Integer
    Private RowCount As Integer
    Private _compCount As Integer
    Private _indicatedValues As Double()
    Private _massPerLength As Double
    Private FooterWritten As Integer
    Private PriceFormat As String
    ''' <summary>
    ''' An empty or Nothing message means no problem; PopulateReport tests only its length, so any
    ''' text at all stops the run.
    ''' </summary>
    Private _errorMessage As String
    Private _upperBound As Double
    Private _lowerBound As Double
    ''' <summary>
    ''' Shared output sheet; PopulateReport resets it, sets its page title and passes it to the
    ''' settings report.
    ''' </summary>
    Private Sheet As ReportTypes.HeType
    Private _comments As String
    Private _fileComment As String
    Private _paneIndex As Integer
    Private _labelGrid As String(,)
    Private _valueGrid As Double(,)
    Private _modelName As String
    Private _gridRows As Integer
    Private _secondaryLabelGrid As String(,)
    Private _secondaryValueGrid As Double(,)
    Private _bestCompIndex As Integer
    Private _boxPlotData As BoxPlotRendering.BoxPlotInStructure
    Private _dataSetCount As Integer
    Private _startOffset As Integer
    Private _endOffset As Integer
    Private _windowWidth As Integer
    Private RowIndex As Integer
    Private _valueCapacity As Integer
    Private _valueCount As Integer
    Private _zoomLevel As Integer
    Private ColumnIndex As Integer
    Private LabelIndex As Integer
    Private _rulerOffset As Integer
    Private XIndex As Integer
    Private RowMap As Integer()
    Private CurrentItemId As Integer
    Private _variableInfo As ImportModels.VarInfoType
    Private _maxVarNo As Integer
    Private NumericValues As Double()
    Private _meanValue As Double
    Private _deviation As Double
    Private _partitionCount As Integer
    Private _sectionRowCount As Integer
    Private _pageCapacity As Integer
    Private _selectionStart As Integer
    Private _observationCount As Double
    Private _dpiResolution As Integer
    Private _adjustmentPercent As Double
    Private _priceAdjustment As Double
    Private _plotCount As Integer
    Private RowCount2 As Integer
    Private _colorIndex As Integer
    Private _monthsElapsed As Double
    Private _stepCount As Integer
    Private _cycleCount As Integer
    Private _frameIndex As Integer
    ''' <summary>
    ''' Upper bound of the group loop; when it is zero or negative the loop body never runs.
    ''' </summary>
    Private LabelCount As Integer
    Private _groupIndex As Integer
    Private _sortOrder As Integer
    Private _digitsPrecision As Integer
    Private _tableCompCount As Integer
    Private SecondLabelIndex As Integer
    Private DistanceIndex As Integer
    Private FirstStyleIndex As Integer
    Private ColumnOffset As Integer
    Private _tableRows As Integer
    Private ColumnBase As Integer
    Private DateXSimIndex As Integer
    Private _reportMonth As Integer
    Private RowValues As Object()
    Private RowTexts As Object()
    Private _recordCount As Integer
    Private _minRecord As Integer
    Private _maxRecord As Integer
    Private _lastUpdateStamp As Integer
    Private _authorName As String
    Private _passIndex As Integer
    Private _codeTable As String(,)
    Private _weightTable As Double(,)
    Private _helpText As String
    Private _flagBits As Integer
    Private _noteTable As String(,)
    Private _matrixTable As Double(,)
    ''' <summary>
    ''' Filled by the instruction loader; element 1 becomes the page title and the whole array goes
    ''' to the section listing.
    ''' </summary>
    Private _headerNames As String()
    ''' <summary>
    ''' Filled with the standard ruler set by InitializeRulers.
    ''' </summary>
    Private _rulers As ReportTypes.RulerType()
    Private _timeAdjustmentRate As Double
    Private SubtitleText As String
    Private _maxStress As Double
    Private _countLimit As Integer
    ''' <summary>
    ''' Declared with upper bound 1, so it holds elements 0 and 1.
    ''' </summary>
    Private _sectionList(1) As ReportTypes.SectionListType
    Private IsAlternateLayout As Integer
    Private _timeStep As Integer
    Private _stageIndex As Integer
    Private _unitScale As Integer
    Private HasNote As Integer
    Private _elementSpacing As Integer
    Private _iterationLimit As Integer
    Private _solverMode As Integer
    Private _convergenceCode As Integer
    ''' <summary>
    ''' Starts as True before any method runs.
    ''' </summary>
    Private _isDirty As Boolean = True
    Private _lineIndex As Integer
    Private _columnSpan As Integer
    Private _rowSpan As Integer
    Private _cellIndex As Integer
    Private _segmentCount As Integer
    Private _selectedRow As Integer
    Private TotalValues As Double()
    Private ItemIndexes As Integer()
    Private _originalIndices As Integer()
    Private _loadStepCount As Integer
    Private _appendedIndices As Integer()
    Private _appendedCount As Integer
    Private NoteSuffix As String
    Private _printIndex As Integer
    Private _reportSummaryRows As Integer
    Private _pageRange As Integer
    Private _storageColumn As Integer
    Private _selectionMode As Integer
    Private _gridOriginRow As Integer
    Private _gridOriginColumn As Integer
    Private _weightSum As Double
    Private _lineStyle As Integer
    Private _shearForce As Double
    Private _accumulatedValue As Double
    Private IsBlockStart As Integer
    Private _panelIndex As Integer
    Private _spanIndex As Integer
    Private _cellStyle As Integer
    Private FooterRowEnd As Integer
    Private FooterColumnEnd As Integer
    Private SecondStyleIndex As Integer
    Private ThirdStyleIndex As Integer
    Private FooterLine As String
    Private UseDateColumn As Integer
    Private _columnLabels As String()
    Private _rowLabels As String()
    Private _labelCount As Integer
    Private RecordIndex As Integer
    Private _adjustmentRules As ModelTypes.AttributeInfo()
    Private _primaryComponent As ModelTypes.AttributeInfo
    Private _secondaryValue As DataTypes.ValueType
    Private _tertiaryComponent As ModelTypes.AttributeInfo
    Private _componentCount As Integer
    Private _headComponent As ModelTypes.AttributeInfo
    Private _tailComponent As ModelTypes.AttributeInfo
    Private _minValue As DataTypes.ValueType
    Private _maxValue As DataTypes.ValueType
    Private _leftComponent As ModelTypes.AttributeInfo
    Private _rightComponent As ModelTypes.AttributeInfo
    Private _leftIndex As Integer
    Private _rightIndex As Integer
    Private CurrentRecord As ModelTypes.AttributeInfo
    Private _frontComponents As ModelTypes.AttributeInfo()
    Private _backComponents As ModelTypes.AttributeInfo()
    Private Records As ModelTypes.AttributeInfo()
    Private SummaryRecord As ModelTypes.AttributeInfo
    Private _bottomComponent As ModelTypes.AttributeInfo
    Private _averageValue As DataTypes.ValueType
    Private _valueItems As DataTypes.ValueType()
    ''' <summary>
    ''' Upper bound 3 gives four slots, 0 through 3, as in the two arrays below.
    ''' </summary>
    Private _itemLabels(3) As String
    Private _itemNotes(3) As String
    Private _itemTitles(3) As String
    Private Items As ModelTypes.CompDataType2()
    Private _baseLoad As Double
    Private _valueBuffer As Object()
    ''' <summary>
    ''' Indexed from 1 through LabelCount in the group loop, so its upper bound must reach
    ''' LabelCount.
    ''' </summary>
    Private DataTypes As ModelTypes.CompDataType2()
    Private _indexBuffer As Integer()
    Private _sectionItems As ReportTypes.CellRecord()
    Private _panelForm As FENBEFEN.PanelFrm

    ''' <summary>
    ''' Drives a whole report run. All three arguments are ByRef, but only procIndex is passed on,
    ''' to the instruction loader; cells and panel are kept in fields and are not reassigned here.
    ''' </summary>
    Friend Sub PopulateReport(ByRef procIndex As Integer, ByRef cells As ReportTypes.CellRecord(), ByRef panel As FENBEFEN.PanelFrm)

        ' Both references are kept for the whole run; the notes box of _panelForm receives every
        ' progress line below.
        _sectionItems = cells
        _panelForm = panel


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   INITIALIZE OUTPUT Headings
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        ReportPrinter.InitializeRuler(Sheet.TitleRuler)


        ' The ruler counter starts from zero before the wait cursor and the notes header are
        ' shown.
        ReportSettings.RulerCounter = 0

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   DISPLAY MESSAGES
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ReportSettings.RulerCounter = 0


        '-----Notes Header
        NoteWriter.AppendText(_panelForm.RichTextBox_Notes, ReportSettings.MessageTexts(53))


        ' From here on, any run-time error goes to ErrorHandler; earlier statements are outside
        ' this handler.
        On Error GoTo ErrorHandler

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   GET COMMAND INSTRUCTIONS
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        Call ValueTools.LoadInstructions(procIndex, _headerNames)

        ' Called after the instructions are in _headerNames and before the settings are loaded.
        Call ProgressReporter.DoEvents()


        ' Settings load first, because the comparison groups and the flags tested in the loop
        ' depend on the state they leave.
        Call LoadReportSettings()

        ' A non-empty _errorMessage holds the message to show. Jumping to ShowMessage ends the run
        ' before the document is reset, so the page view is not refreshed on this path.
        If Len(_errorMessage) > 0 Then GoTo ShowMessage
        ' Runs only when settings loading left _errorMessage empty; it is checked again right
        ' after.
        Call BuildComparisonGroups()
        If Len(_errorMessage) > 0 Then GoTo ShowMessage
        ' Rulers are set before the document reset so the tables written in the loop find them
        ' ready.
        Call InitializeRulers()

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Initialize The Plots And Display The Title Section
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        ReportPrinter.ResetDocument(Sheet)

        ' Set after ResetDocument, so each run starts with these page values whatever the reset
        ' left.
        ReportSettings.PageLayout.PageBreakFlag = -1
        ReportSettings.PageLayout.CurrentPage = 0

        ReportPrinter.ResetPageTitle(Sheet.Ptt)
        ' Needs _headerNames to have at least index 1; a shorter array raises an error that
        ' ErrorHandler catches.
        Sheet.Ptt.Title = _headerNames(1)


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Do While For Each Panel (Group) Of Data
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        For LabelIndex = 1 To LabelCount

            ' The two title lines are set at the start of each group, so every page that group
            ' writes carries its own label.
            Sheet.Ptt.Line1a = StringTable.GetString(1288617)
            Sheet.Ptt.Line1b = DataTypes(LabelIndex).Label(0)

            ' The note ends with the group number, for example the fixed text followed by 3 for
            ' the third group.
            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(947803) & LabelIndex)

            ' Runs for every group before any section, whatever the flags below say.
            Call ComputeComparables()

            ' These five sections run only when their flag equals exactly 1; a value of 2 or -1
            ' skips them.
            If _segmentCount = 1 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1288650) & LabelIndex)
                WriteSummary()
            End If

            If _selectedRow = 1 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1288719) & LabelIndex)
                WriteDataRows()
            End If

            If _elementSpacing = 1 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(947923) & LabelIndex)
                BuildComparison()
            End If

            If _solverMode = 1 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(1288790) & LabelIndex)
                WriteAdjustmentRules()
            End If

            If _stageIndex = 1 Then
                NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(947972) & LabelIndex)
                ComputeLayout()
            End If

            ' The last three blocks test the Integer as a Boolean, so any nonzero value, such as
            ' -1 or 2, runs them, and only 0 skips them.
            If _unitScale Then
                ' The counter is zeroed before this pair of calls, so each group starts from zero
                ' instead of from the count the previous group left.
                _stepCount = 0
                Call ShowAdjustmentGrid()
                Call InitializeSectionLayout()
            End If

            If _cellIndex Then
                ' Same reset pattern as above, applied to the frame index before the adjustment
                ' report pair.
                _frameIndex = 0
                Call BuildAdjustmentReport()
                Call ConfigureSecondPage()
            End If

            If _rowSpan Then
                ' Same reset pattern, applied to the cycle count before the sales grid pair.
                _cycleCount = 0
                Call ShowSalesGrid()
                Call ConfigureFirstPage()
            End If

        Next LabelIndex


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   WRITE THE SECTION LISTING
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        Dim tc As Integer
        ' Starts at zero and is passed ByRef to the slot reservation; its value is not read
        ' afterwards.
        tc = 0
        ' Runs once after all groups, with the full _headerNames array and the two-element
        ' _sectionList.
        Call ReportPrinter.ReserveSectionSlots(tc, _countLimit, _sectionList, _headerNames)

        ' The settings report goes to the same sheet after the section listing.
        Call _panelForm.WriteProcSettingsReport(1, Sheet)
' Both normal completion and the error path end here, so the page display is refreshed and the
' cursor restored either way.
ExitHere:
        Call ReportPrinter.RefreshPageDisplay(True)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' The wait cursor is cleared before the fatal-error dialog so the dialog does not show under it.
ErrorHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Call StringSplitter.ShowFatalError()
        ' Resume clears the error state and continues at ExitHere, so the page is still refreshed
        ' after a failure.
        Resume ExitHere
' Reached only from the two _errorMessage checks, before the document was reset; the cursor is
' restored before the message box opens.
ShowMessage:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox(_errorMessage)
    End Sub

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Replaces the contents of _rulers with the standard set, using a fixed argument of 15.
        ReportPrinter.SetStandardRulers(_rulers, 15)
    End Sub

End Class
End Namespace
