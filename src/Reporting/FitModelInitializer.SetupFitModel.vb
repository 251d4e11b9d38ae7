' Prepares a curve fit for the chosen model type by filling the group's parameter arrays, setting
' its display strings and working out initial parameter estimates. Each call reallocates the
' group's per-parameter arrays at MaxBetas+1 entries and then branches on fit.FPT.ModelType. Type
' 0 passes the user formula to CurveFitRoutines.ParseFormula. Each other listed type sets fixed
' table strings and NumParms, and calls BindParameterBounds to load bounds and user start values.
' It then derives estimates from the data extremes or from points picked by FindReferencePoints or
' FindThirdPointValues, and calls CopyStartValues so that flagged user starts override them. A
' failed bounds lookup exits at once; otherwise, for types above 0, the model label is rebuilt and
' the first ten estimates are copied into group.Beta.
Namespace Reporting
Partial Module FitModelInitializer
    Public Sub SetupFitModel(ByRef fit As FitModels.CFitType, ByRef group As FitModels.CFGroupType)
        ' Index 0 of startValues and of each group array below is never used; parameters sit at
        ' 1..NumParms. The end of the method reads startValues(1) to (10), so MaxBetas must be at
        ' least 10. Each call replaces the group arrays, so earlier names, bounds and betas are
        ' discarded.
        Dim startValues(fit.MaxBetas) As Double
        group.BName = New String(fit.MaxBetas) {}
        group.Beta = New Double(fit.MaxBetas) {}
        group.FBeta = New Double(fit.MaxBetas) {}
        group.FBnd = New Double(fit.MaxBetas) {}
        group.LBnd = New Double(fit.MaxBetas) {}
        group.UBnd = New Double(fit.MaxBetas) {}
        group.SV = New Double(fit.MaxBetas) {}
        group.SVFlag = New Integer(fit.MaxBetas) {}
        Dim distMid, distThird, distTwoThirds As Double
        Dim errorFlag, parmIndex, boundIndex As Integer
        Dim ratioMid, ratioFirst, tMid, tFirst As Double
        Dim pointIndex As Integer
        Dim xMid, xAtMid, xAtThird, xFirst, xAtTwoThirds, xLast, xCurrent, xRange, yMid, yAtMid, yAtThird, yFirst, yAtTwoThirds, yLast, yCurrent, yLimit, yRange, logXMid As Double
        ' A type number with no matching case sets no names, bounds or estimates. If such a number
        ' is above 0, the block after the Select still rebuilds the label and copies zeros into
        ' Beta.
        Select Case fit.FPT.ModelType
            Case 0
                ' No bounds are bound and no estimates are made here, and this method copies
                ' nothing into Beta for type 0 because the final block only runs for types above
                ' 0.
                CurveFitRoutines.ParseFormula(fit, group)
                ' Formula text longer than 25 characters is replaced in the plot caption by a
                ' fixed table string; shorter text is shown as typed.
                If Len(fit.FPT.Model) > 25 Then
                    fit.FPT.PlotModel = StringTable.GetString(929456)
                Else
                    fit.FPT.PlotModel = fit.FPT.Model
                End If
                group.Model = fit.FPT.Model
            Case 1
                group.Model = StringTable.GetString(929481)
                group.Mdl = StringTable.GetString(929496)
                fit.FPT.PlotModel = StringTable.GetString(929519)
                group.NumParms = 2
                ' NumParms must be set first, since BindParameterBounds loops over that many
                ' parameters. On a missing bound entry it leaves errorFlag at 1 with FormError
                ' set, and the Exit Sub skips the label rebuild and the Beta copy.
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' A nonzero Double converts to True, so this only tests that the transformed x
                ' range is not empty. The starts describe the line through (XTranMax, YTranMax)
                ' with the range slope: XTranMin 0, XTranMax 10, YTranMin 1, YTranMax 21 give
                ' slope 2 and intercept 21 - 2*10 = 1. A zero range gives slope 0 and intercept
                ' YTranMax.
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                ' Runs last so that user starts flagged in SVFlag replace the computed estimates,
                ' not the other way round.
                CopyStartValues(group, startValues)
            Case 2
                group.Model = StringTable.GetString(929546)
                group.Mdl = StringTable.GetString(929577)
                fit.FPT.PlotModel = StringTable.GetString(560974)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same line estimate as type 1, with the third parameter starting at 0.
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                CopyStartValues(group, startValues)
            Case 3
                group.Model = StringTable.GetString(929624)
                group.Mdl = StringTable.GetString(929671)
                fit.FPT.PlotModel = StringTable.GetString(560993)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same line estimate again; the fourth parameter is never assigned and keeps the 0
                ' from allocation.
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                CopyStartValues(group, startValues)
            Case 4
                group.Model = StringTable.GetString(929738)
                group.Mdl = StringTable.GetString(929777)
                fit.FPT.PlotModel = StringTable.GetString(929828)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Fixed starting pattern: the first parameter at the largest transformed y, the
                ' second at 0.1 and the third at 0.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = 0.1
                startValues(3) = 0
                CopyStartValues(group, startValues)
            Case 5
                group.Model = StringTable.GetString(929857)
                group.Mdl = StringTable.GetString(929928)
                fit.FPT.PlotModel = StringTable.GetString(930027)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same pattern as type 4 with one more zero start.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = 0.1
                startValues(3) = 0
                startValues(4) = 0
                CopyStartValues(group, startValues)
            Case 6
                group.Model = StringTable.GetString(930056)
                group.Mdl = StringTable.GetString(930159)
                fit.FPT.PlotModel = StringTable.GetString(930307)
                group.NumParms = 7
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same pattern as type 4, with parameters 3 through 7 all starting at 0.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = 0.1
                startValues(3) = 0
                startValues(4) = 0
                startValues(5) = 0
                startValues(6) = 0
                startValues(7) = 0
                CopyStartValues(group, startValues)
            Case 7
                group.Model = StringTable.GetString(930336)
                group.Mdl = StringTable.GetString(930472)
                fit.FPT.PlotModel = StringTable.GetString(930668)
                group.NumParms = 9
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same pattern as type 4 with parameters 3 through 9 at 0; this case fills nine of
                ' the ten slots copied to Beta at the end.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = 0.1
                startValues(3) = 0
                startValues(4) = 0
                startValues(5) = 0
                startValues(6) = 0
                startValues(7) = 0
                startValues(8) = 0
                startValues(9) = 0
                CopyStartValues(group, startValues)
            Case 8
                group.Model = StringTable.GetString(930697)
                group.Mdl = StringTable.GetString(930716)
                fit.FPT.PlotModel = StringTable.GetString(930751)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' The second start is a third of the first: YTranMax 12 gives 12 and 4.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = startValues(1) / 3
                CopyStartValues(group, startValues)
            Case 9
                group.Model = StringTable.GetString(930784)
                group.Mdl = StringTable.GetString(930807)
                fit.FPT.PlotModel = StringTable.GetString(930838)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Returns the first, middle and last usable observations. Any of them can still be
                ' -1.7E+308 when its search found no usable point, and the test below rejects
                ' that.
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Works on reciprocals of y so that two points fix a line in 1/y. For example,
                ' yFirst 0.25 at x 1 and yMid 0.5 at x 3 become 4 and 2, giving slope (2 - 4)/(3 -
                ' 1) = -1 and intercept 2 - (-1)*3 = 5. Zero y, missing points or equal x values
                ' fall back to 1 and 1.
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 And yMid <> 0 And yFirst <> 0 Then
                    yMid = 1 / yMid
                    yFirst = 1 / yFirst
                    If xMid <> xFirst Then
                        startValues(2) = (yMid - yFirst) / (xMid - xFirst)
                        startValues(1) = yMid - startValues(2) * xMid
                    Else
                        startValues(1) = 1
                        startValues(2) = 1
                    End If
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 10
                group.Model = StringTable.GetString(930859)
                group.Mdl = StringTable.GetString(930892)
                fit.FPT.PlotModel = StringTable.GetString(930937)
                group.NumParms = 3
                ' The third parameter is an exponent taken from the user's third start text when
                ' present, and 0 becomes 1. Once binding succeeds, the first two starts read here
                ' are always overwritten below, either by the computed line or by the fallback.
                startValues(3) = 1
                If Len(fit.FPT.SV(1)) > 0 Then startValues(1) = MathHelper.StringToDouble(fit.FPT.SV(1))
                If Len(fit.FPT.SV(2)) > 0 Then startValues(2) = MathHelper.StringToDouble(fit.FPT.SV(2))
                If Len(fit.FPT.SV(3)) > 0 Then startValues(3) = MathHelper.StringToDouble(fit.FPT.SV(3))
                If startValues(3) = 0 Then startValues(3) = 1
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Raises both y values to the negative exponent so the pair defines a line, as in
                ' type 9; with exponent 1 this is the same reciprocal. Requiring positive y also
                ' excludes the missing-value sentinel.
                If yMid > 0 And yFirst > 0 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 Then
                    yMid = yMid ^ -startValues(3)
                    yFirst = yFirst ^ -startValues(3)
                    If xMid <> xFirst Then
                        startValues(2) = (yMid - yFirst) / (xMid - xFirst)
                        startValues(1) = yMid - startValues(2) * xMid
                    Else
                        startValues(1) = 1
                        startValues(2) = 1
                    End If
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 11
                group.Model = StringTable.GetString(930970)
                group.Mdl = StringTable.GetString(930997)
                fit.FPT.PlotModel = StringTable.GetString(931036)
                group.NumParms = 3
                ' The third start is fixed at 1; the first two come from the same reciprocal line
                ' as type 9.
                startValues(3) = 1
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 And yMid <> 0 And yFirst <> 0 Then
                    yMid = 1 / yMid
                    yFirst = 1 / yFirst
                    If xMid <> xFirst Then
                        startValues(2) = (yMid - yFirst) / (xMid - xFirst)
                        startValues(1) = yMid - startValues(2) * xMid
                    Else
                        startValues(1) = 1
                        startValues(2) = 1
                    End If
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 12
                group.Model = StringTable.GetString(931071)
                group.Mdl = StringTable.GetString(931114)
                fit.FPT.PlotModel = StringTable.GetString(931167)
                group.NumParms = 3
                startValues(3) = 0
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Unlike type 9, a zero y is not rejected here: its reciprocal is replaced by 100
                ' and the line is still computed.
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 Then
                    If yMid Then
                        yMid = 1 / yMid
                    Else
                        yMid = 100
                    End If
                    If yFirst Then
                        yFirst = 1 / yFirst
                    Else
                        yFirst = 100
                    End If
                    If xMid <> xFirst Then
                        startValues(2) = (yMid - yFirst) / (xMid - xFirst)
                        startValues(1) = yMid - startValues(2) * xMid
                    Else
                        startValues(1) = 1
                        startValues(2) = 1
                    End If
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 13
                group.Model = StringTable.GetString(931184)
                group.Mdl = StringTable.GetString(931213)
                fit.FPT.PlotModel = StringTable.GetString(570712)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Fits a line to ln y. The first start is its slope and the second is slope*xMid -
                ' ln yMid. For example, yFirst e at x 0 and yMid e^3 at x 2 give slope 1 and
                ' second start 1*2 - 3 = -1. Equal x values give 1 and 0.
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 Then
                    tMid = Math.Log(yMid)
                    tFirst = Math.Log(yFirst)
                    If xMid <> xFirst Then
                        startValues(1) = (tMid - tFirst) / (xMid - xFirst)
                        startValues(2) = startValues(1) * xMid - tMid
                    Else
                        startValues(1) = 1
                        startValues(2) = 0
                    End If
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 14
                group.Model = StringTable.GetString(931250)
                group.Mdl = StringTable.GetString(931293)
                fit.FPT.PlotModel = StringTable.GetString(931348)
                group.NumParms = 3
                ' The first start is set to YTranMax before binding, so the zero test below can
                ' use it; CopyStartValues can still replace it with a user start.
                startValues(1) = fit.FPT.YTranMax
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 And startValues(1) <> 0 Then
                    ' Each y is scaled by the first start and mapped through -ln(1 - t), which is
                    ' defined only for t below 1, hence the test. For example, first start 10,
                    ' yFirst 0 at x 0 and yMid 5 at x 4 give 0 and about 0.693, a slope of about
                    ' 0.173, and a third start of 4 - 0.693/0.173 = 0, the x where the transformed
                    ' line reaches zero.
                    tMid = yMid / startValues(1)
                    tFirst = yFirst / startValues(1)
                    If tMid < 1 And tFirst < 1 Then
                        tMid = -Math.Log(1 - tMid)
                        tFirst = -Math.Log(1 - tFirst)
                        If xMid <> xFirst Then
                            startValues(2) = (tMid - tFirst) / (xMid - xFirst)
                            If startValues(2) Then
                                startValues(3) = xMid - tMid / startValues(2)
                            Else
                                startValues(2) = 1
                                startValues(3) = 0
                            End If
                        Else
                            startValues(2) = 1
                            startValues(3) = 0
                        End If
                    Else
                        startValues(2) = 1
                        startValues(3) = 0
                    End If
                Else
                    startValues(2) = 1
                    startValues(3) = 0
                End If
                CopyStartValues(group, startValues)
            Case 15
                group.Model = StringTable.GetString(931375)
                group.Mdl = StringTable.GetString(931414)
                fit.FPT.PlotModel = StringTable.GetString(931465)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' The level is YTranMax, and each y gives the ratio |level/|y| - 1|. A zero y is
                ' divided as 0.01 only to avoid division by zero; the test below still sends zero
                ' y to the fallback.
                yLimit = fit.FPT.YTranMax
                startValues(1) = yLimit
                If yMid Then
                    ratioMid = Math.Abs(startValues(1) / Math.Abs(yMid) - 1)
                Else
                    ratioMid = Math.Abs(startValues(1) / 0.01 - 1)
                End If
                If yFirst Then
                    ratioFirst = Math.Abs(startValues(1) / Math.Abs(yFirst) - 1)
                Else
                    ratioFirst = Math.Abs(startValues(1) / 0.01 - 1)
                End If
                ' ln of the ratio is treated as linear in x. For example, level 10, yFirst 2 at x
                ' 0 and yMid 5 at x 2 give ratios 4 and 1, logs about 1.386 and 0, a third start
                ' of 1.386/2 = 0.693 and a second start of exp(0 + 0.693*2) = 4. A y equal to the
                ' level gives ratio 0, whose log is undefined, so it is excluded along with
                ' missing points and equal x.
                If ratioMid > 0 And ratioFirst > 0 And yMid <> -1.7E+308 And yMid <> 0 And xMid <> xFirst And yFirst <> 0 And xMid <> -1.7E+308 And yMid <> yLimit And yFirst <> yLimit Then
                    yMid = Math.Log(ratioMid)
                    yFirst = Math.Log(ratioFirst)
                    startValues(3) = (yFirst - yMid) / (xMid - xFirst)
                    startValues(2) = Math.Exp(yMid + startValues(3) * xMid)
                Else
                    startValues(2) = 1
                    startValues(3) = 1
                End If
                CopyStartValues(group, startValues)
            Case 16
                group.Model = StringTable.GetString(931488)
                group.Mdl = StringTable.GetString(931539)
                fit.FPT.PlotModel = StringTable.GetString(931610)
                group.NumParms = 4
                ' Same estimate as type 15, with a fourth parameter starting at 0.
                startValues(4) = 0
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                yLimit = fit.FPT.YTranMax
                startValues(1) = yLimit
                If yMid Then
                    ratioMid = Math.Abs(startValues(1) / Math.Abs(yMid) - 1)
                Else
                    ratioMid = Math.Abs(startValues(1) / 0.01 - 1)
                End If
                If yFirst Then
                    ratioFirst = Math.Abs(startValues(1) / Math.Abs(yFirst) - 1)
                Else
                    ratioFirst = Math.Abs(startValues(1) / 0.01 - 1)
                End If
                If ratioMid > 0 And ratioFirst > 0 And yMid <> -1.7E+308 And yMid <> 0 And xMid <> xFirst And yFirst <> 0 And xMid <> -1.7E+308 And yMid <> yLimit And yFirst <> yLimit Then
                    yMid = Math.Log(ratioMid)
                    yFirst = Math.Log(ratioFirst)
                    startValues(3) = (yFirst - yMid) / (xMid - xFirst)
                    startValues(2) = Math.Exp(yMid + startValues(3) * xMid)
                Else
                    startValues(2) = 1
                    startValues(3) = 1
                End If
                CopyStartValues(group, startValues)
            Case 17
                group.Model = StringTable.GetString(931633)
                group.Mdl = StringTable.GetString(931680)
                fit.FPT.PlotModel = StringTable.GetString(931739)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                startValues(1) = fit.FPT.YTranMax
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Applies -ln(ln level - ln y) to both points and fits a line. The second start is
                ' its slope and the third is where it crosses zero, xMid - tMid/slope. The inner
                ' logs are real only for positive y below a positive level.
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 Then
                    tMid = -Math.Log(Math.Log(startValues(1)) - Math.Log(yMid))
                    tFirst = -Math.Log(Math.Log(startValues(1)) - Math.Log(yFirst))
                    If xMid <> xFirst Then
                        startValues(2) = (tMid - tFirst) / (xMid - xFirst)
                        If startValues(2) Then
                            startValues(3) = xMid - tMid / startValues(2)
                        Else
                            startValues(3) = 0
                        End If
                    Else
                        startValues(2) = 1
                        startValues(3) = 0
                    End If
                Else
                    startValues(2) = 1
                    startValues(3) = 0
                End If
                CopyStartValues(group, startValues)
            Case 18
                group.Model = StringTable.GetString(931756)
                group.Mdl = StringTable.GetString(931803)
                fit.FPT.PlotModel = StringTable.GetString(363273)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                startValues(1) = fit.FPT.YTranMax
                ' A zero YTranMax becomes 1 so the differences below start from a nonzero level;
                ' the fourth parameter starts at 1.
                If startValues(1) = 0 Then startValues(1) = 1
                startValues(4) = 1
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Uses absolute x values but keeps the missing sentinel unchanged, so the test
                ' below still sees it.
                If xFirst <> -1.7E+308 Then xFirst = Math.Abs(xFirst)
                If xMid <> -1.7E+308 Then xMid = Math.Abs(xMid)
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 Then
                    ' Takes ln(level - y), with -99 used where y is at or above the level. Against
                    ' x, the third start is minus the slope of that log and the second is its
                    ' value at x 0, then turned into level - exp(value), or level - 99999 once the
                    ' value reaches 80. For example, level 10, yFirst 9 at x 1 (log 0) and yMid
                    ' with log -2 at x 3 give third start 1, value 1, and second start 10 - e ≈
                    ' 7.28.
                    tMid = startValues(1) - yMid
                    tFirst = startValues(1) - yFirst
                    If tMid > 0 Then
                        tMid = Math.Log(tMid)
                    Else
                        tMid = -99
                    End If
                    If tFirst > 0 Then
                        tFirst = Math.Log(tFirst)
                    Else
                        tFirst = -99
                    End If
                    If xMid <> xFirst Then
                        startValues(3) = (tMid - tFirst) / (xFirst - xMid)
                        startValues(2) = startValues(3) * xMid + tMid
                        If startValues(2) < 80 Then
                            startValues(2) = startValues(1) - Math.Exp(startValues(2))
                        Else
                            startValues(2) = startValues(1) - 99999
                        End If
                    Else
                        startValues(3) = 1
                        startValues(2) = 0
                    End If
                Else
                    startValues(3) = 1
                    startValues(2) = 0
                End If
                CopyStartValues(group, startValues)
            Case 19
                group.Model = StringTable.GetString(931880)
                group.Mdl = StringTable.GetString(931923)
                fit.FPT.PlotModel = StringTable.GetString(931996)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Works on absolute values throughout. The level is |YTranMax|, or 1 if that is
                ' zero, and the second parameter is fixed at 0, so y - 0 is the offset above it.
                startValues(1) = Math.Abs(fit.FPT.YTranMax)
                startValues(2) = 0
                If startValues(1) = 0 Then startValues(1) = 1
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                If xMid <> -1.7E+308 Then xMid = Math.Abs(xMid)
                If xFirst <> -1.7E+308 Then xFirst = Math.Abs(xFirst)
                If yMid <> -1.7E+308 Then yMid = Math.Abs(yMid)
                If yFirst <> -1.7E+308 Then yFirst = Math.Abs(yFirst)
                ' Only positive x is accepted because ln x is taken. Each point gives y/(level -
                ' y); the fourth start is the slope of its log against ln x, and the third is
                ' exp(tMid/slope - ln xMid). For example, level 10, yFirst 2 at x 1 and yMid 5 at
                ' x e give 0.25 and 1, logs -1.386 and 0, a fourth start of 1.386 and a third of
                ' exp(0 - 1) ≈ 0.368. Zero denominators, equal ln x or nonpositive ratios fall
                ' back to 1 and 1.
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid > 0 And xFirst > 0 Then
                    tMid = startValues(1) - yMid
                    tFirst = startValues(1) - yFirst
                    If tMid <> 0 And tFirst <> 0 Then
                        tMid = (yMid - startValues(2)) / tMid
                        tFirst = (yFirst - startValues(2)) / tFirst
                        startValues(4) = Math.Log(xMid) - Math.Log(xFirst)
                        If startValues(4) <> 0 And tMid > 0 And tFirst > 0 Then
                            tMid = Math.Log(tMid)
                            tFirst = Math.Log(tFirst)
                            startValues(4) = (tMid - tFirst) / startValues(4)
                            If startValues(4) Then
                                startValues(3) = Math.Exp(tMid / startValues(4) - Math.Log(xMid))
                            Else
                                startValues(4) = 1
                                startValues(3) = 1
                            End If
                        Else
                            startValues(4) = 1
                            startValues(3) = 1
                        End If
                    Else
                        startValues(3) = 1
                        startValues(4) = 1
                    End If
                Else
                    startValues(3) = 1
                    startValues(4) = 1
                End If
                CopyStartValues(group, startValues)
            Case 20
                group.Model = StringTable.GetString(932039)
                group.Mdl = StringTable.GetString(932114)
                fit.FPT.PlotModel = StringTable.GetString(932209)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Same transform as type 14 moved one slot along. The first start is the level (1
                ' if YTranMax is 0) and the second is fixed at 0; the third is the slope and the
                ' fourth the zero crossing.
                startValues(1) = fit.FPT.YTranMax
                If startValues(1) = 0 Then startValues(1) = 1
                startValues(2) = 0
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                If yMid <> -1.7E+308 And yFirst <> -1.7E+308 And xMid <> -1.7E+308 And xFirst <> -1.7E+308 Then
                    tMid = yMid / startValues(1)
                    tFirst = yFirst / startValues(1)
                    If tMid < 1 And tFirst < 1 Then
                        tMid = -Math.Log(1 - tMid)
                        tFirst = -Math.Log(1 - tFirst)
                        If xMid <> xFirst Then
                            startValues(3) = (tMid - tFirst) / (xMid - xFirst)
                            If startValues(3) Then
                                startValues(4) = xMid - tMid / startValues(3)
                            Else
                                startValues(3) = 1
                                startValues(4) = 0
                            End If
                        Else
                            startValues(3) = 1
                            startValues(4) = 0
                        End If
                    Else
                        startValues(3) = 1
                        startValues(4) = 0
                    End If
                Else
                    startValues(3) = 1
                    startValues(4) = 0
                End If
                CopyStartValues(group, startValues)
            Case 21
                group.Model = StringTable.GetString(932226)
                group.Mdl = StringTable.GetString(932249)
                fit.FPT.PlotModel = StringTable.GetString(733757)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' The first start is 95% of |XTranMin|. The second is yFirst divided by ln|xFirst
                ' - first start|, and it stays 0 when that log is 0, which happens when the
                ' distance is exactly 1.
                startValues(1) = Math.Abs(fit.FPT.XTranMin) * 0.95
                startValues(2) = Math.Log(Math.Abs(xFirst - startValues(1)))
                If startValues(2) Then startValues(2) = yFirst / startValues(2)
                CopyStartValues(group, startValues)
            Case 22
                group.Model = StringTable.GetString(932286)
                group.Mdl = StringTable.GetString(932305)
                fit.FPT.PlotModel = StringTable.GetString(797452)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                startValues(1) = 0
                startValues(2) = 0
                ' User start texts seed both values, and a second start of 0 becomes 0.1. The
                ' first is then recomputed as yFirst/(1 - second^xMid); for example, second 0.1,
                ' xMid 1 and yFirst 9 give 9/0.9 = 10. A zero denominator gives 1.
                If Len(fit.FPT.SV(1)) > 0 Then startValues(1) = MathHelper.StringToDouble(fit.FPT.SV(1))
                If Len(fit.FPT.SV(2)) > 0 Then startValues(2) = MathHelper.StringToDouble(fit.FPT.SV(2))
                If startValues(2) = 0 Then startValues(2) = 0.1
                startValues(1) = 1 - startValues(2) ^ xMid
                If startValues(1) Then
                    startValues(1) = yFirst / startValues(1)
                Else
                    startValues(1) = 1
                End If
                CopyStartValues(group, startValues)
            Case 23
                group.Model = StringTable.GetString(932336)
                group.Mdl = StringTable.GetString(932367)
                fit.FPT.PlotModel = StringTable.GetString(932406)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Pairs |x|*ln|x| with ln|y| for the middle and first points. The second start is
                ' the slope between them, the first is exp(ln|yFirst| - slope*transformed xMid),
                ' and the third starts at 1.
                startValues(3) = 1
                xMid = Math.Abs(xMid) * Math.Log(Math.Abs(xMid))
                xFirst = Math.Abs(xFirst) * Math.Log(Math.Abs(xFirst))
                yMid = Math.Log(Math.Abs(yMid))
                yFirst = Math.Log(Math.Abs(yFirst))
                startValues(2) = (yMid - yFirst) / (xMid - xFirst)
                startValues(1) = Math.Exp(yFirst - startValues(2) * xMid)
                CopyStartValues(group, startValues)
            Case 24
                group.Model = StringTable.GetString(932429)
                group.Mdl = StringTable.GetString(932484)
                fit.FPT.PlotModel = StringTable.GetString(932555)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                startValues(3) = 0
                startValues(4) = 0
                ' The logs need positive y. The second start is minus the slope of ln y between
                ' the first and middle points, and the first is exp(ln yFirst + second*xMid).
                ' Parameters 3 and 4 start at 0.
                If yMid > 0 And yFirst > 0 Then
                    yMid = Math.Log(yMid)
                    yFirst = Math.Log(yFirst)
                    startValues(2) = -(yMid - yFirst) / (xMid - xFirst)
                    startValues(1) = Math.Exp(yFirst + startValues(2) * xMid)
                Else
                    startValues(1) = 1
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 25
                group.Model = StringTable.GetString(932598)
                group.Mdl = StringTable.GetString(932637)
                fit.FPT.PlotModel = StringTable.GetString(932692)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Uses three points, so the last one must also be positive in x and y. ln y is
                ' treated as c + b*ln x + d*x: differences from the middle point to each end,
                ' divided by their ln x differences, are subtracted to remove b and give d, then b
                ' and c follow. The stored third start is -d, and c is exponentiated only below
                ' 400, otherwise 1000 is used.
                If yMid > 0 And yFirst > 0 And yLast > 0 And xMid > 0 And xFirst > 0 And xLast > 0 Then
                    yMid = Math.Log(yMid)
                    yFirst = Math.Log(yFirst)
                    yLast = Math.Log(yLast)
                    logXMid = Math.Log(xMid)
                    Dim logDiffFirst, logDiffLast As Double
                    Dim logXFirst As Double
                    logXFirst = Math.Log(xFirst)
                    Dim logXLast As Double
                    logXLast = Math.Log(xLast)
                    yAtMid = yMid - yFirst
                    yAtThird = yMid - yLast
                    logDiffFirst = logXMid - logXFirst
                    logDiffLast = logXMid - logXLast
                    xAtMid = xMid - xFirst
                    xAtThird = xMid - xLast
                    ' Equal ln x between the middle point and either end, or a zero eliminated
                    ' coefficient, falls back to the mean of the y extremes with the other two
                    ' starts at 0.
                    If logDiffFirst <> 0 And logDiffLast <> 0 Then
                        startValues(2) = xAtMid / logDiffFirst - xAtThird / logDiffLast
                        startValues(3) = yAtMid / logDiffFirst - yAtThird / logDiffLast
                        If startValues(2) Then
                            startValues(3) = startValues(3) / startValues(2)
                            startValues(2) = yAtMid / logDiffFirst - startValues(3) * xAtMid / logDiffFirst
                            startValues(1) = yMid - startValues(2) * logXMid - startValues(3) * xMid
                            If startValues(1) < 400 Then
                                startValues(1) = Math.Exp(startValues(1))
                            Else
                                startValues(1) = 1000
                            End If
                            startValues(3) = -startValues(3)
                        Else
                            startValues(1) = (fit.FPT.YTranMax + fit.FPT.YTranMin) / 2
                            startValues(2) = 0
                            startValues(3) = 0
                        End If
                    Else
                        startValues(1) = (fit.FPT.YTranMax + fit.FPT.YTranMin) / 2
                        startValues(2) = 0
                        startValues(3) = 0
                    End If
                Else
                    startValues(1) = (fit.FPT.YTranMax + fit.FPT.YTranMin) / 2
                    startValues(2) = 0
                    startValues(3) = 0
                End If
                CopyStartValues(group, startValues)
            Case 26
                group.Model = StringTable.GetString(932729)
                group.Mdl = StringTable.GetString(932776)
                fit.FPT.PlotModel = StringTable.GetString(932839)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Every start is 1 whatever the data.
                startValues(1) = 1
                startValues(2) = 1
                startValues(3) = 1
                startValues(4) = 1
                CopyStartValues(group, startValues)
            Case 27
                group.Model = StringTable.GetString(932876)
                group.Mdl = StringTable.GetString(932919)
                fit.FPT.PlotModel = StringTable.GetString(202358)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' The base is moved just past YTranMin toward lower values: -10 becomes -11 and 10
                ' becomes 9.5, while 0 stays 0. The fourth start is the centre of the x range.
                startValues(1) = fit.FPT.YTranMin
                If startValues(1) < 0 Then
                    startValues(1) = startValues(1) * 1.1
                Else
                    startValues(1) = startValues(1) * 0.95
                End If
                startValues(4) = (fit.FPT.XTranMax + fit.FPT.XTranMin) / 2
                ' Takes ln|y - base| against the squared distance from the centre. The third start
                ' is minus the slope and the second is the value at distance zero. For example,
                ' centre 0, a first gap of e^1 at x 2 and a middle gap of e^3 at x 0 give squared
                ' distances 4 and 0, a third start of (3 - 1)/(4 - 0) = 0.5 and a second of 1 +
                ' 0.5*4 = 3. Equal squared distances set the third start to 1.
                yMid = Math.Log(Math.Abs(yMid - startValues(1)))
                yFirst = Math.Log(Math.Abs(yFirst - startValues(1)))
                xMid = (xMid - startValues(4)) ^ 2
                xFirst = (xFirst - startValues(4)) ^ 2
                If xMid <> xFirst Then
                    startValues(3) = (yMid - yFirst) / (xFirst - xMid)
                Else
                    startValues(3) = 1
                End If
                startValues(2) = yFirst + startValues(3) * xFirst
                CopyStartValues(group, startValues)
            Case 28
                group.Model = StringTable.GetString(932978)
                group.Mdl = StringTable.GetString(933035)
                fit.FPT.PlotModel = StringTable.GetString(627835)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Every start is 1 whatever the data.
                startValues(1) = 1
                startValues(2) = 1
                startValues(3) = 1
                startValues(4) = 1
                CopyStartValues(group, startValues)
            Case 29
                group.Model = StringTable.GetString(933108)
                group.Mdl = StringTable.GetString(933131)
                fit.FPT.PlotModel = StringTable.GetString(570712)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Fits a line in ln y. The second start is minus its slope and the first is its
                ' value at x 0, exponentiated only below 50 and otherwise left as the log. For
                ' example, yFirst e^2 at x 0 and yMid e^1 at x 1 give second 1 and first exp(1 +
                ' 1*1) = e^2. If either y is not positive, the starts are yFirst and 0.
                If yMid > 0 And yFirst > 0 Then
                    yMid = Math.Log(yMid)
                    yFirst = Math.Log(yFirst)
                    startValues(2) = -(yMid - yFirst) / (xMid - xFirst)
                    startValues(1) = yMid + startValues(2) * xMid
                    If startValues(1) < 50 Then
                        startValues(1) = Math.Exp(startValues(1))
                    End If
                Else
                    startValues(1) = yFirst
                    startValues(2) = 0
                End If
                CopyStartValues(group, startValues)
            Case 30
                group.Model = StringTable.GetString(933166)
                group.Mdl = StringTable.GetString(933205)
                fit.FPT.PlotModel = StringTable.GetString(933276)
                group.NumParms = 4
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Two pairs, each with a first value of half the largest y and a second of a third
                ' of that: YTranMax 12 gives 6, 2, 6, 2.
                startValues(1) = fit.FPT.YTranMax / 2
                startValues(2) = startValues(1) / 3
                startValues(3) = startValues(1)
                startValues(4) = startValues(2)
                CopyStartValues(group, startValues)
            Case 31
                group.Model = StringTable.GetString(933315)
                group.Mdl = StringTable.GetString(933374)
                fit.FPT.PlotModel = StringTable.GetString(933481)
                group.NumParms = 6
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' Three pairs built from a third of YTranMax: 12 gives 4, about 1.33, 4, about
                ' 1.33, 4, about 1.33.
                startValues(1) = fit.FPT.YTranMax / 3
                startValues(2) = startValues(1) / 3
                startValues(3) = startValues(1)
                startValues(4) = startValues(2)
                startValues(5) = startValues(1)
                startValues(6) = startValues(2)
                CopyStartValues(group, startValues)
            Case 32
                group.Model = StringTable.GetString(933520)
                group.Mdl = StringTable.GetString(933561)
                fit.FPT.PlotModel = StringTable.GetString(933640)
                group.NumParms = 4
                ' Gives exact x positions at one half, one third and two thirds of the x range,
                ' plus y values of the nearest observations. Only the half-range x is used here,
                ' as the fourth start. Computing the estimates before binding still works because
                ' CopyStartValues runs after it.
                FindThirdPointValues(distMid, distThird, distTwoThirds, yAtMid, yAtThird, yAtTwoThirds, yCurrent, xAtMid, xAtThird, xAtTwoThirds, xCurrent, xRange, fit, group)
                startValues(3) = 1
                startValues(4) = xAtMid
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                ' Unlike types 1 to 3, the intercept goes through the low corner (XTranMin,
                ' YTranMin). With the range slope this is the same line whenever the x range is
                ' nonzero; with a zero range it gives YTranMin instead of YTranMax.
                startValues(1) = fit.FPT.YTranMin - startValues(2) * fit.FPT.XTranMin
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                CopyStartValues(group, startValues)
            Case 33
                group.Model = StringTable.GetString(933671)
                group.Mdl = StringTable.GetString(933740)
                fit.FPT.PlotModel = StringTable.GetString(933876)
                group.NumParms = 5
                ' Line through the high corner with the range slope; the third and fifth starts
                ' are 0 and the fourth is the middle of the x range.
                FindThirdPointValues(distMid, distThird, distTwoThirds, yAtMid, yAtThird, yAtTwoThirds, yCurrent, xAtMid, xAtThird, xAtTwoThirds, xCurrent, xRange, fit, group)
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                startValues(4) = xAtMid
                startValues(5) = 0
                CopyStartValues(group, startValues)
            Case 34
                group.Model = StringTable.GetString(933913)
                group.Mdl = StringTable.GetString(933982)
                fit.FPT.PlotModel = StringTable.GetString(934118)
                group.NumParms = 5
                ' Same five starts as type 33.
                FindThirdPointValues(distMid, distThird, distTwoThirds, yAtMid, yAtThird, yAtTwoThirds, yCurrent, xAtMid, xAtThird, xAtTwoThirds, xCurrent, xRange, fit, group)
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                startValues(4) = xAtMid
                startValues(5) = 0
                CopyStartValues(group, startValues)
            Case 35
                group.Model = StringTable.GetString(934155)
                group.Mdl = StringTable.GetString(934224)
                fit.FPT.PlotModel = StringTable.GetString(934360)
                group.NumParms = 6
                ' Same five starts as type 33; the sixth is never assigned and stays 0 from
                ' allocation.
                FindThirdPointValues(distMid, distThird, distTwoThirds, yAtMid, yAtThird, yAtTwoThirds, yCurrent, xAtMid, xAtThird, xAtTwoThirds, xCurrent, xRange, fit, group)
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                If fit.FPT.XTranMax - fit.FPT.XTranMin Then
                    startValues(2) = (fit.FPT.YTranMax - fit.FPT.YTranMin) / (fit.FPT.XTranMax - fit.FPT.XTranMin)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                startValues(4) = xAtMid
                startValues(5) = 0
                CopyStartValues(group, startValues)
            Case 36
                group.Model = StringTable.GetString(934403)
                group.Mdl = StringTable.GetString(934476)
                fit.FPT.PlotModel = StringTable.GetString(934612)
                group.NumParms = 6
                FindThirdPointValues(distMid, distThird, distTwoThirds, yAtMid, yAtThird, yAtTwoThirds, yCurrent, xAtMid, xAtThird, xAtTwoThirds, xCurrent, xRange, fit, group)
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' The slope runs from the observation nearest the one-third x position, (xAtThird,
                ' yAtThird), to (XTranMax, YTranMax). If no observation was closer than the
                ' initial distance, yAtThird is still YTranMin. For example, x from 0 to 6,
                ' yAtThird 2 and YTranMax 10 give slope (10 - 2)/(6 - 2) = 2 and intercept 10 - 12
                ' = -2. The fourth and sixth starts are the one-third and two-thirds x positions.
                If fit.FPT.XTranMax - xAtThird Then
                    startValues(2) = (fit.FPT.YTranMax - yAtThird) / (fit.FPT.XTranMax - xAtThird)
                Else
                    startValues(2) = 0
                End If
                startValues(1) = fit.FPT.YTranMax - startValues(2) * fit.FPT.XTranMax
                startValues(3) = 0
                startValues(4) = xAtThird
                startValues(5) = 0
                startValues(6) = xAtTwoThirds
                CopyStartValues(group, startValues)
            Case 37
                group.Model = StringTable.GetString(934661)
                group.Mdl = StringTable.GetString(934704)
                fit.FPT.PlotModel = StringTable.GetString(931739)
                group.NumParms = 2
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                startValues(1) = 1
                ' The second start is the reciprocal of a positive YTranMax, otherwise 1: YTranMax
                ' 4 gives 0.25.
                If fit.FPT.YTranMax > 0 Then
                    startValues(2) = 1 / fit.FPT.YTranMax
                Else
                    startValues(2) = 1
                End If
                CopyStartValues(group, startValues)
            Case 38
                group.Model = StringTable.GetString(934767)
                group.Mdl = StringTable.GetString(934798)
                fit.FPT.PlotModel = StringTable.GetString(934857)
                group.NumParms = 3
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                ' YTranMax 12 gives starts 12, 4 and 1.
                startValues(1) = fit.FPT.YTranMax
                startValues(2) = startValues(1) / 3
                startValues(3) = 1
                CopyStartValues(group, startValues)
            Case 39
                group.Model = StringTable.GetString(934866)
                group.Mdl = StringTable.GetString(934949)
                fit.FPT.PlotModel = StringTable.GetString(935056)
                group.NumParms = 6
                BindParameterBounds(boundIndex, fit, group, errorFlag)
                If errorFlag = 1 Then Exit Sub
                FindReferencePoints(yMid, xMid, yFirst, xFirst, yLast, xLast, pointIndex, group)
                ' Starts scale inversely with the x and y spans, each floored at 1. A y span of 10
                ' and an x span of 0.5 (floored to 1) give 0.5, 0.01, 0.2, 2, 0.3, 3.
                xRange = Math.Abs(fit.FPT.XTranMax - fit.FPT.XTranMin)
                If xRange <= 1 Then xRange = 1
                yRange = Math.Abs(fit.FPT.YTranMin - fit.FPT.YTranMax)
                If yRange <= 1 Then yRange = 1
                startValues(1) = 5 / yRange
                startValues(3) = 2 / yRange
                startValues(5) = 3 / yRange
                startValues(2) = 0.01 / xRange
                startValues(4) = 2 / xRange
                startValues(6) = 3 / xRange
                CopyStartValues(group, startValues)
                ' boundIndex still holds the entry BindParameterBounds matched for the last
                ' parameter, so every parameter gets that one entry's bounds and start settings. A
                ' symmetric pair such as -5 and 5 also has its lower bound set to 0 in fit.Bound.
                ' The loop runs after CopyStartValues, so the SV and SVFlag values it writes do
                ' not change this call's startValues.
                For parmIndex = 1 To group.NumParms
                    If fit.Bound(boundIndex).Lower = -fit.Bound(boundIndex).Upper Then fit.Bound(boundIndex).Lower = 0
                    group.LBnd(parmIndex) = fit.Bound(boundIndex).Lower
                    group.UBnd(parmIndex) = fit.Bound(boundIndex).Upper
                    group.SVFlag(parmIndex) = fit.Bound(boundIndex).StartFlag
                    group.SV(parmIndex) = fit.Bound(boundIndex).Start
                Next
        End Select
        ' Reached only when no earlier Exit Sub fired. The label becomes the transformed-y label,
        ' then a fixed table string, then what ValueFormatter.ResolveLabel returns for the stored
        ' model text and transformed-x label; fit.FPT.Model gets the same text.
        If fit.FPT.ModelType > 0 Then
            group.Model = fit.FPT.LabTranY & StringTable.GetString(231553) & ValueFormatter.ResolveLabel(0, group.Model, StringTable.GetString(341294), fit.FPT.LabTranX)
            fit.FPT.Model = group.Model
            ' All ten slots are copied whatever NumParms is; slots above NumParms hold whatever
            ' the case wrote, or 0.
            For parmIndex = 1 To 10
                group.Beta(parmIndex) = startValues(parmIndex)
            Next
        End If
    End Sub
End Module
End Namespace
