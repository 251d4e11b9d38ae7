' Prints two paged tables of per-row results. The first puts the values for CurrentGroup beside
' those for group 0. The second lists CurrentGroup's values alone and, when DetailFlag is nonzero,
' adds a one-line note built from its coefficients. Both methods use the shared fields
' LineCounter, RowCursor, CellBuffer and ReportHeader, and follow the same loop. When LineCounter
' is zero they reprint the title and column headers, then write one row for each index from 0 to
' MaxIndex. They end a page with footnotes when LineCounter reaches PageLimit or the last row is
' written. Setting LineCounter back to zero at that point makes the next row print the headers
' again.
Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

	Private Sub PrintCoefficientsTable()
		' The output width is set from TargetIndex before anything is printed. For example, a
		' TargetIndex of 3 gives a width of 12.
		ReportSettings.PageLayout.OutputWidth = 9 + TargetIndex
		LineCounter = 0
        ReportPrinter.AddSectionEntry(145, 13, TableNumber, SectionList)
        ReportHeader.FirstSectionTitle = 1
        ' Row 0 fills only the two coefficient cells. Higher rows also fill the fitted and
        ' statistic columns.
        For RowCursor = 0 To MaxIndex
            ' LineCounter is zero on the first row and after each page break, so the header block
            ' is printed once per page.
            If LineCounter = 0 Then
                ReportHeader.TitleRuler = RulerList(7)
                ProgressReporter.DoEvents()
                ReportPrinter.WriteTitleBlock(ReportHeader)
                ReportPrinter.ApplyTabStops(RulerList(1), ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(13) & ReportTitle, 0, ReportHeader)
                ReportPrinter.ApplyTabStops(RulerList(7), ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 1, 0)
                ReportPrinter.WriteRow("", 0, Messages(35), 0, Messages(35), 0, Messages(36), _
                0, Messages(36), 0, Messages(41), _
                0, StringTable.GetString(1182236), 0, ReportHeader)

                ReportPrinter.WriteRow(Messages(11), 0, Messages(41), 0, StringTable.GetString(1182236), _
                0, Messages(41), 0, StringTable.GetString(1182236), _
                0, Messages(45), 0, Messages(45), 0, ReportHeader)

                ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
                ReportPrinter.WriteRow(Messages(7), 0, Messages(44), 0, _
                Messages(44), 0, Messages(44), 0, Messages(44), 0, Messages(46), 0, Messages(46), 0, ReportHeader)

                ReportPrinter.ApplyFormatting(ReportHeader, 0, 0)
            End If
            LineCounter = LineCounter + 1
            ' ReDim without Preserve clears every cell. Because of this, row 0 prints empty cells
            ' 3 to 6 instead of values left over from the previous row.
            ReDim CellBuffer(6)
            ' Odd cells hold CurrentGroup's values and even cells hold group 0's, so each pair
            ' prints side by side.
            CellBuffer(1) = Results(CurrentGroup).Coefficient(RowCursor)
            CellBuffer(2) = Results(0).Coefficient(RowCursor)
            If RowCursor > 0 Then
                CellBuffer(3) = ValueFormatter.FormatValue(Results(CurrentGroup).Fitted(RowCursor), _
                FormatSpecs(1))
                CellBuffer(4) = ValueFormatter.FormatValue(Results(0).Fitted(RowCursor), _
                FormatSpecs(1))
                CellBuffer(5) = Results(CurrentGroup).Statistic(RowCursor)
                CellBuffer(6) = Results(0).Statistic(RowCursor)
            End If
            ReportPrinter.WriteRow(GroupNames(RowCursor), 0, CellBuffer(1), ZeroValue, CellBuffer(2), ZeroValue, CellBuffer(3), ZeroValue, _
            CellBuffer(4), ZeroValue, CellBuffer(5), ZeroValue, CellBuffer(6), ZeroValue, ReportHeader)

            ' Say PageLimit is 20 and MaxIndex is 44. Pages then close after rows 19, 39 and 44.
            ' The R-squared and standard error lines are printed at the foot of every page, not
            ' only the last.
            If LineCounter = ReportSettings.PageLayout.PageLimit Or RowCursor = MaxIndex Then
                ReportPrinter.WriteBlankLine(ReportHeader)
                ReportPrinter.WriteCells(Messages(30), 0, ValueFormatter.FormatValue(Results(CurrentGroup).RSquared, FormatSpecs(3)), ZeroValue, _
                ValueFormatter.FormatValue(Results(0).RSquared, FormatSpecs(3)), ZeroValue, ReportHeader)
                ReportPrinter.WriteCells(StringTable.GetString(843224), 0, ValueFormatter.FormatValue(Results(CurrentGroup).StdError, FormatSpecs(4)), ZeroValue, _
                ValueFormatter.FormatValue(Results(0).StdError, FormatSpecs(4)), ZeroValue, ReportHeader)
                ' Setting LineCounter to zero here makes the next row print the headers again.
                ReportPrinter.WriteBlankLine(ReportHeader) : LineCounter = 0
                WriteFootnotes()
            End If
        Next RowCursor
    End Sub
    Private Sub PrintResidualsTable()

        ReportSettings.PageLayout.OutputWidth = 7 + TargetIndex
        ' A nonzero DetailFlag adds 2 to the width. For example, a TargetIndex of 3 gives 12
        ' instead of 10.
        If DetailFlag <> 0 Then ReportSettings.PageLayout.OutputWidth = ReportSettings.PageLayout.OutputWidth + 2
        LineCounter = 0
        ReportPrinter.AddSectionEntry(146, 3, TableNumber, SectionList)
        ' RowNote builds up across all pages, so it is cleared once before the loop and not at
        ' each page break.
        RowNote = ""
        ReportHeader.FirstSectionTitle = 1
        For RowCursor = 0 To MaxIndex
            If LineCounter = 0 Then
                ReportHeader.TitleRuler = RulerList(7)
                ReportPrinter.WriteTitleBlock(ReportHeader)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(RulerList(1), ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
                ReportPrinter.WriteSectionTitle(Messages(3) & ReportTitle, 0, ReportHeader)

                ReportPrinter.ApplyTabStops(RulerList(7), ReportHeader)
                ReportPrinter.ApplyFormatting(ReportHeader, 1, 0)

                ' This table has four value columns, where the comparison table has six, and it
                ' shows only CurrentGroup.
                ReportPrinter.WriteCells("", 0, "", 0, "", 0, Messages(36), 0, ReportHeader)
                ReportPrinter.WriteCells(Messages(11), 0, Messages(42), 0, _
                Messages(45), 0, Messages(42), 0, ReportHeader)

                ReportPrinter.ApplyFormatting(ReportHeader, 1, 1)
                ReportPrinter.WriteRow(Messages(7), 0, Messages(43), 0, _
                Messages(46), 0, Messages(43), 0, StringTable.GetString(1182245), 0, ReportHeader)

                ReportPrinter.ApplyFormatting(ReportHeader, 0, 0)
            End If
            LineCounter = LineCounter + 1
            ReDim CellBuffer(6)
            CellBuffer(1) = Results(CurrentGroup).Coefficient(RowCursor)
            If RowCursor > 0 Then
                CellBuffer(2) = Results(CurrentGroup).Statistic(RowCursor)
                CellBuffer(3) = ValueFormatter.FormatValue(Results(CurrentGroup).Fitted(RowCursor), _
                FormatSpecs(1))
                CellBuffer(4) = ValueFormatter.FormatValue(Results(CurrentGroup).Deviation(RowCursor), FormatSpecs(5))
            End If
            ' The note starts with the row 0 coefficient on its own. Each later coefficient is
            ' appended followed by a separator string and that row's group name.
            If DetailFlag <> 0 Then
                If RowCursor = 0 Then
                    ' When ZeroValue is 2, each coefficient passes through CSng. It is then
                    ' written at single precision, so it uses fewer digits than the plain CStr
                    ' form.
                    If ZeroValue = 2 Then
                        RowNote = CStr(CSng(Results(CurrentGroup).Coefficient(RowCursor)))
                    Else
                        RowNote = CStr(Results(CurrentGroup).Coefficient(RowCursor))
                    End If
                Else
                    ' If the note is still empty at this point, this term is the first text, so it
                    ' is written without the joining string used for non-negative terms.
                    If Len(RowNote) = 0 Then
                        If ZeroValue = 2 Then
                            RowNote = CStr(CSng(Results(CurrentGroup).Coefficient(RowCursor))) + StringTable.GetString(193246) + GroupNames(RowCursor)
                        Else
                            RowNote = CStr(Results(CurrentGroup).Coefficient(RowCursor)) + StringTable.GetString(193246) + GroupNames(RowCursor)
                        End If
                    Else
                        ' The joining string is added only before coefficients that are zero or
                        ' positive. A negative coefficient is appended with no joining string.
                        If Results(CurrentGroup).Coefficient(RowCursor) >= 0 Then RowNote = RowNote + StringTable.GetString(433444)
                        If ZeroValue = 2 Then
                            RowNote = RowNote + CStr(CSng(Results(CurrentGroup).Coefficient(RowCursor))) + StringTable.GetString(193246) + GroupNames(RowCursor)
                        Else
                            RowNote = RowNote + CStr(Results(CurrentGroup).Coefficient(RowCursor)) + StringTable.GetString(193246) + GroupNames(RowCursor)
                        End If
                    End If
                End If
            End If

            ReportPrinter.WriteRow(GroupNames(RowCursor), 0, CellBuffer(1), ZeroValue, CellBuffer(2), ZeroValue, CellBuffer(3), ZeroValue, _
            CellBuffer(4), ZeroValue, ReportHeader)

            ' Unlike the comparison table, a page here closes with a blank line and footnotes but
            ' no summary lines.
            If LineCounter = ReportSettings.PageLayout.PageLimit Or RowCursor = MaxIndex Then
                LineCounter = 0
                ReportPrinter.WriteBlankLine(ReportHeader)
                WriteFootnotes()
            End If
        Next RowCursor
        ' The note is written once, after all pages, and then cleared so the next call starts with
        ' an empty note.
        If DetailFlag <> 0 Then
            ReportPrinter.WriteCells(StringTable.GetString(584088), 0, ReportHeader)
            ReportPrinter.WriteCells(RowNote, 0, ReportHeader)
            ReportPrinter.WriteBlankLine(ReportHeader)
            RowNote = ""
        End If
    End Sub
End Class
End Namespace
