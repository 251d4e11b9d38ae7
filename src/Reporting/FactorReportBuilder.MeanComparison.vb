Namespace Reporting
Partial Friend NotInheritable Class FactorReportBuilder
    Private CellData As Object(,)
    Private CurrentValue As Object

#Region "Calculations for t-test for means when STD Given"
    Private Sub RunMeanComparison()
        NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, ReportStrings(89))

        FirstVariable.VarNo = AllFactors(FactorIndex).Var.VarNo
        ThirdVariable.VarNo = AllFactors(LevelIndex).Var.VarNo

        FirstVariable.InternalType = FENBEFEN.Enums._InternalType.Numeric
        ThirdVariable.InternalType = FENBEFEN.Enums._InternalType.Numeric

        'define two factors 
        FirstFactorSummary = ColumnWriter.FormatFactor(AllFactors(FactorIndex), SecondDimension, 0)
        SecondFactorSummary = ColumnWriter.FormatFactor(AllFactors(LevelIndex), SecondDimension, 0)
        FirstReportLine = FirstFactorSummary
        SecondReportLine = SecondFactorSummary
        ReDim FirstGroupData(MaxSampleIndex), SecondGroupData(MaxSampleIndex)
        ReDim FirstGroupNames(MaxSampleIndex), SecondGroupNames(MaxSampleIndex)

        'Initialize Two Means Type structures
        HypothesisTests.ResetMeanStats(FirstGroupStats)
        HypothesisTests.ResetMeanStats(SecondGroupStats)
        HypothesisTests.ResetTwoMeansResult(TwoSampleTTest)


#Region "Transfer the data to double array "
        For CurrentRow = StartIndex To EndIndex Step 1
            If (CurrentRow Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
            End If

            If Not FilterEngine.IsRowAllowed(CurrentRow) Then
                Continue For
            End If

            'Set the row for the first variable
            FirstVariable.Row = CurrentRow

            'Get the Text (or values for the variables)
            CurrentValue = CellWriter.GetValue(FirstVariable)

            'if not missing then calculate
            If Not FirstVariable.IsMissing Then
                FirstGroupStats.N += 1
                FirstGroupData(CInt(FirstGroupStats.N)) = CDbl(CurrentValue)
                FirstGroupNames(CInt(FirstGroupStats.N)) = CStr(CurrentRow)
                FirstGroupStats.Mean += CurrentValue 'add the means
            End If

            ThirdVariable.Row = CurrentRow
            CurrentValue = CellWriter.GetValue(ThirdVariable)

            If Not ThirdVariable.IsMissing Then

                SecondGroupStats.N += 1
                SecondGroupData(CInt(SecondGroupStats.N)) = CDbl(CurrentValue)
                SecondGroupNames(CInt(SecondGroupStats.N)) = CStr(CurrentRow)

                SecondGroupStats.Mean += CurrentValue 'add the means 

            End If

        Next CurrentRow
#End Region

    End Sub


    Private Sub BuildFactorReport()
        NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, ReportStrings(3))

        'set the internal valuetype to the current variable
        FirstVariable.VarNo = AllFactors(FactorIndex).Var.VarNo
        FirstVariable.InternalType = FENBEFEN.Enums._InternalType.Numeric

        'define two factors
        FactorSummary = ColumnWriter.FormatFactor(AllFactors(FactorIndex), SecondDimension, 0)

        'Initialize Two Means Type structures
        ReDim FirstGroupData(MaxSampleIndex), SecondGroupData(MaxSampleIndex)
        ReDim FirstGroupNames(MaxSampleIndex), SecondGroupNames(MaxSampleIndex)
        HypothesisTests.ResetMeanStats(FirstGroupStats)
        HypothesisTests.ResetMeanStats(SecondGroupStats)
        HypothesisTests.ResetTwoMeansResult(TwoSampleTTest)


        'Calculate the Mean of the two groups defined by two levels
#Region "Classify the data to two groups"
        FirstFactorLabel = ColumnWriter.FormatFactor(AllFactors(FactorIndex), SecondDimension, 0)
        FirstFactorSummary = ColumnWriter.FormatLevels(FirstGroupCode, BreakParm, Factors, CellData, SecondDimension, StatusCode)
        SecondFactorSummary = ColumnWriter.FormatLevels(SecondGroupCode, BreakParm, Factors, CellData, SecondDimension, StatusCode)
        FirstReportLine = FirstFactorLabel & StringTable.GetString(926351) & FirstFactorSummary
        SecondReportLine = FirstFactorLabel & StringTable.GetString(926351) & SecondFactorSummary

        For CurrentRow = StartIndex To EndIndex Step 1
            If (CurrentRow Mod 1000 = 0) Then
                ProgressReporter.DoEvents()
                NoteWriter.AppendText(OwnerPanel.RichTextBox_Notes, StringTable.GetString(570922) & CStr(CurrentRow))
            End If

            'Check if the incremented row is allowed by the filter
            If Not FilterEngine.IsRowAllowed(CurrentRow) Then Continue For

            'Classify the data to two groups according to the group level
            RowStatus = ColumnWriter.GetBreakGroup(CurrentRow, BreakParm, Factors, CellData)

            If RowStatus = FirstGroupCode Then
                'Set the rows 
                FirstVariable.Row = CurrentRow
                'Get the Text (or values for the variables)
                CurrentValue = CellWriter.GetValue(FirstVariable)

                'Get value and put in FirstGroupData 
                If Not FirstVariable.IsMissing Then 'if not missing then calculate

                    FirstGroupStats.N += 1
                    FirstGroupData(CInt(FirstGroupStats.N)) = CDbl(CurrentValue)
                    FirstGroupNames(CInt(FirstGroupStats.N)) = CStr(CurrentRow)

                    FirstGroupStats.Mean += CurrentValue 'add the means
                End If
            End If

            If RowStatus = SecondGroupCode Then
                FirstVariable.Row = CurrentRow
                CurrentValue = CellWriter.GetValue(FirstVariable)

                'Get value and put in SecondGroupData
                If Not FirstVariable.IsMissing Then 'if not missing then calculate

                    SecondGroupStats.N += 1
                    SecondGroupData(CInt(SecondGroupStats.N)) = CDbl(CurrentValue)
                    SecondGroupNames(CInt(SecondGroupStats.N)) = CStr(CurrentRow)

                    SecondGroupStats.Mean += CurrentValue 'add the means
                End If
            End If
        Next CurrentRow
#End Region

    End Sub
#End Region

End Class
End Namespace
