' Renders a report of group means with their significance tests into the shared document. It sizes
' the output width first, then writes page headings, per-set titles and one formatted row per
' mean. Data comes from the _sections2 array, walked section by section, mean set by mean set and
' row by row. _linesOnPage, _rowValues, _probMarker and _rowCounter are class state shared with
' the printing calls. The three hypothesis texts chosen up front feed every page header and the
' last column heading, and a closing note, WriteModeLines and WriteSectionBreaks finish the output
' in that order.
Namespace Reporting
Partial Friend NotInheritable Class BoxPlotDataBuilder

#Region "Private Variables"

#End Region
    Private Sub RenderReport()

        Dim altText As String
        Dim hypoText As String
        Dim headingText As String

        ' Only the first section is tested; an empty first section ends the method before any
        ' width or text is written, even if later sections hold data.
        If _sections2(0).NumMeans = 0 Then Exit Sub
        If _sections2(0).NumCols = 0 Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim showGroupTitle As Boolean
        Dim numComparisons As Integer
        Dim sets() As CategoryModels.ComparisonSet
        Dim ruler As ReportTypes.RulerType
        Dim setIndex As Integer
        Dim rowIndex As Integer
        Dim m As Integer
        Dim jj As Integer


        'determine the RTB width
        m = 0
        ' Width grows by 2 plus 1.5 per column for every mean set in every section. The sum is a
        ' Double assigned to the Integer m, so it is rounded to even each time: one set with 3
        ' columns gives 2 + 4.5 = 6.5, stored as 6, making the width 9 + 6 = 15 before the
        ' additions below.
        For j = 0 To _lastSectionIndex
            For jj = 1 To _sections2(j).NumMeans
                m = m + 2 + _sections2(j).MeanList(jj).NumCols * 1.5
            Next
        Next
        ' With more than one section, each section adds 3 and one is taken off; two sections (last
        ' index 1) add 3 * 2 - 1 = 5.
        If _lastSectionIndex > 0 Then
            m = m + 3 * (_lastSectionIndex + 1) - 1
        End If
        ReportSettings.PageLayout.OutputWidth = 9 + m
        Select Case _sections2(0).Mtype
            ' Every block kind other than unadjusted means prints an extra probability column,
            ' hence the 3 more units.
            Case Is <> CategoryModels.BlockKind.Unadjusted_Means
                ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 3
        End Select
        If _options.NumNXVars > 0 Then
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 1
        End If
        If _sections2(0).HasExtraColumns Then
            ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 5
        End If

        ' Zero lines on the page is the signal used below to write the title block and headings,
        ' so starting at zero forces them before the first row.
        _linesOnPage = 0

        _document.FirstSectionTitle = 1
        ' Report kind 430 gets a fixed note; other kinds build the note around the output file
        ' name.
        Select Case _reportKind
            Case 430
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(901756))
            Case Else
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(897899) + OutputFileName + StringTable.GetString(901867))
        End Select

        ' The heading, hypothesis and alternative texts picked here are reused in every page
        ' header and in the last column heading, so they must be set before the loop.
        Select Case _sections2(0).AlternativeHypo
            Case FENBEFEN.Enums._AlternativeHypo.NotEqual
                headingText = StringTable.GetString(900497)
                hypoText = StringTable.GetString(901952)
                altText = StringTable.GetString(901977)
            Case FENBEFEN.Enums._AlternativeHypo.LessThan
                headingText = StringTable.GetString(902002)
                hypoText = StringTable.GetString(902023)
                altText = StringTable.GetString(902048)
            Case FENBEFEN.Enums._AlternativeHypo.GreaterThan
                headingText = StringTable.GetString(902073)
                hypoText = StringTable.GetString(902094)
                altText = StringTable.GetString(902119)
        End Select

        'Print the table of means first.
        For j = 0 To _lastSectionIndex
            ' The group title is armed once per section, and only when there are several sections;
            ' it is printed before that section's first set and then cleared.
            showGroupTitle = _lastSectionIndex > 0
            For i = 1 To _sections2(j).NumMeans
                sets = _sections2(j).MeanList
                setIndex = i
                For rowIndex = 1 To sets(setIndex).NumCols
                    ' Resetting the line count when the page count nears the limit forces a fresh
                    ' title block and headings for the current row, since the check below only
                    ' looks for zero.
                    If ReportSettings.PageLayout.CurrentPage + 3 >= ReportSettings.PageLayout.PageLimit Then
                        _linesOnPage = 0
                    End If

                    If _linesOnPage = 0 Then
                        _document.TitleRuler = _rulers(2)
                        ReportPrinter.WriteTitleBlock(_document)
                        ReportPrinter.ApplyTabStops(_rulers(1), _document)
                        '****Set up table headings.
                        ReportPrinter.ApplyFormatting(_document, 1, 1)
                        If _reportKind = 430 Then
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(658502), "", 0, _document)
                        Else
                            ReportPrinter.WriteSectionHeader(StringTable.GetString(897899) + OutputFileName + StringTable.GetString(902144), "", 0, _document)
                        End If
                        ReportPrinter.ApplyFormatting(_document, 0, 0)

                        ' The degrees of freedom shown in the header come from the row on which
                        ' the page starts, not from a fixed row of the set.
                        ReportPrinter.WriteCells(StringTable.GetString(899843), 0, sets(setIndex).MeanValues(rowIndex).Stats.DenDF, 0, _document)

                        WriteGroupHeader()
                        If _reportKind <> 430 Then
                            ReportPrinter.WriteCells(StringTable.GetString(900294), 0, _sections2(j).FactorName, 0, _document)
                        End If

                        ReportPrinter.WriteCells(StringTable.GetString(899904), 0, hypoText + StringTable.GetString(567973) + altText, 0, _document)
                        ' Only kinds 428 and 429 store the column count as the comparison count;
                        ' the value kept is the one from the last header written and is reused in
                        ' the closing note.
                        If _reportKind = 428 Or _reportKind = 429 Then
                            numComparisons = sets(setIndex).NumCols
                            ReportPrinter.WriteCells(StringTable.GetString(900404), 0, numComparisons, 0, _document)
                        End If
                        ReportPrinter.WriteBlankLine(_document)

                        ' A seven-stop ruler replaces the heading ruler so the statistic columns
                        ' line up with the cell rows written below.
                        ReportPrinter.SetRulerSevenTabStops(ruler, 7, 0.5, 2.8, 3.8, 4.8, 5.8, 6.6, 7.4, 7.5, 0, 1, 1, 1, 1, 1, 1, 0)
                        ReportPrinter.ApplyTabStops(ruler, _document)
                        '****Set up statistic headings.
                        ReportPrinter.ApplyFormatting(_document, 1, 0)
                        ' Unadjusted means use six heading columns; other kinds insert one more
                        ' column before the alpha column, matching the seven cells written per row
                        ' in that case.
                        If _sections2(j).Mtype = CategoryModels.BlockKind.Unadjusted_Means Then
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(899368), 0, "", 0, "", 0, _document)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(899391), 0, "", 0, StringTable.GetString(796544), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, headingText, 0, StringTable.GetString(817308), 0, StringTable.GetString(898812) + _options.AlphaTestsStr + StringTable.GetString(898819), 0, _document)
                        Else
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(900449), 0, "", 0, StringTable.GetString(899368), 0, StringTable.GetString(900476), 0, StringTable.GetString(810189), 0, "", 0, _document)
                            ReportPrinter.WriteRow("", 0, StringTable.GetString(204463), 0, StringTable.GetString(128886), 0, StringTable.GetString(899391), 0, "", 0, "", 0, StringTable.GetString(796544), 0, _document)
                            ReportPrinter.WriteRow(StringTable.GetString(690126), 0, StringTable.GetString(808044), 0, StringTable.GetString(340974), 0, headingText, 0, StringTable.GetString(817308), 0, StringTable.GetString(900518), 0, StringTable.GetString(898812) + _options.AlphaTestsStr + StringTable.GetString(900535), 0, _document)
                        End If
                        '****Reset the statistic heading justifications.
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                        ' Re-arming after a page header means a section that spills onto a new
                        ' page shows its group title again.
                        showGroupTitle = _lastSectionIndex > 0
                    End If

                    ' A set label is written before its first row and again at the top of each new
                    ' page, so a continued set stays identifiable.
                    If rowIndex = 1 Or _linesOnPage = 0 Then
                        ReportPrinter.WriteBlankLine(_document)
                        '****Set up indenting.
                        ReportPrinter.ApplyFormatting(_document, 1, 0)
                        If showGroupTitle Then
                            ReportPrinter.WriteCells(FormatRowText(j, 0), 0, _document)
                            ReportPrinter.WriteBlankLine(_document)
                            showGroupTitle = False
                        End If
                        ' Kind 427 appends the column count to the label and picks one of two
                        ' texts depending on whether the count is above 1.
                        If _reportKind = 427 Then
                            ReportPrinter.WriteCells(sets(setIndex).NumText & StringTable.GetString(900542) & sets(setIndex).NumCols & StringTable.GetString(900551) & If(sets(setIndex).NumCols > 1, StringTable.GetString(900574), StringTable.GetString(327220)), 0, _document)
                        Else
                            ReportPrinter.WriteCells(sets(setIndex).NumText, 0, _document)
                        End If
                        ReportPrinter.ApplyFormatting(_document, 0, 0)
                    End If

                    _linesOnPage = _linesOnPage + 1
                    _probMarker = ""
                    ' A probability level equal to -1.7E+308 leaves the marker empty. Otherwise
                    ' the marker is one text at or below the alpha level and another above it;
                    ' with alpha 0.05, a level of exactly 0.05 takes the first.
                    If sets(setIndex).MeanValues(rowIndex).ProbValue.ProbLevel <> -1.7E+308 Then
                        '****Put star in the row if probabilty value is appropriate.
                        If sets(setIndex).MeanValues(rowIndex).ProbValue.ProbLevel <= _options.AlphaTests Then
                            _probMarker = StringTable.GetString(199614)
                        Else
                            _probMarker = StringTable.GetString(199621)
                        End If
                    End If

                    ' ReDim clears the previous row's cells; slot 0 is never filled, so cells run
                    ' from 1 up to 6 or 7.
                    ReDim _rowValues(7)
                    _rowValues(1) = sets(setIndex).MeanValues(rowIndex).Stats.Label

                    _rowValues(2) = ValueFormatter.FormatValue(sets(setIndex).MeanValues(rowIndex).Stats.Mean, _options.Fmt(5))
                    _rowValues(3) = ValueFormatter.FormatValue(sets(setIndex).MeanValues(rowIndex).Stats.SE, _options.Fmt(11))
                    _rowValues(4) = ValueFormatter.FormatValue(sets(setIndex).MeanValues(rowIndex).Stats.T, _options.Fmt(12))
                    _rowValues(5) = ValueFormatter.FormatValue(sets(setIndex).MeanValues(rowIndex).Stats.ProbLevel, _options.Fmt(8))
                    ' Unadjusted rows put the marker in slot 6 and print six cells; other kinds
                    ' put the second probability level in slot 6, the marker in slot 7 and print
                    ' seven cells.
                    Select Case _sections2(j).Mtype
                        Case CategoryModels.BlockKind.Unadjusted_Means
                            _rowValues(6) = _probMarker
                            ReportPrinter.WriteCellRow(6, _options.SkipChars, _rowValues, _rowCounter, _document)

                        Case Else
                            _rowValues(6) = ValueFormatter.FormatValue(sets(setIndex).MeanValues(rowIndex).ProbValue.ProbLevel, _options.Fmt(8))
                            _rowValues(7) = _probMarker
                            ReportPrinter.WriteCellRow(7, _options.SkipChars, _rowValues, _rowCounter, _document)
                    End Select
                Next
            Next
            '****Skip a line.
            If _lastSectionIndex > 0 And j < _lastSectionIndex Then ReportPrinter.WriteBlankLine(_document)
        Next

        '****Skip a line.
        Select Case _sections2(0).Mtype
            ' The closing note is written only for kinds other than unadjusted means and uses the
            ' first section's factor name. Kinds other than 427 also include numComparisons, which
            ' stays 0 unless kind 428 or 429 set it while the table was written.
            Case Is <> CategoryModels.BlockKind.Unadjusted_Means
                ReportPrinter.WriteBlankLine(_document)
                If _reportKind = 427 Then
                    ReportPrinter.WriteCells(StringTable.GetString(900579) & _sections2(0).FactorName & StringTable.GetString(557114), 0, _document)
                Else
                    ReportPrinter.WriteCells(StringTable.GetString(900761) & numComparisons & StringTable.GetString(900895) & _sections2(0).FactorName & StringTable.GetString(557114), 0, _document)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(900950), 0, _document)
        End Select

        ' Mode lines follow the table and closing note, and section breaks are written last.
        WriteModeLines()

        ReportPrinter.WriteSectionBreaks(_document)

    End Sub

End Class

End Namespace
