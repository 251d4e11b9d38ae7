' Computes a fitted value for every cell of a factorial table from a factored matrix, then plots
' main effects and two-factor interactions. ComputeEffects reads coefficients from the Loadings
' row selected by Row and decodes each cell index into factor levels. It then has
' BuildContrastMatrix fill Basis for those levels and stores each prediction in PlotValues,
' widening the scatter range as it goes. BuildContrastMatrix needs CurrentLevels and LevelCounts
' set for the current cell, and WriteReport reads PlotValues and Rank, so ComputeEffects must run
' first.
Namespace Reporting
Partial Friend NotInheritable Class ChartLayout

   Private Sub ComputeEffects()
      ' Back-substitutes through the factored matrix to obtain the
      ' coefficients, then evaluates the estimate for every cell.
      Dim DProd(Dimension) As Double
      Dim SampleSize() As Integer

      ' DProd(0) starts as the threshold of the selected row and acts as the intercept, while
      ' slots 1 to Dimension hold coefficients.
      DProd(0) = Thresholds(Row)
      ProgressReporter.DoEvents()
      ' The loop walks from the last column down, so each coefficient can subtract terms whose
      ' later coefficients are already known.
      For _rowIndex = Dimension To 1 Step -1
         If _rowIndex Mod 10 = 0 Then
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896254) & CStr(_rowIndex))
         End If
         MatrixPrinter.MapToBlockIndex(_rowIndex, _rowIndex, DiagonalRow, Bins)
         DProd(_rowIndex) = 0
         ' A pivot at or below Epsilon is treated as singular: it is zeroed and its coefficient
         ' stays 0 instead of dividing by a near-zero value.
         If Loadings(DiagonalRow, Bins) <= ReportSettings.Epsilon Then
            Loadings(DiagonalRow, Bins) = 0
         Else
            MatrixPrinter.MapToBlockIndex(Row, _rowIndex, ElementRow, ElementColumn)
            DProd(_rowIndex) = Loadings(ElementRow, ElementColumn) / Loadings(DiagonalRow, Bins)
            If _rowIndex <> Dimension Then
               NextIndex = _rowIndex + 1
               For TermIndex = NextIndex To Dimension
                  MatrixPrinter.MapToBlockIndex(TermIndex, _rowIndex, PivotRow, Decimals)
                  DProd(_rowIndex) = DProd(_rowIndex) - DProd(TermIndex) * Loadings(PivotRow, Decimals) / Loadings(DiagonalRow, Bins)
               Next TermIndex
            End If
         End If
      Next _rowIndex

      ProgressReporter.DoEvents()
      ' Each coefficient is taken from the Row entry of Loadings, and the intercept is shifted by
      ' coefficient times threshold; with threshold 10, coefficients 2 and 3 and thresholds 1 and
      ' 2, DProd(0) becomes 10 - 2 - 6 = 2.
      For _rowIndex = 1 To Dimension
         MatrixPrinter.MapToBlockIndex(Row, _rowIndex, ElementRow, ElementColumn)
         DProd(_rowIndex) = Loadings(ElementRow, ElementColumn)
         DProd(0) = DProd(0) - DProd(_rowIndex) * Thresholds(_rowIndex)
      Next _rowIndex

      ProgressReporter.DoEvents()
      Stage = 1
      ReDim SampleSize(HeaderRows)
      Rank = HeaderRows
      ' This flags cells that already hold a positive count, and only flagged cells pass their
      ' counts on to marginal cells below.
      For Border = 1 To Rank
         If Marks(Border) > 0 Then SampleSize(Border) = 1
      Next Border

      ProgressReporter.DoEvents()
      For Border = 1 To Rank
         ' A note is written at cells 1, 11, 21 and so on.
         If Border Mod 10 = 1 Then
            NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896291) & CStr(Border))
            ProgressReporter.DoEvents()
         End If
         TableBuilder.DecomposeIndexByRadix(Border, CDbl(HeaderRows), _options, LevelCounts, CurrentLevels, _factors)
         If SampleSize(Border) = 1 Then
            For [End] = 1 To _options.NumTerms
               CurrentLabel = LabelTable([End], 0)
               If IsActive([End]) = 1 Then
                  NameLength = Len(CurrentLabel)
                  ' Ends is reset for each term, so only that term's factors keep their levels and
                  ' every other factor is 0, which addresses the term's marginal cell.
                  ReDim Ends(_options.NumFactors)
                  For CharIndex = 1 To NameLength
                     ' Labels are strings of capital letters naming factors, so "A" maps to factor
                     ' 1 and "B" to factor 2.
                     LetterCode = Asc(Mid(CurrentLabel, CharIndex, 1)) - 64
                     Ends(LetterCode) = CurrentLevels(LetterCode)
                  Next CharIndex
                  TableBuilder.ComputeWeightedSumOfModel(_options, Ends, IndexMap, Hatch)
                  ' Counts are added only into unflagged cells, so a cell with its own count is
                  ' not inflated.
                  If SampleSize(Hatch) = 0 Then
                     Marks(Hatch) = Marks(Hatch) + Marks(Border)
                  End If
               End If
            Next [End]
         End If
         BuildContrastMatrix()
         PlotValues(Border) = DProd(0)
         For Column2 = 1 To Dimension
            If Basis(Column2) <> 0 Then
               PlotValues(Border) = PlotValues(Border) + DProd(Column2) * Basis(Column2)
            End If
         Next Column2
         If PlotValues(Border) < ScatterBuilder.GrandMin Then
            ScatterBuilder.GrandMin = PlotValues(Border)
         End If
         If PlotValues(Border) > ScatterBuilder.GrandMax Then
            ScatterBuilder.GrandMax = PlotValues(Border)
         End If
      Next Border

      ProgressReporter.DoEvents()
      ReDim CurrentLevels(_options.NumFactors)
      TableBuilder.ComputeWeightedSumOfModel(_options, CurrentLevels, IndexMap, Border)
      ' The test for nonzero entries uses the Basis left behind by the last cell processed.
      PlotValues(0) = DProd(0)
      For Column2 = 1 To Dimension
         If Basis(Column2) <> 0 Then
            PlotValues(0) = PlotValues(0) + DProd(Column2) * Thresholds(Column2)
         End If
      Next Column2
      ProgressReporter.DoEvents()
      Marks(0) = _options.TotalCount
   End Sub

   Private Sub BuildContrastMatrix()
      ' Builds the row of the design matrix for the current cell.
      ColumnCount = 0
      ' Covariate columns come first and take the thresholds directly.
      For _rowIndex = 1 To _options.NumCovariates
         ColumnCount = ColumnCount + 1
         Basis(ColumnCount) = Thresholds(_rowIndex)
      Next _rowIndex
      For [End] = 1 To _options.NumTerms
         If IsActive([End]) = 1 Then
            NameLength = Len(LabelTable([End], 0))
            GroupSize = SizeByFactor([End])
            ' Each active term adds GroupSize columns, and the column index minus one is read as a
            ' mixed-radix number whose digit for each factor runs from 0 to its level count minus
            ' 2.
            For _rowIndex = 1 To GroupSize
               ColumnCount = ColumnCount + 1
               Bandwidth = 1
               Code = _rowIndex - 1
               For TermIndex = 1 To NameLength
                  Color = Asc(Mid(LabelTable([End], 0), TermIndex, 1)) - 64
                  Divisor = LevelCounts(Color) - 1
                  Marker = Code Mod Divisor
                  ' This is effect coding: the last level scores -1, the level equal to the digit
                  ' plus one scores 1, and any other level scores 0, multiplied over the term's
                  ' factors. With two 3-level factors, the fourth column gives Code 3 and digits 1
                  ' and 1, so levels (2,3) yield 1 × -1 = -1.
                  If CurrentLevels(Color) = LevelCounts(Color) Then
                     Maximum = -1
                  ElseIf CurrentLevels(Color) = Marker + 1 Then
                     Maximum = 1
                  Else
                     Maximum = 0
                  End If
                  Bandwidth *= Maximum
                  Code = (Code - Marker) \ Divisor
               Next TermIndex
               Basis(ColumnCount) = Bandwidth
            Next _rowIndex
         End If
      Next [End]
   End Sub

   Private Sub WriteReport()
      Dim i As Integer

      NoteWriter.AppendText(Panel.RichTextBox_Notes, StringTable.GetString(896330))
      LinesDrawn = 0
      Passes = 0
      ' With more than one factor, terms of up to two letters are plotted; otherwise only main
      ' effects are.
      If _options.NumFactors > 1 Then
         Margin = 2
      Else
         Margin = 1
      End If
      If Revision <> 0 Then
         BoxPlotInput.YMinMax.Init = 1
         ' Sentinels near the Double limits let the first value set both bounds.
         BoxPlotInput.YMinMax.Min = 1.7E+308
         BoxPlotInput.YMinMax.Max = -1.7E+308
         For i = 1 To Rank
            If PlotValues(i) < BoxPlotInput.YMinMax.Min Then
               BoxPlotInput.YMinMax.Min = PlotValues(i)
            End If
            If PlotValues(i) > BoxPlotInput.YMinMax.Max Then
               BoxPlotInput.YMinMax.Max = PlotValues(i)
            End If
         Next i
      End If
      For Enabled = 1 To Margin
         For [End] = 1 To _options.NumTerms
            ' TermLength is stored before the test, so PlotEffect sees the current term's length.
            _options.TermLength = Len(LabelTable([End], 0))
            If _options.TermLength = Enabled And IsActive([End]) = 1 Then
               If Enabled = 1 Then
                  Height = 1
                  LevelI = 1
                  PlotEffect()
               Else
                  ' Two-factor terms are plotted twice, with Height and LevelI swapped between the
                  ' calls.
                  Height = 1
                  LevelI = 2
                  PlotEffect()
                  Height = 2
                  LevelI = 1
                  PlotEffect()
               End If
            End If
         Next [End]
      Next Enabled
   End Sub

End Class
End Namespace
