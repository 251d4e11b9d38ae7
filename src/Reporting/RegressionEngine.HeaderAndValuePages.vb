' Writes the text pages of a fitted-model report by sending rows, titles and formatting to
' ReportPrinter, all against the shared Report object. BuildHeaderPage and BuildValueTable do
' nothing unless VerboseFlag is 1. When it is, the header writes column labels for up to four
' parameters, and each BuildValueTable call adds one row of progress values under them.
' WriteReport always writes the final parameter table with confidence limits, fit statistics,
' model and transformation sections, and a sums-of-squares table when residual degrees of freedom
' are positive. Each section sets tab stops, turns formatting on with ApplyFormatting(Report, 1,
' 1), writes its title, then turns it off with (0, 0).
Namespace Reporting
Partial Friend NotInheritable Class RegressionEngine

#Region "Variable Declarations"

    ''' <summary>
    ''' Holds the lower and upper limits of the current parameter in elements 1 and 2, and element 0
    ''' is not used. It is re-dimensioned for every parameter, so a row with no residual degrees of
    ''' freedom prints Nothing in both limit columns.
    ''' </summary>
    Private OutputRow As Object()
    ''' <summary>
    ''' Holds up to four solution values at indexes 1 to 4. Slots past NumParms stay Nothing after
    ''' each ReDim.
    ''' </summary>
    Private ComputedValues As Object()

#End Region

    Private Sub BuildHeaderPage()

        If VerboseFlag = 1 Then

            ReportSettings.PageLayout.OutputWidth = 20

            ProgressReporter.DoEvents()

            Report.TitleRuler = Rulers(1)

            ReportPrinter.WriteTitleBlock(Report)

            ReportPrinter.ApplyTabStops(Rulers(1), Report)

            ReportPrinter.ApplyFormatting(Report, 1, 1)

            ReportPrinter.WriteSectionTitle(Messages(13), 0, Report)

            ReportPrinter.WriteBlankLine(Report)

            ' Indexes 1 to 4 are used and slots above NumParms stay Nothing, so the header always
            ' has four parameter columns. With NumParms = 2, names(3) and names(4) print empty.
            Dim names(4) As String
            For LoopIndex = 1 To 4
                If LoopIndex <= PlotParms.NumParms Then
                    names(LoopIndex) = ParmNames(LoopIndex)
                End If
            Next

            ReportPrinter.ApplyTabStops(Rulers(4), Report)

            ReportPrinter.WriteCells(StringTable.GetString(908445), 0, Messages(30), 0, "", 0, Report)

            ReportPrinter.WriteRow(Messages(28), 0, Messages(32), 0, Messages(32), 0, _
             names(1), 0, names(2), 0, names(3), 0, names(4), 0, Report)

            ReportPrinter.ApplyFormatting(Report, 0, 0)

            ' The second argument matches the Messages index of the title written above, as the
            ' later call with 4 does for Messages(4).
            ReportPrinter.AddSectionEntry(144, 13, SectionCount, Sections)

        End If

    End Sub

    Private Sub BuildValueTable()

        If VerboseFlag = 1 Then

            ' Re-dimensioning clears the previous row's values, so a smaller parameter count never
            ' reprints stale solutions.
            ReDim ComputedValues(4)

            ProgressReporter.DoEvents()

            For ParmIndex = 1 To PlotParms.NumParms
                If ParmIndex <= 4 Then
                    ComputedValues(ParmIndex) = Solution(ParmIndex)
                End If
            Next

            ' Writes seven value columns that line up with the seven label columns written by
            ' BuildHeaderPage.
            ReportPrinter.WriteRow(IterationCount, DecimalPlaces, _
             PlotParms.SumSquares, DecimalPlaces, _
             Damping, DecimalPlaces, _
             ComputedValues(1), DecimalPlaces, _
             ComputedValues(2), DecimalPlaces, _
             ComputedValues(3), DecimalPlaces, _
             ComputedValues(4), DecimalPlaces, Report)

        End If

    End Sub

    Private Sub WriteReport()

        ' In verbose mode this separates the progress table from the final report.
        If VerboseFlag = 1 Then
            ReportPrinter.WriteBlankLine(Report)
        End If

        ReportSettings.PageLayout.OutputWidth = 12 + PlotParms.NumParms

        Report.TitleRuler = Rulers(1)

        ReportPrinter.WriteTitleBlock(Report)

        ReportPrinter.ApplyTabStops(Rulers(1), Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        Report.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(Messages(4), 0, Report)

        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        ReportPrinter.AddSectionEntry(144, 4, SectionCount, Sections)

        ReportPrinter.ApplyTabStops(Rulers(7), Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        ReportPrinter.WriteRow(Messages(8), 0, "", 0, Messages(8), 0, Messages(10), 0, _
         Messages(29), 0, Messages(35), 0, Report)

        ' The confidence-level label is 100 * (1 - Alpha). For example, Alpha = 0.05 gives 95,
        ' followed by a table string.
        ReportPrinter.WriteRow(Messages(12), 0, StringTable.GetString(799489), 0, _
         Messages(9), 0, Messages(11), 0, _
         Format(100 * (1 - PlotParms.Alpha), "") & StringTable.GetString(912713), 0, _
         Format(100 * (1 - PlotParms.Alpha), "") & StringTable.GetString(912713), 0, Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        ' Residual degrees of freedom are observations minus parameters. For example, 10
        ' observations and 3 parameters give 7.
        ResidualDf = PlotParms.NumNmObs - PlotParms.NumParms

        If ResidualDf > 0 Then
            ' Abs makes the result independent of which tail TQuantile returns. With no residual
            ' degrees of freedom, the margin is 0 and no limits are computed.
            Margin = Math.Abs(NormalDistribution.TQuantile(PlotParms.Alpha / 2, ResidualDf))
        Else
            Margin = 0
        End If

        For ParmIndex = 1 To PlotParms.NumParms

            ReDim OutputRow(2)

            If ResidualDf > 0 Then
                ' Each limit is Solution ± Margin * DeltaVector. With Solution 4.0, DeltaVector
                ' 0.5 and margin 2.365, the limits are 2.8175 and 5.1825.
                OutputRow(1) = Solution(ParmIndex) - Margin * DeltaVector(ParmIndex)
                OutputRow(2) = Solution(ParmIndex) + Margin * DeltaVector(ParmIndex)
            End If

            ReportPrinter.WriteRow(ParmNames(ParmIndex), 0, _
             TermsA(ParmIndex), 0, _
             Solution(ParmIndex), DecimalPlaces, _
             DeltaVector(ParmIndex), DecimalPlaces, _
             OutputRow(1), DecimalPlaces, _
             OutputRow(2), DecimalPlaces, Report)
        Next

        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.ApplyTabStops(Rulers(3), Report)

        ' SSRegressionAdj works out to CtotalSS - SSError. For example, SSTotal 100, CtotalSS 40
        ' and SSError 10 give SSRegression 60 and SSRegressionAdj 30. It is clamped so it never
        ' goes negative.
        SSRegression = SSTotal - PlotParms.CtotalSS
        SSRegressionAdj = SSTotal - PlotParms.SSError - SSRegression
        If SSRegressionAdj < 0 Then
            SSRegressionAdj = 0
        End If

        ' The guard prevents division by zero when the corrected total is 0. With the figures
        ' above, RSquared is 30 / 40 = 0.75.
        If PlotParms.CtotalSS > 0 Then
            RSquared = SSRegressionAdj / PlotParms.CtotalSS
        Else
            RSquared = 0
        End If
        If RSquared < 0 Then
            RSquared = 0
        End If

        ReportPrinter.WriteCells(Messages(37), 0, _
         ValueFormatter.FormatValue(RSquared, StringTable.GetString(892374)), DecimalPlaces, Report)

        ReportPrinter.WriteCells(Messages(7), 0, IterationCount, 0, Report)

        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        Report.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(StringTable.GetString(924913), 0, Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        ReportPrinter.WriteCells(StringTable.GetString(567825) & PlotParms.Model, 0, Report)

        ReportPrinter.WriteCells(ModelPrefix & StringTable.GetString(567839) & TitleLineA, 0, Report)

        ReportPrinter.WriteCells(ModelSuffix & StringTable.GetString(567839) & ModelTitleUpper, 0, Report)

        ReportPrinter.WriteCells(StringTable.GetString(741213), 0, Report)

        ReportPrinter.WriteCells(StringTable.GetString(567825) & PlotParms.LabTranY, 0, Report)

        ' Only transformations whose ActiveFlags entry is positive are listed. Chr(84 + LoopIndex)
        ' labels slots 1 to 4 as U, V, W and X.
        For LoopIndex = 1 To 4
            If ActiveFlags(LoopIndex) > 0 Then
                ReportPrinter.WriteCells(Chr(84 + LoopIndex) & StringTable.GetString(567839) _
                 & PlotParms.LabTranXs(LoopIndex), 0, Report)
            End If
        Next

        ReportPrinter.WriteBlankLine(Report)

        ReportPrinter.ApplyFormatting(Report, 1, 1)

        Report.FirstSectionTitle = 1

        ReportPrinter.WriteSectionTitle(StringTable.GetString(924942), 0, Report)

        ReportPrinter.ApplyFormatting(Report, 0, 0)

        ReportPrinter.WriteCells(PlotParms.Mdl, 0, Report)

        ReportPrinter.WriteBlankLine(Report)

        ' Uses the same residual-degrees-of-freedom condition that controlled the confidence
        ' limits.
        If PlotParms.NumNmObs - PlotParms.NumParms > 0 Then

            ReportPrinter.ApplyTabStops(Rulers(3), Report)

            ReportPrinter.WriteBlankLine(Report)

            ReportPrinter.ApplyFormatting(Report, 1, 1)

            Report.FirstSectionTitle = 1

            ReportPrinter.WriteSectionTitle(Messages(36), 0, Report)

            ReportPrinter.WriteCells("", 0, "", 0, Messages(38), 0, Messages(39), 0, Report)

            ReportPrinter.WriteCells(Messages(41), 0, StringTable.GetString(797856), 0, _
             Messages(40), 0, Messages(42), 0, Report)

            ReportPrinter.ApplyFormatting(Report, 0, 0)

            ' This row has 1 degree of freedom, so SSRegression is printed both as the sum of
            ' squares and as the mean square.
            ReportPrinter.WriteCells(Messages(39), 0, 1, DecimalPlaces, _
             SSRegression, DecimalPlaces, _
             SSRegression, DecimalPlaces, Report)

            ReportPrinter.WriteCells(Messages(43), 0, PlotParms.NumParms, DecimalPlaces, _
             SSTotal - PlotParms.SSError, DecimalPlaces, _
             (SSTotal - PlotParms.SSError) / PlotParms.NumParms, DecimalPlaces, Report)

            ' This row is written only with more than one parameter, which keeps the divisor
            ' NumParms - 1 from being 0. For example, 30 / 2 gives a mean square of 15.
            If PlotParms.NumParms - 1 > 0 Then
                ReportPrinter.WriteCells(Messages(46), 0, PlotParms.NumParms - 1, DecimalPlaces, _
                 SSRegressionAdj, DecimalPlaces, _
                 SSRegressionAdj / (PlotParms.NumParms - 1), DecimalPlaces, Report)
            End If

            ' The mean square is SSError over residual degrees of freedom. For example, 10 / 7 ≈
            ' 1.43.
            If PlotParms.NumNmObs - PlotParms.NumParms > 0 Then
                ReportPrinter.WriteCells(Messages(45), 0, PlotParms.NumNmObs - PlotParms.NumParms, DecimalPlaces, _
                 PlotParms.SSError, DecimalPlaces, _
                 PlotParms.SSError / (PlotParms.NumNmObs - PlotParms.NumParms), DecimalPlaces, Report)
            End If

            ' The corrected and uncorrected total rows use NumNmObs - 1 and NumNmObs degrees of
            ' freedom, and neither has a mean square column.
            ReportPrinter.WriteCells(Messages(47), 0, PlotParms.NumNmObs - 1, DecimalPlaces, _
             PlotParms.CtotalSS, DecimalPlaces, Report)

            ReportPrinter.WriteCells(Messages(44), 0, PlotParms.NumNmObs, DecimalPlaces, _
             SSTotal, DecimalPlaces, Report)

            ReportPrinter.WriteBlankLine(Report)

        End If

    End Sub

End Class
End Namespace
