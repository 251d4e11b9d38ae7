' Writes two per-group report sections from the results held in Analysis.Group(GroupIndex). The
' first section tabulates two coefficient estimates with their lower and upper confidence limits,
' then prints one of three conclusion texts chosen from whether those intervals contain 0 and 1
' and whether Tau is positive. The second section prints a cusum statistic, its z value, a p-value
' and a decision made against Analysis.Alpha_Test. Both sections follow the same order: set the
' output width, write the title block, write a section title with a group suffix, build tab stops
' from a width array through ApplyRulerPreset, then write header and value cells into the shared
' OutputDocument.
Namespace Reporting
    Partial Friend NotInheritable Class DemingRegressionReport3

        ''' <summary>
        ''' Fills Rows with three lines (estimate, lower limit, upper limit) for Beta(0) and
        ''' Beta(1), and sets three 0/1 flags from the same group data. The flags then select the
        ''' conclusion text written under the second section title.
        ''' </summary>
        Private Sub WriteBetaEstimates(ByVal GroupIndex As Integer)
            Dim InterceptInCI As Integer, SlopeInCI As Integer, TauPositive As Integer, J As Integer
            Dim B As ReportTypes.RulerType
            Dim W(9) As Double
            Dim NRows As Integer = 3
            ' With NRows at 3 the output width becomes 15.
            ReportSettings.PageLayout.OutputWidth = NRows + 12

            OutputDocument.TitleRuler = Rulers(1)
            Call ReportPrinter.WriteTitleBlock(OutputDocument)
            Call ReportPrinter.ApplyTabStops(Rulers(1), OutputDocument)
            Dim Rows(,) As String
            Dim S As String
            Dim R As Integer, Row As Integer
            Call ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
            OutputDocument.FirstSectionTitle = 1
            Dim Title As String = StringTable.GetString(609790)
            Dim T As String
            ' The group suffix is added only when there is more than one grouping level, so a
            ' single-group report gets the bare title.
            If Analysis.NumGroupingLevels <= 1 Then
                T = ""
            Else
                T = StringTable.GetString(920663) & GroupVarName & StringTable.GetString(567839) & _
                    ValueFormatter.FormatLabel(Analysis.GroupingLabels(GroupIndex), False)
            End If
            Call ReportPrinter.WriteSectionTitle(Title & T, 0, OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            ' ApplyRulerPreset turns these column widths into ruler B, which replaces the
            ' Rulers(1) tab stops for the table that follows.
            W(0) = 0
            W(1) = 0.5
            W(2) = 2.2
            W(3) = 1.5
            W(4) = 1.4
            W(5) = 0.9
            W(6) = 1
            W(7) = 1
            W(8) = 0.4
            W(9) = 0.2
            Call ReportPrinter.ApplyRulerPreset(1, W, B)
            Call ReportPrinter.ApplyTabStops(B, OutputDocument)
            Call ReportPrinter.WriteCells(StringTable.GetString(893770), 0, StringTable.GetString(387269), 0, StringTable.GetString(953647), 0, OutputDocument)
            Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(924447), 0, StringTable.GetString(1178344), 0, OutputDocument)
            Call ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

            ' Rows is bounded 0..NRows by 0..3, but only rows 1..NRows and columns 1..3 are filled
            ' and printed.
            ReDim Rows(NRows, 3)
            InterceptInCI = 0
            SlopeInCI = 0
            TauPositive = 0

            With Analysis.Group(GroupIndex)
                Row = 1
                Rows(Row, 1) = StringTable.GetString(1178349)
                Rows(Row, 2) = ValueFormatter.FormatValue(.Beta(0), NumberFormat.Beta)
                Rows(Row, 3) = ValueFormatter.FormatValue(.Beta(1), NumberFormat.Beta)

                Row = Row + 1
                Rows(Row, 1) = StringTable.GetString(416322) & Analysis.AlphaCIStr & StringTable.GetString(1178394)
                Rows(Row, 2) = ValueFormatter.FormatValue(.BetaLCL(0), NumberFormat.Beta)
                Rows(Row, 3) = ValueFormatter.FormatValue(.BetaLCL(1), NumberFormat.Beta)

                Row = Row + 1
                Rows(Row, 1) = StringTable.GetString(416393) & Analysis.AlphaCIStr & StringTable.GetString(1178394)
                Rows(Row, 2) = ValueFormatter.FormatValue(.BetaUCL(0), NumberFormat.Beta)
                Rows(Row, 3) = ValueFormatter.FormatValue(.BetaUCL(1), NumberFormat.Beta)

                ' All three tests are strict, so a limit exactly on the reference value does not
                ' count as containing it. For example, an intercept interval of -0.2 to 0.5 sets
                ' the flag, while 0 to 0.5 leaves it at 0.
                If .BetaLCL(0) < 0 And .BetaUCL(0) > 0 Then
                    InterceptInCI = 1
                End If
                If .BetaLCL(1) < 1 And .BetaUCL(1) > 1 Then
                    SlopeInCI = 1
                End If
                If .Tau > 0 Then
                    TauPositive = 1
                End If
            End With

            For R = 1 To NRows
                Call ReportPrinter.WriteCells(Rows(R, 1), 0, Rows(R, 2), 0, Rows(R, 3), 0, OutputDocument)
            Next
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)

            Call ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1180232), 0, OutputDocument)
            Call ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            Call ReportPrinter.WriteCells(StringTable.GetString(1180299), 0, OutputDocument)
            J = 0
            ' When all three flags are set the first text is used. Otherwise a non-positive Tau
            ' selects the second text whatever the intervals show. The remaining case, where Tau
            ' is positive but at least one interval misses its reference value, selects the third.
            ' For example, intervals -0.1..0.3 and 0.95..1.2 with Tau 0.4 sum to 3 and select the
            ' first text.
            If InterceptInCI + SlopeInCI + TauPositive = 3 Then
                S = StringTable.GetString(1180447)
            ElseIf TauPositive = 0 Then
                S = StringTable.GetString(1180629)
            Else
                S = StringTable.GetString(1180781)
            End If
            Call ReportPrinter.WriteCells(S, 0, OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
        End Sub

        ''' <summary>
        ''' Writes a single row of cusum results for the group, then a conclusion text that follows
        ''' the same comparison used for the row's decision cell.
        ''' </summary>
        Private Sub WriteCusumTest(ByVal GroupIndex As Integer)
            ReportSettings.PageLayout.OutputWidth = 12
            OutputDocument.TitleRuler = Rulers(1)
            Call ReportPrinter.WriteTitleBlock(OutputDocument)
            Dim B As ReportTypes.RulerType
            Dim W(9) As Double
            Call ReportPrinter.ApplyFormatting(OutputDocument, 1, 1)
            ' The Rulers(4) tab stops apply only to the title lines; they are replaced by ruler B
            ' before the header is written.
            Call ReportPrinter.ApplyTabStops(Rulers(4), OutputDocument)
            OutputDocument.FirstSectionTitle = 1

            Dim S As String = StringTable.GetString(771715)
            Dim T As String
            If Analysis.NumGroupingLevels <= 1 Then
                T = ""
            Else
                T = StringTable.GetString(920663) & GroupVarName & StringTable.GetString(567839) & _
                    ValueFormatter.FormatLabel(Analysis.GroupingLabels(GroupIndex), False)
            End If
            Call ReportPrinter.WriteSectionTitle(S & T, 0, OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            W(0) = 0
            W(1) = 0.5
            W(2) = 1.2
            W(3) = 1.2
            W(4) = 1.1
            W(5) = 1
            W(6) = 1
            W(7) = 0.2
            W(8) = 0.4
            W(9) = 0.2
            Call ReportPrinter.ApplyRulerPreset(1, W, B)
            Call ReportPrinter.ApplyTabStops(B, OutputDocument)
            Call ReportPrinter.ApplyFormatting(OutputDocument, 1, 0)

            Call ReportPrinter.WriteCells(StringTable.GetString(81903), 0, StringTable.GetString(1178437), 0, _
                StringTable.GetString(1178437), 0, StringTable.GetString(1178456), 0, OutputDocument)
            ' The second header line embeds Analysis.AlphaTStr, and WriteRow receives
            ' OutputDocument twice.
            Call ReportPrinter.WriteRow(StringTable.GetString(1178489), 0, StringTable.GetString(1178504), 0, _
                StringTable.GetString(1178523), 0, _
                StringTable.GetString(913744) & Analysis.AlphaTStr & StringTable.GetString(233983), 0, _
                OutputDocument, 0, OutputDocument)
            Call ReportPrinter.ApplyFormatting(OutputDocument, 0, 0)

            With Analysis.Group(GroupIndex)
                ' CellValues is shared with the rest of the class, and this ReDim clears any
                ' earlier contents. Only slots 1 to 4 are filled here.
                ReDim CellValues(7)
                CellValues(1) = ValueFormatter.FormatValue(.MaxCusum, NumberFormat.Cusum)
                CellValues(2) = ValueFormatter.FormatValue(.CusumZ, NumberFormat.ZValue)

                ' A negative p-value leaves the cell blank. Values above 0.3 and below 0.001 are
                ' shown as fixed texts, and anything else is formatted, so 0.0005 shows text
                ' 1178553 and 0.04 is printed as a number.
                If .CusumPValue < 0 Then
                    CellValues(3) = ""
                ElseIf .CusumPValue > 0.3 Then
                    CellValues(3) = StringTable.GetString(1178542)
                ElseIf .CusumPValue < 0.001 Then
                    CellValues(3) = StringTable.GetString(1178553)
                Else
                    CellValues(3) = ValueFormatter.FormatValue(.CusumPValue, NumberFormat.Prob)
                End If

                ' Because the comparison is a plain less-than, a negative p-value also takes the
                ' first decision text, even though its p-value cell is blank.
                If .CusumPValue < Analysis.Alpha_Test Then
                    CellValues(4) = StringTable.GetString(199614)
                Else
                    CellValues(4) = StringTable.GetString(199621)
                End If

                Call ReportPrinter.WriteCells(CellValues(1), 0, CellValues(2), 0, CellValues(3), 0, CellValues(4), 0, OutputDocument)
                Call ReportPrinter.WriteBlankLine(OutputDocument)

                Call ReportPrinter.WriteCells(StringTable.GetString(1180884), 0, OutputDocument)
                ' The >= here is the exact complement of the test above, so the conclusion text
                ' always agrees with the decision cell.
                If .CusumPValue >= Analysis.Alpha_Test Then
                    Call ReportPrinter.WriteCells(StringTable.GetString(1178752), 0, OutputDocument)
                Else
                    Call ReportPrinter.WriteCells(StringTable.GetString(1178823), 0, OutputDocument)
                End If
            End With
            Call ReportPrinter.WriteBlankLine(OutputDocument)
            Call ReportPrinter.WriteBlankLine(OutputDocument)
        End Sub
    End Class
End Namespace
