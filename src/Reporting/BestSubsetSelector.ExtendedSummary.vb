' Writes a paged table for a best-subset report with one row per model term and two closing
' summary rows. WriteExtendedSummary drives the loop and calls BuildHeader whenever the shared
' line counter _linesOnPage is zero. Each pass fills RawValues slots 1 to 6, then prints them as
' one row, or as a name line plus a row. DegreesOfFreedom, ChiSquare and RawValues are class-level
' scratch state that this loop overwrites on each pass.
Namespace Reporting

    Partial Friend NotInheritable Class BestSubsetSelector

        ''' <summary>
        ''' Puts the title block and the Rulers(17) tab stops in place before the three header rows.
        ''' The formatting switched on before the header is switched off at the end, so the data
        ''' rows that follow print without it.
        ''' </summary>
        Private Sub BuildHeader()
            Report.TitleRuler = Rulers(17)
            ReportPrinter.WriteTitleBlock(Report)
            ReportPrinter.ApplyTabStops(Rulers(17), Report)
            ReportPrinter.ApplyFormatting(Report, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(866377), 0, Report)
            ReportPrinter.ApplyFormatting(Report, 1, 1)
            ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(647241), 0, StringTable.GetString(959441), 0, StringTable.GetString(959441), 0, Report)
            ReportPrinter.WriteRow(StringTable.GetString(950907), 0, "", 0, StringTable.GetString(843027), 0, StringTable.GetString(959460), 0, StringTable.GetString(959395), 0, StringTable.GetString(1150656), 0, Report)
            ReportPrinter.WriteRow(StringTable.GetString(853160), 0, StringTable.GetString(797856), 0, StringTable.GetString(843034), 0, StringTable.GetString(950907), 0, StringTable.GetString(647241), 0, StringTable.GetString(647241), 0, Report)
            ReportPrinter.ApplyFormatting(Report, 0, 0)
        End Sub

        Private Sub WriteExtendedSummary()
            ReportPrinter.AddSectionEntry(37, 37, SectionCount2, Sections)
            ' The width grows with the number of terms; for example, 5 terms give a width of 12.
            ReportSettings.PageLayout.OutputWidth = 7 + Data.ReportData.NumTerms
            _linesOnPage = 0
            Report.FirstSectionTitle = 1
            ' Runs NumTerms + 2 passes. With 3 terms, passes 1 to 3 are term rows, pass 4 is the
            ' power row and pass 5 is the final row.
            For Phase2 = 1 To Data.ReportData.NumTerms + 2
                If _linesOnPage = 0 Then
                    BuildHeader()
                End If
                _linesOnPage = _linesOnPage + 1
                ' Clearing the array keeps slots that a branch leaves unset from carrying values
                ' over from the previous row.
                ReDim RawValues(6)
                ' Because this is a non-short-circuit And, pass 1 gets the intercept treatment
                ' only when Intercept is 1; otherwise it falls through to the ordinary term
                ' branch.
                If Phase2 = 1 And Data.ReportData.Intercept = 1 Then
                    DegreesOfFreedom = Data.ReportData.Terms(Phase2).NumDF * (Data.GroupCount - 1)
                    RawValues(1) = StringTable.GetString(352854)
                    RawValues(2) = DegreesOfFreedom
                    RawValues(3) = ValueFormatter.FormatValue(Data.LogLikeAll, LabelX)
                    RawValues(4) = ValueFormatter.FormatValue(0#, NoteText)
                ElseIf (Phase2 = Data.ReportData.NumTerms + 2) Then
                    RawValues(1) = StringTable.GetString(1113313)
                    DegreesOfFreedom = Data.Nobs * (Data.GroupCount - 1)
                    RawValues(2) = DegreesOfFreedom
                    RawValues(3) = ValueFormatter.FormatValue(Data.LogLikeFull, LabelX)
                    RawValues(4) = ValueFormatter.FormatValue(1#, NoteText)
                    RawValues(6) = ValueFormatter.FormatValue(0#, NoteText)
                ElseIf (Phase2 = Data.ReportData.NumTerms + 1) Then
                    RawValues(1) = StringTable.GetString(951032)
                    ' This row's degrees of freedom come from the submodel's count minus
                    ' (GroupCount - 1), not from a term.
                    DegreesOfFreedom = SubModel.NumBs - (Data.GroupCount - 1#)
                    RawValues(2) = DegreesOfFreedom
                    RawValues(3) = ValueFormatter.FormatValue(Data.PctPower, LabelX)
                    RawValues(4) = ValueFormatter.FormatValue(Data.FAlpha, NoteText)
                    RawValues(5) = ValueFormatter.FormatValue(0#, NoteText)
                    RawValues(6) = ValueFormatter.FormatValue(1 - Data.FAlpha, NoteText)
                Else
                    DegreesOfFreedom = Data.ReportData.Terms(Phase2).NumDF * (Data.GroupCount - 1#)
                    RawValues(1) = Data.ReportData.Terms(Phase2).NameCase
                    RawValues(2) = DegreesOfFreedom
                    RawValues(3) = ValueFormatter.FormatValue(Data.ReportData.Terms(Phase2).LogLike, LabelX)
                    ' The ratio is computed only when the term's log-likelihood exceeds
                    ' LogLikeAll. For example, with LogLikeAll = -100, term = -90 and LogLikeFull
                    ' = -80, the ratio is 10 / 20 = 0.5, slot 5 gets FAlpha - 0.5 and slot 6 gets
                    ' 0.5.
                    If (Data.LogLikeAll < Data.ReportData.Terms(Phase2).LogLike) Then
                        ChiSquare = Math.Abs(Data.LogLikeAll - Data.ReportData.Terms(Phase2).LogLike) / Math.Abs(Data.LogLikeFull - Data.LogLikeAll)
                    Else
                        ChiSquare = 0
                    End If
                    RawValues(4) = ValueFormatter.FormatValue(ChiSquare, NoteText)
                    RawValues(5) = ValueFormatter.FormatValue(Data.FAlpha - ChiSquare, NoteText)
                    RawValues(6) = ValueFormatter.FormatValue(1 - ChiSquare, NoteText)
                End If
                ' A label longer than MaxTermNameLen is printed on its own line, and its values
                ' follow on the next row with an empty first cell.
                If (Len(RawValues(1)) > Data.MaxTermNameLen) Then
                    ReportPrinter.WriteCells(RawValues(1), 0, Report)
                    ReportPrinter.WriteRow("", 0, RawValues(2), 0, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, RawValues(6), DefaultIndex, Report)
                Else
                    ReportPrinter.WriteRow(RawValues(1), 0, RawValues(2), DefaultIndex, RawValues(3), DefaultIndex, RawValues(4), DefaultIndex, RawValues(5), DefaultIndex, RawValues(6), DefaultIndex, Report)
                End If
                ' The counter resets only before the last term, so the last term row and both
                ' summary rows never start a new header. With a limit of 10 and 12 terms, pass 10
                ' triggers a header before pass 11.
                If (_linesOnPage = ReportSettings.PageLayout.PageLimit And Phase2 < Data.ReportData.NumTerms) Then _linesOnPage = 0
            Next
            ReportPrinter.WriteBlankLine(Report)
            ' A note line is added after the table only for models without an intercept.
            If Data.ReportData.Intercept = 0 Then
                RawValues(1) = StringTable.GetString(1150685)
                ReportPrinter.WriteCells(RawValues(1), 0, Report)
                ReportPrinter.WriteBlankLine(Report)
            End If

        End Sub

    End Class
End Namespace
