' Analyzes a two-level factorial experiment. Rows that pass the filter are read into responses and
' a ±1 sign matrix per factor. Each factor is then checked for exactly two levels and recoded so
' −1 marks its smaller value, and the replicate count is derived from 2^Offset runs. Term effects,
' per-row residuals and a pooled error figure come last. The methods share class-level arrays and
' counters, so their order matters: Grid is filled by ReadDataRows and released by BuildRankTable,
' Replicates comes from ComputeGroupCount, and ApplyFilter writes the Scores that
' ComputeStatistics builds; failures set ErrorMessage and return early.
Namespace Reporting
Partial Friend NotInheritable Class ExperimentReport

#Region " Private methods "

   ''' <summary>
   ''' Each term's response total is split by that row's sign product, then doubled and divided by
   ''' the row count. With a balanced design this makes Spread and Averages the mean responses at +
   ''' and − and Highs their difference; e.g. 8 rows with + rows summing to 40 and − rows to 24 give
   ''' Spread 10, Averages 6, Highs 4.
   ''' </summary>
   Private Sub ComputeStatistics()
      ReDim Highs(TotalColumns)
      ReDim Averages(TotalColumns)
      ReDim Spread(TotalColumns)
      Mean = 0
      SumSq = 0
      For RowCounter = 1 To RowCountN
         SumSq += Responses(RowCounter) * Responses(RowCounter)
         Mean += Responses(RowCounter)

         For TermIndex = 1 To TotalColumns
            SignIndex = 1
            WordLength = Len(Text(TermIndex))
            Word = ""
            For CharIndex = 1 To WordLength
               Token = Mid(Text(TermIndex), CharIndex, 1)
               ' Text(TermIndex) is cut at the first occurrence of this separator, so only the
               ' leading letters name the term's factors.
               If (Token = StringTable.GetString(433444)) Then
                  Exit For
               End If
               Word = Word & Token
            Next CharIndex
            WordLength = Len(Word)
            For CharIndex = 1 To WordLength
               ' Letters map to factor columns by character code, 'A' to 1, 'B' to 2 and so on;
               ' each factor at its −1 level flips the sign, giving the product of the factors'
               ' signs.
               Labels = Asc(Mid(Word, CharIndex, 1)) - 64
               If (Matrix(RowCounter, Labels) = -1) Then
                  SignIndex = -SignIndex
               End If
            Next CharIndex
            If SignIndex = 1 Then
               Spread(TermIndex) = Spread(TermIndex) + Responses(RowCounter)
            Else
               Averages(TermIndex) = Averages(TermIndex) + Responses(RowCounter)
            End If
         Next TermIndex
      Next RowCounter
      ' Starts near the most negative Double so the first absolute value always replaces it.
      MaxAbs = -1.7E+308
      Mean = Mean / RowCountN
      For TermIndex = 1 To TotalColumns
         Averages(TermIndex) = Averages(TermIndex) / RowCountN * 2
         Spread(TermIndex) = Spread(TermIndex) / RowCountN * 2
         Highs(TermIndex) = Spread(TermIndex) - Averages(TermIndex)

         If System.Math.Abs(Averages(TermIndex)) > MaxAbs Then
            MaxAbs = System.Math.Abs(Averages(TermIndex))
         End If

         If System.Math.Abs(Spread(TermIndex)) > MaxAbs Then
            MaxAbs = System.Math.Abs(Spread(TermIndex))
         End If
      Next TermIndex
      StdDevMean = 0
      ' With a single replicate no residuals are formed and StdDevMean stays 0.
      If Replicates > 1 Then
         Sum = 0
         ReDim Scores(RowCountN)
         For RowCounter = 1 To RowCountN
            If (RowCounter Mod 20 = 0) Then
               ProgressReporter.DoEvents()
            End If
            Deviation = Responses(RowCounter) - Mean
            For TermIndex = 1 To TotalColumns
               ' Starting at ±2 makes Highs/SignIndex half the effect with the row's sign, so each
               ' row's fitted value is the mean plus ±effect/2 per term, with signs taken from
               ' Codes rather than Text.
               SignIndex = 2
               WordLength = Len(Codes(TermIndex))
               For CharIndex = 1 To WordLength
                  Labels = Asc(Mid(Codes(TermIndex), CharIndex, 1)) - 64
                  If (Matrix(RowCounter, Labels) = -1) Then
                     SignIndex = -SignIndex
                  End If
               Next CharIndex
               Deviation = Deviation - Highs(TermIndex) / SignIndex
            Next TermIndex
            Scores(RowCounter) = Deviation
            Sum = Sum + Deviation * Deviation
         Next RowCounter
         ' Divides the residual sum of squares by (TotalColumns + 1) × (Replicates − 1); e.g. 7
         ' terms and 3 replicates divide by 16.
         StdDevMean = Sum / (TotalColumns + 1) / (Replicates - 1)
      End If
   End Sub


   ''' <summary>
   ''' Writes each residual to its sheet row via OriginalIndex in column LevelIndex, so Scores must
   ''' already be filled by ComputeStatistics.
   ''' </summary>
   Private Sub ApplyFilter()
      If Replicates > 1 Then
         For RowCounter = 1 To RowCountN
            If (RowCounter Mod 20 = 0) Then
               ProgressReporter.DoEvents()
            End If
            CellWriter.WriteNumber(Scores(RowCounter), OriginalIndex(RowCounter), LevelIndex)
         Next RowCounter
         Level = 1
      End If
   End Sub


   Private Sub ReadDataRows()
      ReDim Responses(ExperimentCount)
      ReDim OriginalIndex(ExperimentCount)

      If ThirdFactorCount > 0 Then
         ReDim Bins(ExperimentCount)
      Else
         ReDim Bins(1)
      End If

      ReDim Groups(Offset)
      ReDim Matrix(ExperimentCount, Offset)
      ReDim Grid(ExperimentCount, Offset)
      RowCountN = 0
      ReDim RawValues(ReportSettings.SheetColumnCount)
      RowCounter = 0
      For Index = 1 To ExperimentCount
         If (Index Mod 20 = 0) Then
            ProgressReporter.DoEvents()
         End If
         ' Rows the filter rejects get Found = 1 and are skipped like rows the reader fails to
         ' load.
         If FilterEngine.IsRowAllowed(Index) Then
            CellWriter.ReadRecord(Index, FactorLimit, ValueTypes, RawValues, Found)
         Else
            Found = 1
         End If
         If Found = 0 Then
            RowCountN = RowCountN + 1
            OriginalIndex(RowCountN) = Index
            RowCounter = RowCountN
            If ThirdFactorCount > 0 Then
               Bins(RowCountN) = RawValues(ThirdFactorCount)
            End If
            Responses(RowCountN) = CDbl(RawValues(FactorIndex))
            If Responses(RowCountN) < ScatterSettings.GrandMin Then
               ScatterSettings.GrandMin = Responses(RowCountN)
            End If
            If Responses(RowCountN) > ScatterSettings.GrandMax Then
               ScatterSettings.GrandMax = Responses(RowCountN)
            End If
            ' Per factor, the first distinct value seen becomes −1 and every other value +1; new
            ' values are appended to Grid, with Groups holding each column's count.
            For CharIndex = 1 To Offset
               Current = RawValues(ValueTypes(CharIndex).VarNo)
               Occurrences = Groups(CharIndex)
               If Occurrences > 0 Then
                  FactorCount = 0
                  For Labels = 1 To Occurrences
                     If (Current = Grid(Labels, CharIndex)) Then
                        FactorCount = 1
                        If (Labels = 1) Then
                           Matrix(RowCounter, CharIndex) = -1
                        Else
                           Matrix(RowCounter, CharIndex) = 1
                        End If
                        ' Setting the loop variable to its limit ends the search after this match.
                        Labels = Occurrences
                     End If
                  Next Labels
                  If FactorCount = 0 Then
                     Occurrences = Occurrences + 1
                     Grid(Occurrences, CharIndex) = Current
                     Groups(CharIndex) = Occurrences
                     Matrix(RowCounter, CharIndex) = 1
                  End If
               Else
                  Groups(CharIndex) = 1
                  Grid(1, CharIndex) = Current
                  Matrix(RowCounter, CharIndex) = -1
               End If
            Next CharIndex
         End If
      Next Index
   End Sub


   Private Sub BuildRankTable()
      Columns = 2
      ' Stops at the first factor whose distinct-value count is not 2 and reports that count.
      For CharIndex = 1 To Offset
         If Groups(CharIndex) <> 2 Then
            Columns = Groups(CharIndex)
            Exit For
         End If
      Next CharIndex
      If Columns <> 2 Then
         ErrorMessage = StringTable.GetString(1020402) & Columns
         Return
      End If
      ReDim Table(Offset, 2)
      For CharIndex = 1 To Offset
         If Grid(1, CharIndex) > Grid(2, CharIndex) Then
            ' Runs to ExperimentCount; entries past RowCountN are 0 and the flip leaves them
            ' unchanged.
            For RowCounter = 1 To ExperimentCount
               If Matrix(RowCounter, CharIndex) = -1 Then
                  Matrix(RowCounter, CharIndex) = 1
               ElseIf Matrix(RowCounter, CharIndex) = 1 Then
                  Matrix(RowCounter, CharIndex) = -1
               End If
            Next RowCounter
            Table(CharIndex, 1) = Grid(2, CharIndex)
            Table(CharIndex, 2) = Grid(1, CharIndex)
         Else
            Table(CharIndex, 1) = Grid(1, CharIndex)
            Table(CharIndex, 2) = Grid(2, CharIndex)
         End If
         ColumnWriter.StoreLevels(CharIndex, 2, Table, FactorsByIndex(CharIndex).Var)
         ' Flips the signs again if Table's first entry is above its second after StoreLevels.
         If Table(CharIndex, 1) > Table(CharIndex, 2) Then
            For RowCounter = 1 To ExperimentCount
               If Matrix(RowCounter, CharIndex) = -1 Then
                  Matrix(RowCounter, CharIndex) = 1
               ElseIf Matrix(RowCounter, CharIndex) = 1 Then
                  Matrix(RowCounter, CharIndex) = -1
               End If
            Next RowCounter
         End If
      Next CharIndex
      ' Grid is released here, so ReadDataRows must run again before this method can run again.
      Grid = Nothing
   End Sub


   Private Sub ComputeGroupCount()
      ' 2^Offset is the run count of a full two-level design; e.g. 3 factors give 8 runs, 24 rows
      ' give 3 replicates, while 20 rows give CInt(2.5) = 2 and 16 ≠ 20 sets the error. Fewer rows
      ' than runs leave Replicates at 1.
      SumOfMeans = System.Math.Pow(2, Offset)
      If SumOfMeans <= RowCountN Then
         Replicates = CInt(RowCountN / SumOfMeans)
         If (Replicates * SumOfMeans) <> RowCountN Then
            ErrorMessage = StringTable.GetString(1020489)
            Return
         End If
      Else
         Replicates = 1
      End If
   End Sub

#End Region

End Class
End Namespace
