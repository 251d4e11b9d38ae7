' Writes the stored model output into report rows and worksheet cells, and does nothing when
' StoreInfo.NumSVC is 0. It first prints one heading row per active slot of StoreInfo.SV, giving
' its name and its first and last column and breaking onto a new page through FillSecondPage. It
' then walks the steps, writing each mapped observation's values into cells chosen by slot number.
' Last, it writes the _subModel.Hessian matrix into slot 17's columns. Lag, Order, ItemIndex,
' [Step] and Fold are shared fields that are reset or overwritten here, and Order serves as both a
' row counter and a column offset.
Namespace Reporting

    Partial Friend NotInheritable Class AnalysisReport

        Private Sub WriteModelOutput()

            If Parameters2.StoreInfo.NumSVC = 0 Then Exit Sub

            Call NoteWriter.AppendText(_panelForm.RichTextBox_Notes, StringTable.GetString(809692))

            ' Lag counts the heading rows on the current page and Order counts the active slots
            ' printed so far; both must start at zero for the page-break test below.
            Lag = 0
            Order = 0
            HeTestKind.FirstSectionTitle = 1
            For ItemIndex = 1 To Parameters2.StoreInfo.NumSV
                With Parameters2.StoreInfo.SV(ItemIndex)
                    If .Active = 1 Then
                        ' FillSecondPage runs before the first active slot and again after each
                        ' reset of Lag.
                        If Lag = 0 Then
                            Call FillSecondPage()
                        End If
                        ' ReDim clears the array on every pass, so a slot whose LCol is not past
                        ' its FCol leaves element 3 empty and shows only its first column.
                        ReDim _rowValues(3)
                        _rowValues(1) = .Name
                        _rowValues(2) = ReportSettings.Columns(.FCol)
                        If .LCol > .FCol Then
                            _rowValues(3) = ReportSettings.Columns(.LCol)
                        End If
                        Call ReportPrinter.WriteCells(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), 0, HeTestKind)
                        Lag = Lag + 1
                        Order = Order + 1
                        ' With PageLimit 3 and NumSVC 5, Lag resets after the third slot (Order 3
                        ' < 5), so the fourth slot starts a new page. When the page fills on the
                        ' last active slot (Order = NumSVC), no empty page is started.
                        If Lag >= ReportSettings.PageLayout.PageLimit And Order < Parameters2.StoreInfo.NumSVC Then
                            Lag = 0
                        End If
                    End If
                End With
            Next ItemIndex
            ' A closing row and a blank line end the heading section before the cell data is
            ' written.
            Call ReportPrinter.WriteCells(StringTable.GetString(895660), 0, HeTestKind)
            Call ReportPrinter.WriteBlankLine(HeTestKind)


            For [Step] = 1 To Parameters2.Summary.Total
                ' ProgressReporter.DoEvents is called on every 50th step (50, 100, ...), not on
                ' every pass.
                If [Step] Mod 50 = 0 Then Call ProgressReporter.DoEvents()
                ' frequencies maps each step to an index in _observations; a step whose value is 0
                ' or negative writes no cells, leaving that row empty.
                Fold = Parameters2.frequencies([Step])
                If Fold > 0 Then
                    With _observations(Fold)
                        For ItemIndex = 1 To Parameters2.StoreInfo.NumSV
                            If Parameters2.StoreInfo.SV(ItemIndex).Active = 1 Then
                                ' The slot number alone chooses which observation field is
                                ' written. Each write goes to row [Step], column FCol + Order - 1,
                                ' so NCols values fill consecutive columns. For example, FCol 4
                                ' with NCols 3 fills columns 4, 5 and 6.
                                Select Case ItemIndex
                                    Case 1
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            ' Xd is read shifted by ReportData.Intercept. With
                                            ' Intercept 1, the first column gets Xd(2) and Xd(1)
                                            ' is never written.
                                            Call CellWriter.WriteNumber(.Xd(Order + Parameters2.ReportData.Intercept), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order


                                    Case 2

                                        ' A positive PredGroup is looked up in category table 0
                                        ' for its label. Otherwise an empty string is written, so
                                        ' the cell is still set.
                                        If .PredGroup > 0 Then
                                            Call CellWriter.WriteLabel(Parameters2.ReportData.Cat(0).C(.PredGroup), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol)
                                        Else
                                            Dim S As String = ""
                                            Call CellWriter.WriteText(S, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol)
                                        End If

                                    Case 3
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Pred(Order).Value, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 4
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Pred(Order).Lower, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 5
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Pred(Order).Upper, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 6
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Score(Order).Value, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 7
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Score(Order).Lower, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 8
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Score(Order).Upper, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 9
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Resid(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 10
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            ' ResidD is a single value, so the same number is
                                            ' repeated in each of the slot's NCols columns.
                                            Call CellWriter.WriteNumber(.ResidD, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 11
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            ' As with ResidD, the single ResidP value is repeated
                                            ' across all NCols columns.
                                            Call CellWriter.WriteNumber(.ResidP, [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 12
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.Hat(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 13
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.DFC(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 14
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.DFCBar(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                    Case 15
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.DFChi2(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order


                                    Case 16
                                        For Order = 1 To Parameters2.StoreInfo.SV(ItemIndex).NCols
                                            Call CellWriter.WriteNumber(.DFDev(Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)
                                        Next Order

                                End Select
                            End If
                        Next ItemIndex

                    End With
                End If
            Next [Step]
            ' Store Hessian in interation column
            ItemIndex = 17
            ' Slot 17 has no case in the Select above, so this matrix is the only thing written to
            ' its columns. The test uses And, so both conditions are always evaluated.
            If Parameters2.StoreInfo.SV(ItemIndex).NCols > 0 And Parameters2.StoreInfo.SV(ItemIndex).Active = 1 Then
                For [Step] = 1 To Parameters2.NumParameters
                    For Order = 1 To Parameters2.NumParameters

                        ' The matrix is NumParameters by NumParameters, written from row 1 at
                        ' column FCol. With NumParameters 2, it fills rows 1 and 2 in columns FCol
                        ' and FCol + 1.
                        Call CellWriter.WriteNumber(_subModel.Hessian([Step], Order), [Step], Parameters2.StoreInfo.SV(ItemIndex).FCol + Order - 1)

                    Next Order
                Next [Step]
            End If

        End Sub

    End Class

End Namespace
