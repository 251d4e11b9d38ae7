' Builds a text report of one group's distribution fit inside the report builder and sends it to
' ReportPrinter, with a note also appended to the panel form's notes box. It sets the page width,
' writes a title block and a section title, then three header rows. Per-parameter rows follow,
' comparing the wPP fit with the wMLE fit's value, SE and bounds, then log-likelihood, moments and
' the wMLE iteration counters. All output goes into the shared _heSection, so each ruler and
' formatting call shapes the rows written after it.
Namespace Reporting
    Partial Class WeibullReportBuilder

#Region "8. Reports Window "

        Private Sub WriteReport()

            ' The width is set before anything is written, so every row in this report uses it.
            ReportSettings.PageLayout.OutputWidth = 16
            With _panelForm
                NoteWriter.AppendText(.RichTextBox_Notes, _labels(2))
            End With

            With _heSection
                ' The ruler has to be on the section before WriteTitleBlock runs.
                .TitleRuler = _rulers(5)
            End With
            ReportPrinter.WriteTitleBlock(_heSection)

            ReportPrinter.ApplyTabStops(_rulers(1), _heSection)

            Call ReportPrinter.ApplyFormatting(_heSection, 1, 1)
            _heSection.FirstSectionTitle = 1

            ' When LabFlag is 1 the title ends at _labels(2); otherwise the unit name and the
            ' current group label are appended.
            If _dataSet.LabFlag = 1 Then
                ReportPrinter.WriteSectionTitle(WeibullCalculations.GetDistributionName(_dataSet.DistributionIndex) & StringTable.GetString(50054) & _labels(2), 0, _heSection)
            Else
                ReportPrinter.WriteSectionTitle(WeibullCalculations.GetDistributionName(_dataSet.DistributionIndex) & StringTable.GetString(50054) & _labels(2) & StringTable.GetString(912502) _
                   & _unitNames(_dataSet.UnitIndex) & StringTable.GetString(567839) & _groupLabels(_groupIndex), _
                   0, _heSection)
            End If

            ' This ruler replaces the title ruler for the six-column table below: a label column
            ' and five value columns.
            ReportPrinter.ApplyTabStops(_rulers(2), _heSection)

            ReportPrinter.WriteRow("", 0, _
                    StringTable.GetString(351974), 0, StringTable.GetString(81903), 0, StringTable.GetString(912545), 0, _
                        StringTable.GetString(912545), 0, StringTable.GetString(912545), 0, _heSection)

            ReportPrinter.WriteRow("", 0, _
                    StringTable.GetString(130226), 0, StringTable.GetString(843034), 0, StringTable.GetString(128886), 0, _
                        _titlePrefix & StringTable.GetString(912599), 0, _
                        _titlePrefix & StringTable.GetString(912614), 0, _heSection)

            ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(811864), 0, _
            StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _heSection)


            Call ReportPrinter.ApplyFormatting(_heSection, 0, 0)

            With _dataSet.Groups(_dataSet.GroupIndex)

                ' A new six-slot array is made for each row, and slot 0 is never filled. Values
                ' cannot carry over from the row before.
                _rowCells = New Object(5) {}
                ' Column 1 holds the wPP estimate. Columns 2 to 5 hold the wMLE value, SE, lower
                ' bound and upper bound.
                _rowCells(1) = .wPP.Shape.Value
                _rowCells(2) = .wMLE.Shape.Value
                _rowCells(3) = .wMLE.Shape.SE
                _rowCells(4) = .wMLE.Shape.Lower
                _rowCells(5) = .wMLE.Shape.Upper

                ' ParamLabelFlag picks between two row labels. The data is the same either way.
                If _dataSet.ParamLabelFlag >= 1 Then
                    Call ReportPrinter.WriteRow(StringTable.GetString(105128), 0, _rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                Else
                    Call ReportPrinter.WriteRow(StringTable.GetString(204463), 0, _rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                End If


                _rowCells = New Object(5) {}
                _rowCells(1) = .wPP.Scale.Value
                _rowCells(2) = .wMLE.Scale.Value
                _rowCells(3) = .wMLE.Scale.SE
                _rowCells(4) = .wMLE.Scale.Lower
                _rowCells(5) = .wMLE.Scale.Upper

                If _dataSet.ParamLabelFlag >= 1 Then
                    Call ReportPrinter.WriteRow(StringTable.GetString(20159), 0, _rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                Else
                    Call ReportPrinter.WriteRow(StringTable.GetString(843224), 0, _rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)
                End If


                ' Only two cells are filled here, so slots 3 to 5 stay Nothing and the threshold
                ' row prints values in just two columns.
                _rowCells = New Object(5) {}
                _rowCells(1) = .wPP.Threshold.Value
                _rowCells(2) = .wMLE.Threshold.Value

                Call ReportPrinter.WriteRow(StringTable.GetString(1019331), 0, _rowCells(1), _columnIndex2, _rowCells(2), _columnIndex2, _rowCells(3), _columnIndex2, _rowCells(4), _columnIndex2, _rowCells(5), _columnIndex2, _heSection)


                Call ReportPrinter.WriteCells(StringTable.GetString(912675), 0, "", 0, .LogLikelihood, _columnIndex2, _heSection)

                ' Moments are computed for both fits with the current distribution index just
                ' before their Mean, median, Mode and Variance are printed.
                Call WeibullCalculations.ComputeMoments(_dataSet.DistributionIndex, .wPP)
                Call WeibullCalculations.ComputeMoments(_dataSet.DistributionIndex, .wMLE)

                Call ReportPrinter.WriteCells(StringTable.GetString(204463), 0, .wPP.Mean, _columnIndex2, .wMLE.Mean, _columnIndex2, _heSection)
                Call ReportPrinter.WriteCells(StringTable.GetString(11433), 0, .wPP.median, _columnIndex2, .wMLE.median, _columnIndex2, _heSection)
                Call ReportPrinter.WriteCells(StringTable.GetString(912704), 0, .wPP.Mode, _columnIndex2, .wMLE.Mode, _columnIndex2, _heSection)

                ' The standard deviation is taken as the square root of the absolute variance. A
                ' variance of -0.04 therefore prints 0.2 rather than NaN.
                Call ReportPrinter.WriteCells(StringTable.GetString(843224), 0, Math.Sqrt(Math.Abs(.wPP.Variance)), _columnIndex2, _
                Math.Sqrt(Math.Abs(.wMLE.Variance)), _columnIndex2, _heSection)

                Call ReportPrinter.WriteBlankLine(_heSection)

            End With

            ' The convergence counters come from the wMLE fit only. They are set apart from the
            ' parameter table by the blank line above.
            With _dataSet.Groups(_dataSet.GroupIndex).wMLE
                Call ReportPrinter.WriteCells(StringTable.GetString(1019401), 0, .DeIters, _columnIndex2, _heSection)
                Call ReportPrinter.WriteCells(StringTable.GetString(1019468), 0, .NwRestarts, _columnIndex2, _heSection)
                Call ReportPrinter.WriteCells(StringTable.GetString(1019513), 0, .NwIters, _columnIndex2, _heSection)
            End With


            Call ReportPrinter.WriteBlankLine(_heSection)
        End Sub

#End Region

    End Class

End Namespace
