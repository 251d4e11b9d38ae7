' Writes the coefficient table and chart sections of a seasonal model report, and stores fitted
' values in a model-comparison grid. The table pass walks the nonseasonal and then the seasonal
' coefficient arrays, pairing each with an entry of one shared StdErrors array, and derives a
' coefficient-to-error ratio and a two-sided normal p-value. The plot routines load points into
' line-data groups and hand them to PlotWriter, setting ErrorMessage on failure instead of
' raising. The section writers and SetTitleFields set ReportWriterRange and page state, then leave
' printing to ReportPrinter.
Imports Reporting
Imports System.Math

Namespace FENBEFEN
  Partial Public NotInheritable Class ARIMA11

#Region " Class Level Declarations "

#End Region

#Region " Implementations "

    Private Sub WriteComparisonTable()
      BuildSeasonalReport()

      ' Positions up to ArOrder read CoefficientsA, and later ones read CoefficientsC from index
      ' 1; with ArOrder 2, Position 3 pairs CoefficientsC(1) with StdErrors(3).
      For Position = 1 To ResultLength
        If Position <= ArOrder Then
          ResidualIndex = Position
          ResidualFlag = 1
          ResidualNumerator = CoefficientsA(Position)
          ResidualDenominator = StdErrors(Position)
          ResidualLabel = StringTable.GetString(908282) & CStr(ResidualIndex) & StringTable.GetString(36888)
        Else
          ResidualIndex = Position - ArOrder
          ResidualFlag = SeasonalOrder
          ResidualNumerator = CoefficientsC(ResidualIndex)
          ResidualDenominator = StdErrors(Position)
          ResidualLabel = StringTable.GetString(908289) & CStr(ResidualIndex) & StringTable.GetString(36888)
        End If

        If ResidualIndex > 0 Then
          ' A standard error that is not positive writes 0 for both ratio and p-value rather than
          ' dividing.
          If ResidualDenominator > 0 Then
            ResidualShare = ResidualNumerator / ResidualDenominator
            ' Worked example: coefficient 0.5 and error 0.25 give a ratio of 2 and a p-value of
            ' 2*(1-Phi(2)), about 0.0455.
            ResidualRatio = 2 * (1 - NormalDistribution.NormalCdf(Abs(ResidualShare)))
          Else
            ResidualShare = 0
            ResidualRatio = 0
          End If
        End If

        ' The coefficient and error are passed unformatted, while the ratio and p-value are
        ' formatted with the string-table patterns.
        ReportPrinter.WriteRow(ResidualLabel, 0, ResidualNumerator, DefaultIndex, ResidualDenominator, DefaultIndex, ValueFormatter.FormatValue(ResidualShare, StringTable.GetString(894553)), DefaultIndex, ValueFormatter.FormatValue(ResidualRatio, StringTable.GetString(892374)), DefaultIndex, ReportWriterRange)
      Next

      ' Seasonal rows take their errors after the first ResultLength entries, so seasonal position
      ' 1 reads StdErrors(ResultLength+1).
      For Position = 1 To TableEndIndex
        If Position <= SeasonalArOrder Then
          SectionIndex = Position
          SectionFlag = 1
          SectionNumerator = CoefficientsB(Position)
          SectionDenominator = StdErrors(Position + ResultLength)
          SectionLabel = StringTable.GetString(908298) & CStr(SectionIndex) & StringTable.GetString(36888)
        Else
          SectionIndex = Position - SeasonalArOrder
          SectionFlag = SeasonalOrder
          SectionNumerator = CoefficientsD(SectionIndex)
          SectionDenominator = StdErrors(Position + ResultLength)
          SectionLabel = StringTable.GetString(908305) & CStr(SectionIndex) & StringTable.GetString(36888)
        End If

        If SectionDenominator > 0 Then
          SectionShare = SectionNumerator / SectionDenominator
          SectionRatio = 2 * (1 - NormalDistribution.NormalCdf(Abs(SectionShare)))
        Else
          SectionShare = 0
          SectionRatio = 0
        End If

        ReportPrinter.WriteRow(SectionLabel, 0, SectionNumerator, DefaultIndex, SectionDenominator, DefaultIndex, ValueFormatter.FormatValue(SectionShare, StringTable.GetString(894553)), DefaultIndex, ValueFormatter.FormatValue(SectionRatio, StringTable.GetString(892374)), DefaultIndex, ReportWriterRange)
      Next

      ReportPrinter.WriteBlankLine(ReportWriterRange)
    End Sub

    ''' <summary>
    ''' Column CurrentCombination+1 gets Damping in row 0, Criterion in row 1, then at most four
    ''' coefficients in rows 2 to 5.
    ''' </summary>
    Private Sub FillCoefficientMatrix()
      Correlation(0, CurrentCombination + 1) = Damping
      Correlation(1, CurrentCombination + 1) = Criterion
      ' One counter is shared by all four loops, so the cap of four spans them; with ArOrder 3 and
      ' MaOrder 2, only the first MA coefficient is stored and no seasonal term is.
      RowIndexCounter = 0

      For Position = 1 To ArOrder
        RowIndexCounter += 1
        If RowIndexCounter > 4 Then Exit For
        Correlation(RowIndexCounter + 1, CurrentCombination + 1) = CoefficientsA(Position)
      Next

      For Position = 1 To MaOrder
        RowIndexCounter += 1
        If RowIndexCounter > 4 Then Exit For
        Correlation(RowIndexCounter + 1, CurrentCombination + 1) = CoefficientsC(Position)
      Next

      For Position = 1 To SeasonalArOrder
        RowIndexCounter += 1
        If RowIndexCounter > 4 Then Exit For
        Correlation(RowIndexCounter + 1, CurrentCombination + 1) = CoefficientsB(Position)
      Next

      For Position = 1 To SeasonalMaOrder
        RowIndexCounter += 1
        If RowIndexCounter > 4 Then Exit For
        Correlation(RowIndexCounter + 1, CurrentCombination + 1) = CoefficientsD(Position)
      Next
    End Sub

    Private Sub RenderResidualPlot()
      Dim d As ScatterPlots.LabelSubstitutesType
      Dim e() As ScatterPlots.LinePlotLineDataType
      Dim g As Integer

      Try
        ' Arrays are sized to upper bound 2 and used from index 1, leaving element 0 empty.
        ReDim e(2)
        For g = 1 To 2
          e(g).NumGroups = 1
          ReDim e(g).Groups(1)
        Next g

        ReportFlag = 24
        ReportStep = 25

        For SectionOneIndex = 1 To SampleSize
          If UseLogScale = 0 Then
            DisplayValue = Series(SectionOneIndex)
          Else
            ' With a nonzero UseLogScale, Series holds base-10 logs, which are raised back to
            ' plain values for display.
            DisplayValue = 10 ^ Series(SectionOneIndex)
          End If
          LowerBoundValue = TimeIndex(SectionOneIndex)
          ' Points equal to -1.7E+308 are left out of both lines.
          If DisplayValue <> -1.7E+308 Then
            PlotWriter.AddPoint(LowerBoundValue, DisplayValue, e(1).Groups(1))
            PlotWriter.AddPoint(LowerBoundValue, DisplayValue, e(2).Groups(1))
          End If
        Next

        ' Forecast points cover positions after SampleSize up to TotalLength.
        For Index = SampleSize + 1 To TotalLength
          If Forecasts(Index) <> -1.7E+308 Then
            PlotWriter.AddPoint(TimeIndex(Index), Forecasts(Index), LowerBoundSeries(Index), UpperBoundSeries(Index), -1, e(1).Groups(1))
          End If
        Next

        d.Y = ModelLabel2
        d.X = StringTable.GetString(423290)
        d.T = StringTable.GetString(909525) & d.Y

        ' The point count given is the larger of SampleSize and TotalLength.
        PlotWriter.DrawLinePlot(PlotWriter.ChartState.SeriesForecast, MathHelper.Max(SampleSize, TotalLength), e, d, ReportFlag, ReportStep, ParamStartIndex, ParameterNames, DataRows, Panel)
      Catch ex As Exception
        ' The exception itself is discarded; callers can see only this message.
        ErrorMessage = StringTable.GetString(909542)
      End Try
    End Sub

    Private Sub RenderSeriesPlot()
      Dim d As ScatterPlots.LabelSubstitutesType
      Dim e() As ScatterPlots.LinePlotLineDataType

      Try
        ReDim e(1)
        e(1).NumGroups = 1
        ReDim e(1).Groups(1)

        ReportFlag = 28
        ReportStep = 29

        ' Residuals are plotted against their 1-based position for RowCount points.
        For SectionOneIndex = 1 To RowCount
          PlotWriter.AddPoint(SectionOneIndex, ResidualValues(SectionOneIndex), e(1).Groups(1))
        Next

        d.M = StringTable.GetString(13674)
        d.T2 = d.M
        d.Y = StringTable.GetString(220950)
        d.T = d.Y & StringTable.GetString(325985) & d.M
        d.X = StringTable.GetString(823072)

        PlotWriter.DrawLinePlot(PlotWriter.ChartState.ResidualSeries, RowCount, e, d, ReportFlag, ReportStep, DiffOrderSpan, ColumnLabels, DataRows, Panel)
      Catch ex As Exception
        ErrorMessage = StringTable.GetString(909603)
      End Try
    End Sub

    Private Sub WriteSectionOne()
      ' The section is written only when there are parameter rows; PictureSizeMode 0 maps to flag
      ' 0, and any other value maps to 1.
      If ParamStartIndex > 0 Then
        ReportPrinter.WriteBlankLine(ReportWriterRange)
        If PictureSizeMode = 0 Then
          ReportWriterRange.PictureSizeFlag = 0
        Else
          ReportWriterRange.PictureSizeFlag = 1
        End If
        ReportWriterRange.FirstSectionTitle = 1
        ' Label slot 30 supplies both the section title and its index arguments.
        ReportPrinter.WritePictureSection(ParamStartIndex, _labels(30), 30, 30, 7, ParameterNames, RulerWidth, _labels, _rulers, SectionList, ReportWriterRange)
      End If
    End Sub

    Private Sub WriteSectionTwo()
      ' This follows the same pattern as WriteSectionOne, keyed on DiffOrderSpan and label slot
      ' 68.
      If DiffOrderSpan > 0 Then
        ReportPrinter.WriteBlankLine(ReportWriterRange)
        If PictureSizeMode = 0 Then
          ReportWriterRange.PictureSizeFlag = 0
        Else
          ReportWriterRange.PictureSizeFlag = 1
        End If
        ReportWriterRange.FirstSectionTitle = 1
        ReportPrinter.WritePictureSection(DiffOrderSpan, _labels(68), 68, 68, 7, ColumnLabels, RulerWidth, _labels, _rulers, SectionList, ReportWriterRange)
      End If
    End Sub

    Private Sub SetTitleFields()
      ReportSettings.PageLayout.PageBreakFlag = -1
      ' The page counter restarts at 0 before the title block is filled.
      ReportSettings.PageLayout.CurrentPage = 0
      ReportWriterRange.Ptt.Title = StringTable.GetString(909784)
      ReportWriterRange.Ptt.Line1a = _labels(4)
      ReportWriterRange.Ptt.Line1b = ModelLabel2
    End Sub

#End Region

  End Class
End Namespace
