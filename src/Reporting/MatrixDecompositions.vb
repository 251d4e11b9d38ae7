Imports System.Math


Namespace Reporting

    Module MatrixDecompositions

        ''' <summary>
        ''' Scans StartRow to FinishRow once and keeps each allowed row that passes the
        ''' missing-value test in rows(1..VaryingRows). It gives each kept row a pattern number so
        ''' RunIterativeFit can visit rows with the same missing cells together and reuse one swept
        ''' matrix per pattern. RowsCached is set to 1, so later fits read only the cached rows.
        ''' kstat becomes 1 when fewer usable rows than variables remain. rows must already be sized
        ''' for the scanned range, and record, rank and pattern are reallocated here.
        ''' </summary>
        Public Sub PrepareSamples( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef rank() As Integer, _
                ByRef pattern() As Integer, _
                ByRef rows() As PrintRecords.RowInfo, _
                ByRef record() As Object, _
                ByRef ByVariables() As DataTypes.ValueType, _
                ByRef o As FENBEFEN.PanelFrm)

            kstat = 0        'Set error code
            b.RowsCached = 1

            Dim patternCount As Integer
            Dim fractile() As Double
            Dim lastKey As Double
            Dim row As Integer
            Dim k As Integer
            ' keys is indexed by kept-row position, not by source row number, so FinishRow is only
            ' an upper bound; the array is trimmed after the scan.
            Dim keys(b.FinishRow) As Double
            ReDim fractile(b.NVars)
            Dim sum As Double
            Dim i As Integer

            ' Each variable gets one random fractile, and a row's key is the sum of the fractiles
            ' of its missing variables. Rows with the same missing set therefore share a key, and
            ' different sets differ except by chance. Example: fractiles 0.2, 0.5 and 0.7 with
            ' variables 1 and 3 missing give key 0.9.
            For i = 1 To b.NVars
                fractile(i) = RandomSource.NextRandom()
            Next i

            ReDim record(b.NumberOfColumns)
            b.VaryingRows = 0
            For row = b.StartRow To b.FinishRow
                ' Every 1000 rows control is yielded through ProgressReporter.DoEvents and the row
                ' number is appended to RichTextBox_Notes.
                If row Mod 1000 = 0 Then
                    ProgressReporter.DoEvents()
                    With o
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(570922) & row)
                    End With
                End If

                If FilterEngine.IsRowAllowed(row) Then
                    CellWriter.ReadRecord(row, b.NVars, ByVariables, record, b.MissingCount)

                    'Is Row valid?
                    If Not (b.MissingCount = b.NVars Or b.MissingCount > 0 And b.MissingMethod = 0) Then
                        ' Reaching here means the row is kept. And binds tighter than Or, so a row
                        ' is dropped when every variable is missing, or when any is missing and
                        ' MissingMethod is 0. Example: NVars 4 with 2 missing is kept only when
                        ' MissingMethod is not 0.
                        b.VaryingRows = b.VaryingRows + 1
                        rows(b.VaryingRows).RowNumber = row

                        sum = 0
                        ' Complete rows get key 0, which later becomes pattern 0.
                        If b.MissingCount = 0 Then
                            keys(b.VaryingRows) = 0
                        Else
                            For i = 1 To b.NVars
                                If ByVariables(i).IsMissing Then
                                    sum = sum + fractile(i)
                                End If
                            Next i
                            keys(b.VaryingRows) = sum
                        End If
                    End If
                End If
            Next row

            ReDim fractile(1)

            ' With fewer kept rows than variables the sample covariance cannot have full rank, so
            ' kstat 1 stops the run.
            If b.VaryingRows < b.NVars Then
                kstat = 1
                Exit Sub
            End If

            ' Trims rows and keys to the kept count. The loop below uses rank(k) as an index into
            ' keys and pattern, so RankIndices must fill rank with positions into keys.
            ReDim Preserve rows(b.VaryingRows)
            ReDim Preserve keys(b.VaryingRows)
            ReDim rank(b.VaryingRows)

            ArraySorter.RankIndices(b.VaryingRows, keys, rank)

            ReDim pattern(b.VaryingRows)

            ' Walks the rows in rank order and opens a new group whenever the key changes, so each
            ' distinct key gets one number only if equal keys sit next to each other in that
            ' order. lastKey starts at -2 so the first key opens a group. A group whose key is 0
            ' or less is stored as CInt of its key; other groups get the running count. Example:
            ' sorted keys 0, 0, 0.9, 0.9, 1.4 give patterns 0, 0, 2, 2, 3.
            patternCount = 0
            lastKey = -2
            For k = 1 To b.VaryingRows
                row = rank(k)
                If lastKey <> keys(row) Then
                    patternCount = patternCount + 1
                    lastKey = keys(row)
                End If
                If lastKey > 0 Then
                    pattern(row) = patternCount
                Else
                    pattern(row) = CInt(keys(row))
                End If
            Next k

        End Sub

        ''' <summary>
        ''' Returns the score of one observation on factor col: the sum over variables of its
        ''' deviation from the mean times that variable's loading in column col. When CorrMatFlag is
        ''' 1, each deviation is first divided by sd. Example: x 3 and 5, means 1 and 1, sd 2 and 2,
        ''' loadings 0.5 and 0.5 give 1×0.5 + 2×0.5 = 1.5 in correlation mode and 2×0.5 + 4×0.5 = 3
        ''' otherwise.
        ''' </summary>
        Public Function SumScaledDeviation( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef col As Integer, _
                ByRef x() As Double, _
                ByRef means() As Double, _
                ByRef sd() As Double, _
                ByRef loadings(,) As Double) _
                As Double

            Dim term As Double
            Dim i As Integer
            Dim sum As Double

            sum = 0

            For i = 1 To b.NVars
                If b.CorrMatFlag = 1 Then
                    term = (x(i) - means(i)) / sd(i) * loadings(i, col)
                Else
                    term = (x(i) - means(i)) * loadings(i, col)
                End If

                sum = sum + term
            Next i

            SumScaledDeviation = sum

        End Function

        ''' <summary>
        ''' Writes results through CellWriter.WriteStorageValue, either a block of the scores matrix
        ''' or one score per row and factor. counts supplies how many values are wanted, and counts
        ''' and cells are handed on to the writer.
        ''' </summary>
        Public Sub UpdateClusterMerges( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef mode As Integer, _
                ByRef scores(,) As Double, _
                ByRef counts() As Integer, _
                ByRef cells(,) As Integer, _
                ByRef rows() As PrintRecords.RowInfo, _
                ByRef means() As Double, _
                ByRef sd() As Double, _
                ByRef loadings(,) As Double, _
                ByRef x() As Double, _
                ByRef record() As Object, _
                ByRef ByVariables() As DataTypes.ValueType)

            Dim col As Integer
            Dim i As Integer
            Dim n As Integer
            Dim k As Integer
            Dim score As Double
            Dim value As Double

            ' Mode 2 writes the first n rows of scores, with n capped at NVars, through
            ' WriteStorageValue with kind 2. Any other mode writes per-row scores.
            If mode = 2 Then
                ' counts(2) is the requested number of score rows; 0 ends the call before anything
                ' is written.
                n = counts(2)
                If n = 0 Then
                    Exit Sub
                End If
                If n > b.NVars Then
                    n = b.NVars
                End If

                For i = 1 To n
                    For col = 1 To b.NVars
                        value = scores(i, col)
                        CellWriter.WriteStorageValue(value, 2, col, i, counts, cells)
                    Next col
                Next i

            Else
                ' counts(1) is the requested number of factor scores per row, capped at
                ' NumFactors, the number of retained factors.
                n = counts(1)
                If n = 0 Then
                    Exit Sub
                End If
                If n > b.NumFactors Then
                    n = b.NumFactors
                End If

                For i = 1 To b.VaryingRows
                    ' Rows whose stored MissingCount is 1 or -1 are skipped. A row is also skipped
                    ' when its reread record has any missing cell, so a score is written only for
                    ' a row that rereads complete.
                    If Abs(rows(i).MissingCount) <> 1 Then
                        CellWriter.ReadRecord(rows(i).RowNumber, b.NVars, ByVariables, record, b.MissingCount)
                        If b.MissingCount = 0 Then
                            For k = 1 To b.NVars
                                ' x must hold NVars entries, and each value comes from record at
                                ' the variable's VarNo column. The row given to WriteStorageValue
                                ' is the source row number, not the cached position.
                                x(k) = CDbl(record(ByVariables(k).VarNo))
                            Next k

                            For col = 1 To n
                                score = SumScaledDeviation(b, col, x, means, sd, loadings)
                                value = score
                                CellWriter.WriteStorageValue(value, 1, col, rows(i).RowNumber, counts, cells)
                            Next col
                        End If
                    End If
                Next i
            End If

        End Sub

        ''' <summary>
        ''' Copies source divided by SavedNobs - 1 into inverse, turning the sums of squares left by
        ''' a previous fit into a covariance matrix. It then sweeps that matrix on each variable
        ''' present in the current record. Afterwards the swept block holds the negative inverse of
        ''' the observed covariance block, and entry (observed k, missing c) holds the regression
        ''' coefficient of c on k, which EstimateMissingValue and ComputeCaseWeight read. The swept
        ''' set follows ByVariables, so the result fits only the missing pattern of the record read
        ''' last.
        ''' </summary>
        Public Sub InvertSymmetricMatrix( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef inverse(,) As Double, _
                ByRef source(,) As Double, _
                ByRef ByVariables() As DataTypes.ValueType)

            Dim pivot As Double
            Dim m As Integer
            Dim i As Integer
            Dim k As Integer
            Dim j As Integer
            ' SavedNobs is set at the end of RunIterativeFit to the number of rows that fit
            ' accepted.
            Dim divisor As Double = b.SavedNobs - 1
            Dim row As Integer
            Dim col As Integer

            For row = 1 To b.NVars
                For col = 1 To b.NVars
                    inverse(row, col) = source(row, col) / divisor
                Next col
            Next row

            For k = 1 To b.NVars
                If Not ByVariables(k).IsMissing Then
                    ' A pivot no larger than Epsilon2 in size is not swept; its whole row and
                    ' column are zeroed instead, so that variable drops out of later regressions
                    ' and distances. Example of one sweep: a 1×1 matrix holding 4 becomes -0.25.
                    If Abs(inverse(k, k)) > ReportSettings.Epsilon2 Then
                        pivot = inverse(k, k)
                        inverse(k, k) = -1 / inverse(k, k)
                        ' Off-diagonal entries of row and column k are divided by the original
                        ' pivot and kept symmetric.
                        For i = 1 To b.NVars
                            If i <> k Then
                                inverse(i, k) = inverse(i, k) / pivot
                                inverse(k, i) = inverse(i, k)
                            End If
                        Next i
                        For i = 1 To b.NVars
                            If i <> k Then
                                For j = 1 To b.NVars
                                    If j <> k Then
                                        ' Both factors were already divided by the pivot d above,
                                        ' so multiplying by pivot equals subtracting
                                        ' a(i,k)·a(k,j)/d on the unscaled entries. This loop must
                                        ' therefore run after the division loop.
                                        inverse(i, j) = inverse(i, j) - inverse(i, k) * inverse(k, j) * pivot
                                    End If
                                Next j
                            End If
                        Next i
                    Else
                        For m = 1 To b.NVars
                            inverse(m, k) = 0
                            inverse(k, m) = 0
                        Next m
                    End If
                End If
            Next k

        End Sub

        ''' <summary>
        ''' Rotates the first NumFactors loading columns by repeated planar rotations of each column
        ''' pair until the variance-of-squared-loadings criterion settles, with rows scaled to unit
        ''' length first and rescaled at the end. The angle for a pair follows the varimax formula
        ''' when RotationMethod is 1, and the same formula without the 1/NVars correction terms
        ''' otherwise. On return communality holds each row's squared length, which planar rotations
        ''' leave unchanged.
        ''' </summary>
        Public Sub DiagonalizeJacobi( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef loadings(,) As Double, _
                ByRef communality() As Double)

            Dim sumU As Double
            Dim scaled As Double
            Dim sumV As Double
            Dim sumC As Double
            Dim rowNorm As Double
            Dim cosPhi As Double
            Dim cos2 As Double
            Dim ratio As Double
            Dim sumD As Double
            Dim sq As Double
            Dim last As Integer = b.NumFactors - 1
            Dim nextCol As Integer
            Dim stableCount As Integer
            Dim pass As Integer = -1
            stableCount = 0
            Dim tolerance As Double
            Dim colSum As Double
            Dim colQuad As Double
            Dim sinPhi As Double
            Dim norm As Double
            Dim rowSum As Double
            Dim criterion As Double
            Dim prevCriterion As Double
            Dim u As Double
            Dim v As Double
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim a As Double
            Dim numer As Double
            Dim denom As Double
            Dim magnitude As Double
            Dim c As Double

            'Normalize the rows
            For i = 1 To b.NVars
                ' Each row is scaled to unit length before rotating, and its squared length is
                ' kept in communality so it can be restored afterwards. A row with all-zero
                ' loadings gives norm 0 and is left unscaled.
                rowSum = 0
                For j = 1 To b.NumFactors
                    rowSum = rowSum + loadings(i, j) * loadings(i, j)
                Next j
                communality(i) = rowSum
                norm = Sqrt(rowSum)
                If norm > 0 Then
                    For j = 1 To b.NumFactors
                        loadings(i, j) = loadings(i, j) / norm
                    Next j
                End If
            Next i

            Do
                ProgressReporter.DoEvents()
                criterion = 0
                For j = 1 To b.NumFactors
                    colSum = 0
                    colQuad = 0
                    For i = 1 To b.NVars
                        sq = loadings(i, j) * loadings(i, j)
                        colSum = colSum + sq
                        colQuad = colQuad + sq * sq
                    Next i
                    ' Adds each column's variance of squared loadings, (NVars·Σq⁴ −
                    ' (Σq²)²)/NVars². Example with NVars 2: squared loadings 1 and 0 give (2·1 −
                    ' 1)/4 = 0.25, while 0.5 and 0.5 give (2·0.5 − 1)/4 = 0.
                    criterion = criterion + (b.NVars * colQuad - colSum * colSum) / (b.NVars * b.NVars)
                Next j

                ' pass starts at -1, so the first criterion is only stored as prevCriterion. A
                ' later pass counts toward stopping when the change is within tolerance, 1e-7 when
                ' FactorMethod is 0 and 1e-6 otherwise. stableCount is never reset, so the fifth
                ' such pass in total ends the loop, and that is the loop's only exit.
                If pass >= 0 Then
                    If b.FactorMethod = 0 Then
                        tolerance = 0.0000001
                    Else
                        tolerance = 0.000001
                    End If
                    If Abs(criterion - prevCriterion) <= tolerance Then
                        stableCount = stableCount + 1
                        If stableCount >= 5 Then
                            Exit Do
                        End If
                    End If
                End If

                pass = pass + 1
                prevCriterion = criterion

                For j = 1 To last
                    nextCol = j + 1
                    For k = nextCol To b.NumFactors
                        sumU = 0
                        sumV = 0
                        sumC = 0
                        sumD = 0
                        ' Accumulates, over variables, u = a² − c² and v = 2ac, plus C = Σ(u² −
                        ' v²) and D = Σ2uv; these are the sums the angle formula needs.
                        For i = 1 To b.NVars
                            a = loadings(i, j)
                            c = loadings(i, k)
                            u = (a + c) * (a - c)
                            v = 2 * a * c
                            sumU = sumU + u
                            sumV = sumV + v
                            sumC = sumC + (u + v) * (u - v)
                            sumD = sumD + 2 * u * v
                        Next i

                        If b.RotationMethod = 1 Then
                            ' Varimax form: the numerator is D − 2·ΣuΣv/NVars and the denominator
                            ' is C − ((Σu)² − (Σv)²)/NVars, and their ratio is tan 4φ.
                            numer = sumD - 2 * sumU * sumV / b.NVars
                            denom = sumC - (sumU * sumU - sumV * sumV) / b.NVars
                        Else
                            numer = sumD
                            denom = sumC
                        End If

                        ' Takes cos 4φ = denom/magnitude and applies two half-angle steps to get
                        ' cos 2φ and then cos φ; sin φ takes the sign of numer. Example: numer 0
                        ' and denom −1 give cos 4φ = −1, cos 2φ = 0, and cos φ ≈ sin φ ≈ 0.707, a
                        ' 45° turn. A pair is left as it is when magnitude or sin φ is at most
                        ' 0.001.
                        magnitude = Sqrt(numer * numer + denom * denom)
                        If magnitude > 0.001 Then
                            ratio = denom / magnitude
                            cos2 = Sqrt((1 + ratio) / 2)
                            cosPhi = Sqrt((1 + cos2) / 2)
                            sinPhi = Sqrt(1 - cosPhi * cosPhi)
                            If sinPhi > 0.001 Then
                                If numer < 0 Then
                                    sinPhi = -sinPhi
                                End If
                                For i = 1 To b.NVars
                                    a = loadings(i, j)
                                    c = loadings(i, k)
                                    ' Both new values are computed from the saved a and c, so the
                                    ' pair must be read before either column is overwritten.
                                    loadings(i, j) = a * cosPhi + c * sinPhi
                                    loadings(i, k) = c * cosPhi - a * sinPhi
                                Next i
                            End If
                        End If
                    Next k
                Next j
            Loop

            'Restore the row lengths
            For i = 1 To b.NVars
                ' Multiplies each row back by the square root of its saved squared length; a row
                ' of zeros stays zero.
                rowSum = 0
                rowNorm = Sqrt(communality(i))
                For j = 1 To b.NumFactors
                    scaled = loadings(i, j) * rowNorm
                    rowSum = rowSum + scaled * scaled
                    loadings(i, j) = scaled
                Next j
            Next i

        End Sub

        ''' <summary>
        ''' Sets the weight of rows(row) to (WeightDf + p)/(WeightDf + d). Here p is the number of
        ''' present variables and d is the squared distance of x from means over those variables.
        ''' inverse must already be swept for this record's pattern. The swept block holds the
        ''' negative inverse, so subtracting its products makes d the squared Mahalanobis distance.
        ''' NonMissingCount is left holding p.
        ''' </summary>
        Public Sub ComputeCaseWeight( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef row As Integer, _
                ByRef x() As Double, _
                ByRef means() As Double, _
                ByRef inverse(,) As Double, _
                ByRef rows() As PrintRecords.RowInfo, _
                ByRef ByVariables() As DataTypes.ValueType)

            Dim distance As Double = 0
            b.NonMissingCount = 0

            Dim r As Integer
            Dim c As Integer
            Dim dev As Double

            For r = 1 To b.NVars
                If Not ByVariables(r).IsMissing Then
                    b.NonMissingCount = b.NonMissingCount + 1
                    dev = x(r) - means(r)
                    For c = 1 To b.NVars
                        If Not ByVariables(c).IsMissing Then
                            distance = distance - inverse(r, c) * (x(c) - means(c)) * dev
                        End If
                    Next c
                End If
            Next r

            ' Example: WeightDf 4, p 2 and d 2 give 6/6 = 1, while d 10 gives 6/14 ≈ 0.43, so
            ' distant rows weigh less. Each weight is added to TotalCaseWeight for rescaling at
            ' the end of the pass. With no present variables the weight is 0.
            If b.NonMissingCount > 0 Then
                rows(row).Weight = (b.WeightDf + b.NonMissingCount) / (b.WeightDf + distance)
                b.TotalCaseWeight = b.TotalCaseWeight + rows(row).Weight
            Else
                rows(row).Weight = 0
                distance = 0
            End If

        End Sub

        ''' <summary>
        ''' Adds one weighted observation x to the running means and to cov. cov holds weighted sums
        ''' of squares and cross-products about the mean, not yet a covariance. A row with
        ''' MissingCount 1 is ignored, which is how RunIterativeFit keeps incomplete rows out of
        ''' pass 0. TrueNobs and SumWeights count the accepted rows and their weights.
        ''' </summary>
        Public Sub UpdateCovariance( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef x() As Double, _
                ByRef means() As Double, _
                ByRef cov(,) As Double, _
                ByRef inverse(,) As Double, _
                ByRef ByVariables() As DataTypes.ValueType)

            If b.MissingCount <> 1 Then
                b.TrueNobs = b.TrueNobs + 1
                b.SumWeights = b.SumWeights + b.Weight

                Dim factor As Double
                Dim delta As Double
                Dim r As Integer
                Dim c As Integer
                Dim value As Double

                For r = 1 To b.NVars
                    value = x(r)
                    ' From pass 1 on with MissingMethod 2, each pair of distinct missing variables
                    ' also gains the weighted entry of the swept matrix for that pair.
                    If b.CurrentIteration > 0 And b.MissingMethod = 2 AndAlso ByVariables(r).IsMissing Then
                        For c = 1 To b.NVars
                            If r <> c And ByVariables(c).IsMissing Then
                                cov(r, c) = cov(r, c) + b.Weight * inverse(r, c)
                            End If
                        Next c
                    End If

                    ' Running update, with W the new SumWeights and w the row weight: delta = w(x
                    ' − m)/W moves the mean, and each cross-product gains (W − w)·delta·(x(c) −
                    ' m(c)). The means for c from r onward must still be the old ones, which holds
                    ' because means(r) is updated only after this loop. Example with weight 1:
                    ' values 1 then 3 give mean 1, then delta 1, mean 2 and sum of squares (2 −
                    ' 1)·1·2 = 2.
                    If b.TrueNobs > 1 Then
                        delta = b.Weight * (value - means(r)) / b.SumWeights
                        factor = (b.SumWeights - b.Weight) * delta
                        For c = r To b.NVars
                            cov(c, r) = cov(c, r) + factor * (x(c) - means(c))
                            cov(r, c) = cov(c, r)
                        Next c
                    Else
                        ' For the first accepted row there is nothing to cross with, so only the
                        ' mean moves. Means start at zero and W equals w, so the mean becomes x.
                        delta = b.Weight * (value - means(r)) / b.SumWeights
                    End If

                    means(r) = means(r) + delta
                Next r
            End If

        End Sub

        ''' <summary>
        ''' Decomposes corr through MatrixPrinter.ComputeEigenDecomposition into values and vectors
        ''' and keeps a copy of the vectors. From the eigenvalues it sets SumEigenvalues,
        ''' LogDeterminant and LogDetValid, which DetermineSubsetSize and later steps read. kstat is
        ''' the index of the first clearly negative eigenvalue when FactorMethod is 0, -1 when the
        ''' eigenvalues sum to zero, and 0 otherwise.
        ''' </summary>
        Public Sub InitializeCalculation( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef uniqueness() As Double, _
                ByRef work() As Double, _
                ByRef corr(,) As Double, _
                ByRef vectors(,) As Double, _
                ByRef values() As Double, _
                ByRef vectorsCopy(,) As Double)

            kstat = 0
            ReDim vectors(b.NVars, b.NVars)
            ReDim values(b.NVars)
            ReDim work(b.NVars)
            ReDim vectorsCopy(b.NVars, b.NVars)

            Dim i As Integer
            Dim j As Integer

            ' With FactorMethod 1 the diagonal of corr becomes 1 minus each uniqueness before
            ' decomposing, for example 0.7 for uniqueness 0.3, and the caller's corr is changed
            ' too.
            If b.FactorMethod = 1 Then
                For i = 1 To b.NVars
                    corr(i, i) = 1 - uniqueness(i)
                Next i
            End If

            MatrixPrinter.ComputeEigenDecomposition(b.NVars, 1, corr, values, vectors)

            ' vectorsCopy receives its own copy of the eigenvectors.
            For i = 1 To b.NVars
                For j = 1 To b.NVars
                    vectorsCopy(i, j) = vectors(i, j)
                Next j
            Next i

            b.LogDetValid = 1
            b.LogDeterminant = 0
            b.SumEigenvalues = 0
            ProgressReporter.DoEvents()

            For i = 1 To b.NVars
                ' With FactorMethod 0, an eigenvalue whose size is below Epsilon2 is treated as
                ' rounding noise and set to 0. One at or below -Epsilon2 stops the call with kstat
                ' set to its index. With FactorMethod 1, negative eigenvalues pass through
                ' unchanged.
                If b.FactorMethod = 0 AndAlso values(i) < ReportSettings.Epsilon2 Then
                    If Abs(values(i)) < ReportSettings.Epsilon2 Then
                        values(i) = 0
                    Else
                        kstat = i
                        Exit Sub
                    End If
                End If
                b.SumEigenvalues = b.SumEigenvalues + values(i)
                ' Only positive eigenvalues add to the log; any zero or negative one clears
                ' LogDetValid, and LogDeterminant is then not the log of the determinant.
                If values(i) > 0 Then
                    b.LogDeterminant = b.LogDeterminant + Log(values(i))
                Else
                    b.LogDetValid = 0
                End If
            Next i

            ' DetermineSubsetSize divides by SumEigenvalues, so a zero total stops here with kstat
            ' -1.
            If b.SumEigenvalues = 0 Then
                kstat = -1
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Fills x(col) for a missing variable; MissingMethod 0 puts in the mean. Any other method
        ''' uses the regression of col on the present variables from the swept matrix, and source is
        ''' inverted only when InverseReady is 0. The caller must therefore clear InverseReady
        ''' whenever the missing pattern changes. Only present variables enter the loop, so the
        ''' placeholder held by other missing cells never contributes.
        ''' </summary>
        Public Sub EstimateMissingValue( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef col As Integer, _
                ByRef x() As Double, _
                ByRef means() As Double, _
                ByRef inverse(,) As Double, _
                ByRef source(,) As Double, _
                ByRef ByVariables() As DataTypes.ValueType)

            Dim estimate As Double
            Dim coef As Double
            Dim k As Integer
            Dim adjust As Double

            Select Case b.MissingMethod
                Case 0
                    x(col) = means(col)
                Case Else
                    If b.InverseReady = 0 Then
                        b.InverseReady = 1
                        InvertSymmetricMatrix(b, inverse, source, ByVariables)
                    End If
                    If ByVariables(col).IsMissing Then
                        estimate = means(col)
                        adjust = 0
                        ' Example: means 10 and 20, coefficient 0.5 for variable 1 and x(1) = 14
                        ' give x(2) = 20 + 0.5·(14 − 10) = 22.
                        For k = 1 To b.NVars
                            If Not ByVariables(k).IsMissing Then
                                coef = inverse(k, col)
                                adjust = adjust + coef * x(k)
                                estimate = estimate - coef * means(k)
                            End If
                        Next k
                        x(col) = estimate + adjust
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Turns the retained eigenvectors in loadings into factor loadings and forms the
        ''' reproduced matrix, leaving residuals in crossProducts. It then optionally rotates and
        ''' derives communalities, per-factor sums of squares and the factor cross-product block.
        ''' crossProducts must hold the analysed matrix on entry. It ends with residuals outside its
        ''' top-left NumFactors block, which is overwritten last.
        ''' </summary>
        Public Sub PrepareDecomposition( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef eigenvalues() As Double, _
                ByRef communality() As Double, _
                ByRef sd() As Double, _
                ByRef reproduced(,) As Double, _
                ByRef loadings(,) As Double, _
                ByRef crossProducts(,) As Double, _
                ByRef loadingsCopy(,) As Double, _
                ByRef rotated(,) As Double, _
                ByRef factorSums() As Double)

            Dim value As Double
            Dim sum As Double
            Dim total As Double
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            If b.FactorMethod = 0 Then
                For i = 1 To b.NVars
                    ' Negative eigenvalues are clipped to 0 for FactorMethod 0, so the square
                    ' roots below stay real.
                    If eigenvalues(i) < 0 Then
                        eigenvalues(i) = 0
                    End If
                Next i
            End If

            ProgressReporter.DoEvents()

            ReDim loadingsCopy(b.NVars, b.NumFactors)
            For i = 1 To b.NVars
                For j = 1 To b.NumFactors
                    ' Each eigenvector column j is scaled by the square root of its eigenvalue. In
                    ' covariance mode it is also divided by the variable's sd, so the loading is
                    ' per unit of standard deviation. Example: entry 0.5 and eigenvalue 4 give
                    ' 1.0, or 0.5 when sd is 2.
                    If b.CorrMatFlag = 1 Then
                        loadings(i, j) = loadings(i, j) * Sqrt(eigenvalues(j))
                    Else
                        loadings(i, j) = loadings(i, j) * (Sqrt(eigenvalues(j)) / sd(i))
                    End If
                    loadingsCopy(i, j) = loadings(i, j)
                Next j
            Next i

            ' reproduced = loadings·loadings' over the retained factors, filled for j ≥ i and
            ' mirrored.
            For i = 1 To b.NVars
                For j = i To b.NVars
                    sum = 0
                    For k = 1 To b.NumFactors
                        sum = sum + loadings(i, k) * loadings(j, k)
                    Next k
                    reproduced(i, j) = sum
                    reproduced(j, i) = sum
                Next j
            Next i

            ProgressReporter.DoEvents()

            ' Subtracting reproduced leaves the residual matrix in crossProducts.
            For i = 1 To b.NVars
                For j = 1 To b.NVars
                    crossProducts(i, j) = crossProducts(i, j) - reproduced(i, j)
                Next j
            Next i

            For i = 1 To b.NVars
                For j = i To b.NVars
                    sum = 0
                    For k = 1 To b.NumFactors
                        sum = sum + loadings(i, k) * loadings(j, k)
                    Next k
                    reproduced(i, j) = sum
                    reproduced(j, i) = sum
                Next j
            Next i

            ReDim communality(b.NVars)
            ' A rotation changes loadings in place, and DiagonalizeJacobi returns the
            ' communalities. Without rotation, each communality is the row's sum of squared
            ' loadings. Both give the same values, because rotation keeps row lengths.
            If b.RotationMethod > 0 Then
                DiagonalizeJacobi(b, loadings, communality)
            Else
                For i = 1 To b.NVars
                    total = 0
                    For j = 1 To b.NumFactors
                        total = total + loadings(i, j) * loadings(i, j)
                    Next j
                    communality(i) = total
                Next i
            End If

            ReDim rotated(b.NVars, b.NumFactors)
            ReDim factorSums(b.NVars)
            ' For a retained factor j, factorSums(j) is the sum of squared final loadings in
            ' column j. For i beyond NumFactors it is eigenvalue i, so the vector covers all NVars
            ' components. rotated receives a copy of the final loadings.
            For i = 1 To b.NVars
                If i > b.NumFactors Then
                    factorSums(i) = eigenvalues(i)
                End If
                For j = 1 To b.NumFactors
                    value = loadings(i, j)
                    factorSums(j) = factorSums(j) + value * value
                    rotated(i, j) = loadings(i, j)
                Next j
            Next i

            ProgressReporter.DoEvents()

            ' Overwrites the top-left NumFactors block of crossProducts with loadings'·loadings;
            ' entries outside it keep their residuals.
            For i = 1 To b.NumFactors
                For j = i To b.NumFactors
                    sum = 0
                    For k = 1 To b.NVars
                        sum = sum + loadings(k, i) * loadings(k, j)
                    Next k
                    crossProducts(i, j) = sum
                    crossProducts(j, i) = sum
                Next j
            Next i

        End Sub

        ''' <summary>
        ''' Builds factor score coefficients in coefficients, then loads work with the loadings that
        ''' match the rotation choice. Without rotation, each eigenvector column is divided by the
        ''' square root of its eigenvalue. With rotation, the NumFactors block of coefficients is
        ''' inverted into work by Gauss-Jordan elimination, and source is multiplied by that
        ''' inverse. work is reused, so its inverse must be consumed before the last loop overwrites
        ''' it.
        ''' </summary>
        Public Sub ComputeMatrixInverse( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef eigenvalues() As Double, _
                ByRef vectors(,) As Double, _
                ByRef work(,) As Double, _
                ByRef source(,) As Double, _
                ByRef coefficients(,) As Double, _
                ByRef unrotated(,) As Double, _
                ByRef rotated(,) As Double)

            ProgressReporter.DoEvents()

            Dim det As Double
            Dim pivot As Double
            Dim factor As Double
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            ' Example: eigenvector entry 0.6 and eigenvalue 9 give coefficient 0.2. An eigenvalue
            ' at or below Epsilon2 gives 0 rather than dividing by a near-zero root.
            If b.RotationMethod = 0 Then
                For i = 1 To b.NVars
                    For j = 1 To b.NVars
                        If eigenvalues(j) > ReportSettings.Epsilon2 Then
                            coefficients(i, j) = vectors(i, j) / Sqrt(eigenvalues(j))
                        Else
                            coefficients(i, j) = 0
                        End If
                    Next j
                Next i
            Else
                ' work starts as the identity. Applying to it every row operation that reduces the
                ' coefficients block to the identity leaves the block's inverse in work and uses
                ' up the block.
                For i = 1 To b.NumFactors
                    For j = 1 To b.NumFactors
                        work(i, j) = 0
                    Next j
                    work(i, i) = 1
                Next i

                ' det collects the product of the pivots. Pivots are taken from the diagonal in
                ' order with no row exchanges, and a zero pivot row is not scaled.
                det = 1
                For i = 1 To b.NumFactors
                    pivot = coefficients(i, i)
                    det = det * pivot
                    If pivot <> 0 Then
                        For j = 1 To b.NumFactors
                            coefficients(i, j) = coefficients(i, j) / pivot
                            work(i, j) = work(i, j) / pivot
                        Next j
                    End If
                    For j = 1 To b.NumFactors
                        If i <> j Then
                            factor = coefficients(j, i)
                            For k = 1 To b.NumFactors
                                coefficients(j, k) = coefficients(j, k) - factor * coefficients(i, k)
                                work(j, k) = work(j, k) - factor * work(i, k)
                            Next k
                        End If
                    Next j
                Next i

                ' coefficients(i, j) = Σk source(i, k)·work(k, j), written for NumFactors columns.
                ' This must follow elimination because it overwrites the reduced block.
                For i = 1 To b.NVars
                    For j = 1 To b.NumFactors
                        coefficients(i, j) = 0
                        For k = 1 To b.NumFactors
                            coefficients(i, j) = coefficients(i, j) + source(i, k) * work(k, j)
                        Next k
                    Next j
                Next i
            End If

            ProgressReporter.DoEvents()

            ' work ends holding the unrotated loadings when RotationMethod is 0 and the rotated
            ' ones otherwise.
            For i = 1 To b.NVars
                For j = 1 To b.NumFactors
                    If b.RotationMethod = 0 Then
                        work(i, j) = unrotated(i, j)
                    Else
                        work(i, j) = rotated(i, j)
                    End If
                Next j
            Next i

            ProgressReporter.DoEvents()

        End Sub

        ''' <summary>
        ''' Estimates means and the cross-product matrix and, when NumIterations is above 0, repeats
        ''' the fit so missing cells can be re-estimated and rows reweighted from the previous pass.
        ''' Each pass records the trace of the variances, its row count and the trace's percentage
        ''' change, which shows how far the estimates still move. With NumIterations 0 there is one
        ''' pass, and WeightMethod and MissingMethod are forced to 0. Afterwards prevMeans is reused
        ''' to hold each variable's standard deviation.
        ''' </summary>
        Public Sub RunAnalysis( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef rank() As Integer, _
                ByRef pattern() As Integer, _
                ByRef record() As Object, _
                ByRef cov(,) As Double, _
                ByRef inverse(,) As Double, _
                ByRef prevCov(,) As Double, _
                ByRef trace() As Double, _
                ByRef counts() As Integer, _
                ByRef values() As Double, _
                ByRef change() As Double, _
                ByRef means() As Double, _
                ByRef prevMeans() As Double, _
                ByRef rows() As PrintRecords.RowInfo, _
                ByRef labels() As String, _
                ByRef ByVariables() As DataTypes.ValueType, _
                ByRef o As FENBEFEN.PanelFrm)

            kstat = 0

            ' prevCov, inverse and prevMeans start zeroed. Pass 0 never reads them, because no
            ' cell is estimated and no weight is computed there.
            ReDim prevCov(b.NVars, b.NVars)
            ReDim inverse(b.NVars, b.NVars)
            ReDim prevMeans(b.NVars)

            b.RowsCached = 0

            ' rows is sized for every possible source row; PrepareSamples trims it to the kept
            ' rows.
            ReDim rows(b.FinishRow)
            ' Only an iterative run pre-scans and caches rows through PrepareSamples. Otherwise
            ' RowsCached stays 0, and the first fit scans the source range and caches it.
            If b.NumIterations > 0 Then

                PrepareSamples(b, kstat, rank, pattern, rows, record, ByVariables, o)

                If kstat <> 0 Then Exit Sub

            Else
                b.WeightMethod = 0
                b.MissingMethod = 0
            End If

            ' Pattern order is switched on (-1) only when regression fill-in or case weighting
            ' needs a swept matrix for each row. RunIterativeFit can then sweep once per missing
            ' pattern instead of once per row.
            If b.MissingMethod = 2 Or b.WeightMethod = 1 Then
                b.UsePatternOrder = -1
            Else
                b.UsePatternOrder = 0
            End If

            ReDim trace(b.NumIterations)
            ReDim counts(b.NumIterations)
            ReDim change(b.NumIterations)

            Dim iteration As Integer
            Dim i As Integer
            Dim j As Integer

            For iteration = 0 To b.NumIterations

                With o
                    NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1028376) & iteration)
                End With

                ProgressReporter.DoEvents()

                b.CurrentIteration = iteration

                ' RunIterativeFit sets kstat to 1 when too few rows or too little weight were
                ' accepted.
                RunIterativeFit(b, kstat, pattern, rank, cov, inverse, prevCov, means, prevMeans, values, record, rows, ByVariables, o)

                'Check if error occured during fit
                If kstat = 1 Then Exit Sub

                trace(b.CurrentIteration) = 0
                counts(b.CurrentIteration) = CInt(b.TrueNobs)

                ' prevCov and prevMeans snapshot this pass's sums of squares and means. The next
                ' pass reads them for fill-in and weights, and InvertSymmetricMatrix divides them
                ' by SavedNobs − 1.
                For i = 1 To b.NVars
                    trace(b.CurrentIteration) = trace(b.CurrentIteration) + cov(i, i) / (b.TrueNobs - 1)
                    prevMeans(i) = means(i)

                    For j = 1 To b.NVars
                        prevCov(i, j) = cov(i, j)
                    Next j
                Next i

                If b.NumIterations > 0 Then
                    If b.CurrentIteration > 0 Then
                        ' Example: trace 10 then 10.5 gives (10.5/10 − 1)·100 = 5.
                        change(b.CurrentIteration) = (trace(b.CurrentIteration) / trace(b.CurrentIteration - 1) - 1) * 100
                    Else
                        change(b.CurrentIteration) = 0
                    End If
                End If

            Next iteration

            ReDim prevCov(b.NVars, b.NVars)
            ReDim prevMeans(b.NVars)

            'Calculate the standard deviations
            For i = 1 To b.NVars
                ' Standard deviation is the square root of the final sum of squares over TrueNobs
                ' − 1.
                prevMeans(i) = Sqrt(cov(i, i) / (b.TrueNobs - 1))
            Next i

        End Sub

        ''' <summary>
        ''' Turns the sums of squares in cov into a covariance matrix, or into correlations when
        ''' CorrMatFlag is 1, then copies the result into corr and corrCopy and sets
        ''' OffDiagonalIndex. kstat is the index of a variable whose variance is at or below
        ''' Epsilon2, -1 when a product of standard deviations is not positive, and 0 otherwise. In
        ''' correlation mode cov ends with correlations off the diagonal and 1 on it.
        ''' </summary>
        Public Sub CholeskyFactor( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef cov(,) As Double, _
                ByRef corr(,) As Double, _
                ByRef corrCopy(,) As Double)

            kstat = 0

            Dim value As Double
            Dim product As Double
            Dim upper As Integer
            Dim divisor As Double
            Dim sumSq As Double
            Dim diagSq As Double
            Dim crossDiag As Double
            Dim i As Integer
            Dim j As Integer

            ' Dividing by TrueNobs − 1 gives the covariance matrix; with CenteringFlag 1, cov is
            ' used as it stands.
            If b.CenteringFlag = 0 Then
                divisor = b.TrueNobs - 1
                For i = 1 To b.NVars
                    For j = 1 To b.NVars
                        cov(i, j) = cov(i, j) / divisor
                    Next j
                Next i
            End If

            ProgressReporter.DoEvents()

            'Convert to correlation matrix if necessary
            If b.CorrMatFlag = 1 Then
                ' The diagonal is replaced by standard deviations first, so the divisions below
                ' use converted values.
                For i = 1 To b.NVars
                    If cov(i, i) <= ReportSettings.Epsilon2 Then
                        kstat = i
                        Exit Sub
                    End If
                    cov(i, i) = Sqrt(cov(i, i))
                Next i

                For i = 1 To b.NVars
                    upper = i - 1
                    ' Only the lower triangle j < i is visited and then mirrored, so each pair is
                    ' divided once. Example: variances 4 and 9 with cross term 3 give 3/(2·3) =
                    ' 0.5.
                    For j = 1 To upper
                        If i <> 1 Or j <> 1 Then
                            product = cov(i, i) * cov(j, j)
                            If product <= 0 Then
                                kstat = -1
                                Exit Sub
                            End If
                            cov(i, j) = cov(i, j) / product
                            cov(j, i) = cov(i, j)
                            corr(j, i) = cov(j, i)
                            corr(i, j) = cov(i, j)
                        End If
                    Next j
                    corr(i, i) = 1
                Next i
            Else
                For i = 1 To b.NVars
                    For j = 1 To i
                        corr(i, j) = cov(i, j)
                        corr(j, i) = corr(i, j)
                    Next j
                Next i
            End If

            ProgressReporter.DoEvents()

            ReDim corrCopy(b.NVars, b.NVars)

            sumSq = 0
            diagSq = 0
            crossDiag = 0

            ' OffDiagonalIndex is the square root of the sum of squared off-diagonal entries over
            ' the sum of the matching diagonal products. For a correlation matrix that denominator
            ' is NVars(NVars − 1), which makes the index the root mean square correlation.
            ' Example: two variables with correlation 0.5 give √(0.5/2) = 0.5.
            For i = 1 To b.NVars
                For j = 1 To b.NVars
                    corrCopy(i, j) = corr(i, j)
                    value = corr(i, j)
                    sumSq = sumSq + value * value

                    If i = j Then
                        diagSq = diagSq + value * value
                    Else
                        crossDiag = crossDiag + corr(i, i) * corr(j, j)
                    End If
                Next j
            Next i

            ProgressReporter.DoEvents()

            If crossDiag <> 0 Then
                b.OffDiagonalIndex = Sqrt((sumSq - diagSq) / crossDiag)
            Else
                b.OffDiagonalIndex = 0
            End If

            ' In correlation mode the diagonal of cov still holds standard deviations here, so it
            ' is reset to 1.
            If b.CorrMatFlag = 1 Then
                For i = 1 To b.NVars
                    cov(i, i) = 1
                Next i
            End If

        End Sub

        ''' <summary>
        ''' One estimation pass: rereads each row, fills or flags its missing cells, optionally
        ''' computes a case weight, and accumulates means and sums of squares from zero. With
        ''' RowsCached 0 it scans StartRow to FinishRow and records in rows each allowed row with at
        ''' least one present value. Otherwise it walks cached rows 1 to VaryingRows. It sets
        ''' RowsCached to 1 and SavedNobs to the number of accepted rows, and sets kstat to 1 when
        ''' fewer than two rows or almost no weight were accepted.
        ''' </summary>
        Public Sub RunIterativeFit( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef pattern() As Integer, _
                ByRef rank() As Integer, _
                ByRef cov(,) As Double, _
                ByRef inverse(,) As Double, _
                ByRef prevCov(,) As Double, _
                ByRef means() As Double, _
                ByRef prevMeans() As Double, _
                ByRef x() As Double, _
                ByRef record() As Object, _
                ByRef rows() As PrintRecords.RowInfo, _
                ByRef ByVariables() As DataTypes.ValueType, _
                ByRef o As FENBEFEN.PanelFrm)

            kstat = 0

            'Get means and SS's
            ReDim cov(b.NVars, b.NVars)
            ReDim means(b.NVars)
            ReDim x(b.NVars)

            ' Totals restart at zero each pass, so cov and means describe this pass alone.
            b.TrueNobs = 0
            b.PrevPattern = -2
            b.SumWeights = 0
            b.TotalCaseWeight = 0

            Dim valid As Integer
            Dim ap As Integer
            Dim jp As Integer

            ' Before caching, jj runs over source row numbers and VaryingRows is rebuilt as rows
            ' are accepted. After caching, jj runs over cached positions.
            If b.RowsCached = 0 Then
                ReDim record(b.NumberOfColumns)
                b.VaryingRows = 0
                ap = b.StartRow
                jp = b.FinishRow
            Else
                ap = 1
                jp = b.VaryingRows
            End If

            Dim jj As Integer
            Dim k As Integer
            Dim ja As Integer
            Dim col As Integer
            Dim scale As Double

            For jj = ap To jp
                ' Every 50 rows control is yielded and jj is appended to RichTextBox_Notes.
                If jj Mod 50 = 0 Then
                    ProgressReporter.DoEvents()
                    With o
                        NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1181998) & jj)
                    End With
                End If

                ' An uncached row is used only when CInt of FilterEngine.IsRowAllowed is -1, which
                ' is what CInt gives for True. Cached rows were already filtered.
                If b.RowsCached = 0 Then
                    valid = CInt(FilterEngine.IsRowAllowed(jj))
                Else
                    valid = -1
                End If

                If valid = -1 Then
                    ' UsePatternOrder holds -1 or 0, so Not turns it into 0 or -1. On pass 0, or
                    ' with pattern order off, rows are taken in stored order and the swept matrix
                    ' is rebuilt for every row. Otherwise rows come in rank order and the matrix
                    ' is rebuilt only when the pattern number changes. PrevPattern is reset to -2
                    ' at the start of each pass.
                    If b.CurrentIteration = 0 Or Not b.UsePatternOrder Then
                        k = jj
                        b.InverseReady = 0
                    Else
                        k = rank(jj)
                        If b.PrevPattern <> pattern(k) Then
                            b.InverseReady = 0
                            b.PrevPattern = pattern(k)
                        End If
                    End If

                    If b.RowsCached = 1 Then
                        ' Weights stay 1 in passes 0 and 1. ComputeCaseWeight first runs in pass
                        ' 1, so its weights are read from pass 2 on.
                        If b.CurrentIteration < 2 Or b.WeightMethod = 0 Then
                            b.Weight = 1
                        Else
                            b.Weight = rows(k).Weight
                        End If

                        CellWriter.ReadRecord(rows(k).RowNumber, b.NVars, ByVariables, record, b.MissingCount)
                    Else
                        CellWriter.ReadRecord(k, b.NVars, ByVariables, record, b.MissingCount)

                        If b.MissingCount < b.NVars Then
                            b.VaryingRows = b.VaryingRows + 1
                            rows(b.VaryingRows).RowNumber = k
                            If b.CurrentIteration < 2 Or b.WeightMethod = 0 Then
                                b.Weight = 1
                            Else
                                b.Weight = rows(b.VaryingRows).Weight
                            End If
                        End If
                    End If

                    If b.MissingCount < b.NVars Then

                        For ja = 1 To b.NVars
                            If ByVariables(ja).IsMissing Then
                                ' Missing cells get a huge negative placeholder. From pass 1 on it
                                ' is overwritten by EstimateMissingValue, and on pass 0 the row is
                                ' excluded before the value is used.
                                x(ja) = -1.7E+308
                            Else
                                x(ja) = CDbl(record(ByVariables(ja).VarNo))
                            End If
                        Next ja

                        ' MissingCount is recomputed here. On pass 0 any missing cell sets it to
                        ' 1, so UpdateCovariance skips the row and the first estimates use
                        ' complete rows only. From pass 1 on each missing cell is filled from
                        ' prevMeans and prevCov, and MissingCount stays 0.
                        b.MissingCount = 0
                        For col = 1 To b.NVars
                            If ByVariables(col).IsMissing Then
                                If b.CurrentIteration = 0 Then
                                    b.MissingCount = 1
                                Else
                                    EstimateMissingValue(b, col, x, prevMeans, inverse, prevCov, ByVariables)
                                End If
                            End If
                        Next col

                        ' Case weights need the swept matrix even when no cell was estimated this
                        ' row, so it is built here unless EstimateMissingValue already did.
                        If b.WeightMethod = 1 And b.CurrentIteration > 0 Then
                            If b.InverseReady = 0 Then
                                b.InverseReady = 1
                                InvertSymmetricMatrix(b, inverse, prevCov, ByVariables)
                            End If

                            ComputeCaseWeight(b, k, x, prevMeans, inverse, rows, ByVariables)
                        End If

                        UpdateCovariance(b, x, means, cov, inverse, ByVariables)
                    End If
                End If
            Next jj

            b.RowsCached = 1
            b.SavedNobs = b.TrueNobs

            ' Fewer than two accepted rows, or a total weight below Epsilon2, ends the pass with
            ' kstat 1; RowsCached and SavedNobs are already updated.
            If b.TrueNobs < 2 Or b.SumWeights < ReportSettings.Epsilon2 Then
                kstat = 1
                Exit Sub
            End If

            ' Weights are multiplied by TrueNobs/TotalCaseWeight, so the weights added to
            ' TotalCaseWeight in this pass sum to TrueNobs. Example: 4 rows with total weight 2
            ' are each doubled.
            If b.WeightMethod = 1 And b.TotalCaseWeight > 0 Then
                scale = b.TrueNobs / b.TotalCaseWeight
                For jj = 1 To b.VaryingRows
                    rows(jj).Weight = rows(jj).Weight * scale
                Next jj
            End If

        End Sub

        ''' <summary>
        ''' Sets NumFactors from FactorCriterion according to FactorSelection. Selection 1 takes the
        ''' criterion as a fixed count, 2 as an eigenvalue cut-off, and any other value as a
        ''' percentage of SumEigenvalues to exceed. FactorMethod 1 always uses the fixed count.
        ''' kstat is 1 for a fixed count below 1, 2 when no leading eigenvalue reaches the cut-off,
        ''' 3 when the final count is below 1, and 0 otherwise.
        ''' </summary>
        Public Sub DetermineSubsetSize( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef eigenvalues() As Double)

            kstat = 0
            b.NumFactors = 0

            If b.FactorMethod = 1 Then
                b.FactorSelection = 1
            End If

            Dim i As Integer
            Dim target As Double
            Dim cumulative As Double

            Select Case b.FactorSelection
                Case 1
                    ' A count above NVars is capped at NVars. In between, CInt rounds halves to
                    ' the even number, so 2.5 gives 2 and 3.5 gives 4.
                    If b.FactorCriterion < 1 Then
                        ' Leave the count at zero
                    ElseIf b.FactorCriterion > b.NVars Then
                        b.NumFactors = b.NVars
                    Else
                        b.NumFactors = CInt(b.FactorCriterion)
                    End If
                    If b.NumFactors <= 0 Then
                        kstat = 1
                        Exit Sub
                    End If

                Case 2
                    ' The count is the number of eigenvalues before the first one below the
                    ' cut-off, so eigenvalues must be in descending order for it to mean all that
                    ' reach the cut-off. Example: 2.5, 1.2, 0.8, 0.5 with cut-off 1 give 2. If the
                    ' last one reaches the cut-off, all NVars are kept.
                    For i = 1 To b.NVars
                        If eigenvalues(i) < b.FactorCriterion Then
                            b.NumFactors = i - 1
                            Exit For
                        End If
                    Next i
                    If eigenvalues(b.NVars) >= b.FactorCriterion Then
                        b.NumFactors = b.NVars
                    End If
                    If b.NumFactors = 0 Then
                        kstat = 2
                        Exit Sub
                    End If

                Case Else
                    ' The count is the first i whose cumulative share exceeds FactorCriterion/100.
                    ' Example: eigenvalues 3, 1, 0.5, 0.5 (sum 5) with 70 give shares 0.6 then
                    ' 0.8, so 2. If no share exceeds the target, all NVars are kept.
                    target = b.FactorCriterion / 100
                    cumulative = 0
                    For i = 1 To b.NVars
                        cumulative = cumulative + eigenvalues(i) / b.SumEigenvalues
                        If cumulative > target Then
                            b.NumFactors = i
                            Exit For
                        End If
                    Next i
                    If b.NumFactors = 0 Then
                        b.NumFactors = b.NVars
                    End If
            End Select

            If b.NumFactors < 1 Then
                kstat = 3
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Reads an NVars×NVars symmetric matrix directly from records 1 to NVars into inputMatrix,
        ''' one record per matrix row, and takes each diagonal's square root as sd. With
        ''' CenteringFlag 1 each record supplies the lower triangle up to its diagonal (record 2
        ''' gives columns 1 and 2); otherwise it supplies the upper triangle from its diagonal on.
        ''' Each value read is mirrored across the diagonal. kstat is 1 for a diagonal that is not
        ''' positive, 2 for a missing cell in the part read, 3 when the accepted count differs from
        ''' NVars, and 0 otherwise.
        ''' </summary>
        Public Sub ComputeCholeskyFactor( _
                ByRef b As Boundaries.AnalysisState, _
                ByRef kstat As Integer, _
                ByRef inputMatrix(,) As Double, _
                ByRef lowerFactor(,) As Double, _
                ByRef upperFactor(,) As Double, _
                ByRef pivots() As Double, _
                ByRef sd() As Double, _
                ByRef values() As Double, _
                ByRef record() As Object, _
                ByRef ByVariables() As DataTypes.ValueType)

            Dim row As Integer
            Dim col As Integer
            Dim diag As Integer

            ' inputMatrix gets at least 3 columns even for fewer variables. Below, diag is reused
            ' as the current row index.
            If b.NVars > 3 Then
                diag = b.NVars
            Else
                diag = 3
            End If

            ReDim inputMatrix(b.NVars, diag)
            ReDim pivots(b.NVars)
            ReDim sd(b.NVars)
            ReDim upperFactor(b.NVars, b.NVars)
            ReDim lowerFactor(b.NVars, b.NVars)
            b.TrueNobs = 0
            ReDim values(b.NVars)
            ReDim record(b.NumberOfColumns)

            kstat = 0

            Dim k As Integer
            Dim first As Integer
            Dim last As Integer

            For row = 1 To b.NVars
                If row Mod 10 = 0 Then
                    ProgressReporter.DoEvents()
                End If

                diag = row
                CellWriter.ReadRecord(row, b.NVars, ByVariables, record, b.MissingCount)
                b.MissingCount = 0

                If b.CenteringFlag = 1 Then
                    first = 1
                    last = diag
                Else
                    first = diag
                    last = b.NVars
                End If

                ' A missing cell stops the row at once with MissingCount 1, and that ends the
                ' whole read with kstat 2.
                For k = first To last
                    If ByVariables(k).IsMissing Then
                        b.MissingCount = 1
                        Exit For
                    End If
                    values(k) = CDbl(record(ByVariables(k).VarNo))
                Next k

                If b.MissingCount <> 1 Then
                    b.TrueNobs = b.TrueNobs + 1
                    For col = first To last
                        inputMatrix(col, diag) = values(col)
                        inputMatrix(diag, col) = values(col)
                        If col = diag Then
                            ' The diagonal is checked when col reaches diag, which is the last
                            ' column read under CenteringFlag 1 and the first otherwise.
                            If inputMatrix(col, col) > 0 Then
                                sd(col) = Sqrt(inputMatrix(col, col))
                            Else
                                kstat = 1
                                Exit Sub
                            End If
                        End If
                    Next col
                Else
                    kstat = 2
                    Exit Sub
                End If
            Next row

            If b.TrueNobs <> b.NVars Then
                kstat = 3
                Exit Sub
            End If

        End Sub

    End Module

End Namespace
