' Turns filtered report records into a numeric series, fills or drops missing values, optionally
' takes common logs, and builds a time axis that runs on over the forecast horizon. It then takes
' autocorrelations of the residuals with running portmanteau totals, and prints the
' autocorrelations as a four-column table. The methods share state only through class fields.
' InitializeSeries sets SampleSize and Series. ComputeAutocorrelation reads Residuals and
' MeanResidual and fills RowCount and ResidualValues, which WriteForecastTable needs before it can
' print.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class ARIMA11
#Region " Class level variables and methods that are used to store variables and ouput sections "

    ''' <summary>
    ''' Walks records 1 to SampleSize and keeps those the filter allows, so SampleSize ends as the
    ''' count kept. Missing values, and non-positive ones under log scale, are marked with the
    ''' -1.7E+308 sentinel and then filled. Fewer than 5 kept points sets ErrorMessage and exits
    ''' early.
    ''' </summary>
    Private Sub InitializeSeries()

        'Declare arrays
        RawData = New Object(ReportSettings.SheetColumnCount) {}
        DataLength = 0
        Series = New Double(SampleSize) {}
        DataLength = 0
        ' Start at the opposite extremes so the first value widens both bounds.
        MinValue = 1.7E+308
        MaxValue = -1.7E+308

        ' Rows the filter leaves out are skipped, and DataLength counts the points kept.
        For SectionOneIndex = 1 To SampleSize
            If Not FilterEngine.IsRowAllowed(SectionOneIndex) Then Continue For

            Call CellWriter.ReadRecord(SectionOneIndex, 1, ModelValues, RawData, _isMissing)

            DataLength += 1
            ' The series is 1-based, and DataLength is both the count and the write slot, so a
            ' dropped point's slot is overwritten by the next one.
            Series(DataLength) = CDbl(RawData(VariableNumber))

            If _isMissing = 1 Then Series(DataLength) = -1.7E+308

            'Find largest and smallest values
            Call MathHelper.WidenRange(Series(DataLength), MinValue, MaxValue)

            If UseLogScale = 1 Then
                ' A log of zero or a negative value is undefined, so such points are treated as
                ' missing.
                If Series(DataLength) <= 0.0# Then Series(DataLength) = -1.7E+308
            End If

            If Series(DataLength) = -1.7E+308 Then
                HasMissingValue = 1
                ' A dropped point (choice 2) moves the later points down.
                If MissingChoice = 2 Then DataLength -= 1
            End If
        Next SectionOneIndex
        ' The series may still hold slots beyond this length from dropped points, and later loops
        ' ignore them.
        SampleSize = DataLength

        'Replace missing valued with average of closet 2, or carry the last one forward.
        MissingFlag = 0
        Call ProgressReporter.DoEvents()
        If HasMissingValue = 1 Then

            ' 1 to 3 for the averaged, carried forward and dropped values, which the report notes.
            MissingFlag = 1 + MissingChoice
            For SectionOneIndex = 1 To SampleSize

                If Series(SectionOneIndex) = -1.7E+308 Then

                    ' Both neighbours start as the sentinel. A past value sets both, and a future
                    ' value then replaces only PrevValue. With no past value both take the future
                    ' one, and with no future value both keep the past one.
                    NextValue = -1.7E+308
                    PrevValue = -1.7E+308

                    'fill in past
                    For Index = SectionOneIndex - 1 To 1 Step -1

                        If Series(Index) <> -1.7E+308 Then

                            NextValue = Series(Index)
                            PrevValue = NextValue
                            Exit For
                        End If
                    Next Index

                    'fill in future
                    For Index = SectionOneIndex + 1 To SampleSize

                        'Set missing value to closest non-missing number.
                        If Series(Index) <> -1.7E+308 Then

                            'find closest value in future
                            If NextValue = -1.7E+308 Then NextValue = Series(Index)
                            PrevValue = Series(Index)
                            Exit For
                        End If
                    Next Index
                    ' Filling runs forward, so a filled point serves as the past neighbour of the
                    ' next gap: 10, gap, gap, 16 gives 13, then (13 + 16) / 2 = 14.5. Carried
                    ' forward, both gaps take 10 (a leading gap the first value after it).
                    Series(SectionOneIndex) = If(MissingChoice = 1, NextValue, (NextValue + PrevValue) / 2.0#)
                End If
            Next SectionOneIndex
        End If

        ' Logs are taken after filling, so gaps are averaged on the raw scale.
        If UseLogScale = 1 Then
            For SectionOneIndex = 1 To SampleSize

                Series(SectionOneIndex) = MathHelper.CommonLog(Series(SectionOneIndex))
            Next SectionOneIndex
        End If

        ' Starting one period early lets the first loop step land on SeasonalPeriod. With
        ' SeasonalLength 4, SeasonalStart 2000 and SeasonalPeriod 3 the axis reads 2000.5,
        ' 2000.75, 2001.0, 2001.25.
        If SeasonalOrder > 0 Then
            SeasonPeriod = SeasonalPeriod - 1
            SeasonYear = SeasonalStart
        Else
            SeasonYear = SeasonalStart - 1
        End If

        ' Sized past the data so forecast points also get time labels.
        TimeIndex = New Double(SampleSize + ForecastHorizon) {}

        For SectionOneIndex = 1 To SampleSize + ForecastHorizon

            If SeasonalLength > 0 Then
                SeasonPeriod = SeasonPeriod + 1

                If SeasonPeriod > SeasonalLength Then
                    SeasonPeriod = 1
                    SeasonYear = SeasonYear + 1
                End If

                TimeIndex(SectionOneIndex) = SeasonYear + CDbl(SeasonPeriod - 1) / SeasonalLength
            Else

                SeasonYear = SeasonYear + 1
                Position = Position + 1
                TimeIndex(SectionOneIndex) = SeasonYear
            End If
        Next SectionOneIndex

        DataLength = SampleSize
        Call ProgressReporter.DoEvents()

        ' The check comes after the time axis is built, so TimeIndex is set even when ErrorMessage
        ' is.
        If DataLength < 5 Then
            ErrorMessage = StringTable.GetString(822747)
            Exit Sub
        End If

        ObservationCount = DataLength

        ' A copy of the final prepared series, made after filling and logs.
        SeriesCopy = New Double(DataLength) {}

        For SectionOneIndex = 1 To ObservationCount

            SeriesCopy(SectionOneIndex) = Series(SectionOneIndex)
        Next SectionOneIndex


    End Sub
    ''' <summary>
    ''' Lags run up to the smaller of SampleSize - 3 and 48: 20 points give 17 lags, 100 give 48.
    ''' With under 4 points it exits and leaves the arrays as they were.
    ''' </summary>
    Private Sub ComputeAutocorrelation()

        If SampleSize < 4 Then Exit Sub
        ScaleRatio = SampleSize
        If SampleSize - 3 < 48 Then

            RowCount = SampleSize - 3
        Else

            RowCount = 48
        End If

        ResidualValues = New Double(RowCount) {}
        _upperBoundValues = New Double(RowCount) {}

        'first do acf of the residuals
        RangeSpan = 0.0#

        For SectionOneIndex = 1 To SampleSize
            RangeSpan = RangeSpan + Math.Pow(Residuals(SectionOneIndex) - MeanResidual, 2.0#)
        Next SectionOneIndex

        ' Divides by n, giving the residual variance.
        RangeSpan = RangeSpan / ScaleRatio

        ' Residuals with near-zero variance leave every autocorrelation and total at zero, because
        ' the arrays were just allocated.
        If RangeSpan > ReportSettings.Epsilon Then

            'Equation 5.15 Box Jenkins pdf page 67 (34 in book)
            For Index = 1 To RowCount
                ScaleMin = 0.0#
                If Index Mod 5 = 0 Then ProgressReporter.DoEvents()
                For SectionOneIndex = 1 To SampleSize - Index
                    ScaleMin = ScaleMin + (Residuals(SectionOneIndex) - MeanResidual) * (Residuals(SectionOneIndex + Index) - MeanResidual)
                Next SectionOneIndex

                ' Each lag sums n - k products but divides by n, which pulls long-lag values
                ' toward zero.
                ResidualValues(Index) = ScaleMin / ScaleRatio / RangeSpan
            Next Index

            'Equation 6.2.9 Box/Jenkins pdf page 58 (37 of real book)
            ScaleMax = ScaleRatio * (ScaleRatio + 2.0#)

            For Index = 1 To RowCount
                If Index Mod 5 = 0 Then ProgressReporter.DoEvents()
                ' The Ljung–Box term n(n+2)r²/(n-k), so for n = 10 and r1 = 0.3 it is 10·12·0.09/9
                ' = 1.2. Adding it to every later lag makes _upperBoundValues(m) the running total
                ' up to lag m.
                _seriesValueTwo = ResidualValues(Index) * ScaleMax * ResidualValues(Index) / (ScaleRatio - Index)
                For SectionOneIndex = Index To RowCount
                    _upperBoundValues(SectionOneIndex) = _upperBoundValues(SectionOneIndex) + _seriesValueTwo
                Next SectionOneIndex
            Next Index
        End If

    End Sub
    ''' <summary>
    ''' Prints the lag autocorrelations in four lag/value column pairs, filled down each column
    ''' first.
    ''' </summary>
    Private Sub WriteForecastTable()

        ReportSettings.PageLayout.OutputWidth = CInt(RowCount / 4)
        ' 2/√n is the usual rough band for autocorrelations, so 100 points give 0.2. It is printed
        ' under the table.
        ScaleFactor = 2.0# / Math.Sqrt(CDbl(SampleSize))
        ' CInt rounds to nearest, so the loop raises it to the ceiling. For 17 lags, 4 becomes 5,
        ' and row 1 shows lags 1, 6, 11 and 16.
        PageRows = CInt(RowCount / 4)
        Do While PageRows * 4 < RowCount
            PageRows = PageRows + 1
        Loop

        ReportWriterRange.TitleRuler = _rulers(6)
        Call ReportPrinter.WriteTitleBlock(ReportWriterRange)
        Call ReportPrinter.ApplyTabStops(_rulers(1), ReportWriterRange)
        Call ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)
        ReportWriterRange.FirstSectionTitle = 1

        Call ReportPrinter.WriteSectionTitle(StringTable.GetString(908030) & ModelLabel2, 0, ReportWriterRange)
        Call ReportPrinter.AddSectionEntry(124, 57, RulerWidth, SectionList)
        Call ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)

        Call ReportPrinter.ApplyTabStops(_rulers(2), ReportWriterRange)
        Call ReportPrinter.ApplyTabStops(_rulers(13), ReportWriterRange)

        Call ReportPrinter.ApplyFormatting(ReportWriterRange, 1, 1)

        Call ReportPrinter.WriteRow(StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, StringTable.GetString(823072), 0, StringTable.GetString(201047), 0, ReportWriterRange)
        Call ReportPrinter.ApplyFormatting(ReportWriterRange, 0, 0)

        Call ReportPrinter.ApplyTabStops(_rulers(14), ReportWriterRange)

        For Position = 1 To PageRows

            ' Resizing clears the row, so pairs past RowCount print blank. On the fifth of 17
            ' lags, the fourth pair would be lag 20 and stays empty.
            ReDim RowValues(8)

            For Index = 1 To 4

                ColumnPosition = Position + (Index - 1) * PageRows

                If ColumnPosition <= RowCount Then

                    ColumnOffset = 2 * (Index - 1)
                    RowValues(1 + ColumnOffset) = ColumnPosition
                    RowValues(2 + ColumnOffset) = ValueFormatter.FormatValue(ResidualValues(ColumnPosition), StringTable.GetString(892374))
                End If
            Next Index

            Call ReportPrinter.WriteRow(RowValues(1), 0, RowValues(2), DefaultIndex, RowValues(3), 0, RowValues(4), DefaultIndex, RowValues(5), 0, RowValues(6), DefaultIndex, RowValues(7), 0, RowValues(8), DefaultIndex, ReportWriterRange)
        Next Position

        ' A footer line giving the 2/√n band.
        Call ReportPrinter.WriteCells(_labels(58) & StringTable.GetString(50054) & ValueFormatter.FormatValue(ScaleFactor, StringTable.GetString(892374)), 0, ReportWriterRange)
        Call ReportPrinter.WriteCells("", 0, ReportWriterRange)

    End Sub

#End Region

End Class
End Namespace
