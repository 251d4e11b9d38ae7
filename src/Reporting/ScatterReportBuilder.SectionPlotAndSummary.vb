' Writes two printable parts of a scatter report: a per-point table that compares each point's
' observed value with a reference value and an expected value, and a closing summary of settings
' and data counts. Both methods work on class state shared across the partial class, including the
' chart data source, the observed and expected arrays, the value matrix, the rulers, the heading
' section and the page layout. The table method uses RulerPending as a flag between rows and
' rewrites its heading whenever the page counter reaches its limit. PlotKind decides the title,
' the columns and which points are listed, and kind 2 uses a two-column layout.
Namespace Reporting
Partial Friend NotInheritable Class ScatterReportBuilder

    'Tabla imprimible


#Region " Careo la linea de objetivas "
    ''' <summary>
    ''' Walks every point from 1 to PointCount. It prints a heading block when one is pending, then
    ''' one row for each point that passes the filter for the current PlotKind.
    ''' </summary>
    Private Sub BuildSectionPlot()


        ' Nothing is written when the counter for the selected kind is zero. A PlotKind outside 0
        ' to 2 passes this check and still prints, using the Case Else title.
        Select Case PlotKind
            Case Is = 0
                If FirstPlotCount = 0 Then Exit Sub
            Case Is = 1
                If SecondPlotCount = 0 Then Exit Sub
            Case Is = 2
                If ThirdPlotCount = 0 Then Exit Sub
        End Select

        ' Zero means a heading must be written before the next row, so the first point always gets
        ' a heading.
        RulerPending = 0

        Call ReportPrinter.AddSectionEntry(4, 4, RulerMarks, Sections)
        SectionCounter = 0


        HeadingSection.FirstSectionTitle = 1

        For SectionIndex = 1 To ChartDataSource.PointCount

            SectionCounter = SectionCounter + 1

            If RulerPending = 0 Then

                RulerPending = 1
                ' The width grows with the number of points, so 30 points give a width of 42.
                ReportSettings.PageLayout.OutputWidth = 12 + ChartDataSource.PointCount
                Call ProgressReporter.DoEvents()

                HeadingSection.TitleRuler = Rulers(1)

                Call ReportPrinter.WriteTitleBlock(HeadingSection)
                Call ReportPrinter.WriteBlankLine(HeadingSection)

                Call ReportPrinter.ApplyTabStops(Rulers(1), HeadingSection)
                Call ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)

                Select Case PlotKind
                    Case Is = 0
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(812042), 0, HeadingSection)
                    Case Is = 1
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1078230), 0, HeadingSection)
                    Case Else
                        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1078279), 0, HeadingSection)
                End Select

                Call ReportPrinter.WriteBlankLine(HeadingSection)


                ' Formatting is switched off, the tab stops are changed to Rulers(2) and
                ' formatting is switched back on, so the column headers use the second ruler.
                Call ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)
                Call ReportPrinter.ApplyTabStops(Rulers(2), HeadingSection)
                Call ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)
                ' Kind 2 gets a two-column header. The other kinds get six columns that match the
                ' six RowBuffer slots written for each row.
                If PlotKind = 2 Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(553675), 0, StringTable.GetString(568862), 0, HeadingSection)

                    Call ReportPrinter.WriteCells(StringTable.GetString(808514), 0,
                                                  ReportSettings.Columns(CurrentSectionIndex), 0, HeadingSection)
                Else

                    Call ReportPrinter.WriteRow(StringTable.GetString(553675), 0,
                                              StringTable.GetString(804620), 0,
                                              StringTable.GetString(568862), 0,
                                              StringTable.GetString(1078352), 0,
                                              StringTable.GetString(1078385), 0,
                                              StringTable.GetString(804509), 0, HeadingSection)

                    Call ReportPrinter.WriteRow(StringTable.GetString(808514), 0,
                                              ReportSettings.Columns(CurrentSectionIndex), 0,
                                              ReportSettings.Columns(CurrentSectionIndex), 0,
                                              StringTable.GetString(1078418), 0,
                                              StringTable.GetString(1078439), 0,
                                              StringTable.GetString(1078454), 0, HeadingSection)
                End If

                Call ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)

            End If

            ' Redimensioning on each pass clears the buffer, so slots 5 and 6 stay empty when no
            ' ratio can be computed.
            ReDim RowBuffer(6)

            RowBuffer(1) = System.Math.Abs(ChartDataSource.PointNumbers(SectionIndex))
            If PlotKind = 2 Then
                ' In kind 2, a point is listed only when its expected value equals the -1.7E+308
                ' marker and its observed value does not. Every other point is skipped.
                If ExpectedValues(SectionIndex) = -1.7E+308 And ObservedValues(SectionIndex) <> -1.7E+308 Then
                    RowBuffer(2) = ValueFormatter.FormatValue(ObservedValues(SectionIndex), NumberFormat)
                    Call ReportPrinter.WriteCells(RowBuffer(1), 0, RowBuffer(2), PaddingWidth, HeadingSection)

                    ' When the page counter reaches its limit it restarts at 1 and RulerPending is
                    ' cleared, so the heading is written again before the next printed row.
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        ReportSettings.PageLayout.CurrentPage = 1
                        RulerPending = 0
                    End If

                End If
            Else
                RowBuffer(2) = ValueFormatter.FormatValue(ValueMatrix(ChartDataSource.ReferenceIndex, SectionIndex), NumberFormat)
                RowBuffer(3) = ValueFormatter.FormatValue(ObservedValues(SectionIndex), NumberFormat)
                RowBuffer(4) = ValueFormatter.FormatValue(ExpectedValues(SectionIndex), NumberFormat)
                ' The ratio is formed only when neither value equals the -1.7E+308 marker and the
                ' reference is non-zero, which also keeps the division below from dividing by
                ' zero.
                If ExpectedValues(SectionIndex) <> -1.7E+308 And ObservedValues(SectionIndex) <> -1.7E+308 And ValueMatrix(ChartDataSource.ReferenceIndex, SectionIndex) <> 0 Then
                    ScaleRatio = ObservedValues(SectionIndex) / ValueMatrix(ChartDataSource.ReferenceIndex, SectionIndex)
                    RowBuffer(5) = ValueFormatter.FormatValue(ScaleRatio, ValueFormat)
                    ' This is the deviation in percent. An observed value of 105 against a
                    ' reference of 100 gives a ratio of 1.05 and a deviation of 5 here.
                    RowBuffer(6) = ValueFormatter.FormatValue(System.Math.Abs(ScaleRatio - 1) * 100.0, ValueFormat)
                    ' Kind 0 lists every point. Other kinds list only points whose deviation
                    ' exceeds Tolerance, so with a Tolerance of 3 a 5 percent point appears and a
                    ' 2 percent point does not.
                    If ((System.Math.Abs(ScaleRatio - 1) * 100.0 > Tolerance) Or (PlotKind = 0)) Then
                        PointVisible = 1
                    Else
                        PointVisible = 0
                    End If
                Else
                    ' Without a usable ratio, kind 0 still lists the point with empty ratio
                    ' columns, while the other kinds drop it. ScaleRatio is set to the marker
                    ' value.
                    If (PlotKind = 0) Then
                        PointVisible = 1
                    Else
                        PointVisible = 0
                    End If
                    ScaleRatio = -1.7E+308
                End If


                If PointVisible = 1 Then

                    ' Column 1 is the point number without padding. The five value columns share
                    ' PaddingWidth.
                    Call ReportPrinter.WriteRow(RowBuffer(1), 0, RowBuffer(2), PaddingWidth, RowBuffer(3), PaddingWidth, RowBuffer(4), PaddingWidth, RowBuffer(5), PaddingWidth, RowBuffer(6), PaddingWidth, HeadingSection)
                    If ReportSettings.PageLayout.CurrentPage = ReportSettings.PageLayout.PageLimit Then
                        ReportSettings.PageLayout.CurrentPage = 1
                        RulerPending = 0
                    End If

                End If

            End If

        Next SectionIndex

        ' A blank line closes the table after the last point.
        Call ReportPrinter.WriteBlankLine(HeadingSection)

    End Sub

#End Region

    Private Sub WriteSummary()

        ' In report mode 1, a blank line separates the summary from earlier output once the page
        ' counter is past 5.
        If ChartDataSource.ReportMode = 1 And ReportSettings.PageLayout.CurrentPage > 5 Then Call ReportPrinter.WriteBlankLine(HeadingSection)
        ' The summary uses a fixed width, unlike the table, whose width depends on the point
        ' count.
        ReportSettings.PageLayout.OutputWidth = 14

        HeadingSection.TitleRuler = Rulers(1)

        Call ReportPrinter.WriteTitleBlock(HeadingSection)

        Call ReportPrinter.ApplyTabStops(Rulers(1), HeadingSection)
        Call ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)

        HeadingSection.FirstSectionTitle = 1

        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, HeadingSection)

        Call ReportPrinter.AddSectionEntry(1, 1, RulerMarks, Sections)

        ' The key and value pairs below are laid out on the tab stops of Rulers(3).
        Call ReportPrinter.ApplyTabStops(Rulers(3), HeadingSection)
        Call ReportPrinter.ApplyFormatting(HeadingSection, 1, 1)

        Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, HeadingSection)

        Call ReportPrinter.ApplyFormatting(HeadingSection, 0, 0)

        ' The value cell joins the current column entry and the variable name around a fixed text.
        Call ReportPrinter.WriteCells(StringTable.GetString(584088), 0, ReportSettings.Columns(CurrentSectionIndex) & StringTable.GetString(231553) & ChartDataSource.VariableName, 0, HeadingSection)

        Call ReportPrinter.WriteCells(StringTable.GetString(1078469), 0, ChartDataSource.LabelText & StringTable.GetString(49370) & ChartDataSource.CriterionShort & StringTable.GetString(36888), 0, HeadingSection)

        Call ReportPrinter.WriteCells(StringTable.GetString(1078504) & ChartDataSource.CriterionShort, 0, ValueFormatter.FormatValue(ChartDataSource.SelectedValue, ValueFormat), PaddingWidth, HeadingSection)

        Call ReportPrinter.WriteCells(StringTable.GetString(1078535), 0, ChartDataSource.LimitValue, PaddingWidth, HeadingSection)

        ' Three extra text lines are added only when the limit value is zero or negative.
        If ChartDataSource.LimitValue <= 0 Then

            Call ReportPrinter.WriteCells(StringTable.GetString(1078588), 0, HeadingSection)

            Call ReportPrinter.WriteCells(StringTable.GetString(1078701), 0, HeadingSection)

            Call ReportPrinter.WriteCells(StringTable.GetString(1078845), 0, HeadingSection)

        End If

        Call ReportPrinter.WriteCells(StringTable.GetString(681039), 0, TrendIndex, 0, HeadingSection)

        Call ReportPrinter.WriteBlankLine(HeadingSection)


        ' The reference index used for the ratios in the table is printed, followed by the row,
        ' term, factor and value counts of the data source.
        Call ReportPrinter.WriteCells(StringTable.GetString(1078993), 0, ChartDataSource.ReferenceIndex, 0, HeadingSection)

        Call ReportPrinter.WriteCells(StringTable.GetString(1079042), 0, ChartDataSource.RowCount, 0, HeadingSection)
        Call ReportPrinter.WriteCells(StringTable.GetString(1079101), 0, ChartDataSource.TermCount, 0, HeadingSection)
        Call ReportPrinter.WriteCells(StringTable.GetString(1079140), 0, ChartDataSource.FactorCount, 0, HeadingSection)
        Call ReportPrinter.WriteCells(StringTable.GetString(1079191), 0, ChartDataSource.ValueCount, 0, HeadingSection)


        Call ReportPrinter.WriteBlankLine(HeadingSection)

    End Sub

End Class
End Namespace
