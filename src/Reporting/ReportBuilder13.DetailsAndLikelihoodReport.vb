' Three routines of the partial class write report sections through ReportPrinter onto the shared
' _sheet: a details table with one row per entry up to ReplicateIndex, a likelihood table with one
' row per entry up to Data.Window, and a text block showing the beta coefficients as one
' expression. The two tables paginate the same way: _linesOnPage is set to 0 to request a header,
' rises by one per row, and returns to 0 with a blank line when it reaches PageLimit or the last
' row. The class-level fields _rowValues, LeftMargin, UpperBound2, ColumnIndex and Title are
' reused across these routines rather than held locally.
Namespace Reporting

    Partial Friend NotInheritable Class ReportBuilder13

        ''' <summary>
        ''' Builds each row from DetectionTypes(ColumnIndex) and Data, and fills at most eight cells
        ''' per row.
        ''' </summary>
        Private Sub WriteDetails()
            'This routine generates a report that prints the details.
            Dim LTR As Integer
            Dim LTC As Integer

            'Write columns across
            ReportSettings.PageLayout.OutputWidth = 7 + ReplicateIndex 'Anticipates the maximum number of columns in the table
            ' Starting the counter at 0 makes the first pass of the loop write the title block and
            ' column headers.
            _linesOnPage = 0

            ' These values go to AddSectionEntry together with _sectionCount and Sections; the
            ' likelihood table passes 6 instead.
            LTR = 15
            LTC = 15

            ReportPrinter.AddSectionEntry(LTR, LTC, _sectionCount, Sections)

            _sheet.FirstSectionTitle = 1
            For ColumnIndex = 1 To ReplicateIndex

                ' True on the first row and again after each page break, so every page starts with
                ' titles and the two header rows.
                If _linesOnPage = 0 Then

                    'Determine which titles and ruler to use
                    _sheet.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865157), 0, _sheet)
                    ' Ruler 10 replaces ruler 1 for the table body; each header row and data row
                    ' supplies eight text and flag pairs to match it.
                    ReportPrinter.ApplyTabStops(_rulers(10), _sheet)

                    ReportPrinter.WriteRow("", 0, "", 0, StringTable.GetString(808561), 0, StringTable.GetString(808561), 0, StringTable.GetString(843027), 0, "", 0, StringTable.GetString(799489), 0, StringTable.GetString(799489), 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(803426), 0, StringTable.GetString(830424), 0, StringTable.GetString(951249), 0, StringTable.GetString(951260), 0, StringTable.GetString(843034), 0, StringTable.GetString(647241), 0, StringTable.GetString(830499), 0, StringTable.GetString(830514), 0, _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1
                ' ReDim without Preserve discards the previous row, so a cell that is not assigned
                ' below, such as cell 8, prints empty. Index 0 is not written to the page.
                ReDim _rowValues(8)
                If Not (ColumnIndex = 0) Then

                    _rowValues(1) = ColumnIndex
                    ' Action 1 selects one label and leaves the VarOut column blank. Any other
                    ' action gets the other label and a VarOut name.
                    If DetectionTypes(ColumnIndex).Action = 1 Then
                        _rowValues(2) = StringTable.GetString(521946)
                    Else
                        _rowValues(2) = StringTable.GetString(951267)
                    End If
                    _rowValues(3) = DetectionTypes(ColumnIndex).NumTerms
                    _rowValues(4) = DetectionTypes(ColumnIndex).MX
                    _rowValues(5) = ValueFormatter.FormatValue(DetectionTypes(ColumnIndex).LogLike, FormatStrings(6))
                    ' LeftMargin places LogLike on the scale from Variance (0) to Sigma (1). With
                    ' Variance -100, Sigma -60 and LogLike -70, it is 30/40 = 0.75. When Sigma is
                    ' not above Variance, the value is set to 0, which avoids a zero or negative
                    ' divisor.
                    If Data.Sigma > Data.Variance Then

                        LeftMargin = (DetectionTypes(ColumnIndex).LogLike - Data.Variance) / (Data.Sigma - Data.Variance)
                    Else

                        LeftMargin = 0
                    End If
                    _rowValues(6) = ValueFormatter.FormatValue(LeftMargin, FormatStrings(13))
                    _rowValues(7) = Data.ModelType.Terms(DetectionTypes(ColumnIndex).Varin).NameCase
                    If DetectionTypes(ColumnIndex).Action <> 1 Then _rowValues(8) = Data.ModelType.Terms(DetectionTypes(ColumnIndex).VarOut).NameCase
                End If

                ' OutputFlags is applied only to the numeric cells 3, 4 and 6. The text cells pass
                ' 0.
                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), 0, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), 0, _rowValues(6), OutputFlags, _rowValues(7), 0, _rowValues(8), 0, _sheet)

                'Check if this is the last line on the page.  If so, start a new one.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or ColumnIndex = ReplicateIndex Then

                    'If this template is the last on the page, jump to the new page.
                    _linesOnPage = 0
                    ' The counter is already back at 0, so the next row reprints the headers after
                    ' this separating blank line. The last row also ends with a blank line, even
                    ' if the page is not full.
                    ReportPrinter.WriteBlankLine(_sheet)
                End If

            Next ColumnIndex
        End Sub 'WriteDetails

        ''' <summary>
        ''' Uses the same paging scheme as WriteDetails, but reads its rows from SumTypes and sets
        ''' its width from _subModel.NumActiveXs.
        ''' </summary>
        Private Sub WriteLikelihoodReport()
            'This routine generates the summary section of the Poisson report.
            Dim LTR As Integer
            Dim LTC As Integer

            'Write columns across
            ReportSettings.PageLayout.OutputWidth = 7 + _subModel.NumActiveXs 'Anticipates the maximum number of columns in the table
            _linesOnPage = 0

            LTR = 6
            LTC = 6

            ReportPrinter.AddSectionEntry(LTR, LTC, _sectionCount, Sections)

            _sheet.FirstSectionTitle = 1
            For ColumnIndex = 1 To Data.Window

                If _linesOnPage = 0 Then

                    'Determine which titles and ruler to use
                    _sheet.TitleRuler = _rulers(1)
                    ReportPrinter.WriteTitleBlock(_sheet)
                    ProgressReporter.DoEvents()
                    ReportPrinter.ApplyTabStops(_rulers(1), _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 1, 1)
                    ReportPrinter.WriteSectionTitle(StringTable.GetString(865220), 0, _sheet)
                    ' Ruler 8 lays out the five-column table that the header rows and data rows
                    ' below fill.
                    ReportPrinter.ApplyTabStops(_rulers(8), _sheet)

                    ReportPrinter.WriteRow(StringTable.GetString(840588), 0, StringTable.GetString(843027), 0, "", 0, "", 0, "", 0, _sheet)
                    ReportPrinter.WriteRow(StringTable.GetString(951249), 0, StringTable.GetString(843034), 0, StringTable.GetString(647241), 0, StringTable.GetString(950567), 0, StringTable.GetString(1135969), 0, _sheet)

                    ReportPrinter.ApplyFormatting(_sheet, 0, 0)
                End If

                _linesOnPage = _linesOnPage + 1
                ReDim _rowValues(7)
                _rowValues(1) = ColumnIndex

                _rowValues(2) = ValueFormatter.FormatValue(SumTypes(ColumnIndex).LogLike, FormatStrings(6))
                ' Uses the same scaled position as WriteDetails, but divides by Sigma minus
                ' Variance directly, so the two must differ for a finite value.
                LeftMargin = (SumTypes(ColumnIndex).LogLike - Data.Variance) / (Data.Sigma - Data.Variance)
                ' This is twice the gap from the row's LogLike to Sigma. With Sigma -60 and
                ' LogLike -70 it is 20.
                UpperBound2 = 2.0 * (Data.Sigma - SumTypes(ColumnIndex).LogLike)
                _rowValues(3) = ValueFormatter.FormatValue(LeftMargin, FormatStrings(13))
                _rowValues(4) = ValueFormatter.FormatValue(UpperBound2, FormatStrings(6))
                ' Adds twice the row number. For row 3 with UpperBound2 20, the cell shows 26.
                _rowValues(5) = ValueFormatter.FormatValue(UpperBound2 + ColumnIndex + ColumnIndex, FormatStrings(6))

                ReportPrinter.WriteRow(_rowValues(1), 0, _rowValues(2), OutputFlags, _rowValues(3), OutputFlags, _rowValues(4), OutputFlags, _rowValues(5), OutputFlags, _sheet)

                'Check if this is the last line on the page.  If so, start a new one.
                If _linesOnPage = ReportSettings.PageLayout.PageLimit Or ColumnIndex = Data.Window Then

                    'If this template is the last on the page, jump to the new page.
                    _linesOnPage = 0
                    ReportPrinter.WriteBlankLine(_sheet)
                End If
            Next ColumnIndex
        End Sub 'WriteLikelihoodReport

        ''' <summary>
        ''' Concatenates one term per active X into Title, then prints Title inside a section
        ''' followed by four fixed text lines.
        ''' </summary>
        Private Sub BuildSummaryText()
            'This routine generates the text displaying the beta parameters.

            Title = ""

            For ColumnIndex = 1 To _subModel.NumActiveXs

                ' When the model has an intercept, the first coefficient is written bare with no
                ' label.
                If ColumnIndex = 1 And Data.ModelType.Intercept = 1 Then
                    Title = Trim(CStr(_subModel.Beta(ColumnIndex)))
                Else

                    ' An empty Title means this is the first written term, so no separator goes
                    ' before it.
                    If Len(Title) = 0 Then
                        ' IXD maps the active column position to the df entry whose Label names
                        ' the term.
                        Title = Trim(CStr(_subModel.Beta(ColumnIndex))) + StringTable.GetString(193246) + Data.ModelType.df(_subModel.IXD(ColumnIndex)).Label
                    Else

                        ' Nonnegative coefficients get an extra piece of text before the shared
                        ' separator. Negative ones show only the minus sign that CStr produces.
                        If _subModel.Beta(ColumnIndex) >= 0 Then Title = Title + StringTable.GetString(959485)
                        Title = Title + StringTable.GetString(50054) + Trim(CStr(_subModel.Beta(ColumnIndex))) + StringTable.GetString(193246) + Data.ModelType.df(_subModel.IXD(ColumnIndex)).Label
                    End If
                End If

            Next ColumnIndex

            'Write the Beta Values in the Columns
            ReportSettings.PageLayout.OutputWidth = 7

            ' The title block uses ruler 4, but tabs are then set from ruler 1 for the text lines.
            _sheet.TitleRuler = _rulers(4)
            ReportPrinter.WriteTitleBlock(_sheet)
            ReportPrinter.ApplyTabStops(_rulers(1), _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(865697), 0, _sheet)
            ReportPrinter.ApplyFormatting(_sheet, 0, 0)

            ' The finished expression is wrapped in fixed prefix and suffix text and written as a
            ' single cell.
            Title = StringTable.GetString(959490) + Title + StringTable.GetString(561758)
            ReportPrinter.WriteCells(Title, 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)

            ReportPrinter.WriteCells(StringTable.GetString(959501), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(959542), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(959754), 0, _sheet)
            ReportPrinter.WriteCells(StringTable.GetString(959952), 0, _sheet)
            ReportPrinter.WriteBlankLine(_sheet)

            ' Title is a shared field, so it is cleared to keep the expression from leaking into
            ' later output.
            Title = ""
        End Sub 'BuildSummaryText

    End Class 'ReportBuilder13

End Namespace
