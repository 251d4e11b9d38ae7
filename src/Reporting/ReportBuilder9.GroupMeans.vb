' Prints a table of group means: for each flagged item it divides a summed value by its count,
' optionally compares that mean with a reference row's mean, and writes the ratio and a tail
' probability. A pooled mean is computed first because rows that reference Number88 use it as
' their denominator. The title block and header rows are written only when the first flagged item
' is reached, so with no flagged items only the footer appears. Payloads01 is a scratch row
' buffer, re-dimensioned before each row. Footer rows report the pooled totals and the overall
' count.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9
    Private Payloads01 As Object()

    Private Sub WriteGroupMeans()
        'calculates
        ReportSettings.PageLayout.OutputWidth = 9
        ' Pooled mean, e.g. Real25 = 20 over ValidCount = 10 gives Real09 = 2.
        If CurrentItem.ValidCount > 0 Then
            Real09 = Real25 / CurrentItem.ValidCount
        Else
            'avoid divide by zero errors
            Real09 = 0.0
        End If

        Real08 = Real26 / (CurrentItem.TotalCount - 1)
        Number23 = 0
        'print title lines
        CurrentHeight.FirstSectionTitle = 1
        ' Only items whose Indices14 entry is 1 are printed; Number23 counts them so the headers
        ' appear once.
        For Number116 = 1 To CurrentItem.ItemCount
            If Indices14(Number116) = 1 Then
                Number23 += 1
                If Number23 = 1 Then
                    CurrentHeight.TitleRuler = Rulers(1)
                    ReportPrinter.WriteTitleBlock(CurrentHeight)
                    ReportPrinter.ApplyTabStops(Rulers(6), CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(847101), 0, CurrentHeight)
                    ReportPrinter.AddSectionEntry(89, 12, Number74, SectionLists)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 0)
                    ReportPrinter.WriteRow(Labels06(20), 0, "", 0, Labels06(78), 0, Labels06(80), 0, "", 0, Labels06(28), 0, CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
                    ReportPrinter.WriteRow(Labels06(30), 0, Labels06(21), 0, Labels06(79), 0, Labels06(90), 0, Labels06(27), 0, Labels06(81), 0, CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)
                End If
                ' ReDim without Preserve resets every slot, so cells left unset (slots 4 to 6 for
                ' an empty group, or the label for items past 3) print as empty; slot 0 is unused.
                ReDim Payloads01(7)
                Number59 = Indices18(Number116)
                Number118 = 1
                Select Case Number116
                    Case 1
                        Payloads01(1) = Text15
                    Case 2
                        ' Rows 2 and 3 are still counted but not written when Number117 is
                        ' nonzero.
                        If Number117 <> 0 Then
                            Number118 = 0
                        End If
                        Payloads01(1) = Text16
                    Case 3
                        If Number117 <> 0 Then
                            Number118 = 0
                        End If
                        Payloads01(1) = StringTable.GetString(1070316)
                End Select
                Payloads01(2) = Number59
                Payloads01(3) = Samples07(Number116)
                ' A group with no members skips the mean and ratio, printing only its label and
                ' counts.
                If Number59 > 0 Then
                    Real07 = Samples07(Number116) / Number59
                    Payloads01(4) = Real07
                    ' Indices12 names the row whose mean is the denominator; zero means no
                    ' comparison.
                    If Indices12(Number116) > 0 Then
                        ' When the reference is Number88, the pooled mean and ValidCount stand in
                        ' for a row's mean and count.
                        If Indices12(Number116) = Number88 Then
                            Real06 = Real09
                            Real05 = CurrentItem.ValidCount
                            If Real05 = 0.0 Then
                                Real06 = 0.0
                            End If
                        Else
                            Real05 = Indices18(Indices12(Number116))
                            If Real05 > 0.0 Then
                                Real06 = Samples07(Indices12(Number116)) / Indices18(Indices12(Number116))
                            Else
                                Real06 = 0.0
                            End If
                        End If
                        ' Example: group mean 3 against reference mean 2 gives ratio 1.5, passed
                        ' to FCdf with the group count and reference count; 1 minus that result
                        ' becomes the probability, while a ratio of zero or less gets probability
                        ' 1.
                        If Real06 > 0.0 Then
                            Real04 = Real07 / Real06
                            Real03 = Number59
                            Real02 = NormalDistribution.FCdf(Real04, Real03, Real05)
                            If Real04 > 0.0 Then
                                Real02 = 1.0 - Real02
                            Else
                                Real02 = 1.0
                            End If
                            Payloads01(5) = ValueFormatter.FormatValue(Real04, StringTable.GetString(894086))
                            Payloads01(6) = ValueFormatter.FormatValue(Real02, StringTable.GetString(892374))
                            ' Probabilities below the Real30 threshold get a marker appended to
                            ' the ratio cell.
                            If Real02 >= 0.0 And Real02 < Real30 Then
                                Payloads01(5) = Payloads01(5) & StringTable.GetString(193246)
                            End If
                        End If
                    End If
                End If
                If Number118 <> 0 Then
                    ReportPrinter.WriteRow(Payloads01(1), 0, Payloads01(2), 0, Payloads01(3), Number95, Payloads01(4), Number95, Payloads01(5), Number95, Payloads01(6), Number95, CurrentHeight)
                End If
            End If
        Next

        ReDim Payloads01(4)
        Payloads01(1) = StringTable.GetString(503758)
        Payloads01(2) = CurrentItem.ValidCount
        Payloads01(3) = Real25
        ' With no valid members the mean cell stays empty rather than showing the zero set above.
        If CurrentItem.ValidCount > 0 Then
            Payloads01(4) = Real09
        End If
        ReportPrinter.WriteCells(Payloads01(1), 0, Payloads01(2), 0, Payloads01(3), Number95, Payloads01(4), Number95, CurrentHeight)
        ReDim Payloads01(3)
        Payloads01(1) = Labels06(32)
        ' TotalCount minus one and Real26 are the same pair divided into Real08 at the top.
        Payloads01(2) = CurrentItem.TotalCount - 1
        Payloads01(3) = Real26
        ReportPrinter.WriteCells(Payloads01(1), 0, Payloads01(2), Number95, Payloads01(3), Number95, CurrentHeight)
        ReportPrinter.WriteCells(Labels06(43), 0, CurrentItem.TotalCount, Number95, CurrentHeight)
        ReportPrinter.WriteBlankLine(CurrentHeight)
    End Sub
End Class
End Namespace
