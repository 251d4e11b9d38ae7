Namespace Reporting
''' <summary>
''' The mixed models' data set-up and likelihood search (procedures 201, 202, 203, 288), around
''' the likelihood of ModelEstimator: the rows read into subjects with their fixed-effect design
''' (intercept, class factors in effect coding (a column a level but the first, which reads -1 in
''' each), covariates; with SigRegModel's
''' MaxOrder 2 the interactions of two class factors, with 3 also those of a class factor and a
''' covariate), the random-effect rows of each covariance type
''' (CovSpecs: a column a dimension, the product of its variables other than the subject) and each
''' observation's place in the repeated pattern (the levels of Repeated(1)'s variable, else the
''' order of the subject's rows); the parameters of G and R and their starting values; the Newton
''' search of ModelEstimator.EstimateStep, with steepest ascent where Newton's step fails, until
''' the relative change in the log likelihood is within Tolerance.
''' Repeated patterns: 1 diagonal (one variance), 2 compound symmetry, 3 first-order
''' autoregressive over the places, 4 unstructured; any other number is taken as 1. A covariance
''' type's G is diagonal when its NumCov is 0, else unstructured. MLiteral 0 fits by maximum
''' likelihood, else by restricted maximum likelihood.
''' </summary>
Module ConvergenceChecker

    ''' <summary>
    ''' Reads the rows where the response, subject, covariates, class factors and random-effect
    ''' variables are all present (and the filter allows) into the subjects: their design rows go
    ''' to the scratch file, one record a subject, and the model's terms, column names and
    ''' ordinary least-squares residual variance (the starting point) are set. A subject of
    ''' variable 0 and SubjectType 1 (procedure 201's) makes each row its own subject.
    ''' </summary>
    Sub CheckModelData(ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        Dim response As Factors.FactorType = If(model.YFactor.Var.VarNo > 0, model.YFactor, If(model.MxM.NumYVars > 0, model.MxM.YVars(1), model.YFactor))
        If response.Var.VarNo < 1 OrElse (model.SubjectVar.Var.VarNo < 1 AndAlso model.SubjectVar.SubjectType <> 1) Then
            model.ErrMsg = StringTable.GetString(997236)
            Exit Sub
        End If
        Dim covariates As New List(Of Factors.FactorType)
        For i As Integer = 1 To model.MxM.NumNXVars
            covariates.Add(model.MxM.XVars(i))
        Next
        Dim classes As New List(Of Factors.FactorType)
        For i As Integer = 1 To model.MxM.NumCXVars
            If model.MxM.CVars(i).Var.VarNo > 0 AndAlso model.MxM.CVars(i).Var.VarNo <> model.SubjectVar.Var.VarNo Then classes.Add(model.MxM.CVars(i))
        Next
        Dim timeNo As Integer = If(model.NumRepeated > 0 AndAlso model.Repeated(1).GroupVar.Id > 0, model.Repeated(1).GroupVar.Var.Var.VarNo, 0)
        ' The values of a row: response, covariates, random-effect variables as numbers; class
        ' factors, subject and time as keys.
        Dim randomNos As New List(Of Integer)
        For k As Integer = 1 To model.NumCovTypes
            For d As Integer = 1 To model.CovSpecs(k).ValDim
                For Each v As Analysis3.MxM_BetVarType In model.CovSpecs(k).BetList(d).ToBet.Skip(1).Take(model.CovSpecs(k).BetList(d).NBet)
                    If v.VarId <> model.SubjectVar.Var.VarNo AndAlso Not randomNos.Contains(v.VarId) Then randomNos.Add(v.VarId)
                Next
            Next
        Next
        Dim rows As New List(Of Integer), ys As New List(Of Double), subjectKeys As New List(Of String), timeKeys As New List(Of String)
        Dim covValues As New List(Of Double()), classKeys As New List(Of String()), randomValues As New List(Of Dictionary(Of Integer, Double))
        For row As Integer = 1 To CellWriter.GetCount()
            If Not FilterEngine.IsRowAllowed(row) Then Continue For
            Dim y As Object = ReadCell(response.Var.VarNo, row, False)
            Dim subject As Object = If(model.SubjectVar.Var.VarNo > 0, ReadCell(model.SubjectVar.Var.VarNo, row, True), CObj(row))
            If y Is Nothing OrElse subject Is Nothing Then Continue For
            Dim x(covariates.Count) As Double, keys(classes.Count) As String, zs As New Dictionary(Of Integer, Double)
            Dim complete As Boolean = True
            For j As Integer = 1 To covariates.Count
                Dim value As Object = ReadCell(covariates(j - 1).Var.VarNo, row, False)
                If value Is Nothing Then complete = False Else x(j) = CDbl(value)
            Next
            For j As Integer = 1 To classes.Count
                Dim value As Object = ReadCell(classes(j - 1).Var.VarNo, row, True)
                If value Is Nothing Then complete = False Else keys(j) = CStr(value)
            Next
            For Each varNo As Integer In randomNos
                Dim value As Object = ReadCell(varNo, row, False)
                If value Is Nothing Then complete = False Else zs(varNo) = CDbl(value)
            Next
            Dim time As Object = If(timeNo > 0, ReadCell(timeNo, row, True), "")
            If Not complete OrElse time Is Nothing Then Continue For
            rows.Add(row)
            ys.Add(CDbl(y))
            subjectKeys.Add(CStr(subject))
            timeKeys.Add(CStr(time))
            covValues.Add(x)
            classKeys.Add(keys)
            randomValues.Add(zs)
        Next
        Dim n As Integer = rows.Count
        If n < 2 Then
            model.ErrMsg = StringTable.GetString(1143962)
            Exit Sub
        End If
        ' The levels of each class factor, in order.
        Dim levels As New List(Of List(Of String))
        For j As Integer = 1 To classes.Count
            levels.Add(SortedLevels(classKeys.Select(Function(k) k(j))))
        Next
        Dim timeLevels As List(Of String) = SortedLevels(timeKeys)
        ' The design's columns and terms.
        Dim names As New List(Of String) From {""}
        Dim terms As New List(Of CategoryModels.MLTermType)
        Dim columnOf As New List(Of Func(Of Integer, Double)) From {Nothing}
        If model.NoConstant <> 1 Then
            names.Add("Intercept")
            columnOf.Add(Function(i) 1)
        End If
        Dim classNames As List(Of String) = classes.Select(Function(f) ColumnWriter.FormatFactor(f, 0, 0)).ToList()
        Dim covariateNames As List(Of String) = covariates.Select(Function(f) ColumnWriter.FormatFactor(f, 0, 0)).ToList()
        For j As Integer = 1 To classes.Count
            Dim jj As Integer = j
            Dim columns As New List(Of Integer)
            For Each level As String In levels(j - 1).Skip(1)
                Dim l As String = level
                names.Add(classNames(j - 1) & "=" & l)
                columnOf.Add(Function(i) Code(classKeys(i)(jj), l, levels(jj - 1)(0)))
                columns.Add(names.Count - 1)
            Next
            terms.Add(NewTerm(classNames(j - 1), columns))
        Next
        For j As Integer = 1 To covariates.Count
            Dim jj As Integer = j
            names.Add(covariateNames(j - 1))
            columnOf.Add(Function(i) covValues(i)(jj))
            terms.Add(NewTerm(covariateNames(j - 1), New List(Of Integer) From {names.Count - 1}))
        Next
        If model.SigRegModel.MaxOrder >= 2 Then
            For a As Integer = 1 To classes.Count
                For b As Integer = a + 1 To classes.Count + If(model.SigRegModel.MaxOrder >= 3, covariates.Count, 0)
                    Dim aa As Integer = a, bb As Integer = b
                    Dim columns As New List(Of Integer)
                    Dim otherName As String = If(b <= classes.Count, classNames(b - 1), covariateNames(b - classes.Count - 1))
                    For Each levelA As String In levels(a - 1).Skip(1)
                        Dim la As String = levelA
                        If b <= classes.Count Then
                            For Each levelB As String In levels(b - 1).Skip(1)
                                Dim lb As String = levelB
                                names.Add(classNames(a - 1) & "=" & la & "*" & otherName & "=" & lb)
                                columnOf.Add(Function(i) Code(classKeys(i)(aa), la, levels(aa - 1)(0)) * Code(classKeys(i)(bb), lb, levels(bb - 1)(0)))
                                columns.Add(names.Count - 1)
                            Next
                        Else
                            names.Add(classNames(a - 1) & "=" & la & "*" & otherName)
                            columnOf.Add(Function(i) Code(classKeys(i)(aa), la, levels(aa - 1)(0)) * covValues(i)(bb - classes.Count))
                            columns.Add(names.Count - 1)
                        End If
                    Next
                    terms.Add(NewTerm(classNames(a - 1) & "*" & otherName, columns))
                Next
            Next
        End If
        Dim p As Integer = names.Count - 1
        ' The subjects, in the order they first appear, each with its rows in the order of the pattern.
        Dim subjectOrder As List(Of String) = subjectKeys.Distinct().ToList()
        model.NumSubject = subjectOrder.Count
        ReDim model.Subjects(model.NumSubject)
        model.NumRepeats = If(timeNo > 0, timeLevels.Count, subjectKeys.GroupBy(Function(k) k).Max(Function(g) g.Count()))
        Dim scratch As String = IO.Path.GetTempFileName()
        model.MxM_tParm.Open(FileHelper.FileMode.Output, scratch, False)
        Dim xtx(p, p) As Double, xty(p) As Double, yty As Double = 0
        For s As Integer = 1 To model.NumSubject
            Dim key As String = subjectOrder(s - 1)
            Dim members As List(Of Integer) = Enumerable.Range(0, n).Where(Function(i) subjectKeys(i) = key).ToList()
            If timeNo > 0 Then members = members.OrderBy(Function(i) timeLevels.IndexOf(timeKeys(i))).ToList()
            Dim record As Analysis3.MxM_SDataType
            record.Ni = members.Count
            record.NX = p
            ReDim record.Xi(record.Ni, p), record.Yi(record.Ni), record.Zr(record.Ni), record.zi(record.Ni)
            With model.Subjects(s)
                .Ni = record.Ni
                .NumObs = record.Ni
                ReDim .Vars(.Ni), .ZIRP(.Ni), .RowIndex(.Ni), .TimeValues(.Ni)
                For j As Integer = 1 To .Ni
                    Dim i As Integer = members(j - 1)
                    .Vars(j) = If(timeNo > 0, timeLevels.IndexOf(timeKeys(i)) + 1, j)
                    .ZIRP(j) = 1
                    .RowIndex(j) = rows(i)
                    .TimeValues(j) = .Vars(j)
                    record.Yi(j) = ys(i)
                    For c As Integer = 1 To p
                        record.Xi(j, c) = columnOf(c)(i)
                    Next
                    ReDim record.Zr(j).H(model.NumCovTypes), record.zi(j).Grp(model.NumCovTypes)
                    For k As Integer = 1 To model.NumCovTypes
                        Dim dims As Integer = model.CovSpecs(k).ValDim
                        record.zi(j).Grp(k) = 1
                        With record.Zr(j).H(k)
                            .N = dims
                            ReDim .i(dims), .Z(dims)
                            For d As Integer = 1 To dims
                                .i(d) = d
                                .Z(d) = 1
                                For Each v As Analysis3.MxM_BetVarType In model.CovSpecs(k).BetList(d).ToBet.Skip(1).Take(model.CovSpecs(k).BetList(d).NBet)
                                    If v.VarId <> model.SubjectVar.Var.VarNo Then .Z(d) *= randomValues(i)(v.VarId)
                                Next
                            Next
                        End With
                    Next
                    For a As Integer = 1 To p
                        For b As Integer = 1 To p
                            xtx(a, b) += record.Xi(j, a) * record.Xi(j, b)
                        Next
                        xty(a) += record.Xi(j, a) * ys(i)
                    Next
                    yty += ys(i) * ys(i)
                Next
            End With
            model.MxM_tParm.WriteRecord(record)
        Next
        model.MxM_tParm.Close()
        model.MxM_tParm.Open(FileHelper.FileMode.Input, scratch, False)
        ' The ordinary least-squares fit gives the rank of the design and the starting variance.
        Dim inverse(,) As Double = Nothing, determinant As Double, deficient As Integer, b0() As Double = Nothing
        MatrixPrinter.InvertAndGetRank(0, xtx, inverse, p, determinant, deficient, 0.0)
        MatrixPrinter.MultiplyMatrixVector(0, p, p, inverse, xty, b0)
        Dim sse As Double = yty
        For a As Integer = 1 To p
            sse -= b0(a) * xty(a)
        Next
        model.XInfo.NumXs = p
        model.Fit.XLab = names.ToArray()
        model.SigRegModel.N = n
        model.SigRegModel.NumXs = p - deficient
        model.SigRegModel.NumTerms = terms.Count
        model.SigRegModel.Terms = {New CategoryModels.MLTermType}.Concat(terms).ToArray()
        model.S_Square = Math.Max(sse, 0) / Math.Max(n - (p - deficient), 1)
        If Not model.S_Square > 0 Then model.S_Square = 1
        model.Nam = ColumnWriter.FormatFactor(response, 0, 0)
    End Sub

    ''' <summary>The value of column varNo at row as a number (or, with asKey, as a number or text); Nothing when missing.</summary>
    Private Function ReadCell(ByVal varNo As Integer, ByVal row As Integer, ByVal asKey As Boolean) As Object
        Dim cell As DataTypes.ValueType
        cell.VarNo = varNo
        cell.Row = row
        cell.InternalType = If(asKey, FENBEFEN.Enums._InternalType.TextOrNumeric, FENBEFEN.Enums._InternalType.Numeric)
        CellWriter.PrepareVariable(cell)
        cell.InternalType = If(asKey, FENBEFEN.Enums._InternalType.TextOrNumeric, FENBEFEN.Enums._InternalType.Numeric)
        Dim value As Object = CellWriter.GetValue(cell)
        If cell.IsMissing OrElse (Not asKey AndAlso Not IsNumeric(value)) Then Return Nothing
        Return value
    End Function

    ''' <summary>The distinct keys in order: as numbers when all are numbers, else as text.</summary>
    Private Function SortedLevels(ByVal keys As IEnumerable(Of String)) As List(Of String)
        Dim distinct As List(Of String) = keys.Distinct().ToList()
        If distinct.All(Function(k) IsNumeric(k)) Then Return distinct.OrderBy(Function(k) CDbl(k)).ToList()
        Return distinct.OrderBy(Function(k) k, StringComparer.Ordinal).ToList()
    End Function

    ''' <summary>A class factor's effect code for a level's column: 1 at the level, -1 at the first level, else 0.</summary>
    Private Function Code(ByVal key As String, ByVal level As String, ByVal first As String) As Double
        Return If(key = level, 1, If(key = first, -1, 0))
    End Function

    Private Function NewTerm(ByVal name As String, ByVal columns As List(Of Integer)) As CategoryModels.MLTermType
        Dim term As CategoryModels.MLTermType
        term.NameCase = name
        term.Name = name
        term.NumVars = If(columns.Count > 0, 1, 0)
        term.NumSubTerms = columns.Count
        term.SubTerms = {0}.Concat(columns).ToArray()
        Return term
    End Function

    ''' <summary>
    ''' The subjects' repeated places must be distinct within a subject (each subject crossed with
    ''' the pattern's places at most once), and there must be two subjects or more.
    ''' </summary>
    Sub CheckModelGeometry(ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        If model.NumSubject < 1 Then
            model.ErrMsg = StringTable.GetString(1143962)
            Exit Sub
        End If
        For s As Integer = 1 To model.NumSubject
            With model.Subjects(s)
                If .Vars.Skip(1).Distinct().Count() < .Ni Then
                    model.ErrMsg = "Subject " & s & " holds a repeated place more than once."
                    Exit Sub
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' The covariance parameters (Components: G's of each covariance type, then R's of the
    ''' repeated pattern) and their starting values in permutation 1: R's variances the least-squares
    ''' residual variance (half of it with random effects), its correlations 0, G's variances the
    ''' other half over the mean square of their design column, its covariances 0.
    ''' </summary>
    Sub PrepareModel(ByRef model As Analysis3.AnalysisData)
        ReDim model.Perm(1), model.Sect(0)
        If model.NumRepeated < 1 Then
            ReDim model.Repeated(1)
            model.Repeated(1).Pattern = 1
            model.NumRepeated = 1
        End If
        Dim pattern As Integer = model.Repeated(1).Pattern
        If pattern < 1 OrElse pattern > 4 Then pattern = 1
        model.Repeated(1).Pattern = pattern
        model.CorrTransform = 1
        Dim components As New List(Of Analysis3.MxM_ComponentType) From {New Analysis3.MxM_ComponentType}
        Dim share As Double = If(model.NumCovTypes > 0, model.S_Square / 2, model.S_Square)
        Dim squares() As Double = MeanSquares(model)
        ReDim model.Perm(1).GR(model.NumCovTypes)
        For k As Integer = 1 To model.NumCovTypes
            Dim q As Integer = model.CovSpecs(k).ValDim
            ReDim model.Perm(1).GR(k).Grp(1)
            ReDim model.Perm(1).GR(k).Grp(1).ParmG(If(model.CovSpecs(k).NumCov = 0, q, q * (q + 1) \ 2))
            Dim h As Integer = 0
            For a As Integer = 1 To q
                For b As Integer = If(model.CovSpecs(k).NumCov = 0, a, 1) To a
                    h += 1
                    model.Perm(1).GR(k).Grp(1).ParmG(h) = If(a = b, share / Math.Max(squares(k * 100 + a), 0.000001), 0)
                    components.Add(New Analysis3.MxM_ComponentType With {.INZIR = 0, .ZIRP = k, .ZIRG = 1, .JNZIR = h, .JNGIR = If(a = b, 1, 0), .IZIR = a * 100 + b})
                Next
            Next
        Next
        Dim t As Integer = model.NumRepeats
        Dim variances As Integer = If(pattern = 4, t, 1)
        Dim correlations As Integer = If(pattern = 4, t * (t - 1) \ 2, If(pattern = 1, 0, 1))
        ReDim model.Perm(1).ParmR(1)
        ReDim model.Perm(1).ParmR(1).Grp(1)
        ReDim model.Perm(1).ParmR(1).Grp(1).Diag(variances), model.Perm(1).ParmR(1).Grp(1).Corr(correlations)
        For h As Integer = 1 To variances
            model.Perm(1).ParmR(1).Grp(1).Diag(h) = share
            components.Add(New Analysis3.MxM_ComponentType With {.INZIR = 1, .ZIRP = 1, .ZIRG = 1, .JNZIR = h, .JNGIR = 1, .IZIR = h})
        Next
        For h As Integer = 1 To correlations
            components.Add(New Analysis3.MxM_ComponentType With {.INZIR = 1, .ZIRP = 1, .ZIRG = 1, .JNZIR = h, .JNGIR = 2, .IZIR = h})
        Next
        model.Components = components.ToArray()
        model.Ni = components.Count - 1
        model.Perm(1).ROKay = 1
        model.Perm(1).GOkay = 1
    End Sub

    ''' <summary>The mean square of each random-effect design column, at k * 100 + its dimension.</summary>
    Private Function MeanSquares(ByRef model As Analysis3.AnalysisData) As Double()
        Dim squares((model.NumCovTypes + 1) * 100) As Double
        Dim count As Integer = 0
        model.ScratchFile.Seek(0, IO.SeekOrigin.Begin)
        For s As Integer = 1 To model.NumSubject
            Dim record As Analysis3.MxM_SDataType = Nothing
            model.ScratchFile.ReadRecord(record)
            For j As Integer = 1 To record.Ni
                count += 1
                For k As Integer = 1 To model.NumCovTypes
                    For d As Integer = 1 To record.Zr(j).H(k).N
                        squares(k * 100 + d) += record.Zr(j).H(k).Z(d) ^ 2
                    Next
                Next
            Next
        Next
        For i As Integer = 0 To squares.Length - 1
            squares(i) /= Math.Max(count, 1)
        Next
        Return squares
    End Function

    ''' <summary>
    ''' Checks that the design has a column, then searches for the parameters of the largest
    ''' likelihood from permutation 1; section 0 keeps the fit, and MessageFlag is 1 when the search
    ''' ended at its iteration limit.
    ''' </summary>
    Sub CheckDesign(ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        If model.XInfo.NumXs < 1 Then
            model.ErrMsg = StringTable.GetString(1131891)
            Exit Sub
        End If
        If model.PJ.MaxIts < 1 Then model.PJ.MaxIts = 50
        If model.ConMaxs < 1 Then model.ConMaxs = 20
        If Not model.PJ.[Stop] > 0 Then model.PJ.[Stop] = 1
        If Not model.Tolerance > 0 Then model.Tolerance = 0.00000001
        Search(1, model, panel)
        model.Sect(0) = Copy(model.Perm(1))
        model.MessageFlag = If(model.PJ.Converged = 1 OrElse model.Perm(1).Likelihood = -1.0E+20, 0, 1)
    End Sub

    ''' <summary>
    ''' Newton steps (ModelEstimator.EstimateStep) from permutation g's parameters; where a step
    ''' gains nothing, a steepest-ascent step; where that gains nothing either, the best point is
    ''' taken as the maximum.
    ''' </summary>
    Private Sub Search(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        CellFormatter.CalculateLikelihood(g, 2, model, panel)
        model.PJ.Converged = 0
        model.PJ.Iterations = 0
        model.PJ.BestLike = model.Perm(g).Likelihood
        model.PJ.LastLike = model.PJ.BestLike
        model.PJ.CurLike = model.PJ.BestLike
        If model.Perm(g).LikeTrouble <> 0 OrElse model.Perm(g).Likelihood = -1.0E+20 Then
            model.Perm(g).Likelihood = -1.0E+20
            Exit Sub
        End If
        Do While model.PJ.Iterations < model.PJ.MaxIts AndAlso model.PJ.Converged = 0
            model.PJ.Iterations += 1
            NoteWriter.AppendText(panel.RichTextBox_Notes, "Iteration " & model.PJ.Iterations & ": " & model.PJ.BestLike)
            ModelEstimator.FillSubjectValues(2, g, model)
            Dim best() As Double = model.Components.Select(Function(c) c.B).ToArray()
            Dim before As Double = model.PJ.BestLike
            ModelEstimator.EstimateStep(g, 1, model, panel)
            If model.PJ.BestLike > before Then Continue Do
            ' Newton's step gained nothing: a step up the gradient instead.
            Restore(g, model, panel, best, 0)
            ModelEstimator.EstimateStep(g, 1, model, panel)
            If model.PJ.BestLike > before Then Continue Do
            Restore(g, model, panel, best, 2)
            model.PJ.Converged = 1
        Loop
    End Sub

    ''' <summary>Puts the parameters theta back into permutation g with its likelihood and derivatives (mode as CalculateLikelihood's).</summary>
    Private Sub Restore(ByVal g As Integer, ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm, ByVal theta() As Double, ByVal mode As Integer)
        ModelHelpers.SetParameters(g, model, theta)
        CellFormatter.CalculateLikelihood(g, mode, model, panel)
        model.PJ.CurLike = model.Perm(g).Likelihood
        model.PJ.LastLike = model.PJ.CurLike
    End Sub

    ''' <summary>An accepted step whose relative change in the likelihood is within Tolerance ends the search.</summary>
    Sub CheckConvergence(ByRef g As Integer, ByRef model As Analysis3.AnalysisData)
        If model.PJ.CurLike = model.PJ.BestLike AndAlso Math.Abs(model.PJ.RelChange) <= model.Tolerance Then model.PJ.Converged = 1
    End Sub

    ''' <summary>Permutation g starts from the fit kept in section g.</summary>
    Sub CopySectionToPermutation(ByVal g As Integer, ByRef model As Analysis3.AnalysisData)
        model.Perm(g) = Copy(model.Sect(g))
    End Sub

    ''' <summary>A copy of a permutation that shares none of its arrays.</summary>
    Function Copy(ByVal source As Analysis3.MxM_PermType) As Analysis3.MxM_PermType
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Using stream As New IO.MemoryStream()
            formatter.Serialize(stream, source)
            stream.Position = 0
            Return CType(formatter.Deserialize(stream), Analysis3.MxM_PermType)
        End Using
    End Function

End Module
End Namespace
