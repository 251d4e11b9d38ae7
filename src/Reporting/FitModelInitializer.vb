' Helpers that SetupFitModel uses to load parameter settings and pick data points for start
' estimates. For each model, BindParameterBounds runs before CopyStartValues, since it fills the
' SV and SVFlag entries that CopyStartValues reads. FindReferencePoints and FindThirdPointValues
' read the group's transformed observations, skipping -1.7E+308 as missing, and return their picks
' through ByRef arguments.
Namespace Reporting
Partial Module FitModelInitializer
    ''' <summary>
    ''' Names each parameter from its position (Chr(j + 64) gives A, B, C...) and looks that name up
    ''' in fit.Bound(1) to (10). The first unmatched name stops the loop with FormError set and
    ''' errorFlag 1, leaving earlier parameters filled. On success, boundIndex holds the last
    ''' parameter's entry.
    ''' </summary>
    Public Sub BindParameterBounds(ByRef boundIndex As Integer, ByRef fit As FitModels.CFitType, ByRef group As FitModels.CFGroupType, ByRef errorFlag As Integer)
        errorFlag = 0
        Dim j As Integer
        For j = 1 To group.NumParms
            group.FBnd(j) = 1
            group.BName(j) = Chr(j + 64)
            boundIndex = 0
            Dim m As Integer
            For m = 1 To 10
                If group.BName(j) = fit.Bound(m).Parm Then
                    boundIndex = m
                    Exit For
                End If
            Next
            If boundIndex = 0 Then
                fit.FPT.FormError = StringTable.GetString(929365) & group.BName(j)
                errorFlag = 1
                Exit Sub
            End If
            group.LBnd(j) = fit.Bound(boundIndex).Lower
            group.UBnd(j) = fit.Bound(boundIndex).Upper
            group.SVFlag(j) = fit.Bound(boundIndex).StartFlag
            group.SV(j) = fit.Bound(boundIndex).Start
        Next
    End Sub

    ''' <summary>
    ''' Only flagged parameters are overridden, so unflagged computed estimates survive.
    ''' </summary>
    Public Sub CopyStartValues(ByRef group As FitModels.CFGroupType, ByRef startValues As Double())
        Dim j As Integer
        For j = 1 To group.NumParms
            If group.SVFlag(j) Then startValues(j) = group.SV(j)
        Next
    End Sub

    ''' <summary>
    ''' The last point is searched backward from NumObs and the middle one forward from Int(NumObs/2
    ''' + 0.5), which is 4 for 7 observations. The first is searched forward from 1 but no further
    ''' than that middle index. A search that runs out leaves the sentinel in place, and index ends
    ''' at the first point's position.
    ''' </summary>
    Public Sub FindReferencePoints(ByRef yMid As Double, ByRef xMid As Double, ByRef yFirst As Double, ByRef xFirst As Double, ByRef yLast As Double, ByRef xLast As Double, ByRef index As Integer, ByRef group As FitModels.CFGroupType)
        yLast = group.D(group.NumObs).YTran
        xLast = group.D(group.NumObs).XTran
        index = group.NumObs
        Do While (yLast = -1.7E+308 Or xLast = -1.7E+308) And index > 1
            index = index - 1
            yLast = group.D(index).YTran
            xLast = group.D(index).XTran
        Loop
        index = Int(group.NumObs / 2 + 0.5)
        yMid = group.D(index).YTran
        xMid = group.D(index).XTran
        Do While (yMid = -1.7E+308 Or xMid = -1.7E+308) And index < group.NumObs
            index = index + 1
            yMid = group.D(index).YTran
            xMid = group.D(index).XTran
        Loop
        yFirst = group.D(1).YTran
        xFirst = group.D(1).XTran
        index = 1
        Do While (yFirst = -1.7E+308 Or xFirst = -1.7E+308) And index < Int(group.NumObs / 2 + 0.5)
            index = index + 1
            yFirst = group.D(index).YTran
            xFirst = group.D(index).XTran
        Loop
    End Sub

    ''' <summary>
    ''' x targets are exact fractions of the range. y values start at the range midpoint, YTranMin
    ''' and YTranMax, and each is replaced by the nearest usable observation within the initial
    ''' distance. For x from 0 to 6, the targets are 3, 2 and about 4.000002, with limits 3, 2 and
    ''' about 1.999998. Strict &lt; keeps the earliest of tied points.
    ''' </summary>
    Public Sub FindThirdPointValues(ByRef distMid As Double, ByRef distThird As Double, ByRef distTwoThirds As Double, ByRef yMid As Double, ByRef yThird As Double, ByRef yTwoThirds As Double, ByRef yCurrent As Double, ByRef xMid As Double, ByRef xThird As Double, ByRef xTwoThirds As Double, ByRef xCurrent As Double, ByRef xRange As Double, ByRef fit As FitModels.CFitType, ByRef group As FitModels.CFGroupType)
        xRange = fit.FPT.XTranMax - fit.FPT.XTranMin
        xMid = fit.FPT.XTranMin + xRange / 2
        xThird = fit.FPT.XTranMin + xRange / 3
        xTwoThirds = fit.FPT.XTranMin + xRange * 0.666667
        yMid = (fit.FPT.YTranMin + fit.FPT.YTranMax) / 2
        yThird = fit.FPT.YTranMin
        yTwoThirds = fit.FPT.YTranMax
        distMid = Math.Abs(xMid - fit.FPT.XTranMin)
        distThird = Math.Abs(xThird - fit.FPT.XTranMin)
        distTwoThirds = Math.Abs(xTwoThirds - fit.FPT.XTranMax)
        Dim k As Integer
        For k = 1 To group.NumObs
            xCurrent = group.D(k).XTran
            yCurrent = group.D(k).YTran
            If xCurrent <> -1.7E+308 And yCurrent <> -1.7E+308 Then
                If Math.Abs(xCurrent - xMid) < distMid Then
                    yMid = yCurrent
                    distMid = Math.Abs(xCurrent - xMid)
                End If
                If Math.Abs(xCurrent - xThird) < distThird Then
                    yThird = yCurrent
                    distThird = Math.Abs(xCurrent - xThird)
                End If
                If Math.Abs(xCurrent - xTwoThirds) < distTwoThirds Then
                    yTwoThirds = yCurrent
                    distTwoThirds = Math.Abs(xCurrent - xTwoThirds)
                End If
            End If
        Next
    End Sub
End Module
End Namespace
