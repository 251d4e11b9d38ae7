' Writes the control-limits section of a report for the row selected by _rowIndex, sending all
' output through ReportPrinter with HeadKind as the shared formatting state. BuildReport first
' picks a caption and limit pair for the secondary chart from RangeChart. It then writes four
' blocks: a heading with the material identifier, values chosen by Generation and Anchor, a table
' of X-bar and secondary limits, and a table of three estimates in which the one matching Anchor
' is flagged. Before each block it sets tab stops and formatting on HeadKind, and WriteCells lays
' out its cells with whatever HeadKind holds at that moment.
Namespace Reporting
    Partial Friend NotInheritable Class XbarChartCalculator

        Private Sub BuildReport()

            ' Write limit title to table
            If _parameters.RangeChart = 0 Then
                Caption = StringTable.GetString(373436)
                LowerLimit2 = _parameters.rbarLow(_rowIndex)
                Maximum = _parameters.rbarUp(_rowIndex)
            Else
                Caption = StringTable.GetString(352839)
                LowerLimit2 = _parameters.sbarLow(_rowIndex)
                Maximum = _parameters.sbarUp(_rowIndex)
            End If
            ' Only the lower limit is clamped, so a stored -0.42 prints as 0; Maximum is written
            ' unchanged.
            If LowerLimit2 < 0 Then LowerLimit2 = 0
            ReportSettings.PageLayout.OutputWidth = 25
            Call NoteWriter.AppendText(_panel.RichTextBox_Notes, _messages(20))
            HeadKind.TitleRuler = _rulers(6)
            Call ReportPrinter.WriteTitleBlock(HeadKind)
            Call ReportPrinter.ApplyTabStops(_rulers(1), HeadKind)
            Call ProgressReporter.DoEvents()
            Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
            ' FirstSectionTitle is set back to 1 before every WriteSection call in this method,
            ' and HeadKind keeps it between calls.
            HeadKind.FirstSectionTitle = 1

            Call ReportPrinter.WriteSection(StringTable.GetString(1083066) & Description, StringTable.GetString(1083066) & Description, 0, HeadKind)

            ' This registers the section in SectionList along with Sampling; the limit sections
            ' use 124, 20 and the estimates section uses 125, 25.
            Call ReportPrinter.AddSectionEntry(124, 20, Sampling, SectionList)
            Call ReportPrinter.ApplyTabStops(_rulers(2), HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
            ' Across the method, WriteCells takes value and number pairs: literal text is paired
            ' with 0, and data values are paired with StepIndex.
            Call ReportPrinter.WriteCells(StringTable.GetString(987847), 0, MaterialIds(_rowIndex), StepIndex, HeadKind)
            Call ReportPrinter.WriteBlankLine(HeadKind)

            Call ReportPrinter.ApplyTabStops(_rulers(10), HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
            Call ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
            Call ReportPrinter.WriteCells(StringTable.GetString(1337213), 0, Correlation(_rowIndex, 1), StepIndex, HeadKind)
            ' The Correlation column 0 value is written only when FixedMeanInt is exactly 1.
            If _parameters.FixedMeanInt = 1 Then
                Call ReportPrinter.WriteCells(StringTable.GetString(920975), 0, Correlation(_rowIndex, 0), StepIndex, HeadKind)
            End If

            ' A Generation of 0 writes one value chosen by Anchor: 2 gives ControlLimitTable
            ' column 1, and anything else gives Jacobian column 3. A Generation of 1 chooses by
            ' RangeChart. Any other value writes _sigmaTable column 0, followed by column 0 of
            ' ControlLimitTable or Jacobian.
            Select Case Generation
                Case 0
                    If Anchor = 2 Then
                        Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, ControlLimitTable(_rowIndex, 1), StepIndex, HeadKind)
                    Else
                        Call ReportPrinter.WriteCells(StringTable.GetString(988185), 0, Jacobian(_rowIndex, 3), StepIndex, HeadKind)
                    End If
                Case 1
                    If _parameters.RangeChart = 0 Then
                        Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, ControlLimitTable(_rowIndex, 1), StepIndex, HeadKind)
                    Else
                        Call ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, Jacobian(_rowIndex, 1), StepIndex, HeadKind)
                    End If
                Case Else
                    Call ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, _sigmaTable(_rowIndex, 0), StepIndex, HeadKind)
                    If _parameters.RangeChart = 0 Then
                        Call ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, ControlLimitTable(_rowIndex, 0), StepIndex, HeadKind)
                    Else
                        Call ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, Jacobian(_rowIndex, 0), StepIndex, HeadKind)
                    End If
            End Select
            Call ReportPrinter.WriteBlankLine(HeadKind)

            Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
            HeadKind.FirstSectionTitle = 1
            Call ReportPrinter.WriteSection(StringTable.GetString(1083357) & Description, StringTable.GetString(1083357) & Description, 0, HeadKind)
            Call ReportPrinter.AddSectionEntry(124, 20, Sampling, SectionList)
            Call ReportPrinter.ApplyTabStops(_rulers(9), HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
            Call ReportPrinter.WriteCells(StringTable.GetString(1241140) & Orders(_rowIndex) & StringTable.GetString(198807), 0, HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
            Call ReportPrinter.WriteBlankLine(HeadKind)
            ' Underline is set to -1 here, ahead of the two header rows of the limits table.
            HeadKind.Underline = -1
            Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, HeadKind)
            Call ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
            ' X-bar limits come first. The next row reuses Caption and the clamped LowerLimit2 and
            ' Maximum chosen at the top, so the second row always matches RangeChart.
            Call ReportPrinter.WriteCells(StringTable.GetString(372550), 0, _parameters.xbarLow(_rowIndex), StepIndex, _parameters.xbarUp(_rowIndex), StepIndex, HeadKind)
            Call ReportPrinter.WriteCells(Caption, 0, LowerLimit2, StepIndex, Maximum, StepIndex, HeadKind)
            Call ReportPrinter.WriteBlankLine(HeadKind)
            Call ProgressReporter.DoEvents()

            Call ReportPrinter.ApplyTabStops(_rulers(11), HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
            HeadKind.FirstSectionTitle = 1
            Call ReportPrinter.WriteSection(StringTable.GetString(921032) & Description, StringTable.GetString(921032) & Description, 0, HeadKind)
            Call ReportPrinter.AddSectionEntry(125, 25, Sampling, SectionList)
            Call ReportPrinter.WriteBlankLine(HeadKind)
            HeadKind.Underline = -1
            Call ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, HeadKind)
            Call ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, HeadKind)
            Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
            ' FlagText is recomputed before each of the three rows, for Anchor values 2, 3 and 1
            ' in that order. Only the row whose value matches Anchor gets the marker string, and
            ' the others get an empty suffix.
            If Anchor = 2 Then
                FlagText = StringTable.GetString(193246)
            Else
                FlagText = ""
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(921081) & FlagText, 0, ControlLimitTable(_rowIndex, 2), StepIndex, _sigmaTable(_rowIndex, 2), StepIndex, HeadKind)
            If Anchor = 3 Then
                FlagText = StringTable.GetString(193246)
            Else
                FlagText = ""
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(921110) & FlagText, 0, Jacobian(_rowIndex, 3), StepIndex, _sigmaTable(_rowIndex, 3), StepIndex, HeadKind)
            If Anchor = 1 Then
                FlagText = StringTable.GetString(193246)
            Else
                FlagText = ""
            End If
            Call ReportPrinter.WriteCells(StringTable.GetString(921165) & FlagText, 0, Jacobian(_rowIndex, 1), StepIndex, _sigmaTable(_rowIndex, 1), StepIndex, HeadKind)
            Call ReportPrinter.WriteBlankLine(HeadKind)

            ' This block runs only for Generation 2 or 3. FlagText still holds the result of the
            ' Anchor = 1 test, so both column headers carry the marker only when Anchor is 1.
            If Generation = 2 Or Generation = 3 Then
                Call ReportPrinter.ApplyFormatting(HeadKind, 1, 1)
                Call ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, HeadKind)
                Call ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & FlagText, 0, StringTable.GetString(988185) & FlagText, 0, HeadKind)
                Call ReportPrinter.ApplyFormatting(HeadKind, 0, 0)
                ' Column 0 of the three tables is written side by side, using the same columns
                ' that Generation's Case Else branch printed above.
                Call ReportPrinter.WriteCells(_sigmaTable(_rowIndex, 0), StepIndex, ControlLimitTable(_rowIndex, 0), StepIndex, Jacobian(_rowIndex, 0), StepIndex, HeadKind)
                Call ReportPrinter.WriteBlankLine(HeadKind)
            End If

            ' A closing line and two blank lines end the section.
            Call ReportPrinter.WriteCells(StringTable.GetString(921247), 0, HeadKind)
            Call ReportPrinter.WriteBlankLine(HeadKind)
            Call ReportPrinter.WriteBlankLine(HeadKind)
        End Sub

    End Class
End Namespace
