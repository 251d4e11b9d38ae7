' Writes two tabular report sections from a fitted regression summary: a per-term goodness-of-fit
' table and a table of stepwise selection steps. Both methods share class-level state (LineCount,
' Cells, Report, Rulers, Formats) and reset LineCount to zero whenever a page fills, which makes
' the next loop pass reprint the column headers. The fit measure divides a log-likelihood gain
' over the baseline LogLike0 by the span from LogLike0 to LogLikeMax.
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

    ''' <summary>
    ''' Produces one row per model term plus two summary rows, so the loop runs NumTerms + 2 times.
    ''' </summary>
    Private Sub WriteFullModelReport(ByRef S As GeoRegSumType, ByRef SS As GeoSubModelType)
        Dim Term As Integer
        Dim VSkip() As Integer
        Dim TermRuler As ReportTypes.RulerType
        Dim Added(), LogLikeNow As Double

        ReportPrinter.AddSectionEntry(37, 37, ColumnWidth, Sections)
        ReportSettings.PageLayout.OutputWidth = 7 + S.Model.NumTerms

        'Get the effect size
        LineCount = 0
        ' R2 is set only when the model improves on the baseline; e.g. LogLike0 = -100, LogLike =
        ' -70, LogLikeMax = -40 gives 30 / 60 = 0.5, otherwise R2 is 0.
        If S.LogLike0 < S.LogLike Then
            S.R2 = Abs(S.LogLike0 - S.LogLike) / Abs(S.LogLikeMax - S.LogLike0)
        Else
            S.R2 = 0.0
        End If

        'Assign the titles.
        Report.FirstSectionTitle = 1

        'Assign the titles
        For Term = 1 To S.Model.NumTerms + 2
            ' LineCount is zero on the first pass and after each page reset, so the title block
            ' and the three header rows are written again at the top of every page.
            If LineCount = 0 Then
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)

                VSkip = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1, 1}
                Added = New Double() {0, 0.5, 1.9, 1.2, 1.2, 1.2, 1, 0.8, 0.8, 0.8}
                ReportPrinter.ApplyRulerPreset(0, Added, TermRuler)
                ReportPrinter.ApplyTabStops(TermRuler, Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867053), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(912675), 0, _
                    StringTable.GetString(1072803), 0, StringTable.GetString(1072820), 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(1072849), 0, _
                    StringTable.GetString(1072849), 0, StringTable.GetString(1072849), 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(1072874), 0, _
                    StringTable.GetString(1072874), 0, StringTable.GetString(1072895), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            LineCount = LineCount + 1

            ' Re-dimensioning clears every cell from the previous row, so any column not filled
            ' below prints empty.
            ReDim Cells(9)

            'Add the body text
            If Term = 1 And S.Model.Intercept = 1 Then
                CurrentDf = S.Model.Terms(Term).NumDF
                Cells(1) = StringTable.GetString(1072565)
                Cells(2) = CurrentDf
                Cells(3) = ValueFormatter.FormatValue(S.LogLike0, Formats(6))
            ElseIf Term = S.Model.NumTerms + 2 Then
                Cells(1) = StringTable.GetString(1072918)
                Cells(2) = S.SumWeights
                Cells(3) = ValueFormatter.FormatValue(S.LogLikeMax, Formats(6))
                Cells(5) = ValueFormatter.FormatValue(1.0, Formats(13))
            ElseIf Term = S.Model.NumTerms + 1 Then
                Cells(1) = StringTable.GetString(1072594)
                CurrentDf = SS.NumActiveXs
                Cells(2) = CurrentDf
                Cells(3) = ValueFormatter.FormatValue(S.LogLike, Formats(6))
                Cells(5) = ValueFormatter.FormatValue(S.R2, Formats(13))
            Else
                CurrentDf = S.Model.Terms(Term).NumDF
                Cells(1) = S.Model.Terms(Term).NameCase

                Cells(2) = CurrentDf
                Cells(3) = ValueFormatter.FormatValue(S.Model.Terms(Term).LogLike, Formats(6))
                ' Each term's share is measured against the same span as R2, and column 5 shows
                ' how much of R2 it leaves unexplained; with the numbers above and a term
                ' log-likelihood of -85, the share is 15 / 60 = 0.25 and the remainder is 0.25.
                If S.LogLike0 < S.Model.Terms(Term).LogLike Then
                    LogLikeNow = Abs(S.LogLike0 - S.Model.Terms(Term).LogLike) / Abs(S.LogLikeMax - S.LogLike0)
                    Cells(4) = ValueFormatter.FormatValue(LogLikeNow, Formats(13))
                    Cells(5) = ValueFormatter.FormatValue(S.R2 - LogLikeNow, Formats(13))
                Else
                    LogLikeNow = -1.7E+308
                End If
            End If

            ' Labels longer than SkipChars get a line of their own, followed by the numeric row
            ' with a blank first cell.
            If Len(Cells(1)) > S.SkipChars Then
                ReportPrinter.WriteCells(Cells(1), 0, Report)
                ReportPrinter.WriteRow("", 0, Cells(2), 0, Cells(3), CellSpacing, Cells(4), CellSpacing, _
                    Cells(5), CellSpacing, Cells(6), CellSpacing, Report)
            Else
                ReportPrinter.WriteRow(Cells(1), 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, _
                    Cells(5), CellSpacing, Cells(6), CellSpacing, Report)
            End If

            ' A page reset is applied only while Term is below NumTerms, so the last term row and
            ' the two summary rows stay on the current page.
            If LineCount = ReportSettings.PageLayout.PageLimit And Term < S.Model.NumTerms Then LineCount = 0
        Next Term

        ' Without an intercept, no baseline row is printed, so a note is added after the table.
        If S.Model.Intercept = 0 Then
            ReportPrinter.WriteBlankLine(Report)
            Cells(1) = StringTable.GetString(1072945)
            ReportPrinter.WriteCells(Cells(1), 0, Report)
        End If
        ReportPrinter.WriteSectionBreaks(Report)
    End Sub

    ''' <summary>
    ''' Lists the selection steps 1 to TermCount from StepDetails, one row per step, with the same
    ''' page-header logic as the full model table.
    ''' </summary>
    Private Sub WriteStepReport(ByRef S As GeoRegSumType)
        Dim Term As Integer

        ReportSettings.PageLayout.OutputWidth = 7 + TermCount
        LineCount = 0

        ReportPrinter.AddSectionEntry(15, 15, ColumnWidth, Sections)
        Report.FirstSectionTitle = 1
        'Assign the titles
        For Term = 1 To TermCount
            If LineCount = 0 Then
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)
                ' Gives the progress reporter a chance to process pending events each time a page
                ' header is drawn.
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(Rulers(1), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, Report)
                ReportPrinter.WriteBlankLine(Report)

                ReportPrinter.ApplyTabStops(Rulers(10), Report)
                ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, _
                    StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, _
                    StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, _
                    StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, _
                    StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            LineCount = LineCount + 1

            ReDim Cells(8)
            If Term = 0 Then GoTo PrintText
            Cells(1) = Term
            ' Action 1 gets one label and only an entering term; any other action also names the
            ' term removed (VarOut) in column 8.
            If StepDetails(Term).Action = 1 Then
                Cells(2) = StringTable.GetString(521946)
            Else
                Cells(2) = StringTable.GetString(951267)
            End If

            Cells(3) = StepDetails(Term).NumTerms
            Cells(4) = StepDetails(Term).MX
            Cells(5) = ValueFormatter.FormatValue(StepDetails(Term).LogLike, Formats(6))
            ' The share starts at the sentinel -1.7E+308 and is computed only for models with an
            ' intercept; e.g. a step log-likelihood of -60 with LogLike0 = -100 and LogLikeMax =
            ' -40 gives 40 / 60 ≈ 0.667.
            Dim STerm As Double = -1.7E+308
            If S.Model.Intercept = 1 Then
                If S.LogLikeMax > S.LogLike0 Then
                    STerm = (StepDetails(Term).LogLike - S.LogLike0) / (S.LogLikeMax - S.LogLike0)
                Else
                    STerm = 0
                End If
            End If
            Cells(6) = ValueFormatter.FormatValue(STerm, Formats(13))
            Cells(7) = S.Model.Terms(StepDetails(Term).Varin).NameCase
            If StepDetails(Term).Action <> 1 Then
                Cells(8) = S.Model.Terms(StepDetails(Term).VarOut).NameCase
            End If

PrintText:
            ReportPrinter.WriteRow(Cells(1), 0, Cells(2), 0, Cells(3), CellSpacing, Cells(4), CellSpacing, _
                Cells(5), 0, Cells(6), CellSpacing, Cells(7), 0, Cells(8), 0, Report)

            ' Unlike the full model table, the reset also happens on the last step, leaving
            ' LineCount at zero when the section ends.
            If LineCount = ReportSettings.PageLayout.PageLimit Or Term = TermCount Then LineCount = 0
        Next Term

        ReportPrinter.WriteSectionBreaks(Report)
    End Sub

End Class
End Namespace
