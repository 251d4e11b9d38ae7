' Writes an ANOVA table into _reportSection through ReportPrinter: a heading block, one row for
' each index from 1 to GroupCount - 1, then an error row and a total row. Each group row divides
' _standardDeviations(i) by _frequencies(i) to get a mean square. When
' TableBuilder.ResolveLabelIndex names a comparison row, that mean square is tested with an F
' ratio against that row or against the error term. Probabilities and power come from
' NormalDistribution, text comes from StringTable, and numbers are formatted by ValueFormatter.
' The method reads class fields filled elsewhere and overwrites shared fields such as
' _sectionIndex, _rowValues and the computed ratios.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder20

    Private Sub BuildSampleTablePage()


        ' Begin Title stuff

        Dim i As Integer
        Dim d As Integer

        Dim ra As Double
        Dim rb As Double

        Dim f As String

        ReportSettings.PageLayout.OutputWidth = 7 + _data.GroupCount
        ' _sectionIndex restarts at zero so the heading block is written only on the first pass of
        ' the loop below.
        _sectionIndex = 0

        'Print Factor ANOVA Table
        _reportSection.FirstSectionTitle = 1

        ' With no groups beyond the first, the loop body never runs, so no heading is written and
        ' only the error and total rows appear.
        For i = 1 To _data.GroupCount - 1
            _sectionIndex = _sectionIndex + 1
            If _sectionIndex = 1 Then  'This factor Title
                _reportSection.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_reportSection)
                ReportPrinter.SetRulerSevenTabStops(_rulers(6), 8, 0.5, 2.2, 3.3, 4.4, 5.2, 6, 6.8, 7.6, 0, 1, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_rulers(6), _reportSection)
                ' Formatting is switched with the arguments 1, 1 for the heading rows and set back
                ' to 0, 0 before the data rows, so the order of these calls matters.
                ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
                ReportPrinter.WriteSection(StringTable.GetString(894780), StringTable.GetString(718396), 0, _reportSection)

                ' The last two heading cells share this label built around the alpha level.
                f = StringTable.GetString(892824) + _alphaText + StringTable.GetString(36888)
                ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(894855), 0, StringTable.GetString(556896), 0, _
                        StringTable.GetString(894855), 0, StringTable.GetString(553478), 0, StringTable.GetString(800326), 0, StringTable.GetString(553478), 0, _reportSection)
                ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(894855), 0, StringTable.GetString(556896), 0, _
                        StringTable.GetString(894855), 0, StringTable.GetString(553478), 0, StringTable.GetString(894870), 0, StringTable.GetString(553478), 0, _reportSection)
                ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(894883), 0, StringTable.GetString(894898), 0, _
                        StringTable.GetString(894855), 0, StringTable.GetString(892861), 0, StringTable.GetString(894911), 0, StringTable.GetString(797452), 0, _reportSection)
                ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(799939), 0, StringTable.GetString(800021), 0, _
                        StringTable.GetString(799438), 0, StringTable.GetString(799963), 0, f, 0, f, 0, _reportSection)
                ReportPrinter.ApplyTabStops(_rulers(6), _reportSection)
                ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
            End If

            'End Title Stuff

            ReDim _rowValues(8)
            _lineBuffer = StringTable.GetString(2626)

            ' d is both the divisor for the mean square and the numerator degrees of freedom
            ' passed to the F routines.
            d = _frequencies(i)

            If _showFactorNames = 1 Then
                _lineBuffer = StringTable.GetString(894924) + _
                    ColumnWriter.FormatFactor(_factorLevels(1), _factorIndex, 0) + _
                StringTable.GetString(36888)
            Else
                _lineBuffer = StringTable.GetString(808791)
            End If
            _rowValues(1) = _lineBuffer
            _rowValues(2) = d
            _rowValues(3) = ValueFormatter.FormatValue(_standardDeviations(i), _numberFormats.SD)
            If d > 0 Then 'ANova MSE
                ' For example, a value of 12 with d = 3 gives a mean square of 4.
                _observedRatio = (_standardDeviations(i) / d)
                _rowValues(4) = ValueFormatter.FormatValue(_observedRatio, _numberFormats.SD)
                ' This call sets _groupIndex and _currentLabel, and _groupIndex selects the
                ' denominator row; zero means no F test for this row.
                TableBuilder.ResolveLabelIndex(i, _data.GroupCount, _
                    _categoryNames, _tableCells, _groupIndex, _currentLabel)

                If _groupIndex > 0 Then
                    ' A _groupIndex equal to GroupCount means the error term is used: its mean
                    ' square _previousValue with ErrorDf. A zero ErrorDf forces the denominator to
                    ' zero and skips the test.
                    If _groupIndex = _data.GroupCount Then
                        _pooledSigma = _previousValue
                        ra = _data.ErrorDf
                        If ra = 0 Then _pooledSigma = 0
                    Else
                        ' Otherwise the denominator is the mean square of row _groupIndex, and
                        ' that row's count becomes the denominator degrees of freedom.
                        ra = _frequencies(_groupIndex)
                        If ra > 0 Then
                            _pooledSigma = _standardDeviations(_groupIndex) / _frequencies(_groupIndex)
                        Else
                            _pooledSigma = 0
                        End If
                    End If
                    ' Only a positive denominator produces F, probability, significance and power;
                    ' otherwise columns 5 to 8 stay empty.
                    If _pooledSigma > 0 Then      'Anova F Test
                        ' Continuing the example, a mean square of 4 against a denominator of 2
                        ' gives F = 2, tested with 3 and ra degrees of freedom.
                        _ratioValue = _observedRatio / _pooledSigma
                        rb = d
                        _probabilityValue = NormalDistribution.FProbability(_ratioValue, rb, ra)
                        ' The returned value is replaced by its complement when F is positive. An
                        ' F of zero is given a probability of 1.
                        If _ratioValue > 0 Then
                            _probabilityValue = 1 - _probabilityValue
                        Else
                            _probabilityValue = 1
                        End If
                        _rowValues(5) = ValueFormatter.FormatValue(_ratioValue, _numberFormats.TS)
                        _rowValues(6) = ValueFormatter.FormatValue(_probabilityValue, _numberFormats.Prob)
                        ' The significance label depends on the threshold; for example, p = 0.03
                        ' with a threshold of 0.05 takes the first string.
                        If _probabilityValue < _probThreshold Then
                            _rowValues(7) = StringTable.GetString(199614)
                        Else
                            _rowValues(7) = StringTable.GetString(199621)
                        End If
                        If ReportSettings.ShowPower <> 0 Then

                            _rowValues(8) = ValueFormatter.FormatValue(NormalDistribution.FPower(_ratioValue, rb, ra, _
                            _data.TotalCount, _probThreshold), _numberFormats.Prob)
                        End If
                    End If
                End If
            End If

            ' A label longer than 15 characters goes on its own line, and the numeric row follows
            ' with a fixed string in the first cell.
            If CStr(_rowValues(1)).Length > 15 Then
                ReportPrinter.WriteCells(_rowValues(1), 0, _reportSection)
                ReportPrinter.WriteRow(StringTable.GetString(36037), 0, _rowValues(2), 0, _rowValues(3), _defaultAlign, _rowValues(4), _defaultAlign, _
                    _rowValues(5), _defaultAlign, _rowValues(6), _defaultAlign, _rowValues(7), 0, _rowValues(8), _defaultAlign, _reportSection)
            Else
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _defaultAlign, _rowValues(4), _defaultAlign, _
                    _rowValues(5), _defaultAlign, _rowValues(6), _defaultAlign, _rowValues(7), 0, _rowValues(8), _defaultAlign, _reportSection)
            End If
        Next

        ' The error row has only four cells; its mean square is left blank when ErrorDf is zero,
        ' matching the test that skips division by it.
        ReDim _rowValues(4)
        _rowValues(1) = StringTable.GetString(894943)
        _rowValues(2) = _data.ErrorDf
        _rowValues(3) = ValueFormatter.FormatValue(_sumOfSquares(0), _numberFormats.SD)
        If _data.ErrorDf > 0 Then
            _rowValues(4) = ValueFormatter.FormatValue(_previousValue, _numberFormats.SD)
        End If
        ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), _defaultAlign, _rowValues(4), _defaultAlign, _reportSection)


        ReDim _rowValues(3)
        _rowValues(1) = StringTable.GetString(894972)
        ' Total degrees of freedom are one less than the count, so 20 observations give 19.
        _rowValues(2) = _data.TotalCount - 1
        _rowValues(3) = ValueFormatter.FormatValue(_totalsByGroup(0), _numberFormats.SD)
        ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), _defaultAlign, _rowValues(3), _defaultAlign, _reportSection)
        ' A final row reports the full count before two blank lines end the section.
        ReportPrinter.WriteCells(StringTable.GetString(553682), 0, _data.TotalCount, _defaultAlign, _reportSection)
        ReportPrinter.WriteBlankLine(_reportSection)
        ReportPrinter.WriteBlankLine(_reportSection)
    End Sub

End Class
End Namespace
