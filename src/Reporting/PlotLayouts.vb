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
                lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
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
            lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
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

    ''' <summary>
    ''' The panel of a probability plot (PrecisionReport): the variables (1) and the plot's button
    ''' (2) with its check box (3).
    ''' </summary>
    Sub ProbabilityPlotPanel(ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
        text = "Variables"
        count = 3
        ReDim lines(count)
        With calculator
            .Push(130, 110)
            lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Variables", "", 0, 3, 400)
            lines(2) = .ProbabilityPlotCommand(_ProbPlotSubType.FromProcedure, 3, lines)
        End With
    End Sub

    ''' <summary>
    ''' The panel of the circular statistics (261) and circular correlations (398), both run by
    ''' GroupTableBuilder.BuildRosePlot: the angle variables (1), group (2) and frequency (3)
    ''' variables, the unit (4), hypothesized direction (5) and concentration (6), confidence (7),
    ''' decimals (8), notes (9), a check box for each table (10-22: those in tables are checked),
    ''' the rose plot of all groups (23, check box 24) and of each group (25, check box 26), and
    ''' editing the plots before they are drawn (27).
    ''' </summary>
    Sub CircularPanel(ByVal tables() As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
        Dim captions() As String = {"Descriptive statistics", "Spread", "Trigonometric moments", "Mean direction limits", "Direction and concentration limits",
            "Tests of uniformity", "Tests of the von Mises fit", "Tests of the direction", "Probabilities of the direction tests",
            "Test of the concentration", "Tests comparing all groups", "Tests comparing pairs of groups", "Correlations"}
        text = "Variables" & StringTable.GetString(233995) & "Reports"
        count = 27
        ReDim lines(count)
        With calculator
            .Push(130, 110)
            lines(1) = .BuildVariableTextBox(_ButtonType.TextBoxVarsMultiLine_0, "Angle variables", "", 0, 3, 400)
            lines(2) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Group variable", "", 0, 200)
            lines(3) = .BuildPlainControl(_ButtonType.TextBoxSingleVar_5, "Frequency variable", "", 0, 200)
            lines(4) = .BuildSizedButton(_ButtonType.TextBox_3, "Unit (0 degrees, 1 radians, 4 hours, 5 days of the week, 6 months)", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            lines(5) = .BuildSizedButton(_ButtonType.TextBox_3, "Hypothesized direction", "0", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            lines(6) = .BuildSizedButton(_ButtonType.TextBox_3, "Hypothesized concentration", "1", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            lines(7) = .BuildSizedButton(_ButtonType.TextBox_3, "Confidence (%)", "95", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            lines(8) = .BuildSizedButton(_ButtonType.TextBox_3, "Decimals", "4", 0, 0, 110, 0, 0, "", 0, 0, 0, 0)
            lines(9) = .BuildCheckBox("Notes", 0, 0, 0, "", 0, 0)
            lines(23) = .BuildButtonCommand(_ButtonType.ButtonRosePlot_80, 24, lines)
            lines(25) = .BuildButtonCommand(_ButtonType.ButtonRosePlot_80, 26, lines)
            lines(27) = .BuildCheckBox("Edit the plots before drawing", 0, 0, 0, "", 0, 0)
            .Push(130, 110)
            For k As Integer = 10 To 22
                lines(k) = .BuildCheckBox(captions(k - 10), If(tables.Contains(k), 1, 0), 0, 0, "", 0, 0)
            Next
        End With
    End Sub

End Module
End Namespace
