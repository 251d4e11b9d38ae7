' Fits a straight-line regression of Y on X from sums already held in a Regression.LinRegType, and
' provides case reading, a weighted Spearman rank correlation and output column setup.
' FitLinearRegression reads A.XX, A.AX, A.Mean, A.N, A.df, A.DFT, A.Alpha and A.NoInt, then writes
' coefficients, sums of squares, fit statistics and per-coefficient tests back into A. Index 0 of
' XX is the intercept, index 1 is X and index 2 is Y. ReadCaseValues pulls one record and applies
' the weight and frequency rules. The value -1.7E+308 serves throughout as the marker for a
' statistic that cannot be computed.
Imports System.Math
Namespace Reporting
Partial Friend Module RegressionMethods
	
	Public Sub FitLinearRegression(ByRef A As Regression.LinRegType)
		' Purpose: This routine does the linear regression computations.
		Dim TempVal As Double
		Dim k As Int32
		' Calculate tcrit and fcrit.
		If A.df > 0 Then
			' Alpha is halved for a two-sided interval, and Abs keeps the critical value positive
			' whichever tail StudentTCrit returns.
			A.TCrit = Math.Abs(NormalDistribution.StudentTCrit(A.Alpha / 2, A.df))
			' This is the square root of twice the F critical value on 2 and df degrees of
			' freedom, the multiplier for a simultaneous band over both coefficients.
			A.Fcrit = Math.Sqrt(Math.Abs(2 * NormalDistribution.FTstCrit(1 - A.Alpha, 2, A.df)))
		Else
			A.TCrit = 0
			A.Fcrit = 0
		End If
		
		A.StdBeta(0) = -1.7E+308
		' P counts the fitted parameters: 2 with an intercept, 1 without.
		A.P = 2 - A.NoInt
		A.NP = A.N - A.P
		A.NP1 = A.N - A.P - 1
		' Calculations
		
		If A.NoInt = 0 Then
			' Is the determinant big enough?
			A.Det = A.XX(0, 0) * A.XX(1, 1) - A.XX(0, 1) * A.XX(1, 0)
			' At or below Epsilon the matrix is treated as singular, and every fit field in this
			' block keeps whatever value A already held.
			If A.Det > ReportSettings.Epsilon Then
				' Compute the inverse matrix.
				A.XXI(0, 0) = A.XX(1, 1) / A.Det
				A.XXI(1, 1) = A.XX(0, 0) / A.Det
				A.XXI(0, 1) = - A.XX(0, 1) / A.Det
				' XX is symmetric, so its inverse is too. Example: XX(0,0)=3, XX(0,1)=6,
				' XX(1,1)=14 gives Det=6, XXI(0,0)=14/6, XXI(1,1)=0.5 and XXI(0,1)=-1.
				A.XXI(1, 0) = A.XXI(0, 1)
				' Calculate the regression coefficients.
				A.Beta(0) = A.XXI(0, 0) * A.XX(0, 2) + A.XXI(0, 1) * A.XX(1, 2)
				' For points (1,2),(2,4),(3,6), XX(0,2)=12 and XX(1,2)=28, so Beta(0)=14/6*12-28=0
				' and Beta(1)=-12+0.5*28=2.
				A.Beta(1) = A.XXI(0, 1) * A.XX(0, 2) + A.XXI(1, 1) * A.XX(1, 2)
				' Calculate the regression sum of squares.
				A.SSM = A.XX(0, 2) / A.XX(0, 0) * A.XX(0, 2)
				If A.SSM < 0 Then
					A.SSM = 0
				End If
				' Calculate the total sum of squares.
				A.SST = A.XX(2, 2) - A.SSM
				If A.SST < 0 Then
					A.SST = 0
				End If
				' Calculate the residual sum of squares.
				A.SSE = A.XX(2, 2) - A.Beta(0) * A.XX(0, 2) - A.Beta(1) * A.XX(1, 2)
				If A.SSE < 0 Then
					A.SSE = 0
				End If
				A.SSR = A.SST - A.SSE
				' Calculate the R2 and R values.
				If A.SST > 0 Then
					A.R2 = A.SSR / A.SST
				Else
					A.R2 = 1
				End If
				' R2 has no sign, so the correlation takes its sign from the slope.
				A.Corr = Math.Sign(A.Beta(1)) * Math.Sqrt(Math.Abs(A.R2))
				' Calculate the standard error of estimate (MSE), the root mean
				' square error (RootMSE), the coefficient of variation (CV), and
				' the adjusted R2 value (Rbar).
				If A.df > 0 Then
					A.MSE = A.SSE / A.df
					A.RootMSE = Math.Sqrt(Math.Abs(A.MSE))
					' CV is updated only when the mean of Y is away from zero. Otherwise it keeps
					' its prior value.
					If Math.Abs(A.Mean(2)) > ReportSettings.Epsilon Then
						A.CV = A.RootMSE / A.Mean(2)
					End If
					A.MSEtotal = A.SST / A.DFT
					If A.DFT > 0 Then
						' Adjusted R2 rescales the unexplained share by DFT/df, and the result is
						' made non-negative with Abs.
						A.RBar = Math.Abs(1 - (1 - A.R2) * A.DFT / (A.df))
					End If
					A.SDY = Math.Sqrt(Math.Abs(A.MSEtotal))
					' This is the corrected sum of squares of X, 14-6*6/3=2 in the example, which
					' the next line turns into a standard deviation.
					A.SDX = A.XX(1, 1) - A.XX(0, 1) / A.XX(0, 0) * A.XX(0, 1)
					A.SDX = Math.Sqrt(Math.Abs(A.SDX / A.DFT))
					A.Vc(0, 0) = Math.Abs(A.XXI(0, 0) * A.MSE)
					A.Vc(1, 1) = Math.Abs(A.XXI(1, 1) * A.MSE)
					A.Vc(0, 1) = A.XXI(0, 1) * A.MSE
					A.Vc(1, 0) = A.XXI(1, 0) * A.MSE
					A.SeBeta(0) = Math.Sqrt(Math.Abs(A.Vc(0, 0)))
					A.SeBeta(1) = Math.Sqrt(Math.Abs(A.Vc(1, 1)))
					If A.SDY > 0 Then
						' BXY starts as the regression of X on Y (slope r*SDX/SDY, through both
						' means). It is then rewritten as Y in terms of X by inverting the slope
						' and rescaling the intercept.
						A.BXY(1) = A.Corr * A.SDX / A.SDY
						A.BXY(0) = A.Mean(1) - A.Mean(2) * A.BXY(1)
						If A.BXY(1) <> 0 Then
							A.BXY(1) = 1 / A.BXY(1)
							A.BXY(0) = - A.BXY(0) * A.BXY(1)
						End If
					Else
						A.BXY(1) = 0
						A.BXY(0) = A.Mean(1)
					End If
					' The guard keeps XYBar from being zero in the division below.
					If Math.Abs(A.AX(3)) > ReportSettings.Epsilon Then
						Dim XBar As Double = A.AX(4) / (A.N - 1)
						Dim YBar As Double = A.AX(2) / (A.N - 1)
						Dim XYBar As Double = A.AX(3) / (A.N - 1)
						' TempVal ends as the positive root b of XYBar*b^2-(XBar-YBar)*b-XYBar=0.
						TempVal = XBar - YBar + Math.Sqrt(Math.Abs((XBar - YBar) ^ 2 + 4 * XYBar ^ 2))
						TempVal = TempVal / (2 * XYBar)
						A.BYX(1) = TempVal
						A.BYX(0) = A.Mean(2) - A.BYX(1) * A.Mean(1)
					Else
						A.BYX(0) = -1.7E+308
						A.BYX(1) = -1.7E+308
					End If
					If A.SDY > 0 Then
						' This is the slope expressed in standard-deviation units of X and Y.
						A.StdBeta(1) = A.Beta(1) * A.SDX / A.SDY
					End If
				Else
					A.MSE = 0
				End If
			End If
		Else
			' Is the determinant big enough?
			A.Det = A.XX(1, 1)
			If A.Det > ReportSettings.Epsilon Then
				A.XXI(1, 1) = 1 / A.Det
				' Calculate the regression coefficients.
				A.Beta(0) = 0
				A.Beta(1) = A.XXI(1, 1) * A.XX(1, 2)
				' Calculate the regression sum of squares.
				A.SSM = 0
				' Calculate the total sum of squares.
				A.SST = A.XX(2, 2)
				' Calculate the residual sum of squares.
				A.SSE = A.XX(2, 2) - A.Beta(1) * A.XX(1, 2)
				A.SSR = A.SST - A.SSE
				' Calculate the R2 and R values.
				If A.SST > 0 Then
					A.R2 = A.SSR / A.SST
				Else
					A.R2 = 1
				End If
				' Calculate the standard error of estimate (MSE), the root mean
				' square error (RootMSE), the coefficient of variation (CV), and
				' the adjusted R2 value (Rbar).
				If A.df > 0 Then
					A.MSE = A.SSE / A.df
					A.RootMSE = Math.Sqrt(Math.Abs(A.MSE))
					If Math.Abs(A.Mean(2)) > ReportSettings.Epsilon Then
						A.CV = A.RootMSE / A.Mean(2)
					End If
					If A.DFT > 0 Then
						A.RBar = Math.Abs(1 - (1 - A.R2) * A.DFT / (A.df))
					End If
					A.MSEtotal = A.SST / A.DFT
					A.SDY = Math.Sqrt(Math.Abs(A.MSEtotal))
					A.SDX = A.XX(1, 1)
					A.SDX = Math.Sqrt(Math.Abs(A.SDX / A.DFT))
					If A.SDY > 0 Then
						A.StdBeta(1) = A.Beta(1) * A.SDX / A.SDY
					End If
					A.Vc(1, 1) = A.XXI(1, 1) * A.MSE
					A.SeBeta(1) = Math.Sqrt(Math.Abs(A.Vc(1, 1)))
					If A.SDX > 0 Then
						' This is the slope of X on Y through the origin, inverted below to
						' express Y in terms of X.
						A.BXY(1) = A.XX(1, 2) / A.XX(2, 2)
						If A.BXY(1) <> 0 Then
							A.BXY(1) = 1 / A.BXY(1)
						End If
					Else
						A.BXY(1) = 0.0
					End If
					If Math.Abs(A.XX(1, 1)) > ReportSettings.Epsilon Then
						Dim XBar As Double = A.XX(2, 2) / A.N
						Dim YBar As Double = A.XX(1, 1) / A.N
						Dim XYBar As Double = A.XX(1, 2) / A.N
						TempVal = XBar - YBar + Math.Sqrt(Math.Abs((XBar - YBar) ^ 2 + 4 * XYBar ^ 2))
						TempVal = TempVal / (2 * XYBar)
						A.BYX(1) = TempVal
					Else
						A.BYX(1) = -1.7E+308
					End If
				Else
					A.MSE = 0
				End If
			End If
		End If
		' Each coefficient gets a t test, a two-sided p-value, power and limits Beta±TCrit*SeBeta.
		' Example: Beta=2, SeBeta=0.5, TCrit=2 gives t=4 and limits 1 to 3.
		For k = 0 To 1
			If A.SeBeta(k) > 0 Then
				A.TValue(k) = A.Beta(k) / A.SeBeta(k)
				A.Power(k) = NormalDistribution.TTestPower(0, A.TValue(k), A.df, A.Alpha)
				A.TProb(k) = 2 * (1 - NormalDistribution.StudTProb(Math.Abs(A.TValue(k)), A.df))
				' The decision text is chosen by comparing the two-sided p-value with Alpha.
				If A.TProb(k) <= A.Alpha Then
					A.Decision(k) = StringTable.GetString(199614)
				Else
					A.Decision(k) = StringTable.GetString(199621)
				End If
				A.BetaLCL(k) = A.Beta(k) - A.TCrit * A.SeBeta(k)
				A.BetaUCL(k) = A.Beta(k) + A.TCrit * A.SeBeta(k)
			Else
				' A coefficient with no positive standard error gets the missing marker in every
				' test field, and its Decision keeps its prior value.
				A.BetaLCL(k) = -1.7E+308
				A.BetaUCL(k) = -1.7E+308
				A.TValue(k) = -1.7E+308
				A.TProb(k) = -1.7E+308
				A.Power(k) = -1.7E+308
			End If
		Next k
		
		' Without an intercept, the intercept's standard and standardized values are reported as
		' missing.
		If A.NoInt = 1 Then
			A.StdBeta(0) = -1.7E+308
			A.SeBeta(0) = -1.7E+308
		End If
		
		' The F ratio uses 1 and df degrees of freedom. A zero MSE yields a ratio of 0, whose
		' probability is still computed.
		If A.MSE > 0 Then
			A.FRatio = A.SSR / A.MSE
			A.FProb = 1 - NormalDistribution.FTstProb(A.FRatio, 1, A.df)
		Else
			A.FRatio = 0
			A.FProb = 1 - NormalDistribution.FTstProb(A.FRatio, 1, A.df)
		End If
		
	End Sub
	
      Public Sub ReadCaseValues(ByRef Row1 As Int32, ByRef Col1 As Int32, ByRef Col() As DataTypes.ValueType, ByRef Nonmissing() As Object, ByRef Iv As Int32, ByRef Dv As Int32, ByRef Wv As Int32, ByRef Fv As Int32, ByRef X As Double, ByRef Y As Double, ByRef W As Double, ByRef F As Double, ByRef B As Double())
         ' Purpose: This routine fills values from the data into temporary
         ' storage. Negative weight (W) and frequency (F) values are set to
         ' zero and the weight is truncated to a whole number.
         Dim Row2 As Int32
         ' ReadRecord fills Nonmissing for the row. Iv, Dv, Wv and Fv are positions within it, and
         ' a Wv or Fv of 0 or less means no weight or frequency column.
         Call CellWriter.ReadRecord(Row1, Col1, Col, Nonmissing, Row2)
         X = CDbl(Nonmissing(Iv))
         Y = CDbl(Nonmissing(Dv))
         ' Store the X and Y values in B.
         B(1) = X
         B(2) = Y
         If Wv > 0 Then
            W = CDbl(Nonmissing(Wv))
            If W < 0 Then
               W = 0
            End If
            W = Int(W)
         Else
            W = 1
         End If
         If Fv > 0 Then
            F = CDbl(Nonmissing(Fv))
            If F < 0 Then
               F = 0
            End If
         Else
            F = 1
         End If
         ' Each zero forces the other to zero, so a case drops out through both weight and
         ' frequency. Example: W=0.7 truncates to 0, which sets F to 0.
         If F = 0 Then
            W = 0
         End If
         If W = 0 Then
            F = 0
         End If
      End Sub
      Public Sub ComputeSpearmanCorrelation(ByRef N As Int32, ByRef UseWeights As Int32, ByRef X() As Double, ByRef Y() As Double, ByRef W() As Double, ByRef Rho As Double)
         ' Purpose: This routine computes the (weighted) Spearman rank
         ' correlation between X and Y. Tied values get their average rank.
         Dim SumWX, SumWY As Double
         Dim SortedY() As Int32
         Dim XOrder(N) As Int32
         Dim YOrder(N) As Int32
         ReDim SortedY(N)
         Dim I, K As Int32
         Dim MeanRankX, MeanRankY As Double
         Dim XCount As Double
         Dim YCount As Double
         Dim XRank(N) As Double
         Dim YRank(N) As Double
         ' The order arrays let the loop below visit X and Y by value, so equal values must sit
         ' next to each other.
         Call ArraySorter.RankIndices(N, X, XOrder)
         Call ArraySorter.RankIndices(N, Y, YOrder)
         Dim XRankSum, YRankSum, SXX, SXY, SYY, XTieCount, YTieCount, Wt, WX, WY, DX, LastX As Double
         Dim XStart, XEnd As Int32
         Dim DY, LastY As Double
         Dim YStart, YEnd As Int32
         Call ArraySorter.SortIndices(0, N, YOrder, SortedY)
         Call ProgressReporter.DoEvents()
         LastX = -1.7E+308
         LastY = -1.7E+308
         ' XEnd=-1 makes the first flush loop run zero times. The sentinel LastX makes the first
         ' value always start a new group.
         XEnd = -1
         YEnd = -1
         XStart = 1
         YStart = 1
         MeanRankX = 0
         MeanRankY = 0
         SumWX = 0
         SumWY = 0
         XRankSum = 0
         XTieCount = 0
         YRankSum = 0
         YTieCount = 0
         For I = 1 To N
            ' Ranks of X
            If LastX = X(XOrder(I)) Then
               XEnd = I
               XRankSum = XRankSum + XCount + 1
               XTieCount += 1
               XCount += 1
            Else
               ' This flushes the finished tie group, giving each member the average rank and
               ' adding it to the weighted mean.
               For K = XStart To XEnd
                  XRank(XOrder(K)) = XRankSum / XTieCount
                  If UseWeights = 0 Then
                     WX = 1
                  Else
                     WX = W(XOrder(K))
                  End If
                  MeanRankX += WX * XRank(XOrder(K))
                  SumWX += WX
               Next K
               XStart = I
               XEnd = I
               XRankSum = XCount + 1
               XTieCount = 1
               XCount += 1
               LastX = X(XOrder(I))
            End If
            ' The last group has no later value to trigger a flush, so it is flushed here.
            If I = N Then
               For K = XStart To XEnd
                  XRank(XOrder(K)) = XRankSum / XTieCount
                  If UseWeights = 0 Then
                     WX = 1
                  Else
                     WX = W(XOrder(K))
                  End If
                  MeanRankX += WX * XRank(XOrder(K))
                  SumWX += WX
               Next K
            End If
            ' Ranks of Y
            If LastY = Y(YOrder(I)) Then
               YEnd = I
               YRankSum = YRankSum + 1 + YCount
               YTieCount += 1
               YCount += 1
            Else
               For K = YStart To YEnd
                  YRank(YOrder(K)) = YRankSum / YTieCount
                  If UseWeights = 0 Then
                     WY = 1
                  Else
                     WY = W(YOrder(K))
                  End If
                  MeanRankY += WY * YRank(YOrder(K))
                  SumWY += WY
               Next K
               YStart = I
               YEnd = I
               YRankSum = YCount + 1
               YTieCount = 1
               YCount += 1
               LastY = Y(YOrder(I))
            End If
            If I = N Then
               For K = YStart To YEnd
                  YRank(YOrder(K)) = YRankSum / YTieCount
                  If UseWeights = 0 Then
                     WY = 1
                  Else
                     WY = W(YOrder(K))
                  End If
                  MeanRankY += WY * YRank(YOrder(K))
                  SumWY += WY
               Next K
            End If
         Next I
         If SumWX > 0 Then
            MeanRankX /= SumWX
         End If
         If SumWY > 0 Then
            MeanRankY /= SumWY
         End If
         ' Correlation of the ranks
         SXX = 0
         SYY = 0
         SXY = 0
         ' Ranks are stored at the original case index, so W(I) pairs each case with its own
         ' weight.
         For I = 1 To N
            If UseWeights = 0 Then
               Wt = 1
            Else
               Wt = W(I)
            End If
            DX = XRank(I) - MeanRankX
            DY = YRank(I) - MeanRankY
            SXX += DX * DX * Wt
            SYY += DY * DY * Wt
            SXY += DX * DY * Wt
         Next I
         ' When either variable has no rank spread, for example all X equal, the product is near
         ' zero and Rho is set to 0 rather than divided.
         If Math.Abs(SYY * SXX) >= 0.000001 Then
            Rho = SXY / Math.Sqrt(SXX * SYY)
         Else
            Rho = 0
         End If
      End Sub
      Public Sub InitializeSettings(ByRef LinRegA As Regression.LinRegType, ByRef Records() As ReportTypes.CellRecord, ByRef Word() As String)
         LinRegA.S.NumSV = 24
         LinRegA.S.IDstr = StringTable.GetString(1088262)
         LinRegA.S.RtOffset = 24
         LinRegA.S.FirstCol = 129
         LinRegA.S.DesCol = 130
         ReDim LinRegA.S.NCols(LinRegA.S.NumSV)

         Dim I As Integer
         For I = 1 To LinRegA.S.NumSV

            Select Case I
               Case 18
                  ' Slot 18 is the only one whose column count depends on NoInt: two columns with
                  ' an intercept and one without.
                  If LinRegA.NoInt = 0 Then
                     LinRegA.S.NCols(I) = 2
                  Else
                     LinRegA.S.NCols(I) = 1
                  End If
               Case Else
                  LinRegA.S.NCols(I) = 1
            End Select
         Next I

         Call ColumnWriter.DefineColumns(LinRegA.S, Word, Records)
         ' Any DefineColumns error moves into FormError, and S.ErrStr is cleared so it starts
         ' empty for later use.
         If Len(LinRegA.S.ErrStr) > 0 Then
            LinRegA.FormError = LinRegA.S.ErrStr
            LinRegA.S.ErrStr = ""
         End If
      End Sub
End Module
End Namespace
