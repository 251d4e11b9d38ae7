' Solves a triangular system held in Matrix05 by back substitution and turns the result into a
' constant plus one coefficient per design column. It then evaluates that model on every cell of a
' multi-way table. Matrix entries are reached only through MatrixPrinter.MapToBlockIndex, and cell
' indices are split into per-factor levels and rebuilt through TableBuilder. Counts in Indices19
' are pushed into unmarked marginal cells, and fitted values land in Samples05.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9

    Private Sub ComputeSolution()

        ReDim Samples15(Number50)

        ' Slot 0 holds the constant term; it starts from the Number71 entry of Samples14 and is
        ' adjusted in the second pass.
        Samples15(0) = Samples14(Number71)

        ProgressReporter.DoEvents()
        ' Rows run from last to first, so every coefficient above the current row is already known
        ' when it is subtracted.
        For Number116 = Number50 To 1 Step -1
            If Number116 Mod 10 = 0 Then NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(896254) & CStr(Number116))

            MatrixPrinter.MapToBlockIndex(Number116, Number116, Number44, Number43)
            Samples15(Number116) = 0
            ' A pivot at or below ReportSettings.Epsilon is treated as singular: it is zeroed in
            ' the matrix, and its coefficient stays 0 instead of being divided by a near-zero
            ' value.
            If Matrix05(Number44, Number43) <= ReportSettings.Epsilon Then
                Matrix05(Number44, Number43) = 0
            Else
                MatrixPrinter.MapToBlockIndex(Number71, Number116, Number42, Number41)
                ' Coefficient i is the Number71 entry of column i over the pivot, less each later
                ' coefficient times entry (j, i) over the same pivot.
                Samples15(Number116) = Matrix05(Number42, Number41) / Matrix05(Number44, Number43)
                If Number116 <> Number50 Then
                    Number40 = Number116 + 1
                    For Number93 = Number40 To Number50
                        MatrixPrinter.MapToBlockIndex(Number93, Number116, Number39, Number38)
                        Samples15(Number116) = Samples15(Number116) - Samples15(Number93) * Matrix05(Number39, Number38) / Matrix05(Number44, Number43)
                    Next Number93
                End If
            End If
        Next Number116

        ProgressReporter.DoEvents()
        For Number116 = 1 To Number50
            MatrixPrinter.MapToBlockIndex(Number71, Number116, Number42, Number41)
            ' Each coefficient is reassigned from the Number71 entry of its column, and the
            ' constant is reduced by that coefficient times the matching Samples14 value.
            Samples15(Number116) = Matrix05(Number42, Number41)
            Samples15(0) = Samples15(0) - Samples15(Number116) * Samples14(Number116)
        Next Number116

        ProgressReporter.DoEvents()
        Number37 = 1
        ReDim Indices22(Number36)
        ReDim Samples05(Number36)

        _totalCells = Number36

        ' Cells with a positive count are marked 1 in Indices22; only unmarked cells receive
        ' counts below.
        For Number62 = 1 To _totalCells
            If Indices19(Number62) > 0 Then Indices22(Number62) = 1
        Next Number62

        ProgressReporter.DoEvents()
        For Number62 = 1 To _totalCells
            If Number62 Mod 10 = 1 Then
                NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(896291) & CStr(Number62))
                ProgressReporter.DoEvents()
            End If

            TableBuilder.DecomposeIndexByRadix(Number62, CDbl(Number36), CurrentItem, _dimensions, Indices11, _factors)

            If Indices22(Number62) = 1 Then
                For Number72 = 1 To CurrentItem.TermCount
                    Text12 = Grid02(Number72, 0)
                    If Indices15(Number72) = 1 Then
                        Number86 = Len(Text12)
                        ReDim Indices06(CurrentItem.FactorCount)
                        For Number34 = 1 To Number86
                            ' Term names are letter strings; Asc minus 64 maps A to factor 1, B to
                            ' 2, and so on. Only those factors' levels are copied, so all other
                            ' levels stay 0.
                            Number33 = Asc(Mid(Text12, Number34, 1)) - 64
                            Indices06(Number33) = Indices11(Number33)
                        Next Number34
                        TableBuilder.ComputeWeightedSumOfModel(CurrentItem, Indices06, Indices07, Number61)
                        ' A marked cell's count goes into this term's marginal cell only when that
                        ' cell has no count of its own.
                        If Indices22(Number61) = 0 Then
                            Indices19(Number61) = Indices19(Number61) + Indices19(Number62)
                        End If
                    End If
                Next Number72
            End If
            Number60 = 0
            For Number72 = 1 To CurrentItem.TermCount
                If Indices15(Number72) = 1 Then
                    Number86 = Len(Grid02(Number72, 0))
                    Number59 = Indices18(Number72)
                    For Number116 = 1 To Number59
                        Number60 = Number60 + 1
                        Real29 = 1.0#
                        Number58 = Number116 - 1
                        ' Number58 is split in mixed radix with base (levels minus one) per
                        ' factor, and each digit gives effect coding: the last level scores -1,
                        ' level digit+1 scores 1, and any other level scores 0. For a 3-level
                        ' factor with digit 0, levels 1, 2 and 3 give 1, 0 and -1. The product
                        ' over the term's factors fills Samples13.
                        For Number93 = 1 To Number86
                            Number56 = Asc(Mid(Grid02(Number72, 0), Number93, 1)) - 64
                            Number55 = _dimensions(Number56) - 1
                            Number54 = Number58 Mod Number55
                            If Indices11(Number56) = _dimensions(Number56) Then
                                Real28 = -1.0#
                            ElseIf Indices11(Number56) = Number54 + 1 Then
                                Real28 = 1.0#
                            Else
                                Real28 = 0.0#
                            End If
                            Real29 = Real29 * Real28
                            Number58 = (Number58 - Number54) \ Number55
                        Next Number93
                        Samples13(Number60) = Real29
                    Next Number116
                End If
            Next Number72

            ' The fitted value is the constant plus each nonzero design entry times its
            ' coefficient.
            Samples05(Number62) = Samples15(0)

            For Number32 = 1 To Number50
                If Samples13(Number32) <> 0.0# Then Samples05(Number62) = Samples05(Number62) + Samples15(Number32) * Samples13(Number32)
            Next Number32
        Next Number62

        ProgressReporter.DoEvents()
        ' With every level zero, Number62 receives the index of the table's total cell.
        ReDim Indices11(CurrentItem.FactorCount)
        TableBuilder.ComputeWeightedSumOfModel(CurrentItem, Indices11, Indices07, Number62)

        ' Slot 0 pairs the coefficients with Samples14, skipping columns whose Samples13 entry
        ' from the last processed cell is zero.
        Samples05(0) = Samples15(0)
        For Number32 = 1 To Number50
            If Samples13(Number32) <> 0.0# Then Samples05(0) = Samples05(0) + Samples15(Number32) * Samples14(Number32)
        Next Number32

        ProgressReporter.DoEvents()
        ' Slot 0 of Indices19 receives the item's total count.
        Indices19(0) = CurrentItem.TotalCount

    End Sub

End Class
End Namespace
