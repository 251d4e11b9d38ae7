' Writes two report table headers and the rows of a summary table built from a series of entries.
' WriteSummaryRows walks entries 1 through Number88 and keeps only marked entries and the last
' one. The first time it counts a row, it writes a header block through ReportPrinter. It then
' fills a six-slot row for each kept entry from StringTable text, _dimensions products and the
' Samples arrays. Number23 counts rows since the last header and is reset at the page limit or the
' final entry. BuildSummary writes a separate four-column header, and both methods share
' CurrentHeight, Rulers and Labels06 with the rest of the class.
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder9


#Region " VARIABLES SPECIFIC TO THIS ROUTINE "

#End Region


#Region " POWER MAINTENANCE SPECIFIC ROUTINES "

#Region " HEADER SHEET "

    Private Sub WriteSummaryRows()

        ' The output width grows with the item count: 7 plus ItemCount, so 5 items give 12.
        ReportSettings.PageLayout.OutputWidth =
               7 + CurrentItem.ItemCount

        ' Number23 counts rows written since the last header, so starting it at zero makes the
        ' first kept entry write the header block.
        Number23 = 0
        CurrentHeight.FirstSectionTitle = 1

        'add GRAPH HEADERS
        '********************************************************
        For Number116 = 1 To Number88
            'If first one of this sheet or last one, change headers
            If Indices14(Number116) = 1 Or
                   Number116 = Number88 Then
                '*****************************************************
                'add new graph header sheet
                Number23 = Number23 + 1
                ' A header block is written only when this is the first row since the counter was
                ' last reset, which happens at the start and after each reset.
                If Number23 = 1 Then
                    CurrentHeight.TitleRuler = Rulers(1)
                    ReportPrinter.WriteTitleBlock(CurrentHeight)
                    ReportPrinter.ApplyTabStops(Rulers(4), CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(846975), 0, CurrentHeight)
                    ReportPrinter.AddSectionEntry(82, 8, Number74, SectionLists)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 0)
                    ' Both percentage labels use 100 * (1 - Real30), so a Real30 of 0.05 gives 95.
                    ReportPrinter.WriteRow(Labels06(20), 0, "", 0, Labels06(22), 0,
                                         StringTable.GetString(463147), 0,
                                         StringTable.GetString(416322) & CStr(100 * (1 - Real30)) &
                                         StringTable.GetString(29085), 0,
                                         StringTable.GetString(416393) & CStr(100 * (1 - Real30)) &
                                         StringTable.GetString(29085), 0, CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
                    ReportPrinter.WriteRow(Labels06(30), 0, Labels06(21), 0, Labels06(26), 0,
                                         StringTable.GetString(853024), 0, Labels06(10), 0,
                                         Labels06(10), 0, CurrentHeight)
                    ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)
                    'now back to regular fill
                End If
                '*****************************************************

                ReDim Payloads01(6)
                ' The ReDim above gives a fresh, empty six-slot row on each pass, so slots 5 and 6
                ' stay empty unless they are filled below. Setting Number118 to 1 means the row is
                ' written unless a case clears it.
                Number118 = 1
                Select Case Number116
                    Case 1
                        '*****************************************************
                        Payloads01(1) = Text15 &
                                        StringTable.GetString(1070058)
                        ' With Number117 set, the first entry shows only the product of
                        ' _dimensions(2) and _dimensions(3). Otherwise it also shows
                        ' _dimensions(3) on its own, so dimensions of 4 and 10 give 10 and 40.
                        If Number117 Then
                            Payloads01(3) = StringTable.GetString(1070067) &
                                            CType(_dimensions(2) * _dimensions(3), String) &
                                            StringTable.GetString(909801)
                        Else
                            Payloads01(3) = StringTable.GetString(1070067) &
                                            CType(_dimensions(3), String) &
                                            StringTable.GetString(1070072) &
                                            CType(_dimensions(2) * _dimensions(3), String) &
                                            StringTable.GetString(909801)
                        End If
                        '*****************************************************
                    Case 2
                        ' With Number117 set, entries 2 and 3 write no row, and the counter reset
                        ' further down is skipped for them as well.
                        If Number117 Then
                            Number118 = False
                        End If
                        Payloads01(1) = Text16 &
                                        StringTable.GetString(1070083)
                        '*****************************************************
                        Payloads01(3) = StringTable.GetString(1070067) &
                                        CType(_dimensions(3), String) &
                                        StringTable.GetString(1070072) &
                                        CType(_dimensions(1) * _dimensions(3), String) &
                                        StringTable.GetString(1070092)
                    Case 3
                        If Number117 Then
                            Number118 = False
                        End If
                        Payloads01(1) = StringTable.GetString(1070099)
                        '*****************************************************
                        Payloads01(3) = StringTable.GetString(1070067) &
                                        CType(_dimensions(3), String) &
                                        StringTable.GetString(1070132)
                    ' Every entry past 3 uses the same fixed description strings.
                    Case Else
                        Payloads01(1) = StringTable.GetString(1070141)
                        Payloads01(3) = StringTable.GetString(352836)
                End Select
                'end of scaling section
                '*****************************************************


                Payloads01(2) = Indices18(Number116)
                Payloads01(4) = Samples02(Number116)

                If Number118 Then
                    ' Slots 5 and 6 are filled only when both samples are nonzero. If either
                    ' sample is zero, both slots stay empty.
                    If Samples08(Number116) <> 0 And
                           Samples09(Number116) <> 0 Then
                        Payloads01(5) = Samples08(Number116)
                        Payloads01(6) = Samples09(Number116)
                    End If

                    ' The last three columns take Number95 as their second argument, while the
                    ' first three take 0.
                    ReportPrinter.WriteRow(Payloads01(1), 0,
                                         Payloads01(2),
                                         0, Payloads01(3),
                                         0, Payloads01(4),
                                         Number95,
                                         Payloads01(5),
                                         Number95,
                                         Payloads01(6),
                                         Number95, CurrentHeight)
                    '*****************************************************
                    If (Number23 =
                        ReportSettings.PageLayout.PageLimit _
                        Or Number116 = Number88) Then
                        ' Resetting the counter at the page limit makes the next kept entry write
                        ' a fresh header block before its row.
                        Number23 = 0
                    End If
                    '******************************************************
                End If
            End If
        Next

        ' A trailing blank line follows the table only when IntegerValue101 is nonzero.
        If IntegerValue101 Then
            ReportPrinter.WriteBlankLine(CurrentHeight)
        End If

    End Sub
#End Region


#Region " HEADER2 "

    ''' <summary>
    ''' Writes a header using the Rulers(7) tab stops: a title block, a section entry, then a row
    ''' with only the fourth cell labelled, above a row of four column headings.
    ''' </summary>
    Private Sub BuildSummary()

        CurrentHeight.TitleRuler = Rulers(1)
        ReportPrinter.WriteTitleBlock(CurrentHeight)
        ReportPrinter.ApplyTabStops(Rulers(7), CurrentHeight)
        ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
        ReportPrinter.WriteSectionTitle(Labels06(14), 0, CurrentHeight)
        ReportPrinter.AddSectionEntry(88, 14, Number74, SectionLists)
        ReportPrinter.ApplyFormatting(CurrentHeight, 1, 0)
        ' The three empty leading cells place Labels06(34) over the fourth column.
        ReportPrinter.WriteCells("", 0, "", 0, "", 0, Labels06(34), 0, CurrentHeight)
        ReportPrinter.ApplyFormatting(CurrentHeight, 1, 1)
        ReportPrinter.WriteCells(Labels06(30), 0, Labels06(33), 0, Labels06(37), 0, Labels06(35), 0, CurrentHeight)
        ' Formatting is set back to 0, 0 before later rows, the same way the header in
        ' WriteSummaryRows ends.
        ReportPrinter.ApplyFormatting(CurrentHeight, 0, 0)

    End Sub

#End Region


#End Region


End Class
End Namespace
