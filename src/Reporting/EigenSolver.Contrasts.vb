' Builds contrast coefficients for the selected test type and prints each contrast with its
' confidence limits, and stores critical values for other test types. Iterate either builds the
' coefficient matrix itself or hands the work to PrepareSampleValues. For each contrast it then
' works out an estimate, a standard error, t limits and a p-value, and writes one row per group.
' Prepare is driven by the same TestType and fills TValue, RangeValues, TwoSidedValues or
' OneSidedValues. Both rely on GroupCount, Counts, Alpha and ErrorDF being set first.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Module EigenSolver
	
	''' <summary>
	''' A TestType outside 8 to 16 exits at once, so nothing is written. All arrays here are used
	''' from index 1.
	''' </summary>
	Public Sub Iterate(ByRef Stats As LayoutModel.LayoutCell, ByRef Output As ReportTypes.HeType)
		
		Dim Spec As String
		Dim HalfAlpha As Double
		Dim AllNum As Integer
		Dim DF As Double
		Dim I As Integer
		Dim BadValue As Integer
		Dim J As Integer
		Dim NumItems As Integer
		Dim Row() As Object
		Dim StdErr As Double
		Dim SumSq As Double
		Dim HeaderDone As Integer
		Dim TCrit As Double
		
		Select Case Stats.TestType
			Case 8
				Stats.ContrastCount = Stats.GroupCount - 1
				ReDim Stats.Coefficients(Stats.ContrastCount, Stats.GroupCount)
				For I = 1 To Stats.ContrastCount
					For J = 1 To Stats.GroupCount
						If J < I Then
							Stats.Coefficients(I, J) = 0
						ElseIf I = J Then
							Stats.Coefficients(I, J) = -(Stats.GroupCount - I)
						Else
							Stats.Coefficients(I, J) = 1
						End If
					Next J
				Next I
			Case 9
				Stats.ContrastCount = Stats.GroupCount - 1
				' The contrast count is capped at MaxSteps; the coefficients come from
				' PrepareSampleValues, not from this routine. Types 11, 12 and 13 below cap the
				' count at 2, 3 and 4 in the same way.
				If Stats.ContrastCount > ReportSettings.MaxSteps Then
					Stats.ContrastCount = ReportSettings.MaxSteps
				End If
				PrepareSampleValues(Stats)
			Case 10
				Stats.ContrastCount = 1
				PrepareSampleValues(Stats)
			Case 11
				Stats.ContrastCount = Stats.GroupCount - 1
				If Stats.ContrastCount > 2 Then
					Stats.ContrastCount = 2
				End If
				PrepareSampleValues(Stats)
			Case 12
				Stats.ContrastCount = Stats.GroupCount - 1
				If Stats.ContrastCount > 3 Then
					Stats.ContrastCount = 3
				End If
				PrepareSampleValues(Stats)
			Case 13
				Stats.ContrastCount = Stats.GroupCount - 1
				If Stats.ContrastCount > 4 Then
					Stats.ContrastCount = 4
				End If
				PrepareSampleValues(Stats)
			' Each row compares group I+1 with group 1; with three groups the rows are -1,1,0 and
			' -1,0,1.
			Case 14
				Stats.ContrastCount = Stats.GroupCount - 1
				ReDim Stats.Coefficients(Stats.ContrastCount, Stats.GroupCount)
				For I = 1 To Stats.ContrastCount
					For J = 1 To Stats.GroupCount
						If J = 1 Then
							Stats.Coefficients(I, J) = -1
						ElseIf I + 1 = J Then
							Stats.Coefficients(I, J) = 1
						Else
							Stats.Coefficients(I, J) = 0
						End If
					Next J
				Next I
			Case 15
				Stats.ContrastCount = Stats.GroupCount - 1
				ReDim Stats.Coefficients(Stats.ContrastCount, Stats.GroupCount)
				For I = 1 To Stats.ContrastCount
					For J = 1 To Stats.GroupCount
						If J = Stats.GroupCount Then
							Stats.Coefficients(I, J) = 1
						ElseIf I = J Then
							Stats.Coefficients(I, J) = -1
						Else
							Stats.Coefficients(I, J) = 0
						End If
					Next J
				Next I
			' Up to three user-written specs become rows. A spec counts only if it splits into at
			' least two tokens that pass AllNumeric, and tokens past GroupCount are dropped.
			Case 16
				Stats.ContrastCount = 0
				ReDim Stats.Coefficients(3, Stats.GroupCount)
				For I = 1 To 3
					If Len(Stats.ContrastSpecs(I)) > 2 Then
						Spec = Stats.ContrastSpecs(I)
						NumItems = StringSplitter.SplitItems(Spec, Stats.Tokens)
						If NumItems > Stats.GroupCount Then
							NumItems = Stats.GroupCount
						End If
						If NumItems >= 2 Then
							AllNum = SpecParser.AllNumeric(NumItems, Stats.Tokens)
							If AllNum <> 0 Then
								Stats.ContrastCount = Stats.ContrastCount + 1
								For J = 1 To NumItems
									' A token that fails to parse gives coefficient 0. Columns
									' past NumItems keep their ReDim default.
									MathHelper.ParseValue(Stats.Tokens(J), Stats.Coefficients(Stats.ContrastCount, J), BadValue)
									If BadValue = 1 Then
										Stats.Coefficients(Stats.ContrastCount, J) = 0
									End If
								Next J
							End If
						End If
					End If
				Next I
			Case Else
				Exit Sub
		End Select
		
		For I = 1 To Stats.ContrastCount
			Stats.CurrentContrast = I
			Stats.ContrastValue = 0
			SumSq = 0
			For J = 1 To Stats.GroupCount
				' The estimate is sum(c*mean), and SumSq is sum(c²/n). For c = -1,1, n = 4,4 and
				' MeanSquareError 2, SumSq is 0.5 and StdErr is 1.
				Stats.ContrastValue = Stats.ContrastValue + Stats.Coefficients(I, J) * Stats.Means(J)
				SumSq = SumSq + Stats.Coefficients(I, J) * Stats.Coefficients(I, J) / Stats.Counts(J)
			Next J
			StdErr = Math.Sqrt(Math.Abs(Stats.MeanSquareError * SumSq))
			Stats.ReferenceValue = StdErr
			DF = Stats.ErrorDF
			HalfAlpha = Stats.Alpha / 2
			' Abs makes the lower-tail quantile positive, so the limits are ContrastValue ±
			' StdErr*TCrit.
			TCrit = Math.Abs(NormalDistribution.TQuantile(HalfAlpha, DF))
			Stats.LowerLimit = Stats.ContrastValue - StdErr * TCrit
			Stats.UpperLimit = Stats.ContrastValue + StdErr * TCrit
			Stats.TValue = Stats.ContrastValue / StdErr
			Stats.TValue = Math.Abs(Stats.TValue)
			' Two-sided p-value, found as twice the upper tail beyond |t|.
			Stats.ProbLevel = (1 - NormalDistribution.TCdf(Stats.TValue, Stats.ErrorDF)) * 2
			
			' WriteEntry runs before the first group row. Once CurrentPage reaches PageLimit after
			' a row, it runs again before the next row.
			HeaderDone = 0
			For J = 1 To Stats.GroupCount
				If HeaderDone = 0 Then
					WriteEntry(Stats, Output)
				End If
				HeaderDone = 1
				ReDim Row(4)
				Row(1) = Stats.GroupNames(J)
				Row(2) = Stats.Coefficients(I, J)
				Row(3) = Stats.Counts(J)
				Row(4) = ValueFormatter.FormatValue(Stats.Means(J), Stats.MeanFormat)
				' A label wider than LabelWidth gets its own line, and the values follow on a line
				' with a blank label.
				If Len(Row(1)) <= Stats.LabelWidth Then
					ReportPrinter.WriteCells(Row(1), 0, Row(2), Stats.CellFormat, Row(3), Stats.CellFormat, Row(4), Stats.CellFormat, Output)
				Else
					ReportPrinter.WriteCells(Row(1), 0, Output)
					ReportPrinter.WriteCells("", 0, Row(2), Stats.CellFormat, Row(3), Stats.CellFormat, Row(4), Stats.CellFormat, Output)
				End If
				If ReportSettings.PageLayout.CurrentPage >= ReportSettings.PageLayout.PageLimit Then
					HeaderDone = 0
				End If
			Next J
		Next I
		
		' Runs once, after every contrast has been printed.
		WriteRecordFields(Stats, Output)
		
	End Sub
	
	
	''' <summary>
	''' A TestType not listed leaves Stats unchanged. Type 1 only sizes PairMatrix.
	''' </summary>
	Public Sub Prepare(ByRef Stats As LayoutModel.LayoutCell)
		
		Dim I As Integer
		Dim J As Integer
		Dim Match As Integer
		Dim K As Integer
		Dim NList() As Integer
		
		Select Case Stats.TestType
			Case 1
				ReDim Stats.PairMatrix(Stats.GroupCount, Stats.GroupCount)
			Case 2
				ReDim Stats.RangeValues(Stats.GroupCount)
				' One range quantile per span size from 2 to GroupCount; index 1 is left unset.
				For I = 2 To Stats.GroupCount
					Stats.RangeValues(I) = NormalDistribution.RangeQuantile(1 - Stats.Alpha, I, Stats.ErrorDF)
				Next I
			Case 4, 25
				Stats.TValue = NormalDistribution.RangeQuantile(1 - Stats.Alpha, Stats.GroupCount, Stats.ErrorDF)
			Case 3
				Stats.TValue = Math.Abs(NormalDistribution.TQuantile(Stats.Alpha / 2, Stats.ErrorDF))
			Case 5
				Stats.TValue = Math.Sqrt((Stats.GroupCount - 1.0) * Math.Abs(NormalDistribution.FQuantile(1 - Stats.Alpha, Stats.GroupCount - 1.0, Stats.ErrorDF)))
			Case 6
				' The alpha is split over 2(k-1) tests here and over k(k-1) in type 7; with k=4
				' and alpha 0.05 these give 0.05/6 and 0.05/12.
				Stats.TValue = Math.Abs(NormalDistribution.TQuantile(Stats.Alpha / (2 * (Stats.GroupCount - 1.0)), Stats.ErrorDF))
			Case 7
				Stats.TValue = Math.Abs(NormalDistribution.TQuantile(Stats.Alpha / (Stats.GroupCount * (Stats.GroupCount - 1.0)), Stats.ErrorDF))
			Case 20, 22, 24
				ReDim Stats.TwoSidedValues(Stats.GroupCount)
				ReDim NList(Stats.GroupCount)
				' Positions 1..k-1 of NList hold the other groups' counts, and position k holds
				' group I's own count; with counts 5,6,7 and I=2, NList is 5,7,6.
				For I = 1 To Stats.GroupCount
					K = 0
					For J = 1 To Stats.GroupCount
						If I <> J Then
							K = K + 1
							NList(K) = Stats.Counts(J)
						Else
							NList(Stats.GroupCount) = Stats.Counts(J)
						End If
					Next J
					' If an earlier group has the same count as group I, its stored value is
					' copied instead of calling InitializeFactors again.
					Match = 0
					For J = 1 To I - 1
						If NList(Stats.GroupCount) = Stats.Counts(J) Then
							Match = J
							Exit For
						End If
					Next J
					If Match = 0 Then
						' InitializeFactors returns its result through Stats.TValue, so after the
						' loop TValue holds the last value computed.
						InitializeFactors(2, Stats.GroupCount, 1 - Stats.Alpha, NList, Stats.TValue)
						Stats.TwoSidedValues(I) = Stats.TValue
					Else
						Stats.TwoSidedValues(I) = Stats.TwoSidedValues(Match)
					End If
				Next I
			' Same layout as the block above, but it uses mode 3 and fills OneSidedValues.
			Case 21, 23
				ReDim Stats.OneSidedValues(Stats.GroupCount)
				ReDim NList(Stats.GroupCount)
				For I = 1 To Stats.GroupCount
					K = 0
					For J = 1 To Stats.GroupCount
						If I <> J Then
							K = K + 1
							NList(K) = Stats.Counts(J)
						Else
							NList(Stats.GroupCount) = Stats.Counts(J)
						End If
					Next J
					Match = 0
					For J = 1 To I - 1
						If NList(Stats.GroupCount) = Stats.Counts(J) Then
							Match = J
							Exit For
						End If
					Next J
					If Match = 0 Then
						InitializeFactors(3, Stats.GroupCount, 1 - Stats.Alpha, NList, Stats.TValue)
						Stats.OneSidedValues(I) = Stats.TValue
					Else
						Stats.OneSidedValues(I) = Stats.OneSidedValues(Match)
					End If
				Next I
		End Select
		
	End Sub
	
End Module
End Namespace
