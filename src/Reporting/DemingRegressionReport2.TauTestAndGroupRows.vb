' Writes per-group sections of a Deming regression text report into _textDocument through
' ReportPrinter: a tau test table with confidence limits, z value, p-value and decision; a short
' group header; and a listing of each observation with its Y minus X difference, predicted value
' and residual. Each method takes a group index d that selects both the group's data in
' _regression.Group and its label in GroupingLabels. The label is added to section titles only
' when there is more than one grouping level. The methods share the _cellValues buffer, filled
' from index 1, and WriteResidualRows calls WriteGroupTitle to start its listing and each page
' after the page limit.
Namespace Reporting
    Partial Friend NotInheritable Class DemingRegressionReport2

        ''' <summary>
        ''' Sets the page width, prints the title block and the section title, builds a ruler for
        ''' the tau table, writes three heading rows, then one result row and a conclusion sentence
        ''' for group d.
        ''' </summary>
        Private Sub WriteTauTest(d As Integer)
            Dim f As Integer

            ReportSettings.PageLayout.OutputWidth = 12

            _textDocument.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
            ReportPrinter.ApplyTabStops(_rulers(4), _textDocument)

            _textDocument.FirstSectionTitle = 1
            Dim strLabels, strText As String
            strText = StringTable.GetString(1178890)
            ' With zero or one grouping level the title gets no group suffix; otherwise the suffix
            ' joins the group column name with the formatted label of group d.
            If (_regression.NumGroupingLevels <= 1) Then
                strLabels = [String].Empty
            Else
                strLabels = StringTable.GetString(920663) + _groupColumnName +
                StringTable.GetString(567839) +
                ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False)
            End If
            ReportPrinter.WriteSectionTitle((strText & strLabels), 0, _textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)

            Dim groupdata() As Regression.DemingRegGroupType
            Dim newRuler As ReportTypes.RulerType
            Dim xarray(9) As Double
            xarray(0) = 0.0
            xarray(1) = 0.5
            xarray(2) = 1.2
            xarray(3) = 1.2
            xarray(4) = 1.1
            xarray(5) = 1.0
            xarray(6) = 1.0
            xarray(7) = 0.2
            xarray(8) = 0.4
            xarray(9) = 0.2
            ' ApplyRulerPreset fills newRuler from preset 1 and the ten values in xarray; newRuler
            ' then becomes the tab stops for every row of the tau table.
            ReportPrinter.ApplyRulerPreset(1, xarray, newRuler)
            ReportPrinter.ApplyTabStops(newRuler, _textDocument)

            Dim h1, h2 As String
            ReportPrinter.ApplyFormatting(_textDocument, 1, 0)
            ' Both limit headings embed AlphaCIStr between fixed strings, so the lower and upper
            ' limit columns show the confidence level text held by _regression.
            h1 = StringTable.GetString(416322) + _regression.AlphaCIStr +
            StringTable.GetString(1179022)
            h2 = StringTable.GetString(416393) + _regression.AlphaCIStr +
                 StringTable.GetString(1179022)

            ' Each of the three heading rows has six cells, matching the six data cells written
            ' for the result row below.
            ReportPrinter.WriteRow(
             StringTable.GetString(1179027), 0,
             h1, 0, h2, 0,
             StringTable.GetString(1179050), 0,
             StringTable.GetString(894855), 0,
             StringTable.GetString(796544), 0, _textDocument)

            ReportPrinter.WriteRow(
             StringTable.GetString(1179073), 0,
             StringTable.GetString(847078), 0,
             StringTable.GetString(847078), 0,
             StringTable.GetString(1179096), 0,
             StringTable.GetString(894855), 0,
             StringTable.GetString(1179119), 0, _textDocument)


            ReportPrinter.WriteRow(
             StringTable.GetString(201047), 0,
             StringTable.GetString(1179140), 0,
             StringTable.GetString(1179140), 0,
             StringTable.GetString(1179163), 0,
             StringTable.GetString(817308), 0,
             StringTable.GetString(913744) & _regression.AlphaTStr &
                 StringTable.GetString(233983), 0, _textDocument)


            ReportPrinter.ApplyFormatting(_textDocument, 0, 0)

            With _regression
                groupdata = .Group
                f = d

                ' ReDim discards whatever the other methods left in the shared buffer; this method
                ' uses slots 1 to 6 and leaves slot 0 unused.
                ReDim _cellValues(7)

                _cellValues(1) = ValueFormatter.FormatValue(groupdata(f).Tau, _numberFormat.Tau)
                _cellValues(2) = ValueFormatter.FormatValue(groupdata(f).TauLCL, _numberFormat.Tau)
                _cellValues(3) = ValueFormatter.FormatValue(groupdata(f).TauUCL, _numberFormat.Tau)
                _cellValues(4) = ValueFormatter.FormatValue(groupdata(f).TauZ, _numberFormat.ZValue)
                _cellValues(5) = ValueFormatter.FormatValue(groupdata(f).TauPVal, _numberFormat.Prob)
                ' The comparison is strict, so a p-value equal to Alpha_Test takes the Else
                ' branch: with Alpha_Test = 0.05, TauPVal = 0.03 selects the first string and
                ' TauPVal = 0.05 the second.
                If (groupdata(f).TauPVal < _regression.Alpha_Test) Then
                    _cellValues(6) = StringTable.GetString(199614)
                Else
                    _cellValues(6) = StringTable.GetString(199621)
                End If
                ' Only the gap after the upper limit uses _sectionSpacing, setting the confidence
                ' limits apart from the test statistics.
                ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), _sectionSpacing, _cellValues(4), 0,
                          _cellValues(5), 0, _cellValues(6), 0, _textDocument)

                ReportPrinter.WriteBlankLine(_textDocument)

                ReportPrinter.WriteCells(StringTable.GetString(1179186),
                    0, _textDocument)


                ' The same test as for the decision cell is repeated, so the closing sentence
                ' always agrees with the decision shown in the table.
                If (groupdata(f).TauPVal < _regression.Alpha_Test) Then
                    ReportPrinter.WriteCells(StringTable.GetString(1178752), 0, _textDocument)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(1178823), 0, _textDocument)
                End If

            End With
            ReportPrinter.WriteBlankLine(_textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)

        End Sub

        ''' <summary>
        ''' Writes a short section for group d: title block, a section title with the optional group
        ''' suffix, and one fixed line of text between blank lines.
        ''' </summary>
        Private Sub WriteGroupHeader(d As Integer)
            ReportSettings.PageLayout.OutputWidth = 3
            _textDocument.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 1, 1)
            ReportPrinter.ApplyTabStops(_rulers(2), _textDocument)
            _textDocument.FirstSectionTitle = 1
            With _regression


                Dim strLabels, strText As String
                strText = StringTable.GetString(634084)
                If (.NumGroupingLevels <= 1) Then
                    strLabels = [String].Empty
                Else
                    strLabels = StringTable.GetString(920663) + _groupColumnName +
                                StringTable.GetString(567839) +
                                ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False)
                End If
                ReportPrinter.WriteSectionTitle(strText & strLabels, 0, _textDocument)
            End With

            ReportPrinter.ApplyFormatting(_textDocument, 0, 0)
            ReportPrinter.WriteBlankLine(_textDocument)

            ReportPrinter.WriteCells(StringTable.GetString(1179346),
                0, _textDocument)


            ReportPrinter.WriteBlankLine(_textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)
        End Sub

        ''' <summary>
        ''' Lists every observation of group d with X, Y, their difference, the predicted value from
        ''' the group's Beta coefficients and the residual. Any value equal to -1.7E+308 is treated
        ''' as absent: results depending on it keep that value instead of being computed.
        ''' </summary>
        Private Sub WriteResidualRows(d As Integer)
            Dim f As Integer
            Dim groupdata() As Regression.DemingRegGroupType
            Dim pred, resid As Double
            With _regression
                groupdata = .Group

                ' A group with more than MaxRows observations is skipped entirely; not even its
                ' title is written.
                If groupdata(d).N > ReportSettings.MaxRows Then
                    Return
                End If

            End With


            ReportSettings.PageLayout.OutputWidth = 10

            _textDocument.FirstSectionTitle = 1
            ' WriteGroupTitle supplies the title and the column headings, so the rows below line
            ' up with the _rulers(5) tab stops it applies.
            WriteGroupTitle(d)

            ReDim _cellValues(7)

            With groupdata(d)
                ' Rows are indexed from 1 through N; when N is 0 only the title and the closing
                ' blank lines are written.
                For f = 1 To .N
                    ' Once the page count passes PageLimit, the group title and headings are
                    ' written again before the next row.
                    If (ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit) Then
                        WriteGroupTitle(d)
                    End If

                    _cellValues(1) = .Row(f)
                    _cellValues(2) = ValueFormatter.FormatValue(.XData(f), _numberFormat.Mean)
                    _cellValues(3) = ValueFormatter.FormatValue(.YData(f), _numberFormat.Mean)
                    ' Cell 4 is Y minus X: X = 5 and Y = 12 give 7. If either value is absent, the
                    ' -1.7E+308 marker is passed to the formatter.
                    resid = -1.7E+308
                    If Not (.XData(f) = -1.7E+308) And
                       Not (.YData(f) = -1.7E+308) Then
                        resid = .YData(f) - .XData(f)
                    End If

                    _cellValues(4) = ValueFormatter.FormatValue(resid, _numberFormat.Resid)

                    ' Both values are reset to the marker, so a row whose intercept, slope or X is
                    ' absent never shows the previous row's prediction or residual.
                    pred = -1.7E+308
                    resid = -1.7E+308
                    If Not (.Beta(0) = -1.7E+308) And
                       Not (.Beta(1) = -1.7E+308) And
                       Not (.XData(f) = -1.7E+308) Then
                        ' The prediction is intercept plus slope times X: Beta(0) = 1.5, Beta(1) =
                        ' 2 and X = 5 give 11.5. It is computed even when Y is absent, in which
                        ' case only the residual stays missing.
                        pred = .Beta(0) + .Beta(1) * .XData(f)
                        If .YData(f) <> -1.7E+308 Then
                            ' The residual is observed minus predicted. With the numbers above
                            ' and Y = 12, it is 12 - 11.5 = 0.5.
                            resid = .YData(f) - pred
                        End If
                    End If
                    _cellValues(5) = ValueFormatter.FormatValue(pred, _numberFormat.Predicted)
                    _cellValues(6) = ValueFormatter.FormatValue(resid, _numberFormat.Resid)
                    ReportPrinter.WriteRow(_cellValues(1), 0, _cellValues(2), 0, _cellValues(3), _sectionSpacing, _cellValues(4), 0,
                              _cellValues(5), 0, _cellValues(6), 0, _cellValues(7),
                              0, _textDocument)

                Next
            End With

            ReportPrinter.WriteBlankLine(_textDocument)
            ReportPrinter.WriteBlankLine(_textDocument)
        End Sub
        ''' <summary>
        ''' Writes the title block, the group section header and three heading rows for the residual
        ''' listing. It is called at its start and again for each page after the page limit.
        ''' </summary>
        Private Sub WriteGroupTitle(d As Integer)
            _textDocument.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(_textDocument)
            ReportPrinter.ApplyTabStops(_rulers(5), _textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 1, 1)


            Dim strLabels, strText As String
            strText = StringTable.GetString(13674)
            If (_regression.NumGroupingLevels <= 1) Then
                strLabels = [String].Empty
            Else
                strLabels = StringTable.GetString(920663) + _groupColumnName +
                            StringTable.GetString(567839) +
                            ValueFormatter.FormatLabel(_regression.GroupingLabels(d), False)
            End If
            ReportPrinter.WriteSectionHeader((strText & strLabels), "", 0, _textDocument)
            ' The tab stops are applied again after the section header, so the heading rows below
            ' use _rulers(5).
            ReportPrinter.ApplyTabStops(_rulers(5), _textDocument)
            ReportPrinter.ApplyFormatting(_textDocument, 1, 0)

            ' The first two heading rows repeat the same strings in their first three cells and
            ' differ only in the last three.
            ReportPrinter.WriteRow(
               StringTable.GetString(198178), 0,
               StringTable.GetString(50054), 0,
               StringTable.GetString(50054), 0,
               StringTable.GetString(915714), 0,
               StringTable.GetString(892831), 0,
               StringTable.GetString(913449), 0, _textDocument)


            ReportPrinter.WriteRow(
                StringTable.GetString(198178), 0,
                StringTable.GetString(50054), 0,
                StringTable.GetString(50054), 0,
                StringTable.GetString(808044), 0,
                StringTable.GetString(568862), 0,
                StringTable.GetString(1001006), 0, _textDocument)

            ReportPrinter.WriteRow(
                StringTable.GetString(553675), 0,
                StringTable.GetString(352848), 0,
                StringTable.GetString(352851), 0,
                StringTable.GetString(1179754), 0,
                StringTable.GetString(1179775), 0,
                StringTable.GetString(1001063), 0, _textDocument)

            ' Formatting is set back to (0, 0) before returning, so the data rows written by
            ' WriteResidualRows do not keep the heading formatting.
            ReportPrinter.ApplyFormatting(_textDocument, 0, 0)

        End Sub
    End Class
End Namespace
