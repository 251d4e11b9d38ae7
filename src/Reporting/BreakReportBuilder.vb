Namespace Reporting

''' <summary>
''' Appraisal ratio study (procedure 96): the ratio study of procedure 370
''' (AnalysisState2.BuildRatioReport) on the cells of this procedure's older panel, whose
''' captions are hidden; its cells are taken by their kinds and places. The two variable lists
''' (cells 1, 2) are the appraised values and the sale prices, one variable each a ratio of the
''' two, more the ratio of their sums; cell 3 the group variable, cells 4 and 5 a subset variable
''' and its values; cells 10 and 11 the lowest and highest ratio kept, where a number is typed;
''' the date variable, time adjustment switch, first and last sale dates, the date adjusted to and
''' the monthly rate (cells 6, 7, 8, 9, 22, 12). The report check boxes are, in their order, the
''' summary, ratio statistics, sales list, value statistics, skewness, confidence limits,
''' price-related bias, excluded sales, normality, tests across groups, equal variances, the
''' ratio on sale price and notes; the combos 27, 26, 37, 39 the percent of the median, trimmed
''' percent, confidence and bias confidence, and 38 the alpha of every test.
''' </summary>
Friend NotInheritable Class BreakReportBuilder

    Private Shared ReadOnly Moves As Integer() = {3, 12, 4, 18, 5, 19, 6, 88, 7, 131, 12, 94, 14, 21, 15, 27, 16, 25, 17, 31, 18, 35, 19, 32,
        20, 28, 21, 23, 23, 66, 28, 70, 24, 68, 25, 76, 57, 26, 27, 132, 26, 134, 37, 33, 39, 29, 38, 30, 38, 67, 38, 69, 38, 71, 38, 77}

    Friend Sub BuildReport(ByRef procedureId As Integer, ByRef cells() As ReportTypes.CellRecord, ByRef panel As FENBEFEN.PanelFrm)
        Dim settings(160) As ReportTypes.CellRecord
        For k As Integer = 0 To 160
            ReDim settings(k).Values(0)
        Next
        For k As Integer = 0 To Moves.Length - 1 Step 2
            settings(Moves(k + 1)).Values(0) = cells(Moves(k)).Values(0)
        Next
        Dim appraised, sales As Integer
        Dim list() As Factors.FactorType = Nothing
        CellWriter.ReadVariables(cells(1).Values(0), 0, 0, appraised, list)
        CellWriter.ReadVariables(cells(2).Values(0), 0, 0, sales, list)
        If appraised = 1 AndAlso sales = 1 Then
            settings(15).Values(0) = FENBEFEN.Enums._RatioType.OneAppOneSale
            settings(2).Values(0) = cells(1).Values(0)
            settings(3).Values(0) = cells(2).Values(0)
        Else
            settings(15).Values(0) = FENBEFEN.Enums._RatioType.SumAppSumSale
            settings(13).Values(0) = cells(1).Values(0)
            settings(14).Values(0) = cells(2).Values(0)
        End If
        ' A limit applies where a number is typed, a date where a date is.
        For Each pair As Integer() In {({10, 9, 127}), ({11, 10, 128})}
            If IsNumeric(cells(pair(0)).Values(0)) Then settings(pair(2)).Values(0) = 1
        Next
        settings(9).Values(0) = cells(10).Values(0)
        settings(10).Values(0) = cells(11).Values(0)
        For Each pair As Integer() In {({8, 90, 129}), ({9, 91, 130}), ({22, 93, 0})}
            If IsDate(cells(pair(0)).Values(0)) Then
                settings(pair(1)).Values(0) = CDate(cells(pair(0)).Values(0)).ToOADate()
                settings(pair(2)).Values(0) = 1
            End If
        Next
        Call New AnalysisState2().BuildRatioReport(procedureId, settings, panel)
    End Sub

End Class

End Namespace
