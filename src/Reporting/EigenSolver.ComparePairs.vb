' Builds a report table that compares every pair of groups. For each group, taken in the order
' GroupOrder gives, it prints the name, count and formatted mean, followed by a list of the other
' groups whose difference from it passes the test chosen by TestMethod. Prepare runs on the cell
' before any of its group arrays are read. WriteEntry prints the heading before the first row, and
' again on the first row after the page count passes PageLimit. WriteRecordFields runs once, after
' all rows are written.
Imports System.Math
Namespace Reporting
Partial Module EigenSolver
    Public Sub ComparePairs(ByRef x As LayoutModel.LayoutCell, ByRef e As ReportTypes.HeType)

        Dim uncorr As Integer
        Dim done1 As Integer
        Dim temp() As Object
        Dim i As Integer
        Dim j As Integer
        Dim errs As Integer
        Dim dfr As Double
        Dim df2 As Double

        Dim jsig As Double

        Prepare(x)


        ' done1 = 0 means the heading still has to be printed before the next row.
        done1 = 0


        For i = 1 To x.GroupCount

            If done1 = 0 Then
                WriteEntry(x, e)
            End If
            done1 = 1

            ' temp holds one output row: 1 is the name, 2 the count, 3 the formatted mean and 4
            ' the growing list of flagged groups; index 0 is not used. errs becomes 1 once part of
            ' this row has been printed early because the list wrapped.
            ReDim temp(4)
            temp(1) = x.GroupNames(x.GroupOrder(i))
            temp(2) = x.GroupCounts(x.GroupOrder(i))
            temp(3) = ValueFormatter.FormatValue(x.GroupMeans(x.GroupOrder(i)), x.MeanFormat)
            temp(4) = ""
            errs = 0

            For j = 1 To x.GroupCount
                ' Each unordered pair is visited twice, once from each side, so a flagged pair
                ' shows up in both groups' lists.
                If i <> j Then

                    Select Case x.TestMethod

                        ' df2 is the distance between the two groups in display order plus one, so
                        ' neighbours get 2; for i = 2 and j = 5 it is 4.
                        Case 1
                            'triangle matrix comparison
                            df2 = Abs(i - j) + 1
                            If x.StandardError > 0 Then
                                dfr = Abs((x.GroupMeans(x.GroupOrder(i)) - x.GroupMeans(x.GroupOrder(j))) / x.StandardError)
                                ' Only the upper triangle is computed. Row j ran earlier in the
                                ' outer loop, so PairMatrix(j, i) is already filled when i
                                ' > j.
                                If i < j Then
                                    ' jsig is an upper-tail probability for the standardized
                                    ' difference, given the span and ErrorDF; the pair is flagged
                                    ' when it falls below Alpha.
                                    jsig = NormalDistribution.RangeUpperTailProbability(dfr, df2, x.ErrorDF)
                                    If x.TestMethod = 2 Then
                                        jsig = 1 - (1 - jsig) ^ (1 / (df2 - 1))
                                    End If
                                    x.PairMatrix(i, j) = jsig
                                Else
                                    jsig = x.PairMatrix(j, i)
                                End If


                                If jsig < x.Alpha Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If

                            Else
                                ' When StandardError is not positive, no pair is flagged and
                                ' PairMatrix is left unchanged.
                                dfr = 0
                                uncorr = 0
                            End If

                        ' Uses the same standardized difference as method 1, but compares it with
                        ' a stored critical value for the span; for example, groups 1 and 3 are
                        ' checked against RangeValues(3).
                        Case 2
                            df2 = Abs(i - j) + 1
                            If x.StandardError > 0 Then
                                dfr = Abs((x.GroupMeans(x.GroupOrder(i)) - x.GroupMeans(x.GroupOrder(j))) / x.StandardError)
                                ' RangeValues is indexed by span, so it needs entries from 2 up
                                ' to GroupCount.
                                If dfr > x.RangeValues(df2) Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                dfr = 0
                                uncorr = 0
                            End If

                        Case 4
                            If x.MeanSquareError > 0 And x.GroupCounts(x.GroupOrder(i)) > 0 And x.GroupCounts(x.GroupOrder(j)) > 0 Then
                                ' The denominator uses half of MeanSquareError: with
                                ' MeanSquareError 8 and both counts 4 it is Sqrt(4 * 0.5), about
                                ' 1.414.
                                dfr = Abs((x.GroupMeans(x.GroupOrder(i)) - x.GroupMeans(x.GroupOrder(j))) / (Sqrt(x.MeanSquareError / 2 * (1 / (x.GroupCounts(x.GroupOrder(i))) + 1 / (x.GroupCounts(x.GroupOrder(j)))))))
                                If dfr > x.TValue Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                dfr = 0
                                uncorr = 0
                            End If

                        Case 3, 5, 6, 7
                            If x.MeanSquareError > 0 And x.GroupCounts(x.GroupOrder(i)) > 0 And x.GroupCounts(x.GroupOrder(j)) > 0 Then
                                ' With MeanSquareError 8 and both counts 4 the denominator is
                                ' Sqrt(8 * 0.5) = 2, so a mean difference of 5 gives 2.5, and the
                                ' pair is flagged if TValue is below that.
                                dfr = (x.GroupMeans(x.GroupOrder(i)) - x.GroupMeans(x.GroupOrder(j))) / Sqrt(x.MeanSquareError * (1 / x.GroupCounts(x.GroupOrder(i)) + 1 / x.GroupCounts(x.GroupOrder(j))))

                                If Abs(dfr) > x.TValue Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                uncorr = 0
                                dfr = 0
                            End If

                        Case 20
                            If x.MeanSquareError > 0 And x.GroupCounts(x.GroupOrder(i)) > 0 And x.GroupCounts(x.GroupOrder(j)) > 0 Then
                                ' In methods 20 to 22 the sign is reversed (mean j minus mean i),
                                ' and the threshold comes from group i's own entry. Here a pair is
                                ' flagged only when this value is below the negative threshold.
                                dfr = (x.GroupMeans(x.GroupOrder(j)) - x.GroupMeans(x.GroupOrder(i))) / Sqrt(x.MeanSquareError * (1 / x.GroupCounts(x.GroupOrder(i)) + 1 / x.GroupCounts(x.GroupOrder(j))))
                                If dfr < -x.TwoSidedValues(x.GroupOrder(i)) Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                uncorr = 0
                                dfr = 0
                            End If

                        Case 21
                            If x.MeanSquareError > 0 And x.GroupCounts(x.GroupOrder(i)) > 0 And x.GroupCounts(x.GroupOrder(j)) > 0 Then
                                dfr = (x.GroupMeans(x.GroupOrder(j)) - x.GroupMeans(x.GroupOrder(i))) / Sqrt(x.MeanSquareError * (1 / x.GroupCounts(x.GroupOrder(i)) + 1 / x.GroupCounts(x.GroupOrder(j))))
                                ' Compares the size of the difference, ignoring its direction,
                                ' with group i's entry in OneSidedValues.
                                If Abs(dfr) > x.OneSidedValues(x.GroupOrder(i)) Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                uncorr = 0
                                dfr = 0
                            End If

                        Case 22
                            If x.MeanSquareError > 0 And x.GroupCounts(x.GroupOrder(i)) > 0 And x.GroupCounts(x.GroupOrder(j)) > 0 Then
                                dfr = (x.GroupMeans(x.GroupOrder(j)) - x.GroupMeans(x.GroupOrder(i))) / Sqrt(x.MeanSquareError * (1 / x.GroupCounts(x.GroupOrder(i)) + 1 / x.GroupCounts(x.GroupOrder(j))))
                                ' Flags the pair only when the reversed difference is above group
                                ' i's positive threshold, which is the mirror of method 20.
                                If dfr > x.TwoSidedValues(x.GroupOrder(i)) Then
                                    uncorr = 1
                                Else
                                    uncorr = 0
                                End If
                            Else
                                uncorr = 0
                                dfr = 0
                            End If
                    End Select

                    If uncorr = 1 Then
                        ' If the list already holds 36 characters and the next name has 6, the
                        ' total of 42 is over 40. The row printed so far is then flushed, and the
                        ' list continues on a new row whose name, count and mean cells are cleared
                        ' by the ReDim.
                        If Len(temp(4)) > 0 Then
                            If Len(temp(4)) + Len(x.GroupNames(x.GroupOrder(j))) > 40 Then
                                ' A name wider than NameWidth goes on a line of its own, and the
                                ' count, mean and list go on the following line with an empty
                                ' first cell.
                                If Len(temp(1)) <= x.NameWidth Then
                                    ReportPrinter.WriteCells(temp(1), 0, temp(2), x.ColumnFormat, temp(3), x.ColumnFormat, temp(4), 0, e)
                                Else
                                    ReportPrinter.WriteCells(temp(1), 0, e)
                                    ReportPrinter.WriteCells("", 0, temp(2), x.ColumnFormat, temp(3), x.ColumnFormat, temp(4), 0, e)
                                End If
                                errs = 1

                                ReDim temp(4)
                            Else
                                ' The separator is added only when the list continues on the same
                                ' row; a row started by wrapping begins with the bare name.
                                temp(4) &= StringTable.GetString(191313)

                            End If
                        End If
                        ' A one-character LabelStyle lists bare names; any other LabelStyle wraps
                        ' each name between two strings from StringTable.
                        If Len(x.LabelStyle) = 1 Then
                            temp(4) &= x.GroupNames(x.GroupOrder(j))
                        Else
                            temp(4) = temp(4) & StringTable.GetString(37189) & x.GroupNames(x.GroupOrder(j)) & StringTable.GetString(36888)
                        End If
                    End If
                End If
            Next j
            ' And binds tighter than Or, so a row that never wrapped is always printed, even with
            ' an empty list. After a wrap, the leftover row is printed only if it holds names.
            If errs = 0 Or errs = 1 And Len(temp(4)) > 0 Then
                If Len(temp(1)) <= x.NameWidth Then
                    ReportPrinter.WriteCells(temp(1), 0, temp(2), x.ColumnFormat, temp(3), x.ColumnFormat, temp(4), 0, e)
                Else
                    ReportPrinter.WriteCells(temp(1), 0, e)
                    ReportPrinter.WriteCells("", 0, temp(2), x.ColumnFormat, temp(3), x.ColumnFormat, temp(4), 0, e)
                End If
            End If

            ' Clearing done1 makes the next group's row print the heading again.
            If ReportSettings.PageLayout.CurrentPage > ReportSettings.PageLayout.PageLimit Then
                done1 = 0
            End If

        Next i
        ' Runs after the last group's row has been printed.
        WriteRecordFields(x, e)
    End Sub

End Module
End Namespace
