' Derives repeated-measures sphericity diagnostics for each within-subject term and writes them,
' together with the analysis-of-variance results, as formatted report sections.
' ComputeLinkageStatistics drives the calculation. For each qualifying term it averages every
' subject's observations into cell means and builds per-group and pooled covariance matrices. It
' passes these to BuildContrastMatrix, ComputeCorrectedStatistic, ComputeDesignCriteria and the
' DecompositionRoutines calls, and stores the results in the records array. The five Write subs
' then print tables through ReportPrinter from the per-term arrays and, except
' WriteSummarySections, from records, so records must be filled before those writers run. Each
' writer resets the shared ReportSettings.PageLayout.OutputWidth and header.FirstSectionTitle, and
' prints its headings only when the first qualifying row is reached.
Namespace Reporting
Module SectionReports

   'Computes the lower-bound, Geisser-Greenhouse and Huynh-Feldt epsilons
   Sub ComputeDesignCriteria(ByRef numFactors As Integer, _
                             ByRef size As Integer, _
                             ByRef subjects As Double, _
                             ByRef groups As Integer, _
                             ByRef cov(,,) As Double, _
                             ByRef lowerBound As Double, _
                             ByRef epsGG As Double, _
                             ByRef epsHF As Double)

      ' Reads only the group-0 slice cov(0, 1..size, 1..size), which the caller fills with the
      ' pooled covariance, and returns its results through the ByRef outputs. With one factor the
      ' slice is the raw k-by-k cell covariance, and the Greenhouse-Geisser epsilon comes from its
      ' grand mean, diagonal mean and row means with dfK = k − 1. Otherwise the slice is treated
      ' as a matrix already in contrast space and dfK = size. The lower bound and Huynh-Feldt
      ' values are then derived from dfK and epsGG.
      Dim den As Double
      Dim num As Double
      Dim row As Integer
      Dim col As Integer
      Dim sumAll As Double
      Dim sumDiag As Double
      Dim k As Double
      Dim dfK As Double
      Dim kSq As Double
      Dim diagSum As Double
      Dim sumSqTotal As Double

      ' Single-factor branch: one pass collects the diagonal sum, the sum of all entries, the sum
      ' of squared entries and, per row, the row mean, so no second sweep over cov is needed.
      If numFactors = 1 Then
         sumAll = 0
         sumDiag = 0
         Dim sumSq As Double
         Dim rowMean As Double
         Dim sumRowMeanSq As Double = 0
         sumSq = 0
         For row = 1 To size
            sumDiag = sumDiag + cov(0, row, row)
            rowMean = 0
            For col = 1 To size
               rowMean = rowMean + cov(0, row, col)
               sumAll = sumAll + cov(0, row, col)
               sumSq = sumSq + cov(0, row, col) * cov(0, row, col)
            Next col
            ' Dividing by size turns the row total into the row mean; sumRowMeanSq accumulates the
            ' squares of these means for the denominator below.
            rowMean = rowMean / size
            sumRowMeanSq = sumRowMeanSq + rowMean * rowMean
         Next row
         ' k, kSq and dfK are the level count, its square and k − 1; dfK is also used by the
         ' lower-bound and Huynh-Feldt steps after the If.
         k = size
         kSq = k * k
         dfK = k - 1
         ' After these two divisions sumAll is the mean of all k² entries and sumDiag the mean of
         ' the k diagonal entries.
         sumAll = sumAll / kSq
         sumDiag = sumDiag / k
         ' Worked example with the 3-by-3 identity: sumDiag = 1 and sumAll = 3/9 = 1/3, so num = 9
         ' × (2/3)² = 4. sumSq = 3 and each row mean is 1/3, so sumRowMeanSq = 1/3 and den = 2 ×
         ' (3 − 2 + 1) = 4. That gives epsGG = 1, the value for a spherical matrix.
         num = kSq * (sumDiag - sumAll) ^ 2
         den = dfK * (sumSq - 2 * k * sumRowMeanSq + kSq * sumAll * sumAll)
         If den <> 0 Then
            epsGG = num / den
         Else
            ' −1.7E+308 serves as the undefined marker here; the Huynh-Feldt step below tests for
            ' it and skips its calculation, so a zero denominator never leads to a division.
            epsGG = -1.7E+308
         End If
      Else
         ' Multi-factor branch: only the trace and the sum of squared entries are needed, because
         ' epsilon here is trace² / (size × Σ entries²).
         diagSum = 0
         sumSqTotal = 0
         For row = 1 To size
            diagSum = diagSum + cov(0, row, row)
            For col = 1 To size
               sumSqTotal = sumSqTotal + cov(0, row, col) * cov(0, row, col)
            Next col
         Next row
         ' dfK is the matrix size itself here, e.g. 2 for a 2-by-2 contrast-space matrix, which
         ' gives a lower bound of 0.5.
         dfK = size
         If sumSqTotal <> 0 Then
            ' Example: for diag(3, 1), diagSum = 4 and sumSqTotal = 10, so epsGG = 4 / 2 × 4 / 10
            ' = 0.8; the identity of any size gives exactly 1. An all-zero matrix takes the
            ' sentinel branch instead.
            epsGG = diagSum / size * diagSum / sumSqTotal
         Else
            epsGG = -1.7E+308
         End If
      End If

      ' The lower-bound epsilon is 1 / dfK, e.g. 0.5 for three levels in the single-factor branch;
      ' a non-positive dfK (a single level, or size 0) reports 0 instead of dividing.
      If dfK > 0 Then
         lowerBound = 1 / dfK
      Else
         lowerBound = 0
      End If

      ' Huynh-Feldt is derived only from a defined epsGG and a positive subject count; otherwise
      ' epsHF keeps whatever value the caller passed in. It equals (N·dfK·ε − 2) / (dfK·(N −
      ' groups − dfK·ε)).
      If subjects > 0 And epsGG <> -1.7E+308 Then
         num = subjects * dfK * epsGG - 2
         den = subjects - groups - dfK * epsGG
         ' When this denominator is zero the division is skipped and epsHF again keeps its
         ' incoming value, though the cap below still applies to it.
         If den <> 0 Then
            epsHF = num / (dfK * den)
         End If
         ' The estimate can exceed 1 and is capped there. With the 3-by-3 identity (ε = 1, dfK =
         ' 2), 12 subjects and 2 groups, num = 22 and den = 8, so 22 / 16 = 1.375 becomes 1.
         If epsHF > 1 Then
            epsHF = 1
         End If
      End If
   End Sub

   'Builds the orthonormal contrast matrix for one, two or three factors
   Sub BuildContrastMatrix(ByRef numFactors As Integer, _
                           ByRef levels() As Integer, _
                           ByRef rows As Integer, _
                           ByRef cols As Integer, _
                           ByRef contrast(,) As Double)

      ' Returns, through rows, cols and contrast, an orthonormal contrast matrix whose rows each
      ' sum to zero. One factor is built directly; two or three factors are built by recursive
      ' single-factor calls combined with MatrixPrinter.KroneckerProduct. Arrays are 1-based:
      ' contrast is sized (rows, cols) and index 0 is left unused, and levels is read from index 1
      ' upward with one entry per factor.
      Dim norm As Double
      Dim mat1(,) As Double
      Dim mat2(,) As Double
      Dim mat3(,) As Double
      Dim matTemp(,) As Double
      Dim row As Integer
      Dim k As Integer
      Dim pos As Integer
      Dim col As Integer
      ' Scratch levels array for the recursive single-factor calls; only element 1 is set before
      ' each call, so its other slots are never read.
      Dim subLevels(numFactors) As Integer
      Dim cols1 As Integer
      Dim cols2 As Integer
      Dim cols3 As Integer
      Dim colsTemp As Integer
      Dim rows1 As Integer
      Dim rows2 As Integer
      Dim rows3 As Integer
      Dim rowsTemp As Integer

      Select Case numFactors
         Case 1
            ' One factor with L levels yields L − 1 rows of L columns; a factor with a single
            ' level gives zero rows and the loop below does not run.
            cols = levels(1)
            rows = cols - 1
            ReDim contrast(rows, cols)
            k = cols
            pos = 0
            ' Row r has zeros in the columns before r, −k in column r and 1 in each of the k = L −
            ' r later columns, so it sums to zero. Dividing by sqrt(k + k²) gives unit length,
            ' since cols − row equals k. For L = 3, row 1 is (−2, 1, 1)/√6 and row 2 is (0, −1,
            ' 1)/√2, and the two rows are also orthogonal.
            For row = 1 To cols - 1
               k = k - 1
               pos = pos + 1
               norm = Math.Sqrt(cols - row + k * k)
               For col = 1 To cols
                  ' pos equals row, so this comparison places the leading zeros, the negative
                  ' pivot and the trailing equal weights.
                  If pos > col Then
                     contrast(row, col) = 0
                  ElseIf pos = col Then
                     contrast(row, col) = -k / norm
                  Else
                     contrast(row, col) = 1 / norm
                  End If
               Next col
            Next row
         ' Each factor's matrix is built separately and then combined. The second factor's matrix
         ' is passed first, and swapping the two operands of a Kronecker product changes the
         ' column order of the result.
         Case 2
            subLevels(1) = levels(1)
            ' rows1, cols1 and mat1 are filled by the recursive call; the later calls reuse
            ' subLevels after overwriting element 1.
            BuildContrastMatrix(1, subLevels, rows1, cols1, mat1)
            subLevels(1) = levels(2)
            BuildContrastMatrix(1, subLevels, rows2, cols2, mat2)
            MatrixPrinter.KroneckerProduct(rows2, cols2, mat2, rows1, cols1, mat1, rows, cols, contrast)
         Case 3
            subLevels(1) = levels(1)
            BuildContrastMatrix(1, subLevels, rows1, cols1, mat1)
            subLevels(1) = levels(2)
            BuildContrastMatrix(1, subLevels, rows2, cols2, mat2)
            subLevels(1) = levels(3)
            BuildContrastMatrix(1, subLevels, rows3, cols3, mat3)
            ' Three factors combine in two steps: the second and first factors' matrices form an
            ' intermediate product, which is then combined with the third factor's matrix passed
            ' first.
            MatrixPrinter.KroneckerProduct(rows2, cols2, mat2, rows1, cols1, mat1, rowsTemp, colsTemp, matTemp)
            MatrixPrinter.KroneckerProduct(rows3, cols3, mat3, rowsTemp, colsTemp, matTemp, rows, cols, contrast)
      End Select
   End Sub

   'Mauchly's test of sphericity
   Sub ComputeCorrectedStatistic(ByRef subjects As Double, _
                                 ByRef groups As Integer, _
                                 ByRef p As Integer, _
                                 ByRef cols As Integer, _
                                 ByRef cov(,,) As Double, _
                                 ByRef w As Double, _
                                 ByRef chiSquare As Double, _
                                 ByRef df As Double, _
                                 ByRef prob As Double)

      ' Copies the p-by-p pooled block cov(0, 1..p, 1..p) into a fresh 1-based matrix,
      ' accumulating the trace in the same pass, so the in-place inversion works on the copy and
      ' not on cov. W is the value returned in det divided by the p-th power of the mean diagonal.
      ' The chi-square applies the usual small-sample correction and has (p − 1)(p + 2)/2 degrees
      ' of freedom.
      Dim det As Double
      Dim row As Integer
      Dim col As Integer
      Dim correction As Double
      Dim mat(,) As Double
      Dim trace As Double = 0

      ReDim mat(p, p)
      For row = 1 To p
         trace = trace + cov(0, row, row)
         For col = 1 To p
            mat(row, col) = cov(0, row, col)
         Next col
      Next row

      ' det is passed ByRef, and its value after this call is used as the determinant of the
      ' copied matrix; ReportSettings.Epsilon is handed to the inversion routine.
      MatrixPrinter.InvertMatrixInPlace(mat, p, det, ReportSettings.Epsilon)
      ' trace now holds |trace / p|^p. Example: for diag(3, 1) with p = 2, the mean diagonal is 2
      ' and this gives 4; with det = 3, W = 0.75. A zero trace would leave the ratio undefined, so
      ' W falls back to 1.
      trace = Math.Abs(trace / p) ^ p
      If trace > 0 Then
         w = det / trace
      Else
         w = 1
      End If

      ' The correction factor is 1 − (2p² + p + 2) / (6p(N − g)); with p = 2, N = 12 subjects and
      ' g = 2 groups it is 1 − 12/120 = 0.9. Without more subjects than groups it is 0, which
      ' makes the chi-square below 0 as well.
      If subjects - groups > 0 Then
         correction = 1 - (2.0 * p * p + p + 2) / (6.0 * p * (subjects - groups))
      Else
         correction = 0
      End If

      ' (p − 1)(p + 2) is always even, so the degrees of freedom are whole numbers: p = 2 gives 2
      ' and p = 1 gives 0.
      df = (p - 1) * (p + 2) / 2

      ' Continuing the example, −10 × 0.9 × ln(0.75) ≈ 2.59. A non-positive W, for which the
      ' logarithm is undefined, reports a chi-square of 0.
      If w > 0 Then
         chiSquare = -(subjects - groups) * correction * Math.Log(w)
      Else
         chiSquare = 0
      End If

      ' The probability is the upper tail of the chi-square distribution; with no degrees of
      ' freedom (p = 1) the probability is reported as 1.
      If df > 0 Then
         prob = 1 - NormalDistribution.ChiSquareCdf(chiSquare, df)
      Else
         prob = 1
      End If
   End Sub

   'Computes the repeated-measures statistics of each within-subject term
   Sub ComputeLinkageStatistics(ByRef model As Factors.AnalysisModel, _
                                ByRef data() As Factors.MarkerData, _
                                ByRef terms(,) As String, _
                                ByRef levels() As Integer, _
                                ByRef records() As Factors.SubjectRecord, _
                                ByRef panel As FENBEFEN.PanelFrm)

      ' records is recreated without Preserve and indexed by term number 1..NumTerms, so nothing
      ' from an earlier run survives.
      ReDim records(model.NumTerms + 1)
      Dim errorCode As Integer
      Dim cellCounts() As Double
      Dim contrast(,) As Double
      Dim decompB(,) As Double
      Dim decompA(,) As Double
      Dim transformed(,,) As Double
      Dim valueC As Double
      Dim repeatedCount As Integer
      Dim grp As Integer
      Dim valueB As Double
      Dim groupCounts() As Integer
      Dim valueA As Double
      Dim totalSubjects As Double
      Dim fac As Integer
      Dim slot As Integer
      Dim pos As Integer
      Dim cell As Integer
      Dim col As Integer
      Dim row As Integer
      Dim vecB() As Double
      Dim vecA() As Double
      Dim count As Double
      Dim contrastCols As Integer
      Dim extraA As Integer
      Dim extraB As Integer
      Dim numFactors As Integer
      Dim contrastRows As Integer
      Dim cellCount As Integer
      Dim subject As Integer
      Dim colSums(,,) As Double
      Dim rowSums(,,) As Double
      Dim term As Integer
      Dim factorLetters As String
      Dim crossSums(,,) As Double
      Dim pairCounts(,,) As Double
      Dim i1 As Integer
      Dim i2 As Integer
      Dim i3 As Integer
      Dim withinIndex(3) As Integer
      Dim factorOrder() As Integer
      Dim cellIndex(3) As Integer
      Dim cellMeans() As Double
      Dim dims() As Integer
      Dim remaining() As Integer

      ' withinIndex maps the within-factor ordinal 1..NumWithinFactors to its overall factor
      ' number, which follows the between factors: with one between factor and two within factors
      ' it holds 2 and 3.
      For fac = 1 To 3
         If fac <= model.NumWithinFactors Then
            withinIndex(fac) = fac + model.NumBetweenFactors
         End If
      Next fac

      ' repeatedCount counts terms whose label contains the marker string; the label style decides
      ' which string-table entry is the marker, and pos records where the marker was found.
      repeatedCount = 0
      For term = 1 To model.NumTerms
         If model.TermLabelStyle >= 1 Then
            pos = InStr(terms(term, 0), StringTable.GetString(37189))
         Else
            pos = InStr(terms(term, 0), StringTable.GetString(2626))
         End If

         If pos > 0 Then
            repeatedCount = repeatedCount + 1
            ' Only the second and later marked terms are analysed here; the first one only
            ' increments the counter and gets no record fields set.
            If repeatedCount > 1 Then
               ' The term label is appended to the notes box, and ProgressReporter.DoEvents is
               ' called before the per-subject pass for this term.
               NoteWriter.AppendText(panel.RichTextBox_Notes, StringTable.GetString(907340) & terms(term, 0))
               ProgressReporter.DoEvents()
               ' HasRepeated = 1 is the flag the report writers check to choose which terms appear
               ' in the sphericity and multivariate tables and which error terms get
               ' epsilon-adjusted values.
               records(term).HasRepeated = 1
               records(term).Label = terms(term, 0)

               ' factorLetters is the run of factor letters in the label. When TermLabelStyle is 1
               ' or more, it is the characters from position 2 up to just before the marker, so a
               ' marker at position 4 yields characters 2 and 3. Otherwise it is everything after
               ' the first character.
               If model.TermLabelStyle >= 1 Then
                  factorLetters = Mid(terms(term, 0), 2, pos - 2)
               Else
                  factorLetters = Right(terms(term, 0), Len(terms(term, 0)) - 1)
               End If
               ' Each letter stands for one factor, so the letter count is the number of factors
               ' in the term; the Select Case blocks below handle 1, 2, and anything else as 3.
               numFactors = Len(factorLetters)

               ' factorOrder lists overall factor numbers: first the term's own factors in label
               ' order, then the remaining within factors. remaining starts as a copy of
               ' withinIndex, and its entries are zeroed as they are used.
               ReDim factorOrder(3)
               ReDim remaining(3)
               For fac = 1 To model.NumWithinFactors
                  remaining(fac) = withinIndex(fac)
               Next fac

               cellCount = 1
               For fac = 1 To numFactors
                  ' Asc(letter) − 64 turns capital A, B and C into factor numbers 1, 2 and 3,
                  ' matching the numbering of levels() and withinIndex.
                  factorOrder(fac) = Asc(Mid(factorLetters, fac, 1)) - 64
                  For slot = 1 To model.NumWithinFactors
                     If factorOrder(fac) = remaining(slot) Then
                        remaining(slot) = 0
                        Exit For
                     End If
                  Next slot
                  ' cellCount is the number of cells of the term alone, e.g. levels 3 and 2 give
                  ' 6; the other within factors are averaged into these cells and do not add
                  ' cells.
                  cellCount = cellCount * levels(factorOrder(fac))
               Next fac

               'Remaining within factors follow the factors of the term
               For fac = numFactors + 1 To model.NumWithinFactors
                  ' Taking the first unused slot each time keeps the leftover within factors in
                  ' their original order.
                  For slot = 1 To model.NumWithinFactors
                     If remaining(slot) > 0 Then
                        factorOrder(fac) = remaining(slot)
                        remaining(slot) = 0
                        Exit For
                     End If
                  Next slot
               Next fac

               ' Index 0 of every per-group array holds totals: groupCounts(0) counts all
               ' subjects, and crossSums(0) and pairCounts(0) receive the pooled values later. All
               ' four arrays are recreated for each term, so no sums carry over from the previous
               ' term.
               ReDim groupCounts(model.NumGroups)
               ReDim crossSums(model.NumGroups, cellCount, cellCount)
               ReDim pairCounts(model.NumGroups, cellCount, cellCount)
               ReDim rowSums(model.NumGroups, cellCount, cellCount)
               ReDim colSums(model.NumGroups, cellCount, cellCount)

               ' cellMeans and cellCounts are cleared for each subject; per cell they first
               ' collect the sum and the number of observations over every combination of the
               ' remaining factors.
               For subject = 1 To model.NumSubjects
                  ReDim cellMeans(cellCount)
                  ReDim cellCounts(cellCount)
                  ' The subject's group number indexes all the per-group arrays, so it must not
                  ' exceed NumGroups.
                  grp = data(subject).Group
                  groupCounts(grp) = groupCounts(grp) + 1
                  groupCounts(0) = groupCounts(0) + 1

                  Select Case numFactors
                     Case 1
                        ' With a single within factor the term's letter is that factor, so its
                        ' level index goes straight into the first subscript of Counts and Sums.
                        If model.NumWithinFactors = 1 Then
                           cell = 0
                           For i1 = 1 To levels(factorOrder(1))
                              cell = cell + 1
                              If data(subject).Counts(i1, 1, 1) > 0 Then
                                 cellMeans(cell) = cellMeans(cell) + data(subject).Sums(i1, 1, 1)
                                 cellCounts(cell) = cellCounts(cell) + data(subject).Counts(i1, 1, 1)
                              End If
                           Next i1
                        ElseIf model.NumWithinFactors = 2 Then
                           ' Two within factors but a one-factor term: cell advances only in the
                           ' outer loop, so all levels of the other within factor are summed into
                           ' the same cell.
                           cell = 0
                           For i1 = 1 To levels(factorOrder(1))
                              cell = cell + 1
                              For i2 = 1 To levels(factorOrder(2))
                                 ' factorOrder(n) − NumBetweenFactors is the within position (1 to
                                 ' 3) of that factor, so cellIndex puts the loop indices back into
                                 ' the storage order of Counts and Sums. Example: with one between
                                 ' factor and term C over within factors B and C, factorOrder =
                                 ' (3, 2). So i1 lands in cellIndex(2) and i2 in cellIndex(1), and
                                 ' the code reads Counts(i2, i1, 1).
                                 cellIndex(factorOrder(1) - model.NumBetweenFactors) = i1
                                 cellIndex(factorOrder(2) - model.NumBetweenFactors) = i2
                                 count = data(subject).Counts(cellIndex(1), cellIndex(2), 1)
                                 If count > 0 Then
                                    cellMeans(cell) = cellMeans(cell) + data(subject).Sums(cellIndex(1), cellIndex(2), 1)
                                    cellCounts(cell) = cellCounts(cell) + count
                                 End If
                              Next i2
                           Next i1
                        Else
                           cell = 0
                           For i1 = 1 To levels(factorOrder(1))
                              cell = cell + 1
                              For i2 = 1 To levels(factorOrder(2))
                                 For i3 = 1 To levels(factorOrder(3))
                                    cellIndex(factorOrder(1) - model.NumBetweenFactors) = i1
                                    cellIndex(factorOrder(2) - model.NumBetweenFactors) = i2
                                    cellIndex(factorOrder(3) - model.NumBetweenFactors) = i3
                                    count = data(subject).Counts(cellIndex(1), cellIndex(2), cellIndex(3))
                                    If count > 0 Then
                                       cellMeans(cell) = cellMeans(cell) + data(subject).Sums(cellIndex(1), cellIndex(2), cellIndex(3))
                                       cellCounts(cell) = cellCounts(cell) + count
                                    End If
                                 Next i3
                              Next i2
                           Next i1
                        End If
                     Case 2
                        ' A two-factor term over exactly two within factors reads Counts and Sums
                        ' directly. Cells are numbered with the first factor outermost: cell = (i1
                        ' − 1) × (levels of the second factor) + i2.
                        If model.NumWithinFactors = 2 Then
                           cell = 0
                           For i1 = 1 To levels(factorOrder(1))
                              For i2 = 1 To levels(factorOrder(2))
                                 cell = cell + 1
                                 If data(subject).Counts(i1, i2, 1) > 0 Then
                                    cellMeans(cell) = cellMeans(cell) + data(subject).Sums(i1, i2, 1)
                                    cellCounts(cell) = cellCounts(cell) + data(subject).Counts(i1, i2, 1)
                                 End If
                              Next i2
                           Next i1
                        Else
                           ' With three within factors, cell advances once per (i1, i2) pair and
                           ' the third factor's levels are summed into it.
                           cell = 0
                           For i1 = 1 To levels(factorOrder(1))
                              For i2 = 1 To levels(factorOrder(2))
                                 cell = cell + 1
                                 For i3 = 1 To levels(factorOrder(3))
                                    cellIndex(factorOrder(1) - model.NumBetweenFactors) = i1
                                    cellIndex(factorOrder(2) - model.NumBetweenFactors) = i2
                                    cellIndex(factorOrder(3) - model.NumBetweenFactors) = i3
                                    count = data(subject).Counts(cellIndex(1), cellIndex(2), cellIndex(3))
                                    If count > 0 Then
                                       cellMeans(cell) = cellMeans(cell) + data(subject).Sums(cellIndex(1), cellIndex(2), cellIndex(3))
                                       cellCounts(cell) = cellCounts(cell) + count
                                    End If
                                 Next i3
                              Next i2
                           Next i1
                        End If
                     ' A three-factor term covers every within factor, so the storage subscripts
                     ' are used directly, with cell running over i1 outermost, then i2, then i3.
                     Case Else
                        cell = 0
                        For i1 = 1 To levels(factorOrder(1))
                           For i2 = 1 To levels(factorOrder(2))
                              For i3 = 1 To levels(factorOrder(3))
                                 cell = cell + 1
                                 If data(subject).Counts(i1, i2, i3) > 0 Then
                                    cellMeans(cell) = cellMeans(cell) + data(subject).Sums(i1, i2, i3)
                                    cellCounts(cell) = cellCounts(cell) + data(subject).Counts(i1, i2, i3)
                                 End If
                              Next i3
                           Next i2
                        Next i1
                  End Select

                  ' Sums become means. A cell with no observations for this subject gets the
                  ' −1.7E+308 sentinel, which excludes it from every pair in the accumulation
                  ' below.
                  For cell = 1 To cellCount
                     If cellCounts(cell) > 0 Then
                        cellMeans(cell) = cellMeans(cell) / cellCounts(cell)
                     Else
                        cellMeans(cell) = -1.7E+308
                     End If
                  Next cell

                  ' Only the upper triangle (col ≥ row) is accumulated. A subject may lack some
                  ' cells, so each pair keeps its own sums of row values, column values and
                  ' cross-products, plus its own subject count. Each covariance therefore uses
                  ' exactly the subjects that have both cells.
                  For row = 1 To cellCount
                     If cellMeans(row) <> -1.7E+308 Then
                        For col = row To cellCount
                           If cellMeans(col) <> -1.7E+308 Then
                              rowSums(grp, row, col) = rowSums(grp, row, col) + cellMeans(row)
                              colSums(grp, row, col) = colSums(grp, row, col) + cellMeans(col)
                              crossSums(grp, row, col) = crossSums(grp, row, col) + cellMeans(row) * cellMeans(col)
                              pairCounts(grp, row, col) = pairCounts(grp, row, col) + 1
                           End If
                        Next col
                     End If
                  Next row
               Next subject

               'Covariance matrix of each group, pooled in group 0
               For grp = 1 To model.NumGroups
                  For row = 1 To cellCount
                     For col = row To cellCount
                        ' Pairs observed in fewer than two subjects of a group are left unscaled
                        ' and add nothing to the pooled total.
                        If pairCounts(grp, row, col) > 1 Then
                           ' This turns the raw cross-product sum into the centred sum Σxy −
                           ' ΣxΣy/n. Example: three subjects with row means 1, 2, 3 and column
                           ' means 2, 4, 6 give 28 − 6 × 12 / 3 = 4, and the division below then
                           ' gives a covariance of 2.
                           crossSums(grp, row, col) = crossSums(grp, row, col) - rowSums(grp, row, col) * colSums(grp, row, col) / pairCounts(grp, row, col)
                           ' The pooled slot gathers each group's degrees of freedom (n − 1) and
                           ' its centred sum before the group's own entry is divided, so the
                           ' pooled value ends up as the summed within-group sums over the summed
                           ' degrees of freedom.
                           pairCounts(0, row, col) = pairCounts(0, row, col) + pairCounts(grp, row, col) - 1
                           crossSums(0, row, col) = crossSums(0, row, col) + crossSums(grp, row, col)
                           ' Only now is the group's entry divided by n − 1, after its centred sum
                           ' has gone into the pooled total.
                           crossSums(grp, row, col) = crossSums(grp, row, col) / (pairCounts(grp, row, col) - 1)
                           ' Mirroring into the lower triangle makes each group's matrix symmetric
                           ' for routines that read the whole matrix.
                           crossSums(grp, col, row) = crossSums(grp, row, col)
                           pairCounts(grp, col, row) = pairCounts(grp, row, col)
                           ' The pooled entry is mirrored on every group pass too, and the final
                           ' loop mirrors it again after dividing.
                           crossSums(0, col, row) = crossSums(0, row, col)
                           pairCounts(0, col, row) = pairCounts(0, row, col)
                        End If
                     Next col
                  Next row
               Next grp

               ' Finishes the pooled covariance by dividing by the summed degrees of freedom
               ' wherever that sum exceeds one, then mirrors it. ComputeCorrectedStatistic and
               ' ComputeDesignCriteria read only the group-0 slice of the tensor they are given.
               For row = 1 To cellCount
                  For col = row To cellCount
                     If pairCounts(0, row, col) > 1 Then
                        crossSums(0, row, col) = crossSums(0, row, col) / pairCounts(0, row, col)
                        crossSums(0, col, row) = crossSums(0, row, col)
                     End If
                  Next col
               Next row

               ' totalSubjects counts every subject, including those with empty cells, and is the
               ' N used in the Mauchly correction and the Huynh-Feldt formula.
               totalSubjects = groupCounts(0)

               ' Each branch builds the term's contrast matrix from the levels in factorOrder,
               ' then fills the term's record with the Mauchly values, the three epsilons and,
               ' through DecompositionRoutines, the multivariate statistics.
               Select Case numFactors
                  Case 1
                     ReDim dims(1)
                     dims(1) = levels(factorOrder(1))
                     ' dims is a fresh 1-based levels list in term order, because
                     ' BuildContrastMatrix reads levels from index 1.
                     BuildContrastMatrix(1, dims, contrastRows, contrastCols, contrast)
                     ' The contrast matrix and the covariance tensor go to
                     ' MatrixInversion.ContractTensor3, and the one-factor Mauchly test reads the
                     ' result from transformed. ComputeDesignCriteria instead receives the
                     ' untransformed pooled covariance over all cellCount levels, which is what
                     ' its one-factor branch expects.
                     MatrixInversion.ContractTensor3(0, 0, model.NumGroups, contrastRows, contrastCols, contrast, crossSums, transformed)
                     ComputeCorrectedStatistic(totalSubjects, model.NumGroups, contrastRows, contrastCols, transformed, records(term).MauchlyW, records(term).MauchlyChiSquare, records(term).MauchlyDF, records(term).MauchlyProb)
                     ComputeDesignCriteria(numFactors, cellCount, totalSubjects, model.NumGroups, crossSums, records(term).LowerBoundEpsilon, records(term).GGEpsilon, records(term).HFEpsilon)
                     DecompositionRoutines.DecomposeAndScore(cellCount, model.NumGroups, groupCounts, crossSums, 1, decompA, decompB, vecA, vecB, valueA, valueB, valueC, errorCode)
                     ' ComputeAdjustedInterval runs only when DecomposeAndScore returns errorCode
                     ' 0; otherwise Correction is not assigned here, and WriteGroupedSections
                     ' prints values only when Correction is positive.
                     If errorCode = 0 Then
                        DecompositionRoutines.ComputeAdjustedInterval(vecA(0), groupCounts(0), model.NumGroups, cellCount, valueA, valueB, valueC, records(term).StatisticA, records(term).StatisticB, records(term).NumeratorDF, records(term).DenominatorDF, extraA, extraB, records(term).ProbA, records(term).ProbB, records(term).Correction)
                        ' SavedNumeratorDF keeps a copy of the numerator degrees of freedom as
                        ' first computed.
                        records(term).SavedNumeratorDF = records(term).NumeratorDF
                     End If
                  Case 2
                     ReDim dims(2)
                     dims(1) = levels(factorOrder(1))
                     dims(2) = levels(factorOrder(2))
                     BuildContrastMatrix(2, dims, contrastRows, contrastCols, contrast)
                     MatrixInversion.ContractTensor3(1, 0, model.NumGroups, contrastRows, contrastCols, contrast, crossSums, transformed)
                     ' cellCount is replaced by the contrast row count, so the epsilon and
                     ' decomposition calls below use the contrast dimension instead of the raw
                     ' number of cells, and ComputeDesignCriteria takes its multi-factor branch.
                     cellCount = contrastRows
                     ComputeCorrectedStatistic(totalSubjects, model.NumGroups, contrastRows, contrastCols, crossSums, records(term).MauchlyW, records(term).MauchlyChiSquare, records(term).MauchlyDF, records(term).MauchlyProb)
                     ComputeDesignCriteria(numFactors, cellCount, totalSubjects, model.NumGroups, crossSums, records(term).LowerBoundEpsilon, records(term).GGEpsilon, records(term).HFEpsilon)
                     DecompositionRoutines.DecomposeAndScore(cellCount, model.NumGroups, groupCounts, crossSums, 1, decompA, decompB, vecA, vecB, valueA, valueB, valueC, errorCode)
                     If errorCode = 0 Then
                        DecompositionRoutines.ComputeAdjustedInterval(vecA(0), groupCounts(0), model.NumGroups, cellCount, valueA, valueB, valueC, records(term).StatisticA, records(term).StatisticB, records(term).NumeratorDF, records(term).DenominatorDF, extraA, extraB, records(term).ProbA, records(term).ProbB, records(term).Correction)
                        records(term).SavedNumeratorDF = records(term).NumeratorDF
                     End If
                  Case 3
                     ReDim dims(3)
                     dims(1) = levels(factorOrder(1))
                     dims(2) = levels(factorOrder(2))
                     dims(3) = levels(factorOrder(3))
                     BuildContrastMatrix(3, dims, contrastRows, contrastCols, contrast)
                     MatrixInversion.ContractTensor3(1, 0, model.NumGroups, contrastRows, contrastCols, contrast, crossSums, transformed)
                     cellCount = contrastRows
                     ComputeCorrectedStatistic(totalSubjects, model.NumGroups, contrastRows, contrastCols, crossSums, records(term).MauchlyW, records(term).MauchlyChiSquare, records(term).MauchlyDF, records(term).MauchlyProb)
                     ComputeDesignCriteria(numFactors, cellCount, totalSubjects, model.NumGroups, crossSums, records(term).LowerBoundEpsilon, records(term).GGEpsilon, records(term).HFEpsilon)
                     DecompositionRoutines.DecomposeAndScore(cellCount, model.NumGroups, groupCounts, crossSums, 1, decompA, decompB, vecA, vecB, valueA, valueB, valueC, errorCode)
                     If errorCode = 0 Then
                        DecompositionRoutines.ComputeAdjustedInterval(vecA(0), groupCounts(0), model.NumGroups, cellCount, valueA, valueB, valueC, records(term).StatisticA, records(term).StatisticB, records(term).NumeratorDF, records(term).DenominatorDF, extraA, extraB, records(term).ProbA, records(term).ProbB, records(term).Correction)
                        records(term).SavedNumeratorDF = records(term).NumeratorDF
                     End If
               End Select
            End If
         End If
      Next term
   End Sub

   'Analysis of variance table
   Sub WriteSummarySections(ByRef model As Factors.AnalysisModel, _
                            ByRef options As Factors.ReportOptions, _
                            ByRef records() As Factors.SubjectRecord, _
                            ByRef errorTerm() As Integer, _
                            ByRef termDF() As Integer, _
                            ByRef factors() As Factors.FactorType, _
                            ByRef showTerm() As Integer, _
                            ByRef powerSkip() As Integer, _
                            ByRef termNames(,) As String, _
                            ByRef sumSquares() As Double, _
                            ByRef labels() As String, _
                            ByRef header As ReportTypes.HeType, _
                            ByRef rulers() As ReportTypes.RulerType, _
                            ByRef sections() As ReportTypes.SectionListType)

      ' OutputWidth lives in the shared ReportSettings, so each writer sets it before any output;
      ' here it is 7 + NumSources.
      ReportSettings.PageLayout.OutputWidth = 7 + model.NumSources
      Dim df As Integer
      Dim dfTerm As Double
      Dim dfError As Double
      Dim msError As Double
      Dim prob As Double
      Dim fRatio As Double
      Dim term As Integer
      Dim shown As Integer = 0
      header.FirstSectionTitle = 1
      Dim meanSquare As Double
      Dim cells() As Object
      Dim label As String

      For term = 1 To model.NumTerms
         ' The heading block is written lazily, on the first term with showTerm = 1, so a table
         ' with no shown terms gets no title; the error and total rows at the end are written in
         ' either case.
         If showTerm(term) = 1 Then
            shown = shown + 1
            If shown = 1 Then
               header.TitleRuler = rulers(1)
               ReportPrinter.WriteTitleBlock(header)
               ReportPrinter.ApplyTabStops(rulers(6), header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteSection(labels(12), labels(12), 0, header)
               ReportPrinter.AddSectionEntry(89, 12, options.SectionIndex, sections)
               ReportPrinter.ApplyFormatting(header, 1, 0)
               ' Two heading rows are written, the first with ApplyFormatting(header, 1, 0) and
               ' the second with (header, 1, 1); the numbered labels entries supply the column
               ' captions.
               ReportPrinter.WriteRow(labels(20), 0, "", 0, labels(78), 0, labels(80), 0, "", 0, labels(28), 0, labels(39), 0, header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteRow(labels(30), 0, labels(21), 0, labels(79), 0, labels(90), 0, labels(27), 0, labels(81), 0, labels(44) & options.AlphaLabel & StringTable.GetString(36888), 0, header)
               ReportPrinter.ApplyTabStops(rulers(6), header)
               ReportPrinter.ApplyFormatting(header, 0, 0)
            End If

            ' cells is recreated for every term, so columns that a branch below does not fill stay
            ' Nothing and print empty; index 0 is unused.
            ReDim cells(7)
            label = termNames(term, 0)
            df = termDF(term)
            ' A label whose marker sits at position 2, or a one-letter label, names a single
            ' factor by its first letter. Asc(label) − 64 maps A to factors(1) and B to
            ' factors(2), and the formatted factor description is appended to the label.
            If InStr(label, StringTable.GetString(37189)) = 2 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            ElseIf Len(label) = 1 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            End If
            cells(1) = label
            cells(2) = df

            ' Terms with zero df show only their name and df. For the others the mean square is SS
            ' / df, and the F test depends on errorTerm(term). A value of 0 means no test,
            ' NumSources means the residual error from options, and any other value names the term
            ' whose mean square is the denominator.
            If df > 0 Then
               cells(3) = sumSquares(term)
               meanSquare = sumSquares(term) / df
               cells(4) = meanSquare
               If errorTerm(term) > 0 Then
                  ' The residual error is given a mean square of 0 when ErrorDF is 0, which
                  ' suppresses the test below.
                  If errorTerm(term) = model.NumSources Then
                     msError = options.ErrorMeanSquare
                     dfError = model.ErrorDF
                     If dfError = 0 Then
                        msError = 0
                     End If
                  Else
                     ' Example: an error term with SS 30 on 10 df gives msError = 3, so a term
                     ' with mean square 12 gets F = 4 on (df, 10).
                     dfError = termDF(errorTerm(term))
                     If dfError > 0 Then
                        msError = sumSquares(errorTerm(term)) / termDF(errorTerm(term))
                     Else
                        msError = 0
                     End If
                  End If

                  ' Without a positive error mean square, F, probability and power stay blank for
                  ' this term.
                  If msError > 0 Then
                     fRatio = meanSquare / msError
                     dfTerm = df
                     ' The probability is the upper tail 1 − FCdf; an F of zero or below is
                     ' reported as probability 1 instead.
                     prob = NormalDistribution.FCdf(fRatio, dfTerm, dfError)
                     If fRatio > 0 Then
                        prob = 1 - prob
                     Else
                        prob = 1
                     End If
                     cells(5) = ValueFormatter.FormatValue(fRatio, StringTable.GetString(894086))
                     cells(6) = ValueFormatter.FormatValue(prob, StringTable.GetString(892374))
                     ' A string-table suffix is appended to probabilities below options.Alpha.
                     If prob < options.Alpha Then
                        cells(6) = cells(6) & StringTable.GetString(193246)
                     End If
                     ' Power is shown only when the term is not flagged in powerSkip and
                     ' ReportSettings.ShowPower is non-zero; it is computed from F, both df,
                     ' model.TotalCount and alpha.
                     If powerSkip(term) = 0 And ReportSettings.ShowPower <> 0 Then
                        cells(7) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(fRatio, dfTerm, dfError, model.TotalCount, options.Alpha), StringTable.GetString(892355))
                     End If
                  End If
               End If
            End If
            ' options.Decimals is passed for the numeric columns, while the name and df columns
            ' use 0.
            ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, cells(5), options.Decimals, cells(6), options.Decimals, cells(7), options.Decimals, header)
         End If
      Next term

      'Error row
      ReDim cells(4)
      ' Error row: SS and MS come from options and are shown only when ErrorDF is positive.
      cells(1) = labels(40)
      cells(2) = model.ErrorDF
      If model.ErrorDF > 0 Then
         cells(3) = options.ErrorSumSquares
         cells(4) = options.ErrorMeanSquare
      End If
      ReportPrinter.WriteCells(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, header)

      'Total row
      ReDim cells(3)
      cells(1) = labels(32)
      ' Total df is model.TotalCount − 1. The next line writes TotalCount itself under labels(43),
      ' followed by a line ending in options.AlphaLabel.
      cells(2) = model.TotalCount - 1
      cells(3) = options.TotalSumSquares
      ReportPrinter.WriteCells(cells(1), 0, cells(2), options.Decimals, cells(3), options.Decimals, header)
      ReportPrinter.WriteCells(labels(43), 0, model.TotalCount, options.Decimals, header)
      ReportPrinter.WriteCells(labels(42) & StringTable.GetString(50054) & options.AlphaLabel, 0, header)
      ReportPrinter.WriteBlankLine(header)
   End Sub

   'Probability levels with the epsilon adjustments
   Sub WriteStandardSections(ByRef model As Factors.AnalysisModel, _
                             ByRef options As Factors.ReportOptions, _
                             ByRef records() As Factors.SubjectRecord, _
                             ByRef errorTerm() As Integer, _
                             ByRef termDF() As Integer, _
                             ByRef factors() As Factors.FactorType, _
                             ByRef showTerm() As Integer, _
                             ByRef powerSkip() As Integer, _
                             ByRef termNames(,) As String, _
                             ByRef sumSquares() As Double, _
                             ByRef labels() As String, _
                             ByRef header As ReportTypes.HeType, _
                             ByRef rulers() As ReportTypes.RulerType, _
                             ByRef sections() As ReportTypes.SectionListType)

      ' Repeats the F test of WriteSummarySections but prints F and p in place of SS and MS. For
      ' terms whose error term has HasRepeated = 1, it adds p-values with both df scaled by the
      ' lower-bound, Greenhouse-Geisser and Huynh-Feldt epsilons, in that column order.
      ReportSettings.PageLayout.OutputWidth = 7 + model.NumSources
      Dim df As Integer
      Dim dfTerm As Double
      Dim dfError As Double
      Dim msError As Double
      Dim prob As Double
      Dim probGG As Double
      Dim probLB As Double
      Dim probHF As Double
      Dim fRatio As Double
      Dim ggEps As Double
      Dim lbEps As Double
      Dim hfEps As Double
      Dim term As Integer
      Dim shown As Integer = 0
      header.FirstSectionTitle = 1
      Dim meanSquare As Double
      Dim cells() As Object
      Dim label As String

      For term = 1 To model.NumTerms
         If showTerm(term) = 1 Then
            shown = shown + 1
            ' Same lazy heading as in WriteSummarySections, here with rulers(8) tab stops and the
            ' section entry numbered 74.
            If shown = 1 Then
               header.TitleRuler = rulers(1)
               ReportPrinter.WriteTitleBlock(header)
               ReportPrinter.ApplyTabStops(rulers(8), header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteSection(labels(74), labels(74), 0, header)
               ReportPrinter.AddSectionEntry(74, 74, options.SectionIndex, sections)
               ReportPrinter.ApplyFormatting(header, 1, 0)
               ' Four plain heading rows and one formatted row; the string-table entries caption
               ' the three adjusted-probability columns.
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(907387), 0, StringTable.GetString(907402), 0, header)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(907413), 0, StringTable.GetString(907424), 0, StringTable.GetString(907445), 0, header)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(823008), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, header)
               ReportPrinter.WriteRow(labels(20), 0, "", 0, "", 0, labels(28), 0, labels(28), 0, labels(28), 0, labels(28), 0, header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteRow(labels(30), 0, labels(21), 0, labels(27), 0, labels(81), 0, labels(81), 0, labels(81), 0, labels(81), 0, header)
               ReportPrinter.ApplyTabStops(rulers(8), header)
               ReportPrinter.ApplyFormatting(header, 0, 0)
            End If

            ReDim cells(7)
            label = termNames(term, 0)
            df = termDF(term)
            If InStr(label, StringTable.GetString(37189)) = 2 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            ElseIf Len(label) = 1 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            End If
            cells(1) = label
            cells(2) = df

            ' The error mean square is chosen exactly as in WriteSummarySections: residual error
            ' from options when errorTerm equals NumSources, otherwise the named term's SS / df,
            ' and 0 when that term has no df.
            If df > 0 Then
               meanSquare = sumSquares(term) / df
               If errorTerm(term) > 0 Then
                  If errorTerm(term) = model.NumSources Then
                     msError = options.ErrorMeanSquare
                     dfError = model.ErrorDF
                     If dfError = 0 Then
                        msError = 0
                     End If
                  Else
                     dfError = termDF(errorTerm(term))
                     If dfError > 0 Then
                        msError = sumSquares(errorTerm(term)) / termDF(errorTerm(term))
                     Else
                        msError = 0
                     End If
                  End If

                  If msError > 0 Then
                     fRatio = meanSquare / msError
                     dfTerm = df
                     prob = NormalDistribution.FCdf(fRatio, dfTerm, dfError)
                     If fRatio > 0 Then
                        prob = 1 - prob
                     Else
                        prob = 1
                     End If
                     cells(3) = ValueFormatter.FormatValue(fRatio, StringTable.GetString(894086))
                     cells(4) = ValueFormatter.FormatValue(prob, StringTable.GetString(892374))
                     If prob < options.Alpha Then
                        cells(4) = cells(4) & StringTable.GetString(193246)
                     End If

                     ' The epsilons are looked up on the error term's record, not on the term's
                     ' own, so the adjustment follows the stratum whose covariance was tested for
                     ' sphericity.
                     If records(errorTerm(term)).HasRepeated = 1 Then
                        ggEps = records(errorTerm(term)).GGEpsilon
                        lbEps = records(errorTerm(term)).LowerBoundEpsilon
                        hfEps = records(errorTerm(term)).HFEpsilon
                        ' Example: df 2 and error df 20 with a Greenhouse-Geisser epsilon of 0.6
                        ' are evaluated as F(1.2, 12). The lower bound is used as stored, while
                        ' the other two are used only when positive and otherwise hold the
                        ' −1.7E+308 sentinel.
                        probLB = NormalDistribution.FCdf(fRatio, dfTerm * lbEps, dfError * lbEps)
                        If ggEps > 0 Then
                           probGG = NormalDistribution.FCdf(fRatio, dfTerm * ggEps, dfError * ggEps)
                        Else
                           probGG = -1.7E+308
                        End If
                        If hfEps > 0 Then
                           probHF = NormalDistribution.FCdf(fRatio, dfTerm * hfEps, dfError * hfEps)
                        Else
                           probHF = -1.7E+308
                        End If

                        ' The sentinel fails the ≥ 0 tests, so an undefined probability is never
                        ' complemented and never gets the significance suffix.
                        If fRatio > 0 Then
                           probLB = 1 - probLB
                           If probGG >= 0 Then
                              probGG = 1 - probGG
                           End If
                           If probHF >= 0 Then
                              probHF = 1 - probHF
                           End If
                        Else
                           ' When F is not positive, all three adjusted probabilities, including
                           ' any that held the sentinel, are reported as 1.
                           probLB = 1
                           probGG = 1
                           probHF = 1
                        End If

                        cells(5) = ValueFormatter.FormatValue(probLB, StringTable.GetString(892374))
                        cells(6) = ValueFormatter.FormatValue(probGG, StringTable.GetString(892374))
                        cells(7) = ValueFormatter.FormatValue(probHF, StringTable.GetString(892374))
                        If probLB < options.Alpha Then
                           cells(5) = cells(5) & StringTable.GetString(193246)
                        End If
                        If probGG >= 0 And probGG < options.Alpha Then
                           cells(6) = cells(6) & StringTable.GetString(193246)
                        End If
                        If probHF >= 0 And probHF < options.Alpha Then
                           cells(7) = cells(7) & StringTable.GetString(193246)
                        End If
                     End If
                  End If
               End If
            End If
            ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, cells(5), options.Decimals, cells(6), options.Decimals, cells(7), options.Decimals, header)
         End If
      Next term

      ' The closing error row has only its label and df; cells(3) and cells(4) are empty after the
      ' ReDim.
      ReDim cells(4)
      cells(1) = labels(40)
      cells(2) = model.ErrorDF
      ReportPrinter.WriteCells(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, header)
      ReportPrinter.WriteBlankLine(header)
   End Sub

   'Power values with the epsilon adjustments
   Sub WriteCategorySections(ByRef model As Factors.AnalysisModel, _
                             ByRef options As Factors.ReportOptions, _
                             ByRef records() As Factors.SubjectRecord, _
                             ByRef errorTerm() As Integer, _
                             ByRef termDF() As Integer, _
                             ByRef factors() As Factors.FactorType, _
                             ByRef showTerm() As Integer, _
                             ByRef powerSkip() As Integer, _
                             ByRef termNames(,) As String, _
                             ByRef sumSquares() As Double, _
                             ByRef labels() As String, _
                             ByRef header As ReportTypes.HeType, _
                             ByRef rulers() As ReportTypes.RulerType, _
                             ByRef sections() As ReportTypes.SectionListType)

      ' Same layout and error-term selection as WriteStandardSections, but every probability
      ' column is replaced by power at options.Alpha. Power is computed by
      ' NormalDistribution.ComputePower from F, the df (scaled by an epsilon in the adjusted
      ' columns) and model.TotalCount.
      ReportSettings.PageLayout.OutputWidth = 7 + model.NumSources
      Dim df As Integer
      Dim dfTerm As Double
      Dim dfError As Double
      Dim msError As Double
      Dim fRatio As Double
      Dim ggEps As Double
      Dim lbEps As Double
      Dim hfEps As Double
      Dim term As Integer
      Dim shown As Integer = 0
      header.FirstSectionTitle = 1
      Dim meanSquare As Double
      Dim cells() As Object
      Dim alphaTitle As String
      Dim label As String

      For term = 1 To model.NumTerms
         If showTerm(term) = 1 Then
            shown = shown + 1
            If shown = 1 Then
               header.TitleRuler = rulers(1)
               ReportPrinter.WriteTitleBlock(header)
               ' alphaTitle is built once and used as the caption of all four power columns.
               alphaTitle = labels(44) & options.AlphaLabel & StringTable.GetString(36888)
               ReportPrinter.ApplyTabStops(rulers(8), header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteSection(labels(114), labels(114), 0, header)
               ReportPrinter.AddSectionEntry(114, 114, options.SectionIndex, sections)
               ReportPrinter.ApplyFormatting(header, 1, 0)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(84070), 0, StringTable.GetString(907387), 0, StringTable.GetString(907402), 0, header)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, StringTable.GetString(907413), 0, StringTable.GetString(907424), 0, StringTable.GetString(907445), 0, header)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, StringTable.GetString(823008), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, header)
               ReportPrinter.WriteRow(labels(20), 0, "", 0, "", 0, labels(39), 0, labels(39), 0, labels(39), 0, labels(39), 0, header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteRow(labels(30), 0, labels(21), 0, labels(27), 0, alphaTitle, 0, alphaTitle, 0, alphaTitle, 0, alphaTitle, 0, header)
               ReportPrinter.ApplyTabStops(rulers(8), header)
               ReportPrinter.ApplyFormatting(header, 0, 0)
            End If

            ReDim cells(7)
            label = termNames(term, 0)
            df = termDF(term)
            If InStr(label, StringTable.GetString(37189)) = 2 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            ElseIf Len(label) = 1 Then
               label = label & StringTable.GetString(476397) & ColumnWriter.FormatFactor(factors(Asc(label) - 64), options.LabelFormat, 0)
            End If
            cells(1) = label
            cells(2) = df

            If df > 0 Then
               meanSquare = sumSquares(term) / df
               If errorTerm(term) > 0 Then
                  If errorTerm(term) = model.NumSources Then
                     msError = options.ErrorMeanSquare
                     dfError = model.ErrorDF
                     If dfError = 0 Then
                        msError = 0
                     End If
                  Else
                     dfError = termDF(errorTerm(term))
                     If dfError > 0 Then
                        msError = sumSquares(errorTerm(term)) / termDF(errorTerm(term))
                     Else
                        msError = 0
                     End If
                  End If

                  If msError > 0 Then
                     fRatio = meanSquare / msError
                     dfTerm = df
                     cells(3) = ValueFormatter.FormatValue(fRatio, StringTable.GetString(894086))
                     ' Unadjusted power is written for every tested term here, regardless of
                     ' powerSkip and ReportSettings.ShowPower.
                     cells(4) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(fRatio, dfTerm, dfError, model.TotalCount, options.Alpha), StringTable.GetString(892355))

                     ' As in WriteStandardSections, the epsilons come from the error term's
                     ' record. Each adjusted column is filled only for a positive epsilon, so the
                     ' sentinel or 0 leaves it blank. Example: an epsilon of 0.5 with df 4 and 40
                     ' computes power on (2, 20).
                     If records(errorTerm(term)).HasRepeated = 1 Then
                        ggEps = records(errorTerm(term)).GGEpsilon
                        lbEps = records(errorTerm(term)).LowerBoundEpsilon
                        hfEps = records(errorTerm(term)).HFEpsilon
                        If lbEps > 0 Then
                           cells(5) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(fRatio, dfTerm * lbEps, dfError * lbEps, model.TotalCount, options.Alpha), StringTable.GetString(892355))
                        End If
                        If ggEps > 0 Then
                           cells(6) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(fRatio, dfTerm * ggEps, dfError * ggEps, model.TotalCount, options.Alpha), StringTable.GetString(892355))
                        End If
                        If hfEps > 0 Then
                           cells(7) = ValueFormatter.FormatValue(NormalDistribution.ComputePower(fRatio, dfTerm * hfEps, dfError * hfEps, model.TotalCount, options.Alpha), StringTable.GetString(892355))
                        End If
                     End If
                  End If
               End If
            End If
            ReportPrinter.WriteRow(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, cells(5), options.Decimals, cells(6), options.Decimals, cells(7), options.Decimals, header)
         End If
      Next term

      ' Error row with label and df only, matching the other adjusted tables.
      ReDim cells(4)
      cells(1) = labels(40)
      cells(2) = model.ErrorDF
      ReportPrinter.WriteCells(cells(1), 0, cells(2), 0, cells(3), options.Decimals, cells(4), options.Decimals, header)
      ReportPrinter.WriteBlankLine(header)
   End Sub

   'Multivariate tests of the within-subject terms
   Sub WriteGroupedSections(ByRef model As Factors.AnalysisModel, _
                            ByRef options As Factors.ReportOptions, _
                            ByRef records() As Factors.SubjectRecord, _
                            ByRef errorTerm() As Integer, _
                            ByRef termDF() As Integer, _
                            ByRef factors() As Factors.FactorType, _
                            ByRef showTerm() As Integer, _
                            ByRef powerSkip() As Integer, _
                            ByRef termNames(,) As String, _
                            ByRef sumSquares() As Double, _
                            ByRef labels() As String, _
                            ByRef header As ReportTypes.HeType, _
                            ByRef rulers() As ReportTypes.RulerType, _
                            ByRef sections() As ReportTypes.SectionListType)

      ' Lists every term flagged HasRepeated, independent of showTerm, with the multivariate
      ' results stored by ComputeLinkageStatistics. Each row shows the Correction value, the
      ' numerator and denominator df, two statistics with their probabilities, and a decision
      ' text.
      ReportSettings.PageLayout.OutputWidth = 7 + model.NumSources
      Dim term As Integer
      Dim shown As Integer = 0
      header.FirstSectionTitle = 1
      Dim cells() As Object

      For term = 1 To model.NumTerms
         If records(term).HasRepeated = 1 Then
            shown = shown + 1
            ' The heading is written only when the first flagged term is reached; with no flagged
            ' terms, only the closing blank line is produced.
            If shown = 1 Then
               header.TitleRuler = rulers(1)
               ReportPrinter.WriteTitleBlock(header)
               ReportPrinter.ApplyTabStops(rulers(12), header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteSection(labels(115), labels(115), 0, header)
               ReportPrinter.AddSectionEntry(115, 115, options.SectionIndex, sections)
               ReportPrinter.ApplyFormatting(header, 1, 0)
               ReportPrinter.WriteRow("", 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, "", 0, StringTable.GetString(818405), 0, header)
               ReportPrinter.WriteRow(labels(20), 0, "", 0, "", 0, "", 0, StringTable.GetString(352827), 0, StringTable.GetString(799954), 0, StringTable.GetString(832882), 0, StringTable.GetString(799954), 0, StringTable.GetString(907471), 0, header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteRow(labels(30), 0, StringTable.GetString(833002), 0, StringTable.GetString(804833), 0, StringTable.GetString(804840), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(340963), 0, StringTable.GetString(799963), 0, StringTable.GetString(907488), 0, header)
               ReportPrinter.ApplyTabStops(rulers(12), header)
               ReportPrinter.ApplyFormatting(header, 0, 0)
            End If

            ' Nine columns: name, Correction, the two df, StatisticA and ProbA, StatisticB and
            ' ProbB, and the decision text.
            ReDim cells(9)
            cells(1) = termNames(term, 0)
            ' Values are printed only when Correction is positive, which requires the
            ' decomposition in ComputeLinkageStatistics to have returned errorCode 0; otherwise
            ' only the name and a fixed string-table entry appear.
            If records(term).Correction > 0 Then
               cells(2) = ValueFormatter.FormatValue(records(term).Correction, StringTable.GetString(894086))
               cells(3) = ValueFormatter.FormatValue(records(term).NumeratorDF, StringTable.GetString(907501))
               cells(4) = ValueFormatter.FormatValue(records(term).DenominatorDF, StringTable.GetString(907501))
               cells(5) = ValueFormatter.FormatValue(records(term).StatisticA, StringTable.GetString(894086))
               cells(6) = ValueFormatter.FormatValue(records(term).ProbA, StringTable.GetString(892355))
               cells(7) = ValueFormatter.FormatValue(records(term).StatisticB, StringTable.GetString(894086))
               cells(8) = ValueFormatter.FormatValue(records(term).ProbB, StringTable.GetString(892355))
               If records(term).Correction > 0 Then
                  ' The decision text uses one string when either probability is below
                  ' options.TestAlpha and another when neither is.
                  If records(term).ProbA < options.TestAlpha Or records(term).ProbB < options.TestAlpha Then
                     cells(9) = StringTable.GetString(907530)
                  Else
                     cells(9) = StringTable.GetString(907547)
                  End If
               Else
                  cells(9) = StringTable.GetString(907556)
               End If
            Else
               cells(9) = StringTable.GetString(907556)
            End If
            ReportPrinter.WriteRow(cells(1), 0, cells(2), options.Decimals, cells(3), options.Decimals, cells(4), options.Decimals, cells(5), options.Decimals, cells(6), options.Decimals, cells(7), options.Decimals, cells(8), options.Decimals, cells(9), options.Decimals, header)
         End If
      Next term

      ReportPrinter.WriteBlankLine(header)
   End Sub

   'Sphericity test and epsilon estimates
   Sub WriteClosingSections(ByRef model As Factors.AnalysisModel, _
                            ByRef options As Factors.ReportOptions, _
                            ByRef records() As Factors.SubjectRecord, _
                            ByRef errorTerm() As Integer, _
                            ByRef termDF() As Integer, _
                            ByRef factors() As Factors.FactorType, _
                            ByRef showTerm() As Integer, _
                            ByRef powerSkip() As Integer, _
                            ByRef termNames(,) As String, _
                            ByRef sumSquares() As Double, _
                            ByRef labels() As String, _
                            ByRef header As ReportTypes.HeType, _
                            ByRef rulers() As ReportTypes.RulerType, _
                            ByRef sections() As ReportTypes.SectionListType)

      ' Uses a fixed OutputWidth of 14 and, like WriteGroupedSections, lists only terms flagged
      ' HasRepeated. Each row shows the three epsilons, then Mauchly's W, chi-square, df and
      ' probability, and a decision text.
      ReportSettings.PageLayout.OutputWidth = 14
      Dim term As Integer
      Dim shown As Integer = 0
      header.FirstSectionTitle = 1
      Dim cells() As Object

      For term = 1 To model.NumTerms
         If records(term).HasRepeated = 1 Then
            shown = shown + 1
            If shown = 1 Then
               header.TitleRuler = rulers(1)
               ReportPrinter.WriteTitleBlock(header)
               ReportPrinter.ApplyTabStops(rulers(13), header)
               ReportPrinter.ApplyFormatting(header, 1, 1)
               ReportPrinter.WriteSection(labels(116), labels(116), 0, header)
               ReportPrinter.AddSectionEntry(116, 116, options.SectionIndex, sections)
               ReportPrinter.WriteRow("", 0, StringTable.GetString(84070), 0, StringTable.GetString(907387), 0, StringTable.GetString(907402), 0, StringTable.GetString(907571), 0, "", 0, "", 0, "", 0, StringTable.GetString(818405), 0, header)
               ReportPrinter.WriteRow(labels(20), 0, StringTable.GetString(907413), 0, StringTable.GetString(907424), 0, StringTable.GetString(907445), 0, StringTable.GetString(348075), 0, StringTable.GetString(832882), 0, "", 0, StringTable.GetString(799954), 0, StringTable.GetString(818426), 0, header)
               ReportPrinter.WriteRow(labels(30), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, StringTable.GetString(907456), 0, StringTable.GetString(340278), 0, StringTable.GetString(340963), 0, StringTable.GetString(797856), 0, StringTable.GetString(799963), 0, StringTable.GetString(907586), 0, header)
               ReportPrinter.ApplyTabStops(rulers(13), header)
               ReportPrinter.ApplyFormatting(header, 0, 0)
            End If

            ReDim cells(9)
            cells(1) = termNames(term, 0)
            ' The three epsilons are formatted for every listed term.
            cells(2) = ValueFormatter.FormatValue(records(term).LowerBoundEpsilon, StringTable.GetString(892355))
            cells(3) = ValueFormatter.FormatValue(records(term).GGEpsilon, StringTable.GetString(892355))
            cells(4) = ValueFormatter.FormatValue(records(term).HFEpsilon, StringTable.GetString(892355))
            ' The Mauchly columns are filled only when MauchlyW is not the −1.7E+308 sentinel;
            ' otherwise the decision column gets the same fixed entry that WriteGroupedSections
            ' uses for missing results.
            If records(term).MauchlyW <> -1.7E+308 Then
               cells(5) = ValueFormatter.FormatValue(records(term).MauchlyW, StringTable.GetString(892355))
               cells(6) = ValueFormatter.FormatValue(records(term).MauchlyChiSquare, StringTable.GetString(907501))
               cells(7) = ValueFormatter.FormatValue(records(term).MauchlyDF, StringTable.GetString(907501))
               cells(8) = ValueFormatter.FormatValue(records(term).MauchlyProb, StringTable.GetString(892355))
               ' A probability below options.TestAlpha selects the first decision string, as in
               ' WriteGroupedSections.
               If records(term).MauchlyProb < options.TestAlpha Then
                  cells(9) = StringTable.GetString(907530)
               Else
                  cells(9) = StringTable.GetString(907547)
               End If
            Else
               cells(9) = StringTable.GetString(907556)
            End If
            ' The decision text in cells(9) is written with 0 decimals, while the numeric columns
            ' use options.Decimals.
            ReportPrinter.WriteRow(cells(1), 0, cells(2), options.Decimals, cells(3), options.Decimals, cells(4), options.Decimals, cells(5), options.Decimals, cells(6), options.Decimals, cells(7), options.Decimals, cells(8), options.Decimals, cells(9), 0, header)
         End If
      Next term

      ReportPrinter.WriteBlankLine(header)
      ' Two fixed string-table lines follow the table, framed by blank lines.
      ReportPrinter.WriteCells(StringTable.GetString(907611), 0, header)
      ReportPrinter.WriteCells(StringTable.GetString(907827), 0, header)
      ReportPrinter.WriteBlankLine(header)
   End Sub

End Module

End Namespace
