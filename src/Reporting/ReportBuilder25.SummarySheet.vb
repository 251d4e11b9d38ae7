' Writes three sections of a report through the shared ReportPrinter, all drawing on the same
' _cell output state, the _rulers tab-stop set and the ReportSettings.PageLayout page counter.
' WriteSummarySheet prints one block of settings, counts and the seed. WriteDetailRows and
' WriteSteppedRows print tables. Each reprints its title block and column headers whenever
' _sectionOpen is zero, which happens at the start and again after CurrentPage reaches PageLimit,
' at which point they reset CurrentPage to 1. Both table loops count with the class field
' _fillIndex, so its last value remains after they return.
Imports Reporting
Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder25

#Region " WriteSummarySheet "

    Private Sub WriteSummarySheet()

        ' One extra blank line comes before the block only when TimeMode is 1 and the page counter
        ' is already past 5.
        If _settings.TimeMode = 1 And ReportSettings.PageLayout.CurrentPage > 5 Then
            Call ReportPrinter.WriteBlankLine(_cell)
        End If

        ' The summary block uses width 14. The table sections set 20 before their own headers.
        ReportSettings.PageLayout.OutputWidth = 14
        _cell.TitleRuler = _rulers(1)

        Call ReportPrinter.WriteTitleBlock(_cell)
        Call ReportPrinter.ApplyTabStops(_rulers(1), _cell)
        ' Headings are written between ApplyFormatting(_cell, 1, 1) and ApplyFormatting(_cell, 0,
        ' 0), so the body rows below are written in the second setting.
        Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
        _cell.FirstSectionTitle = 1
        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(676010), 0, _cell)
        Call ReportPrinter.ApplyTabStops(_rulers(3), _cell)
        Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
        Call ReportPrinter.WriteBlankLine(_cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(485590), 0, StringTable.GetString(340963), 0, _cell)
        Call ReportPrinter.ApplyFormatting(_cell, 0, 0)

        Call ReportPrinter.WriteCells(StringTable.GetString(755495), 0, ReportSettings.Columns(_selectedSection) & StringTable.GetString(567839) & _settings.GroupList, 0, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1078469), 0, _settings.CriterionLabel & StringTable.GetString(49370) & _settings.CriterionShort & StringTable.GetString(36888), 0, _cell)

        ' Numeric value cells take _showTotals as their second argument, where text-only cells
        ' pass 0.
        Call ReportPrinter.WriteCells(StringTable.GetString(1078504) & _settings.CriterionShort, 0, ValueFormatter.FormatValue(_settings.SelectedValue, _formatFixed), _showTotals, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1080348), 0, _settings.StandardDeviation, _showTotals, _cell)


        ' These three extra lines appear only for a standard deviation of zero or below.
        If _settings.StandardDeviation <= 0.0 Then
            Call ReportPrinter.WriteCells(StringTable.GetString(1078588), 0, _cell)
            Call ReportPrinter.WriteCells(StringTable.GetString(1078701), 0, _cell)
            Call ReportPrinter.WriteCells(StringTable.GetString(1078845), 0, _cell)
        End If

        Call ReportPrinter.WriteCells(StringTable.GetString(681039), 0, Math.Abs(_randomSeed), 0, _cell)
        Call ReportPrinter.WriteBlankLine(_cell)

        ' Shows the sum count next to that count minus one. For example, a SumCount of 10 prints
        ' 10 and 9.
        Call ReportPrinter.WriteCells(StringTable.GetString(1080411), 0, _settings.SumCount & StringTable.GetString(1080456) & _settings.SumCount - 1 & StringTable.GetString(1080515), 0, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1079042), 0, _settings.RowCount, 0, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1080564), 0, _settings.TermCount, 0, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1080613), 0, _settings.FactorCount, 0, _cell)
        Call ReportPrinter.WriteCells(StringTable.GetString(1080676), 0, _settings.ValueCount, 0, _cell)
        Call ReportPrinter.WriteBlankLine(_cell)

        Call ReportPrinter.WriteBlankLine(_cell)

    End Sub

#End Region

#Region " WriteDetailRows "

    ''' <summary>
    ''' Writes one row per index from 0 through FactorCount inclusive. A FactorCount of 3 gives rows
    ''' 0, 1, 2 and 3, so _factorValues and _labels must hold at least FactorCount + 1 entries.
    ''' </summary>
    Private Sub WriteDetailRows()

        _sectionOpen = 0
        _cell.FirstSectionTitle = 1


        For _fillIndex = 0 To _settings.FactorCount
            If _sectionOpen = 0 Then
                ReportSettings.PageLayout.OutputWidth = 20

                Call ProgressReporter.DoEvents()
                _cell.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_cell)
                Call ReportPrinter.ApplyTabStops(_rulers(1), _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1078109), 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)
                Call ReportPrinter.WriteCells(StringTable.GetString(1080741), 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
                Call ReportPrinter.WriteBlankLine(_cell)
                Call ReportPrinter.ApplyTabStops(_rulers(4), _cell)
                Call ReportPrinter.WriteCells(StringTable.GetString(808574), 0, StringTable.GetString(799926), 0, _cell)
                Call ReportPrinter.WriteCells(StringTable.GetString(131302), 0, StringTable.GetString(1078186), 0, StringTable.GetString(1078215), 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)
                _sectionOpen = 1
            End If
            Call ReportPrinter.WriteCells(_fillIndex, 0, _factorValues(_fillIndex), _showTotals, _labels(_fillIndex), 0, _cell)
            ' Checked after each row. Once the page counter reaches PageLimit it restarts at 1,
            ' and the header is repeated before the next row, if there is one.
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 1
                _sectionOpen = 0
            End If
        Next _fillIndex

        ' The comment text is printed once under the table. It is then cleared, so a later call
        ' does not print it again.
        Call ReportPrinter.WriteCells(_commentText, 0, _cell)
        Call ReportPrinter.WriteBlankLine(_cell)
        Call ReportPrinter.WriteBlankLine(_cell)

        _commentText = ""

    End Sub


    ''' <summary>
    ''' Prints a sample of _values whose step grows with the index. Starting from -1 with a step of
    ''' 1, it prints indices 0 to 5, then 10 to 50 by 5, 60 to 100 by 10, 120 to 200 by 20, and then
    ''' every 50.
    ''' </summary>
    Private Sub WriteSteppedRows()

        _sectionOpen = 0
        _startRow = 1
        _fillIndex = -1
        _cell.FirstSectionTitle = 1

        Do

            _fillIndex += _startRow

            ' Clamps an overshooting step so that the final row is exactly ValueCount. For
            ' example, with ValueCount 57 the step from 50 lands on 57 and the loop ends. With
            ' ValueCount 0, only row 0 is printed.
            If _fillIndex > _settings.ValueCount Then _fillIndex = _settings.ValueCount

            If _sectionOpen = 0 Then

                ReportSettings.PageLayout.OutputWidth = 20

                Call ProgressReporter.DoEvents()
                _cell.TitleRuler = _rulers(1)
                Call ReportPrinter.WriteTitleBlock(_cell)
                Call ReportPrinter.ApplyTabStops(_rulers(1), _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
                Call ReportPrinter.WriteSectionTitle(StringTable.GetString(1077991), 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)
                Call ReportPrinter.WriteCells(StringTable.GetString(1080824) & _settings.CriterionTitle & StringTable.GetString(49370) & _settings.CriterionShort & StringTable.GetString(36888), 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 1, 1)
                Call ReportPrinter.WriteBlankLine(_cell)
                Call ReportPrinter.ApplyTabStops(_rulers(4), _cell)
                Call ReportPrinter.WriteCells(StringTable.GetString(808574), 0, StringTable.GetString(928048), 0, _cell)
                Call ReportPrinter.WriteCells(StringTable.GetString(131302), 0, _settings.CriterionShort, 0, _cell)
                Call ReportPrinter.ApplyFormatting(_cell, 0, 0)
                _sectionOpen = 1
            End If

            Call ReportPrinter.WriteCells(_fillIndex, 0, _values(_fillIndex), _showTotals, _cell)

            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
                ReportSettings.PageLayout.CurrentPage = 1
                _sectionOpen = 0
            End If

            ' The thresholds are checked in ascending order, so the highest one reached sets the
            ' step used for the next row.
            If _fillIndex >= 5 Then _startRow = 5
            If _fillIndex >= 50 Then _startRow = 10
            If _fillIndex >= 100 Then _startRow = 20
            If _fillIndex >= 200 Then _startRow = 50

        Loop While _fillIndex < _settings.ValueCount

        Call ReportPrinter.WriteBlankLine(_cell)
        Call ReportPrinter.WriteBlankLine(_cell)


    End Sub

#End Region

End Class

End Namespace
