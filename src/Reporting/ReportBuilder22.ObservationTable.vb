' Builds a per-observation table for the report. It first exits when too many rows would result,
' then registers a section entry. It then walks every observation, computes its prediction into
' _currentObservation, keeps only the rows that pass the layout's filter and writes them as
' formatted cells to _document through ReportPrinter. _factorCount picks one of five layouts, each
' with its own title, header rows, filter and columns. Page state lives in LinesOnPage: whenever
' it is 0, the next shown row first writes the title block and headers, and it is cleared at the
' page limit and on the last observation. Progress notes go to the panel's notes box, and section
' breaks close the table.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder22

    ''' <summary>
    ''' Reads _factorCount, Results, _rulers and _document from the class. It leaves the fields
    ''' LinesOnPage, _rowValues, _displayMode and _currentObservation changed after it returns.
    ''' </summary>
    Private Sub WriteRulerTable()
        Dim ruler1, ruler2, ruler3, ruler4, ruler5 As ReportTypes.RulerType
        Dim count, maxRows As Integer

        ' The note is appended before the size check, so it appears even when the table is then
        ' skipped.
        With _panelForm
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(587485))
        End With

        ' Layout 5 sizes the table as Nobs times Rob.WCut and the others as Nobs; if that exceeds
        ' MaxRows nothing else is written. Example: Nobs 200, WCut 3 and MaxRows 500 give 600, so
        ' the sub exits, while layout 1 with the same Nobs continues.
        If _factorCount = 5 Then
            If Results.Nobs * Results.Rob.WCut > ReportSettings.MaxRows Then
                Exit Sub
            End If
        Else
            If Results.Nobs > ReportSettings.MaxRows Then
                Exit Sub
            End If
        End If

        ' Output width grows with the observation count, e.g. 40 observations give 46.
        ReportSettings.PageLayout.OutputWidth = 6 + Results.Nobs
        LinesOnPage = 0
        ' Each layout registers its own pair of section codes. A _factorCount outside 1 to 5 adds
        ' no entry, and the row Select below has no case for it either, so the loop then only
        ' computes predictions and posts progress.
        Select Case _factorCount
            Case 1
                Call ReportPrinter.AddSectionEntry(149, 95, _sectionCount, _sections)
            Case 2
                Call ReportPrinter.AddSectionEntry(150, 96, _sectionCount, _sections)
            Case 3
                Call ReportPrinter.AddSectionEntry(134, 103, _sectionCount, _sections)
            Case 4
                Call ReportPrinter.AddSectionEntry(151, 106, _sectionCount, _sections)
            Case 5
                Call ReportPrinter.AddSectionEntry(172, 172, _sectionCount, _sections)
        End Select

        ' Only a zero flag is replaced; any other value already in Results is kept.
        If Results.DfBetasFlag = 0 Then Results.DfBetasFlag = 2

        _document.FirstSectionTitle = 1
        count = 0

        ' AllRows sets the row cap: 0 or 1 use MaxRows but never more than Nobs, 2 allows 50, 3
        ' allows 100 and any other value allows 500. With AllRows 3 and 300 observations, at most
        ' 100 rows are written.
        Select Case Results.AllRows
            Case 0, 1
                maxRows = MathHelper.Min(ReportSettings.MaxRows, Results.Nobs)
            Case 2
                maxRows = 50
            Case 3
                maxRows = 100
            Case Else
                maxRows = 500
        End Select

        ' AlphaIndex is the 1-based observation position. Each pass overwrites _displayMode,
        ' _currentObservation and _rowValues, so only the current observation's values reach its
        ' row.
        For AlphaIndex = 1 To Results.Nobs
            ' On every 100th observation the loop calls ProgressReporter.DoEvents and appends a
            ' progress note; at 300 of 750 the note carries 300 and 750.
            If AlphaIndex Mod 100 = 0 Then
                Call ProgressReporter.DoEvents()
                With _panelForm
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(906080) & CStr(AlphaIndex) & StringTable.GetString(325985) & CStr(Results.Nobs))
                End With
            End If

            ' The value from RowUsed is passed to ComputePrediction, and its absolute value fills
            ' the first column of the row.
            _displayMode = Results.A.RowUsed(AlphaIndex)

            ' The row code below reads Estimate, Distance and the Pred fields of
            ' _currentObservation after this call.
            Call RegressionEngine2.ComputePrediction(_displayMode, _currentObservation, Results)

            ' ReDim without Preserve resets all eight slots. Cells a layout leaves unset in this
            ' row, such as columns 5 and 6 in layout 3 when their guards fail, therefore print
            ' empty instead of showing the previous row's values.
            ReDim _rowValues(7)

            ' Cases 1 to 3 show every row when AllRows is at least 1, and otherwise only rows
            ' whose Estimate is -1.7E+308. Case 4 filters on the test statistic and case 5 on
            ' Distance.
            Select Case _factorCount
                Case 1
                    If Results.AllRows >= 1 Or _currentObservation.Estimate = -1.7E+308 Then
                        count = count + 1
                        ' Exceeding the cap leaves the whole loop, not just this row, so later
                        ' observations are skipped and control goes straight to
                        ' WriteSectionBreaks.
                        If count > maxRows Then Exit For
                        ' A cleared LinesOnPage makes the first shown row of a page write the
                        ' title block, section title, tab stops and three header lines.
                        ' ApplyFormatting is set to 1 for the headings and back to 0, 0 before the
                        ' data rows.
                        If LinesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(863587), 0, _document)
                            Call ReportPrinter.WriteBlankLine(_document)
                            ' ruler1 is local and is refilled by SetRulerSixTabStops each time
                            ' headers are written. The title block uses _rulers(2) and _rulers(1)
                            ' from the class instead.
                            Call ReportPrinter.SetRulerSixTabStops(ruler1, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(ruler1, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 0)
                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, Results.ConfLevelStr & StringTable.GetString(912599), 0, Results.ConfLevelStr & StringTable.GetString(912614), 0, _document)
                            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, _document)
                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, Results.Mdl.VLab(Results.YPos), 0, Results.Mdl.VLab(Results.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        LinesOnPage = LinesOnPage + 1
                        ' The columns hold Estimate, Pred.Coefficient, MeanLimits.SE, Lower and
                        ' Upper; the SE uses Fmt(11) and the rest use Fmt(14).
                        _rowValues(1) = Math.Abs(_displayMode)

                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Estimate, Results.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Coefficient, Results.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.SE, Results.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.Lower, Results.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.MeanLimits.Upper, Results.Fmt(14))

                        Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)

                    End If


                Case 2
                    If Results.AllRows >= 1 Or _currentObservation.Estimate = -1.7E+308 Then
                        count = count + 1
                        If count > maxRows Then Exit For
                        If LinesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(863684), 0, _document)
                            Call ReportPrinter.WriteBlankLine(_document)
                            Call ReportPrinter.SetRulerSixTabStops(ruler2, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(ruler2, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 0)
                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, Results.ConfLevelStr & StringTable.GetString(912599), 0, Results.ConfLevelStr & StringTable.GetString(912614), 0, _document)
                            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, StringTable.GetString(906141), 0, StringTable.GetString(906158), 0, StringTable.GetString(906158), 0, _document)
                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, Results.Mdl.VLab(Results.YPos), 0, Results.Mdl.VLab(Results.YPos), 0, StringTable.GetString(568862), 0, StringTable.GetString(863793), 0, StringTable.GetString(863793), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        LinesOnPage = LinesOnPage + 1
                        _rowValues(1) = Math.Abs(_displayMode)

                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Estimate, Results.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Coefficient, Results.Fmt(14))
                        ' This layout matches layout 1 except that the error and limits come from
                        ' PredLimits instead of MeanLimits.
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.SE, Results.Fmt(11))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.Lower, Results.Fmt(14))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.PredLimits.Upper, Results.Fmt(14))

                        Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)
                    End If

                Case 3
                    If Results.AllRows >= 1 Or _currentObservation.Estimate = -1.7E+308 Then
                        count = count + 1
                        If count > maxRows Then Exit For
                        If LinesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(587485), 0, _document)
                            Call ReportPrinter.WriteBlankLine(_document)
                            Call ReportPrinter.SetRulerSixTabStops(ruler3, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(ruler3, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 0)
                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, StringTable.GetString(841802), 0, _document)
                            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(906181), 0, _document)
                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, Results.Mdl.VLab(Results.YPos), 0, Results.Mdl.VLab(Results.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, StringTable.GetString(906196), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        LinesOnPage = LinesOnPage + 1

                        _rowValues(1) = Math.Abs(_displayMode)

                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Estimate, Results.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Coefficient, Results.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Change, Results.Fmt(14))
                        ' The root column is filled only when Variance is zero or more; a negative
                        ' one leaves column 6 empty through the ReDim above.
                        If _currentObservation.Pred.Variance >= 0 Then
                            _rowValues(6) = ValueFormatter.FormatValue(Math.Sqrt(Math.Abs(_currentObservation.Pred.Variance)), Results.Fmt(6))
                        End If
                        ' Column 5 is the change as a percentage of the estimate. It is computed
                        ' only when the estimate is not within Epsilon of zero and neither value
                        ' is -1.7E+308. Example: Change -0.5 and Estimate 4 give 12.5 before
                        ' formatting with Fmt(7).
                        If Math.Abs(_currentObservation.Estimate) > ReportSettings.Epsilon And Not _currentObservation.Estimate = -1.7E+308 And Not _currentObservation.Pred.Change = -1.7E+308 Then
                            ' The same slot first receives the raw percentage and then its
                            ' formatted form; Option Strict Off permits the implicit conversions
                            ' involved.
                            _rowValues(5) = Math.Abs(_currentObservation.Pred.Change / _currentObservation.Estimate) * 100
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), Results.Fmt(7))

                        End If
                        Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)

                    End If

                Case 4
                    ' And binds tighter than Or, so with AllRows below 1 a row is shown only when
                    ' the test statistic's magnitude exceeds 2 and it is not -1.7E+308. A
                    ' statistic of 2.5 or -3 is shown and 1.9 is skipped. Or does not
                    ' short-circuit, so both sides are always evaluated.
                    If Results.AllRows >= 1 Or Math.Abs(_currentObservation.Pred.TestStatistic) > 2 And Not _currentObservation.Pred.TestStatistic = -1.7E+308 Then
                        count = count + 1
                        If count > maxRows Then Exit For
                        If LinesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(643262), 0, _document)
                            Call ReportPrinter.WriteBlankLine(_document)
                            ' Unlike the other layouts, the stops from 1.75 on are 1 apart rather
                            ' than 1.25. The header is one WriteCells line plus one seven-cell
                            ' WriteRow line, and the data rows here also carry seven cells.
                            Call ReportPrinter.SetRulerSixTabStops(ruler4, 7, 0.5, 1.75, 2.75, 3.75, 4.75, 5.75, 6.75, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(ruler4, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 0)
                            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(827985), 0, "", 0, StringTable.GetString(863917), 0, _document)
                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(57007), 0, StringTable.GetString(644936), 0, StringTable.GetString(863924), 0, StringTable.GetString(645038), 0, StringTable.GetString(649221), 0, StringTable.GetString(644980), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        LinesOnPage = LinesOnPage + 1
                        _rowValues(1) = Math.Abs(_displayMode)

                        ' The columns hold the observed value, the test statistic and four
                        ' measures, formatted with Fmt 14, 14, 2, 2, 14 and 7 in that order.
                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Pred.ObservedValue, Results.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.TestStatistic, Results.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Measure1, Results.Fmt(2))
                        _rowValues(5) = ValueFormatter.FormatValue(_currentObservation.Pred.Measure2, Results.Fmt(2))
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Pred.Measure3, Results.Fmt(14))
                        _rowValues(7) = ValueFormatter.FormatValue(_currentObservation.Pred.Measure4, Results.Fmt(7))

                        Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _rowValues(7), BlankSpan, _document)
                    End If
                Case 5
                    ' This filter ignores AllRows, so only observations whose Distance is at most
                    ' Rob.WCut are shown. The cap set from AllRows still applies.
                    If _currentObservation.Distance <= Results.Rob.WCut Then
                        count = count + 1
                        If count > maxRows Then Exit For
                        If LinesOnPage = 0 Then
                            _document.TitleRuler = _rulers(2)
                            Call ReportPrinter.WriteTitleBlock(_document)
                            Call ReportPrinter.ApplyTabStops(_rulers(1), _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 1)
                            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(864993), 0, _document)
                            Call ReportPrinter.WriteBlankLine(_document)
                            Call ReportPrinter.SetRulerSixTabStops(ruler5, 7, 0.5, 1.75, 3, 4.25, 5.5, 6.75, 7, 0, 1, 1, 1, 1, 1, 1)
                            Call ReportPrinter.ApplyTabStops(ruler5, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 1, 0)
                            Call ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(100909), 0, "", 0, _document)
                            Call ReportPrinter.WriteRow("", 0, StringTable.GetString(804620), 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(804509), 0, StringTable.GetString(1168057), 0, _document)
                            Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0, Results.Mdl.VLab(Results.YPos), 0, Results.Mdl.VLab(Results.YPos), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, StringTable.GetString(809229), 0, _document)
                            Call ReportPrinter.ApplyFormatting(_document, 0, 0)
                        End If
                        LinesOnPage = LinesOnPage + 1

                        _rowValues(1) = Math.Abs(_displayMode)

                        _rowValues(2) = ValueFormatter.FormatValue(_currentObservation.Estimate, Results.Fmt(14))
                        _rowValues(3) = ValueFormatter.FormatValue(_currentObservation.Pred.Coefficient, Results.Fmt(14))
                        _rowValues(4) = ValueFormatter.FormatValue(_currentObservation.Pred.Change, Results.Fmt(14))

                        ' Column 6 here holds Distance formatted with Fmt(8), in place of the
                        ' Variance root used by layout 3. The percent column below uses the same
                        ' guard as layout 3.
                        _rowValues(6) = ValueFormatter.FormatValue(_currentObservation.Distance, Results.Fmt(8))
                        If Math.Abs(_currentObservation.Estimate) > ReportSettings.Epsilon And Not _currentObservation.Estimate = -1.7E+308 And Not _currentObservation.Pred.Change = -1.7E+308 Then
                            _rowValues(5) = Math.Abs(_currentObservation.Pred.Change / _currentObservation.Estimate) * 100
                            _rowValues(5) = ValueFormatter.FormatValue(_rowValues(5), Results.Fmt(7))
                        End If
                        Call ReportPrinter.WriteRow(_rowValues(1), BlankSpan, _rowValues(2), BlankSpan, _rowValues(3), BlankSpan, _rowValues(4), BlankSpan, _rowValues(5), BlankSpan, _rowValues(6), BlankSpan, _document)

                    End If
            End Select


            ' Clearing LinesOnPage makes the next shown row start with a fresh title block and
            ' headers. While CurrentPage equals PageLimit this happens after every observation,
            ' and on the last observation it leaves the counter at 0 when the loop ends.
            If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Or AlphaIndex = Results.Nobs Then
                LinesOnPage = 0

            End If
        Next
        ' Runs after the loop finishes or after the row cap stops it, but not after the early
        ' exits at the top.
        Call ReportPrinter.WriteSectionBreaks(_document)

    End Sub

End Class
End Namespace
