' Writes two report pages into the shared _reportSection through ReportPrinter, and fills
' _correlationMatrices with per-group summary values. BuildPageOne prints a two-row table and
' writes its header block whenever the shared _sectionIndex counter has just become 1.
' BuildFTestPage prints a fixed header and then one row for each of the four _fTest fields. All
' three methods read class fields set elsewhere in ReportBuilder20, such as _tableCells,
' _frequencies, _rulers and the _fTest fields, so those fields must already be filled.
Option Strict Off
Option Explicit On

Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder20

        Private Sub BuildPageOne()
            Dim LR As Integer

            ' Output width grows with the variable count; for example, 3 variables give a width of
            ' 10.
            ReportSettings.PageLayout.OutputWidth = 7 + _data.VariableCount

            'Initialize variables
            _sectionIndex = 0
            _reportSection.FirstSectionTitle = 1
            For LR = 1 To 2
                ' ReDim without Preserve clears every slot on each pass, so a column not set below
                ' prints as empty.
                ReDim _rowValues(5)
                ' A zero flag and a nonzero flag pick the same two strings that BuildFTestPage
                ' shows for Faccept values 3 and 2.
                If _sectionFlags(LR) = 0 Then
                    _rowValues(5) = StringTable.GetString(199614)
                Else
                    _rowValues(5) = StringTable.GetString(199621)
                End If
                ' Column 3 gets a label only when LR is below the variable count; with 2
                ' variables, only row 1 gets a label.
                If LR < _data.VariableCount Then
                    Call TableBuilder.ResolveLabelIndex(LR, _data.VariableCount, _categoryNames, _tableCells, _groupIndex, _currentLabel)
                    _rowValues(3) = _currentLabel
                    ' One resolved label is replaced by different display text before printing.
                    If _rowValues(3) = StringTable.GetString(180486) Then _rowValues(3) = StringTable.GetString(892575)
                End If
                _sectionIndex = _sectionIndex + 1
                ' _sectionIndex starts at 0 and is reset further down, so this header block runs
                ' for the first row and again after any reset inside the loop.
                If _sectionIndex = 1 Then
                    _reportSection.TitleRuler = _rulers(1)
                    Call ReportPrinter.WriteTitleBlock(_reportSection)
                    Call ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
                    Call ReportPrinter.WriteSection(StringTable.GetString(892580), StringTable.GetString(892635), 0, _reportSection)
                    Call ReportPrinter.WriteBlankLine(_reportSection)
                    Call ReportPrinter.AddSectionEntry(121, 8, _rulerCount, _sectionList)

                    ' The tab stops on ruler 4 are applied to the section before the header and
                    ' data rows are written against them.
                    Call ReportPrinter.SetRulerSevenTabStops(_rulers(4), 8, 0.5, 2.1, 2.9, 3.7, 4.9, 6.2, 6.8, 7.5, 0, 0, 0, 0, 0, 0, 0, 0)
                    Call ReportPrinter.ApplyTabStops(_rulers(4), _reportSection)

                    Call ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(799489), 0, StringTable.GetString(799466), 0, StringTable.GetString(799241), 0, _reportSection)
                    Call ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(799637), 0, StringTable.GetString(799489), 0, StringTable.GetString(799415), 0, _reportSection)

                    ' Formatting set to 1,1 for the title and header rows goes back to 0,0 before
                    ' the data rows.
                    Call ReportPrinter.ApplyFormatting(_reportSection, 0, 0)
                End If
                'load columns
                _lineBuffer = _tableCells(LR, 0)
                If LR = 1 Then
                    If _showFactorNames = 1 Then
                        ' Asc of the first character minus 64 turns an uppercase letter into a
                        ' 1-based index, so "A" reads _factorLevels(1) and "C" reads
                        ' _factorLevels(3); the buffer must not be empty.
                        _lineBuffer = _lineBuffer & StringTable.GetString(476397) & ColumnWriter.FormatFactor(_factorLevels(Asc(_lineBuffer) - 64), _factorIndex, 0)
                    Else
                        _lineBuffer = _lineBuffer & StringTable.GetString(892689)
                    End If
                    _rowValues(1) = _lineBuffer
                    _rowValues(4) = StringTable.GetString(892706)
                End If
                ' Both rows take column 2 from their own frequency, and row 2 then overrides
                ' columns 1 and 4 with fixed strings.
                _rowValues(2) = _frequencies(LR)
                If LR = 2 Then
                    _rowValues(1) = StringTable.GetString(340974)
                    _rowValues(4) = StringTable.GetString(892575)
                End If
                ' Slots are printed in the order 1, 2, 5, 3, 4, so a slot number does not match
                ' its printed position.
                Call ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(5), 0, _rowValues(3), 0, _rowValues(4), 0, _reportSection)


                ' When the counter reaches PageLimit, the next row reprints the header; for
                ' example, a PageLimit of 1 resets after row 1, so row 2 gets its own header. The
                ' LR = 2 case leaves the counter at 0 after the loop.
                If _sectionIndex = ReportSettings.PageLayout.PageLimit Or LR = 2 Then
                    _sectionIndex = 0
                End If


            Next LR
            Call ReportPrinter.WriteBlankLine(_reportSection)
            Call ReportPrinter.WriteCells(StringTable.GetString(799258), 0, _reportSection)
            Call ReportPrinter.WriteBlankLine(_reportSection)
            Call ReportPrinter.WriteBlankLine(_reportSection)
            Call ReportPrinter.InsertPageBreakIfNeeded(_reportSection)
        End Sub

        ''' <summary>
        ''' Fills _correlationMatrices with a transform label, the group count from _groupCounts(1),
        ''' the previous value, Alpha copied from Level, and the name, size and mean of each group.
        ''' </summary>
        Private Sub PrepareSummary()
            Dim LR As Integer

            Call TableBuilder.ResolveLabelIndex(1, _data.VariableCount, _categoryNames, _tableCells, _groupIndex, _currentLabel)
            ' Stores the other label: if the resolved label for index 1 equals the 180486 string,
            ' a different string is stored; otherwise the 180486 string itself is stored.
            If _currentLabel = StringTable.GetString(180486) Then
                _correlationMatrices.TransformLabel = StringTable.GetString(805411)
            Else
                _correlationMatrices.TransformLabel = StringTable.GetString(180486)
            End If
            _correlationMatrices.GroupCount = _groupCounts(1)
            _correlationMatrices.PreviousValue = _previousValue

            _correlationMatrices.Alpha = _correlationMatrices.Level

            ' Arrays run from 0 to GroupCount but are filled from 1, so slot 0 stays unused; with
            ' a GroupCount of 0 the loop does nothing.
            ReDim _correlationMatrices.GroupSizes(_correlationMatrices.GroupCount)
            ReDim _correlationMatrices.GroupMeans(_correlationMatrices.GroupCount)
            ReDim _correlationMatrices.GroupNames(_correlationMatrices.GroupCount)

            For LR = 1 To _correlationMatrices.GroupCount
                _correlationMatrices.GroupNames(LR) = _columnTitles(LR)
                ' Mean is sum over size; for example, a sum of 30 over 4 members gives 7.5.
                _correlationMatrices.GroupMeans(LR) = _groupSums(LR) / _groupSizes(LR)
                _correlationMatrices.GroupSizes(LR) = _groupSizes(LR)
            Next LR
        End Sub

        Private Sub BuildFTestPage()
            Dim Buf As String

            ' Width is fixed at 12, unlike BuildPageOne, where it depends on the variable count.
            ReportSettings.PageLayout.OutputWidth = 12
            _reportSection.FirstSectionTitle = 1
            _reportSection.TitleRuler = _rulers(1)
            Call ReportPrinter.WriteTitleBlock(_reportSection)
            Call ReportPrinter.ApplyFormatting(_reportSection, 1, 1)
            'section header
            Call ReportPrinter.SetRulerSixTabStops(_rulers(2), 4, 0.5, 3.5, 4.5, CDbl(5), CDbl(6), CDbl(7), CDbl(8), 0, 1, 1, 0, 0, 0, 0)
            ' Ruler 2's tab stops are applied before the section header and rows are written.
            Call ReportPrinter.ApplyTabStops(_rulers(2), _reportSection)
            Call ReportPrinter.WriteSection(StringTable.GetString(892721), StringTable.GetString(806369), 0, _reportSection)
            Call ReportPrinter.WriteBlankLine(_reportSection)

            Call ReportPrinter.AddSectionEntry(122, 102, _rulerCount, _sectionList)

            ' The last heading cell of the second header row puts fixed text around _titleSuffix.
            Buf = StringTable.GetString(892824) & _titleSuffix & StringTable.GetString(36888)
            Call ReportPrinter.WriteCells(StringTable.GetString(892831), 0, StringTable.GetString(892850), 0, StringTable.GetString(892861), 0, StringTable.GetString(892872), 0, _reportSection)
            Call ReportPrinter.WriteCells(StringTable.GetString(892919), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, Buf, 0, _reportSection)
            Call ReportPrinter.ApplyFormatting(_reportSection, 0, 0)

            ' Choose is 1-based: Faccept 1 prints an empty cell, 2 and 3 print the two strings
            ' also used on page one, and any other value makes Choose return Nothing. FRatio uses
            ' the TS format and FProb the Prob format.
            Call ReportPrinter.WriteCells(StringTable.GetString(892938), 0, ValueFormatter.FormatValue(CDbl(_fTestOne.FRatio), _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(CDbl(_fTestOne.FProb), _numberFormats.Prob), _defaultAlign, Choose(_fTestOne.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _reportSection)
            Call ReportPrinter.WriteCells(StringTable.GetString(893001), 0, ValueFormatter.FormatValue(CDbl(_fTestTwo.FRatio), _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(CDbl(_fTestTwo.FProb), _numberFormats.Prob), _defaultAlign, Choose(_fTestTwo.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _reportSection)
            Call ReportPrinter.WriteCells(StringTable.GetString(893044), 0, ValueFormatter.FormatValue(CDbl(_fTestThree.FRatio), _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(CDbl(_fTestThree.FProb), _numberFormats.Prob), _defaultAlign, Choose(_fTestThree.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _reportSection)
            Call ReportPrinter.WriteCells(StringTable.GetString(893103), 0, ValueFormatter.FormatValue(CDbl(_fTestFour.FRatio), _numberFormats.TS), _defaultAlign, ValueFormatter.FormatValue(CDbl(_fTestFour.FProb), _numberFormats.Prob), _defaultAlign, Choose(_fTestFour.Faccept, "", StringTable.GetString(199621), StringTable.GetString(199614)), 0, _reportSection)
            ' Unlike BuildPageOne, this page ends with two blank lines and no page-break check.
            Call ReportPrinter.WriteBlankLine(_reportSection)
            Call ReportPrinter.WriteBlankLine(_reportSection)
        End Sub

    End Class

End Namespace
