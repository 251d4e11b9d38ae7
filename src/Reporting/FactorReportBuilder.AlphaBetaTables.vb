' Writes a hypothesis-test section of a factor report. BuildReport sets the output width,
' registers the section, writes a title block and column headings, then writes three detail tables
' from the Diff, M1 and M2 members of T2B. Whenever the page position plus LastRow passes the page
' limit, it writes the title and headings again. It then writes a confidence-level note that
' includes Nb and, when ColumnStart is nonzero, calls FillSectionTexts to draw histograms of the
' same three members. CountB is shared between the two methods: FillSectionTexts resets it, and
' BuildReport writes the picture section only if it is above zero afterwards.
Namespace Reporting
    Partial Friend NotInheritable Class FactorReportBuilder

        ''' <summary>
        ''' Draws one histogram each for the X values of Diff, M1 and M2, passing CountB and
        ''' SecondLabels to every CreateHistogram call, so SecondLabels must be sized before this
        ''' runs.
        ''' </summary>
        Private Sub FillSectionTexts()
            ' Reset first so that an early exit leaves CountB at zero, which makes BuildReport
            ' skip the picture section.
            CountB = 0
            If CorrelationItems(0).RunOptions.Active = 0.0 Then
                Exit Sub
            End If
            ' All three calls share the bin settings from RulerList(44) and RulerList(45) and the
            ' title string 39112; only the plotted X data and the second label string differ.
            Call PlotRenderer.CreateHistogram("", RulerList(44).ParagraphValues(0), CInt(RulerList(45).ParagraphValues(0)), RulerList(44).ValueCount, _
                CountB, SecondLabels, CorrelationItems(0).RunOptions.Nb, CorrelationItems(0).RunOptions.T2B.Diff.X, _
                StringTable.GetString(39112), StringTable.GetString(1121316), OwnerPanel)
            Call PlotRenderer.CreateHistogram("", RulerList(44).ParagraphValues(0), CInt(RulerList(45).ParagraphValues(0)), RulerList(44).ValueCount, _
                CountB, SecondLabels, CorrelationItems(0).RunOptions.Nb, CorrelationItems(0).RunOptions.T2B.M1.X, _
                StringTable.GetString(39112), StringTable.GetString(1315939), OwnerPanel)
            Call PlotRenderer.CreateHistogram("", RulerList(44).ParagraphValues(0), CInt(RulerList(45).ParagraphValues(0)), RulerList(44).ValueCount, _
                CountB, SecondLabels, CorrelationItems(0).RunOptions.Nb, CorrelationItems(0).RunOptions.T2B.M2.X, _
                StringTable.GetString(39112), StringTable.GetString(1315994), OwnerPanel)
        End Sub


        ''' <summary>
        ''' Writes the section text first and the pictures last, because FillSectionTexts depends on
        ''' SecondLabels being sized here.
        ''' </summary>
        Private Sub BuildReport()
            ' LastRow is never below 6. For example, NAlphas of 3 gives LastRow 6 and a width of 4
            ' + 6 * 4 = 28, while NAlphas of 10 gives a width of 44.
            If CorrelationItems(0).RunOptions.NAlphas < 6 Then
                LastRow = 6
            Else
                LastRow = CorrelationItems(0).RunOptions.NAlphas
            End If
            ReportSettings.PageLayout.OutputWidth = 4 + (LastRow * 4)

            ' Registers section 57 in Sections before any of its text is written, keeping
            ' RulerCount in step.
            Call ReportPrinter.AddSectionEntry(57, 57, RulerCount, Sections)

            HeType.TitleRuler = Rulers(6)
            Call ProgressReporter.DoEvents()
            Call ReportPrinter.WriteTitleBlock(HeType)
            Call ReportPrinter.ApplyTabStops(Rulers(1), HeType)
            Call ReportPrinter.ApplyFormatting(HeType, 1, 1)
            ' Marks the title written on the next line as the section's first title. Continuation
            ' pages do not set this flag.
            HeType.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(584940), 0, HeType)
            Call ReportPrinter.WriteBlankLine(HeType)
            Call ReportPrinter.ApplyTabStops(Rulers(12), HeType)
            Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, HeType)
            Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeType)
            ' Formatting goes back to 0, 0 after the bold heading rows so that the table bodies
            ' print in normal style.
            Call ReportPrinter.ApplyFormatting(HeType, 0, 0)
            ' These two texts are set once and reused by all three detail tables.
            SecondLabelText = StringTable.GetString(562005)
            FirstNoteText = StringTable.GetString(561996)
            Dim ATitle As String = StringTable.GetString(808044)
            Call HypothesisTests.WriteDetailTable(ATitle, SecondLabelText, FirstNoteText, CorrelationItems(0).RunOptions.T2B.Diff, _
                CorrelationItems(0).RunOptions.NAlphas, CorrelationItems(0).RunOptions.Alpha, ColumnCount, HeType)
            ' LastRow serves as the estimated height of the next table. For example, with
            ' CurrentPage at 50, LastRow at 6 and PageLimit at 54, 56 is greater than 54, so a new
            ' title block and the column headings are written before the next table.
            If ReportSettings.PageLayout.CurrentPage + LastRow > ReportSettings.PageLayout.PageLimit Then
                HeType.TitleRuler = Rulers(6)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.WriteTitleBlock(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(1), HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 1, 1)
                ' A continuation page uses this heading in place of the section title written by
                ' WriteSectionTitle.
                Call ReportPrinter.WriteCells(StringTable.GetString(858569), 0, HeType)
                Call ReportPrinter.WriteBlankLine(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(12), HeType)
                Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, HeType)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 0, 0)
            End If
            ATitle = StringTable.GetString(1316049)
            Call HypothesisTests.WriteDetailTable(ATitle, SecondLabelText, FirstNoteText, CorrelationItems(0).RunOptions.T2B.M1, _
                CorrelationItems(0).RunOptions.NAlphas, CorrelationItems(0).RunOptions.Alpha, ColumnCount, HeType)
            If ReportSettings.PageLayout.CurrentPage + LastRow > ReportSettings.PageLayout.PageLimit Then
                HeType.TitleRuler = Rulers(6)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.WriteTitleBlock(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(1), HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 1, 1)
                Call ReportPrinter.WriteCells(StringTable.GetString(858569), 0, HeType)
                Call ReportPrinter.WriteBlankLine(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(12), HeType)
                Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, HeType)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 0, 0)
            End If

            ATitle = StringTable.GetString(1316062)
            Call HypothesisTests.WriteDetailTable(ATitle, SecondLabelText, FirstNoteText, CorrelationItems(0).RunOptions.T2B.M2, _
                CorrelationItems(0).RunOptions.NAlphas, CorrelationItems(0).RunOptions.Alpha, ColumnCount, HeType)
            If ReportSettings.PageLayout.CurrentPage + LastRow > ReportSettings.PageLayout.PageLimit Then
                HeType.TitleRuler = Rulers(6)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.WriteTitleBlock(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(1), HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 1, 1)
                Call ReportPrinter.WriteCells(StringTable.GetString(858569), 0, HeType)
                Call ReportPrinter.WriteBlankLine(HeType)
                Call ReportPrinter.ApplyTabStops(Rulers(12), HeType)
                Call ReportPrinter.WriteCells(StringTable.GetString(929116), 0, StringTable.GetString(929187), 0, StringTable.GetString(929212), 0, StringTable.GetString(929305), 0, HeType)
                Call ReportPrinter.WriteRow(StringTable.GetString(796405), 0, StringTable.GetString(811864), 0, StringTable.GetString(929338), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeType)
                Call ReportPrinter.ApplyFormatting(HeType, 0, 0)
            End If

            Call ReportPrinter.WriteBlankLine(HeType)
            ' A CL_Type of 0 selects one confidence label, and any other value selects the
            ' alternative.
            If CorrelationItems(0).RunOptions.CL_Type = 0 Then
                SecondAxisLabel = StringTable.GetString(147311)
            Else
                SecondAxisLabel = StringTable.GetString(928832)
            End If
            ' The note is built from fixed strings around the chosen label and the Nb count, which
            ' is converted with CStr.
            FirstAxisLabel = StringTable.GetString(1316075) & SecondAxisLabel & _
                StringTable.GetString(928943) & CStr(CorrelationItems(0).RunOptions.Nb) & StringTable.GetString(198807)
            Call ReportPrinter.WriteCells(FirstAxisLabel, 0, HeType)
            ' The shared label fields are cleared after use so that no text carries into later
            ' output.
            FirstAxisLabel = ""
            SecondAxisLabel = ""
            Call ReportPrinter.WriteBlankLine(HeType)

            Call ReportPrinter.WriteBlankLine(HeType)

            ' Pictures are produced only when ColumnStart is nonzero. Otherwise the section ends
            ' after the two blank lines.
            If ColumnStart <> 0 Then
                ' ReDim without Preserve discards earlier labels and gives five slots, indexes 0
                ' to 4, for FillSectionTexts to fill.
                ReDim SecondLabels(4)
                Call FillSectionTexts()
                ' When FillSectionTexts leaves CountB at zero, as it does when Active is 0, no
                ' picture section is written.
                If CountB > 0 Then
                    ' Resets the picture size flag and marks the first title before the pictures
                    ' are written as section 58.
                    HeType.PictureSizeFlag = 0
                    HeType.FirstSectionTitle = 1
                    Call ReportPrinter.WritePictureSection(CountB, StringTable.GetString(651719), 58, 58, 6, SecondLabels, _
                        RulerCount, ReportStrings, Rulers, Sections, HeType)
                End If
            End If
        End Sub


    End Class
End Namespace
