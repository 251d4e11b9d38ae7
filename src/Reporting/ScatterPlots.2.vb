Namespace Reporting
Partial Module ScatterPlots

    ''' <summary>
    ''' Kind of brush in FillStructure.BrushType; the plot renderers test for the gradient code, 2.
    ''' </summary>
    Public Enum BrushTypeEnum
        Gradient = 2
    End Enum

    ''' <summary>
    ''' Kind of gradient in FillStructure.GradientType: 7 spreads from the centre (as the rose plot
    ''' tests it); 0, the first linear direction, stands for the directional ones.
    ''' </summary>
    Public Enum GradientTypeEnum
        Directional = 0
        Center = 7
    End Enum

End Module
End Namespace
