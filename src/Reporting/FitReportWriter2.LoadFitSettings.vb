' Fills the fit descriptor d from the dialog's cell values before a fit is run. It sets labels and
' transform numbers for the Y and X variables, the model class and its ordered term codes, and the
' lambda settings, which are range-checked. It then sets the display and storage flags, sizes the
' parameter and variable arrays, and counts observations. A failed check puts a message in
' d.FormError and returns at once, so every field set after that check keeps its earlier value.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2

    Private Sub LoadFitSettings(ByRef d As FitModels.CFitType)
        Dim k As Integer
        Dim m As Integer
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim p As Integer
        Dim Vtos As Integer
        ' Runs before any of d's variable fields are read below, so it must stay first.
        LoadFormatsAndVariables(d)

        d.FPT.YVar = d.YVar
        d.FPT.LabY = CellWriter.GetVariableName(d.VariableNames, 0, 0, d.YVar)
        ' Cell 2 holds a zero-based choice, and adding 1 gives the transform number used to index
        ' FuncSym; for example, choice 5 gives 6, which later clears the transformed-plot flags.
        d.FPT.YTransNo = Cells(2).Values(0) + 1
        d.FPT.LabTranY = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.YTransNo) _
             , StringTable.GetString(3922), d.FPT.LabY)
        d.FPT.XVar = d.XVar
        d.FPT.LabX = CellWriter.GetVariableName(d.VariableNames, 0, 0, d.XVar)

        ' Set default values for fit parameters
        d.FPT.XTransNo = 6
        d.FPT.LabTranX = d.FPT.LabX
        d.FPT.ModelClass = Cells(45).Values(0)
        ' Class 0 leaves InnLimit and the Add, Inn and Mult arrays as they were, so the loop after
        ' this Select uses whatever InnLimit already held.
        Select Case d.FPT.ModelClass
            Case 0
            Case 1
                d.FPT.InnLimit = 16
                d.FPT.InnNumerLimit = 16
                ReDim d.FPT.Add(d.FPT.InnLimit), d.FPT.Inn(d.FPT.InnLimit), d.FPT.Mult(d.FPT.InnLimit)
                ' k counts checked boxes, and each checked cell appends its code in this fixed
                ' order, so Inn(1..k) is packed and later slots stay 0 from ReDim; for example, if
                ' only cells 21 and 16 are checked, then Inn(1)=7 and Inn(2)=2. At most 14 codes
                ' fit under InnLimit 16, and slot 0 is unused.
                k = 0
                If Cells(20).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 6
                End If
                If Cells(21).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 7
                End If
                If Cells(22).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 8
                End If
                If Cells(18).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 4
                End If
                If Cells(19).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 5
                End If
                If Cells(16).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 2
                End If
                If Cells(17).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 3
                End If
                If Cells(15).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 1
                End If
                If Cells(110).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 24
                End If
                If Cells(111).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 25
                End If
                If Cells(112).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 26
                End If
                If Cells(113).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 22
                End If
                If Cells(114).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 23
                End If
                If Cells(115).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 20
                End If
                If Cells(116).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 21
                End If
                If Cells(117).Values(0) Then
                    k = k + 1
                    d.FPT.Inn(k) = 19
                End If
            Case 2
                d.FPT.InnLimit = 16
                d.FPT.InnNumerLimit = 8
                ReDim d.FPT.Add(d.FPT.InnLimit), d.FPT.Inn(d.FPT.InnLimit), d.FPT.Mult(d.FPT.InnLimit)
                ' Two groups of eight boxes fill separate halves of Inn: the first fills slots 1
                ' to 8, matching InnNumerLimit 8, and the second fills slots 9 to 16.
                p = 0
                If Cells(42).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 6
                End If
                If Cells(43).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 7
                End If
                If Cells(44).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 8
                End If
                If Cells(40).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 4
                End If
                If Cells(41).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 5
                End If
                If Cells(38).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 2
                End If
                If Cells(39).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 3
                End If
                If Cells(37).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 1
                End If

                ' p restarts at 8 so the second group always begins at slot 9, however many
                ' first-group boxes were checked; for example, if only cells 43 and 12 are
                ' checked, then Inn(1)=7, Inn(9)=7 and slots 2 to 8 stay 0.
                p = 8
                If Cells(11).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 6
                End If
                If Cells(12).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 7
                End If
                If Cells(13).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 8
                End If
                If Cells(9).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 4
                End If
                If Cells(10).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 5
                End If
                If Cells(7).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 2
                End If
                If Cells(8).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 3
                End If
                If Cells(6).Values(0) Then
                    p = p + 1
                    d.FPT.Inn(p) = 1
                End If
        End Select
        ' Every slot starts with offset 0 and multiplier 1, so neither Add nor Mult changes a term
        ' until it is set elsewhere.
        For i = 1 To d.FPT.InnLimit
            d.FPT.Add(i) = 0.0#
            d.FPT.Mult(i) = 1.0#
        Next i
        d.FPT.Azero = MathHelper.ReadDouble(Cells(51).Values(0))
        ' A non-numeric entry falls back to a fixed default instead of failing.
        If IsNumeric(Cells(71).Values(0)) Then
            d.ScaleFactor = MathHelper.ReadDouble(Cells(71).Values(0))
        Else
            d.ScaleFactor = Math.Sqrt(1.570796326794895)
        End If
        d.Lambda = MathHelper.ReadDouble(Cells(46).Values(0))
        d.LambdaIncrease = MathHelper.ReadDouble(Cells(47).Values(0))
        d.LambdaDecrease = MathHelper.ReadDouble(Cells(48).Values(0))
        d.NashPhi = MathHelper.ReadDouble(Cells(49).Values(0))
        ' Lambda, LambdaDecrease and LambdaIncrease must each lie between 1e-9 and 1000, and
        ' NashPhi between 0 and 100. The first value out of range sets its own message and stops
        ' the method; for example, a lambda of 0 fails here.
        If (d.Lambda < 0.000000001) Or (d.Lambda > 1000.0#) Then
            d.FormError = ReportSettings.MessageTexts(578)
            Exit Sub
        End If
        If (d.LambdaDecrease < 0.000000001) Or (d.LambdaDecrease > 1000.0#) Then
            d.FormError = ReportSettings.MessageTexts(579)
            Exit Sub
        End If
        If (d.LambdaIncrease < 0.000000001) Or (d.LambdaIncrease > 1000.0#) Then
            d.FormError = ReportSettings.MessageTexts(580)
            Exit Sub
        End If
        If (d.NashPhi < 0.0#) Or (d.NashPhi > 100.0#) Then
            d.FormError = ReportSettings.MessageTexts(581)
            Exit Sub
        End If

        d.MaxIters = MathHelper.ReadDouble(Cells(50).Values(0))
        d.ShowPercentiles = Cells(65).Values(0)
        d.ShowNormalityTest = Cells(64).Values(0)

        d.ShowIters = Cells(56).Values(0)
        d.ShowRS = Cells(55).Values(0)
        d.ShowSearch = 0
        d.ShowEstimation = Cells(53).Values(0)
        d.ShowHighPrecision = Cells(62).Values(0)
        d.ShowAOV = Cells(61).Values(0)
        d.ShowCorrs = Cells(57).Values(0)
        d.ShowResid = Cells(58).Values(0)
        d.FPT.Alpha = MathHelper.ReadDouble(Cells(54).Values(0))
        ' Cell 54 is a percentage, and it becomes its complement as a fraction; for example, 95
        ' gives 0.05.
        d.FPT.Alpha = (100.0# - d.FPT.Alpha) / 100.0#
        d.StoreYhat = SpecParser.ReadFirstValue(0, Cells(83).Values(0))
        d.StoreResid = SpecParser.ReadFirstValue(0, Cells(84).Values(0))
        d.StoreLCL = SpecParser.ReadFirstValue(0, Cells(85).Values(0))
        d.StoreUCL = SpecParser.ReadFirstValue(0, Cells(86).Values(0))
        ' The four store values are summed, so StoreFlag is zero when all four are zero.
        d.StoreFlag = d.StoreYhat + d.StoreResid + d.StoreLCL + d.StoreUCL

        d.ShowProbPlotRaw = Cells(89).Values(0)
        d.ShowProbPlotTrans = Cells(90).Values(0)
        d.ShowFuncPlotRaw = Cells(59).Values(0)
        d.ShowFuncPlotTrans = Cells(60).Values(0)
        d.ShowResidPlotRaw = Cells(87).Values(0)
        d.ShowResidPlotTrans = Cells(88).Values(0)

        d.FPT.NumFpts = MathHelper.ReadDouble(Cells(55).Values(0))
        ' Transform number 6 clears the three transformed-plot flags whatever the user chose.
        If d.FPT.YTransNo = 6 Then
            d.ShowProbPlotTrans = 0
            d.ShowResidPlotTrans = 0
            d.ShowFuncPlotTrans = 0
        End If
        ' Initialize the fit parameters
        d.FPT.NumParms = 0 ' Total number of paramters in function
        ' NumParms restarts at 0, and Beta, FBeta and FixedBound are sized with indices 0 to
        ' MaxBetas.
        ReDim d.FPT.Beta(d.MaxBetas), d.FBeta(d.MaxBetas)
        ReDim d.FPT.FixedBound(d.MaxBetas)

        ' Vt holds X in slot 1 and Y in slot 2, with slot 0 unused.
        d.NumVars = 2
        ReDim d.Vt(d.NumVars)
        d.Vt(1).VarNo = d.XVar
        d.Vt(2).VarNo = d.YVar

        ' m ends as the largest observation count among Y and both Vt entries; for example, X with
        ' 40 values and Y with 38 gives 40. Y is counted twice, which does not change the maximum.
        Vtos = CellWriter.GetCount()
        m = CellWriter.CountObservations(d.YVar, Vtos)
        For j = 1 To d.NumVars
            n = CellWriter.CountObservations(d.Vt(j).VarNo, Vtos)
            If n > m Then
                m = n
            End If
        Next 'j

        ' This replaces the X label set from GetVariableName, while LabTranX keeps the earlier
        ' label.
        d.FPT.LabX = ReportSettings.Columns(d.XVar)
        d.FPT.NumObs = m

        ' A fit needs at least two observations.
        If d.FPT.NumObs < 2 Then
            d.FormError = StringTable.GetString(924684)
            Exit Sub
        End If

        ' The iteration log holds indices 0 to 50, and both counters restart for a new run.
        d.MaxIterLines = 50
        ReDim d.Iter(d.MaxIterLines)
        d.NumIterLines = 0
        d.Iteration = 0
    End Sub
End Class
End Namespace
