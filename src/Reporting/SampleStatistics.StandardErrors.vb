' Estimates per-variable dispersion and, over several passes, the means and covariances of the
' filtered rows. ComputeStandardErrors sums powers of each value's deviation from SumByRow, and it
' sets MatchCount, which ComputeInverseAndExport later reads as its row limit. AllocateWorkspace
' runs one pass per section. Each pass calls ComputeInverseAndExport, which resets the
' accumulators, walks the rows, handles missing cells and hands each row to UpdateStatistics. All
' methods share class fields such as _rawValues, Estimates, RowMeans, CovarianceMatrix, Measure41
' and the loop counters, so they must not run concurrently.
Imports System.Math

Namespace Reporting
Partial Friend NotInheritable Class SampleStatistics

    Private Sub ComputeStandardErrors()
        '**********************************************************
        '*              Computes the X Vector Totals              *
        '**********************************************************
        MatchCount = RowLimit
        ' ReDim zeroes the accumulators; slot 0 is unused because variables are numbered from 1.
        ReDim Vector10(_itemCount)
        ReDim Vector11(_itemCount)
        ReDim Vector12(_itemCount)
        For ItemIndex = 1 To MatchCount
            If (ItemIndex Mod 1000) = 0 Then

                With ReportPanel
                    NoteWriter.AppendText(.RichTextBox_Notes, _labels(6) & ItemIndex)
                    ProgressReporter.DoEvents()
                End With
            End If ' mod 1000

            If FilterEngine.IsRowAllowed(ItemIndex) Then
                CellWriter.ReadRecord(ItemIndex, _itemCount, Values, _rawValues, HasError)
                For RowIndex = 1 To _itemCount
                    ' A row counts for a variable only if its number does not exceed that
                    ' variable's entry in VarNoIndex.
                    If ItemIndex <= VarNoIndex(Factors(RowIndex).Var.VarNo) Then
                        Measure45 = CDbl(_rawValues(Factors(RowIndex).Var.VarNo))
                        ' Cells holding the missing marker are left out of every sum.
                        If Measure45 <> -1.7E+308 Then
                            Measure45 = MathHelper.SafeAdd(Measure45, -SumByRow(RowIndex))
                            Measure43 = Measure45 * Measure45
                            Vector10(RowIndex) += Measure43
                            ' Measure43 is multiplied up from the square, so Vector11 receives the
                            ' cubed deviation and Vector12 the fourth power.
                            Measure43 *= Measure45
                            Vector11(RowIndex) += Measure43
                            Measure43 *= Measure45
                            Vector12(RowIndex) += Measure43
                        End If
                    End If
                Next RowIndex
            End If
        Next ItemIndex
        ProgressReporter.DoEvents()
        For RowIndex = 1 To _itemCount
            ' The divisor is the variable's count minus one. A count of 1 or less leaves Vector10
            ' as the raw sum of squares. For example, deviations 1 and -1 with a count of 2 give
            ' Sqrt(2 / 1) ≈ 1.414.
            Measure42 = CountMatrix(RowIndex, 0) - 1
            If Measure42 > 0.0# Then
                Vector10(RowIndex) = Sqrt(Abs(Vector10(RowIndex) / Measure42))
            End If
        Next
    End Sub

    Private Sub AllocateWorkspace()
        ReDim CorrelationMatrix(_itemCount, _itemCount)
        ReDim InverseMatrix(_itemCount, _itemCount)
        ReDim Vector03(_itemCount)

        ' Setting18 becomes True (-1) when TitleStyle is above 1, which lets later passes read
        ' rows in the order given by IndexVector04.
        If TitleStyle > 1 Then
            Setting18 = -1
        Else
            Setting18 = 0
        End If

        ReDim Vector01(SectionCount)
        ReDim IndexVector06(SectionCount)
        ' Pass 0 accumulates complete rows only. Each later pass rebuilds all statistics from
        ' scratch inside ComputeInverseAndExport.
        For Setting17 = 0 To SectionCount

            ComputeInverseAndExport()

            Vector01(Setting17) = 0.0#
            IndexVector06(Setting17) = CInt(Measure41)
            For RowIndex = 1 To _itemCount
                ' Vector01 receives the trace of the sample covariance, that is, the summed
                ' variances for this pass, and IndexVector06 receives the number of rows used.
                Vector01(Setting17) += CovarianceMatrix(RowIndex, RowIndex) / (Measure41 - 1.0#)
                Vector03(RowIndex) = RowMeans(RowIndex)
                For ColumnIndex = 1 To _itemCount
                    CorrelationMatrix(RowIndex, ColumnIndex) = CovarianceMatrix(RowIndex, ColumnIndex)
                Next ColumnIndex
            Next RowIndex

        Next Setting17

        ' These ReDims throw away the per-pass copies. Only the standard deviations from the final
        ' pass survive in Vector03.
        ReDim CorrelationMatrix(_itemCount, _itemCount)
        ReDim Vector03(_itemCount)
        For RowIndex = 1 To _itemCount
            Vector03(RowIndex) = Sqrt(CovarianceMatrix(RowIndex, RowIndex) / (Measure41 - 1.0#))
        Next RowIndex
    End Sub

    Private Sub UpdateStatistics()
        '
        '**********************************************************
        '*             Updates the means and covariances          *
        '**********************************************************
        '
        If Setting25 <> 1 Then

            Measure41 += 1
            For RowIndex = 1 To _itemCount
                Measure45 = Estimates(RowIndex)
                If Setting17 > 0 And TitleStyle = 2 Then
                    If _rawValues(Factors(RowIndex).Var.VarNo) = -1.7E+308 Then
                        For ColumnIndex = 1 To _itemCount
                            ' Only pairs of variables that are both missing in this row
                            ' receive the InverseMatrix term, the diagonal included.
                            If _rawValues(Factors(ColumnIndex).Var.VarNo) = -1.7E+308 Then
                                CovarianceMatrix(RowIndex, ColumnIndex) += InverseMatrix(RowIndex, ColumnIndex)
                            End If
                        Next ColumnIndex
                    End If
                End If
                If Measure41 > 1.0# Then
                    ' This is the running co-moment update: with old mean m, the sum of
                    ' cross-products grows by (n-1)/n·(xi-mi)(xj-mj). For values 2 then 4, the
                    ' second row adds 1·(4-2) = 2, which equals (2-3)²+(4-3)².
                    Measure45 = (Measure41 - 1.0#) * (Measure45 - RowMeans(RowIndex)) / Measure41
                    ' The columns start at RowIndex, so each product uses means that this row has
                    ' not yet updated. The mean of RowIndex itself changes only after this loop.
                    For ColumnIndex = RowIndex To _itemCount
                        CovarianceMatrix(ColumnIndex, RowIndex) += Measure45 * (Estimates(ColumnIndex) - RowMeans(ColumnIndex))
                        CovarianceMatrix(RowIndex, ColumnIndex) = CovarianceMatrix(ColumnIndex, RowIndex)
                    Next ColumnIndex
                Else
                    ScaleFactor = (Measure45 - RowMeans(RowIndex)) / Measure41
                End If
                Measure38 = Measure41 - 1.0#
                ' For the first row, Measure45 still holds the raw value and the divisor becomes
                ' 1, so the mean is set to that value.
                If Measure38 = 0.0# Then
                    Measure38 = 1.0#
                End If
                ' Dividing (n-1)(x-m)/n by n-1 moves the mean by (x-m)/n.
                RowMeans(RowIndex) += Measure45 / Measure38
            Next RowIndex

        End If
    End Sub

    Private Sub ComputeInverseAndExport()
        ReDim CovarianceMatrix(_itemCount, _itemCount)
        ReDim RowMeans(_itemCount)
        ReDim Estimates(_itemCount)

        Measure41 = 0.0#
        Setting16 = -2 'Initialize error status.

        ' When Setting34 is 1, each filled-in cell is appended to a binary file, and Measure49
        ' counts how many were written.
        If Setting34 = 1 Then
            Measure49 = 0.0#
            Note02 = FileHelper.BuildFileName(StringTable.GetString(567961), StringTable.GetString(567968))
            _fileNumber = FreeFile()
            FileOpen(_fileNumber, Note02, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, 16000)
        End If

        For Setting15 = 1 To MatchCount

            ' Pass 0, or an ordering switched off by Setting18, reads rows in sequence. Otherwise
            ' IndexVector04 gives the order, and Setting14 restarts at 0 each time RowRanks
            ' changes.
            If Setting17 = 0 Or Not Setting18 Then
                ItemIndex = Setting15
                Setting14 = 0
            Else
                ItemIndex = IndexVector04(Setting15)
                If Setting16 <> RowRanks(ItemIndex) Then
                    Setting14 = 0
                    Setting16 = RowRanks(ItemIndex)
                End If
            End If

            If Setting15 Mod 1000 = 0 Then
                With ReportPanel
                    NoteWriter.AppendText(.RichTextBox_Notes, _labels(9) & Setting15)
                    ProgressReporter.DoEvents()
                End With
            End If ' mod 1000

            If FilterEngine.IsRowAllowed(ItemIndex) Then
                CellWriter.ReadRecord(ItemIndex, _itemCount, Values, _rawValues, HasError)
                For VarIndex = 1 To _itemCount
                    Estimates(VarIndex) = CDbl(_rawValues(Factors(VarIndex).Var.VarNo))
                Next VarIndex
                ' Setting25 is cleared for each row and set only in pass 0, so later passes count
                ' every allowed row.
                Setting25 = 0

                For VarIndex = 1 To _itemCount
                    If _rawValues(Factors(VarIndex).Var.VarNo) = -1.7E+308 Then
                        If Setting17 = 0 Then
                            Setting25 = 1
                        Else
                            SolveRow()

                            If Setting34 = 1 Then
                                Measure49 += 1
                                Configuration.VarIndex = Factors(VarIndex).Var.VarNo
                                Configuration.ItemIndex = ItemIndex
                                Configuration.Value = Estimates(VarIndex)
                                ' With record number -1, FilePut writes at the current position,
                                ' giving consecutive triples of variable number, row and estimate.
                                FilePut(_fileNumber, Configuration.VarIndex, -1)
                                FilePut(_fileNumber, Configuration.ItemIndex, -1)
                                FilePut(_fileNumber, Configuration.Value, -1)
                            End If
                        End If
                    End If ' missing
                Next VarIndex

                Call UpdateStatistics()

            End If

        Next Setting15

        ProgressReporter.DoEvents()
        FileClose(_fileNumber)
        ' Measure41 holds the number of rows accumulated in this pass.
        ReportedDeterminant = Measure41

    End Sub

End Class
End Namespace
