Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

    ''' <summary>The rulers the report's tables use (slots 1 to 10).</summary>
    Private Sub InitializeRulers()
        ReportPrinter.SetStandardRulers(Rulers, 10)
    End Sub

    ''' <summary>
    ''' The canonical scores of every case the filter lets through with all values present:
    ''' ScoreMatrix(case, k) of the first set (standardized values times CovMatrix column k) and
    ''' ScoreMatrix(case, NumCols + k) of the second set (times Standardized column k), the cases
    ''' used flagged in SelectionFlags and counted in SelectedCount.
    ''' </summary>
    Private Sub ComputeScores()
        ReDim ScoreMatrix(NumCases, 2 * NumCols)
        ReDim SelectionFlags(NumCases)
        ReDim CaseValues(NumDataVars)
        SelectedCount = 0
        For ColIndex = 1 To NumCases
            If ColIndex Mod 1000 = 0 Then ProgressReporter.DoEvents()
            If Not FilterEngine.IsRowAllowed(ColIndex) Then Continue For
            CellWriter.ReadRecord(ColIndex, NumDataVars, Variables, DataRows, ReadStatus)
            If ReadStatus <> 0 Then Continue For
            SelectionFlags(ColIndex) = 1
            SelectedCount += 1
            For VarIndex = 1 To NumFactors + NumObservations
                If VarianceSums(VarIndex) > 0 Then
                    CaseValues(VarIndex) = (CDbl(DataRows(Variables(VarIndex).VarNo)) - VarMeans(VarIndex)) / VarianceSums(VarIndex)
                Else
                    CaseValues(VarIndex) = 0
                End If
            Next VarIndex
            For ItemIndex = 1 To NumCols
                For VarIndex = 1 To NumFactors
                    ScoreMatrix(ColIndex, ItemIndex) += CovMatrix(VarIndex, ItemIndex) * CaseValues(VarIndex)
                Next VarIndex
                For VarIndex = 1 To NumObservations
                    ScoreMatrix(ColIndex, NumCols + ItemIndex) += Standardized(VarIndex, ItemIndex) * CaseValues(NumFactors + VarIndex)
                Next VarIndex
            Next ItemIndex
        Next ColIndex
        IsPrepared = 1
    End Sub

    ''' <summary>
    ''' The coefficients that give score columns StartColumn to EndColumn (labelled by RowLabels)
    ''' from each variable's raw values: the standardized coefficient over the variable's
    ''' standard deviation, for the variables of the column's own set.
    ''' </summary>
    Private Sub PrintScoreCoefficients()
        Dim columns As Integer = EndColumn - StartColumn + 1
        Dim rows As Integer = NumFactors + NumObservations
        Dim table(rows, columns) As Double
        Dim heads(columns) As String
        Dim names(rows) As String
        For ItemIndex = StartColumn To EndColumn
            heads(ItemIndex - StartColumn + 1) = RowLabels(ItemIndex)
        Next ItemIndex
        For VarIndex = 1 To rows
            names(VarIndex) = ColumnWriter.FormatFactor(Factors(VarIndex), FactorOptions, 0)
            For ItemIndex = StartColumn To EndColumn
                If VarianceSums(VarIndex) <= 0 Then Continue For
                If ItemIndex <= NumCols AndAlso VarIndex <= NumFactors Then
                    table(VarIndex, ItemIndex - StartColumn + 1) = CovMatrix(VarIndex, ItemIndex) / VarianceSums(VarIndex)
                ElseIf ItemIndex > NumCols AndAlso VarIndex > NumFactors Then
                    table(VarIndex, ItemIndex - StartColumn + 1) = Standardized(VarIndex - NumFactors, ItemIndex - NumCols) / VarianceSums(VarIndex)
                End If
            Next ItemIndex
        Next VarIndex
        ReportSettings.PageLayout.OutputWidth = 4 + columns
        Call MatrixPrinter.ResetPrintType(PrintSpec)
        PrintSpec.Page = Document.Ptt
        PrintSpec.SectionTitle = "Score Coefficients"
        PrintSpec.Dbl = DecimalPlaces
        For ItemIndex = 1 To 6
            PrintSpec.ColFormat(ItemIndex) = StringTable.GetString(892355)
        Next ItemIndex
        PrintSpec.NumHeaders = 1
        PrintSpec.BoldHeaders = -1
        PrintSpec.UnderlineHeaders = -1
        PrintSpec.MatFormat = 1
        PrintSpec.NumColumns = columns
        PrintSpec.NumRows = rows
        PrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintSpec.BoldRowLabels = 1
        PrintSpec.MaxColumns = 6
        PrintSpec.LabelRuler = Rulers(8)
        PrintSpec.DataRuler = Rulers(8)
        Call MatrixPrinter.PrintMatrix(0, PrintSpec, table, names, heads, heads, Document)
        Call ReportPrinter.WriteBlankLine(Document)
    End Sub

End Class
End Namespace
