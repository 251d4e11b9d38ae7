' Writes one sample's block of the chart report through ReportPrinter. It relies on shared fields:
' ChartParams, SampleIndex, ChartType and Cluster, plus the Matrix, Grid and Plane tables. It
' first picks a title and a lower/upper limit pair from either the rbar or sbar arrays. It then
' writes three titled sections, each recorded in SectionList, passing the HeKind settings object
' to every ReportPrinter call. Before each group of rows it applies a ruler's tab stops and a
' formatting mode, and ChartType, Cluster and ChartParams flags decide which rows appear.
Namespace Reporting
    Partial Friend NotInheritable Class ChartBuilder2

        Private Sub WriteControlChart()
            ' ChartParams.RangeChart chooses which limit arrays feed the second limits row written
            ' near the end: zero takes rbarLow/rbarUp, and any other value takes sbarLow/sbarUp.
            If ChartParams.RangeChart = 0 Then
                ChartTitle = StringTable.GetString(373436)
                LowerLimit = ChartParams.rbarLow(SampleIndex)
                UpperLimit = ChartParams.rbarUp(SampleIndex)
            Else
                ChartTitle = StringTable.GetString(352839)
                LowerLimit = ChartParams.sbarLow(SampleIndex)
                UpperLimit = ChartParams.sbarUp(SampleIndex)
            End If
            ' A negative lower limit is raised to zero, so a computed -0.8 is written as 0, while
            ' the upper limit is written as computed. The xbar limits written alongside are not
            ' clamped.
            If LowerLimit < 0 Then
                LowerLimit = 0
            End If

            ' The output width is set before any text is written, so the whole block uses it.
            ReportSettings.PageLayout.OutputWidth = 25
            Call NoteWriter.AppendText(Panel.RichTextBox_Notes, Descriptions(20))

            ' Every ReportPrinter call below takes HeKind, so the TitleRuler, FirstSectionTitle
            ' and Underline values set through this With block carry into later calls until they
            ' are changed.
            With HeKind
                .TitleRuler = RulerItems(6)
                Call ReportPrinter.WriteTitleBlock(HeKind)
                Call ReportPrinter.ApplyTabStops(RulerItems(1), HeKind)
                ' Lets pending UI events run during the long write; the same call is repeated
                ' after the limits section.
                ProgressReporter.DoEvents()
                ' ApplyFormatting(HeKind, 1, 1) and ApplyFormatting(HeKind, 0, 0) alternate
                ' throughout: the 1, 1 form comes before section titles and header rows, and the
                ' 0, 0 form comes before data rows.
                Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                ' FirstSectionTitle is set to 1 before each WriteSection call, and each section is
                ' then recorded in SectionList through AddSectionEntry with Bays.
                .FirstSectionTitle = 1
                Call ReportPrinter.WriteSection(StringTable.GetString(1083066) & Unit, StringTable.GetString(1083066) & Unit, 0, HeKind)
                Call ReportPrinter.AddSectionEntry(124, 20, Bays, SectionList)
                Call ReportPrinter.ApplyTabStops(RulerItems(2), HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                ' WriteCells takes a value followed by a precision for each cell, ending with
                ' HeKind: text cells pass 0 and numeric cells pass PointCount.
                Call ReportPrinter.WriteCells(StringTable.GetString(987847), 0, Picks(SampleIndex), PointCount, HeKind)
                Call ReportPrinter.WriteBlankLine(HeKind)
                Call ReportPrinter.ApplyTabStops(RulerItems(10), HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                Call ReportPrinter.WriteCells(StringTable.GetString(1083150), 0, StringTable.GetString(811864), 0, HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                Call ReportPrinter.WriteCells(StringTable.GetString(1337213), 0, _meanTable(SampleIndex, 1), PointCount, HeKind)
                ' The row from column 0 of _meanTable is added only when FixedMeanInt equals 1.
                If ChartParams.FixedMeanInt = 1 Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(920975), 0, _meanTable(SampleIndex, 0), PointCount, HeKind)
                End If
                ' For ChartType 0, Cluster picks Matrix column 1 (when it is 2) or Grid column 3.
                ' For ChartType 1, RangeChart picks Matrix column 1 or Grid column 1. Any other
                ' type writes Plane column 0 plus Matrix or Grid column 0, again by RangeChart.
                Select Case ChartType
                    Case 0
                        If Cluster = 2 Then
                            Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, Matrix(SampleIndex, 1), PointCount, HeKind)
                        Else
                            Call ReportPrinter.WriteCells(StringTable.GetString(988185), 0, Grid(SampleIndex, 3), PointCount, HeKind)
                        End If
                    Case 1
                        If ChartParams.RangeChart = 0 Then
                            Call ReportPrinter.WriteCells(StringTable.GetString(988174), 0, Matrix(SampleIndex, 1), PointCount, HeKind)
                        Else
                            Call ReportPrinter.WriteCells(StringTable.GetString(1083173), 0, Grid(SampleIndex, 1), PointCount, HeKind)
                        End If
                    Case Else
                        Call ReportPrinter.WriteCells(StringTable.GetString(1083220), 0, Plane(SampleIndex, 0), PointCount, HeKind)
                        If ChartParams.RangeChart = 0 Then
                            Call ReportPrinter.WriteCells(StringTable.GetString(1083279), 0, Matrix(SampleIndex, 0), PointCount, HeKind)
                        Else
                            Call ReportPrinter.WriteCells(StringTable.GetString(1083318), 0, Grid(SampleIndex, 0), PointCount, HeKind)
                        End If
                End Select
                Call ReportPrinter.WriteBlankLine(HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                .FirstSectionTitle = 1
                Call ReportPrinter.WriteSection(StringTable.GetString(1083357) & Unit, StringTable.GetString(1083357) & Unit, 0, HeKind)
                Call ReportPrinter.AddSectionEntry(124, 20, Bays, SectionList)
                Call ReportPrinter.ApplyTabStops(RulerItems(9), HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                ' Buckets(SampleIndex) is concatenated between two table strings to form a single
                ' text cell.
                Call ReportPrinter.WriteCells(StringTable.GetString(1241140) & Buckets(SampleIndex) & StringTable.GetString(198807), 0, HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                Call ReportPrinter.WriteBlankLine(HeKind)
                .Underline = True
                Call ReportPrinter.WriteCells("", 0, StringTable.GetString(1083416), 0, HeKind)
                Call ReportPrinter.WriteCells(StringTable.GetString(1083467), 0, StringTable.GetString(84070), 0, StringTable.GetString(84133), 0, HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                ' Both limits rows share the column headers written above: this row holds the xbar
                ' pair, and the next holds the pair chosen at the top under ChartTitle.
                Call ReportPrinter.WriteCells(StringTable.GetString(372550), 0, ChartParams.xbarLow(SampleIndex), PointCount, ChartParams.xbarUp(SampleIndex), PointCount, HeKind)
                Call ReportPrinter.WriteCells(ChartTitle, 0, LowerLimit, PointCount, UpperLimit, PointCount, HeKind)
                Call ReportPrinter.WriteBlankLine(HeKind)
                ProgressReporter.DoEvents()
                Call ReportPrinter.ApplyTabStops(RulerItems(11), HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                .FirstSectionTitle = 1
                Call ReportPrinter.WriteSection(StringTable.GetString(921032) & Unit, StringTable.GetString(921032) & Unit, 0, HeKind)
                Call ReportPrinter.AddSectionEntry(125, 25, Bays, SectionList)
                Call ReportPrinter.WriteBlankLine(HeKind)
                .Underline = True
                Call ReportPrinter.WriteCells(StringTable.GetString(11508), 0, StringTable.GetString(844446), 0, StringTable.GetString(844446), 0, HeKind)
                Call ReportPrinter.WriteCells(StringTable.GetString(487539), 0, StringTable.GetString(340963), 0, StringTable.GetString(843224), 0, HeKind)
                Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                ' Caption is a suffix for a row label. The table string is attached only to the
                ' row whose Cluster value matches (2, 3 or 1 in turn); otherwise the suffix is
                ' empty.
                If Cluster = 2 Then
                    Caption = StringTable.GetString(193246)
                Else
                    Caption = ""
                End If
                Call ReportPrinter.WriteCells(StringTable.GetString(921081) & Caption, 0, Matrix(SampleIndex, 2), PointCount, Plane(SampleIndex, 2), PointCount, HeKind)
                If Cluster = 3 Then
                    Caption = StringTable.GetString(193246)
                Else
                    Caption = ""
                End If
                Call ReportPrinter.WriteCells(StringTable.GetString(921110) & Caption, 0, Grid(SampleIndex, 3), PointCount, Plane(SampleIndex, 3), PointCount, HeKind)
                If Cluster = 1 Then
                    Caption = StringTable.GetString(193246)
                Else
                    Caption = ""
                End If
                Call ReportPrinter.WriteCells(StringTable.GetString(921165) & Caption, 0, Grid(SampleIndex, 1), PointCount, Plane(SampleIndex, 1), PointCount, HeKind)
                Call ReportPrinter.WriteBlankLine(HeKind)
                ' This block runs only for ChartType 2 or 3. Caption still holds the value set by
                ' the Cluster = 1 test above, so both header suffixes appear only when Cluster is
                ' 1.
                If ChartType = 2 Or ChartType = 3 Then
                    With HeKind
                        Call ReportPrinter.ApplyFormatting(HeKind, 1, 1)
                        Call ReportPrinter.WriteCells(StringTable.GetString(923765), 0, StringTable.GetString(921551), 0, StringTable.GetString(921551), 0, HeKind)
                        Call ReportPrinter.WriteCells(StringTable.GetString(1083531), 0, StringTable.GetString(988174) & Caption, 0, StringTable.GetString(988185) & Caption, 0, HeKind)
                        Call ReportPrinter.ApplyFormatting(HeKind, 0, 0)
                        ' This row has no text label: it writes three numeric cells from column 0
                        ' of Plane, Matrix and Grid.
                        Call ReportPrinter.WriteCells(Plane(SampleIndex, 0), PointCount, Matrix(SampleIndex, 0), PointCount, Grid(SampleIndex, 0), PointCount, HeKind)
                        Call ReportPrinter.WriteBlankLine(HeKind)
                    End With
                End If
                ' The closing text line and the two blank lines are written for every chart type.
                Call ReportPrinter.WriteCells(StringTable.GetString(921247), 0, HeKind)
                Call ReportPrinter.WriteBlankLine(HeKind)
                Call ReportPrinter.WriteBlankLine(HeKind)
            End With
        End Sub
    End Class
End Namespace
