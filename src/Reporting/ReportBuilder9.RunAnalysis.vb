' Fits a model with two crossed factors to rows of response values. Each value is encoded into a
' row of coded term columns with the response appended. The code averages those rows, then
' accumulates centred cross-products into one triangle of Matrix03. It pivots the term columns to
' obtain each term's sum in Samples07, then derives degrees of freedom and mean squares. Finally
' it passes combinations of the mean squares to HypothesisCalculator.ComputeConfidenceBounds.
' Everything runs in order on shared class fields, so Solve and the first averaging pass must
' finish before the sizes and means they produce are used.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder9

        Private Sub RunAnalysis()

            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(895840))
            ' Number73 ends as the total column count of the terms that stay active, so it fixes
            ' the width of the coded rows.
            Number73 = 0
            ReDim Indices14(Number88)
            ReDim Samples01(Number88)

            For Number72 = 1 To CurrentItem.TermCount
                ' Indices14 keeps the flags as they were before any term is switched off. The
                ' later error-degrees-of-freedom step relies on this snapshot.
                Indices14(Number72) = Indices15(Number72)
                If Indices15(Number72) = 1 Then
                    ' A term whose label contains this string is dropped from the fit: its flag in
                    ' Indices15 is cleared and its columns are not counted. Its snapshot flag
                    ' stays set in Indices14.
                    If InStr(Grid02(Number72, 0), StringTable.GetString(37189)) > 0 Then
                        Indices15(Number72) = 0
                    Else
                        Number73 = Number73 + Indices18(Number72)
                    End If
                End If
            Next

            ' DoEvents lets the form process messages during the long loops, so the notes panel
            ' updates while this runs.
            ProgressReporter.DoEvents()
            ' Slot Number88 is excluded from the active terms but marked in the snapshot.
            Indices15(Number88) = 0
            Indices14(Number88) = 1
            ' Adds one column after all the term columns to hold the response value. For example,
            ' active terms with 2, 1 and 2 columns give Number71 = 6.
            Number71 = 1 + Number73
            Solve()
            ProgressReporter.DoEvents()

            ReDim Samples13(Number71)

            ' Wider designs end the run here with only Text18 set, before any matrix is allocated.
            If Number71 > 3000 Then
                Text18 = Labels06(66)
                Exit Sub
            End If

            ' Number70 and Number69 receive the stored position of the response's diagonal entry.
            ' Every later read of a response result uses this pair.
            MatrixPrinter.MapToBlockIndex(Number71, Number71, Number70, Number69)
            ' The checked mapping of the same corner gives Number68 and Number67, which size the
            ' three matrices.
            MatrixPrinter.MapToBlockIndexChecked(Number71, Number71, Number68, Number67)

            ReDim Samples14(Number71)
            ReDim Indices21(Number71)
            ReDim Matrix03(Number68, Number67)
            ReDim Matrix04(Number68, Number67)
            ReDim Matrix05(Number68, Number67)

            Number66 = 0
            Number65 = 0

            ' First pass: builds every coded row and sums them into Samples14, only to get the
            ' column means needed by the second pass.
            For Number64 = 1 To _rowCount

                If Number64 Mod 50 = 0 Then
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(895913) & Number63)
                    ProgressReporter.DoEvents()
                End If

                ' The level of the first factor comes from looking up the row's cell value. The
                ' level of the second factor is simply the value's column position.
                Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)
                Indices11(1) = Indices06(1)

                For Number107 = 1 To _dimensions(2)

                    ' Values equal to -1.7E+308 are treated as missing and skipped in both passes.
                    ' As a result, Number66 counts only the values that were used.
                    If _values(Number107, Number64) <> -1.7E+308 Then

                        Indices06(2) = Number107
                        Indices11(2) = Number107

                        TableBuilder.ComputeWeightedSumOfModel(CurrentItem, Indices06, Indices07, Number62)
                        TableBuilder.ComputeWeightedSumWithFirst(CurrentItem.FactorCount, Indices06, Indices13, Number61)

                        ' Indices19 counts values per model cell, and Number65 keeps the largest
                        ' count. That count later becomes _dimensions(3).
                        Indices19(Number62) = Indices19(Number62) + 1
                        If Indices19(Number62) > Number65 Then
                            Number65 = Indices19(Number62)
                        End If

                        Number60 = 0

                        For Number72 = 1 To CurrentItem.TermCount
                            If Indices15(Number72) = 1 Then
                                Number86 = Len(Grid02(Number72, 0))
                                Number59 = Indices18(Number72)
                                ' Each of the term's columns is decoded from Number116 - 1, read
                                ' as a mixed-radix number whose digit for each factor runs from 0
                                ' to levels - 2.
                                For Number116 = 1 To Number59
                                    Number60 = Number60 + 1
                                    Real29 = 1
                                    Number58 = Number116 - 1
                                    For Number93 = 1 To Number86
                                        ' Each letter in the term label names a factor: 'A' maps
                                        ' to 1 and 'B' maps to 2.
                                        Number56 = Asc(Mid(Grid02(Number72, 0), Number93, 1)) - 64
                                        Number55 = _dimensions(Number56) - 1
                                        Number54 = Number58 Mod Number55
                                        ' The factor contributes -1 at its last level, 1 at the
                                        ' level equal to the digit plus one, and 0 otherwise. For
                                        ' term AB with 3 and 2 levels, column 2 gives digit 1 for
                                        ' A, then digit 0 for B. The result is A level 2 with B
                                        ' level 1 giving 1, and A level 3 with B level 2 giving 1.
                                        If Indices11(Number56) = _dimensions(Number56) Then
                                            Real28 = -1
                                        ElseIf Indices11(Number56) = Number54 + 1 Then
                                            Real28 = 1
                                        Else
                                            Real28 = 0
                                        End If
                                        Real29 *= Real28
                                        ' Removes the digit just used so that the next letter
                                        ' reads the next digit.
                                        Number58 = (Number58 - Number54) \ Number55
                                    Next
                                    Samples13(Number60) = Real29
                                Next
                            End If
                        Next

                        Number60 = Number60 + 1
                        ' The response value goes in the final column, Number71.
                        Samples13(Number60) = _values(Number107, Number64)
                        Number66 = Number66 + 1

                        For Number116 = 1 To Number71
                            Samples14(Number116) = Samples14(Number116) + Samples13(Number116)
                        Next

                    End If

                Next

            Next

            ' With no usable values, the means and cross-products are skipped and Matrix03 stays
            ' all zero.
            If Number66 > 0 Then

                For Number116 = 1 To Number71
                    Samples14(Number116) = Samples14(Number116) / Number66
                Next

                ' Second pass: rebuilds the same coded rows as the first pass, because they are
                ' not stored.
                For Number64 = 1 To _rowCount

                    Indices06(1) = TableBuilder.FindValue(_cells(Number64), _dimensions(1), 1, _factors(1).Var.DataType, Grid04)
                    Indices11(1) = Indices06(1)

                    For Number107 = 1 To _dimensions(2)

                        If _values(Number107, Number64) <> -1.7E+308 Then

                            Indices06(2) = Number107
                            Indices11(2) = Number107

                            TableBuilder.ComputeWeightedSumOfModel(CurrentItem, Indices06, Indices07, Number62)
                            TableBuilder.ComputeWeightedSumWithFirst(CurrentItem.FactorCount, Indices06, Indices13, Number61)

                            Number60 = 0

                            For Number72 = 1 To CurrentItem.TermCount
                                If Indices15(Number72) = 1 Then
                                    Number86 = Len(Grid02(Number72, 0))
                                    Number59 = Indices18(Number72)
                                    For Number116 = 1 To Number59
                                        Number60 = Number60 + 1
                                        Real29 = 1
                                        Number58 = Number116 - 1
                                        For Number93 = 1 To Number86
                                            Number56 = Asc(Mid(Grid02(Number72, 0), Number93, 1)) - 64
                                            Number55 = _dimensions(Number56) - 1
                                            Number54 = Number58 Mod Number55
                                            If Indices11(Number56) = _dimensions(Number56) Then
                                                Real28 = -1
                                            ElseIf Indices11(Number56) = Number54 + 1 Then
                                                Real28 = 1
                                            Else
                                                Real28 = 0
                                            End If
                                            Real29 *= Real28
                                            Number58 = (Number58 - Number54) \ Number55
                                        Next
                                        Samples13(Number60) = Real29
                                    Next
                                End If
                            Next

                            Number60 = Number60 + 1
                            Samples13(Number60) = _values(Number107, Number64)

                            For Number116 = 1 To Number71

                                If Number116 Mod 50 = 0 Then
                                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1069724) & Number116 & StringTable.GetString(1069773) & Number64 & StringTable.GetString(1069786) & Number107)
                                    ProgressReporter.DoEvents()
                                End If

                                ' Centres column Number116 on its mean from the first pass.
                                Real27 = MathHelper.SafeAdd(Samples13(Number116), -Samples14(Number116))

                                ' Only pairs with Number53 >= Number116 are added. MapToBlockIndex
                                ' then places each pair in one triangle, so Matrix03 holds each
                                ' centred cross-product sum once.
                                For Number53 = Number116 To Number71
                                    MatrixPrinter.MapToBlockIndex(Number53, Number116, Number52, Number51)
                                    Matrix03(Number52, Number51) = Matrix03(Number52, Number51) + Real27 * MathHelper.SafeAdd(Samples13(Number53), -Samples14(Number53))
                                Next

                            Next

                        End If

                    Next

                Next

            End If

            CurrentItem.CellCount = Number66
            Number50 = Number71 - 1

            ' Matrix03 stays as the raw cross-products. Pivoting works on the copy in Matrix04.
            MatrixPrinter.CopyMatrixWithThreshold(1, Number68, 1, Number67, Matrix03, Matrix04, 1)

            Number49 = 0
            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(895981))
            ProgressReporter.DoEvents()

            ' Number48 to Number49 is the range of columns belonging to the current active term.
            ' Columns are numbered in term order, the same order used when the rows were built.
            For Number72 = 1 To CurrentItem.TermCount
                If Indices15(Number72) = 1 Then
                    Number48 = Number49 + 1
                    Number49 = Number49 + Indices18(Number72)
                    For Number47 = Number48 To Number49
                        ' Any number Mod 1 is 0, so a note is written before every pivot.
                        If Number47 Mod 1 = 0 Then
                            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1069795) & Number47 & StringTable.GetString(1069822) & Number72)
                            ProgressReporter.DoEvents()
                        End If
                        MatrixInversion.SignedPivotInverse(Number47, Number71, Matrix04, Indices21)
                    Next
                End If
            Next

            ' Matrix05 keeps the matrix with all term columns pivoted. Each term's test below
            ' starts again from this copy.
            MatrixPrinter.CopyMatrixWithThreshold(1, Number68, 1, Number67, Matrix04, Matrix05, 1)

            ReDim Samples07(Number88)
            ' The response diagonal entry after the full pivot is stored in slot Number87.
            Samples07(Number87) = Matrix04(Number70, Number69)

            Number49 = 0
            Number46 = 0

            For Number45 = 1 To CurrentItem.TermCount
                If Indices15(Number45) = 1 Then

                    ProgressReporter.DoEvents()
                    Number46 = Number46 + 1
                    NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(896125) & Number46)
                    ProgressReporter.DoEvents()

                    ' Matrix04 still equals Matrix05 for the first active term. Later terms
                    ' restore it and reset every Indices21 flag to 1 before pivoting.
                    If Number46 > 1 Then
                        MatrixPrinter.CopyMatrixWithThreshold(1, Number68, 1, Number67, Matrix05, Matrix04, 0)
                        For Number116 = 1 To Number71
                            Indices21(Number116) = 1
                        Next
                    End If

                    Number48 = Number49 + 1
                    ' Unlike the earlier loop, this one computes the term's last column directly
                    ' as its first column plus its column count minus one.
                    Number49 = Number48 + Indices18(Number45) - 1

                    For Number47 = Number48 To Number49
                        If Number47 Mod 1 = 0 Then
                            NoteWriter.AppendText(_panel.RichTextBox_Notes, StringTable.GetString(1069795) & Number47 & StringTable.GetString(1069822) & Number45)
                            ProgressReporter.DoEvents()
                        End If
                        MatrixInversion.SignedPivotInverse(Number47, Number71, Matrix04, Indices21)
                    Next

                    ' The term's value is how far pivoting its columns a second time moves the
                    ' response diagonal entry away from its full-pivot value. Differences below
                    ' ReportSettings.Epsilon are set to zero.
                    Samples07(Number45) = Math.Abs(Matrix04(Number70, Number69) - Matrix05(Number70, Number69))
                    If Samples07(Number45) < ReportSettings.Epsilon Then
                        Samples07(Number45) = 0
                    End If

                End If
            Next

            ' Real26 is the response's centred sum of squares before any pivot. Real25, set below,
            ' holds the response entry after the full pivot.
            Real26 = Matrix03(Number70, Number69)
            ' The error degrees of freedom start at the count of used values minus one. The column
            ' counts of every term flagged in the snapshot are then subtracted, including dropped
            ' terms. For example, 24 values and terms with 2, 1, 2 and 3 columns give 15.
            Indices18(Number88) = CurrentItem.CellCount - 1

            For Number72 = 1 To CurrentItem.TermCount
                If Indices14(Number72) > 0 Then
                    Indices18(Number88) = Indices18(Number88) - Indices18(Number72)
                End If
            Next

            ProgressReporter.DoEvents()

            If Samples07(Number88) < 0 Then
                Samples07(Number88) = 0
            End If

            ' A term with zero degrees of freedom gets a zero sum. Negative degrees of freedom are
            ' raised to zero, which also makes their mean square zero below.
            For Number72 = 1 To Number88
                If Indices18(Number72) = 0 Then
                    Samples07(Number72) = 0
                ElseIf Indices18(Number72) < 0 Then
                    Indices18(Number72) = 0
                End If
            Next

            CurrentItem.ErrorDf = Indices18(Number88)
            Real25 = Matrix05(Number70, Number69)
            ' The largest per-cell count is used as the replication count in the coefficients
            ' below.
            _dimensions(3) = Number65

            ' ReDim discards the earlier Samples01 contents and sizes every result array for slots
            ' 1 to 4. Slot 0 is unused.
            ReDim Samples02(4)
            ReDim Samples01(4)
            ReDim Samples08(4)
            ReDim Samples09(4)
            ReDim Samples10(4)
            ReDim Samples11(4)
            ReDim Samples12(4)
            ReDim Samples03(4)

            ' Mean square is sum divided by degrees of freedom. For example, a sum of 12 with 3
            ' degrees of freedom gives 4.
            For Number116 = 1 To 4
                If Indices18(Number116) > 0 Then
                    Samples01(Number116) = Samples07(Number116) / Indices18(Number116)
                Else
                    Samples01(Number116) = 0
                End If
            Next

            ' Each call passes coefficients in Samples10, mean squares in Samples11 and degrees of
            ' freedom in Samples12. The magnitude of the first argument matches how many entries
            ' were filled. Here the result is (MS1 - MS3) / (levels2 × count). With 4 levels and 2
            ' values per cell, both coefficients are ±1/8.
            If _dimensions(2) * _dimensions(3) > 0 Then
                Samples10(1) = 1 / (_dimensions(2) * _dimensions(3))
                Samples10(2) = -1 / (_dimensions(2) * _dimensions(3))
                Samples11(1) = Samples01(1)
                Samples11(2) = Samples01(3)
                Samples12(1) = Indices18(1)
                Samples12(2) = Indices18(3)
                HypothesisCalculator.ComputeConfidenceBounds(-2, Samples10, Samples11, Samples12, Real30, Samples02(1), Samples08(1), Samples09(1))
            End If

            ' This call uses the same form with MS2 and MS3, scaled by levels1 × count.
            If _dimensions(1) * _dimensions(3) > 0 Then
                Samples10(1) = 1 / (_dimensions(1) * _dimensions(3))
                Samples10(2) = -1 / (_dimensions(1) * _dimensions(3))
                Samples11(1) = Samples01(2)
                Samples11(2) = Samples01(3)
                Samples12(1) = Indices18(2)
                Samples12(2) = Indices18(3)
                HypothesisCalculator.ComputeConfidenceBounds(-2, Samples10, Samples11, Samples12, Real30, Samples02(2), Samples08(2), Samples09(2))
            End If

            ' This combination is (MS3 - MS4) / count. The product guards above, and this one,
            ' avoid dividing by a zero size.
            If _dimensions(3) > 0 Then
                Samples10(1) = 1 / _dimensions(3)
                Samples10(2) = -1 / _dimensions(3)
                Samples11(1) = Samples01(3)
                Samples11(2) = Samples01(4)
                Samples12(1) = Indices18(3)
                Samples12(2) = Indices18(4)
                HypothesisCalculator.ComputeConfidenceBounds(-2, Samples10, Samples11, Samples12, Real30, Samples02(3), Samples08(3), Samples09(3))
            End If

            ' This call passes slot 4's mean square alone with coefficient 1. Slots 2 and up keep
            ' the values from the previous call.
            Samples10(1) = 1
            Samples11(1) = Samples01(4)
            Samples12(1) = Indices18(4)
            HypothesisCalculator.ComputeConfidenceBounds(1, Samples10, Samples11, Samples12, Real30, Samples02(4), Samples08(4), Samples09(4))

            ' This call weights three mean squares. For example, with 3 levels of factor 1 and 2
            ' values per cell, the coefficients are 1/6, 2/6 and -1/2. The results go to Real24,
            ' Real23 and Real22.
            If _dimensions(1) * _dimensions(3) > 0 Then
                Samples10(1) = 1 / (_dimensions(1) * _dimensions(3))
                Samples10(2) = (_dimensions(1) - 1) / (_dimensions(1) * _dimensions(3))
                Samples10(3) = -1 / _dimensions(3)
                Samples11(1) = Samples01(2)
                Samples11(2) = Samples01(3)
                Samples11(3) = Samples01(4)
                Samples12(1) = Indices18(2)
                Samples12(2) = Indices18(3)
                Samples12(3) = Indices18(4)
                HypothesisCalculator.ComputeConfidenceBounds(-3, Samples10, Samples11, Samples12, Real30, Real24, Real23, Real22)
            End If

            ' This call has the same first two coefficients, but the third is (count - 1)/count
            ' and positive. The results go to Real21, Real20 and Real19.
            If _dimensions(1) * _dimensions(3) > 0 Then
                Samples10(1) = 1 / (_dimensions(1) * _dimensions(3))
                Samples10(2) = (_dimensions(1) - 1) / (_dimensions(1) * _dimensions(3))
                Samples10(3) = (_dimensions(3) - 1) / _dimensions(3)
                Samples11(1) = Samples01(2)
                Samples11(2) = Samples01(3)
                Samples11(3) = Samples01(4)
                Samples12(1) = Indices18(2)
                Samples12(2) = Indices18(3)
                Samples12(3) = Indices18(4)
                HypothesisCalculator.ComputeConfidenceBounds(3, Samples10, Samples11, Samples12, Real30, Real21, Real20, Real19)
            End If

            ' This call passes the three sizes themselves as coefficients, alongside all four mean
            ' squares and degrees of freedom.
            Samples10(1) = _dimensions(1)
            Samples10(2) = _dimensions(2)
            Samples10(3) = _dimensions(3)
            Samples11(1) = Samples01(1)
            Samples11(2) = Samples01(2)
            Samples11(3) = Samples01(3)
            Samples11(4) = Samples01(4)
            Samples12(1) = Indices18(1)
            Samples12(2) = Indices18(2)
            Samples12(3) = Indices18(3)
            Samples12(4) = Indices18(4)
            HypothesisCalculator.ComputeConfidenceBounds(-4, Samples10, Samples11, Samples12, Real30, Real18, Real17, Real16)

            ' This call uses four coefficients. With 3 and 4 levels and 2 values per cell, they
            ' are 1/8, 1/6, 5/24 and 1/2.
            If _dimensions(1) * _dimensions(3) > 0 Then
                Samples10(1) = 1 / _dimensions(2) / _dimensions(3)
                Samples10(2) = 1 / _dimensions(1) / _dimensions(3)
                Samples10(3) = (_dimensions(1) * _dimensions(2) - _dimensions(1) - _dimensions(2)) / (_dimensions(1) * _dimensions(2) * _dimensions(3))
                Samples10(4) = _dimensions(1) * _dimensions(2) * (_dimensions(3) - 1.0) / (_dimensions(1) * _dimensions(2) * _dimensions(3))
                Samples11(1) = Samples01(1)
                Samples11(2) = Samples01(2)
                Samples11(3) = Samples01(3)
                Samples11(4) = Samples01(4)
                Samples12(1) = Indices18(1)
                Samples12(2) = Indices18(2)
                Samples12(3) = Indices18(3)
                Samples12(4) = Indices18(4)
                HypothesisCalculator.ComputeConfidenceBounds(4, Samples10, Samples11, Samples12, Real30, Real15, Real14, Real13)
            End If

        End Sub

    End Class
End Namespace
