' Writes the regression report by filling the page title lines from the analysis, then printing
' each section whose option flag is set, then up to three observation-row tables, and finally a
' picture section when any sections were registered. BuildReportHeader drives the flow and sets
' the shared _variantMode field just before each WriteObservationRows call, so the mode must be
' assigned first. The row tables share the _lineCount, _rowValues, _currentRow and _rowIndex
' fields: a page layout is written whenever _lineCount is 0, and _lineCount is reset at the page
' limit or the last row. Importing System.Math allows the unqualified Abs calls.
Imports System.Math

Namespace Reporting
    Partial Friend NotInheritable Class RegressionReport2

        Private Sub BuildReportHeader()
            'Purpose: Does all of the work for printing

            '       Open Page
            _printTarget.Ptt.Title = StringTable.GetString(1166813)
            _printTarget.Ptt.Line1a = StringTable.GetString(812119)
            _printTarget.Ptt.Line1b = _analysis.Mdl.VLab(_analysis.YPos)
            _printTarget.Ptt.Line2a = ""
            _printTarget.Ptt.Line2b = ""
            _printTarget.Ptt.Line3a = ""
            _printTarget.Ptt.Line3b = ""
            If _analysis.ZWarn <> 0 Then _printTarget.Ptt.Line3a = ReportPrinter.BuildPageLabel()
            If Len(_analysis.Warning) > 0 Then _printTarget.Ptt.Line4a = _analysis.Warning Else _printTarget.Ptt.Line4a = ""

            ' The page break flag is reset before any section is written.
            ReportSettings.PageLayout.PageBreakFlag = 0
            ' Each section is gated by the first paragraph value of its option item, and any
            ' nonzero value enables it. Sections are written in the order listed here.
            If _optionItems(257).ParagraphValues(0) <> 0 Then WriteFitStatistics()
            If _optionItems(212).ParagraphValues(0) <> 0 Then WriteMeanSection()
            If _optionItems(213).ParagraphValues(0) <> 0 Then WriteCorrelationMatrix()
            ' The coefficient table is written once when either option 214 or option 242 is set,
            ' even if both are set.
            If _optionItems(214).ParagraphValues(0) <> 0 Or _optionItems(242).ParagraphValues(0) <> 0 Then WriteCoefficientTable()
            If _optionItems(215).ParagraphValues(0) <> 0 Then WriteCoefficientIntervals()
            If _optionItems(216).ParagraphValues(0) <> 0 Then WriteModelSummary()

            ' Support vectors are written with no option check at this level.
            WriteSupportVectors()
            If _optionItems(256).ParagraphValues(0) <> 0 Then WriteSerialCorrelation()

            'Print Data
            If _optionItems(221).ParagraphValues(0) <> 0 Then 'Print Data
                ' WriteObservationRows reads _variantMode to choose its section entry, page layout
                ' and columns, so the mode is set before each call. Modes 1, 2 and 3 each give a
                ' separate table, always in that order.
                _variantMode = 1
                WriteObservationRows()
            End If
            If _optionItems(222).ParagraphValues(0) <> 0 Then 'Print Data
                _variantMode = 2
                WriteObservationRows()
            End If
            If _optionItems(223).ParagraphValues(0) <> 0 Then 'Print Data
                _variantMode = 3
                WriteObservationRows()
            End If
            ' The picture section is written only when at least one section was counted, and its
            ' first-title flag is set beforehand.
            If _sectionCount > 0 Then
                _printTarget.FirstSectionTitle = 1
                ReportPrinter.WritePictureSection(_sectionCount, _messageTexts(138), 138, 139, 21, _headerTexts, _sectionNumber, _messageTexts, _rulers, _sectionList, _printTarget)
            End If

        End Sub
        Private Sub WriteObservationRows()
            'Purpose: Prints the rows of the selected report variant

            If _analysis.Nobs > ReportSettings.MaxRows Then Exit Sub
            ' Because of the exit above, this line is reached only when Nobs is within MaxRows.
            ' The width grows with the row count; for example, 20 observations give 24.
            ReportSettings.PageLayout.OutputWidth = 4 + _analysis.Nobs
            'Print Title
            _lineCount = 0
            Dim JTemp, ITemp As Integer
            ' The section entry arguments depend on the mode: (149, 95), (150, 96) or (134, 103).
            ' Any other mode adds no entry.
            Select Case _variantMode
                Case 1
                    JTemp = 149 : ITemp = 95 : ReportPrinter.AddSectionEntry(JTemp, ITemp, _sectionNumber, _sectionList)
                Case 2
                    ITemp = 150 : JTemp = 96 : ReportPrinter.AddSectionEntry(ITemp, JTemp, _sectionNumber, _sectionList)
                Case 3
                    ITemp = 134 : JTemp = 103 : ReportPrinter.AddSectionEntry(ITemp, JTemp, _sectionNumber, _sectionList)
            End Select
            ' The DfBetas flag is changed to 2 only when it is still 0. A nonzero value is left
            ' unchanged.
            If _analysis.DfBetasFlag = 0 Then
                _analysis.DfBetasFlag = 2
            End If

            _printTarget.FirstSectionTitle = 1
            For _rowIndex = 1 To _analysis.Nobs
                ' ProgressReporter.DoEvents runs on every hundredth row (100, 200, and so on), not
                ' on every row.
                If _rowIndex Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                ' The row-used value can be signed, which is why Abs is applied when it is
                ' printed. ComputePrediction fills _currentRow for this row.
                _rowUsedValue = _analysis.A.RowUsed(_rowIndex)
                RowPredictor.ComputePrediction(_rowUsedValue, _currentRow, _analysis)
                ' ReDim without Preserve clears all eight slots on every row. Slots left unset,
                ' such as slot 6 in mode 3 or slot 5 when the CV test fails, are therefore printed
                ' empty.
                ReDim _rowValues(7)

                Select Case _variantMode
                    Case 1
                        ' A row is printed only when AllRows is 1 or Actual holds the -1.7E+308
                        ' marker. Before the first printed line of a page (_lineCount 0), the page
                        ' layout for this mode is written.
                        If _analysis.AllRows = 1 Or _currentRow.Actual = -1.7E+308 Then
                            If _lineCount = 0 Then
                                ITemp = 1
                                RowPredictor.LayoutReportPage(ITemp, _variantMode, _printTarget, _rulers, _messageTexts, _analysis)
                            End If

                            _lineCount = _lineCount + 1

                            _rowValues(1) = Abs(_rowUsedValue)
                            ' All mode 1 values use the Y format. Their columns are actual,
                            ' predicted, and the SE, lower and upper mean limits.
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.Actual, _analysis.FmtY)
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Predicted, _analysis.FmtY)
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.SE, _analysis.FmtY)
                            _rowValues(5) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.Lower, _analysis.FmtY)
                            _rowValues(6) = ValueFormatter.FormatValue(_currentRow.Pred.MeanLimits.Upper, _analysis.FmtY)

                            ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _printTarget)
                        End If
                    Case 2
                        If _analysis.AllRows = 1 Or _currentRow.Actual = -1.7E+308 Then
                            If _lineCount = 0 Then
                                ITemp = 1
                                RowPredictor.LayoutReportPage(ITemp, _variantMode, _printTarget, _rulers, _messageTexts, _analysis)
                            End If
                            _lineCount = _lineCount + 1

                            _rowValues(1) = Abs(_rowUsedValue)
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.Actual, _analysis.FmtY)
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Predicted, _analysis.FmtY)
                            ' Mode 2 matches mode 1 except that the SE and bounds come from the
                            ' prediction limits instead of the mean limits.
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.SE, _analysis.FmtY)
                            _rowValues(5) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.Lower, _analysis.FmtY)
                            _rowValues(6) = ValueFormatter.FormatValue(_currentRow.Pred.PredLimits.Upper, _analysis.FmtY)
                            ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _printTarget)
                        End If
                    Case 3
                        If _analysis.AllRows = 1 Or _currentRow.Actual = -1.7E+308 Then
                            If _lineCount = 0 Then
                                ITemp = 1
                                RowPredictor.LayoutReportPage(ITemp, _variantMode, _printTarget, _rulers, _messageTexts, _analysis)
                            End If
                            _lineCount = _lineCount + 1

                            _rowValues(1) = Abs(_rowUsedValue)
                            _rowValues(2) = ValueFormatter.FormatValue(_currentRow.Actual, _analysis.FmtY)
                            _rowValues(3) = ValueFormatter.FormatValue(_currentRow.Pred.Predicted, _analysis.FmtY)
                            ' Mode 3 prints the residual in slot 4, and slot 6 is never filled.
                            _rowValues(4) = ValueFormatter.FormatValue(_currentRow.Pred.Residual, _analysis.FmtY)

                            ' The coefficient of variation is computed only when Actual is not
                            ' within Epsilon of zero and neither value is the -1.7E+308 marker.
                            ' Otherwise slot 5 stays empty. For example, Residual 2 and Actual 50
                            ' give 4.
                            If Abs(_currentRow.Actual) > ReportSettings.Epsilon And _currentRow.Actual <> -1.7E+308 And _currentRow.Pred.Residual <> -1.7E+308 Then
                                _rowValues(5) = Abs(_currentRow.Pred.Residual / _currentRow.Actual) * 100 '      CV
                                ' The CV uses the FmtT format, unlike the other columns, which use
                                ' FmtY.
                                _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), _analysis.FmtT)
                            End If
                            ReportPrinter.WriteRow(_rowValues(1), _zeroIndex, _rowValues(2), _zeroIndex, _rowValues(3), _zeroIndex, _rowValues(4), _zeroIndex, _rowValues(5), _zeroIndex, _rowValues(6), _zeroIndex, _printTarget)
                        End If
                End Select
                ' Resetting _lineCount at the page limit makes the next printed row write a fresh
                ' page layout. The reset on the last row leaves the count at 0 for the next
                ' variant's table.
                If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or _rowIndex = _analysis.Nobs Then
                    _lineCount = 0
                End If
            Next
            ' A blank line separates this table from whatever follows.
            ReportPrinter.WriteBlankLine(_printTarget)
        End Sub


    End Class
End Namespace
