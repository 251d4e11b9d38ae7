' Prints a table of skewness and kurtosis normality-test results, one row per pass of a loop over
' samples. WriteReport first calls LoadFactors, which uses the characters of GridLabels(1, 0) to
' choose factors, multiply their sample counts into _sampleCount and mark them in _pageStarts and
' _pageEnds. Each pass then calls ComputePeriodStats, reads the results for _itemIndex, fills the
' shared _rowValues and a parallel color array, and prints the row. _rowsWritten counts lines so
' the header can be repeated at page breaks, and a nonzero Attempt adds a footnote block at the
' end.
Namespace Reporting
Partial Friend NotInheritable Class AnalysisState2

#Region "Output Routines"

    ' Purpose: This routine outputs the results
    Private Sub WriteReport()

        'PURPOSE: This routine outputs the results

        _sheet.FirstSectionTitle = 1
        ' The width is 7 plus _sampleCount, and 13 more when Attempt is nonzero; with _sampleCount
        ' 6 that gives 13, or 26.
        ReportSettings.PageLayout.OutputWidth = 7 + _sampleCount
        If Attempt <> 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 13
        ' The counter starts at _rowsPerPage, so the 7 rows of the header count as used; the reset
        ' after each repeated header does the same.
        _rowsPerPage = 7
        _rowsWritten = _rowsPerPage
        ' Indices 1 to 11 are the table columns, and ColTypeC holds each column's color at the
        ' same index; slot 0 is not used here.
        _rowValues = New Object(11) {}
        Dim ColTypeC(11) As Color
        Dim CoeffTypeC As Color
        WriteResultsHeader()

        ' This call has to come before the loop, because it sets _sampleCount, which bounds the
        ' loop, and the page arrays that AdvanceCounter steps through.
        LoadFactors()

        ' The loop makes _sampleCount + 1 passes, so a _sampleCount of 6 gives 7 rows of work.
        For IterationCount = 1 To _sampleCount + 1
            ComputePeriodStats()
            ColTypeC(1) = Color.Black
            ' Both values come from the column indexed by _itemIndex, so they are read after
            ' ComputePeriodStats has run for this pass.
            CriticalValue = _numerators(_itemIndex) / ColumnIndices(_itemIndex)
            _sampleSize = ColumnIndices(_itemIndex)
            ' Only an exact GridStepValue of 0.05 selects the 95% critical values and the first
            ' pair of verdict strings; any other value uses the 99% values.
            If GridStepValue = 0.05 Then
                ' The verdict text goes into SkewnessVerdict and KurtosisVerdict, which become columns 7 and 8.
                ' A statistic above its critical value is shown in red.
                If NormalityResults(_itemIndex).Skewness > NormalityResults(_itemIndex).Sb1Crit95 Then
                    SkewnessVerdict = StringTable.GetString(1306031)
                    ColTypeC(7) = Color.Red
                Else
                    SkewnessVerdict = StringTable.GetString(1306044)
                    ColTypeC(7) = Color.Black
                End If
                If NormalityResults(_itemIndex).Kurtosis > NormalityResults(_itemIndex).B2crit95 Then
                    KurtosisVerdict = StringTable.GetString(1306031)
                    ColTypeC(8) = Color.Red
                Else
                    KurtosisVerdict = StringTable.GetString(1306044)
                    ColTypeC(8) = Color.Black
                End If
            Else
                If NormalityResults(_itemIndex).Skewness > NormalityResults(_itemIndex).Sb1Crit99 Then
                    SkewnessVerdict = StringTable.GetString(1306057)
                    ColTypeC(7) = Color.Red
                Else
                    SkewnessVerdict = StringTable.GetString(1306068)
                    ColTypeC(7) = Color.Black
                End If
                If NormalityResults(_itemIndex).Kurtosis > NormalityResults(_itemIndex).B2crit99 Then
                    KurtosisVerdict = StringTable.GetString(1306057)
                    ColTypeC(8) = Color.Red
                Else
                    KurtosisVerdict = StringTable.GetString(1306068)
                    ColTypeC(8) = Color.Black
                End If
            End If
            _rowValues(2) = _sampleSize
            ColTypeC(2) = Color.Black
            _rowValues(3) = ValueFormatter.FormatValue(NormalityTests(_itemIndex).Skewness, AppraisalFormat.TestStats)
            ColTypeC(3) = Color.Black
            _rowValues(4) = ValueFormatter.FormatValue(NormalityTests(_itemIndex).Kurtosis, AppraisalFormat.TestStats)
            ColTypeC(4) = Color.Black
            _rowValues(5) = ValueFormatter.FormatValue(NormalityResults(_itemIndex).ProbSkew, AppraisalFormat.PVals)
            ' ColorFor takes the p-value and GridStepValue, so the p-value columns 5, 6 and 9 to
            ' 11 are colored against the same level as the verdicts.
            ColTypeC(5) = ColorFor(NormalityResults(_itemIndex).ProbSkew, GridStepValue)
            _rowValues(6) = ValueFormatter.FormatValue(NormalityResults(_itemIndex).ProbKurt, AppraisalFormat.PVals)
            ColTypeC(6) = ColorFor(NormalityResults(_itemIndex).ProbKurt, GridStepValue)
            _rowValues(7) = SkewnessVerdict
            _rowValues(8) = KurtosisVerdict
            _rowValues(9) = ValueFormatter.FormatValue(NormalityTests(_itemIndex).Sb1Prob, AppraisalFormat.PVals)
            ColTypeC(9) = ColorFor(NormalityTests(_itemIndex).Sb1Prob, GridStepValue)
            _rowValues(10) = ValueFormatter.FormatValue(NormalityTests(_itemIndex).B2prob, AppraisalFormat.PVals)
            ColTypeC(10) = ColorFor(NormalityTests(_itemIndex).B2prob, GridStepValue)
            _rowValues(11) = ValueFormatter.FormatValue(NormalityTests(_itemIndex).OmniProb, AppraisalFormat.PVals)
            ColTypeC(11) = ColorFor(NormalityTests(_itemIndex).OmniProb, GridStepValue)
            ' In detailed mode the first row is set off by a blank line, and that line is counted
            ' toward the page limit.
            If _itemIndex = 0 AndAlso _showDetails Then
                ReportPrinter.WriteBlankLine(_sheet)
                _rowsWritten += 1
            End If
            If _showDetails Then
                ' Each column is passed as its value, the decimal places and its color; column 1
                ' is given 0 decimal places and every other column _decimalPlaces.
                ReportPrinter.WriteColoredValues(_rowValues(1), 0, ColTypeC(1), _rowValues(2), _decimalPlaces, ColTypeC(2), _rowValues(3), _decimalPlaces, ColTypeC(3), _rowValues(4), _decimalPlaces, ColTypeC(4), _rowValues(5), _decimalPlaces, ColTypeC(5), _rowValues(6), _decimalPlaces, ColTypeC(6), _rowValues(7), _decimalPlaces, ColTypeC(7), _rowValues(8), _decimalPlaces, ColTypeC(8), _rowValues(9), _decimalPlaces, ColTypeC(9), _rowValues(10), _decimalPlaces, ColTypeC(10), _rowValues(11), _decimalPlaces, ColTypeC(11), _sheet)
            ElseIf _itemIndex = 0 Then
                'This is just the header
                ReportPrinter.WriteColoredValues(_rowValues(1), 0, ColTypeC(1), _rowValues(2), _decimalPlaces, ColTypeC(2), _rowValues(3), _decimalPlaces, ColTypeC(3), _rowValues(4), _decimalPlaces, ColTypeC(4), _rowValues(5), _decimalPlaces, ColTypeC(5), _rowValues(6), _decimalPlaces, ColTypeC(6), _rowValues(7), _decimalPlaces, ColTypeC(7), _rowValues(8), _decimalPlaces, ColTypeC(8), _rowValues(9), _decimalPlaces, ColTypeC(9), _rowValues(10), _decimalPlaces, ColTypeC(10), _rowValues(11), _decimalPlaces, ColTypeC(11), _sheet)
            End If
            ' This counts only the passes that printed a row, not those where the summary mode
            ' printed nothing.
            If _showDetails OrElse _itemIndex = 0 Then _rowsWritten += 1
            ' A new header is printed once the count passes PageLimit, but only while
            ' IterationCount < _sampleCount, so the last two passes never start a page; with
            ' _sampleCount 6 a break can follow passes 1 to 5 only.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit AndAlso IterationCount < _sampleCount Then
                WriteResultsHeader()
                _rowsWritten = _rowsPerPage
            End If
            ' This advances SampleIndices through the factors, using the bounds LoadFactors put in
            ' _pageStarts and _pageEnds, ready for the next pass.
            TableBuilder.AdvanceCounter(Options.FactorCount, SampleIndices, _pageStarts, _pageEnds)

        Next IterationCount

        If Attempt <> 0 Then
            ' The block below writes one title or blank line, ten text lines, a blank line and a
            ' styled pair, so a count above PageLimit - 13 starts it with a title block instead of
            ' a blank line.
            If _rowsWritten > ReportSettings.PageLayout.PageLimit - 13 Then ReportPrinter.WriteTitleBlock(_sheet) Else ReportPrinter.WriteBlankLine(_sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306079), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306299), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306372), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306600), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306649), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306702), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306757), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306860), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306919), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(1306978), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)
            CoeffTypeC = Color.Black
            ' WriteStyled with black is followed by WriteStyledLine with red, so the two strings
            ' are given different colors.
            ReportPrinter.WriteStyled(StringTable.GetString(1307083), 0, CoeffTypeC, _sheet)
            CoeffTypeC = Color.Red
            ReportPrinter.WriteStyledLine(StringTable.GetString(1307198), 0, CoeffTypeC, _sheet)
        End If
        ReportPrinter.WriteBlankLine(_sheet)
        ReportPrinter.WriteBlankLine(_sheet)
        ' These shared strings are cleared after output; LoadFactors rebuilds XmlTag on the next
        ' run.
        ResultText = ""
        XmlTag = ""
        _footer = ""

    End Sub

#End Region

#Region "Other Routines"


    ' Purpose: Show the output variables that were requested on the Output Variables section of the Control Panel
    Private Sub LoadFactors()

        ' Purpose: Display the cohort values for the output variables on this run of the analysis
        Dim VarNum As Integer
        ' Quota selects row 1 of GridLabels, and each character of GridLabels(1, 0) is the code of
        ' one chosen variable, so the string's length is the number of variables.
        Quota = 1
        'Purpose: Determine the length of the longest output variable name
        Options.OutVarNum = Len(GridLabels(Quota, 0))
        'Purpose:  Initialize the Cohort ID Export, set all constants to zero, and blank Cohort IDs
        For J As Integer = 1 To Options.FactorCount
            ' Every factor is reset to 0 first, so only those named in the label end up marked
            ' with 1 below.
            _pageEnds(J) = 0
            _pageStarts(J) = 0
        Next J
        'Purpose: Obtain the number of cohorts being investigated in this scenario
        _sampleCount = 1
        XmlTag = ""
        ' An empty label skips this loop, leaving _sampleCount at 1 and XmlTag empty.
        For J As Integer = 1 To Options.OutVarNum
            'Purpose: Get the variable number for OutVar(1)
            VarNum = Asc(Mid(GridLabels(Quota, 0), J, 1)) - 64
            'Purpose: Get the variable name
            XmlTag += ColumnWriter.FormatFactor(Factors2(VarNum), Cell, 0)
            ' The separator is added only between names, never after the last one.
            If J < Options.OutVarNum Then XmlTag += StringTable.GetString(37148)
            'Purpose: Set the constants of the Cohort ID Export to one
            _pageEnds(VarNum) = 1
            ' For label "AC" with SampleIndices(1) = 3 and SampleIndices(3) = 2, factors 1 and 3
            ' are marked and _sampleCount becomes 6.
            _pageStarts(VarNum) = 1
            'Purpose: Determine number of cohorts
            _sampleCount *= SampleIndices(VarNum)
        Next J

        ' This runs after the loop, with the same Quota row that the factors were read from.
        TableBuilder.ResolveLabelIndex(Quota, Options.LabelCount, Labels, GridLabels, MissingCount, SourceLabel)

    End Sub

#End Region


End Class
End Namespace
