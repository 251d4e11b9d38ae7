Namespace Reporting
''' <summary>
''' Fresh plot records for a report run: a plot input record back to its defaults, and the array
''' of scatter plots laid out anew with elements 0 to count. Each report calls these under its own
''' names.
''' </summary>
Module FitArrayHelper

    ''' <summary>
    ''' Because the parameter is ByRef, assigning a New instance rebinds the caller's own variable,
    ''' so whatever the caller had filled in is gone from that variable after the call. Every
    ''' ScatPlotInType reset in this module ends here.
    ''' </summary>
    Sub ResetInput(ByRef input As ReportTypes.ScatPlotInType)
        input = New ReportTypes.ScatPlotInType
    End Sub

    ''' <summary>
    ''' Same reset for the fit input record. The two ResetInput overloads are told apart only by the
    ''' record type passed, so callers use one name for both.
    ''' </summary>
    Sub ResetInput(ByRef input As FitModels.FitInSpType)
        input = New FitModels.FitInSpType
    End Sub

    ''' <summary>
    ''' ReDim without Preserve drops all previous elements and sets the upper bound to count, giving
    ''' count + 1 elements. Count 3 yields plots(0) to plots(3), count 0 a single element, and count
    ''' -1 an empty array. A count below -1 fails at run time.
    ''' </summary>
    Sub AllocatePlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        ReDim plots(count)
    End Sub

    ''' <summary>
    ''' Each name from here down to ResetSpec only forwards to ResetInput. A change to how a plot
    ''' input record is reset therefore belongs in ResetInput alone and reaches all of them.
    ''' </summary>
    Sub Clear(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ClearInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ClearScatPlotIn(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ClearScatter(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ClearScatterInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub InitPlotInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub InitScatPlotInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    ''' <summary>
    ''' Initialize is overloaded. This one-argument form resets a record, while the two-argument
    ''' form further down re-dimensions the plot array.
    ''' </summary>
    Sub Initialize(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub InitializeInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub InitializePlotInfo(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetData(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetPlot(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetPlotInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetScatPlot(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetScatterInfo(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetScatterInput(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    Sub ResetSpec(ByRef input As ReportTypes.ScatPlotInType)
        ResetInput(input)
    End Sub

    ''' <summary>
    ''' Both fit-input names forward to the FitInSpType overload of ResetInput.
    ''' </summary>
    Sub InitializeInSp(ByRef input As FitModels.FitInSpType)
        ResetInput(input)
    End Sub

    Sub ResetInputSpec(ByRef input As FitModels.FitInSpType)
        ResetInput(input)
    End Sub

    ''' <summary>
    ''' Every array name from here to SetDimensions passes count and the ByRef array through
    ''' unchanged, so all of them share AllocatePlots' bounds. The caller's array is replaced, not
    ''' grown.
    ''' </summary>
    Sub Allocate(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub InitArray(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub InitScatterPlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub Initialize(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub InitializePlotSources(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub InitializePlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub InitializeScatterPlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResetPlotData(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResetPlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResetScatterPlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResetSpecs(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub Resize(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResizeArray(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResizeItems(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResizePlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub ResizeScatterPlots(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    ''' <summary>
    ''' Only re-dimensions the array. The elements hold whatever value a newly created array element
    ''' has, and no other defaults are applied.
    ''' </summary>
    Sub SetDefaults(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

    Sub SetDimensions(ByVal count As Integer, ByRef plots() As ScatterPlots.ScatterPlotType)
        AllocatePlots(count, plots)
    End Sub

End Module
End Namespace
