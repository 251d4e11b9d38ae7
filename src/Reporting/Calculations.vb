Namespace Reporting
''' <summary>The point measures of a correspondence analysis table.</summary>
Module Calculations

    ''' <summary>
    ''' For a point of mass m, squared distance d to the centroid and principal coordinate x on an
    ''' axis of eigenvalue e, out of total inertia t: share of inertia m d / t, squared correlation
    ''' with the axis x^2 / d, contribution to the axis m x^2 / e, and the angle (degrees) between
    ''' the point and the axis.
    ''' </summary>
    Sub ComputeSlopeMetrics(ByVal mass As Double, ByVal distance As Double, ByVal coordinate As Double, ByVal eigenvalue As Double, ByVal total As Double, ByRef share As Double, ByRef squaredCorrelation As Double, ByRef contribution As Double, ByRef angle As Double)
        Dim part As Double = mass * coordinate * coordinate
        share = If(total > 0, mass * distance / total, 0)
        squaredCorrelation = If(distance > 0, Math.Min(1, coordinate * coordinate / distance), 0)
        contribution = If(eigenvalue > 0, part / eigenvalue, 0)
        angle = Math.Acos(Math.Sqrt(squaredCorrelation)) * 180 / Math.PI
    End Sub

End Module
End Namespace
