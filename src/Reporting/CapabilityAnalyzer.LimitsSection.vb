' Writes a limits section into the report and appends a matching note to the panel's notes box. It
' prints a title block and section header, then works out a chi-square tail probability from
' Shear. Next comes a three-row table whose last cell holds one of two labels, chosen by comparing
' a value with Axial. A wider nine-column table follows. The steps share state through class
' fields such as HeightKind, Payloads, ReportTitle, Token, LayerCount and Pressure, so the order
' of calls matters. ApplyFormatting(…, 1, 1) and (…, 0, 0) bracket each header block, and tab
' stops are set from _rulers before the rows that use them.
Namespace Reporting

    Friend NotInheritable Partial Class CapabilityAnalyzer

#Region "SubsVariables"
#End Region

        Private Sub FillReport()

            With _panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(724847))
            End With

            ' The title ruler and output width are set on HeightKind and the page layout before
            ' WriteTitleBlock, so the title block is built with these values.
            HeightKind.TitleRuler = _rulers(6)
            ReportSettings.PageLayout.OutputWidth = 9
            ReportPrinter.WriteTitleBlock(HeightKind)
            ReportPrinter.ApplyTabStops(_rulers(1), HeightKind)
            ProgressReporter.DoEvents()

            ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
            HeightKind.FirstSectionTitle = 1
            ReportPrinter.WriteSection(StringTable.GetString(724847), StringTable.GetString(724847), 0, HeightKind)

            'Set Up The List Of Reports
            ReportPrinter.AddSectionEntry(141, 143, LimitCount, Sections)
            ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

            ' Token is set just before each AdvanceStage call: 1 for this first table, 2 for the
            ' second.
            Token = 1
            AdvanceStage()
            ReportPrinter.WriteCells(StringTable.GetString(922811) & Axial, 0, HeightKind)
            ProgressReporter.DoEvents()

            ' Degrees of freedom start at NodeCount - 1, and one more is taken off for each of
            ' FixedMeanInt = 0 and StepCount = 0. For example, NodeCount 6 with FixedMeanInt 0 and
            ' StepCount 5 gives 6 - 1 - 1 = 4.
            LayerCount = NodeCount - 1
            If _chartParams.FixedMeanInt = 0 Then
                LayerCount = LayerCount - 1
            End If
            If StepCount = 0 Then
                LayerCount = LayerCount - 1
            End If

            ' ChiSquareCdf is only called with at least one degree of freedom. Otherwise
            ' Pressure is 0, so the third row will always get the first label.
            If LayerCount >= 1 Then
                ' Pressure is the upper-tail probability of Shear under a chi-square distribution
                ' with LayerCount degrees of freedom.
                Pressure = 1 - NormalDistribution.ChiSquareCdf(Shear, LayerCount)
            Else
                Pressure = 0
            End If

            ReportPrinter.WriteBlankLine(HeightKind)
            ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
            ReportPrinter.ApplyTabStops(_rulers(12), HeightKind)
            ' Two header rows of four cells each; the first row leaves its fourth cell blank.
            ReportPrinter.WriteCells(StringTable.GetString(770339), 0, StringTable.GetString(348075), 0, StringTable.GetString(799954), 0, "", 0, HeightKind)
            ReportPrinter.WriteCells(StringTable.GetString(348075), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(922868), 0, HeightKind)
            ReportPrinter.ApplyFormatting(HeightKind, 0, 0)

            ' ReDim without Preserve clears any earlier Payloads. Index 0 stays unused, and each
            ' even index formats its value with a different format string than the odd index
            ' before it.
            ReDim Payloads(9)
            Payloads(1) = ValueFormatter.FormatValue(Shear, StringTable.GetString(922889))
            Payloads(2) = ValueFormatter.FormatValue(Pressure, StringTable.GetString(892374))
            Payloads(3) = ValueFormatter.FormatValue(Dew, StringTable.GetString(922889))
            Payloads(4) = ValueFormatter.FormatValue(Viscosity, StringTable.GetString(892374))
            Payloads(5) = ValueFormatter.FormatValue(WidthA, StringTable.GetString(922889))
            Payloads(6) = ValueFormatter.FormatValue(WidthB, StringTable.GetString(892374))

            ' A value strictly below Axial gets the first label; a value equal to or above Axial
            ' gets the second. The same test is used for WidthB and Pressure below.
            If Viscosity < Axial Then
                ReportTitle = StringTable.GetString(922918)
            Else
                ReportTitle = StringTable.GetString(922973)
            End If
            ' Rows print in the order Payloads 3–4, then 5–6, then 1–2, so Shear and Pressure come
            ' last even though they fill the first slots.
            ReportPrinter.WriteCells(StringTable.GetString(905940), 0, Payloads(3), PointCount, Payloads(4), PointCount, ReportTitle, 0, HeightKind)

            If WidthB < Axial Then
                ReportTitle = StringTable.GetString(922918)
            Else
                ReportTitle = StringTable.GetString(922973)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(816586), 0, Payloads(5), PointCount, Payloads(6), PointCount, ReportTitle, 0, HeightKind)

            If Pressure < Axial Then
                ReportTitle = StringTable.GetString(922918)
            Else
                ReportTitle = StringTable.GetString(922973)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(362985), 0, Payloads(1), PointCount, Payloads(2), PointCount, ReportTitle, 0, HeightKind)
            ' ReportTitle is cleared so the last label chosen does not carry into later output.
            ReportTitle = ""
            ReportPrinter.WriteBlankLine(HeightKind)

            ' The page is widened to 14 and the title block is rewritten before the nine-column
            ' table.
            ReportSettings.PageLayout.OutputWidth = 14
            ReportPrinter.WriteTitleBlock(HeightKind)
            ReportPrinter.ApplyFormatting(HeightKind, 1, 1)
            ReportPrinter.WriteCells(StringTable.GetString(923042), 0, HeightKind)
            ReportPrinter.WriteBlankLine(HeightKind)

            ReportPrinter.ApplyTabStops(_rulers(5), HeightKind)
            ReportPrinter.WriteRow(StringTable.GetString(923135), 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, HeightKind)
            ReportPrinter.WriteRow(StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, StringTable.GetString(804620), 0, StringTable.GetString(202358), 0, StringTable.GetString(879584), 0, StringTable.GetString(804620), 0, StringTable.GetString(202358), 0, StringTable.GetString(879584), 0, StringTable.GetString(879595), 0, HeightKind)
            ReportPrinter.WriteRow(StringTable.GetString(879567), 0, StringTable.GetString(879567), 0, StringTable.GetString(623777), 0, StringTable.GetString(623777), 0, StringTable.GetString(623777), 0, StringTable.GetString(804509), 0, StringTable.GetString(804509), 0, StringTable.GetString(804509), 0, StringTable.GetString(808356), 0, HeightKind)
            ReportPrinter.ApplyFormatting(HeightKind, 0, 0)
            ReportPrinter.ApplyTabStops(_rulers(8), HeightKind)

            Token = 2
            AdvanceStage()

            ' Payloads is cleared again; slots 1 and 2 stay empty because the row's first two
            ' cells are label strings. Slots 3 and 4 both format capcount(Columns), and slots 5 to
            ' 8 are the fixed values 0, 100, 100 and 0.
            ReDim Payloads(9)
            Payloads(3) = ValueFormatter.FormatValue(_chartParams.capcount(Columns), StringTable.GetString(907501))
            Payloads(4) = ValueFormatter.FormatValue(_chartParams.capcount(Columns), StringTable.GetString(907501))
            Payloads(5) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
            Payloads(6) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
            Payloads(7) = ValueFormatter.FormatValue(100, StringTable.GetString(907501))
            Payloads(8) = ValueFormatter.FormatValue(0, StringTable.GetString(907501))
            Payloads(9) = ValueFormatter.FormatValue(Shear, StringTable.GetString(894086))

            ' Numeric cells pass PointCount as their second argument, while label cells pass 0,
            ' matching the pattern in the first table.
            ReportPrinter.WriteRow(StringTable.GetString(553682), 0, StringTable.GetString(50054), 0, Payloads(3), PointCount, Payloads(4), PointCount, Payloads(5), PointCount, Payloads(6), PointCount, Payloads(7), PointCount, Payloads(8), PointCount, Payloads(9), PointCount, HeightKind)
            ' Two blank lines end the section.
            ReportPrinter.WriteBlankLine(HeightKind)
            ReportPrinter.WriteBlankLine(HeightKind)

        End Sub

    End Class

End Namespace
