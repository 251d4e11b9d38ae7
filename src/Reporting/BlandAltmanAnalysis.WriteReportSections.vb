' Writes the report sections for the two-variable comparison held in _analysis, which carries
' statistics for X, Y and D. It appends a legend to the notes box, sets two text fields on
' _analysis, then writes sections in a fixed order: pictures, a precision table, a mean-difference
' table, a limits table for LoaCiType 0 or 1, and two variance tables. Each section has its own
' flag and follows one pattern: title layout, ruler applied to _heMode, formatting switch, title,
' section entry, header rows, then data rows built in the shared _rawCells buffer. _heMode,
' _ruler, _rulerCount and _sections are passed to the ReportPrinter calls throughout.
Namespace Reporting
    Partial Friend NotInheritable Class BlandAltmanAnalysis

        ''' <summary>
        ''' Nothing is returned. Besides the ReportPrinter calls, the method changes
        ''' _analysis.AlphaStr, _analysis.DecisionStr, _pageIndex, _rawCells and the _heMode fields
        ''' set below, so which sections ran decides the state these fields are left in.
        ''' </summary>
        Private Sub WriteReportSections()
            ' The local exists only to reach RichTextBox_Notes, so _panel must hold a
            ' FENBEFEN.PanelFrm. If it is Nothing, the next line fails before any section is
            ' written.
            Dim panelForm As FENBEFEN.PanelFrm = _panel
            ' The legend at index 5 of _legends goes into the notes box before anything else, so
            ' _legends must have an element at that index when this runs.
            NoteWriter.AppendText(panelForm.RichTextBox_Notes, _legends(5))

            ' These strings are stored on _analysis, not written here. Alpha and AlphaAssumptions
            ' use the same format string. Each later section that runs rebuilds AlphaStr with the
            ' same expression: a different prefix and no closing piece. So AlphaStr ends in this
            ' form only if no bias, limits or variance section runs. Otherwise it ends in that
            ' other form, however many of those sections ran.
            _analysis.AlphaStr = StringTable.GetString(37189) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757)) & StringTable.GetString(36888)
            ' DecisionStr is set only here, so later sections never change it.
            _analysis.DecisionStr = StringTable.GetString(913420) & ValueFormatter.FormatValue(_analysis.AlphaAssumptions, StringTable.GetString(339757)) & StringTable.GetString(36888)

            '     Section - Reference Plots
            If _analysis.NumPlots1 > 0 Then
                ' Plots are written only when there is at least one. PictureSizeFlag and
                ' FirstSectionTitle go on _heMode before WritePictureSection, which receives _heMode.
                _heMode.PictureSizeFlag = 9
                ' These _heMode settings stay in place after the picture call. Every later section
                ' sets FirstSectionTitle to 1 again just before its own title, so no section
                ' depends on this block having run.
                _heMode.FirstSectionTitle = 1
                ' _rulerCount, _legends, _rulers and _sections go in with _heMode, so the picture
                ' section gets the same section bookkeeping that AddSectionEntry receives in later
                ' sections.
                ReportPrinter.WritePictureSection(_analysis.NumPlots1, StringTable.GetString(62899), 2, 79, 1, _analysis.WmfName1, _rulerCount, _legends, _rulers, _sections, _heMode)
            End If

            ' The precision table has five header rows, one data row each for X, Y and D, and a
            ' correlation line, all under an eight-column ruler.
            If _showPrecision <> 0 Then
                ' Only this section uses layout 9; every other section passes 8.
                ApplyTitleLayout(9)

                ' Formatting (1,1) covers the title and the five header rows. The data rows are
                ' written after it is switched back to (0,0).
                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _heMode)

                ' This section entry uses the literal 65 and leaves _pageIndex alone. The later
                ' sections pass 78 and _pageIndex, which they set to 63 first.
                ReportPrinter.AddSectionEntry(71, 65, _rulerCount, _sections)

                ' Eight positions follow the leading 8, one for each column of the eight-cell rows
                ' below. Changing the column count means changing this call and every WriteRow in
                ' this section together.
                ReportPrinter.SetRulerSevenTabStops(_ruler, 8, 0.5, 1.9, 2.6, 3.6, 4.6, 5.6, 6.6, 7.6, 0, 1, 1, 1, 1, 1, 1, 1)

                ' The ruler reaches the output only through this call, so it must come after the
                ' ruler is built and before any row is written.
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ' Each header row passes eight strings, each followed by 0, then _heMode. This is
                ' the same shape as the data rows, so headers and values share the tab stops.
                ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(894855), 0, StringTable.GetString(556896), 0, StringTable.GetString(893770), 0, StringTable.GetString(914950), 0, StringTable.GetString(914967), 0, StringTable.GetString(913449), 0, StringTable.GetString(463147), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(894855), 0, StringTable.GetString(914990), 0, StringTable.GetString(893770), 0, StringTable.GetString(915003), 0, StringTable.GetString(915020), 0, StringTable.GetString(463147), 0, StringTable.GetString(915043), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(913405), 0, StringTable.GetString(915060), 0, StringTable.GetString(893770), 0, StringTable.GetString(915073), 0, StringTable.GetString(915090), 0, StringTable.GetString(915073), 0, StringTable.GetString(915113), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(913449), 0, StringTable.GetString(914224), 0, StringTable.GetString(915130), 0, StringTable.GetString(893770), 0, StringTable.GetString(915143), 0, StringTable.GetString(915160), 0, StringTable.GetString(915143), 0, StringTable.GetString(915183), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(340341), 0, StringTable.GetString(914326), 0, StringTable.GetString(915200), 0, StringTable.GetString(204463), 0, StringTable.GetString(915213), 0, StringTable.GetString(915230), 0, StringTable.GetString(915253), 0, StringTable.GetString(915270), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)

                ' ReDim without Preserve makes a new nine-element array (indexes 0 to 8) with
                ' every element Nothing. Index 0 is never filled, so cells 1 to 8 map to the eight
                ' columns. A fresh array per row means no value from the previous row can reach a
                ' cell that is not reassigned.
                ReDim _rawCells(8) 'Clear the row
                _rawCells(1) = _analysis.VarName1
                ' NumSubjects is one field of _analysis, so the same subject count repeats on the
                ' X, Y and D rows. It uses the same count format as the grand count beside it.
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.X.GrandCount, StringTable.GetString(5586))
                ' Throughout this method, location values (means, limits, confidence limits) are
                ' formatted with _locationFormat. Spread values (mean squares, variances, SDs) are
                ' formatted with _spreadFormat.
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.X.MeanOfMeans, _locationFormat)
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.X.MSSI, _spreadFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.X.MSSR, _spreadFormat)
                ' This table always shows the Sigma2_dIa and Sigma2_da fields, whatever
                ' MeanDiffType is.
                _rawCells(7) = ValueFormatter.FormatValue(_analysis.X.Sigma2_dIa, _spreadFormat)
                _rawCells(8) = ValueFormatter.FormatValue(_analysis.X.Sigma2_da, _spreadFormat)
                ' Row order on the page follows call order: X, then Y, then D.
                ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _rawCells(7), 0, _rawCells(8), 0, _heMode)

                ReDim _rawCells(8) 'Clear the row
                ' The Y row reads the same fields as the X row in the same column order. When
                ' adding a column, all three rows and the header rows must change together.
                _rawCells(1) = _analysis.VarName2
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.Y.GrandCount, StringTable.GetString(5586))
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.Y.MeanOfMeans, _locationFormat)
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.Y.MSSI, _spreadFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.Y.MSSR, _spreadFormat)
                _rawCells(7) = ValueFormatter.FormatValue(_analysis.Y.Sigma2_dIa, _spreadFormat)
                _rawCells(8) = ValueFormatter.FormatValue(_analysis.Y.Sigma2_da, _spreadFormat)
                ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _rawCells(7), 0, _rawCells(8), 0, _heMode)

                ReDim _rawCells(8) 'Clear the row
                ' The third row takes its label from the string table rather than a variable name,
                ' and reads the same fields from D.
                _rawCells(1) = StringTable.GetString(808044)
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.GrandCount, StringTable.GetString(5586))
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.MeanOfMeans, _locationFormat)
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.MSSI, _spreadFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.MSSR, _spreadFormat)
                _rawCells(7) = ValueFormatter.FormatValue(_analysis.D.Sigma2_dIa, _spreadFormat)
                _rawCells(8) = ValueFormatter.FormatValue(_analysis.D.Sigma2_da, _spreadFormat)
                ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _rawCells(7), 0, _rawCells(8), 0, _heMode)

                ReportPrinter.WriteBlankLine(_heMode)

                '     Add the correlation
                ReportPrinter.WriteCells(StringTable.GetString(915287) & ValueFormatter.FormatValue(_analysis.Corr, StringTable.GetString(892355)), 0, _heMode)
                ReportPrinter.WriteBlankLine(_heMode)

                ' Each section ends with two blank lines. In the bias and limits sections one of
                ' them is written inside the MeanDiffType branch, so a MeanDiffType other than 0
                ' or 1 leaves those sections with only one.
                ReportPrinter.WriteBlankLine(_heMode)
            End If

            ' Mean-difference table. It is gated only on _showBias and is written whatever
            ' LoaCiType is.
            If _showBias <> 0 Then
                ' The mean-difference table has one row, chosen by MeanDiffType.
                ApplyTitleLayout(8)

                ' _pageIndex is a field, set to 63 in each later section just before
                ' AddSectionEntry reads it. After this method it holds 63 if any of those sections
                ' ran.
                _pageIndex = 63

                ' This ruler is shared by the bias section and both limits sections, so those
                ' three tables line up column for column with their six-cell rows.
                ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 3, 4.1, 5.2, 6.3, 7.4, 8, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1

                ' The title here is a fixed string. The limits and variance titles build theirs
                ' around VarName1 and VarName2.
                Dim s As String = StringTable.GetString(914533)
                ReportPrinter.WriteSectionTitle(s, 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ' LmtMultiplier goes through ToString() rather than ValueFormatter. Its digits
                ' therefore follow the default formatting for its type and the current culture,
                ' not the report's format strings. The same line appears in every later section.
                ReportPrinter.WriteCells(StringTable.GetString(913632) & _analysis.Agr.LmtMultiplier.ToString() & StringTable.GetString(913691), 0, _heMode)

                _analysis.AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))

                ' The section entry is added after the title and multiplier line, before the
                ' header rows. Every later section keeps this order.
                ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)

                ReportPrinter.WriteBlankLine(_heMode)

                ' The first header row is written with formatting (1,0), the second with (1,1),
                ' and the data rows with (0,0). Both limits sections repeat this sequence.
                ReportPrinter.ApplyFormatting(_heMode, 1, 0)
                ' s1 and s2 join CLAlphaStr to two suffixes and head the fifth and sixth columns.
                ' Every data row below fills those two columns with a lower and an upper value
                ' from one of these sources: LCL/UCL, L6/U6 or L7/U7.
                Dim s1 As String = _analysis.CLAlphaStr & StringTable.GetString(811571)
                Dim s2 As String = _analysis.CLAlphaStr & StringTable.GetString(811582)
                ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, s1, 0, s2, 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(913759), 0, StringTable.GetString(913759), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)

                ' MeanDiffType picks the source: 1 reads D.BC and 0 reads D.BCa. For example,
                ' MeanDiffType = 2 fails both tests, so the title, headers and closing blank line
                ' are written with no data row.
                If _analysis.MeanDiffType = 1 Then
                    ReDim _rawCells(6) 'Clear the row

                    _rawCells(1) = StringTable.GetString(915360)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    ' Value and confidence limits use _locationFormat and SD uses _spreadFormat,
                    ' following the split described earlier. The BCa row below does the same.
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.BC.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.BC.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.BC.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.BC.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                ' These are separate If blocks, not ElseIf. Since one field cannot equal both 0
                ' and 1, at most one row is written.
                If _analysis.MeanDiffType = 0 Then
                    ReDim _rawCells(6) 'Clear the row

                    _rawCells(1) = StringTable.GetString(915421)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.BCa.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.BCa.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.BCa.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.BCa.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                ReportPrinter.WriteBlankLine(_heMode)
            End If

            ' Comparison binds tighter than And, so this is _showBias And (LoaCiType = 0). True
            ' converts to -1 (all bits set), so the bitwise And leaves _showBias unchanged when
            ' LoaCiType is 0 and gives 0 otherwise. The block runs only when _showBias is
            ' nonzero and LoaCiType is 0.
            If 0 <> (_showBias And _analysis.LoaCiType = 0) Then
                ' This section runs in addition to the mean-difference table, which never tests
                ' LoaCiType. With LoaCiType 0 and _showBias set, both tables appear.
                ApplyTitleLayout(8)

                _pageIndex = 63

                ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 3, 4.1, 5.2, 6.3, 7.4, 8, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                ' The title is a fixed prefix, VarName1, a separator, VarName2 and a suffix. Only
                ' the suffix differs from the LoaCiType 1 title.
                Dim s1 As String = StringTable.GetString(915476) & _analysis.VarName1 & StringTable.GetString(489786) & _analysis.VarName2
                s1 = s1 & StringTable.GetString(915525)
                ReportPrinter.WriteSectionTitle(s1, 0, _heMode)
                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(913632) & _analysis.Agr.LmtMultiplier.ToString() & StringTable.GetString(913691), 0, _heMode)

                ' Same expression as in the mean-difference section, so running several of these
                ' sections leaves the same AlphaStr.
                _analysis.AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))

                ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)

                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 0)
                Dim s2 As String = _analysis.CLAlphaStr & StringTable.GetString(811571)
                Dim s3 As String = _analysis.CLAlphaStr & StringTable.GetString(811582)
                ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, s2, 0, s3, 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(913759), 0, StringTable.GetString(913759), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ' For MeanDiffType 1, the limits come from LoA_Lower and LoA_Upper, with their
                ' confidence limits from D.B (L6/U6 for the lower row, L7/U7 for the upper). For
                ' 0, the fields ending in "a" and D.Ba are used instead, matching BC versus BCa in
                ' the mean-difference table.
                If _analysis.MeanDiffType = 1 Then
                    ReDim _rawCells(6) 'Clear the row
                    ' The lower-row and upper-row labels are the same in both limits sections and
                    ' both MeanDiffType branches. Only the data sources change.
                    _rawCells(1) = StringTable.GetString(913811)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.B.L6, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.B.U6, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913860)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.B.L7, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.B.U7, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                If _analysis.MeanDiffType = 0 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913811)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.Ba.L6, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.Ba.U6, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913860)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.Ba.L7, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.Ba.U7, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                ReportPrinter.WriteBlankLine(_heMode)
            End If

            ' This uses the same precedence as the earlier test, with LoaCiType = 1. For example,
            ' with _showBias = 1 and LoaCiType = 1, the comparison is True (-1) and 1 And -1 = 1,
            ' so the section runs. With LoaCiType = 0 it gives 1 And 0 = 0 and is skipped. With
            ' LoaCiType = 2, neither limits section runs.
            If 0 <> (_showBias And _analysis.LoaCiType = 1) Then
                ApplyTitleLayout(8)

                _pageIndex = 63

                ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 3, 4.1, 5.2, 6.3, 7.4, 8, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                Dim s1 As String = StringTable.GetString(915476) & _analysis.VarName1 & StringTable.GetString(489786) & _analysis.VarName2
                ' Only this suffix separates the title from the LoaCiType 0 title.
                s1 = s1 & StringTable.GetString(915570)
                ReportPrinter.WriteSectionTitle(s1, 0, _heMode)
                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(913632) & _analysis.Agr.LmtMultiplier.ToString() & StringTable.GetString(913691), 0, _heMode)

                _analysis.AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))

                ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)

                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 0)
                Dim s2 As String = _analysis.CLAlphaStr & StringTable.GetString(811571)
                Dim s3 As String = _analysis.CLAlphaStr & StringTable.GetString(811582)
                ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, s2, 0, s3, 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(913759), 0, StringTable.GetString(913759), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ' Here the confidence limits come from LoA_Lower and LoA_Upper themselves (LCL,
                ' UCL), not from D.B. Apart from the title suffix, this is the only difference
                ' from the LoaCiType 0 section.
                If _analysis.MeanDiffType = 1 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913811)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913860)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                ' Likewise, the MeanDiffType 0 rows take their confidence limits from LoAa_Lower
                ' and LoAa_Upper rather than from D.Ba.
                If _analysis.MeanDiffType = 0 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913811)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoAa_Lower.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(913860)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.Value, _locationFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.SD, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.LCL, _locationFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoAa_Upper.UCL, _locationFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)

                    ReportPrinter.WriteBlankLine(_heMode)
                End If

                ReportPrinter.WriteBlankLine(_heMode)
            End If

            ' Both variance sections test the same item 32 flag, so they appear or are skipped
            ' together. This one prints the variance fields and the next prints their square
            ' roots.
            If _measurementItems(32).ParagraphValues(0) <> 0 Then
                ApplyTitleLayout(8)

                _pageIndex = 63

                ' The second stop is at 2.7 instead of 3, which narrows the first column. The
                ' remaining stops keep the 1.1 spacing. Both variance sections use this ruler.
                ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 2.7, 3.8, 4.9, 6, 7.1, 8, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                ReportPrinter.WriteSectionTitle(StringTable.GetString(915629) & _analysis.VarName1 & StringTable.GetString(489786) & _analysis.VarName2, 0, _heMode)
                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(913632) & _analysis.Agr.LmtMultiplier.ToString() & StringTable.GetString(913691), 0, _heMode)

                _analysis.AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))

                ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)

                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ' There are four header rows of six cells. The first and fourth rows differ
                ' between the two variance sections; the middle two are identical.
                ReportPrinter.WriteRow(StringTable.GetString(915714), 0, StringTable.GetString(915735), 0, StringTable.GetString(463147), 0, StringTable.GetString(463147), 0, StringTable.GetString(463147), 0, StringTable.GetString(915756), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(915781), 0, StringTable.GetString(915802), 0, StringTable.GetString(915073), 0, StringTable.GetString(915823), 0, StringTable.GetString(915043), 0, StringTable.GetString(915840), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(11508), 0, StringTable.GetString(808044), 0, StringTable.GetString(915143), 0, StringTable.GetString(915865), 0, StringTable.GetString(915882), 0, StringTable.GetString(915899), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(915924), 0, StringTable.GetString(915945), 0, StringTable.GetString(915966), 0, StringTable.GetString(915983), 0, StringTable.GetString(916000), 0, StringTable.GetString(916017), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ' Item 30 selects the rows. A value of 1 writes only the row reading D.B and the
                ' fields without the "a" suffix, and 0 writes only the row with the "a" fields. A
                ' value of 2 passes both tests and writes both rows in that order. Any other value
                ' leaves the headers with no data row.
                If _measurementItems(30).ParagraphValues(0) = 1 Or _measurementItems(30).ParagraphValues(0) = 2 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(916042)
                    ' The columns are VB (from D.B or D.Ba), three Sigma2 fields of D, then the
                    ' limits variance. All of them are spreads, so all use _spreadFormat.
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.D.B.VB, _spreadFormat)
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.Sigma2_dI, _spreadFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.Sigma2_dw, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.Sigma2_d, _spreadFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.Var_LoA, _spreadFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                End If

                ' This is an independent If, so a value of 2 reaches both rows. Putting ElseIf
                ' here would drop the second row for 2.
                If _measurementItems(30).ParagraphValues(0) = 0 Or _measurementItems(30).ParagraphValues(0) = 2 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(916085)
                    _rawCells(2) = ValueFormatter.FormatValue(_analysis.D.Ba.VB, _spreadFormat)
                    _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.Sigma2_dIa, _spreadFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.Sigma2_dwa, _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.Sigma2_da, _spreadFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.Var_LoAa, _spreadFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                End If

                ' No blank line is written inside the branches here, so this section always ends
                ' with exactly two.
                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.WriteBlankLine(_heMode)
            End If


            ' Same gate as the previous section, so the square-root table never appears without
            ' the variance table.
            If _measurementItems(32).ParagraphValues(0) <> 0 Then
                ApplyTitleLayout(8)

                _pageIndex = 63

                ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 2.7, 3.8, 4.9, 6, 7.1, 8, 0, 1, 1, 1, 1, 1, 1)
                ReportPrinter.ApplyTabStops(_ruler, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                ReportPrinter.WriteSectionTitle(StringTable.GetString(916122) & _analysis.VarName1 & StringTable.GetString(489786) & _analysis.VarName2, 0, _heMode)
                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(913632) & _analysis.Agr.LmtMultiplier.ToString() & StringTable.GetString(913691), 0, _heMode)

                _analysis.AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))

                ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)

                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                ' Only the first and fourth header rows change from the variance table. The second
                ' and third are repeated unchanged.
                ReportPrinter.WriteRow(StringTable.GetString(915714), 0, StringTable.GetString(916227), 0, StringTable.GetString(916248), 0, StringTable.GetString(916248), 0, StringTable.GetString(916248), 0, StringTable.GetString(916265), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(915781), 0, StringTable.GetString(915802), 0, StringTable.GetString(915073), 0, StringTable.GetString(915823), 0, StringTable.GetString(915043), 0, StringTable.GetString(915840), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(11508), 0, StringTable.GetString(808044), 0, StringTable.GetString(915143), 0, StringTable.GetString(915865), 0, StringTable.GetString(915882), 0, StringTable.GetString(915899), 0, _heMode)
                ReportPrinter.WriteRow(StringTable.GetString(915924), 0, StringTable.GetString(916290), 0, StringTable.GetString(916311), 0, StringTable.GetString(916328), 0, StringTable.GetString(916345), 0, StringTable.GetString(916362), 0, _heMode)

                ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                ' Same item 30 selection as the variance table, so both tables show the same rows
                ' in the same order.
                If _measurementItems(30).ParagraphValues(0) = 1 Or _measurementItems(30).ParagraphValues(0) = 2 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(916042)
                    ' Each cell is Math.Sqrt of the field shown in the same cell of the variance
                    ' table. For example, VB = 4 prints 2 under _spreadFormat. For a negative
                    ' input, Math.Sqrt returns NaN rather than throwing, and that NaN is what
                    ' ValueFormatter receives.
                    _rawCells(2) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.B.VB), _spreadFormat)
                    _rawCells(3) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_dI), _spreadFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_dw), _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_d), _spreadFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Var_LoA), _spreadFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                End If

                If _measurementItems(30).ParagraphValues(0) = 0 Or _measurementItems(30).ParagraphValues(0) = 2 Then
                    ReDim _rawCells(6) 'Clear the row
                    _rawCells(1) = StringTable.GetString(916085)
                    ' This row mirrors the previous one using the "a" fields and D.Ba, as in the
                    ' variance table.
                    _rawCells(2) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Ba.VB), _spreadFormat)
                    _rawCells(3) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_dIa), _spreadFormat)
                    _rawCells(4) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_dwa), _spreadFormat)
                    _rawCells(5) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Sigma2_da), _spreadFormat)
                    _rawCells(6) = ValueFormatter.FormatValue(Math.Sqrt(_analysis.D.Var_LoAa), _spreadFormat)
                    ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                End If

                ' Two closing blank lines, as in every section, end the method's output.
                ReportPrinter.WriteBlankLine(_heMode)

                ReportPrinter.WriteBlankLine(_heMode)
            End If
        End Sub

    End Class
End Namespace
