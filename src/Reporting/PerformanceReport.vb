Namespace Reporting
''' <summary>
''' Procedure 42: the spectral analysis of a series (cell 1; base-10 logs with cell 2, missing
''' values filled as the list of cell 30 chooses), after the differences of cells 5 and 6 (the
''' second at the season length of cell 7) and with its line on time (cell 4) or its mean (cell 3)
''' removed: the periodogram I(f) = |sum of x(t) exp(-2 pi i f t)|^2 / n at the Fourier frequencies
''' j / n up to 1/2, or at the count of cell 8 of equally spaced frequencies up to 1/2, and the
''' spectrum estimate, its mean over the span of cell 9 of neighbouring frequencies (Daniell's
''' window; fewer at the ends). Report cell 13: the table of frequencies, periods, periodogram and
''' spectrum; plots of the series (cell 12, settings cell 24), the periodogram (cell 14) and the
''' spectrum (cell 15, settings cell 28). Cells 16 (names) and 17 (precision) as in the ARIMA panel.
''' </summary>
Friend NotInheritable Class PerformanceReport

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim name As String = Nothing
        Dim x() As Double = Nothing
        Dim plots() As String = Nothing
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        Dim rows As Integer = SeriesSteps.ReadPanelSeries(cells, 16, name, x)
        If rows < 0 Then Exit Sub
        Dim useLog As Boolean = CInt(cells(2).Values(0)) = 1
        Dim precision As Integer = CInt(cells(17).Values(0))
        Dim data() As Double = CType(x.Clone(), Double())
        Dim n As Integer = SeriesSteps.Adjust(x, rows, CInt(cells(3).Values(0)) = 1, CInt(cells(4).Values(0)) = 1, CInt(cells(5).Values(0)), CInt(cells(6).Values(0)), CInt(MathHelper.ReadDouble(CStr(cells(7).Values(0)))))
        If SeriesSteps.TooShort(n) Then Exit Sub
        Dim frequencies As Integer = CInt(MathHelper.ReadDouble(CStr(cells(8).Values(0))))
        Dim spacing As Double = 0.5 / frequencies
        If frequencies < 1 Then
            frequencies = n \ 2
            spacing = 1.0 / n
        End If
        Dim span As Integer = Math.Max(1, CInt(MathHelper.ReadDouble(CStr(cells(9).Values(0)))))
        Dim frequency(frequencies), periods(frequencies), periodogram(frequencies), spectrum(frequencies) As Double
        For j As Integer = 1 To frequencies
            frequency(j) = j * spacing
            periods(j) = 1 / frequency(j)
            Dim re As Double = 0, im As Double = 0
            For t As Integer = 1 To n
                re += x(t) * Math.Cos(2 * Math.PI * frequency(j) * t)
                im += x(t) * Math.Sin(2 * Math.PI * frequency(j) * t)
            Next t
            periodogram(j) = (re * re + im * im) / n
        Next j
        For j As Integer = 1 To frequencies
            Dim first As Integer = Math.Max(1, j - (span - 1) \ 2)
            Dim last As Integer = Math.Min(frequencies, j + span \ 2)
            For k As Integer = first To last
                spectrum(j) += periodogram(k) / (last - first + 1)
            Next k
        Next j

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        ProcedureSteps.WriteTitle(Labels(1), name, "", HeData, Rulers)
        ProcedureSteps.WriteHeading(New Object() {"Rows", "N", "Span"}, HeData)
        ProcedureSteps.WriteCells(New Object() {rows, n, span}, HeData)
        ReportPrinter.WriteBlankLine(HeData)
        If CInt(cells(13).Values(0)) <> 0 Then
            ProcedureSteps.WriteHeading(New Object() {"Frequency", "Period", "Periodogram", "Spectrum"}, HeData)
            For j As Integer = 1 To frequencies
                ProcedureSteps.WriteCells(New Object() {SeriesSteps.Shown(frequency(j), precision), SeriesSteps.Shown(periods(j), precision),
                    SeriesSteps.Shown(periodogram(j), precision), SeriesSteps.Shown(spectrum(j), precision)}, HeData)
            Next j
            ReportPrinter.WriteBlankLine(HeData)
        End If

        Dim plotCount As Integer = 0
        If CInt(cells(12).Values(0)) <> 0 Then
            For t As Integer = 1 To rows
                If useLog Then data(t) = 10 ^ data(t)
            Next t
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, SeriesSteps.TimeIndex(rows, 0, 0, 0), data, 1, rows)}, name, "Time", name, 24, cells, panel, plotCount, plots)
        End If
        If CInt(cells(14).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, frequency, periodogram, 1, frequencies)}, "Periodogram of " & name, "Frequency", "Periodogram", 28, cells, panel, plotCount, plots)
        End If
        If CInt(cells(15).Values(0)) <> 0 Then
            SeriesSteps.AddPlot({SeriesSteps.PlotLine(name, frequency, spectrum, 1, frequencies)}, "Spectrum of " & name, "Frequency", "Spectrum", 28, cells, panel, plotCount, plots)
        End If
        SeriesSteps.WritePlots(plotCount, plots, "Plots", HeData, Rulers)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
