' Writes the header block of a report page. It writes a line chosen by the parameter and
' alternative types, a line chosen by the method type, an optional note and a blank line, then a
' tab ruler and the column heading rows. All text comes from StringTable lookups by numeric key,
' with the caller's labels spliced in. Everything is written to the shared report through
' ReportPrinter in a fixed order. Formatting is switched on only around the heading rows and reset
' afterwards, so later output to the same report starts from the plain state.
Namespace Reporting
Partial Module OddsRatioCalculator
    ''' <summary>
    ''' report is passed ByRef and every write below goes into it, so the page content follows the
    ''' statement order of this method exactly.
    ''' </summary>
    Private Sub PrintRulerPage(ByVal alternativeType As Integer, ByVal methodType As Integer, ByVal level As Double, ByVal parameterType As Integer, ByVal statisticType As Integer, ByVal columnLayout As Integer, ByVal reportOption As Integer, ByVal suffixText As String, ByVal groupLabel As String, ByVal boundText As String, ByVal noteType As Integer, ByRef report As ReportTypes.HeType)
        Dim methodLine, hypothesisLine As String, ruler As ReportTypes.RulerType, parameterName, statisticHeader, statisticName As String

        ' Starts from formatting state 0,0 so the text lines are not styled by whatever earlier
        ' output left set. The same call at the end restores this state.
        ReportPrinter.ApplyFormatting(report, 0, 0)

        ' Each parameterType picks a name that is reused later in the heading rows, plus a set of
        ' four line templates indexed by alternativeType. Alternatives 0 to 2 splice groupLabel in
        ' twice. Alternative 3 uses groupLabel once, then boundText, then a closing string shared
        ' by all three parameter types.
        Select Case parameterType
            Case 0
                parameterName = StringTable.GetString(1194660)

                Select Case alternativeType
                    Case 0
                        hypothesisLine = StringTable.GetString(1195215) + groupLabel + StringTable.GetString(1195244) + groupLabel
                    Case 1
                        hypothesisLine = StringTable.GetString(1195618) + groupLabel + StringTable.GetString(1195647) + groupLabel
                    Case 2
                        hypothesisLine = StringTable.GetString(1194525) + groupLabel + StringTable.GetString(1194554) + groupLabel
                    Case 3
                        ' With groupLabel "A" and boundText "2", the line reads: first lookup,
                        ' "A", second lookup, "2", closing lookup.
                        hypothesisLine = StringTable.GetString(1204210) + groupLabel + StringTable.GetString(1201950) + boundText + StringTable.GetString(1204239)
                End Select

            Case 1
                parameterName = StringTable.GetString(1195959)

                Select Case alternativeType
                    Case 0
                        hypothesisLine = StringTable.GetString(1196751) + groupLabel + StringTable.GetString(1196776) + groupLabel
                    Case 1
                        hypothesisLine = StringTable.GetString(1197098) + groupLabel + StringTable.GetString(1197123) + groupLabel
                    Case 2
                        hypothesisLine = StringTable.GetString(1196279) + groupLabel + StringTable.GetString(1196304) + groupLabel
                    Case 3
                        hypothesisLine = StringTable.GetString(1204280) + groupLabel + StringTable.GetString(1204305) + boundText + StringTable.GetString(1204239)
                End Select

            Case 2
                parameterName = StringTable.GetString(1197158)

                Select Case alternativeType
                    Case 0
                        hypothesisLine = StringTable.GetString(1204330) + groupLabel + StringTable.GetString(1204355) + groupLabel

                    Case 1
                        hypothesisLine = StringTable.GetString(1204390) + groupLabel + StringTable.GetString(1204415) + groupLabel

                    Case 2
                        hypothesisLine = StringTable.GetString(1204450) + groupLabel + StringTable.GetString(1204475) + groupLabel

                    Case 3
                        hypothesisLine = StringTable.GetString(1204510) + groupLabel + StringTable.GetString(1204535) + boundText + StringTable.GetString(1204239)
                End Select

        End Select


        ' The line built above is written before the method line, so it always appears first on
        ' the page.
        ReportPrinter.WriteCells(hypothesisLine, 0, report)

        ' methodType selects one fixed line; keys exist for the values 0, 1, 3 and 4.
        Select Case methodType
            Case 0
                methodLine = StringTable.GetString(1203854)
            Case 1
                methodLine = StringTable.GetString(1203931)
            Case 3
                methodLine = StringTable.GetString(1204022)
            Case 4
                methodLine = StringTable.GetString(1204115)
        End Select

        ReportPrinter.WriteCells(methodLine, 0, report)

        ' noteType 0 writes nothing. Values 1 to 3 each add one fixed line ahead of the blank
        ' separator.
        Select Case noteType
            Case 0
            Case 1
                ReportPrinter.WriteCells(StringTable.GetString(1204560), 0, report)
            Case 2
                ReportPrinter.WriteCells(StringTable.GetString(1204607), 0, report)
            Case 3
                ReportPrinter.WriteCells(StringTable.GetString(1204646), 0, report)
        End Select

        ReportPrinter.WriteBlankLine(report)

        ' Both layouts pass the same leading 9 and trailing flags of 1 and differ only in the nine
        ' ascending positions. Layout 1 steps evenly by 0.8 from 2.2 to 6.2, while layout 0 is
        ' spaced unevenly.
        Select Case columnLayout
            Case 0
                ReportPrinter.SetRulerEightTabStops(ruler, 9, 0.5, 2.7, 3.4, 4.25, 5.15, 5.9, 6.95, 7.2, 7.3, 1, 1, 1, 1, 1, 1, 1, 1, 1)

            Case 1
                ReportPrinter.SetRulerEightTabStops(ruler, 9, 0.5, 2.2, 3, 3.8, 4.6, 5.4, 6.2, 7.2, 7.4, 1, 1, 1, 1, 1, 1, 1, 1, 1)

        End Select

        ' The ruler is applied before the heading rows so that their cells line up on these stops.
        ReportPrinter.ApplyTabStops(ruler, report)

        ' The heading rows are written under formatting state 1,1.
        ReportPrinter.ApplyFormatting(report, 1, 1)

        ' Alternative 3 gets three heading rows of eight cells, and its value columns appear as
        ' two repeated pairs. Every other alternative gets two rows of seven cells, with one
        ' column set by statisticType.
        Select Case alternativeType
            Case 3

                ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(198178), 0, StringTable.GetString(951696), 0, StringTable.GetString(84070), 0, StringTable.GetString(951715), 0, StringTable.GetString(84133), 0, StringTable.GetString(676623), 0, StringTable.GetString(1204709), 0, report)
                ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(198178), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(1194612), 0, StringTable.GetString(892861), 0, StringTable.GetString(1177857), 0, StringTable.GetString(962660), 0, report)

                ' parameterName from the first selection heads the second column here. The last
                ' cell wraps suffixText between two fixed strings, as in the other branch.
                ReportPrinter.WriteRow(StringTable.GetString(437238), 0, parameterName, 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(340278), 0, StringTable.GetString(799963), 0, StringTable.GetString(1177917), 0, StringTable.GetString(913744) + suffixText + StringTable.GetString(233983), 0, report)

            Case Else
                ' statisticType 1 and 3 share the same lower name and differ only in the upper
                ' heading.
                Select Case statisticType
                    Case 0
                        statisticHeader = StringTable.GetString(340985)
                        statisticName = StringTable.GetString(1120532)
                    Case 1
                        statisticHeader = StringTable.GetString(362985)
                        statisticName = StringTable.GetString(340278)
                    Case 3
                        statisticHeader = StringTable.GetString(1194612)
                        statisticName = StringTable.GetString(340278)
                End Select

                ReportPrinter.WriteRow(StringTable.GetString(348075), 0, StringTable.GetString(119935), 0, StringTable.GetString(119935), 0, StringTable.GetString(198178), 0, statisticHeader, 0, StringTable.GetString(892861), 0, StringTable.GetString(796544), 0, report)

                ' The last cell is built the same way as in the alternative 3 branch, so
                ' suffixText appears in the final column for every layout.
                ReportPrinter.WriteRow(StringTable.GetString(437238), 0, StringTable.GetString(1194650), 0, StringTable.GetString(1194655), 0, parameterName, 0, statisticName, 0, StringTable.GetString(799963), 0, StringTable.GetString(913744) + suffixText + StringTable.GetString(233983), 0, report)

        End Select

        ' Resets to 0,0 so that text written after this header is not in heading format.
        ReportPrinter.ApplyFormatting(report, 0, 0)
    End Sub
End Module
End Namespace
