' Fits and reports life-data distributions for a probability-plot analysis. PrepareDataRows reads
' and checks the filtered rows into Weibullrows, assigns each row to a sorted group, and fills
' each group's counts and time ranges. EstimateThreshold then either fits the plot line once
' through EstimateRegressionParms or searches for a threshold, scoring each candidate with
' ComputeThresholdCorrelation, which itself refits the line. The remaining routines turn fitted
' parameters into moments, names, labels, title words and confidence limits, including a
' kernel-smoothed hazard curve. Shared state lives in the AnalysisData record: IGroup picks the
' group every routine works on, and the value -1.7E+308 marks empty ranges and results that could
' not be computed.
Imports System.Math

Namespace Reporting
Module WeibullCalculations

   ''' <summary>
   ''' Evaluates the fitted density at pIndex less the MLE threshold and returns it in Dx. It
   ''' brackets Dx with Yl and Yu by the delta method, combining numerical derivatives of the
   ''' density with respect to each parameter with the MLE covariance Vc1 to get a standard error.
   ''' All work uses the group at Wgrp.IGroup, and Alpha is the multiplier on that standard error.
   ''' </summary>
   Public Sub ComputeThresholdLikelihoodBounds(ByRef pIndex As Double, ByRef Alpha As Double, ByRef Wgrp As PoissonModels.AnalysisData, ByRef Yl As Double, ByRef Dx As Double, ByRef Yu As Double)

      ' Purpose: For variance estimate, get partials based on estimates

      Dim LOW_LEVEL_IDX As Integer = Wgrp.IGroup
      Dim delta, yp, ym1 As Double
      Dim I, J As Integer
      ' StepFactor sets the relative size of the finite-difference step used below.
      Dim StepFactor As Double = Wgrp.DeriveStepFactor
      Dim Error2, YM As Double
      Dim pnew(), ptemp(), DeriveStep() As Double

      With Wgrp.Groups(LOW_LEVEL_IDX)
         ReDim DeriveStep(.wMLE.M)

         ' Calc y variate
         YM = pIndex - .wMLE.Threshold.Value

         ' Both arrays run from 1 to M. ptemp is the perturbed copy handed to the density, while
         ' pnew keeps the fitted values.
         ReDim pnew(.wMLE.M)
         ReDim ptemp(.wMLE.M)

         'P(1) is the shape, p(2) is the scale
         pnew(1) = .wMLE.Shape.Value
         pnew(2) = .wMLE.Scale.Value

         For I = 1 To .wMLE.M
            ptemp(I) = pnew(I)
         Next

         'Calculate for use in variance
         Dx = WeibullFunctions.DistributionDensity(YM, Wgrp.Dist, pnew)

         'Calc numerical partial derivatives dG/dpI
         ' I starts with 1
         For I = 1 To .wMLE.M
            ' The step scales with the parameter's size and stays above zero even for a zero
            ' parameter. With StepFactor 0.001 and a shape of 2, delta is 0.001 * 2.001 =
            ' 0.002001.
            delta = StepFactor * (System.Math.Abs(pnew(I)) + StepFactor)
            ptemp(I) = pnew(I) + delta

            'Reset delta to fix round-off error.
            delta = ptemp(I) - pnew(I)
            ' Central difference: the density is taken half a step either side, so the quotient
            ' below is the slope across one full step.
            ptemp(I) = pnew(I) + delta / 2
            yp = WeibullFunctions.DistributionDensity(YM, Wgrp.Dist, ptemp)

            ptemp(I) = pnew(I) - delta / 2
            ym1 = WeibullFunctions.DistributionDensity(YM, Wgrp.Dist, ptemp)
            ' A step that vanished in floating point leaves this derivative at zero, its ReDim
            ' value, instead of dividing by zero.
            If delta <> 0 Then
               DeriveStep(I) = (yp - ym1) / delta
            End If
            ' Restore the parameter so that each pass perturbs only one parameter.
            ptemp(I) = pnew(I)
         Next I

         'Error2 = Variance from the var-cov matrix
         Error2 = 0
         For I = 1 To .wMLE.M
            For J = 1 To .wMLE.M
               ' Delta-method variance g' V g, summed over every ordered pair (I, J), so each
               ' off-diagonal covariance enters twice.
               Error2 = Error2 + DeriveStep(I) * DeriveStep(J) * .wMLE.Vc1(I, J)
            Next J
         Next I
      End With
      ' Abs keeps the square root defined if round-off leaves the sum slightly negative. Error2 is
      ' now a standard error.
      Error2 = System.Math.Sqrt(System.Math.Abs(Error2))

      ' The interval is built on the log of the density: Error2 / Dx approximates the standard
      ' error of ln Dx, so the bounds are Dx times exp of plus or minus Alpha times that. With Dx
      ' 0.02, standard error 0.004 and Alpha 1.96, delta is 0.392, Yu is about 0.0296 and Yl about
      ' 0.0135.
      If Dx <> 0 Then
         delta = Alpha * Error2 / Dx
         ' The 300 cap keeps Exp from overflowing; past it the bound gets the -1.7E+308 marker.
         If delta < 300 Then

            'YU is the upper.
            Yu = Dx * System.Math.Exp(delta)
         Else
            Yu = -1.7E+308
         End If

         ' This side reaches the cap only when delta is -300 or below, which needs a negative Dx
         ' or Alpha.
         If -delta < 300 Then

            'YL is the lower.
            Yl = Dx * System.Math.Exp(-delta)
         Else
            Yl = -1.7E+308
         End If
      Else
         ' A zero density leaves no scale for the interval, so both bounds get the marker.
         Yl = -1.7E+308

         Yu = -1.7E+308
      End If

   End Sub

   ''' <summary>
   ''' Places the caller's Word1 and Word2 and the record's Word1 and Word2 into Params slots 1 to
   ''' 4, in an order picked by N. N 0 puts Word1 before the record's words, 1 puts it after them, 2
   ''' puts the record's words first and then Word1 and Word2, and 3 puts Word1 and Word2 first.
   ''' When DistTitleRec.N is 1 the record's Word1 is left out: in cases 0 and 1 slot 2 is emptied,
   ''' and in case 3 the words start at slot 2. Case 2 ignores DistTitleRec.N. Slots a branch does
   ''' not assign keep the caller's values, and N outside 0 to 3 changes nothing.
   ''' </summary>
   Public Sub SetTitleWords(ByRef N As Integer, ByRef Word1 As String, ByRef Word2 As String, ByRef DistTitleRec As ChartTypes.DistTitleType, ByRef Params() As String)

      ' Purpose: Build Title and Parameters for probability plots

      Select Case N
         Case 0
            If DistTitleRec.N = 1 Then
               Params(2) = ""

               Params(3) = Word1

               Params(4) = DistTitleRec.Word2
            Else
               Params(2) = Word1

               Params(3) = DistTitleRec.Word1

               Params(4) = DistTitleRec.Word2
            End If
         Case 1
            If DistTitleRec.N = 1 Then
               Params(2) = ""

               Params(3) = DistTitleRec.Word2

               Params(4) = Word1
            Else
               Params(2) = DistTitleRec.Word1

               Params(3) = DistTitleRec.Word2

               Params(4) = Word1
            End If
         Case 2

            Params(1) = DistTitleRec.Word1

            Params(2) = DistTitleRec.Word2

            Params(3) = Word1

            Params(4) = Word2
         ' Word2 is placed only here and in case 2.
         Case 3
            If DistTitleRec.N = 1 Then
               Params(2) = Word1

               Params(3) = Word2

               Params(4) = DistTitleRec.Word2
            Else
               Params(1) = Word1

               Params(2) = Word2

               Params(3) = DistTitleRec.Word1

               Params(4) = DistTitleRec.Word2
            End If
      End Select

   End Sub

   ''' <summary>
   ''' Cumulative hazard -ln(1 - F) at P_x, with its bounds, from the line y1 + M * reduced variate
   ''' with covariance V. N picks the time transform: 1 natural log, 2 CommonLog, otherwise
   ''' unchanged. Maxi keeps the running largest m1 across calls, so the caller sets its starting
   ''' value.
   ''' </summary>
   Public Sub ComputeConfidenceLimits(ByRef P_x As Double, ByRef N As Integer, ByRef ICensorType As Integer, ByRef Lineparm As Integer, ByRef y1 As Double, ByRef M As Double, ByRef V As Double(,), ByRef Z As Double, ByRef YL As Double, ByRef m1 As Double, ByRef YU As Double, ByRef Maxi As Double)

      ' Display P_xx% CM-Haz of failure at times of successive failures.

      If P_x > 0 Then
         Dim X, yp, SE As Double
         Select Case N
            Case 1

               X = System.Math.Log(P_x)
            Case 2

               X = MathHelper.CommonLog(P_x)
            Case Else

               X = P_x
         End Select

         ' A non-positive slope leaves no usable line, so the else branch returns zeros and leaves
         ' Maxi untouched.
         If M > 0 Then

            ' Calc reduced variate and std error
            yp = (X - y1) / M

            ' Standard error of the reduced variate by the delta method on (X - y1) / M: V(1,1) +
            ' yp² V(2,2) + 2 yp V(1,2), square-rooted and divided by M. For example, P_x 100 with
            ' N 1 gives X = ln 100 ≈ 4.605, and with y1 4 and M 0.5, yp is about 1.21.
            SE = System.Math.Sqrt(System.Math.Abs(V(1, 1) + yp * yp * V(2, 2) + 2 * yp * V(1, 2))) / M

            ' ICensorType picks the standardized CDF: codes 4, 5 and 8 use the extreme-value CDF,
            ' 1 to 3 the normal and 6 and 7 the logistic. Any other code leaves m1, YL and YU as
            ' passed in, and the Maxi test then compares the caller's m1.
            Select Case ICensorType

               Case 4, 5, 8

                  ' A CDF of 0.5, such as the normal CDF at yp 0, gives m1 ≈ 0.693. YL and YU use
                  ' the variate moved Z standard errors down and up, so with Z ≥ 0 the lower value
                  ' comes from the smaller variate.
                  m1 = -MathHelper.SafeLog(1 - NormalDistribution.ExtremeValueCdf(yp))

                  YL = -MathHelper.SafeLog(1 - NormalDistribution.ExtremeValueCdf(yp - Z * SE))

                  YU = -MathHelper.SafeLog(1 - NormalDistribution.ExtremeValueCdf(yp + Z * SE))
               Case 1, 2, 3

                  m1 = -MathHelper.SafeLog(1 - NormalDistribution.NormalCdf(yp))

                  YL = -MathHelper.SafeLog(1 - NormalDistribution.NormalCdf(yp - Z * SE))

                  YU = -MathHelper.SafeLog(1 - NormalDistribution.NormalCdf(yp + Z * SE))
               Case 6, 7

                  m1 = -MathHelper.SafeLog(1 - NormalDistribution.LogisticCdf(yp))

                  YL = -MathHelper.SafeLog(1 - NormalDistribution.LogisticCdf(yp - Z * SE))

                  YU = -MathHelper.SafeLog(1 - NormalDistribution.LogisticCdf(yp + Z * SE))
            End Select
            ' Maxi only grows, so across repeated calls it ends as the largest m1 seen.
            If m1 > Maxi Then
               Maxi = m1
            End If
         Else
            m1 = 0

            YU = 0

            YL = 0
         End If
      Else
         ' A non-positive time cannot be transformed, so all three outputs are zeroed.
         m1 = 0

         YU = 0

         YL = 0
      End If

   End Sub

   ''' <summary>
   ''' Builds the key text describing the threshold of the group at Wgrp.IGroup. ThresholdMethod 0
   ''' gives a fixed string chosen by TimeScale. Any other method joins a prefix string to the
   ''' formatted threshold, using one prefix for a positive value and another for zero or negative.
   ''' In the second case the absolute value is printed, so the prefix carries the sign.
   ''' </summary>
   Public Function BuildThresholdLabel(ByRef Wgrp As PoissonModels.AnalysisData) As String

      ' Purpose: Set up the threshold label for the probability plot keys

      Select Case Wgrp.ThresholdMethod
         Case 0
            Select Case Wgrp.TimeScale
               Case 0
                  BuildThresholdLabel = StringTable.GetString(423290)
               Case 1
                  ' Dist 4 on TimeScale 1 shares the TimeScale 0 text, which matches
                  ' EstimateRegressionParms keeping time linear for Dist 4.
                  If Wgrp.Dist = 4 Then
                     BuildThresholdLabel = StringTable.GetString(423290)
                  Else
                     BuildThresholdLabel = StringTable.GetString(1019605)
                  End If
               Case Else
                  BuildThresholdLabel = StringTable.GetString(1019622)
            End Select
         Case Else
            Select Case Wgrp.TimeScale
               Case 0
                  If Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value > 0 Then
                     BuildThresholdLabel = StringTable.GetString(1019645) & ValueFormatter.FormatValue(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value, Wgrp.Precision)

                  Else
                     BuildThresholdLabel = StringTable.GetString(1019656) & ValueFormatter.FormatValue(Abs(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value), Wgrp.Precision)

                  End If
               Case 1
                  If Wgrp.Dist = 4 Then
                     ' In this branch the prefix follows the sign of Wgrp.FixedThreshold, while
                     ' the number printed is still the group's threshold.
                     If Wgrp.FixedThreshold > 0 Then
                        BuildThresholdLabel = StringTable.GetString(1019645) & ValueFormatter.FormatValue(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value, Wgrp.Precision)

                     Else
                        BuildThresholdLabel = StringTable.GetString(1019656) & ValueFormatter.FormatValue(Abs(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value), Wgrp.Precision)

                     End If
                  Else
                     If Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value > 0 Then
                        ' Other distributions on TimeScale 1 also get a closing string appended
                        ' after the value.
                        BuildThresholdLabel = StringTable.GetString(1019667) & ValueFormatter.FormatValue(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value, Wgrp.Precision) & StringTable.GetString(36888)

                     Else
                        BuildThresholdLabel = StringTable.GetString(1019684) & ValueFormatter.FormatValue(Abs(Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value), Wgrp.Precision) & StringTable.GetString(36888)

                     End If
                  End If
               Case Else
                  ' Both sign branches give the same string here, so TimeScale values other than 0
                  ' and 1 show no number.
                  If Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value > 0 Then
                     BuildThresholdLabel = StringTable.GetString(1019701)
                  Else
                     BuildThresholdLabel = StringTable.GetString(1019701)
                  End If
            End Select
      End Select

   End Function

   ''' <summary>
   ''' Loads every row that FilterEngine allows into Weibullrows, keeping only rows with a positive
   ''' time and a count of at least 1. Each row's censoring is coded as 1 failed, 0 right, 2 left or
   ''' 3 interval, and the distinct values of the grouping variable are collected in GrpPtr. With at
   ''' least three kept rows it then sorts the groups and their labels, sorts the rows by time, and
   ''' rebuilds Wgrp.Groups with one entry per group. Finally it tallies each group's rows, count
   ''' sums and time ranges per censor kind. ErrorMsg stays empty on success, and on failure the
   ''' group arrays are not rebuilt.
   ''' </summary>
   Public Sub PrepareDataRows(ByRef Wgrp As PoissonModels.AnalysisData, ByRef ValName() As String, ByRef Fac() As Factors.FactorType, ByRef Vtype() As DataTypes.ValueType, ByRef VarName() As String, ByRef GrpPtr() As Object, ByRef LineRec As ChartTypes.LinePlotParmsType, ByRef Weibullrows() As PoissonModels.WeibullRowType, ByRef Currow() As Object, ByRef ErrorMsg As String, ByRef frmMain As FENBEFEN.PanelFrm)

      ' Purpose: Read the weibull file
      ErrorMsg = ""

      Dim SCENSOR As Integer
      Dim StCount As Double
      Dim D As String
      Dim ve As Object
      Dim I_GROUP, I, J, K, IROW, Maxgrp, Stat, NOBS, NROWS As Integer
      Dim TIME0, Values2, CVal As Double
      Dim ObsTime, ObsTime0 As Double

      ' Read
      NoteWriter.AppendText(frmMain.RichTextBox_Notes, StringTable.GetString(799803))
      NROWS = CellWriter.GetCount()
      ' The row array is sized for every record and is trimmed to the kept rows after the loop.
      WeibullEstimator.AllocateWeibullRows(NROWS, Weibullrows)

      ' Now store data
      LineRec.NumGroups = 0

      ' GrpPtr starts with room for 10 groups and grows by 10 whenever a new group would overflow
      ' it.
      Maxgrp = 10
      ReDim GrpPtr(Maxgrp)

      Wgrp.Tmax = 0

      NOBS = 0

      For IROW = 1 To NROWS
         ' Report progress every 50 rows
         If (IROW Mod 50) = 0 Then
            NoteWriter.AppendText(frmMain.RichTextBox_Notes, StringTable.GetString(920181) & CStr(IROW))
            ProgressReporter.DoEvents()
         End If

         If FilterEngine.IsRowAllowed(IROW) Then

            CellWriter.ReadRecord(IROW, Wgrp.NumVars, Vtype, Currow, Stat)

            ' From here Stat is the keep-or-drop flag: 0 keeps the row, and any failed check below
            ' sets it to 1.
            Stat = 0

            'Check for T missing. T is always in the first column
            If Not Vtype(1).IsMissing = True Then
               Values2 = CDbl(Currow(Vtype(1).VarNo))
               ' An exact zero time is replaced by ZeroTimeValue before the positivity test, so a
               ' zero time survives only if that setting is positive.
               If Values2 = 0 Then Values2 = Wgrp.ZeroTimeValue

               If Values2 <= 0 Then

                  Stat = 1
               End If
            Else
               Stat = 1
            End If


            If Wgrp.CensorVarNo = 0 Then
               SCENSOR = 1

            Else
               D = Trim(CStr(Currow(Wgrp.CensorVarNo)))

               ' Select Case takes the first match, so a blank cell counts as a failure even when
               ' a censor label is blank, and an unrecognised label also counts as a failure.
               Select Case D
                  Case ""
                     SCENSOR = 1

                  Case Wgrp.FailedLabel
                     SCENSOR = 1

                  Case Wgrp.RightCensorLabel
                     SCENSOR = 0

                  Case Wgrp.LeftCensorLabel
                     SCENSOR = 2

                  Case Wgrp.IntervalCensorLabel
                     SCENSOR = 3

                  Case Else
                     SCENSOR = 1
               End Select
            End If

            ' An interval row needs a start time. Without a Time0 column the row becomes
            ' left-censored, and a start of -1.7E+308 drops the row.
            If SCENSOR = 3 Then
               If Wgrp.Time0VarNo > 0 Then
                  If Currow(Wgrp.Time0VarNo) <> -1.7E+308 Then
                     TIME0 = CDbl(Currow(Wgrp.Time0VarNo))
                     If TIME0 = 0 Then TIME0 = Wgrp.ZeroTimeValue
                     If TIME0 <= 0 Then Stat = 1

                     ' Equal ends make the interval a point, so the row becomes an exact failure.
                     ' Reversed ends are swapped so that Time0 is the lower bound: Time 5 with
                     ' Time0 8 becomes Time0 5 and Time 8.
                     If TIME0 = Values2 Then
                        SCENSOR = 1
                     Else
                        If Values2 < TIME0 Then
                           CVal = Values2

                           Values2 = TIME0

                           TIME0 = CVal

                        End If
                     End If
                  Else
                     Stat = 1
                  End If
               Else
                  SCENSOR = 2
               End If
            End If

            If Wgrp.CountVarNo = 0 Then
               StCount = 1

            Else
               ' A count below 1 drops the row; fractional counts of 1 or more are kept as
               ' weights.
               StCount = CDbl(Currow(Wgrp.CountVarNo))
               If StCount < 1 Then

                  Stat = 1
               End If
            End If

            If Stat = 0 Then

               ' Copy of non-missing variates

               NOBS = NOBS + 1

               With Weibullrows(NOBS)
                  .Row = IROW

                  .Censor = SCENSOR

                  .Count = StCount

                  .Time = Values2
                  .Time0 = TIME0
               End With

               ' Tmax covers the end times of every kept row, across all groups.
               If Wgrp.Tmax < Values2 Then

                  Wgrp.Tmax = Values2
               End If

               If Wgrp.Tmax < TIME0 Then

                  Wgrp.Tmax = TIME0
               End If


               If Wgrp.WeibullGroupIdx > 0 Then

                  ' Check for group change and increment
                  With Weibullrows(NOBS)
                     ' The raw value of the grouping column is stored on the row. Its group number
                     ' is set only after the groups are sorted.
                     .Group = Currow(Vtype(Wgrp.WeibullGroupIdx).VarNo)
                  End With


                  I_GROUP = 0

                  For J = 1 To LineRec.NumGroups
                     ' Linear search using a comparison that follows the factor's data type, so a
                     ' value joins an existing group only when ValuesEqual matches it.
                     If DataTypeComparer.ValuesEqual(Fac(Wgrp.WeibullGroupIdx).Var.DataType, Currow(Vtype(Wgrp.WeibullGroupIdx).VarNo), GrpPtr(J)) Then
                        I_GROUP = -1
                        Exit For
                     End If
                  Next J

                  ' Add group to list
                  If I_GROUP = 0 Then
                     LineRec.NumGroups = LineRec.NumGroups + 1

                     'increase array bounds
                     If LineRec.NumGroups > Maxgrp Then
                        Maxgrp = Maxgrp + 10
                        ' ReDim Preserve keeps the groups already found while adding ten slots.
                        ReDim Preserve GrpPtr(Maxgrp)
                     End If

                     GrpPtr(LineRec.NumGroups) = Weibullrows(NOBS).Group
                  End If
               Else

                  ' Without a grouping variable every row belongs to group 1.
                  Weibullrows(NOBS).Group = 1

                  LineRec.NumGroups = 1

                  GrpPtr(1) = 1
               End If
            End If
         End If

      Next IROW

      ' Set max Row
      Wgrp.Nrows = NOBS

      LineRec.obscount = NOBS

      'Report that we are done reading rows
      ProgressReporter.DoEvents()

      ' Fewer than three usable rows ends the read with an error. Nrows and obscount are already
      ' set, but the row array is not trimmed and no groups are built.
      If NOBS < 3 Then
         ErrorMsg = StringTable.GetString(1019740)
         Exit Sub
      End If
      ' Recompute dimension
      ReDim Preserve Weibullrows(NOBS)

      ' Set the labels up

      If Wgrp.WeibullGroupIdx > 0 Then

         ' Sorting GrpPtr first fixes the group order, so the labels below and the GroupNum values
         ' set later both follow the sorted order.
         ColumnWriter.SortGroups(Fac(Wgrp.WeibullGroupIdx).Var.VarNo, LineRec.NumGroups, GrpPtr)
         ReDim ValName(LineRec.NumGroups)
         For I = 1 To LineRec.NumGroups
            ValName(I) = CellWriter.ComputeLabel(GrpPtr(I), Fac(Wgrp.WeibullGroupIdx), Wgrp.GroupLabelFormat, 0, "", ve)

         Next I
      Else
         ReDim ValName(1)

      End If

      ' Sort group on time
      WeibullEstimators.SortRowsByTime(NOBS, Weibullrows)

      'Number of groups
      Wgrp.Ngroups = LineRec.NumGroups

      ' RowCounter is rebuilt by the tally loop below and ends equal to NOBS.
      Wgrp.RowCounter = 0

      'Report that we are done sorting rows
      ProgressReporter.DoEvents()

      'Resize group information array
      ReDim Wgrp.Groups(Wgrp.Ngroups)

      ' Entry 0 is initialized once, and each real group 1 to Ngroups starts from a Clone of it.
      WeibullEstimator.InitializeWeibullParms(Wgrp.Groups(0).wPP)
      WeibullEstimator.InitializeWeibullParms(Wgrp.Groups(0).wMLE)
      ' Use the initialized group for the remaining array components.
      For K = 1 To Wgrp.Ngroups
         Wgrp.Groups(K) = CType(Wgrp.Groups(0).Clone(), PoissonModels.WeibullGroupType)
      Next K

      ' Set maximum and minimum censor times
      For I = 1 To Wgrp.Ngroups

         With Wgrp.Groups(I)

            ' Maxima start at -1.7E+308 and minima at 1.7E+308, so the first row of each kind
            ' replaces both.
            .TMaxFCensor = -1.7E+308

            .TMinFCensor = 1.7E+308

            .TMaxRCensor = -1.7E+308

            .TMinRCensor = 1.7E+308

            .TMaxICensor = -1.7E+308

            .TMinICensor = 1.7E+308

            .TMaxLCensor = -1.7E+308

            .TMinLCensor = 1.7E+308

         End With
      Next I

      ' Set counts of failed, right censored, etc

      For IROW = 1 To NOBS
         With Weibullrows(IROW)
            ' Groups are looked up by value again because sorting reordered GrpPtr; the index
            ' found becomes the row's group number.
            If Wgrp.WeibullGroupIdx > 0 Then

               ' Find the group of the row
               For I = 1 To Wgrp.Ngroups
                  If DataTypeComparer.ValuesEqual(Fac(Wgrp.WeibullGroupIdx).Var.DataType, .Group, GrpPtr(I)) Then
                     Exit For
                  End If
               Next I
            Else
               I = 1
            End If

            .GroupNum = I

            SCENSOR = .Censor

            StCount = .Count
         End With

         ObsTime = Weibullrows(IROW).Time

         ObsTime0 = Weibullrows(IROW).Time0

         ' Increment row counter
         Wgrp.RowCounter = Wgrp.RowCounter + 1

         With Wgrp.Groups(I)
            'sets tmax and tmin
            If .TMax < ObsTime Then .TMax = ObsTime
            If .TMin > ObsTime Then .TMin = ObsTime

            Select Case SCENSOR
               Case 1
                  ' Failed
                  .NumFailCensorRows = .NumFailCensorRows + 1

                  .SumFailCensorCount = .SumFailCensorCount + StCount

                  ' MaxFailTime rises for failed, left-censored and interval-censored rows but
                  ' never for right-censored ones. ComputeConfidenceBounds uses it to size the
                  ' bandwidth and to end the curve.
                  If Wgrp.MaxFailTime < ObsTime Then Wgrp.MaxFailTime = ObsTime

                  If .TMaxFCensor < ObsTime Then .TMaxFCensor = ObsTime

                  If .TMinFCensor > ObsTime Then .TMinFCensor = ObsTime

               Case 0
                  ' Right-censored
                  .NumRightCensorRows = .NumRightCensorRows + 1

                  .SumRightCensorCount = .SumRightCensorCount + StCount

                  If .TMaxRCensor < ObsTime Then .TMaxRCensor = ObsTime

                  If .TMinRCensor > ObsTime Then .TMinRCensor = ObsTime
               Case 2
                  ' Left-censored
                  .NumLeftCensorRows = .NumLeftCensorRows + 1

                  .SumLeftCensorCount = .SumLeftCensorCount + StCount

                  If .TMaxLCensor < ObsTime Then .TMaxLCensor = ObsTime

                  If .TMinLCensor > ObsTime Then .TMinLCensor = ObsTime
                  If Wgrp.MaxFailTime < ObsTime Then Wgrp.MaxFailTime = ObsTime

               Case 3
                  ' Interval-censored
                  .NumIntCensorRows = .NumIntCensorRows + 1

                  .SumIntCensorCount = .SumIntCensorCount + StCount

                  If .TMaxICensor < ObsTime Then .TMaxICensor = ObsTime

                  If .TMinICensor > ObsTime Then .TMinICensor = ObsTime

                  ' Both ends of an interval widen the interval range and the group's overall TMin
                  ' and TMax.
                  If .TMaxICensor < ObsTime0 Then .TMaxICensor = ObsTime0

                  If .TMinICensor > ObsTime0 Then .TMinICensor = ObsTime0

                  If .TMax < ObsTime0 Then .TMax = ObsTime0

                  If .TMin > ObsTime0 Then .TMin = ObsTime0

                  If Wgrp.MaxFailTime < ObsTime Then
                     Wgrp.MaxFailTime = ObsTime
                  End If
            End Select
         End With

      Next IROW

      For I = 1 To Wgrp.Ngroups

         With Wgrp.Groups(I)
            ' A minimum still at 1.7E+308 means the group had no rows of that kind. It becomes
            ' -1.7E+308 so both ends carry the same marker, which EstimateThreshold checks for.
            If .TMinFCensor = 1.7E+308 Then .TMinFCensor = -1.7E+308

            If .TMinRCensor = 1.7E+308 Then .TMinRCensor = -1.7E+308

            If .TMinICensor = 1.7E+308 Then .TMinICensor = -1.7E+308

            If .TMinLCensor = 1.7E+308 Then .TMinLCensor = -1.7E+308

         End With
      Next I

   End Sub

   ''' <summary>
   ''' Fits the probability-plot line for the group at Wgrp.IGroup by count-weighted least squares
   ''' over rows that are not right-censored. Each such row gets a Y and an X. Y is its time less
   ''' the plot threshold, kept linear or taken as a natural or base-10 log depending on TimeScale.
   ''' X is the distribution quantile of the row's plotting probability, which comes from an
   ''' adjusted mean rank that accounts for right-censored units. The fit stores shape and scale in
   ''' wPP, and their meaning depends on Dist. Rows 1 to the group's N are read in order, and the
   ''' rank and tie logic depends on them being sorted by time.
   ''' </summary>
   Public Sub EstimateRegressionParms(ByRef Wgrp As PoissonModels.AnalysisData, ByRef Weibullrows() As PoissonModels.WeibullRowType)

      ' Purpose: Estimate the probability plot parameters by least squares

      Dim Intercept, SumRemoved As Double
      Dim SkipNext As Integer
      Dim SumFail As Double
      Dim LOW_LEVEL_IDX As Integer = Wgrp.IGroup
      Dim irow As Integer
      Dim Increment, TimeDiff, Prob As Double
      Dim NR As Integer = Wgrp.Groups(LOW_LEVEL_IDX).N
      Dim MeanRank, Slope, Sxx, Sxy, Syy As Double
      Dim SumTotal As Double = Wgrp.Groups(LOW_LEVEL_IDX).SumTotalCount
      Dim SumX, SumX2, SumXY, SumY, SumY2 As Double
      Dim dX, XBar, dY, YBar As Double

      MeanRank = 0
      SumRemoved = 0
      SkipNext = 0
      Wgrp.Groups(LOW_LEVEL_IDX).Nxy = 0
      SumX = 0
      SumY = 0
      SumXY = 0
      SumX2 = 0
      SumY2 = 0

      For irow = 1 To NR
         With Weibullrows(irow)
            If .Censor <> 0 Then
               Wgrp.Groups(LOW_LEVEL_IDX).Nxy = Wgrp.Groups(LOW_LEVEL_IDX).Nxy + 1

               ' Time variate less threshold
               If Wgrp.TimeScale = 0 Or Wgrp.Dist = 4 Then
                  ' Dist 4 always fits on linear time, whatever TimeScale says.
                  .Y = .Time - Wgrp.Groups(LOW_LEVEL_IDX).wPP.Threshold.Value
               Else
                  TimeDiff = .Time - Wgrp.Groups(LOW_LEVEL_IDX).wPP.Threshold.Value
                  If TimeDiff > 0 Then
                     If Wgrp.TimeScale = 1 Then
                        .Y = Log(TimeDiff)
                     Else
                        .Y = MathHelper.CommonLog(TimeDiff)
                     End If
                  Else
                     ' A time at or below the threshold has no logarithm, so -99 is stored in its
                     ' place.
                     .Y = -99
                  End If
               End If

               ' Censored row with the same time follows
               If irow + 1 <= NR AndAlso (.Time = Weibullrows(irow + 1).Time And Weibullrows(irow + 1).Censor = 0) Then
                  ' The tied right-censored row's count is removed before this failure's rank is
                  ' computed. SkipNext stops the loop from adding that count again when it reaches
                  ' that row.
                  SumRemoved = SumRemoved + Weibullrows(irow + 1).Count
                  SkipNext = 1
               End If

               ' Mean order number
               Increment = (SumTotal + 1 - MeanRank) / (1 + SumTotal - SumRemoved)
               ' The increment above is (N + 1 - previous rank) / (N + 1 - units already passed),
               ' with N the group's total count, and a row with count c advances the rank by c
               ' increments. With N 10 and no censoring, the first failure gets rank 1. If one
               ' right-censored unit came first, the increment is 11 / 10 and the rank is 1.1.
               SumFail = SumFail + .Count
               MeanRank = MeanRank + Increment * .Count
               Prob = WeibullEstimators.ComputeRankProbability(Wgrp.RankMethod, MeanRank, SumTotal)

               ' Dist picks the quantile: 5 and 8 use extreme value, 1 to 3 normal, 6 and 7
               ' logistic and 4 exponential. Any other Dist leaves X as it was.
               Select Case Wgrp.Dist
                  Case 5, 8
                     .X = NormalDistribution.ExtremeValueQuantile(Prob)
                  Case 1, 2, 3
                     .X = NormalDistribution.ComputeNormalQuantile(Prob)
                  Case 6, 7
                     .X = NormalDistribution.LogisticQuantile(Prob)
                  Case 4
                     .X = NormalDistribution.ExponentialQuantile(Prob)
               End Select

               SumX = SumX + .X * .Count
               SumY = SumY + .Y * .Count
               SumX2 = SumX2 + .X * .X * .Count
               SumY2 = SumY2 + .Y * .Y * .Count
               SumXY = SumXY + .X * .Y * .Count
               ' The failure's own count now counts as passed for the next rank.
               SumRemoved = SumRemoved + .Count
            ElseIf SkipNext = 0 Then
               ' A right-censored row not already removed with a tied failure is removed here; the
               ' else branch passes over the one that was.
               SumRemoved = SumRemoved + .Count
            Else
               SkipNext = 0
            End If
         End With
      Next irow

      ' Means are weighted by count, and with no failures XBar and YBar stay zero.
      If SumFail > 0 Then
         XBar = SumX / SumFail
         YBar = SumY / SumFail
      End If

      Sxx = 0
      Sxy = 0
      Syy = 0

      For irow = 1 To NR
         With Weibullrows(irow)
            ' The second pass forms centered sums, which lose less precision than subtracting
            ' squared totals.
            If .Censor <> 0 Then
               dX = .X - XBar
               dY = .Y - YBar
               Sxy = Sxy + dX * dY * .Count
               Sxx = Sxx + dX * dX * .Count
               Syy = Syy + dY * dY * .Count
            End If
         End With
      Next irow

      With Wgrp.Groups(LOW_LEVEL_IDX)
         Select Case Wgrp.Dist
            ' RegressionType 0 regresses Y on X; any other value regresses X on Y and inverts the
            ' line. For Dist 8, shape is the reciprocal of the Y-on-X slope and scale is exp of Y
            ' at X = 0. With Sxx 4, Sxy 2, XBar -0.5 and YBar 3, shape is 2, the intercept is 3.25
            ' and scale is about 25.8.
            Case 8
               If Wgrp.RegressionType = 0 Then
                  If Sxy <> 0 Then
                     .wPP.Shape.Value = Sxx / Sxy
                  End If
                  If .wPP.Shape.Value <> 0 Then
                     Intercept = YBar - 1 / .wPP.Shape.Value * XBar
                     .wPP.Scale.Value = Exp(Intercept)
                  End If
               ElseIf Syy > 0 Then
                  .wPP.Shape.Value = Sxy / Syy
                  Intercept = XBar - .wPP.Shape.Value * YBar
                  ' Solving X = Intercept + shape Y for X = 0 gives the line's crossing. A value
                  ' of 300 or more would overflow Exp, so scale falls back to 1.
                  Intercept = -Intercept / .wPP.Shape.Value
                  If Intercept < 300 Then
                     .wPP.Scale.Value = Exp(Intercept)
                  Else
                     .wPP.Scale.Value = 1
                  End If
               End If
            Case 4
               ' Dist 4 fits a line through the origin with shape fixed at 1. Scale is the
               ' no-intercept slope, with 1 as the fallback when the sums are not positive.
               If Wgrp.RegressionType = 0 Then
                  .wPP.Shape.Value = 1
                  If SumX2 > 0 Then
                     .wPP.Scale.Value = SumXY / SumX2
                  Else
                     .wPP.Scale.Value = 1
                  End If
               Else
                  .wPP.Shape.Value = 1
                  If SumXY > 0 Then
                     .wPP.Scale.Value = SumY2 / SumXY
                  Else
                     .wPP.Scale.Value = 1
                  End If
               End If
            ' For these distributions Shape holds the line's intercept, the location, and Scale
            ' holds its slope; ComputeMoments reads them the same way.
            Case 1, 2, 3, 5, 6, 7
               If Wgrp.RegressionType = 0 Then
                  If Sxx > 0 Then
                     Slope = Sxy / Sxx
                     If SumFail > 0 Then
                        .wPP.Scale.Value = Slope
                        .wPP.Shape.Value = YBar - Slope * XBar
                     End If
                  End If
               ElseIf SumFail > 0 AndAlso Syy > 0 Then
                  ' Inverting the X-on-Y fit gives Scale = 1 / slope and Shape = -Scale times that
                  ' fit's intercept, which is the Y value where X is 0.
                  Slope = Sxy / Syy
                  Intercept = XBar - Slope * YBar
                  If Slope <> 0 Then
                     .wPP.Scale.Value = 1 / Slope
                     .wPP.Shape.Value = -.wPP.Scale.Value * Intercept
                  End If
               End If
         End Select
      End With

   End Sub

   ''' <summary>
   ''' Scores a trial threshold by the squared count-weighted correlation of the plot points. It
   ''' writes Threshold into the group's wPP and calls EstimateRegressionParms, which recomputes X
   ''' and Y for every row. It then returns r² = Sxy² / (Sxx Syy) over rows that are not
   ''' right-censored and have a positive count; for Dist 4 it uses the through-origin form SumXY² /
   ''' (SumX2 SumY2). The threshold and fitted line of the last call remain in wPP. For Sxy 3, Sxx 4
   ''' and Syy 2.5 the score is 0.9, and fewer than two points or no spread scores 0.
   ''' </summary>
   Public Function ComputeThresholdCorrelation(ByRef Threshold As Double, ByRef Wgrp As PoissonModels.AnalysisData, ByRef Weibullrows() As PoissonModels.WeibullRowType) As Double

      ' Purpose: Correlation of the probability plot for a trial threshold

      Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value = Threshold
      EstimateRegressionParms(Wgrp, Weibullrows)

      Dim WS() As Double
      Dim irow, NN As Integer
      Dim Nxy As Integer = Wgrp.Groups(Wgrp.IGroup).Nxy
      Dim SumW, SumX, Sxx, Sxy, SumY, Syy, SumX2, SumXY, SumY2 As Double
      ' The arrays are sized by the refit's Nxy, which is never below NN because both count only
      ' rows with a non-zero Censor.
      Dim XS(Nxy) As Double
      Dim dX, XBar As Double
      Dim YS(Nxy) As Double
      Dim dY, YBar As Double

      ReDim WS(Nxy)
      NN = 0
      SumX = 0
      SumY = 0
      SumW = 0
      SumX2 = 0
      SumY2 = 0
      SumXY = 0

      For irow = 1 To Wgrp.Groups(Wgrp.IGroup).N
         With Weibullrows(irow)
            If Not .Censor = 0 And .Count > 0 Then
               NN = NN + 1
               XS(NN) = .X
               YS(NN) = .Y
               WS(NN) = .Count
               SumX = SumX + .X * .Count
               SumY = SumY + .Y * .Count
               SumW = SumW + .Count
               SumXY = SumXY + .X * .Y * .Count
               SumY2 = SumY2 + .Y * .Y * .Count
               SumX2 = SumX2 + .X * .X * .Count
            End If
         End With
      Next irow

      If SumW > 0 And NN > 1 Then
         If Wgrp.Dist = 4 Then
            If SumX2 > 0 And SumY2 > 0 Then
               ComputeThresholdCorrelation = SumXY * SumXY / SumX2 / SumY2
            Else
               ComputeThresholdCorrelation = 0
            End If
         Else
            YBar = SumY / SumW
            XBar = SumX / SumW
            Sxx = 0
            Sxy = 0
            Syy = 0
            For irow = 1 To NN
               dX = XS(irow) - XBar
               dY = YS(irow) - YBar
               Sxx = Sxx + dX * dX * WS(irow)
               Syy = Syy + dY * dY * WS(irow)
               Sxy = Sxy + dX * dY * WS(irow)
            Next irow
            If Sxx > 0 And Syy > 0 Then
               ComputeThresholdCorrelation = Sxy * Sxy / Sxx / Syy
            Else
               ComputeThresholdCorrelation = 0
            End If
         End If
      Else
         ComputeThresholdCorrelation = 0
      End If

   End Function

   ''' <summary>
   ''' When ThresholdMethod is 2, searches for the threshold of the group at Wgrp.IGroup that
   ''' maximizes ComputeThresholdCorrelation. The search is a population method in the style of
   ''' differential evolution, and the best member is stored in both wPP and wMLE. Any other method
   ''' keeps the current threshold and fits the line once. Candidates are kept below the smallest
   ''' failed, interval or left-censored time, since a threshold at or above a failure time would
   ''' push that point to -99 in the fit.
   ''' </summary>
   Public Sub EstimateThreshold(ByRef Wgrp As PoissonModels.AnalysisData, ByRef Weibullrows() As PoissonModels.WeibullRowType, ByRef frmMain As FENBEFEN.PanelFrm)

      ' Purpose: Search for the threshold that maximizes the probability plot correlation

      Dim Best As Integer

      If Wgrp.ThresholdMethod = 2 Then
         Dim Fk As Double
         Dim Iter, IPop, R1, R2 As Integer
         Dim BestFit As Double
         Dim TLimit As Double = 1.7E+308
         Dim Upper, CR, LowLimit, LowStart As Double
         Dim Improved, NPop, NFail As Integer
         Dim TrialFit, HalfRange, Trial, Candidate As Double
         Dim Fit(), Pop() As Double

         With Wgrp.Groups(Wgrp.IGroup)
            ' Threshold must stay below the smallest failure time
            If .TMinFCensor <> -1.7E+308 AndAlso TLimit > .TMinFCensor Then
               TLimit = .TMinFCensor
            End If
            If .TMinICensor <> -1.7E+308 AndAlso TLimit > .TMinICensor Then
               TLimit = .TMinICensor
            End If
            If .TMinLCensor <> -1.7E+308 AndAlso TLimit > .TMinLCensor Then
               TLimit = .TMinLCensor
            End If

            NFail = .NumFailCensorRows + .NumIntCensorRows + .NumLeftCensorRows
            ' Two or fewer non-right-censored rows are too few to search, so the threshold is
            ' reset to 0 and the line refitted.
            If NFail <= 2 Then
               .wPP.Threshold.Value = 0
               .wMLE.Threshold.Value = 0
               EstimateRegressionParms(Wgrp, Weibullrows)
               Exit Sub
            End If
         End With

         ' The ceiling sits just under the smallest failure time, for example 99.999 for a limit
         ' of 100.
         Upper = TLimit * 0.99999
         LowStart = Wgrp.ThresholdLowerLimit
         LowLimit = Wgrp.ThresholdLowerLimit
         ' A lower limit above the ceiling is ignored and 0 is used instead.
         If LowStart > Upper Then
            LowStart = 0
         End If
         If LowLimit > Upper Then
            LowLimit = 0
         End If

         NPop = Wgrp.PopulationSize
         HalfRange = (Upper - LowStart) / 2
         ReDim Pop(NPop)
         ReDim Fit(NPop)
         BestFit = -1.7E+308
         Fk = Wgrp.MutationFactor
         CR = Wgrp.CrossoverRate

         ' Initial population
         For IPop = 1 To NPop
            ' For a draw r in [0, 1) this spans LowStart up to Upper. With LowStart 0, Upper
            ' 99.999 and r = 0.25, the member is about 25.
            Pop(IPop) = (Upper + LowStart) / 2 + (2 * RandomSource.NextRandom() - 1) * HalfRange
            ' A member pushed out of range is redrawn as TLimit times a fresh draw.
            If Pop(IPop) >= TLimit Then
               Pop(IPop) = TLimit * RandomSource.NextRandom()
            End If
            If Pop(IPop) <= LowLimit Then
               Pop(IPop) = TLimit * RandomSource.NextRandom()
            End If
            Fit(IPop) = ComputeThresholdCorrelation(Pop(IPop), Wgrp, Weibullrows)
            If Fit(IPop) > BestFit Then
               BestFit = Fit(IPop)
               Best = IPop
            End If
         Next IPop

         ' Best stays 0 only if no fit beat -1.7E+308; member 1 is then used so that Pop(Best) is
         ' a valid index.
         If Best = 0 Then
            Best = 1
         End If

         For Iter = 1 To Wgrp.MaxIterations
            ' DeIters records how many passes ran, including the last one when the search stops
            ' early.
            Wgrp.Groups(Wgrp.IGroup).wPP.DeIters = Iter
            If Iter Mod 5 = 0 Then
               NoteWriter.AppendText(frmMain.RichTextBox_Notes, StringTable.GetString(1019910) & CStr(Iter))
               ProgressReporter.DoEvents()
            End If

            Improved = 0
            For IPop = 1 To NPop
               ' CInt rounds to nearest, so R1 can come out as NPop + 1 and is clamped. With NPop
               ' 10 and a draw of 0.96, 9.6 rounds to 10, plus 1 gives 11, which is clamped to 10.
               R1 = CInt(CSng(RandomSource.NextRandom() * NPop)) + 1
               If R1 > NPop Then
                  R1 = NPop
               End If
               R2 = CInt(CSng(RandomSource.NextRandom() * NPop)) + 1
               If R2 > NPop Then
                  R2 = NPop
               End If

               ' Each trial moves the member a fraction Fk toward the current best. When the draw
               ' exceeds CR, which happens with probability 1 - CR, it also adds Fk times the
               ' difference of two random members. With Fk 0.5, a member at 20 and the best at 30,
               ' the blend gives 25.
               Trial = Pop(IPop) * (1 - Fk) + Pop(Best) * Fk
               If RandomSource.NextRandom() > CR Then
                  Trial = Trial + Fk * (Pop(R1) - Pop(R2))
               End If
               If Trial >= TLimit Then
                  Trial = TLimit * RandomSource.NextRandom()
               End If
               If Trial <= LowLimit Then
                  Trial = TLimit * RandomSource.NextRandom()
               End If

               Candidate = Trial
               ' Each evaluation rewrites the threshold and line in wPP, which is why the best
               ' threshold is written back explicitly after the loop.
               TrialFit = ComputeThresholdCorrelation(Candidate, Wgrp, Weibullrows)
               ' Greedy replacement: a member changes only when its trial scores strictly higher.
               ' Best is updated at once, so later members in the same pass already blend toward
               ' it.
               If TrialFit > Fit(IPop) Then
                  Improved = Improved + 1
                  Pop(IPop) = Candidate
                  Fit(IPop) = TrialFit
                  If TrialFit > BestFit Then
                     BestFit = TrialFit
                     Best = IPop
                  End If
               End If
            Next IPop

            ' A full pass with no improvement ends the search before MaxIterations.
            If Improved = 0 Then
               Exit For
            End If
         Next Iter

         Wgrp.Groups(Wgrp.IGroup).wPP.Threshold.Value = Pop(Best)
         Wgrp.Groups(Wgrp.IGroup).wMLE.Threshold.Value = Pop(Best)
      Else
         EstimateRegressionParms(Wgrp, Weibullrows)
      End If

   End Sub

   ''' <summary>
   ''' Fills Mean, Variance, Mode and median of WParm from its Shape, Scale and Threshold, with
   ''' ICTYPE choosing the formulas and Threshold shifting the location. Codes outside the listed
   ''' cases, and cases 4 and 8 with a non-positive shape, leave the four fields unchanged.
   ''' </summary>
   Public Sub ComputeMoments(ByRef ICTYPE As Integer, ByRef WParm As PoissonModels.WeibullParmsType)

      ' Purpose: Compute the mean, variance, mode and median

      Const Pi As Double = 3.14159265358979

      Dim S2z As Double
      Dim XMAX As Double
      Dim S2 As Double
      Dim SCALE As Double

      ' Save original values
      Dim SHAPE As Double = WParm.Shape.Value

      SCALE = WParm.Scale.Value

      Dim Locate As Double = WParm.Threshold.Value

      Select Case ICTYPE
         Case 4, 8
            ' Weibull
            If SHAPE > 0 Then
               ' The Weibull mean uses Gamma(1 + 1/shape) through Exp(LogGamma). With shape 2,
               ' scale 10 and no threshold: mean 10 × 0.8862 = 8.862, variance 100 × (1 - 0.7854)
               ' = 21.46, mode 10 × 0.5^0.5 = 7.071 and median 10 × 0.6931^0.5 = 8.326.
               Dim Z0 As Double = 1 + 1 / SHAPE
               XMAX = Exp(MathHelper.LogGamma(Z0))

               WParm.Mean = Locate + SCALE * XMAX
               Z0 = 1 + 2 / SHAPE

               S2 = MathHelper.LogGamma(Z0)
               WParm.Variance = SCALE * SCALE * (Exp(S2) - XMAX * XMAX)
               ' For shape 1 or less the density is highest at the threshold, so the mode is the
               ' threshold.
               If SHAPE > 1 Then

                  WParm.Mode = SCALE * ((SHAPE - 1) / SHAPE) ^ (1 / SHAPE) + Locate

               Else
                  WParm.Mode = Locate
               End If
               WParm.median = Locate + SCALE * Log(2) ^ (1 / SHAPE)
            End If

         Case 1
            ' Base-10 lognormal form, with Shape and Scale as the mean and deviation of log10
            ' time. 2.30258509299405 is ln 10, which turns the natural-log formulas into powers of
            ' 10. With Shape 2 and Scale 0, mean, median and mode all equal the threshold plus
            ' 100, and the variance is 0.
            WParm.Mean = Locate + 10 ^ (SHAPE + SCALE * SCALE * 2.30258509299405 / 2)

            WParm.median = Locate + 10 ^ SHAPE
            WParm.Mode = Locate + 10 ^ (SHAPE - 2.30258509299405 * SCALE * SCALE)
            WParm.Variance = (WParm.Mean - Locate) * (WParm.Mean - Locate) * (10 ^ (2.30258509299405 * SCALE * SCALE) - 1)

         Case 2
            ' The same measures for the natural-log form. The variance leaves out the threshold
            ' because a shift does not change spread.
            WParm.Mean = Locate + Exp(SHAPE + SCALE * SCALE / 2)
            WParm.median = Locate + Exp(SHAPE)
            WParm.Mode = Locate + Exp(SHAPE - SCALE * SCALE)
            WParm.Variance = Exp(2 * SHAPE + SCALE * SCALE) * (Exp(SCALE * SCALE) - 1)
         Case 3
            ' Symmetric case: Shape is the center and Scale the standard deviation.
            WParm.Mean = Locate + SHAPE
            WParm.median = Locate + SHAPE
            WParm.Mode = Locate + SHAPE
            WParm.Variance = SCALE * SCALE
         Case 5
            ' 0.577215664901533 is Euler's constant and 1.644934066848223 is π²/6. Together they
            ' give the Gumbel mean, variance and median, with Shape as the mode and Scale as the
            ' spread.
            WParm.Mean = Locate + SHAPE + SCALE * 0.577215664901533
            WParm.Variance = 1.644934066848223 * SCALE * SCALE
            WParm.Mode = Locate + SHAPE
            WParm.median = Locate + SHAPE - SCALE * Log(Log(2))

         Case 7
            WParm.Mean = Locate + SHAPE
            ' 3.289868133696446 is π²/3, the logistic variance factor. The distribution is
            ' symmetric, so mean, mode and median coincide.
            WParm.Variance = 3.289868133696446 * SCALE * SCALE
            WParm.Mode = Locate + SHAPE
            WParm.median = Locate + SHAPE
         Case 6
            Dim Z As Double
            If SCALE > 0 Then

               ' S2z, which is 1/Scale, acts as the log-logistic shape, and exp(-Z / S2z) =
               ' exp(Shape) acts as its scale. With Shape ln 10 and Scale 0.25 (S2z 4): median 10,
               ' mode 10 × (3/5)^0.25 ≈ 8.80 and mean 10 × (π/4) / sin(π/4) ≈ 11.11.
               S2z = 1 / SCALE
               Z = -SHAPE / SCALE
               If S2z < 1 Then
                  WParm.Mode = Locate
               Else
                  WParm.Mode = (S2z - 1) / (S2z + 1)
                  ' -Z equals Shape / Scale. At 300 or more Exp would overflow, so the marker is
                  ' stored instead.
                  If -Z < 300 Then

                     WParm.Mode = Locate + (WParm.Mode * Exp(-Z)) ^ (1 / S2z)
                  Else

                     WParm.Mode = -1.7E+308
                  End If
               End If
               WParm.Mean = Locate + Exp(-Z / S2z) * Pi / S2z / Sin(Pi / S2z)

               WParm.Variance = Exp(-2 * Z / S2z) * 2 * Pi / S2z / Sin(Pi * 2 / S2z)
               ' The second moment less the squared mean gives the variance.
               WParm.Variance = WParm.Variance - (WParm.Mean - Locate) ^ 2
               If -Z < 300 Then

                  WParm.median = Locate + Exp(-Z) ^ (1 / S2z)
               Else

                  WParm.median = -1.7E+308
               End If
            Else

               ' no negative variates
               WParm.Mean = -1.7E+308

               WParm.Variance = -1.7E+308

               WParm.Mode = -1.7E+308

               WParm.median = -1.7E+308

            End If
      End Select

   End Sub

   ''' <summary>
   ''' Maps distribution codes 1 to 8 to their names from the string table; any other code gives an
   ''' empty string.
   ''' </summary>
   Public Function GetDistributionName(ByRef Itype As Integer) As String

      ' Purpose: Assign Weibull distribution names
      Select Case Itype
         Case 1
            GetDistributionName = StringTable.GetString(627812)

         Case 2
            GetDistributionName = StringTable.GetString(627835)

         Case 3
            GetDistributionName = StringTable.GetString(202358)

         Case 4
            GetDistributionName = StringTable.GetString(570712)

         Case 5
            GetDistributionName = StringTable.GetString(627745)

         Case 6
            GetDistributionName = StringTable.GetString(627789)

         Case 7
            GetDistributionName = StringTable.GetString(627772)

         Case 8
            GetDistributionName = StringTable.GetString(363273)

         Case Else
            GetDistributionName = ""

      End Select

   End Function

   ''' <summary>
   ''' Transforms P_x as ComputeConfidenceLimits does, then measures how far Prob lies from the
   ''' fitted CDF. M0 is that distance at the reduced variate, and YL and YU are the distances at
   ''' that variate moved Z standard errors down and up. All three are absolute differences of
   ''' probabilities, so they lie between 0 and 1 when Prob does. A non-positive P_x or slope gives
   ''' 1 for each, the largest such gap. For example, with the normal CDF, Prob 0.5 and a reduced
   ''' variate of 0 make M0 zero.
   ''' </summary>
   Public Sub ComputeBoundsOnY(ByRef Prob As Double, ByRef P_x As Double, ByRef N As Integer, ByRef ICensorType As Integer, ByRef Lineparm As Integer, ByRef y1 As Double, ByRef M As Double, ByRef V As Double(,), ByRef Z As Double, ByRef YL As Double, ByRef M0 As Double, ByRef YU As Double)

      ' Purpose: Find the distance of the confidence limits from a given fraction failed

      If P_x > 0 Then
         Dim Xi2, M1, M2 As Double
         Select Case N
            Case 1
               Xi2 = System.Math.Log(P_x)
            Case 2
               Xi2 = MathHelper.CommonLog(P_x)
            Case Else

               Xi2 = P_x
         End Select
         If M > 0 Then
            ' Calc reduced variate and std error
            M1 = (Xi2 - y1) / M

            ' The same delta-method standard error as in ComputeConfidenceLimits, in units of the
            ' reduced variate.
            M2 = Sqrt(Abs(V(1, 1) + M1 * M1 * V(2, 2) + 2 * M1 * V(1, 2))) / M
            Select Case ICensorType
               Case 4, 5, 8

                  M0 = Abs(Prob - NormalDistribution.ExtremeValueCdf(M1))

                  YL = Abs(Prob - NormalDistribution.ExtremeValueCdf(M1 - Z * M2))

                  YU = Abs(Prob - NormalDistribution.ExtremeValueCdf(M1 + Z * M2))
               Case 1, 2, 3
                  M0 = Abs(Prob - NormalDistribution.NormalCdf(M1))

                  YL = Abs(Prob - NormalDistribution.NormalCdf(M1 - Z * M2))

                  YU = Abs(Prob - NormalDistribution.NormalCdf(M1 + Z * M2))
               Case 6, 7

                  M0 = Abs(Prob - NormalDistribution.LogisticCdf(M1))

                  YL = Abs(Prob - NormalDistribution.LogisticCdf(M1 - Z * M2))

                  YU = Abs(Prob - NormalDistribution.LogisticCdf(M1 + Z * M2))
            End Select
         Else
            M0 = 1
            YU = 1
            YL = 1
         End If
      Else
         M0 = 1
         YU = 1
         YL = 1
      End If
   End Sub

   ''' <summary>
   ''' Smooths the cumulative hazard stored on each failure row into a hazard-rate curve for the
   ''' group at Wgrp.IGroup, evaluated at the times in row 0 of XHaz. The estimate, its standard
   ''' error and log-based lower and upper limits go into the IGroup row of XHaz, SEHAZ, L3 and U3.
   ''' Each failure adds its jump in Hazard(4).Value weighted by EvaluateKernel / h, and its
   ''' variance jump weighted by the square of that. Points past MaxFailTime, or with no positive
   ''' sum, get the -1.7E+308 marker. With one or no usable failure nothing is written.
   ''' </summary>
   Public Sub ComputeConfidenceBounds(ByRef NPoints As Integer, ByRef XHaz As Double(,), ByRef L3 As Double(,), ByRef U3 As Double(,), ByRef SEHAZ As Double(,), ByRef Weibullrows() As PoissonModels.WeibullRowType, ByRef Wgrp As PoissonModels.AnalysisData)

      ' Purpose: Kernel-smoothed hazard and its confidence interval

      Dim h As Double
      Dim Wt() As Double
      Dim LOW_LEVEL_IDX As Integer = Wgrp.IGroup
      Dim ipt As Integer
      Dim dH() As Double
      Dim PrevH, HSum As Double
      Dim KType, irow As Integer
      Dim W, Kval As Double
      Dim NFail As Integer
      Dim NR As Integer = Wgrp.Groups(LOW_LEVEL_IDX).N
      ReDim dH(NR)
      Dim Started As Integer
      Dim T, TLast As Double
      Dim Tf() As Double
      Dim CurVar As Double
      Dim dVar(NR) As Double
      ReDim Wt(NR)
      ReDim Tf(NR)
      NFail = 0
      PrevH = 0
      Dim PrevVar As Double = 0
      Dim VSum, zf As Double

      ' Increments of the cumulative hazard and its variance at the failures
      For irow = 1 To NR
         With Weibullrows(irow)
            ' Right-censored rows and rows whose hazard carries the -1.7E+308 marker are skipped.
            ' Jumps are measured from the last kept row, so a skipped row's step is folded into
            ' the next one.
            If Not .Censor = 0 And Not .Hazard(4).Value = -1.7E+308 Then
               NFail = NFail + 1
               Tf(NFail) = .Time
               Wt(NFail) = .Count
               CurVar = .Hazard(4).SE ^ 2
               dH(NFail) = .Hazard(4).Value - PrevH
               ' The variance jump is the change in SE², kept non-negative by Abs.
               dVar(NFail) = Abs(CurVar - PrevVar)
               PrevH = .Hazard(4).Value
               PrevVar = CurVar
            End If
         End With
      Next irow

      ProgressReporter.DoEvents()

      If NFail > 1 Then
         TLast = Tf(NFail)

         ' Set the bandwidth
         If Wgrp.BandwidthType = 0 Then
            ' BandwidthType 0 takes the input as a time; otherwise it is a percent of MaxFailTime,
            ' so 10 with a largest failure of 500 gives 50. Non-positive widths become 1000, and
            ' widths beyond MaxFailTime are cut to it.
            Wgrp.Bandwidth = Wgrp.BandwidthInput
         Else
            Wgrp.Bandwidth = Wgrp.BandwidthInput / 100 * Wgrp.MaxFailTime
         End If
         If Wgrp.Bandwidth <= 0 Then
            Wgrp.Bandwidth = 1000
         End If
         If Wgrp.Bandwidth > Wgrp.MaxFailTime Then
            Wgrp.Bandwidth = Wgrp.MaxFailTime
         End If
         h = Wgrp.Bandwidth
         KType = Wgrp.KernelType

         For ipt = 1 To NPoints
            If ipt Mod 50 = 0 Then
               ProgressReporter.DoEvents()
            End If
            T = XHaz(0, ipt)
            If T <= Wgrp.MaxFailTime Then
               HSum = 0
               VSum = 0
               Started = 0
               For irow = 1 To NFail
                  ' The loop relies on Tf ascending, as PrepareDataRows sorted it, and on the
                  ' kernel being nonzero over one stretch. The first zero after a positive value
                  ' ends the loop.
                  Kval = WeibullFunctions.EvaluateKernel(KType, h, T, Tf(irow), TLast)
                  If Kval > 0 Then
                     Started = 1
                     W = Kval / h
                     HSum = HSum + W * dH(irow)
                     VSum = VSum + W * W * dVar(irow)
                  ElseIf Started = 1 Then
                     Exit For
                  End If
               Next irow

               If HSum > 0 Then
                  XHaz(LOW_LEVEL_IDX, ipt) = HSum
                  MathHelper.WidenRange(HSum, Wgrp.HazardMin, Wgrp.HazardMax)
                  SEHAZ(LOW_LEVEL_IDX, ipt) = Sqrt(Abs(VSum))
                  If XHaz(LOW_LEVEL_IDX, ipt) <> -1.7E+308 Then
                     If XHaz(LOW_LEVEL_IDX, ipt) > 0 Then
                        ' The limits are symmetric on the log scale, with zf being ZValue times
                        ' the relative standard error. With a hazard of 0.02, SE 0.005 and ZValue
                        ' 1.96, zf is 0.49, giving limits of about 0.0123 and 0.0327.
                        zf = Wgrp.ZValue * SEHAZ(LOW_LEVEL_IDX, ipt) / XHaz(LOW_LEVEL_IDX, ipt)
                        ' The 300 tests keep Exp from overflowing; beyond them the limit gets the
                        ' marker.
                        If -zf < 300 Then
                           L3(LOW_LEVEL_IDX, ipt) = XHaz(LOW_LEVEL_IDX, ipt) * Exp(-zf)
                        Else
                           L3(LOW_LEVEL_IDX, ipt) = -1.7E+308
                        End If
                        If zf < 300 Then
                           U3(LOW_LEVEL_IDX, ipt) = XHaz(LOW_LEVEL_IDX, ipt) * Exp(zf)
                        Else
                           U3(LOW_LEVEL_IDX, ipt) = -1.7E+308
                        End If
                     End If
                  Else
                     L3(LOW_LEVEL_IDX, ipt) = -1.7E+308
                     U3(LOW_LEVEL_IDX, ipt) = -1.7E+308
                  End If
               Else
                  XHaz(LOW_LEVEL_IDX, ipt) = -1.7E+308
                  SEHAZ(LOW_LEVEL_IDX, ipt) = -1.7E+308
                  L3(LOW_LEVEL_IDX, ipt) = -1.7E+308
                  U3(LOW_LEVEL_IDX, ipt) = -1.7E+308
               End If
            Else
               XHaz(LOW_LEVEL_IDX, ipt) = -1.7E+308
               SEHAZ(LOW_LEVEL_IDX, ipt) = -1.7E+308
               L3(LOW_LEVEL_IDX, ipt) = -1.7E+308
               U3(LOW_LEVEL_IDX, ipt) = -1.7E+308
            End If
         Next ipt
      End If

   End Sub

End Module
End Namespace
