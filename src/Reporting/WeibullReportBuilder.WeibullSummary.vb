' Writes two report sections for the currently selected group from its fitted model. The first is
' a short table of entries from the model's Vc1 matrix. The second gives, for each input age, the
' fraction already failed and the further time until each requested fraction of the survivors has
' failed. Both methods read the group through _dataSet, write through ReportPrinter into
' _heSection, append a label to the notes box, and build the same heading from the distribution
' name, optional unit and group labels, and any nonzero threshold. Fields such as _pageCounter,
' _headerText and _rowCells are shared state that each call overwrites.
Namespace Reporting
Partial Friend NotInheritable Class WeibullReportBuilder
	
	
#Region " Private Methods "
#Region "Warranty Prediction"
    ''' <summary>
    ''' Prints the summary section: a title block, the heading, a three-cell header row and two rows
    ''' of Vc1 entries, followed by a blank line.
    ''' </summary>
    Private Sub WriteWeibullSummary()
        With _dataSet.Groups(_dataSet.GroupIndex)
            
			'Models must be fitted
			If Math.Abs(.wMLE.Shape.Value) + Math.Abs(.wMLE.Scale.Value) = 0 Then
				Exit Sub
			End If
            
			' Output
            ReportSettings.PageLayout.OutputWidth = 6
			NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(87))
            _heSection.TitleRuler = _rulers(5)
            ReportPrinter.WriteTitleBlock(_heSection)
            ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
            ReportPrinter.ApplyFormatting(_heSection, 1, 1)

			'Heading
            If _dataSet.OutputTypeCount = 1 Then
                ' With a single output type the heading carries only the distribution name and the
                ' label; otherwise the unit name and group label are appended.
                _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _labels(87)
            Else
                _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _labels(87) & StringTable.GetString(912502) &
                _unitNames(_dataSet.UnitIndex) & StringTable.GetString(567839) & _groupLabels(_groupIndex)
            End If

            'Threshold
            If .wMLE.Threshold.Value <> 0.0 Then
                ' A zero threshold is left out of the heading, so unshifted fits show no threshold
                ' text.
                _headerText = _headerText & StringTable.GetString(1019136) & ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.NumberFormat)
            End If

            _heSection.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
            ' Cleared so the next section that builds a heading starts from empty text.
            _headerText = ""
            
			ReportPrinter.ApplyTabStops(_rulers(2), _heSection)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, _reportTitle, 0, StringTable.GetString(20159), 0, _heSection)
            ReportPrinter.ApplyFormatting(_heSection, 0, 0)

            ' Entry (1,2) appears in both rows: beside (1,1) in the first and beside (2,2) in the
            ' second.
            ReportPrinter.WriteCells(_reportTitle, 0, .wMLE.Vc1(1, 1), _columnIndex2, .wMLE.Vc1(1, 2), _columnIndex2, _heSection)
            ReportPrinter.WriteCells(StringTable.GetString(20159), 0, .wMLE.Vc1(1, 2), _columnIndex2, .wMLE.Vc1(2, 2), _columnIndex2, _heSection)

        End With

        ReportPrinter.WriteBlankLine(_heSection)

    End Sub

    ''' <summary>
    ''' Prints one row per input age, with the failed fraction at that age and the remaining time to
    ''' each of up to four conditional failure fractions. Titles and column headers are repeated
    ''' whenever the row counter wraps.
    ''' </summary>
    Private Sub FillReport()

        _pageCounter = 0

        With _dataSet.Groups(_dataSet.GroupIndex)

            _mleCount = .wMLE.M

            ' A zero M means there is no fit, so no note, title or rows are written.
            If _mleCount = 0 Then Exit Sub

            ReportSettings.PageLayout.OutputWidth = 4 + _dataSet.InputCount

            NoteWriter.AppendText(_panelForm.RichTextBox_Notes, _labels(83))

            _heSection.FirstSectionTitle = 1

            For _rowIndex2 = 1 To _dataSet.InputCount

                ' Rebuilding the array for each row empties slots 0 to 6, so a row that fails the
                ' guards below prints blank time cells instead of values left over from the
                ' previous age.
                ReDim _rowCells(6)

                ' Ages at or below the threshold leave the failed fraction at 0 and all time cells
                ' blank.
                _lowerCi = _dataSet.InputValues(_rowIndex2) - .wPP.Threshold.Value
                _logLikelihood = -1.7E+308
                _alphaValue = 0.0
                If _lowerCi > 0.0 Then

                    ' Converts the shifted age to the analysis scale: natural log for 1, base-10
                    ' log for 2, and unchanged otherwise.
                    Select Case _dataSet.ScaleType
                        Case 1
                            _inputValue = Math.Log(_lowerCi)
                        Case 2
                            _inputValue = MathHelper.CommonLog(_lowerCi)
                        Case Else
                            _inputValue = _lowerCi
                    End Select
                    If .wMLE.Scale.Value > 0.0 Then

                        Select Case _dataSet.DistributionType
                            Case 4, 8
                                If .wMLE.Shape.Value <> 0.0 Then _inverseShape = 1.0 / .wMLE.Shape.Value
                                If .wMLE.Scale.Value <> 0.0 Then _logScale = Math.Log(Math.Abs(.wMLE.Scale.Value))
                                ' For types 4 and 8 this equals shape times (x minus ln scale). If
                                ' shape or scale is zero, the previous _inverseShape or _logScale
                                ' value is reused.
                                _residualValue = (_inputValue - _logScale) / _inverseShape
                                _alphaValue = NormalDistribution.ExtremeValueCdf(_residualValue)

                            Case 5
                                _residualValue = (_inputValue - .wMLE.Shape.Value) / .wMLE.Scale.Value
                                _alphaValue = NormalDistribution.ExtremeValueCdf(_residualValue)

                            Case 1, 2, 3
                                _residualValue = (_inputValue - .wMLE.Shape.Value) / .wMLE.Scale.Value
                                _alphaValue = NormalDistribution.NormalCdf(_residualValue)

                            Case 6, 7
                                _residualValue = (_inputValue - .wMLE.Shape.Value) / .wMLE.Scale.Value
                                _alphaValue = NormalDistribution.LogisticCdf(_residualValue)

                            Case Else
                                _alphaValue = 0.0

                        End Select

                        ' Loop over all others
                        For _decimalPlaces2 = 1 To _dataSet.TimeCount
                            ' The conditional target counts the fraction already failed plus the
                            ' given fraction of the survivors. For example, alpha 0.2 and fraction
                            ' 0.1 give 0.2 + 0.1 × 0.8 = 0.28.
                            _betaValue = _alphaValue + _dataSet.TimeFractions(_decimalPlaces2) * (1.0 - _alphaValue)

                        Select Case _dataSet.DistributionType
                            Case 4, 8
                                ' Each case picks the quantile that matches the CDF used above and
                                ' sets the location and spread used in the back-transform.
                                _residualValue = NormalDistribution.ExtremeValueQuantile(_betaValue)
                                If .wMLE.Shape.Value <> 0.0 Then _inverseShape = 1.0 / .wMLE.Shape.Value
                                If .wMLE.Scale.Value <> 0.0 Then _logScale = Math.Log(Math.Abs(.wMLE.Scale.Value))

                            Case 5
                                _residualValue = NormalDistribution.ExtremeValueQuantile(_betaValue)
                                _logScale = .wMLE.Shape.Value
                                _inverseShape = .wMLE.Scale.Value

                            Case 6, 7
                                _residualValue = NormalDistribution.LogisticQuantile(_betaValue)
                                _logScale = .wMLE.Shape.Value
                                _inverseShape = .wMLE.Scale.Value

                            Case 1, 2, 3
                                _residualValue = NormalDistribution.ComputeNormalQuantile(_betaValue)
                                _logScale = .wMLE.Shape.Value
                                _inverseShape = .wMLE.Scale.Value

                        End Select


                            ' Back to original time scale
                            _inputValue = _logScale + _residualValue * _inverseShape

                            ' Undoes the scale transform on location plus z times spread. Scale
                            ' type 0 is kept as is, 1 is exponentiated, and any other value is
                            ' raised as a power of ten.
                            Select Case _dataSet.ScaleType
                                Case 0
                                    _stdDevValue = _inputValue
                                Case 1
                                    _stdDevValue = Math.Exp(_inputValue)
                                Case Else
                                    _stdDevValue = 10.0 ^ _inputValue
                            End Select

                            ' Subtracting the current shifted age leaves the further time needed.
                            ' Clamping at zero covers targets that round to an age before the
                            ' current one.
                            _stdDevValue = _stdDevValue - _lowerCi

                            If _stdDevValue < 0.0 Then _stdDevValue = 0.0
                            ' Time results fill cells 3 to 6, one for each fraction. Cells 1 and 2
                            ' are filled just before the row is printed.
                            _rowCells(2 + _decimalPlaces2) = ValueFormatter.FormatValue(_stdDevValue, _dataSet.NumberFormat)

                        Next _decimalPlaces2   'time
                    End If
                End If

                'Title
                If _pageCounter = 0 Then
                    ' Runs for the first row and again each time the counter below wraps to zero,
                    ' so each block of rows gets its own title and column headers.
                    _heSection.TitleRuler = _rulers(5)
                    ReportPrinter.WriteTitleBlock(_heSection)
                    ReportPrinter.ApplyTabStops(_rulers(1), _heSection)
                    ReportPrinter.ApplyFormatting(_heSection, 1, 1)

                    _headerText = _labels(83)
                    If _dataSet.OutputTypeCount = 1 Then
                        _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _headerText
                    Else
                        _headerText = WeibullCalculations.GetDistributionName(_dataSet.DistributionType) & StringTable.GetString(50054) & _headerText & StringTable.GetString(912502) &
                                      _unitNames(_dataSet.UnitIndex) & StringTable.GetString(567839) & _groupLabels(_groupIndex)
                    End If

                    'Threshold
                    If .wMLE.Threshold.Value <> 0.0 Then
                        _headerText = _headerText & StringTable.GetString(1019136) & ValueFormatter.FormatValue(.wMLE.Threshold.Value, _dataSet.NumberFormat)
                    End If

                    ReportPrinter.WriteSectionTitle(_headerText, 0, _heSection)
                    _headerText = ""

                    'Column header
                    ReportPrinter.ApplyTabStops(_rulers(10), _heSection)
                    ReDim _summaryCells(5)
                    For _columnIndex = 1 To _dataSet.TimeCount
                        If _columnIndex <= _dataSet.TimeCount Then
                            ' Each fraction is shown as a percentage, for example 0.1 becomes 10
                            ' before formatting and gets the suffix string.
                            _summaryCells(_columnIndex) = ValueFormatter.FormatValue(_dataSet.TimeFractions(_columnIndex) * 100.0, StringTable.GetString(1019232))
                            _summaryCells(_columnIndex) = _summaryCells(_columnIndex) & StringTable.GetString(1019243)
                        End If
                    Next _columnIndex


                    ' Only four fraction headers are printed, matching the four time cells in each
                    ' data row.
                    ReportPrinter.WriteRow("", 0, "", 0, _summaryCells(1), 0, _summaryCells(2), 0, _summaryCells(3), 0, _summaryCells(4), 0, _heSection)
                    ReportPrinter.WriteRow(_bottomTitle.Word1, 0, StringTable.GetString(220365), 0, _headerTitle.Word1, 0, _headerTitle.Word1, 0, _headerTitle.Word1, 0, _headerTitle.Word1, 0, _heSection)
                    ReportPrinter.WriteRow(_bottomTitle.Word2, 0, StringTable.GetString(1019260), 0, _headerTitle.Word2, 0, _headerTitle.Word2, 0, _headerTitle.Word2, 0, _headerTitle.Word2, 0, _heSection)
                    ReportPrinter.ApplyFormatting(_heSection, 0, 0)

                    ' The counter restarts from the layout's current page value, not from zero, so
                    ' the first block after a header can be shorter than PageLimit rows.
                    _pageCounter = ReportSettings.PageLayout.CurrentPage

                End If

                _rowCells(1) = ValueFormatter.FormatValue(_dataSet.InputValues(_rowIndex2), _dataSet.NumberFormat)
                ' The failed fraction uses _numberFormat, while the ages and times use the data
                ' set's number format.
                _rowCells(2) = ValueFormatter.FormatValue(_alphaValue, _numberFormat)
                ReportPrinter.WriteRow(_rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _rowCells(6), _columnIndex2, _heSection)

                _pageCounter = _pageCounter + 1
                ' When the counter reaches PageLimit it is reset, which makes the next row print
                ' the title and headers again.
                If _pageCounter >= ReportSettings.PageLayout.PageLimit Then _pageCounter = 0

            Next _rowIndex2  'Time loop

        End With


        ReportPrinter.WriteBlankLine(_heSection)

    End Sub
#End Region

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Holds one data row for FillReport: slot 1 is the age, slot 2 the failed fraction, and slots
    ''' 3 to 6 the remaining times.
    ''' </summary>
    Dim _rowCells As Object()
    ''' <summary>
    ''' Holds the percentage labels for the column headers, in slots 1 to 4.
    ''' </summary>
    Dim _summaryCells As Object()
#End Region

End Class
End Namespace
