' Writes a fixed block of text lines into a report for one layout record, choosing the block by
' the record's RecOrd value and then appending four more lines when RecInstance is non-zero. Every
' line of text comes either from StringTable.GetString by numeric ID or from
' ReportSettings.MessageTexts by index. All output goes through ReportPrinter with the same e, so
' the lines land in the order the calls are made. Nothing is computed and no state is kept here;
' the result depends only on the two fields read from Dbf.
Namespace Reporting

Partial Module EigenSolver
    ''' <summary>
    ''' Reads only Dbf.RecOrd and Dbf.RecInstance and passes e unchanged to every ReportPrinter
    ''' call. Neither parameter is assigned here, even though both are declared ByRef.
    ''' </summary>
    Public Sub WriteRecordFields(ByRef Dbf As LayoutModel.LayoutCell, ByRef e As ReportTypes.HeType)
        ' There is no Case Else, so a RecOrd with no matching case writes nothing from this Select
        ' and goes straight to the RecInstance check. That includes 0, negatives, 18, 19 and
        ' anything above 26.
        Select Case Dbf.RecOrd
            ' Most cases share one shape: a blank line, then string 1151281, then the case's own
            ' strings, then a closing blank line. In cases 1 to 4, string 1151296 also comes
            ' second.
            Case 1
                ReportPrinter.WriteBlankLine(e)
                ' Every WriteCells call in this method passes 0 as its second argument, so the
                ' lines differ only in their text.
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151296), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151464), 0, e)
                ' String 1151646 closes both case 1 and case 2, so the two blocks differ only in
                ' their third text line (1151464 here, 1151778 in case 2).
                ReportPrinter.WriteCells(StringTable.GetString(1151646), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 2
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151296), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151778), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151646), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Case 3 is the longest of the first four, with four strings after the shared pair,
            ' for six text lines between its blank lines.
            Case 3
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151296), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151960), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152134), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152292), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152472), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Case 4 has the shortest block among cases 1 to 4: only the two shared strings and
            ' 1152624.
            Case 4
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1151296), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152624), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' From case 5 onward, 1151281 is the only string shared by every case; the second line
            ' varies from case to case.
            Case 5
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152645), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152813), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1152985), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153167), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 6
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153242), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153422), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153600), 0, e)
                ' String 1153823 ends case 6 and is reused as the last text line of cases 20, 21
                ' and 22.
                ReportPrinter.WriteCells(StringTable.GetString(1153635), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153823), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 7
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154035), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154189), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154353), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 8
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154398), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154592), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154788), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1154982), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 9
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155019), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155213), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 10
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155415), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155571), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Cases 11 and 12 both end with string 1155854 and differ only in the middle line
            ' (1155682 versus 1155909).
            Case 11
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155682), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155854), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 12
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155909), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1155854), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 13
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156097), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156277), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Cases 14 and 15 share 1156356 as the middle line and differ only in the last one
            ' (1156542 versus 1156730).
            Case 14
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156356), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156542), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 15
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156356), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156730), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' RecOrd 16 and 17 produce identical output: a blank line, 1151281, 1156914 and a
            ' blank line.
            Case 16, 17
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1156914), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Cases 20, 21 and 22 end with the same pair, 1157376 then 1153823. Cases 20 and 22
            ' also share 1157052, so those two differ only in their third line.
            Case 20
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157052), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157238), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157376), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153823), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 21
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157550), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157736), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157376), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153823), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 22
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157052), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157882), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1157376), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1153823), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Cases 23 and 24 both start their own text with 1158022. Case 23 adds three more
            ' strings and case 24 adds five.
            Case 23
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158022), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158200), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158293), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158473), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Case 24 writes the most text lines of any case: seven between its blank lines.
            Case 24
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158022), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158691), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158841), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1158973), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159070), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159206), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 25
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159358), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159582), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159818), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Case 26 writes a leading blank line and three text lines. It has no closing
            ' WriteBlankLine, unlike the other cases.
            Case 26
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1151281), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1159974), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1160198), 0, e)
        End Select
        ' The check runs after the Select whatever RecOrd was, so these four lines can follow any
        ' case block, or stand alone when no case matched. There is no blank line before them, so
        ' they come straight after the case block's last line.
        If Dbf.RecInstance <> 0 Then
            ' The messages are written in index order 77, 74, 75, 76, not in numeric order.
            ' Reordering these calls changes the order of the lines in the report.
            ReportPrinter.WriteCells(ReportSettings.MessageTexts(77), 0, e)
            ReportPrinter.WriteCells(ReportSettings.MessageTexts(74), 0, e)
            ReportPrinter.WriteCells(ReportSettings.MessageTexts(75), 0, e)
            ReportPrinter.WriteCells(ReportSettings.MessageTexts(76), 0, e)
        End If

    End Sub

End Module
End Namespace
