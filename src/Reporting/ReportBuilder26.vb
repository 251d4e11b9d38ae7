' Reads a procedure's stored option list and builds a multi-part report from it, one block per
' analyzed variable. LoadLayout is the entry point. It copies options by fixed position from the
' CellRecord array into fields, then checks the test design. Next it loops over the variables, and
' helper routines that read and fill the same fields write each variable's tables, rulers and
' picture section into _reportDocument. Validation problems go through _errorMessage to a message
' box. Runtime errors after the error handler is set take the fatal-error path. Both paths restore
' the cursor.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder26


#Region " Declarations "
    Private _currentCell As Object
    ''' <summary>
    ''' _sectionTitles has two slots (0 and 1). _columnLabels is passed to LoadColumnLabels and
    ''' later to the picture-section writer.
    ''' </summary>
    Private _sectionTitles(1) As String, _columnLabels() As String
    Private _distinctCount, _lineSpacing As Integer
    Private _pictureCount As Integer, _sectionStarts() As Integer
    Private _reportDocument As ReportTypes.HeType
    Private _variableInfo As ImportModels.VarInfoType
    Private _selectedValue As Object
    Private _sectionList(1) As ReportTypes.SectionListType
    Private _primaryValue As DataTypes.ValueType, _dataValue As DataTypes.ValueType
    Private _totalRows As Integer, _pageNumber As Integer, _rowCount As Integer
    Private _statistics As ChartModels.ChartData
    ''' <summary>
    ''' Only indices 1 to 6 are assigned below, so slot 0 keeps its default.
    ''' </summary>
    Private _variableRecords(6) As ChartModels.ColumnSetting
    Private _errorMessage As String
    ''' <summary>
    ''' Holds the caller's settings array. Options are read from it by fixed position, up to index
    ''' 50, so a shorter array raises an error that is sent to the fatal-error handler.
    ''' </summary>
    Private _plotSeries() As ReportTypes.CellRecord

    Private _notesPanel As FENBEFEN.PanelFrm
    Private _startColumn As Integer, _headerStyle As Integer, _lowerBound As Integer, _upperBound As Integer
    Private _showSummaryTable As Integer, _showDetailTable As Integer
    Private _showPrimarySections As Integer, _showChartData As Integer
    ''' <summary>
    ''' Three rulers (0 to 2) are filled by InitializeRulers. Slot 0 is reconfigured before each
    ''' picture section.
    ''' </summary>
    Private _rulers(2) As ReportTypes.RulerType
    Private _cellBuffer() As Object
    Private _reportName As String
    Private _numberFormat As String, _percentFormat As String, _decimalFormat As String
    Private _rangeFormat As String, _modeFormat As String, _percentageFormat As String
    Private _sectionCount As Integer
    Private _footerText As String
    Private _significanceLevel As Double, _exactTestLimit As Double
    Private _headerFlag As Integer
    Private _columnJustify As MatrixPrinter.Justification
    Private _columnWidthMode As MatrixPrinter.ColumnWidthMode
    Private _customColumnWidthText As String
    Private _activeTab As Integer
    ''' <summary>
    ''' Only indices 1 to 4 are filled, from settings positions 41 to 44.
    ''' </summary>
    Private _sectionFlags(4) As Integer
#End Region

    Friend Sub LoadLayout(ByRef procedureIndex As Integer, ByRef settings() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)

        ' Runs before the error handler is set, so a failure here leaves the method without the
        ' cursor reset done by the labelled exits.
        ReportSettings.RulerCounter = 0

        ' Every labelled exit (L0 and L2) puts the default cursor back.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        _plotSeries = settings
        _notesPanel = panel

        ' From here, any runtime error jumps to L1. L1 reports it and resumes at L0, which
        ' refreshes the page display and exits.
        On Error GoTo L1

        ValueTools.LoadColumnLabels(procedureIndex, _columnLabels)
        ReportPrinter.InitializeRuler(_reportDocument.TitleRuler)
        InitializeRulers()


        Dim boundText As String

        _pictureCount = 0
        ReportSettings.PageLayout.CurrentPage = 0

        _rowCount = CellWriter.GetCount()


        _reportName = ""

        'Design Type of T-Test
        _statistics.Mode = _plotSeries(1).ParagraphValues(0)

        ' The variable loop below runs _lineSpacing times, so a value of 0 skips straight to the
        ' settings report.
        SpecParser.ParseIndexList(1, _plotSeries(2).ParagraphValues(0), ReportSettings.SheetColumnCount, _lineSpacing, _sectionStarts, False, "")

        'Subtype of T-test
        _statistics.SubType = _plotSeries(3).ParagraphValues(0)
        ' Only the superiority subtype uses different strings for the first and second suffix, and
        ' only it reads a margin. Other subtypes leave Margin as it was.
        Select Case _statistics.SubType
            Case ChartModels.LayoutKind.OneSided
                _statistics.Suffix = StringTable.GetString(204463)   ' one-sided {0}
                _statistics.SecondSuffix = StringTable.GetString(204463)   ' one-sided {0}
            Case ChartModels.LayoutKind.Equivalence
                _statistics.Suffix = StringTable.GetString(11433)  ' equivalence {0}
                _statistics.SecondSuffix = StringTable.GetString(11433)  ' equivalence {0}
            Case ChartModels.LayoutKind.NonInferiority
                _statistics.Suffix = StringTable.GetString(912704)   'noninferiority 
                _statistics.SecondSuffix = StringTable.GetString(912704)   'noninferiority 
            Case ChartModels.LayoutKind.Superiority
                _statistics.Suffix = StringTable.GetString(1283719) 'superiority {0}
                _statistics.SecondSuffix = StringTable.GetString(1283738) 'superiority {0}
                If _statistics.Mode = ChartModels.ScaleMode.Full Then
                    boundText = _plotSeries(4).ParagraphValues(0)
                    ' Both tests run, because Or does not short-circuit. A blank or non-numeric
                    ' bound sets the error text and jumps to L2, so no variable is processed and
                    ' no settings report is written.
                    If Trim(boundText) = "" Or Not IsNumeric(boundText) Then
                        _errorMessage = StringTable.GetString(1283775)  'The noninferiority or equivalence boundary -m0 is missing.
                        GoTo L2
                    Else
                        _statistics.Margin = MathHelper.ReadDouble(boundText)
                    End If
                End If
        End Select


        'Alternative Hypothesis
        _statistics.FirstAlternative = _plotSeries(5).ParagraphValues(0) ' first alternative
        _statistics.SecondAlternative = _plotSeries(6).ParagraphValues(0) ' second alternative
        _showSummaryTable = _plotSeries(8).ParagraphValues(0) 'Show observed Power
        _showDetailTable = _plotSeries(9).ParagraphValues(0) 'Plot Power Curve
        _showPrimarySections = _plotSeries(10).ParagraphValues(0) 'Calculate confidence interval
        ' Settings positions 41 to 44 map to flags 1 to 4, keeping the same offset of 40.
        For flagIndex As Integer = 1 To 4    'Shared X-Y Items
            _sectionFlags(flagIndex) = _plotSeries(flagIndex + 40).ParagraphValues(0)
        Next

        ' the Additional Data Requested Check-boxes
        If _statistics.Mode = ChartModels.ScaleMode.Full Or _statistics.Mode = ChartModels.ScaleMode.Body Then
            ' The Full and Body modes read record 1, and only Full reads records 4 to 6. In other
            ' modes those records keep whatever they held from an earlier call, because these are
            ' fields.
            _variableRecords(1).Selected = _plotSeries(11).ParagraphValues(0)      '--- second jump is Equivalence or Non-Inferiority
        End If
        _variableRecords(2).Selected = _plotSeries(12).ParagraphValues(0)      '--- second jump is superiority 
        _variableRecords(3).Selected = _plotSeries(13).ParagraphValues(0)      '--- second jump is Sample Statistics
        If _statistics.Mode = ChartModels.ScaleMode.Full Then
            _variableRecords(4).Selected = _plotSeries(14).ParagraphValues(0)      '--- second jump Type of Interval
            _variableRecords(5).Selected = _plotSeries(15).ParagraphValues(0)      '--- second jump Type of Values
            _variableRecords(6).Selected = _plotSeries(16).ParagraphValues(0)      '--- second jump is alpha
        End If

        _significanceLevel = MathHelper.ReadDouble(_plotSeries(17).ParagraphValues(0))
        ' Values outside the open range 0 to 1 fall back to 0.05. For example, 0 or 1.5 becomes
        ' 0.05, while 0.01 is kept.
        _significanceLevel = IIf(_significanceLevel <= 0 Or _significanceLevel >= 1, 0.05, _significanceLevel)
        _exactTestLimit = MathHelper.ReadDouble(_plotSeries(18).ParagraphValues(0)) 'Delta0 info must be loaded
        ' Zero or negative limits become 5000. For example, -3 becomes 5000, and 200 stays 200.
        _exactTestLimit = IIf(_exactTestLimit <= 0, 5000, _exactTestLimit)

        'Ruler Vars (Posn 19-30)
        _startColumn = _plotSeries(19).ParagraphValues(0)                                    ' caption font
        _headerStyle = _plotSeries(20).ParagraphValues(0)                                    ' numbers/symbols font
        _columnJustify = _plotSeries(45).ParagraphValues(0)
        _columnWidthMode = _plotSeries(46).ParagraphValues(0)
        _customColumnWidthText = _plotSeries(48).ParagraphValues(0)
        _headerFlag = _plotSeries(49).ParagraphValues(0)
        _activeTab = _plotSeries(50).ParagraphValues(0)



        'Titles
        _numberFormat = ValueFormatter.GetFormat(_plotSeries(21).ParagraphValues(0), _sectionCount)    '25 Char main title
        _percentFormat = ValueFormatter.GetFormat(_plotSeries(22).ParagraphValues(0), _sectionCount)    '25 Char x-axis
        _decimalFormat = ValueFormatter.GetFormat(_plotSeries(23).ParagraphValues(0), _sectionCount)    '25 Char y-axis
        _rangeFormat = ValueFormatter.GetFormat(_plotSeries(24).ParagraphValues(0), _sectionCount)    '25 Char second y-axis
        _modeFormat = ValueFormatter.GetFormat(_plotSeries(25).ParagraphValues(0), _sectionCount)    '25 Char x-axis2
        _percentageFormat = ValueFormatter.GetFormat(_plotSeries(26).ParagraphValues(0), _sectionCount)    '25 Char z-axis


        _showChartData = _plotSeries(30).ParagraphValues(0) ' Ruler above?

        ' These are fixed at 31 and 32 on every call rather than read from the settings array.
        _lowerBound = 31 ' posn column of number of samples radio buttons
        _upperBound = 32 ' posn column of distribution radio buttons


        _sectionCount = 2

        'Var. Precision Info
        ReportPrinter.ResetDocument(_reportDocument)

        'Init. data set vars.
        ProgressReporter.DoEvents()

        ' The error text is checked after analysis, after the node tables, and after the chart
        ' data. Each check can end the whole run at L2, so variables already written stay in the
        ' document.
        For variableIndex As Integer = 1 To _lineSpacing

            AnalyzeVariable(variableIndex)

            If _errorMessage <> "" Then GoTo L2

            FillNodeTables()
            If _errorMessage <> "" Then GoTo L2

            'Put column labels into table structure
            _reportDocument.Ptt.Title = StringTable.GetString(348494)  'Probability Info
            ' The design line is added only when exactly one variable is reported.
            If _lineSpacing = 1 Then
                _reportDocument.Ptt.Line1a = StringTable.GetString(340341)
                _reportDocument.Ptt.Line1b = _statistics.DesignText
            End If

            If _showSummaryTable Then
                BuildSummaryTable() ' Observed and Required Power
            End If

            ' Reset for each variable, so the ruler block below runs only if BuildChartData raised
            ' _pictureCount for this variable.
            _pictureCount = 0
            'Auxiliary Statistics
            If _showChartData Then
                BuildChartData()
            End If

            If _errorMessage <> "" Then GoTo L2

            'Put row labels into table structure
            If _pictureCount > 0 Then
                ' Slot 0 becomes a single-tab-stop ruler and is made the title ruler before the
                ' picture section is written. This replaces the title ruler set up at the start
                ' for the rest of the run.
                ReportPrinter.SetRulerSingleTabStop(_rulers(0), 2, 0.5, 4, 0, 0)
                _reportDocument.TitleRuler = _rulers(0)
                _reportDocument.PictureSizeFlag = 12
                _reportDocument.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_pictureCount, StringTable.GetString(727269) & _reportName, 2, 1, 1, _sectionTitles, _distinctCount, _columnLabels, _rulers, _sectionList, _reportDocument)
                ' Reserves section slots for the _distinctCount entries after the section is
                ' written, then a blank line separates it from the following tables.
                ReportPrinter.ReserveSectionSlots(0, _distinctCount, _sectionList, _columnLabels)
                ReportPrinter.WriteBlankLine(_reportDocument)
            End If

            If _showDetailTable Then
                BuildDetailTable() 'Power Plots
            End If

            ' Renders the sections from Title through value 6 in enum order, for every variable,
            ' whatever the show flags are.
            For section As CountingHelpers.ColumnIndex = CountingHelpers.ColumnIndex.Title To CType(6, CountingHelpers.ColumnIndex)
                RenderSection(section)
            Next

            If _showPrimarySections Then
                BuildPrimarySections() 'Confidence intervals
                ' The secondary sections need both the primary-section option and Full mode.
                If _statistics.Mode = ChartModels.ScaleMode.Full Then
                    BuildSecondarySections()
                End If
            End If

        Next variableIndex

        ' Reached only when every variable finishes without a validation error. The settings
        ' report is written once, after all variable blocks.
        _notesPanel.WriteProcSettingsReport(1, _reportDocument)

L0:
        ReportPrinter.RefreshPageDisplay(True)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

L1:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StringSplitter.ShowFatalError()
        ' Resume clears the error state and continues at L0, so the page display is still
        ' refreshed after a fatal error.
        Resume L0

L2:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' Unlike L0, this path does not refresh the page display. The method ends after the
        ' message box closes.
        System.Windows.Forms.MessageBox.Show(_errorMessage, StringTable.GetString(559147), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand)
    End Sub



    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub InitializeRulers()
        ' Called once per LoadLayout, after the title ruler is initialized and before the loop
        ' reads _rulers(0).
        ReportPrinter.SetStandardRulers(_rulers, 9)
    End Sub

End Class
End Namespace
