Imports FENBEFEN.Enums

Namespace Reporting
''' <summary>
''' The panel layouts that several plot procedures share, built as the layout modules build theirs
''' (slot k is the run's cell k). Their texts are plain words: no hidden entry names them.
''' </summary>
Module PlotLayouts

    ''' <summary>
    ''' The panel of a box plot procedure (AnovaReport): the variables (1), the group variable (2)
    ''' and, with two factors, the subgroup variable (3), the plot's button (6) with its check box
    ''' (7); for group summaries the error input (25: 1 plus or minus, 2 limits) and its columns
    ''' (26 plus or minus, 27 lower limit, 28 upper limit).
    ''' </summary>
    Sub BoxPlotPanel(ByVal plotButton As _ButtonType, ByVal twoFactors As Boolean, ByVal summaries As Boolean, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
        text = "Variables"
        count = If(summaries, 28, 7)
        ReDim lines(count)
        With calculator
            .Push(130, 110)
            If summaries Then
                lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Values", "", 0, 200)
            Else
                lines(1) = .BuildCheckedControl(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
            End If
            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200)
            If twoFactors Then lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Subgroup variable", "", 0, 200)
            If summaries Then
                lines(25) = .BuildSizedButton(_ButtonType.TextBox_3, "Error bars (1 plus or minus, 2 limits)", "1", 0, 1, 60)
                lines(26) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Plus or minus", "", 0, 200)
                lines(27) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Lower limit", "", 0, 200)
                lines(28) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Upper limit", "", 0, 200)
            End If
            lines(6) = .BuildButtonCommand(plotButton, 7, lines)
        End With
    End Sub

    ''' <summary>
    ''' The panel of a bar chart or line plot (BoxPlotExporter), in the cells of the present layout
    ''' 109: the variables (1), the group or row label variable (2), the chart's button (6, its kind
    ''' subType: 1 bars, 2 lines) with its check box (7).
    ''' </summary>
    Sub BarChartPanel(ByVal chartButton As _ButtonType, ByVal subType As ReportWriter4.FormOption, ByVal groupCaption As String, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
        text = "Variables"
        count = 7
        ReDim lines(count)
        With calculator
            .Push(130, 110)
            lines(1) = .BuildCheckedControl(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, groupCaption, "", 0, 200)
            lines(6) = .BuildButtonCommand(chartButton, 7, lines, subType)
        End With
    End Sub

    ''' <summary>
    ''' The panel of a chart of categories (pie, Pareto): the category variable (1), the count
    ''' variable (2) and the chart's button (3) with its check box (4).
    ''' </summary>
    Sub CategoryPanel(ByVal chartButton As _ButtonType, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
        text = "Variables"
        count = 4
        ReDim lines(count)
        With calculator
            .Push(130, 110)
            lines(1) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Categories", "", 0, 200)
            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Counts", "", 0, 200)
            lines(3) = .BuildButtonCommand(chartButton, 4, lines)
        End With
    End Sub

End Module
End Namespace
