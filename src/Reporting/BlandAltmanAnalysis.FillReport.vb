' Builds the agreement report by writing text rows, tab rulers and picture sections through
' ReportPrinter, reading its numbers from the computed results in _analysis. All layout state
' (_heMode, _ruler, _rulerCount, _rulers, _sections, _legends) is shared with the ReportPrinter
' calls and changed in place, so each section must set its own ruler, formatting and title flag
' before writing rows. _rawCells is a scratch buffer that is re-dimensioned before every data row
' so cells never carry over. Labels come from StringTable by numeric id and values go through
' ValueFormatter with _locationFormat for centres and limits and _spreadFormat for spreads.
Namespace Reporting
Partial Friend NotInheritable Class BlandAltmanAnalysis
        ''' <summary>
        ''' Writes the report in a fixed order: first plot group, variables, precision table, bias,
        ''' limits of agreement, then second plot group. Each part after the variables block is
        ''' gated by _showPrecision, _showBias or LoaCiType, and the two plot groups are gated by
        ''' their plot counts.
        ''' </summary>
        Private Sub FillReport()
            With _panel
                ' The note from _legends(5) is appended to the notes box before any report section
                ' is written, whichever sections follow.
                Call NoteWriter.AppendText(.RichTextBox_Notes, _legends(5))
            End With

            'Generate output for the procedure

            With _analysis
                ' AlphaStr and DecisionStr are each built as prefix, formatted level and suffix.
                ' AlphaStr is reassigned by the bias and limits sections below, so its final value
                ' depends on the last of those sections that ran.
                .AlphaStr = StringTable.GetString(37189) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757)) & StringTable.GetString(36888)
                .DecisionStr = StringTable.GetString(913420) & ValueFormatter.FormatValue(_analysis.AlphaAssumptions, StringTable.GetString(339757)) & StringTable.GetString(36888)
            End With
        'Coding for OutputPart=1
        If _analysis.NumPlots1 > 0 Then
            ' Both flags are set on the shared _heMode just before the picture section that reads
            ' it. The second plot group resets PictureSizeFlag to 0, so the two groups are written
            ' with different size flags.
            _heMode.PictureSizeFlag = 9 : _heMode.FirstSectionTitle = 1
            ' Writes NumPlots1 pictures from WmfName1 and updates the shared ruler count, legends,
            ' rulers and section list, which later AddSectionEntry calls keep extending.
            Call ReportPrinter.WritePictureSection(_analysis.NumPlots1, StringTable.GetString(62899), 2, 79, 1, _analysis.WmfName1, _rulerCount, _legends, _rulers, _sections, _heMode)
        End If
        'Coding for Bias or either Quality or LAPD
        If (_showPrecision Or _showBias) Then
            ' The variables block is written when either precision or bias output is requested;
            ' VB's Or on two Booleans evaluates both sides, which is harmless here.
            Call ApplyTitleLayout(9) 'Initialize the output space

            'Show the options prior to the output
            Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
            ' FirstSectionTitle is set to 1 before every WriteSectionTitle call in this method.
            _heMode.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(914059), 0, _heMode)
            ' Eight position values follow the count 8, then eight flag values; the count has to
            ' match both lists. This ruler differs from the precision table's ruler in its second
            ' position and second flag.
            Call ReportPrinter.SetRulerSevenTabStops(_ruler, 8, 0.5, 1.2, 3.3, 4.3, 5.6, 6.8, 7.2, 7.6, 0, 0, 1, 1, 1, 1, 1, 1)
            Call ReportPrinter.ApplyTabStops(_ruler, _heMode)
            Call ReportPrinter.WriteBlankLine(_heMode)
            ' The header line is written under formatting (1,1) and the two variable lines under
            ' (0,0), the same header/body switch used by every table in this method.
            Call ReportPrinter.WriteCells(StringTable.GetString(800081), 0, StringTable.GetString(143841), 0, _heMode)

            Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            'Put together the table for the lower level expressions for the variables
            ReDim _rawCells(8)
            ' Each line pairs a fixed label with the variable name held on _analysis; the
            ' _rawCells buffer sized just above is not read by these two calls.
            Call ReportPrinter.WriteCells(StringTable.GetString(28070), 0, _analysis.VarName1, 0, _heMode)
            Call ReportPrinter.WriteCells(StringTable.GetString(20296), 0, _analysis.VarName2, 0, _heMode)
            ' Closes the variables block so the next section starts on its own layout.
            Call ReportPrinter.WriteSectionBreaks(_heMode)
        End If
        ' The precision and repeatability table, with the correlation line, depends only on
        ' _showPrecision.
        If ((_showPrecision)) Then
            ' The precision section re-runs the layout setup even when the variables block has
            ' just done so, because it needs its own title layout and ruler.
            Call ApplyTitleLayout(9) 'Initialize the output space

            'Show the options prior to the output
            Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
            _heMode.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _heMode)
            ' Registers this section in _sections at the current ruler count so the section list
            ' stays in step with the written output.
            Call ReportPrinter.AddSectionEntry(71, 65, _rulerCount, _sections)

            Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            ' Same eight positions and flags layout as above, with wider spacing after the first
            ' column to fit the six-column table.
            Call ReportPrinter.SetRulerSevenTabStops(_ruler, 8, 0.5, 2.1, 3.1, 4.2, 5.6, 6.9, 7.2, 7.6, 0, 1, 1, 1, 1, 1, 1, 1)
            Call ReportPrinter.ApplyTabStops(_ruler, _heMode)
            Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)

            ' Four header rows are stacked to form multi-line column headings; each row passes six
            ' cells, each followed by a 0 argument.
            Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(894855), 0, StringTable.GetString(340985), 0, StringTable.GetString(893770), 0, StringTable.GetString(914096), 0, StringTable.GetString(914129), 0, _heMode)
            Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(913405), 0, StringTable.GetString(842862), 0, StringTable.GetString(893770), 0, StringTable.GetString(914160), 0, StringTable.GetString(914193), 0, _heMode)
            Call ReportPrinter.WriteRow(StringTable.GetString(556896), 0, StringTable.GetString(914224), 0, StringTable.GetString(914239), 0, StringTable.GetString(893770), 0, StringTable.GetString(914262), 0, StringTable.GetString(914295), 0, _heMode)
            Call ReportPrinter.WriteRow(StringTable.GetString(800081), 0, StringTable.GetString(914326), 0, StringTable.GetString(914341), 0, StringTable.GetString(204463), 0, StringTable.GetString(914364), 0, StringTable.GetString(914397), 0, _heMode)
            Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            'Put together the table for the lower level expressions for the variables
            ReDim _rawCells(8)
            ' Index 5 is never filled in these rows and index 0 is never used, so the buffer of
            ' nine slots holds six cells at indices 1 to 4, 6 and 7.
            _rawCells(1) = StringTable.GetString(28070)
            _rawCells(2) = ValueFormatter.FormatValue(_analysis.X.Count, StringTable.GetString(5586))
            _rawCells(3) = ValueFormatter.FormatValue(_analysis.X.Nobs, StringTable.GetString(5586))
            _rawCells(4) = ValueFormatter.FormatValue(_analysis.X.MeanOfMeans, _locationFormat)
            ' Index 7 is filled before index 6, but the row below writes index 6 before index 7,
            ' so the fifth column shows MSSIa and the sixth shows MSSR.
            _rawCells(7) = ValueFormatter.FormatValue(_analysis.X.MSSR, _spreadFormat)
            _rawCells(6) = ValueFormatter.FormatValue(_analysis.X.MSSIa, _spreadFormat)
            ' Passes six cells, matching the four header rows above.
            Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(6), 0, _rawCells(7), 0, _heMode)

            'Put together the table for the lower level expressions for the variables
            ReDim _rawCells(8)
            _rawCells(1) = StringTable.GetString(20296)
            _rawCells(2) = ValueFormatter.FormatValue(_analysis.Y.Count, StringTable.GetString(5586))
            _rawCells(3) = ValueFormatter.FormatValue(_analysis.Y.Nobs, StringTable.GetString(5586))
            _rawCells(4) = ValueFormatter.FormatValue(_analysis.Y.MeanOfMeans, _locationFormat)
            _rawCells(7) = ValueFormatter.FormatValue(_analysis.Y.MSSR, _spreadFormat)
            _rawCells(6) = ValueFormatter.FormatValue(_analysis.Y.MSSIa, _spreadFormat)
            Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(6), 0, _rawCells(7), 0, _heMode)

            'Put together the table for the lower level expressions for the variables
            ReDim _rawCells(8)
            ' The difference row writes only five cells: there is no MSSR column for the
            ' differences, so the sixth column stays empty.
            _rawCells(1) = StringTable.GetString(808044)
            _rawCells(2) = ValueFormatter.FormatValue(_analysis.D.Count, StringTable.GetString(5586))
            ' The N column for the difference row is the sum of both variables' observation
            ' counts, for example 40 + 38 = 78, while the count column uses D.Count.
            _rawCells(3) = ValueFormatter.FormatValue(_analysis.X.Nobs + _analysis.Y.Nobs, StringTable.GetString(5586))
            _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.MeanOfMeans, _locationFormat)
            _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.MSSIa, _spreadFormat)
            Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(6), 0, _heMode)
            Call ReportPrinter.WriteBlankLine(_heMode)
            ' The correlation line is one cell holding a label joined to the formatted
            ' correlation, written after the table with blank lines around it.
            Call ReportPrinter.WriteCells(StringTable.GetString(914428) & ValueFormatter.FormatValue(_analysis.Corr, StringTable.GetString(892355)), 0, _heMode)
            Call ReportPrinter.WriteBlankLine(_heMode)
            Call ReportPrinter.WriteBlankLine(_heMode)
        End If
        ' The bias table is written whenever _showBias is set, independent of LoaCiType, and comes
        ' before either limits-of-agreement table.
        If (_showBias) Then
                Call ApplyTitleLayout(8) 'Initialize the output space

                ' _pageIndex is set to 63 here and passed to AddSectionEntry below; each limits
                ' section sets it again before its own entry.
                _pageIndex = 63
                ' Seven positions follow the count 7, then seven flags; the bias and both limits
                ' sections use this same six-column ruler.
                Call ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 2.2, 3.4, 4.6, 5.8, 7, 8, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(_ruler, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                Dim sectionTitle As String = StringTable.GetString(914533)
                Call ReportPrinter.WriteSectionTitle(sectionTitle, 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            With _analysis
                ' Replaces the AlphaStr set at the start with a different prefix and no suffix.
                .AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))
            End With
                'Put together the table for the lower level expressions for the variables
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)

                ' The bias section is registered under a different first argument (78) from the
                ' precision section (71), with the page index set above.
                Call ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)
                Call ReportPrinter.WriteBlankLine(_heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 0)
                Dim CL_Alpha, CL_BC As String
                ' Both confidence-limit column headings share the CLAlphaStr prefix and differ
                ' only in the appended suffix string.
                CL_Alpha = _analysis.CLAlphaStr & StringTable.GetString(811571)

                CL_BC = _analysis.CLAlphaStr & StringTable.GetString(811582)

                ' The first header row is written under formatting (1,0) and the second under
                ' (1,1), so the two heading lines are styled differently.
                Call ReportPrinter.WriteRow(StringTable.GetString(892831), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, CL_Alpha, 0, CL_BC, 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(797841), 0, StringTable.GetString(797841), 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                'Put together the table for the lower level expressions for the variables
                ReDim _rawCells(6)
                ' The bias row reports the number of subjects rather than D.Count, then the bias
                ' value, its SD and its lower and upper limits, giving six cells at indices 1 to
                ' 6.
                _rawCells(1) = StringTable.GetString(8916)
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                ' Centre and limits use _locationFormat while the SD uses _spreadFormat, keeping
                ' each column's number format consistent with the precision table.
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.BC.Value, _locationFormat)
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.BC.SD, _spreadFormat)
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.BC.LCL, _locationFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.BC.UCL, _locationFormat)
                Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                Call ReportPrinter.WriteBlankLine(_heMode)
        End If
            ' This blank line is written whether or not any bias or limits section runs.
            Call ReportPrinter.WriteBlankLine(_heMode)
            ' LoaCiType picks at most one of the two limits tables: 0 gives this table, 1 gives
            ' the next, and any other value, such as 2, gives neither, although the bias table
            ' above is still written.
            If _showBias And _analysis.LoaCiType = 0 Then
                Call ApplyTitleLayout(8) 'Initialize the output space

                _pageIndex = 63
                Call ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 2.2, 3.4, 4.6, 5.8, 7, 8, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(_ruler, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                Dim myTitle As String = StringTable.GetString(914667)
                Call ReportPrinter.WriteSectionTitle(myTitle, 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            With _analysis
                    .AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))
                End With
                'Put together the table for the lower level expressions for the variables
                Call ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)
                ' Unlike the bias section, both heading rows of this table are written under
                ' formatting (1,1), because formatting is switched back just before the first row.
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                Call ReportPrinter.WriteBlankLine(_heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 0)

                Dim CL_Alpha, CL_BC As String
                CL_Alpha = _analysis.CLAlphaStr & StringTable.GetString(811571)
                CL_BC = _analysis.CLAlphaStr & StringTable.GetString(811582)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)

                Call ReportPrinter.WriteRow(StringTable.GetString(914782), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, CL_Alpha, 0, CL_BC, 0, _heMode)
                Call ReportPrinter.WriteRow(StringTable.GetString(914801), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(913759), 0, StringTable.GetString(913759), 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                'Put together the table for the lower level expressions for the variables
                ReDim _rawCells(6)
                ' For LoaCiType 0, each limit row counts D.Count and takes its confidence limits
                ' from D.B, with L6 and U6 for the lower limit.
                _rawCells(1) = StringTable.GetString(84070)
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.D.Count, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.Value, _locationFormat)
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.SD, _spreadFormat)
                ' Limits for the lower bound come from D.B, not from D.LoA_Lower, which is what
                ' separates this table from the LoaCiType 1 table.
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.B.L6, _locationFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.B.U6, _locationFormat)
                Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                ReDim _rawCells(6)
                _rawCells(1) = StringTable.GetString(84133)
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.D.Count, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.Value, _locationFormat)
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.SD, _spreadFormat)
                ' The upper bound takes its limits from L7 and U7 on the same D.B object.
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.B.L7, _locationFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.B.U7, _locationFormat)
                Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                Call ReportPrinter.WriteBlankLine(_heMode)
                Call ReportPrinter.WriteBlankLine(_heMode)
            End If
            ' Same layout, heading rows and ruler as the LoaCiType 0 table; only the title, the N
            ' column and the source of the confidence limits differ.
            If _showBias And _analysis.LoaCiType = 1 Then
                Call ApplyTitleLayout(8) 'Initialize the output space

                _pageIndex = 63
                Call ReportPrinter.SetRulerSixTabStops(_ruler, 7, 0.5, 2.2, 3.4, 4.6, 5.8, 7, 8, 0, 1, 1, 1, 1, 1, 1)
                Call ReportPrinter.ApplyTabStops(_ruler, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                _heMode.FirstSectionTitle = 1
                Dim myTitle As String = StringTable.GetString(914820)
                Call ReportPrinter.WriteSectionTitle(myTitle, 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
            With _analysis
                    .AlphaStr = StringTable.GetString(913744) & ValueFormatter.FormatValue(_analysis.Alpha, StringTable.GetString(339757))
                End With
                'Put together the table for the lower level expressions for the variables
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                Call ReportPrinter.AddSectionEntry(78, _pageIndex, _rulerCount, _sections)
                Call ReportPrinter.WriteBlankLine(_heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 1, 1)
                Dim CL_Alpha, CL_BC As String
                CL_Alpha = _analysis.CLAlphaStr & StringTable.GetString(811571)
                CL_BC = _analysis.CLAlphaStr & StringTable.GetString(811582)
                Call ReportPrinter.WriteRow(StringTable.GetString(914782), 0, StringTable.GetString(913405), 0, StringTable.GetString(893770), 0, StringTable.GetString(914646), 0, CL_Alpha, 0, CL_BC, 0, _heMode)
                Call ReportPrinter.WriteRow(StringTable.GetString(914801), 0, StringTable.GetString(914224), 0, StringTable.GetString(340963), 0, StringTable.GetString(811639), 0, StringTable.GetString(913759), 0, StringTable.GetString(913759), 0, _heMode)
                Call ReportPrinter.ApplyFormatting(_heMode, 0, 0)
                'Put together the table for the lower level expressions for the variables
                ReDim _rawCells(6)
                _rawCells(1) = StringTable.GetString(84070)
                ' For LoaCiType 1 the N column shows NumSubjects, as in the bias table, instead of
                ' D.Count.
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.Value, _locationFormat)
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.SD, _spreadFormat)
                ' Confidence limits here come from LCL and UCL on each limit object itself,
                ' D.LoA_Lower and below D.LoA_Upper.
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.LCL, _locationFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoA_Lower.UCL, _locationFormat)
                Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                ReDim _rawCells(6)
                _rawCells(1) = StringTable.GetString(84133)
                _rawCells(2) = ValueFormatter.FormatValue(_analysis.NumSubjects, StringTable.GetString(5586))
                _rawCells(3) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.Value, _locationFormat)
                _rawCells(4) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.SD, _spreadFormat)
                _rawCells(5) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.LCL, _locationFormat)
                _rawCells(6) = ValueFormatter.FormatValue(_analysis.D.LoA_Upper.UCL, _locationFormat)
                Call ReportPrinter.WriteRow(_rawCells(1), 0, _rawCells(2), 0, _rawCells(3), 0, _rawCells(4), 0, _rawCells(5), 0, _rawCells(6), 0, _heMode)
                Call ReportPrinter.WriteBlankLine(_heMode)
                Call ReportPrinter.WriteBlankLine(_heMode)
            End If


            'Coding for OutputPart=2
            If _analysis.NumPlots > 0 Then
                ' The second plot group resets PictureSizeFlag to 0 after the first group set it
                ' to 9, and it sets the title flag again like every other section.
                _heMode.FirstSectionTitle = 1 : _heMode.PictureSizeFlag = 0
                ' Uses NumPlots and WmfName instead of NumPlots1 and WmfName1, and appends its
                ' sections after all table sections registered above.
                Call ReportPrinter.WritePictureSection(_analysis.NumPlots, StringTable.GetString(913996), 2, 79, 1, _analysis.WmfName, _rulerCount, _legends, _rulers, _sections, _heMode)
            End If 'Coding for OutputPart=2

        End Sub
End Class
End Namespace
