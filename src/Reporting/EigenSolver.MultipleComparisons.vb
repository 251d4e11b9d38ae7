' Writes pairwise group-mean comparison tables into a report, with the layout chosen by the cell's
' ReportType (23 to 26) after Prepare has set up the cell. Each branch reads the cell's group
' names, counts and means. Types 23 to 25 also use the mean square error to build intervals. Each
' row goes into a seven-slot array (slot 0 unused) that is handed to ReportPrinter. A local flag o
' makes PrintTicket run before the first row and again after any row that leaves the current page
' at or beyond PageLayout.PageLimit, and WriteRecordFields closes each block.
Namespace Reporting
Partial Module EigenSolver

    ''' <summary>
    ''' All inputs come from cell; group arrays are read from index 1 to GroupCount. Any ReportType
    ''' other than 23 to 26 runs Prepare and writes nothing.
    ''' </summary>
    Public Sub RunReport(ByRef cell As LayoutModel.LayoutCell, ByRef report As ReportTypes.HeType)
        Prepare(cell)
        Dim i2 As Integer
        Dim h As Double
        Select Case cell.ReportType

            ' Type 23: each group i in turn is the reference, and every other group j gets one row
            ' comparing its mean against group i.
            Case 23

                For i = 1 To cell.GroupCount
                    cell.CurrentGroup = i
                    ' o is reset for every reference group, so PrintTicket runs again at the start
                    ' of each reference block.
                    Dim o As Integer = 0
                    For j = 1 To cell.GroupCount
                        i2 = j
                        If i <> i2 Then
                            If o = 0 Then
                                PrintTicket(cell, report)
                            End If
                            o = 1

                            Dim s(7) As Object
                            s(1) = cell.GroupNames(i2)
                            s(2) = cell.GroupCounts(i2)
                            s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i2), cell.MeanFormat)

                            ' The sign is other minus reference, so a positive DIF means group j's
                            ' mean is higher.
                            Dim DIF As Double = cell.GroupMeans(i2) - cell.GroupMeans(i)

                            Dim x, y, z As Double
                            If cell.MeanSquareError > 0 Then
                                ' Half-width is sqrt(MSE*(1/nj+1/ni)) times the reference group's
                                ' one-sided value. Example: MSE 4, both counts 8, value 2 gives
                                ' sqrt(4*0.25)*2 = 2, so DIF 3 yields the interval 1 to 5.
                                x = Math.Sqrt(cell.MeanSquareError * (1 / cell.GroupCounts(i2) + 1 / cell.GroupCounts(i)))
                                x = x * Math.Abs(cell.OneSidedValues(i))
                                y = DIF - x
                                z = DIF + x

                                ' A flag goes in s(7) only when the whole interval lies below zero
                                ' or above zero. The 1 to 5 example takes the second string; an
                                ' interval that contains zero leaves s(7) empty.
                                If z < 0 Then s(7) = StringTable.GetString(352833)
                                If y > 0 Then s(7) = StringTable.GetString(42260)
                            Else
                                ' With a zero or negative mean square error no width is computed,
                                ' both bounds get the same large negative constant, and s(7) stays
                                ' empty.
                                y = -1.7E+308
                                z = -1.7E+308
                            End If

                            s(4) = ValueFormatter.FormatValue(y, cell.MeanFormat)
                            s(5) = ValueFormatter.FormatValue(DIF, cell.MeanFormat)
                            s(6) = ValueFormatter.FormatValue(z, cell.MeanFormat)

                            ' A label wider than LabelWidth goes on its own line, and the numbers
                            ' follow on a second line with an empty label cell.
                            If Len(s(1)) <= cell.LabelWidth Then
                                Call ReportPrinter.WriteRow(s(1), 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                            Else
                                Call ReportPrinter.WriteCells(s(1), 0, report)
                                Call ReportPrinter.WriteRow("", 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                            End If
                            ' Once the page count reaches the limit, clearing o makes the next row
                            ' print the ticket first.
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then o = 0

                        End If
                    Next j

                    ' In this type the record fields follow every reference group's block, not
                    ' only the end of the table.
                    Call WriteRecordFields(cell, report)
                Next i

            ' Type 24 first pass: p(i) becomes the smallest of DIF + width*|TwoSidedValues(i)|
            ' over all other groups, floored at zero.
            Case 24

                Dim o As Integer = 0
                Dim p(cell.GroupCount) As Double
                For i = 1 To cell.GroupCount
                    ' Starting at +1.7E+308 ensures the first computed h replaces it.
                    p(i) = Math.Abs(-1.7E+308)
                    For j = 1 To cell.GroupCount
                        If i <> j Then
                            Dim DIF As Double = cell.GroupMeans(i) - cell.GroupMeans(j)
                            If cell.MeanSquareError > 0 Then
                                Dim x As Double = Math.Sqrt(cell.MeanSquareError * (1 / cell.GroupCounts(j) + 1 / cell.GroupCounts(i)))
                                h = DIF + x * Math.Abs(cell.TwoSidedValues(i))
                                If h < p(i) Then p(i) = h
                                ' Example: means 10 and 7, counts 4 and 4, MSE 2 give a width of
                                ' 1; with a two-sided value of 2.5, p(1) = 3+2.5 = 5.5, and p(2) =
                                ' -3+2.5 = -0.5, which is floored to 0.
                                If p(i) < 0 Then p(i) = 0
                            Else
                                p(i) = -1.7E+308
                            End If
                        End If
                    Next j
                Next i

                ' The second pass needs every p value from the first pass, because the lower bound
                ' for group i reads p(j) of the other groups.
                For i = 1 To cell.GroupCount
                    If o = 0 Then
                        PrintTicket(cell, report)
                    End If
                    o = 1

                    Dim hub, zzzb, zzza As Double

                    ' hub tracks the smallest difference mean(i) minus mean(j) over the other
                    ' groups, starting from the largest finite constant.
                    hub = Math.Abs(-1.7E+308)

                    ' zzzb starts at 0 and is only ever lowered, so it stays at or below zero.
                    zzzb = 0
                    Dim s(7) As Object

                    s(1) = cell.GroupNames(i)
                    s(2) = cell.GroupCounts(i)
                    s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i), cell.MeanFormat)

                    For j = 1 To cell.GroupCount
                        If i <> j Then
                            Dim DIF As Double = cell.GroupMeans(i) - cell.GroupMeans(j)
                            If DIF < hub Then hub = DIF
                            If cell.MeanSquareError > 0 Then
                                ' Only competitors whose upper bound p(j) is positive lower the
                                ' bound; each uses the competitor's own two-sided value.
                                If p(j) > 0 Then
                                    Dim x As Double = Math.Sqrt(cell.MeanSquareError * (1 / cell.GroupCounts(j) + 1 / cell.GroupCounts(i)))
                                    zzza = DIF - x * Math.Abs(cell.TwoSidedValues(j))
                                    If zzzb > zzza Then zzzb = zzza
                                    If zzzb > 0 Then zzzb = 0
                                End If
                            Else
                                zzzb = -1.7E+308
                            End If

                        End If
                    Next j
                    ' Suffixes mark a lower bound left at 0 and an upper bound floored at 0. In
                    ' the example, row 1 skips group 2 because p(2) = 0, so it keeps zzzb = 0 and
                    ' gets the first suffix. Row 2 gets -3-2.5 = -5.5 and the second suffix.
                    If zzzb = 0 Then s(1) = s(1) & StringTable.GetString(1160271)
                    If p(i) = 0 Then s(1) = s(1) & StringTable.GetString(1160286)
                    s(4) = ValueFormatter.FormatValue(zzzb, cell.MeanFormat)
                    s(5) = ValueFormatter.FormatValue(hub, cell.MeanFormat)
                    s(6) = ValueFormatter.FormatValue(p(i), cell.MeanFormat)
                    ' The last column shows group i's own two-sided value, formatted with a format
                    ' string taken from StringTable.
                    s(7) = ValueFormatter.FormatValue(Math.Abs(cell.TwoSidedValues(i)), StringTable.GetString(339757))

                    If Len(s(1)) <= cell.LabelWidth Then
                        Call ReportPrinter.WriteRow(s(1), 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                    Else
                        Call ReportPrinter.WriteCells(s(1), 0, report)
                        Call ReportPrinter.WriteRow("", 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                    End If
                    ' Unlike type 23, o is never reset per group here, so the ticket reprints only
                    ' after a page fills.
                    If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then o = 0


                Next i

                ' Record fields are written once, after all rows.
                Call WriteRecordFields(cell, report)

            ' Type 25: for each group i there is a header line with its name, count and mean,
            ' followed by a row for every other group.
            Case 25

                Dim o As Integer = 0
                For i = 1 To cell.GroupCount

                    For i2 = 1 To cell.GroupCount
                        If o = 0 Then
                            PrintTicket(cell, report)
                        End If
                        o = 1

                        Dim s(7) As Object
                        ' Print column header.
                        If i2 = 1 Then
                            ' Blocks after the first are separated by a blank line.
                            If i > 1 Then Call ReportPrinter.WriteBlankLine(report)

                            s(1) = cell.GroupNames(i)
                            s(2) = cell.GroupCounts(i)
                            s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i), cell.MeanFormat)

                            ' The header line is written with formatting set to (1,1), and
                            ' formatting returns to (0,0) before the comparison rows.
                            Call ReportPrinter.ApplyFormatting(report, 1, 1)
                            If Len(s(1)) <= cell.LabelWidth Then
                                Call ReportPrinter.WriteCells(s(1), 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, report)
                            Else
                                Call ReportPrinter.WriteCells(s(1), 0, report)
                                Call ReportPrinter.WriteCells("", 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, report)
                            End If
                            Call ReportPrinter.ApplyFormatting(report, 0, 0)
                        End If
                        ' Print row.
                        If i2 <> i Then
                            ' Comparison rows carry a StringTable prefix before the other group's
                            ' name, so they read as entries under the header.
                            s(1) = StringTable.GetString(1743) & cell.GroupNames(i2)
                            s(2) = cell.GroupCounts(i2)
                            s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i2), cell.MeanFormat)

                            ' The sign here is reference minus other, the reverse of type 23.
                            Dim DIF As Double = cell.GroupMeans(i) - cell.GroupMeans(i2)
                            Dim x, y, z As Double
                            If cell.MeanSquareError > 0 Then
                                x = Math.Sqrt(cell.MeanSquareError * (1 / cell.GroupCounts(i2) + 1 / cell.GroupCounts(i)))
                                ' The width uses the cell's single TValue divided by
                                ' ReportSettings.ContrastDivisor instead of a per-group value.
                                x = x * Math.Abs(cell.TValue) / ReportSettings.ContrastDivisor
                                y = DIF - x
                                z = DIF + x
                                ' q is the absolute difference over sqrt(MSE/2*(1/nj+1/ni)).
                                ' RangeUpperTailProbability turns it into an upper-tail
                                ' probability using the group count and error degrees of freedom.
                                Dim q As Double = Math.Abs(DIF) / Math.Sqrt(cell.MeanSquareError / 2 * (1 / cell.GroupCounts(i2) + 1 / cell.GroupCounts(i)))
                                Dim qProb As Double = NormalDistribution.RangeUpperTailProbability(q, cell.GroupCount, cell.ErrorDF)

                                s(7) = ValueFormatter.FormatValue(qProb, StringTable.GetString(562018))
                            Else
                                ' Without a positive mean square error, s(7) is not set, so no
                                ' probability is shown.
                                y = -1.7E+308
                                z = -1.7E+308
                            End If

                            s(4) = ValueFormatter.FormatValue(y, cell.MeanFormat)
                            s(5) = ValueFormatter.FormatValue(DIF, cell.MeanFormat)
                            s(6) = ValueFormatter.FormatValue(z, cell.MeanFormat)

                            If Len(s(1)) <= cell.LabelWidth Then
                                Call ReportPrinter.WriteRow(s(1), 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                            Else
                                Call ReportPrinter.WriteCells(s(1), 0, report)
                                Call ReportPrinter.WriteRow("", 0, s(2), cell.ColumnAlign, s(3), cell.ColumnAlign, s(4), cell.ColumnAlign, s(5), cell.ColumnAlign, s(6), cell.ColumnAlign, s(7), 0, report)
                            End If
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then o = 0
                        End If

                    Next i2
                Next i

                Call WriteRecordFields(cell, report)

            ' Type 26 has the same header-and-rows layout as type 25 but computes nothing: it only
            ' formats GroupStats, PairStats and PairProbs already stored on the cell, each with
            ' its own format.
            Case 26

                Dim o As Integer = 0
                For i = 1 To cell.GroupCount

                    For i2 = 1 To cell.GroupCount
                        If o = 0 Then
                            PrintTicket(cell, report)
                        End If
                        o = 1

                        Dim s(7) As Object
                        ' Print column header.
                        If i2 = 1 Then
                            If i > 1 Then Call ReportPrinter.WriteBlankLine(report)

                            s(1) = cell.GroupNames(i)
                            s(2) = cell.GroupCounts(i)
                            s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i), cell.StatFormat)
                            s(4) = ValueFormatter.FormatValue(cell.GroupStats(i), cell.StatFormat)

                            Call ReportPrinter.ApplyFormatting(report, 1, 1)
                            If Len(s(1)) <= cell.LabelWidth Then
                                ' Alignment 0 is passed for every column here instead of
                                ' cell.ColumnAlign.
                                Call ReportPrinter.WriteCells(s(1), 0, s(2), 0, s(3), 0, s(4), 0, report)
                            Else
                                Call ReportPrinter.WriteCells(s(1), 0, report)
                                Call ReportPrinter.WriteCells("", 0, s(2), 0, s(3), 0, s(4), 0, report)
                            End If
                            Call ReportPrinter.ApplyFormatting(report, 0, 0)
                        End If
                        ' Print row.
                        If i2 <> i Then
                            s(1) = StringTable.GetString(1743) & cell.GroupNames(i2)
                            s(2) = cell.GroupCounts(i2)
                            s(3) = ValueFormatter.FormatValue(cell.GroupMeans(i2), cell.StatFormat)
                            s(4) = ValueFormatter.FormatValue(cell.GroupStats(i2), cell.StatFormat)
                            ' PairStats and PairProbs are indexed with the header group first, so
                            ' the (i, i2) order decides which stored value appears.
                            s(5) = ValueFormatter.FormatValue(cell.PairStats(i, i2), cell.PairFormat)
                            s(6) = ValueFormatter.FormatValue(cell.PairProbs(i, i2), cell.ProbFormat)

                            If Len(s(1)) <= cell.LabelWidth Then
                                Call ReportPrinter.WriteRow(s(1), 0, s(2), 0, s(3), 0, s(4), 0, s(5), 0, s(6), 0, report)
                            Else
                                Call ReportPrinter.WriteCells(s(1), 0, report)
                                Call ReportPrinter.WriteRow("", 0, s(2), 0, s(3), 0, s(4), 0, s(5), 0, s(6), 0, report)
                            End If
                            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then o = 0
                        End If

                    Next i2
                Next i

                ' One closing WriteRecordFields call ends the type 26 table.
                Call WriteRecordFields(cell, report)
        End Select
    End Sub

End Module
End Namespace
