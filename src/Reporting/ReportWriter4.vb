Namespace Reporting
Partial Module ReportWriter4

    ''' <summary>
    ''' Variant of a plot form. The values are fixed, since plot settings pass them as numbers
    ''' (PlotSubType).
    ''' </summary>
    Public Enum FormOption
        None = 0
        One = 1
        Two = 2
        Plot = 3
        Graph = 4
        Show = 5
    End Enum

End Module
End Namespace
