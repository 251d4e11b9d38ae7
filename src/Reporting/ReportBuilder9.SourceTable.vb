' Builds one section of the report as a table: a title block, two header rows, then seven data
' rows, each made of a label and five formatted values. Every value row takes a variance-like
' quantity (an element of Samples08, Samples02 or Samples09, or a scalar Real field) and prints
' its square root scaled by Real35, plus two percentages of the middle column relative to Real15.
' The values come from shared class fields filled before this runs, and all output goes through
' ReportPrinter, which advances CurrentHeight as each line is written. A closing sentence is
' picked by comparing the square-root ratio from one row with fixed thresholds.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder9
        ''' <summary>
        ''' Reads class state and writes to the report, so the Samples arrays and Real fields must
        ''' be filled first. Each Samples array must have at least four elements past index zero,
        ''' since indices 1 to 4 are read.
        ''' </summary>
        Private Sub BuildSectionTable()
            ReportSettings.PageLayout.OutputWidth = 11
            Number23 = 0
            'Title Page
            CurrentHeight.TitleRuler = Rulers(1)
            ReportPrinter.WriteTitleBlock(CurrentHeight)
            ReportPrinter.ApplyTabStops(Rulers(8), CurrentHeight)
            ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
            CurrentHeight.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(Labels06(2), 0, CurrentHeight)
            ReportPrinter.AddSectionEntry(2, 2, Number74, SectionLists)
            ReportPrinter.ApplyFormatting(CurrentHeight, 1, 0)

            ' The confidence figure in the first header row is built from Real30. For example,
            ' Real30 = 0.05 gives CStr(100 * 0.95) = "95" inside both column headings.
            ReportPrinter.WriteRow("", 0, StringTable.GetString(416322) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, Real35, Number95, StringTable.GetString(416393) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, StringTable.GetString(1070339), 0, StringTable.GetString(804509), 0, CurrentHeight)

            ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
            ReportPrinter.WriteRow(Labels06(30), 0, Labels06(10), 0, StringTable.GetString(670495), 0, Labels06(10), 0, StringTable.GetString(808542), 0, StringTable.GetString(1070479), 0, CurrentHeight)
            ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)

            ' Each ReDim without Preserve discards the previous row's strings, so no cell carries
            ' over from the row above. Index 0 is never used.
            ReDim Payloads01(6)
            Payloads01(1) = Text15
            ' Columns 2 to 4 are each computed as Sqrt(variance) * Real35. For example,
            ' Samples08(1) = 4 and Real35 = 1.96 give 2 * 1.96 = 3.92, formatted with Labels01(1).
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(1)) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(1)) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(1)) * Real35, Labels01(1))
            ' Column 5 is the square root of this row's share of Real15, and column 6 is the share
            ' itself, both as percentages. For example, Samples02(1) = 0.25 and Real15 = 1 give 50
            ' and 25.
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Samples02(1) / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Samples02(1) / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

            ReDim Payloads01(6)
            Payloads01(1) = StringTable.GetString(1070504)
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(2)) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(2)) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(2)) * Real35, Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Samples02(2) / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Samples02(2) / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

            ReDim Payloads01(6)
            Payloads01(1) = StringTable.GetString(1070316)
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(3)) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(3)) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(3)) * Real35, Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Samples02(3) / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Samples02(3) / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

            ReDim Payloads01(7)
            Payloads01(1) = StringTable.GetString(1070375)
            ' This row takes scalar fields instead of array elements, but the
            ' square-root-times-Real35 pattern and the Real15 percentages are the same as in the
            ' other rows.
            Payloads01(2) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real23), Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real24), Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Real35 * Math.Sqrt(Real22), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Real24 / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Real24 / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, Payloads01(7), Number95, CurrentHeight)

            ReDim Payloads01(6)
            Payloads01(1) = StringTable.GetString(1070406)
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Samples08(4)) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Samples02(4)) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Samples09(4)) * Real35, Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Samples02(4) / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Samples02(4) / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

            ReDim Payloads01(6)
            Payloads01(1) = StringTable.GetString(1070433)
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Real20) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Real21) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Real19) * Real35, Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(100 * Math.Sqrt(Real21 / Real15), Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100 * Real21 / Real15, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)

            ' The last data row uses Real15 itself in the middle column, so its share is Real15 /
            ' Real15 = 1. Both percentages are therefore written directly as 100.
            ReDim Payloads01(6)
            Payloads01(1) = StringTable.GetString(1070448)
            Payloads01(2) = ValueFormatter.FormatValue(Math.Sqrt(Real14) * Real35, Labels01(1))
            Payloads01(3) = ValueFormatter.FormatValue(Math.Sqrt(Real15) * Real35, Labels01(1))
            Payloads01(4) = ValueFormatter.FormatValue(Math.Sqrt(Real13) * Real35, Labels01(1))
            ' If this constant changes, it should stay equal to the ratio the other rows would
            ' give for Real15, which is 100.
            Payloads01(5) = ValueFormatter.FormatValue(100.0, Labels01(2))
            Payloads01(6) = ValueFormatter.FormatValue(100.0, Labels01(2))
            ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)
            ReportPrinter.WriteBlankLine(CurrentHeight)

            ' The ratio from the Real21 row picks one closing sentence. For example, Real21 = 0.02
            ' and Real15 = 1 give Sqrt(0.02) ≈ 0.141, which fails the first test and passes the
            ' second, so Labels06(51) is printed.
            If Math.Sqrt(Real21 / Real15) < 0.1 Then
                ReportPrinter.WriteCells(Labels06(50), 0, CurrentHeight)
            ElseIf Math.Sqrt(Real21 / Real15) < 0.2 Then
                ReportPrinter.WriteCells(Labels06(51), 0, CurrentHeight)
            ElseIf Math.Sqrt(Real21 / Real15) < 0.3 Then
                ReportPrinter.WriteCells(Labels06(52), 0, CurrentHeight)
            Else
                ReportPrinter.WriteCells(Labels06(53), 0, CurrentHeight)
                ReportPrinter.WriteCells(Labels06(54), 0, CurrentHeight)
            End If
            ' A final blank line separates this section from whatever the caller writes next.
            ReportPrinter.WriteBlankLine(CurrentHeight)
        End Sub
    End Class
End Namespace
