' Prepares a FitModels.CFitType record for a fit from the numbered Sections settings.
' InitializeFit first calls LoadDisplayFormats, which sets the formats, the X and Y columns, the
' percentile z-values and the interval z-values. InitializeFit then fills the inner-function
' codes, offsets, step parameters, display flags, array sizes and observation count. A failed
' check puts a message in FormError and returns at once, so callers must test FormError, and
' fields after the failing check keep their earlier values.
Namespace Reporting
Partial Friend NotInheritable Class FitReportWriter

#Region "InitializeFit"
    '     ------------------------------------------------------------
    '     Subroutine InitializeFit( FittingVars)
    '
    '     Purpose
    '       To initialize the fit fields.
    '     The model:
    '           Y = {fn[Add(1)+B(1)*fn[Add(2)+B(2)*fn[...+B(Inn(Num-1))*
    '                       fn[Add(Inn(Num))+B(Inn(Num))*fn[X]]... |: Num= 1..Ninn
    '
    Private Sub InitializeFit(ByRef FittingVars As FitModels.CFitType)
        Dim Num, I, J, Max, K As Integer

        ' This must run first, because it sets YVar, XVar and VariableNames, which the label lines
        ' below read.
        LoadDisplayFormats(FittingVars)

        With FittingVars

            .FPT.YVar = .YVar
            .FPT.LabY = CellWriter.GetVariableName(.VariableNames, 0, 0, .YVar)
            ' Transform 6 is set here and not changed again in this routine, so the YTransNo = 6
            ' test further down always holds and clears the transformed-plot flags.
            .FPT.YTransNo = 6
            .FPT.LabTranY = ValueFormatter.ResolveLabel(0, .FuncSym(.FPT.YTransNo), StringTable.GetString(3922), .FPT.LabY)

            .FPT.XVar = .XVar
            .FPT.LabX = CellWriter.GetVariableName(.VariableNames, 0, 0, .XVar)
            .FPT.XTransNo = 6
            .FPT.LabTranX = .FPT.LabX
            .FPT.ModelClass = 2
            .FPT.InnLimit = 16
            .FPT.InnNumerLimit = 8
            ReDim .FPT.Add(.FPT.InnLimit)
            ReDim .FPT.Inn(.FPT.InnLimit)
            ReDim .FPT.Mult(.FPT.InnLimit)

            Num = 0
            ' Each enabled option appends its inner code at the next slot, starting at 1, so
            ' Inn(1..8) follows the order of these tests rather than the section numbers. For
            ' example, if only sections 33 and 26 are set, Inn(1)=8 and Inn(2)=1.
            If Sections(31).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 6
            If Sections(32).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 7
            If Sections(33).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 8
            If Sections(29).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 4
            If Sections(30).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 5
            If Sections(27).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 2
            If Sections(28).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 3
            If Sections(26).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 1

            'Fix inners
            Num = 8
            ' Restarting at 8 puts the second group in slots 9..16 whatever the first group
            ' filled. Unused slots in either group keep the 0 given by ReDim, and InnLimit of 16
            ' is exactly the two groups of 8.
            If Sections(131).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 6
            If Sections(132).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 7
            If Sections(133).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 8
            If Sections(134).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 4
            If Sections(135).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 5
            If Sections(136).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 2
            If Sections(137).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 3
            If Sections(138).ParagraphValues(0) Then Num = Num + 1 : .FPT.Inn(Num) = 1

            'Set the additive and multiplicative offsets to 0 and 1
            For Num = 1 To .FPT.InnLimit
                ' Index 0 is skipped, so Add(0) and Mult(0) keep their ReDim default of 0.
                .FPT.Add(Num) = 0
                .FPT.Mult(Num) = 1
            Next

            .FPT.Azero = MathHelper.ReadDouble(Sections(51).ParagraphValues(0))

            'Read ZERO, scale and ratio parameters
            If IsNumeric(Sections(71).ParagraphValues(0)) Then
                .ScaleFactor = MathHelper.ReadDouble(Sections(71).ParagraphValues(0))
            Else
                ' The default is sqrt(pi/2), about 1.2533, used when the setting is blank or not
                ' numeric.
                .ScaleFactor = System.Math.Sqrt(1.570796326794895)
            End If

            .Lambda = MathHelper.ReadDouble(Sections(46).ParagraphValues(0))
            .LambdaIncrease = MathHelper.ReadDouble(Sections(47).ParagraphValues(0))
            .LambdaDecrease = MathHelper.ReadDouble(Sections(48).ParagraphValues(0))
            .NashPhi = MathHelper.ReadDouble(Sections(49).ParagraphValues(0))

            ' Lambda and its two factors must each lie in [1e-9, 1000], and NashPhi in [0, 100].
            ' The checks run in this order and the first failure decides the message.
            If .Lambda < 0.000000001 Or .Lambda > 1000 Then
                .FormError = ReportSettings.MessageTexts(578)
                Exit Sub
            End If
            If .LambdaDecrease < 0.000000001 Or .LambdaDecrease > 1000 Then
                .FormError = ReportSettings.MessageTexts(579)
                Exit Sub
            End If
            If .LambdaIncrease < 0.000000001 Or .LambdaIncrease > 1000 Then
                .FormError = ReportSettings.MessageTexts(580)
                Exit Sub
            End If
            If .NashPhi < 0 Or .NashPhi > 100 Then
                .FormError = ReportSettings.MessageTexts(581)
                Exit Sub
            End If

            ' These reads happen only after the range checks pass.
            .MaxIters = MathHelper.ReadDouble(Sections(50).ParagraphValues(0))
            .ShowIters = Sections(56).ParagraphValues(0)
            .ShowRS = Sections(55).ParagraphValues(0)
            .ShowEstimation = Sections(53).ParagraphValues(0)
            .ShowHighPrecision = Sections(62).ParagraphValues(0)
            .ShowAOV = Sections(61).ParagraphValues(0)
            .ShowCorrs = Sections(57).ParagraphValues(0)
            .ShowResid = Sections(58).ParagraphValues(0)

            .FPT.Alpha = MathHelper.ReadDouble(Sections(54).ParagraphValues(0))
            ' The setting is a percentage that is turned into a tail fraction, e.g. 95 gives
            ' (100-95)/100 = 0.05.
            .FPT.Alpha = (100 - .FPT.Alpha) / 100

            .ShowProbPlotRaw = Sections(91).ParagraphValues(0)
            .ShowFuncPlotRaw = Sections(107).ParagraphValues(0)
            .ShowResidPlotRaw = Sections(89).ParagraphValues(0)

            ' Section 55 is also read as ShowRS above. CInt rounds half to even, e.g. 2.5 becomes
            ' 2.
            .FPT.NumFpts = CInt(MathHelper.ReadDouble(Sections(55).ParagraphValues(0)))

            If .FPT.YTransNo = 6 Then
                .ShowProbPlotTrans = 0
                .ShowResidPlotTrans = 0
                .ShowFuncPlotTrans = 0
            End If
            .FPT.NumParms = 0

            'DimType: set dimensions
            ReDim .FPT.Beta(.MaxBetas), .FBeta(.MaxBetas), .FPT.FixedBound(.MaxBetas)

            ' Vt(1) is X and Vt(2) is Y, while Vt(0) stays unused.
            .NumVars = 2
            ReDim .Vt(.NumVars)

            .Vt(1).VarNo = .XVar
            .Vt(2).VarNo = .YVar

            ' The length is the largest count among Y and the entries of Vt, e.g. X with 40 values
            ' and Y with 38 gives 40.
            Max = CellWriter.GetCount()

            'Find length of data set
            I = CellWriter.CountObservations(.YVar, Max)

            For K = 1 To .NumVars
                J = CellWriter.CountObservations(.Vt(K).VarNo, Max)
                If J > I Then I = J
            Next

            ' This replaces the label from GetVariableName with the column name. LabTranX, copied
            ' earlier, keeps the old label.
            .FPT.LabX = ReportSettings.Columns(.XVar)

            .FPT.NumObs = I

            'Look for errors in SPEC's
            If .FPT.NumObs < 2 Then .FormError = StringTable.GetString(924684) : Exit Sub

            'Iter store required columns by Iteration #
            .MaxIterLines = 50
            ' Iter has room for indices 0..50, and both counters start at 0 for a fresh run.
            ReDim .Iter(.MaxIterLines)
            .NumIterLines = 0
            .Iteration = 0

        End With
    End Sub
#End Region

    ''' <summary>
    ''' Reads eleven display formats, the variable names and the Y and X column choices. It then
    ''' turns the percentile list and the two interval percentages into standard normal quantiles,
    ''' copying them into both FPT and FPTs.
    ''' </summary>
    Private Sub LoadDisplayFormats(ByRef d As FitModels.CFitType)
        Dim I As Integer

        With d
            .FmtY = ValueFormatter.GetFormat(Sections(97).ParagraphValues(0), .Dbl)
            .FmtX = ValueFormatter.GetFormat(Sections(98).ParagraphValues(0), .Dbl)
            .FmtB = ValueFormatter.GetFormat(Sections(99).ParagraphValues(0), .Dbl)
            .FmtSb = ValueFormatter.GetFormat(Sections(100).ParagraphValues(0), .Dbl)
            .FmtR2 = ValueFormatter.GetFormat(Sections(101).ParagraphValues(0), .Dbl)
            .FmtTS = ValueFormatter.GetFormat(Sections(102).ParagraphValues(0), .Dbl)
            .FmtCI = ValueFormatter.GetFormat(Sections(103).ParagraphValues(0), .Dbl)
            .FmtSS = ValueFormatter.GetFormat(Sections(104).ParagraphValues(0), .Dbl)
            .FmtLm = ValueFormatter.GetFormat(Sections(105).ParagraphValues(0), .Dbl)
            .FmtPr = ValueFormatter.GetFormat(Sections(106).ParagraphValues(0), .Dbl)
            .FmtPct = ValueFormatter.GetFormat(Sections(126).ParagraphValues(0), .Dbl)
            .VariableNames = Sections(52).ParagraphValues(0)

            .YVar = SpecParser.ReadFirstValue(1, Sections(1).ParagraphValues(0))
            .XVar = SpecParser.ReadFirstValue(1, Sections(3).ParagraphValues(0))

            '  Bounds are 0.00000000000001 and 99.999999999999
            .NumPercentiles = StringSplitter.ListSelectionsR(1, Sections(66).ParagraphValues(0), .Percentile, 0.00000000000001, 99.999999999999)

            ReDim .FPT.Z(.NumPercentiles), .FPTs.Z(.NumPercentiles)

            For I = 1 To .NumPercentiles
                ' The percent is made a probability first, e.g. 97.5 gives 0.975 and a z-value of
                ' about 1.96.
                .FPT.Z(I) = NormalDistribution.ComputeNormalQuantile(.Percentile(I) / 100)
                .FPTs.Z(I) = .FPT.Z(I)
            Next

            ' These percentages are divided by 100 with no range check, e.g. 2.5 gives 0.025 and
            ' Zlo of about -1.96.
            .FPT.AlphaL = MathHelper.ReadDouble(Sections(35).ParagraphValues(0)) / 100
            .FPT.AlphaU = MathHelper.ReadDouble(Sections(36).ParagraphValues(0)) / 100
            .FPT.Zlo = NormalDistribution.ComputeNormalQuantile(.FPT.AlphaL)
            .FPT.Zup = NormalDistribution.ComputeNormalQuantile(.FPT.AlphaU)

            '************************************************************************
            '*       Additional FProbPlot variables for STATS/ MODELS                *
            '************************************************************************

            .FPTs.Zlo = .FPT.Zlo
            ' FPTs receives the same interval z-values as FPT, as it did for the percentile
            ' z-values.
            .FPTs.Zup = .FPT.Zup

        End With
    End Sub

End Class

End Namespace
