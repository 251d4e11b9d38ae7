' Gathers two numeric samples, one per selected factor, from the allowed rows between StartRow and
' EndRow into the current look. Each non-missing value goes into a 1-based array with its row
' number as a label. The count and a running total are kept in that look's stats. The two samples
' are filled on their own, so their counts can differ.
Namespace FENBEFEN
Partial Public NotInheritable Class TwoMeansGS

    'Report Variables

#Region "Computation Sub"

    ''' <summary>
    ''' Expects Factor1Index, Factor2Index, CurrentIndex, SampleCount, StartRow and EndRow to be set
    ''' before the call.
    ''' </summary>
    Private Sub ReadObservations()

        Reporting.NoteWriter.AppendText(_panel.RichTextBox_Notes, Reporting.StringTable.GetString(798081))

        '============================================
        'Lookup variables
        '============================================

        'Group 1
        Factor1Cell.VarNo = Factors(Factor1Index).Var.VarNo

        'Group 2
        Factor2Cell.VarNo = Factors(Factor2Index).Var.VarNo

        'Set the variable's internal types
        Factor1Cell.InternalType = Enums._InternalType.Numeric
        ' Both cells are read as numeric, so their values can be stored in the X arrays.
        Factor2Cell.InternalType = Enums._InternalType.Numeric

        'Names of the two factors.
        Factor1Name = Reporting.ColumnWriter.RepFactorName(Factors(Factor1Index), ScratchIndex, 0)
        Factor2Name = Reporting.ColumnWriter.RepFactorName(Factors(Factor2Index), ScratchIndex, 0)

        Factor1Label = Factor1Name
        Factor2Label = Factor2Name

        '=============================================
        'Ungroup Raw Data
        '============================================

        ReDim _looks(CurrentIndex).X1(SampleCount)
        ' ReDim without Preserve clears this look's earlier data, and SampleCount sets the top
        ' index.
        ReDim _looks(CurrentIndex).X2(SampleCount)
        ReDim _looks(CurrentIndex).Look1(SampleCount)
        ReDim _looks(CurrentIndex).Look2(SampleCount)
        ReDim Labels1(SampleCount)
        ReDim Labels2(SampleCount)

        ' Counts and totals must start from zero, since the loop adds to them.
        Reporting.HypothesisTests.ResetMeanStats(_looks(CurrentIndex).M1)
        Reporting.HypothesisTests.ResetMeanStats(_looks(CurrentIndex).M2)
        Reporting.HypothesisTests.ResetTwoMeansResult(_looks(CurrentIndex).TT)


        For RowCounter = StartRow To EndRow

            'Display the Row Number of every 1000th row.

            If RowCounter Mod 1000 = 0 Then
                ' Runs at rows 1000, 2000 and so on, keeping the interface responsive during long
                ' reads.
                Reporting.ProgressReporter.DoEvents()
                Reporting.NoteWriter.AppendText(_panel.RichTextBox_Notes, Reporting.StringTable.GetString(570922) & CStr(RowCounter))
            End If

            'See if this row should be included in the analysis.
            If Reporting.FilterEngine.IsRowAllowed(RowCounter) Then

                'Grab the current values of the two sample variables.
                Factor1Cell.Row = RowCounter
                ' The cell's IsMissing flag is checked after this read.
                CurrentValue = Reporting.CellWriter.GetObservation(Factor1Cell)

                If Not Factor1Cell.IsMissing Then
                    _looks(CurrentIndex).M1.N = _looks(CurrentIndex).M1.N + 1
                    ' N is raised before storing, so index 0 stays unused: if rows 5 and 7 are
                    ' kept, X1(1) and X1(2) hold them, labelled "5" and "7".
                    _looks(CurrentIndex).X1(_looks(CurrentIndex).M1.N) = CurrentValue
                    Labels1(_looks(CurrentIndex).M1.N) = CStr(RowCounter)
                    ' Mean holds a sum here and is not divided.
                    _looks(CurrentIndex).M1.Mean = _looks(CurrentIndex).M1.Mean + CurrentValue
                End If

                Factor2Cell.Row = RowCounter
                CurrentValue = Reporting.CellWriter.GetObservation(Factor2Cell)

                ' This test is separate from the first, so a row may add to only one sample.
                If Not Factor2Cell.IsMissing Then
                    _looks(CurrentIndex).M2.N = _looks(CurrentIndex).M2.N + 1
                    _looks(CurrentIndex).X2(_looks(CurrentIndex).M2.N) = CurrentValue
                    Labels2(_looks(CurrentIndex).M2.N) = CStr(RowCounter)
                    _looks(CurrentIndex).M2.Mean = _looks(CurrentIndex).M2.Mean + CurrentValue
                End If

            End If

        Next RowCounter

    End Sub

#End Region

End Class
End Namespace
