Namespace Reporting
''' <summary>
''' The box plot windows of the procedures: their input (one value per row, with one or two
''' grouping factors, or a table of cell means) and the writing of the plot into a new metafile
''' after the window has edited its settings.
''' </summary>
Partial Module ReportWriter4

    ''' <summary>Report kinds of the covariance procedures that add slope and curvature tests.</summary>
    Public Enum ScrType
        RegOneRsp_CurvilinTest = 428
        RegOneRsp_SlopeTest = 429
    End Enum

    Private Const Missing As Double = -1.7E+308

#Region "Plot input"

    ''' <summary>
    ''' Starts a box plot input of numRows rows: the factor names (factor 1 on the group axis,
    ''' the response on the value axis, factor 2 in the legend), titles and level names.
    ''' </summary>
    Private Sub StartInput(ByRef box As BoxPlotRendering.BoxPlotInStructure, ByVal numRows As Integer, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String)
        Dim count1 As Integer = If(names1 Is Nothing, 1, Math.Max(names1.Length - 1, 1))
        Dim count2 As Integer = If(names2 Is Nothing, 1, Math.Max(names2.Length - 1, 1))
        With box.SPL
            .NumRows = numRows
            .NumGrp1s = count1
            .NumGrp2s = count2
            .NumGroups = count1 * count2
            ReDim .Grp1Name(count1)
            ReDim .Grp2Name(count2)
            ReDim .GroupName(.NumGroups)
            For level1 As Integer = 1 To count1
                .Grp1Name(level1) = If(names1 Is Nothing, "", names1(level1))
                For level2 As Integer = 1 To count2
                    .Grp2Name(level2) = If(names2 Is Nothing, "", names2(level2))
                    .GroupName((level1 - 1) * count2 + level2) = Trim(.Grp1Name(level1) & " " & .Grp2Name(level2))
                Next
            Next
            .Labels.X = name1
            .Labels.XVar = name1
            .Labels.Y = responseName
            .Labels.YVar = responseName
            .Labels.G = name2
            .Labels.T = title
            .Labels.T1 = subtitle
        End With
        ReDim box.XYData(numRows)
    End Sub

    ''' <summary>Row of a box plot input: a value of level1 of factor 1 and level2 of factor 2.</summary>
    Private Sub SetRow(ByRef box As BoxPlotRendering.BoxPlotInStructure, ByVal row As Integer, ByVal value As Double, ByVal level1 As Integer, ByVal level2 As Integer)
        With box.XYData(row)
            .Y = value
            .Grp1 = level1
            .Grp2 = level2
            .Group = (level1 - 1) * box.SPL.NumGrp2s + level2
            .F = 1
            .W = 1
        End With
    End Sub

    ''' <summary>
    ''' The input of box plots by two factors: values 1 to n with their levels of factor 1
    ''' (levels1) and factor 2 (levels2).
    ''' </summary>
    Sub BoxPlotByGroups(ByVal n As Integer, ByVal count1 As Integer, ByVal count2 As Integer, ByVal values() As Double, ByVal levels1() As Integer, ByVal levels2() As Integer, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        StartInput(box, n, names1, names2, name1, responseName, name2, title, subtitle)
        For row As Integer = 1 To n
            SetRow(box, row, values(row), levels1(row), levels2(row))
        Next
    End Sub

    Sub CreateDataSet(ByVal n As Integer, ByVal count1 As Integer, ByVal count2 As Integer, ByVal values() As Double, ByVal levels1() As Integer, ByVal levels2() As Integer, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        BoxPlotByGroups(n, count1, count2, values, levels1, levels2, names1, names2, name1, responseName, name2, title, subtitle, box)
    End Sub

    ''' <summary>The input of box plots by one factor: values 1 to n with their levels.</summary>
    Sub BoxPlotSingleFactor(ByVal n As Integer, ByVal count1 As Integer, ByVal values() As Double, ByVal levels1() As Integer, ByVal names1() As String, ByVal name1 As String, ByVal responseName As String, ByVal title As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        StartInput(box, n, names1, Nothing, name1, responseName, "", title, "")
        For row As Integer = 1 To n
            SetRow(box, row, values(row), levels1(row), 1)
        Next
    End Sub

    Sub CreateGroupDataSet(ByVal n As Integer, ByVal count1 As Integer, ByVal values() As Double, ByVal levels1() As Integer, ByVal names1() As String, ByVal name1 As String, ByVal responseName As String, ByVal title As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        BoxPlotSingleFactor(n, count1, values, levels1, names1, name1, responseName, title, box)
    End Sub

    ''' <summary>The input of a plot of the means 1 to n of the levels of one factor.</summary>
    Sub WriteMeanPlot(ByVal n As Integer, ByVal means() As Double, ByVal names() As String, ByVal name1 As String, ByVal responseName As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        StartInput(box, n, names, Nothing, name1, responseName, "", title, subtitle)
        box.SPL.ProcDataInputType = FENBEFEN.Enums._ProcDataInputType.MeansPlot
        box.SPL.YErrorInputType = FENBEFEN.Enums._UserErrorInputType.NoError
        For row As Integer = 1 To n
            SetRow(box, row, means(row), row, 1)
        Next
    End Sub

    ''' <summary>
    ''' The input of an interaction plot of a table of cell means: table(i, j) of level i of factor
    ''' 1 and level j of factor 2, missing cells left out.
    ''' </summary>
    Sub WriteInteractionPlot(ByVal count1 As Integer, ByVal count2 As Integer, ByVal table(,) As Double, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        StartInput(box, count1 * count2, names1, names2, name1, responseName, name2, title, subtitle)
        box.SPL.ProcDataInputType = FENBEFEN.Enums._ProcDataInputType.MeansPlot
        box.SPL.YErrorInputType = FENBEFEN.Enums._UserErrorInputType.NoError
        Dim row As Integer = 0
        For level1 As Integer = 1 To count1
            For level2 As Integer = 1 To count2
                If table(level1, level2) = Missing Then Continue For
                row += 1
                SetRow(box, row, table(level1, level2), level1, level2)
            Next
        Next
        box.SPL.NumRows = row
    End Sub

    Sub BuildBoxPlotStructure(ByVal count1 As Integer, ByVal count2 As Integer, ByVal table(,) As Double, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        WriteInteractionPlot(count1, count2, table, names1, names2, name1, responseName, name2, title, subtitle, box)
    End Sub

    Sub FillPlotStructure(ByVal count1 As Integer, ByVal count2 As Integer, ByVal table(,) As Double, ByVal names1() As String, ByVal names2() As String, ByVal name1 As String, ByVal responseName As String, ByVal name2 As String, ByVal title As String, ByVal subtitle As String, ByRef box As BoxPlotRendering.BoxPlotInStructure)
        WriteInteractionPlot(count1, count2, table, names1, names2, name1, responseName, name2, title, subtitle, box)
    End Sub

#End Region

#Region "Plot windows"

    ''' <summary>
    ''' Writes a box plot window's plot of a filled input into a new metafile, whose name is added
    ''' to fileNames (numPlots counts them). With interactive editing on (and not in batch mode)
    ''' and the window allowed, the box plot window of form kind formType first edits the plot
    ''' settings inString; Cancel keeps them.
    ''' </summary>
    Sub ShowPlotForm(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As FormOption, ByVal numValues As Integer, ByRef box As BoxPlotRendering.BoxPlotInStructure, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByVal editInteractive As Integer, ByRef panel As FENBEFEN.PanelFrm, ByVal showWindow As Boolean)
        If numValues <= 0 OrElse box.XYData Is Nothing Then Exit Sub
        PlotWriter2.AddMetaFile(box.SPL, numPlots, fileNames, "BoxPlot")
        box.SPL.Formtype = formType
        box.SPL.PlotSubType = formOption
        box.SPL.EditInteractive = editInteractive
        box.InString = inString
        box.SPL.GraphicsInitType = FENBEFEN.Enums._GraphicsInitType.Page2Init
        If showWindow AndAlso editInteractive <> 0 AndAlso Not ReportSettings.IsBatchMode Then
            Dim window As FENBEFEN.BoxPlotFrm = AppContext.ActiveDocument.GetBoxPlotForm()
            window.Temp = CType(box.Clone, BoxPlotRendering.BoxPlotInStructure)
            window.Temp.SPL.GraphicsInitType = 2
            window.FormKind = formType
            window.ProcDataInputType = box.SPL.ProcDataInputType
            window.ShowDialog()
            If Not window.Aborted Then
                inString = window.Temp.InString
                box.InString = inString
            End If
            window.Dispose()
        End If
        Dim plot As BoxPlotRendering.BoxPlotStructure
        plot.PreparePlot(formType, box.SPL.ProcDataInputType, inString)
        BoxPlotRendering.DrawBoxPlot(box, plot, New System.ComponentModel.BackgroundWorker)
    End Sub

    Sub WriteBoxPlotForm(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As FormOption, ByVal numValues As Integer, ByRef box As BoxPlotRendering.BoxPlotInStructure, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByVal editInteractive As Integer, ByRef panel As FENBEFEN.PanelFrm, ByVal showWindow As Boolean)
        ShowPlotForm(formType, formOption, numValues, box, numPlots, fileNames, inString, editInteractive, panel, showWindow)
    End Sub

    Sub WritePlotSection(ByVal formType As FENBEFEN.Enums._FormType, ByVal formOption As FormOption, ByVal numValues As Integer, ByRef box As BoxPlotRendering.BoxPlotInStructure, ByRef numPlots As Integer, ByRef fileNames() As String, ByRef inString As String, ByVal editInteractive As Integer, ByRef panel As FENBEFEN.PanelFrm, ByVal showWindow As Boolean)
        ShowPlotForm(formType, formOption, numValues, box, numPlots, fileNames, inString, editInteractive, panel, showWindow)
    End Sub

#End Region

End Module
End Namespace
