' Writes one table of the report: a header block, then up to seven rows. Each row shows a value,
' its percentage of a total, its square root, two more square-root columns and a square-root
' ratio. Every ReportPrinter call gets the shared CurrentHeight object, so each step works on the
' same layout state. Number117 picks one of two layouts. When it is zero, the rows come from
' Samples02, Samples08, Samples09 and several Real fields, measured against Real15. Otherwise
' three figures are derived into Samples03 and only four data rows are written.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

    ''' <summary>
    ''' Sets the page and title layout, writes the header rows under header formatting, then builds
    ''' each data row in Payloads01 indices 1 to 7. Each row goes to WriteRow as seven pairs of text
    ''' and format value.
    ''' </summary>
    Private Sub WriteVarianceTable()
        ' The width is set before the title block and tab stops below are written with
        ' CurrentHeight.
        ReportSettings.PageLayout.OutputWidth = 11
        ' Number23 is reset on every call, so no value from an earlier table carries into this
        ' one.
        Number23 = 0
        ' Rulers(1) is placed on CurrentHeight as the title ruler before WriteTitleBlock is
        ' called. Rulers(5) then supplies the column tab stops.
        CurrentHeight.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(CurrentHeight)
        ReportPrinter.ApplyTabStops(Rulers(5), CurrentHeight)

        ' Header formatting is switched on with 1,1 here and back to 0,0 after the header rows, so
        ' only the header rows carry it.
        ReportPrinter.ApplyFormatting(
            CurrentHeight,
            1,
            1)
        CurrentHeight.FirstSectionTitle = 1
        ReportPrinter.WriteSectionTitle(StringTable.GetString(846830), 0, CurrentHeight)

        ' Registers this section in SectionLists with Number74 before any row is written.
        ReportPrinter.AddSectionEntry(3, 3, Number74, SectionLists)
        ' The header rows depend on the layout. When Number117 is zero, three header rows are
        ' written, and the fifth and sixth cells embed 100*(1-Real30) as text; for example, Real30
        ' = 0.25 puts "75" between the two string pieces.
        If Number117 = 0 Then
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(416322) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, StringTable.GetString(416393) & CStr(100 * (1 - Real30)) & StringTable.GetString(29085), 0, "", 0, CurrentHeight)
            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(1070339), 0, StringTable.GetString(128886), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, StringTable.GetString(1070339), 0, CurrentHeight)
            ReportPrinter.WriteRow(Labels06(30), 0, StringTable.GetString(463147), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(1070354), 0, StringTable.GetString(1070354), 0, StringTable.GetString(670495), 0, CurrentHeight)
        Else
            ' In the other layout there are two header rows. The fifth cell shows Real35 formatted
            ' with Number95, and the seventh stays blank because this layout fills no seventh
            ' value.
            ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(1070339), 0, StringTable.GetString(128886), 0, Real35, Number95, StringTable.GetString(1070339), 0, "", 0, CurrentHeight)
            ReportPrinter.WriteRow(Labels06(30), 0, StringTable.GetString(463147), 0, StringTable.GetString(463147), 0, StringTable.GetString(811639), 0, StringTable.GetString(670495), 0, StringTable.GetString(670495), 0, "", 0, CurrentHeight)
        End If

        ReportPrinter.ApplyFormatting(
            CurrentHeight,
            0,
            0)

        ' ReDim drops the previous row, so each row starts with every cell Nothing. Index 0 is
        ' never used; the cells are indices 1 to 7.
        ReDim Payloads01(7)
        Payloads01(1) = Text15
        ' In the zero layout, column 2 is the value, 3 its percentage of Real15 and 4 its square
        ' root. Columns 5 and 6 are square roots of the matching Samples08 and Samples09 entries,
        ' and 7 is 100*sqrt(value/Real15). Example: Samples02(1)=4 and Real15=16 give 4, 25, 2 and
        ' 50.
        If Number117 = 0 Then
            Payloads01(2) = ValueFormatter.FormatValue(Samples02(1), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples02(1)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples08(1)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples09(1)), Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples02(1) / Real15), Labels01(2))
            ' Column 3 is assigned last but lands in its own slot, so the assignment order does
            ' not change the output.
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples02(1) / Real15, Labels01(2))
        Else
            ' In the other layout, Samples03(1) is (Real07-Real06)/_dimensions(3), Samples03(2)
            ' copies Samples02(4), and Samples03(3) is their sum. That sum is the total behind
            ' every percentage in this layout. Example: Real07=30, Real06=10, _dimensions(3)=4 and
            ' Samples02(4)=15 give 5, 15 and 20. The later rows of this layout read these entries,
            ' so they must be filled here.
            Samples03(1) = (Real07 - Real06) / _dimensions(3)
            Samples03(2) = Samples02(4)
            Samples03(3) = Samples03(1) + Samples03(2)
            Payloads01(2) = ValueFormatter.FormatValue(Samples03(1), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples03(1)), Labels01(1))
            ' Column 5 scales the square root by Real35, the value shown in the header above it.
            ' Column 6 holds 100*sqrt(part/total), and column 7 stays Nothing. With the numbers
            ' above, column 3 is 25, column 4 is about 2.236 and column 6 is 50.
            Payloads01(5) = ValueFormatter.FormatValue(Real35 * System.Math.Sqrt(Samples03(1)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples03(1) / Samples03(3)),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples03(1) / Samples03(3),
                                                       Labels01(2))
        End If

        ' The label cell is paired with format 0; every numeric cell is paired with Number95.
        ReportPrinter.WriteRow(
            Payloads01(1),
            0,
            Payloads01(2),
            Number95,
            Payloads01(3),
            Number95,
            Payloads01(4),
            Number95,
            Payloads01(5),
            Number95,
            Payloads01(6),
            Number95,
            Payloads01(7),
            Number95,
            CurrentHeight)

        ' Only the zero layout writes this row and the next two, which use Text16, Samples02(3),
        ' and Real24 with Real23 and Real22. The other layout skips all three.
        If Number117 = 0 Then
            ReDim Payloads01(7)
            Payloads01(1) = Text16
            Payloads01(2) = ValueFormatter.FormatValue(Samples02(2), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples02(2)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples08(2)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples09(2)), Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples02(2) / Real15),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples02(2) / Real15,
                                                       Labels01(2))
            ReportPrinter.WriteRow(
                Payloads01(1),
                0,
                Payloads01(2),
                Number95,
                Payloads01(3),
                Number95,
                Payloads01(4),
                Number95,
                Payloads01(5),
                Number95,
                Payloads01(6),
                Number95,
                Payloads01(7),
                Number95,
                CurrentHeight)
        End If

        If Number117 = 0 Then
            ReDim Payloads01(7)
            Payloads01(1) = StringTable.GetString(1070316)
            Payloads01(2) = ValueFormatter.FormatValue(Samples02(3), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples02(3)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples08(3)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples09(3)), Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples02(3) / Real15),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples02(3) / Real15,
                                                       Labels01(2))
            ReportPrinter.WriteRow(
                Payloads01(1),
                0,
                Payloads01(2),
                Number95,
                Payloads01(3),
                Number95,
                Payloads01(4),
                Number95,
                Payloads01(5),
                Number95,
                Payloads01(6),
                Number95,
                Payloads01(7),
                Number95,
                CurrentHeight)
        End If

        ' These figures come from Real24, Real23 and Real22 rather than array entries, but each
        ' column is computed as in the rows above.
        If Number117 = 0 Then
            ReDim Payloads01(7)
            Payloads01(1) = StringTable.GetString(1070375)
            Payloads01(2) = ValueFormatter.FormatValue(Real24, Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Real24), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Real23), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Real22),
                                                       Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Real24 / Real15),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Real24 / Real15,
                                                       Labels01(2))
            ReportPrinter.WriteRow(
                Payloads01(1),
                0,
                Payloads01(2),
                Number95,
                Payloads01(3),
                Number95,
                Payloads01(4),
                Number95,
                Payloads01(5),
                Number95,
                Payloads01(6),
                Number95,
                Payloads01(7),
                Number95,
                CurrentHeight)
        End If

        ' This row is written in both layouts. When Number117 is zero it shows Samples02(4) with
        ' its Samples08 and Samples09 partners. Otherwise it shows Samples03(2), which holds the
        ' same Samples02(4) value, with percentages taken against Samples03(3).
        ReDim Payloads01(7)
        Payloads01(1) = StringTable.GetString(1070406)
        If Number117 = 0 Then
            Payloads01(2) = ValueFormatter.FormatValue(Samples02(4), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples02(4)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples08(4)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples09(4)),
                                                       Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples02(4) / Real15),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples02(4) / Real15,
                                                       Labels01(2))
        Else
            Payloads01(2) = ValueFormatter.FormatValue(Samples03(2), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples03(2)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(Real35 * System.Math.Sqrt(Samples03(2)),
                                                       Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples03(2) / Samples03(3)),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples03(2) / Samples03(3),
                                                       Labels01(2))
        End If
        ReportPrinter.WriteRow(
            Payloads01(1),
            0,
            Payloads01(2),
            Number95,
            Payloads01(3),
            Number95,
            Payloads01(4),
            Number95,
            Payloads01(5),
            Number95,
            Payloads01(6),
            Number95,
            Payloads01(7),
            Number95,
            CurrentHeight)

        ' This row is written in both layouts, but its test is inverted, so the first branch is
        ' the non-zero layout. That branch shows the same Samples03(2) figures as the previous
        ' row, while the zero layout uses Real21, Real20 and Real19.
        ReDim Payloads01(7)
        Payloads01(1) = StringTable.GetString(1070433)
        If Number117 <> 0 Then
            Payloads01(2) = ValueFormatter.FormatValue(Samples03(2), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples03(2)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(Real35 * System.Math.Sqrt(Samples03(2)),
                                                       Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples03(2) / Samples03(3)),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples03(2) / Samples03(3),
                                                       Labels01(2))
        Else
            Payloads01(2) = ValueFormatter.FormatValue(Real21, Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Real21), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Real20), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Real19),
                                                       Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Real21 / Real15),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Real21 / Real15,
                                                       Labels01(2))
        End If
        ReportPrinter.WriteRow(
            Payloads01(1),
            0,
            Payloads01(2),
            Number95,
            Payloads01(3),
            Number95,
            Payloads01(4),
            Number95,
            Payloads01(5),
            Number95,
            Payloads01(6),
            Number95,
            Payloads01(7),
            Number95,
            CurrentHeight)

        ' In the zero layout, this total row shows Real15 with Real14 and Real13. Both percentage
        ' columns are the literal 100, since Real15 is the divisor for every other row.
        ReDim Payloads01(7)
        Payloads01(1) = StringTable.GetString(1070448)
        If Number117 = 0 Then
            Payloads01(2) = ValueFormatter.FormatValue(Real15, Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Real15), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(System.Math.Sqrt(Real14), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(System.Math.Sqrt(Real13),
                                                       Labels01(1))
            Payloads01(7) = ValueFormatter.FormatValue(100.0,
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100.0,
                                                       Labels01(2))
        Else
            ' In the other layout the total is Samples03(3), and its ratios divide that value by
            ' itself, which gives 100 when it is non-zero.
            Payloads01(2) = ValueFormatter.FormatValue(Samples03(3), Labels01(3))
            Payloads01(4) = ValueFormatter.FormatValue(System.Math.Sqrt(Samples03(3)), Labels01(1))
            Payloads01(5) = ValueFormatter.FormatValue(Real35 * System.Math.Sqrt(Samples03(3)), Labels01(1))
            Payloads01(6) = ValueFormatter.FormatValue(100 * System.Math.Sqrt(Samples03(3) / Samples03(3)),
                                                       Labels01(2))
            Payloads01(3) = ValueFormatter.FormatValue(100 * Samples03(3) / Samples03(3),
                                                       Labels01(2))

        End If
        ReportPrinter.WriteRow(
            Payloads01(1),
            0,
            Payloads01(2),
            Number95,
            Payloads01(3),
            Number95,
            Payloads01(4),
            Number95,
            Payloads01(5),
            Number95,
            Payloads01(6),
            Number95,
            Payloads01(7),
            Number95,
            CurrentHeight)

        ' A blank line follows the last row, separating this table from whatever is printed next.
        ReportPrinter.WriteBlankLine(CurrentHeight)

    End Sub

End Class
End Namespace
