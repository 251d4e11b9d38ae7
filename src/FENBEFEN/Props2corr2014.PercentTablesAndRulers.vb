' Turns the four cell counts of a two-by-two table held in _calcState into three percentage views:
' shares of the grand total, row percentages and column percentages. It also builds the fixed
' ruler layouts used by the report printer. Only FillCombinedTable derives the row totals, column
' totals and grand total from the four counts and stores them back in _calcState. FillPercentTable
' and FillMarginalTable just read those stored totals, so their figures agree with the counts only
' once those totals are current. Each fill method writes into caller-owned arrays at indices 1 and
' 2 and leaves index 0 untouched.
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014

    ''' <summary>
    ''' Expresses every cell and margin as a percentage of the grand total. For counts 10, 30, 20
    ''' and 40 (total 100) the cells read 10, 30, 20 and 40. The row margins in vaTMat read 40 and
    ''' 60, the column margins in vaTTot read 30 and 70, and vaCSTot reads 100. vaCRMat needs both
    ''' bounds of at least 2, and vaTMat and vaTTot an upper bound of at least 2.
    ''' </summary>
    Private Sub FillPercentTable(ByRef vaCRMat As Object(,), ByRef vaCSTot As Object, ByRef vaTMat As Object(), ByRef vaTTot As Object(), Optional ByVal WriteStringFlag As Boolean = True)

        Dim dblRMABIS As Double
        Dim dblRMABXIS As Double
        Dim dblRMAIOS1 As Double = 0
        Dim dblRMAIOS2 As Double = 0
        Dim dblRMADIS1 As Double = 0
        Dim dblRMADIS2 As Double = 0
        Dim dblRMABCR As Double
        Dim dblRMABCS1 As Double = 0
        Dim dblRMABCS2 As Double = 0


        dblRMABIS = 0
        dblRMABXIS = 0
        dblRMABCR = 0

        ' A zero or negative total skips all division, so every output stays 0, including the
        ' grand cell, which then reads 0 rather than 100.
        If _calcState.fltTotalCases > 0 Then

            dblRMAIOS1 = 100 * _calcState.fltInStudy1GivProf2 / _calcState.fltTotalCases
            dblRMAIOS2 = 100 * _calcState.fltInStudy2GivProf1 / _calcState.fltTotalCases
            dblRMADIS1 = 100 * _calcState.fltInStudy1Only / _calcState.fltTotalCases
            dblRMADIS2 = 100 * _calcState.fltInStudy2Only / _calcState.fltTotalCases
            ' The fltInProfStudy fields are the row sums and the fltNotInProfStudy fields the
            ' column sums, as FillCombinedTable builds them, so vaTMat receives row shares and
            ' vaTTot column shares.
            dblRMABCS1 = 100 * _calcState.fltInProfStudy1 / _calcState.fltTotalCases
            dblRMABCS2 = 100 * _calcState.fltInProfStudy2 / _calcState.fltTotalCases
            dblRMABIS = 100 * _calcState.fltNotInProfStudy1 / _calcState.fltTotalCases
            dblRMABXIS = 100 * _calcState.fltNotInProfStudy2 / _calcState.fltTotalCases
            dblRMABCR = 100

        End If

        ' With the flag set, each value is formatted with the state's number format and gets
        ' _cellSuffix appended. Otherwise the raw Double is boxed into the Object slot so callers
        ' can compute with it.
        If WriteStringFlag = True Then
            vaCRMat(1, 1) = ValueFormatter.FormatValue(dblRMAIOS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(1, 2) = ValueFormatter.FormatValue(dblRMAIOS2, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 1) = ValueFormatter.FormatValue(dblRMADIS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 2) = ValueFormatter.FormatValue(dblRMADIS2, _calcState.NumberFormat) & _cellSuffix

            vaTMat(1) = ValueFormatter.FormatValue(dblRMABCS1, _calcState.NumberFormat) & _cellSuffix
            vaTMat(2) = ValueFormatter.FormatValue(dblRMABCS2, _calcState.NumberFormat) & _cellSuffix

            vaTTot(1) = ValueFormatter.FormatValue(dblRMABIS, _calcState.NumberFormat) & _cellSuffix
            vaTTot(2) = ValueFormatter.FormatValue(dblRMABXIS, _calcState.NumberFormat) & _cellSuffix

            vaCSTot = ValueFormatter.FormatValue(dblRMABCR, _calcState.NumberFormat) & _cellSuffix
        Else
            vaCRMat(1, 1) = dblRMAIOS1
            vaCRMat(1, 2) = dblRMAIOS2
            vaCRMat(2, 1) = dblRMADIS1
            vaCRMat(2, 2) = dblRMADIS2

            vaTMat(1) = dblRMABCS1
            vaTMat(2) = dblRMABCS2

            vaTTot(1) = dblRMABIS
            vaTTot(2) = dblRMABXIS

            vaCSTot = dblRMABCR

        End If

    End Sub


    ''' <summary>
    ''' Computes row percentages, where each cell is divided by its own row total. For counts 10,
    ''' 30, 20 and 40 the rows are 40 and 60, giving 25, 75, 33.3 and 66.7. The row margins are 100
    ''' and 100, and the column margins are 30 and 70.
    ''' </summary>
    Private Sub FillCombinedTable(ByRef vaCRMat As Object(,), ByRef vaCSTot As Object, ByRef vaTMat As Object(), ByRef vaTTot As Object(), Optional ByVal WriteStringFlag As Boolean = True)

        Dim dblPetBR As Double
        Dim dblPetBIS As Double
        Dim dblPetIOS1 As Double = 0
        Dim dblPetIOS2 As Double = 0
        Dim dblPetDIS1 As Double = 0
        Dim dblPetDIS2 As Double = 0
        Dim dblPetBCR As Double
        Dim dblPetBCS1 As Double = 0
        Dim dblPetBCS2 As Double = 0


        dblPetBR = 0
        dblPetBIS = 0
        dblPetBCR = 0

        ' Recomputes the margins from the four counts and overwrites them in the shared
        ' _calcState, which the other two fill methods then read. Row 1 is (1,1)+(1,2), row 2 is
        ' (2,1)+(2,2), and the columns are (1,1)+(2,1) and (1,2)+(2,2).
        _calcState.fltInProfStudy1 = _calcState.fltInStudy1GivProf2 + _calcState.fltInStudy2GivProf1
        _calcState.fltInProfStudy2 = _calcState.fltInStudy1Only + _calcState.fltInStudy2Only
        _calcState.fltNotInProfStudy1 = _calcState.fltInStudy1GivProf2 + _calcState.fltInStudy1Only
        _calcState.fltNotInProfStudy2 = _calcState.fltInStudy2GivProf1 + _calcState.fltInStudy2Only
        _calcState.fltTotalCases = _calcState.fltInProfStudy1 + _calcState.fltInProfStudy2

        ' Each row is guarded on its own, so an empty row keeps 0 in its cells while the other row
        ' is still computed.
        If _calcState.fltInProfStudy1 > 0 Then
            dblPetIOS1 = 100 * _calcState.fltInStudy1GivProf2 / _calcState.fltInProfStudy1
            dblPetIOS2 = 100 * _calcState.fltInStudy2GivProf1 / _calcState.fltInProfStudy1
        End If

        If _calcState.fltInProfStudy2 > 0 Then
            dblPetDIS1 = 100 * _calcState.fltInStudy1Only / _calcState.fltInProfStudy2
            dblPetDIS2 = 100 * _calcState.fltInStudy2Only / _calcState.fltInProfStudy2
        End If

        ' Both row margins are fixed at 100 because each row's cells are already shares of that
        ' row. The column margins show each column's share of the grand total.
        If _calcState.fltTotalCases > 0 Then
            dblPetBCS1 = 100
            dblPetBCS2 = 100
            dblPetBR = 100 * _calcState.fltNotInProfStudy1 / _calcState.fltTotalCases
            dblPetBIS = 100 * _calcState.fltNotInProfStudy2 / _calcState.fltTotalCases
            dblPetBCR = 100
        End If

        If WriteStringFlag = True Then
            vaCRMat(1, 1) = ValueFormatter.FormatValue(dblPetIOS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(1, 2) = ValueFormatter.FormatValue(dblPetIOS2, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 1) = ValueFormatter.FormatValue(dblPetDIS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 2) = ValueFormatter.FormatValue(dblPetDIS2, _calcState.NumberFormat) & _cellSuffix

            vaTMat(1) = ValueFormatter.FormatValue(dblPetBCS1, _calcState.NumberFormat) & _cellSuffix
            vaTMat(2) = ValueFormatter.FormatValue(dblPetBCS2, _calcState.NumberFormat) & _cellSuffix

            vaTTot(1) = ValueFormatter.FormatValue(dblPetBR, _calcState.NumberFormat) & _cellSuffix
            vaTTot(2) = ValueFormatter.FormatValue(dblPetBIS, _calcState.NumberFormat) & _cellSuffix

            vaCSTot = ValueFormatter.FormatValue(dblPetBCR, _calcState.NumberFormat) & _cellSuffix
        Else
            ' In numeric mode the row percentages are replaced by fractions of the grand total,
            ' with row shares in the first row and column shares in the second. With counts 10,
            ' 30, 20 and 40 this gives 0.4, 0.6, 0.3 and 0.7, while the margins keep the 0–100
            ' scale.
            If _calcState.fltTotalCases > 0 Then
                dblPetIOS1 = _calcState.fltInProfStudy1 / _calcState.fltTotalCases
                dblPetIOS2 = _calcState.fltInProfStudy2 / _calcState.fltTotalCases
                dblPetDIS1 = _calcState.fltNotInProfStudy1 / _calcState.fltTotalCases
                dblPetDIS2 = _calcState.fltNotInProfStudy2 / _calcState.fltTotalCases
            End If

            vaCRMat(1, 1) = dblPetIOS1
            vaCRMat(1, 2) = dblPetIOS2
            vaCRMat(2, 1) = dblPetDIS1
            vaCRMat(2, 2) = dblPetDIS2

            vaTMat(1) = dblPetBCS1
            vaTMat(2) = dblPetBCS2

            vaTTot(1) = dblPetBR
            vaTTot(2) = dblPetBIS

            vaCSTot = dblPetBCR
        End If

    End Sub

    ''' <summary>
    ''' Computes column percentages, where each cell is divided by its own column total. For counts
    ''' 10, 30, 20 and 40 the columns are 30 and 70, giving 33.3, 66.7, 42.9 and 57.1. The column
    ''' margins are 100 and 100, and the row margins are 40 and 60.
    ''' </summary>
    Private Sub FillMarginalTable(ByRef vaCRMat As Object(,), ByRef vaCSTot As Object, ByRef vaTMat As Object(), ByRef vaTTot As Object(), Optional ByVal WriteStringFlag As Boolean = True)

        Dim dblBrWckBR As Double
        Dim dblBrWckBIS As Double
        Dim dblBrWckIOS1 As Double = 0
        Dim dblBrWckIOS2 As Double = 0
        Dim dblBrWckDIS1 As Double = 0
        Dim dblBrWckDIS2 As Double = 0
        Dim dblBrWckBCR As Double
        Dim dblBrWckBCS1 As Double = 0
        Dim dblBrWckBCS2 As Double = 0


        dblBrWckBR = 0
        dblBrWckBIS = 0
        dblBrWckBCR = 0

        ' Column 1 is guarded separately from column 2, so a column with no cases leaves its two
        ' cells at 0.
        If _calcState.fltNotInProfStudy1 > 0 Then

            dblBrWckIOS1 = 100 * _calcState.fltInStudy1GivProf2 / _calcState.fltNotInProfStudy1
            dblBrWckDIS1 = 100 * _calcState.fltInStudy1Only / _calcState.fltNotInProfStudy1

        End If

        If _calcState.fltNotInProfStudy2 > 0 Then

            dblBrWckIOS2 = 100 * _calcState.fltInStudy2GivProf1 / _calcState.fltNotInProfStudy2
            dblBrWckDIS2 = 100 * _calcState.fltInStudy2Only / _calcState.fltNotInProfStudy2

        End If


        ' The column margins are fixed at 100 because each column's cells are shares of that
        ' column. The row margins are shares of the grand total, and with no cases all of them
        ' stay 0.
        If _calcState.fltTotalCases > 0 Then
            dblBrWckBR = 100
            dblBrWckBIS = 100
            dblBrWckBCS1 = 100 * _calcState.fltInProfStudy1 / _calcState.fltTotalCases
            dblBrWckBCS2 = 100 * _calcState.fltInProfStudy2 / _calcState.fltTotalCases
            dblBrWckBCR = 100
        End If

        If WriteStringFlag = True Then

            vaCRMat(1, 1) = ValueFormatter.FormatValue(dblBrWckIOS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(1, 2) = ValueFormatter.FormatValue(dblBrWckIOS2, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 1) = ValueFormatter.FormatValue(dblBrWckDIS1, _calcState.NumberFormat) & _cellSuffix
            vaCRMat(2, 2) = ValueFormatter.FormatValue(dblBrWckDIS2, _calcState.NumberFormat) & _cellSuffix

            vaTMat(1) = ValueFormatter.FormatValue(dblBrWckBCS1, _calcState.NumberFormat) & _cellSuffix
            vaTMat(2) = ValueFormatter.FormatValue(dblBrWckBCS2, _calcState.NumberFormat) & _cellSuffix

            vaTTot(1) = ValueFormatter.FormatValue(dblBrWckBR, _calcState.NumberFormat) & _cellSuffix
            vaTTot(2) = ValueFormatter.FormatValue(dblBrWckBIS, _calcState.NumberFormat) & _cellSuffix

            vaCSTot = ValueFormatter.FormatValue(dblBrWckBCR, _calcState.NumberFormat) & _cellSuffix
        Else
            vaCRMat(1, 1) = dblBrWckIOS1
            vaCRMat(1, 2) = dblBrWckIOS2
            vaCRMat(2, 1) = dblBrWckDIS1
            vaCRMat(2, 2) = dblBrWckDIS2

            vaTMat(1) = dblBrWckBCS1
            vaTMat(2) = dblBrWckBCS2

            vaTTot(1) = dblBrWckBR
            vaTTot(2) = dblBrWckBIS

            vaCSTot = dblBrWckBCR

        End If


    End Sub


    ''' <summary>
    ''' Fills the shared _rulers array with the tab layouts the report printer uses, one layout per
    ''' slot.
    ''' </summary>
    Private Sub InitializeRulers()

        ' ReDim without Preserve discards any earlier rulers and leaves slots 0 to 15. Slots 0 and
        ' 9 are never set here and keep their default value.
        ReDim _rulers(15)

        ReportPrinter.SetRulerSixTabStops(_rulers(1), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(2), 7, 0.5, 1.5, 2.75, 4, 5.25, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(3), 7, 0.5, 2, 3.1, 4.2, 5, 5.8, 6.5, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(4), 7, 0.5, 2.75, 4, 5.25, 5.75, 6.5, 7, 0, 0, 0, 0, 0, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(5), 7, 0.5, 1.75, 3, 4.25, 5.5, 6, 6.5, 0, 0, 0, 0, 0, 0, 0)

        ' Slot 7 uses the ten-stop setter and slots 12 and 15 the seven-stop setter. Because each
        ' call targets its own slot, the out-of-order calls (slot 6 after slot 8) give the same
        ' result as index order.
        ReportPrinter.SetRulerTenTabStops(_rulers(7), 9, 0.5, 2, 3, 3.8, 4.5, 5.4, 6.3, 7, 7.1, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(8), 5, 0.5, 3, 5.4, 7, 7.1, 7.2, 1, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(6), 7, 0.5, 1.5, 2.6, 4.2, 5, 5.3, 7, 0, 0, 0, 1, 1, 0, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(10), 7, 0.5, 3.5, 4.5, 5.5, 6.5, 6.6, 6.7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(11), 7, 0.5, 1.7, 2.6, 3.5, 4.6, 5.7, 6.2, 1, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSevenTabStops(_rulers(12), 8, 0.5, 2.5, 3.35, 4.2, 5.05, 5.9, 6.2, 7, 0, 1, 1, 1, 1, 1, 0, 0)
        ReportPrinter.SetRulerSixTabStops(_rulers(13), 7, 0.5, 3.1, 4.2, 5.4, 6.6, 6.9, 7, 0, 1, 1, 1, 1, 1, 1)
        ReportPrinter.SetRulerSixTabStops(_rulers(14), 7, 0.5, 1.6, 2.65, 4.2, 5, 5.3, 7, 0, 0, 0, 1, 1, 0, 1)
        ReportPrinter.SetRulerSevenTabStops(_rulers(15), 8, 0.5, 2.3, 3.15, 4, 4.85, 5.7, 6, 7, 0, 1, 1, 1, 1, 1, 0, 0)

    End Sub

End Class
End Namespace
