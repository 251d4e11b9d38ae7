' Writes two report sections from a regression summary. The first is a model table with rows for
' the intercept, each term, the fitted model and a final row built from LogLikeMax. The second is
' a stepwise table with one row per recorded step. Both methods register a section entry, set the
' output width and reset RowsOnPage to zero, so their first pass through the loop prints the page
' headers. They share class-level state: RowsOnPage, RowValues, CurrentDf, Document, _rulers,
' NumberFormats and ColumnGap. WriteModelSummary also writes ML.R2 back through its ByRef
' argument, so the caller keeps that value after the call.
Option Strict Off
Option Explicit On


Imports FENBEFEN

Namespace Reporting
Partial Friend NotInheritable Class RegressionReportWriter

    ''' <summary>
    ''' Builds the model table one row at a time in RowValues and reprints the headers whenever the
    ''' row counter has been reset to zero.
    ''' </summary>
    Private Sub WriteModelSummary(ByRef ML As NBRegSumType, ByRef Mdl As NBSubModelType)

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '     This subroutine prints the summary statistics
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '       Variable Declarations
        Dim I As Integer
        Dim LogLike As Double
        Dim Ruler1 As ReportTypes.RulerType
        Dim JC() As Integer
        Dim ConRuler() As Double

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Set Print Flags
        Call ReportPrinter.AddSectionEntry(37, 37, SectionIndex, Sections)

        'Initialize the ruler
        ReportSettings.PageLayout.OutputWidth = 7 + ML.Model.NumTerms
        ' Starting at zero makes the first loop pass print the title block and column headings.
        RowsOnPage = 0

        ' R2 is the share of the gap between LogLike0 and LogLikeMax that the fitted model closes.
        ' For example, LogLike0 -100, LogLike -60 and LogLikeMax -20 give 40/80 = 0.5. A fit no
        ' better than LogLike0 gives 0.
        If ML.LogLike0 < ML.LogLike Then
            ML.R2 = Math.Abs(ML.LogLike0 - ML.LogLike) / Math.Abs(ML.LogLikeMax - ML.LogLike0)
        Else
            ML.R2 = 0.0#
        End If

        Document.FirstSectionTitle = 1

        ' There are NumTerms + 2 rows. Row 1 is the intercept only when Intercept = 1; otherwise
        ' it is printed as an ordinary term. Row NumTerms + 1 is the fitted model, and row
        ' NumTerms + 2 carries LogLikeMax with a fraction of 1.
        For I = 1 To ML.Model.NumTerms + 2

            If RowsOnPage = 0 Then
                Document.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(Document)

                JC = New Integer() {0, 1, 1, 1, 1, 1, 1, 1, 1, 1}
                ' These relative column widths are turned into Ruler1 by ApplyRulerPreset, and
                ' Ruler1 then sets the tab stops for the heading rows.
                ConRuler = New Double() {0.0#, 0.5, 1.9, 1.2, 1.2, 1.2, 1.0, 0.8, 0.8, 0.8}
                Call ReportPrinter.ApplyRulerPreset(0, ConRuler, Ruler1)
                Call ReportPrinter.ApplyTabStops(Ruler1, Document)

                Call ReportPrinter.ApplyFormatting(Document, 1, 1)

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867053), 0, Document)

                Call ReportPrinter.ApplyFormatting(Document, 1, 1)
                Call ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(912675), 0, _
                                 StringTable.GetString(1072803), 0, StringTable.GetString(1072820), 0, Document)

                Call ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(1072849), 0, _
                                 StringTable.GetString(1072849), 0, StringTable.GetString(1072849), 0, Document)

                Call ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(1072874), 0, _
                                 StringTable.GetString(1072874), 0, StringTable.GetString(1072895), 0, Document)

                Call ReportPrinter.ApplyFormatting(Document, 0, 0)

            End If
            RowsOnPage = RowsOnPage + 1
            ' ReDim without Preserve clears every cell, so a column left blank for this row cannot
            ' show a value from the previous row.
            ReDim RowValues(9)

            If I = 1 And ML.Model.Intercept = 1 Then  'INTERCEPT

                CurrentDf = ML.Model.Terms(I).NumDF

                RowValues(1) = StringTable.GetString(1072565)
                RowValues(2) = CurrentDf
                RowValues(3) = ValueFormatter.FormatValue(ML.LogLike0, NumberFormats(6))
            ElseIf I = ML.Model.NumTerms + 2 Then
                RowValues(1) = StringTable.GetString(1072918)
                RowValues(2) = ML.SumWeights
                RowValues(3) = ValueFormatter.FormatValue(ML.LogLikeMax, NumberFormats(6))
                RowValues(5) = ValueFormatter.FormatValue(1.0#, NumberFormats(13))
            ElseIf I = ML.Model.NumTerms + 1 Then
                RowValues(1) = StringTable.GetString(1072594)
                CurrentDf = Mdl.NumActiveXs
                RowValues(2) = CurrentDf
                RowValues(3) = ValueFormatter.FormatValue(ML.LogLike, NumberFormats(6))
                RowValues(5) = ValueFormatter.FormatValue(ML.R2, NumberFormats(13))
            Else
                CurrentDf = ML.Model.Terms(I).NumDF

                RowValues(1) = ML.Model.Terms(I).NameCase
                RowValues(2) = CurrentDf
                RowValues(3) = ValueFormatter.FormatValue(ML.Model.Terms(I).LogLike, NumberFormats(6))

                ' The term's own fraction goes in column 4, and column 5 holds what remains of
                ' ML.R2. For example, a term LogLike of -80 with LogLike0 -100 and LogLikeMax -20
                ' gives 20/80 = 0.25, and with R2 at 0.5 column 5 shows 0.25. When the term does
                ' not beat LogLike0, both columns stay empty and the sentinel is never printed.
                If ML.LogLike0 < ML.Model.Terms(I).LogLike Then
                    LogLike = Math.Abs(ML.LogLike0 - ML.Model.Terms(I).LogLike) / Math.Abs(ML.LogLikeMax - ML.LogLike0)
                    RowValues(4) = ValueFormatter.FormatValue(LogLike, NumberFormats(13))
                    RowValues(5) = ValueFormatter.FormatValue((ML.R2 - LogLike), NumberFormats(13))
                Else
                    LogLike = -1.7E+308
                End If
            End If

            ' A label longer than SkipChars gets its own line, and its numbers follow on a row
            ' whose first cell is empty. A shorter label shares one row with its numbers.
            If Len(RowValues(1)) > ML.SkipChars Then

                Call ReportPrinter.WriteCells(RowValues(1), 0, Document)
                Call ReportPrinter.WriteRow("", 0, RowValues(2), 0, RowValues(3), _
                       ColumnGap, RowValues(4), ColumnGap, RowValues(5), _
                       ColumnGap, RowValues(6), ColumnGap, Document)
            Else

                Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), _
                       ColumnGap, RowValues(3), _
                       ColumnGap, RowValues(4), ColumnGap, RowValues(5), _
                       ColumnGap, RowValues(6), ColumnGap, Document)

            End If

            ' The page break happens only while I < NumTerms, so the last rows stay on the current
            ' page even when the limit is reached.
            If RowsOnPage = ReportSettings.PageLayout.PageLimit And I < ML.Model.NumTerms Then RowsOnPage = 0

        Next I

        ' The no-intercept note is written once, below the whole table.
        If ML.Model.Intercept = 0 Then      'IF NO INTERCEPT IN THE MODEL
            Call ReportPrinter.WriteBlankLine(Document)
            RowValues(1) = StringTable.GetString(1072945)
            Call ReportPrinter.WriteCells(RowValues(1), 0, Document)
        End If

        Call ReportPrinter.WriteSectionBreaks(Document)

    End Sub

    ''' <summary>
    ''' Prints one row for each entry in Steps from 1 to StepCount. If StepCount is below 1, the
    ''' loop does nothing and only the section break is written.
    ''' </summary>
    Private Sub WriteStepSummary(ByRef ML As NBRegSumType)

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '     This subroutine prints the stepwise summary statistics
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        '       Variable Declarations
        Dim I As Integer
        Dim R2J As Double

        ReportSettings.PageLayout.OutputWidth = 7 + StepCount

        RowsOnPage = 0
        Call ReportPrinter.AddSectionEntry(15, 15, SectionIndex, Sections)

        Document.FirstSectionTitle = 1
        For I = 1 To StepCount
            If RowsOnPage = 0 Then
                Document.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(Document)

                Call ProgressReporter.DoEvents()
                ' The title uses ruler 1 and the column headings use ruler 10, so the order of
                ' these tab-stop calls matters.
                Call ReportPrinter.ApplyTabStops(_rulers(1), Document)

                Call ReportPrinter.ApplyFormatting(Document, 1, 1)

                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(867185), 0, Document)
                Call ReportPrinter.WriteBlankLine(Document)
                Call ReportPrinter.ApplyTabStops(_rulers(10), Document)
                Call ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, _
                                 StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, StringTable.GetString(799489), 0, _
                                 StringTable.GetString(799489), 0, Document)
                Call ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, _
                                 StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, _
                                 StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, Document)

                Call ReportPrinter.ApplyFormatting(Document, 0, 0)

            End If
            RowsOnPage = RowsOnPage + 1

            ' Clearing the cells leaves column 8 empty for steps whose Action is 1.
            ReDim RowValues(8)

            If I <> 0 Then
                RowValues(1) = I
                If Steps(I).Action = 1 Then
                    RowValues(2) = StringTable.GetString(521946)
                Else
                    RowValues(2) = StringTable.GetString(951267)
                End If
                RowValues(3) = Steps(I).NumTerms
                RowValues(4) = Steps(I).MX
                RowValues(5) = ValueFormatter.FormatValue(Steps(I).LogLike, NumberFormats(6))
                ' The sentinel stays in place and is formatted as it is when the model has no
                ' intercept. With an intercept, a step LogLike of -40, LogLike0 -100 and
                ' LogLikeMax -20 gives 60/80 = 0.75. If LogLikeMax does not exceed LogLike0, the
                ' value is 0.
                R2J = -1.7E+308
                If ML.Model.Intercept = 1 Then  'INTERCEPT
                    If ML.LogLikeMax > ML.LogLike0 Then
                        R2J = (Steps(I).LogLike - ML.LogLike0) / (ML.LogLikeMax - ML.LogLike0)
                    Else
                        R2J = 0.0#
                    End If
                End If
                RowValues(6) = ValueFormatter.FormatValue(R2J, NumberFormats(13))
                ' Column 7 names the term given by Varin. Column 8 names the term given by VarOut,
                ' and it is filled only when Action is not 1.
                RowValues(7) = ML.Model.Terms(Steps(I).Varin).NameCase
                If Steps(I).Action <> 1 Then
                    RowValues(8) = ML.Model.Terms(Steps(I).VarOut).NameCase
                End If
            End If

            Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), 0, RowValues(3), _
             ColumnGap, RowValues(4), ColumnGap, RowValues(5), 0, RowValues(6), _
              ColumnGap, RowValues(7), 0, RowValues(8), 0, Document)
            ' Resetting at the page limit makes the next step start a fresh page with headers.
            If RowsOnPage = ReportSettings.PageLayout.PageLimit Or I = StepCount Then
                RowsOnPage = 0
            End If
        Next I

        ' Closes the stepwise section in the same way as the model summary.
        Call ReportPrinter.WriteSectionBreaks(Document)

    End Sub

End Class
End Namespace
