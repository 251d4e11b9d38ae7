' Prints three matrix sections of a factor-analysis report and splits a score-coefficient table
' into column bands. Each printing routine registers a section entry, sets the output width,
' resets and refills the shared PrintSpec, builds row and column label arrays, and passes a matrix
' to MatrixPrinter.PrintMatrix, followed by a blank line and a page header. RowLabels,
' ColumnLabels and PrintSpec are class-level state that each routine overwrites, so every section
' rebuilds its own labels before printing. BuildPagedSections computes scores first when they are
' not prepared, then sets StartColumn and EndColumn before each PrintScoreCoefficients call.
Namespace Reporting
Partial Friend NotInheritable Class FactorAnalysisReport

#Region " Subroutines "

    ''' <summary>
    ''' Prints two matrices in turn: CovMatrix, with LabelPrefix row labels and the first NumFactors
    ''' entries of Factors as column labels, then Standardized, with XLabelPrefix row labels and the
    ''' next NumObservations entries of Factors.
    ''' </summary>
    Private Sub PrintMatrices()
        Dim Line As Integer = 23
        Dim pc As Integer = 23

        Call ReportPrinter.AddSectionEntry(Line, pc, PageIndex, SectionList)

        ' Width grows with the column count; for example, NumCols 3 gives a width of 7.
        ReportSettings.PageLayout.OutputWidth = 4 + NumCols

'    <Reset Columns to Normal>
'    <Header>
        Call MatrixPrinter.ResetPrintType(PrintSpec)
        PrintSpec.Page = Document.Ptt
        PrintSpec.SectionTitle = Messages(21) & StringTable.GetString(50054) & LabelPrefix & StringTable.GetString(50054) & Messages(22)
        PrintSpec.Dbl = DecimalPlaces
        For ItemIndex = 1 To 6
            PrintSpec.ColFormat(ItemIndex) = StringTable.GetString(892355)
        Next ItemIndex
        PrintSpec.NumHeaders = 1
        PrintSpec.BoldHeaders = -1
        PrintSpec.UnderlineHeaders = -1
        PrintSpec.MatFormat = 1
        PrintSpec.NumColumns = NumCols
        PrintSpec.NumRows = NumFactors
        PrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintSpec.BoldRowLabels = 1
        PrintSpec.MaxColumns = 5
        PrintSpec.LabelRuler = Rulers(8)
        PrintSpec.DataRuler = Rulers(8)

        ' The upper bound is NumCols, so index 0 is left empty and labels fill indices 1 through
        ' NumCols, numbered from 1.
        RowLabels = New String( NumCols ) {}
        For ItemIndex = 1 To NumCols
            RowLabels(ItemIndex) = LabelPrefix & CStr(ItemIndex)
        Next ItemIndex

        ColumnLabels = New String( NumFactors ) {}
        For ItemIndex = 1 To NumFactors
            ColumnLabels(ItemIndex) = ColumnWriter.FormatFactor( Factors(ItemIndex), FactorOptions, 0 )
        Next ItemIndex

        Call MatrixPrinter.PrintMatrix(0, PrintSpec, CovMatrix, ColumnLabels, RowLabels, RowLabels, Document)
        Call ReportPrinter.WriteBlankLine(Document)

        Line = 23
        pc = 23
        Call ReportPrinter.AddSectionEntry(Line, pc, PageIndex, SectionList)

        ReportSettings.PageLayout.OutputWidth = 4 + NumCols

'    <Reset Columns to Normal>
'    <Header>
        Call MatrixPrinter.ResetPrintType(PrintSpec)
        PrintSpec.Page = Document.Ptt
        PrintSpec.SectionTitle = Messages(21) & StringTable.GetString(50054) & XLabelPrefix & StringTable.GetString(50054) & Messages(22)
        PrintSpec.Dbl = DecimalPlaces
        For ItemIndex = 1 To 6
            PrintSpec.ColFormat(ItemIndex) = StringTable.GetString(892355)
        Next ItemIndex
        PrintSpec.NumHeaders = 1
        PrintSpec.BoldHeaders = -1
        PrintSpec.UnderlineHeaders = -1
        PrintSpec.MatFormat = 1
        PrintSpec.NumRows = NumObservations
        PrintSpec.NumColumns = NumCols
        PrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintSpec.BoldRowLabels = 1
        PrintSpec.MaxColumns = 5
        PrintSpec.LabelRuler = Rulers(8)
        PrintSpec.DataRuler = Rulers(8)

        RowLabels = New String( NumCols ) {}
        For ItemIndex = 1 To NumCols
            RowLabels(ItemIndex) = XLabelPrefix & CStr(ItemIndex)
        Next ItemIndex

        ColumnLabels = New String( NumObservations ) {}
        ' Skips the factor entries already used above; with NumFactors 2 and NumObservations 3,
        ' Factors(3) to Factors(5) become ColumnLabels(1) to ColumnLabels(3).
        For ItemIndex = 1 + NumFactors To NumObservations + NumFactors
            ColumnLabels(ItemIndex - NumFactors) = ColumnWriter.FormatFactor( Factors(ItemIndex), FactorOptions, 0 )
        Next ItemIndex

        Call MatrixPrinter.PrintMatrix(0, PrintSpec, Standardized, ColumnLabels, RowLabels, RowLabels, Document)
        Call ReportPrinter.WriteBlankLine(Document)

        Call PrintPageHeader()

    End Sub

    ''' <summary>
    ''' Prints one combined matrix with a row for every factor and observation entry and 2 * NumCols
    ''' value columns taken from PartialLoadings.
    ''' </summary>
    Private Sub PrintCovarianceTable()
        Dim Line As Integer
        Dim pc As integer

        Call ProgressReporter.DoEvents()

        Line = 50
        pc = 50

        Call ReportPrinter.AddSectionEntry( Line, pc, PageIndex, SectionList )

        ' Width counts all factor and observation columns, plus 4.
        ReportSettings.PageLayout.OutputWidth = 4 + NumFactors + NumObservations

'    <Reset Columns to Normal>
'    <Header>
        Call MatrixPrinter.ResetPrintType(PrintSpec)
        PrintSpec.Page = Document.Ptt
        PrintSpec.SectionTitle = Messages(50)
        PrintSpec.Dbl = DecimalPlaces
        For ItemIndex = 1 To 6
            PrintSpec.ColFormat(ItemIndex) = StringTable.GetString(892355)
        Next ItemIndex
        PrintSpec.NumHeaders = 1
        PrintSpec.BoldHeaders = -1
        PrintSpec.UnderlineHeaders = -1
        PrintSpec.MatFormat = 1
        PrintSpec.NumRows = NumFactors + NumObservations
        PrintSpec.NumColumns = 2 * NumCols
        PrintSpec.MaxRows = ReportSettings.PageLayout.PageLimit
        PrintSpec.BoldRowLabels = 1
        PrintSpec.MaxColumns = 5
        PrintSpec.LabelRuler = Rulers(8)
        PrintSpec.DataRuler = Rulers(8)

        ' ReDim discards the earlier labels; the first NumCols use LabelPrefix and the second
        ' NumCols use XLabelPrefix, both numbered from 1.
        ReDim RowLabels( NumCols * 2 )
        For ItemIndex = 1 To NumCols
            RowLabels( ItemIndex ) = LabelPrefix & CStr( ItemIndex )
        Next ItemIndex
        For ItemIndex = NumCols + 1 To NumCols + NumCols
            RowLabels( ItemIndex ) = XLabelPrefix & CStr( ItemIndex - NumCols )
        Next ItemIndex

        ReDim ColumnLabels(NumFactors + NumObservations)
        For ItemIndex = 1 To NumFactors + NumObservations
            ColumnLabels(ItemIndex) = ColumnWriter.FormatFactor(Factors(ItemIndex), FactorOptions, 0)
        Next ItemIndex

        ' The first half of each row is copied straight from PartialLoadings, and the second half
        ' is read from PartialLoadings columns that start after MinDim.
        ReDim ExpandedMatrix(NumFactors + NumObservations, 2 * NumCols)
        For ColumnIdx = 1 To NumFactors + NumObservations
			For VarIndex = 1 To 2 * NumCols
                If VarIndex <= NumCols Then
                    ExpandedMatrix(ColumnIdx, VarIndex) = PartialLoadings(ColumnIdx, VarIndex)
                Else
                    ' With NumCols 3 and MinDim 5, VarIndex values 4 to 6 read PartialLoadings
                    ' columns 6 to 8.
                    ExpandedMatrix(ColumnIdx, VarIndex) = PartialLoadings(ColumnIdx, VarIndex + MinDim - NumCols)
				End If
			Next VarIndex
        Next ColumnIdx

        Call MatrixPrinter.PrintMatrix(0, PrintSpec, ExpandedMatrix, ColumnLabels, RowLabels, RowLabels, Document)
        Call ReportPrinter.WriteBlankLine(Document)

        Call PrintPageHeader()

    End Sub

    Private Sub BuildPagedSections()

        ' Scores are computed only when not yet prepared; a non-empty ErrorMessage ends the
        ' routine before any labels are built or printed.
        If IsPrepared = 0 Then
            Call ComputeScores()
            If Len(ErrorMessage) > 0 Then Exit Sub
        End If

        ' SymbolCount sets the largest band of columns handed to one PrintScoreCoefficients call.
        SymbolCount = 6

        RowLabels = New String( 2 * NumCols ) {}
        For ItemIndex = 1 To NumCols
            RowLabels(ItemIndex) = LabelPrefix & CStr(ItemIndex)
        Next ItemIndex
        For ItemIndex = 1 To NumCols
            RowLabels(ItemIndex + NumCols) = XLabelPrefix & CStr(ItemIndex)
        Next ItemIndex

        ' Case examples: NumCols 3 gives one call covering columns 1 to 6; NumCols 5 gives two
        ' calls, 1 to 5 and 6 to 10; NumCols 8 gives bands 1 to 6, 7 to 12 and 13 to 16.
        If 2 * NumCols <= SymbolCount Then
            StartColumn = 1
            EndColumn = NumCols * 2
            Call PrintScoreCoefficients()
        ElseIf NumCols <= SymbolCount Then
            StartColumn = 1
            EndColumn = NumCols
            Call PrintScoreCoefficients()
            StartColumn = 1 + NumCols
            EndColumn = NumCols * 2
            Call PrintScoreCoefficients()
        Else
            For RowCount = 1 To 2 * NumCols Step SymbolCount
                StartColumn = RowCount
                EndColumn = RowCount + SymbolCount - 1
                ' Clamps the last band to the final column; with 16 columns the third band ends at
                ' 16 instead of 18.
                If EndColumn > 2 * NumCols Then
                    EndColumn = 2 * NumCols
                End If
                Call PrintScoreCoefficients()
            Next RowCount
        End If

        Call ProgressReporter.DoEvents()

    End Sub

#End Region

End Class
End Namespace
