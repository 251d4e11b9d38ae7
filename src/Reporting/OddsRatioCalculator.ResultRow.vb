' Builds and writes one report row comparing two groups. The two proportions from counts are
' formatted first. Then an effect measure chosen by effectType is computed from them or from the
' four cell counts. Finally, testIndex picks which statistics and probabilities fill the remaining
' columns. Each branch ends in one ReportPrinter.WriteRow call on report, after the formatting and
' the tab stops from counts.Ruler have been applied.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Module OddsRatioCalculator

	Public Sub AppendResultRow(ByRef rowLabel As String, ByVal testIndex As Integer, ByVal effectType As Integer, ByRef counts As CategoryModels.ReportOptions, ByRef report As ReportTypes.HeType)

		Dim heading As String = ""

		' Slots 1 to 3 hold the two proportions and the effect measure; slot 0 is not filled. If
		' effectType is not 0, 1 or 2, slot 3 stays Nothing and is passed to WriteRow as such.
		Dim values(3) As Object

		values(1) = ValueFormatter.FormatValue(counts.Proportion1, counts.ProportionFormat)
		values(2) = ValueFormatter.FormatValue(counts.Proportion2, counts.ProportionFormat)

		Select Case testIndex

			Case 1, 2, 3, 6, 7, 8, 13, 14, 15, 24, 25, 26, 27, 28, 29, 33, 34, 37, 38, 41, 42, 45, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59, 60, 73, 74, 81, 82, 83, 84, 85, 86, 133, 134, 137, 138, 150, 151, 153, 154, 156, 157, 159, 160, 183, 184, 185, 186

				heading = StringTable.GetString(202358)

			Case 4, 5, 9

				heading = StringTable.GetString(1199044)

			Case -102, -101, -100, 16, 17, 18, 19, 20, 30, 31, 32

				heading = StringTable.GetString(363163)

			Case 21, 22, 23, 35, 36, 39, 40, 43, 44, 47, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 75, 76, 91, 92, 93, 94, 95, 96, 135, 136, 139, 140, 161, 162, 163, 164, 165, 166, 167, 168, 193, 194, 195, 196

				heading = StringTable.GetString(1199013)

		End Select

		Dim difference As Double
		Dim ratio As Double

		Select Case effectType

			Case 0

				' The difference stays -1.7E+308 when either proportion is negative; proportions
				' 0.30 and 0.20 give 0.10.
				difference = -1.7E+308

				If counts.Proportion1 >= 0 And counts.Proportion2 >= 0 Then
					difference = counts.Proportion1 - counts.Proportion2
				End If

				values(3) = ValueFormatter.FormatValue(difference, counts.ProportionFormat)

			Case 1

				' The second proportion must be strictly positive so the division cannot be by
				' zero; 0.30 and 0.20 give 1.5, while a second proportion of 0 keeps -1.7E+308.
				ratio = -1.7E+308

				If counts.Proportion1 >= 0 And counts.Proportion2 > 0 Then
					ratio = counts.Proportion1 / counts.Proportion2
				End If

				values(3) = ValueFormatter.FormatValue(ratio, counts.RatioFormat)

			Case 2

				Dim oddsRatio As Double
				' Cross-product ratio (Count11*Count22)/(Count12*Count21), computed only when both
				' off-diagonal counts are positive; counts 10, 20, 5, 40 give 400/100 = 4, and a
				' zero in Count11 or Count22 gives 0 rather than -1.7E+308.
				oddsRatio = -1.7E+308

				If counts.Count12 > 0 And counts.Count21 > 0 Then
					oddsRatio = (counts.Count11 * counts.Count22) / (counts.Count12 * counts.Count21)
				End If

				values(3) = ValueFormatter.FormatValue(oddsRatio, counts.RatioFormat)

		End Select

		Dim Prob As String = "", Prob1 As String = "", Prob2 As String = ""

		' Both calls run before any branch below writes, so the row is written with these settings
		' in place.
		ReportPrinter.ApplyFormatting(report, 0, 0)
		ReportPrinter.ApplyTabStops(counts.Ruler, report)

		Select Case testIndex

			' Cases -100, -101 and -102 differ only in which exact-test probability they use:
			' ProbLower, ProbUpper or ProbBoth. When ExactTest.Status is 1, FormatInterval is
			' skipped and Prob stays an empty string.
			Case -100
				Dim n1 As String = ""
				Dim n2 As String = StringTable.GetString(199614), OddsN As String = StringTable.GetString(199621)

				Prob = ""

				Dim dblOddsRatioN As Double = -1.7E+308
				If counts.ExactTest.Estimate1 >= 0 And counts.ExactTest.Estimate2 >= 0 Then
					dblOddsRatioN = counts.ExactTest.Estimate1 - counts.ExactTest.Estimate2
				End If

				If counts.ExactTest.Status <> 1 Then

					FormatInterval(0, counts.ExactTest.ProbLower, counts.Alpha, counts.StatFormat, counts.ProbFormat, n1, n2, OddsN, Prob, Prob1, Prob2)

					' Prob is assigned again after FormatInterval, so this column ends up holding
					' the probability formatted with StatFormat.
					Prob = ValueFormatter.FormatValue(counts.ExactTest.ProbLower, counts.StatFormat)

				End If

				ReportPrinter.WriteRow(rowLabel, 0, values(1), 0, values(2), 0, values(3), 0, Prob, 0, Prob1, 0, Prob2, 0, report)

			Case -101
				Dim n1 As String = ""
				Dim n2 As String = StringTable.GetString(199614), OddsN As String = StringTable.GetString(199621)

				Prob = ""

				Dim dblOddsRatioN As Double = -1.7E+308
				If counts.ExactTest.Estimate1 >= 0 And counts.ExactTest.Estimate2 >= 0 Then
					dblOddsRatioN = counts.ExactTest.Estimate1 - counts.ExactTest.Estimate2
				End If

				If counts.ExactTest.Status <> 1 Then

					FormatInterval(0, counts.ExactTest.ProbUpper, counts.Alpha, counts.StatFormat, counts.ProbFormat, n1, n2, OddsN, Prob, Prob1, Prob2)

					Prob = ValueFormatter.FormatValue(counts.ExactTest.ProbUpper, counts.StatFormat)

				End If

				ReportPrinter.WriteRow(rowLabel, 0, values(1), 0, values(2), 0, values(3), 0, Prob, 0, Prob1, 0, Prob2, 0, report)

			Case -102
				Dim n1 As String = ""
				Dim n2 As String = StringTable.GetString(199614), OddsN As String = StringTable.GetString(199621)

				Prob = ""

				Dim dblOddsRatioN As Double = -1.7E+308
				If counts.ExactTest.Estimate1 >= 0 And counts.ExactTest.Estimate2 >= 0 Then
					dblOddsRatioN = counts.ExactTest.Estimate1 - counts.ExactTest.Estimate2
				End If

				If counts.ExactTest.Status <> 1 Then

					FormatInterval(0, counts.ExactTest.ProbBoth, counts.Alpha, counts.StatFormat, counts.ProbFormat, n1, n2, OddsN, Prob, Prob1, Prob2)

					Prob = ValueFormatter.FormatValue(counts.ExactTest.ProbBoth, counts.StatFormat)

				End If

				ReportPrinter.WriteRow(rowLabel, 0, values(1), 0, values(2), 0, values(3), 0, Prob, 0, Prob1, 0, Prob2, 0, report)

			' These test indexes use a wider layout: the effect value, then statistic and
			' probability pairs for TS1/Prob1, TS2/Prob2 and Ts/Prob, then a verdict string; the
			' two formatted proportions are not written.
			Case 45, 46, 47, 48, 73, 74, 75, 76, 77, 78, 79, 80, 87, 88, 89, 90

				Dim n1 As String = "", n2 As String = "", Or1 As String = ""

				Prob2 = ""
				Dim n11 As String = ""
				Dim n12 As String = ""
				Dim or11 As String = ""
				Dim or12 As String = ""

				' A pair is filled only if its probability is strictly positive and its statistic
				' is not -1.7E+308; otherwise both of its columns stay blank.
				If counts.Tests(testIndex).Prob1 > 0 And counts.Tests(testIndex).TS1 <> -1.7E+308 Then

					n1 = ValueFormatter.FormatValue(counts.Tests(testIndex).TS1, counts.StatFormat)

					or11 = ValueFormatter.FormatValue(counts.Tests(testIndex).Prob1, counts.ProbFormat)

				End If

				If counts.Tests(testIndex).Prob2 > 0 And counts.Tests(testIndex).TS2 <> -1.7E+308 Then

					n2 = ValueFormatter.FormatValue(counts.Tests(testIndex).TS2, counts.StatFormat)

					or12 = ValueFormatter.FormatValue(counts.Tests(testIndex).Prob2, counts.ProbFormat)

				End If

				If counts.Tests(testIndex).Prob > 0 And counts.Tests(testIndex).Ts <> -1.7E+308 Then

					n11 = ValueFormatter.FormatValue(counts.Tests(testIndex).Ts, counts.StatFormat)

					Or1 = ValueFormatter.FormatValue(counts.Tests(testIndex).Prob, counts.ProbFormat)

					' The verdict compares Prob with Alpha, and equality takes the first string:
					' Prob 0.05 with Alpha 0.05 selects 199614.
					If counts.Tests(testIndex).Prob <= counts.Alpha Then
						Prob2 = StringTable.GetString(199614)
					Else
						Prob2 = StringTable.GetString(199621)
					End If

				End If

				ReportPrinter.WriteRow(rowLabel, 0, values(3), 0, n1, 0, or11, 0, n2, 0, or12, 0, Or1, 0, Prob2, 0, report)

			Case Else

				' Unlike the grouped case above, a probability of exactly 0 passes this check, so
				' its statistic, probability and verdict are printed.
				If counts.Tests(testIndex).Prob >= 0 And counts.Tests(testIndex).Ts <> -1.7E+308 Then

					Prob = ValueFormatter.FormatValue(counts.Tests(testIndex).Ts, counts.StatFormat)

					Prob1 = ValueFormatter.FormatValue(counts.Tests(testIndex).Prob, counts.ProbFormat)

					If counts.Tests(testIndex).Prob <= counts.Alpha Then
						Prob2 = StringTable.GetString(199614)
					Else
						Prob2 = StringTable.GetString(199621)
					End If

				End If

				ReportPrinter.WriteRow(rowLabel, 0, values(1), 0, values(2), 0, values(3), 0, Prob, 0, Prob1, 0, Prob2, 0, report)

		End Select

	End Sub

End Module
End Namespace
