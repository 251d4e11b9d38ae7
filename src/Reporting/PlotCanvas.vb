Namespace Reporting
''' <summary>
''' Starting state of the line plot parameters of the survival, Weibull, correlation, cross
''' table and scatter procedures.
''' </summary>
Module PlotCanvas

    ''' <summary>No groups or observations, no subtitles, and an X range that the first value sets.</summary>
    Sub InitializeParams(ByRef parms As ChartTypes.LinePlotParmsType)
        parms = New ChartTypes.LinePlotParmsType With {.PlotSubtitle = "", .ReportSubTitle = "", .XMin = 1.7E+308, .XMax = -1.7E+308}
    End Sub

    Sub ResetLinePlotParms(ByRef parms As ChartTypes.LinePlotParmsType)
        InitializeParams(parms)
    End Sub

    Sub InitializeParms(ByRef parms As ChartTypes.LinePlotParmsType)
        InitializeParams(parms)
    End Sub

    Sub InitLinePlot(ByRef parms As ChartTypes.LinePlotParmsType)
        InitializeParams(parms)
    End Sub

    Sub InitializeLinePlot(ByRef parms As ChartTypes.LinePlotParmsType)
        InitializeParams(parms)
    End Sub

    Sub InitializePlot(ByRef parms As ChartTypes.LinePlotParmsType)
        InitializeParams(parms)
    End Sub

End Module
End Namespace
