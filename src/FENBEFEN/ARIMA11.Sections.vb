Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11

    ''' <summary>The rulers the report's tables use.</summary>
    Private Sub ConfigureRulers()
        ReportPrinter.SetStandardRulers(_rulers, 14)
    End Sub

    ''' <summary>
    ''' The regular and seasonal differences use up the first Differencing + SeasonalDifferencing *
    ''' SeasonalOrder observations (as DifferenceSeries shortens DataLength), so the listing of
    ''' forecasts starts after them.
    ''' </summary>
    Private Sub SetStartIndex()
        StartIndex = ObservationCount - DataLength + 1
    End Sub

    ''' <summary>
    ''' Lists each row from StartIndex to the last forecast: its time, the data, the forecast with
    ''' its limits, and the residual while the row is in the sample. The headings repeat after a
    ''' page break.
    ''' </summary>
    Private Sub WriteResultsTable()
        ReportSettings.PageLayout.OutputWidth = TotalLength - StartIndex + 5
        SectionOpened = 0
        ReportWriterRange.FirstSectionTitle = 1
        For Position = StartIndex To TotalLength
            If SectionOpened = 0 Then
                ReportWriterRange.TitleRuler = _rulers(6)
                ReportPrinter.WriteTitleBlock(ReportWriterRange)
                ReportPrinter.ApplyTabStops(_rulers(1), ReportWriterRange)
                ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
                ReportPrinter.WriteSectionTitle(ModelLabel2, 0, ReportWriterRange)
                ' Label 29 is the one title of the class's own block, beside the forecast plot's
                ' (30), that no other section takes.
                ReportPrinter.AddSectionEntry(124, 29, RulerWidth, SectionList)
                ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
                ReportPrinter.ApplyTabStops(_rulers(12), ReportWriterRange)
                ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
                ReportPrinter.WriteRow(_labels(17), 0, _labels(32), 0, _labels(50), 0, "Forecast", 0, _labels(52), 0, _labels(53), 0, _labels(51), 0, ReportWriterRange)
                ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)
                SectionOpened = 1
            End If
            CurrentForecast = Forecasts(Position)
            CurrentLower = LowerBoundSeries(Position)
            CurrentUpper = UpperBoundSeries(Position)
            ReDim RowValues(2)
            If Position <= SampleSize Then
                RowValues(1) = If(UseLogScale = 1, 10 ^ Series(Position), Series(Position))
                RowValues(2) = Residuals(Position)
            End If
            ReportPrinter.WriteRow(Position, 0, TimeIndex(Position), DefaultIndex, RowValues(1), DefaultIndex, CurrentForecast, DefaultIndex, CurrentLower, DefaultIndex, CurrentUpper, DefaultIndex, RowValues(2), DefaultIndex, ReportWriterRange)
            If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit And Position < TotalLength Then
                ReportSettings.PageLayout.PageBreakFlag = -1
                SectionOpened = 0
                ReportPrinter.InsertPageBreakIfNeeded(ReportWriterRange)
            End If
        Next Position
        ReportPrinter.WriteBlankLine(ReportWriterRange)
    End Sub

End Class
End Namespace
