Namespace Reporting
Partial Friend NotInheritable Class TwoStageRegression

    ''' <summary>
    ''' A residual plot of the second-stage fit: kind 4 against the response, kind 5 against model
    ''' variable term (an index into Vars). The plot kind, editing and label settings come from
    ''' the panel rows style, edit and label.
    ''' </summary>
    Private Sub PlotScatter(ByVal term As Integer, ByVal kind As Integer, ByVal style As Integer, ByVal edit As Integer, ByVal label As Integer)
        Dim plot As ScatterPlots.SpInParmsType
        Dim points() As ScatterPlots.PlotArrayType
        ' The same per-row count ComputeResiduals reads, so the row buffer covers every model
        ' variable that term can name.
        Dim columnLimit As Integer = _responseCount + _model.Intercept + _model.NumXexVars + _model.NumVenVars
        Dim missingFlag As Integer
        plot.Formtype = FENBEFEN.Enums._FormType.ScatPlotFrm1
        plot.VariableLabels = CInt(_plotSpecs(label).ParagraphValues(0))
        plot.EditInteractive = CInt(_plotSpecs(edit).ParagraphValues(0))
        plot.PlotSubType = _plotSpecs(style).PlotSubType
        plot.ShowRadiusPct = _plotSpecs(style).ShowRadiusPct
        plot.ShowAlpha = _plotSpecs(style).ShowAlpha
        plot.ShowNoInt = _plotSpecs(style).ShowNoInt
        ' All points go into this one group, so the plot never splits points by group.
        plot.NumGroups = 1
        ReDim plot.GroupName(1)
        plot.GroupName(1) = StringTable.GetString(120110)
        plot.Labels.G = plot.GroupName(1)
        plot.Labels.YVar = _model.Collab(1)
        plot.Labels.Y = StringTable.GetString(567891) & plot.Labels.YVar
        plot.Labels.XVar = If(kind = 4, _model.Collab(1), _model.Collab(term))
        plot.Labels.X = plot.Labels.XVar
        plot.Labels.T = plot.Labels.Y & StringTable.GetString(567973) & plot.Labels.X
        plot.Labels.XVarDataType = DataTypes.DataKind.Number
        plot.Labels.YVarDataType = DataTypes.DataKind.Number
        plot.OutMsg = StringTable.GetString(If(kind = 4, 906402, 906455))
        ' The points are 1-based and aligned with RowsNoMissing, like _yValues, so
        ' ComputeResiduals must have filled _yValues for this run first.
        plot.NumRows = _model.NumRowsNoMissing
        ReDim points(plot.NumRows)
        For k As Integer = 1 To plot.NumRows
            points(k).Group = 1
            points(k).W = 1
            points(k).F = 1
            ' Y is always the residual (actual minus predicted) stored by ComputeResiduals for the
            ' same row position.
            points(k).Y = _yValues(k)
            If kind = 4 Then
                ' For kind 4 the stored actual value is reused, so no row is read again.
                points(k).X = CDbl(_rawValues(k))
            Else
                ' Other kinds read the source row again to get the value of Vars(term). These rows
                ' had no missing values in ReadData, so missingFlag is not checked.
                CellWriter.ReadRowValues(_model.RowsNoMissing(k), columnLimit, _model.VT, _rowData, missingFlag)
                points(k).X = CDbl(_rowData(_model.Vars(term).Var.VarNo))
            End If
            ' Each point is tagged with its worksheet row number rather than its position in the
            ' list.
            points(k).Text = CStr(_model.RowsNoMissing(k))
        Next k
        PlotWriter2.WritePlot(plot, points, _sectionIndex, _sectionNames, _plotSpecs(style).ParagraphValues(0), _parentPanel)
    End Sub

    ''' <summary>
    ''' The structural equation: the response as the fitted combination of the model variables,
    ''' Beta(b) multiplying Vars(b + 1); with an intercept the first coefficient stands alone.
    ''' </summary>
    Private Sub WriteStructuralEquation()
        Dim equation As String = ""
        ' With an intercept the loop runs one extra pass for the constant. For example, with an
        ' intercept and 2 variables, b runs 1 to 3: Beta(1) alone, then Beta(2) with Collab(3) and
        ' Beta(3) with Collab(4).
        For b As Integer = 1 To _model.NumXexVars + _model.NumVenVars + _model.Intercept
            If b = 1 And _model.Intercept = 1 Then
                equation = ValueFormatter.FormatValue(_model.Beta(b), _formatStrings(3))
            Else
                ' A joining string is added only once the equation has text, so the first term
                ' starts bare. String 959485 is added first only when the coefficient is zero or
                ' more.
                If Len(equation) > 0 Then
                    If _model.Beta(b) >= 0 Then equation &= StringTable.GetString(959485)
                    equation &= StringTable.GetString(50054)
                End If
                equation &= ValueFormatter.FormatValue(_model.Beta(b), _formatStrings(3)) & StringTable.GetString(193246) & _model.Collab(b + 1)
            End If
        Next b
        ReportSettings.PageLayout.OutputWidth = 9
        ReportPrinter.AddSectionEntry(146, 3, _rulerPosition, _sectionLists)
        _report.TitleRuler = _rulers(6)
        ReportPrinter.WriteTitleBlock(_report)
        ReportPrinter.ApplyTabStops(_rulers(1), _report)
        ReportPrinter.ApplyFormatting(_report, 1, 1)
        ReportPrinter.WriteSectionTitle(StringTable.GetString(1171787), 0, _report)
        ReportPrinter.WriteBlankLine(_report)
        ReportPrinter.ApplyFormatting(_report, 0, 0)
        ' The response label and its suffix go on their own line, above the equation.
        ReportPrinter.WriteCells(_model.Collab(1) & StringTable.GetString(512827), 0, _report)
        ReportPrinter.WriteCells(equation, 0, _report)
        ' The notes are written before the section breaks, so they stay under the equation.
        WriteFooterNotes()
        ReportPrinter.WriteSectionBreaks(_report)
    End Sub

    ''' <summary>The notes of the fit (a singular first stage, the Hausman test) under a table.</summary>
    Private Sub WriteFooterNotes()
        ' An empty message prints nothing. ReadData resets _warningMessage on every run, so a
        ' warning from an earlier fit does not repeat.
        If _warningMessage <> "" Then ReportPrinter.WriteCells(_warningMessage, 0, _report)
        If _hausmanMessage <> "" Then ReportPrinter.WriteCells(_hausmanMessage, 0, _report)
    End Sub

End Class
End Namespace
