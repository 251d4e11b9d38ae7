' Prints a comparison table of PRESS values against the matching ordinary fit values, plus an
' optional notes section. A title block and section title come first, then header rows, then three
' value rows. Each value row pairs one Press member of _regression with its counterpart from the
' ordinary fit. The Notes value decides both the page width and whether the extra section is
' appended.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic

Namespace Reporting

	Partial Friend NotInheritable Class RegressionReport4

        Private Sub PrintReport()
            If _regression.Notes = 0 Then
                ReportSettings.PageLayout.OutputWidth = 9
            Else
                ReportSettings.PageLayout.OutputWidth = 18
            End If

            _document.TitleRuler = _rulers(6)

            ReportPrinter.WriteTitleBlock(_document)
            ReportPrinter.ApplyTabStops(_rulers(1), _document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)

            _document.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(857377), 0, _document)

            ReportPrinter.WriteBlankLine(_document)

            ReportPrinter.AddSectionEntry(9, 9, _sectionCount, _sectionLists)

            ReportPrinter.ApplyTabStops(_rulers(4), _document)

            ReportPrinter.ApplyFormatting(_document, 1, 1)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(953401), 0, StringTable.GetString(953401), 0, _document)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(642769), 0, StringTable.GetString(823008), 0, _document)
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(13674), 0, StringTable.GetString(13674), 0, _document)
            ReportPrinter.ApplyFormatting(_document, 0, 0)
            ' Each value row prints a label, then the Press-side value, then its ordinary-fit
            ' counterpart. Both values share one format member and the same Dbl argument.
            ReportPrinter.WriteCells(StringTable.GetString(953410), 0, ValueFormatter.FormatValue(_regression.Press, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.SSE, _regression.FmtSS), _regression.Dbl, _document)
            ReportPrinter.WriteCells(StringTable.GetString(953459), 0, ValueFormatter.FormatValue(_regression.PressAbs, _regression.FmtSS), _regression.Dbl, ValueFormatter.FormatValue(_regression.ResidAbs, _regression.FmtSS), _regression.Dbl, _document)
            ReportPrinter.WriteCells(StringTable.GetString(647241), 0, ValueFormatter.FormatValue(_regression.PressR2, _regression.FmtR2), _regression.Dbl, ValueFormatter.FormatValue(_regression.R2, _regression.FmtR2), _regression.Dbl, _document)

            ReportPrinter.WriteBlankLine(_document)


            ' Section 13 is appended only when Notes equals 1.
            If _regression.Notes = 1 Then
                RegressionMethods.WriteReportSection(13, _document)
            End If
        End Sub

	End Class
End Namespace
