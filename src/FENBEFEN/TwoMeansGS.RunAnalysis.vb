' Runs a two-group comparison of means for the slot CurrentIndex of _looks. A first pass over
' filtered rows finds the largest _valueOne among rows in either group that have a Factor1Cell
' value. A second pass collects, per group, the Factor1Cell values of rows whose _valueOne lies
' between 1 and CurrentIndex, but only if CurrentIndex does not exceed that maximum. The samples
' then give each group's mean, sum of squares, variance and standard deviation, followed by the
' difference of means, its standard error and a Z ratio. The group counts are also copied into
' slot 0 of _looks.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

#Region " Private Variables "

#End Region

#Region " Private Methods "
   ''' <summary>
   ''' SampleCount, CurrentIndex, the group codes and the break settings must be set first. Results
   ''' go only into _looks(CurrentIndex) and into the N1In and N2In entries of _looks(0).
   ''' </summary>
   Private Sub RunAnalysis()
      Dim RowTemp As Object, MaxT As Double
      Dim XX As Double, XT As Double, II As Integer
      Dim RowSS As Double, X2 As Double

      Reporting.NoteWriter.AppendText(_panel.RichTextBox_Notes, Reporting.StringTable.GetString(352901))

      _valueOne.VarNo = _factorsOne(1).Var.VarNo
      _valueOne.InternalType = Enums._InternalType.Numeric
      Factor1Cell.VarNo = Factors(Factor1Index).Var.VarNo
      Factor1Cell.InternalType = Enums._InternalType.Numeric

      _breakNote = Reporting.ColumnWriter.GetFactorLabel(Factors(Factor1Index), ScratchIndex, 0)

      ' The arrays are filled from index 1, so a size of SampleCount still holds every row if all
      ' of them fall into one group.
      ReDim _looks(CurrentIndex).X1(SampleCount), _looks(CurrentIndex).X2(SampleCount), _looks(CurrentIndex).Look1(SampleCount), _looks(CurrentIndex).Look2(SampleCount)
      ReDim Labels1(SampleCount), Labels2(SampleCount)

      ' Counts and running sums start from zero because the second pass adds into them.
      Reporting.HypothesisTests.ResetMeanStats(_looks(CurrentIndex).M1)
      Reporting.HypothesisTests.ResetMeanStats(_looks(CurrentIndex).M2)

      Reporting.HypothesisTests.ResetTwoMeansResult(_looks(CurrentIndex).TT)

      _labelOne = Reporting.ColumnWriter.GetFactorLabel(Factors(Factor1Index), ScratchIndex, 0)
      Factor1Name = Reporting.ColumnWriter.FormatLevels(_groupOneCode, _breakParams, _factors, _grid, ScratchIndex, _levelCount)
      Factor2Name = Reporting.ColumnWriter.FormatLevels(_groupTwoCode, _breakParams, _factors, _grid, ScratchIndex, _levelCount)


      Factor1Label = _labelOne & Reporting.StringTable.GetString(926351) & Factor1Name


      Factor2Label = _labelOne & Reporting.StringTable.GetString(926351) & Factor2Name


      ' If no qualifying row has a positive _valueOne, MaxT stays 0 and the CurrentIndex <= MaxT
      ' test below admits no rows.
      MaxT = 0

      For RowCounter = 1 To SampleCount
         ' On rows 1, 1001, 2001 and so on, the loop yields to the UI and logs its progress.
         If RowCounter Mod 1000 = 1 Then
            Reporting.ProgressReporter.DoEvents()

            Reporting.NoteWriter.AppendText(_panel.RichTextBox_Notes, Reporting.StringTable.GetString(570922) & CStr(RowCounter))
         End If

         If Reporting.FilterEngine.IsRowAllowed(RowCounter) Then
            _cellKind = Reporting.ColumnWriter.FindBreak(RowCounter, _breakParams, _factors, _grid)

            If (_cellKind = _groupOneCode) Or (_cellKind = _groupTwoCode) Then
               Factor1Cell.Row = RowCounter
               CurrentValue = Reporting.CellWriter.GetValue(Factor1Cell)


               ' Only rows with a present Factor1Cell value contribute to the maximum.
               If Not Factor1Cell.IsMissing Then
                  _valueOne.Row = RowCounter
                  RowTemp = Reporting.CellWriter.GetValue(_valueOne)

                  If RowTemp > MaxT Then
                     MaxT = RowTemp
                  End If

               End If               ' Not Factor1Cell.IsMissing
            End If
         End If
      Next                           ' RowCounter
      ' This second pass relies on the MaxT found by the first pass.
      For RowCounter = 1 To SampleCount
         If RowCounter Mod 1000 = 1 Then
            Reporting.ProgressReporter.DoEvents()

            Reporting.NoteWriter.AppendText(_panel.RichTextBox_Notes, Reporting.StringTable.GetString(570922) & CStr(RowCounter))
         End If


         If Reporting.FilterEngine.IsRowAllowed(RowCounter) Then
            _cellKind = Reporting.ColumnWriter.FindBreak(RowCounter, _breakParams, _factors, _grid)
            If _cellKind = _groupOneCode Then
               Factor1Cell.Row = RowCounter
               CurrentValue = Reporting.CellWriter.GetValue(Factor1Cell)

               _valueOne.Row = RowCounter
               RowTemp = Reporting.CellWriter.GetValue(_valueOne)

               ' A row is kept when its _valueOne is between 1 and CurrentIndex inclusive. For
               ' example, with CurrentIndex 3 and MaxT 5, values 1, 2 and 3 are kept and 4 is not.
               If ((1 <= RowTemp And RowTemp <= CurrentIndex) And (CurrentIndex <= MaxT)) AndAlso Not Factor1Cell.IsMissing Then
                  With _looks(CurrentIndex)
                     .M1.N = .M1.N + 1
                     .X1(.M1.N) = CurrentValue
                     Labels1(.M1.N) = CStr(RowCounter)
                     ' Mean holds the running sum here and becomes a mean only after the division
                     ' below.
                     .M1.Mean = .M1.Mean + CurrentValue
                     .Look1(.M1.N) = RowTemp
                  End With           ' WITH _looks
               End If
            End If

            If _cellKind = _groupTwoCode Then
               Factor1Cell.Row = RowCounter
               CurrentValue = Reporting.CellWriter.GetValue(Factor1Cell)

               _valueOne.Row = RowCounter
               RowTemp = Reporting.CellWriter.GetValue(_valueOne)

               If ((1 <= RowTemp And CurrentIndex >= RowTemp) And (CurrentIndex <= MaxT)) AndAlso Not Factor1Cell.IsMissing Then
                  With _looks(CurrentIndex)
                     .M2.N = .M2.N + 1
                     .X2(.M2.N) = CurrentValue
                     Labels2(.M2.N) = CStr(RowCounter)
                     .M2.Mean = .M2.Mean + CurrentValue
                     .Look2(.M2.N) = RowTemp
                  End With           ' WITH _looks
               End If
            End If
         End If
      Next

      With _looks(CurrentIndex)
         ' The count is stored before the statistics, so slot 0 gets a count for this index
         ' whatever the group size.
         _looks(0).N1In(CurrentIndex) = .M1.N

         ' With one value the sum already equals the mean, so no division is done.
         If .M1.N = 1 Then
            .M1.SumSquares = 0
            .M1.Var = 0
            .M1.StdDev = 0
            .M1.SE = 0

         ' Example: values 2, 4 and 6 give mean 4, squared deviations 4, 0 and 4, SumSquares 8,
         ' Var 8/2 = 4 and StdDev 2.
         ElseIf .M1.N >= 2 Then
            .M1.Mean = .M1.Mean / .M1.N
            RowSS = 0

            For II = 1 To CInt(.M1.N)
               XT = -.M1.Mean
               ' Each value and the negated mean are passed to AddTotal, and the result is squared
               ' into RowSS.
               XX = Reporting.MathHelper.AddTotal(.X1(II), XT)
               X2 = XX

               RowSS = RowSS + XX * X2
            Next

            .M1.SumSquares = RowSS
            .M1.Var = RowSS / (.M1.N - 1)
            .M1.StdDev = Math.Sqrt(.M1.Var)
         Else
            .M1.StdDev = 0
            .M1.Var = 0
         End If
         ' ------------------
         _looks(0).N2In(CurrentIndex) = .M2.N
         If .M2.N = 1 Then
            .M2.SumSquares = 0
            .M2.Var = 0
            .M2.StdDev = 0
            .M2.SE = 0

         ElseIf .M2.N >= 2 Then
            .M2.Mean = .M2.Mean / .M2.N
            RowSS = 0

            For II = 1 To CInt(.M2.N)
               XT = -.M2.Mean
               XX = Reporting.MathHelper.AddTotal(.X2(II), XT)
               X2 = XX

               RowSS = RowSS + XX * X2
            Next

            .M2.SumSquares = RowSS
            .M2.Var = RowSS / (.M2.N - 1)
            .M2.StdDev = Math.Sqrt(.M2.Var)
         Else
            ' An empty second group is marked with the -1.7E+308 sentinel rather than with zero.
            .M2.StdDev = -1.7E+308
            .M2.Var = -1.7E+308
         End If

         If (.M1.N >= 1) And (.M2.N >= 1) Then
            .Dif.Mean = .M1.Mean - .M2.Mean
            .Diff = .M1.Mean - .M2.Mean
         Else
            .Dif.Mean = -1.7E+308
            .Diff = -1.7E+308
         End If

         ' The squared standard error sums SumSquares/(N-1)/N over each group with at least two
         ' values. With samples 2, 4, 6 and 1, 3 this is 8/2/3 + 2/1/2, about 2.333.
         .Dif.Var = 0

         If .M1.N >= 2 Then
            .Dif.Var = .M1.SumSquares / (.M1.N - 1) / .M1.N
         End If
         If .M2.N >= 2 Then
            .Dif.Var = .Dif.Var + .M2.SumSquares / (.M2.N - 1) / .M2.N
         End If

         If .Dif.StdDev <> -1.7E+308 Then
            ' Continuing the example, the standard error is about 1.528.
            .Dif.StdDev = Math.Sqrt(.Dif.Var)
         End If

         .SDdiff = .Dif.StdDev

         ' A zero standard error would divide by zero, and an empty group leaves no difference,
         ' so Z gets the sentinel instead.
         If .SDdiff > 0 AndAlso (.M1.N >= 1) AndAlso (.M2.N >= 1) Then
            ' Continuing the example, Diff is 4 - 2 = 2 and Z is about 1.309.
            .Z = .Diff / .SDdiff
         Else
            .Z = -1.7E+308
         End If
         ' --------
      End With      ' WITH _looks
   End Sub

#End Region
End Class
End Namespace
