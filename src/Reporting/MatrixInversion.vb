' Supplies the matrix and summary-statistic routines used by reporting: pivoting steps for
' in-place inversion, sparse elimination, tensor contraction, quadratic forms, determinants, a
' singular value decomposition and per-group medians and quartiles. Every routine indexes arrays
' from 1, and results are written back through ByRef parameters, often into arrays that the
' routine re-dimensions itself. Determinant relies on LuDecompose, and GramMatrix relies on
' InvertSymmetric after a Cholesky factor from RationalFitFunctions. The quadratic forms invert a
' private copy through MatrixPrinter.InvertMatrixInPlace. ReportSettings.Epsilon acts as the
' shared floor for pivots.
Namespace Reporting
Module MatrixInversion
	''' <summary>
	''' Pivots a symmetric matrix on one diagonal element, reaching each logical cell (i, j) through
	''' MatrixPrinter.MapToBlockIndex, and keeps a per-index sign flag that decides which stored
	''' entries are read negated. A pivot below ReportSettings.Epsilon leaves both the matrix and
	''' the signs untouched. For a 1x1 matrix holding 4, the column pass turns the cell into 1 and
	''' the final step stores 1/4 = 0.25.
	''' </summary>
	Public Sub SignedPivotInverse(ByRef pivot As Integer, ByRef size As Integer, ByRef matrix As Double(, ), ByRef signs As Integer())
		Dim pivotValue As Double, factor As Double, otherValue As Double, rowValue As Double, row As Integer
		Dim targetCol As Integer, targetRow As Integer, cellCol As Integer, cellRow As Integer, col As Integer, otherCol As Integer, otherRow As Integer, diagCol As Integer, diagRow As Integer
		MatrixPrinter.MapToBlockIndex(pivot, pivot, diagRow, diagCol)
		pivotValue = matrix(diagRow, diagCol)
		If pivotValue < ReportSettings.Epsilon Then
			Exit Sub
		End If
		' Dividing the pivot column first means each later rowValue is already scaled by
		' 1/pivotValue, so factor = pivotValue*rowValue brings back the unscaled entry.
		For row = 1 To size
			MatrixPrinter.MapToBlockIndex(row, pivot, cellRow, cellCol)
			matrix(cellRow, cellCol) = matrix(cellRow, cellCol) / pivotValue
		Next row
		For row = 1 To size
			If row <> pivot Then
				MatrixPrinter.MapToBlockIndex(row, pivot, cellRow, cellCol)
				rowValue = matrix(cellRow, cellCol)
				' The stored cell's sign is read flipped only when the two indices carry different
				' flags and the pivot comes first, so (row, pivot) is taken with the sign that
				' matches its flag state.
				If signs(pivot) <> signs(row) And pivot < row Then rowValue = -rowValue
				factor = pivotValue * rowValue
				' Only columns from row onward are updated, so just one triangle of the symmetric
				' matrix is kept current.
				For col = row To size
					MatrixPrinter.MapToBlockIndex(row, col, targetRow, targetCol)
					If col <> pivot Then
						MatrixPrinter.MapToBlockIndex(col, pivot, otherRow, otherCol)
						otherValue = matrix(otherRow, otherCol)
						If signs(pivot) <> signs(col) And col < pivot Then otherValue = -otherValue
						matrix(targetRow, targetCol) = matrix(targetRow, targetCol) - factor * otherValue
					End If
				Next col
				' Rows above the pivot have their pivot-column entry negated after use, because
				' the inner loop needs the unnegated value.
				If row < pivot Then matrix(cellRow, cellCol) = -matrix(cellRow, cellCol)
			End If
		Next row
		matrix(diagRow, diagCol) = 1.0# / pivotValue
		' The flag toggles between 0 and 1 on each successful pivot of this index, and later calls
		' use it to choose signs.
		If signs(pivot) = 0 Then
			signs(pivot) = 1
		Else
			signs(pivot) = 0
		End If
	End Sub
	''' <summary>
	''' Performs one Gauss-Jordan step in place on row and column pivot. Applying it to every pivot
	''' in turn turns a matrix into its inverse, with zeroed rows and columns wherever a diagonal
	''' was rejected. For a 1x1 matrix holding 2, the row division gives 1 and the final store gives
	''' 0.5.
	''' </summary>
	Public Sub GaussJordanPivot(ByRef pivot As Integer, ByRef rowCount As Integer, ByRef colCount As Integer, ByRef matrix As Double(, ), ByRef pivotValue As Double, ByRef tolerance As Double)
		Dim factor As Double, k As Integer, j As Integer
		' The test is strict and signed, so a zero or negative diagonal takes the rejection
		' branch.
		If matrix(pivot, pivot) > tolerance Then
			pivotValue = matrix(pivot, pivot)
			' The division includes the pivot column, so matrix(pivot, pivot) briefly becomes 1,
			' and the subtraction below then zeroes column pivot in every other row.
			For k = 1 To colCount
				matrix(pivot, k) = matrix(pivot, k) / pivotValue
			Next k
			For k = 1 To rowCount
				If k <> pivot Then
					factor = matrix(k, pivot)
					For j = 1 To colCount
						matrix(k, j) = matrix(k, j) - matrix(pivot, j) * factor
					Next j
					' The cleared column entry is replaced by the inverse's multiplier
					' -factor/pivotValue.
					matrix(k, pivot) = -factor / pivotValue
				End If
			Next k
			matrix(pivot, pivot) = 1.0# / pivotValue
		Else
			' With pivotValue returned as 0, the caller can see the pivot was rejected, and the
			' zeroed row and column drop that variable from every later step.
			pivotValue = 0.0#
			For j = 1 To rowCount
				matrix(j, pivot) = 0.0#
			Next j
			For j = 1 To colCount
				matrix(pivot, j) = 0.0#
			Next j
		End If
	End Sub
	''' <summary>
	''' Sparse version of the pivot step. nonZero(r, 0) holds how many columns of row r are listed,
	''' and nonZero(r, 1..count) holds those column numbers. Only listed columns of the pivot row
	''' are scaled or subtracted, and only rows after the pivot are eliminated.
	''' </summary>
	Public Sub SparsePivot(ByRef pivot As Integer, ByRef rowCount As Integer, ByRef colCount As Integer, ByRef matrix As Double(, ), ByRef nonZero As Integer(, ), ByRef diagonal As Double(), ByRef pivotValue As Double, ByRef tolerance As Double)
		Dim factor As Double, threshold As Double, row As Integer, col As Integer, k As Integer
		' The acceptance threshold scales with the reference diagonal: with diagonal 100 and
		' tolerance 1e-8 a pivot must exceed 1e-6, while a diagonal below tolerance falls back to
		' tolerance itself.
		If diagonal(pivot) < tolerance Then
			threshold = tolerance
		Else
			threshold = diagonal(pivot) * tolerance
		End If
		If matrix(pivot, pivot) > threshold Then
			pivotValue = matrix(pivot, pivot)
			Dim target As Integer
			Dim count As Integer = nonZero(pivot, 0)
			For row = 1 To count
				col = nonZero(pivot, row)
				matrix(pivot, col) = matrix(pivot, col) / pivotValue
			Next row
			For row = pivot + 1 To rowCount
				If row <> pivot Then
					factor = matrix(row, pivot)
					' A row with a zero entry in the pivot column needs no update, so its nonzero
					' list stays valid and is not rebuilt.
					If factor <> 0 Then
						count = nonZero(pivot, 0)
						For k = 1 To count
							target = nonZero(pivot, k)
							matrix(row, target) = matrix(row, target) - matrix(pivot, target) * factor
						Next k
						matrix(row, pivot) = -factor / pivotValue
						' After elimination the row's list is rebuilt by scanning every column, so
						' entries that were filled in or cancelled are picked up. The cell just
						' set to -factor/pivotValue is nonzero and therefore always listed.
						count = 0
						For k = 1 To colCount
							If matrix(row, k) <> 0 Then
								count = count + 1
								nonZero(row, count) = k
							End If
						Next k
						nonZero(row, 0) = count
					End If
				End If
			Next row
			matrix(pivot, pivot) = 1.0# / pivotValue
		Else
			pivotValue = 0.0#
			For k = 1 To rowCount
				matrix(k, pivot) = 0.0#
			Next k
			For k = 1 To colCount
				matrix(pivot, k) = 0.0#
			Next k
			' Clearing the count makes every later use of this row's list visit nothing.
			nonZero(pivot, 0) = 0
		End If
	End Sub
	''' <summary>
	''' Computes T*S*T' for each slice from first to last, where T is outSize x inSize and each
	''' slice of source is inSize x inSize. This costs slices*outSize²*inSize² multiply-adds.
	''' </summary>
	Public Sub ContractTensor3(ByRef mode As Integer, ByRef first As Integer, ByRef last As Integer, ByRef outSize As Integer, ByRef inSize As Integer, ByRef transform As Double(, ), ByRef source As Double(,,), ByRef result As Double(,,))
		' ReDim starts the result at zeros, which the += accumulation below depends on. Slices
		' below first stay zero.
		ReDim result(last, outSize, outSize)
		Dim slice As Integer, row As Integer, col As Integer, k As Integer, l As Integer, copySlice As Integer, copyRow As Integer, copyCol As Integer
		For slice = first To last
			For row = 1 To outSize
				For col = 1 To outSize
					For k = 1 To inSize
						For l = 1 To inSize
							result(slice, row, col) = result(slice, row, col) + transform(row, k) * transform(col, l) * source(slice, k, l)
						Next l
					Next k
				Next col
			Next row
		Next slice
		' Mode 1 replaces the caller's source with the contracted slices, reshaped to outSize x
		' outSize, and shrinks result to a single element, so the output arrives through source
		' instead.
		If mode = 1 Then
			ReDim source(last, outSize, outSize)
			For copySlice = first To last
				For copyRow = 1 To outSize
					For copyCol = 1 To outSize
						source(copySlice, copyRow, copyCol) = result(copySlice, copyRow, copyCol)
					Next copyCol
				Next copyRow
			Next copySlice
			ReDim result(0, 0, 0)
		End If
	End Sub
	''' <summary>
	''' Builds v*v' into a freshly sized matrix. For v = (2, 3) the result is [[4, 6], [6, 9]]. Row
	''' 0 and column 0 stay zero.
	''' </summary>
	Public Sub SymmetricOuterProduct(ByRef size As Integer, ByRef vector As Double(), ByRef result As Double(, ))
		ReDim result(size, size)
		Dim row As Integer, col As Integer
		For row = 1 To size
			For col = 1 To size
				result(row, col) = vector(row) * vector(col)
			Next col
		Next row
	End Sub
	''' <summary>
	''' Returns x' * inv(A) for slice number slice of the stacked vectors and matrices, and returns
	''' 0 when size is below 1.
	''' </summary>
	Public Sub QuadraticFormSlice(ByRef size As Integer, ByRef slice As Integer, ByRef vectors As Double(, ), ByRef matrices As Double(,,), ByRef result As Double)
		Dim inverse As Double(,), determinantValue As Double, row As Integer, col As Integer
		result = 0.0#
		If size < 1 Then
			result = 0.0#
		Else
			' The slice is copied into a local array first, so the caller's matrices stay
			' unchanged whatever the inversion routine does to its argument.
			ReDim inverse(size, size)
			For row = 1 To size
				For col = 1 To size
					inverse(row, col) = matrices(slice, row, col)
				Next col
			Next row
			MatrixPrinter.InvertMatrixInPlace(inverse, size, determinantValue, ReportSettings.Epsilon)
			For row = 1 To size
				For col = 1 To size
					result = result + vectors(slice, row) * vectors(slice, col) * inverse(row, col)
				Next col
			Next row
		End If
	End Sub
	''' <summary>
	''' Same x'*inv(A)*x computation as QuadraticFormSlice, for a single vector and matrix.
	''' </summary>
	Public Sub QuadraticForm(ByRef size As Integer, ByRef vector As Double(), ByRef matrix As Double(, ), ByRef result As Double)
		Dim inverse As Double(,), determinantValue As Double, row As Integer, col As Integer
		result = 0.0#
		If size < 1 Then
			result = 0.0#
		Else
			ReDim inverse(size, size)
			For row = 1 To size
				For col = 1 To size
					inverse(row, col) = matrix(row, col)
				Next col
			Next row
			MatrixPrinter.InvertMatrixInPlace(inverse, size, determinantValue, ReportSettings.Epsilon)
			For row = 1 To size
				For col = 1 To size
					result = result + vector(row) * vector(col) * inverse(row, col)
				Next col
			Next row
		End If
	End Sub
	''' <summary>
	''' Mode 0 returns A*x with rowCount entries, mode 1 returns A'*x with colCount entries, and
	''' mode 2 returns the scalar x'*A*x in result(1) using only the leading rowCount x rowCount
	''' block. For any other mode, result is left as passed.
	''' </summary>
	Public Sub MultiplyByMode(ByRef mode As Integer, ByRef rowCount As Integer, ByRef colCount As Integer, ByRef matrix As Double(, ), ByRef vector As Double(), ByRef result As Double())
		Dim row As Integer, col As Integer, outCol As Integer, inRow As Integer, total As Double
		Select Case mode
			Case 0
				' ReDim zeroes result, so the sums below start from 0.
				ReDim result(rowCount)
				For row = 1 To rowCount
					For col = 1 To colCount
						result(row) = result(row) + matrix(row, col) * vector(col)
					Next col
				Next row
			Case 1
				ReDim result(colCount)
				For outCol = 1 To colCount
					For inRow = 1 To rowCount
						result(outCol) = result(outCol) + matrix(inRow, outCol) * vector(inRow)
					Next inRow
				Next outCol
			Case 2
				ReDim result(1)
				total = 0.0#
				Dim first As Integer, second As Integer
				For first = 1 To rowCount
					For second = 1 To rowCount
						total = total + vector(first) * vector(second) * matrix(first, second)
					Next second
				Next first
				result(1) = total
		End Select
	End Sub
	''' <summary>
	''' Gathers the vector through indices, so matrix position (r, c) is weighted by
	''' values(indices(r)) * values(indices(c)). The matrix is indexed by position, not by the
	''' gathered index.
	''' </summary>
	Public Sub IndexedQuadraticForm(ByRef size As Integer, ByRef indices As Integer(), ByRef values As Double(), ByRef matrix As Double(, ), ByRef result As Double)
		Dim row As Integer, col As Integer
		result = 0.0#
		If size < 1 Then
			result = 0.0#
		Else
			For row = 1 To size
				For col = 1 To size
					result = result + values(indices(row)) * values(indices(col)) * matrix(row, col)
				Next col
			Next row
		End If
	End Sub
	''' <summary>
	''' Builds first*second', with result(r, c) = first(r)*second(c), in a freshly sized array.
	''' </summary>
	Public Sub OuterProduct(ByRef size As Integer, ByRef first As Double(), ByRef second As Double(), ByRef result As Double(, ))
		Dim row As Integer, col As Integer
		ReDim result(size, size)
		For row = 1 To size
			For col = 1 To size
				result(row, col) = first(row) * second(col)
			Next col
		Next row
	End Sub
	''' <summary>
	''' Forms all pairwise products with the first vector's index varying fastest. For first = (a,
	''' b) and second = (x, y), the result is (ax, bx, ay, by) and resultSize is 4.
	''' </summary>
	Public Sub KroneckerProduct(ByRef firstSize As Integer, ByRef first As Double(), ByRef secondSize As Integer, ByRef second As Double(), ByRef resultSize As Integer, ByRef result As Double())
		Dim firstIndex As Integer, secondIndex As Integer, position As Integer
		resultSize = firstSize * secondSize
		ReDim result(resultSize)
		position = 0
		For secondIndex = 1 To secondSize
			For firstIndex = 1 To firstSize
				position = position + 1
				result(position) = first(firstIndex) * second(secondIndex)
			Next firstIndex
		Next secondIndex
	End Sub
	''' <summary>
	''' Rebuilds the matrix from its eigen-decomposition with every eigenvalue above tolerance
	''' replaced by its reciprocal, and returns the product of the adjusted eigenvalues. Column l of
	''' vectors is paired with eigenvalues(l).
	''' </summary>
	Public Sub ScaledCovariance(ByRef matrix As Double(,), ByRef size As Integer, ByRef product As Double, ByRef tolerance As Double)
		Dim eigenvalues As Double(), vectors As Double(,), k As Integer, row As Integer, col As Integer, l As Integer
		ReDim eigenvalues(size)
		ReDim vectors(size, size)
		MatrixPrinter.ComputeEigenDecomposition(size, 1, matrix, eigenvalues, vectors)
		product = 1.0#
		For k = 1 To size
			' Eigenvalues at or below tolerance are kept as they are, not inverted. With
			' eigenvalues 4 and 1e-12 and tolerance 1e-9, the factors become 0.25 and 1e-12, so
			' product is 2.5e-13.
			If eigenvalues(k) > tolerance Then
				eigenvalues(k) = 1.0# / eigenvalues(k)
			End If
			product = product * eigenvalues(k)
		Next k
		For row = 1 To size
			For col = 1 To size
				matrix(row, col) = 0.0#
				For l = 1 To size
					matrix(row, col) = matrix(row, col) + eigenvalues(l) * vectors(row, l) * vectors(col, l)
				Next l
			Next col
		Next row
	End Sub
	''' <summary>
	''' Copies source, takes a Cholesky factor, inverts that triangular factor with InvertSymmetric
	''' in upper mode, and multiplies the inverted factor by its own transpose.
	''' </summary>
	Public Sub GramMatrix(ByRef size As Integer, ByRef source As Double(,), ByRef result As Double(,), ByRef tolerance As Double, ByRef secondTolerance As Double)
		Dim factor As Double(,), status As Integer, inverseStatus As Integer, row As Integer, col As Integer, k As Integer
		ReDim result(size, size)
		MatrixPrinter.CopyMatrixWithThreshold(1, size, 1, size, source, result, 0)
		RationalFitFunctions.CholeskyDecompose(size, result, factor, tolerance, 0.0#, secondTolerance, status)
		InvertSymmetric(size, factor, 1, tolerance, inverseStatus)
		' The second ReDim clears result, because it still holds the copied input and the product
		' below accumulates into it.
		ReDim result(size, size)
		For row = 1 To size
			For col = row To size
				' Starting k at col skips terms that are zero for an upper-triangular factor,
				' since both factor(row, k) and factor(col, k) are nonzero only when k is at least
				' max(row, col).
				For k = col To size
					result(row, col) = result(row, col) + factor(row, k) * factor(col, k)
				Next k
				' Only the upper triangle is computed, and each value is mirrored to keep the
				' result symmetric.
				result(col, row) = result(row, col)
			Next col
		Next row
	End Sub
	''' <summary>
	''' Inverts a sparse matrix in place into result by accepting or rejecting each pivot in order.
	''' nonZero uses the same count-then-columns layout as in SparsePivot. determinant collects the
	''' product of the accepted pivots, and droppedCount counts the rejected ones.
	''' </summary>
	Public Sub SparseInvert(ByRef source As Double(,), ByRef result As Double(,), ByRef nonZero As Integer(,), ByRef size As Integer, ByRef determinant As Double, ByRef droppedCount As Integer, ByRef tolerance As Double)
		ReDim result(size, size)
		Dim target As Integer, k As Integer
		Dim entryCount As Short
		Dim col As Integer, count As Integer
		Dim threshold As Double, pivotValue As Double
		Dim pivot As Integer
		Dim factor As Double
		MatrixPrinter.CopyMatrixWithThreshold(1, size, 1, size, source, result, 0)
		droppedCount = 0
		determinant = 1.0#
		For pivot = 1 To size
			' Every 100th pivot calls ProgressReporter.DoEvents, so a long inversion gives the
			' caller a regular point to respond.
			If pivot Mod 100 = 0 Then
				ProgressReporter.DoEvents()
			End If
			pivotValue = result(pivot, pivot)
			' The threshold is scaled by the original diagonal from source, not by the partly
			' eliminated value, so each acceptance test is relative to that variable's starting
			' size.
			If source(pivot, pivot) < tolerance Then
				threshold = tolerance
			Else
				threshold = tolerance * source(pivot, pivot)
			End If
			If pivotValue > threshold Then
				determinant = determinant * pivotValue
				' Setting the diagonal to 1 before the division means that, when the pivot column
				' is in its own list, it ends up as 1/pivotValue. A pivot of 4 gives 0.25.
				result(pivot, pivot) = 1.0#
				count = nonZero(pivot, 0)
				For k = 1 To count
					target = nonZero(pivot, k)
					result(pivot, target) = result(pivot, target) / pivotValue
				Next k
				count = nonZero(pivot, 0)
				' The For bound is evaluated once. Rebuilding other rows' lists inside the loop
				' leaves the pivot row's list unchanged, because target never equals pivot.
				entryCount = CShort(count)
				For k = 1 To entryCount
					target = nonZero(pivot, k)
					' Rows to eliminate are taken from the pivot row's column list, so a row is
					' updated only if its index appears there.
					If target <> pivot Then
						factor = result(target, pivot)
						If factor <> 0.0# Then
							' Clearing the cell before subtracting leaves -factor*result(pivot,
							' pivot) in it, which is the inverse's off-diagonal term
							' -factor/pivotValue.
							result(target, pivot) = 0.0#
							For col = 1 To size
								result(target, col) = result(target, col) - result(pivot, col) * factor
							Next col
							count = 0
							For col = 1 To size
								If result(target, col) <> 0.0# Then
									count = count + 1
									nonZero(target, count) = col
								End If
							Next col
							nonZero(target, 0) = count
						End If
					End If
				Next k
			Else
				' A rejected pivot contributes no factor to determinant, and its whole row and
				' column are zeroed.
				droppedCount = droppedCount + 1
				For target = 1 To size
					result(pivot, target) = 0.0#
					result(target, pivot) = 0.0#
				Next target
				nonZero(pivot, 0) = 0
			End If
		Next pivot
	End Sub
	''' <summary>
	''' Inverts by Gauss-Jordan elimination with partial pivoting on the augmented array [source |
	''' I], which is size x 2*size. It also returns the determinant, sign-corrected for row swaps.
	''' Pivots with magnitude at most 1e-10 are treated as singular.
	''' </summary>
	Public Sub InvertWithDeterminant(ByRef source As Double(,), ByRef inverse As Double(,), ByRef size As Integer, ByRef determinant As Double)
		Dim tiny As Double = 1.0E-10
		Dim col As Integer, pivotCol As Integer, k As Integer
		Dim maxValue As Double
		Dim work As Double(,), product As Double(,)
		Dim width As Integer = size + size
		work = New Double(size, width) {}
		Dim swapParity As Integer
		Dim order As Integer() = New Integer(size) {}
		swapParity = 0
		Dim pivotValue As Double
		Dim row As Integer, pivotRow As Integer, target As Integer, maxRow As Integer
		Dim value As Double, delta As Double
		For row = 1 To size
			order(row) = row
			work(row, row + size) = 1.0#
			For col = 1 To size
				work(row, col) = source(row, col)
			Next col
		Next row
		determinant = 1.0#
		For pivotRow = 1 To size
			pivotCol = pivotRow
			' The largest magnitude at or below the diagonal in the current column is chosen as
			' the pivot, which limits error growth.
			maxValue = Math.Abs(work(pivotRow, pivotCol))
			maxRow = pivotRow
			For row = pivotRow + 1 To size
				value = Math.Abs(work(row, pivotCol))
				If value > maxValue Then
					maxValue = value
					maxRow = row
				End If
			Next row
			If maxRow <> pivotRow Then
				MathHelper.SwapIntegers(order(maxRow), order(pivotRow))
				' The swap starts at pivotCol because earlier columns of both rows are already
				' zero.
				For k = pivotCol To width
					MathHelper.SwapDoubles(work(maxRow, k), work(pivotRow, k))
				Next k
				' The parity toggles on each swap. An odd count flips the determinant's sign at
				' the end.
				If swapParity = 0 Then
					swapParity = 1
				Else
					swapParity = 0
				End If
			End If
			pivotValue = work(pivotRow, pivotCol)
			If Math.Abs(pivotValue) > tiny Then
				determinant = determinant * pivotValue
				For target = pivotRow + 1 To size
					value = work(target, pivotCol) / pivotValue
					For k = pivotCol To width
						delta = work(pivotRow, k) * value
						work(target, k) = work(target, k) - delta
					Next k
				Next target
				For k = pivotCol To width
					work(pivotRow, k) = work(pivotRow, k) / pivotValue
				Next k
			Else
				' A singular pivot zeroes its row across both halves and its column in both
				' halves, so that variable drops out of the inverse, and its factor is left out of
				' the determinant.
				For k = 1 To width
					work(pivotRow, k) = 0.0#
					If k <= size Then
						work(k, pivotRow) = 0.0#
						work(k, pivotRow + size) = 0.0#
					End If
				Next k
			End If
			' The last row is processed here with no search, since no rows remain below it.
			' Setting pivotRow to size then ends the For loop. For size 3, rows 1 and 2 are
			' searched and row 3 is finished inside row 2's pass. When size is 1, this branch
			' never runs and row 1 takes the normal path.
			If pivotRow = size - 1 Then
				pivotRow = size
				pivotCol = size
				pivotValue = work(pivotRow, pivotCol)
				If Math.Abs(pivotValue) > tiny Then
					determinant = determinant * pivotValue
					For k = pivotCol To width
						work(pivotRow, k) = work(pivotRow, k) / pivotValue
					Next k
				Else
					For k = 1 To width
						work(pivotRow, k) = 0.0#
						If k <= size Then
							work(k, pivotRow) = 0.0#
							work(k, pivotRow + size) = 0.0#
						End If
					Next k
				End If
			End If
		Next pivotRow
		If swapParity = 1 Then
			determinant = -determinant
		End If
		' Back-substitution clears entries above each pivot from the bottom up. Rows were already
		' scaled so that each pivot is 1.
		For pivotRow = size To 2 Step -1
			pivotCol = pivotRow
			pivotValue = work(pivotRow, pivotCol)
			If Math.Abs(pivotValue) > tiny Then
				For target = pivotRow - 1 To 1 Step -1
					value = work(target, pivotCol) / pivotValue
					For k = pivotCol To width
						delta = work(pivotRow, k) * value
						work(target, k) = work(target, k) - delta
					Next k
				Next target
			End If
		Next pivotRow
		' The right half of work becomes the inverse. Columns past size are allocated but stay
		' zero.
		inverse = New Double(size, width) {}
		For row = 1 To size
			target = row
			For col = 1 To size
				inverse(target, col) = work(row, col + size)
			Next col
		Next row
		MatrixPrinter.MultiplyMatrixVariant(0, size, size, size, source, inverse, product)
	End Sub
	''' <summary>
	''' Inverts a triangular matrix in place, column by column. With upper nonzero it uses the upper
	''' triangle and walks columns left to right, and with upper zero it uses the lower triangle and
	''' walks right to left. status is always 0. A diagonal under tolerance zeroes its entire row
	''' and column. In upper mode a diagonal equal to tolerance is zeroed too, while in lower mode
	''' it is kept.
	''' </summary>
	Public Sub InvertSymmetric(ByRef size As Integer, ByRef matrix As Double(,), ByRef upper As Integer, ByRef tolerance As Double, ByRef status As Integer)
		status = 0
		Dim negDiagonal As Double
		Dim row As Integer, k As Integer, col As Integer, last As Integer, first As Integer
		Dim column As Double() = New Double(size) {}
		Dim sum As Double
		If upper <> 0 Then
			For col = 1 To size
				If matrix(col, col) <= tolerance Then
					For k = 1 To size
						matrix(k, col) = 0.0#
					Next k
					For k = 1 To size
						matrix(col, k) = 0.0#
					Next k
				Else
					' For [[2, 4], [0, 4]], column 1 gives 0.5, and column 2 gives 0.25 with entry
					' (1, 2) = -0.25*(0.5*4) = -0.5, which is the exact inverse.
					matrix(col, col) = 1.0# / matrix(col, col)
					negDiagonal = -matrix(col, col)
					If col > 1 Then
						last = col - 1
						' The original column above the diagonal is saved before it is
						' overwritten, because each new entry needs the old values of the entries
						' below it in that column.
						For k = 1 To last
							column(k) = matrix(k, col)
						Next k
						For row = 1 To col - 1
							If row < col - 1 Then
								sum = 0.0#
								For k = row + 1 To last
									sum += matrix(row, k) * column(k)
								Next k
							Else
								sum = 0.0#
							End If
							' Rows to the left of col already hold their inverse values, so the
							' sum multiplies inverse row entries by the saved original column.
							matrix(row, col) = sum + matrix(row, row) * column(row)
						Next row
						For k = 1 To last
							matrix(k, col) = negDiagonal * matrix(k, col)
						Next k
					End If
				End If
			Next col
		Else
			For col = size To 1 Step -1
				If matrix(col, col) < tolerance Then
					For k = 1 To size
						matrix(k, col) = 0.0#
					Next k
					For k = 1 To size
						matrix(col, k) = 0.0#
					Next k
				Else
					matrix(col, col) = 1.0# / matrix(col, col)
					negDiagonal = -matrix(col, col)
					If col < size Then
						first = col + 1
						For k = first To size
							column(k) = matrix(k, col)
						Next k
						For row = col + 1 To size
							If row > col + 1 Then
								sum = 0.0#
								For k = first To row - 1
									sum += matrix(row, k) * column(k)
								Next k
							Else
								sum = 0.0#
							End If
							matrix(row, col) = sum + matrix(row, row) * column(row)
						Next row
						For k = first To size
							matrix(k, col) = negDiagonal * matrix(k, col)
						Next k
					End If
				End If
			Next col
		End If
	End Sub
	''' <summary>
	''' Returns the trace of matrix*matrix as sum(m(r,c)*m(c,r)), boxed in an Object. For [[1, 2],
	''' [3, 4]] this gives 1+6+6+16 = 29. Size below 1 gives 0.
	''' </summary>
	Public Function TraceOfProduct(ByRef size As Integer, ByRef matrix As Double(,)) As Object
		Dim sum As Double
		If size < 1 Then
			sum = 0.0#
		Else
			sum = 0.0#
			Dim row As Integer, col As Integer
			For row = 1 To size
				For col = 1 To size
					sum += matrix(row, col) * matrix(col, row)
				Next col
			Next row
		End If
		Return sum
	End Function
	''' <summary>
	''' Returns the sum of elementwise products, which equals trace(first'*second). Size 0 gives 0.
	''' </summary>
	Public Function FrobeniusInner(ByRef size As Integer, ByRef first As Double(,), ByRef second As Double(,)) As Double
		Dim sum As Double = 0.0#
		Dim row As Integer, col As Integer
		For row = 1 To size
			For col = 1 To size
				sum += first(row, col) * second(row, col)
			Next col
		Next row
		Return sum
	End Function
	''' <summary>
	''' Sizes 1 to 3 use closed-form cofactor expansions. Larger sizes, including 0, go through
	''' LuDecompose, where size 0 yields 1.
	''' </summary>
	Public Sub Determinant(ByRef size As Integer, ByRef matrix As Double(,), ByRef result As Double)
		Dim lu As Double(,)
		Dim status As Integer
		Select Case size
			Case 1
				result = matrix(1, 1)
			Case 2
				result = matrix(1, 1) * matrix(2, 2) - matrix(1, 2) * matrix(2, 1)
			Case 3
				result = matrix(1, 1) * matrix(2, 2) * matrix(3, 3)
				result = result + matrix(2, 1) * matrix(3, 2) * matrix(1, 3)
				result = result + matrix(3, 1) * matrix(1, 2) * matrix(2, 3)
				result = result - matrix(3, 1) * matrix(2, 2) * matrix(1, 3)
				result = result - matrix(2, 1) * matrix(1, 2) * matrix(3, 3)
				result = result - matrix(1, 1) * matrix(3, 2) * matrix(2, 3)
			Case Else
				' LuDecompose returns the swap sign in result, and multiplying it by the U
				' diagonal gives the determinant. A zero row makes LuDecompose report status 1,
				' which gives 0.
				LuDecompose(size, matrix, lu, result, status)
				If status = 0 Then
					Dim k As Integer
					For k = 1 To size
						result = result * lu(k, k)
					Next k
				Else
					result = 0.0#
				End If
		End Select
	End Sub
	''' <summary>
	''' Computes the median of each group 1..count from ascending-sorted rows of sorted, indexed
	''' from 1. Groups with no entries keep the 0 from ReDim.
	''' </summary>
	Public Sub MidRankValues(ByRef count As Integer, ByRef counts As Integer(), ByRef sorted As Double(,), ByRef medians As Double())
		ReDim medians(count)
		Dim lower As Integer, upper As Integer
		Dim half As Integer, k As Integer
		For k = 1 To count
			If counts(k) > 0 Then
				Select Case counts(k)
					Case 0
					Case 1
						lower = 1
						upper = 1
					Case 2
						lower = 1
						upper = 2
					Case Else
						' half = floor(n/2), so n/2 - half is 0 for even n and 0.5 for odd n, and
						' the 0.3 cutoff tells them apart. For n = 6 the median averages positions
						' 3 and 4. For n = 5, lower and upper both become 3.
						half = CInt(Int(counts(k) / 2.0#))
						If counts(k) / 2.0# - half < 0.3 Then
							lower = half
							upper = lower + 1
						Else
							lower = half + 1
							upper = lower
						End If
				End Select
				medians(k) = (sorted(k, lower) + sorted(k, upper)) / 2.0#
			End If
		Next k
	End Sub
	''' <summary>
	''' Same median rule as MidRankValues, but groups run from 0 to count. The ReDim provides
	''' count+1 slots, so group 0 fits.
	''' </summary>
	Public Sub MidRankValuesFromZero(ByRef count As Integer, ByRef counts As Integer(), ByRef sorted As Double(,), ByRef medians As Double())
		ReDim medians(count)
		Dim lower As Integer, upper As Integer
		Dim half As Integer, k As Integer
		For k = 0 To count
			If counts(k) > 0 Then
				Select Case counts(k)
					Case 0
					Case 1
						lower = 1
						upper = 1
					Case 2
						lower = 1
						upper = 2
					Case Else
						half = CInt(Int(counts(k) / 2.0#))
						If counts(k) / 2.0# - half < 0.3 Then
							lower = half
							upper = lower + 1
						Else
							lower = half + 1
							upper = lower
						End If
				End Select
				medians(k) = (sorted(k, lower) + sorted(k, upper)) / 2.0#
			End If
		Next k
	End Sub
	''' <summary>
	''' Computes per-group medians and quartiles for groups 0..count, with the interquartile range
	''' written into ranges, which the caller must size since it is not re-dimensioned here.
	''' </summary>
	Public Sub QuantileBounds(ByRef count As Integer, ByRef counts As Integer(), ByRef sorted As Double(,), ByRef medians As Double(), ByRef ranges As Double(), ByRef lowerQuartiles As Double(), ByRef upperQuartiles As Double())
		ReDim medians(count)
		ReDim lowerQuartiles(count)
		ReDim upperQuartiles(count)
		Dim fraction As Double, lowerRank As Double, upperRank As Double
		Dim lowerIndex As Integer, upperIndex As Integer, lower As Integer, upper As Integer
		Dim half As Integer
		Dim position As Double, lowerQuartile As Double, upperQuartile As Double
		Dim k As Integer
		For k = 0 To count
			If counts(k) > 0 Then
				Select Case counts(k)
					Case 0
					Case 1
						lower = 1
						upper = 1
					Case 2
						lower = 1
						upper = 2
					Case Else
						half = CInt(Int(counts(k) / 2.0#))
						If counts(k) / 2.0# - half < 0.3 Then
							lower = half
							upper = lower + 1
						Else
							lower = half + 1
							upper = lower
						End If
				End Select
				medians(k) = (sorted(k, lower) + sorted(k, upper)) / 2.0#
				' A quartile sits at position p*(n+1), capped at n, and is interpolated between
				' the floor rank and the next rank. For n = 5 the lower quartile position is 1.5,
				' which averages sorted positions 1 and 2.
				position = 0.25 * (counts(k) + 1)
				If position > counts(k) Then
					position = counts(k)
				End If
				lowerRank = Fix(position)
				' Positions below 1 collapse to rank 1. For n = 1 the position 0.5 gives fraction
				' -0.5, which the clamp below resets to 0, so the quartile is sorted(k, 1).
				If lowerRank < 1.0# Then
					lowerRank = 1.0#
					upperRank = 1.0#
				Else
					upperRank = lowerRank + 1.0#
					If upperRank > counts(k) Then
						upperRank = counts(k)
					End If
				End If
				lowerIndex = CInt(lowerRank)
				upperIndex = CInt(upperRank)
				fraction = position - lowerRank
				If fraction < 0.0# Then
					fraction = 0.0#
				End If
				lowerQuartile = (1.0# - fraction) * sorted(k, lowerIndex) + fraction * sorted(k, upperIndex)
				lowerQuartiles(k) = lowerQuartile
				' The upper quartile applies the same rule at 0.75*(n+1). For n = 5 the position
				' is 4.5, which averages sorted positions 4 and 5. For n = 2 the position 2.25 is
				' capped at 2.
				position = 0.75 * (counts(k) + 1)
				If position > counts(k) Then
					position = counts(k)
				End If
				lowerRank = Fix(position)
				If lowerRank < 1.0# Then
					lowerRank = 1.0#
					upperRank = 1.0#
				Else
					upperRank = lowerRank + 1.0#
					If upperRank > counts(k) Then
						upperRank = counts(k)
					End If
				End If
				lowerIndex = CInt(lowerRank)
				upperIndex = CInt(upperRank)
				fraction = position - lowerRank
				If fraction < 0.0# Then
					fraction = 0.0#
				End If
				upperQuartile = (1.0# - fraction) * sorted(k, lowerIndex) + fraction * sorted(k, upperIndex)
				upperQuartiles(k) = upperQuartile
				ranges(k) = upperQuartile - lowerQuartile
			End If
		Next k
	End Sub
	''' <summary>
	''' Takes the first and last of each group's counts(k) entries as minimum and maximum, which
	''' holds when each row is sorted ascending. The output arrays must already be sized for
	''' 0..count.
	''' </summary>
	Public Sub ExtractMinMaxDifference(ByRef count As Integer, ByRef counts As Integer(), ByRef sorted As Double(,), ByRef minimums As Double(), ByRef maximums As Double(), ByRef ranges As Double())
		Dim k As Integer
		For k = 0 To count
			If counts(k) > 0 Then
				minimums(k) = sorted(k, 1)
				maximums(k) = sorted(k, counts(k))
				ranges(k) = maximums(k) - minimums(k)
			End If
		Next k
	End Sub
	Public Function ComputeWorkSize(ByRef count As Integer, ByRef extra As Integer, ByRef blocks As Integer) As Integer
		Dim size As Integer
		If blocks <= 0 Then
			size = 0
		Else
			' For count 10, extra 3 and blocks 2, the size is 4*10 + 2 + 3 + 4 = 49. A
			' non-positive blocks value gives 0.
			size = (blocks + 2) * count + blocks + extra + 4
		End If
		Return size
	End Function
	''' <summary>
	''' Computes source = u*diag(w)*v' by Householder bidiagonalization followed by implicit-shift
	''' QR iterations. Results are ordered by the reversed ranking from ArraySorter.RankIndices.
	''' status is 2 when there are fewer rows than columns, 1 when a value fails to converge within
	''' 30 iterations, and 0 otherwise.
	''' </summary>
	Public Sub ComputeSingularValueDecomposition(ByRef source As Double(,), ByRef rowCount As Integer, ByRef colCount As Integer, ByRef u As Double(,), ByRef w As Double(), ByRef v As Double(,), ByRef zeroValue As Double, ByRef status As Integer)
		Dim nextIndex As Integer, previous As Integer
		Dim norm As Double, c As Double, f As Double, g As Double, signedG As Double, h As Double
		Dim index As Integer
		Dim order As Integer() = New Integer(colCount) {}
		Dim iteration As Integer, inner As Integer, row As Integer, k As Integer, limit As Integer
		Dim rv1 As Double()
		Dim s As Double, scale As Double
		Dim temp As Double(,) = New Double(rowCount, colCount) {}
		Dim cancel As Boolean
		If rowCount < colCount Then
			status = 2
			Exit Sub
		End If
		Dim xValue As Double, yValue As Double, zValue As Double
		For index = 1 To rowCount
			For inner = 1 To colCount
				' Exact zeros in the input are copied into u as zeroValue instead.
				If source(index, inner) <> 0.0# Then
					u(index, inner) = source(index, inner)
				Else
					u(index, inner) = zeroValue
				End If
			Next inner
		Next index
		status = 0
		rv1 = New Double(colCount) {}
		g = 0.0#
		scale = 0.0#
		norm = 0.0#
		' Each pass applies a left reflection that zeroes column index below the diagonal, then a
		' right reflection that zeroes row index past the superdiagonal. w gets the diagonal and
		' rv1 gets the superdiagonal, with rv1(1) always 0.
		For index = 1 To colCount
			nextIndex = index + 1
			rv1(index) = scale * g
			g = 0.0#
			s = 0.0#
			scale = 0.0#
			If index <= rowCount Then
				For k = index To rowCount
					scale += Math.Abs(u(k, index))
				Next k
				' Dividing by the column's absolute sum before squaring keeps s from overflowing
				' or underflowing. The scale is multiplied back in afterward.
				If scale <> 0.0# Then
					For k = index To rowCount
						u(k, index) = u(k, index) / scale
						s += u(k, index) * u(k, index)
					Next k
					f = u(index, index)
					g = Math.Sqrt(s)
					If f >= 0.0# Then g = -g
					h = f * g - s
					u(index, index) = f - g
					For inner = nextIndex To colCount
						s = 0.0#
						For k = index To rowCount
							s += u(k, index) * u(k, inner)
						Next k
						f = s / h
						For k = index To rowCount
							u(k, inner) = u(k, inner) + f * u(k, index)
						Next k
					Next inner
					For k = index To rowCount
						u(k, index) = scale * u(k, index)
					Next k
				End If
			End If
			w(index) = scale * g
			g = 0.0#
			s = 0.0#
			scale = 0.0#
			If index <= rowCount And index <> colCount Then
				For k = nextIndex To colCount
					scale += Math.Abs(u(index, k))
				Next k
				If scale <> 0.0# Then
					For k = nextIndex To colCount
						u(index, k) = u(index, k) / scale
						s += u(index, k) * u(index, k)
					Next k
					f = u(index, nextIndex)
					g = Math.Sqrt(s)
					If f >= 0.0# Then g = -g
					h = f * g - s
					u(index, nextIndex) = f - g
					For k = nextIndex To colCount
						rv1(k) = u(index, k) / h
					Next k
					For inner = nextIndex To rowCount
						s = 0.0#
						For k = nextIndex To colCount
							s += u(inner, k) * u(index, k)
						Next k
						For k = nextIndex To colCount
							u(inner, k) = u(inner, k) + s * rv1(k)
						Next k
					Next inner
					For k = nextIndex To colCount
						u(index, k) = scale * u(index, k)
					Next k
				End If
			End If
			' norm tracks the largest |w| + |rv1|, and later tests treat a value as negligible
			' when adding it to norm leaves norm unchanged.
			If Math.Abs(w(index)) + Math.Abs(rv1(index)) > norm Then
				norm = Math.Abs(w(index)) + Math.Abs(rv1(index))
			End If
		Next index
		' Builds v from the right reflections, from the last column back. g and nextIndex carry
		' over from the previous pass, and for the first pass from the end of the bidiagonal loop.
		For index = colCount To 1 Step -1
			If index < colCount Then
				If g <> 0.0# Then
					For inner = nextIndex To colCount
						v(inner, index) = u(index, inner) / u(index, nextIndex) / g
					Next inner
					For inner = nextIndex To colCount
						s = 0.0#
						For k = nextIndex To colCount
							s += u(index, k) * v(k, inner)
						Next k
						For k = nextIndex To colCount
							v(k, inner) = v(k, inner) + s * v(k, index)
						Next k
					Next inner
				End If
				For inner = nextIndex To colCount
					v(index, inner) = 0.0#
					v(inner, index) = 0.0#
				Next inner
			End If
			v(index, index) = 1.0#
			g = rv1(index)
			nextIndex = index
		Next index
		If rowCount < colCount Then
			limit = rowCount
		Else
			limit = colCount
		End If
		' Builds u from the left reflections in place, from the last column back. A zero singular
		' value zeroes its column before the diagonal is set to 1.
		For index = limit To 1 Step -1
			nextIndex = index + 1
			g = w(index)
			For inner = nextIndex To colCount
				u(index, inner) = 0.0#
			Next inner
			If g <> 0.0# Then
				g = 1.0# / g
				For inner = nextIndex To colCount
					s = 0.0#
					For k = nextIndex To rowCount
						s += u(k, index) * u(k, inner)
					Next k
					f = s / u(index, index) * g
					For k = index To rowCount
						u(k, inner) = u(k, inner) + f * u(k, index)
					Next k
				Next inner
				For inner = index To rowCount
					u(inner, index) = u(inner, index) * g
				Next inner
			Else
				For inner = index To rowCount
					u(inner, index) = 0.0#
				Next inner
			End If
			u(index, index) = u(index, index) + 1.0#
		Next index
		' Diagonalizes the bidiagonal form one singular value at a time from the bottom, allowing
		' at most 30 QR sweeps per value.
		For k = colCount To 1 Step -1
			iteration = 1
			Do
				cancel = True
				For nextIndex = k To 1 Step -1
					previous = nextIndex - 1
					' The search for a negligible superdiagonal always stops at 1 at the latest,
					' because rv1(1) is 0. That test runs before w(previous) is read, so w(0) is
					' never used.
					If Math.Abs(rv1(nextIndex)) + norm = norm Then
						cancel = False
						Exit For
					End If
					If Math.Abs(w(previous)) + norm = norm Then
						Exit For
					End If
				Next nextIndex
				' A negligible w(previous) leaves rv1(nextIndex) coupling two blocks, and Givens
				' rotations applied to u cancel it.
				If cancel Then
					c = 0.0#
					s = 1.0#
					For index = nextIndex To k
						f = s * rv1(index)
						rv1(index) = c * rv1(index)
						If Math.Abs(f) + norm <> norm Then
							g = w(index)
							h = Math.Sqrt(f * f + g * g)
							w(index) = h
							h = 1.0# / h
							c = g * h
							s = -(f * h)
							For inner = 1 To rowCount
								yValue = u(inner, previous)
								zValue = u(inner, index)
								u(inner, previous) = yValue * c + zValue * s
								u(inner, index) = -(yValue * s) + zValue * c
							Next inner
						Else
							Exit For
						End If
					Next index
				End If
				zValue = w(k)
				' Once the block has shrunk to one value it has converged. A negative value is
				' made positive, and the matching column of v is negated so the product is
				' unchanged.
				If nextIndex = k Then
					If Not (zValue < 0.0#) Then
						Exit Do
					End If
					w(k) = -zValue
					For inner = 1 To colCount
						v(inner, k) = -v(inner, k)
					Next inner
					Exit Do
				End If
				If iteration >= 30 Then
					status = 1
					Exit Sub
				End If
				xValue = w(nextIndex)
				previous = k - 1
				yValue = w(previous)
				g = rv1(previous)
				h = rv1(k)
				' The shift comes from the trailing 2x2 block, and the sweep below then chases the
				' bulge down with paired rotations on v and u.
				f = ((yValue - zValue) * (yValue + zValue) + (g - h) * (g + h)) / (2.0# * h * yValue)
				g = Math.Sqrt(f * f + 1.0#)
				signedG = Math.Sign(f) * Math.Abs(g)
				f = ((xValue - zValue) * (xValue + zValue) + h * (yValue / (f + signedG) - h)) / xValue
				c = 1.0#
				s = 1.0#
				For inner = nextIndex To previous
					index = inner + 1
					g = rv1(index)
					yValue = w(index)
					h = s * g
					g = c * g
					zValue = Math.Sqrt(f * f + h * h)
					rv1(inner) = zValue
					c = f / zValue
					s = h / zValue
					f = xValue * c + g * s
					g = -(xValue * s) + g * c
					h = yValue * s
					yValue *= c
					For row = 1 To colCount
						xValue = v(row, inner)
						zValue = v(row, index)
						v(row, inner) = xValue * c + zValue * s
						v(row, index) = -(xValue * s) + zValue * c
					Next row
					zValue = Math.Sqrt(f * f + h * h)
					w(inner) = zValue
					If zValue <> 0.0# Then
						zValue = 1.0# / zValue
						c = f * zValue
						s = h * zValue
					End If
					f = c * g + s * yValue
					xValue = -(s * g) + c * yValue
					For row = 1 To rowCount
						yValue = u(row, inner)
						zValue = u(row, index)
						u(row, inner) = yValue * c + zValue * s
						u(row, index) = -(yValue * s) + zValue * c
					Next row
				Next inner
				rv1(nextIndex) = 0.0#
				rv1(k) = f
				w(k) = xValue
				iteration = iteration + 1
			Loop While iteration <= 30
		Next k
		' w and the columns of v and u are rearranged in the reverse of the ranking order. Row 0
		' of temp holds the old w while v, and then u, are copied through temp.
		ArraySorter.RankIndices(colCount, w, order)
		For index = 1 To colCount
			temp(0, index) = w(index)
			For inner = 1 To colCount
				temp(index, inner) = v(index, inner)
			Next inner
		Next index
		For index = 1 To colCount
			w(index) = temp(0, order(colCount + 1 - index))
			For inner = 1 To colCount
				v(index, inner) = temp(index, order(colCount + 1 - inner))
			Next inner
		Next index
		For index = 1 To rowCount
			For inner = 1 To colCount
				temp(index, inner) = u(index, order(colCount + 1 - inner))
			Next inner
		Next index
		For index = 1 To rowCount
			For inner = 1 To colCount
				u(index, inner) = temp(index, inner)
			Next inner
		Next index
	End Sub
	''' <summary>
	''' Uses the eigenvectors of weight scaled by 1/sqrt(eigenvalue) as a transform B, then returns
	''' the eigenvalues of B'*matrix*B in eigenvalues. When every eigenvalue of weight exceeds
	''' tolerance, these are the generalized eigenvalues of matrix relative to weight.
	''' </summary>
	Public Sub WeightedCovariance(ByRef size As Integer, ByRef matrix As Double(,), ByRef weight As Double(,), ByRef eigenvalues As Double(), ByRef tolerance As Double)
		Dim vectors As Double(,) = New Double(size, size) {}
		Dim transformed As Double(,) = New Double(size, size) {}
		Dim sum As Double
		Dim row As Integer, col As Integer, first As Integer, second As Integer, k As Integer, j As Integer, index As Integer
		MatrixPrinter.ComputeEigenDecomposition(size, 1, weight, eigenvalues, vectors)
		For row = 1 To size
			For col = 1 To size
				' Directions whose weight eigenvalue is at or below tolerance get zero columns,
				' which removes them from the transformed matrix.
				If eigenvalues(col) > tolerance Then
					vectors(row, col) = vectors(row, col) / Math.Sqrt(eigenvalues(col))
				Else
					vectors(row, col) = 0.0#
				End If
			Next col
		Next row
		' Only the upper triangle of B'*matrix*B is accumulated, starting from the zeroed New
		' array, and each entry is mirrored below the diagonal.
		For first = 1 To size
			For second = first To size
				For k = 1 To size
					sum = 0.0#
					For j = 1 To size
						sum += matrix(k, j) * vectors(j, second)
					Next j
					transformed(first, second) = transformed(first, second) + vectors(k, first) * sum
				Next k
				transformed(second, first) = transformed(first, second)
			Next second
		Next first
		MatrixPrinter.ComputeEigenDecomposition(size, 1, transformed, eigenvalues, vectors)
		For index = 1 To size
			' Eigenvalues below tolerance are reset to exactly 0.
			If eigenvalues(index) < tolerance Then
				eigenvalues(index) = 0.0#
			End If
		Next index
	End Sub
	''' <summary>
	''' Crout LU decomposition with partial pivoting scaled by each row's largest magnitude. L sits
	''' below the diagonal with an implied unit diagonal, and U sits on and above it. sign records
	''' the swap parity as plus or minus 1, and no permutation array is returned.
	''' </summary>
	Public Sub LuDecompose(ByRef size As Integer, ByRef source As Double(,), ByRef lu As Double(,), ByRef sign As Double, ByRef status As Integer)
		ReDim lu(size, size)
		Dim largest As Double, temp As Double
		Dim row As Integer, pivotRow As Integer, col As Integer, k As Integer
		Dim sum As Double
		Dim scaling As Double()
		For row = 1 To size
			For col = 1 To size
				lu(row, col) = source(row, col)
			Next col
		Next row
		status = 0
		scaling = New Double(size) {}
		sign = 1.0#
		For row = 1 To size
			largest = 0.0#
			For col = 1 To size
				If Math.Abs(lu(row, col)) > largest Then
					largest = Math.Abs(lu(row, col))
				End If
			Next col
			' A row with every entry zero sets status 1 and stops, leaving lu holding only the
			' copy of source.
			If largest = 0.0# Then
				status = 1
				Exit Sub
			End If
			scaling(row) = 1.0# / largest
		Next row
		For col = 1 To size
			For row = 1 To col - 1
				sum = lu(row, col)
				For k = 1 To row - 1
					sum -= lu(row, k) * lu(k, col)
				Next k
				lu(row, col) = sum
			Next row
			largest = 0.0#
			For row = col To size
				sum = lu(row, col)
				For k = 1 To col - 1
					sum -= lu(row, k) * lu(k, col)
				Next k
				lu(row, col) = sum
				temp = scaling(row) * Math.Abs(sum)
				' The >= comparison lets the last tied row win. Since largest starts at 0,
				' pivotRow is always set.
				If temp >= largest Then
					pivotRow = row
					largest = temp
				End If
			Next row
			If col <> pivotRow Then
				For k = 1 To size
					temp = lu(pivotRow, k)
					lu(pivotRow, k) = lu(col, k)
					lu(col, k) = temp
				Next k
				sign = -sign
				' The row moved down into pivotRow keeps its own scale factor. The old slot col is
				' not used again.
				scaling(pivotRow) = scaling(col)
			End If
			If lu(col, col) = 0.0# Then
				' An exact zero pivot is replaced by ReportSettings.Epsilon, so the division below
				' succeeds and the determinant comes out tiny instead of zero.
				lu(col, col) = ReportSettings.Epsilon
			End If
			If col <> size Then
				temp = 1.0# / lu(col, col)
				For row = col + 1 To size
					lu(row, col) = lu(row, col) * temp
				Next row
			End If
		Next col
	End Sub
	Public Sub ObjectLoop(ByRef title As String, ByRef mode As Integer, ByRef outerCount As Integer, ByRef innerCount As Integer, ByRef values As Double(), ByRef text As String)
		Dim inner As Object
		Dim outer As Integer
		For outer = 1 To outerCount
			For inner = 1 To innerCount
			Next inner
		Next outer
	End Sub
	Public Sub EmptyPlaceholder(ByRef size As Integer, ByRef count As Integer, ByRef first As Double(), ByRef second As Double(), ByRef result As Double())
	End Sub
	Public Sub EmptyDataTypeHook(ByRef data As Analysis3.MxM_SDataType, ByRef count As Integer, ByRef indices As Integer(), ByRef counts As Integer(), ByRef values As Double(), ByRef weights As Double())
	End Sub
	Public Sub EmptyScaleHook(ByRef values As Double(), ByRef first As Integer, ByRef last As Integer, ByRef factor As Double)
	End Sub
End Module
End Namespace
