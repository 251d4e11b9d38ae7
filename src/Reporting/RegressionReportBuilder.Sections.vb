Namespace Reporting
Partial Friend NotInheritable Class RegressionReportBuilder

    ''' <summary>
    ''' The variance inflation factors of the ridge trace as a table: one row per K, as the
    ''' second trace plot draws them.
    ''' </summary>
    Private Sub WriteVifTraceTable()
        PrintTraceTable(StringTable.GetString(1246057) & GroupNames(VariableCount), 2)
    End Sub

    ''' <summary>The standardized coefficients of the ridge trace as a table, one row per K.</summary>
    Private Sub PrintCoefficientTraceTable()
        PrintTraceTable(StringTable.GetString(1182042) & GroupNames(VariableCount), 1)
    End Sub

    ''' <summary>
    ''' Prints trace values (1 the primary, 2 the secondary values) for K from Results(0) to
    ''' Results(CountPlots), a row per K and a column per predictor.
    ''' </summary>
    Private Sub PrintTraceTable(ByVal title As String, ByVal trace As Integer)
        ReportPrinter.AddSectionEntry(115, 115, TableNumber, SectionList)
        ReportSettings.PageLayout.OutputWidth = 4 + CountPlots
        Global.Reporting.MatrixPrinter.ResetPrintType(MatrixPrinter)
        MatrixPrinter.Page = ReportHeader.Ptt
        MatrixPrinter.SectionTitle = title
        MatrixPrinter.Dbl = ZeroValue
        For RowCursor = 1 To 6
            MatrixPrinter.ColFormat(RowCursor) = FormatSpecs(1)
        Next
        MatrixPrinter.NumHeaders = 1
        MatrixPrinter.BoldHeaders = -1
        MatrixPrinter.UnderlineHeaders = -1
        MatrixPrinter.MatFormat = 1
        MatrixPrinter.NumRows = 1 + CountPlots
        MatrixPrinter.NumColumns = MaxIndex
        MatrixPrinter.MaxRows = ReportSettings.PageLayout.PageLimit
        MatrixPrinter.MaxColumns = 6
        MatrixPrinter.LabelRuler = RulerList(2)
        MatrixPrinter.DataRuler = RulerList(2)
        MatrixPrinter.CornerText1 = StringTable.GetString(352830)
        ReDim TextRow(1 + CountPlots)
        ReDim TableRowLabels(MaxIndex)
        ReDim TableValues(1 + CountPlots, MaxIndex)
        For MatrixRowIndex = 1 To 1 + CountPlots
            TextRow(MatrixRowIndex) = ValueFormatter.FormatValue(Results(MatrixRowIndex - 1).XValue, FormatSpecs(2))
            For RowCursor = 1 To MaxIndex
                If trace = 1 Then
                    TableValues(MatrixRowIndex, RowCursor) = Results(MatrixRowIndex - 1).PrimaryValues(RowCursor)
                Else
                    TableValues(MatrixRowIndex, RowCursor) = Results(MatrixRowIndex - 1).SecondaryValues(RowCursor)
                End If
            Next
        Next
        For RowCursor = 1 To MaxIndex
            TableRowLabels(RowCursor) = Factors(MapIndex(RowCursor)).VarName
        Next
        Global.Reporting.MatrixPrinter.PrintMatrix(0, MatrixPrinter, TableValues, TextRow, TableRowLabels, GroupNames, ReportHeader)
    End Sub

    ''' <summary>The footnote of a coefficient page: the K the ridge estimates were computed at.</summary>
    Private Sub WriteFootnotes()
        ReportPrinter.WriteCells(StringTable.GetString(352830) & StringTable.GetString(50054) & ValueFormatter.FormatValue(Results(CurrentGroup).KValue, FormatSpecs(2)), 0, ReportHeader)
    End Sub

    ''' <summary>
    ''' A residual plot of the chosen ridge fit: kind 4 against the response, kind 5 against
    ''' predictor term. Plot kind, editing and labels come from the panel rows style, edit, label.
    ''' </summary>
    Private Sub BuildScatterPlotGroup(ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal label As Integer)
        Dim plot As ScatterPlots.SpInParmsType
        Dim points() As ScatterPlots.PlotArrayType
        Dim count As Integer
        plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        plot.VariableLabels = CInt(Sections(label).Values(0))
        plot.EditInteractive = CInt(Sections(edit).Values(0))
        plot.PlotSubType = Sections(style).PlotSubType
        plot.ShowRadiusPct = Sections(style).ShowRadiusPct
        plot.ShowAlpha = Sections(style).ShowAlpha
        plot.ShowNoInt = Sections(style).ShowNoInt
        plot.NumGroups = 1
        ReDim plot.GroupName(1)
        plot.GroupName(1) = StringTable.GetString(120110)
        plot.Labels.G = plot.GroupName(1)
        plot.Labels.YVar = GroupNames(VariableCount)
        plot.Labels.Y = StringTable.GetString(567891) & plot.Labels.YVar
        plot.Labels.XVar = If(kind = 4, GroupNames(VariableCount), GroupNames(term))
        plot.Labels.X = plot.Labels.XVar
        plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
        plot.Labels.XVarDataType = DataTypes.DataKind.Number
        plot.Labels.YVarDataType = DataTypes.DataKind.Number
        plot.OutMsg = StringTable.GetString(If(kind = 4, 906402, 906455))
        ReDim points(SelectedCount)
        For CurrentRow = 1 To SelectedCount
            If Residuals(CurrentRow) <> -1.7E+308 Then
                count += 1
                points(count).Group = 1
                points(count).W = 1
                points(count).F = 1
                points(count).Y = Residuals(CurrentRow)
                If kind = 4 Then
                    points(count).X = YValues(CurrentRow)
                Else
                    CellWriter.ReadRecord(RowIndexList(CurrentRow), VarCount, ValueList, ValueBuffer, SkipFlag)
                    points(count).X = ValueBuffer(Factors(MapIndex(term)).Var.VarNo)
                End If
                points(count).Text = CStr(RowIndexList(CurrentRow))
            End If
        Next CurrentRow
        If count > 0 Then
            plot.NumRows = count
            PlotWriter2.WritePlot(plot, points, FormatDecimals, ColumnFormats, Sections(style).Values(0), MainPanel)
        End If
    End Sub

End Class
End Namespace
