' Writes two report sections for a geographic regression fit: a table with one row of fit
' statistics per subset size, and the fitted equation. Both routines print through the shared
' Report, Rulers and ReportSettings objects and switch tab stops and formatting before each block.
' WriteSubsetSummary also relies on the class-level LineCount and Cells fields for its paging and
' row contents. WriteEquation builds the whole equation string before it prints anything.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class GeoRegCode

Private Sub WriteSubsetSummary( _
        ByRef SSi As GeoRegSumType, _
        ByRef RPT As GeoSubModelType)

'   PurposeList:
'   This procedure prints one row of fit results for each subset size

Dim iRowFirstSectionTitle As Integer, i As Integer
Dim SSPseudoR2 As Double, Temp As Double, Temp2 As Double

        ' The table widens with the model, for example 3 active Xs give an output width of 9 + 3 =
        ' 12.
        ReportSettings.PageLayout.OutputWidth = 9 + RPT.NumActiveXs
        ' Starting at zero forces the title block and column headers to print before the first
        ' row.
        LineCount = 0

        ReportPrinter.AddSectionEntry(6, 6, ColumnWidth, Sections)
        Report.FirstSectionTitle = 1

   'figure out the first row that gets chi-sq tests
        iRowFirstSectionTitle = 2
        ' With an intercept, row 1 gets no chi-square columns, so tests start at row 2.
        If SSi.Model.Intercept = 0 Then
            iRowFirstSectionTitle = 1
        End If

        For i = 1 To SSi.SSMaxVars
            If LineCount = 0 Then
                Report.TitleRuler = Rulers(1)
                ReportPrinter.WriteTitleBlock(Report)
                ProgressReporter.DoEvents()

                ReportPrinter.ApplyTabStops(Rulers(1), Report)
                ReportPrinter.ApplyFormatting(Report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(867281), 0, Report)
                ReportPrinter.WriteBlankLine(Report)
                ReportPrinter.ApplyTabStops(Rulers(8), Report)
                ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, StringTable.GetString(1073079), 0, "", 0, "", 0, Report)
                ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(843034), 0, StringTable.GetString(650404), 0, StringTable.GetString(950567), 0, StringTable.GetString(1073094), 0, Report)
                ReportPrinter.ApplyFormatting(Report, 0, 0)
            End If
            LineCount = LineCount + 1
            ' A new array is made for every row, so Cells(4) and Cells(5) stay Nothing on rows
            ' before iRowFirstSectionTitle rather than carrying over the previous row's values.
            Cells = New Object(7) {}
            Cells(1) = i
            Cells(2) = ValueFormatter.FormatValue(_subsetSummaries(i).LogLike, Formats(6))

            ' This large negative value is kept unless the model has an intercept.
            SSPseudoR2 = -1.7E+308
            If SSi.Model.Intercept = 1 Then
                ' The subset's log-likelihood is placed between the baseline and the maximum, for
                ' example LogLike0 = -100, LogLikeMax = -60 and a subset value of -70 give 30/40 =
                ' 0.75.
                SSPseudoR2 = (_subsetSummaries(i).LogLike - SSi.LogLike0) / (SSi.LogLikeMax - SSi.LogLike0)
            End If
            Cells(3) = ValueFormatter.FormatValue(SSPseudoR2, Formats(13))

          '   if there is a chisq to print in this model
            If (i >= iRowFirstSectionTitle) Then
                ' Twice the gap to the maximum log-likelihood, for example 2 * (-60 - -70) = 20.
                Temp2 = 2 * (SSi.LogLikeMax - _subsetSummaries(i).LogLike)
                ' For example a LogLike of -70 with NumXs = 3 gives -2 * (-70 - 3) = 146.
                Temp = -2 * (_subsetSummaries(i).LogLike - _subsetSummaries(i).NumXs)
                Cells(4) = ValueFormatter.FormatValue(Temp2, Formats(10))
                Cells(5) = ValueFormatter.FormatValue(Temp, Formats(11))
            End If
            ReportPrinter.WriteRow(Cells(1), 0, Cells(2), CellSpacing, Cells(3), CellSpacing, Cells(4), CellSpacing, Cells(5), CellSpacing, Report)
            ' After PageLimit rows the count goes back to zero, so the next row reprints the
            ' headers.
            If LineCount = ReportSettings.PageLayout.PageLimit Then LineCount = 0

            ' The loop runs only up to the smaller of SSMaxVars and NumActiveXs.
            If i = RPT.NumActiveXs Then Exit For
        Next i

        ReportPrinter.WriteSectionBreaks(Report)
End Sub

Private Sub WriteEquation( _
        ByRef SSi As GeoRegSumType, _
        ByRef RPT As GeoSubModelType)

'   PurposeList:
'   This procedure prints the fitted equation

        Dim label As String = ""
        Dim i As Integer

'   build the equation from the intercept and each x variable
        For i = 1 To RPT.NumActiveXs
            ' With an intercept, the first coefficient is printed as a bare constant with no
            ' variable label.
            If i = 1 And SSi.Model.Intercept = 1 Then
                label = Trim(CStr(RPT.Beta(i)))
            ElseIf Len(label) = 0 Then
                ' IXD maps the active-X position to its entry in df for the label.
                label = Trim(CStr(RPT.Beta(i))) & StringTable.GetString(193246) & SSi.Model.df(RPT.IXD(i)).Label
            Else
                ' The extra string is added only for non-negative coefficients.
                If RPT.Beta(i) >= 0 Then
                    label &= StringTable.GetString(959485)
                End If
                label = label & StringTable.GetString(50054) & Trim(CStr(RPT.Beta(i))) & StringTable.GetString(193246) & SSi.Model.df(RPT.IXD(i)).Label
            End If
        Next i

        ' This width is fixed and does not depend on the number of Xs.
        ReportSettings.PageLayout.OutputWidth = 9
        Report.TitleRuler = Rulers(4)
        ReportPrinter.WriteTitleBlock(Report)
        ReportPrinter.ApplyTabStops(Rulers(1), Report)
        ReportPrinter.ApplyFormatting(Report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1071731), 0, Report)
        ReportPrinter.WriteBlankLine(Report)
        ReportPrinter.ApplyFormatting(Report, 0, 0)
        ReportPrinter.WriteCells(SSi.Model.VLab(SSi.YPos) & StringTable.GetString(512827), 0, Report)
        ' The finished equation is wrapped between two table strings before it is written.
        label = StringTable.GetString(959490) & label & StringTable.GetString(561758)
        ReportPrinter.WriteCells(label, 0, Report)
        ReportPrinter.WriteBlankLine(Report)
        ReportPrinter.WriteCells(StringTable.GetString(959501), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959542), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959754), 0, Report)
        ReportPrinter.WriteCells(StringTable.GetString(959952), 0, Report)

'       end of table
        ReportPrinter.WriteSectionBreaks(Report)
        label = ""
End Sub

End Class
End Namespace
