' Writes the opening block of a capability report for the current Layer and Index, appending a
' note to the notes panel before the title block. It then writes two titled sections: one with a
' caption, a column header row and rows of the lower and upper xbarLow/xbarUp, rbarLow/rbarUp and
' sbarLow/sbarUp values, and one with a four-row table drawn from columns 0 to 3 of
' CorrelationMatrix, Matrix, Grid and Surface. A final line shows Ordering(Layer). Every
' ReportPrinter call reads the shared Orientation object, so its TitleRuler, FirstSectionTitle and
' Underline fields are set just before the calls that use them.
Namespace Reporting
    Partial Friend NotInheritable Class CapabilityCalculator

        Private Sub WriteReportHeader()

            ReportSettings.PageLayout.OutputWidth = 15
            Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Tokens(20))
            ' TitleRuler must be set before WriteTitleBlock, which receives Orientation and so
            ' sees the ruler chosen here.
            Orientation.TitleRuler = Rulers(6)

            Call ReportPrinter.WriteTitleBlock(Orientation)
            Call ReportPrinter.ApplyTabStops(Rulers(1), Orientation)
            Call ProgressReporter.DoEvents()

            Call ReportPrinter.ApplyFormatting(Orientation, 1, 1)
            Orientation.FirstSectionTitle = 1
            ' FirstSectionTitle is set to 1 on the line above before each WriteSection call, here
            ' and again for the second section.
            Call ReportPrinter.WriteSection(Tokens(20) & Footer, Tokens(20) & Footer, 0, Orientation)
            ' The second argument, 20, matches the index of Tokens(20) used in the section title
            ' just written; the second section pairs 125 with 25 the same way.
            Call ReportPrinter.AddSectionEntry(124, 20, Section, Sections)

            Call ReportPrinter.ApplyTabStops(Rulers(2), Orientation)

            ' The caption line is written with Underline at 0, and the header row after it with
            ' Underline at -1.
            Orientation.Underline = 0
            Call ReportPrinter.WriteCells(Tokens(21), 0, Orientation)
            Orientation.Underline = -1
            Call ReportPrinter.WriteCells(Tokens(22), 0, _
                StringTable.GetString(878893), 0, _
                StringTable.GetString(373436), 0, _
                StringTable.GetString(843224), 0, _
                Orientation)

            Call ReportPrinter.ApplyFormatting(Orientation, 0, 0)

            ' Each limit value is followed by Index, the same argument passed after every value
            ' cell in this method.
            Call ReportPrinter.WriteCells(Tokens(7), 0, _
                QcParams.xbarLow(Layer), Index, _
                QcParams.rbarLow(Layer), Index, _
                QcParams.sbarLow(Layer), Index, _
                Orientation)

            Call ReportPrinter.WriteCells(Tokens(8), 0, _
                QcParams.xbarUp(Layer), Index, _
                QcParams.rbarUp(Layer), Index, _
                QcParams.sbarUp(Layer), Index, _
                Orientation)

            Call ReportPrinter.WriteBlankLine(Orientation)

            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyFormatting(Orientation, 1, 1)
            Orientation.FirstSectionTitle = 1
            Call ReportPrinter.WriteSection(Tokens(25) & Footer, Tokens(25) & Footer, 0, Orientation)
            Call ReportPrinter.AddSectionEntry(125, 25, Section, Sections)

            Orientation.Underline = 0
            Call ReportPrinter.WriteCells(Tokens(23), 0, Orientation)
            Orientation.Underline = -1
            Call ReportPrinter.WriteRow(StringTable.GetString(843224), 0, _
                StringTable.GetString(204463), 0, _
                StringTable.GetString(373436), 0, _
                Tokens(10), 0, _
                StringTable.GetString(843224), 0, _
                Orientation)

            Call ReportPrinter.ApplyFormatting(Orientation, 0, 0)

            ' Title is reassigned before each of the four rows, so a suffix never carries over
            ' into a later row. Only the row whose position (0 to 3) equals Occurrences gets the
            ' suffix. For example, Occurrences = 2 marks only the Tokens(27) row, and a value
            ' outside 0 to 3 leaves all four rows unmarked.
            If Occurrences = 0 Then
                Title = StringTable.GetString(193246)
            Else
                Title = ""
            End If
            ' Row k takes column k of all four arrays at the current Layer; this row uses column
            ' 0.
            Call ReportPrinter.WriteRow(Tokens(3) & Title, 0, _
                CorrelationMatrix(Layer, 0), Index, _
                Matrix(Layer, 0), Index, _
                Grid(Layer, 0), Index, _
                Surface(Layer, 0), Index, _
                Orientation)

            If Occurrences = 1 Then
                Title = StringTable.GetString(193246)
            Else
                Title = ""
            End If
            Call ReportPrinter.WriteRow(Tokens(4) & Title, 0, _
                CorrelationMatrix(Layer, 1), Index, _
                Matrix(Layer, 1), Index, _
                Grid(Layer, 1), Index, _
                Surface(Layer, 1), Index, _
                Orientation)

            If Occurrences = 2 Then
                Title = StringTable.GetString(193246)
            Else
                Title = ""
            End If
            Call ReportPrinter.WriteRow(Tokens(27) & Title, 0, _
                CorrelationMatrix(Layer, 2), Index, _
                Matrix(Layer, 2), Index, _
                Grid(Layer, 2), Index, _
                Surface(Layer, 2), Index, _
                Orientation)

            If Occurrences = 3 Then
                Title = StringTable.GetString(193246)
            Else
                Title = ""
            End If
            Call ReportPrinter.WriteRow(Tokens(26) & Title, 0, _
                CorrelationMatrix(Layer, 3), Index, _
                Matrix(Layer, 3), Index, _
                Grid(Layer, 3), Index, _
                Surface(Layer, 3), Index, _
                Orientation)

            Call ReportPrinter.WriteBlankLine(Orientation)

            ' Ordering is indexed by Layer alone, unlike the two-dimensional arrays in the table
            ' above.
            Call ReportPrinter.WriteCells(Tokens(18), 0, _
                Ordering(Layer), Index, Orientation)

            Call ReportPrinter.WriteBlankLine(Orientation)

        End Sub
    End Class
End Namespace
