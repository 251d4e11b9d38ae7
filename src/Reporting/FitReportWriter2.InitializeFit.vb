' Copies the report's option cells into a model-fitting record before estimation. InitializeFit
' first calls LoadFormatsAndVariables, which sets output formats, the Y and X variable numbers,
' and the percentile and tail z-values. InitializeFit then fills the parameter block: labels, two
' groups of selected term codes, Add and Mult arrays, Marquardt controls, display switches,
' parameter arrays and the observation count. A failed check sets FormError and returns at once,
' so later fields stay unset and callers must test FormError before fitting.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

#Region "Estimate Setup for Model-fitting"

    Private Sub InitializeFit(ByRef FrmF As FitModels.CFitType)

        Dim k, i, j As Integer
        Dim NumObs, nobs, Lcode As Integer

        ' This call must run first because it sets YVar and XVar, which the label lookups below
        ' read.
        LoadFormatsAndVariables(FrmF)

        FrmF.FPT.YVar = FrmF.YVar
        FrmF.FPT.LabY = CellWriter.GetVariableName(FrmF.VariableNames, 0.0, 0, FrmF.YVar)
        ' YTransNo is fixed at 6 here, so the check further down always clears the three
        ' transformed-plot flags.
        FrmF.FPT.YTransNo = 6
        FrmF.FPT.LabTranY = ValueFormatter.ResolveLabel(0, FrmF.FuncSym(FrmF.FPT.YTransNo), StringTable.GetString(3922), FrmF.FPT.LabY)
        FrmF.FPT.XVar = FrmF.XVar
        FrmF.FPT.LabX = CellWriter.GetVariableName(FrmF.VariableNames, 0.0, 0, FrmF.XVar)
        FrmF.FPT.XTransNo = 6
        ' The X label gets no transform wording; it is a plain copy of LabX.
        FrmF.FPT.LabTranX = FrmF.FPT.LabX

        FrmF.FPT.ModelClass = 2
        FrmF.FPT.InnLimit = 16
        FrmF.FPT.InnNumerLimit = 8
        ' Sizing with InnLimit gives indices 0 to 16. Slots 1 to 8 hold the first group of term
        ' codes and slots 9 to 16 the second, and index 0 is never used.
        ReDim FrmF.FPT.Add(FrmF.FPT.InnLimit)
        ReDim FrmF.FPT.Inn(FrmF.FPT.InnLimit)
        ReDim FrmF.FPT.Mult(FrmF.FPT.InnLimit)

        ' k counts checked cells, so selected codes pack into consecutive slots in the fixed order
        ' 6,7,8,4,5,2,3,1. For example, if only cells 29 and 26 are set, Inn(1)=4 and Inn(2)=1,
        ' and slots 3 to 8 keep the 0 left by ReDim.
        k = 0
        If Cells(31).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 6
        End If
        If Cells(32).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 7
        End If
        If Cells(33).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 8
        End If
        If Cells(29).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 4
        End If
        If Cells(30).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 5
        End If
        If Cells(27).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 2
        End If
        If Cells(28).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 3
        End If
        If Cells(26).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 1
        End If

        ' Resetting k to 8 starts the second group at slot 9 however many first-group cells were
        ' checked. Cells 131 to 138 map to the same code order.
        k = 8
        If Cells(131).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 6
        End If
        If Cells(132).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 7
        End If
        If Cells(133).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 8
        End If
        If Cells(134).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 4
        End If
        If Cells(135).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 5
        End If
        If Cells(136).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 2
        End If
        If Cells(137).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 3
        End If
        If Cells(138).ParagraphValues(0) Then
            k = k + 1
            FrmF.FPT.Inn(k) = 1
        End If

        ' Every term slot starts with a zero offset and a unit multiplier.
        For i = 1 To FrmF.FPT.InnLimit
            FrmF.FPT.Add(i) = 0
            FrmF.FPT.Mult(i) = 1
        Next

        FrmF.FPT.Azero = MathHelper.ReadDouble(Cells(51).ParagraphValues(0))
        ' A non-numeric cell falls back to the square root of pi/2, about 1.2533.
        If IsNumeric(Cells(71).ParagraphValues(0)) Then
            FrmF.ScaleFactor = MathHelper.ReadDouble(Cells(71).ParagraphValues(0))
        Else
            FrmF.ScaleFactor = Math.Sqrt(1.570796326794895)
        End If

        ' Marquardt algorithm: initial values and iteration control
        FrmF.Lambda = MathHelper.ReadDouble(Cells(46).ParagraphValues(0))
        FrmF.LambdaIncrease = MathHelper.ReadDouble(Cells(47).ParagraphValues(0))
        FrmF.LambdaDecrease = MathHelper.ReadDouble(Cells(48).ParagraphValues(0))
        FrmF.NashPhi = MathHelper.ReadDouble(Cells(49).ParagraphValues(0))
        ' The checks run in this order: Lambda, decrease, increase, NashPhi. The first value out
        ' of range sets its message and exits, so MaxIters, the display flags and the observation
        ' count are not set.
        If FrmF.Lambda < 0.000000001 Or FrmF.Lambda > 1000 Then
            FrmF.FormError = ReportSettings.MessageTexts(578)
            Exit Sub
        End If
        If FrmF.LambdaDecrease < 0.000000001 Or FrmF.LambdaDecrease > 1000 Then
            FrmF.FormError = ReportSettings.MessageTexts(579)
            Exit Sub
        End If
        If FrmF.LambdaIncrease < 0.000000001 Or FrmF.LambdaIncrease > 1000 Then
            FrmF.FormError = ReportSettings.MessageTexts(580)
            Exit Sub
        End If
        If FrmF.NashPhi < 0 Or FrmF.NashPhi > 100 Then
            FrmF.FormError = ReportSettings.MessageTexts(581)
            Exit Sub
        End If
        ' CInt rounds to the nearest integer, with halves going to the even number.
        FrmF.MaxIters = CInt(MathHelper.ReadDouble(Cells(50).ParagraphValues(0)))

        FrmF.ShowIters = CInt(Cells(56).ParagraphValues(0))
        FrmF.ShowRS = CInt(Cells(55).ParagraphValues(0))
        FrmF.ShowEstimation = CInt(Cells(53).ParagraphValues(0))
        FrmF.ShowHighPrecision = CInt(Cells(62).ParagraphValues(0))
        FrmF.ShowAOV = CInt(Cells(61).ParagraphValues(0))
        FrmF.ShowCorrs = CInt(Cells(57).ParagraphValues(0))
        FrmF.ShowResid = CInt(Cells(58).ParagraphValues(0))

        FrmF.FPT.Alpha = MathHelper.ReadDouble(Cells(54).ParagraphValues(0))
        ' The cell holds a confidence percentage, converted to a tail fraction. For example, 95
        ' gives (100-95)/100 = 0.05.
        FrmF.FPT.Alpha = (100 - FrmF.FPT.Alpha) / 100

        FrmF.ShowProbPlotRaw = CInt(Cells(91).ParagraphValues(0))
        FrmF.ShowFuncPlotRaw = CInt(Cells(107).ParagraphValues(0))
        FrmF.ShowResidPlotRaw = CInt(Cells(89).ParagraphValues(0))
        FrmF.FPT.NumFpts = CInt(MathHelper.ReadDouble(Cells(55).ParagraphValues(0)))
        If FrmF.FPT.YTransNo = 6 Then
            FrmF.ShowProbPlotTrans = 0
            FrmF.ShowResidPlotTrans = 0
            FrmF.ShowFuncPlotTrans = 0
        End If

        FrmF.FPT.NumParms = 0
        ' MaxBetas must already be set on FrmF, because the Beta, FBeta and FixedBound arrays are
        ' sized from it.
        ReDim FrmF.FPT.Beta(FrmF.MaxBetas)
        ReDim FrmF.FBeta(FrmF.MaxBetas)
        ReDim FrmF.FPT.FixedBound(FrmF.MaxBetas)

        FrmF.NumVars = 2
        ReDim FrmF.Vt(FrmF.NumVars)
        ' Vt(1) is X and Vt(2) is Y; index 0 is unused.
        FrmF.Vt(1).VarNo = FrmF.XVar : FrmF.Vt(2).VarNo = FrmF.YVar

        'Get the maximum number of ROWS in the dataset

        Lcode = CellWriter.GetCount()
        ' NumObs ends as the largest count among Y, X and Y again. For example, X with 40 rows and
        ' Y with 38 gives 40.
        NumObs = CellWriter.CountObservations(FrmF.YVar, Lcode)
        For j = 1 To FrmF.NumVars
            nobs = CellWriter.CountObservations(FrmF.Vt(j).VarNo, Lcode)
            If nobs > NumObs Then NumObs = nobs
        Next

        ' This replaces the LabX set earlier from GetVariableName. LabTranX keeps the earlier
        ' value.
        FrmF.FPT.LabX = ReportSettings.Columns(FrmF.XVar)
        FrmF.FPT.NumObs = NumObs

        ' With fewer than two rows there is too little data to fit, so the method stops with an
        ' error.
        If FrmF.FPT.NumObs < 2 Then
            FrmF.FormError = StringTable.GetString(924684)
            Exit Sub
        End If

        ' COUNTERS for convergence diagnostics
        FrmF.MaxIterLines = 50
        ' Iter gets slots 0 to 50, and the iteration counters restart at zero for each setup.
        ReDim FrmF.Iter(FrmF.MaxIterLines)
        FrmF.NumIterLines = 0 : FrmF.Iteration = 0

    End Sub

    ''' <summary>
    ''' Reads the output formats, the variable numbers, the percentiles and the lower and upper tail
    ''' levels. It converts each percentile and tail level into a z-value and stores matching copies
    ''' in FPT and FPTs.
    ''' </summary>
    Private Sub LoadFormatsAndVariables(ByRef FrmF As FitModels.CFitType)

        Dim k As Integer

        ' Output formats
        FrmF.FmtY = ValueFormatter.GetNumberFormat(Cells(97).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtX = ValueFormatter.GetNumberFormat(Cells(98).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtB = ValueFormatter.GetNumberFormat(Cells(99).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtSb = ValueFormatter.GetNumberFormat(Cells(100).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtR2 = ValueFormatter.GetNumberFormat(Cells(101).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtTS = ValueFormatter.GetNumberFormat(Cells(102).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtCI = ValueFormatter.GetNumberFormat(Cells(103).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtSS = ValueFormatter.GetNumberFormat(Cells(104).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtLm = ValueFormatter.GetNumberFormat(Cells(105).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtPr = ValueFormatter.GetNumberFormat(Cells(106).ParagraphValues(0), FrmF.Dbl)
        FrmF.FmtPct = ValueFormatter.GetNumberFormat(Cells(126).ParagraphValues(0), FrmF.Dbl)

        FrmF.VariableNames = CInt(Cells(52).ParagraphValues(0))

        ' Y and X variables
        FrmF.YVar = SpecParser.ReadFirstValue(1, Cells(1).ParagraphValues(0))
        FrmF.XVar = SpecParser.ReadFirstValue(1, Cells(3).ParagraphValues(0))

        ' Percentiles
        FrmF.NumPercentiles = StringSplitter.SplitValues(1, CStr(Cells(66).ParagraphValues(0)), FrmF.Percentile, 1.0E-14, 99.999999999999)
        ReDim FrmF.FPT.Z(FrmF.NumPercentiles)
        ReDim FrmF.FPTs.Z(FrmF.NumPercentiles)
        For k = 1 To FrmF.NumPercentiles
            ' Percentiles are divided by 100 before the quantile call. For example, 50 becomes
            ' 0.5.
            FrmF.FPT.Z(k) = NormalDistribution.ComputeNormalQuantile(FrmF.Percentile(k) / 100)
            FrmF.FPTs.Z(k) = FrmF.FPT.Z(k)
        Next

        ' The lower and upper tail cells hold percentages, so 2.5 becomes 0.025 before its z-value
        ' is computed.
        FrmF.FPT.AlphaL = MathHelper.ReadDouble(Cells(35).ParagraphValues(0)) / 100
        FrmF.FPT.AlphaU = MathHelper.ReadDouble(Cells(36).ParagraphValues(0)) / 100
        FrmF.FPT.Zlo = NormalDistribution.ComputeNormalQuantile(FrmF.FPT.AlphaL)
        FrmF.FPT.Zup = NormalDistribution.ComputeNormalQuantile(FrmF.FPT.AlphaU)
        FrmF.FPTs.Zlo = FrmF.FPT.Zlo
        FrmF.FPTs.Zup = FrmF.FPT.Zup

    End Sub

#End Region ' Estimate Setup for Model-fitting

End Class
End Namespace
