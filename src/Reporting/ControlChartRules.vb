Namespace Reporting
Module ControlChartRules
    Public Sub ParseSampleText(ByRef text As String, ByRef isPresent As Integer, ByRef value As Double)
      text = Trim(text)
      ' -1 is the Visual Basic True value. Blank text gives isPresent 0 and value 0.
      If Len(text) > 0 Then isPresent = -1 Else isPresent = 0
      If isPresent <> 0 Then value = MathHelper.ParseDouble(text) Else value = 0
   End Sub
   '-----------------------------------------------------------------------------------------------------
   'Start Function SetUpRowsScanned
   Public Sub SetRowRange(ByRef maxRow As Integer, ByRef rowRange As ChartTypes.RowRangeType)
      'this function loads the entries of the row range, given that the method
      'was determined and the highest row is put in input - row.
      'This ensures that actual entries are available for data retrieval - it
      'does not necessarily correct the entries of rowlist - but it assures that
      'no scanning will go out of the bounds geven by input row.
      'In cases where rowrange.method=4 the values are checked for boundary errors
      'so as to ensure that scanning always stays within the boundary of [1,row]
      'The resulting segments are loaded in rowrange.First and Last
      Dim seg As Integer

      rowRange.NumSegments = 1
      ' Bounds are 0 to 1. Slot 1 holds the single segment that every method except 4 uses.
      ReDim rowRange.rFirst(1)
      ReDim rowRange.RLast(1)

      Select Case rowRange.Method
         'All
         Case 0
            rowRange.First = 1
            rowRange.Last = maxRow
         Case 1
            'FirstLast
            If rowRange.FirstRow <= rowRange.LastRow Then
               rowRange.First = rowRange.FirstRow
               rowRange.Last = rowRange.LastRow
            Else
               ' Reversed bounds are swapped, so FirstRow 20 and LastRow 5 scan rows 5 to 20.
               rowRange.First = rowRange.LastRow
               rowRange.Last = rowRange.FirstRow
            End If
            If rowRange.First < 1 Then rowRange.First = 1
            If rowRange.Last > maxRow Then rowRange.Last = maxRow
         Case 2
            'FirstN
            rowRange.First = 1
            ' FirstN with N 10 and maxRow 25 gives rows 1 to 10. N above maxRow is cut to maxRow.
            rowRange.Last = rowRange.N
            If rowRange.Last > maxRow Then rowRange.Last = maxRow
         Case 3
            'LastN
            rowRange.Last = maxRow
            ' LastN with maxRow 25 and N 10 gives rows 16 to 25. N above maxRow starts at row 1.
            rowRange.First = maxRow - rowRange.N + 1
            If rowRange.First < 1 Then rowRange.First = 1
         Case 4
            'Rowlist
            If Len(rowRange.rowList) < 1 Then Error 32004

            ' ParseBandLimits fills rFirst and RLast per segment and returns the segment count.
            ' maxRow is passed as text for the bounds check.
            rowRange.NumSegments = SpecParser.ParseBandLimits(rowRange.rowList, rowRange.rFirst, rowRange.RLast, _
               StringTable.GetString(923192), Trim(CStr(maxRow)))
            'load these values - first and last - which are sufficient since
            'just the entire range Will be scanned.
            rowRange.First = rowRange.rFirst(1)
            rowRange.Last = rowRange.RLast(1)
            ' First and Last become the span covering all segments. Segments 3-5 and 10-12 give 3
            ' to 12.
            For seg = 2 To rowRange.NumSegments
               If rowRange.First > rowRange.rFirst(seg) Then rowRange.First = rowRange.rFirst(seg)
               If rowRange.Last < rowRange.RLast(seg) Then rowRange.Last = rowRange.RLast(seg)
            Next seg
         Case Else
            rowRange.First = 1
            rowRange.Last = maxRow
      End Select

      ' Methods other than 4 mirror First and Last into segment 1, so callers can always read
      ' rFirst(1) and RLast(1).
      If rowRange.Method <> 4 Then
         rowRange.rFirst(1) = rowRange.First
         rowRange.RLast(1) = rowRange.Last
      End If
   End Sub
   '-----------------------------------------------------------------------------------------------------
   ' Within Start Regress Xbar Segments
   Public Sub FitSegmentRegression(ByRef segment As Integer, ByRef rowCount As Integer, ByRef statKind As Integer, ByRef useSD As Integer, ByRef xbars() As ChartTypes.Xbartype, ByRef intercept As Double, ByRef slope As Double, ByRef panel As FENBEFEN.PanelFrm)
      Dim pointCount As Integer, idx As Integer, value As Double, valueMean As Double, rowMean As Double, sxx As Double, sxy As Double, syy As Double, dx As Double
      valueMean = 0 : rowMean = 0 : sxx = 0 : sxy = 0 : syy = 0 : pointCount = 0
      For idx = 1 To rowCount
         ' Every 1000 rows the UI gets a chance to run and a progress note is appended.
         If idx Mod 1000 = 0 Then
            ProgressReporter.DoEvents()
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(idx))
         End If
         If xbars(idx).Segment = segment Then
            ' statKind 1 fits xbar and 99 fits SSTotal. Any other value fits Range, or SD when
            ' useSD is nonzero.
            If statKind = 1 Then
               value = xbars(idx).xbar
            ElseIf statKind = 99 Then
               value = xbars(idx).SSTotal
            ElseIf useSD = 0 Then
               value = xbars(idx).Range
            Else
               value = xbars(idx).SD
            End If
            ' -1.7E+308 marks a missing statistic. SSTotal points (statKind 99) are kept even when
            ' Count is 0.
            If (xbars(idx).Count > 0 Or statKind = 99) And value <> -1.7E+308 Then
               rowMean = rowMean + xbars(idx).Row
               valueMean = valueMean + value
               pointCount = pointCount + 1
            End If
         End If
      Next idx
      'don't allow constant or single lines. This function
      'only deals with most 1 line.
      If pointCount < 2 Then
         ' With fewer than two points, callers get a zero line, not the value mean.
         intercept = 0
         slope = 0
         Exit Sub
      End If
      ProgressReporter.DoEvents()
      rowMean = rowMean / pointCount
      valueMean = valueMean / pointCount
      For idx = 1 To rowCount
         If idx Mod 1000 = 0 Then
            ProgressReporter.DoEvents()
            NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(idx))
         End If
         If xbars(idx).Segment = segment Then
            Select Case statKind
             Case 1
               value = xbars(idx).xbar
             Case 99
               value = xbars(idx).SSTotal
             Case Else
                If useSD = 0 Then
                   value = xbars(idx).Range
                Else
                   value = xbars(idx).SD
                End If
            End Select
            If (xbars(idx).Count > 0 Or statKind = 99) And value <> -1.7E+308 Then
               dx = xbars(idx).Row - rowMean : value = value - valueMean
               sxx = sxx + dx * dx : sxy = sxy + dx * value
               syy = syy + value * value
            End If
         End If
      Next idx
      ProgressReporter.DoEvents()
      'calculate slope and intercept coefficients
      If sxx > 0 Then
         ' Least squares fit. For rows 1, 2, 3 with values 2, 4, 6: rowMean 2, valueMean 4, sxx 2,
         ' sxy 4, slope 2, intercept 0.
         slope = sxy / sxx : intercept = valueMean - slope * rowMean
      Else
         ' When every point has the same row, sxx is 0, so the line is flat at the mean instead of
         ' dividing by zero.
         intercept = valueMean : slope = 0
      End If
   End Sub
   'end  within regress Xbar Segments
   '-----------------------------------------------------------------------------------------------------
   ' Start Scan Estimate Znorms
   Public Sub ApplyChartRules(ByRef segment As Integer, ByRef row As Integer, ByRef column As Integer, ByRef parms As ChartTypes.QCXbarParmsType, ByRef centers(,) As Double, ByRef sigmas(,) As Double, ByRef rangeCenters(,) As Double, ByRef sdCenters(,) As Double, ByRef xbars() As ChartTypes.Xbartype, ByRef flags() As Integer, ByRef panel As FENBEFEN.PanelFrm)
      Dim lower3 As Double, upper3 As Double, lower2 As Double, upper2 As Double, center As Double, lower1 As Double, upper1 As Double, maCount As Double
      Dim stepIndex As Integer, countUp As Integer, countDown As Integer, pos As Integer, idx As Integer, limitWidth As Double
      Dim k As Integer, sigma As Double
      Dim value As Double

      ' Clears flags 1 to 7 before any early exit. 1 marks the upper side, -1 the lower side and 0
      ' no signal.
      ReDim flags(7)
      If xbars(row).Count = 0 Then Exit Sub
      If parms.ChartType = 1 Then
         If xbars(row).Count = 1 Then
            sigma = sigmas(segment, column)
         Else
            ' The standard error of a mean shrinks by the square root of the sample size. With
            ' sigma 2 and Count 4, the limits use 1.
            sigma = sigmas(segment, column) / Math.Sqrt(xbars(row).Count)
         End If

         ' FixedMeanInt picks column 1 or 0 of centers, whatever column is passed in.
         If parms.FixedMeanInt = 0 Then
            center = centers(segment, 1)
         Else
            center = centers(segment, 0)
         End If
      Else
         If parms.RangeChart = 0 Then
            center = rangeCenters(segment, column)
            ' Range and SD charts scale the base sigma by parms.d3mc or parms.f1mc instead of
            ' using it directly.
            sigma = sigmas(segment, column) * parms.d3mc
         Else
            center = sdCenters(segment, column)
            sigma = sigmas(segment, column) * parms.f1mc
         End If
      End If
      ' With center 10 and sigma 1, the bands are 9-11, 8-12 and 7-13.
      upper1 = center + sigma
      lower1 = center - sigma
      upper2 = center + sigma + sigma
      lower2 = center - sigma - sigma
      upper3 = center + sigma + sigma + sigma
      lower3 = center - sigma - sigma - sigma
      'Test 1: one point outside 3 sigmas
      If parms.ChartType = 1 Then
         If xbars(row).xbar > upper3 Then flags(1) = 1
         If xbars(row).xbar < lower3 Then flags(1) = -1

         'Test  1.5 Ewma outside sigma limits to ewma
         If parms.ShowEwmaXbar Then
            ' EwmaFirstFlag and yLastHold live in parms and carry over between calls, so rows must
            ' be passed in order. The first EWMA point is seeded from the center line. With Ewma
            ' 0.2, xbar 12 and center 10, the result is 0.2*12 + 0.8*10 = 10.4.
            If parms.EwmaFirstFlag = 0 Then
               parms.EwmaFirstFlag = 1
               xbars(row).Ewmaxbar = xbars(row).xbar * parms.Ewma + (1 - parms.Ewma) * center
            Else
               xbars(row).Ewmaxbar = xbars(row).xbar * parms.Ewma + (1 - parms.Ewma) * parms.yLastHold
            End If
            Call MathHelper.WidenRange(xbars(row).Ewmaxbar, parms.xewmamin, parms.xewmamax)
            ' Newma is raised before the limit is computed, so the first point uses exponent 4.
            ' With Ewma 0.2 that gives 1 - 0.8^4 = 0.5904 under the square root, times EwmaFactor.
            parms.Newma = parms.Newma + 1
            parms.EwmaAdjustment = Math.Sqrt(parms.EwmaFactor * _
               (1 - (1 - parms.Ewma) ^ (2 * parms.Newma + 2)))
            parms.EwmaAdjustment = parms.EwmaAdjustment * sigma * parms.PrimaryMult
            xbars(row).ExLimits.Lower = center - parms.EwmaAdjustment
            xbars(row).ExLimits.Upper = center + parms.EwmaAdjustment
            Call MathHelper.WidenRange(xbars(row).ExLimits.Upper, parms.xewmamin, parms.xewmamax)
            Call MathHelper.WidenRange(xbars(row).ExLimits.Lower, parms.xewmamin, parms.xewmamax)
            parms.yLastHold = xbars(row).Ewmaxbar
         End If
         'Test 2.2 	 moving average
         If parms.ShowMA Then
            'this is the moving average. We need to capture
            'the moving average AND the Limits. They may vary with the current
            'sample size...
            'the average may, in cases of deleted values, or segmented data,
            'have less observations than the maWidth. This is resolved by
            'dividing by the actual number include in the average
            'therefore it is critical that MaxStepMa (as well as xewmamax
            'have ALL the range of values considered for the scales, so they
            'will include Localy extremjs from the smoothing
            maCount = 0
            Dim maSum As Double
            maSum = 0
            'MA_xbar
            'reversed the order to avoid error with newly added row
            For k = 1 To parms.MaWidth
               ' The window counts back from the current row, so the current row is always the
               ' first member.
               idx = row - k + 1
               If idx > 0 Then
                  If Math.Abs(xbars(idx).Segment) = segment And xbars(idx).Count > 0 Then
                     maCount += 1
                     maSum += xbars(idx).xbar
                  End If
               End If
            Next k
            ' The sum is divided by the rows actually found, not by MaWidth. With MaWidth 5 at row
            ' 3, only rows 3, 2 and 1 exist, so maSum is divided by 3. Limits are set whenever
            ' maCount is above 0.
            If maCount > 0 Then
               xbars(row).MA = maSum / maCount
               Call MathHelper.WidenRange(xbars(row).MA, parms.MAmin, parms.MAmax)
               parms.Nma = parms.Nma + 1
               'load the limits ONLY if the average has two or more
               'averaging values. not necessary to test explicitly
               'for the lines that maCount<>0 - since dividing by zero
               'must generate an error.
               limitWidth = (sigma * parms.PrimaryMult) / Math.Sqrt(maCount)

               xbars(row).MaLimits.Lower = center - limitWidth
               'don't need to test for negative values - can't exist
               'in xbar charts - only rbar charts.
               xbars(row).MaLimits.Upper = center + limitWidth
               Call MathHelper.WidenRange(xbars(row).MaLimits.Upper, parms.MAmin, parms.MAmax)
               Call MathHelper.WidenRange(xbars(row).MaLimits.Lower, parms.MAmin, parms.MAmax)
            End If
         End If
      Else 'Range Chart
         If parms.RangeChart = 0 Then
            value = xbars(row).Range
         Else
            value = xbars(row).SD
         End If
         ' A negative value, including the -1.7E+308 missing marker, skips test 1 and the range
         ' EWMA.
         If value >= 0 Then
            If value > upper3 Then flags(1) = 1
            If value < lower3 Then flags(1) = -1

            'Test 1.5 (v2)	 Ewma Rbar
            If parms.ShowEwmaR Then
               parms.NewmaR = parms.NewmaR + 1
               ' The range EWMA shares EwmaFirstFlag and yLastHold with the mean EWMA, so each
               ' series is seeded from the center only while that flag is still 0.
               If parms.EwmaFirstFlag = 0 Then
                  parms.EwmaFirstFlag = 1
                  xbars(row).EwmaRbar = value * parms.Ewma + (1 - parms.Ewma) * center
               Else
                  xbars(row).EwmaRbar = value * parms.Ewma + (1 - parms.Ewma) * parms.yLastHold
               End If
               Call MathHelper.WidenRange(xbars(row).EwmaRbar, parms.REWMAmin, parms.REWMAmax)
               parms.EwmaAdjustment = Math.Sqrt(parms.EwmaFactor * _
                  (1 - (1 - parms.Ewma) ^ (2 * parms.NewmaR + 2)))
               parms.EwmaAdjustment = parms.EwmaAdjustment * sigma * parms.PrimaryMult
               xbars(row).ErLimits.Lower = center - parms.EwmaAdjustment
               ' A range or SD limit below zero has no meaning, so the lower limit is floored at 0
               ' before clamping.
               If xbars(row).ErLimits.Lower < 0 Then xbars(row).ErLimits.Lower = 0
               xbars(row).ErLimits.Upper = center + parms.EwmaAdjustment
               Call MathHelper.WidenRange(xbars(row).ErLimits.Upper, parms.REWMAmin, parms.REWMAmax)
               Call MathHelper.WidenRange(xbars(row).ErLimits.Lower, parms.REWMAmin, parms.REWMAmax)
               parms.yLastHold = xbars(row).EwmaRbar
            End If
         End If
      End If

      ' test 2: two of three points outside 2 sigmas
      'This is a window of three flags. If one of them is true
      'we check if another one is false, if it is, shift the window
      'and check the next time. If it is true - set the flag at central
      countUp = 0
      countDown = 0
      stepIndex = 0
      Do
         ' The window is the current row and the two before it. Empty rows or rows from other
         ' segments use up a slot without counting.
         pos = row - stepIndex
         If pos >= 1 Then  'make sure not row<0
            If xbars(pos).Count > 0 And Math.Abs(xbars(pos).Segment) = segment Then
               If parms.ChartType = 1 Then
                  If xbars(pos).xbar > upper2 Then countUp = countUp + 1
                  If xbars(pos).xbar < lower2 Then countDown = countDown + 1
               Else 'Range
                  If parms.RangeChart = 0 Then
                     value = xbars(pos).Range
                  Else
                     value = xbars(pos).SD
                  End If
                  If value > -1.7E+308 Then
                     If value > upper2 Then countUp = countUp + 1
                     If value < lower2 Then countDown = countDown + 1
                  End If
               End If
            End If
         End If
         stepIndex = stepIndex + 1
      Loop While stepIndex <= 2
      If countUp >= 2 Then flags(2) = 1
      If countDown >= 2 Then flags(2) = -1

      'test 3: four of five points outside 1 sigmas
      countUp = 0
      countDown = 0
      stepIndex = 0
      Do
         ' Five rows, from row back to row-4, with four needed on one side.
         pos = row - stepIndex
         If pos >= 1 Then 'make sure not row<0
            If xbars(pos).Count > 0 And Math.Abs(xbars(pos).Segment) = segment Then
               If parms.ChartType = 1 Then
                  If xbars(pos).xbar > upper1 Then countUp = countUp + 1
                  If xbars(pos).xbar < lower1 Then countDown = countDown + 1
               Else
                  If parms.RangeChart = 0 Then
                     value = xbars(pos).Range
                  Else
                     value = xbars(pos).SD
                  End If
                  If value > -1.7E+308 Then
                     If value > upper1 Then countUp = countUp + 1
                     If value < lower1 Then countDown = countDown + 1
                  End If
               End If
            End If
         End If
         stepIndex = stepIndex + 1
      Loop While stepIndex <= 4
      If countUp >= 4 Then flags(3) = 1
      If countDown >= 4 Then flags(3) = -1

      'test 4: nine points on one side of the mean
      countUp = 0
      countDown = 0
      stepIndex = 0
      Do
         ' Needs row 8 or later. The window is eight rows, and all eight must lie on one side of
         ' the center.
         If row < 8 Then Exit Do
         pos = row - stepIndex
         If pos >= 1 Then
            If xbars(pos).Count > 0 And Math.Abs(xbars(pos).Segment) = segment Then
               If parms.ChartType = 1 Then
                  If xbars(pos).xbar > center Then countUp = countUp + 1
                  If xbars(pos).xbar < center Then countDown = countDown + 1
               Else
                  If parms.RangeChart = 0 Then
                     value = xbars(pos).Range
                  Else
                     value = xbars(pos).SD
                  End If
                  If value > -1.7E+308 Then
                     If value > center Then countUp = countUp + 1
                     If value < center Then countDown = countDown + 1
                  End If
               End If
            End If
         End If

         ' Once points are seen on both sides, nine on one side can no longer happen, so the scan
         ' stops early.
         If countUp > 0 And countDown > 0 Then Exit Do
         stepIndex = stepIndex + 1
      Loop While stepIndex <= 7
      If countUp >= 8 Then flags(4) = 1
      If countDown >= 8 Then flags(4) = -1

      'test 5: fifteen central lines
      countUp = 0
      stepIndex = 0
      Do
         ' Needs row 15 or later, and fifteen consecutive points strictly inside the 1 sigma band.
         If row < 15 Then Exit Do
         pos = row - stepIndex
         If pos >= 1 Then
            If xbars(pos).Count > 0 And Math.Abs(xbars(pos).Segment) = segment Then
               If parms.ChartType = 1 Then
                  If xbars(pos).xbar < upper1 And xbars(pos).xbar > lower1 Then countUp = countUp + 1
               Else
                  If parms.RangeChart = 0 Then
                     value = xbars(pos).Range
                  Else
                     value = xbars(pos).SD
                  End If
                  If value > -1.7E+308 AndAlso (value < upper1 And value > lower1) Then countUp = countUp + 1
               End If
            End If
         End If
         ' A run must be unbroken. A row that is empty, from another segment or inside the limits
         ' ends the count, because countUp then falls behind stepIndex + 1.
         If countUp <> stepIndex + 1 Then Exit Do
         stepIndex = stepIndex + 1
      Loop While stepIndex <= 14
      If countUp >= 15 Then flags(5) = 1

      'test 6: eight points outside 1 sigma
      countUp = 0
      stepIndex = 0
      Do
         If row < 8 Then Exit Do
         pos = row - stepIndex
         If pos >= 1 Then
            If xbars(pos).Count > 0 And Math.Abs(xbars(pos).Segment) = segment Then
               If parms.ChartType = 1 Then
                  If xbars(pos).xbar > upper1 Or xbars(pos).xbar < lower1 Then countUp = countUp + 1
               Else
                  If parms.RangeChart = 0 Then
                     value = xbars(pos).Range
                  Else
                     value = xbars(pos).SD
                  End If
                  If value > -1.7E+308 AndAlso _
                    (value > upper1 Or value < lower1) Then countUp = countUp + 1
               End If
            End If
         End If
         ' Same unbroken-run rule as test 5: eight consecutive rows, each outside the 1 sigma band
         ' on either side.
         If countUp <> stepIndex + 1 Then Exit Do
         stepIndex = stepIndex + 1
      Loop While stepIndex <= 7
      If countUp >= 8 Then flags(6) = 1

      'test 7: three successive increases
      If row > 5 Then 'result not disponible
         countUp = 0
         countDown = 0
         Dim prevValue As Double

         ' Six consecutive pairs from row-5 to row are compared, and all six must move the same
         ' way.
         For pos = row - 5 To row
            If pos >= 2 Then     'loops only if row>1
               If xbars(pos).Count > 0 And xbars(pos - 1).Count > 0 Then
                  If parms.ChartType = 1 Then
                     If xbars(pos).xbar > xbars(pos - 1).xbar Then countUp = countUp + 1
                     If xbars(pos).xbar < xbars(pos - 1).xbar Then countDown = countDown + 1
                  Else 'Is Range chart
                     If parms.RangeChart = 0 Then
                        value = xbars(pos).Range
                        prevValue = xbars(pos - 1).Range
                     Else
                        value = xbars(pos).SD
                        prevValue = xbars(pos - 1).SD
                     End If
                     If value > -1.7E+308 Then
                        If value > prevValue Then countUp = countUp + 1
                        If value < prevValue Then countDown = countDown + 1
                     End If
                  End If
               End If
            End If
         Next pos
         If countUp >= 6 Then flags(7) = 1
         If countDown >= 6 Then flags(7) = -1
      End If
   End Sub
End Module
End Namespace
