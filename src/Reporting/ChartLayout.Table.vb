' Writes a chart's table through ReportPrinter, with every call sharing the HeSettings object.
' BuildHeader writes the title block and tab stops, then a heading whose shape depends on
' _options.TitleMode. BuildTable walks rows 1 to Repeats and writes one five-cell row for each
' selected entry. Level counts the rows written since the last reset, and a new count starts at
' PageLimit rows or at the final row.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Namespace Reporting
    Partial Friend NotInheritable Class ChartLayout

#Region "Methods"

        Private Sub BuildTable()

            ReportSettings.PageLayout.OutputWidth = 7 + _options.StartOffset

            Level = 0

            HeSettings.FirstSectionTitle = 1
            For _rowIndex = 1 To Repeats
                ' Only rows flagged 1 in Partners are written, but the last row is written
                ' regardless of its flag.
                If Partners(_rowIndex) = 1 Or _rowIndex = Repeats Then
                    ' ReDim resets all cells each row, so cell 3 on the last row is never carried
                    ' over from an earlier row.
                    ReDim Records(5)

                    If Indices(_rowIndex) = 0 Then
                        Records(5) = Names(46)
                    Else
                        Records(5) = Names(47)
                    End If

                    ' A position of 0 or less, or the last row, leaves cell 3 unset.
                    If _rowIndex < Repeats Then
                        If Positions(_rowIndex) > 0 Then Records(3) = LabelTable(Positions(_rowIndex), 0)
                    End If

                    Level = Level + 1
                    ' ConfigureRuler runs only on the first written row after each reset of Level.
                    If Level = 1 Then ConfigureRuler()

                    Records(1) = LabelTable(_rowIndex, 0)
                    ' Both branches append the same suffix. The reflected VB.Strings call's result
                    ' on the label, minus 64, indexes Labels; for example, a result of 67 picks
                    ' Labels(3).
                    If Len(Records(1)) = 1 And _rowIndex < Repeats Then
                        Records(1) = Records(1) & StringTable.GetString(476397) & Labels(CInt(GetType(VB.Strings).InvokeMember(StringTable.GetString(896412), BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {Records(1)}) - 64))
                    ElseIf InStr(Records(1), StringTable.GetString(37189)) = 2 And _rowIndex < Repeats Then
                        Records(1) = Records(1) & StringTable.GetString(476397) & Labels(CInt(GetType(VB.Strings).InvokeMember(StringTable.GetString(896412), BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {Records(1)}) - 64))
                    End If
                    Records(2) = SizeByFactor(_rowIndex)
                    Records(4) = Headers(_rowIndex)
                    ReportPrinter.WriteRow(Records(1), 0, Records(2), 0, Records(5), 0, Records(3), 0, Records(4), 0, HeSettings)
                    ' Resetting here means the next written row calls ConfigureRuler again.
                    If Level = ReportSettings.PageLayout.PageLimit Or _rowIndex = Repeats Then
                        Level = 0
                    End If


                End If
            Next _rowIndex

            ReportPrinter.WriteCells(Names(23), 0, HeSettings)
            ReportPrinter.WriteBlankLine(HeSettings)
            ReportPrinter.InsertPageBreakIfNeeded(HeSettings)
        End Sub

        Private Sub BuildHeader()

            HeSettings.TitleRuler = _rulers(1)
            ReportPrinter.WriteTitleBlock(HeSettings)
            ReportPrinter.ApplyTabStops(_rulers(7), HeSettings)

            ReportPrinter.ApplyFormatting(HeSettings, 1, 1)

            ' Mode 0 writes a four-column heading preceded by a row holding only the fourth
            ' caption. Any other mode writes a blank line and three captions.
            If _options.TitleMode = 0 Then

                ReportPrinter.WriteSection(StringTable.GetString(800809), StringTable.GetString(800809), 0, HeSettings)
                ReportPrinter.AddSectionEntry(88, 14, Limit, Sections)

                ' The upper row uses formatting (1,0), and the caption row returns to (1,1).
                ReportPrinter.ApplyFormatting(HeSettings, 1, 0)
                ReportPrinter.WriteCells("", 0, "", 0, "", 0, StringTable.GetString(128886), 0, HeSettings)

                ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(799489), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, StringTable.GetString(340974), 0, HeSettings)

            Else
                ReportPrinter.WriteSection(StringTable.GetString(598391), StringTable.GetString(598391), 0, HeSettings)
                ReportPrinter.AddSectionEntry(88, 14, Limit, Sections)

                ReportPrinter.ApplyFormatting(HeSettings, 1, 0)
                ReportPrinter.WriteBlankLine(HeSettings)

                ReportPrinter.ApplyFormatting(HeSettings, 1, 1)
                ReportPrinter.WriteCells(StringTable.GetString(799489), 0, StringTable.GetString(623777), 0, StringTable.GetString(204463), 0, HeSettings)

            End If

            ' Formatting is cleared so that the table rows that follow are unstyled.
            ReportPrinter.ApplyFormatting(HeSettings, 0, 0)


        End Sub


#End Region
    End Class
End Namespace
