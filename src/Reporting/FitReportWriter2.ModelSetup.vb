' Fills a fit-description record from the report's input cells before a fit runs. It names the Y
' and X variables and their labels, encodes the chosen inner transformations for a given
' functional form, and reads the iteration and damping settings and the output and storage
' switches. It also sizes the parameter, variable and iteration arrays. If a damping setting is
' out of range or there are too few observations, it sets FormError and returns, leaving later
' fields unset, so callers should check FormError first.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter2
    Private Sub ConfigureFit(ByRef d As FitModels.CFitType)
        
        LoadFormatsAndVariables(d)
        d.FPT.YVar = d.YVar
        d.FPT.LabY = CellWriter.GetVariableName( _
            d.VariableNames, 0, 0, d.YVar)
        ' The cell holds a zero-based choice, so adding one gives the code used later. A stored 5
        ' becomes 6, the value that the plot check further down treats as no Y transformation.
        d.FPT.YTransNo = Cells(2).Values(0) + 1
        d.FPT.LabTranY = ValueFormatter.ResolveLabel( _
            0, d.FuncSym(d.FPT.YTransNo), StringTable.GetString(3922), _
            d.FPT.LabY)
        
        d.FPT.XVar = d.XVar
        d.FPT.LabX = CellWriter.GetVariableName( _
            d.VariableNames, 0, 0, d.XVar)
        ' X always gets code 6, and its transformed label is just its raw label, so only Y carries
        ' a transformation here.
        d.FPT.XTransNo = 6
        d.FPT.LabTranX = d.FPT.LabX
        
        'Setup the given model
        Select Case d.FPT.ModelClass
        Case 0
            'Given functional form
            
            'Setup function with only one kind of variable transformation
            d.FPT.InnLimit = 2
            ' ReDim to 2 gives indices 0 to 2, and slots 1 and 2 hold at most two inner terms.
            d.FPT.InnNumerLimit = 2
            ReDim d.FPT.Add(d.FPT.InnLimit)
            ReDim d.FPT.Inn(d.FPT.InnLimit)
            ReDim d.FPT.Mult(d.FPT.InnLimit)
            
            'Place the selected transformation into the model
            Dim i As Integer = 1
            Select Case d.iP1
            Case 1 : d.FPT.Inn(i) = 6 'Identity
            Case 2 : d.FPT.Inn(i) = 5 'Square
            Case 3 : d.FPT.Inn(i) = 4 'Log
            Case 4 : d.FPT.Inn(i) = 3 'Reciprocal
            Case 5 : d.FPT.Inn(i) = 2 'Root
            Case 6 : d.FPT.Inn(i) = 7 'Exponentiation
            Case 7 : d.FPT.Inn(i) = 1 'Sin
            Case 8 : d.FPT.Inn(i) = 8 'Cos
            End Select
            ' A second choice adds a second term. When it repeats the first kind, each code is the
            ' single-term code plus 18, so Log twice gives Inn(1)=4 and Inn(2)=22. A different
            ' kind reuses the single-term table, so iP1=1 and iP2=3 give 6 and 4.
            If d.iP2 > 0 Then
                'Quadratic or Cubic
                If d.iP2 = d.iP1 Then
                    'Detected a mixed quadratic
                    i = 2
                    Select Case d.iP2
                    Case 1 : d.FPT.Inn(i) = 24 'Identity
                    Case 2 : d.FPT.Inn(i) = 23 'Square
                    Case 3 : d.FPT.Inn(i) = 22 'Log
                    Case 4 : d.FPT.Inn(i) = 21 'Reciprocal
                    Case 5 : d.FPT.Inn(i) = 20 'Root
                    Case 6 : d.FPT.Inn(i) = 25 'Exponentiation
                    Case 7 : d.FPT.Inn(i) = 19 'Sin
                    Case 8 : d.FPT.Inn(i) = 26 'Cos
                    End Select
                Else
                    'Different kinds of variables
                    i = 2
                    Select Case d.iP2
                    Case 1 : d.FPT.Inn(i) = 6 'Identity
                    Case 2 : d.FPT.Inn(i) = 5 'Square
                    Case 3 : d.FPT.Inn(i) = 4 'Log
                    Case 4 : d.FPT.Inn(i) = 3 'Reciprocal
                    Case 5 : d.FPT.Inn(i) = 2 'Root
                    Case 6 : d.FPT.Inn(i) = 7 'Exponentiation
                    Case 7 : d.FPT.Inn(i) = 1 'Sin
                    Case 8 : d.FPT.Inn(i) = 8 'Cos
                    End Select
                End If
            End If
        Case 1
            'Might need to expand polynomial.
            'Might need to expand odd/even or trigonometrics.
        Case 2
            'Polynomial. Make sure that we do not have mixed powers
        End Select
        ' Each inner term starts with additive offset 0 and multiplier 1. This runs after the
        ' cases, so it applies whatever model class was chosen, and index 0 is not touched.
        For i As Integer = 1 To d.FPT.InnLimit
            d.FPT.Add(i) = 0
            d.FPT.Mult(i) = 1
        Next
        
        d.FPT.Azero = MathHelper.ReadDouble(Cells(51).Values(0))
        
        'Copy in advanced options
        If IsNumeric(Cells(71).Values(0)) Then
            d.ScaleFactor = MathHelper.ReadDouble(Cells(71).Values(0))
        Else
            ' This is used when cell 71 is not numeric, and the default is about 1.2533.
            d.ScaleFactor = Math.Sqrt(Math.PI / 2)
        End If
        d.Lambda = MathHelper.ReadDouble(Cells(46).Values(0))
        d.LambdaIncrease = MathHelper.ReadDouble(Cells(47).Values(0))
        d.LambdaDecrease = MathHelper.ReadDouble(Cells(48).Values(0))
        d.NashPhi = MathHelper.ReadDouble(Cells(49).Values(0))
        ' Each damping setting must lie in its range. The first failure stores its message and
        ' stops, so the later checks and settings are skipped.
        If d.Lambda < 0.000000001 Or d.Lambda > 1000 Then
            d.FormError = ReportSettings.MessageTexts(578)
            Exit Sub
        End If
        If d.LambdaDecrease < 0.000000001 Or d.LambdaDecrease > 1000 Then
            d.FormError = ReportSettings.MessageTexts(579)
            Exit Sub
        End If
        If d.LambdaIncrease < 0.000000001 Or d.LambdaIncrease > 1000 Then
            d.FormError = ReportSettings.MessageTexts(580)
            Exit Sub
        End If
        If d.NashPhi < 0 Or d.NashPhi > 100 Then
            d.FormError = ReportSettings.MessageTexts(581)
            Exit Sub
        End If
        d.MaxIters = MathHelper.ReadDouble(Cells(50).Values(0))
        d.ShowPercentiles = Cells(65).Values(0)
        d.ShowNormalityTest = Cells(64).Values(0)
        d.ShowIters = Cells(56).Values(0)
        d.ShowRS = Cells(55).Values(0)
        d.ShowSearch = Cells(167).Values(0)
        d.ShowEstimation = Cells(53).Values(0)
        d.ShowHighPrecision = Cells(62).Values(0)
        d.ShowAOV = Cells(61).Values(0)
        d.ShowCorrs = Cells(57).Values(0)
        d.ShowResid = Cells(58).Values(0)
        ' The cell holds a confidence percent, which becomes a tail fraction: 95 gives (100 - 95)
        ' / 100 = 0.05.
        d.FPT.Alpha = MathHelper.ReadDouble(Cells(54).Values(0))
        d.FPT.Alpha = (100 - d.FPT.Alpha) / 100
        
        'Check if need to store predicted and or residual values
        d.StoreYhat = SpecParser.ReadFirstValue( _
            0, Cells(83).Values(0))
        d.StoreResid = SpecParser.ReadFirstValue( _
            0, Cells(84).Values(0))
        d.StoreLCL = SpecParser.ReadFirstValue( _
            0, Cells(85).Values(0))
        d.StoreUCL = SpecParser.ReadFirstValue( _
            0, Cells(86).Values(0))
        ' This is the sum of the four store switches, so storing only predicted values and
        ' residuals, at 1 each, gives 2.
        d.StoreFlag = d.StoreYhat + d.StoreResid + d.StoreLCL + d.StoreUCL
        d.ShowProbPlotRaw = Cells(89).Values(0)
        d.ShowProbPlotTrans = Cells(90).Values(0)
        d.ShowFuncPlotRaw = Cells(59).Values(0)
        d.ShowFuncPlotTrans = Cells(60).Values(0)
        d.ShowResidPlotRaw = Cells(87).Values(0)
        d.ShowResidPlotTrans = Cells(88).Values(0)
        d.FPT.NumFpts = MathHelper.ReadDouble(Cells(55).Values(0))
        If d.FPT.YTransNo = 6 Then
            'Not currently available for one kind of plot if no transformation is present
            d.ShowProbPlotTrans = 0
            d.ShowResidPlotTrans = 0
            d.ShowFuncPlotTrans = 0
        End If
        
        ' The parameter count restarts at zero while the coefficient and bound arrays are sized to
        ' MaxBetas.
        d.FPT.NumParms = 0
        ReDim d.FPT.Beta(d.MaxBetas)
        ReDim d.FBeta(d.MaxBetas)
        ReDim d.FPT.FixedBound(d.MaxBetas)
        ' Two variables are stored in slots 1 and 2, X first and then Y.
        d.NumVars = 2
        ReDim d.Vt(d.NumVars)
        d.Vt(1).VarNo = d.XVar
        d.Vt(2).VarNo = d.YVar
        
        'Determine the maximum number of observations
        Dim NumObs As Integer
        Dim VarNo As Integer = CellWriter.GetCount()
        ' The count starts from Y, then keeps the largest count over both variables, so 30 X
        ' values and 28 Y values give NumObs 30.
        NumObs = CellWriter.CountObservations(d.YVar, _
            VarNo)
        Dim T1 As Integer
        For i As Integer = 1 To d.NumVars
            T1 = CellWriter.CountObservations(d.Vt(i).VarNo, _
                VarNo)
            If T1 > NumObs Then
                NumObs = T1
            End If
        Next i
        ' This replaces the X label set at the top, while LabTranX was copied earlier and keeps
        ' the first label.
        d.FPT.LabX = ReportSettings.Columns(d.XVar)
        d.FPT.NumObs = NumObs
        ' Fewer than two observations are rejected with an error before the iteration state is
        ' set.
        If d.FPT.NumObs < 2 Then
            d.FormError = StringTable.GetString(924684)
            Exit Sub
        End If
        
        'Starting values for iterations
        d.MaxIterLines = 50
        ReDim d.Iter(d.MaxIterLines)
        d.NumIterLines = 0
        d.Iteration = 0
        
    End Sub
End Class
End Namespace
