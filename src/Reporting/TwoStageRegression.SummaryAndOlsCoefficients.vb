' Writes two sections of a two-stage regression report through ReportPrinter, both sharing
' _report, _rulers, _formatStrings and the section bookkeeping with the rest of the partial class.
' BuildSummaryReport writes a note, a title block, a section title and a two-pair label/value
' table of model counts, intercept choice, root MSE and OLS R-squared, then closes with section
' breaks. WriteOlsCoefficients writes a title block, a two-line header, then one row per model
' variable with name, sample size, mean, standard deviation, minimum and maximum. Each table
' follows the same order: build and apply tab stops, set header formatting, write headers, switch
' formatting, write data.
Namespace Reporting
    Partial Friend NotInheritable Class TwoStageRegression

        Private Sub BuildSummaryReport()
            Dim S As String
            Dim ColumnRuler As ReportTypes.RulerType
            Dim Ruler As ReportTypes.RulerType

            ' The notes panel receives the same title text that heads the section below.
            Call NoteWriter.AppendText(_parentPanel.RichTextBox_Notes, StringTable.GetString(634084))
            ReportSettings.PageLayout.OutputWidth = 15
            Call ReportPrinter.AddSectionEntry(140, 140, _rulerPosition, _sectionLists)

            '   Title rows

            _report.FirstSectionTitle = 1
            ' Ruler is filled by this call and must be ready before TitleRuler takes it and
            ' WriteTitleBlock reads it.
            Call ReportPrinter.SetRulerSixTabStops(Ruler, 7, 0.5, 2.2, 2.8, 3.3, 3.5, 3.6, 6R, 0, 1, 1, 1, 1, 0, 0)
            _report.TitleRuler = Ruler
            Call ReportPrinter.WriteTitleBlock(_report)

            Call ReportPrinter.ApplyTabStops(_rulers(1), _report)
            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(634084), 0, _report)
            Call ReportPrinter.WriteBlankLine(_report)

            ' Stops at 0.5, 3, 4 and 6.25 lay out two label/value pairs per row, matching the four
            ' cells each WriteCells call below passes.
            Call ReportPrinter.SetRulerSixTabStops(ColumnRuler, 4, 0.5, 3R, 4R, 6.25, 0R, 0R, 0R, 0, 0, 0, 0, 0, 0, 0)
            Call ReportPrinter.ApplyTabStops(ColumnRuler, _report)

            ' The header repeats the same two captions for the left and right pairs.
            Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0 _
                , StringTable.GetString(340963), 0 _
                , StringTable.GetString(485590), 0 _
                , StringTable.GetString(340963), 0 _
                , _report)

            ' Headers use formatting (1, 1); data rows switch to (0, 0).
            Call ReportPrinter.ApplyFormatting(_report, 0, 0)
            Call ReportPrinter.WriteCells(StringTable.GetString(583595), 0 _
                , _model.Collab(1), 0 _
                , StringTable.GetString(1334371), 0 _
                , _model.NumRowsTotal, 0 _
                , _report)

            Call ReportPrinter.WriteCells(StringTable.GetString(1334412), 0 _
                , _model.NumXexVars, 0 _
                , StringTable.GetString(1334471), 0 _
                , _model.NumRowsAfterFilter, 0 _
                , _report)

            Call ReportPrinter.WriteCells(StringTable.GetString(1334504), 0 _
                , _model.NumVenVars, 0 _
                , StringTable.GetString(1334565), 0 _
                , _model.NumRowsNoMissing, 0 _
                , _report)

            ' The default text stands unless Intercept is exactly zero, so any nonzero value keeps
            ' the first string.
            S = StringTable.GetString(199614)
            If _model.Intercept = 0 Then
                S = StringTable.GetString(199621)
            End If

            Call ReportPrinter.WriteCells(StringTable.GetString(1334628), 0 _
                , _model.NumXivVars, 0 _
                , StringTable.GetString(1334689), 0 _
                , S, 0 _
                , _report)

            ' The last two rows fill only the left pair; empty strings leave the right cells
            ' blank. Root MSE uses _formatStrings(7) and R-squared uses _formatStrings(8).
            Call ReportPrinter.WriteCells(StringTable.GetString(1334744), 0 _
            , ValueFormatter.FormatValue(_model.RootMSE, _formatStrings(7)), 0 _
            , "", 0 _
            , "", 0 _
            , _report)

            Call ReportPrinter.WriteCells(StringTable.GetString(1334767), 0 _
            , ValueFormatter.FormatValue(_model.OlsRSquared, _formatStrings(8)), 0 _
            , "", 0 _
            , "", 0 _
            , _report)

            Call ReportPrinter.WriteSectionBreaks(_report)

        End Sub

        Private Sub WriteOlsCoefficients()
            'Fields 4 + NumVars 

            ReportSettings.PageLayout.OutputWidth = 4 + _model.NumVars

            '   Title rows
            _report.TitleRuler = _rulers(6)
            ' The title block uses the stored ruler _rulers(6) rather than one built here.
            Call ReportPrinter.WriteTitleBlock(_report)

            Call ReportPrinter.ApplyTabStops(_rulers(1), _report)

            Dim Widths As Double()
            Dim Ruler As ReportTypes.RulerType

            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            _report.FirstSectionTitle = 1
            Call ReportPrinter.WriteSectionTitle(StringTable.GetString(201097), 0, _report)

            Call ReportPrinter.AddSectionEntry(144, 6, _rulerPosition, _sectionLists)

            ' Nine widths feed preset 0, which fills Ruler for the header and data rows.
            Widths = New Double() {0R, 0.5, 1.7, 1.3, 1.3, 1.3, 1.3, 0.6, 0.4}
            Call ReportPrinter.ApplyRulerPreset(0, Widths, Ruler)
            Call ReportPrinter.ApplyTabStops(Ruler, _report)

            Call ReportPrinter.ApplyFormatting(_report, 1, 1)
            ' The first header line has four cells; the WriteRow below has six, one per data
            ' column.
            Call ReportPrinter.WriteCells(StringTable.GetString(913449), 0 _
            , StringTable.GetString(553478), 0 _
            , StringTable.GetString(893770), 0 _
            , StringTable.GetString(128886), 0 _
            , _report)

            Call ReportPrinter.WriteRow(StringTable.GetString(340341), 0 _
            , StringTable.GetString(623777), 0 _
            , StringTable.GetString(204463), 0 _
            , StringTable.GetString(811639), 0 _
            , StringTable.GetString(81888), 0 _
            , StringTable.GetString(81903), 0 _
            , _report)

            Call ReportPrinter.ApplyFormatting(_report, 0, 0)

            Dim C As Integer
            ' Variables are 1-based; with NumVars of zero only the headers are written.
            For C = 1 To _model.NumVars
                ' New Object(6) holds indexes 0 to 6; index 0 stays empty and 1 to 6 map to the
                ' six columns, rebuilt for every row.
                _rowValues = New Object(6) {}

                _rowValues(1) = _model.Collab(C)
                ' The same SampleSize is written on every row.
                _rowValues(2) = _model.SampleSize
                _rowValues(3) = ValueFormatter.FormatValue(_model.Mean(C), _formatStrings(1))
                _rowValues(4) = ValueFormatter.FormatValue(_model.StandardDeviations(C), _formatStrings(2))
                ' Minimum and maximum share _formatStrings(9), so both columns show the same
                ' precision.
                _rowValues(5) = ValueFormatter.FormatValue(_model.MinHold(C), _formatStrings(9))
                _rowValues(6) = ValueFormatter.FormatValue(_model.MaxHold(C), _formatStrings(9))

                Call ReportPrinter.WriteRow(_rowValues(1), _printDecimals _
                , _rowValues(2), _printDecimals _
                , _rowValues(3), _printDecimals _
                , _rowValues(4), _printDecimals _
                , _rowValues(5), _printDecimals _
                , _rowValues(6), _printDecimals _
                , _report)
            Next C

            ' Two blank lines separate this table before a page break is added if needed.
            Call ReportPrinter.WriteBlankLine(_report)
            Call ReportPrinter.WriteBlankLine(_report)

            Call ReportPrinter.InsertPageBreakIfNeeded(_report)

        End Sub

    End Class
End Namespace
