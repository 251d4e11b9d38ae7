Namespace Reporting
Partial Friend NotInheritable Class ReportBuilder21

    ''' <summary>The pictures of the net and gross adjustment plot (slot 345).</summary>
    Private _adjustmentNames(3) As String

#Region "Boxplot for net and gross adjustments"
    ''' <summary>
    ''' The net adjustment (price after the last rule less the sale price) and the gross adjustment
    ''' (the sum of the rules' absolute adjustments) of each comparable, as the adjustment grid plots
    ''' its values; slots 346 and 347 hold the plot settings and the editing switch.
    ''' </summary>
    Private Sub BuildAdjustmentReport()
        Dim plotData(,) As Double
        Dim itemNames() As String
        Dim seriesNames() As String
        Dim yrow As String

        _plotCount = _tableCompCount * 2
        If LabelCount > 1 Then
            yrow = StringTable.GetString(1295369) & DataTypes(LabelIndex).Label(0)
        Else
            yrow = StringTable.GetString(754038)
        End If

        ReDim plotData(_tableCompCount, 2)
        ReDim itemNames(_tableCompCount)
        For RowIndex = 1 To _tableCompCount
            With Items(ItemIndexes(RowIndex))
                plotData(RowIndex, 1) = .SalePriceAdj(ColumnBase) - .SalePrice
                plotData(RowIndex, 2) = .AbsDollarAdj
                itemNames(RowIndex) = .Label(0)
            End With
        Next RowIndex
        seriesNames = {"", StringTable.GetString(1292354), StringTable.GetString(1292385)}

        ReportWriter4.WriteInteractionPlot(_tableCompCount, 2, plotData, itemNames, seriesNames, StringTable.GetString(1295276), StringTable.GetString(1295315), StringTable.GetString(1295350), yrow, "", _boxPlotData)
        Call ReportWriter4.ShowPlotForm(FENBEFEN.Enums._FormType.BoxPlotSpread, 0, _plotCount, _boxPlotData, _frameIndex, _adjustmentNames, _sectionItems(346).Values(0), _sectionItems(347).Values(0), _panelForm, _isDirty)
    End Sub

    ''' <summary>The picture section of the net and gross adjustment plot, as InitializeSectionLayout writes its own.</summary>
    Private Sub ConfigureSecondPage()
        If _frameIndex > 0 Then
            Sheet.PictureSizeFlag = 1
            Sheet.FirstSectionTitle = 1
            If LabelCount > 1 Then
                FooterLine = StringTable.GetString(1295369) & DataTypes(LabelIndex).Label(0)
            Else
                FooterLine = StringTable.GetString(754038)
            End If
            ReportPrinter.WritePictureSection(_frameIndex, FooterLine, "", "", 1, 2, 14, _adjustmentNames, _countLimit, _headerNames, _rulers, _sectionList, Sheet)
        End If
    End Sub
#End Region

    ''' <summary>The picture section of the sale price plot ShowSalesGrid writes.</summary>
    Private Sub ConfigureFirstPage()
        If _cycleCount > 0 Then
            Sheet.PictureSizeFlag = 1
            Sheet.FirstSectionTitle = 1
            If LabelCount > 1 Then
                FooterLine = StringTable.GetString(1295534) & DataTypes(LabelIndex).Label(0)
            Else
                FooterLine = StringTable.GetString(754166)
            End If
            ReportPrinter.WritePictureSection(_cycleCount, FooterLine, "", "", 1, 2, 14, _itemNotes, _countLimit, _headerNames, _rulers, _sectionList, Sheet)
        End If
    End Sub

End Class
End Namespace
