' Writes two report sections from a regression summary `d` and a selected submodel `e`.
' WriteSubModelTable prints one row per submodel size, with log-likelihood-based statistics, and
' repeats its headings at each page break through the shared _linesOnPage counter.
' WriteCoefficientLabels joins the coefficients in e.Beta with trimmed variable labels into two
' equation strings, the `d.Mdl(0)` terms first and then the `d.Mdl(1)` terms. Both methods set
' ReportSettings.PageLayout.OutputWidth, print through ReportPrinter onto Report, and end with
' WriteSectionBreaks.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend NotInheritable Class ZinbReportWriter
    ''' <summary>
    ''' The loop runs from 1 to d.SSMaxVars but exits after row e.NumActiveXs, so the table has as
    ''' many rows as the smaller of the two. Output width is 9 plus e.NumActiveXs.
    ''' </summary>
    Private Sub WriteSubModelTable(ByRef d As FENBEFEN.ZINBRegSumType, ByRef e As FENBEFEN.ZINBSubModelType)

        Dim StopAt As Double

        ReportSettings.PageLayout.OutputWidth = 9 + e.NumActiveXs
        _linesOnPage = 0

        ReportPrinter.AddSectionEntry(6, 6, _sectionCount, _sectionLists)
        Report.FirstSectionTitle = 1

        ' StartAt is the first row that gets columns 4 and 5. When d.Mdl(0).Intercept is 0 that is
        ' row 1; otherwise row 1 leaves them unfilled.
        Dim StartAt = 2

        If (d.Mdl(0).Intercept = 0) Then
            StartAt = 1
        End If

        Dim NumInMdl As Integer

        For NumInMdl = 1 To d.SSMaxVars


            '----- Title -----
            If (_linesOnPage = 0) Then

                Report.TitleRuler = _rulers(1)

                ReportPrinter.WriteTitleBlock(Report)

                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(_rulers(1), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, Report)
                ReportPrinter.WriteBlankLine(Report)
                ReportPrinter.ApplyTabStops(_rulers(8), Report)
                ReportPrinter.WriteRow(StringTable.GetString(840588), 0, _
                    StringTable.GetString(843027), 0, _
                    StringTable.GetString(1073079), 0, _
                    "", 0, _
                    "", 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(951249), 0, _
                    StringTable.GetString(843034), 0, _
                    StringTable.GetString(650404), 0, _
                    StringTable.GetString(950567), 0, _
                    StringTable.GetString(1073094), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)

            End If

            _linesOnPage = _linesOnPage + 1

            ' ReDim without Preserve resets every slot to its default on each row, so a row below
            ' StartAt does not repeat the previous row's columns 4 and 5.
            ReDim _rowValues(7)
            _rowValues(1) = NumInMdl
            _rowValues(2) = ValueFormatter.FormatValue(_summaryRows(NumInMdl).LogLike, NumberFormats(6))

            ' The sentinel stays unless the intercept flag is 1. In that case StopAt is the share
            ' of the gap from LogLike0 to LogLikeMax that this row reaches: with LogLike0 -200,
            ' LogLikeMax -100 and row LogLike -150 it is 50/100 = 0.5.
            StopAt = -1.7E+308
            If (d.Mdl(0).Intercept = 1) Then
                StopAt = (_summaryRows(NumInMdl).LogLike - d.LogLike0) / (d.LogLikeMax - d.LogLike0)
            End If
            _rowValues(3) = ValueFormatter.FormatValue(StopAt, NumberFormats(13))

            If (NumInMdl >= StartAt) Then
                Dim A As Double
                Dim B As Double

                ' With LogLikeMax -100 and row LogLike -150, A = 2*50 = 100. With NumXs 3, B =
                ' -2*(-150 - 3) = 306.
                A = 2 * (d.LogLikeMax - _summaryRows(NumInMdl).LogLike)
                B = -2 * (_summaryRows(NumInMdl).LogLike - _summaryRows(NumInMdl).NumXs)

                _rowValues(4) = ValueFormatter.FormatValue(A, NumberFormats(10))
                _rowValues(5) = ValueFormatter.FormatValue(B, NumberFormats(11))

            End If

            ReportPrinter.WriteRow(_rowValues(1), 0, _
                _rowValues(2), CellSpacing, _
                _rowValues(3), CellSpacing, _
                _rowValues(4), CellSpacing, _
                _rowValues(5), CellSpacing, Report)

            ' The reset makes the next iteration print the headings again. Because the test is
            ' equality after an increment, a PageLimit below 1 never matches, and the headings
            ' then print only once.
            If (_linesOnPage = ReportSettings.PageLayout.PageLimit) Then
                _linesOnPage = 0
            End If

            ' This exit is what caps the rows at e.NumActiveXs.
            If (NumInMdl = e.NumActiveXs) Then Exit For


        Next NumInMdl

        ReportPrinter.WriteSectionBreaks(Report)

    End Sub
    Private Sub WriteCoefficientLabels(ByRef d As FENBEFEN.ZINBRegSumType, ByRef e As FENBEFEN.ZINBSubModelType)

        ' e.Beta holds the `d.Mdl(0)` coefficients at 1..NumCountVars, followed directly by the
        ' `d.Mdl(1)` coefficients. That is why the second loop reads Beta(I + NumCountVars).
        Dim NumCountVars = d.Mdl(0).NumXs
        Dim NumZeroVars = d.Mdl(1).NumXs

        ' Number of Independent Variables Selected in the full model (both count and zero)
        Dim NumFullVars = NumCountVars + NumZeroVars

        Dim temp As String
        Dim pre As String

        pre = ""

        Dim I As Integer

        For I = 1 To NumCountVars

            ' When the intercept flag is 1, the first term is the bare coefficient with no label.
            ' Under Option Strict Off, Trim converts the numeric coefficient to text.
            If (I = 1 And d.Mdl(0).Intercept = 1) Then
                pre = Trim(e.Beta(I))
            Else
                ' Right keeps the last K-3 characters, dropping the first three of the label: a
                ' 10-character label keeps 7.
                temp = d.Mdl(0).df(I).Label
                Dim K = temp.Count
                temp = Right(temp, K - 3)


                ' An empty pre means this is the first labelled term, which gets no separator.
                ' This covers the case where no intercept term came before it.
                If (Len(pre) = 0) Then
                    pre = Trim(e.Beta(I)) & _
                        StringTable.GetString(193246) & _
                        temp
                Else
                    ' String 959485 is added only before a non-negative coefficient. A negative
                    ' coefficient carries its own minus sign in its converted text.
                    If (e.Beta(I) >= 0) Then
                        pre = pre & StringTable.GetString(959485)
                    End If


                    pre = pre & _
                        StringTable.GetString(50054) & _
                        Trim(e.Beta(I)) & _
                        StringTable.GetString(193246) & _
                        temp

                End If
            End If
        Next I

        Dim post As String
        post = ""
        ' This mirrors the loop above for `d.Mdl(1)`, with the index shifted into the second part
        ' of e.Beta.
        For I = 1 To NumZeroVars

            If (I = 1 And d.Mdl(1).Intercept = 1) Then
                post = Trim(e.Beta(I + NumCountVars))
            Else
                temp = d.Mdl(1).df(I).Label
                Dim K = temp.Count
                temp = Right(temp, K - 3)

                If (Len(post) = 0) Then
                    post = Trim(e.Beta(I + NumCountVars)) & _
                        StringTable.GetString(193246) & _
                        temp
                Else
                    If (e.Beta(I + NumCountVars) >= 0) Then
                        post = post & StringTable.GetString(959485)
                    End If


                    post = post & _
                        StringTable.GetString(50054) & _
                        Trim(e.Beta(I + NumCountVars)) & _
                        StringTable.GetString(193246) & _
                        temp

                End If
            End If
        Next I

        ' Output width is fixed at 9 here, unlike the table, whose width depends on e.NumActiveXs.
        ReportSettings.PageLayout.OutputWidth = 9

        '----- Title -----
        Report.TitleRuler = _rulers(4)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(_rulers(1), Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        ReportPrinter.WriteSectionTitle(StringTable.GetString(1342322), 0, Report)

        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.WriteCells(StringTable.GetString(768179), 0, Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        ' Both equation strings get the same opening text 959490 and closing text 561758 before
        ' printing.
        pre = StringTable.GetString(959490) & pre & StringTable.GetString(561758)


        ReportPrinter.WriteCells(pre, 0, Report)
        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        ReportPrinter.WriteCells(StringTable.GetString(1342377), 0, Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        post = StringTable.GetString(959490) & post & StringTable.GetString(561758)
        ReportPrinter.WriteCells(post, 0, Report)


        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.WriteCells(StringTable.GetString(959501), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959542), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959754), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959952), 0, Report)

        ReportPrinter.WriteSectionBreaks(Report)

        pre = ""

    End Sub

End Class
End Namespace
