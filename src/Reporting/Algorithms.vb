' Parses a model formula into factors, terms and a parameter count, then searches candidate points
' for a set of runs that maximizes the determinant of the information matrix. ParseSpecification
' fills ModelState by rewriting the text through ParseFormula, ParseGroup, CombineBoundedTerms,
' NormalizeExpression and RemoveInnermostBrackets. RunAnalysis then builds candidates, expands
' them into model columns with BuildLikelihoods, and runs several starts: SampleConfigurations
' seeds the runs, ExchangeDesignPoints refines them, and the best determinant is kept. The p-by-p
' matrix is a flat column-major array that AccumulateCrossProducts fills and InvertWithDeterminant
' inverts in place, so MultiplyQuadraticForm must run after each inversion before variances are
' read.
Namespace Reporting
Friend Module Algorithms

    ''' <summary>
    ''' Fills model so that column c holds the expanded regression vector of candidate c: an
    ''' optional intercept, one row per continuous term, one row per contrast for terms with
    ''' categorical factors, then block indicator rows. With input candidates the rows are copied as
    ''' given and numColumns is set to their count. Otherwise model is re-dimensioned here to
    ''' NumParameters by NumCandidates, replacing the caller's allocation. The row order must match
    ''' the parameter count ParseSpecification computed, since every later matrix step indexes rows
    ''' 1 to NumParameters.
    ''' </summary>
    Public Sub BuildLikelihoods(ByRef state As ModelState, ByRef numColumns As Integer, ByRef candidates(,) As Double, ByRef model(,) As Double)
        Dim counter As Integer, row As Integer, k As Integer, stride As Integer, lev As Integer, levelIndex As Integer
        Dim levels() As Integer
        Dim numCategorical As Integer, numCombos As Integer, numLevels As Integer, numContinuous As Integer
        Dim product As Double
        Dim col As Integer

        If state.NumInputCandidates = 0 Then
            ReDim model(state.NumParameters, state.NumCandidates)
            ReDim levels(state.NumFactors)
            Dim term As Integer
            ' isCategorical copies each factor's Count, which ParseSpecification sets to 1 only
            ' for factors named in the categorical list and otherwise leaves at 0; every test
            ' below compares it with 0 or 1.
            Dim isCategorical(state.NumFactors) As Integer
            Dim factor As Integer
            For factor = 1 To state.NumFactors
                isCategorical(factor) = state.Factors(factor).Count
            Next
            For col = 1 To state.NumCandidates
                ' ProgressReporter.DoEvents is called only on every 100th candidate rather than on
                ' each one.
                If col Mod 100 = 0 Then
                    ProgressReporter.DoEvents()
                End If
                ' Effects coding per categorical factor: with numLevels levels it writes
                ' numLevels-1 values into .Values, 1 at the chosen level and 0 elsewhere, or -1
                ' everywhere when the last level is chosen. Example with 3 levels: level 1 gives
                ' (1, 0), level 2 gives (0, 1), level 3 gives (-1, -1). The values overwrite the
                ' factor's shared .Values array for the current candidate only and are read back
                ' within this same column.
                For factor = 1 To state.NumFactors
                    If isCategorical(factor) = 1 Then
                        With state.Factors(factor)
                            ' The candidate stores a categorical level as a number; CInt turns it
                            ' into the level index compared below.
                            levels(factor) = CInt(candidates(factor, col))
                            numLevels = .Index
                            For lev = 1 To numLevels - 1
                                If levels(factor) = numLevels Then
                                    .Values(lev) = -1.0
                                ElseIf levels(factor) = lev Then
                                    .Values(lev) = 1.0
                                Else
                                    .Values(lev) = 0.0
                                End If
                            Next
                        End With
                    End If
                Next
                ' The intercept row exists only for a single block with Intercept = 1. With
                ' several blocks the indicator rows at the end take its place, which matches
                ' ParseSpecification adding NumBlocks - 1 to a count that already includes the
                ' intercept.
                If state.NumBlocks = 1 Then
                    If state.Intercept = 1 Then
                        row = 1
                        model(row, col) = 1.0
                    Else
                        row = 0
                    End If
                Else
                    row = 0
                End If
                For term = 1 To state.NumTerms
                    product = 1.0
                    numContinuous = 0
                    numCategorical = 0
                    numCombos = 1
                    ' Walks the factors of the term: continuous ones multiply their raw candidate
                    ' values into product, categorical ones multiply numCombos by their contrast
                    ' count. Example: a term of continuous A and a 3-level categorical B gives
                    ' product = A's value and numCombos = 2.
                    For k = 1 To state.Terms(term).Version
                        factor = state.Terms(term).Widths(k)
                        If isCategorical(factor) = 0 Then
                            product = product * candidates(factor, col)
                            numContinuous = numContinuous + 1
                        Else
                            numCategorical = numCategorical + 1
                            numCombos = numCombos * (state.Factors(factor).Index - 1)
                        End If
                    Next
                    ' A purely continuous term takes exactly one row. A term with categorical
                    ' factors takes numCombos rows, each first set to the continuous product and
                    ' then multiplied by one contrast value per categorical factor.
                    If numCategorical = 0 Then
                        row = row + 1
                        model(row, col) = product
                    Else
                        For lev = 1 To numCombos
                            model(row + lev, col) = product
                        Next
                        ' Fills the rows as an odometer: factors are taken from last to first, the
                        ' last categorical factor changes its contrast index on every row, and
                        ' each earlier one holds its index for stride rows, stride being the
                        ' product of the later factors' contrast counts. Example with two 3-level
                        ' factors A then B: numCombos = 4, B runs 1, 2, 1, 2 and A runs 1, 1, 2,
                        ' 2, giving A1B1, A1B2, A2B1, A2B2.
                        stride = 1
                        For k = state.Terms(term).Version To 1 Step -1
                            factor = state.Terms(term).Widths(k)
                            If isCategorical(factor) = 1 Then
                                With state.Factors(factor)
                                    numLevels = .Index
                                    levelIndex = 1
                                    counter = 0
                                    For lev = 1 To numCombos
                                        counter = counter + 1
                                        ' counter counts the rows spent on the current contrast
                                        ' index; once it passes stride the index advances,
                                        ' wrapping from numLevels back to 1 because only indices 1
                                        ' to numLevels-1 hold contrasts.
                                        If counter > stride Then
                                            levelIndex = levelIndex + 1
                                            If levelIndex = numLevels Then
                                                levelIndex = 1
                                            End If
                                            counter = 1
                                        End If
                                        model(row + lev, col) = model(row + lev, col) * .Values(levelIndex)
                                    Next
                                    stride = stride * (numLevels - 1)
                                End With
                            End If
                        Next
                        ' row now points at the last row written, so the next term starts right
                        ' after this term's block of numCombos rows.
                        row = row + numCombos
                    End If
                Next
                ' Block indicators come from candidate rows NumFactors+1 onward, where RunAnalysis
                ' writes 1 for the candidate's own block.
                If state.NumBlocks > 1 Then
                    For factor = 1 To state.NumBlocks
                        model(row + factor, col) = candidates(factor + state.NumFactors, col)
                    Next
                End If
            Next
        Else
            ' model is not re-dimensioned on this path, so the caller must already have sized it
            ' for NumInputRows rows and NumInputCandidates columns.
            numColumns = state.NumInputCandidates
            For row = 1 To state.NumInputRows
                For col = 1 To state.NumInputCandidates
                    model(row, col) = candidates(row, col)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Lists every level combination of factors 1 to position in odometer order, the last position
    ''' changing fastest, into combos(position, total). Mode 0 computes total as the product of
    ''' sizes and calls mode 1 once per combination; mode 1 adds one to current(position) and
    ''' carries into earlier positions on overflow. Example with sizes (2, 3): total = 6 and the
    ''' columns are (1,1), (1,2), (1,3), (2,1), (2,2), (2,3). Mode 0 resets only current(1) to
    ''' current(position-1), so current(position) must be 0 on entry for the first increment to give
    ''' all ones.
    ''' </summary>
    Public Sub EnumerateCombinations(ByRef mode As Integer, ByRef position As Integer, ByRef current() As Integer, ByRef sizes() As Integer, ByRef combos(,) As Integer, ByRef total As Integer)
        Dim pos As Integer, k As Integer, idx As Integer

        If mode = 0 Then
            total = sizes(position)
            For k = 1 To position - 1
                total = total * sizes(k)
                current(k) = 1
            Next
            ReDim combos(position, total)
            pos = position
            For idx = 1 To total
                EnumerateCombinations(1, pos, current, sizes, combos, total)
                For k = 1 To position
                    combos(k, idx) = current(k)
                Next
            Next
        Else
            current(position) = current(position) + 1
            ' On overflow the digit resets to 1 and the carry moves one position left; the wrap at
            ' position 1 is not reached within the total calls mode 0 makes.
            If current(position) > sizes(position) Then
                current(position) = 1
                If position >= 2 Then
                    EnumerateCombinations(1, position - 1, current, sizes, combos, total)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds candidate point to the design and updates inverse, determinant and every candidate's
    ''' variance without reinverting. With x the point's model column, d = variances(point) =
    ''' x'M^-1x and w = M^-1x, the new inverse is M^-1 - ww'/(1+d), the determinant is multiplied by
    ''' 1+d, and each candidate i's variance drops by (w'x_i)^2/(1+d). Example: d = 0.5 multiplies
    ''' the determinant by 1.5. The point is stored at selected(numSelected+1). variances must
    ''' already match inverse, as MultiplyQuadraticForm leaves them.
    ''' </summary>
    Public Sub ApplyRankOneUpdate(ByRef variances() As Double, ByRef inverse() As Double, ByRef model(,) As Double, ByRef numColumns As Integer, ByRef numParams As Integer, ByRef determinant As Double, ByRef numSelected As Integer, ByRef selected() As Integer, ByRef point As Integer)
        Dim i As Integer, k As Integer, offset As Integer, idx As Integer
        Dim denom As Double, factor As Double, total As Double
        Dim work(numParams) As Double

        denom = 1.0 + variances(point)
        determinant = determinant * denom
        ' work = M^-1x, read through the columns of inverse; the inverse of a symmetric matrix is
        ' symmetric, so rows or columns give the same vector.
        For i = 1 To numParams
            offset = (i - 1) * numParams
            total = 0.0
            For k = 1 To numParams
                total = total + inverse(k + offset) * model(k, point)
            Next
            work(i) = total
        Next
        ' The outer-product update reads only work, which is complete before inverse is changed,
        ' so updating inverse in place is consistent.
        For i = 1 To numParams
            offset = (i - 1) * numParams
            factor = work(i) / denom
            For k = 1 To numParams
                idx = k + offset
                inverse(idx) = inverse(idx) - work(k) * factor
            Next
        Next
        ' Each candidate's variance is corrected from the same w, so the whole variances array
        ' stays matched to the updated inverse without a MultiplyQuadraticForm call.
        For i = 1 To numColumns
            total = 0.0
            For k = 1 To numParams
                total = total + work(k) * model(k, i)
            Next
            variances(i) = variances(i) - total * total / denom
        Next
        numSelected = numSelected + 1
        selected(numSelected) = point
    End Sub

    ''' <summary>
    ''' Improves a design by exchanging one run at a time for a candidate point while the
    ''' determinant grows. Each round ranks the lowest-variance runs and highest-variance
    ''' candidates, scores every same-block pair by the determinant factor of the swap, applies the
    ''' best, then rebuilds the cross-product matrix and inverse from the full design to confirm it.
    ''' The loop stops when no pair scores above 1.0001, or when the exact determinant does not
    ''' exceed bestDeterminant; then the run is restored in design, while inverse holds the rejected
    ''' trial's inverse.
    ''' </summary>
    Public Sub ExchangeDesignPoints(ByRef variances() As Double, ByRef inverse() As Double, ByRef model(,) As Double, ByRef numColumns As Integer, ByRef numParams As Integer, ByRef matrixSize As Integer, ByRef bestDeterminant As Double, ByRef numRuns As Integer, ByRef design() As Integer, ByRef candidates() As Integer, ByRef numForced As Integer, ByRef numDelete As Integer, ByRef numAdd As Integer, ByRef numBlocks As Integer, ByRef colIndex() As Integer, ByRef rowIndex() As Integer)
        Dim total As Double, bestGain As Double, gain As Double, newDeterminant As Double, designVariance As Double, cross As Double
        Dim pos As Integer, i As Integer, k As Integer, iterations As Integer, idx As Integer, firstFree As Integer
        Dim designBlock As Integer, savedPoint As Integer, candidateBlock As Integer, designPoint As Integer
        Dim bestPos As Integer, candidatePoint As Integer, bestCandidate As Integer
        Dim work(numParams) As Double

        ' Positions 1 to numForced hold forced runs and are never offered for exchange; only
        ' positions from firstFree on are sorted and scanned.
        firstFree = numForced + 1
        iterations = 0
        Do
            ' Direction 2 moves the smallest variances toward the front, so after numDelete passes
            ' positions firstFree to numForced+numDelete hold the runs with the lowest prediction
            ' variance, the only runs considered for removal. Sorting is skipped when numDelete
            ' equals numRuns.
            If numDelete <> numRuns Then
                SortIndicesByKey(variances, design, firstFree, numRuns, numDelete, 2)
            End If
            ' Direction 1 moves the largest variances to the front, so positions firstFree to
            ' numForced+numAdd hold the numAdd highest-variance candidates, the only ones tried as
            ' replacements.
            If numAdd <> numColumns Then
                SortIndicesByKey(variances, candidates, firstFree, numColumns, numAdd, 1)
            End If
            ' bestGain starts at 1, so only pairs whose normalized score exceeds 1, meaning the
            ' swap raises the determinant, can be chosen.
            bestGain = 1.0
            For pos = firstFree To numForced + numDelete
                designPoint = design(pos)
                ' Integer division gives a residue from 0 to numBlocks-1. It is only compared
                ' with a candidate residue computed the same way, and a swap is evaluated only
                ' when the two match.
                designBlock = designPoint \ numBlocks
                designBlock = designPoint - designBlock * numBlocks
                designVariance = variances(designPoint)
                ' work = M^-1x for the run being removed; it is reused for every candidate in the
                ' inner loop, so each pair costs only one dot product.
                For i = 1 To numParams
                    total = 0.0
                    For k = 1 To numParams
                        idx = (k - 1) * numParams + i
                        total = total + model(k, designPoint) * inverse(idx)
                    Next
                    work(i) = total
                Next
                ' Grows the candidate index array in steps of 500 until index numForced+numAdd
                ' exists; new slots hold 0.
                Do While numForced + numAdd > UBound(candidates, 1)
                    ReDim Preserve candidates(numForced + numAdd + 500)
                Loop
                For i = firstFree To numForced + numAdd
                    candidatePoint = candidates(i)
                    ' Worked residue: with numBlocks 3, candidate 7 gives 7 \ 3 = 2 and 7 - 2*3 =
                    ' 1. With numBlocks 1 every residue is 0, so all pairs qualify.
                    candidateBlock = candidatePoint \ numBlocks
                    candidateBlock = candidatePoint - candidateBlock * numBlocks
                    If designBlock = candidateBlock Then
                        ' cross = x_j'M^-1x_i, the covariance term between the candidate and the
                        ' run being removed.
                        cross = 0.0
                        For k = 1 To numParams
                            cross = cross + work(k) * model(k, candidatePoint)
                        Next
                        ' (1 + d_j)(1 - d_i) + cross^2 is the factor by which the determinant
                        ' changes when run i is replaced by candidate j; the next line maps it to
                        ' (gain + p - 1)/p, which exceeds 1 exactly when the factor does. Example
                        ' with p = 4, d_j = 0.6, d_i = 0.3, cross = 0.2: 1.6 * 0.7 + 0.04 = 1.16,
                        ' normalized (1.16 + 3)/4 = 1.04.
                        gain = (1.0 + variances(candidatePoint)) * (1.0 - designVariance) + cross * cross
                        gain = (gain + numParams - 1.0) / numParams
                        If gain > bestGain Then
                            bestGain = gain
                            bestPos = pos
                            bestCandidate = candidatePoint
                        End If
                    End If
                Next
            Next
            ' The threshold applies to the normalized score: 1.0001 corresponds to a raw
            ' determinant factor above 1 + 0.0001p, for example 1.001 when p = 10.
            If bestGain < 1.0001 Then
                Exit Sub
            End If
            savedPoint = design(bestPos)
            design(bestPos) = bestCandidate
            ' After the swap, the cross-product matrix is rebuilt into inverse from the full
            ' design and inverted in place, so the exact newDeterminant, not the score, decides
            ' acceptance.
            AccumulateCrossProducts(numRuns, numParams, matrixSize, model, inverse, design)
            InvertWithDeterminant(inverse, numParams, matrixSize, newDeterminant, rowIndex, colIndex)
            ' A swap whose exact determinant is no larger than the previous one is undone and the
            ' search ends, even if other pairs had scored above 1.
            If newDeterminant <= bestDeterminant Then
                design(bestPos) = savedPoint
                Exit Sub
            End If
            bestDeterminant = newDeterminant
            ' variances must be refreshed from the new inverse before the next round, since both
            ' sorts and every score read them.
            MultiplyQuadraticForm(numParams, variances, model, inverse, numColumns)
            iterations = iterations + 1
        Loop
    End Sub

    ''' <summary>
    ''' Builds X'X for the runs listed in rows(1 to numRows) into a flat column-major array of
    ''' matrixSize = numParams^2 entries, entry (k, r) at k + (r-1)*numParams. The array is zeroed
    ''' first, so whatever it held, in this module the previous inverse, is lost and must be
    ''' inverted again. A candidate listed twice is counted twice, giving replicated runs their
    ''' weight.
    ''' </summary>
    Public Sub AccumulateCrossProducts(ByRef numRows As Integer, ByRef numParams As Integer, ByRef matrixSize As Integer, ByRef model(,) As Double, ByRef matrix() As Double, ByRef rows() As Integer)
        Dim i As Integer, k As Integer, r As Integer, point As Integer, idx As Integer

        For i = 1 To matrixSize
            matrix(i) = 0.0
        Next
        For i = 1 To numRows
            point = rows(i)
            For k = 1 To numParams
                r = 0
                ' idx walks along row k through all columns while r tracks the column, so each
                ' entry gains x_r * x_k once per run.
                For idx = k To matrixSize Step numParams
                    r = r + 1
                    matrix(idx) = matrix(idx) + model(r, point) * model(k, point)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns a whole number from 1 to limit. A draw of exactly 1 would give limit+1; such draws
    ''' are repeated.
    ''' </summary>
    Public Function RandomIndexUpTo(ByRef limit As Integer) As Integer
        Dim value As Integer
        Do
            ' limit must be at least 1: with 0 the expression always yields 1, which exceeds the
            ' limit, so the loop never ends. Example with limit 4 and a draw of 0.6: Int(2.4) + 1
            ' = 3.
            value = CInt(Int(limit * RandomSource.NextRandom())) + 1
        Loop While value > limit
        Return value
    End Function

    ''' <summary>
    ''' Inverts the n-by-n matrix stored column-major in a (element (i, j) at i + (j-1)*n) in place
    ''' by Gauss-Jordan elimination with full pivoting, returning the determinant as the product of
    ''' the pivots. rowIndex and colIndex need at least n+1 slots and record where each pivot was
    ''' found so the interchanges can be undone at the end. If a pivot is exactly 0 the routine
    ''' stops with determinant 0 and a left partly reduced, so a must not be used as an inverse
    ''' then.
    ''' </summary>
    Public Sub InvertWithDeterminant(ByRef a() As Double, ByRef n As Integer, ByRef size As Integer, ByRef determinant As Double, ByRef rowIndex() As Integer, ByRef colIndex() As Integer)
        determinant = 1.0
        Dim biga As Double, hold As Double
        Dim i As Integer, ij As Integer, ik As Integer, iz As Integer, j As Integer, ji As Integer, jk As Integer
        Dim jp As Integer, jq As Integer, jr As Integer, k As Integer, ki As Integer, kj As Integer, kk As Integer
        ' nk holds (k-1)*n after its increment at the top of each step, the offset of column k.
        Dim nk As Integer = 0 - n

        For k = 1 To n
            nk = nk + n
            rowIndex(k) = k
            colIndex(k) = k
            kk = nk + k
            biga = a(kk)
            ' Full pivoting: the largest absolute value in the remaining submatrix, rows and
            ' columns k to n, becomes the pivot.
            For j = k To n
                iz = n * (j - 1)
                For i = k To n
                    ij = iz + i
                    If Math.Abs(biga) - Math.Abs(a(ij)) < 0.0 Then
                        biga = a(ij)
                        rowIndex(k) = i
                        colIndex(k) = j
                    End If
                Next
            Next
            ' Moves the pivot row to row k. One of the two exchanged rows is negated, which keeps
            ' the product of pivots equal to the true determinant without a separate sign flip.
            j = rowIndex(k)
            If j - k > 0 Then
                ki = k - n
                For i = 1 To n
                    ki = ki + n
                    hold = -a(ki)
                    ji = ki - k + j
                    a(ki) = a(ji)
                    a(ji) = hold
                Next
            End If
            ' The same for columns: the pivot column is exchanged with column k and one of them
            ' negated.
            i = colIndex(k)
            If i - k > 0 Then
                jp = n * (i - 1)
                For j = 1 To n
                    jk = nk + j
                    ji = jp + j
                    hold = -a(jk)
                    a(jk) = a(ji)
                    a(ji) = hold
                Next
            End If
            ' A zero largest pivot means every remaining entry is zero, so the matrix is singular.
            If biga = 0.0 Then
                determinant = 0.0
                Exit Sub
            End If
            ' Gauss-Jordan step in this layout: column k except the pivot is divided by -biga,
            ' every entry outside row and column k is reduced using it, row k is divided by biga,
            ' and the pivot becomes its reciprocal. The order matters: the reduction reads the
            ' already scaled column k and the still unscaled row k.
            For i = 1 To n
                If i - k <> 0 Then
                    ik = nk + i
                    a(ik) = a(ik) / -biga
                End If
            Next
            For i = 1 To n
                ik = nk + i
                hold = a(ik)
                ij = i - n
                For j = 1 To n
                    ij = ij + n
                    If i - k <> 0 AndAlso j - k <> 0 Then
                        kj = ij - i + k
                        a(ij) = hold * a(kj) + a(ij)
                    End If
                Next
            Next
            kj = k - n
            For j = 1 To n
                kj = kj + n
                If j - k <> 0 Then
                    a(kj) = a(kj) / biga
                End If
            Next
            determinant = determinant * biga
            a(kk) = 1.0 / biga
        Next
        ' Undoes the interchanges from step n-1 down to 1; step n needs none because its search
        ' covers only the entry (n, n). A row exchange made during elimination is undone as a
        ' column exchange of the inverse and a column exchange as a row exchange, again with one
        ' side negated.
        k = n
        Do
            k = k - 1
            If k <= 0 Then
                Exit Sub
            End If
            i = rowIndex(k)
            If i - k > 0 Then
                jq = n * (k - 1)
                jr = n * (i - 1)
                For j = 1 To n
                    jk = jq + j
                    hold = a(jk)
                    ji = jr + j
                    a(jk) = -a(ji)
                    a(ji) = hold
                Next
            End If
            j = colIndex(k)
            If j - k > 0 Then
                ki = k - n
                For i = 1 To n
                    ki = ki + n
                    hold = a(ki)
                    ji = ki - k + j
                    a(ki) = -a(ji)
                    a(ji) = hold
                Next
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Partial bubble sort of index(first to last) by keys(index(...)), moving only index entries.
    ''' Each pass bubbles from last toward the front, so after p passes positions first to first+p-1
    ''' hold the p extreme keys in order: largest first for direction 1, smallest first for any
    ''' other value. Example, direction 1, one pass over keys 0.2, 0.9, 0.5, 0.7: the swaps give
    ''' 0.2, 0.9, 0.7, 0.5 and then 0.9, 0.2, 0.7, 0.5.
    ''' </summary>
    Public Sub SortIndicesByKey(ByRef keys() As Double, ByRef index() As Integer, ByRef first As Integer, ByRef last As Integer, ByRef passes As Integer, ByRef direction As Integer)
        Dim pass As Integer, k As Integer, pos As Integer, temp As Integer, count As Integer

        For pass = 1 To passes
            ' Pass p compares positions last down to first+p, leaving the p-1 front positions
            ' already settled untouched.
            count = last - pass - first + 1
            For k = 1 To count
                pos = last - k + 1
                If direction = 1 Then
                    If keys(index(pos)) > keys(index(pos - 1)) Then
                        temp = index(pos - 1)
                        index(pos - 1) = index(pos)
                        index(pos) = temp
                    End If
                ElseIf keys(index(pos)) < keys(index(pos - 1)) Then
                    temp = index(pos - 1)
                    index(pos - 1) = index(pos)
                    index(pos) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Turns the formula text into state: the term list, the factors with their levels and level
    ''' values, the full factorial of level combinations, and NumParameters; expanded receives the
    ''' final term list. The text is rewritten to single spellings, expanded by ParseFormula and by
    ''' repeated ParseGroup rounds, then split into terms whose factor names are sorted, filtered by
    ''' MaxOrder, grouped by order and deduplicated. On any error state.ErrorMessage is set and the
    ''' routine returns with state only partly filled.
    ''' </summary>
    Public Sub ParseSpecification(ByRef formula As String, ByRef categorical As String, ByRef expanded As String, ByRef state As ModelState)
        state.ErrorMessage = ""
        expanded = formula
        Dim status As Integer = 0
        Dim found As Integer
        Dim items() As String = Nothing
        Dim run As Integer
        Dim product As Double
        Dim i As Integer, k As Integer, count As Integer
        Dim current() As Integer, levels() As Integer
        Dim highestOrder As Integer, numParts As Integer, numCategorical As Integer
        Dim work As String
        Dim numParams As Double
        Dim parts() As String, termList() As String

        ' In every scanner here GetString(37189) and GetString(36888) act as opening and closing
        ' brackets, raising and lowering depth; GetString(433444) joins terms, GetString(193246)
        ' joins factors in a term, GetString(233995) is the operator ParseFormula expands, and
        ' GetString(926959) precedes an order suffix. The replacements below map other strings
        ' onto these; those inside Do While loops repeat until InStr finds no match.
        Do While InStr(expanded, StringTable.GetString(119935)) <> 0
            expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(119935), StringTable.GetString(50054))
        Loop
        expanded = ValueFormatter.ReplaceWord(expanded, StringTable.GetString(1027696), StringTable.GetString(926959))
        expanded = ValueFormatter.ReplaceWord(expanded, StringTable.GetString(1027701), StringTable.GetString(926959))
        expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(50054), StringTable.GetString(433444))
        Do While InStr(expanded, StringTable.GetString(1027706)) <> 0
            expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(1027706), StringTable.GetString(433444))
        Loop
        expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(1027711), StringTable.GetString(233995))
        expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(1027716), StringTable.GetString(233995))
        expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(1027721), StringTable.GetString(193246))
        expanded = ValueFormatter.ReplaceText(expanded, StringTable.GetString(1027726), StringTable.GetString(193246))

        ' An error from ParseFormula ends parsing at once; a negative status ends it after one
        ' RemoveInnermostBrackets pass.
        expanded = ParseFormula(expanded, state.MaxOrder, status, state.ErrorMessage)
        If Len(state.ErrorMessage) > 0 Then
            Exit Sub
        End If
        expanded = RemoveInnermostBrackets(expanded)
        If status < 0 Then
            Exit Sub
        End If
        expanded = NormalizeExpression(expanded)
        expanded = RemoveInnermostBrackets(expanded)
        ' Each ParseGroup call expands the rightmost join it finds, so it is called until its
        ' output, after bracket cleanup, no longer changes or status is 0 or less. status is
        ' forced to 0 at a fixed point because ParseGroup returns a positive status whenever it
        ' finds a join, even one that changes nothing.
        Do
            ProgressReporter.DoEvents()
            work = ParseGroup(expanded, state.MaxOrder, status, state.ErrorMessage)
            If Len(state.ErrorMessage) > 0 Then
                Exit Sub
            End If
            work = RemoveInnermostBrackets(work)
            work = NormalizeExpression(work)
            work = RemoveInnermostBrackets(work)
            If work = expanded Then
                status = 0
            End If
            expanded = work
        Loop While status > 0
        ' Drops the last character while it equals the term separator, so the split below yields
        ' no empty final term.
        Do
            If Right(expanded, 1) = StringTable.GetString(433444) Then
                expanded = Left(expanded, Len(expanded) - 1)
            End If
        Loop While Right(expanded, 1) = StringTable.GetString(433444)

        ReDim termList(1)
        ' NumTerms and NumFactors serve as scratch counts here; NumFactors holds the factor count
        ' of the current term and gets its real value further down.
        state.NumTerms = StringSplitter.SplitText(expanded, StringTable.GetString(433444), termList)
        highestOrder = 1
        count = 0
        For i = 1 To state.NumTerms
            ReDim parts(1)
            state.NumFactors = StringSplitter.SplitText(termList(i), StringTable.GetString(193246), parts)
            ' Terms with more factors than MaxOrder are dropped; kept terms get their factor names
            ' sorted so the same product written in different orders becomes one string, which the
            ' duplicate removal below relies on. Kept terms are compacted into termList(1 to
            ' count) in place, which works because count never passes i.
            If state.NumFactors <= state.MaxOrder Then
                count = count + 1
                If state.NumFactors > highestOrder Then
                    highestOrder = state.NumFactors
                End If
                ArraySorter.SortStrings(state.NumFactors, parts)
                termList(count) = parts(1)
                For k = 2 To state.NumFactors
                    termList(count) = termList(count) & StringTable.GetString(193246) & parts(k)
                Next
            End If
        Next
        state.NumTerms = count
        ArraySorter.SortStrings(state.NumTerms, termList)
        ReDim parts(state.NumTerms)
        count = 0
        state.NumFactors = 0
        ' Reorders terms by order: all single-factor terms first, then two-factor terms and so on,
        ' each group alphabetical because termList was sorted. The factor count is
        ' CountOccurrences of the factor separator plus 1. While i = 1, NumFactors briefly holds
        ' the number of main effects.
        For i = 1 To highestOrder
            For k = 1 To state.NumTerms
                numParts = CInt(CountOccurrences(termList(k), StringTable.GetString(193246), highestOrder) + 1.0)
                If numParts = i And numParts <= state.MaxOrder Then
                    count = count + 1
                    If i = 1 Then
                        state.NumFactors = count
                    End If
                    parts(count) = termList(k)
                End If
            Next
        Next
        ' After sorting and grouping, equal terms sit next to each other, so comparing each with
        ' its predecessor removes every duplicate. Example: A, A, B and the product of A and B
        ' becomes A, B and that product, with NumTerms 3.
        count = 1
        For i = 2 To state.NumTerms
            If parts(i) <> parts(i - 1) Then
                count = count + 1
                parts(count) = parts(i)
            End If
        Next
        state.NumTerms = count
        ProgressReporter.DoEvents()
        For i = 1 To state.NumTerms
            If i = 1 Then
                expanded = parts(i)
            Else
                expanded = expanded & StringTable.GetString(433444) & parts(i)
            End If
        Next
        expanded = Trim(expanded)

        ' The factor list is the sorted, deduplicated set of pieces from splitting expanded at
        ' GetString(1027726); each becomes a factor with Index 1, a single power until the term
        ' scan below raises it.
        numParts = StringSplitter.SplitText(expanded, StringTable.GetString(1027726), termList)
        ArraySorter.SortStrings(numParts, termList)
        count = 1
        For i = 2 To numParts
            If termList(i) <> termList(i - 1) Then
                count = count + 1
                termList(count) = termList(i)
            End If
        Next
        state.NumFactors = count
        ReDim state.Factors(state.NumFactors)
        For i = 1 To state.NumFactors
            state.Factors(i).Name = termList(i)
            state.Factors(i).Index = 1
        Next

        ' Each categorical item must split into a name and a level count; fewer than two pieces, a
        ' name matching no factor, or a count below 2 each set an error and end parsing. A
        ' matching factor gets Count = 1, the categorical flag used throughout, and Index = its
        ' level count. An empty first item means there are no categorical factors.
        numCategorical = StringSplitter.SplitText(categorical, StringTable.GetString(1027731), items)
        If Len(items(1)) = 0 Then
            numCategorical = 0
        Else
            For i = 1 To numCategorical
                count = StringSplitter.SplitText(items(i), StringTable.GetString(1027738), termList)
                If count < 2 Then
                    state.ErrorMessage = StringTable.GetString(1027743) & items(i) & StringTable.GetString(1027770)
                    Exit Sub
                End If
                found = 0
                For k = 1 To state.NumFactors
                    If termList(1) = state.Factors(k).Name Then
                        state.Factors(k).Count = 1
                        state.Factors(k).Index = CInt(Val(termList(2)))
                        If state.Factors(k).Index < 2 Then
                            state.ErrorMessage = StringTable.GetString(1027743) & items(i) & StringTable.GetString(1027827)
                            Exit Sub
                        End If
                        found = 1
                        Exit For
                    End If
                Next
                If found = 0 Then
                    state.ErrorMessage = StringTable.GetString(1027743) & items(i) & StringTable.GetString(1027886)
                    Exit Sub
                End If
            Next
        End If

        ' Each term records its factor count in Version and each piece's factor index in Widths,
        ' which BuildLikelihoods uses to pick candidate rows. Because names are sorted within the
        ' term, repeats of a factor are adjacent, and the longest run of a continuous factor
        ' raises its Index to that power. Example: a term naming continuous A three times sets A's
        ' Index to at least 3.
        ReDim state.Terms(state.NumTerms)
        For i = 1 To state.NumTerms
            numParts = StringSplitter.SplitText(parts(i), StringTable.GetString(193246), termList)
            With state.Terms(i)
                .Title = parts(i)
                .Version = numParts
                .ColumnNames = New String(numParts) {}
                .Widths = New Integer(numParts) {}
                For k = 1 To numParts
                    For count = 1 To state.NumFactors
                        If termList(k) = state.Factors(count).Name Then
                            .Widths(k) = count
                            .ColumnNames(k) = state.Factors(count).Name
                        End If
                    Next
                Next
                run = 1
                For k = 1 To numParts - 1
                    If .Widths(k) = .Widths(k + 1) Then
                        run = run + 1
                        If state.Factors(.Widths(k)).Count = 0 Then
                            If state.Factors(.Widths(k)).Index < run Then
                                state.Factors(.Widths(k)).Index = run
                            End If
                        End If
                    Else
                        run = 1
                    End If
                Next
            End With
        Next

        ' Continuous factors get Index + 1 equally spaced levels in [-1, 1], one more level than
        ' their highest power: Index 1 gives -1, 1; Index 2 gives -1, 0, 1; Index 3 gives -1,
        ' -1/3, 1/3, 1. Categorical factors keep Index levels with values 1 to Index, the level
        ' numbers candidates store.
        For i = 1 To state.NumFactors
            With state.Factors(i)
                If .Count = 0 Then
                    .Index = .Index + 1
                    .Values = New Double(.Index) {}
                    For k = 1 To .Index
                        .Values(k) = -1.0 + 2.0 / (.Index - 1) * (k - 1)
                    Next
                Else
                    .Values = New Double(.Index) {}
                    For k = 1 To .Index
                        .Values(k) = k
                    Next
                End If
            End With
        Next

        ' The full factorial of all factor levels goes into state.Combinations, one column per
        ' combination; a 2-level continuous A with a 3-level categorical B gives NumCombinations =
        ' 6. current is freshly re-dimensioned, so its entries start at 0 as EnumerateCombinations
        ' requires.
        ReDim levels(state.NumFactors)
        For i = 1 To state.NumFactors
            levels(i) = state.Factors(i).Index
        Next
        state.Combinations = New Integer(1, 1) {}
        ReDim current(state.NumFactors)
        EnumerateCombinations(0, state.NumFactors, current, levels, state.Combinations, state.NumCombinations)

        ' Parameters are 1 for the intercept plus, for each term, the product of (levels - 1) over
        ' its categorical factors, each continuous factor contributing 1. Example with terms A, B
        ' and their product, B categorical with 3 levels: 1 + 1 + 2 + 2 = 6. Several blocks add
        ' NumBlocks - 1 indicators; a single block without intercept loses 1.
        numParams = 1.0
        For i = 1 To state.NumTerms
            With state.Terms(i)
                product = 1.0
                For k = 1 To .Version
                    If state.Factors(.Widths(k)).Count = 1 Then
                        product = product * (state.Factors(.Widths(k)).Index - 1.0)
                    End If
                Next
                numParams = numParams + product
            End With
        Next
        state.NumParameters = CInt(numParams)
        If state.NumBlocks > 1 Then
            state.NumParameters = state.NumParameters + state.NumBlocks - 1
        ElseIf state.Intercept = 0 Then
            state.NumParameters = state.NumParameters - 1
        End If
        ' More parameters than runs cannot all be estimated, so this is reported as an error; it
        ' is the last step, so the rest of state stays filled.
        If state.NumParameters > state.NumRuns Then
            state.ErrorMessage = StringTable.GetString(1027927) & CStr(state.NumParameters) & StringTable.GetString(1027988)
        End If
        work = ""
        Array.Clear(parts, 0, parts.Length)
        Array.Clear(termList, 0, termList.Length)
    End Sub

    ''' <summary>
    ''' Expands the rightmost join in text by distributing the product of its two operands with
    ''' CombineBoundedTerms and splicing the result back. status returns -1 on error, 0 when no join
    ''' is found and text comes back unchanged, and otherwise the join position. A bracketed left
    ''' operand holding more than one product is first expanded by a recursive call and substituted
    ''' into work, after which the search restarts.
    ''' </summary>
    Public Function ParseGroup(ByRef text As String, ByRef maxOrder As Integer, ByRef status As Integer, ByRef errorMessage As String) As String
        Dim result As String = Nothing
        Dim startPos As Integer = 0, endPos As Integer = 0
        Dim leftPart As String, rightPart As String, pair As String, inner As String
        Dim y As Integer, length As Integer, products As Integer, depth As Integer
        Dim work As String = text
        errorMessage = ""

        Do
            If ReportSettings.AllowDoEvents Then
                ProgressReporter.DoEvents()
            End If
            length = Len(work)
            status = 0
            ' Scans from the right for either two-character marker; for GetString(924466) the join
            ' is taken as its second character, for GetString(560969) as its first.
            For y = length - 1 To 1 Step -1
                pair = Mid(work, y, 2)
                If pair = StringTable.GetString(924466) Then
                    status = y + 1
                    Exit For
                End If
                If pair = StringTable.GetString(560969) Then
                    status = y
                    Exit For
                End If
            Next
            If status = 0 Then
                Return work
            End If
            ' A join at position 1 has no left operand and is an error.
            If status = 1 Then
                status = -1
                errorMessage = StringTable.GetString(1028005)
                Return ""
            End If
            ' A left operand not ending in a closing bracket is a plain name, collected backwards
            ' until a bracket, a separator or the start of the text; startPos marks its first
            ' character.
            leftPart = Mid(work, status - 1, 1)
            If leftPart <> StringTable.GetString(36888) Then
                If status <= 2 Then
                    startPos = status - 1
                Else
                    For y = status - 2 To 1 Step -1
                        pair = Mid(work, y, 1)
                        Select Case pair
                            Case StringTable.GetString(37189), StringTable.GetString(193246), StringTable.GetString(433444), StringTable.GetString(36888)
                                startPos = y + 1
                                Exit For
                            Case Else
                                startPos = y
                                leftPart = pair & leftPart
                        End Select
                    Next
                End If
                Exit Do
            End If
            ' A bracketed left operand is collected back to its matching opening bracket. products
            ' counts factor separators touching a bracket on either side; more than one means the
            ' group still holds unexpanded products.
            depth = 1
            products = 1
            For y = status - 2 To 1 Step -1
                pair = Mid(work, y, 1)
                Select Case pair
                    Case StringTable.GetString(37189)
                        depth = depth - 1
                        leftPart = pair & leftPart
                        If y > 1 Then
                            If Mid(work, y - 1, 1) = StringTable.GetString(193246) Then
                                products = products + 1
                            End If
                        End If
                    Case StringTable.GetString(36888)
                        depth = depth + 1
                        If Mid(work, y + 1, 1) = StringTable.GetString(193246) Then
                            products = products + 1
                        End If
                        leftPart = pair & leftPart
                    Case Else
                        leftPart = pair & leftPart
                End Select
                startPos = y
                If depth = 0 Then
                    Exit For
                End If
            Next
            If depth <> 0 Then
                errorMessage = StringTable.GetString(1028054)
                status = -1
                Return result
            End If
            ' A group with at most one product is used as is; otherwise its recursive expansion
            ' replaces it in work, and if the recursion returns it unchanged the loop stops
            ' instead of repeating.
            If products <= 1 Then
                Exit Do
            End If
            inner = ParseGroup(leftPart, maxOrder, status, errorMessage)
            If Len(errorMessage) > 0 OrElse status < 0 Then
                Return result
            End If
            If inner = leftPart Then
                Exit Do
            End If
            work = ValueFormatter.ReplaceText(work, leftPart, inner)
        Loop

        ' status and length are recomputed because the recursive call overwrote the ByRef status
        ' and the substitution may have changed work.
        length = Len(work)
        status = 0
        For y = length - 1 To 1 Step -1
            pair = Mid(work, y, 2)
            If pair = StringTable.GetString(924466) Then
                status = y + 1
                Exit For
            End If
            If pair = StringTable.GetString(560969) Then
                status = y
                Exit For
            End If
        Next
        ' The right operand is either a bracketed group, collected to its matching closing bracket
        ' and expanded recursively when it contains nested groups, or a plain name ending before
        ' the next bracket or separator; endPos marks its last character.
        rightPart = Mid(work, status + 1, 1)
        If rightPart = StringTable.GetString(37189) Then
            depth = 1
            products = 1
            For y = status + 2 To length
                pair = Mid(work, y, 1)
                Select Case pair
                    Case StringTable.GetString(36888)
                        depth = depth - 1
                        rightPart = rightPart & pair
                    Case StringTable.GetString(37189)
                        depth = depth + 1
                        products = products + 1
                        rightPart = rightPart & pair
                    Case Else
                        rightPart = rightPart & pair
                End Select
                endPos = y
                If depth = 0 Then
                    Exit For
                End If
            Next
            If depth <> 0 Then
                errorMessage = StringTable.GetString(1028073)
                status = -1
                Return result
            End If
            If products > 1 Then
                rightPart = ParseGroup(rightPart, maxOrder, status, errorMessage)
                If status < 0 Then
                    Return result
                End If
            End If
        ElseIf status + 2 > length Then
            endPos = status + 1
        Else
            For y = status + 2 To length
                pair = Mid(work, y, 1)
                Select Case pair
                    Case StringTable.GetString(37189), StringTable.GetString(193246), StringTable.GetString(433444), StringTable.GetString(36888)
                        endPos = y - 1
                        Exit For
                    Case Else
                        endPos = y
                        rightPart = rightPart & pair
                End Select
            Next
        End If

        ' The expansion replaces characters startPos to endPos; setting y to endPos inside the
        ' loop skips the replaced span. Example: length 9, startPos 3, endPos 6 gives characters
        ' 1-2, the expansion, then 7-9.
        leftPart = CombineBoundedTerms(leftPart, rightPart, maxOrder, errorMessage)
        If Len(errorMessage) <= 0 Then
            rightPart = ""
            For y = 1 To length
                If y < startPos Or y > endPos Then
                    rightPart = rightPart & Mid(work, y, 1)
                ElseIf y = startPos Then
                    rightPart = rightPart & leftPart
                    y = endPos
                End If
            Next
            rightPart = ValueFormatter.ReplaceText(rightPart, StringTable.GetString(1027706), StringTable.GetString(433444))
            result = rightPart
            rightPart = ""
            leftPart = ""
        End If
        Return result
    End Function

    ''' <summary>
    ''' Counts single characters equal to target and stops once the count passes limit, so the
    ''' result is at most limit + 1; the callers here compare it only with values up to limit, so
    ''' the cap does not change their outcome. A target longer than one character never matches.
    ''' Example: five matches with limit 3 return 4.
    ''' </summary>
    Public Function CountOccurrences(ByRef text As String, ByRef target As String, ByRef limit As Integer) As Double
        Dim i As Integer, length As Integer
        Dim count As Integer = 0

        length = Len(text)
        For i = 1 To length
            If Mid(text, i, 1) = target Then
                count = count + 1
                If count > limit Then
                    Exit For
                End If
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Distributes a product over two operands: each is stripped of enclosing brackets, split at
    ''' top-level term separators, and every left item is joined to every right item by the factor
    ''' separator. Products with more than maxOrder factors are dropped, while products still
    ''' containing a bracket or the GetString(233995) operator are kept for later expansion. The
    ''' result is rewrapped in brackets if either operand had them; an operand left empty sets
    ''' errorMessage and returns Nothing.
    ''' </summary>
    Public Function CombineBoundedTerms(ByRef leftText As String, ByRef rightText As String, ByRef maxOrder As Integer, ByRef errorMessage As String) As String
        errorMessage = ""
        Dim leftWork As String = leftText
        Dim rightWork As String = rightText
        Dim leftItems() As String
        Dim done As Integer
        Dim rightItems() As String
        Dim result As String = Nothing, combined As String, joined As String
        Dim a As Integer, b As Integer, leftLen As Integer, rightLen As Integer, order As Integer
        Dim numLeft As Integer = 0, numRight As Integer = 0
        Dim hadBrackets As Integer = 0

        ' Outer bracket pairs are removed repeatedly, stopping once fewer than 3 characters remain
        ' or the operand no longer both starts and ends with a bracket.
        Do
            leftLen = Len(leftWork)
            If Left(leftWork, 1) = StringTable.GetString(37189) And Right(leftWork, 1) = StringTable.GetString(36888) Then
                leftWork = Mid(leftWork, 2, leftLen - 2)
                leftLen = leftLen - 2
                hadBrackets = 1
                done = 0
                If leftLen < 3 Then
                    done = 1
                End If
            Else
                done = 1
            End If
        Loop While done <> 1
        Do
            rightLen = Len(rightWork)
            If Left(rightWork, 1) = StringTable.GetString(37189) And Right(rightWork, 1) = StringTable.GetString(36888) Then
                rightWork = Mid(rightWork, 2, rightLen - 2)
                rightLen = rightLen - 2
                hadBrackets = 1
                done = 0
                If rightLen < 3 Then
                    done = 1
                End If
            Else
                done = 1
            End If
        Loop While done <> 1

        If leftLen < 1 Or rightLen < 1 Then
            errorMessage = StringTable.GetString(1028092) & leftText & StringTable.GetString(489786) & rightText
        Else
            ReDim leftItems(leftLen)
            ReDim rightItems(rightLen)
            SplitTopLevelCommas(leftWork, numLeft, leftItems)
            SplitTopLevelCommas(rightWork, numRight, rightItems)
            joined = ""
            ' Example with maxOrder 2, left items A and B and right item C: A with C and B with C
            ' each have one factor separator, 1 is at most maxOrder - 1, so both are kept; a right
            ' item that is already a two-factor product would give two separators and be dropped.
            For a = 1 To numLeft
                For b = 1 To numRight
                    combined = leftItems(a) & StringTable.GetString(193246) & rightItems(b)
                    If InStr(combined, StringTable.GetString(37189)) > 0 Or InStr(combined, StringTable.GetString(233995)) > 0 Then
                        order = 0
                    Else
                        order = CInt(CountOccurrences(combined, StringTable.GetString(193246), maxOrder))
                    End If
                    If order <= maxOrder - 1 Then
                        If Len(joined) > 0 Then
                            joined = joined & StringTable.GetString(433444) & combined
                        Else
                            joined = combined
                        End If
                    End If
                Next
            Next
            Array.Clear(leftItems, 0, leftItems.Length)
            Array.Clear(rightItems, 0, rightItems.Length)
            If hadBrackets = 0 Or Len(joined) = 0 Then
                result = joined
            Else
                result = StringTable.GetString(37189) & joined & StringTable.GetString(36888)
            End If
            joined = ""
        End If
        Return result
    End Function

    ''' <summary>
    ''' Lists every combination of 1 to order of the count labels: singles first, then pairs, then
    ''' triples, each in increasing label order, joined by the term separator, with factors inside a
    ''' combination joined by the factor separator. Combinations are tracked as code strings holding
    ''' Chr(64 + index) per label, and a longer code extends a shorter one only with labels after
    ''' its last, so no combination repeats. Example with four labels and order 2: the four labels,
    ''' then 1-2, 1-3, 1-4, 2-3, 2-4, 3-4.
    ''' </summary>
    Public Function GenerateLabelCombinations(ByRef count As Integer, ByRef maxOrder As Integer, ByRef labels() As String) As String
        Dim i As Integer
        Dim result As String, name As String = Nothing
        Dim n As Integer, letterIndex As Integer, r As Integer, x As Integer, y As Integer
        Dim codes() As String
        Dim lastLetter As Integer, maxLevel As Integer, limit As Integer, order As Integer
        Dim total As Double
        Dim numCodes As Integer
        Dim combos As Double
        Dim joined As String
        Dim newCodes() As String = Nothing

        ' order is lowered until the number of combinations, the sum of C(count, n) for n up to
        ' order, is at most 5000 or order reaches 1. Example: 40 labels with order 3 give 40 + 780
        ' + 9880 = 10700, so order drops to 2 with 820.
        order = MathHelper.Min(count, maxOrder)
        limit = 5000
        Do
            total = 0.0
            For n = 1 To order
                combos = 1.0
                For x = 1 To n
                    combos = combos * (count - x + 1) / x
                Next
                total = total + combos
            Next
            If total > limit Then
                order = order - 1
            End If
        Loop While total > limit And order > 1
        ReDim codes(count)
        joined = ""
        For n = 1 To count
            If order > 1 Then
                ' Codes are used only when pairs or larger are built, so they are not assigned for
                ' order 1.
                codes(n) = CStr(Chr(n + 64))
            End If
            If n = 1 Then
                joined = labels(n)
            Else
                joined = joined & StringTable.GetString(433444) & labels(n)
            End If
        Next
        numCodes = count
        If order > count Then
            maxLevel = count
        Else
            maxLevel = order
        End If
        For n = 2 To maxLevel
            combos = 1.0
            For x = 1 To n
                combos = combos * (count - x + 1) / x
            Next
            ' Adding 10 before Int gives the array headroom over a product of fractions that could
            ' land just under the true count.
            combos = Int(combos + 10.0)
            newCodes = New String(CInt(combos)) {}
            r = 0
            For x = 1 To numCodes
                ' Each longer code appends every label index above the last one in the shorter
                ' code; Asc minus 64 recovers that index.
                lastLetter = Asc(Right(codes(x), 1)) - 64
                For y = lastLetter + 1 To count
                    r = r + 1
                    newCodes(r) = codes(x) & CStr(Chr(y + 64))
                Next
            Next
            numCodes = r
            ReDim codes(numCodes)
            For x = 1 To r
                codes(x) = newCodes(x)
                For i = 1 To Len(newCodes(x))
                    letterIndex = Asc(Mid(newCodes(x), i, 1)) - 64
                    If i = 1 Then
                        name = labels(letterIndex)
                    Else
                        name = name & StringTable.GetString(193246) & labels(letterIndex)
                    End If
                Next
                joined = joined & StringTable.GetString(433444) & name
            Next
        Next
        codes = Nothing
        newCodes = Nothing
        result = joined
        joined = ""
        Return result
    End Function

    ''' <summary>
    ''' Expands the first GetString(233995) operator, together with every operand chained to it,
    ''' into all combinations of those operands up to an order, and recurses until no operator
    ''' remains. The left operand is read backwards from the operator, the others forwards. status
    ''' returns -1 on error and otherwise ends at 0; text without the operator comes back unchanged.
    ''' Example: operands A, B and C with order 2 become the three names followed by the three
    ''' pairs.
    ''' </summary>
    Public Function ParseFormula(ByRef text As String, ByRef maxOrder As Integer, ByRef status As Integer, ByRef errorMessage As String) As String
        Dim pieces() As String = Nothing
        Dim result As String = Nothing
        errorMessage = ""
        Dim parts() As String, originalParts() As String
        Dim piece As String
        Dim r As Integer
        Dim ch As String
        Dim idx As Integer
        Dim length As Integer = Len(text)

        status = InStr(text, StringTable.GetString(233995))
        If status = 0 Then
            result = text
        Else
            Dim nesting As Integer
            Dim capacity As Integer = 10
            ReDim parts(capacity)
            Dim order As Integer
            Dim count As Integer = 1
            parts(count) = ""
            Dim numPieces As Integer
            Dim depth As Integer = 0
            ' Reading leftwards at depth 0, a separator or another operator ends the operand, an
            ' opening bracket ends it too, and a closing bracket starts a bracketed operand read
            ' back to the next opening bracket. Reaching position 1 adds that character, unless it
            ' is itself a separator or operator, which is an error because nothing precedes it.
            For r = status - 1 To 1 Step -1
                If ReportSettings.AllowDoEvents Then
                    ProgressReporter.DoEvents()
                End If
                ch = Mid(text, r, 1)
                If depth = 0 Then
                    If ch = StringTable.GetString(37189) Then
                        Exit For
                    End If
                    If ch = StringTable.GetString(193246) Or ch = StringTable.GetString(433444) Or ch = StringTable.GetString(233995) Or r = 1 Then
                        If r = 1 And (ch = StringTable.GetString(193246) Or ch = StringTable.GetString(433444) Or ch = StringTable.GetString(233995)) Then
                            errorMessage = StringTable.GetString(1028139)
                            status = -1
                            Return result
                        End If
                        If ch = StringTable.GetString(193246) Or ch = StringTable.GetString(433444) Or ch = StringTable.GetString(233995) Then
                            Exit For
                        End If
                        If r = 1 Then
                            parts(count) = ch & parts(count)
                        End If
                    ElseIf ch = StringTable.GetString(36888) Then
                        depth = 1
                        parts(count) = ch & parts(count)
                    Else
                        parts(count) = ch & parts(count)
                    End If
                Else
                    If ch = StringTable.GetString(37189) Then
                        depth = 0
                        parts(count) = ch & parts(count)
                        Exit For
                    End If
                    parts(count) = ch & parts(count)
                End If
            Next
            If depth <> 0 Then
                errorMessage = StringTable.GetString(1028054)
                status = -1
            Else
                Dim combined As String, joined As String
                ' Each pass reads one operand right of the operator at status: another operator at
                ' depth 0 stores its position in status and starts the next operand, while a
                ' closing bracket, a separator or the end of text sets status to 0 and ends the
                ' chain. parts grows in steps of 10.
                Do
                    count = count + 1
                    If count > capacity Then
                        capacity = count + 10
                        ReDim Preserve parts(capacity)
                    End If
                    parts(count) = ""
                    nesting = 0
                    For r = status + 1 To length
                        ch = Mid(text, r, 1)
                        If nesting = 0 Then
                            ' The last character of the text ends the operand; if it occurs in
                            ' GetString(1028200) that is an error, and a final closing bracket is
                            ' left out of the operand.
                            If r = length Then
                                If InStr(StringTable.GetString(1028200), ch) > 0 Then
                                    errorMessage = StringTable.GetString(1028207)
                                    status = -1
                                    Return result
                                End If
                                If ch = StringTable.GetString(36888) Then
                                    status = 0
                                    Exit For
                                End If
                                parts(count) = parts(count) & ch
                                status = 0
                                Exit For
                            End If
                            If ch = StringTable.GetString(233995) Then
                                status = r
                                Exit For
                            End If
                            If ch = StringTable.GetString(36888) Or ch = StringTable.GetString(193246) Or ch = StringTable.GetString(433444) Then
                                status = 0
                                Exit For
                            End If
                            If ch = StringTable.GetString(37189) Then
                                nesting = nesting + 1
                                parts(count) = parts(count) & ch
                            Else
                                parts(count) = parts(count) & ch
                            End If
                        Else
                            If ch = StringTable.GetString(36888) Then
                                nesting = nesting - 1
                                parts(count) = parts(count) & ch
                            Else
                                If ch = StringTable.GetString(37189) Then
                                    nesting = nesting + 1
                                End If
                                parts(count) = parts(count) & ch
                            End If
                            If r = length Then
                                status = 0
                            End If
                        End If
                    Next
                    ' An operand with unbalanced brackets or no characters is an error.
                    If nesting <> 0 Then
                        errorMessage = StringTable.GetString(1028073)
                        status = -1
                        Return result
                    End If
                    If Len(parts(count)) = 0 Or Len(parts(count)) = 0 Then
                        errorMessage = StringTable.GetString(1028270)
                        status = -1
                        Return result
                    End If
                Loop While status > 0
                ' originalParts keeps each operand exactly as written, so the chain rebuilt from
                ' it below matches the text for replacement, while parts loses its order suffix.
                ReDim Preserve parts(count)
                ReDim originalParts(count)
                ' order starts at maxOrder and any operand with a numeric suffix replaces it, so
                ' with several suffixes the last in the chain wins; a non-numeric suffix, or more
                ' than one suffix separator, is an error.
                order = maxOrder
                For idx = 1 To count
                    originalParts(idx) = parts(idx)
                    piece = parts(idx)
                    ValueFormatter.TrimText(piece, StringTable.GetString(50054))
                    If InStr(piece, StringTable.GetString(926959)) > 0 Then
                        numPieces = StringSplitter.SplitText(piece, StringTable.GetString(926959), pieces)
                        If numPieces = 2 Then
                            If IsNumeric(pieces(2)) Then
                                order = CInt(Val(pieces(2)))
                            Else
                                errorMessage = StringTable.GetString(558355) & parts(idx)
                                status = -1
                                Return result
                            End If
                            parts(idx) = pieces(1)
                        Else
                            errorMessage = StringTable.GetString(558355) & parts(idx)
                            status = -1
                            Return result
                        End If
                    End If
                Next
                ReDim pieces(count)
                ' Operands that still contain the operator, such as bracketed sub-chains, are
                ' expanded first with the chain's order.
                For idx = 1 To count
                    If InStr(parts(idx), StringTable.GetString(233995)) > 0 Then
                        pieces(idx) = ParseFormula(parts(idx), order, status, errorMessage)
                        If status < 0 Then
                            Return result
                        End If
                    Else
                        pieces(idx) = parts(idx)
                    End If
                Next
                ' The original chain, rebuilt from originalParts joined by the operator, is
                ' replaced in text by the combination list; any operator still present is expanded
                ' by recursion.
                combined = GenerateLabelCombinations(count, order, pieces)
                joined = ""
                For idx = 1 To count
                    If idx = 1 Then
                        joined = originalParts(idx)
                    Else
                        joined = joined & StringTable.GetString(233995) & originalParts(idx)
                    End If
                Next
                joined = ValueFormatter.ReplaceText(text, joined, combined)
                If InStr(joined, StringTable.GetString(233995)) > 0 Then
                    joined = ParseFormula(joined, order, status, errorMessage)
                    If Len(errorMessage) > 0 Then
                        Return result
                    End If
                End If
                result = joined
                parts = Nothing
                pieces = Nothing
                combined = ""
                joined = ""
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Removes one bracket layer where a GetString(1028299) pair is closed by a GetString(1028304)
    ''' pair at the same level, keeping everything between the first character of the opening pair
    ''' and the last of the closing pair. After a removal the result is processed again, so this
    ''' repeats until no such pair remains; each removal shortens the text, so the recursion ends.
    ''' </summary>
    Public Function RemoveInnermostBrackets(ByRef text As String) As String
        Dim prefix As String, middle As String, suffix As String, result As String, ch As String, pair As String
        Dim i As Integer, start As Integer, openPos As Integer, closePos As Integer, length As Integer, depth As Integer
        Dim work As String = text

        start = 1
        Do
            openPos = InStr(start, work, StringTable.GetString(1028299))
            If openPos > 0 Then
                closePos = InStr(openPos, work, StringTable.GetString(1028304))
            Else
                closePos = 0
            End If
            If Not (openPos > 0 And closePos > 0) Then
                Exit Do
            End If
            ' depth starts at 2 for the opening pair already passed; single brackets change it by
            ' one, and a closing pair counts only when depth is back at 2, so nested groups are
            ' skipped.
            depth = 2
            length = Len(work)
            closePos = 0
            For i = openPos + 2 To length - 1
                ch = Mid(work, i, 1)
                pair = Mid(work, i, 2)
                If pair = StringTable.GetString(1028304) And depth = 2 Then
                    closePos = i + 1
                    Exit For
                End If
                Select Case ch
                    Case StringTable.GetString(36888)
                        depth = depth - 1
                    Case StringTable.GetString(37189)
                        depth = depth + 1
                End Select
            Next
            If closePos <> 0 Then
                If openPos = 1 Then
                    prefix = ""
                Else
                    prefix = Left(work, openPos - 1)
                End If
                If closePos > 0 Then
                    middle = Mid(work, openPos + 1, closePos - openPos - 1)
                    If closePos < length Then
                        suffix = Right(work, length - closePos)
                    Else
                        suffix = ""
                    End If
                    work = prefix & middle & suffix
                End If
                Exit Do
            End If
            ' With no matching closing pair for this opening pair, the search moves on to the next
            ' one.
            start = openPos + 1
        Loop
        If work <> text Then
            work = RemoveInnermostBrackets(work)
        End If
        result = work
        work = ""
        Return result
    End Function

    ''' <summary>
    ''' Rewrites the text until a full scan changes nothing, each rewrite unwrapping one bracket
    ''' group whose closing token is reached at depth 0 or less. Position 1 is examined twice, first
    ''' as one character and then as a pair; later positions are examined only as two-character
    ''' tokens, so the GetString(37189) case, which elsewhere is compared with single characters,
    ''' can match only at position 1. Any rewrite restarts the scan from position 1 on the new text.
    ''' </summary>
    Public Function NormalizeExpression(ByRef text As String) As String
        Dim oldText As String, newText As String, result As String, nextChar As String, token As String
        Dim secondPass As Integer, pos As Integer, x As Integer, length As Integer, depth As Integer, last As Integer
        Dim restart As Boolean
        Dim work As String = text

        Do
            restart = False
            length = Len(work)
            depth = 0
            secondPass = 0
            last = length - 1
            pos = 1
            Do While pos <= last
                If pos = 1 And secondPass = 0 Then
                    token = Mid(work, pos, 1)
                Else
                    token = Mid(work, pos, 2)
                End If
                Select Case token
                    Case StringTable.GetString(37189)
                        depth = depth + 1
                        For x = pos + 1 To length
                            token = Mid(work, x, 2)
                            Select Case token
                                Case StringTable.GetString(1028304)
                                    depth = depth - 2
                                    If depth <= 0 Then
                                        ' The character after a closing pair must be a term
                                        ' separator or closing bracket, but it is checked only
                                        ' when at least two positions remain; a pair followed by
                                        ' at most one character is not checked.
                                        If x + 2 < length Then
                                            nextChar = Mid(work, x + 2, 1)
                                            If Not (nextChar = StringTable.GetString(433444) Or nextChar = StringTable.GetString(36888)) Then
                                                Exit For
                                            End If
                                        End If
                                        If x - pos > 4 Then
                                            oldText = Mid(work, pos, x + 2 - pos)
                                            newText = Mid(oldText, 2, Len(oldText) - 2)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                    depth = depth + 1
                                ' Here the rewrite drops the first character and the last two of
                                ' the group and appends a term separator.
                                Case StringTable.GetString(1028309)
                                    depth = depth - 1
                                    If depth <= 0 Then
                                        If x - pos > 1 Then
                                            oldText = Mid(work, pos, x + 2 - pos)
                                            newText = Mid(oldText, 2, Len(oldText) - 3) & StringTable.GetString(433444)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                Case StringTable.GetString(36888)
                                    depth = depth - 1
                                    If depth <= 0 Then
                                        If x - pos > 1 Then
                                            oldText = Mid(work, pos, x - pos + 1)
                                            newText = Mid(oldText, 2, Len(oldText) - 2)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                Case Else
                                    nextChar = Left(token, 1)
                                    Select Case nextChar
                                        Case StringTable.GetString(37189)
                                            depth = depth + 1
                                        Case StringTable.GetString(36888)
                                            depth = depth - 1
                                            If depth <= 0 Then
                                                Exit For
                                            End If
                                    End Select
                            End Select
                        Next
                    Case StringTable.GetString(1028299)
                        depth = depth + 2
                        For x = pos + 2 To length
                            token = Mid(work, x, 2)
                            Select Case token
                                Case StringTable.GetString(1028304)
                                    depth = depth - 2
                                    If depth <= 0 Then
                                        If x + 2 < length Then
                                            nextChar = Mid(work, x + 2, 1)
                                            If Not (nextChar = StringTable.GetString(433444) Or nextChar = StringTable.GetString(36888)) Then
                                                Exit For
                                            End If
                                        End If
                                        If x - pos > 2 Then
                                            oldText = Mid(work, pos, x - pos + 2)
                                            newText = Mid(oldText, 2, Len(oldText) - 2)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                    depth = depth + 1
                                Case StringTable.GetString(1028309)
                                    depth = depth - 1
                                    If depth <= 1 Then
                                        If x - pos > 2 Then
                                            oldText = Mid(work, pos, x - pos + 2)
                                            newText = StringTable.GetString(37189) & Mid(oldText, 3, Len(oldText) - 4) & StringTable.GetString(433444)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                Case Else
                                    nextChar = Left(token, 1)
                                    Select Case nextChar
                                        Case StringTable.GetString(37189)
                                            depth = depth + 1
                                        Case StringTable.GetString(36888)
                                            depth = depth - 1
                                            If depth <= 0 Then
                                                Exit For
                                            End If
                                    End Select
                            End Select
                        Next
                        depth = depth - 1
                    ' For a group opened by GetString(924461), a closing bracket at depth 0
                    ' replaces everything from pos to the end of the text with a term separator
                    ' followed by that text minus its first two characters and its last one.
                    Case StringTable.GetString(924461)
                        depth = depth + 1
                        For x = pos + 2 To length
                            token = Mid(work, x, 2)
                            Select Case token
                                Case StringTable.GetString(36888)
                                    depth = depth - 1
                                    If depth <= 0 Then
                                        If x - pos > 2 Then
                                            oldText = Mid(work, pos, length - pos + 1)
                                            newText = StringTable.GetString(433444) & Mid(oldText, 3, Len(oldText) - 3)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                Case StringTable.GetString(1028304)
                                    depth = depth - 2
                                    If depth <= 0 Then
                                        If x + 2 < length Then
                                            nextChar = Mid(work, x + 2, 1)
                                            If Not (nextChar = StringTable.GetString(433444) Or nextChar = StringTable.GetString(36888)) Then
                                                Exit For
                                            End If
                                        End If
                                        If x - pos > 2 Then
                                            oldText = Mid(work, pos, x - pos + 2)
                                            newText = StringTable.GetString(433444) & Mid(oldText, 3, Len(oldText) - 4) & StringTable.GetString(36888)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                    depth = depth + 1
                                Case StringTable.GetString(1028309)
                                    depth = depth - 1
                                    If depth <= 0 Then
                                        If x - pos > 2 Then
                                            oldText = Mid(work, pos, x - pos + 2)
                                            newText = StringTable.GetString(433444) & Mid(oldText, 3, Len(oldText) - 4) & StringTable.GetString(433444)
                                            work = ValueFormatter.ReplaceText(work, oldText, newText)
                                            restart = True
                                            Exit For
                                        End If
                                    End If
                                Case Else
                                    nextChar = Left(token, 1)
                                    Select Case nextChar
                                        Case StringTable.GetString(37189)
                                            depth = depth + 1
                                        Case StringTable.GetString(36888)
                                            depth = depth - 1
                                            If depth <= 0 Then
                                                Exit For
                                            End If
                                    End Select
                            End Select
                        Next
                        depth = depth - 1
                End Select
                If restart Then
                    Exit Do
                End If
                If secondPass = 0 Then
                    secondPass = 1
                Else
                    pos = pos + 1
                End If
            Loop
        Loop While restart
        result = work
        work = ""
        Return result
    End Function

    ''' <summary>
    ''' Splits text into items at term separators outside brackets, appending characters to
    ''' items(count), so the caller must pass empty entries with at least as many slots as pieces. A
    ''' trailing separator makes no empty last item, and items is trimmed to an upper bound of
    ''' count. Example: one top-level separator and one inside brackets yield two items, the second
    ''' keeping its inner separator. Empty text gives count 1 with items(1) unchanged.
    ''' </summary>
    Public Sub SplitTopLevelCommas(ByRef text As String, ByRef count As Integer, ByRef items() As String)
        count = 1
        Dim ch As String = Nothing
        Dim i As Integer
        Dim depth As Integer = 0

        For i = 1 To Len(text)
            ch = Mid(text, i, 1)
            Select Case ch
                Case StringTable.GetString(37189)
                    depth = depth + 1
                    items(count) = items(count) & ch
                Case StringTable.GetString(36888)
                    depth = depth - 1
                    items(count) = items(count) & ch
                Case StringTable.GetString(433444)
                    If depth <= 0 Then
                        count = count + 1
                    Else
                        items(count) = items(count) & ch
                    End If
                Case Else
                    items(count) = items(count) & ch
            End Select
        Next
        If ch = StringTable.GetString(433444) Then
            count = count - 1
        End If
        ReDim Preserve items(count)
    End Sub

    ''' <summary>
    ''' Builds the starting design for one start: a random number, from 1 to half the parameter
    ''' count, of random candidates, then the remaining runs chosen greedily as the candidate with
    ''' the highest current prediction variance. Each point goes through ApplyRankOneUpdate, which
    ''' stores it in design after the forced runs and keeps inverse, determinant and variances
    ''' current for the next choice. With blocks, a point is accepted only while blockCounts shows
    ''' room in its block, trying up to 100 times before taking the last point tried.
    ''' </summary>
    Public Sub SampleConfigurations(ByRef state As ModelState, ByRef inverse() As Double, ByRef model(,) As Double, ByRef numColumns As Integer, ByRef determinant As Double, ByRef variances() As Double, ByRef design() As Integer, ByRef candidates() As Integer, ByRef numRuns As Integer, ByRef blockCounts() As Integer)
        Dim attempts As Integer, k As Integer, range As Integer, numRandom As Integer, point As Integer, block As Integer, numSelected As Integer, first As Integer
        ' CInt rounds half to even, so 5 parameters give 2 and 7 give 4; Math.Max keeps the limit
        ' at least 1, which RandomIndexUpTo needs.
        Dim half As Integer = Math.Max(1, CInt(state.NumParameters / 2.0))

        numRandom = RandomIndexUpTo(half)
        numSelected = state.NumForced
        range = numColumns - state.NumForced
        For k = 1 To numRandom
            attempts = 0
            Do
                ' Draws only columns after the forced ones, NumForced+1 to numColumns.
                point = RandomIndexUpTo(range) + state.NumForced
                If state.NumBlocks = 1 Then
                    Exit Do
                End If
                ' Block of a candidate from its position after the forced ones, cycling over the
                ' blocks after the forced blocks; a residue of 0 means the last block. Example
                ' with 3 blocks and none forced: positions 1, 2, 3, 4 map to blocks 1, 2, 3, 1.
                block = (point - state.NumForced) Mod (state.NumBlocks - state.NumForcedBlocks)
                If block <= 0 Then
                    block = state.NumBlocks - state.NumForcedBlocks
                End If
                block = block + state.NumForcedBlocks
                If blockCounts(block) > 0 Then
                    Exit Do
                End If
                attempts = attempts + 1
            Loop While attempts < 100
            ' The block's count is charged after the loop, whether it ended on a block with room
            ' or after 100 attempts.
            If state.NumBlocks <> 1 Then
                blockCounts(block) = blockCounts(block) - 1
            End If
            ApplyRankOneUpdate(variances, inverse, model, numColumns, state.NumParameters, determinant, numSelected, design, point)
        Next
        ' For each remaining run, one bubble pass from position first brings the highest-variance
        ' candidate there; when its block is full, first advances and the next pass brings the
        ' next highest, so candidates are tried in decreasing variance. A chosen point stays in
        ' the list and can be chosen again, its variance having dropped after the update.
        For k = 1 To numRuns - state.NumForced - numRandom
            first = state.NumForced + 1
            attempts = 0
            Do
                SortIndicesByKey(variances, candidates, first, numColumns, 1, 1)
                ' The index array grows by 500 slots once first passes its upper bound; new slots
                ' hold 0.
                If first > UBound(candidates, 1) Then
                    ReDim Preserve candidates(first + 500)
                End If
                point = candidates(first)
                If state.NumBlocks = 1 Then
                    Exit Do
                End If
                block = (point - state.NumForced) Mod (state.NumBlocks - state.NumForcedBlocks)
                If block <= 0 Then
                    block = state.NumBlocks - state.NumForcedBlocks
                End If
                block = block + state.NumForcedBlocks
                If blockCounts(block) > 0 Then
                    blockCounts(block) = blockCounts(block) - 1
                    Exit Do
                End If
                first = first + 1
                attempts = attempts + 1
            Loop While attempts < 100
            ApplyRankOneUpdate(variances, inverse, model, numColumns, state.NumParameters, determinant, numSelected, design, point)
        Next
    End Sub

    ''' <summary>
    ''' Runs the whole search: generates or collects candidate columns, expands them into model,
    ''' then for each of NumStarts starts seeds a design, improves it by exchange and keeps the run
    ''' set with the largest determinant. The first NumForced candidates are always runs 1 to
    ''' NumForced. Per-start determinants go to state.Determinants(1 to NumStarts) and the best to
    ''' Determinants(0); a start whose seeded design has a determinant of 1E-32 or less keeps 0. On
    ''' return design holds the best runs reordered through ArraySorter.SortIndices.
    ''' </summary>
    Public Sub RunAnalysis(ByRef state As ModelState, ByRef candidates(,) As Double, ByRef model(,) As Double, ByRef design() As Integer, ByRef form As FENBEFEN.PanelFrm)
        Dim value As Double
        Dim blockIndex As Integer, offset As Integer, factor As Integer, isCategorical As Integer, countInBlock As Integer
        Dim variances() As Double
        Dim bestDesign() As Integer, candidateList() As Integer
        Dim determinant As Double
        Dim bx As Integer, by As Integer, bz As Integer
        Dim rowIndex() As Integer = Nothing
        Dim start As Integer
        Dim colIndex() As Integer = Nothing
        Dim index As Integer, target As Integer
        Dim numRows As Integer
        Dim blockCounts() As Integer
        Dim matrixSize As Integer
        Dim ridge As Double, ridgeInverse As Double
        Dim column As Integer
        Dim stepSizes() As Double
        Dim numColumns As Integer
        Dim inverse() As Double, point() As Double

        NoteWriter.AppendText(form.RichTextBox_Notes, StringTable.GetString(1028314))
        If state.NumFactors = 0 Then
            state.NumFactors = 1
        End If
        ' point holds one generated candidate: factor settings first, then one indicator per
        ' block.
        ReDim point(state.NumFactors + state.NumBlocks)
        ReDim state.Determinants(state.NumStarts)
        If state.NumFactors >= state.NumBlocks Then
            ReDim blockCounts(state.NumFactors)
        Else
            ReDim blockCounts(state.NumBlocks)
        End If
        If state.NumCandidates > state.NumRuns Then
            ReDim variances(state.NumCandidates)
            ReDim design(state.NumCandidates + 1)
            ReDim bestDesign(state.NumCandidates + 1)
            ReDim candidateList(state.NumCandidates + 1)
        Else
            ReDim variances(state.NumRuns + 1)
            ReDim design(state.NumRuns + 1)
            ReDim bestDesign(state.NumRuns + 1)
            ReDim candidateList(state.NumRuns + 1)
        End If
        ReDim stepSizes(state.NumFactors)
        ' numRows is how many rows each candidate fills: the input rows, the factors only, or the
        ' factors plus block indicators.
        If state.NumInputCandidates > 0 Then
            numRows = state.NumInputRows
        ElseIf state.NumBlocks <= 1 Then
            state.BlockSizes(1) = state.NumRuns
            numRows = state.NumFactors
        Else
            numRows = state.NumFactors + state.NumBlocks
        End If
        column = 0
        ' Forced runs are the first NumForced candidates. With forced blocks they fill BlockSizes
        ' in order, setting indicator row NumFactors + block to 1. Example with BlockSizes 2 and 3
        ' and four forced runs: runs 1 and 2 go to block 1, runs 3 and 4 to block 2.
        If state.NumForced > 0 Then
            blockIndex = 1
            countInBlock = 0
            For bx = 1 To state.NumForced
                design(bx) = bx
                candidateList(bx) = bx
                bestDesign(bx) = bx
                column = column + 1
                If state.NumForcedBlocks > 0 Then
                    countInBlock = countInBlock + 1
                    If countInBlock > state.BlockSizes(blockIndex) Then
                        countInBlock = 1
                        blockIndex = blockIndex + 1
                    End If
                    candidates(state.NumFactors + blockIndex, column) = 1.0
                End If
            Next
        End If
        state.Determinants(0) = 0.0
        matrixSize = state.NumParameters * state.NumParameters
        If state.NumRuns <> state.NumForced Then
            ' ridge is added to the diagonal of the forced runs' cross-products before inversion;
            ' with no forced runs the starting inverse is 1/ridge = 1000 times the identity, the
            ' inverse of ridge times the identity.
            ridge = 0.001
            ridgeInverse = 1.0 / ridge
            If state.NumInputCandidates > 0 Then
                For column = 1 To state.NumInputCandidates
                    candidateList(column) = column
                Next
                column = state.NumInputCandidates
            ElseIf state.GenerateCandidates <> 0 Then
                ' Generates a grid: continuous factors step from -1 to 1 by 2/(levels - 1),
                ' categorical ones from 1 to their level count, the first factor changing fastest,
                ' starting from all minimum settings. Each grid point yields one candidate per
                ' non-forced block, so numColumns = CandidatesPerBlock times that block count and
                ' the bx loop visits CandidatesPerBlock grid points.
                NoteWriter.AppendText(form.RichTextBox_Notes, StringTable.GetString(1028345))
                For factor = 1 To state.NumFactors
                    If state.Factors(factor).Count = 0 Then
                        stepSizes(factor) = 2.0 / (state.Factors(factor).Index - 1.0)
                    Else
                        stepSizes(factor) = 1.0
                    End If
                Next
                numColumns = state.CandidatesPerBlock * (state.NumBlocks - state.NumForcedBlocks)
                For bx = 1 To numColumns Step state.NumBlocks - state.NumForcedBlocks
                    If bx <= 1 Then
                        For factor = 1 To state.NumFactors
                            If state.Factors(factor).Count = 0 Then
                                point(factor) = -1.0
                            Else
                                point(factor) = 1.0
                            End If
                        Next
                    Else
                        For factor = 1 To state.NumFactors
                            If state.Factors(factor).Count = 0 Then
                                ' The step/2 margin tolerates floating drift from repeated
                                ' additions. Example with 3 levels, step 1: -1 goes to 0, 0 to 1,
                                ' and 1 is not below 0.5, so it resets to -1 and the next factor
                                ' advances.
                                If point(factor) < 1.0 - stepSizes(factor) / 2.0 Then
                                    point(factor) = point(factor) + stepSizes(factor)
                                    Exit For
                                End If
                                point(factor) = -1.0
                            Else
                                If point(factor) < state.Factors(factor).Index Then
                                    point(factor) = point(factor) + 1.0
                                    Exit For
                                End If
                                point(factor) = 1.0
                            End If
                        Next
                    End If
                    For by = 1 To state.NumBlocks - state.NumForcedBlocks
                        column = column + 1
                        ' Indicator rows of forced blocks are skipped, so candidate NumForced +
                        ' (g-1)*nb + by, with nb the non-forced block count, lands in block by +
                        ' NumForcedBlocks, the block SampleConfigurations derives from its
                        ' position.
                        target = by + state.NumFactors + state.NumForcedBlocks
                        For bz = 1 To state.NumBlocks
                            point(bz + state.NumFactors) = 0.0
                        Next
                        point(target) = 1.0
                        candidateList(column) = column
                        For bz = 1 To numRows
                            isCategorical = 0
                            If bz <= state.NumFactors AndAlso state.Factors(bz).Count <> 0 Then
                                isCategorical = 1
                            End If
                            If isCategorical = 0 Then
                                value = point(bz)
                                ' Factors numbered up to NumScaledFactors are mapped from [-1, 1]
                                ' to [0, 1]: -1 to 0, 0 to 0.5, 1 to 1.
                                If bz <= state.NumScaledFactors Then
                                    value = (value + 1.0) / 2.0
                                End If
                                candidates(bz, column) = value
                            Else
                                candidates(bz, column) = point(bz)
                            End If
                        Next
                    Next
                Next
            Else
                NoteWriter.AppendText(form.RichTextBox_Notes, StringTable.GetString(1028345))
                ' Without generation, every block repeats the first block's candidates: for later
                ' blocks the factor rows are copied from the column CandidatesPerBlock earlier,
                ' and each column gets its own block indicator.
                For blockIndex = 1 To state.NumBlocks - state.NumForcedBlocks
                    offset = blockIndex + state.NumForcedBlocks
                    For bx = 1 To state.CandidatesPerBlock
                        column = column + 1
                        candidateList(column) = column
                        candidates(state.NumFactors + offset, column) = 1.0
                        If blockIndex > 1 Then
                            For index = 1 To state.NumFactors
                                candidates(index, column) = candidates(index, column - state.CandidatesPerBlock)
                            Next
                        End If
                    Next
                Next
            End If
        End If
        numColumns = column
        ' model is allocated here, but BuildLikelihoods re-dimensions it when it builds the
        ' columns itself.
        ReDim model(state.NumParameters, numColumns + 1)
        ReDim inverse(state.NumParameters * state.NumParameters)
        BuildLikelihoods(state, numColumns, candidates, model)
        If state.NumRuns <> state.NumForced Then
            ReDim rowIndex(state.NumParameters)
            ReDim colIndex(state.NumParameters)
            ' Each start resets block capacities, the starting inverse and the variances, so
            ' starts differ only through the random draws in SampleConfigurations.
            For start = 1 To state.NumStarts
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(form.RichTextBox_Notes, StringTable.GetString(1028376) & CStr(start))
                determinant = 1.0
                For bx = 1 To state.NumBlocks
                    blockCounts(bx) = state.BlockSizes(bx)
                Next
                If state.NumForced = 0 Then
                    index = 0
                    ' Writes 1/ridge on the diagonal and 0 elsewhere: each pass writes a diagonal
                    ' entry followed by NumParameters zeros, which puts the next diagonal entry
                    ' NumParameters + 1 further on. Example with 3 parameters: positions 1, 5 and
                    ' 9 get 1000 and the other six 0.
                    For bx = 1 To state.NumParameters - 1
                        index = index + 1
                        inverse(index) = ridgeInverse
                        For by = 1 To state.NumParameters
                            index = index + 1
                            inverse(index) = 0.0
                        Next
                    Next
                    inverse(matrixSize) = ridgeInverse
                Else
                    ' With forced runs, the starting inverse comes from their cross-products plus
                    ' ridge on the diagonal, inverted in place, and determinant is that matrix's
                    ' determinant.
                    AccumulateCrossProducts(state.NumForced, state.NumParameters, matrixSize, model, inverse, design)
                    For bx = 1 To state.NumParameters
                        by = bx + (bx - 1) * state.NumParameters
                        inverse(by) = inverse(by) + ridge
                    Next
                    InvertWithDeterminant(inverse, state.NumParameters, matrixSize, determinant, rowIndex, colIndex)
                End If
                ' variances must match inverse before SampleConfigurations reads them.
                MultiplyQuadraticForm(state.NumParameters, variances, model, inverse, numColumns)
                SampleConfigurations(state, inverse, model, numColumns, determinant, variances, design, candidateList, state.NumRuns, blockCounts)
                ' The running determinant from the rank-one updates is replaced by one from the
                ' exact cross-products of the seeded design, without ridge; a design at or below
                ' 1E-32 is treated as singular and skips the exchange.
                AccumulateCrossProducts(state.NumRuns, state.NumParameters, matrixSize, model, inverse, design)
                InvertWithDeterminant(inverse, state.NumParameters, matrixSize, determinant, rowIndex, colIndex)
                If determinant > 1.0E-32 Then
                    MultiplyQuadraticForm(state.NumParameters, variances, model, inverse, numColumns)
                    ' The exchange receives the non-forced block count, so residues cycle over
                    ' those blocks only; afterwards inverse and determinant are recomputed for
                    ' this start's final design.
                    ExchangeDesignPoints(variances, inverse, model, numColumns, state.NumParameters, matrixSize, determinant, state.NumRuns, design, candidateList, state.NumForced, state.DeletionCount, state.AdditionCount, state.NumBlocks - state.NumForcedBlocks, colIndex, rowIndex)
                    AccumulateCrossProducts(state.NumRuns, state.NumParameters, matrixSize, model, inverse, design)
                    InvertWithDeterminant(inverse, state.NumParameters, matrixSize, determinant, rowIndex, colIndex)
                    ' >= lets a later start with an equal determinant replace the stored best
                    ' design.
                    If determinant >= state.Determinants(0) Then
                        state.Determinants(0) = determinant
                        For bx = 1 To state.NumRuns
                            bestDesign(bx) = design(bx)
                        Next
                    End If
                    state.Determinants(start) = determinant
                End If
            Next
        End If
        AccumulateCrossProducts(state.NumRuns, state.NumParameters, matrixSize, model, inverse, bestDesign)
        InvertWithDeterminant(inverse, state.NumParameters, matrixSize, determinant, rowIndex, colIndex)
        ' design is re-sized to NumRuns and receives bestDesign in the order given by
        ' candidateList after ArraySorter.SortIndices.
        ReDim candidateList(1)
        ReDim design(state.NumRuns)
        ArraySorter.SortIndices(0, state.NumRuns, bestDesign, candidateList)
        For bx = 1 To state.NumRuns
            design(bx) = bestDesign(candidateList(bx))
        Next
    End Sub

    ''' <summary>
    ''' Computes x'Ax for each candidate column x of model, with A the flat column-major matrix,
    ''' into result. With A the inverse of the information matrix this is each candidate's
    ''' prediction variance, which the sorts and exchange scores read. It costs numParams^2 per
    ''' column and is called after each full inversion; between inversions ApplyRankOneUpdate keeps
    ''' result current.
    ''' </summary>
    Public Sub MultiplyQuadraticForm(ByRef numParams As Integer, ByRef result() As Double, ByRef model(,) As Double, ByRef matrix() As Double, ByRef numColumns As Integer)
        Dim col As Integer, i As Integer, k As Integer, offset As Integer, idx As Integer
        Dim total As Double, inner As Double

        For col = 1 To numColumns
            total = 0.0
            For i = 1 To numParams
                inner = 0.0
                offset = (i - 1) * numParams
                For k = 1 To numParams
                    idx = k + offset
                    ' inner is entry i of A'x; with A symmetric it equals entry i of Ax, and total
                    ' sums x_i times it.
                    inner = inner + matrix(idx) * model(k, col)
                Next
                total = total + model(i, col) * inner
            Next
            result(col) = total
        Next
    End Sub

End Module
End Namespace
