' Writes the heading block of a regression report: a title, a section header and a few
' column-heading rows whose layout depends on the model type. Every ReportPrinter call shares the
' header passed in, so the order of title, tab stops, formatting and rows decides how each part is
' laid out. The model type picks the section title, through a three-character slice of one string
' table entry. It also picks the ruler that places the columns of the rows that follow. Heading
' text comes from StringTable lookups, mixed with variable labels from regression.Collab and the
' AlphaCL value.
Namespace Reporting
Partial Module RegressionMethods

    ''' <summary>
    ''' Only section 1 produces output; any other value leaves header and section untouched. Because
    ''' section is ByRef, the caller gets it back replaced by the title index decoded below. rulers
    ''' must reach index 16, and titles must hold every index that decode can produce.
    ''' </summary>
    Public Sub WriteRegressionReport(ByRef section As Integer, ByRef modelType As Integer, ByRef regression As Regression.LinRegType, ByRef rulers As ReportTypes.RulerType(), ByRef header As ReportTypes.HeType, ByRef titles As String())
        Dim count As Integer
        Dim labels() As String

        Select Case section
            Case 1

                ' The title ruler is set on the header before WriteTitleBlock, so the title block
                ' is laid out with rulers(6) rather than whatever ruler the header held before.
                header.TitleRuler = rulers(6)
                ProgressReporter.DoEvents()

                ReportPrinter.WriteTitleBlock(header)
                ' The section header line is written under rulers(1); the ruler that depends on
                ' the model type is applied only after that line.
                ReportPrinter.ApplyTabStops(rulers(1), header)
                ReportPrinter.ApplyFormatting(header, 1, 1)

                ' Each model type owns a fixed three-character field of one string, starting at
                ' position 3 * modelType - 2. For modelType 4 that is characters 10 to 12, which
                ' Val parses and CInt turns into an index. The result overwrites section and is
                ' used at once to pick titles(section).
                section = CInt(Val(Mid(StringTable.GetString(1106722), 3 * modelType - 2, 3)))
                ReportPrinter.WriteSectionHeader(titles(section), "", 0, header)
                ' The ruler follows the row width used below: seven-pair rows use rulers(9), and
                ' the eight-pair rows of types 6 to 8 use rulers(3). A modelType outside 1 to 14
                ' matches no case here or in the row select, so only the title and section header
                ' are written.
                Select Case modelType
                    Case 1, 2, 3, 4, 5, 9, 10, 11, 12
                        ReportPrinter.ApplyTabStops(rulers(9), header)
                    Case 6, 7, 8
                        ReportPrinter.ApplyTabStops(rulers(3), header)
                    ' Types 13 and 14 write five-column rows through WriteRow, so they use their own
                    ' ruler.
                    Case 13, 14
                        ReportPrinter.ApplyTabStops(rulers(16), header)
                End Select
                ' Formatting is applied again once the tab stops for the model type are in place,
                ' mirroring the call made after rulers(1).
                ReportPrinter.ApplyFormatting(header, 1, 1)

                ReportPrinter.WriteBlankLine(header)

                '      Equation
                Select Case modelType
                    ' Each WriteRow call takes pairs of cell text and 0, with header last, and the
                    ' number of pairs must match the ruler chosen above. Types 1 and 11 differ
                    ' only in the last two cells of the second row; type 2 also changes the last
                    ' two cells of the third row.
                    Case 1
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)

                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Yp), 0, StringTable.GetString(340974), 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, header)

                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1106807), 0, StringTable.GetString(1106824), 0, StringTable.GetString(1106839), 0, StringTable.GetString(1106839), 0, header)

                    Case 2
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)

                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Yp), 0, StringTable.GetString(340974), 0, StringTable.GetString(642780), 0, StringTable.GetString(642780), 0, header)

                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1106807), 0, StringTable.GetString(1106824), 0, StringTable.GetString(1106862), 0, StringTable.GetString(1106862), 0, header)

                    Case 3
                        ' Type 3 leaves the fifth and sixth cells of its first row blank and puts
                        ' a single string in the seventh, so no AlphaCL value appears in its
                        ' headings.
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, "", 0, "", 0, StringTable.GetString(804509), 0, header)

                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Yp), 0, "", 0, StringTable.GetString(827985), 0, StringTable.GetString(100909), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1106807), 0, StringTable.GetString(57007), 0, StringTable.GetString(57007), 0, StringTable.GetString(340974), 0, header)
                    Case 4
                        ' Type 4 shows only the X variable label, in the second cell of its first
                        ' row; no Y label is written.
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, "", 0, "", 0, StringTable.GetString(863917), 0, "", 0, "", 0, header)

                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(57007), 0, StringTable.GetString(644936), 0, StringTable.GetString(863924), 0, StringTable.GetString(645038), 0, StringTable.GetString(863941), 0, header)
                    Case 5
                        ' With NoInt = 0 the row has seven columns. Otherwise the six-column
                        ' WriteRow row drops the 1106887 entry, and the other columns stay in the
                        ' same order.
                        If regression.NoInt = 0 Then
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(644936), 0, StringTable.GetString(644997), 0, StringTable.GetString(645038), 0, StringTable.GetString(644980), 0, StringTable.GetString(1106887), 0, StringTable.GetString(1106908), 0, header)
                        Else
                            ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(644936), 0, StringTable.GetString(644997), 0, StringTable.GetString(645038), 0, StringTable.GetString(644980), 0, StringTable.GetString(1106908), 0, header)
                        End If
                    Case 6
                        ' Types 6 to 8 pass eight pairs to match rulers(3), and every one of their
                        ' rows leaves the fourth, sixth and eighth cells blank.
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, "", 0, "", 0, StringTable.GetString(827985), 0, "", 0, "", 0, "", 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(57007), 0, "", 0, StringTable.GetString(57007), 0, "", 0, StringTable.GetString(644936), 0, "", 0, header)
                    Case 7
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(644997), 0, "", 0, StringTable.GetString(645038), 0, "", 0, StringTable.GetString(1106908), 0, "", 0, header)
                    Case 8
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(863917), 0, "", 0, header)
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, StringTable.GetString(644936), 0, "", 0, StringTable.GetString(1106929), 0, "", 0, StringTable.GetString(863924), 0, "", 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1106944), 0, "", 0, StringTable.GetString(1106963), 0, "", 0, StringTable.GetString(1106986), 0, "", 0, header)
                    Case 9
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)
                        ' Types 9 and 10 reverse the variable labels of types 1 and 2: the second
                        ' cell holds the Y label and the third and fourth cells hold the X label.
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Xp), 0, "", 0, StringTable.GetString(847078), 0, StringTable.GetString(847078), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(935387), 0, StringTable.GetString(1107007), 0, StringTable.GetString(1107024), 0, StringTable.GetString(1107041), 0, StringTable.GetString(1107041), 0, header)
                    Case 10
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, "", 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Xp), 0, "", 0, StringTable.GetString(642780), 0, StringTable.GetString(642780), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(1072033), 0, StringTable.GetString(935387), 0, StringTable.GetString(1107007), 0, StringTable.GetString(1107024), 0, StringTable.GetString(1107064), 0, StringTable.GetString(1107064), 0, header)
                    Case 11
                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Yp), 0, StringTable.GetString(340974), 0, StringTable.GetString(1107089), 0, StringTable.GetString(1107089), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1106807), 0, StringTable.GetString(1106824), 0, StringTable.GetString(1106839), 0, StringTable.GetString(1106839), 0, header)
                    Case 12
                        ' labels is filled from index 1 and read only at indices 1 to 4; index 0
                        ' and indices 5 to 8 stay unused. count moves the FP pair to indices 3 and
                        ' 4 only when a WP pair was written first.
                        ReDim labels(8)
                        count = 0
                        If regression.WP > 0 Then labels(count + 1) = regression.Collab(regression.WP) : labels(count + 2) = StringTable.GetString(1107110) : count = count + 2
                        ' With WP and FP both above zero, labels 1 to 4 hold the WP label, its
                        ' string, the FP label and its string. With only FP above zero, the FP
                        ' pair lands in 1 and 2 and leaves 3 and 4 unassigned; with neither above
                        ' zero, all four cells passed below are unassigned.
                        If regression.FP > 0 Then labels(count + 1) = regression.Collab(regression.FP) : labels(count + 2) = StringTable.GetString(1107127)

                        ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(568862), 0, "", 0, "", 0, "", 0, header)
                        ' The sixth and seventh cells of this row take the variable labels, and
                        ' the same cells of the next row take their paired strings, so each WP or
                        ' FP column shows its label above its string.
                        ReportPrinter.WriteRow("", 0, regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, regression.Collab(regression.Yp), 0, "", 0, labels(1), 0, labels(3), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(553675), 0, StringTable.GetString(935387), 0, StringTable.GetString(1072033), 0, StringTable.GetString(1106807), 0, StringTable.GetString(57007), 0, labels(2), 0, labels(4), 0, header)
                    Case 13
                        ' Types 13 and 14 use five-pair rows. Their last row lacks the 553675
                        ' entry that starts the last row of every other type. They differ from
                        ' each other only in the string repeated in the last two cells of the
                        ' second row.
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)
                        ReportPrinter.WriteRow(regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, StringTable.GetString(340974), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(935387), 0, StringTable.GetString(1106807), 0, StringTable.GetString(1106824), 0, StringTable.GetString(1106862), 0, StringTable.GetString(1106862), 0, header)
                    Case 14
                        ReportPrinter.WriteRow("", 0, StringTable.GetString(568862), 0, StringTable.GetString(128886), 0, StringTable.GetString(416322) & regression.AlphaCL & StringTable.GetString(29085), 0, StringTable.GetString(416393) & regression.AlphaCL & StringTable.GetString(29085), 0, header)
                        ReportPrinter.WriteRow(regression.Collab(regression.Xp), 0, regression.Collab(regression.Yp), 0, StringTable.GetString(340974), 0, StringTable.GetString(642780), 0, StringTable.GetString(642780), 0, header)
                        ReportPrinter.WriteRow(StringTable.GetString(935387), 0, StringTable.GetString(1106807), 0, StringTable.GetString(1106824), 0, StringTable.GetString(1106862), 0, StringTable.GetString(1106862), 0, header)
                End Select
                ' Called with zeros after the heading rows, unlike the 1, 1 calls made before
                ' them. It runs for every modelType once section is 1, including types that match
                ' no case.
                ReportPrinter.ApplyFormatting(header, 0, 0)
        End Select
    End Sub

End Module
End Namespace
