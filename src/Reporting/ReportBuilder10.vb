Namespace Reporting
''' <summary>
''' Procedure 53, principal components: the panel's variables (cell 1) handed to the
''' MatrixDecompositions steps: the means and covariances (RunAnalysis; cell 8 iterations, cell 4
''' the missing-value method, cell 5 robust case weights on cell 9 degrees of freedom), the
''' correlation matrix, or the covariance matrix when cell 2 is not 0 (CholeskyFactor), its
''' eigenvalues and vectors (InitializeCalculation), the number of components (DetermineSubsetSize:
''' cell 3 0 the percent of the total in cell 7, 1 the count in cell 7, 2 the smallest eigenvalue
''' in cell 7), their loadings and communalities, rotated when cell 6 is not 0
''' (PrepareDecomposition) and score coefficients (ComputeMatrixInverse); the scores go to the
''' columns of cell 35 (UpdateClusterMerges). Check boxes 16-22 print the descriptive statistics,
''' the matrix, the eigenvalues, the eigenvectors, the loadings, the communalities and the score
''' coefficients. Procedure 48 names this class too, but its panel cannot be
''' built (README).
''' </summary>
Friend NotInheritable Class ReportBuilder10

    Private Labels() As String
    Private HeData As ReportTypes.HeType
    Private Rulers() As ReportTypes.RulerType

    ''' <summary>
    ''' Runs the analysis steps in a fixed order on one shared AnalysisState. The values from each
    ''' step go on to the next: matrix, then eigenvectors, then loadings, then score coefficients.
    ''' The scores are written to the data before any report section prints, and only the sections
    ''' whose check boxes are set are printed.
    ''' </summary>
    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim b As Boundaries.AnalysisState
        Dim kstat As Integer
        Dim variables() As Factors.FactorType = Nothing
        Dim rank(), pattern(), counts(), storage(,) As Integer
        Dim record() As Object = Nothing
        Dim rows() As PrintRecords.RowInfo = Nothing
        Dim cov(,), inverse(,), prevCov(,), corr(,), corrCopy(,), vectors(,), vectorsCopy(,), reproduced(,), loadings(,), crossProducts(,), loadingsCopy(,), rotated(,), work(,), coefficients(,) As Double
        Dim trace(), change(), means(), sd(), x(), values(), uniqueness(), workVector(), communality(), factorSums() As Double
        ' From here on, any run-time error jumps to Failed. The handler restores the cursor,
        ' reports a fatal error and refreshes the page, and the rest of the report is not written.
        On Error GoTo Failed

        ValueTools.LoadLabels(procedureId, Labels)
        CellWriter.ReadVariables(CStr(cells(1).Values(0)), 0, 0, b.NVars, variables)
        ' With fewer than two variables, the procedure shows the message and stops before anything
        ' is computed or written.
        If b.NVars < 2 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ' These arrays are sized NVars + 1 so they can be indexed 1 to NVars, leaving slot 0
        ' unused.
        Dim byVariables(b.NVars) As DataTypes.ValueType
        Dim names(b.NVars), numbers(b.NVars) As String
        For i As Integer = 1 To b.NVars
            byVariables(i) = variables(i).Var
            names(i) = ProcedureSteps.VariableName(variables(i).Var.VarNo)
            numbers(i) = CStr(i)
            ' NumberOfColumns ends up as the largest VarNo among the chosen variables. For
            ' example, VarNo values 3, 7 and 5 give 7.
            b.NumberOfColumns = Math.Max(b.NumberOfColumns, variables(i).Var.VarNo)
        Next i
        b.StartRow = 1
        b.FinishRow = CellWriter.GetCount()
        ' The flag is the reverse of the cell. Cell 2 at 0 gives 1, which the matrix section later
        ' titles "Correlation matrix"; any other value gives 0 and "Covariance matrix".
        b.CorrMatFlag = If(CInt(cells(2).Values(0)) = 0, 1, 0)
        b.MissingMethod = CInt(cells(4).Values(0))
        b.WeightMethod = CInt(cells(5).Values(0))
        b.WeightDf = MathHelper.ReadDouble(cells(9).Values(0))
        ' CInt rounds to the nearest whole number, with halves going to the even one. So 2.5
        ' iterations becomes 2.
        b.NumIterations = CInt(MathHelper.ReadDouble(cells(8).Values(0)))
        b.FactorSelection = CInt(cells(3).Values(0))
        b.FactorCriterion = MathHelper.ReadDouble(cells(7).Values(0))
        b.RotationMethod = CInt(cells(6).Values(0))

        MatrixDecompositions.RunAnalysis(b, kstat, rank, pattern, record, cov, inverse, prevCov, trace, counts, values, change, means, sd, rows, Labels, byVariables, panel)
        ' Each later step runs only while kstat is still 0. The first step to set it skips all the
        ' rest and leads to the message below.
        If kstat = 0 Then
            ReDim corr(b.NVars, b.NVars)
            MatrixDecompositions.CholeskyFactor(b, kstat, cov, corr, corrCopy)
        End If
        If kstat = 0 Then MatrixDecompositions.InitializeCalculation(b, kstat, uniqueness, workVector, corr, vectors, values, vectorsCopy)
        If kstat = 0 Then MatrixDecompositions.DetermineSubsetSize(b, kstat, values)
        If kstat <> 0 Then
            MsgBox(StringTable.GetString(1119044))
            Exit Sub
        End If
        ReDim loadings(b.NVars, b.NVars), reproduced(b.NVars, b.NVars), crossProducts(b.NVars, b.NVars), work(b.NVars, b.NVars), coefficients(b.NVars, b.NVars)
        For i As Integer = 1 To b.NVars
            For j As Integer = 1 To b.NVars
                ' Loadings start as a copy of the eigenvectors, and crossProducts as a copy of
                ' corrCopy. Both are then handed to PrepareDecomposition.
                loadings(i, j) = vectors(i, j)
                crossProducts(i, j) = corrCopy(i, j)
            Next j
        Next i
        ' The eigenvalue table reads this copy, not values, which is passed on to
        ' PrepareDecomposition and ComputeMatrixInverse.
        Dim eigenvalues() As Double = CType(values.Clone(), Double())
        MatrixDecompositions.PrepareDecomposition(b, values, communality, sd, reproduced, loadings, crossProducts, loadingsCopy, rotated, factorSums)
        ' With a rotation, the top-left NumFactors by NumFactors block of crossProducts seeds
        ' coefficients before the inverse step. Without one, coefficients is still all zeros from
        ' its ReDim.
        If b.RotationMethod > 0 Then
            For i As Integer = 1 To b.NumFactors
                For j As Integer = 1 To b.NumFactors
                    coefficients(i, j) = crossProducts(i, j)
                Next j
            Next i
        End If
        MatrixDecompositions.ComputeMatrixInverse(b, values, vectors, work, rotated, coefficients, loadingsCopy, rotated)

        Dim output() As Factors.FactorType = Nothing
        ' This ReDim throws away the counts filled in by RunAnalysis. Here counts(1) receives the
        ' number of output variables named in cell 35, and x holds one row of NVars values.
        ReDim counts(2), x(b.NVars)
        CellWriter.ReadVariables(CStr(cells(35).Values(0)), 0, 0, counts(1), output)
        ' Row 1 of storage holds the VarNo of each output column. The Math.Max keeps at least one
        ' column when cell 35 names no variables.
        ReDim storage(1, Math.Max(counts(1), 1))
        For k As Integer = 1 To counts(1)
            storage(1, k) = output(k).Var.VarNo
        Next k
        MatrixDecompositions.UpdateClusterMerges(b, 1, work, counts, storage, rows, means, sd, coefficients, x, record, byVariables)

        ProcedureSteps.BeginReport(panel, HeData, Rulers)
        Dim components(b.NumFactors) As String
        ' Copies indexes 0 to NumFactors of numbers. With NumFactors 2, components is {Nothing,
        ' "1", "2"}, which labels only the kept components in the loadings and coefficients
        ' tables.
        Array.Copy(numbers, components, b.NumFactors + 1)
        If CInt(cells(16).Values(0)) <> 0 Then
            ProcedureSteps.WriteTitle(Labels(1), "Descriptive statistics", "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Variable", "Count", "Mean", "Std Dev"}, HeData)
            For i As Integer = 1 To b.NVars
                ' The Count column shows b.TrueNobs on every row, the same for each variable.
                ProcedureSteps.WriteCells(New Object() {names(i), b.TrueNobs, means(i), sd(i)}, HeData)
            Next i
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(17).Values(0)) <> 0 Then ProcedureSteps.WriteMatrix(If(b.CorrMatFlag = 1, "Correlation matrix", "Covariance matrix"), names, names, corrCopy, HeData, Rulers)
        If CInt(cells(18).Values(0)) <> 0 Then
            ProcedureSteps.WriteTitle(Labels(1), "Eigenvalues", "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"No.", "Eigenvalue", "Percent", "Cumulative"}, HeData)
            Dim cumulative As Double = 0
            For i As Integer = 1 To b.NVars
                ' Percent and cumulative are taken against b.SumEigenvalues. For example,
                ' eigenvalues 2.5, 1.0 and 0.5 with SumEigenvalues 4 give 62.5, 25 and 12.5, with
                ' cumulative 62.5, 87.5 and 100.
                cumulative += eigenvalues(i)
                ProcedureSteps.WriteCells(New Object() {i, eigenvalues(i), 100 * eigenvalues(i) / b.SumEigenvalues, 100 * cumulative / b.SumEigenvalues}, HeData)
            Next i
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(19).Values(0)) <> 0 Then ProcedureSteps.WriteMatrix("Eigenvectors", names, numbers, vectorsCopy, HeData, Rulers)
        If CInt(cells(20).Values(0)) <> 0 Then ProcedureSteps.WriteMatrix(If(b.RotationMethod > 0, "Rotated loadings", "Loadings"), names, components, rotated, HeData, Rulers)
        If CInt(cells(21).Values(0)) <> 0 Then
            ProcedureSteps.WriteTitle(Labels(1), "Communality", "", HeData, Rulers)
            ProcedureSteps.WriteHeading(New Object() {"Variable", "Communality"}, HeData)
            For i As Integer = 1 To b.NVars
                ProcedureSteps.WriteCells(New Object() {names(i), communality(i)}, HeData)
            Next i
            ReportPrinter.WriteBlankLine(HeData)
        End If
        If CInt(cells(22).Values(0)) <> 0 Then ProcedureSteps.WriteMatrix("Score coefficients", names, components, coefficients, HeData, Rulers)
        ReportPrinter.WriteSectionBreaks(HeData)
        ProcedureSteps.EndReport(panel, HeData)
        ' Exit Sub keeps the normal path from running into the error handler below.
        Exit Sub

Failed:
        Cursor.Current = Cursors.Default
        StringSplitter.ShowFatalError()
        ReportPrinter.RefreshPageDisplay(True)
    End Sub

End Class
End Namespace
