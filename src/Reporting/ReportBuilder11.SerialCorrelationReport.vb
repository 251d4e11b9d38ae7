' Writes the serial-correlation section of a regression report. It adds a note and a section
' entry, then a table of serial correlations for lags 1 to 24 with a 2/sqrt(n) reference value,
' then a Durbin-Watson block whose positive and negative probabilities are judged against
' AlphaAssumptions. Every write goes through ReportPrinter calls that share the _header object, so
' formatting and tab stops set by one call carry into the rows that follow. Each table gets its
' own ruler, built from a width array and a format array. The Durbin-Watson block is replaced by a
' short note when N exceeds ReportSettings.DWMaxN.
Namespace Reporting
    Partial Friend NotInheritable Class ReportBuilder11

        ''' <summary>
        ''' The fields _rowIndex, _residualText and StatusText are reused as scratch state, so
        ''' afterwards they hold the last row index and the last status written.
        ''' </summary>
        Private Sub WriteSerialCorrelation()
            Dim titleFormats(), tableFormats() As Integer
            Dim titleWidths(), tableWidths() As Double
            Dim digits As Integer
            Dim firstRuler, secondRuler As ReportTypes.RulerType

            With _panel
                NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1164530))
            End With

            ReportPrinter.AddSectionEntry(154, 129, _sectionIndex, _sections)

            ReportSettings.PageLayout.OutputWidth = 24

            _header.FirstSectionTitle = 1
            ' Element 0 is a placeholder, and the following entries alternate FmtV(0) and FmtV(2)
            ' to match the lag and correlation cells written in each row below.
            titleFormats = New Integer() {0, _regressionResult.FmtV(0), _regressionResult.FmtV(2), _regressionResult.FmtV(0),
                                          _regressionResult.FmtV(2), _regressionResult.FmtV(0), _regressionResult.FmtV(2),
                                          _regressionResult.FmtV(0), _regressionResult.FmtV(0)}

            titleWidths = New Double() {0.0, 0.5, 1.4, 0.8, 1.0, 0.8, 1.0, 0.8, 1.0}
            ReportPrinter.BuildRulerFromSpacing(firstRuler, _zeroIndex, titleWidths, titleFormats)

            _header.TitleRuler = _rulers(2)
            ReportPrinter.WriteTitleBlock(_header)

            ReportPrinter.ApplyFormatting(_header, 1, 1)
            ReportPrinter.WriteSectionTitle(StringTable.GetString(1164581), 0, _header)
            ReportPrinter.ApplyTabStops(firstRuler, _header)

            '       Print headings.
            ReportPrinter.WriteRow("", 0, StringTable.GetString(953777), 0, "", 0, StringTable.GetString(953777), 0,
                                 "", 0, StringTable.GetString(953777), 0, _header)
            ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0,
                                 StringTable.GetString(823072), 0, StringTable.GetString(201047), 0,
                                 StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)

            ' Each of the 8 rows prints three lag/correlation pairs, stepping by 8, so the table
            ' covers SerialCorr(1) through SerialCorr(24); row 3, for example, prints lags 3, 11
            ' and 19 with their values.
            For _rowIndex = 1 To 8
                ReportPrinter.WriteRow(_rowIndex, _zeroIndex,
                        ValueFormatter.FormatValue(_regressionResult.Mat.SerialCorr(_rowIndex), _regressionResult.Fmt(2)), _zeroIndex,
                        _rowIndex + 8, _zeroIndex,
                        ValueFormatter.FormatValue(_regressionResult.Mat.SerialCorr(_rowIndex + 8), _regressionResult.Fmt(2)), _zeroIndex,
                        _rowIndex + 16, _zeroIndex,
                        ValueFormatter.FormatValue(_regressionResult.Mat.SerialCorr(_rowIndex + 16), _regressionResult.Fmt(2)), _zeroIndex,
                        _header)
            Next _rowIndex

            _residualText = ReportSettings.MissingText
            ' With no non-missing residuals the reference keeps the missing-text marker, which
            ' also keeps the division off a zero square root; with 100 residuals it is 2/10 = 0.2,
            ' formatted with Fmt(2) like the correlations.
            If _regressionResult.NumNoMissResid > 0 Then
                _residualText = ValueFormatter.FormatValue(2 / Math.Sqrt(_regressionResult.NumNoMissResid), _regressionResult.Fmt(2))
            End If
            ReportPrinter.WriteBlankLine(_header)
            ' A blank line separates the reference value from the table, and the value is joined
            ' to its label in a single cell.
            ReportPrinter.WriteCells(StringTable.GetString(1164644) & _residualText, 0, _header)
            ReportPrinter.WriteSectionBreaks(_header)

            ReportPrinter.ApplyFormatting(_header, 1, 1)
            _header.FirstSectionTitle = 1
            ReportPrinter.WriteSectionTitle(StringTable.GetString(953790), 0, _header)
            ReportPrinter.WriteBlankLine(_header)

            ' The configured limit is copied onto the result before the size check, so it is set
            ' even when the table is skipped.
            _regressionResult.DW.MaxN = ReportSettings.DWMaxN
            ' When N exceeds the limit, three lines naming the limit and N are printed, and the
            ' method returns before ComputeDurbinWatson, so no statistic or probabilities appear.
            If _regressionResult.DW.MaxN < _regressionResult.N Then
                ReportPrinter.ApplyFormatting(_header, 0, 0)
                ReportPrinter.WriteCells(StringTable.GetString(953873) & ReportSettings.DWMaxN &
                        StringTable.GetString(953978), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(954005), 0, _header)
                ReportPrinter.WriteCells(StringTable.GetString(954163) & _regressionResult.N, 0, _header)
                ReportPrinter.WriteBlankLine(_header)
                Return
            End If

            ModelInitializer.ComputeDurbinWatson(0, _regressionResult)

            ' digits becomes the larger of FmtV(8) and FmtV(12), or 0 if either is 0; for 4 and 3
            ' it is 4, for 4 and 0 it is 0, and it becomes the index-2 format of the second ruler.
            digits = _regressionResult.FmtV(12)
            If _regressionResult.FmtV(8) = 0 Then
                digits = 0
            ElseIf _regressionResult.FmtV(12) = 0 Then
                digits = 0
            Else
                digits = _regressionResult.FmtV(12)
                If _regressionResult.FmtV(8) > _regressionResult.FmtV(12) Then digits = _regressionResult.FmtV(8)
            End If

            tableFormats = New Integer() {0, _regressionResult.FmtV(0), digits, _regressionResult.FmtV(0),
                                          _regressionResult.FmtV(0), _regressionResult.FmtV(0), _regressionResult.FmtV(0),
                                          _regressionResult.FmtV(0), _regressionResult.FmtV(0)}

            tableWidths = New Double() {0.0, 0.5, 3.5, 0.9, 1.0, 0.7, 1.0, 0.7, 1.0}
            ReportPrinter.BuildRulerFromSpacing(secondRuler, _zeroIndex, tableWidths, tableFormats)
            ReportPrinter.ApplyTabStops(secondRuler, _header)

            '       Print headings.
            ReportPrinter.WriteCells("", 0, StringTable.GetString(804804), 0, StringTable.GetString(800326), 0, _header)
            ReportPrinter.WriteCells("", 0, StringTable.GetString(899391), 0, StringTable.GetString(1164498), 0, _header)
            ' The third heading cell joins AlphaAssumptionsStr to a string-table suffix, so the
            ' shown level follows the same setting used in the comparisons below.
            ReportPrinter.WriteCells(StringTable.GetString(796405), 0, StringTable.GetString(1164806), 0,
                                     _regressionResult.AlphaAssumptionsStr & StringTable.GetString(898819), 0, _header)
            ReportPrinter.ApplyFormatting(_header, 0, 0)

            ' The statistic is formatted with Fmt(12), while both probabilities use Fmt(8), the
            ' two settings that were combined into digits.
            ReportPrinter.WriteCells(StringTable.GetString(864021), 0,
                    ValueFormatter.FormatValue(_regressionResult.DW.DW, _regressionResult.Fmt(12)), _zeroIndex, _header)

            ' A negative probability leaves the status cell blank; otherwise a value below
            ' AlphaAssumptions picks one status string, and a value equal to or above it picks the
            ' other.
            If _regressionResult.DW.PosProb < 0 Then
                StatusText = ""
            ElseIf _regressionResult.DW.PosProb < _regressionResult.AlphaAssumptions Then
                StatusText = StringTable.GetString(199614)
            Else
                StatusText = StringTable.GetString(199621)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(954332), 0,
                    ValueFormatter.FormatValue(_regressionResult.DW.PosProb, _regressionResult.Fmt(8)), _zeroIndex,
                    StatusText, 0, _header)

            ' Same rule for the negative side, compared against the same AlphaAssumptions level.
            If _regressionResult.DW.NegProb < 0 Then
                StatusText = ""
            ElseIf _regressionResult.DW.NegProb < _regressionResult.AlphaAssumptions Then
                StatusText = StringTable.GetString(199614)
            Else
                StatusText = StringTable.GetString(199621)
            End If
            ReportPrinter.WriteCells(StringTable.GetString(954413), 0,
                    ValueFormatter.FormatValue(_regressionResult.DW.NegProb, _regressionResult.Fmt(8)), _zeroIndex,
                    StatusText, 0, _header)
            ' The early-return path writes its own trailing blank line, so both exits end the
            ' section the same way.
            ReportPrinter.WriteBlankLine(_header)
        End Sub

    End Class
End Namespace
