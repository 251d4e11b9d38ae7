' Writes one of twenty-one fixed text blocks to the report output passed in as e, chosen by the
' number d. Each text line is fetched from StringTable by a numeric id and handed to
' ReportPrinter.WriteCells, with WriteBlankLine used as a spacer. Before writing, each numbered
' block checks whether it will fit by adding its own size to ReportSettings.PageLayout.CurrentPage
' and comparing the sum with PageLimit. If it will not fit, ReportPrinter.WriteTitleBlock runs
' first. Values 22 to 25 write nothing, and any other value writes a single fallback line.
Namespace Reporting
Partial Module RegressionMethods

    ''' <summary>
    ''' The only thing this routine does is call ReportPrinter; it returns no value and does not
    ''' assign d or e. e is passed unchanged to every printer call, so all the output of one call
    ''' goes to the same target. Each call emits at most one block, so a caller that wants several
    ''' blocks must call it once per number, in the order the blocks should appear.
    ''' </summary>
    Public Sub WriteReportSection(ByRef d As Integer, ByRef e As ReportTypes.HeType)

        ' d is read once, and Visual Basic runs only the first matching Case with no fall-through.
        ' A number therefore selects exactly one block, and cases that share text still have to
        ' repeat it in full.
        Select Case d
            Case 1
                ' In every case from 1 to 21, the number added to CurrentPage is one more than the
                ' number of WriteCells and WriteBlankLine calls in that case. Here that is two
                ' cells plus one, which gives 3. For example, with CurrentPage 50 and PageLimit
                ' 52, 50 + 3 = 53 exceeds 52, so the title block is written first. With PageLimit
                ' 53 it is not. If lines are added to or removed from a case, this offset has to
                ' change with them.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ' The fit test runs once, before the first line of the block. The title block
                    ' is therefore written ahead of the block rather than partway through it, and
                    ' no later line in the case is checked again.
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ' The second argument to WriteCells is 0 in every call in this routine, so only
                ' the string id differs from line to line.
                ReportPrinter.WriteCells(StringTable.GetString(1088456), 0, e)
                ' The same id, 1088686, also closes case 2, so changing that entry in StringTable
                ' alters both blocks.
                ReportPrinter.WriteCells(StringTable.GetString(1088686), 0, e)
            Case 2
                ' This block has the same shape and offset as case 1. Only the first string id
                ' differs.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1088856), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1088686), 0, e)
            Case 3
                ' Two lines plus one gives 3. The pair of ids used here appears in no other case.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1089068), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1089254), 0, e)
            Case 4
                ' Six cells plus two blank lines make eight rows, and adding one gives 9.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 9
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1089404), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1089600), 0, e)
                ' Blank lines count toward the offset in the same way as text lines.
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1089788), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1089990), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1090126), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1090328), 0, e)
            Case 5
                ' Six WriteCells calls plus one give 7. The empty-string cell below counts as one
                ' of the six.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 7
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1090373), 0, e)
                ' An empty string boxed with CObj is written as its own cell instead of through
                ' WriteBlankLine. It is still one of the rows covered by the offset.
                ReportPrinter.WriteCells(CObj(""), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1090555), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1090765), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1090965), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1091155), 0, e)
            Case 6
                ' Four cells and one blank line make five, so the offset is 6.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 6
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1091230), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1091440), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1091654), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1091824), 0, e)
            Case 7
                ' Nine cells and two blank lines make eleven, so the offset is 12.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 12
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1092042), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1092252), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1092462), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1092646), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1092832), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1093026), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1093224), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1093394), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1093600), 0, e)
            Case 8
                ' This block writes exactly the first five lines of case 4, using the same ids
                ' 1089404 to 1089990, and stops before that case's second blank line and last
                ' pair. That is why its offset is 6 rather than 9. An edit to those StringTable
                ' entries shows up in both blocks.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 6
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1089404), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1089600), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1089788), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1089990), 0, e)
            Case 9
                ' Two lines plus one give 3. The second id, 1094030, is shared with case 10.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1093820), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1094030), 0, e)
            Case 10
                ' Case 10 has the same layout as case 9. Only the first line's id differs, and the
                ' second line reuses 1094030.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1094160), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1094030), 0, e)
            Case 11
                ' Three cells plus one give 4.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 4
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1094374), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1094594), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1094812), 0, e)
            Case 12
                ' A single cell needs the smallest offset in the routine: one line plus one gives
                ' 2.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 2
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1095012), 0, e)
            Case 13
                ' Cases 13 to 17 and 19 to 21 all start with id 17547 and end with a blank line.
                ' Both of these count in the offset. Here seven cells and two blank lines make
                ' nine, so the offset is 10.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 10
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1095222), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1095402), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1095590), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1095766), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1095883), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1096073), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 14
                ' Four cells and a trailing blank line make five, so the offset is 6.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 6
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1096251), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1096449), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1096643), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 15
                ' Nine cells and two blank lines make eleven, so the offset is 12.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 12
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1096813), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1097001), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1097191), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1097383), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1097557), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1097717), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1097905), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098105), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 16
                ' Seven cells and two blank lines make nine, so the offset is 10.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 10
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098170), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098326), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098488), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1098595), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098765), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1098935), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 17
                ' Along with case 20 this is the largest block: sixteen cells and three blank
                ' lines make nineteen rows, and the offset is 20.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 20
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099016), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099188), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099356), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099475), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099641), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099807), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1099983), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1100173), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1100214), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1100297), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1100479), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1100673), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1100861), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1100890), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101072), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 18
                ' Like cases 1 and 9, this block has two cells and no leading 17547 line, so the
                ' offset is 3.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 3
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(1101117), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101275), 0, e)
            Case 19
                ' Five cells and one blank line make six, so the offset is 7.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 7
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101338), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101512), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101686), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101856), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 20
                ' Fifteen cells and four blank lines make nineteen rows, so the offset is 20, the
                ' same as case 17.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 20
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1101887), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1102077), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1102267), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1102352), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1102540), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1102724), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1102898), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1103080), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1103183), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1103359), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1103527), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1103705), 0, e)
                ReportPrinter.WriteBlankLine(e)
                ReportPrinter.WriteCells(StringTable.GetString(1103812), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1103994), 0, e)
                ReportPrinter.WriteBlankLine(e)
            Case 21
                ' Four cells and a trailing blank line make five, so the offset is 6.
                Dim neededRows As Integer = ReportSettings.PageLayout.CurrentPage + 6
                If neededRows > ReportSettings.PageLayout.PageLimit Then
                    ReportPrinter.WriteTitleBlock(e)
                End If
                ReportPrinter.WriteCells(StringTable.GetString(17547), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1104134), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1104318), 0, e)
                ReportPrinter.WriteCells(StringTable.GetString(1104502), 0, e)
                ReportPrinter.WriteBlankLine(e)
            ' Because 22 to 25 are listed with empty bodies, they write nothing, skip the page
            ' check, and never reach Case Else.
            Case 22
            Case 23
            Case 24
            Case 25
            ' This branch catches 0, negative numbers and anything above 25.
            Case Else
                ' The fallback line is written without the page-limit check the numbered cases
                ' perform, so no title block is ever written before it.
                ReportPrinter.WriteCells(StringTable.GetString(50054), 0, e)
        End Select
    End Sub
End Module
End Namespace
