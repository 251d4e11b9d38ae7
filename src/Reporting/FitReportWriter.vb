' Reads a fit's settings from the indexed Sections records into a CFitType passed by reference,
' filling both its own fields and its FPT sub-record. The steps run in a fixed order: variable
' labels and transforms, the term-code layout chosen by the model class, search settings with
' range checks, display and plot switches, parameter arrays, then the observation count. A failed
' range or count check stores a message in FormError and returns at once, so every field set after
' that point keeps its earlier value; callers need to test FormError before using the result.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter
    ''' <summary>
    ''' Settings records addressed by fixed index; only the first entry of each record's Values is
    ''' read here.
    ''' </summary>
    Private Sections() As ReportTypes.CellRecord


    Private Sub LoadSettings(ByRef d As FitModels.CFitType)
        LoadDisplayFormats(d)
        d.FPT.YVar = d.YVar
        d.FPT.LabY = CellWriter.GetVariableName(d.VariableNames, 0.0R, 0, d.YVar)
        ' The stored value is shifted up by one before it indexes FuncSym, so a stored 0 selects
        ' FuncSym(1).
        d.FPT.YTransNo = Sections(2).Values(0) + 1
        d.FPT.LabTranY = ValueFormatter.ResolveLabel(0, d.FuncSym(d.FPT.YTransNo), StringTable.GetString(3922), d.FPT.LabY)
        d.FPT.XVar = d.XVar
        d.FPT.LabX = CellWriter.GetVariableName(d.VariableNames, 0.0R, 0, d.XVar)
        ' X always gets the fixed transform number 6, and its transformed label is just its plain
        ' label.
        d.FPT.XTransNo = 6 'X
        d.FPT.LabTranX = d.FPT.LabX

        ' Model class 1 fills one list of up to 16 term codes; class 2 fills two blocks of 8; any
        ' other value leaves the arrays and limits untouched.
        d.FPT.ModelClass = CInt(Sections(45).Values(0))
        Select Case d.FPT.ModelClass
            Case 1
                Dim Count As Integer

                d.FPT.InnLimit = 16
                d.FPT.InnNumerLimit = 16
                ' ReDim without Preserve gives fresh arrays, so every slot of Inn not filled below
                ' stays 0.
                ReDim d.FPT.Add(d.FPT.InnLimit)
                ReDim d.FPT.Inn(d.FPT.InnLimit)
                ReDim d.FPT.Mult(d.FPT.InnLimit)

                Count = 0

                ' Each set flag appends its code to the next free slot, so the order of these
                ' checks fixes the order in Inn; with only Sections(21) and Sections(16) set,
                ' Inn(1)=7 and Inn(2)=2 and the rest stay 0. There are 16 checks for 16 slots, so
                ' Count cannot pass InnLimit.
                If CBool(Sections(20).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 6
                End If
                If CBool(Sections(21).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 7
                End If
                If CBool(Sections(22).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 8
                End If
                If CBool(Sections(18).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 4
                End If
                If CBool(Sections(19).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 5
                End If
                If CBool(Sections(16).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 2
                End If
                If CBool(Sections(17).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 3
                End If
                If CBool(Sections(15).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 1
                End If

                If CBool(Sections(110).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 24
                End If
                If CBool(Sections(111).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 25
                End If
                If CBool(Sections(112).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 26
                End If
                If CBool(Sections(113).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 22
                End If
                If CBool(Sections(114).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 23
                End If
                If CBool(Sections(115).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 20
                End If
                If CBool(Sections(116).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 21
                End If
                If CBool(Sections(117).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 19
                End If
            Case 2
                Dim Count As Integer

                d.FPT.InnLimit = 16
                ' The numerator limit of 8 matches the first block, slots 1 to 8.
                d.FPT.InnNumerLimit = 8
                ReDim d.FPT.Add(d.FPT.InnLimit)
                ReDim d.FPT.Inn(d.FPT.InnLimit)
                ReDim d.FPT.Mult(d.FPT.InnLimit)

                Count = 0

                If CBool(Sections(42).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 6
                End If
                If CBool(Sections(43).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 7
                End If
                If CBool(Sections(44).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 8
                End If
                If CBool(Sections(40).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 4
                End If
                If CBool(Sections(41).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 5
                End If
                If CBool(Sections(38).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 2
                End If
                If CBool(Sections(39).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 3
                End If
                If CBool(Sections(37).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 1
                End If

                ' Count is forced to 8 so the second block always starts at slot 9, whatever the
                ' first block filled; if only three first-block flags were set, slots 4 to 8 stay
                ' 0.
                Count = 8

                If CBool(Sections(11).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 6
                End If
                If CBool(Sections(12).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 7
                End If
                If CBool(Sections(13).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 8
                End If
                If CBool(Sections(9).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 4
                End If
                If CBool(Sections(10).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 5
                End If
                If CBool(Sections(7).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 2
                End If
                If CBool(Sections(8).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 3
                End If
                If CBool(Sections(6).Values(0)) Then
                    Count = Count + 1
                    d.FPT.Inn(Count) = 1
                End If

        End Select
        ' Every slot from 1 to InnLimit starts with offset 0 and multiplier 1.
        For Var = 1 To d.FPT.InnLimit
            d.FPT.Add(Var) = 0.0R
            d.FPT.Mult(Var) = 1.0R
        Next

        d.FPT.Azero = MathHelper.ReadDouble(Sections(51).Values(0))
        If IsNumeric(Sections(71).Values(0)) Then
            ' A non-numeric entry falls back to a fixed default of about 1.2533.
            d.ScaleFactor = MathHelper.ReadDouble(Sections(71).Values(0))
        Else
            d.ScaleFactor = System.Math.Sqrt(1.570796326794895R)
        End If
        d.Lambda = MathHelper.ReadDouble(Sections(46).Values(0))
        d.LambdaIncrease = MathHelper.ReadDouble(Sections(47).Values(0))
        d.LambdaDecrease = MathHelper.ReadDouble(Sections(48).Values(0))
        d.NashPhi = MathHelper.ReadDouble(Sections(49).Values(0))

        ' Each of these four checks stops at the first bad value, so only one message is reported
        ' even if several settings are out of range.
        If d.Lambda < 1.0E-09 Or d.Lambda > 1000.0R Then
            d.FormError = ReportSettings.MessageTexts(578)
            Return
        End If
        If d.LambdaDecrease < 1.0E-09 Or d.LambdaDecrease > 1000.0R Then
            d.FormError = ReportSettings.MessageTexts(579)
            Return
        End If
        If d.LambdaIncrease < 1.0E-09 Or d.LambdaIncrease > 1000.0R Then
            d.FormError = ReportSettings.MessageTexts(580)
            Return
        End If
        If d.NashPhi < 0.0R Or d.NashPhi > 100.0R Then
            d.FormError = ReportSettings.MessageTexts(581)
            Return
        End If

        ' CInt rounds to the nearest integer with ties to even, so an entry of 20.5 gives 20
        ' iterations.
        d.MaxIters = CInt(MathHelper.ReadDouble(Sections(50).Values(0)))
        d.ShowPercentiles = CInt(Sections(65).Values(0))
        d.ShowNormalityTest = CInt(Sections(64).Values(0))
        d.ShowIters = CInt(Sections(56).Values(0))
        d.ShowRS = CInt(Sections(55).Values(0))
        ' The search display is always off, whatever the stored settings hold.
        d.ShowSearch = 0
        d.ShowEstimation = CInt(Sections(53).Values(0))
        d.ShowHighPrecision = CInt(Sections(62).Values(0))
        d.ShowAOV = CInt(Sections(61).Values(0))

        '
        ' Should any analysis be shown as normal?
        '
        d.ShowCorrs = CInt(Sections(57).Values(0))
        d.ShowResid = CInt(Sections(58).Values(0))

        '
        'Get PLOT INFO.
        '
        d.FPT.Alpha = MathHelper.ReadDouble(Sections(54).Values(0))
        ' The entry is a confidence percentage turned into a tail fraction: 95 becomes (100 - 95)
        ' / 100 = 0.05.
        d.FPT.Alpha = (100 - d.FPT.Alpha) / 100.0R

        d.StoreYhat = SpecParser.ReadFirstValue(0, Sections(83).Values(0))
        d.StoreResid = SpecParser.ReadFirstValue(0, Sections(84).Values(0))
        d.StoreLCL = SpecParser.ReadFirstValue(0, Sections(85).Values(0))
        d.StoreUCL = SpecParser.ReadFirstValue(0, Sections(86).Values(0))
        ' StoreFlag is the plain sum of the four store settings, e.g. 1 + 0 + 0 + 1 = 2 when
        ' fitted values and upper limits are stored.
        d.StoreFlag = d.StoreYhat + d.StoreResid + d.StoreLCL + d.StoreUCL

        '
        'CHECK FOR PLOTS
        '
        d.ShowProbPlotRaw = CInt(Sections(89).Values(0))
        d.ShowProbPlotTrans = CInt(Sections(90).Values(0))
        d.ShowFuncPlotRaw = CInt(Sections(59).Values(0))
        d.ShowFuncPlotTrans = CInt(Sections(60).Values(0))
        d.ShowResidPlotRaw = CInt(Sections(87).Values(0))
        d.ShowResidPlotTrans = CInt(Sections(88).Values(0))

        d.FPT.NumFpts = CInt(MathHelper.ReadDouble(Sections(55).Values(0)))
        ' When Y has the same transform number 6 that X always gets, the three transformed-scale
        ' plots are switched off even if requested.
        If d.FPT.YTransNo = 6 Then
            d.ShowProbPlotTrans = 0
            d.ShowResidPlotTrans = 0
            d.ShowFuncPlotTrans = 0
        End If

        ' The parameter arrays are rebuilt empty at size MaxBetas and the parameter count restarts
        ' at zero, so nothing carries over from a previous fit.
        d.FPT.NumParms = 0
        ReDim d.FPT.Beta(d.MaxBetas)
        ReDim d.FBeta(d.MaxBetas)
        ReDim d.FPT.FixedBound(d.MaxBetas)

        '
        'GET DATA.
        '

        d.NumVars = 2
        ' Slots 1 and 2 hold X and Y; slot 0 is left unused.
        ReDim d.Vt(d.NumVars)

        d.Vt(1).VarNo = d.XVar
        d.Vt(2).VarNo = d.YVar

        Dim Si As Integer = CellWriter.GetCount()
        ' The count starts from Y and then takes the larger count across both variables, so with
        ' 10 X values and 12 Y values NumObs becomes 12.
        Dim MinObs As Integer = CellWriter.CountObservations(d.YVar, Si)

        For Col = 1 To d.NumVars
            Dim eNow As Integer = CellWriter.CountObservations(d.Vt(Col).VarNo, Si)
            If eNow > MinObs Then MinObs = eNow
        Next
        ' The X label is replaced by the column name here, after LabTranX was already copied, so
        ' LabTranX keeps the label built earlier.
        d.FPT.LabX = ReportSettings.Columns(d.XVar)

        d.FPT.NumObs = MinObs
        ' Fewer than two observations ends the load with an error.
        If d.FPT.NumObs < 2 Then
            d.FormError = StringTable.GetString(924684)
            Return
        End If

        ' The iteration log is set up for 50 lines, and the line and iteration counters restart at
        ' zero for a new run.
        d.MaxIterLines = 50
        ReDim d.Iter(d.MaxIterLines)
        d.NumIterLines = 0
        d.Iteration = 0
    End Sub

End Class
End Namespace
