' Runs a correspondence-analysis style decomposition on the table in _columnMeans, where row 0 and
' column 0 hold the column and row masses. It first adds up chi-square contributions for each row
' and column. It then scales the table by one over the square root of each mass, decomposes it,
' and turns the returned factors into row and column coordinates with a minimum and maximum for
' each dimension. Optional extra rows (_inverseMatrix) and extra columns (_betaMatrix) are scored
' and projected onto the same dimensions.
Namespace Reporting
Friend NotInheritable Partial Class ReportBuilder27

    Private Sub ComputeWeights() 
        For _rowIndex = 1 To FirstGroupCount2
            For _columnIndex = 1 To FirstGroupCount
                ' Rows with zero mass are skipped to avoid dividing by zero. The sums add onto
                ' whatever _rowErrors and _columnWeights already hold, so both need to start at
                ' zero.
                If _columnMeans(_rowIndex, 0) > 0.0# Then
                ' Worked example: row mass 0.5, column mass 0.4 and cell 0.3 give (0.3 - 0.2)^2 =
                ' 0.01. The row term is then 0.01 / (0.25 * 0.4) = 0.1, and the column term on the
                ' next line is 0.01 / (0.5 * 0.16) = 0.125.
                _rowErrors(_rowIndex) = _rowErrors(_rowIndex) + (((_columnMeans(_rowIndex, _columnIndex) - (_columnMeans(_rowIndex, 0) * _columnMeans(0, _columnIndex))) ^ 2) / (_columnMeans(_rowIndex, 0) * _columnMeans(_rowIndex, 0) * _columnMeans(0, _columnIndex)))
                _columnWeights(_columnIndex) = _columnWeights(_columnIndex) + (((_columnMeans(_rowIndex, _columnIndex) - (_columnMeans(_rowIndex, 0) * _columnMeans(0, _columnIndex))) ^ 2) / (_columnMeans(_rowIndex, 0) * _columnMeans(0, _columnIndex) * _columnMeans(0, _columnIndex)))
                End If
            Next _columnIndex
        Next _rowIndex
	' Calling DoEvents between stages lets the reporter handle pending events while the long loops
	' run.
	ProgressReporter.DoEvents()

        ' Redim without Preserve clears both arrays, so slot 0 starts at zero and collects the
        ' total.
        Redim _rightValues(FirstGroupCount2)
        Redim _leftValues(FirstGroupCount)

        For _rowIndex = 1 To FirstGroupCount2
            ' Multiplying by the mass turns each sum into the plain chi-square share. In the
            ' example, 0.5 * 0.1 = 0.05 = 0.01 / 0.2, and the column side gives the same, 0.4 *
            ' 0.125 = 0.05.
            _rightValues(_rowIndex) = _columnMeans(_rowIndex, 0) * _rowErrors(_rowIndex)
            _rightValues(0) = _rightValues(0) + _rightValues(_rowIndex)
        Next _rowIndex

        For _rowIndex = 1 To FirstGroupCount
            _leftValues(_rowIndex) = _columnMeans(0, _rowIndex) * _columnWeights(_rowIndex)
            _leftValues(0) = _leftValues(0) + _leftValues(_rowIndex)
        Next _rowIndex

        If ThirdGroupCount > 0 Then 


            Redim _columnStdDevs(ThirdGroupCount)
            For _rowIndex = 1 To ThirdGroupCount
                For _columnIndex = 1 To FirstGroupCount
                    ' Each extra row's profile is compared with the column masses, giving one
                    ' chi-square distance per extra row.
                    _chiSquareTerm = ((_inverseMatrix(_rowIndex, _columnIndex) - (_columnMeans(0, _columnIndex))) ^ 2) / _columnMeans(0, _columnIndex)
                    _columnStdDevs(_rowIndex) = _columnStdDevs(_rowIndex) + _chiSquareTerm
                Next _columnIndex
            Next _rowIndex
        End If
	ProgressReporter.DoEvents()

        If SecondGroupCount > 0 Then 

            Redim _columnWeights2(SecondGroupCount)
            For _rowIndex = 1 To FirstGroupCount2
                For _columnIndex = 1 To SecondGroupCount
                    ' Each extra column is compared with the row masses in the same way.
                    _chiSquareTerm = ((_betaMatrix(_rowIndex, _columnIndex) - (_columnMeans(_rowIndex, 0))) ^ 2) / (_columnMeans(_rowIndex, 0))
                    _columnWeights2(_columnIndex) = _columnWeights2(_columnIndex) + _chiSquareTerm
                Next _columnIndex
            Next _rowIndex
        End If
	ProgressReporter.DoEvents()

        For _rowIndex = 1 To FirstGroupCount2
            ' A zero-mass row keeps its previous scale, and that scale is later used for its
            ' coordinates.
            If _columnMeans(_rowIndex, 0) > 0.0# Then
                _rowScales(_rowIndex) = 1.0# / Math.Sqrt(_columnMeans(_rowIndex, 0))
            End If
        Next _rowIndex

        For _rowIndex = 1 To FirstGroupCount
            _columnScales(_rowIndex) = 1.0# / Math.Sqrt(_columnMeans(0, _rowIndex))
        Next _rowIndex


        For _rowIndex = 1 To FirstGroupCount2
            For _columnIndex = 1 To FirstGroupCount
                ' Each cell is divided by sqrt(row mass * column mass) to build the matrix that is
                ' decomposed next.
                _coefficientMatrix(_rowIndex, _columnIndex) = _columnMeans(_rowIndex, _columnIndex) * _rowScales(_rowIndex) * _columnScales(_columnIndex)
            Next _columnIndex
        Next _rowIndex

        ' The loops below treat Counts(j) as the value of dimension j, and PrimaryCoordinates and
        ' TertiaryCoordinates as the row and column factors.
        MatrixInversion.ComputeSingularValueDecomposition(_coefficientMatrix, FirstGroupCount2, FirstGroupCount, PrimaryCoordinates, Counts, TertiaryCoordinates, AbsScale, _blockCount)

        For _rowIndex = 1 To FirstGroupCount
            ' The bounds start at plus and minus 1.7E+308 so the first real coordinate replaces
            ' them. Index 0 holds the minimum and index 1 the maximum.
            _columnBounds(0, _rowIndex) = 1.7E+308
            _columnBounds(1, _rowIndex) = -1.7E+308
            _scaledBounds(0, _rowIndex) = 1.7E+308
            _scaledBounds(1, _rowIndex) = -1.7E+308
        Next _rowIndex
	ProgressReporter.DoEvents()

        For _rowIndex = 1 To FirstGroupCount2
            For _columnIndex = 1 To FirstGroupCount
                ' Row coordinates are rescaled by 1/sqrt(row mass) and by the dimension value.
                ' Dimension 1 is left out of the ranges.
                PrimaryCoordinates(_rowIndex, _columnIndex) = PrimaryCoordinates(_rowIndex, _columnIndex) * _rowScales(_rowIndex) * Counts(_columnIndex)
                If _columnIndex > 1 Then 
                    
                    If _columnBounds(0, _columnIndex) > PrimaryCoordinates(_rowIndex, _columnIndex) Then _columnBounds(0, _columnIndex) = PrimaryCoordinates(_rowIndex, _columnIndex)
                    If _columnBounds(1, _columnIndex) < PrimaryCoordinates(_rowIndex, _columnIndex) Then _columnBounds(1, _columnIndex) = PrimaryCoordinates(_rowIndex, _columnIndex)
                End If
            Next _columnIndex
        Next _rowIndex

         For _rowIndex = 1 To FirstGroupCount
            For _columnIndex = 1 To FirstGroupCount
                ' Column coordinates get the same treatment using the column masses, and their
                ' ranges are kept in _scaledBounds.
                TertiaryCoordinates(_rowIndex, _columnIndex) = TertiaryCoordinates(_rowIndex, _columnIndex) * _columnScales(_rowIndex) * Counts(_columnIndex)
                If _columnIndex > 1 Then 
                    
                    If _scaledBounds(0, _columnIndex) > TertiaryCoordinates(_rowIndex, _columnIndex) Then _scaledBounds(0, _columnIndex) = TertiaryCoordinates(_rowIndex, _columnIndex)
                    If _scaledBounds(1, _columnIndex) < TertiaryCoordinates(_rowIndex, _columnIndex) Then _scaledBounds(1, _columnIndex) = TertiaryCoordinates(_rowIndex, _columnIndex)
                End If
            Next _columnIndex
        Next _rowIndex
	ProgressReporter.DoEvents()


        '   Find the total Variance
        Total = 0.0#
        For _rowIndex = 2 To FirstGroupCount
            ' Counts is squared in place. From here on it holds squared values, and the
            ' projections below take Math.Sqrt to get the original magnitude back.
            Counts(_rowIndex) = Counts(_rowIndex) * Counts(_rowIndex)
            Total = Total + Counts(_rowIndex)
        Next _rowIndex

        '   Find the scaled effects
        If ThirdGroupCount > 0 Then 
            Redim SecondaryCoordinates(ThirdGroupCount, FirstGroupCount)
            For _columnIndex = 2 To FirstGroupCount
                For _rowIndex = 1 To ThirdGroupCount
                    ' RowIndex is a separate loop variable from _rowIndex, and here it walks the
                    ' table's columns.
                    For RowIndex = 1 To FirstGroupCount
                        ' Each extra row is projected by weighting the column coordinates by its
                        ' profile and dividing by the dimension's value. If that value is zero,
                        ' the coordinate stays 0. The resulting ranges widen _columnBounds
                        ' alongside the table rows.
                        If Counts(_columnIndex) > 0.0# then SecondaryCoordinates(_rowIndex, _columnIndex) = SecondaryCoordinates(_rowIndex, _columnIndex) + TertiaryCoordinates(RowIndex, _columnIndex) * _inverseMatrix(_rowIndex, RowIndex) / Math.Sqrt(Counts(_columnIndex))
                    Next RowIndex
                    If _columnBounds(0, _columnIndex) > SecondaryCoordinates(_rowIndex, _columnIndex) Then _columnBounds(0, _columnIndex) = SecondaryCoordinates(_rowIndex, _columnIndex)
                    If _columnBounds(1, _columnIndex) < SecondaryCoordinates(_rowIndex, _columnIndex) Then _columnBounds(1, _columnIndex) = SecondaryCoordinates(_rowIndex, _columnIndex)
                Next _rowIndex
            Next _columnIndex
        End If
	ProgressReporter.DoEvents()

        If SecondGroupCount > 0 Then 
            Redim RemainingCoordinates(SecondGroupCount, FirstGroupCount)
            For _columnIndex = 2 To FirstGroupCount
                For _rowIndex = 1 To SecondGroupCount
                    For RowIndex = 1 To FirstGroupCount2
                        ' Extra columns are projected from the row coordinates in the same way,
                        ' and their ranges widen _scaledBounds alongside the table columns.
                        If Counts(_columnIndex) > 0.0# then RemainingCoordinates(_rowIndex, _columnIndex) = RemainingCoordinates(_rowIndex, _columnIndex) + PrimaryCoordinates(RowIndex, _columnIndex) * _betaMatrix(RowIndex, _rowIndex) / Math.Sqrt(Counts(_columnIndex))
                    Next RowIndex
                    If _scaledBounds(0, _columnIndex) > RemainingCoordinates(_rowIndex, _columnIndex) Then _scaledBounds(0, _columnIndex) = RemainingCoordinates(_rowIndex, _columnIndex)
                    If _scaledBounds(1, _columnIndex) < RemainingCoordinates(_rowIndex, _columnIndex) Then _scaledBounds(1, _columnIndex) = RemainingCoordinates(_rowIndex, _columnIndex)
                Next _rowIndex
            Next _columnIndex
        End If
	ProgressReporter.DoEvents()
    End Sub

End Class
End Namespace
