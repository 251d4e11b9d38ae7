' Builds a secondary statistics matrix for a contingency report and prints it to _document. Layout
' settings come from _crossTab, while titles, headings and the four Show flags come from
' _calcState. Each enabled flag claims the next table slot in a fixed order: Pearson, adjusted,
' marginal, percent. The table is filled by its matching method, and a row label is then assigned
' in the same order. An optional sample-size footer is added before printing.
Namespace FENBEFEN
Partial Public NotInheritable Class Props2corr2014
	
#Region " Variable Declarations "
#End Region
	
#Region "  Contingency Table "


    ''' <summary>
    ''' Nothing is printed unless at least one of the four Show flags is nonzero.
    ''' </summary>
    Private Sub BuildSecondaryTable()

        Dim rRep As Reporting.MatrixPrinter.MatrixSource
        Dim iRows As Integer

        rRep.ConfigureEmphasis(True, True)
        rRep.SectionTitle2 = Reporting.StringTable.GetString(674454)
        rRep.SectionTreeTitleAdd2 = _crossTab.SectionAddLong
        rRep.HeaderStyle = _crossTab.Bp(1).ValueLabels
        rRep.ColumnJustify = _crossTab.ColumnJustifyType
        rRep.ColumnWidthMode = _crossTab.ColumnWidthType
        rRep.CustomColumnWidthText = _crossTab.CustomColumnWidthString
        rRep.HeaderFlag = _crossTab.SplitColumnHeadings
        rRep.DoubleSpaced = True
        rRep.CornerLabel = _calcState.CornerTitle
        rRep.ColumnHeading2 = _calcState.ColumnTitle

        ' Count the rows to add.

        iRows += If(_calcState.ShowPearson <> 0, 1, 0)
        iRows += If(_calcState.ShowAdjusted <> 0, 1, 0)
        iRows += If(_calcState.ShowMarginal <> 0, 1, 0)
        iRows += If(_calcState.ShowPercent <> 0, 1, 0)

        ' iRows gets one per enabled flag: for example, with ShowPearson and ShowPercent set it is
        ' 2. With none set, the method returns before allocating or printing anything.
        If iRows = 0 Then
            Return
        End If

        ' This call is reached only after the zero check, so it always gets at least one row.
        ' RowHeadings and ColumnLabels are then filled at indices 1 and 2.
        rRep.Allocate(iRows, 2, 2)

        ' Add left heading
        rRep.RowHeadings(1) = _calcState.RowHeading1
        rRep.RowHeadings(2) = _calcState.RowHeading2

        ' Add sub-heading 
        rRep.ColumnLabels(1) = _calcState.ColumnLabel1
        rRep.ColumnLabels(2) = _calcState.ColumnLabel2

        Dim iI As Integer = 0

        Dim SectionRight As String = Reporting.StringTable.GetString(29085)

        If _hideLabels <> 0 Then
            SectionRight = ""
        End If

        ' Fill report

        If _calcState.ShowPearson <> 0 Then
            ' iI advances only for enabled flags, so results pack into consecutive tables from 1.
            ' For example, with only Adjusted and Marginal set, FillCombinedTable fills table 1
            ' and FillMarginalTable fills table 2.
            iI += 1
            ReadStatistics(rRep.Tables(iI).Cells, rRep.Tables(iI).GrandTotal, rRep.Tables(iI).RowTotals, rRep.Tables(iI).ColumnTotals, True)
        End If
        If _calcState.ShowAdjusted <> 0 Then
            iI += 1
            FillCombinedTable(rRep.Tables(iI).Cells, rRep.Tables(iI).GrandTotal, rRep.Tables(iI).RowTotals, rRep.Tables(iI).ColumnTotals, True)
        End If
        If _calcState.ShowMarginal <> 0 Then
            iI += 1
            FillMarginalTable(rRep.Tables(iI).Cells, rRep.Tables(iI).GrandTotal, rRep.Tables(iI).RowTotals, rRep.Tables(iI).ColumnTotals, True)
        End If
        If _calcState.ShowPercent <> 0 Then
            iI += 1
            FillPercentTable(rRep.Tables(iI).Cells, rRep.Tables(iI).GrandTotal, rRep.Tables(iI).RowTotals, rRep.Tables(iI).ColumnTotals, True)
        End If

        ' Save the row labels.
        iI = 0
        ' The label pass tests the flags in the same order as the fill pass, so each label lands
        ' on the table it names. Slot 0 is not used.
        ReDim rRep.RowLabels2(rRep.TableCount)
        If _calcState.ShowPearson <> 0 Then
            iI += 1
            rRep.RowLabels2(iI) = Reporting.StringTable.GetString(623777)
        End If
        If _calcState.ShowAdjusted <> 0 Then
            iI += 1
            rRep.RowLabels2(iI) = Reporting.StringTable.GetString(1068536)
        End If
        If _calcState.ShowMarginal <> 0 Then
            iI += 1
            rRep.RowLabels2(iI) = Reporting.StringTable.GetString(1068561)
        End If
        If _calcState.ShowPercent <> 0 Then
            iI += 1
            rRep.RowLabels2(iI) = Reporting.StringTable.GetString(945732)
        End If


        ' An AliasDefn of zero or less adds no footer. Modes 1 and 2 differ only in the closing
        ' text after the formatted vSamplesize.
        If _calcState.AliasDefn > 0 Then
            ' An AliasDefn above 2 still sets FooterCount to 1 but leaves Footers(1) unassigned,
            ' because the Select has no other case.
            rRep.FooterCount = 1
            ReDim rRep.Footers(rRep.FooterCount)
            Select Case _calcState.AliasDefn
                Case 1
                    rRep.Footers(1) = Reporting.StringTable.GetString(1187018) + Reporting.ValueFormatter.FormatValue(CStr(_calcState.vSamplesize), False) + Reporting.StringTable.GetString(1187087)
                Case 2
                    rRep.Footers(1) = Reporting.StringTable.GetString(1187018) + Reporting.ValueFormatter.FormatValue(CStr(_calcState.vSamplesize), False) + Reporting.StringTable.GetString(1187136)
            End Select
        End If

        ' Printing comes last, after every table, label and footer has been set on rRep.
        Reporting.MatrixPrinter.PrintMatrixData(rRep, _document)

    End Sub

#End Region


End Class
End Namespace
