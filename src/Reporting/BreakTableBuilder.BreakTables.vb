' Prints a break table: a heading block with one column caption per break variable plus a closing
' caption, then one row per break. BuildBreakTables calls WriteHeader before the first row and
' again whenever the page is nearly full, so the captions repeat on each page. Both routines pick
' the ruler and the row call from NumVars, which must be 1 to 6. ComputeBounds works on its own:
' it reads a 2x2 block of numbers from InputGrid and passes it to Options.
Namespace Reporting

    Partial Friend NotInheritable Class BreakTableBuilder

#Region " Class Term Declarations "

#End Region

#Region " Section Title "

        Private Sub WriteHeader()

            ' The title block is laid out on the first ruler, whatever the number of variables.
            Header.TitleRuler = _rulers(1)
            ProgressReporter.DoEvents()
            ReportPrinter.WriteTitleBlock(Header)

            ReportPrinter.ApplyFormatting(Header, 1, 1)
            ReportPrinter.WriteSectionHeader(StringTable.GetString(626900), Heading, 0, Header)
            ReportPrinter.WriteBlankLine(Header)

            ReportPrinter.ApplyFormatting(Header, 1, 1)

            ' The ruler index equals NumVars, so the tab stops match the cell count; the final
            ' cell is a fixed string-table caption over the Title column. Any other NumVars writes
            ' no captions.
            Select Case BreakParams(1).NumVars
                Case Is = 1
                    ReportPrinter.ApplyTabStops(_rulers(1), Header)
                    ReportPrinter.WriteCells(Factors(1).VarName, 0, StringTable.GetString(623777), 0, Header)

                Case Is = 2
                    ReportPrinter.ApplyTabStops(_rulers(2), Header)
                    ReportPrinter.WriteCells(Factors(1).VarName, 0, Factors(2).VarName, 0, StringTable.GetString(623777), 0, Header)

                Case Is = 3
                    ReportPrinter.ApplyTabStops(_rulers(3), Header)
                    ReportPrinter.WriteCells(Factors(1).VarName, 0, Factors(2).VarName, 0, Factors(3).VarName, 0, StringTable.GetString(623777), 0, Header)

                Case Is = 4
                    ReportPrinter.ApplyTabStops(_rulers(4), Header)
                    ReportPrinter.WriteRow(Factors(1).VarName, 0, Factors(2).VarName, 0, Factors(3).VarName, 0, Factors(4).VarName, 0, StringTable.GetString(623777), 0, Header)

                Case Is = 5
                    ReportPrinter.ApplyTabStops(_rulers(5), Header)
                    ReportPrinter.WriteRow(Factors(1).VarName, 0, Factors(2).VarName, 0, Factors(3).VarName, 0, Factors(4).VarName, 0, Factors(5).VarName, 0, StringTable.GetString(623777), 0, Header)

                Case Is = 6
                    ReportPrinter.ApplyTabStops(_rulers(6), Header)
                    ReportPrinter.WriteRow(Factors(1).VarName, 0, Factors(2).VarName, 0, Factors(3).VarName, 0, Factors(4).VarName, 0, Factors(5).VarName, 0, Factors(6).VarName, 0, StringTable.GetString(623777), 0, Header)

            End Select

            'Make sure to reset this back to the default!!
            Header.Underline = 0
            Header.Bold = 0

        End Sub

#End Region

#Region " Main Procedures "

        Private Sub BuildBreakTables()

            If (BreakParams(1).NumVars > 6) Then
                'If there are more than 6, then we don't have room to write them all on the
                'screen. Thus, we simply won't write the report
                Exit Sub
            End If

            ' Set before the first WriteHeader call; rows printed later never reset it.
            Header.FirstSectionTitle = 1

            WriteHeader()

            ' Indexes start at 1, so row 0 and column 0 of this array stay unused.
            Dim vd(BreakParams(1).NumVars, BreakParams(1).NumBreaks) As Object
            Dim xyb As Integer

            For Stepping = 1 To BreakParams(1).NumBreaks
                ' Runs once per break. When CurrentPage + 2 >= PageLimit the header is written
                ' again, so 58 + 2 against a limit of 60 repeats it, and a title never ends up
                ' alone at the foot of a page.
                ReportSettings.PageLayout.OutputWidth = 1

                'Determine whether it's necessary to ensure that the title and next line are printed together
                If (ReportSettings.PageLayout.CurrentPage + 2 >= ReportSettings.PageLayout.PageLimit) Then WriteHeader()

                ' The row's last cell is the break's weight, formatted using the first group name.
                Title = ValueFormatter.FormatValue(Weights(Stepping), GroupNames(1))

                For xyb = 1 To BreakParams(1).NumVars
                    ' An empty source cell prints as Prefix, so no column in the row is left
                    ' blank.
                    If (SourceGrid(xyb, Stepping) = "") Then
                        'A blank field has been read in.
                        vd(xyb, Stepping) = Prefix
                    Else
                        vd(xyb, Stepping) = SourceGrid(xyb, Stepping)
                    End If
                Next xyb

                ' Same dispatch as the header, so each row lines up with the tab stops set there;
                ' every cell uses DoubleFlag.
                Select Case BreakParams(1).NumVars
                    Case Is = 1
                        ReportPrinter.WriteCells(vd(1, Stepping), DoubleFlag, Title, DoubleFlag, Header)


                    Case Is = 2
                        ReportPrinter.WriteCells(vd(1, Stepping), DoubleFlag, vd(2, Stepping), DoubleFlag, Title, DoubleFlag, Header)


                    Case Is = 3
                        ReportPrinter.WriteCells(vd(1, Stepping), DoubleFlag, vd(2, Stepping), DoubleFlag, vd(3, Stepping), DoubleFlag, Title, DoubleFlag, Header)


                    Case Is = 4
                        ReportPrinter.WriteRow(vd(1, Stepping), DoubleFlag, vd(2, Stepping), DoubleFlag, vd(3, Stepping), DoubleFlag, vd(4, Stepping), DoubleFlag, Title, DoubleFlag, Header)


                    Case Is = 5
                        ReportPrinter.WriteRow(vd(1, Stepping), DoubleFlag, vd(2, Stepping), DoubleFlag, vd(3, Stepping), DoubleFlag, vd(4, Stepping), DoubleFlag, vd(5, Stepping), DoubleFlag, Title, DoubleFlag, Header)


                    Case Is = 6
                        ReportPrinter.WriteRow(vd(1, Stepping), DoubleFlag, vd(2, Stepping), DoubleFlag, vd(3, Stepping), DoubleFlag, vd(4, Stepping), DoubleFlag, vd(5, Stepping), DoubleFlag, vd(6, Stepping), DoubleFlag, Title, DoubleFlag, Header)

                End Select
            Next Stepping
            ' The full table is dropped once every row is printed.
            vd = New Object(0, 0) {}
        End Sub

        Private Sub ComputeBounds()
            ' CInt of a Boolean gives -1 for True and 0 for False; SelectInt turns whether
            ' InputGrid(1,1) and InputGrid(2,0) are empty into the offsets Repeat and LineCount.
            Repeat = BreakVariableLoader.SelectInt(CInt(InputGrid(1, 1) = ""), 1, 0)
            LineCount = BreakVariableLoader.SelectInt(CInt(InputGrid(2, 0) = ""), 1, 0)

            ' Runs only when the grid is exactly two rows and two columns past those offsets.
            If (LastColumn = 3 + Repeat) And (RowTotal = 3 + LineCount) Then
                [Variant] = 1 + LineCount
                Stage = 1 + Repeat

                ' The +1 and -1 cancel. With both offsets 0, Variant and Stage are 1, so the cells
                ' read InputGrid(2,1), (2,2), (3,1) and (3,2). CDbl fails on text that is not
                ' numeric.
                ColorSetting.Cell11 = CDbl(InputGrid([Variant] + 1, Stage + 1 - 1))
                ColorSetting.Cell12 = CDbl(InputGrid([Variant] + 1, Stage + 1 + 1 - 1))
                ColorSetting.Cell21 = CDbl(InputGrid([Variant] + 1 + 1, Stage + 1 - 1))
                ColorSetting.Cell22 = CDbl(InputGrid([Variant] + 1 + 1, Stage + 1 + 1 - 1))

                ' Runs only inside the size check, so a grid of any other shape leaves the current
                ' setting unchanged.
                Options.ApplyColorSetting(ColorSetting)

            End If
        End Sub

#End Region

    End Class

End Namespace
