' Writes two report tables for a geo-regression sub-model: one row per active coefficient with its
' estimate, exponentiated value and confidence bounds, and one row per model term with
' likelihood-ratio statistics. Both methods share class-level state: LineCount drives paging,
' Cells holds the current row, and Rulers, Formats, CellSpacing and Sections set the layout. Each
' method registers a section, resets LineCount, and rewrites the title and column headers whenever
' LineCount is zero. Each then writes the rows, a closing line and section breaks.
Imports System.Math
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

    ''' <summary>
    ''' Writes the coefficient table from Mdl.Beta and the diagonal of Mdl.HessInv, using PS.ZAlpha
    ''' as the interval multiplier.
    ''' </summary>
    Private Sub WriteSubModelTable(ByRef PS As GeoRegSumType, ByRef Mdl As GeoSubModelType)

        Dim StartI As Integer, I As Integer
        Dim JLImp() As Integer, Alpha() As Double
        Dim Ruler As ReportTypes.RulerType
        Dim LogV As Double, LogB1 As Double, LogB2 As Double

        ' Output width grows with the number of active predictors, so it is set before the section
        ' entry is added.
        ReportSettings.PageLayout.OutputWidth = 7 + Mdl.NumActiveXs
        LineCount = 0
        Call ReportPrinter.AddSectionEntry(7, 7, ColumnWidth, Sections)

        Report.FirstSectionTitle = 1
        StartI = 1
        ' With an intercept in the model, index 1 is skipped and only the remaining active
        ' predictors get rows.
        If PS.Model.Intercept = 1 Then StartI = 2
        For I = StartI To Mdl.NumActiveXs
            ' LineCount of zero marks the start of a page, so the heading block and the three
            ' header rows are repeated on every page.
            If LineCount = 0 Then
                Report.TitleRuler = Rulers(1)
                Call ReportPrinter.WriteTitleBlock(Report)
                Call ProgressReporter.DoEvents()
                Call ReportPrinter.ApplyTabStops(Rulers(1), Report)
                Call ReportPrinter.ApplyFormatting(Report, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1072424), 0, Report)
                Call ReportPrinter.WriteBlankLine(Report)

                ' Column settings are rebuilt on each page. Entry 0 is zero in both arrays, and
                ' both arrays are passed with CellSpacing to build the ruler for the body rows.
                ReDim JLImp(8)
                JLImp(0) = 0 : JLImp(1) = 1 : JLImp(2) = 1 : JLImp(3) = 1 : JLImp(4) = 1
                JLImp(5) = 1 : JLImp(6) = 1 : JLImp(7) = 1 : JLImp(8) = 1

                ReDim Alpha(8)
                Alpha(0) = 0.0 : Alpha(1) = 0.5 : Alpha(2) = 2.1 : Alpha(3) = 1.2 : Alpha(4) = 1.2
                Alpha(5) = 1.2 : Alpha(6) = 1.1 : Alpha(7) = 1.1 : Alpha(8) = 0.4

                Call ReportPrinter.BuildRulerFromSpacing(Ruler, CellSpacing, Alpha, JLImp)
                Call ReportPrinter.ApplyTabStops(Ruler, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(340985), 0, StringTable.GetString(951361), 0, StringTable.GetString(1072447), 0, StringTable.GetString(416322) & PS.CcStr & StringTable.GetString(29085), 0, StringTable.GetString(416393) & PS.CcStr & StringTable.GetString(29085), 0, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(830266), 0, StringTable.GetString(821983), 0, StringTable.GetString(951446), 0, StringTable.GetString(840363), 0, StringTable.GetString(840363), 0, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(951465), 0, StringTable.GetString(951488), 0, StringTable.GetString(951543), 0, StringTable.GetString(823061), 0, StringTable.GetString(823061), 0, Report)
                Call ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            LineCount = LineCount + 1
            ReDim Cells(5)
            Select Case I
                Case 0 : Cells(1) = StringTable.GetString(576102)

                ' IXD maps the active index to the predictor position in PS.Model.df, which
                ' supplies the row label.
                Case Else : Cells(1) = PS.Model.df(Mdl.IXD(I)).Label

            End Select

            Cells(2) = ValueFormatter.FormatValue(Mdl.Beta(I), Formats(1))

            ' Coefficients above 100 are never exponentiated, so Exp is not called on very large
            ' arguments. All three derived cells get the marker value -1.7E+308 instead.
            If Mdl.Beta(I) > 100.0 Then
                Cells(3) = -1.7E+308 : Cells(4) = -1.7E+308 : Cells(5) = -1.7E+308
            Else
                Cells(3) = ValueFormatter.FormatValue(Exp(Mdl.Beta(I)), Formats(14))
                ' The standard error is the square root of the diagonal inverse-Hessian entry. For
                ' example, Beta 0.5, variance 0.04 and ZAlpha 1.96 give a standard error of 0.2
                ' and log bounds of 0.108 and 0.892. These exponentiate to about 1.114 and 2.440,
                ' and Exp(0.5) is about 1.649.
                LogV = Mdl.HessInv(I, I)
                ' A zero or negative variance has no real square root, so both bounds get the
                ' marker value.
                If LogV > 0.0 Then
                    LogV = Sqrt(LogV) : LogB1 = Mdl.Beta(I) - PS.ZAlpha * LogV : LogB2 = Mdl.Beta(I) + PS.ZAlpha * LogV
                    If LogB1 < 100.0 Then LogB1 = Exp(LogB1) Else LogB1 = -1.7E+308
                    If LogB2 < 100.0 Then LogB2 = Exp(LogB2) Else LogB2 = -1.7E+308
                    Cells(4) = ValueFormatter.FormatValue(LogB1, Formats(14))
                    Cells(5) = ValueFormatter.FormatValue(LogB2, Formats(14))
                Else
                    Cells(4) = -1.7E+308 : Cells(5) = -1.7E+308
                End If
            End If

            ' A label longer than PS.SkipChars gets a line of its own, and the numbers follow on
            ' the next row with an empty first column.
            If Len(Cells(1)) > PS.SkipChars Then
                Call ReportPrinter.WriteCells(Cells(1), 0, Report)
                Call ReportPrinter.WriteRow("", 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Report)
            Else
                Call ReportPrinter.WriteRow(Cells(1), 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Report)
            End If
            ' The count resets at the page limit and also after the last row, so LineCount is left
            ' at zero for the next table.
            If LineCount = ReportSettings.PageLayout.PageLimit Or I = Mdl.NumActiveXs Then LineCount = 0
        Next I

        Call ReportPrinter.WriteBlankLine(Report)
        Call ReportPrinter.WriteCells(StringTable.GetString(1072466), 0, Report)

        Call ReportPrinter.WriteSectionBreaks(Report)


    End Sub

    ''' <summary>
    ''' Writes one row per model term plus a final row for the sub-model, comparing log-likelihoods
    ''' held in PS.
    ''' </summary>
    Private Sub WriteLikelihoodTable(ByRef PS As GeoRegSumType, ByRef Mdl As GeoSubModelType)

        Dim Difr As Double, Alph As Double, J As Integer
        Dim DifLL As Double

        Call ReportPrinter.AddSectionEntry(36, 36, ColumnWidth, Sections)

        ReportSettings.PageLayout.OutputWidth = 7 + PS.Model.NumTerms : LineCount = 0 : Report.FirstSectionTitle = 1
        ' The loop runs one step past NumTerms. The extra step is the final sub-model row.
        For J = 1 To PS.Model.NumTerms + 1
            If LineCount = 0 Then

                Report.TitleRuler = Rulers(13)

                Call ReportPrinter.WriteTitleBlock(Report)

                Call ReportPrinter.ApplyTabStops(Rulers(13), Report)
                Call ReportPrinter.ApplyFormatting(Report, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(654051), 0, Report)
                Call ReportPrinter.ApplyFormatting(Report, 1, 1)

                Call ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(950825), 0, StringTable.GetString(894855), 0, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(553478), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(959395), 0, StringTable.GetString(894855), 0, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(584088), 0, StringTable.GetString(119935), 0, StringTable.GetString(913449), 0, StringTable.GetString(950956), 0, StringTable.GetString(894855), 0, Report)
                Call ReportPrinter.WriteRow(StringTable.GetString(892678), 0, StringTable.GetString(797856), 0, StringTable.GetString(950567), 0, StringTable.GetString(950992), 0, StringTable.GetString(817308), 0, Report)

                Call ReportPrinter.ApplyFormatting(Report, 0, 0)

            End If
            LineCount = LineCount + 1 : ReDim Cells(6)
            ' The intercept row compares PS.LogLikeMax with PS.LogLike0. Without an intercept, J =
            ' 1 falls through to the general term branch.
            If J = 1 And PS.Model.Intercept = 1 Then
                CurrentDf = PS.Model.Terms(J).NumDF : Cells(1) = StringTable.GetString(1072565)
                Cells(2) = CurrentDf
                DifLL = -1.7E+308
                ' Each difference is computed only when neither operand equals the marker value.
                ' For example, LogLikeMax -100 and LogLike0 -110 give 20.
                If (PS.LogLikeMax <> -1.7E+308) And (PS.LogLike0 <> -1.7E+308) Then DifLL = 2 * (PS.LogLikeMax - PS.LogLike0)
                Cells(3) = ValueFormatter.FormatValue(DifLL, Formats(10))

            ElseIf J = PS.Model.NumTerms + 1 Then
                Cells(1) = StringTable.GetString(1072594)
                ' The final row takes its degrees of freedom from the count of active predictors
                ' rather than from a term.
                CurrentDf = Mdl.NumActiveXs : Cells(2) = CurrentDf : DifLL = -1.7E+308

                If (PS.LogLikeMax <> -1.7E+308) And (PS.LogLike <> -1.7E+308) Then
                    DifLL = 2 * (PS.LogLikeMax - PS.LogLike)

                End If

                Cells(3) = ValueFormatter.FormatValue(DifLL, Formats(10))

            Else
                CurrentDf = PS.Model.Terms(J).NumDF : Cells(1) = PS.Model.Terms(J).NameCase
                Cells(2) = CurrentDf : DifLL = -1.7E+308

                If (PS.LogLikeMax <> -1.7E+308) And (PS.Model.Terms(J).LogLike <> -1.7E+308) Then
                    DifLL = 2 * (PS.LogLikeMax - PS.Model.Terms(J).LogLike)

                End If

                Cells(3) = ValueFormatter.FormatValue(DifLL, Formats(10))



                ' Difr is twice the absolute gap between the term's log-likelihood and PS.LogLike.
                ' For example, -105 against -100 gives 10. Alph is one minus ChiSquareCdf of Difr
                ' at the term's degrees of freedom. Only term rows fill these two cells.
                Difr = 2 * Abs(PS.Model.Terms(J).LogLike - PS.LogLike) : Alph = 1.0 - NormalDistribution.ChiSquareCdf(Difr, CurrentDf)
                Cells(4) = ValueFormatter.FormatValue(Difr, Formats(3))
                Cells(5) = ValueFormatter.FormatValue(Alph, Formats(5))


            End If

            If Len(Cells(1)) > PS.SkipChars Then
                Call ReportPrinter.WriteCells(Cells(1), 0, Report)
                ' Cells(6) is never assigned in this method, so the last column is written empty.
                Call ReportPrinter.WriteRow("", 0, Cells(2), 0, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Report)
            Else
                Call ReportPrinter.WriteRow(Cells(1), 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Cells(6), CellSpacing, Report)
            End If
            ' The count resets only while J < NumTerms. If the limit is reached on the last term
            ' or the final row, the heading is not repeated.
            If LineCount = ReportSettings.PageLayout.PageLimit And J < PS.Model.NumTerms Then LineCount = 0

        Next J

        Call ReportPrinter.WriteBlankLine(Report)

        Cells(1) = StringTable.GetString(1072619)
        Call ReportPrinter.WriteCells(Cells(1), 0, Report)


        Call ReportPrinter.WriteSectionBreaks(Report)


    End Sub

End Class
End Namespace
