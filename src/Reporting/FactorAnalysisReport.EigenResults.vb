' Runs an eigen decomposition on InputMatrix, treated as a square matrix split into a leading
' block of NumFactors rows and columns and a trailing block of NumObservations. The leading block
' is inverted in place, its products with the cross blocks go with the trailing block to
' LinearAlgebraHelper.SymmetricEigen, and the resulting vectors are rescaled and multiplied back
' against both blocks. Results land in class fields such as Eigenvalues, StdDevs, PartialLoadings,
' ScaledCoefs, WeightedMeans and DiagScores. IsComputed is set to 1 only when the run reaches the
' end. A singular leading block sets ErrorMessage and returns early.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

    Private Sub ComputeEigenResults()
        ' MinDim bounds how many components are written into PartialLoadings and caps NumCols,
        ' while MaxDim sizes the square work arrays. Example: 3 factors and 5 observations give
        ' MinDim 3, MaxDim 5 and TotalDim 8.
        If NumObservations < NumFactors Then
            MinDim = NumObservations
        Else
            MinDim = NumFactors
        End If
        If NumObservations > NumFactors Then
            MaxDim = NumObservations
        Else
            MaxDim = NumFactors
        End If

        TotalDim = NumFactors + NumObservations

        ' Arrays are used from index 1, so sizing them to the dimension itself leaves index 0
        ' unused.
        ReDim WorkMatrix(TotalDim, TotalDim)

        ReDim CaseValues(MaxDim)
        ReDim Eigenvalues(MaxDim)
        ReDim StdDevs(MaxDim)
        ReDim LocalMatrix(MaxDim, MaxDim)
        ReDim CovMatrix(MaxDim, MaxDim)
        ReDim Standardized(MaxDim, MaxDim)

        ' DiagScores needs index NumObservations + 1 as the seed of the backward product at the
        ' end, and these four arrays share that size.
        ReDim DenomSums(MaxDim + 1)
        ReDim DiagScores(MaxDim + 1)
        ReDim ScaledCoefs(MaxDim + 1)
        ReDim WeightedMeans(MaxDim + 1)

        ' Column c + MinDim reaches at most 2 * MinDim, which never exceeds TotalDim because
        ' MinDim is no larger than either block size.
        ReDim PartialLoadings(TotalDim, TotalDim)
        ReDim ColSquaredSums(MaxDim + 1)

        ' Copying keeps InputMatrix intact, since the inversion below overwrites WorkMatrix.
        For RowIndex = 1 To TotalDim
            For ItemIndex = 1 To TotalDim
                WorkMatrix(ItemIndex, RowIndex) = InputMatrix(ItemIndex, RowIndex)
            Next
        Next

        ' NumFactors is passed as the size, so the products below read WorkMatrix(1..NumFactors,
        ' 1..NumFactors) as the inverted leading block and the other entries as the cross and
        ' trailing blocks.
        MatrixPrinter.InvertMatrixInPlace(WorkMatrix, NumFactors, Determinant, Epsilon)

        ' A zero determinant means the leading block could not be inverted, so the method returns
        ' with ErrorMessage set and IsComputed unchanged.
        If Determinant = 0 Then
            ErrorMessage = Messages(16) & StringTable.GetString(50054) & LabelPrefix & StringTable.GetString(50054) & Messages(17)
            Exit Sub
        End If

        ProgressReporter.DoEvents()

        ReDim ScratchMatrix(TotalDim, TotalDim)

        ' LocalMatrix becomes the lower cross block times the inverted leading block,
        ' NumObservations by NumFactors.
        For RowIndex = 1 To NumObservations
            If RowIndex Mod 4 = 0 Then
                ProgressReporter.DoEvents()
            End If
            ShiftedIndex = RowIndex + NumFactors
            For ColIndex = 1 To NumFactors
                LocalMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumFactors
                    LocalMatrix(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) + WorkMatrix(ShiftedIndex, InnerIndex) * WorkMatrix(InnerIndex, ColIndex)
                Next
            Next
        Next

        ' Multiplying by the upper cross block gives a NumObservations square product, the first
        ' matrix handed to the eigen solver.
        For RowIndex = 1 To NumObservations
            If RowIndex Mod 4 = 0 Then
                ProgressReporter.DoEvents()
            End If
            For ColIndex = 1 To NumObservations
                PairIndex = ColIndex + NumFactors
                CovMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumFactors
                    CovMatrix(RowIndex, ColIndex) = CovMatrix(RowIndex, ColIndex) + LocalMatrix(RowIndex, InnerIndex) * WorkMatrix(InnerIndex, PairIndex)
                Next
            Next
        Next

        ' LocalMatrix is overwritten with the trailing block, passed to the solver as its second
        ' matrix.
        For RowIndex = 1 To NumObservations
            ShiftedIndex = RowIndex + NumFactors
            For ColIndex = 1 To NumObservations
                PairIndex = ColIndex + NumFactors
                LocalMatrix(RowIndex, ColIndex) = WorkMatrix(ShiftedIndex, PairIndex)
            Next
        Next

        ' The code below reads the columns of Standardized as vectors and
        ' Eigenvalues(1..NumObservations) as their values.
        LinearAlgebraHelper.SymmetricEigen(CovMatrix, NumObservations, LocalMatrix, Standardized, Eigenvalues, NumObservations, Epsilon, Status)

        ' LocalMatrix becomes the transpose of Standardized times the trailing block, and
        ' CovMatrix then multiplies that by Standardized, so each diagonal entry is one vector's
        ' quadratic form with the trailing block.
        For RowIndex = 1 To NumObservations
            For ColIndex = 1 To NumObservations
                PairIndex = ColIndex + NumFactors
                LocalMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumObservations
                    OffsetIndex = InnerIndex + NumFactors
                    LocalMatrix(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) + Standardized(InnerIndex, RowIndex) * WorkMatrix(OffsetIndex, PairIndex)
                Next
            Next
        Next

        ProgressReporter.DoEvents()

        For RowIndex = 1 To NumObservations
            For ColIndex = 1 To NumObservations
                CovMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumObservations
                    CovMatrix(RowIndex, ColIndex) = CovMatrix(RowIndex, ColIndex) + LocalMatrix(RowIndex, InnerIndex) * Standardized(InnerIndex, ColIndex)
                Next
            Next
        Next

        ProgressReporter.DoEvents()

        ' A negative eigenvalue gets StdDev 0 and an ErrorNote instead of a square root of a
        ' negative number. Each column is then divided by the square root of its CovMatrix
        ' diagonal, making that quadratic form 1; a diagonal of 4 halves the column.
        For RowIndex = 1 To NumObservations
            If Eigenvalues(RowIndex) >= 0 Then
                StdDevs(RowIndex) = Sqrt(Eigenvalues(RowIndex))
            Else
                ErrorNote = StringTable.GetString(920210)
                StdDevs(RowIndex) = 0
            End If
            For ColIndex = 1 To NumObservations
                Standardized(RowIndex, ColIndex) = Standardized(RowIndex, ColIndex) * (1D / Sqrt(CovMatrix(ColIndex, ColIndex)))
            Next
        Next

        ' LocalMatrix becomes the inverted leading block times the upper cross block, and
        ' CovMatrix then multiplies that by the scaled vectors.
        For RowIndex = 1 To NumFactors
            For ColIndex = 1 To NumObservations
                PairIndex = ColIndex + NumFactors
                LocalMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumFactors
                    LocalMatrix(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) + WorkMatrix(RowIndex, InnerIndex) * WorkMatrix(InnerIndex, PairIndex)
                Next
            Next
        Next

        ProgressReporter.DoEvents()

        For RowIndex = 1 To NumFactors
            For ColIndex = 1 To NumObservations
                CovMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumObservations
                    CovMatrix(RowIndex, ColIndex) = CovMatrix(RowIndex, ColIndex) + LocalMatrix(RowIndex, InnerIndex) * Standardized(InnerIndex, ColIndex)
                Next
            Next
        Next

        ' Each column is divided by its StdDev; a zero StdDev, from a zero or negative eigenvalue,
        ' sets the column to 0 rather than dividing by zero.
        For RowIndex = 1 To NumFactors
            For ColIndex = 1 To NumObservations
                If StdDevs(ColIndex) <> 0 Then
                    CovMatrix(RowIndex, ColIndex) = CovMatrix(RowIndex, ColIndex) / StdDevs(ColIndex)
                Else
                    CovMatrix(RowIndex, ColIndex) = 0
                End If
            Next
        Next

        ' Inverting the same leading block again restores the original block up to rounding, so
        ' the next product uses the uninverted leading block.
        MatrixPrinter.InvertMatrixInPlace(WorkMatrix, NumFactors, Determinant, Epsilon)

        ' Only the first MinDim columns are formed. Factor rows keep the plain value in column c
        ' and the StdDev-scaled value in column c + MinDim.
        For RowIndex = 1 To NumFactors
            For ColIndex = 1 To MinDim
                LocalMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumFactors
                    LocalMatrix(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) + WorkMatrix(RowIndex, InnerIndex) * CovMatrix(InnerIndex, ColIndex)
                Next
                PartialLoadings(RowIndex, ColIndex + MinDim) = LocalMatrix(RowIndex, ColIndex) * StdDevs(ColIndex)
                PartialLoadings(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex)
            Next
        Next

        ProgressReporter.DoEvents()

        ' Each entry is the mean, over NumFactors, of a LocalMatrix column's squared entries, and
        ' ScaledCoefs weights that mean by the matching eigenvalue.
        For RowIndex = 1 To NumObservations
            DenomSums(RowIndex) = 0
            For ColIndex = 1 To NumFactors
                DenomSums(RowIndex) = DenomSums(RowIndex) + LocalMatrix(ColIndex, RowIndex) * LocalMatrix(ColIndex, RowIndex)
            Next
        Next

        NormDivisor = NumFactors

        For RowIndex = 1 To NumObservations
            DenomSums(RowIndex) = DenomSums(RowIndex) / NormDivisor
            ScaledCoefs(RowIndex) = DenomSums(RowIndex) * Eigenvalues(RowIndex)
        Next

        ' LocalMatrix becomes the trailing block times the scaled vectors.
        For RowIndex = 1 To NumObservations
            ShiftedIndex = RowIndex + NumFactors
            For ColIndex = 1 To NumObservations
                LocalMatrix(RowIndex, ColIndex) = 0
                For InnerIndex = 1 To NumObservations
                    OffsetIndex = InnerIndex + NumFactors
                    LocalMatrix(RowIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) + WorkMatrix(ShiftedIndex, OffsetIndex) * Standardized(InnerIndex, ColIndex)
                Next
            Next
        Next

        ProgressReporter.DoEvents()

        ' Observation rows use the opposite layout from factor rows: the scaled value goes in
        ' column c and the plain value in column c + MinDim.
        For RowIndex = 1 To NumObservations
            ShiftedIndex = RowIndex + NumFactors
            For ColIndex = 1 To MinDim
                PairIndex = ColIndex + MinDim
                PartialLoadings(ShiftedIndex, PairIndex) = LocalMatrix(RowIndex, ColIndex)
                PartialLoadings(ShiftedIndex, ColIndex) = LocalMatrix(RowIndex, ColIndex) * StdDevs(ColIndex)
            Next
        Next

        ObservationCount = NumObservations

        ' This is the same mean-square pattern as DenomSums, but divided by NumObservations
        ' through ObservationCount. WeightedMeans weights it by the eigenvalue.
        For RowIndex = 1 To NumObservations
            ColSquaredSums(RowIndex) = 0
            For ColIndex = 1 To NumObservations
                ColSquaredSums(RowIndex) = ColSquaredSums(RowIndex) + LocalMatrix(ColIndex, RowIndex) * LocalMatrix(ColIndex, RowIndex)
            Next
        Next

        ProgressReporter.DoEvents()

        For RowIndex = 1 To NumObservations
            ColSquaredSums(RowIndex) = ColSquaredSums(RowIndex) / ObservationCount
            DiagScores(RowIndex) = ColSquaredSums(RowIndex)
            WeightedMeans(RowIndex) = ColSquaredSums(RowIndex) * Eigenvalues(RowIndex)
        Next

        ' The backward running product of (1 - eigenvalue) replaces the values copied into
        ' DiagScores above. With eigenvalues 0.5 and 0.2, DiagScores(3) is 1, DiagScores(2) is 0.8
        ' and DiagScores(1) is 0.4.
        DiagScores(NumObservations + 1) = 1
        For RowIndex = NumObservations To 1 Step -1
            DiagScores(RowIndex) = DiagScores(RowIndex + 1) * (1D - Eigenvalues(RowIndex))
        Next

        ' NumCols never exceeds MinDim, the number of components formed here.
        If MinDim < NumCols Then
            NumCols = MinDim
        End If

        ' Reached only when the leading block was invertible.
        IsComputed = 1
    End Sub

End Class
End Namespace
