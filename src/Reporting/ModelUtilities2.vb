' Numeric and labelling routines for reporting on a fitted categorical model: a rank-based
' pairwise comparison of groups, orthonormal polynomials over a set of points, design column
' counts, odometer-style stepping through factor levels, labels for model terms, prior-dependent
' weights and a shape/scale estimate from two means. AssignFactorLabels calls BuildVariableLabel
' once per term; BuildVariableLabel sets each used categorical variable's CatVarIdUsed flag, which
' AssignFactorLabels then counts and lists. BuildContrastMatrices calls BuildOrthogonalPolynomials
' for polynomial coding. Arrays are 1-based, with element 0 unused or holding a total.
Option Strict Off
Option Explicit On
Namespace Reporting
Module ModelUtilities2
	Sub ComputeRankedPairwise(ByRef mode As Integer, ByRef numGroups As Integer, ByRef groupValues(,) As Double, ByRef frequencies() As Double, ByRef results(,) As Double)
		
		'--------------------------------------------------------------------------------------
		'To compute the Kruskal-Wallis pairwise comparison statistics of several independent
		'samples.
		
		'Inputs:             mode           ----> Set to 0 to compare all pairs of groups,
		'                                         otherwise the first group with each other group
		'                    numGroups      ----> Number of classes
		'                    groupValues(,) ----> group values
		'                    frequencies()  ----> Frequencies
		'Output:             results(,)     ----> Matrix showing pairwise statistic values
		'--------------------------------------------------------------------------------------
		Dim k, n, p As Integer
		Dim total As Integer
		Dim pos As Integer
		Dim tieCount As Integer
		Dim lastValue, tieCorrection, rankSum As Double
		Dim totalTerm, scale As Double
		Dim counts(), order(), groupIds() As Integer
		Dim values(), ranks(), rankSums(), meanRanks() As Double
		' OK here we go with the K-W procedure
		ReDim counts(numGroups)
		For k = 1 To numGroups
			' Option Strict Off lets the Double frequency convert to Integer here, so a fractional
			' frequency is rounded; counts(0) collects the pooled sample size N.
			counts(k) = frequencies(k)
			counts(0) = counts(0) + frequencies(k)
		Next k
		Call MatrixPrinter.SortRowValues(numGroups, counts, groupValues)
		ReDim values(counts(0))
		ReDim order(counts(0))
		' Every observation is flattened into 1-based arrays: its value, its starting position in
		' order, and the group it came from.
		ReDim groupIds(counts(0))
		total = 0
		For k = 1 To numGroups
			For n = 1 To counts(k)
				total = total + 1
				values(total) = groupValues(k, n)
				order(total) = total
				groupIds(total) = k
			Next n
		Next k
		Call ArraySorter.RankIndices(total, values, order)
		ReDim ranks(total)
		' The loop below reads order(k) as the index of the k-th smallest value. Starting
		' lastValue one below the smallest value means the first element never counts as a tie.
		lastValue = values(order(1)) - 1
		tieCorrection = 0
		For k = 1 To total
			pos = order(k)
			ranks(pos) = k
			' A run of equal values gets the average of its positions. For sorted values 3,5,5,7,
			' reaching 7 at k=4 closes a run of two with rankSum 2+3=5, so both 5s get rank 2.5
			' and tieCorrection gains 2*(4-1)=6.
			If values(pos) = lastValue Then
				tieCount = tieCount + 1
				rankSum = rankSum + k
				If k = total Then
					If tieCount > 1 Then
						rankSum = rankSum / tieCount
						' When the run reaches the last element, k belongs to the run, so p counts
						' from 0. In the Else branch below, k starts a new run, so p counts from
						' 1.
						For p = 0 To tieCount - 1
							ranks(order(k - p)) = rankSum
						Next p
						tieCorrection = tieCorrection + tieCount * (tieCount * tieCount - 1.0)
					End If
				End If
			Else
				If tieCount > 1 Then
					rankSum = rankSum / tieCount
					For p = 1 To tieCount
						ranks(order(k - p)) = rankSum
					Next p
					tieCorrection = tieCorrection + tieCount * (tieCount * tieCount - 1.0)
				End If
				tieCount = 1
				lastValue = values(pos)
				rankSum = k
			End If
		Next k
		ReDim rankSums(numGroups)
		ReDim meanRanks(numGroups)
		' Each pair's statistic is |mean rank i - mean rank j| / sqrt((N^3 - N - T) * (1/ni +
		' 1/nj) / (12(N-1))), where T is the summed tie correction.
		totalTerm = total * (total * total - 1.0)
		scale = 12 * (total - 1)
		For k = 1 To total
			rankSums(groupIds(k)) = rankSums(groupIds(k)) + ranks(k)
		Next k
		' A group with zero frequency keeps a mean rank of 0.
		For k = 1 To numGroups
			If frequencies(k) > 0 Then
				meanRanks(k) = rankSums(k) / frequencies(k)
			End If
		Next k
		' Finally the pairwise comparisons
		ReDim results(numGroups, numGroups)
		If mode = 0 Then
			For k = 1 To numGroups - 1
				For n = k + 1 To numGroups
					results(k, n) = Math.Abs(meanRanks(k) - meanRanks(n))
					results(k, n) = results(k, n) / Math.Sqrt((totalTerm - tieCorrection) * (1 / frequencies(k) + 1 / frequencies(n)) / scale)
					' The matrix is filled symmetrically. The diagonal and row and column 0 stay
					' zero.
					results(n, k) = results(k, n)
				Next n
			Next k
		Else
			k = 1
			' k reaches 2 after one pass, so this loop runs exactly once and compares only group 1
			' with each other group.
			Do 
				For n = k + 1 To numGroups
					results(k, n) = Math.Abs(meanRanks(k) - meanRanks(n))
					results(k, n) = results(k, n) / Math.Sqrt((totalTerm - tieCorrection) * (1 / frequencies(k) + 1 / frequencies(n)) / scale)
					results(n, k) = results(k, n)
				Next n
				k = k + 1
			Loop Until k > 1
		End If
	End Sub
	''' <summary>
	''' Builds orthonormal polynomials of degree 0 to degree, evaluated at xValues(1..numPoints),
	''' into poly(degree, point) using a three-term recurrence. Every point gets weight 1. The
	''' degree is capped at numPoints-1, and rows above the cap stay zero.
	''' </summary>
	Sub BuildOrthogonalPolynomials(ByRef numPoints As Integer, ByRef degree As Integer, ByRef weights() As Integer, ByRef xValues() As Double, ByRef poly(,) As Double)
		Dim alpha, beta, norm, weightNorm, term As Double
		Dim k As Integer
		Dim maxDegree As Integer
		Dim deg, nextDeg, prevDeg As Integer
		Dim work(,) As Double
		Dim weighted() As Double
		Dim pointWeights() As Integer
		Dim weightSum As Double
		Dim mean As Double
		maxDegree = degree
		If degree > numPoints - 1 Then maxDegree = numPoints - 1
		ReDim work(degree, numPoints)
		ReDim poly(degree, numPoints)
		ReDim weighted(numPoints)
		ReDim pointWeights(numPoints)
		weightSum = 0
		mean = 0
		For k = 1 To numPoints
			pointWeights(k) = 1
			mean = mean + xValues(k) * pointWeights(k)
			weightSum = weightSum + pointWeights(k)
		Next k
		mean = mean / weightSum
		norm = 0
		weightNorm = 0
		For k = 1 To numPoints
			work(0, k) = 1
			' The degree-1 polynomial is x minus the mean, and the degree-0 polynomial is a
			' constant. Both are normalized in the next loop: for x=1,2,3 they become 1/sqrt(3)
			' each and (-1,0,1)/sqrt(2).
			work(1, k) = xValues(k) - mean
			weighted(k) = work(1, k) * pointWeights(k)
			weightNorm = weightNorm + pointWeights(k)
			norm = norm + weighted(k) * work(1, k)
		Next k
		weightNorm = Math.Sqrt(weightNorm)
		norm = Math.Sqrt(norm)
		alpha = 0
		beta = 0
		For k = 1 To numPoints
			poly(0, k) = work(0, k) / weightNorm
			poly(1, k) = work(1, k) / norm
			' alpha sums (x-mean)*p1^2, and beta sums (x-mean)*p1*p0. Both feed the next degree's
			' recurrence. For x=1,2,3 this gives alpha=0 and beta=2/sqrt(6).
			term = weighted(k) * poly(1, k)
			alpha = alpha + term * poly(1, k)
			beta = beta + term * poly(0, k)
		Next k
		' Have computed the first two values, use three-way recurrence relation
		For deg = 1 To maxDegree - 1
			nextDeg = deg + 1
			prevDeg = deg - 1
			norm = 0
			For k = 1 To numPoints
				' Continuing the example, ((x-mean) - alpha)*p1 - beta*p0 gives
				' (1,-2,1)/(3*sqrt(2)), which normalizes to the quadratic (1,-2,1)/sqrt(6).
				work(nextDeg, k) = (work(1, k) - alpha) * poly(deg, k) - beta * poly(prevDeg, k)
				norm = norm + pointWeights(k) * System.Math.Pow(work(nextDeg, k), 2)
			Next k
			norm = Math.Sqrt(norm)
			alpha = 0
			beta = 0
			For k = 1 To numPoints
				poly(nextDeg, k) = work(nextDeg, k) / norm
				term = weighted(k) * poly(nextDeg, k)
				alpha = alpha + term * poly(nextDeg, k)
				beta = beta + term * poly(deg, k)
			Next k
		Next deg
		System.Array.Clear(work, 0, work.Length)
		System.Array.Clear(weighted, 0, weighted.Length)
	End Sub
	''' <summary>
	''' The column count is the product over factors with more than one level: the level count for
	''' contrast type 5, and one fewer otherwise. For factors with 3 levels (type 5) and 4 levels
	''' (other), it is 3*3=9.
	''' </summary>
	Sub ComputeDesignDimensions(ByRef numColumns As Integer, ByRef numFactors As Integer, ByRef codes() As Integer, ByRef numLevels() As Integer, ByRef included() As Integer, ByRef contrastTypes() As Integer)
		Dim k As Integer
		' Set the first one
		numColumns = 1
		For k = 1 To numFactors
			Select Case contrastTypes(k)
				Case 5
					Select Case included(k)
						Case 1
							' A factor marked as included but having a single level is switched
							' off. Otherwise it gets code 2 (code 1 for type 5). Factors not
							' marked as included get code 1.
							If numLevels(k) > 1 Then
								codes(k) = 1
							Else
								included(k) = 0
							End If
							If numLevels(k) > 1 Then
								numColumns = numColumns * (numLevels(k))
							End If
						Case Else
							codes(k) = 1
							If numLevels(k) > 1 Then
								numColumns = numColumns * (numLevels(k))
							End If
					End Select
				Case Else
					Select Case included(k)
						Case 1
							If numLevels(k) > 1 Then
								codes(k) = 2
							Else
								included(k) = 0
							End If
							If numLevels(k) > 1 Then
								numColumns = numColumns * (numLevels(k) - 1)
							End If
						Case Else
							codes(k) = 1
							If numLevels(k) > 1 Then
								numColumns = numColumns * (numLevels(k) - 1)
							End If
					End Select
			End Select
		Next k
	End Sub
	''' <summary>
	''' Steps current() like an odometer: it adds one at position, skips the value equal to
	''' skipLevels(position), and on passing maxLevels resets to the first allowed level and carries
	''' into position-1. Position 0 ends the recursion. Example: with max (2,3), skip (0,2) and
	''' current (1,1), two calls give (1,3) and then (2,1).
	''' </summary>
	Sub AdvanceLevelCombination(ByRef position As Integer, ByRef current() As Integer, ByRef maxLevels() As Integer, ByRef skipLevels() As Integer)
		Dim prevPosition As Integer
		If position > 0 Then
			current(position) = current(position) + 1
			If current(position) = skipLevels(position) Then
				current(position) = current(position) + 1
			End If
			If current(position) > maxLevels(position) Then
				If skipLevels(position) = 1 Then
					current(position) = 2
				Else
					current(position) = 1
				End If
				prevPosition = position - 1
				Call AdvanceLevelCombination(prevPosition, current, maxLevels, skipLevels)
			End If
		End If
	End Sub
	Sub BuildVariableLabel(ByRef termIndex As Integer, ByRef numContinuous As Integer, ByRef model As CategoryModels.MdlModelType, ByRef label As String, ByRef levelLabel As String)
		Dim levelText, refText As String
		Dim k, levelNumber, varId As Integer
		With model.df(termIndex)
			levelLabel = ""
			' Continuous variables are joined into the label with one separator string.
			' Categorical variables add a level-specific phrase chosen by their contrast type, and
			' they also build levelLabel from formatted category names.
			For k = 1 To model.df(termIndex).NumVars
				varId = model.df(termIndex).VarId(k)
				If varId <= numContinuous Then
					If k = 1 Then
						If model.df(termIndex).NumVars <= 1 Then
							label = model.VLab(varId)
						Else
							label = model.VLab(varId)
						End If
					Else
						label = label & StringTable.GetString(193246) & model.VLab(varId)
					End If
				Else
					If Len(levelLabel) = 0 Then
						levelLabel = ValueFormatter.FormatCategory(0, model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k)))
					Else
						levelLabel = levelLabel & StringTable.GetString(191313) & ValueFormatter.FormatCategory(0, model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k)))
					End If
					Select Case model.Vars(varId).C_Type
						Case 1
							levelText = model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k))
							refText = model.Cat(varId - numContinuous).C(model.Vars(varId).RefIndex)
							If k = 1 Then
								label = StringTable.GetString(37189) & model.VLab(varId) & StringTable.GetString(560962) & levelText & StringTable.GetString(1743) & refText & StringTable.GetString(36888)
							Else
								label = label & StringTable.GetString(560969) & model.VLab(varId) & StringTable.GetString(560962) & levelText & StringTable.GetString(1743) & refText & StringTable.GetString(36888)
							End If
						Case 2
							' Levels after the reference are shifted down by one, so the numbering
							' 1..L-1 skips the reference level. Numbers 1 to 3 get fixed wording,
							' and higher numbers get a generic prefix plus the number.
							If model.df(termIndex).Lvl(k) <= model.Vars(varId).RefIndex Then
								levelNumber = model.df(termIndex).Lvl(k)
							Else
								levelNumber = model.df(termIndex).Lvl(k) - 1
							End If
							Select Case levelNumber
								Case 1
									levelText = StringTable.GetString(166081)
								Case 2
									levelText = StringTable.GetString(560974)
								Case 3
									levelText = StringTable.GetString(560993)
								Case Else
									levelText = StringTable.GetString(561004) & levelNumber
							End Select
							If k = 1 Then
								label = StringTable.GetString(37189) & model.VLab(varId) & StringTable.GetString(560962) & levelText & StringTable.GetString(36888)
							Else
								label = label & StringTable.GetString(560969) & model.VLab(varId) & StringTable.GetString(560962) & levelText & StringTable.GetString(36888)
							End If
						Case 3
							If model.df(termIndex).Lvl(k) <= model.Vars(varId).RefIndex Then
								levelNumber = model.df(termIndex).Lvl(k)
							Else
								levelNumber = model.df(termIndex).Lvl(k) - 1
							End If
							If k = 1 Then
								label = StringTable.GetString(37189) & model.VLab(varId) & StringTable.GetString(561009) & levelNumber & StringTable.GetString(36888)
							Else
								label = label & StringTable.GetString(560969) & model.VLab(varId) & StringTable.GetString(561009) & levelNumber & StringTable.GetString(36888)
							End If
						Case 5
							levelText = model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k))
							' Non-numeric level text is wrapped on both sides in the same string
							' before it goes into the label.
							If Not IsNumeric(levelText) Then
								levelText = StringTable.GetString(428182) & levelText & StringTable.GetString(428182)
							End If
							If k = 1 Then
								label = StringTable.GetString(37189) & model.VLab(varId) & StringTable.GetString(231553) & levelText & StringTable.GetString(36888)
							Else
								label = label & StringTable.GetString(560969) & model.VLab(varId) & StringTable.GetString(231553) & levelText & StringTable.GetString(36888)
							End If
						Case Else
							levelText = model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k))
							If Not IsNumeric(levelText) Then
								levelText = StringTable.GetString(428182) & levelText & StringTable.GetString(428182)
							End If
							If k = 1 Then
								label = StringTable.GetString(37189) & model.VLab(varId) & StringTable.GetString(231553) & levelText & StringTable.GetString(36888)
							Else
								label = label & StringTable.GetString(560969) & model.VLab(varId) & StringTable.GetString(231553) & levelText & StringTable.GetString(36888)
							End If
					End Select
				End If
			Next k
			ReDim .NameVars(model.NumXs)
			ReDim .NameLevels(model.NumXVars)
			For k = 1 To model.df(termIndex).NumVars
				varId = model.df(termIndex).VarId(k)
				.NameVars(k) = model.VLab(varId)
				' The flag set here is what AssignFactorLabels later counts to list the
				' categorical variables used.
				If varId > numContinuous Then
					model.Vars(varId).CatVarIdUsed = 1
					.NameLevels(varId) = model.Cat(varId - numContinuous).C(model.df(termIndex).Lvl(k))
				End If
			Next k
		End With
	End Sub
	
	Sub AssignFactorLabels(ByRef mode As Integer, ByRef responseVar As Integer, ByRef numContinuous As Integer, ByRef model As CategoryModels.MdlModelType)
		Dim term, n, lastIndex As Integer
		Dim label As String
		Dim levelLabel As String
		Dim v As Integer
		
		For term = 1 To model.NumXs
			label = ""
			' A term with no variables gets the same fixed text as both its label and its level
			' label.
			If model.df(term).NumVars = 0 Then
				label = StringTable.GetString(387269)
				levelLabel = label
			Else
				Call BuildVariableLabel(term, numContinuous, model, label, levelLabel)
			End If
			model.df(term).Label = label
			' Each term's LSMean array is reset to a single element, which carries the level
			' label.
			ReDim model.df(term).LSMean(0)
			model.df(term).LSMean(0).Ls.Label = levelLabel
		Next term
		
		' With mode 0, XLab has NumXs+1 slots: slot 0 holds the fixed text, slots 1..NumXs-1 take
		' the labels of terms 2..NumXs, and the last slot holds the response label. Otherwise XLab
		' has NumXs+2 slots: slot 0 stays empty, slots 1..NumXs hold term labels, and the last
		' slot holds the response.
		If mode = 0 Then
			lastIndex = model.NumXs
			ReDim model.XLab(lastIndex)
			ReDim model.XLab1(lastIndex)
			ReDim model.XLab2(lastIndex)
			If model.NumXs > 0 Then
				model.XLab(0) = StringTable.GetString(387269)
				model.XLab(lastIndex) = model.VLab(responseVar)
				For n = 1 To model.NumXs - 1
					model.XLab(n) = model.df(n + 1).Label
				Next n
			End If
		Else
			lastIndex = model.NumXs + 1
			ReDim model.XLab(lastIndex)
			ReDim model.XLab1(lastIndex)
			ReDim model.XLab2(lastIndex)
			model.XLab(lastIndex) = model.VLab(responseVar)
			For n = 1 To model.NumXs
				model.XLab(n) = model.df(n).Label
			Next n
		End If
		' Each label is split into two lines. It is split on the continuous-variable separator if
		' present. A label of 12 characters or fewer stays whole on line one. A longer label is
		' split on the string used in category phrases, or else split with an empty separator.
		For n = 0 To lastIndex
			If InStr(model.XLab(n), StringTable.GetString(193246)) <> 0 Then
				Call ValueFormatter.SplitLabel(StringTable.GetString(193246), model.XLab(n), model.XLab1(n), model.XLab2(n))
			Else
				If Len(model.XLab(n)) <= 12 Then
					model.XLab1(n) = model.XLab(n)
					model.XLab2(n) = ""
				Else
					If InStr(model.XLab(n), StringTable.GetString(231553)) <> 0 Then
						Call ValueFormatter.SplitLabel(StringTable.GetString(231553), model.XLab(n), model.XLab1(n), model.XLab2(n))
					Else
						Call ValueFormatter.SplitLabel("", model.XLab(n), model.XLab1(n), model.XLab2(n))
					End If
				End If
			End If
		Next n
		
		' Count the nominal variables used in the analysis
		For v = 1 To model.NumXVars
			If model.Vars(v).CatVarIdUsed = 1 Then
				model.NumCatVarIdUsed = model.NumCatVarIdUsed + 1
			End If
		Next v
		' CatVarIdUsed(1..count) lists, in order, the variable indices whose flag is set.
		ReDim model.CatVarIdUsed(model.NumCatVarIdUsed)
		n = 0
		For v = 1 To model.NumXVars
			If model.Vars(v).CatVarIdUsed = 1 Then
				n = n + 1
				model.CatVarIdUsed(n) = v
			End If
		Next v
	End Sub
	''' <summary>
	''' Fills a NumLevels x NumLevels contrast matrix for each of the numFactors variables after
	''' firstVar that has more than one level. The layout depends on C_Type, and the reference level
	''' usually gets an all-zero row.
	''' </summary>
	Sub BuildContrastMatrices(ByRef firstVar As Integer, ByRef numFactors As Integer, ByRef model As CategoryModels.MdlModelType)
		Dim poly(,) As Double
		Dim weights() As Integer
		Dim k, varIndex, row, col, count, stepIndex As Integer
		Dim value As Double
		Dim minValue As Double
		Dim levels() As Double
		For k = 1 To numFactors
			varIndex = firstVar + k
			With model.Vars(varIndex)
				If .NumLevels > 1 Then
					ReDim .Contrast(.NumLevels, .NumLevels)
					Select Case .C_Type
						' Each non-reference row has +1 on its own column and -1 on the reference
						' column. With 3 levels and reference 3, the rows are (1,0,-1), (0,1,-1)
						' and then zeros.
						Case 1
							For row = 1 To .NumLevels
								If row <> .RefIndex Then
									For col = 1 To .NumLevels
										If col = .RefIndex Then
											.Contrast(row, col) = -1
										Else
											If col = row Then
												.Contrast(row, col) = 1
											Else
												.Contrast(row, col) = 0
											End If
										End If
									Next col
								End If
							Next row
						Case 2
							ReDim levels(.NumLevels)
							For row = 1 To .NumLevels
								levels(row) = row
							Next row
							' The polynomials are evaluated at the points 1..L. Each non-reference
							' row takes the next degree, scaled so its smallest positive entry is
							' 1. For L=3 this gives (-1,0,1) and (1,-2,1).
							Call BuildOrthogonalPolynomials(.NumLevels, .NumLevels - 1, weights, levels, poly)

							For row = 1 To .NumLevels - 1
								For col = 1 To .NumLevels
									value = poly(row, col)
									If value > 0.000000001 Then
										If value < minValue Then minValue = value
									End If
								Next col
							Next row

							count = 0
							For row = 1 To .NumLevels
								If row <> .RefIndex Then
									count = count + 1
									' minValue is reset to a huge value for each row, so the scan
									' finds that row's smallest entry above 1e-9.
									minValue = System.Math.Abs(-1.7E+308)

									For col = 1 To .NumLevels
										If poly(count, col) > 0.000000001 Then
											If poly(count, col) < minValue Then minValue = poly(count, col)
										End If
									Next col

									For col = 1 To .NumLevels
										.Contrast(row, col) = poly(count, col) / minValue
									Next col
								End If
							Next row
						' The j-th non-reference row has zeros before column j, -(L-j) at column
						' j, and 1 after it. With 3 levels and reference 3, the rows are (-2,1,1)
						' and (0,-1,1).
						Case 3
							count = .NumLevels
							stepIndex = 0

							For row = 1 To .NumLevels
								If row <> .RefIndex Then
									count = count - 1
									stepIndex = stepIndex + 1
									For col = 1 To .NumLevels
										If stepIndex > col Then
											.Contrast(row, col) = 0
										ElseIf stepIndex = col Then
											.Contrast(row, col) = -count
										Else
											.Contrast(row, col) = 1
										End If
									Next col
								End If
							Next row
						' Every row, including the reference, gets a 1 on the diagonal.
						Case 5  ' Indicator parameterization
							For row = 1 To .NumLevels
								For col = 1 To .NumLevels
									If col = row Then
										.Contrast(row, col) = 1
									Else
										.Contrast(row, col) = 0
									End If
								Next col
							Next row
						' The default is the identity with the reference row left at zero.
						Case Else
							For row = 1 To .NumLevels
								If row <> .RefIndex Then
									For col = 1 To .NumLevels
										If col = row Then
											.Contrast(row, col) = 1
										Else
											.Contrast(row, col) = 0
										End If
									Next col
								End If
							Next row
					End Select
				End If
			End With

		Next k
	End Sub
	
	''' <summary>
	''' With mode 0, returns a per-prior scale for standard errors. With any other mode, returns the
	''' square root of the absolute value of a prior-specific expression evaluated at theta.
	''' </summary>
	Function ComputeInformationWeight(ByRef mode As Integer, ByRef priorType As Integer, ByRef theta As Double, ByRef param1 As Double, ByRef param2 As Double) As Double

		Dim upperArg, upperExp, lowerArg, lowerExp, width, moment0, moment1, moment2 As Double
		
		If mode = 0 Then ' This is for the standard errors
			Select Case priorType
				Case 1 ' Standard normal prior
					ComputeInformationWeight = param1
				Case 2 ' uniform  pdf prior
					' For a uniform prior on [param1, param2], this is one over the standard
					' deviation. For [0,6] the variance is 36/12 = 3, giving 1/sqrt(3).
					ComputeInformationWeight = ((param2 - param1) ^ 2) / 12
					ComputeInformationWeight = 1 / Math.Sqrt(ComputeInformationWeight)
				Case 3 ' Beta with location parameter 0
					ComputeInformationWeight = Math.Sqrt(Math.Abs(1 / (param1 * (1 - param1))))
				Case Else
					' c=1 or gamma prior, take standard error of 1/Nu
					ComputeInformationWeight = 1 / param2
			End Select
		Else ' This is for the prior distributions used by BUGS
			Select Case priorType
				Case 1 ' Standard normal prior
					ComputeInformationWeight = (param1 - theta) ^ 3
					ComputeInformationWeight = ComputeInformationWeight / param1
				Case 2 ' uniform  pdf prior
					' In this case I will need a fairly detailed approximation for the
					' variance for this distribution
					upperArg = theta * param2
					upperExp = Math.Exp(upperArg)
					lowerArg = theta * param1
					lowerExp = Math.Exp(lowerArg)
					width = param2 - param1
					' moment0, moment1 and moment2 are the uniform averages of e^(theta x), x
					' e^(theta x) and x^2 e^(theta x) over [param1, param2]. The result is moment0
					' / (moment0*moment2 - moment1^2).
					moment0 = (upperExp - lowerExp) / (width * theta)
					moment1 = (upperExp * (upperArg - 1) - lowerExp * (lowerArg - 1)) / (width * theta * theta)
					moment2 = (upperExp * (2 - 2 * upperArg + upperArg * upperArg) - lowerExp * (2 - 2 * lowerArg + lowerArg * lowerArg)) / (width * theta * theta * theta)
					ComputeInformationWeight = moment0 / (moment0 * moment2 - moment1 * moment1)
				Case 3 ' Beta with location parameter 0
					ComputeInformationWeight = 1 / (1 - param1) + 1 / (param1 * Math.Exp(theta))
				Case Else
					' c=1 or gamma prior, take standard error of 1/Nu
					ComputeInformationWeight = -theta * param1 - theta * theta / 2 * param2 * param2
					' I want to prevent the number from overflowing
					If ComputeInformationWeight < 300 Then
						' The exponent is capped at 300 so that Exp stays within Double range.
						ComputeInformationWeight = (1 / param2) * (1 / param2) * Math.Exp(ComputeInformationWeight)
					Else
						ComputeInformationWeight = (1 / param2) * (1 / param2) * Math.Exp(300)
					End If
			End Select
			ComputeInformationWeight = Math.Sqrt(Math.Abs(ComputeInformationWeight))
		End If
	End Function
	
	''' <summary>
	''' Estimates a shape from ln(arithMean/geoMean) using one of two rational approximations, split
	''' at 0.5772, then sets scale = arithMean/shape. Example: means 2 and 1.8 give a log ratio of
	''' about 0.10536, shape about 4.906 and scale about 0.408.
	''' </summary>
	Sub SolveStepParameter(ByRef arithMean As Double, ByRef geoMean As Double, ByRef shape As Double, ByRef scale As Double, ByRef errorFlag As Integer)
		Dim logRatio As Double

		errorFlag = 0

		' errorFlag is set to 1, and the outputs are left unchanged or incomplete, in three cases:
		' a zero geometric mean, equal means (log ratio 0), or a zero shape.
		If geoMean = 0 Then
			errorFlag = 1
			Exit Sub
		End If

		logRatio = Math.Log(arithMean / geoMean)
		If logRatio <= 0.5772 Then
			If logRatio <> 0 Then
				shape = (0.5000876 + 0.1648852 * logRatio - 0.0544274 * logRatio * logRatio) / logRatio
			Else
				errorFlag = 1
				Exit Sub
			End If
		Else
			shape = (8.898919 + 9.05995 * logRatio + 0.9775373 * logRatio * logRatio) / logRatio
			shape = shape / (17.79728 + 11.968477 * logRatio + logRatio * logRatio)
		End If

		If shape <> 0 Then
			scale = arithMean / shape
		Else
			errorFlag = 1
		End If
	End Sub
End Module
End Namespace
