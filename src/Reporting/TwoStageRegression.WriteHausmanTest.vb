' Prints a table that sets each regressor's two-stage coefficient and standard error beside its
' OLS counterpart, using _model.Beta, _model.VC, _model.BetaOLS and _model.VCOLS. For qualifying
' rows it adds a z statistic and a two-sided normal p-value for the coefficient difference. The
' column headers are reprinted whenever a page fills, counted through _linesOnPage. After the last
' regressor it prints a summary footer with _model.HausmanX2, _model.Ken and _model.HausmanPr,
' then the shared footer notes.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression


#Region " Fields "
    Private _printDecimals As Integer
    Private _report As ReportTypes.HeType
    ''' <summary>
    ''' Counts the rows printed since the last header; whenever it is zero, the loop reprints the
    ''' headers before the next row.
    ''' </summary>
    Private _linesOnPage As Integer
    Private _betaText As String
    ''' <summary>
    ''' Cells 1 to 8 of the current row; index 0 is never filled or printed.
    ''' </summary>
    Private _rowValues As Object()
    Private _rulerPosition As Integer
    Private _showDetails As Integer
    Private _model As SectionVariable.TSLSType
#End Region

    Private Sub WriteHausmanTest()

        ' The width grows with the regressor count, so Kx = 3 gives 10, or 12 when details are
        ' shown.
        ReportSettings.PageLayout.OutputWidth = 7 + _model.Kx
        If _showDetails <> 0 Then ReportSettings.PageLayout.OutputWidth += 2
        _linesOnPage = 0
        Dim nsh As Double()
        ' d is passed to ApplyRulerPreset and later supplies the column tab stops for the header
        ' and data rows.
        Dim d As ReportTypes.RulerType
        ReportPrinter.AddSectionEntry(146, 3, _rulerPosition, _sectionLists)
        _betaText = ""
        _report.FirstSectionTitle = 1
        ' When Kx is zero the loop never runs, so no headers, rows or footer are written.
        For jh As Integer = 1 To _model.Kx
            ' This is true on the first row and again after each page break, so every page starts
            ' with the title and four header lines.
            If _linesOnPage = 0 Then
                'set ruler for all the title and column names
                nsh = New Double() {0, 0.5, 0.45, 1.7, 1, 1, 1, 1, 0.8}
                ReportPrinter.ApplyRulerPreset(2, nsh, d)
                _report.TitleRuler = _rulers(1)
                ReportPrinter.WriteTitleBlock(_report)
                ProgressReporter.DoEvents()
                ReportPrinter.ApplyTabStops(_rulers(1), _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                ReportPrinter.WriteSectionTitle(StringTable.GetString(1334955), 0, _report)
                ReportPrinter.WriteBlankLine(_report)
                ReportPrinter.ApplyTabStops(d, _report)
                ReportPrinter.ApplyFormatting(_report, 1, 1)
                'title
                ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(913449), 0, StringTable.GetString(1335087), 0, StringTable.GetString(1335110), 0, StringTable.GetString(1335133), 0, StringTable.GetString(1335154), 0, StringTable.GetString(50054), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(913449), 0, StringTable.GetString(951361), 0, StringTable.GetString(951361), 0, StringTable.GetString(914646), 0, StringTable.GetString(128886), 0, StringTable.GetString(1335171), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(893770), 0, StringTable.GetString(913449), 0, StringTable.GetString(821983), 0, StringTable.GetString(821983), 0, StringTable.GetString(1000886), 0, StringTable.GetString(951429), 0, StringTable.GetString(808044), 0, StringTable.GetString(894855), 0, _report)
                ReportPrinter.WriteRow(StringTable.GetString(487539), 0, StringTable.GetString(340341), 0, StringTable.GetString(1335192), 0, StringTable.GetString(1335215), 0, StringTable.GetString(1335238), 0, StringTable.GetString(1335259), 0, StringTable.GetString(1335278), 0, StringTable.GetString(1334940), 0, _report)
                ReportPrinter.ApplyFormatting(_report, 0, 0)
            End If
            _linesOnPage += 1
            ' A fresh array is made for each row, so cells 5 to 8 stay unset when their conditions
            ' fail rather than showing the previous row's values.
            _rowValues = New Object(8) {}
            ' TypeStr and Collab are indexed one higher than Beta and VC for the same regressor,
            ' and the type text must have at least three characters.
            _rowValues(1) = _model.TypeStr(jh + 1).Substring(0, 3)
            _rowValues(2) = _model.Collab(jh + 1)
            _rowValues(3) = ValueFormatter.FormatValue(_model.Beta(jh), _formatStrings(3))
            _rowValues(4) = ValueFormatter.FormatValue(_model.BetaOLS(jh), _formatStrings(3))
            If _model.VC(jh, jh) >= 0 Then
                ' The standard error is the square root of the variance diagonal, and it is only
                ' printed when that variance is non-negative.
                Dim mb = Sqrt(Abs(_model.VC(jh, jh)))
                _rowValues(5) = ValueFormatter.FormatValue(mb, _formatStrings(4))
            End If
            If _model.VCOLS(jh, jh) >= 0 Then
                Dim mb = Sqrt(Abs(_model.VCOLS(jh, jh)))
                _rowValues(6) = ValueFormatter.FormatValue(mb, _formatStrings(4))
            End If

            ' Only regressors of this type get a test statistic; for the rest, cells 7 and 8 are
            ' left blank.
            If _model.TypeStr(jh + 1) = StringTable.GetString(1333890) Then
                If _model.VC(jh, jh) > 0 And _model.VCOLS(jh, jh) > 0 Then
                    Dim ssd = Abs(_model.VC(jh, jh) - _model.VCOLS(jh, jh))
                    Dim ssd0 As Double = Sqrt(ssd)
                    If ssd0 > 0 Then
                        Dim db = _model.Beta(jh) - _model.BetaOLS(jh)
                        ' For example, Beta 0.8, BetaOLS 0.5, VC 0.05 and VCOLS 0.01 give ssd0 =
                        ' 0.2 and z = 1.5.
                        Dim ml = db / ssd0
                        _rowValues(7) = ValueFormatter.FormatValue(ml, _formatStrings(5))
                        Dim g As Double = 2, h As Double = 1, ib = Abs(ml)
                        ' This is a two-sided p-value, 2·(1 − Φ(|z|)); for z = 1.5 that is about
                        ' 2·(1 − 0.9332) ≈ 0.134.
                        Dim pr As Double = g * (h - NormalDistribution.NormalCdf(ib))
                        _rowValues(8) = ValueFormatter.FormatValue(pr, _formatStrings(6))
                    End If
                End If
            End If

            ReportPrinter.WriteRow(_rowValues(1), _printDecimals, _rowValues(2), _printDecimals, _rowValues(3), _printDecimals, _rowValues(4), _printDecimals, _rowValues(5), _printDecimals, _rowValues(6), _printDecimals, _rowValues(7), _printDecimals, _rowValues(8), _printDecimals, _report)
            ' Hitting the page limit resets the counter so the headers repeat; with PageLimit 40
            ' and Kx 50, headers print before rows 1 and 41.
            If _linesOnPage = ReportSettings.PageLayout.PageLimit Or jh = _model.Kx Then
                _linesOnPage = 0
                ' The footer is written once, after the final regressor's row, whether or not that
                ' row also ends a page.
                If jh = _model.Kx Then
                    'footer
                    ReportPrinter.WriteBlankLine(_report)
                    ReportPrinter.WriteBlankLine(_report)
                    ReportPrinter.ApplyFormatting(_report, 1, 1)
                    ReportPrinter.WriteCells(StringTable.GetString(1335297), 0, _report)
                    ReportPrinter.ApplyFormatting(_report, 0, 0)
                    Dim t As String = StringTable.GetString(1335368)
                    ReportPrinter.WriteCells(t, 0, ValueFormatter.FormatValue(_model.HausmanX2, _formatStrings(5)), 0, _report)
                    ReportPrinter.WriteCells(StringTable.GetString(1335385), 0, _model.Ken, 0, _report)
                    Dim str As String = StringTable.GetString(1334940)
                    ReportPrinter.WriteCells(str, 0, ValueFormatter.FormatValue(_model.HausmanPr, _formatStrings(6)), 0, _report)
                    ReportPrinter.WriteBlankLine(_report)
                    WriteFooterNotes()
                    ReportPrinter.WriteBlankLine(_report)
                End If
            End If
        Next jh

    End Sub

End Class
End Namespace
