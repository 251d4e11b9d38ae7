' Builds the report output for a two-group proportion comparison from the shared Profile,
' _crossTab, _panelForm, _heModel and _bootModel state. RefreshReportData computes the 2x2 table
' measures and interval limits, then runs optional tests, interval searches and bootstrap
' preparation according to Profile's display flags and stage switches, and finally appends a note.
' BuildSectionTable and BuildVariantTable each fill a MatrixPrinter.MatrixSource with titles,
' layout settings from _crossTab, group row headings and response column labels, plus optional
' footers. Each then hands the source to PrintMatrixData with _heModel.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Prop2Inference2014

    Private Sub RefreshReportData()
        Profile.Status = 1

        OddsRatioCalculator.ComputeTableMeasures(Profile)
        ' The tests read the table's counts: group 1's successes and failures, then group 2's.
        Profile.Successes1 = Profile.Count11 : Profile.Failures1 = Profile.Count12
        Profile.Successes2 = Profile.Count21 : Profile.Failures2 = Profile.Count22
        ProportionStatistics.FillPanelResults(Profile, _panelForm)
        ' The limits of the difference by the Wald and the corrected z (interval rows 7 and 6), and
        ' the odds ratio's logit limits without the added halves (row 72).
        Dim z As Double = NormalDistribution.ComputeNormalQuantile(1 - Profile.Design.Alpha / 2)
        ' z is the two-sided normal quantile. For Alpha 0.05 it is the 0.975 quantile, about 1.96.
        ' Codes 5 and 6 take the same four counts and z, and write their results into Ch2Lev and
        ' RR.
        ErrorMetrics.ComputeBounds(5, Profile.Count11, Profile.Count12, Profile.Count21, Profile.Count22, z, Profile.Ch2Lev)
        ErrorMetrics.ComputeBounds(6, Profile.Count11, Profile.Count12, Profile.Count21, Profile.Count22, z, Profile.RR)
        ' ComputeOddsRatioLimits returns three sets of limits. Of these, only woolf's value and
        ' bounds are copied into the P2T SlopeRatio fields.
        Dim logit, iterative, woolf As ConfidenceLimits.ConLimType
        OddsRatioCalculator.ComputeOddsRatioLimits(Profile.Count11, Profile.Count12, Profile.Count21, Profile.Count22, z, logit, iterative, woolf)
        Profile.P2T.SlopeRatio = woolf.Value : Profile.P2T.SlopeRatioLower = woolf.Lower : Profile.P2T.SlopeRatioUpper = woolf.Upper

        Profile.TableCounts.Status = 1  'done formatting 
        ' The flags are numeric, and VB's Or on numbers is bitwise, so the tests run when any flag
        ' is nonzero. For example, 0 Or 0 Or 1 = 1.
        If (Profile.ShowChiSquareTests Or Profile.ShowExactTests Or Profile.ShowCorrectedTests) Then
            TableTests.RunTableTests(Profile.TableCounts)
        End If

        If (Profile.ShowOddsRatios Or Profile.ShowRatioTests) Then
            OddsRatioCalculator.CalculateOddsRatios(Profile.TableCounts)
        End If

        ' AndAlso short-circuits, so the LowerCount/UpperCount comparison is only evaluated when
        ' the secondary stage is active and ratio tests are shown.
        If (Profile.SecondaryStage.Active <> 0 AndAlso Profile.ShowRatioTests <> 0) AndAlso Profile.InputRecord.LowerCount <= Profile.InputRecord.UpperCount Then
            OddsRatioCalculator.ComputeRatioSearchInterval(Profile.SecondaryStage, _panelForm)
        End If

        If Profile.PrimaryStage.Active <> 0 AndAlso Profile.ShowDifferenceTests <> 0 Then
            OddsRatioCalculator.ComputeStepSearchInterval(Profile.PrimaryStage, _panelForm)
        End If

        If Profile.TertiaryStage.Active <> 0 AndAlso Profile.ShowDifferenceTests <> 0 Then
            ' The tertiary stage's CI value is seeded with the current estimate before its limits
            ' are computed. The mode argument is passed as 0 here and as 1 for the quaternary
            ' stage.
            Profile.TertiaryStage.CI.Value = Profile.Estimate.Value
            Dim c As Integer = 0
            HypothesisCalculator.ComputeConfidenceLimits(c, Profile.TertiaryStage)
        End If

        If Profile.QuaternaryStage.Active <> 0 AndAlso Profile.ShowRatioTests <> 0 Then
            ' The quaternary CI starts as a copy of the difference interval and then has its
            ' bounds rescaled. For example, a lower of -0.4 becomes -0.2 and an upper of 0.3
            ' becomes 0.6.
            Profile.QuaternaryStage.CI = Profile.DifferenceInterval

            Profile.QuaternaryStage.CI.Lower = Profile.QuaternaryStage.CI.Lower / 2.0#

            ' An upper bound of -2 or less is not doubled. It is replaced with -1.7E+308, close to
            ' the most negative Double.
            If Profile.QuaternaryStage.CI.Upper > -2 Then
                Profile.QuaternaryStage.CI.Upper = Profile.QuaternaryStage.CI.Upper * 2.0#
            Else
                Profile.QuaternaryStage.CI.Upper = -1.7E+308
            End If

            Dim c As Integer = 1
            HypothesisCalculator.ComputeConfidenceLimits(c, Profile.QuaternaryStage)
        End If

        If _bootModel.Active <> 0 Then
            OddsRatioCalculator.PrepareBootstrapData(Profile, _bootModel, _panelForm)
        End If
        'NOTES
        With _panelForm
            ' The note is appended after every computation above has run.
            NoteWriter.AppendText(.RichTextBox_Notes, StringTable.GetString(1186864))
        End With

    End Sub

    ''' <summary>
    ''' Lays out a two-row, four-column grid with one row per group, fills it from
    ''' FillStatisticsGrid, and adds footers explaining the equality test.
    ''' </summary>
    Private Sub BuildSectionTable()

        Dim c As MatrixPrinter.MatrixSource


        c.ConfigureEmphasis(True, True)

        c.SectionTitle2 = StringTable.GetString(730673)
        c.SectionTreeTitleAdd2 = _crossTab.SectionAddLong
        c.HeaderStyle = _crossTab.Bp(1).ValueLabels
        c.ColumnJustify = _crossTab.ColumnJustifyType
        c.ColumnWidthMode = _crossTab.ColumnWidthType
        c.CustomColumnWidthText = _crossTab.CustomColumnWidthString
        ' The header flag is fixed at 1 here, while BuildVariantTable takes it from
        ' _crossTab.SplitColumnHeadings.
        c.HeaderFlag = 1
        c.DoubleSpaced = False
        c.ShowTotal = False
        c.CornerLabel = Profile.CornerText
        c.ColumnHeading2 = Profile.ColumnTitle

        ' Columns 1 to 2 with four columns each give the four labelled columns filled below.
        c.Allocate(1, 2, 4)

        c.RowHeadings(1) = Profile.Group1Label
        c.RowHeadings(2) = Profile.Group2Label


        ' The two response columns share one suffix string, and the last two columns use fixed
        ' strings.
        c.ColumnLabels(1) = Profile.ResponseLabel1 & StringTable.GetString(915130)
        c.ColumnLabels(2) = Profile.ResponseLabel2 & StringTable.GetString(915130)
        c.ColumnLabels(3) = StringTable.GetString(927845)
        c.ColumnLabels(4) = StringTable.GetString(1186899)

        FillStatisticsGrid(c.Tables(1).Cells)

        '---------------------------------------------------------------------- 
        'Add test of equality of proportions explanation      
        c.FooterCount = 1 ' row 1

        ' VB arrays are zero-based, so ReDim to FooterCount 1 gives indices 0 and 1. Footers are
        ' written from index 1.
        ReDim c.Footers(c.FooterCount)

        ' InStr returns a 1-based position, or 0 when the text is absent. The first footer's
        ' wording therefore depends on whether ResponseLabel1 contains that string.
        If InStr(Profile.ResponseLabel1, StringTable.GetString(50054)) <> 0 Then
            c.Footers(c.FooterCount) = StringTable.GetString(1186922) & Profile.ResponseLabel1 & StringTable.GetString(1186953)
        Else
            c.Footers(c.FooterCount) = StringTable.GetString(1186972) & Profile.ResponseLabel1 & StringTable.GetString(1187001)
        End If

        If Profile.equalv > 0 Then

            c.FooterCount = c.FooterCount + 1

            ' Preserve keeps the footer already written while a slot is added for the second one.
            ReDim Preserve c.Footers(c.FooterCount)

            ' Values 1 and 2 share the opening string and the quoted sm1, and differ only in the
            ' closing string.
            Select Case Profile.equalv
                Case 1
                    c.Footers(c.FooterCount) = StringTable.GetString(1187018) & ValueFormatter.Quote(CStr(Profile.sm1), False) & StringTable.GetString(1187087)
                Case 2
                    c.Footers(c.FooterCount) = StringTable.GetString(1187018) & ValueFormatter.Quote(CStr(Profile.sm1), False) & StringTable.GetString(1187136)
            End Select
        End If

        MatrixPrinter.PrintMatrixData(c, _heModel)
    End Sub

    ''' <summary>
    ''' d picks one of four displays, 0 to 3, each with its own title and fill routine. Any other
    ''' value leaves both the title and the cells unset.
    ''' </summary>
    Private Sub BuildVariantTable(d As Integer)

        Dim x As MatrixPrinter.MatrixSource


        x.ConfigureEmphasis(True, True)

        Select Case d
            Case 0
                x.SectionTitle2 = StringTable.GetString(674290)
            Case 1
                x.SectionTitle2 = StringTable.GetString(674315)
            Case 2
                x.SectionTitle2 = StringTable.GetString(674358)
            Case 3
                x.SectionTitle2 = StringTable.GetString(674625)
        End Select

        x.SectionTreeTitleAdd2 = _crossTab.SectionAddLong
        x.HeaderStyle = _crossTab.Bp(1).ValueLabels
        x.ColumnJustify = _crossTab.ColumnJustifyType
        x.ColumnWidthMode = _crossTab.ColumnWidthType
        x.CustomColumnWidthText = _crossTab.CustomColumnWidthString
        x.HeaderFlag = _crossTab.SplitColumnHeadings
        x.DoubleSpaced = False
        x.CornerLabel = Profile.CornerText
        x.ColumnHeading2 = Profile.ColumnTitle


        ' Two columns per value label hold the two responses labelled below.
        x.Allocate(1, 2, 2)  'col begin, col end, cols per value label

        x.RowHeadings(1) = Profile.Group1Label
        x.RowHeadings(2) = Profile.Group2Label

        'note since alt isn't a label it goes before the column headings on the stacked row definition 
        x.ColumnLabels(1) = Profile.ResponseLabel1
        x.ColumnLabels(2) = Profile.ResponseLabel2
        With x.Tables(1)

            Select Case d
                Case 0
                    ' Every fill routine receives the cells, grand total, row totals and column
                    ' totals of table 1, with True as the last argument.
                    ExportRawValues(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                Case 1
                    FillBasePercentages(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                Case 2
                    WriteProportionOutput(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
                Case 3
                    FillTotalPercentages(.Cells, .GrandTotal, .RowTotals, .ColumnTotals, True)
            End Select
        End With

        ' Unlike BuildSectionTable, there is no fixed first footer here, so footers exist only
        ' when equalv is positive and the text goes straight into index 1.
        If Profile.equalv > 0 Then

            x.FooterCount = 1

            ReDim x.Footers(x.FooterCount)

            Select Case Profile.equalv
                Case 1
                    x.Footers(1) = StringTable.GetString(1187018) & ValueFormatter.Quote(CStr(Profile.sm1), False) & StringTable.GetString(1187087)
                Case 2
                    x.Footers(1) = StringTable.GetString(1187018) & ValueFormatter.Quote(CStr(Profile.sm1), False) & StringTable.GetString(1187136)
            End Select
        End If
        MatrixPrinter.PrintMatrixData(x, _heModel)
    End Sub

End Class
End Namespace
