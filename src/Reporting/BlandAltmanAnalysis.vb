' Reads a Bland-Altman analysis request from a numbered array of cell records, checks which data
' columns were chosen, and runs the matching computation and report writer. LoadAnalysis picks one
' of three data layouts from a settings value, parses the column lists for that layout, and stops
' with a message box when a list has the wrong number of columns. It then copies confidence,
' multiplier and chart-frame settings into the shared _analysis structure and the class fields.
' The class's computing and report-writing methods read that state afterwards. Layouts 1 and 2 use
' Compute followed by FillReport, and layout 3 uses ComputeAgreement followed by
' WriteReportSections. Section slots are then reserved and the settings report is written.
Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis

    ''' <summary>
    ''' Re-dimensioned in LoadAnalysis to _analysis.NumRows, so it has NumRows + 1 elements, indexed
    ''' from 0 to NumRows.
    ''' </summary>
    Private _subjects() As BlandAltman.BlandSubjectType
    Private _analysis As BlandAltman.BlandAltmanType
    Private _subjectCount As Integer
    Private _differences() As Double
    Private _precision As Integer
    Private _locationFormat As String
    Private _xAxisLabel As String
    Private _spreadFormat As String
    Private _unitLabel As String
    Private _footnote As String
    Private _panel As FENBEFEN.PanelFrm
    Private _lowerLimit As Double
    Private _sampleIndices() As Integer
    Private _sampleNames() As String
    Private _reportPath As String
    Private _heMode As ReportTypes.HeType
    Private _dataFile As String
    Private _rowCount As Integer
    Private _columnCount As Integer
    Private _meanValues() As Double
    Private _upperLimits() As Double
    Private _lowerLimits() As Double
    Private _repeatCount As Integer
    Private _normTestA As Grid.NormTestType
    Private _normTestB As Grid.NormTestType
    Private _normTestC As Grid.NormTestType
    Private _sectionCount As Integer = 0
    Private _measurementItems() As ReportTypes.CellRecord
    Private _rawCells() As Object
    Private _exportPath As String
    Private _selectedIndex As Integer
    Private _labels() As String
    Private _legends() As String
    Private _pageIndex As Integer
    Private _ruler As ReportTypes.RulerType
    Private _rulers() As ReportTypes.RulerType
    Private _rulerCount As Integer
    Private _sections() As ReportTypes.SectionListType
    Private _frameWidth As Integer
    Private _frameHeight As Integer
    Private _showBias As Integer
    Private _showPrecision As Integer
    Private _marginRight As Integer
    Private _marginBottom As Integer
    Private _gridSpacing As Integer
    Private _tickLength As Integer
    Private _chartTitle As String
    Private _scatterMaker As ReportTypes.ScatPlotMakeType
    Private _scatterX() As Double
    Private _scatterY() As Double
    Private _fitValues() As Double
    Private _highlightIndices() As Integer
    Private _scaleFactor As Double
    Private _scatterPoints() As BootSettings.ChartSeries
    Private _pointRadius As Double
    Private _xValue As DataTypes.ValueType
    Private _maxValue As DataTypes.ValueType
    Private _yValue As DataTypes.ValueType
    Private _subjectValue As DataTypes.ValueType
    Private _variableLabels As Integer
    Private _xVarNumbers() As Integer
    Private _yVarNumbers() As Integer
    Private _cachedResult As Object
    Private _tempState As Object
    Private _dpi As Integer
    Private _alpha As Double
    Private _residuals() As Double
    Private _tableCells() As Object
    Private _percentiles() As Double
    Private _bufferedRows() As Object
    Private _pendingValue As Object
    Private _valueRanges() As DataTypes.ValueType
    Private _tolerance As Double
    Private _lastSelection As Object
    Private _defaultRanges() As DataTypes.ValueType


    ''' <summary>
    ''' Settings are read from items by fixed positions, so items must hold at least 64 records.
    ''' procedureNumber selects the legend texts. items and panel are stored as references for the
    ''' other methods to use.
    ''' </summary>
    Friend Sub LoadAnalysis(ByRef procedureNumber As Integer, ByRef items() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        Dim subjectVarCount As Integer
        Dim drawReport As Boolean

        _measurementItems = items
        _panel = panel

        ReportPrinter.InitializeRuler(_heMode.TitleRuler)

        ' These arrays are allocated before On Error is set, so a failure here goes to the caller
        ' and not to ErrorHandler.
        _sampleNames = New String(1) {}
        _sections = New ReportTypes.SectionListType(1) {}
        _scatterPoints = New BootSettings.ChartSeries(0) {}
        _analysis.WmfName = New String(4) {}
        _analysis.WmfName1 = New String(4) {}
        ' From here on, a run-time error jumps to ErrorHandler, which shows a fatal-error message
        ' and resumes at ContErr1.
        On Error GoTo ErrorHandler
        Cursor.Current = Cursors.WaitCursor
        ReportSettings.RulerCounter = 0
        ' Seeds RandomSource with a fixed 0, so every run starts from the same seed.
        Dim seedValue As Single = 0.0!
        RandomSource.Seed(seedValue)
        InitializeColumnRulers()
        ValueTools.FillLabels(procedureNumber, _legends)

        'update variables, etc.
        _locationFormat = ValueFormatter.GetFormat(_measurementItems(7).ParagraphValues(0), _precision)
        ' Records 7, 9, 10 and 8 each give a format string through GetFormat, combined with the
        ' current _precision.
        _xAxisLabel = ValueFormatter.GetFormat(_measurementItems(9).ParagraphValues(0), _precision)
        _unitLabel = ValueFormatter.GetFormat(_measurementItems(10).ParagraphValues(0), _precision)
        _spreadFormat = ValueFormatter.GetFormat(_measurementItems(8).ParagraphValues(0), _precision)

        ' Both lists are reset to one element so the parses below fill them fresh and do not keep
        ' indices from an earlier call.
        ReDim _xVarNumbers(0)
        ReDim _yVarNumbers(0)
        ' Record 14 chooses the layout: 0 means one X column and one Y column, 1 means two
        ' measurements per subject, and 2 means repeated measures with a subject column. Values
        ' outside 0 to 2 match no case.
        _rowCount = CType(_measurementItems(14).ParagraphValues(0), Integer)
        Select Case _rowCount

            Case 0       'two independent variables
                ' ParseIndexList returns the number of columns found through its ByRef count
                ' argument and the column indices through the array argument. It checks them
                ' against the sheet's column count.
                SpecParser.ParseIndexList(1, _measurementItems(16).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars1, _xVarNumbers, False, "")
                SpecParser.ParseIndexList(1, _measurementItems(17).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars2, _yVarNumbers, False, "")
                ' Exactly one column is allowed on each side. The first failed check sets the
                ' footnote and leaves through ERR2.
                If _analysis.NumVars1 = 0 Then
                    _footnote = StringTable.GetString(912739)
                    GoTo ERR2
                End If
                If _analysis.NumVars1 > 1 Then
                    _footnote = StringTable.GetString(912838)
                    GoTo ERR2
                End If
                If _analysis.NumVars2 = 0 Then
                    _footnote = StringTable.GetString(912927)
                    GoTo ERR2
                End If
                If _analysis.NumVars2 > 1 Then
                    _footnote = StringTable.GetString(913026)
                    GoTo ERR2
                End If
                ' Layout 1 sets the mean-difference type to 0 and the LoA confidence-interval type
                ' to 1, with no user setting.
                _analysis.Layout = 1
                _analysis.MeanDiffType = 0
                _analysis.LoaCiType = 1

            Case 1        'two measurements per subject
                ' This layout reads records 2 and 3. It only rejects empty lists, so either side
                ' may name several columns.
                SpecParser.ParseIndexList(1, _measurementItems(2).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars1, _xVarNumbers, False, "")
                SpecParser.ParseIndexList(1, _measurementItems(3).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars2, _yVarNumbers, False, "")
                If _analysis.NumVars1 = 0 Then
                    _footnote = StringTable.GetString(912739)
                    GoTo ERR2
                End If
                If _analysis.NumVars2 = 0 Then
                    _footnote = StringTable.GetString(912927)
                    GoTo ERR2
                End If
                _analysis.Layout = 2
                _analysis.MeanDiffType = 0
                ' Here the LoA confidence-interval type comes from record 31 and is not fixed.
                _analysis.LoaCiType = CType(_measurementItems(31).ParagraphValues(0), Integer)

            Case 2        'Repeated Meausures
                subjectVarCount = 0
                ' The subject column goes into _highlightIndices. subjectVarCount is reset first,
                ' so only this parse sets its value.
                SpecParser.ParseIndexList(1, _measurementItems(18).ParagraphValues(0), ReportSettings.SheetColumnCount, subjectVarCount, _highlightIndices, False, "")
                SpecParser.ParseIndexList(1, _measurementItems(26).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars1, _xVarNumbers, False, "")
                SpecParser.ParseIndexList(1, _measurementItems(27).ParagraphValues(0), ReportSettings.SheetColumnCount, _analysis.NumVars2, _yVarNumbers, False, "")
                ' All three lists are parsed before any check runs, and the subject column is
                ' checked first.
                If subjectVarCount = 0 Then
                    _footnote = StringTable.GetString(913115)
                    GoTo ERR2
                End If
                If subjectVarCount > 1 Then
                    _footnote = StringTable.GetString(913212)
                    GoTo ERR2
                End If
                If _analysis.NumVars1 = 0 Then
                    _footnote = StringTable.GetString(912739)
                    GoTo ERR2
                End If
                If _analysis.NumVars1 > 1 Then
                    _footnote = StringTable.GetString(912838)
                    GoTo ERR2
                End If
                If _analysis.NumVars2 = 0 Then
                    _footnote = StringTable.GetString(912927)
                    GoTo ERR2
                End If
                If _analysis.NumVars2 > 1 Then
                    _footnote = StringTable.GetString(913026)
                    GoTo ERR2
                End If
                _analysis.Layout = 3
                ' Only the repeated-measures layout takes the mean-difference type from a setting,
                ' record 30.
                _analysis.MeanDiffType = CType(_measurementItems(30).ParagraphValues(0), Integer)
                _analysis.LoaCiType = CType(_measurementItems(31).ParagraphValues(0), Integer)

        End Select

        _variableLabels = CType(_measurementItems(4).ParagraphValues(0), Integer)
        ' Record 53 holds the confidence level as a percentage, which is turned into CIAlpha
        ' below.
        _analysis.CILevel = MathHelper.ReadDouble(_measurementItems(53).ParagraphValues(0))
        ' The same record 51 value is used as the agreement limit multiplier and as the z
        ' multiplier for D, X and Y.
        _analysis.Agr.LmtMultiplier = MathHelper.ReadDouble(_measurementItems(51).ParagraphValues(0))
        _analysis.D.ZMult = MathHelper.ReadDouble(_measurementItems(51).ParagraphValues(0))
        _analysis.X.ZMult = MathHelper.ReadDouble(_measurementItems(51).ParagraphValues(0))
        _analysis.Y.ZMult = MathHelper.ReadDouble(_measurementItems(51).ParagraphValues(0))
        _analysis.AlphaAssumptions = MathHelper.ReadDouble(_measurementItems(41).ParagraphValues(0))
        _marginBottom = CType(_measurementItems(63).ParagraphValues(0), Integer)
        _gridSpacing = CType(_measurementItems(64).ParagraphValues(0), Integer)
        _frameHeight = CType(_measurementItems(12).ParagraphValues(0), Integer)
        _tickLength = CType(_measurementItems(65).ParagraphValues(0), Integer)
        _showPrecision = CType(_measurementItems(21).ParagraphValues(0), Integer)
        _showBias = CType(_measurementItems(22).ParagraphValues(0), Integer)
        _marginRight = CType(_measurementItems(23).ParagraphValues(0), Integer)
        _frameWidth = CType(_measurementItems(40).ParagraphValues(0), Integer)

        ' The row count read here later sets the size of _subjects.
        _analysis.NumRows = CellWriter.GetCount()

        _precision = 2
        If _precision = 1 Then
            _precision = 0
        Else
            _precision = 2
        End If

        ' Record 41 also gave AlphaAssumptions above, so the two alphas are always equal.
        _analysis.Alpha = MathHelper.ReadDouble(_measurementItems(41).ParagraphValues(0))
        ' Example: a CILevel of 95 gives a CIAlpha of 1 − 95/100 = 0.05.
        _analysis.CIAlpha = 1 - (_analysis.CILevel) / 100

        ' The quantile is taken at CIAlpha / 2, splitting alpha across two tails; for 0.05 that is
        ' 0.025. Abs makes the multiplier positive whatever the sign of the quantile, and X and Y
        ' reuse the value.
        _analysis.D.ZCIAlpha = System.Math.Abs(NormalDistribution.ComputeNormalQuantile(_analysis.CIAlpha / 2))
        _analysis.X.ZCIAlpha = _analysis.D.ZCIAlpha
        _analysis.Y.ZCIAlpha = _analysis.D.ZCIAlpha


        _analysis.Agr.CIAlpha = _analysis.CIAlpha
        ' The confidence level is formatted as text for later report labels.
        _analysis.CLAlphaStr = Format(_analysis.CILevel, StringTable.GetString(118566))
        NoteWriter.AppendText(_panel.RichTextBox_Notes, ReportSettings.MessageTexts(65))
        ReportPrinter.ResetDocument(_heMode)
        ' Lets the UI handle pending messages so the note just appended can show before the
        ' computation starts.
        ProgressReporter.DoEvents()

        ' Counters are cleared before computing, so a second call does not build on the previous
        ' results.
        _rulerCount = 0
        _analysis.Corr = ReportSettings.CorrelationInfo
        NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(913299))
        ReDim _subjects(_analysis.NumRows)
        _repeatCount = 0
        _analysis.NumSubjects = 0
        _analysis.NumMeasurements = 0

        _heMode.Ptt.Title = StringTable.GetString(825985)
        ' Layout comes from the select case above. Layouts 1 and 2 share one compute and report
        ' pair, and layout 3 uses the agreement computation.
        Select Case _analysis.Layout

            Case 1
                Compute() 'paired tests t-test, LOA
                FillReport() 'Bland-Altman Chart

            Case 2
                Compute() 'paired tests t-test, LOA
                FillReport() 'Bland-Altman Chart

            Case 3
                ComputeAgreement() 'R-mean
                WriteReportSections() 'Bland-Altman Chart

        End Select
        drawReport = False                      'Draw Report
        ' drawReport is False, and the ruler count, section list and legends built by the report
        ' methods are passed on.
        ReportPrinter.ReserveSectionSlots(drawReport, _rulerCount, _sections, _legends)
        _panel.WriteProcSettingsReport(1, _heMode)
' Normal flow reaches this label, and so does the Resume in ErrorHandler, so the page display is
' refreshed and the cursor restored in both cases.
ContErr1:
        ReportPrinter.RefreshPageDisplay(True)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        Resume ContErr1
' Validation failures end here. The cursor is restored and the footnote text is shown, but no
' section slots, settings report or page refresh follow.
ERR2:
        Cursor.Current = Cursors.Default
        MsgBox(_footnote)
    End Sub

End Class
End Namespace
