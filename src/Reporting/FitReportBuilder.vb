Namespace Reporting

    ''' <summary>
    ''' General curve fit (procedure 177): Y on X by a model of up to ten parameters A to J, for each
    ''' level of a group variable. Model 0 is the formula typed in X and A to J; models 1 to 39 are
    ''' those FitModelInitializer.SetupFitModel sets up, whose formulas are hidden entries, so a run
    ''' of one stops at its formula's message. SetupFitModel names the parameters, binds their bounds
    ''' and start values (and seeds those of the models 1 to 39); each group is fitted by
    ''' Levenberg-Marquardt least squares and reported by the curve fit's sections
    ''' (MichaelisMenten.WriteSection: iterations, estimates, analysis of variance, correlations of
    ''' the estimates, predicted values and residuals) and its function plot (ShowCurvePlot).
    ''' </summary>
    Friend NotInheritable Class FitReportBuilder

        ''' <summary>
        ''' Sentinel for "no value": FormulaValue results and error sums are compared against it,
        ''' and it also marks an undefined R2.
        ''' </summary>
        Private Const Missing As Double = -1.7E+308

        ''' <summary>
        ''' Settings, shared across groups, that are read from the cells; LoadGroups adds the group
        ''' count, the group labels and the data range for the plot.
        ''' </summary>
        Private _fit As FitModels.CFitType
        ''' <summary>
        ''' One entry per group level, indexed from 1; element 0 stays unused.
        ''' </summary>
        Private _groups() As FitModels.CFGroupType
        Private _labels() As String
        Private _header As ReportTypes.HeType
        Private _rulers() As ReportTypes.RulerType

        ''' <summary>
        ''' Order matters: the settings are read and checked first, then the report is begun, the
        ''' groups are loaded, each group is set up and fitted, and only after every group succeeds
        ''' are the sections and the plot written.
        ''' </summary>
        Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
            ' Any runtime error in the body jumps to Failed, which resets the cursor and shows the
            ' fatal error instead of a partial report.
            On Error GoTo Failed
            ValueTools.LoadLabels(procedureId, _labels)
            CellWriter.RefreshNames()
            With _fit
                ' A value below 1 means no variable was chosen; GVar may be 0, which LoadGroups
                ' treats as "no grouping".
                .YVar = SpecParser.ReadFirstValue(0, CStr(cells(1).Values(0)))
                .XVar = SpecParser.ReadFirstValue(0, CStr(cells(3).Values(0)))
                .GVar = SpecParser.ReadFirstValue(0, CStr(cells(92).Values(0)))
                If .YVar < 1 Or .XVar < 1 Then
                    MsgBox(StringTable.GetString(1119044))
                    Exit Sub
                End If
                .FPT.ModelType = CInt(MathHelper.ReadDouble(cells(31).Values(0)))
                .FPT.Model = Trim(CStr(cells(32).Values(0)))
                ' Matches the ten parameter slots A to J filled below.
                .MaxBetas = 10
                ' Parameter j: its start value in cell 100 + j, its bounds in 110 + j and 120 + j;
                ' a blank start is the model's own, blank bounds none.
                ReDim .Bound(10)
                ReDim .FPT.SV(10)
                For j As Integer = 1 To 10
                    ' Chr(64 + j) gives "A" for j = 1 through "J" for j = 10.
                    .Bound(j).Parm = Chr(64 + j)
                    ' Blank bounds become -1E9 and 1E9, so a blank side clamps nothing in
                    ' practice.
                    .Bound(j).Lower = If(Trim(CStr(cells(110 + j).Values(0))) = "", -1000000000.0, MathHelper.ReadDouble(cells(110 + j).Values(0)))
                    .Bound(j).Upper = If(Trim(CStr(cells(120 + j).Values(0))) = "", 1000000000.0, MathHelper.ReadDouble(cells(120 + j).Values(0)))
                    .FPT.SV(j) = Trim(CStr(cells(100 + j).Values(0)))
                    ' StartFlag records whether a start value was typed (1) or left blank (0);
                    ' Start is read from the same text either way.
                    .Bound(j).StartFlag = If(.FPT.SV(j) = "", 0, 1)
                    .Bound(j).Start = MathHelper.ReadDouble(.FPT.SV(j))
                Next
                .Lambda = MathHelper.ReadDouble(cells(11).Values(0))
                .LambdaIncrease = MathHelper.ReadDouble(cells(12).Values(0))
                .LambdaDecrease = MathHelper.ReadDouble(cells(13).Values(0))
                ' Each failing check overwrites FormError, so when several lambda settings are out
                ' of range only the last one's message is shown.
                If .Lambda < 0.000000001 Or .Lambda > 1000.0 Then .FormError = ReportSettings.MessageTexts(578)
                If .LambdaIncrease <= 1 Or .LambdaIncrease > 1000.0 Then .FormError = ReportSettings.MessageTexts(579)
                If .LambdaDecrease < 0.000000001 Or .LambdaDecrease >= 1 Then .FormError = ReportSettings.MessageTexts(580)
                .MaxIters = CInt(MathHelper.ReadDouble(cells(15).Values(0)))
                .FPT.Azero = MathHelper.ReadDouble(cells(16).Values(0))
                .Alpha = MathHelper.ReadDouble(cells(20).Values(0))
                ' With Alpha 0.05 this gives "95%"; with 0.025 it gives "97.5%".
                .CLAlpha = Format(100 * (1 - .Alpha), "0.##") & "%"
                .ShowMLE = CInt(cells(5).Values(0))
                .ShowAOV = CInt(cells(10).Values(0))
                .ShowIters = CInt(cells(22).Values(0))
                .ShowCorrs = CInt(cells(23).Values(0))
                .ShowResid = CInt(cells(24).Values(0))
                .ShowFuncPlotRaw = CInt(cells(25).Values(0))
                .FPT.LabY = ProcedureSteps.VariableName(.YVar)
                .FPT.LabX = ProcedureSteps.VariableName(.XVar)
                .FPT.LabTranY = .FPT.LabY
                .FPT.LabTranX = .FPT.LabX
                .FPT.YTransNo = 6
                .FPT.XTransNo = 6
                .FPT.FuncType = 1
                .GVarName = ProcedureSteps.VariableName(.GVar)
            End With
            ' Setting errors stop the run before BeginReport, so no report is started.
            If Len(_fit.FormError) > 0 Then GoTo ShowMessage

            ProcedureSteps.BeginReport(panel, _header, _rulers)
            LoadGroups()
            ' No usable rows means zero groups, which is reported as an error rather than
            ' producing an empty report.
            If _fit.NGrps = 0 Then _fit.FormError = ReportSettings.MessageTexts(588)
            If Len(_fit.FormError) > 0 Then GoTo ShowMessage
            For g As Integer = 1 To _fit.NGrps
                FitModelInitializer.SetupFitModel(_fit, _groups(g))
                ' SetupFitModel reports its problems in FPT.FormError; copying that into FormError
                ' lets one check cover both.
                If Len(_fit.FPT.FormError) > 0 Then _fit.FormError = _fit.FPT.FormError
                If Len(_fit.FormError) > 0 Then GoTo ShowMessage
                With _groups(g)
                    .Alpha = _fit.Alpha
                    .BName0 = .BName
                    ' Only model 0 takes the typed formula and copies the start values into Beta
                    ' here; the other models get both from SetupFitModel.
                    If _fit.FPT.ModelType = 0 Then
                        .Mdl = _fit.FPT.Model
                        FitModelInitializer.CopyStartValues(_groups(g), .Beta)
                    End If
                End With
                ' FitGroup reports failure through _fit.FormError, so the first failing group
                ' stops the whole run.
                FitGroup(_groups(g))
                If Len(_fit.FormError) > 0 Then GoTo ShowMessage
            Next

            _header.Ptt.Title = _labels(1)
            _header.Ptt.Line1a = "Model"
            ' The model line uses group 1's formula; at least one group exists because NGrps 0 was
            ' rejected above.
            _header.Ptt.Line1b = _fit.FPT.LabY & " = " & _groups(1).Mdl
            ReDim _fit.SectionList(0)
            Dim sections As New FENBEFEN.MichaelisMenten
            For g As Integer = 1 To _fit.NGrps
                ' Each listed section is written per group, in this order, unless its Show flag is
                ' 0; the And/OrElse precedence pairs each section number with its own flag.
                For Each section As Integer In {1, 3, 4, 5, 6}
                    If section = 1 And _fit.ShowIters = 0 OrElse section = 3 And _fit.ShowMLE = 0 OrElse section = 4 And _fit.ShowAOV = 0 OrElse section = 5 And _fit.ShowCorrs = 0 OrElse section = 6 And _fit.ShowResid = 0 Then Continue For
                    ' Passing a copy keeps the loop counter g safe even if the parameter is ByRef.
                    Dim group As Integer = g
                    sections.WriteSection(section, group, _fit, _groups, _header, _rulers)
                Next
            Next
            If _fit.ShowFuncPlotRaw <> 0 Then
                _fit.FPT.Labels.T = _labels(1)
                _fit.FPT.Labels.Y = _fit.FPT.LabY
                _fit.FPT.Labels.X = _fit.FPT.LabX
                _fit.FPT.Labels.G = _fit.GVarName
                sections.ShowCurvePlot(_fit, _groups, "", panel)
                ReportPrinter.WritePictureSection(_fit.FPT.NumPlots, "Plots", 17, 18, 1, _fit.WmfName, _fit.SectionCount, _labels, _rulers, _fit.SectionList, _header)
            End If
            ReportPrinter.WriteSectionBreaks(_header)
            ProcedureSteps.EndReport(panel, _header)
            Exit Sub

' Reached for input or fit errors; the report may already have been begun.
ShowMessage:
            Cursor.Current = Cursors.Default
            MsgBox(_fit.FormError)
            Exit Sub

Failed:
            Cursor.Current = Cursors.Default
            StringSplitter.ShowFatalError()
            ReportPrinter.RefreshPageDisplay(True)
        End Sub

        ''' <summary>
        ''' The rows the filter allows with numeric Y and X (and a group value, where a group
        ''' variable is chosen) into the groups' data, in the sorted order of the group values.
        ''' </summary>
        Private Sub LoadGroups()
            ' Group names in first-seen order; Contains keeps each name once.
            Dim names As New List(Of String)
            Dim rows As New List(Of Object())
            Dim y, x, group As DataTypes.ValueType
            y.VarNo = _fit.YVar
            x.VarNo = _fit.XVar
            group.VarNo = _fit.GVar
            y.InternalType = FENBEFEN.Enums._InternalType.Numeric
            x.InternalType = FENBEFEN.Enums._InternalType.Numeric
            group.InternalType = FENBEFEN.Enums._InternalType.TextOrNumeric
            For row As Integer = 1 To CellWriter.GetCount()
                If Not FilterEngine.IsRowAllowed(row) Then Continue For
                y.Row = row
                x.Row = row
                group.Row = row
                Dim yValue As Object = CellWriter.GetValue(y)
                Dim xValue As Object = CellWriter.GetValue(x)
                ' A row counts only when both Y and X are present and numeric.
                If y.IsMissing OrElse x.IsMissing OrElse Not IsNumeric(yValue) OrElse Not IsNumeric(xValue) Then Continue For
                Dim name As String = ""
                If _fit.GVar > 0 Then
                    ' If(...,"") turns a Nothing value into an empty name, which the next line
                    ' then skips.
                    name = Trim(CStr(If(CellWriter.GetValue(group), "")))
                    If group.IsMissing OrElse name = "" Then Continue For
                End If
                ' Without a group variable every name is "", so all rows form a single group.
                If Not names.Contains(name) Then names.Add(name)
                ' Row layout: (0) row number, (1) X, (2) Y, (3) group name; the loop below reads
                ' these positions.
                rows.Add({row, CDbl(xValue), CDbl(yValue), name})
            Next
            _fit.NGrps = names.Count
            ' Prepending "" makes labels 1-based like _groups: names {"b","a"} become {"", "b",
            ' "a"}.
            Dim labels() As String = (New String() {""}).Concat(names).ToArray()
            If _fit.GVar > 0 Then ColumnWriter.SortGroupNames(_fit.GVar, _fit.NGrps, labels)
            _fit.GrpLabel = labels
            ReDim _groups(_fit.NGrps)
            With _fit.FPT
                ' Starting at the extremes lets the first value replace them; the range spans all
                ' groups.
                .XTranMin = Double.MaxValue : .XTranMax = -Double.MaxValue
                .YTranMin = Double.MaxValue : .YTranMax = -Double.MaxValue
            End With
            For g As Integer = 1 To _fit.NGrps
                Dim label As String = labels(g)
                ' Each group keeps its rows in original row order.
                Dim data As List(Of Object()) = rows.Where(Function(r) CStr(r(3)) = label).ToList()
                With _groups(g)
                    .GroupLabel = label
                    .NumObs = data.Count
                    ReDim .D(.NumObs)
                    For k As Integer = 1 To .NumObs
                        .D(k).Row = CInt(data(k - 1)(0))
                        .D(k).xraw = CDbl(data(k - 1)(1))
                        .D(k).yraw = CDbl(data(k - 1)(2))
                        ' No transform is applied; the transformed values equal the raw ones.
                        .D(k).XTran = .D(k).xraw
                        .D(k).YTran = .D(k).yraw
                        .D(k).Cnt = 1
                        _fit.FPT.XTranMin = Math.Min(_fit.FPT.XTranMin, .D(k).XTran)
                        _fit.FPT.XTranMax = Math.Max(_fit.FPT.XTranMax, .D(k).XTran)
                        _fit.FPT.YTranMin = Math.Min(_fit.FPT.YTranMin, .D(k).YTran)
                        _fit.FPT.YTranMax = Math.Max(_fit.FPT.YTranMax, .D(k).YTran)
                    Next
                End With
            Next
        End Sub

        ''' <summary>The error sum of squares of a group at the parameters beta; missing where the model has no value.</summary>
        Private Function ErrorSumOfSquares(ByRef group As FitModels.CFGroupType, ByVal beta() As Double) As Double
            Dim sum As Double = 0
            For k As Integer = 1 To group.NumObs
                Dim fitted As Double = CurveFitRoutines.FormulaValue(group.Mdl, beta, group.D(k).XTran)
                ' One undefined point makes the whole sum undefined, so FitGroup rejects those
                ' parameters.
                If fitted = Missing Then Return Missing
                ' For Y 3 and fitted 2.5, this adds 0.25.
                sum += (group.D(k).YTran - fitted) ^ 2
            Next
            Return sum
        End Function

        ''' <summary>
        ''' Levenberg-Marquardt least squares of a group from its start values: each iteration
        ''' solves (J'J + lambda diag(J'J)) d = J'r, taking the step (kept within the bounds) when it
        ''' lowers the error sum of squares, lambda then times the decrease, else times the increase;
        ''' it ends when an iteration lowers the sum by no more than the convergence share of it, or
        ''' at the iteration limit. The estimates' standard errors and correlations are those of the
        ''' mean square error times the inverse of J'J.
        ''' </summary>
        Private Sub FitGroup(ByRef group As FitModels.CFGroupType)
            Dim p As Integer = group.NumParms
            Dim n As Integer = group.NumObs
            ' The fit needs at least one parameter and no fewer observations than parameters.
            If n < p Or p < 1 Then
                _fit.FormError = ReportSettings.MessageTexts(588)
                Exit Sub
            End If
            Dim errorPos As Integer
            If Not CurveFitRoutines.CompileFormula(group.Mdl, Nothing, errorPos) Then
                ' Shows the formula from the error position; errorPos 5 in "A*X+)B" gives ")B",
                ' and Math.Max keeps Mid's start at 1 or more.
                _fit.FormError = Mid(If(group.Mdl, ""), Math.Max(errorPos, 1))
                Exit Sub
            End If
            Dim beta(p) As Double
            For j As Integer = 1 To p
                ' Start values are clamped into their bounds: a start of 5 with bounds 0 to 2
                ' becomes 2.
                beta(j) = Math.Min(Math.Max(group.Beta(j), group.LBnd(j)), group.UBnd(j))
            Next
            Dim sse As Double = ErrorSumOfSquares(group, beta)
            If sse = Missing Then
                _fit.FormError = ReportSettings.MessageTexts(588)
                Exit Sub
            End If
            Dim lambda As Double = _fit.Lambda
            Dim jacobian As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = Nothing
            ' One slot per iteration, indexed from 1; a negative iteration limit gives an array of
            ' size 0.
            ReDim group.CI(Math.Max(_fit.MaxIters, 0))
            group.iter = 0
            Dim converged As Boolean = False
            Do
                ' The Jacobian is rebuilt at the current beta on every pass, including the final
                ' one, whose Jacobian feeds the covariance below.
                jacobian = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(n, p)
                Dim residuals As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(n)
                For k As Integer = 1 To n
                    Dim fitted As Double = CurveFitRoutines.FormulaValue(group.Mdl, beta, group.D(k).XTran)
                    residuals(k - 1) = group.D(k).YTran - fitted
                    For j As Integer = 1 To p
                        Dim saved As Double = beta(j)
                        ' Forward-difference step relative to the parameter, with a floor: beta
                        ' 200 gives 2E-4, and beta 0 gives 1E-9.
                        Dim stepSize As Double = 0.000001 * Math.Max(Math.Abs(saved), 0.001)
                        beta(j) = saved + stepSize
                        Dim moved As Double = CurveFitRoutines.FormulaValue(group.Mdl, beta, group.D(k).XTran)
                        beta(j) = saved
                        ' Where the moved point has no value, the derivative stays 0.
                        If moved <> Missing Then jacobian(k - 1, j - 1) = (moved - fitted) / stepSize
                    Next
                Next
                ' The stop test comes after the Jacobian is built, so that the exit leaves it
                ' matching the final beta.
                If converged OrElse group.iter >= _fit.MaxIters Then Exit Do
                Dim normal As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = jacobian.TransposeThisAndMultiply(jacobian)
                Dim gradient As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = jacobian.TransposeThisAndMultiply(residuals)
                Dim trial(p) As Double
                Dim trialSse As Double = Missing
                ' The damping keeps growing until a step does not raise the error sum; 1E20 caps
                ' the search.
                Do While lambda < 1.0E+20
                    Dim damped As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = normal.Clone()
                    For j As Integer = 0 To p - 1
                        ' Marquardt scaling by the diagonal of J'J; a zero diagonal uses 1 so the
                        ' damping still acts.
                        damped(j, j) += lambda * If(normal(j, j) > 0, normal(j, j), 1)
                    Next
                    Dim delta As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = damped.Solve(gradient)
                    For j As Integer = 1 To p
                        trial(j) = Math.Min(Math.Max(beta(j) + delta(j - 1), group.LBnd(j)), group.UBnd(j))
                    Next
                    trialSse = ErrorSumOfSquares(group, trial)
                    ' An equal error sum is accepted too, which lets a clamped step with no gain
                    ' end the fit through the convergence test.
                    If trialSse <> Missing AndAlso trialSse <= sse Then Exit Do
                    lambda *= _fit.LambdaIncrease
                Loop
                ' When no acceptable step is found, the fit ends at the last accepted beta.
                If trialSse = Missing OrElse trialSse > sse Then Exit Do
                lambda *= _fit.LambdaDecrease
                Dim drop As Double = sse - trialSse
                beta = trial.Clone()
                sse = trialSse
                group.iter += 1
                ' Each CI entry holds its own copy, a snapshot of that iteration.
                group.CI(group.iter).Beta = beta.Clone()
                group.CI(group.iter).SSError = sse
                ' Relative test: with Azero 1E-6 and sse 4, the drop must be at most about
                ' 4.000001E-6.
                converged = drop <= _fit.FPT.Azero * (sse + _fit.FPT.Azero)
            Loop

            Dim sum As Double = 0, squares As Double = 0
            For k As Integer = 1 To n
                sum += group.D(k).YTran
                squares += group.D(k).YTran ^ 2
            Next
            With group
                .Beta = beta
                .SumCnt = n
                .NumNmObs = n
                .SSError = sse
                ' SSTotal is uncorrected (the raw sum of squares); SSCTotal below is corrected for
                ' the mean.
                .SSTotal = squares
                ' With Y values 1, 2 and 3: sum 6, squares 14, SSMean 12 and SSCTotal 2.
                .SSMean = sum * sum / n
                .SSCTotal = squares - .SSMean
                .SSModel = .SSCTotal - sse
                ' When all Y values are equal, SSCTotal is 0 and R2 is Missing.
                .R2 = If(.SSCTotal > 0, 1 - sse / .SSCTotal, Missing)
                ReDim .StdErr(p)
                ReDim .Corr(p, p)
                ' The pseudo-inverse also copes with a singular J'J; with n = p the mean square
                ' error is taken as 0, so every standard error is 0.
                Dim covariance As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = jacobian.TransposeThisAndMultiply(jacobian).PseudoInverse() * If(n > p, sse / (n - p), 0)
                For i As Integer = 1 To p
                    ' Tiny negative variances from rounding are clamped to 0 before the square
                    ' root.
                    .StdErr(i) = Math.Sqrt(Math.Max(covariance(i - 1, i - 1), 0))
                    For j As Integer = 1 To p
                        Dim scale As Double = Math.Sqrt(Math.Max(covariance(i - 1, i - 1) * covariance(j - 1, j - 1), 0))
                        ' A parameter with zero variance gets correlation 0 with every other
                        ' parameter, including itself.
                        .Corr(i, j) = If(scale > 0, covariance(i - 1, j - 1) / scale, 0)
                    Next
                Next
            End With
        End Sub

    End Class

End Namespace
