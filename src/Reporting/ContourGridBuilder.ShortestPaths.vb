' Prunes and summarises a list of named terms held in class-level arrays. All of it is driven by
' EliminateColumn acting on the entry chosen by the shared Scheme field, with the effect read back
' through CovarianceMatrix(Rows, Columns). SolveShortestPaths repeatedly picks the eligible term
' whose EliminateColumn call moves that cell least relative to MarginRight, then marks it and two
' derived partner names in ZoneIndices. InitializeMatrices copies TransformMatrix into
' CovarianceMatrix and reapplies EliminateColumn to every term not marked below zero. It
' accumulates the cell's stepwise drop into sum and count pairs grouped by the shape of each name.
' ContainsLabel is a standalone lookup reporting through EndIndex.
Namespace Reporting
Partial Friend NotInheritable Class ContourGridBuilder

#Region " Variable Declarations "

#End Region

#Region " SolveShortestPaths "

   Private Sub SolveShortestPaths()

      ' Applies EliminateColumn to every term first, so Sensitivity records the cell after all of
      ' them while MarginRight keeps the TransformMatrix value used as the divisor below.
      For Scheme = 1 To SortMode
         EliminateColumn()
      Next

      ProgressReporter.DoEvents()

      MarginRight = TransformMatrix(Rows, Columns)
      Sensitivity = CovarianceMatrix(Rows, Columns)
      TickSpacing = SortMode
' Each pass removes at most one term and decrements TickSpacing; looping ends when no eligible
' term qualifies or TickSpacing reaches 1.
l020:

      ProgressReporter.DoEvents()
      ' CutoffHigh starts at Ratio, so only a relative change strictly below Ratio can be chosen;
      ' MarginRight 100, Sensitivity 40 and a cell of 41 give 0.01, which beats a Ratio of 0.05.
      CutoffHigh = Ratio
      BinCount = 0
      For Scheme = 1 To SortMode
         ' Only terms flagged 1 and not yet marked in ZoneIndices are tried; EliminateColumn is
         ' called on either side of the measurement, and the smallest change wins.
         If FlagValues(Scheme) = 1 And ZoneIndices(Scheme) = 0 Then
            EliminateColumn()
            CutoffLow = Math.Abs(CovarianceMatrix(Rows, Columns) - Sensitivity) / MarginRight
            If CutoffLow < CutoffHigh Then
               CutoffHigh = CutoffLow
               BinCount = Scheme
            End If
            EliminateColumn()
            ImportPath = SeriesNames(Scheme)
            ParseSectionCode(ImportPath, ExportPath, ColumnLabels)
         End If
      Next Scheme

      If BinCount = 0 Then GoTo l010

      ImportPath = SeriesNames(BinCount)
      ParseSectionCode(ImportPath, ExportPath, ColumnLabels)

      If TickSpacing <= 1 Then GoTo l010

      If CutoffHigh > Ratio Then GoTo l010

      ' Reapplies EliminateColumn to the chosen term and stores the new cell as the baseline for
      ' the next pass.
      Scheme = BinCount
      EliminateColumn()
      TickSpacing = TickSpacing - 1

      If CutoffHigh <= Ratio Then
         Sensitivity = CovarianceMatrix(Rows, Columns)
         ' Setting -1 excludes this term from later passes here and from the sums in
         ' InitializeMatrices, which skip indices of -1 or lower.
         ZoneIndices(BinCount) = -1

         ' Builds two partner names from the four characters: SeriesLabel lowers the fourth
         ' character by one code and GroupLabel lowers the second, so "1234" gives "1233" and
         ' "1134" before the StringTable substitutions.
         ImportPath = SeriesNames(BinCount)
         DescriptionText = Mid(ImportPath, 1, 1)
         UnitLabel = Mid(ImportPath, 3, 1)
         FormatString = Mid(ImportPath, 2, 1)
         HeaderText = Mid(ImportPath, 4, 1)
         NameFilter = Chr(Asc(HeaderText) - 1)
         SeriesLabel = DescriptionText + FormatString + UnitLabel + NameFilter
         If Mid(SeriesLabel, 4, 1) = StringTable.GetString(5586) Then SeriesLabel = Mid(SeriesLabel, 1, 2) + StringTable.GetString(1283525)
         GroupLabel = DescriptionText + Chr(Asc(FormatString) - 1) + UnitLabel + HeaderText
         If Mid(GroupLabel, 2, 1) = StringTable.GetString(5586) Then GroupLabel = Mid(GroupLabel, 3, 2) + StringTable.GetString(1283525)
         LevelCount = 0
         ItemCount = 0

         ' Each partner found in SeriesNames has its ZoneIndices lowered, making it ineligible;
         ' once both are found the scan stops early and a new pass begins.
         For StartIndex = 1 To SortMode
            If SeriesLabel = SeriesNames(StartIndex) Then
               LevelCount = 1
               ZoneIndices(StartIndex) = ZoneIndices(StartIndex) - 1
            End If
            If GroupLabel = SeriesNames(StartIndex) Then
               ItemCount = 1
               ZoneIndices(StartIndex) = ZoneIndices(StartIndex) - 1
            End If
            If LevelCount + ItemCount = 2 Then GoTo l020
         Next StartIndex
      End If

      GoTo l020
l010:

   End Sub

#End Region

#Region " InitializeMatrices "

   Private Sub InitializeMatrices()

      ' MapToBlockIndex turns each upper-triangle index pair into the ShowTitle and _colIndex
      ' cell, so only those cells of CovarianceMatrix are reset from TransformMatrix.
      For Justification = 1 To DotSize
         For Orientation = Justification To DotSize
            MatrixPrinter.MapToBlockIndex(Justification, Orientation, ShowTitle, _colIndex)
            CovarianceMatrix(ShowTitle, _colIndex) = TransformMatrix(ShowTitle, _colIndex)
         Next Orientation
      Next Justification

      ReDim FlagValues(SortMode + 1)
      ReDim RawSamples(SortMode)
      ReDim WeightValues(OffsetEnd)
      Layout = 0
      RawSamples(0) = TransformMatrix(Rows, Columns)
      ' Offset holds the cell before each term, so each LowerBound is the drop caused by that term
      ' after the ones before it.
      Offset = TransformMatrix(Rows, Columns)
      Phase = 0#
      Magnitude = 0#
      Energy = 0#
      Gradient = 0#
      Curvature = 0#
      Intercept = 0#
      Slope = 0#
      [Error] = 0#
      Residual = 0#
      Deviation = 0#
      Average = 0#
      Total = 0#
      Maximum = 0#
      Minimum = 0#
      Kurtosis = 0#
      Skew = 0#
      Median = 0#
      VarianceValue = 0#
      MeanValue = 0#
      UpperBound = 0#

      ' Terms marked -1 or lower are skipped; each sum below is paired with a count, such as
      ' Magnitude with Total.
      For Scheme = 1 To SortMode
         If Math.Abs(InterpolatedValues(Scheme)) < ReportSettings.Epsilon Then InterpolatedValues(Scheme) = 0#
         If ZoneIndices(Scheme) > -1 Then
            EliminateColumn()
            LowerBound = Offset - CovarianceMatrix(Rows, Columns)
            If LowerBound < ReportSettings.Epsilon Then RawSamples(Scheme) = 0#
            Caption = SeriesNames(Scheme)
            If Left(Caption, 1) = StringTable.GetString(352848) Then
               Phase = Phase + LowerBound
               Average = Average + 1
            Else
               If Mid(Caption, 3, 1) = StringTable.GetString(5586) Then
                  ' The first digit indexes WeightValues, so it must not exceed OffsetEnd.
                  Rank = Val(Mid(Caption, 1, 1))
                  Order = Val(Mid(Caption, 2, 1))
                  Select Case Order
                     Case 1
                        WeightValues(Rank) = InterpolatedValues(Scheme)
                        Magnitude = Magnitude + LowerBound
                        Total = Total + 1
                     Case 2
                        Energy = Energy + LowerBound
                        Maximum = Maximum + 1
                     Case Else
                        Gradient = Gradient + LowerBound
                        Minimum = Minimum + 1
                  End Select
               Else
                  ' Val reads the digits, so a second character of 2 and a fourth of 3 give Order
                  ' 23 and add to [Error]; an order matching no Case adds nothing but still
                  ' advances Offset.
                  Order = 10 * Val(Mid(Caption, 2, 1)) + Val(Mid(Caption, 4, 1))
                  Select Case Order
                     Case Is = 11
                        Curvature = Curvature + LowerBound
                        Kurtosis = Kurtosis + 1
                     Case Is = 22
                        Residual = Residual + LowerBound
                        MeanValue = MeanValue + 1
                     Case Is = 33
                        Deviation = Deviation + LowerBound
                        UpperBound = UpperBound + 1
                     Case Is = 12, 21
                        Intercept = Intercept + LowerBound
                        Skew = Skew + 1
                     Case Is = 13, 31
                        Slope = Slope + LowerBound
                        Median = Median + 1
                     Case Is = 23, 32
                        [Error] = [Error] + LowerBound
                        VarianceValue = VarianceValue + 1
                  End Select
               End If
            End If
            Offset = CovarianceMatrix(Rows, Columns)
         End If
      Next Scheme

      ProgressReporter.DoEvents()
      For Justification = 1 To DotSize
         For Orientation = Justification To DotSize
            MatrixPrinter.MapToBlockIndex(Justification, Orientation, ShowTitle, _colIndex)
            ' Values below Epsilon in magnitude are zeroed before copying into MatrixValues.
            If Math.Abs(CovarianceMatrix(ShowTitle, _colIndex)) < ReportSettings.Epsilon Then CovarianceMatrix(ShowTitle, _colIndex) = 0#
            MatrixValues(ShowTitle, _colIndex) = CovarianceMatrix(ShowTitle, _colIndex)
         Next Orientation
      Next Justification
      ProgressReporter.DoEvents()

      ReDim WeightFactors(DotSize)
      WeightFactors(DotSize) = CovarianceMatrix(Rows, Columns)
      ScaleFactor = CovarianceMatrix(Rows, Columns)
      ' Any value below Epsilon, negatives included, is floored to zero.
      If ScaleFactor < ReportSettings.Epsilon Then ScaleFactor = 0#

   End Sub

#End Region

#Region " ContainsLabel "

   ''' <summary>
   ''' Sets EndIndex to 1 when SourceName equals one of SeriesNames(1) through
   ''' SeriesNames(RowIndex), and leaves it 0 otherwise or when RowIndex is below 1.
   ''' </summary>
   Private Sub ContainsLabel()

      EndIndex = 0
      For StartIndex = 1 To RowIndex
         If SourceName = SeriesNames(StartIndex) Then
            EndIndex = 1
            Exit For
         End If
      Next StartIndex
   End Sub

#End Region

End Class
End Namespace
